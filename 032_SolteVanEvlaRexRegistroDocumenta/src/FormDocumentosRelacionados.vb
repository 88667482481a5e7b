''' <summary>
''' A Windows form that passes every action to one FormDocumentosRelacionadosCode object, which it
''' builds from itself and the two ids it is given. The constructor runs the designer setup, creates
''' that object and then applies resource keys. Loading, list selection, add and delete are each
''' sent on to a single method of the object. Every entry point handles errors the same way: a
''' LogSavedException shows its message beside the default error text, and any other exception is
''' first written to the remote log file and then shown as the default error alone.
''' </summary>
Public Class FormDocumentosRelacionados
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' Set once in the constructor and used by every handler below. It receives this form instance
    ''' together with both ids.
    ''' </summary>
    Private m_frmCode As FormDocumentosRelacionadosCode

    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            m_frmCode.SetResourceKeys()
        Catch ex As Generic.Log.LogSavedException
            ' This branch shows the exception's own message and does not write to the remote log.
            ' The general branch below logs the exception first and shows no detail.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Sub New(iIdExpediente As Integer, iIdDocumento As Integer)
        MyBase.New()
        Try
            'Llamada necesaria para el Diseñador de Windows Forms.
            InitializeComponent()
            ' Must come after InitializeComponent so the designer controls exist before the form
            ' is handed over, and before SetResourceKeys, which calls into this object.
            m_frmCode = New FormDocumentosRelacionadosCode(Me, iIdExpediente, iIdDocumento)
            ' SetResourceKeys catches its own exceptions, so a failure while applying resources is
            ' reported there and does not reach the catch blocks of this constructor.
            SetResourceKeys()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub FormDocumentosRelacionados_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The list is filled when the form is first shown, not in the constructor, so it runs
            ' after resource keys are already set.
            m_frmCode.CargarFormulario()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub lvwDocumentosRelacionados_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwDocumentosRelacionados.ItemActivate
        Try
            ' ItemActivate, Click and MouseUp all call the same selection method, so one user
            ' action on the list may run it more than once.
            m_frmCode.SeleccionItemEnListView()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub lvwDocumentosRelacionados_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwDocumentosRelacionados.Click
        Try
            m_frmCode.SeleccionItemEnListView()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub buttonAniadir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAniadir.Click
        Try
            ' Adding and removing are done entirely by the code object, and their errors are
            ' reported the same way as everywhere else.
            m_frmCode.AniadirDocumentoRelacionado()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonEliminar.Click
        Try
            m_frmCode.EliminarDocumentoRelacionado()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub lvwDocumentosRelacionados_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwDocumentosRelacionados.MouseUp
        Try
            m_frmCode.SeleccionItemEnListView()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
End Class
