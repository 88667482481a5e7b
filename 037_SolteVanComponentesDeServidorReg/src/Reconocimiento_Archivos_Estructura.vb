' Sorts incoming file names into document types for one work item, using document-type settings
' read from the database. The constructors run three steps in a fixed order: load the type tables
' and the work item's allowed documentation ("carpetas_traballo"), add the result columns to the
' "Archivos" table, then build the prefix and alias dictionaries from the allowed types. After
' that, callers add names with AñadirArchivo_a_identificar and call Identifica, which tries prefix
' matching first and alias matching second. Identifica writes the matched documentation id, its
' parent and both folder names back into each row, which callers read through
' dSetArchivosReconocimiento.
#Region "Imports"

Imports Generic.Log.Server.LogServer
Imports Generic.Log
Imports Generic
Imports Generic.reports
Imports System.Text
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports Generic.Databases
Imports Generic.Databases.Database
Imports Generic.Resources
Imports System.Resources
Imports System.String

#End Region

Public Class Reconocimiento_Archivos_Estructura


#Region "Declaraciones"
    ''' <summary>
    ''' Name of the connection entry passed to Database.Item; the one-argument constructor keeps
    ''' this default, while the other two overwrite it before any query runs.
    ''' </summary>
    Private DBPROVIDER_KEY_SQLSERVER As String = "DBTiposConfiguracionDestinoMDB"
    'Dataset inicializado con las tablas necesarias para las reglas en el server
    Private dSetTipos As DataSet
    ''' <summary>
    ''' Holds the "Archivos" table, whose rows carry the input name plus the four result columns
    ''' filled in by Identifica.
    ''' </summary>
    Private dSetArchivos As DataSet

    ''' <summary>
    ''' Alias entries as (id_documentacion, text) pairs; a List rather than a dictionary, so one id
    ''' can appear with several aliases and list order sets the order of tries.
    ''' </summary>
    Private oDiccionarioDenominaciones As New List(Of KeyValuePair(Of Integer, String))
    ''' <summary>
    ''' Prefix entries as (id_documentacion, prefix) pairs; the first one that matches in Identifica
    ''' wins.
    ''' </summary>
    Private oDiccionarioPrefijos As New List(Of KeyValuePair(Of Integer, String))
    Private Const SEPARADOR_IDENTIFICADORES_DENOMINACIONES_CAMPOS_EN_DB As String = "|"
    ''' <summary>
    ''' Split on "|" this yields the four separators ".", " ", "_" and "-" that may follow a prefix
    ''' or stand to its left.
    ''' </summary>
    Private Const PREFIXO_CARACTERES_SEPARADORES_ADMITIDOS As String = ".| |_|-"
    ''' <summary>
    ''' Split on "|" this yields the ten digits that Identifica removes from a name before prefix
    ''' matching.
    ''' </summary>
    Private Const ARRAY_CARACTERES_NUMEROS As String = "1|2|3|4|5|6|7|8|9|0"
    Private sTextoDebug As String = ""
    ''' <summary>
    ''' Picks the language table used for folder names in Identifica; it starts as galego, while the
    ''' dictionaries are always built from the castellano table.
    ''' </summary>
    Private id_idioma As Idioma = Idioma.galego
    ''' <summary>
    ''' Document title id placed into the SQL of GetQueryIdDocumentacionTraballo; -99 remains only
    ''' until a constructor sets it.
    ''' </summary>
    Private id_tipo_documento_titulo As Integer = -99
#End Region

    Public Enum Idioma
        castellano = 1
        galego = 2
    End Enum

#Region "Propiedades"

    Public Property DDBBTiposClaveConfigConexionSqlServer() As String
        Get
            Return DBPROVIDER_KEY_SQLSERVER
        End Get
        Set(ByVal Value As String)
            DBPROVIDER_KEY_SQLSERVER = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live DataSet, not a copy, so it shows the results of the latest Identifica call.
    ''' </summary>
    Public ReadOnly Property dSetArchivosReconocimiento() As DataSet
        Get
            Return dSetArchivos
        End Get
    End Property

    ''' <summary>
    ''' Setting this after construction only changes the stored id; "carpetas_traballo" and the
    ''' dictionaries stay as they were loaded.
    ''' </summary>
    Public Property id_traballo() As Integer
        Get
            Return id_tipo_documento_titulo
        End Get
        Set(ByVal Value As Integer)
            id_tipo_documento_titulo = Value
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Wraps a caller's table, which must already contain a Nombre_Archivo column and none of the
    ''' four result columns, because InicializarDataSetArchivosAIdentificar adds those columns and
    ''' Add fails on a duplicate name.
    ''' </summary>
    Public Sub New(ByVal sDbProvider As String, ByVal identificador_traballo As Integer, ByVal dTableArchivos As DataTable)
        Try
            DBPROVIDER_KEY_SQLSERVER = sDbProvider
            id_traballo = identificador_traballo
            dSetArchivos = New DataSet
            dTableArchivos.TableName = "Archivos"
            ' Works on a copy, so the caller's own table never receives the result columns or the
            ' results.
            dSetArchivos.Tables.Add(dTableArchivos.Copy)
            ' Must run after id_traballo is set, because the job query reads
            ' id_tipo_documento_titulo, and before CargaDiccionarios, which reads the tables it
            ' loads.
            CargaDataSetTipos()
            InicializarDataSetArchivosAIdentificar()
            CargaDiccionarios()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged here and replaced with an empty LogSavedException; a
            ' LogSavedException is rethrown as is so that it is logged only once, the pattern
            ' every method in the class follows.
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same as the previous constructor, but the "Archivos" table is built empty by
    ''' InicializarDataSetArchivosAIdentificar.
    ''' </summary>
    Public Sub New(ByVal sDbProvider As String, ByVal identificador_traballo As Integer)
        Try
            DBPROVIDER_KEY_SQLSERVER = sDbProvider
            id_traballo = identificador_traballo
            CargaDataSetTipos()
            InicializarDataSetArchivosAIdentificar()
            CargaDiccionarios()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the default connection key held in DBPROVIDER_KEY_SQLSERVER.
    ''' </summary>
    Public Sub New(ByVal identificador_traballo As Integer)
        Try
            id_traballo = identificador_traballo
            CargaDataSetTipos()
            InicializarDataSetArchivosAIdentificar()
            CargaDiccionarios()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Métodos Privados y Genéricos"

    ''' <summary>
    ''' Fills dSetTipos with "Tipos_Documentacion_1" and "Tipos_Documentacion_2" (type rows with
    ''' names in each language) and "carpetas_traballo" (the documentation allowed for this work
    ''' item).
    ''' </summary>
    Private Sub CargaDataSetTipos()
        Try
            dSetTipos = New DataSet
            'Antes de las tablas de conf, cargo los mapeos
            GetTableTipos(dSetTipos, "Tipos_Documentacion", True, True, New String() {"id_documentacion"}, Idioma.castellano, DBPROVIDER_KEY_SQLSERVER)
            ' The second call still adds its table, because GetTableTipos checks for the base name
            ' while the tables it adds carry the language suffix.
            GetTableTipos(dSetTipos, "Tipos_Documentacion", True, True, New String() {"id_documentacion"}, Idioma.galego, DBPROVIDER_KEY_SQLSERVER)
            'Cargamos datos de TIPOS_Grupos_Documentales_Documentacion y TIPOS_Documentos_Grupos_Documentales filtrados por el identificador enviado al invocar la instancia
            Dim dTable As DataTable = GetdTableIdDocumentacionTraballo()
            If IsNothing(dTable) = False Then
                ' The key is cleared before copying so that the copy brings no key constraint into
                ' dSetTipos.
                dTable.PrimaryKey = Nothing
                dSetTipos.Tables.Add(dTable.Copy)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the generic type query and stores the first result table under the name
    ''' TablaTipos_idioma, for example "Tipos_Documentacion_2".
    ''' </summary>
    Private Sub GetTableTipos(ByRef DataSetTipos As DataSet, ByVal TablaTipos As String, ByVal sinfechafin As Boolean, ByVal conidiomas As Boolean, ByVal camposjoinidiomas() As String, ByVal id_idioma As Integer, ByVal DBProvider As String)
        Try
            Dim oDstTableTipos As New DataSet
            Dim oCmd As IDbCommand = GetQueryGenericaTiposVigentes(TablaTipos, sinfechafin, conidiomas, camposjoinidiomas, id_idioma, DBProvider)
            ' Names the filled table with the language suffix, and the copy added below keeps that
            ' name.
            Database.Item(DBProvider).GetDataSetFromQuery(oCmd, oDstTableTipos, TablaTipos & "_" & id_idioma)
            If oDstTableTipos IsNot Nothing Then
                If DataSetTipos.Tables.Contains(TablaTipos) = False Then
                    DataSetTipos.Tables.Add(oDstTableTipos.Tables(0).Copy())
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the "carpetas_traballo" table or Nothing when the query yields no table;
    ''' CargaDataSetTipos skips a Nothing result.
    ''' </summary>
    Private Function GetdTableIdDocumentacionTraballo() As DataTable
        Try
            Dim oDSet As New DataSet
            ' Turned off so that the fill cannot be stopped by constraint checks on the DISTINCT
            ' result.
            oDSet.EnforceConstraints = False
            Dim oCmd As IDbCommand = GetQueryIdDocumentacionTraballo()
            Database.Item(DBPROVIDER_KEY_SQLSERVER).GetDataSetFromQuery(oCmd, oDSet, "carpetas_traballo")
            Dim dtTable As DataTable
            If oDSet IsNot Nothing Then
                If oDSet.Tables.Count > 0 Then
                    dtTable = oDSet.Tables("carpetas_traballo")
                End If
            End If
            Return dtTable
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Builds SELECT text for a type table, joined to its "_idiomas" table when conidiomas is set.
    ''' For example, with "Tipos_Documentacion", {"id_documentacion"}, language 2 and sinfechafin
    ''' True, it gives "Select Tipos_Documentacion.*,Tipos_Documentacion_idiomas.nombre FROM
    ''' Tipos_Documentacion INNER JOIN Tipos_Documentacion_idiomas ON
    ''' Tipos_Documentacion.id_documentacion=Tipos_Documentacion_idiomas.id_documentacion WHERE
    ''' Tipos_Documentacion_idiomas.id_idioma=2".
    ''' </summary>
    Private Function GetQueryGenericaTiposVigentes(ByVal tabla As String, ByVal sinfechafin As Boolean, ByVal conidiomas As Boolean, ByVal camposjoinidiomas() As String, ByVal id_idioma As Integer, ByVal DBProvider As String) As IDbCommand
        Try
            Dim oCmd As IDbCommand
            Dim tablaTipo As String = tabla
            Dim tablaIdioma As String = tabla & "_idiomas"
            Dim sbQuery As New StringBuilder
            ' With languages the result gains a "nombre" column, which Identifica reads as the
            ' folder name.
            If conidiomas = True Then
                sbQuery.Append("Select " & tablaTipo & ".*," & tablaIdioma & ".nombre ")
            Else
                sbQuery.Append("Select " & tablaTipo & ".* ")
            End If
            sbQuery.Append(" FROM ")
            sbQuery.Append(tablaTipo)
            If conidiomas = True Then
                sbQuery.Append(" INNER JOIN ")
                sbQuery.Append(tablaIdioma)
                sbQuery.Append(" ON ")
                Dim sJoinConditions As String = ""
                Dim sCampoJoin As String = ""
                ' Each join field adds one equality, and the later ones are joined with AND.
                For Each sCampoJoin In camposjoinidiomas
                    If sJoinConditions = "" Then
                        sJoinConditions = sJoinConditions & tablaTipo & "." & sCampoJoin & "=" & tablaIdioma & "." & sCampoJoin
                    Else
                        sJoinConditions = sJoinConditions & " AND " & tablaTipo & "." & sCampoJoin & "=" & tablaIdioma & "." & sCampoJoin
                    End If
                Next
                sbQuery.Append(sJoinConditions)
                sbQuery.Append(" WHERE ")
                sbQuery.Append(tablaIdioma & ".id_idioma=" & id_idioma)
            End If
            ' sinfechafin False keeps only rows with no end date, added after WHERE or AND
            ' depending on whether the language filter already wrote a WHERE.
            If sinfechafin = False Then
                If sbQuery.ToString.Contains("WHERE") = False Then
                    sbQuery.Append(" WHERE ")
                Else
                    sbQuery.Append(" AND ")
                End If
                sbQuery.Append(tablaTipo & ".fecha_final IS NULL")
            End If
            ' Table, field and language values are joined straight into the SQL text, and the
            ' command carries no parameters.
            oCmd = Database.Item(DBProvider).NewCommand(sbQuery.ToString)
            Return oCmd
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Selects the distinct documentation ids and their parents that are allowed for the current
    ''' title, keeping only rows whose four link tables have no Fecha_Final and whose
    ''' Modalidad_Presentacion is null.
    ''' </summary>
    Private Function GetQueryIdDocumentacionTraballo() As IDbCommand
        Try
            Dim sbConsulta As New StringBuilder
            sbConsulta.Append(" Select DISTINCT  ")
            sbConsulta.Append(" TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion_Padre,  ")
            sbConsulta.Append(" TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion,  ")
            sbConsulta.Append(" TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo,  ")
            sbConsulta.Append(" TIPOS_Grupos_Documentales_Documentacion.Orden  ")
            sbConsulta.Append(" FROM(((TIPOS_Documentacion INNER JOIN TIPOS_Grupos_Documentales_Documentacion ON TIPOS_Documentacion.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion) ")
            sbConsulta.Append(" INNER JOIN TIPOS_Grupos_Documentales On TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental = TIPOS_Grupos_Documentales.Id_Grupo_Documental) ")
            sbConsulta.Append(" INNER JOIN TIPOS_Documentos_Grupos_Documentales On TIPOS_Grupos_Documentales.Id_Grupo_Documental = TIPOS_Documentos_Grupos_Documentales.Id_Grupo_Documental) ")
            sbConsulta.Append(" INNER JOIN TIPOS_Documentos_Titulos On TIPOS_Documentos_Grupos_Documentales.Id_Tipo_Documento = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo ")
            sbConsulta.Append(" Where (TIPOS_Grupos_Documentales_Documentacion.Fecha_Final Is NULL) And (TIPOS_Documentos_Grupos_Documentales.Fecha_Final Is NULL) And  ")
            sbConsulta.Append(" (TIPOS_Documentos_Titulos.Fecha_Final Is NULL) And (TIPOS_Documentacion.Fecha_Final Is NULL)  ")
            sbConsulta.Append(" And (TIPOS_Documentos_Grupos_Documentales.Modalidad_Presentacion Is null)  ")
            ' Reads the field at call time, so the title id must be set before CargaDataSetTipos
            ' runs.
            sbConsulta.Append(" And (TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo =" & id_tipo_documento_titulo & ")")
            ' Rows come out in Orden sequence, and Identifica takes the first matching row as the
            ' parent.
            sbConsulta.Append(" Order By TIPOS_Grupos_Documentales_Documentacion.Orden  ")
            Dim oCmd As IDbCommand = Database.Item(DBPROVIDER_KEY_SQLSERVER).NewCommand(sbConsulta.ToString)
            Return oCmd
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Añade un archivo al dataset de archivos sin identificar
    ''' </summary>
    ''' <param name="nombre_archivo">Nombre de archivo como llega, con extensión. Deben eliminarse también los guiones y otros separadores como espacios, puntos, etc</param>
    ''' <remarks></remarks>
    Public Sub AñadirArchivo_a_identificar(ByVal nombre_archivo As String)
        Try
            ' Values are given by position; in a table built here they fill Nombre_Archivo,
            ' Id_Documentacion_Padre, Id_Documentacion, Carpeta_Padre and Carpeta, so a
            ' caller-supplied table with another column order gets them in that order instead.
            dSetArchivos.Tables("Archivos").Rows.Add(New Object() {nombre_archivo, "", "", "", ""})
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' For each row, sets Id_Documentacion through a prefix match or else an alias match, then
    ''' fills Carpeta and the parent fields from the type tables. Rows left unmatched keep "" in
    ''' Id_Documentacion.
    ''' </summary>
    Public Sub Identifica()
        Try
            For Each oRow As DataRow In dSetArchivos.Tables("Archivos").Rows
                Dim sNombreArchivo As String = ""
                sNombreArchivo = oRow("nombre_archivo")
                oRow("id_documentacion") = ""


                ' Prefix matching works on a copy with every digit removed, so "01_DNI-x.pdf"
                ' becomes "_DNI-x.pdf".
                Dim sNombreArchivoAnalisis As String = sNombreArchivo
                Dim iPosicionMatch As Integer = 0
                ' The empty check guards against empty pieces from the split.
                For Each sNumero As String In ARRAY_CARACTERES_NUMEROS.Split("|")
                    If sNumero <> "" Then
                        sNombreArchivoAnalisis = sNombreArchivoAnalisis.Replace(sNumero, "")
                    End If
                Next


                'Identificación por prefijos
                For Each patronencontrado As KeyValuePair(Of Integer, String) In oDiccionarioPrefijos
                    ' iPosicionMatch acts as the "found" flag: once it is positive, later prefixes
                    ' and separators are ignored for this file.
                    For Each sCaracterPrefijo As String In PREFIXO_CARACTERES_SEPARADORES_ADMITIDOS.Split("|")
                        ' A prefix counts only when one of the separators follows it directly.
                        ' With prefix "DNI" and "_DNI-x.pdf", only "DNI-" is present, found at
                        ' index 1.
                        If sNombreArchivoAnalisis.Contains(patronencontrado.Value & sCaracterPrefijo) And iPosicionMatch <= 0 Then
                            iPosicionMatch = sNombreArchivoAnalisis.IndexOf(patronencontrado.Value & sCaracterPrefijo)
                            'Now nothing else should exist at left of the match, so the match string should be empty (cleaned) in order to be accepted as found
                            If iPosicionMatch > 0 Then
                                Dim sAnalisisPrefijo As String = sNombreArchivoAnalisis
                                sAnalisisPrefijo = sAnalisisPrefijo.Substring(0, iPosicionMatch)
                                'Eliminamos los separadores y caracteres especiales
                                For Each scaracteresprefijo2 As String In PREFIXO_CARACTERES_SEPARADORES_ADMITIDOS.Split("|")
                                    sAnalisisPrefijo = sAnalisisPrefijo.Replace(scaracteresprefijo2, "")
                                Next
                                ' Leaving iPosicionMatch positive here stops the search, so this
                                ' prefix wins.
                                If sAnalisisPrefijo = "" Then
                                    'identificado por prefijo porque había un prefijo detrás del cual no habia ningun caracter especial y el principio. Eliminados anteriormente los caracteres separadores posibles en PREFIXO_CARACTERES_SEPARADORES_ADMITIDOS
                                    oRow("id_documentacion") = patronencontrado.Key
                                Else
                                    ' Resetting the flag lets later prefixes and separators still
                                    ' be tried.
                                    iPosicionMatch = 0
                                End If
                            Else
                                'Identificado por prefijo porque había un prefijo al principio de la cadena , el match se encontro al principio.
                                If sNombreArchivoAnalisis.ToString.StartsWith(patronencontrado.Value & sCaracterPrefijo) Then
                                    oRow("id_documentacion") = patronencontrado.Key
                                    iPosicionMatch = 1
                                End If
                            End If
                        End If
                    Next
                Next

                'Identificación por nombre de tipo
                If oRow("id_documentacion") = "" Then
                    ' Alias matching uses the original name, digits included, with each separator
                    ' turned into a space; the name is lowercased and its acute accents removed,
                    ' while the alias is only lowercased.
                    Dim sConMayusculas = sNombreArchivo
                    For Each sCaracterPrefijo As String In PREFIXO_CARACTERES_SEPARADORES_ADMITIDOS.Split("|")
                        sConMayusculas = sConMayusculas.Replace(sCaracterPrefijo, " ")
                    Next
                    For Each patronencontrado As KeyValuePair(Of Integer, String) In oDiccionarioDenominaciones
                        ' The loop does not stop at a hit, so when several aliases match, the last
                        ' matching entry without children sets the id.
                        If EliminaCaracteresEnComparacion(sConMayusculas).ToLower.Contains(patronencontrado.Value.ToLower) Then
                            'Identificación bien. No nos interesa documentacion padre raiz para calculo de documentacion existente en carpeta destino. Buscamos si documentación encontrada tiene hijos.
                            'En tal caso no se identifica el archivo. Esto se hace porque identificar un archivo con una documentación con hijos implica una imposibilidad de coincidencia de registros en carpeta destino.
                            Dim drvDocumentacionContieneOtrosTipos As New DataView(dSetTipos.Tables("carpetas_traballo"))
                            ' Any "carpetas_traballo" row naming this id as its parent marks the
                            ' documentation as having children, and such documentation is never
                            ' assigned by alias.
                            drvDocumentacionContieneOtrosTipos.RowFilter = "id_documentacion_padre='" & patronencontrado.Key & "'"
                            If drvDocumentacionContieneOtrosTipos.Count = 0 Then
                                oRow("id_documentacion") = patronencontrado.Key
                            End If
                        End If
                    Next
                End If

                ' The first "carpetas_traballo" row for the id (lowest Orden) gives the parent;
                ' with no parent value the documentation counts as its own parent, so
                ' Carpeta_Padre equals Carpeta.
                If oRow("id_documentacion").ToString <> "" Then
                    Dim sNombreDocumentacion As String = ""
                    Dim id_documentacion_padre As String = ""
                    Dim sNombreDocumentacionPadre As String = ""
                    Dim drvTiposAdmisibles As New DataView(dSetTipos.Tables("carpetas_traballo"))
                    drvTiposAdmisibles.RowFilter = "id_documentacion='" & oRow("id_documentacion").ToString & "'"
                    If drvTiposAdmisibles.Count > 0 Then
                        ' If the id is missing from "carpetas_traballo", id_documentacion_padre
                        ' stays "" and the parent columns stay empty.
                        If IsDBNull(drvTiposAdmisibles.Item(0)("id_documentacion_padre")) = False AndAlso drvTiposAdmisibles.Item(0)("id_documentacion_padre").ToString <> "" Then
                            id_documentacion_padre = drvTiposAdmisibles.Item(0)("id_documentacion_padre")
                        Else
                            id_documentacion_padre = oRow("id_documentacion")
                        End If
                    End If

                    ' Folder names come from the table of the current id_idioma (galego unless
                    ' changed). The lowercase "documentacion" still finds the table because
                    ' DataSet name lookup falls back to a case-insensitive match.
                    Dim drvTiposDocumentacion As New DataView(dSetTipos.Tables("Tipos_documentacion_" & id_idioma))
                    drvTiposDocumentacion.RowFilter = "id_documentacion='" & oRow("id_documentacion").ToString & "'"
                    If drvTiposDocumentacion.Count > 0 Then
                        sNombreDocumentacion = drvTiposDocumentacion.Item(0)("nombre")
                        oRow("carpeta") = sNombreDocumentacion
                    End If
                    ' Parent columns are written only when the parent id also has a name row in
                    ' that language table.
                    If id_documentacion_padre <> "" Then
                        drvTiposDocumentacion.RowFilter = "id_documentacion='" & id_documentacion_padre & "'"
                        If drvTiposDocumentacion.Count > 0 Then
                            sNombreDocumentacionPadre = drvTiposDocumentacion.Item(0)("nombre")
                            oRow("id_documentacion_padre") = id_documentacion_padre
                            oRow("carpeta_padre") = sNombreDocumentacionPadre
                        End If
                    End If
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the prefix and alias lists from the castellano type rows, keeping only documentation
    ''' present in "carpetas_traballo". Each call appends entries, so calling it again after
    ''' construction duplicates them.
    ''' </summary>
    Public Sub CargaDiccionarios()
        Try
            If dSetTipos.Tables.Contains("Tipos_documentacion_" & Idioma.castellano) = True Then
                For Each oRow As DataRow In dSetTipos.Tables("Tipos_documentacion_" & Idioma.castellano).Rows
                    ' The filter compares without quotes, so it relies on id_documentacion being
                    ' numeric.
                    If dSetTipos.Tables("carpetas_traballo").Select("Id_Documentacion=" & oRow("id_documentacion").ToString).Count > 0 Then
                        If IsDBNull(oRow("alias_contenido_nombre_archivo")) = False AndAlso oRow("alias_contenido_nombre_archivo").ToString.Trim <> "" Then
                            ' Each "|"-separated piece becomes one alias entry; blank pieces are
                            ' skipped, and kept pieces are stored without trimming.
                            For Each sDenominacion As String In oRow("alias_contenido_nombre_archivo").ToString.Split(SEPARADOR_IDENTIFICADORES_DENOMINACIONES_CAMPOS_EN_DB)
                                If sDenominacion.ToString.Trim <> "" Then
                                    ' The id string is converted to Integer for the key, so an id
                                    ' that is not a number raises an error here.
                                    oDiccionarioDenominaciones.Add(New KeyValuePair(Of Integer, String)(oRow("id_documentacion").ToString, sDenominacion))
                                End If
                            Next
                        End If
                        If IsDBNull(oRow("prefijos_nombre_archivo")) = False AndAlso oRow("prefijos_nombre_archivo").ToString.Trim <> "" Then
                            For Each sPrefijo As String In oRow("prefijos_nombre_archivo").ToString.Trim.Split(SEPARADOR_IDENTIFICADORES_DENOMINACIONES_CAMPOS_EN_DB)
                                If sPrefijo.ToString.Trim <> "" Then
                                    oDiccionarioPrefijos.Add(New KeyValuePair(Of Integer, String)(oRow("id_documentacion").ToString, sPrefijo))
                                End If
                            Next
                        End If
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the four result columns as strings. A fresh "Archivos" table is built when no table was
    ''' supplied; otherwise the columns are appended to the supplied one.
    ''' </summary>
    Private Sub InicializarDataSetArchivosAIdentificar()
        Try
            Dim oColumnNombreArchivo As New DataColumn("Nombre_Archivo", GetType(String))
            Dim oColumnIdDocumentacionPadre As New DataColumn("Id_Documentacion_Padre", GetType(String))
            Dim oColumnIdDocumentacion As New DataColumn("Id_Documentacion", GetType(String))
            Dim oColumnCarpeta As New DataColumn("Carpeta", GetType(String))
            Dim oColumnCarpetaPadre As New DataColumn("Carpeta_Padre", GetType(String))
            ' Only the Integer-only and provider-plus-id constructors reach this with no DataSet.
            If dSetArchivos Is Nothing Then
                dSetArchivos = New DataSet
                Dim dTable As New DataTable("Archivos")
                dTable.Columns.Add(oColumnNombreArchivo)
                dTable.Columns.Add(oColumnIdDocumentacionPadre)
                dTable.Columns.Add(oColumnIdDocumentacion)
                dTable.Columns.Add(oColumnCarpetaPadre)
                dTable.Columns.Add(oColumnCarpeta)
                dSetArchivos.Tables.Add(dTable.Copy)
            Else
                ' The supplied table keeps its own columns, and the new ones follow them in this
                ' order.
                dSetArchivos.Tables("Archivos").Columns.Add(oColumnIdDocumentacionPadre)
                dSetArchivos.Tables("Archivos").Columns.Add(oColumnIdDocumentacion)
                dSetArchivos.Tables("Archivos").Columns.Add(oColumnCarpetaPadre)
                dSetArchivos.Tables("Archivos").Columns.Add(oColumnCarpeta)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the value of columna from the single row in table tabla that matches every key/value
    ''' pair in the hashtable, all compared as quoted strings. It gives "" for DBNull, and Nothing
    ''' when the column is missing, when zero or several rows match, or when dSetTipos is not
    ''' loaded.
    ''' </summary>
    Private Function GetValorTipo(ByVal columna As String, ByVal tabla As String, ByVal oHashClaveValor As Hashtable) As String
        Try
            Dim sValor As String = Nothing
            If dSetTipos Is Nothing = False Then
                Dim drwTipoValor As New DataView(dSetTipos.Tables(tabla))

                ' Each pair adds "key='value'" joined with AND. For example, {id_documentacion: 5}
                ' gives the filter "id_documentacion='5'".
                If Not oHashClaveValor Is Nothing Then
                    Dim x As Integer
                    For x = 0 To oHashClaveValor.Count - 1
                        If drwTipoValor.RowFilter.Length = 0 Then
                            drwTipoValor.RowFilter = oHashClaveValor.Keys(x) & "='" & oHashClaveValor.Values(x) & "'"
                        Else
                            drwTipoValor.RowFilter = drwTipoValor.RowFilter & " AND " & oHashClaveValor.Keys(x) & "='" & oHashClaveValor.Values(x) & "'"
                        End If
                    Next
                End If

                ' Requiring exactly one row means an ambiguous filter gives Nothing rather than an
                ' arbitrary row.
                If (drwTipoValor.Table.Columns.Contains(columna)) AndAlso drwTipoValor.Count = 1 Then
                    If IsDBNull(drwTipoValor.Item(0)(columna)) Then
                        sValor = ""
                    Else
                        sValor = CType(drwTipoValor.Item(0)(columna), String)
                    End If
                End If
            End If
            Return sValor
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Elimina los caracteres acentuados de los valores a comparar (convierte á en a, etc)
    ''' </summary>
    ''' <param name="valor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EliminaCaracteresEnComparacion(ByVal valor As String) As String
        Try
            ' Lowercasing first makes "Á" turn into "a" as well; only the five acute vowels are
            ' replaced, so other marks such as "ñ" or "ü" stay as they are.
            valor = valor.ToLower
            valor = valor.Replace("á", "a")
            valor = valor.Replace("é", "e")
            valor = valor.Replace("í", "i")
            valor = valor.Replace("ó", "o")
            valor = valor.Replace("ú", "u")
            Return valor
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

#End Region


End Class
