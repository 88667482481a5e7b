' Builds, without executing, SQL commands against the "DBCentral" database for reports about
' tramitaciones and diligencias filtered by entity and request-date range, and for recording,
' reading and deleting renuncias/funciones of colegiados on a document. Every function assembles
' its statement in a StringBuilder, turns parameters into SQL text (mostly through the
' QueryLiteral helpers of DBCentral, sometimes through plain Append), and returns the IDbCommand
' from NewCommand for the caller to run and dispose. The functions share no state and need no call
' order; each one stands alone. On any failure each disposes whatever command it holds, writes the
' exception to the server log and throws LogSavedException instead of the original error.
Option Strict Off
Option Explicit On

Imports System.Data.SqlTypes
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports System.Text

Partial Public Module Consultas
#Region "APAREJADOR"

    ''' <summary>
    ''' Lists diligencias on tramites whose tramitation entity is iIdEntidad, with the status text
    ''' in language 1, newest request first; the Hist variant below is identical except that it
    ''' reads CFO_Diligencias_Historico.
    ''' </summary>
    Public Function dbCmdSelectAparejadorTramitacionesDil(ByVal iIdEntidad As Integer, ByVal dFechaInicio As Date, ByVal dFechaFin As Date) As System.Data.IDbCommand
        Dim sSql As System.Text.StringBuilder
        Try
            sSql = New System.Text.StringBuilder
            ' DISTINCT is needed because the join to Archivos_Categorias yields one row per
            ' matching file, and no file column is selected, so those copies are identical and
            ' collapse into one.
            sSql.Append("SELECT distinct CFO_Diligencias.Id_Expediente, CFO_Diligencias.Id_Documento, CFO_Diligencias.Fecha_Solicitada, CFO_Diligencias.Fecha_Diligenciada, ")
            sSql.Append("CFO_Diligencias.Id_Estatus_Diligencia, TIPOS_Estatus_Diligencias_Idiomas.Estatus, CFO_Diligencias.Observaciones ")
            sSql.Append("FROM CFO_Tramite INNER JOIN ")
            sSql.Append("CFO_Diligencias ON CFO_Tramite.Id_Expediente = CFO_Diligencias.Id_Expediente INNER JOIN ")
            sSql.Append("TIPOS_Estatus_Diligencias_Idiomas ON CFO_Diligencias.Id_Estatus_Diligencia = TIPOS_Estatus_Diligencias_Idiomas.Id_Estatus_Diligencia ")
            ' This join only works as an existence filter: together with the category condition
            ' below it keeps an expediente only if it has at least one Archivos_Categorias row
            ' with id_tipo_archivo_categoria 1.
            sSql.Append("INNER JOIN Archivos_Categorias a ON a.Id_Expediente = CFO_Diligencias.Id_Expediente ")
            ' The entity is matched on CFO_Tramite.Id_Entidad_Tramite, the entity that runs the
            ' tramite, whereas the Diligencias* queries match
            ' CFO_Diligencias.Id_Entidad_Diligencia.
            sSql.Append("WHERE CFO_Tramite.Id_Entidad_Tramite = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sSql.Append(" AND TIPOS_Estatus_Diligencias_Idiomas.Id_Idioma = 1 ")
            sSql.Append("AND (Fecha_Solicitada >= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaInicio))
            ' The upper bound is moved one day later so that the whole final day is included: for
            ' dFechaInicio 1 March and a midnight dFechaFin of 31 March the test runs from 1 March
            ' to 1 April, so a request made on 31 March at 17:00 still passes.
            sSql.Append(" AND Fecha_Solicitada <= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaFin.AddDays(1)) & ")")
            sSql.Append(" AND a.id_tipo_archivo_categoria = " & Database.Item("DBCentral").QueryLiteral.FromNumber(1))
            sSql.Append(" ORDER BY CFO_Diligencias.Fecha_Solicitada DESC")
            ' NewCommand is the last step of the Try, so the return value is only set once the
            ' whole SQL text has been built; nothing is executed here.
            dbCmdSelectAparejadorTramitacionesDil = Database.Item("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            ' The return value is disposed and cleared before the exception is logged, so the
            ' caller gets either a usable command or a LogSavedException, never a half-built
            ' command.
            If Not dbCmdSelectAparejadorTramitacionesDil Is Nothing Then
                dbCmdSelectAparejadorTramitacionesDil.Dispose()
                dbCmdSelectAparejadorTramitacionesDil = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same query as the one above, reading the history table CFO_Diligencias_Historico; the
    ''' unqualified Fecha_Solicitada therefore refers to that table's column.
    ''' </summary>
    Public Function dbCmdSelectAparejadorTramitacionesDilHist(ByVal iIdEntidad As Integer, ByVal dFechaInicio As Date, ByVal dFechaFin As Date) As System.Data.IDbCommand
        Dim sSql As System.Text.StringBuilder
        Try
            sSql = New System.Text.StringBuilder
            sSql.Append("SELECT distinct CFO_Diligencias_Historico.Id_Expediente, CFO_Diligencias_Historico.Id_Documento, CFO_Diligencias_Historico.Fecha_Solicitada, CFO_Diligencias_Historico.Fecha_Diligenciada, ")
            sSql.Append("CFO_Diligencias_Historico.Id_Estatus_Diligencia, TIPOS_Estatus_Diligencias_Idiomas.Estatus, CFO_Diligencias_Historico.Observaciones ")
            sSql.Append("FROM CFO_Tramite INNER JOIN ")
            sSql.Append("CFO_Diligencias_Historico ON CFO_Tramite.Id_Expediente = CFO_Diligencias_Historico.Id_Expediente INNER JOIN ")
            sSql.Append("TIPOS_Estatus_Diligencias_Idiomas ON CFO_Diligencias_Historico.Id_Estatus_Diligencia = TIPOS_Estatus_Diligencias_Idiomas.Id_Estatus_Diligencia ")
            sSql.Append("INNER JOIN Archivos_Categorias a ON a.Id_Expediente = CFO_Diligencias_Historico.Id_Expediente ")
            sSql.Append("WHERE CFO_Tramite.Id_Entidad_Tramite = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sSql.Append(" AND TIPOS_Estatus_Diligencias_Idiomas.Id_Idioma = 1 ")
            sSql.Append("AND (Fecha_Solicitada >= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaInicio))
            sSql.Append(" AND Fecha_Solicitada <= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaFin.AddDays(1)) & ")")
            sSql.Append(" AND a.id_tipo_archivo_categoria = " & Database.Item("DBCentral").QueryLiteral.FromNumber(1))
            sSql.Append(" ORDER BY CFO_Diligencias_Historico.Fecha_Solicitada DESC")
            dbCmdSelectAparejadorTramitacionesDilHist = Database.Item("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not dbCmdSelectAparejadorTramitacionesDilHist Is Nothing Then
                dbCmdSelectAparejadorTramitacionesDilHist.Dispose()
                dbCmdSelectAparejadorTramitacionesDilHist = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists tramites whose diligencia is assigned to entity iIdEntidad in the date range, with
    ''' expediente code, title, price and a one-line address, newest request first.
    ''' </summary>
    Public Function dbCmdSelectAparejadorDiligenciasTra(ByVal iIdEntidad As Integer, ByVal dFechaInicio As Date, ByVal dFechaFin As Date) As System.Data.IDbCommand
        Dim sSql As System.Text.StringBuilder
        Try
            sSql = New System.Text.StringBuilder
            sSql.Append("SELECT distinct Expedientes.Expediente_Codigo, CFO_Tramite.Id_Expediente, CFO_Tramite.Id_Documento, Expedientes.Titulo, CFO_Tramite.Fecha_Alta, ")
            sSql.Append("CFO_Tramite.Precio, ")
            ' The address is built as a scalar subquery: NULL Numero, Piso or Codigo_Postal become
            ' empty text, so with Calle "Mayor", Numero "5", Piso NULL and postal code "28001" the
            ' value is "Mayor, 5  CP. 28001, " followed by the municipality name in language 1; an
            ' expediente with no address row gets NULL.
            sSql.Append("(SELECT     TOP 1 DATOS_Domicilios.Calle + ', ' + CASE WHEN DATOS_Domicilios.Numero IS NULL ")
            sSql.Append("THEN '' ELSE DATOS_Domicilios.Numero + ' ' END + CASE WHEN DATOS_Domicilios.Piso IS NULL ")
            sSql.Append("THEN '' ELSE DATOS_Domicilios.Piso + ' ' END + CASE WHEN DATOS_Domicilios.Codigo_Postal IS NULL ")
            sSql.Append("THEN '' ELSE ' CP. ' + DATOS_Domicilios.Codigo_Postal END + ', ' + TIPOS_Areas_Geograficas_Idiomas.Nombre ")
            sSql.Append("FROM DATOS_Objetos_Domicilios INNER JOIN DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio INNER JOIN ")
            sSql.Append("TIPOS_Areas_Geograficas_Idiomas ON DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area ")
            sSql.Append("WHERE (DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = expedientes.Id_Expediente) AND ")
            sSql.Append("(TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 1)) AS Domicilio, CFO_Tramite.Fecha_Alta, CFO_Diligencias.Fecha_Solicitada ")
            sSql.Append("FROM CFO_Tramite INNER JOIN Expedientes ON Expedientes.Id_Expediente = CFO_Tramite.Id_Expediente INNER JOIN ")
            ' The diligencia must match the tramite on both Id_Expediente and Id_Documento, so a
            ' diligencia only lists the document it belongs to and not every document of the same
            ' expediente.
            sSql.Append("CFO_Diligencias ON CFO_Tramite.Id_Expediente = CFO_Diligencias.Id_Expediente AND ")
            sSql.Append("CFO_Tramite.Id_Documento = CFO_Diligencias.Id_Documento ")
            sSql.Append("INNER JOIN Archivos_Categorias a ON a.Id_Expediente = CFO_Tramite.Id_Expediente ")
            ' Filters on the entity assigned to the diligencia; the category 1 join below plays
            ' the same existence-filter role as in the Tramitaciones queries.
            sSql.Append("WHERE CFO_Diligencias.Id_Entidad_Diligencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sSql.Append(" AND (Fecha_Solicitada >= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaInicio))
            sSql.Append(" AND Fecha_Solicitada <= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaFin.AddDays(1)) & ")")
            sSql.Append(" AND a.id_tipo_archivo_categoria = " & Database.Item("DBCentral").QueryLiteral.FromNumber(1))
            sSql.Append(" ORDER BY CFO_Diligencias.Fecha_Solicitada DESC")
            dbCmdSelectAparejadorDiligenciasTra = Database.Item("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not dbCmdSelectAparejadorDiligenciasTra Is Nothing Then
                dbCmdSelectAparejadorDiligenciasTra.Dispose()
                dbCmdSelectAparejadorDiligenciasTra = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns document data (title, visa date, CFO price and code) for each document with a
    ''' diligencia of entity iIdEntidad in the date range, ordered by expediente and document so it
    ''' can be paired with the file list below.
    ''' </summary>
    Public Function dbCmdSelectAparejadorDiligenciasDocs(ByVal iIdEntidad As Integer, ByVal dFechaInicio As Date, ByVal dFechaFin As Date) As System.Data.IDbCommand
        Dim sSql As System.Text.StringBuilder
        Try
            sSql = New System.Text.StringBuilder
            sSql.Append("SELECT distinct Documentos.Id_Expediente, Documentos.Id_Documento, CFO_Tramite.Fecha_Alta, Documentos.Titulo, CFO_Tramite.Precio, ")
            sSql.Append("Documentos.Titulo_Complementario, CFO_Tramite.Codigo_BELLAREX, Documentos.Fecha_Visado, Id_Tratamiento_Formato ")
            ' Documentos and CFO_Tramite are both joined on the expediente and document pair, so
            ' each row describes exactly the document that received the diligencia.
            sSql.Append("FROM CFO_Diligencias INNER JOIN Documentos ON CFO_Diligencias.Id_Expediente = Documentos.Id_Expediente AND CFO_Diligencias.Id_Documento = Documentos.Id_Documento ")
            sSql.Append("INNER JOIN CFO_Tramite ON CFO_Tramite.Id_Expediente = CFO_Diligencias.Id_Expediente AND CFO_Tramite.Id_Documento = CFO_Diligencias.Id_Documento ")
            sSql.Append("WHERE CFO_Diligencias.Id_Entidad_Diligencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            ' Unlike the other date-filtered queries there is no Archivos_Categorias join here, so
            ' documents with no category 1 file are also returned; the extra day on dFechaFin
            ' works as in the queries above.
            sSql.Append(" AND Fecha_solicitada >= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaInicio))
            sSql.Append(" AND Fecha_solicitada <= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaFin.AddDays(1)) & "")
            sSql.Append(" ORDER BY Documentos.Id_Expediente, Documentos.Id_Documento")
            dbCmdSelectAparejadorDiligenciasDocs = Database.Item("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not dbCmdSelectAparejadorDiligenciasDocs Is Nothing Then
                dbCmdSelectAparejadorDiligenciasDocs.Dispose()
                dbCmdSelectAparejadorDiligenciasDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the category 1 files, with their type name in language 1 and their Ruta, for every
    ''' document that has a diligencia of entity iIdEntidad; it takes no dates, so files of all
    ''' periods are returned.
    ''' </summary>
    Public Function dbCmdSelectAparejadorDiligenciasArch(ByVal iIdEntidad As Integer) As System.Data.IDbCommand
        Dim sSql As System.Text.StringBuilder
        Try
            sSql = New System.Text.StringBuilder
            sSql.Append("SELECT distinct Archivos_Categorias.Id_Archivo, Archivos_Categorias.Id_Expediente, Archivos_Categorias.Id_Documento, Archivos_Categorias.Id_Tipo_Archivo, ")
            sSql.Append("TIPOS_Archivos_Categorias_Idiomas.Nombre, Archivos_Categorias.Fecha_Alta,Ruta ")
            sSql.Append(" FROM         CFO_Diligencias INNER JOIN ")
            ' Files are matched to the diligencia by both expediente and document, so only files
            ' attached to that specific document appear.
            sSql.Append(" Archivos_Categorias ON CFO_Diligencias.Id_Expediente = Archivos_Categorias.Id_Expediente AND  ")
            sSql.Append(" CFO_Diligencias.Id_Documento = Archivos_Categorias.Id_Documento INNER JOIN ")
            sSql.Append(" TIPOS_Archivos_Categorias_Idiomas ON  ")
            sSql.Append(" Archivos_Categorias.Id_Tipo_Archivo = TIPOS_Archivos_Categorias_Idiomas.Id_Tipo_Archivo ")
            ' The type name table is keyed by file type and category together; joining on both
            ' keeps a type number that exists in several categories from producing one row per
            ' category.
            sSql.Append(" And Archivos_Categorias.Id_Tipo_Archivo_Categoria = TIPOS_Archivos_Categorias_Idiomas.Id_Tipo_Archivo_Categoria ")
            sSql.Append("WHERE CFO_Diligencias.Id_Entidad_Diligencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sSql.Append(" AND TIPOS_Archivos_Categorias_Idiomas.Id_Idioma = 1 ")
            ' The category is fixed to 1 on both the name table and the file table, so the join
            ' above can only pick names for category 1 files.
            sSql.Append(" AND TIPOS_Archivos_Categorias_Idiomas.Id_tipo_archivo_categoria = " & Database.Item("DBCentral").QueryLiteral.FromNumber(1))
            sSql.Append(" AND Archivos_Categorias.Id_tipo_archivo_categoria = " & Database.Item("DBCentral").QueryLiteral.FromNumber(1))
            sSql.Append(" ORDER BY Archivos_Categorias.Id_Expediente, Archivos_Categorias.Id_Documento")
            dbCmdSelectAparejadorDiligenciasArch = Database.Item("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not dbCmdSelectAparejadorDiligenciasArch Is Nothing Then
                dbCmdSelectAparejadorDiligenciasArch.Dispose()
                dbCmdSelectAparejadorDiligenciasArch = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the diligencias assigned to entity iIdEntidad in the date range, straight from
    ''' CFO_Diligencias without going through CFO_Tramite, newest request first; DISTINCT and the
    ''' category join behave as in the first query.
    ''' </summary>
    Public Function dbCmdSelectAparejadorDiligenciasDil(ByVal iIdEntidad As Integer, ByVal dFechaInicio As Date, ByVal dFechaFin As Date) As System.Data.IDbCommand
        Dim sSql As System.Text.StringBuilder
        Try
            sSql = New System.Text.StringBuilder
            sSql.Append("SELECT distinct CFO_Diligencias.Id_Expediente, CFO_Diligencias.Id_Documento, CFO_Diligencias.Fecha_Solicitada, CFO_Diligencias.Fecha_Diligenciada, ")
            sSql.Append("CFO_Diligencias.Id_Estatus_Diligencia, TIPOS_Estatus_Diligencias_Idiomas.Estatus, CFO_Diligencias.Observaciones ")
            sSql.Append("FROM CFO_Diligencias INNER JOIN ")
            sSql.Append("TIPOS_Estatus_Diligencias_Idiomas ON CFO_Diligencias.Id_Estatus_Diligencia = TIPOS_Estatus_Diligencias_Idiomas.Id_Estatus_Diligencia ")
            sSql.Append("INNER JOIN Archivos_Categorias a ON a.Id_Expediente = CFO_Diligencias.Id_Expediente ")
            sSql.Append("WHERE CFO_Diligencias.Id_Entidad_Diligencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sSql.Append(" AND TIPOS_Estatus_Diligencias_Idiomas.Id_Idioma = 1 ")
            sSql.Append("AND (Fecha_Solicitada >= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaInicio))
            sSql.Append(" AND Fecha_Solicitada <= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaFin.AddDays(1)) & ")")
            sSql.Append(" AND a.Id_tipo_archivo_categoria = " & Database.Item("DBCentral").QueryLiteral.FromNumber(1))
            sSql.Append(" ORDER BY CFO_Diligencias.Fecha_Solicitada DESC")
            dbCmdSelectAparejadorDiligenciasDil = Database.Item("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not dbCmdSelectAparejadorDiligenciasDil Is Nothing Then
                dbCmdSelectAparejadorDiligenciasDil.Dispose()
                dbCmdSelectAparejadorDiligenciasDil = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' History version of the query above: same columns, filters and order, read from
    ''' CFO_Diligencias_Historico.
    ''' </summary>
    Public Function dbCmdSelectAparejadorDiligenciasDilHist(ByVal iIdEntidad As Integer, ByVal dFechaInicio As Date, ByVal dFechaFin As Date) As System.Data.IDbCommand
        Dim sSql As System.Text.StringBuilder
        Try
            sSql = New System.Text.StringBuilder
            sSql.Append("SELECT distinct CFO_Diligencias_Historico.Id_Expediente, CFO_Diligencias_Historico.Id_Documento, CFO_Diligencias_Historico.Fecha_Solicitada, CFO_Diligencias_Historico.Fecha_Diligenciada, ")
            sSql.Append("CFO_Diligencias_Historico.Id_Estatus_Diligencia, TIPOS_Estatus_Diligencias_Idiomas.Estatus, CFO_Diligencias_Historico.Observaciones ")
            sSql.Append("FROM CFO_Diligencias_Historico INNER JOIN ")
            sSql.Append("TIPOS_Estatus_Diligencias_Idiomas ON CFO_Diligencias_Historico.Id_Estatus_Diligencia = TIPOS_Estatus_Diligencias_Idiomas.Id_Estatus_Diligencia ")
            sSql.Append("INNER JOIN Archivos_Categorias a ON a.Id_Expediente = CFO_Diligencias_Historico.Id_Expediente ")
            sSql.Append("WHERE CFO_Diligencias_Historico.Id_Entidad_Diligencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sSql.Append(" AND TIPOS_Estatus_Diligencias_Idiomas.Id_Idioma = 1 ")
            sSql.Append("AND (Fecha_Solicitada >= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaInicio))
            sSql.Append(" AND Fecha_Solicitada <= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaFin.AddDays(1)) & ")")
            sSql.Append(" AND a.Id_tipo_archivo_categoria = " & Database.Item("DBCentral").QueryLiteral.FromNumber(1))
            sSql.Append(" ORDER BY CFO_Diligencias_Historico.Fecha_Solicitada DESC")
            dbCmdSelectAparejadorDiligenciasDilHist = Database.Item("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not dbCmdSelectAparejadorDiligenciasDilHist Is Nothing Then
                dbCmdSelectAparejadorDiligenciasDilHist.Dispose()
                dbCmdSelectAparejadorDiligenciasDilHist = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns, per tramite document, its OK_Tortafen flag and diligencia status, leaving out
    ''' documents whose diligencia has status 4; the rest of the filter is supplied by the caller in
    ''' sFiltroWhere.
    ''' </summary>
    Public Function dbCmdSelectCFOPropiedades(ByVal sFiltroWhere As String) As System.Data.IDbCommand
        Dim sSql As System.Text.StringBuilder
        Try
            sSql = New System.Text.StringBuilder
            sSql.Append("SELECT CFO_Tramite.Id_Expediente, CFO_Tramite.Id_Documento, CFO_Tramite.OK_Tortafen, CFO_Diligencias.Id_Estatus_Diligencia ")
            ' The LEFT OUTER JOIN keeps tramites that have no diligencia yet; for them
            ' Id_Estatus_Diligencia is NULL, which is why the condition below tests IS NULL before
            ' comparing with 4.
            sSql.Append("FROM CFO_Tramite LEFT OUTER JOIN CFO_Diligencias ON CFO_Tramite.Id_Expediente = CFO_Diligencias.Id_Expediente AND ")
            sSql.Append("CFO_Tramite.Id_Documento = CFO_Diligencias.Id_Documento ")
            ' sFiltroWhere is appended as raw SQL after AND and must be a complete condition;
            ' because AND binds tighter than OR, a filter such as "x = 1 OR y = 2" would let y = 2
            ' rows through whatever their status unless the caller wraps it in parentheses.
            sSql.Append("WHERE (Id_Estatus_Diligencia IS NULL OR Id_Estatus_Diligencia <> " & 4 & ") AND " & sFiltroWhere)

            dbCmdSelectCFOPropiedades = Database.Item("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not dbCmdSelectCFOPropiedades Is Nothing Then
                dbCmdSelectCFOPropiedades.Dispose()
                dbCmdSelectCFOPropiedades = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the diligencia statuses listed in TIPOS_Renuncias_Funciones whose Fecha_Final is
    ''' NULL, with their status text in the language given by iIdIdioma.
    ''' </summary>
    Public Function dbCmdSelectTiposRenunciasFunciones(ByVal iIdIdioma As Integer) As System.Data.IDbCommand
        Dim sSql As System.Text.StringBuilder
        Try
            sSql = New System.Text.StringBuilder
            sSql.Append("SELECT ted.Id_Estatus_Diligencia, tedi.Estatus ")
            sSql.Append("FROM TIPOS_Renuncias_Funciones ted ")
            sSql.Append("INNER JOIN TIPOS_Estatus_Diligencias_Idiomas tedi ON ted.Id_Estatus_Diligencia = tedi.Id_Estatus_Diligencia ")
            sSql.Append("WHERE tedi.Id_Idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            ' Rows with any Fecha_Final value are left out, so only entries without an end date
            ' are offered.
            sSql.Append(" AND ted.Fecha_Final IS NULL")

            dbCmdSelectTiposRenunciasFunciones = Database.Item("DBCentral").NewCommand(sSql.ToString)
        Catch ex As Exception
            If Not dbCmdSelectTiposRenunciasFunciones Is Nothing Then
                dbCmdSelectTiposRenunciasFunciones.Dispose()
                dbCmdSelectTiposRenunciasFunciones = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sSql = Nothing
        End Try
    End Function

#End Region


#Region "RENUNCIAS FUNCIONES DE COLEGIADO"

    ''' <summary>
    ''' INSERT para registrar una renuncia/función de colegiado.
    ''' </summary>
    Friend Function dbCmdInsertRenunciasFuncionesDeColegiado(ByVal iIdExpediente As Integer, _
                                                            ByVal iIdDocumento As Integer, _
                                                            ByVal iIdColegiado As Integer, _
                                                            ByVal iIdTipoRenunciaFuncion As Integer, _
                                                            ByVal iMandarAviso As Integer, _
                                                            ByVal iIdTipoDocumentacionEntregada As Generic.ServiceComponents.Number, _
                                                            ByVal sObservaciones As String, _
                                                            ByVal sInsertInto As String, _
                                                            ByVal sInsertValues As String) As System.Data.IDbCommand
        ' Numeric arguments are appended directly as text, and only sObservaciones passes through
        ' QueryLiteral; the initial capacity of 500 characters grows on its own if the optional
        ' extra columns make the statement longer.
        Dim sCmd As System.Text.StringBuilder
        Try
            sCmd = New System.Text.StringBuilder(500)

            sCmd.Append("INSERT INTO documentos_colegiados_renuncias_funciones ( id_expediente , id_documento , ")
            sCmd.Append("id_colegiado , id_tipo_renuncia_funcion, Mandar_aviso, Id_Tipo_Documentacion_Entregada, observaciones ")
            ' sInsertInto is appended straight after the observaciones column with no separator,
            ' so any extra columns must start with their own comma and must match sInsertValues in
            ' number and order.
            sCmd.Append(sInsertInto)
            sCmd.Append(") VALUES ( ")
            sCmd.Append(iIdExpediente)
            sCmd.Append(" , ")
            sCmd.Append(iIdDocumento)
            sCmd.Append(" , ")
            sCmd.Append(iIdColegiado)
            sCmd.Append(" , ")
            sCmd.Append(iIdTipoRenunciaFuncion)
            sCmd.Append(" ")
            sCmd.Append(" , ")
            sCmd.Append(iMandarAviso)
            sCmd.Append(", ")
            ' The Number value goes through Append(Object), so the SQL receives whatever its
            ' ToString produces.
            sCmd.Append(CObj(iIdTipoDocumentacionEntregada))
            sCmd.Append(", ")
            ' The observations are the only free text in the statement and are turned into a
            ' quoted literal by the DBCentral helper.
            sCmd.Append(Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones))
            sCmd.Append(" ")
            ' The values for the extra columns are placed after the observaciones value in the
            ' same way, needing their own leading comma, and the closing parenthesis is added
            ' after them.
            sCmd.Append(sInsertValues)
            sCmd.Append(")")

            dbCmdInsertRenunciasFuncionesDeColegiado = Database.Item("DBCentral").NewCommand(sCmd.ToString)
        Catch ex As Exception
            If Not dbCmdInsertRenunciasFuncionesDeColegiado Is Nothing Then dbCmdInsertRenunciasFuncionesDeColegiado.Dispose()
            dbCmdInsertRenunciasFuncionesDeColegiado = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' SELECT para recuperar las renuncias/funciones de un determinado colegiado.
    ''' </summary>
    Public Function dbCmdSelectRenunciasFuncionesDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                            ByVal iIdColegiado As Integer) As System.Data.IDbCommand
        ' Returns the renuncias/funciones recorded for one document, either for one colegiado or
        ' for all of them, with the type name from Tipos_Renuncias_Funciones_Idiomas.
        Dim sCmd As System.Text.StringBuilder
        Try
            sCmd = New System.Text.StringBuilder
            ' When Constantes.TORNERA is True the result has no
            ' ultima_modificacion_usuario_inicial and no id_tipo_documentacion_entregada columns,
            ' so code reading the rows must not expect them in that mode; otherwise the user
            ' column is given as empty text when NULL.
            If Constantes.TORNERA = False Then
                sCmd.Append(" SELECT documentos.Id_Expediente , documentos.Id_Documento , Id_Colegiado, documentos_colegiados_renuncias_funciones.Id_Tipo_Renuncia_Funcion, Mandar_Aviso ,  documentos_colegiados_renuncias_funciones.Observaciones, Nombre , isnull(Ultima_Modificacion_Usuario_Inicial,'') as ultima_modificacion_usuario_inicial, tipos_renuncias_funciones_idiomas.id_tipo_renuncia_funcion as Id_Tipo_Funcion, id_tipo_documentacion_entregada ")
            Else
                sCmd.Append(" SELECT documentos.Id_Expediente , documentos.Id_Documento , Id_Colegiado, documentos_colegiados_renuncias_funciones.Id_Tipo_Renuncia_Funcion, Mandar_Aviso ,  documentos_colegiados_renuncias_funciones.Observaciones, Nombre,  tipos_renuncias_funciones_idiomas.id_tipo_renuncia_funcion as Id_Tipo_Funcion ")
            End If
            sCmd.Append("  FROM         Documentos_Colegiados_Renuncias_Funciones INNER JOIN  Tipos_Renuncias_Funciones_Idiomas ON ")
            sCmd.Append(" Documentos_Colegiados_Renuncias_Funciones.Id_Tipo_Renuncia_Funcion = Tipos_Renuncias_Funciones_Idiomas.Id_Tipo_Renuncia_Funcion INNER JOIN ")
            sCmd.Append(" Documentos ON Documentos_Colegiados_Renuncias_Funciones.Id_Expediente = Documentos.Id_Expediente AND ")
            sCmd.Append(" Documentos_Colegiados_Renuncias_Funciones.Id_Documento = Documentos.Id_Documento ")
            sCmd.Append(" WHERE documentos.id_expediente = ")
            sCmd.Append(iIdExpediente)
            sCmd.Append(" AND documentos.id_documento = ")
            sCmd.Append(iIdDocumento)
            sCmd.Append(" ")
            ' iIdColegiado = -1 means no colegiado filter, so every colegiado of the document is
            ' returned; any other value restricts the rows to that colegiado.
            If iIdColegiado <> -1 Then
                sCmd.Append("AND id_colegiado = ")
                sCmd.Append(iIdColegiado)
                sCmd.Append(" ")
            End If
            ' The language is fixed at 2 here, unlike the report queries, which use 1, and the
            ' unqualified id_idioma refers to the name table joined above.
            sCmd.Append("AND id_idioma = ")
            sCmd.Append(2)
            sCmd.Append(" ")

            dbCmdSelectRenunciasFuncionesDeColegiado = Database.Item("DBCentral").NewCommand(sCmd.ToString)
        Catch ex As Exception
            If Not dbCmdSelectRenunciasFuncionesDeColegiado Is Nothing Then dbCmdSelectRenunciasFuncionesDeColegiado.Dispose()
            dbCmdSelectRenunciasFuncionesDeColegiado = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' DELETE para eliminar las renuncias/funciones de un colegiado.
    ''' </summary>
    Friend Function dbCmdDeleteRenunciasFuncionesDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                            ByVal iIdColegiado As Integer) As System.Data.IDbCommand
        ' Deletes every renuncia/funcion row of one colegiado on one document, whatever its type;
        ' there is no -1 wildcard here, so the colegiado must be given exactly.
        Dim sCmd As System.Text.StringBuilder
        Try
            sCmd = New System.Text.StringBuilder(310)

            sCmd.Append("DELETE ")
            sCmd.Append("FROM documentos_colegiados_renuncias_funciones ")
            sCmd.Append("WHERE id_expediente = ")
            sCmd.Append(iIdExpediente)
            sCmd.Append(" AND id_documento = ")
            sCmd.Append(iIdDocumento)
            sCmd.Append(" ")
            ' The colegiado condition is always added, so a call can never delete the rows of
            ' other colegiados on the same document.
            sCmd.Append("AND id_colegiado = ")
            sCmd.Append(iIdColegiado)
            sCmd.Append(" ")

            dbCmdDeleteRenunciasFuncionesDeColegiado = Database.Item("DBCentral").NewCommand(sCmd.ToString)
        Catch ex As Exception
            If Not dbCmdDeleteRenunciasFuncionesDeColegiado Is Nothing Then dbCmdDeleteRenunciasFuncionesDeColegiado.Dispose()
            dbCmdDeleteRenunciasFuncionesDeColegiado = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sCmd = Nothing
        End Try
    End Function
#End Region


End Module
