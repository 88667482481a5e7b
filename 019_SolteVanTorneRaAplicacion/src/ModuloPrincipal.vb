' Starts the desktop application. It shows a splash, loads the shared resources and the language,
' then passes a chain of gates before moving data, restoring a pending backup and opening the main
' MDI form. The gates are the regional numeric format, write access to the install folder, token
' driver checks, the ComprobarCapicom check and a single running instance. Any gate that fails
' ends Main, and its Finally block closes the splash and disposes the main form whichever path was
' taken. The driver helpers read uninstall entries under HKEY_LOCAL_MACHINE through
' leervalorclaveRegistro, run uninstallers or the bundled installer, and log unexpected errors,
' rethrowing them as LogSavedException for Main to show as the default error.
Imports System.IO
Imports System.Configuration
Imports Generic
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.UtilityForms
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports Asm = SolteVan.ComponentesDeServidor.Arquitectos
Imports cnst = SolteVan.ComponentesDeServidor.Constantes


''' <summary>
''' Holds only constants and functions; state shared between them lives in EstadoDeUsuario,
''' ResourcesPool and the DBCentral database rather than in module fields.
''' </summary>
Friend Module ModuloPrincipal

#Region "constantes"
    ''' <summary>
    ''' This and the following keys are looked up in the appSettings of the application
    ''' configuration; their values name the resource assembly, the per-language resource files, the
    ''' image resources and the key of the generic error text.
    ''' </summary>
    Const NOMBRE_DE_CLAVE_PARA_ASSEMBLY_DE_RECURSOS As String = "Assembly con los ficheros de recursos"
    Const NOMBRE_DE_CLAVE_PARA_ASSEMBLY_DE_RECURSOS_COMPARTIDOS As String = "Assembly con los ficheros de recursos compartidos"
    Const RECURSOS_ESPAÑOL As String = "Fichero de recursos español"
    Const RECURSOS_GALLEGO As String = "Fichero de recursos gallego"
    Const RECURSOS_IMAGENES As String = "Fichero de recursos imagenes"
    Const RECURSOS_COMPARTIDOS_ESPAÑOL As String = "Fichero de recursos compartidos español"
    Const RECURSOS_COMPARTIDOS_GALLEGO As String = "Fichero de recursos compartidos gallego"
    Const RECURSOS_COMPARTIDOS_IMAGENES As String = "Fichero de recursos compartidos imagenes"
    Const NOMBRE_DE_CLAVE_MENSAJE_ERROR_GENERICO As String = "Clave del mensaje genérico de error"

    Const NOMBRE_DE_CLAVE_USAR_REMOTING As String = "UsarRemoting"

    Const m_URL_UPDATER As String = "UrlUpdater"

    'Indica la clave dentro del archivo de configuración
    'que contiene la ruta completa del mdb local
    Const NOMBRE_DE_CLAVE_FICHERO_MDB As String = "DDBB Local Path"

    ''' <summary>
    ''' Read through CBool in Main, so the configured value must parse as a Boolean such as True or
    ''' False; anything else throws and Main shows the default error.
    ''' </summary>
    Const ACTIVAR_LOGIN As String = "ActivarLogin"

    ''' <summary>
    ''' Used twice: as the name of the stored attribute read through DameValorDeAtributo, and as the
    ''' appSettings key holding the fallback language number.
    ''' </summary>
    Const CLAVE_IDIOMA_PREDEFINIDO As String = "IdiomaPredefinido"

    Const CLAVE_IMAGEN_SPLASH As String = "imgSplashTorneRa"

    ''' <summary>
    ''' Passed to StartFile by bare file name, without the startup path that the driver instructions
    ''' PDF is given.
    ''' </summary>
    Const PDF_UAC_PARA_VISTA As String = "UAC.pdf"
    ''' <summary>
    ''' Deleted from the startup folder whenever the newer driver is installed or found already
    ''' present.
    ''' </summary>
    Const DKTOOLS As String = "Dktools.dll"

    ''' <summary>
    ''' Expected next to the executable; InstalarDriverSafenetBorderless copies it to the temp
    ''' folder before running it.
    ''' </summary>
    Const SAFENET_INSTALLER As String = "SafenetInstaller.msi"
    Const PDF_INSTRUCCIONES_REEMPLAZO_DRIVERS As String = "ReemplazarDriversToken.pdf"
#End Region

    ''' <summary>
    ''' Entry point; STAThread gives the UI thread the single-threaded apartment that Windows Forms
    ''' and COM components need. Every early Exit Sub still runs the Finally block.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()

        ' Created only after every gate passes; Application.Run blocks on it until it closes, and
        ' Finally then disposes it.
        Dim frmPrincipal As MDI
        Dim fSplash As Generic.UtilityForms.FormSplash
        Dim AutorizacionEjecucion As Boolean
        Dim Actualizador As Actualizaciones
        Dim sgbdBackUp As BackUp

        Try
            ' Shared flag in the server constants, set before any other component is touched.
            cnst.TORNERA = True

            ' Must run before any form is created for visual styles to apply to it.
            Application.EnableVisualStyles()

            ' Lets pending window messages be handled before the splash is built.
            Application.DoEvents()
            Application.DoEvents()


            ' Shown with a wait cursor and no status text; it is closed at the latest in Finally,
            ' and earlier before any message the startup shows afterwards.
            fSplash = New FormSplash()
            fSplash.Cursor = Cursors.WaitCursor
            fSplash.labelCurrentStatus.Visible = False
            fSplash.Show()
            fSplash.BringToFront()


            'Añadimos los resources del assembly respectivo
            Dim recursos As New Resources.ResourceItem
            ' Registers the shared resource assembly under key 1 with Spanish and Galician string
            ' files and an image file; every later GetString depends on this running before the
            ' language is loaded.
            recursos.ResourceName = ConfigurationSettings.AppSettings.Item(NOMBRE_DE_CLAVE_PARA_ASSEMBLY_DE_RECURSOS_COMPARTIDOS)
            recursos.AddLanguage(LanguagesClass.Languages.spanish, ConfigurationSettings.AppSettings.Item(RECURSOS_COMPARTIDOS_ESPAÑOL))
            recursos.AddLanguage(LanguagesClass.Languages.galician, ConfigurationSettings.AppSettings.Item(RECURSOS_COMPARTIDOS_GALLEGO))
            recursos.AddImagesResource(ConfigurationSettings.AppSettings.Item(RECURSOS_COMPARTIDOS_IMAGENES))
            Resources.ResourcesPool.AddResourceItem(1, recursos)
            ' Sets the key behind ResourcesPool.DefaultError, the text each catch in this module
            ' falls back to.
            Resources.ResourcesPool.DefaultErrorKey = ConfigurationSettings.AppSettings.Item(NOMBRE_DE_CLAVE_MENSAJE_ERROR_GENERICO)
            ColoresDeUsuario.LeeColoresDeUsuario()

            Dim sValorIdioma As String
            Dim sVersionNueva As String
            Dim sBackupPropietario As String
            Dim sNombreYRuta As String
            Dim atributos As IO.FileAttributes

            'cambia el idioma de acuerdo al definido en el registro
            'cambia el idioma, si no existe lo pone en español por defecto

            Try
                ' The stored attribute wins when it holds a positive number; if reading it throws,
                ' the value falls back to 0 and the configured default is used. Example: attribute
                ' "2" loads language 2; an empty value or "0" loads the number from appSettings.
                sValorIdioma = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo(CLAVE_IDIOMA_PREDEFINIDO)

            Catch ex As Exception
                sValorIdioma = 0
            End Try
            ' AndAlso keeps CDbl from running on an empty string; a non-numeric value still makes
            ' CDbl throw, which the outer handler turns into the default error.
            If sValorIdioma <> "" AndAlso CDbl(sValorIdioma) > 0 Then
                Resources.ResourcesPool.LoadLanguage(CInt(sValorIdioma))
            Else
                Resources.ResourcesPool.LoadLanguage(CInt(ConfigurationSettings.AppSettings.Item(CLAVE_IDIOMA_PREDEFINIDO)))
            End If

            ' Stops startup when the regional settings fail the numeric format check; Finally
            ' closes the splash.
            If Not ServiceComponents.Utilities.CompruebaFormatoNumerico() Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageReviseConfiguracionRegional"))
                Exit Sub  'Salimos del programa principal
            End If

            ' Lets the splash repaint before the write check.
            Application.DoEvents()

            ' False on Windows major version 6 with UAC active, or when the write probe fails; the
            ' user is then warned, the UAC PDF is opened if possible, and every remaining step is
            ' skipped so Main ends.
            AutorizacionEjecucion = CompruebaPodemosEscribirEnCarpetaTorneRa()

            If Not AutorizacionEjecucion Then
                MessageBox.Show(Resources.ResourcesPool.GetString("TextMessagePermisosEscrituraVista"), _
                "TorneRa")
                ' A failure to open the PDF is swallowed, so the warning alone ends startup.
                Try
                    'abrimos el pdf que explica las alertas de UAC
                    ServiceComponents.IOUtils.StartFile(PDF_UAC_PARA_VISTA)
                Catch ex As Exception

                End Try


            End If

            If AutorizacionEjecucion Then

                ' Returns False both after drivers were installed and after an install failed, so
                ' startup stops in either case; True lets it continue.
                If Not ContinuarTrasComprobacionDrivers() Then
                    Exit Sub  'Salimos
                End If

                ' Created here but used only after the version check, to see whether an owner
                ' exists.
                Dim Autenticador As New AutenticacionTorneRa


                ' Stops startup when Autenticacion.ComprobarCapicom reports failure.
                If Not Autenticacion.ComprobarCapicom() Then Exit Sub

                If Not fSplash Is Nothing Then
                    fSplash.BringToFront()
                    fSplash.Cursor = Cursors.Default
                End If


                'Comprobamos que no hay otra instancia de la aplicación en ejecución
                If HayOtraInstancia() Then
                    'cerramos la splash screen
                    If Not fSplash Is Nothing Then
                        fSplash.Cursor = Cursors.Default
                        fSplash.Close()
                        fSplash.Dispose()
                        fSplash = Nothing
                    End If
                    ' The splash was already closed and set to Nothing, so Finally skips it on
                    ' this exit.
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextOtraInstancia"))
                    'imposible tener acceso a la aplicacion
                    Exit Sub
                End If

                'mover datos
                Database.Item("DBCentral").Sequences.Ascending = False
                ' Sequences on the central database are set to descending just before MoverDatos
                ' runs; Actualizador is kept for the version check further down.
                Actualizador = New Actualizaciones
                Actualizador.MoverDatos()

                Application.DoEvents()

                'PRE-IMPLANTACION : hay que quitarle los atributos de solo lectura 
                sNombreYRuta = ConfigurationSettings.AppSettings.Get(NOMBRE_DE_CLAVE_FICHERO_MDB)

                ' GetAttributes throws when the configured path does not exist; Main's generic
                ' handler then logs it and shows the default error.
                atributos = File.GetAttributes(sNombreYRuta)

                ' Clears only the read-only bit and keeps the rest. Example: ReadOnly plus Archive
                ' (1 + 32 = 33) And Not 1 gives 32, plain Archive.
                If (atributos And FileAttributes.ReadOnly) Then
                    System.IO.File.SetAttributes(sNombreYRuta, atributos And Not FileAttributes.ReadOnly)
                End If


                ' Any non-Nothing value of this attribute, even an empty string, closes the
                ' splash, shows a notice and restores the local database from the sync backup
                ' before the main form is created.
                sBackupPropietario = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("ConBakcup")


                If Not sBackupPropietario Is Nothing Then


                    'cerramos la splash screen
                    If Not fSplash Is Nothing Then
                        fSplash.Cursor = Cursors.Default
                        fSplash.Close()
                        fSplash.Dispose()
                        fSplash = Nothing
                    End If


                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextRecuperacionBackUp"))

                    sgbdBackUp = New BackUp


                    ' Receives the same configured database path whose read-only bit was just
                    ' cleared.
                    sgbdBackUp.recuperaBackupSincronizacion(ConfigurationSettings.AppSettings.Get(NOMBRE_DE_CLAVE_FICHERO_MDB))
                End If

                ' Created while the splash is still shown; the splash is closed before the version
                ' check.
                frmPrincipal = New MDI

                'cerramos la splash screen
                If Not fSplash Is Nothing Then
                    fSplash.Cursor = Cursors.Default
                    fSplash.Close()
                    fSplash.Dispose()
                    fSplash = Nothing
                End If

                'Comprobamos si existe una versión nueva en internet
                sVersionNueva = Actualizador.ComprobarVersiones

                'Comprobamos, por codigo, que nos pasan el autenticador para continuar con la aplicación
                If sVersionNueva <> "-1" Then
                    'Recuperamos si ha devuelto alguna versión

                    'Antes de nada comprobamos que no es necesaria la autenticación
                    If Not Autenticador.ExistePropietario() Then
                        'Entramos en modo instalador-> Esta entidad será el propietario
                    Else
                        'Comprobamos si hay que autenticarse cuando se arranca la aplicación
                        If CBool(ConfigurationSettings.AppSettings(ACTIVAR_LOGIN)) Then

                            ' Reached only when the version check did not return "-1", an owner
                            ' exists and ActivarLogin is true. A "-1" result skips everything and
                            ' Main ends; with no owner the branch is empty, so no form runs
                            ' either. A failed login returns False and the form is never run.
                            If Autenticarse() Then
                                'Si se ha actualizado la version lo hacemos saber
                                If sVersionNueva <> "0" Then
                                    ' Any version string other than "0" is reported to the
                                    ' logged-in entity through the main form, appended to the
                                    ' notification text.
                                    Application.DoEvents()
                                    frmPrincipal.NotificaSincronizacion(EstadoDeUsuario.IdEntidadUsuario, _
                                     String.Concat(ResourcesPool.GetString("TextNofificandoActualizacionVersion"), sVersionNueva), ResourcesPool.GetString("TextActualizacionVersionExitosa"))
                                End If

                                ' Blocks until the main form closes; Finally then disposes it.
                                Application.Run(frmPrincipal)
                            End If
                        Else
                            ' With login disabled the user is treated as owner and no credentials
                            ' are asked for.
                            EstadoDeUsuario.UsuarioConectadoEsPropietario = True
                            Application.Run(frmPrincipal)
                        End If
                    End If
                End If

            End If

        Catch objBL As ServiceComponents.BusinessException
            ' Business errors show the exception's own user message. Log-saved errors show the
            ' default text plus their message without logging again, since they were logged
            ' already. Any other exception is logged remotely here first.
            WinMsgForm.ShowError(objBL.MessageForUser, objBL.MessageForUser)

        Catch objLog As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, objLog.Message)

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Finally
            ' Runs on every exit path, including each early Exit Sub.
            Actualizador = Nothing
            sgbdBackUp = Nothing


            'cerramos la splash screen
            If Not frmPrincipal Is Nothing Then
                ' Disposes the form after Application.Run returned, or after a later gate ended
                ' startup once the form existed.
                frmPrincipal.Dispose()
                frmPrincipal = Nothing
            End If
            If Not fSplash Is Nothing Then
                fSplash.Cursor = Cursors.Default
                fSplash.Close()
                fSplash.Dispose()
                fSplash = Nothing
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Returns True when a user is already connected or the login form authenticates one. A
    ''' successful login fills EstadoDeUsuario with user name, entity id, owner and architect flags
    ''' and the last sync date. A refusal or any exception returns False; the error is shown, not
    ''' rethrown.
    ''' </summary>
    Private Function Autenticarse() As Boolean
        Dim Resultado As Boolean
        Dim Autenticacionok As Boolean
        Dim FormAutenticacion As FormAutenticacion
        Dim idEntidadAutenticada As Integer
        Dim ArqAux As Asm.Arquitecto
        Dim AdmSeg As SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad

        Try


            If EstadoDeUsuario.UsuarioConectado = "" Then

                FormAutenticacion = New FormAutenticacion
                ' InstanciaActiva stays True while the form is in use and is reset to False only
                ' after a successful login.
                FormAutenticacion.InstanciaActiva = True
                FormAutenticacion.BringToFront()
                ' inicio identificador: 084
                FormAutenticacion.ChangeLanguage(Resources.ResourcesPool.Manager)
                ' fin identificador: 084
                Resultado = FormAutenticacion.Autenticado(Autenticacionok)


                ' Autenticacionok is read after the Autenticado call; the not-authorized error
                ' appears only when it is False, so a False result with Autenticacionok True ends
                ' without a message.
                If Resultado Then

                    EstadoDeUsuario.UsuarioConectado = FormAutenticacion.Usuario

                    'Recuperamos cual ha sido la entidad autenticada
                    idEntidadAutenticada = FormAutenticacion.IdEntidadUsuario
                    ' Stored so Main can send the new-version notification to this entity.
                    EstadoDeUsuario.IdEntidadUsuario = idEntidadAutenticada

                    'Es importante en esta aplicación saber de que forma hemos accedido

                    'Comprobamos si es el propietario
                    AdmSeg = New SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad

                    ' Owner and architect flags both derive from the authenticated entity id.
                    EstadoDeUsuario.UsuarioConectadoEsPropietario = AdmSeg.EsPropietario(idEntidadAutenticada)


                    ArqAux = New Asm.Arquitecto

                    'Comprobamos si es arquitecto
                    If ArqAux.GetIdColegiadoFromIdEntidad(idEntidadAutenticada) Then
                        ' The architect flag follows the result of GetIdColegiadoFromIdEntidad,
                        ' used as a Boolean.
                        EstadoDeUsuario.UsuarioConectadoEsArquitecto = True
                    Else
                        EstadoDeUsuario.UsuarioConectadoEsArquitecto = False
                    End If

                    EstadoDeUsuario.FechaUltimaSincro = Util_EnviarRecibir.GetFechaUltimaSincro
                    FormAutenticacion.InstanciaActiva = False

                    'Gestionamos para que si no es el propietario pero es arquitecto le pidamos
                    'el fichero de seguridad si es necesario
                    If EstadoDeUsuario.UsuarioConectadoEsArquitecto Then
                        ' Certificate expiry is checked only for architects.
                        FormAutenticacion.CompruebaCaducidadCertificado()
                    End If

                Else
                    If Not Autenticacionok Then
                        WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextUsuarioNoAutorizado"))
                    End If
                End If

            Else

                ' Already connected: the stored entity id is reused and no form is shown.
                idEntidadAutenticada = CInt(EstadoDeUsuario.IdEntidadUsuario)
                Resultado = True
            End If

        Catch objLog As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, objLog.Message)

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Finally
            ArqAux = Nothing
            AdmSeg = Nothing

        End Try

        Return Resultado
    End Function

    'Comprueba si hay una instancia de la aplicación ya en ejecución
    Public Function HayOtraInstancia() As Boolean
        ' Counts processes sharing the current process name; the list includes this process, so
        ' more than one means another copy runs. If listing fails, the error is logged and False
        ' is returned.
        Dim instancia As Process, procList() As Process
        Dim instanciaEncontrada As Boolean
        Try
            instancia = Process.GetCurrentProcess()
            procList = Process.GetProcessesByName(instancia.ProcessName)
            ' Example: two processes with the same name give Length 2 and a True result.
            If procList.Length > 1 Then

                'existe ya una aplicacion abierta
                '************************************************
                'Selecciona la instancia
                '************************************************
                procList = Process.GetProcessesByName("")

                instanciaEncontrada = True
            Else
                instanciaEncontrada = False
            End If
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        End Try

        Return instanciaEncontrada
    End Function

    'si el usuario actual no pertenece al grupo de administradores no tiene modo
    'escritura en el directorio de instalación de la aplicación
    Private Function CompruebaPodemosEscribirEnCarpetaTorneRa() As Boolean
        ' Uses the function name as its result. On Windows major version 6 only an EnableLUA value
        ' of "0" counts as writable; a missing value comes back as Nothing, which does not equal
        ' "0", so the result is False.
        Dim Resultado As String
        Dim iResp As Integer
        Try
            If System.Environment.OSVersion.Version.Major = "6" Then
                Resultado = leervalorclaveRegistro("Software\Microsoft\Windows\CurrentVersion\Policies\System", _
                                "EnableLUA")

                If Resultado = "0" Then

                    'no tenemos instalado el UAC
                    CompruebaPodemosEscribirEnCarpetaTorneRa = True
                Else
                    CompruebaPodemosEscribirEnCarpetaTorneRa = False
                End If
            Else

                ' Other major versions are assumed writable, then verified by the probe below.
                CompruebaPodemosEscribirEnCarpetaTorneRa = True
            End If


            ' Write probe: deletes and recreates w.txt in the startup folder; any IO or permission
            ' error turns the result False. The probe file is left in place.
            Try
                If CompruebaPodemosEscribirEnCarpetaTorneRa Then

                    If File.Exists(Application.StartupPath & "\w.txt") Then
                        File.Delete(Application.StartupPath & "\w.txt")
                    End If

                    ' Close releases the stream returned by File.Create at once, so the file is
                    ' not held open.
                    File.Create(Application.StartupPath & "\w.txt").Close()
                End If

            Catch ex As Exception
                CompruebaPodemosEscribirEnCarpetaTorneRa = False
            End Try


        Catch ex As Exception
            'no critico. No pasa nada por estar dentro de un "try"

        Finally

        End Try
        Return CompruebaPodemosEscribirEnCarpetaTorneRa
    End Function

    ''' <summary>
    ''' Reads a value under HKEY_LOCAL_MACHINE. Returns Nothing when the key or value is missing or
    ''' any error occurs, because the result is never assigned on those paths; the value reaches the
    ''' String result through implicit conversion.
    ''' </summary>
    Private Function leervalorclaveRegistro(ByVal sClaveRegistro As String, ByVal sValor As String) As String
        Dim k As Microsoft.Win32.RegistryKey
        Try

            k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sClaveRegistro)

            If Not k Is Nothing Then
                Try
                    leervalorclaveRegistro = k.GetValue(sValor)
                Finally
                    ' Closed in Finally so the key handle is released even if GetValue throws.
                    k.Close()
                End Try
            End If

        Catch ex As Exception
            'no critico   

        Finally

        End Try


    End Function

    ''' <summary>
    ''' True means startup may continue. Drivers are examined only on Windows major versions below
    ''' 6; on later versions the default True is returned unchanged.
    ''' </summary>
    Private Function ContinuarTrasComprobacionDrivers() As Boolean
        'Obtiene si continua la aplicacion tras comprobar los drivers instalados en la maquina
        Dim HayDriverRaimbow, HayIKey2000Utilities As Boolean
        Dim formAuxMsg As FormMessage
        Dim iRespuesta As DialogResult
        Dim EntidadPropietaria As Integer

        Try

            ' Default result; each install attempt, whether verified or not, sets it False.
            ContinuarTrasComprobacionDrivers = True

            ' Example: Windows version 5.1 has Major 5, so the checks run; any 6.x version skips
            ' the whole block.
            If System.Environment.OSVersion.Version.Major < "6" Then

                'existe driver raimbow
                HayDriverRaimbow = ComprobarHayDriverRaimbow()
                'existen utilidades de token ikey 2000
                HayIKey2000Utilities = ComprobarHayIkey2000Utilities()
                ' Owner entity id, used only as the target of failure notifications; 0 when the
                ' query fails.
                EntidadPropietaria = iDameEntidadPropietario()

                ' Old-driver path. Declining the dialog leaves the result True, so startup
                ' continues with the old drivers.
                If HayDriverRaimbow OrElse HayIKey2000Utilities Then
                    'hay alguno de los dos tipos de drivers antiguos instalados
                    formAuxMsg = New FormMessage(ResourcesPool.GetString("TextMessageHayDriversAntiguos"))
                    formAuxMsg.ChangeLanguage(ResourcesPool.Manager)
                    iRespuesta = formAuxMsg.ShowDialog()
                    If iRespuesta = DialogResult.OK Then
                        formAuxMsg.Refresh()
                        Application.DoEvents()
                        'si no puede desinstalar el driver raimbow ahora se sale de la actualizacion
                        If DesinstalarDriverRaimbow() OrElse Not HayDriverRaimbow Then
                            ' DesinstalarDriverRaimbow is attempted first even when no old driver
                            ' was found; the chain goes on when it reported success or there was
                            ' nothing to remove, and only if the registry no longer lists the
                            ' driver. A driver still listed leaves the result True.
                            If Not ComprobarHayDriverRaimbow() Then
                                'eliminado el driver antiguo si lo hubiese
                                Application.DoEvents()
                                ' A False return from DesinstalarIkey2000Utilities leaves the
                                ' result True; if the uninstaller ran but the utilities are still
                                ' listed, the failure branch below sets False.
                                If DesinstalarIkey2000Utilities() Then
                                    If Not ComprobarHayIkey2000Utilities() Then
                                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDriversRaimbowDesinstalados"))
                                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageRetirarTokenAceptar"))
                                        Application.DoEvents()
                                        'llamamos a que nos instale los drivers de iKey border less
                                        If InstalarDriverSafenetBorderless() Then
                                            If ComprobarHayDriverSafenetBorderless() Then
                                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDriversTokenInstalados"))
                                                Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageDriversTokenInstalados"))
                                                ContinuarTrasComprobacionDrivers = False
                                            Else
                                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers"))
                                                'abrimos el pdf que explica como instalar los drivers a mano.
                                                ServiceComponents.IOUtils.StartFile(Application.StartupPath & "\" & PDF_INSTRUCCIONES_REEMPLAZO_DRIVERS)
                                                ' Each failure branch repeats the same steps: a
                                                ' message, the manual-instructions PDF from the
                                                ' startup folder, a remote log entry with a reason
                                                ' suffix, and a sync notification to the owner
                                                ' entity with the current time appended.
                                                Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador finalizó pero no se instalaron los drivers")
                                                'tratamos de notificarlo
                                                Util_EnviarRecibir.NotificaSincronizacion(EntidadPropietaria, ResourcesPool.GetString("TextNotificandoActualizacionDrivers"), _
                                                ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador finalizó pero no se instalaron los drivers " & Now.ToString)
                                                ContinuarTrasComprobacionDrivers = False
                                            End If
                                        Else
                                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers"))
                                            'abrimos el pdf que explica como instalar los drivers a mano.
                                            ServiceComponents.IOUtils.StartFile(Application.StartupPath & "\" & PDF_INSTRUCCIONES_REEMPLAZO_DRIVERS)
                                            Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador no finalizó con exito")
                                            'tratamos de notificarlo
                                            Util_EnviarRecibir.NotificaSincronizacion(EntidadPropietaria, ResourcesPool.GetString("TextNotificandoActualizacionDrivers"), _
                                            ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador no finalizó con exito " & Now.ToString)
                                            ContinuarTrasComprobacionDrivers = False
                                        End If
                                    Else
                                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoFuePosibleDesInstalarDriversUtilities"))
                                        'abrimos el pdf que explica como instalar los drivers a mano.
                                        ServiceComponents.IOUtils.StartFile(Application.StartupPath & "\" & PDF_INSTRUCCIONES_REEMPLAZO_DRIVERS)
                                        Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageNoFuePosibleDesInstalarDriversUtilities"))
                                        'tratamos de notificarlo
                                        Util_EnviarRecibir.NotificaSincronizacion(EntidadPropietaria, ResourcesPool.GetString("TextNotificandoActualizacionDrivers"), _
                                        ResourcesPool.GetString("TextMessageNoFuePosibleDesInstalarDriversUtilities") & " " & Now.ToString)
                                        ContinuarTrasComprobacionDrivers = False
                                    End If
                                End If

                            End If

                        End If
                    Else
                        'el usuario ha optado por no actualizar ahora el driver
                        formAuxMsg.Refresh()
                        Application.DoEvents()
                    End If
                Else
                    ' No old drivers. The newer driver is installed only when it is missing and
                    ' its installer sits in the startup folder; with no installer the result stays
                    ' True.
                    Application.DoEvents()
                    'no existe ninguno de los dos tipos de driver que estamos comprobando
                    'Comprobamos si es necesario actualizar los drivers actuales.
                    'Los drivers actuales son los de Border less 
                    If Not ComprobarHayDriverSafenetBorderless() Then

                        'en el directorio de la aplicación hay un fichero para instalar
                        If File.Exists(Application.StartupPath & "\" & SAFENET_INSTALLER) Then

                            ' The user is told before the installer runs; both outcomes below set
                            ' the result False and stop startup.
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDriversSafenetInstalacion"))
                            Application.DoEvents()
                            If InstalarDriverSafenetBorderless() Then
                                If ComprobarHayDriverSafenetBorderless() Then

                                    Application.DoEvents()

                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDriversTokenInstalados"))
                                    Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageDriversTokenInstalados"))
                                    ContinuarTrasComprobacionDrivers = False
                                Else
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers"))
                                    'abrimos el pdf que explica como instalar los drivers a mano.

                                    ServiceComponents.IOUtils.StartFile(Application.StartupPath & "\" & PDF_INSTRUCCIONES_REEMPLAZO_DRIVERS)
                                    Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador finalizó pero no se instalaron los drivers")
                                    'tratamos de notificarlo
                                    Util_EnviarRecibir.NotificaSincronizacion(EntidadPropietaria, ResourcesPool.GetString("TextNotificandoActualizacionDrivers"), _
                                    ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & "  El instalador finalizó pero no se instalaron los drivers " & Now.ToString)
                                    ContinuarTrasComprobacionDrivers = False
                                End If
                            Else
                                'mostramos mensaje de instrucciones de reemplazo
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers"))
                                'abrimos el pdf que explica como instalar los drivers a mano.

                                ServiceComponents.IOUtils.StartFile(Application.StartupPath & "\" & PDF_INSTRUCCIONES_REEMPLAZO_DRIVERS)
                                Log.Client.LogClient.SaveErrorInRemoteLogFile(ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador no finalizó con exito")
                                'tratamos de notificarlo
                                Util_EnviarRecibir.NotificaSincronizacion(EntidadPropietaria, ResourcesPool.GetString("TextNotificandoActualizacionDrivers"), _
                                ResourcesPool.GetString("TextMessageNoFuePosibleInstalarDrivers") & " El instalador no finalizó con exito " & Now.ToString)
                                ContinuarTrasComprobacionDrivers = False
                            End If

                        End If
                    Else
                        'Tenemos instalados los drivers actuales(de border less)

                        'comprobamos si existe la dll antigua que no pudimos borrar
                        If File.Exists(Application.StartupPath + "/" + DKTOOLS) Then
                            'sería una instalacion corrupta
                            'Borramos el fichero antiguo
                            Try
                                ' Removes a leftover DLL; if it cannot be deleted, the user is
                                ' told and startup stops.
                                System.IO.File.Delete(Application.StartupPath + "/" + DKTOOLS)
                            Catch ex As Exception
                                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoFuePosibleBorrarDkTools"))
                                ContinuarTrasComprobacionDrivers = False
                            End Try
                        End If

                    End If

                End If
            End If
        Catch exLog As Log.LogSavedException
            ' Already-logged exceptions pass through unchanged; others are logged once and
            ' wrapped, so Main shows the default error without logging again.
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            formAuxMsg = Nothing
        End Try

    End Function

    ''' <summary>
    ''' True only when the uninstall entry has both an UninstallString and a DisplayName, and the
    ''' name contains the fixed driver text; a missing key or value gives False.
    ''' </summary>
    Private Function ComprobarHayDriverRaimbow() As Boolean
        Dim Resultado, DisplayName As String
        ComprobarHayDriverRaimbow = False
        Try
            Resultado = leervalorclaveRegistro("SOFTWARE\\Microsoft\Windows\\CurrentVersion\\Uninstall\\{6257E290-5E8E-11D4-9B8D-00D0B72459DD}", "UninstallString")
            DisplayName = leervalorclaveRegistro("SOFTWARE\\Microsoft\Windows\\CurrentVersion\\Uninstall\\{6257E290-5E8E-11D4-9B8D-00D0B72459DD}", "DisplayName")
            ' Both sides are lowered, so the match ignores case; IndexOf >= 0 accepts the text
            ' anywhere in the name.
            If Not Resultado Is Nothing AndAlso Not DisplayName Is Nothing AndAlso DisplayName.ToLower.IndexOf("rainbow ikey driver v3".ToLower) >= 0 Then
                ComprobarHayDriverRaimbow = True
            End If
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Any DisplayName under this uninstall entry counts as installed; its text is not checked.
    ''' </summary>
    Private Function ComprobarHayIkey2000Utilities() As Boolean
        Dim Resultado As String
        ComprobarHayIkey2000Utilities = False
        Try
            Resultado = leervalorclaveRegistro("SOFTWARE\\Microsoft\Windows\\CurrentVersion\\Uninstall\\{8D3D93DA-B0C4-4C56-8FB9-67CB050EB15D}", "DisplayName")
            If Not Resultado Is Nothing Then
                ComprobarHayIkey2000Utilities = True
            End If
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' With no UninstallString the result stays False and nothing runs.
    ''' </summary>
    Private Function DesinstalarDriverRaimbow() As Boolean
        Dim Resultado As String
        Try

            Resultado = leervalorclaveRegistro("SOFTWARE\\Microsoft\Windows\\CurrentVersion\\Uninstall\\{6257E290-5E8E-11D4-9B8D-00D0B72459DD}", "UninstallString")
            If Not Resultado Is Nothing Then
                Try
                    ' Builds the silent command by replacing the UNINST token in the registered
                    ' UninstallString; returns True once it runs without throwing. If it throws,
                    ' the programs applet (appwiz.cpl) opens for manual removal and False is
                    ' returned.
                    ServiceComponents.Utilities.ExecuteCommandLineApp(Resultado.Replace("UNINST", "-l0x9 -uninst -removeonly"), True, False)
                    DesinstalarDriverRaimbow = True
                Catch exNoDesInstalado As Exception
                    ' se abre el cuadro de dialogo de desinstalacion de programas
                    ServiceComponents.Utilities.ExecuteCommandLineApp("appwiz.cpl", True, False)
                End Try
            End If
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    Private Function DesinstalarIkey2000Utilities() As Boolean
        Dim Resultado As String

        Try
            Try
                ' Runs MsiExec in passive mode for the fixed product code; True when the call
                ' returns normally, otherwise the programs applet opens and False is returned. The
                ' caller checks the registry afterwards to see whether the product was actually
                ' removed.
                ServiceComponents.Utilities.ExecuteCommandLineApp("MsiExec.exe /Uninstall {8D3D93DA-B0C4-4C56-8FB9-67CB050EB15D} /PASSIVE", True, False)
                DesinstalarIkey2000Utilities = True
            Catch exNoDesInstalado As Exception
                ' se abre el cuadro de dialogo de desinstalacion de programas
                ServiceComponents.Utilities.ExecuteCommandLineApp("appwiz.cpl", True, False)
            End Try

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads DisplayName from a fixed vendor key; True only when it contains the fixed driver text,
    ''' ignoring case. A missing key or value gives False.
    ''' </summary>
    Private Function ComprobarHayDriverSafenetBorderless() As Boolean
        Dim Resultado As String

        Try
            ComprobarHayDriverSafenetBorderless = False
            Resultado = leervalorclaveRegistro("SOFTWARE\\Rainbow Technologies\\iKey\\iKey Installed Packages\\iKey Driver", "DisplayName")
            If Not Resultado Is Nothing Then
                If Resultado.ToLower.IndexOf(("safenet ikey driver v4").ToLower) >= 0 Then
                    ComprobarHayDriverSafenetBorderless = True
                Else
                    ComprobarHayDriverSafenetBorderless = False
                End If
            End If
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Returns False when the installer is not in the startup folder. Otherwise it removes the old
    ''' DLL, ignoring failure, then copies the installer to the user temp path and runs it
    ''' passively. It returns True once the command returns, leaving the caller's registry check to
    ''' decide whether the install worked.
    ''' </summary>
    Private Function InstalarDriverSafenetBorderless() As Boolean
        Dim Resultado As String
        Dim RutaAux As String
        Try
            InstalarDriverSafenetBorderless = False
            If File.Exists(Application.StartupPath + "\" + SAFENET_INSTALLER) Then
                'Borramos el fichero antiguo
                Try
                    If File.Exists(Application.StartupPath + "/" + DKTOOLS) Then
                        IO.File.Delete(Application.StartupPath + "/" + DKTOOLS)
                    End If
                Catch exNoBorraDkTools As Exception
                End Try


                'si estamos en terminal deberá copiar el instalador en una carpeta temporal
                RutaAux = IO.Path.GetTempPath

                ' Created only if GetTempPath names a folder that does not exist yet.
                If Not Directory.Exists(RutaAux) Then
                    Directory.CreateDirectory(RutaAux)
                End If

                ' An existing copy in temp is reused rather than overwritten; File.Copy without
                ' overwrite would otherwise throw on it.
                If Not File.Exists(RutaAux & "\" & SAFENET_INSTALLER) Then
                    File.Copy(Application.StartupPath & "\" & SAFENET_INSTALLER, RutaAux & "\" & SAFENET_INSTALLER)
                End If

                ServiceComponents.Utilities.ExecuteCommandLineApp(RutaAux & "\" & SAFENET_INSTALLER & " /passive", True, False)
                InstalarDriverSafenetBorderless = True

                'Una vez ejecutado la instalacion tratamos el borrado de la direccion temporal
                Try
                    ' The temp copy is removed afterwards; a failure here is ignored, since the
                    ' result is already set.
                    If File.Exists(RutaAux & "\" & SAFENET_INSTALLER) Then File.Delete(RutaAux & "\" & SAFENET_INSTALLER)
                Catch ex As Exception
                End Try


            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads the owner entity id with a scalar query on the central database. Errors are logged or
    ''' swallowed; the untyped variable then stays Nothing.
    ''' </summary>
    Private Function iDameEntidadPropietario() As Integer
        'No crítico, no gestionamos excepciones
        Dim idEntidadPropietario
        Try
            'Montamos la consulta
            Dim cmdAux As IDbCommand = Consultas.dbCmdSelectEntidadArqAutorizado

            'Sacamos la id de la entidad propietaria
            idEntidadPropietario = Database.Item("DBCentral").GetScalarFromQuery(cmdAux)
        Catch exLogguingWithoutThrowing As Log.LogSavedException
            'No desarrollamos LogSavedException sin lanzar para que el programador pueda hacer o no algo antes de subirla
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally

        End Try

        ' Implicit conversion of the Object result to Integer; Nothing becomes 0.
        Return idEntidadPropietario

    End Function

End Module
