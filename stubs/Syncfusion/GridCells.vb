' Stand-in for Syncfusion's controls (Syncfusion.Windows.Forms.Grid): cell models and renderers. A cell type
' name (style CellType) picks a cell model from Model.CellModels; the model makes one renderer per grid, which
' draws the cell (with its buttons) and serves the current cell's editing control and drop-down list.
Imports System.Runtime.Serialization

Namespace Syncfusion.Windows.Forms.Grid

    Public MustInherit Class GridCellModelBase

        Private m_oModel As GridModel
        Private m_oButtonBarSize As Size = Size.Empty
        Private m_oRenderers As New Dictionary(Of GridControlBase, GridCellRendererBase)

        Protected Sub New(ByVal grid As GridModel)
            m_oModel = grid
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        End Sub

        Public ReadOnly Property Grid() As GridModel
            Get
                Return m_oModel
            End Get
        End Property

        Public Property ButtonBarSize() As Size
            Get
                Return m_oButtonBarSize
            End Get
            Set(ByVal value As Size)
                m_oButtonBarSize = value
            End Set
        End Property

        Public MustOverride Function CreateRenderer(ByVal control As GridControlBase) As GridCellRendererBase

        ''' <summary>The renderer of this model for a grid, made once.</summary>
        Public Function GetRenderer(ByVal control As GridControlBase) As GridCellRendererBase
            Dim oRenderer As GridCellRendererBase = Nothing
            If Not m_oRenderers.TryGetValue(control, oRenderer) Then
                oRenderer = CreateRenderer(control)
                m_oRenderers(control) = oRenderer
            End If
            Return oRenderer
        End Function
    End Class

    Public Class GridStaticCellModel
        Inherits GridCellModelBase

        Public Sub New(ByVal grid As GridModel)
            MyBase.New(grid)
        End Sub

        Public Overrides Function CreateRenderer(ByVal control As GridControlBase) As GridCellRendererBase
            Return New GridStaticCellRenderer(control, Me)
        End Function
    End Class

    Public Class GridTextBoxCellModel
        Inherits GridCellModelBase

        Public Sub New(ByVal grid As GridModel)
            MyBase.New(grid)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function CreateRenderer(ByVal control As GridControlBase) As GridCellRendererBase
            Return New GridTextBoxCellRenderer(control, Me)
        End Function
    End Class

    Public Class GridComboBoxCellModel
        Inherits GridTextBoxCellModel

        Public Sub New(ByVal grid As GridModel)
            MyBase.New(grid)
            ButtonBarSize = New Size(16, 16)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Function CreateRenderer(ByVal control As GridControlBase) As GridCellRendererBase
            Return New GridComboBoxCellRenderer(control, Me)
        End Function
    End Class

    Public Class GridCheckBoxCellModel
        Inherits GridCellModelBase

        Public Sub New(ByVal grid As GridModel)
            MyBase.New(grid)
        End Sub

        Public Overrides Function CreateRenderer(ByVal control As GridControlBase) As GridCellRendererBase
            ' Here a check box cell gets the plain static renderer. It has no buttons, so clicks
            ' go nowhere and drawing is only what PaintCellContent does. Syncfusion gives check
            ' box cells a GridCheckBoxCellRenderer of their own.
            Return New GridStaticCellRenderer(control, Me)
        End Function
    End Class

    Public Class GridPushButtonCellModel
        Inherits GridCellModelBase

        Public Sub New(ByVal grid As GridModel)
            MyBase.New(grid)
        End Sub

        Public Overrides Function CreateRenderer(ByVal control As GridControlBase) As GridCellRendererBase
            Return New GridPushButtonCellRenderer(control, Me)
        End Function
    End Class

    ''' <summary>A button drawn at the right of a cell; clicking it raises Clicked.</summary>
    Public Class GridCellButton

        Private m_oRenderer As GridCellRendererBase
        Private m_sText As String = ""

        Public Event Clicked As GridCellEventHandler

        Public Sub New(ByVal control As GridCellRendererBase)
            m_oRenderer = control
        End Sub

        Public Property Text() As String
            Get
                Return m_sText
            End Get
            Set(ByVal value As String)
                m_sText = value
            End Set
        End Property

        Public ReadOnly Property Renderer() As GridCellRendererBase
            Get
                Return m_oRenderer
            End Get
        End Property

        Friend Sub PerformClick(ByVal iRow As Integer, ByVal iCol As Integer)
            RaiseEvent Clicked(Me, New GridCellEventArgs(iRow, iCol))
        End Sub

        Public Overridable Sub Draw(ByVal g As Graphics, ByVal rect As Rectangle, ByVal font As Font)
            ControlPaint.DrawButton(g, rect, ButtonState.Normal)
            TextRenderer.DrawText(g, m_sText, font, rect, SystemColors.ControlText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub
    End Class

    ''' <summary>The popup a cell renderer drops down below its cell.</summary>
    Public Class GridDropDownContainer
        Inherits Syncfusion.Windows.Forms.PopupControlContainer
    End Class

    ''' <summary>
    ''' Draws cells of one cell model and serves the current cell's editing. Row/ColIndex are the cell
    ''' last initialized (the current cell).
    ''' </summary>
    Public MustInherit Class GridCellRendererBase

        Private m_oGrid As GridControlBase
        Private m_oModel As GridCellModelBase
        Private m_iRow As Integer = -1
        Private m_iCol As Integer = -1
        Private m_oButtons As New List(Of GridCellButton)

        Protected Sub New(ByVal control As GridControlBase, ByVal cellModel As GridCellModelBase)
            m_oGrid = control
            m_oModel = cellModel
        End Sub

        Public ReadOnly Property Grid() As GridControlBase
            Get
                Return m_oGrid
            End Get
        End Property

        Public ReadOnly Property Model() As GridCellModelBase
            Get
                Return m_oModel
            End Get
        End Property

        Public ReadOnly Property CurrentCell() As GridCurrentCell
            Get
                Return m_oGrid.CurrentCell
            End Get
        End Property

        Public ReadOnly Property RowIndex() As Integer
            Get
                Return m_iRow
            End Get
        End Property

        Public ReadOnly Property ColIndex() As Integer
            Get
                Return m_iCol
            End Get
        End Property

        ''' <summary>The editing control while the cell is edited, else Nothing.</summary>
        Public Overridable ReadOnly Property Control() As Control
            Get
                Return m_oGrid.EditingControl
            End Get
        End Property

        Public ReadOnly Property IsEditing() As Boolean
            Get
                Return m_oGrid.IsEditingCell(m_iRow, m_iCol)
            End Get
        End Property

        ''' <summary>The text being edited, or the cell's text when the cell is not being edited.</summary>
        Public Property ControlText() As String
            Get
                If IsEditing AndAlso Control IsNot Nothing Then Return Control.Text
                If m_iRow < 0 Then Return ""
                Return m_oGrid.Model.Item(m_iRow, m_iCol).Text
            End Get
            Set(ByVal value As String)
                If IsEditing AndAlso Control IsNot Nothing Then
                    Control.Text = value
                ElseIf m_iRow >= 0 Then
                    m_oGrid.Model.Item(m_iRow, m_iCol).Text = value
                End If
            End Set
        End Property

        Public Property ControlValue() As Object
            Get
                If IsEditing AndAlso Control IsNot Nothing Then Return Control.Text
                If m_iRow < 0 Then Return Nothing
                Return m_oGrid.Model.Item(m_iRow, m_iCol).CellValue
            End Get
            Set(ByVal value As Object)
                If IsEditing AndAlso Control IsNot Nothing Then
                    Control.Text = Convert.ToString(value)
                ElseIf m_iRow >= 0 Then
                    m_oGrid.Model.Item(m_iRow, m_iCol).CellValue = value
                End If
            End Set
        End Property

        Public ReadOnly Property Buttons() As IList(Of GridCellButton)
            Get
                Return m_oButtons
            End Get
        End Property

        Protected Sub AddButton(ByVal button As GridCellButton)
            m_oButtons.Add(button)
        End Sub

        Public Function IsReadOnly() As Boolean
            If m_iRow < 0 Then Return True
            Return m_oGrid.IsCellReadOnly(m_iRow, m_iCol)
        End Function

        Protected Function GetCellBoundsCore(ByVal rowIndex As Integer, ByVal colIndex As Integer) As Rectangle
            Return m_oGrid.ViewLayout.RangeInfoToRectangle(GridRangeInfo.Cell(rowIndex, colIndex), True)
        End Function

        ''' <summary>Width the cell's buttons take at its right edge.</summary>
        Friend Function ButtonsWidth() As Integer
            If m_oButtons.Count = 0 Then Return 0
            Dim iWidth As Integer = m_oModel.ButtonBarSize.Width
            If iWidth <= 0 Then iWidth = 18
            Return iWidth * m_oButtons.Count
        End Function

        Friend Function ButtonBounds(ByVal oCell As Rectangle, ByVal iButton As Integer) As Rectangle
            Dim iWidth As Integer = ButtonsWidth() \ Math.Max(1, m_oButtons.Count)
            Dim iX As Integer = oCell.Right - ButtonsWidth() + iButton * iWidth
            Return New Rectangle(iX, oCell.Top + 1, iWidth - 1, oCell.Height - 3)
        End Function

        Friend Sub SetPosition(ByVal iRow As Integer, ByVal iCol As Integer)
            m_iRow = iRow
            m_iCol = iCol
        End Sub

        Friend Sub PerformInitialize(ByVal iRow As Integer, ByVal iCol As Integer)
            m_iRow = iRow
            m_iCol = iCol
            OnInitialize(iRow, iCol)
        End Sub

        Friend Sub PerformDeactivate()
            If m_iRow >= 0 Then OnDeactived(m_iRow, m_iCol)
        End Sub

        Friend Sub PerformDraw(ByVal g As Graphics, ByVal rect As Rectangle, ByVal iRow As Integer, ByVal iCol As Integer, ByVal style As GridStyleInfo)
            OnDraw(g, rect, iRow, iCol, style)
        End Sub

        ''' <summary>A click in a cell of this renderer: a click on one of its buttons raises that button's Clicked.</summary>
        Friend Overridable Function PerformClick(ByVal oCell As Rectangle, ByVal oPoint As Point, ByVal iRow As Integer, ByVal iCol As Integer, ByVal style As GridStyleInfo) As Boolean
            If Not ShowsButtons(iRow, iCol, style) Then Return False
            For i As Integer = 0 To m_oButtons.Count - 1
                If ButtonBounds(oCell, i).Contains(oPoint) Then
                    m_oButtons(i).PerformClick(iRow, iCol)
                    Return True
                End If
            Next
            Return False
        End Function

        Friend Function ShowsButtons(ByVal iRow As Integer, ByVal iCol As Integer, ByVal style As GridStyleInfo) As Boolean
            Select Case style.ShowButtons
                Case GridShowButtons.Hide
                    Return False
                Case GridShowButtons.ShowCurrentCell
                    Return m_oGrid.CurrentCell.RowIndex = iRow AndAlso m_oGrid.CurrentCell.ColIndex = iCol
                Case GridShowButtons.ShowCurrentRow
                    Return m_oGrid.CurrentCell.RowIndex = iRow
            End Select
            Return True
        End Function

        Protected Overridable Sub OnInitialize(ByVal rowIndex As Integer, ByVal colIndex As Integer)
        End Sub

        Protected Overridable Sub OnDeactived(ByVal rowIndex As Integer, ByVal colIndex As Integer)
        End Sub

        ''' <summary>Paints the cell as the grid prepared it, then the buttons the style shows.</summary>
        Protected Overridable Sub OnDraw(ByVal g As Graphics, ByVal clientRectangle As Rectangle, ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal style As GridStyleInfo)
            m_oGrid.PaintCellContent(g, clientRectangle, rowIndex, colIndex, style)
            If m_oButtons.Count > 0 AndAlso ShowsButtons(rowIndex, colIndex, style) Then
                For i As Integer = 0 To m_oButtons.Count - 1
                    m_oButtons(i).Draw(g, ButtonBounds(clientRectangle, i), m_oGrid.Font)
                Next
            End If
        End Sub
    End Class

    Public Class GridStaticCellRenderer
        Inherits GridCellRendererBase

        Public Sub New(ByVal grid As GridControlBase, ByVal cellModel As GridCellModelBase)
            MyBase.New(grid, cellModel)
        End Sub
    End Class

    Public Class GridPushButtonCellRenderer
        Inherits GridCellRendererBase

        Public Sub New(ByVal grid As GridControlBase, ByVal cellModel As GridCellModelBase)
            MyBase.New(grid, cellModel)
        End Sub

        Protected Overrides Sub OnDraw(ByVal g As Graphics, ByVal clientRectangle As Rectangle, ByVal rowIndex As Integer, ByVal colIndex As Integer, ByVal style As GridStyleInfo)
            Dim oRect As Rectangle = clientRectangle
            oRect.Inflate(-1, -1)
            ControlPaint.DrawButton(g, oRect, ButtonState.Normal)
            TextRenderer.DrawText(g, style.Description & style.FormattedText, Grid.Model.ResolveFont(style), oRect, SystemColors.ControlText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End Sub

        Friend Overrides Function PerformClick(ByVal oCell As Rectangle, ByVal oPoint As Point, ByVal iRow As Integer, ByVal iCol As Integer, ByVal style As GridStyleInfo) As Boolean
            Grid.RaisePushButtonClick(iRow, iCol)
            Return True
        End Function
    End Class

    Public Class GridTextBoxCellRenderer
        Inherits GridCellRendererBase

        Private m_oDetachedTextBox As TextBox

        Public Sub New(ByVal grid As GridControlBase, ByVal cellModel As GridCellModelBase)
            MyBase.New(grid, cellModel)
        End Sub

        ''' <summary>
        ''' The text box editing the current cell. Asking for it starts editing when the cell can be
        ''' edited; otherwise a text box holding the cell's text is given.
        ''' </summary>
        Public ReadOnly Property TextBox() As TextBox
            Get
                If Not IsEditing AndAlso RowIndex >= 0 AndAlso Not IsReadOnly() Then Grid.BeginEditCell(RowIndex, ColIndex)
                Return CurrentTextBox()
            End Get
        End Property

        ''' <summary>The editing text box, or (not editing) a text box holding the cell's text.</summary>
        Public Overrides ReadOnly Property Control() As Control
            Get
                Return CurrentTextBox()
            End Get
        End Property

        Private Function CurrentTextBox() As TextBox
            Dim oTextBox As TextBox = TryCast(Grid.EditingControl, TextBox)
            If oTextBox IsNot Nothing AndAlso IsEditing Then Return oTextBox
            If m_oDetachedTextBox Is Nothing Then m_oDetachedTextBox = New TextBox()
            If RowIndex >= 0 Then m_oDetachedTextBox.Text = Grid.Model.Item(RowIndex, ColIndex).Text
            Return m_oDetachedTextBox
        End Function
    End Class

    ''' <summary>
    ''' Combo box cells: a drop-down button at the right; the list (ListBoxPart) is filled from the style's
    ''' DataSource/DisplayMember/ValueMember or ChoiceList when the cell is initialized, and the chosen item's
    ''' value is stored in the cell.
    ''' </summary>
    Public Class GridComboBoxCellRenderer
        Inherits GridTextBoxCellRenderer

        Private WithEvents m_oListBox As ListBox
        Private WithEvents m_oPopup As GridDropDownContainer
        Private WithEvents m_oDropDownButton As GridCellButton
        Private m_iDropDownRow As Integer
        Private m_iDropDownCol As Integer
        Private m_bChosen As Boolean

        Public Sub New(ByVal grid As GridControlBase, ByVal cellModel As GridCellModelBase)
            MyBase.New(grid, cellModel)
            m_oListBox = New ListBox()
            m_oListBox.BorderStyle = BorderStyle.None
            m_oListBox.IntegralHeight = False
            m_oListBox.Dock = DockStyle.Fill
            m_oDropDownButton = New GridComboDropDownButton(Me)
            AddButton(m_oDropDownButton)
        End Sub

        Public ReadOnly Property ListBoxPart() As ListBox
            Get
                Return m_oListBox
            End Get
        End Property

        Public ReadOnly Property DropDownContainer() As GridDropDownContainer
            Get
                Return m_oPopup
            End Get
        End Property

        Protected Overrides Sub OnInitialize(ByVal rowIndex As Integer, ByVal colIndex As Integer)
            MyBase.OnInitialize(rowIndex, colIndex)
            Dim oStyle As GridStyleInfo = Grid.Model.Item(rowIndex, colIndex)
            m_oListBox.DataSource = Nothing
            m_oListBox.Items.Clear()
            If oStyle.DataSource IsNot Nothing Then
                If oStyle.DisplayMember <> "" Then m_oListBox.DisplayMember = oStyle.DisplayMember
                If oStyle.ValueMember <> "" Then m_oListBox.ValueMember = oStyle.ValueMember
                m_oListBox.DataSource = GridStyleInfo.GetList(oStyle.DataSource)
            Else
                For Each sChoice As String In oStyle.ChoiceList
                    m_oListBox.Items.Add(sChoice)
                Next
            End If
        End Sub

        Protected Overrides Sub OnDeactived(ByVal rowIndex As Integer, ByVal colIndex As Integer)
            If m_oPopup IsNot Nothing AndAlso m_oPopup.IsShowing Then m_oPopup.HidePopup(Syncfusion.Windows.Forms.PopupCloseType.Canceled)
            MyBase.OnDeactived(rowIndex, colIndex)
        End Sub

        ''' <summary>Drops the list down below the current cell.</summary>
        Public Sub ShowDropDown()
            If RowIndex < 0 OrElse IsReadOnly() Then Return
            m_iDropDownRow = RowIndex
            m_iDropDownCol = ColIndex
            OnShowDropDown()
        End Sub

        Public Sub CloseDropDown(ByVal reason As Syncfusion.Windows.Forms.PopupCloseType)
            If m_oPopup IsNot Nothing AndAlso m_oPopup.IsShowing Then m_oPopup.HidePopup(reason)
        End Sub

        Protected Overridable Sub OnShowDropDown()
            If m_oPopup Is Nothing Then
                m_oPopup = New GridDropDownContainer()
                m_oPopup.Controls.Add(m_oListBox)
            End If
            ' Bound to the grid first: the list takes its data source's items before it is measured (the first drop-down showed one line).
            m_oPopup.ParentControl = Grid
            Dim oCell As Rectangle = GetCellBoundsCore(m_iDropDownRow, m_iDropDownCol)
            m_oPopup.Size = New Size(Math.Max(oCell.Width, 60), Math.Min(Math.Max(m_oListBox.Items.Count, 1), 8) * m_oListBox.ItemHeight + 4)
            m_oListBox.Font = Grid.Font
            SelectCurrentValue()
            m_bChosen = False
            m_oPopup.ShowPopup(Grid.PointToScreen(New Point(oCell.Left, oCell.Bottom)))
            m_oListBox.Focus()
        End Sub

        Protected Overridable Sub OnCloseDropDown(ByVal reason As Syncfusion.Windows.Forms.PopupCloseType)
            If reason = Syncfusion.Windows.Forms.PopupCloseType.Done AndAlso m_oListBox.SelectedIndex >= 0 Then
                Dim oStyle As GridStyleInfo = Grid.Model.Item(m_iDropDownRow, m_iDropDownCol)
                Dim oValue As Object
                If m_oListBox.DataSource IsNot Nothing AndAlso oStyle.ValueMember <> "" Then
                    oValue = m_oListBox.SelectedValue
                Else
                    oValue = m_oListBox.GetItemText(m_oListBox.SelectedItem)
                End If
                Grid.StoreEditedValue(m_iDropDownRow, m_iDropDownCol, oValue)
            End If
            Grid.RaiseCurrentCellCloseDropDown(New Syncfusion.Windows.Forms.PopupClosedEventArgs(reason))
        End Sub

        Private Sub SelectCurrentValue()
            Dim oValue As Object = Grid.Model.Item(m_iDropDownRow, m_iDropDownCol).CellValue
            If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then
                m_oListBox.SelectedIndex = -1
                Return
            End If
            Try
                If m_oListBox.DataSource IsNot Nothing AndAlso m_oListBox.ValueMember <> "" Then
                    m_oListBox.SelectedValue = oValue
                Else
                    m_oListBox.SelectedIndex = m_oListBox.FindStringExact(Convert.ToString(oValue))
                End If
            Catch ex As Exception
                m_oListBox.SelectedIndex = -1
            End Try
        End Sub

        Private Sub m_oDropDownButton_Clicked(ByVal sender As Object, ByVal e As GridCellEventArgs) Handles m_oDropDownButton.Clicked
            Grid.CurrentCell.MoveTo(e.RowIndex, e.ColIndex)
            ShowDropDown()
        End Sub

        Private Sub m_oListBox_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles m_oListBox.MouseClick
            If m_oListBox.IndexFromPoint(e.Location) >= 0 Then
                m_bChosen = True
                m_oPopup.HidePopup(Syncfusion.Windows.Forms.PopupCloseType.Done)
            End If
        End Sub

        Private Sub m_oListBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_oListBox.KeyDown
            If e.KeyCode = Keys.Enter Then
                m_bChosen = True
                m_oPopup.HidePopup(Syncfusion.Windows.Forms.PopupCloseType.Done)
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                m_oPopup.HidePopup(Syncfusion.Windows.Forms.PopupCloseType.Canceled)
                e.Handled = True
            End If
        End Sub

        Private Sub m_oPopup_CloseUp(ByVal sender As Object, ByVal args As Syncfusion.Windows.Forms.PopupClosedEventArgs) Handles m_oPopup.CloseUp
            Dim iReason As Syncfusion.Windows.Forms.PopupCloseType = args.PopupCloseType
            If iReason = Syncfusion.Windows.Forms.PopupCloseType.Done AndAlso Not m_bChosen Then iReason = Syncfusion.Windows.Forms.PopupCloseType.Canceled
            OnCloseDropDown(iReason)
        End Sub

        ''' <summary>The combo's drop-down arrow button.</summary>
        Private Class GridComboDropDownButton
            Inherits GridCellButton

            Public Sub New(ByVal oRenderer As GridCellRendererBase)
                MyBase.New(oRenderer)
            End Sub

            Public Overrides Sub Draw(ByVal g As Graphics, ByVal rect As Rectangle, ByVal font As Font)
                ControlPaint.DrawComboButton(g, rect, ButtonState.Normal)
            End Sub
        End Class
    End Class

End Namespace
