' Keeps a local disk cache of delivery PDFs built by the document-structure server component.
' RunThread stores the user entity in a shared field and starts a background worker. On each pass
' the worker asks the server which folders need caching, has it build each missing structure,
' downloads the PDF, waits a configured interval, then removes old cache folders. EndThread sets
' the shared stop flag that the worker tests between passes. GenerarCompendio does the same build
' and copy for a single delivery on demand, reading bytes directly instead of using the secure
' file client. Both use the layout DirectoryCache\expediente\documento\entrega\entrega.pdf locally
' and the same layout under the server cache base.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.ServiceComponents
Imports System.IO

Public Class CacheEngine
    ''' <summary>
    ''' Entity id used by the folder query and by every download; it is read again on each pass, so
    ''' a later RunThread call changes the id seen by a worker already running.
    ''' </summary>
    Private Shared iEntidadUsuario As Integer
    ''' <summary>
    ''' Stop flag tested only at the top of each worker pass; RunThread clears it and EndThread sets
    ''' it.
    ''' </summary>
    Private Shared bEndTestingThread As Boolean = False
    ''' <summary>
    ''' Each call starts a new thread at lowest priority; IsBackground means it does not keep the
    ''' process alive. Startup errors are logged and reported as LogSavedException.
    ''' </summary>
    Public Shared Function RunThread(ByVal iIdEntidad As Integer)
        Try
            iEntidadUsuario = iIdEntidad
            bEndTestingThread = False
            Dim oThread As New Threading.Thread(AddressOf TestingThread)
            oThread.IsBackground = True
            oThread.Priority = Threading.ThreadPriority.Lowest
            oThread.Start()
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Public Shared Sub EndThread()
        Try
            ' Setting the flag does not interrupt a pass or its sleep; the worker leaves only when
            ' it next tests the loop condition. PulseAll wakes any thread waiting on the
            ' CacheEngine type lock.
            bEndTestingThread = True
            SyncLock GetType([CacheEngine])
                System.Threading.Monitor.PulseAll(GetType([CacheEngine]))
            End SyncLock
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Shared Sub TestingThread()
        Dim oD As Data.DataSet = Nothing
        Dim oStopWatchQuery As New Generic.ServiceComponents.Stopwatch

        Dim oStopWatchTotal As New Generic.ServiceComponents.Stopwatch
        Dim oStopWatchGet As New Generic.ServiceComponents.Stopwatch
        Dim lTotalKBytes As Long
        Dim iFicherosBajados As Integer

        Do While Not bEndTestingThread
            Dim oDs As New Data.DataSet
            Dim ruta, sSourceFile, sCodDoc, sCodExp As String
            Dim oRow As Data.DataRow
            Dim cf As SolteVan.EvlaRex.Seguridad.ClienteFicherosSeguro
            Try
                SaveEventInLogFile("Inicio de Cacheado de estructuras doctales realizado a las: " & Now.ToString)
                LogClient.SaveEventInRemoteLogFile("Inicio de Cacheado de estructuras doctales realizado a las: " & Now.ToString)
                Dim oEstructuraDocumental As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental()
                Dim sRutaBaseEstructuraDocumental As String = oEstructuraDocumental.DameRutaBaseEstructuraDocumental
                Dim sRutaBaseCacheado As String = oEstructuraDocumental.DameRutaBaseCacheadoEstructuras
                ' Age in days passed with the entity id to the server query that selects the
                ' folders to cache.
                Dim iDiasAntiguedad As Integer = System.Configuration.ConfigurationSettings.AppSettings.Get("AntiguedadDiasCacheado")

                oStopWatchTotal.Start()
                oStopWatchQuery.Start()
                oDs = oEstructuraDocumental.DameCarpetasACachear(iEntidadUsuario, iDiasAntiguedad)
                oStopWatchQuery.Stop("Query de Carpetas a Cachear")
                If oDs.Tables("EstructurasACachear").Rows.Count > 0 Then
                    For Each oRow In oDs.Tables("EstructurasACachear").Rows
                        sCodDoc = CStr(oRow("Id_Documento"))
                        sCodExp = CStr(oRow("Expediente_Codigo"))
                        sSourceFile = CStr(oRow("Ruta"))
                        ' Local folder for one delivery, e.g. expediente E1, documento 42, entrega
                        ' ent3 gives DirectoryCache\E1\42\ent3, and the file checked inside it is
                        ' ent3.pdf.
                        ruta = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectoryCache") & "\" & sCodExp & "\" & sCodDoc & "\" & sSourceFile
                        ' Deliveries already present locally are skipped entirely, with no server
                        ' build or download.
                        If Not File.Exists(ruta & "\" & sSourceFile & ".pdf") Then
                            SaveEventInLogFile("Cacheando: " & ruta & "\" & sSourceFile & ".pdf")
                            Try
                                ' A failed server build is only logged; the download below is
                                ' still attempted for this row.
                                oEstructuraDocumental.CreaEstructuraCacheada(sCodExp, CInt(sCodDoc), sSourceFile)
                            Catch ex As Exception
                                SaveErrorInLogFile(ex, "La entrega " & ruta & " no se ha podido cachear")
                            Finally
                            End Try
                            Try

                                If Not System.IO.Directory.Exists(ruta) Then
                                    System.IO.Directory.CreateDirectory(ruta)
                                End If

                                ' Checked again because the build step ran in between; only a file
                                ' still missing is downloaded.
                                If Not System.IO.File.Exists(ruta & "\" & sSourceFile & ".pdf") Then
                                    cf = New SolteVan.EvlaRex.Seguridad.ClienteFicherosSeguro
                                    cf.RutaCertificadoTORTAFEN = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaCertificadoTORTAFEN")
                                    oStopWatchGet.Start()
                                    ' The source path mirrors the local layout under the server
                                    ' cache base returned by DameRutaBaseCacheadoEstructuras.
                                    cf.UnSecureReceiveFile(iEntidadUsuario, ruta & "\" & sSourceFile & ".pdf", sRutaBaseCacheado & "\" & sCodExp & "\" & sCodDoc & "\" & sSourceFile & "\" & sSourceFile & ".pdf")
                                    If System.IO.File.Exists(ruta & "\" & sSourceFile & ".pdf") Then
                                        Dim fi As System.IO.FileInfo
                                        fi = New FileInfo(ruta & "\" & sSourceFile & ".pdf")
                                        ' Adding the Double quotient to the Long rounds per file,
                                        ' e.g. a 1536-byte file adds 2 (1.5 rounded to even), so
                                        ' the logged total is approximate.
                                        lTotalKBytes += (fi.Length / 1024)
                                        oStopWatchGet.Stop("Archivo: " & ruta & "\" & sSourceFile & ".pdf" & " - (" & CStr(fi.Length / 1024) & " KBytes) cacheado en un tiempo de:")
                                        fi = Nothing
                                        iFicherosBajados += 1
                                    Else
                                        oStopWatchGet.Stop("Archivo no bajado:" & sSourceFile & ".pdf")
                                    End If
                                End If

                            Catch ex As Exception
                                ' An error here affects only this row; the loop goes on with the
                                ' next delivery.
                                SaveErrorInLogFile(ex, "El archivo " & ruta & ".pdf no se ha podido copiar de servidor")
                                cf = Nothing
                            Finally
                            End Try
                        End If
                    Next

                End If
                oStopWatchTotal.Stop("Proceso Total de Cacheado (Query, Calculos rutas, Bajada Archivos)")
                SaveEventInLogFile("Archivos bajados:" & CStr(iFicherosBajados) & " (" & CStr(lTotalKBytes) & " ) KBytes Totales")
                Dim iDiasDespuesOperacionCacheado As Integer = System.Configuration.ConfigurationSettings.AppSettings.Item("IntervaloCacheado")
                SaveEventInLogFile("Fin Cacheado de estructuras doctales realizado a las: " & Now.ToString)
                LogClient.SaveEventInRemoteLogFile("Cacheado de estructuras doctales realizado a las: " & Now.ToString)
                ' Counters are reset after logging so each pass reports only its own totals.
                iFicherosBajados = 0
                lTotalKBytes = 0
                ' IntervaloCacheado is multiplied by 60,000 ms, so a value of 30 sleeps 1,800,000
                ' ms (30 minutes) before the old-folder cleanup and the next pass.
                Threading.Thread.Sleep(1000 * iDiasDespuesOperacionCacheado * 60)
                'BORRAMOS
                Dim dirInfo As New System.IO.DirectoryInfo(Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectoryCache"))
                Dim dirChildInfo As System.IO.DirectoryInfo
                ' Only first-level folders (one per expediente) are checked, by creation time:
                ' with IntervaloDiasBorrado 7, a folder created 10 days ago is deleted with
                ' everything in it, even files added recently.
                For Each dirChildInfo In dirInfo.GetDirectories
                    Dim iDiasDespuesOperacionBorrado As Integer = System.Configuration.ConfigurationSettings.AppSettings.Get("IntervaloDiasBorrado")
                    If dirChildInfo.CreationTime.AddDays(System.Configuration.ConfigurationSettings.AppSettings.Get("IntervaloDiasBorrado")) < Now Then
                        dirChildInfo.Delete(True)
                    End If
                Next
            Catch ex As LogSavedException
                ' A failed pass waits a minute as well, so a lasting error does not restart the loop at once.
                Threading.Thread.Sleep(60000)
            Catch ex As Exception
                ' Other errors are logged, then the same one-minute pause applies before the loop
                ' retries.
                SaveErrorInLogFile(ex)
                Threading.Thread.Sleep(60000)
            Finally
                If oD IsNot Nothing Then
                    oD.Dispose()
                    oD = Nothing
                End If
            End Try
        Loop

    End Sub
    ''' <summary>
    ''' Builds and optionally copies one delivery on the calling thread; the DoEvents calls pump the
    ''' Windows Forms message queue between slow steps. Errors other than LogSavedException are
    ''' logged and not rethrown to the caller.
    ''' </summary>
    Public Shared Sub GenerarCompendio(ByVal sDocumento As String, ByVal sCodigoExpediente As String, ByVal sEntrega As String, ByVal bComprobarRevisado As Boolean, ByVal bSobreEscribir As Boolean, ByVal bDescargar As Boolean)
        Dim ruta As String
        Dim oDocumento As Documento
        Try
            Dim oEstructuraDocumental As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental()
            Dim sRutaBaseCacheado As String = oEstructuraDocumental.DameRutaBaseCacheadoEstructuras
            ruta = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectoryCache") & "\" & sCodigoExpediente & "\" & sDocumento & "\" & sEntrega
            ' Or evaluates both sides; with bSobreEscribir True the build and copy run even when
            ' the local PDF already exists.
            If Not File.Exists(ruta & "\" & sEntrega & ".pdf") Or bSobreEscribir Then

                SaveEventInLogFile("Cacheando: " & ruta & "\" & sEntrega & ".pdf")
                Application.DoEvents()
                Try
                    ' bComprobarRevisado and bSobreEscribir are forwarded to the server build; a
                    ' failure is logged and the copy step still runs.
                    oEstructuraDocumental.CreaEstructuraCacheada(sCodigoExpediente, CInt(sDocumento), sEntrega, bComprobarRevisado, bSobreEscribir)
                    Application.DoEvents()

                Catch ex As Exception
                    SaveErrorInLogFile(ex, "La entrega " & ruta & " no se ha podido cachear")
                Finally
                End Try
                Try

                    ' The local folder is created even when bDescargar is False, so a call without
                    ' download can leave an empty folder.
                    If Not System.IO.Directory.Exists(ruta) Then
                        System.IO.Directory.CreateDirectory(ruta)
                    End If
                    If Not System.IO.File.Exists(ruta & "\" & sEntrega & ".pdf") Or bSobreEscribir Then
                        If bDescargar Then
                            Application.DoEvents()
                            oDocumento = New Documento
                            ' Reads the built PDF from the server cache path; when no bytes come
                            ' back, nothing is written and no error is raised.
                            Dim data As Byte() = oDocumento.GetBytesFromPdf(sRutaBaseCacheado & "\" & sCodigoExpediente & "\" & sDocumento & "\" & sEntrega & "\" & sEntrega & ".pdf")
                            Application.DoEvents()
                            If data IsNot Nothing Then
                                If Not System.IO.Directory.Exists(ruta) Then
                                    System.IO.Directory.CreateDirectory(ruta)
                                End If
                                Application.DoEvents()
                                IOUtils.CreateFile(data, ruta & "\" & sEntrega & ".pdf")
                            End If
                        End If
                        Application.DoEvents()
                    End If

                Catch ex As Exception
                    SaveErrorInLogFile(ex, "El archivo " & ruta & ".pdf no se ha podido copiar de servidor")
                    Dim cf As Seguridad.ClienteFicherosSeguro = Nothing
                Finally
                End Try

            End If
            ' Logged remotely whether or not a build was needed.
            LogClient.SaveEventInRemoteLogFile("Cacheado de estructura a las: " & Now.ToString)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
        Finally
            oDocumento = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Checks revision, never overwrites and never downloads, so only the server-side structure is
    ''' built, and only when the local PDF is missing.
    ''' </summary>
    Public Shared Sub GenerarCompendio(ByVal sDocumento As String, ByVal sCodigoExpediente As String, ByVal sEntrega As String)
        Try
            GenerarCompendio(sDocumento, sCodigoExpediente, sEntrega, True, False, False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
        Finally

        End Try
    End Sub
End Class
