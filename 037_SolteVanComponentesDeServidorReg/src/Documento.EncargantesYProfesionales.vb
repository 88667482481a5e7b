' Saves to the "DBCentral" database, inside transactions, the changes a caller made to a work's
' clients (encargantes), its professionals and its registered members' participation percentages.
' Public entry points take DataSets or DataTables, open one transaction, walk the rows and hand
' each row to a row-level overload. That overload builds a command through Consultas, binds it to
' the shared transaction and runs it. The entry points commit at the end, roll back on error and
' close the transaction and connection in Finally; row-level methods take the caller's transaction
' and never commit. Failures normally reach callers as LogSavedException: one that is already of
' that type passes through unchanged, and any other is written to the log file and replaced by a
' new one.
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Databases
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Workflow
Imports System.Data.OleDb
Imports System.Web.UI
Imports Generic.Databases.Database

Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports ZipForge


Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable


#Region "Métodos Privados"
#Region "Colegiados"

    ''' <summary>
    ''' Actualiza los porcentajes de participación de un trabajo
    ''' </summary>
    ''' <param name="dbtrans">Transaccion en la que estamos</param>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">Id del trabajo</param>
    ''' <remarks></remarks>
    Friend Sub ModificarPorcentajesParticipacionColegiadosTrabajosDireccion(ByVal dbtrans As System.Data.IDbTransaction, _
                                                     ByVal iIdExpediente As Integer, _
                                                     ByVal iIdDocumento As Byte, ByVal sUsuario As String)
        ' Recomputes participation in two passes. First, each top-level row (id_sociedad=0) that
        ' cannot sign is set to 0 in the database and in memory. Then each remaining top-level row
        ' whose percentage is not 0 gets 100 divided by the number of signing rows. Example:
        ' members A and B can sign, company S has one signing member, and member C cannot sign. C
        ' goes to 0, and A, B and S each get 100/3, about 33.33. The method works inside the
        ' caller's transaction and never commits.
        Dim objDocumento As Documento
        Try

            Dim dSetColegiados As DataSet

            ' Actualizamos los porcentajes de los colegiados.
            Dim dbCmdAux As Data.IDbCommand
            Dim rowAux As DataRow, drColegiado As DataRow

            ' Obtenemos los colegiados del trabajo
            Dim iNumColegiados As Byte
            ' Recorremos los colegiados normales (no societarios). 
            Dim sAuditColumns As String = String.Empty

            ' Establecemos los valores de las columnas de Auditoría 
            Dim objAuditValues As Object() = New Object() {sUsuario}

            ' sAuditColumns stays empty when the database has no audit columns. Otherwise it holds
            ' the update-values fragment built from sUsuario, and every update below reuses that
            ' one fragment.
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sAuditColumns = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(objAuditValues)
            End If

            ' The member list is read by passing the caller's transaction. Its in-memory rows are
            ' edited below, so the final Select sees the zeroes written during this call.
            dSetColegiados = Me.DameColegiadosDeDocumento(dbtrans, iIdExpediente, iIdDocumento, True)

            ' Only top-level rows are visited here. Rows with a non-zero id_sociedad belong to a
            ' company and are read only when counting that company's signers.
            For Each rowAux In dSetColegiados.Tables("Colegiados").Select("id_sociedad=0")
                '  comprobamos que es un colegiado principal o un colegiado de la soc. Miramos si tiene asginada la función de firma.
                If rowAux("id_tipo_colegiado") = ComponentesDeServidor.Constantes.TiposColegiados.Colegiado Then
                    ' Es un colegiado principal
                    If rowAux("ids_funciones").ToString.IndexOf("31") <> -1 Then
                        ' iNumColegiados is a Byte, so more than 255 signing rows would overflow.
                        ' The resulting exception is logged and rethrown like any other.
                        iNumColegiados += 1
                    Else
                        ' No tiene asignada la función de firma. Cambiamos su porcentaje de participación a 0.
                        dbCmdAux = Consultas.dbCmdUpdatePorcentajeColegiado(iIdExpediente, _
                                                                    iIdDocumento, _
                                                                    rowAux("id_colegiado_actual"), _
                                                                    0, sAuditColumns)
                        ' Binding the command to the caller's transaction makes this update commit
                        ' or roll back together with the rest of the caller's work.
                        dbCmdAux.Transaction = dbtrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmdAux)

                        ' Zeroing the in-memory row keeps it out of the "porcentaje<>0" Select
                        ' that does the equal split. Without this, the row would be given a share
                        ' again.
                        rowAux("porcentaje") = 0
                    End If
                Else
                    ' Es un colegiado de la sociedad. 
                    Dim iNumFirm As Byte = 0
                    ' A company's members are the rows whose id_sociedad equals the company row's
                    ' id_colegiado_actual. The filter text is built by concatenating that id.
                    For Each drColegiado In dSetColegiados.Tables("Colegiados").Select("id_sociedad=" & rowAux("id_colegiado_actual"))
                        ' The condition uses And, not AndAlso, so both tests are always evaluated.
                        ' A member counts as a signer when its ids_funciones text contains "31".
                        If drColegiado("ids_funciones") <> "" And drColegiado("ids_funciones").ToString.IndexOf("31") <> -1 Then iNumFirm += 1
                    Next

                    ' A company with no signing member is handled like a non-signing plain member:
                    ' it is zeroed in the database and in memory.
                    If iNumFirm = 0 Then
                        ' Cambiamos su porcentaje de participación a 0.
                        dbCmdAux = Consultas.dbCmdUpdatePorcentajeColegiado(iIdExpediente,
                                                     iIdDocumento, _
                                                     rowAux("id_colegiado_actual"), _
                                                     0, sAuditColumns)
                        dbCmdAux.Transaction = dbtrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmdAux)

                        rowAux("porcentaje") = 0
                    Else
                        iNumColegiados += 1
                    End If
                End If
            Next
            ' When nobody can sign, the split is skipped, which also avoids dividing by zero. In
            ' that case every top-level row has already been zeroed by the loop above.
            If iNumColegiados > 0 Then
                ' Rows that were already at 0 before this call are excluded as well. Each
                ' surviving row receives 100 / iNumColegiados; with 4 signers that is 25. VB's /
                ' operator returns a Double, so 3 signers give 33.333… per row.
                For Each rowAux In dSetColegiados.Tables("Colegiados").Select("id_sociedad=0 and porcentaje<>0")
                    ' Repartimos el porcentaje de participación a partes iguales.
                    dbCmdAux = Consultas.dbCmdUpdatePorcentajeColegiado(iIdExpediente, _
                                                                iIdDocumento, _
                                                                rowAux("id_colegiado_actual"), _
                                                                100 / iNumColegiados, sAuditColumns)
                    dbCmdAux.Transaction = dbtrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmdAux)

                    rowAux("porcentaje") = 100 / iNumColegiados
                Next


            End If

        Catch exLog As Generic.Log.LogSavedException
            ' An exception that was already logged is rethrown as it is, so it is written to the
            ' log file only once.
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally

            objDocumento = Nothing
        End Try
    End Sub

#End Region

#Region "Encargante"
    ''' <summary>
    ''' Realiza las transacciones relativas a la actualización de los encargantes
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">Id del trabajo</param>
    ''' <param name="dSetEncargantes">Datos de los encargantes</param>
    ''' <remarks>Se llama desde la pantalla de modificación de trabajos para plasmar los cambios de encargantes</remarks>
    Public Sub ActualizarEncarganteDeDocumento(ByVal iIdExpediente As Integer, _
                                               ByVal iIdDocumento As Integer, _
                                               ByVal dSetEncargantes As DataSet, ByVal sUsuario As String)
        ' Entry point for client changes. It applies deletions first and then updates, both in one
        ' transaction. If dSetEncargantes is Nothing or has no tables, nothing is opened or
        ' written.
        Dim dbTr As Data.IDbTransaction = Nothing
        Dim dbCn As Data.IDbConnection = Nothing
        Dim dTableEncargantes As DataTable
        Dim x As Integer

        Try
            ' The DataSet must contain a table named Encargantes. If it does not,
            ' Tables("Encargantes") returns Nothing, the next step throws, and the transaction is
            ' rolled back.
            If Not dSetEncargantes Is Nothing AndAlso Not dSetEncargantes.Tables Is Nothing AndAlso _
                dSetEncargantes.Tables.Count > 0 Then

                ' Abrimos la conexión y comenzamos la transacción.
                dbTr = Database.Item("DBCentral").OpenTransaction()
                ' The connection is kept in its own variable so that Finally can close it after
                ' the transaction is released.
                dbCn = dbTr.Connection

                ' Borraremos los que estuvieran marcados
                dTableEncargantes = dSetEncargantes.Tables("Encargantes").GetChanges(DataRowState.Deleted)

                ' GetChanges returns Nothing when no row is in the Deleted state, which is why
                ' this check is needed.
                If Not dTableEncargantes Is Nothing Then
                    For x = 0 To dTableEncargantes.Rows.Count - 1
                        ' A deleted row exposes only its Original version, so the id has to be
                        ' read with DataRowVersion.Original. The update overload called next skips
                        ' Deleted rows, so each row is handled by only one of the two steps.
                        BorrarEncarganteDeDocumento(dbTr, iIdExpediente, iIdDocumento, _
                                                     dTableEncargantes.Rows(x).Item("id_encargante", DataRowVersion.Original))
                    Next
                End If

                ' Actualizamos los que estuvieran marcados
                ActualizarEncarganteDeDocumento(dbTr, iIdExpediente, iIdDocumento, _
                                                 dSetEncargantes.Tables("Encargantes"), sUsuario)

                ' Fin de la transacción
                dbTr.Commit()

            End If


        Catch exLog As Generic.Log.LogSavedException
            ' The rollback runs before the exception leaves, so no partial deletion or update
            ' remains in the database.
            If Not dbTr Is Nothing Then dbTr.Rollback()
            Throw exLog
        Catch ex As Exception
            If Not dbTr Is Nothing Then dbTr.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            ' Finally runs on success and on failure. It also runs when the DataSet was empty, in
            ' which case dbTr and dbCn are still Nothing.
            Database.Item("DBCentral").CloseTransaction(dbTr)
            Database.Item("DBCentral").CloseConnection(dbCn)
        End Try


    End Sub


    ''' <summary>
    ''' Actualiza los datos de un encargante de un trabajo
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">Id del trabajo</param>
    ''' <param name="dTableEncargantes">Datos de los encargantes</param>
    ''' <remarks>Se llama desde la pantalla de modificación de trabajos para plasmar los cambios de encargantes</remarks>
    Public Sub ActualizarEncarganteDeDocumento(ByVal dbtrans As System.Data.IDbTransaction, _
                                                 ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal dTableEncargantes As DataTable, ByVal sUsuario As String)

        ' Row-level pass over a clients table using the caller's transaction; it neither opens nor
        ' commits one. Deleted rows are skipped, because deletion is handled separately and their
        ' current values cannot be read.
        Dim x As Integer
        Dim iPorcentaje As Single


        Try

            ' Actualizamos los que estuvieran marcados
            For x = 0 To dTableEncargantes.Rows.Count - 1
                If dTableEncargantes.Rows(x).RowState <> DataRowState.Deleted Then
                    ' A null percentage is sent as 0 instead of failing the Single conversion.
                    If TypeOf dTableEncargantes.Rows(x).Item("porcentaje") Is System.DBNull Then
                        iPorcentaje = 0
                    Else
                        iPorcentaje = CType(dTableEncargantes.Rows(x).Item("porcentaje"), Single)
                    End If

                    'Si viniera rellena el id_representante, no actualizamos nada en la dra_encargante_documento 
                    'ya que se está dando de alta un representante
                    If Not dTableEncargantes.Columns.Contains("id_representante") OrElse dTableEncargantes.Rows(x).Item("id_representante") = 0 Then

                        ' Which id identifies the client depends on the table's shape:
                        ' id_encargante, id_entidad, or both. When both columns exist, the same
                        ' row is updated twice, once with each id and with the same percentage.
                        If dTableEncargantes.Columns.Contains("id_encargante") Then
                            ActualizarEncarganteDeDocumento(dbtrans, _
                                                               iIdExpediente, iIdDocumento, _
                                                               CType(dTableEncargantes.Rows(x).Item("id_encargante"), Integer), _
                                                               iPorcentaje, sUsuario)

                        End If
                        If dTableEncargantes.Columns.Contains("id_entidad") Then
                            'En el caso de que la tabla de encargantes sea la que devuelve la pantalla de prehome. 
                            ActualizarEncarganteDeDocumento(dbtrans, _
                                                               iIdExpediente, iIdDocumento, _
                                                               CType(dTableEncargantes.Rows(x).Item("id_entidad"), Integer), _
                                                               iPorcentaje, sUsuario)

                        End If
                    End If
                End If
            Next

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Actualiza los datos de un encargante de un trabajo
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">Id del trabajo</param>
    ''' <param name="iIdEncargante">Id del encargante</param>
    ''' <param name="fPorcentaje">Porcentaje de participación</param>
    ''' <remarks>Se llama desde la pantalla de modificación de trabajos para plasmar los cambios de encargantes</remarks>
    Public Function ActualizarEncarganteDeDocumento(ByVal dbTrans As System.Data.IDbTransaction, _
                                                 ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal iIdEncargante As Integer, _
                                                 ByVal fPorcentaje As Single, ByVal sUsuario As String, Optional ByVal sNif As String = "", _
                                                 Optional ByVal sNombre As String = "", Optional ByVal sApellido1 As String = "", _
                                                 Optional ByVal sApellido2 As String = "", _
                                                 Optional ByVal dRowDatosEntidadContacto As DataRow = Nothing) As Boolean

        ' Runs one update for this client of the work with the given percentage and user. Returns
        ' True when at least one database row was affected and False when none matched.
        Dim nNumReg As Integer = 0
        Dim dbCmd As Data.IDbCommand

        Try

            dbCmd = Consultas.dbCmdUpdateEncarganteDocumento(iIdExpediente, iIdDocumento, iIdEncargante, fPorcentaje, sUsuario)
            dbCmd.Transaction = dbTrans
            ' The value returned by ExecuteQuery is treated as the number of affected rows.
            nNumReg = Database.Item("DBCentral").ExecuteQuery(dbCmd)

            Return nNumReg > 0

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Writes the client's identity and a flattened address into the work's client record, but only
    ''' when a NIF is given; with an empty sNif nothing runs and the result is False. The address
    ''' comes from the first row of dTableDatosEntidadContacto: calle, numero, piso, codigo_postal
    ''' and the municipality name, joined with single spaces. For "Real", "3", "2B", "15001" and
    ''' municipality name N it gives "Real 3 2B 15001 N". A null mail or telefono is sent as
    ''' Nothing.
    ''' </summary>
    Private Function IncluirInformacionEntidadEncarganteEnDocumento(ByVal dbTrans As System.Data.IDbTransaction, _
                                                 ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal iIdEncargante As Integer, _
                                                 ByVal sNif As String, ByVal sNombre As String, _
                                                 ByVal sApellido1 As String, ByVal sApellido2 As String, _
                                                 ByVal dTableDatosEntidadContacto As DataTable, _
                                                 ByVal sUsuario As String) As Boolean

        Dim nNumReg As Integer = 0
        Dim dbCmd As Data.IDbCommand


        Try

            If sNif <> "" Then
                Dim nuevoArquitecto As Entidad
                Dim dRowDomicilio As DataRow, sNombreConcello As String

                nuevoArquitecto = New Entidad
                ' Errors inside this block are logged and swallowed, so the caller's transaction
                ' carries on and the function returns False. An empty contact table fails at
                ' Rows(0) and ends the same way.
                Try
                    dRowDomicilio = dTableDatosEntidadContacto.Rows(0)
                    ' Unlike the professional version below, id_concello is passed on without a
                    ' null check. Any exception the lookup raises is caught by the inner Catch.
                    sNombreConcello = nuevoArquitecto.DameNombreDeIdAreaGeografica(dRowDomicilio("id_concello"))

                    dbCmd = Consultas.dbCmdUpdateEncarganteDocumentoDatosEntidad(iIdExpediente, iIdDocumento, _
                                                                                 iIdEncargante, sNif, sNombre, sApellido1, sApellido2,
                                                  dRowDomicilio("calle") & " " & Utilidades.IsDbNullValueString(dRowDomicilio("numero")) & " " & _
                                                  Utilidades.IsDbNullValueString(dRowDomicilio("piso")) & " " & _
                                                  Utilidades.IsDbNullValueString(dRowDomicilio("codigo_postal")) & " " & _
                                                  sNombreConcello,
                                                  IIf(dRowDomicilio("mail") Is System.DBNull.Value, _
                                                      Nothing, dRowDomicilio("mail")),
                                                  IIf(dRowDomicilio("telefono") Is System.DBNull.Value, _
                                                      Nothing, dRowDomicilio("telefono")), sUsuario)
                    dbCmd.Transaction = dbTrans
                    nNumReg = Database.Item("DBCentral").ExecuteQuery(dbCmd)

                Catch ex As Exception
                    ' Logged, not rethrown: the approval's consolidation (Documento.WebCeCierreYAgentes) passes entities without
                    ' an address (id_concello null), and the document must still be approved.
                    Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
                End Try
            End If

        Catch exLog As Generic.Log.LogSavedException
            ' Only errors raised outside the inner Try, such as those from creating the Entidad,
            ' reach these handlers.
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        ' The result is False for an empty NIF, for a swallowed error and for a zero-row update
        ' alike, so callers cannot tell these cases apart.
        Return nNumReg > 0
    End Function


    ''' <summary>
    ''' Professional counterpart of the method above; it uses the professional update command. When
    ''' id_concello is null it skips the municipality lookup and leaves sNombreConcello empty. For
    ''' the same row with no municipality, the address becomes "Real 3 2B 15001 " with a trailing
    ''' space.
    ''' </summary>
    Private Function IncluirInformacionEntidadProfesionalEnDocumento(ByVal dbTrans As System.Data.IDbTransaction, _
                                                 ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal iIdProfesional As Integer, _
                                                 ByVal sNif As String, ByVal sNombre As String, _
                                                 ByVal sApellido1 As String, ByVal sApellido2 As String, _
                                                 ByVal dtableDatosEntidadContacto As DataTable, ByVal sUsuario As String) As Boolean

        Dim nNumReg As Integer = 0
        Dim dbCmd As Data.IDbCommand

        Try

            If sNif <> "" Then
                Dim nuevoArquitecto As Entidad
                Dim dRowDomicilio As DataRow
                Dim sNombreConcello As String = ""

                '# Se añade aquí la socieda profesional con todos sus datos


                nuevoArquitecto = New Entidad
                Try
                    dRowDomicilio = dtableDatosEntidadContacto.Rows(0)
                    ' Checking id_concello first means a professional without a municipality still
                    ' gets the update instead of falling into the inner Catch.
                    If dRowDomicilio("id_concello") IsNot DBNull.Value Then sNombreConcello = nuevoArquitecto.DameNombreDeIdAreaGeografica(dRowDomicilio("id_concello"))


                    dbCmd = Consultas.dbCmdUpdateProfesionalDocumentoDatosEntidad(iIdExpediente, iIdDocumento, _
                                                                                 iIdProfesional, sNif, sNombre, sApellido1, sApellido2,
                                                  dRowDomicilio("calle") & " " & Utilidades.IsDbNullValueString(dRowDomicilio("numero")) & " " & _
                                                  Utilidades.IsDbNullValueString(dRowDomicilio("piso")) & " " & _
                                                  Utilidades.IsDbNullValueString(dRowDomicilio("codigo_postal")) & " " & _
                                                  sNombreConcello,
                                                  IIf(dRowDomicilio("mail") Is System.DBNull.Value, _
                                                      Nothing, dRowDomicilio("mail")),
                                                  IIf(dRowDomicilio("telefono") Is System.DBNull.Value, _
                                                      Nothing, dRowDomicilio("telefono")), sUsuario)
                    dbCmd.Transaction = dbTrans
                    nNumReg = Database.Item("DBCentral").ExecuteQuery(dbCmd)

                Catch ex As Exception
                    ' Logged, not rethrown, as in the client's version above: the document's approval
                    ' goes on.
                    Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
                End Try
            End If

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        ' As in the client version, False covers an empty NIF, a logged error and a zero-row
        ' update.
        Return nNumReg > 0
    End Function
#End Region

    'Por Redimensionamiento 
    '   OJO REDIMENS: SE HA DUPLICADO EL MISMO CÓDIGO QUE EN EL DISEÑO DE PROFESIONALES.
#Region "Actualizar Profesionales del Trabajo"


    ''' <summary>
    ''' Entry point that applies the web editor's professional rows in a single transaction. The
    ''' work's registered members are loaded once, before the transaction starts, and that same
    ''' table is passed to every row call. Each row is converted column by column, and only
    ''' observaciones may be null. A null in any other listed column raises an InvalidCastException,
    ''' which rolls back all rows.
    ''' </summary>
    Public Sub WebCeActualizarProfesionalEnTrabajo(ByVal iIdExpediente As Integer, _
                                                   ByVal iIdDocumento As Integer, _
                                                   ByVal dTableProfesionales As DataTable, _
                                                   ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String)

        Dim drFila, drFilaTelefonoMail As DataRow
        Dim dbTrans As Data.IDbTransaction = Nothing
        Dim dbCnTareas As Data.IDbConnection = Nothing

        Dim dTableColegiados As DataTable
        Dim dTableTelefonoMail As New DataTable

        Try
            ' Obtenemos los colegiados del trabajo.
            dTableColegiados = DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento, True).Tables(0)

            ' Abrimos la conexión y comenzamos la transacción.
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbCnTareas = dbTrans.Connection

            ' Creamos una tabla auxiliar con los datos de domicilio, teléfono y mail.
            With dTableTelefonoMail
                ' Columns added without a type are String columns. Only Mail is filled below; the
                ' other columns stay DBNull in the single row.
                .Columns.Add("id_domicilio")
                .Columns.Add("Calle")
                .Columns.Add("Numero")
                .Columns.Add("Piso")
                .Columns.Add("Codigo_Postal")
                .Columns.Add("id_Concello")

                .Columns.Add("Telefono")
                .Columns.Add("Mail")

            End With


            ' For each professional the helper table is emptied and refilled with exactly one row.
            ' Whatever reads it therefore sees only the current professional's mail.
            For Each drFila In dTableProfesionales.Rows
                'La creacion es por que en la aplicacion de web se puede modificar el mail, y necesitamos 
                'guardar ese email actualizado en la tabla domicilio.
                dTableTelefonoMail.Rows.Clear()
                dTableTelefonoMail.AcceptChanges()
                drFilaTelefonoMail = dTableTelefonoMail.NewRow
                ' "mail" resolves to the "Mail" column because DataTable column lookup ignores
                ' case when only one column matches.
                drFilaTelefonoMail.Item("mail") = drFila.Item("mail")
                dTableTelefonoMail.Rows.Add(drFilaTelefonoMail)


                '# no llamo a los dos metodos sino al q integra los dos pasos

                WebCeActualizarProfesionalEnTrabajo(dbTrans, iIdExpediente, iIdDocumento, CType(drFila.Item("id_profesional"), Integer), _
                                           CType(drFila.Item("id_tipo_entidad"), ComponentesDeServidor.Constantes.TiposEntidades), _
                                           CType(drFila.Item("nif"), String), _
                                           CType(drFila.Item("nombre"), String), _
                                           CType(drFila.Item("apellido1"), String), _
                                           CType(drFila.Item("apellido2"), String), _
                                           CType(IIf(drFila.Item("observaciones") Is System.DBNull.Value, "", drFila.Item("observaciones")), String), dTableTelefonoMail, _
                                           CType(drFila.Item("Id_Tipo_Profesional"), ComponentesDeServidor.Constantes.TiposProfesionales), _
                                           CType(drFila.Item("numero_colegiado"), String), _
                                           CType(drFila.Item("firma"), Byte), _
                                           CType(drFila.Item("ids_funciones"), String), _
                                           CType(drFila.Item("porcentaje"), Single), _
                                           CType(drFila.Item("porcentaje_equitativo"), Boolean), _
                                           dTableColegiados, iIdEntidadPropietario, sUsuario)

            Next

            ' Fin de la transacción
            dbTrans.Commit()

        Catch exLog As Generic.Log.LogSavedException
            ' A rollback undoes every professional already written in this call, not only the row
            ' that failed.
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw exLog
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbCnTareas)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as WebCeActualizarProfesionalEnTrabajo: the same helper table,
    ''' conversions and transaction handling. The difference is that each row goes to
    ''' WebCeDarDeAltaProfesionalEnTrabajo. The rows are added all together or not at all, because
    ''' the first failing row rolls back those already added.
    ''' </summary>
    Public Sub WebCeDarDeAltaProfesionalesEnTrabajo(ByVal iIdExpediente As Integer, _
                                                   ByVal iIdDocumento As Integer, _
                                                   ByVal dTableProfesionales As DataTable, _
                                                   ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String)

        Dim drFila, drFilaTelefonoMail As DataRow
        Dim dbTrans As Data.IDbTransaction = Nothing
        Dim dbCnTareas As Data.IDbConnection = Nothing

        Dim dTableColegiados As DataTable
        Dim dTableTelefonoMail As New DataTable

        Try
            ' Obtenemos los colegiados del trabajo.
            dTableColegiados = DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento, True).Tables(0)

            ' Abrimos la conexión y comenzamos la transacción.
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbCnTareas = dbTrans.Connection

            ' Creamos una tabla auxiliar con los datos de domicilio, teléfono y mail.
            With dTableTelefonoMail
                .Columns.Add("id_domicilio")
                .Columns.Add("Calle")
                .Columns.Add("Numero")
                .Columns.Add("Piso")
                .Columns.Add("Codigo_Postal")
                .Columns.Add("id_Concello")

                .Columns.Add("Telefono")
                .Columns.Add("Mail")

            End With


            For Each drFila In dTableProfesionales.Rows
                'La creacion es por que en la aplicacion de web se puede modificar el mail, y necesitamos 
                'guardar ese email actualizado en la tabla domicilio.
                dTableTelefonoMail.Rows.Clear()
                dTableTelefonoMail.AcceptChanges()
                drFilaTelefonoMail = dTableTelefonoMail.NewRow
                drFilaTelefonoMail.Item("mail") = drFila.Item("mail")
                dTableTelefonoMail.Rows.Add(drFilaTelefonoMail)


                ' Every listed column except observaciones must be non-null. A null value fails
                ' its CType conversion and rolls back the whole batch.
                WebCeDarDeAltaProfesionalEnTrabajo(dbTrans, iIdExpediente, iIdDocumento, CType(drFila.Item("id_profesional"), Integer), _
                                           CType(drFila.Item("id_tipo_entidad"), ComponentesDeServidor.Constantes.TiposEntidades), _
                                           CType(drFila.Item("nif"), String), _
                                           CType(drFila.Item("nombre"), String), _
                                           CType(drFila.Item("apellido1"), String), _
                                           CType(drFila.Item("apellido2"), String), _
                                           CType(IIf(drFila.Item("observaciones") Is System.DBNull.Value, "", drFila.Item("observaciones")), String), dTableTelefonoMail, _
                                           CType(drFila.Item("Id_Tipo_Profesional"), ComponentesDeServidor.Constantes.TiposProfesionales), _
                                           CType(drFila.Item("numero_colegiado"), String), _
                                           CType(drFila.Item("firma"), Byte), _
                                           CType(drFila.Item("ids_funciones"), String), _
                                           CType(drFila.Item("porcentaje"), Single), _
                                           CType(drFila.Item("porcentaje_equitativo"), Boolean), _
                                           dTableColegiados, iIdEntidadPropietario, sUsuario)
            Next

            ' Fin de la transacción
            dbTrans.Commit()

        Catch exLog As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw exLog
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbCnTareas)
        End Try
    End Sub

    'No se llama a desde ningun sitio
    ''' <summary>
    ''' Realiza las transacciones relativas a la actualización de los profesionales
    ''' </summary>
    ''' <param name="iIdExpediente">Id del expediente</param>
    ''' <param name="iIdDocumento">Id del trabajo</param>
    ''' <param name="dTableProfesionales">Datos de los profesionales</param>
    ''' <remarks>Se llama desde la pantalla de modificación de trabajos para plasmar los cambios de encargantes y 
    ''' profesionales</remarks>
    Public Function ActualizarProfesionalesDeDocumento(ByVal iIdExpediente As Integer, _
                                               ByVal iIdDocumento As Integer, _
                                               ByVal dTableProfesionales As DataTable, ByVal sUsuario As String) As Boolean
        ' Applies a professionals table: deletions first, then one update per remaining row, all
        ' in one transaction. Returns True when at least one row was deleted or updated. Nothing
        ' is written and False is returned when the table is Nothing, or has no rows and no
        ' deletions.
        Dim dbTr As Data.IDbTransaction = Nothing
        Dim dbCn As Data.IDbConnection = Nothing
        Dim x As Integer
        Dim dTable As DataTable
        Dim fPorcentaje As Single
        Dim nFirma As Integer

        Dim sIdColegiado As String
        Dim sIdFunciones As String
        Dim bProfesionalesCambiado As Boolean

        Try
            If Not dTableProfesionales Is Nothing AndAlso (dTableProfesionales.Rows.Count > 0 Or dTableProfesionales.GetChanges(DataRowState.Deleted) IsNot Nothing) Then

                ' Abrimos la conexión y comenzamos la transacción.
                dbTr = Database.Item("DBCentral").OpenTransaction()
                dbCn = dbTr.Connection

                ' Borramos los que hubiera marcados
                dTable = dTableProfesionales.GetChanges(DataRowState.Deleted)
                If Not dTable Is Nothing Then
                    For x = 0 To dTable.Rows.Count - 1
                        ' The id is read from the Original version because a Deleted row's current
                        ' values cannot be read.
                        BorrarProfesionalDeDocumento(dbTr, iIdExpediente, iIdDocumento, dTable.Rows(x).Item("id_profesional", DataRowVersion.Original))
                        bProfesionalesCambiado = True
                    Next
                End If

                '# Actualizamos los que estuvieran marcados
                For x = 0 To dTableProfesionales.Rows.Count - 1
                    ' Deleted rows stay in Rows in the Deleted state until AcceptChanges. They are
                    ' skipped here so a row is not updated after being removed.
                    If dTableProfesionales.Rows(x).RowState <> DataRowState.Deleted Then
                        If TypeOf dTableProfesionales.Rows(x).Item("porcentaje") Is System.DBNull Then
                            fPorcentaje = 0
                        Else
                            ' Only registered-member rows keep the percentage they brought. Any
                            ' other professional type, such as a company, is written with 0 even
                            ' when the column has a value. Example: a member at 60 and a company
                            ' at 40 are saved as 60 and 0.
                            If dTableProfesionales.Rows(x).Item("id_tipo_profesional") = ComponentesDeServidor.Constantes.TiposProfesionales.Colegiado Then
                                'Si es colegiado lleca el valor del combo porcentaje
                                fPorcentaje = CType(dTableProfesionales.Rows(x).Item("porcentaje"), Single)
                            Else
                                'El profesional es el tipo sociedad
                                fPorcentaje = 0
                            End If
                        End If

                        ' A null firma is sent as 0.
                        If TypeOf dTableProfesionales.Rows(x).Item("firma") Is System.DBNull Then
                            nFirma = 0
                        Else
                            nFirma = CType(dTableProfesionales.Rows(x).Item("firma"), Integer)
                        End If
                        If TypeOf dTableProfesionales.Rows(x).Item("id_colegiado") Is System.DBNull Then
                            sIdColegiado = 0
                        Else
                            sIdColegiado = CType(dTableProfesionales.Rows(x).Item("id_colegiado"), String)
                        End If

                        ' A null ids_funciones becomes the text "0", because the number 0 is
                        ' implicitly converted to String.
                        If TypeOf dTableProfesionales.Rows(x).Item("ids_funciones") Is System.DBNull Then
                            sIdFunciones = 0
                        Else
                            sIdFunciones = CType(dTableProfesionales.Rows(x).Item("ids_funciones"), String)
                        End If

                        ' Every update uses dbTr, so the deletions above and all these updates
                        ' commit together at the end.
                        ActualizarProfesionalDeDocumento(dbTr, iIdExpediente, iIdDocumento, _
                                                                       CType(dTableProfesionales.Rows(x).Item("id_profesional"), Integer), _
                                                                       fPorcentaje, nFirma, sIdFunciones, sUsuario)
                        bProfesionalesCambiado = True
                    End If
                Next

                ' Fin de la transacción
                dbTr.Commit()
            End If


        Catch exLog As Generic.Log.LogSavedException
            If Not dbTr Is Nothing Then dbTr.Rollback()
            Throw exLog
        Catch ex As Exception
            If Not dbTr Is Nothing Then dbTr.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTr)
            Database.Item("DBCentral").CloseConnection(dbCn)
        End Try
        ' The flag is returned only when the Try block completes. On failure the method throws and
        ' returns no value.
        Return bProfesionalesCambiado
    End Function

#End Region

#End Region

End Class
