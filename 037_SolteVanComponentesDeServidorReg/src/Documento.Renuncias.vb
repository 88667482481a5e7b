' Stores a member's resignations of functions on a document of a file (expediente), and the signed
' files that back them, in the central database. The update methods run inside one transaction:
' they delete the rows for the expediente, document and member, then insert the new ones, so the
' stored set is replaced rather than merged. IniciarRenunciasTramites checks the signature
' certificate of each uploaded file. When no file fails, it creates or reuses a document per
' expediente, inserts the resignations and files, commits, and then starts the workflow or resets
' the document state. Errors are logged once and rethrown as LogSavedException, and the overloads
' without a documentation type forward New Number(Nothing) to the full versions.
Imports Generic.Log.Server
Imports Generic.Resources.Server
Imports Generic.ServiceComponents
Imports Generic.WorkFlow
Imports Generic.Reports
Imports Generic.Databases
Imports Generic.LicenseModel
Imports Generic.Middleware
Imports Generic.XML

Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor

Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Seguridad


Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region " Documentos "

#Region "Renuncias Funciones"

    ''' <summary>
    ''' Fills a new DataSet with the resignation rows for the expediente, document and member under
    ''' the table name "FuncionesRenuncia". A LogSavedException passes through unchanged, because it
    ''' was already logged. Any other exception is logged and then replaced by a new
    ''' LogSavedException, so it is logged only once.
    ''' </summary>
    Public Function GetDocumentoRenunciasFuncionesDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer) As DataSet
        Dim oDS As New DataSet
        Dim cmd As IDbCommand
        Try
            cmd = Consultas.dbCmdSelectRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado)
            Database.Item(DataBaseEnum.DBCentral).GetDataSetFromQuery(cmd, oDS, "FuncionesRenuncia")
            Return oDS
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Overload for callers that have no delivered-documentation type. It forwards New
    ''' Number(Nothing) in that position to the full overload, which does all the database work.
    ''' </summary>
    Public Sub ActualizaDocumentoRenunciasFuncionesDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, _
                                                               ByVal iIdTipoRenunciasFunciones() As Integer, ByVal bMandarAviso As Boolean, ByVal sObservaciones As String, _
                                                               ByVal oAuditValues() As Object)
        Try
            ActualizaDocumentoRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado, iIdTipoRenunciasFunciones, bMandarAviso, New Number(Nothing), sObservaciones, oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Replaces the member's resignations on the document. One delete and one insert per element of
    ''' iIdTipoRenunciasFunciones all share one transaction, so a failure in any insert rolls the
    ''' delete back too and the previous set survives. With a Nothing or empty array, only the
    ''' delete runs, which leaves the member with no resignations. Each array element produces one
    ''' insert, so a repeated type gives a repeated insert attempt.
    ''' </summary>
    Public Sub ActualizaDocumentoRenunciasFuncionesDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, _
                                                               ByVal iIdTipoRenunciasFunciones() As Integer, ByVal bMandarAviso As Boolean, ByVal iTipoDocumentacionEntregada As Number, ByVal sObservaciones As String, _
                                                               ByVal oAuditValues() As Object)

        Dim cmd As IDbCommand
        Dim sDatosAuditoria As String = ""
        Dim sDatosAuditoriaValues As String = ""

        Dim dbTrans As IDbTransaction = Nothing
        Dim dbCon As IDbConnection = Nothing
        Try
            sDatosAuditoria = ""
            sDatosAuditoriaValues = ""
            ' The audit column list and its values are built once, outside the loop, and every
            ' insert below reuses them.
            If Audit.IsAuditColumnsPresent Then
                sDatosAuditoria = Audit.GetSqlInsertIntoStringForAuditColumns
                sDatosAuditoriaValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            'Iniciamos una transaccion y nos traemos la conexion
            dbTrans = Database.Item(DataBaseEnum.DBCentral).OpenTransaction()
            ' The connection is kept apart from the transaction so the Finally block can still
            ' close it after the transaction has been closed.
            dbCon = dbTrans.Connection

            ' The delete must run before the inserts so that the rows inserted below become the
            ' complete final set for this member and document.
            cmd = Consultas.dbCmdDeleteRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado)
            cmd.Transaction = dbTrans
            Database.Item(DataBaseEnum.DBCentral).ExecuteQuery(cmd)

            If Not iIdTipoRenunciasFunciones Is Nothing Then
                Dim sObservacionesFuncion As String
                For i As Integer = 0 To iIdTipoRenunciasFunciones.Length - 1
                    ' Only an Otros entry keeps the free-text observations. For example, types
                    ' {Otros, another} with "text" store "text" on the Otros row and a blank on
                    ' the other row.
                    If iIdTipoRenunciasFunciones(i) = TiposRenunciasFunciones.Otros Then
                        sObservacionesFuncion = sObservaciones
                    Else
                        sObservacionesFuncion = ""
                    End If
                    ' bMandarAviso is stored as 1 or 0. Every row gets the same notice flag and
                    ' documentation type.
                    cmd = Consultas.dbCmdInsertRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado, iIdTipoRenunciasFunciones(i), IIf(bMandarAviso, 1, 0), iTipoDocumentacionEntregada, sObservacionesFuncion, sDatosAuditoria, sDatosAuditoriaValues)
                    cmd.Transaction = dbTrans
                    Database.Item(DataBaseEnum.DBCentral).ExecuteQuery(cmd)
                Next

            End If

            ' The commit runs only after the delete and every insert have succeeded.
            dbTrans.Commit()

        Catch ex As LogSavedException
            ' The rollback undoes the delete as well as any inserts that ran, before the exception
            ' propagates.
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on both the success and failure paths, releasing the transaction and connection
            ' opened above.
            Database.Item(DataBaseEnum.DBCentral).CloseTransaction(dbTrans)
            Database.Item(DataBaseEnum.DBCentral).CloseConnection(dbCon)
        End Try

    End Sub


    ''' <summary>
    ''' Applies the same replace pattern to file links. Inside one transaction it deletes the
    ''' member's files of category FuncionesEncargado on the document, then links each archive id in
    ''' iIdArchivosFunciones. A Nothing or empty array only deletes.
    ''' </summary>
    Public Sub ActualizaDocumentoRenunciasArchivosDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, _
                                                               ByVal iIdArchivosFunciones() As Integer, ByVal oAuditValues() As Object)

        Dim cmd As IDbCommand
        Dim sDatosAuditoria As String = ""
        Dim sDatosAuditoriaValues As String = ""

        Dim dbTrans As IDbTransaction = Nothing
        Dim dbCon As IDbConnection = Nothing
        Try
            sDatosAuditoria = ""
            sDatosAuditoriaValues = ""
            If Audit.IsAuditColumnsPresent Then
                sDatosAuditoria = Audit.GetSqlInsertIntoStringForAuditColumns
                sDatosAuditoriaValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            'Iniciamos una transaccion y nos traemos la conexion
            dbTrans = Database.Item(DataBaseEnum.DBCentral).OpenTransaction()
            dbCon = dbTrans.Connection

            ' The category argument limits the delete to FuncionesEncargado files, so the member's
            ' files of other categories stay linked.
            cmd = Consultas.dbCmdDeleteArchivosDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado, TiposCategoriasArchivos.FuncionesEncargado)
            cmd.Transaction = dbTrans
            Database.Item(DataBaseEnum.DBCentral).ExecuteQuery(cmd)

            If Not iIdArchivosFunciones Is Nothing Then

                For i As Integer = 0 To iIdArchivosFunciones.Length - 1
                    cmd = Consultas.dbCmdInsertDocumentosColegiadosArchivos(iIdExpediente, iIdDocumento, iIdColegiado, iIdArchivosFunciones(i), sDatosAuditoria, sDatosAuditoriaValues)
                    cmd.Transaction = dbTrans
                    Database.Item(DataBaseEnum.DBCentral).ExecuteQuery(cmd)
                Next

            End If

            dbTrans.Commit()

        Catch ex As LogSavedException
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            Database.Item(DataBaseEnum.DBCentral).CloseTransaction(dbTrans)
            Database.Item(DataBaseEnum.DBCentral).CloseConnection(dbCon)
        End Try

    End Sub



    ''' <summary>
    ''' Web entry point. dSetRenuncias must hold three tables: table 0 has one row per expediente
    ''' with id_expediente and id_documento, table 1 has the resignations to record, and table 2 has
    ''' the signed files. The result is the same DataSet serialized as XML with its schema, now
    ''' carrying each file's Firma_Valida flag and the document id used per expediente. On an error
    ''' it returns -1, which reaches the caller as the string "-1".
    ''' </summary>
    Public Function IniciarRenunciasTramites(ByVal iIdColegiado As Integer, ByRef dSetRenuncias As DataSet, ByVal sUsuario As String) As String
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbCon As IDbConnection = Nothing
        Dim iIdDocumento As Integer = -1
        Dim cmd As IDbCommand
        Dim iIdTipoDocumento As Number
        Dim sDescripcionDocumento As String
        Dim iIdLoteEnvio As Integer
        Dim oArgs() As Object = Nothing
        Dim drs() As DataRow
        Dim oExpediente As New Expediente
        Dim bExpedienteRecienCreado As Boolean
        Dim bFirmaOCSPcorrecta As Boolean
        Dim CertificadoTORTAFEN As New Seguridad.CertificadoTORTAFENServidor
        Dim bIntegridad As Boolean
        Dim dt As DataTable
        Dim Arquitecto As New Arquitecto

        Try
            Dim dtRenuncias As DataTable = dSetRenuncias.Tables(0)
            Dim dtFuncionesRenunciadas As DataTable = dSetRenuncias.Tables(1)
            Dim dtArchivos As DataTable = dSetRenuncias.Tables(2)

            ' The added column marks each file "1" or "0". The Select below uses it to decide
            ' whether anything is written, and it is returned to the caller inside the XML.
            dtArchivos.Columns.Add("Firma_Valida")

            For Each r As DataRow In dtArchivos.Rows
                ' The checks below combine bIntegridad, as it stands after this call, with the
                ' status, NIF and end date of each certificate returned for the file.
                dt = CertificadoTORTAFEN.GetCertificadosArchivoGenerico(r.Item("obytesarchivo"), bIntegridad)
                bFirmaOCSPcorrecta = False

                'Solo aparecen los archivos firmados cuyo certificado pertenezca al colegiado o a su sociedad profesional --> no entran los codesarrolladores
                If Arquitecto.DameTipoColegiado(iIdColegiado) > 1 Then 'En caso de que no sea colegiado comprobamos el certificado de su sociedad pues el del empleado expira
                    For Each colegiado As DataRow In Arquitecto.GetColegiadosDeSociedad(iIdColegiado, True).Rows
                        For Each cert As DataRow In dt.Rows
                            LogServer.SaveEventInLogFile("nif en certificado de cese" & cert("nif") & " estatus " & cert("CertificadoEstatus") & " fecha fin validez certificado:" & cert("FechaFinValidezCertificado") & " integridad" & bIntegridad)
                            If (cert("nif").ToString.ToUpper = Arquitecto.GetNifFromIdColegiado(colegiado("id_colegiado")).ToUpper()) Then
                                If (bIntegridad AndAlso cert("CertificadoEstatus") = TipoRespuestaOCSP.good) Then
                                    bFirmaOCSPcorrecta = True
                                End If
                            End If
                        Next
                    Next
                Else  'colegiado
                    ' For a plain member, the certificate NIF must match the member's own NIF,
                    ' integrity must hold, the status must be 0 and FechaFinValidezCertificado
                    ' must be later than Now.
                    For Each cert As DataRow In dt.Rows
                        LogServer.SaveEventInLogFile("nif en certificado de cese" & cert("nif") & " estatus " & cert("CertificadoEstatus") & " fecha fin validez certificado:" & cert("FechaFinValidezCertificado") & " integridad" & bIntegridad)
                        If cert("nif").ToUpper = Arquitecto.GetNifFromIdColegiado(iIdColegiado).ToUpper Then
                            If (bIntegridad AndAlso cert("CertificadoEstatus") = 0 And cert("FechaFinValidezCertificado") > Now) Then
                                bFirmaOCSPcorrecta = True
                            End If
                        End If
                    Next
                End If

                ' One matching certificate is enough to mark the file valid, even if the file
                ' carries several other certificates.
                If bFirmaOCSPcorrecta = False Then
                    r.Item("Firma_valida") = "0"
                Else
                    r.Item("Firma_valida") = "1"
                End If
            Next

            'Si no hay que actualizar un documento, se crea el identificador de expediente para el nuevo trámite

            If dtArchivos.Rows.Count = 0 OrElse dtArchivos.Select("firma_valida=0").Length = 0 Then
                For Each drExpediente As DataRow In dtRenuncias.Rows
                    ReDim Preserve oArgs(0)
                    oArgs(0) = iIdColegiado

                    ' Each expediente gets its own transaction, and the previous one is closed
                    ' before the next opens. If a later expediente fails, only its own transaction
                    ' is rolled back, and the expedientes already processed stay committed.
                    Database.Item(DataBaseEnum.DBCentral).CloseTransaction(dbTrans)
                    Database.Item(DataBaseEnum.DBCentral).CloseConnection(dbCon)
                    dbTrans = Nothing
                    dbCon = Nothing
                    dbTrans = Database.Item(DataBaseEnum.DBCentral).OpenTransaction()
                    dbCon = dbTrans.Connection

                    ' An id_documento of 0 or less means a new document is needed. The latest
                    ' document of the expediente (the MAX id_documento) is copied into a new
                    ' RenunciaFunciones document in state AceptadoTecnico, titled with the Spanish
                    ' document-type name.
                    If drExpediente.Item("id_documento") <= 0 Then
                        cmd = Database.Item(DataBaseEnum.DBCentral).NewCommand("SELECT MAX(id_documento) FROM documentos WHERE id_expediente = " & CInt(drExpediente.Item("id_expediente")))

                        Dim IDocumentoW As Integer = Database.Item(DataBaseEnum.DBCentral).GetScalarFromQuery(cmd)
                        iIdTipoDocumento = New Number(TiposDocumento.RenunciaFunciones)
                        sDescripcionDocumento = Database.Item(DataBaseEnum.DBCentral).GetScalarFromQuery(Consultas.dbCmdSelectTiposDocumentosTitulosNombre(TiposDocumento.RenunciaFunciones, LanguageConstants.SPANISH_ID))

                        iIdDocumento = CopiarDocumentoParaEntradaDesdeWeb(dbTrans, drExpediente.Item("id_expediente"), _
                                                                             IDocumentoW, EstadosDocumento.AceptadoTecnico, iIdTipoDocumento, sDescripcionDocumento, "", Now, oArgs, New Object() {sUsuario})

                        ' Records "WEB " plus the user as the initial user of the new document. A
                        ' failure here is swallowed so that it does not abort the resignation.
                        Try
                            Dim cmdw As IDbCommand = Consultas.dbCmdUpdateDocumentoAuditoriaUsuarioInicial(drExpediente.Item("id_expediente"), iIdDocumento, "WEB " & sUsuario, TiposAplicacionesOrigen.WEB, 0)
                            cmdw.Transaction = dbTrans
                            Database.Item(DataBaseEnum.DBCentral).ExecuteQuery(cmdw)
                        Catch ew As Exception
                        End Try

                        bExpedienteRecienCreado = True
                    Else
                        'aquí no, está el documento en ModificacionTecnica
                        If ComprobarEstados(drExpediente.Item("id_expediente"), drExpediente.Item("id_documento"), Constantes.EstadosDocumento.PendienteModificacionTecnica) Then
                            ' Existing rows are deleted only when the document is in
                            ' PendienteModificacionTecnica. In any other state the new
                            ' resignations are added alongside the ones already stored.
                            cmd = Consultas.dbCmdDeleteRenunciasFuncionesDeColegiado(drExpediente.Item("id_expediente"), drExpediente.Item("id_documento"), iIdColegiado)
                            cmd.Transaction = dbTrans
                            Database.Item(DataBaseEnum.DBCentral).ExecuteQuery(cmd)
                        End If
                        iIdDocumento = drExpediente.Item("id_documento")
                        bExpedienteRecienCreado = False

                    End If

                    'Para cada renuncia que se quiera hacer en el documento, se inserta un registro en la BBDD
                    If iIdDocumento > 0 Then
                        ' Picks the resignation rows that belong to the current expediente.
                        drs = dtFuncionesRenunciadas.Select(("id_expediente=" & drExpediente.Item("id_expediente")) & "")

                        For i As Integer = 0 To drs.GetLength(0) - 1
                            ' Clearing the observations on non-Otros rows changes the caller's
                            ' DataSet, and the change shows in the returned XML.
                            If drs(i).Item("id_tipo_renuncia_funcion") <> TiposRenunciasFunciones.Otros Then
                                drs(i).Item("observaciones") = ""
                            End If
                            ' id_tipo_documentacion_entregada is optional in the input. Without
                            ' that column, the overload that passes New Number(Nothing) is used.
                            If dtFuncionesRenunciadas.Columns.Contains("id_tipo_documentacion_entregada") Then

                                InsertarRenunciasFunciones(dbTrans, drs(i).Item("id_expediente"), iIdDocumento, iIdColegiado, drs(i).Item("id_tipo_renuncia_funcion"), _
                                                           drs(i).Item("mandar_aviso"), New Number(drs(i).Item("id_tipo_documentacion_entregada")), drs(i).Item("observaciones"), sUsuario)
                            Else

                                InsertarRenunciasFunciones(dbTrans, drs(i).Item("id_expediente"), iIdDocumento, iIdColegiado, drs(i).Item("id_tipo_renuncia_funcion"), _
                                       drs(i).Item("mandar_aviso"), drs(i).Item("observaciones"), sUsuario)
                            End If

                        Next

                        ' On a reused document, the earlier FuncionesEncargado files are removed
                        ' first, so each submission replaces the files instead of adding to them.
                        If bExpedienteRecienCreado = False Then
                            'Se borran los archivos de categoria FuncionesEncargado que haya en el documento
                            EliminarArchivosDocumentacionDeDocumento(dbTrans, drExpediente.Item("id_expediente"), iIdDocumento, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.FuncionesEncargado, TiposArchivosDocumentos.IdentificadorDeRenunciadelEncargado, "", sUsuario, iIdColegiado)
                        End If

                        drs = dtArchivos.Select(("id_expediente=" & drExpediente.Item("id_expediente")) & "")

                        ' Every file row of this expediente is stored as a new archive under
                        ' category FuncionesEncargado and linked to this member.
                        For i As Integer = 0 To drs.GetLength(0) - 1
                            'Se inserta el archivo (no los actualizamos si no que cada vez creamos uno nuevo y borramos los anteriores)
                            Dim iResult As Integer = AsociarArchivoCategoria(dbTrans, drs(i).Item("id_expediente"), iIdDocumento, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.FuncionesEncargado, drs(i).Item("tipo_archivo"), drs(i).Item("obytesarchivo"), drs(i).Item("Nombre_Archivo"), sUsuario, iIdColegiado, 0)
                        Next

                    End If

                    ' The commit happens before the workflow steps below, so those steps run
                    ' outside this transaction and a failure in them leaves the data committed.
                    dbTrans.Commit()


                    ' A new document gets its workflow id looked up and registered as an initial
                    ' process object of kind RenunciaCargoColegiado. A reused document gets a new
                    ' state row instead.
                    If bExpedienteRecienCreado Then
                        'Obtenemos el identificador del proceso y hacemos el inicio del trámite
                        Dim objWorkFlow As New WorkFlowEngine
                        cmd = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, drExpediente.Item("id_expediente"))
                        iIdLoteEnvio = Database.Item(DataBaseEnum.DBCentral).GetScalarFromQuery(cmd)
                        objWorkFlow.InsertObjectInitialProcess(iIdLoteEnvio, Constantes.ObjetoInicioProceso.RenunciaCargoColegiado, Constantes.TiposAccesosObjetoInicioProceso.PROCESOACTUALIZACIONAUTOMATICO)

                    Else
                        'aquí solo se vuelve a PendienteAprobadoTecnico
                        InsertarEstadoDocumento(iIdDocumento, drExpediente.Item("id_expediente"), EstadosDocumento.PendienteAprobadoTecnico, New Object() {sUsuario})

                    End If

                    ' Writes the assigned id back into the caller's row. The returned XML then
                    ' carries it, and a later submission with that id takes the existing-document
                    ' path.
                    drExpediente.Item("id_documento") = iIdDocumento

                Next
            End If

            ' AcceptChanges marks every row as unchanged, so the serialized DataSet carries the
            ' current values without pending-change state.
            dtArchivos.AcceptChanges()
            dtRenuncias.AcceptChanges()

            Dim sXmlDatasetRenuncias As String = Generic.ServiceComponents.XmlUtils.GetXmlDataAndSchemaFromDataset(dSetRenuncias)

            Return sXmlDatasetRenuncias

        Catch ex As LogSavedException
            ' After a commit, an ADO.NET transaction reports no connection, so this check skips a
            ' rollback on a transaction that is already finished.
            If dbTrans IsNot Nothing AndAlso dbTrans.Connection IsNot Nothing Then dbTrans.Rollback()
            Return -1
        Catch ex As Exception
            If dbTrans IsNot Nothing AndAlso dbTrans.Connection IsNot Nothing Then dbTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Return -1
        Finally
            ' Closes whichever per-expediente transaction and connection were opened last. The
            ' ones opened earlier were closed at the start of each later iteration.
            Database.Item(DataBaseEnum.DBCentral).CloseTransaction(dbTrans)
            Database.Item(DataBaseEnum.DBCentral).CloseConnection(dbCon)
            CertificadoTORTAFEN = Nothing
            Arquitecto = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts one resignation row inside the caller's transaction and does not commit. The audit
    ''' values are built from sUsuario. The type and notice flag are Byte, so a value outside 0 to
    ''' 255 fails to convert before the call is made.
    ''' </summary>
    Public Sub InsertarRenunciasFunciones(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdTipoFuncion As Byte, _
                                          ByVal iMandarAViso As Byte, ByVal iTipoDocumentacionEntregada As Number, ByVal sObservaciones As String, ByVal sUsuario As String)
        Dim cmd As IDbCommand
        Dim sDatosAuditoria As String
        Dim sDatosAuditoriaValues As String

        Try
            If Audit.IsAuditColumnsPresent Then
                sDatosAuditoria = Audit.GetSqlInsertIntoStringForAuditColumns
                sDatosAuditoriaValues = Audit.GetSqlInsertValuesStringForAuditColumns(New Object() {sUsuario})
            End If
            cmd = Consultas.dbCmdInsertRenunciasFuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado, iIdTipoFuncion, iMandarAViso, iTipoDocumentacionEntregada, sObservaciones, sDatosAuditoria, sDatosAuditoriaValues)
            cmd.Transaction = dbTrans
            Database.Item(DataBaseEnum.DBCentral).ExecuteQuery(cmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Overload without a delivered-documentation type. It forwards New Number(Nothing) in that
    ''' position and uses the caller's transaction.
    ''' </summary>
    Public Sub InsertarRenunciasFunciones(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdTipoFuncion As Byte, _
                                          ByVal iMandarAViso As Byte, ByVal sObservaciones As String, ByVal sUsuario As String)
        Try
            InsertarRenunciasFunciones(dbTrans, iIdExpediente, iIdDocumento, iIdColegiado, iIdTipoFuncion, iMandarAViso, New Number(Nothing), sObservaciones, sUsuario)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Links an existing archive id to the member on the document, inside the caller's transaction
    ''' and with audit values from sUsuario. It returns the same archive id it was given.
    ''' </summary>
    Private Function InsertarColegiadosArchivos(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdArchivo As Integer, ByVal sUsuario As String) As Integer
        Dim cmd As IDbCommand
        Dim sDatosAuditoria As String
        Dim sDatosAuditoriaValues As String

        Try
            If Audit.IsAuditColumnsPresent Then
                sDatosAuditoria = Audit.GetSqlInsertIntoStringForAuditColumns
                sDatosAuditoriaValues = Audit.GetSqlInsertValuesStringForAuditColumns(New Object() {sUsuario})
            End If

            cmd = Consultas.dbCmdInsertDocumentosColegiadosArchivos(iIdExpediente, iIdDocumento, iIdColegiado, iIdArchivo, sDatosAuditoria, sDatosAuditoriaValues)
            cmd.Transaction = dbTrans
            Database.Item(DataBaseEnum.DBCentral).ExecuteQuery(cmd)

            Return iIdArchivo
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Runs dbCmdDeleteArchivosDeColegiado with the archive id inside the caller's transaction. The
    ''' caller must commit or roll back.
    ''' </summary>
    Private Function EliminarColegiadoArchivos(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdArchivo As Integer) As Integer
        Dim cmd As IDbCommand
        Dim sDatosAuditoria As String
        Dim sDatosAuditoriaValues As String

        Try
            cmd = Consultas.dbCmdDeleteArchivosDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado, iIdArchivo)
            cmd.Transaction = dbTrans
            Database.Item(DataBaseEnum.DBCentral).ExecuteQuery(cmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Runs dbCmdDeleteArchivosDeColegiado for the whole document with True as its third argument,
    ''' inside the caller's transaction and without committing.
    ''' </summary>
    Private Function EliminarColegiadoArchivosCategoriasEnDocumentoEnlazadosAEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Dim cmd As IDbCommand
        Dim sDatosAuditoria As String
        Dim sDatosAuditoriaValues As String

        Try
            cmd = Consultas.dbCmdDeleteArchivosDeColegiado(iIdExpediente, iIdDocumento, True)
            cmd.Transaction = dbTrans
            Database.Item(DataBaseEnum.DBCentral).ExecuteQuery(cmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#End Region

End Class
