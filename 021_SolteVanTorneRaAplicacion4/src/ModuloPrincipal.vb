' Startup module for the desktop client: Main runs a fixed chain of checks and opens the main MDI
' window only if all of them pass. It first defers to the external updater
' (ObtenerFicherosUltimaVersion), then loads shared resources and the language, and checks the
' regional number format, write access, token drivers and CAPICOM. It then refuses a second
' instance, prepares the local database and an optional backup restore, checks versions and logs
' the user in. Any failed check ends Main without running the window. State is shared through
' ResourcesPool, EstadoDeUsuario and EstadoDeToken. The driver and certificate helpers log
' unexpected errors and rethrow them as LogSavedException, which Main displays without logging
' again.
Imports System.Text
Imports Generic.ServiceComponents
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.EvlaRex
Imports Gui.Forms
Imports Generic
Imports System.Data
Imports System.Diagnostics
Imports System.Windows.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Microsoft.Win32
Imports System.IO
Imports System.Configuration
Imports Generic.UtilityForms

Module ModuloPrincipal

    ''' <summary>
    ''' Key names looked up in the application configuration (appSettings) or in the attribute store
    ''' read through DameValorDeAtributo. The values themselves live outside this module.
    ''' </summary>
    Private Const NOMBRE_DE_CLAVE_PARA_ASSEMBLY_DE_RECURSOS As String = "Assembly con los ficheros de recursos"
    Private Const NOMBRE_DE_CLAVE_PARA_ASSEMBLY_DE_RECURSOS_COMPARTIDOS As String = "Assembly con los ficheros de recursos compartidos"
    Private Const RECURSOS_ESPAÑOL As String = "Fichero de recursos español"
    Private Const RECURSOS_GALLEGO As String = "Fichero de recursos gallego"
    Private Const RECURSOS_IMAGENES As String = "Fichero de recursos imagenes"
    Private Const RECURSOS_COMPARTIDOS_ESPAÑOL As String = "Fichero de recursos compartidos español"
    Private Const RECURSOS_COMPARTIDOS_GALLEGO As String = "Fichero de recursos compartidos gallego"
    Private Const RECURSOS_COMPARTIDOS_IMAGENES As String = "Fichero de recursos compartidos imagenes"
    Private Const NOMBRE_DE_CLAVE_MENSAJE_ERROR_GENERICO As String = "Clave del mensaje genérico de error"
    Private Const NOMBRE_DE_CLAVE_USAR_REMOTING As String = "UsarRemoting"
    Private Const m_URL_UPDATER As String = "UrlUpdater"
    Private Const NOMBRE_DE_CLAVE_FICHERO_MDB As String = "DDBB Local Path"
    Private Const ACTIVAR_LOGIN As String = "ActivarLogin"
    Private Const CLAVE_IDIOMA_PREDEFINIDO As String = "IdiomaPredefinido"
    Private Const CLAVE_IMAGEN_SPLASH As String = "imgSplashTorneRa"
    ''' <summary>
    ''' File names of companion files expected in the application's startup folder. The driver
    ''' routines below build some of these paths with literal text instead.
    ''' </summary>
    Private Const PDF_UAC_PARA_VISTA As String = "UAC.pdf"
    Private Const DKTOOLS As String = "Dktools.dll"
    Private Const SAFENET_INSTALLER As String = "SafenetInstaller.msi"
    Private Const PDF_INSTRUCCIONES_REEMPLAZO_DRIVERS As String = "ReemplazarDriversToken.pdf"

    <STAThread()> _
    Public Sub Main()
        Dim oMDI As MDI = Nothing
        Dim oSplash As Generic.UtilityForms.FormSplash = Nothing
        Dim bActivarLogin As Boolean
        Dim bPodemosEscribir As Boolean
        Dim oActualizaciones As Actualizaciones
        Dim atributos As System.IO.FileAttributes
        Dim oAutenticacion As AutenticacionTorneRa
        Dim oBackUp As BackUp
        Dim oRecursos As Generic.Resources.ResourceItem
        Dim sResultadoVersiones As String
        Dim sIdioma As String
        Dim sRutaMdb As String
        Dim sConBackup As String

        Try
            SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
            Application.EnableVisualStyles()
            Application.DoEvents()
            Application.DoEvents()
            oSplash = New Generic.UtilityForms.FormSplash()
            oSplash.Cursor = Cursors.WaitCursor
            oSplash.labelCurrentStatus.Text = " Cargando.."
            oSplash.labelCurrentStatus.ForeColor = Generic.ServiceComponents.Utilities.ColorStringToRGB("77,103,130")
            oSplash.Show()
            oSplash.BringToFront()
            ' This runs before any resource is loaded, so the message below uses literal text
            ' rather than ResourcesPool. If the updater is already running, startup stops at once.
            ' If a newer file set is published, the updater is launched and this process exits so
            ' that it can replace files.
            If Not HayInstanciaObtenerFicherosUltimaVersion() Then
                If bComprobarVersionUltimosFicheros() Then
                    oSplash.Close()
                    Generic.ServiceComponents.IOUtils.StartFile("ObtenerFicherosUltimaVersion.exe")
                    Exit Sub
                End If
            Else
                MessageBox.Show("TorneRa actualizando...")
                Exit Sub
            End If

            Generic.Log.Client.LogClient.SaveEventInRemoteLogFile("1-Cargando recursos")
            oRecursos = New Generic.Resources.ResourceItem()
            ' The shared resource assembly is registered under key 1 in ResourcesPool.
            ' DefaultErrorKey then gives the message that DefaultError returns in the catch blocks
            ' at the end of Main. Any error raised before this point is shown with whatever
            ' DefaultError holds at that time.
            oRecursos.ResourceName = ConfigurationSettings.AppSettings(NOMBRE_DE_CLAVE_PARA_ASSEMBLY_DE_RECURSOS_COMPARTIDOS)
            oRecursos.AddLanguage(LanguagesClass.Languages.Spanish, ConfigurationSettings.AppSettings(RECURSOS_COMPARTIDOS_ESPAÑOL))
            oRecursos.AddLanguage(LanguagesClass.Languages.Galician, ConfigurationSettings.AppSettings(RECURSOS_COMPARTIDOS_GALLEGO))
            oRecursos.AddImagesResource("imagenestraza")
            ResourcesPool.AddResourceItem(1, oRecursos)
            ResourcesPool.DefaultErrorKey = ConfigurationSettings.AppSettings(NOMBRE_DE_CLAVE_MENSAJE_ERROR_GENERICO)
            Generic.Log.Client.LogClient.SaveEventInRemoteLogFile("2-recursos cargados")

            SolteVan.EvlaRex.ColoresDeUsuario.LeeColoresDeUsuario()

            ' If reading the preferred-language attribute fails, "0" is used, which sends the code
            ' to the configuration fallback below.
            Try
                sIdioma = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo(CLAVE_IDIOMA_PREDEFINIDO)
            Catch ex As Exception
                sIdioma = CStr(0)
            End Try
            Generic.Log.Client.LogClient.SaveEventInRemoteLogFile("3-idioma predefindo leído")

            ' A positive attribute value selects the language directly. For example, "2" loads
            ' LanguagesClass.Languages value 2. An empty string or "0" falls back to the
            ' IdiomaPredefinido key in the configuration file, which must then hold an integer or
            ' CInt throws into the generic handler.
            If sIdioma <> "" AndAlso CDbl(sIdioma) > 0 Then
                ResourcesPool.LoadLanguage(CType(CInt(sIdioma), LanguagesClass.Languages))
            Else
                ResourcesPool.LoadLanguage(CType(CInt(ConfigurationSettings.AppSettings(CLAVE_IDIOMA_PREDEFINIDO)), LanguagesClass.Languages))
            End If

            ' This check must follow the language load, because its error text comes from
            ' ResourcesPool. A failed check ends startup before any database work.
            If Not Generic.ServiceComponents.Utilities.CompruebaFormatoNumerico() Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageReviseConfiguracionRegional"))
                Exit Sub
            End If
            Generic.Log.Client.LogClient.SaveEventInRemoteLogFile("4-idioma cargado")

            Application.DoEvents()
            ' On failure the user is told about write permissions and the bundled UAC PDF is
            ' opened. A failure to open the PDF is ignored. The result of the check does not end
            ' startup by itself.
            bPodemosEscribir = CompruebaPodemosEscribirEnCarpetaTorneRa()
            If Not bPodemosEscribir Then
                MessageBox.Show(ResourcesPool.GetString("TextMessagePermisosEscrituraVista"), "TorneRa")
                Try
                    Generic.ServiceComponents.IOUtils.StartFile(PDF_UAC_PARA_VISTA)
                Catch ex As Exception
                End Try
            End If
            bPodemosEscribir = True
            Generic.Log.Client.LogClient.SaveEventInRemoteLogFile("5-permisos escritura comprobado")

            If bPodemosEscribir Then
                ' The driver check may install or remove drivers. It returns False whenever the
                ' user must restart or act first, and in that case startup ends here.
                If Not ContinuarTrasComprobacionDrivers() Then
                    Exit Sub
                End If

                oAutenticacion = New AutenticacionTorneRa()
                ' Authentication needs CAPICOM. When the check reports it missing, startup ends
                ' silently here, and any message is left to ComprobarCapicom.
                If Not SolteVan.EvlaRex.Seguridad.Autenticacion.ComprobarCapicom() Then
                    Exit Sub
                End If

                If Not oSplash Is Nothing Then
                    oSplash.BringToFront()
                    oSplash.Cursor = Cursors.Default
                End If

                ' Uses Or, not OrElse, so both process checks always run. A second copy of this
                ' program, or a running updater, blocks startup. The splash is closed first so
                ' that the error dialog is not hidden behind it.
                If HayOtraInstancia() Or HayInstanciaObtenerFicherosUltimaVersion() Then
                    If Not oSplash Is Nothing Then
                        oSplash.Cursor = Cursors.Default
                        oSplash.Close()
                        oSplash.Dispose()
                        oSplash = Nothing
                    End If
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextOtraInstancia"))
                    Exit Sub
                End If

                Generic.Databases.Database.Item("DBCentral").Sequences.Ascending = False

                oActualizaciones = New Actualizaciones()
                ' Data migration runs before the local database file is touched and before the MDI
                ' window exists.
                oActualizaciones.MoverDatos()
                Application.DoEvents()

                sRutaMdb = ConfigurationSettings.AppSettings.Get(NOMBRE_DE_CLAVE_FICHERO_MDB)
                ' A missing file makes GetAttributes throw, which ends in the generic handler with
                ' the default error. Only the ReadOnly bit is cleared; all other attributes are
                ' written back unchanged.
                atributos = File.GetAttributes(sRutaMdb)
                If (atributos And FileAttributes.ReadOnly) <> 0 Then File.SetAttributes(sRutaMdb, atributos And Not FileAttributes.ReadOnly)

                ' Only the presence of the attribute (spelled as it stands) matters; its value is
                ' not inspected. The splash is still open here, so its status text can show
                ' restore progress.
                sConBackup = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("ConBakcup")
                If Not sConBackup Is Nothing Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextRecuperacionBackUp"))
                    oSplash.StatusText = ResourcesPool.GetString("TextRecuperandoCopiaSeguridad")
                    oSplash.Refresh()
                    oBackUp = New BackUp()
                    oBackUp.recuperaBackupSincronizacion(ConfigurationSettings.AppSettings.Get(NOMBRE_DE_CLAVE_FICHERO_MDB))
                End If

                oMDI = New MDI()
                ' The version check gets the open splash to report progress. Its string result
                ' drives the branch below.
                sResultadoVersiones = oActualizaciones.ComprobarVersiones(oSplash, True)

                If Not oSplash Is Nothing Then
                    oSplash.Cursor = Cursors.Default
                    oSplash.Close()
                    oSplash.Dispose()
                    oSplash = Nothing
                End If

                ' A result of "-1" or "1" stops startup without opening the window. "0" opens it
                ' with no notice. Any other value is treated as a version label: with result
                ' "5.3", after login the MDI window sends a notification whose texts end in "
                ' 5.3". A database with no registered owner also never opens the window.
                If sResultadoVersiones <> CStr(-1) And sResultadoVersiones <> CStr(1) Then
                    If oAutenticacion.ExistePropietario() Then
                        bActivarLogin = CBool(ConfigurationSettings.AppSettings(ACTIVAR_LOGIN))
                        If bActivarLogin Then
                            ' With login enabled, the window runs only if Autenticarse returns
                            ' True. With login disabled, the session is marked as the owner's and
                            ' the window opens with no identity check.
                            If Autenticarse() Then
                                If sResultadoVersiones <> CStr(0) Then
                                    Application.DoEvents()
                                    oMDI.NotificaSincronizacion(CInt(EstadoDeUsuario.IdEntidadUsuario), ResourcesPool.GetString("TextNofificandoActualizacionVersion") & " " & sResultadoVersiones, ResourcesPool.GetString("TextActualizacionVersionExitosa") & " " & sResultadoVersiones, Nothing, Nothing, Nothing)
                                End If
                                Application.Run(oMDI)
                            End If
                        Else
                            EstadoDeUsuario.UsuarioConectadoEsPropietario = True
                            Application.Run(oMDI)
                        End If
                    End If
                End If
            End If

        Catch ex As BusinessException
            ' BusinessException carries a text meant for the user. LogSavedException means the
            ' error was already logged, so it is only displayed. Any other exception is logged
            ' remotely here and then shown with the default error.
            WinMsgForm.ShowError(ex.MessageForUser, ex.MessageForUser)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            oAutenticacion = Nothing
            oActualizaciones = Nothing
            oBackUp = Nothing
            If Not oMDI Is Nothing Then
                oMDI.Dispose()
                oMDI = Nothing
            End If
            If Not oSplash Is Nothing Then
                oSplash.Cursor = Cursors.Default
                oSplash.Close()
                oSplash.Dispose()
                oSplash = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a user session is established. If EstadoDeUsuario already names a
    ''' connected user, no form is shown and the call succeeds. Otherwise the login form fills
    ''' EstadoDeUsuario with the user, entity id, owner and architect flags, installation signature
    ''' and last sync date. Errors are logged or shown and give False.
    ''' </summary>
    Private Function Autenticarse() As Boolean
        Dim bAutenticado As Boolean
        Dim bCancelado As Boolean
        Dim frmAutenticacion As SolteVan.EvlaRex.Seguridad.FormAutenticacion
        Dim idEntidad As Integer
        Dim oActualizaciones As Actualizaciones
        Dim oArquitecto As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim oAutenticacion As AutenticacionTorneRa
        Dim oAdminSeguridad As SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad

        Try
            If EstadoDeUsuario.UsuarioConectado = "" Then
                frmAutenticacion = New SolteVan.EvlaRex.Seguridad.FormAutenticacion()
                frmAutenticacion.InstanciaActiva = True
                frmAutenticacion.BringToFront()
                frmAutenticacion.ChangeLanguage(ResourcesPool.Manager)
                frmAutenticacion.ChangeColor()
                ' bCancelado is read afterwards, so that a user who cancelled the form gets no
                ' "not authorised" error.
                bAutenticado = frmAutenticacion.Autenticado(bCancelado)
                If bAutenticado Then
                    EstadoDeUsuario.UsuarioConectado = frmAutenticacion.Usuario
                    idEntidad = frmAutenticacion.IdEntidadUsuario
                    EstadoDeUsuario.IdEntidadUsuario = CStr(idEntidad)

                    oAdminSeguridad = New SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad()
                    EstadoDeUsuario.UsuarioConectadoEsPropietario = oAdminSeguridad.EsPropietario(idEntidad)

                    oArquitecto = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto()
                    ' A non-zero collegiate id for the entity marks the user as an architect; 0
                    ' marks them as not one.
                    If oArquitecto.GetIdColegiadoFromIdEntidad(idEntidad) <> 0 Then
                        EstadoDeUsuario.UsuarioConectadoEsArquitecto = True
                    Else
                        EstadoDeUsuario.UsuarioConectadoEsArquitecto = False
                    End If

                    oAutenticacion = New AutenticacionTorneRa()
                    EstadoDeUsuario.InstalacionFirma = oAutenticacion.DameHayFirmaInstalacionAutorizado()
                    EstadoDeUsuario.FechaUltimaSincro = Util_EnviarRecibir.GetFechaUltimaSincro()
                    frmAutenticacion.InstanciaActiva = False

                    ' On an owner's first run (no last sync date), a signature column is added and
                    ' the installation signature is read again for this entity. With no signature
                    ' the login is revoked unless the certificate step below succeeds.
                    If EstadoDeUsuario.FechaUltimaSincro = "" AndAlso EstadoDeUsuario.UsuarioConectadoEsPropietario Then
                        oActualizaciones = New Actualizaciones()
                        oActualizaciones.InsertarColumnaFirmaInstalacionEnArqAutorizados()
                        EstadoDeUsuario.InstalacionFirma = oAutenticacion.DameHayFirmaInstalacionAutorizado(CInt(EstadoDeUsuario.IdEntidadUsuario))
                        If EstadoDeUsuario.InstalacionFirma = "" Then
                            bAutenticado = False
                            If Util_EnviarRecibir.PrimeraSincronizacionTablaCertificados() Then
                                ' Version 6.2 and above (Windows 8 onwards) gets its own message.
                                ' For example, 6.1 shows the standard text, while 6.3 and 10.0
                                ' show the Windows 8 text. If
                                ' PrimeraSincronizacionTablaCertificados returns False, no
                                ' certificate check runs and the login stays revoked.
                                If (Environment.OSVersion.Version.Major = 6 And Environment.OSVersion.Version.Minor >= 2) Or Environment.OSVersion.Version.Major > 6 Then
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCertificadoDixitalValidoNecesarioWindows8"))
                                Else
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCertificadoDixitalValidoNecesario"))
                                End If
                                bAutenticado = oAutenticacion.ComprobarFirmaColegiadoPropietario()
                                ' Fallback: when the certificate check fails, the login is still
                                ' accepted if the logged-in entity id equals the one read from the
                                ' token.
                                If (Not bAutenticado) And CDbl(EstadoDeUsuario.IdEntidadUsuario) = oAutenticacion.DameIdEntidadDeToken() Then bAutenticado = True
                            End If
                        End If
                    End If
                Else
                    If Not bCancelado Then
                        WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextUsuarioNoAutorizado"))
                    End If
                End If
            Else
                idEntidad = CInt(EstadoDeUsuario.IdEntidadUsuario)
                bAutenticado = True
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            oArquitecto = Nothing
            oAdminSeguridad = Nothing
            oAutenticacion = Nothing
            oActualizaciones = Nothing
        End Try

        Return bAutenticado
    End Function

    ''' <summary>
    ''' Devuelve true si hay otra instancia de la aplicación en ejecución.
    ''' </summary>        
    Public Function HayOtraInstancia() As Boolean

        ' Counts processes sharing this process's name, so the running copy itself is included. A
        ' count of 2 or more means another copy is open. On an exception the error is logged and
        ' the function ends without a Return, so it yields False.
        Try
            Dim oProcessActivo As Process = System.Diagnostics.Process.GetCurrentProcess()
            Dim numeroInstancias As Integer = _
                System.Diagnostics.Process.GetProcessesByName(oProcessActivo.ProcessName).Length
            If 1 < numeroInstancias Then
                System.Diagnostics.Process.GetProcessesByName("")
                Return True
            Else
                Return False
            End If

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

        End Try

    End Function

    Public Function HayInstanciaObtenerFicherosUltimaVersion() As Boolean

        Try
            Dim oProcessActivo As Process = System.Diagnostics.Process.GetCurrentProcess()
            ' Matches the updater by process name without the .exe extension. As above, an
            ' exception is logged and the function yields False.
            If System.Diagnostics.Process.GetProcessesByName("ObtenerFicherosUltimaVersion").Length > 0 Then
                System.Diagnostics.Process.GetProcessesByName("")
                Return True
            End If
            Return False

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

        End Try

    End Function

    ''' <summary>
    ''' Only on Windows major version 6 does this create (and first delete) a w.txt file in the
    ''' startup folder. Any failure there yields False. Other versions always yield True. Close
    ''' releases the handle that File.Create opens, and the test file is left in place.
    ''' </summary>
    Private Function CompruebaPodemosEscribirEnCarpetaTorneRa() As Boolean
        Dim bPodemosEscribir As Boolean = True
        Try
            If Environment.OSVersion.Version.Major = 6 Then
                Try
                    If File.Exists(Application.StartupPath & "\w.txt") Then File.Delete(Application.StartupPath & "\w.txt")
                    File.Create(Application.StartupPath & "\w.txt").Close()
                    bPodemosEscribir = True
                Catch ex As Exception
                    bPodemosEscribir = False
                End Try
            End If
        Catch ex As Exception
        End Try
        Return bPodemosEscribir
    End Function

    ''' <summary>
    ''' Runs the external certificate registration program only when the
    ''' MapeoCertTokenTortafenToStoreWindows attribute is "1" and EstadoDeToken says it has not run
    ''' yet. If that process is already running, it is only marked as done.
    ''' </summary>
    Private Sub CompruebaCertUtil()
        Dim sEjecutable As String
        Dim sMapeo As String
        Try
            Try
                sMapeo = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("MapeoCertTokenTortafenToStoreWindows")
                If Not sMapeo Is Nothing AndAlso sMapeo = "1" Then
                    sEjecutable = ConfigurationSettings.AppSettings.Get("EjecutableRegistraCertificadosAlmacenWindows")
                    ' EstadoDeToken.CertificadoRegistradoEnWindows is set to 1 on both branches.
                    ' Later calls therefore skip the launch even if the started executable fails.
                    If EstadoDeToken.CertificadoRegistradoEnWindows = 0 Then
                        If bProcesoRegistroCertsRunning() Then
                            EstadoDeToken.CertificadoRegistradoEnWindows = 1
                        Else
                            Generic.ServiceComponents.IOUtils.StartFile(sEjecutable)
                            EstadoDeToken.CertificadoRegistradoEnWindows = 1
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' The process name comes from configuration and is compared without extension. Lookup errors
    ''' are logged and rethrown as LogSavedException.
    ''' </summary>
    Private Function bProcesoRegistroCertsRunning() As Boolean
        Try
            If System.Diagnostics.Process.GetProcessesByName(ConfigurationSettings.AppSettings.Get("ProcesoRegistraCertificadosAlmacenWindows")).Length > 0 Then Return True
            Return False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Downloads the published version descriptor to a temporary file and compares it with the
    ''' local Versiones.xml. Any failure, whether download, XML or a missing column, is logged and
    ''' yields False, so startup continues without the updater. The temporary file is deleted in
    ''' every case.
    ''' </summary>
    Private Function bComprobarVersionUltimosFicheros() As Boolean
        Dim bHayNuevaVersion As Boolean
        Dim sLanzar As String
        Dim sLanzarInclusoSiHayNuevaVersion As String
        Dim sVersionActual As String
        Dim sVersionNueva As String
        Dim sNumeroActual As String
        Dim sNumeroNuevo As String
        Dim dsVersiones As DataSet
        Dim oWebClient As New System.Net.WebClient()

        Try
            oWebClient.DownloadFile(ConfigurationSettings.AppSettings.Get("UrlConfigFicherosUltimaVersion"), "UpdateFicherosTemp.xml")
            dsVersiones = New DataSet()
            If File.Exists("UpdateFicherosTemp.xml") Then
                Dim oSettings As New System.Xml.XmlReaderSettings()
                ' The downloaded XML is read with DTD processing prohibited and no resolver. Only
                ' the first row of the first table is used.
                oSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
                oSettings.XmlResolver = Nothing
                Using oReader As System.Xml.XmlReader = System.Xml.XmlReader.Create("UpdateFicherosTemp.xml", oSettings)
                    dsVersiones.ReadXml(oReader)
                End Using
                sVersionNueva = CStr(dsVersiones.Tables(0).Rows(0)("version"))
                sNumeroNuevo = CStr(dsVersiones.Tables(0).Rows(0)("numero"))
                sLanzar = CStr(dsVersiones.Tables(0).Rows(0)("lanzar"))
                sLanzarInclusoSiHayNuevaVersion = CStr(dsVersiones.Tables(0).Rows(0)("LanzarInclusoSiHayNuevaVersion"))
            End If

            dsVersiones = New DataSet()
            ' The local version is read only when both files exist. If Versiones.xml is missing,
            ' sVersionActual stays Nothing, which VB compares as equal to "", so the check below
            ' gives False.
            If File.Exists("UpdateFicherosTemp.xml") And File.Exists("Versiones.xml") Then
                dsVersiones.ReadXml("Versiones.xml")
                sVersionActual = CStr(dsVersiones.Tables("TorneRa_VersionActual").Rows(0)("Nombre"))
                sNumeroActual = CStr(dsVersiones.Tables("TorneRa_VersionActual").Rows(0)("numero"))
            End If

            ' An update is signalled only if all of these hold: the build numbers match, or
            ' LanzarInclusoSiHayNuevaVersion is true; both names are non-empty; the names differ
            ' once every "i" is removed; and lanzar is "1". For example, local "4.1"/7 against
            ' remote "4.2"/7 with lanzar "1" gives True. "4.1i" against "4.1" gives False. Remote
            ' number 8 with the override false gives False.
            If (sNumeroActual = sNumeroNuevo Or CBool(sLanzarInclusoSiHayNuevaVersion)) AndAlso sVersionActual <> "" And sVersionNueva <> "" AndAlso sVersionActual.Replace("i", "") <> sVersionNueva.Replace("i", "") AndAlso sLanzar = "1" Then
                bHayNuevaVersion = True
            End If

        Catch ex As LogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
            File.Delete("UpdateFicherosTemp.xml")
            oWebClient.Dispose()
        End Try

        Return bHayNuevaVersion
    End Function

    ''' <summary>
    ''' Reads a value under HKEY_LOCAL_MACHINE. Returns Nothing when the key or value is absent or
    ''' on any error. The Using block closes the key.
    ''' </summary>
    Private Function leervalorclaveRegistro(ByVal sClaveRegistro As String, ByVal sValor As String) As String
        Dim sResultado As String = Nothing
        Try
            Using oClave As RegistryKey = Registry.LocalMachine.OpenSubKey(sClaveRegistro)
                If oClave IsNot Nothing Then sResultado = CStr(oClave.GetValue(sValor))
            End Using
        Catch ex As Exception
        End Try
        Return sResultado
    End Function

    ''' <summary>
    ''' Applies only before Windows major version 6. On later versions it returns True untouched.
    ''' Returns False whenever a driver install was attempted, whether it worked or not, or when
    ''' Dktools.dll cannot be deleted, so Main stops and the user must restart. Each failure is also
    ''' logged remotely and sent as a notification for the owner entity.
    ''' </summary>
    Private Function ContinuarTrasComprobacionDrivers() As Boolean
        Dim frmMensaje As Generic.UtilityForms.FormMessage = Nothing
        Dim bContinuar As Boolean
        Dim idEntidadPropietario As Integer
        Dim bHayDriverRaimbow As Boolean
        Dim bHayIkey2000Utilities As Boolean

        Try
            bContinuar = True
            If Environment.OSVersion.Version.Major < 6 Then
                bHayDriverRaimbow = ComprobarHayDriverRaimbow()
                bHayIkey2000Utilities = ComprobarHayIkey2000Utilities()
                idEntidadPropietario = iDameEntidadPropietario()

                ' Legacy drivers exist. If the user does not confirm the dialog, nothing is
                ' changed and startup continues.
                If bHayDriverRaimbow OrElse bHayIkey2000Utilities Then
                    frmMensaje = New Generic.UtilityForms.FormMessage(ResourcesPool.GetString("TextMessageHayDriversAntiguos"))
                    frmMensaje.ChangeLanguage(ResourcesPool.Manager)
                    If frmMensaje.ShowDialog() = DialogResult.OK Then
                        frmMensaje.Refresh()
                        Application.DoEvents()
                        ' OrElse runs the uninstall first. When no legacy driver was present, the
                        ' uninstall finds no uninstall string and returns False, but the second
                        ' test is True, so the flow goes on to the utilities. The registry is
                        ' checked again afterwards because a True return only means the command
                        ' ran.
                        If DesinstalarDriverRaimbow() OrElse bHayDriverRaimbow = False Then
                            If Not ComprobarHayDriverRaimbow() Then
                                Application.DoEvents()
                                If DesinstalarIkey2000Utilities() Then
                                    If Not ComprobarHayIkey2000Utilities() Then
                                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDriversRaimbowDesinstalados"))
                                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageRetirarTokenAceptar"))
                                        Application.DoEvents()
                                        ' The token must be removed before the new driver is
                                        ' installed, which is why the user is told to withdraw it
                                        ' first. Success is confirmed by the registry entry, not
                                        ' by the installer call.
                                        If InstalarDriverSafenetBorderless() Then
                                            If ComprobarHayDriverSafenetBorderless() Then
                                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDriversTokenInstalados"))
                                                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageDriversTokenInstalados"))
                                                bContinuar = False
                                            Else
                                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers"))
                                                Generic.ServiceComponents.IOUtils.StartFile(Application.StartupPath & "\ReemplazarDriversToken.pdf")
                                                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador finalizó pero no se instalaron los drivers")
                                                Util_EnviarRecibir.NotificaSincronizacion(idEntidadPropietario, ResourcesPool.GetString("TextNotificandoActualizacionDrivers"), ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador finalizó pero no se instalaron los drivers " & Now.ToString(), Nothing, Nothing, Nothing)
                                                bContinuar = False
                                            End If
                                        Else
                                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers"))
                                            Generic.ServiceComponents.IOUtils.StartFile(Application.StartupPath & "\ReemplazarDriversToken.pdf")
                                            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador no finalizó con exito")
                                            Util_EnviarRecibir.NotificaSincronizacion(idEntidadPropietario, ResourcesPool.GetString("TextNotificandoActualizacionDrivers"), ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador no finalizó con exito " & Now.ToString(), Nothing, Nothing, Nothing)
                                            bContinuar = False
                                        End If
                                    Else
                                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoFuePosibleDesInstalarDriversUtilities"))
                                        Generic.ServiceComponents.IOUtils.StartFile(Application.StartupPath & "\ReemplazarDriversToken.pdf")
                                        Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageNoFuePosibleDesInstalarDriversUtilities"))
                                        Util_EnviarRecibir.NotificaSincronizacion(idEntidadPropietario, ResourcesPool.GetString("TextNotificandoActualizacionDrivers"), ResourcesPool.GetString("TextMessageNoFuePosibleDesInstalarDriversUtilities") & " " & Now.ToString(), Nothing, Nothing, Nothing)
                                        bContinuar = False
                                    End If
                                End If
                            End If
                        End If
                    Else
                        frmMensaje.Refresh()
                        Application.DoEvents()
                    End If
                Else
                    Application.DoEvents()
                    If Not ComprobarHayDriverSafenetBorderless() Then
                        ' No legacy drivers are present but the new driver is missing. The install
                        ' is offered only if the bundled MSI exists; otherwise startup continues
                        ' without it.
                        If File.Exists(Application.StartupPath & "\SafenetInstaller.msi") Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDriversSafenetInstalacion"))
                            Application.DoEvents()
                            If InstalarDriverSafenetBorderless() Then
                                If ComprobarHayDriverSafenetBorderless() Then
                                    Application.DoEvents()
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDriversTokenInstalados"))
                                    Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageDriversTokenInstalados"))
                                    bContinuar = False
                                Else
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers"))
                                    Generic.ServiceComponents.IOUtils.StartFile(Application.StartupPath & "\ReemplazarDriversToken.pdf")
                                    Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador finalizó pero no se instalaron los drivers")
                                    Util_EnviarRecibir.NotificaSincronizacion(idEntidadPropietario, ResourcesPool.GetString("TextNotificandoActualizacionDrivers"), ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & "  El instalador finalizó pero no se instalaron los drivers " & Now.ToString(), Nothing, Nothing, Nothing)
                                    bContinuar = False
                                End If
                            Else
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers"))
                                Generic.ServiceComponents.IOUtils.StartFile(Application.StartupPath & "\ReemplazarDriversToken.pdf")
                                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador no finalizó con exito")
                                Util_EnviarRecibir.NotificaSincronizacion(idEntidadPropietario, ResourcesPool.GetString("TextNotificandoActualizacionDrivers"), ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador no finalizó con exito " & Now.ToString(), Nothing, Nothing, Nothing)
                                bContinuar = False
                            End If
                        End If
                    Else
                        ' The new driver is already present, so a leftover Dktools.dll in the
                        ' startup folder is removed. If it cannot be deleted, startup is stopped.
                        If File.Exists(Application.StartupPath & "/Dktools.dll") Then
                            Try
                                File.Delete(Application.StartupPath & "/Dktools.dll")
                            Catch ex As Exception
                                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoFuePosibleBorrarDkTools"))
                                bContinuar = False
                            End Try
                        End If
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

        Return bContinuar
    End Function

    ''' <summary>
    ''' Both the uninstall string and the display name must exist under this product key. The name
    ''' must also contain "rainbow ikey driver v3", ignoring case.
    ''' </summary>
    Private Function ComprobarHayDriverRaimbow() As Boolean
        Dim bHayDriver As Boolean = False
        Try
            Dim sUninstall As String = leervalorclaveRegistro("SOFTWARE\\Microsoft\Windows\\CurrentVersion\\Uninstall\\{6257E290-5E8E-11D4-9B8D-00D0B72459DD}", "UninstallString")
            Dim sNombre As String = leervalorclaveRegistro("SOFTWARE\\Microsoft\Windows\\CurrentVersion\\Uninstall\\{6257E290-5E8E-11D4-9B8D-00D0B72459DD}", "DisplayName")
            If Not sUninstall Is Nothing AndAlso Not sNombre Is Nothing AndAlso sNombre.ToLower().IndexOf("rainbow ikey driver v3".ToLower()) >= 0 Then
                bHayDriver = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return bHayDriver
    End Function

    ''' <summary>
    ''' Any display name under this product key counts as installed; the text of the name is not
    ''' checked.
    ''' </summary>
    Private Function ComprobarHayIkey2000Utilities() As Boolean
        Dim bHayUtilities As Boolean = False
        Try
            Dim sNombre As String = leervalorclaveRegistro("SOFTWARE\\Microsoft\Windows\\CurrentVersion\\Uninstall\\{8D3D93DA-B0C4-4C56-8FB9-67CB050EB15D}", "DisplayName")
            If Not sNombre Is Nothing Then bHayUtilities = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return bHayUtilities
    End Function

    ''' <summary>
    ''' Rewrites the UNINST token in the registered uninstall command into the arguments used here
    ''' and runs it. True means only that the command did not throw. On an exception, the system's
    ''' Add or Remove Programs panel is opened and False is returned. False is also returned when no
    ''' uninstall string is registered.
    ''' </summary>
    Private Function DesinstalarDriverRaimbow() As Boolean
        Dim bDesinstalado As Boolean
        Dim sUninstall As String
        Try
            sUninstall = leervalorclaveRegistro("SOFTWARE\\Microsoft\Windows\\CurrentVersion\\Uninstall\\{6257E290-5E8E-11D4-9B8D-00D0B72459DD}", "UninstallString")
            If Not sUninstall Is Nothing Then
                Try
                    Generic.ServiceComponents.Utilities.ExecuteCommandLineApp(sUninstall.Replace("UNINST", "-l0x9 -uninst -removeonly"), True, False)
                    bDesinstalado = True
                Catch ex As Exception
                    Generic.ServiceComponents.Utilities.ExecuteCommandLineApp("appwiz.cpl", True, False)
                End Try
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return bDesinstalado
    End Function

    ''' <summary>
    ''' Runs msiexec with /Uninstall for the product code in passive mode. If that throws, Add or
    ''' Remove Programs is opened instead and the result is False.
    ''' </summary>
    Private Function DesinstalarIkey2000Utilities() As Boolean
        Dim bDesinstalado As Boolean
        Try
            Try
                Generic.ServiceComponents.Utilities.ExecuteCommandLineApp("MsiExec.exe /Uninstall {8D3D93DA-B0C4-4C56-8FB9-67CB050EB15D} /PASSIVE", True, False)
                bDesinstalado = True
            Catch ex As Exception
                Generic.ServiceComponents.Utilities.ExecuteCommandLineApp("appwiz.cpl", True, False)
            End Try
            Return bDesinstalado
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' True only when the vendor's installed-packages key has a display name containing "safenet
    ''' ikey driver v4", ignoring case.
    ''' </summary>
    Private Function ComprobarHayDriverSafenetBorderless() As Boolean
        Dim bHayDriver As Boolean
        Try
            Dim sNombre As String = leervalorclaveRegistro("SOFTWARE\\Rainbow Technologies\\iKey\\iKey Installed Packages\\iKey Driver", "DisplayName")
            If Not sNombre Is Nothing AndAlso sNombre.ToLower().IndexOf("safenet ikey driver v4".ToLower()) >= 0 Then
                bHayDriver = True
            Else
                bHayDriver = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return bHayDriver
    End Function

    ''' <summary>
    ''' Returns False without doing anything if the MSI is not in the startup folder. Otherwise it
    ''' removes Dktools.dll (errors ignored), copies the MSI to the temp folder unless a copy is
    ''' already there, and runs it in passive mode. It then deletes the temp copy. True means only
    ''' that the installer command returned without an exception.
    ''' </summary>
    Private Function InstalarDriverSafenetBorderless() As Boolean
        Dim bInstalado As Boolean
        Dim sRutaTemporal As String
        Try
            If File.Exists(Application.StartupPath & "\SafenetInstaller.msi") Then
                Try
                    If File.Exists(Application.StartupPath & "/Dktools.dll") Then File.Delete(Application.StartupPath & "/Dktools.dll")
                Catch ex As Exception
                End Try

                sRutaTemporal = Path.GetTempPath()
                If Not Directory.Exists(sRutaTemporal) Then Directory.CreateDirectory(sRutaTemporal)
                If Not File.Exists(sRutaTemporal & "\SafenetInstaller.msi") Then File.Copy(Application.StartupPath & "\SafenetInstaller.msi", sRutaTemporal & "\SafenetInstaller.msi")
                Generic.ServiceComponents.Utilities.ExecuteCommandLineApp(sRutaTemporal & "\SafenetInstaller.msi /passive", True, False)
                bInstalado = True

                Try
                    If File.Exists(sRutaTemporal & "\SafenetInstaller.msi") Then File.Delete(sRutaTemporal & "\SafenetInstaller.msi")
                Catch ex As Exception
                End Try
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
        Return bInstalado
    End Function

    ''' <summary>
    ''' Reads the authorised architect's entity id from the central database. Errors are logged and
    ''' leave the value as Nothing, which CInt turns into 0.
    ''' </summary>
    Private Function iDameEntidadPropietario() As Integer
        Dim oEntidad As Object = Nothing
        Try
            Dim dbCmd As System.Data.IDbCommand = Consultas.dbCmdSelectEntidadArqAutorizado()
            oEntidad = Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

        Catch ex As LogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally

        End Try

        Return CInt(oEntidad)
    End Function

End Module
