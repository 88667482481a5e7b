' Builds, without executing, the SQL for CFO_Tramite and the diligence updates tied to it, plus
' lookups that list one handling entity's expedientes, documents and files, all against the
' DBCentral database. As in the other Consultas code, each method concatenates text with values
' formatted by QueryLiteral and returns the IDbCommand from NewCommand, for the caller to run and
' dispose. The update builders treat -1 and empty strings as "leave unchanged" markers and join
' only the chosen assignments with commas. Audit assignments from the imported Audit members go in
' before the WHERE. Failures are logged on the server and rethrown as LogSavedException.
Imports System.Text
Imports Generic.Databases
Imports Generic.Databases.Audit
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic
Imports SolteVan.ComponentesDeServidor

Partial Public Module Consultas

    ''' <summary>
    ''' Finds the distinct expediente, document and handling entity of CFO_Tramite rows that have at
    ''' least one diligence with a status other than 4 and at least one Archivos_Categorias row of
    ''' category 1. Both joins match on Id_Expediente only. Each trámite row is therefore repeated
    ''' once for every pairing of a diligence and a file, and DISTINCT collapses those repeats.
    ''' </summary>
    Public Function dbCmdSelectCFOTramiteCFODiligenciaCFOArchivos(ByVal sFiltro As String) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder

            oStrSql.Append(" Select distinct ")
            oStrSql.Append(" cfo_tramite.id_expediente, cfo_tramite.id_documento, id_Entidad_tramite ")
            oStrSql.Append(" FROM CFO_Tramite INNER JOIN  ")
            oStrSql.Append("CFO_Diligencias ON CFO_Tramite.Id_Expediente = CFO_Diligencias.Id_Expediente INNER JOIN ")
            oStrSql.Append("Archivos_Categorias ON CFO_Tramite.Id_Expediente = Archivos_Categorias.Id_Expediente ")
            oStrSql.Append(" WHERE Id_Estatus_Diligencia <> " & Database.Item("DBCentral").QueryLiteral.FromNumber(4.0))
            ' sFiltro is ANDed in as raw text, and an empty filter or "()" adds nothing.
            ' Id_Expediente and Id_Documento exist in several of the joined tables, so a filter
            ' that names them needs a table prefix.
            If sFiltro <> "" AndAlso sFiltro <> "()" Then
                oStrSql.Append(" AND " & sFiltro)
            End If
            '19-03-2014
            oStrSql.Append(" AND Archivos_Categorias.id_tipo_archivo_categoria=" & Database.Item("DBCentral").QueryLiteral.FromNumber(1.0))

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Updates the diligence rows of an expediente and document, setting only fields whose argument
    ''' is not a marker: -1 for status, file and aviso, "" for observations. For example, status 2
    ''' with file 7, aviso -1 and no observations gives SET Fecha_Diligenciada = now,
    ''' Id_Archivo_Diligencia = 7, Id_Estatus_Diligencia = 2.
    ''' </summary>
    Friend Function dbCmdUpdateCFODiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstatusDiligencia As Integer, ByVal iIdArchivoDiligencia As Integer, ByVal iIdAviso As Integer, ByVal sObservaciones As String, ByVal oAuditUpdate As Object()) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder
            Dim sAuditUpdate As String = ""
            If IsAuditColumnsPresent() Then
                sAuditUpdate = GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            'update
            oStrSql.Append("UPDATE CFO_Diligencias SET ")
            ' The diligence date and file are written only when the new status is 2 and a file id
            ' is given. With status 2 and file -1, or with any other status, both columns keep
            ' their stored values.
            If iIdEstatusDiligencia = 2 Then
                If iIdArchivoDiligencia <> -1 Then
                    oStrSql.Append("Fecha_Diligenciada = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now()) & ", ")
                    oStrSql.Append("Id_Archivo_Diligencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivoDiligencia))
                End If
            End If
            If iIdEstatusDiligencia <> -1 Then
                ' The fixed prefix is a strict prefix of the text once an assignment has followed
                ' SET. A shorter prefix compares as less, so Compare returns -1 and a comma is
                ' needed first. When nothing has been added yet, the two strings are equal,
                ' Compare returns 0 and no comma is written.
                If String.Compare("UPDATE CFO_Diligencias SET ", oStrSql.ToString) = -1 Then
                    'Es el primer valor a añadir, pero no el primer valor del UPDATE
                    oStrSql.Append(", ")
                End If
                oStrSql.Append("Id_Estatus_Diligencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatusDiligencia))
            End If
            If iIdAviso <> -1 Then
                If String.Compare("UPDATE CFO_Diligencias SET ", oStrSql.ToString) = -1 Then
                    'Es el primer valor a añadir, pero no el primer valor del UPDATE
                    oStrSql.Append(", ")
                End If
                oStrSql.Append("Id_Aviso = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAviso))
            End If
            If sObservaciones <> "" Then
                If String.Compare("UPDATE CFO_Diligencias SET ", oStrSql.ToString) = -1 Then
                    'Es el primer valor a añadir, pero no el primer valor del UPDATE
                    oStrSql.Append(", ")
                End If
                oStrSql.Append("Observaciones = " & Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones))
            End If
            ' The audit assignments follow the last field and come before WHERE, so they become
            ' part of the SET list.
            oStrSql.Append(sAuditUpdate)
            oStrSql.Append(" WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStrSql.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' This overload skips rows whose status is already 4; the nine-argument overload below
            ' has no such guard.
            oStrSql.Append(" AND Id_Estatus_Diligencia <> " & Database.Item("DBCentral").QueryLiteral.FromNumber(4.0))

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function


    ''' <summary>
    ''' Same rules as the overload above, except that Utilizada and Delegada can also be set through
    ''' the -1 marker and there is no status 4 guard. It therefore reaches every diligence row of
    ''' the expediente and document.
    ''' </summary>
    Friend Function dbCmdUpdateCFODiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstatusDiligencia As Integer, ByVal iIdArchivoDiligencia As Integer, ByVal iIdAviso As Integer, ByVal sObservaciones As String, ByVal iUtilizada As Integer, ByVal iDelegada As Integer, ByVal oAuditUpdate As Object()) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder
            Dim sAuditUpdate As String = ""
            If IsAuditColumnsPresent() Then
                sAuditUpdate = GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            'update
            oStrSql.Append("UPDATE CFO_Diligencias SET ")
            ' The date and file follow the same rule as above: written only for status 2 with a
            ' real file id, and the date is taken from the server clock at build time.
            If iIdEstatusDiligencia = 2 Then
                If iIdArchivoDiligencia <> -1 Then
                    oStrSql.Append("Fecha_Diligenciada = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now()) & ", ")
                    oStrSql.Append("Id_Archivo_Diligencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivoDiligencia))
                End If
            End If
            If iIdEstatusDiligencia <> -1 Then
                If String.Compare("UPDATE CFO_Diligencias SET ", oStrSql.ToString) = -1 Then
                    'Es el primer valor a añadir, pero no el primer valor del UPDATE
                    oStrSql.Append(", ")
                End If
                oStrSql.Append("Id_Estatus_Diligencia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatusDiligencia))
            End If
            If iIdAviso <> -1 Then
                If String.Compare("UPDATE CFO_Diligencias SET ", oStrSql.ToString) = -1 Then
                    'Es el primer valor a añadir, pero no el primer valor del UPDATE
                    oStrSql.Append(", ")
                End If
                oStrSql.Append("Id_Aviso = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAviso))
            End If
            If sObservaciones <> "" Then
                If String.Compare("UPDATE CFO_Diligencias SET ", oStrSql.ToString) = -1 Then
                    'Es el primer valor a añadir, pero no el primer valor del UPDATE
                    oStrSql.Append(", ")
                End If
                oStrSql.Append("Observaciones = " & Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones))
            End If
            ' The flags are compared only against -1, so 0 is a real value and is written.
            If iUtilizada <> -1 Then
                If String.Compare("UPDATE CFO_Diligencias SET ", oStrSql.ToString) = -1 Then
                    'Es el primer valor a añadir, pero no el primer valor del UPDATE
                    oStrSql.Append(", ")
                End If
                oStrSql.Append("Utilizada = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iUtilizada))
            End If
            If iDelegada <> -1 Then
                If String.Compare("UPDATE CFO_Diligencias SET ", oStrSql.ToString) = -1 Then
                    'Es el primer valor a añadir, pero no el primer valor del UPDATE
                    oStrSql.Append(", ")
                End If
                oStrSql.Append("Delegada = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iDelegada))
            End If
            oStrSql.Append(sAuditUpdate)
            oStrSql.Append(" WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStrSql.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Resets every diligence of the expediente and document with one fixed statement.
    ''' Fecha_Diligenciada, Id_Archivo_Diligencia and Id_Aviso become NULL, Id_Estatus_Diligencia
    ''' becomes 3 and Delegada becomes 1. Observaciones, Utilizada and Fecha_Solicitada keep their
    ''' stored values, and no status condition limits which rows change.
    ''' </summary>
    Friend Function dbCmdUpdateCFODiligenciaDenegar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditUpdate As Object()) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder
            Dim sAuditUpdate As String = ""
            If IsAuditColumnsPresent() Then
                sAuditUpdate = GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            'update
            oStrSql.Append("UPDATE CFO_Diligencias SET ")
            oStrSql.Append("Fecha_Diligenciada = NULL, ")
            oStrSql.Append("Id_Archivo_Diligencia = NULL, ")
            oStrSql.Append("Id_Estatus_Diligencia = 3, ")
            oStrSql.Append("Id_Aviso = NULL, ")
            ' The assignments before this one each end with a comma. This last one ends with a
            ' space, so the audit text follows it directly.
            oStrSql.Append("Delegada = 1 ")
            oStrSql.Append(sAuditUpdate)
            oStrSql.Append(" WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStrSql.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Sets Id_Aviso on all diligences of the expediente and document. The aviso id is joined into
    ''' the text by Visual Basic string conversion instead of QueryLiteral. There is no -1 marker,
    ''' so -1 is stored as written, and no audit columns are added.
    ''' </summary>
    Friend Function dbCmdUpdateCFODiligenciaIdAviso(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdAviso As Integer) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder
            oStrSql.Append("UPDATE CFO_Diligencias SET Id_Aviso=" & iIdAviso)
            oStrSql.Append(" WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStrSql.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Fills the optional CFO_Tramite columns of one expediente and document. Precio and
    ''' OK_Tortafen are written when greater than -1, and the BELLAREX code when it is not empty.
    ''' The original expediente and document are written only as a pair, when both differ from -1.
    ''' For example, dPrecio = -1, iRevisionTORTAFEN = 1, an empty code and both originals at -1
    ''' give SET OK_Tortafen = 1 alone.
    ''' </summary>
    Friend Function dbCmdUpdateCFOTramite(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dPrecio As Double, ByVal iRevisionTORTAFEN As Integer, ByVal sCodigoBELLAREX As String, ByVal iIdExpedienteOriginal As Integer, ByVal iIdDocumentoOriginal As Integer, ByVal oAuditUpdate As Object()) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder
            Dim sAuditUpdate As String = ""
            If IsAuditColumnsPresent() Then
                sAuditUpdate = GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            oStrSql.Append("UPDATE CFO_tramite SET ")
            ' The test is > -1, so a price of 0 or -0.5 is still written; only -1 and lower are
            ' skipped.
            If dPrecio > -1 Then
                oStrSql.Append("Precio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(dPrecio))
            End If
            ' Each later field decides whether it needs a leading comma by re-testing the
            ' conditions of the fields written before it. A new field must repeat the tests of all
            ' earlier fields.
            If iRevisionTORTAFEN > -1 Then
                If dPrecio > -1 Then
                    oStrSql.Append(", ")
                End If
                oStrSql.Append("OK_Tortafen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iRevisionTORTAFEN))
            End If
            If sCodigoBELLAREX <> "" Then
                If dPrecio > -1 OrElse iRevisionTORTAFEN > -1 Then
                    oStrSql.Append(", ")
                End If
                oStrSql.Append("Codigo_BELLAREX = " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoBELLAREX))
            End If
            '26-03-2013  Sólo hay un idExpediente e iDocumentoOriginales
            If iIdExpedienteOriginal <> -1 And iIdDocumentoOriginal <> -1 Then
                ' Inside the pair branch, a comma is needed when any of the three earlier fields
                ' was written.
                If (dPrecio > -1 OrElse iRevisionTORTAFEN > -1) Or sCodigoBELLAREX <> "" Then
                    oStrSql.Append(", ")
                End If
                ' Both original ids are written together; if only one of them is -1, neither
                ' column changes.
                oStrSql.Append("id_expediente_original= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpedienteOriginal))
                oStrSql.Append(", ")
                oStrSql.Append("id_documento_original= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentoOriginal))
            End If
            ' The audit assignments are appended after the last field and before WHERE, like in
            ' the diligence updates.
            oStrSql.Append(sAuditUpdate)
            oStrSql.Append(" WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStrSql.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function


    ''' <summary>
    ''' Reads the full CFO_Tramite row of one expediente and document, including the columns that
    ''' dbCmdUpdateCFOTramite fills.
    ''' </summary>
    Public Function dbCmdSelectCFOTramite(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder

            oStrSql.Append("SELECT Id_Expediente, Id_Documento, Fecha_Alta, Id_Entidad_Tramite, Precio, OK_Tortafen, Codigo_BELLAREX,id_expediente_original, id_documento_original ")
            oStrSql.Append("FROM CFO_Tramite ")
            oStrSql.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStrSql.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

    '29/09/09
    Public Function dbCmdSelectExpedienteCOAGdeCodigoCOOAAT(ByVal sCodigoCOOAAT As String) As IDbCommand
        ' Returns Expediente_Codigo for every expediente whose CFO_Tramite row has the given value
        ' in Codigo_BELLAREX. Several rows come back if several trámites share the code, and none
        ' if no trámite has it.
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder

            oStrSql.Append("SELECT Expediente_Codigo ")
            oStrSql.Append("FROM CFO_Tramite INNER JOIN Expedientes ON CFO_Tramite.Id_Expediente=Expedientes.Id_Expediente ")
            oStrSql.Append("WHERE Codigo_BELLAREX = " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoCOOAAT))

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Reads trámite rows that match a condition built by the caller and appended as raw text.
    ''' </summary>
    Public Function dbCmdSelectCFOTramite(ByVal sFiltro As String) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder

            oStrSql.Append("SELECT Id_Expediente, Id_Documento, Fecha_Alta, Id_Entidad_Tramite, Precio, OK_Tortafen ")
            oStrSql.Append("FROM CFO_Tramite ")
            If sFiltro = "" Or sFiltro = "()" Then
                ' Unlike dbCmdSelectCFODiligencia with a filter, an empty filter or "()" gives a
                ' condition that is never true, so the command returns no rows instead of the
                ' whole table.
                oStrSql.Append("WHERE 1=0 ")
            Else
                oStrSql.Append("WHERE " & sFiltro)
            End If

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Returns Id_Entidad_Colegio_Aparejadores from DATOS_ENTIDADES_Ayuntamientos, matching the
    ''' given municipality id against Id_Area.
    ''' </summary>
    Public Function dbCmdSelectColegioAparejadoresFromAyuntamiento(ByVal iIdMunicipio As Integer) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder

            oStrSql.Append("SELECT Id_Entidad_Colegio_Aparejadores ")
            oStrSql.Append("FROM  DATOS_ENTIDADES_Ayuntamientos ")
            oStrSql.Append("WHERE Id_Area = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdMunicipio))

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Lists the expediente's documents whose Id_Tipo_Documento_Titulo is 95, latest Fecha_Entrada
    ''' first, so the first row read is the most recent such document.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDiligenciaDeExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder

            oStrSql.Append("SELECT Id_Documento ")
            oStrSql.Append("FROM Documentos ")
            oStrSql.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oStrSql.Append(" AND Id_Tipo_Documento_Titulo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(95.0))
            oStrSql.Append(" ORDER BY Fecha_Entrada DESC")

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Lists the entity's trámites that have a diligence requested within a range of days, newest
    ''' request first. Each row carries the expediente code, title and a one-line address built in a
    ''' subquery.
    ''' </summary>
    Public Function dbCmdSelectAparejadorTramitacionesTra(ByVal iIdEntidad As Integer, ByVal dFechaInicio As Date, ByVal dFechaFin As Date) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder

            '19-07-2011
            oStrSql.Append("SELECT distinct CFO_Tramite.Id_Expediente,CFO_Tramite.Id_Documento, Expedientes.Expediente_Codigo, Expedientes.Titulo, ")
            ' The address is built from one domicile row: Calle, then Numero, Piso and the postal
            ' code preceded by ' CP. ', each only when not NULL, then the municipality name in
            ' language 1. TOP 1 has no ORDER BY, so which of several domiciles is used is left to
            ' the database.
            oStrSql.Append("(SELECT TOP 1 DATOS_Domicilios.Calle + ', ' + CASE WHEN DATOS_Domicilios.Numero IS NULL ")
            oStrSql.Append("THEN '' ELSE DATOS_Domicilios.Numero + ' ' END + CASE WHEN DATOS_Domicilios.Piso IS NULL ")
            oStrSql.Append("THEN '' ELSE DATOS_Domicilios.Piso + ' ' END + CASE WHEN DATOS_Domicilios.Codigo_Postal IS NULL ")
            oStrSql.Append("THEN '' ELSE ' CP. ' + DATOS_Domicilios.Codigo_Postal END + ', ' + TIPOS_Areas_Geograficas_Idiomas.Nombre ")
            oStrSql.Append("FROM DATOS_Objetos_Domicilios INNER JOIN DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio INNER JOIN ")
            oStrSql.Append("TIPOS_Areas_Geograficas_Idiomas ON DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area ")
            oStrSql.Append("WHERE (DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = expedientes.Id_Expediente) AND ")
            oStrSql.Append("(TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 1)) AS Domicilio, CFO_Tramite.Fecha_Alta, CFO_Diligencias.Fecha_Solicitada ")
            oStrSql.Append("FROM CFO_Tramite INNER JOIN Expedientes ON Expedientes.Id_Expediente = CFO_Tramite.Id_Expediente ")
            ' The diligence join uses both expediente and document, so each diligence of a trámite
            ' yields its own row. DISTINCT removes only rows that match in every selected column,
            ' and Fecha_Solicitada is one of those columns.
            oStrSql.Append("INNER JOIN CFO_Diligencias ON CFO_Diligencias.Id_Expediente = CFO_Tramite.Id_Expediente AND CFO_Diligencias.Id_Documento = CFO_Tramite.Id_Documento ")
            oStrSql.Append("WHERE CFO_Tramite.Id_Entidad_Tramite = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            ' The upper bound is the day after dFechaFin and is compared with <=, so any time on
            ' the end day is included. For an end day D, rows up to D+1 at 00:00 are returned,
            ' that exact moment included.
            oStrSql.Append(" AND (Fecha_Solicitada >= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaInicio))
            oStrSql.Append(" AND Fecha_Solicitada <= " & Database.Item("DBCentral").QueryLiteral.FromDate(dFechaFin.AddDays(1.0)) & ")")
            oStrSql.Append(" ORDER BY CFO_Diligencias.Fecha_Solicitada DESC")

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Lists every document the entity handles through CFO_Tramite, joined on both expediente and
    ''' document. It returns price, BELLAREX code and visa date, ordered by expediente and then
    ''' document.
    ''' </summary>
    Public Function dbCmdSelectAparejadorTramitacionesDocs(ByVal iIdEntidad As Integer) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder

            '19-07-2011
            oStrSql.Append("SELECT distinct Documentos.Id_Expediente, Documentos.Id_Documento, CFO_Tramite.Fecha_Alta, Documentos.Titulo, CFO_Tramite.Precio, ")
            oStrSql.Append("Documentos.Titulo_Complementario, CFO_Tramite.Codigo_BELLAREX, Documentos.Fecha_Visado, id_tratamiento_formato ")
            oStrSql.Append("FROM CFO_Tramite INNER JOIN Documentos ON CFO_Tramite.Id_Expediente = Documentos.Id_Expediente AND CFO_Tramite.Id_Documento = Documentos.Id_Documento ")
            oStrSql.Append("WHERE CFO_Tramite.Id_Entidad_Tramite = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            oStrSql.Append(" ORDER BY Documentos.Id_Expediente, Documentos.Id_Documento")

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

    ''' <summary>
    ''' Lists the category files attached to the entity's trámite documents, with their type name in
    ''' language 1.
    ''' </summary>
    Public Function dbCmdSelectAparejadorTramitacionesArch(ByVal iIdEntidad As Integer) As IDbCommand
        Dim oStrSql As StringBuilder
        Dim oCmd As IDbCommand = Nothing
        Try
            oStrSql = New StringBuilder

            '19-07-2011
            oStrSql.Append("SELECT distinct Archivos_Categorias.Id_Archivo, Archivos_Categorias.Id_Expediente, Archivos_Categorias.Id_Documento, Archivos_Categorias.Id_Tipo_Archivo, ")
            oStrSql.Append("TIPOS_Archivos_Categorias_Idiomas.Nombre, Archivos_Categorias.Fecha_Alta,Ruta ")
            oStrSql.Append("FROM CFO_Tramite INNER JOIN Archivos_Categorias ON CFO_Tramite.Id_Expediente = Archivos_Categorias.Id_Expediente AND ")
            oStrSql.Append("CFO_Tramite.Id_Documento = Archivos_Categorias.Id_Documento INNER JOIN ")
            oStrSql.Append("TIPOS_Archivos_Categorias_Idiomas ON Archivos_Categorias.Id_Tipo_Archivo = TIPOS_Archivos_Categorias_Idiomas.Id_Tipo_Archivo ")
            oStrSql.Append("WHERE CFO_Tramite.Id_Entidad_Tramite = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            oStrSql.Append(" AND TIPOS_Archivos_Categorias_Idiomas.Id_Idioma = 1 ")
            ' Category 1 is required on both Archivos_Categorias and the type-name table. The name
            ' join matches on Id_Tipo_Archivo only, so this keeps each file paired with the name
            ' defined for that category.
            oStrSql.Append(" AND Archivos_Categorias.id_tipo_archivo_categoria=" & Database.Item("DBCentral").QueryLiteral.FromNumber(1.0))
            oStrSql.Append(" AND Tipos_Archivos_Categorias_idiomas.id_tipo_archivo_categoria=" & Database.Item("DBCentral").QueryLiteral.FromNumber(1.0))
            oStrSql.Append(" ORDER BY Archivos_Categorias.Id_Expediente, Archivos_Categorias.Id_Documento")

            oCmd = Database.Item("DBCentral").NewCommand(oStrSql.ToString)
        Catch oEx As Exception
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            oStrSql = Nothing
        End Try
        Return oCmd
    End Function

End Module
