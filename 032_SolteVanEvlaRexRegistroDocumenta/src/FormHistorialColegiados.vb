' A window that lists the colegiado history of one expediente. It leaves loading and double-click
' handling to a FormHistorialColegiadosCode helper and opens whatever form that helper passes back
' through its FormShow event. Every handler follows the same error pattern. A LogSavedException
' means the error was already logged, so only its message is shown. Any other exception is logged
' remotely here and then reported with the default error text.
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Log
Imports SolteVan.EvlaRex.Arquitectos
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor
Imports Generic.DataManager
Imports SolteVan.EvlaRex.Entidades.Proxy


Public Class FormHistorialColegiados

#Region "Inicialización"
    Inherits WinForm
    Implements IResourceKeys
    Dim m_bfrmLoaded As Boolean

#End Region

#Region "Members"
    Private m_iIdExpediente As Integer
    Friend m_sNombreDocumento As String
    Friend m_sExpedienteCodigo As String

    ''' <summary>
    ''' WithEvents lets m_frmFormCode_FormShow receive the helper's FormShow event.
    ''' </summary>
    Friend WithEvents m_frmFormCode As FormHistorialColegiadosCode


#End Region

#Region "Constructor"
    ''' <summary>
    ''' The id is stored before anything else because the helper reads it back through Id_Expediente
    ''' during Load. FormId is the resource text with the id appended, so expediente 42 gets the
    ''' text followed by "42", giving each expediente its own form id.
    ''' </summary>
    Sub New(ByVal iIdExpediente As Integer)
        m_iIdExpediente = iIdExpediente
        Me.FormId = ResourcesPool.GetString("TextHistorialColegiados") & iIdExpediente.ToString()

        ' The helper is created before DoInit builds the controls; it only reaches
        ' listViewColegiados later, when Load runs.
        m_frmFormCode = New FormHistorialColegiadosCode(Me)
        'No borrar
        DoInit()
    End Sub

    Public Property Id_Expediente() As Integer
        Get
            Return m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_iIdExpediente = Value
        End Set
    End Property

    Public Property CodigoExpediente() As String
        Get
            Return m_sExpedienteCodigo
        End Get
        Set(ByVal Value As String)
            m_sExpedienteCodigo = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds the controls only. It sets no expediente id and creates no m_frmFormCode, so the
    ''' handlers that delegate to the helper depend on the other constructor.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Eventos"
    Private Sub DoInit()
        '
        ' Requerido para el Diseñador de Windows Forms
        '
        InitializeComponent()
        Me.SetResourceKeys()
    End Sub

    ''' <summary>
    ''' m_bfrmLoaded becomes True only if the helper's load finished without throwing.
    ''' </summary>
    Private Sub FormHistorialColegiados_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_frmFormCode.FormHistorialColegiados_Load()
            m_bfrmLoaded = True
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the form chosen by the helper, together with its bTieneHijos flag, to the base
    ''' OnFormShow.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmFormCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The dRow argument is ignored; the helper reads the selection from the list view itself.
    ''' </summary>
    Private Sub listViewColegiados_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList) Handles listViewColegiados.ItemDblClick
        Try
            m_frmFormCode.listViewHistorial_ItemDblClick()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            Call MyBase.ChangeLanguage(oMultiLanguage)
            ' The caption is rebuilt in the same format the helper sets at construction: the
            ' translated text, a space, then CodigoExpediente.
            Me.Text = ResourcesPool.GetString("textHistorialColegiados") & " " & Me.CodigoExpediente
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            ' The base class uses this key to find the caption text.
            Me.ResourceKeyForText = "TextHistorialColegiados"
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
