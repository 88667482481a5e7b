Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Log.Client
Imports Generic.Mime
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports Generic.ServiceComponents
Imports System.Data
Imports Generic.Databases
Imports Generic.Reports
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Flujos

Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject

#Region "Métodos públicos"

    ''' <summary>
    ''' Returns a three-way code: 1 when every professional with a non-zero share has collected
    ''' concepts in Navision, and 0 when at least one does not. It returns -1 when the state flag is
    ''' 0, when there are no automatic concepts, or when there are no professionals.
    ''' </summary>
    Public Function bCantidadesEconomicasSatisfechasDocumentoDeAparejadores(ByVal iIdExpediente As Integer, _
                                                     ByVal iIdDocumento As Integer) As Integer
        Dim arq As Arquitecto = New Arquitecto
        Dim ent As Entidad = New Entidad
        Dim nav As Navision = New Navision
        Dim ds As DataSet
        Dim i As Integer

        Try

            arq = New Arquitecto

            'obtenemos los datos economicos del documento
            ds = dSetGetComprobarCantidadesEconomicasSatisfechasDocumentoInfoAparejadores(iIdExpediente, iIdDocumento)

            'comprobamos los importes abonados
            bCantidadesEconomicasSatisfechasDocumentoDeAparejadores = 1
            ' The first column of the first row of the state table decides everything. This needs
            ' the state table to have at least one row; otherwise the indexer throws and the
            ' caller gets a LogSavedException.
            If ds.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO).Rows(0).Item(0) = 0 Then
                bCantidadesEconomicasSatisfechasDocumentoDeAparejadores = -1
            Else

                If ds.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS).Rows.Count > 0 Then

                    ' The loop never breaks, so once any professional sets the result to 0, a
                    ' later professional cannot bring it back to 1.
                    For i = 0 To ds.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows.Count - 1

                        Dim iIdPro As Integer = CInt(ds.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(i).Item("Id_profesional"))

                        ' The share is rounded to two decimals before the test, so a percentage
                        ' such as 0.004 becomes 0.00 and that professional is not checked at all.
                        If Generic.ServiceComponents.Utilities.Round(CDbl(ds.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(i).Item("porcentaje")), 2) > 0 Then

                            If Not bHayConceptosCobradosEnDocumentoNav(iIdExpediente, iIdDocumento, 0, iIdPro, True, False, False) Then
                                bCantidadesEconomicasSatisfechasDocumentoDeAparejadores = 0
                            End If

                        End If

                    Next

                    ' An empty professionals table skips the loop with the result still at 1, so
                    ' this line forces it to -1 instead.
                    If ds.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows.Count = 0 Then bCantidadesEconomicasSatisfechasDocumentoDeAparejadores = -1

                Else
                    bCantidadesEconomicasSatisfechasDocumentoDeAparejadores = -1
                End If

            End If

        Catch ex As LogSavedException
            bCantidadesEconomicasSatisfechasDocumentoDeAparejadores = -1
            Throw ex
        Catch ex As Exception
            bCantidadesEconomicasSatisfechasDocumentoDeAparejadores = -1
            LogServer.SaveErrorInLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        Finally
            arq = Nothing
            ent = Nothing
            nav = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Workflow overload: finds the expediente and document tied to a workflow object and delegates
    ''' to the two-argument overload. It returns False when the workflow id matches no document.
    ''' </summary>
    Function bHayCantidadesEconomicasEnDocumento(ByVal iIdObjetoWorkflow As Integer) As Object
        ' devolvemos el estado
        Dim bHayCantidades As Boolean

        Try

            Dim ds As New DataSet
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "InfoFromWorkflow")

            If ds.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                ' Tables(0) is the same table as "InfoFromWorkflow", because it is the only table
                ' filled into this fresh DataSet.
                Dim iIdExpediente As Integer = ds.Tables(0).Rows(0).Item("id_expediente")
                Dim iIdDocumento As Integer = ds.Tables(0).Rows(0).Item("id_documento")
                ' The other overload returns Object holding a Boolean, so CBool turns it back into
                ' the local flag.
                bHayCantidades = CBool(bHayCantidadesEconomicasEnDocumento(iIdExpediente, iIdDocumento))

            End If

        Catch ex As LogSavedException
            bHayCantidades = False
            Throw ex
        Catch ex As Exception
            bHayCantidades = False
            LogServer.SaveErrorInLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        Finally
            'nada
        End Try

        Return bHayCantidades

    End Function

    ''' <summary>
    ''' Runs four queries: automatic concepts, then concepts of the advance-for-later-payment
    ''' invoice type, first against DBCentral and then against DBCentralNavision. All four load into
    ''' the table named CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS, and only that table's final row
    ''' count decides the result.
    ''' </summary>
    Function bHayCantidadesEconomicasEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Object
        ' devolvemos el estado
        Dim ds As DataSet
        Dim dbCmd As IDbCommand
        Try

            ds = New DataSet

            'Se añaden los conceptos económicos automáticos - no interctúa el Aparejador con estos conceptos- se añaden automáticamente con los valores fijos (TituloDocumento)
            dbCmd = Consultas.dbCmdSelectDocumentoConceptosEconomicos(iIdExpediente, iIdDocumento, True, False, "")
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS)
            'Academia
            dbCmd = Consultas.dbCmdSelectDocumentoConceptosEconomicos(iIdExpediente, iIdDocumento, False, False, eTipoConceptoFactura.TCF_ADELANTO_PARA_PAGO_POSTERIOR)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS)

            dbCmd = Consultas.dbCmdSelectDocumentoConceptosEconomicosNav(iIdExpediente, iIdDocumento, True, False, "")
            Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmd, ds, CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS)
            'Academia
            dbCmd = Consultas.dbCmdSelectDocumentoConceptosEconomicosNav(iIdExpediente, iIdDocumento, False, False, eTipoConceptoFactura.TCF_ADELANTO_PARA_PAGO_POSTERIOR)
            Database.Item("DBCentralNavision").GetDataSetFromQuery(dbCmd, ds, CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS)
            ' Any row left in the shared table, from either database, makes the answer True.
            If ds.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO_AUTOMATICOS).Rows.Count > 0 Then
                bHayCantidadesEconomicasEnDocumento = True

            Else
                bHayCantidadesEconomicasEnDocumento = False
            End If

        Catch ex As LogSavedException
            bHayCantidadesEconomicasEnDocumento = False
            Throw ex
        Catch ex As Exception
            bHayCantidadesEconomicasEnDocumento = False
            LogServer.SaveErrorInLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        Finally
            'nada
        End Try

    End Function

    ''' <summary>
    ''' Concept overload: looks up the concept in Navision through a filter expression, takes its
    ''' expediente and document, and delegates to the three-argument overload. When the concept is
    ''' not found the function is never assigned, so it returns False.
    ''' </summary>
    Public Function ComprobarEsPosiblePrepararParaRetirar(ByVal iIdConcepto As Integer, ByVal sUsuario As String) As Boolean
        Try
            Dim ResumenesEconomicos As New Navision
            Dim iIdExp As Integer
            Dim iIdDoc As Integer
            Dim dtConcepto As DataTable

            dtConcepto = ResumenesEconomicos.dTableGetConceptosEconomicosDocumentoFiltroNav("[Id Concepto Económico] = " + iIdConcepto.ToString)
            If dtConcepto.Rows.Count > 0 Then
                ' Only the first matching row is used; the concept id is expected to identify a
                ' single document.
                iIdExp = dtConcepto.Rows(0).Item(ID_EXPEDIENTE)
                iIdDoc = dtConcepto.Rows(0).Item(ID_DOCUMENTO)
                ComprobarEsPosiblePrepararParaRetirar = ComprobarEsPosiblePrepararParaRetirar(iIdExp, iIdDoc, sUsuario)
            End If

        Catch Ex As Generic.Log.LogSavedException
            Throw Ex
        Catch Ex As Exception
            LogServer.SaveErrorInLogFile(Ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Moves a document to PreparadoParaRetirar only when it is already in
    ''' CertificacionesRealizadas. After that, either deferred collection must apply, or the amounts
    ''' must be satisfied, or the document title must be LiquidacionAcademia. On success it inserts
    ''' the state and then updates the satisfied-registration date; otherwise it returns False and
    ''' writes nothing.
    ''' </summary>
    Public Function ComprobarEsPosiblePrepararParaRetirar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As Boolean
        Try
            Dim ResumenesEconomicos As New ResumenesEconomicos
            Dim Documento As New Documento

            If Documento.ComprobarEstados(iIdExpediente, iIdDocumento, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.CertificacionesRealizadas) Then
                ' Deferred collection is checked first, so a document with deferred collection is
                ' prepared without checking whether its amounts are satisfied.
                If Documento.bDocumentoComprobarCobroAplazado(Nothing, iIdExpediente, iIdDocumento) Then
                    Documento.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PreparadoParaRetirar, New Object() {sUsuario})
                    ResumenesEconomicos.ActualizaFechaRegistroSatisfechosDocumentosSatisfechosEc(iIdExpediente, iIdDocumento, sUsuario)
                    ComprobarEsPosiblePrepararParaRetirar = True
                Else
                    ' Because this uses Or rather than OrElse, iDameIdTituloDocumento runs even
                    ' when the amounts are already satisfied. Any side effect or failure of that
                    ' call always takes place.
                    If bCantidadesEconomicasSatisfechasDocumento(iIdExpediente, iIdDocumento, True) Or (Documento.iDameIdTituloDocumento(iIdExpediente, iIdDocumento) = eTituloDocumento.LiquidacionAcademia) Then
                        ' The state is inserted before the registration date is updated. Both
                        ' calls run outside any transaction shown here, so a failure in the second
                        ' call leaves the new state in place.
                        Documento.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PreparadoParaRetirar, New Object() {sUsuario})
                        ResumenesEconomicos.ActualizaFechaRegistroSatisfechosDocumentosSatisfechosEc(iIdExpediente, iIdDocumento, sUsuario)
                        ComprobarEsPosiblePrepararParaRetirar = True
                    End If
                End If
            End If
            ResumenesEconomicos = Nothing
            Documento = Nothing

        Catch ex As LogSavedException
            ComprobarEsPosiblePrepararParaRetirar = False
            Throw ex
        Catch ex As Exception
            ComprobarEsPosiblePrepararParaRetirar = False
            LogServer.SaveErrorInLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        Finally
            'nada
        End Try

    End Function

    ''' <summary>
    ''' Reads the economic delegation from the document's info row and returns 0 when that column is
    ''' null. An empty result throws on Rows(0) and reaches the caller as a LogSavedException.
    ''' </summary>
    Function GetDelegacionEconomicaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        ' devolvemos el estado
        Dim ds As DataSet
        Dim dbCmd As IDbCommand
        Try

            ds = New DataSet

            'datos del documento
            dbCmd = Consultas.dbCmdSelectConceptosEconomicosInfoDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO)
            If Not IsDBNull(ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_ECONOMICA)) Then
                GetDelegacionEconomicaDocumento = ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_ECONOMICA)
            Else
                GetDelegacionEconomicaDocumento = 0
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Unlike the public methods above, which use LogServer, this one writes to the remote
            ' log through LogClient.
            LogClient.SaveErrorInRemoteLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        Finally
            'nada
        End Try

    End Function

    ''' <summary>
    ''' Returns the payment channel id as an integer, starting from "1" whenever no other value is
    ''' found.
    ''' </summary>
    Public Function DameCanalPagoColegiado(ByVal iIdColegiado As Integer, ByVal iIdDelegacion As Integer) As Integer
        Dim dt As DataTable
        Dim cob As CobrosPagos
        Dim sId As String

        Try
            ' When TORNERA is False, the channel comes from the colegiado's entity,
            ' with "1" as the fallback. Otherwise it comes from the CanalPagoPredefinido
            ' attribute.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then
                sId = "1" 'Predefinido = recaudación

                Dim ArqG1 As New Arquitecto
                cob = New CobrosPagos
                ' The channel is looked up for the entity behind the colegiado, with the fixed
                ' arguments "1" and "", the current date and the given delegation. When several
                ' rows come back, only the first row's id_canal is used.
                dt = cob.dTableGetCanalPagoCobroEntidad(ArqG1.GetIdEntidadFromIdColegiado(iIdColegiado), "1", "", Now, iIdDelegacion, Nothing)

                If dt.Rows.Count > 0 Then
                    sId = dt.Rows(0).Item("id_canal")
                End If

            Else
                sId = Utilidades.DameValorDeAtributo("CanalPagoPredefinido")
                ' An empty attribute value falls back to "1", the same default as the other
                ' branch.
                If sId = "" Then sId = "1"
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        End Try
        ' The conversion happens after the Try block, so a non-numeric sId throws here without
        ' going through the logging handlers.
        DameCanalPagoColegiado = CInt(sId)
    End Function

    ''' <summary>
    ''' Returns the channel recorded for this colegiado when the document was registered. It returns
    ''' 0 when the colegiado has no row in the document or the channel is null, because the function
    ''' is then never assigned.
    ''' </summary>
    Public Function DameCanalPagoColegiadoEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer) As Integer
        Dim dbCmd As IDbCommand
        Dim ds As DataSet

        Try
            ds = New DataSet

            dbCmd = Consultas.dbCmdSelectColegiadoEnDocumento(iIdColegiado, iIdExpediente, iIdDocumento)                                 'Obtiene los colegiados que han actuado en el documento
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "ColegiadoEnDocumento")

            If ds.Tables("ColegiadoEnDocumento").Rows.Count > 0 Then    'seleccionamos el canal de Pago para el que se creo el doc. en el momento del registro
                ' Only the first row is used if the colegiado appears more than once in the
                ' document.
                If Not ds.Tables("ColegiadoEnDocumento").Rows(0).Item("id_canal") Is DBNull.Value Then DameCanalPagoColegiadoEnDocumento = CInt(ds.Tables("ColegiadoEnDocumento").Rows(0).Item("id_canal"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as GetDelegacionEconomicaDocumento, but reads the processing delegation column
    ''' from the same info row. A null value gives 0, and an empty result throws and comes back as a
    ''' LogSavedException.
    ''' </summary>
    Function GetDelegacionTramiteDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        ' devolvemos el estado
        Dim ds As DataSet
        Dim dbCmd As IDbCommand
        Try

            ds = New DataSet

            'datos del documento
            dbCmd = Consultas.dbCmdSelectConceptosEconomicosInfoDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO)
            If Not IsDBNull(ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_TRAMITE)) Then
                GetDelegacionTramiteDocumento = ds.Tables(CONCEPTOS_ECONOMICOS_INFO_DOCUMENTO).Rows(0).Item(ID_DELEGACION_TRAMITE)
            Else
                GetDelegacionTramiteDocumento = 0
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        Finally
            'nada
        End Try

    End Function

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Returns True when the table has any added, deleted or modified rows. A Nothing table, or one
    ''' with no pending changes, returns False through the unassigned Boolean.
    ''' </summary>
    Private Function bCompruebaCambiosEnTabla(ByVal dtable As DataTable) As Boolean
        Try
            If Not dtable Is Nothing Then
                ' GetChanges returns Nothing when no row is in the requested state, so each count
                ' is guarded by a Nothing check first. Because the three tests are joined with Or,
                ' all three are always evaluated.
                If (Not IsNothing(dtable.GetChanges(DataRowState.Added)) AndAlso dtable.GetChanges(DataRowState.Added).Rows.Count > 0) Or
                    (Not IsNothing(dtable.GetChanges(DataRowState.Deleted)) AndAlso dtable.GetChanges(DataRowState.Deleted).Rows.Count > 0) Or
                (Not IsNothing(dtable.GetChanges(DataRowState.Modified)) AndAlso dtable.GetChanges(DataRowState.Modified).Rows.Count > 0) Then
                    bCompruebaCambiosEnTabla = True
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the document type's Precio_Fijo column equals 1. A missing row, a
    ''' null value or any other number gives False.
    ''' </summary>
    Private Function bCompruebaTipoDocumentoPrecioFijo(ByVal iIdExpediente As Integer, _
                                                       ByVal iIdDocumento As Integer) As Boolean

        Dim ds As DataSet
        Dim dbCmd As IDbCommand

        Dim datostecnicos As New DatosTecnicos

        Try
            ds = New DataSet

            ' The document type row is chosen using the complexity calculation version that
            ' belongs to this document, so the same type can give different answers under
            ' different versions.
            dbCmd = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento, CInt(datostecnicos.DameVersionCalculoComplejidadDeDocumento(iIdExpediente, iIdDocumento)))
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "TipoDocumento")

            If ds.Tables("TipoDocumento").Rows.Count > 0 Then
                If Not (ds.Tables("TipoDocumento").Rows(0).Item("Precio_Fijo") Is DBNull.Value) Then
                    If ds.Tables("TipoDocumento").Rows(0).Item("Precio_Fijo") = 1 Then
                        Return True
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        Finally
            datostecnicos = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the document type's Precio, found with the same version-based query as
    ''' bCompruebaTipoDocumentoPrecioFijo. It returns 0 when there is no row or the price is null.
    ''' </summary>
    Private Function dCompruebaDocumentoPrecioFijoValor(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Double

        Dim ds As DataSet
        Dim dbCmd As IDbCommand

        Dim datostecnicos As New DatosTecnicos

        Try
            ds = New DataSet

            dbCmd = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento, CInt(datostecnicos.DameVersionCalculoComplejidadDeDocumento(iIdExpediente, iIdDocumento)))
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "TipoDocumento")

            If ds.Tables("TipoDocumento").Rows.Count > 0 Then
                If Not (ds.Tables("TipoDocumento").Rows(0).Item("Precio") Is DBNull.Value) Then
                    Return ds.Tables("TipoDocumento").Rows(0).Item("Precio")
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Gets the fixed price of a document title type with a scalar query. The complexity version is
    ''' chosen from the document's entry date, not from an existing document, so it can be priced
    ''' before the document exists.
    ''' </summary>
    Private Function dCompruebaTipoDocumentoPrecioFijoValor(ByVal iIdTipoTituloDocumento As Integer, _
                                                       ByVal dtFechaEntradaDoc As Date) As Double

        Dim ds As DataSet
        Dim dbCmd As IDbCommand

        Dim datostecnicos As New DatosTecnicos

        Try
            ds = New DataSet

            dbCmd = Consultas.dbCmdSelectTiposDocumentosTitulosPrecioValor(iIdTipoTituloDocumento, datostecnicos.DameVersionCalculoComplejidadDeDocumento(dtFechaEntradaDoc))
            dCompruebaTipoDocumentoPrecioFijoValor = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Builds the empty schema of the one-row summary table. Column names come from the shared
    ''' constants, so any consumer must read the table using those same constants.
    ''' </summary>
    Private Function CreaTablaInfoAdicional() As DataTable
        Try

            Dim dt As New DataTable

            dt.TableName = CONCEPTOS_ECONOMICOS_INFORMACION

            ' The id columns are part of the schema, but RellenaTablaInfoAdicional never fills
            ' them, so they stay DBNull in the row it returns.
            dt.Columns.Add(ID_EXPEDIENTE, Type.GetType("System.Int32"))
            dt.Columns.Add(ID_DOCUMENTO, Type.GetType("System.Int32"))
            dt.Columns.Add(TITULO_EXPEDIENTE, Type.GetType("System.String"))
            dt.Columns.Add(EMPLAZAMIENTO_EXPEDIENTE, Type.GetType("System.String"))
            dt.Columns.Add(TITULO_DOCUMENTO, Type.GetType("System.String"))
            dt.Columns.Add(ENCARGANTES, Type.GetType("System.String"))

            Return dt

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the summary row from the class fields m_iIdExpediente and m_iIdDocumento, so both
    ''' must be set before this is called. Each of the four text fields stays an empty string when
    ''' its query returns no rows.
    ''' </summary>
    Private Function RellenaTablaInfoAdicional() As DataTable
        Try

            'datos del documento
            Dim ds As New DataSet
            Dim dbCmd As IDbCommand
            Dim dt As DataTable

            dt = CreaTablaInfoAdicional()

            Dim sTitulo As String = ""
            Dim sDocumento As String = ""
            Dim sEncargantes As String = ""
            Dim sEmplazamiento As String = ""

            'datos de dirección
            dbCmd = SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(CInt(m_iIdExpediente), eTipoDomicilio.Obra)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Direcciones")

            If ds.Tables("Direcciones").Rows.Count > 0 Then
                ' Tables(0) here is "Direcciones", because it is the first table loaded into this
                ' DataSet. Only the first site address is used, written as street, " - ",
                ' municipality.
                sEmplazamiento = ds.Tables("Direcciones").Rows(0).Item("Calle") & " - " & ds.Tables(0).Rows(0).Item("Municipio")
            End If

            'datos del expediente
            dbCmd = Consultas.dbCmdSelectExpedientes(m_iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Titulo_Expediente")

            If ds.Tables("Titulo_Expediente").Rows.Count > 0 Then
                ' The expediente text is its code and title joined by ", ".
                sTitulo = ds.Tables("Titulo_Expediente").Rows(0).Item("expediente_codigo") & ", " & ds.Tables("Titulo_Expediente").Rows(0).Item("titulo")
            End If

            dbCmd = Consultas.dbCmdSelectDocumentos(CInt(m_iIdExpediente), m_iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Titulo_Documento")

            If ds.Tables("Titulo_Documento").Rows.Count > 0 Then
                ' For example, document id 7 with title "Proyecto" gives "Doc. 7, Proyecto".
                sDocumento = "Doc. " & ds.Tables("Titulo_Documento").Rows(0).Item("id_documento").ToString & ", " & ds.Tables("Titulo_Documento").Rows(0).Item("titulo")
            End If

            'datos del encargante
            dbCmd = Consultas.dbCmdSelectEncargantesDocumento(CInt(m_iIdExpediente), CInt(m_iIdDocumento), True)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, ENCARGANTES)

            If ds.Tables(ENCARGANTES).Rows.Count > 0 Then
                ' Only the first client's name is stored, even when the document has several
                ' clients.
                sEncargantes = ds.Tables(ENCARGANTES).Rows(0).Item("Nombre")
            End If

            Dim dr As DataRow = dt.NewRow

            dr.Item(EMPLAZAMIENTO_EXPEDIENTE) = sEmplazamiento
            dr.Item(TITULO_EXPEDIENTE) = sTitulo
            dr.Item(TITULO_DOCUMENTO) = sDocumento
            dr.Item(ENCARGANTES) = sEncargantes

            ' The table always ends up with exactly one row, even when every lookup came back
            ' empty.
            dt.Rows.Add(dr)

            Return dt

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            'No relanzamos error porque el log ya lo gestiona.
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class
