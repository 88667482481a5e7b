' Entity lookups and NIF changes against the "DBCentral" database. Each method gets a ready-made
' command from Consultas, runs it through Database.Item("DBCentral") as a scalar read or a DataSet
' fill, and disposes the command when it is done. Most queries come in pairs: the overload without
' a transaction passes Nothing to the one that takes an IDbTransaction, so callers can run the
' read inside a transaction they already hold. The NIF helpers build on ExisteNIF, which counts
' matches; the id lookups run only after it reports one. Unexpected exceptions are logged once
' through LogServer and rethrown as LogSavedException.
Imports System
Imports System.Data
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.Log

Partial Public Class Entidad
    Inherits System.MarshalByRefObject

#Region " Métodos internos "

#Region " Consultar "

    ''' <summary>
    ''' Passes Nothing as the transaction to the four-argument overload, so the query runs without
    ''' one. The catch pair is the same in every method here: a LogSavedException has already been
    ''' written to the log and is rethrown as is, and any other exception is logged first and then
    ''' replaced, so each failure is logged only once.
    ''' </summary>
    Public Sub GetDomiciliosCompleto(ByVal iIdEntidad As Integer, ByRef dSetDatos As System.Data.DataSet, ByVal iIdIdioma As Integer)
        Try
            Me.GetDomiciliosCompleto(Nothing, iIdEntidad, dSetDatos, iIdIdioma)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Fills the caller's DataSet under the table name "Georeferencias"; the caller must pass a
    ''' DataSet instance for the fill to target. The Finally block disposes the command on success
    ''' and on failure alike.
    ''' </summary>
    Public Sub GetGeoreferencias(ByVal iIdDomicilio As Integer, ByRef dSetDatos As System.Data.DataSet)
        Dim dbCmd As System.Data.IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectGeoreferencias(iIdDomicilio)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Georeferencias")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as GetGeoreferencias, but the query also takes the language id and the rows land
    ''' in the "Telefonos" table of the caller's DataSet.
    ''' </summary>
    Public Sub GetTelefonos(ByVal iIdEntidad As Integer, ByRef dSetDatos As System.Data.DataSet, ByVal iIdIdioma As Integer)
        Dim dbCmd As System.Data.IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectTelefonos(iIdEntidad, iIdIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Telefonos")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new DataSet each call, so the result holds only the "Entidad" table. The caller
    ''' never sees a partly filled set, because any failure leaves through the catch blocks.
    ''' </summary>
    Public Function GetEntidad(ByVal iIdEntidad As Integer) As System.Data.DataSet
        Dim dbCmd As System.Data.IDbCommand
        Dim dSetDatos As System.Data.DataSet
        Try
            dSetDatos = New System.Data.DataSet()
            dbCmd = Consultas.dbCmdSelectEntidades(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Entidad")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
        Return dSetDatos
    End Function

    ''' <summary>
    ''' The caller's transaction is attached to the command so the lookup sees uncommitted changes
    ''' made in that transaction. The scalar is converted to Integer on return.
    ''' </summary>
    Public Function GetIdEntidadDeColegiado(ByVal dbtrans As IDbTransaction, ByVal iIdColegiado As Integer) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectIdEntidadDeColegiado(iIdColegiado)
            dbCmd.Transaction = dbtrans
            Return Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs without a transaction and returns the scalar converted to String.
    ''' </summary>
    Public Function GetEntidadNombre(ByVal iIdEntidad As Integer) As String
        Dim dbCmd As System.Data.IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectNombreEntidad(iIdEntidad)
            Return Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Passes Nothing as the transaction to the overload below.
    ''' </summary>
    Public Sub GetMails(ByVal iIdEntidad As Integer, ByRef dSetDatos As System.Data.DataSet, ByVal iIdIdioma As Integer)
        Try
            Me.GetMails(Nothing, iIdEntidad, dSetDatos, iIdIdioma)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Adds the "Mails" table to the caller's DataSet. Passing Nothing for dbtrans leaves the
    ''' command outside any transaction.
    ''' </summary>
    Public Sub GetMails(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByRef dSetDatos As System.Data.DataSet, ByVal iIdIdioma As Integer)
        Dim dbCmd As System.Data.IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectMails(iIdEntidad, iIdIdioma)
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Mails")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Passes Nothing as the transaction to the overload below.
    ''' </summary>
    Public Function GetMailVigente(ByVal iIdEntidad As Integer, ByVal iIdTipoMail As Constantes.TiposMail) As String
        Try
            Return Me.GetMailVigente(Nothing, iIdEntidad, iIdTipoMail)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the single scalar the Consultas command yields for this entity and mail type,
    ''' converted to String.
    ''' </summary>
    Public Function GetMailVigente(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdTipoMail As Constantes.TiposMail) As String
        Dim dbCmd As System.Data.IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectMailVigente(iIdEntidad, iIdTipoMail)
            dbCmd.Transaction = dbtrans
            Return Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Passes Nothing as the transaction to the overload below.
    ''' </summary>
    Public Function GetIdMailVigente(ByVal iIdEntidad As Integer, ByVal iIdTipoMail As Constantes.TiposMail) As Integer
        Try
            Return Me.GetIdMailVigente(Nothing, iIdEntidad, iIdTipoMail)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same as GetMailVigente, but the command selects the mail's id and the scalar is converted to
    ''' Integer.
    ''' </summary>
    Public Function GetIdMailVigente(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdTipoMail As Constantes.TiposMail) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectIdMailVigente(iIdEntidad, iIdTipoMail)
            dbCmd.Transaction = dbtrans
            Return Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Passes Nothing as the transaction to the overload below.
    ''' </summary>
    Public Function GetTelefonoVigente(ByVal iIdEntidad As Integer, ByVal iIdTipotelefono As Constantes.TiposTelefonos) As String
        Try
            Return Me.GetTelefonoVigente(Nothing, iIdEntidad, iIdTipotelefono)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same shape as the mail lookup, keyed by telephone type; returns the scalar as String.
    ''' </summary>
    Public Function GetTelefonoVigente(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdTipotelefono As Constantes.TiposTelefonos) As String
        Dim dbCmd As System.Data.IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectTelefonoVigente(iIdEntidad, iIdTipotelefono)
            dbCmd.Transaction = dbtrans
            Return Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Passes Nothing as the transaction to the overload below.
    ''' </summary>
    Public Function GetIdTelefonoVigente(ByVal iIdEntidad As Integer, ByVal iIdTipotelefono As Constantes.TiposTelefonos) As Integer
        Try
            Return Me.GetIdTelefonoVigente(Nothing, iIdEntidad, iIdTipotelefono)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns the id of the telephone the command selects for this entity and type, converted to
    ''' Integer.
    ''' </summary>
    Public Function GetIdTelefonoVigente(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdTipotelefono As Constantes.TiposTelefonos) As Integer
        Dim dbCmd As System.Data.IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectIdTelefonoVigente(iIdEntidad, iIdTipotelefono)
            dbCmd.Transaction = dbTrans
            Return Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

#Region " NIF's "

    ''' <summary>
    ''' Returns the DataSet produced by GetEntidadesDelegadasSinPadreEntidad, with an extra one-row
    ''' table "ExisteNif" that tells whether any entity has this NIF.
    ''' </summary>
    Public Function CompruebaExisteNIFDevuelveEntidadesDelegadas(ByVal sNIF As String) As System.Data.DataSet
        Dim dSetDatos As System.Data.DataSet
        Dim dbCmd As System.Data.IDbCommand
        Try
            dSetDatos = New System.Data.DataSet()
            Dim drFila As DataRow
            ' A standalone table with one Boolean column and one row. It is built before the
            ' lookup and attached at the end, so it joins whichever DataSet is finally returned.
            Dim oTableExisteNif As New DataTable("ExisteNif")
            oTableExisteNif.Columns.Add("ExisteNif", System.Type.GetType("System.Boolean"))
            drFila = oTableExisteNif.NewRow()
            drFila("ExisteNif") = Me.ExisteNIF(sNIF)
            oTableExisteNif.Rows.Add(drFila)
            ' Loads the entities matching the NIF. This is used only to pick an entity id: the
            ' DataSet is replaced just below.
            dbCmd = Consultas.dbCmdSelectEntidadesNif(sNIF)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Entidad")
            ' With at least one match, the id_entidad of the first row is used. With no match, -1
            ' is passed instead. For example, a NIF held by entities 12 and 30, in that row order,
            ' passes 12.
            If dSetDatos.Tables("Entidad").Rows.Count > 0 Then
                dSetDatos = Me.GetEntidadesDelegadasSinPadreEntidad(dSetDatos.Tables("Entidad").Rows(0).Item("id_entidad"))
            Else
                dSetDatos = Me.GetEntidadesDelegadasSinPadreEntidad(-1)
            End If
            ' Works because oTableExisteNif belongs to no other DataSet yet.
            dSetDatos.Tables.Add(oTableExisteNif)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
        Return dSetDatos
    End Function

    ''' <summary>
    ''' Counts entities with this NIF and returns True when the count is above zero. bExisteNIF
    ''' keeps its default False otherwise: a count of 0 gives False, and a count of 2 gives True.
    ''' </summary>
    Public Function ExisteNIF(ByVal sNIF As String) As Boolean
        Dim dbcmd As System.Data.IDbCommand
        Dim iNumEntidades As Integer
        Dim bExisteNIF As Boolean
        Try
            dbcmd = Consultas.dbCmdSelectCountEntidadesFormNif(sNIF)
            iNumEntidades = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
            If iNumEntidades > 0 Then
                bExisteNIF = True
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbcmd IsNot Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
        End Try

        Return bExisteNIF
    End Function

    ''' <summary>
    ''' The id lookup runs only when ExisteNIF reports a match. When the NIF is unknown, the
    ''' function returns False and leaves the caller's iIdEntidad unchanged, so callers should
    ''' initialise it.
    ''' </summary>
    Public Function ExisteNIF(ByVal sNIF As String, ByRef iIdEntidad As Integer) As Boolean
        Dim dbcmd As System.Data.IDbCommand
        Dim bExisteNIF As Boolean

        Try
            bExisteNIF = Me.ExisteNIF(sNIF)
            If bExisteNIF = True Then
                dbcmd = Consultas.dbCmdSelectIdEntidadFromNIF(sNIF, False)
                iIdEntidad = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbcmd IsNot Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
        End Try

        Return bExisteNIF
    End Function

    ''' <summary>
    ''' Starts at -1, so an unknown NIF returns -1 without reading the id.
    ''' </summary>
    Public Function DameUltimaEntidadDeNif(ByVal sNIF As String) As Integer
        Dim dbcmd As System.Data.IDbCommand
        Dim bExisteNIF As Boolean
        Dim iIdEntidad As Integer = -1

        Try
            bExisteNIF = Me.ExisteNIF(sNIF)
            If bExisteNIF = True Then
                ' The first lookup passes False as the second argument, the same call
                ' ExisteNIF(sNIF, iIdEntidad) makes.
                dbcmd = Consultas.dbCmdSelectIdEntidadFromNIF(sNIF, False)
                iIdEntidad = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
                ' A negative id from the first lookup is returned as is. Otherwise a second lookup
                ' with True as the flag replaces it: if the first query gives 5, the result is
                ' whatever the True query returns.
                If iIdEntidad < 0 Then
                Else
                    ' The first command is disposed here because the variable is about to be
                    ' reassigned, and the Finally block only disposes the command the variable
                    ' holds at the end.
                    dbcmd.Dispose()
                    dbcmd = Consultas.dbCmdSelectIdEntidadFromNIF(sNIF, True)
                    iIdEntidad = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If dbcmd IsNot Nothing Then
                dbcmd.Dispose()
                dbcmd = Nothing
            End If
        End Try

        Return iIdEntidad
    End Function

    ''' <summary>
    ''' The Boolean result reports only that the NIF exists in any entity. Whether it belongs to a
    ''' colegiado shows in iIdEntidad, which is set to -1 when the colegiado lookup yields 0, and is
    ''' left unchanged when the NIF does not exist.
    ''' </summary>
    Public Function ExisteNIFDeColegiado(ByVal sNIF As String, ByRef iIdEntidad As Integer) As Boolean
        Dim dbcmd As System.Data.IDbCommand
        Dim bExisteNIF As Boolean

        Try
            bExisteNIF = Me.ExisteNIF(sNIF)
            If bExisteNIF Then
                dbcmd = Consultas.dbCmdSelectIdEntidadFromNIFDeColegiado(sNIF)
                iIdEntidad = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
                ' Maps 0 to -1 so callers can test for a missing colegiado entity the same way as
                ' in DameUltimaEntidadDeNif.
                If iIdEntidad = 0 Then
                    iIdEntidad = -1
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return bExisteNIF
    End Function

#End Region

    ''' <summary>
    ''' Returns True when the count query for this id gives more than zero rows, and False
    ''' otherwise.
    ''' </summary>
    Public Function ExisteEntidad(ByVal iIdEntidad As Integer) As Boolean
        Dim dbcmd As System.Data.IDbCommand
        Dim iNumEntidades As Integer
        Dim bExisteEntidad As Boolean
        Try
            dbcmd = Consultas.dbCmdSelectCountEntidad(iIdEntidad)
            iNumEntidades = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
            If iNumEntidades > 0 Then
                bExisteEntidad = True
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return bExisteEntidad
    End Function

    ''' <summary>
    ''' Passes Nothing as the transaction to the overload below.
    ''' </summary>
    Public Function GetNifDeEntidad(ByVal iIdEntidad As Integer) As String
        Try
            Return GetNifDeEntidad(Nothing, iIdEntidad)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Runs the NIF lookup in the caller's transaction and returns the scalar as String.
    ''' </summary>
    Public Function GetNifDeEntidad(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer) As String
        Try
            Dim dbcmd As System.Data.IDbCommand
            dbcmd = Consultas.dbCmdSelectNIFDeEntidad(iIdEntidad)
            dbcmd.Transaction = dbtrans
            Return Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Finds the entity by its current NIF, then changes the NIF through three commands run in one
    ''' ExecuteTransaction call. The commands run in this order: close the current NIF record using
    ''' dtFechaAlta, insert sNuevoNIF starting at dtFechaAlta, then write sNuevoNIF into the entity
    ''' data.
    ''' </summary>
    Public Function CambioNIF(ByVal sNIF As String, ByVal sNuevoNIF As String, ByVal dtFechaAlta As DateTime, ByVal sUsuario As String)
        Dim dbcmd As System.Data.IDbCommand
        Dim iIdEntidad As Integer
        Dim bExisteNIF As Boolean
        Dim dbcmdsTransaccion As IDbCommand()
        Dim arDbComands As ArrayList

        Try
            ' The id lookup runs on its own before the batch, so it is not part of the transaction
            ' that follows.
            dbcmd = Consultas.dbCmdSelectIdEntidadFromNIF(sNIF)
            iIdEntidad = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)

            arDbComands = New ArrayList()
            Dim dbcmdUpdate As IDbCommand
            Dim dbcmdInsert As IDbCommand
            Dim dbcmdUpdateNIF As IDbCommand
            ' sUsuario is the only value passed to the Audit helpers when they build the audit
            ' column fragments.
            Dim filtro As Object() = {sUsuario}
            Dim sInsertIntoAuditColumns As String = ""
            Dim sInsertValuesAuditColumns As String = ""
            Dim sUpdateValuesAuditColumns As String

            ' The audit column fragments are built only when the database has audit columns.
            ' Otherwise the insert fragments stay empty strings.
            If Generic.Databases.Audit.IsAuditColumnsPresent() Then
                sInsertIntoAuditColumns = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sInsertValuesAuditColumns = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(filtro)
                sUpdateValuesAuditColumns = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(filtro)
            End If


            ' This update must come before the insert, because the commands are executed in the
            ' order they are added to arDbComands.
            dbcmdUpdate = Consultas.dbCmdUpdateFechaFinalNIF(iIdEntidad, dtFechaAlta, sUpdateValuesAuditColumns)
            arDbComands.Add(dbcmdUpdate)

            dbcmdInsert = Consultas.dbCmdInsertNuevoNIF(iIdEntidad, sNuevoNIF, dtFechaAlta, sInsertIntoAuditColumns, sInsertValuesAuditColumns)
            arDbComands.Add(dbcmdInsert)

            dbcmdUpdateNIF = Consultas.dbCmdUpdateNIFDatosEntidades(iIdEntidad, sNuevoNIF, sUpdateValuesAuditColumns)
            arDbComands.Add(dbcmdUpdateNIF)

            ' VB array bounds are inclusive, so three commands give an array with indexes 0 to 2.
            ' CopyTo keeps the order of the list.
            ReDim dbcmdsTransaccion(arDbComands.Count - 1)
            arDbComands.CopyTo(dbcmdsTransaccion)
            Database.Item("DBCentral").ExecuteTransaction(dbcmdsTransaccion)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same three-command change as the other overload, but the caller supplies the entity id, so
    ''' no lookup runs before the transaction.
    ''' </summary>
    Public Function CambioNIF(ByVal iIdEntidad As Integer, ByVal sNIF As String, ByVal sNuevoNIF As String, ByVal dtFechaAlta As DateTime, ByVal sUsuario As String)
        Dim dbcmd As System.Data.IDbCommand
        Dim bExisteNIF As Boolean
        Dim dbcmdsTransaccion As IDbCommand()
        Dim arDbComands As ArrayList

        Try
            arDbComands = New ArrayList()
            Dim dbcmdUpdate As IDbCommand
            Dim dbcmdInsert As IDbCommand
            Dim dbcmdUpdateNIF As IDbCommand
            Dim filtro As Object() = {sUsuario}
            Dim sInsertIntoAuditColumns As String = ""
            Dim sInsertValuesAuditColumns As String = ""
            Dim sUpdateValuesAuditColumns As String

            If Generic.Databases.Audit.IsAuditColumnsPresent() Then
                sInsertIntoAuditColumns = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sInsertValuesAuditColumns = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(filtro)
                sUpdateValuesAuditColumns = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(filtro)
            End If

            ' Closes the current NIF record at dtFechaAlta, which is also the start date of the
            ' new NIF inserted next.
            dbcmdUpdate = Consultas.dbCmdUpdateFechaFinalNIF(iIdEntidad, dtFechaAlta, sUpdateValuesAuditColumns)
            arDbComands.Add(dbcmdUpdate)

            dbcmdInsert = Consultas.dbCmdInsertNuevoNIF(iIdEntidad, sNuevoNIF, dtFechaAlta, sInsertIntoAuditColumns, sInsertValuesAuditColumns)
            arDbComands.Add(dbcmdInsert)

            dbcmdUpdateNIF = Consultas.dbCmdUpdateNIFDatosEntidades(iIdEntidad, sNuevoNIF, sUpdateValuesAuditColumns)
            arDbComands.Add(dbcmdUpdateNIF)

            ' Copies the list into an array sized to its count, keeping the close, insert and
            ' update order.
            ReDim dbcmdsTransaccion(arDbComands.Count - 1)
            arDbComands.CopyTo(dbcmdsTransaccion)
            Database.Item("DBCentral").ExecuteTransaction(dbcmdsTransaccion)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' The argument order here is entity id first, then transaction, unlike the other paired
    ''' overloads. Passes Nothing as the transaction.
    ''' </summary>
    Public Function DameIdsDomiciliosTelefonosMails(ByVal iIdEntidad As Integer) As System.Data.DataSet
        Try
            Return DameIdsDomiciliosTelefonosMails(iIdEntidad, Nothing)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fills one DataSet with three tables, "Domicilios", "Telefonos" and "Mails", from three
    ''' queries that all run in the same transaction. If a later query fails, the earlier tables are
    ''' discarded along with the DataSet, because the exception leaves before the Return.
    ''' </summary>
    Public Function DameIdsDomiciliosTelefonosMails(ByVal iIdEntidad As Integer, ByVal dbtrans As IDbTransaction) As System.Data.DataSet
        Dim dSetDatos As System.Data.DataSet
        Dim dbCmdDom As System.Data.IDbCommand
        Dim dbCmdTls As System.Data.IDbCommand
        Dim dbCmdMls As System.Data.IDbCommand
        Try
            dSetDatos = New System.Data.DataSet()
            'Obtener los id_domicilios
            dbCmdDom = Consultas.dbCmdSelectIdDomiciliosDeEntidad(iIdEntidad)
            dbCmdDom.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDom, dSetDatos, "Domicilios")

            dbCmdTls = Consultas.dbCmdSelectIdTelefonosDeEntidad(iIdEntidad)
            dbCmdTls.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTls, dSetDatos, "Telefonos")

            dbCmdMls = Consultas.dbCmdSelectIdMailsDeEntidad(iIdEntidad)
            dbCmdMls.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdMls, dSetDatos, "Mails")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As System.Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Each command is disposed on its own null check, so a failure part-way through still
            ' disposes the commands that were created.
            If dbCmdDom IsNot Nothing Then
                dbCmdDom.Dispose()
                dbCmdDom = Nothing
            End If
            If dbCmdTls IsNot Nothing Then
                dbCmdTls.Dispose()
                dbCmdTls = Nothing
            End If
            If dbCmdMls IsNot Nothing Then
                dbCmdMls.Dispose()
                dbCmdMls = Nothing
            End If
        End Try
        ' Returned only when all three fills succeed.
        Return dSetDatos
    End Function
#End Region

#End Region

End Class
