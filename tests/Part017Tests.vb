Imports Generic.UtilityForms

''' <summary>
''' 017 Generic.UtilityForms: a wizard moves to the next step or finishes only when the step's data
''' are right, the splash screen shows its status with moving dots, and the pending-changes dialog
''' answers with the button pressed.
''' </summary>
Public Class Part017Tests

    Shared Sub New()
        GuiColores.Cargar()
    End Sub

    ''' <summary>A wizard step whose data are right or not, as the test says.</summary>
    Private Class Paso
        Inherits UserControl
        Implements IWizardable

        Public bDatosCorrectos As Boolean
        Private ReadOnly m_sNombre As String
        Private ReadOnly m_iSiguiente As Integer

        Public Sub New(ByVal sNombre As String, ByVal iSiguiente As Integer)
            m_sNombre = sNombre
            m_iSiguiente = iSiguiente
        End Sub

        Public Function GetNextPanel(ByVal hChoices As Hashtable) As Integer Implements IWizardable.GetNextPanel
            Return m_iSiguiente
        End Function
        Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
            Return 1
        End Function
        Public Function GetName() As String Implements IWizardable.GetName
            Return m_sNombre
        End Function
        Public Function GetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.GetUserChoice
            hChoices(m_sNombre) = bDatosCorrectos
            Return hChoices
        End Function
        Public Function SetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.SetUserChoice
            Return Nothing
        End Function
        Public Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements IWizardable.ChangeVisibility
            Visible = bVisible
            Return Nothing
        End Function
        Public Function ComprobarDatos() As Boolean Implements IWizardable.ComprobarDatos
            Return bDatosCorrectos
        End Function

        Public Event DisableNext() Implements IWizardable.DisableNext
        Public Event DisablePrevious() Implements IWizardable.DisablePrevious
        Public Event EnableNext() Implements IWizardable.EnableNext
        Public Event EnablePrevious() Implements IWizardable.EnablePrevious
        Public Event EnableFinish() Implements IWizardable.EnableFinish
        Public Event DisableFinish() Implements IWizardable.DisableFinish
        Public Event GoToPanel(ByVal iPanel As Integer) Implements IWizardable.GoToPanel
        Public Event LaunchMDIAccion() Implements IWizardable.LaunchMDIAccion
        Public Event CancelWizard() Implements IWizardable.CancelWizard
    End Class

    Private Shared Sub Pulsar(ByVal frm As Form, ByVal sBoton As String)
        DirectCast(frm.Controls.Find(sBoton, True)(0), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Next stays on the step while its data are wrong, and goes on once they are right.</summary>
    <Test>
    Public Sub WizardGoesOnOnlyWhenStepDataAreRight()
        Dim oPaso1 As New Paso("Datos", 2)
        Dim oPaso2 As New Paso("Resumen", 2)
        Using frm As New FormWizard
            frm.AddWizardable(1, oPaso1)
            frm.AddWizardable(2, oPaso2)
            frm.Show()
            Application.DoEvents()
            Check.IsTrue(oPaso1.Visible AndAlso Not oPaso2.Visible, "the wizard starts on the first step")

            Pulsar(frm, "btNext")
            Check.IsTrue(oPaso1.Visible AndAlso Not oPaso2.Visible, "wrong data keep the first step")

            oPaso1.bDatosCorrectos = True
            Pulsar(frm, "btNext")
            Check.IsTrue(oPaso2.Visible AndAlso Not oPaso1.Visible, "right data go on to the second step")
        End Using
    End Sub

    ''' <summary>Finish on a step whose data are wrong gives no choices and keeps the wizard open; once they are right it gives them.</summary>
    <Test>
    Public Sub WizardFinishesOnlyWhenStepDataAreRight()
        Dim oPaso As New Paso("Datos", 1)
        Dim iElecciones As Integer
        Using frm As New FormWizard
            AddHandler frm.UserChoice, Sub(hChoice As Hashtable) iElecciones += 1
            frm.AddWizardable(1, oPaso)
            frm.Show()
            Application.DoEvents()

            Pulsar(frm, "btFinish")
            Check.AreEqual(0, iElecciones, "no choices for wrong data")
            Check.IsTrue(frm.Visible, "the wizard stays open")

            oPaso.bDatosCorrectos = True
            Pulsar(frm, "btFinish")
            Check.AreEqual(1, iElecciones, "the choices once the data are right")
        End Using
    End Sub

    ''' <summary>The status line shows the status after a space, with the dots that move while the form is up.</summary>
    <Test>
    Public Sub SplashShowsStatusWithDots()
        Using frm As New FormSplash
            frm.StatusText = "Cargando recursos"
            Check.AreEqual(" Cargando recursos..", frm.labelCurrentStatus.Text)
            Check.AreEqual("Cargando recursos", frm.StatusText)
        End Using
    End Sub

    ''' <summary>The results show the basic columns only, and all of them again on View all columns.</summary>
    <Test>
    Public Sub ResultsShowBasicColumnsOrAll()
        Dim dTable As New DataTable
        dTable.Columns.Add("Nombre")
        dTable.Columns.Add("Nif")
        dTable.Columns.Add("Direccion")
        dTable.Rows.Add("Ana", "1X", "Rúa Nova 1")
        Dim oVistas As New List(Of FormResults.ColumnsView)
        Using frm As New FormResults
            AddHandler frm.ChangeColumnsView, Sub(iVista As FormResults.ColumnsView) oVistas.Add(iVista)
            frm.Show()
            frm.Bind(dTable)
            frm.BasicColumns = New ArrayList(New Object() {dTable.Columns("Nombre")})
            frm.ShowBasicColumnsOnly()
            Dim oGrid As Gui.Forms.WinDataGrid = frm.oWinPaginationDataGrid.Grid
            Check.IsTrue(Not oGrid.GetColHidden(1) AndAlso oGrid.GetColHidden(2) AndAlso oGrid.GetColHidden(3), "only Nombre shown")

            frm.buttonViewAllColumns.PerformClick()
            Check.IsTrue(Not oGrid.GetColHidden(2) AndAlso Not oGrid.GetColHidden(3), "every column shown")
            Check.AreEqual(FormResults.ColumnsView.All, oVistas(oVistas.Count - 1))
            GuiColores.Esperar()
        End Using
    End Sub

    ''' <summary>The pending-changes dialog answers Reject when the user discards the changes.</summary>
    <Test>
    Public Sub DoUndoCancelAnswersWithButtonPressed()
        Using frm As New FormDoUndoCancel("Hay cambios sin guardar")
            Check.AreEqual(FormDoUndoCancel.ReturnType.Cancel, frm.ReturnValue, "before an answer")
            frm.Show()
            Pulsar(frm, "btReject")
            Check.AreEqual(FormDoUndoCancel.ReturnType.Reject, frm.ReturnValue)
            Check.IsTrue(Not frm.Visible, "the dialog closes")
        End Using
    End Sub

    ''' <summary>Runs a print job as PrintDocument.Print does, on a picture in memory (this machine has no printer).</summary>
    Private Class DocumentoEnMemoria
        Inherits RTFPrintDocument

        Public Sub New(ByVal oCaja As RichTextBox)
            MyBase.New(oCaja)
        End Sub

        ''' <summary>The pages printed.</summary>
        Public Function Imprimir() As Integer
            Dim iPaginas As Integer
            Using oPagina As New Drawing.Bitmap(850, 1100), oGraficos As Drawing.Graphics = Drawing.Graphics.FromImage(oPagina)
                OnBeginPrint(New Drawing.Printing.PrintEventArgs())
                Dim e As Drawing.Printing.PrintPageEventArgs
                Do
                    e = New Drawing.Printing.PrintPageEventArgs(oGraficos, New Drawing.Rectangle(100, 100, 650, 900), New Drawing.Rectangle(0, 0, 850, 1100), Nothing)
                    iPaginas += 1
                    OnPrintPage(e)
                Loop While e.HasMorePages AndAlso iPaginas < 1000
                OnEndPrint(New Drawing.Printing.PrintEventArgs())
            End Using
            Return iPaginas
        End Function
    End Class

    ''' <summary>A rich text document gives all its pages again on a second job (a preview, then the print).</summary>
    <Test>
    Public Sub RtfDocumentPrintsAllPagesAgain()
        Using oCaja As New Gui.Forms.WinRichTextBox
            oCaja.Text = String.Join(vbLf, Enumerable.Repeat("Linea del informe que se imprime en varias paginas.", 300))
            Using oDocumento As New DocumentoEnMemoria(oCaja)
                Dim iPaginas As Integer = oDocumento.Imprimir()
                Check.IsTrue(iPaginas > 1, "several pages")
                Check.AreEqual(iPaginas, oDocumento.Imprimir(), "pages of the second job")
            End Using
        End Using
    End Sub

    ''' <summary>ShowInfo shows the title it is given, not the constructor's.</summary>
    <Test>
    Public Sub InformacionShowInfoShowsTheTitleGiven()
        Using frm As New FormInformacion("Titulo inicial", "Texto inicial")
            Dim sTitulo As String = Nothing
            Using oCierre As New Timer With {.Interval = 200}
                AddHandler oCierre.Tick, Sub()
                                             If frm.Visible Then sTitulo = frm.Controls.Find("LabelTitulo", True)(0).Text : frm.Close()
                                         End Sub
                oCierre.Start()
                frm.ShowInfo("Titulo nuevo", "Texto nuevo")
            End Using
            Check.AreEqual("Titulo nuevo", sTitulo)
        End Using
    End Sub

    ''' <summary>OK hands back through GridInfo the rows ticked: a row ticked at load for its Valor_Firmar 1 and then unticked comes back 0.</summary>
    <Test>
    Public Sub InformacionSelectionReturnsTheRowsTicked()
        Dim dTable As New DataTable
        dTable.Columns.Add("Id_Archivo", GetType(Integer))
        dTable.Columns.Add("Archivo")
        dTable.Columns.Add("Valor_Firmar")
        dTable.Rows.Add(1, "memoria.pdf", "1")
        dTable.Rows.Add(2, "planos.pdf", "1")
        dTable.Rows.Add(3, "anexo.pdf", "0")
        Using frm As New FormInformacion("Firmar", "")
            frm.ShowGrid = True
            frm.GridInfo = dTable
            frm.ShowCheckGridSeleccion = True
            frm.GridNombreColumnaSeleccion = "Firmar"
            frm.GridColumnasNoVisibles = New ArrayList(New String() {"Id_Archivo", "Valor_Firmar"})
            Using oAceptar As New Timer With {.Interval = 200}
                AddHandler oAceptar.Tick, Sub()
                                              If Not frm.Visible Then Return
                                              oAceptar.Stop()
                                              DirectCast(frm.Controls.Find("GridInformacion", True)(0), DataGridView).Rows(1).Cells("Firmar").Value = False
                                              Pulsar(frm, "btnAceptar")
                                          End Sub
                oAceptar.Start()
                Check.AreEqual(DialogResult.OK, frm.ShowDialog())
            End Using
            Check.AreEqual("1 0 0", String.Join(" ", frm.GridInfo.Rows.Cast(Of DataRow)().Select(Function(oFila) CStr(oFila("Valor_Firmar")))))
        End Using
    End Sub

End Class
