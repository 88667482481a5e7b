' A form that shows a summary of an expediente's technical data, with buttons to move to the
' previous or next expediente. The constructor stores the expediente id and code, builds the
' controls, assigns resource keys and then creates FormExpedienteResumenDatosTecnicosCode with a
' reference to the form. Loading and both buttons forward to that helper. Each event handler
' catches its own errors: a LogSavedException has its message shown, and anything else is logged
' remotely first and then reported with a generic error.
Option Strict On
Option Explicit On 

Imports Generic
Imports Generic.Resources
Imports Generic.Log.Client.LogClient
Imports Generic.Log
Imports Gui
Imports Gui.Forms
Imports Gui.FormsC

Public Class FormExpedienteResumenDatosTecnicos
    Implements IResourceKeys

#Region "Fields"
    Private m_iIdExpediente As Integer
    Private m_sExpedienteCodigo As String
    Private m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' Helper holding the form's logic; created last in the constructor and used by Load and both
    ''' navigation buttons.
    ''' </summary>
    Friend FormExpedienteResumenDatosTecnicosCode As FormExpedienteResumenDatosTecnicosCode

#End Region

#Region "Properties"

    Friend Property IdExpediente() As Integer
        Get
            Return Me.m_iIdExpediente
        End Get
        Set(ByVal value As Integer)
            Me.m_iIdExpediente = value
        End Set
    End Property

    Friend Property ExpedienteCodigo() As String
        Get
            Return Me.m_sExpedienteCodigo
        End Get
        Set(ByVal value As String)
            Me.m_sExpedienteCodigo = value
        End Set
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Id and code are stored before InitializeComponent, and the helper is created after
    ''' SetResourceKeys, so it receives a form whose controls and keys are already set.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal sCodigoExpediente As String)
        Me.m_iIdExpediente = iIdExpediente
        Me.m_sExpedienteCodigo = sCodigoExpediente
        Me.InitializeComponent()

        Me.SetResourceKeys()

        Me.FormExpedienteResumenDatosTecnicosCode = New FormExpedienteResumenDatosTecnicosCode(Me)
    End Sub

#End Region

#Region "Methods"

#Region "Form Initialize Components"

    ''' <summary>
    ''' Cambia la descripcion del formulario, por el idioma pasado por parámetro.
    ''' </summary>
    ''' <param name="oMultiLanguage">Objeto que contiene las cadenas para los diferentes idiomas</param>
    ''' <remarks>El tratamiento del idioma actual del usuario de la aplicación se hará mediante
    ''' la propiedad estática ResourcesPool.ActualLanguage.</remarks>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            ' In VB, comparing with "" also treats a Nothing code as empty; with code A-15 the
            ' title becomes the TextResumenDatosTecnicos text, a space and A-15.
            If Me.ExpedienteCodigo <> "" Then
                Me.Text = ResourcesPool.GetString("TextResumenDatosTecnicos") + " " + Me.ExpedienteCodigo
            Else
                Me.Text = ResourcesPool.GetString("TextResumenDatosTecnicos")
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Asigna las keys del archivo de recursos a los WinControls
    ''' </summary>
    Private Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        ' The title key is the same one ChangeLanguage reads directly before adding the expediente
        ' code.
        Me.ResourceKeyForText = "TextResumenDatosTecnicos"
        Me.buttonNext.ResourceKeyForText = "TextExpedienteSiguiente"
        Me.buttonPrev.ResourceKeyForText = "TextExpedienteAnterior"

    End Sub


#End Region

#Region "Events"

    Private Sub FormExpedienteResumenDatosTecnicos_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.FormExpedienteResumenDatosTecnicosCode.Form_Load()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Navigation errors are shown here instead of propagating, so a failed move leaves the form
    ''' open.
    ''' </summary>
    Private Sub buttonPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonPrev.Click
        Try
            Me.FormExpedienteResumenDatosTecnicosCode.PreviousExpediente()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonNext.Click
        Try
            Me.FormExpedienteResumenDatosTecnicosCode.NextExpediente()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region


#End Region

End Class
