' Schema and data upgrade steps for the DBCentral database, each a separate method on the partial
' Actualizaciones class. Each step builds SQL text, wraps it in a command from
' Database.Item("DBCentral") and runs it. Most steps add columns or create the Tp_ tables that
' record professional works, branches, versions, phases and actions over document structures, plus
' one table of address georeferences. Every DDL step catches and drops its errors, so a step whose
' table or column already exists ends quietly and the next one can still run. One step moves
' colegiado function records to new function codes inside a single transaction, and another fills
' a missing attribute with a default and reports failures through the remote log.
#Region "Imports"

#End Region


Imports System
Imports System.Text

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Entities
Imports Generic.Security
Imports Generic.Databases
Imports Generic.Resources

Imports Gui.Forms

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad

Imports SolteVan.TorneRa
Imports SolteVan.TorneRa.Seguridad





Partial Public Class Actualizaciones

#Region "Métodos de actualización de la versión"
    '********************************************************************************************************************************************************************
#Region "ACTUALIZACIONES"
    ''' <summary>
    ''' Replaces each pending colegiado function row with one row per code listed in
    ''' Equivalencia_Nuevas_Funciones for that function, then deletes the replaced rows, all inside
    ''' one transaction. Any exception is swallowed by the empty catches, so the caller never learns
    ''' whether the migration ran.
    ''' </summary>
    Public Sub MigrarFuncionesDeColegiadosArquitectosEnDocumentosPendientes()
        Dim dbcmd As IDbCommand = Nothing
        Dim dbcon As IDbConnection = Nothing
        Dim dbtran As IDbTransaction = Nothing
        Dim ds As New DataSet, ds2 As New DataSet
        Try
            Dim dbrPadre As DataRow, dbr As DataRow
            Dim sql As String
            Dim LaListadeFunciones As String = ""
            Dim FuncionesAInsertar() As String
            Dim iCont As Integer
            ' Guard query: the migration goes on only if at least one function type has a
            ' non-empty equivalence list. If the count is zero the method does nothing and opens
            ' no transaction.
            sql = "select count(Equivalencia_Nuevas_Funciones) from Tipos_Documentos_Funciones_Colegiados where Equivalencia_Nuevas_Funciones<>''"
            dbcmd = Database.Item("DBCentral").NewCommand(sql)
            Try
                If Database.Item("DBCentral").GetScalarFromQuery(dbcmd) > 0 Then
                    sql = " select distinct documentos_colegiados_funciones.*,id_tipo_colegiado   "
                    sql += " FROM     ((   Documentos_Colegiados_Funciones INNER JOIN "
                    sql += " ARQ_Colegiados ON Documentos_Colegiados_Funciones.Id_Colegiado = ARQ_Colegiados.Id_Colegiado) INNER JOIN "
                    sql += " Documentos ON Documentos_Colegiados_Funciones.Id_Expediente = Documentos.Id_Expediente ) "
                    ' Takes only rows of documents that are not yet stamped (fecha_visado null)
                    ' and not fully sent (enviocompleto = 0), and only function ids below 30. The
                    ' join to ARQ_Colegiados supplies id_tipo_colegiado, which chooses the branch
                    ' further down.
                    sql = sql + " WHERE fecha_visado Is null And enviocompleto = 0  and id_funcion < " & 30 & ""

                    dbcmd = Database.Item("DBCentral").NewCommand(sql)
                    dbcmd.Transaction = dbtran
                    Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, ds, "Funciones")

                    ' The transaction and its connection are opened only when there are rows to
                    ' migrate, so the Finally block has nothing to close on the empty path.
                    If ds.Tables("funciones").Rows.Count > 0 Then
                        '*****************************************************************************************************************
                        dbtran = Database.Item("DBCentral").OpenTransaction
                        dbcon = dbtran.Connection

                        Dim sqlInsertAuditoria As String
                        Dim sqlInsertValues As String
                        ' The audit column list and values are filled only when Audit reports
                        ' audit columns. Otherwise both strings keep their declared value and are
                        ' passed on unchanged to the insert builders.
                        If Audit.IsAuditColumnsPresent Then
                            sqlInsertAuditoria = Audit.GetSqlInsertIntoStringForAuditColumns()
                            sqlInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns("sa actualizacion19")
                        End If
                        For Each dbrPadre In ds.Tables("funciones").Rows
                            LaListadeFunciones = ""
                            ' Looks up the equivalence list for this row's function. The id is
                            ' concatenated straight into the SQL text rather than passed as a
                            ' parameter.
                            sql = " select equivalencia_nuevas_funciones from tipos_documentos_funciones_colegiados where id_funcion=" & dbrPadre("id_funcion") & ""


                            dbcmd = Database.Item("DBCentral").NewCommand(sql)
                            dbcmd.Transaction = dbtran
                            LaListadeFunciones = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
                            ' A row whose equivalence comes back empty gets no new rows here. It
                            ' is still removed by the delete loop below, because that loop runs
                            ' over every selected row.
                            If LaListadeFunciones <> "" Then

                                ' The list is comma separated and split without trimming. For
                                ' example, "31,32" yields {"31","32"}, and each entry becomes one
                                ' inserted function.
                                FuncionesAInsertar = LaListadeFunciones.Split(","c)
                                'creamos un nuevo registro por arquitecto que ha hecho la funcion
                                If dbrPadre("id_tipo_colegiado") = SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.ARQUITECTO Then

                                    For iCont = 0 To FuncionesAInsertar.Length - 1
                                        'Creamos las funciones
                                        dbcmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdInsertFuncionDeColegiado(dbrPadre("Id_Expediente"), dbrPadre("Id_Documento"), dbrPadre("Id_Colegiado"), FuncionesAInsertar(iCont), sqlInsertAuditoria, sqlInsertValues)

                                        dbcmd.Transaction = dbtran
                                        Database.Item("DBCentral").ExecuteQuery(dbcmd)
                                    Next

                                Else
                                    'Es Un Arquitecto Tecnico que trabaja en una sociedad profesional
                                    'Hay que buscar a todos los arquitectos tecnicos de la sociedad donde trabaja
                                    sql = "select * from documentos_colegiados_sociedades  where id_expediente=" & dbrPadre("Id_Expediente") & " And id_documento=" & dbrPadre("Id_Documento") & " And id_colegiado_sociedad=" & dbrPadre("Id_colegiado")


                                    dbcmd = Database.Item("DBCentral").NewCommand(sql)
                                    dbcmd.Transaction = dbtran
                                    ' A fresh DataSet for each parent row, so members found for
                                    ' one document do not carry over to the next.
                                    ds2 = New DataSet
                                    Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, ds2, "ColegiadosenSoc")

                                    ' Every member gets every function. For example, 3 members and
                                    ' the list "31,32" give 3 × 2 = 6 inserts, each recording both
                                    ' the sociedad id and the member id.
                                    For Each dbr In ds2.Tables("ColegiadosenSoc").Rows
                                        'Creamos las funciones
                                        For iCont = 0 To FuncionesAInsertar.Length - 1
                                            'Creamos las funciones
                                            dbcmd = SolteVan.ComponentesDeServidor.RegistroDocumental.Consultas.dbCmdInsertFuncionDeColegiadoEnSociedad(dbrPadre("Id_Expediente"), dbrPadre("Id_Documento"), dbrPadre("Id_Colegiado"), dbr("id_colegiado"), FuncionesAInsertar(iCont), sqlInsertAuditoria, sqlInsertValues)

                                            dbcmd.Transaction = dbtran
                                            Database.Item("DBCentral").ExecuteQuery(dbcmd)
                                        Next

                                    Next

                                End If
                            End If


                        Next
                        'borramos los Registros Viejos
                        For Each dbrPadre In ds.Tables("funciones").Rows
                            ' The old rows are deleted only after all inserts, within the same
                            ' transaction. Each delete matches the full key of the selected row:
                            ' expediente, document, function and colegiado.
                            sql = "delete from documentos_colegiados_funciones where id_expediente=" & dbrPadre("Id_Expediente") & " And id_documento=" & dbrPadre("Id_Documento") & " And id_funcion=" & dbrPadre("Id_funcion") & " And id_colegiado=" & dbrPadre("Id_colegiado")

                            dbcmd = Database.Item("DBCentral").NewCommand(sql)
                            dbcmd.Transaction = dbtran
                            Database.Item("DBCentral").ExecuteQuery(dbcmd)
                        Next

                        ' Commit is reached only when every lookup, insert and delete succeeded.
                        ' After an exception, control skips it and goes to the catch and then to
                        ' Finally.
                        dbtran.Commit()

                        '************************************************************************************************************
                    End If
                End If
            Catch

            End Try
        Catch ex As Exception

        Finally

            If Not dbcmd Is Nothing Then
                dbcmd.Dispose()
            End If
            ds = Nothing
            ds2 = Nothing
            ' The transaction exists only if rows were found. In that case both the transaction
            ' and its connection are handed back to Database for closing, whether or not the
            ' commit ran.
            If Not dbtran Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtran)
                Database.Item("DBCentral").CloseConnection(dbcon)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Clears the observaciones column of every colegiado. Errors are dropped.
    ''' </summary>
    Private Sub BorrarObservacionesColegiados()
        Dim dbcmd As IDbCommand

        Try

            Dim sql As String

            ' There is no WHERE clause, so all rows of arq_colegiados are set to null.
            sql = "update arq_colegiados set observaciones=null"
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)
        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Gives the attribute MostrarConfirmacionIncorporacionArchivos a default value when it has
    ''' none.
    ''' </summary>
    Private Sub ActualizarAtributoMostrarPantallaIncorporacionArchivos()
        Try
            ' Writes "1" only when the stored value is empty, so a value already set by the user
            ' is kept across repeated runs.
            If Utilidades.DameValorDeAtributo("MostrarConfirmacionIncorporacionArchivos") = "" Then
                Utilidades.ActualizaValorDeAtributo("MostrarConfirmacionIncorporacionArchivos", "1")
            End If
        Catch ex As LogSavedException
            ' A LogSavedException raised by the Utilidades calls was already logged, so it is only
            ' shown to the user as a version-update error.
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorActualizandoVersionTorneRa"))
        Catch ex As Exception
            ' Any other exception is written to the remote log and rethrown as LogSavedException.
            ' That rethrow leaves this method, because sibling Catch blocks do not catch
            ' exceptions thrown inside one another.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Adds the tracing columns to Estructura_documental: version origin flag, original structure
    ''' ids, order, phase, document group and a background-stamp flag.
    ''' </summary>
    Private Sub CreaColumnasTrazaEnEstructuraDocumental()
        Dim sql As String

        Dim dbcmd As IDbCommand

        Try
            ' Each ALTER has its own Try, so a column that already exists or fails does not stop
            ' the remaining ALTERs from running.
            Try
                sql = " ALTER TABLE Estructura_documental ADD  Importada_Version_Procedencia byte"

                dbcmd = Database.Item("DBCentral").NewCommand
                dbcmd.CommandText = sql
                Database.Item("DBCentral").ExecuteQuery(dbcmd)

            Catch ex As Exception

            End Try

            Try
                ' Id_Estructura_Original is declared Long, while
                ' Id_Estructura_Original_en_entrega_actual further down is declared int.
                sql = " ALTER TABLE Estructura_documental ADD  Id_Estructura_Original Long "

                dbcmd = Database.Item("DBCentral").NewCommand
                dbcmd.CommandText = sql
                Database.Item("DBCentral").ExecuteQuery(dbcmd)

            Catch ex As Exception

            End Try


            Try

                sql = " ALTER TABLE Estructura_documental ADD  orden int "

                dbcmd = Database.Item("DBCentral").NewCommand
                dbcmd.CommandText = sql
                Database.Item("DBCentral").ExecuteQuery(dbcmd)

            Catch ex As Exception

            End Try

            Try

                ' Id_Fase has the same Long type as the key of Tp_Fases.
                sql = " ALTER TABLE Estructura_documental ADD  Id_Fase Long "

                dbcmd = Database.Item("DBCentral").NewCommand
                dbcmd.CommandText = sql
                Database.Item("DBCentral").ExecuteQuery(dbcmd)

            Catch ex As Exception

            End Try

            Try

                sql = " ALTER TABLE Estructura_documental ADD  Id_Grupo_documental int "

                dbcmd = Database.Item("DBCentral").NewCommand
                dbcmd.CommandText = sql
                Database.Item("DBCentral").ExecuteQuery(dbcmd)

            Catch ex As Exception

            End Try


            Try

                sql = " ALTER TABLE Estructura_documental ADD  Id_Estructura_Original_en_entrega_actual int"

                dbcmd = Database.Item("DBCentral").NewCommand
                dbcmd.CommandText = sql
                Database.Item("DBCentral").ExecuteQuery(dbcmd)

            Catch ex As Exception

            End Try


            Try

                sql = " ALTER TABLE Estructura_documental ADD  Sello_Background byte"

                dbcmd = Database.Item("DBCentral").NewCommand
                dbcmd.CommandText = sql
                Database.Item("DBCentral").ExecuteQuery(dbcmd)

            Catch ex As Exception

            End Try


        Catch ex As Exception

        Finally

            ' Only the reference is cleared. The command object itself is not disposed here.
            dbcmd = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Adds two byte flags to TIPOS_Grupos_Documentales_Documentacion.
    ''' </summary>
    Private Sub InsertarColumnasEnTIPOS_Grupos_Documentales_Documentacion()
        Dim dbcmd As IDbCommand

        Try

            Dim sql As String


            ' Both ALTERs share one Try. If this first one fails, for example because the column
            ' already exists, the second is skipped.
            sql = "ALTER TABLE TIPOS_Grupos_Documentales_Documentacion ADD Permite_Anexar_Archivos byte "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

            sql = "ALTER TABLE TIPOS_Grupos_Documentales_Documentacion ADD Permite_Anexar_Fases_Temporales byte "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)



        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Adds a nullable memo column Firma_Instalacion to Arq_Autorizados. Errors are dropped.
    ''' </summary>
    Public Sub InsertarColumnaFirmaInstalacionEnArqAutorizados()
        Dim dbcmd As IDbCommand

        Try


            Dim sql As String

            sql = "ALTER TABLE Arq_Autorizados ADD Firma_Instalacion memo null"

            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Adds Id_Tipo_Rama to Documentos. Errors are dropped.
    ''' </summary>
    Private Sub InsertarColumnaIdTipoTrazaDocumento()
        Dim dbcmd As IDbCommand

        Try


            Dim sql As String

            ' This column is declared int, while Tp_Ramas stores its own Id_Tipo_Rama as byte.
            sql = "ALTER TABLE Documentos ADD Id_Tipo_Rama int null"

            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Adds a nullable tinyint column Envio_Forzado to archivos. Errors are dropped.
    ''' </summary>
    Private Sub InsertarColumnaEnvioForzadoArchivo()
        Dim dbcmd As IDbCommand

        Try


            Dim sql As String

            sql = "ALTER TABLE archivos ADD Envio_Forzado tinyint null"

            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Creates the link table between professional works and expedientes.
    ''' </summary>
    Private Sub CreaTablaTrazabilidad_Tp_Trabajos_Profesionales_Expedientes()
        Dim dbcmd As IDbCommand
        Try

            Dim sql As String


            ' The composite key allows one row per work–expediente pair. No foreign keys are
            ' declared, so the database does not check the ids against Tp_Trabajos_Profesionales.
            ' The Fecha_Inicial/Fecha_Final pair and the Ultima_Modificacion columns repeat in
            ' most Tp_ tables.
            sql = " Create table Tp_Trabajos_Profesionales_Expedientes (Id_Trabajo_Profesional Long NOT NULL  , Id_Expediente Long NOT NULL   , Fecha_Inicial datetime NOT NULL , Fecha_Final datetime   , Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_Trabajo_Profesional,Id_Expediente) )"
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Creates the professional works table, keyed by Id_Trabajo_Profesional.
    ''' </summary>
    Private Sub CreaTablaTrazabilidad_Tp_Trabajos_Profesionales()
        Dim dbcmd As IDbCommand
        Try

            Dim sql As String


            ' Codigo_Trabajo_Profesional may be null and has no unique constraint. Only the id is
            ' unique.
            sql = " Create table Tp_Trabajos_Profesionales(Id_Trabajo_Profesional Long NOT NULL , Codigo_Trabajo_Profesional VARCHAR(50)  , Fecha_Inicial datetime NOT NULL , Fecha_Final datetime   , Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_Trabajo_Profesional) )"
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Creates the branches table. Each branch carries the id of one professional work.
    ''' </summary>
    Private Sub CreaTablaTrazabilidad_Tp_Ramas()
        Dim dbcmd As IDbCommand
        Try

            Dim sql As String


            ' Numero_Rama and Id_Tipo_Rama are required. Uniqueness holds only on Id_Rama, so two
            ' branches of one work may share a number.
            sql = " Create table Tp_Ramas (Id_Rama Long NOT NULL  , Id_Trabajo_Profesional Long NOT NULL  , Numero_Rama VARCHAR(50) not null  , Id_Tipo_Rama byte not null  , Fecha_Inicial datetime NOT NULL , Fecha_Final datetime   , Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_Rama)) "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Creates the link between branches and documents.
    ''' </summary>
    Private Sub CreaTablaTrazabilidad_Tp_Ramas_Documentos()
        Dim dbcmd As IDbCommand
        Try

            Dim sql As String


            ' Fecha_Inicial is part of the key, so the same branch, expediente and document may
            ' appear several times with different start dates. Id_Documento is byte here, while
            ' Tp_Versiones stores document ids as long.
            sql = " Create table Tp_Ramas_Documentos( Id_Rama Long NOT NULL, Id_Expediente Long NOT NULL  , Id_Documento byte not null  ,Fecha_Inicial  datetime not null, Fecha_Final datetime, Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_Rama,Id_Expediente,Id_Documento,Fecha_Inicial)) "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Creates the versions table, one row per version within a branch.
    ''' </summary>
    Private Sub CreaTablaTrazabilidad_Tp_Versiones()
        Dim dbcmd As IDbCommand
        Try

            Dim sql As String


            ' Id_Version_Procedencia and the Genera_Version pair are plain nullable longs with no
            ' declared reference. Documentos gets its own Id_Version_Procedencia column in
            ' InsertarCamposTipoResetVersionProcedenciaEnDocumento.
            sql = " Create table Tp_Versiones( Id_Version Long NOT NULL  , Id_Rama Long not null  , Version varchar (50)   , Numero_Version varchar (50)   , Alias varchar (50)  , Id_Version_Procedencia long  , Fecha_Consolidacion datetime  , Sin_efecto byte   , Id_Expediente_Genera_Version long  , Id_Documento_Genera_Version long  , Codigo_Envio varchar (50)   , Fecha_Inicial datetime NOT NULL , Fecha_Final datetime   , Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_Version)) "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Creates the link between versions and document structures.
    ''' </summary>
    Private Sub CreaTablaTrazabilidad_Tp_Versiones_Estructura_Documental()
        Dim dbcmd As IDbCommand
        Try

            Dim sql As String


            ' One row per version–structure pair, enforced by the composite key.
            sql = " Create table Tp_Versiones_Estructura_Documental( Id_Version Long NOT NULL  , Id_Estructura Long NOT NULL  , Fecha_Inicial datetime NOT NULL , Fecha_Final datetime   , Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_Version,Id_Estructura)) "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Creates the table of actions applied to document structures.
    ''' </summary>
    Private Sub CreaTablaTrazabilidad_Tp_Acciones_Estructura_Documental()
        Dim dbcmd As IDbCommand
        Try

            Dim sql As String


            ' Unlike the other Tp_ tables, this one has no Fecha_Inicial column. Id_Version and
            ' Id_Estructura_Anterior may be null, while Id_Estructura and Id_Tipo_Accion are
            ' required.
            sql = " Create table Tp_Acciones_Estructura_Documental( Id_Accion Long NOT NULL  , Id_Version Long  null  , Id_Estructura Long not null  , Id_Estructura_Anterior Long  null  , Id_Tipo_Accion byte not null  , Fecha_Final datetime null  , Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_Accion)) "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Creates the phases table, keyed by Id_Fase.
    ''' </summary>
    Private Sub CreaTablaTrazabilidad_Tp_Fases()
        Dim dbcmd As IDbCommand
        Try

            Dim sql As String


            ' Id_Ordinal is declared varchar, so any ordering by it compares text, not numbers.
            sql = " Create table Tp_Fases( Id_Fase Long NOT NULL  , Descripcion varchar (50)   , Id_Ordinal varchar (50) , Fecha_Inicial datetime  NOT NULL , Fecha_Final datetime  , Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_Fase)) "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Creates the link between phases and parent structures.
    ''' </summary>
    Private Sub CreaTablaTrazabilidad_Tp_Fases_Estructura_Documental()
        Dim dbcmd As IDbCommand
        Try

            Dim sql As String


            ' The key on Id_Fase and Id_Estructura_Padre allows each parent structure to appear
            ' once per phase.
            sql = " Create table Tp_Fases_Estructura_Documental( Id_Fase Long NOT NULL , Id_Estructura_Padre Long NOT NULL, Fecha_Inicial datetime  NOT NULL , Fecha_Final datetime , Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_Fase,Id_Estructura_Padre)) "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Creates the georeference table, with at most one row per address.
    ''' </summary>
    Private Sub CreaTablaDatosDomiciliosGeoreferencias()
        Dim dbcmd As IDbCommand
        Try

            Dim sql As String


            ' Georeferencia is required, while Longitud and Latitud are optional doubles.
            sql = " Create table Datos_Domicilios_Georeferencias( Id_Domicilio Long NOT NULL , Georeferencia varchar(50) NOT NULL, Longitud double , Latitud double , Fecha_Final datetime , Ultima_Modificacion_Fecha datetime , Ultima_Modificacion_Usuario varchar (50)  , PRIMARY KEY (Id_Domicilio )) "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try


    End Sub


    ''' <summary>
    ''' Adds Id_Tipo_Reset and Id_Version_Procedencia to Documentos.
    ''' </summary>
    Private Sub InsertarCamposTipoResetVersionProcedenciaEnDocumento()
        Dim dbcmd As IDbCommand

        Try


            Dim sql As String

            ' Both ALTERs share one Try. If this one fails, Id_Version_Procedencia is not added on
            ' this run.
            sql = "ALTER TABLE Documentos ADD Id_Tipo_Reset byte "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

            sql = "ALTER TABLE Documentos ADD Id_Version_Procedencia Long "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Adds to Documentos_tipos_modificaciones the expediente and document ids of the modified
    ''' item.
    ''' </summary>
    Private Sub InsertarColumnasTiposModificaciones()
        Dim dbcmd As IDbCommand

        Try


            Dim sql As String

            ' Shares one Try with the next ALTER, so a failure here skips Id_Documento_Modificado.
            sql = "ALTER TABLE Documentos_tipos_modificaciones ADD Id_Expediente_Modificado Long "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

            sql = "ALTER TABLE Documentos_tipos_modificaciones ADD Id_Documento_Modificado Long "
            dbcmd = Database.Item("DBCentral").NewCommand
            dbcmd.CommandText = sql
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

        Catch ex As Exception

        Finally
            dbcmd = Nothing
        End Try

    End Sub

#End Region

#End Region
End Class
