Imports System.Reflection
Imports Generic.Databases
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.TorneRa.Aplicacion4

''' <summary>
''' 021 TorneRa's main window, its menu Archivo: the new records (Nuevo Persona, Organismo), the search panel
''' (Buscar and the toolbar's search buttons) that finds them by what is typed and opens the one found, the visa
''' queue, the case-file explorer and Salir; through MDI and MDICode as the program joins them, on TorneRa's local
''' Access file (the stand-in) as its own configuration names it.
''' </summary>
Public Class Part021ArchivoTests

    ''' <summary>
    ''' Runs the test in an application domain configured as TorneRa is: DBCentral is the local Access
    ''' file (Part009Tests.EnTorneRa) and the main window's settings are those of TorneRa's App.config.
    ''' </summary>
    Private Shared Sub EnTorneRa(ByVal oPrueba As CrossAppDomainDelegate)
        Dim oTorneRa As New Xml.XmlDocument()
        oTorneRa.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SolteVan.TorneRa.Aplicacion4.exe.config"))
        Dim oConfig As New Xml.XmlDocument()
        oConfig.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
        Dim oAjustes As Xml.XmlNode = oConfig.SelectSingleNode("/configuration/appSettings")
        ' TorneRa's client cache is the same local file.
        Dim oLocal As Xml.XmlElement = CType(oConfig.SelectSingleNode("/configuration/connectionStrings/add[@name='DBCentralLocal']"), Xml.XmlElement)
        Dim oCache As Xml.XmlElement = CType(oConfig.SelectSingleNode("/configuration/connectionStrings/add[@name='DBCache']"), Xml.XmlElement)
        oCache.SetAttribute("providerName", oLocal.GetAttribute("providerName"))
        oCache.SetAttribute("connectionString", oLocal.GetAttribute("connectionString"))
        For Each oAjuste As Xml.XmlElement In oTorneRa.SelectNodes("/configuration/appSettings/add")
            If oAjustes.SelectSingleNode("add[@key='" & oAjuste.GetAttribute("key") & "']") Is Nothing Then oAjustes.AppendChild(oConfig.ImportNode(oAjuste, True))
        Next
        Dim sConfig As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "Part021-" & Guid.NewGuid().ToString("N") & ".config")
        Directory.CreateDirectory(Path.GetDirectoryName(sConfig))
        oConfig.Save(sConfig)
        Dim oDominio As AppDomain = AppDomain.CreateDomain("TorneRa-Ventana", Nothing, New AppDomainSetup() With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = sConfig})
        Try
            oDominio.SetData("Prueba", oPrueba)
            oDominio.DoCallBack(AddressOf EnTorneRaConConfiguracion)
        Finally
            AppDomain.Unload(oDominio)
        End Try
    End Sub

    Private Shared Sub EnTorneRaConConfiguracion()
        Part009Tests.EnTorneRa(CType(AppDomain.CurrentDomain.GetData("Prueba"), CrossAppDomainDelegate))
    End Sub

    ''' <summary>
    ''' TorneRa's main window for an owner who has synchronised, with its resources loaded as the start does;
    ''' every message box is counted and answered Yes.
    ''' </summary>
    Private Shared Function Ventana() As MDI
        GuiColores.Cargar()
        Dim oRecursos As New Generic.Resources.ResourceItem()
        oRecursos.ResourceName = "SolteVan.TorneRa.Recursos"
        oRecursos.AddLanguage(Generic.Resources.LanguagesClass.Languages.Spanish, "RecursosEspanol")
        oRecursos.AddImagesResource("imagenestraza")
        Generic.Resources.ResourcesPool.AddResourceItem(1, oRecursos)
        Generic.Resources.ResourcesPool.DefaultErrorKey = "TextDefaultError"
        Generic.Resources.ResourcesPool.LoadLanguage(Generic.Resources.LanguagesClass.Languages.Spanish)
        StandInDatabase.Create("DBCentral")
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "prueba"
        SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario = "12"
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario = True
        SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro = "01/03/2024"
        Dim oMensajes As New Timer With {.Interval = 100}
        AddHandler oMensajes.Tick, Sub()
                                       For Each frmAbierto As Form In Application.OpenForms
                                           If TypeOf frmAbierto Is WinMsgForm AndAlso frmAbierto.Visible Then Console.WriteLine("MSG: " & String.Join(" | ", frmAbierto.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.Cast(Of Control)().Concat({c})).Select(Function(c) c.Text))) : s_iMensajes += 1 : frmAbierto.DialogResult = DialogResult.Yes : Exit For
                                       Next
                                   End Sub
        oMensajes.Start()
        Dim frm As New MDI()
        frm.Show()
        GuiColores.Esperar()
        s_iMensajes = 0
        Return frm
    End Function

    Private Shared s_iMensajes As Integer

    Private Shared Function Miembro(ByVal frm As MDI, ByVal sNombre As String) As Object
        Return GetType(MDI).GetProperty(sNombre, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frm)
    End Function

    Private Shared Function Campo(Of T As Control)(ByVal oDentro As Control, ByVal sNombre As String) As T
        Return DirectCast(oDentro.Controls.Find(sNombre, True)(0), T)
    End Function

    ''' <summary>Clicks the main menu's item.</summary>
    Private Shared Sub Menu(ByVal frm As MDI, ByVal sItem As String)
        DirectCast(Miembro(frm, sItem), MenuItem).PerformClick()
        GuiColores.Esperar()
    End Sub

    ''' <summary>Closes every tab with the main window's button.</summary>
    Private Shared Sub CerrarPestanias(ByVal frm As MDI)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Miembro(frm, "buttonCerrarTodo"), New Object() {EventArgs.Empty})
        GuiColores.Esperar()
        Check.AreEqual(0, Pestanias(frm).Count, "tabs closed")
        s_iMensajes = 0
    End Sub

    ''' <summary>The forms the main window's tabs hold, in order.</summary>
    Private Shared Function Pestanias(ByVal frm As MDI) As List(Of Form)
        Dim oFormularios As New List(Of Form)
        For Each oTab As WinTabPage In DirectCast(Miembro(frm, "tabctlpestanias"), TabControl).TabPages
            oFormularios.Add(oTab.FormToShow)
        Next
        Return oFormularios
    End Function

    ''' <summary>Types the text in the open search panel, as a user does (its first letter picks the criterion), and searches.</summary>
    Private Shared Sub Buscar(ByVal frm As MDI, ByVal sTexto As String)
        Dim oTexto As Control = Campo(Of Control)(frm, "textBoxBusqueda")
        oTexto.Text = sTexto.Substring(0, 1)
        oTexto.Text = sTexto
        Campo(Of Button)(frm, "buttonBuscar").PerformClick()
        GuiColores.Esperar()
    End Sub

    ''' <summary>A person given through Nuevo > Persona is saved, found by Buscar > Persona by her surname and opened.</summary>
    <Test>
    Public Sub NuevaPersonaSeEncuentraYSeAbre()
        EnTorneRa(AddressOf NuevaPersona)
    End Sub

    Public Shared Sub NuevaPersona()
        Using frm As MDI = Ventana()
            Menu(frm, "MenuArchivoNuevoPersona")
            Dim frmPersona As SolteVan.TorneRa.Entidades.FormFichaPersona = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaPersona).Single()
            frmPersona.UcDatosPersona.WinTextBoxNIF.Text = "32000111K"
            frmPersona.UcDatosPersona.WinTextBoxNombre.Text = "Ana"
            frmPersona.UcDatosPersona.WinTextBoxPApellido.Text = "Pereira"
            Campo(Of Button)(frmPersona, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual(0, s_iMensajes, "no message")
            Check.IsTrue(frmPersona.IdEntidad > 0, "saved")
            CerrarPestanias(frm)

            Menu(frm, "MenuArchivoBuscarPersona")
            Buscar(frm, "Pere")

            Dim oFichas = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaPersona).ToList()
            Check.AreEqual(1, oFichas.Count, "person opened")
            Check.AreEqual(frmPersona.IdEntidad, oFichas(0).IdEntidad, "the person found")
            Check.AreEqual("32000111K", oFichas(0).UcDatosPersona.WinTextBoxNIF.Text, "her NIF")
        End Using
    End Sub

    ''' <summary>A new person without NIF is refused with a message and nothing is saved.</summary>
    <Test>
    Public Sub PersonaSinNifNoSeGuarda()
        EnTorneRa(AddressOf PersonaSinNif)
    End Sub

    Public Shared Sub PersonaSinNif()
        Using frm As MDI = Ventana()
            Menu(frm, "MenuArchivoNuevoPersona")
            Dim frmPersona As SolteVan.TorneRa.Entidades.FormFichaPersona = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaPersona).Single()
            frmPersona.UcDatosPersona.WinTextBoxNombre.Text = "Ana"
            frmPersona.UcDatosPersona.WinTextBoxPApellido.Text = "Pereira"
            Campo(Of Button)(frmPersona, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual(1, s_iMensajes, "refused")
            Check.AreEqual(-1, frmPersona.IdEntidad, "not saved")
            Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT COUNT(*) FROM DATOS_ENTIDADES_Personas")
                Check.AreEqual(0, CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)), "no person")
            End Using
        End Using
    End Sub

    ''' <summary>An organism given through Nuevo > Organismo, of a type the synchronisation brought, is found by Buscar > Organismo by its name and opened.</summary>
    <Test>
    Public Sub NuevoOrganismoSeEncuentraYSeAbre()
        EnTorneRa(AddressOf NuevoOrganismo)
    End Sub

    Public Shared Sub NuevoOrganismo()
        Using frm As MDI = Ventana()
            StandInDatabase.Run(Database.Item("DBCentral"),
                "INSERT INTO TIPOS_Organismos (descripcion, Id_Tipo_Organismo, Fecha_Inicial) VALUES ('Concello', 4, '2000-01-01');" & vbLf &
                "INSERT INTO TIPOS_Organismos_Idiomas (Id_Tipo_Organismo, Id_Idioma, Nombre) VALUES (4, 1, 'Ayuntamiento');" & vbLf)
            Menu(frm, "MenuArchivoNuevoOrganismo")
            Dim frmOrganismo As SolteVan.TorneRa.Entidades.FormFichaOrganismo = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaOrganismo).Single()
            Campo(Of TextBox)(frmOrganismo, "WinTextBoxNIF").Text = "P3600000A"
            Campo(Of TextBox)(frmOrganismo, "WinTextBoxNombre").Text = "Concello de Vigo"
            Campo(Of WinComboBox)(frmOrganismo, "WinComboBoxTipos").SelectedValue = 4
            Campo(Of Button)(frmOrganismo, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual(0, s_iMensajes, "no message")
            Check.IsTrue(frmOrganismo.IdEntidad > 0, "saved")
            CerrarPestanias(frm)

            Menu(frm, "MenuArchivoBuscarOrganismo")
            Buscar(frm, "Vigo")

            Dim oFichas = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaOrganismo).ToList()
            Check.AreEqual(1, oFichas.Count, "organism opened")
            Check.AreEqual(frmOrganismo.IdEntidad, oFichas(0).IdEntidad, "the organism found")
        End Using
    End Sub

End Class
