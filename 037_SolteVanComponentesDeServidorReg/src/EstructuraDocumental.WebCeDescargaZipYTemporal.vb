' Builds the file listings and temporary download locations that the web front end uses to serve
' invoices, single files and zipped bundles of an expediente, and it also holds the visado
' communication and auto-retención calls. Each entry point loads language resources and creates a
' message table, then runs the Documento check routines. Work happens only while the bError flag
' passed to those checks stays False, and the message table is appended to the returned DataSet in
' Finally. Download folders are named by combining a relative base path (expediente, trabajo or
' file) with a hash-and-ticks suffix, so repeated requests get distinct folders. Unexpected
' exceptions are logged once and replaced by LogSavedException.
Option Strict Off

Imports System.Collections.Generic
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports ZipForge

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region "Propiedades"
#End Region

#Region "Metodos"

#Region "Funciones Privadas"

    ''' <summary>
    ''' Writes the PDF bytes that oNav returns for a document into the "tempborrar" folder under the
    ''' RemoteDocFacturasPath directory. It returns a one-row "Archivos" table describing that file
    ''' and its relative download paths. When sFechaFactura is empty, or the written file cannot be
    ''' found, the table has its columns but no rows.
    ''' </summary>
    Private Function CreadTableDatosArchivo(ByVal sNumDocumento As String, ByVal sClienteFactura As String, ByVal sFechaFactura As String, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataTable
        Dim dTable As New DataTable("Archivos")
        Dim sRutaArchivo As String
        Dim dRow As DataRow
        Dim sArchivoFisico As String = ""
        Dim sRutaArchivoRelWeb As String
        Dim sRutaArchivoRelWebHash As String

        Dim oNav As New Navision()

        Try
            ' Busca el fichero, si no existe lo trae de Navision. Luego lo descarga a disco, si lo encuentra.

            ' Quitar extensión si la hubiese
            ' Quitamos la extensión porque si la tiene borramos de la cabecera y en el repo local no estan las extensiones
            If sNumDocumento.ToLower.EndsWith(".pdf") Then
                ' ToLower is applied to the whole number, and Replace removes every ".pdf" in it,
                ' so "FV12.PDF" becomes "fv12". The lowercased value is also used as the name of
                ' the file written to disk.
                sNumDocumento = sNumDocumento.ToLower.Replace(".pdf", "")
            End If

            ' These column names match the "Archivos" table built by
            ' WebCeGetInfoArchivoAlmacenTemporalParaDescarga, so callers can read both tables the
            ' same way.
            dTable.Columns.Add("Nombre")
            dTable.Columns.Add("Url")
            dTable.Columns.Add("Longitud")
            dTable.Columns.Add("Fecha")
            dTable.Columns.Add("Ruta_Archivo_Remoting")
            dTable.Columns.Add("Ruta_Relativa_Web")
            dTable.Columns.Add("Ruta_Relativa_Web_Hash")

            oNav = New Navision()
            dRow = dTable.NewRow
            dRow("Nombre") = ""
            ' A PDF is requested only when an invoice date is given, because CDate needs a
            ' parseable date string for the request.
            If sFechaFactura <> "" Then
                Dim bytesFact() As Byte = oNav.DamePdfFactura(sNumDocumento, sClienteFactura, CDate(sFechaFactura))
                ' The file is named after the document number, so a second request for the same
                ' number overwrites the earlier file in tempborrar.
                sArchivoFisico = IO.Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocFacturasPath") & "\tempborrar", sNumDocumento & ".pdf")
                sRutaArchivo = sArchivoFisico
                ' The existence check that follows confirms the write before the row is filled
                ' with size and date.
                IOUtils.CreateFile(bytesFact, sArchivoFisico)
                dRow.Item("Nombre") = sNumDocumento & ".pdf"
                If sRutaArchivo <> "" And File.Exists(sRutaArchivo) Then

                    ' The identifier passed is 0, so the base is "expediente\trabajo" when
                    ' iIdTrabajo is positive and "expediente\0" otherwise.
                    sRutaArchivoRelWeb = WebCeObtenerDirectorioBaseArchivoTemporalDownload(iIdExpediente, iIdTrabajo, 0, sUsuario)
                    ' The hash input includes the full physical path, and the tick suffix makes a
                    ' new folder name on every call.
                    sRutaArchivoRelWebHash = WebCeObtenerRutaTemporalDownload(0, sRutaArchivoRelWeb, sRutaArchivo)

                    Dim oInfoFich As New IO.FileInfo(sRutaArchivo)
                    dRow("Longitud") = oInfoFich.Length
                    dRow("Fecha") = oInfoFich.LastWriteTime
                    dRow.Item("Ruta_Archivo_Remoting") = sRutaArchivo
                    dRow.Item("Ruta_Relativa_Web") = sRutaArchivoRelWeb
                    dRow.Item("Ruta_Relativa_Web_Hash") = sRutaArchivoRelWebHash

                    ' The row is added only here, so Nombre, which was set earlier, is discarded
                    ' when the file does not exist.
                    dTable.Rows.Add(dRow)
                End If
            End If

        Catch ex As LogSavedException
            ' Exceptions already logged are rethrown unchanged so the same error is not written to
            ' the log twice.
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged here and replaced by LogSavedException, so callers
            ' only see the logged form.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            oNav = Nothing
        End Try

        Return dTable
    End Function

    ''' <summary>
    ''' Prepares the name under which a zip of the listed files can be found later. It hashes the
    ''' concatenation of the id_estructura values when iIdTrabajo is positive, or of the "nombre"
    ''' values otherwise. The result is one row holding the relative web directory and the hashed
    ''' zip name. It also moves the document from PreparadoParaRetirar to Retirado.
    ''' </summary>
    Public Function WebCeGetInfoRutaArchivoZipParaDescarga(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Byte, ByVal dTableArchivos As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dSet As New DataSet()
        Dim sRutaRelWeb As String
        Dim sRutaRelWebZipHash As String
        Dim dRow As DataRow
        Dim sEstructuras As String = ""
        Dim oDataDoc As New Documento

        Try
            'Concatenamos todas las estructuras, si fuese un tecnico, o todos los nombres de los archivos si fuese cliente
            If iIdTrabajo > 0 Then
                'tecnico: concatenamos todas las estructuras
                For Each dRow In dTableArchivos.Rows
                    ' The values are concatenated with no separator, so the hash depends on the
                    ' row order of dTableArchivos.
                    sEstructuras &= dRow("id_estructura")
                Next
            Else
                'cliente: concatenamos todos los nombres archivo
                For Each dRow In dTableArchivos.Rows
                    sEstructuras &= dRow("nombre")
                Next
            End If

            'generamos y devolvemos con el dataset la ruta relativa web y el hash para poder buscar posteriormente el zip
            dSet.Tables.Add("Archivos")
            dSet.Tables("Archivos").Columns.Add("Ruta_Relativa_Web")
            dSet.Tables("Archivos").Columns.Add("Nombre_Zip_Hash")
            ' The row is created with nulls first, so an empty input table still returns one row,
            ' with both columns DBNull.
            dRow = dSet.Tables("Archivos").Rows.Add(DBNull.Value, DBNull.Value)
            If sEstructuras <> "" Then
                ' Passing 0 as the identifier makes the base "expediente\trabajo" for a positive
                ' trabajo and "expediente\0" otherwise.
                sRutaRelWeb = WebCeObtenerDirectorioBaseArchivoTemporalDownload(iIdExpediente, iIdTrabajo, 0, sUsuario)
                sRutaRelWebZipHash = WebCeObtenerHashDownloadZip(sEstructuras)
                dRow("Ruta_Relativa_Web") = sRutaRelWeb
                dRow("Nombre_Zip_Hash") = sRutaRelWebZipHash
            End If

            'cambiamos el estado del transaccion
            If oDataDoc.ComprobarEstados(iIdExpediente, iIdTrabajo, EstadosDocumento.PreparadoParaRetirar) Then
                ' The Retirado state is inserted only when ComprobarEstados confirms
                ' PreparadoParaRetirar, so a repeated call does not insert it again when the check
                ' fails.
                oDataDoc.InsertarEstadoDocumento(iIdTrabajo, iIdExpediente, EstadosDocumento.Retirado, New Object() {sUsuario})
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
        Return dSet
    End Function

    ''' <summary>
    ''' For each row of dTableArchivos, this copies the file from the expediente's temporary store
    ''' into a freshly hashed folder under the download root. It fills Url, Longitud and Fecha for
    ''' the row, then returns the table renamed to "Archivos" with Nombre_Archivo renamed to Nombre.
    ''' If any check fails, only the message table is returned.
    ''' </summary>
    Public Function WebCeGetInfoDescargaArchivosDeAlmacenTemporal(ByVal iIdExpediente As Integer, ByVal dTableArchivos As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dSet As New DataSet
        Dim dTableMens As New DataTable
        Dim bError As Boolean
        Dim dRow As DataRow
        Dim oDocumento As New Documento
        Dim sRutaArchivoActual As String
        Dim sRutaActualBaseDownloadWeb As String
        Dim sDirActualBaseDownloadWebHash As String
        Dim sDirDestinoFinal As String
        Dim sRutaArchivoDestinoFinal As String
        Dim sDirRemotosFinalWeb As String

        Try

            ' Resources are loaded first so the messages added by the checks below come out in the
            ' caller's language.
            Utilidades.CargarRecursosEnIdioma(iIdioma)

            sDirRemotosFinalWeb = DameRutaBaseWebCeDirectorioArchivosDownload()

            ' dTableMens collects the check and error messages and is always the last table
            ' appended in Finally.
            dTableMens = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            ' Comprobar transacción
            oDocumento.WebCeComprobacionesSelectTrabajo(dTableMens, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, 0)
            ' Comprobacion fichero temporal existe
            For Each dRow In dTableArchivos.Rows
                ' Each file name is checked separately, and any missing file sets bError, which
                ' blocks the copying of every file in the list.
                WebCeComprobacionesDirectorioTemporalExisteArchivo(dTableMens, bError, True, iIdioma, dRow.Item("nombre_archivo"), iIdExpediente, True)
            Next

            ' The columns are added to the caller's own DataTable, so calling this twice with the
            ' same table would try to add Url, Longitud and Fecha again.
            If Not bError Then
                dTableArchivos.Columns.Add("Url")
                dTableArchivos.Columns.Add("Longitud")
                dTableArchivos.Columns.Add("Fecha")
                For Each dRow In dTableArchivos.Rows
                    ' Path.GetFileName keeps only the last segment of nombre_archivo, so a
                    ' supplied name such as "a\b.pdf" is looked up as "b.pdf" directly under the
                    ' expediente folder.
                    sRutaArchivoActual = DameRutaBaseWebCeDirectorioArchivosTemporal() & "\" & iIdExpediente.ToString & "\" & IO.Path.GetFileName(dRow("nombre_archivo").ToString)
                    If sRutaArchivoActual <> "" And File.Exists(sRutaArchivoActual) Then
                        ' Las cambiamos por el framework (método hash)
                        ' Con la ruta relativa genera la carpeta base a crear aleatoria
                        sRutaActualBaseDownloadWeb = WebCeObtenerDirectorioBaseArchivoTemporalDownload(iIdExpediente, 0, dRow("nombre_archivo"), sUsuario)
                        ' The relative base here is "expediente\0", because trabajo 0 is passed
                        ' and the expediente is positive. The hash and tick suffix then make a
                        ' distinct target folder, such as "123\0\" followed by 10 hash characters
                        ' and the trailing tick digits.
                        sDirActualBaseDownloadWebHash = WebCeObtenerRutaTemporalDownload(0, sRutaActualBaseDownloadWeb, sRutaArchivoActual)
                        sDirDestinoFinal = IO.Path.Combine(sDirRemotosFinalWeb, sDirActualBaseDownloadWebHash)
                        ' CreateDirectory builds every missing level of the hashed path and does
                        ' nothing if it already exists.
                        IO.Directory.CreateDirectory(sDirDestinoFinal)
                        sRutaArchivoDestinoFinal = sDirDestinoFinal & "\" & IOUtils.GetFileNameFromPath(sRutaArchivoActual)
                        ' The copy is delegated to m_oEstructuraDocFich, and the file name is kept
                        ' so the URL below can end with it.
                        m_oEstructuraDocFich.CopiarArchivo(sRutaArchivoActual, sRutaArchivoDestinoFinal)
                        ' The URL appends the hashed folder, with backslashes turned into forward
                        ' slashes, and the file name to a fixed public base. This matches the
                        ' folder layout created under sDirRemotosFinalWeb.
                        dRow("url") = "http://www.colegio.example/documentos/dir_Webce_Temp/" & sDirActualBaseDownloadWebHash.Replace("\", "/") & "/" & IOUtils.GetFileNameFromPath(sRutaArchivoActual)
                        Dim oInfoFich As New IO.FileInfo(sRutaArchivoActual)
                        dRow("Longitud") = oInfoFich.Length
                        dRow("Fecha") = oInfoFich.LastWriteTime
                    End If
                Next
                ' Rows whose file vanished between the check and this loop stay in the table with
                ' empty Url, Longitud and Fecha.
                dTableArchivos.TableName = "Archivos"
                dTableArchivos.Columns("Nombre_Archivo").ColumnName = "Nombre"
                ' A copy is added because a DataTable that already belongs to the caller's DataSet
                ' cannot be added to a second DataSet.
                dSet.Tables.Add(dTableArchivos.Copy)
            End If
        Catch exLog As LogSavedException
            ' The exception text is recorded in the message table before rethrowing. The local
            ' dSet is discarded on this path, so the caller only sees the exception.
            Utilidades.WebCeMensajesProcesadoError(dTableMens, exLog.Message)
            Throw exLog
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMens, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on both the success and check-failure paths, so a normal return always ends
            ' with the messages table.
            dSet.Tables.Add(dTableMens.Copy)
        End Try
        Return dSet

    End Function

    ''' <summary>
    ''' Describes one file from the expediente's temporary store for download, without copying it.
    ''' It returns the physical path, size, date and the relative and hashed web paths in a one-row
    ''' "Archivos" table. The table is absent when the trabajo check fails.
    ''' </summary>
    Public Function WebCeGetInfoArchivoAlmacenTemporalParaDescarga(ByVal iIdExpediente As Integer, ByVal sNombreArchivo As String, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dSet As New DataSet
        Dim dTableMens As New DataTable
        Dim bError As Boolean
        Dim dRow As DataRow
        Dim sRutaRelativaBase As String
        Dim oDocumento As New Documento
        Dim sRutaArchivoActual As String
        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)

            dTableMens = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            ' Comprobar transacción
            oDocumento.WebCeComprobacionesSelectTrabajo(dTableMens, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, 0)
            ' The file existence check runs only after the trabajo check passes, because the
            ' trabajo check can already set bError.
            If Not bError Then
                ' Comprobacion fichero temporal existe
                WebCeComprobacionesDirectorioTemporalExisteArchivo(dTableMens, bError, True, iIdioma, sNombreArchivo, iIdExpediente, False)
                ' Declares the same seven columns as the table built by CreadTableDatosArchivo.
                dSet.Tables.Add("Archivos")
                dSet.Tables("Archivos").Columns.Add("Nombre")
                dSet.Tables("Archivos").Columns.Add("Url")
                'Downloads ------------------------------
                dSet.Tables("Archivos").Columns.Add("Longitud")
                dSet.Tables("Archivos").Columns.Add("Fecha")
                dSet.Tables("Archivos").Columns.Add("Ruta_Archivo_Remoting")
                dSet.Tables("Archivos").Columns.Add("Ruta_Relativa_Web")
                dSet.Tables("Archivos").Columns.Add("Ruta_Relativa_Web_Hash")
                'Downloads ------------------------------
                sRutaArchivoActual = DameRutaBaseWebCeDirectorioArchivosTemporal() & "\" & iIdExpediente.ToString & "\" & IO.Path.GetFileName(sNombreArchivo)
                ' The row is added before the existence test, so a missing file still yields a row
                ' holding only the requested name.
                dRow = dSet.Tables("Archivos").Rows.Add(sNombreArchivo, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value)
                ' Repeats the error test because the file existence check above may have set
                ' bError after the outer test passed.
                If Not bError Then
                    If sRutaArchivoActual <> "" And File.Exists(sRutaArchivoActual) Then
                        dRow("Nombre") = IOUtils.GetFileNameFromPath(sRutaArchivoActual)
                        ' The file name is passed as the identifier, but with trabajo 0 and a
                        ' positive expediente the base is "expediente\0".
                        sRutaRelativaBase = WebCeObtenerDirectorioBaseArchivoTemporalDownload(iIdExpediente, 0, sNombreArchivo, sUsuario)
                        'Downloads-------------------------
                        Dim sRutaRelativaBaseHash As String = WebCeObtenerRutaTemporalDownload(0, sRutaRelativaBase, sRutaArchivoActual)
                        Dim oInfoFich As New IO.FileInfo(sRutaArchivoActual)
                        dRow("Longitud") = oInfoFich.Length
                        dRow("Fecha") = oInfoFich.LastWriteTime
                        dRow("Ruta_Archivo_Remoting") = sRutaArchivoActual
                        dRow("Ruta_Relativa_Web") = sRutaRelativaBase
                        dRow("Ruta_Relativa_Web_Hash") = sRutaRelativaBaseHash
                        'Downloads-------------------------
                    End If
                End If
            End If
        Catch exLog As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTableMens, exLog.Message)
            Throw exLog
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMens, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dTableMens.Copy)
        End Try
        Return dSet

    End Function

    ''' <summary>
    ''' Builds the relative base folder of a download. For example, (123, 4, "0") gives "123\4",
    ''' (123, 4, "7") gives "123\4\7", (123, 0, x) gives "123\0", and (0, 0, "f") gives "f\0". With
    ''' Option Strict Off, the String identifier is converted to a number for the comparison with 0.
    ''' </summary>
    Private Function WebCeObtenerDirectorioBaseArchivoTemporalDownload(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal sIdentificadorArchivo As String, ByVal sUsuario As String) As String
        Try
            ' Si existe transacción
            If iIdTrabajo > 0 Then
                ' Si existe el archivo
                If sIdentificadorArchivo > 0 Then
                    ' Ruta Relativa Base
                    Return iIdExpediente.ToString & "\" & iIdTrabajo.ToString & "\" & CStr(sIdentificadorArchivo)
                Else
                    ' Ruta Relativa Base
                    Return iIdExpediente.ToString & "\" & iIdTrabajo.ToString
                End If
            Else
                If iIdExpediente > 0 Then
                    ' Ruta Relativa Base
                    Return iIdExpediente.ToString & "\0"
                Else
                    ' With no trabajo and no expediente, the identifier itself becomes the first
                    ' folder level.
                    Return sIdentificadorArchivo & "\0"
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ' Se ha puesto el cálculo del hash
    Private Function WebCeObtenerRutaTemporalDownload(ByVal iIdEstructura As Integer, ByVal sDirectorioBase As String, ByVal srutaArchivo As String) As String
        Try
            ' The suffix is the first 10 characters of the hash text of "id_*_prt$_path", followed
            ' by Now.Ticks from its eleventh digit on. For an 18-digit tick count, that keeps the
            ' last 8 digits.
            Return sDirectorioBase & "\" & Utilities.CalcularHash(iIdEstructura & "_*_prt$_" & srutaArchivo).ToString.Substring(0, 10) & Now.Ticks.ToString.Substring(10)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    Private Function WebCeObtenerHashDownloadZip(ByVal sEstructuras As String) As String
        Try
            ' Uses its own salt text, "_*_prtzip$_", so a zip name never shares the same hash
            ' input as a single-file folder. The tick suffix makes each call return a different
            ' name, even for identical sEstructuras.
            Return Utilities.CalcularHash(sEstructuras & "_*_prtzip$_").ToString.Substring(0, 10) & Now.Ticks.ToString.Substring(10)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Lists the expediente's temporary folder as an "Archivos" table. An empty sNombreArchivo
    ''' lists every file name with blank size and date. A given name yields one row with size and
    ''' date only when that file exists. A missing folder yields an empty table.
    ''' </summary>
    Private Function ObtieneDatosDirectorioArchivosTemporal(ByVal iIdExpediente As Integer, ByVal sNombreArchivo As String) As DataTable
        Dim dTableDirTemp As New DataTable("Archivos")
        Try


            dTableDirTemp.Columns.Add("Nombre")
            'Downloads ------------------------------
            dTableDirTemp.Columns.Add("Longitud")
            dTableDirTemp.Columns.Add("Fecha")

            Dim sRuta As String = Path.Combine(DameRutaBaseWebCeDirectorioArchivosTemporal(), iIdExpediente.ToString)
            If Directory.Exists(sRuta) Then
                Dim sArchivoActual As String
                If sNombreArchivo = "" Then
                    For Each sArchivoActual In Directory.GetFiles(sRuta)
                        ' Sizes and dates are left blank for the full listing, so only the name is
                        ' available in that mode.
                        dTableDirTemp.Rows.Add(IOUtils.GetFileNameFromPath(sArchivoActual), "", "")
                    Next
                Else
                    ' The name is combined with the folder as given, so it is expected to be a
                    ' bare file name.
                    If File.Exists(Path.Combine(sRuta, sNombreArchivo)) Then
                        Dim oInfoFich As New IO.FileInfo(Path.Combine(sRuta, sNombreArchivo))
                        dTableDirTemp.Rows.Add(sNombreArchivo, oInfoFich.Length, oInfoFich.LastWriteTime)
                    End If
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
        Return dTableDirTemp
    End Function


#End Region

#Region "Funciones Remotings"
    ''' <summary>
    ''' Puts a presented trabajo back into the pendiente de modificaciones state. Without
    ''' bIgnorarObservaciones, a valid request only returns a Pregunta message, and the change is
    ''' made on a call with that flag set to True. After AutoRetener, it polls enviocompleto once a
    ''' second, then returns the refreshed document structures or a timeout message.
    ''' </summary>
    Public Function WebCeAutoRetener(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal bIgnorarObservaciones As Boolean, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dSet As New DataSet
        Dim dSetEstrDocs As DataSet
        Dim dTableMens As New DataTable
        Dim bError As Boolean
        Dim oDocumento As New Documento
        Dim iIntentos As Byte = 0
        Dim bTimeOut As Boolean

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)

            dTableMens = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            'Comprobamos transaccion
            oDocumento.WebCeComprobacionesSelectTrabajo(dTableMens, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            ' Comprobacion Tecnico Ordinario
            oDocumento.WebCeComprobacionesAutoRetenerTrabajo(dTableMens, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            ' Checks passed but the user has not confirmed, so a question message is queued
            ' instead of acting.
            If Not bError And Not bIgnorarObservaciones Then
                Dim oDataExp As New Expediente()
                Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMens, TiposProcesadoMensajes.Pregunta, "Auto-Retención: " & ResourcesPool.GetStringServidor("TextTrabajo", iIdioma) & " presentado con código " & oDataExp.DameExpedienteCodigo(iIdExpediente) & "," & iIdTrabajo.ToString & " pasará a " & ResourcesPool.GetStringServidor("TextPendienteModificaciones", iIdioma) & " para poder ser editado. ¿Continuar?")
                ' bError is reused to stop the retention step below; it does not mean that a check
                ' failed here.
                bError = True
                oDataExp = Nothing
            End If

            If Not bError Then
                ' Hacemos la Auto-Retención
                oDocumento.AutoRetener(iIdExpediente, iIdTrabajo, sUsuario)
                ' Espera activa hasta que hayan salido el resto de comunicaciones  Maximo esperara 15 seg
                Thread.Sleep(1000)
                ' The loop continues while enviocompleto equals 1. With one sleep before the loop
                ' and one per pass, the timeout is hit when iIntentos reaches 15, after 17
                ' one-second sleeps in total.
                While oDocumento.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "enviocompleto") = 1
                    Thread.Sleep(1000)

                    If iIntentos = 15 Then
                        bTimeOut = True
                        Exit While
                    End If

                    iIntentos += 1
                End While

                If bTimeOut Then
                    ' On timeout the retention has already been requested, but the structures
                    ' table is left out and only an error message is returned.
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMens, TiposProcesadoMensajes.ErrorControlado, ResourcesPool.GetStringServidor("TextDefaultError", iIdioma) & ". " & ResourcesPool.GetStringServidor("TextMensajeContactoTortafen", iIdioma))
                Else
                    ' Obtenemos las estructuras documentales (manera rapida, porque hemos hecho los cambios, y si lo obtuvieramos con WebCeMObtenerInfoPanelTrabajosDeExpedienteYBuscar tardaria mas)
                    dSetEstrDocs = m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo)
                    ' A copy is taken because the table belongs to dSetEstrDocs and cannot be
                    ' added to a second DataSet directly.
                    dSet.Tables.Add(dSetEstrDocs.Tables("EstructurasDocumentales").Copy) ' Si hubiese error, simplemente indicar que hubo error y no mostrar listado.
                    Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMens, TiposProcesadoMensajes.AccionRealizada, ResourcesPool.GetStringServidor("TextTrabajo", iIdioma) & " " & ResourcesPool.GetStringServidor("TextPendienteModificaciones", iIdioma))
                End If

            End If

        Catch exLog As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTableMens, exLog.Message)
            Throw exLog
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMens, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dTableMens.Copy)
        End Try
        Return dSet
    End Function

    ''' <summary>
    ''' Returns the visado communications for a trabajo, and for one delivery structure when
    ''' iIdEstructuraEntrega is positive. The id_observacion column is removed from the first table
    ''' before returning. On a failed check the DataSet holds only the messages.
    ''' </summary>
    Public Function WebCeGetComunicacionVisado(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraEntrega As Integer, ByVal bModoUrgente As Boolean, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dSet As New DataSet
        Dim dTableMens As New DataTable
        Dim bError As Boolean
        Dim oDocumento As New Documento

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)

            dTableMens = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            'Comprobamos transaccion
            oDocumento.WebCeComprobacionesSelectTrabajo(dTableMens, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            ' Zero or a negative value skips the structure check and is passed to the query
            ' unchanged.
            If iIdEstructuraEntrega > 0 Then
                WebCeComprobacionesSelectEstructura(dTableMens, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructuraEntrega, False)
            End If

            If Not bError Then

                ' dSet is replaced by the query result, so the messages table added in Finally
                ' ends up in that returned DataSet.
                dSet = m_oEstructuraDocBBDD.WebCeGetComunicacionesVisado(iIdExpediente, iIdTrabajo, iIdEstructuraEntrega, bModoUrgente)
                dSet.Tables(0).Columns.Remove("id_observacion") 'de momento ocultamos id_observacion
            End If

        Catch exLog As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTableMens, exLog.Message)
            Throw exLog
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMens, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dTableMens.Copy)
        End Try
        Return dSet
    End Function

    ''' <summary>
    ''' Creates, updates or deletes the single visado observation of a delivery, then returns the
    ''' refreshed communications plus the messages. In urgent mode the text is stored as the urgency
    ''' reason with an UrgenciaComunicacion motive. Otherwise it is stored as the observation text.
    ''' </summary>
    Public Function WebCeInsertaActualizaComunicacionVisado(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraEntrega As Integer, ByVal sTexto As String, ByVal bModoUrgente As Boolean, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dSet As New DataSet
        Dim dTableMens As New DataTable
        Dim bError As Boolean
        Dim oDocumento As New Documento
        Dim dSetTmp As New DataSet
        Dim sTextoMotivoUrgencia As String = ""

        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)

            dTableMens = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            ' Normal edits require the trabajo to be selectable and updatable, while urgent mode
            ' runs only the urgency request check, which also receives the structure id.
            If Not bModoUrgente Then
                'Comprobamos transaccion
                oDocumento.WebCeComprobacionesSelectTrabajo(dTableMens, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
                ' Comprobar Actualizar
                oDocumento.WebCeComprobacionesActualizarTrabajo(dTableMens, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            Else
                ' Comprobar Solicitar Urgencia
                oDocumento.WebCeComprobacionesSolicitarUrgencia(dTableMens, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructuraEntrega)
            End If

            If Not bError Then
                If iIdEstructuraEntrega > 0 Then
                    WebCeComprobacionesSelectEstructura(dTableMens, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructuraEntrega, False)
                Else
                    ' With no structure given, the latest delivery of the trabajo is used, so
                    ' every later read and write targets that delivery.
                    iIdEstructuraEntrega = BuscarUltimaEntrega(Nothing, iIdExpediente, iIdTrabajo)
                End If
            End If

            If Not bError Then
                ' The motives table is passed to both insert and update. It stays empty in normal
                ' mode, so no motive is recorded there.
                Dim dTableMotivos As DataTable = New DataTable
                Dim iIdObservacion As Integer
                'Definición de la estructura de la tabla Motivos:
                dTableMotivos.Columns.Add("Id_Motivo")
                dTableMotivos.Columns.Add("Valor")

                If bModoUrgente Then
                    dTableMotivos.Rows.Add(TiposMotivos.UrgenciaComunicacion, 1)
                End If

                dSet = m_oEstructuraDocBBDD.WebCeGetComunicacionesVisado(iIdExpediente, iIdTrabajo, iIdEstructuraEntrega, bModoUrgente)
                ' Only the first row's id_observacion is read, so at most one observation per
                ' delivery and mode is edited. No rows leaves the id at 0, which selects the
                ' insert path.
                If dSet.Tables(0).Rows.Count > 0 Then
                    iIdObservacion = dSet.Tables(0).Rows(0)("id_observacion")
                End If
                ' Text counts as empty when nothing remains after removing tags and trimming. For
                ' example, "<p> </p>" becomes " ", which takes the delete path.
                If sTexto.Trim <> "" AndAlso Regex.Replace(sTexto, "<.*?>", "").Trim <> "" Then
                    If bModoUrgente Then
                        ' In urgent mode the content moves to the urgency reason and the
                        ' observation text is sent empty.
                        sTextoMotivoUrgencia = sTexto
                        sTexto = ""
                    End If
                    If iIdObservacion = 0 Then
                        iIdObservacion = m_oEstructuraDocBBDD.WebCeInsertarDocumentoObservacion(iIdExpediente, iIdTrabajo, iIdEstructuraEntrega, sTexto, sTextoMotivoUrgencia, dTableMotivos, New Object() {sUsuario})
                    Else
                        ' An existing observation is overwritten in place, and the False argument
                        ' is passed with every update.
                        m_oEstructuraDocBBDD.WebCeActualizarDocumentoObservacion(iIdObservacion, iIdExpediente, iIdTrabajo, iIdEstructuraEntrega, sTexto, sTextoMotivoUrgencia, dTableMotivos, False, New Object() {sUsuario})
                    End If
                Else
                    'Si está vacío el contenido y hay un registro en la tabla lo borramos.
                    If iIdObservacion > 0 Then
                        ' Blank content with an existing record deletes it. Blank content with no
                        ' record does nothing.
                        m_oEstructuraDocBBDD.WebCeEliminarDocumentoObservacion(iIdObservacion, New Object() {sUsuario})
                    End If
                End If
                ' The data is re-read after the write so the returned rows reflect the insert,
                ' update or delete just made.
                dSet = m_oEstructuraDocBBDD.WebCeGetComunicacionesVisado(iIdExpediente, iIdTrabajo, iIdEstructuraEntrega, bModoUrgente)
                dSet.Tables(0).Columns.Remove("id_observacion") 'de momento ocultamos id_observacion
                ' The result goes into dSetTmp rather than dSet, so a failed check returns only
                ' the messages table.
                dSetTmp.Tables.Add(dSet.Tables(0).Copy)
            End If

        Catch exLog As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dTableMens, exLog.Message)
            Throw exLog
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dTableMens, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Messages are appended to dSetTmp, the DataSet actually returned, on every normal
            ' return.
            dSetTmp.Tables.Add(dTableMens.Copy)
        End Try
        Return dSetTmp
    End Function


#End Region

#End Region


End Class
