' Builds a visa communication dialog for a file and document, keeping the caller's identifiers and
' flags in Friend fields and handing itself to a FormComunicacionesVisadoCode object. Load, accept
' and editor key events are forwarded to that object, while cancel only closes the form. Every
' constructor and handler uses the same error pattern: a LogSavedException shows its own message,
' and any other exception is saved to the remote log before a default error is shown. After the
' dialog closes, the caller reads the resulting identifier through IdComunicacion.
Imports Generic.UtilityForms
Imports Generic.Resources

Public Class FormComunicacionesVisado
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys

    ''' <summary>
    ''' Logic object that receives this form. If a constructor fails before it is assigned, it stays
    ''' Nothing, and every later forwarding call ends in the generic catch.
    ''' </summary>
    Friend WithEvents m_frmCode As FormComunicacionesVisadoCode

    Friend m_iIdExpediente As Integer
    Friend m_iIdDocumento As Integer
    Friend m_bModoVisadoUrgente As Boolean
    ''' <summary>
    ''' Only the five-parameter constructor sets this; the other constructors leave it at 0.
    ''' </summary>
    Friend m_iIdEstructura As Integer
    ''' <summary>
    ''' The five-parameter constructor copies its bAceptarEnabled argument here unchanged.
    ''' </summary>
    Friend m_bCondicionParaAceptarDisabled As Boolean
    Friend m_bPermitirEliminar As Boolean

    ''' <summary>
    ''' Leaves every identifier at 0 and every flag False.
    ''' </summary>
    Public Sub New()

        ' llamada necesaria por el Diseñador.
        Try
            InitializeComponent()

            ' Resource keys are set before the logic object is created, so captions are assigned
            ' when that object receives the form.
            SetResourceKeys()

            'Creamos el objeto de la Logica de la Interfaz
            m_frmCode = New FormComunicacionesVisadoCode(Me)
        Catch errLog As Generic.Log.LogSavedException
            ' Errors are shown rather than rethrown, so the caller still gets a form instance even
            ' when construction failed.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, errLog.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Carries no structure identifier, so m_iIdEstructura remains 0 for forms built this way.
    ''' </summary>
    Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bCondicionParaAceptarDisabled As Boolean, ByVal bModoVisadoUrgente As Boolean)

        ' llamada necesaria por el Diseñador.

        Try
            InitializeComponent()


            ' Fields are assigned before the logic object is created, so they already hold the
            ' caller's values when the form is handed to it.
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_bCondicionParaAceptarDisabled = bCondicionParaAceptarDisabled
            m_bModoVisadoUrgente = bModoVisadoUrgente
            SetResourceKeys()

            'Creamos el objeto de la Logica de la Interfaz
            m_frmCode = New FormComunicacionesVisadoCode(Me)
        Catch errLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, errLog.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Differs from the four-parameter overload by the structure identifier, which comes third;
    ''' callers must keep this argument order.
    ''' </summary>
    Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructura As Integer, ByVal bAceptarEnabled As Boolean, ByVal bModoVisadoUrgente As Boolean)

        ' llamada necesaria por el Diseñador.

        Try
            InitializeComponent()

            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_bCondicionParaAceptarDisabled = bAceptarEnabled
            m_iIdEstructura = iIdEstructura
            m_bModoVisadoUrgente = bModoVisadoUrgente

            SetResourceKeys()

            'Creamos el objeto de la Logica de la Interfaz
            m_frmCode = New FormComunicacionesVisadoCode(Me)
        Catch errLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, errLog.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Reads the logic object's current observation identifier each time it is called. It has no
    ''' Try block, so it throws if m_frmCode is Nothing.
    ''' </summary>
    Public ReadOnly Property IdComunicacion() As Integer
        Get

            IdComunicacion = m_frmCode.m_iIdObservacion
        End Get
    End Property

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try
            ' The base class applies the new language; this override only adds the standard error
            ' handling.
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch errLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, errLog.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        Try
            Me.btnCancelar.ResourceKeyForText = "TextCancelar"
            Me.LabelIncidenciasActivas.ResourceKeyForText = "TextIncidenciasActivas"
            Me.chkRevisada.ResourceKeyForText = "TextRevisada"
            ' The server-side TORNERA constant chooses the accept caption: "TextGuardar" when
            ' True, otherwise "TextRevisar".
            If ComponentesDeServidor.Constantes.TORNERA Then
                Me.btnAceptar.ResourceKeyForText = "TextGuardar"
            Else
                Me.btnAceptar.ResourceKeyForText = "TextRevisar"
            End If
            Me.labelDocumentosModificados.ResourceKeyForText = "TextComunicacionesVisadoBreveDescripcionCambios"
            Me.LabelArchivos.ResourceKeyForText = "TextArchivos"
            Me.labelDescripcionExplicacion.ResourceKeyForText = "TextComunicacionesVisadoArchivosCambios"
            Me.labelEnSuCaso.ResourceKeyForText = "TextVacio"
            Me.labelModificaciones.ResourceKeyForText = "TextComunicacionesVisadoBreveDescripcionCambios"
            Me.labelMotivos.ResourceKeyForText = "TextComunicacionesVisadoMotivoDelaSolicitud"
            Me.labelAclaracion.ResourceKeyForText = "TextMessageNoNecesarioPresentarSolicitudVisado"
            Me.Labelquseacompanan.ResourceKeyForText = "TextEnSuCaso"
            ' The title is read straight from the pool rather than through a resource key, and
            ' every "&" is removed, so "&Comunicaciones" would display as "Comunicaciones".
            Me.Text = ResourcesPool.GetString("TextComunicacionesVisado").Replace("&", "")

        Catch errLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, errLog.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormComunicacionesVisado_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' All loading work happens in the logic object once the form's controls and fields
            ' exist.
            m_frmCode.FormComunicacionesVisadoCode_Load()
        Catch errLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, errLog.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Try
            ' Accepting is entirely delegated, and the form does not close itself here.
            m_frmCode.btnAceptar_Click()
        Catch errLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, errLog.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Try
            ' Closes without calling the logic object, so IdComunicacion returns whatever value
            ' that object already holds.
            Me.Close()
        Catch errLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, errLog.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub UCHtmlEditTextoComunicacionArchivo_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UCHtmlEditTextoComunicacionArchivo.KeyUp
        Try
            ' The KeyUp event is forwarded to the logic object's KeyDown method with both
            ' arguments set to Nothing, so that method must not rely on its sender or event data.
            m_frmCode.UCHtmlEditTextoComunicacionArchivo_KeyDown(Nothing, Nothing)
        Catch errLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, errLog.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
