' A dialog that takes an expediente id and a documento id and hands all of its load and button
' logic to a FormAvisosRenunciasCode helper built with a reference to the form. The form itself
' only wires resource keys to its captions and wraps each delegated call in the same error
' handling. In that handling, a LogSavedException shows its own message, while any other exception
' is first written to the remote log and then reported as a generic error.
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Generic.ServiceComponents

Public Class FormAvisosRenuncias
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

    Private m_WXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Friend rather than Private, so other code in the same assembly, such as the helper, can read
    ''' these values or fill the DataSet.
    ''' </summary>
    Friend m_iIdExpediente As Integer
    Friend m_iIdDocumento As Integer
    Friend dSetFuente As DataSet

    Private m_frmCode As FormAvisosRenunciasCode

    Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        MyBase.New()

        ' The helper is built before the ids are stored and before InitializeComponent runs, so
        ' anything it reads from the form in its constructor sees zero ids and controls that are
        ' still Nothing.
        m_frmCode = New FormAvisosRenunciasCode(Me)
        Me.m_iIdExpediente = iIdExpediente
        Me.m_iIdDocumento = iIdDocumento
        'Llamada necesaria para el Diseñador de Windows Forms
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        SetResourceKeys()
    End Sub

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Only resource keys are assigned here, and the captions are resolved from these keys rather
    ''' than set as text.
    ''' </summary>
    Private Overloads Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try

            Me.ResourceKeyForText = "TextRenuncias"
            Me.buttonAceptar.ResourceKeyForText = "TextAceptar"
            Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
            Me.labelAparejadores.ResourceKeyForText = "TextColegioAparejadores"
            Me.labelMunicipio.ResourceKeyForText = "TextMunicipio"
            Me.labelDocumentoAsume.ResourceKeyForText = "TextDocumentoColegiadosAsumen"
            Me.labelTipoRenuncia.ResourceKeyForText = "TextTipoAvisoRenuncia"

        Catch ExLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ExLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The base call runs first, then the title is re-read from the same key that
            ' SetResourceKeys assigned.
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.Text = ResourcesPool.GetString("TextRenuncias")

        Catch ExLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ExLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region
    Private Sub FormAvisosRenuncias_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            m_frmCode.FormAvisosRenuncias_Load()

        Catch ExLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ExLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            m_frmCode.buttonAceptar_Click()

        Catch ExBusiness As BusinessException
            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoExisteDestinoParaRenuncias"))
        Catch ExLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ExLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            m_frmCode.buttonCancelar_Click()

        Catch ExLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ExLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
