Imports system.Security.Permissions
Imports System.Windows.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.UtilityForms
Imports Gui.Forms
Imports Gui


Partial Public Class FormUsuario
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

#Region ".-BLOQUE DE MIEMBROS DE LA CLASE-."

    Private m_sUsuario As String
    Private m_sPassword As String
    Private m_bValidado As Boolean ' true si el logueo es exitoso
    Private m_bNuevoUsuario As Boolean ' Flag para saber si el usuario se da de alta
    Private m_oMeFormUsuarioCode As FormUsuarioCode
#End Region

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        ' The helper is created before CommonInit, so when its constructor runs the form's
        ' controls do not exist yet.
        m_oMeFormUsuarioCode = New FormUsuarioCode(Me)

        'El Diseñador de Windows Forms requiere esta llamada.
        CommonInit()
        ' Only this constructor sets new-user mode; the constructor that takes a user name leaves
        ' the flag at its default False, meaning a password change.
        m_bNuevoUsuario = True ' Si se crea el usuario, es un nuevo usuario.
    End Sub

#End Region

#Region ".- BLOQUE DE MANTENIMIENTO DE IDIOMA -."
    ''' <summary>
    ''' Asigna los valores iniciales a los componentes del formulario.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextCambioContrasena"
        Me.WinLabelUsuario.ResourceKeyForText = "TextUsuario"
        Me.WinLabelContrasena.ResourceKeyForText = "TextContrasena"
        Me.WinLabelConfirmar.ResourceKeyForText = "TextConfirmar"
        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"
        If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
            WinPictureboxLogo.ResourceKeyForImage = "imgLogoTortafen"
        Else
            WinPictureboxLogo.ResourceKeyForImage = "imgLogoTortafen"
        End If
        WinPictureBoxEncabezado.ResourceKeyForImage = "imgEncabezado"
    End Sub

#End Region

#Region ".- INICIALIZACION DE COMPONENTES. -."
    ''' <summary>
    ''' Inicializa componentes compartidos por los constructores.
    ''' </summary>
    Private Sub CommonInit()
        InitializeComponent()
        'inicializar las imagenes
        SetResourceKeys()
    End Sub
#End Region

#Region ".- BLOQUE DE CONSTRUCTORES. -."
    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal sUsuario As String)
        MyBase.New()
        m_oMeFormUsuarioCode = New FormUsuarioCode(Me)

        ' Failures while building the form are shown to the user but not rethrown, so the caller
        ' still gets a form that may be only partly initialised.
        Try

            'El Diseñador de Windows Forms requiere esta llamada.
            CommonInit()
            Me.TextUsuario.Text = sUsuario
            ' The user name is fixed for a password change and cannot be edited.
            Me.TextUsuario.Enabled = False
        Catch xLog As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, xLog.Message)
        Catch ex As Exception
            ' Any other error is logged remotely first and then reported with the generic message
            ' only.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


#End Region

#Region ".- PROPIEDADES PUBLICAS. -."
    ''' <summary>
    ''' Propiedad Pública que permite acceder al usuario almacenado 
    ''' en el formulario.
    ''' </summary>
    Public Property Usuario() As String
        Get
            Return m_sUsuario
        End Get
        Set(ByVal Value As String)
            m_sUsuario = Value
        End Set
    End Property

    ''' <summary>
    ''' Propiedad Pública que permite acceder a la contraseña almacenada 
    ''' en el formulario.
    ''' </summary>
    Public Property Password() As String
        Get
            Return m_sPassword
        End Get
        Set(ByVal Value As String)
            m_sPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Devuelve true si se dio de alta un nuevo usuario y false en caso
    ''' de cambio de password.
    ''' </summary>
    Public ReadOnly Property NuevoUsuario() As Object
        Get
            Return m_bNuevoUsuario
        End Get
    End Property

#End Region

#Region ".- UICONTROLADOR, IMPLEMENTACIONES DE EVENTOS DE LA GUI. -."

    Private Sub WinButtonAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            ' Checking and saving are done by the helper.
            m_oMeFormUsuarioCode.WinButtonAceptar_Click(sender, e)
        Catch xLog As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, xLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
