' Stand-in for Syncfusion's controls (Syncfusion.Windows.Forms): scroll control base, popup container,
' record navigation bar and the small enums and event types the callers use.
Namespace Syncfusion.Windows.Forms

    Public Enum BeginUpdateOptions
        None = 0
        Invalidate = 1
        InvalidateAndScroll = 2
        Scroll = 3
        SynchronizeScrollbars = 4
        ScrollAndInvalidate = 5
    End Enum

    Public Enum DynamicSplitBars
        None = 0
        SplitBars = 1
    End Enum

    Public Enum PopupCloseType
        Done = 0
        Canceled = 1
        Deactivated = 2
    End Enum

    Public Class PopupClosedEventArgs
        Inherits EventArgs

        Private m_iCloseType As PopupCloseType

        Public Sub New(ByVal closeType As PopupCloseType)
            m_iCloseType = closeType
        End Sub

        Public ReadOnly Property PopupCloseType() As PopupCloseType
            Get
                Return m_iCloseType
            End Get
        End Property
    End Class

    Public Delegate Sub PopupClosedEventHandler(ByVal sender As Object, ByVal args As PopupClosedEventArgs)

    ''' <summary>
    ''' Base of the scrolling controls. The grid builds on it; callers set BorderStyle through it.
    ''' </summary>
    Public Class ScrollControl
        Inherits System.Windows.Forms.Control

        Private m_iBorderStyle As BorderStyle = BorderStyle.FixedSingle
        Private m_iBeginUpdate As Integer
        Private m_bThemesEnabled As Boolean

        Private Const WM_SETCURSOR As Integer = &H20

        Public Overridable Property BorderStyle() As BorderStyle
            Get
                Return m_iBorderStyle
            End Get
            Set(ByVal value As BorderStyle)
                m_iBorderStyle = value
                OnBorderStyleChanged()
            End Set
        End Property

        Protected Overridable Sub OnBorderStyleChanged()
            Invalidate()
        End Sub

        Public Property ThemesEnabled() As Boolean
            Get
                Return m_bThemesEnabled
            End Get
            Set(ByVal value As Boolean)
                ' This stub only stores the flag, and painting never reads it. In Syncfusion,
                ' enabling themes makes the control draw with the system's visual styles.
                m_bThemesEnabled = value
            End Set
        End Property

        Public Overridable Sub BeginUpdate()
            BeginUpdate(BeginUpdateOptions.Invalidate)
        End Sub

        Public Overridable Sub BeginUpdate(ByVal options As BeginUpdateOptions)
            ' The options argument is ignored in this stub, and only the lock count changes. In
            ' Syncfusion, the options select how changes made while updating is locked are
            ' handled: invalidating, scrolling or synchronizing the scrollbars.
            m_iBeginUpdate += 1
        End Sub

        Public Overridable Sub EndUpdate()
            EndUpdate(True)
        End Sub

        Public Overridable Sub EndUpdate(ByVal update As Boolean)
            If m_iBeginUpdate > 0 Then m_iBeginUpdate -= 1
            If m_iBeginUpdate = 0 Then OnEndUpdate(update)
        End Sub

        Protected Overridable Sub OnEndUpdate(ByVal update As Boolean)
            If update Then Invalidate(True)
        End Sub

        Public ReadOnly Property IsUpdateLocked() As Boolean
            Get
                Return m_iBeginUpdate > 0
            End Get
        End Property

        ''' <summary>Raised for WM_SETCURSOR over the control or its view.</summary>
        Protected Overridable Sub OnSetCursor(ByRef m As Message)
            DefWndProc(m)
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = WM_SETCURSOR Then
                OnSetCursor(m)
            Else
                MyBase.WndProc(m)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' A container whose child controls drop down below a parent control, as a combo box list does.
    ''' </summary>
    Public Class PopupControlContainer
        Inherits System.Windows.Forms.UserControl

        Private m_oParentControl As Control
        Private m_bFakeFocus As Boolean
        Private m_oDropDown As ToolStripDropDown
        Private m_oHost As ToolStripControlHost
        Private m_iCloseType As PopupCloseType = PopupCloseType.Deactivated

        Public Event CloseUp As PopupClosedEventHandler
        Public Event BeforePopup As System.ComponentModel.CancelEventHandler
        Public Event Popup As EventHandler

        Public Sub New()
            MyBase.New()
            Me.Size = New Size(150, 150)
            Me.BorderStyle = BorderStyle.FixedSingle
        End Sub

        Public Property ParentControl() As Control
            Get
                Return m_oParentControl
            End Get
            Set(ByVal value As Control)
                m_oParentControl = value
                ' Bound to its control, the popup's controls are live before it first shows: a node selected in code is selected (AfterSelect).
                If value IsNot Nothing Then Me.CreateControl()
            End Set
        End Property

        Public Property FakeFocus() As Boolean
            Get
                Return m_bFakeFocus
            End Get
            Set(ByVal value As Boolean)
                m_bFakeFocus = value
            End Set
        End Property

        Public ReadOnly Property IsShowing() As Boolean
            Get
                Return m_oDropDown IsNot Nothing AndAlso m_oDropDown.Visible
            End Get
        End Property

        ''' <summary>Shows the popup at a screen point; Point.Empty puts it below ParentControl.</summary>
        Public Sub ShowPopup(ByVal location As Point)
            Dim oArgs As New System.ComponentModel.CancelEventArgs()
            RaiseEvent BeforePopup(Me, oArgs)
            If oArgs.Cancel Then Return

            If m_oDropDown Is Nothing Then
                m_oDropDown = New ToolStripDropDown()
                m_oDropDown.AutoSize = False
                m_oDropDown.Padding = Padding.Empty
                m_oDropDown.Margin = Padding.Empty
                AddHandler m_oDropDown.Closed, AddressOf DropDown_Closed
            End If
            If m_oHost Is Nothing Then
                If Me.Parent IsNot Nothing Then Me.Parent.Controls.Remove(Me)
                m_oHost = New ToolStripControlHost(Me)
                m_oHost.AutoSize = False
                m_oHost.Margin = Padding.Empty
                m_oHost.Padding = Padding.Empty
                m_oDropDown.Items.Add(m_oHost)
            End If
            Me.Visible = True
            m_oHost.Size = Me.Size
            m_oDropDown.Size = Me.Size

            m_iCloseType = PopupCloseType.Deactivated
            If location.IsEmpty AndAlso m_oParentControl IsNot Nothing Then
                location = m_oParentControl.PointToScreen(New Point(0, m_oParentControl.Height))
            End If
            m_oDropDown.Show(location)
            RaiseEvent Popup(Me, EventArgs.Empty)
        End Sub

        Public Sub HidePopup()
            HidePopup(PopupCloseType.Done)
        End Sub

        Public Sub HidePopup(ByVal closeType As PopupCloseType)
            If IsShowing Then
                m_iCloseType = closeType
                m_oDropDown.Close()
            End If
        End Sub

        Private Sub DropDown_Closed(ByVal sender As Object, ByVal e As ToolStripDropDownClosedEventArgs)
            Dim iType As PopupCloseType = m_iCloseType
            If iType = PopupCloseType.Deactivated AndAlso e.CloseReason = ToolStripDropDownCloseReason.Keyboard Then
                iType = PopupCloseType.Canceled
            End If
            OnCloseUp(New PopupClosedEventArgs(iType))
        End Sub

        Protected Overridable Sub OnCloseUp(ByVal args As PopupClosedEventArgs)
            RaiseEvent CloseUp(Me, args)
        End Sub

        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            If keyData = Keys.Escape Then
                HidePopup(PopupCloseType.Canceled)
                Return True
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function

    End Class

    Public Class CurrentRecordEventArgs
        Inherits EventArgs

        Private m_iRecord As Integer

        Public Sub New(ByVal record As Integer)
            m_iRecord = record
        End Sub

        Public ReadOnly Property Record() As Integer
            Get
                Return m_iRecord
            End Get
        End Property
    End Class

    Public Delegate Sub CurrentRecordEventHandler(ByVal sender As Object, ByVal e As CurrentRecordEventArgs)

    ''' <summary>
    ''' Navigation bar with first / previous / record box / next / last (and new) buttons moving
    ''' CurrentRecord between MinRecord and MaxRecord.
    ''' </summary>
    Public Class RecordNavigationControl
        Inherits System.Windows.Forms.Control

        Private m_iMinRecord As Integer = 1
        Private m_iMaxRecord As Integer = 1
        Private m_iCurrentRecord As Integer = 1
        Private m_bAllowAddNew As Boolean
        Private m_bShowToolTips As Boolean
        Private m_bThemesEnabled As Boolean
        Private m_iSplitBars As DynamicSplitBars
        Private m_iBorderStyle As BorderStyle = BorderStyle.None
        Private m_oNavigationBarBackColor As Color = SystemColors.Control

        Private WithEvents m_oButtonFirst As Button
        Private WithEvents m_oButtonPrevious As Button
        Private WithEvents m_oTextRecord As TextBox
        Private WithEvents m_oButtonNext As Button
        Private WithEvents m_oButtonLast As Button
        Private WithEvents m_oButtonNew As Button
        Private m_oLabelOf As Label

        Public Event CurrentRecordChanged As CurrentRecordEventHandler

        Public Sub New()
            MyBase.New()
            m_oButtonFirst = NewButton("|<")
            m_oButtonPrevious = NewButton("<")
            m_oTextRecord = New TextBox()
            m_oTextRecord.TextAlign = HorizontalAlignment.Right
            m_oTextRecord.BorderStyle = BorderStyle.FixedSingle
            m_oLabelOf = New Label()
            m_oLabelOf.AutoSize = False
            m_oLabelOf.TextAlign = ContentAlignment.MiddleLeft
            m_oButtonNext = NewButton(">")
            m_oButtonLast = NewButton(">|")
            m_oButtonNew = NewButton(">*")
            Me.Controls.AddRange(New Control() {m_oButtonFirst, m_oButtonPrevious, m_oTextRecord, m_oLabelOf, m_oButtonNext, m_oButtonLast, m_oButtonNew})
            Me.Size = New Size(230, 17)
            UpdateBar()
        End Sub

        Private Function NewButton(ByVal sText As String) As Button
            Dim oButton As New Button()
            oButton.Text = sText
            oButton.FlatStyle = FlatStyle.Flat
            oButton.FlatAppearance.BorderSize = 0
            oButton.TabStop = False
            oButton.Margin = Padding.Empty
            Return oButton
        End Function

        Public Property MinRecord() As Integer
            Get
                Return m_iMinRecord
            End Get
            Set(ByVal value As Integer)
                m_iMinRecord = value
                UpdateBar()
            End Set
        End Property

        Public Property MaxRecord() As Integer
            Get
                Return m_iMaxRecord
            End Get
            Set(ByVal value As Integer)
                m_iMaxRecord = value
                UpdateBar()
            End Set
        End Property

        ''' <summary>Setting it raises CurrentRecordChanged when the record changes.</summary>
        Public Property CurrentRecord() As Integer
            Get
                Return m_iCurrentRecord
            End Get
            Set(ByVal value As Integer)
                If value <> m_iCurrentRecord Then
                    m_iCurrentRecord = value
                    UpdateBar()
                    OnCurrentRecordChanged(New CurrentRecordEventArgs(value))
                Else
                    UpdateBar()
                End If
            End Set
        End Property

        Public Property AllowAddNew() As Boolean
            Get
                Return m_bAllowAddNew
            End Get
            Set(ByVal value As Boolean)
                m_bAllowAddNew = value
                UpdateBar()
            End Set
        End Property

        Public Property ShowToolTips() As Boolean
            Get
                Return m_bShowToolTips
            End Get
            Set(ByVal value As Boolean)
                ' This stub only stores the flag, and no tooltip is ever attached to the buttons.
                ' In Syncfusion, this setting shows tooltips over the navigation buttons.
                m_bShowToolTips = value
            End Set
        End Property

        Public Property ThemesEnabled() As Boolean
            Get
                Return m_bThemesEnabled
            End Get
            Set(ByVal value As Boolean)
                ' This stub only stores the flag, and the buttons keep their flat look. In
                ' Syncfusion, enabling themes draws the navigation bar with visual styles.
                m_bThemesEnabled = value
            End Set
        End Property

        Public Property SplitBars() As DynamicSplitBars
            Get
                Return m_iSplitBars
            End Get
            Set(ByVal value As DynamicSplitBars)
                ' This stub only stores the value, and no split bar is ever created or laid out.
                ' In Syncfusion, setting SplitBars lets the user split the control's view.
                m_iSplitBars = value
            End Set
        End Property

        Public Property BorderStyle() As BorderStyle
            Get
                Return m_iBorderStyle
            End Get
            Set(ByVal value As BorderStyle)
                m_iBorderStyle = value
                Invalidate()
            End Set
        End Property

        Public Property NavigationBarBackColor() As Color
            Get
                Return m_oNavigationBarBackColor
            End Get
            Set(ByVal value As Color)
                m_oNavigationBarBackColor = value
                For Each oControl As Control In Me.Controls
                    If Not TypeOf oControl Is TextBox Then oControl.BackColor = value
                Next
            End Set
        End Property

        Protected Overridable Sub OnCurrentRecordChanged(ByVal e As CurrentRecordEventArgs)
            RaiseEvent CurrentRecordChanged(Me, e)
        End Sub

        Private Sub MoveToRecord(ByVal iRecord As Integer)
            Dim iTop As Integer = m_iMaxRecord
            If m_bAllowAddNew Then iTop = m_iMaxRecord + 1
            If iRecord > iTop Then iRecord = iTop
            If iRecord < m_iMinRecord Then iRecord = m_iMinRecord
            Me.CurrentRecord = iRecord
        End Sub

        Private Sub UpdateBar()
            If m_oTextRecord Is Nothing Then Return
            m_oTextRecord.Text = m_iCurrentRecord.ToString()
            m_oLabelOf.Text = " / " & m_iMaxRecord.ToString()
            m_oButtonNew.Visible = m_bAllowAddNew
            m_oButtonFirst.Enabled = m_iCurrentRecord > m_iMinRecord
            m_oButtonPrevious.Enabled = m_iCurrentRecord > m_iMinRecord
            m_oButtonNext.Enabled = m_iCurrentRecord < m_iMaxRecord
            m_oButtonLast.Enabled = m_iCurrentRecord < m_iMaxRecord
            LayoutBar()
        End Sub

        Private Sub LayoutBar()
            Dim iHeight As Integer = Me.ClientSize.Height
            Dim iButton As Integer = Math.Max(iHeight + 4, 16)
            Dim iX As Integer = 0
            For Each oButton As Control In New Control() {m_oButtonFirst, m_oButtonPrevious}
                oButton.SetBounds(iX, 0, iButton, iHeight)
                iX += iButton
            Next
            m_oTextRecord.SetBounds(iX, 0, 40, iHeight)
            iX += 40
            m_oLabelOf.SetBounds(iX, 0, 50, iHeight)
            iX += 50
            For Each oButton As Control In New Control() {m_oButtonNext, m_oButtonLast, m_oButtonNew}
                oButton.SetBounds(iX, 0, iButton, iHeight)
                iX += iButton
            Next
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            If m_oTextRecord IsNot Nothing Then LayoutBar()
        End Sub

        Private Sub m_oButtonFirst_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_oButtonFirst.Click
            MoveToRecord(m_iMinRecord)
        End Sub

        Private Sub m_oButtonPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_oButtonPrevious.Click
            MoveToRecord(m_iCurrentRecord - 1)
        End Sub

        Private Sub m_oButtonNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_oButtonNext.Click
            MoveToRecord(m_iCurrentRecord + 1)
        End Sub

        Private Sub m_oButtonLast_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_oButtonLast.Click
            MoveToRecord(m_iMaxRecord)
        End Sub

        Private Sub m_oButtonNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_oButtonNew.Click
            MoveToRecord(m_iMaxRecord + 1)
        End Sub

        Private Sub m_oTextRecord_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_oTextRecord.KeyDown
            If e.KeyCode = Keys.Enter Then
                Dim iRecord As Integer
                If Integer.TryParse(m_oTextRecord.Text, iRecord) Then MoveToRecord(iRecord) Else UpdateBar()
                e.Handled = True
            End If
        End Sub

    End Class

    ''' <summary>Button with the Syncfusion look; a plain Windows Forms button here.</summary>
    Public Class ButtonAdv
        Inherits System.Windows.Forms.Button

        Private m_bUseVisualStyle As Boolean

        Public Property UseVisualStyle() As Boolean
            Get
                Return m_bUseVisualStyle
            End Get
            Set(ByVal value As Boolean)
                ' This stub only stores the flag, and the button paints as its base class does. In
                ' Syncfusion, the flag makes the button draw with the system visual style.
                m_bUseVisualStyle = value
            End Set
        End Property
    End Class

End Namespace
