Imports Generic.Databases
Imports Gui.Forms
Imports SolteVan.TorneRa.Arquitectos

''' <summary>
''' 014 SolteVan.TorneRa.Arquitectos: TorneRa's member ficha lets an architect authorised on this
''' installation (ARQ_Autorizados) edit his contacts and no other; the authorised architects' screen
''' lists them and refuses a data folder that is not TorneRa's.
''' </summary>
Public Class Part014Tests

    ''' <summary>
    ''' Runs once before any test in the class, so every form below is built after
    ''' GuiColores.Cargar.
    ''' </summary>
    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>Members 7 (entity 10, authorised) and 8 (entity 11).</summary>
    Private Shared Function BaseConColegiados() As DBProvider
        ' Member 7 (entity 10) is in ARQ_Autorizados and member 8 (entity 11) is not. The extra
        ' ARQ_Colegiados rows for entity 10 use other ids and other Id_Tipo_Colegiado values.
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        StandInDatabase.Run(oDatabase,
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (10, 1, '10000000A');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, Sexo, EsEmpleado, EsArquitecto, EsEncargante) VALUES (10, 'Ana', 'Pazos', 'Rial', 'M', 0, 1, 0);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Colegiado_Actual, Id_Tipo_Colegiado) VALUES (7, 10, 7, 1);" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (11, 1, '11000000B');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, Sexo, EsEmpleado, EsArquitecto, EsEncargante) VALUES (11, 'Luis', 'Vidal', 'Mato', 'H', 0, 1, 0);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Colegiado_Actual, Id_Tipo_Colegiado) VALUES (8, 11, 8, 1);" & vbLf &
            "INSERT INTO ARQ_Autorizados (Id_Colegiado, Id_Entidad, EsPropietario) VALUES (7, 10, 1);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (-1, 10, 1);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (-9000, 10, 2);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (10000, 10, 1);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (20000, 10, 3);" & vbLf &
            "INSERT INTO ARQ_Colegiados (Id_Colegiado, Id_Entidad, Id_Tipo_Colegiado) VALUES (30000, 10, 4);" & vbLf)
        ' Also loads the Servidor.sql schema, read from the test output folder, into the
        ' DBCentralNavision database.
        StandInDatabase.Run(Database.Item("DBCentralNavision"), File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "Servidor.sql")))
        Return oDatabase
    End Function

    ''' <summary>Runs the action as TorneRa does (Constantes.TORNERA), with a timer that closes each message shown; returns how many.</summary>
    Private Shared Function Mensajes(ByVal oAccion As Action) As Integer
        ' Counted from inside the Tick handler, so it includes every message that appeared while
        ' the action ran.
        Dim iMensajes As Integer
        ' Reset in the Finally block, so a failing action cannot leave the flag set for later
        ' tests.
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        ' A WinForms timer ticks only while a message loop runs, such as the one inside a modal
        ' message, so each tick can close a message that would otherwise block the action.
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             ' Exit For matters because Close changes
                                             ' Application.OpenForms while it is being enumerated.
                                             ' Each tick therefore closes at most one message.
                                             If TypeOf frmAbierto Is WinMsgForm Then iMensajes += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            Try
                oAccion()
            Finally
                SolteVan.ComponentesDeServidor.Constantes.TORNERA = False
            End Try
        End Using
        Return iMensajes
    End Function

    Private Shared Function ContactosEditables(ByVal iIdColegiado As Integer) As Boolean
        ' Disposing the form on return keeps one ficha's state from leaking into the next call.
        Using frm As New FormFichaArquitecto(iIdColegiado)
            frm.Show()
            GuiColores.Esperar()
            ' Find(...)(0) throws if the item is missing. The item's Enabled state is the test's
            ' measure of whether the contacts can be edited.
            Return DirectCast(frm.WinContextMenu.Controls.Find("WinXPContextMenuItemTextDirecciones", True)(0), WinXPContextMenuItem).Enabled
        End Using
    End Function

    <Test>
    Public Sub FichaArquitectoEditaContactosSoloDelAutorizado()
        ' Only the seeding matters here; the returned provider is not used.
        BaseConColegiados()
        Dim bAutorizado, bOtro As Boolean
        ' Both fichas open inside one Mensajes call, so a message from either one fails the
        ' zero-count check.
        Check.AreEqual(0, Mensajes(Sub()
                                       bAutorizado = ContactosEditables(7)
                                       bOtro = ContactosEditables(8)
                                   End Sub), "no error shown")
        Check.IsTrue(bAutorizado, "the authorised architect's contacts")
        Check.IsTrue(Not bOtro, "another member's contacts")
    End Sub

    ''' <summary>
    ''' On TorneRa's local file the screen lists the authorised architects; a data folder not ending in
    ''' Datos is refused and not saved.
    ''' </summary>
    <Test>
    Public Sub ArqAutorizadosRechazaCarpetaQueNoEsDatos()
        Part009Tests.EnTorneRa(AddressOf ArqAutorizados)
    End Sub

    Public Shared Sub ArqAutorizados()
        GuiColores.Cargar()
        ' Seeds exactly one authorised row, which is why the grid check below expects one row.
        StandInDatabase.Run(StandInDatabase.Create("DBCentral"), "INSERT INTO arq_autorizados (id_entidad, id_colegiado, esPropietario) VALUES (10, 7, 1);" & vbLf)
        ' TorneRa's own administrator, who is shown the data folder.
        SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado = "userwebcall"
        Using frm As New FormArqAutorizados
            Check.AreEqual(0, Mensajes(Sub()
                                           frm.Show()
                                           GuiColores.Esperar()
                                       End Sub), "no error shown at load")
            Dim oGrid As WinDataGrid = DirectCast(frm.Controls.Find("GridArqAutorizados", True)(0), WinDataGrid)
            Check.AreEqual(1, DirectCast(oGrid.DataSource, DataTable).Rows.Count, "authorised architects")

            ' The last folder is Otra rather than Datos, so saving is expected to be refused.
            frm.Controls.Find("txtpathDatos", True)(0).Text = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "Otra")
            ' Exactly one message is expected, and that is the refusal.
            Check.AreEqual(1, Mensajes(Sub() DirectCast(frm.Controls.Find("ButtonGuardarPath", True)(0), Button).PerformClick()), "refusal shown")
            Check.IsTrue(System.Configuration.ConfigurationManager.AppSettings("Path Datos") Is Nothing, "no folder saved")
        End Using
    End Sub

End Class
