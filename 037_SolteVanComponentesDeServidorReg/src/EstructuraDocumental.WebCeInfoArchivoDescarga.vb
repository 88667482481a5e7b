Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server.LogServer
Imports Generic.Databases
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Web.UI.WebControls
Imports Generic.Resources
Imports Generic.Resources.LanguagesClass
Imports Generic.ServiceComponents
Imports Generic.WorkFlow

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region " Atributos "

#End Region

#Region "Huella 2019"

    Public Function WebCeAsociarArchivosAOtraCarpeta(ByVal iIdExpediente As Integer, _
                                        ByVal iIdTrabajo As Integer, ByVal iIdEstructuraPadre As Integer, _
                                        ByVal dtArchivos As DataTable, ByVal iIdEstructuraPadreArchivosMostrar As Integer, _
                                        ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet

        Dim DsResultado As New DataSet
        Dim dtMensajes As New DataTable
        Dim bError As Boolean

        Dim oDocumento As New Documento
        Dim dsEstructuras As New DataSet

        Try
            CargarRecursosEnIdioma(iIdioma)
            dtMensajes = WebCeMensajesProcesadoGenerarTabla()

            'Mira si el trabajo puede usarse (existe, permisos e idioma)
            oDocumento.WebCeComprobacionesSelectTrabajo(dtMensajes, bError, True, _
                                        iIdioma, iIdEntidadPropietario, iIdExpediente, _
                                        iIdTrabajo)

            'Mira si la carpeta existe en el trabajo (existe, permisos e idioma)
            If bError = False Then
                WebCeComprobacionesSelectEstructura(dtMensajes, bError, True, iIdioma, _
                                       iIdEntidadPropietario, iIdExpediente, _
                                       iIdTrabajo, iIdEstructuraPadre, True)
            End If

            'Miramos trabajo tramitado
            If bError = False Then
                oDocumento.WebCeComprobacionesTrabajoTramitado(dtMensajes, bError, True, _
                            iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            End If

            'Miramos trabajo en tramitación
            If bError = False Then
                oDocumento.WebCeComprobacionesTrabajoEnTramitacion(dtMensajes, bError, True, _
                            iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            End If
            For Each drEstructura As DataRow In dtArchivos.Rows

                WebCeComprobacionesSelectEstructura(dtMensajes, bError, True, _
                                       iIdioma,
                                       iIdEntidadPropietario, iIdExpediente, iIdTrabajo, drEstructura("Id_Estructura"), True)
                WebCeComprobacionesEstructuradocumentalEsArchivo(dtMensajes, bError, True, _
                       iIdioma, drEstructura("Id_Estructura"), iIdExpediente)

            Next

            'Comprobamos si el documento esta presentado porque entonces es solo lectura
            'y no se pueden modificar las utlimas versiones del trabajo
            If bError = False Then
                Dim bPresentado As Byte = oDocumento.DameValorCampoEnDocumento(iIdExpediente, _
                                                                                iIdTrabajo, "presentado")

                Dim sRutaArchivoTemp As String
                Dim sNombreArchivo As String
                For Each drEstructura As DataRow In dtArchivos.Rows


                    sRutaArchivoTemp = m_oEstructuraDocBBDD.DameRutaArchivo(Nothing, drEstructura("id_estructura"), _
                   IIf(bPresentado = Constantes.TiposNumericosSINO.SI, False, True))

                    sNombreArchivo = Generic.ServiceComponents.IOUtils.GetFileNameFromPath(sRutaArchivoTemp)

                    WebCeComprobacionesAsociarArchivoACarpeta(dtMensajes, bError, True, iIdioma, iIdEstructuraPadre, sNombreArchivo, iIdExpediente, -1, GetBytesFromFile(sRutaArchivoTemp))

                Next
            End If

            If bError = False Then
                Dim dtCarpetas = WebCeDameCarpetasDeArchivos(iIdExpediente, _
                                iIdTrabajo, dtArchivos)
                If iIdEstructuraPadreArchivosMostrar = 0 Then iIdEstructuraPadreArchivosMostrar = iIdEstructuraPadre
                DsResultado = WebCePreparadSetEstructurasArchivos(iIdExpediente, _
                    iIdTrabajo, iIdEstructuraPadreArchivosMostrar, dtArchivos)
            End If


        Catch ex As Generic.Log.LogSavedException 'Captura este error porque no se vuelve a guardar en log y es el generado automáticamente en el punto que ha habido un error
            WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsEstructuras = Nothing
            oDocumento = Nothing
            DsResultado.Tables.Add(dtMensajes.Copy)
        End Try
        Return DsResultado
    End Function

#End Region

    ''' <summary>
    ''' Devuelve la ruta base donde se guardarán los archivos de la estructura documental 
    ''' para que sean accesibles a través de Web Ce y usados con fines de descarga
    ''' </summary>        
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DameRutaBaseWebCeDirectorioArchivosDownload() As String
        Try
            Dim sDirectorioDownload As String = System.Configuration.ConfigurationSettings.AppSettings.Get("DirectoryWebCeDownload")
            Return sDirectorioDownload
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>Dame la ruta base donde se guardan los archivos temporales para listar archivos,
    ''' borrarlos, descargarlos,...</summary>
    ''' <remarks></remarks>
    Public Function DameRutaBaseWebCeDirectorioArchivosTemporal() As String
        Try
            Dim sDirectorio As String = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectoryWebCeTemp")
            Return sDirectorio
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Devolvemos el dataTable con las columnas para un archivo, Id_estructura (para acceso posterior),
    ''' longitud del archivo (mostrable al usuario) y url para el download
    ''' sUsuario lo necesitamos porque necesitamos un directorio de trabajo para poner el archivo para descarga
    ''' Necesitamos identificar qué usuario, intenta descargar el archivo
    ''' </summary> 
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WebCeGetInfoArchivoParaDescarga(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Byte, ByVal iIdEstructura As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim DsResultado As New DataSet
        Dim dtMensajes As New DataTable
        Dim bError As Boolean
        Dim oDocumento As New Documento
        Dim sMensaje As String = ""
        Try

            CargarRecursosEnIdioma(iIdioma)
            dtMensajes = WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            'Si nos dan un identificador de estructura comprobamos que existe, se puede mostrar y es archivo
            If iIdEstructura > 0 Then
                WebCeComprobacionesSelectEstructura(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructura, False)
                WebCeComprobacionesEstructuradocumentalEsArchivo(dtMensajes, bError, True, iIdioma, iIdEstructura, iIdExpediente)
            End If

            WebCeComprobacionesSePuedeDescargar(dtMensajes, bError, True, iIdioma, iIdExpediente, iIdTrabajo)

            'Generamos la tabla y la columnas
            DsResultado.Tables.Add("Archivos")
            DsResultado.Tables("Archivos").Columns.Add("Id_Estructura")
            DsResultado.Tables("Archivos").Columns.Add("Nombre")
            DsResultado.Tables("Archivos").Columns.Add("Url")
            DsResultado.Tables("Archivos").Columns.Add("Longitud")
            DsResultado.Tables("Archivos").Columns.Add("Fecha")
            'Añadido para subir el hilo de la descarga del archivo
            DsResultado.Tables("Archivos").Columns.Add("Ruta_Archivo_Remoting")
            'Añadida la ruta relativa para hacer las descargas desde el portal web
            'Problema: El portal tiene que ser capaz de encontrar estos archivos
            DsResultado.Tables("Archivos").Columns.Add("Ruta_Relativa_Web")
            'Le añadimos la ruta completa con el hash
            DsResultado.Tables("Archivos").Columns.Add("Ruta_Relativa_Web_Hash")

            'Nos dice si el documento está presentado para indicarnos en qué directorio de estructura documental buscar el archivo
            Dim bPresentado As Byte = oDocumento.DameValorCampoEnDocumento(iIdExpediente, _
                                                                            iIdTrabajo, "presentado")

            Dim sRutaArchivoTemp As String

            If iIdEstructura > 0 Then
                sRutaArchivoTemp = m_oEstructuraDocBBDD.DameRutaArchivo(Nothing, iIdEstructura, _
               IIf(bPresentado = Constantes.TiposNumericosSINO.SI, False, True))
            End If

            Dim drNew As DataRow = DsResultado.Tables("Archivos").Rows.Add( _
                                        iIdEstructura, System.DBNull.Value, System.DBNull.Value, _
                                        System.DBNull.Value, System.DBNull.Value, System.DBNull.Value, _
                                        System.DBNull.Value)


            If bError = False Then
                If (Not sRutaArchivoTemp = "" And IO.File.Exists(sRutaArchivoTemp)) Then
                    drNew("Nombre") = Generic.ServiceComponents.IOUtils.GetFileNameFromPath(sRutaArchivoTemp)
                    Dim sDirectorioBaseDestino As String = WebCeObtenerDirectorioBaseArchivoTemporalDownload(iIdExpediente, iIdTrabajo, iIdEstructura, sUsuario)
                    Dim sUrlDescarga As String = WebCeObtenerRutaTemporalDownload(iIdEstructura, sDirectorioBaseDestino, sRutaArchivoTemp)
                    Dim infoArchivoTemporal As New IO.FileInfo(sRutaArchivoTemp)                    ' tamaño
                    drNew("Longitud") = infoArchivoTemporal.Length
                    drNew("Fecha") = infoArchivoTemporal.LastWriteTime
                    drNew("Ruta_Archivo_Remoting") = sRutaArchivoTemp
                    drNew("Ruta_Relativa_Web") = sDirectorioBaseDestino
                    drNew("Ruta_Relativa_Web_Hash") = sUrlDescarga
                End If
            End If

        Catch ex As LogSavedException 'Captura este error porque no se vuelve a guardar en log y es el generado automáticamente en el punto que ha habido un error
            WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            DsResultado.Tables.Add(dtMensajes.Copy)
        End Try

        Return DsResultado
    End Function

    Public Function WebCeGetInfoArchivoDescargaParaRetirarTrabajo(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Byte, ByVal iIdTipoArchivo As Byte, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim DsResultado As New DataSet
        Dim dtMensajes As New DataTable
        Dim bError As Boolean
        Dim oDocumento As New Documento
        Dim sMensaje As String = ""
        Dim sRutaArchivoTemp As String
        Dim sCodigoExpediente As String
        Dim nombredoc As String
        Dim sRutaEstructuraDocumental As String
        Dim sRutaDestinoArchivoTempFinal As String
        Dim iversionultima As Integer
        Dim oExpediente As New Expediente
        Dim oDocumento2 As New Documento
        Dim oZipForge As New ComponentAce.Compression.ZipForge.ZipForge
        Dim sDirectorioComprimir As String
        Try

            CargarRecursosEnIdioma(iIdioma)
            dtMensajes = WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            WebCeComprobacionesSePuedeDescargar(dtMensajes, bError, True, iIdioma, iIdExpediente, iIdTrabajo)

            'Generamos la tabla y la columnas
            DsResultado.Tables.Add("Archivos")
            DsResultado.Tables("Archivos").Columns.Add("Id_Estructura")
            DsResultado.Tables("Archivos").Columns.Add("Nombre")
            DsResultado.Tables("Archivos").Columns.Add("Url")
            DsResultado.Tables("Archivos").Columns.Add("Longitud")
            DsResultado.Tables("Archivos").Columns.Add("Fecha")
            'Añadido para subir el hilo de la descarga del archivo
            DsResultado.Tables("Archivos").Columns.Add("Ruta_Archivo_Remoting")
            'Añadida la ruta relativa para hacer las descargas desde el portal web
            'Problema: El portal tiene que ser capaz de encontrar estos archivos
            DsResultado.Tables("Archivos").Columns.Add("Ruta_Relativa_Web")
            'Le añadimos la ruta completa con el hash
            DsResultado.Tables("Archivos").Columns.Add("Ruta_Relativa_Web_Hash")

            'Nos dice si el documento está presentado para indicarnos en qué directorio de estructura documental buscar el archivo
            Dim bPresentado As Byte = oDocumento.DameValorCampoEnDocumento(iIdExpediente, _
                                                                            iIdTrabajo, "presentado")

            sCodigoExpediente = oExpediente.DameExpedienteCodigo(iIdExpediente)
            Dim sRutaCompresorTemp As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPathWebCe")

            Dim sRutaBase As String = IO.Path.Combine(DameRutaBaseEstructuraDocumental, oExpediente.DameExpedienteAlmacen((Nothing), iIdExpediente))

            sRutaEstructuraDocumental = sRutaBase & "\" & sCodigoExpediente & "\" & iIdTrabajo.ToString() & "\" & DameUltimaEntrega(iIdExpediente, iIdTrabajo)

            If IO.Directory.Exists(sRutaEstructuraDocumental) Then
                ' Creamos el zip


                Dim sCodigoFinal As String = sCodigoExpediente & "_" & iIdTrabajo.ToString() & "_" & Now.Ticks.ToString.Substring(10)


                oZipForge = New ComponentAce.Compression.ZipForge.ZipForge
                oZipForge.CompressionLevel = ComponentAce.Compression.Archiver.CompressionLevel.None

                Dim sDirectoriocomprimirACarpetaChimenea As String

                Select Case iIdTipoArchivo

                    Case Constantes.TiposArchivoParaDescargar.Archivos

                        Dim sDirectoriocomprimirADocumento As String
                        Dim sCopiaArchivosCarpetaCarpetaTrabajo As String

                        ' 0)Crear directorioTemp
                        sDirectorioComprimir = IO.Path.Combine(sRutaCompresorTemp, sCodigoFinal)

                        ' 1)Crear una carpeta con el codigofinal
                        sDirectoriocomprimirACarpetaChimenea = IO.Path.Combine(sDirectorioComprimir, sCodigoExpediente)
                        ' Crear una carpeta con el IdTrabajo
                        sDirectoriocomprimirADocumento = IO.Path.Combine(sDirectoriocomprimirACarpetaChimenea, iIdTrabajo.ToString)
                        IO.Directory.CreateDirectory(sDirectoriocomprimirADocumento)

                        Dim sCarpetaExpediente As String
                        'copiamos todos los archivos que hay en la carpeta
                        For Each sCarpetaExpediente In IO.Directory.GetDirectories(sRutaEstructuraDocumental)

                            ' Crear la subcarpeta dentro del Trabajo
                            'Comentar que disponemos del path completo de cada subdirectorio
                            sCopiaArchivosCarpetaCarpetaTrabajo = IO.Path.Combine(sDirectoriocomprimirADocumento, IOUtils.GetLastFolder(sCarpetaExpediente))

                            IO.Directory.CreateDirectory(sCopiaArchivosCarpetaCarpetaTrabajo)

                            For Each sArchivo As String In IO.Directory.GetFiles(sCarpetaExpediente)

                                IO.File.Copy(sArchivo, IO.Path.Combine(sCopiaArchivosCarpetaCarpetaTrabajo, IOUtils.GetFileNameFromPath(sArchivo)), True)

                            Next

                        Next

                        For Each sCarpetaExpediente In IO.Directory.GetDirectories(sRutaEstructuraDocumental)

                            For Each sCarpetaExpedientehj In IO.Directory.GetDirectories(sCarpetaExpediente)
                                ' Crear la subcarpeta dentro del Trabajo
                                'Comentar que disponemos del path completo de cada subdirectorio
                                sCopiaArchivosCarpetaCarpetaTrabajo = IO.Path.Combine(sDirectoriocomprimirADocumento, IOUtils.GetLastFolder(sCarpetaExpediente))
                                sCopiaArchivosCarpetaCarpetaTrabajo = IO.Path.Combine(sCopiaArchivosCarpetaCarpetaTrabajo, IOUtils.GetLastFolder(sCarpetaExpedientehj))

                                IO.Directory.CreateDirectory(sCopiaArchivosCarpetaCarpetaTrabajo)

                                For Each sArchivo As String In IO.Directory.GetFiles(sCarpetaExpedientehj)

                                    IO.File.Copy(sArchivo, IO.Path.Combine(sCopiaArchivosCarpetaCarpetaTrabajo, IOUtils.GetFileNameFromPath(sArchivo)), True)

                                Next
                            Next

                        Next

                        ' 4)Comprimir todo el directorioTemp en el archivo zip
                        sRutaDestinoArchivoTempFinal = IO.Path.Combine(sRutaCompresorTemp, sCodigoFinal & ".zip")
                        oZipForge.FileName = sRutaDestinoArchivoTempFinal

                        oZipForge.BaseDir = sDirectorioComprimir
                        oZipForge.OpenArchive(IO.FileMode.Create)
                        oZipForge.AddFiles(sDirectoriocomprimirACarpetaChimenea)


                    Case Constantes.TiposArchivoParaDescargar.ArchivosYSubapretos

                        Dim sDirectoriocomprimirADocumento As String
                        Dim sCopiaArchivosCarpetaCarpetaTrabajo As String

                        ' 0)Crear directorioTemp
                        sDirectorioComprimir = IO.Path.Combine(sRutaCompresorTemp, sCodigoFinal)

                        ' 1)Crear una carpeta con el codigofinal
                        sDirectoriocomprimirACarpetaChimenea = IO.Path.Combine(sDirectorioComprimir, sCodigoExpediente)
                        ' Crear una carpeta con el IdTrabajo
                        sDirectoriocomprimirADocumento = IO.Path.Combine(sDirectoriocomprimirACarpetaChimenea, iIdTrabajo.ToString)
                        IO.Directory.CreateDirectory(sDirectoriocomprimirADocumento)

                        'copiamos todos los archivos que hay en la carpeta
                        For Each sCarpetaExpediente In IO.Directory.GetDirectories(sRutaEstructuraDocumental)

                            ' Crear la subcarpeta dentro del Trabajo
                            'Comentar que disponemos del path completo de cada subdirectorio
                            sCopiaArchivosCarpetaCarpetaTrabajo = IO.Path.Combine(sDirectoriocomprimirADocumento, IOUtils.GetLastFolder(sCarpetaExpediente))

                            IO.Directory.CreateDirectory(sCopiaArchivosCarpetaCarpetaTrabajo)

                            For Each sArchivo As String In IO.Directory.GetFiles(sCarpetaExpediente)

                                IO.File.Copy(sArchivo, IO.Path.Combine(sCopiaArchivosCarpetaCarpetaTrabajo, IOUtils.GetFileNameFromPath(sArchivo)), True)

                            Next

                        Next

                        For Each sCarpetaExpediente In IO.Directory.GetDirectories(sRutaEstructuraDocumental)

                            sCopiaArchivosCarpetaCarpetaTrabajo = IO.Path.Combine(sDirectoriocomprimirADocumento, IOUtils.GetLastFolder(sCarpetaExpediente))

                            For Each sCarpetaExpedientehj In IO.Directory.GetDirectories(sCarpetaExpediente)

                                For Each sArchivo As String In IO.Directory.GetFiles(sCarpetaExpedientehj)

                                    IO.File.Copy(sArchivo, IO.Path.Combine(sCopiaArchivosCarpetaCarpetaTrabajo, IOUtils.GetFileNameFromPath(sArchivo)), True)

                                Next
                            Next

                        Next

                        ' 4)Comprimir todo el directorioTemp en el archivo zip
                        sRutaDestinoArchivoTempFinal = IO.Path.Combine(sRutaCompresorTemp, sCodigoFinal & ".zip")
                        oZipForge.FileName = sRutaDestinoArchivoTempFinal

                        oZipForge.BaseDir = sDirectorioComprimir
                        oZipForge.OpenArchive(IO.FileMode.Create)
                        oZipForge.AddFiles(sDirectoriocomprimirACarpetaChimenea)


                    Case Constantes.TiposArchivoParaDescargar.SoloArchivos

                        Dim sDirectoriocomprimirADocumento As String

                        ' 0)Crear directorioTemp
                        sDirectorioComprimir = IO.Path.Combine(sRutaCompresorTemp, sCodigoFinal)

                        ' 1)Crear una carpeta con el codigofinal
                        sDirectoriocomprimirACarpetaChimenea = IO.Path.Combine(sDirectorioComprimir, sCodigoExpediente)
                        ' Crear una carpeta con el IdTrabajo
                        sDirectoriocomprimirADocumento = IO.Path.Combine(sDirectoriocomprimirACarpetaChimenea, iIdTrabajo.ToString)
                        IO.Directory.CreateDirectory(sDirectoriocomprimirADocumento)

                        'copiamos todos los archivos que hay en la carpeta
                        For Each sCarpetaExpediente In IO.Directory.GetDirectories(sRutaEstructuraDocumental)

                            For Each sArchivo As String In IO.Directory.GetFiles(sCarpetaExpediente)

                                IO.File.Copy(sArchivo, IO.Path.Combine(sDirectoriocomprimirADocumento, IOUtils.GetFileNameFromPath(sArchivo)), True)

                            Next

                        Next

                        For Each sCarpetaExpediente In IO.Directory.GetDirectories(sRutaEstructuraDocumental)

                            For Each sCarpetaExpedientehj In IO.Directory.GetDirectories(sCarpetaExpediente)

                                For Each sArchivo As String In IO.Directory.GetFiles(sCarpetaExpedientehj)

                                    IO.File.Copy(sArchivo, IO.Path.Combine(sDirectoriocomprimirADocumento, IOUtils.GetFileNameFromPath(sArchivo)), True)

                                Next
                            Next

                        Next

                        ' 4)Comprimir todo el directorioTemp en el archivo zip
                        sRutaDestinoArchivoTempFinal = IO.Path.Combine(sRutaCompresorTemp, sCodigoFinal & ".zip")
                        oZipForge.FileName = sRutaDestinoArchivoTempFinal

                        oZipForge.BaseDir = sDirectorioComprimir
                        oZipForge.OpenArchive(IO.FileMode.Create)
                        oZipForge.AddFiles(sDirectoriocomprimirACarpetaChimenea)


                    Case Constantes.TiposArchivoParaDescargar.MarcadoComoDefinitivo

                        Dim oCompendiador As New SolteVan.ComponentesDeServidor.RegistroDocumental.PdfManager
                        Dim sidultimaentran As String

                        sidultimaentran = DameUltimaEntrega(iIdExpediente, iIdTrabajo)
                        sRutaEstructuraDocumental = IO.Path.Combine(sRutaBase, sCodigoExpediente)
                        sRutaEstructuraDocumental = IO.Path.Combine(sRutaEstructuraDocumental, iIdTrabajo.ToString)
                        sRutaEstructuraDocumental = IO.Path.Combine(sRutaEstructuraDocumental, sidultimaentran)

                        iversionultima = BuscarIdUltimaEntrega(Nothing, iIdExpediente, iIdTrabajo)
                        nombredoc = oDocumento.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "Titulo")

                        oCompendiador.GenerarCompendioParaExportar(iIdExpediente, iIdTrabajo, iversionultima, sRutaEstructuraDocumental, _
                            nombredoc, sCodigoExpediente & "," & iIdTrabajo.ToString, sidultimaentran, False, "", True)

                        If IO.File.Exists(IO.Path.Combine(sRutaEstructuraDocumental, sidultimaentran & ".pdf")) Then

                            My.Computer.FileSystem.RenameFile(
                                IO.Path.Combine(sRutaEstructuraDocumental, sidultimaentran & ".pdf"),
                                sCodigoExpediente & "_" & iIdTrabajo.ToString & "_" & nombredoc & ".pdf")

                        End If
                        oCompendiador = Nothing


                        sRutaDestinoArchivoTempFinal = IO.Path.Combine(sRutaCompresorTemp, sCodigoFinal & ".zip")
                        oZipForge.FileName = sRutaDestinoArchivoTempFinal
                        oZipForge.OpenArchive(IO.FileMode.Create)
                        oZipForge.BaseDir = sRutaEstructuraDocumental
                        oZipForge.AddFiles(IO.Path.Combine(sRutaEstructuraDocumental, sCodigoExpediente & "_" & iIdTrabajo.ToString & "_" & nombredoc & ".pdf"))

                End Select

                oZipForge.CloseArchive()
                sRutaArchivoTemp = sRutaDestinoArchivoTempFinal

            End If

            Dim drNew As DataRow = DsResultado.Tables("Archivos").Rows.Add( _
                                        System.DBNull.Value, System.DBNull.Value, System.DBNull.Value, _
                                        System.DBNull.Value, System.DBNull.Value, System.DBNull.Value, _
                                        System.DBNull.Value)


            If bError = False Then
                If (Not sRutaArchivoTemp = "" And IO.File.Exists(sRutaArchivoTemp)) Then
                    drNew("Nombre") = Generic.ServiceComponents.IOUtils.GetFileNameFromPath(sRutaArchivoTemp)
                    Dim sDirectorioBaseDestino As String = WebCeObtenerDirectorioBaseArchivoTemporalDownload(iIdExpediente, iIdTrabajo, 0, sUsuario)
                    Dim sUrlDescarga As String = WebCeObtenerRutaTemporalDownload(0, sDirectorioBaseDestino, sRutaArchivoTemp)
                    Dim infoArchivoTemporal As New IO.FileInfo(sRutaArchivoTemp)                    ' tamaño
                    drNew("Longitud") = infoArchivoTemporal.Length
                    drNew("Fecha") = infoArchivoTemporal.LastWriteTime
                    drNew("Ruta_Archivo_Remoting") = sRutaArchivoTemp
                    drNew("Ruta_Relativa_Web") = sDirectorioBaseDestino
                    drNew("Ruta_Relativa_Web_Hash") = sUrlDescarga

                    oDocumento2.InsertarEstadoDocumento(iIdTrabajo, iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Retirado, New Object() {sUsuario})

                End If
            End If

        Catch ex As LogSavedException 'Captura este error porque no se vuelve a guardar en log y es el generado automáticamente en el punto que ha habido un error
            WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            DsResultado.Tables.Add(dtMensajes.Copy)
            oExpediente = Nothing
            oDocumento2 = Nothing
            Try
                oZipForge.CloseArchive()
            Catch
            End Try
            oZipForge = Nothing
            Try

                Dim sRutaPDF As String = IO.Path.Combine(sRutaEstructuraDocumental, sCodigoExpediente & "_" & iIdTrabajo.ToString & "_" & nombredoc & ".pdf")

                If IO.File.Exists(sRutaPDF) Then
                    IO.File.Delete(sRutaPDF)
                End If

                If sDirectorioComprimir <> "" Then
                    If IO.Directory.Exists(sDirectorioComprimir) Then
                        IOUtils.DeleteDirectories(sDirectorioComprimir)
                    End If
                End If

            Catch ex As Exception

            End Try

        End Try

        Return DsResultado

    End Function

    ''' <summary>
    ''' Devolvemos el dataTable con tres columnas para un archivo, numcomprobante
    ''' longitud del archivo (mostrable al usuario) y url para el download
    ''' sUsuario lo necesitamos porque necesitamos un directorio de trabajo para poner el archivo para descarga
    ''' Necesitamos identificar qué usuario, intenta descargar la factura
    ''' </summary> 
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WebCeGetInfoArchivoFacturaEnTrabajoParaDescarga(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Byte, ByVal sNumDocumento As String, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim DsResultado As New DataSet
        Dim dtMensajes As New DataTable
        Dim bError As Boolean
        Dim oDocumento As New Documento
        Dim oNavision As New Navision
        Try
            CargarRecursosEnIdioma(iIdioma)
            dtMensajes = WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            If bError = False Then
                WebCeComprobacionesSePuedeDescargar(dtMensajes, bError, True, iIdioma, iIdExpediente, iIdTrabajo)
                ' Comprobar aquí si el archivo a bajar es de Navision (existe el numero y el cliente)
                oNavision = New Navision
                Dim sFecha As String = oNavision.DameFechaDeFactura(sNumDocumento)
                Dim sCliente As String = oNavision.DameClienteDeFactura(sNumDocumento)
                If (sFecha = "" Or sCliente = "") Then
                    WebCeMensajesProcesadoNuevoRegistro(dtMensajes, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Comprobacion, "Factura " & sNumDocumento & " " & ResourcesPool.GetStringServidor("TextNo", Languages.Spanish) & " existente")
                    bError = True
                End If
                If Not bError Then
                    DsResultado.Tables.Add(CreadTableDatosArchivo(sNumDocumento,
                                           sCliente,
                                           sFecha,
                                           iIdExpediente,
                                           iIdTrabajo,
                                           iIdEntidadPropietario,
                                           iIdioma,
                                           sUsuario).Copy)
                End If
            End If
        Catch ex As LogSavedException 'Captura este error porque no se vuelve a guardar en log y es el generado automáticamente en el punto que ha habido un error
            WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            DsResultado.Tables.Add(dtMensajes.Copy)
            oDocumento = Nothing
            oNavision = Nothing
        End Try

        Return DsResultado
    End Function

    ''' <summary>
    ''' Devolvemos el dataTable con tres columnas para un archivo, numcomprobante
    ''' longitud del archivo (mostrable al usuario) y url para el download
    ''' sUsuario lo necesitamos porque necesitamos un directorio de trabajo para poner el archivo para descarga
    ''' Necesitamos identificar qué usuario, intenta descargar la factura
    ''' </summary> 
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WebCeGetInfoArchivoFacturaParaDescarga(ByVal sNumDocumento As String, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim DsResultado As New DataSet
        Dim dtMensajes As New DataTable
        Dim oNavision As New Navision
        Dim sCliente As String
        Dim sFecha As String
        Dim bError As Boolean
        Try
            CargarRecursosEnIdioma(iIdioma)
            dtMensajes = WebCeMensajesProcesadoGenerarTabla()
            ' Comprobar aquí si el archivo a bajar es de Navision (existe el numero y el cliente)
            If (sNumDocumento.ToLower.EndsWith(".pdf")) Then
                sNumDocumento = sNumDocumento.ToLower.Replace(".pdf", "")
            End If
            oNavision = New Navision
            sFecha = oNavision.DameFechaDeFactura(sNumDocumento)
            sCliente = oNavision.DameClienteDeFactura(sNumDocumento)
            If (sFecha = "" Or sCliente = "") Then
                WebCeMensajesProcesadoNuevoRegistro(dtMensajes, ComponentesDeServidor.Constantes.TiposProcesadoMensajes.Comprobacion, "Factura " & sNumDocumento & " " & ResourcesPool.GetStringServidor("TextNo", Languages.Spanish) & " existente")
                bError = True
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile("exc: " & " " & sNumDocumento, sFecha, sCliente)
            If Not bError Then
                DsResultado.Tables.Add(CreadTableDatosArchivo(sNumDocumento,
                                           sCliente,
                                           sFecha,
                                           0,
                                           0,
                                           iIdEntidadPropietario,
                                           iIdioma,
                                           sUsuario).Copy)
            End If
        Catch ex As LogSavedException 'Captura este error porque no se vuelve a guardar en log y es el generado automáticamente en el punto que ha habido un error
            WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            DsResultado.Tables.Add(dtMensajes.Copy)
            oNavision = Nothing
        End Try

        Return DsResultado
    End Function

End Class
