' Provides a Windows Forms screen for endorsing documents of a case file, either one document or a
' batch passed in as a DataSet. The form holds no logic of its own. Each constructor builds a
' FormVisadoCode helper from itself and its arguments. Every button, tree event, context-menu
' request and language change is then forwarded to that helper. Each forwarded call is wrapped so
' that an exception is written to the remote log and a generic error message is shown instead of
' propagating.
Imports vb = Microsoft.VisualBasic

Imports Generic.ServiceComponents
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Resources

Imports Generic.UtilityForms

Public Class FormVisado
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' Assigned only in the constructors; if construction fails before it is created, later
    ''' forwards raise exceptions that their own Catch blocks log and report.
    ''' </summary>
    Private m_frmCode As FormVisadoCode


#Region "Constructor"

    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bVisar As Boolean)
        MyBase.New()

        Try
            'Llamada requerida por el Diseñador de Windows Forms.
            InitializeComponent()
            ' Created after InitializeComponent so the helper sees the designer controls, and
            ' before SetResourceKeys, which delegates to this field.
            m_frmCode = New FormVisadoCode(Me, iIdExpediente, iIdDocumento, bVisar)

            'Inicializamos los recursos
            SetResourceKeys()

            ' Identifies the window per case and document, e.g. case 12 and document 7 give
            ' "Visar12,7".
            FormId = "Visar" & iIdExpediente & "," & iIdDocumento

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as the short overload, but also hands the helper the document title, format,
    ''' title type and processing office.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sTituloDocumento As String, ByVal bVisar As Boolean, ByVal iIdFormato As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos, ByVal iIdTipoTituloDocumento As Integer, ByVal iIdDelegacionTramite As Integer)
        MyBase.New()

        Try
            'Llamada requerida por el Diseñador de Windows Forms.
            InitializeComponent()
            m_frmCode = New FormVisadoCode(Me, iIdExpediente, iIdDocumento, sTituloDocumento, bVisar, iIdFormato, iIdTipoTituloDocumento, iIdDelegacionTramite)

            'Inicializamos los recursos
            SetResourceKeys()

            FormId = "Visar" & iIdExpediente & "," & iIdDocumento

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    'Constructor de visado masivo
    Public Sub New(ByVal dSetDocumentosAVisar As DataSet, ByVal bVisar As Boolean)
        ' Batch mode has no single document, so the form uses the fixed identifier "VisarMasivo".
        MyBase.New()

        Try
            'Llamada requerida por el Diseñador de Windows Forms.
            InitializeComponent()
            m_frmCode = New FormVisadoCode(Me, dSetDocumentosAVisar, bVisar)

            'Inicializamos los recursos
            SetResourceKeys()

            FormId = "VisarMasivo"

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region "Inicialización de claves de recurso"

    ''' <summary>
    ''' Inicializa las claves de recursos de los diferentes controles que lo requieran
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            m_frmCode.SetResourceKeys()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Botones"

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            m_frmCode.buttonAceptar_Click()
        Catch ex As Generic.ServiceComponents.BusinessException
            ' A business rule failure on accept is shown as the documentary integrity check
            ' message and, unlike other errors, is not sent to the remote log.
            WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorComprobacionIntegridadDocumental"))
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            m_frmCode.buttonCancelar_Click()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Comboboxes"

    ''' <summary>
    ''' AfterSelect fires for keyboard as well as mouse selection, and both reach the helper's click
    ''' handler.
    ''' </summary>
    Private Sub treeTiposVisadoMotivo_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeTiposVisadoMotivo.AfterSelect
        Try
            m_frmCode.treeTiposVisadoMotivo_Click()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Otros métodos"

    ''' <summary>
    ''' WinContextMenu
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Try
                ' If the helper throws, the getter logs the error, shows a message and falls
                ' through, so the property returns Nothing.
                Return m_frmCode.WinContextMenu
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
    End Property

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The base form switches its language before the helper updates the controls it
            ' manages.
            MyBase.ChangeLanguage(oMultiLanguage)
            m_frmCode.ChangeLanguage()
        Catch ex As Generic.Log.LogSavedException
            ' An exception that has already been logged shows its message and is not logged again.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Cuando se carga el formulario"

    ''' <summary>
    ''' Nothing runs on load; all setup happens in the constructors.
    ''' </summary>
    Private Sub FormVisado_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

#End Region


End Class
