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
    Friend Shared Sub EnTorneRa(ByVal oPrueba As CrossAppDomainDelegate)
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
        ' So is the connection that TorneRa's economic concepts open their transaction on (its App.config's DBCentralNavision).
        Dim oNavision As Xml.XmlElement = CType(oConfig.SelectSingleNode("/configuration/connectionStrings/add[@name='DBCentralNavision']"), Xml.XmlElement)
        oNavision.SetAttribute("providerName", oLocal.GetAttribute("providerName"))
        oNavision.SetAttribute("connectionString", oLocal.GetAttribute("connectionString"))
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
    Friend Shared Function Ventana() As MDI
        GuiColores.Cargar()
        Part021InicioTests.CargarRecursos()
        StandInDatabase.Create("DBCentral")
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "prueba"
        SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario = "12"
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario = True
        SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro = "01/03/2024"
        Dim oMensajes As New Timer With {.Interval = 100}
        AddHandler oMensajes.Tick, Sub()
                                       For Each frmAbierto As Form In Application.OpenForms
                                           If TypeOf frmAbierto Is WinMsgForm AndAlso frmAbierto.Visible Then
                                               s_iMensajes += 1
                                               s_sMensajes &= Campo(Of Control)(frmAbierto, "labelMessage").Text & "|"
                                               frmAbierto.DialogResult = DialogResult.Yes : Exit For
                                           End If
                                       Next
                                   End Sub
        oMensajes.Start()
        Dim frm As New MDI()
        frm.Show()
        GuiColores.Esperar()
        s_iMensajes = 0
        s_sMensajes = ""
        Return frm
    End Function

    Friend Shared s_iMensajes As Integer
    ''' <summary>The texts of the messages answered, each followed by |.</summary>
    Friend Shared s_sMensajes As String = ""

    Private Shared Function Miembro(ByVal frm As MDI, ByVal sNombre As String) As Object
        Return GetType(MDI).GetProperty(sNombre, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frm)
    End Function

    ''' <summary>Starts a timer that closes each modal box but a message as the user's Cancelar (stopped after the click).</summary>
    Friend Shared Function CancelaLasFichas() As Timer
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    For Each frmAbierto As Form In Application.OpenForms
                                        If frmAbierto.Modal AndAlso Not TypeOf frmAbierto Is WinMsgForm Then frmAbierto.DialogResult = DialogResult.Cancel : Exit For
                                    Next
                                End Sub
        oTimer.Start()
        Return oTimer
    End Function

    ''' <summary>The main window's case-file explorer, put in its case-file mode and refreshed.</summary>
    Private Shared Function ExploradorDeExpedientes(ByVal frm As MDI) As SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes
        Dim oExplorador As SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes = DirectCast(Miembro(frm, "UcExploradorExpedientes1"), SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes)
        For Each sBoton As String In New String() {"WinPictureNuevoExp", "WinPictureRefrescar"}
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Campo(Of Control)(oExplorador, sBoton), New Object() {EventArgs.Empty})
            GuiColores.Esperar()
        Next
        Return oExplorador
    End Function

    ''' <summary>Selects the explorer's node and double-clicks it, as the user opens what it names.</summary>
    Private Shared Sub AbrirNodo(ByVal oExplorador As SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes, ByVal oNodo As TreeNode)
        oExplorador.TreeView.SelectedNode = oNodo
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oExplorador.TreeView, New Object() {EventArgs.Empty})
        GuiColores.Esperar()
    End Sub

    Friend Shared Function Campo(Of T As Control)(ByVal oDentro As Control, ByVal sNombre As String) As T
        Return DirectCast(oDentro.Controls.Find(sNombre, True)(0), T)
    End Function

    ''' <summary>Clicks the main menu's item.</summary>
    Friend Shared Sub Menu(ByVal frm As MDI, ByVal sItem As String)
        DirectCast(Miembro(frm, sItem), MenuItem).PerformClick()
        GuiColores.Esperar()
    End Sub

    ''' <summary>Closes every tab with the main window's button.</summary>
    Friend Shared Sub CerrarPestanias(ByVal frm As MDI)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Miembro(frm, "buttonCerrarTodo"), New Object() {EventArgs.Empty})
        GuiColores.Esperar()
        Check.AreEqual(0, Pestanias(frm).Count, "tabs closed")
        s_iMensajes = 0
    End Sub

    ''' <summary>The forms the main window's tabs hold, in order.</summary>
    Friend Shared Function Pestanias(ByVal frm As MDI) As List(Of Form)
        Dim oFormularios As New List(Of Form)
        For Each oTab As WinTabPage In DirectCast(Miembro(frm, "tabctlpestanias"), TabControl).TabPages
            oFormularios.Add(oTab.FormToShow)
        Next
        Return oFormularios
    End Function

    ''' <summary>Types the text in the open search panel, as a user does (its first letter picks the criterion), and searches.</summary>
    Friend Shared Sub Buscar(ByVal frm As MDI, ByVal sTexto As String)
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
            ' Sub Main numbers the local records downwards, until a synchronisation gives them the college's ids.
            Database.Item("DBCentral").Sequences.Ascending = False
            Menu(frm, "MenuArchivoNuevoPersona")
            Dim frmPersona As SolteVan.TorneRa.Entidades.FormFichaPersona = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaPersona).Single()
            frmPersona.UcDatosPersona.WinTextBoxNIF.Text = "32000111K"
            frmPersona.UcDatosPersona.WinTextBoxNombre.Text = "Ana"
            frmPersona.UcDatosPersona.WinTextBoxPApellido.Text = "Pereira"
            Campo(Of Button)(frmPersona, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual(0, s_iMensajes, "no message")
            Check.IsTrue(frmPersona.IdEntidad < 0, "saved with a local id")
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

    ''' <summary>An organism given through Nuevo > Organismo, of one of the organisms' types, is found by Buscar > Organismo by its name and opened.</summary>
    <Test>
    Public Sub NuevoOrganismoSeEncuentraYSeAbre()
        EnTorneRa(AddressOf NuevoOrganismo)
    End Sub

    Public Shared Sub NuevoOrganismo()
        Using frm As MDI = Ventana()
            ' Sub Main numbers the local records downwards, until a synchronisation gives them the college's ids.
            Database.Item("DBCentral").Sequences.Ascending = False
            Menu(frm, "MenuArchivoNuevoOrganismo")
            Dim frmOrganismo As SolteVan.TorneRa.Entidades.FormFichaOrganismo = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaOrganismo).Single()
            Campo(Of TextBox)(frmOrganismo, "WinTextBoxNIF").Text = "P3600000A"
            Campo(Of TextBox)(frmOrganismo, "WinTextBoxNombre").Text = "Concello de Vigo"
            Campo(Of WinComboBox)(frmOrganismo, "WinComboBoxTipos").SelectedValue = 4
            Campo(Of Button)(frmOrganismo, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual(0, s_iMensajes, "no message")
            Check.IsTrue(frmOrganismo.IdEntidad < 0, "saved with a local id")
            CerrarPestanias(frm)

            Menu(frm, "MenuArchivoBuscarOrganismo")
            Buscar(frm, "Vigo")

            Dim oFichas = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaOrganismo).ToList()
            Check.AreEqual(1, oFichas.Count, "organism opened")
            Check.AreEqual(frmOrganismo.IdEntidad, oFichas(0).IdEntidad, "the organism found")
        End Using
    End Sub

    ''' <summary>
    ''' Archivo > Cola de visado opens the visa queue, which lists the case file's document sent to the college today
    ''' (a workflow object of its own, an address in a municipality) and leaves out the one never sent.
    ''' </summary>
    <Test>
    Public Sub ColaDeVisadoListaLosEnviados()
        EnTorneRa(AddressOf ColaDeVisado)
    End Sub

    Public Shared Sub ColaDeVisado()
        Using frm As MDI = Ventana()
            Dim sHoy As String = Date.Today.ToString("yyyy-MM-dd") & " 09:00:00"
            StandInDatabase.Run(Database.Item("DBCentral"),
                "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Expediente_Codigo_Estudio, TITULO, Fecha_Entrada) VALUES (5, '2400005', 'EST-5', 'Vivienda unifamiliar', '" & sHoy & "');" & vbLf &
                "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, Fecha_Entrada, id_objeto_unico_workflow, Id_Visado_Tramite) VALUES (5, 1, 'Proyecto basico', '" & sHoy & "', 50, 0);" & vbLf &
                "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, Fecha_Entrada, id_objeto_unico_workflow, Id_Visado_Tramite) VALUES (5, 2, 'Sin enviar', '" & sHoy & "', 0, 0);" & vbLf &
                "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Ultima_Modificacion_Fecha) VALUES (5, 1, 1, '" & sHoy & "');" & vbLf &
                "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Ultima_Modificacion_Fecha) VALUES (5, 2, 1, '" & sHoy & "');" & vbLf &
                "INSERT INTO DATOS_Domicilios (id_domicilio, id_municipio, calle) VALUES (1, 36057, 'Rua do Principe');" & vbLf &
                "INSERT INTO DATOS_Objetos_Domicilios (id_objeto_con_domicilio, id_domicilio) VALUES (5, 1);" & vbLf)

            Menu(frm, "MenuArchivoColaVisado")

            Dim frmCola As Form = Pestanias(frm).Single()
            Check.AreEqual("SolteVan.TorneRa.ColasTrabajo.FormGestionVisado", frmCola.GetType().FullName, "the visa queue")
            Check.AreEqual(0, s_iMensajes, "no message")
            Check.AreEqual("1", Campo(Of TextBox)(frmCola, "TextoBoxRegistros").Text, "documents waiting")
        End Using
    End Sub

    ''' <summary>An architect, a client (encargante) and his case file sent to the college, as the synchronisation leaves them.</summary>
    Friend Shared Sub ArquitectoEncarganteYExpediente()
        Dim sHoy As String = Date.Today.ToString("yyyy-MM-dd") & " 09:00:00"
        Dim oEntidad As New SolteVan.ComponentesDeServidor.Entidad()
        Dim iArquitecta As Integer = oEntidad.InsertPersona("32000222T", "Berta", "Lois", "Mato", New Date(1970, 5, 1), "M", False, True, False, "", "prueba")
        Dim iEncargante As Integer = oEntidad.InsertPersona("32000333K", "Carlos", "Rial", "Vidal", New Date(1970, 5, 1), "H", False, False, True, "", "prueba")
        StandInDatabase.Run(Database.Item("DBCentral"),
            "INSERT INTO ARQ_Colegiados (id_entidad, id_colegiado, Id_Colegiado_Actual, Id_Tipo_Colegiado, Id_Ultima_Residencia) VALUES (" & iArquitecta & ", 1234, 1234, 1, 1);" & vbLf &
            "INSERT INTO Encargantes (id_encargante, id_tipo) VALUES (" & iEncargante & ", 1);" & vbLf &
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, Expediente_Codigo_Estudio, TITULO, Fecha_Entrada) VALUES (5, '2400005', 'EST-5', 'Vivienda unifamiliar', '" & sHoy & "');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, Fecha_Entrada, id_objeto_unico_workflow, Id_Visado_Tramite, Id_Tipo_Documento_Titulo) VALUES (5, 1, 'Proyecto basico', '" & sHoy & "', 50, 0, 1);" & vbLf &
            "INSERT INTO Documentos_Encargantes (id_encargante, id_expediente, id_documento) VALUES (" & iEncargante & ", 5, 1);" & vbLf &
            "INSERT INTO Documentos_Colegiados (Id_Expediente, Id_Documento, Id_Colegiado) VALUES (5, 1, 1234);" & vbLf &
            "INSERT INTO DATOS_Domicilios (id_domicilio, id_municipio, calle) VALUES (1, 36057, 'Rua do Principe');" & vbLf &
            "INSERT INTO DATOS_Objetos_Domicilios (id_objeto_con_domicilio, id_domicilio) VALUES (5, 1);" & vbLf)
    End Sub

    ''' <summary>Clicks the toolbar's button.</summary>
    Private Shared Sub Boton(ByVal frm As MDI, ByVal iBoton As Integer)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(CType(Miembro(frm, "toolBarMenu"), WinToolbar).ToolbarButtons(iBoton), New Object() {EventArgs.Empty})
        GuiColores.Esperar()
    End Sub

    ''' <summary>
    ''' Buscar > Arquitecto finds the architect by her member number (a digit picks that criterion) and opens her card; she
    ''' has the first start's data: the college as her residence and her states open.
    ''' </summary>
    <Test>
    Public Sub BuscarArquitectoPorNumeroAbreSuFicha()
        EnTorneRa(AddressOf BuscarArquitecto)
    End Sub

    Public Shared Sub BuscarArquitecto()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            ' Her states, open (no end date), as the first start stores them.
            Database.Item("DBCentral").ExecuteQuery(SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertEstatusColegial(1234, Now, Date.MinValue, Constantes.TiposEntidadesCertificadorasReconocidas.TORTAFEN, Nothing, Constantes.TiposEstatusColegial.Alta, "", ""))
            Database.Item("DBCentral").ExecuteQuery(SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertEstatusLaboral(1234, Now, Date.MinValue, Constantes.TiposEstatusLaboral.Ejerciente, "", ""))
            Database.Item("DBCentral").ExecuteQuery(SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertHabilitados(1234, Now, True, "SYSTEM"))
            Menu(frm, "MenuArchivoBuscarArquitecto")
            Buscar(frm, "1234")
            Dim frmFicha As Form = Pestanias(frm).Single()
            Check.AreEqual("SolteVan.TorneRa.Arquitectos.FormFichaArquitecto", frmFicha.GetType().FullName, "the architect's card")
            Check.AreEqual(1234, CInt(frmFicha.GetType().GetProperty("IdColegiado", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmFicha)), "her number")
            Check.AreEqual(0, s_iMensajes, "no error box: " & s_sMensajes)
        End Using
    End Sub

    ''' <summary>
    ''' The architect's card names her kind and states, and its side menu's screens open on them: Estado de habilitación
    ''' opens with no error box, Direcciones takes a new address, Sociedades de arquitectos lists her firms only (by her kind).
    ''' </summary>
    <Test>
    Public Sub FichaArquitectoNombraSusEstadosYAbreSusPantallas()
        EnTorneRa(AddressOf FichaArquitectoPantallas)
    End Sub

    Public Shared Sub FichaArquitectoPantallas()
        Using frm As MDI = Ventana()
            ' Sub Main numbers the local records downwards (the case file's address holds 1).
            Database.Item("DBCentral").Sequences.Ascending = False
            ArquitectoEncarganteYExpediente()
            Database.Item("DBCentral").ExecuteQuery(SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertEstatusColegial(1234, Now, Date.MinValue, Constantes.TiposEntidadesCertificadorasReconocidas.TORTAFEN, Nothing, Constantes.TiposEstatusColegial.Alta, "", ""))
            Database.Item("DBCentral").ExecuteQuery(SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertEstatusLaboral(1234, Now, Date.MinValue, Constantes.TiposEstatusLaboral.Ejerciente, "", ""))
            Database.Item("DBCentral").ExecuteQuery(SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertHabilitados(1234, Now, True, "SYSTEM"))
            ' She is the installation's owner, whose contacts the card edits; her firm and another member's.
            StandInDatabase.Run(Database.Item("DBCentral"),
                "INSERT INTO ARQ_Autorizados (Id_Colegiado, Id_Entidad, EsPropietario) SELECT id_colegiado, id_entidad, 1 FROM ARQ_Colegiados WHERE id_colegiado = 1234;" & vbLf &
                "INSERT INTO ARQ_Sociedades (Id_Colegiado_Sociedad) VALUES (900);" & vbLf &
                "INSERT INTO ARQ_Sociedades (Id_Colegiado_Sociedad) VALUES (901);" & vbLf &
                "INSERT INTO ARQ_SociedadesColegiados (Id_Colegiado_Sociedad, Id_Colegiado, Porcentaje_Participacion, Fecha_Inicial) VALUES (900, 1234, 50, '2020-01-01');" & vbLf &
                "INSERT INTO ARQ_SociedadesColegiados (Id_Colegiado_Sociedad, Id_Colegiado, Porcentaje_Participacion, Fecha_Inicial) VALUES (901, 5678, 50, '2020-01-01');" & vbLf)
            Menu(frm, "MenuArchivoBuscarArquitecto")
            Buscar(frm, "1234")
            Dim frmFicha As Form = Pestanias(frm).Single()
            Check.AreEqual("Arquitecto", Campo(Of Control)(frmFicha, "WinComboBoxTipoColegiado").Text, "her kind")
            Check.AreEqual("Ejerciente", Campo(Of Control)(frmFicha, "WinComboBoxSituacion").Text, "her labour state")
            Check.AreEqual("Alta", Campo(Of Control)(frmFicha, "WinComboBoxEstado").Text, "her college state")
            Dim oClick As MethodInfo = GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim oHabilitado As Timer = CancelaLasFichas()
            oClick.Invoke(frmFicha.GetType().GetProperty("WinMenuEditarEstatusHabilitado", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frmFicha), New Object() {EventArgs.Empty})
            GuiColores.Esperar()
            oHabilitado.Stop()
            ' Direcciones > Nuevo: an address given by hand, of the kind the box offers first (Particular).
            Dim iListadas As Integer
            Dim oDirecciones As New Timer With {.Interval = 200}
            AddHandler oDirecciones.Tick, Sub()
                                              For Each frmAbierto As Form In Application.OpenForms
                                                  If TypeOf frmAbierto Is SolteVan.EvlaRex.FormDirecciones AndAlso frmAbierto.Visible Then
                                                      oDirecciones.Stop()
                                                      Try
                                                          Campo(Of Button)(frmAbierto, "btnNuevo").PerformClick()
                                                          Campo(Of WinComboBox)(frmAbierto, "WinComboProvincia").SelectedValue = 36
                                                          Campo(Of WinComboBox)(frmAbierto, "WinComboMunicipio").SelectedValue = 36057
                                                          Campo(Of Control)(frmAbierto, "WinTextBoxCalle").Text = "Rua do Principe"
                                                          Campo(Of Button)(frmAbierto, "WinButtonAceptar").PerformClick()
                                                          iListadas = Campo(Of ListView)(frmAbierto, "WinListViewDomicilios").Items.Count
                                                      Finally
                                                          frmAbierto.DialogResult = DialogResult.Cancel
                                                      End Try
                                                      Exit For
                                                  End If
                                              Next
                                          End Sub
            oDirecciones.Start()
            oClick.Invoke(frmFicha.GetType().GetProperty("WinMenuEditarDirecciones", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frmFicha), New Object() {EventArgs.Empty})
            GuiColores.Esperar()
            Check.AreEqual(1, iListadas, "her address listed: " & s_sMensajes)
            oClick.Invoke(frmFicha.GetType().GetProperty("WinMenuEditarSociedades", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frmFicha), New Object() {EventArgs.Empty})
            GuiColores.Esperar()
            Check.AreEqual(0, s_iMensajes, "no error box: " & s_sMensajes)
            Dim frmSociedades As Form = Pestanias(frm).Single(Function(f) f.GetType().Name = "FormSociedades")
            Dim oFirmas As DataView = DirectCast(Campo(Of WinDataGrid)(frmSociedades, "GridSociedades").DataSource, DataView)
            Check.AreEqual(1, oFirmas.Count, "her firms")
            Check.AreEqual(900, CInt(oFirmas(0)("Num_soc")), "her firm")
        End Using
    End Sub

    ''' <summary>
    ''' The card's state lists (Estado laboral, Estado colegial, Estado de habilitación) open read-only; a click on each of
    ''' two data rows gives the grid's RowClick the row clicked, and the list stays open with no error box.
    ''' </summary>
    <Test>
    Public Sub FichaArquitectoEstadosDanLaFilaPulsada()
        EnTorneRa(AddressOf FichaArquitectoEstados)
    End Sub

    Public Shared Sub FichaArquitectoEstados()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            ' Two open rows of each state.
            For Each dFecha As Date In {New Date(2020, 1, 2), New Date(2022, 3, 4)}
                Database.Item("DBCentral").ExecuteQuery(SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertEstatusColegial(1234, dFecha, Date.MinValue, Constantes.TiposEntidadesCertificadorasReconocidas.TORTAFEN, Nothing, Constantes.TiposEstatusColegial.Alta, "", ""))
                Database.Item("DBCentral").ExecuteQuery(SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertEstatusLaboral(1234, dFecha, Date.MinValue, Constantes.TiposEstatusLaboral.Ejerciente, "", ""))
                Database.Item("DBCentral").ExecuteQuery(SolteVan.ComponentesDeServidor.Arquitectos.Consultas.dbCmdInsertHabilitados(1234, dFecha, True, "SYSTEM"))
            Next
            Menu(frm, "MenuArchivoBuscarArquitecto")
            Buscar(frm, "1234")
            Dim frmFicha As Form = Pestanias(frm).Single()
            For Each sEntrada As String In {"WinMenuEditarEstatusLaboral", "WinMenuEditarEstatusColegial", "WinMenuEditarEstatusHabilitado"}
                Dim sVisto As String = "no list"
                Dim oLista As New Timer With {.Interval = 200}
                AddHandler oLista.Tick, Sub()
                                            Dim frmLista As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "FormTablesManager" AndAlso f.Visible)
                                            If frmLista Is Nothing Then Return
                                            oLista.Stop()
                                            Try
                                                Dim oGrid As WinDataGrid = Campo(Of WinDataGrid)(frmLista, "oGrid")
                                                Dim dtFilas As DataTable = DirectCast(oGrid.DataSource, DataTable)
                                                Dim oPulsadas As New List(Of DataRow)
                                                AddHandler oGrid.RowClick, Sub(sender, dRow) oPulsadas.Add(dRow)
                                                Dim oVista As DataGridView = oGrid.Controls.OfType(Of DataGridView)().First()
                                                sVisto = ""
                                                For iFila As Integer = 0 To 1
                                                    GetType(DataGridView).GetMethod("OnCellMouseClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oVista, New Object() {New DataGridViewCellMouseEventArgs(1, iFila, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))})
                                                    If oPulsadas.Count <> iFila + 1 OrElse Not oPulsadas(iFila).ItemArray.SequenceEqual(dtFilas.DefaultView(iFila).Row.ItemArray) Then sVisto &= "row " & iFila & " not given;"
                                                Next
                                                If dtFilas.DefaultView.Count <> 2 Then sVisto &= dtFilas.DefaultView.Count & " rows;"
                                                If Not frmLista.Visible Then sVisto &= "list closed;"
                                            Catch ex As Exception
                                                sVisto = ex.ToString()
                                            Finally
                                                frmLista.Close()
                                            End Try
                                        End Sub
                oLista.Start()
                GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmFicha.GetType().GetProperty(sEntrada, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frmFicha), New Object() {EventArgs.Empty})
                GuiColores.Esperar()
                oLista.Dispose()
                Check.AreEqual("", sVisto, sEntrada)
            Next
            Check.AreEqual(0, s_iMensajes, "no error box: " & s_sMensajes)
        End Using
    End Sub

    ''' <summary>
    ''' The toolbar's Encargante and Otros tecnicos buttons open the search panel; the client is found by his surname
    ''' through both and his card opens.
    ''' </summary>
    <Test>
    Public Sub BarraBuscaEncarganteYOtrosTecnicos()
        EnTorneRa(AddressOf BarraEncargante)
    End Sub

    Public Shared Sub BarraEncargante()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            For Each iBoton As Integer In {5, 6}
                Boton(frm, iBoton)
                Buscar(frm, "Rial")
                Dim frmFicha As SolteVan.TorneRa.Entidades.FormFichaPersona = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaPersona).Single()
                Check.AreEqual("32000333K", frmFicha.UcDatosPersona.WinTextBoxNIF.Text, "the client, button " & iBoton)
                Check.AreEqual(0, s_iMensajes, "no message, button " & iBoton)
                CerrarPestanias(frm)
            Next
        End Using
    End Sub

    ''' <summary>Buscar > Persona opens the client's card, whose Ver documentos opens the document she is the client of.</summary>
    <Test>
    Public Sub FichaPersonaVerDocumentosAbreSuDocumento()
        EnTorneRa(AddressOf FichaPersonaVerDocumentos)
    End Sub

    Public Shared Sub FichaPersonaVerDocumentos()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            Menu(frm, "MenuArchivoBuscarPersona")
            Buscar(frm, "Rial")
            VerDocumentos(frm, GetType(SolteVan.EvlaRex.Entidades.FormFichaPersona))
        End Using
    End Sub

    ''' <summary>Buscar > Organismo opens the card of an organism that is the document's client, whose Ver documentos opens it.</summary>
    <Test>
    Public Sub FichaOrganismoVerDocumentosAbreSuDocumento()
        EnTorneRa(AddressOf FichaOrganismoVerDocumentos)
    End Sub

    Public Shared Sub FichaOrganismoVerDocumentos()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            Dim iOrganismo As Integer = New SolteVan.ComponentesDeServidor.Entidad().InsertOrganismo(Nothing, "P3600000A", "Concello de Vigo", 4, "", "prueba")
            StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Documentos_Encargantes (id_encargante, id_expediente, id_documento) VALUES (" & iOrganismo & ", 5, 1);" & vbLf)
            Menu(frm, "MenuArchivoBuscarOrganismo")
            Buscar(frm, "Vigo")
            VerDocumentos(frm, GetType(SolteVan.EvlaRex.Entidades.FormFichaOrganismo))
        End Using
    End Sub

    ''' <summary>
    ''' A new person's card, Editar teléfonos: a phone typed in the new row gets today's date and her id and is saved with its
    ''' type; a second phone of another type, a change of the first and the deletion of the second are kept, and the card lists
    ''' what is left.
    ''' </summary>
    <Test>
    Public Sub FichaPersonaEditaSusTelefonos()
        EnTorneRa(AddressOf FichaPersonaTelefonos)
    End Sub

    Public Shared Sub FichaPersonaTelefonos()
        ' In the culture that start.sh gives the program (it reads dates as day/month/year), in this test's own application domain.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Using frm As MDI = Ventana()
            Database.Item("DBCentral").Sequences.Ascending = False
            Menu(frm, "MenuArchivoNuevoPersona")
            Dim frmPersona As SolteVan.TorneRa.Entidades.FormFichaPersona = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaPersona).Single()
            frmPersona.UcDatosPersona.WinTextBoxNIF.Text = "44556677L"
            frmPersona.UcDatosPersona.WinTextBoxNombre.Text = "Marta"
            frmPersona.UcDatosPersona.WinTextBoxPApellido.Text = "Lopez"
            Campo(Of Button)(frmPersona, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            Dim oMenu As Control = DirectCast(GetType(SolteVan.EvlaRex.Entidades.FormFichaPersona).GetProperty("WinMenuEditarTelefonos", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmPersona), Control)
            Dim sNueva As String = ""
            Dim iTiposVistos As Integer
            Dim bEliminarVisible As Boolean
            EnLaTabla(oMenu, Sub(oGrid)
                                 Escribir(oGrid, 1, "Telefono", "986111222")
                                 oGrid.CurrentCell.MoveTo(1, Columna(oGrid, "Id_Tipo_Telefono"))
                                 Dim oTipos As Syncfusion.Windows.Forms.Grid.GridComboBoxCellRenderer = DirectCast(oGrid.CurrentCell.Renderer, Syncfusion.Windows.Forms.Grid.GridComboBoxCellRenderer)
                                 oTipos.ShowDropDown()
                                 iTiposVistos = oTipos.DropDownContainer.Height \ oTipos.ListBoxPart.ItemHeight
                                 oTipos.CloseDropDown(Syncfusion.Windows.Forms.PopupCloseType.Canceled)
                                 Escribir(oGrid, 1, "Id_Tipo_Telefono", "Particular fijo")
                                 sNueva = Convert.ToString(oGrid(1, Columna(oGrid, "Fecha_Inicial")).CellValue) & " " & Convert.ToString(oGrid(1, Columna(oGrid, "Id_Entidad")).CellValue)
                             End Sub)
            Check.AreEqual(Today.ToString() & " " & frmPersona.IdEntidad, sNueva, "the new row's date and her id")
            Check.AreEqual(7, iTiposVistos, "the phone types dropped down")
            EnLaTabla(oMenu, Sub(oGrid)
                                 Escribir(oGrid, 2, "Telefono", "600111222")
                                 Escribir(oGrid, 2, "Id_Tipo_Telefono", "Particular móvil")
                             End Sub)
            Check.AreEqual("", s_sMensajes, "no message")
            Dim sTelefonos As String = "SELECT group_concat(t.Telefono || ' ' || et.Id_Tipo_Telefono || ' ' || substr(et.Fecha_Inicial, 1, 10) || ' ' || ifnull(substr(et.Fecha_Final, 1, 10), '-'), ', ') FROM DATOS_ENTIDADES_Telefonos t INNER JOIN DATOS_ENTIDADES_Entidades_Telefonos et ON et.Id_Telefono = t.Id_Telefono WHERE et.Id_Entidad = " & frmPersona.IdEntidad
            Dim sHoy As String = Today.ToString("yyyy-MM-dd")
            Check.AreEqual("986111222 1 " & sHoy & " -, 600111222 2 " & sHoy & " -", Escalar(sTelefonos & " ORDER BY t.Id_Telefono DESC"), "both phones and their links")

            ' The first changed, the second deleted.
            EnLaTabla(oMenu, Sub(oGrid)
                                 Escribir(oGrid, Fila(oGrid, "Telefono", "986111222"), "Telefono", "986333444")
                                 oGrid.Selections.Add(Syncfusion.Windows.Forms.Grid.GridRangeInfo.Row(Fila(oGrid, "Telefono", "600111222")))
                                 Dim oEliminar As Button = Campo(Of Button)(oGrid.FindForm(), "btDelete")
                                 bEliminarVisible = oEliminar.Parent.ClientRectangle.Contains(oEliminar.Bounds)
                                 oEliminar.PerformClick()
                                 GuiColores.Esperar()
                             End Sub)
            Check.AreEqual("", s_sMensajes, "no message")
            Check.IsTrue(bEliminarVisible, "Eliminar within its panel")
            Check.AreEqual("986333444 1 " & sHoy & " -, 600111222 2 " & sHoy & " " & sHoy, Escalar(sTelefonos & " ORDER BY t.Id_Telefono DESC"), "the phone changed, the other ended")
            Dim oLista As ListView = Campo(Of ListView)(frmPersona, "WinListViewTelefonos")
            Check.AreEqual("Particular fijo 986333444", String.Join("|", oLista.Items.Cast(Of ListViewItem).Select(Function(o) String.Join(" ", o.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(c) c.Text)))), "the card lists her phone")
        End Using
    End Sub

    ''' <summary>
    ''' A new organism's card, Editar correos electrónicos: a mail typed in the new row is saved with today's date, its type
    ''' and its link to the organism; changed in the box again, the card lists the new mail.
    ''' </summary>
    <Test>
    Public Sub FichaOrganismoEditaSusCorreos()
        EnTorneRa(AddressOf FichaOrganismoCorreos)
    End Sub

    Public Shared Sub FichaOrganismoCorreos()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Using frm As MDI = Ventana()
            Database.Item("DBCentral").Sequences.Ascending = False
            Menu(frm, "MenuArchivoNuevoOrganismo")
            Dim frmOrganismo As SolteVan.TorneRa.Entidades.FormFichaOrganismo = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaOrganismo).Single()
            Campo(Of TextBox)(frmOrganismo, "WinTextBoxNIF").Text = "B12345674"
            Campo(Of TextBox)(frmOrganismo, "WinTextBoxNombre").Text = "Construcciones Vigo"
            Campo(Of WinComboBox)(frmOrganismo, "WinComboBoxTipos").SelectedValue = 4
            Campo(Of Button)(frmOrganismo, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            Dim oMenu As Control = DirectCast(GetType(SolteVan.EvlaRex.Entidades.FormFichaOrganismo).GetProperty("WinMenuEditarMails", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmOrganismo), Control)
            EnLaTabla(oMenu, Sub(oGrid)
                                 Escribir(oGrid, 1, "Mail", "obras@example.org")
                                 Escribir(oGrid, 1, "Id_Tipo_Mail", "Estudio")
                             End Sub)
            Check.AreEqual("", s_sMensajes, "no message")
            Dim sCorreos As String = "SELECT group_concat(m.Mail || ' ' || em.Id_Tipo_Mail || ' ' || substr(em.Fecha_Inicial, 1, 10), ', ') FROM DATOS_ENTIDADES_Mail m INNER JOIN DATOS_ENTIDADES_Entidades_Mail em ON em.Id_Mail = m.Id_Mail WHERE em.Fecha_Final IS NULL AND em.Id_Entidad = " & frmOrganismo.IdEntidad
            Check.AreEqual("obras@example.org 5 " & Today.ToString("yyyy-MM-dd"), Escalar(sCorreos), "the mail and its link")
            EnLaTabla(oMenu, Sub(oGrid) Escribir(oGrid, 1, "Mail", "info@example.org"))
            Check.AreEqual("", s_sMensajes, "no message")
            Check.AreEqual("info@example.org 5 " & Today.ToString("yyyy-MM-dd"), Escalar(sCorreos), "the mail changed")
            Dim oLista As ListView = Campo(Of ListView)(frmOrganismo, "WinListViewMails")
            Check.AreEqual("Estudio info@example.org", String.Join("|", oLista.Items.Cast(Of ListViewItem).Select(Function(o) String.Join(" ", o.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(c) c.Text)))), "the card lists its mail")
        End Using
    End Sub

    ''' <summary>Opens the box with the card's item and, once it shows, runs the edit on its grid and saves.</summary>
    Private Shared Sub EnLaTabla(ByVal oItem As Control, ByVal oEdicion As Action(Of WinDataGrid))
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    Dim frmTabla As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().Name = "FormTablesManager" AndAlso f.Visible)
                                    If frmTabla Is Nothing Then Return
                                    oTimer.Stop()
                                    Dim oGrid As WinDataGrid = frmTabla.Controls.Find("oGrid", True).Cast(Of WinDataGrid).First()
                                    oEdicion(oGrid)
                                    frmTabla.ActiveControl = Campo(Of Button)(frmTabla, "btSave")
                                    Campo(Of Button)(frmTabla, "btSave").PerformClick()
                                End Sub
        oTimer.Start()
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oItem, New Object() {EventArgs.Empty})
        GuiColores.Esperar()
        oTimer.Dispose()
    End Sub

    ''' <summary>The grid column of the table's column.</summary>
    Private Shared Function Columna(ByVal oGrid As WinDataGrid, ByVal sColumna As String) As Integer
        Return DirectCast(oGrid.DataSource, DataTable).Columns(sColumna).Ordinal + 1
    End Function

    ''' <summary>The grid row whose cell of the column shows the text.</summary>
    Private Shared Function Fila(ByVal oGrid As WinDataGrid, ByVal sColumna As String, ByVal sTexto As String) As Integer
        For iFila As Integer = 1 To oGrid.Binder.RecordCount
            If oGrid(iFila, Columna(oGrid, sColumna)).Text = sTexto Then Return iFila
        Next
        Return -1
    End Function

    ''' <summary>Types the text in the row's cell of the column, as a user does, and leaves the cell for the notice's tick.</summary>
    Private Shared Sub Escribir(ByVal oGrid As WinDataGrid, ByVal iFila As Integer, ByVal sColumna As String, ByVal sTexto As String)
        oGrid.CurrentCell.MoveTo(iFila, Columna(oGrid, sColumna))
        oGrid.CurrentCell.BeginEdit()
        oGrid.CurrentCell.Renderer.Control.Text = sTexto
        oGrid.CurrentCell.MoveTo(iFila, Columna(oGrid, "Mandar_Aviso"))
        GuiColores.Esperar()
    End Sub

    Private Shared Function Escalar(ByVal sConsulta As String) As String
        Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand(sConsulta)
            Return Convert.ToString(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))
        End Using
    End Function

    ''' <summary>
    ''' Clicks Ver documentos on the card (its item declared by tFicha): the one document found, case file 2400005's, opens
    ''' in its form (what the form then reads of the test's bare document is not checked here).
    ''' </summary>
    Private Shared Sub VerDocumentos(ByVal frm As MDI, ByVal tFicha As Type)
        Dim frmFicha As Form = Pestanias(frm).Single()
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tFicha.GetProperty("WinMenuVerDocumentos", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmFicha), New Object() {EventArgs.Empty})
        GuiColores.Esperar()
        Dim frmDocumento As Form = Pestanias(frm).SingleOrDefault(Function(f) f.GetType().FullName = "SolteVan.TorneRa.RegistroDocumental.FormDocumento")
        Check.IsTrue(frmDocumento IsNot Nothing, "the document opened: " & s_sMensajes)
        Check.AreEqual(1, CInt(frmDocumento.GetType().GetProperty("IdDocumento").GetValue(frmDocumento)), "case file 2400005's document")
    End Sub

    ''' <summary>
    ''' Editar direcciones on the client's card and Emplazamiento on his case file's card open the address box: Nuevo shows
    ''' its address fields on the box, and in the case file's box a click on the group's check box switches from the
    ''' cadastral reference to entry by hand.
    ''' </summary>
    <Test>
    Public Sub FichasMuestranLosCamposDeSuDireccion()
        EnTorneRa(AddressOf FichasCamposDeDireccion)
    End Sub

    ''' <summary>Whether the screen shows the field where it stands on its form: most of its pixels of its back colour.</summary>
    Private Shared Function EnPantalla(ByVal oCampo As Control) As Boolean
        Dim oRect As Drawing.Rectangle = oCampo.RectangleToScreen(oCampo.ClientRectangle)
        Using oImagen As New Drawing.Bitmap(oRect.Width, oRect.Height), oPantalla As Drawing.Graphics = Drawing.Graphics.FromImage(oImagen)
            oPantalla.CopyFromScreen(oRect.Location, Drawing.Point.Empty, oRect.Size)
            Return Enumerable.Range(0, oRect.Width).Count(Function(x) oImagen.GetPixel(x, oRect.Height \ 2).ToArgb() = oCampo.BackColor.ToArgb()) > oRect.Width \ 2
        End Using
    End Function

    Public Shared Sub FichasCamposDeDireccion()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            Dim oClick As MethodInfo = GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim asVisto As New List(Of String)
            Dim oDirecciones As New Timer With {.Interval = 200}
            AddHandler oDirecciones.Tick, Sub()
                                              For Each frmAbierto As Form In Application.OpenForms
                                                  If TypeOf frmAbierto Is SolteVan.EvlaRex.FormDirecciones AndAlso frmAbierto.Visible Then
                                                      oDirecciones.Stop()
                                                      Try
                                                          Campo(Of Button)(frmAbierto, "btnNuevo").PerformClick()
                                                          GuiColores.Esperar()
                                                          Dim oCalle As Control = Campo(Of Control)(frmAbierto, "WinTextBoxCalle")
                                                          Dim oGrupo As WinCheckGroup = Campo(Of WinCheckGroup)(frmAbierto, "WinGroupDirecciones")
                                                          If oGrupo.CheckVisible Then
                                                              asVisto.Add("by hand " & oCalle.Enabled)
                                                              ' A click on the check box's glyph, at the group's top left: the control there takes it.
                                                              oClick.Invoke(oGrupo.GetChildAtPoint(New Drawing.Point(14, 8)), New Object() {EventArgs.Empty})
                                                              asVisto.Add("by hand " & oCalle.Enabled)
                                                              GuiColores.Esperar()
                                                          End If
                                                          asVisto.Add("Calle on screen " & EnPantalla(oCalle))
                                                      Finally
                                                          frmAbierto.DialogResult = DialogResult.Cancel
                                                      End Try
                                                      Exit For
                                                  End If
                                              Next
                                          End Sub
            For Each sBusqueda As String() In {New String() {"MenuArchivoBuscarPersona", "Rial"}, New String() {"MenuArchivoBuscarExpediente", "2400005"}}
                Menu(frm, sBusqueda(0))
                Buscar(frm, sBusqueda(1))
                Dim frmFicha As Form = Pestanias(frm).Single()
                Dim oItem As Object = If(frmFicha.GetType().GetProperty("WinMenuEditarDirecciones", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(frmFicha), frmFicha.GetType().GetField("WinMenuEditarDirecciones", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(frmFicha))
                oDirecciones.Start()
                oClick.Invoke(oItem, New Object() {EventArgs.Empty})
                GuiColores.Esperar()
                oDirecciones.Stop()
                CerrarPestanias(frm)
            Next
            Check.AreEqual("Calle on screen True|by hand False|by hand True|Calle on screen True", String.Join("|", asVisto))
        End Using
    End Sub

    ''' <summary>
    ''' Alta de encargante, as a new document's save opens it: a person with a phone of the kind offered and the address
    ''' kind of clients is saved as the document's client, found by Buscar > Encargante by his surname and opened with
    ''' his phone and address.
    ''' </summary>
    <Test>
    Public Sub AltaDeEncarganteConTelefonoSeEncuentra()
        EnTorneRa(AddressOf AltaDeEncargante)
    End Sub

    Public Shared Sub AltaDeEncargante()
        Using frm As MDI = Ventana()
            NuevoEncarganteDelExpediente5()
            CerrarPestanias(frm)

            Menu(frm, "MenuArchivoBuscarEncargante")
            Buscar(frm, "Souto")
            Dim frmFicha As SolteVan.TorneRa.Entidades.FormFichaPersona = Pestanias(frm).OfType(Of SolteVan.TorneRa.Entidades.FormFichaPersona).Single()
            Check.AreEqual("32000444L", frmFicha.UcDatosPersona.WinTextBoxNIF.Text, "the client found")
            Check.AreEqual(1, Campo(Of ListView)(frmFicha, "WinListViewTelefonos").Items.Count, "his phone")
            Check.AreEqual(1, Campo(Of ListView)(frmFicha, "WinListViewDomicilios").Items.Count, "his address")
        End Using
    End Sub

    ''' <summary>Case file 2400005's document and its new client Xoan Souto (32000444L), given in Alta de encargante.</summary>
    Private Shared Sub NuevoEncarganteDelExpediente5()
        Database.Item("DBCentral").Sequences.Ascending = False
        StandInDatabase.Run(Database.Item("DBCentral"),
            "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, TITULO) VALUES (5, '2400005', 'Vivienda unifamiliar');" & vbLf &
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, id_objeto_unico_workflow, Id_Visado_Tramite, Id_Tipo_Documento_Titulo) VALUES (5, 1, 'Proyecto basico', 0, 0, 1);" & vbLf)
        Using frmEncargante As New SolteVan.EvlaRex.Entidades.FormFichaEncargante(5, 1, "2400005")
            ' As the document form opens it: its lists in the user's language, then shown.
            frmEncargante.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            frmEncargante.Show()
            GuiColores.Esperar()
            Dim oPersona As Control = Campo(Of Control)(frmEncargante, "ucDatosPersona")
            Campo(Of Control)(oPersona, "WinTextBoxNIF").Text = "32000444L"
            Campo(Of Control)(oPersona, "WinTextBoxNombre").Text = "Xoan"
            Campo(Of Control)(oPersona, "WinTextBoxPApellido").Text = "Souto"
            Dim oArbol As WinComboTree = Campo(Of WinComboTree)(frmEncargante, "WinComboTreeTipo")
            Dim oNodo As TreeNode = oArbol.m_tree.Nodes(0)
            While oNodo.Nodes.Count > 0
                oNodo = oNodo.Nodes(0)
            End While
            oArbol.m_tree.SelectedNode = oNodo
            oArbol.SelectedNode = oNodo
            Campo(Of Control)(frmEncargante, "WinTextBoxCalle").Text = "Rua Nova"
            Campo(Of Control)(frmEncargante, "WinTextBoxCodPostal").Text = "36201"
            Campo(Of WinComboBox)(frmEncargante, "WinComboProvincia").SelectedValue = 36
            Campo(Of WinComboBox)(frmEncargante, "WinComboMunicipio").SelectedValue = 36057
            Campo(Of Control)(frmEncargante, "WinTextBoxTelefono").Text = "986000111"
            Check.AreEqual(1, CInt(Campo(Of WinComboBox)(frmEncargante, "WinComboTipoTelefono").SelectedValue), "a fixed phone of his own, as offered")
            Campo(Of Control)(frmEncargante, "WinTextBoxMail").Text = "xoan@example.org"
            Check.AreEqual(6, CInt(Campo(Of WinComboBox)(frmEncargante, "WinComboTipoMail").SelectedValue), "a mail of his own, as offered")
            Campo(Of Button)(frmEncargante, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual(0, s_iMensajes, "saved with no message: " & s_sMensajes)
        End Using
        Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT p.Apellido1 FROM Documentos_Encargantes de INNER JOIN DATOS_ENTIDADES_Personas p ON p.Id_Entidad = de.Id_Encargante WHERE de.Id_Expediente = 5 AND de.Id_Documento = 1")
            Check.AreEqual("Souto", CStr(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)), "the document's client, a person")
        End Using
    End Sub

    ''' <summary>
    ''' Alta de encargante takes a client of one case file, found by the box's search bar, as the client of another case
    ''' file's document; the same client chosen again for that document gives the code's message.
    ''' </summary>
    <Test>
    Public Sub AltaDeEncarganteEligeUnClienteExistente()
        EnTorneRa(AddressOf EncarganteExistente)
    End Sub

    Public Shared Sub EncarganteExistente()
        Using frm As MDI = Ventana()
            NuevoEncarganteDelExpediente5()
            StandInDatabase.Run(Database.Item("DBCentral"),
                "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, TITULO) VALUES (6, '2400006', 'Garaxe');" & vbLf &
                "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, id_objeto_unico_workflow, Id_Visado_Tramite, Id_Tipo_Documento_Titulo) VALUES (6, 1, 'Proyecto basico', 0, 0, 1);" & vbLf)
            For iVez As Integer = 1 To 2
                Using frmEncargante As New SolteVan.EvlaRex.Entidades.FormFichaEncargante(6, 1, "2400006")
                    frmEncargante.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                    frmEncargante.Show()
                    GuiColores.Esperar()
                    Dim oTexto As Control = Campo(Of Control)(frmEncargante, "textBoxBusqueda")
                    oTexto.Text = "3"
                    oTexto.Text = "32000444L"
                    Campo(Of Button)(frmEncargante, "buttonBuscar").PerformClick()
                    GuiColores.Esperar()
                    Check.AreEqual("Souto", Campo(Of Control)(frmEncargante, "WinTextBoxPApellido").Text, "the client chosen, loaded: " & s_sMensajes)
                    If iVez = 2 Then
                        Check.AreEqual(Generic.Resources.ResourcesPool.GetString("TextEncarganteYaExisteParaDocumento") & "|", s_sMensajes, "already the document's client")
                        Exit For
                    End If
                    Check.AreEqual(0, s_iMensajes, "no message: " & s_sMensajes)
                    Campo(Of Button)(frmEncargante, "WinButtonAceptar").PerformClick()
                    GuiColores.Esperar()
                    Check.AreEqual(0, s_iMensajes, "saved with no message: " & s_sMensajes)
                End Using
            Next
            Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT COUNT(*) FROM Documentos_Encargantes de INNER JOIN DATOS_ENTIDADES_Personas p ON p.Id_Entidad = de.Id_Encargante WHERE p.Apellido1 = 'Souto' AND de.Id_Documento = 1 AND de.Id_Expediente IN (5, 6)")
                Check.AreEqual(2, CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)), "the client of both case files")
            End Using
            Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT COUNT(*) FROM DATOS_Objetos_Domicilios od INNER JOIN DATOS_ENTIDADES_Personas p ON p.Id_Entidad = od.Id_Objeto_Con_Domicilio WHERE p.Apellido1 = 'Souto'")
                Check.AreEqual(1, CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)), "his address kept, not given again")
            End Using
        End Using
    End Sub

    ''' <summary>Buscar > Expediente finds the case file by its code and opens it in its form.</summary>
    <Test>
    Public Sub BuscarExpedientePorCodigoLoAbre()
        EnTorneRa(AddressOf BuscarExpediente)
    End Sub

    Public Shared Sub BuscarExpediente()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            Menu(frm, "MenuArchivoBuscarExpediente")
            Buscar(frm, "2400005")
            Dim frmExpediente As SolteVan.TorneRa.RegistroDocumental.FormExpediente = Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormExpediente).Single()
            Check.AreEqual(5, frmExpediente.IdExpediente, "the case file")
        End Using
    End Sub

    ''' <summary>The start panel's links, by their text.</summary>
    Private Shared Function Enlace(ByVal frm As MDI, ByVal sTexto As String) As Control
        Dim oPila As New Stack(Of Control)
        oPila.Push(frm)
        While oPila.Count > 0
            Dim oControl As Control = oPila.Pop()
            If TypeOf oControl Is WinLinkLabel AndAlso TypeOf oControl.Parent Is PanelInicio AndAlso oControl.Text.StartsWith(sTexto) Then Return oControl
            For Each oHijo As Control In oControl.Controls
                oPila.Push(oHijo)
            Next
        End While
        Throw New Exception("no link " & sTexto)
    End Function

    ''' <summary>
    ''' The start panel's link Nuevo expediente opens a new case file's form; Ventana lists the open tabs and its
    ''' item brings the tab back; Cerrar todo closes them (four, the last one selected) and brings the start panel back;
    ''' Archivo > Salir closes the main window.
    ''' </summary>
    <Test>
    Public Sub InicioVentanaYSalir()
        EnTorneRa(AddressOf InicioVentana)
    End Sub

    Public Shared Sub InicioVentana()
        Dim frm As MDI = Ventana()
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Enlace(frm, "Nuevo expediente"), New Object() {EventArgs.Empty})
        GuiColores.Esperar()
        Dim frmExpediente As SolteVan.TorneRa.RegistroDocumental.FormExpediente = Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormExpediente).Single()
        Check.AreEqual(-1, frmExpediente.IdExpediente, "a new case file")

        Menu(frm, "MenuArchivoNuevoPersona")
        Dim oVentana As MenuItem = DirectCast(Miembro(frm, "MenuVentana"), MenuItem)
        Check.AreEqual(2, oVentana.MenuItems.Count, "a window item for each tab")
        Check.IsTrue(oVentana.MenuItems(1).Checked, "the new person's tab is the current one")
        oVentana.MenuItems(0).PerformClick()
        GuiColores.Esperar()
        Dim oPestanias As TabControl = DirectCast(Miembro(frm, "tabctlpestanias"), TabControl)
        Check.AreEqual(0, oPestanias.SelectedIndex, "the case file's tab selected")
        ' Two tabs more, the last one selected.
        Menu(frm, "MenuArchivoNuevoOrganismo")
        Menu(frm, "MenuArchivoColaVisado")
        Dim oInicio As PanelInicio = frm.Controls.OfType(Of PanelInicio)().Single()
        Check.IsTrue(Not oInicio.Visible, "the start panel under the tabs")

        CerrarPestanias(frm)
        Check.IsTrue(oInicio.Visible, "the start panel back after Cerrar todo")

        Menu(frm, "MenuArchivoSalir")
        Check.IsTrue(frm.IsDisposed, "main window closed")
    End Sub

    ''' <summary>
    ''' Archivo > Explorador de expedientes hides and shows the explorer; in its case-file mode, refreshed, it lists the case
    ''' file saved through Nuevo > Expediente (with its first document's structure) and a double click opens it.
    ''' </summary>
    <Test>
    Public Sub ExploradorListaYAbreElExpediente()
        EnTorneRa(AddressOf Explorador)
    End Sub

    Public Shared Sub Explorador()
        Using frm As MDI = Ventana()
            Dim frmNuevo As SolteVan.TorneRa.RegistroDocumental.FormExpediente = ExpedienteNuevo(frm)
            ' Saved, the new case file asks for its addresses in a modal box: closed as the user's Cancelar.
            Dim oDirecciones As Timer = CancelaLasFichas()
            Campo(Of Button)(frmNuevo, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            oDirecciones.Stop()
            Dim iExpediente As Integer = frmNuevo.IdExpediente
            StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Ultima_Modificacion_Fecha) VALUES (" &
                                iExpediente & ", 1, 1, '" & Date.Today.ToString("yyyy-MM-dd") & " 09:00:00');" & vbLf)
            CerrarPestanias(frm)

            Dim oPanel As Control = DirectCast(Miembro(frm, "WinPanelExplorador"), Control)
            Menu(frm, "MenuVerExplorardorExpedientes")
            Check.IsTrue(Not oPanel.Visible, "explorer hidden")
            Menu(frm, "MenuVerExplorardorExpedientes")
            Check.IsTrue(oPanel.Visible, "explorer shown")
            Dim oExplorador As SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes = ExploradorDeExpedientes(frm)
            AbrirNodo(oExplorador, oExplorador.TreeView.Nodes.Cast(Of TreeNode).Single(Function(oNodo) oNodo.Text.StartsWith("E2600001")))
            Check.AreEqual(iExpediente, Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormExpediente).Single().IdExpediente, "the case file opened")
            Check.AreEqual(0, s_iMensajes, "no message: " & s_sMensajes)
        End Using
    End Sub

    ''' <summary>
    ''' The explorer's Datos técnicos node of a document with stored technical data (its case file > Estructura documental >
    ''' the document > Datos técnicos), double-clicked: the technical data screen of that case file and document opens with
    ''' the stored PEM, with no message.
    ''' </summary>
    <Test>
    Public Sub ExploradorAbreLosDatosTecnicosDelDocumento()
        EnTorneRa(AddressOf ExploradorDatosTecnicos)
    End Sub

    Public Shared Sub ExploradorDatosTecnicos()
        Using frm As MDI = Ventana()
            ' The PEM stored as the card's technical data screen saves it.
            GuardaDatosTecnicosDesdeLaFicha(frm)
            CerrarPestanias(frm)
            ' Its delivery's structure, which the explorer lists the case file by.
            StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Tipo_Estructura, Titulo, Envio_Completo, Ultima_Modificacion_Fecha) VALUES (5, 1, 1, 5, 'ENTREGA', 0, '" &
                                Date.Today.ToString("yyyy-MM-dd") & " 09:00:00');" & vbLf & "INSERT INTO CARPETAS (Id_Expediente, Id_Carpeta) VALUES (5, 1);" & vbLf & "UPDATE Documentos SET Id_Carpeta = 1 WHERE Id_Expediente = 5;" & vbLf)
            Dim oExplorador As SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes = ExploradorDeExpedientes(frm)
            Dim oNodo As TreeNode = oExplorador.TreeView.Nodes.Cast(Of TreeNode).Single(Function(o) o.Text.StartsWith("2400005"))
            ' Each node, selected as the user opens it, lists its children.
            For Each sHijo As String In New String() {"Estructura", "1", "Datos"}
                oExplorador.TreeView.SelectedNode = oNodo
                GuiColores.Esperar()
                oNodo = oNodo.Nodes.Cast(Of TreeNode).First(Function(o) o.Text.StartsWith(sHijo))
            Next
            AbrirNodo(oExplorador, oNodo)
            Dim frmTecnicos As SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicos = Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicos).Single()
            Check.AreEqual("5|1|2400005,1", frmTecnicos.IdExpediente & "|" & frmTecnicos.IdDocumento & "|" & frmTecnicos.ExpedienteCodigo, "the case file's document and its code")
            Check.AreEqual(150000.0, CDbl(Campo(Of Control)(frmTecnicos, "txtPEM").Text), "the stored PEM shown")
            Check.AreEqual(0, s_iMensajes, "no message: " & s_sMensajes)
        End Using
    End Sub

    ''' <summary>
    ''' The start panel's Últimos documentos lists, once a synchronisation has run, the case file's document; a click on it,
    ''' or Enter, opens the case file's document structure.
    ''' </summary>
    <Test>
    Public Sub UltimosDocumentosAbreLaEstructura()
        EnTorneRa(AddressOf UltimosDocumentos)
    End Sub

    Public Shared Sub UltimosDocumentos()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            ' The document's folder and structure, as its saving leaves them.
            StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Tipo_Estructura, Titulo, Envio_Completo, Ultima_Modificacion_Fecha) VALUES (5, 1, 1, 5, 'ENTREGA', 0, '" &
                                Date.Today.ToString("yyyy-MM-dd") & " 09:00:00');" & vbLf & "INSERT INTO CARPETAS (Id_Expediente, Id_Carpeta) VALUES (5, 1);" & vbLf &
                                "UPDATE Documentos SET Id_Carpeta = 1, EnvioCompleto = 0, Id_Tipo_Trabajo = 1, Id_Tratamiento_Formato = 1 WHERE Id_Expediente = 5;" & vbLf &
                                "UPDATE Documentos_Colegiados SET Firma = 1 WHERE Id_Expediente = 5;" & vbLf)
            ' What the main window does after Enviar/Recibir: the start panel shows the recent documents.
            EstructuraDesdeUltimosDocumentos(frm)
            ' The document's node opens: its structure is read into it.
            Dim oArbol As TreeView = DirectCast(Pestanias(frm).Single(), SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumental).treeEstructura
            oArbol.SelectedNode = oArbol.Nodes(0)
            GuiColores.Esperar()
            oArbol.SelectedNode = oArbol.Nodes(0).Nodes(0)
            GuiColores.Esperar()
            Check.AreEqual(0, s_iMensajes, "no message: " & s_sMensajes)
            ' Enter on the recent document, selected again once the tabs are closed, opens its structure once.
            CerrarPestanias(frm)
            Dim oPanel As PanelInicio = frm.Controls.OfType(Of PanelInicio)().Single()
            Dim iAbiertos As Integer
            AddHandler oPanel.FormShow, Sub(f, b) iAbiertos += 1
            Dim oLista As ListView = Campo(Of ListView)(oPanel, "WinListViewDocumentos")
            oLista.Items(0).Selected = True
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oLista, New Object() {New KeyEventArgs(Keys.Enter)})
            GuiColores.Esperar()
            Check.AreEqual(1, iAbiertos, "forms opened by Enter")
            Check.AreEqual(1, Pestanias(frm).Count, "the structure's tab")
        End Using
    End Sub

    ''' <summary>
    ''' From the start panel's recent document, its structure's Ir al documento opens the document's card in the main window,
    ''' and there the card's Ir al expediente and Datos técnicos open the case file's card and the technical data screen.
    ''' </summary>
    <Test>
    Public Sub UltimosDocumentosIrAlDocumentoAbreLasPantallasDeSuFicha()
        EnTorneRa(AddressOf FichaDesdeLaEstructura)
    End Sub

    Public Shared Sub FichaDesdeLaEstructura()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            ' The document's folder (named, as the card lists it) and structure, as its saving leaves them.
            StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Tipo_Estructura, Titulo, Envio_Completo, Ultima_Modificacion_Fecha) VALUES (5, 1, 1, 5, 'ENTREGA', 0, '" &
                                Date.Today.ToString("yyyy-MM-dd") & " 09:00:00');" & vbLf & "INSERT INTO CARPETAS (Id_Expediente, Id_Carpeta, Descripcion) VALUES (5, 1, 'Proyecto');" & vbLf &
                                "UPDATE Documentos SET Id_Carpeta = 1, EnvioCompleto = 0, Id_Tipo_Trabajo = 1, Id_Tratamiento_Formato = 1 WHERE Id_Expediente = 5;" & vbLf &
                                "UPDATE Documentos_Colegiados SET Firma = 1 WHERE Id_Expediente = 5;" & vbLf)
            Dim frmEstructura As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental = EstructuraDesdeUltimosDocumentos(frm)
            frmEstructura.treeEstructura.SelectedNode = frmEstructura.treeEstructura.Nodes(0)
            GuiColores.Esperar()
            frmEstructura.treeEstructura.SelectedNode = frmEstructura.treeEstructura.Nodes(0).Nodes(0)
            GuiColores.Esperar()
            frmEstructura.m_MenuIrADocumento_Click(Nothing, EventArgs.Empty)
            GuiColores.Esperar()
            Dim frmFicha As Form = Pestanias(frm).Last()
            Check.AreEqual("SolteVan.TorneRa.RegistroDocumental.FormDocumento", frmFicha.GetType().FullName, "the document's card")
            Check.AreEqual("SolteVan.TorneRa.RegistroDocumental.FormExpediente", DesdeLaFicha(frm, frmFicha, "MenuMostrarExpediente").GetType().FullName, "the case file's card")
            Check.AreEqual("SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicos", DesdeLaFicha(frm, frmFicha, "MenuMuestraDatosTecnicos").GetType().FullName, "the technical data screen")
            Check.AreEqual(4, Pestanias(frm).Count, "each in a tab of its own")
        End Using
    End Sub

    ''' <summary>The start panel as the main window shows it after Enviar/Recibir, and its one recent document clicked: the case file's structure that opens.</summary>
    Private Shared Function EstructuraDesdeUltimosDocumentos(ByVal frm As MDI) As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental
        Dim oCodigo As Object = GetType(MDI).GetField("m_oMDI", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
        oCodigo.GetType().GetMethod("MuestraPanelInicioExploradorTrasEnviarRecibir", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, Nothing)
        GuiColores.Esperar()
        Dim oLista As ListView = Campo(Of ListView)(frm.Controls.OfType(Of PanelInicio)().Single(), "WinListViewDocumentos")
        Check.AreEqual(1, oLista.Items.Count, "the document listed")
        oLista.Items(0).Selected = True
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oLista, New Object() {EventArgs.Empty})
        GuiColores.Esperar()
        Check.AreEqual("SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental", Pestanias(frm).Single().GetType().FullName, "the case file's structure")
        Return DirectCast(Pestanias(frm).Single(), SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental)
    End Function

    ''' <summary>A one-page PDF, "Memoria", at the path given.</summary>
    Private Shared Sub EscribePdf(ByVal sRuta As String)
        Using fs As New FileStream(sRuta, FileMode.Create)
            Dim oPdf As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4)
            iTextSharp.text.pdf.PdfWriter.GetInstance(oPdf, fs)
            oPdf.Open()
            oPdf.Add(New iTextSharp.text.Paragraph("Memoria"))
            oPdf.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Añadir fichero on a basic folder of the document's structure (032 AnhadirFichero_Click, what follows the file dialog)
    ''' and the save that 023's m_MenuAniadirFichero_Click runs after it (buttonGuardar_Click(Agregar)): the folder is stored
    ''' in the document's open delivery with its file (by its name), and the file is copied to the documents' folder.
    ''' </summary>
    <Test>
    Public Sub GuardarEstructuraAlmacenaLaCarpetaNueva()
        EnTorneRa(AddressOf GuardarEstructura)
    End Sub

    Public Shared Sub GuardarEstructura()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Tipo_Estructura, Titulo, Envio_Completo, Ultima_Modificacion_Fecha) VALUES (5, 1, 900, 5, 'ENTREGA', 0, '" &
                                Date.Today.ToString("yyyy-MM-dd") & " 09:00:00');" & vbLf & "INSERT INTO CARPETAS (Id_Expediente, Id_Carpeta) VALUES (5, 1);" & vbLf &
                                "UPDATE Documentos SET Id_Carpeta = 1, EnvioCompleto = 0, Id_Tipo_Trabajo = 1, Id_Tratamiento_Formato = 2 WHERE Id_Expediente = 5;" & vbLf &
                                "UPDATE Documentos_Colegiados SET Firma = 1 WHERE Id_Expediente = 5;" & vbLf)
            Dim frmEstructura As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental = EstructuraDesdeUltimosDocumentos(frm)
            Dim oArbol As TreeView = frmEstructura.treeEstructura
            oArbol.SelectedNode = oArbol.Nodes(0)
            GuiColores.Esperar()
            oArbol.SelectedNode = oArbol.Nodes(0).Nodes(0)
            GuiColores.Esperar()
            Dim oMemoria As TreeNode = oArbol.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Memoria")
            oArbol.SelectedNode = oMemoria
            GuiColores.Esperar()
            Dim sPdf As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "memoria.pdf")
            Directory.CreateDirectory(Path.GetDirectoryName(sPdf))
            EscribePdf(sPdf)
            ' The ordering notice (a modal box) is closed as the user does.
            Dim oAviso As Timer = CancelaLasFichas()
            Dim oCodigo As Object = GetType(SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumental).GetField("m_oFrmCode", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmEstructura)
            Check.IsTrue(CBool(oCodigo.GetType().GetMethod("AnhadirFichero_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, New Object() {1, New String() {sPdf}, oMemoria})), "the file added")
            oAviso.Stop()
            Dim oHijo As Object = GetType(SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental).GetField("m_oFormCodeHijo", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmEstructura)
            Check.IsTrue(CBool(oHijo.GetType().GetMethod("buttonGuardar_Click", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {GetType(Constantes.TiposAcciones)}, Nothing).Invoke(oHijo, New Object() {Constantes.TiposAcciones.Agregar})), "the structure saved")
            Dim oDb As DBProvider = Database.Item("DBCentral")
            Dim dSet As New DataSet()
            oDb.GetDataSetFromQuery(oDb.NewCommand("SELECT f.Id_Estructura, c.Titulo FROM Estructura_Documental f INNER JOIN Estructura_Documental c ON c.Id_Estructura = f.Id_Estructura_Padre " &
                                                   "WHERE f.Id_Expediente = 5 AND f.Titulo = 'memoria.pdf' AND f.Id_Tipo_Estructura = 4 AND c.Id_Estructura_Padre = 900"), dSet, "Archivo")
            Check.AreEqual("Memoria", CStr(dSet.Tables("Archivo").Rows(0)("Titulo")), "the file stored in its folder of the delivery")
            Dim sCopia As String = System.Configuration.ConfigurationManager.AppSettings("RemoteDocStructPath") & "\" &
                New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental().DameRutaDeFichero(5, 1, CInt(dSet.Tables("Archivo").Rows(0)("Id_Estructura"))) & "memoria.pdf"
            Check.IsTrue(File.Exists(sCopia), "the file copied to " & sCopia)
            ' The file's record (the digital document's file, which Enviar/Recibir sends), at the copy's route.
            Using dbCmd As IDbCommand = oDb.NewCommand("SELECT a.Ruta FROM Archivos a INNER JOIN Estructura_Documental_Archivos e ON e.Id_Archivo = a.Id_Archivo WHERE e.Id_Estructura = " & CInt(dSet.Tables("Archivo").Rows(0)("Id_Estructura")))
                Check.AreEqual(sCopia.Substring(System.Configuration.ConfigurationManager.AppSettings("RemoteDocStructPath").Length + 1), CStr(oDb.GetScalarFromQuery(dbCmd)), "the file's record")
            End Using
            File.Delete(sCopia)
            Check.AreEqual(0, s_iMensajes, "no message: " & s_sMensajes)
        End Using
    End Sub

    ''' <summary>
    ''' The case file's digital document with its open delivery, its folder Memoria and memoria.pdf in it (as saving leaves
    ''' them, the file in the documents' folder), its structure opened from the start panel, expanded, the document's node selected.
    ''' </summary>
    Private Shared Function EstructuraConMemoria(ByVal frm As MDI) As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental
        ArquitectoEncarganteYExpediente()
        StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO CARPETAS (Id_Expediente, Id_Carpeta) VALUES (5, 1);" & vbLf &
            "UPDATE Documentos SET Id_Carpeta = 1, EnvioCompleto = 0, Id_Tipo_Trabajo = 1, Id_Tratamiento_Formato = 2 WHERE Id_Expediente = 5;" & vbLf &
            "UPDATE Documentos_Colegiados SET Firma = 1, Porcentaje = 100 WHERE Id_Expediente = 5;" & vbLf &
            "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Tipo_Estructura, Titulo, Envio_Completo, Fecha_Inicial) VALUES (5, 1, 1, 5, 'ENTREGA', 0, '2024-03-01 09:00:00');" & vbLf &
            "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Envio_Completo, Id_Documentacion, Id_Grupo_Documental, Fecha_Inicial) VALUES (5, 1, 2, 1, 2, 'Memoria', 0, 1, 205, '2024-03-01 09:00:00');" & vbLf &
            "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Envio_Completo, Id_Documentacion, Id_Grupo_Documental, Fecha_Inicial) VALUES (5, 1, 3, 2, 4, 'memoria.pdf', 0, 1, 205, '2024-03-01 09:00:00');" & vbLf &
            "INSERT INTO Archivos (Id_Archivo, Ruta, Id_Estado_Informatico, Id_Tipo_Archivo) VALUES (1, '2400005\1\ENTREGA\Memoria\memoria.pdf', 0, 1);" & vbLf &
            "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo) VALUES (3, 1);" & vbLf)
        Dim sFichero As String = Path.Combine(Configuration.ConfigurationManager.AppSettings("RemoteDocStructPath"), "2400005", "1", "ENTREGA", "Memoria", "memoria.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(sFichero))
        EscribePdf(sFichero)
        Dim frmEstructura As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental = EstructuraDesdeUltimosDocumentos(frm)
        frmEstructura.treeEstructura.SelectedNode = frmEstructura.treeEstructura.Nodes(0)
        GuiColores.Esperar()
        frmEstructura.treeEstructura.SelectedNode = frmEstructura.treeEstructura.Nodes(0).Nodes(0)
        GuiColores.Esperar()
        frmEstructura.treeEstructura.Nodes(0).Nodes(0).ExpandAll()
        Return frmEstructura
    End Function

    ''' <summary>
    ''' Comunicaciones visado on the document's node (the side menu's item): the box lists the motives of a communication
    ''' by their names; a motive ticked, a text typed and Aceptar store them, and the box opened again shows both. Visado urgente's
    ''' box likewise, with the urgent visa's motive ticked.
    ''' </summary>
    <Test>
    Public Sub ComunicacionesVisadoGuardaMotivoYTexto()
        EnTorneRa(AddressOf ComunicacionesVisado)
    End Sub

    Public Shared Sub ComunicacionesVisado()
        Using frm As MDI = Ventana()
            Dim frmEstructura As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental = EstructuraConMemoria(frm)
            Dim asVisto As New List(Of String)
            Using oCaja As New Timer With {.Interval = 200}
                AddHandler oCaja.Tick, Sub()
                                           Dim frmCaja As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "FormComunicacionesVisado")
                                           If frmCaja Is Nothing Then Return
                                           Dim oMotivos As CheckedListBox = Campo(Of CheckedListBox)(frmCaja, "checkedListMotivos")
                                           ' The editor shown: the communication's, or in the urgent box the urgent visa's.
                                           Dim oTexto As TextBox = Campo(Of TextBox)(Campo(Of Control)(frmCaja, If(asVisto.Count < 2, "UCHtmlEditTextoComunicacionArchivo", "UCHtmlEditTextoComunicacionVisadoUrgente")), "HtmlEditorControl")
                                           asVisto.Add(String.Join(",", oMotivos.Items.Cast(Of DataRowView).Select(Function(r) CStr(r("Nombre")))) & "|" &
                                                       String.Join(",", oMotivos.CheckedIndices.Cast(Of Integer)) & "|" & oTexto.Text)
                                           ' The first time in each box a motive is ticked (the urgent box ticks its own), a text typed and Aceptar pressed; else Cancelar.
                                           If asVisto.Count Mod 2 = 1 AndAlso oMotivos.Items.Count > 0 Then
                                               oMotivos.SetItemChecked(oMotivos.Items.Count \ 2, True)
                                               oTexto.Text = "<html><body>Se cambian los planos</body></html>"
                                               Campo(Of Button)(frmCaja, "btnAceptar").PerformClick()
                                           End If
                                           If frmCaja.Visible Then frmCaja.DialogResult = DialogResult.Cancel
                                       End Sub
                oCaja.Start()
                ' Comunicaciones visado twice, then Visado urgente twice.
                For Each oMenu As Control In New Control() {frmEstructura.m_oMenuComunicacionesVisado, frmEstructura.m_oMenuComunicacionesVisado, frmEstructura.m_MenuVisadoUrgente, frmEstructura.m_MenuVisadoUrgente}
                    GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oMenu, New Object() {EventArgs.Empty})
                    GuiColores.Esperar()
                Next
            End Using
            Check.AreEqual("Subsanación de deficiencias,Modificación de documentación,Aclaración técnica||", asVisto(0), "the box as it first opens")
            Check.AreEqual("Subsanación de deficiencias,Modificación de documentación,Aclaración técnica|1|<html><body>Se cambian los planos</body></html>", asVisto(1), "the box opened again")
            ' The urgent box lists the urgent motive, ticked; its saved text shows again.
            Check.AreEqual("Visado urgente|0||Visado urgente|0|<html><body>Se cambian los planos</body></html>", asVisto(2) & "|" & asVisto(3), "the urgent box, opened twice")
            Check.AreEqual(0, s_iMensajes, "no message: " & s_sMensajes)
        End Using
    End Sub

    ''' <summary>
    ''' Exportar a disco of the document with its open delivery (032's export at its folders' level, the folder that the dialog
    ''' chose): the delivery's files are copied under the case file's and the document's folders, each in its folder.
    ''' </summary>
    <Test>
    Public Sub ExportarADiscoEscribeLosFicherosDelDocumento()
        EnTorneRa(AddressOf ExportarADisco)
    End Sub

    Public Shared Sub ExportarADisco()
        Using frm As MDI = Ventana()
            Dim frmEstructura As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental = EstructuraConMemoria(frm)
            Dim sDestino As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "Exportado-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(sDestino)
            Dim oCodigo As Object = GetType(SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumental).GetField("m_oFrmCode", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmEstructura)
            oCodigo.GetType().GetMethod("ExportarEstructuraDocADisco", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, New Object() {5, 1, sDestino, CByte(1)})
            Check.IsTrue(File.Exists(Path.Combine(sDestino, "Exp_2400005", "1", "Memoria", "memoria.pdf")), "the file exported: " & String.Join(", ", Directory.GetFiles(sDestino, "*", SearchOption.AllDirectories)))
            Directory.Delete(sDestino, True)
        End Using
    End Sub

    ''' <summary>
    ''' Exportar a disco's Compendio del documento on the document's node (032's m_MenuExportarADiscoGenerandoCompendio_Click,
    ''' the folder dialog answered with a folder): the document's PDF is written under the case file's folder in the chosen one.
    ''' </summary>
    <Test>
    Public Sub ExportarCompendioDelNodoDelDocumentoEscribeSuPdf()
        EnTorneRa(AddressOf ExportarCompendio)
    End Sub

    Public Shared Sub ExportarCompendio()
        Using frm As MDI = Ventana()
            Dim frmEstructura As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental = EstructuraConMemoria(frm)
            Dim sDestino As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "Compendio-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(sDestino)
            Dim oCodigo As Object = GetType(SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumental).GetField("m_oFrmCode", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmEstructura)
            Using oCarpeta As New Timer With {.Interval = 200}
                AddHandler oCarpeta.Tick, Sub()
                                              Dim frmDialogo As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "DialogForm")
                                              If frmDialogo Is Nothing Then Return
                                              oCarpeta.Stop()
                                              Dim oDialogo As FolderBrowserDialog = CType(frmDialogo.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmDialogo), FolderBrowserDialog)
                                              oDialogo.SelectedPath = sDestino
                                              CType(GetType(FolderBrowserDialog).GetField("okButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oDialogo), Button).PerformClick()
                                          End Sub
                oCarpeta.Start()
                oCodigo.GetType().GetMethod("m_MenuExportarADiscoGenerandoCompendio_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, New Object() {False})
            End Using
            Check.AreEqual(1, Directory.GetFiles(Path.Combine(sDestino, "Exp_2400005"), "*.pdf", SearchOption.AllDirectories).Length, "the compendium written: " & String.Join(", ", Directory.GetFiles(sDestino, "*", SearchOption.AllDirectories)) & " " & s_sMensajes)
            Directory.Delete(sDestino, True)
        End Using
    End Sub

    ''' <summary>
    ''' Sustituir fichero on a file of the open delivery (032's replacement, what follows the file dialog, and the save that
    ''' 023's m_MenuSustituirFichero_Click runs after it): the new file takes the old one's place in its folder, in the tree
    ''' and in the structure stored.
    ''' </summary>
    <Test>
    Public Sub SustituirFicheroPoneElNuevoEnSuLugar()
        EnTorneRa(AddressOf SustituirFichero)
    End Sub

    Public Shared Sub SustituirFichero()
        Using frm As MDI = Ventana()
            ' Sub Main numbers the local records downwards, until a synchronisation gives them the college's ids.
            Database.Item("DBCentral").Sequences.Ascending = False
            ArquitectoEncarganteYExpediente()
            StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Tipo_Estructura, Titulo, Envio_Completo, Ultima_Modificacion_Fecha) VALUES (5, 1, 900, 5, 'ENTREGA', 0, '" &
                                Date.Today.ToString("yyyy-MM-dd") & " 09:00:00');" & vbLf & "INSERT INTO CARPETAS (Id_Expediente, Id_Carpeta) VALUES (5, 1);" & vbLf &
                                "UPDATE Documentos SET Id_Carpeta = 1, EnvioCompleto = 0, Id_Tipo_Trabajo = 1, Id_Tratamiento_Formato = 2 WHERE Id_Expediente = 5;" & vbLf &
                                "UPDATE Documentos_Colegiados SET Firma = 1 WHERE Id_Expediente = 5;" & vbLf)
            Dim frmEstructura As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental = EstructuraDesdeUltimosDocumentos(frm)
            frmEstructura.treeEstructura.SelectedNode = frmEstructura.treeEstructura.Nodes(0)
            GuiColores.Esperar()
            frmEstructura.treeEstructura.SelectedNode = frmEstructura.treeEstructura.Nodes(0).Nodes(0)
            GuiColores.Esperar()
            Dim oMemoria As TreeNode = frmEstructura.treeEstructura.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Memoria")
            frmEstructura.treeEstructura.SelectedNode = oMemoria
            GuiColores.Esperar()
            ' memoria.pdf added to the folder (Añadir fichero, its ordering notice closed) and saved, then selected.
            Dim oCodigo As Object = GetType(SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumental).GetField("m_oFrmCode", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmEstructura)
            Dim oHijo As Object = GetType(SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental).GetField("m_oFormCodeHijo", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmEstructura)
            Dim oGuardar As MethodInfo = oHijo.GetType().GetMethod("buttonGuardar_Click", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {GetType(Constantes.TiposAcciones)}, Nothing)
            Dim sMemoria As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "memoria.pdf")
            Directory.CreateDirectory(Path.GetDirectoryName(sMemoria))
            EscribePdf(sMemoria)
            Dim oAviso As Timer = CancelaLasFichas()
            oCodigo.GetType().GetMethod("AnhadirFichero_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, New Object() {1, New String() {sMemoria}, oMemoria})
            oAviso.Stop()
            Check.IsTrue(CBool(oGuardar.Invoke(oHijo, New Object() {Constantes.TiposAcciones.Agregar})), "the file added")
            frmEstructura.treeEstructura.SelectedNode = oMemoria.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "memoria.pdf")
            GuiColores.Esperar()
            Dim sPdf As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "memoria2.pdf")
            Directory.CreateDirectory(Path.GetDirectoryName(sPdf))
            EscribePdf(sPdf)
            Check.IsTrue(CBool(oCodigo.GetType().GetMethod("SustituirFichero_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, New Object() {1, New String() {sPdf}})), "the file replaced: " & s_sMensajes)
            Check.IsTrue(CBool(oGuardar.Invoke(oHijo, New Object() {Constantes.TiposAcciones.Sustituir})), "the structure saved")
            Check.AreEqual("memoria2.pdf", String.Join(",", oMemoria.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text)), "the folder's files in the tree")
            Dim oDb As DBProvider = Database.Item("DBCentral")
            Dim dSet As New DataSet()
            oDb.GetDataSetFromQuery(oDb.NewCommand("SELECT f.Titulo FROM Estructura_Documental f INNER JOIN Estructura_Documental c ON c.Id_Estructura = f.Id_Estructura_Padre WHERE f.Id_Expediente = 5 AND c.Titulo = 'Memoria' AND c.Id_Estructura_Padre = 900 AND f.Fecha_Final IS NULL"), dSet, "Ficheros")
            Check.AreEqual("memoria2.pdf", String.Join(",", dSet.Tables("Ficheros").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Titulo")))), "the folder's files stored")
            Check.AreEqual(0, s_iMensajes, "no message: " & s_sMensajes)
        End Using
    End Sub

    ''' <summary>
    ''' A new document of the case file (MDICode.MenuNuevoDocumento, TorneRa's own document form), its title picked and saved,
    ''' is stored in the digital format (the one whose added files get their record, so that Enviar/Recibir sends them).
    ''' </summary>
    <Test>
    Public Sub NuevoDocumentoSeGuardaDigital()
        EnTorneRa(AddressOf NuevoDocumentoDigital)
    End Sub

    Public Shared Sub NuevoDocumentoDigital()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            StandInDatabase.Run(Database.Item("DBCentral"), "UPDATE Expedientes SET Expediente_Codigo_Archivo = '2400005' WHERE Id_Expediente = 5;" & vbLf)
            Dim oCodigo As Object = GetType(MDI).GetField("m_oMDI", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
            oCodigo.GetType().GetMethod("MenuNuevoDocumento", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, New Object() {5})
            GuiColores.Esperar()
            Dim frmDocumento As SolteVan.TorneRa.RegistroDocumental.FormDocumento = Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormDocumento).Single()
            Campo(Of WinComboBox)(frmDocumento, "comboTitulo").SelectedValue = 1
            Campo(Of CheckBox)(frmDocumento, "CheckBoxNuevoDocumento").Checked = True
            ' Saved, the document asks for its members in a modal box: closed as the user's Cancelar.
            Dim oFicha As Timer = CancelaLasFichas()
            Campo(Of Button)(frmDocumento, "ButtonGuardar").PerformClick()
            GuiColores.Esperar()
            oFicha.Stop()
            Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT Id_Tratamiento_Formato FROM Documentos WHERE Id_Expediente = 5 AND Id_Documento = " & frmDocumento.IdDocumento)
                Check.AreEqual(CInt(RegistroDocumental.Constantes.TratamientoFormatoDocumento.Digital), CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)), "the new document's format")
            End Using
            Check.AreEqual(0, s_iMensajes, "no message: " & s_sMensajes)
        End Using
    End Sub

    ''' <summary>Version 9's step, on a file that has the storage column and lacks Antecedente: the Antecedente column is added.</summary>
    <Test>
    Public Sub ActualizacionConAlmacenYaPresenteAnadeAntecedente()
        EnTorneRa(AddressOf AnadeAntecedente)
    End Sub

    Public Shared Sub AnadeAntecedente()
        StandInDatabase.Run(StandInDatabase.Create("DBCentral"), "ALTER TABLE Expedientes DROP COLUMN Antecedente;" & vbLf)
        GetType(Actualizaciones).GetMethod("InsertarColumnasAntecedenteYAlmacen", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New Actualizaciones(True), Nothing)
        Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT COUNT(Antecedente) FROM Expedientes")
            Check.AreEqual(0, CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)), "the Antecedente column")
        End Using
    End Sub

    ''' <summary>
    ''' After the version update's step that copies App.config's IntroduccionDatosTecnicosNuevoDocumento and
    ''' IntroduccionDatosEconomicosNuevoDocumento into the local preferences (as Restaurar and Administración's version
    ''' update run it), a new document's Alta de colegiado, ended with Continuar, goes on to its Alta de encargante.
    ''' </summary>
    <Test>
    Public Sub NuevoDocumentoTrasActualizarVersionPideSusEncargantes()
        EnTorneRa(AddressOf NuevoDocumentoTrasActualizarVersion)
    End Sub

    Public Shared Sub NuevoDocumentoTrasActualizarVersion()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            StandInDatabase.Run(Database.Item("DBCentral"), "UPDATE Expedientes SET Expediente_Codigo_Archivo = '2400005' WHERE Id_Expediente = 5;" & vbLf)
            GetType(Actualizaciones).GetMethod("CreaPreferenciasIntroduccionDatosTecnicosEconomicos", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New Actualizaciones(True), Nothing)
            Check.AreEqual("0|0", Utilidades.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento") & "|" & Utilidades.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento"), "the values the step copied")
            Dim oCodigo As Object = GetType(MDI).GetField("m_oMDI", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
            oCodigo.GetType().GetMethod("MenuNuevoDocumento", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, New Object() {5})
            GuiColores.Esperar()
            Dim frmDocumento As SolteVan.TorneRa.RegistroDocumental.FormDocumento = Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormDocumento).Single()
            Campo(Of WinComboBox)(frmDocumento, "comboTitulo").SelectedValue = 1
            Campo(Of CheckBox)(frmDocumento, "CheckBoxNuevoDocumento").Checked = True
            ' The member's box is ended with its Continuar (asked whether to go on with no member: Yes); the client's box is noted and cancelled.
            Dim asCajas As New List(Of String)
            Using oCajas As New Timer With {.Interval = 200}
                AddHandler oCajas.Tick, Sub()
                                            Dim frmCaja As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso Not TypeOf f Is WinMsgForm)
                                            If frmCaja Is Nothing OrElse (asCajas.Count > 0 AndAlso asCajas(asCajas.Count - 1) = frmCaja.GetType().Name) Then Return
                                            asCajas.Add(frmCaja.GetType().Name)
                                            If TypeOf frmCaja Is SolteVan.EvlaRex.RegistroDocumental.FormFichaColegiadosDocumento Then
                                                Dim oContinuar As Button = Campo(Of Button)(frmCaja, "WinButtonCancelar")
                                                oContinuar.BeginInvoke(New MethodInvoker(AddressOf oContinuar.PerformClick))
                                            Else
                                                frmCaja.DialogResult = DialogResult.Cancel
                                            End If
                                        End Sub
                oCajas.Start()
                Campo(Of Button)(frmDocumento, "ButtonGuardar").PerformClick()
                GuiColores.Esperar()
            End Using
            Check.AreEqual("FormFichaColegiadosDocumento|FormFichaEncargante", String.Join("|", asCajas), "the boxes: " & s_sMensajes)
        End Using
    End Sub

    ''' <summary>Buscar > Documento finds the case file's document by its title and opens it in its form.</summary>
    <Test>
    Public Sub BuscarDocumentoPorTituloLoAbre()
        EnTorneRa(AddressOf BuscarDocumento)
    End Sub

    Public Shared Sub BuscarDocumento()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            ' A visa charge of the document (its concept type is one of those the summary adds up as contributions).
            StandInDatabase.Run(Database.Item("DBCentral"),
                "INSERT INTO Tipos_Conceptos_Economicos (Id_Tipo_Concepto, Identificador) VALUES (1, 2);" & vbLf &
                "INSERT INTO Conceptos_Economicos (Id_Concepto, Id_Tipo_Concepto, Importe, Importe_Irpf, Iva) VALUES (7, 1, 100, 0, 21);" & vbLf &
                "INSERT INTO Conceptos_Economicos_Visado (Id_Expediente, Id_Documento, Id_Concepto) VALUES (5, 1, 7);" & vbLf)
            Menu(frm, "MenuArchivoBuscarDocumento")
            Buscar(frm, "Proyecto")
            Dim frmDocumento As Form = Pestanias(frm).Single()
            Check.AreEqual("SolteVan.TorneRa.RegistroDocumental.FormDocumento", frmDocumento.GetType().FullName, "the document's form")
            ' What the form reads of the document on the local file: its states for the progress bar and its summary.
            Dim oDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento()
            Check.AreEqual(0, oDocumento.DameEstadosDocumentoBarraProgreso(1, 5, 1).Rows.Count, "no state yet")
            Check.AreEqual(121.0, CDbl(oDocumento.dTableGetResumenDatosTecnicosAportacionesMinutasEnDocumento(5, 1).Rows(0).Item("Aport.")), "its contributions")
        End Using
    End Sub

    ''' <summary>
    ''' The document's card lists its encargantes with their CIF/NIF and name: an organism and a person whose NIF begins
    ''' with a letter (037's Jet query takes the text for its IIf's test: where it holds one).
    ''' </summary>
    <Test>
    Public Sub FichaDocumentoListaEncargantesOrganismoYPersona()
        EnTorneRa(AddressOf EncargantesDeLaFicha)
    End Sub

    Public Shared Sub EncargantesDeLaFicha()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            Dim oEntidad As New SolteVan.ComponentesDeServidor.Entidad()
            Dim iOrganismo As Integer = oEntidad.InsertOrganismo(Nothing, "B12345674", "Comunidade Rua Real 45", 4, "", "prueba")
            Dim iPersona As Integer = oEntidad.InsertPersona("X1234567L", "Ana", "Pena", "Rey", New Date(1980, 2, 1), "M", False, False, True, "", "prueba")
            StandInDatabase.Run(Database.Item("DBCentral"),
                "DELETE FROM Documentos_Encargantes WHERE Id_Expediente = 5;" & vbLf &
                "INSERT INTO Documentos_Encargantes (id_encargante, id_expediente, id_documento, porcentaje) VALUES (" & iOrganismo & ", 5, 1, 50);" & vbLf &
                "INSERT INTO Documentos_Encargantes (id_encargante, id_expediente, id_documento, porcentaje) VALUES (" & iPersona & ", 5, 1, 50);" & vbLf)
            Dim oGrid As WinDataGrid = Campo(Of WinDataGrid)(AbreLaFichaDelDocumento(frm), "winDataGridEncargantesDocumento")
            Dim asFilas As New List(Of String)
            For iFila As Integer = 1 To oGrid.Binder.RecordCount
                asFilas.Add(oGrid(iFila, Columna(oGrid, "nif")).Text.Trim() & " " & oGrid(iFila, Columna(oGrid, "Nombre")).Text.Trim())
            Next
            asFilas.Sort()
            Check.AreEqual("B12345674 Comunidade Rua Real 45|X1234567L Ana Pena  Rey", String.Join("|", asFilas), "the card's encargantes: " & s_sMensajes)
        End Using
    End Sub

    ''' <summary>
    ''' The case file's document as Nuevo documento, Alta de colegiado (Valores de trabajo's reseña set) and Alta de encargante leave it,
    ''' opened from Buscar > Documento: its card.
    ''' </summary>
    Private Shared Function FichaDeDocumento(ByVal frm As MDI) As Form
        ArquitectoEncarganteYExpediente()
        StandInDatabase.Run(Database.Item("DBCentral"), "UPDATE Documentos SET EnvioCompleto = 0, Id_Tipo_Trabajo = 1, Id_Tratamiento_Formato = 2, Id_Delegacion_Tramite = 1, Id_Delegacion_Economica = 9 WHERE Id_Expediente = 5;" & vbLf &
            "INSERT INTO Expedientes_Tipologias (Id_Expediente, Id_Tipologia, Id_tipo_tipologia) VALUES (5, 3, 1);" & vbLf &
            "INSERT INTO Documentos_Tipos_Modificaciones (Id_Expediente, Id_Documento, Nuevo_Documento, Modificaciones, Afectan_Edificacion, No_Afectan_Edificacion, Documentacion_Adicional) VALUES (5, 1, 1, 0, 0, 0, 0);" & vbLf &
            "DELETE FROM Documentos_Colegiados WHERE Id_Expediente = 5;" & vbLf &
            "UPDATE Documentos_Encargantes SET Porcentaje = 100 WHERE Id_Expediente = 5;" & vbLf)
        SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("DatosEconomicosResena", "Prueba")
        Call New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento().DardeAltaColegiadoDeDocumento(5, 1, 1234, "30", 100, 1, Nothing, 1, False, New Object() {"prueba"})
        Dim frmFicha As Form = AbreLaFichaDelDocumento(frm)
        s_iMensajes = 0
        Return frmFicha
    End Function

    ''' <summary>Runs the card's side-menu item (its handler) and returns the screen it opens in a tab.</summary>
    Private Shared Function DesdeLaFicha(ByVal frm As MDI, ByVal frmFicha As Form, ByVal sMenu As String) As Form
        frmFicha.GetType().GetMethod(sMenu, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmFicha, New Object() {Nothing, EventArgs.Empty})
        GuiColores.Esperar()
        Return Pestanias(frm).Last()
    End Function

    ''' <summary>The case file's document's card > Datos técnicos, Editar, PEM 150000 and one dwelling, Guardar: the technical data stored.</summary>
    Private Shared Sub GuardaDatosTecnicosDesdeLaFicha(ByVal frm As MDI)
        Dim frmDatos As Form = DesdeLaFicha(frm, FichaDeDocumento(frm), "MenuMuestraDatosTecnicos")
        frmDatos.GetType().GetMethod("MenuEditar", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmDatos, New Object() {Nothing, EventArgs.Empty})
        Campo(Of Control)(frmDatos, "txtPEM").Text = "150000"
        Campo(Of Control)(frmDatos, "txtCdvFinal").Text = "1"
        Campo(Of Button)(frmDatos, "buttonGuardar").PerformClick()
        GuiColores.Esperar()
    End Sub

    ''' <summary>
    ''' Datos técnicos from the document's card: its technical data screen opens with no message, Editar, Guardar with the PEM
    ''' empty gives the code's message, with the PEM and the complexity typed it saves them (the rows read back), and opened
    ''' again, from the card and from the document's node of its structure, it shows them.
    ''' </summary>
    <Test>
    Public Sub FichaDocumentoDatosTecnicosSeGuardanYSeMuestran()
        EnTorneRa(AddressOf DatosTecnicosDeLaFicha)
    End Sub

    Public Shared Sub DatosTecnicosDeLaFicha()
        Using frm As MDI = Ventana()
            Dim frmFicha As Form = FichaDeDocumento(frm)
            Dim frmDatos As Form = DesdeLaFicha(frm, frmFicha, "MenuMuestraDatosTecnicos")
            Check.AreEqual("SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicos", frmDatos.GetType().FullName, "the technical data screen")
            Check.AreEqual("", s_sMensajes, "opened with no message")
            frmDatos.GetType().GetMethod("MenuEditar", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmDatos, New Object() {Nothing, EventArgs.Empty})
            Campo(Of Control)(frmDatos, "txtNumeroViviendas").Text = "2"
            Campo(Of Button)(frmDatos, "buttonGuardar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual(Generic.Resources.ResourcesPool.GetString("TextMessageIntroducirPEM") & "|", s_sMensajes, "the PEM asked for")
            s_sMensajes = ""
            Campo(Of Control)(frmDatos, "txtPEM").Text = "150000"
            Campo(Of Control)(frmDatos, "txtCdvFinal").Text = "1"
            Campo(Of Button)(frmDatos, "buttonGuardar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual("", s_sMensajes, "saved with no message")
            Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT d.PEM, d.Numero_Viviendas, h.Dificultad_Final FROM Documentos_DatosTecnicos d INNER JOIN Honorarios h ON h.Id_Expediente = d.Id_Expediente AND h.Id_Documento = d.Id_Documento WHERE d.Id_Expediente = 5 AND d.Id_Documento = 1")
                Dim dSet As New DataSet()
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Datos")
                Check.AreEqual("150000|2|1", String.Join("|", dSet.Tables(0).Rows(0).ItemArray.Select(Function(o) CDbl(o).ToString())), "PEM, dwellings and complexity stored")
            End Using
            Check.IsTrue(CDbl(Escalar("SELECT Precio_Final FROM Honorarios WHERE Id_Expediente = 5 AND Id_Documento = 1")) > 0, "a price calculated and stored")
            CerrarPestanias(frm)
            frmFicha = AbreLaFichaDelDocumento(frm)
            frmDatos = DesdeLaFicha(frm, frmFicha, "MenuMuestraDatosTecnicos")
            Check.AreEqual(150000.0, CDbl(Campo(Of Control)(frmDatos, "txtPEM").Text), "the PEM shown again")
            Check.AreEqual("2", Campo(Of Control)(frmDatos, "txtNumeroViviendas").Text, "the dwellings shown again")
            Check.AreEqual("", s_sMensajes, "opened again with no message")
            ' From the document's node of its structure (the card's Ir a la estructura), Datos técnicos shows them too.
            StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO CARPETAS (Id_Expediente, Id_Carpeta) VALUES (5, 1);" & vbLf & "UPDATE Documentos SET Id_Carpeta = 1 WHERE Id_Expediente = 5;" & vbLf)
            CerrarPestanias(frm)
            frmFicha = AbreLaFichaDelDocumento(frm)
            CType(frmFicha, SolteVan.TorneRa.RegistroDocumental.FormDocumento).MenuMostrarEstructuraDocumental(Nothing, EventArgs.Empty)
            GuiColores.Esperar()
            Dim frmEstructura As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental = Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental)().Single()
            frmEstructura.treeEstructura.SelectedNode = frmEstructura.treeEstructura.Nodes(0)
            GuiColores.Esperar()
            frmEstructura.treeEstructura.SelectedNode = frmEstructura.treeEstructura.Nodes(0).Nodes(0)
            GuiColores.Esperar()
            frmEstructura.m_MenuIrADatosTecnicos_Click(Nothing, EventArgs.Empty)
            GuiColores.Esperar()
            frmDatos = Pestanias(frm).Last()
            Check.AreEqual("SolteVan.TorneRa.RegistroDocumental.FormDatosTecnicos", frmDatos.GetType().FullName, "the technical data screen from the structure")
            Check.AreEqual(150000.0, CDbl(Campo(Of Control)(frmDatos, "txtPEM").Text), "the PEM shown from the structure")
        End Using
    End Sub

    ''' <summary>Buscar > Documento "Proyecto": the document's card, its messages counted from there.</summary>
    Private Shared Function AbreLaFichaDelDocumento(ByVal frm As MDI) As Form
        Menu(frm, "MenuArchivoBuscarDocumento")
        Buscar(frm, "Proyecto")
        s_sMensajes = ""
        Return Pestanias(frm).Single()
    End Function

    ''' <summary>
    ''' Conceptos económicos from the document's card: the screen loads the concept types in the user's language and the
    ''' document's member with the reseña that Valores de trabajo gave him; Editar información, a fee of the member to the
    ''' client with its amount, Aceptar: the concept and its fee are stored, the screen opened again lists them and previews
    ''' the contributions, and the card's summary adds it up.
    ''' </summary>
    <Test>
    Public Sub FichaDocumentoConceptosEconomicosGuardanUnaMinuta()
        EnTorneRa(AddressOf ConceptosEconomicosDeLaFicha)
    End Sub

    Public Shared Sub ConceptosEconomicosDeLaFicha()
        Using frm As MDI = Ventana()
            Dim frmFicha As Form = FichaDeDocumento(frm)
            Dim frmConceptos As Form = DesdeLaFicha(frm, frmFicha, "MenuMuestraConceptosEconomicos")
            Check.AreEqual("SolteVan.TorneRa.RegistroDocumental.FormConceptosEconomicos", frmConceptos.GetType().FullName, "the economic concepts screen")
            Check.AreEqual("", s_sMensajes, "opened with no message")
            Dim oCodigo As Object = GetType(SolteVan.EvlaRex.RegistroDocumental.FormDatosEconomicos).GetField("_m_oFormCode", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmConceptos)
            Dim dSetTipos As DataSet = CType(oCodigo.GetType().GetField("m_dSetTipos", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oCodigo), DataSet)
            Check.AreEqual(1, dSetTipos.Tables("Tipos_Conceptos_Economicos").Select("Nombre = 'Minuta de honorarios'").Length, "the concept types")
            Dim dColegiados As DataTable = CType(Campo(Of WinDataGrid)(frmConceptos, "GridColegiadosInfo").Binder.DataSource, DataTable)
            Check.AreEqual("1234|Prueba", dColegiados.Rows(0)("Id_Colegiado").ToString() & "|" & dColegiados.Rows(0)("Resena").ToString(), "the member with his reseña")
            Dim oGridColegiados As WinDataGrid = Campo(Of WinDataGrid)(frmConceptos, "GridColegiadosInfo")
            Check.AreEqual("Prueba|True", oGridColegiados(1, 12).Text & "|" & (oGridColegiados.GetColWidth(12) > 0 AndAlso Not oGridColegiados.GetColHidden(12)), "the reseña shown in the members' grid")
            frmConceptos.GetType().GetMethod("EditarConceptosEconomicosInfoColegiados", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmConceptos, New Object() {Nothing, EventArgs.Empty})
            GuiColores.Esperar()
            ' Editar reseña: its box lists the member with his reseña (read as it opens, then closed).
            Dim sResenaDeLaCaja As String = Nothing
            Using oCaja As New Timer With {.Interval = 200}
                AddHandler oCaja.Tick, Sub()
                                           Dim frmResenas As Form = Application.OpenForms.OfType(Of SolteVan.EvlaRex.RegistroDocumental.FormResenas)().FirstOrDefault()
                                           If frmResenas Is Nothing OrElse Not frmResenas.Visible Then Return
                                           sResenaDeLaCaja = Campo(Of WinDataGrid)(frmResenas, "GridResenas")(1, 12).Text
                                           frmResenas.DialogResult = DialogResult.Cancel
                                       End Sub
                oCaja.Start()
                frmConceptos.GetType().GetMethod("MenuEditarResena", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmConceptos, New Object() {Nothing, EventArgs.Empty})
                GuiColores.Esperar()
            End Using
            Check.AreEqual("Prueba|", sResenaDeLaCaja & "|" & s_sMensajes, "the reseña box shows the member's reseña")
            ' The fees' grid offers its new row, empty (a click on it copies its cells into a DataRow).
            Dim oMinutas As WinDataGrid = Campo(Of WinDataGrid)(frmConceptos, "gridMinutasInfo")
            Check.IsTrue(oMinutas.EnableAddNew, "the fees' grid takes a new row")
            Check.IsTrue(IsDBNull(oMinutas(1, 1).CellValue), "the new row's member is empty")
            Dim dMinutas As DataTable = CType(oMinutas.Binder.DataSource, DataTable)
            Dim dEncargantes As DataTable = CType(Campo(Of WinDataGrid)(frmConceptos, "gridEncargantesInfo").Binder.DataSource, DataTable)
            Dim dRow As DataRow = dMinutas.NewRow()
            dRow("id_entidad_emisora") = dColegiados.Rows(0)("id_entidad")
            dRow("id_entidad_destino") = dEncargantes.Rows(0)("id_encargante")
            dRow("Importe") = 1000
            dRow("Id_Irpf") = 0
            dMinutas.Rows.Add(dRow)
            Campo(Of Button)(frmConceptos, "ButtonAceptar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual("", s_sMensajes, "saved with no message")
            Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT c.Importe, c.Importe_Irpf, c.Iva, c.Id_Tipo_Concepto FROM Conceptos_Economicos c INNER JOIN Conceptos_Economicos_Visado v ON v.Id_Concepto = c.Id_Concepto INNER JOIN Minutas m ON m.Id_Concepto = c.Id_Concepto WHERE v.Id_Expediente = 5 AND v.Id_Documento = 1")
                Dim dSet As New DataSet()
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Conceptos")
                Check.AreEqual("1000|150|210|5", String.Join("|", dSet.Tables(0).Rows(0).ItemArray.Select(Function(o) CDbl(o).ToString())), "the fee stored with its IRPF and VAT")
            End Using
            CerrarPestanias(frm)
            frmFicha = AbreLaFichaDelDocumento(frm)
            frmConceptos = DesdeLaFicha(frm, frmFicha, "MenuMuestraConceptosEconomicos")
            Dim dConceptos As DataTable = CType(Campo(Of WinDataGrid)(frmConceptos, "GridConceptosMinutas").Binder.DataSource, DataTable)
            Check.AreEqual(1000.0, CDbl(dConceptos.Rows(0)("Importe")), "the fee listed again")
            Check.AreEqual("", s_sMensajes, "opened again with no message")
            frmConceptos.GetType().GetMethod("ConceptosEconomicosPrevisualizar", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmConceptos, New Object() {Nothing, EventArgs.Empty})
            Check.AreEqual("", s_sMensajes, "Previsualizar aportaciones with no message")
            Dim dResumen As DataTable = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento().dTableGetResumenDatosTecnicosAportacionesMinutasEnDocumento(5, 1)
            Check.AreEqual(1060.0, Double.Parse(CStr(dResumen.Rows(0)("Minutas")), Globalization.NumberStyles.Currency), "the card's fees")
        End Using
    End Sub

    ''' <summary>
    ''' Previsualizar aportaciones on a document with Datos técnicos: Efectos lists the member's contribution, his share (all)
    ''' of the document's price, and lists it again once a fee of his has been typed in the fees' grid and saved.
    ''' </summary>
    <Test>
    Public Sub FichaDocumentoConceptosEconomicosPrevisualizanLaAportacion()
        EnTorneRa(AddressOf AportacionDeLaFicha)
    End Sub

    Public Shared Sub AportacionDeLaFicha()
        Using frm As MDI = Ventana()
            GuardaDatosTecnicosDesdeLaFicha(frm)
            Dim dPrecio As Double = CDbl(Escalar("SELECT Precio_Final FROM Honorarios WHERE Id_Expediente = 5 AND Id_Documento = 1"))
            CerrarPestanias(frm)
            Dim frmConceptos As Form = DesdeLaFicha(frm, AbreLaFichaDelDocumento(frm), "MenuMuestraConceptosEconomicos")
            For Each sMinuta As String In New String() {"without a fee", "with a fee"}
                If sMinuta = "with a fee" Then
                    frmConceptos.GetType().GetMethod("EditarConceptosEconomicosInfoColegiados", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmConceptos, New Object() {Nothing, EventArgs.Empty})
                    GuiColores.Esperar()
                    Dim dMinutas As DataTable = CType(Campo(Of WinDataGrid)(frmConceptos, "gridMinutasInfo").Binder.DataSource, DataTable)
                    Dim dRow As DataRow = dMinutas.NewRow()
                    dRow("id_entidad_emisora") = CType(Campo(Of WinDataGrid)(frmConceptos, "GridColegiadosInfo").Binder.DataSource, DataTable).Rows(0)("id_entidad")
                    dRow("id_entidad_destino") = CType(Campo(Of WinDataGrid)(frmConceptos, "gridEncargantesInfo").Binder.DataSource, DataTable).Rows(0)("id_encargante")
                    dRow("Importe") = 1500
                    dRow("Id_Irpf") = 0
                    dMinutas.Rows.Add(dRow)
                    Campo(Of Button)(frmConceptos, "ButtonAceptar").PerformClick()
                    GuiColores.Esperar()
                End If
                frmConceptos.GetType().GetMethod("ConceptosEconomicosPrevisualizar", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmConceptos, New Object() {Nothing, EventArgs.Empty})
                Check.AreEqual("", s_sMensajes, "Previsualizar aportaciones with no message, " & sMinuta)
                Dim dCuotas As DataTable = CType(Campo(Of WinDataGrid)(frmConceptos, "GridConceptos").Binder.DataSource, DataTable)
                Check.AreEqual("Aportación colegial 2400005, 1|" & dPrecio, CStr(dCuotas.Rows(0)("Descripcion")) & "|" & CDbl(dCuotas.Rows(0)("Importe")), "the member's contribution, " & sMinuta)
            Next
        End Using
    End Sub

    ''' <summary>Nuevo > Expediente passes the check of the college's type tables, opens a new case file's form and stores it.</summary>
    <Test>
    Public Sub NuevoExpedienteAbreSuFicha()
        EnTorneRa(AddressOf NuevoExpediente)
    End Sub

    Public Shared Sub NuevoExpediente()
        Using frm As MDI = Ventana()
            Dim frmExpediente As SolteVan.TorneRa.RegistroDocumental.FormExpediente = ExpedienteNuevo(frm)
            ' Saved, the new case file asks for its addresses in a modal box: closed as the user's Cancelar.
            Dim oDirecciones As Timer = CancelaLasFichas()
            Campo(Of Button)(frmExpediente, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            oDirecciones.Stop()
            Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT Titulo FROM Expedientes WHERE Id_Expediente = " & frmExpediente.IdExpediente)
                Check.AreEqual("Vivienda en Lugo", CStr(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)), "the case file stored")
            End Using
        End Using
    End Sub

    ''' <summary>Nuevo > Expediente's form with the case file's title, code, client's kind and typology typed in.</summary>
    Private Shared Function ExpedienteNuevo(ByVal frm As MDI) As SolteVan.TorneRa.RegistroDocumental.FormExpediente
        Menu(frm, "MenuArchivoNuevoExpediente")
        Check.AreEqual(0, s_iMensajes, "no message")
        Dim frmExpediente As SolteVan.TorneRa.RegistroDocumental.FormExpediente = Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormExpediente).Single()
        Check.AreEqual(-1, frmExpediente.IdExpediente, "a new case file")
        frmExpediente.WinTextBoxTitulo.Text = "Vivienda en Lugo"
        Campo(Of Control)(frmExpediente, "WinTextBoxCodigo").Text = "E2600001"
        ' The client's kind and the typology, as picked in their trees: the first leaf of each.
        For Each sArbol As String In New String() {"WinComboTreeTipoEncargante", "WinComboTreeTipologia"}
            Dim oArbol As WinComboTree = Campo(Of WinComboTree)(frmExpediente, sArbol)
            Dim oNodo As TreeNode = oArbol.m_tree.Nodes(0)
            While oNodo.Nodes.Count > 0
                oNodo = oNodo.Nodes(0)
            End While
            oArbol.m_tree.SelectedNode = oNodo
            oArbol.SelectedNode = oNodo
        Next
        Return frmExpediente
    End Function

    ''' <summary>
    ''' A new case file is saved without an error box; its address is given in the box that follows (each place picked
    ''' in its list), stored and listed once, and the case file's structure opens for its first document, whose form follows: the
    ''' document typed there is saved, found by Buscar > Documento and opened again, and opened from the case-file explorer.
    ''' Buscar > Expediente finds the case file by its title and opens it with the typology and client's kind it was saved with.
    ''' </summary>
    <Test>
    Public Sub NuevoExpedienteGuardaSuEmplazamiento()
        EnTorneRa(AddressOf NuevoExpedienteConEmplazamiento)
    End Sub

    Public Shared Sub NuevoExpedienteConEmplazamiento()
        ' In the culture that start.sh gives the program (its lists write and read back dates as day/month/year), in this
        ' test's own application domain.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Using frm As MDI = Ventana()
            ' Sub Main numbers the local records downwards, until a synchronisation gives them the college's ids.
            Database.Item("DBCentral").Sequences.Ascending = False
            ' Its first start has taken the owner's local entity from the counter that case files share.
            Call New SolteVan.ComponentesDeServidor.Entidad().GetNextIdEntidad()
            Dim frmExpediente As SolteVan.TorneRa.RegistroDocumental.FormExpediente = ExpedienteNuevo(frm)
            Dim bDirecciones As Boolean = False
            Dim sMensajesAlGuardar As String = Nothing
            Dim iDomiciliosListados As Integer
            Dim oModales As New Timer With {.Interval = 200}
            AddHandler oModales.Tick, Sub()
                                          For Each frmAbierto As Form In Application.OpenForms
                                              If TypeOf frmAbierto Is SolteVan.EvlaRex.FormDirecciones AndAlso frmAbierto.Visible AndAlso Not bDirecciones Then
                                                  bDirecciones = True
                                                  sMensajesAlGuardar = s_sMensajes
                                                  Try
                                                      ' Given by hand (the cadastre's reference unchecked), each place picked in its list.
                                                      Campo(Of WinCheckGroup)(frmAbierto, "WinGroupDirecciones").Checked = False
                                                      Campo(Of WinComboBox)(frmAbierto, "WinComboPais").SelectedValue = 100
                                                      Campo(Of WinComboBox)(frmAbierto, "WinComboRegion").SelectedValue = 71
                                                      Campo(Of WinComboBox)(frmAbierto, "WinComboProvincia").SelectedValue = 36
                                                      Campo(Of WinComboBox)(frmAbierto, "WinComboMunicipio").SelectedValue = 36057
                                                      Campo(Of Control)(frmAbierto, "WinTextBoxCalle").Text = "Rua do Principe"
                                                      Campo(Of Button)(frmAbierto, "WinButtonAceptar").PerformClick()
                                                      iDomiciliosListados = Campo(Of ListView)(frmAbierto, "WinListViewDomicilios").Items.Count
                                                      Campo(Of Button)(frmAbierto, "WinButtonCancelar").PerformClick()
                                                  Finally
                                                      If frmAbierto.Visible Then frmAbierto.DialogResult = DialogResult.Cancel
                                                  End Try
                                                  Exit For
                                              End If
                                          Next
                                      End Sub
            oModales.Start()
            Campo(Of Button)(frmExpediente, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            oModales.Stop()
            Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT d.Calle FROM DATOS_Domicilios d INNER JOIN DATOS_Objetos_Domicilios o ON o.Id_Domicilio = d.Id_Domicilio WHERE o.Id_Objeto_Con_Domicilio = " & frmExpediente.IdExpediente)
                Check.AreEqual("Rua do Principe", CStr(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)), "the address stored")
            End Using
            Check.AreEqual("", sMensajesAlGuardar, "saved with no message")
            Check.IsTrue(Not s_sMensajes.Contains(Generic.Resources.ResourcesPool.DefaultError), "no error box: " & s_sMensajes)
            Check.IsTrue(Pestanias(frm).Exists(Function(f) f.GetType().Name = "FormEstructuraDocumental"), "the case file's structure opened for its first document")
            ' It goes on to the case file's first document: it meets the requirements (an address), and the document form
            ' opens (TorneRa's own, while no date of the new complexity calculation is set).
            Check.IsTrue(Not s_sMensajes.Contains(Generic.Resources.ResourcesPool.GetString("TextNuevoDocumentoRequisitos")), "its requirements met: " & s_sMensajes)
            Check.AreEqual(1, Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormDocumento).Count(), "the document form opened")
            Check.AreEqual(1, iDomiciliosListados, "the address listed once in its box")
            ' The typology and client's kind it was saved with.
            Dim oGuardados As New Dictionary(Of String, Object)
            For Each sArbol As String In New String() {"WinComboTreeTipologia", "WinComboTreeTipoEncargante"}
                oGuardados(sArbol) = Campo(Of WinComboTree)(frmExpediente, sArbol).SelectedNode.Tag
            Next

            ' The user picks the document's title and ticks it as a new document, and saves it.
            Dim frmDocumento As SolteVan.TorneRa.RegistroDocumental.FormDocumento = Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormDocumento).Single()
            Campo(Of WinComboBox)(frmDocumento, "comboTitulo").SelectedValue = 1
            Campo(Of CheckBox)(frmDocumento, "CheckBoxNuevoDocumento").Checked = True
            ' Saved, the document asks for its members in a modal box: closed as the user's Cancelar.
            s_sMensajes = ""
            Dim oFicha As Timer = CancelaLasFichas()
            Campo(Of Button)(frmDocumento, "ButtonGuardar").PerformClick()
            GuiColores.Esperar()
            oFicha.Stop()
            Check.AreEqual("", s_sMensajes, "the document saved with no message")
            Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT Titulo FROM Documentos WHERE Id_Expediente = " & frmExpediente.IdExpediente & " AND Id_Documento = " & frmDocumento.IdDocumento)
                Check.AreEqual("Proyecto básico", CStr(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)), "the document stored")
            End Using
            CerrarPestanias(frm)

            ' Buscar > Documento finds it by its title and opens it again.
            Menu(frm, "MenuArchivoBuscarDocumento")
            Buscar(frm, "Proyecto")
            Dim frmDeNuevo As SolteVan.TorneRa.RegistroDocumental.FormDocumento = Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormDocumento).Single()
            Check.AreEqual(frmDocumento.IdDocumento, frmDeNuevo.IdDocumento, "the document opened")
            Check.AreEqual(frmExpediente.IdExpediente, frmDeNuevo.IdExpediente, "of the case file")
            Check.AreEqual("Proyecto básico", Campo(Of Control)(frmDeNuevo, "comboTitulo").Text, "its title")
            Check.IsTrue(Campo(Of CheckBox)(frmDeNuevo, "CheckBoxNuevoDocumento").Checked, "ticked as a new document")
            Check.AreEqual(0, s_iMensajes, "opened with no message: " & s_sMensajes)
            CerrarPestanias(frm)

            ' The case-file explorer, in its case-file mode and refreshed, lists it under the case file; a double click opens it.
            Dim oExplorador As SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes = ExploradorDeExpedientes(frm)
            Dim oNodo As TreeNode = oExplorador.TreeView.Nodes.Cast(Of TreeNode).Single(Function(oExp) oExp.Text.StartsWith("E2600001"))
            oNodo.ExpandAll()
            While Not oNodo.Text.StartsWith(frmDocumento.IdDocumento & " - ")
                oNodo = If(oNodo.Nodes.Count > 0, oNodo.Nodes(0), oNodo.NextNode)
            End While
            AbrirNodo(oExplorador, oNodo)
            frmDeNuevo = Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormDocumento).Single()
            Check.AreEqual(frmDocumento.IdDocumento, frmDeNuevo.IdDocumento, "the document opened from the explorer")
            Check.AreEqual(frmExpediente.IdExpediente, frmDeNuevo.IdExpediente, "of its case file")
            Check.AreEqual(0, s_iMensajes, "opened with no message: " & s_sMensajes)
            ' Found again by its title, the case file opens with its typology and client's kind.
            CerrarPestanias(frm)
            Menu(frm, "MenuArchivoBuscarExpediente")
            Buscar(frm, "Vivienda en Lugo")
            Dim frmReabierto As SolteVan.TorneRa.RegistroDocumental.FormExpediente = Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormExpediente).Single()
            For Each sArbol As String In oGuardados.Keys
                Dim oArbol As WinComboTree = Campo(Of WinComboTree)(frmReabierto, sArbol)
                Check.IsTrue(oArbol.SelectedNode IsNot Nothing AndAlso CStr(oArbol.SelectedNode.Tag) = CStr(oGuardados(sArbol)), sArbol & " shown: " & oArbol.Text)
            Next
            ' It lists its document (by its title) and its address.
            Check.AreEqual("Proyecto básico", frmReabierto.WinListViewDocumentos.Items.Cast(Of ListViewItem).Single().SubItems(1).Text, "its document listed")
            Check.AreEqual(1, frmReabierto.WinListViewDirecciones.Items.Count, "its address listed")
            ' Editar datos, a note typed, Aceptar: saved again with no message.
            s_iMensajes = 0
            frmReabierto.GetType().GetMethod("MenuEditarDatos", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmReabierto, New Object() {Nothing, EventArgs.Empty})
            Campo(Of Control)(frmReabierto, "WinTextBoxObservaciones").Text = "Segunda vez"
            Campo(Of Button)(frmReabierto, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual(0, s_iMensajes, "saved again with no message: " & s_sMensajes)
            Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT Observaciones FROM Expedientes WHERE Id_Expediente = " & frmExpediente.IdExpediente)
                Check.AreEqual("Segunda vez", CStr(Database.Item("DBCentral").GetScalarFromQuery(dbCmd)), "its note stored")
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Envío completo on the document's node of TorneRa's structure (the side menu's item): offered once the document
    ''' has its structure, and with its member, client and a file its member signed (Firmar, the side item, on its folder,
    ''' with his certificate in the user's store and none on the token), it closes the delivery and marks the document
    ''' sent in full (Documentos.EnvioCompleto, what the synchronisation sends).
    ''' </summary>
    <Test>
    Public Sub EnvioCompletoMarcaElDocumento()
        EnTorneRa(AddressOf EnvioCompleto)
    End Sub

    Public Shared Sub EnvioCompleto()
        Using frm As MDI = Ventana()
            ArquitectoEncarganteYExpediente()
            Dim oDb As DBProvider = Database.Item("DBCentral")
            Dim iArquitecta As Integer = CInt(oDb.GetScalarFromQuery(oDb.NewCommand("SELECT id_entidad FROM ARQ_Colegiados WHERE id_colegiado = 1234")))
            ' The member's certificate (the college's authority) in the user's store, none on the token.
            Dim oCert As Security.Cryptography.X509Certificates.X509Certificate2 = Part021MenusTests.EnAlmacen("CN=BERTA LOIS MATO, SERIALNUMBER=32000222T", 7301, "CN=COLEXIO ARQUITECTOS GALICIA-CA, O=COLEXIO ARQUITECTOS GALICIA")
            ' The owner (the first start's member), the digital document's delivery, its folder and its PDF, as saving leaves them.
            StandInDatabase.Run(oDb, "INSERT INTO ARQ_Autorizados (id_entidad, id_colegiado, EsPropietario) VALUES (" & iArquitecta & ", 1234, 1);" & vbLf &
                "INSERT INTO CARPETAS (Id_Expediente, Id_Carpeta) VALUES (5, 1);" & vbLf &
                "UPDATE Documentos SET Id_Carpeta = 1, EnvioCompleto = 0, Id_Tipo_Trabajo = 1, Id_Tratamiento_Formato = 2 WHERE Id_Expediente = 5;" & vbLf &
                "UPDATE Documentos_Colegiados SET Firma = 1, Porcentaje = 100 WHERE Id_Expediente = 5;" & vbLf &
                "INSERT INTO Documentos_Colegiados_Funciones (Id_Expediente, Id_Documento, Id_Colegiado, Id_Funcion, Fecha_Inicial) VALUES (5, 1, 1234, 30, '2024-03-01 09:00:00');" & vbLf &
                "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Tipo_Estructura, Titulo, Envio_Completo) VALUES (5, 1, 1, 5, 'ENTREGA', 0);" & vbLf &
                "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Envio_Completo, Id_Documentacion, Id_Grupo_Documental) VALUES (5, 1, 2, 1, 2, 'Memoria', 0, 1, 205);" & vbLf &
                "INSERT INTO Estructura_Documental (Id_Expediente, Id_Documento, Id_Estructura, Id_Estructura_Padre, Id_Tipo_Estructura, Titulo, Envio_Completo, Id_Documentacion, Id_Grupo_Documental) VALUES (5, 1, 3, 2, 4, 'memoria.pdf', 0, 1, 205);" & vbLf &
                "INSERT INTO Archivos (Id_Archivo, Ruta, Id_Estado_Informatico, Id_Tipo_Archivo) VALUES (1, '2400005\1\memoria.pdf', 0, 1);" & vbLf &
                "INSERT INTO Estructura_Documental_Archivos (Id_Estructura, Id_Archivo) VALUES (3, 1);" & vbLf &
                "INSERT INTO Certificados (Id_Certificado, Id_Entidad, Numero_Serie, Id_Autoridad_Certificacion) VALUES (1, " & iArquitecta & ", '" & oCert.SerialNumber & "', 1);" & vbLf)
            Dim sFichero As String = Path.Combine(Configuration.ConfigurationManager.AppSettings("RemoteDocStructPath"), "2400005", "1", "memoria.pdf")
            Directory.CreateDirectory(Path.GetDirectoryName(sFichero))
            EscribePdf(sFichero)
            Dim oConfiguracionCE2 As New Part001Tests()   ' CE2's configuration, which signing reads
            ' The start panel's recent documents open the case file's structure; the document's node is read into it.
            Dim frmEstructura As SolteVan.TorneRa.RegistroDocumental.FormEstructuraDocumental = EstructuraDesdeUltimosDocumentos(frm)
            frmEstructura.treeEstructura.SelectedNode = frmEstructura.treeEstructura.Nodes(0)
            GuiColores.Esperar()
            Dim oDocumento As TreeNode = frmEstructura.treeEstructura.Nodes(0).Nodes(0)
            frmEstructura.treeEstructura.SelectedNode = oDocumento
            GuiColores.Esperar()
            ' Firmar on the folder Memoria, the member's certificate chosen: the file is signed.
            oDocumento.ExpandAll()
            Dim oMemoria As TreeNode = oDocumento
            While oMemoria.Text <> "Memoria"
                oMemoria = If(oMemoria.Nodes.Count > 0, oMemoria.Nodes(0), oMemoria.NextNode)
            End While
            frmEstructura.treeEstructura.SelectedNode = oMemoria
            GuiColores.Esperar()
            Dim frmCertificados As Form = Nothing
            Try
                Using oFirma As New Timer With {.Interval = 200}
                    AddHandler oFirma.Tick, Sub()
                                                Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) o.Modal AndAlso Not TypeOf o Is WinMsgForm)
                                                If TypeOf f Is SolteVan.EvlaRex.Seguridad.FormCertificadosCliente Then
                                                    frmCertificados = f
                                                    Part021MenusTests.Elegir(f, oCert)
                                                ElseIf f IsNot Nothing Then
                                                    f.Close()
                                                End If
                                            End Sub
                    oFirma.Start()
                    frmEstructura.m_MenuFirmar_Click(Nothing, EventArgs.Empty)
                End Using
            Finally
                Part021MenusTests.SinRefresco(frmCertificados)
                Part021MenusTests.FueraDelAlmacen(oCert)
            End Try
            Check.AreEqual(1, New AldeVex.CEv2.CE2().ObtenerCertificadosDocumento(sFichero, False).Count, "the file signed: " & s_sMensajes)
            frmEstructura.treeEstructura.SelectedNode = oDocumento
            GuiColores.Esperar()
            Check.IsTrue(frmEstructura.m_MenuEnvioCompleto.Enabled, "Envío completo offered: " & s_sMensajes)
            ' The item's click (answered Yes to its question) runs only while it is enabled.
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmEstructura.m_MenuEnvioCompleto, New Object() {EventArgs.Empty})
            GuiColores.Esperar()
            Check.AreEqual(1, CInt(oDb.GetScalarFromQuery(oDb.NewCommand("SELECT EnvioCompleto FROM Documentos WHERE Id_Expediente = 5 AND Id_Documento = 1"))), "the document sent in full: " & s_sMensajes)
            Check.AreEqual(1, CInt(oDb.GetScalarFromQuery(oDb.NewCommand("SELECT Envio_Completo FROM Estructura_Documental WHERE Id_Expediente = 5 AND Id_Estructura = 1"))), "its delivery closed")
            ' Each save of the structure (signing's and Envío completo's) sends the file's signature again: it stays one row.
            Check.AreEqual(1, CInt(oDb.GetScalarFromQuery(oDb.NewCommand("SELECT COUNT(*) FROM Instancias_Nuevas_Firmas"))), "one signature row for the signed file")
        End Using
    End Sub

    ''' <summary>
    ''' Alta de colegiado's function box (032 Utilidades.ObtenerFunciones and MostrarSeleccionFunciones, as the member's
    ''' box calls them on a document before the new complexity calculation): it lists the local functions with their
    ''' description and code, the one the box holds ticked.
    ''' </summary>
    <Test>
    Public Sub AltaDeColegiadoListaLasFuncionesConSuCodigo()
        EnTorneRa(AddressOf FuncionesDeColegiado)
    End Sub

    Public Shared Sub FuncionesDeColegiado()
        Part021InicioTests.CargarRecursos()
        StandInDatabase.Create("DBCentral")
        Dim asFilas As New List(Of String)
        Using oLeer As New Timer With {.Interval = 200}
            AddHandler oLeer.Tick, Sub()
                                       Dim frmCaja As SolteVan.EvlaRex.FormSeleccionElementos = Application.OpenForms.OfType(Of SolteVan.EvlaRex.FormSeleccionElementos).FirstOrDefault()
                                       If frmCaja Is Nothing OrElse Not frmCaja.Visible Then Return
                                       GuiColores.Esperar()
                                       Dim oGrid As WinDataGrid = frmCaja.GridElementos
                                       ' What the grid draws: a text cell whose rectangle holds no dark pixel shows nothing.
                                       Dim oVista As DataGridView = oGrid.Controls.OfType(Of DataGridView)().First()
                                       Dim oImagen As New System.Drawing.Bitmap(oVista.Width, oVista.Height)
                                       oVista.DrawToBitmap(oImagen, New System.Drawing.Rectangle(0, 0, oVista.Width, oVista.Height))
                                       Dim bSeVe As Func(Of Integer, Integer, Boolean) = Function(iFila, iCol)
                                                                                             Dim oCelda As System.Drawing.Rectangle = oVista.GetCellDisplayRectangle(iCol - 1, iFila - 1, True)
                                                                                             Return TypeOf oVista.Columns(iCol - 1) Is DataGridViewCheckBoxColumn OrElse Enumerable.Range(oCelda.Left, oCelda.Width).Any(Function(x) Enumerable.Range(oCelda.Top, oCelda.Height).Any(Function(y) oImagen.GetPixel(x, y).GetBrightness() < 0.3))
                                                                                         End Function
                                       For iFila As Integer = 1 To oGrid.Binder.RecordCount
                                           Dim sFila As String = ""
                                           For iCol As Integer = 1 To oGrid.Model.ColCount
                                               If Not oGrid.GetColHidden(iCol) Then sFila &= oGrid(iFila, iCol).Text.Trim() & If(bSeVe(iFila, iCol), "", " (no se ve)") & ";"
                                           Next
                                           asFilas.Add(sFila)
                                       Next
                                       frmCaja.DialogResult = DialogResult.Cancel
                                   End Sub
            oLeer.Start()
            Dim dtFunciones As DataTable = SolteVan.EvlaRex.RegistroDocumental.Utilidades.ObtenerFunciones(False, 0, 0, 0)
            SolteVan.EvlaRex.RegistroDocumental.Utilidades.MostrarSeleccionFunciones(False, dtFunciones, "Proyectista", Constantes.TiposColegiados.COLEGIADO, "", "Nombre")
        End Using
        Check.AreEqual("Proyectista;PRO;0;|Director de obra;DO;0;", String.Join("|", asFilas))
    End Sub

End Class
