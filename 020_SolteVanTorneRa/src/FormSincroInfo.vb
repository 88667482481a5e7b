''' <summary>
''' Shows a movable progress window for a synchronisation: status, size and file labels, a file
''' progress bar and background images, all set by the caller through properties. The status text,
''' the form's showing and hiding, and its disposal are handed to a FormSincroInfoCode helper built
''' around this form, while the other labels and images are set here directly. Every member that has
''' a Try handles errors the same way: a LogSavedException shows its message in an error box; any
''' other exception is first saved to the remote log, then a default error is shown. A failing
''' getter therefore returns the type's default (Nothing or False) instead of throwing. The form is
''' dragged by its background image.
''' </summary>
Public Class FormSincroInfo

    Private m_oFrmCode As FormSincroInfoCode

    Private m_oMouseOffset As System.Drawing.Point

    Public Sub New()
        Try

            ' The designer controls must exist before the helper is built and before the labels
            ' are cleared, because both use them.
            Me.InitializeComponent()

            ' The helper receives this form, so it can act on the form for the status text,
            ' showing, hiding and the background image given to the second constructor.
            m_oFrmCode = New FormSincroInfoCode(Me)

            Me.labelCurrentStatus.Cursor = Cursors.Default
            ' Starting the size labels empty keeps the first value shown from being designer
            ' placeholder text.
            Me.labelKb.Text = ""
            Me.LabelKbTotales.Text = ""
            Me.labelArchivo.text = ""

        Catch _err As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _err.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

        ' Wired here rather than with Handles, and placed outside the Try, so this line runs
        ' whether or not the block above caught an exception; it records the drag offset that
        ' MsgForm_MouseMove uses.
        AddHandler imgBackground.MouseDown, AddressOf MsgForm_MouseDown
    End Sub

    Public Sub New(ByVal imgBack As Image)
        ' In Visual Basic the call to another constructor must come first, so the controls and
        ' helper already exist when the image is set below.
        Me.New()
        Try
            ' The image goes to the helper's BackgroundImage, not to this form's BackgroundImage
            ' property, which sets imgBackground.
            Me.m_oFrmCode.BackgroundImage = imgBack
        Catch _err As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, _err.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#Region " WinFROM CODE "

    Public Property StatusText() As String
        Get
            Try
                ' The status text lives in the helper, not in a label of this form; this property
                ' just forwards to it.
                Return Me.m_oFrmCode.StatusText
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                Me.m_oFrmCode.StatusText = Value
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property
    Public Property StatusTextKb() As String
        Get
            Try
                Return Me.labelKb.Text
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' Brought to front so the text stays above the progress background image even if
                ' that image was raised after this label.
                Me.labelKb.Text = Value
                Me.labelKb.BringToFront()
                ' Visibility follows the text: an empty string hides the label, and any other
                ' value shows it.
                If Value <> "" Then
                    Me.labelKb.Visible = True
                Else
                    Me.labelKb.Visible = False
                End If
                ' Refresh repaints at once, so the new size appears even while the calling code
                ' keeps the UI thread busy between updates.
                Me.labelKb.Refresh()
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property
    Public Property StatusTextKbTotales() As String
        Get
            Try
                Return Me.LabelKbTotales.Text
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As String)
            Try

                ' Same empty means hidden rule as StatusTextKb, but with no BringToFront or
                ' Refresh, so this label repaints only when the form next paints.
                Me.LabelKbTotales.Text = Value
                If Value <> "" Then
                    Me.LabelKbTotales.Visible = True
                Else
                    Me.LabelKbTotales.Visible = False
                End If
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property
    Public Property StatusTextEstadoKb() As String
        Get
            Try
                Return Me.labelKbEstado.Text
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' Unlike the other size labels, this one never changes visibility; it is only
                ' raised and repainted.
                Me.labelKbEstado.BringToFront()
                Me.labelKbEstado.Text = Value
                Me.labelKbEstado.Refresh()
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    Public Property StatusTextArchivo() As String
        Get
            Try
                Return Me.labelArchivo.Text
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' Refresh makes a new file name show straight away, in step with the progress bar
                ' updates.
                Me.labelArchivo.Text = Value
                Me.labelArchivo.Refresh()
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    Public Property BackgroundImage() As System.Drawing.Image
        Get
            Try
                Return Me.imgBackground.Image
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As System.Drawing.Image)
            Try
                ' Sets the image of the imgBackground control, the same control that starts and
                ' carries the drag.
                Me.imgBackground.Image = Value
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property
    Public Property BackgroundImageProgressVisible() As Boolean
        Get
            Try
                Return Me.imgBackgroundProgress.Visible

            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try

                ' Making the progress background visible and raising it could cover the progress
                ' bar and the labels, so they are raised after it.
                Me.imgBackgroundProgress.Visible = Value
                Me.imgBackgroundProgress.BringToFront()

                ' Each BringToFront puts its control on top, so the last call wins: the progress
                ' bar is raised again at the end so it ends up above the labels.
                progressBarFile.BringToFront()
                labelKbEstado.BringToFront()
                labelKb.BringToFront()
                labelArchivo.BringToFront()
                LabelKbTotales.BringToFront()
                progressBarFile.BringToFront()
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    Public WriteOnly Property BarProgressFileValue() As Integer
        Set(ByVal Value As Integer)
            Try
                ' ProgressBar throws ArgumentOutOfRangeException for a value outside its Minimum
                ' to Maximum range; here that is caught, logged and reported, and the bar keeps
                ' its old value.
                progressBarFile.Value = Value
                progressBarFile.Refresh()
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Catch _err As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        Try
            ' Only the base behaviour runs; the wrapper keeps an exception from a VisibleChanged
            ' handler from escaping.
            MyBase.OnVisibleChanged(e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Public Property LabelCurrenStatusBackColor() As System.Drawing.Color
        Get
            ' Only the status label is read, though the setter paints several labels.
            Return Me.labelCurrentStatus.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Applied to the status, file, state and size labels so they share one background;
            ' LabelKbTotales is not changed. This property has no Try, so its errors go to the
            ' caller.
            Me.labelCurrentStatus.BackColor = Value
            Me.labelArchivo.BackColor = Value
            Me.labelKbEstado.BackColor = Value
            Me.labelKb.BackColor = Value

            Me.labelCurrentStatus.Refresh()
            Me.labelArchivo.Refresh()
            Me.labelKbEstado.Refresh()
            Me.labelKb.Refresh()
        End Set
    End Property
    Public Property LabelLocation() As System.Drawing.Point
        Get
            Return Me.labelCurrentStatus.Location
        End Get
        Set(ByVal Value As System.Drawing.Point)
            ' Moves only the status label; the other labels keep their places.
            Me.labelCurrentStatus.Location = Value
        End Set
    End Property

#End Region

#Region "Eventos WinFROM"

    ''' <summary>
    ''' Keeps where the mouse took the form, so MsgForm_MouseMove keeps that point under the cursor.
    ''' </summary>
    Friend Sub MsgForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The offset is the negated click point inside imgBackground: a click at (30, 10) stores
        ' (-30, -10).
        Me.m_oMouseOffset = New Point(-e.X, -e.Y)
    End Sub

    Friend Sub MsgForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles imgBackground.MouseMove

        Try
            ' Forwarding raises the form's own MouseMove event, so listeners on the form also see
            ' moves over the background image.
            Me.OnMouseMove(e)
            ' The form moves only while the left button is held; plain mouse movement does nothing
            ' else.
            If e.Button = MouseButtons.Left Then

                ' MousePosition is in screen coordinates, which is what Location expects for a
                ' top-level form.
                Dim oFormPosition As Point = MousePosition

                ' Worked example: with the offset (-30, -10) and the cursor at screen point (500,
                ' 400), the form moves to (470, 390), so the point first clicked stays under the
                ' cursor.
                oFormPosition.Offset(Me.m_oMouseOffset.X, Me.m_oMouseOffset.Y)

                Me.Location = oFormPosition

            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub imgBackground_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles imgBackground.MouseUp

        Try
            ' Passed to the form's OnMouseUp so listeners on the form see releases over the image.
            Me.OnMouseUp(e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub labelCurrentStatus_MouseDown(ByVal sender As Object, ByVal e As system.Windows.Forms.MouseEventArgs) Handles labelCurrentStatus.MouseDown

        Try
            ' Only forwards the event to the form; no drag offset is recorded, so dragging starts
            ' only from the background image.
            Me.OnMouseDown(e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub labelCurrentStatus_MouseUp(ByVal sender As Object, ByVal e As system.Windows.Forms.MouseEventArgs) Handles labelCurrentStatus.MouseUp

        Try
            Me.OnMouseUp(e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub labelCurrentStatus_Click(ByVal sender As Object, ByVal e As system.EventArgs) Handles labelCurrentStatus.Click

        Try
            ' Clicks on the status label raise the form's Click event, so the caller can handle a
            ' click anywhere on the window in one place.
            Me.OnClick(e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub imgBackground_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgBackground.Click

        Try
            ' Clicks on the background image are passed on to the form's Click event in the same
            ' way.
            Me.OnClick(e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub labelCurrentStatus_KeyPress(ByVal sender As Object, ByVal e As system.Windows.Forms.KeyPressEventArgs) Handles labelCurrentStatus.KeyPress

        Try
            ' Key presses on the status label become the form's KeyPress event.
            Me.OnKeyPress(e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub FormSplash_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        Try

            ' The helper is disposed along with the form, since it was created in the constructor
            ' and is owned by this form.
            Me.m_oFrmCode.Dispose()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Shadows hides Form.Show only when called through a FormSincroInfo reference; a call through
    ''' a Form-typed variable runs only the base Show and skips the helper.
    ''' </summary>
    Public Shadows Sub Show()
        Try
            ' The base form is shown first, then the helper's Show runs.
            MyBase.Show()
            Me.m_oFrmCode.Show()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Shadows Sub Hide()
        Try
            ' The base form is hidden first, then the helper's Hide runs; like Show, this is
            ' bypassed when called through a Form-typed reference.
            MyBase.Hide()
            Me.m_oFrmCode.Hide()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch _err As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(_err)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

End Class
