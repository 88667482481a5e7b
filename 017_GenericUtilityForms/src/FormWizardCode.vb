' Drives a multi-step wizard dialog by working on the state of the FormWizard it is given: a
' SortedList of steps keyed by order, a shared Hashtable of user choices, the current step, the
' progress bar and the navigation buttons. CommonInit must run first because it creates the
' choices table and the step list. AddInitialValue and AddWizardable then fill them, and Show
' displays the first step. Button clicks and step callbacks all route through ChangePanel, which
' saves the outgoing step's choices into the table and loads them into the incoming step. Every
' method rethrows LogSavedException unchanged and logs any other exception remotely before
' replacing it with LogSavedException, so each error is logged once on its way up.
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui
Imports Gui.Forms
Imports Generic.ServiceComponents
Imports Generic.Resources
Friend Class FormWizardCode

    ''' <summary>
    ''' Every method reads and writes the wizard's state through this reference, so it must be set
    ''' before any other member is called.
    ''' </summary>
    Private m_form As FormWizard
    Friend Sub New(ByVal frmWizard As FormWizard)
        Try
            m_form = frmWizard
        Catch ex As LogSavedException

            Throw ex
        Catch oEx As Exception
            ' The form's caption is passed with the error, which gives the remote log entry some
            ' context.
            LogClient.SaveErrorInRemoteLogFile(oEx, frmWizard.Text)

            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh panel and progress bar on each call, replacing any existing ones, and puts
    ''' the bar inside the panel.
    ''' </summary>
    Private Sub InitProgressBar()
        Try
            m_form.ContextPanel = New WinPanel
            m_form.WinProgressBar1 = New WinProgressBar
            With m_form.ContextPanel
                .Size = New System.Drawing.Size(114, 114)
            End With

            With m_form.WinProgressBar1
                .BackColor = System.Drawing.Color.Transparent
                .BorderColor = System.Drawing.Color.FromArgb(CType(121, Byte), CType(147, Byte), CType(169, Byte))
                .CurrentStep = 1
                .FirstStepColor = System.Drawing.Color.FromArgb(CType(226, Byte), CType(236, Byte), CType(242, Byte))
                .Font = New System.Drawing.Font("Tahoma", 8.0!)
                .LastStepColor = System.Drawing.Color.FromArgb(CType(46, Byte), CType(94, Byte), CType(124, Byte))
                .Location = New System.Drawing.Point(7, 7)
                .Name = "WinProgressBar1"
                .Orientation = Gui.Forms.WinProgressBar.ProgressOrientation.Vertical
                ' The Top, Left, Width and Height assignments below override this size, so the bar
                ' ends up 100 by 100 at (7,7), leaving a 7-pixel margin on each side of the
                ' 114-pixel panel (7 + 100 + 7 = 114).
                .Size = New System.Drawing.Size(330, 48)
                .TabIndex = 6
                ' Show replaces this with the number of registered steps.
                .TotalNumberOfSteps = 5
                .WorkingMode = Gui.Forms.WinProgressBar.ProgressWorkingMode.Sequential
                .Top = 7
                .Left = 7
                .Width = 100
                .Height = 100
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                m_form.ContextPanel.Controls.Add(m_form.WinProgressBar1)
            End With
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Running this again discards any steps and initial values registered earlier, because it
    ''' replaces both collections.
    ''' </summary>
    Friend Function CommonInit()
        Try
            m_form.hChoices = New Hashtable
            m_form.m_aWizardableOrder = New SortedList
            ' Clears any finalizing action, so nothing runs on finish or cancel unless one is
            ' assigned after this call.
            m_form.m_dlgFinalizingAction = Nothing
            InitProgressBar()
            m_form.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            m_form.PanelSteps.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            m_form.Refresh()
            m_form.SetResourceKeys()
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Binds each navigation button's caption to a resource key rather than to fixed text.
    ''' </summary>
    Friend Sub SetResourceKeys()
        Try
            m_form.btCancel.ResourceKeyForText = "TextCancel"
            m_form.btNext.ResourceKeyForText = "TextNext"
            m_form.btPrevious.ResourceKeyForText = "TextPrevious"
            m_form.btFinish.ResourceKeyForText = "TextFinish"
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Seeds the shared choices before Show, which hands them to the first step. A key that already
    ''' exists is overwritten, not duplicated.
    ''' </summary>
    Friend Sub AddInitialValue(ByVal oKey As Object, ByVal oValue As Object)
        Try
            m_form.hChoices(oKey) = oValue
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' The order key, not the call sequence, decides a step's position, because SortedList keeps
    ''' its keys in ascending order. A repeated key makes SortedList.Add throw, and that surfaces as
    ''' LogSavedException.
    ''' </summary>
    Friend Function AddWizardable(ByVal iOrder As Integer, ByVal oWizardable As IWizardable)
        Try
            m_form.m_aWizardableOrder.Add(iOrder, oWizardable)
            m_form.PanelSteps.Controls.Add(oWizardable)
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    Friend Sub Show()
        Try
            ' Index 0 is the step with the lowest order key. If no step was added, this throws and
            ' the failure is logged.
            m_form.m_iWizardable = m_form.m_aWizardableOrder.GetByIndex(0)
            m_form.WinProgressBar1.TotalNumberOfSteps = m_form.m_aWizardableOrder.Count
            For i As Integer = 0 To m_form.m_aWizardableOrder.Count - 1
                Dim oControl As Control = CType(m_form.m_aWizardableOrder.GetByIndex(i), Control)
                m_form.WinProgressBar1.TextAtStep(i) = CType(oControl, IWizardable).GetName()
                ' All steps are hidden first, so only the one made visible next is shown.
                oControl.Visible = False
            Next
            m_form.m_iWizardable.ChangeVisibility(True)
            CType(m_form.m_iWizardable, Control).Height = m_form.PanelSteps.Height
            CType(m_form.m_iWizardable, Control).Width = m_form.PanelSteps.Width
            CType(m_form.m_iWizardable, Control).Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            m_form.m_iWizardable.SetUserChoice(m_form.hChoices)
            ' Progress steps count from 1, while list positions count from 0.
            m_form.WinProgressBar1.CurrentStep = 1
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' The handlers prefixed m_iWizardable_ are called on behalf of the current step so it can
    ''' control which navigation buttons the user may press.
    ''' </summary>
    Friend Sub m_iWizardable_DisablePrevious()
        Try
            m_form.btPrevious.Enabled = False
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Friend Sub m_iWizardable_EnablePrevious()
        Try
            m_form.btPrevious.Enabled = True
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Friend Sub m_iWizardable_DisableNext()
        Try
            m_form.btNext.Enabled = False
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Friend Sub m_iWizardable_EnableNext()
        Try
            m_form.btNext.Enabled = True
            ' Moving focus to Next lets the user advance with the keyboard as soon as the step
            ' becomes valid.
            m_form.btNext.Focus()
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub m_iWizardable_DisableFinish()
        Try
            m_form.btFinish.Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Friend Sub m_iWizardable_EnableFinish()
        Try
            m_form.btFinish.Enabled = True
            ' Finish takes focus only when Next is disabled, as on a last step, so it does not
            ' take focus away from Next.
            If m_form.btNext.Enabled = False Then
                m_form.btFinish.Focus()
            End If
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' iPanel is an order key given to AddWizardable, not a list position.
    ''' </summary>
    Friend Sub m_iWizardable_GoToPanel(ByVal iPanel As Integer)
        Try
            ChangePanel(iPanel)
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Friend Sub m_iWizardable_CancelWizard()
        Try
            ' Reuses the cancel button's path, so a cancel started by a step behaves exactly like
            ' a user click.
            btCancel_Click(Nothing, Nothing)
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Friend Sub btCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' Cancelling skips validation. The current step's choices are collected and passed to
            ' OnUserCancel before the form closes.
            m_form.OnUserCancel(CType(m_form.m_iWizardable.GetUserChoice(m_form.hChoices), Hashtable))
            m_form.Close()
            ' The finalizing action runs only after Close, so it runs once the dialog has been
            ' dismissed.
            If m_form.m_dlgFinalizingAction IsNot Nothing Then m_form.m_dlgFinalizingAction.Invoke()

        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Friend Function btFinish_Click(ByVal sender As Object, ByVal e As System.EventArgs) As Boolean
        Try
            ' If validation fails, nothing happens, the dialog stays open and False is returned.
            If m_form.m_iWizardable.ComprobarDatos() Then
                ' The final step's choices are stored into the shared table before closing, so
                ' whoever reads the table afterwards sees them.
                m_form.m_iWizardable.GetUserChoice(m_form.hChoices)
                m_form.Close()
                If m_form.m_dlgFinalizingAction IsNot Nothing Then
                    m_form.m_dlgFinalizingAction.Invoke()
                End If
                Return True
            End If
            Return False
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    Friend Sub btNext_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Forward navigation requires the current step to pass ComprobarDatos. The step
            ' chooses the next key from the choices, which allows branching paths.
            If m_form.m_iWizardable.ComprobarDatos() Then
                ChangePanel(m_form.m_iWizardable.GetNextPanel(m_form.hChoices))
            End If
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Friend Sub btPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Going back is not validated, so the user can always return even with incomplete
            ' input.
            ChangePanel(m_form.m_iWizardable.GetPreviousPanel())
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' The order matters: the outgoing step is hidden and its choices are stored first, so the
    ''' incoming step's SetUserChoice receives them. Example: with keys 10, 20 and 30,
    ''' ChangePanel(20) selects the second step and sets the progress bar to position 1 + 1 = 2.
    ''' </summary>
    Private Sub ChangePanel(ByVal iPanel As Integer)
        Try
            m_form.m_iWizardable.ChangeVisibility(False)
            m_form.m_iWizardable.GetUserChoice(m_form.hChoices)
            ' Item looks the step up by order key, so iPanel must match a key that was registered.
            m_form.m_iWizardable = m_form.m_aWizardableOrder.Item(iPanel)
            CType(m_form.m_iWizardable, Control).Height = m_form.PanelSteps.Height
            CType(m_form.m_iWizardable, Control).Width = m_form.PanelSteps.Width
            CType(m_form.m_iWizardable, Control).Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            ' The bar shows the step's position in the sorted list, not its key value.
            m_form.WinProgressBar1.CurrentStep = m_form.m_aWizardableOrder.IndexOfValue(m_form.m_iWizardable) + 1
            m_form.m_iWizardable.ChangeVisibility(True)
            m_form.m_iWizardable.SetUserChoice(m_form.hChoices)
        Catch ex As LogSavedException

            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
End Class
