Imports System.Reflection
Imports Gui.Forms
Imports SolteVan.EvlaRex.RegistroDocumental

''' <summary>
''' 032 SolteVan.EvlaRex.RegistroDocumental: the events of the 2016 technical-data screen and of the
''' document screen's participant grids that the program joins, raised as the controls raise them, on
''' the database stand-in; and the document-structure tree's multiple selection.
''' </summary>
Public Class Part032Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>
    ''' Raises an event as its control does: through the control's On-method when it has one (Load, Closed,
    ''' Click, the grid's CurrentCellChanged and CellMouseHover), else through the event's delegate.
    ''' </summary>
    Private Shared Sub Disparar(ByVal oFuente As Object, ByVal sEvento As String, ByVal e As EventArgs)
        Dim oTipo As Type = oFuente.GetType()
        Do While oTipo IsNot Nothing
            Dim oMetodo As MethodInfo = oTipo.GetMethod("On" & sEvento, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly, Nothing, New Type() {e.GetType()}, Nothing)
            If oMetodo IsNot Nothing Then
                oMetodo.Invoke(oFuente, New Object() {e})
                Return
            End If
            Dim oCampo As FieldInfo = oTipo.GetField(sEvento & "Event", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If oCampo IsNot Nothing Then
                Dim oDelegado As [Delegate] = TryCast(oCampo.GetValue(oFuente), [Delegate])
                If oDelegado IsNot Nothing Then oDelegado.DynamicInvoke(oFuente, e)
                Return
            End If
            oTipo = oTipo.BaseType
        Loop
        Throw New ArgumentException(sEvento)
    End Sub

    ''' <summary>A control of the screen by its field name (the designers declare them Friend).</summary>
    Private Shared Function Campo(Of T)(ByVal oObjeto As Object, ByVal sNombre As String) As T
        Dim oTipo As Type = oObjeto.GetType()
        Do While oTipo IsNot Nothing
            Dim oPropiedad As PropertyInfo = oTipo.GetProperty(sNombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If oPropiedad IsNot Nothing Then Return CType(oPropiedad.GetValue(oObjeto, Nothing), T)
            Dim oCampo As FieldInfo = oTipo.GetField(sNombre, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If oCampo IsNot Nothing Then Return CType(oCampo.GetValue(oObjeto), T)
            oTipo = oTipo.BaseType
        Loop
        Throw New ArgumentException(sNombre)
    End Function

    ''' <summary>Runs the action closing every message box it opens; returns how many there were.</summary>
    Private Shared Function CerrandoMensajes(ByVal oAccion As Action) As Integer
        Dim iMensajes As Integer
        Using oCierre As New Timer With {.Interval = 100}
            AddHandler oCierre.Tick, Sub()
                                         For Each frmAbierto As Form In Application.OpenForms
                                             If TypeOf frmAbierto Is WinMsgForm Then iMensajes += 1 : frmAbierto.Close() : Exit For
                                         Next
                                     End Sub
            oCierre.Start()
            oAccion()
            GuiColores.Esperar()
        End Using
        Return iMensajes
    End Function

    ''' <summary>
    ''' The 2016 screen as its designer builds it, with the code object of the screen (its light
    ''' constructor: no document loaded, no complexity calculator), on empty stand-in databases.
    ''' </summary>
    Private Shared Function NuevoCalculo2016() As FormDatosTecnicosNuevoCalculo2016
        StandInDatabase.Create("DBCentral")
        StandInDatabase.Create("DBCache")
        Dim frm As New FormDatosTecnicosNuevoCalculo2016()
        GetType(FormDatosTecnicosNuevoCalculo2016).GetProperty("m_oFrmCode", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(frm, New FormDatosTecnicosNuevoCalculo2016Code(frm), Nothing)
        Return frm
    End Function

    ''' <summary>Binds the grid to the columns with one row and stands on (1, iColumna).</summary>
    Private Shared Sub Situar(ByVal oGrid As WinDataGrid, ByVal asColumnas() As String, ByVal iColumna As Integer)
        Dim dTable As New DataTable("T")
        For Each sColumna As String In asColumnas
            dTable.Columns.Add(sColumna, GetType(String))
        Next
        dTable.Rows.Add(dTable.NewRow())
        oGrid.Bind(dTable)
        GuiColores.Esperar()
        oGrid.CurrentCell.MoveTo(1, iColumna)
    End Sub

    ''' <summary>Raises CurrentCellKeyPress with the key; returns whether the handler swallowed it.</summary>
    Private Shared Function Tecla(ByVal oGrid As WinDataGrid, ByVal cTecla As Char) As Boolean
        Dim e As New KeyPressEventArgs(cTecla)
        Disparar(oGrid, "CurrentCellKeyPress", e)
        Return e.Handled
    End Function

    ''' <summary>
    ''' GridSuperficies.CurrentCellKeyPress: a surface cell (grid column 19 on) swallows letters and takes
    ''' digits; an earlier column takes every key.
    ''' </summary>
    <Test>
    Public Sub NuevoCalculo2016SurfaceCellTakesOnlyNumbers()
        Using frm As FormDatosTecnicosNuevoCalculo2016 = NuevoCalculo2016()
            Dim oGrid As WinDataGrid = Campo(Of WinDataGrid)(frm, "GridSuperficies")
            Dim asColumnas(21) As String
            For i As Integer = 0 To 21
                asColumnas(i) = "C" & i.ToString()
            Next
            Situar(oGrid, asColumnas, 20)
            Check.IsTrue(Tecla(oGrid, "a"c), "letter in a surface cell swallowed")
            Check.IsTrue(Not Tecla(oGrid, "5"c), "digit in a surface cell taken")
            oGrid.CurrentCell.MoveTo(1, 3)
            Check.IsTrue(Not Tecla(oGrid, "a"c), "letter in an earlier column taken")
        End Using
    End Sub

    ''' <summary>Me.Closed: the screen releases its controls and marks itself closed.</summary>
    <Test>
    Public Sub NuevoCalculo2016ClosedReleasesItsControls()
        Using frm As FormDatosTecnicosNuevoCalculo2016 = NuevoCalculo2016()
            Dim oGrid As WinDataGrid = Campo(Of WinDataGrid)(frm, "GridSuperficies")
            Disparar(frm, "Closed", EventArgs.Empty)
            Check.AreEqual("Closed", CStr(frm.Tag), "marked closed")
            Check.IsTrue(oGrid.IsDisposed, "grid released")
        End Using
    End Sub

    ''' <summary>
    ''' Me.Load, buttonFinalizar.Click, GridSuperficies.CurrentCellChanged and CellMouseHover go to the
    ''' screen's code object: Load reads the document, and on a database without it the failure ends in a
    ''' message; no event lets an exception out.
    ''' </summary>
    <Test>
    Public Sub NuevoCalculo2016EventsReachTheCodeObject()
        Using frm As FormDatosTecnicosNuevoCalculo2016 = NuevoCalculo2016()
            Dim oGrid As WinDataGrid = Campo(Of WinDataGrid)(frm, "GridSuperficies")
            Dim oFinalizar As WinButton = Campo(Of WinButton)(frm, "buttonFinalizar")
            Check.IsTrue(CerrandoMensajes(Sub() Disparar(frm, "Load", EventArgs.Empty)) >= 1, "Load read the missing document and said so")
            CerrandoMensajes(Sub() Disparar(oFinalizar, "Click", EventArgs.Empty))
            CerrandoMensajes(Sub() Disparar(oGrid, "CurrentCellChanged", EventArgs.Empty))
            CerrandoMensajes(Sub() Disparar(oGrid, "CellMouseHover", New Syncfusion.Windows.Forms.Grid.GridCellMouseEventArgs(1, 1, Nothing)))
        End Using
    End Sub

    ''' <summary>
    ''' WinDataGridProfesionales and dataGridColegiadosDocumento CurrentCellKeyPress: the percentage cell
    ''' swallows letters and takes digits; another cell takes every key.
    ''' </summary>
    <Test>
    Public Sub DocumentosPercentageCellsTakeOnlyNumbers()
        Dim frm As FormDocumentos = Nothing
        Dim asResultados As New List(Of String)
        StandInDatabase.Create("DBCentral")
        StandInDatabase.Create("DBCache")
        CerrandoMensajes(Sub() frm = New FormDocumentos(1))
        Using frm
            CerrandoMensajes(Sub()
                                 For Each oGrid As WinDataGrid In New WinDataGrid() {frm.dataGridColegiadosDocumento, frm.WinDataGridProfesionales}
                                     Situar(oGrid, New String() {"nombre", "porcentaje"}, 2)
                                     asResultados.Add(Tecla(oGrid, "x"c).ToString() & "," & Tecla(oGrid, "7"c).ToString())
                                     oGrid.CurrentCell.MoveTo(1, 1)
                                     asResultados.Add(Tecla(oGrid, "x"c).ToString())
                                 Next
                             End Sub)
        End Using
        ' Per grid: letter / digit in the percentage, then a letter in the name.
        Check.AreEqual("True,False|False|True,False|False", String.Join("|", asResultados))
    End Sub

    ''' <summary>The case file's new document, given its title and saved through Nuevo documento as TorneRa makes one; tabs closed.</summary>
    Private Shared Function DocumentoNuevo(ByVal frm As SolteVan.TorneRa.Aplicacion4.MDI) As Integer
        Part021ArchivoTests.ArquitectoEncarganteYExpediente()
        StandInDatabase.Run(Generic.Databases.Database.Item("DBCentral"), "UPDATE Expedientes SET Expediente_Codigo_Archivo = '2400005' WHERE Id_Expediente = 5;" & vbLf)
        Dim oCodigo As Object = GetType(SolteVan.TorneRa.Aplicacion4.MDI).GetField("m_oMDI", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
        oCodigo.GetType().GetMethod("MenuNuevoDocumento", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, New Object() {5})
        GuiColores.Esperar()
        Dim frmNuevo As SolteVan.TorneRa.RegistroDocumental.FormDocumento = Part021ArchivoTests.Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormDocumento).Single()
        Part021ArchivoTests.Campo(Of WinComboBox)(frmNuevo, "comboTitulo").SelectedValue = 1
        Part021ArchivoTests.Campo(Of CheckBox)(frmNuevo, "CheckBoxNuevoDocumento").Checked = True
        Dim oFicha As Timer = Part021ArchivoTests.CancelaLasFichas()
        Part021ArchivoTests.Campo(Of Button)(frmNuevo, "ButtonGuardar").PerformClick()
        GuiColores.Esperar()
        oFicha.Stop()
        Part021ArchivoTests.CerrarPestanias(frm)
        Return frmNuevo.IdDocumento
    End Function

    ''' <summary>
    ''' TorneRa's document card (023 FormDocumento over FormDocumentos) of a document made through Nuevo documento: opened
    ''' again by Buscar > Documento, in the edit mode it opens in, a changed Observaciones and Título complementario are saved
    ''' with Aceptar and no message; back in view mode, Editar documento clicked in the side menu (its link taking the focus
    ''' as under the mouse) puts the card in edit mode with the window alive, and a changed Observaciones is saved again.
    ''' </summary>
    <Test>
    Public Sub DocumentoEditarGuardaSusObservaciones()
        Part021ArchivoTests.EnTorneRa(AddressOf DocumentoEditar)
    End Sub

    Public Shared Sub DocumentoEditar()
        Using frm As SolteVan.TorneRa.Aplicacion4.MDI = Part021ArchivoTests.Ventana()
            Dim oDb As Generic.Databases.DBProvider = Generic.Databases.Database.Item("DBCentral")
            Dim iDocumento As Integer = DocumentoNuevo(frm)
            Dim sDocumento As String = "SELECT Observaciones || '/' || Titulo_Complementario FROM Documentos WHERE Id_Expediente = 5 AND Id_Documento = " & iDocumento
            Part021ArchivoTests.Menu(frm, "MenuArchivoBuscarDocumento")
            Part021ArchivoTests.Buscar(frm, "Proyecto básico")
            Dim frmDocumento As SolteVan.TorneRa.RegistroDocumental.FormDocumento = Part021ArchivoTests.Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormDocumento).Single()
            Dim cbTratamiento As Control = Part021ArchivoTests.Campo(Of Control)(frmDocumento, "comboTratamiento")
            Dim oDelante As Control = cbTratamiento.Parent.Controls.Cast(Of Control)().First(Function(c) c.Visible AndAlso c.Bounds.Contains(cbTratamiento.Location))
            Check.AreEqual("Digital", oDelante.Text, "the Tratamiento row shows the document's format")
            Part021ArchivoTests.s_sMensajes = ""
            Part021ArchivoTests.Campo(Of Control)(frmDocumento, "textBoxObservaciones").Text = "Obs prueba"
            Part021ArchivoTests.Campo(Of Control)(frmDocumento, "TextoBoxTituloComplementario").Text = "Fase uno"
            Part021ArchivoTests.Campo(Of Button)(frmDocumento, "ButtonGuardar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual("", Part021ArchivoTests.s_sMensajes, "saved in the mode the card opens in, with no message")
            Using dbCmd As IDbCommand = oDb.NewCommand(sDocumento)
                Check.AreEqual("Obs prueba/Fase uno", CStr(oDb.GetScalarFromQuery(dbCmd)), "stored")
            End Using
            Dim oEnlace As Control = CType(GetType(WinXPContextMenuItem).GetProperty("m_winLabel", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmDocumento.m_oWCMEditarDatos), Control)
            oEnlace.Focus()
            GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oEnlace, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oEnlace, New Object() {EventArgs.Empty})
            GuiColores.Esperar()
            Check.IsTrue(Not frmDocumento.IsDisposed AndAlso frmDocumento.DisplayMode = Gui.DisplayModes.Edit, "Editar documento: the card in edit mode")
            Part021ArchivoTests.Campo(Of Control)(frmDocumento, "textBoxObservaciones").Text = "Obs dos"
            Part021ArchivoTests.Campo(Of Button)(frmDocumento, "ButtonGuardar").PerformClick()
            GuiColores.Esperar()
            Check.AreEqual("", Part021ArchivoTests.s_sMensajes, "saved again with no message")
            Using dbCmd As IDbCommand = oDb.NewCommand(sDocumento)
                Check.AreEqual("Obs dos/Fase uno", CStr(oDb.GetScalarFromQuery(dbCmd)), "stored again")
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' TorneRa's document card of a document of the new work model, of a group of works (its root Obras), as the college
    ''' sends one: opened by Buscar > Documento, it is in edit mode with no message (TorneRa builds no professional items).
    ''' </summary>
    <Test>
    Public Sub DocumentoDeObrasSeAbreEnEdicion()
        Part021ArchivoTests.EnTorneRa(AddressOf DocumentoDeObras)
    End Sub

    Public Shared Sub DocumentoDeObras()
        Using frm As SolteVan.TorneRa.Aplicacion4.MDI = Part021ArchivoTests.Ventana()
            Dim iDocumento As Integer = DocumentoNuevo(frm)
            StandInDatabase.Run(Generic.Databases.Database.Item("DBCentral"), String.Join(vbLf, New String() {
                "INSERT INTO Tipos_Wizard_Grupos_Tematicos (Id_Tipo_Grupo_Tematico, Fecha_Inicial) VALUES (2, '2000-01-01');",
                "INSERT INTO Tipos_Wizard_Grupos_Tematicos_Idiomas (Nombre, Id_Tipo_Grupo_Tematico, Id_Idioma) VALUES ('Edificacion', 2, " & CInt(Generic.Resources.ResourcesPool.ActualLanguage) & ");",
                "INSERT INTO Tipos_Wizard_Grupos_Raiz_Tematicos (Id_Tipo_Grupo_Raiz, Id_Tipo_Grupo_Tematico) VALUES (1, 2);",
                "UPDATE Documentos SET Id_Tipo_Autorizacion_Municipal = 1, Id_Tipo_Grupo_Obra = 2 WHERE Id_Expediente = 5 AND Id_Documento = " & iDocumento & ";", ""}))
            CType(GetType(SolteVan.EvlaRex.CacheBDCliente).GetField("oHashResultados", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), System.Collections.Hashtable).Clear()
            Part021ArchivoTests.s_sMensajes = ""
            Part021ArchivoTests.Menu(frm, "MenuArchivoBuscarDocumento")
            Part021ArchivoTests.Buscar(frm, "Proyecto básico")
            Dim frmDocumento As SolteVan.TorneRa.RegistroDocumental.FormDocumento = Part021ArchivoTests.Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormDocumento).Single()
            Check.AreEqual("2", CStr(Part021ArchivoTests.Campo(Of WinComboBox)(frmDocumento, "comboTipoGrupoObra").SelectedValue), "its group of works")
            Check.AreEqual("", Part021ArchivoTests.s_sMensajes, "no message")
            Check.IsTrue(frmDocumento.DisplayMode = Gui.DisplayModes.Edit, "in edit mode")
        End Using
    End Sub

    ''' <summary>
    ''' Situaciones incidencias of a document: from the card's side menu and from the start panel's tree (the Incidencias
    ''' node under the document in its last documents, MDICode.TreeWiewIrAIncidencias_Click), the incidents screen opens for
    ''' that document of that case file with no message, and its tree shows the catalogue that the local file holds.
    ''' </summary>
    <Test>
    Public Sub DocumentoIncidenciasCargaSuCatalogo()
        Part021ArchivoTests.EnTorneRa(AddressOf DocumentoIncidencias)
    End Sub

    Public Shared Sub DocumentoIncidencias()
        Using frm As SolteVan.TorneRa.Aplicacion4.MDI = Part021ArchivoTests.Ventana()
            Dim iDocumento As Integer = DocumentoNuevo(frm)
            Part021ArchivoTests.Menu(frm, "MenuArchivoBuscarDocumento")
            Part021ArchivoTests.Buscar(frm, "Proyecto básico")
            Dim frmDocumento As SolteVan.TorneRa.RegistroDocumental.FormDocumento = Part021ArchivoTests.Pestanias(frm).OfType(Of SolteVan.TorneRa.RegistroDocumental.FormDocumento).Single()
            Part021ArchivoTests.s_sMensajes = ""
            GetType(SolteVan.TorneRa.RegistroDocumental.FormDocumento).GetMethod("MenuMuestraIncidencias", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmDocumento, New Object() {Nothing, EventArgs.Empty})
            GuiColores.Esperar()
            IncidenciasDelDocumento(frm, iDocumento, "side menu")
            Part021ArchivoTests.CerrarPestanias(frm)
            Part021ArchivoTests.s_sMensajes = ""
            Dim oExplorador As UcExploradorExpedientes = CType(GetType(SolteVan.TorneRa.Aplicacion4.MDI).GetProperty("UcExploradorExpedientes1", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frm), UcExploradorExpedientes)
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Part021ArchivoTests.Campo(Of Control)(oExplorador, "WinPictureRefrescar"), New Object() {EventArgs.Empty})
            GuiColores.Esperar()
            Dim oNodo As TreeNode = oExplorador.TreeViewDocs.Nodes.Cast(Of TreeNode).Single(Function(n) CInt(oExplorador.ObtenerValorAtributoEnNodo(n, UcExploradorExpedientes.TipoAtributos.IdDocumento)) = iDocumento)
            oNodo.Expand()
            oExplorador.TreeViewDocs.SelectedNode = oNodo.Nodes.Cast(Of TreeNode).Single(Function(n) CInt(oExplorador.ObtenerValorAtributoEnNodo(n, UcExploradorExpedientes.TipoAtributos.TipoNodo)) = UcExploradorExpedientes.TipoNodo.Incidencias)
            GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oExplorador.TreeViewDocs, New Object() {EventArgs.Empty})
            GuiColores.Esperar()
            IncidenciasDelDocumento(frm, iDocumento, "start panel's tree")
        End Using
    End Sub

    ''' <summary>The incidents screen open in a tab, for the document of case file 5, with the catalogue in its tree.</summary>
    Private Shared Sub IncidenciasDelDocumento(ByVal frm As SolteVan.TorneRa.Aplicacion4.MDI, ByVal iDocumento As Integer, ByVal sDesde As String)
        Dim frmIncidencias As FormIncidenciasDocumentoNuevo = Part021ArchivoTests.Pestanias(frm).OfType(Of FormIncidenciasDocumentoNuevo).Single()
        Check.AreEqual("5," & iDocumento, CStr(GetType(FormIncidenciasDocumentoNuevo).GetField("m_iIdExpediente", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmIncidencias)) & "," &
                       CStr(GetType(FormIncidenciasDocumentoNuevo).GetField("m_iIdDocumento", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmIncidencias)), sDesde & ": the document's case file and number")
        Dim oArbol As TreeView = Part021ArchivoTests.Campo(Of TreeView)(frmIncidencias, "treeGrupos")
        oArbol.ExpandAll()
        Check.AreEqual("Edificación|Documentación administrativa|Proyecto", String.Join("|", {oArbol.Nodes(0).Text}.Concat(oArbol.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))), sDesde & ": the catalogue")
        Check.AreEqual("", Part021ArchivoTests.s_sMensajes, sDesde & ": no message")
    End Sub

    ''' <summary>
    ''' The structure tree keeps one picked node on a plain selection, and ToggleNode adds and drops nodes,
    ''' remembering the dropped one so the screen can give it back its colour.
    ''' </summary>
    <Test>
    Public Sub StructureTreePicksSeveralNodes()
        Using frm As New Form, oTree As New MultiSelectTreeview
            frm.Controls.Add(oTree)
            Dim n1 As TreeNode = oTree.Nodes.Add("1")
            Dim n2 As TreeNode = oTree.Nodes.Add("2")
            frm.Show()
            oTree.SelectedNode = n1
            oTree.SelectedNode = n2
            Check.AreEqual(1, oTree.SelectedNodes.Count, "a plain selection keeps one node")
            Check.IsTrue(oTree.DeSelectedNodes.Contains(n1), "the former one is dropped")
            oTree.ToggleNode(n1, True)
            Check.AreEqual(2, oTree.SelectedNodes.Count, "toggled in")
            oTree.ToggleNode(n2, False)
            Check.IsTrue(oTree.SelectedNodes.Contains(n1) AndAlso Not oTree.SelectedNodes.Contains(n2), "toggled out")
            Check.IsTrue(oTree.DeSelectedNodes.Contains(n2), "dropped node remembered")
        End Using
    End Sub

    ''' <summary>
    ''' CalculoComplejidad run twice on the same data, with Reinicia_Parametros_Calculo before each run as the class
    ''' asks: a new title whose Proporcion_PE is 100, with one singular element of 30, gives a complexity of 30 both
    ''' times (Cd 1), not a hundredth of it the second time.
    ''' </summary>
    <Test>
    Public Sub CalculoComplejidadGivesTheSameComplexityWhenRunAgain()
        StandInDatabase.Run(StandInDatabase.Create("DBCache"), String.Join(vbLf, New String() {
            "ALTER TABLE Tipos_Elementos_Singulares ADD Porcentaje DOUBLE;",
            "INSERT INTO Tipos_Documentos_Titulos_Complejidad_Valores VALUES (2, 0, 0, 0, 0, 0, 0, 100, 1, 1);",
            "INSERT INTO Tipos_Elementos_Singulares (Id_Elemento_Singular, Porcentaje) VALUES (1, 30);",
            "INSERT INTO Tipos_Elementos_Singulares_Idiomas (Id_Elemento_Singular, Id_Idioma, Nombre) VALUES (1, 1, 'Torre');"}))
        Dim oCalculo As New CalculoComplejidad(2, CalculoComplejidad.Idioma.castellano)
        oCalculo.Tipo_Documento_Nuevo_Documento = True
        oCalculo.Tipo_Obra_ElementosSingulares = True
        oCalculo.dSetDatosCalculo.Tables("ElementosSingulares").Rows.Add(1)
        For Each sVez As String In New String() {"first run", "second run"}
            oCalculo.Reinicia_Parametros_Calculo()
            oCalculo.Calcula_Complejidad_Documento()
            Check.AreEqual(30.0, oCalculo.Complejidad, sVez)
        Next
    End Sub

    ''' <summary>
    ''' FormDatosTecnicosCode's check of a minor works memo (title 53) that has a partial reform: reform 7
    ''' is not the not-permitted reform 17 (the setting "17,", App.config), so the check passes.
    ''' </summary>
    <Test>
    Public Sub MemoriaObrasMenoresTellsAReformFromOneEndingLikeIt()
        StandInDatabase.Create("DBCentral")
        StandInDatabase.Create("DBCache")
        Using frm As New FormDatosTecnicos()
            Dim oCodigo As New FormDatosTecnicosCode(frm)
            GetType(FormDatosTecnicos).GetProperty("m_oFrmCode", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(frm, oCodigo, Nothing)
            GetType(FormDatosTecnicosCode).GetField("m_iIdTipoDocumentoTitulo", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(oCodigo, 53)
            Dim oReformas As CheckedListBox = Campo(Of CheckedListBox)(frm, "checkedListReformasParciales")
            Dim dtReformas As New DataTable("Reformas")
            dtReformas.Columns.Add("Id_Reforma_Parcial", GetType(Integer))
            dtReformas.Columns.Add("Nombre", GetType(String))
            dtReformas.Rows.Add(7, "Fontaneria")
            dtReformas.Rows.Add(17, "Fachada")
            oReformas.DataSource = dtReformas
            oReformas.DisplayMember = "Nombre"
            oReformas.ValueMember = "Id_Reforma_Parcial"
            CerrandoMensajes(Sub()
                                 Campo(Of WinCheckBox)(frm, "chkEdificacion").Checked = True
                                 Campo(Of WinCheckBox)(frm, "chkReformaParcial").Checked = True
                                 oReformas.SetItemChecked(0, True)
                             End Sub)
            Check.IsTrue(oReformas.GetItemChecked(0) AndAlso Not oReformas.GetItemChecked(1), "reform 7 checked")
            Check.IsTrue(CBool(GetType(FormDatosTecnicosCode).GetMethod("bCompruebaMemoriaObrasMenores", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oCodigo, Nothing)), "reform 7 passes")
        End Using
    End Sub

    ''' <summary>
    ''' The 2016 screen's save over a stored fee row whose Precio and Precio_Final are null
    ''' (ActualizarDatasetDatosTecnicosComplejidad): the prices on screen are written into the row and the save goes on.
    ''' </summary>
    <Test>
    Public Sub NuevoCalculo2016SaveFillsANullPrice()
        Using frm As FormDatosTecnicosNuevoCalculo2016 = NuevoCalculo2016()
            Dim oCodigo As FormDatosTecnicosNuevoCalculo2016Code = Campo(Of FormDatosTecnicosNuevoCalculo2016Code)(frm, "m_oFrmCode")
            Dim dSet As New DataSet
            Dim dtDatos As DataTable = dSet.Tables.Add("DocumentoDatosTecnicos")
            For Each sColumna As String In {"Numero_Viviendas", "Numero_Viviendas_Afectadas", "Pem", "Superficie"}
                dtDatos.Columns.Add(sColumna, GetType(Decimal))
            Next
            Dim dtHonorarios As DataTable = dSet.Tables.Add("Honorarios")
            For Each sColumna As String In {"Id_Expediente", "Id_Documento", "Dificultad", "Dificultad_Final", "Precio", "Precio_Final", "Honorarios_Referencia", "Honorarios_Finales", "Id_Motivo"}
                dtHonorarios.Columns.Add(sColumna, GetType(Decimal))
            Next
            dtHonorarios.Rows.Add(5, 1, 1, 1, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value)
            GetType(FormDatosTecnicosNuevoCalculo2016Code).GetField("m_dSetDatosTecnicos", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(oCodigo, dSet)
            For Each sCaja As String In {"txtNumeroViviendas", "txtNumeroViviendasAfectadas", "txtPEM", "txtSuperficie", "txtCdv", "txtCdvFinal"}
                Campo(Of WinTextBox)(frm, sCaja).DecimalNumber = 1
            Next
            Campo(Of WinTextBox)(frm, "txtPrecio").DecimalNumber = 120
            Campo(Of WinTextBox)(frm, "txtPrecioFinal").DecimalNumber = 150
            GetType(FormDatosTecnicosNuevoCalculo2016Code).GetMethod("ActualizarDatasetDatosTecnicosComplejidad", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oCodigo, Nothing)
            Check.AreEqual("120|150", CStr(CInt(dtHonorarios.Rows(0)("Precio"))) & "|" & CStr(CInt(dtHonorarios.Rows(0)("Precio_Final"))), "the prices on screen in the fee row")
        End Using
    End Sub

    ''' <summary>
    ''' The delivery office of a document outside TorneRa (FormDocumentosCode.ComprobarMostrarDelegacionEntrega, run
    ''' when a document is filled and when its title changes) for a case file that has no archive code yet: the office
    ''' combo is hidden and cleared, with no error.
    ''' </summary>
    <Test>
    Public Sub DocumentoSinCodigoArchivoOcultaLaDelegacionDeEntrega()
        Dim frm As FormDocumentos = Nothing
        StandInDatabase.Create("DBCentral")
        Dim oCache As Generic.Databases.DBProvider = StandInDatabase.Create("DBCache")
        StandInDatabase.Run(oCache, "INSERT INTO datos_entidades_colegios_delegaciones (codigo_delegacion, id_entidad_delegacion) VALUES ('PO', 9);" & vbLf)
        Call New SolteVan.EvlaRex.CacheBDCliente().DameTabla(New DataSet, "DATOS_ENTIDADES_COLEGIOS_DELEGACIONES", False)
        CerrandoMensajes(Sub() frm = New FormDocumentos(1))
        Using frm
            Campo(Of Control)(frm, "TextBoxExpedienteCodigoArchivo").Text = ""
            Dim oCodigo As Object = Campo(Of Object)(frm, "m_oFormDocumentosCode")
            For Each sPaso As String In New String() {"RellenarComboDelegaciones", "ComprobarMostrarDelegacionEntrega"}
                oCodigo.GetType().GetMethod(sPaso, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, Nothing)
            Next
            Check.IsTrue(Campo(Of ComboBox)(frm, "ComboBoxEntregadoEn").SelectedValue Is Nothing, "no delivery office chosen")
        End Using
    End Sub

    ''' <summary>
    ''' The whole incidence catalogue (UCCatalogoIncidencias.CargarCatalogoBBDD) that fills exactly two pages of 114 entries
    ''' (3 blocks of 38 rows): its two group headers and 226 incidences. The second page shows its 38 rows, not none.
    ''' </summary>
    <Test>
    Public Sub CatalogoIncidenciasMuestraSuUltimaPaginaLlena()
        StandInDatabase.Create("DBCentral")
        Dim oCache As Generic.Databases.DBProvider = StandInDatabase.Create("DBCache")
        Dim sAltas As New Text.StringBuilder
        For i As Integer = 100 To 322
            sAltas.Append("INSERT INTO Tipos_Incidencias_Incidencias (Id_Incidencia, Retiene, Titulo, Formato, OrdenalIncidencia) VALUES (" & i & ", 0, 'I" & i & "', 2, " & i & ");" & vbLf)
            sAltas.Append("INSERT INTO Tipos_Incidencias_Incidencias_Idiomas (Id_Incidencia, Id_Idioma, Titulo, Texto) VALUES (" & i & ", 1, 'I" & i & "', 'T');" & vbLf)
            sAltas.Append("INSERT INTO Tipos_Incidencias_Grupos_Incidencias (Id_Grupo, Id_Incidencia) VALUES (12, " & i & ");" & vbLf)
        Next
        StandInDatabase.Run(oCache, sAltas.ToString())
        Using oCatalogo As New UCCatalogoIncidencias()
            oCatalogo.Idioma = 1
            oCatalogo.CargarCatalogoBBDD(New ArrayList)
            oCatalogo.MostrarPaginaSiguiente()
            Check.AreEqual(38, Campo(Of DataView)(oCatalogo, "m_dViewIncidencias").Count, "rows on the last page")
        End Using
    End Sub

    ''' <summary>
    ''' Pmb of a new official-works record (FormObraOficialAportacionesCode.MuestraPmb, run by the Pmb button and by Enter
    ''' in Pc), its Pmb box cleared (as ResetControles leaves it): Pc 1350, not administrative, no social housing, gives 1350 / 1.35 = 1000.
    ''' </summary>
    <Test>
    Public Sub ObraOficialCalculaLaPmbDeUnRegistroNuevo()
        StandInDatabase.Create("DBCentral")
        StandInDatabase.Create("DBCache")
        Dim frm As FormObraOficialAportaciones = Nothing
        CerrandoMensajes(Sub() frm = New FormObraOficialAportaciones(1, 1, "1", 1, 1, 0, 1, 1))
        Using frm
            Campo(Of WinTextBox)(frm, "textboxPmb").Text = ""
            Campo(Of WinTextBox)(frm, "textboxPc").Text = "1350"
            Dim oCodigo As Object = Campo(Of Object)(frm, "m_oFormCode")
            oCodigo.GetType().GetMethod("MuestraPmb", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, Nothing)
            Check.AreEqual(1000.0, Campo(Of WinTextBox)(frm, "textboxPmb").DecimalNumber, "Pmb")
        End Using
    End Sub

    ''' <summary>
    ''' The start panel's tree (032 UcExploradorExpedientes) opens the node of a document whose number is above 255, as a
    ''' document brought from the server has: its sections (the Incidencias node among them) come under it.
    ''' </summary>
    <Test>
    Public Sub ExploradorAbreUnDocumentoDeNumeroAlto()
        Part021ArchivoTests.EnTorneRa(AddressOf ExploradorDocumentoAlto)
    End Sub

    Public Shared Sub ExploradorDocumentoAlto()
        Using frm As SolteVan.TorneRa.Aplicacion4.MDI = Part021ArchivoTests.Ventana()
            Dim iDocumento As Integer = DocumentoNuevo(frm)
            ' The document numbered 300, and its structure's rows with it.
            For Each sTabla As String In New String() {"Documentos", "Estructura_Documental"}
                StandInDatabase.Run(Generic.Databases.Database.Item("DBCentral"), "UPDATE " & sTabla & " SET Id_Documento = 300 WHERE Id_Expediente = 5 AND Id_Documento = " & iDocumento & ";" & vbLf)
            Next
            Dim oExplorador As UcExploradorExpedientes = CType(GetType(SolteVan.TorneRa.Aplicacion4.MDI).GetProperty("UcExploradorExpedientes1", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(frm), UcExploradorExpedientes)
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Part021ArchivoTests.Campo(Of Control)(oExplorador, "WinPictureRefrescar"), New Object() {EventArgs.Empty})
            GuiColores.Esperar()
            Dim oNodo As TreeNode = oExplorador.TreeViewDocs.Nodes.Cast(Of TreeNode).Single(Function(n) CInt(oExplorador.ObtenerValorAtributoEnNodo(n, UcExploradorExpedientes.TipoAtributos.IdDocumento)) = 300)
            oNodo.Expand()
            GuiColores.Esperar()
            Check.AreEqual(1, oNodo.Nodes.Cast(Of TreeNode).Count(Function(n) CInt(oExplorador.ObtenerValorAtributoEnNodo(n, UcExploradorExpedientes.TipoAtributos.TipoNodo)) = UcExploradorExpedientes.TipoNodo.Incidencias), "the Incidencias node under the document")
        End Using
    End Sub

    ''' <summary>
    ''' The case file's type of work (FormExpedienteCode.ComprobarTipoExpedienteEnNuevoModelo, shown when the case
    ''' file opens) with a new-model document and then an old-model one that has its visado date: the new-model
    ''' document's group of works names it.
    ''' </summary>
    <Test>
    Public Sub ExpedienteTipoDeObraConDocumentoAntiguoVisado()
        Dim oCache As Generic.Databases.DBProvider = StandInDatabase.Create("DBCache")
        StandInDatabase.Run(oCache, "INSERT INTO Tipos_Wizard_Grupos_Tematicos (Id_Tipo_Grupo_Tematico, Fecha_Inicial) VALUES (2, '2000-01-01');" & vbLf &
                                    "INSERT INTO Tipos_Wizard_Grupos_Tematicos_Idiomas (Nombre, Id_Tipo_Grupo_Tematico, Id_Idioma) VALUES ('Edificacion', 2, " & CInt(Generic.Resources.ResourcesPool.ActualLanguage) & ");" & vbLf)
        CType(GetType(SolteVan.EvlaRex.CacheBDCliente).GetField("oHashResultados", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), System.Collections.Hashtable).Clear()
        Dim dTable As New DataTable("documentos")
        For Each sColumna As String In New String() {"id_documento", "anulado", "id_tipo_grupo_obra", "Id_Tipo_autorizacion_Municipal", "fecha_visado"}
            dTable.Columns.Add(sColumna)
        Next
        dTable.Rows.Add(1, DBNull.Value, 2, 0, DBNull.Value)
        dTable.Rows.Add(2, DBNull.Value, DBNull.Value, DBNull.Value, "01/02/2020")
        Dim oCodigo As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FormExpedienteCode))
        GetType(FormExpedienteCode).GetField("m_dSetExpediente", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(oCodigo, New DataSet())
        CType(GetType(FormExpedienteCode).GetField("m_dSetExpediente", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oCodigo), DataSet).Tables.Add(dTable)
        Check.AreEqual("Edificacion", CStr(GetType(FormExpedienteCode).GetMethod("ComprobarTipoExpedienteEnNuevoModelo", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, Nothing)))
    End Sub

    ''' <summary>
    ''' The incidents screen's tree (FormIncidenciasDocumentoNuevoCode, the children of a group): a group whose only
    ''' child group has ended is still listed, with no children.
    ''' </summary>
    <Test>
    Public Sub IncidenciasListaElGrupoDeHijosDadosDeBaja()
        Dim oCache As Generic.Databases.DBProvider = StandInDatabase.Create("DBCache")
        StandInDatabase.Run(oCache, String.Join(vbLf, New String() {
            "INSERT INTO Tipos_Incidencias_Grupos_Tmp (Id_Grupo, Id_Grupo_Padre, Orden) VALUES (9201, 9200, 1);",
            "INSERT INTO Tipos_Incidencias_Grupos_Tmp (Id_Grupo, Id_Grupo_Padre, Orden, Fecha_Final) VALUES (9202, 9201, 1, '2020-01-01');",
            "INSERT INTO Tipos_Incidencias_Grupos_Tmp_Idiomas (Id_Grupo, Id_Idioma, Texto, Texto_Corto) VALUES (9201, " & CInt(Generic.Resources.ResourcesPool.ActualLanguage) & ", 'Estructura', 'EST');", ""}))
        Dim oTipo As Type = GetType(FormIncidenciasDocumentoNuevo).Assembly.GetType("SolteVan.EvlaRex.RegistroDocumental.FormIncidenciasDocumentoNuevoCode")
        Dim dSet As DataSet = CType(oTipo.GetMethod("getDataSetHijosDirectos", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Runtime.Serialization.FormatterServices.GetUninitializedObject(oTipo), New Object() {9200}), DataSet)
        Check.AreEqual("9201 Estructura 0", String.Join("|", dSet.Tables("Tipos_Incidencias_Grupos_Tmp").Rows.Cast(Of DataRow).Select(Function(r) r("Id_Grupo").ToString() & " " & r("Texto").ToString() & " " & r("Num_Hijos").ToString())))
    End Sub

    ''' <summary>
    ''' CacheEngine's loop on a server database it cannot read (an empty one), whose pass fails: it waits before the next
    ''' pass, so in a second it starts one pass, not hundreds.
    ''' </summary>
    <Test>
    Public Sub CacheEngineWaitsAfterAFailedPass()
        Dim sVacia As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "db-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sVacia)
        AppDomain.CurrentDomain.SetData("DataDirectory", sVacia)
        Dim Pasadas As Func(Of Integer) = Function() Text.RegularExpressions.Regex.Matches(Generic.Log.Server.LogServer.ReadClientLogOnError(), "Inicio de Cacheado").Count
        Dim iAntes As Integer = Pasadas()
        CacheEngine.RunThread(1)
        Threading.Thread.Sleep(1000)
        CacheEngine.EndThread()
        ' Each pass logs its start twice (the local and the remote log are one file here).
        Check.AreEqual(2, Pasadas() - iAntes, "the starts logged")
    End Sub

    ''' <summary>
    ''' The other works' technical data (FormDatosTecnicosOtrosTrabajos) of a document with a saved assessment (job 12) and two
    ''' saved parameter values, opened as the program opens it and refreshed (Refrescar, MenuRefrescar): the form still holds
    ''' both saved values, which the next save updates rather than inserts again. (No template file: the grid stays empty.)
    ''' </summary>
    <Test>
    Public Sub OtrosTrabajosRefrescarConservaLosParametrosGuardados()
        Dim oCache As Generic.Databases.DBProvider = StandInDatabase.Create("DBCache")
        ' The job's id also under the name Access gives it in the screen's joins of the job tables (Table.Column).
        StandInDatabase.Run(oCache, String.Join(vbLf, New String() {
            "CREATE TABLE TIPOS_Baremacion_OtrosTrabajos (Id_Trabajo INTEGER, [Tipos_Baremacion_OtrosTrabajos.Id_Trabajo] INTEGER, Apartado_Baremo VARCHAR(20), Plantilla VARCHAR(50), Fecha_Final DATETIME);",
            "CREATE TABLE TIPOS_Baremacion_OtrosTrabajos_Idiomas (Id_Trabajo INTEGER, Id_Idioma INTEGER, Nombre VARCHAR(255));",
            "CREATE TABLE Tipos_Baremacion_OtrosTrabajos_Parametros (Id_Trabajo INTEGER, Id_Parametro INTEGER, Fecha_Final DATETIME);",
            "CREATE TABLE Tipos_Baremacion_OtrosTrabajos_Parametros_Idiomas (Id_Parametro INTEGER, Id_Idioma INTEGER, Nombre VARCHAR(255));",
            "INSERT INTO TIPOS_Baremacion_OtrosTrabajos (Id_Trabajo, [Tipos_Baremacion_OtrosTrabajos.Id_Trabajo], Apartado_Baremo, Plantilla) VALUES (12, 12, 'A1', 'OT12');",
            "INSERT INTO TIPOS_Baremacion_OtrosTrabajos_Idiomas (Id_Trabajo, Id_Idioma, Nombre) VALUES (12, " & CInt(Generic.Resources.ResourcesPool.ActualLanguage) & ", 'Informe');", ""}))
        ' The server's and Navision's databases beside the cache's (Navision's concepts with their Facturado flag).
        Dim sServidor As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "Servidor.sql"))
        StandInDatabase.Run(Generic.Databases.Database.Item("DBCentralNavision"), sServidor & "ALTER TABLE [TORTAFEN$TORTAFEN File Concept] ADD Facturado INTEGER;" & vbLf)
        StandInDatabase.Run(Generic.Databases.Database.Item("DBCentral"), sServidor & String.Join(vbLf, New String() {
            "CREATE TABLE Baremacion_OtrosTrabajos (Id_Expediente int, Id_Documento int, Id_Trabajo int);",
            "CREATE TABLE Baremacion_Parametros (Id_Expediente int, Id_Documento int, Id_Parametro int, Valor float);",
            "CREATE TABLE Honorarios_OtrosTrabajos (Id_Expediente int, Id_Documento int, Id_Trabajo int, Honorarios float);",
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Tipo_Documento_Titulo, Titulo, Fecha_Entrada, Id_Tratamiento_Formato, Id_Tipo_Trabajo, EnvioCompleto) VALUES (1, 1, 5, 'Informe', '2026-03-01', 1, 2, 0);",
            "INSERT INTO Baremacion_OtrosTrabajos (Id_Expediente, Id_Documento, Id_Trabajo) VALUES (1, 1, 12);",
            "INSERT INTO Baremacion_Parametros (Id_Expediente, Id_Documento, Id_Parametro, Valor) VALUES (1, 1, 3, 250);",
            "INSERT INTO Baremacion_Parametros (Id_Expediente, Id_Documento, Id_Parametro, Valor) VALUES (1, 1, 4, 2);", ""}))
        Dim frm As FormDatosTecnicosOtrosTrabajos = Nothing
        ' As the program opens it: its lists in the user's language, then shown (Load).
        CerrandoMensajes(Sub()
                             frm = New FormDatosTecnicosOtrosTrabajos(1, 1, "E-1, 1", 2, SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Tramitado, 0, 5, 1)
                             frm.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                             frm.Show()
                         End Sub)
        Using frm
            Dim Guardados As Func(Of String) = Function() String.Join("|", Campo(Of DataSet)(Campo(Of Object)(frm, "m_oFrmCode"), "m_dSet").Tables("Baremacion_Parametros").Rows.Cast(Of DataRow).Select(Function(r) r("Id_Parametro").ToString() & "=" & r("Valor").ToString()))
            Check.AreEqual("3=250|4=2", Guardados(), "the saved parameter values when opened")
            CerrandoMensajes(Sub() GetType(FormDatosTecnicosOtrosTrabajos).GetMethod("MenuRefrescar", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, New Object() {frm, EventArgs.Empty}))
            Check.AreEqual("3=250|4=2", Guardados(), "the saved parameter values after the refresh")
        End Using
    End Sub

    ''' <summary>
    ''' The explorer window (FormExplorador): a double click on a notice node of its documents tree opens the notice's
    ''' screen once.
    ''' </summary>
    <Test>
    Public Sub ExploradorDobleClicEnDocumentosAbreUnaPantalla()
        StandInDatabase.Create("DBCentral")
        StandInDatabase.Create("DBCache")
        Dim frm As FormExplorador = Nothing
        CerrandoMensajes(Sub() frm = New FormExplorador())
        Using frm
            Dim iPantallas As Integer
            AddHandler frm.FormShow, Sub(f As WinForm, b As Boolean, i As Integer)
                                         iPantallas += 1
                                         f.Dispose()
                                     End Sub
            Dim oExplorador As UcExploradorExpedientes = Campo(Of UcExploradorExpedientes)(frm, "UcExploradorExpedientes1")
            Dim oAtributos As New Hashtable
            For Each oPar As KeyValuePair(Of UcExploradorExpedientes.TipoAtributos, Object) In New Dictionary(Of UcExploradorExpedientes.TipoAtributos, Object) From {
                    {UcExploradorExpedientes.TipoAtributos.TipoNodo, UcExploradorExpedientes.TipoNodo.Aviso}, {UcExploradorExpedientes.TipoAtributos.IdAviso, 1},
                    {UcExploradorExpedientes.TipoAtributos.Destinatario, "D"}, {UcExploradorExpedientes.TipoAtributos.sSerie, "S"},
                    {UcExploradorExpedientes.TipoAtributos.sCanal, "C"}, {UcExploradorExpedientes.TipoAtributos.Mensaje, "M"}}
                oAtributos(oPar.Key) = New UcExploradorExpedientesCode.AtributoExploradorExpedientes With {.TipoDeAtributo = oPar.Key, .Valor = oPar.Value}
            Next
            Dim oNodo As New TreeNode("Aviso") With {.Tag = oAtributos}
            oExplorador.TreeViewDocs.Nodes.Add(oNodo)
            oExplorador.TreeViewDocs.SelectedNode = oNodo
            CerrandoMensajes(Sub() Disparar(oExplorador.TreeViewDocs, "DoubleClick", EventArgs.Empty))
            Check.AreEqual(1, iPantallas, "screens opened")
        End Using
    End Sub

    ''' <summary>
    ''' The official-works screen (FormObraOficialAportacionesCode.MenuSiguiente and MenuAnterior) of a final-works
    ''' certificate, whose next and previous documents are of another work type (they open in the other works' screen):
    ''' the screen keeps its own document's id, work type, format, delivery, title and delegation.
    ''' </summary>
    <Test>
    Public Sub ObraOficialSiguienteDeOtroTrabajoConservaSuDocumento()
        StandInDatabase.Create("DBCache")
        Dim sServidor As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", "Servidor.sql"))
        StandInDatabase.Run(Generic.Databases.Database.Item("DBCentral"), sServidor & String.Join(vbLf, New String() {
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Tipo_Documento_Titulo, Titulo, Id_Delegacion_Tramite, Fecha_Entrada, Id_Tratamiento_Formato, Id_Tipo_Trabajo, EnvioCompleto) VALUES (1, 1, 9, 'Informe', 4, '2026-03-01', 2, 2, 0);",
            "INSERT INTO Documentos (Id_Expediente, Id_Documento, Id_Tipo_Documento_Titulo, Titulo, Id_Delegacion_Tramite, Fecha_Entrada, Id_Tratamiento_Formato, Id_Tipo_Trabajo, EnvioCompleto) VALUES (1, 3, 9, 'Informe', 4, '2026-03-01', 2, 2, 0);", ""}))
        Dim frm As FormObraOficialAportaciones = Nothing
        CerrandoMensajes(Sub() frm = New FormObraOficialAportaciones(1, 2, "E-1, 2", SolteVan.ComponentesDeServidor.Constantes.TiposTrabajos.CERTIFICADOS_FINALES_OBRA, SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Fisico, 1, 5, 1))
        Using frm
            AddHandler frm.FormShow, Sub(f As WinForm, b As Boolean, i As Integer) f.Dispose()
            Dim oCodigo As Object = Campo(Of Object)(frm, "m_oFormCode")
            Dim sPropio As String = String.Join(",", frm.IdDocumento, frm.IdTipoTrabajo, CInt(frm.TipoFormato), frm.EnvioCompleto, frm.IdTituloDocumento, frm.DelegacionTramite)
            For Each sPaso As String In New String() {"MenuSiguiente", "MenuAnterior"}
                CerrandoMensajes(Sub() oCodigo.GetType().GetMethod(sPaso, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, New Object() {frm, EventArgs.Empty}))
                Check.AreEqual(sPropio, String.Join(",", frm.IdDocumento, frm.IdTipoTrabajo, CInt(frm.TipoFormato), frm.EnvioCompleto, frm.IdTituloDocumento, frm.DelegacionTramite), sPaso)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' TorneRa's architect box of a document (FormFichaColegiadosDocumento) loading an architect with a photo: the photo
    ''' thread that the box's clear starts (id -1, not found, answered after hers) and hers both end; the box shows her photo.
    ''' </summary>
    <Test>
    Public Sub FichaColegiadosDocumentoMuestraLaFotoDelArquitectoCargado()
        Part021ArchivoTests.EnTorneRa(AddressOf FichaColegiadosDocumentoFoto)
    End Sub

    Public Shared Sub FichaColegiadosDocumentoFoto()
        Part021InicioTests.CargarRecursos()
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
        StandInDatabase.Create("DBCentral")
        ' The architect, not yet on the document.
        Part021ArchivoTests.ArquitectoEncarganteYExpediente()
        StandInDatabase.Run(Generic.Databases.Database.Item("DBCentral"), "DELETE FROM Documentos_Colegiados;" & vbLf)
        Dim aFoto() As Byte
        Using oFoto As New Drawing.Bitmap(7, 5), oMemoria As New MemoryStream()
            oFoto.Save(oMemoria, Drawing.Imaging.ImageFormat.Png)
            aFoto = oMemoria.ToArray()
        End Using
        Dim oSuya As New Threading.ManualResetEvent(False)
        Dim oOtra As New Threading.ManualResetEvent(False)
        Dim asPedidas As New Concurrent.ConcurrentQueue(Of String)
        Using oServidor As New Net.HttpListener()
            oServidor.Prefixes.Add(System.Configuration.ConfigurationManager.AppSettings("URLFotosColegiado"))
            oServidor.Start()
            Dim oHilo As New Threading.Thread(
                Sub()
                    Try
                        Do
                            Dim oContexto As Net.HttpListenerContext = oServidor.GetContext()
                            asPedidas.Enqueue(oContexto.Request.Url.AbsolutePath)
                            If oContexto.Request.Url.AbsolutePath.EndsWith("/foto1234.jpg") Then
                                oContexto.Response.ContentLength64 = aFoto.Length
                                oContexto.Response.OutputStream.Write(aFoto, 0, aFoto.Length)
                                oContexto.Response.Close()
                                oSuya.Set()
                            Else
                                Threading.ThreadPool.QueueUserWorkItem(Sub(o)
                                                                           oSuya.WaitOne(10000)
                                                                           Threading.Thread.Sleep(300)
                                                                           oContexto.Response.StatusCode = 404
                                                                           oContexto.Response.Close()
                                                                           oOtra.Set()
                                                                       End Sub)
                            End If
                        Loop
                    Catch ex As Exception
                    End Try
                End Sub) With {.IsBackground = True}
            oHilo.Start()
            Dim frm As FormFichaColegiadosDocumento = Nothing
            Check.AreEqual(0, CerrandoMensajes(Sub() frm = New FormFichaColegiadosDocumento(5, 1, "2400005")), "built without a message")
            Using frm
                Check.AreEqual(0, CerrandoMensajes(Sub() frm.Show()), "shown without a message")
                Dim oCodigo As Object = Campo(Of Object)(frm, "m_frmCode")
                oCodigo.GetType().GetField("m_iIdColegiado", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(oCodigo, 1234)
                Check.AreEqual(0, CerrandoMensajes(Sub() oCodigo.GetType().GetMethod("MostrarColegiado", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oCodigo, New Object() {1234})), "loaded without a message")
                Dim dtFin As Date = Date.Now.AddSeconds(10)
                Do While Not oOtra.WaitOne(0) AndAlso Date.Now < dtFin
                    Application.DoEvents()
                    Threading.Thread.Sleep(20)
                Loop
                GuiColores.Esperar()
                GuiColores.Esperar()
                Check.AreEqual("/fotos/foto-1.jpg|/fotos/foto1234.jpg", String.Join("|", asPedidas.OrderBy(Function(s) s)), "the photos asked for")
                Dim oImagen As Drawing.Image = Campo(Of PictureBox)(Campo(Of Object)(frm, "UcDatosPersona1"), "WinPictureBoxFotoCol").Image
                Check.AreEqual("7x5", If(oImagen Is Nothing, "none", oImagen.Width & "x" & oImagen.Height), "her photo shown")
            End Using
            oServidor.Stop()
        End Using
    End Sub

End Class
