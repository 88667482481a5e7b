' Builds, without running, the SQL commands that write and read the order book, the file history
' tables, CFO_Tramite creation and the CFO_Diligencias rows and their history in the DBCentral
' database. Every method concatenates statement text in a StringBuilder and turns each value into
' literal text through that database's QueryLiteral. It then hands the text to NewCommand and
' returns the IDbCommand, so executing and disposing it is up to the caller. Insert and update
' builders add audit columns only when Audit reports them present. Any failure is written to the
' server log and rethrown as LogSavedException.
Imports System.Text
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server


Partial Public Module Consultas

#Region "Libro de Órdenes"


    ''' <summary>
    ''' Closes one Libro_Ordenes row. It sets Fecha_Final, forces Estado to 1 and stores sMotivo in
    ''' Motivo_Anulacion. The row is matched by Id_Orden alone, so an unknown id gives a command
    ''' that changes nothing when run.
    ''' </summary>
    Friend Function dbCmdUpdateFechaFinalLibroOrdenes(ByVal iIdOrden As Integer, ByVal sMotivo As String, ByVal oAuditValues() As Object) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            Dim sAuditSQL As String = ""
            ' The audit text is computed first because it must sit between the last SET assignment
            ' and the WHERE clause. When audit columns are absent it stays empty and the statement
            ' is unchanged.
            If Audit.IsAuditColumnsPresent Then
                sAuditSQL = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If
            sbComando.Append("UPDATE Libro_Ordenes Set ")
            ' Now is read while the text is being built, so a command run later still stores the
            ' build time, not the execution time.
            sbComando.Append("Fecha_Final = " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            sbComando.Append(",Estado = " & Database("DBCentral").QueryLiteral.FromNumber(1))
            sbComando.Append(",Motivo_Anulacion = " & Database("DBCentral").QueryLiteral.FromString(sMotivo))
            sbComando.Append(sAuditSQL)
            ' The integer id is widened to Double before FromNumber formats it. Every Integer fits
            ' in a Double exactly, so no id changes value.
            sbComando.Append(" WHERE Id_Orden = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdOrden, Double)))
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdUpdateFechaFinalLibroOrdenes IsNot Nothing Then
                dbCmdUpdateFechaFinalLibroOrdenes.Dispose()
                dbCmdUpdateFechaFinalLibroOrdenes = Nothing
            End If
            ' Every builder here ends the same way: the exception is saved to the server log first
            ' and then replaced by a new LogSavedException. That exception is created with no
            ' arguments, so the original exception is not attached to it, and callers only need to
            ' catch that one type.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Finally runs on both the return path and the rethrow path. Setting the builder to
            ' Nothing only drops the reference.
            sbComando = Nothing
        End Try
    End Function


#End Region

#Region "CFO_Archivos_Historico"

    ''' <summary>
    ''' Adds one history row for a file. It copies the caller's ids, path and original Fecha_Alta,
    ''' and sets Fecha_Final to the build time. Every id is written as a number, including -1. The
    ''' category history insert below is different: there a -1 document becomes NULL.
    ''' </summary>
    Friend Function dbCmdInsertCFOArchivoHistorico(ByVal iIdArchivo As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoArchivo As Integer, ByVal sRuta As String, ByVal dFechaAlta As DateTime, ByVal oAuditValues() As Object) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            Dim sAuditSQL As String = ""
            Dim sAuditSqlValues As String = ""
            ' Both audit strings come from the same check, so the extra column names and their
            ' values are either both present or both absent. This keeps the column count and the
            ' value count equal.
            If Audit.IsAuditColumnsPresent Then
                sAuditSQL = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditSqlValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            ' The values appended below must follow this exact column order. Adding a column means
            ' adding its value at the same position.
            sbComando.Append("INSERT INTO CFO_Archivos_Historico (Id_Archivo,Id_Expediente,Id_Documento,Id_Tipo_Archivo_CFO,Ruta,Fecha_Alta,Fecha_Final ")
            sbComando.Append(sAuditSQL & " ) VALUES ")
            sbComando.Append("( " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdArchivo, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdDocumento, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdTipoArchivo, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromString(sRuta))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(dFechaAlta))
            ' Fecha_Final comes from the server clock, so the row records when it was archived
            ' rather than any caller-supplied time.
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            ' Audit values go after the last ordinary value and before the closing parenthesis, in
            ' the same position as the audit column names in the column list.
            sbComando.Append(sAuditSqlValues & ")")
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdInsertCFOArchivoHistorico IsNot Nothing Then
                dbCmdInsertCFOArchivoHistorico.Dispose()
                dbCmdInsertCFOArchivoHistorico = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function

#End Region

#Region "Archivos_Categorias_Historico"

    ''' <summary>
    ''' Same pattern as the CFO file history insert, but for Archivos_Categorias_Historico. It adds
    ''' a classifier and a category type of the TiposCategoriasArchivos enumeration; the
    ''' enumeration's underlying number is what gets stored.
    ''' </summary>
    Friend Function dbCmdInsertArchivosCategoriasHistorico(ByVal iIdArchivo As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoArchivoCategoria As ComponentesDeServidor.Constantes.TiposCategoriasArchivos, ByVal iIdTipoArchivo As Integer, ByVal sClasificador As String, ByVal sRuta As String, ByVal dFechaAlta As DateTime, ByVal oAuditValues() As Object) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            Dim sAuditSQL As String = ""
            Dim sAuditSqlValues As String = ""
            If Audit.IsAuditColumnsPresent Then
                sAuditSQL = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditSqlValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            ' The column order differs from the parameter order: Clasificador comes fourth and the
            ' category type sixth. The value appends below follow this column list, not the
            ' signature.
            sbComando.Append("INSERT INTO Archivos_Categorias_Historico (Id_Archivo,Id_Expediente,Id_Documento,Clasificador,Id_Tipo_Archivo,id_tipo_archivo_categoria,Ruta,Fecha_Alta,Fecha_Final ")
            sbComando.Append(sAuditSQL & " ) VALUES ")
            sbComando.Append("( " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdArchivo, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            ' -1 means there is no document. For example, iIdDocumento = -1 writes NULL into
            ' Id_Documento, while 0 or any other value is written as a number.
            If iIdDocumento = -1 Then
                sbComando.Append(", NULL")
            Else
                sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdDocumento, Double)))
            End If
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromString(sClasificador))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdTipoArchivo, Double)))
            ' The enumeration member is converted to its numeric value before it is formatted.
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdTipoArchivoCategoria, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromString(sRuta))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(dFechaAlta))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            sbComando.Append(sAuditSqlValues & ")")
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdInsertArchivosCategoriasHistorico IsNot Nothing Then
                dbCmdInsertArchivosCategoriasHistorico.Dispose()
                dbCmdInsertArchivosCategoriasHistorico = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function

#End Region

#Region "CFO_Tramite"

    ''' <summary>
    ''' Creates the CFO_Tramite row for an expediente and document. Fecha_Alta is the build time and
    ''' the BELLAREX code is stored as text. Precio, OK_Tortafen and the original expediente and
    ''' document columns are not written here; dbCmdUpdateCFOTramite in the Consultas module can set
    ''' them afterwards.
    ''' </summary>
    Friend Function dbCmdInsertCFOTramite(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadTramite As Integer, ByVal sCodigoBELLAREX As String, ByVal oAuditValues() As Object) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            Dim sAuditSQL As String = ""
            Dim sAuditSqlValues As String = ""
            ' As in the other inserts, the audit column names and audit values are fetched under
            ' one check so both lists stay aligned.
            If Audit.IsAuditColumnsPresent Then
                sAuditSQL = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditSqlValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            sbComando.Append("INSERT INTO CFO_Tramite (Id_Expediente,Id_Documento,Fecha_Alta,Id_Entidad_Tramite, Codigo_BELLAREX ")
            sbComando.Append(sAuditSQL & " ) VALUES ")
            sbComando.Append("( " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdDocumento, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdEntidadTramite, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromString(sCodigoBELLAREX))
            sbComando.Append(sAuditSqlValues & ")")
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdInsertCFOTramite IsNot Nothing Then
                dbCmdInsertCFOTramite.Dispose()
                dbCmdInsertCFOTramite = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function

#End Region

#Region "CFO_Diligencias"

    ''' <summary>
    ''' Records a newly requested diligence. Fecha_Solicitada is the build time. Fecha_Diligenciada,
    ''' Id_Archivo_Diligencia and Id_Aviso start as NULL, and Utilizada and Delegada both start at
    ''' 0. Fecha_Solicitada is also one of the keys the three-argument dbCmdDeleteCFODiligencia
    ''' matches on.
    ''' </summary>
    Friend Function dbCmdInsertCFODiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadDiligencia As Integer, ByVal iEstadoDiligencia As Integer, ByVal sObservaciones As String, ByVal oAuditValues() As Object) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            Dim sAuditSQL As String = ""
            Dim sAuditSqlValues As String = ""
            If Audit.IsAuditColumnsPresent Then
                sAuditSQL = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditSqlValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            sbComando.Append("INSERT INTO CFO_Diligencias (Id_Expediente,Id_Documento,Fecha_Solicitada,Fecha_Diligenciada,Id_Archivo_Diligencia,Id_Entidad_Diligencia, ")
            sbComando.Append("Id_Estatus_Diligencia, Observaciones, Id_Aviso, Utilizada, Delegada ")
            sbComando.Append(sAuditSQL & " ) VALUES ")
            sbComando.Append("( " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdDocumento, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            ' These two NULLs fill Fecha_Diligenciada and Id_Archivo_Diligencia, in column order.
            sbComando.Append(", NULL, NULL")
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdEntidadDiligencia, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iEstadoDiligencia, Double)))
            ' In Visual Basic a Nothing string compares equal to "". So a null text and an empty
            ' text both become the literal '' rather than going through FromString, and this
            ' method never writes NULL to Observaciones.
            If sObservaciones <> "" Then
                sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromString(sObservaciones))
            Else
                sbComando.Append(", '' ")
            End If
            ' NULL fills Id_Aviso and the two zeros fill Utilizada and Delegada. The trailing
            ' space comes before any audit values.
            sbComando.Append(", NULL, 0, 0 ")
            sbComando.Append(sAuditSqlValues & ")")
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdInsertCFODiligencia IsNot Nothing Then
                dbCmdInsertCFODiligencia.Dispose()
                dbCmdInsertCFODiligencia = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Overload for a diligence whose dates and file are already known. Both dates and the file id
    ''' come from the caller and are written as values with no sentinel check. A default DateTime or
    ''' a -1 id is therefore stored as given, unlike the history insert, which turns them into NULL.
    ''' Id_Aviso is still NULL and both flags are still 0.
    ''' </summary>
    Friend Function dbCmdInsertCFODiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidadDiligencia As Integer, ByVal iEstadoDiligencia As Integer, ByVal dFechaSolicitada As DateTime, ByVal dFechaDiligenciada As DateTime, ByVal iIdArchivo As Integer, ByVal sObservaciones As String, ByVal oAuditValues() As Object) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            Dim sAuditSQL As String = ""
            Dim sAuditSqlValues As String = ""
            If Audit.IsAuditColumnsPresent Then
                sAuditSQL = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditSqlValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            sbComando.Append("INSERT INTO CFO_Diligencias (Id_Expediente,Id_Documento,Fecha_Solicitada,Fecha_Diligenciada,Id_Archivo_Diligencia,Id_Entidad_Diligencia, ")
            sbComando.Append("Id_Estatus_Diligencia, Observaciones, Id_Aviso, Utilizada, Delegada ")
            sbComando.Append(sAuditSQL & " ) VALUES ")
            sbComando.Append("( " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdDocumento, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(dFechaSolicitada))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(dFechaDiligenciada))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdArchivo, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdEntidadDiligencia, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iEstadoDiligencia, Double)))
            If sObservaciones <> "" Then
                sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromString(sObservaciones))
            Else
                sbComando.Append(", '' ")
            End If
            sbComando.Append(", NULL, 0, 0 ")
            sbComando.Append(sAuditSqlValues & ")")
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdInsertCFODiligencia IsNot Nothing Then
                dbCmdInsertCFODiligencia.Dispose()
                dbCmdInsertCFODiligencia = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes the diligence rows of one expediente and document whose Fecha_Solicitada equals the
    ''' given moment. The two-argument overload below drops the date condition.
    ''' </summary>
    Public Function dbCmdDeleteCFODiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dFechaSolicitada As DateTime) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            sbComando.Append("DELETE ")
            sbComando.Append("FROM CFO_Diligencias ")
            sbComando.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            sbComando.Append(" AND Id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdDocumento, Double)))
            sbComando.Append(" AND Fecha_Solicitada = " & Database("DBCentral").QueryLiteral.FromDateTime(dFechaSolicitada))
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdDeleteCFODiligencia IsNot Nothing Then
                dbCmdDeleteCFODiligencia.Dispose()
                dbCmdDeleteCFODiligencia = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes every diligence row of the expediente and document, whatever its request date or
    ''' status.
    ''' </summary>
    Public Function dbCmdDeleteCFODiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            sbComando.Append("DELETE ")
            sbComando.Append("FROM CFO_Diligencias ")
            sbComando.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            sbComando.Append(" AND Id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdDocumento, Double)))
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdDeleteCFODiligencia IsNot Nothing Then
                dbCmdDeleteCFODiligencia.Dispose()
                dbCmdDeleteCFODiligencia = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function


#End Region


#Region "CFO_Diligencias_Historico"

    ''' <summary>
    ''' Copies one diligence into CFO_Diligencias_Historico, taking every column as an argument and
    ''' adding Fecha_Final as the build time. Missing values are marked by defaults: Nothing dates
    ''' and -1 ids become NULL, while -1 for Utilizada or Delegada becomes 0. For example,
    ''' dFechaDiligenciada = Nothing, iIdAviso = 5 and iDelegada = -1 write NULL, 5 and 0 in those
    ''' columns.
    ''' </summary>
    Friend Function dbCmdInsertCFODiligenciaHistorico(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dFechaSolicitada As DateTime, ByVal dFechaDiligenciada As DateTime, ByVal iIdArchivoDiligencia As Integer, ByVal iIdEntidadDiligencia As Integer, ByVal iEstadoDiligencia As Integer, ByVal sObservaciones As String, ByVal iIdAviso As Integer, ByVal iUtilizada As Integer, ByVal iDelegada As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            Dim sAuditSQL As String = ""
            Dim sAuditSqlValues As String = ""
            If Audit.IsAuditColumnsPresent Then
                sAuditSQL = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditSqlValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            sbComando.Append("INSERT INTO CFO_Diligencias_Historico (Id_Expediente,Id_Documento,Fecha_Solicitada,Fecha_Diligenciada,Id_Archivo_Diligencia,Id_Entidad_Diligencia, ")
            sbComando.Append("Id_Estatus_Diligencia, Observaciones, Id_Aviso, Utilizada, Delegada, Fecha_Final ")
            sbComando.Append(sAuditSQL & " ) VALUES ")
            sbComando.Append("( " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdDocumento, Double)))
            ' Comparing a DateTime with Nothing tests for its default value, DateTime.MinValue. An
            ' unset date is therefore stored as NULL instead of as that year-one date.
            If dFechaSolicitada = Nothing Then
                sbComando.Append(", NULL")
            Else
                sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(dFechaSolicitada))
            End If
            If dFechaDiligenciada = Nothing Then
                sbComando.Append(", NULL")
            Else
                sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(dFechaDiligenciada))
            End If
            ' -1 means there is no diligence file, so the column gets NULL.
            If iIdArchivoDiligencia = -1 Then
                sbComando.Append(", NULL")
            Else
                sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdArchivoDiligencia, Double)))
            End If
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdEntidadDiligencia, Double)))
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iEstadoDiligencia, Double)))
            ' Unlike the CFO_Diligencias inserts, the observations go straight through FromString
            ' with no empty-text branch.
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromString(sObservaciones))
            If iIdAviso = -1 Then
                sbComando.Append(", NULL")
            Else
                sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdAviso, Double)))
            End If
            ' For these two flags, -1 means no value, but the column receives 0 rather than NULL.
            If iUtilizada = -1 Then
                sbComando.Append(", 0 ")
            Else
                sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iUtilizada, Double)))
            End If
            If iDelegada = -1 Then
                sbComando.Append(", 0 ")
            Else
                sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(CType(iDelegada, Double)))
            End If
            ' Fecha_Final is the archiving moment, taken from the server clock at build time.
            sbComando.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
            sbComando.Append(sAuditSqlValues & ")")
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdInsertCFODiligenciaHistorico IsNot Nothing Then
                dbCmdInsertCFODiligenciaHistorico.Dispose()
                dbCmdInsertCFODiligenciaHistorico = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function

#End Region

#Region "Select"

    ''' <summary>
    ''' Lists the diligences of one expediente and document, newest request first. When bUtilizadas
    ''' is False, rows with Id_Estatus_Diligencia 4 are left out; when it is True, rows of every
    ''' status come back. This overload does not return Utilizada or Delegada.
    ''' </summary>
    Public Function dbCmdSelectCFODiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bUtilizadas As Boolean) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            sbComando.Append("SELECT Id_Documento,Fecha_Solicitada,Fecha_Diligenciada,Id_Archivo_Diligencia,Id_Entidad_Diligencia,Id_Estatus_Diligencia,Observaciones,Id_Aviso ")
            sbComando.Append("FROM CFO_Diligencias ")
            sbComando.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            sbComando.Append(" AND Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdDocumento, Double)))
            If Not bUtilizadas Then
                sbComando.Append(" AND Id_Estatus_Diligencia <> " & Database("DBCentral").QueryLiteral.FromNumber(4))
            End If
            sbComando.Append(" ORDER BY Fecha_Solicitada DESC")
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdSelectCFODiligencia IsNot Nothing Then
                dbCmdSelectCFODiligencia.Dispose()
                dbCmdSelectCFODiligencia = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same rows and order as the overload above with no status filter, and it also returns
    ''' Utilizada and Delegada.
    ''' </summary>
    Public Function dbCmdSelectCFODiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            sbComando.Append("SELECT Id_Documento,Fecha_Solicitada,Fecha_Diligenciada,Id_Archivo_Diligencia,Id_Entidad_Diligencia,Id_Estatus_Diligencia,Observaciones,Id_Aviso,Utilizada,Delegada ")
            sbComando.Append("FROM CFO_Diligencias ")
            sbComando.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            sbComando.Append(" AND Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdDocumento, Double)))
            sbComando.Append(" ORDER BY Fecha_Solicitada DESC")
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdSelectCFODiligencia IsNot Nothing Then
                dbCmdSelectCFODiligencia.Dispose()
                dbCmdSelectCFODiligencia = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the archived copies of one expediente and document's diligences, including
    ''' Fecha_Final. There is no ORDER BY, so the row order is whatever the database returns.
    ''' </summary>
    Public Function dbCmdSelectCFODiligenciasHistorico(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            sbComando.Append("SELECT Id_Documento,Fecha_Solicitada,Fecha_Diligenciada,Id_Archivo_Diligencia,Id_Entidad_Diligencia,Id_Estatus_Diligencia,Observaciones,Id_Aviso,Utilizada,Delegada,Fecha_Final ")
            sbComando.Append("FROM CFO_Diligencias_Historico ")
            sbComando.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            sbComando.Append(" AND Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdDocumento, Double)))
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdSelectCFODiligenciasHistorico IsNot Nothing Then
                dbCmdSelectCFODiligenciasHistorico.Dispose()
                dbCmdSelectCFODiligenciasHistorico = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the CFO_Diligencias rows that meet a condition built by the caller. sFiltro is
    ''' appended verbatim after WHERE, so it must be complete SQL with its values already formatted
    ''' as literals. An empty filter or "()" adds no WHERE at all, so every row of the table comes
    ''' back.
    ''' </summary>
    Public Function dbCmdSelectCFODiligencia(ByVal sFiltro As String) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            sbComando.Append("SELECT Id_Expediente,Id_Documento,Fecha_Solicitada,Fecha_Diligenciada,Id_Archivo_Diligencia,Id_Entidad_Diligencia,Id_Estatus_Diligencia,Observaciones,Id_Aviso,Utilizada,Delegada ")
            sbComando.Append("FROM CFO_Diligencias ")
            If (sFiltro <> "" AndAlso sFiltro <> "()") Then
                sbComando.Append(" WHERE " & sFiltro)
            End If
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdSelectCFODiligencia IsNot Nothing Then
                dbCmdSelectCFODiligencia.Dispose()
                dbCmdSelectCFODiligencia = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function

    ''' <summary>
    ''' All diligences of an expediente across all its documents, with Id_Expediente in the result
    ''' and no ordering.
    ''' </summary>
    Public Function dbCmdSelectCFODiligencia(ByVal iIdExpediente As Integer) As IDbCommand
        Dim sbComando As StringBuilder
        Try
            sbComando = New StringBuilder
            sbComando.Append("SELECT Id_Expediente,Id_Documento,Fecha_Solicitada,Fecha_Diligenciada,Id_Archivo_Diligencia,Id_Entidad_Diligencia,Id_Estatus_Diligencia,Observaciones,Id_Aviso,Utilizada,Delegada ")
            sbComando.Append("FROM CFO_Diligencias ")
            sbComando.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(CType(iIdExpediente, Double)))
            Return Database("DBCentral").NewCommand(sbComando.ToString)
        Catch ex As Exception
            If dbCmdSelectCFODiligencia IsNot Nothing Then
                dbCmdSelectCFODiligencia.Dispose()
                dbCmdSelectCFODiligencia = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbComando = Nothing
        End Try
    End Function


#End Region

End Module
