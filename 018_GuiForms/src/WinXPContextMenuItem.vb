' A clickable context-menu entry, built as a panel that holds a link label for the caption and a
' small picture for a check mark. CommonInit lays out and styles both children. Checkable and
' Checked together decide whether the picture shows, and Enabled switches colors, cursor and link
' area between an active look and a gray one. A click on either child toggles the check when that
' is allowed, then goes through OnClick, which raises the item's Click only while enabled.
' ChangeColor reloads the user's menu colors and reapplies them through the Enabled setter.
Imports Generic.Log
Imports Generic.Log.Client.LogClient
Imports Generic.ServiceComponents.Utilities
''' <summary>
''' Derives from WinPanel, so callers see the item itself as the control whose Click, ForeColor and
''' Cursor matter; the label and picture are its children.
''' </summary>
Public Class WinXPContextMenuItem
    Inherits WinPanel

#Region "Private and public members"

    ''' <summary>
    ''' Raised by the Visible setter only when visibility really changes, and visible only to code
    ''' in the same assembly.
    ''' </summary>
    Friend Event NeedRelocation()
    ''' <summary>
    ''' Both children are declared WithEvents so that m_winLabel_Click can handle clicks from either
    ''' one.
    ''' </summary>
    Private WithEvents m_winLabel As WinLinkLabel
    Private WithEvents m_winPicture As WinPictureBox
    ''' <summary>
    ''' Current caption font, shared with the label; the Enabled setter may swap it for a bold
    ''' version and disposes the one it replaces.
    ''' </summary>
    Private m_Font As Font
    ''' <summary>
    ''' The check state is kept in these fields rather than read back from the picture, and the
    ''' picture is shown only when both are True.
    ''' </summary>
    Private m_bCheckable As Boolean
    Private m_bChecked As Boolean
    ''' <summary>
    ''' Set to True in CommonInit; OnClick and the click handler both consult it, so a disabled item
    ''' raises no Click.
    ''' </summary>
    Private m_bEnabled As Boolean
    ''' <summary>
    ''' Link color used while enabled; starts from the user's context-menu label color, can be
    ''' overridden by the second constructor, and is reloaded by ChangeColor.
    ''' </summary>
    Private m_oEnabledLinkColor As Color = ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
    ''' <summary>
    ''' Light gray used for link, active link and fore color while the item is disabled.
    ''' </summary>
    Private DISABLED_COLOR As Color = Color.FromArgb(190, 190, 190)
    Private m_AllowChangeColor As Boolean

#End Region

#Region "CONSTRUCTOR"

    ''' <summary>
    ''' Keeps the link color that the field initializer set.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' A LogSavedException has already been logged and passes on unchanged; any other error is
        ' logged here and replaced by a LogSavedException, so a failure that climbs through
        ' callers using the same pattern is written to the remote log once.
        Try
            CommonInit()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub New(ByVal oEnabledLinkColor As Color)

        MyBase.New()

        Try
            ' Must be assigned before CommonInit, which copies this field into the label's
            ' LinkColor; field initializers have already run at this point, so this replaces the
            ' user-color default.
            m_oEnabledLinkColor = oEnabledLinkColor
            CommonInit()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Metodo copnun de inicializaciùn
    ''' </summary>
    Private Sub CommonInit()

        Try
            ' WinXPContextMenuItem
            Width = 100
            Height = 16

            ' Tahoma at 8 points, handed to the label below.
            m_Font = New Font("tahoma", 8.0F)

            'WinLabel
            m_winLabel = New WinLinkLabel
            m_winPicture = New WinPictureBox
            '
            ' Add Controls
            '
            Controls.Add(m_winLabel)
            Controls.Add(m_winPicture)

            ' m_winPicture
            '
            m_winPicture.Top = 0
            ' The picture spans x 2 to 12, just left of the label, which starts at x 13.
            m_winPicture.Left = 2
            m_winPicture.Height = 12
            m_winPicture.Width = 10
            m_winPicture.ResourceKeyForImage = "imgcorrectomenu"
            ' Anchored top, bottom and left, so the picture stretches vertically but keeps its
            ' width when the item widens.
            m_winPicture.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or _
                        AnchorStyles.Top
            ' StretchImage scales the image supplied by the resource key into the 10 by 12 box.
            m_winPicture.SizeMode = PictureBoxSizeMode.StretchImage
            ' Stays hidden until both Checkable and Checked are True.
            m_winPicture.Hide()

            ' m_winLabel
            '
            m_winLabel.Top = 0
            ' The label covers x 13 to 90 of the 100-pixel item; anchoring on all four sides makes
            ' it grow with the item, so a 150-pixel item gives a 127-pixel label.
            m_winLabel.Left = 13
            m_winLabel.Height = 16
            m_winLabel.Width = 77

            m_winLabel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or _
                        AnchorStyles.Right Or AnchorStyles.Top
            ' With no underline, the caption looks like plain menu text; only its color and the
            ' cursor mark it as clickable.
            m_winLabel.LinkBehavior = LinkBehavior.NeverUnderline
            m_winLabel.Font = m_Font
            m_winLabel.LinkColor = m_oEnabledLinkColor
            ' Red shows while the link is pressed; the Enabled setter restores red on enable and
            ' grays it out on disable.
            m_winLabel.ActiveLinkColor = Color.Red

            ' The label paints its own background, so it gets the menu background color separately
            ' from the panel.
            m_winLabel.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualFondo)

            ' Initial values
            m_bCheckable = False
            m_bChecked = False
            m_bEnabled = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "METHODS"

    ''' <summary>
    ''' Sets the visible property
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Overloads Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            ' Comparing first means that setting the current value raises nothing. This member
            ' hides the base Visible, so a change made through a WinPanel or Control reference
            ' raises no NeedRelocation.
            If MyBase.Visible <> value Then
                MyBase.Visible = value
                RaiseEvent NeedRelocation()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the resource key for the picture
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property ResourceKeyForPicture() As String
        Set(ByVal Value As String)
            Try
                ' Replaces the check-mark key set in CommonInit; the property is write-only, so
                ' the key cannot be read back here.
                m_winPicture.ResourceKeyForImage = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Sets if the picture visible property
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property PictureVisible() As Boolean
        Get
            Try
                ' Reads the picture's own Visible, which Checkable and Checked also drive; in
                ' WinForms this reads False while the item itself is hidden, even if the picture
                ' was shown.
                Return m_winPicture.Visible
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Setting this directly can leave the picture out of step with Checkable and
                ' Checked until one of them is set again.
                m_winPicture.Visible = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Sets the resource key for the text
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property ResourceKeyForText() As String
        Set(ByVal Value As String)
            Try
                ' Forwarded to the label, so the Text getter then returns whatever caption the
                ' label holds.
                m_winLabel.ResourceKeyForText = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' If the item can be checked
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Checkable() As Boolean
        Get
            Try
                Return m_bCheckable
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                m_bCheckable = Value
                ' Uses the same rule as the Checked setter, so the two can be set in either order:
                ' Checked = True on its own leaves the picture hidden, and Checkable = True
                ' afterwards shows it.
                If m_bCheckable AndAlso m_bChecked = True Then
                    m_winPicture.Show()
                Else
                    m_winPicture.Hide()
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Property if the item is checked
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Checked() As Boolean
        Get
            Try
                Return (m_bChecked)
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                m_bChecked = Value
                ' On a non-checkable item the value is recorded, but the picture stays hidden.
                If m_bCheckable AndAlso m_bChecked = True Then
                    m_winPicture.Show()
                Else
                    m_winPicture.Hide()
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Sets if the label is blinking
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsBlinking() As Boolean
        Get
            ' The label does the blinking itself; unlike the setter, this getter has no logging
            ' wrapper.
            Return m_winLabel.IsBlinking
        End Get
        Set(ByVal Value As Boolean)
            Try
                m_winLabel.IsBlinking = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the label text
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property Text() As String
        Get
            Try
                ' The caption lives only in the label; the base panel's Text is not used here.
                Return (m_winLabel.Text)
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                m_winLabel.Text = Value
                ' Refresh repaints at once, so the new caption shows without waiting for the next
                ' paint.
                m_winLabel.Refresh()
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Property EnabledLinkColor() As Color
        Get
            Try
                Return (m_oEnabledLinkColor)
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Color)
            Try
                ' Only stores the color; the label picks it up the next time the Enabled setter
                ' runs, for example from ChangeColor.
                m_oEnabledLinkColor = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Get the label text
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Try
            ' Returns the same value as Text, so anything that calls ToString shows the caption.
            Return m_winLabel.Text
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Handles the label click event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub m_winLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_winLabel.Click, m_winPicture.Click
        ' Both the label and the picture are handled, so clicking the check mark acts like
        ' clicking the caption.
        Try
            ' The toggle happens before OnClick, so Click handlers already see the new Checked
            ' value.
            If m_bCheckable AndAlso m_bEnabled Then
                Checked = Not Checked
            End If

            ' Passes on the child's EventArgs; OnClick decides whether the item's Click is raised.
            OnClick(e)
        Catch ex As LogSavedException
            ' Errors are shown to the user rather than rethrown, because this runs from the
            ' control's own event dispatch.
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Se modifica el método OnClick para que ejecute la acciòn solamente
    ''' si estè habilitado
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        Try
            ' A disabled item raises no Click, whichever child or the panel itself was clicked.
            If m_bEnabled Then
                MyBase.OnClick(e)
            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            ' Matched by type name: a PathTooLongException from a Click handler gets a user
            ' message from the resource pool instead of a log entry, and other errors are logged
            ' but neither rethrown nor shown.
            If ex.GetType.Name <> "PathTooLongException" Then
                SaveErrorInRemoteLogFile(ex)
            Else
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextRutaArchivoDemasiadoLarga"))
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Sets the enabled property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Enabled() As Boolean
        Get
            Try
                Return (m_bEnabled)
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_bEnabled = value

                If m_bEnabled Then

                    ' Enabled look: the stored link color for link and fore color, and red while
                    ' the link is pressed.
                    m_winLabel.LinkColor = m_oEnabledLinkColor
                    m_winLabel.ActiveLinkColor = Color.Red
                    Me.ForeColor = m_oEnabledLinkColor

                    ' Only the item whose Name is exactly WinXPContextMenuItemTextEnvioCompleto
                    ' switches to bold Tahoma 8; other items keep their current font.
                    If Name = "WinXPContextMenuItemTextEnvioCompleto" Then
                        Dim oOldFont As Font = m_Font
                        m_Font = New Font("tahoma", 8.0F, FontStyle.Bold)
                        m_winLabel.Font = m_Font
                        ' The old font is disposed only after the label holds the new one, so the
                        ' label never refers to a disposed font.
                        If oOldFont IsNot Nothing Then oOldFont.Dispose()
                    End If

                    m_winLabel.Cursor = Cursors.Hand
                    Me.Cursor = Cursors.Hand
                    ' The whole caption becomes the link, with the length taken from Text now; a
                    ' caption of "Open" gives LinkArea(0, 4).
                    m_winLabel.LinkArea = New LinkArea(0, Text.Length)
                Else

                    ' Disabled look: everything in the same light gray, so pressing the link shows
                    ' no color change.
                    m_winLabel.LinkColor = DISABLED_COLOR
                    m_winLabel.ActiveLinkColor = DISABLED_COLOR
                    Me.ForeColor = DISABLED_COLOR

                    m_winLabel.Cursor = Cursors.Arrow
                    Me.Cursor = Cursors.Arrow
                    ' An empty link area leaves no part of the caption clickable as a link.
                    m_winLabel.LinkArea = New LinkArea(0, 0)
                End If

                ' Repaints so that the new colors and cursor show immediately.
                Refresh()
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Get or sets if the conrol allows change apearence when the color changes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property AllowChangeColor() As Boolean
        Get
            Try
                Return m_AllowChangeColor
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_AllowChangeColor = value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                ' This logging call also passes the value that was being set.
                SaveErrorInRemoteLogFile(ex, value)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Applies the user's context menu colors to the item
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ChangeColor()
        Try
            ' The panel and the label both take the user's context-menu background color, because
            ' the label paints its own background.
            Me.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualFondo)
            m_winLabel.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualFondo)
            ' The link color is reloaded first, because the Enabled setter below copies this field
            ' to the label.
            m_oEnabledLinkColor = ColorStringToRGB(ColoresDeUsuario.ColorMenuContextualLabel)
            ' Running the Enabled setter with its current value reapplies colors, cursor, link
            ' area and the bold-font rule, then refreshes; a disabled item keeps its gray look.
            Enabled = m_bEnabled
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
