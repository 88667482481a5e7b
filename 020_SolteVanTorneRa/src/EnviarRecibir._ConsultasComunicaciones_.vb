' Helper steps for sending and receiving data: checking the connection and for a new application
' version, downloading the update and restarting, remapping expediente ids after the server
' assigns new ones, rewriting stored file paths, estimating the remaining upload time, downloading
' and renewing the user's certificate, and updating a splash form with progress. Most methods
' share one error pattern: a LogSavedException is rethrown unchanged, while any other exception is
' first written with SaveErrorInLogFile and then wrapped in a new LogSavedException, so each error
' is logged once on its way up. Database work goes through the "DBCentral" entry of Database,
' using commands built by Consultas. The update steps share m_oAppUpdater, which
' CompruebaNuevaVersion creates and configures and BajaNuevaVersionYReinicia then uses.
#Region " Imports "

Imports System.Net
Imports System.Web.Services.Protocols
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.UtilityForms
Imports Generic.ServiceComponents
Imports Generic.AppUpdater
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Sincronizacion

#End Region

Partial Public Class EnviarRecibir
    Implements IDisposable

    ''' <summary>
    ''' Removes old log files, then starts downloading the update found earlier; if the download
    ''' starts, the user is told and the application restarts. It relies on m_oAppUpdater having
    ''' been set up by CompruebaNuevaVersion.
    ''' </summary>
    Private Sub BajaNuevaVersionYReinicia()

        Try

            ' .NET nos obliga primero a aumentar la versión ensamblado antes de generar 
            ' un ejecutable, lo que implica que la información de generación (Schema.xml) esté desfasada
            ' respecto de la versión nueva instalada. Para que no surjan los problemas asociados al borrado
            ' del schema y al específico de ordenación por depedencias (relacionado con el Wizard, implementamos
            ' está solución de borrar el fichero Log_YYYY_DD_MM.xml, que es el principal causante del error,
            ' principalmente porque contiene el id de expediente.
            LogServer.DeleteOldFilesLog(Now.AddDays(-7))

            Application.DoEvents()

            ' The message is shown and DoEvents pumped before RestartApp, so the user sees the
            ' notice before the process is replaced.
            If m_oAppUpdater.Downloader.startDownload = True Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextVersionNuevaTorneRa"))
                Application.DoEvents()
                m_oAppUpdater.RestartApp()
            End If


        Catch ex As WebException
            ' Connection failures keep the WebException status in the wrapped exception, while
            ' other errors get the generic update error text in the last Catch.
            SaveErrorInLogFile(ex, "Fallo en conexión que devuelve el estado: " & ex.Status.ToString)

            Throw New LogSavedException(ex.Status)

        Catch ex As LogSavedException
            ' Rethrowing here keeps an error already logged lower down from reaching the general
            ' Catch and being logged again.
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException(ResourcesPool.GetString("TextErrorActualizarVersion"))
        End Try
    End Sub
    ''' <summary>
    ''' Each entry is an "idExpediente,idDocumento" string, as built by
    ''' DameArrayListDocumentosEnviar. The expediente part is looked up in the Id_Antiguo column and
    ''' replaced by Id_Nuevo from the first matching row; entries with no match are copied
    ''' unchanged, so count and order are kept. For example, "12,40" with a row Id_Antiguo=12,
    ''' Id_Nuevo=305 becomes "305,40", while "7,41" with no row stays "7,41". An entry without a
    ''' comma or with non-numeric parts throws and is logged and wrapped.
    ''' </summary>
    Private Function ActualizaIdsEnArray(ByVal oArray As ArrayList, ByVal dTableExpedientes As DataTable) As ArrayList
        Try
            Dim aIdsFinal As New ArrayList
            Dim alIdsExpediente As Integer, aIdDocumento As Integer
            Dim oDvExpedientes As New DataView(dTableExpedientes)

            'Recorremos el array y comparamos los ids de arrays, si son iguales, sustituimos el id del array (Id_antiguo) por el nuevo (id del datatable), pasándolo al nuevo arraylist
            For alIdsExpedienteDocumento As Integer = 0 To oArray.Count - 1
                alIdsExpediente = CInt((CStr(oArray(alIdsExpedienteDocumento)).Split(",")(0)))
                aIdDocumento = CInt((CStr(oArray(alIdsExpedienteDocumento)).Split(",")(1)))
                ' The same DataView is reused and its filter replaced on every pass; the id is an
                ' Integer, so no quoting is needed in the filter text.
                oDvExpedientes.RowFilter = "Id_Antiguo =" & alIdsExpediente
                If oDvExpedientes.Count > 0 Then
                    Dim iIdExpediente As Integer = CInt(oDvExpedientes(0).Row("Id_Nuevo"))
                    Dim aDatos As String = CStr(iIdExpediente) & "," & aIdDocumento
                    aIdsFinal.Add(aDatos)
                Else
                    aIdsFinal.Add(oArray(alIdsExpedienteDocumento))
                End If
            Next

            Return aIdsFinal

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' True when the Documentos table holds at least one row; a DataSet without that table makes
    ''' Tables("Documentos") return Nothing, and the resulting exception is logged and wrapped.
    ''' </summary>
    Public Function ExistenDatosAEnviar(ByVal dSetDatosEnviar As DataSet) As Boolean
        Try
            Return (dSetDatosEnviar.Tables("Documentos").Rows.Count > 0)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        End Try
    End Function
    ''' <summary>
    ''' Loads the archivo ids stored under the old expediente code and rewrites each file's path so
    ''' it starts with the new code; with no rows nothing is changed.
    ''' </summary>
    Private Sub ActualizaRutaDeArchivo(ByVal sCodExpedienteAntiguo As String, ByVal sCodExpedienteNuevo As String)
        'Cuando publicamos un dictamen tipo 4, tenemos que eliminar / modificar la ruta de los
        'ficheros dictaminados, para actualizar la carpeta de expediente Borrador.
        Try

            Dim oDSet As DataSet = dSetIdArchivos(sCodExpedienteAntiguo)
            If oDSet.Tables("Ids_Archivo").Rows.Count > 0 Then
                For i As Integer = 0 To oDSet.Tables("Ids_Archivo").Rows.Count - 1
                    ActualizaRuta(CInt(oDSet.Tables("Ids_Archivo").Rows(i).Item(0)), sCodExpedienteAntiguo, sCodExpedienteNuevo)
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
    ''' Runs a scalar query in DBCentral for the expediente with this id and returns its code
    ''' converted to a string.
    ''' </summary>
    Private Function sCodigoExpedienteFromIdExpediente(ByVal iIdExpediente As Integer)
        Try
            Dim iCmd As IDbCommand
            Dim sCodigoExpediente As String

            iCmd = Consultas.dbCmdSelectCodigoExpediente(iIdExpediente)

            sCodigoExpediente = CStr(Database.Item("DBCentral").GetScalarFromQuery(iCmd))

            Return sCodigoExpediente

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Fills a table named "Ids_Archivo"; ActualizaRutaDeArchivo reads column 0 of that table as
    ''' the archivo id.
    ''' </summary>
    Private Function dSetIdArchivos(ByVal sCodExpedienteAntiguo) As DataSet
        Try

            Dim iCmd As IDbCommand
            Dim ids_archivo As New DataSet

            iCmd = Consultas.dbCmdSelectIdArchivos(sCodExpedienteAntiguo)

            Database.Item("DBCentral").GetDataSetFromQuery(iCmd, ids_archivo, "Ids_Archivo")

            Return ids_archivo

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Reads the stored path of one archivo and saves it back with everything before the first
    ''' backslash replaced by the new expediente code.
    ''' </summary>
    Private Sub ActualizaRuta(ByVal iIdArchivo As Integer, ByVal sCodExpedienteAntiguo As String, ByVal sCodExpedienteNuevo As String)
        Try

            Dim iCmd As IDbCommand
            Dim sRutaAntigua As String
            Dim sRutaNueva As String

            iCmd = Consultas.dbCmdSelectRutaFromIdArchivo(iIdArchivo)

            sRutaAntigua = CStr(Database.Item("DBCentral").GetScalarFromQuery(iCmd))
            ' Keeps the path from the first backslash onward, whatever the first segment held. For
            ' example, "EXP1\docs\a.pdf" with new code "EXP2" becomes "EXP2\docs\a.pdf". A path
            ' without a backslash gives IndexOf -1, Substring throws, and the error is logged and
            ' wrapped.
            sRutaNueva = sCodExpedienteNuevo & sRutaAntigua.Substring(sRutaAntigua.IndexOf("\"), sRutaAntigua.Length - sRutaAntigua.IndexOf("\"))

            iCmd = Consultas.dbCmdUpdateRutaArchivo(iIdArchivo, sRutaNueva)

            Database.Item("DBCentral").ExecuteQuery(iCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Scales the last file's upload time by the ratio of pending bytes to that file's bytes,
    ''' rounds up and adds the offset. For example, 200000 bytes in 4 s with 3000000 pending and an
    ''' offset of 60 gives 3000000*4/200000 = 60, plus 60 = 120 s, shown as "2:00 min.".
    ''' </summary>
    Private Function sEstimacionTemporal(ByVal dSecondsUploadLastFile As Double, ByVal iBytesLastFile As Integer, ByVal iBytesPendingFiles As Long, ByVal iSecondsOffset As Integer) As String
        ' Adaptación ("Throughput" a la media es mucho > 100%, por ej 179% en prueba realizada con dicha web) 
        ' Cálculo Estimación en segundos --> iSeconds = (dSecondsLastFile * iBytesPendingFiles) / iBytesLastFile + 60sec (lookup sObject) 
        Try
            Dim sEstimacion As String
            Dim iMinutos As Integer
            Dim iSegundos As Integer
            Dim iSeconds As Integer

            ' Guards the division: with a zero-byte last file iSeconds stays 0 and the offset is
            ' not added either, so the result is "0 sec.".
            If iBytesLastFile > 0 Then
                iSeconds = Math.Ceiling((iBytesPendingFiles * dSecondsUploadLastFile) / iBytesLastFile) + iSecondsOffset
            End If

            ' The test is strictly greater, so exactly 60 seconds is shown as "60 sec." rather
            ' than "1:00 min.".
            If iSeconds > 60 Then
                iMinutos = iSeconds \ 60
                iSegundos = iSeconds Mod 60

                iSeconds = iSegundos


                sEstimacion = iMinutos.ToString & ":" & iSeconds.ToString("00") & " min."
            Else
                sEstimacion = iSeconds.ToString & " sec."
            End If

            Return sEstimacion

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Shows a splash form, pings the web service and, only when the user has entered a token,
    ''' calls DescargaPfxColegiado to fill the three ByRef outputs and fetch the file. It returns
    ''' False when there is no connection, no token or no certificate on the server. The Finally
    ''' block closes and disposes the splash on every path, including when an exception escapes.
    ''' </summary>
    Public Function DescargarpfxColegiado(ByRef sRutaServerPfx As String, ByRef sContenedor As String, ByRef sPassWordCer As String) As Boolean
        Dim oFormSplash As FormSplash = Nothing, bCertificate As Boolean
        Try
            Dim oLogo As Bitmap
            oLogo = ResourcesPool.GetBitmap(CLAVE_IMAGEN_RECIBIR)
            oFormSplash = New FormSplash(oLogo)
            oFormSplash.Icon = ResourcesPool.GetIcon("ImgIconoTorneRa")
            Me.PresentacionLabelFormSplashSincro(oFormSplash)
            oFormSplash.Show()

            oFormSplash.StatusText = ResourcesPool.GetString("TextComprobandoConexion")

            ' When the ping fails the form is simply closed and False is returned, with no message
            ' shown here.
            If AccesoWebService.pingHTTP Then
                If EvlaRex.EstadoDeUsuario.TokenIntroducido Then
                    oFormSplash.StatusText = ResourcesPool.GetString("TextComprobandoDisponibilidadCertificado")
                    oFormSplash.Refresh()
                    bCertificate = DescargaPfxColegiado(sRutaServerPfx, sContenedor, sPassWordCer)
                Else
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorTokenNecesario"))
                End If


                oFormSplash.Refresh()
                oFormSplash.Close()
                oFormSplash.Dispose()
            Else
                oFormSplash.Close()
                oFormSplash.Dispose()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not oFormSplash Is Nothing Then
                oFormSplash.Close()
                oFormSplash.Dispose()
            End If
        End Try
        Return bCertificate
    End Function

    ''' <summary>
    ''' Asks the server for the pfx import data of the user's entity. A reply not starting with
    ''' "&lt;" is taken as error text and shown. Otherwise it is split on "=": piece 0 without its
    ''' first character is parsed as Boolean, and when True, piece 1 is the server path, piece 2 the
    ''' container and piece 3 up to its first "/" the password. For example, "&lt;True=A=B=C/&gt;"
    ''' gives True, "A", "B" and "C". The file is then copied into the local pfx folder under the
    ''' same file name. BusinessException passes through without being logged.
    ''' </summary>
    Private Function DescargaPfxColegiado(ByRef sRutaServerPfx As String, ByRef sContenedor As String, ByRef sPassWordCer As String) As Boolean
        Dim sServerResult As String, bCertificate As Boolean
        Dim sSeparators As String() = New [String](0) {"="}
        Dim sValoresSeparados As String()
        Try
            Dim oWebServiceFileClient As New WebServiceFileClient

            ' The folder comes from the "RutaCertificados" setting plus "\pfx\" and is created if
            ' missing, so the download always has a destination.
            Dim sPathCertificados As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaCertificados") & "\pfx\"
            Dim sPathDestinoPfx As String

            If Not IO.Directory.Exists(sPathCertificados) Then
                IO.Directory.CreateDirectory(sPathCertificados)
            End If
            Application.DoEvents()
            sServerResult = AccesoWebService.Ejecutar(GetType(EnviarRecibirServidor).Name, "DameInfoImportacionPfx", EvlaRex.EstadoDeUsuario.IdEntidadUsuario)
            Application.DoEvents()
            If Not sServerResult.StartsWith("<") Then
                WinMsgForm.ShowError(sServerResult) 'Error que no sea un xml inválido
            Else
                sValoresSeparados = sServerResult.Split(sSeparators, StringSplitOptions.RemoveEmptyEntries)
                bCertificate = CBool(sValoresSeparados(0).Substring(1))

                If bCertificate Then
                    sRutaServerPfx = sValoresSeparados(1)
                    sContenedor = sValoresSeparados(2)
                    ' A reply with fewer than four pieces, or a fourth piece without "/", throws
                    ' here and is logged and wrapped.
                    sPassWordCer = sValoresSeparados(3).Substring(0, sValoresSeparados(3).IndexOf("/"))
                    sPathDestinoPfx = sPathCertificados & IOUtils.GetFileNameFromPath(sRutaServerPfx)

                    oWebServiceFileClient.UnSecureReceiveFile(sPathDestinoPfx, sRutaServerPfx)

                End If

            End If

            Return bCertificate
        Catch ex As BusinessException
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Sends a renewal request with the entity id and a text built as "Entidad " plus the id, then
    ''' "User=" and the connected user. A reply not starting with "&lt;" is shown as an error and
    ''' local data is left as it is; otherwise the signatures of files not yet uploaded are cleared.
    ''' </summary>
    Public Sub RenovarCertificado()
        Try
            Dim sServerResult As String

            Application.DoEvents()
            sServerResult = AccesoWebService.Ejecutar(GetType(EnviarRecibirServidor).Name, "RenovarCertificado", EvlaRex.EstadoDeUsuario.IdEntidadUsuario, "Entidad " & EvlaRex.EstadoDeUsuario.IdEntidadUsuario.ToString & "User=" & EvlaRex.EstadoDeUsuario.UsuarioConectado)
            Application.DoEvents()

            If Not sServerResult.StartsWith("<") Then
                WinMsgForm.ShowError(sServerResult) 'Error que no sea un xml inválido
            Else
                'renovación aceptada y guardada en la BBDD Central, se actualiza la información local

                BorrarFirmasFicherosSinSubirDespuesRevocacionCertificado()

            End If

        Catch ex As BusinessException
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' For each signed element the query returns for unsent files in open submissions, first clears
    ''' that element's reference in the file row, then deletes its signature instances through
    ''' FirmaDigital. Rows are read from the first table by the column id_elemento_firmado.
    ''' </summary>
    Private Sub BorrarFirmasFicherosSinSubirDespuesRevocacionCertificado()
        Dim oFirmaDigital As FirmaDigital = Nothing
        Try
            Dim iCmd As IDbCommand
            Dim dSetRecuperados As New DataSet
            Dim i As Integer

            iCmd = Consultas.dbCmdSelectFirmasDeArchivosSinEnviarEnDocumentosEnvioAbierto()
            Database.Item("DBCentral").GetDataSetFromQuery(iCmd, dSetRecuperados, "ElementosFirmados")

            oFirmaDigital = New FirmaDigital()
            For i = 0 To dSetRecuperados.Tables(0).Rows.Count - 1
                iCmd = Consultas.dbCmdUpdateNullElementoFirmadoEnArchivo(CInt(dSetRecuperados.Tables(0).Rows(i).Item("id_elemento_firmado")))
                Database.Item("DBCentral").ExecuteQuery(iCmd)
                oFirmaDigital.BorrarElementoFirmadoInstanciasFirmasArchivo(CInt(dSetRecuperados.Tables(0).Rows(i).Item("id_elemento_firmado")))
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oFirmaDigital = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Sets the status label position, size and background colour of the splash form; it is called
    ''' before the form is shown.
    ''' </summary>
    Public Sub PresentacionLabelFormSplashSincro(ByRef frmSplash As FormSplash)
        Try
            With frmSplash
                ' Presentación Label
                .LabelLocation = New Point(1, 118)
                .LabelBackColor = Color.FromArgb(232, 232, 231)
                .labelCurrentStatus.Width = 358
                .labelCurrentStatus.Height = 32
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
    ''' <summary>
    ''' Shows the form, picks the send or receive background image, copies the status into both the
    ''' label and the caption, then refreshes and pumps messages so the display updates during long
    ''' synchronous work. Every exception is swallowed here, so a failure to draw progress does not
    ''' interrupt the synchronization.
    ''' </summary>
    Public Sub ActualizaInfoProgreso(ByRef frmSplash As FormSplash, ByVal sEstado As String, ByVal bEnviandoInfo As Boolean)

        Try
            frmSplash.Show()
            If (bEnviandoInfo) Then
                frmSplash.BackgroundImage = ResourcesPool.GetBitmap(CLAVE_IMAGEN_ENVIAR)
            Else
                frmSplash.BackgroundImage = ResourcesPool.GetBitmap(CLAVE_IMAGEN_RECIBIR)
            End If
            frmSplash.StatusText = sEstado
            frmSplash.Text = frmSplash.StatusText
            frmSplash.Refresh()
            Application.DoEvents()

        Catch ex As Exception
            ' No aplico tratamiento de excepciones. El control del CircuitBreaker 
            ' (que es el que determina si se sigue ejecutando la sincronizacion automatica
            ' no puede estar en esta función. Se gestiona en el hilo del Timer (Sincroniza)
        End Try
    End Sub
    ''' <summary>
    ''' Creates a new AppUpdater on each call and keeps it in m_oAppUpdater for
    ''' BajaNuevaVersionYReinicia. It is set up for a single manual check: no automatic polling, no
    ''' download on detection, no built-in UI and one attempt each for download and update. The
    ''' update URL is read from the app setting whose key is held in m_URL_UPDATER. Returns True
    ''' only when CheckForUpdate reports an update.
    ''' </summary>
    Private Function CompruebaNuevaVersion() As Boolean
        Dim bNuevaVersion As Boolean
        Try
            ' Check for and download application updates
            m_oAppUpdater = New AppUpdater
            m_oAppUpdater.AppStartConfigPath = "..\TorneRa.config"
            m_oAppUpdater.AutoFileLoad = False
            m_oAppUpdater.ChangeDetectionMode = ChangeDetectionModes.ServerManifestCheck
            m_oAppUpdater.Downloader.DownloadRetryAttempts = 1
            m_oAppUpdater.Downloader.SecondsBetweenDownloadRetry = 0
            m_oAppUpdater.Downloader.UpdateRetryAttempts = 1
            m_oAppUpdater.Poller.AutoStart = False
            m_oAppUpdater.Poller.DownloadOnDetection = False
            m_oAppUpdater.Poller.InitialPollInterval = 15
            m_oAppUpdater.Poller.PollInterval = 30
            m_oAppUpdater.ShowDefaultUI = False
            m_oAppUpdater.UpdateUrl = System.Configuration.ConfigurationSettings.AppSettings.Get(m_URL_UPDATER)
            m_oAppUpdater.Initialize()

            Application.DoEvents()

            If (m_oAppUpdater.Poller.CheckForUpdate = True) Then
                bNuevaVersion = True
            End If
        Catch ex As WebException
            SaveErrorInLogFile(ex, "Fallo en conexión que devuelve el estado: " & ex.Status.ToString)

            Throw New LogSavedException(ex.Status)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            ' Unlike the update download, other failures here carry the original exception
            ' message.
            Throw New LogSavedException(ex.Message)
        End Try
        Return bNuevaVersion
    End Function
    ''' <summary>
    ''' Gets from the server the documents that must be sent again; if the first table has rows they
    ''' are handed to EliminaDocumentosySincronizaEstado. Then it gets the entities to merge and
    ''' applies FusionarEntidades, and returns the document DataSet. Unlogged errors are wrapped
    ''' with the certificate sync HTTP error text.
    ''' </summary>
    Private Function PreSincro(ByVal sEnvioDatosWebService As String) As DataSet
        Try

            Dim oDSetResult As New DataSet

            'Si ha habido algún problema de comunicaciones durante el envío de la información al servidor, puede darse el caso de que
            'hayan quedado documentos sin certificado / firma / observaciones / incidencias y se haya cerrado correctamente el expediente.
            'Se vuelven a volcar de nuevo a PendientesEnviar, recuperándolos del servidor, para que se mande la información que se hubiera
            'recibido.
            oDSetResult = ObtieneTablaDocumentosAResincronizar(sEnvioDatosWebService)

            'La tabla DocumentosOk contiene los documentos que han sido enviados y recibidos. Los documentos que se encuentren en esta
            'tabla, hemos de comprobar si se han cerrando definitivamente (están en ExpedientesOK o permanecen en ExpedientesAbiertos)
            'Los que se hayan cerrado definitivamente, se eliminan de la información recibida (oDsRecibido)
            'Los que no se hayan cerrado definitivamente, se actualiza su estado de PEND. A OK.
            If oDSetResult.Tables(0).Rows.Count > 0 Then
                EliminaDocumentosySincronizaEstado(oDSetResult)

            End If


            ' Entity merging runs even when there were no documents to resynchronize.
            Dim oDTableEntidades As DataTable = ObtieneTablaEntidadesFusionar(sEnvioDatosWebService).Tables(0)

            FusionarEntidades(oDTableEntidades)

            Return oDSetResult

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException(ResourcesPool.GetString("TextErrorHTTPSincCertificados"))
        End Try
    End Function
    ''' <summary>
    ''' Returns the result of pingHTTP; a WebException is logged with its status and turned into a
    ''' message chosen by ErrorPersonalization from that status.
    ''' </summary>
    Private Function ComprobarConexion() As Boolean
        Dim bResult As Boolean
        Try
            bResult = AccesoWebService.pingHTTP
        Catch ex As System.Net.WebException
            SaveErrorInLogFile(ex, "", "Error en Ping. status: " & ex.Status.ToString)

            Throw New LogSavedException(ErrorPersonalization.sWebErrorPersonalization(ex.Status))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException(ResourcesPool.GetString("TextErrorHTTPSinc"))
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Calls the server's ComprobarSincronizacion with the token serial number and its signature
    ''' through the authenticated paged call and returns the result as a string.
    ''' </summary>
    Private Function ComprobarSincronizacion(ByVal sNumSerie As String, ByVal sFirmaNumSerieToken As String, ByVal sEnvioDatosWebService As String) As String
        Try
            Return CStr(AccesoWebService.EjecutarConAutentificacionPaginado(sNumSerie, sFirmaNumSerieToken, GetType(EnviarRecibirServidor).Name, "ComprobarSincronizacion", sEnvioDatosWebService))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException(ResourcesPool.GetString("TextErrorArqSinc"))
        End Try
    End Function
    ''' <summary>
    ''' Builds one "idExpediente,idDocumento" string per Documentos row, in row order, which is the
    ''' format ActualizaIdsEnArray parses. For example, a row with id_expediente 12 and id_documento
    ''' 40 gives "12,40".
    ''' </summary>
    Private Function DameArrayListDocumentosEnviar(ByVal dSetExpedientes As DataSet) As ArrayList

        Dim aDatosDocumentoActual As ArrayList
        Dim dTableDocumentos As DataTable
        Dim iIdExpedienteActual As Integer
        Try
            aDatosDocumentoActual = New ArrayList

            dTableDocumentos = dSetExpedientes.Tables("Documentos")
            'Obtenemos los datos de Envío del siguiente tipo:
            'ID EXPEDIENTE, ID_DOCUMENTO
            For iFila As Integer = 0 To dTableDocumentos.Rows.Count - 1
                iIdExpedienteActual = CInt(dTableDocumentos.Rows(iFila).Item("id_Expediente"))
                aDatosDocumentoActual.Add(dTableDocumentos.Rows(iFila).Item("id_expediente") & "," & dTableDocumentos.Rows(iFila).Item("id_documento"))
            Next

            Return aDatosDocumentoActual
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException(ResourcesPool.GetString("TextErrorArqSinc"))
        End Try
    End Function

End Class
