' Sends locally held data to the server in three stages: the relational DataSet as a zipped XML
' file, then every file row flagged for upload, then a remote synchronization call. Enviar runs
' the stages in order and moves on only while each stage's response text starts with "<". The XML
' returned by the first stage is parsed into the DataSet whose FicherosEnviarConHash table drives
' the file uploads. The helpers log unexpected errors and throw LogSavedException. Enviar rethrows
' BusinessException and wraps any other exception in a LogSavedException carrying the localized
' error text.
Imports System
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports System.Collections
Imports System.Configuration
Imports System.IO

Public Class EnviarInformacion

#Region "Recursos"

    ''' <summary>
    ''' Resource keys, resolved to user-facing text through ResourcesPool.GetString.
    ''' </summary>
    Private Const RESOURCE_ERROR_ENVIANDO_INFORMACION As String = "TextErrorEnviandoInformacion"
    Private Const RESOURCE_FIRMA_INCORRECTA As String = "TextFirmaIncorrecta"

#End Region

    ''' <summary>
    ''' Returns the response of the last stage that ran. If the relational upload answers with text
    ''' not starting with "&lt;", that text is returned and no files are sent. The serial number and
    ''' its signed token are used only by the final synchronization stage.
    ''' </summary>
    Public Function Enviar(ByVal sNumSerie As String, ByVal sFirmaNumSerieToken As String, ByVal dsInformacion As DataSet) As String
        Dim dsInfoRelacional As New DataSet ' DataSet con los nombres originales para que lo acepte el webservice
        Dim oArrayDocs As ArrayList
        Dim sRes As String

        Try
            'Codigos de expedientes para los que se van a enviar los ficheros
            oArrayDocs = Util_EnviarRecibir.ObtenerCodigosExpedientes(dsInformacion)

            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextEnviandoDatos"), True, False)

            'Enviamos la información relacional.
            sRes = EnviarFicheroInformacionRelacional(dsInformacion)

            If sRes.StartsWith("<") Then
                ' The server's XML answer replaces the empty DataSet created above, and it must
                ' contain the FicherosEnviarConHash table that EnviarFicheros reads.
                dsInfoRelacional = XmlUtils.GetDataSetFromXmlString(sRes)

                'Enviamos los ficheros
                sRes = EnviarFicheros(oArrayDocs, dsInfoRelacional)

                If sRes.StartsWith("<") Then

                    'Una vez obtenidos los nuevos oid en el servidor, actualizamos la información relacional
                    Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextSincronizaInfoServidor"), True, False)

                    sRes = SincronizaInformacionEnServidor(sNumSerie, sFirmaNumSerieToken, dsInformacion)

                End If
            End If
        Catch ExcBusiness As BusinessException

            Throw ExcBusiness

        Catch ex As Exception

            ' Any non-business exception, including the LogSavedException raised by the helpers,
            ' reaches the caller wrapped with the generic sending-error message.
            Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_ENVIANDO_INFORMACION), ex)

        End Try

        Return sRes

    End Function

    ''' <summary>
    ''' Invokes the server-side method named SincronizaInformacionEnServidor on the
    ''' EnviarRecibirServidor type by name, through the authenticated paged call. It passes the
    ''' current user's entity id and connected user.
    ''' </summary>
    Private Function SincronizaInformacionEnServidor(ByVal sNumSerie As String, ByVal sFirmaNumSerieToken As String, ByVal dsInformacionAEnviar As DataSet) As String
        Dim sRes As String

        Try
            'Ejecuta en el servidor el proceso de verificaciones e inserts.
            sRes = CStr(MejoraAccesoWebService.EjecutarConAutentificacionPaginado(sNumSerie, sFirmaNumSerieToken, GetType(EnviarRecibirServidor).Name, "SincronizaInformacionEnServidor", SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario, SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado))

        Catch exSaved As LogSavedException

            Throw exSaved

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex, ex.Message)
            ' The error has already been written to the log file, so a message-less
            ' LogSavedException is enough; Enviar adds the user-facing text.
            Throw New LogSavedException


        End Try

        Return sRes
    End Function

    ''' <summary>
    ''' Serializes the DataSet with its schema, zips it as DatosRelacionales.xml inside
    ''' DatosRelacionales.zip, and writes the zip through the remote file server with type "ZIP".
    ''' The server's string reply is returned as is.
    ''' </summary>
    Private Function EnviarFicheroInformacionRelacional(ByVal dsInfRelacional As DataSet) As String
        Dim sFicheroZip As String
        Dim sRes As String

        Try
            'Comprimimos la información relacional y la enviamos al servidor de ficheros
            sFicheroZip = SolteVan.ComponentesDeServidor.Utilidades.zip_Response(XmlUtils.GetXmlDataAndSchemaFromDataset(dsInfRelacional), "DatosRelacionales.xml", "DatosRelacionales.zip")
            sRes = CStr(MejoraAccesoWebService.EnviarConWSE(GetType(Generic.ServiceComponents.Server.RemoteFileServer).Name, "Write", New Object() {SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario, SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado, "ZIP", sFicheroZip}))

        Catch exSaved As LogSavedException

            Throw exSaved

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException

        Finally

            ' The temporary zip is deleted whether or not the upload succeeded. The Nothing check
            ' covers a failure in zip creation, before any path was assigned.
            If Not sFicheroZip Is Nothing Then File.Delete(sFicheroZip)

        End Try

        Return sRes
    End Function

    ''' <summary>
    ''' Uploads every row whose SUBIR flag is true and whose ruta_local, taken relative to the
    ''' document base path, names the local file. It returns "&lt;OK/&gt;" when nothing is uploaded;
    ''' otherwise it returns the response of the last file attempted.
    ''' </summary>
    Private Function EnviarFicheros(ByVal oArrayDocs As ArrayList, ByVal dsInformacion As DataSet) As String
        Dim iBytesEnviados As Long
        Dim iBytesTotales As Long
        Dim iFicheroActual As Integer
        Dim iTotalFicheros As Integer
        Dim sRutaCorta As String
        Dim bContinuar As Boolean
        Dim dTiempo As Double
        Dim iFila As Integer
        Dim iNumFicheros As Integer
        Dim oEstructura As New EstructuraDocumental
        Dim oFichero As FileInfo
        Dim oRow As DataRow
        Dim oCronometro As Generic.ServiceComponents.Stopwatch
        Dim sInfo As String
        Dim sNombreFichero As String
        Dim sRes As String = "<OK/>"
        Dim sRutaBase As String
        Dim sRutaFichero As String
        Dim aPartes() As String
        Dim sEstimacion As String

        Try
            If oArrayDocs.Count > 0 Then
                bContinuar = True
                sRutaBase = oEstructura.DameRutaBaseEstructuraDocumental()
                iNumFicheros = dsInformacion.Tables("FicherosEnviarConHash").Rows.Count

                If iNumFicheros > 0 Then Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextEnviandoFicheros"), True, False)

                ' Adds the size column to the server-returned table, so this must run only once
                ' per DataSet, because adding a duplicate column name throws.
                dsInformacion.Tables("FicherosEnviarConHash").Columns.Add(New DataColumn("Tamano_Ficheros"))

                'Calculamos el tamaño total y el número de ficheros a subir
                For iFila = 0 To iNumFicheros - 1
                    If CBool(dsInformacion.Tables("FicherosEnviarConHash").Rows(iFila)("SUBIR")) Then
                        oFichero = New FileInfo(CStr(sRutaBase & "\" & dsInformacion.Tables("FicherosEnviarConHash").Rows(iFila)("ruta_local")))
                        dsInformacion.Tables("FicherosEnviarConHash").Rows(iFila)("Tamano_Ficheros") = oFichero.Length
                        ' Sizes are summed in a Long, so a total above Integer.MaxValue (about 2
                        ' GB) does not overflow.
                        iBytesTotales = CLng(iBytesTotales + oFichero.Length)
                        iTotalFicheros += 1
                    End If
                Next

                'Enviamos los ficheros
                iFila = 0
                ' Stops after the first file whose response does not start with "<", and that
                ' response becomes the method's result.
                While iFila < dsInformacion.Tables("FicherosEnviarConHash").Rows.Count AndAlso bContinuar
                    oRow = dsInformacion.Tables("FicherosEnviarConHash").Rows(iFila)

                    If Not oRow("ruta_local") Is DBNull.Value Then
                        If CBool(oRow("SUBIR")) Then
                            sRutaFichero = CStr(sRutaBase & "\" & oRow("ruta_local"))
                            oCronometro = New Generic.ServiceComponents.Stopwatch
                            oCronometro.Start()
                            iFicheroActual += 1
                            sNombreFichero = IOUtils.GetFileNameFromPath(sRutaFichero)

                            Try
                                ' The display path keeps path segments 0, 1 and 3. For example,
                                ' "A\B\C\D\f.pdf" gives "A\B\D". With fewer than four segments the
                                ' error is swallowed and sRutaCorta keeps its earlier value.
                                aPartes = oRow("Ruta_local").ToString().Trim().Split("\"c)
                                sRutaCorta = aPartes(0) & "\" & aPartes(1) & "\" & aPartes(3)
                            Catch ex As Exception
                            End Try

                            ' Long display paths are cut to 59 characters plus "..", so the file
                            ' label never exceeds 61 characters.
                            If (sRutaCorta & "\" & sNombreFichero).Length > 60 Then
                                ' Sizes are shown in whole kilobytes rounded up. For example,
                                ' 1,536 bytes is shown as 2 Kb.
                                sInfo = "   Enviados " & Format(Math.Ceiling(iBytesEnviados / 1024), "#,0") & " de " & Format(Math.Ceiling(iBytesTotales / 1024), "#,0") & " Kb.  (" & iFicheroActual & " de " & iTotalFicheros & ")"
                                Util_EnviarRecibir.ActualizaInfoProgreso(sInfo, True, False)
                                Util_EnviarRecibir.ActualizaInfoProgresoArchivo((sRutaCorta & "\" & sNombreFichero).Substring(0, 59) & "..")
                            Else
                                sInfo = "   Enviados " & Format(Math.Ceiling(iBytesEnviados / 1024), "#,0") & " de " & Format(Math.Ceiling(iBytesTotales / 1024), "#,0") & " Kb.  (" & iFicheroActual & " de " & iTotalFicheros & ")"
                                Util_EnviarRecibir.ActualizaInfoProgreso(sInfo, True, False)
                                Util_EnviarRecibir.ActualizaInfoProgresoArchivo(sRutaCorta & "\" & sNombreFichero)
                            End If

                            ' Lets the UI repaint the new progress text before the blocking upload
                            ' starts.
                            Application.DoEvents()

                            ' The file is counted as sent before its upload. The remaining-bytes
                            ' figure passed to the time estimate therefore already excludes the
                            ' current file.
                            iBytesEnviados = CLng(iBytesEnviados + oRow("Tamano_Ficheros"))
                            Util_EnviarRecibir.ActualizaBarraProgreso(1)

                            ' Reset so that a failure of both MTOM attempts, whose exceptions are
                            ' swallowed, can be detected below as Nothing.
                            sRes = Nothing
                            Try
                                sRes = MejoraAccesoWebService.EnviarConMtom(CInt(SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario), sRutaFichero, CStr(oRow("ruta_local")), CInt(ConfigurationSettings.AppSettings.Get("NumerodeIntentos")), SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado)
                            Catch ex As Exception
                                'Reintentamos el envío
                                Try
                                    sRes = MejoraAccesoWebService.EnviarConMtom(CInt(SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario), sRutaFichero, CStr(oRow("ruta_local")), CInt(ConfigurationSettings.AppSettings.Get("NumerodeIntentos")), SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado)
                                Catch ex2 As Exception
                                End Try
                            End Try

                            ' Fallback path: when neither MTOM attempt produced a response, the
                            ' file is written through the remote file server with type "PDF",
                            ' retrying up to the configured NumerodeIntentos. The progress bar is
                            ' advanced by 20 first.
                            If sRes Is Nothing Then
                                Util_EnviarRecibir.ActualizaBarraProgreso(20)
                                sRes = CStr(MejoraAccesoWebService.EnviarConWSEVariosIntentos(GetType(Generic.ServiceComponents.Server.RemoteFileServer).Name, "Write", New Object() {SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario, SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado, "PDF", sRutaFichero, oRow("ruta_local")}, CInt(ConfigurationSettings.AppSettings.Get("NumerodeIntentos"))))
                            End If

                            dTiempo = oCronometro.Stop()

                            sEstimacion = ""
                            ' A time estimate is computed only for files larger than 100,000 bytes
                            ' and only while the row index is below the last row. It uses this
                            ' file's elapsed time and size against the bytes still to send.
                            If iFila < iNumFicheros - 1 AndAlso Not oRow("Tamano_Ficheros") Is DBNull.Value AndAlso oRow("Tamano_Ficheros") > 100000 Then
                                sEstimacion = Util_EnviarRecibir.sEstimacionTemporal(dTiempo, CInt(oRow("Tamano_Ficheros")), iBytesTotales - iBytesEnviados, 0)
                            End If

                            If sEstimacion <> "" Then
                                sInfo = sInfo & vbCrLf & ResourcesPool.GetString("TextTiempoEstimadoRestanteSubida") & " " & sEstimacion
                                Util_EnviarRecibir.ActualizaInfoProgreso(sInfo, True, False)
                            End If

                            If Not sRes.StartsWith("<") Then bContinuar = False
                        End If
                    End If

                    iFila += 1
                End While
            End If

            ' Called once after the loop, including when there were no documents to send.
            Util_EnviarRecibir.ActualizaBarraProgreso(-1)
            Return sRes

        Catch ExcBusiness As BusinessException

            Throw ExcBusiness

        Catch exSaved As LogSavedException

            Throw exSaved

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex, ex.Message)
            ' The original exception is logged here, so callers only receive a LogSavedException.
            Throw New LogSavedException

        End Try

    End Function


End Class
