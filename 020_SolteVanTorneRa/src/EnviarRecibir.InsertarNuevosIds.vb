' Moves records that still carry temporary negative ids in the central database ("DBCentral") over
' to their new ids. The Obtener* methods each run one prepared query and put the result as a named
' table into the DataSet the caller passes in, so that one DataSet gathers every id table needed
' for sending. The other methods take a mapping table of old and new ids and either copy the rows
' that use the old ids under the new ones, update the id columns in place, or delete the rows that
' still hold negative ids. Every insert, update and delete is bound to the caller's
' IDbTransaction. Copying with InsertarNuevosIds must come before BorrarIdsAntiguos, because both
' act on the same negative ids and the delete would leave nothing to copy.
Imports System.Text
Imports SolteVan.TorneRa.Constantes
Imports SolteVan.TorneRa.ServidorSincronizacion
Imports SolteVan.TorneRa.ServidorDocumental
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.UtilityForms
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

Partial Public Class EnviarRecibir
    Implements IDisposable

#Region "Funciones Privadas"

#Region "Enviar"

    ''' <summary>
    ''' Fills the structures query straight into dSetIds under the table name
    ''' "IdsEstructuraDocumental", with no temporary DataSet in between.
    ''' </summary>
    Private Sub ObtenerEstructurasDocumentalesNuevas(ByVal dSetIds As DataSet)

        Dim dbCmdEstructurasDocumentales As IDbCommand
        Dim numColumnasAEnviar As Integer
        Dim listCodObjAEnviar As ArrayList

        Try
            'obtencion de las estructuras documentales a enviar
            dbCmdEstructurasDocumentales = Consultas.dbCmdSelectEstructurasDocumentalesAEnviar()
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEstructurasDocumentales, dSetIds, "IdsEstructuraDocumental")

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The command is still Nothing if building the query threw, so it is disposed only
            ' when it was created.
            If dbCmdEstructurasDocumentales IsNot Nothing Then
                dbCmdEstructurasDocumentales.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same as the structures query, but the command comes from MejoraConsultas and fills the table
    ''' "IdsEstructuraDocumentalObservaciones" in dSetIds.
    ''' </summary>
    Private Sub ObtenerEstructurasDocumentalesObservacionesNuevas(ByVal dSetIds As DataSet)

        Dim dbCmdEstructurasDocumentalesObs As IDbCommand
        Dim numColumnasAEnviar As Integer
        Dim listCodObjAEnviar As ArrayList

        Try
            'obtencion de las estructuras documentales a enviar
            dbCmdEstructurasDocumentalesObs = MejoraConsultas.m_dbCmdSelectEstructurasDocumentalObservacionesAEnviar()
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEstructurasDocumentalesObs, dSetIds, "IdsEstructuraDocumentalObservaciones")

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmdEstructurasDocumentalesObs IsNot Nothing Then
                dbCmdEstructurasDocumentalesObs.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Loads the workflow ids into a throwaway DataSet and then adds a copy of the table to dSetIds
    ''' under the name "IdsWorkflow".
    ''' </summary>
    Private Sub ObtenerIdsDeWorkflow(ByVal dSetIds As DataSet)

        Dim dbCmdIds As IDbCommand
        Dim dSetTemporal As DataSet

        Try

            dSetTemporal = New DataSet
            dbCmdIds = Consultas.dbCmdSelectIdsWorkflowEnviar()
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdIds, dSetTemporal, "IdsWorkflow")
            ' A DataTable can belong to only one DataSet, so the copy is added rather than the
            ' table itself. Tables.Add throws if dSetIds already holds a table with this name, so
            ' this should run once per dSetIds.
            dSetIds.Tables.Add(dSetTemporal.Tables("IdsWorkflow").Copy)

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmdIds IsNot Nothing Then
                dbCmdIds.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the workflow ids, which leaves the table "IdsAvisos" in dSetIds.
    ''' </summary>
    Private Sub ObtenerIdsDeAvisos(ByVal dSetIds As DataSet)

        Dim dbCmdIds As IDbCommand
        Dim dSetTemporal As DataSet

        Try

            dSetTemporal = New DataSet
            dbCmdIds = Consultas.dbCmdSelectIdsAvisosEnviar()
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdIds, dSetTemporal, "IdsAvisos")
            dSetIds.Tables.Add(dSetTemporal.Tables("IdsAvisos").Copy)

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmdIds IsNot Nothing Then
                dbCmdIds.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern, which leaves the table "IdsElementosFirmados" in dSetIds.
    ''' </summary>
    Private Sub ObtenerIdsDeElementosFirmados(ByVal dSetIds As DataSet)

        Dim dbCmdIds As IDbCommand
        Dim dSetTemporal As DataSet

        Try

            dSetTemporal = New DataSet
            dbCmdIds = Consultas.dbCmdSelectIdsElementosFirmados()
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdIds, dSetTemporal, "IdsElementosFirmados")
            dSetIds.Tables.Add(dSetTemporal.Tables("IdsElementosFirmados").Copy)

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmdIds IsNot Nothing Then
                dbCmdIds.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern, which leaves the table "InstanciasFirmas" in dSetIds.
    ''' </summary>
    Private Sub ObtenerInstanciasFirmas(ByVal dSetIds As DataSet)

        Dim dbCmdIds As IDbCommand
        Dim dSetTemporal As DataSet

        Try

            dSetTemporal = New DataSet
            dbCmdIds = Consultas.dbCmdSelectinstanciasfirmas()
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdIds, dSetTemporal, "InstanciasFirmas")
            dSetIds.Tables.Add(dSetTemporal.Tables("InstanciasFirmas").Copy)

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmdIds IsNot Nothing Then
                dbCmdIds.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Copies every row of sNombreTabla that uses a temporary id in sNombreCampoActualizar and
    ''' inserts it again with the new id. dTableIds is the mapping: column 0 holds the old id (it
    ''' must be named Id_Antiguo for the lookup below) and column 1 holds the new id. The original
    ''' rows are not removed here.
    ''' </summary>
    Private Sub InsertarNuevosIds(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable)

        Dim dbCmdUpdate As IDbCommand
        Dim dSetTablaIdsNuevos As DataSet
        Dim dArrayRows() As DataRow
        Dim numRows As Integer, numCols As Integer, numIdsAntiguos As Integer
        Dim valor As Object
        Dim sbQuery As StringBuilder

        Try

            sbQuery = New StringBuilder

            For numIdsAntiguos = 0 To dTableIds.Rows.Count - 1

                ' Only negative ids are temporary. Rows with an id of zero or more are already
                ' final and are skipped.
                If dTableIds.Rows(numIdsAntiguos)(0) < 0 Then

                    dSetTablaIdsNuevos = New DataSet
                    ' The old id is written into the SQL as text, for example "SELECT * FROM t
                    ' WHERE c=-3". This read has no transaction assigned, unlike the inserts
                    ' below.
                    dbCmdUpdate = Database.Item("DBCentral").NewCommand("SELECT * FROM " & sNombreTabla & " WHERE " & sNombreCampoActualizar & "=" & dTableIds.Rows(numIdsAntiguos)(0))
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdUpdate, dSetTablaIdsNuevos, sNombreTabla)
                    dbCmdUpdate.Dispose()

                    For numRows = 0 To dSetTablaIdsNuevos.Tables(sNombreTabla).Rows.Count - 1

                        ' Lets the Windows Forms message loop run, so the UI stays responsive
                        ' while many rows are copied.
                        Application.DoEvents()

                        ' One StringBuilder is reused for every row, so it is cleared before each
                        ' INSERT is built.
                        sbQuery.Length = 0
                        sbQuery.Append("INSERT INTO ")
                        sbQuery.Append(sNombreTabla)
                        sbQuery.Append(" (")
                        ' The column list is taken from the fetched table, so the INSERT names
                        ' every column in the same order as the values built in the next loop.
                        For numCols = 0 To dSetTablaIdsNuevos.Tables(sNombreTabla).Columns.Count - 1

                            If numCols > 0 Then sbQuery.Append(" , ")
                            sbQuery.Append(dSetTablaIdsNuevos.Tables(sNombreTabla).Columns(numCols).ColumnName)

                        Next
                        sbQuery.Append(") ")

                        sbQuery.Append(" VALUES ")
                        sbQuery.Append("( ")

                        For numCols = 0 To dSetTablaIdsNuevos.Tables(sNombreTabla).Columns.Count - 1

                            If numCols > 0 Then sbQuery.Append(" , ")
                            ' Column names are compared in lower case, so the key column is found
                            ' whatever its casing.
                            If dSetTablaIdsNuevos.Tables(sNombreTabla).Columns(numCols).ColumnName.ToLower = sNombreCampoActualizar.ToLower Then

                                ' Finds the new id for this row's old id. For example, if the
                                ' value is -3 and the mapping row is (-3, 1045), then 1045 is
                                ' written. dArrayRows(0) assumes at least one match; if there is
                                ' none, the indexing throws and the catch below logs it.
                                dArrayRows = dTableIds.Select("Id_Antiguo = " & dSetTablaIdsNuevos.Tables(sNombreTabla).Rows(numRows)(numCols))
                                sbQuery.Append(dArrayRows(0)(1))

                            Else
                                valor = dSetTablaIdsNuevos.Tables(sNombreTabla).Rows(numRows)(numCols)
                                ' Other values are written as SQL literals chosen by the column's
                                ' type: DBNull becomes null, DateTime and String go through
                                ' QueryLiteral, and every other type is treated as a number.
                                If valor Is DBNull.Value Then
                                    sbQuery.Append("null")
                                ElseIf dSetTablaIdsNuevos.Tables(sNombreTabla).Columns(numCols).DataType.FullName = GetType(DateTime).FullName Then
                                    sbQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CType(valor, DateTime)))
                                ElseIf dSetTablaIdsNuevos.Tables(sNombreTabla).Columns(numCols).DataType.FullName = GetType(String).FullName Then
                                    sbQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(CType(valor, String)))
                                Else
                                    sbQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(valor))
                                End If

                            End If

                        Next numCols

                        sbQuery.Append(" )")
                        dbCmdUpdate = Database.Item("DBCentral").NewCommand(sbQuery.ToString())
                        ' Each insert runs inside the caller's transaction, so rolling it back
                        ' undoes all the copies.
                        dbCmdUpdate.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
                        dbCmdUpdate.Dispose()
                        dbCmdUpdate = Nothing

                    Next numRows

                    ' Each temporary id gets its own DataSet, which is disposed here. If an error
                    ' happens in the middle of the loop, the Finally block disposes the one still
                    ' in use.
                    dSetTablaIdsNuevos.Dispose()

                End If

            Next numIdsAntiguos

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sNombreTabla)
            Throw New LogSavedException
        Finally
            If dbCmdUpdate IsNot Nothing Then
                dbCmdUpdate.Dispose()
            End If
            If dSetTablaIdsNuevos IsNot Nothing Then
                dSetTablaIdsNuevos.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Works like the first overload, but also changes other id columns in the copied row.
    ''' oArrayCampos lists field names, and oArrayTables holds the old-to-new mapping table for each
    ''' field at the same index, so the two lists must stay the same length and in the same order.
    ''' Unlike the first overload, this one does not call DoEvents.
    ''' </summary>
    Private Sub InsertarNuevosIds(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable, ByVal oArrayCampos As ArrayList, ByVal oArrayTables As ArrayList)

        Dim dbCmdUpdate As IDbCommand
        Dim dSetTablaIdsNuevos As DataSet
        Dim dArrayRows() As DataRow
        Dim numCampos As Integer, numCols As Integer, numRows As Integer, numIdsAntiguos As Integer
        Dim valor As Object
        Dim sbQuery As StringBuilder
        Dim bCampoEncontrado As Boolean

        Try

            sbQuery = New StringBuilder

            For numIdsAntiguos = 0 To dTableIds.Rows.Count - 1

                If dTableIds.Rows(numIdsAntiguos)(0) < 0 Then

                    dSetTablaIdsNuevos = New DataSet
                    dbCmdUpdate = Database.Item("DBCentral").NewCommand("SELECT * FROM " & sNombreTabla & " WHERE " & sNombreCampoActualizar & "=" & dTableIds.Rows(numIdsAntiguos)(0))
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdUpdate, dSetTablaIdsNuevos, sNombreTabla)
                    dbCmdUpdate.Dispose()

                    For numRows = 0 To dSetTablaIdsNuevos.Tables(sNombreTabla).Rows.Count - 1

                        sbQuery.Length = 0
                        sbQuery.Append("INSERT INTO ")
                        sbQuery.Append(sNombreTabla)
                        sbQuery.Append(" (")
                        For numCols = 0 To dSetTablaIdsNuevos.Tables(sNombreTabla).Columns.Count - 1

                            If numCols > 0 Then sbQuery.Append(" , ")
                            sbQuery.Append(dSetTablaIdsNuevos.Tables(sNombreTabla).Columns(numCols).ColumnName)

                        Next
                        sbQuery.Append(") ")

                        sbQuery.Append(" VALUES ")
                        sbQuery.Append("( ")

                        For numCols = 0 To dSetTablaIdsNuevos.Tables(sNombreTabla).Columns.Count - 1

                            If numCols > 0 Then sbQuery.Append(" , ")
                            If dSetTablaIdsNuevos.Tables(sNombreTabla).Columns(numCols).ColumnName.ToLower = sNombreCampoActualizar.ToLower Then

                                dArrayRows = dTableIds.Select("Id_Antiguo = " & dSetTablaIdsNuevos.Tables(sNombreTabla).Rows(numRows)(numCols))
                                sbQuery.Append(dArrayRows(0)(1))

                            Else

                                bCampoEncontrado = False

                                ' Looks the current column up in oArrayCampos without regard to
                                ' case. A column that is not listed falls through to the
                                ' type-based formatting below.
                                For numCampos = 0 To oArrayCampos.Count - 1
                                    If dSetTablaIdsNuevos.Tables(sNombreTabla).Columns(numCols).ColumnName.ToLower = CStr(oArrayCampos(numCampos)).ToLower Then
                                        ' A null in a listed field stays null and skips the
                                        ' mapping lookup.
                                        If dSetTablaIdsNuevos.Tables(sNombreTabla).Rows(numRows)(numCols) Is DBNull.Value Then
                                            sbQuery.Append("null")
                                            bCampoEncontrado = True
                                            Exit For
                                        End If
                                        ' Looks up the old value in the mapping table at the same
                                        ' index. For example, if id_documento maps -7 to 880, a
                                        ' row holding -7 is written with 880.
                                        dArrayRows = CType(oArrayTables(numCampos), DataTable).Select("Id_Antiguo = " & dSetTablaIdsNuevos.Tables(sNombreTabla).Rows(numRows)(numCols))
                                        If dArrayRows.Length > 0 Then
                                            sbQuery.Append(dArrayRows(0)(1))
                                        ElseIf CStr(oArrayCampos(numCampos)).ToLower = "id_objeto_unico_avisable".ToLower Then
                                            sbQuery.Append(Database.Item("DBCentral").Sequences.GetNextSequence(25))
                                        ElseIf CStr(oArrayCampos(numCampos)).ToLower = "id_objeto_unico_workflow".ToLower Then
                                            sbQuery.Append(Database.Item("DBCentral").Sequences.GetNextSequence(15))
                                        Else
                                            ' The original value is written as its plain string
                                            ' form, not through QueryLiteral.
                                            sbQuery.Append(dSetTablaIdsNuevos.Tables(sNombreTabla).Rows(numRows)(numCols))
                                        End If
                                        bCampoEncontrado = True
                                        Exit For
                                    End If
                                Next

                                ' Unlisted columns are formatted by type, exactly as in the first
                                ' overload.
                                If bCampoEncontrado = False Then
                                    valor = dSetTablaIdsNuevos.Tables(sNombreTabla).Rows(numRows)(numCols)
                                    If valor Is DBNull.Value Then
                                        sbQuery.Append("null")
                                    ElseIf dSetTablaIdsNuevos.Tables(sNombreTabla).Columns(numCols).DataType.FullName = GetType(DateTime).FullName Then
                                        sbQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CType(valor, DateTime)))
                                    ElseIf dSetTablaIdsNuevos.Tables(sNombreTabla).Columns(numCols).DataType.FullName = GetType(String).FullName Then
                                        sbQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(CType(valor, String)))
                                    Else
                                        sbQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(valor))
                                    End If
                                End If

                            End If

                        Next numCols

                        sbQuery.Append(" )")
                        dbCmdUpdate = Database.Item("DBCentral").NewCommand(sbQuery.ToString())
                        dbCmdUpdate.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
                        dbCmdUpdate.Dispose()
                        dbCmdUpdate = Nothing

                    Next numRows

                    dSetTablaIdsNuevos.Dispose()

                End If

            Next numIdsAntiguos

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sNombreTabla)
            Throw New LogSavedException
        Finally
            If dbCmdUpdate IsNot Nothing Then
                dbCmdUpdate.Dispose()
            End If
            If dSetTablaIdsNuevos IsNot Nothing Then
                dSetTablaIdsNuevos.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Replaces old ids with new ids in place: one UPDATE per mapping row, reading the columns
    ''' "id_antiguo" and "id_nuevo". Only rows whose id_expediente is greater than zero are changed;
    ''' rows with zero, negative or null id_expediente keep the old id.
    ''' </summary>
    Private Sub ActualizarIdsEnTablaWorkflowAvisos(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable)

        Dim dbCmdUpdate As IDbCommand

        Try

            Dim numRows As Integer
            Dim dRow As DataRow
            Dim sbQuery As StringBuilder

            Try

                sbQuery = New StringBuilder

                ' Every mapping row is applied, not only negative ones, and in row order. A new id
                ' that equals the old id of a later row would therefore be rewritten again by that
                ' later row.
                For numRows = 0 To dTableIds.Rows.Count - 1

                    dRow = dTableIds.Rows(numRows)
                    sbQuery.Length = 0
                    sbQuery.Append("UPDATE ")
                    sbQuery.Append(sNombreTabla)
                    sbQuery.Append(" SET ")
                    sbQuery.Append(sNombreCampoActualizar)
                    sbQuery.Append(" = ")
                    sbQuery.Append(dRow("id_nuevo"))
                    sbQuery.Append(" WHERE ")
                    sbQuery.Append(sNombreCampoActualizar)
                    sbQuery.Append(" = ")
                    sbQuery.Append(dRow("id_antiguo"))
                    ' For example, mapping -4 to 310 gives "UPDATE t SET c = 310 WHERE c = -4 AND
                    ' id_expediente > 0". The table must have an id_expediente column.
                    sbQuery.Append(" AND id_expediente > 0 ")

                    dbCmdUpdate = Database.Item("DBCentral").NewCommand(sbQuery.ToString())
                    dbCmdUpdate.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
                    dbCmdUpdate.Dispose()
                    dbCmdUpdate = Nothing

                Next

            Catch ex1 As LogSavedException
                Throw ex1
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex, sNombreTabla)
                Throw New LogSavedException
            End Try


        Finally
            ' The inner Try logs any error, and this outer Finally disposes whatever command was
            ' still open when it happened.
            If dbCmdUpdate IsNot Nothing Then
                dbCmdUpdate.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same in-place replacement as ActualizarIdsEnTablaWorkflowAvisos, but without the
    ''' id_expediente filter, so every row holding the old id is changed. It also calls DoEvents on
    ''' each row.
    ''' </summary>
    Private Sub ActualizarIdsEnTabla(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable)

        Dim dbCmdUpdate As IDbCommand

        Try

            Dim numRows As Integer
            Dim dRow As DataRow
            Dim sbQuery As StringBuilder

            Try

                sbQuery = New StringBuilder

                For numRows = 0 To dTableIds.Rows.Count - 1

                    Application.DoEvents()

                    dRow = dTableIds.Rows(numRows)
                    sbQuery.Length = 0
                    sbQuery.Append("UPDATE ")
                    sbQuery.Append(sNombreTabla)
                    sbQuery.Append(" SET ")
                    sbQuery.Append(sNombreCampoActualizar)
                    sbQuery.Append(" = ")
                    sbQuery.Append(dRow("id_nuevo"))
                    sbQuery.Append(" WHERE ")
                    sbQuery.Append(sNombreCampoActualizar)
                    sbQuery.Append(" = ")
                    sbQuery.Append(dRow("id_antiguo"))

                    dbCmdUpdate = Database.Item("DBCentral").NewCommand(sbQuery.ToString())
                    dbCmdUpdate.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
                    dbCmdUpdate.Dispose()
                    dbCmdUpdate = Nothing

                Next

            Catch ex1 As LogSavedException
                Throw ex1
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex, sNombreTabla)
                Throw New LogSavedException
            End Try


        Finally
            If (dbCmdUpdate IsNot Nothing) Then
                dbCmdUpdate.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Filters rows on one column and writes into another. The row is matched on
    ''' sNombreCampoSeleccion = id_antiguo, and sNombreCampoActualizar is set to id_nuevo.
    ''' </summary>
    Private Sub ActualizarIdsEnTabla(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoSeleccion As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable)

        Dim dbCmdUpdate As IDbCommand

        Try

            Dim numRows As Integer
            Dim dRow As DataRow

            Dim sbQuery As StringBuilder

            Try

                sbQuery = New StringBuilder

                For numRows = 0 To dTableIds.Rows.Count - 1

                    dRow = dTableIds.Rows(numRows)
                    sbQuery.Length = 0
                    sbQuery.Append("UPDATE ")
                    sbQuery.Append(sNombreTabla)
                    sbQuery.Append(" SET ")
                    sbQuery.Append(sNombreCampoActualizar)
                    sbQuery.Append(" = ")
                    ' The new value is written as a quoted string literal, for example "SET c2 =
                    ' '310' WHERE c1 = -5". A DBNull in id_nuevo cannot be converted to String, so
                    ' it throws and the error is logged.
                    sbQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(CType(dRow("id_nuevo"), String)))
                    sbQuery.Append(" WHERE ")
                    sbQuery.Append(sNombreCampoSeleccion)
                    sbQuery.Append(" = ")
                    ' The old id is written unquoted, so it is compared as a number.
                    sbQuery.Append(dRow("id_antiguo"))

                    dbCmdUpdate = Database.Item("DBCentral").NewCommand(sbQuery.ToString())
                    dbCmdUpdate.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
                    dbCmdUpdate.Dispose()
                    dbCmdUpdate = Nothing

                Next

            Catch ex1 As LogSavedException
                Throw ex1
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex, sNombreTabla)
                Throw New LogSavedException
            End Try


        Finally
            If dbCmdUpdate IsNot Nothing Then
                dbCmdUpdate.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the rows of sNombreTabla whose field equals any negative id in column 0 of
    ''' dTableIds. The ids are grouped into DELETE statements joined by OR, at most 50 ids per
    ''' statement, and each statement runs in the caller's transaction. An empty table, or one with
    ''' no negative ids, runs nothing.
    ''' </summary>
    Private Sub BorrarIdsAntiguos(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable)

        Dim dbCmdUpdate As IDbCommand

        Try

            Dim numRows As Integer
            Dim sbQuery As StringBuilder
            Dim existenIds As Boolean = False
            Dim primerIdEncontrado As Boolean = True
            ' The counter starts at 1 and is checked before it is increased, so the 50th id
            ' appended sees 50 and sends that batch. It then restarts at 0 and is increased to 1,
            ' so every later batch also holds 50 ids.
            Dim contadorCreadoras As Integer = 1

            If dTableIds.Rows.Count > 0 Then

                sbQuery = New StringBuilder

                For numRows = 0 To dTableIds.Rows.Count - 1

                    Application.DoEvents()

                    ' Only negative ids are deleted, matching the rows that InsertarNuevosIds
                    ' copied.
                    If dTableIds.Rows(numRows)(0) < 0 Then
                        existenIds = True
                        If primerIdEncontrado = False Then
                            sbQuery.Append(" OR ")
                        Else
                            sbQuery.Append("DELETE FROM ")
                            sbQuery.Append(sNombreTabla)
                            sbQuery.Append(" WHERE ")
                            primerIdEncontrado = False
                        End If
                        sbQuery.Append(" (")
                        sbQuery.Append(sNombreCampoActualizar)
                        sbQuery.Append(" = ")
                        sbQuery.Append(dTableIds.Rows(numRows)(0))
                        sbQuery.Append(" )")
                        ' For example, 120 negative ids produce three deletes, with 50, 50 and 20
                        ' conditions.
                        If contadorCreadoras >= 50 Then
                            If existenIds = True Then
                                dbCmdUpdate = Database.Item("DBCentral").NewCommand(sbQuery.ToString())
                                dbCmdUpdate.Transaction = dbTrans
                                Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
                                dbCmdUpdate.Dispose()
                                dbCmdUpdate = Nothing
                            End If
                            ' After a batch is sent, the builder starts empty, and the next id
                            ' opens a new "DELETE FROM ... WHERE".
                            sbQuery = New StringBuilder
                            sbQuery.Length = 0
                            contadorCreadoras = 0
                            primerIdEncontrado = True
                        End If
                        contadorCreadoras = contadorCreadoras + 1
                    End If
                Next

                ' Sends the last, partial batch. With exactly 100 ids the builder is empty at this
                ' point, so the length check stops an empty statement from running.
                If existenIds = True And sbQuery.Length > 0 Then
                    dbCmdUpdate = Database.Item("DBCentral").NewCommand(sbQuery.ToString())
                    dbCmdUpdate.Transaction = dbTrans
                    ' This last command is not disposed here; the Finally block below disposes it.
                    Database.Item("DBCentral").ExecuteQuery(dbCmdUpdate)
                End If
            End If

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sNombreTabla)
            Throw New LogSavedException
        Finally
            If dbCmdUpdate IsNot Nothing Then
                dbCmdUpdate.Dispose()
            End If
        End Try

    End Sub

#End Region

#End Region

End Class
