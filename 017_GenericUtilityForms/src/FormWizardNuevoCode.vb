' Wraps a wizard form and carries out its step logic: it builds the progress bar, records the
' steps ordered by key, shows the first one and moves between them when the Next, Previous, Finish
' and Cancel buttons are pressed or when a step asks for it. All shared state lives on the wrapped
' form: the choices Hashtable that steps write into and read back, the SortedList of steps keyed
' by order, the current step and the optional finalizing action. Call CommonInit first, then
' AddInitialValue and AddWizardable, then Show, because CommonInit replaces the collections the
' others fill. Every method logs an unexpected exception once and rethrows it as
' LogSavedException, while one already logged passes through unchanged.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Gui.Forms

Friend Class FormWizardNuevoCode

    ''' <summary>
    ''' The wizard form whose controls and fields every method here reads and writes.
    ''' </summary>
    Private m_form As FormWizardNuevo

    Friend Sub New(ByVal frmWizard As FormWizardNuevo)
        Try
            m_form = frmWizard
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            ' The form's title goes into the log entry to identify which wizard failed.
            SaveErrorInRemoteLogFile(ex, frmWizard.Text)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new panel holding a vertical, sequential progress bar; the panel is replaced on
    ''' each call.
    ''' </summary>
    Private Sub InitProgressBar()
        Try
            m_form.ContextPanel = New WinPanel
            m_form.WinProgressBar1 = New WinProgressBar()
            m_form.ContextPanel.Size = New System.Drawing.Size(114, 114)
            m_form.WinProgressBar1.BackColor = System.Drawing.Color.Transparent
            m_form.WinProgressBar1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(169, Byte), Integer))
            m_form.WinProgressBar1.CurrentStep = 1
            m_form.WinProgressBar1.FirstStepColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(242, Byte), Integer))
            m_form.WinProgressBar1.Font = New System.Drawing.Font("Tahoma", 8.0!)
            m_form.WinProgressBar1.LastStepColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(94, Byte), Integer), CType(CType(124, Byte), Integer))
            m_form.WinProgressBar1.Location = New System.Drawing.Point(7, 7)
            m_form.WinProgressBar1.Name = "WinProgressBar1"
            m_form.WinProgressBar1.Orientation = Gui.Forms.WinProgressBar.ProgressOrientation.Vertical
            m_form.WinProgressBar1.Size = New System.Drawing.Size(330, 48)
            m_form.WinProgressBar1.TabIndex = 6
            m_form.WinProgressBar1.TotalNumberOfSteps = 5
            m_form.WinProgressBar1.WorkingMode = Gui.Forms.WinProgressBar.ProgressWorkingMode.Sequential
            ' These later position and size assignments win over Location and Size above, leaving
            ' a 100x100 bar at 7,7 inside the 114x114 panel, a 7-pixel margin on each side (7 +
            ' 100 + 7 = 114).
            m_form.WinProgressBar1.Top = 7
            m_form.WinProgressBar1.Left = 7
            m_form.WinProgressBar1.Width = 100
            m_form.WinProgressBar1.Height = 100
            m_form.WinProgressBar1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            m_form.ContextPanel.Controls.Add(m_form.WinProgressBar1)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Resets the choices table, the step list and the finalizing action, so steps or values added
    ''' before this call are discarded.
    ''' </summary>
    Friend Function CommonInit()
        Try
            m_form.hChoices = New Hashtable()
            m_form.m_aWizardableOrder = New SortedList
            m_form.m_dlgFinalizingAction = Nothing
            Me.InitProgressBar()

            m_form.BackColor = ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)
            m_form.PanelSteps.BackColor = ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)
            m_form.Refresh()

            ' Button captions are given as resource keys rather than literal text.
            m_form.SetResourceKeys()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Friend Sub SetResourceKeys()
        Try
            m_form.btCancel.ResourceKeyForText = "TextCancel"
            m_form.btNext.ResourceKeyForText = "TextNext"
            m_form.btPrevious.ResourceKeyForText = "TextPrevious"
            m_form.btFinish.ResourceKeyForText = "TextFinish"
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Seeds a value that the first step receives in Show; assigning through the indexer overwrites
    ''' an existing key instead of failing.
    ''' </summary>
    Friend Sub AddInitialValue(ByVal oKey As Object, ByVal oValue As Object)
        Try
            m_form.hChoices(oKey) = oValue
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Steps are kept ordered by iOrder, not by the order of calls: adding order 20 and then 10
    ''' makes the order-10 step the first one shown. A repeated iOrder makes SortedList.Add throw,
    ''' and that error is logged.
    ''' </summary>
    Friend Function AddWizardable(ByVal iOrder As Integer, ByVal oWizardable As IWizardable)
        Try
            m_form.m_aWizardableOrder.Add(iOrder, oWizardable)
            ' The step is also placed on the steps panel, so it must be a Control as well as an
            ' IWizardable.
            m_form.PanelSteps.Controls.Add(oWizardable)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Friend Sub Show()
        Try
            ' The step with the lowest order key opens the wizard; with no steps added,
            ' GetByIndex(0) throws and the error is logged.
            m_form.m_iWizardable = m_form.m_aWizardableOrder.GetByIndex(0)

            ' The 5 steps set in InitProgressBar are replaced by the actual count, and each step's
            ' name labels its slot, indexed from 0.
            m_form.WinProgressBar1.TotalNumberOfSteps = m_form.m_aWizardableOrder.Count
            Dim iPos As Integer
            For iPos = 0 To (m_form.m_aWizardableOrder.Count - 1)
                Dim oWizardable As Control = m_form.m_aWizardableOrder.GetByIndex(iPos)
                m_form.WinProgressBar1.TextAtStep(iPos) = (DirectCast(oWizardable, IWizardable)).GetName()
                oWizardable.Visible = False
            Next
            ' Only the first step is made visible, sized to fill the panel and anchored so it
            ' resizes with it, then filled from the choices collected so far.
            m_form.m_iWizardable.ChangeVisibility(True)
            DirectCast(m_form.m_iWizardable, Control).Height = m_form.PanelSteps.Height
            DirectCast(m_form.m_iWizardable, Control).Width = m_form.PanelSteps.Width
            DirectCast(m_form.m_iWizardable, Control).Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) _
                                            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            m_form.m_iWizardable.SetUserChoice(m_form.hChoices)

            ' CurrentStep counts from 1, unlike TextAtStep above.
            m_form.WinProgressBar1.CurrentStep = 1
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub m_iWizardable_DisablePrevious()
        Try
            m_form.btPrevious.Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub m_iWizardable_EnablePrevious()
        Try
            m_form.btPrevious.Enabled = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub m_iWizardable_DisableNext()
        Try
            m_form.btNext.Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Besides enabling Next, moves focus to it so Enter advances.
    ''' </summary>
    Friend Sub m_iWizardable_EnableNext()
        Try
            m_form.btNext.Enabled = True
            m_form.btNext.Focus()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub m_iWizardable_DisableFinish()
        Try
            m_form.btFinish.Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub m_iWizardable_EnableFinish()
        Try
            m_form.btFinish.Enabled = True

            ' Finish takes focus only when Next is disabled, so when both are enabled Next keeps
            ' focus.
            If (Not m_form.btNext.Enabled) Then
                m_form.btFinish.Focus()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' iPanel is handed to ChangePanel, which treats it as an order key, not as a position.
    ''' </summary>
    Friend Sub m_iWizardable_GoToPanel(ByVal iPanel As Integer)
        Try
            Me.ChangePanel(iPanel)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub m_iWizardable_CancelWizard()
        Try
            ' The cancel path runs with no sender or event arguments, since the handler does not
            ' read them.
            btCancel_Click(Nothing, Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub btCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The current step's choices go to OnUserCancel before the form closes; the finalizing
            ' action, if any, runs after Close.
            m_form.OnUserCancel(m_form.m_iWizardable.GetUserChoice(m_form.hChoices))
            m_form.Close()
            If Not m_form.m_dlgFinalizingAction Is Nothing Then
                m_form.m_dlgFinalizingAction.Invoke()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Function btFinish_Click(ByVal sender As Object, ByVal e As System.EventArgs) As Boolean
        Try
            ' When ComprobarDatos returns False the form stays open and False is returned;
            ' otherwise the choices are stored, the form closes, the finalizing action runs and
            ' True is returned.
            Dim result As Boolean = m_form.m_iWizardable.ComprobarDatos()
            If result Then
                m_form.m_iWizardable.GetUserChoice(m_form.hChoices)
                m_form.Close()
                If Not m_form.m_dlgFinalizingAction Is Nothing Then
                    m_form.m_dlgFinalizingAction.Invoke()
                End If
                Return True
            End If
            Return False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Friend Sub btNext_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Moving forward depends on ComprobarDatos; the step receives the choices so the next
            ' step it picks can depend on them.
            If (m_form.m_iWizardable.ComprobarDatos()) Then
                ChangePanel(m_form.m_iWizardable.GetNextPanel(m_form.hChoices))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub btPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Moving back runs no ComprobarDatos check.
            ChangePanel(m_form.m_iWizardable.GetPreviousPanel())
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The current step is hidden and its choices saved before switching, so the new step reads
    ''' values that include the ones just entered.
    ''' </summary>
    Private Sub ChangePanel(ByVal iPanel As Integer)
        Try
            m_form.m_iWizardable.ChangeVisibility(False)
            m_form.m_iWizardable.GetUserChoice(m_form.hChoices)

            ' Item looks up by order key; a key not in the list yields Nothing, and the resizing
            ' below then fails and is logged.
            m_form.m_iWizardable = m_form.m_aWizardableOrder.Item(iPanel)

            DirectCast(m_form.m_iWizardable, Control).Height = m_form.PanelSteps.Height
            DirectCast(m_form.m_iWizardable, Control).Width = m_form.PanelSteps.Width

            DirectCast(m_form.m_iWizardable, Control).Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) _
                                            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            ' The bar shows the step's position, not its key: with keys 10, 20 and 30, moving to
            ' 20 gives index 1 and step 2.
            m_form.WinProgressBar1.CurrentStep = m_form.m_aWizardableOrder.IndexOfValue(m_form.m_iWizardable) + 1

            m_form.m_iWizardable.ChangeVisibility(True)
            m_form.m_iWizardable.SetUserChoice(m_form.hChoices)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
