' Shows a web page in a Windows form. The URL given to the constructor is kept, used as the window
' title, and opened in the embedded browser when the form loads. Navigate sends the same browser
' to another address afterwards. Both constructors run the designer setup and register the
' "TextVisorWeb" text key before setting the form identifier. Every entry point shows a
' LogSavedException's message, or logs any other exception remotely and shows the default error.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Log
Imports Generic.Security
Imports Generic.UtilityForms
Imports System.Windows.Forms
Imports Generic.Lang
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Log.Client

Public Class FormVisorWeb

    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' URL from the second constructor; it stays Nothing with the parameterless constructor, so
    ''' Load then opens nothing.
    ''' </summary>
    Private m_sURL As String
#Region "Constructores"
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        SetResourceKeys()

        ' Without a URL every instance gets the same fixed identifier.
        m_sFormId = "ExploradorWeb"

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Comportamiento estándar de un formuladio en que se llaman las funciones
    ''' de inicio para multiidioma.
    ''' </summary>
    ''' <remarks>   
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal sURL As String)
        MyBase.New()

        m_sURL = sURL

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        SetResourceKeys()

        ' The identifier includes the URL, so forms opened on different addresses differ: sURL
        ' "abc" gives "ExploradorWebabc".
        m_sFormId = "ExploradorWeb" & sURL

    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Establece las claves de texto de los controles del formulario
    ''' </summary>
    ''' <remarks>   
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextVisorWeb"

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Popula los controles del form con el texto adecuado al lenguaje activo 
    ''' </summary>
    ''' <remarks>   
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try
            ' The title is set to the URL before the base language change runs.
            Me.Text = m_sURL

            MyBase.ChangeLanguage(oMultiLanguage)

        Catch oExceptionLg As Generic.Log.LogSavedException
            ' A LogSavedException is only displayed here, not logged again.
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oExceptionLg.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub FormVisorWeb_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' VB string comparison treats Nothing as "", so this skips both an empty URL and the
            ' parameterless constructor.
            If m_sURL <> "" Then
                Me.Text = m_sURL
                WinWebBrowser1.Navigate(m_sURL)
            End If
        Catch oExceptionLg As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oExceptionLg.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Changes the browser's address only; the window title keeps the URL given at construction.
    ''' </summary>
    Public Sub Navigate(ByVal sUrl As String)
        Try
            Me.WinWebBrowser1.Navigate(sUrl)
        Catch oExceptionLg As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oExceptionLg.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
