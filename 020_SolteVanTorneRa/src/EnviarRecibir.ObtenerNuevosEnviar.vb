' Gathers the records that DBCentral marks as new to send into one shared DataSet, table by table,
' and writes DataTable rows back into DBCentral as upserts. Each Obtener method asks
' TorneRa.Consultas (or MejoraConsultas) for a command and fills a named table of the DataSet
' passed in. In the entidades, domicilios, telefonos and mails cases, a first query yields an id
' list that drives a second query for the detail rows. ActualizaTabla turns every row into an
' UPDATE keyed on the primary key, falls back to an INSERT when nothing was updated, and runs it
' all in the caller's transaction. Every method logs an unexpected exception once and rethrows it
' as LogSavedException, passing already logged ones through untouched.
Imports System.Data.SqlClient

Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Serialization

Imports System.Web.Services

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades

Partial Public Class EnviarRecibir
    Implements IDisposable


#Region "Actualizar DataSet en Cliente"

#Region "Actualizar Tabla Temporal"

    ''' <summary>
    ''' Upserts every row of dTable into the DBCentral table of the same name through dbTrans. Per
    ''' row it builds three fragments in step: the INSERT values list, the SET list of non-key
    ''' columns and the WHERE over the key columns. Example: with columns id (key) and nombre and a
    ''' row 5, Ana, it runs UPDATE T SET nombre = &lt;Ana literal&gt; WHERE id = &lt;5 literal&gt;.
    ''' Only if that touches 0 rows does it run INSERT INTO T (id, nombre) VALUES (&lt;5
    ''' literal&gt;, &lt;Ana literal&gt;). A Nothing table is a no-op.
    ''' </summary>
    Private Sub ActualizaTabla(ByVal dTable As DataTable, ByVal dbTrans As IDbTransaction)
        Dim dbCmd As IDbCommand
        Dim insert As Boolean = True
        Dim update As Boolean = True
        Dim columnPk As DataColumn
        Dim Dr As DataRow
        Dim nUpdate, i As Integer
        Dim sValues As String
        Dim queryInsert As String
        Dim sQueryUpdateSet As String
        Dim builderUpdate As System.Text.StringBuilder
        Dim builderSet As System.Text.StringBuilder
        Dim builderWhere As System.Text.StringBuilder

        Try
            If (dTable Is Nothing) Then Return

            ' The INSERT head depends only on the columns, so it is built once per table; each row
            ' then appends its values and the closing parenthesis.
            queryInsert = Me.sQueryInsertDataSet(dTable)

            sQueryUpdateSet = " UPDATE " + dTable.TableName + " SET "
            builderSet = New System.Text.StringBuilder
            builderUpdate = New System.Text.StringBuilder
            builderWhere = New System.Text.StringBuilder


            ' One command object is reused for every statement of every row; only its text and
            ' transaction change, and it is disposed once in Finally.
            dbCmd = Database("DBCentral").NewCommand

            For Each Dr In dTable.Rows

                ' Pumps the Windows Forms message queue once per row so messages keep being
                ' processed while a long table is written.
                System.Windows.Forms.Application.DoEvents()

                ' insert and update are reset per row; they mark the first item of the values list
                ' and of the SET list so no leading comma is written.
                insert = True
                update = True

                builderSet.Append(" ( ")
                ' Columns are read by index, in the same order sQueryInsertDataSet lists them, so
                ' each value lines up with its column name in the INSERT.
                For i = 0 To dTable.Columns.Count - 1
                    If insert Then
                        insert = False
                    Else
                        builderSet.Append(" , ")
                    End If

                    ' Each value is turned into a literal once and reused for both the INSERT
                    ' values and the SET clause.
                    sValues = ObtenerValorParaSQL(Dr(i))
                    builderSet.Append(sValues)

                    ' Key columns are left out of the SET list because they identify the row in
                    ' the WHERE clause instead.
                    If Array.IndexOf(dTable.PrimaryKey, dTable.Columns(i)) = -1 Then 'Actualizo valores a cambiar
                        If update Then
                            update = False
                        Else
                            builderUpdate.Append(" , ")
                        End If
                        builderUpdate.Append(dTable.Columns(i).ColumnName + " = ")
                        builderUpdate.Append(sValues)
                    End If
                Next
                ' insert is reused to mark the first key column, which gets WHERE; later ones get
                ' AND. With an empty PrimaryKey no WHERE is written, so the UPDATE carries no row
                ' filter.
                insert = True
                For Each columnPk In dTable.PrimaryKey
                    If insert Then
                        builderWhere.Append(" WHERE ")
                        insert = False
                    Else
                        builderWhere.Append(" AND ")
                    End If
                    builderWhere.Append(columnPk.ColumnName + " = " + ObtenerValorParaSQL(Dr(columnPk.ColumnName)))
                Next

                ' The fragments can be joined without extra separators because every literal from
                ' ObtenerValorParaSQL is padded with spaces.
                dbCmd.CommandText = sQueryUpdateSet + builderUpdate.ToString + builderWhere.ToString
                dbCmd.Transaction = dbTrans
                ' The value returned by ExecuteQuery is treated as the affected row count; 0 means
                ' no row with this key exists yet, the only case that falls through to the INSERT.
                nUpdate = Database("DBCentral").ExecuteQuery(dbCmd)
                If nUpdate = 0 Then
                    dbCmd.CommandText = queryInsert + builderSet.ToString + " ) "
                    dbCmd.Transaction = dbTrans
                    Database("DBCentral").ExecuteQuery(dbCmd)
                End If
                ' The builders are shared across rows, so clearing them here keeps one row's
                ' fragments out of the next row's statements.
                builderSet.Length = 0
                builderUpdate.Length = 0
                builderWhere.Length = 0
            Next

        Catch exLog As LogSavedException
            ' An exception already logged further down is rethrown as is, so it is not written to
            ' the log a second time.
            Throw exLog
        Catch ex As Exception
            ' Anything else is logged with the table name as context and replaced by
            ' LogSavedException, which every method here passes on without logging again.
            SaveErrorInLogFile(ex, New String() {dTable.TableName})
            Throw New LogSavedException
        Finally
            ' dbCmd stays Nothing when an exception occurs before it is created, hence the check
            ' before disposing.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

  
    ''' <summary>
    ''' Renders one DataRow value as a DBCentral SQL literal, chosen by the runtime type name.
    ''' Strings and dates use the matching QueryLiteral helper. A TimeSpan is written as the string
    ''' literal of its ToString form, for example 01:30:00 for an hour and a half. DBNull becomes
    ''' null, and every other type goes to FromNumber. A Nothing value fails on GetType and surfaces
    ''' as LogSavedException. DataTable rows hold DBNull instead, so ActualizaTabla does not reach
    ''' that path.
    ''' </summary>
    Private Function ObtenerValorParaSQL(ByVal oValue As Object) As String
        Dim sResult As String
        Try
            Select Case oValue.GetType.ToString
                Case "System.String"
                    sResult = " " + Database("DBCentral").QueryLiteral.FromString(CType(oValue, String)) + " "
                Case "System.DateTime"
                    sResult = " " + Database("DBCentral").QueryLiteral.FromDateTime(CType(oValue, DateTime)) + " "
                Case "System.TimeSpan"
                    sResult = " " + Database("DBCentral").QueryLiteral.FromString(CType(oValue, TimeSpan).ToString) + " "
                Case "System.DBNull"
                    sResult = " null "
                Case Else
                    sResult = " " + Database("DBCentral").QueryLiteral.FromNumber(oValue) + " "
            End Select
            Return sResult
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the fixed head of an INSERT for dTable, for example INSERT INTO T ( id , nombre )
    ''' VALUES, listing the columns in collection order. ActualizaTabla appends each row's values
    ''' and the closing parenthesis to it, so both must keep the same column order.
    ''' </summary>
    Private Function sQueryInsertDataSet(ByVal dTable As DataTable) As String
        Dim Col As DataColumn
        Dim isInsert As Boolean = True
        Dim sQueryCols As System.Text.StringBuilder
        Dim sQueryInsert As System.Text.StringBuilder

        Try

            sQueryInsert = New System.Text.StringBuilder
            sQueryCols = New System.Text.StringBuilder
            '******************************************************************************************************************************************
            'CONFIGURACIÓN DEL INSERT
            '******************************************************************************************************************************************
            sQueryInsert.Append(" INSERT INTO  " + dTable.TableName + " ")

            For Each Col In dTable.Columns

                If isInsert Then
                    sQueryCols.Append(" ( " + Col.ColumnName + " ")
                    isInsert = False
                Else
                    sQueryCols.Append(" , " + Col.ColumnName + " ")
                End If

            Next
            sQueryCols.Append(" ) ")

            sQueryInsert.Append(sQueryCols)
            sQueryInsert.Append(" VALUES ")


            Return sQueryInsert.ToString
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "Obtener Ids"

    ''' <summary>
    ''' Fills the Expedientes table of dSetIds with the expedientes the TorneRa.Consultas query
    ''' selects as new to send.
    ''' </summary>
    Private Sub ObtenerExpedientesNuevosEnviar(ByVal dSetIds As DataSet)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = TorneRa.Consultas.dbCmdSelectExpedientesNuevosEnviar
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "Expedientes")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the encargante entities to send into DATOS_ENTIDADES_Entidades and splits their ids by
    ''' entity type. It then loads persona details, organismo details and the Encargantes rows for
    ''' both lists. The table must be filled before the loop, which reads it as it stands after the
    ''' fill.
    ''' </summary>
    Private Sub ObtenerEncargantesNuevosEnviar(ByVal dSetIds As DataSet)
        Dim dbCmd As IDbCommand
        Dim i As Integer
        Dim nTipoEntidad As TiposEntidades
        Dim colIdsEntidadesPersonas, colIdsEntidadesOrganismos As ArrayList

        Try
            'Obtenemos los encargantes
            colIdsEntidadesPersonas = New ArrayList
            colIdsEntidadesOrganismos = New ArrayList
            dbCmd = TorneRa.Consultas.dbCmdSelectEncargantesNuevosEnviar

            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "DATOS_ENTIDADES_Entidades")

            For i = 0 To dSetIds.Tables("DATOS_ENTIDADES_Entidades").Rows.Count - 1
                nTipoEntidad = dSetIds.Tables("DATOS_ENTIDADES_Entidades").Rows(i).Item("id_tipo_entidad")
                ' Any id_tipo_entidad other than Personas, whatever its value, goes to the
                ' organismos list.
                If nTipoEntidad = TiposEntidades.Personas Then
                    colIdsEntidadesPersonas.Add(dSetIds.Tables("DATOS_ENTIDADES_Entidades").Rows(i).Item("id_entidad"))
                Else
                    colIdsEntidadesOrganismos.Add(dSetIds.Tables("DATOS_ENTIDADES_Entidades").Rows(i).Item("id_entidad"))
                End If
            Next

            ' The three detail loads run only after both id lists are complete, since the
            ' Encargantes query takes both of them.
            Me.ObtenerDatosEntidadesPersonas(dSetIds, colIdsEntidadesPersonas)
            Me.ObtenerDatosEntidadesOrganismos(dSetIds, colIdsEntidadesOrganismos)
            Me.ObtenerDatosEncargantes(dSetIds, colIdsEntidadesPersonas, colIdsEntidadesOrganismos)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Fills DATOS_ENTIDADES_Personas in dSetIds for the persona ids collected by
    ''' ObtenerEncargantesNuevosEnviar.
    ''' </summary>
    Private Sub ObtenerDatosEntidadesPersonas(ByVal dSetIds As DataSet, ByVal oArrayIds As ArrayList)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = TorneRa.Consultas.dbCmdSelectDatosEntidadesPersonas(oArrayIds)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "DATOS_ENTIDADES_Personas")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Fills DATOS_ENTIDADES_Organismos in dSetIds for the ids whose entity type was not Personas.
    ''' </summary>
    Private Sub ObtenerDatosEntidadesOrganismos(ByVal dSetIds As DataSet, ByVal oArrayIds As ArrayList)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = TorneRa.Consultas.dbCmdSelectDatosEntidadesOrganismos(oArrayIds)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "DATOS_ENTIDADES_Organismos")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills Encargantes in dSetIds from a query built over both the persona and the organismo id
    ''' lists.
    ''' </summary>
    Private Sub ObtenerDatosEncargantes(ByVal dSetIds As DataSet, ByVal oArrayIdsPersonas As ArrayList, ByVal oArrayIdsOrganismos As ArrayList)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = TorneRa.Consultas.dbCmdSelectDatosEncargantes(oArrayIdsPersonas, oArrayIdsOrganismos)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "Encargantes")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Collects the domicilio ids linked to new expedientes and to new encargantes, then loads the
    ''' details for all of them into dSetIds. The link rows go into throwaway DataSets and never
    ''' reach dSetIds; only their id_domicilio values are kept, in one list with the expediente ids
    ''' first. An id returned by both queries appears twice in the list.
    ''' </summary>
    Private Sub ObtenerDomiciliosNuevosEnviar(ByVal dSetIds As DataSet)
        Dim dbCmd As IDbCommand
        Try

            Dim dsDatosAuxiliares As DataSet
            Dim i As Integer
            Dim colIds As ArrayList

            dbCmd = TorneRa.Consultas.dbCmdSelectDomiciliosExpedienteNuevosEnviar()
            dsDatosAuxiliares = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosAuxiliares, "DATOS_Objetos_Domicilios")
            colIds = New ArrayList

            For i = 0 To dsDatosAuxiliares.Tables("DATOS_Objetos_Domicilios").Rows.Count - 1
                colIds.Add(dsDatosAuxiliares.Tables("DATOS_Objetos_Domicilios").Rows(i).Item("id_domicilio"))
            Next

            ' The first command is disposed here because the variable is about to be replaced and
            ' Finally only disposes the last one.
            dbCmd.Dispose()
            dbCmd = TorneRa.Consultas.dbCmdSelectDomiciliosEncarganteNuevosEnviar()
            ' A new DataSet keeps the second loop to the encargante rows only, so the expediente
            ' ids are not added again.
            dsDatosAuxiliares = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosAuxiliares, "DATOS_Objetos_Domicilios")

            For i = 0 To dsDatosAuxiliares.Tables("DATOS_Objetos_Domicilios").Rows.Count - 1
                colIds.Add(dsDatosAuxiliares.Tables("DATOS_Objetos_Domicilios").Rows(i).Item("id_domicilio"))
            Next

            Me.ObtenerDatosDomicilios(dSetIds, colIds)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads the domicilio rows for oArrayIds into a scratch DataSet and appends them to
    ''' DATOS_Domicilios in dSetIds, creating that table on first use. Repeated calls accumulate
    ''' rows in the same table.
    ''' </summary>
    Private Sub ObtenerDatosDomicilios(ByVal dSetIds As DataSet, ByVal oArrayIds As ArrayList)
        Dim dbCmd As IDbCommand
        Dim dsDatos As DataSet
        Dim dtDatos As DataTable

        Try

            dbCmd = TorneRa.Consultas.dbCmdSelectDatosDomicilios(oArrayIds)
            dsDatos = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatos, "DATOS_Domicilios")

            ' A DataTable can belong to only one DataSet, so the scratch table is not added
            ' directly. Clone copies its schema without rows, and the rows are appended once
            ' below.
            If dSetIds.Tables("DATOS_Domicilios") Is Nothing Then
                dtDatos = dsDatos.Tables("DATOS_Domicilios").Clone

                dSetIds.Tables.Add(dtDatos)
            End If

            Utilities.AppendRowsToDataTable(dSetIds.Tables("DATOS_Domicilios"), dsDatos.Tables("DATOS_DOMICILIOS"))
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the telefono link rows to send into DATOS_ENTIDADES_Entidades_Telefonos of dSetIds.
    ''' Their id_telefono values then load the telefono details into the separate table
    ''' DATOS_Entidades_Telefonos.
    ''' </summary>
    Private Sub ObtenerTelefonosNuevosEnviar(ByVal dSetIds As DataSet)
        Dim dbCmd As IDbCommand
        Try
            Dim i As Integer
            Dim colIds As ArrayList


            dbCmd = TorneRa.Consultas.dbCmdSelectTelefonosNuevosEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "DATOS_ENTIDADES_Entidades_Telefonos")

            colIds = New ArrayList

            For i = 0 To dSetIds.Tables("DATOS_ENTIDADES_Entidades_Telefonos").Rows.Count - 1
                colIds.Add(dSetIds.Tables("DATOS_ENTIDADES_Entidades_Telefonos").Rows(i).Item("id_telefono"))
            Next

            Me.ObtenerDatosTelefonos(dSetIds, colIds)


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same scratch-then-append scheme as ObtenerDatosDomicilios, targeting
    ''' DATOS_Entidades_Telefonos in dSetIds.
    ''' </summary>
    Private Sub ObtenerDatosTelefonos(ByVal dSetIds As DataSet, ByVal oArrayIds As ArrayList)
        Dim dbCmd As IDbCommand
        Dim dsDatos As DataSet
        Dim dtDatos As DataTable
        Try
            dbCmd = TorneRa.Consultas.dbCmdSelectDatosTelefonos(oArrayIds)
            dsDatos = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatos, "DATOS_Entidades_Telefonos")

            If dSetIds.Tables("DATOS_Entidades_Telefonos") Is Nothing Then
                dtDatos = dsDatos.Tables("DATOS_Entidades_Telefonos").Clone
                dSetIds.Tables.Add(dtDatos)
            End If

            Utilities.AppendRowsToDataTable(dSetIds.Tables("DATOS_Entidades_Telefonos"), dsDatos.Tables("DATOS_Entidades_Telefonos"))


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the telefonos path: link rows go into DATOS_ENTIDADES_Entidades_Mail, and their
    ''' id_mail values drive the detail load into DATOS_Entidades_Mail.
    ''' </summary>
    Private Sub ObtenerMailsNuevosEnviar(ByVal dSetIds As DataSet)
        Dim dbCmd As IDbCommand
        Try
            Dim i As Integer
            Dim colIds As ArrayList

            dbCmd = TorneRa.Consultas.dbCmdSelectMailsNuevosEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "DATOS_ENTIDADES_Entidades_Mail")

            colIds = New ArrayList

            For i = 0 To dSetIds.Tables("DATOS_ENTIDADES_Entidades_Mail").Rows.Count - 1
                colIds.Add(dSetIds.Tables("DATOS_ENTIDADES_Entidades_Mail").Rows(i).Item("id_mail"))
            Next

            Me.ObtenerDatosMails(dSetIds, colIds)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Appends the mail detail rows for oArrayIds to DATOS_Entidades_Mail in dSetIds. On first use
    ''' it creates the table from a schema-only Clone, for the same one-DataSet ownership reason as
    ''' the domicilios path.
    ''' </summary>
    Private Sub ObtenerDatosMails(ByVal dSetIds As DataSet, ByVal oArrayIds As ArrayList)
        Dim dbCmd As IDbCommand
        Dim dsDatos As DataSet
        Dim dtDatos As DataTable

        Try
            dbCmd = TorneRa.Consultas.dbCmdSelectDatosMails(oArrayIds)
            dsDatos = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatos, "DATOS_Entidades_Mail")

            If dSetIds.Tables("DATOS_Entidades_Mail") Is Nothing Then
                dtDatos = dsDatos.Tables("DATOS_Entidades_Mail").Clone
                dSetIds.Tables.Add(dtDatos)
            End If

            Utilities.AppendRowsToDataTable(dSetIds.Tables("DATOS_Entidades_Mail"), dsDatos.Tables("DATOS_Entidades_Mail"))

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Fills Documentos in dSetIds with the documents the query selects for sending.
    ''' </summary>
    Private Sub ObtenerDocumentosNuevosEnviar(ByVal dSetIds As DataSet)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = TorneRa.Consultas.dbCmdSelectDocumentosAEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "Documentos")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Fills Expedientes_Superficies in dSetIds with the expediente surface rows selected for
    ''' sending.
    ''' </summary>
    Private Sub ObtenerSuperficiesExpedientesNuevosAEnviar(ByVal dSetIds As DataSet)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = TorneRa.Consultas.dbCmdSelectSuperficiesExpedientesAEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "Expedientes_Superficies")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Fills Minutas in dSetIds with the minutas the query selects as new.
    ''' </summary>
    Private Sub ObtenerMinutasNuevasEnviar(ByVal dSetIds As DataSet)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = TorneRa.Consultas.dbCmdSelectMinutasNuevas()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "Minutas")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills Conceptos_Economicos in dSetIds with the rows the query selects as new.
    ''' </summary>
    Private Sub ObtenerConceptosEconomicosAsemasAEnviar(ByVal dSetIds As DataSet)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = TorneRa.Consultas.dbCmdSelectconceptosEconomicosNuevos()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "Conceptos_Economicos")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Fills Documentos_Superficies_Baremar in dSetIds with the rows selected for sending.
    ''' </summary>
    Private Sub ObtenerSuperficiesBaremarNuevosAEnviar(ByVal dSetIds As DataSet)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = TorneRa.Consultas.dbCmdSelectSuperficiesBaremarAEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetIds, "Documentos_Superficies_Baremar")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Fills Documentos_Superficies_Supervision_Tecnica in the given DataSet, using a command from
    ''' TorneRa.MejoraConsultas rather than Consultas.
    ''' </summary>
    Private Sub ObtenerSuperficiesSupervisionTecnicaNuevosAEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = TorneRa.MejoraConsultas.m_dbCmdSelectSuperficiesSupervisionTecnicaAEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Documentos_Superficies_Supervision_Tecnica")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Unlike the other loaders, this one passes the exception message itself to the log as
            ' extra context.
            SaveErrorInLogFile(ex, New String() {ex.Message})
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
            End If
        End Try

    End Sub
#End Region

#End Region

End Class
