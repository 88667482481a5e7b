Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Reports
Imports Generic.Resources
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.Configuration
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Runtime.InteropServices
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Transactions
Imports System.Web.UI

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Constantes"
#End Region

#Region "Metodos Compartidos"

    ''' <summary>
    ''' Returns the id of the cloned expediente. Outside TORNERA mode the caller's codes and
    ''' delegation are replaced with values derived from the original. In TORNERA mode the caller's
    ''' code is kept, cut to 8 characters. Only documents whose id is in oArrayDocs are cloned, so
    ''' oArrayDocs must not be Nothing when the original has documents.
    ''' </summary>
    Public Function ClonarExpediente(ByVal iIdExpedienteOriginal As Integer, ByVal iIdioma As Integer, ByVal sExpedienteCodigo As String, ByVal sExpedienteCodigoArchivo As String, ByVal sTitulo As String, ByVal dtFechaEntrada As Date, ByVal oArrayDocs As ArrayList, ByVal iIdDelegacionTramite As Integer, ByVal bSuperficies As Boolean, ByVal oAuditValues() As Object) As Integer
        Try
            Dim iIdExpedienteNuevo As Integer
            Dim oDocumento As Documento
            Dim i As Integer
            Dim oDataSet As DataSet
            Dim sExpedienteAntiguo As String

            If Not Constantes.TORNERA Then

                'Si es TORTAFEN, si recibo estado=2 presentado ventanilla venga por API o por Electras generará un expediente digital enviándome una delegación (en vez de la delegación del TORTAFEN)
                '->Hay que obtener esa delegación de la vida del expediente original
                'Se mantendrá el mismo código hasta presentación donde se actualizará.

                Dim sCodigoExpedienteClonado As String = DameExpedienteCodigo(iIdExpedienteOriginal)
                Dim sCodigoArchivoExpedienteClonado As String = DameExpedienteCodigoArchivo(iIdExpedienteOriginal)
                ' The delegation passed by the caller is overwritten with the one found from the
                ' first two characters of the original's archive code. An archive code shorter
                ' than two characters makes Substring throw, and that surfaces as a
                ' LogSavedException.
                iIdDelegacionTramite = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectCodigoDelegacion(sCodigoArchivoExpedienteClonado.Substring(0, 2)))

            End If

            'Inicializamos variables
            oDocumento = New Documento
            oDataSet = New DataSet

            'Obtenemos el id del expediente
            iIdExpedienteNuevo = Database.Item("DBCentral").Sequences.GetNextSequence(3)

            'Obtenemos los datos del expediente original
            oDataSet = GetExpedienteParaClonado(iIdExpedienteOriginal, iIdioma)

            ' Every insert below depends on the original expediente row being found; with no row
            ' the method just returns.
            If oDataSet.Tables(TABLA_EXPEDIENTE).Rows.Count > 0 Then
                Dim iCopiaInfoPresentacion As Integer = 1
                Dim iTrabajo As Integer = oDataSet.Tables(TABLA_EXPEDIENTE).Rows(0)("id_trabajo")
                Dim sIdEstatus As String = oDataSet.Tables(TABLA_EXPEDIENTE).Rows(0)("id_estatus")
                ' The tarifa is not copied from the original; the clone always starts with the
                ' default value.
                Dim sTarifa As String = VALOR_POR_DEFECTO_TARIFAS
                Dim iTipologia As Integer = oDataSet.Tables(TABLA_EXPEDIENTE).Rows(0)("id_tipologia")
                Dim iCargo As Integer = oDataSet.Tables(TABLA_EXPEDIENTE).Rows(0)("id_tipo_encargante")
                ' A missing almacen delegation becomes 0. IIf evaluates both branches, but each
                ' branch only reads the column, so a DBNull value does not fail here.
                Dim iDelegacionAlmacen As Integer = IIf(oDataSet.Tables(TABLA_EXPEDIENTE).Rows(0)("id_delegacion_almacen") Is DBNull.Value, 0, oDataSet.Tables(TABLA_EXPEDIENTE).Rows(0)("id_delegacion_almacen"))

                If Not Constantes.TORNERA Then

                    ' In both branches new general and archive codes are generated from the entry
                    ' date and the delegation resolved above, so the codes the caller passed are
                    ' ignored outside TORNERA mode.
                    If iIdDelegacionTramite = ConfigurationSettings.AppSettings.Get("CodDelegacionDigital") Then
                        'Código General y código archivo nuevo
                        sExpedienteCodigo = GetCodigoGeneralNuevoExpediente(dtFechaEntrada, iIdDelegacionTramite, False)
                        sExpedienteCodigoArchivo = GetCodigoArchivoNuevoExpediente(Nothing, dtFechaEntrada, iIdDelegacionTramite, False)
                    Else
                        'Código General y código archivo nuevo
                        sExpedienteCodigo = GetCodigoGeneralNuevoExpediente(dtFechaEntrada, iIdDelegacionTramite, False)
                        sExpedienteCodigoArchivo = GetCodigoArchivoNuevoExpediente(Nothing, dtFechaEntrada, iIdDelegacionTramite, False)
                    End If

                    ' The clone is stored in the same delegation that processes it, whatever the
                    ' original's almacen delegation was.
                    iDelegacionAlmacen = iIdDelegacionTramite

                Else

                    ' The full caller-supplied code is kept as the old code before it may be
                    ' shortened.
                    sExpedienteAntiguo = sExpedienteCodigo

                    ' Codes longer than 8 characters are cut, for example "ABCDEFGHIJ" becomes
                    ' "ABCDEFGH", while "AB12" passes unchanged.
                    If sExpedienteCodigo.Length > 8 Then sExpedienteCodigo = sExpedienteCodigo.Substring(0, 8)

                End If

                'Insertamos el expediente
                iIdExpedienteNuevo = Me.InsertExpediente(sExpedienteCodigo, sExpedienteAntiguo, iCopiaInfoPresentacion, New Number(iTrabajo), sIdEstatus, dtFechaEntrada, Nothing, sTitulo, "", iCargo, sTarifa, iTipologia, oDataSet.Tables(TABLA_ATRIBUTOS), iDelegacionAlmacen, "", sExpedienteCodigoArchivo, oAuditValues)

                'Insertamos direcciones
                For i = 0 To oDataSet.Tables(TABLA_DIRECCIONES).Rows.Count - 1
                    ' Each address of the original is inserted for the new expediente, with the
                    ' entry date as its start date. Calle has no DBNull guard, so a null street
                    ' fails the string conversion and the whole clone is reported as a
                    ' LogSavedException.
                    Dim sCalle As String = oDataSet.Tables(TABLA_DIRECCIONES).Rows(i)("Calle")
                    ' Null number, floor and postal code columns become Nothing rather than
                    ' failing the String conversion.
                    Dim sNumero As String = IIf(oDataSet.Tables(TABLA_DIRECCIONES).Rows(i)("Numero") Is DBNull.Value, Nothing, oDataSet.Tables(TABLA_DIRECCIONES).Rows(i)("numero"))
                    Dim sPiso As String = IIf(oDataSet.Tables(TABLA_DIRECCIONES).Rows(i)("Piso") Is DBNull.Value, Nothing, oDataSet.Tables(TABLA_DIRECCIONES).Rows(i)("piso"))
                    Dim sCodigoPostal As String = IIf(oDataSet.Tables(TABLA_DIRECCIONES).Rows(i)("Codigo_postal") Is DBNull.Value, Nothing, oDataSet.Tables(TABLA_DIRECCIONES).Rows(i)("Codigo_postal"))

                    'Obtenemos el idMunicipio y el idLocalidad
                    Dim iIdMunicipio As Integer = oDataSet.Tables(TABLA_DIRECCIONES).Rows(i)("Id_Municipio")
                    Dim iIdLocalidad As New Number(oDataSet.Tables(TABLA_DIRECCIONES).Rows(i)("Id_Localidad"))

                    ' A "." is appended to the copied street, so "Mayor" is stored as "Mayor.".
                    InsertDomicilioExpediente(iIdExpedienteNuevo, sCalle & ".", sNumero, sPiso, sCodigoPostal, iIdMunicipio, iIdLocalidad, dtFechaEntrada, oAuditValues)
                Next

                'Clonamos los documentos
                For i = 0 To oDataSet.Tables(TABLA_DOCUMENTOS).Rows.Count - 1

                    Dim iIdDocumento As Integer = oDataSet.Tables(TABLA_DOCUMENTOS).Rows(i)("id_documento")

                    ' ArrayList.Contains compares with Equals on the boxed value, so ids in
                    ' oArrayDocs must be boxed Integers. A Long 5 would not match the Integer 5.
                    If oArrayDocs.Contains(iIdDocumento) Then
                        'Debemos clonar este documento
                        oDocumento.ClonarDocumento(iIdExpedienteOriginal, iIdExpedienteNuevo, iIdDocumento, iIdioma, dtFechaEntrada, bSuperficies, oAuditValues)

                    End If
                Next

            End If

            Return iIdExpedienteNuevo

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Non-logged exceptions are logged here and rethrown as LogSavedException, which the
            ' caller's own LogSavedException handler passes along without logging again.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the id produced by Entidad.InsertDomicilio, which receives the expediente id
    ''' together with the fixed arguments 3 and False.
    ''' </summary>
    Public Function InsertDomicilioExpediente(ByVal iidExpediente As Integer, ByVal sCalle As String, _
                                   ByVal sNumero As String, ByVal sPiso As String, ByVal sCp As String, _
                                   ByVal iIdMunicipio As Integer, ByVal iIdLocalidad As Number, ByVal dtFechaInicial As Date, ByVal oAuditValues() As Object) As Integer
        Try

            Dim nuevaEntidad As New Entidad
            Dim iId As Integer = nuevaEntidad.InsertDomicilio(iidExpediente, 3, False, dtFechaInicial, sCalle, sNumero, sPiso, sCp, iIdMunicipio, iIdLocalidad, oAuditValues)
            Return iId

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the first row of attribute 2 for the expediente has the value exactly
    ''' "1". With no row the variable stays Nothing, which is not equal to "1", so the result is
    ''' False. A DBNull value fails the String conversion and is reported as LogSavedException.
    ''' </summary>
    Public Function bEsExpedienteObraOficial(ByVal iIdExpediente As Integer) As Boolean
        Dim oDS As DataSet = New DataSet
        Dim strValorAtributoDetalleTipoBELLAREX As String

        Try
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectExpedienteAtributoValor(iIdExpediente, 2), oDS, "AtributoObraOficial")
            'Buscamos el atributo DETALLE_TIPOLOGIA_GENERICO (Obra Oficial) (Obsoleto)

            If oDS.Tables("AtributoObraOficial").Rows.Count > 0 Then
                strValorAtributoDetalleTipoBELLAREX = oDS.Tables("AtributoObraOficial").Rows(0)("valor")
            End If

            If strValorAtributoDetalleTipoBELLAREX = "1" Then
                Return True
            Else
                Return False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDS = Nothing

        End Try
    End Function

    ''' <summary>
    ''' A blank or whitespace-only code returns "" without querying. A Nothing code makes Trim
    ''' throw, which is logged and rethrown as LogSavedException.
    ''' </summary>
    Public Function GetCodigoExpedienteCOAGdeCodigoExpedienteBELLAREX(ByVal sExpedienteBELLAREX As String) As String
        Dim strExpedienteTORTAFEN As String
        Try
            If sExpedienteBELLAREX.Trim <> "" Then
                strExpedienteTORTAFEN = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectExpedienteCOAGdeCodigoBRAVOLIA(sExpedienteBELLAREX))
            Else
                strExpedienteTORTAFEN = ""
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
        Return [strExpedienteTORTAFEN]
    End Function

    ''' <summary>
    ''' Collects expedientes into TABLA_EXPEDIENTE. When DameTipoColegiado returns 1, both the
    ''' direct query and the sociedad query are run for every colegiado id of the same entity.
    ''' Otherwise only the given colegiado and its previous id are searched. The result is reduced
    ''' to distinct rows over seven columns.
    ''' </summary>
    Public Function EncuentraExpedienteDeColegiadoYDeColegiadoEnSociedad( _
        ByVal iCodigoColegiado As Integer, _
        ByVal ScodigoExpediente As String, _
        ByVal iIdioma As Integer, _
        ByVal stiposituacion As String, _
        ByVal ssituacion As String, _
        ByVal imunicipio As Number, _
        ByVal itipotrabajo As Number, _
        ByVal iclaseencargo As Number, _
        ByVal iestado As Number, _
        ByVal stipotitulo As String, _
        ByVal stitulo As String, _
        ByVal stiponombrepromotor As String, _
        ByVal snombrepromotor As String, _
        ByVal stiponifpromotor As String, _
        ByVal snifpromotor As String, _
        ByVal sentrefechaentrada As String, _
        ByVal syfechaentrada As String, _
        ByVal snumreg As Integer) As DataSet


        Dim oCmd As IDbCommand = Nothing

        Try
            Dim ods As New DataSet
            ' Rows from several queries accumulate in the same table, so constraint checking is
            ' switched off while they are gathered.
            ods.EnforceConstraints = False
            Dim oArquitecto As New Arquitecto
            Dim drcolegiado As DataRow
            Dim oDS_Colegiados As New DataSet

            Dim pintNumColegiado As Integer
            Dim iCodigoColegiadoPrincipal As Integer


            Dim iIdEntidad As Integer = oArquitecto.GetIdEntidadFromIdColegiado(iCodigoColegiado)
            ' All colegiado ids sharing the given colegiado's entity. They are only used in the
            ' type-1 branch.
            oDS_Colegiados = oArquitecto.GetIdColegiadosFromIdEntidad(iIdEntidad)


            If oArquitecto.DameTipoColegiado(iCodigoColegiado) = 1 Then


                For Each drcolegiado In oDS_Colegiados.Tables("Colegiado").Rows
                    ' Only consecutive repeats are skipped. For ids 5,5,7 it queries 5 and 7, but
                    ' for 5,7,5 it queries 5 again. Because the tracker starts at 0, an id of 0 is
                    ' never queried. Repeated rows are removed at the end.
                    If pintNumColegiado <> drcolegiado("id_colegiado") Then
                        ' The previous iteration's command is disposed before it is replaced; the
                        ' last command is disposed in Finally.
                        If Not oCmd Is Nothing Then oCmd.Dispose()
                        oCmd = Consultas.dbCmdEncuentraExpedientesDeColegiado(drcolegiado.Item("id_colegiado"), ScodigoExpediente, iIdioma, stiposituacion, ssituacion, imunicipio, itipotrabajo, iclaseencargo, iestado, stipotitulo, stitulo, stiponombrepromotor, snombrepromotor, stiponifpromotor, snifpromotor, sentrefechaentrada, syfechaentrada, snumreg)
                        Database.Item("DBCentral").GetDataSetFromQuery(oCmd, ods, TABLA_EXPEDIENTE)
                        oCmd.Dispose()
                        ' A second query for the same colegiado adds its expedientes held through
                        ' a sociedad to the same table.
                        oCmd = Consultas.dbCmdEncuentraExpedientesDeColegiadoEnSociedad(drcolegiado.Item("id_colegiado"), ScodigoExpediente, iIdioma, stiposituacion, ssituacion, imunicipio, itipotrabajo, iclaseencargo, iestado, stipotitulo, stitulo, stiponombrepromotor, snombrepromotor, stiponifpromotor, snifpromotor, sentrefechaentrada, syfechaentrada, snumreg)
                        Database.Item("DBCentral").GetDataSetFromQuery(oCmd, ods, TABLA_EXPEDIENTE)
                        pintNumColegiado = drcolegiado.Item("id_colegiado")
                    End If
                Next
            Else
                oCmd = Consultas.dbCmdEncuentraExpedientesDeColegiado(iCodigoColegiado, ScodigoExpediente, iIdioma, stiposituacion, ssituacion, imunicipio, itipotrabajo, iclaseencargo, iestado, stipotitulo, stitulo, stiponombrepromotor, snombrepromotor, stiponifpromotor, snifpromotor, sentrefechaentrada, syfechaentrada, snumreg)
                Database.Item("DBCentral").GetDataSetFromQuery(oCmd, ods, TABLA_EXPEDIENTE)


                ' The previous id is queried only when it exists (nonzero) and differs from the
                ' given one, so the same colegiado is not searched twice.
                iCodigoColegiadoPrincipal = oArquitecto.GetIdColegiadoAnteriorFromIdColegiado(iCodigoColegiado)
                If iCodigoColegiadoPrincipal <> 0 And iCodigoColegiadoPrincipal <> iCodigoColegiado Then
                    oCmd.Dispose()
                    oCmd = Consultas.dbCmdEncuentraExpedientesDeColegiado(iCodigoColegiadoPrincipal, ScodigoExpediente, iIdioma, stiposituacion, ssituacion, imunicipio, itipotrabajo, iclaseencargo, iestado, stipotitulo, stitulo, stiponombrepromotor, snombrepromotor, stiponifpromotor, snifpromotor, sentrefechaentrada, syfechaentrada, snumreg)
                    Database.Item("DBCentral").GetDataSetFromQuery(oCmd, ods, TABLA_EXPEDIENTE)
                End If

            End If

            Dim dvTablaExpediente As DataView = New DataView(ods.Tables(TABLA_EXPEDIENTE))

            ' ToTable gives the new table the same name as the source table, so the source table
            ' must be removed first, or Add would fail with a duplicate name.
            ods.Tables.Remove(TABLA_EXPEDIENTE)

            ' Distinct rows over these seven columns only; all other columns are dropped. An
            ' expediente found both directly and through a sociedad appears once, provided all
            ' seven values match.
            ods.Tables.Add(dvTablaExpediente.ToTable(True, {"id_expediente", "codigo", "titulo", "fecha_entrada", "fechen", "nombre", "id_trabajo"}))

            Return ods

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally


            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If


        End Try

    End Function

    ''' <summary>
    ''' Uses the same colegiado selection as the sociedad variant. It runs only the direct query,
    ''' does not search the previous colegiado id, and does not remove duplicates. Rows from each
    ''' query are appended to TABLA_EXPEDIENTE as returned.
    ''' </summary>
    Public Function EncuentraExpediente(ByVal iCodigoColegiado As Integer, _
                ByVal ScodigoExpediente As String, _
                ByVal iIdioma As Integer, _
                ByVal stiposituacion As String, _
                ByVal ssituacion As String, _
                ByVal imunicipio As Number, _
                ByVal itipotrabajo As Number, _
                ByVal iclaseencargo As Number, _
                ByVal iestado As Number, _
                ByVal stipotitulo As String, _
                ByVal stitulo As String, _
                ByVal stiponombrepromotor As String, _
                ByVal snombrepromotor As String, _
                ByVal stiponifpromotor As String, _
                ByVal snifpromotor As String, _
                ByVal sentrefechaentrada As String, _
                ByVal syfechaentrada As String, _
                ByVal snumreg As Integer) As DataSet


        Dim oCmd As IDbCommand = Nothing


        Try
            Dim ods As New DataSet
            Dim oArquitecto As New Arquitecto
            Dim drcolegiado As DataRow
            Dim oDS_Colegiados As New DataSet

            Dim pintNumColegiado As Integer

            Dim iIdEntidad As Integer = oArquitecto.GetIdEntidadFromIdColegiado(iCodigoColegiado)
            oDS_Colegiados = oArquitecto.GetIdColegiadosFromIdEntidad(iIdEntidad)

            If oArquitecto.DameTipoColegiado(iCodigoColegiado) = 1 Then
                For Each drcolegiado In oDS_Colegiados.Tables("Colegiado").Rows
                    ' Skips a colegiado id equal to the one just queried. Ids that repeat but are
                    ' not adjacent are queried again, and their rows are appended again.
                    If pintNumColegiado <> drcolegiado("id_colegiado") Then
                        oCmd = Consultas.dbCmdEncuentraExpedientesDeColegiado(drcolegiado.Item("id_colegiado"), ScodigoExpediente, iIdioma, stiposituacion, ssituacion, imunicipio, itipotrabajo, iclaseencargo, iestado, stipotitulo, stitulo, stiponombrepromotor, snombrepromotor, stiponifpromotor, snifpromotor, sentrefechaentrada, syfechaentrada, snumreg)
                        Database.Item("DBCentral").GetDataSetFromQuery(oCmd, ods, TABLA_EXPEDIENTE)
                        pintNumColegiado = drcolegiado.Item("id_colegiado")
                    End If
                Next

            Else
                oCmd = Consultas.dbCmdEncuentraExpedientesDeColegiado(iCodigoColegiado, ScodigoExpediente, iIdioma, stiposituacion, ssituacion, imunicipio, itipotrabajo, iclaseencargo, iestado, stipotitulo, stitulo, stiponombrepromotor, snombrepromotor, stiponifpromotor, snifpromotor, sentrefechaentrada, syfechaentrada, snumreg)
                Database.Item("DBCentral").GetDataSetFromQuery(oCmd, ods, TABLA_EXPEDIENTE)
            End If

            Return ods

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally


            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If


        End Try


    End Function

    ''' <summary>
    ''' Returns the "Datos_sincronizacion" table, which still belongs to its DataSet. Adding it to
    ''' another DataSet therefore throws unless it is first removed from this one.
    ''' </summary>
    Public Function DatosSincronizacionDeExpediente( _
        ByVal iIdExpediente As Integer) As DataTable

        Dim oCmd As IDbCommand = Nothing
        Dim oDS As DataSet
        Dim dt As DataTable

        Try
            oDS = New DataSet
            oCmd = Consultas.dbCmdSelectCodigoYColegiadoExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDS, "Datos_sincronizacion")

            dt = New DataTable
            dt = oDS.Tables("Datos_sincronizacion")

            Return dt

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oCmd Is Nothing Then oCmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' True when at least one synchronization row exists for the study code and colegiado. The
    ''' function starts as False, so no rows gives False. A failed query throws instead of returning
    ''' False.
    ''' </summary>
    Public Function bExpedienteMalSincronizado(ByVal sCodExpedienteEstudio As String, ByVal iNumColegiado As Integer) As Boolean

        Dim oCmd As IDbCommand = Nothing
        Dim oDS As DataSet

        bExpedienteMalSincronizado = False

        Try
            oDS = New DataSet
            oCmd = Consultas.dbCmdSelectExpedienteSincronizando(sCodExpedienteEstudio, iNumColegiado)
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDS, "Expedientes_Sincronizando")

            If oDS.Tables("Expedientes_Sincronizando").Rows.Count >= 1 Then
                Return True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oCmd Is Nothing Then oCmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the scalar from the query converted to Integer by Visual Basic's implicit
    ''' conversion.
    ''' </summary>
    Public Function ObtenerColegiadoDeExpediente(ByVal sCodExpedienteEstudio As String) As Integer

        Dim oCmd As IDbCommand = Nothing
        Dim iColegiado As Integer

        Try
            oCmd = Consultas.dbCmdSelectColegiadoExpediente(sCodExpedienteEstudio)
            iColegiado = Database.Item("DBCentral").GetScalarFromQuery(oCmd)

            Return iColegiado

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oCmd Is Nothing Then oCmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the synchronization rows for the study code and colegiado. The command is given no
    ''' transaction.
    ''' </summary>
    Public Sub BorrarExpedienteSincronizandoImportado( _
        ByVal sCodExpedienteEstudio As String, _
        ByVal iNumeroColegiado As Integer)

        Dim oCmd As IDbCommand = Nothing

        Try
            oCmd = Consultas.dbCmdDeleteExpedienteSincronizandoImportado(sCodExpedienteEstudio, iNumeroColegiado)
            Database.Item("DBCentral").ExecuteQuery(oCmd)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            If Not oCmd Is Nothing Then oCmd.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Returns the "DocsIncorrectos" table filled for the study code and colegiado. The table stays
    ''' owned by its DataSet.
    ''' </summary>
    Public Function ObtenerDocumentosSincronizadoIncorrecto(ByVal sCodExpedienteEstudio As String, ByVal iNumeroColegiado As Integer) As DataTable

        Try
            Dim oCmd As IDbCommand
            Dim oDS As New DataSet
            Dim oDT As New DataTable

            oCmd = Consultas.dbCmdSelectDocumentosIncorrectos(sCodExpedienteEstudio, iNumeroColegiado)

            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDS, "DocsIncorrectos")

            oDT = oDS.Tables("DocsIncorrectos")

            Return oDT

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

#End Region

#Region "Metodos Privados"

    ''' <summary>
    ''' Reads the expediente's documents, the expediente and its trabajo profesional, all in the
    ''' caller's transaction, and takes Id_Trabajo_profesional from the first trabajo row. When
    ''' there is none and the expediente has no documents, the id of its antecedente is used, if one
    ''' is set. With documents present and no trabajo, the result is 0.
    ''' </summary>
    Public Function DameTrabajoProfesionalDeExpediente(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer) As Integer
        Dim oCmd As IDbCommand = Nothing
        Dim oDs As DataSet = New DataSet
        Dim iIdTrabajoProfesional As Integer

        Try
            oCmd = Consultas.dbCmdSelectDocumentos(iIdExpediente)
            ' Each command joins the caller's transaction and is disposed before the next one is
            ' built.
            oCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "Documentos_Expediente")
            oCmd.Dispose()
            oCmd = Consultas.dbCmdSelectExpediente(iIdExpediente)
            oCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "Expediente")
            oCmd.Dispose()
            oCmd = Consultas.dbCmdSelectTrabajoProfesionalExpediente(iIdExpediente)
            oCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "Trabajo_Profesional_Expediente")

            If oDs.Tables("Trabajo_Profesional_Expediente").Rows.Count > 0 Then
                iIdTrabajoProfesional = oDs.Tables("Trabajo_Profesional_Expediente").Rows(0).Item("Id_Trabajo_profesional")
            End If

            ' Example: no trabajo row, 0 documents and Antecedente "X" leads to the lookup of X.
            ' With 2 documents, 0 is returned at once.
            If iIdTrabajoProfesional = 0 AndAlso oDs.Tables("Documentos_Expediente").Rows.Count = 0 Then
                ' Rows(0) assumes the expediente exists; a missing one throws and is reported as
                ' LogSavedException. AndAlso keeps Trim from running on DBNull.
                If Not oDs.Tables("Expediente").Rows(0).Item("Antecedente") Is DBNull.Value AndAlso oDs.Tables("Expediente").Rows(0).Item("Antecedente").trim <> "" Then
                    iIdTrabajoProfesional = DameTrabajoProfesionalDeExpedienteAntecedente(dbtrans, oDs.Tables("Expediente").Rows(0).Item("Antecedente"))
                End If
            End If

            Return iIdTrabajoProfesional

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDs = Nothing
            If Not oCmd Is Nothing Then oCmd.Dispose()

        End Try

    End Function


    ''' <summary>
    ''' Resolves the code to an id, then returns the first Id_Trabajo_profesional of that
    ''' expediente. With no row, control leaves the function and the Integer default 0 is returned.
    ''' </summary>
    Public Function DameTrabajoProfesionalDeExpedienteAntecedente(ByVal dbtrans As IDbTransaction, ByVal sCodigoExpediente As String) As Integer
        Dim oCmd As IDbCommand = Nothing
        Dim oDs As DataSet = New DataSet
        Dim iIdExpediente As Integer

        Try

            iIdExpediente = GetIdExpedienteCodigo(sCodigoExpediente)
            oCmd = Consultas.dbCmdSelectExpediente(iIdExpediente)
            ' Both reads run in the caller's transaction, as in
            ' DameTrabajoProfesionalDeExpediente.
            oCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "Expediente_Antecedente")
            oCmd.Dispose()

            oCmd = Consultas.dbCmdSelectTrabajoProfesionalExpediente(iIdExpediente)
            oCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "Trabajo_Profesional_Expediente_Antecedente")

            If oDs.Tables("Trabajo_Profesional_Expediente_Antecedente").Rows.Count > 0 Then
                Return oDs.Tables("Trabajo_Profesional_Expediente_Antecedente").Rows(0).Item("Id_Trabajo_profesional")
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDs = Nothing
            If Not oCmd Is Nothing Then oCmd.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' The versions are fetched in "DESC" order and the first row's id_version is taken as the
    ''' latest. When the trabajo has no versions, the function returns the Integer default 0.
    ''' </summary>
    Public Function DameUltimaVersionDeTrabajoProfesional(ByVal iIdTrabajoProfesional As Integer) As Integer
        Dim oDs As DataSet = New DataSet
        Dim oCmd As IDbCommand

        Try
            oCmd = Consultas.dbCmdSelectVersionesTrabajoProfesional(iIdTrabajoProfesional, "DESC")
            Database.Item("DBCentral").GetDataSetFromQuery(oCmd, oDs, "Versiones_Trabajo_Profesional")

            If oDs.Tables("Versiones_Trabajo_Profesional").Rows.Count > 0 Then
                Return oDs.Tables("Versiones_Trabajo_Profesional").Rows(0).Item("id_version")
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oDs = Nothing

        End Try
    End Function

#End Region

End Class
