' Drives the entity fichas the way a user would: each test opens a form, finds controls by name,
' types values and clicks buttons, then checks what the form shows or what the database holds.
' Message boxes are counted by a WinForms timer. Each tick, it closes one open WinMsgForm, so a
' box raised during a click does not hold the test, and the count becomes the number of errors
' shown. GuiColores.Esperar follows each Show and click, before anything is read back. Every
' database query runs after the form's Using block has closed it.
Imports Generic.Databases
Imports Gui.Forms
Imports SolteVan.EvlaRex.Entidades

''' <summary>
''' 029 SolteVan.EvlaRex.Entidades: the person's ficha (FormFichaPersona) registers a new person on the
''' server's database stand-in and shows it again when opened by its id.
''' </summary>
Public Class Part029Tests

    ''' <summary>
    ''' Runs before the first test, and before OrganismoEncargante when another class calls it, so
    ''' GuiColores.Cargar precedes every form opened here.
    ''' </summary>
    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>
    ''' The search reaches nested containers and user controls, and passing a user control as frm
    ''' confines it there, as OrganismoEncargante does with ucDatosOrganismo. No match makes the (0)
    ''' index throw, and a control of another type makes DirectCast throw, so a renamed control
    ''' fails the test at once.
    ''' </summary>
    Private Shared Function Campo(Of T As Control)(ByVal frm As Control, ByVal sNombre As String) As T
        Return DirectCast(frm.Controls.Find(sNombre, True)(0), T)
    End Function

    ''' <summary>Fills the new person's ficha and accepts; returns the id it got (-1 when not saved) and the errors shown.</summary>
    Private Shared Function Alta(ByVal sNif As String, ByVal sNombre As String, ByVal sApellido1 As String, ByRef iErrores As Integer) As Integer
        ' The timer's lambda updates this local, because a lambda cannot capture the ByRef
        ' parameter. The value is copied to iErrores only after the click.
        Dim iErroresVistos As Integer
        Using oCierre As New Timer With {.Interval = 100}
            ' Exit For means each tick closes and counts at most one box, and the walk over
            ' Application.OpenForms stops once Close has been called. Two boxes from one click
            ' take two ticks, 100 ms apart.
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is WinMsgForm Then iErroresVistos += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            ' The parameterless constructor gives an unsaved ficha. IdEntidad, read after Aceptar,
            ' is positive once saved and -1 otherwise, as the tests check.
            Using frm As New FormFichaPersona()
                frm.Show()
                GuiColores.Esperar()
                Campo(Of TextBox)(frm, "WinTextBoxNIF").Text = sNif
                Campo(Of TextBox)(frm, "WinTextBoxNombre").Text = sNombre
                Campo(Of TextBox)(frm, "WinTextBoxPApellido").Text = sApellido1
                Campo(Of TextBox)(frm, "WinTextBoxSApellido").Text = "Ruiz"
                Campo(Of RadioButton)(frm, "WinRadioButtonMujer").Checked = True
                Campo(Of Button)(frm, "WinButtonAceptar").PerformClick()
                GuiColores.Esperar()
                iErrores = iErroresVistos
                ' Returning inside both Using blocks still disposes the form and then the timer,
                ' so no box is counted after Alta returns.
                Return frm.IdEntidad
            End Using
        End Using
    End Function

    ''' <summary>A new person is saved and its ficha, opened by the new id, shows what was typed.</summary>
    <Test>
    Public Sub PersonaFichaSavesAndReloads()
        StandInDatabase.Create("DBCentral")
        Dim iErrores As Integer
        Dim iIdEntidad As Integer = Alta("12345678Z", "Ana", "Pérez", iErrores)
        Check.AreEqual(0, iErrores, "no error shown")
        Check.IsTrue(iIdEntidad > 0, "the person got an id")

        ' Opening by id fills the controls from the stored rows. Besides what the test passed,
        ' Alta typed the fixed second surname Ruiz and checked Mujer.
        Using frm As New FormFichaPersona(iIdEntidad)
            frm.Show()
            GuiColores.Esperar()
            Check.AreEqual("12345678Z", Campo(Of TextBox)(frm, "WinTextBoxNIF").Text, "NIF")
            Check.AreEqual("Ana", Campo(Of TextBox)(frm, "WinTextBoxNombre").Text, "name")
            Check.AreEqual("Pérez", Campo(Of TextBox)(frm, "WinTextBoxPApellido").Text, "first surname")
            Check.AreEqual("Ruiz", Campo(Of TextBox)(frm, "WinTextBoxSApellido").Text, "second surname")
            Check.IsTrue(Campo(Of RadioButton)(frm, "WinRadioButtonMujer").Checked, "sex")
        End Using
    End Sub

    ''' <summary>
    ''' Alta de encargante in TorneRa, as a document's save opens it: a new organism typed by hand is the document's
    ''' client once it has its name; without the name the box says data are missing and saves nothing.
    ''' </summary>
    <Test>
    Public Sub AltaDeEncarganteGuardaUnOrganismoNuevo()
        ' The body runs inside Part021ArchivoTests.EnTorneRa, and the messages it checks come from
        ' that class's s_sMensajes and s_iMensajes.
        Part021ArchivoTests.EnTorneRa(AddressOf OrganismoEncargante)
    End Sub

    Public Shared Sub OrganismoEncargante()
        Using frm As Form = Part021ArchivoTests.Ventana()
            Dim oDatabase As DBProvider = Database.Item("DBCentral")
            oDatabase.Sequences.Ascending = False
            ' These rows supply the expediente 5, document 1 and code 2400005 that the ficha below
            ' is opened for and that the final query filters on.
            StandInDatabase.Run(oDatabase,
                "INSERT INTO Expedientes (Id_Expediente, Expediente_Codigo, TITULO) VALUES (5, '2400005', 'Vivienda unifamiliar');" & vbLf &
                "INSERT INTO Documentos (Id_Expediente, Id_Documento, Titulo, id_objeto_unico_workflow, Id_Visado_Tramite, Id_Tipo_Documento_Titulo) VALUES (5, 1, 'Proyecto basico', 0, 0, 1);" & vbLf)
            Using frmEncargante As New FormFichaEncargante(5, 1, "2400005")
                ' The expected missing-data text is read through the same ResourcesPool, so the
                ' comparison holds whatever language it supplies.
                frmEncargante.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                frmEncargante.Show()
                GuiColores.Esperar()
                Campo(Of RadioButton)(frmEncargante, "WinRadioOrganismo").Checked = True
                Dim oOrganismo As Control = Campo(Of Control)(frmEncargante, "ucDatosOrganismo")
                Campo(Of Control)(oOrganismo, "WinTextBoxNIF").Text = "B27000009"
                Campo(Of WinComboBox)(oOrganismo, "WinComboBoxTipos").SelectedValue = 2
                Dim oArbol As WinComboTree = Campo(Of WinComboTree)(frmEncargante, "WinComboTreeTipo")
                ' The loop descends through the first child at each level until a node has none.
                ' For a first root A with child A1 and grandchild A2, A2 is chosen. Both the inner
                ' tree and the combo are then given that node.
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
                Campo(Of Button)(frmEncargante, "WinButtonAceptar").PerformClick()
                GuiColores.Esperar()
                ' After the first click, exactly one message followed by | is expected. The NIF,
                ' type, address, province and municipality are set, but the organism's name is
                ' not.
                Check.AreEqual(Generic.Resources.ResourcesPool.GetString("TextFaltanDatos") & "|", Part021ArchivoTests.s_sMensajes, "no name: data missing")
                Campo(Of Control)(oOrganismo, "WinTextBoxNombre").Text = "Construcciones Miño"
                Campo(Of Button)(frmEncargante, "WinButtonAceptar").PerformClick()
                GuiColores.Esperar()
                ' The count still includes the first click's message, so 1 means this second click
                ' showed none.
                Check.AreEqual(1, Part021ArchivoTests.s_iMensajes, "saved with no further message: " & Part021ArchivoTests.s_sMensajes)
            End Using
            ' The document's client row is joined to the organism by Id_Encargante = Id_Entidad.
            Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT o.Nombre FROM Documentos_Encargantes de INNER JOIN DATOS_ENTIDADES_Organismos o ON o.Id_Entidad = de.Id_Encargante WHERE de.Id_Expediente = 5 AND de.Id_Documento = 1")
                Check.AreEqual("Construcciones Miño", CStr(oDatabase.GetScalarFromQuery(dbCmd)), "the document's client, an organism")
            End Using
        End Using
    End Sub

    ''' <summary>A person stored without NIF, edited and saved, keeps no NIF: the box's placeholder is not stored.</summary>
    <Test>
    Public Sub PersonaSinNifSeGuardaSinNif()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        ' Person 10 exists before the ficha opens, with an empty NIF and the name Ana. Only the
        ' name is changed below.
        StandInDatabase.Run(oDatabase,
            "INSERT INTO DATOS_ENTIDADES_Entidades (Id_Entidad, Id_Tipo_Entidad, NIF) VALUES (10, 1, '');" & vbLf &
            "INSERT INTO DATOS_ENTIDADES_Personas (Id_Entidad, Nombre, Apellido1, Apellido2, Sexo, EsEmpleado, EsArquitecto, EsEncargante) VALUES (10, 'Ana', 'Pazos', 'Rial', 'M', 0, 0, 0);" & vbLf)
        Using frm As New FormFichaPersona(10)
            frm.Show()
            GuiColores.Esperar()
            Dim oFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            ' This raises Click on the non-public WinMenuEditarDatos property by invoking
            ' Control's protected OnClick, as choosing that menu item would. The property's value
            ' must be a Control, since OnClick is looked up on Control. The name is typed and
            ' Aceptar clicked only after this.
            GetType(Control).GetMethod("OnClick", oFlags).Invoke(GetType(FormFichaPersona).GetProperty("WinMenuEditarDatos", oFlags).GetValue(frm), New Object() {EventArgs.Empty})
            Campo(Of TextBox)(frm, "WinTextBoxNombre").Text = "Ana Maria"
            Campo(Of Button)(frm, "WinButtonAceptar").PerformClick()
            GuiColores.Esperar()
        End Using
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT Nombre FROM DATOS_ENTIDADES_Personas WHERE Id_Entidad = 10")
            Check.AreEqual("Ana Maria", CStr(oDatabase.GetScalarFromQuery(dbCmd)), "saved name")
        End Using
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT NIF FROM DATOS_ENTIDADES_Entidades WHERE Id_Entidad = 10")
            Check.AreEqual("", CStr(oDatabase.GetScalarFromQuery(dbCmd)), "still no NIF")
        End Using
    End Sub

    ''' <summary>Without the first surname the ficha says data are missing and saves nothing.</summary>
    <Test>
    Public Sub PersonaFichaWithoutSurnameIsNotSaved()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        Dim iErrores As Integer
        ' An empty first surname must leave IdEntidad at -1, and the timer must have closed
        ' exactly one box.
        Check.AreEqual(-1, Alta("12345678Z", "Ana", "", iErrores), "not saved")
        Check.AreEqual(1, iErrores, "missing data shown")
        ' The whole table is counted, so any person row fails the test, not only one with this
        ' NIF.
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT COUNT(*) FROM DATOS_ENTIDADES_Personas")
            Check.AreEqual(0, CInt(oDatabase.GetScalarFromQuery(dbCmd)), "no person row")
        End Using
    End Sub

    ''' <summary>Cancelar on a new delegation's ficha closes it, with no error shown.</summary>
    <Test>
    Public Sub DelegacionNuevaSeCierraConCancelar()
        StandInDatabase.Create("DBCentral")
        Dim iErroresVistos As Integer
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is WinMsgForm Then iErroresVistos += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            Using frm As New FormFichaDelegacion()
                frm.Show()
                GuiColores.Esperar()
                Campo(Of Button)(frm, "WinButtonCancelar").PerformClick()
                GuiColores.Esperar()
                Check.AreEqual(0, iErroresVistos, "no error shown")
                ' This is checked inside the Using block, so IsDisposed reflects what Cancelar
                ' did, not the Dispose at End Using.
                Check.IsTrue(frm.IsDisposed, "the ficha is closed")
            End Using
        End Using
    End Sub

    ''' <summary>A new college whose name is only spaces is not saved: the ficha says the name is missing.</summary>
    <Test>
    Public Sub ColegioConNombreDeEspaciosNoSeGuarda()
        Dim oDatabase As DBProvider = StandInDatabase.Create("DBCentral")
        Dim iErroresVistos As Integer
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is WinMsgForm Then iErroresVistos += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            Using frm As New FormFichaColegio()
                frm.Show()
                GuiColores.Esperar()
                Campo(Of TextBox)(frm, "WinTextBoxNIF").Text = "Q1500000J"
                ' NIF and code are filled, and the name is three spaces rather than empty. For one
                ' box and no row to result, blanks must count as a missing name.
                Campo(Of TextBox)(frm, "WinTextBoxNombre").Text = "   "
                Campo(Of TextBox)(frm, "WinTextBoxCodigo").Text = "15"
                Campo(Of Button)(frm, "WinButtonAceptar").PerformClick()
                GuiColores.Esperar()
                Check.AreEqual(1, iErroresVistos, "missing name shown")
            End Using
        End Using
        Using dbCmd As IDbCommand = oDatabase.NewCommand("SELECT COUNT(*) FROM datos_entidades_colegios")
            Check.AreEqual(0, CInt(oDatabase.GetScalarFromQuery(dbCmd)), "no college row")
        End Using
    End Sub

End Class
