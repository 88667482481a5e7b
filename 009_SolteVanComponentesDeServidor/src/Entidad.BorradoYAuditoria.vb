' Deletes entities and their dependent contact data, reads bank-account data, and stamps audit
' fields, all against the DBCentral database. Deletion funnels into BorrarEntidad: the role
' wrappers first remove an Encargantes or Profesionales row when no document still uses it, then
' call BorrarEntidad. BorrarEntidad refuses to delete an entity still referenced as architect,
' document encargante or representative; otherwise it removes link rows, the entity row, and
' finally the addresses, phones and mails. A transaction passed in is shared by every step and
' left for the caller to finish. With Nothing, BorrarEntidad opens, commits or rolls back, and
' closes its own. Apart from BorrarDomicilioDeEntidad, the methods let LogSavedException pass
' untouched and log any other exception before replacing it with LogSavedException, so an error is
' logged once.
Imports System.Data
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Utilidades
Imports SolteVan.ComponentesDeServidor.Consultas

Partial Public Class Entidad
    
    Inherits System.MarshalByRefObject

#Region " Seccion Codigo Restringido "

#End Region ' Fin Seccion Codigo Restringido

    ''' <summary>
    ''' Expects dSetIds to hold tables named "Domicilios", "Telefonos" and "Mails", each with the id
    ''' in column 0, as built by DameIdsDomiciliosTelefonosMails in BorrarEntidad. Every command
    ''' joins dbTrans, so the deletes commit or roll back with the caller's work.
    ''' </summary>
    Public Sub BorrarDomsTelsMails(ByVal dSetIds As DataSet, ByRef dbTrans As IDbTransaction)
        Try
            Dim i As Integer
            Dim dbCmd As IDbCommand

            ' For each address id, the row in DATOS_objetos_Domicilios is deleted before the
            ' DATOS_Domicilios row. The phone and mail loops below follow the same order: link row
            ' first, then the detail row.
            For i = 0 To dSetIds.Tables("Domicilios").Rows.Count - 1
                Try
                    dbCmd = Consultas.dbCmdDeleteGenerico(CInt(dSetIds.Tables("Domicilios").Rows(i)(0)), "DATOS_objetos_Domicilios", "Id_Domicilio")
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    dbCmd = Consultas.dbCmdDeleteGenerico(CInt(dSetIds.Tables("Domicilios").Rows(i)(0)), "DATOS_Domicilios", "Id_Domicilio")
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                Catch ex As Exception
                    ' A foreign-key violation is swallowed per row, so a detail row still
                    ' referenced elsewhere is kept and the loop continues with the next id. If the
                    ' first delete of a row fails this way, the second delete for that id is
                    ' skipped. Any other error is rethrown to the outer handler.
                    If Not Database.Item("DBCentral").CheckErrorNumber(ex, DBProvider.ErrorTypes.ForeignKeyViolation) Then Throw ex
                End Try
            Next

            For i = 0 To dSetIds.Tables("Telefonos").Rows.Count - 1
                Try
                    dbCmd = Consultas.dbCmdDeleteGenerico(CInt(dSetIds.Tables("Telefonos").Rows(i)(0)), "DATOS_ENTIDADES_Entidades_Telefonos", "Id_Telefono")
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    dbCmd = Consultas.dbCmdDeleteGenerico(CInt(dSetIds.Tables("Telefonos").Rows(i)(0)), "DATOS_ENTIDADES_Telefonos", "Id_Telefono")
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                Catch ex As Exception
                    If Not Database.Item("DBCentral").CheckErrorNumber(ex, DBProvider.ErrorTypes.ForeignKeyViolation) Then Throw ex
                End Try
            Next

            For i = 0 To dSetIds.Tables("Mails").Rows.Count - 1
                Try
                    dbCmd = Consultas.dbCmdDeleteGenerico(CInt(dSetIds.Tables("Mails").Rows(i)(0)), "DATOS_ENTIDADES_Entidades_Mail", "Id_Mail")
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    dbCmd = Consultas.dbCmdDeleteGenerico(CInt(dSetIds.Tables("Mails").Rows(i)(0)), "DATOS_ENTIDADES_Mail", "Id_Mail")
                    dbCmd.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                Catch ex As Exception
                    If Not Database.Item("DBCentral").CheckErrorNumber(ex, DBProvider.ErrorTypes.ForeignKeyViolation) Then Throw ex
                End Try
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Counts, under the given transaction, how often the entity appears as an architect. Any count
    ''' above zero gives True; zero leaves the Boolean at its default False. Running inside dbtrans
    ''' lets the count see changes already made by the same transaction.
    ''' </summary>
    Private Function ExisteEntidadEnArquitectos(ByVal iIdEntidad As Integer, ByVal dbtrans As IDbTransaction) As Boolean
        Dim bExiste As Boolean
        Try
            Dim dbCmd As IDbCommand = Consultas.SelectCountArquitectos(iIdEntidad)
            dbCmd.Transaction = dbtrans
            If CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)) > 0 Then bExiste = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return bExiste
    End Function

    ''' <summary>
    ''' Same count pattern as ExisteEntidadEnArquitectos. Here it counts documents that have the
    ''' entity as encargante; this drives the -2 result in BorrarEntidad.
    ''' </summary>
    Private Function ExisteEntidadEnEncargantes(ByVal iIdEntidad As Integer, ByVal dbtrans As IDbTransaction) As Boolean
        Dim bExiste As Boolean
        Try
            Dim dbCmd As IDbCommand = Consultas.SelectCountDocumentosComoEncargante(iIdEntidad)
            dbCmd.Transaction = dbtrans
            If CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)) > 0 Then bExiste = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return bExiste
    End Function

    ''' <summary>
    ''' Same count pattern, counting encargantes that have the entity as representative; this drives
    ''' the -3 result in BorrarEntidad.
    ''' </summary>
    Private Function ExisteEntidadEnRepresentantes(ByVal iIdEntidad As Integer, ByVal dbtrans As IDbTransaction) As Boolean
        Dim bExiste As Boolean
        Try
            Dim dbCmd As IDbCommand = Consultas.SelectCountEncargantesComoRepresentante(iIdEntidad)
            dbCmd.Transaction = dbtrans
            If CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)) > 0 Then bExiste = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return bExiste
    End Function

    ''' <summary>
    ''' Passes Nothing as the transaction, so BorrarEntidad manages its own. It returns
    ''' BorrarEntidad's code unchanged: 0 deleted, -1, -2 or -3 when a reference blocked the
    ''' deletion.
    ''' </summary>
    Public Function BorrarOrganismo(ByVal iIdEntidad As Integer) As Integer
        Try
            Return BorrarEntidad(iIdEntidad, Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Identical to BorrarOrganismo; both end in the same BorrarEntidad call.
    ''' </summary>
    Public Function BorrarPersona(ByVal iIdEntidad As Integer) As Integer
        Try
            Return BorrarEntidad(iIdEntidad, Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the Encargantes row unconditionally before calling BorrarEntidad in the caller's
    ''' transaction. The code returned by BorrarEntidad is discarded, so this function returns 0
    ''' whenever no exception occurs, even if the entity itself was kept.
    ''' </summary>
    Public Function BorrarEntidadEncargante(ByVal iIdEntidad As Integer, ByVal dbtrans As IDbTransaction) As Integer
        Dim iResultado As Integer
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdDeleteGenerico(iIdEntidad, "Encargantes", "Id_Encargante")
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
            BorrarEntidad(iIdEntidad, dbtrans)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return iResultado
    End Function

    ''' <summary>
    ''' Each role row is removed only if no document uses it. The entity is removed only when both
    ''' counts are zero. Example: 2 encargante documents and 0 professional documents delete the
    ''' Profesionales row but keep both the Encargantes row and the entity.
    ''' </summary>
    Public Function BorrarEntidadEncarganteProfesional(ByVal iIdEntidad As Integer, ByVal dbtrans As IDbTransaction) As Integer
        Dim iResultado As Integer
        Try
            Dim dbCmd As IDbCommand
            Dim iNumProfesional As Integer
            dbCmd = Database.Item("DBCentral").NewCommand("select count(id_encargante) from documentos_encargantes where id_encargante=" & iIdEntidad.ToString())
            dbCmd.Transaction = dbtrans
            Dim iNumEncargante As Integer = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))
            If iNumEncargante = 0 Then
                dbCmd = Consultas.dbCmdDeleteGenerico(iIdEntidad, "Encargantes", "Id_Encargante")
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End If
            dbCmd = Database.Item("DBCentral").NewCommand("select count(id_profesional) from documentos_profesionales where id_profesional=" & iIdEntidad.ToString())
            dbCmd.Transaction = dbtrans
            iNumProfesional = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))
            If iNumProfesional = 0 Then
                dbCmd = Consultas.dbCmdDeleteGenerico(iIdEntidad, "Profesionales", "Id_Profesional")
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End If
            ' Both counts were read before either delete, so the decision uses the state at entry.
            ' BorrarEntidad's return code is discarded, and 0 is returned.
            If iNumProfesional = 0 And iNumEncargante = 0 Then BorrarEntidad(iIdEntidad, dbtrans)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return iResultado
    End Function

    ''' <summary>
    ''' With 0 professional documents, the Profesionales row and then the entity are deleted. With
    ''' any documents, nothing changes. Either way the function returns 0.
    ''' </summary>
    Public Function BorrarEntidadProfesional(ByVal iIdEntidad As Integer, ByVal dbtrans As IDbTransaction) As Integer
        Dim iResultado As Integer
        Try
            Dim dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("select count(id_profesional) from documentos_profesionales where id_profesional=" & iIdEntidad.ToString())
            dbCmd.Transaction = dbtrans
            Dim iNumProfesional As Integer = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))
            If iNumProfesional = 0 Then
                dbCmd = Consultas.dbCmdDeleteGenerico(iIdEntidad, "Profesionales", "Id_Profesional")
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
                BorrarEntidad(iIdEntidad, dbtrans)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return iResultado
    End Function

    ''' <summary>
    ''' Same pattern as BorrarEntidadProfesional, applied to the encargante role and
    ''' documentos_encargantes.
    ''' </summary>
    Public Function BorrarEntidadEncarganteTorneRa(ByVal iIdEntidad As Integer, ByVal dbtrans As IDbTransaction) As Integer
        Dim iResultado As Integer
        Try
            Dim dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("select count(id_encargante) from documentos_encargantes where id_encargante=" & iIdEntidad.ToString())
            dbCmd.Transaction = dbtrans
            Dim iNumEncargante As Integer = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))
            If iNumEncargante = 0 Then
                dbCmd = Consultas.dbCmdDeleteGenerico(iIdEntidad, "Encargantes", "Id_Encargante")
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
                BorrarEntidad(iIdEntidad, dbtrans)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return iResultado
    End Function

    ''' <summary>
    ''' Returns 0 when deleted, or -1, -2 or -3 for the first blocking reference found. Those checks
    ''' run in the order architect, encargante, representative, and at most one code is set. When
    ''' dbtransGlobal is Nothing, this method owns the transaction and the connection: it commits,
    ''' rolls back and closes them itself. Otherwise all of that is the caller's job.
    ''' </summary>
    Public Function BorrarEntidad(ByVal iIdEntidad As Integer, ByVal dbtransGlobal As IDbTransaction) As Integer
        Dim iResultado As Integer
        Dim dbTrans As IDbTransaction = Nothing
        Dim dSetIds As DataSet
        Dim dbConn As IDbConnection = Nothing
        Try
            Try
                ' The connection is taken from the transaction so the Finally block can close it
                ' when this method opened it.
                If dbtransGlobal Is Nothing Then
                    dbTrans = Database.Item("DBCentral").OpenTransaction()
                    dbConn = dbTrans.Connection
                Else
                    dbTrans = dbtransGlobal
                    dbConn = dbtransGlobal.Connection
                End If
                If Not ExisteEntidadEnArquitectos(iIdEntidad, dbTrans) Then
                    If Not ExisteEntidadEnEncargantes(iIdEntidad, dbTrans) Then
                        If Not ExisteEntidadEnRepresentantes(iIdEntidad, dbTrans) Then
                            ' The address, phone and mail ids are collected before any link rows
                            ' are deleted. BorrarDomsTelsMails uses them at the end, after the
                            ' entity's own rows are gone.
                            dSetIds = DameIdsDomiciliosTelefonosMails(iIdEntidad, dbTrans)
                            ' Link and role tables are cleared before DATOS_ENTIDADES_Entidades,
                            ' so rows pointing at the entity go before the entity row itself.
                            Utilidades.EjecutaDelete(iIdEntidad, "Datos_Objetos_Domicilios", "id_objeto_con_domicilio", dbTrans)
                            Utilidades.EjecutaDelete(iIdEntidad, "Datos_Entidades_Entidades_Telefonos", "id_Entidad", dbTrans)
                            Utilidades.EjecutaDelete(iIdEntidad, "Datos_Entidades_Entidades_Mail", "id_Entidad", dbTrans)
                            Utilidades.EjecutaDelete(iIdEntidad, "Datos_Entidades_Personas", "id_Entidad", dbTrans)
                            Utilidades.EjecutaDelete(iIdEntidad, "Datos_Entidades_Organismos", "id_Entidad", dbTrans)
                            ' SEG_Usuarios rows are deleted only when TORNERA is False.
                            If Not Constantes.TORNERA Then Utilidades.EjecutaDelete(iIdEntidad, "SEG_Usuarios", "id_Entidad", dbTrans)
                            Utilidades.EjecutaDelete(iIdEntidad, "Encargantes", "id_Encargante", dbTrans)
                            Utilidades.EjecutaDelete(iIdEntidad, "Histo_Nif", "id_Entidad", dbTrans)
                            Utilidades.EjecutaDelete(iIdEntidad, "DATOS_ENTIDADES_Delegadas", "id_Entidad", dbTrans)
                            Utilidades.EjecutaDelete(iIdEntidad, "DATOS_ENTIDADES_Entidades", "id_Entidad", dbTrans)
                            ' Detail rows go last. Any still referenced by other objects are kept,
                            ' because BorrarDomsTelsMails ignores foreign-key violations.
                            BorrarDomsTelsMails(dSetIds, dbTrans)
                            ' Commits only a transaction opened here; a shared transaction stays
                            ' open for the caller.
                            If dbtransGlobal Is Nothing Then dbTrans.Commit()
                        Else
                            iResultado = -3
                        End If
                    Else
                        iResultado = -2
                    End If
                Else
                    iResultado = -1
                End If
            Catch ex As LogSavedException
                ' Rolls back only a transaction this method opened. A caller's transaction is left
                ' for the caller to roll back after the rethrown exception.
                If dbTrans IsNot Nothing And dbtransGlobal Is Nothing Then dbTrans.Rollback()
                Throw ex
            Catch ex As Exception
                If dbTrans IsNot Nothing And dbtransGlobal Is Nothing Then dbTrans.Rollback()
                LogServer.SaveErrorInLogFile(ex)
                Throw New LogSavedException()
            End Try
        Finally
            ' Runs on success and failure alike, releasing the transaction and connection only
            ' when they were opened here.
            If dbtransGlobal Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbConn)
            End If
        End Try
        Return iResultado
    End Function

    ''' <summary>
    ''' Returns the number of rows removed from the entity-address link. The address itself and its
    ''' georeference row are then deleted inside the same transaction.
    ''' </summary>
    Public Function BorrarDomicilioDeEntidad(ByVal dbtrans As IDbTransaction, ByVal iidEntidad As Integer, ByVal iIdDomicilio As Integer) As Integer
        Dim dbCmd As IDbCommand
        Dim iFilas As Integer
        Try
            dbCmd = Consultas.dbCmdDeleteDomicilioDeEntidad(iidEntidad, iIdDomicilio)
            dbCmd.Transaction = dbtrans
            iFilas = Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Try
                dbCmd = Consultas.dbCmdDeleteGenerico(iIdDomicilio, "DATOS_Domicilios", "Id_Domicilio")
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
                dbCmd = Consultas.dbCmdDeleteGenerico(iIdDomicilio, "Datos_Domicilios_Georeferencias", "Id_Domicilio")
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Catch ex As Exception
                ' A foreign-key violation leaves the address in place, for example when another
                ' object still links to it. iFilas still reports the link rows removed.
                If Not Database.Item("DBCentral").CheckErrorNumber(ex, DBProvider.ErrorTypes.ForeignKeyViolation) Then Throw ex
            End Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            ' Unlike the other methods, this one logs and then rethrows the original exception
            ' rather than a LogSavedException.
            Throw ex
        End Try
        Return iFilas
    End Function

    ''' <summary>
    ''' Fills a new DataSet under the table name "Datos_Entidades_Entidades" and returns that table.
    ''' The command is disposed in Finally whether or not the query succeeds.
    ''' </summary>
    Public Function DameEntidadesColegiadosOPersonas() As DataTable
        Dim dTable As DataTable
        Dim dbCmd As IDbCommand = Nothing
        Try
            Try
                Dim dSet As New DataSet()
                dbCmd = Consultas.dbCmdSelectEntidadesPersonasOEmpleados()
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Datos_Entidades_Entidades")
                dTable = dSet.Tables("Datos_Entidades_Entidades")
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex)
                Throw New LogSavedException()
            End Try
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
        ' Copy returns a new DataTable with the same schema and rows, not attached to the local
        ' DataSet.
        Return dTable.Copy()
    End Function

    ''' <summary>
    ''' Returns a DataSet with one table named "CuentaBancaria". The payment type travels to the
    ''' query as a string: CStr on the enum yields its numeric value, so a member with value 2 is
    ''' sent as "2".
    ''' </summary>
    Public Function dSetGetCuentaBancariaEntidad(ByVal iidEntidad As Integer, ByVal iTipoPago As Constantes.iTiposPagos, ByVal iIdCanal As Constantes.iTiposCanalesEconomicos, ByVal iIdDelegacion As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dSet As DataSet
        Try
            dSet = New DataSet()
            dbCmd = Consultas.dbCmdSelectEntidadBancariaColegiado(iidEntidad, CStr(iTipoPago), iIdCanal, "", iIdDelegacion)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "CuentaBancaria")
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The Return value is already captured before Finally runs, so clearing dSet here does
            ' not change what the caller receives.
            dbCmd = Nothing
            dSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The table name comes from the ENTIDAD_CUENTAS constant, so callers must read the result
    ''' under that same name.
    ''' </summary>
    Public Function dSetGetEntidadCuentasBancarias(ByVal iIdEntidad As Integer) As DataSet
        Dim dbCmd As IDbCommand = Nothing
        Dim dSet As DataSet
        Try
            Try
                dbCmd = Consultas.dbCmdSelectEntidadCuentas(iIdEntidad)
                dSet = New DataSet()
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, ENTIDAD_CUENTAS)
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                ' The entity id is logged alongside the error as context. The audit methods below
                ' do the same.
                LogServer.SaveErrorInLogFile(ex, CStr(iIdEntidad))
                Throw New LogSavedException()
            End Try
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
        Return dSet
    End Function

    ''' <summary>
    ''' Runs the audit update built by Consultas for the entity and user in a single call, with no
    ''' transaction parameter.
    ''' </summary>
    Public Sub ActualizaAuditoriaEntidad(ByVal iIdEntidad As Integer, ByVal sUsuario As String)
        Dim dbCmd As IDbCommand = Nothing
        Try
            Try
                Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateEntidadAuditoria(iIdEntidad, sUsuario))
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex, CStr(iIdEntidad))
                Throw New LogSavedException()
            End Try
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub

    Public Sub ActualizaFechaAuditoriaEntidad(ByVal iIdEntidad As Integer)
        Dim dbCmd As IDbCommand = Nothing
        Try
            Try
                Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateEntidadFechaAuditoria(iIdEntidad))
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex, CStr(iIdEntidad))
                Throw New LogSavedException()
            End Try
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs four fecha-auditoria updates in sequence: entity, organismo, persona and encargante.
    ''' Execution stops at the first one that fails, and the updates before it have already been
    ''' executed.
    ''' </summary>
    Public Sub ActualizaFechaAuditoriaEntidadParaResincro(ByVal iIdEntidad As Integer)
        Dim dbCmd As IDbCommand = Nothing
        Try
            Try
                Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateEntidadFechaAuditoria(iIdEntidad))
                Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateEntidadOrganismoFechaAuditoria(iIdEntidad))
                Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateEntidadPersonaFechaAuditoria(iIdEntidad))
                Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateEncarganteFechaAuditoria(iIdEntidad))
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex, CStr(iIdEntidad))
                Throw New LogSavedException()
            End Try
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as ActualizaAuditoriaEntidad, using the organismo audit update.
    ''' </summary>
    Public Sub ActualizaAuditoriaEntidadOrganismo(ByVal iIdEntidad As Integer, ByVal sUsuario As String)
        Dim dbCmd As IDbCommand = Nothing
        Try
            Try
                Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateEntidadOrganismoAuditoria(iIdEntidad, sUsuario))
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex, CStr(iIdEntidad))
                Throw New LogSavedException()
            End Try
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as ActualizaAuditoriaEntidad, using the persona audit update.
    ''' </summary>
    Public Sub ActualizaAuditoriaEntidadPersona(ByVal iIdEntidad As Integer, ByVal sUsuario As String)
        Dim dbCmd As IDbCommand = Nothing
        Try
            Try
                Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateEntidadPersonaAuditoria(iIdEntidad, sUsuario))
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex, CStr(iIdEntidad))
                Throw New LogSavedException()
            End Try
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as ActualizaAuditoriaEntidad, using the encargante audit update.
    ''' </summary>
    Public Sub ActualizaAuditoriaEncargante(ByVal iIdEntidad As Integer, ByVal sUsuario As String)
        Dim dbCmd As IDbCommand = Nothing
        Try
            Try
                Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateEncarganteAuditoria(iIdEntidad, sUsuario))
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex, CStr(iIdEntidad))
                Throw New LogSavedException()
            End Try
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as dSetGetEntidadCuentasBancarias, but reads the collection and payment
    ''' accounts under the ENTIDAD_CUENTAS_COBROS_PAGOS table name.
    ''' </summary>
    Public Function dSetGetEntidadCuentasBancariasCobrosPagos(ByVal iIdEntidad As Integer) As DataSet
        Dim dbCmd As IDbCommand = Nothing
        Dim dSet As DataSet
        Try
            Try
                dbCmd = Consultas.dbCmdSelectEntidadCuentasCobrosPagos(iIdEntidad)
                dSet = New DataSet()
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, ENTIDAD_CUENTAS_COBROS_PAGOS)
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex, CStr(iIdEntidad))
                Throw New LogSavedException()
            End Try
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
        Return dSet
    End Function

End Class
