' Implements a Windows form for the states of one document within one case file, and hands all of
' its behaviour to a FormEstadosDocumentoCode helper that receives the form itself. The
' constructor stores both ids, builds the helper, then applies resource keys and language. That
' order matters because every later member calls the helper. Each entry point uses the same error
' handling: a LogSavedException shows its own message, and any other exception is logged remotely
' before a default error is shown.
Imports Gui.Forms
Imports Generic


Partial Public Class FormEstadosDocumento
    Implements Gui.Forms.IContextMenuProvider, Generic.Resources.IResourceKeys

    ''' <summary>
    ''' Friend, so code in the same assembly can read the ids through the form reference.
    ''' </summary>
    Friend m_iIdDocumento As Integer
    Friend m_iIdExpediente As Integer
    Private m_oFormEstadosDocumentoCode As FormEstadosDocumentoCode

    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Try
            'Llamada necesaria para el Diseñador de Windows Forms.
            InitializeComponent()


            ' Ids are assigned after InitializeComponent and before the helper is built, so they
            ' are already set when the helper's constructor runs.
            m_iIdDocumento = iIdDocumento
            m_iIdExpediente = iIdExpediente

            ' The helper must exist before CommonInit, because SetResourceKeys and ChangeLanguage
            ' both call into it.
            m_oFormEstadosDocumentoCode = New FormEstadosDocumentoCode(Me)
            CommonInit()

        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown here.
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Unexpected errors are logged remotely with both ids as text context, for example
            ' "12" and "345".
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, CStr(iIdExpediente), CStr(iIdDocumento))
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Resource keys are assigned before the language is applied, so that ChangeLanguage has keys
    ''' to resolve.
    ''' </summary>
    Private Sub CommonInit()
        Try
            SetResourceKeys()
            ChangeLanguage(Resources.ResourcesPool.Manager)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Shadows hides any inherited member of the same name, and the context menu panel comes from
    ''' the helper.
    ''' </summary>
    Public Shadows ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_oFormEstadosDocumentoCode.WinContextMenu
        End Get
    End Property

    Public Overloads Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            m_oFormEstadosDocumentoCode.SetResourceKeys()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The base form is translated first, then the helper's own elements.
            MyBase.ChangeLanguage(oMultiLanguage)
            m_oFormEstadosDocumentoCode.ChangeMultiLanguage(oMultiLanguage)

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Adding a state is done entirely by the helper.
    ''' </summary>
    Private Sub WinButtonAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonAdd.Click
        Try
            m_oFormEstadosDocumentoCode.AñadirEstado()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Deleting a state is likewise done by the helper.
    ''' </summary>
    Private Sub WinButtonBorrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonBorrar.Click
        Try
            m_oFormEstadosDocumentoCode.BorrarEstado()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel handling is also left to the helper's method of the same name.
    ''' </summary>
    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Try
            m_oFormEstadosDocumentoCode.btCancel_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
