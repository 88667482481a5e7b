' Runs the program's whole start as one test, inside a separate application domain that reads the
' program's own exe config. Inside that domain it builds a fresh installation folder and loads the
' schema into DBCentral. It then registers resources and colours and stores member 1234 with the
' user "admin". It drives the login form's code with a wrong password and then the right one, and
' sets the signed-in state by hand. Finally it shows the main window while a timer closes and
' records any modal dialog, and compares the visible top-level menu texts.
Imports Generic.Databases
Imports Generic.Resources
Imports Gui.Forms

''' <summary>
''' 021 SolteVan.TorneRa.Aplicacion4: TorneRa's start. After the owner's registration (member 1234) on a new local
''' file, the login lets the owner in and refuses a wrong password, and the main window loads its menus for him.
''' The run is TorneRa's own: its configuration (021's App.config, DBCentral on the local Access file) and resources.
''' </summary>
Public Class Part021InicioTests

    <Test>
    Public Sub PropietarioRegistradoEntraYVeLosMenus()
        ' ConfigurationFile makes ConfigurationManager in the new domain read the program's
        ' appSettings and connections instead of the test assembly's.
        Dim oSetup As New AppDomainSetup() With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory,
                                                 .ConfigurationFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SolteVan.TorneRa.Aplicacion4.exe.config")}
        Dim oDominio As AppDomain = AppDomain.CreateDomain("TorneRa", Nothing, oSetup)
        Try
            ' EnTorneRa is Shared, so no test instance has to cross into the other domain.
            oDominio.DoCallBack(AddressOf EnTorneRa)
        Finally
            ' Unloading in Finally discards that domain's static state, such as EstadoDeUsuario
            ' and ResourcesPool, even when a check fails.
            AppDomain.Unload(oDominio)
        End Try
    End Sub

    ''' <summary>In TorneRa's domain: its installation folder (TorneRa\ beside Datos\mdb), resources, registration, login, main window.</summary>
    Private Shared Sub EnTorneRa()
        ' The GUID name gives every run an empty folder, with Datos\mdb as a sibling of TorneRa.
        Dim sInstalacion As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "inst-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sInstalacion, "TorneRa"))
        Directory.CreateDirectory(Path.Combine(sInstalacion, "Datos", "mdb"))
        ' Set before Database.Item is first used, so a connection string that uses |DataDirectory|
        ' resolves into this run's folder.
        AppDomain.CurrentDomain.SetData("DataDirectory", Path.Combine(sInstalacion, "TorneRa"))
        Dim sDirectorio As String = Environment.CurrentDirectory
        ' Relative paths then resolve inside the TorneRa folder; the old value is restored in the
        ' Finally.
        Environment.CurrentDirectory = Path.Combine(sInstalacion, "TorneRa")
        Try
            Dim oLocal As DBProvider = Database.Item("DBCentral")
            Check.IsTrue(oLocal.CurrentDBProvider = Database.SupportedDBProviders.OleDB, "DBCentral is the local Access file")
            ' The schema must exist before the registration and resources below read any table.
            StandInDatabase.Run(oLocal, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "TorneRa.sql")))
            CargarRecursos()
            GuiColores.Cargar()
            SolteVan.ComponentesDeServidor.Constantes.TORNERA = True

            ' the owner's registration as the first start makes it: member, entity and authorisation, then his user
            Dim oAutenticacion As New SolteVan.TorneRa.AutenticacionTorneRa()
            ' The member, entity and authorisation rows are committed before NuevoUsuario stores
            ' the user that points at iIdEntidad.
            Dim dbTrans As IDbTransaction = oLocal.OpenTransaction()
            Dim iIdEntidad As Integer = oAutenticacion.InsertarDatosColegiadoAutorizado(dbTrans, 1234, True)
            dbTrans.Commit()
            ' The stored password is the hash of "clave1", so only that text passes the check at
            ' 52.
            Check.IsTrue(New SolteVan.ComponentesDeServidor.Seguridad.Usuarios().NuevoUsuario("admin", Generic.ServiceComponents.Utilities.GeneraHash("clave1"), iIdEntidad, True, -1, "SYSTEM"), "the owner's user is stored")
            Check.IsTrue(oAutenticacion.ExistePropietario(), "the owner is registered")
            ' what the installation's signature with his certificate leaves (ComprobarFirmaColegiadoPropietario)
            SolteVan.ComponentesDeServidor.Utilidades.InsertarAtributoPreferencias("DatosPropietarioCompletos", "1")

            Check.IsTrue(Not Entra("admin", "otra"), "a wrong password is refused")
            Check.IsTrue(Entra("admin", "clave1"), "the owner's password lets him in")
            ' Entra only returns the check's result, so the signed-in user's state is set here by
            ' hand before the main window opens.
            SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "admin"
            SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario = CStr(iIdEntidad)
            SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario = New SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad().EsPropietario(iIdEntidad)
            Check.IsTrue(SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario, "the user is the owner")

            ' the main window, each message or other dialog it shows closed and kept
            Dim asMenus As New List(Of String)
            Dim asMensajes As New List(Of String)
            ' Ticks fire only while messages are pumped, either by the loop below or by a dialog's
            ' own modal loop. Each tick closes at most one modal form and leaves the enumeration
            ' before the closed form changes OpenForms.
            Using oCierre As New Timer With {.Interval = 100}
                AddHandler oCierre.Tick, Sub()
                                             For Each frmAbierto As Form In Application.OpenForms
                                                 If frmAbierto.Modal Then
                                                     ' Records the form name and its top-level controls'
                                                     ' texts, joined by spaces.
                                                     asMensajes.Add(frmAbierto.Name & ": " & String.Join(" ", From c As Control In frmAbierto.Controls Select c.Text))
                                                     frmAbierto.Close()
                                                     Exit For
                                                 End If
                                             Next
                                         End Sub
                oCierre.Start()
                Using frmMDI As New SolteVan.TorneRa.Aplicacion4.MDI()
                    frmMDI.Show()
                    ' Pumps messages for 8 seconds; the 20 ms sleep keeps the loop from spinning
                    ' at full speed.
                    Dim dtFin As Date = Date.Now.AddSeconds(8)
                    Do While Date.Now < dtFin
                        Application.DoEvents()
                        Threading.Thread.Sleep(20)
                    Loop
                    ' With no menu, asMenus stays empty and the check at 88 fails.
                    If frmMDI.Menu IsNot Nothing Then
                        For Each oMenu As MenuItem In frmMDI.Menu.MenuItems
                            If oMenu.Visible AndAlso oMenu.Text <> "" Then asMenus.Add(oMenu.Text)
                        Next
                    End If
                    frmMDI.Close()
                End Using
            End Using
            ' An empty join means no modal dialog appeared at all.
            Check.AreEqual("", String.Join(" | ", asMensajes), "messages shown")
            ' Removing "&" strips mnemonic markers, e.g. "&Archivo" becomes "Archivo".
            Check.AreEqual("Archivo, Herramientas, Administración, Actualizaciones, Ventana, Ayuda", String.Join(", ", asMenus).Replace("&", ""), "the menu bar")
        Finally
            SolteVan.ComponentesDeServidor.Constantes.TORNERA = False
            Environment.CurrentDirectory = sDirectorio
        End Try
    End Sub

    ''' <summary>The login form's check of a user and password (FormAutenticacion's Aceptar).</summary>
    Private Shared Function Entra(ByVal sUsuario As String, ByVal sContrasena As String) As Boolean
        Using frm As New SolteVan.EvlaRex.Seguridad.FormAutenticacion()
            ' Find searches nested controls; indexing (0) throws if no control has that name.
            frm.Controls.Find("TextUsuario", True)(0).Text = sUsuario
            frm.Controls.Find("TextContrasena", True)(0).Text = sContrasena
            ' The Aceptar handler's code is called directly, so the form is never shown.
            Return New SolteVan.EvlaRex.Seguridad.FormAutenticacionCode(frm).WinButtonAceptar_Click()
        End Using
    End Function

    ''' <summary>The resources as TorneRa's Sub Main registers them (shared resources under key 1, the configured language).</summary>
    Friend Shared Sub CargarRecursos()
        ' Every name comes from appSettings of the running domain's config, so this must run
        ' inside a domain set up with the program's config.
        Dim oRecursos As New ResourceItem()
        oRecursos.ResourceName = Configuration.ConfigurationManager.AppSettings("Assembly con los ficheros de recursos compartidos")
        oRecursos.AddLanguage(LanguagesClass.Languages.Spanish, Configuration.ConfigurationManager.AppSettings("Fichero de recursos compartidos español"))
        oRecursos.AddLanguage(LanguagesClass.Languages.Galician, Configuration.ConfigurationManager.AppSettings("Fichero de recursos compartidos gallego"))
        oRecursos.AddImagesResource("imagenestraza")
        ResourcesPool.AddResourceItem(1, oRecursos)
        ResourcesPool.DefaultErrorKey = Configuration.ConfigurationManager.AppSettings("Clave del mensaje genérico de error")
        ' CInt throws if IdiomaPredefinido is missing or not numeric; the language loads only
        ' after item 1 has been added.
        ResourcesPool.LoadLanguage(CType(CInt(Configuration.ConfigurationManager.AppSettings("IdiomaPredefinido")), LanguagesClass.Languages))
    End Sub

End Class
