' Shows the history of the encargantes of one expediente, and hands all data work to a
' FormHistorialEncargantesCode object. The form forwards its Load and list-click events to that
' object. That object fills the list view from the server and raises FormShow to open a person or
' organismo record, which this form passes to OnFormShow. Every handler shows LogSavedException
' messages as they come, because those errors are already logged. Other exceptions are first saved
' to the remote log and then shown as the default error.
Imports SolteVan.Comunes
Imports Gui.Forms

Public Class FormHistorialEncargantes
    Implements Generic.Resources.IResourceKeys

    Private m_bfrmLoaded As Boolean

    Private m_iIdExpediente As Integer
    Friend m_sNombreDocumento As String
    Friend m_sExpedienteCodigo As String

    ''' <summary>
    ''' Declared WithEvents so that m_frmFormCode_FormShow receives the forms the code object
    ''' raises.
    ''' </summary>
    Friend WithEvents m_frmFormCode As FormHistorialEncargantesCode


    Public Sub New(ByVal iIdExpediente As Integer)
        Me.m_iIdExpediente = iIdExpediente
        ' The id text is appended with no separator, so each expediente gets its own FormId: for
        ' id 42 it is the resource text followed by "42".
        Me.FormId = Generic.Resources.ResourcesPool.GetString("textHistorialEncargantes") & iIdExpediente.ToString()
        'El siguiente método es imprescindible para que la pantalla
        'se cargue correctamente
        DoInit()
        ' Created after DoInit, so the code object's constructor, which sets Me.Text, runs once
        ' InitializeComponent and SetResourceKeys have finished.
        m_frmFormCode = New FormHistorialEncargantesCode(Me)
    End Sub
    Public Property Id_Expediente() As Integer
        Get
            Return m_iIdExpediente
        End Get
        Set(ByVal value As Integer)
            m_iIdExpediente = value
        End Set
    End Property

    Public Property CodigoExpediente() As String
        Get
            Return m_sExpedienteCodigo
        End Get
        Set(ByVal value As String)
            m_sExpedienteCodigo = value
        End Set
    End Property

    ''' <summary>
    ''' This constructor neither creates m_frmFormCode nor calls SetResourceKeys, and the Load and
    ''' click handlers depend on m_frmFormCode.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'El siguiente método es imprescindible para que la pantalla
        'se cargue correctamente
        InitializeComponent()
    End Sub

    Private Sub DoInit()
        'Inicializar el aspecto cosmetico y las medidas del formulario
        InitializeComponent()
        'Si utilizo literales (RECOMENDABLE) entonces hay que SIEMPRE
        'implementar el método SetResourceKeys donde se pondran los valores de las constantes
        SetResourceKeys()

    End Sub

    ''' <summary>
    ''' m_bfrmLoaded is set only if the delegated load raises nothing.
    ''' </summary>
    Private Sub FormHistorialEncargantes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_frmFormCode.FormHistorialEncargantes_Load()
            m_bfrmLoaded = True
        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' bTieneHijos is passed on unchanged; the code object always sends True.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmFormCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a single click; the code object reads SelectedItems(0), so a click with nothing
    ''' selected throws and is shown as the default error.
    ''' </summary>
    Private Sub listViewEncargantes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewEncargantes.Click
        Try
            'Ir al registro que se ha seleccionado
            m_frmFormCode.listViewHistorial_ItemDblClick()
        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            ' Rebuilt with a space before CodigoExpediente, the same layout the code object uses
            ' in its constructor.
            Me.Text = Generic.Resources.ResourcesPool.GetString("textHistorialEncargantes") & " " & CodigoExpediente
        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Called from DoInit straight after InitializeComponent.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            Me.ResourceKeyForText = "TextHistorialEncargantes"
        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, exLog.Message)
        Catch ex As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
