' Reads and writes health-and-safety study phases in the "DBCentral" database, each identified by
' expediente, phase id and order number, with their authors and colegiados held in child tables.
' On the read side, DameInformacionDeFase fills "Fase_ESS" and then has the two loader helpers add
' their tables to the same DataSet, followed by a delegation table from Documento. On the write
' side, InsertaNuevaFase, ActualizacionIntegraFase and BorraEstudioSeguridadSalud each open one
' transaction and drive the per-row helpers, which enlist their command in the caller's
' transaction and never commit. Errors that are not LogSavedException are logged once and replaced
' by LogSavedException, and already-logged ones pass up unchanged.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas
Imports Generic
Imports Generic.Log.Server

''' <summary>
''' Inheriting MarshalByRefObject lets clients in another AppDomain or process call instances by
''' reference through .NET remoting instead of receiving a copy.
''' </summary>
Public Class EstudioseguridadySalud
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Ordinal positions in dSetFase.Tables(0); rows are read by index, not by name, so the
    ''' client's column order must match these values.
    ''' </summary>
    Private Enum Columnas_Fase
        id_orden = 0
        id_fase_ss = 1
        id_documento = 2
        id_tipo_autor = 3
        texto_descriptivo = 4
    End Enum
    ''' <summary>
    ''' Ordinals in the "Estudios_Seguridad_Salud_Autores" table sent by the client; Nombre_Autor
    ''' sits between the two ids.
    ''' </summary>
    Private Enum Columnas_Autores
        Id_Autor = 0
        Nombre_Autor = 1
        Id_Tipo_Autor = 2
    End Enum
    ''' <summary>
    ''' Ordinals in "Estudios_Seguridad_Salud_Colegiados"; only Id_Colegiado and Porcentaje are
    ''' read, but Nombre and nif still fix Porcentaje at index 3.
    ''' </summary>
    Private Enum Columnas_Colegiado
        Id_Colegiado = 0
        Nombre = 1
        nif = 2
        Porcentaje = 3
    End Enum

    ''' <summary>
    ''' Name given only to the table filled by GetFasesESS; the other loaders use their own literal
    ''' table names.
    ''' </summary>
    Private Const TABLA_FASES As String = "Estudios_Seguridad_Salud"

    ''' <summary>
    ''' Builds one DataSet for a single phase occurrence: the phase row, then its authors and
    ''' colegiados, then the delegation table of the document.
    ''' </summary>
    Public Function DameInformacionDeFase(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iNumeroOrden As Integer, ByVal iFase as Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dSet As DataSet

        Try

            dSet = New DataSet()

            dbCmd = dbCmdSelectFaseESS(iIdExpediente, iIdDocumento, iNumeroOrden, iFase)
            ' The table is named "Fase_ESS", not TABLA_FASES, so callers of this method and of
            ' GetFasesESS look up different table names.
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Fase_ESS")

            ' Both helpers add their tables to this same dSet; their return values are ignored.
            DameAutoresDeFaseSS(iIdExpediente, iFase, iNumeroOrden, dSet)
            DameColegiadosDeFasesSS(iIdExpediente, iFase, iNumeroOrden, dSet)

            Dim o As New Documento()
            ' DataTableCollection.Add throws if a table with the same name is already in dSet or
            ' if the table belongs to another DataSet.
            dSet.Tables.Add(o.DameDelegacionTramite(iIdExpediente, iIdDocumento))

            Return dSet
        Catch Ex As Log.LogSavedException
            ' An exception already logged lower down is rethrown unchanged, so it is not written
            ' to the log a second time.
            Throw Ex
        Catch Ex As Exception
            ' Any other failure is logged here and replaced by LogSavedException, so callers only
            ' ever see that type and the detail stays in the log.
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Log.LogSavedException
        Finally
            ' Runs on success and on failure, so the command is released on every path.
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If dSet IsNot Nothing Then
                dSet.Dispose()
                dSet = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Lists the phases of one expediente and document into TABLA_FASES and adds the same
    ''' delegation table as DameInformacionDeFase.
    ''' </summary>
    Public Function GetFasesESS(ByVal iIdExpediente As Integer ,ByVal iIdDocumento as Integer) AS DataSet
        Dim dbCmd As IDbCommand
        Dim dSet As DataSet

        Try

            dSet = New DataSet()

            dbCmd = dbCmdSelectFasesESSExpediente(iIdExpediente, iIdDocumento)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, TABLA_FASES)

            Dim o As New Documento()
            dSet.Tables.Add(o.DameDelegacionTramite(iIdExpediente, iIdDocumento))

            Return dSet

        Catch Ex As Log.LogSavedException
            Throw Ex
        Catch Ex As Exception
            ' This log call also receives the expediente id, unlike the other methods in this
            ' class.
            LogServer.SaveErrorInLogFile(Ex, iIdExpediente)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If dSet IsNot Nothing Then
                dSet.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Fills "Estudios_Seguridad_Salud_Colegiados" into the caller's DataSet; no return value is
    ''' set, so the DataTable result is Nothing and callers read the table from dSetResultados.
    ''' </summary>
    Public Function DameColegiadosDeFasesSS(ByVal iExpediente As Integer, ByVal iFase As Integer, ByVal iNumeroOrden As String, ByRef dSetResultados As DataSet) As DataTable

        Dim dbCmd As IDbCommand

        Try

            dbCmd = dbCmdSelectColegiadosDeFaseESS(iExpediente, iFase, iNumeroOrden)
            ' The table name matches the one InsertaNuevaFase and ActualizacionIntegraFase look
            ' up, so a DataSet loaded here can be edited by the client and sent back.
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "Estudios_Seguridad_Salud_Colegiados")

        Catch Ex As Log.LogSavedException
            Throw Ex
        Catch Ex As Exception
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Fills "Estudios_Seguridad_Salud_Autores" into the caller's DataSet; as with the colegiados
    ''' loader, the result lives in dSetResultados, not in the return value.
    ''' </summary>
    Public Function DameAutoresDeFaseSS(ByVal iExpediente As Integer, ByVal iFase As Integer, ByVal iNumeroOrden As String, ByRef dSetResultados As DataSet) As DataTable
        Dim dbCmd As IDbCommand

        Try

            dbCmd = dbCmdSelectAutoresDeFaseSS(iExpediente, iFase, iNumeroOrden)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetResultados, "Estudios_Seguridad_Salud_Autores")

        Catch Ex As Log.LogSavedException
            Throw Ex
        Catch Ex As Exception
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Creates a new occurrence of a phase: reads phase id, author type and text from row 0 of
    ''' Tables(0), takes the next order number, inserts header and child rows in one transaction,
    ''' and returns that order number.
    ''' </summary>
    Public Function InsertaNuevaFase(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dtFechaEntrada As Date, ByVal dSetFase As Data.DataSet, ByVal sUsuario As String) As Integer
        Dim dbCmd As IDbCommand
        Dim dSet As DataSet
        Dim oTransaction As IDbTransaction
        Dim oConnection As IDbConnection
        Dim drFila As DataRow
        Dim NumeroOrden As Integer

        Try

            oTransaction = Generic.Databases.Database.Item("DBCentral").OpenTransaction()
            oConnection = oTransaction.Connection

            ' Requires Tables(0) to hold at least one row; an empty table throws here, which is
            ' logged, rolled back and surfaced as LogSavedException.
            Dim Id_Fase_SS As Integer = dSetFase.Tables(0).Rows(0)(Columnas_Fase.id_fase_ss)
            Dim Id_Autor As Integer
            Dim Id_Tipo_Autor As Integer
            Dim Id_Colegiado As Integer
            Dim Porcentaje As Integer
            Dim Nombre_Autor As String
            Dim Texto_Descriptivo As String

            Using dbCmdNumeroOrden As IDbCommand = dbCmdSelectMaxNumeroOrden(iIdExpediente, Id_Fase_SS)
            ' The new order is one past the highest existing one for this expediente and phase;
            ' with orders 1, 2 and 3 already stored, NumeroOrden becomes 4.
            NumeroOrden = Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmdNumeroOrden) + 1
            End Using

            ' The header's author type is passed to InsertaDatosFase before the author loop reuses
            ' Id_Tipo_Autor for each author row.
            Id_Tipo_Autor = dSetFase.Tables(0).Rows(0)(Columnas_Fase.id_tipo_autor)
            Texto_Descriptivo = dSetFase.Tables(0).Rows(0)(Columnas_Fase.texto_descriptivo)

            ' The header is inserted first, and every child row below reuses the same NumeroOrden
            ' to attach to it.
            InsertaDatosFase(oTransaction, iIdExpediente, Id_Fase_SS, NumeroOrden, iIdDocumento, Id_Tipo_Autor, Texto_Descriptivo, sUsuario, dtFechaEntrada)

            Dim iite As Integer

            ' DataTableCollection returns Nothing for a missing name, and AndAlso stops before
            ' Rows is touched, so a phase can be saved without authors.
            If Not dSetFase.Tables("Estudios_Seguridad_Salud_Autores") is Nothing AndAlso dSetFase.Tables("Estudios_Seguridad_Salud_Autores").Rows.Count > 0 Then
                For iite = 0 To dSetFase.Tables("Estudios_Seguridad_Salud_Autores").Rows.Count - 1
                    Id_Autor = dSetFase.Tables("Estudios_Seguridad_Salud_Autores").Rows(iite)(Columnas_Autores.Id_Autor)
                    Id_Tipo_Autor = dSetFase.Tables("Estudios_Seguridad_Salud_Autores").Rows(iite)(Columnas_Autores.Id_Tipo_Autor)
                    ' Assigning a DBNull field to a String throws InvalidCastException, which
                    ' rolls back the whole insert.
                    Nombre_Autor = dSetFase.Tables("Estudios_Seguridad_Salud_Autores").Rows(iite)(Columnas_Autores.Nombre_Autor)

                    InsertaAutor(oTransaction, iIdExpediente, Id_Fase_SS, NumeroOrden, Id_Autor, Id_Tipo_Autor, Nombre_Autor, sUsuario)
                Next
            End If

            ' Same optional handling for colegiados; their Nombre and nif columns are not sent to
            ' the database.
            If Not dSetFase.Tables("Estudios_Seguridad_Salud_Colegiados") is Nothing AndAlso dSetFase.Tables("Estudios_Seguridad_Salud_Colegiados").Rows.Count > 0 Then
                For iite = 0 To dSetFase.Tables("Estudios_Seguridad_Salud_Colegiados").Rows.Count - 1
                    Id_Colegiado = dSetFase.Tables("Estudios_Seguridad_Salud_Colegiados").Rows(iite)(Columnas_Colegiado.Id_Colegiado)
                    Porcentaje = dSetFase.Tables("Estudios_Seguridad_Salud_Colegiados").Rows(iite)(Columnas_Colegiado.Porcentaje)

                    InsertaColegiado(oTransaction, iIdExpediente, Id_Fase_SS, NumeroOrden, Id_Colegiado, Porcentaje, sUsuario)
                Next
            End if

            ' Commits only after the header and all child rows are written, so a failure in any
            ' insert leaves nothing behind.
            oTransaction.Commit()

        Catch ex As Log.LogSavedException
            ' Rolls back before rethrowing, so a partly inserted phase never remains.
            If oTransaction IsNot Nothing Then oTransaction.Rollback()
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            If oTransaction IsNot Nothing Then oTransaction.Rollback()
            Throw New Log.LogSavedException
        Finally
            ' Closes transaction and connection on both the success and failure paths.
            Generic.Databases.Database.Item("DBCentral").CloseTransaction(oTransaction)
            Generic.Databases.Database.Item("DBCentral").CloseConnection(oConnection)
        End Try

        ' Reached only on success, because both catch blocks rethrow.
        Return NumeroOrden

    End Function

    ''' <summary>
    ''' Inserts one colegiado row with its percentage on the caller's transaction; committing or
    ''' rolling back is left to the caller.
    ''' </summary>
    Public Function InsertaColegiado(ByRef oTransaction As IDbTransaction, Id_Expediente As Integer, Id_Fase_SS As Integer, NumeroOrden as Integer, Id_Colegiado As Integer,Porcentaje as Integer, Usuario As String)
        Dim dbcmd As IDbcommand
        Try

            dbcmd = dbCmdInsertColegiadosDeFaseESS(Id_Expediente, Id_Fase_SS, NumeroOrden, Id_Colegiado, Porcentaje, Usuario)
            ' Enlisting the command makes the insert commit or roll back together with the rest of
            ' the caller's work.
            dbcmd.Transaction = oTransaction
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch Ex As Log.LogSavedException
            Throw Ex
        Catch Ex As Exception
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Log.LogSavedException
        Finally
            If dbcmd Is Nothing = False Then dbcmd.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Updates the percentage of one colegiado of a phase occurrence on the caller's transaction.
    ''' </summary>
    Public Function ActualizaColegiado(ByRef oTransaction As IDbTransaction, Id_Expediente As Integer, Id_Fase_SS As Integer, NumeroOrden as Integer, Id_Colegiado As Integer,Porcentaje as Integer, Usuario As String)
        Dim dbcmd As IDbcommand
        Try

            dbcmd = dbCmdUpdateEstudio_Seguridad_Salud_Colegiados(Id_Expediente, Id_Fase_SS, NumeroOrden, Id_Colegiado, Porcentaje, Usuario)
            dbcmd.Transaction = oTransaction
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch Ex As Log.LogSavedException
            Throw Ex
        Catch Ex As Exception
            LogServer.SaveErrorInLogFile(Ex)
            Throw New Log.LogSavedException
        Finally
            If dbcmd Is Nothing = False Then dbcmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Updates the author type and name of one author of a phase occurrence, keyed by expediente,
    ''' phase, order and author id, on the caller's transaction.
    ''' </summary>
    Public Sub ActualizaAutor(ByRef oTransaction As IDbTransaction, ByVal Id_Expediente As Integer, ByVal Id_Fase_SS as Integer, ByVal NumeroOrden as Integer, ByVal iIdAutor as integer, ByVal iIdTipoAutor As Integer, ByVal sNombreAutor As String, ByVal sUsuario As String)
        Dim dbCmd As IDbCommand

        Try

            dbCmd = dbCmdUpdateEstudio_Seguridad_Salud_Autores(Id_Expediente, Id_Fase_SS, NumeroOrden, iIdAutor, iIdTipoAutor, sNombreAutor, sUsuario)
            dbCmd.Transaction = oTransaction
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one author row of a phase occurrence on the caller's transaction; used by both
    ''' InsertaNuevaFase and ActualizacionIntegraFase.
    ''' </summary>
    Public Sub InsertaAutor(ByRef oTransaction As IDbTransaction,ByVal Id_Expediente As Integer, ByVal Id_Fase_SS as Integer, ByVal NumeroOrden as Integer, ByVal iIdAutor as integer, ByVal iIdTipoAutor As Integer, ByVal sNombreAutor As String, ByVal sUsuario As String)

        Dim dbCmd As IDbCommand

        Try

            dbCmd = dbCmdInsertEstudio_Seguridad_Salud_Autores(Id_Expediente, Id_Fase_SS, NumeroOrden, iIdAutor, iIdTipoAutor, sNombreAutor, sUsuario)
            dbCmd.Transaction = oTransaction
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one author of a phase occurrence on the caller's transaction;
    ''' BorraEstudioSeguridadSalud calls the same command builder with -1 as the author id.
    ''' </summary>
    Public Sub BorraAutor(ByRef oTransaction As IDbTransaction, ByVal Id_Expediente As Integer, ByVal Id_Fase_SS as Integer, ByVal NumeroOrden as Integer, ByVal iIdAutor as Integer)
        Dim dbCmd As IDbCommand

        Try

            dbCmd = dbCmdDeleteEstudio_Seguridad_Salud_Autores(Id_Expediente, Id_Fase_SS, NumeroOrden, iIdAutor)
            dbCmd.Transaction = oTransaction
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one colegiado of a phase occurrence on the caller's transaction;
    ''' BorraEstudioSeguridadSalud calls the same builder with -1 as the colegiado id.
    ''' </summary>
    Public Sub BorraColegiado(ByRef oTransaction As IDbTransaction, ByVal Id_Expediente As Integer, ByVal Id_Fase_SS as Integer, ByVal NumeroOrden as Integer, ByVal iIdColegiado as Integer)
        Dim dbCmd As IDbCommand

        Try

            dbCmd = dbCmdDeleteEstudio_Seguridad_Salud_Colegiados(Id_Expediente, Id_Fase_SS, NumeroOrden, iIdColegiado)
            dbCmd.Transaction = oTransaction
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Inserts the header row of a phase occurrence on the caller's transaction; InsertaNuevaFase
    ''' calls it before any child rows.
    ''' </summary>
    Public Sub InsertaDatosFase(ByRef oTransaction As IDbTransaction, ByVal Id_Expediente As Integer, ByVal Id_Fase_SS as Integer, ByVal NumeroOrden as Integer, ByVal Id_Documento as Integer, ByVal Id_Tipo_Autor As Integer, ByVal Texto As String, ByVal Usuario As String, ByVal FechaEntrada As Date)

        Dim dbCmd As IDbCommand

        Try

            dbCmd = dbCmdInsertFaseESS(Id_Expediente, Id_Fase_SS, NumeroOrden, Id_Documento, Id_Tipo_Autor, Texto, Usuario, FechaEntrada)
            dbCmd.Transaction = oTransaction
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd Is Nothing = False Then dbCmd.Dispose
        End Try

    End Sub

    ''' <summary>
    ''' Deletes a whole phase occurrence in its own transaction: authors, then colegiados, then the
    ''' header, so either all three deletes apply or none do.
    ''' </summary>
    Public Sub BorraEstudioSeguridadSalud(ByVal Id_Expediente As Integer, Id_Fase_SS As Integer, NumeroOrden As Integer)
        Dim dbcmd As IDbcommand
        Dim oTransaction As IDbTransaction
        Dim oConnection as IDbConnection

        Try

            oTransaction = Generic.Databases.Database.Item("DBCentral").OpenTransaction()
            OConnection = oTransaction.Connection

            'Borraré los autores
            dbCmd = dbCmdDeleteEstudio_Seguridad_Salud_Autores(Id_Expediente, Id_Fase_SS, NumeroOrden, -1)
            dbCmd.Transaction = oTransaction
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

            ' Each step builds a fresh command, so the previous one is disposed before the
            ' variable is reused; the Finally block only reaches the last one.
            dbCmd.Dispose()
            'Borraré los colegiados
            dbCmd = dbCmdDeleteEstudio_Seguridad_Salud_Colegiados(Id_Expediente, Id_Fase_SS, NumeroOrden, -1)
            dbCmd.Transaction = oTransaction
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

            dbCmd.Dispose()
            ' The header row goes last, after both child tables for the same order have been
            ' cleared.
            dbCmd = dbCmdDeleteEstudio_Seguridad_Salud(Id_Expediente, Id_Fase_SS, NumeroOrden)
            dbCmd.Transaction = oTransaction
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

            ' Committed only once all three deletes have succeeded.
            oTransaction.Commit()

        Catch ex As Log.LogSavedException
            If oTransaction IsNot Nothing Then oTransaction.Rollback()
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            If oTransaction IsNot Nothing Then oTransaction.Rollback()
            Throw New Log.LogSavedException
        Finally
            ' Disposes the last command, then closes transaction and connection whether or not the
            ' deletes succeeded.
            If dbCmd is Nothing = False Then dbCmd.Dispose()
            Generic.Databases.Database.Item("DBCentral").CloseTransaction(oTransaction)
            Generic.Databases.Database.Item("DBCentral").CloseConnection(oConnection)
        End Try

    End Sub

    ''' <summary>
    ''' Updates the header row of a phase occurrence on the caller's transaction.
    ''' </summary>
    Public Sub ActualizaDatosFase(ByRef oTransaction As IDbTransaction, ByVal Id_Expediente As Integer, ByVal Id_Fase_SS as Integer, ByVal NumeroOrden as Integer, ByVal Id_Documento as Integer, ByVal Id_Tipo_Autor As Integer, ByVal Texto As String, ByVal Usuario As String, ByVal FechaEntrada As Date)

        Dim dbCmd As IDbCommand

        Try

            ' The builder takes Id_Tipo_Autor as its last argument, unlike this method's
            ' signature, so check the argument order when editing either one.
            dbCmd = dbCmdUpdateEstudio_Seguridad_Salud(Id_Expediente, Id_Fase_SS, NumeroOrden, Id_Documento, Texto, Usuario, FechaEntrada, Id_Tipo_Autor)
            dbCmd.Transaction = oTransaction
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd is Nothing = False then dbCmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Applies a client's edits to an existing phase occurrence: updates the header, then replays
    ''' added, deleted and modified author and colegiado rows using their DataRowState, all in one
    ''' transaction.
    ''' </summary>
    Public Function ActualizacionIntegraFase(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iNumeroOrden As Integer, ByVal dtFechaEntrada As Date, dSetFase As Data.DataSet, ByVal sUsuario As String) As Integer
        Dim dbCmd As IDbCommand
        Dim oTransaction As IDbTransaction
        Dim oConnection As IDbConnection

        Try
            ' Reused for each GetChanges result; each call gives a copy holding only rows in one
            ' state, or Nothing when there are none.
            Dim dtOrdenes As New DataTable()

            oTransaction = Generic.Databases.Database.Item("DBCentral").OpenTransaction()
            oConnection = oTransaction.Connection

            Dim Id_Fase_SS As Integer = dSetFase.Tables(0).Rows(0)(Columnas_Fase.id_fase_ss)

            Dim Id_Autor As Integer
            Dim Id_Tipo_Autor As Integer
            Dim Id_Colegiado As Integer
            Dim Porcentaje As Integer
            Dim Nombre_Autor As String
            ' Kept separate from Id_Tipo_Autor so the header update uses the phase row's author
            ' type, not an author row's.
            Dim Id_Tipo_Autorff As Integer = dSetFase.Tables(0).Rows(0)(Columnas_Fase.id_tipo_autor)
            Dim Texto_Descriptivo As String = dSetFase.Tables(0).Rows(0)(Columnas_Fase.texto_descriptivo)

            ActualizaDatosFase(oTransaction, iIdExpediente, Id_Fase_SS, iNumeroOrden, iIdDocumento, Id_Tipo_Autorff, Texto_Descriptivo, sUsuario, dtFechaEntrada)

            ' Unlike InsertaNuevaFase, the table must exist here; a missing
            ' "Estudios_Seguridad_Salud_Autores" throws and rolls back. The client must not call
            ' AcceptChanges before sending, or no row states survive and only the header is
            ' updated.
            dtOrdenes = dSetFase.Tables("Estudios_Seguridad_Salud_Autores").GetChanges(DataRowState.Added)

            If dtOrdenes is Nothing = False then
                For ite1 = 0 To dtOrdenes.Rows.Count - 1
                    Id_Autor = dtOrdenes.Rows(ite1)(Columnas_Autores.Id_Autor)
                    Id_Tipo_Autor = dtOrdenes.Rows(ite1)(Columnas_Autores.Id_Tipo_Autor)
                    Nombre_Autor = dtOrdenes.Rows(ite1)(Columnas_Autores.Nombre_Autor)

                    InsertaAutor(oTransaction, iIdExpediente, Id_Fase_SS, iNumeroOrden, Id_Autor, Id_Tipo_Autor, Nombre_Autor,sUsuario)
                Next
            End if

            ' Current values of a deleted row cannot be read, so the id comes from the Original
            ' version; a row added and then deleted on the client is Detached and appears in no
            ' change set, so nothing is sent for it.
            dtOrdenes = dSetFase.Tables("Estudios_Seguridad_Salud_Autores").GetChanges(DataRowState.Deleted)

            If dtOrdenes is Nothing = False then
                For ite1 = 0 To dtOrdenes.Rows.Count - 1
                    Id_Autor = dtOrdenes.Rows(ite1)(Columnas_Autores.Id_Autor, DataRowVersion.Original)
                    BorraAutor(oTransaction, iIdExpediente, Id_Fase_SS, iNumeroOrden, Id_Autor)
                Next
            End if

            ' Modified rows are keyed by the current Id_Autor; if the client changed the id
            ' itself, the update looks for the new id, not the stored one.
            dtOrdenes = dSetFase.Tables("Estudios_Seguridad_Salud_Autores").GetChanges(DataRowState.Modified)

            If dtOrdenes is Nothing = False then
                for ite1 = 0 To dtOrdenes.Rows.Count - 1
                    Id_Autor = dtOrdenes.Rows(ite1)(Columnas_Autores.Id_Autor)
                    Id_Tipo_Autor = dtOrdenes.Rows(ite1)(Columnas_Autores.Id_Tipo_Autor)
                    Nombre_Autor = dtOrdenes.Rows(ite1)(Columnas_Autores.Nombre_Autor)

                    ActualizaAutor(oTransaction, iIdExpediente, Id_Fase_SS, iNumeroOrden, Id_Autor, Id_Tipo_Autor, Nombre_Autor, sUsuario)
                Next
            End if

            ' Colegiados follow the same order as authors: inserts, then deletes, then updates.
            dtOrdenes = dSetFase.Tables("Estudios_Seguridad_Salud_Colegiados").GetChanges(DataRowState.Added)

            If dtOrdenes is Nothing = False then
                for ite2 = 0 To dtOrdenes.Rows.Count - 1
                    Id_Colegiado = dtOrdenes.Rows(ite2)(Columnas_Colegiado.Id_Colegiado)
                    Porcentaje = dtOrdenes.Rows(ite2)(Columnas_Colegiado.Porcentaje)

                    InsertaColegiado(oTransaction, iIdExpediente, Id_Fase_SS, iNumeroOrden, Id_Colegiado, Porcentaje, sUsuario)
                Next
            End if

            dtOrdenes = dSetFase.Tables("Estudios_Seguridad_Salud_Colegiados").GetChanges(DataRowState.Deleted)

            If dtOrdenes is Nothing = False then
                for ite2 = 0 To dtOrdenes.Rows.Count - 1
                    ' Reads the Original version because the deleted row's current values are
                    ' inaccessible.
                    Id_Colegiado = dtOrdenes.Rows(ite2)(Columnas_Colegiado.Id_Colegiado, DataRowVersion.Original)
                    BorraColegiado(oTransaction, iIdExpediente, Id_Fase_SS, iNumeroOrden, Id_Colegiado)
                Next
            End if

            dtOrdenes = dSetFase.Tables("Estudios_Seguridad_Salud_Colegiados").GetChanges(DataRowState.Modified)

            If dtOrdenes is Nothing = False then
                for ite2 = 0 To dtOrdenes.Rows.Count - 1
                    Id_Colegiado = dtOrdenes.Rows(ite2)(Columnas_Colegiado.Id_Colegiado)
                    Porcentaje = dtOrdenes.Rows(ite2)(Columnas_Colegiado.Porcentaje)

                    ActualizaColegiado(oTransaction, iIdExpediente, Id_Fase_SS, iNumeroOrden, Id_Colegiado, Porcentaje, sUsuario)
                Next
            End if

            ' Commits the header update and all child changes together.
            oTransaction.Commit()

        Catch ex As Log.LogSavedException
            If oTransaction IsNot Nothing Then oTransaction.Rollback()
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            If oTransaction IsNot Nothing Then oTransaction.Rollback()
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose
            Generic.Databases.Database.Item("DBCentral").CloseTransaction(oTransaction)
            Generic.Databases.Database.Item("DBCentral").CloseConnection(oConnection)
        End Try

        ' The order number is never changed by an update, so the caller's value is returned
        ' unchanged.
        Return iNumeroOrden

    End Function

End Class
