' Code-behind for a bank-accounts window that holds an entity number and id and sends every load,
' grid, radio-button and button event to a FormCuentasBancariasCode instance that receives this
' form. Each handler wraps its call in the same pair of catches. A LogSavedException shows its own
' message, and any other exception is sent to the remote log before a generic error is shown.
' Nothing escapes to Windows Forms.
Imports System.Windows.Forms
Imports Generic
Imports Generic.Exceptions
Imports Generic.Log.Client
Imports Generic.Log
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Resources

Partial Public Class FormCuentasBancarias
    Implements IResourceKeys

    ''' <summary>
    ''' Created in both constructors before InitializeComponent, so any event raised while the
    ''' designer code sets up controls finds it already assigned.
    ''' </summary>
    Friend WithEvents m_oFormCode As FormCuentasBancariasCode
    ''' <summary>
    ''' Despite its prefix this holds an Integer, filled by parsing the constructor's sEntidad
    ''' string.
    ''' </summary>
    Private m_sEntidad As Integer
    Private m_iIdEntidad As Integer
    Private m_blanzarEvento As Boolean

    Friend Property Entidad() As Integer
        Get
            Return m_sEntidad
        End Get
        Set(ByVal Value As Integer)
            m_sEntidad = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the Integer field m_iIdEntidad through a String-typed property, relying on implicit
    ''' conversion in both directions.
    ''' </summary>
    Friend Property IdEntidad() As String
        Get
            Return m_iIdEntidad
        End Get
        Set(ByVal Value As String)
            m_iIdEntidad = Value
        End Set
    End Property

    ''' <summary>
    ''' Leaves both entity fields at zero and, unlike the other constructor, does not call
    ''' SetResourceKeys.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'Este llamada es exigida por el Diseñador de Windows Forms.
        m_oFormCode = New FormCuentasBancariasCode(Me)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Assigns resource keys rather than literal text to the form title, the entity label, both
    ''' radio buttons and both buttons.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            Me.ResourceKeyForText = "TextCuentas"
            Me.labelEntidad.ResourceKeyForText = "TextDocumento"
            Me.radioShowCurrent.ResourceKeyForText = "TextShowCurrent"
            Me.radioShowDeleted.ResourceKeyForText = "TextShowDeleted"
            Me.btSave.ResourceKeyForText = "TextGuardarCambios"
            Me.btCancel.ResourceKeyForText = "TextCancelar"
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The code object updates its own language-dependent content before the base class applies the
    ''' new language.
    ''' </summary>
    Public Overrides Sub ChangeLanguage( _
        ByVal oMultiLanguage As ResourcesPool)
        Try
            m_oFormCode.ChangeLanguage(oMultiLanguage)
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Parses the entity string before InitializeComponent, so the values are set before the Load
    ''' handler reads them through m_oFormCode.
    ''' </summary>
    Public Sub New(ByVal iIdEntidad As Integer, ByVal sEntidad As String)
        MyBase.New()
        m_oFormCode = New FormCuentasBancariasCode(Me)
        Try
            m_iIdEntidad = iIdEntidad
            ' If parsing fails, TryParse leaves zero, so "ABC" gives Entidad 0; the Boolean result
            ' is ignored and nothing is reported.
            Integer.TryParse(sEntidad, m_sEntidad)
            InitializeComponent()
            ' Runs only after InitializeComponent has created the controls whose keys it sets.
            SetResourceKeys()
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Load setup is done in the code object; any failure is shown to the user and the form still
    ''' opens.
    ''' </summary>
    Private Sub FormCobro_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oFormCode.Form_Load()
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the grid's own sender and row arguments on, so the code object can inspect or change
    ''' the row being inserted.
    ''' </summary>
    Friend Sub GridCuentasBancarias_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridCuentasBancarias.RowInserting
        Try
            m_oFormCode.GridCuentasBancarias_RowInserting(sender, e)
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause and makes the same call as btSave_Click.
    ''' </summary>
    Private Sub buttonGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormCode.buttonGuardar_Click()
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause and makes the same call as btCancel_Click.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFormCode.buttonCancelar_Click()
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when this radio becomes checked and when it becomes unchecked, so
    ''' checkedChanged runs on every change of its state.
    ''' </summary>
    Private Sub radioShowDeleted_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioShowDeleted.CheckedChanged
        Try
            m_oFormCode.checkedChanged()
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the grid event arguments on when the editing control of the current cell loses focus.
    ''' </summary>
    Private Sub GridCuentasBancarias_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles GridCuentasBancarias.CurrentCellControlLostFocus
        Try
            m_oFormCode.CurrentCellControlLostFocus(sender, e)
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Try
            m_oFormCode.buttonCancelar_Click()
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Saving goes through the code object, so a failed save shows an error and leaves the form
    ''' open.
    ''' </summary>
    Private Sub btSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSave.Click
        Try
            m_oFormCode.buttonGuardar_Click()
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch oException As Exception
            LogClient.SaveErrorInRemoteLogFile(oException)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
