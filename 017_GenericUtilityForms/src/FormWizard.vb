' Runs a wizard dialog that steps through an ordered set of IWizardable steps, handing nearly all
' the work to a FormWizardCode helper built with a reference to this form. Callers register steps
' with AddWizardable and seed data with AddInitialValue before the form loads, and Load refuses to
' start when no step was added. Events from the current step in m_iWizardable and the button
' clicks are passed on to the helper. Every event handler and public method uses the same error
' handling: a LogSavedException shows its own message, and any other exception is sent to the
' remote log and a generic error is shown. Results leave the form through the UserChoice,
' UserCancel and LaunchMDIAccionFromWizard events.
Option Explicit On
Option Strict On

Imports Generic.Log
Imports Generic.Resources

Imports Gui.Forms

Public Class FormWizard
    Inherits WinForm
    Implements IContextMenuProvider,IResourceKeys
    ''' <summary>
    ''' The field initializer runs right after MyBase.New and before InitializeComponent, so the
    ''' helper exists early but must not touch designer controls until CommonInit is called.
    ''' </summary>
    Private m_oFormWizardCode As New FormWizardCode(Me)


    Public Sub New()
        MyBase.New()

        'No se puede colocar "Call" por estar dentro de un Module o Namespace
        Me.InitializeComponent()
        ' Called only after InitializeComponent, so the helper can reach the buttons, panel and
        ' progress bar created by the designer.
        m_oFormWizardCode.CommonInit()

    End Sub

#Region " Miembros Atributo "
    ''' <summary>
    ''' Because this field is WithEvents, assigning a new step detaches the Handles methods below
    ''' from the previous step and attaches them to the new one. Only the step stored here can drive
    ''' the navigation buttons.
    ''' </summary>
    Friend WithEvents m_iWizardable As IWizardable
    ''' <summary>
    ''' Load reads Count on this list to decide whether there is anything to show.
    ''' </summary>
    Friend m_aWizardableOrder As Collections.SortedList
    ''' <summary>
    ''' Stays Nothing until a caller sets FinalizingDelegate.
    ''' </summary>
    Friend m_dlgFinalizingAction As FinalizingAction
#End Region

#Region " Miembros Metodo "

    ''' <summary>
    ''' Passes the call to the helper, which applies the resource keys.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        Try
            m_oFormWizardCode.SetResourceKeys()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Key and value go to the helper unchanged, which decides how they are stored. Call this
    ''' before the form loads.
    ''' </summary>
    Public Sub AddInitialValue(ByVal oKey As Object, ByVal oValue As Object)

        Try
            m_oFormWizardCode.AddInitialValue(oKey, oValue)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Registers a step at the given position. Steps must be added before Load, which rejects an
    ''' empty set.
    ''' </summary>
    Public Sub AddWizardable(ByVal iOrder As Integer, ByVal oWizardable As IWizardable)

        Try
            m_oFormWizardCode.AddWizardable(iOrder, oWizardable)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Plain get and set with no error handling. Nothing is accepted and is stored as is.
    ''' </summary>
    Public Property FinalizingDelegate() As FinalizingAction
        Get
            Return m_dlgFinalizingAction
        End Get
        Set(ByVal value As FinalizingAction)
            m_dlgFinalizingAction = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the designer's ContextPanel. If that access throws, the error is shown and Nothing
    ''' is returned.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Try
                Return Me.ContextPanel

            Catch oEx As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

            Catch oEx As Exception
                Client.LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)

            End Try

            ' Reached only after one of the Catch clauses has run.
            Return Nothing
        End Get
    End Property

#End Region

#Region " Miembros Delegate "

    ''' <summary>
    ''' Takes no arguments and returns nothing, so any finishing work must use state it already
    ''' holds.
    ''' </summary>
    Public Delegate Sub FinalizingAction()

#End Region

#Region " Miembros Evento "

    Public Event UserChoice(ByVal hChoice As Collections.Hashtable)
    Public Event UserCancel(ByVal hChoice As Collections.Hashtable)
    ''' <summary>
    ''' The same Hashtable instance is handed to UserChoice handlers, so changes a handler makes are
    ''' seen by the form.
    ''' </summary>
    Friend hChoices As Collections.Hashtable
    Friend WithEvents WinProgressBar1 As Gui.Forms.WinProgressBar
    Friend WithEvents ContextPanel As Gui.Forms.WinPanel
    Public Event LaunchMDIAccionFromWizard()
#End Region

#Region " WinForm Eventos "


    ''' <summary>
    ''' Passes the step's LaunchMDIAccion outward. Subscribers run synchronously inside this Try, so
    ''' their exceptions are caught and shown here.
    ''' </summary>
    Private Sub m_iWizardable_LaunchMDIAccion1() Handles m_iWizardable.LaunchMDIAccion
        Try
            RaiseEvent LaunchMDIAccionFromWizard()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' This and the other Enable and Disable handlers let the step control the navigation buttons.
    ''' Each forwards to the helper method of the same name.
    ''' </summary>
    Private Sub m_iWizardable_DisablePrevious() Handles m_iWizardable.DisablePrevious

        Try
            m_oFormWizardCode.m_iWizardable_DisablePrevious()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub m_iWizardable_EnablePrevious() Handles m_iWizardable.EnablePrevious
        Try
            m_oFormWizardCode.m_iWizardable_EnablePrevious()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub m_iWizardable_DisableNext() Handles m_iWizardable.DisableNext

        Try
            m_oFormWizardCode.m_iWizardable_DisableNext()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub m_iWizardable_EnableNext() Handles m_iWizardable.EnableNext

        Try
            m_oFormWizardCode.m_iWizardable_EnableNext()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.saveerrorinremotelogfile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub m_iWizardable_DisableFinish() Handles m_iWizardable.DisableFinish

        Try
            m_oFormWizardCode.m_iWizardable_DisableFinish()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub m_iWizardable_EnableFinish() Handles m_iWizardable.EnableFinish

        Try
            m_oFormWizardCode.m_iWizardable_EnableFinish()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' The panel index from the step is passed on unchanged; this form does no range check.
    ''' </summary>
    Private Sub m_iWizardable_GoToPanel(ByVal iPanel As Integer) Handles m_iWizardable.GoToPanel

        Try
            m_oFormWizardCode.m_iWizardable_GoToPanel(iPanel)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' A step can cancel the wizard itself. The cancel path is the same helper routine the Cancel
    ''' button uses.
    ''' </summary>
    Private Sub m_iWizardable_CancelWizard() Handles m_iWizardable.CancelWizard

        Try
            m_oFormWizardCode.m_iWizardable_CancelWizard()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' The helper handles cancellation and can report it through OnUserCancel.
    ''' </summary>
    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click

        Try
            m_oFormWizardCode.btCancel_Click(sender, e)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub btFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btFinish.Click

        Try
            ' This is raised only if the helper's Finish handling accepted the step's data. An
            ' exception in a UserChoice handler ends up in the Catch clauses below.
            If m_oFormWizardCode.btFinish_Click(sender, e) Then
                RaiseEvent UserChoice(Me.hChoices)
            End If

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Moving forward is handled entirely by the helper, including any checks the current step
    ''' applies.
    ''' </summary>
    Private Sub btNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNext.Click

        Try
            m_oFormWizardCode.btNext_Click(sender, e)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Moving back is handled by the helper, mirroring btNext_Click.
    ''' </summary>
    Private Sub btPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btPrevious.Click

        Try
            m_oFormWizardCode.btPrevious_Click(sender, e)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Shows the first step through the helper only when at least one step has been registered.
    ''' </summary>
    Private Sub FormWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            If m_aWizardableOrder.Count > 0 Then
                m_oFormWizardCode.Show()

            Else
                ' This throw is caught by the ArgumentException clause just below. The message is
                ' shown but not sent to the remote log, and the form keeps loading with no step
                ' shown.
                Throw New ArgumentException("There are no panels to show")

            End If

        Catch oEx As ArgumentException
            ' This clause must come before the general Exception clause, or it would never be
            ' reached. An ArgumentException thrown inside the helper's Show also ends up here and
            ' is not logged remotely.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub
    ''' <summary>
    ''' RaiseEvent works only inside the declaring class, so this Friend method lets other code in
    ''' the assembly, such as the helper, raise UserCancel. Handler exceptions are shown here rather
    ''' than passed to the caller.
    ''' </summary>
    Friend Sub OnUserCancel(ByVal hChoice As Collections.Hashtable)
        Try
            RaiseEvent UserCancel(hChoice)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

#End Region


End Class
