' Dialog form that holds NombreUsuario, Contrasena, CodigoDelegacion, IdEntidad and NIF as plain
' properties and hands its load and accept work to a FormAltaUsuarioCode instance built with a
' reference to the form. Each constructor creates that companion, then builds the controls and
' assigns resource keys. Every handler catches in two tiers: a LogSavedException only shows its
' message, while any other exception is first saved to the remote log and then reported with the
' default error.
Imports Generic.Resources.ResourcesPool
Imports SolteVan.ComponentesDeServidor.Resources
Imports Gui.Forms.WinMsgForm
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.DataEntities

Partial Public Class FormAltaUsuario
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

#Region " Propiedades "
    Public Property NombreUsuario() As String
        Get
            Return m_sNombreUsuario
        End Get
        Set(ByVal Value As String)
            m_sNombreUsuario = Value
        End Set
    End Property
    Private m_sNombreUsuario As String
    Public Property Contrasena() As String
        Get
            Return m_sContrasena
        End Get
        Set(ByVal Value As String)
            m_sContrasena = Value
        End Set
    End Property
    Private m_sContrasena As String
    Public Property CodigoDelegacion() As Integer
        Get
            Return m_iCodigoDelegacion
        End Get
        Set(ByVal Value As Integer)
            m_iCodigoDelegacion = Value
        End Set
    End Property
    Private m_iCodigoDelegacion As Integer
    Public Property IdEntidad() As Integer
        Get
            Return m_iIdEntidad
        End Get
        Set(ByVal Value As Integer)
            m_iIdEntidad = Value
        End Set
    End Property
    Private m_iIdEntidad As Integer
    Public Property NIF() As String
        Get
            Return m_sNIF
        End Get
        Set(ByVal Value As String)
            m_sNIF = Value
        End Set
    End Property
    Private m_sNIF As String
#End Region

#Region " Constructores "

    ''' <summary>
    ''' Companion that receives this form; both constructors create it, and the Load and Accept
    ''' handlers call into it.
    ''' </summary>
    Private m_oMeFormAltaUsuarioCode As FormAltaUsuarioCode
    Public Sub New()
        MyBase.New()
        m_oMeFormAltaUsuarioCode = New FormAltaUsuarioCode(Me)
        'Llamada requerida por el Diseñador de Windows Forms.
        CommonInit()
    End Sub
    Public Sub New(ByVal sNIF As String)
        'Llamada requerida por el Diseñador de Windows Forms.
        MyBase.New()
        m_oMeFormAltaUsuarioCode = New FormAltaUsuarioCode(Me)
        CommonInit()
        ' Must run after CommonInit, because the NIF text box only exists once InitializeComponent
        ' has built it. The NIF is stored, shown, and locked against editing.
        Me.NIF = sNIF
        Me.WinTextBoxNIF.Text = sNIF
        Me.WinTextBoxNIF.Enabled = False
    End Sub

#End Region

#Region " Resource Keys "
    ''' <summary>
    ''' Gives the caption, labels, buttons and header image resource keys instead of literal text.
    ''' It is reached only through CommonInit, after the controls exist.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextAltaUsuario"
        Me.WinLabelUsuario.ResourceKeyForText = "TextUsuario"
        Me.WinLabelContrasena.ResourceKeyForText = "TextContrasena"
        Me.WinLabelConfirmar.ResourceKeyForText = "TextConfirmar"
        Me.WinLabelDelegacion.ResourceKeyForText = "TextDelegacion"
        Me.WinLabelNIF.ResourceKeyForText = "TextNif"
        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"
        Me.WinPictureBoxEncabezado.ResourceKeyForImage = "imgEncabezado"
    End Sub
#End Region

#Region " Metodos de acceso "
    ''' <summary>
    ''' InitializeComponent has to come first, since SetResourceKeys refers to controls that it
    ''' creates.
    ''' </summary>
    Private Sub CommonInit()
        InitializeComponent()
        SetResourceKeys()
    End Sub
#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Work happens in the companion's FormAltaUsuario_Load. A LogSavedException is not logged
    ''' again here; only its message is shown.
    ''' </summary>
    Private Sub FormAltaUsuario_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormAltaUsuarioCode.FormAltaUsuario_Load()

        Catch ex As Generic.Log.LogSavedException
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' ClickAceptar already catches its own exceptions. This outer catch covers overrides that
    ''' might throw.
    ''' </summary>
    Private Sub WinButtonAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            ClickAceptar()

        Catch ex As Generic.Log.LogSavedException
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overridable, so a derived form can replace the accept step while keeping the click wiring.
    ''' </summary>
    Protected Overridable Sub ClickAceptar()
        Try
            m_oMeFormAltaUsuarioCode.WinButtonAceptar_Click()

        Catch ex As Generic.Log.LogSavedException
            ' Resets DialogResult to None so a modal dialog stays open after a failed accept
            ' rather than closing with a result.
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            ' Close is also wrapped in the same two-tier handling, so errors raised while closing
            ' are reported the same way.
            Me.Close()

        Catch ex As Generic.Log.LogSavedException
            ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ShowError(DefaultError)
        End Try
    End Sub

#End Region

End Class
