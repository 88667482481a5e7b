' A wizard step shown as a user control that only shows explanatory labels and steers the host's
' Previous, Next and Finish buttons by raising IWizardable events. The host calls ChangeVisibility
' to show or hide the step. Each visibility change also fires the VisibleChanged handler, which
' raises its own set of button events. Panel navigation is fixed and ignores the choices table.
' Every member that can fail reports errors through the message form instead of throwing to the
' wizard.
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.Log
Imports Generic.Log.Client

Public Class wizardArquitectoDeDocumento0
    Inherits WinUserControl
    Implements IWizardable
    Implements IResourceKeys
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        ' Must follow InitializeComponent, since the labels it sets keys on are created there and
        ' would still be Nothing before it.
        SetResourceKeys()
        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Public Event DisableNext() Implements IWizardable.DisableNext
    Public Event DisablePrevious() Implements IWizardable.DisablePrevious
    Public Event EnableNext() Implements IWizardable.EnableNext
    Public Event EnablePrevious() Implements IWizardable.EnablePrevious
    Public Event DisableFinish() Implements IWizardable.DisableFinish
    Public Event EnableFinish() Implements IWizardable.EnableFinish
    Public Event GoToPanel(ByVal iPanel As Integer) Implements IWizardable.GoToPanel
    ' Steps of this wizard neither cancel it nor launch an action, and check nothing before Next.
    Public Event CancelWizard() Implements Generic.UtilityForms.IWizardable.CancelWizard
    Public Event LaunchMDIAccion() Implements Generic.UtilityForms.IWizardable.LaunchMDIAccion
    Public Function ComprobarDatos() As Boolean Implements Generic.UtilityForms.IWizardable.ComprobarDatos
        Return True
    End Function
    ''' <summary>
    ''' Declared Shadows, so a call made through a WinUserControl reference reaches the base member
    ''' of that name instead of this one; the wizard calls it through IWizardable.
    ''' </summary>
    Public Shadows Function ChangeVisibility(ByVal bVisible As Boolean) As Object Implements IWizardable.ChangeVisibility
        ' Events go out before Show and after Hide. When Show changes visibility, VisibleChanged
        ' runs during it and raises its own events, so for the shown case the host receives those
        ' last. For example, Finish is disabled here and then enabled by the handler.
        Try
            If bVisible = True Then
                RaiseEvent DisableFinish()
                RaiseEvent DisablePrevious()
                RaiseEvent EnableNext()
                Me.Show()
            Else
                Me.Hide()

                RaiseEvent DisableFinish()
                RaiseEvent DisablePrevious()
                RaiseEvent DisableNext()
            End If
        Catch oLogSaved As LogSavedException
            ' A LogSavedException is shown with its own message and is not sent to the remote log.
            ' Any other exception is saved remotely first and shown with only the default error
            ' text. In a Function, either path falls through and returns the type's default value.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function
    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements IWizardable.GetNextPanel
        Try
            ' Next always jumps to panel index 2, whatever hChoices holds. The Try cannot fail
            ' here, so the catches are never reached.
            Return 2

        Catch oLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function
    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Try
            ' Previous always points to panel index 0.
            Return 0

        Catch oLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function
    Public Function GetName() As String Implements Generic.UtilityForms.IWizardable.GetName
        Try
            ' The key is looked up at call time, so the name follows the current language. It is
            ' not the key given to WinLabelTextExplicacion. If the lookup throws, the function
            ' returns Nothing after the error is shown.
            Return ResourcesPool.GetString("TextExplicacion")

        Catch oLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    ''' <summary>
    ''' The Try is empty, so this records nothing in hChoices and returns Nothing.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.GetUserChoice
        Try

        Catch oLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.SetUserChoice
        Try

        Catch oLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function

    'EVENTO

    Private Sub wizardArquitectoDeDocumento0_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try

            ' Previous is disabled while the step is visible and enabled once it is hidden. Next
            ' and Finish are enabled in both cases.
            If Me.Visible = True Then
                RaiseEvent DisablePrevious()
                RaiseEvent EnableNext()
                RaiseEvent EnableFinish()
            Else
                RaiseEvent EnablePrevious()
                RaiseEvent EnableNext()
                RaiseEvent EnableFinish()
            End If

        Catch oLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSaved.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub
    'Cambio de Idioma

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        'Llama a los formularios base para que hagan sus cambios
        MyBase.ChangeLanguage(oMultiLanguage)
    End Sub

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Only the keys are assigned here. The displayed texts are resolved from these keys
        ' through the resource pool.
        WinLabelTextExplicacion.ResourceKeyForText = "TextWizardExplicacion"
        WinLabelPaso1.ResourceKeyForText = "TextWizardArquitectoPaso1"
        WinLabelPaso2.ResourceKeyForText = "TextWizardArquitectoPaso2"
    End Sub
End Class
