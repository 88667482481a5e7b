' Hosts a wizard dialog and hands its step logic to a companion FormWizardNuevoCode object, which
' receives this form and can reach its Friend fields. Public calls, button clicks and events from
' the current step are thin wrappers that forward to the companion. Apart from the
' FinalizingDelegate property, each member wraps its work in the same handler, so errors are
' reported to the user instead of reaching the caller. On load the form needs a non-empty
' m_aWizardableOrder. Finish raises UserChoice with the shared hChoices table only when the
' companion returns True.
Partial Public Class FormWizardNuevo
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' Built with Me in the constructor, so the companion reaches this form's Friend fields, such
    ''' as hChoices, m_iWizardable and m_aWizardableOrder.
    ''' </summary>
    Private m_oFormWizardCode As FormWizardNuevoCode

    ''' <summary>
    ''' Because this field is WithEvents, whatever object is assigned here has its events routed to
    ''' the m_iWizardable_* handlers below, and assigning a new one moves the subscription with it.
    ''' </summary>
    Friend WithEvents m_iWizardable As IWizardable
    ''' <summary>
    ''' Load treats an empty list as a fatal setup error, and a Nothing list fails at its Count
    ''' call.
    ''' </summary>
    Friend m_aWizardableOrder As SortedList
    ''' <summary>
    ''' Backing field for FinalizingDelegate; it may be Nothing, and nothing in this class checks
    ''' it.
    ''' </summary>
    Friend m_dlgFinalizingAction As FinalizingAction

#Region "Public Events"
    ''' <summary>
    ''' The Hashtable is a reference, so handlers see the same hChoices table the form keeps and can
    ''' change it.
    ''' </summary>
    Public Event UserChoice(ByVal hChoice As Hashtable)
    Public Event UserCancel(ByVal hChoice As Hashtable)
#End Region

    ''' <summary>
    ''' Shared choice table, passed as-is to UserChoice when Finish succeeds.
    ''' </summary>
    Friend hChoices As Hashtable
    Friend WithEvents WinProgressBar1 As Gui.Forms.WinProgressBar
    Friend WithEvents ContextPanel As Gui.Forms.WinPanel

    ''' <summary>
    ''' Relays a step's LaunchMDIAccion event to this form's listeners, with no call to the
    ''' companion.
    ''' </summary>
    Public Event LaunchMDIAccionFromWizard()

    Public Sub New()
        MyBase.New()

        ' The companion must exist before InitializeComponent, because every handler wired there
        ' dereferences m_oFormWizardCode. CommonInit runs only after the designer controls are
        ' created.
        m_oFormWizardCode = New FormWizardNuevoCode(Me)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        m_oFormWizardCode.CommonInit()


    End Sub

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' LogSavedException shows only its own message, since it has already been saved. Any other
        ' exception is first sent to the remote log, then shown as the default error. The same
        ' two-step pattern repeats in every wrapper below.
        Try
            m_oFormWizardCode.SetResourceKeys()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Failures are shown to the user rather than thrown, so the caller cannot tell whether the
    ''' value was stored.
    ''' </summary>
    Public Sub AddInitialValue(ByVal oKey As Object, ByVal oValue As Object)
        Try
            m_oFormWizardCode.AddInitialValue(oKey, oValue)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Register steps before the form is shown. The iOrder and wizardable pair is passed to the
    ''' companion unchanged, and Load rejects a wizard whose ordered list is still empty.
    ''' </summary>
    Public Sub AddWizardable(ByVal iOrder As Integer, ByVal oWizardable As IWizardable)
        Try
            m_oFormWizardCode.AddWizardable(iOrder, oWizardable)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Plain accessor with no error handling; Nothing is accepted.
    ''' </summary>
    Public Property FinalizingDelegate() As FinalizingAction
        Get
            Return m_dlgFinalizingAction
        End Get
        Set(ByVal Value As FinalizingAction)
            m_dlgFinalizingAction = Value
        End Set
    End Property

#Region "Eventos IWizardable"

    ''' <summary>
    ''' Raising the event inside Try means an exception thrown by a LaunchMDIAccionFromWizard
    ''' listener is caught and reported here.
    ''' </summary>
    Private Sub m_iWizardable_LaunchMDIAccion1() Handles m_iWizardable.LaunchMDIAccion
        Try
            RaiseEvent LaunchMDIAccionFromWizard()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This handler and the five that follow translate the step's enable and disable requests for
    ''' Previous, Next and Finish into calls on the companion, which owns the button state.
    ''' </summary>
    Private Sub m_iWizardable_DisablePrevious() Handles m_iWizardable.DisablePrevious
        Try
            m_oFormWizardCode.m_iWizardable_DisablePrevious()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub m_iWizardable_EnablePrevious() Handles m_iWizardable.EnablePrevious
        Try
            m_oFormWizardCode.m_iWizardable_EnablePrevious()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same forwarding as the Previous handlers, for the Next button.
    ''' </summary>
    Private Sub m_iWizardable_DisableNext() Handles m_iWizardable.DisableNext
        Try
            m_oFormWizardCode.m_iWizardable_DisableNext()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub m_iWizardable_EnableNext() Handles m_iWizardable.EnableNext
        Try
            m_oFormWizardCode.m_iWizardable_EnableNext()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same forwarding, for the Finish button.
    ''' </summary>
    Private Sub m_iWizardable_DisableFinish() Handles m_iWizardable.DisableFinish
        Try
            m_oFormWizardCode.m_iWizardable_DisableFinish()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub m_iWizardable_EnableFinish() Handles m_iWizardable.EnableFinish
        Try
            m_oFormWizardCode.m_iWizardable_EnableFinish()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' iPanel is passed through untouched; its range and meaning are decided by the companion.
    ''' </summary>
    Private Sub m_iWizardable_GoToPanel(ByVal iPanel As Integer) Handles m_iWizardable.GoToPanel
        Try
            m_oFormWizardCode.m_iWizardable_GoToPanel(iPanel)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' A cancel started by the step itself goes to the companion's cancel routine, just as the
    ''' Cancel button does.
    ''' </summary>
    Private Sub m_iWizardable_CancelWizard() Handles m_iWizardable.CancelWizard
        Try
            m_oFormWizardCode.m_iWizardable_CancelWizard()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Acciones de Controles"
    ''' <summary>
    ''' The companion handles the whole cancel, so this form raises no event of its own here.
    ''' </summary>
    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Try
            m_oFormWizardCode.btCancel_Click(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btFinish_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btFinish.Click
        Try
            ' The companion's Boolean decides completion. When it returns False, no UserChoice is
            ' raised. Exceptions thrown by UserChoice listeners are also caught by this Try.
            If m_oFormWizardCode.btFinish_Click(sender, e) Then
                RaiseEvent UserChoice(hChoices)
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btNext.Click
        Try
            ' Moving forward, including any check of the current step, is left entirely to the
            ' companion.
            m_oFormWizardCode.btNext_Click(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btPrevious.Click
        Try
            ' Moving back is likewise left to the companion.
            m_oFormWizardCode.btPrevious_Click(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    Private Sub FormWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' With 0 entries, an ArgumentException carrying "There are no panels to show" is shown
            ' but not logged remotely. With a Nothing list, Count throws NullReferenceException,
            ' which is logged remotely and shown as the default error.
            If m_aWizardableOrder.Count > 0 Then
                m_oFormWizardCode.Show()
            Else
                ' Thrown only so that the ArgumentException handler just below can show its
                ' message.
                Throw New ArgumentException("There are no panels to show")
            End If
        Catch ex As ArgumentException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Try
                ' Gives IContextMenuProvider consumers the designer-created ContextPanel.
                Return ContextPanel
            Catch ex As Generic.Log.LogSavedException
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
            End Try
            ' Reached only when the Try block fails, so consumers must be ready for Nothing.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Friend so that the companion, which cannot raise this form's events directly, can trigger
    ''' UserCancel through it; listener exceptions are caught here.
    ''' </summary>
    Friend Sub OnUserCancel(ByVal hChoice As Hashtable)
        Try
            RaiseEvent UserCancel(hChoice)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' FinalizingAction es la interface de Delegate que debe seguir
    ''' cualquier rutina que se activa al finalizar el proceso del Wizard
    ''' </summary>
    ''' <remarks></remarks>
    Public Delegate Sub FinalizingAction()

End Class
