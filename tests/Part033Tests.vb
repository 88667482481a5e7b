Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex.Seguridad

''' <summary>
''' 033 SolteVan.EvlaRex.Seguridad: TorneRa's login (FormAutenticacion, as ModuloPrincipal shows it) checks the
''' user and password against the server's users on the database stand-in; Permisos reads the user's rights.
''' </summary>
Public Class Part033Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>User ana (entity 10, delegation 3) with password "secreto", as the server keeps it (its hash).</summary>
    Private Shared Function NuevaBase() As DBProvider
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO DATOS_ENTIDADES_Colegios_Delegaciones (Id_Entidad_Delegacion, Codigo_Delegacion) VALUES (3, 'COR');" & vbLf &
            "INSERT INTO SEG_Usuarios (Id_Nombre_Usuario, Contrasena, Activo, Id_Entidad, Id_Entidad_Delegacion) VALUES ('ana', '" & Utilities.GeneraHash("secreto") & "', 1, 10, 3);" & vbLf)
        Return oDatabase
    End Function

    ''' <summary>Shows the login as TorneRa's start does, types the user and password and accepts.</summary>
    Private Shared Function Entrar(ByVal sUsuario As String, ByVal sContrasena As String, ByRef iIdEntidad As Integer) As Boolean
        Dim bCancelado As Boolean
        Dim bTornera As Boolean = SolteVan.ComponentesDeServidor.Constantes.TORNERA
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        Try
            Using frm As New FormAutenticacion
                AddHandler frm.Shown, Sub()
                                          frm.Controls.Find("TextUsuario", True)(0).Text = sUsuario
                                          frm.Controls.Find("TextContrasena", True)(0).Text = sContrasena
                                          DirectCast(frm.Controls.Find("WinButtonAceptar", True)(0), Button).PerformClick()
                                      End Sub
                Entrar = frm.Autenticado(bCancelado)
                iIdEntidad = frm.IdEntidadUsuario
                Check.IsTrue(Not bCancelado, "accepted, not cancelled")
            End Using
        Finally
            SolteVan.ComponentesDeServidor.Constantes.TORNERA = bTornera
        End Try
    End Function

    ''' <summary>The right password lets the user in as its entity; a wrong one is refused.</summary>
    <Test>
    Public Sub LoginAcceptsRightPasswordAndRefusesWrongOne()
        NuevaBase()
        Dim iIdEntidad As Integer
        Check.IsTrue(Entrar("ana", "secreto", iIdEntidad), "right password")
        Check.AreEqual(10, iIdEntidad, "the user's entity")
        Check.IsTrue(Not Entrar("ana", "otra", iIdEntidad), "wrong password")
        Check.IsTrue(Not Entrar("pepe", "secreto", iIdEntidad), "unknown user")
    End Sub

    ''' <summary>The college's domain typed after the user name is left out before the check.</summary>
    <Test>
    Public Sub LoginLeavesOutTheCollegeDomain()
        NuevaBase()
        Dim iIdEntidad As Integer
        Check.IsTrue(Entrar("ana@tortafen.es", "secreto", iIdEntidad), "user with the domain")
    End Sub

    ''' <summary>TorneRa's start goes on only once CAPICOM is found: here the stand-in beside the program.</summary>
    <Test>
    Public Sub StartFindsCapicomStandIn()
        Check.IsTrue(IO.File.Exists(IO.Path.Combine(Application.StartupPath, "CAPICOM.dll")), "the stand-in is beside the program")
        Check.IsTrue(Autenticacion.ComprobarCapicom(), "CAPICOM found")
    End Sub

    ''' <summary>
    ''' A file is signed in its place with the user's certificate (through CE2, with Part001's configuration);
    ''' a protected file is left unsigned.
    ''' </summary>
    <Test>
    Public Sub FirmarArchivoSignsUnprotectedPdfOnly()
        Dim oPart001 As New Part001Tests()
        Dim oCert As Security.Cryptography.X509Certificates.X509Certificate2 = Part001Tests.CrearCertificado()
        Dim sPdf As String = oPart001.CrearPdf("firmar.pdf", 1)
        Dim sProtegido As String = Path.Combine(Path.GetDirectoryName(sPdf), "protegido.pdf")
        Dim dFechaFirma As DateTime
        Dim oCertificado As New CertificadoTORTAFEN()

        Check.IsTrue(oCertificado.FirmarArchivo(sPdf, oCert, 0, dFechaFirma), "signed")
        Dim oFirmantes As ArrayList = New AldeVex.CEv2.CE2().ObtenerCertificadosDocumento(sPdf, False)
        Check.AreEqual(1, oFirmantes.Count, "one signer")

        Call New AldeVex.CEv2.CE2().ProtegePdf(oPart001.CrearPdf("libre.pdf", 1), sProtegido, "propietario")
        Check.IsTrue(oCertificado.ArchivoProtegido(sProtegido), "protected")
        Check.IsTrue(Not oCertificado.FirmarArchivo(sProtegido, oCert, 0, dFechaFirma), "a protected file is not signed")
    End Sub

    ''' <summary>The user holds the functionalities granted (keyed 2^n) and no other.</summary>
    <Test>
    Public Sub PermisosHoldGrantedFunctionalitiesOnly()
        Dim oDatabase As DBProvider = NuevaBase()
        StandInDatabase.Run(oDatabase,
            "INSERT INTO TIPOS_SEG_Funcionalidades (Id_Funcionalidad, Descripcion, ClavePotenciaDeDos) VALUES (5, 'Administrador', 32);" & vbLf &
            "INSERT INTO TIPOS_SEG_Funcionalidades (Id_Funcionalidad, Descripcion, ClavePotenciaDeDos) VALUES (2, 'Registro', 4);" & vbLf &
            "INSERT INTO TIPOS_SEG_Funcionalidades (Id_Funcionalidad, Descripcion, ClavePotenciaDeDos) VALUES (4, 'Gestor', 16);" & vbLf &
            "INSERT INTO SEG_Permisos (Id_Nombre_Usuario, Id_Funcionalidad) VALUES ('ana', 5);" & vbLf &
            "INSERT INTO SEG_Permisos (Id_Nombre_Usuario, Id_Funcionalidad) VALUES ('ana', 2);" & vbLf)
        Dim oPermisos As New Permisos("ana")
        Check.IsTrue(oPermisos.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal), "granted (32)")
        Check.IsTrue(oPermisos.TienePermisosPara(Permisos.Funcionalidades.GestionYRegistroDeDocumentos), "granted (4)")
        Check.IsTrue(Not oPermisos.TienePermisosPara(Permisos.Funcionalidades.GestorEconomico), "not granted (16)")
        Check.IsTrue(Not oPermisos.TienePermisosPara(Permisos.Funcionalidades.RecursosHumanos), "above the highest right")
    End Sub

    ''' <summary>
    ''' The certificate list (FormCertificadosCliente) refreshes itself every two seconds: a certificate put into the user's
    ''' store while the screen is open is listed, the timed refresh touching the screen's controls on the screen's thread only
    ''' (the framework's cross-thread check on). The refresh thread ends once the screen closes.
    ''' </summary>
    <Test>
    Public Sub CertificadosRefrescoListaElCertificadoNuevo()
        StandInDatabase.Create("DBCache")
        StandInDatabase.Run(Database.Item("DBCentral"), File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "Servidor.sql")))
        ' The screen's images: TorneRa's shared images, registered as the program does.
        Dim oRecursos As New Generic.Resources.ResourceItem With {.ResourceName = "SolteVan.TorneRa.Recursos"}
        oRecursos.AddImagesResource("imagenestraza")
        Generic.Resources.ResourcesPool.AddResourceItem(1, oRecursos)
        Dim bComprobar As Boolean = Control.CheckForIllegalCrossThreadCalls
        Dim oCert As Security.Cryptography.X509Certificates.X509Certificate2 = Nothing
        Dim frm As New FormCertificadosCliente
        Dim oCodigo As Object = GetType(FormCertificadosCliente).GetProperty("m_frmCertificadosClienteCode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm)
        Dim oHilo As Threading.Thread = Nothing
        Dim iMensajes As Integer
        Dim oCierre As New Timer With {.Interval = 100}
        AddHandler oCierre.Tick, Sub()
                                     For Each frmAbierto As Form In Application.OpenForms
                                         If TypeOf frmAbierto Is Gui.Forms.WinMsgForm Then iMensajes += 1 : frmAbierto.Close() : Exit For
                                     Next
                                 End Sub
        oCierre.Start()
        Control.CheckForIllegalCrossThreadCalls = True
        Try
            frm.Show()
            GuiColores.Esperar()
            oCert = Part021MenusTests.EnAlmacen()
            Dim oLista As ListView = DirectCast(frm.Controls.Find("listViewCertificados", True)(0), ListView)
            Dim Listado As Func(Of Boolean) = Function() oLista.Items.Cast(Of ListViewItem)().Any(Function(o) o.SubItems(3).Text = oCert.GetSerialNumberString())
            Dim dtFin As Date = Date.Now.AddSeconds(10)
            Do While Not Listado() AndAlso Date.Now < dtFin
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            Check.IsTrue(Listado(), "the certificate put into the store is listed")
        Finally
            oHilo = CType(oCodigo.GetType().GetField("m_oThreadRefresh", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oCodigo), Threading.Thread)
            frm.Close()
            Dim dtFin As Date = Date.Now.AddSeconds(10)
            Do While oHilo IsNot Nothing AndAlso oHilo.IsAlive AndAlso Date.Now < dtFin
                Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            oCierre.Dispose()
            Control.CheckForIllegalCrossThreadCalls = bComprobar
            If oCert IsNot Nothing Then Part021MenusTests.FueraDelAlmacen(oCert)
        End Try
        Check.IsTrue(Not oHilo.IsAlive, "the refresh thread ended with the screen")
        Check.AreEqual(0, iMensajes, "no error shown")
    End Sub

End Class
