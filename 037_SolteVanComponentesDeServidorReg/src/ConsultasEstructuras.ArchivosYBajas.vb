' Builds, without running them, the database commands that read and close out documentary
' structures, their linked files and related tracking rows in the database registered as
' DBCentral. Every function follows one pattern: it concatenates SQL text in a StringBuilder,
' embeds each value through that database's QueryLiteral helpers, and hands the text to
' NewCommand. The caller executes the returned IDbCommand and must dispose it. Read queries return
' open or ended file links by document, by structure or by parent structure. The updates stamp
' fecha_final or change other columns, several of them with the current time taken when the
' command is built. Any failure is written to the log file and raised again as LogSavedException,
' so callers see one exception type whatever went wrong.
Imports System.Text
Imports Generic.Log.Server.LogServer
Imports Generic.Databases
Imports Generic.Log
Imports System.Data.SqlClient

Partial Friend Module ConsultasEstructuras

 ''' <summary>
 ''' Returns path, ID_ESTADO_INFORMATICO, link end date and id for each file whose link is still
 ''' open (link fecha_final null) and whose ID_ESTADO_INFORMATICO is 0, over every structure of the
 ''' given expediente and documento. There is one row per open link, so a file linked to two
 ''' matching structures comes back twice.
 ''' </summary>
 Friend Function dbCmdSelectArchivosDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(532)
   sql.Append("SELECT archivos.ruta , archivos.id_estado_informatico , estructura_documental_archivos.fecha_final,archivos.id_archivo ")
   sql.Append("FROM (estructura_documental ")
   sql.Append("INNER JOIN estructura_documental_archivos ON estructura_documental.id_estructura ")
   sql.Append("= estructura_documental_archivos.id_estructura) ")
   sql.Append("INNER JOIN archivos ON estructura_documental_archivos.id_archivo = archivos.id_archivo ")
   sql.Append("WHERE ( estructura_documental_archivos.fecha_final IS NULL ) AND ( ")
   sql.Append("ARCHIVOS.ID_ESTADO_INFORMATICO = 0 ) AND ( estructura_documental.id_expediente ")
   sql.Append("= " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ") ")
   sql.Append(" AND ( estructura_documental.id_documento ")
   sql.Append("= " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
   sql.Append(") ")

   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   ' The original exception is logged here and replaced by a new LogSavedException that carries
   ' none of its details, so the log file is the only place the cause is recorded.
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  
  ' The command is returned neither executed nor disposed; from here on its lifetime belongs to
  ' the caller.
  Return oCmd

 End Function

 ''' <summary>
 ''' Returns all Archivos columns for every file ever linked to the structure, whether the link is
 ''' open or closed. It adds the link's fecha_final and id_estructura so callers can tell the
 ''' current file (fecha_final null) from earlier ones. An unknown id yields zero rows.
 ''' </summary>
 Friend Function dbCmdSelectArchivoDeEstructura(ByVal iIdEstructura As Integer) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(186)
   sql.Append("SELECT Archivos.*,estructura_documental_archivos.fecha_final,estructura_documental_archivos.id_estructura ")
   sql.Append("FROM estructura_documental_archivos INNER JOIN Archivos on estructura_documental_archivos.id_archivo=Archivos.id_Archivo")
   sql.Append(" WHERE estructura_documental_archivos.id_estructura = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function
 ''' <summary>
 ''' Lists the files of the still-open child structures of a parent, with the data of each child and
 ''' of the parent. The title filter is applied only when sNombresArchivosSeleccionar is not empty.
 ''' The import exclusion is applied only when the ActivarTraza setting is 1.
 ''' </summary>
 Friend Function dbCmdSelectArchivosDeEstructuraPadre(ByVal iIdEstructuraPadre As Integer, ByVal sNombresArchivosSeleccionar As String, ByVal bExcluirEstructurasImportadasVersionProcedencia As Boolean) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(186)
   ' Fecha_Final here is the link's end date, while Fecha_Final_Archivo is the child structure's
   ' own end date. Because of the WHERE filter below, Fecha_Final_Archivo is null on every
   ' returned row.
   sql.Append(" SELECT A.Ruta, A.Id_Archivo, EDA.Fecha_Final, ED.Id_Documentacion, A.Id_Estatus_Verificado, ED.Id_Estructura_Padre,ED.Id_Estructura,A.id_elemento_firmado, ED.Titulo,ED.Fecha_Final as Fecha_Final_Archivo, EDP.Id_Documentacion as Id_Documentacion_Padre, modalidad_sellado ")
   ' The setting string is compared to the number 1 under VB's loose conversion. With trace on,
   ' the row has 14 columns: the 12 above plus Id_Tipo_Sello and Sello_Background. Readers that
   ' expect the extra two must check the same setting.
   If System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
    sql.Append(", tgdd.Id_Tipo_Sello as Id_Tipo_Sello, ED.Sello_Background ")
   End If
   sql.Append("FROM  Estructura_Documental ED INNER JOIN ")
   sql.Append(" Estructura_Documental_Archivos EDA ON ED.Id_Estructura = EDA.Id_Estructura INNER JOIN ")
   sql.Append(" Archivos A ON EDA.Id_Archivo = A.Id_Archivo ")
   ' Both joins are outer, so a child whose parent row or group/documentation type is missing is
   ' still returned, with Id_Documentacion_Padre or Id_Tipo_Sello null. The tgdd join is present
   ' even when trace is off, and then none of its columns are selected.
   sql.Append(" LEFT OUTER JOIN Estructura_Documental EDP ON ED.Id_Estructura_Padre = EDP.Id_Estructura ")
   sql.Append(" LEFT OUTER JOIN Tipos_Grupos_Documentales_Documentacion tgdd ON tgdd.Id_Grupo_Documental = EDP.Id_Grupo_Documental AND tgdd.Id_Documentacion = EDP.Id_Documentacion ")

   ' Only the child structure must be open. The link's own fecha_final is not filtered, so ended
   ' links of open children are also returned and can be told apart by the Fecha_Final column.
   sql.Append(" WHERE ED.Fecha_Final Is NULL ")
   sql.Append(" AND  ED.id_estructura_padre = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre) & " ")
   If sNombresArchivosSeleccionar <> "" Then
    ' The whole string goes through FromString as one literal, so the IN list holds exactly that
    ' one rendered value rather than several separate names.
    sql.Append(" AND ED.titulo in (" & Database("DBCentral").QueryLiteral.FromString(sNombresArchivosSeleccionar) & ") ")
   End If
   If System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
    ' Without ActivarTraza = 1 this flag has no effect. With it, structures whose
    ' importada_version_procedencia is 0 or null are kept.
    If bExcluirEstructurasImportadasVersionProcedencia Then
     sql.Append(" AND  (ED.importada_version_procedencia = 0 or ED.importada_version_procedencia is null) ")
    End If
   End If
   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 ''' <summary>
 ''' Counterpart of the previous query for children whose structure already has a fecha_final.
 ''' Fecha_Final here is the structure's end date, and links are not filtered by their own dates.
 ''' </summary>
 Friend Function dbCmdSelectArchivosEliminadosDeEstructuraPadre(ByVal iIdEstructuraPadre As Integer) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(186)
   sql.Append(" SELECT A.Ruta, A.Id_Archivo, ED.Fecha_Final, ED.Id_Documentacion, A.Id_Estatus_Verificado, ED.Id_Estructura_Padre,ED.Id_Estructura,A.id_elemento_firmado, ED.Titulo ")
   sql.Append("FROM  Estructura_Documental ED INNER JOIN ")
   sql.Append("  Estructura_Documental_Archivos EDA ON ED.Id_Estructura = EDA.Id_Estructura INNER JOIN ")
   sql.Append("               Archivos A ON EDA.Id_Archivo = A.Id_Archivo ")
   sql.Append(" WHERE ED.Fecha_Final Is not NULL ")
   sql.Append(" AND  ED.id_estructura_padre = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 ''' <summary>
 ''' Shortcut with no title filter and no import exclusion. Any exception, including the
 ''' LogSavedException already raised and logged by the main overload, is logged again and replaced
 ''' by a new LogSavedException.
 ''' </summary>
 Friend Function dbCmdSelectArchivosDeEstructuraPadre(ByVal iIdEstructuraPadre As Integer) As System.Data.IDbCommand
  Try
   Return dbCmdSelectArchivosDeEstructuraPadre(iIdEstructuraPadre, "", False)
  Catch ex As Exception
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  End Try
 End Function

 ''' <summary>
 ''' A String second argument selects this overload. It filters by that title, and an empty string
 ''' means no filter, without import exclusion.
 ''' </summary>
 Friend Function dbCmdSelectArchivosDeEstructuraPadre(ByVal iIdEstructuraPadre As Integer, ByVal sNombreEstructura As String) As System.Data.IDbCommand
  Try
   Return dbCmdSelectArchivosDeEstructuraPadre(iIdEstructuraPadre, sNombreEstructura, False)
  Catch ex As Exception
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  End Try
 End Function

 ''' <summary>
 ''' A Boolean second argument selects this overload: no title filter, and the import exclusion is
 ''' requested, which still depends on ActivarTraza as above.
 ''' </summary>
 Friend Function dbCmdSelectArchivosDeEstructuraPadre(ByVal iIdEstructuraPadre As Integer, ByVal bExcluirEstructurasImportadasVersionProcedencia As Boolean) As System.Data.IDbCommand
  Try
   Return dbCmdSelectArchivosDeEstructuraPadre(iIdEstructuraPadre, "", bExcluirEstructurasImportadasVersionProcedencia)
  Catch ex As Exception
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  End Try
 End Function

 ''' <summary>
 ''' Returns the id of the file whose link to the structure is still open. The query does not limit
 ''' the count, so callers receive zero rows when no link is open and several if more than one is.
 ''' </summary>
 Friend Function dbCmdSelectArchivoActualDeEstructura(ByVal iIdEstructura As Integer) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(186)
   sql.Append("SELECT id_archivo ")
   sql.Append("FROM estructura_documental_archivos ")
   sql.Append("WHERE id_estructura = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
   sql.Append("AND fecha_final IS NULL ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 Friend Function dbCmdSelectSelloBackGroundDeEstructura(ByVal iIdEstructura As Integer) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(186)
   ' isnull turns a missing value into 1, so a structure that exists always yields a non-null
   ' sello_background. A structure id that does not exist yields no row at all.
   sql.Append("SELECT isnull(sello_background,1)  as sello_background ")
   sql.Append("FROM estructura_documental ")
   sql.Append("WHERE id_estructura = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 ''' <summary>
 ''' Closes a structure by writing the caller-supplied date and time into fecha_final, unlike the
 ''' tracking updates below, which use Now.
 ''' </summary>
 Friend Function dbCmdUpdateBajaEstructura(ByVal iIdEstructura As Integer, ByVal dtFecha As Date, ByVal sAuditUpdate As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand

  Try
   sql = New StringBuilder(159)
   sql.Append("UPDATE estructura_documental SET fecha_final = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFecha))
   ' sAuditUpdate is inserted verbatim between the SET assignment and WHERE. It must therefore be
   ' empty or start with a comma followed by further column assignments, or the statement will not
   ' parse. The same rule holds for every other sAuditUpdate parameter in this module.
   sql.Append(" " & sAuditUpdate)
   sql.Append(" WHERE id_estructura = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)

  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function
 ''' <summary>
 ''' Ends the tracking-action rows whose id_estructura_anterior matches. There is no fecha_final IS
 ''' NULL filter, so rows closed earlier get their end date overwritten as well.
 ''' </summary>
 Friend Function dbCmdUpdateAccionesEstructuraDocumentalFechaFinalDeIdEstructuraAnterior(ByVal iIdEstructuraAnterior As Integer, ByVal sAuditUpdate As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand

  Try
   sql = New StringBuilder(159)
   ' Now is evaluated when the command is built, not when it runs, so a command executed later
   ' still carries the build time.
   sql.Append("UPDATE tp_acciones_estructura_documental SET fecha_final = " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
   sql.Append(" " & sAuditUpdate)
   sql.Append(" WHERE id_estructura_anterior = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEstructuraAnterior) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function
 ''' <summary>
 ''' Same as the previous update, but it matches the action rows by id_estructura instead of
 ''' id_estructura_anterior. It likewise overwrites end dates that are already set.
 ''' </summary>
 Friend Function dbCmdUpdateAccionesEstructuraDocumentalFechaFinalDeIdEstructura(ByVal iIdEstructura As Integer, ByVal sAuditUpdate As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand

  Try
   sql = New StringBuilder(159)
   sql.Append("UPDATE tp_acciones_estructura_documental SET fecha_final = " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
   sql.Append(" " & sAuditUpdate)
   sql.Append(" WHERE id_estructura= " & Database("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function
 ''' <summary>
 ''' Closes the tp_versiones row of the version with the build-time timestamp.
 ''' </summary>
 Friend Function dbCmdUpdateVersionesFechaFinal(ByVal iIdVersion As Integer, ByVal sAuditUpdate As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(159)
   sql.Append("UPDATE tp_versiones SET fecha_final = " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
   sql.Append(" " & sAuditUpdate)
   sql.Append(" WHERE id_version= " & Database("DBCentral").QueryLiteral.FromNumber(iIdVersion) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function
 ''' <summary>
 ''' Closes the branch-document row identified by all three keys together: rama, expediente and
 ''' documento. Rows that match only some of the keys are left untouched.
 ''' </summary>
 Friend Function dbCmdUpdateTpRamaDocumentosFechaFinal(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdRama As Integer, ByVal sAuditUpdate As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(159)
   sql.Append("UPDATE tp_ramas_documentos SET fecha_final = " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
   sql.Append(" " & sAuditUpdate)
   sql.Append(" WHERE id_rama= " & Database("DBCentral").QueryLiteral.FromNumber(iIdRama) & " ")
   sql.Append(" and id_expediente= " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
   sql.Append(" and id_documento= " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 ''' <summary>
 ''' Closes, with the build-time timestamp, every tp_versiones_estructura_documental row of the
 ''' version, not just one.
 ''' </summary>
 Friend Function dbCmdUpdateVersionesEstructuraDocumentalFechaFinal(ByVal iIdVersion As Integer, ByVal sAuditUpdate As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(159)
   sql.Append("UPDATE tp_versiones_estructura_documental SET fecha_final = " & Database("DBCentral").QueryLiteral.FromDateTime(Now))
   sql.Append(" " & sAuditUpdate)
   sql.Append(" WHERE id_version= " & Database("DBCentral").QueryLiteral.FromNumber(iIdVersion) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function


 ''' <summary>
 ''' Stamps fecha_baja on every send-history row of the file. It takes its literal from FromDate
 ''' rather than FromDateTime and has no audit clause.
 ''' </summary>
 Friend Function dbCmdUpdateBajaArchivosHistorico(ByVal iIdArchivo As Integer, ByVal dtFecha As Date) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand

  Try
   sql = New StringBuilder(209)
   sql.Append("UPDATE archivos_historico_envios SET fecha_baja = " & Database("DBCentral").QueryLiteral.FromDate(dtFecha) & " ")
   sql.Append("WHERE id_archivo = " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)

  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 ''' <summary>
 ''' Sets the file's id_estatus_verificado to the given number, together with any audit assignments.
 ''' That status is the one the parent-structure queries above return as Id_Estatus_Verificado.
 ''' </summary>
 Friend Function dbCmdUpdateEstadoVerificadoArchivo(ByVal iIdArchivo As Integer, ByVal iEstadoVerificado As Integer, ByVal sAuditUpdate As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand

  Try
   sql = New StringBuilder(219)
   sql.Append("UPDATE archivos SET id_estatus_verificado = " & Database("DBCentral").QueryLiteral.FromNumber(iEstadoVerificado) & " ")
   sql.Append(" " & sAuditUpdate)
   sql.Append(" WHERE id_archivo = " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")

   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 ''' <summary>
 ''' Renames a delivery structure by overwriting titulo. The new title goes through FromString, and
 ''' the extra trailing space keeps WHERE apart from the audit text.
 ''' </summary>
 Friend Function dbCmdUpdateEntregaCerrada(ByVal iIdEstructuraEntrega As Integer, ByVal sTituloEntrega As String, ByVal sAuditUpdate As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand

  Try
   sql = New StringBuilder(161)
   sql.Append("UPDATE estructura_documental SET titulo = " & Database("DBCentral").QueryLiteral.FromString(sTituloEntrega) & " ")
   sql.Append(" " & sAuditUpdate & " ")
   sql.Append("WHERE id_estructura = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEstructuraEntrega) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)

  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 ''' <summary>
 ''' Sets enviocompleto to the constant 1 for the single document identified by expediente and
 ''' documento. Nothing here can set it back.
 ''' </summary>
 Friend Function dbCmdUpdateDocumentoEnvioCompleto(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sAuditUpdate As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand

  Try
   sql = New StringBuilder(235)
   sql.Append("UPDATE documentos SET enviocompleto = 1 ")
   sql.Append(" " & sAuditUpdate & " ")
   sql.Append("WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
   sql.Append("AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)

  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 ''' <summary>
 ''' Replaces the stored path of a file. It has no audit clause, so no modification columns are
 ''' touched.
 ''' </summary>
 Friend Function dbCmdUpdateRutaArchivo(ByVal iIdArchivo As Integer, ByVal sRuta As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand

  Try
   sql = New StringBuilder(184)
   sql.Append("UPDATE archivos SET ruta = " & Database("DBCentral").QueryLiteral.FromString(sRuta) & " ")
   sql.Append("WHERE id_archivo = " & Database("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)

  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 ''' <summary>
 ''' Ends the new-signature instance matching both the serial number and the signed element, using
 ''' the build-time timestamp. The existing fecha_final is not checked, so one that is already set
 ''' is overwritten.
 ''' </summary>
 Friend Function dbCmdUpdateFechaFinalInstanciasNuevasFirmas(ByVal iIdElementoFirmado As Integer, ByVal sNumeroSerie As String, ByVal sAuditUpdate As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(281)
   sql.Append("UPDATE instancias_nuevas_firmas Set fecha_final = " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
   sql.Append(" " & sAuditUpdate)
   sql.Append(" where numero_serie= " & Database("DBCentral").QueryLiteral.FromString(sNumeroSerie) & " ")
   sql.Append(" and id_elemento_firmado = " & Database("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 ''' <summary>
 ''' Reads fecha_final for the same serial-number and signed-element pair used by the update above.
 ''' Zero rows means no such instance exists, while a null value means it exists and is still open.
 ''' </summary>
 Friend Function dbCmdSelectFechaFinalInstanciasNuevasFirmas(ByVal iIdElementoFirmado As Integer, ByVal sNumeroSerie As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(281)
   sql.Append(" SELECT fecha_final ")
   sql.Append(" from instancias_nuevas_firmas ")
   sql.Append(" where numero_serie= " & Database("DBCentral").QueryLiteral.FromString(sNumeroSerie) & " ")
   sql.Append(" and id_elemento_firmado = " & Database("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

 ''' <summary>
 ''' Reads ultima_modificacion_usuario for the same serial-number and signed-element pair, returning
 ''' one row per matching instance.
 ''' </summary>
 Friend Function dbCmdSelectAuditoriaInstanciasNuevasFirmas(ByVal iIdElementoFirmado As Integer, ByVal sNumeroSerie As String) As System.Data.IDbCommand
  Dim sql As StringBuilder
  Dim oCmd As System.Data.IDbCommand
  Try
   sql = New StringBuilder(281)
   sql.Append(" SELECT ultima_modificacion_usuario ")
   sql.Append(" from instancias_nuevas_firmas ")
   sql.Append(" where numero_serie= " & Database("DBCentral").QueryLiteral.FromString(sNumeroSerie) & " ")
   sql.Append(" and id_elemento_firmado = " & Database("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
   oCmd = Database("DBCentral").NewCommand(sql.ToString)
  Catch ex As Exception
   If (Not oCmd Is Nothing) Then
    oCmd.Dispose()
    oCmd = Nothing
   End If
   SaveErrorInLogFile(ex)
   Throw New LogSavedException
  Finally
   sql = Nothing
  End Try
  Return oCmd
 End Function

End Module
