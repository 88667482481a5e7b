' Builds and reshapes the DataTables used when a document is cloned and when the functions held on
' it by colegiados, sociedades or profesionales are shown. DameDatosBasicosDocumentoParaClonado
' gathers a document's basic data into one DataSet. The PreparaTabla methods take a caller's
' table, add the ids_funciones and funcion text columns, and fill them row by row, mostly by
' querying DBCentral inside the caller's transaction. Every method logs an unexpected error once
' and rethrows it as LogSavedException, and passes an already-logged LogSavedException on
' unchanged. Each PreparaTabla method adds ids_funciones without checking first, so it expects a
' table that does not yet have that column.
Imports System.Drawing.Imaging
Imports System.Drawing
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Expedientes

Partial Public Class Documento
    Inherits System.MarshalByRefObject
    Implements IAvisable


#Region "Clonado"

#Region "Funcionas de clonado"

    ''' <summary>
    ''' Returns a DataSet with the tables Documento, Encargantes, Carpetas, Atributos and Fases,
    ''' each filled from DBCentral inside the caller's transaction, plus a copy of the first table
    ''' returned by DameColegiadosDeDocumento. Callers read the result by these table names.
    ''' </summary>
    Public Function DameDatosBasicosDocumentoParaClonado(ByVal dbTrans As IDbTransaction, _
                                                         ByVal iIdioma As Integer, _
                                                         ByVal iIdExpediente As Integer, _
                                                         ByVal iIdDocumento As Integer) As DataSet

        ' All commands start as Nothing so the Finally block can tell which ones were created
        ' before a failure and dispose only those.
        Dim dbCmd As IDbCommand = Nothing
        Dim dbCmdEncargantes As IDbCommand = Nothing
        Dim dbCmdCarpetas As IDbCommand = Nothing
        Dim dbCmdAtributosDocumento As IDbCommand = Nothing
        Dim dbCmdFases As IDbCommand = Nothing

        Try
            Dim dsResult As New DataSet
            dbCmd = Consultas.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)
            ' Each command is bound to the caller's transaction so the reads take part in it.
            dbCmd.Transaction = dbTrans
            dbCmdEncargantes = Consultas.dbCmdSelectEncargantesDocumento(iIdExpediente, iIdDocumento, False)
            dbCmdEncargantes.Transaction = dbTrans
            dbCmdCarpetas = Consultas.dbCmdSelectCarpetas(iIdExpediente, iIdioma)
            dbCmdCarpetas.Transaction = dbTrans
            dbCmdAtributosDocumento = Consultas.dbCmdSelectAtributosDocumento(iIdioma, iIdDocumento, iIdExpediente)
            dbCmdAtributosDocumento.Transaction = dbTrans
            dbCmdFases = Consultas.dbCmdSelectFasesDocumento(iIdioma, iIdExpediente, iIdDocumento)
            dbCmdFases.Transaction = dbTrans


            ' Each fill writes to its own named table of the same DataSet, and a failure in any of
            ' them abandons the whole result.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsResult, "Documento")
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEncargantes, dsResult, "Encargantes")
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCarpetas, dsResult, "Carpetas")
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdAtributosDocumento, dsResult, "Atributos")
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFases, dsResult, "Fases")

            ' The table is copied because a DataTable that already belongs to one DataSet cannot
            ' be added to another. The copy keeps its table name, which must differ from the five
            ' names above.
            dsResult.Tables.Add(DameColegiadosDeDocumento(dbTrans, iIdExpediente, iIdDocumento, True).Tables(0).Copy)

            ' Unlocks Porcentaje so callers can change the percentages in the returned table.
            dsResult.Tables("Encargantes").Columns("Porcentaje").ReadOnly = False

            Return dsResult

        Catch Excepcion As LogSavedException
            Throw Excepcion
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            If dbCmdEncargantes IsNot Nothing Then dbCmdEncargantes.Dispose()
            If dbCmdCarpetas IsNot Nothing Then dbCmdCarpetas.Dispose()
            If dbCmdAtributosDocumento IsNot Nothing Then dbCmdAtributosDocumento.Dispose()
            If dbCmdFases IsNot Nothing Then dbCmdFases.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Collapses rows that share an expediente, a colegiado (or colegiado_actual), an optional type
    ''' rule and an optional document into one row. Its new ids_funciones column lists all their
    ''' id_funcion values, separated by commas, and the other rows are deleted. It works in memory
    ''' only and runs no query. For example, two rows for colegiado 7 in one expediente with
    ''' id_funcion 3 and 5 leave one row with ids_funciones "3,5".
    ''' </summary>
    Public Sub PreparaTablaConFuncionesDeColegiadoOld(ByRef dTableFunciones As DataTable)
        Try

            ' Columns.Add throws if ids_funciones already exists, so the table must not have been
            ' prepared before.
            dTableFunciones.Columns.Add("ids_funciones")
            dTableFunciones.Columns("ids_funciones").MaxLength = 50
            dTableFunciones.Columns("ids_funciones").ReadOnly = False

            Dim drFunciones() As DataRow
            Dim row As DataRow
            ' The loop walks a copy, so deleting rows from dTableFunciones below does not disturb
            ' the enumeration. The copy still holds rows already deleted, and those rows pass
            ' through the change checks below.
            Dim vistaFunciones As DataTable = dTableFunciones.Copy
            ' The trackers start at 0, so a first row whose ids are all 0 does not count as a
            ' change.
            Dim ids, idcolegiado, idDocumento, idsociedad As Integer
            Dim listfunciones As String
            Dim EsColegiadoNuevo As Boolean
            Dim columnIdFuncionesExistente As Boolean

            columnIdFuncionesExistente = vistaFunciones.Columns.Contains("id_Funcion")

            For Each row In vistaFunciones.Rows
                EsColegiadoNuevo = False

                ' A change of document alone starts a new group. Otherwise a change of colegiado,
                ' colegiado_actual or sociedad from the previous row does.
                If vistaFunciones.Columns.Contains("id_documento") AndAlso (idDocumento <> row("id_documento")) Then
                    idDocumento = row("id_documento")
                    EsColegiadoNuevo = True
                End If

                If Not EsColegiadoNuevo Then
                    If (vistaFunciones.Columns.Contains("id_colegiado") AndAlso idcolegiado <> row("id_colegiado")) OrElse (vistaFunciones.Columns.Contains("id_colegiado_actual") AndAlso idcolegiado <> row("id_colegiado_actual")) OrElse (vistaFunciones.Columns.Contains("id_sociedad") AndAlso idsociedad <> row("id_sociedad")) Then EsColegiadoNuevo = True
                End If

                If Not EsColegiadoNuevo Then
                    If (vistaFunciones.Columns.Contains("id_colegiado") AndAlso idcolegiado <> row("id_colegiado")) OrElse (vistaFunciones.Columns.Contains("id_colegiado_actual") AndAlso (idcolegiado <> row("id_colegiado_actual"))) Then EsColegiadoNuevo = True
                End If

                ' A row with a null id_funcion never starts a group, and the trackers then keep
                ' the previous group's values.
                If EsColegiadoNuevo AndAlso Not row("id_funcion") Is DBNull.Value Then

                    If vistaFunciones.Columns.Contains("id_colegiado") Then
                        idcolegiado = row("id_colegiado")
                    End If

                    If vistaFunciones.Columns.Contains("id_colegiado_actual") Then
                        idcolegiado = row("id_colegiado_actual")
                    End If
                    If vistaFunciones.Columns.Contains("id_sociedad") Then
                        idsociedad = row("id_sociedad")
                    End If

                    ' This row's own function, used as the list when the group turns out to have a
                    ' single row.
                    If columnIdFuncionesExistente Then
                        listfunciones = row("id_funcion")
                    End If


                    ' The filter matches every row of the group across the whole table, not only
                    ' adjacent ones, for example "Id_expediente=12 And id_colegiado=7 And
                    ' id_documento=3". Select skips rows already deleted.
                    Dim querySel As String
                    If vistaFunciones.Columns.Contains("id_colegiado") Then
                        querySel = "Id_expediente=" & row("id_expediente") & " And id_colegiado=" & row("id_colegiado")
                    Else
                        querySel = "Id_expediente=" & row("id_expediente") & " And id_colegiado_actual=" & row("id_colegiado_actual")
                    End If
                    ' When both columns exist, a row with id_sociedad 0 matches types 1 and above,
                    ' and any other row matches only type -1. This keeps rows without a sociedad
                    ' apart from sociedad rows.
                    If vistaFunciones.Columns.Contains("id_sociedad") And vistaFunciones.Columns.Contains("id_tipo_colegiado") Then
                        If row("id_sociedad") = 0 Then
                            querySel = querySel & " And id_tipo_colegiado >= 1"
                        Else
                            querySel = querySel & " And id_tipo_colegiado = -1"
                        End If
                    End If

                    If vistaFunciones.Columns.Contains("id_documento") Then
                        querySel = querySel & (" And id_documento=" & row("id_documento"))
                    End If

                    drFunciones = dTableFunciones.Select(querySel)
                    ' With several matches, the id_funcion values are joined in row order and
                    ' every row but the first is marked deleted, so the first row carries the
                    ' whole list.
                    If drFunciones.GetLength(0) > 1 Then
                        'Si ese colegiado tiene varios perfiles en ese expediente
                        listfunciones = ""
                        For ids = 0 To drFunciones.GetLength(0) - 1
                            If columnIdFuncionesExistente Then
                                If ids < drFunciones.GetLength(0) - 1 Then
                                    listfunciones = listfunciones & (drFunciones(ids)("id_funcion") & ",")
                                Else
                                    listfunciones = listfunciones & drFunciones(ids)("id_funcion")
                                End If
                            End If

                            If ids > 0 Then
                                drFunciones(ids).Delete()
                            End If
                        Next
                        If columnIdFuncionesExistente Then drFunciones(0)("ids_funciones") = listfunciones

                        listfunciones = ""
                    Else
                        If columnIdFuncionesExistente Then
                            ' A single match gets only this row's own id_funcion.
                            If drFunciones.GetLength(0) > 0 Then drFunciones(0)("ids_funciones") = listfunciones
                        End If
                        listfunciones = ""
                    End If

                End If
            Next
            ' AcceptChanges removes the rows marked deleted for good and leaves the rest
            ' Unchanged.
            dTableFunciones.AcceptChanges()

        Catch Excepcion As LogSavedException
            Throw Excepcion
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' For each row, queries the functions its colegiado holds in the row's document and writes two
    ''' texts. ids_funciones gets the distinct equivalencia_nuevas_funciones values, and funcion
    ''' gets the distinct equivalencia_nuevas_funciones_codigo values indented by four spaces. Rows
    ''' with id_tipo_colegiado -1 are looked up through their sociedad instead.
    ''' </summary>
    Public Sub PreparaTablaConFuncionesDeColegiado(ByVal dbtrans As IDbTransaction, ByRef dTableFunciones As DataTable)
        Try

            Dim row, rowf As DataRow
            Dim dsFunciones As DataSet
            Dim dbCmd As IDbCommand
            Dim Funciones As String
            Dim equivalencia_nuevas_funciones_codigo As String
            Dim equivalencia_nuevas_funciones As String
            Dim idcolegiado, iddocumento As Integer

            ' The column is added as Ids_Funciones but read back as ids_funciones. DataTable
            ' column lookups fall back to a case-insensitive match, so both names reach the same
            ' column.
            dTableFunciones.Columns.Add("Ids_Funciones")
            dTableFunciones.Columns("ids_funciones").MaxLength = 50
            dTableFunciones.Columns("ids_funciones").ReadOnly = False

            If Not dTableFunciones.Columns.Contains("funcion") Then dTableFunciones.Columns.Add("funcion")
            dTableFunciones.Columns("funcion").MaxLength = 250
            dTableFunciones.Columns("funcion").ReadOnly = False

            For Each row In dTableFunciones.Rows
                dsFunciones = New DataSet
                Funciones = ""
                equivalencia_nuevas_funciones_codigo = ""
                equivalencia_nuevas_funciones = ""

                ' When id_documento or both colegiado columns are missing, the variable keeps the
                ' previous row's value, or 0 on the first row.
                If dTableFunciones.Columns.Contains("id_documento") Then iddocumento = row("id_documento")

                ' id_colegiado takes precedence over id_colegiado_actual when the table has both.
                If dTableFunciones.Columns.Contains("id_colegiado") Then
                    idcolegiado = row("id_colegiado")
                ElseIf dTableFunciones.Columns.Contains("id_colegiado_actual") Then
                    idcolegiado = row("id_colegiado_actual")
                End If

                ' Without an id_tipo_colegiado column, every row uses the plain colegiado query.
                ' Only type -1 goes through the sociedad query, which also reads id_sociedad.
                If Not dTableFunciones.Columns.Contains("id_tipo_colegiado") OrElse row("id_tipo_colegiado") <> -1 Then
                    dbCmd = Consultas.dbCmdSelectFuncionesColegiadoEnDocumento(CInt(row("id_expediente")), iddocumento, idcolegiado)
                    dbCmd.Transaction = dbtrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsFunciones, "Funciones")
                Else
                    dbCmd = Consultas.dbCmdSelectFuncionesColegiadoSociedadesEnDocumento(CInt(row("id_expediente")), iddocumento, CInt(row("id_sociedad")), idcolegiado)
                    dbCmd.Transaction = dbtrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsFunciones, "Funciones")
                End If
                ' The command is disposed straight after the fill, and the DataSet keeps the rows.
                dbCmd.Dispose()

                ' Funciones records each id_funcion seen as "id," and is searched with a leading
                ' comma so that only whole ids match. With Funciones "12,", a new id 2 searches
                ' ",2," in ",12," and is not a duplicate. Only rows with a new id feed the two
                ' equivalence lists, and each list also drops its own repeated values.
                For Each rowf In dsFunciones.Tables("Funciones").Rows
                    If ("," & Funciones).IndexOf("," & rowf("id_funcion") & ",") = -1 Then
                        Funciones = Funciones & (rowf("id_funcion") & ",")
                        ' Codes are joined with ", ". Searching for ", code," inside ", " plus the
                        ' list finds an earlier identical entry, because each entry is followed by
                        ' ", ".
                        If (", " & equivalencia_nuevas_funciones_codigo).IndexOf(", " & rowf("equivalencia_nuevas_funciones_codigo") & ",") = -1 Then equivalencia_nuevas_funciones_codigo = equivalencia_nuevas_funciones_codigo & (rowf("equivalencia_nuevas_funciones_codigo") & ", ")

                        If ("," & equivalencia_nuevas_funciones).IndexOf("," & rowf("equivalencia_nuevas_funciones") & ",") = -1 Then equivalencia_nuevas_funciones = equivalencia_nuevas_funciones & (rowf("equivalencia_nuevas_funciones") & ",")

                    End If
                Next

                row("ids_funciones") = ""
                ' Cuts the trailing comma: "4,9," becomes "4,9".
                If equivalencia_nuevas_funciones <> "" Then row("ids_funciones") = equivalencia_nuevas_funciones.Substring(0, equivalencia_nuevas_funciones.Trim.Length - 1)

                row("funcion") = ""
                ' Trim removes the final space left by the ", " separator, then the comma is cut.
                ' "AB, CD, " becomes "AB, CD" and is stored as "    AB, CD".
                If equivalencia_nuevas_funciones_codigo <> "" Then row("funcion") = Space(4) & equivalencia_nuevas_funciones_codigo.Trim.Substring(0, equivalencia_nuevas_funciones_codigo.Trim.Length - 1)

            Next

            ' These columns are unlocked so callers can edit them on the prepared table, and
            ' funciones gets room for 250 characters.
            If dTableFunciones.Columns.Contains("porcentaje") Then dTableFunciones.Columns("Porcentaje").ReadOnly = False
            If dTableFunciones.Columns.Contains("id_funcion") Then dTableFunciones.Columns("id_funcion").ReadOnly = False
            If dTableFunciones.Columns.Contains("firma") Then dTableFunciones.Columns("firma").ReadOnly = False
            If dTableFunciones.Columns.Contains("funciones") Then
                dTableFunciones.Columns("funciones").ReadOnly = False
                dTableFunciones.Columns("funciones").MaxLength = 250
            End If
            ' The values written above become the rows' original state, so they are not reported
            ' as pending changes.
            dTableFunciones.AcceptChanges()

        Catch Excepcion As LogSavedException
            Throw Excepcion
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Works like PreparaTablaConFuncionesDeColegiado but over a whole expediente, and needs the
    ''' columns id_documento, id_colegiado, id_tipo_colegiado, id_doc_encomenda, id_expediente and
    ''' id_entidad. After the function texts are filled, rows with no functions are dropped. Only
    ''' the first row for each pair of id_entidad and ids_funciones is kept.
    ''' </summary>
    Public Sub PreparaTablaConFuncionesDeColegiadoEnExpediente(ByVal dbtrans As IDbTransaction, ByRef dTableFunciones As DataTable)
        Try

            Dim row, rowf As DataRow
            Dim dsFunciones As DataSet
            Dim dbCmd As IDbCommand
            Dim Funciones As String
            Dim equivalencia_nuevas_funciones_codigo As String
            Dim idcolegiado, iddocumento, idsociedad As Integer
            Dim drFiltradas() As DataRow
            Dim dTableFuncionesFiltrada As DataTable
            Dim j As Integer
            Dim seleccion As Boolean

            dTableFunciones.Columns.Add("ids_funciones")
            dTableFunciones.Columns("ids_funciones").MaxLength = 50
            dTableFunciones.Columns("ids_funciones").ReadOnly = False

            If Not dTableFunciones.Columns.Contains("funcion") Then dTableFunciones.Columns.Add("funcion")
            dTableFunciones.Columns("funcion").MaxLength = 250
            dTableFunciones.Columns("funcion").ReadOnly = False

            'Indica si ya se ha elegido ese colegiado en este expediente para encomendarle una funcion
            If dTableFunciones.Select("id_Doc_encomenda is not null").Length > 0 Then seleccion = True

            For Each row In dTableFunciones.Rows
                dsFunciones = New DataSet
                Funciones = ""
                equivalencia_nuevas_funciones_codigo = ""

                ' These columns are read without checks, so a null in them raises an error that is
                ' logged and rethrown as LogSavedException.
                iddocumento = row("id_documento")
                idcolegiado = row("id_colegiado")

                ' For types above TiposColegiados.profesional, the id_colegiado value is used as
                ' the sociedad id. With id_doc_encomenda set, the sociedad query runs with
                ' colegiado 0. Without it, the plain colegiado query runs with that same id.
                If row("id_tipo_colegiado") > TiposColegiados.profesional Then

                    idsociedad = row("id_colegiado")
                    If Not row("id_doc_encomenda") Is DBNull.Value Then
                        idcolegiado = 0
                    End If

                    If Not row("id_doc_encomenda") Is DBNull.Value Then
                        dbCmd = Consultas.dbCmdSelectFuncionesColegiadoSociedadesEnDocumento(CInt(row("id_expediente")), iddocumento, idsociedad, idcolegiado)
                        dbCmd.Transaction = dbtrans
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsFunciones, "Funciones")
                    Else
                        dbCmd = Consultas.dbCmdSelectFuncionesColegiadoEnDocumento(CInt(row("id_expediente")), iddocumento, idcolegiado)
                        dbCmd.Transaction = dbtrans
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsFunciones, "Funciones")
                    End If

                Else
                    dbCmd = Consultas.dbCmdSelectFuncionesColegiadoEnDocumento(CInt(row("id_expediente")), iddocumento, idcolegiado)
                    dbCmd.Transaction = dbtrans
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsFunciones, "Funciones")
                End If
                dbCmd.Dispose()

                ' Here ids_funciones is built from the distinct equivalencia_nuevas_funciones
                ' values whatever their id_funcion, and codes are matched as whole ", code, "
                ' entries.
                For Each rowf In dsFunciones.Tables("Funciones").Rows
                    If ("," & Funciones).IndexOf("," & rowf("equivalencia_nuevas_funciones") & ",") = -1 Then Funciones = Funciones & (rowf("equivalencia_nuevas_funciones") & ",")
                    If (", " & equivalencia_nuevas_funciones_codigo).IndexOf(", " & rowf("equivalencia_nuevas_funciones_codigo") & ", ") = -1 Then equivalencia_nuevas_funciones_codigo = equivalencia_nuevas_funciones_codigo & (rowf("equivalencia_nuevas_funciones_codigo") & ", ")
                Next


                row("ids_funciones") = ""
                ' Trim, then cutting one character, removes the trailing comma: "4,9," becomes
                ' "4,9".
                If Funciones <> "" Then row("ids_funciones") = Funciones.Trim.Substring(0, Funciones.Trim.Length - 1)

                row("funcion") = ""
                If equivalencia_nuevas_funciones_codigo <> "" Then row("funcion") = Space(4) & equivalencia_nuevas_funciones_codigo.Trim.Substring(0, equivalencia_nuevas_funciones_codigo.Trim.Length - 1)

            Next

            If dTableFunciones.Columns.Contains("porcentaje") Then dTableFunciones.Columns("Porcentaje").ReadOnly = False
            If dTableFunciones.Columns.Contains("id_funcion") Then dTableFunciones.Columns("id_funcion").ReadOnly = False
            If dTableFunciones.Columns.Contains("firma") Then dTableFunciones.Columns("firma").ReadOnly = False
            If dTableFunciones.Columns.Contains("funciones") Then
                dTableFunciones.Columns("funciones").ReadOnly = False
                dTableFunciones.Columns("funciones").MaxLength = 250
            End If

            ' The prepared rows are copied aside and the table is emptied but keeps its columns,
            ' so it can be refilled with the filtered rows.
            dTableFuncionesFiltrada = dTableFunciones.Copy
            dTableFunciones.Clear()

            For Each row In dTableFuncionesFiltrada.Rows
                ' A row is kept when it has at least one function and no row already re-added
                ' shares its id_entidad and ids_funciones text, so the first such row wins. For
                ' example, two rows with id_entidad 5 and ids_funciones "4,9" leave only the
                ' first. The text value is quoted in the filter.
                If row("ids_funciones") <> "" AndAlso dTableFunciones.Select("id_entidad=" & row("id_entidad") & " And ids_funciones='" & row("ids_funciones") & "'").Length = 0 Then
                    dTableFunciones.NewRow()
                    ' Adding the copied ItemArray appends a new row with the same field values.
                    dTableFunciones.Rows.Add(row.ItemArray)

                End If
            Next

            ' Commits the re-added rows so they read as Unchanged rather than Added.
            dTableFunciones.AcceptChanges()

        Catch Excepcion As LogSavedException
            Throw Excepcion
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same pattern to profesionales. Each row's functions in its document are queried
    ''' by id_profesional, ids_funciones gets the distinct id_funcion values, and funcion gets their
    ''' names indented by four spaces. id_profesional is also copied into id_entidad, so these rows
    ''' carry the same key column as the colegiado tables.
    ''' </summary>
    Public Sub PreparaTablaConFuncionesDeProfesional(ByVal dbtrans As IDbTransaction, ByRef dTableFunciones As DataTable)
        Try
            Dim row, rowf As DataRow
            Dim dsFunciones As DataSet
            Dim dbCmd As IDbCommand
            Dim Funciones, funcion As String
            Dim idprofesional, iddocumento As Integer

            dTableFunciones.Columns.Add("ids_funciones")
            dTableFunciones.Columns("ids_funciones").MaxLength = 50
            dTableFunciones.Columns("ids_funciones").ReadOnly = False

            If Not dTableFunciones.Columns.Contains("funcion") Then dTableFunciones.Columns.Add("funcion")
            ' funciones and id_entidad are created only when missing, so the lines that follow
            ' always find them.
            If Not dTableFunciones.Columns.Contains("funciones") Then dTableFunciones.Columns.Add("funciones")
            dTableFunciones.Columns("funcion").MaxLength = 250
            dTableFunciones.Columns("funcion").ReadOnly = False

            dTableFunciones.Columns("funciones").MaxLength = 250
            dTableFunciones.Columns("funciones").ReadOnly = False

            If Not dTableFunciones.Columns.Contains("id_entidad") Then dTableFunciones.Columns.Add("id_entidad")
            dTableFunciones.Columns("id_entidad").ReadOnly = False

            For Each row In dTableFunciones.Rows
                dsFunciones = New DataSet
                Funciones = ""
                funcion = ""

                ' A missing id_documento or id_profesional column leaves the previous row's value,
                ' or 0, in the query.
                If dTableFunciones.Columns.Contains("id_documento") Then iddocumento = row("id_documento")

                If dTableFunciones.Columns.Contains("id_profesional") Then
                    idprofesional = row("id_profesional")
                    row("id_entidad") = row("id_profesional")
                End If

                dbCmd = Consultas.dbCmdSelectFuncionesProfesionalesEnDocumento(CInt(row("id_expediente")), iddocumento, idprofesional)
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsFunciones, "Funciones")
                dbCmd.Dispose()

                ' A name is added once for each new id_funcion and is not deduplicated on its own,
                ' so two ids with the same name list that name twice.
                For Each rowf In dsFunciones.Tables("Funciones").Rows
                    If ("," & Funciones).IndexOf("," & rowf("id_funcion") & ",") = -1 Then
                        Funciones = Funciones & (rowf("id_funcion") & ",")
                        funcion = funcion & (rowf("funcion") & ",")
                    End If
                Next

                row("ids_funciones") = ""
                ' No Trim here. The last character is the trailing comma, so "3,5," becomes "3,5".
                If Funciones <> "" Then row("ids_funciones") = Funciones.Substring(0, Funciones.Length - 1)

                row("funcion") = ""
                ' The names get the same four-space indent as the colegiado tables, after the
                ' trailing comma is cut.
                If funcion <> "" Then row("funcion") = Space(4) & funcion.Substring(0, funcion.Length - 1)

            Next

            If dTableFunciones.Columns.Contains("porcentaje") Then dTableFunciones.Columns("Porcentaje").ReadOnly = False
            If dTableFunciones.Columns.Contains("id_funcion") Then dTableFunciones.Columns("id_funcion").ReadOnly = False
            If dTableFunciones.Columns.Contains("firma") Then dTableFunciones.Columns("firma").ReadOnly = False
            If dTableFunciones.Columns.Contains("funciones") Then
                dTableFunciones.Columns("funciones").ReadOnly = False
                dTableFunciones.Columns("funciones").MaxLength = 250
            End If

            ' The filled values and the id_entidad copies become the rows' original state rather
            ' than pending changes.
            dTableFunciones.AcceptChanges()

        Catch Excepcion As LogSavedException
            Throw Excepcion
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region
#End Region

End Class
