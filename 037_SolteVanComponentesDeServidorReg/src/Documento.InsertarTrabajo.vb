' Adds a work to an expediente from the web and adds a professional, with its functions, to a
' document; both are part of the Documento class. WebCeInsertTrabajo builds a messages table, runs
' the checks on it, and only on a clean result saves the work, registers its professionals and
' loads the work's data into the returned DataSet. InsertarProfesionalDeDocumento runs one insert
' for the professional and one per function id, each on the transaction it is given. Both methods
' treat LogSavedException as an error already logged, and write any other exception to the log
' file themselves.
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.ServiceComponents

Partial Public Class Documento

    ''' <summary>
    ''' Adds a work (trabajo) to an expediente from the web: runs every check of a new work
    ''' (WebCeComprobacionesCompletasInsertTrabajo); when none stops it, stores the work
    ''' (WebCeGuardarTrabajoNuevo) and its professionals, and returns it in table "Trabajos". The processing
    ''' messages always come back in table "MensajesProcesado"; errors are returned there, not thrown.
    ''' </summary>
    Public Function WebCeInsertTrabajo(ByVal iIdExpediente As Integer, ByVal dtFechaEntrada As Date, ByVal IdTipoGrupoObra As Integer, ByVal IdTipoTramiteMunicipal As Integer, _
                                       ByVal IdTipoFase As Integer, ByVal IdTipoTramite As Byte, ByVal iIdTipoTrabajo As Integer, ByVal sObservaciones As String, _
                                       ByVal EsNuevo As Byte, ByVal EsCorreccionBasica As Byte, ByVal EsCorreccionSustancial As Byte, ByVal EsRequeridoAdministracion As Byte, _
                                       ByVal iEnvioAdministracion As Byte, ByVal dTableColegiados As DataTable, ByVal dTablePromotores As DataTable, ByVal dTableProfesionales As DataTable, _
                                       ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal bIgnorarObservaciones As Boolean, ByVal sUsuario As String) As DataSet
        Dim dSetResult As New DataSet
        Dim dTableMensajesProcesado As New DataTable
        Dim bHayIncidencias As Boolean
        Dim bHayObservaciones As Boolean
        Dim iIdTrabajo As Integer
        Try
            ' If building the table fails, the empty table from the declaration is still what
            ' Finally adds.
            dTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()

            WebCeComprobacionesCompletasInsertTrabajo(dTableMensajesProcesado, bHayIncidencias, bHayObservaciones, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, _
                                                      iIdExpediente, dtFechaEntrada, IdTipoGrupoObra, IdTipoTramiteMunicipal, IdTipoFase, IdTipoTramite, iIdTipoTrabajo, _
                                                      dTableColegiados, dTablePromotores, dTableProfesionales)

            ' The work is saved only when the checks set neither flag, so an observation alone
            ' also blocks the save.
            If Not bHayIncidencias AndAlso Not bHayObservaciones Then
                ' The user name is wrapped in an object array to serve as the audit values of the
                ' new rows.
                iIdTrabajo = WebCeGuardarTrabajoNuevo(iIdExpediente, IdTipoGrupoObra, IdTipoTramiteMunicipal, IdTipoFase, IdTipoTramite, iIdTipoTrabajo, sObservaciones, _
                                                      EsNuevo, EsCorreccionBasica, EsCorreccionSustancial, EsRequeridoAdministracion, iEnvioAdministracion, iIdioma, _
                                                      dTableColegiados, dTablePromotores, iIdEntidadPropietario, New Object() {sUsuario})
                ' A missing or empty professionals table simply skips this step.
                If dTableProfesionales IsNot Nothing AndAlso dTableProfesionales.Rows.Count > 0 Then
                    WebCeDarDeAltaProfesionalesEnTrabajo(iIdExpediente, iIdTrabajo, dTableProfesionales, iIdEntidadPropietario, sUsuario)
                End If
                WebCeDatosTrabajo(iIdExpediente, iIdTrabajo, iIdioma, iIdEntidadPropietario, dSetResult)
            End If

        Catch ex As Generic.Log.LogSavedException
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
        Catch ex As Exception
            ' Other exceptions are only written to the log file, and no message row is added for
            ' them.
            LogServer.SaveErrorInLogFile(ex)
        Finally
            ' Runs on every path, so the messages table is always returned; the copy is added
            ' instead of the working table itself.
            dSetResult.Tables.Add(dTableMensajesProcesado.Copy)
        End Try

        Return dSetResult
    End Function

    ''' <summary>
    ''' Adds a professional to a document (documentos_profesionales) with its share and signing flag, and the
    ''' functions listed in sIdsFunciones (ids separated by commas). Joins dbTrans when one is given.
    ''' </summary>
    Public Sub InsertarProfesionalDeDocumento(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                              ByVal iIdProfesional As Integer, ByVal iIdTipoProfesional As Integer, _
                                              ByVal fPorcentaje As Single, ByVal iFirma As Byte, ByVal sIdsFunciones As String, ByVal oAuditValues As Object)
        Dim dbCmd As IDbCommand
        Dim sAuditInto As String = ""
        Dim sAuditValues As String = ""
        Try
            ' Without audit columns both strings stay empty and the inserts carry no audit data.
            If Audit.IsAuditColumnsPresent Then
                sAuditInto = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            dbCmd = dbCmdInsertProfesionalDocumento(iIdExpediente, iIdDocumento, iIdProfesional, fPorcentaje, 0, iFirma, sAuditInto, sAuditValues)
            ' Every command gets the same transaction, so the professional and its functions are
            ' written together.
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            ' In Visual Basic a Nothing string also equals "", so Nothing skips the loop as well.
            If sIdsFunciones <> "" Then
                ' For "3,7" this runs two inserts with ids 3 and 7; an empty or non-numeric piece,
                ' as in "3,,7", makes CInt throw.
                For Each sIdFuncion As String In sIdsFunciones.Split(CChar(","))
                    dbCmd = dbCmdInsertFuncionDeProfesional(iIdExpediente, iIdDocumento, iIdProfesional, CInt(sIdFuncion), sAuditInto, sAuditValues)
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                Next
            End If
        Catch oEx As LogSavedException
            ' Already logged, so it is passed on without logging it again.
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            ' Other errors are logged here and then replaced by a LogSavedException, so callers do
            ' not log them a second time.
            Throw New LogSavedException
        End Try
    End Sub

End Class
