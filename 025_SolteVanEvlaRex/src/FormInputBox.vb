' Shows a dialog that asks one question and returns the typed answer through Respuesta and the
' form's DialogResult. Button clicks are forwarded to a FormInputBoxCode instance created with the
' form, which copies the text and closes the form, while this form only catches and shows the
' errors. Callers set the question, title key, password mask, length limit and width, and may
' preset Respuesta as the starting text. They then show the form and read DialogResult and
' Respuesta afterwards.
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms

Public Class FormInputBox
    Inherits WinForm
    Implements IResourceKeys

#Region "Variables privadas"
    ''' <summary>
    ''' Created as a field initializer, so it runs before the constructor body, and its constructor
    ''' already sets DialogResult to Cancel; that stays the result unless the accept button is used.
    ''' </summary>
    Private m_oMeFormInputBoxCode As New FormInputBoxCode(Me)
    ''' <summary>
    ''' Holds the preset text shown on load and, after accept, the text typed; on cancel it keeps
    ''' whatever was preset, so a preset of "abc" is still "abc" afterwards.
    ''' </summary>
    Private m_sRespuesta As String

#End Region 'Variables privadas

#Region "Constructores"
    Public Sub New()

        'Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Resource keys are assigned after InitializeComponent because the controls they target
        ' must exist first.
        SetResourceKeys()
        ChangeColor()

    End Sub


#End Region 'Constructores

#Region " Windows Form Designer generated code "

    Public Overridable Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        ' The default title key applies only while no key is set, and VB treats Nothing as equal
        ' to "" here, so an unset key counts as empty. This is what lets ResourceKeyForTitle call
        ' this method again without its key being replaced.
        If ResourceKeyForText = "" Then
            ResourceKeyForText = "TextInputBox"
        End If

        WinPictureBoxEncabezado.ResourceKeyForImage = "imgEncabezado"

        WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        WinButtonCancelar.ResourceKeyForText = "TextCancel"
    End Sub

    ''' <summary>
    ''' Exceptions already logged arrive as LogSavedException and only their message is shown; any
    ''' other exception is logged remotely here first and then a generic error is shown, so each
    ''' error is logged once. Overridable, unlike the cancel handler, so a derived form can replace
    ''' the accept behaviour.
    ''' </summary>
    Protected Overridable Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            m_oMeFormInputBoxCode.WinButtonAceptar_Click()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormInputBoxCode.WinButtonCancelar_Click()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region 'Windows Form Designer generated code

#Region "Propiedades"
    ''' <summary>
    ''' Shared, so every FormInputBox instance reads and writes this same flag through
    ''' FormularioActivo.
    ''' </summary>
    Private Shared m_bFormularioActivo As Boolean
    Public Property FormularioActivo() As Boolean
        Set(ByVal Value As Boolean)
            Try
                m_bFormularioActivo = Value

            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Set

        Get
            ' If the Try block fails, the error is shown and the getter ends without reaching
            ' Return, so it yields False; the other getters below fall back to their type's
            ' default in the same way.
            Try
                Return m_bFormularioActivo

            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property


    Public Property Respuesta() As String
        Get
            Try
                Return m_sRespuesta

            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                m_sRespuesta = Value

            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    Public WriteOnly Property ResourceKeyForQuestion() As String
        Set(ByVal Value As String)
            Try
                WinLabelPregunta.ResourceKeyForText = Value

            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    Public WriteOnly Property ResourceKeyForTitle() As String
        Set(ByVal Value As String)
            Try
                ' The key is stored before SetResourceKeys runs, so that method sees a non-empty
                ' key and keeps it; passing an empty value makes it fall back to "TextInputBox".
                ResourceKeyForText = Value
                SetResourceKeys()

            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    Public Property IsPassword() As Boolean
        Get
            ' Reports True only when the mask character is exactly "*"; any other mask set
            ' elsewhere reads as False.
            Return TextBoxRespuesta.PasswordChar = "*"
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                TextBoxRespuesta.PasswordChar = "*"
            Else
                TextBoxRespuesta.PasswordChar = ""
            End If
        End Set
    End Property

    Public WriteOnly Property QuestionText() As String
        Set(ByVal Value As String)
            ' Sets the label text directly, while ResourceKeyForQuestion sets a resource key on
            ' the same label.
            WinLabelPregunta.Text = Value
        End Set
    End Property

    Public Property MaxLength() As Integer
        Get
            Try
                ' Passes through to the text box limit, which also caps what the accept button can
                ' copy into Respuesta.
                Return TextBoxRespuesta.MaxLength

            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Try
                TextBoxRespuesta.MaxLength = Value

            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Set
    End Property

    Public Property FormWidth() As Integer
        Get
            Try
                Return Me.Width

            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Try
                Me.Width = Value

            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As System.Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Set
    End Property
#End Region 'Propiedades

    Private Sub FormInputBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Prefills the box only when Respuesta was set before the form loaded; if it is left as
        ' Nothing, the box keeps its designer text.
        If m_sRespuesta IsNot Nothing Then
            TextBoxRespuesta.Text = m_sRespuesta
        End If
    End Sub
End Class
