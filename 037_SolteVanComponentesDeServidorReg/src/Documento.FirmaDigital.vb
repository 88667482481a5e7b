' Records digital signatures on a document and reads or updates data tied to an
' expediente-documento pair, working in the DBCentral database and, for some sums, also in
' DBCentralNavision. Signing goes either through the FirmarDocumento overload that owns its
' transaction, which wraps the overload taking a caller's transaction, or through
' FirmarDocumentoConNuevaFirmas, which reads its signer data from an X509Certificate2. Both paths
' read the relation's id_elemento_firmado, create or extend the signed element through
' FirmaDigital, and then write that id back to the relation. Every method follows one error rule:
' a LogSavedException passes through unchanged, and any other exception is logged with
' Server.LogServer.SaveErrorInLogFile and replaced by a new LogSavedException, so a failure is
' logged once on its way up.
Imports System.Data
Imports System.Data.OleDb
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.SqlCommons
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources
Imports Generic.Error
Imports Generic.Crypto
Imports Generic.ServiceComponents
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography

Partial Public Class Documento
    Inherits System.MarshalByRefObject
    Implements IAvisable
#Region "Métodos públicos"
#Region "Auditables"

#End Region
#Region "Estado del Documento"
    ''' <summary>
    ''' Resolves a workflow object id to its expediente, document and entry date, then hands them to
    ''' MarcarDocumentoVisado along with the caller's transaction, -1 and an audit array holding
    ''' only sUsuario. The lookup command is not bound to dbtrans; only MarcarDocumentoVisado
    ''' receives it. If the workflow id matches no row, the method returns without marking anything
    ''' and without raising an error.
    ''' </summary>
    Public Sub MarcarDocumentoVisadoAutomatico(ByVal dbtrans As IDbTransaction, ByVal iIdobjetoworkflow As Integer, ByVal sUsuario As String)
        Try
            'Para actualizar el sistema y en caso de que haya habido algún rechazo entre visados sin guardar nada del proceso intermedio, al activar la plantilla VISADO
            'comprobaremos antes de marcar el documento como visado y guardar sus datos, si el estado del documento es DOCUMENTO_RECHAZADO, ponemos el estado
            'DOCUMENTO_EN_PROCESO (todos los proceos intermedios previos referentes a la construcción del documento, dados de alta en el sistema) para
            'restaurar el histórico de estados tal y como si nunca hubiese tenido una actividad de rehazo.
            Dim iIdexpediente As Integer
            Dim iIddocumento As Integer, dFechaentrada As DateTime
            Dim dataSetDocumentoInfo As DataSet
            Dim dbCmd As IDbCommand

            dataSetDocumentoInfo = New DataSet
            dbCmd = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdobjetoworkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dataSetDocumentoInfo, "InfoFromWorkflow")
            If dataSetDocumentoInfo.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                ' Only the first row is used, even if the workflow id matches several documents.
                iIdexpediente = dataSetDocumentoInfo.Tables(0).Rows(0).Item("id_expediente")
                iIddocumento = dataSetDocumentoInfo.Tables(0).Rows(0).Item("id_documento")
                dFechaentrada = dataSetDocumentoInfo.Tables(0).Rows(0).Item("fecha_entrada")
                MarcarDocumentoVisado(dbtrans, iIdexpediente, iIddocumento, dFechaentrada, -1, New Object() {sUsuario})
            End If
        Catch ex As LogSavedException
            ' Already logged further down, so it is rethrown as it is rather than logged a second
            ' time.
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            ' The original exception is logged here, and the caller sees only the marker
            ' exception.
            Throw New LogSavedException
        Finally

        End Try
    End Sub

#End Region
#Region "Estado del Documento"

#End Region

#Region "Firma Digital"
    ''' <summary>
    ''' Owns the transaction for a single signing. It opens a transaction on DBCentral, runs the
    ''' transactional overload, and commits. Any exception rolls the whole signing back, so a new
    ''' element, a replaced signature or an added signature is never committed without the relation
    ''' update. The finally block then closes the transaction and its connection.
    ''' </summary>
    Public Sub FirmarDocumento(ByVal iIdEntidad As Integer, ByVal oAuditValues() As Object, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTransformacion As Integer, ByVal iIdCertificado As Integer, ByVal sFirma As String)
        Dim Dbtrans As IDbTransaction
        Dim dbCon As IDbConnection
        Try
            'Creamos la transacción
            Dbtrans = Database.Item("DBCentral").OpenTransaction
            'Nos traemos la conexión de dicha transacción
            dbCon = Dbtrans.Connection
            ' All writes from here on share Dbtrans; a failure in any of them undoes every one of
            ' them.
            FirmarDocumento(Dbtrans, iIdEntidad, oAuditValues, iIdExpediente, iIdDocumento, iIdTransformacion, iIdCertificado, sFirma)
            Dbtrans.Commit()

        Catch ex As LogSavedException
            ' Rollback happens before the rethrow, so the caller never sees a partly written
            ' signature.
            If Dbtrans IsNot Nothing Then Dbtrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Dbtrans IsNot Nothing Then Dbtrans.Rollback()
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            'Cerramos la transacción y la conexion
            Database.Item("DBCentral").CloseTransaction(Dbtrans)
            ' The connection was taken from Dbtrans before the commit or rollback, because an
            ' ADO.NET transaction no longer exposes its connection after it completes.
            Database.Item("DBCentral").CloseConnection(dbCon)
        End Try
    End Sub
    ''' <summary>
    ''' Runs inside the caller's transaction and does not commit. It chooses one of three writes
    ''' from the current id_elemento_firmado. If that id is null, a new signed element is created.
    ''' If the same certificate already signed the document, its signature is replaced. Otherwise
    ''' another signature is added under the existing element. In every case the id is then written
    ''' back to the relation. For example, with element 12 already signed by certificate 3, signing
    ''' again with certificate 3 replaces that signature, while certificate 5 adds one; either way
    ''' 12 is written back.
    ''' </summary>
    Public Sub FirmarDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal oAuditValues() As Object, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTransformacion As Integer, ByVal iIdCertificado As Integer, ByVal sFirma As String)
        Dim oFirmaDigital As FirmaDigital

        Dim iIdElementoFirmado As Integer
        Dim dbCmd As IDbCommand
        Dim DS As DataSet

        Dim dbCon As IDbConnection
        Try
            oFirmaDigital = New FirmaDigital
            'Obtenemos el IdElementoFirmado de la relación expediente-documento
            dbCmd = Consultas.dbCmdSelectIdElementoFirmadoDocumento(iIdExpediente, iIdDocumento)
            'La ejecutamos dentro de la transacción 
            dbCmd.Transaction = dbTrans
            DS = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DS, "Elemento_Firmado")
            ' Expects the expediente-documento relation to exist. The first row is read without
            ' checking the row count, so a missing relation fails here and surfaces as a
            ' LogSavedException.
            If DS.Tables("Elemento_Firmado").Rows(0).Item("id_elemento_firmado") Is DBNull.Value Then
                'No estaba firmado, creamos la firma en elemento firmados
                iIdElementoFirmado = oFirmaDigital.GuardaFirmaDeElementoAunNoFirmado(iIdTransformacion, iIdCertificado, sFirma, oAuditValues, dbTrans)
            Else
                iIdElementoFirmado = DS.Tables("Elemento_Firmado").Rows(0).Item("id_elemento_firmado")

                'si el documento ya está firmado, comprobamos si lo está por el mismo certificado
                Select Case Me.DocumentoFirmadoPorCertificado(iIdExpediente, iIdDocumento, iIdCertificado, dbTrans)
                    ' DocumentoFirmadoPorCertificado reads through the same dbTrans, so it sees
                    ' signatures written earlier in this transaction.
                    Case True
                        'El documento ya estaba firmado por el mismo certificado, por tanto reemplazamos la firma 
                        oFirmaDigital.ReemplazaFirmaDeElementoFirmado(iIdElementoFirmado, iIdCertificado, sFirma, oAuditValues, dbTrans)

                    Case False
                        'Si está firmado y lo firmamos con otro certificado, creamos tantos asientos en la tabla firma como sea necesario
                        oFirmaDigital.GuardaOtraFirmaSobreElementoFirmadoConOtroCertificado(iIdElementoFirmado, iIdCertificado, sFirma, oAuditValues, dbTrans)


                End Select
            End If

            'Actualizamos el id_elemento_firmado de la relación expediente-documento
            dbCmd = Consultas.dbCmdUpdateIdElementoFirmadoDocumento(iIdExpediente, iIdDocumento, iIdElementoFirmado, oAuditValues)
            ' The update also runs when the element already existed, rewriting the same id
            ' together with the audit values.
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Records a signature whose signer data is read from the X509Certificate2 itself, for the
    ''' entity iIdEntidad, inside the caller's transaction without committing. Unlike
    ''' FirmarDocumento, it does not check which certificate signed the document before. A null
    ''' id_elemento_firmado creates a new element; any existing element always gets another
    ''' signature row. The signature text sFirma is stored afterwards by
    ''' ActualizarNuevaFirmaDigitalFirma, keyed by the element, the entity and the same timestamp.
    ''' </summary>
    Public Sub FirmarDocumentoConNuevaFirmas(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidad As Integer, ByVal sFirma As String, ByVal oCert As X509Certificate2, ByVal oAuditValues() As Object)
        Dim oFirmaDigital As FirmaDigital
        Dim oDatosCertificado_DigitalSign As New CertificadoTORTAFENServidor
        Dim iIdElementoFirmado As Integer
        Dim dbCmd As IDbCommand
        Dim DS As DataSet
        Dim dbCon As IDbConnection
        Try
            oFirmaDigital = New FirmaDigital

            'Obtenemos el IdElementoFirmado de la relación expediente-documento
            dbCmd = Consultas.dbCmdSelectIdElementoFirmadoDocumento(iIdExpediente, iIdDocumento)
            'La ejecutamos dentro de la transacción 
            dbCmd.Transaction = dbTrans

            DS = New DataSet
            ' The same precondition applies: the relation row must exist, because its first row is
            ' read below without a count check.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DS, "Elemento_Firmado")

            'Obtenemos los datos del certificado
            'Tipo
            Dim tiposEntidad As TiposEntidadesCertificadorasReconocidas = oDatosCertificado_DigitalSign.getCACertificado(oCert)
            'Nombre
            Dim sNombreCertificado As String = oDatosCertificado_DigitalSign.getNombreCertificado(New X509Certificate2(oCert), tiposEntidad)
            'Entidad
            Dim sEntidad As String = oDatosCertificado_DigitalSign.getCACertificado(New X509Certificate2(oCert), tiposEntidad)
            'Serial Number
            Dim sSerialNumber As String = oCert.GetSerialNumberString
            'DNI
            Dim sDni As String = oDatosCertificado_DigitalSign.getDNICertificado(oCert)

            ' The timestamp is taken once, so the stored signature row and the later
            ' signature-text update both carry the same value.
            Dim dfechaFirma As DateTime = Now()
            If DS.Tables("Elemento_Firmado").Rows(0).Item("id_elemento_firmado") Is DBNull.Value Then
                'No estaba firmado, creamos la firma en elemento firmados                
                iIdElementoFirmado = oFirmaDigital.GuardaNuevaFirmaDeElementoAunNoFirmado(iIdEntidad, tiposEntidad, _
                                                                                          sSerialNumber, dfechaFirma, _
                                                                                          sDni, sNombreCertificado, _
                                                                                          sEntidad, Nothing, Nothing, _
                                                                                          Nothing, oAuditValues, dbTrans)
            Else
                ' An existing element is extended here; the entity's earlier signature rows on it
                ' are left in place.
                iIdElementoFirmado = DS.Tables("Elemento_Firmado").Rows(0).Item("id_elemento_firmado")

                'Guardamos una nueva firma para la entidad
                oFirmaDigital.GuardaOtraFirmaNuevaSobreElementoFirmadoConOtroCertificado(iIdElementoFirmado, iIdEntidad, _
                                                                                         tiposEntidad, sSerialNumber, _
                                                                                         dfechaFirma, sDni, _
                                                                                         sNombreCertificado, _
                                                                                         sEntidad, _
                                                                                         Nothing, oAuditValues, dbTrans)
            End If

            'Actualizamos la firma del elementofermado
            oFirmaDigital.ActualizarNuevaFirmaDigitalFirma(iIdElementoFirmado, iIdEntidad, dfechaFirma, sFirma, oAuditValues, dbTrans)

            'Actualizamos el id_elemento_firmado de la relación expediente-documento
            dbCmd = Consultas.dbCmdUpdateIdElementoFirmadoDocumento(iIdExpediente, iIdDocumento, iIdElementoFirmado, oAuditValues)
            ' Done last, so by this point the relation points at an element that already holds
            ' this signature.
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            ' The references are released whether the signing succeeded or failed.
            oDatosCertificado_DigitalSign = Nothing
            oFirmaDigital = Nothing

        End Try

    End Sub

#End Region
#Region "Datos"
    'Añadimos-modificamos atributos debido a una Firma OK
    Private Function ActualizaAtributosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dTableAtributos As DataTable, ByVal dbtrans As IDbTransaction, ByVal oAuditValues() As Object)
        ' Replaces a document's attributes as a whole. It first deletes every stored attribute for
        ' the pair, then inserts one row per row of dTableAtributos, all inside dbtrans. If
        ' dTableAtributos is Nothing, the delete still runs and the document is left with no
        ' attributes. The function declares no return type and returns nothing, so callers get
        ' Nothing.
        Dim dbCmd As IDbCommand
        Dim iIndiceFila As Integer
        Try
            'borramos todos los atributos del documento 
            dbCmd = Consultas.dbCmdDeleteAtributosDocumento(iIdExpediente, iIdDocumento)
            dbCmd.Transaction = dbtrans
            ' The delete must come first; otherwise the inserts would be added to the old set
            ' instead of replacing it.
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            'tenemos los atributos en el objeto datatable dTableAtributos generado en el documento
            'insertamos todos los atributos que extraemos del log
            If Not IsNothing(dTableAtributos) Then
                For iIndiceFila = 0 To dTableAtributos.Rows.Count - 1
                    ' A DBNull Valor is stored as an empty string, so a null value and "" end up
                    ' the same.
                    dbCmd = Consultas.dbCmdInsertAtributosDocumento(iIdExpediente, iIdDocumento, dTableAtributos.Rows(iIndiceFila).Item("Id_Atributo"), IIf(dTableAtributos.Rows(iIndiceFila).Item("Valor") Is DBNull.Value, "", dTableAtributos.Rows(iIndiceFila).Item("Valor")), oAuditValues)
                    dbCmd.Transaction = dbtrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                Next
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The finally block disposes whatever command dbCmd last held: the delete command, or
            ' the last insert command if any ran.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    'Metemos los atributos de un documento nuevo generado a partir de uno existente
    Private Function InsertaAtributosDocumentoNuevoClonado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dTableAtributos As DataTable, ByVal dbtrans As IDbTransaction, ByVal oAuditValues() As Object)
        ' Adds attributes for a newly cloned document without deleting anything first, because the
        ' new document has no stored attributes yet. It uses the same per-row insert and the same
        ' null-to-empty-string rule as ActualizaAtributosDocumento. A Nothing table inserts
        ' nothing.
        Dim dbCmd As IDbCommand
        Dim iIndiceFila As Integer
        Try
            'tenemos los atributos en el objeto datatable dTableAtributos generado en el documento
            'insertamos todos los atributos que extraemos del log
            If Not IsNothing(dTableAtributos) Then
                For iIndiceFila = 0 To dTableAtributos.Rows.Count - 1
                    dbCmd = Consultas.dbCmdInsertAtributosDocumento(iIdExpediente, iIdDocumento, dTableAtributos.Rows(iIndiceFila).Item("Id_Atributo"), IIf(dTableAtributos.Rows(iIndiceFila).Item("Valor") Is DBNull.Value, "", dTableAtributos.Rows(iIndiceFila).Item("Valor")), oAuditValues)
                    dbCmd.Transaction = dbtrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                Next
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Answers whether the given certificate already signed this expediente-documento pair. It
    ''' returns True when the query returns at least one row, and False when it returns none. The
    ''' query runs on dbTrans, so signatures written earlier in the same transaction count.
    ''' </summary>
    Private Function DocumentoFirmadoPorCertificado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdCertificado As Integer, ByVal dbTrans As IDbTransaction) As Boolean
        Dim dbCmd As IDbCommand
        Dim DatosFirma As DataSet
        Try
            DatosFirma = New DataSet
            dbCmd = Consultas.dbCmdSelectDatosFirmaDocumentoConCertificado(iIdExpediente, iIdDocumento, iIdCertificado)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, DatosFirma, "DatosFirma")
            If DatosFirma.Tables("DatosFirma").Rows.Count = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Sets the document's send-complete flag to bCompleto inside the caller's transaction.
    ''' </summary>
    Public Sub ActualizarEstadoEnvioDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bCompleto As Boolean, ByVal oAuditValues() As Object)
        Dim dbCmd As IDbCommand
        Try
            Dim sUpdateAuditValues As String = ""
            ' The audit update fragment is built only when audit columns exist. Otherwise an empty
            ' string is passed, and the query gets no audit assignments.
            If Audit.IsAuditColumnsPresent = True Then
                sUpdateAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If
            dbCmd = Consultas.dbCmdUpdateEnvioCompleto(iIdExpediente, iIdDocumento, bCompleto, sUpdateAuditValues)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Moves the document to folder iIdCarpeta. This runs as its own statement, with no
    ''' transaction, so it takes effect at once and is not rolled back by any other work.
    ''' </summary>
    Public Sub ActualizarCarpetaDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdCarpeta As Integer, ByVal sUsuario As String)
        Dim dbcmd As IDbCommand
        Try
            dbcmd = Consultas.dbCmdUpdateCarpetaDocumento(iIdExpediente, iIdDocumento, iIdCarpeta, sUsuario)
            Database.Item("DBCentral").ExecuteQuery(dbcmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
        End Try
    End Sub
    'devuelve el Id de la delegaciòn econòmica
    Private Function DameDelegacionEconomicaDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDelegacionTramite As Integer) As Integer
        ' Finds the document's economic delegation in two steps. The expediente's domicile id is
        ' taken from the first row and first column of the first query. Then the delegation is
        ' looked up for that domicile and the processing delegation iIdDelegacionTramite.
        Try
            Dim IdDelegacionEcon As Integer
            Dim iIdDomicilios As Integer
            Dim dbcmd As IDbCommand
            Dim oDS As DataSet

            dbcmd = Consultas.dbCmdSelectIdDomicilios(iIdExpediente)
            oDS = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, oDS, "IdDomicilios")
            ' An expediente with no domicile row has no row 0, so the lookup fails and is raised
            ' as a LogSavedException instead of falling back to the default.
            iIdDomicilios = oDS.Tables(0).Rows(0).Item(0)
            dbcmd = Consultas.dbCmdSelectIdDelegacion(iIdDomicilios, iIdDelegacionTramite)
            IdDelegacionEcon = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
            'Si no se encuentra delegación para el domicilio del documento, ponemos la delegación 9
            If IdDelegacionEcon = 0 Then IdDelegacionEcon = 9
            Return IdDelegacionEcon

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds a one-row summary table for a document, with every column typed String, from three
    ''' sources. The sources are the technical data, the fees and the economic concept sums. When
    ''' TORNERA is off, the amounts pending per issuer are also filled in. Any column whose source
    ''' has no row or holds a null value stays DBNull. The row is added and returned even when parts
    ''' of it could not be computed.
    ''' </summary>
    Public Function dTableGetResumenDatosTecnicosAportacionesMinutasEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
        Dim dbCmd As IDbCommand
        Dim oDS As DataSet
        Try
            oDS = New DataSet

            Dim oDTResumenComprobacionDatos As New DataTable
            oDTResumenComprobacionDatos.TableName = "ResumenDatosTecnicos"

            oDTResumenComprobacionDatos.Columns.Add("Numero_Viviendas", Type.GetType("System.String"))
            oDTResumenComprobacionDatos.Columns.Add("Superficie", Type.GetType("System.String"))
            oDTResumenComprobacionDatos.Columns.Add("PEM", Type.GetType("System.String"))
            oDTResumenComprobacionDatos.Columns.Add("Honorarios_Finales", Type.GetType("System.String"))
            oDTResumenComprobacionDatos.Columns.Add("Precio_Final", Type.GetType("System.String"))
            oDTResumenComprobacionDatos.Columns.Add("Honorarios_Reales", Type.GetType("System.String"))
            oDTResumenComprobacionDatos.Columns.Add("Aport.", Type.GetType("System.String"))
            oDTResumenComprobacionDatos.Columns.Add("Minutas", Type.GetType("System.String"))
            oDTResumenComprobacionDatos.Columns.Add("Asemas", Type.GetType("System.String"))

            ' These two columns exist only when TORNERA is off. The block that fills them
            ' is guarded by the same flag, and the two guards must stay in step, or the assignment
            ' targets a column that does not exist.
            If Not TORNERA Then
                oDTResumenComprobacionDatos.Columns.Add("PendienteCols", Type.GetType("System.String"))
                oDTResumenComprobacionDatos.Columns.Add("PendienteEncs", Type.GetType("System.String"))
            End If


            Dim dRow As DataRow = oDTResumenComprobacionDatos.NewRow()
            'Datos técnicos en documento

            dbCmd = Consultas.dbCmdSelectDocumentoDatosTecnicos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, oDS, "DatosTecnicos")

            ' Without a technical-data row, Numero_Viviendas, Superficie and PEM all stay DBNull.
            If oDS.Tables("DatosTecnicos").Rows.Count > 0 Then
                ' Numero_Viviendas is copied unrounded and may be DBNull, which the nullable
                ' String column accepts.
                dRow.Item("Numero_Viviendas") = oDS.Tables("DatosTecnicos").Rows(0).Item("Numero_Viviendas")

                If Not IsDBNull(oDS.Tables("DatosTecnicos").Rows(0).Item("Superficie")) Then
                    dRow.Item("Superficie") = Utilities.Round(oDS.Tables("DatosTecnicos").Rows(0).Item("Superficie"), 2)
                End If

                If Not IsDBNull(oDS.Tables("DatosTecnicos").Rows(0).Item("PEM")) Then
                    dRow.Item("PEM") = Utilities.Round(oDS.Tables("DatosTecnicos").Rows(0).Item("PEM"), 2, "C")
                End If


            End If


            'Honorarios
            dbCmd = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, oDS, "Honorarios")

            ' Each fee value is rounded only when present, so a null fee leaves its column DBNull
            ' instead of failing.
            If oDS.Tables("Honorarios").Rows.Count > 0 Then

                If Not IsDBNull(oDS.Tables("Honorarios").Rows(0).Item("Honorarios_Reales")) Then
                    dRow.Item("Honorarios_Reales") = Utilities.Round(oDS.Tables("Honorarios").Rows(0).Item("Honorarios_Reales"), 2, "C")
                End If

                If Not IsDBNull(oDS.Tables("Honorarios").Rows(0).Item("Honorarios_Finales")) Then
                    dRow.Item("Honorarios_Finales") = Utilities.Round(oDS.Tables("Honorarios").Rows(0).Item("Honorarios_Finales"), 2, "C")
                End If

                If Not IsDBNull(oDS.Tables("Honorarios").Rows(0).Item("Precio_Final")) Then
                    dRow.Item("Precio_Final") = Utilities.Round(oDS.Tables("Honorarios").Rows(0).Item("Precio_Final"), 2, "C")
                End If


            End If
            ' Any exception in this inner block is swallowed. The row keeps whatever columns were
            ' filled before the failure, and the later columns stay DBNull.
            Try

                ' The concept types are passed as one comma-separated string, "2,4,1,3,7,13,15",
                ' and the query sums them together into a single amount.
                dRow.Item("Aport.") = dImporteConceptosEnDocumento(iIdExpediente, iIdDocumento, _
                                                                   CStr(2) & "," & _
                                                                   CStr(4) & "," & _
                                                                   CStr(1) & "," & _
                                                                   CStr(3) & "," & _
                                                                   CStr(7) & "," & _
                                                                   CStr(13) & "," & _
                                                                   CStr(15))


                dRow.Item("Minutas") = dImporteConceptosEnDocumento(iIdExpediente, iIdDocumento, CStr(5))
                dRow.Item("Asemas") = dImporteConceptosEnDocumento(iIdExpediente, iIdDocumento, CStr(6))

                ' The sums were stored into String columns, so Utilities.Round receives them back
                ' as their string form.
                If Not IsDBNull(dRow.Item("Aport.")) Then dRow.Item("Aport.") = Utilities.Round(dRow.Item("Aport."), 2, "C")
                If Not IsDBNull(dRow.Item("Minutas")) Then dRow.Item("Minutas") = Utilities.Round(dRow.Item("Minutas"), 2, "C")
                If Not IsDBNull(dRow.Item("Asemas")) Then dRow.Item("Asemas") = Utilities.Round(dRow.Item("Asemas"), 2, "C")

                If Not TORNERA Then
                    'Hay que calcular el importe teniendo en cuenta el IVA y el IRPF del concepto

                    Dim oResumenEconomico As New GestionEconomica.ResumenesEconomicos
                    Dim i As Integer
                    Dim oDTGastos As New DataTable
                    oDTGastos = oResumenEconomico.dTableGetConceptosEconomicosProvisionalesDocumentoNav(iIdExpediente, iIdDocumento, False, Nothing)

                    'Calculamos el total de los gastos de cada colegio para sacar el resumen de gastos
                    Dim dTotalPendienteCOL As Double = 0
                    Dim dTotalPendienteENC As Double = 0

                    ' Each gasto row adds Importe minus Importe_Irpf plus Iva to the colegio total
                    ' when id_entidad_emisora is 0, and to the ENC total otherwise. For example,
                    ' Importe 100, Importe_Irpf 15 and Iva 21 add 106.
                    For i = 0 To oDTGastos.Rows.Count - 1

                        'Gastos a cargo del colegio 0 = COLEGIO

                        If oDTGastos.Rows(i).Item("id_entidad_emisora") = 0 Then
                            'Concepto a cargo del Colegio
                            dTotalPendienteCOL += oDTGastos.Rows(i).Item("Importe") - oDTGastos.Rows(i).Item("Importe_Irpf") + oDTGastos.Rows(i).Item("Iva")
                        Else
                            'Concepto a cargo del ENC
                            dTotalPendienteENC += oDTGastos.Rows(i).Item("Importe") - oDTGastos.Rows(i).Item("Importe_Irpf") + oDTGastos.Rows(i).Item("Iva")

                        End If

                    Next

                    dRow.Item("PendienteCols") = Utilities.Round(dTotalPendienteCOL, 2, "C")
                    dRow.Item("PendienteEncs") = Utilities.Round(dTotalPendienteENC, 2, "C")
                End If


            Catch ex As Exception

            End Try


            ' Reached even when the inner block failed, so callers always get exactly one row
            ' unless an outer step throws.
            oDTResumenComprobacionDatos.Rows.Add(dRow)

            Return oDTResumenComprobacionDatos


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmd = Nothing
            oDS = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sums the concept amounts from DBCentral and, unless TORNERA is on, adds the same
    ''' query's result from DBCentralNavision. For example, 100 + 50 gives 150. The two reads run on
    ''' separate databases and are not part of one transaction.
    ''' </summary>
    Private Function dImporteConceptosEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sIdentificadoresTiposConceptos As String) As Double
        ' sIdentificadoresTiposConceptos is passed unchanged to both queries, so both databases
        ' sum the same concept types.
        Dim dbCmd As IDbCommand
        Dim oDS As DataSet

        Try
            dbCmd = Consultas.dbCmdSelectDocumentoConceptosEconomicosAportaciones(iIdExpediente, iIdDocumento, sIdentificadoresTiposConceptos)
            ' The sum of no concepts is NULL: the document has none of these (0), as the card's summary shows it.
            Dim oImporteConceptoColegio As Object = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            Dim dImporteConceptoColegio As Double = If(IsDBNull(oImporteConceptoColegio), 0, oImporteConceptoColegio)

            If Not TORNERA Then
                dbCmd = Consultas.dbCmdSelectDocumentoConceptosEconomicosAportacionesNav(iIdExpediente, iIdDocumento, sIdentificadoresTiposConceptos)
                ' The Navision result is added to the DBCentral sum with no DBNull guard.
                dImporteConceptoColegio += Database.Item("DBCentralNavision").GetScalarFromQuery(dbCmd)
            End If

            Return dImporteConceptoColegio

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmd = Nothing
            oDS = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Resolves a workflow object id to its expediente and document, then delegates to the overload
    ''' that sums concept amounts. If no row matches, both ids keep their default of 0 and the sum
    ''' is computed for expediente 0 and document 0.
    ''' </summary>
    Private Function dImporteConceptosEnDocumento(ByVal iIdObjetoWorkflow As Integer, ByVal sIdentificadoresTiposConceptos As String) As Double
        Dim dbCmd As IDbCommand
        Dim oDS As DataSet

        Try
            oDS = New DataSet
            dbCmd = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, oDS, "InfoFromWorkflow")
            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer
            If oDS.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = oDS.Tables(0).Rows(0).Item("id_expediente")
                iIdDocumento = oDS.Tables(0).Rows(0).Item("id_documento")
            End If

            ' The inner overload already maps its own failures to LogSavedException, so they pass
            ' through the first Catch here unchanged.
            Return dImporteConceptosEnDocumento(iIdExpediente, iIdDocumento, sIdentificadoresTiposConceptos)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmd = Nothing
            oDS = Nothing
        End Try
    End Function

#End Region



End Class
