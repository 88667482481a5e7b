Imports SolteVan.ComponentesDeServidor
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security
Imports Generic.DataManager

Public Class wizardPlantillas0
    Inherits WinUserControl
    Implements Generic.UtilityForms.IWizardable, IResourceKeys

    'Eventos del lanzados con cada funciones del Wizard
    Public Event DisableNext() Implements Generic.UtilityForms.IWizardable.DisableNext
    Public Event DisablePrevious() Implements Generic.UtilityForms.IWizardable.DisablePrevious
    Public Event EnableNext() Implements Generic.UtilityForms.IWizardable.EnableNext
    Public Event EnablePrevious() Implements Generic.UtilityForms.IWizardable.EnablePrevious
    Public Event DisableFinish() Implements Generic.UtilityForms.IWizardable.DisableFinish
    Public Event EnableFinish() Implements Generic.UtilityForms.IWizardable.EnableFinish
    Public Event GoToPanel(ByVal nPanel As Integer) Implements Generic.UtilityForms.IWizardable.GoToPanel
    ' Steps of this wizard neither cancel it nor launch an action, and check nothing before Next.
    Public Event CancelWizard() Implements Generic.UtilityForms.IWizardable.CancelWizard
    Public Event LaunchMDIAccion() Implements Generic.UtilityForms.IWizardable.LaunchMDIAccion
    Public Function ComprobarDatos() As Boolean Implements Generic.UtilityForms.IWizardable.ComprobarDatos
        Return True
    End Function


    ''' <summary>
    ''' SetResourceKeys must run after InitializeComponent, because it sets a property on
    ''' WinLabelTexto, which is created there.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Establecer las claves de los recursos
        SetResourceKeys()

    End Sub

    ''' <summary>
    ''' The label's design-time text is empty; what the user reads comes from this resource key.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        'Inicialización de las Keys a los recursos

        WinLabelTexto.ResourceKeyForText = "TextWizardPlantillasExplicacion"

    End Sub
    ''' <summary>
    ''' Only Next is enabled while this first page is shown, because there is no earlier page to go
    ''' back to and no choice has been made that could be finished. On hiding, all three buttons are
    ''' disabled so the next page decides what to enable.
    ''' </summary>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) Implements Generic.UtilityForms.IWizardable.ChangeVisibility
        Try

            If bVisible Then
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

        Catch ex As Generic.Log.LogSavedException
            'El error se ha propagado desde un nivel inferior y ya está logado.
            'Simplemente informar al usuario y exit
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' This exception has not been logged yet, so it is saved to the remote log before the
            ' generic message is shown. A LogSavedException was already logged, so it is only
            ' shown, with its own message.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Function

    Public Function GetNextPanel(ByVal hChoices As System.Collections.Hashtable) As Integer Implements Generic.UtilityForms.IWizardable.GetNextPanel
        Try

            ' Next always leads to panel 1, since this page only shows text and has no branch.
            Return 1

        Catch ex As Generic.Log.LogSavedException
            'El error se ha propagado desde un nivel inferior y ya está logado.
            'Simplemente informar al usuario y exit
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function GetPreviousPanel() As Integer Implements Generic.UtilityForms.IWizardable.GetPreviousPanel
        Try

            ' Previous stays disabled while this page is visible, so this value is not offered
            ' through that button.
            Return 0

        Catch ex As Generic.Log.LogSavedException
            'El error se ha propagado desde un nivel inferior y ya está logado.
            'Simplemente informar al usuario y exit
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function GetName() As String Implements Generic.UtilityForms.IWizardable.GetName
        Try

            ' This key differs from the label's key, so the page name and the explanation text are
            ' translated separately.
            Return ResourcesPool.GetString("TextExplicacion")

        Catch ex As Generic.Log.LogSavedException
            'El error se ha propagado desde un nivel inferior y ya está logado.
            'Simplemente informar al usuario y exit
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function GetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.GetUserChoice
        Try

        Catch ex As Generic.Log.LogSavedException
            'El error se ha propagado desde un nivel inferior y ya está logado.
            'Simplemente informar al usuario y exit
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function SetUserChoice(ByVal hChoices As System.Collections.Hashtable) As Object Implements Generic.UtilityForms.IWizardable.SetUserChoice
        Try

        Catch ex As Generic.Log.LogSavedException
            'El error se ha propagado desde un nivel inferior y ya está logado.
            'Simplemente informar al usuario y exit
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        MyBase.ChangeLanguage(oMultiLanguage)

    End Sub

End Class
