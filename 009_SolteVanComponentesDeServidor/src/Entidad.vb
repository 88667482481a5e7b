' Reads and writes an entity's records in the "DBCentral" database. It covers new entity ids and
' entity rows, addresses with an optional cadastral reference and coordinates, mail and phone
' contacts, and lookups of entity type, delegated entities and addresses. Each write builds its
' commands through the dbCmd helpers, binds them to a transaction and runs them with ExecuteQuery;
' new ids come from Sequences.GetNextSequence before the inserts that use them. When a method is
' handed an IDbTransaction, commit, rollback and closing stay with the caller; a method that opens
' its own transaction commits at the end and rolls back on error. Errors leave as
' LogSavedException: one already of that type passes through untouched, any other is first written
' with SaveErrorInLogFile, so nested calls log a failure once.
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Databases

Partial Public Class Entidad
    Inherits MarshalByRefObject

#Region "CONSTANTES"

    ''' <summary>
    ''' Sequence key passed to GetNextSequence for new address ids; all three address-inserting
    ''' methods draw from it.
    ''' </summary>
    Private Const SECUENCIA_DOMICILIOS As Integer = 9
    Private Const ENTIDAD_CUENTAS As String = "EntidadCuentas"
    Private Const ENTIDAD_CUENTAS_COBROS_PAGOS As String = "Cuentas"

#End Region

    Public Sub New()
    End Sub

#Region "Obtener secuencia"
    ''' ------------------------------------------------------------------------------------
    ''' <summary>
    ''' Nombre: GetNextIdEntidad
    ''' 
    ''' Sinopsis: Devuelve el siguiente id secuencial para la nueva entidad, cuando tenemos que dar de alta una
    ''' </summary>
    ''' ------------------------------------------------------------------------------------
    Public Function GetNextIdEntidad() As Integer

        ' Stays 0 until the sequence call returns, and the recursion check below only runs if that
        ' call did not throw.
        Dim iNumeroSecuencia As Integer
        Try
            iNumeroSecuencia = Database("DBCentral").Sequences.GetNextSequence(3)
        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        ' A result of -1 makes the method call itself again, repeating until the sequence yields
        ' any other value; each retry carries its own Try, so its errors are logged and wrapped
        ' there.
        If iNumeroSecuencia = -1 Then
            Return GetNextIDEntidad()
        End If

        Return iNumeroSecuencia
    End Function
#End Region

#Region "Domicilio"
    ''' <summary>
    ''' Creates an address and its link to the entity inside one transaction this method opens, and
    ''' returns the new address id. The id is taken from the address sequence before either insert,
    ''' so the address row and the entity-address row written after it carry the same value. If
    ''' either insert fails, both are rolled back.
    ''' </summary>
    Public Function InsertDomicilio(iidEntidad As Integer, _
                                  iIdTipoDomicilio As Integer, _
                                  bMandarFactura As Boolean, _
                                     dtFechaInicial As DateTime, _
                                     sCalle As String, _
                                     sNumero As String, _
                                     sPiso As String, _
                                     sCp As String, _
                                     iIdMunicipio As Integer, _
                                     iIdLocalidad As Number, _
                                     oAuditValues As Object()) As Integer
        Dim dbcmdInsertarDomicilio As IDbCommand
        Dim dbConn As IDbConnection = Nothing
        Dim iInsertedRows, ilIdDomicilio As Integer
        Dim dbTrans As IDbTransaction = Nothing
        Try
            'Creamos la transaccion para que inserte datos nuevos a la vez
            dbTrans = Database("DBCentral").OpenTransaction()
            ' The connection is kept apart from the transaction so Finally can close it by name
            ' after the transaction is closed.
            dbConn = dbTrans.Connection
            ilIdDomicilio = Database("DBCentral").Sequences.GetNextSequence(SECUENCIA_DOMICILIOS)

            dbcmdInsertarDomicilio = dbCmdInsertDatosDomicilios(ilIdDomicilio, sCalle, sNumero, sPiso, sCp, iIdMunicipio, iIdLocalidad, dtFechaInicial, oAuditValues)
            dbcmdInsertarDomicilio.Transaction = dbTrans
            ' The address row is written before the entity link, since the link command is built
            ' with the address id just inserted.
            iInsertedRows = Database("DBCentral").ExecuteQuery(dbcmdInsertarDomicilio)
            dbcmdInsertarDomicilio = dbCmdInsertDatosObjetosDomicilios(iidEntidad, ilIdDomicilio, iIdTipoDomicilio, bMandarFactura, dtFechaInicial, oAuditValues)
            dbcmdInsertarDomicilio.Transaction = dbTrans
            iInsertedRows = Database("DBCentral").ExecuteQuery(dbcmdInsertarDomicilio)


            ' Commit comes only after both inserts succeed, so an address never stays without its
            ' entity link from this call.
            dbTrans.Commit()

        Catch ex2 As LogSavedException
            ' In ADO.NET a transaction that has already committed or rolled back has Connection
            ' set to Nothing, and Rollback on it would throw and hide the original error; the
            ' check skips that case, and a Nothing transaction (OpenTransaction failed) is skipped
            ' too.
            If (Not (dbTrans Is Nothing) AndAlso Not (dbTrans.Connection Is Nothing)) Then dbTrans.Rollback()
            Throw ex2
        Catch ex As Exception
            If (Not (dbTrans Is Nothing) AndAlso Not (dbTrans.Connection Is Nothing)) Then dbTrans.Rollback()
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Runs on success and on failure, so the transaction and its connection get closed on
            ' every path, including after a commit.
            Database("DBCentral").CloseTransaction(dbTrans)
            Database("DBCentral").CloseConnection(dbConn)
        End Try
        ' Only reached after a successful commit, since every failure path ends in a throw.
        Return ilIdDomicilio
    End Function


    ''' <summary>
    ''' Runs the same steps in the same order as the overload without the DataSet parameter: a
    ''' self-opened transaction, address id from the sequence, address row, entity link, commit,
    ''' with the same rollback and closing on failure.
    ''' </summary>
    Public Function InsertDomicilio(iidEntidad As Integer, _
                                   iIdTipoDomicilio As Integer, _
                                   bMandarFactura As Boolean, _
                                      dtFechaInicial As DateTime, _
                                      sCalle As String, _
                                      sNumero As String, _
                                      sPiso As String, _
                                      sCp As String, _
                                      iIdMunicipio As Integer, _
                                      iIdLocalidad As Number, _
                                      oAuditValues As Object(), _
                                      dSetGeoreferencias As DataSet) As Integer
        Dim dbcmdInsertarDomicilio As IDbCommand
        Dim dbConn As IDbConnection = Nothing
        Dim iInsertedRows, ilIdDomicilio As Integer
        Dim dbTrans As IDbTransaction = Nothing
        Dim drGeoreferenciaDomicilioBaseDeDatos As DataRow
        Dim iIndexFila As Integer
        Try
            'Creamos la transaccion para que inserte datos nuevos a la vez
            dbTrans = Database("DBCentral").OpenTransaction()
            dbConn = dbTrans.Connection
            ilIdDomicilio = Database("DBCentral").Sequences.GetNextSequence(SECUENCIA_DOMICILIOS)

            dbcmdInsertarDomicilio = dbCmdInsertDatosDomicilios(ilIdDomicilio, sCalle, sNumero, sPiso, sCp, iIdMunicipio, iIdLocalidad, dtFechaInicial, oAuditValues)
            dbcmdInsertarDomicilio.Transaction = dbTrans
            iInsertedRows = Database("DBCentral").ExecuteQuery(dbcmdInsertarDomicilio)
            dbcmdInsertarDomicilio = dbCmdInsertDatosObjetosDomicilios(iidEntidad, ilIdDomicilio, iIdTipoDomicilio, bMandarFactura, dtFechaInicial, oAuditValues)
            dbcmdInsertarDomicilio.Transaction = dbTrans
            iInsertedRows = Database("DBCentral").ExecuteQuery(dbcmdInsertarDomicilio)


            dbTrans.Commit()

        Catch ex2 As LogSavedException
            If (Not (dbTrans Is Nothing) AndAlso Not (dbTrans.Connection Is Nothing)) Then dbTrans.Rollback()
            Throw ex2
        Catch ex As Exception
            If (Not (dbTrans Is Nothing) AndAlso Not (dbTrans.Connection Is Nothing)) Then dbTrans.Rollback()
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            Database("DBCentral").CloseTransaction(dbTrans)
            Database("DBCentral").CloseConnection(dbConn)
        End Try
        Return ilIdDomicilio
    End Function
    ''' <summary>
    ''' Creates an address, its entity link and, when data is given, its georeference, either inside
    ''' the caller's transaction or in one it opens itself. With dbTrans Nothing it opens
    ''' dbTransLocal, commits at the end, rolls back on error and closes what it opened. With a
    ''' transaction supplied it never commits, rolls back or closes, so the owner decides the
    ''' outcome of all the writes together.
    ''' </summary>
    Public Function InsertDomicilioConRefCatastral(dbTrans As IDbTransaction, _
                                                  iidEntidad As Integer, _
                                                   iIdTipoDomicilio As Integer, _
                                                   bMandarFactura As Boolean, _
                                                   dtFechaInicial As DateTime, _
                                                    sCalle As String, _
                                                    sNumero As String, _
                                                    sPiso As String, _
                                                    sCp As String, _
                                                    iIdMunicipio As Integer, _
                                                    iIdLocalidad As Number, _
                                                    oAuditValues As Object(), _
                                                    sRefCatastral As String, _
                                                    sAlias As String, _
                                                     sLongitud As String, _
                                                     sLatitud As String) As Integer
        Dim dbcmdInsertarDomicilio As IDbCommand
        Dim dbConn As IDbConnection = Nothing
        Dim ilIdDomicilio As Integer
        Dim dbTransLocal As IDbTransaction = Nothing
        Dim sAuditValuesUpdateString As String
        Try
            ' When the caller supplies a transaction, dbConn and dbTransLocal stay Nothing, and
            ' the commit and Finally steps below key off dbTransLocal to leave the caller's
            ' objects alone.
            If dbTrans Is Nothing Then
                'Creamos la transaccion para que inserte datos nuevos a la vez
                dbTransLocal = Database("DBCentral").OpenTransaction()
                dbConn = dbTransLocal.Connection
            End If

            ilIdDomicilio = Database("DBCentral").Sequences.GetNextSequence(SECUENCIA_DOMICILIOS)

            ' This builder overload also receives sAlias, which the other address inserts do not
            ' pass.
            dbcmdInsertarDomicilio = dbCmdInsertDatosDomicilios(ilIdDomicilio, sCalle, sNumero, sPiso, sCp, iIdMunicipio, iIdLocalidad, dtFechaInicial, sAlias, oAuditValues)
            ' Each command is bound to whichever transaction is active, the caller's or the local
            ' one, so all writes of one call share a single transaction.
            If dbTrans Is Nothing Then
                dbcmdInsertarDomicilio.Transaction = dbTransLocal
            Else
                dbcmdInsertarDomicilio.Transaction = dbTrans
            End If
            Database("DBCentral").ExecuteQuery(dbcmdInsertarDomicilio)
            dbcmdInsertarDomicilio = dbCmdInsertDatosObjetosDomicilios(iidEntidad, ilIdDomicilio, iIdTipoDomicilio, bMandarFactura, dtFechaInicial, oAuditValues)
            If dbTrans Is Nothing Then
                dbcmdInsertarDomicilio.Transaction = dbTransLocal
            Else
                dbcmdInsertarDomicilio.Transaction = dbTrans
            End If
            Database("DBCentral").ExecuteQuery(dbcmdInsertarDomicilio)

            ' VB string comparison treats Nothing as equal to "", so Nothing values count as empty
            ' here. For example, reference "" with latitude filled and longitude "" skips this
            ' block, while reference "" with both coordinates filled runs it. A reference alone is
            ' also enough.
            If sRefCatastral <> "" Or (sLatitud <> "" And sLongitud <> "") Then
                If IsAuditColumnsPresent() Then
                    ' Without audit columns the string stays Nothing and is passed to the delete
                    ' builder that way.
                    sAuditValuesUpdateString = GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
                End If
                ' The delete for this address id runs before the insert, so the insert is the last
                ' georeference write this call makes for the address.
                dbcmdInsertarDomicilio = dbCmdDeleteGeoreferenciasDomicilio(ilIdDomicilio, sAuditValuesUpdateString)
                If dbTrans Is Nothing Then
                    dbcmdInsertarDomicilio.Transaction = dbTransLocal
                Else
                    dbcmdInsertarDomicilio.Transaction = dbTrans
                End If
                Database("DBCentral").ExecuteQuery(dbcmdInsertarDomicilio)

                dbcmdInsertarDomicilio = dbCmdInsertGeoreferencia(ilIdDomicilio, sRefCatastral, sLongitud, sLatitud, oAuditValues)
                If dbTrans Is Nothing Then
                    dbcmdInsertarDomicilio.Transaction = dbTransLocal
                Else
                    dbcmdInsertarDomicilio.Transaction = dbTrans
                End If
                Database("DBCentral").ExecuteQuery(dbcmdInsertarDomicilio)
            End If
            ' Only a locally opened transaction is committed here; a caller's transaction stays
            ' open for further work.
            If Not dbTransLocal Is Nothing Then dbTransLocal.Commit()

        Catch ex2 As LogSavedException
            If (Not (dbTransLocal Is Nothing) AndAlso Not (dbTransLocal.Connection Is Nothing)) Then dbTransLocal.Rollback()
            Throw ex2
        Catch ex As Exception
            If (Not (dbTransLocal Is Nothing) AndAlso Not (dbTransLocal.Connection Is Nothing)) Then dbTransLocal.Rollback()
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Closes only what this method opened, so a caller's transaction and connection are
            ' left untouched after both success and failure.
            If Not dbTransLocal Is Nothing Then
                Database("DBCentral").CloseTransaction(dbTransLocal)
                Database("DBCentral").CloseConnection(dbConn)
            End If
        End Try
        Return ilIdDomicilio
    End Function
    ''' <summary>
    ''' Shortcut with no transaction, alias or coordinates: it passes Nothing for those, so the
    ''' method opens its own transaction and the georeference step depends on sRefCatastral alone.
    ''' With sRefCatastral "" only the address and link rows are written.
    ''' </summary>
    Public Function InsertDomicilioConRefCatastral(iidEntidad As Integer, _
                                                    iIdTipoDomicilio As Integer, _
                                                    bMandarFactura As Boolean, _
                                                    dtFechaInicial As DateTime, _
                                                    sCalle As String, _
                                                    sNumero As String, _
                                                    sPiso As String, _
                                                    sCp As String, _
                                                    iIdMunicipio As Integer, _
                                                    iIdLocalidad As Number, _
                                                    oAuditValues As Object(), _
                                                    sRefCatastral As String
                                                    ) As Integer
        Dim iIdDomicilio As Integer
        Try
            iIdDomicilio = InsertDomicilioConRefCatastral(Nothing, iidEntidad, iIdTipoDomicilio, bMandarFactura, dtFechaInicial, sCalle, sNumero, sPiso, sCp, iIdMunicipio, iIdLocalidad, oAuditValues, sRefCatastral, Nothing, Nothing, Nothing)
        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
        Return iIdDomicilio
    End Function
#End Region

#Region "Mail"

    ''' <summary>
    ''' Updates a mail address and makes sure its link to the entity reflects the given type and
    ''' notice flag, within the caller's transaction. The mail row is updated first; only when that
    ''' touches a row is the link updated, and if the link update touches none, the link is inserted
    ''' instead. So a mail id that matches no row leaves the link untouched.
    ''' </summary>
    Public Function UpdateMail(dbTrans As IDbTransaction, ByVal iIdMail As Integer, ByVal iIdEntidad As Integer, ByVal iIdTipoMail As Integer, ByVal sMail As String, bMandarAvisoMail As Boolean, oAuditValues As Object()) As Integer
        Dim sAuditSetString, sAuditColumnNames, sAuditInsertValues As String
        Dim cmdModificarEntidad, cmdModificarMailDeEntidad As IDbCommand
        Dim cmdInsertarMailEntidad As IDbCommand
        Dim iResult As Integer = 0
        Dim iAvisoMails As Integer
        Try

            ' The audit fragments are built only when audit columns exist; otherwise they stay
            ' Nothing and are handed to the builders as such.
            If IsAuditColumnsPresent() Then
                sAuditSetString = GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
                sAuditColumnNames = GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            ' The notice flag is stored as 1 or 0 rather than as a Boolean.
            If bMandarAvisoMail Then
                iAvisoMails = 1
            Else
                iAvisoMails = 0
            End If

            cmdModificarEntidad = dbCmdUpdateDatosEntidadesMails(iIdMail, sMail, sAuditSetString)
            cmdModificarEntidad.Transaction = dbTrans
            ' Miramos a ver si ya existia relacion entre el mail y la entidad
            cmdModificarMailDeEntidad = dbCmdUpdateDatosEntidadesEntidadesMails(iIdEntidad, iIdMail, iIdTipoMail, iAvisoMails, sAuditSetString)
            cmdModificarMailDeEntidad.Transaction = dbTrans

            ' The mail row goes first because its affected-row count decides whether the link is
            ' touched at all.
            iResult = Database("DBCentral").ExecuteQuery(cmdModificarEntidad)

            If iResult > 0 Then
                'Si se ha modificado se lanza el comando para modificar los datos
                Dim vResultadoComandoModificacion As Object = Database("DBCentral").ExecuteQuery(cmdModificarMailDeEntidad)
                ' An update that changed no link rows means the entity had no link to this mail
                ' yet, so an insert with the same type, flag and audit values creates it. Together
                ' the two commands act as an update-or-insert.
                If vResultadoComandoModificacion = 0 Then
                    'Si no se modificado ningún registro quiere decir que no teíamos el vínculo 
                    ' Ejecutamos el comando de insertar
                    cmdInsertarMailEntidad = dbCmdInsertDatosEntidadesEntidadesMails(iIdEntidad, iIdMail, iIdTipoMail, iAvisoMails, sAuditColumnNames, sAuditInsertValues)
                    cmdInsertarMailEntidad.Transaction = dbTrans
                    Database("DBCentral").ExecuteQuery(cmdInsertarMailEntidad)
                End If
            End If

            ' The Boolean comparison is converted to the Integer return type, so the caller
            ' receives -1 (True) when the mail row changed and 0 otherwise.
            Return iResult > 0
        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Commands are disposed whether or not an error occurred; the transaction they used
            ' belongs to the caller and is not touched.
            If Not cmdModificarEntidad Is Nothing Then

                cmdModificarEntidad.Dispose()
                cmdModificarEntidad = Nothing

            End If
            If Not cmdModificarMailDeEntidad Is Nothing Then

                cmdModificarMailDeEntidad.Dispose()
                cmdModificarMailDeEntidad = Nothing

            End If
        End Try
    End Function
    ''' <summary>
    ''' Removes an entity's link to a mail by running an update command instead of a delete, inside
    ''' the caller's transaction. The audit values come from sUsuario alone, and the return value is
    ''' the affected-row count, 0 when no link matched the entity, mail and type given.
    ''' </summary>
    Public Function DeleteLogicoMail(dbTrans As IDbTransaction, _
                                ByVal iIdEntidad As Integer, ByVal iIdMail As Integer, _
                                ByVal iIdTipoMail As Integer, _
                                ByVal sUsuario As String) As Integer
        Dim sAuditSetString As String
        Dim cmdMailEntDelLogical As IDbCommand
        Dim iDeletedRows As Integer = 0
        Try

            'En vez de metodos de borrado fisico, empleamos borrado logico
            Dim oAuditValues As Object() = {sUsuario}

            ' Without audit columns the set-string stays Nothing and the update builder receives
            ' it that way.
            If IsAuditColumnsPresent() Then
                sAuditSetString = GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            cmdMailEntDelLogical = dbCmdUpdateDatosEntidadesEntidadesMailsFechaFinal(iIdEntidad, iIdMail, iIdTipoMail, sAuditSetString)
            cmdMailEntDelLogical.Transaction = dbTrans

            iDeletedRows = Database("DBCentral").ExecuteQuery(cmdMailEntDelLogical)

            Return iDeletedRows
        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdMailEntDelLogical Is Nothing Then

                cmdMailEntDelLogical.Dispose()
                cmdMailEntDelLogical = Nothing

            End If
        End Try
    End Function
    ''' <summary>
    ''' Same logical removal as DeleteLogicoMail, applied to the entity's phone link: an update
    ''' command in the caller's transaction, audit values from sUsuario, returning the affected-row
    ''' count.
    ''' </summary>
    Public Function DeleteLogicoTelefono(dbTrans As IDbTransaction, _
                                ByVal iIdEntidad As Integer, ByVal iIdTelefono As Integer, _
                                ByVal iIdTipoTelefono As Integer, _
                                ByVal sUsuario As String) As Integer
        Dim sAuditSetString As String
        Dim cmdTelEntDelLogical As IDbCommand
        Dim iDeletedRows As Integer = 0
        Try

            'En vez de metodos de borrado fisico, empleamos borrado logico
            Dim oAuditValues As Object() = {sUsuario}

            If IsAuditColumnsPresent() Then
                sAuditSetString = GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            cmdTelEntDelLogical = dbCmdUpdateDatosEntidadesEntidadesTelefonoFechaFinal(iIdEntidad, iIdTelefono, iIdTipoTelefono, sAuditSetString)
            cmdTelEntDelLogical.Transaction = dbTrans

            iDeletedRows = Database("DBCentral").ExecuteQuery(cmdTelEntDelLogical)

            Return iDeletedRows
        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdTelEntDelLogical Is Nothing Then

                cmdTelEntDelLogical.Dispose()
                cmdTelEntDelLogical = Nothing

            End If
        End Try
    End Function
    ''' <summary>
    ''' Creates a new mail row and links it to the entity within the caller's transaction, returning
    ''' the new mail id. Nothing is committed here, so a failure leaves rollback to the
    ''' transaction's owner. The id defaults to -1, but every failure ends in a throw, so callers
    ''' only ever see a sequence value.
    ''' </summary>
    Public Function InsertMail(dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdTipoMail As Integer, ByVal sMail As String, bMandarAvisoMail As Boolean, oAuditValues As Object()) As Integer
        Dim sAuditColumnNames, sAuditInsertValues As String
        Dim iAvisoMails As Integer
        Dim cmdInsertarMail, cmdInsertarMailEntidad As IDbCommand
        Dim iResult As Integer = -1
        Try

            If IsAuditColumnsPresent() Then
                sAuditColumnNames = GetSqlInsertIntoStringForAuditColumns()
                ' Only the first audit value is used, so oAuditValues needs at least one element
                ' when audit columns exist; an empty array fails here and surfaces as
                ' LogSavedException.
                sAuditInsertValues = GetSqlInsertValuesStringForAuditColumns(New Object() {oAuditValues(0)})
            End If

            'Obtenemos la secuencia que tenemos en la tabla
            iResult = Database("DBCentral").Sequences.GetNextSequence(8)

            ' The notice flag is stored as 1 or 0.
            If bMandarAvisoMail Then
                iAvisoMails = 1
            Else
                iAvisoMails = 0
            End If

            ' The mail row and the link are built with the same sequence value, tying the new link
            ' to the mail created in this call.
            cmdInsertarMail = dbCmdInsertDatosEntidadesMails(iResult, sMail, sAuditColumnNames, sAuditInsertValues)
            cmdInsertarMail.Transaction = dbTrans
            cmdInsertarMailEntidad = dbCmdInsertDatosEntidadesEntidadesMails(iIdEntidad, iResult, iIdTipoMail, iAvisoMails, sAuditColumnNames, sAuditInsertValues)
            cmdInsertarMailEntidad.Transaction = dbTrans

            ' The mail row is inserted before the link that carries its id.
            Database("DBCentral").ExecuteQuery(cmdInsertarMail)
            Database("DBCentral").ExecuteQuery(cmdInsertarMailEntidad)

            ' Returns the sequence value used for both inserts, which the caller can later pass to
            ' UpdateMail or DeleteLogicoMail.
            Return iResult

        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdInsertarMail Is Nothing Then
                cmdInsertarMail.Dispose()
                cmdInsertarMail = Nothing
            End If
            If Not cmdInsertarMailEntidad Is Nothing Then
                cmdInsertarMailEntidad.Dispose()
                cmdInsertarMailEntidad = Nothing
            End If
        End Try
    End Function
#End Region

#Region "Telefono"

    ''' <summary>
    ''' Phone counterpart of UpdateMail, within the caller's transaction: update the phone row, and
    ''' only if a row changed, update the entity link or insert it when the update matched nothing.
    ''' The result follows the same conversion: -1 when the phone row changed, 0 otherwise.
    ''' </summary>
    Public Function UpdateTelefono(dbTrans As IDbTransaction, ByVal iIdTelefono As Integer, ByVal iIdEntidad As Integer, ByVal iIdTipoTelefono As Integer, ByVal sTelefono As String, bMandarAvisoTelefono As Boolean, oAuditValues As Object()) As Integer
        Dim sAuditSetString, sAuditColumNames, sAuditInsertValues As String
        Dim cmdModificarEntidad As IDbCommand
        Dim cmdModificarTelEntidad As IDbCommand
        Dim cmdInsertarTelEntidad As IDbCommand
        Dim iResult As Integer = 0
        Dim iAvisoTel As Integer
        Try

            If IsAuditColumnsPresent() Then
                sAuditSetString = GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
                sAuditColumNames = GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            If bMandarAvisoTelefono Then
                iAvisoTel = 1
            Else
                iAvisoTel = 0
            End If

            cmdModificarEntidad = dbCmdUpdateDatosEntidadesTelefonos(iIdTelefono, sTelefono, sAuditSetString)
            cmdModificarEntidad.Transaction = dbTrans
            ' Miramos a ver si ya existia relacion entre el telefono y la entidad
            cmdModificarTelEntidad = dbCmdUpdateDatosEntidadesEntidadesTelefonos(iIdEntidad, iIdTelefono, iIdTipoTelefono, iAvisoTel, sAuditSetString)
            cmdModificarTelEntidad.Transaction = dbTrans

            iResult = Database("DBCentral").ExecuteQuery(cmdModificarEntidad)

            If iResult > 0 Then
                'Si se ha modificado se lanza el comando para modificar los datos
                Dim iResultadoComandoModificacion As Integer = Database("DBCentral").ExecuteQuery(cmdModificarTelEntidad)
                If iResultadoComandoModificacion = 0 Then
                    'Si no se modificado ningún registro quiere decir que no teíamos el vínculo 
                    ' Ejecutamos el comando de insertar
                    cmdInsertarTelEntidad = dbCmdInsertDatosEntidadesEntidadesTelefonos(iIdEntidad, iIdTelefono, iIdTipoTelefono, iAvisoTel, sAuditColumNames, sAuditInsertValues)
                    cmdInsertarTelEntidad.Transaction = dbTrans
                    Database("DBCentral").ExecuteQuery(cmdInsertarTelEntidad)
                End If
            End If

            Return iResult > 0

        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdModificarEntidad Is Nothing Then

                cmdModificarEntidad.Dispose()
                cmdModificarEntidad = Nothing
            End If
            If Not cmdModificarTelEntidad Is Nothing Then
                cmdModificarTelEntidad.Dispose()
                cmdModificarTelEntidad = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Creates a new phone row and its entity link within the caller's transaction and returns the
    ''' new phone id. Unlike InsertMail, it passes the whole audit array to the insert-values
    ''' builder.
    ''' </summary>
    Public Function InsertTelefono(dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdTipoTelefono As Integer, ByVal sTelefono As String, bMandarAvisoTelefono As Boolean, oAuditValues As Object()) As Integer
        Dim sAuditColumNames, sAuditInsertValues As String
        Dim cmdInsertarTelefono As IDbCommand
        Dim cmdInsertarTelEntidad As IDbCommand
        Dim iResult As Integer = -1
        Dim iAvisoTel As Integer
        Try

            If IsAuditColumnsPresent() Then
                sAuditColumNames = GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            'Obtenemos la secuencia que tenemos en la tabla
            iResult = Database("DBCentral").Sequences.GetNextSequence(7)

            If bMandarAvisoTelefono Then
                iAvisoTel = 1
            Else
                iAvisoTel = 0
            End If

            ' Insertamos nuevo telefono en la BBDD sin tener en cuenta si ya existe o no
            cmdInsertarTelefono = dbCmdInsertDatosEntidadesTelefonos(iResult, sTelefono, sAuditColumNames, sAuditInsertValues)
            ' Both commands carry the same sequence id and the caller's transaction, so the owner
            ' commits or rolls back the pair.
            cmdInsertarTelefono.Transaction = dbTrans
            cmdInsertarTelEntidad = dbCmdInsertDatosEntidadesEntidadesTelefonos(iIdEntidad, iResult, iIdTipoTelefono, iAvisoTel, sAuditColumNames, sAuditInsertValues)
            cmdInsertarTelEntidad.Transaction = dbTrans

            ' The phone row is inserted before the link that references its id.
            Database("DBCentral").ExecuteQuery(cmdInsertarTelefono)
            Database("DBCentral").ExecuteQuery(cmdInsertarTelEntidad)

            Return iResult

        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdInsertarTelefono Is Nothing Then

                cmdInsertarTelefono.Dispose()
                cmdInsertarTelefono = Nothing
            End If
            If Not cmdInsertarTelEntidad Is Nothing Then
                cmdInsertarTelEntidad.Dispose()
                cmdInsertarTelEntidad = Nothing
            End If
        End Try
    End Function

#End Region

#Region "Entidad"
    ''' <summary>
    ''' Inserts an entity row and its NIF row as one batch handed to ExecuteTransaction. The entity
    ''' id comes from the caller, for instance from GetNextIdEntidad, and sUsuario is the only audit
    ''' value. Nothing is returned; failures surface as LogSavedException.
    ''' </summary>
    Public Sub InsertEntidad(ByVal iIdEntidad As Integer, ByVal iIdTipoEntidad As Integer, ByVal sNIF As String, ByVal sUsuario As String, Optional sObservaciones As String = "")
        Dim cmdInsertarEntidad, cmdInsertarNif As IDbCommand
        Dim oCommands As IDbCommand()
        Dim oAuditValues As Object() = {sUsuario}
        Dim sAuditColumnNames, sAuditInsertValues As String
        Dim arrComandosParaHacerEnTransaccion As ArrayList

        ' Starting from "" means the builders receive empty strings rather than Nothing when no
        ' audit columns exist.
        sAuditColumnNames = ""
        sAuditInsertValues = ""

        Try
            arrComandosParaHacerEnTransaccion = New ArrayList


            If IsAuditColumnsPresent() Then
                sAuditColumnNames = GetSqlInsertIntoStringForAuditColumns()
                sAuditInsertValues = GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            'ya que el usuario ha introducido una nueva, insertamos les datos
            cmdInsertarEntidad = dbCmdInsertEntidades(iIdEntidad, iIdTipoEntidad, sNIF, sAuditColumnNames, sAuditInsertValues, sObservaciones)
            arrComandosParaHacerEnTransaccion.Add(cmdInsertarEntidad)
            ' The NIF row is stamped with the current server time from Now, not with a date from
            ' the caller.
            cmdInsertarNif = dbCmdInsertNuevoNIF(iIdEntidad, sNIF, Now, sAuditColumnNames, sAuditInsertValues)
            arrComandosParaHacerEnTransaccion.Add(cmdInsertarNif)

            ' ReDim takes the upper bound, so Count 2 gives indices 0 and 1, an array of exactly
            ' two commands, before the copy.
            ReDim oCommands(arrComandosParaHacerEnTransaccion.Count - 1)
            arrComandosParaHacerEnTransaccion.CopyTo(oCommands)

            ' Both commands go to ExecuteTransaction together, in the order they were added:
            ' entity first, then its NIF.
            Database("DBCentral").ExecuteTransaction(oCommands)
        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the entity type without a transaction by passing Nothing to the overload below.
    ''' </summary>
    Public Function GetTipoEntidad(ByVal iIdEntidad As Integer) As Object
        Try
            Return GetTipoEntidad(iIdEntidad, Nothing)
        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Reads an entity's type as a single scalar value, optionally inside the caller's transaction
    ''' so it can see rows that transaction wrote but has not committed yet. The Integer is returned
    ''' boxed as Object.
    ''' </summary>
    Public Function GetTipoEntidad(ByVal iIdEntidad As Integer, dbtrans As IDbTransaction) As Object

        Dim dbCmdSelect As IDbCommand
        Dim iIdTipoEntidad As Integer = -1
        Try
            dbCmdSelect = dbCmdSelectTipoEntidad(iIdEntidad)
            ' The transaction is bound only when one is given; otherwise the command runs on its
            ' own.
            If Not dbtrans Is Nothing Then dbCmdSelect.Transaction = dbtrans
            ' The scalar is converted to Integer on assignment, so the -1 default is replaced
            ' whenever the query call returns.
            iIdTipoEntidad = Database("DBCentral").GetScalarFromQuery(dbCmdSelect)
        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return iIdTipoEntidad
    End Function

    ''' <summary>
    ''' Builds a DataSet with up to three tables. "Entidad" holds the entity itself.
    ''' "EntidadesDelegadas" holds entities found by that entity's NIF through the no-parent query,
    ''' optionally without the entity itself. "EntidadPadre" holds the entity's parent. When the
    ''' entity is not found, only the empty "Entidad" table is returned.
    ''' </summary>
    Public Function GetEntidadesDelegadasSinPadreEntidad(ByVal iIdEntidad As Integer, bExcluimosEntidadEnListaDePosiblesPadres As Boolean) As DataSet

        Dim dbCmdSelect As IDbCommand
        Dim dSetDatos As DataSet
        Dim drEntidadesSinPadre As DataRow()
        Dim sFiltro As String

        Try
            dSetDatos = New DataSet

            ' Obtenemos la entidad
            dbCmdSelect = dbCmdSelectEntidades(iIdEntidad)
            ' Each query fills a new named table in the same DataSet, so callers read results by
            ' these table names.
            Database("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSetDatos, "Entidad")

            If dSetDatos.Tables("Entidad").Rows.Count > 0 Then
                ' The NIF is read from the first "Entidad" row, so the delegated list depends on
                ' the entity's stored NIF and not on its id.
                dbCmdSelect = dbCmdSelectEntidadesNifSinPadre(dSetDatos.Tables("Entidad").Rows(0).Item("Nif"))
                Database("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSetDatos, "EntidadesDelegadas")

                If bExcluimosEntidadEnListaDePosiblesPadres Then
                    ' For iIdEntidad 42 the filter is "id_entidad= 42", which matches the entity's
                    ' own row if it appears among the results.
                    sFiltro = "id_entidad= " & CType(iIdEntidad, String)
                    drEntidadesSinPadre = dSetDatos.Tables("EntidadesDelegadas").Select(sFiltro)
                    ' Only the first matching row is removed; the select matches on id_entidad, so
                    ' duplicates of the entity would remain after the first.
                    If drEntidadesSinPadre.GetLength(0) > 0 Then
                        dSetDatos.Tables("EntidadesDelegadas").Rows.Remove(drEntidadesSinPadre(0))
                    End If
                End If

                ' The parent lookup uses the entity id, not the NIF, and runs only when the entity
                ' exists.
                dbCmdSelect = dbCmdSelectEntidadPadre(iIdEntidad)
                Database("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSetDatos, "EntidadPadre")
            End If
        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return dSetDatos
    End Function
    ''' <summary>
    ''' Returns the delegated list without removing the entity itself, by passing False.
    ''' </summary>
    Public Function GetEntidadesDelegadasSinPadreEntidad(ByVal iIdEntidad As Integer) As DataSet
        Try

            Return GetEntidadesDelegadasSinPadreEntidad(iIdEntidad, False)
        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Fills addresses without a transaction by passing Nothing to the overload below.
    ''' </summary>
    Public Sub GetDomicilios(ByVal iIdEntidad As Integer, ByRef dSetDatos As DataSet, iIdIdioma As Integer)
        Try
            GetDomicilios(Nothing, iIdEntidad, dSetDatos, iIdIdioma)
        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Loads an entity's addresses, in the requested language, into the "Domicilios" table of the
    ''' caller's DataSet, optionally inside a transaction. It adds to the DataSet it is given rather
    ''' than building a new one.
    ''' </summary>
    Public Sub GetDomicilios(dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByRef dSetDatos As DataSet, iIdIdioma As Integer)
        Dim dbCmdSelect As IDbCommand

        Try
            dbCmdSelect = dbCmdSelectDomicilios(iIdEntidad, iIdIdioma)
            ' Assigning Nothing is allowed and leaves the command outside any transaction, which
            ' is how the overload without a transaction works.
            dbCmdSelect.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSetDatos, "Domicilios")

        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dbCmdSelect Is Nothing Then

                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Same pattern as GetDomicilios but with the builder for the complete address query; it also
    ''' targets the table named "Domicilios", so callers read either result under that name.
    ''' </summary>
    Public Sub GetDomiciliosCompleto(dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByRef dSetDatos As DataSet, iIdIdioma As Integer)
        Dim dbCmdSelect As IDbCommand

        Try
            dbCmdSelect = dbCmdSelectDomiciliosCompleto(iIdEntidad, iIdIdioma)
            dbCmdSelect.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSetDatos, "Domicilios")

        Catch ex2 As LogSavedException
            Throw ex2
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not dbCmdSelect Is Nothing Then

                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
        End Try


    End Sub



#End Region
End Class
