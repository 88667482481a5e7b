' Windows form for managing summaries, where the form class is a thin shell over a
' FormGestionResumenesCode helper. The constructors store the incoming filters (collegiate id,
' collection/payment type, settlement number and status), build the designer controls and assign
' resource keys. The helper owns the data and the logic: the form exposes its DataSet and context
' menu, and each control event is forwarded to one of its methods. Every event handler uses the
' same two-branch catch, so no exception leaves the form.
Imports Generic
Imports Generic.Resources
Imports Generic.Log.Client
Imports Gui.Forms
Imports Gui

Partial Public Class FormGestionResumenes
    Inherits WinForm
    Implements IResourceKeys, Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' Declared WithEvents so the Handles m_oFormCode.FormShow clause follows whatever instance is
    ''' currently assigned; each reassignment in the constructors and Init re-wires that handler to
    ''' the new helper.
    ''' </summary>
    Friend WithEvents m_oFormCode As FormGestionResumenesCode
    Private m_WinXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Set once by Init. The overloads pass -1 here or in m_iTipoCobroPago when the caller gives no
    ''' value, and an empty string for the text fields.
    ''' </summary>
    Private m_iIdcolegiado As Integer
    Private m_iTipoCobroPago As Integer
    Private m_sNumLiquidacion As String
    Private m_sEstatusLiquidacion As String

    Friend ReadOnly Property IdColegiado() As Integer
        Get
            Return m_iIdcolegiado
        End Get
    End Property

    Friend ReadOnly Property iTipoCobroPago() As Integer
        Get
            Return m_iTipoCobroPago
        End Get
    End Property

    ''' <summary>
    ''' Reads the helper's m_dSetResumenes field directly, so callers see the helper's current
    ''' DataSet and not a copy held by the form.
    ''' </summary>
    ReadOnly Property dSetResumenes() As DataSet
        Get
            Return Me.m_oFormCode.m_dSetResumenes
        End Get
    End Property

    Friend ReadOnly Property sNumLiquidacion() As String

        Get
            Return m_sNumLiquidacion
        End Get
    End Property
    Friend ReadOnly Property EstatusLiquidacion() As String
        Get
            Return m_sEstatusLiquidacion
        End Get
    End Property

    ''' <summary>
    ''' Shared by every constructor. The helper is created before InitializeComponent, and
    ''' SetResourceKeys runs after it, because the labels and checkboxes it sets only exist once the
    ''' designer code has built them.
    ''' </summary>
    Private Sub Init(ByVal iIdColegiado As Integer, ByVal iTipoCobroPago As Integer, ByVal sNumLiquidacion As String, ByVal sEstatusLiquidacion As String)

        Try
            m_iIdcolegiado = iIdColegiado
            m_iTipoCobroPago = iTipoCobroPago
            m_sNumLiquidacion = sNumLiquidacion
            m_sEstatusLiquidacion = sEstatusLiquidacion

            m_oFormCode = New FormGestionResumenesCode(Me)

            Me.InitializeComponent()

            SetResourceKeys()
            ' The key concatenates without separators. For example, id 123 and number "A7" give
            ' "Gestion Liquidacion123A7", and the parameterless constructor gives "Gestion
            ' Liquidacion-1". A Nothing number would throw here, fall to the general catch, and
            ' leave FormId unset.
            Me.FormId = "Gestion Liquidacion" & iIdColegiado.ToString() & sNumLiquidacion.ToString()

        Catch ex As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Public Sub New()

        MyBase.new()
        m_oFormCode = New FormGestionResumenesCode(Me)

        ' Calls Init with -1 and empty strings, so every field stays at its "not supplied" value.
        Init(-1, -1, "", "")

    End Sub

    Public Sub New(ByVal iIdColegiado As Integer)

        MyBase.new()
        m_oFormCode = New FormGestionResumenesCode(Me)

        Init(iIdColegiado, -1, "", "")

    End Sub

    Public Sub New(ByVal iIdColegiado As Integer, ByVal iTipoCobroPago As Integer)

        MyBase.new()
        m_oFormCode = New FormGestionResumenesCode(Me)

        Init(iIdColegiado, iTipoCobroPago, "", "")

    End Sub

    Public Sub New(ByVal iIdColegiado As Integer, ByVal sNumLiquidacion As String, ByVal sEstatusLiquidacion As String)

        MyBase.new()
        m_oFormCode = New FormGestionResumenesCode(Me)

        ' Only this overload and the next take a settlement number. This one also takes the
        ' status, and both leave the collection/payment type at -1.
        Init(iIdColegiado, -1, sNumLiquidacion, sEstatusLiquidacion)

    End Sub

    Public Sub New(ByVal iIdColegiado As Integer, ByVal sNumLiquidacion As String)

        MyBase.new()
        m_oFormCode = New FormGestionResumenesCode(Me)

        Init(iIdColegiado, -1, sNumLiquidacion, "")

    End Sub
    ''' <summary>
    ''' The context menu is built and owned by the helper. The form only passes it through to
    ''' satisfy IContextMenuProvider.
    ''' </summary>
    ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_oFormCode.WinContextMenu
        End Get
    End Property

    ''' <summary>
    ''' Adds only the standard error handling around the base display-mode switch.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As DisplayModes)

        Try
            MyBase.ChangeDisplayMode(iMode)

        Catch ex As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Assigns keys rather than text. The WinForm base resolves them into captions, which lets a
    ''' later language change relabel the controls.
    ''' </summary>
    Friend Sub SetResourceKeys()

        Me.ResourceKeyForText = "TextMenuGestionEconomicaGestionResumenes"
        Me.labelEntidad.ResourceKeyForText = "TextNumColegiado"
        Me.LabelLiquidacionNum.ResourceKeyForText = "TextResumenNum"
        Me.labelEstatus.ResourceKeyForText = "TextEstatus"
        Me.checkboxFechas.ResourceKeyForText = "TextIncluirFechasBusqueda"
        Me.CheckBoxDomiciliado.ResourceKeyForText = "TextDomiciliado"

        Me.radioCobrar.ResourceKeyForText = "TextaCobrar"
        Me.radioTransferir.ResourceKeyForText = "TextaTransferir"
        Me.labelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        Me.labelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        CheckBoxNumFactura.ResourceKeyForText = "TextBuscarPorNumFactura"
    End Sub

    ''' <summary>
    ''' Explicit interface implementation that forwards to the Friend method, so the helper and Init
    ''' can call SetResourceKeys directly.
    ''' </summary>
    Private Sub IResourceKeys_SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        Me.SetResourceKeys()

    End Sub

    ''' <summary>
    ''' The base form relabels its own controls first, and then the helper updates whatever it built
    ''' itself, such as its context menu.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)

        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            m_oFormCode.ChangeLanguage(oMultiLanguage)
        Catch ex As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Raised by the helper when it needs to open another form. The form and its flag are passed
    ''' unchanged to the inherited OnFormShow.
    ''' </summary>
    Private Sub m_oFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormCode.FormShow

        Try
            OnFormShow(frm, bTieneHijos)

        Catch ex As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Bound to the form's Load through Handles, not through its name. All load-time data work
    ''' happens in the helper's Form_Load.
    ''' </summary>
    Private Sub FormGeneracionAutomaticaResumenes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            m_oFormCode.Form_Load()

        Catch ex As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Forwards each status selection change to the helper.
    ''' </summary>
    Private Sub comboEstatus_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboEstatus.SelectedValueChanged

        Try
            m_oFormCode.comboEstatus_SelectedValueChanged()

        Catch ex As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' The helper gets the sender and the key arguments, so it can inspect the key pressed and set
    ''' Handled or SuppressKeyPress.
    ''' </summary>
    Private Sub textboxNumLiquidacion_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxNumLiquidacion.KeyDown

        Try
            m_oFormCode.textboxNumliq_KeyDown(sender, e)

        Catch ex As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub textboxColegiado_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxColegiado.KeyDown

        Try
            m_oFormCode.textboxColegiado_KeyDown(sender, e)

        Catch ex As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Forwards every edit of the settlement number to the helper with its original arguments,
    ''' wrapped in the same error handling as the other events.
    ''' </summary>
    Private Sub textboxNumLiquidacion_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles textboxNumLiquidacion.TextChanged
        Try
            m_oFormCode.textboxNumLiquidacion_TextChanged(sender, e)

        Catch ex As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

End Class
