' Manages the links between an entity and the owners who hold a copy of it, all against the
' "DBCentral" database. Each method builds its command through Consultas, enlists it in the given
' transaction when there is one, and runs it. Any error other than LogSavedException is logged
' once and replaced by LogSavedException, so callers up the chain rethrow without logging again.
' The compound operations open, commit and close their own transaction only when the caller passes
' Nothing; otherwise the caller's transaction owns every step. They chain lookups, copies, updates
' and link inserts so that all of an owner's copies move together.
Imports System.Data.OleDb
Imports System.Transactions
Imports Generic
Imports Generic.Exceptions
Imports Generic.Log
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Constantes
Partial Public Class Entidad
    Inherits MarshalByRefObject
#Region " Métodos WEB"
#Region " Métodos Actualizacion "

#Region "entidades propietario"

    ''' <summary>
    ''' Removes one entity-owner link through a logical delete command built from the user, context
    ''' and log text. Nothing is run when the existence check finds no matching link, so a repeated
    ''' or unknown delete is a silent no-op.
    ''' </summary>
    Public Sub WebCeEliminarEntidadesPropietario(dbTrans As IDbTransaction, iIdEntidad As Integer, _
                                                 iIdEntidadPropietario As Integer, _
                                                 sUsuario As String, sContexto As String, sLog As String)
        Dim dbCmd As IDbCommand
        Try
            ' Passes True as the flag of the count query, unlike the three-argument overload,
            ' which passes False. The delete therefore depends on whichever subset of links that
            ' flag selects.
            If ExisteEntidadPropietario(dbTrans, iIdEntidad, iIdEntidadPropietario, True) Then
                dbCmd = Consultas.dbCmdDeleteLogicoEntidadesPropietario(iIdEntidad, iIdEntidadPropietario, sUsuario, sContexto, sLog)
                If dbTrans IsNot Nothing Then
                    dbCmd.Transaction = dbTrans
                End If
                ' The affected-row count is stored but not checked, so deleting zero rows is not
                ' reported.
                Dim iRes As Integer = Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End If
        Catch ex As LogSavedException
            ' Already logged further down, so it is passed on unchanged rather than logged a
            ' second time.
            Throw ex
        Catch ex As Exception
            ' Any other failure is written to the server log here and surfaced as
            ' LogSavedException, so every caller sees a single exception type.
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The command is disposed even when the call fails; a Nothing check covers failures
            ' inside the Consultas builder, where no command was assigned.
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sets the consolidation date on the link between the entity and the owner, then records
    ''' "Consolidada" in that link's log. Both statements share the caller's transaction when one is
    ''' given.
    ''' </summary>
    Public Sub WebCeUpdateConsolidarEntidadesPropietario(dbTrans As IDbTransaction, iIdEntidad As Integer, _
                                             iIdEntidadPropietario As Integer, _
                                             sUsuario As String, sContexto As String)
        Dim dbCmd As IDbCommand
        Try
            ' The update command receives the user but not the context, which goes only to the log
            ' update below.
            dbCmd = Consultas.dbCmdUpdateEntidadesPropietariosFechaConsolidacion(iIdEntidad, iIdEntidadPropietario, sUsuario)
            If dbTrans IsNot Nothing Then
                dbCmd.Transaction = dbTrans
            End If
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
            ' Runs after the date update, so a failure in the log step throws after the date
            ' statement has already run; only the caller's transaction can undo both.
            WebCeUpdateLogEntidadesPropietario(dbTrans, iIdEntidad, iIdEntidadPropietario, sContexto, "Consolidada")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Writes the context and log text onto an existing entity-owner link. It serves as the shared
    ''' logging step for the other link operations.
    ''' </summary>
    Public Sub WebCeUpdateLogEntidadesPropietario(dbTrans As IDbTransaction, iIdEntidad As Integer, _
                                                 iIdEntidadPropietario As Integer, _
                                                 sContexto As String, sLog As String)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdUpdateEntidadesPropietariosLog(iIdEntidad, iIdEntidadPropietario, sContexto, sLog)
            If dbTrans IsNot Nothing Then
                dbCmd.Transaction = dbTrans
            End If
            Dim iRes As Integer = Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Convenience overload that checks for the link with the flag set to False.
    ''' </summary>
    Public Function ExisteEntidadPropietario(dbTrans As IDbTransaction, _
                                               iIdEntidad As Integer, _
                                               iIdEntidadPropietario As Integer) As Boolean
        Try
            ' Errors from the inner overload already arrive as LogSavedException, so the generic
            ' branch below only catches faults in this wrapper itself.
            Return ExisteEntidadPropietario(dbTrans, iIdEntidad, iIdEntidadPropietario, False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Counts the matching links with a scalar query and reports True for any count above zero. A
    ''' count of 0 or a null-like scalar leaves bRes at its default of False.
    ''' </summary>
    Public Function ExisteEntidadPropietario(dbTrans As IDbTransaction, _
                                        iIdEntidad As Integer, _
                                        iIdEntidadPropietario As Integer, _
                                        bSolosinConsolidadar As Boolean) As Boolean
        Dim dbCmd As IDbCommand
        Dim iNumContactos As Integer
        Dim bRes As Boolean
        Try
            ' The flag is passed straight to the query builder; the two-argument overload passes
            ' False and the delete passes True.
            dbCmd = Consultas.dbCmdSelectCountEntidadesPropietario(iIdEntidad, iIdEntidadPropietario, bSolosinConsolidadar)
            If dbTrans IsNot Nothing Then
                dbCmd.Transaction = dbTrans
            End If
            iNumContactos = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            ' Existence only, not uniqueness: a count of 3 returns True just as 1 does.
            If iNumContactos > 0 Then
                bRes = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bRes
    End Function
    ''' <summary>
    ''' Same count test keyed by tax identifier instead of entity id. The colegiado propagation uses
    ''' it to learn whether an owner already holds a copy of the entity with that identifier.
    ''' </summary>
    Public Function ExisteEntidadPropietario(dbTrans As IDbTransaction, _
                                        sNif As String, _
                                        iIdEntidadPropietario As Integer) As Boolean
        Dim dbCmd As IDbCommand
        Dim iNumContactos As Integer
        Dim bRes As Boolean
        Try
            ' This builder takes no consolidation flag, so the flag-based filter of the id
            ' overload does not take part here.
            dbCmd = Consultas.dbCmdSelectCountEntidadesPropietario(sNif, iIdEntidadPropietario)
            If dbTrans IsNot Nothing Then
                dbCmd.Transaction = dbTrans
            End If
            iNumContactos = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            If iNumContactos > 0 Then
                bRes = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bRes
    End Function
    ''' <summary>
    ''' Returns the current-entity id linked to the given entity and owner, optionally filtered by
    ''' identifier. When the scalar comes back as 0 the method returns -1, and callers test for that
    ''' value.
    ''' </summary>
    Public Function WebCeGetIdEntidadActualDeEntidad(dbTrans As IDbTransaction, _
                                         iIdEntidad As Integer, _
                                         iIdEntidadPropietario As Integer, _
                                         Optional sNif As String = "") As Integer
        Dim dbCmd As IDbCommand
        Dim iIdEntidadActual As Integer
        Try
            dbCmd = Consultas.dbCmdSelectIdEntidadActualDeEntidadEnPropietario(iIdEntidad, iIdEntidadPropietario, sNif)
            If dbTrans IsNot Nothing Then
                dbCmd.Transaction = dbTrans
            End If
            iIdEntidadActual = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            ' The scalar 0 is mapped to the -1 sentinel; for example, a query that finds no row
            ' yields 0, and the method returns -1.
            If iIdEntidadActual = 0 Then
                iIdEntidadActual = -1
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return iIdEntidadActual
    End Function
    ''' <summary>
    ''' Loads the link rows of an entity for one owner into a DataSet table named "Entidades" and
    ''' returns that table. The identifier filter is always passed as an empty string here.
    ''' </summary>
    Public Function WebCeGetInfoEntidadesPropietariosDeEntidad(dbTrans As IDbTransaction, _
                                         iIdEntidad As Integer, _
                                         iIdEntidadPropietario As Integer, _
                                         bSoloSinConsolidar As Boolean) As DataTable
        Dim dbCmd As IDbCommand
        Dim dsEntidades As New DataSet
        Try
            ' The empty string fills the identifier argument that
            ' WebCeGetInfoEntidadesPropietariosDeEntidadActual exposes as optional.
            dbCmd = Consultas.dbCmdSelectInfoEntidadesPropietariosDeEntidad(iIdEntidad, iIdEntidadPropietario, _
                                                                            bSoloSinConsolidar, _
                                                                            "")
            If dbTrans IsNot Nothing Then
                dbCmd.Transaction = dbTrans
            End If
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsEntidades, "Entidades")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        ' The table name must match the one given to GetDataSetFromQuery, or this lookup returns
        ' Nothing.
        Return dsEntidades.Tables("Entidades")

    End Function
    ''' <summary>
    ''' Same load as the previous method, but keyed by the current-entity id.
    ''' WebCeActualizaEntidadActualYDerivadas uses it to find every entity that must follow an
    ''' update of the current one.
    ''' </summary>
    Public Function WebCeGetInfoEntidadesPropietariosDeEntidadActual(dbTrans As IDbTransaction, _
                                                                     iIdEntidadActual As Integer, _
                                                                     iIdEntidadPropietario As Integer, _
                                                                     bSoloSinConsolidar As Boolean,
                                                                     Optional sNif As String = "") As DataTable
        Dim dbCmd As IDbCommand
        Dim dsEntidades As New DataSet
        Try
            dbCmd = Consultas.dbCmdSelectInfoEntidadesPropietariosDeEntidadActual(iIdEntidadActual, iIdEntidadPropietario, _
                                                                            bSoloSinConsolidar, sNif)
            If dbTrans IsNot Nothing Then
                dbCmd.Transaction = dbTrans
            End If
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsEntidades, "Entidades")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dsEntidades.Tables("Entidades")

    End Function
    ''' <summary>
    ''' Returns the id of the current entity registered under the given identifier. When none
    ''' exists, it creates one by copying iIdEntidadActualPropietario with owner 0.
    ''' </summary>
    Public Function WebCeInsertaActualizaEntidadActualColegio(dbTransGlobal As IDbTransaction, bEsPromotor As Boolean, _
                                                              iIdEntidadActualPropietario As Integer, sNif As String, _
                                                              iTipoEntidad As Constantes.TiposEntidades, _
                                                              sNombre As String, sApellido1 As String, sApellido2 As String, _
                                                              iTipoOrganismo As Constantes.TiposOrganismos, _
                                                              sObservaciones As String, dTableInfoContacto As DataTable, _
                                                              iIdEntidadPropietario As Integer, _
                                                              sUsuario As String, sContexto As String, sLog As String) As Integer
        Dim oEntidad As New Entidad
        Try
            ' The lookup runs through a fresh Entidad instance but inside the caller's
            ' transaction, so it sees uncommitted rows of that transaction.
            Dim iIdEntidadActual As Integer = oEntidad.WebCeGetIdEntidadActualDeEntidad(dbTransGlobal, -1, 0, sNif)
            ' A result of -1 from WebCeGetIdEntidadActualDeEntidad means no match; only then is a
            ' copy made. This path passes False as CopiarEntidad's fifth argument, while the
            ' working-copy paths pass True.
            If iIdEntidadActual = -1 Then
                iIdEntidadActual = CopiarEntidad(dbTransGlobal, bEsPromotor, iIdEntidadActualPropietario, 0, False, sUsuario, sContexto, _
                                                 sLog & " Inserta Entidad copia para ORGX con nif " & sNif)
            End If
            Return iIdEntidadActual
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Inserts a new current entity and then a copy of it for the owner, both in one transaction.
    ''' The new current id goes back through the ByRef argument, and the copy id is the return
    ''' value.
    ''' </summary>
    Public Function WebCeInsertaEntidadActualYCopia(dbTransGlobal As IDbTransaction, bEsPromotor As Boolean, _
                                                    ByRef iIdEntidadActual As Integer, sNif As String, _
                                                    iTipoEntidad As Constantes.TiposEntidades, _
                                                    sNombre As String, sApellido1 As String, sApellido2 As String, _
                                                    iTipoOrganismo As Constantes.TiposOrganismos, _
                                                    sObservaciones As String, dTableInfoContacto As DataTable, _
                                                    iTipoProfesional As Constantes.TiposProfesionales, sNumColegiado As String, _
                                                    iIdEntidadPropietario As Integer, _
                                                    sUsuario As String, sContexto As String, sLog As String) As Integer
        Dim iIdEntidadCopia As Integer
        Dim dbTrans As IDbTransaction
        Dim dbConn As IDbConnection
        Try
            ' With no caller transaction a private one is opened, so the insert and the copy
            ' commit or roll back together.
            If dbTransGlobal Is Nothing Then
                dbTrans = Database.Item("DBCentral").OpenTransaction()
            Else
                dbTrans = dbTransGlobal
            End If
            dbConn = dbTrans.Connection
            ' The current entity must exist before CopiarEntidad runs, because the copy is made
            ' from iIdEntidadActual.
            iIdEntidadActual = WebCeInsertaEntidadPromotorOProfesional(dbTrans, bEsPromotor, sNif, iTipoEntidad, sNombre, sApellido1, sApellido2, _
                                                                       iTipoOrganismo, sObservaciones, dTableInfoContacto, iTipoProfesional, _
                                                                       sNumColegiado, iIdEntidadPropietario, sUsuario)
            ' IIf evaluates both texts and picks "promotor" or "profesional" for the log line,
            ' based on bEsPromotor.
            iIdEntidadCopia = CopiarEntidad(dbTrans, bEsPromotor, iIdEntidadActual, iIdEntidadPropietario, True, sUsuario, sContexto, _
                                            sLog & " Inserta Entidad " & IIf(bEsPromotor, "promotor", "profesional") & " copia para trabajo con nif " & sNif)
            ' Commits only a transaction this method opened; a caller's transaction is left for
            ' the caller to commit.
            If dbTransGlobal Is Nothing Then
                dbTrans.Commit()
            End If
        Catch ex As LogSavedException
            ' Rolls back only a transaction this method opened; with a caller transaction, the
            ' rollback decision stays with the caller.
            If dbTransGlobal Is Nothing Then
                If dbTrans IsNot Nothing Then dbTrans.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If dbTransGlobal Is Nothing Then
                If dbTrans IsNot Nothing Then dbTrans.Rollback()
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Closes the private transaction and its connection on every path. The connection is
            ' read before any work, so it is still known after commit or rollback.
            If dbTransGlobal Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbConn)
            End If
        End Try
        Return iIdEntidadCopia
    End Function
    ''' <summary>
    ''' Updates the current entity and the entities that derive from it, then makes sure the owner
    ''' has a working copy. When iIdEntidadEnTrabajo is -1, a copy is created; otherwise the given
    ''' copy is updated and linked. It returns the working-copy id, new or unchanged.
    ''' </summary>
    Public Function WebCeActualizaEntidadActualYCreaoActualizaCopia(dbTransGlobal As IDbTransaction, bEsPromotor As Boolean, _
                                                                    iIdEntidadActual As Integer, iIdEntidadEnTrabajo As Integer, _
                                                                    iTipoEntidad As Constantes.TiposEntidades, sNif As String, _
                                                                    sNombre As String, sApellido1 As String, sApellido2 As String, _
                                                                    iTipoOrganismo As Constantes.TiposOrganismos, _
                                                                    sObservaciones As String, dTableInfoContacto As DataTable, _
                                                                    iTipoProfesional As Constantes.TiposProfesionales, _
                                                                    sNumColegiadoProfesional As String, _
                                                                    iIdEntidadPropietario As Integer, _
                                                                    sUsuario As String, sContextoLog As String, sLog As String) As Integer
        Dim dbTrans As IDbTransaction
        Dim dbConn As IDbConnection
        Try
            If dbTransGlobal Is Nothing Then
                dbTrans = Database.Item("DBCentral").OpenTransaction()
            Else
                dbTrans = dbTransGlobal
            End If
            dbConn = dbTrans.Connection
            ' Passes the fixed value 15 in the organism-type position instead of iTipoOrganismo.
            ' The working copy updated below does receive iTipoOrganismo.
            WebCeActualizaEntidadActualYDerivadas(dbTrans, bEsPromotor, iIdEntidadActual, sNif, iTipoEntidad, sNombre, sApellido1, sApellido2, _
                                                  15, sObservaciones, dTableInfoContacto, iTipoProfesional, sNumColegiadoProfesional, _
                                                  iIdEntidadPropietario, sUsuario)
            ' -1 is the "no working copy yet" value, matching the sentinel that
            ' WebCeGetIdEntidadActualDeEntidad returns.
            If iIdEntidadEnTrabajo = -1 Then
                iIdEntidadEnTrabajo = CopiarEntidad(dbTrans, bEsPromotor, iIdEntidadActual, iIdEntidadPropietario, True, sUsuario, sContextoLog, sLog)
                ' Writes a trace of the copy through the error-log writer, using its two-string
                ' overload.
                Server.LogServer.SaveErrorInLogFile(" Copiando entidad actual " & iIdEntidadActual, "  en trabajo " & iIdEntidadEnTrabajo.ToString())
            Else
                Server.LogServer.SaveErrorInLogFile(" Enc actualizando entidad en trabajo " & iIdEntidadEnTrabajo, " y Entidad actual " & iIdEntidadActual.ToString())
                ' The existing working copy gets the same field values as the current entity, then
                ' a link row ties it to the owner and the current entity.
                WebCeActualizaEntidadPromotorOProfesional(dbTrans, bEsPromotor, iIdEntidadEnTrabajo, iTipoEntidad, sNombre, sApellido1, sApellido2, _
                                                          iTipoOrganismo, sObservaciones, dTableInfoContacto, iTipoProfesional, _
                                                          sNumColegiadoProfesional, iIdEntidadPropietario, sUsuario)
                WebCeInsertEntidadesPropietario(dbTrans, iIdEntidadEnTrabajo, iIdEntidadPropietario, iIdEntidadActual, sUsuario, sContextoLog, sLog)
            End If
            If dbTransGlobal Is Nothing Then
                dbTrans.Commit()
            End If
        Catch ex As LogSavedException
            If dbTransGlobal Is Nothing Then
                If dbTrans IsNot Nothing Then dbTrans.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If dbTransGlobal Is Nothing Then
                If dbTrans IsNot Nothing Then dbTrans.Rollback()
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbTransGlobal Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbConn)
            End If
        End Try
        Return iIdEntidadEnTrabajo
    End Function
    ''' <summary>
    ''' For each architect colegiado in dtColegiados other than the creator, ensures that colegiado
    ''' holds a current copy of the entity and a link from the working entity to that copy. Owners
    ''' that already hold a copy for the identifier get it updated; the others get a new copy.
    ''' </summary>
    Public Sub WebCeCrearOActualizarEntidadActualAOtrosColegiadosEnTrabajo(dbTransGlobal As IDbTransaction, bEsPromotor As Boolean, _
                                                                           iIdEntidadActual As Integer, iIdEntidadEnTrabajo As Integer, _
                                                                           sNifEntidad As String, iTipoEntidad As Constantes.TiposEntidades, _
                                                                           sNombre As String, sApellido1 As String, sApellido2 As String, _
                                                                           iTipoOrganismo As Constantes.TiposOrganismos, _
                                                                           sObservaciones As String, dTableInfoContacto As DataTable, _
                                                                           iTipoProfesional As Constantes.TiposProfesionales, _
                                                                           sNumeroColegiado As String, dtColegiados As DataTable, _
                                                                           iIdEntidadPropietarioCreador As Integer, _
                                                                           sUsuario As String, sContexto As String, sLog As String)
        Dim iIdEntidadCopia As Integer
        Dim drColegiado As DataRow
        Dim dbTrans As IDbTransaction
        Dim dbConn As IDbConnection
        Dim iIdEntidadColegiado, iIdColegiado As Integer
        Try
            If dbTransGlobal Is Nothing Then
                dbTrans = Database.Item("DBCentral").OpenTransaction()
            Else
                dbTrans = dbTransGlobal
            End If
            dbConn = dbTrans.Connection
            ' All rows run in one transaction, so a failure on any colegiado undoes the copies and
            ' links made for the earlier ones, when this method owns the transaction.
            For Each drColegiado In dtColegiados.Rows
                ' Rows of any other colegiado type are skipped entirely.
                If drColegiado("id_tipo_colegiado") = TiposColegiados.Arquitectos Then
                    ' Accepts tables that carry either "id_colegiado" or "id_colegiado_actual";
                    ' the column check is made on the table, so every row uses the same column.
                    If dtColegiados.Columns.Contains("id_colegiado") Then
                        iIdEntidadColegiado = GetIdEntidadDeColegiado(dbTrans, CInt(drColegiado("id_colegiado")))
                        iIdColegiado = CInt(drColegiado("id_colegiado"))
                    Else
                        iIdEntidadColegiado = GetIdEntidadDeColegiado(dbTrans, CInt(drColegiado("id_colegiado_actual")))
                        iIdColegiado = CInt(drColegiado("id_colegiado_actual"))
                    End If
                    ' The creator already owns the working entity, so no copy is made for them.
                    If Not (iIdEntidadColegiado = iIdEntidadPropietarioCreador) Then
                        ' Example: with identifier X and colegiado entity 42, no link for X under
                        ' 42 leads to a new copy and two links. An existing link leads instead to
                        ' an update of the copy found by identifier.
                        If Not ExisteEntidadPropietario(dbTrans, sNifEntidad, iIdEntidadColegiado) Then
                            ' This path passes empty context and log strings to CopiarEntidad; the
                            ' descriptive log text goes to the link inserts below.
                            iIdEntidadCopia = CopiarEntidad(dbTrans, bEsPromotor, iIdEntidadActual, iIdEntidadColegiado, False, sUsuario, "", "")
                            ' Registers the new copy under the colegiado with the copy as its own
                            ' current entity.
                            WebCeInsertEntidadesPropietario(dbTrans, iIdEntidadCopia, iIdEntidadColegiado, iIdEntidadCopia, sUsuario, sContexto, _
                                                            sLog & " Asigna entidad copia actual de entidad con nif " & sNifEntidad & "  a Col." & _
                                                            iIdColegiado.ToString() & " con id_entidad " & iIdEntidadColegiado.ToString() & ".")
                            ' Links the working entity to the colegiado and points that link at
                            ' the new copy, so the colegiado sees the working entity through its
                            ' own copy.
                            WebCeInsertEntidadesPropietario(dbTrans, iIdEntidadEnTrabajo, iIdEntidadColegiado, iIdEntidadCopia, sUsuario, sContexto, _
                                                            sLog & " Asigna entidad con nif " & sNifEntidad & " en trabajo a Col." & _
                                                            iIdColegiado.ToString() & " con id_entidad " & iIdEntidadColegiado.ToString() & ".")
                        Else
                            ' -1 as the entity with the identifier makes the lookup find the
                            ' colegiado's existing copy by identifier.
                            iIdEntidadCopia = WebCeGetIdEntidadActualDeEntidad(dbTrans, -1, iIdEntidadColegiado, sNifEntidad)
                            ' The update is stamped with the creator as owner, not with the
                            ' colegiado being processed.
                            WebCeActualizaEntidadPromotorOProfesional(dbTrans, bEsPromotor, iIdEntidadCopia, iTipoEntidad, sNombre, sApellido1, sApellido2, _
                                                                      iTipoOrganismo, sObservaciones, dTableInfoContacto, iTipoProfesional, _
                                                                      sNumeroColegiado, iIdEntidadPropietarioCreador, sUsuario)
                            ' Only the working-entity link is inserted here; the copy's own link
                            ' already exists from when it was created.
                            WebCeInsertEntidadesPropietario(dbTrans, iIdEntidadEnTrabajo, iIdEntidadColegiado, iIdEntidadCopia, sUsuario, sContexto, _
                                                            sLog & " Asigna-actualiza entidad con nif " & sNifEntidad & " en trabajo a Col." & _
                                                            iIdColegiado.ToString() & " con id_entidad " & iIdEntidadColegiado.ToString() & ".")
                        End If
                    End If
                End If
            Next
            ' Commits only when the transaction was opened by this method.
            If dbTransGlobal Is Nothing Then
                dbTrans.Commit()
            End If
        Catch ex As LogSavedException
            If dbTransGlobal Is Nothing Then
                If dbTrans IsNot Nothing Then dbTrans.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If dbTransGlobal Is Nothing Then
                If dbTrans IsNot Nothing Then dbTrans.Rollback()
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbTransGlobal Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbConn)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Updates the current entity, then pushes the same values to each entity listed in its links
    ''' for the owner. Both steps run in one transaction, either the caller's or a private one.
    ''' </summary>
    Public Sub WebCeActualizaEntidadActualYDerivadas(dbtransGlobal As IDbTransaction, bEsPromotor As Boolean, _
                                                     iIdEntidadActual As Integer, sNif As String, iIdTipoEntidad As Integer, _
                                                     sNombre As String, sApellido1 As String, sApellido2 As String, _
                                                     iIdTipoOrganismo As Integer, sObservaciones As String, _
                                                     dTableInfoContacto As DataTable, _
                                                     iTipoProfesional As Constantes.TiposProfesionales, sNumColegiado As String, _
                                                     iIdEntidadPropietario As Integer, sUsuario As String)
        Dim dbConn As IDbConnection
        Dim dbTrans As IDbTransaction
        Dim drEntidad As DataRow
        Dim dtEntidades As DataTable
        Try
            If dbtransGlobal Is Nothing Then
                dbTrans = Database.Item("DBCentral").OpenTransaction()
                dbConn = dbTrans.Connection
            Else
                dbTrans = dbtransGlobal
                dbConn = dbtransGlobal.Connection
            End If
            ' The linked rows are read before the current entity is updated, with the flag True,
            ' so the list reflects the links as they stood before this update.
            dtEntidades = WebCeGetInfoEntidadesPropietariosDeEntidadActual(dbTrans, iIdEntidadActual, iIdEntidadPropietario, True)
            ' The organism type is passed as the fixed value 15 here too; the iIdTipoOrganismo
            ' parameter does not reach this update.
            WebCeActualizaEntidadPromotorOProfesional(dbTrans, bEsPromotor, iIdEntidadActual, iIdTipoEntidad, sNombre, sApellido1, sApellido2, _
                                                      15, sObservaciones, dTableInfoContacto, iTipoProfesional, sNumColegiado, _
                                                      iIdEntidadPropietario, sUsuario)
            ' Each row's id_entidad is updated with the same values; an empty table leaves only
            ' the current entity changed.
            For Each drEntidad In dtEntidades.Rows
                WebCeActualizaEntidadYEntidadesActualesDeOtrosPropietarios(dbTrans, bEsPromotor, CInt(drEntidad("id_entidad")), iIdTipoEntidad, _
                                                                           sNombre, sApellido1, sApellido2, 15, sObservaciones, _
                                                                           dTableInfoContacto, iTipoProfesional, sNumColegiado, _
                                                                           iIdEntidadPropietario, sUsuario)
            Next
            If dbtransGlobal Is Nothing Then
                dbTrans.Commit()
            End If
        Catch ex As LogSavedException
            ' A committed or rolled-back ADO.NET transaction reports a Nothing connection, so this
            ' check skips Rollback on a transaction that is already completed.
            If dbtransGlobal Is Nothing AndAlso dbTrans IsNot Nothing AndAlso dbTrans.Connection IsNot Nothing Then
                dbTrans.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If dbtransGlobal Is Nothing AndAlso dbTrans IsNot Nothing AndAlso dbTrans.Connection IsNot Nothing Then
                dbTrans.Rollback()
            End If
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Cleanup also checks that the transaction was opened, so a failure inside
            ' OpenTransaction does not lead to closing a transaction that never existed.
            If dbtransGlobal Is Nothing AndAlso dbTrans IsNot Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbConn)
            End If
        End Try
    End Sub

#End Region


#End Region
#End Region
End Class
