' Builds and shows modal message windows that stand in for the standard message box: information,
' error, questions with standard or caller-supplied buttons, and a token prompt. Each shared Show
' function follows the same order: create the form, attach the drag handlers, load the title and
' background image from ResourcesPool, place buttons with CreateButton, add them to Controls, then
' call ShowDialog and dispose the form. Buttons are positioned from the label's Bottom and the
' form's Width, using the fixed button and separator sizes. MsgForm_MouseDown and
' MsgForm_MouseMove share the mouse offset so the borderless window can be dragged within the
' screen's working area.
Imports Gui

Imports Generic
Imports Generic.Resources

Partial Public Class WinMsgForm

#Region "Custom message form constants"
    
    ''' <summary>
    ''' Keys looked up with ResourcesPool.GetBitmap, one background image for each kind of window.
    ''' </summary>
    Private Const KEY_BACKGROUND_IMAGE_MSG As String = "ImageMessageWindow"
    Private Const KEY_BACKGROUND_IMAGE_ERR As String = "ImageErrorWindow"
    Private Const KEY_BACKGROUND_IMAGE_QUESTION As String = "ImageQuestionWindow"
    Private Const KEY_BACKGROUND_IMAGE_TOKEN As String = "ImageTokenWindow"

    'Button captions
    Private Const KEY_TEXT_OK As String = "TextAceptar"
    ''' <summary>
    ''' Caption keys are passed to ResourcesPool.GetString and also stored in each button's
    ''' ResourceKeyForText.
    ''' </summary>
    Private Const KEY_TEXT_CANCEL As String = "TextCancel"
    Private Const KEY_TEXT_ABORT As String = "TextAbort"
    Private Const KEY_TEXT_RETRY As String = "TextRetry"
    Private Const KEY_TEXT_IGNORE As String = "TextIgnore"
    Private Const KEY_TEXT_YES As String = "TextYes"
    Private Const KEY_TEXT_NO As String = "TextNo"

    'Button Dimensions
    Private Const BUTTON_WIDTH As Integer = 68
    ''' <summary>
    ''' CreateButton gives every button these sizes. The 75-pixel step in the three-button layouts
    ''' equals BUTTON_WIDTH plus SEPARATOR_WIDTH (68 + 7).
    ''' </summary>
    Private Const BUTTON_HEIGHT As Integer = 24

    'Separator width between buttons
    Private Const SEPARATOR_WIDTH As Integer = 7
#End Region

    'Used to know the relative position of the mouse to the form top left corner)
    Dim m_oMouseOffset As Point

    'Create and manage a custom message window.
    Public Sub New()
        ' InitializeComponent must run first so labelMessage exists before its colours are set.
        MyBase.New()
        Me.InitializeComponent()
        Me.BackColor = Color.FromArgb(250, 248, 248)
        changeColor()

        'Set label message properties
        Me.labelMessage.ForeColor = Color.Black
        Me.labelMessage.BackColor = Color.FromArgb(249, 249, 249)

        ' This second BackColor assignment is the value the form keeps, replacing the one set
        ' before changeColor.
        Me.BackColor = Color.FromArgb(249, 249, 249)
        Me.Refresh()
    End Sub

    'Show an error messagebox with text ExceptionMessage if is available; otherwise shows DefaultMessage
    Public Shared Function ShowError( _
        ByVal sDefaultMessage As String, _
        ByVal sExceptionMessage As String) As Object 

        ' If anything in the custom window fails, the Catch logs it and falls back to a plain
        ' MessageBox with the default text.
        Try
            Dim sMessage As String
            ' Empty strings and Nothing both fall back to the default text. Because IIf evaluates
            ' both branches and returns Object, the result is converted back to String here.
            sMessage = IIf(sExceptionMessage IsNot Nothing AndAlso sExceptionMessage <> "", sExceptionMessage, sDefaultMessage)

            WinMsgForm.ShowError(sMessage)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            System.Windows.Forms.MessageBox.Show(sDefaultMessage)
        End Try
    End Function

    ''' <summary>
    ''' Shows an error window with a single OK button. Both AcceptButton and CancelButton point to
    ''' it, so Enter and Esc both close the window with OK.
    ''' </summary>
    Public Shared Function ShowError(ByVal sDefaultMessage As String) As Object

        Try
            Dim oMsgForm As New WinMsgForm
            AddHandler oMsgForm.MouseDown, AddressOf oMsgForm.MsgForm_MouseDown
            AddHandler oMsgForm.MouseMove, AddressOf oMsgForm.MsgForm_MouseMove
            ' The button is centred: for a 376-pixel-wide form, (376 - 68) / 2 = 154. Its top
            ' comes from the label's Bottom at this moment, before the message text is assigned.
            Dim oBtOK As WinButton = oMsgForm.CreateButton( _
                                    oMsgForm.labelMessage.Bottom + 10, _
                                    (oMsgForm.Width - BUTTON_WIDTH) / 2, _
                                    DialogResult.OK)
            oBtOK.Text = ResourcesPool.GetString(KEY_TEXT_OK)

            oMsgForm.labelMessage.Text = sDefaultMessage
            Dim imgBackground As System.Drawing.Image
            imgBackground = ResourcesPool.GetBitmap(KEY_BACKGROUND_IMAGE_ERR)
            oMsgForm.BackgroundImage = imgBackground
            oMsgForm.Text = ResourcesPool.GetString("TextError")

            oMsgForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen

            oMsgForm.AcceptButton = oBtOK
            oMsgForm.CancelButton = oBtOK
            oMsgForm.Controls.Add(oBtOK)

            ' ShowDialog blocks until the window closes. Disposing only after it returns keeps the
            ' form alive for the whole modal loop.
            oMsgForm.ShowDialog()
            oMsgForm.Dispose()
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            System.Windows.Forms.MessageBox.Show(sDefaultMessage)
        End Try
    End Function

    ''' <summary>
    ''' Same as the one-argument ShowError, but with the information image and title. It also makes
    ''' OK the ActiveControl so it has focus when the window opens.
    ''' </summary>
    Public Shared Function ShowMsg(ByVal sMessage As String) As Object

        Try
            Dim oMsgForm As New WinMsgForm
            AddHandler oMsgForm.MouseDown, AddressOf oMsgForm.MsgForm_MouseDown
            AddHandler oMsgForm.MouseMove, AddressOf oMsgForm.MsgForm_MouseMove
            Dim oBtOK As WinButton = oMsgForm.CreateButton( _
                                    oMsgForm.labelMessage.Bottom + 10, _
                                    (oMsgForm.Width - BUTTON_WIDTH) / 2, _
                                    DialogResult.OK)
            oBtOK.Text = ResourcesPool.GetString(KEY_TEXT_OK)

            oMsgForm.labelMessage.Text = sMessage

            Dim imgBackground As System.Drawing.Image
            imgBackground = ResourcesPool.GetBitmap(KEY_BACKGROUND_IMAGE_MSG)
            oMsgForm.BackgroundImage = imgBackground
            oMsgForm.Text = ResourcesPool.GetString("TextInformation")

            oMsgForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen

            oMsgForm.AcceptButton = oBtOK
            oMsgForm.CancelButton = oBtOK
            oMsgForm.Controls.Add(oBtOK)
            oMsgForm.ActiveControl = oBtOK

            oMsgForm.ShowDialog()
            oMsgForm.Dispose()
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            System.Windows.Forms.MessageBox.Show(sMessage)
        End Try
    End Function

    'Set the buttons according to the value of iPossibleAnswers: returns which button was pressed
    Public Shared Function ShowQuestion(ByVal sQuestion As String, ByVal iPossibleAnswers As MessageBoxButtons) As DialogResult
        ' Each case creates its own buttons. Each value passed to CreateButton is the result
        ' ShowDialog returns when that button closes the window. A MessageBoxButtons value not
        ' listed here adds no buttons.
        Try
            Dim oMsgForm As New WinMsgForm
            AddHandler oMsgForm.MouseDown, AddressOf oMsgForm.MsgForm_MouseDown
            AddHandler oMsgForm.MouseMove, AddressOf oMsgForm.MsgForm_MouseMove
            Dim imgBackground As System.Drawing.Image
            Dim btn, btnNo, btnYes, btnOK, btnAbort, btnRetry, btnIgnore As WinButton
            imgBackground = ResourcesPool.GetBitmap(KEY_BACKGROUND_IMAGE_QUESTION)
            oMsgForm.Text = ResourcesPool.GetString("TextQuestion")
            oMsgForm.BackgroundImage = imgBackground
            oMsgForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen

            'Set message and buttons
            oMsgForm.labelMessage.Text = sQuestion
            Select Case iPossibleAnswers
                ' Three buttons sit centre-left, centre and centre-right. With a 376-pixel-wide
                ' form they start at 79, 154 and 229, leaving a 7-pixel gap between them. No
                ' AcceptButton or CancelButton is set, so Enter and Esc are not bound to a button.
                Case MessageBoxButtons.AbortRetryIgnore
                    btnAbort = oMsgForm.CreateButton( _
                        oMsgForm.labelMessage.Bottom + 10, _
                        ((oMsgForm.Width - BUTTON_WIDTH) / 2) - 75, DialogResult.Abort)
                    btnAbort.ResourceKeyForText = KEY_TEXT_ABORT
                    btnAbort.Text = ResourcesPool.GetString(KEY_TEXT_ABORT)
                    oMsgForm.Controls.Add(btnAbort)

                    btnRetry = oMsgForm.CreateButton( _
                        oMsgForm.labelMessage.Bottom + 10, _
                        (oMsgForm.Width - BUTTON_WIDTH) / 2, DialogResult.Retry)
                    btnRetry.ResourceKeyForText = KEY_TEXT_RETRY
                    btnRetry.Text = ResourcesPool.GetString(KEY_TEXT_RETRY)
                    oMsgForm.Controls.Add(btnRetry)

                    btnIgnore = oMsgForm.CreateButton( _
                        oMsgForm.labelMessage.Bottom + 10, _
                        ((oMsgForm.Width - BUTTON_WIDTH) / 2) + 75, DialogResult.Ignore)
                    btnIgnore.ResourceKeyForText = KEY_TEXT_IGNORE
                    btnIgnore.Text = ResourcesPool.GetString(KEY_TEXT_IGNORE)
                    oMsgForm.Controls.Add(btnIgnore)

                Case MessageBoxButtons.OK
                    btnOK = oMsgForm.CreateButton( _
                        oMsgForm.labelMessage.Bottom + 10, _
                        (oMsgForm.Width - BUTTON_WIDTH) / 2, DialogResult.OK)
                    btnOK.ResourceKeyForText = KEY_TEXT_OK
                    btnOK.Text = ResourcesPool.GetString(KEY_TEXT_OK)
                    oMsgForm.CancelButton = btnOK
                    oMsgForm.AcceptButton = btnOK

                    oMsgForm.Controls.Add(btnOK)

                ' For two buttons the form's centre line falls between them. CInt(7 / 2) rounds
                ' 3.5 to 4 (banker's rounding), so with a 376-pixel form OK starts at 188 - 72 =
                ' 116 and ends at 184, Cancel starts at 192, and the gap is 8 pixels.
                Case MessageBoxButtons.OKCancel
                    btnOK = oMsgForm.CreateButton( _
                    oMsgForm.labelMessage.Bottom + 10, _
                    (oMsgForm.Width / 2) - (BUTTON_WIDTH + CInt(SEPARATOR_WIDTH / 2)), DialogResult.OK)
                    btnOK.ResourceKeyForText = KEY_TEXT_OK
                    btnOK.Text = ResourcesPool.GetString(KEY_TEXT_OK)
                    oMsgForm.AcceptButton = btnOK
                    oMsgForm.Controls.Add(btnOK)

                    btn = oMsgForm.CreateButton( _
                    oMsgForm.labelMessage.Bottom + 10, _
                    (oMsgForm.Width / 2) + CInt(SEPARATOR_WIDTH / 2), DialogResult.Cancel)
                    btn.ResourceKeyForText = KEY_TEXT_CANCEL
                    btn.Text = ResourcesPool.GetString(KEY_TEXT_CANCEL)
                    oMsgForm.CancelButton = btn
                    oMsgForm.Controls.Add(btn)


                Case MessageBoxButtons.RetryCancel
                    btnRetry = oMsgForm.CreateButton( _
                                    oMsgForm.labelMessage.Bottom + 10, _
                                    (oMsgForm.Width / 2) - (BUTTON_WIDTH + CInt(SEPARATOR_WIDTH / 2)), 
                                    DialogResult.Retry)
                    btnRetry.ResourceKeyForText = KEY_TEXT_RETRY
                    btnRetry.Text = ResourcesPool.GetString(KEY_TEXT_RETRY)
                    oMsgForm.Controls.Add(btnRetry)

                    btn = oMsgForm.CreateButton( _
                                    oMsgForm.labelMessage.Bottom + 10, _
                                    (oMsgForm.Width / 2) + CInt(SEPARATOR_WIDTH / 2), 
                                    DialogResult.Cancel)
                    btn.ResourceKeyForText = KEY_TEXT_CANCEL
                    btn.Text = ResourcesPool.GetString(KEY_TEXT_CANCEL)
                    oMsgForm.CancelButton = btn
                    oMsgForm.Controls.Add(btn)

                ' Yes/No uses the two-button layout but sets neither AcceptButton nor
                ' CancelButton, unlike OKCancel and RetryCancel.
                Case MessageBoxButtons.YesNo
                    btnYes = oMsgForm.CreateButton( _
                           oMsgForm.labelMessage.Bottom + 10, _
                           (oMsgForm.Width / 2) - (BUTTON_WIDTH + CInt(SEPARATOR_WIDTH / 2)), 
                           DialogResult.Yes)
                    btnYes.ResourceKeyForText = KEY_TEXT_YES
                    btnYes.Text = ResourcesPool.GetString(KEY_TEXT_YES)
                    oMsgForm.Controls.Add(btnYes)

                    btnNo = oMsgForm.CreateButton( _
                           oMsgForm.labelMessage.Bottom + 10, _
                           (oMsgForm.Width / 2) + CInt(SEPARATOR_WIDTH / 2), 
                           DialogResult.No)
                    btnNo.ResourceKeyForText = KEY_TEXT_NO
                    btnNo.Text = ResourcesPool.GetString(KEY_TEXT_NO)
                    oMsgForm.Controls.Add(btnNo)

                ' Same three-slot layout as AbortRetryIgnore. Only Cancel is bound to Esc.
                Case MessageBoxButtons.YesNoCancel
                    btnYes = oMsgForm.CreateButton( _
                           oMsgForm.labelMessage.Bottom + 10, _
                           ((oMsgForm.Width - BUTTON_WIDTH) / 2) - 75, 
                           DialogResult.Yes)
                    btnYes.ResourceKeyForText = KEY_TEXT_YES
                    btnYes.Text = ResourcesPool.GetString(KEY_TEXT_YES)
                    oMsgForm.Controls.Add(btnYes)

                    btnNo = oMsgForm.CreateButton( _
                           oMsgForm.labelMessage.Bottom + 10, _
                           (oMsgForm.Width - BUTTON_WIDTH) / 2, 
                           DialogResult.No)
                    btnNo.ResourceKeyForText = KEY_TEXT_NO
                    btnNo.Text = ResourcesPool.GetString(KEY_TEXT_NO)
                    oMsgForm.Controls.Add(btnNo)

                    btn = oMsgForm.CreateButton( _
                           oMsgForm.labelMessage.Bottom + 10, _
                           ((oMsgForm.Width - BUTTON_WIDTH) / 2) + 75, 
                           DialogResult.Cancel)

                    btn.ResourceKeyForText = KEY_TEXT_CANCEL
                    btn.Text = ResourcesPool.GetString(KEY_TEXT_CANCEL)
                    oMsgForm.CancelButton = btn
                    oMsgForm.Controls.Add(btn)
            End Select
            'Show dialog
            Dim eResult As DialogResult = oMsgForm.ShowDialog
            oMsgForm.Dispose()
            Return eResult
        Catch ex As Exception
            ' The question text is logged with the exception. The function then ends without a
            ' Return, so the caller gets the default DialogResult value.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sQuestion)
            System.Windows.Forms.MessageBox.Show(ResourcesPool.DefaultError)
        End Try

    End Function

    'Show question with custom buttons. The button at position i returns the code i + 1 (codes 1..n)
    Public Shared Function ShowQuestionCustomButtons( _
        ByVal sQuestion As String, _
        ByVal sButtonLabels As String()) As Integer
        ' The returned code is an Integer. Codes 1..n share numbers with DialogResult members (1
        ' is OK, 2 is Cancel), because each code goes through the DialogResult parameter of
        ' CreateButton. If setup fails, the function ends without a Return and yields 0, which no
        ' button produces.
        Try
            Dim oMsgForm As New WinMsgForm
            AddHandler oMsgForm.MouseDown, AddressOf oMsgForm.MsgForm_MouseDown
            AddHandler oMsgForm.MouseMove, AddressOf oMsgForm.MsgForm_MouseMove
            Dim imgBackground As System.Drawing.Image
            Dim oResult As Integer
            Dim oWinButton As WinButton

            imgBackground = ResourcesPool.GetBitmap(KEY_BACKGROUND_IMAGE_QUESTION)
            oMsgForm.Text = ResourcesPool.GetString("TextQuestion")
            oMsgForm.BackgroundImage = imgBackground
            oMsgForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen

            'Set message and buttons
            oMsgForm.labelMessage.Text = sQuestion

            Dim iTotalLayoutWidth As Integer
            ' Width of the whole button row. With three labels: 3 * 68 + 2 * 7 = 218. An empty
            ' array gives -7, and the loop below adds no buttons. A Nothing array raises here and
            ' is handled by the Catch.
            iTotalLayoutWidth = (WinMsgForm.BUTTON_WIDTH * sButtonLabels.Length) + (SEPARATOR_WIDTH * (sButtonLabels.Length - 1))

            Dim iButtonTop As Integer = oMsgForm.labelMessage.Bottom + 10
            ' The row is centred. For a 376-pixel form, (376 - 218) / 2 = 79, so three buttons
            ' land at 79, 154 and 229, the same spots as the three-button standard layout. A
            ' half-pixel result is rounded to even when stored in the Integer.
            Dim iNextButtonLeft As Integer = ((oMsgForm.Width - iTotalLayoutWidth) / 2)

            For i As Integer = 0 To sButtonLabels.Length - 1
                ' The position in the array plus one becomes the button's DialogResult. The left
                ' edge then advances by one button plus one separator.
                oWinButton = oMsgForm.CreateButton(iButtonTop, iNextButtonLeft, i + 1)
                iNextButtonLeft = iNextButtonLeft + (BUTTON_WIDTH + SEPARATOR_WIDTH)
                oWinButton.ResourceKeyForText = ""

                oWinButton.Text = sButtonLabels(i)

                oMsgForm.Controls.Add(oWinButton)
            Next

            'Show dialog
            oResult = oMsgForm.ShowDialog
            oMsgForm.Dispose()
            Return oResult
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sQuestion)
            System.Windows.Forms.MessageBox.Show(ResourcesPool.DefaultError)
        End Try
    End Function

    'Shows a window to introduce a token
    Public Shared Function ShowTokenWindow(ByVal sMessage As String) As DialogResult
        ' Declared outside the Try so the Catch can dispose a partly built form and the dialog can
        ' be shown after the Try ends.
        Dim oMsgForm As WinMsgForm = Nothing
        Try
            Dim btn, btn2 As WinButton
            oMsgForm = New WinMsgForm
            AddHandler oMsgForm.MouseDown, AddressOf oMsgForm.MsgForm_MouseDown
            AddHandler oMsgForm.MouseMove, AddressOf oMsgForm.MsgForm_MouseMove

            oMsgForm.Text = ResourcesPool.GetString("TextTokenNeeded")
            oMsgForm.BackgroundImage = ResourcesPool.GetBitmap(KEY_BACKGROUND_IMAGE_TOKEN)

            ' The OK/Cancel pair uses the same centred two-button arithmetic as OKCancel in
            ' ShowQuestion, but sets neither AcceptButton nor CancelButton.
            btn2 = oMsgForm.CreateButton( _
                oMsgForm.labelMessage.Bottom + 10, _
                (oMsgForm.Width / 2) - (BUTTON_WIDTH + CInt(SEPARATOR_WIDTH / 2)), DialogResult.OK)
            btn2.ResourceKeyForText = KEY_TEXT_OK
            btn2.Text = ResourcesPool.GetString(KEY_TEXT_OK)
            oMsgForm.Controls.Add(btn2)

            btn = oMsgForm.CreateButton( _
                oMsgForm.labelMessage.Bottom + 10, _
                (oMsgForm.Width / 2) + CInt(SEPARATOR_WIDTH / 2), DialogResult.Cancel)
            btn.ResourceKeyForText = KEY_TEXT_CANCEL
            btn.Text = ResourcesPool.GetString(KEY_TEXT_CANCEL)
            oMsgForm.Controls.Add(btn)

            oMsgForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen

            oMsgForm.labelMessage.Text = sMessage
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            System.Windows.Forms.MessageBox.Show(ResourcesPool.DefaultError)
            If oMsgForm IsNot Nothing Then oMsgForm.Dispose()
            ' Setup failures are reported to the caller as Cancel, after the form is released.
            Return DialogResult.Cancel
        End Try
        ' ShowDialog runs outside the Try, so an exception raised while the window is shown goes
        ' to the caller instead of being logged here.
        Dim eTokenResult As DialogResult = oMsgForm.ShowDialog
        oMsgForm.Dispose()
        Return eTokenResult
    End Function

    Public Sub Show()

    End Sub

    Public Sub ShowModalDialog()

    End Sub

    'Set the properties of a window button
    Private Function CreateButton(ByVal iTop As Integer, ByVal iLeft As Integer, ByVal iDialogResult As System.Windows.Forms.DialogResult) As WinButton
        ' The button is only sized, placed and given its result. Callers set its text and add it
        ' to the form's Controls.
        Dim newButton As WinButton
        Try
            newButton = New WinButton
            newButton.Width = BUTTON_WIDTH
            newButton.Height = BUTTON_HEIGHT
            newButton.Top = iTop
            newButton.Left = iLeft
            newButton.DialogResult = iDialogResult
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            System.Windows.Forms.MessageBox.Show(ResourcesPool.DefaultError)
        End Try
        Return newButton
    End Function


    ''' <summary>
    ''' Closes the window and then releases it. After this call the instance cannot be shown again.
    ''' </summary>
    Friend Sub TokenCancelButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            Me.Close()
            Me.Dispose()
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            System.Windows.Forms.MessageBox.Show(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the form modelessly. MyBase.Show is called because this class declares its own
    ''' parameterless Show.
    ''' </summary>
    Friend Sub ShowWindow()
        Try
            MyBase.Show()
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            System.Windows.Forms.MessageBox.Show(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Keep where the mouse took the form, so MouseMove keeps that point under the cursor
    Friend Sub MsgForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The offset is stored negated so MouseMove can add it straight to the cursor's screen
        ' position. Example: grabbing at client point (30, 10) stores (-30, -10). The offset stays
        ' (0, 0) until the first MouseDown on the form itself.
        m_oMouseOffset = New Point(-e.X, -e.Y)
    End Sub

    'Move form window if left buttons mouse is down
    Friend Sub MsgForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Only drags with the left button move the window. These handlers are attached to the form
        ' alone, so presses that start on the label or the buttons do not reach them.
        If e.Button = MouseButtons.Left Then

            ' Control.MousePosition is in screen coordinates, so adding the negated grab point
            ' gives the form's new top-left. Example: a cursor at (500, 300) with offset (-30,
            ' -10) gives (470, 290).
            Dim screenPos As Point = Control.MousePosition
            screenPos.Offset(m_oMouseOffset.X, m_oMouseOffset.Y)

            ' Limits use the working area's bounds, including its origin. For a 1920 x 1040
            ' area at 0,0 and a 376 x 163 form, X stays within 0..1544 and Y within
            ' 0..877.
            Dim scrArea As Rectangle = Screen.GetWorkingArea(Me)

            If screenPos.X + Me.Width > scrArea.Right Then
                screenPos.X = scrArea.Right - Me.Width
            End If
            ' The left edge is checked after the right, so a form wider than the area ends at
            ' the area's left edge.
            If screenPos.X < scrArea.Left Then
                screenPos.X = scrArea.Left
            End If

            If screenPos.Y + Me.Height > scrArea.Bottom Then
                screenPos.Y = scrArea.Bottom - Me.Height
            End If
            ' The top is checked after the bottom, so a form taller than the area ends at the
            ' area's top edge.
            If screenPos.Y < scrArea.Top Then
                screenPos.Y = scrArea.Top
            End If

            ' Location is assigned only after both axes are clamped, so the window jumps once per
            ' move event and stays inside the working area.
            Me.Location = screenPos

        End If

    End Sub

End Class
