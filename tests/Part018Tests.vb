Imports Gui.Forms
Imports Generic.ServiceComponents

''' <summary>
''' 018 Gui.Forms: the grid shows the rows it is bound to, a number box refuses text that is no
''' number and shows a stored one formatted, a combo finds values, a read-only radio button stays
''' shown, a list stays shown after a failed bind, the MDI's tab strip shows the form of the
''' selected tab, a group box can be disabled, and a context menu keeps its header with no items.
''' </summary>
Public Class Part018Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>The grid bound to a table hands its rows back as text, a line per row under the header line; hiding it tells its VisibleChanged subscribers.</summary>
    <Test>
    Public Sub WinDataGridShowsBoundRows()
        Dim dTable As New DataTable("Colegiados")
        dTable.Columns.Add("Nombre", GetType(String))
        dTable.Columns.Add("Numero", GetType(Integer))
        dTable.Rows.Add("Ana", 101)
        dTable.Rows.Add("Luis", 102)

        Using frm As New Form, oGrid As New WinDataGrid
            frm.Controls.Add(oGrid)
            frm.Show()
            oGrid.Bind(dTable)
            GuiColores.Esperar()

            Dim asLines() As String = oGrid.DataGridToStringData(vbLf, vbTab, True, True).Split(CChar(vbLf))
            Check.AreEqual(3, asLines.Length, "header and two rows")
            Check.AreEqual("Ana" & vbTab & "101", asLines(1))
            Check.AreEqual("Luis" & vbTab & "102", asLines(2))

            Dim iCambios As Integer
            AddHandler oGrid.VisibleChanged, Sub(sender As Object, e As EventArgs) iCambios += 1
            oGrid.Visible = False
            Check.AreEqual(1, iCambios, "VisibleChanged when hidden")
        End Using
    End Sub

    ''' <summary>A box that stores a decimal number refuses text that is no number and says so.</summary>
    <Test>
    Public Sub WinTextBoxRefusesTextThatIsNoNumber()
        Dim oBox As New WinTextBox
        Dim bTold As Boolean
        AddHandler oBox.TextIsNotNumberException, Sub(sMessage As String) bTold = True
        oBox.Text = "doce"

        Check.Throws(Of BusinessException)(Sub() oBox.StoreDecimalNumber = True)
        Check.IsTrue(bTold, "TextIsNotNumberException raised")
        Check.IsTrue(Not oBox.StoreDecimalNumber, "the box does not store a number")
        Check.Throws(Of BusinessException)(Sub()
                                                Dim d As Double = oBox.DecimalNumber
                                            End Sub)
    End Sub

    ''' <summary>A box that stores a number shows it in the culture's format, without the currency sign.</summary>
    <Test>
    Public Sub WinTextBoxShowsStoredNumber()
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Dim oEmpty As New WinTextBox
            oEmpty.StoreDecimalNumber = True
            Check.AreEqual("", oEmpty.Text, "an empty box stays empty")

            Dim oBox As New WinTextBox
            oBox.Text = "12"
            oBox.StoreDecimalNumber = True
            Check.AreEqual("12.00", oBox.Text, "reformatted when storing starts")
            oBox.DecimalNumber = 1234.5
            Check.AreEqual("1,234.50", oBox.Text)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCulture
        End Try
    End Sub

    ''' <summary>A combo bound to a table finds a value past a null one; bound to a list it takes its members one by one.</summary>
    <Test>
    Public Sub WinComboBoxSelectsValue()
        Dim dTable As New DataTable("Estados")
        dTable.Columns.Add("Nombre", GetType(String))
        dTable.Columns.Add("Id", GetType(Integer))
        dTable.Rows.Add("Sin estado", DBNull.Value)
        dTable.Rows.Add("Visado", 2)
        Dim aItems As New List(Of WinComboBoxItem)
        For Each sNombre As String In New String() {"Uno", "Dos"}
            Dim oItem As New WinComboBoxItem
            oItem.DisplayText = sNombre
            oItem.Value = sNombre.Length + aItems.Count
            aItems.Add(oItem)
        Next

        Using frm As New Form, oTabla As New WinComboBox, oLista As New WinComboBox
            frm.Controls.Add(oTabla)
            frm.Controls.Add(oLista)
            frm.Show()
            oTabla.DisplayMember = "Nombre"
            oTabla.ValueMember = "Id"
            oTabla.DataSource = dTable
            oTabla.SelectedValue = 2
            Check.AreEqual(1, oTabla.SelectedIndex, "the row after the null one")

            oLista.DataSource = aItems
            oLista.DisplayMember = "DisplayText"
            oLista.ValueMember = "Value"
            oLista.SelectedValue = 4
            Check.AreEqual("Dos", oLista.Text)
        End Using
    End Sub

    ''' <summary>A radio button in read-only mode stays shown, disabled.</summary>
    <Test>
    Public Sub WinRadioButtonVisibleInViewMode()
        Using frm As New Form, oRadio As New WinRadioButton
            frm.Controls.Add(oRadio)
            frm.Show()
            oRadio.ChangeDisplayMode(Gui.DisplayModes.View)
            Check.IsTrue(oRadio.Visible AndAlso Not oRadio.Enabled, "shown, disabled")
        End Using
    End Sub

    ''' <summary>A list bound to a table it cannot show says so and stays on screen.</summary>
    <Test>
    Public Sub WinListViewShownAfterFailedBind()
        Dim dTable As New DataTable("Ficheros")
        dTable.Columns.Add("Nombre", GetType(String))
        dTable.Columns.Add("Datos", GetType(Byte()))
        dTable.Rows.Add("a.pdf", New Byte() {1, 2})

        Using frm As New Form, oList As New WinListView
            frm.Controls.Add(oList)
            frm.Show()
            Check.Throws(Of Generic.Log.LogSavedException)(Sub() oList.Bind(dTable))
            Check.IsTrue(oList.Visible, "the list is still shown")
        End Using
    End Sub

    ''' <summary>Selecting a tab shows its form; taking the last tab out says no tab is left.</summary>
    <Test>
    Public Sub WinTabControlShowsFormOfSelectedTab()
        Using frmMDI As New Form, oTabs As New WinTabControl, frmA As New WinForm, frmB As New WinForm
            frmMDI.Controls.Add(oTabs)
            frmMDI.Show()
            Dim oShown As New List(Of WinForm)
            Dim bZeroTabs As Boolean
            AddHandler oTabs.AfterVisibleFormChanged, Sub(frm As WinForm) oShown.Add(frm)
            AddHandler oTabs.ZeroTabsLeft, Sub(sender As Object) bZeroTabs = True

            oTabs.AddTab(frmA)
            oTabs.AddTab(frmB)
            Check.AreEqual(2, oTabs.TabCount)
            Check.IsTrue(frmB.Visible AndAlso Not frmA.Visible, "only the selected tab's form is visible")

            oTabs.SelectedIndex = 0
            Check.IsTrue(frmA.Visible AndAlso Not frmB.Visible, "the first form after selecting its tab")
            Check.IsTrue(oShown(oShown.Count - 1) Is frmA, "AfterVisibleFormChanged with the first form")

            oTabs.RemoveTab(DirectCast(oTabs.TabPages(1), WinTabPage))
            Check.IsTrue(Not bZeroTabs, "one tab is still there")
            oTabs.RemoveTab(DirectCast(oTabs.TabPages(0), WinTabPage))
            Check.IsTrue(bZeroTabs, "ZeroTabsLeft after the last tab")
        End Using
    End Sub

    ''' <summary>A group box set not enabled is disabled, and enabled again when set so.</summary>
    <Test>
    Public Sub WinGroupBoxCanBeDisabled()
        Using frm As New Form, oBox As New WinGroupBox
            frm.Controls.Add(oBox)
            frm.Show()
            oBox.enabled = False
            Check.IsTrue(Not oBox.Enabled, "disabled")
            oBox.enabled = True
            Check.IsTrue(oBox.Enabled, "enabled again")
        End Using
    End Sub

    ''' <summary>A context menu whose last item is taken out loses that item's row and keeps its header.</summary>
    <Test>
    Public Sub WinXPContextMenuKeepsHeaderWithoutItems()
        Using frm As New Form, oMenu As New WinXPContextMenu
            frm.Controls.Add(oMenu)
            frm.Show()
            oMenu.AddMenuItem("TextVacio", Nothing)
            Dim iConUno As Integer = oMenu.Height
            oMenu.RemoveMenuItemAt(0)
            Check.AreEqual(iConUno - 18, oMenu.Height, "the item's row less")
        End Using
    End Sub

    ''' <summary>A tree built from a table under a root node and a root id shows the rows below that id.</summary>
    <Test>
    Public Sub WinTreeViewShowsRowsBelowRootValue()
        Dim dSet As New DataSet
        Dim dTable As DataTable = dSet.Tables.Add("Carpetas")
        dTable.Columns.Add("Id", GetType(Integer))
        dTable.Columns.Add("Padre", GetType(Integer))
        dTable.Columns.Add("Nombre", GetType(String))
        dTable.Rows.Add(1, DBNull.Value, "Expediente")
        dTable.Rows.Add(2, 1, "Proyecto")
        dTable.Rows.Add(3, 2, "Planos")
        Dim tRoot As New TreeNode("Raiz")

        Using oTree As New WinTreeView("Id", "Padre", "Nombre", dSet, tRoot, 1)
            Check.AreEqual(1, tRoot.Nodes.Count, "one node below the root")
            Check.AreEqual("Proyecto", tRoot.Nodes(0).Text)
            Check.AreEqual("Planos", tRoot.Nodes(0).Nodes(0).Text)
        End Using
    End Sub

End Class

''' <summary>
''' The user's colours as the program sets them at start (the defaults), and a pause that lets the
''' grid's scroll-bar thread (150 ms) end while the grid is still there.
''' </summary>
Friend Module GuiColores

    Friend Sub Cargar()
        ColoresDeUsuario.InicializaVariablesColoresControlesDefault()
        ColoresDeUsuario.ColorPanelIzquierda = ColoresDeUsuario.COLOR_PANELIZQUIERDA_DEFAULT
        ColoresDeUsuario.ColorPanelIzquierdaDegradado = ColoresDeUsuario.COLOR_PANELIZQUIERDA_DEGRADADO_DEFAULT
        ColoresDeUsuario.ColorPanelRedondo = ColoresDeUsuario.COLOR_PANELREDONDO_DEFAULT
        ColoresDeUsuario.ColorPanelRedondoBorde = ColoresDeUsuario.COLOR_PANELREDONDOBORDE_DEFAULT
    End Sub

    Friend Sub Esperar()
        Dim dtFin As Date = Date.Now.AddMilliseconds(400)
        Do While Date.Now < dtFin
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

End Module
