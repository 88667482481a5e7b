' Dialog that drives cloning: it holds IdExpediente, passed to its constructor, and exposes
' IdExpedienteClonado, while the screen logic lives in a FormClonadoExpedienteCode object built
' from this form. Each event handler only forwards to the matching method on that helper, so the
' helper must exist before Load, the button clicks, ChangeLanguage or Closed run. The constructor
' taking an id sets the id, builds the designer controls, assigns resource keys and then creates
' the helper, in that order. The constructor and every handler share one error pattern that turns
' exceptions into error dialogs instead of letting them escape the event.
Imports System.Resources
Imports Generic.Log
Imports Generic.Resources
Imports Generic.Log.Client
Imports Gui
Imports Gui.Forms

Public Class FormClonadoExpediente
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys

    ''' <summary>
    ''' Friend field, so it can be read directly as well as through IdExpediente; only the id
    ''' constructor sets it.
    ''' </summary>
    Friend m_IdExpediente As Integer

    Friend Property IdExpediente() As Integer
        Get
            Return m_IdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_IdExpediente = Value
        End Set
    End Property

    Dim m_FormClonadoExpedienteCode As FormClonadoExpedienteCode

    ''' <summary>
    ''' Stays 0 until assigned through IdExpedienteClonado; no method of this class writes it.
    ''' </summary>
    Private m_iExpedienteClonado As Integer

    Public Property IdExpedienteClonado() As Integer
        Get
            Return m_iExpedienteClonado
        End Get
        Set(ByVal Value As Integer)
            m_iExpedienteClonado = Value
        End Set
    End Property

    Public Sub New(ByVal Id_Expediente As Integer)
        MyBase.New()
        ' The first matching Catch wins, so the LogSavedException branch, which shows that
        ' exception's own message, sits above the general one that saves the error to the remote
        ' log before showing the default error.
        Try
            ' Stored before the helper is constructed, so the id is already in place when the
            ' helper receives this form.
            m_IdExpediente = Id_Expediente
            'Llamada necesaria para el diseñador.
            InitializeComponent()

            'Inicializar las keys de recursos del Window
            SetResourceKeys()

            ' Created last, after the controls and their resource keys exist, because every
            ' handler below dereferences this field.
            m_FormClonadoExpedienteCode = New FormClonadoExpedienteCode(Me)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Builds only the designer controls: unlike the id constructor it sets no resource keys,
    ''' creates no helper and leaves m_IdExpediente at 0.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    Private Sub FormClonadoexpediente_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_FormClonadoExpedienteCode.FormClonadoExpediente_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            m_FormClonadoExpedienteCode.buttonGuardar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only if attached to an event by other code; it calls the
    ''' same helper method as buttonGuardar_Click.
    ''' </summary>
    Private Sub buttonanadir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_FormClonadoExpedienteCode.buttonGuardar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            'Inicializar las keys de recursos
            Me.ResourceKeyForText = "TextClonarExpediente"
            Me.labelFechaEntrada.ResourceKeyForText = "TextFechaEntrada"
            Me.LabelCodigo.ResourceKeyForText = "TextExpedienteCodigo"
            Me.buttonGuardar.ResourceKeyForText = "TextAceptar"
            Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
            Me.labelTitulo.ResourceKeyForText = "TextTitulo"
            Me.LabelDocumentos.ResourceKeyForText = "TextDocumentos"
            Me.checkSuperficies.ResourceKeyForText = "TextClonarSuperficies"
            Me.labelCodigoArchivo.ResourceKeyForText = "TextExpedienteCodigoArchivo"
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Public Overloads Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' The base form applies the language first and the helper refreshes its texts
            ' afterwards, so the helper's changes are the last ones applied.
            MyBase.ChangeLanguage(oMultiLanguage)
            'Se refrescan los textos de los controles del Window
            m_FormClonadoExpedienteCode.ChangeLanguage(oMultiLanguage)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            m_FormClonadoExpedienteCode.buttonCancelar_click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overloads Sub ChangeColor()
        Try
            ' Only the base colour change runs here; the helper takes no part in it.
            MyBase.ChangeColor()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormClonadoDocumento_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            ' Bound to Closed rather than Closing, so the helper is called after the window has
            ' closed and cannot cancel the close.
            m_FormClonadoExpedienteCode.Closed()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
