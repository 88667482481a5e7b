' Holds the data of one minuta for a form that edits its anticipos: an id, number and status that
' are fixed at construction, plus a read-write anticipos amount. A FormAnticiposCode helper,
' created in the constructor with a reference to this form, receives the work of the load, grid
' row insertion, save, cancel and language change events. Every delegating handler uses the same
' error pattern. A LogSavedException shows the default error with its own message, and any other
' exception is first saved to the remote log file and then shown as the default error without
' detail.
#Region "Imports"
Imports Generic.Log.Client
Imports Gui.Forms

Imports Generic.Resources
#End Region

''' <summary>
''' Implements IResourceKeys through SetResourceKeys, which assigns resource keys to the label and
''' both buttons.
''' </summary>
Public Class FormAnticipos
    Implements Generic.Resources.IResourceKeys

#Region "Variables Globales"
    '********************************************************************************
    ' Propiedad
    '********************************************************************************
    Friend WithEvents m_oFormCode As FormAnticiposCode
    ''' <summary>
    ''' Filled from the constructor's iIdMinuta argument, so the minuta id is exposed under the name
    ''' IdResumen.
    ''' </summary>
    Private m_iIdResumen As Integer
    Private m_sMinutaNum As String
    Private m_sMinutaEstatus As String
    ''' <summary>
    ''' Not assigned anywhere in this class except through the ImporteAnticipos setter, so it holds
    ''' 0 until other code writes it.
    ''' </summary>
    Private m_dImporteAnticipos As Double
#End Region

#Region "Propiedades"
    Friend ReadOnly Property IdResumen() As Integer
        Get
            Return m_iIdResumen
        End Get
    End Property

    Friend ReadOnly Property MinutaNum() As String
        Get
            Return m_sMinutaNum
        End Get
    End Property

    Friend ReadOnly Property MinutaEstatus() As String
        Get
            Return m_sMinutaEstatus
        End Get
    End Property

    ''' <summary>
    ''' The only writable property here; the helper or the caller of the form can store the
    ''' anticipos total through it.
    ''' </summary>
    Friend Property ImporteAnticipos() As Double
        Get
            ImporteAnticipos = m_dImporteAnticipos
        End Get
        Set(ByVal Value As Double)
            m_dImporteAnticipos = Value
        End Set
    End Property
#End Region

#Region "Constructor"
    '*********************************************************************************
    ' Sub . . . . . .: New
    ' Description . .: Llama al constructor de la clase base y al inicializador del
    '                  diseñador
    ' Parameters  . .: iIdMinuta, sMinutaNum, sMinutaEstatus: datos de la minuta
    '*********************************************************************************
    Public Sub New(ByVal iIdMinuta As Integer, ByVal sMinutaNum As String, ByVal sMinutaEstatus As String)
        MyBase.New()
        ' The helper is built before InitializeComponent and before any Load event, so it already
        ' exists when the handlers below call it.
        m_oFormCode = New FormAnticiposCode(Me)
        m_iIdResumen = iIdMinuta
        m_sMinutaNum = sMinutaNum
        m_sMinutaEstatus = sMinutaEstatus

        ' InitializeComponent is required by the Windows Form Designer
        InitializeComponent()
        ' Must run after InitializeComponent, because it sets properties on designer-created
        ' controls that are Nothing before that call.
        SetResourceKeys()
    End Sub
#End Region

#Region "Sobrecargas"
    '*********************************************************************************
    ' Sub . . . . . .: ChangeDisplayMode
    ' Description . .: Configura el modo de la aplicación
    ' Parameters  . .: iMode: Modo de visualización
    '*********************************************************************************
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        ' The base class reconfigures the controls for the new display mode; failures are reported
        ' with the shared error pattern instead of being propagated to the caller.
        Try
            ' Llama a la clase base para que configure los controles.
            MyBase.ChangeDisplayMode(iMode)

        Catch oError As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oError.Message)
        Catch oError As Exception
            ' Guarda el error en el Log
            LogClient.SaveErrorInRemoteLogFile(oError)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Métodos"
    '*********************************************************************************
    ' Sub . . . . . .: SetResourceKeys
    '*********************************************************************************
    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' The key includes the trailing colon and is passed exactly as written.
        labelNumMinuta.ResourceKeyForText = "TextMinuta:"
        buttonCancelar.ResourceKeyForText = "TextCancelar"
        buttonGuardar.ResourceKeyForText = "TextGuardar"
    End Sub
#End Region

#Region "Overrides"
    '*********************************************************************************
    ' Sub . . . . . .: ChangeLanguage
    ' Description . .: Establece el nuevo string de recurso y establece el idioma
    '*********************************************************************************
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' The base class changes its language first, then the helper applies the same
            ' ResourcesPool to whatever it manages.
            MyBase.ChangeLanguage(oMultiLanguage)
            ' Cambia el lenguaje
            m_oFormCode.ChangeLanguage(oMultiLanguage)
        Catch oError As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oError.Message)
        Catch oError As Exception
            ' Guarda el error en el Log
            LogClient.SaveErrorInRemoteLogFile(oError)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Eventos"
    '*********************************************************************************
    ' Sub . . . . . .: FormCobro_Load
    ' Description . .: Inicializa el formulario
    ' Parameters  . .: sender            : control que produce el evento
    '                  e   (EventArgs)   : argumentos del evento
    '*********************************************************************************
    Private Sub FormCobro_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Inicializa
            m_oFormCode.Form_Load()

        Catch oError As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oError.Message)
        Catch oError As Exception
            ' Guarda el error en el Log
            LogClient.SaveErrorInRemoteLogFile(oError)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Declared Friend rather than Private. It forwards sender and the GridRowEventArgs unchanged,
    ''' so the helper works on the same event arguments the grid raised.
    ''' </summary>
    Friend Sub GridAnticipos_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridAnticipos.RowInserting
        Try
            m_oFormCode.GridAnticipos_RowInserting(sender, e)

        Catch oError As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oError.Message)
        Catch oError As Exception
            ' Guarda el error en el Log
            LogClient.SaveErrorInRemoteLogFile(oError)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            ' Saving is entirely inside the helper; an exception there is reported here and the
            ' form stays open unless the helper closed it first.
            m_oFormCode.buttonGuardar_Click()

        Catch oError As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oError.Message)
        Catch oError As Exception
            ' Guarda el error en el Log
            LogClient.SaveErrorInRemoteLogFile(oError)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' Like saving, the cancel logic lives in the helper, and this handler only adds error
            ' reporting around the call.
            m_oFormCode.buttonCancelar_Click()
        Catch oError As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oError.Message)
        Catch oError As Exception
            ' Guarda el error en el Log
            LogClient.SaveErrorInRemoteLogFile(oError)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region


 End Class
