' Copies an entity, identified by Id_Entidad, into a new entity inside one database transaction,
' and reads one entity's data into a DataSet or a scalar on a caller's transaction. CopiarEntidad
' drives the copy. It takes a new id, then for each related table calls one of the CopiaRegistro*
' subs. Each sub appends audit columns and hands an INSERT ... SELECT built by a GeneraConsulta*
' function to EjecutaConsultaCopiaEntidad. All commands go to the DBCentral database and run on
' the same transaction object. Each method sends an unexpected exception to SaveErrorInLogFile and
' throws a new LogSavedException in its place, while an incoming LogSavedException is rethrown
' without being logged again.
Option Explicit On
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log

Partial Public Class Entidad
    Inherits MarshalByRefObject

#Region "Properties"

#End Region

#Region "public methods"

    ''' <summary>
    ''' Fills a DataSet with a table named Persona for the entity. The command runs on the caller's
    ''' transaction, so it sees rows that transaction has written but not yet committed.
    ''' </summary>
    Private Function GetPersona(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectPersonas(iIdEntidad)
            dbCmd.Transaction = dbtrans
            Dim dsEntidad As New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsEntidad, "Persona")

            Return dsEntidad
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Passing the entity id ties the log entry to the record being read. The
            ' LogSavedException thrown next lets each caller up the chain rethrow it without
            ' calling SaveErrorInLogFile again.
            SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Returns a DataSet whose Organismo table holds the entity's organisation row. When
    ''' bIncluirEntidadesDelegadas is True, it also carries the EntidadesDelegadas and EntidadPadre
    ''' tables taken from GetEntidadesDelegadasSinPadreEntidad.
    ''' </summary>
    Private Function GetOrganismo(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal bIncluirEntidadesDelegadas As Boolean) As DataSet
        Dim dbCmd As IDbCommand

        Try


            dbCmd = Consultas.dbCmdSelectOrganismos(iIdEntidad)
            Dim dsEntidad As New DataSet
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsEntidad, "Organismo")
            'obtenemos tambien las entidades delegadas si asi se nos specifica
            If bIncluirEntidadesDelegadas Then
                Dim dsOrganismosDelegados As DataSet
                Dim oEntidad As New Entidad
                'pedimos que se excluya la entidad padre ya que sino haria un loop infinito
                dsOrganismosDelegados = GetEntidadesDelegadasSinPadreEntidad(iIdEntidad, True)
                ' Copy is required because a DataTable already owned by one DataSet can't be added
                ' to another. Tables.Add would throw for the original instance.
                dsEntidad.Tables.Add(dsOrganismosDelegados.Tables("EntidadesDelegadas").Copy)
                dsEntidad.Tables.Add(dsOrganismosDelegados.Tables("EntidadPadre").Copy)
                'como la funcion de deletadas->padre ya devuelve el padre no es necesario pedir el padre de las delegadas
                'sin embargo no se dara el caso de que no las tubiera (posible inconsistencia de datos)
            End If

            Return dsEntidad
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        Finally
            ' dbCmd is checked because an exception from dbCmdSelectOrganismos leaves it
            ' unassigned.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Returns the single value of the query converted to Integer. If the query yields DBNull,
    ''' CType throws, and the generic catch logs the error with the entity id.
    ''' </summary>
    Private Function WebCeEsArquitecto(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer) As Integer
        Try
            Dim dbCmd As IDbCommand

            dbCmd = Consultas.dbCmdSelectIdColegiadoDeEntidad(iIdEntidad)
            dbCmd.Transaction = dbtrans
            Return CType(Database.Item("DBCentral").GetScalarFromQuery(dbCmd), Integer)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex, iIdEntidad)
            Throw New LogSavedException
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Creates a copy of entity iIdEntidadOriginal and returns the new Id_Entidad. When
    ''' dbTransGlobal is set, every insert joins that transaction and commit or rollback is left to
    ''' the caller. When it is Nothing, the method opens, commits, rolls back and closes its own
    ''' transaction. bEsPromotor picks whether the encargantes row or the profesionales row is
    ''' copied. The propietario link is added only when
    ''' bIdEntidadOriginalEsEntidadActualParaElPropietario is True.
    ''' </summary>
    Public Function CopiarEntidad(ByVal dbTransGlobal As IDbTransaction, ByVal bEsPromotor As Boolean, ByVal iIdEntidadOriginal As Integer, ByVal iIdEntidadPropietario As Integer, ByVal bIdEntidadOriginalEsEntidadActualParaElPropietario As Boolean, ByVal sUsuario As String, ByVal sContexto As String, ByVal sLog As String) As Integer

        Dim iIdEntidad As Integer
        Dim iIdMail As Integer
        Dim iIdTelefono As Integer
        Dim iIdDomicilio As Integer
        Dim oEntidad As New Entidad


        Dim dbtrans As IDbTransaction
        Dim dbConn As IDbConnection

        Try
            '0. Entramos en transaccion
            If dbTransGlobal Is Nothing Then
                ' dbConn is set only in this branch, so the Finally block closes a connection only
                ' when this method opened it.
                dbtrans = Database.Item("DBCentral").OpenTransaction
                dbConn = dbtrans.Connection
            Else
                dbtrans = dbTransGlobal
            End If

            '1. Pedimos el siguiente IdEntidad disponible
            iIdEntidad = oEntidad.GetNextIdEntidad()

            '2. Copiamos el registro de Entidad
            Dim sCampos As String
            ' Each CopiaRegistro* call copies the listed columns from the original's row in one
            ' table. If the original has no row there, the SELECT finds nothing and that table
            ' gets no row. Copying both the personas and the organismos tables therefore adds only
            ' the kind of row the original has.
            sCampos = "Id_Tipo_Entidad, NIF"
            Me.CopiaRegistroTablaEntidad(dbtrans, iIdEntidad, iIdEntidadOriginal, "datos_entidades_entidades", sCampos, sUsuario)

            sCampos = "Nombre, Apellido1, Apellido2, Fecha_Nacimiento, Sexo, Esarquitecto, Esencargante, Esempleado"
            Me.CopiaRegistroTablaEntidad(dbtrans, iIdEntidad, iIdEntidadOriginal, "datos_entidades_personas", sCampos, sUsuario)

            sCampos = "Nombre, id_tipo_organismo"
            Me.CopiaRegistroTablaEntidad(dbtrans, iIdEntidad, iIdEntidadOriginal, "datos_entidades_organismos", sCampos, sUsuario)
            '2-b.obtenemos id mail para el caso de que haya que copiar el mail
            iIdMail = Database.Item("DBCentral").Sequences.GetNextSequence(Constantes.Secuencias.Mails)

            sCampos = "mail" 'ojo!! campo calculado
            ' The new mail id is drawn before the pair of inserts and passed to both, so the
            ' record row and the link row share it. The sequence value is used up even when the
            ' original has no mail and both inserts add nothing.
            Me.CopiaRegistroTablasEntidadMailDomicilioTelefono(dbtrans, iIdEntidad, iIdMail, iIdEntidadOriginal, "mail", "datos_entidades_mail", sCampos, sUsuario)
            sCampos = "id_tipo_mail, fecha_inicial, mandar_aviso"
            Me.CopiaRegistroTablasEntidadMailDomicilioTelefono(dbtrans, iIdEntidad, iIdMail, iIdEntidadOriginal, "mail", "datos_entidades_entidades_mail", sCampos, sUsuario)
            'idMail=iiddomicilio.. no hay bronca porque son de tablas distintas y no poddra ser una entidad mail y domicilio al tiempo
            iIdDomicilio = Database.Item("DBCentral").Sequences.GetNextSequence(Constantes.Secuencias.Domicilios)
            sCampos = "calle, numero, piso, id_municipio, id_localidad, codigo_postal,Alias"
            ' The domicilio pair is matched on id_objeto_con_domicilio rather than id_entidad, and
            ' the new entity id is written into that column of datos_objetos_domicilios.
            Me.CopiaRegistroTablasEntidadMailDomicilioTelefono(dbtrans, iIdEntidad, iIdDomicilio, iIdEntidadOriginal, "domicilio", "datos_domicilios", sCampos, sUsuario)
            sCampos = "id_tipo_domicilio, fecha_inicial, mandarfactura"
            Me.CopiaRegistroTablasEntidadMailDomicilioTelefono(dbtrans, iIdEntidad, iIdDomicilio, iIdEntidadOriginal, "domicilio", "datos_objetos_domicilios", sCampos, sUsuario)
            '2-c.obtenemos id telefono para el caso de que haya que copiar el telefono
            iIdTelefono = Database.Item("DBCentral").Sequences.GetNextSequence(Constantes.Secuencias.Telefonos)

            sCampos = "telefono" 'ojo!!, campo calculado
            ' Same pattern as mail: datos_entidades_telefonos receives the record under
            ' iIdTelefono, and datos_entidades_entidades_telefonos links it to iIdEntidad.
            Me.CopiaRegistroTablasEntidadMailDomicilioTelefono(dbtrans, iIdEntidad, iIdTelefono, iIdEntidadOriginal, "telefono", "datos_entidades_telefonos", sCampos, sUsuario)
            sCampos = "id_tipo_telefono, fecha_inicial, mandar_aviso"
            Me.CopiaRegistroTablasEntidadMailDomicilioTelefono(dbtrans, iIdEntidad, iIdTelefono, iIdEntidadOriginal, "telefono", "datos_entidades_entidades_telefonos", sCampos, sUsuario)

            ' Promoters get a copy of their encargantes row keyed by id_encargante. Everyone else
            ' gets a copy of the profesionales row keyed by id_profesional. In both cases the new
            ' entity id becomes the key.
            If bEsPromotor Then
                sCampos = "Id_Tipo"
                Me.CopiaRegistroTablaEncargante(dbtrans, iIdEntidad, iIdEntidadOriginal, "encargantes", sCampos, sUsuario)

            Else 'es profesional
                sCampos = "Id_Tipo_Profesional, id_colegiado" 'en el campo se pondra el idEntidadOriginal(si es profesional) y en el valor se pondra el iIdEntidad creada
                Me.CopiaRegistroTablaProfesionales(dbtrans, iIdEntidad, iIdEntidadOriginal, "profesionales", sCampos, sUsuario)
            End If
            '3.- insertamos entidadpropietario si es necesario
            If bIdEntidadOriginalEsEntidadActualParaElPropietario Then
                ' Runs on dbtrans, so the propietario link is committed or rolled back together
                ' with the copied rows.
                oEntidad.WebCeInsertEntidadesPropietario(dbtrans, iIdEntidad, iIdEntidadPropietario, iIdEntidadOriginal, sUsuario, sContexto, sLog)
            End If
            'CommitTransaction
            If dbTransGlobal Is Nothing Then
                ' Only a locally opened transaction is committed here. A shared one stays open for
                ' the caller's further work.
                dbtrans.Commit()
            End If

            Return iIdEntidad
        Catch ex As LogSavedException
            ' The rollback is skipped when the transaction's Connection is already Nothing, which
            ' in ADO.NET means it has already been committed or rolled back. A shared transaction
            ' is not rolled back here, so the caller decides its outcome.
            If dbTransGlobal Is Nothing AndAlso Not dbtrans Is Nothing AndAlso Not dbtrans.Connection Is Nothing Then
                dbtrans.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If dbTransGlobal Is Nothing AndAlso Not dbtrans Is Nothing AndAlso Not dbtrans.Connection Is Nothing Then
                dbtrans.Rollback()
            End If
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbTransGlobal Is Nothing AndAlso Not dbtrans Is Nothing Then
                ' Cleanup runs on success and failure alike, but only for the transaction and
                ' connection this method opened.
                Database.Item("DBCentral").CloseTransaction(dbtrans)
                Database.Item("DBCentral").CloseConnection(dbConn)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs one SQL text on DBCentral inside the given transaction and returns ExecuteQuery's
    ''' result. The copy subs ignore that value.
    ''' </summary>
    Private Function EjecutaConsultaCopiaEntidad(ByVal dbtrans As IDbTransaction, ByVal sConsulta As String) As Integer
        Try

            Dim dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand(sConsulta)
            dbCmd.Transaction = dbtrans

            Return Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds an INSERT ... SELECT that reads the original's row from sTabla and writes it back
    ''' under the new id. Example: with iIdEntidad 501, original 12, sTabla
    ''' datos_entidades_entidades, sCampos "Id_Tipo_Entidad,
    ''' NIF,Ultima_Modificacion_Fecha,Ultima_Modificacion_Usuario" and sCamposValues
    ''' "Id_Tipo_Entidad, NIF,getdate(),'u1'", the result is "insert into datos_entidades_entidades
    ''' (Id_Entidad , Id_Tipo_Entidad, NIF,...) Select 501,Id_Tipo_Entidad, NIF,getdate(),'u1' from
    ''' datos_entidades_entidades where id_entidad= 12".
    ''' </summary>
    Private Function GeneraConsultaCopiaEntidad(ByVal iIdEntidad As Integer, ByVal sTabla As String, ByVal sCampos As String, ByVal sCamposValues As String, ByVal iIdEntidadOriginal As Integer) As String 'idEntidad insertada
        Try
            Dim sql As String

            sql = "insert into " & sTabla & " (Id_Entidad , " & sCampos & ") Select " & iIdEntidad.ToString & "," & sCamposValues & " from " & sTabla & " where id_entidad= " & iIdEntidadOriginal.ToString


            Return sql
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GeneraConsultaCopiaEntidad but keyed by id_encargante. iIdencargante receives
    ''' the new entity id, so the new encargante row shares it.
    ''' </summary>
    Private Function GeneraConsultaCopiaEncargante(ByVal iIdencargante As Integer, ByVal sTabla As String, ByVal sCampos As String, ByVal sCamposValues As String, ByVal iIdEntidadOriginal As Integer) As String 'idEntidad insertada
        Try
            Dim sql As String
            sql = "insert into " & sTabla & " (Id_encargante ," & sCampos & " ) Select " & iIdencargante.ToString & "," & sCamposValues & " from " & sTabla & " where id_encargante=" & iIdEntidadOriginal.ToString

            Return sql
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Builds the same kind-and-table statements as
    ''' GeneraConsultaCopiaEntidadDeMailDomicilioTelefono, but without an order by. Which joined row
    ''' top 1 picks is therefore left to the database.
    ''' </summary>
    Private Function GeneraConsultaActualizaEntidadDeMailDomicilioTelefono(ByVal iIdEntidad As Integer, ByVal iIdMailDomTel As Integer, ByVal sCaseMailDomTel As String, ByVal sTabla As String, ByVal sCampos As String, ByVal sCamposValues As String, ByVal iIdEntidadOriginal As Integer) As String 'idEntidad insertada
        'la tabla se puede pasar en diferentes formatos pero lo que importa de ella es el que en las 3 tablas DATOS_Entidades_Mail, Datos_Entidades_Telefonos, Datos_Objetos_Domicilios tienen el mismo idMail y idTelefono y el mismo valor en Id_Entidad
        Try
            Dim sql As String

            sCaseMailDomTel = sCaseMailDomTel.ToLower
            sTabla = sTabla.ToLower
            Select Case sCaseMailDomTel
                Case "mail"
                    If sTabla = "datos_entidades_mail" Then
                        sql = "update " & sTabla & " (Id_Mail ," & sCampos & " ) Select top 1 " & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_entidades_entidades_mail On Datos_entidades_entidades_mail.id_mail=datos_entidades_mail.id_mail" & " where id_entidad=" & iIdEntidadOriginal.ToString
                    ElseIf sTabla = "datos_entidades_entidades_mail" Then
                        sql = "insert into " & sTabla & " (id_Entidad,Id_Mail ," & sCampos & " ) Select top 1 " & iIdEntidad & "," & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_entidades_mail On Datos_entidades_entidades_mail.id_mail=datos_entidades_mail.id_mail" & " where id_entidad=" & iIdEntidadOriginal.ToString
                    End If
                Case "domicilio"
                    If sTabla = "datos_domicilios" Then
                        sql = "insert into " & sTabla & " (Id_Domicilio ," & sCampos & " ) Select top 1 " & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_objetos_domicilios On Datos_objetos_domicilios.id_domicilio=datos_domicilios.id_domicilio" & " where id_objeto_con_domicilio=" & iIdEntidadOriginal.ToString
                    ElseIf sTabla = "datos_objetos_domicilios" Then
                        sql = "insert into " & sTabla & " (id_objeto_con_domicilio,Id_Domicilio ," & sCampos & " ) Select top 1 " & iIdEntidad & "," & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_domicilios On Datos_objetos_domicilios.id_domicilio=datos_domicilios.id_domicilio" & " where id_objeto_con_domicilio=" & iIdEntidadOriginal.ToString
                    End If
                Case "telefono"
                    If sTabla = "datos_entidades_telefonos" Then
                        sql = "insert into " & sTabla & " (Id_Telefono ," & sCampos & " ) Select top 1 " & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_entidades_entidades_telefonos On Datos_entidades_entidades_telefonos.id_telefono=datos_entidades_telefonos.id_telefono" & " where id_entidad=" & iIdEntidadOriginal.ToString
                    ElseIf sTabla = "datos_entidades_entidades_telefonos" Then
                        sql = "insert into " & sTabla & " (id_Entidad,Id_telefono ," & sCampos & " ) Select top 1 " & iIdEntidad & "," & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_entidades_telefonos On Datos_entidades_entidades_telefonos.id_telefono=datos_entidades_telefonos.id_telefono" & " where id_entidad=" & iIdEntidadOriginal.ToString
                    End If
            End Select

            Return sql
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same shape keyed by id_profesional. The caller passes the new entity id as iIdprofesional
    ''' and the original entity id as the key to read.
    ''' </summary>
    Private Function GeneraConsultaCopiaProfesional(ByVal iIdprofesional As Integer, ByVal sTabla As String, ByVal sCampos As String, ByVal sCamposValues As String, ByVal iIdEntidadOriginal As Integer) As String 'profesional insertado
        Try
            Dim sql As String
            'si no hay nadie creamos un profesional asociado con esta entidad(por si acaso).
            'si no lo metieron antes no se podria meter un responsable a la fase, etc..

            sql = "insert into " & sTabla & " (Id_profesional ," & sCampos & " ) Select " & iIdprofesional.ToString & "," & sCamposValues & " from " & sTabla & " where id_profesional=" & iIdEntidadOriginal.ToString

            Return sql
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Builds one of six INSERT ... SELECT statements, chosen by kind (mail, domicilio, telefono)
    ''' and by table. The record table gets the new record id, and the link table gets the new
    ''' entity id plus that record id. Both read the original through the join of its record and
    ''' link tables. A kind or table outside these pairs leaves sql as Nothing.
    ''' </summary>
    Private Function GeneraConsultaCopiaEntidadDeMailDomicilioTelefono(ByVal iIdEntidad As Integer, ByVal iIdMailDomTel As Integer, ByVal sCaseMailDomTel As String, ByVal sTabla As String, ByVal sCampos As String, ByVal sCamposValues As String, ByVal iIdEntidadOriginal As Integer) As String 'idEntidad insertada
        'la tabla se puede pasar en diferentes formatos pero lo que importa de ella es el que en las 3 tablas DATOS_Entidades_Mail, Datos_Entidades_Telefonos, Datos_Objetos_Domicilios tienen el mismo idMail y idTelefono y el mismo valor en Id_Entidad
        Try
            Dim sql As String

            ' Lowercasing both inputs lets kind and table names match whatever letter case the
            ' caller uses.
            sCaseMailDomTel = sCaseMailDomTel.ToLower
            sTabla = sTabla.ToLower

            ' Example: original entity 12 links mails 40 and 55, the new entity is 501 and the new
            ' mail id is 900. The datos_entidades_mail call inserts record 900 with the fields of
            ' mail 40. The datos_entidades_entidades_mail call inserts link (501, 900) with the
            ' fields of the link row for 40. Mail 55 is not copied.
            Select Case sCaseMailDomTel
                Case "mail"
                    If sTabla = "datos_entidades_mail" Then
                        ' Only one row is copied: the one with the lowest original id, so record
                        ' and link row come from the same original when there are several.
                        sql = "insert into " & sTabla & " (Id_Mail ," & sCampos & " ) Select top 1 " & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_entidades_entidades_mail On Datos_entidades_entidades_mail.id_mail=datos_entidades_mail.id_mail" & " where id_entidad=" & iIdEntidadOriginal.ToString & " order by datos_entidades_mail.id_mail"
                    ElseIf sTabla = "datos_entidades_entidades_mail" Then
                        sql = "insert into " & sTabla & " (id_Entidad,Id_Mail ," & sCampos & " ) Select top 1 " & iIdEntidad & "," & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_entidades_mail On Datos_entidades_entidades_mail.id_mail=datos_entidades_mail.id_mail" & " where id_entidad=" & iIdEntidadOriginal.ToString & " order by datos_entidades_mail.id_mail"
                    End If
                Case "domicilio"
                    If sTabla = "datos_domicilios" Then
                        sql = "insert into " & sTabla & " (Id_Domicilio ," & sCampos & " ) Select top 1 " & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_objetos_domicilios On Datos_objetos_domicilios.id_domicilio=datos_domicilios.id_domicilio" & " where id_objeto_con_domicilio=" & iIdEntidadOriginal.ToString & " order by datos_domicilios.id_domicilio"
                    ElseIf sTabla = "datos_objetos_domicilios" Then
                        sql = "insert into " & sTabla & " (id_objeto_con_domicilio,Id_Domicilio ," & sCampos & " ) Select top 1 " & iIdEntidad & "," & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_domicilios On Datos_objetos_domicilios.id_domicilio=datos_domicilios.id_domicilio" & " where id_objeto_con_domicilio=" & iIdEntidadOriginal.ToString & " order by datos_domicilios.id_domicilio"
                    End If
                Case "telefono"
                    If sTabla = "datos_entidades_telefonos" Then
                        sql = "insert into " & sTabla & " (Id_Telefono ," & sCampos & " ) Select top 1 " & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_entidades_entidades_telefonos On Datos_entidades_entidades_telefonos.id_telefono=datos_entidades_telefonos.id_telefono" & " where id_entidad=" & iIdEntidadOriginal.ToString & " order by datos_entidades_telefonos.id_telefono"
                    ElseIf sTabla = "datos_entidades_entidades_telefonos" Then
                        sql = "insert into " & sTabla & " (id_Entidad,Id_telefono ," & sCampos & " ) Select top 1 " & iIdEntidad & "," & iIdMailDomTel & ",  " & sCamposValues & " from " & sTabla & " inner join Datos_entidades_telefonos On Datos_entidades_entidades_telefonos.id_telefono=datos_entidades_telefonos.id_telefono" & " where id_entidad=" & iIdEntidadOriginal.ToString & " order by datos_entidades_telefonos.id_telefono"
                    End If
            End Select

            Return sql
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Appends the two audit columns to the copied list. Column names and value expressions both
    ''' start from sCampos, so each listed column is selected from the original row. Only
    ''' Ultima_Modificacion_Fecha and Ultima_Modificacion_Usuario get new values: getdate() and the
    ''' user name.
    ''' </summary>
    Private Sub CopiaRegistroTablaEntidad(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdEntidadOriginal As Integer, ByVal sTabla As String, ByVal sCampos As String, ByVal sUsuario As String)
        Try
            Dim sCampos_a_actualizar As String 'lista de etiquetas
            Dim sCamposValores_a_actualizar As String 'lista de etiquetas
            Dim sCampos_a_actualizar_auditoria As String = ",Ultima_Modificacion_Fecha,Ultima_Modificacion_Usuario"
            ' Doubling single quotes keeps the user name inside its SQL literal; a name such as
            ' d'a becomes 'd''a'.
            Dim sCamposValores_a_actualizar_auditoria As String = ",getdate(),'" & Replace(sUsuario, "'", "''") & "'"
            sCampos_a_actualizar = sCampos & sCampos_a_actualizar_auditoria
            sCamposValores_a_actualizar = sCampos & sCamposValores_a_actualizar_auditoria

            Me.EjecutaConsultaCopiaEntidad(dbtrans, Me.GeneraConsultaCopiaEntidad(iIdEntidad, sTabla, sCampos_a_actualizar, sCamposValores_a_actualizar, iIdEntidadOriginal))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same audit handling as CopiaRegistroTablaEntidad, but it feeds
    ''' GeneraConsultaCopiaEncargante, so the row is looked up by id_encargante.
    ''' </summary>
    Private Sub CopiaRegistroTablaEncargante(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdEntidadOriginal As Integer, ByVal sTabla As String, ByVal sCampos As String, ByVal sUsuario As String)
        Try

            Dim sCampos_a_actualizar As String 'lista de etiquetas
            Dim sCamposValores_a_actualizar As String 'lista de etiquetas
            Dim sCampos_a_actualizar_auditoria As String = ",Ultima_Modificacion_Fecha,Ultima_Modificacion_Usuario"
            Dim sCamposValores_a_actualizar_auditoria As String = ",getdate(),'" & Replace(sUsuario, "'", "''") & "'"
            sCampos_a_actualizar = sCampos & sCampos_a_actualizar_auditoria
            sCamposValores_a_actualizar = sCampos & sCamposValores_a_actualizar_auditoria
            '---------------------------------------
            Me.EjecutaConsultaCopiaEntidad(dbtrans, Me.GeneraConsultaCopiaEncargante(iIdEntidad, sTabla, sCampos_a_actualizar, sCamposValores_a_actualizar, iIdEntidadOriginal))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same audit handling, but it feeds GeneraConsultaCopiaProfesional, so the row is looked up by
    ''' id_profesional.
    ''' </summary>
    Private Sub CopiaRegistroTablaProfesionales(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdEntidadOriginal As Integer, ByVal sTabla As String, ByVal sCampos As String, ByVal sUsuario As String)
        Try
            Dim sCampos_a_actualizar As String 'lista de etiquetas
            Dim sCamposValores_a_actualizar As String 'lista de etiquetas
            Dim sCampos_a_actualizar_auditoria As String = ",Ultima_Modificacion_Fecha,Ultima_Modificacion_Usuario"
            Dim sCamposValores_a_actualizar_auditoria As String = ",getdate(),'" & Replace(sUsuario, "'", "''") & "'"
            sCampos_a_actualizar = sCampos & sCampos_a_actualizar_auditoria
            sCamposValores_a_actualizar = sCampos & sCamposValores_a_actualizar_auditoria
            '---------------------------------------
            Me.EjecutaConsultaCopiaEntidad(dbtrans, Me.GeneraConsultaCopiaProfesional(iIdEntidad, sTabla, sCampos_a_actualizar, sCamposValores_a_actualizar, iIdEntidadOriginal))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same audit handling, applied to both the record table and the link table. sCaseMailDomTel
    ''' and iIdMailDomTel are passed through so the generator picks the record or link statement and
    ''' writes the new record id.
    ''' </summary>
    Private Sub CopiaRegistroTablasEntidadMailDomicilioTelefono(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdMailDomTel As Integer, ByVal iIdEntidadOriginal As Integer, ByVal sCaseMailDomTel As String, ByVal sTabla As String, ByVal sCampos As String, ByVal sUsuario As String)
        Try

            Dim sCampos_a_actualizar As String 'lista de etiquetas
            Dim sCamposValores_a_actualizar As String 'lista de etiquetas
            Dim sCampos_a_actualizar_auditoria As String = ",Ultima_Modificacion_Fecha,Ultima_Modificacion_Usuario"
            Dim sCamposValores_a_actualizar_auditoria As String = ",getdate(),'" & Replace(sUsuario, "'", "''") & "'"
            sCampos_a_actualizar = sCampos & sCampos_a_actualizar_auditoria
            sCamposValores_a_actualizar = sCampos & sCamposValores_a_actualizar_auditoria
            '---------------------------------------
            Me.EjecutaConsultaCopiaEntidad(dbtrans, Me.GeneraConsultaCopiaEntidadDeMailDomicilioTelefono(iIdEntidad, iIdMailDomTel, sCaseMailDomTel, sTabla, sCampos_a_actualizar, sCamposValores_a_actualizar, iIdEntidadOriginal))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region


End Class
