' Provides the visado management window. Most handlers forward their work to the
' FormGestionVisadoCode instance in m_oMeFormGestionVisadoCode: the Load event, context menu
' actions, grid events, filter check boxes, the user combo and the Aceptar/Cancelar buttons. The
' constructor creates that helper before InitializeComponent, then assigns resource keys and
' builds the context menu, so the menu items exist before Load runs. Each forwarding method uses
' the same two-tier handler: a LogSavedException only has its message shown, while any other
' exception is first sent to the remote log and then shown as the default error. Which menu items
' exist, and whether activation events are forwarded, depend on the TORNERA constant, the user's
' permissions and a configuration key.
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Syncfusion.Grouping
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.ColasTrabajo.AccionesEnDocumentos
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.EvlaRex.Seguridad


Imports Generic.Log
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.Log.Client
Imports Syncfusion.Windows.Forms.Grid
Imports Gui.Forms
Imports Generic
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Generic.Resources
Imports Gui
Imports SolteVan.EvlaRex.ColasTrabajo.TreeNodeTipos.Model
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad

Partial Public Class FormGestionVisado
    Inherits WinForm
    Implements IContextMenuProvider
    Implements Generic.Resources.IResourceKeys


#Region "diseño"
    ''' <summary>
    ''' Root container for the menu groups built in InitWXPContextMenu, exposed to the host through
    ''' WinContextMenu.
    ''' </summary>
    Protected m_WXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Returns the group built by InitWXPContextMenu; it is Nothing until that method has run,
    ''' which the constructor does.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return Me.m_WXPcontextMenu
        End Get
    End Property
    ''' <summary>
    ''' Builds one or two menu groups. The first always holds Ir a ficha, En revisión and Refrescar,
    ''' and conditionally Editar and Ver compendio. The second, holding only Generar compendio, is
    ''' added only when its conditions hold. WinMenuEditar, WinMenuVerCompendio and
    ''' WinMenuCompendiar stay Nothing when their condition fails, so any code that touches them
    ''' must allow for that.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()
        Me.m_WXPcontextMenu = New WinXPContextMenuGroup


        Dim oContextMenu As WinXPContextMenu = New WinXPContextMenu
        oContextMenu.ResourceKeyForText = "TextGestionVisado"

        ' Editar appears if the user holds either permission; VB's Or does not short-circuit, so
        ' both permission checks are evaluated every time.
        If PermisosUsuario.TienePermisosPara(Funcionalidades.GestionVisado) Or PermisosUsuario.TienePermisosPara(Funcionalidades.CompletarCFOsNoDiligenciados) Then
            WinMenuEditar = oContextMenu.AddMenuItem("TextEditar", AddressOf Editar)
            WinMenuEditar.Enabled = True
        End If
        WinMenuIrAFicha = oContextMenu.AddMenuItem("TextIraFicha", AddressOf IraFicha)


        ' Ver compendio is added only when the CodDelegacionDigital app setting equals the current
        ' user's delegation code, so users of any other delegation never see this item.
        If System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital") = EstadoDeUsuario.CodigoDelegacion Then
            WinMenuVerCompendio = oContextMenu.AddMenuItem("TextCompendioEstructura", AddressOf VerCompendio)
        End If

        WinMenuEnRevision = oContextMenu.AddMenuItem("TextMenuEnRevision", AddressOf EnRevision)

        ' En revisión is created disabled, and this class never enables it itself.
        WinMenuEnRevision.Enabled = False
        WinMenuRefrescar = oContextMenu.AddMenuItem("TextRefrescar", AddressOf Refrescar)
        ' Refrescar is the only item in the first group that shows a picture.
        WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        WinMenuRefrescar.PictureVisible = True

        ' The first group is registered before the optional second one, which fixes their order in
        ' the menu.
        m_WXPcontextMenu.AddContextMenu(oContextMenu)
        ' The second menu group is added only outside TORNERA and only for users allowed
        ' to generate compendiums. Otherwise WinMenuCompendiar stays Nothing.
        If Not ComponentesDeServidor.Constantes.TORNERA Then
            If PermisosUsuario.TienePermisosPara(Funcionalidades.GenerarRealizarCompendios) Then
                oContextMenu = New WinXPContextMenu
                oContextMenu.ResourceKeyForText = "TextVacio"
                WinMenuCompendiar = oContextMenu.AddMenuItem("TextGenerarCompendio", AddressOf Compendiar)
                ' Like En revisión, Generar compendio starts disabled.
                WinMenuCompendiar.Enabled = False
                m_WXPcontextMenu.AddContextMenu(oContextMenu)
            End If
        End If


    End Sub

#End Region

    ''' <summary>
    ''' Language id captured in the constructor and after each ChangeLanguage, so a later call can
    ''' compare it with ResourcesPool.ActualLanguage.
    ''' </summary>
    Private m_iCurrentLanguage As Integer

    ''' <summary>
    ''' Receives every forwarded event and is built with a reference to this form. It is declared
    ''' WithEvents so its FormShow event reaches m_frmFormCode_FormShow.
    ''' </summary>
    Friend WithEvents m_oMeFormGestionVisadoCode As FormGestionVisadoCode

    ''' <summary>
    ''' These menu items are Friend fields so the helper can reach them. Three of them (Editar,
    ''' VerCompendio, Compendiar) may be Nothing, as described for InitWXPContextMenu.
    ''' </summary>
    Friend WinMenuIrAFicha As WinXPContextMenuItem
    Friend WinMenuRefrescar As WinXPContextMenuItem
    Friend WinMenuCompendiar As WinXPContextMenuItem
    Friend WinMenuVerCompendio As WinXPContextMenuItem
    Friend WinMenuEditar As WinXPContextMenuItem
    Friend WinMenuEnRevision As WinXPContextMenuItem

    ''' <summary>
    ''' Set True only after the helper's Load logic returns without throwing; it stays False if Load
    ''' fails.
    ''' </summary>
    Friend m_bFormLoaded As Boolean

    ''' <summary>
    ''' The order matters: the helper is created first, then the designer controls, then the
    ''' resource keys that target those controls, then the menu, and finally the form id, title and
    ''' language.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        Me.m_oMeFormGestionVisadoCode = New FormGestionVisadoCode(Me)
        InitializeComponent()
        ' Resource keys are assigned after InitializeComponent, because the labels, check boxes
        ' and pictures they name are the designer's controls.
        SetResourceKeys()
        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        InitWXPContextMenu()

        ' Identifier the WinForm base uses for this window.
        Me.FormId = "GestionVisado"
        ' The title is read from the pool at once and always uses TextGestionVisado, whereas
        ' SetResourceKeys picks TextUltimosDocumentos under TORNERA.
        Me.Text = ResourcesPool.GetString("TextGestionVisado")
        ' Starting point for the comparison made in ChangeLanguage.
        Me.m_iCurrentLanguage = ResourcesPool.ActualLanguage
    End Sub

    ''' <summary>
    ''' Binds each control to a resource key rather than a literal text, so the texts follow the
    ''' active language. It is the IResourceKeys implementation and is called once from the
    ''' constructor.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Under TORNERA the window takes a different text key from the one used
        ' otherwise.
        If Not ComponentesDeServidor.Constantes.TORNERA Then
            Me.ResourceKeyForText = "TextGestionVisado"
        Else
            Me.ResourceKeyForText = "TextUltimosDocumentos"
        End If
        Me.LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        Me.LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        Me.Labelusuario.ResourceKeyForText = "TextColumnId_Entidad_Visador"
        Me.CheckBoxPendienteEnvio.ResourceKeyForText = "TextPendientesEnviarTortafen"
        Me.CheckBoxAprobadoTecnico.ResourceKeyForText = "TextAprobadoTecnico"
        Me.checkboxPendientesAprobadoTecnico.ResourceKeyForText = "TextPendienteAprobadoTecnico"
        Me.labelRevisadoAdm.ResourceKeyForText = "TextAprobadoAdministrativo"
        ' The two administrative check boxes carry only Sí/No texts; labelRevisadoAdm holds the
        ' question they answer.
        Me.CheckBoxAprobadoAdministrativo.ResourceKeyForText = "TextSi"
        Me.CheckBoxPendienteAprobadoAdministrativo.ResourceKeyForText = "TextNo"
        Me.CheckBoxPendientesModificacionesTecnicas.ResourceKeyForText = "TextPendienteModificacionesTecnicas"
        Me.buttonGuardar.ResourceKeyForText = "TextAceptar"
        Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
        Me.Labelnumeroregistros.ResourceKeyForText = "TextRegistros"
        ' Pictures forming the status legend: one icon per document state filtered by the check
        ' boxes.
        Me.picturePendienteAprobadoTecnico.ResourceKeyForImage = "imgIconoDocumento"
        Me.picturePendienteAprobadoTecnicoCorregido.ResourceKeyForImage = "imgIconoDocumentoCorregidoBmp"
        Me.picturePendienteModificacionesTecnicas.ResourceKeyForImage = "imgIconoDocumentoRetenidoBmp"
        Me.PictureAprobadoTecnico.ResourceKeyForImage = "imgIconoDocumentoVisadoBmp"
        Me.PicturePreparadoParaRetirar.ResourceKeyForImage = "imgIconoDocumentoPreparadoParaRetirarBmp"
        Me.picturePendienteEnvio.ResourceKeyForImage = "imgIconoDocumentoBmp"
        Me.CheckBoxCFONoDiligenciados.ResourceKeyForText = "TextInclulirCFODiligenciados"
        Me.labelpeso.ResourceKeyForText = "TextPeso"
    End Sub


    ''' <summary>
    ''' Delegates the initial load to the helper and records success in m_bFormLoaded.
    ''' </summary>
    Private Sub FormGestionVisado_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormGestionVisadoCode.FormGestionVisado_Load()
            ' Reached only if the helper's load did not throw.
            Me.m_bFormLoaded = True


        Catch oEx As LogSavedException
            ' A LogSavedException is not sent to the remote log here; only its message is shown.
            ' Other exceptions are logged first and then shown with the default error text.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            ' The remote log call comes before the message box, so the error is recorded even if
            ' the user leaves the dialog open.
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Handler for Ir a ficha; it passes sender and e through to the helper.
    ''' </summary>
    Public Sub IraFicha(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormGestionVisadoCode.IrAFicha(sender, e)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike IraFicha, this calls the helper's IrAlDocumento without passing the event arguments.
    ''' </summary>
    Public Sub IraDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormGestionVisadoCode.IrAlDocumento()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for En revisión; it can only be invoked once the helper has enabled that item.
    ''' </summary>
    Public Sub EnRevision(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormGestionVisadoCode.EnRevision(sender, e)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Private handler reached only through the Editar item, which exists only for users holding
    ''' one of the two permissions.
    ''' </summary>
    Private Sub Editar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormGestionVisadoCode.Editar()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Public, so RefrescarPantalla reuses it. Because it catches its own exceptions, callers never
    ''' see a refresh failure.
    ''' </summary>
    Public Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormGestionVisadoCode.MenuRefrescar(sender, e)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Handler for Generar compendio, reachable only outside TORNERA and with
    ''' GenerarRealizarCompendios permission.
    ''' </summary>
    Private Sub Compendiar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormGestionVisadoCode.MenuCompendiar()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Handler for Ver compendio, present only for the delegation named in CodDelegacionDigital.
    ''' </summary>
    Private Sub VerCompendio(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormGestionVisadoCode.MenuVerCompendio()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub




    ''' <summary>
    ''' Forwards to the same helper method as GridGestionVisado_PrepareViewStyleInfo1.
    ''' </summary>
    Private Sub GridGestionVisado_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            Me.m_oMeFormGestionVisadoCode.GridGestionVisado_PrepareViewStyleInfo(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The base closing logic runs inside the usual error handling, so a failure there is reported
    ''' instead of propagating; e.Cancel keeps whatever value the base left.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            MyBase.OnClosing(e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the helper open another form through the base OnFormShow, passing along whether the
    ''' shown form has children.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormGestionVisadoCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Check-box cells in the grid raise CheckBoxClick, which is forwarded with its cell arguments
    ''' intact.
    ''' </summary>
    Private Sub GridGestionVisado_CheckBoxClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridGestionVisado.CheckBoxClick
        Try
            Me.m_oMeFormGestionVisadoCode.GridGestionVisado_CheckBoxClick(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Friend fields shared with the helper; this class never assigns them.
    ''' </summary>
    Friend m_bRunRefreshThread As Boolean
    Friend m_iPeriodoRefrescoDelHilo As Integer

    Protected Friend Overridable Sub InicializarTimer()
        Try
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' This handler and the filter handlers below reset the cursor to Default before showing an
    ''' error, so a failure in the helper never leaves the wait cursor active.
    ''' </summary>
    Private Sub cboVisadores_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboVisadores.SelectedIndexChanged
        Try
            Me.m_oMeFormGestionVisadoCode.cboVisadores_SelectedIndexChanged()
        Catch oEx As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#Region "Botones"
    ''' <summary>
    ''' Aceptar: the helper decides what is saved.
    ''' </summary>
    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            Me.m_oMeFormGestionVisadoCode.buttonGuardar_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Cancelar: the helper decides what is discarded.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.m_oMeFormGestionVisadoCode.buttonCancelar_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region


    ''' <summary>
    ''' Raised for each cell the grid draws, so the helper's styling runs once per visible cell on
    ''' every repaint.
    ''' </summary>
    Private Sub GridGestionVisado_PrepareViewStyleInfo1(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridGestionVisado.PrepareViewStyleInfo
        Try
            Me.m_oMeFormGestionVisadoCode.GridGestionVisado_PrepareViewStyleInfo(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Each filter check box forwards to its own helper method; none of them passes sender or e.
    ''' </summary>
    Private Sub checkboxPendientesAprobadoTecnico_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkboxPendientesAprobadoTecnico.CheckedChanged
        Try
            Me.m_oMeFormGestionVisadoCode.checkboxPendientesAprobadoTecnico_CheckedChanged()
        Catch oEx As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The handler name says Pendientes but it is bound to CheckBoxPendienteEnvio.
    ''' </summary>
    Private Sub checkboxPendientesPendienteEnvio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxPendienteEnvio.CheckedChanged
        Try
            Me.m_oMeFormGestionVisadoCode.checkboxPendientesEnvio_CheckedChanged()
        Catch oEx As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub CheckBoxPendientesModificacionesTecnicas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxPendientesModificacionesTecnicas.CheckedChanged
        Try
            Me.m_oMeFormGestionVisadoCode.checkboxPendientesModificacionesTecnicas_CheckedChanged()
        Catch oEx As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub CheckBoxAprobadoTecnico_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxAprobadoTecnico.CheckedChanged
        Try
            Me.m_oMeFormGestionVisadoCode.checkboxaprobadoTecnico_CheckedChanged()
        Catch oEx As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base call reapplies the resource texts. The stored language id is then updated
    ''' unconditionally, so the next call compares against the language just applied.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

            If Me.m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage Then
                If Not ComponentesDeServidor.Constantes.TORNERA And Me.m_bFormLoaded Then
                End If

            End If

            ' Updated after the comparison, so a change is detectable only on the call that
            ' performs it.
            Me.m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage


        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Protected Overridable so a derived form can replace the cell-click behaviour while keeping
    ''' the Handles binding.
    ''' </summary>
    Protected Overridable Sub GridGestionVisado_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridGestionVisado.CellClick
        Try
            Me.m_oMeFormGestionVisadoCode.GridGestionVisado_CellClick(sender, e)
        Catch oEx As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub checkboxAprobadoAdministrativo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxAprobadoAdministrativo.CheckedChanged
        Try
            Me.m_oMeFormGestionVisadoCode.checkboxAprobadoAdministrativo_CheckedChanged()
        Catch oEx As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the checked state changes, so the helper must read e.NewValue rather
    ''' than the list's current checked items.
    ''' </summary>
    Private Sub checkedListDelegaciones_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles checkedListDelegaciones.ItemCheck
        Try
            Me.m_oMeFormGestionVisadoCode.checkedListDelegaciones_ItemCheck(sender, e)
        Catch oEx As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub CheckBoxPendienteAprobadoAdministrativo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxPendienteAprobadoAdministrativo.CheckedChanged
        Try
            Me.m_oMeFormGestionVisadoCode.checkboxPendienteAprobadoAdministrativo_CheckedChanged()
        Catch oEx As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwarded only outside TORNERA, like activation below.
    ''' </summary>
    Private Sub FormGestionVisado_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Try
            ' Deactivation is forwarded only outside TORNERA.
            If Not ComponentesDeServidor.Constantes.TORNERA Then Me.m_oMeFormGestionVisadoCode.Form_Deactivated()

        Catch oEx As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Paired with Deactivate: under TORNERA neither event reaches the helper.
    ''' </summary>
    Private Sub FormGestionVisado_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            ' Activation is forwarded only outside TORNERA, the same rule as Deactivate.
            If Not ComponentesDeServidor.Constantes.TORNERA Then Me.m_oMeFormGestionVisadoCode.Form_Activated()

        Catch oEx As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes only when GridGestionVisado.EnableEdit is False; while editing is enabled, the
    ''' call does nothing apart from the Finally block.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not Me.GridGestionVisado.EnableEdit Then
                ' Wait cursor shown for the duration of Refrescar.
                Cursor = Cursors.WaitCursor
                Refrescar(sender, e)
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' Restores the default cursor in every case: after a refresh, after an error, and when
            ' editing blocked the refresh.
            Cursor = Cursors.Default
        End Try
    End Sub


End Class
