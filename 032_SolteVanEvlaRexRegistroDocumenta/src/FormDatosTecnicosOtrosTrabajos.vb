' Hosts the window for entering technical data and fees for other kinds of work on one file and
' one of its documents, while nearly all of the logic lives in a
' FormDatosTecnicosOtrosTrabajosCode instance that the constructor creates and hands this form to.
' Control events, menu clicks, load and refresh are each forwarded to that companion inside the
' same try block. A LogSavedException shows its own message, while any other exception is sent to
' the remote log before a generic error box appears. The ids given to the constructor are written
' straight into the companion's fields, and the public properties read and write those same
' fields, so both objects share one set of values. The constructor creates the companion first,
' then runs InitializeComponent, builds the context menu and sets resource keys, in that order.
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Gui
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Usuarios

''' <summary>
''' Implements IResourceKeys through SetResourceKeys and IContextMenuProvider through
''' WinContextMenu, which hands out the menu group built in InitWinXPContextMenu.
''' </summary>
Public Class FormDatosTecnicosOtrosTrabajos
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys, IContextMenuProvider

#Region "Variables"
    ''' <summary>
    ''' Raised on each activation with the current file id, the document id and the form's Name, so
    ''' a listener can match this window to an entry; FormDatosTecnicos_Activated is the only place
    ''' in this class that raises it.
    ''' </summary>
    Public Event FormFocoDatosTecnicosAExplorador( _
            ByVal iIdExpediente As Integer, _
            ByVal iIdDocumento As Integer, _
            ByVal sFormName As String)
    ''' <summary>
    ''' The file code is the one value kept on the form itself; every other id lives in m_oFrmCode.
    ''' </summary>
    Private m_sExpedienteCodigo As String
    ''' <summary>
    ''' WithEvents lets m_oFrmCode_FormShow handle the companion's FormShow event; the field is
    ''' assigned once in the constructor and never replaced here.
    ''' </summary>
    Private WithEvents m_oFrmCode As FormDatosTecnicosOtrosTrabajosCode
    ''' <summary>
    ''' Message resource keys read through ResourcesPool.GetString; the save-error key is shown when
    ''' saving fails with an unlogged exception, and the template key when changing the work type
    ''' raises a LogSavedException.
    ''' </summary>
    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"
    Private Const m_MESSAGE_ERROR_PKS_KEY As String = "TextErrorPks"
    Private Const m_MESSAGE_SAVE_CHANGES_ERROR_KEY As String = "TextMessageSaveChangesError"
    Private Const m_MESSAGE_TEMPLATE_ERROR As String = "TextMessageTemplateError"
#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Callbacks supplied by whoever opens the form; whether a finalizing callback is set decides
    ''' the finish button's caption in ChangeLanguage.
    ''' </summary>
    Public Delegate Sub FinalizingAction()
    Public Delegate Sub BeforeCloseAction()
    ''' <summary>
    ''' Friend so other types in the assembly can read or invoke the callbacks without going through
    ''' the properties; both stay Nothing until the opener assigns them.
    ''' </summary>
    Friend m_dlgFinalizingAction As FormDatosTecnicosOtrosTrabajos.FinalizingAction
    Friend m_dlgBeforeCloseAction As FormDatosTecnicosOtrosTrabajos.BeforeCloseAction
    ''' <summary>
    ''' Setting a callback here changes the finish button's key only on the next ChangeLanguage
    ''' call, because SetResourceKeys always assigns TextFinalizar.
    ''' </summary>
    Public Property FinalizingDelegate() As FormDatosTecnicosOtrosTrabajos.FinalizingAction
        Get
            Return m_dlgFinalizingAction
        End Get
        Set(ByVal dlgFinalizing As FormDatosTecnicosOtrosTrabajos.FinalizingAction)
            m_dlgFinalizingAction = dlgFinalizing
        End Set
    End Property

    Public Property BeforeCloseActionDelegate() As FormDatosTecnicosOtrosTrabajos.BeforeCloseAction
        Get
            Return m_dlgBeforeCloseAction
        End Get
        Set(ByVal dlgBeforeClose As FormDatosTecnicosOtrosTrabajos.BeforeCloseAction)
            m_dlgBeforeCloseAction = dlgBeforeClose
        End Set
    End Property

    ''' <summary>
    ''' These pass-through properties read and write the companion's fields directly, so a value set
    ''' after the form is shown is seen by the companion at once and no second copy exists.
    ''' </summary>
    Public Property IdExpediente() As Integer
        Get
            Return Me.m_oFrmCode.m_iIdExpediente
        End Get
        Set(ByVal iIdExpediente As Integer)
            Me.m_oFrmCode.m_iIdExpediente = iIdExpediente
        End Set
    End Property
    Public Property IdDocumento() As Integer
        Get
            Return Me.m_oFrmCode.m_iIdDocumento
        End Get
        Set(ByVal iIdDocumento As Integer)
            Me.m_oFrmCode.m_iIdDocumento = iIdDocumento
        End Set
    End Property
    ''' <summary>
    ''' Stored on the form rather than in the companion; because the backing field is private, the
    ''' companion, which holds a reference to this form, can reach the value through this property.
    ''' </summary>
    Public Property ExpedienteCodigo() As String
        Get
            Return Me.m_sExpedienteCodigo
        End Get
        Set(ByVal sExpedienteCodigo As String)
            Me.m_sExpedienteCodigo = sExpedienteCodigo
        End Set
    End Property
    Public Property IdTituloDocumento() As Integer
        Get
            Return Me.m_oFrmCode.m_iIdTituloDocumento
        End Get
        Set(ByVal iIdTituloDocumento As Integer)
            Me.m_oFrmCode.m_iIdTituloDocumento = iIdTituloDocumento
        End Set
    End Property
    Public Property IdTipoTrabajo() As Integer
        Get
            Return Me.m_oFrmCode.m_iIdTipoTrabajoDocumento
        End Get
        Set(ByVal iIdTipoTrabajoDocumento As Integer)
            Me.m_oFrmCode.m_iIdTipoTrabajoDocumento = iIdTipoTrabajoDocumento
        End Set
    End Property
    Public Property EnvioCompleto() As Integer
        Get
            Return Me.m_oFrmCode.m_iIdEnvioCompleto
        End Get
        Set(ByVal iEnvioCompleto As Integer)
            Me.m_oFrmCode.m_iIdEnvioCompleto = iEnvioCompleto
        End Set
    End Property
    Public Property TipoFormato() As TiposFormatos
        Get
            Return Me.m_oFrmCode.m_iIdTipoFormato
        End Get
        Set(ByVal iFormatoDocumento As TiposFormatos)
            Me.m_oFrmCode.m_iIdTipoFormato = iFormatoDocumento
        End Set
    End Property
    Public Property DelegacionTramite() As Integer
        Get
            Return Me.m_oFrmCode.m_iIdDelegacionTramite
        End Get
        Set(ByVal iIdDelegacionTramite As Integer)
            Me.m_oFrmCode.m_iIdDelegacionTramite = iIdDelegacionTramite
        End Set
    End Property
#End Region

#Region "Constructores"
    ''' <summary>
    ''' A failure at any step inside is reported and swallowed, so the form object is still returned
    ''' even if later steps such as building the menu never ran.
    ''' </summary>
    Public Sub New(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal sExpedienteCodigo As String, ByVal iIdTipoTrabajoDocumento As Integer, ByVal iFormatoDocumento As TiposFormatos, ByVal iEnvioCompleto As Integer, ByVal iIdTituloDocumento As Integer, ByVal iIdDelegacionTramite As Integer)

        MyBase.New()

        Try
            m_sExpedienteCodigo = sExpedienteCodigo
            ' Created before InitializeComponent so that any control event raised while designer
            ' code runs already finds the companion; passing Me gives the companion a reference
            ' back to this form.
            Me.m_oFrmCode = New FormDatosTecnicosOtrosTrabajosCode(Me)
            'guardamos el id_expediente
            Me.m_oFrmCode.m_iIdExpediente = IdExpediente
            'guardamos el id_documento
            Me.m_oFrmCode.m_iIdDocumento = IdDocumento
            Me.m_oFrmCode.m_iIdTituloDocumento = iIdTituloDocumento
            Me.m_oFrmCode.m_iIdTipoTrabajoDocumento = iIdTipoTrabajoDocumento
            Me.m_oFrmCode.m_iIdDelegacionTramite = iIdDelegacionTramite
            Me.m_oFrmCode.m_iIdTipoFormato = iFormatoDocumento
            Me.m_oFrmCode.m_iIdEnvioCompleto = iEnvioCompleto


            InitializeComponent()
            'componemos el menú contextual
            Me.InitWinXPContextMenu()

            ' Keys are assigned last because they target controls created by InitializeComponent.
            Me.SetResourceKeys()
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub
#End Region

#Region "Menú Contextual"
    ''' <summary>
    ''' Also reached from RefrescarPantalla, which passes its own sender and arguments straight
    ''' through.
    ''' </summary>
    Protected Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuRefrescar()
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Moves to the previous document; the item exists only when TORNERA is False.
    ''' </summary>
    Protected Sub Menuanterior(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.PreviousDocumento()
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub
    ''' <summary>
    ''' Like Menuanterior, this handler is only wired when TORNERA is False, because the
    ''' next-document item is created only then.
    ''' </summary>
    Protected Sub MenuSiguiente(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.NextDocumento()
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub
    ''' <summary>
    ''' Load work runs in the companion after the constructor has filled its ids, so the load can
    ''' rely on them.
    ''' </summary>
    Private Sub FormDatosTecnicosOtrosTrabajos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_oFrmCode.FormDatosTecnicosOtrosTrabajos_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Unlike the other handlers, an unlogged failure here shows the save-changes error text rather
    ''' than the default error, so the message refers to saving.
    ''' </summary>
    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            Me.m_oFrmCode.buttonGuardar_click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_SAVE_CHANGES_ERROR_KEY))
        End Try
    End Sub
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.m_oFrmCode.buttonCancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' A LogSavedException here shows the template-error text instead of the exception's own
    ''' message. The event fires on any change of the selected value, including changes made from
    ''' code.
    ''' </summary>
    Private Sub comboTrabajo_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboTrabajo.SelectedValueChanged
        Try
            Me.m_oFrmCode.CambioComboTrabajos()
        Catch ex As LogSavedException
            WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_TEMPLATE_ERROR))
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Raised for each cell as the Syncfusion grid prepares it for drawing; sender and arguments go
    ''' to the companion unchanged so it can set that cell's style.
    ''' </summary>
    Private Sub Grid_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles Grid.PrepareViewStyleInfo
        Try
            Me.m_oFrmCode.grid_PrepareViewStyleInfo(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' These six numeric-text handlers all call one companion method and differ only in the textbox
    ''' they pass, so the companion can tell which field held the bad value.
    ''' </summary>
    Private Sub textboxHonorariosFinales_TextIsNotNumberException(ByVal sMessage As String) Handles textboxHonorariosFinales.TextIsNotNumberException
        Try
            Me.m_oFrmCode.TextIsNotNumberException(textboxHonorariosFinales, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub textboxHonorariosRec_TextIsNotNumberException(ByVal sMessage As String) Handles textboxHonorariosRec.TextIsNotNumberException
        Try
            Me.m_oFrmCode.TextIsNotNumberException(textboxHonorariosRec, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub textboxHonorariosReales_TextIsNotNumberException(ByVal sMessage As String) Handles textboxHonorariosReales.TextIsNotNumberException
        Try
            Me.m_oFrmCode.TextIsNotNumberException(textboxHonorariosReales, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub textboxpem_TextIsNotNumberException(ByVal sMessage As String) Handles TextBoxPem.TextIsNotNumberException
        Try
            Me.m_oFrmCode.TextIsNotNumberException(TextBoxPem, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub textboxnumeroviviendas_TextIsNotNumberException(ByVal sMessage As String) Handles textboxNumeroViviendas.TextIsNotNumberException
        Try
            Me.m_oFrmCode.TextIsNotNumberException(textboxNumeroViviendas, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub textboxnumeroviviendasafectadas_TextIsNotNumberException(ByVal sMessage As String) Handles textboxNumeroViviendasAfectadas.TextIsNotNumberException
        Try
            Me.m_oFrmCode.TextIsNotNumberException(textboxNumeroViviendasAfectadas, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Context-menu entry points like this one are wired in InitWinXPContextMenu through AddressOf,
    ''' not through Handles.
    ''' </summary>
    Protected Sub EditarDatosTecnicosOtrosTrabajos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuEditarDatosTecnicosOtrosTrabajos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub EliminarDatosTecnicosOtrosTrabajos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuEliminarDatosTecnicosOtrosTrabajos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub EditarHonorariosManuales(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuHonorariosManuales()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overridable, so a derived form can replace what the economic-concepts item does.
    ''' </summary>
    Protected Overridable Sub MuestraConceptosEconomicos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MuestraConceptosEconomicos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other menu handlers this one is Private, so a derived form can neither override
    ''' nor call it.
    ''' </summary>
    Private Sub ConfirmarBaremacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuConfirmarBaremacion()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Bridges the companion's FormShow event to the base OnFormShow, passing the form to display
    ''' and whether it has children, so the companion opens windows through this form.
    ''' </summary>
    Private Sub m_oFrmCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_oFrmCode.FormShow

        Try
            Me.OnFormShow(frm, bTieneHijos)

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Only wraps the base implementation so failures are reported; the mode, converted with CStr,
    ''' is attached to the remote log entry as extra context.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As DisplayModes)
        Try
            MyBase.ChangeDisplayMode(iMode)
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex, New String() {CStr(iMode)})

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub
    ''' <summary>
    ''' The caption reads Finalizar or Continuar depending on whether a finalizing callback was set,
    ''' but the click always goes to the same companion method.
    ''' </summary>
    Private Sub buttonFinalizar_Click(sender As System.Object, e As System.EventArgs) Handles buttonFinalizar.Click
        Try
            Me.m_oFrmCode.buttonFinalizar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overridable like MuestraConceptosEconomicos, so derived forms can change how navigation to
    ''' the file works; MenuIraDocumento below does the same for the document.
    ''' </summary>
    Protected Overridable Sub MenuIraExpediente(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuIrAExpediente()
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Overridable Sub MenuIraDocumento(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuIrADocumento()
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Only wired when TORNERA is False, since the approval item is created only then.
    ''' </summary>
    Protected Sub MenuMuestraVisar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuVisar()
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Hands control to the companion's TextBaseFinal_LostFocus each time focus leaves the
    ''' final-fees box, whether or not its text changed.
    ''' </summary>
    Private Sub textboxHonorariosFinales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textboxHonorariosFinales.LostFocus
        Try
            Me.m_oFrmCode.TextBaseFinal_LostFocus()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the group built in InitWinXPContextMenu; if creating the group itself failed, the
    ''' value is Nothing.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WinXPcontextMenu
        End Get
    End Property
    ''' <summary>
    ''' Builds four sections in order: navigation to the file and document, editing of the work
    ''' data, processing items, and document navigation with refresh. Each section is a fresh
    ''' WinXPContextMenu filled with items and then added to the group, and the returned items are
    ''' kept in fields so other code can reach them later.
    ''' </summary>
    Protected Overridable Sub InitWinXPContextMenu()
        Try
            Me.m_WinXPcontextMenu = New WinXPContextMenuGroup

            Dim oWinXPContextMenu As WinXPContextMenu
            'dentro del menú contextual definimos las opciones que 
            'queramos poner en el menú contextual de esta forma

            oWinXPContextMenu = New WinXPContextMenu
            ' TextVacio serves as the title key for both the first and the last section.
            oWinXPContextMenu.ResourceKeyForText = "TextVacio"
            ' AddMenuItem takes a caption resource key and the handler and returns the new item,
            ' so its picture key and visibility can be set afterwards.
            Me.m_oWCMExpediente = oWinXPContextMenu.AddMenuItem("TextIraExpediente", AddressOf Me.MenuIraExpediente)
            Me.m_oWCMExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            Me.m_oWCMExpediente.PictureVisible = True

            Me.m_oWCMDocumento = oWinXPContextMenu.AddMenuItem("TextIraDocumento", AddressOf Me.MenuIraDocumento)
            Me.m_oWCMDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            Me.m_oWCMDocumento.PictureVisible = True
            Me.m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)

            oWinXPContextMenu = New WinXPContextMenu
            oWinXPContextMenu.ResourceKeyForText = "TextOtrosTrabajos"
            Me.m_oWCMModificarBaremacion = oWinXPContextMenu.AddMenuItem("TextMenuEditarDatosTecnicosOtrosTrabajos", AddressOf Me.EditarDatosTecnicosOtrosTrabajos)
            Me.m_oWCMHonorariosManuales = oWinXPContextMenu.AddMenuItem("TextMenuHonorariosManuales", AddressOf Me.EditarHonorariosManuales)
            Me.m_oWCMEliminarBaremacion = oWinXPContextMenu.AddMenuItem("TextMenuEliminarDatosTecnicosEdificacion", AddressOf Me.EliminarDatosTecnicosOtrosTrabajos)
            Me.m_oWCMConfirmarBaremacion = oWinXPContextMenu.AddMenuItem("TextMenuConfirmarBaremacion", AddressOf Me.ConfirmarBaremacion)
            Me.m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)

            oWinXPContextMenu = New WinXPContextMenu
            oWinXPContextMenu.ResourceKeyForText = "TextMenuTramitacion"
            Me.m_oWCMDatosEconomicos = oWinXPContextMenu.AddMenuItem("TextConceptosEconomicos", AddressOf Me.MuestraConceptosEconomicos)
            Me.m_oWCMDatosEconomicos.ResourceKeyForPicture = "Imgcorrectomenu"
            ' With TORNERA set, the approval, next and previous items are never
            ' created, so m_oWCMVisar, m_oWCMSiguiente and m_oWCMAnterior stay Nothing and any
            ' code touching them has to check for that first.
            If TORNERA = False Then
                Me.m_oWCMVisar = oWinXPContextMenu.AddMenuItem("TextVisado", AddressOf Me.MenuMuestraVisar)
                Me.m_oWCMVisar.ResourceKeyForPicture = "Imgcorrectomenu"
            End If
            ' The processing section is added even when TORNERA leaves it holding only the
            ' economic-concepts item.
            Me.m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)
            oWinXPContextMenu = New WinXPContextMenu
            oWinXPContextMenu.ResourceKeyForText = "TextVacio"
            If TORNERA = False Then
                Me.m_oWCMSiguiente = oWinXPContextMenu.AddMenuItem("TextDocumentoSiguiente", AddressOf Me.MenuSiguiente)
                Me.m_oWCMAnterior = oWinXPContextMenu.AddMenuItem("TextDocumentoAnterior", AddressOf Me.Menuanterior)
            End If
            ' Refresh is always added, whatever the value of TORNERA.
            Me.m_oWCMRefrescar = oWinXPContextMenu.AddMenuItem("TextRefrescar", AddressOf Me.MenuRefrescar)
            Me.m_oWCMRefrescar.ResourceKeyForPicture = "imgRefrescar"
            Me.m_oWCMRefrescar.PictureVisible = True
            Me.m_WinXPcontextMenu.AddContextMenu(oWinXPContextMenu)

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Group returned by WinContextMenu; Protected so a derived form can add to or rebuild it in an
    ''' override of InitWinXPContextMenu.
    ''' </summary>
    Protected m_WinXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Protected Friend item fields let derived forms and code in the same assembly reach
    ''' individual items after construction; m_oWCMVisar, m_oWCMSiguiente and m_oWCMAnterior may be
    ''' Nothing, as noted in InitWinXPContextMenu.
    ''' </summary>
    Protected Friend m_oWCMModificarBaremacion As WinXPContextMenuItem
    Protected Friend m_oWCMHonorariosManuales As WinXPContextMenuItem
    Protected Friend m_oWCMEliminarBaremacion As WinXPContextMenuItem
    Protected Friend m_oWCMConfirmarBaremacion As WinXPContextMenuItem
    Protected Friend m_oWCMDatosEconomicos As WinXPContextMenuItem
    Protected Friend m_oWCMVisar As WinXPContextMenuItem
    Protected Friend m_oWCMSiguiente As WinXPContextMenuItem
    Protected Friend m_oWCMAnterior As WinXPContextMenuItem
    Protected Friend m_oWCMRefrescar As WinXPContextMenuItem
    Protected Friend m_oWCMExpediente As WinXPContextMenuItem
    Protected Friend m_oWCMDocumento As WinXPContextMenuItem


#Region "Codigo portado de formcoint"
    ''' <summary>
    ''' Picks the finish button's key before the base call so that call sees the chosen key; the
    ''' choice depends only on whether a finalizing callback is set at the moment this runs, for
    ''' example Continuar when the opener assigned FinalizingDelegate.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            If Me.m_dlgFinalizingAction IsNot Nothing Then
                Me.buttonFinalizar.ResourceKeyForText = "TextContinuar"
            Else
                Me.buttonFinalizar.ResourceKeyForText = "TextFinalizar"
            End If
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_oFrmCode.ChangeLanguage(oMultiLanguage)
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_oFrmCode.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Assigns resource keys to the window and its controls; the finish button always gets
    ''' TextFinalizar here, and ChangeLanguage may later swap it for TextContinuar.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            Me.ResourceKeyForText = "TextBaremacionOtrosTrabajos"
            Me.buttonGuardar.ResourceKeyForText = "TextAceptar"
            Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
            Me.GroupDatosTecnicos.ResourceKeyForText = "TextDatosTecnicosDelTrabajo"
            Me.groupHonorarios.ResourceKeyForText = "TextBases"
            Me.LabelHonorariosRec.ResourceKeyForText = "TextHonorariosRecomendados"
            Me.labelHonorariosFinales.ResourceKeyForText = "TextHonorariosFinales"
            Me.labelHonorariosReales.ResourceKeyForText = "TextHonorariosReales"
            Me.labelTrabajo.ResourceKeyForText = "TextTipoTrabajo"
            Me.labelConfirmacion.ResourceKeyForText = "TextBaremacionConfirmada"
            Me.pictureConfirmacion.ResourceKeyForImage = "Imgcorrectomenu"
            Me.labelMotivo.ResourceKeyForText = "TextMotivo"
            Me.buttonFinalizar.ResourceKeyForText = "TextFinalizar"
            Me.labelPem.ResourceKeyForText = "TextPem"
            Me.LabelNumeroViviendas.ResourceKeyForText = "TextNumeroViviendas"
            Me.labelNumeroViviendasAfectadas.ResourceKeyForText = "TextNumeroViviendasAfectadas"
            Me.labelPrecio.ResourceKeyForText = "TextPrecio"
            Me.labelPrecioFinal.ResourceKeyForText = "TextPreciofinal"
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Activation never shows a message box: a LogSavedException is dropped and any other error is
    ''' only logged, so switching windows does not interrupt the user.
    ''' </summary>
    Private Sub FormDatosTecnicos_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            RaiseEvent FormFocoDatosTecnicosAExplorador(Me.IdExpediente, Me.IdDocumento, Me.Name)
        Catch _e As LogSavedException
            'no raises nada
        Catch _ex As Exception
            LogClient.SaveErrorInRemoteLogFile(_ex)
        End Try

    End Sub
    ''' <summary>
    ''' Refreshes only in Edit mode and does nothing in other modes. MenuRefrescar traps its own
    ''' errors, so the outer handlers here see only failures from the surrounding steps, and Finally
    ''' restores the default cursor whichever path was taken.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.DisplayMode = DisplayModes.Edit Then
                Me.Cursor = Cursors.WaitCursor
                Me.MenuRefrescar(sender, e)
            End If
        Catch _e As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, _e.Message)
        Catch _ex As Exception
            LogClient.SaveErrorInRemoteLogFile(_ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try


    End Sub

End Class
