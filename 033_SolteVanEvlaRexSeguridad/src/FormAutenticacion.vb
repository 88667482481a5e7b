' Shows a modal login window and, when the user confirms, copies the session data into its own
' read-only properties: user, delegation, entity, permitted delegation lists and password. The
' FormAutenticacionCode helper, created in the constructor with a reference to this form, holds
' the validation result and delegation data. The form only reads the helper's fields after
' ShowDialog returns OK. Callers use Autenticado first and then read the properties; expiry checks
' are forwarded to the same helper.
Imports SolteVan.EvlaRex
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Security
Imports Generic.Log
Imports Generic.ServiceComponents

''' -----------------------------------------------------------------------------
''' <summary>
''' Pantalla de identificacion de usuario.
''' </summary>
''' -----------------------------------------------------------------------------
Partial Public Class FormAutenticacion
    Implements IResourceKeys

    ''' <summary>
    ''' The helper object is created before InitializeComponent, and SetResourceKeys runs after it,
    ''' because it sets keys on controls that the designer code creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_oMeFormAutenticacionCode = New FormAutenticacionCode(Me)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        SetResourceKeys()
    End Sub

#Region "IResourceKeys"
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' The TORNERA constant decides which welcome text key the window uses; the logo key is the
        ' same in both branches.
        If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
            Me.ResourceKeyForText = "TextBienvenidoATorneRa"
            Me.WinPictureBoxLogo.ResourceKeyForImage = "imgLogoTortafen"
        Else
            Me.ResourceKeyForText = "TextBienvenidoACOAG"
            Me.WinPictureBoxLogo.ResourceKeyForImage = "imgLogoTortafen"
        End If
        Me.WinLabelUsuario.ResourceKeyForText = "TextUsuario"
        Me.WinLabelContrasena.ResourceKeyForText = "TextContrasena"
        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"
        Me.WinPictureBoxEncabezado.ResourceKeyForImage = "imgEncabezado"
    End Sub
#End Region

#Region "Miembros y propiedades"
    Private m_oMeFormAutenticacionCode As FormAutenticacionCode
    ''' <summary>
    ''' Cleared at the start of every Autenticado call, so a cancelled dialog never reports an
    ''' earlier success.
    ''' </summary>
    Private m_bAutenticado As Boolean

    Private m_sUsuario As String
    Private m_iIdDelegacion As Integer
    Private m_iIdEntidad As Integer
    Private m_sCodDelegacion As String
    ''' <summary>
    ''' Both delegation lists, like the other session fields, stay Nothing until a dialog has been
    ''' confirmed with OK.
    ''' </summary>
    Private m_iArrayCodigoDelegacionesConPermisos As ArrayList
    Private m_iArrayDelegacionesCodigoConPermisos As ArrayList
    ''' <summary>
    ''' The backing field is Shared, so InstanciaActiva is one untyped flag for every instance of
    ''' the form, not one per window.
    ''' </summary>
    Private Shared m_bInstanciaFormActiva As Boolean
    Property InstanciaActiva()
        Get
            Return m_bInstanciaFormActiva
        End Get
        Set(ByVal Value)
            m_bInstanciaFormActiva = Value
        End Set
    End Property
    ReadOnly Property Usuario() As String
        Get
            Return m_sUsuario
        End Get
    End Property
    ReadOnly Property Delegacion() As Integer
        Get
            Return m_iIdDelegacion
        End Get
    End Property
    ReadOnly Property DelegacionCodigo() As String
        Get
            Return m_sCodDelegacion
        End Get
    End Property
    ReadOnly Property IdEntidadUsuario() As Integer
        Get
            Return m_iIdEntidad
        End Get
    End Property
    ReadOnly Property CodigoDelegacionesConPermisos() As ArrayList
        Get
            Return m_iArrayCodigoDelegacionesConPermisos
        End Get
    End Property
    ReadOnly Property DelegacionesCodigoConPermisos() As ArrayList
        Get
            Return m_iArrayDelegacionesCodigoConPermisos
        End Get
    End Property
    Private m_sUsuarioClave As String
    ReadOnly Property UsuarioClave() As String
        Get
            Return m_sUsuarioClave
        End Get
    End Property
#End Region

#Region "Métodos"


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Verifica si el usuario ha sido autenticado correctamente.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function Autenticado(ByRef bCancel As Boolean) As Boolean

        Try

            m_bAutenticado = False

            ' ShowDialog blocks until the window closes; only the OK result copies data from the
            ' helper.
            If Me.ShowDialog() = DialogResult.OK Then

                ' The outcome comes from the Boolean the helper exposes as WinButtonAceptar_Click,
                ' not from the dialog result itself.
                m_bAutenticado = m_oMeFormAutenticacionCode.WinButtonAceptar_Click

                m_sUsuario = Me.TextUsuario.Text

                m_iIdDelegacion = m_oMeFormAutenticacionCode.m_iIdDelegacion
                m_iIdEntidad = m_oMeFormAutenticacionCode.m_iIdEntidad
                m_sCodDelegacion = m_oMeFormAutenticacionCode.m_sCodDelegacion
                m_iArrayCodigoDelegacionesConPermisos = m_oMeFormAutenticacionCode.m_iArrayCodigoDelegacionesConPermisos
                m_iArrayDelegacionesCodigoConPermisos = m_oMeFormAutenticacionCode.m_iArrayDelegacionesCodigoConPermisos
                ' The password is kept exactly as typed in the text box.
                m_sUsuarioClave = Me.TextContrasena.Text

            Else
                ' bCancel is only ever set to True here and never cleared, so the caller must pass
                ' it in as False.
                bCancel = True
            End If

            Return m_bAutenticado

        Catch ex As LogSavedException
            ' After either catch the function reaches its end without a Return, so it yields False
            ' and leaves bCancel unchanged. A LogSavedException shows its own message, while any
            ' other error is written to the remote log and shows only the default text.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Function

    ''' <summary>
    ''' Comprueba la caducidad de las contraseñas
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CompruebaCaducidadCertificado() As Integer

        Try
            ' The Integer comes unchanged from the helper.
            Return m_oMeFormAutenticacionCode.CompruebaCaducidadCertificado()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Any other exception is logged remotely first, so every failure leaves this method as
            ' a LogSavedException.
            Throw New LogSavedException


        Finally

        End Try

    End Function

#End Region


End Class
