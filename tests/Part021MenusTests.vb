Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports Generic.Databases
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.TorneRa.Aplicacion4

''' <summary>
''' 021's main window (MDI and MDICode): the jobs of its Herramientas, Administración, Actualizaciones and Ayuda
''' menus, each started from its menu item, in an application domain configured by 021's own App.config
''' (DBCentral is the local Access file, made from schema/TorneRa.sql).
''' </summary>
Public Class Part021MenusTests

    ''' <summary>Runs the test with 021's App.config, its local database in a fresh folder.</summary>
    Private Shared Sub EnElPrograma(ByVal oPrueba As CrossAppDomainDelegate, Optional ByVal sCarpetaPrograma As String = Nothing, Optional ByVal sUrlUpdater As String = Nothing, Optional ByVal iPuerto As Integer = 0)
        Dim sRaiz As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(sRaiz, "TorneRa.slnx"))
            sRaiz = Path.GetDirectoryName(sRaiz.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Dim sCarpeta As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "tornera-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sCarpeta, "TorneRa"))
        Directory.CreateDirectory(Path.Combine(sCarpeta, "Datos", "mdb"))
        Dim oConfig As New XmlDocument()
        oConfig.Load(Path.Combine(sRaiz, "021_SolteVanTorneRaAplicacion4", "src", "App.config"))
        If iPuerto <> 0 Then oConfig.LoadXml(oConfig.OuterXml.Replace("localhost:18021", "localhost:" & iPuerto))
        If sUrlUpdater IsNot Nothing Then CType(oConfig.SelectSingleNode("//appSettings/add[@key='UrlUpdater']"), XmlElement).SetAttribute("value", sUrlUpdater)
        Dim sConfig As String = Path.Combine(sCarpeta, "TorneRa.config")
        oConfig.Save(sConfig)
        Dim oDominio As AppDomain = AppDomain.CreateDomain("TorneRa", Nothing, New AppDomainSetup() With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = sConfig})
        Try
            oDominio.SetData("DataDirectory", If(sCarpetaPrograma, Path.Combine(sCarpeta, "TorneRa")))
            oDominio.SetData("Esquema", Path.Combine(sRaiz, "schema", "TorneRa.sql"))
            oDominio.DoCallBack(oPrueba)
        Finally
            AppDomain.Unload(oDominio)
        End Try
    End Sub

    ''' <summary>What the start leaves before the main window: the local database, the shared resources in Spanish, the colours, the signed-in owner.</summary>
    Private Shared Function Ventana(Optional ByVal sUsuario As String = "prueba") As MDI
        StandInDatabase.Run(Database.Item("DBCentral"), File.ReadAllText(CStr(AppDomain.CurrentDomain.GetData("Esquema"))))
        GuiColores.Cargar()
        Part021InicioTests.CargarRecursos()
        EstadoDeUsuario.UsuarioConectado = sUsuario
        EstadoDeUsuario.IdEntidadUsuario = "12"
        EstadoDeUsuario.UsuarioConectadoEsPropietario = True
        EstadoDeUsuario.FechaUltimaSincro = "01/03/2024"
        Dim frm As New MDI()
        Using oTimer As Timer = Respondedor(frm, New List(Of String), AddressOf Cerrar)
            frm.Show()
            GuiColores.Esperar()
        End Using
        Return frm
    End Function

    Private Shared Function Elemento(ByVal frm As MDI, ByVal sNombre As String) As WinMenuItem
        Return CType(GetType(MDI).GetProperty(sNombre, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frm), WinMenuItem)
    End Function

    ''' <summary>A timer that hands the box on top (the last modal form opened) to oRespuesta and notes what each box showed.</summary>
    Private Shared Function Respondedor(ByVal frm As MDI, ByVal oVistas As List(Of String), ByVal oRespuesta As Action(Of Form)) As Timer
        Dim oTimer As New Timer With {.Interval = 150}
        AddHandler oTimer.Tick, Sub()
                                    Dim frmArriba As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f IsNot frm AndAlso f.Modal)
                                    If frmArriba Is Nothing Then Return
                                    Dim sVista As String = frmArriba.GetType().Name & ": " & Textos(frmArriba)
                                    If oVistas.Count = 0 OrElse oVistas(oVistas.Count - 1) <> sVista Then oVistas.Add(sVista)
                                    oRespuesta(frmArriba)
                                End Sub
        oTimer.Start()
        Return oTimer
    End Function

    ''' <summary>Clicks the menu item while oRespuesta answers the boxes that open; returns what they showed.</summary>
    Private Shared Function Pulsar(ByVal frm As MDI, ByVal sElemento As String, ByVal oRespuesta As Action(Of Form)) As List(Of String)
        Dim oVistas As New List(Of String)
        Using oTimer As Timer = Respondedor(frm, oVistas, oRespuesta)
            Elemento(frm, sElemento).PerformClick()
            GuiColores.Esperar()
        End Using
        Return oVistas
    End Function

    ''' <summary>Clicks the button once the timer's tick is over, so that a box it opens gets answered too.</summary>
    Private Shared Sub Pulsado(ByVal oBoton As Button)
        oBoton.BeginInvoke(New MethodInvoker(AddressOf oBoton.PerformClick))
    End Sub

    Private Shared Sub Cerrar(ByVal f As Form)
        f.Close()
    End Sub

    Private Shared Function Textos(ByVal oControl As Control) As String
        Dim oTextos As New List(Of String)
        For Each oHijo As Control In oControl.Controls
            If oHijo.Text <> "" Then oTextos.Add(oHijo.Text)
            Dim sHijos As String = Textos(oHijo)
            If sHijos <> "" Then oTextos.Add(sHijos)
        Next
        Return String.Join(" | ", oTextos)
    End Function

    Private Shared Function Control(Of T As Control)(ByVal frm As Control, ByVal sNombre As String) As T
        Return DirectCast(frm.Controls.Find(sNombre, True)(0), T)
    End Function

    ''' <summary>Herramientas > Cambiar idioma: Spanish goes to Galician, and the window's texts with it.</summary>
    <Test>
    Public Sub CambiarIdiomaPasaAGallego()
        EnElPrograma(AddressOf CambiarIdiomaPasaAGallegoEn)
    End Sub

    Public Shared Sub CambiarIdiomaPasaAGallegoEn()
        Dim frm As MDI = Ventana()
        Dim sEspanol As String = Elemento(frm, "MenuHerramientasBackup").Text
        Check.AreEqual(0, Pulsar(frm, "MenuHerramientasCambiarIdioma", AddressOf Cerrar).Count, "no message")
        Check.AreEqual(LanguagesClass.Languages.Galician, ResourcesPool.ActualLanguage, "language")
        Check.AreEqual(ResourcesPool.GetString("TextMenuHerramientasBackup"), Elemento(frm, "MenuHerramientasBackup").Text, "item in Galician")
        frm.Close()
    End Sub

    ''' <summary>A respondent that signs in with the user and password given, then closes the message boxes.</summary>
    Private Shared Function Identificarse(ByVal sUsuario As String, ByVal sContrasena As String) As Action(Of Form)
        Return Sub(f As Form)
                   If TypeOf f Is SolteVan.EvlaRex.Seguridad.FormAutenticacion Then
                       Control(Of TextBox)(f, "TextUsuario").Text = sUsuario
                       Control(Of TextBox)(f, "TextContrasena").Text = sContrasena
                       Pulsado(Control(Of Button)(f, "WinButtonAceptar"))
                   Else
                       f.Close()
                   End If
               End Sub
    End Function

    ''' <summary>Herramientas > Login: a wrong password is refused and the user stays; the right one signs the user in.</summary>
    <Test>
    Public Sub LoginRechazaContrasenaErroneaYAceptaLaBuena()
        EnElPrograma(AddressOf LoginEn)
    End Sub

    Public Shared Sub LoginEn()
        Dim frm As MDI = Ventana()
        StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Usuarios (Id_Nombre_Usuario, Contrasena, Id_Entidad, activado) VALUES ('ana', '" &
                            Generic.ServiceComponents.Utilities.GeneraHash("clave") & "', 12, 1);")
        Dim oVistas As List(Of String) = Pulsar(frm, "MenuHerramientasLogin", Identificarse("ana", "mala"))
        Check.IsTrue(oVistas.Exists(Function(s) s.StartsWith("WinMsgForm: " & ResourcesPool.GetString("TextMDIUsuarioPasswordError"))), "refused: " & String.Join(" / ", oVistas))
        Check.AreEqual("prueba", EstadoDeUsuario.UsuarioConectado, "user kept")
        Pulsar(frm, "MenuHerramientasLogin", Identificarse("ana", "clave"))
        Check.AreEqual("ana", EstadoDeUsuario.UsuarioConectado, "signed in")
        frm.Close()
    End Sub

    ''' <summary>The screen of that type open in the main window (a tab or a box).</summary>
    Private Shared Function Pantalla(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().LastOrDefault()
    End Function

    Private Shared Function Valor(ByVal sQuery As String) As Object
        Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand(sQuery)
            Return Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        End Using
    End Function

    ''' <summary>
    ''' Administración > Autenticación: on FormGestionUsuariosTorneRa a user is deactivated (answered yes), and the
    ''' last active one is refused.
    ''' </summary>
    <Test>
    Public Sub AutenticacionDesactivaUsuarioYNoElUltimo()
        EnElPrograma(AddressOf AutenticacionEn)
    End Sub

    Public Shared Sub AutenticacionEn()
        Dim frm As MDI = Ventana()
        StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Usuarios (Id_Nombre_Usuario, Contrasena, Id_Entidad, activado) VALUES ('ana', 'x', 12, 1);" & vbLf &
                            "INSERT INTO Usuarios (Id_Nombre_Usuario, Contrasena, Id_Entidad, activado) VALUES ('luis', 'x', 13, 1);")
        Pulsar(frm, "MenuAdministracionAutenticacion", AddressOf Cerrar)
        Dim frmUsuarios As SolteVan.TorneRa.Seguridad.FormGestionUsuariosTorneRa = Pantalla(Of SolteVan.TorneRa.Seguridad.FormGestionUsuariosTorneRa)()
        Check.IsTrue(frmUsuarios IsNot Nothing, "screen open")
        Dim oLista As ListView = Control(Of ListView)(frmUsuarios, "WinListViewUsuarios")
        Dim oDesactivar As MethodInfo = GetType(SolteVan.EvlaRex.Seguridad.FormGestionUsuarios).GetMethod("MenuAltaBaja", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim Desactivar = Function(sUsuario As String) As List(Of String)
                             Dim oCajas As New List(Of String)
                             oLista.SelectedItems.Clear()
                             oLista.Items.Cast(Of ListViewItem).First(Function(o) o.Text = sUsuario).Selected = True
                             Using oTimer As Timer = Respondedor(frm, oCajas, Sub(f) f.DialogResult = DialogResult.Yes)
                                 oDesactivar.Invoke(frmUsuarios, New Object() {frmUsuarios, EventArgs.Empty})
                                 GuiColores.Esperar()
                             End Using
                             Return oCajas
                         End Function
        Desactivar("luis")
        Check.AreEqual(0, CInt(Valor("SELECT IIF(activado, 1, 0) FROM Usuarios WHERE Id_Nombre_Usuario = 'luis'")), "luis deactivated")
        Dim oVistas As List(Of String) = Desactivar("ana")
        Check.IsTrue(oVistas.Exists(Function(s) s.Contains(ResourcesPool.GetString("TextSoloQuedaUnUsuario"))), "the last one refused: " & String.Join(" / ", oVistas))
        Check.AreEqual(1, CInt(Valor("SELECT IIF(activado, 1, 0) FROM Usuarios WHERE Id_Nombre_Usuario = 'ana'")), "ana stays active")
        frm.Close()
    End Sub

    ''' <summary>Administración > Valores de usuario: what the user sets is saved as the user's values.</summary>
    <Test>
    Public Sub ValoresDeUsuarioSeGuardan()
        EnElPrograma(AddressOf ValoresEn)
    End Sub

    Public Shared Sub ValoresEn()
        Dim frm As MDI = Ventana()
        ' What a synchronisation brings: a payment channel and a delegation's store.
        StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Tipos_canales_operaciones VALUES (1, #01/01/2000#, NULL);" & vbLf &
                            "INSERT INTO Tipos_canales_operaciones_Idiomas VALUES (1, 1, 'Domiciliación', 'Domiciliación');" & vbLf &
                            "INSERT INTO datos_entidades_colegios_delegaciones (id_entidad_delegacion, codigo_delegacion) VALUES (1, 'CO');")
        Dim bAceptado As Boolean
        Dim oVistas As List(Of String) = Pulsar(frm, "MenuHerramientasValoresUsuario",
            Sub(f)
                If TypeOf f Is FormValoresTrabajoUsuario AndAlso Not bAceptado Then
                    bAceptado = True
                    Control(Of TextBox)(f, "TextBoxResena").Text = "Reforma de vivienda"
                    Control(Of CheckBox)(f, "checkBoxPedirDatosTecnicos").Checked = True
                    Control(Of ComboBox)(f, "ComboBoxAlmacenes").SelectedIndex = Control(Of ComboBox)(f, "ComboBoxAlmacenes").FindStringExact("CO")
                    Control(Of ComboBox)(f, "ComboBoxIdioma").SelectedIndex = Control(Of ComboBox)(f, "ComboBoxIdioma").FindStringExact("Galego")
                    Pulsado(Control(Of Button)(f, "buttonAceptar"))
                ElseIf Not TypeOf f Is FormValoresTrabajoUsuario Then
                    f.Close()
                End If
            End Sub)
        Check.AreEqual(1, oVistas.Count, "only the screen: " & String.Join(" / ", oVistas))
        Check.AreEqual("Reforma de vivienda", SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("DatosEconomicosResena"), "review text")
        Check.AreEqual("1", SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento"), "ask technical data")
        Check.AreEqual("2", SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("IdiomaPredefinido"), "Galician by default")
        Check.AreEqual("1", SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("Almacen"), "store")
        frm.Close()
    End Sub

    ''' <summary>Ayuda > FAQ and Ayuda en línea: the machine's opener gets the addresses of App.config.</summary>
    <Test>
    Public Sub AyudaAbreLasDireccionesConElAbridor()
        EnElPrograma(AddressOf AyudaEn)
    End Sub

    Public Shared Sub AyudaEn()
        Dim frm As MDI = Ventana()
        ' An opener that notes what it is given, first on the PATH.
        Dim sCarpeta As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "abridor-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sCarpeta)
        File.WriteAllText(Path.Combine(sCarpeta, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & Path.Combine(sCarpeta, "abiertas") & """" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(sCarpeta, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", sCarpeta & ":" & Environment.GetEnvironmentVariable("PATH"))
        Check.AreEqual(0, Pulsar(frm, "MenuAyudaFAQ", AddressOf Cerrar).Count, "no message")
        Pulsar(frm, "MenuAyudaOnline", AddressOf Cerrar)
        Threading.Thread.Sleep(500)
        Check.AreEqual(Configuration.ConfigurationManager.AppSettings("UrlFAQ") & vbLf & Configuration.ConfigurationManager.AppSettings("UrlAyudaOnLine") & vbLf,
                       File.ReadAllText(Path.Combine(sCarpeta, "abiertas")), "addresses opened")
        frm.Close()
    End Sub

    ''' <summary>Administración > Arquitectos autorizados: the owner gets FormArqAutorizados; another user is told he is not the owner.</summary>
    <Test>
    Public Sub ArquitectosAutorizadosSoloParaElPropietario()
        EnElPrograma(AddressOf ArquitectosAutorizadosEn)
    End Sub

    Public Shared Sub ArquitectosAutorizadosEn()
        Dim frm As MDI = Ventana()
        EstadoDeUsuario.UsuarioConectadoEsPropietario = False
        Dim oVistas As List(Of String) = Pulsar(frm, "MenuAdministracionArqAutorizados", AddressOf Cerrar)
        Check.IsTrue(oVistas.Count = 1 AndAlso oVistas(0).StartsWith("WinMsgForm: " & ResourcesPool.GetString("TextErrorNoPropietario")), "not the owner: " & String.Join(" / ", oVistas))
        Check.IsTrue(Pantalla(Of SolteVan.TorneRa.Arquitectos.FormArqAutorizados)() Is Nothing, "no screen")
        EstadoDeUsuario.UsuarioConectadoEsPropietario = True
        Check.AreEqual(0, Pulsar(frm, "MenuAdministracionArqAutorizados", AddressOf Cerrar).Count, "no message")
        Check.IsTrue(Pantalla(Of SolteVan.TorneRa.Arquitectos.FormArqAutorizados)() IsNot Nothing, "screen open")
        frm.Close()
    End Sub

    ''' <summary>
    ''' Administración for 'userwebcall': Certificados opens FormGestionCertificados with the members' certificates,
    ''' and Colores de usuario saves the colours chosen and applies them.
    ''' </summary>
    <Test>
    Public Sub UserwebcallCertificadosYColores()
        EnElPrograma(AddressOf UserwebcallEn)
    End Sub

    Public Shared Sub UserwebcallEn()
        Dim frm As MDI = Ventana("userwebcall")
        Dim oAdministracion As WinMenuItem = Elemento(frm, "MenuAdministracion")
        Check.IsTrue(oAdministracion.MenuItems.Contains(Elemento(frm, "MenuAdministracionCertificados")) AndAlso oAdministracion.MenuItems.Contains(Elemento(frm, "MenuHerramientasColoresUsuario")), "items of userwebcall")
        StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Certificados (Id_Certificado, Id_Entidad, Numero_Serie, Fecha_Inicio_Validez, Fecha_Fin_Validez) VALUES (4, 12, 'AA01', #01/01/2024#, #01/01/2030#);")
        Check.AreEqual(0, Pulsar(frm, "MenuAdministracionCertificados", AddressOf Cerrar).Count, "no message")
        Dim frmCertificados As SolteVan.EvlaRex.Arquitectos.FormGestionCertificados = Pantalla(Of SolteVan.EvlaRex.Arquitectos.FormGestionCertificados)()
        Check.IsTrue(frmCertificados IsNot Nothing, "certificates screen")
        Dim oCertificados As Object = Control(Of Control)(frmCertificados, "WinDataGridCertificados")
        Check.AreEqual(1, CType(CallByName(oCertificados, "DataSource", CallType.Get), DataTable).Rows.Count, "the certificate")

        Dim bAceptado As Boolean
        Pulsar(frm, "MenuHerramientasColoresUsuario",
            Sub(f)
                If TypeOf f Is FormColoresUsuario AndAlso Not bAceptado Then
                    bAceptado = True
                    Control(Of Control)(f, "labelColorForm").BackColor = Drawing.Color.FromArgb(10, 20, 30)
                    Pulsado(Control(Of Button)(f, "buttonAceptar"))
                ElseIf TypeOf f Is FormColoresUsuario Then
                    ' Aceptar saves and applies; the screen stays until it is closed.
                    Pulsado(Control(Of Button)(f, "buttonCancelar"))
                Else
                    f.Close()
                End If
            End Sub)
        Check.AreEqual("10,20,30", SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("COLORFORM").Replace(" ", ""), "saved")
        Check.AreEqual("10,20,30", Gui.Forms.ColoresDeUsuario.ColorForm.Replace(" ", ""), "applied")
        frm.Close()
    End Sub

    ''' <summary>Herramientas > Rotar PDFs: the file chosen in the dialog is rotated by the angle chosen and saved, twice in one session.</summary>
    <Test>
    Public Sub RotarPdfsGiraElFicheroElegido()
        EnElPrograma(AddressOf RotarPdfsEn)
    End Sub

    Public Shared Sub RotarPdfsEn()
        Dim frm As MDI = Ventana()
        Dim sPdf As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "rotar-" & Guid.NewGuid().ToString("N") & ".pdf")
        Using fs As New FileStream(sPdf, FileMode.Create)
            Dim oDoc As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4)
            iTextSharp.text.pdf.PdfWriter.GetInstance(oDoc, fs)
            oDoc.Open()
            oDoc.Add(New iTextSharp.text.Paragraph("Plano"))
            oDoc.Close()
        End Using
        ' Mono's file dialog opens on the desktop folder and stops on a box where the machine has none.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop, Environment.SpecialFolderOption.DoNotVerify))
        ' The same file twice in one session: the first rotation leaves it closed for the second.
        For Each iAngulo As Integer In {90, 180}
            Dim iPaso As Integer = 0
            Dim oVistas As List(Of String) = Pulsar(frm, "MenuHerramientasRotarPdfs",
                Sub(f)
                    If TypeOf f Is Generic.UtilityForms.FormRotarPdfs Then
                        iPaso += 1
                        If iPaso = 1 Then
                            Control(Of ComboBox)(f, "comboAngulo").SelectedIndex = Control(Of ComboBox)(f, "comboAngulo").FindStringExact(iAngulo.ToString())
                            Pulsado(Control(Of Button)(f, "buttonAceptar"))
                        Else
                            f.Close()
                        End If
                    ElseIf f.GetType().Name = "DialogForm" Then
                        ' Mono's file dialog: the name typed in, then Open.
                        Dim oNombre As ComboBox = Todos(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                        oNombre.Text = sPdf
                        Pulsado(Todos(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Open"))
                    Else
                        f.Close()
                    End If
                End Sub)
            Check.IsTrue(oVistas.Exists(Function(s) s.StartsWith("WinMsgForm: 1 ")), "one file rotated: " & String.Join(" / ", oVistas))
            Dim oLector As New iTextSharp.text.pdf.PdfReader(sPdf)
            Check.AreEqual(1, oLector.NumberOfPages, "page kept")
            Check.AreEqual(iAngulo, oLector.GetPageRotation(1), "page rotated")
            oLector.Close()
        Next
        frm.Close()
    End Sub

    Private Shared Function Todos(ByVal oControl As Control) As List(Of Control)
        Dim oTodos As New List(Of Control)
        For Each oHijo As Control In oControl.Controls
            oTodos.Add(oHijo)
            oTodos.AddRange(Todos(oHijo))
        Next
        Return oTodos
    End Function

    ''' <summary>
    ''' Herramientas > Copia de seguridad and Restaurar: the local database goes to the folder chosen, and comes back
    ''' from the copy's folder (as a copy, answered No to moving it). The program's folder is the tests' own, as the
    ''' backup reads the database's folder beside the program (..\Datos\mdb).
    ''' </summary>
    <Test>
    Public Sub CopiaDeSeguridadYRestauracion()
        Dim sDatos As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "Datos"))
        If Directory.Exists(sDatos) Then Directory.Delete(sDatos, True)
        Directory.CreateDirectory(Path.Combine(sDatos, "mdb"))
        Directory.CreateDirectory(Path.Combine(sDatos, "Documentos", "E-1"))
        File.WriteAllText(Path.Combine(sDatos, "Documentos", "E-1", "plano.pdf"), "%PDF-1.4")
        ' The program runs from its folder, as the launcher starts it: the restore clears the configured folders from there.
        Dim sActual As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Try
            EnElPrograma(AddressOf CopiaDeSeguridadEn, AppDomain.CurrentDomain.BaseDirectory)
        Finally
            Directory.SetCurrentDirectory(sActual)
            Directory.Delete(sDatos, True)
        End Try
    End Sub

    ''' <summary>A respondent that picks the folder in the folder dialog and closes every other box: Yes to the one saying sSi, else No.</summary>
    Private Shared Function Carpeta(ByVal sCarpeta As String, Optional ByVal sSi As String = Nothing) As Action(Of Form)
        Return Sub(f As Form)
                   If f.GetType().Name = "DialogForm" Then
                       Dim oDialogo As Object = f.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                       CType(oDialogo, FolderBrowserDialog).SelectedPath = sCarpeta
                       Pulsado(CType(GetType(FolderBrowserDialog).GetField("okButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oDialogo), Button))
                   Else
                       f.DialogResult = If(sSi IsNot Nothing AndAlso Textos(f).Contains(sSi), DialogResult.Yes, DialogResult.No)
                       f.Close()
                   End If
               End Sub
    End Function

    Public Shared Sub CopiaDeSeguridadEn()
        Dim frm As MDI = Ventana()
        StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Usuarios (Id_Nombre_Usuario, Contrasena, Id_Entidad, activado) VALUES ('ana', 'x', 12, 1);")
        Dim sCopias As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "copias-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sCopias)
        Dim oVistas As List(Of String) = Pulsar(frm, "MenuHerramientasBackup", Carpeta(sCopias))
        Check.IsTrue(oVistas.Exists(Function(s) s.Contains(ResourcesPool.GetString("TextCopiaDeSeguridadFinalizada"))), "backup done: " & String.Join(" / ", oVistas))
        Dim asCopias() As String = Directory.GetDirectories(sCopias)
        Check.AreEqual(1, asCopias.Length, "the copy's folder")
        Check.IsTrue(File.Exists(Path.Combine(asCopias(0), "mdb", "TorneRa.mdb")), "the database in the copy")
        Check.IsTrue(File.Exists(Path.Combine(asCopias(0), "Documentos", "E-1", "plano.pdf")), "the documents in the copy")
        Check.IsTrue(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "Datos", "mdb", "TorneRa.mdb")), "the database left in its folder")
        Check.AreEqual("ana", CStr(Valor("SELECT Id_Nombre_Usuario FROM Usuarios")), "the database read after the backup")
        ' The database open across the restore, as the connection of an ended transaction stays open.
        Dim dbConexion As IDbConnection = Database.Item("DBCentral").OpenConnection()
        ' A file saved in the documents folder after the copy: the restore clears the folder before it copies the backup's.
        Dim sPosterior As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "Datos", "Documentos", "E-1", "posterior.pdf")
        File.WriteAllText(sPosterior, "%PDF-1.4")
        oVistas = Pulsar(frm, "MenuHerramientasRestore", Carpeta(asCopias(0), ResourcesPool.GetString("TextPreguntaRestoreCopiaSeguridad")))
        Check.IsTrue(oVistas.Exists(Function(s) s.Contains(ResourcesPool.GetString("TextRestauracionCopiaDeSeguridadFinalizada"))), "restored: " & String.Join(" / ", oVistas))
        Check.IsTrue(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "Datos", "Documentos", "E-1", "plano.pdf")) AndAlso Not File.Exists(sPosterior), "the documents folder as the copy holds it")
        Check.AreEqual("ana", CStr(Valor("SELECT Id_Nombre_Usuario FROM Usuarios")), "the database back")
        ' The program goes on writing to it (the restore copies over the open database, as it must on Windows).
        StandInDatabase.Run(Database.Item("DBCentral"), "UPDATE Usuarios SET activado = 0 WHERE Id_Nombre_Usuario = 'ana';")
        Database.Item("DBCentral").CloseConnection(dbConexion)
        frm.Close()
    End Sub

    ''' <summary>Actualizaciones > Comprueba nueva versión: the college's manifest offers another version, so the update is offered (answered No).</summary>
    <Test>
    Public Sub CompruebaNuevaVersionLaOfrece()
        Dim sManifiesto As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "manifiesto-" & Guid.NewGuid().ToString("N") & ".xml")
        File.WriteAllText(sManifiesto, "<Actualizacion><Version>TorneRa.2</Version><Fichero>SolteVan.TorneRa.Aplicacion4.exe</Fichero></Actualizacion>")
        EnElPrograma(AddressOf CompruebaNuevaVersionEn, Nothing, New Uri(sManifiesto).AbsoluteUri)
    End Sub

    Public Shared Sub CompruebaNuevaVersionEn()
        Dim frm As MDI = Ventana()
        Dim oVistas As List(Of String) = Pulsar(frm, "MenuHerramientasCompruebaNuevaVersion", Sub(f) f.DialogResult = DialogResult.No)
        Check.IsTrue(oVistas.Count = 1 AndAlso oVistas(0).Contains(ResourcesPool.GetString("TextPreguntaActualizarVersion")), "update offered: " & String.Join(" / ", oVistas))
        frm.Close()
    End Sub

    ''' <summary>Actualizaciones > Comprobar actualizaciones de versión: the steps of the shipped versions run again on the local database, which ends at the newest.</summary>
    <Test>
    Public Sub ComprobarActualizacionesVersionLlegaALaUltima()
        Dim sCarpeta As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "version-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sCarpeta)
        For Each sFichero As String In {"Versiones.xml", "VersionActual.xml", "SolteVan.TorneRa.Aplicacion4.exe"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sFichero), Path.Combine(sCarpeta, sFichero))
        Next
        Dim sActual As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(sCarpeta)
        Try
            EnElPrograma(AddressOf ComprobarActualizacionesVersionEn)
        Finally
            Directory.SetCurrentDirectory(sActual)
        End Try
        Check.IsTrue(File.ReadAllText(Path.Combine(sCarpeta, "VersionActual.xml")).Contains("<Numero>20</Numero>"), "the version written")
    End Sub

    Public Shared Sub ComprobarActualizacionesVersionEn()
        Dim frm As MDI = Ventana()
        Dim oVistas As List(Of String) = Pulsar(frm, "MenuAdministracionComprobarActualizacionesVersion", AddressOf Cerrar)
        Check.IsTrue(oVistas.Count = 1 AndAlso oVistas(0).Contains(ResourcesPool.GetString("TextVerificacionFinalizado")), "checked: " & String.Join(" / ", oVistas))
        Check.AreEqual("0|0", SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento") & "|" & SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento"), "a new document's steps, as App.config gives them")
        frm.Close()
    End Sub

    ''' <summary>
    ''' Administración > Alta de autorizado: a second member, typed by number, is checked against the web-service stand-in and
    ''' authorised on the local file (not as the owner); a number the college does not know is refused.
    ''' </summary>
    <Test>
    Public Sub AltaDeAutorizadoRegistraAlSegundoColegiado()
        Using oEntorno As New Part021EnviarRecibirTests.Entorno()
            oEntorno.Servidor("INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (9, 1, '11111111H');" & vbLf &
                              "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, EsArquitecto) VALUES (9, 'Arquitecto', 'Autorizado', 'Segundo', 1);" & vbLf &
                              "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (5678, 9, 1);" & vbLf)
            EnElPrograma(AddressOf AltaDeAutorizadoEn, Nothing, Nothing, Part021EnviarRecibirTests.PUERTO)
        End Using
    End Sub

    Public Shared Sub AltaDeAutorizadoEn()
        Dim frm As MDI = Ventana()
        AjustesDelPrograma()
        Dim Alta = Function(sNumero As String) As List(Of String)
                       Return Pulsar(frm, "MenuHerramientasAltaAutorizado",
                           Sub(f)
                               If TypeOf f Is FormInputBox Then
                                   Control(Of TextBox)(f, "TextBoxRespuesta").Text = sNumero
                                   Pulsado(Control(Of Button)(f, "WinButtonAceptar"))
                               Else
                                   f.Close()
                               End If
                           End Sub)
                   End Function
        Dim oVistas As List(Of String) = Alta("9999")
        Check.IsTrue(oVistas.Exists(Function(s) s.Contains(ResourcesPool.GetString("TextMessageAltaAutorizadoNumColegiadoNoExisteEnSistema"))), "unknown number refused: " & String.Join(" / ", oVistas))
        Check.AreEqual(0, CInt(Valor("SELECT COUNT(*) FROM arq_autorizados")), "nobody authorised")
        oVistas = Alta("5678")
        Check.IsTrue(oVistas.Exists(Function(s) s.Contains(ResourcesPool.GetString("TextMessageAltaAutorizadoNumColegiadoValidoEnSistema"))), "number checked: " & String.Join(" / ", oVistas))
        Check.AreEqual(0, CInt(Valor("SELECT IIF(esPropietario, 1, 0) FROM arq_autorizados WHERE id_colegiado = 5678")), "authorised, not as the owner")
        frm.Close()
    End Sub

    ''' <summary>
    ''' Actualizaciones > Obtener últimos archivos de la versión: answered Aceptar, the program starts its updater from its folder and
    ''' closes; the updater gets the files of the list that the web-service stand-in serves and notes the list's version.
    ''' </summary>
    <Test>
    Public Sub ObtenerUltimosArchivosTraeLosDeLaVersion()
        Dim sCarpeta As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "ultimos-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sCarpeta)
        For Each sFichero As String In {"Versiones.xml", "ObtenerFicherosUltimaVersion.exe", "ObtenerFicherosUltimaVersion.exe.config"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sFichero), Path.Combine(sCarpeta, sFichero))
        Next
        Dim sConfig As String = Path.Combine(sCarpeta, "ObtenerFicherosUltimaVersion.exe.config")
        File.WriteAllText(sConfig, File.ReadAllText(sConfig).Replace("localhost:18021", "localhost:" & Part021EnviarRecibirTests.PUERTO))
        Dim sActual As String = Directory.GetCurrentDirectory()
        Using oEntorno As New Part021EnviarRecibirTests.Entorno()
            Directory.SetCurrentDirectory(sCarpeta)
            Try
                EnElPrograma(AddressOf ObtenerUltimosArchivosEn)
            Finally
                Directory.SetCurrentDirectory(sActual)
            End Try
            Dim sVersiones As String = Path.Combine(sCarpeta, "Versiones.xml")
            For i As Integer = 1 To 100
                If File.ReadAllText(sVersiones).Contains("<Nombre>TorneRa 4.20b</Nombre>") Then Exit For
                Threading.Thread.Sleep(200)
            Next
            Check.IsTrue(File.ReadAllText(sVersiones).Contains("<Nombre>TorneRa 4.20b</Nombre>"), "the version of the files noted")
            Check.IsTrue(File.ReadAllText(Path.Combine(sCarpeta, "SincroVersion.xml")).Contains("<Sincro>1</Sincro>"), "the version's files got")
        End Using
    End Sub

    Public Shared Sub ObtenerUltimosArchivosEn()
        Dim frm As MDI = Ventana()
        Dim oVistas As List(Of String) = Pulsar(frm, "MenuAdministracionObtenerUltimosArchivosVersion", Sub(f) f.DialogResult = DialogResult.OK)
        Check.IsTrue(oVistas.Count = 1 AndAlso oVistas(0).Contains(ResourcesPool.GetString("TextMessageObtencionFicherosUltimaVersion")), "asked: " & String.Join(" / ", oVistas))
        Check.IsTrue(frm.IsDisposed, "the program closed")
    End Sub

    ''' <summary>Ayuda > Acerca de: the about screen shows the shipped version's name.</summary>
    <Test>
    Public Sub AcercaDeMuestraLaVersion()
        Dim sActual As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Try
            EnElPrograma(AddressOf AcercaDeEn)
        Finally
            Directory.SetCurrentDirectory(sActual)
        End Try
    End Sub

    Public Shared Sub AcercaDeEn()
        Dim frm As MDI = Ventana()
        Elemento(frm, "MenuAyudaAcercaDe").PerformClick()
        Dim frmAcerca As Generic.UtilityForms.FormSplash = Application.OpenForms.OfType(Of Generic.UtilityForms.FormSplash)().Single()
        Check.IsTrue(frmAcerca.StatusText.Contains("TorneRa 4.20"), "version shown: " & frmAcerca.StatusText)
        frmAcerca.Close()
        frm.Close()
    End Sub

    ''' <summary>
    ''' A certificate of the college's authority (TIPOS_Entidades_Certificadoras) put with its key into the user's store
    ''' (Mono's CurrentUser My, as start.sh does: certmgr) for the test, and taken out again; its serial number is random unless given.
    ''' bEnToken puts it on the token too (016's ImportPFX, as start.sh's TOKEN=1 does).
    ''' </summary>
    Friend Shared Function EnAlmacen(Optional ByVal sNombre As String = "CN=PRUEBA FIRMA - COLEXIO ARQUITECTOS GALICIA-CA", Optional ByVal lSerie As Long = 0, Optional ByVal sEmisor As String = Nothing, Optional ByVal bEnToken As Boolean = False) As X509Certificate2
        Dim oCert As X509Certificate2
        Do  ' Mono reads back the key of only some of the PFX files it writes (start.sh meets it too): a new key until it does
            oCert = Part001Tests.CrearCertificado(sNombre, If(lSerie = 0, New Random().Next(&H100000, &H7FFFFFFF), lSerie), sEmisor)
        Loop While New X509Certificate2(oCert.Export(X509ContentType.Pkcs12, "clave"), "clave").PrivateKey Is Nothing
        Dim sFichero As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "cert-" & Guid.NewGuid().ToString("N"))
        File.WriteAllBytes(sFichero & ".cer", oCert.Export(X509ContentType.Cert))
        File.WriteAllBytes(sFichero & ".pfx", oCert.Export(X509ContentType.Pkcs12, "clave"))
        For Each sArgumentos As String In {"-add -c My """ & sFichero & ".cer""", "-importKey -c -p clave My """ & sFichero & ".pfx"""}
            Using oProceso As Process = Process.Start(New ProcessStartInfo("certmgr", sArgumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True})
                oProceso.StandardOutput.ReadToEnd()
                oProceso.WaitForExit()
            End Using
        Next
        If bEnToken Then Call New Generic.Security.Authentication().ImportPFX(0, sFichero & ".pfx", "clave", "", "")
        Return oCert
    End Function

    Friend Shared Sub FueraDelAlmacen(ByVal oCert As X509Certificate2)
        Call New Generic.Security.Authentication().DeleteCertificate(0)
        Using oAlmacen As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            oAlmacen.Open(OpenFlags.ReadWrite)
            oAlmacen.Remove(oCert)
        End Using
    End Sub

    ''' <summary>
    ''' Waits for the certificate list's refresh thread of FormCertificadosCliente to end (it stops at its next turn once
    ''' the screen closes), as the test's application domain would abort it on unloading and its handler then shows a box.
    ''' </summary>
    Friend Shared Sub SinRefresco(ByVal frmCertificados As Form)
        If frmCertificados Is Nothing Then Return
        Dim oCodigo As Object = frmCertificados.GetType().GetProperty("m_frmCertificadosClienteCode", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmCertificados)
        Dim oHilo As Threading.Thread = CType(oCodigo.GetType().GetField("m_oThreadRefresh", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oCodigo), Threading.Thread)
        If oHilo IsNot Nothing Then oHilo.Join(10000)
    End Sub

    ''' <summary>In FormCertificadosCliente, the row of the certificate (by its serial number) chosen and Aceptar pressed.</summary>
    Friend Shared Sub Elegir(ByVal f As Form, ByVal oCert As X509Certificate2)
        Dim oLista As ListView = Control(Of ListView)(f, "listViewCertificados")
        Dim oFila As ListViewItem = oLista.Items.Cast(Of ListViewItem)().FirstOrDefault(Function(o) o.SubItems(3).Text = oCert.GetSerialNumberString())
        If oFila Is Nothing Then Return
        oLista.SelectedItems.Clear()
        oFila.Selected = True
        Pulsado(Control(Of Button)(f, "WinButtonAceptar"))
    End Sub

    ''' <summary>
    ''' Herramientas > Firmar PDF: the PDF chosen in the file dialog is signed with the certificate chosen in
    ''' FormCertificadosCliente (001's CE2), and the program's own check of the signatures passes.
    ''' </summary>
    <Test>
    Public Sub FirmarPdfFirmaElFicheroElegido()
        Dim sActual As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        Try
            EnElPrograma(AddressOf FirmarPdfEn)
        Finally
            Directory.SetCurrentDirectory(sActual)
        End Try
    End Sub

    Public Shared Sub FirmarPdfEn()
        Dim frm As MDI = Ventana()
        Dim sPdf As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "firmar-" & Guid.NewGuid().ToString("N") & ".pdf")
        Using fs As New FileStream(sPdf, FileMode.Create)
            Dim oDoc As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4)
            iTextSharp.text.pdf.PdfWriter.GetInstance(oDoc, fs)
            oDoc.Open()
            oDoc.Add(New iTextSharp.text.Paragraph("Memoria"))
            oDoc.Close()
        End Using
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop, Environment.SpecialFolderOption.DoNotVerify))
        Dim oCert As X509Certificate2 = EnAlmacen()
        Dim frmCertificados As Form = Nothing
        Try
            Dim oVistas As List(Of String) = Pulsar(frm, "MenuHerramientasFirmarPdf",
                Sub(f)
                    If f.GetType().Name = "DialogForm" Then
                        Dim oNombre As ComboBox = Todos(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                        oNombre.Text = sPdf
                        Pulsado(Todos(f).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Open"))
                    ElseIf TypeOf f Is SolteVan.EvlaRex.Seguridad.FormCertificadosCliente Then
                        frmCertificados = f
                        Elegir(f, oCert)
                    Else
                        f.Close()
                    End If
                End Sub)
            Check.IsTrue(oVistas.Exists(Function(s) s.StartsWith("WinMsgForm: " & ResourcesPool.GetString("TextFirmadoConExito"))), "signed: " & String.Join(" / ", oVistas))
        Finally
            SinRefresco(frmCertificados)
            FueraDelAlmacen(oCert)
        End Try
        Dim oFirmantes As ArrayList = New AldeVex.CEv2.CE2().ObtenerCertificadosDocumento(sPdf, False)
        Check.AreEqual(1, oFirmantes.Count, "one signature")
        Check.AreEqual(oCert.Thumbprint, New X509Certificate2(CType(oFirmantes(0), Org.BouncyCastle.X509.X509Certificate).GetEncoded()).Thumbprint, "by the certificate chosen")
        Check.IsTrue(New SolteVan.EvlaRex.Seguridad.CertificadoTORTAFEN().VerificarIntegridadFirmas(sPdf), "the signature verifies")
        frm.Close()
    End Sub

    ''' <summary>Herramientas > Ver certificados: FormCertificadosCliente lists the certificates of the user's store.</summary>
    <Test>
    Public Sub VerCertificadosLosLista()
        EnElPrograma(AddressOf VerCertificadosEn)
    End Sub

    Public Shared Sub VerCertificadosEn()
        Dim frm As MDI = Ventana()
        Dim oCert As X509Certificate2 = EnAlmacen()
        Dim asSeries As New List(Of String)
        Dim frmCertificados As Form = Nothing
        Try
            Dim oVistas As List(Of String) = Pulsar(frm, "MenuHerramientasVerCertificados",
                Sub(f)
                    If TypeOf f Is SolteVan.EvlaRex.Seguridad.FormCertificadosCliente Then
                        frmCertificados = f
                        asSeries.AddRange(Control(Of ListView)(f, "listViewCertificados").Items.Cast(Of ListViewItem)().Select(Function(o) o.SubItems(3).Text))
                        Pulsado(Control(Of Button)(f, "WinButtonCancelar"))
                    Else
                        f.Close()
                    End If
                End Sub)
            Check.IsTrue(oVistas.Count = 1 AndAlso oVistas(0).StartsWith("FormCertificadosCliente"), "the screen only: " & String.Join(" / ", oVistas))
        Finally
            SinRefresco(frmCertificados)
            FueraDelAlmacen(oCert)
        End Try
        Check.IsTrue(asSeries.Contains(oCert.GetSerialNumberString()), "the certificate listed: " & String.Join(", ", asSeries))
        frm.Close()
    End Sub

    ''' <summary>
    ''' 020's My.Settings (the old web service's address, which the clock check calls) reads the process's own
    ''' configuration under Mono, not this domain's: it gets the addresses that this domain's App.config gives. And the
    ''' improved web service's address, as the start takes it.
    ''' </summary>
    Private Shared Sub AjustesDelPrograma()
        Dim oSeccion As Configuration.ClientSettingsSection = CType(Configuration.ConfigurationManager.GetSection("applicationSettings/SolteVan.TorneRa.My.MySettings"), Configuration.ClientSettingsSection)
        Dim oAjustes As Configuration.ApplicationSettingsBase = CType(GetType(SolteVan.TorneRa.MejoraEnviarRecibir).Assembly.GetType("SolteVan.TorneRa.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        For Each oAjuste As Configuration.SettingElement In oSeccion.Settings
            oAjustes(oAjuste.Name) = oAjuste.Value.ValueXml.InnerText
        Next
        ' What the start does first: the college's newest version names the improved web service's address.
        SolteVan.TorneRa.Util_EnviarRecibir.CompruebaVersionActualizacion(False)
    End Sub

    ''' <summary>
    ''' Herramientas > Sincroniza tabla de certificados: the server's certificates of the members the installation
    ''' authorises come through the web-service stand-in into the local Certificados.
    ''' </summary>
    <Test>
    Public Sub SincronizaTablaCertificadosTraeLosDelServidor()
        Using oEntorno As New Part021EnviarRecibirTests.Entorno()
            oEntorno.Servidor("INSERT INTO Certificados (Id_Certificado, Id_Entidad, NombreContenedor, Numero_Serie, Id_Autoridad_Certificacion, Fecha_Inicio_Validez, Fecha_Fin_Validez, Id_Tipo_Uso_Certificado, Ultima_Modificacion_Fecha) " &
                              "VALUES (7, 8, '', '1A2B3C4D', 1, '2024-01-01', '2030-01-01', 1, '2024-01-01');" & vbLf)
            EnElPrograma(AddressOf SincronizaTablaCertificadosEn, Nothing, Nothing, Part021EnviarRecibirTests.PUERTO)
        End Using
    End Sub

    Public Shared Sub SincronizaTablaCertificadosEn()
        Dim frm As MDI = Ventana()
        EstadoDeUsuario.IdEntidadUsuario = "8"
        StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');" & vbLf &
                            "INSERT INTO ARQ_Colegiados (id_entidad, id_colegiado, Id_Tipo_Colegiado) VALUES (8, 1234, 1);" & vbLf &
                            "INSERT INTO arq_autorizados (id_entidad, id_colegiado, esPropietario, Firma_Instalacion) VALUES (8, 1234, 1, 'firma');")
        AjustesDelPrograma()
        Dim oVistas As List(Of String) = Pulsar(frm, "MenuHerramientasSincronizaTablaCertificados", AddressOf Cerrar)
        Check.IsTrue(oVistas.Exists(Function(s) s.Contains(ResourcesPool.GetString("TextSincronizacionOK"))), "done: " & String.Join(" / ", oVistas))
        Check.AreEqual("1A2B3C4D", CStr(Valor("SELECT Numero_Serie FROM Certificados WHERE Id_Certificado = 7 AND Id_Entidad = 8")), "the server's certificate")
        frm.Close()
    End Sub

    ''' <summary>
    ''' The first start's check of the owner's certificate (020 AutenticacionTorneRa.ComprobarFirmaColegiadoPropietario, as
    ''' 021's start calls it): his certificate, chosen in the selection, signs the installation; the token's PIN (TokenPIN)
    ''' is asked first only when the token holds that certificate, not when the token is empty.
    ''' </summary>
    <Test>
    Public Sub PrimerInicioPidePinSoloConElCertificadoEnElToken()
        EnElPrograma(AddressOf PrimerInicioEn)
    End Sub

    Public Shared Sub PrimerInicioEn()
        Dim frm As MDI = Ventana()
        EstadoDeUsuario.IdEntidadUsuario = "8"
        StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (8, 1, '00000000T');" & vbLf &
                            "INSERT INTO ARQ_Colegiados (id_entidad, id_colegiado, Id_Tipo_Colegiado) VALUES (8, 1234, 1);" & vbLf &
                            "INSERT INTO arq_autorizados (id_entidad, id_colegiado, esPropietario) VALUES (8, 1234, 1);")
        For Each bEnToken As Boolean In {False, True}
            Dim oCert As X509Certificate2 = EnAlmacen(bEnToken:=bEnToken)
            StandInDatabase.Run(Database.Item("DBCentral"), "UPDATE arq_autorizados SET Firma_Instalacion = NULL;" & vbLf & "DELETE FROM Certificados;" & vbLf &
                                "INSERT INTO Certificados (Id_Certificado, Id_Entidad, NombreContenedor, Numero_Serie, Id_Autoridad_Certificacion, Fecha_Inicio_Validez, Fecha_Fin_Validez, Id_Tipo_Uso_Certificado) VALUES (7, 8, '', '" &
                                oCert.SerialNumber & "', 1, #01/01/2024#, #01/01/2040#, 1);")
            Dim oVistas As New List(Of String)
            Dim frmCertificados As Form = Nothing
            Dim bFirmada As Boolean
            Try
                Using oTimer As Timer = Respondedor(frm, oVistas,
                    Sub(f)
                        If TypeOf f Is SolteVan.EvlaRex.Seguridad.FormCertificadosCliente Then
                            frmCertificados = f
                            Elegir(f, oCert)
                        ElseIf TypeOf f Is FormInputBox Then
                            Control(Of TextBox)(f, "TextBoxRespuesta").Text = "0000"
                            Pulsado(Control(Of Button)(f, "WinButtonAceptar"))
                        Else
                            f.Close()
                        End If
                    End Sub)
                    bFirmada = New SolteVan.TorneRa.AutenticacionTorneRa().ComprobarFirmaColegiadoPropietario()
                End Using
            Finally
                SinRefresco(frmCertificados)
                FueraDelAlmacen(oCert)
            End Try
            Check.IsTrue(bFirmada AndAlso Not IsDBNull(Valor("SELECT Firma_Instalacion FROM arq_autorizados")), "the installation signed (token " & bEnToken & "): " & String.Join(" / ", oVistas))
            Check.AreEqual(bEnToken, oVistas.Exists(Function(s) s.StartsWith("FormInputBox")), "the PIN asked (token " & bEnToken & "): " & String.Join(" / ", oVistas))
        Next
        frm.Close()
    End Sub

    ''' <summary>
    ''' Herramientas > Renovar certificado: past the connection check with the college (the stand-in), the member's token
    ''' (his certificate on it) is his by the local Certificados; the college has no renewed
    ''' certificate for him, so the renewal ends in the expiry check of his certificates, as its code handles it.
    ''' </summary>
    <Test>
    Public Sub RenovarCertificadoSinCertificadoPendiente()
        Using oEntorno As New Part021EnviarRecibirTests.Entorno()
            EnElPrograma(AddressOf RenovarCertificadoEn, Nothing, Nothing, Part021EnviarRecibirTests.PUERTO)
        End Using
    End Sub

    Public Shared Sub RenovarCertificadoEn()
        Dim frm As MDI = Ventana()
        EstadoDeUsuario.IdEntidadUsuario = "8"
        AjustesDelPrograma()
        StandInDatabase.Run(Database.Item("DBCentral"), "INSERT INTO Certificados (Id_Certificado, Id_Entidad, NombreContenedor, Numero_Serie, Fecha_Inicio_Validez, Fecha_Fin_Validez) VALUES (7, 8, '', '1A2B3C4D', #01/01/2024#, #01/01/2030#);")
        Dim oCert As X509Certificate2 = EnAlmacen(bEnToken:=True)
        Dim oVistas As List(Of String)
        Try
            oVistas = Pulsar(frm, "MenuHerramientasRenuevaCertificado", AddressOf Cerrar)
        Finally
            FueraDelAlmacen(oCert)
        End Try
        Check.IsTrue(oVistas.Count = 1 AndAlso (oVistas(0).Contains(ResourcesPool.GetString("TextMessageFaltaRequisitosSolicitarNuevoCertificado")) OrElse oVistas(0).Contains(ResourcesPool.GetString("TextMessageNoEsNecesarioSolicitarNuevoCertificado"))), "the expiry check: " & String.Join(" / ", oVistas))
        frm.Close()
    End Sub

End Class
