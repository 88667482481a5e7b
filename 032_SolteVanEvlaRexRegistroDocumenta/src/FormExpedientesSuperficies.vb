' Implements the window that shows and edits the surface data of one file (expediente), identified
' by an integer id and a code string; every event handler only forwards to a
' FormExpedientesSuperficiesCode helper that receives this form, and turns any failure into a
' message box. The two-argument constructor must run in full: it stores the id and code, builds
' the controls, creates the helper, assigns resource keys and builds the context menu, in that
' order. The window and tab title are rebuilt from a resource text plus the stored code whenever
' the language changes or ActualizarTituloSolapa is called.
Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Partial Public Class FormExpedientesSuperficies
    Implements IResourceKeys, IContextMenuProvider, ISolapa

    ''' <summary>
    ''' File id handed in by the two-argument constructor; this class only stores and exposes it.
    ''' </summary>
    Private m_IdExpediente As Integer
    ''' <summary>
    ''' File code shown between parentheses in the window title and FormId; if it is Nothing, the
    ''' &amp; concatenation treats it as empty and the title ends in "()".
    ''' </summary>
    Private m_sCodigoExpediente As String
    Friend WithEvents m_frmFormExpedientesSuperficiesCode As FormExpedientesSuperficiesCode = New FormExpedientesSuperficiesCode(Me)
    ''' <summary>
    ''' Stays Nothing unless InitWinXPContextMenu completes, so WinContextMenu returns Nothing for a
    ''' form built with the parameterless constructor.
    ''' </summary>
    Private m_WinXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Refresh item of the context menu, kept so that other code in the assembly or in subclasses
    ''' can reach it after the menu is built.
    ''' </summary>
    Protected Friend m_oWCMrefrescar As Forms.WinXPContextMenuItem
    Protected Friend m_oWCMAnularSuperficies As Forms.WinXPContextMenuItem

    ''' <summary>
    ''' Only builds the controls: no id, no code, no resource keys and no context menu, and the
    ''' helper created by the field initializer is kept.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Friend Property IdExpediente() As Integer
        Get
            Return m_IdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_IdExpediente = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the code does not change the title; ActualizarTituloSolapa or ChangeLanguage must
    ''' run afterwards for the new code to appear.
    ''' </summary>
    Friend Property CodigoExpediente() As String
        Get
            Return m_sCodigoExpediente
        End Get
        Set(ByVal Value As String)
            m_sCodigoExpediente = Value

        End Set
    End Property

    Public Sub New(ByVal iIdExpediente As Integer, ByVal sCodigoExpediente As String)
        MyBase.New()
        Try
            ' The id and code are stored before InitializeComponent, so they are already set when
            ' the helper is created below.
            m_IdExpediente = iIdExpediente
            m_sCodigoExpediente = sCodigoExpediente
            'El Diseñador de Windows Forms requiere esta llamada.
            InitializeComponent()

            ' The helper is created only after InitializeComponent, so the form it receives
            ' already has all its controls.
            m_frmFormExpedientesSuperficiesCode = New FormExpedientesSuperficiesCode(Me)

            'Añadir cualquier inicialización después de la llamada a InitializeComponent()
            SetResourceKeys()

            ' The menu is built after SetResourceKeys, and its items take their text from resource
            ' keys in the same way.
            InitWinXPContextMenu()
        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown; any other
            ' exception is sent to the remote log first and then reported with the generic error
            ' text, a pattern every handler below repeats.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormExpedientesSuperficiesPlanta_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Passes the original sender and event args so that the helper runs the load logic as
            ' if it were the form's own Load handler.
            m_frmFormExpedientesSuperficiesCode.FormExpedientesSuperficies_Load(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_RowInserting(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridSuperficies.RowInserting
        Try
            m_frmFormExpedientesSuperficiesCode.GridSuperficies_RowInserting(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            ' Save failures show the save-changes error text instead of the generic error, whether
            ' or not the exception had already been logged.
            m_frmFormExpedientesSuperficiesCode.buttonGuardar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSaveChangesError"))
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSaveChangesError"))
        End Try
    End Sub

    Private Sub buttonBorrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_frmFormExpedientesSuperficiesCode.buttonBorrar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridSuperficies.CurrentCellChanged
        Try
            ' GridSuperficies and GridSuperficiesPlanta report cell changes to two separate helper
            ' methods, so the two grids can be handled independently.
            m_frmFormExpedientesSuperficiesCode.Gridsuperficies_CurrentCellChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficiesPlanta_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridSuperficiesPlanta.CurrentCellChanged
        Try
            m_frmFormExpedientesSuperficiesCode.GridsuperficiesPlanta_CurrentCellChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            m_frmFormExpedientesSuperficiesCode.buttonCancelar_click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonTransformar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_frmFormExpedientesSuperficiesCode.buttonTransformar_click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficiesPlanta_RowsDeleting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles GridSuperficiesPlanta.RowsDeleting
        Try
            ' The range event args are passed on unchanged, so whatever the helper does with them
            ' applies to the deletion in progress.
            m_frmFormExpedientesSuperficiesCode.GridSuperficiesPlanta_RowsDeleting(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub m_frmFormExpedientesSuperficiesCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmFormExpedientesSuperficiesCode.FormShow
        Try
            ' The helper raises FormShow with a form to open and a flag telling whether it has
            ' child forms; the request is forwarded to the inherited OnFormShow so that the form
            ' is opened through this window.
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub radioactuales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioActuales.Click
        Try
            ' All three radio buttons call the same method without arguments, so nothing here
            ' tells it which radio was clicked; the selected mode comes from the radios' checked
            ' state.
            m_frmFormExpedientesSuperficiesCode.SeleccionaModoPresentacion()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub radioHistorico_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioHistorico.Click
        Try
            m_frmFormExpedientesSuperficiesCode.SeleccionaModoPresentacion()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub radioanuladas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioAnuladas.Click
        Try
            m_frmFormExpedientesSuperficiesCode.SeleccionaModoPresentacion()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Protected Sub AnularSuperficies(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Called from the "TextAnularSuperficies" context menu item, whose delegate is bound
            ' in InitWinXPContextMenu.
            m_frmFormExpedientesSuperficiesCode.AnularSuperficies()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click
        Try
            ' Like Guardar, Aceptar reports any failure with the save-changes error text.
            m_frmFormExpedientesSuperficiesCode.buttonAceptar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSaveChangesError"))
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSaveChangesError"))
        End Try
    End Sub

    Private Sub textboxPem_TextIsNotNumberException(ByVal sMessage As String) Handles textboxPEM.TextIsNotNumberException
        Try
            ' Each numeric text box passes itself along with the message, so one helper method can
            ' handle invalid input for all three boxes.
            m_frmFormExpedientesSuperficiesCode.TextIsNotNumberException(textboxPEM, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub textboxNumeroViviendas_TextIsNotNumberException(ByVal sMessage As String) Handles textboxNumeroViviendas.TextIsNotNumberException
        Try
            m_frmFormExpedientesSuperficiesCode.TextIsNotNumberException(textboxNumeroViviendas, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub textboxPMb_TextIsNotNumberException(ByVal sMessage As String) Handles textboxPMb.TextIsNotNumberException
        Try
            m_frmFormExpedientesSuperficiesCode.TextIsNotNumberException(textboxPMb, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_CurrentCellKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridSuperficies.CurrentCellKeyDown
        Try
            m_frmFormExpedientesSuperficiesCode.GridSuperficies_CurrentCellKeyDown(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "IContextMenuProvider Members"

    ''' <summary>
    ''' The menu group is returned as a WinPanel for the host to display; it is the same object
    ''' every time, built once in the constructor.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WinXPcontextMenu
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Builds a single category, titled from "TextSuperficies", with two items: annul surfaces and
    ''' refresh. Only the refresh item shows a picture. Menu texts are given as resource keys, not
    ''' literal strings.
    ''' </summary>
    Private Sub InitWinXPContextMenu()
        Try
            m_WinXPcontextMenu = New WinXPContextMenuGroup
            Dim oCategoria As New WinXPContextMenu
            oCategoria.ResourceKeyForText = "TextSuperficies"
            ' AddMenuItem binds the item to a handler delegate and returns the item, which is
            ' stored so the item can be referred to later.
            m_oWCMAnularSuperficies = oCategoria.AddMenuItem("TextAnularSuperficies", AddressOf AnularSuperficies)
            m_oWCMrefrescar = oCategoria.AddMenuItem("TextRefrescar", AddressOf Refrescar)
            m_oWCMrefrescar.ResourceKeyForPicture = "imgRefrescar"
            m_oWCMrefrescar.PictureVisible = True
            m_WinXPcontextMenu.AddContextMenu(oCategoria)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub SuperficiesAgrupacion(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Refrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Delegates the reload to the helper; the context menu item is the only caller bound
            ' in this class.
            m_frmFormExpedientesSuperficiesCode.Refrescar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base class switches the controls it knows about, and the group and the three numeric
    ''' text boxes are then switched explicitly. If this fails, iMode is written to the remote log
    ''' together with the exception.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As DisplayModes)
        Try
            MyBase.ChangeDisplayMode(iMode)
            groupDatosTecnicos.ChangeDisplayMode(iMode)
            textboxPMb.ChangeDisplayMode(iMode)
            textboxPEM.ChangeDisplayMode(iMode)
            textboxNumeroViviendas.ChangeDisplayMode(iMode)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, iMode)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only assigns resource keys; the visible texts are resolved later from these keys when the
    ''' language is applied.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' buttonGuardar and buttonAceptar use the same "TextAceptar" key, so the two buttons show
        ' the same caption.
        buttonGuardar.ResourceKeyForText = "TextAceptar"
        buttonCancelar.ResourceKeyForText = "TextCancelar"
        buttonAceptar.ResourceKeyForText = "TextAceptar"

        GroupSuperficies.ResourceKeyForText = "TextExpedientesSuperficies"
        groupDatosTecnicos.ResourceKeyForText = "TextDatosTecnicos"

        radioActuales.ResourceKeyForText = "TextActuales"
        radioHistorico.ResourceKeyForText = "TextHistorico"
        radioAnuladas.ResourceKeyForText = "TextAnuladas"

        LabelNumeroViviendas.ResourceKeyForText = "TextNumeroViviendas"
        LabelSuperficie.ResourceKeyForText = "TextSuperficie"
        labelPMB.ResourceKeyForText = "TextPMb"
        labelPEM.ResourceKeyForText = "TextPEM"
        LabelHonRecTotal.ResourceKeyForText = "TextHonorariosRecTotales"
        labelHonRealTotal.ResourceKeyForText = "TextHonorariosRealesTotales"
        LabelHonFinTotal.ResourceKeyForText = "TextHonorariosFinalesTotales"
        ' The form's own key is "TextDatosTecnicos", the same text that ChangeLanguage and
        ' ActualizarTituloSolapa use as the prefix of the title.
        Me.ResourceKeyForText = "TextDatosTecnicos"
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' Title and FormId are the resource text followed directly by the code in parentheses,
            ' with no space: for a text "Datos técnicos" and code "123" both become "Datos
            ' técnicos(123)". FormId therefore changes whenever the language or the code changes.
            Me.Text = ResourcesPool.GetString("TextDatosTecnicos") & "(" & m_sCodigoExpediente & ")"
            Me.FormId = ResourcesPool.GetString("TextDatosTecnicos") & "(" & m_sCodigoExpediente & ")"
            MyBase.ChangeLanguage(oMultiLanguage)
            ' The helper is updated last, after the base form has applied the new language to the
            ' controls.
            m_frmFormExpedientesSuperficiesCode.ChangeLanguage(oMultiLanguage)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the event handlers, this method shows no message box. It rethrows logged exceptions
    ''' and turns any other exception into a LogSavedException once it has been logged, so the
    ''' caller decides how to report the failure.
    ''' </summary>
    Public Sub ActualizarTituloSolapa() Implements ISolapa.ActualizarTituloSolapa
        Try
            ' Builds the same title and FormId as ChangeLanguage, but without reapplying the
            ' language to the controls.
            Me.Text = ResourcesPool.GetString("TextDatosTecnicos") & "(" & m_sCodigoExpediente & ")"
            Me.FormId = ResourcesPool.GetString("TextDatosTecnicos") & "(" & m_sCodigoExpediente & ")"
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
