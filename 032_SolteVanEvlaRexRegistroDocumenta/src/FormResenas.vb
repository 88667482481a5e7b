' Dialog for entering a reseña on one document of an expediente. It stores the expediente id, the
' document id and the colegiados table it is given, and hands loading, saving and language changes
' to a FormResenasCode instance. Each public and event method catches its own errors and shows
' them in a message instead of propagating them. Only errors not already logged are sent to the
' remote log first.
Imports System.Windows.Forms
Imports Gui.Forms
Imports Generic
Imports Generic.Resources

Public Class FormResenas
    Implements IResourceKeys

#Region "Objetos y Variables"

    Friend WithEvents m_oFormCode As FormResenasCode
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private m_dTableColegiados As DataTable

#End Region

#Region "Propiedades"

    Friend ReadOnly Property IdExpediente() As Integer
        Get
            Return Me.m_iIdExpediente
        End Get
    End Property

    Friend ReadOnly Property IdDocumento() As Integer
        Get
            Return Me.m_iIdDocumento
        End Get
    End Property

    ''' <summary>
    ''' Returns the same DataTable object the constructor received, so changes made through it are
    ''' seen by the code that opened the form.
    ''' </summary>
    Friend ReadOnly Property dTableColegiados() As DataTable
        Get
            Return Me.m_dTableColegiados
        End Get
    End Property

#End Region

#Region "Constructor"

    Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef dTableColegiados As DataTable)

        MyBase.New()

        ' The code-behind object is created before the ids are stored and before
        ' InitializeComponent. Anything its constructor reads from the form therefore sees both
        ' ids as 0 and no controls yet.
        Me.m_oFormCode = New FormResenasCode(Me)

        Me.m_iIdExpediente = iIdExpediente
        Me.m_iIdDocumento = iIdDocumento
        Me.m_dTableColegiados = dTableColegiados

        'Llamada requerida por el Diseñador de Windows Forms
        InitializeComponent()

        'Establece las cadenas del formulario en los controles visuales asignando las
        'claves contenidas en el archivo de recursos.
        SetResourceKeys()

    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Delegates to the base form and turns any failure into an error message instead of an
    ''' exception.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        Try
            MyBase.ChangeDisplayMode(iMode)

        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Binds the accept button and the explanatory label to resource keys. The constructor calls it
    ''' after InitializeComponent so that both controls already exist.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements Resources.IResourceKeys.SetResourceKeys
        Me.buttonGuardar.ResourceKeyForText = "TextAceptar"
        Me.labelResena.ResourceKeyForText = "TextExplicacionResena"
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)

        Try

            ' The base form updates its own controls first; the code-behind then refreshes its
            ' language-dependent content.
            MyBase.ChangeLanguage(oMultiLanguage)

            Me.m_oFormCode.ChangeLanguage(oMultiLanguage)

        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Métodos de Eventos"

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' All loading work is done by FormResenasCode.Form_Load; this handler only reports its
            ' errors.
            Me.m_oFormCode.Form_Load()

        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            ' Saving is done by FormResenasCode; a failure shows an error and leaves the dialog
            ' open.
            Me.m_oFormCode.buttonGuardar_Click()

        Catch ex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region


End Class
