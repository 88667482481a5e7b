' Serves lookup tables from the DBCentral database to callers as DataTables and DataSets, and
' builds the folder structure of documents that a type of work must present. Public methods build
' SELECT text through the private dbCmdSelect* builders, run it, and fill a table of the same name
' in the caller's DataSet. GetTablaTiposConIdioma joins a base table with its _idiomas table when
' both exist and otherwise falls back to GetTablaTipos. GetTablaTiposEspecial picks one of these
' paths, or a table built in memory, from a case-insensitive key. GetInfoCarpetasTrabajo first
' loads several lookup tables into one working DataSet, then walks them into a "Carpetas" table;
' DameNombreDocumentacion and GetFirmasRequeridasCarpeta read that same DataSet, so the loads must
' come first. Every method logs unexpected errors once and surfaces them as LogSavedException.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports System.Text

''' <summary>
''' Inheriting MarshalByRefObject lets .NET Remoting clients in another application domain call
''' these methods through a proxy instead of receiving a copy of the object.
''' </summary>
Public Class TablasTipos
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Runs the caller's SQL text exactly as given and loads the rows into the table sNombreTabla
    ''' of dSet, which is then returned. GetInfoCarpetasTrabajo and GetFirmasRequeridasCarpeta use
    ''' this to load the signing-functions query under the name
    ''' Tipos_Grupos_Documentales_Documentacion_Funciones.
    ''' </summary>
    Public Function DameTablaSelect(ByRef dSet As DataSet, ByVal sNombreTabla As String, ByVal sSQL As String) As DataTable
        Dim dbCmd As IDbCommand = Nothing

        Try
            dbCmd = Database("DBCentral").NewCommand(sSQL)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, sNombreTabla)
            Return dSet.Tables(sNombreTabla)
        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it passes through unchanged. Any
            ' other exception is logged below and replaced by a new LogSavedException. Callers
            ' therefore see only one exception type, and each error is written to the log once.
            ' The same pattern recurs in every method here.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The command is disposed in Finally, so it is released whether the query worked or
            ' threw.
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Overload with no filter: it delegates to the three-argument DameTabla with an empty filter,
    ''' so the whole table is read with no WHERE clause.
    ''' </summary>
    Public Function DameTabla(ByRef dSet As DataSet, ByVal sNombreTabla As String) As DataTable
        Dim dbCmd As IDbCommand = Nothing
        Try
            Return DameTabla(dSet, sNombreTabla, "")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the "nombre" value from &lt;sNombreTabla&gt;_idiomas for one row of the base table.
    ''' The join column is not passed in; it is found from the primary key of the language table.
    ''' The language condition is added only when iIdioma is above 0, so 0 reads the name from
    ''' whichever matching row the scalar query returns first.
    ''' </summary>
    Public Function DameNombreEnTablaDeIdioma(ByVal sNombreTabla As String, ByVal idColumnaJoin As Integer, ByVal iIdioma As Byte) As String
        Dim dbCmd As IDbCommand = Nothing
        Dim dSetConsulta As New DataSet
        Dim sNombreJoin As String = ""
        Dim sFiltro As String
        Dim sResultado As String

        Try
            ' The filter text Id_Idioma=0 is passed along with the language-table name. Only the
            ' columns and primary key of the loaded table are read below, never its rows.
            dbCmd = dbCmdSelectTablaTipos(sNombreTabla & "_idiomas", "", False, "Id_Idioma=0")
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreTabla & "_idiomas")

            'Columnas que conforman la clave primaria de la tabla de tipos multilenguage
            For Each columnaJoin As DataColumn In dSetConsulta.Tables(sNombreTabla & "_idiomas").Columns
                ' The join column is the primary-key column that is not id_idioma. For a key of
                ' (id_tipo_x, id_idioma) it is id_tipo_x. With several such columns, the last one
                ' in column order wins. With none, sNombreJoin stays empty.
                If Array.IndexOf(dSetConsulta.Tables(sNombreTabla & "_idiomas").PrimaryKey, columnaJoin) <> -1 Then
                    If columnaJoin.ColumnName.ToLower <> "id_idioma" Then sNombreJoin = columnaJoin.ColumnName
                End If
            Next

            ' Worked example: sNombreJoin id_tipo_x, idColumnaJoin 7 and iIdioma 2 give the filter
            ' "id_tipo_x=7 And id_idioma=2". The query becomes "SELECT nombre  FROM
            ' Tipos_X_idiomas WHERE id_tipo_x=7 And id_idioma=2".
            sFiltro = sNombreJoin & "=" & idColumnaJoin.ToString

            If iIdioma > 0 Then sFiltro = sFiltro & " And id_idioma=" & iIdioma.ToString

            ' The first command is disposed here because the variable is about to be reassigned,
            ' and Finally only disposes whichever command the variable holds last.
            dbCmd.Dispose()
            dbCmd = dbCmdSelectTablaValor(sNombreTabla & "_idiomas", "nombre", sFiltro)

            sResultado = Database("DBCentral").GetScalarFromQuery(dbCmd)

            Return sResultado
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            ' This only drops the local reference to the schema-probe DataSet.
            dSetConsulta = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one scalar: the column sCampo from sNombreTabla, restricted by sFiltro. Both strings
    ''' go into the SQL text verbatim, so the caller supplies any quoting. An empty filter reads
    ''' from the whole table.
    ''' </summary>
    Public Function DameValorEnTablaDeTipos(ByVal sNombreTabla As String, ByVal sCampo As String, ByVal sFiltro As String) As String
        Dim dbCmd As IDbCommand = Nothing

        Try
            dbCmd = dbCmdSelectTablaValor(sNombreTabla, sCampo, sFiltro)
            Return Database("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads SELECT * of sNombreTabla, optionally filtered, into dSet under the table's own name.
    ''' dSet is passed ByVal, but a DataSet is a reference type, so the table filled here is visible
    ''' to the caller. Example: ("Tipos_Documentos_Grupos_Documentales", "id_tipo_documento=5") runs
    ''' "SELECT * FROM Tipos_Documentos_Grupos_Documentales WHERE id_tipo_documento=5".
    ''' </summary>
    Public Function DameTabla(ByVal dSet As DataSet, ByVal sNombreTabla As String, ByVal sFiltro As String) As DataTable
        Dim dbCmd As IDbCommand = Nothing

        Try
            dbCmd = dbCmdSelectTabla(sNombreTabla, sFiltro)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, sNombreTabla)
            Return dSet.Tables(sNombreTabla)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads the base table joined with its _Idiomas table for one language, using the query built
    ''' by dbCmdSelectTablaEnIdioma. The result is stored under the base table name, not the
    ''' _Idiomas name, which is where GetInfoCarpetasTrabajo later looks for Tipos_Documentacion.
    ''' </summary>
    Public Function DameTablaEnIdioma(ByRef dSet As DataSet, ByVal sNombreTabla As String, ByVal sNombreColumnaJoin As String, ByVal iIdioma As Integer, ByVal sFiltro As String) As DataTable
        Dim dbCmd As IDbCommand = Nothing

        Try
            dbCmd = dbCmdSelectTablaEnIdioma(sNombreTabla, sNombreColumnaJoin, iIdioma, sFiltro)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSet, sNombreTabla)
            Return dSet.Tables(sNombreTabla)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds "SELECT * FROM &lt;table&gt; [WHERE &lt;filter&gt;]" and returns a new command that
    ''' the caller must dispose. If building fails, any command already created is disposed, the
    ''' error is logged, and a LogSavedException is thrown. The builder reference is dropped in
    ''' Finally.
    ''' </summary>
    Private Function dbCmdSelectTabla(ByVal sNombreTabla As String, ByVal sFiltro As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sbSQL = New StringBuilder
            sbSQL.Append("SELECT * ")
            sbSQL.Append("FROM " & sNombreTabla & " ")

            ' VB string comparison treats Nothing as equal to "", so a Nothing filter also leaves
            ' out the WHERE clause.
            If sFiltro <> "" Then
                sbSQL.Append("WHERE ")
                sbSQL.Append(sFiltro)

            End If

            dbCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Same shape as dbCmdSelectTabla but selects only the column list in sValor. Example:
    ''' ("Tipos_A_idiomas", "nombre", "id_a=3") gives "SELECT nombre  FROM Tipos_A_idiomas WHERE
    ''' id_a=3"; the doubled space is harmless.
    ''' </summary>
    Private Function dbCmdSelectTablaValor(ByVal sNombreTabla As String, ByVal sValor As String, ByVal sFiltro As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sbSQL = New StringBuilder
            sbSQL.Append("SELECT " + sValor + " ")
            sbSQL.Append(" FROM " + sNombreTabla + " ")

            If sFiltro <> "" Then
                sbSQL.Append("WHERE ")
                sbSQL.Append(sFiltro)

            End If

            dbCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Builds an inner join between a table and its _Idiomas companion on a column both share,
    ''' keeping only one language and rows whose Fecha_Final is NULL. Extra conditions are appended
    ''' with AND. Example: ("Tipos_Documentacion", "id_Documentacion", 2, "") gives "SELECT * FROM
    ''' Tipos_Documentacion INNER JOIN Tipos_Documentacion_Idiomas ON
    ''' Tipos_Documentacion.id_Documentacion = Tipos_Documentacion_Idiomas.id_Documentacion  WHERE
    ''' id_Idioma = 2 AND Fecha_Final is NULL".
    ''' </summary>
    Private Function dbCmdSelectTablaEnIdioma(ByVal sNombreTabla As String, ByVal sNombreColumnaJoin As String, ByVal iIdioma As Integer, ByVal sFiltro As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sbSQL = New StringBuilder
            sbSQL.Append("SELECT * ")
            sbSQL.Append("FROM " + sNombreTabla + " ")
            sbSQL.Append("INNER JOIN " + sNombreTabla + "_Idiomas ")
            sbSQL.Append("ON " & sNombreTabla & "." & sNombreColumnaJoin)
            sbSQL.Append(" = " & sNombreTabla & "_Idiomas." & sNombreColumnaJoin + " ")
            ' id_Idioma and Fecha_Final are not qualified with a table name. Each must therefore
            ' exist in only one of the two joined tables, or SQL Server rejects the query as
            ' ambiguous.
            sbSQL.Append(" WHERE id_Idioma = " & iIdioma & " ")
            sbSQL.Append("AND Fecha_Final is NULL ")

            If sFiltro <> "" Then
                sbSQL.Append("AND ")
                sbSQL.Append(sFiltro)
            End If

            dbCmd = Database("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns a DataSet holding the lookup table with its audit and validity-date columns removed.
    ''' If the table does not exist, an empty DataSet comes back. A request to discard retired rows
    ''' is dropped when the table has no fecha_final column, since there is nothing to filter on.
    ''' </summary>
    Public Function GetTablaTipos(ByVal sNombreTabla As String, ByVal bDescartarDadosBaja As Boolean) As DataSet
        Dim dbCmd As IDbCommand = Nothing, dbcmd1 As IDbCommand = Nothing, dbcmd2 As IDbCommand = Nothing
        Dim dSetConsulta As New DataSet
        Dim sNombreJoin As String = ""

        Try
            ' Existence is checked against the SQL Server catalog view sys.tables. Replace doubles
            ' any single quote so the name stays inside the string literal; for example a'b
            ' becomes 'a''b'. A non-empty scalar means the table exists.
            dbcmd1 = Database("DBCentral").NewCommand("select name from sys.tables where name='" & Replace(sNombreTabla, "'", "''") & "'")
            If Database("DBCentral").GetScalarFromQuery(dbcmd1) <> "" Then
                dbcmd2 = Database("DBCentral").NewCommand("Select sys.columns.name From sys.columns, sys.tables Where sys.columns.object_id = sys.tables.object_id And sys.columns.name ='fecha_final' And sys.tables.name= '" & Replace(sNombreTabla, "'", "''") & "'")
                If Database("DBCentral").GetScalarFromQuery(dbcmd2) = "" Then
                    bDescartarDadosBaja = False
                End If

                dbCmd = dbCmdSelectTablaTipos(sNombreTabla, "", bDescartarDadosBaja)

                Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreTabla)

                ' DataColumnCollection.Remove throws when the column is missing. These three
                ' columns are therefore required, and a table without them ends in a
                ' LogSavedException. Only fecha_final is checked first.
                dSetConsulta.Tables(sNombreTabla).Columns.Remove("ultima_modificacion_usuario")
                dSetConsulta.Tables(sNombreTabla).Columns.Remove("ultima_modificacion_fecha")
                dSetConsulta.Tables(sNombreTabla).Columns.Remove("fecha_inicial")
                If dSetConsulta.Tables(sNombreTabla).Columns.Contains("fecha_final") Then dSetConsulta.Tables(sNombreTabla).Columns.Remove("fecha_final")

                ' AcceptChanges leaves the returned rows in the Unchanged state, so the column
                ' removal shows no pending edits.
                dSetConsulta.AcceptChanges()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If dbcmd1 IsNot Nothing Then dbcmd1.Dispose()
            If dbcmd2 IsNot Nothing Then dbcmd2.Dispose()
        End Try
        Return dSetConsulta
    End Function

    ''' <summary>
    ''' Funcion que hace mapeos de nombres de tablas de BBDD para que sean interpretables desde los servicios
    ''' Ej  TIPOS_Promotores -> TIPOS_Encargantes
    ''' </summary>
    Private Function MapeoEntradaTablasSimples(ByVal sNombre As String) As String

        Try

            ' The match ignores case, and the result is the lower-case canonical name; for example
            ' "TIPOS_Promotores" becomes "tipos_encargantes". Any other name is returned as given,
            ' with its casing kept.
            If sNombre.ToLower = "tipos_promotores" Then sNombre = "tipos_encargantes"
            If sNombre.ToLower = "tipos_fases" Then sNombre = "tipos_wizard_fases"
            Return sNombre

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Hace el mapeo contrario de la funcion MapeoEntradaTablasSimples
    ''' </summary>
    Private Function MapeoSalidaTablasSimples(ByVal sNombre As String) As String

        Try

            ' This reverses MapeoEntradaTablasSimples but returns mixed case. A round trip
            ' therefore normalises casing: "TIPOS_Promotores" goes in as tipos_encargantes and
            ' comes out as "Tipos_Promotores".
            If sNombre.ToLower = "tipos_encargantes" Then sNombre = "Tipos_Promotores"
            If sNombre.ToLower = "tipos_wizard_fases" Then sNombre = "Tipos_Fases"
            Return sNombre

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns a lookup table with the texts of one language merged in. The incoming name is mapped
    ''' first. If both &lt;name&gt; and &lt;name&gt;_idiomas exist, the join column is taken from
    ''' the language table's primary key and the joined query runs. If only the base table exists,
    ''' GetTablaTipos is used instead. If neither exists, the DataSet stays empty. The result table
    ''' is finally renamed through MapeoSalidaTablasSimples.
    ''' </summary>
    Public Function GetTablaTiposConIdioma(ByVal sNombreTabla As String, ByVal bDescartarDadosBaja As Boolean, ByVal iIdioma As Byte) As DataSet
        Dim dbCmd As IDbCommand = Nothing, dbCmd1 As IDbCommand = Nothing, dbCmd2 As IDbCommand = Nothing
        Dim dSetConsulta As New DataSet
        Dim sNombreJoin As String = ""

        Dim dTableTipos As DataTable

        Try

            sNombreTabla = MapeoEntradaTablasSimples(sNombreTabla)

            dbCmd1 = Database("DBCentral").NewCommand("select name from sys.tables where name='" & Replace(sNombreTabla, "'", "''") & "'")
            dbCmd2 = Database("DBCentral").NewCommand("select name from sys.tables where name='" & Replace(sNombreTabla, "'", "''") & "_idiomas'")

            ' AndAlso skips the _idiomas existence query when the base table is already missing.
            If Database("DBCentral").GetScalarFromQuery(dbCmd1) <> "" AndAlso Database("DBCentral").GetScalarFromQuery(dbCmd2) <> "" Then
                dbCmd = dbCmdSelectTablaTipos(sNombreTabla & "_idiomas", "", False, "Id_Idioma=0")
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreTabla & "_idiomas")

                'Columnas que conforman la clave primaria de la tabla de tipos multilenguage
                For Each columnaJoin As DataColumn In dSetConsulta.Tables(sNombreTabla & "_idiomas").Columns
                    ' Same rule as in DameNombreEnTablaDeIdioma: the join column is the key column
                    ' that is not id_idioma, and the last such column wins.
                    If Array.IndexOf(dSetConsulta.Tables(sNombreTabla & "_idiomas").PrimaryKey, columnaJoin) <> -1 Then
                        If columnaJoin.ColumnName.ToLower <> "id_idioma" Then sNombreJoin = columnaJoin.ColumnName
                    End If
                Next
                ' The probe table has served its purpose, so it is removed. The returned DataSet
                ' then holds only the result table.
                dSetConsulta.Tables.Remove(sNombreTabla & "_idiomas")
                dSetConsulta.AcceptChanges()

                'Filtra por idioma, en la tabla normal y en la de idiomas, y puede haber más de 1 elemento por línea de tipo
                dbCmd = dbCmdSelectTablaTiposConIdioma(sNombreTabla, sNombreJoin, bDescartarDadosBaja, iIdioma)

                Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreTabla)

                ' The loop below walks the columns of this copy while removing columns from the
                ' original. Removing columns from the collection being enumerated would break the
                ' For Each.
                dTableTipos = dSetConsulta.Tables(sNombreTabla).Copy

                ' Columns.Remove throws for a column that is part of the primary key, so the key
                ' is cleared before any removal.
                dSetConsulta.Tables(sNombreTabla).PrimaryKey = Nothing

                For Each columna As DataColumn In dTableTipos.Columns
                    If columna.ColumnName.ToLower.Contains("ultima_modificacion_") Then
                        dSetConsulta.Tables(sNombreTabla).Columns.Remove(columna.ColumnName)
                    End If
                    If columna.ColumnName.ToLower = "fecha_final" Then
                        dSetConsulta.Tables(sNombreTabla).Columns.Remove(columna.ColumnName)
                    End If
                    If columna.ColumnName.ToLower = "fecha_inicial" Then
                        dSetConsulta.Tables(sNombreTabla).Columns.Remove(columna.ColumnName)
                    End If
                    ' When SELECT * over the join returns the join column twice, ADO.NET renames
                    ' the second copy by appending "1"; for example id_tipo_profesional becomes
                    ' id_tipo_profesional1. That duplicate is dropped here.
                    If columna.ColumnName.ToLower = sNombreJoin.ToLower & "1" Then
                        dSetConsulta.Tables(sNombreTabla).Columns.Remove(columna.ColumnName)
                    End If
                Next
                dSetConsulta.AcceptChanges()
            Else
                ' Only the base table exists, so the existence query runs again and the table is
                ' read without language texts.
                If Database("DBCentral").GetScalarFromQuery(dbCmd1) <> "" Then
                    dSetConsulta = GetTablaTipos(sNombreTabla, bDescartarDadosBaja)
                End If
            End If

            ' Tables(name) returns Nothing when the table is absent, so an empty result is
            ' returned without a rename. Example: a request for "Tipos_Fases" is queried as
            ' tipos_wizard_fases and returned under the name "Tipos_Fases".
            If dSetConsulta IsNot Nothing AndAlso dSetConsulta.Tables(sNombreTabla) IsNot Nothing Then
                dSetConsulta.Tables(sNombreTabla).TableName = MapeoSalidaTablasSimples(sNombreTabla)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If dbCmd1 IsNot Nothing Then dbCmd1.Dispose()
            If dbCmd2 IsNot Nothing Then dbCmd2.Dispose()
        End Try
        Return dSetConsulta

    End Function

    ''' <summary>
    ''' Dispatches on sNombreMetodo without regard to case, while tables stored under sNombreMetodo
    ''' keep the caller's casing. The meaning and order of oParametros depend on the case, and
    ''' values are converted late-bound as they are used. An unknown key returns an empty DataSet.
    ''' The "infocarpeta" key with the wrong number of parameters returns Nothing.
    ''' </summary>
    Public Function GetTablaTiposEspecial(ByVal sNombreMetodo As String, ByVal ParamArray oParametros() As Object) As DataSet
        Dim dbCmd As IDbCommand = Nothing
        Dim dSetConsulta As DataSet

        Try
            dSetConsulta = New DataSet
            Dim sNombreClave As String = sNombreMetodo.ToLower

            Select Case sNombreClave
                Case "areasgeograficaspaises"
                    dbCmd = sQuerySelectAreasGeograficas(2, 1, -1)
                    Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreMetodo)

                Case "areasgeograficasautonomias"
                    ' The autonomy, province and council levels each take the parent area id from
                    ' oParametros(0), converted with CInt. The country level above passes -1
                    ' instead.
                    dbCmd = sQuerySelectAreasGeograficas(2, 2, CInt(oParametros(0)))
                    Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreMetodo)
                Case "areasgeograficasprovincias"
                    dbCmd = sQuerySelectAreasGeograficas(2, 3, CInt(oParametros(0)))
                    Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreMetodo)

                Case "areasgeograficasconcellos"
                    dbCmd = sQuerySelectAreasGeograficas(2, 4, CInt(oParametros(0)))
                    Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreMetodo)
                Case "gruposraiz"
                    ' oParametros(0) is the language. If the lookup table does not exist, no table
                    ' of that name is returned, so the rename throws and ends in a
                    ' LogSavedException. The same applies to the other renaming cases.
                    dSetConsulta = GetTablaTiposConIdioma("Tipos_Wizard_Grupos_Raiz", True, oParametros(0))
                    dSetConsulta.Tables("Tipos_Wizard_Grupos_Raiz").TableName = "GruposRaiz"
                Case "tramites"
                    dSetConsulta = GetTablaTiposConIdioma("TIPOS_Documentos_VisadoTramite", True, oParametros(0))
                    ' The column is renamed before the table, because the table can only be found
                    ' under its original name until the next line runs.
                    dSetConsulta.Tables("TIPOS_Documentos_VisadoTramite").Columns("Id_Visado_Tramite").ColumnName = "Id_Tipo_Tramite"
                    dSetConsulta.Tables("TIPOS_Documentos_VisadoTramite").TableName = "Tipos_Trabajos_Tramites"
                Case "grupostematicos"
                    'Se devuelven grupos temáticos que admitan como Parámetros: - Si aceptan Autorizaciones-Solicitudes de Licencias Municipales para Ocupación del espacio público-. 
                    'Si, Sí y Puntualmente; y - Grupos temáticos que son activos.
                    dbCmd = sQueryTiposGruposTematicosSegunGrupoRaiz(oParametros(0), oParametros(1))
                    Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreMetodo)

                Case "autorizacionmunicipalsegungrupotematico"
                    'Se devuelve un grupo de Autorizaciones Relacionadas para un determinado Grupo Temático y para un Grupo Raíz
                    dbCmd = sQueryTiposAutorizacionMunicipalSegunGrupoTematico(oParametros(1), oParametros(0))
                    Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreMetodo)
                    dSetConsulta.Tables(sNombreMetodo).TableName = "Tipos_Autorizacion_Municipal"


                ' - identificación del trabajo, parámetro personalizado indicando el identificador del trabajo; 
                ' - documentación de la carpeta con los documentos que se deban presentar junto con el Proyecto de Autorizaciones municipales para Ocupación del espacio público.
                Case "fasestrabajos"
                    'Se devuelve un grupo de Autorizaciones Relacionadas para un determinado Grupo Temático y para un Grupo Raíz
                    dbCmd = sQueryTiposAutorizacionMunicipalGruposTematicosDocumentos(oParametros(0), oParametros(1), oParametros(2))
                    Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreMetodo)

                    ' A column added without a type is a String column. Rows that pass
                    ' CompruebaEsDocumentoTipoCertificadoFinalObra get 1 in Solo_Nuevos, and all
                    ' other rows keep DBNull.
                    dSetConsulta.Tables(0).Columns.Add("Solo_Nuevos")
                    For Each drFila As DataRow In dSetConsulta.Tables(0).Rows
                        If CompruebaEsDocumentoTipoCertificadoFinalObra(drFila("id_tipo_trabajo")) Then
                            drFila("solo_nuevos") = 1
                        End If
                    Next
                    dSetConsulta.Tables(0).AcceptChanges()

                Case "infocarpeta"
                    ' Four parameters request the current structure. Six go straight to the
                    ' private GetInfoCarpetasTrabajo in its own order, with documentation as the
                    ' fifth parameter and documentary group as the sixth; the public
                    ' GetInfoCarpetaTrabajo takes these two the other way round.
                    If oParametros.Length = 4 Then
                        dSetConsulta = GetInfoCarpetasTrabajoActuales(oParametros(0), oParametros(1), oParametros(2), oParametros(3))
                    ElseIf oParametros.Length = 6 Then
                        dSetConsulta = GetInfoCarpetasTrabajo(oParametros(0), oParametros(1), oParametros(2), oParametros(3), oParametros(4), oParametros(5))
                    Else

                        dSetConsulta = Nothing
                    End If
                Case "tipos_trabajos_funciones"
                    dbCmd = sQuerySelectFuncionesActuales(oParametros(0), "", oParametros(1))
                    ' The result is stored as Tipos_Trabajos_Tunciones, the same table name the
                    ' funcionesseguntipoencomenda case fills.
                    Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, "Tipos_Trabajos_Tunciones")

                Case "funcionesseguntipoencomenda"
                    'Parámetros: TipoTrabajo (En cuyo caso oParametros(0) es un IdTipoTrabajo),
                    '            TipoEncomenda (Obligatorio)
                    '            TipoTrabajoTieneModificados (Obligatorio, Para conoce si el trabajo se va a usar en la presentación de una modificación)
                    '            y las funciones resultado de la consulta a BBDD
                    If oParametros(3) = 1 Then

                        ' A fourth parameter of 1 marks a work used for a modification. In that
                        ' case the functions are read with an empty id list and 1 as the third
                        ' argument, and the commission type is not consulted.
                        dbCmd = sQuerySelectFuncionesActuales(oParametros(0), "", 1)
                        Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, "Tipos_Trabajos_Tunciones")
                    Else
                        ' Two steps: first the Funciones_Permitidas text for the commission type,
                        ' then the functions filtered by that text. Tables(0) is the helper table
                        ' because the DataSet started empty. With no helper row, no functions
                        ' table is produced. The helper table is removed in both cases.
                        dbCmd = sQuerySelectFuncionesActualesSegunTipoEncomenda(oParametros(1), oParametros(2))
                        Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreMetodo)
                        If dSetConsulta.Tables(sNombreMetodo).Rows.Count > 0 Then
                            Dim sIdFunciones As String
                            sIdFunciones = IIf(dSetConsulta.Tables(0).Rows(0)("Funciones_Permitidas") Is DBNull.Value, "", dSetConsulta.Tables(0).Rows(0)("Funciones_Permitidas"))
                            dbCmd = sQuerySelectFuncionesActuales(oParametros(0), sIdFunciones, 0)
                            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, "Tipos_Trabajos_Tunciones")
                        End If
                        dSetConsulta.Tables.Remove(sNombreMetodo)
                    End If
                Case "tipos_estados_trabajos"
                    ' Built in memory rather than read from the database. Id_Estado is typed Int32
                    ' and the two text columns are Strings. WebCeFormateaEstadosTrabajo fills the
                    ' rows, and a copy of the table is placed in the result.
                    Dim dtTablaEstados As New DataTable("Tipos_Estados_Trabajos")

                    dtTablaEstados.Columns.Add("Id_Estado", Type.GetType("System.Int32"))
                    dtTablaEstados.Columns.Add("Estado")
                    dtTablaEstados.Columns.Add("Descripcion")

                    WebCeFormateaEstadosTrabajo(dtTablaEstados, oParametros(0))
                    dSetConsulta.Tables.Add(dtTablaEstados.Copy)

                Case "tipos_trabajos_usos_edificacion"
                    dbCmd = sQuerySelectTiposTrabajosUsosEdificacionActuales(oParametros(0), oParametros(1))
                    Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreMetodo)

                    'Para hacer match directamente entre el nombre del Campo de superficies para el Uso de Edificaciones y el Uso,
                    'se guarda una columna con los valores correspondientes
                    dSetConsulta.Tables("tipos_trabajos_usos_edificacion").Columns.Add("Campo_Vinculado_Superficie")

                    ' Maps each use id to the name of the matching surface field, so callers can
                    ' pair a use with its surface column directly. Example: id_tipo_uso 3 gives
                    ' Superficie_Uso_Aparcamiento. Ids outside 1 to 11 leave the column DBNull.
                    For Each drFila As DataRow In dSetConsulta.Tables("tipos_trabajos_usos_edificacion").Rows
                        Select Case drFila("id_tipo_uso")
                            Case 1
                                drFila("Campo_Vinculado_Superficie") = "Superficie_Uso_Envolvente_Muros"
                            Case 2
                                drFila("Campo_Vinculado_Superficie") = "Superficie_Uso_Vivienda_Colectiva"
                            Case 3
                                drFila("Campo_Vinculado_Superficie") = "Superficie_Uso_Aparcamiento"
                            Case 4
                                drFila("Campo_Vinculado_Superficie") = "Superficie_Uso_Publica_Concurrencia"
                            Case 5
                                drFila("Campo_Vinculado_Superficie") = "Superficie_Uso_Sanitario"
                            Case 6
                                drFila("Campo_Vinculado_Superficie") = "Superficie_Uso_Administrativo"
                            Case 7
                                drFila("Campo_Vinculado_Superficie") = "Superficie_Uso_Comercial"
                            Case 8
                                drFila("Campo_Vinculado_Superficie") = "Superficie_Uso_Docente"
                            Case 9
                                drFila("Campo_Vinculado_Superficie") = "Superficie_Uso_Residencial_Publico"
                            Case 10
                                drFila("Campo_Vinculado_Superficie") = "Superficie_Uso_Industrial_No_Asimilable"
                            Case 11
                                drFila("Campo_Vinculado_Superficie") = "Superficie_Uso_Vivienda_Unifamiliar"
                        End Select
                    Next

                Case "tipos_acciones"
                    dbCmd = sQuerySelectTiposAcciones(oParametros(0))
                    Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetConsulta, sNombreMetodo)

                Case "tipos_baremacion_plantas"
                    dSetConsulta = GetTablaTiposConIdioma("TIPOS_Baremacion_Plantas", True, oParametros(0))
                    dSetConsulta.Tables("TIPOS_Baremacion_Plantas").TableName = "Tipos_Plantas"

                Case "tipos_trabajos_usos_planeamientourbanismo"
                    ' Reads the intervals whose id_parametro is 187 (the filter text is "
                    ' id_parametro = 187") and reshapes them into a list of characteristic uses.
                    Me.DameTabla(dSetConsulta, "TIPOS_Baremacion_OtrosTrabajos_Parametros_Intervalos", " id_parametro = " & CByte(187).ToString)
                    dSetConsulta.Tables("TIPOS_Baremacion_OtrosTrabajos_Parametros_Intervalos").TableName = sNombreMetodo
                    dSetConsulta.Tables(sNombreMetodo).PrimaryKey = Nothing
                    Utilities.DeleteColumnsFromTable(dSetConsulta.Tables(sNombreMetodo), "valor", "Concepto")
                    dSetConsulta.Tables(sNombreMetodo).Columns("concepto").ColumnName = "Uso_Caracteristico"


                    ' A Byte id column is added and moved to the first position, then the loop
                    ' numbers the rows 1, 2, 3 and so on in row order. A 256th row would exceed
                    ' the Byte range and throw an OverflowException.
                    dSetConsulta.Tables(sNombreMetodo).Columns.Add("Id_Uso_Caracteristico", Type.GetType("System.Byte"))
                    dSetConsulta.Tables(sNombreMetodo).Columns("Id_Uso_Caracteristico").SetOrdinal(0)
                    dSetConsulta.Tables(sNombreMetodo).AcceptChanges()
                    Dim iCodigoUsoCaracteristico As Byte
                    For Each drFila As DataRow In dSetConsulta.Tables(sNombreMetodo).Rows
                        drFila("Id_Uso_Caracteristico") = (iCodigoUsoCaracteristico + 1)
                        iCodigoUsoCaracteristico += 1
                    Next

                Case "tipos_datos_tecnicos"
                    ' Fixed list of price calculation types, in one of two wordings.
                    ' oParametros(0) = 1 selects the first wording and any other value the second.
                    ' The ids 0 to 4 and -1 to -3 are the same in both.
                    Dim dtTablaTipos As New DataTable("TiposCalculoPrecio")
                    dtTablaTipos.Columns.Add("Id_Tipo_Calculo", Type.GetType("System.Int16"))
                    dtTablaTipos.Columns.Add("Nombre")
                    If oParametros(0) = 1 Then
                        dtTablaTipos.Rows.Add(0, "Guia-Fijo")
                        dtTablaTipos.Rows.Add(1, "Guia-Variable-Edificación-Obras ordinarias")
                        dtTablaTipos.Rows.Add(2, "Guia-Variable-Demolición")
                        dtTablaTipos.Rows.Add(3, "Guia-Variable-Urbanización")
                        dtTablaTipos.Rows.Add(4, "Guia-Variable-Planeamiento")
                        dtTablaTipos.Rows.Add(-1, "Manual Cálculo Complejidad")
                        dtTablaTipos.Rows.Add(-2, "Baremo-Edificación")
                        dtTablaTipos.Rows.Add(-3, "Baremo-Otros Trabajos")
                    Else
                        dtTablaTipos.Rows.Add(0, "Guia-Fixo")
                        dtTablaTipos.Rows.Add(1, "Guia-Variable-Edificación-Obras ordinarias")
                        dtTablaTipos.Rows.Add(2, "Guia-Variable-Derrubas")
                        dtTablaTipos.Rows.Add(3, "Guia-Variable-Urbanización")
                        dtTablaTipos.Rows.Add(4, "Guia-Variable-Planeamento")
                        dtTablaTipos.Rows.Add(-1, "Manual Cálculo Complexidade")
                        dtTablaTipos.Rows.Add(-2, "Baremo-Edificación")
                        dtTablaTipos.Rows.Add(-3, "Baremo-Otros Trabajos")
                    End If
                    dSetConsulta.Tables.Add(dtTablaTipos.Copy)

                Case "tipos_otros_agentes"
                    'Tipos_Profesionales -> Tipos_Profesionales_Idiomas
                    '   id_tipo_profesional
                    dSetConsulta = GetTablaTiposConIdioma("TIPOS_profesionales", True, oParametros(0))
                    ' Professional types are returned as other agents: the key column and the
                    ' table are both renamed to the names callers expect.
                    dSetConsulta.Tables("TIPOS_profesionales").Columns("id_tipo_profesional").ColumnName = "Id_Tipo_Agente"
                    dSetConsulta.Tables("TIPOS_profesionales").TableName = "Tipos_Otros_Agentes"

                Case "simple"
                    ' Generic case: oParametros(0) is the table name and oParametros(1) the
                    ' language, with retired rows discarded when the table has a fecha_final
                    ' column.
                    dSetConsulta = GetTablaTiposConIdioma(oParametros(0), True, oParametros(1))

            End Select
            Return dSetConsulta

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Requests the whole current structure: passing 0 for both documentation and documentary group
    ''' makes GetInfoCarpetasTrabajo look up the work's current group and build every root folder
    ''' with its children.
    ''' </summary>
    Public Function GetInfoCarpetasTrabajoActuales(ByVal iIdTipoTrabajo As Integer, ByVal iTipoTramite As Constantes.tiposTramite, ByVal iTrabajoEsModificado As Byte, ByVal iIdIdioma As Byte) As DataSet
        Try
            Return GetInfoCarpetasTrabajo(iIdTipoTrabajo, iTipoTramite, iTrabajoEsModificado, iIdIdioma, 0, 0)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' The private method takes documentation before documentary group, so the two ids are passed
    ''' in the opposite order from this method's own parameters.
    ''' </summary>
    Public Function GetInfoCarpetaTrabajo(ByVal iIdTipoTrabajo As Integer, ByVal iTipoTramite As Constantes.tiposTramite, ByVal iTrabajoEsModificado As Byte, ByVal iIdIdioma As Byte, ByVal iIdGrupoDocumental As Integer, ByVal iIdDocumentacion As Integer) As DataSet
        Try
            Return GetInfoCarpetasTrabajo(iIdTipoTrabajo, iTipoTramite, iTrabajoEsModificado, iIdIdioma, iIdDocumentacion, iIdGrupoDocumental)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Builds the "Carpetas" table for a type of work. First it loads the group, the documentation,
    ''' the language texts and the signing functions into dSetConsultaTipos. Then it walks the root
    ''' entries of the group in OrdenInt order, adding a row for each one and, when the whole
    ''' structure is requested, a row for each direct child. When nothing matches, a single
    ''' placeholder row is returned instead. The result DataSet holds only that table.
    ''' </summary>
    Private Function GetInfoCarpetasTrabajo(ByVal iIdTipoTrabajo As Integer, ByVal iTipoTramite As Constantes.tiposTramite, ByVal iTrabajoEsModificado As Byte, ByVal iIdIdioma As Byte, ByVal iIdDocumentacionEnEstructura As Integer, ByVal iIdGrupoDocumentalEnEstructura As Integer) As DataSet

        Dim iIdGrupoDocumental, iTotalElementos, iIdDocumentacion As Integer
        Dim dbCmd As IDbCommand = Nothing
        Dim dSetConsulta As New DataSet
        Dim dSetConsultaTipos As New DataSet
        Dim dRowGruposDocumentales, dRowDocumentos, drEstructura, drFilaCarpeta As DataRow
        Dim aDocumentos, aGruposDocumentales As DataRow()
        Dim sFiltro, sNombreCarpeta, sDescripcionCarpeta, sFirmasRequeridas, sIdentificadoresFunciones,
        sEpigrafeCarpeta As String

        Dim sPrefijosNombreArchivo As String = ""
        Dim dtCarpeta As DataTable

        Try

            'Recuperar los grupos documentales que se usarán para la fase de visado en la construcción de la estructura de carpetas
            '******************************************************************************************************************************************

            'Obtener ID de grupo documental asociado a este trabajo, en caso de que no se pase grupo documental como parámetro, se busca en tipos_documentos_grupos_documentales
            If iIdGrupoDocumentalEnEstructura = 0 Then
                ' With no group given, the group is taken from the current link (Fecha_final null,
                ' no Modalidad_presentacion) between the document type and a group. With a group
                ' given, that exact link is read and its dates are not checked.
                sFiltro = "Fecha_final Is null And Modalidad_presentacion Is null And id_tipo_documento=" & iIdTipoTrabajo
            Else
                sFiltro = "id_tipo_documento=" & iIdTipoTrabajo & " And id_grupo_documental=" & iIdGrupoDocumentalEnEstructura
            End If

            DameTabla(dSetConsultaTipos, "Tipos_Documentos_Grupos_Documentales", sFiltro)

            If iIdGrupoDocumentalEnEstructura = 0 Then
                If dSetConsultaTipos.Tables("Tipos_Documentos_Grupos_Documentales").Rows.Count > 0 Then
                    ' Only the first matching row is used. With no rows, iIdGrupoDocumental stays
                    ' 0 and the later filters look for group 0.
                    iIdGrupoDocumental = dSetConsultaTipos.Tables("Tipos_Documentos_Grupos_Documentales").Rows(0)("Id_Grupo_Documental")
                End If
            End If

            'Recuperar la documentación vinculada con el grupo documental del trabajo
            If iIdGrupoDocumentalEnEstructura = 0 Then
                ' When the caller names the group, its documentation is read without the
                ' Fecha_final restriction.
                sFiltro = "Fecha_final Is null And id_grupo_documental= " & iIdGrupoDocumental.ToString
            Else
                sFiltro = "id_grupo_documental= " & iIdGrupoDocumentalEnEstructura.ToString
            End If


            DameTabla(dSetConsultaTipos, "Tipos_Grupos_Documentales_Documentacion", sFiltro)


            'Recuperar descripciones y nombres de los objetos de la documentación
            DameTablaEnIdioma(dSetConsultaTipos, "Tipos_Documentacion", "id_Documentacion", iIdIdioma, "")

            'Recuperar nombres, descripciones de carpetas y epígrafes
            If iIdGrupoDocumentalEnEstructura = 0 Then
                sFiltro = "id_grupo_documental= " & iIdGrupoDocumental.ToString & " And id_idioma=" & iIdIdioma.ToString
            Else
                sFiltro = "id_grupo_documental= " & iIdGrupoDocumentalEnEstructura.ToString & " And id_idioma=" & iIdIdioma.ToString
            End If

            ' Holds the folder descriptions, epigraphs and override names for this group in the
            ' requested language; DameNombreDocumentacion reads it by this exact table name.
            DameTabla(dSetConsultaTipos, "Tipos_Grupos_Documentales_Documentacion_idiomas", sFiltro)

            'Recuperar las funciones que deben firmar la carpeta, recuperar tanto las de grupo documental y trabajo modificado como las de grupo documental y no dependiendo de si es modificado o no
            'aunque en caso de que la carpeta no sea no-aplicado-en-modificados en modificaciones se reflejarán los requerimientos de la función respecto a la versión inicial del trabajo

            Me.DameTablaSelect(dSetConsultaTipos, "Tipos_Grupos_Documentales_Documentacion_Funciones", sQueryTiposDocumentacionFunciones(IIf(iIdGrupoDocumental > 0, iIdGrupoDocumental, iIdGrupoDocumentalEnEstructura), iTrabajoEsModificado, iIdIdioma))

            ' Loading both function tables here, into the shared DataSet, lets
            ' GetFirmasRequeridasCarpeta read them directly; it only queries the database itself
            ' when it is passed Nothing. The IIf above takes the looked-up group when there is
            ' one, otherwise the group that was passed in.
            Me.DameTabla(dSetConsultaTipos, "TIPOS_Documentos_Funciones_Colegiados_Idiomas", "id_idioma=" & iIdIdioma.ToString)
            ' OrdenInt holds an integer copy of Orden so that the sort below puts 2 before 10 even
            ' when Orden holds text. The existence check keeps the column from being added twice.
            If dSetConsultaTipos.Tables("Tipos_Grupos_Documentales_Documentacion").Columns("OrdenInt") Is Nothing Then
                dSetConsultaTipos.Tables("Tipos_Grupos_Documentales_Documentacion").Columns.Add("OrdenInt", Type.GetType("System.Int32"))
                For Each drDocumentacion As DataRow In dSetConsultaTipos.Tables("Tipos_Grupos_Documentales_Documentacion").Rows
                    drDocumentacion("OrdenInt") = CInt(drDocumentacion("Orden"))
                Next
            End If

            If iIdDocumentacionEnEstructura = 0 Then
                ' Whole structure: current root entries of the group, with no parent and excluding
                ' id -1. A single folder: only that documentation id, where the current-row
                ' condition applies only when the group was looked up rather than given.
                sFiltro = "Fecha_Final Is NULL And Id_Documentacion_Padre Is NULL And id_documentacion<>-1 And Id_Grupo_Documental = " & IIf(iIdGrupoDocumental > 0, iIdGrupoDocumental, iIdGrupoDocumentalEnEstructura)

            Else
                If iIdGrupoDocumentalEnEstructura = 0 Then
                    sFiltro = "Fecha_Final Is NULL  And id_documentacion= " & iIdDocumentacionEnEstructura.ToString & " And Id_Grupo_Documental = " & iIdGrupoDocumental.ToString
                Else
                    sFiltro = "id_documentacion= " & iIdDocumentacionEnEstructura.ToString & " And Id_Grupo_Documental = " & iIdGrupoDocumentalEnEstructura.ToString
                End If
            End If


            ' Sorting on OrdenInt sets the order in which folders are added to the result.
            aGruposDocumentales = dSetConsultaTipos.Tables("Tipos_Grupos_Documentales_Documentacion").Select(sFiltro, "OrdenInt")

            'Recorrer los grupos documentales recuperados de BBDD
            iIdGrupoDocumental = IIf(iIdGrupoDocumental > 0, iIdGrupoDocumental, iIdGrupoDocumentalEnEstructura)

            ' Columns added without a type are String columns, so every value written into this
            ' table is stored as text.
            dtCarpeta = New DataTable("Carpetas")

            dtCarpeta.Columns.Add("Id_Grupo_Documental")
            dtCarpeta.Columns.Add("Id_Documentacion")
            dtCarpeta.Columns.Add("Orden")
            dtCarpeta.Columns.Add("Id_Documentacion_Padre")
            dtCarpeta.Columns.Add("Nivel_Documentacion")
            dtCarpeta.Columns.Add("Nombre")
            dtCarpeta.Columns.Add("Firmas_Requeridas")
            dtCarpeta.Columns.Add("Aclaraciones")
            dtCarpeta.Columns.Add("Carpeta_Contraida")
            dtCarpeta.Columns.Add("Permite_Anexar_Archivos")
            dtCarpeta.Columns.Add("Archivo_Requerido")
            dtCarpeta.Columns.Add("Permitir_Archivos_Protegidos")
            dtCarpeta.Columns.Add("Permitir_Archivos_No_Firmados")
            dtCarpeta.Columns.Add("Numero_Maximo_Archivos_Permitidos")
            dtCarpeta.Columns.Add("Proporcion_Tamanho_Maximo_Archivos")
            dtCarpeta.Columns.Add("Epigrafe")
            dtCarpeta.Columns.Add("Prefijos_Nombre_Archivo")
            dtCarpeta.PrimaryKey = New DataColumn() {dtCarpeta.Columns("Id_Grupo_Documental")}
            ' This second assignment replaces the first key, so Id_Documentacion alone is the key.
            ' A documentation id that appears twice throws a ConstraintException when its row is
            ' added, and the call ends in a LogSavedException.
            dtCarpeta.PrimaryKey = New DataColumn() {dtCarpeta.Columns("Id_Documentacion")}

            If aGruposDocumentales.Length > 0 Then
                For Each drEstructura In aGruposDocumentales
                    iIdDocumentacion = drEstructura("Id_Documentacion")

                    sFiltro = "Id_Documentacion = " & iIdDocumentacion

                    ' A folder is created only when the documentation has a current row in the
                    ' requested language in the joined Tipos_Documentacion table. Otherwise the
                    ' entry and all its children are skipped.
                    If dSetConsultaTipos.Tables("Tipos_Documentacion").Select(sFiltro).Length > 0 Then

                        sNombreCarpeta = DameNombreDocumentacion(dSetConsultaTipos, iIdDocumentacion, iIdGrupoDocumental, iIdIdioma)

                        sFiltro = "Id_Documentacion = " & iIdDocumentacion &
                                " And Id_Grupo_Documental = " & iIdGrupoDocumental &
                                " And id_idioma=" & iIdIdioma.ToString

                        sDescripcionCarpeta = ""
                        sEpigrafeCarpeta = ""
                        sPrefijosNombreArchivo = ""
                        ' Lookup failures are deliberately ignored here. The description, epigraph
                        ' and prefix keep whatever values were read before the failure; for
                        ' example, with no language row for the folder, all three stay empty.
                        Try

                            Dim dRowCarpeta As DataRow = dSetConsultaTipos.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(sFiltro)(0)
                            sDescripcionCarpeta = dRowCarpeta("Descripcion_Contenido_Carpeta")
                            If dRowCarpeta("Epigrafe") IsNot DBNull.Value Then
                                sEpigrafeCarpeta = dRowCarpeta("Epigrafe")
                            End If

                            'Prefijos del nombre con el que se guarda el archivo en documentación
                            sFiltro = "Id_Documentacion = " & iIdDocumentacion
                            sPrefijosNombreArchivo = dSetConsultaTipos.Tables("Tipos_Documentacion").Select(sFiltro)(0)("prefijos_nombre_archivo")
                        Catch : End Try

                        sFirmasRequeridas = ""
                        ' The shared DataSet is passed in so the signing functions are read from
                        ' the tables loaded above.
                        sFirmasRequeridas = GetFirmasRequeridasCarpeta(iIdGrupoDocumental, iIdDocumentacion, iTrabajoEsModificado, iIdIdioma, dSetConsultaTipos)

                        dRowDocumentos = dtCarpeta.NewRow
                        dRowDocumentos("Id_Grupo_Documental") = iIdGrupoDocumental
                        dRowDocumentos("Id_Documentacion") = iIdDocumentacion
                        dRowDocumentos("Orden") = drEstructura("Orden")
                        dRowDocumentos("Id_Documentacion_Padre") = drEstructura("id_documentacion_padre")
                        dRowDocumentos("Nivel_Documentacion") = drEstructura("Nivel_Documentacion")
                        dRowDocumentos("Carpeta_Contraida") = drEstructura("Carpeta_Contraida")
                        dRowDocumentos("Nombre") = sNombreCarpeta
                        dRowDocumentos("Firmas_Requeridas") = sFirmasRequeridas
                        dRowDocumentos("Aclaraciones") = sDescripcionCarpeta
                        dRowDocumentos("Epigrafe") = sEpigrafeCarpeta
                        dRowDocumentos("Prefijos_Nombre_Archivo") = sPrefijosNombreArchivo
                        dRowDocumentos("Permite_Anexar_Archivos") = drEstructura("Permite_Anexar_Archivos")
                        ' Files are never required for a modified work or for a Registro trámite;
                        ' in every other case the stored Archivo_Requerido value is used.
                        dRowDocumentos("Archivo_Requerido") = IIf(iTrabajoEsModificado = 1 Or iTipoTramite = Constantes.tiposTramite.Registro, 0, drEstructura("Archivo_Requerido"))
                        dRowDocumentos("Permitir_Archivos_Protegidos") = drEstructura("Permitir_Archivos_Protegidos")
                        dRowDocumentos("Permitir_Archivos_No_Firmados") = drEstructura("Permitir_Archivos_No_Firmados")
                        dRowDocumentos("Numero_Maximo_Archivos_Permitidos") = drEstructura("Numero_Maximo_Archivos_Permitidos")
                        dRowDocumentos("Proporcion_Tamanho_Maximo_Archivos") = drEstructura("Proporcion_Tamanho_Maximo_Archivos")

                        dtCarpeta.Rows.Add(dRowDocumentos)
                    Else
                        Continue For
                    End If

                    'Añadir las hijas
                    sFiltro = "Fecha_Final Is NULL And Id_Documentacion_Padre = " & drEstructura("Id_Documentacion") & " And Id_Grupo_Documental = " & iIdGrupoDocumental

                    ' Only direct, current children of this root in the same group are read;
                    ' deeper levels are not walked by this loop.
                    aDocumentos = dSetConsultaTipos.Tables("Tipos_Grupos_Documentales_Documentacion").Select(sFiltro)

                    ' Children are added only when the whole structure was requested; a
                    ' single-folder request returns just that folder.
                    If iIdDocumentacionEnEstructura = 0 Then
                        For Each drFilaRecursiva As DataRow In aDocumentos

                            iIdDocumentacion = drFilaRecursiva("Id_Documentacion")

                            sFiltro = "Id_Documentacion = " & iIdDocumentacion & " And id_idioma=" & iIdIdioma.ToString

                            If dSetConsultaTipos.Tables("Tipos_Documentacion").Select(sFiltro).Length > 0 Then
                                sNombreCarpeta = DameNombreDocumentacion(dSetConsultaTipos, iIdDocumentacion, iIdGrupoDocumental, iIdIdioma)

                                sFiltro = "Id_Documentacion = " & iIdDocumentacion &
                                        " And Id_Grupo_Documental = " & iIdGrupoDocumental &
                                        " And id_idioma=" & iIdIdioma.ToString

                                sDescripcionCarpeta = ""
                                sEpigrafeCarpeta = ""
                                sPrefijosNombreArchivo = ""
                                Try

                                    sDescripcionCarpeta = dSetConsultaTipos.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(sFiltro)(0)("Descripcion_Contenido_Carpeta")
                                    If dSetConsultaTipos.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(sFiltro)(0)("Epigrafe") IsNot DBNull.Value Then
                                        sEpigrafeCarpeta = dSetConsultaTipos.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(sFiltro)(0)("Epigrafe")
                                    End If

                                    'Prefijos del nombre con el que se guarda el archivo en documentación
                                    sFiltro = "Id_Documentacion = " & iIdDocumentacion
                                    sPrefijosNombreArchivo = dSetConsultaTipos.Tables("Tipos_Documentacion").Select(sFiltro)(0)("prefijos_nombre_archivo")
                                Catch : End Try

                                sFirmasRequeridas = ""
                                sFirmasRequeridas = GetFirmasRequeridasCarpeta(iIdGrupoDocumental, iIdDocumentacion, iTrabajoEsModificado, iIdIdioma, dSetConsultaTipos)

                                dRowDocumentos = dtCarpeta.NewRow
                                dRowDocumentos("Id_Grupo_Documental") = iIdGrupoDocumental
                                dRowDocumentos("Id_Documentacion") = iIdDocumentacion
                                dRowDocumentos("Orden") = drFilaRecursiva("Orden")
                                dRowDocumentos("Id_Documentacion_Padre") = drFilaRecursiva("id_documentacion_padre")
                                dRowDocumentos("Nivel_Documentacion") = drFilaRecursiva("Nivel_Documentacion")
                                dRowDocumentos("Nombre") = sNombreCarpeta
                                dRowDocumentos("Firmas_Requeridas") = sFirmasRequeridas
                                dRowDocumentos("Aclaraciones") = sDescripcionCarpeta
                                dRowDocumentos("Permite_Anexar_Archivos") = drFilaRecursiva("Permite_Anexar_Archivos")
                                dRowDocumentos("Archivo_Requerido") = IIf(iTrabajoEsModificado = 1 Or iTipoTramite = Constantes.tiposTramite.Registro, 0, drFilaRecursiva("Archivo_Requerido"))
                                dRowDocumentos("Carpeta_Contraida") = drFilaRecursiva("Carpeta_Contraida")
                                dRowDocumentos("Permitir_Archivos_Protegidos") = drFilaRecursiva("Permitir_Archivos_Protegidos")
                                dRowDocumentos("Permitir_Archivos_No_Firmados") = drFilaRecursiva("Permitir_Archivos_No_Firmados")
                                dRowDocumentos("Numero_Maximo_Archivos_Permitidos") = drFilaRecursiva("Numero_Maximo_Archivos_Permitidos")
                                dRowDocumentos("Proporcion_Tamanho_Maximo_Archivos") = drFilaRecursiva("Proporcion_Tamanho_Maximo_Archivos")
                                dRowDocumentos("Epigrafe") = sEpigrafeCarpeta
                                dRowDocumentos("Prefijos_Nombre_Archivo") = sPrefijosNombreArchivo
                                dtCarpeta.Rows.Add(dRowDocumentos)
                            End If
                        Next
                    End If
                Next
            Else

                '201611 Caso de documento de que no requiere firmas Se distinguira porque no vendra en la tabla Tipos_Grupos_Documentales_Documentacion  para el grupo documental correspondiente
                dRowDocumentos = dtCarpeta.NewRow
                ' No matching entry: a single placeholder row with group -1 is returned. Its name
                ' comes from the full Tipos_Documentacion list, retired rows included, its
                ' clarification is that name wrapped in <p>, and its signature is "Autor". This
                ' also happens when the whole structure was requested but the group has no root
                ' entries, giving a row with documentation id 0.
                dRowDocumentos("Id_Grupo_Documental") = -1
                dRowDocumentos("Id_Documentacion") = iIdDocumentacionEnEstructura

                dRowDocumentos("Nombre") = DameNombreDocumentacion(Me.GetTablaTiposConIdioma("Tipos_Documentacion", False, iIdIdioma), iIdDocumentacionEnEstructura, -1, iIdIdioma)
                dRowDocumentos("Aclaraciones") = "<p>" & dRowDocumentos("Nombre") & "</p>"

                dRowDocumentos("Firmas_Requeridas") = "Autor"
                dtCarpeta.Rows.Add(dRowDocumentos)


            End If
            ' A copy of the table goes into the result, so the returned DataSet holds only
            ' "Carpetas".
            dSetConsulta.Tables.Add(dtCarpeta.Copy)
            Return dSetConsulta

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            dSetConsultaTipos = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Removes the audit columns and, if asked, the validity dates, then accepts changes. Column
    ''' lookup ignores case, so "ultima_modificacion_Fecha" matches either casing, but each named
    ''' column must exist or Remove throws.
    ''' </summary>
    Private Sub BorraColumnasAuditoria(ByRef dTable As DataTable, ByVal bBorrarFechasVigencia As Boolean)
        Try
            dTable.Columns.Remove("ultima_modificacion_Fecha")
            dTable.Columns.Remove("ultima_modificacion_usuario")
            If bBorrarFechasVigencia Then

                dTable.Columns.Remove("fecha_inicial")
                dTable.Columns.Remove("fecha_final")

            End If
            dTable.AcceptChanges()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The name is resolved in two steps. An override name in the group's language table
    ''' (Nombre_Documentacion_SobreEscrito) wins when it is not null. Otherwise the Nombre from
    ''' Tipos_Documentacion is used. With neither available, "" is returned. Either table may be
    ''' missing from dSetTipos; it is checked with Contains before use.
    ''' </summary>
    Private Function DameNombreDocumentacion(ByVal dSetTipos As DataSet, ByVal iIdDocumentacion As Integer, ByVal iIdGrupoDocumental As Integer, ByVal iIdIdioma As Byte) As String
        Dim aDocumentos As DataRow()
        Dim sFiltro, sNombre As String
        sNombre = ""

        Try
            If dSetTipos.Tables.Contains("Tipos_Grupos_Documentales_Documentacion_Idiomas") Then
                sFiltro = "Id_documentacion=" & iIdDocumentacion.ToString &
                          " And id_grupo_documental=" & iIdGrupoDocumental.ToString &
                          " And id_idioma = " & iIdIdioma.ToString
                aDocumentos = dSetTipos.Tables("Tipos_Grupos_Documentales_Documentacion_Idiomas").Select(sFiltro)
                If aDocumentos.Length > 0 Then
                    If Not aDocumentos(0)("Nombre_Documentacion_SobreEscrito") Is DBNull.Value Then

                        sNombre = aDocumentos(0)("Nombre_Documentacion_SobreEscrito")
                    End If
                End If
            End If
            If sNombre = "" And dSetTipos.Tables.Contains("Tipos_Documentacion") Then
                sFiltro = "Id_Documentacion = " & iIdDocumentacion.ToString

                aDocumentos = dSetTipos.Tables("Tipos_Documentacion").Select(sFiltro)
                If aDocumentos.Length > 0 Then
                    sNombre = aDocumentos(0)("Nombre")
                End If
            End If

            Return sNombre

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the Recurso_Imagen text for a documentation entry in a group. It returns "" when the
    ''' group is 0, when no row matches, or when the value is DBNull. The table name lookup in a
    ''' DataSet ignores case, so this casing still finds Tipos_Grupos_Documentales_Documentacion.
    ''' </summary>
    Private Function GetIndexRecursoImagenDeDocumentacionCarpeta(ByVal dSetTipos As DataSet, ByVal iIdDocumentacion As Integer, ByVal iIdGrupoDocumental As Integer) As String
        Dim sFiltro, sRecursoImagen As String
        Dim aDocumentos As DataRow()
        Dim iIndexRecurso As Integer = -1

        sRecursoImagen = ""
        Try
            If iIdGrupoDocumental <> 0 Then
                aDocumentos = dSetTipos.Tables("TIPOS_Grupos_documentales_Documentacion").Select("Id_Documentacion=" & iIdDocumentacion.ToString & " And Id_grupo_documental= " & iIdGrupoDocumental)
                If aDocumentos.GetLength(0) > 0 Then
                    If Not aDocumentos(0)("Recurso_Imagen") Is DBNull.Value Then
                        sRecursoImagen = aDocumentos(0)("Recurso_Imagen")

                    End If

                End If
            End If

            Return sRecursoImagen

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Adds seven fixed state rows with ids 0, 1, 11, 2, 3, 4 and 5, in that order. iIdioma = 1
    ''' selects the first wording of each description and any other value the second. States 2 and 4
    ''' take their Estado text from ResourcesPool for the given language. AcceptChanges leaves all
    ''' rows Unchanged.
    ''' </summary>
    Private Sub WebCeFormateaEstadosTrabajo(ByRef dTableEstados As DataTable, ByVal iIdioma As Byte)
        Try
            Dim drRowEstado As DataRow

            drRowEstado = dTableEstados.NewRow
            drRowEstado("Id_Estado") = 0
            drRowEstado("Estado") = "Borrador"
            If iIdioma = 1 Then
                drRowEstado("Descripcion") = "El estudio ha creado el trabajo, se ha generado una entrega donde anexar documentación."
            Else
                drRowEstado("Descripcion") = "O estudio creou o traballo, xerouse unha entrega onde anexar documentación."
            End If
            dTableEstados.Rows.Add(drRowEstado)

            drRowEstado = dTableEstados.NewRow
            drRowEstado("Id_Estado") = 1
            drRowEstado("Estado") = "Presentado"
            If iIdioma = 1 Then
                drRowEstado("Descripcion") = "El estudio ha cumplido con los requisitos de presentación y ha entregado el trabajo al TORTAFEN. El estudio no puede modificar el trabajo, la entrega está cerrada."
            Else
                drRowEstado("Descripcion") = "O estudio cumplíu cos requisitos de presentación e entregou o traballo ao TORTAFEN. O estudio non pode modificar o traballo, a entrega está pechada."
            End If
            dTableEstados.Rows.Add(drRowEstado)

            drRowEstado = dTableEstados.NewRow
            drRowEstado("Id_Estado") = 11
            drRowEstado("Estado") = "En Tramite"
            If iIdioma = 1 Then
                drRowEstado("Descripcion") = "El estudio ha cumplido con los requisitos de presentación y ha entregado el trabajo al TORTAFEN. El estudio no puede modificar el trabajo, la entrega está cerrada. El Colegio ha comenzado la revisión y no se puede Auto-Retener."
            Else
                drRowEstado("Descripcion") = "O estudio cumplíu cos requisitos de presentación e entregou o traballo ao TORTAFEN. O estudio non pode modificar o traballo, a entrega está pechada. O Colexio comezou a revisión e non se pode Auto-Reter."
            End If
            dTableEstados.Rows.Add(drRowEstado)

            drRowEstado = dTableEstados.NewRow
            drRowEstado("Id_Estado") = 2
            drRowEstado("Estado") = ResourcesPool.GetStringServidor("TextPendienteModificaciones", iIdioma)
            If iIdioma = 1 Then
                drRowEstado("Descripcion") = "El TORTAFEN observa incidencias en el trabajo, y ha generado una nueva entrega abierta donde el estudío deberá realizar las modificaciones pertinentes para subsanar las incidencias. El estudio puede y debe modificar el trabajo para ser entregado de nuevo."
            Else
                drRowEstado("Descripcion") = "O TORTAFEN observou incidencias no traballo, e xerou unha nova entrega aberta onde o estudío deberá realizar As modificacións pertinentes para subsanar As incidencias. O estudio pode e debe modificar o traballo para ser entregado de novo."
            End If
            dTableEstados.Rows.Add(drRowEstado)

            drRowEstado = dTableEstados.NewRow
            drRowEstado("Id_Estado") = 3
            drRowEstado("Estado") = "Tramitado"
            If iIdioma = 1 Then
                drRowEstado("Descripcion") = "El TORTAFEN aprueba el trabajo y lo ha tramitado (visado-registrado). Se generan los efectos económicos."
            Else
                drRowEstado("Descripcion") = "O TORTAFEN aproba o traballo e o tramitou (visado-rexistrado). Xéranse os efectos económicos."
            End If
            dTableEstados.Rows.Add(drRowEstado)

            drRowEstado = dTableEstados.NewRow
            drRowEstado("Id_Estado") = 4
            drRowEstado("estado") = ResourcesPool.GetStringServidor("TextPendienteRetirada", iIdioma)
            If iIdioma = 1 Then
                drRowEstado("Descripcion") = "Los requisitos económicos del trabajo están satisfechos. El estudio puede retirar la documentación sellada del trabajo."
            Else
                drRowEstado("Descripcion") = "Os requisitos económicos Do traballo están satisfeitos. O estudio pode retirar a documentación selada Do traballo."
            End If
            dTableEstados.Rows.Add(drRowEstado)

            drRowEstado = dTableEstados.NewRow
            drRowEstado("Id_Estado") = 5
            drRowEstado("estado") = "Retirado"
            If iIdioma = 1 Then
                drRowEstado("Descripcion") = "El estudio ha retirado la documentación sellada del trabajo."
            Else
                drRowEstado("Descripcion") = "O estudio retirou a documentación selada Do traballo."
            End If
            dTableEstados.Rows.Add(drRowEstado)

            dTableEstados.AcceptChanges()


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Builds the text of required signatures for a folder: the short names of the signing
    ''' functions, each followed by " | " or "+" according to that row's Firma value. A group of -1
    ''' always gives "Autor". When dSetTiposFunciones is Nothing, the two function tables are loaded
    ''' into a new local DataSet; because the parameter is ByVal, the caller does not receive it.
    ''' </summary>
    Public Function GetFirmasRequeridasCarpeta(ByVal iIdGrupoDocumental As Integer, ByVal iIdDocumentacion As Integer, ByVal iTrabajoEsModificado As Byte, ByVal iIdidioma As Byte, ByVal dSetTiposFunciones As DataSet) As String
        Dim sFirmasRequeridas, sFiltro As String
        Dim drFirmas As DataRow
        Dim lfirmas As New List(Of KeyValuePair(Of String, String))
        Dim lFunciones As New List(Of KeyValuePair(Of String, String))
        Dim kVPair As KeyValuePair(Of String, String)
        'Generar las firmas requeridas para cada carpeta
        Try
            sFirmasRequeridas = ""

            ' A modified work takes every signing row of the group. An original work takes only
            ' the rows with aplicacion_modificados = 0.
            If iTrabajoEsModificado = 1 Then
                sFiltro = "Firma <> 0 And Id_Grupo_Documental = " & iIdGrupoDocumental
            Else
                sFiltro = "Firma <> 0 And Id_Grupo_Documental = " & iIdGrupoDocumental & " And aplicacion_modificados=0 "
            End If


            ' Zero or a negative id means the filter covers the whole group instead of one
            ' documentation entry.
            If iIdDocumentacion > 0 Then
                sFiltro = sFiltro & " And Id_Documentacion = " & iIdDocumentacion
            End If
            If dSetTiposFunciones Is Nothing Then
                dSetTiposFunciones = New DataSet
                Me.DameTablaSelect(dSetTiposFunciones, "Tipos_Grupos_Documentales_Documentacion_Funciones", sQueryTiposDocumentacionFunciones(iIdGrupoDocumental, iTrabajoEsModificado, iIdidioma))
                Me.DameTabla(dSetTiposFunciones, "TIPOS_Documentos_Funciones_Colegiados_Idiomas", "id_idioma=" & iIdidioma.ToString)

            End If
            ' Select runs once, when the loop starts, so reassigning sFiltro inside the loop does
            ' not change the rows being walked.
            For Each drFirmas In dSetTiposFunciones.Tables("Tipos_Grupos_Documentales_Documentacion_Funciones").Select(sFiltro)
                sFiltro = "Id_Funcion = " & drFirmas("Id_Funcion") & " And Id_Idioma = " & iIdidioma
                ' Each function must have a name row in the language, or the (0) index throws and
                ' the call ends in a LogSavedException. KeyValuePair is a structure, so Contains
                ' compares short name and name by value, and a function listed on several rows is
                ' added only once.
                kVPair = New KeyValuePair(Of String, String)(dSetTiposFunciones.Tables("TIPOS_Documentos_Funciones_Colegiados_Idiomas").Select(sFiltro)(0)("Nombre_Corto"), _
                                                             dSetTiposFunciones.Tables("TIPOS_Documentos_Funciones_Colegiados_Idiomas").Select(sFiltro)(0)("Nombre"))


                If Not lfirmas.Contains(kVPair) Then

                    sFirmasRequeridas = sFirmasRequeridas & dSetTiposFunciones.Tables("TIPOS_Documentos_Funciones_Colegiados_Idiomas").Select(sFiltro)(0)("Nombre_Corto")

                    ' Separators come from each row's own Firma. A value from 1 up to
                    ' DebenTodosConAlmenosUnaFuncion appends " | ". A value equal to
                    ' DebenTodosConTodaslasFunciones appends "+". Any other value appends nothing,
                    ' so the next name follows directly.
                    If drFirmas("Firma") > 0 And drFirmas("Firma") <= Constantes.TiposRequerimientosFirmaAchivosFuncion.DebenTodosConAlmenosUnaFuncion Then
                        sFirmasRequeridas += " | "
                    ElseIf drFirmas("Firma") = Constantes.TiposRequerimientosFirmaAchivosFuncion.DebenTodosConTodaslasFunciones Then
                        sFirmasRequeridas += "+"
                    End If

                    lfirmas.Add(kVPair)


                End If
            Next

            If sFirmasRequeridas <> "" Then
                ' Only the final separator is trimmed. Example: function ARQ with a " | " value,
                ' then function APA with the "+" value, gives "ARQ | APA+", which becomes "ARQ |
                ' APA".
                If sFirmasRequeridas.EndsWith(" | ") Then
                    sFirmasRequeridas = sFirmasRequeridas.Substring(0, sFirmasRequeridas.Length - 3)
                ElseIf sFirmasRequeridas.EndsWith("+") Then
                    sFirmasRequeridas = sFirmasRequeridas.Substring(0, sFirmasRequeridas.Length - 1)
                End If
            End If
            If iIdGrupoDocumental = -1 Then sFirmasRequeridas = "Autor"
            Return sFirmasRequeridas

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            lfirmas = Nothing
        End Try

    End Function


End Class
