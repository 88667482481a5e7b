' Shared server helpers for zip compression through a scratch directory, single-value reads and
' writes on the "DBCentral" database, simple document and caller checks, a message table for web
' replies, and HTML e-mail. The zip helpers each resolve the "CompressionPath" folder, create it
' if needed, and write, compress or extract files there. Most of them delete their temporary files
' before returning. Database helpers get a ready command from a dbCmd builder and run it as a
' scalar read or a query. Every routine with an error handler rethrows a LogSavedException
' unchanged and logs any other exception before replacing it, so each error is logged once.
Imports System.IO
Imports System.Runtime.Remoting.Messaging
Imports Generic.Log
Imports C1.C1Zip
Imports Generic.Resources

Imports Generic.Log.Server
Imports Generic.Databases

''' <summary>
''' Holds helpers callable from anywhere in the project, since a module's members need no qualifying
''' name.
''' </summary>
Public Module Utilidades

#Region "Utilidades Generales"

    ''' <summary>
    ''' Devuelve un array de bytes con el contenido de la respuesta comprimida en zip
    ''' </summary>
    Public Function zip_Response(ByVal sResponse As String) As Byte()
        ' Two temporary files are used: the response written as XML, and the zip built from it.
        ' Both are deleted once the zip bytes are in memory.
        Dim sDirectorioCompresion, sFichero, sFicheroComprimido As String
        Dim oZipManager As Generic.ServiceComponents.ZipManager
        Dim bSalida As Byte()
        Try
            'Obtenemos el directorio de compresión del servidor
            sDirectorioCompresion = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
            'Si no existe intentamos crearlo (si no tiene permiso saltará error y saldrá)
            If Not Directory.Exists(sDirectorioCompresion) Then
                Directory.CreateDirectory(sDirectorioCompresion)
            End If
            ' A unique name keeps concurrent calls from writing the same XML file. The loop below
            ' asks again for as long as the proposed name is already on disk.
            sFichero = Generic.ServiceComponents.IOUtils.getUniqueFileName(sDirectorioCompresion, "Response.xml")
            If File.Exists(sFichero) Then
                While File.Exists(sFichero)
                    sFichero = Generic.ServiceComponents.IOUtils.getUniqueFileName(sDirectorioCompresion, "Response.xml")
                End While
            End If
            Generic.ServiceComponents.IOUtils.CreateFile(sResponse, sFichero)
            oZipManager = New Generic.ServiceComponents.ZipManager
            sFicheroComprimido = Generic.ServiceComponents.IOUtils.getUniqueFileName(sDirectorioCompresion, "Response.zip")
            ' BestSpeed is set only in this overload. The other overloads use the ZipManager's
            ' default level.
            oZipManager.CompressionLevel = CompressionLevelEnum.BestSpeed
            oZipManager.CreateZipFile(sFicheroComprimido)
            oZipManager.AddFileToCurrentZip(sFichero)
            oZipManager.CloseCurrentZipFile()
            ' The whole zip is read into memory before the files are deleted, so the returned
            ' array still holds the data after cleanup.
            bSalida = Generic.ServiceComponents.IOUtils.readFileContent(sFicheroComprimido)
            File.Delete(sFichero)
            File.Delete(sFicheroComprimido)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bSalida
    End Function

    ''' <summary>
    ''' Devuelve la ruta del fichero zip con el contenido de la respuesta comprimida
    ''' </summary>
    Public Function zip_Response(ByVal sResponse As String, ByVal Uncompressed_File_Name As String, ByVal Compressed_File_Name As String) As String
        ' Unlike the byte-array overload, the file names come from the caller and are used as
        ' given, with no uniqueness check.
        Dim sDirectorioCompresion, sFicheroOriginal, sFicheroComprimido As String
        Dim oZipManager As Generic.ServiceComponents.ZipManager
        Try
            'Obtenemos el directorio de compresión del servidor
            sDirectorioCompresion = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
            'Si no existe intentamos crearlo (si no tiene permiso saltará error y saldrá)
            If Not Directory.Exists(sDirectorioCompresion) Then
                Directory.CreateDirectory(sDirectorioCompresion)
            End If

            ' The file is built by plain concatenation with a backslash. A name that holds folders
            ' or ".." is therefore resolved relative to the compression directory.
            sFicheroOriginal = sDirectorioCompresion & "\" & Uncompressed_File_Name
            Generic.ServiceComponents.IOUtils.CreateFile(sResponse, sFicheroOriginal)
            oZipManager = New Generic.ServiceComponents.ZipManager
            sFicheroComprimido = sDirectorioCompresion & "\" & Compressed_File_Name
            oZipManager.CreateZipFile(sFicheroComprimido)
            oZipManager.AddFileToCurrentZip(sFicheroOriginal)
            oZipManager.CloseCurrentZipFile()
            ' Only the uncompressed copy is removed. The zip stays in the compression directory,
            ' and the caller receives its path and owns its cleanup.
            File.Delete(sFicheroOriginal)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return sFicheroComprimido
    End Function

    ''' <summary>
    ''' Devuelve el nombre de un archivo comprimido
    ''' </summary>
    ''' <param name="sFileToZip">El fichero que quieres comprimir</param>
    Public Function zip_Response(ByVal sFileToZip As String, ByVal bReturnCompressedFileName As Boolean) As String
        ' Compresses a file that already exists anywhere on disk into a uniquely named zip in the
        ' compression directory. The source file is left in place.
        Dim sDirectorioCompresion, sFicheroComprimido As String
        Dim oZipManager As Generic.ServiceComponents.ZipManager
        Try
            'Obtenemos el directorio de compresión del servidor
            sDirectorioCompresion = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
            'Si no existe intentamos crearlo (si no tiene permiso saltará error y saldrá)
            If Not Directory.Exists(sDirectorioCompresion) Then
                Directory.CreateDirectory(sDirectorioCompresion)
            End If
            oZipManager = New Generic.ServiceComponents.ZipManager
            sFicheroComprimido = Generic.ServiceComponents.IOUtils.getUniqueFileName(sDirectorioCompresion, "Response.zip")
            oZipManager.CreateZipFile(sFicheroComprimido)
            oZipManager.AddFileToCurrentZip(sFileToZip)
            ' The zip is not deleted, because its path is the result the caller needs.
            oZipManager.CloseCurrentZipFile()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on success and on failure, dropping the manager reference before the function
            ' returns or rethrows.
            oZipManager = Nothing
        End Try
        Return sFicheroComprimido
    End Function
    ''' <summary>
    ''' Devuelve un string con el contenido de la respuesta comprimida en zip
    ''' </summary>
    Public Function UnzipResponse(ByVal oResponse() As Byte) As String
        ' The reverse of the byte-array zip_Response: the bytes are written to a temporary zip,
        ' extracted, and the first entry is read back as text.
        Dim sDirectorioCompresion, sFichero, sFicheroDescomprimido As String
        Dim oZipManager As Generic.ServiceComponents.ZipManager
        Dim sSalida As String
        Try
            'Obtenemos el directorio de compresión del servidor
            sDirectorioCompresion = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
            'Si no existe intentamos crearlo (si no tiene permiso saltará error y saldrá)
            If Not Directory.Exists(sDirectorioCompresion) Then
                Directory.CreateDirectory(sDirectorioCompresion)
            End If
            sFichero = Generic.ServiceComponents.IOUtils.getUniqueFileName(sDirectorioCompresion, "Response.zip")
            Generic.ServiceComponents.IOUtils.CreateFile(oResponse, sFichero)
            oZipManager = New Generic.ServiceComponents.ZipManager
            oZipManager.OpenZipFile(sFichero)
            ' The entry check must run before extraction, so an entry that would land outside the
            ' compression directory stops the call before anything is written.
            CompruebaEntradasEnDirectorio(oZipManager, sDirectorioCompresion)
            oZipManager.ExtractAllFilesFromCurrentZip(sDirectorioCompresion, False)
            ' Only the first entry in the list is read. An archive from the byte-array
            ' zip_Response holds a single entry, so that entry is the response XML.
            sFicheroDescomprimido = sDirectorioCompresion & "\" & oZipManager.GetFileList.Item(0)
            sSalida = Generic.ServiceComponents.IOUtils.readFileContentAsString(sFicheroDescomprimido)
            ' The zip is closed before File.Delete, so the archive file can be removed once the
            ' manager releases it.
            oZipManager.CloseCurrentZipFile()
            File.Delete(sFichero)
            File.Delete(sFicheroDescomprimido)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return sSalida
    End Function

    ''' <summary>
    ''' Extracts the first entry of an existing zip and copies it to sFileDestination, overwriting
    ''' any file already there. Both the zip and the extracted copy are then deleted.
    ''' </summary>
    Public Function UnzipResponse(ByVal CompressedFileName As String, ByVal sFileDestination As String) As String
        Dim sDirectorioCompresion, sFicheroDescomprimido As String
        Dim oZipManager As Generic.ServiceComponents.ZipManager
        Try
            'Obtenemos el directorio de compresión del servidor
            sDirectorioCompresion = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
            'Si no existe intentamos crearlo (si no tiene permiso saltará error y saldrá)
            If Not Directory.Exists(sDirectorioCompresion) Then
                Directory.CreateDirectory(sDirectorioCompresion)
            End If
            oZipManager = New Generic.ServiceComponents.ZipManager
            oZipManager.OpenZipFile(CompressedFileName)
            CompruebaEntradasEnDirectorio(oZipManager, sDirectorioCompresion)
            oZipManager.ExtractAllFilesFromCurrentZip(sDirectorioCompresion, False)
            sFicheroDescomprimido = sDirectorioCompresion & "\" & oZipManager.GetFileList.Item(0)
            ' Extraction always goes to the compression directory first. The copy then places the
            ' file at the destination path the caller chose.
            File.Copy(sFicheroDescomprimido, sFileDestination, True)
            oZipManager.CloseCurrentZipFile()
            ' The caller's zip is deleted too, so callers must not expect it to survive this call.
            File.Delete(CompressedFileName)
            File.Delete(sFicheroDescomprimido)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Comprueba que todas las entradas del zip se extraen dentro del directorio indicado
    ''' </summary>
    Private Sub CompruebaEntradasEnDirectorio(ByVal oZipManager As Generic.ServiceComponents.ZipManager, ByVal sDirectorio As String)
        ' Builds the absolute base path with exactly one trailing separator. For example "C:\comp"
        ' becomes "C:\comp\", so an entry resolving to "C:\comp2\x.xml" does not match by prefix.
        Dim sBase As String = Path.GetFullPath(sDirectorio).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
        For Each oEntrada As Object In oZipManager.GetFileList
            ' GetFullPath collapses "..", so an entry named "..\x.xml" resolves to "C:\x.xml".
            ' That fails the StartsWith test, and the exception below is raised.
            Dim sRuta As String = Path.GetFullPath(sDirectorio & "\" & oEntrada.ToString())
            ' The comparison ignores case, because the rule for paths is the same whatever their
            ' casing.
            If Not sRuta.StartsWith(sBase, StringComparison.OrdinalIgnoreCase) Then
                ' Callers catch this InvalidDataException in their general handler, log it, and
                ' turn it into a LogSavedException.
                Throw New InvalidDataException("Entrada de zip fuera del directorio de compresión: " & oEntrada.ToString())
            End If
        Next
    End Sub
#End Region

#Region "Utilidades Base de Datos"
    ''' <summary>
    ''' Deletes the rows where sNombreCampo equals iIdValor, inside the caller's transaction. Commit
    ''' or rollback stays with the caller, and dbTrans is not reassigned here.
    ''' </summary>
    Public Sub EjecutaDelete(ByVal iIdValor As Integer, ByVal sNombreTabla As String, _
                             ByVal sNombreCampo As String, ByRef dbTrans As IDbTransaction)
        Dim oCmd As IDbCommand
        Try
            oCmd = dbCmdDeleteGenerico(iIdValor, sNombreTabla, sNombreCampo)
            ' Attaching the transaction makes the delete part of the caller's unit of work, so a
            ' later rollback undoes it.
            oCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(oCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub ActualizaValorConfiguracionServidor(ByVal sValor As String, ByVal iIdClave As Byte, ByVal sUsuario As String)
        Dim oCmd As IDbCommand
        Try
            ' The user name is passed in an object array, which the command builder takes as extra
            ' values for the update.
            oCmd = dbCmdUpdateValorConfiguracionServidor(iIdClave, sValor, New Object() {sUsuario})
            Database("DBCentral").ExecuteQuery(oCmd)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Public Function DameValorConfiguracionServidor(ByVal iIdClave As Byte) As String
        Dim oCmd As IDbCommand
        Dim sValor As String
        Try
            oCmd = dbCmdSelectValorConfiguracionServidor(iIdClave)
            ' The scalar result is converted to String on assignment.
            sValor = Database("DBCentral").GetScalarFromQuery(oCmd)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return sValor
    End Function
    ''' <summary>
    ''' Reads one field of one row, selected by sCampoFiltro = sValorFiltro. The table, field and
    ''' filter column are all supplied by the caller.
    ''' </summary>
    Public Function DameValorCampoEnTabla(ByVal sTabla As String, ByVal sCampo As String, _
                                          ByVal sCampoFiltro As String, ByVal sValorFiltro As String) As String
        Dim oCmd As IDbCommand
        Dim sValor As String
        Try
            oCmd = dbCmdSelectValorCampoEnTabla(sTabla, sCampo, sCampoFiltro, sValorFiltro)
            sValor = Database("DBCentral").GetScalarFromQuery(oCmd)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return sValor
    End Function
    ''' <summary>
    ''' Same as the four-argument overload, but with no filter column. dbCmdSelectValorCampoEnTabla
    ''' chooses which column is matched against sValorFiltro.
    ''' </summary>
    Public Function DameValorCampoEnTabla(ByVal sTabla As String, ByVal sCampo As String, _
                                          ByVal sValorFiltro As String) As String
        Dim oCmd As IDbCommand
        Dim sValor As String
        Try
            oCmd = dbCmdSelectValorCampoEnTabla(sTabla, sCampo, sValorFiltro)
            sValor = Database("DBCentral").GetScalarFromQuery(oCmd)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return sValor
    End Function
    ''' <summary>
    ''' Recupera el valor de un atributo concreto de la tabla TblPreferencias
    ''' </summary>
    ''' <param name="sAtributo">El nombre del atributo del que queremos recuperar el valor</param>
    ''' <returns>El valor del atributo cuyo nombre es lo que se le pasa por parámetro</returns>
    Public Function DameValorDeAtributo(ByVal sAtributo As String) As String
        Dim oCmd As IDbCommand
        Dim sResultado As String
        Try
            ' The attribute name is the lookup key in the preferences table, and the returned
            ' scalar is its stored value.
            oCmd = dbCmdSelectValorPreferencias(sAtributo)
            sResultado = Database("DBCentral").GetScalarFromQuery(oCmd)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return sResultado
    End Function

    ''' <summary>
    ''' Actualiza el valor de un atributo de la tabla de preferencias
    ''' </summary>
    ''' <param name="sAtributo">El nombre del atributo</param>
    ''' <param name="sValor">El valor al que se canmuará</param>
    ''' <returns>El número de registros que han sido actualizados</returns>
    Public Function ActualizaValorDeAtributo(ByVal sAtributo As String, ByVal sValor As String) As Integer
        Dim oCmd As IDbCommand
        Dim iRes As Integer
        Try
            oCmd = dbCmdUpdateValorPreferencias(sAtributo, sValor)
            ' ExecuteQuery returns the affected row count. Zero means the attribute does not exist
            ' yet.
            iRes = Database("DBCentral").ExecuteQuery(oCmd)
            If iRes = 0 Then
                ' Falls back to an insert, so the method works as an upsert: an existing attribute
                ' gets updated and a missing one gets created. In either case iRes reports the
                ' rows touched, typically 1.
                oCmd = dbCmdInsertAtributoPreferencias(sAtributo, sValor)
                iRes = Database("DBCentral").ExecuteQuery(oCmd)
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return iRes
    End Function
    ''' <summary>
    ''' Inserta un atributo en la tabla de preferencias
    ''' </summary>
    Public Function InsertarAtributoPreferencias(ByVal sAtributo As String, ByVal sValor As String) As Integer
        Dim iRes As Integer
        Dim oCmd As IDbCommand
        Try
            ' ActualizaValorDeAtributo already inserts when the update matches nothing. The insert
            ' below only runs if that call still reports no rows.
            iRes = ActualizaValorDeAtributo(sAtributo, sValor)
            If iRes <= 0 Then
                oCmd = dbCmdInsertAtributoPreferencias(sAtributo, sValor)
                iRes = Database("DBCentral").ExecuteQuery(oCmd)
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return iRes
    End Function
    Public Function BorraAtributoPreferencias(ByVal sAtributo As String) As Integer
        Dim oCmd As IDbCommand
        Dim iFilasBorradas As Integer
        Try
            oCmd = dbCmdDeleteAtributoPreferencias(sAtributo)
            ' Returns the number of rows removed. Zero means no attribute with that name existed.
            iFilasBorradas = Database("DBCentral").ExecuteQuery(oCmd)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return iFilasBorradas
    End Function

#End Region

#Region "Utilidades de Documentos y Usuario"

    Public Function CompruebaEsDocumentoTipoCertificadoFinalObra(ByVal iIdTituloDocumento As Integer) As Boolean
        Dim bTipoCertificadoFinObra As Boolean
        Try
            ' True only for these six fixed title ids. Any other id, including 0 or negative
            ' values, returns False.
            If iIdTituloDocumento = 91 Or iIdTituloDocumento = 96 Or iIdTituloDocumento = 97 Or _
                iIdTituloDocumento = 213 Or iIdTituloDocumento = 215 Or iIdTituloDocumento = 214 Then
                bTipoCertificadoFinObra = True
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bTipoCertificadoFinObra
    End Function
    Public Function DameFechaHoraMinuto() As String
        ' Now is read once, so every part of the stamp comes from the same instant.
        Dim dAhora As Date = Now
        ' Builds day_month_year_hour_minute with each part at least two digits wide. For example,
        ' day 5, month 3, hour 9 and minute 7 give "05_03_", then the full year, then "_09_07".
        ' The hour uses the 24-hour value.
        Return dAhora.Day.ToString("00") & "_" & dAhora.Month.ToString("00") & "_" & dAhora.Year.ToString("00") & "_" & dAhora.Hour.ToString("00") & "_" & dAhora.Minute.ToString("00")
    End Function
    Public Function CompruebaEsDocumentoTipoSolicitanCOAATs(ByVal iIdTituloDocumento As Integer) As Boolean
        Dim bTipoCertificadoFinObra As Boolean
        Try
            ' The same id list as CompruebaEsDocumentoTipoCertificadoFinalObra plus id 95, so
            ' every id accepted there is also accepted here.
            If iIdTituloDocumento = 91 Or iIdTituloDocumento = 96 Or iIdTituloDocumento = 97 Or _
                iIdTituloDocumento = 95 Or _
                iIdTituloDocumento = 213 Or iIdTituloDocumento = 215 Or iIdTituloDocumento = 214 Then
                bTipoCertificadoFinObra = True
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bTipoCertificadoFinObra
    End Function
    Public Function IsDbNullValueString(ByVal oValueObjectDb As Object) As Object
        Try
            ' IIf evaluates both branches and returns Object. A DBNull becomes an empty string,
            ' and any other value, including Nothing, is returned unchanged.
            Return IIf(oValueObjectDb IsNot DBNull.Value, oValueObjectDb, "")
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function
    Public Function esTorneRa() As Boolean
        Try
            Dim sValorUsuario As String
            Dim bEsTorneRaWeb As Boolean
            ' In the classic build the caller is always TORNERA. Otherwise the caller is
            ' identified by the "Usuario" value in the logical call context, compared with the
            ' "UsuarioTorneRaWeb" setting.
            If Not Constantes.TORNERA Then
                ' The logical call context carries the "Usuario" value across the call, so the
                ' caller's identity is read from there. If it is missing, an empty string is
                ' compared instead.
                If CallContext.LogicalGetData("Usuario") IsNot Nothing Then sValorUsuario = CallContext.LogicalGetData("Usuario").ToString Else sValorUsuario = ""
                ' Records the caller in the event log on every call made in the non-classic build.
                LogServer.SaveEventInLogFile("Usuario llamante: " & sValorUsuario)
                ' The check is an exact, case-sensitive string comparison against the configured
                ' "UsuarioTorneRaWeb" value.
                If sValorUsuario = System.Configuration.ConfigurationSettings.AppSettings.Get("UsuarioTorneRaWeb") Then bEsTorneRaWeb = True _
                Else bEsTorneRaWeb = False
            Else
                'Estamos ya en TORNERA, que es quien llama
                bEsTorneRaWeb = True
            End If
            Return bEsTorneRaWeb
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Función usada para determinar si estamos llamando desde Estudio Web
    ''' </summary>
    ''' <returns>TRUE si estamos llamando desde Estudio Web, FALSE en caso contrario</returns>
    Public Function esTorneRaWeb() As Boolean
        Try
            Dim sValorUsuario As String
            Dim bEsTorneRaWeb As Boolean
            ' Unlike esTorneRa, the classic build returns False here. esTorneRa is
            ' True for either client, and this function is True only for the web one.
            If Not Constantes.TORNERA Then
                ' Same caller check as esTorneRa, but without writing an event log entry.
                If CallContext.LogicalGetData("Usuario") IsNot Nothing Then sValorUsuario = CallContext.LogicalGetData("Usuario").ToString Else sValorUsuario = ""
                If sValorUsuario = System.Configuration.ConfigurationSettings.AppSettings.Get("UsuarioTorneRaWeb") Then bEsTorneRaWeb = True _
                Else bEsTorneRaWeb = False
            Else
                'Si es Tortafen_ESTUBDIO, no es TorneRa_WEB
                bEsTorneRaWeb = False
            End If
            Return bEsTorneRaWeb
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Función usada para determinar si el proyecto a compilar es el clásico o no
    ''' </summary>
    ''' <returns>TRUE clásico, FALSE en caso contrario</returns>
    Public Function esTorneRaClasico() As Boolean
        Try
            Dim bEsTorneRaClasico As Boolean
            ' The result is the value of Constantes.TORNERA: True in the classic build, False
            ' otherwise.
            If Constantes.TORNERA Then
                bEsTorneRaClasico = True
            Else
                bEsTorneRaClasico = False
            End If
            Return bEsTorneRaClasico
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


#End Region

#Region "Servicio Web de Miscelánea"
    ''' <summary>
    ''' Genera una tabla de mensajes
    ''' </summary>
    Public Function WebCeMensajesProcesadoGenerarTabla() As DataTable
        ' Declaración de variables
        Dim dsMensajes As DataSet = New DataSet()
        Try
            ' Definición de tablas
            dsMensajes.Tables.Add("MensajesProcesado")
            ' Ids de mensajes
            dsMensajes.Tables("MensajesProcesado").Columns.Add("Id", Type.GetType("System.Byte"))
            ' Ids start at 1 and grow by 1 per added row, so rows get 1, 2, 3 and so on within the
            ' Byte range.
            dsMensajes.Tables("MensajesProcesado").Columns("Id").AutoIncrement = True
            dsMensajes.Tables("MensajesProcesado").Columns("Id").AutoIncrementSeed = 1
            dsMensajes.Tables("MensajesProcesado").Columns("Id").AutoIncrementStep = 1
            ' Definición del tipo de mensaje
            dsMensajes.Tables("MensajesProcesado").Columns.Add("IdTipo", Type.GetType("System.Int16"))
            ' Definición del mensaje
            dsMensajes.Tables("MensajesProcesado").Columns.Add("Mensaje")
        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

        ' Devolver la tabla
        Return (dsMensajes.Tables("MensajesProcesado"))
    End Function

    ''' <summary>
    ''' Añade un nuevo registro a la tabla de mensajes procesados
    ''' </summary>
    ''' <param name="dTableMensajesProcesado">Tabla</param>
    ''' <param name="iTipoMensaje">Tipo</param>
    ''' <param name="sTexto">Texto</param>
    Public Sub WebCeMensajesProcesadoNuevoRegistro(ByRef dTableMensajesProcesado As DataTable, ByVal iTipoMensaje As ComponentesDeServidor.Constantes.TiposProcesadoMensajes, ByVal sTexto As String)
        ' Declaración de variables
        Dim dsMensajes As DataSet = New DataSet()
        ' The column order Id, IdTipo, Mensaje must match the order set up by
        ' WebCeMensajesProcesadoGenerarTabla.
        Try
            ' Añadir una nueva fila a la tabla
            dTableMensajesProcesado.Rows.Add(Nothing, iTipoMensaje, sTexto)
        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Añade un registro de error a la tabla de mensajes procesados
    ''' </summary>
    ''' <param name="dTableMensajesProcesado">Tabla</param>
    ''' <param name="sTexto">Texto</param>
    Public Sub WebCeMensajesProcesadoError(ByRef dTableMensajesProcesado As DataTable, ByVal sTexto As String)
        ' Declaración de variables
        Dim dsMensajes As DataSet = New DataSet()
        Try
            ' Preparación del texto del error
            sTexto = " Error realizando operación en servidor. " & sTexto
            ' Añadir una nueva fila a la tabla
            dTableMensajesProcesado.Rows.Add(Nothing, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.ErrorEnProcesado, sTexto)
        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
#End Region

#Region "Localización"

    Public Sub CargarRecursosEnIdioma(ByVal iIdioma As Byte)
        Try
        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

#Region "Utilidades Mensajería"

    ''' <summary>
    ''' Notifica por correo electrónico
    ''' </summary>
    Public Sub NotificaMail(ByVal sFrom As String, ByVal sTo As String, ByVal sAsunto As String, ByVal sMensaje As String)
        Dim MailService As New Generic.ServiceComponents.Server.SendMail
        Try
            MailService = New Generic.ServiceComponents.Server.SendMail
            MailService.From = sFrom
            MailService.Subject = sAsunto
            MailService.ToPerson = sTo
            ' The mail server is read from the "ServidorCorreo" setting on every call, so a
            ' changed setting applies to the next mail sent.
            MailService.MailServer = System.Configuration.ConfigurationSettings.AppSettings.Get("ServidorCorreo")
            MailService.Message = sMensaje
            ' The body is sent as HTML, so markup in sMensaje is rendered rather than shown as
            ' text.
            MailService.MessageType = Generic.ServiceComponents.Server.SendMail.MessageTypes.HTML
            MailService.Send()
        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

End Module
