Imports Gui.Forms
Imports Generic.ServiceComponents

''' <summary>
''' 018 Gui.Forms: the grid shows the rows it is bound to, a number box refuses text that is no
''' number, and the MDI's tab strip shows the form of the selected tab.
''' </summary>
Public Class Part018Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>The grid bound to a table hands its rows back as text, a line per row under the header line.</summary>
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
