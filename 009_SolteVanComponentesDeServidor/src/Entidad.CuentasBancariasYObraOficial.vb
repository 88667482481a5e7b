Imports System.Configuration
Imports SolteVan.Constantes
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports C1.C1Zip
Imports System.IO
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices


Partial Public Class Entidad
    Inherits MarshalByRefObject


#Region " Cuentas de la entidad "

    ''' <summary>
    ''' Actualiza (inserta, modifica, elimina) las cuentas de una entidad.
    ''' La rutina se llama en la actualización de datos de la Entidad y de los Colegios.
    ''' </summary>
    Public Function ActualizaCuentasBancariasEntidad(ByVal iIdEntidad As Integer, ByVal dTableCuentas As DataTable, ByVal oAuditValues As Object()) As DataSet

        ' Declared outside Try so Catch can roll back and Finally can close. The value stays
        ' Nothing when no rows are given.
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbConn As IDbConnection = Nothing
        Dim command As IDbCommand = Nothing
        Dim dSecuencias As Sequences
        Dim iCont As Integer
        Dim iIdCuenta As Integer
        Dim iIdOficina As Integer
        Dim iIdBanco As Integer
        Dim dSet As DataSet
        Dim drNewRow As DataRow
        Dim sqlinto As String = Nothing, sqlvalues As String = Nothing, sqlvaluesforupdate As String = Nothing
        Dim sNumeroCompleto As String
        Dim dNewFechaFinal As DateTime

        Try

            ' Obtenemos las columnas de Auditoria
            If (Audit.IsAuditColumnsPresent()) Then
                ' Obtenemos el SQL de las columnas y los valores
                ' Para insertar
                sqlinto = Audit.GetSqlInsertIntoStringForAuditColumns()
                ' Without audit columns these strings stay Nothing and are passed as such to the
                ' query builders.
                sqlvalues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
                ' Para actualizar
                sqlvaluesforupdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            ' Nothing, or a table with no rows, opens no transaction. The method then falls
            ' through to return Nothing instead of a DataSet.
            If Not dTableCuentas Is Nothing AndAlso dTableCuentas.Rows.Count > 0 Then
                dbTrans = Database.Item("DBCentral").OpenTransaction()
                ' The connection is kept apart because an ADO.NET transaction can report no
                ' Connection once committed or rolled back, and Finally still has to close it.
                dbConn = dbTrans.Connection

                ' Recorremos todos los registros de la grid
                dSecuencias = Database.Item("DBCentral").Sequences
                For iCont = 0 To dTableCuentas.Rows.Count - 1

                    ' Rows are walked by index and never removed, so deleted rows stay in place
                    ' and are skipped.
                    drNewRow = dTableCuentas.Rows(iCont)
                    ' El Estado de cada fila
                    If Not (drNewRow.RowState = DataRowState.Deleted) Then
                        ' Sacamos el identificador del banco
                        dSet = New DataSet
                        ' A DBNull bank code makes CStr throw. The Catch then rolls back the whole
                        ' batch.
                        command = Consultas.dbCmdSelectBancoCodigoEntidad(CStr(drNewRow.Item("Numero_Entidad")))
                        command.Transaction = dbTrans
                        Database.Item("DBCentral").GetDataSetFromQuery(command, dSet, "Bancos")

                        If dSet.Tables("Bancos").Rows.Count > 0 Then
                            iIdBanco = CInt(dSet.Tables("Bancos").Rows(0).Item("id_Entidad_Banco"))

                            command = Consultas.dbCmdSelectBancoOficinaCodigoEntidad(iIdBanco, CStr(drNewRow.Item("Numero_Oficina")))
                            command.Transaction = dbTrans
                            Database.Item("DBCentral").GetDataSetFromQuery(command, dSet, "Oficinas")

                            If dSet.Tables("Oficinas").Rows.Count > 0 Then
                                iIdOficina = CInt(dSet.Tables("Oficinas").Rows(0).Item("id_Entidad_Oficina"))
                            Else
                                ' No se ha encontrado la oficina del banco asignada a la cuenta, incluimos una sin código
                                command = Consultas.dbCmdSelectBancoOficinaCodigoEntidad(iIdBanco, "-1")
                                command.Transaction = dbTrans
                                Database.Item("DBCentral").GetDataSetFromQuery(command, dSet, "Oficinas")
                                iIdOficina = CInt(dSet.Tables("Oficinas").Rows(0).Item("id_Entidad_Oficina"))
                            End If
                        Else
                            ' No se ha encontrado el banco asignado a la cuenta, incluimos uno sin código
                            iIdBanco = 385
                            ' An account whose bank code is unknown is attached to a fixed bank
                            ' id. Here the office is looked up with a Nothing code, not "-1".
                            command = Consultas.dbCmdSelectBancoOficinaCodigoEntidad(iIdBanco, Nothing)
                            command.Transaction = dbTrans
                            Database.Item("DBCentral").GetDataSetFromQuery(command, dSet, "Oficinas")
                            iIdOficina = CInt(dSet.Tables("Oficinas").Rows(0).Item("id_Entidad_Oficina"))
                        End If

                        ' The full account number is read once because both the insert and the
                        ' update write it.
                        sNumeroCompleto = CStr(drNewRow.Item("cuenta_completa"))

                        ' Comenzamos con los valores de actualización
                        If drNewRow.Item("Id_Cuenta") = -1 Then

                            ' Id_Cuenta -1 marks an account not yet stored. It is inserted only
                            ' when the row is also Added, so a -1 row in any other state is
                            ' ignored.
                            If (drNewRow.RowState = DataRowState.Added) Then
                                ' ----------------------------------------------------------
                                ' Insertamos la cuenta bancaria y la cuenta bancaria de la entidad
                                ' ----------------------------------------------------------
                                iIdCuenta = dSecuencias.GetNextSequence(ENTIDAD_CUENTAS_COBROS_PAGOS)

                                ' The bank account is inserted before the entity link at the next
                                ' step, because the link refers to this new account id.
                                command = Consultas.dbCmdInsertCuentaBancaria(iIdCuenta, iIdOficina, CStr(drNewRow.Item("numero_dc")),
                                                     CStr(drNewRow.Item("Numero_Cuenta")), sNumeroCompleto, sqlinto, sqlvalues)
                                command.Transaction = dbTrans
                                Database.Item("DBCentral").ExecuteQuery(command)

                                ' The account id is passed as text to the link insert.
                                command = Consultas.dbCmdInsertEntidadCuentaBancaria(iIdEntidad, CStr(iIdCuenta), drNewRow.Item("Fecha_Inicial"), sqlinto, sqlvalues)
                                command.Transaction = dbTrans
                                Database.Item("DBCentral").ExecuteQuery(command)
                            End If
                        ElseIf drNewRow.Item("Id_Cuenta") >= 0 Then

                            ' ----------------------------------------------------------
                            ' Actualizamos solo la cuenta bancaria de la entidad (identificador y fecha de final)
                            ' ----------------------------------------------------------

                            If (drNewRow.RowState = DataRowState.Modified) Then

                                ' Fecha final de la cuenta bancaria
                                If drNewRow.Item("Fecha_Final") Is DBNull.Value Then
                                    ' Nothing assigned to a DateTime gives DateTime.MinValue, not
                                    ' a null. An empty Fecha_Final therefore reopens the account,
                                    ' and the " - B" suffix is removed before the number is
                                    ' written back below.
                                    dNewFechaFinal = Nothing
                                    ' Ponemos el número de cuenta sin el texto " - B"
                                    drNewRow.Item("Numero_Cuenta") = CStr(drNewRow.Item("Numero_Cuenta")).Replace(" - B", "")
                                Else
                                    ' The end date taken from the row closes both the entity link
                                    ' and the economic channel operations below.
                                    dNewFechaFinal = drNewRow.Item("Fecha_Final")
                                End If

                                ' Modificamos los datos de la cuenta bancaria
                                command = Consultas.dbCmdUpdateCuentaBancaria(drNewRow.Item("Id_Cuenta"), iIdOficina, CStr(drNewRow.Item("numero_dc")),
                                CStr(drNewRow.Item("Numero_Cuenta")), sNumeroCompleto, sqlvaluesforupdate)
                                ' Account data, entity link and channel operations are updated in
                                ' this order. All three use the same transaction and fail or
                                ' succeed together with the rest of the batch.
                                command.Transaction = dbTrans
                                Database.Item("DBCentral").ExecuteQuery(command)

                                ' Cerramos la cuenta bancaria de la entidad
                                command = Consultas.dbCmdUpdateEntidadCuentaBancaria(iIdEntidad, CStr(drNewRow.Item("Id_Cuenta")), drNewRow.Item("Fecha_Inicial"), dNewFechaFinal, sqlvaluesforupdate)
                                command.Transaction = dbTrans
                                Database.Item("DBCentral").ExecuteQuery(command)

                                ' Cerramos la cuenta bancaria de las operaciones de los canales económicos
                                command = Consultas.dbCmdUpdateFechaFinalOperacionesCanalesEconomicosCuentaBancariaEntidad(iIdEntidad, CStr(drNewRow.Item("Id_Cuenta")), dNewFechaFinal, sqlvaluesforupdate)
                                command.Transaction = dbTrans
                                Database.Item("DBCentral").ExecuteQuery(command)

                            End If
                        End If

                    ElseIf drNewRow.RowState = DataRowState.Deleted Then ' Estado de la fila (Row) = Eliminada
                        ' Las cuentas almacenadas no se eliminan
                    End If

                Next

                ' Hacemos el commit de la transacción
                dbTrans.Commit()

                ' Retornamos el dataset con las cuentas y la entidad
                Return dSetGetEntidadCuentasBancarias(iIdEntidad)

            End If


        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado

            ' Deshacemos los posibles traspasos de registros
            If Not dbTrans Is Nothing Then
                dbTrans.Rollback()
            End If

            Throw logEx

        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada

            ' Deshacemos los posibles traspasos de registros
            If Not (dbTrans Is Nothing) Then
                dbTrans.Rollback()
            End If

            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()

        Finally
            ' Transaction and connection are closed only when they were opened. On empty input
            ' there is nothing to release.
            If Not (dbTrans Is Nothing) Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbConn)
            End If
            ' Destruimos los objetos de Acceso a Datos
            dSecuencias = Nothing
            command = Nothing
            dSet = Nothing

        End Try

        ' Reached only when no rows were supplied, because the success path returns the reloaded
        ' accounts.
        Return Nothing

    End Function


#End Region

#Region " Entidad OObra Oficial "
    ''' <summary>
    ''' Passing True with a real id restricts the lookup to current records of this entity.
    ''' </summary>
    Public Function dSetGetEntidadesObraOficial(ByVal iIdEntidad As Integer) As DataSet
        Dim ds As New DataSet
        Dim cmd As IDbCommand = Nothing
        Try
            ' Obtenemos los datos del Obra Oficial
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectEntidadesObraOficial(True, iIdEntidad), ds, "EntidadesObraOficial")
            ' Fin de la transaccion, retornamos el dataset
            Return ds
        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado
            ' Lanzar excepción controlada
            Throw logEx
        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada
            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        Finally
            ' Destruimos los objetos de Acceso a Datos
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' An id of -1 lists entities of every id, current or not as bVigentes asks.
    ''' </summary>
    Public Function dSetGetEntidadesObraOficial(ByVal bVigentes As Boolean) As DataSet
        Dim ds As New DataSet
        Dim cmd As IDbCommand = Nothing
        Try
            ' Obtenemos los datos del Obra Oficial
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectEntidadesObraOficial(bVigentes, -1), ds, "EntidadesObraOficial")
            ' Fin de la transaccion, retornamos el dataset
            Return ds
        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado
            ' Lanzar excepción controlada
            Throw logEx
        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada
            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        Finally
            ' Destruimos los objetos de Acceso a Datos
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try

    End Function


    Public Sub ActualizaEntidadesObraOficial(ByVal dTable As DataTable, ByVal sUsuario As String)
        ' SE CAMBIA Y YA NO SE HACEN FECHAS DESDE Y HASTA, AHORA SE HACE SÖLO DESDE, CUANDO UN REGISTRO ESTÁ DADO DE BAJA  
        ' TIENE FECHA PERO NO TIENE USUARIO (LO METEMOS, SE DENOMINARÁ AUTOMÁTICO) Y RECIBE UNA RUTINA FECHA-USUARIO
        Dim command As IDbCommand 'La utiliza en generica ( ExecuteQuery )
        Dim i, iIdEntidad As Integer
        Try

            ' Recorremos todos los registros de la tabla
            For i = 0 To dTable.Rows.Count - 1
                ' El Estado de cada fila
                If dTable.Rows(i).RowState <> DataRowState.Deleted Then
                    ' Only rows that are not deleted may be read directly.
                    iIdEntidad = CInt(dTable.Rows(i).Item("id_entidad"))
                Else
                    ' A deleted row's current values cannot be read, so the id comes from the
                    ' Original version.
                    iIdEntidad = CInt(dTable.Rows(i).Item("id_entidad", DataRowVersion.Original))
                End If
                ' El Estado de cada fila
                If dTable.Rows(i).RowState = DataRowState.Deleted Then
                    ' Eliminar lógico

                    ' Damos de baja la entidad de obra oficial
                    command = Consultas.dbCmdUpdateEntidadesObraOficial(iIdEntidad, Now())
                    ' A deleted row is a logical removal: the entity gets a leave date of now and
                    ' its record is kept. Modified rows are ignored, and every row runs as its own
                    ' statement with no shared transaction. A failure midway leaves the earlier
                    ' rows written.
                    Database.Item("DBCentral").ExecuteQuery(command)
                ElseIf dTable.Rows(i).RowState = DataRowState.Modified Then
                    ' como no se modifica nada, poner así para que no haga nada, no es necesario updatear ni fechas ni el usuario, que es quien ha entrado (se hace un update de la fecha de baja y del usuario que lo ha dado de baja)

                ElseIf dTable.Rows(i).RowState = DataRowState.Added Then
                    ' Damos de alta la entidad de obra oficial
                    command = Consultas.dbCmdInsertEntidadesObraOficial(iIdEntidad, Now(), sUsuario)
                    ' New rows are registered with the current time and the calling user.
                    Database.Item("DBCentral").ExecuteQuery(command)
                End If

            Next i
        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado

            ' Lanzar excepción controlada
            Throw logEx

        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada

            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()

        Finally



        End Try
    End Sub


    ''' <summary>
    ''' True if the entity's NIF starts with a configured letter. Otherwise, when TORNERA
    ''' is off, true if the entity appears among the current official-works entities. An unknown
    ''' entity id gives False.
    ''' </summary>
    Public Function bComprobarEncarganteDeObraOficial(ByVal iIdEntidad As Integer) As Boolean
        ' Obtiene si la entidad es Obra Oficial
        Dim ds As New DataSet

        Try
            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectEntidades(iIdEntidad), ds, "Entidad")
            ' Comprobamos que hay registros
            If ds.Tables("Entidad").Rows.Count > 0 Then

                ' The NIF test runs first, so the table lookup is skipped whenever the letter
                ' already matches.
                If bComprobarNifObraOficial(CStr(ds.Tables("Entidad").Rows(0).Item("nif").trim())) Then
                    Return True
                Else
                    ' Si es estudio no debemos comprobar la tabla.
                    If Not (Constantes.TORNERA) Then
                        ' Es el que lo encarga.
                        If dSetGetEntidadesObraOficial(iIdEntidad).Tables(0).Rows.Count > 0 Then Return True
                    End If
                End If

            End If

            Return False

        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado
            ' Lanzar excepción controlada
            Throw logEx
        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada
            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        Finally
            ' Destruimos los objetos de Acceso a Datos
            ds = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Only the first character of the trimmed NIF is looked up, case-sensitively, in the
    ''' configured letters. With letters "PQS", NIF " Q123" gives True and "q123" gives False.
    ''' </summary>
    Private Function bComprobarNifObraOficial(ByVal sNif As String) As Boolean
        ' Obtiene si el Nif indicado es de una Obra Oficial (empieza por una de las letras configuradas).

        Dim sLetrasValidas As String

        Try
            ' Obtenemos del web.config las letras iniciales que puede tener el Cif
            sLetrasValidas = ConfigurationSettings.AppSettings("LetrasNifControlObraOficial")

            ' A blank NIF gives False without reading the setting's letters.
            If sNif.Trim() <> "" Then
                ' If the setting is absent, IndexOf on Nothing throws and the caller gets
                ' LogSavedException instead of False.
                If sLetrasValidas.IndexOf(sNif.Trim().Substring(0, 1)) <> -1 Then
                    Return True
                End If
            End If

            Return False

        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado
            ' Lanzar excepción controlada
            Throw logEx
        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada
            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        Finally

        End Try

    End Function

#End Region

#Region " Actualizar de Fecha Final del domicilio "

    ''' <summary>
    ''' Actualiza la fecha de baja en el domicilio
    ''' </summary>
    Public Sub ActualizaFechaFinalDomicilio(ByVal iIdDomicilio As Integer, ByVal iIdObjetoDomicilio As Integer, ByVal oAuditValues As Object(), ByVal bEliminar As Boolean)
        Dim command As IDbCommand = Nothing
        Try
            ' Ids go to the query as text, and bEliminar is passed through unchanged. This single
            ' statement runs without a transaction.
            command = Consultas.dbCmdUpdateFechaFinalDomicilio(CStr(iIdDomicilio), CStr(iIdObjetoDomicilio), oAuditValues, bEliminar)
            Database.Item("DBCentral").ExecuteQuery(command)
        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado
            ' Lanzar excepción controlada
            Throw logEx
        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada
            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        Finally
            If Not command Is Nothing Then
                command.Dispose()
                command = Nothing
            End If
        End Try

    End Sub
#End Region

#Region " Operaciones con los domicilios "

    ''' <summary>
    '''  Modificar un domicilio existente
    ''' </summary>
    Public Sub UpdateDomicilio(ByVal iIdDomicilio As Integer, ByVal iIdEntidad As Integer, ByVal iIdTipoDomicilio As Integer, ByVal sCalle As String, ByVal sNumero As String, _
    ByVal sPiso As String, ByVal sCodigoPostal As String, ByVal iIdMunicipio As Integer, ByVal iIdLocalidad As Number, ByVal bMandarFactura As Boolean, _
    ByVal oAuditValues As Object(), ByVal dSetGeoreferencias As DataSet)
        ' Variables de Auditoria
        Dim sqlUpdateValues As String = Nothing
        Dim sqlinto As String, sqlvalues As String
        Dim iMandarFactura As Integer
        Dim commandD As IDbCommand = Nothing
        Dim commandOD As IDbCommand = Nothing
        Dim tipoDomicilioObjeto As Integer = 0
        Dim nRegGeoreferencia As Integer 'El número de registros del dSetGeoreferencias
        Dim dbTrans As IDbTransaction = Nothing
        Dim dbConn As IDbConnection = Nothing

        Try
            ' Obtenemos las columnas de Auditoria
            If (Audit.IsAuditColumnsPresent()) Then
                sqlUpdateValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
                sqlinto = Audit.GetSqlInsertIntoStringForAuditColumns()
                sqlvalues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' The boolean is stored as a 1/0 flag.
            If bMandarFactura Then
                iMandarFactura = 1
            Else
                iMandarFactura = 0
            End If

            ' Comenzando la transaccion
            dbTrans = Database.Item("DBCentral").OpenTransaction()
            dbConn = dbTrans.Connection

            ' Modificamos los datos del domicilio
            commandD = Consultas.dbCmdUpdateDatosDomicilios(iIdDomicilio, sCalle, sNumero, sPiso, iIdMunicipio, iIdLocalidad, sCodigoPostal, sqlUpdateValues)
            ' The domicile row and its link to the entity are written in one transaction, so
            ' neither change survives alone.
            commandD.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(commandD)

            ' Modificamos los datos del domicilio de la entidad
            commandOD = Consultas.dbCmdUpdateDatosObjetosDomicilios(iIdEntidad, iIdDomicilio, iIdTipoDomicilio, iMandarFactura, sqlUpdateValues)
            commandOD.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(commandOD)

            ' Fin de la transaccion
            dbTrans.Commit()

        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado
            ' Deshacemos los posibles traspasos de registros
            If Not (dbTrans Is Nothing) Then dbTrans.Rollback()
            ' Lanzar excepción controlada
            Throw logEx

        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada
            ' Deshacemos los posibles traspasos de registros
            If Not (dbTrans Is Nothing) Then dbTrans.Rollback()
            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        Finally
            If Not (commandD Is Nothing) Then
                commandD.Dispose()
                commandD = Nothing
            End If
            If Not (commandOD Is Nothing) Then
                commandOD.Dispose()
                commandOD = Nothing
            End If
            If Not (dbTrans Is Nothing) Then
                Database.Item("DBCentral").CloseTransaction(dbTrans)
                Database.Item("DBCentral").CloseConnection(dbConn)
            End If
        End Try

    End Sub

    ''' <summary>
    '''  Modificar un domicilio existente con su referencia catastral
    ''' </summary>
    Public Sub UpdateDomicilioConRefCatastral(ByVal iIdDomicilio As Integer, ByVal iIdEntidad As Integer, ByVal iIdTipoDomicilio As Integer, ByVal sCalle As String, ByVal sNumero As String, _
    ByVal sPiso As String, ByVal sCodigoPostal As String, ByVal iIdMunicipio As Integer, ByVal iIdLocalidad As Integer, ByVal bMandarFactura As Boolean, _
    ByVal oAuditValues As Object(), ByVal sRefCatastral As String)

        Try
            ' Passing Nothing as the transaction makes the callee open and commit its own. Alias,
            ' longitude and latitude go as Nothing, so a georeference survives only if
            ' sRefCatastral is not empty; otherwise it is deleted.
            UpdateDomicilioConRefCatastral(Nothing, iIdDomicilio, iIdEntidad, iIdTipoDomicilio, sCalle, sNumero, sPiso, sCodigoPostal, iIdMunicipio, New Number(iIdLocalidad), bMandarFactura, oAuditValues, sRefCatastral, Nothing, Nothing, Nothing)
        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado
            ' Lanzar excepción controlada
            Throw logEx
        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada
            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        Finally

        End Try

    End Sub

    ''' <summary>
    '''  Modificar un domicilio existente con su referencia catastral y su georeferencia
    ''' </summary>
    Public Sub UpdateDomicilioConRefCatastral(ByVal dbtrans As IDbTransaction, ByVal iIdDomicilio As Integer, ByVal iIdEntidad As Integer, ByVal iIdTipoDomicilio As Integer, ByVal sCalle As String, ByVal sNumero As String, _
    ByVal sPiso As String, ByVal sCodigoPostal As String, ByVal iIdMunicipio As Integer, ByVal iIdLocalidad As Number, ByVal bMandarFactura As Boolean, _
    ByVal oAuditValues As Object(), ByVal sRefCatastral As String, ByVal sAlias As String, ByVal sLongitud As String, ByVal sLatitud As String)
        ' Variables de Auditoria
        Dim sqlUpdateValues As String = Nothing
        Dim sqlinto As String, sqlvalues As String
        Dim iMandarFactura As Integer
        Dim commandD As IDbCommand = Nothing
        Dim commandOD As IDbCommand = Nothing
        Dim tipoDomicilioObjeto As Integer = 0
        Dim dbTransLocal As IDbTransaction = Nothing
        Dim dbConn As IDbConnection = Nothing

        Try
            ' Obtenemos las columnas de Auditoria
            If (Audit.IsAuditColumnsPresent()) Then
                sqlUpdateValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
                sqlinto = Audit.GetSqlInsertIntoStringForAuditColumns()
                sqlvalues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' The boolean is stored as a 1/0 flag.
            If bMandarFactura Then
                iMandarFactura = 1
            Else
                iMandarFactura = 0
            End If

            ' Si no nos pasan una transaccion, abrimos una propia
            If dbtrans Is Nothing Then
                dbTransLocal = Database.Item("DBCentral").OpenTransaction()
                dbConn = dbTransLocal.Connection
            End If

            ' Modificamos los datos del domicilio
            commandD = Consultas.dbCmdUpdateDatosDomicilios(iIdDomicilio, sCalle, sNumero, sPiso, iIdMunicipio, iIdLocalidad, sCodigoPostal, sAlias, sqlUpdateValues)
            ' The caller's transaction is assigned first and replaced by the local one only when
            ' none was given. Every command below follows the same pattern, so all writes share
            ' one transaction.
            commandD.Transaction = dbtrans
            If dbtrans Is Nothing Then commandD.Transaction = dbTransLocal
            Database.Item("DBCentral").ExecuteQuery(commandD)

            ' Modificamos los datos del domicilio de la entidad
            commandOD = Consultas.dbCmdUpdateDatosObjetosDomicilios(iIdEntidad, iIdDomicilio, iIdTipoDomicilio, iMandarFactura, sqlUpdateValues)
            commandOD.Transaction = dbtrans
            If dbtrans Is Nothing Then commandOD.Transaction = dbTransLocal
            Database.Item("DBCentral").ExecuteQuery(commandOD)

            ' Georeferencia del domicilio
            Dim commandGeo As IDbCommand
            ' VB's And binds tighter than Or, so this reads as "reference given, or both
            ' coordinates given". With reference "" and only a latitude such as "40.4", the
            ' georeference is deleted. With any reference it is upserted even without coordinates.
            ' A Nothing string compares equal to "" here.
            If sRefCatastral <> "" Or sLatitud <> "" And sLongitud <> "" Then
                commandGeo = Consultas.dbCmdUpdateGeoreferencia(iIdDomicilio, sRefCatastral, sLongitud, sLatitud, sqlUpdateValues)
                commandGeo.Transaction = dbtrans
                If dbtrans Is Nothing Then commandGeo.Transaction = dbTransLocal
                ' The update goes first and its result decides whether an insert is needed. A
                ' result of 0 means no georeference row existed yet for this domicile, so exactly
                ' one row ends up present either way.
                If Database.Item("DBCentral").ExecuteQuery(commandGeo) = 0 Then
                    ' No existía la georeferencia, la insertamos
                    commandGeo = Consultas.dbCmdInsertGeoreferencia(iIdDomicilio, sRefCatastral, sLongitud, sLatitud, oAuditValues)
                    commandGeo.Transaction = dbtrans
                    If dbtrans Is Nothing Then commandGeo.Transaction = dbTransLocal
                    Database.Item("DBCentral").ExecuteQuery(commandGeo)
                End If
            Else
                ' This branch runs when there is no reference and no full coordinate pair.
                ' Clearing those fields therefore removes the stored georeference rather than
                ' leaving stale coordinates.
                commandGeo = Consultas.dbCmdDeleteGeoreferenciasDomicilio(iIdDomicilio, sqlUpdateValues)
                commandGeo.Transaction = dbtrans
                If dbtrans Is Nothing Then commandGeo.Transaction = dbTransLocal
                Database.Item("DBCentral").ExecuteQuery(commandGeo)
            End If

            ' Fin de la transaccion
            If Not dbTransLocal Is Nothing Then dbTransLocal.Commit()

        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado
            ' Deshacemos los posibles traspasos de registros
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            ' Lanzar excepción controlada
            Throw logEx

        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada
            ' Deshacemos los posibles traspasos de registros
            If Not dbTransLocal Is Nothing Then dbTransLocal.Rollback()
            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        Finally
            If Not (commandD Is Nothing) Then
                commandD.Dispose()
                commandD = Nothing
            End If
            If Not (commandOD Is Nothing) Then
                commandOD.Dispose()
                commandOD = Nothing
            End If
            ' Only the locally opened transaction and its connection are closed. A transaction
            ' supplied by the caller must stay open for its further work.
            If Not (dbTransLocal Is Nothing) Then
                Database.Item("DBCentral").CloseTransaction(dbTransLocal)
                Database.Item("DBCentral").CloseConnection(dbConn)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns the bodies of the given type in a table named Organismos.
    ''' </summary>
    Public Function dSetGetOrganismosSegunTipo(ByVal iIdTipoOrganimos As Constantes.TiposOrganismos) As DataSet

        Dim dSet As DataSet
        Dim dbCommand As IDbCommand

        Try

            dSet = New DataSet
            dbCommand = Consultas.dbCmdSelectOrganismosSegunTipo(iIdTipoOrganimos)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCommand, dSet, "Organismos")

            Return dSet
        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado

            ' Lanzar excepción controlada
            Throw logEx

        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada

            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()

        End Try

    End Function


    Public Function iDameIdAreaGeograficaDeNombre(ByVal sNombre As String, ByVal iidtipoarea As Constantes.AmbitosAreasGeograficas) As Integer
        Dim iIdArea As Integer
        Dim oDBCMD As IDbCommand

        Try
            oDBCMD = Consultas.dbCmdSelectIdAreaDeNombreGeografico(sNombre, iidtipoarea)
            ' If the query yields Nothing, CInt turns it into 0. A DBNull result throws and comes
            ' back as LogSavedException.
            iIdArea = CInt(Database.Item("DBCentral").GetScalarFromQuery(oDBCMD))

            Return iIdArea
        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado
            ' Lanzar excepción controlada
            Throw logEx
        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada
            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        End Try

    End Function


    Public Function DameNombreDeIdAreaGeografica(ByVal iIdArea As Integer) As String
        Dim sNombre As String
        Dim oDBCMD As IDbCommand

        Try
            oDBCMD = Consultas.dbCmdSelectNombreDeIdAreaGeografica(iIdArea)
            ' CStr of Nothing gives Nothing, so a missing area returns Nothing. A DBNull result
            ' throws instead.
            sNombre = CStr(Database.Item("DBCentral").GetScalarFromQuery(oDBCMD))

            Return sNombre
        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado
            ' Lanzar excepción controlada
            Throw logEx
        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada
            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        End Try

    End Function

    Public Function dSetGetEntidadesArqAutorizadas() As DataSet
        Dim command As IDbCommand = Nothing
        Dim dSet As DataSet

        Try

            command = Consultas.dbCmdSelectEntidadesArqAutorizadas()
            dSet = New DataSet
            ' The DataSet table is named EntidadCuentas even though it holds the authorised
            ' entities.
            Database.Item("DBCentral").GetDataSetFromQuery(command, dSet, ENTIDAD_CUENTAS)

            Return dSet
        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado

            ' Lanzar excepción controlada
            Throw logEx

        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada

            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()

        Finally
            If Not command Is Nothing Then
                command.Dispose()
                command = Nothing
            End If
        End Try
    End Function


    Public Function GetPathConfig(ByVal sKey As String)

        Try
            ' Every call logs the requested key as an event before resolving it.
            Server.LogServer.SaveEventInLogFile("key: " & sKey)
            Dim sValue As String

            sValue = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(sKey)

            Return sValue
        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado

            ' Lanzar excepción controlada
            Throw logEx

        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada

            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Devuelve el número de ficheros que hay el directorio sRutaDirectorioDocumentacion + almacen
    ''' </summary>
    ''' <param name="sRutaDirectorioDocumentacion">Ruta del directorio</param>
    ''' <param name="sRutaDirectorioDocumentacionAlmacen">Ruta del directorio almacén</param>
    ''' <returns>Número de archivos</returns>
    Public Function GetDocumentacionNumeroFicheros(ByVal sRutaDirectorioDocumentacion As String, ByVal sRutaDirectorioDocumentacionAlmacen As String) As Integer
        ' Only files directly inside each folder are counted, not subfolders. A missing folder
        ' counts as 0, so 3 files plus a missing store gives 3, and 3 plus 2 gives 5. The same
        ' path given twice is counted twice.
        Try
            Dim iNumero As Integer
            If System.IO.Directory.Exists(sRutaDirectorioDocumentacion) Then iNumero = System.IO.Directory.GetFiles(sRutaDirectorioDocumentacion).GetLength(0)
            If System.IO.Directory.Exists(sRutaDirectorioDocumentacionAlmacen) Then iNumero = iNumero + System.IO.Directory.GetFiles(sRutaDirectorioDocumentacionAlmacen).GetLength(0)

            Return iNumero
        Catch logEx As LogSavedException
            ' Provenimos de un error ya controlado y logado
            ' Lanzar excepción controlada
            Throw logEx
        Catch ex As Exception
            ' Provenimos de un error NO controlado y debemos loguearlo y lanzar la excepcion controlada
            ' Log del error
            Server.LogServer.SaveErrorInLogFile(ex)
            ' Lanzar excepción controlada
            Throw New LogSavedException()
        End Try
    End Function
#End Region
End Class
