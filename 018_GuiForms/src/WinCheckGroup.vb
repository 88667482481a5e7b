''' <summary>
''' Shows a group box whose caption is a check box, with a label of the same text at the same spot,
''' and a small help picture near the top right. Ticking the box enables its other child controls
''' and unticking disables them. The group then raises its own CheckedChanged. Clicks on the picture
''' are raised as PicMouseClick. Setting the text sizes both caption controls to the measured width
''' of the text.
''' </summary>
Public Class WinCheckGroup
    Inherits WinGroupBox

    Private WithEvents m_CheckBox As System.Windows.Forms.CheckBox
    Private WithEvents m_PictureBox As WinPictureBox
    Private WithEvents m_LabelBox As System.Windows.Forms.Label
    Public Event CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event PicMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)

    Sub New()

        MyBase.New()

        Me.Font = New Font("Tahoma", 9)
        m_CheckBox = New CheckBox
        m_CheckBox.Location = New Point(8, 0)

        m_LabelBox = New Label
        m_LabelBox.Location = New Point(8, 0)
        ' This goes through the overridden setter below, which writes to m_CheckBox and
        ' m_LabelBox, so both must be created above.
        Text = "CheckGroup"

        m_PictureBox = New WinPictureBox
        ' The offset uses the group's width at construction time, so the picture starts 24 pixels
        ' in from that edge; PictureLocation can move it later.
        m_PictureBox.Location = New Point(Size.Width - 24, 0)
        m_PictureBox.Size = New Size(12, 12)
        m_PictureBox.ResourceKeyForImage = "imgHelp16"
        m_PictureBox.Cursor = Cursors.Hand
        Controls.Add(m_CheckBox)
        Controls.Add(m_LabelBox)
        Controls.Add(m_PictureBox)

    End Sub

#Region "Properties"

    Public WriteOnly Property ResourceKeyForImage() As String
        Set(ByVal value As String)
            ' Exceptions that are already logged pass through unchanged. Any other failure is
            ' logged remotely and replaced by LogSavedException, so callers see one exception
            ' type.
            Try
                m_PictureBox.ResourceKeyForImage = value
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, New String() {})
                Throw New Generic.Log.LogSavedException
            End Try
        End Set
    End Property

    Overrides Property text() As String

        Get
            Return MyBase.Text()

        End Get
        Set(ByVal Value As String)
            MyBase.Text() = Value
            m_CheckBox.Text = Value
            Dim theGraphics As Graphics
            Dim theBitmap As Bitmap = Nothing
            ' Until the box has a window (set in the designer, before it joins its form) the text is measured on a bitmap:
            ' a window made here, with no parent, stays outside the form under Mono, and a box hidden at first never shows.
            If Me.IsHandleCreated Then theGraphics = Me.CreateGraphics Else theBitmap = New Bitmap(1, 1) : theGraphics = Graphics.FromImage(theBitmap)
            Dim theStringSize As SizeF
            theStringSize = theGraphics.MeasureString(MyBase.Text(), Font)
            theGraphics.Dispose()
            If theBitmap IsNot Nothing Then theBitmap.Dispose()
            ' The extra 20 pixels leave room for the check glyph beside the text; for example,
            ' text measuring 80×14 gives a 100×14 check box.
            m_CheckBox.Size = New System.Drawing.Size(theStringSize.Width + 20, theStringSize.Height)
            m_LabelBox.Text = Value
            ' The label gets the same size as the check box so the two overlap exactly.
            m_LabelBox.Size = New System.Drawing.Size(theStringSize.Width + 20, theStringSize.Height)
        End Set
    End Property

    ''' <summary>
    ''' These picture properties read and write the help picture directly.
    ''' </summary>
    Public Property PictureVisible() As Boolean
        Get
            Return m_PictureBox.Visible
        End Get
        Set(ByVal value As Boolean)
            m_PictureBox.Visible = value
        End Set
    End Property
    Public Property PictureLocation() As Point
        Get
            Return m_PictureBox.Location
        End Get
        Set(ByVal value As Point)
            m_PictureBox.Location = value
        End Set
    End Property
    Public Property PictureTag() As String
        Get
            Return m_PictureBox.Tag
        End Get
        Set(ByVal value As String)
            m_PictureBox.Tag = value
        End Set
    End Property
    Public Property PictureSize() As Size
        Get
            Return m_PictureBox.Size
        End Get
        Set(ByVal value As Size)
            m_PictureBox.Size = value
        End Set
    End Property

    Public Property CheckVisible() As Boolean
        Get
            Return m_CheckBox.Visible
        End Get
        Set(ByVal value As Boolean)
            m_CheckBox.Visible = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this to a new value fires the inner CheckedChanged, which updates the children
    ''' through m_CheckBox_CheckedChanged.
    ''' </summary>
    Public Shadows Property Checked() As Boolean
        Get
            Return m_CheckBox.Checked
        End Get
        Set(ByVal value As Boolean)
            m_CheckBox.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Only the three caption controls are skipped. An exception from one child is ignored so the
    ''' rest are still updated.
    ''' </summary>
    Private Sub EnableDisableControls()
        For Each ctr As Control In Controls()
            If ctr IsNot m_CheckBox AndAlso ctr IsNot m_PictureBox AndAlso ctr IsNot m_LabelBox Then
                Try
                    ctr.Enabled = m_CheckBox.Checked
                Catch ex As Exception

                End Try

            End If
        Next
    End Sub
    Private Sub m_CheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_CheckBox.CheckedChanged
        ' The children are updated before the event is raised, so handlers see the new enabled
        ' state.
        EnableDisableControls()
        RaiseEvent CheckedChanged(sender, e)
    End Sub

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        ' WinGroupBox brings its title label to the front: the check box goes over it, so it can still be ticked.
        m_CheckBox.BringToFront()
    End Sub

    Private Sub pic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_PictureBox.MouseClick
        ' The picture box is passed on as the sender.
        RaiseEvent PicMouseClick(sender, e)
    End Sub

    ''' <summary>
    ''' This runs the same pass whenever the check box lays out. It keeps the children in line with
    ''' the tick even when no CheckedChanged occurs, for example when the box starts unticked.
    ''' </summary>
    Private Sub m_CheckBox_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles m_CheckBox.Layout
        EnableDisableControls()
    End Sub

#End Region
 
End Class
