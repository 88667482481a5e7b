' Shows the pending and historical manual notices for one expediente, and optionally one document,
' and offers a context menu to generate, delete, print or refresh them. The user picks the
' recipient kind and series, and these filter the lists. The form holds the selection state
' (Id_Expediente, Id_Documento, EnumSerieAviso, ETipoReceptor, m_bLoad). It forwards every action
' and most control events to a FormAvisosManualesCode built in the constructor with a reference to
' this form, and that object reads the state back. The constructors must set the ids and series
' before InitWXPContextMenu runs, because the menu is built once from them. Every handler wraps
' its call the same way, and some generation handlers first turn known BusinessException texts
' into localized messages.
Imports Generic.Resources
Imports Gui.Forms
Imports Gui.Forms.WinMsgForm
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.ServiceComponents
Imports Gui
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.UtilityForms



''' <summary>
''' Implements IResourceKeys so SetResourceKeys supplies the control texts, and IContextMenuProvider
''' so the host can show m_WXPcontextMenu through WinContextMenu.
''' </summary>
Public Class FormAvisosManuales
    Implements IResourceKeys
    Implements Gui.Forms.IContextMenuProvider
    ''' <summary>
    ''' Group of context menus built once by InitWXPContextMenu during construction; its Item(0) is
    ''' the first menu added there, and the recipient radios and series combos enable or disable it.
    ''' </summary>
    Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
    ''' <summary>
    ''' True only when the first constructor receives -1 for both series and recipient together with
    ''' a positive document id; it selects the renunciations menu and keeps the Otros radio visible
    ''' when history mode changes.
    ''' </summary>
    Friend m_bDocumentodeRenuncia As Boolean
    Private m_sCodigoDoc As String
    ''' <summary>
    ''' Title text stored by EstablecerTitulo and returned by FormTitle; it is Nothing until
    ''' EstablecerTitulo is called.
    ''' </summary>
    Private m_sTitulo As String
    ''' <summary>
    ''' Series given at construction.
    ''' </summary>
    Private m_EnumSerieInicial As ETipoSerie
    ''' <summary>
    ''' Gate for reacting to control events: while it is False the combo, radio, checkbox and series
    ''' handlers do nothing, so changes made in code with it cleared do not trigger a reload.
    ''' </summary>
    Friend m_bLoad As Boolean
    Friend oWinXPMenuItemRenunciaOtrosTec As WinXPContextMenuItem
    ''' <summary>
    ''' Raised on every activation with the expediente id, document id and form name, so a
    ''' subscriber can follow which record this window shows.
    ''' </summary>
    Public Shadows Event FormFocoAvisosAExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFormName As String)
    ''' <summary>
    ''' Recipient kind whose notices are loaded; -1 when the caller gave none, otherwise switched to
    ''' Colegiados, Encargantes or Otros by the radio and series handlers.
    ''' </summary>
    Friend ETipoReceptor As EReceptoresAvisosManuales
    ''' <summary>
    ''' Returns the group built in the constructor, so the host gets the same instance on every
    ''' call; whether it is enabled is decided in WinCheckBoxHistorico_CheckedChanged.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property
    ''' <summary>
    ''' Document code passed to the constructor, unchanged for the life of the form.
    ''' </summary>
    Public ReadOnly Property CodigoDocumento() As String

        Get
            Return m_sCodigoDoc

        End Get
    End Property
    ' Inicializar el menú contextual
    Private Sub InitWXPContextMenu()
        ' Builds the menus in a fixed order, and that order fixes the indexes used elsewhere.
        ' First comes either the renunciations menu or, for a positive document id, the four
        ' generation channels. Then follow pending-notice deletion, print and refresh, the
        ' acknowledgement menu, the permission-dependent menus and the user-dependent menu. The
        ' decisions read m_bDocumentodeRenuncia, EnumSerieAviso and Id_Documento, so the
        ' constructors set those first.
        Try

            Dim oWinXPmenuRenunciasComerciales As Gui.Forms.WinXPContextMenu


            Me.m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup

            ' This instance is used only when the Id_Documento branch adds it; the renunciations
            ' branch replaces it with a new menu.
            Dim oWinXPMenuGenerarAvisoManual As New Gui.Forms.WinXPContextMenu
            Dim oWinXPMenuEstadoAcuseRecibo As Gui.Forms.WinXPContextMenu
            ' Renunciation mode needs both the flag and a series still at -1; for example a
            ' renunciation form built with document 15 gets only the Generar entry under
            ' Renuncias, not the channel entries.
            If m_bDocumentodeRenuncia = True _
            And EnumSerieAviso = -1 Then
                oWinXPMenuGenerarAvisoManual = New Gui.Forms.WinXPContextMenu
                oWinXPMenuGenerarAvisoManual.ResourceKeyForText = "TextRenuncias"
                oWinXPMenuGenerarAvisoManual.AddMenuItem("TextGenerar", AddressOf Renuncias)
                Me.m_WXPcontextMenu.AddContextMenu(oWinXPMenuGenerarAvisoManual)
            Else
                ' With an Id_Documento of 0 or less and no renunciation mode, no generation menu
                ' is added, so the deletion menu becomes Item(0) of the group.
                If Me.Id_Documento > 0 Then


                    oWinXPMenuGenerarAvisoManual.ResourceKeyForText = "TextGenerar"
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextCarta", AddressOf GenerarCarta)
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextLlamadaTelefonica", AddressOf GenerarLlamadatelefonica)
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextFax", AddressOf GenerarFax)
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextCorreoElectronico", AddressOf GenerarCorreoElectronico)
                    Me.m_WXPcontextMenu.AddContextMenu(oWinXPMenuGenerarAvisoManual)
                End If
            End If


            ' Added in every case, so pending notices can be deleted whatever the document or
            ' series.
            Dim oWinXPMenuBorrarAviso As Gui.Forms.WinXPContextMenu
            oWinXPMenuBorrarAviso = New Gui.Forms.WinXPContextMenu
            oWinXPMenuBorrarAviso.ResourceKeyForText = "TextMenuAdministracionAvisosPendientes"
            oWinXPMenuBorrarAviso.AddMenuItem("TextBorrarAviso", AddressOf BorrarAviso)
            Me.m_WXPcontextMenu.AddContextMenu(oWinXPMenuBorrarAviso)

            Dim oWinXPMenuOtros As New Gui.Forms.WinXPContextMenu
            oWinXPMenuOtros.ResourceKeyForText = "TextOtros"
            oWinXPMenuOtros.AddMenuItem("TextImprimirSobres", AddressOf ImprimirSobres)
            oWinXPMenuOtros.AddMenuItem("TextRefrescar", AddressOf Refrescar)
            ' Index 1 is the refresh entry, the second item added to this menu, so only refresh
            ' shows the picture.
            oWinXPMenuOtros.Item(1).ResourceKeyForPicture = "imgRefrescar"
            oWinXPMenuOtros.Item(1).PictureVisible = True


            Me.m_WXPcontextMenu.AddContextMenu(oWinXPMenuOtros)


            oWinXPMenuEstadoAcuseRecibo = New Gui.Forms.WinXPContextMenu
            oWinXPMenuEstadoAcuseRecibo.ResourceKeyForText = "TextVacio"
            oWinXPMenuEstadoAcuseRecibo.AddMenuItem("TextEstadoAcuseRecibo", AddressOf EstadoAcuseRecibo)
            Me.m_WXPcontextMenu.AddContextMenu(oWinXPMenuEstadoAcuseRecibo)


            ' These permission-only menus are decided once here; later series changes through the
            ' radios or combos do not add or remove them, because the group is not rebuilt.
            If PermisosUsuario.TienePermisosPara(Funcionalidades.GestionAvisosColegiados) = True Then
                ' The Preparado and Descargado entries appear only when the series given at
                ' construction is ColegiadoTieneEfectos.
                If Me.EnumSerieAviso = ETipoSerie.ColegiadoTieneEfectos Then
                    oWinXPMenuBorrarAviso = New Gui.Forms.WinXPContextMenu
                    oWinXPMenuBorrarAviso.ResourceKeyForText = "TextVacio"
                    oWinXPMenuBorrarAviso.AddMenuItem("TextPreparado", AddressOf GenerarAvisoPreparadoParaRetirar)
                    oWinXPMenuBorrarAviso.AddMenuItem("TextDescargadoAdministracion", AddressOf GenerarAvisoDocumentoDescargadoAdministracion)

                    Me.m_WXPcontextMenu.AddContextMenu(oWinXPMenuBorrarAviso)
                End If
                ' History deletion needs only the permission, whatever the series.
                oWinXPMenuBorrarAviso = New Gui.Forms.WinXPContextMenu
                oWinXPMenuBorrarAviso.ResourceKeyForText = "TextHistorico"
                oWinXPMenuBorrarAviso.AddMenuItem("TextBorrarAviso", AddressOf BorrarAvisoDehistorico)
                Me.m_WXPcontextMenu.AddContextMenu(oWinXPMenuBorrarAviso)

            End If
            ' The connected user name is lowercased before the prefix test, so the match ignores
            ' letter case; only users who pass it get this extra menu.
            If EstadoDeUsuario.UsuarioConectado.ToLower.StartsWith("usercoag") Then
                oWinXPMenuGenerarAvisoManual = New Gui.Forms.WinXPContextMenu
                oWinXPMenuGenerarAvisoManual.ResourceKeyForText = "TextVacio"
                ' With a document, nine document-level notice entries are added; without one, the
                ' menu holds only the expediente-level in-process documents entry.
                If Me.Id_Documento > 0 Then
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextCFOVisadoSellado", AddressOf GenerarCfoVisado)
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextDiligenciaBELLAREX", AddressOf GenerarAvisoDiligenciaBELLAREX)
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextDiligenciaConformeBELLAREX", AddressOf GenerarAvisoDiligenciaConformeBELLAREX)
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextDiligenciaNoConformeBELLAREX", AddressOf GenerarAvisoDiligenciaNoConformeBELLAREX)
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextRevisionObraOficial", AddressOf GenerarAvisoObraOficial)
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextRevisionObraOficial2", AddressOf GenerarAvisoObraOficial2)
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextRevisionObraOficial3", AddressOf GenerarAvisoObraOficial3)
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextLibroOrdenes", AddressOf GenerarAvisoLibroOrdenes)
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextLibroIncidencias", AddressOf GenerarAvisoLibroIncidencias)
                Else
                    oWinXPMenuGenerarAvisoManual.AddMenuItem("TextEnTramite", AddressOf GenerarExpedienteDocumentosEnTramite)
                End If


                Me.m_WXPcontextMenu.AddContextMenu(oWinXPMenuGenerarAvisoManual)


            End If


        Catch oBsEx As LogSavedException
            ' A LogSavedException is shown with its own message and is not logged again here; any
            ' other exception goes to the remote log file and the user sees only the default
            ' error. Every handler below follows this pattern.
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' All data loading and notice generation lives in this object. Both constructors build it with
    ''' Me before InitializeComponent, and WithEvents lets its FormShow event reach
    ''' m_frmFormCode_FormShow.
    ''' </summary>
    Friend WithEvents m_oMeFormAvisosManualesCode As FormAvisosManualesCode


    ''' <summary>
    ''' Full constructor: it records the ids, series, recipient, delegation and format, and creates
    ''' the code object. It then builds the controls and works out the renunciation flag, and only
    ''' after that builds the menu and resource keys, since the menu depends on that flag.
    ''' </summary>
    Public Sub New(ByVal CodigoDoc As String, ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer, ByVal EnumSerieAviso As ETipoSerie, ByVal ETipoEntidad As EReceptoresAvisosManuales, _
                   ByVal iIdTratamientoFormato As SolteVan.ComponentesDeServidor.Constantes.TiposFormatos, ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer)
        MyBase.New()
        Me.m_sCodigoDoc = CodigoDoc
        Me.ETipoReceptor = ETipoEntidad
        Me.Id_Expediente = Id_Expediente
        Me.Id_Documento = Id_Documento
        Me.EnumSerieAviso = EnumSerieAviso
        ' Keeps a copy of the series so WinRadioCol_CheckedChanged can restore it after the
        ' Encargantes or Otros radios overwrite EnumSerieAviso.
        Me.m_EnumSerieInicial = EnumSerieAviso
        Me.m_iIdDelegacionTramite = iIdDelegacionTramite
        Me.m_IdTratamientoFormato = iIdTratamientoFormato
        Me.m_oMeFormAvisosManualesCode = New FormAvisosManualesCode(Me)
        InitializeComponent()
        ' All three conditions must hold: series -1, recipient -1 and document 7 sets the flag,
        ' while the same call with document 0 leaves it False.
        If EnumSerieAviso = -1 And ETipoEntidad = -1 And Id_Documento > 0 Then
            Me.m_bDocumentodeRenuncia = True
        End If

        Me.m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
        InitWXPContextMenu()
        Me.SetResourceKeys()

    End Sub
    ''' <summary>
    ''' Format treatment from the full constructor. When it equals Cuadriplicado, the series
    ''' handlers hide and clear the history checkbox, and the radio handlers show it only for other
    ''' formats.
    ''' </summary>
    Friend m_IdTratamientoFormato As Integer
    Friend m_iIdDelegacionTramite As Integer
    Friend m_iIdTipoDocumentoTitulo As Integer
    ''' <summary>
    ''' Short constructor: there is no recipient kind (-1) and renunciation mode is always off.
    ''' Delegation and format keep their default of 0, and the menu never gets the renunciations
    ''' entry.
    ''' </summary>
    Public Sub New(ByVal CodigoDoc As String, ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer, ByVal EnumSerieAviso As ETipoSerie, ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer)
        MyBase.New()
        Me.m_sCodigoDoc = CodigoDoc
        Me.ETipoReceptor = -1
        Me.Id_Expediente = Id_Expediente
        Me.Id_Documento = Id_Documento
        Me.EnumSerieAviso = EnumSerieAviso
        Me.m_EnumSerieInicial = EnumSerieAviso
        Me.m_oMeFormAvisosManualesCode = New FormAvisosManualesCode(Me)
        InitializeComponent()
        Me.m_bDocumentodeRenuncia = False
        InitWXPContextMenu()
        Me.SetResourceKeys()
        ' Set after the menu is built, which works because InitWXPContextMenu does not read it.
        Me.m_iIdTipoDocumentoTitulo = iIdTipoDocumentoTitulo
    End Sub

    ''' <summary>
    ''' Document id; a value above 0 makes this a document-level window and unlocks the generation
    ''' menus, while 0 or less means the expediente level.
    ''' </summary>
    Friend Id_Documento As Integer
    Friend Id_Expediente As Integer

    ''' <summary>
    ''' Current series filter. The radios and series combos change it, and both the code object and
    ''' the BusinessException message mapping read it; it starts equal to m_EnumSerieInicial.
    ''' </summary>
    Friend EnumSerieAviso As ETipoSerie

    ''' <summary>
    ''' Assigns resource keys only; the texts themselves come from the resource pool and are updated
    ''' through ChangeLanguage.
    ''' </summary>
    Private Sub SetResourceKeys() Implements iresourcekeys.SetResourceKeys
        Me.ResourceKeyForText = "TextNombreFormularioAvisosManuales"
        Me.labelEntidad.ResourceKeyForText = "TextDestinatario"
        Me.labelAvisosPendientes.ResourceKeyForText = "TextAvisosManualesPendientes"
        Me.labelHistoricoAvisos.ResourceKeyForText = "TextHistoricoAvisosManuales"
        Me.WinRadioCol.ResourceKeyForText = "TextColegiados"
        Me.WinRadioEnc.ResourceKeyForText = "TextEncargantes"
        Me.CheckBoxVisado.ResourceKeyForText = "TextSituacionesIncidencias"
        Me.CheckBoxEconomicos.ResourceKeyForText = "TextEconomicos"
        Me.Labelveraviso.ResourceKeyForText = "TextVerAvisos"
        Me.winradioOtros.ResourceKeyForText = "TextOtros"
        Me.LabelSerie.ResourceKeyForText = "TextColumnTIPO"
        Me.WinCheckBoxHistorico.ResourceKeyForText = "TextHistorico"

    End Sub
    ''' <summary>
    ''' Forwards a double click on the history list to the code object, which decides what to do
    ''' with the selected entry.
    ''' </summary>
    Private Sub ListViewHistorico_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewHistorico.DoubleClick
        Try
            Me.m_oMeFormAvisosManualesCode.ListViewHistorico_ItemDblClick()

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Load delegates to the code object, so the initial filling of combos and lists happens there
    ''' rather than in the constructor.
    ''' </summary>
    Private Sub FormAvisosManuales_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_oMeFormAvisosManualesCode.FormAvisosManuales_Load()

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Letter notice. A known requirements text picks its message by the current series: minutes
    ''' for NoColegiadoTieneMinutas, effects for ColegiadoTieneEfectos, and a generic one otherwise.
    ''' The channel text shows the missing-destination message.
    ''' </summary>
    Private Sub GenerarCarta(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.GenerarCarta()

        Catch oBsEx As BusinessException
            ' Only an exact match of the requirements text is handled here, while the channel text
            ' is matched by prefix; any other business message shows nothing.
            If oBsEx.Message = "No se cumplen los requisitos para generar un aviso a la entidad" Then
                If Me.EnumSerieAviso = ETipoSerie.NoColegiadoTieneMinutas Then
                    ShowMsg(ResourcesPool.GetString("TextMessageEncarganteNoTieneMinutas"))
                ElseIf Me.EnumSerieAviso = ETipoSerie.ColegiadoTieneEfectos Then
                    ShowMsg(ResourcesPool.GetString("TextMessageColegiadoNoTieneEfectos"))
                Else
                    ShowMsg(ResourcesPool.GetString("TextMessageNoExistenDatosDisponiblesParaAviso"))
                End If
            ElseIf oBsEx.Message.StartsWith("No hay destino para el canal existente") Then
                ShowMsg(ResourcesPool.GetString("TextMessageNoExisteDestinoCanalParaAviso"))

            End If
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the form requested by the code object on to the base OnFormShow, so child forms open
    ''' through the host's normal path.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormAvisosManualesCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same series-based mapping as GenerarCarta, for a telephone call notice.
    ''' </summary>
    Private Sub GenerarLlamadatelefonica(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.GenerarLlamadatelefonica()

        Catch oBsEx As BusinessException
            ' Both texts are compared exactly here, so a message with more text after either one
            ' shows nothing.
            If oBsEx.Message = "No se cumplen los requisitos para generar un aviso a la entidad" Then
                If Me.EnumSerieAviso = ETipoSerie.NoColegiadoTieneMinutas Then
                    ShowMsg(ResourcesPool.GetString("TextMessageEncarganteNoTieneMinutas"))
                ElseIf Me.EnumSerieAviso = ETipoSerie.ColegiadoTieneEfectos Then
                    ShowMsg(ResourcesPool.GetString("TextMessageColegiadoNoTieneEfectos"))
                Else
                    ShowMsg(ResourcesPool.GetString("TextMessageNoExistenDatosDisponiblesParaAviso"))
                End If
            ElseIf oBsEx.Message = "No hay destino para el canal existente" Then
                ShowMsg(ResourcesPool.GetString("TextMessageNoExisteDestinoCanalParaAviso"))

            End If

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Fax notice; both texts are matched by prefix, so messages that append details still map to
    ''' the localized text.
    ''' </summary>
    Private Sub GenerarFax(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.GenerarFax()

        Catch oBsEx As BusinessException
            If oBsEx.Message.StartsWith("No se cumplen los requisitos para generar un aviso a la entidad") Then
                If Me.EnumSerieAviso = ETipoSerie.NoColegiadoTieneMinutas Then
                    ShowMsg(ResourcesPool.GetString("TextMessageEncarganteNoTieneMinutas"))
                ElseIf Me.EnumSerieAviso = ETipoSerie.ColegiadoTieneEfectos Then
                    ShowMsg(ResourcesPool.GetString("TextMessageColegiadoNoTieneEfectos"))
                Else
                    ShowMsg(ResourcesPool.GetString("TextMessageNoExistenDatosDisponiblesParaAviso"))
                End If
            ElseIf oBsEx.Message.StartsWith("No hay destino para el canal existente") Then
                ShowMsg(ResourcesPool.GetString("TextMessageNoExisteDestinoCanalParaAviso"))
            End If

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Electronic mail notice, with the same prefix matching as GenerarFax.
    ''' </summary>
    Private Sub GenerarCorreoElectronico(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.GenerarCorreoElectronico()
        Catch oBsEx As BusinessException
            If oBsEx.Message.StartsWith("No se cumplen los requisitos para generar un aviso a la entidad") Then
                If Me.EnumSerieAviso = ETipoSerie.NoColegiadoTieneMinutas Then
                    ShowMsg(ResourcesPool.GetString("TextMessageEncarganteNoTieneMinutas"))
                ElseIf Me.EnumSerieAviso = ETipoSerie.ColegiadoTieneEfectos Then
                    ShowMsg(ResourcesPool.GetString("TextMessageColegiadoNoTieneEfectos"))
                Else
                    ShowMsg(ResourcesPool.GetString("TextMessageNoExistenDatosDisponiblesParaAviso"))
                End If
            ElseIf oBsEx.Message.StartsWith("No hay destino para el canal existente") Then
                ShowMsg(ResourcesPool.GetString("TextMessageNoExisteDestinoCanalParaAviso"))
            End If

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Deletes the selected pending notice through the code object; there is no BusinessException
    ''' branch, so business errors are reported through the general branches.
    ''' </summary>
    Private Sub BorrarAviso(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.BorrarAviso()

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Generates renunciation notices and shows the exception's MessageForUser directly instead of
    ''' mapping known texts.
    ''' </summary>
    Private Sub Renuncias(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.Renuncias()
        Catch oBsEx As BusinessException
            ShowError(ResourcesPool.DefaultError, oBsEx.MessageForUser)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Reachable only from the history menu, which exists only for users with the
    ''' GestionAvisosColegiados permission.
    ''' </summary>
    Private Sub BorrarAvisoDehistorico(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.BorrarAvisoDeHistorico()

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Entry present only with that permission and a ColegiadoTieneEfectos series at construction;
    ''' business errors show MessageForUser.
    ''' </summary>
    Private Sub GenerarAvisoDocumentoDescargadoAdministracion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oMeFormAvisosManualesCode.GenerarDocumentoDescargadoAdministracion()

        Catch oBsEx As BusinessException
            ShowError(ResourcesPool.DefaultError, oBsEx.MessageForUser)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' One of the entries added only for users whose name passes the prefix test in
    ''' InitWXPContextMenu and only when the document id is positive.
    ''' </summary>
    Private Sub GenerarAvisoDiligenciaBELLAREX(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oMeFormAvisosManualesCode.GenerarAvisoDiligenciaBELLAREX()

        Catch oBsEx As BusinessException
            ShowError(ResourcesPool.DefaultError, oBsEx.MessageForUser)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub GenerarAvisoDiligenciaConformeBELLAREX(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oMeFormAvisosManualesCode.GenerarAvisoDiligenciaConformeBELLAREX()

        Catch oBsEx As BusinessException
            ShowError(ResourcesPool.DefaultError, oBsEx.MessageForUser)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub GenerarAvisoDiligenciaNoConformeBELLAREX(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oMeFormAvisosManualesCode.GenerarAvisoDiligenciaNoConformeBELLAREX()

        Catch oBsEx As BusinessException
            ShowError(ResourcesPool.DefaultError, oBsEx.MessageForUser)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Same conditions as the other entries of the user-dependent menu; business errors show
    ''' MessageForUser.
    ''' </summary>
    Private Sub GenerarCfoVisado(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oMeFormAvisosManualesCode.GenerarCfoVisado()

        Catch oBsEx As BusinessException
            ShowError(ResourcesPool.DefaultError, oBsEx.MessageForUser)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Preparado entry, shown under the same permission and series conditions as the Descargado
    ''' entry.
    ''' </summary>
    Private Sub GenerarAvisoPreparadoParaRetirar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.GenerarPreparado()

        Catch oBsEx As BusinessException
            ShowError(ResourcesPool.DefaultError, oBsEx.MessageForUser)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Calls the shared GenerarAviso with the ObraOficial1 series, True and no extra parameters;
    ''' the code object gives the flag and parameters their meaning.
    ''' </summary>
    Private Sub GenerarAvisoObraOficial(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oMeFormAvisosManualesCode.GenerarAviso(ETipoSerie.ObraOficial1, True, Nothing)
        Catch oBsEx As BusinessException
            ShowError(ResourcesPool.DefaultError, oBsEx.MessageForUser)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub GenerarExpedienteDocumentosEnTramite(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' This is the only entry at the expediente level. It passes two strings: a fixed start
            ' date string and today's date from Now.ToShortDateString, which follows the current
            ' culture's short date format.
            Me.m_oMeFormAvisosManualesCode.GenerarAviso(ETipoSerie.TramitesEntrada, True, New Object() {"01/01/2004", Now.ToShortDateString()})


        Catch oBsEx As BusinessException
            ShowError(ResourcesPool.DefaultError, oBsEx.MessageForUser)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' There is no BusinessException branch here, so MessageForUser is not shown for this series or
    ''' for ObraOficial3.
    ''' </summary>
    Private Sub GenerarAvisoObraOficial2(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.GenerarAviso(ETipoSerie.ObraOficial2, True, Nothing)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub GenerarAvisoObraOficial3(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.GenerarAviso(ETipoSerie.ObraOficial3, True, Nothing)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The orders book and the incidents book use their own code-object methods instead of
    ''' GenerarAviso.
    ''' </summary>
    Private Sub GenerarAvisoLibroOrdenes(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.GenerarLibroOrdenes()
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub GenerarAvisoLibroIncidencias(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormAvisosManualesCode.GenerarLibroIncidencias()
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Called from the menu, the history checkbox and RefrescarPantalla; it catches its own errors,
    ''' so these callers never receive them.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oMeFormAvisosManualesCode.Refrescar()

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' The base class switches the resource texts first, and only then does the code object update
    ''' what it builds itself, so it reads the new language.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_oMeFormAvisosManualesCode.ChangeLanguage()

        Catch oBsEx As Generic.Log.LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads only while m_bLoad is set. The loaded data is cleared before loading for the newly
    ''' selected encargante.
    ''' </summary>
    Private Sub comboEntidadEncargantes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboEntidadEncargante.SelectedIndexChanged
        Try
            If m_bLoad = True Then

                Me.m_oMeFormAvisosManualesCode.LimpiarDataSets()
                Me.m_oMeFormAvisosManualesCode.CargarAvisos()

            End If

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Colegiado entity combo; follows the same clear-then-load pattern as the encargante combo.
    ''' </summary>
    Private Sub comboEntidad_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboEntidad.SelectedIndexChanged
        Try

            If m_bLoad = True Then

                Me.m_oMeFormAvisosManualesCode.LimpiarDataSets()
                Me.m_oMeFormAvisosManualesCode.CargarAvisos()

            End If
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only stores the text for FormTitle, so callers set it before the host reads the title.
    ''' </summary>
    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try

            m_sTitulo = sTitulo

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Return m_sTitulo
        End Get
    End Property
    ''' <summary>
    ''' Envelope printing from the Otros menu.
    ''' </summary>
    Private Sub ImprimirSobres(ByVal sender As Object, ByVal e As EventArgs)
        Try

            Me.m_oMeFormAvisosManualesCode.MenuImprimirSobres()

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' A change of cell in the pending grid can raise the same requirements and channel business
    ''' errors as generation does. They are matched by prefix and shown as the same localized
    ''' messages.
    ''' </summary>
    Private Sub GridColaAvisos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridColaAvisos.CurrentCellChanged
        Try
            Me.m_oMeFormAvisosManualesCode.GridColaAvisos_CurrentCellChanged()
        Catch oBsEx As BusinessException
            If oBsEx.Message.StartsWith("No se cumplen los requisitos para generar un aviso a la entidad") Then
                If Me.EnumSerieAviso = ETipoSerie.NoColegiadoTieneMinutas Then
                    ShowMsg(ResourcesPool.GetString("TextMessageEncarganteNoTieneMinutas"))
                ElseIf Me.EnumSerieAviso = ETipoSerie.ColegiadoTieneEfectos Then
                    ShowMsg(ResourcesPool.GetString("TextMessageColegiadoNoTieneEfectos"))
                Else
                    ShowMsg(ResourcesPool.GetString("TextMessageNoExistenDatosDisponiblesParaAviso"))
                End If
            ElseIf oBsEx.Message.StartsWith("No hay destino para el canal existente") Then
                ShowMsg(ResourcesPool.GetString("TextMessageNoExisteDestinoCanalParaAviso"))
            End If

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Forwards sender and arguments so the code object can find the cell that was double clicked.
    ''' </summary>
    Private Sub GridColaAvisos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridColaAvisos.DoubleClick
        Try

            Me.m_oMeFormAvisosManualesCode.GridColaAvisos_CurrentCellControlDoubleClick(sender, e)

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Switches to colegiado recipients: shows the colegiado combo and series list and hides the
    ''' encargante ones. It re-enables menu Item(0), shows the history box unless the format is
    ''' Cuadriplicado, then clears and reloads.
    ''' </summary>
    Private Sub WinRadioCol_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinRadioCol.CheckedChanged
        Try

            If WinRadioCol.Checked And m_bLoad = True Then

                ETipoReceptor = EReceptoresAvisosManuales.Colegiados
                ' Restores the series passed to the constructor, which undoes the
                ' NoColegiadoTieneMinutas set by the Encargantes radio. Both constructors fill
                ' m_EnumSerieInicial.
                EnumSerieAviso = m_EnumSerieInicial


                ' The flag ends True after these two lines, so control events keep reloading.
                m_bLoad = False
                m_bLoad = True
                Labelveraviso.Visible = True
                labelEntidad.Visible = True
                ComboEntidadEncargante.Visible = False
                comboEntidad.Visible = True
                ' Item(0) is the first menu added in InitWXPContextMenu, which may be the
                ' generation, renunciations or deletion menu depending on the construction state.
                m_WXPcontextMenu.Item(0).Enabled = True


                WinComboBoxTiposSeriesCol.Visible = True
                WinComboBoxTiposSeriesEnc.Visible = False
                ' Repaints before the load so the visibility changes appear while CargarAvisos
                ' runs.
                Me.Refresh()
                If m_IdTratamientoFormato <> TiposFormatos.Cuadriplicado Then
                    WinCheckBoxHistorico.Visible = True

                End If
                Me.m_oMeFormAvisosManualesCode.LimpiarDataSets()
                Me.m_oMeFormAvisosManualesCode.CargarAvisos()
            End If
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Switches to encargante recipients, forces the series to NoColegiadoTieneMinutas and unchecks
    ''' the history box before reloading.
    ''' </summary>
    Private Sub WinRadioEnc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinRadioEnc.CheckedChanged
        Try
            If WinRadioEnc.Checked And m_bLoad = True Then
                ETipoReceptor = EReceptoresAvisosManuales.Encargantes

                EnumSerieAviso = ETipoSerie.NoColegiadoTieneMinutas
                m_bLoad = False
                m_bLoad = True
                Labelveraviso.Visible = False

                labelEntidad.Visible = True
                ComboEntidadEncargante.Visible = True
                comboEntidad.Visible = False
                m_WXPcontextMenu.Item(0).Enabled = True


                WinComboBoxTiposSeriesCol.Visible = False
                WinComboBoxTiposSeriesEnc.Visible = True
                If m_IdTratamientoFormato <> TiposFormatos.Cuadriplicado Then
                    WinCheckBoxHistorico.Visible = True
                    ' If the box was checked, unchecking it raises
                    ' WinCheckBoxHistorico_CheckedChanged, which restores edit mode and refreshes
                    ' before the reload below.
                    WinCheckBoxHistorico.Checked = False
                End If
                Me.Refresh()
                Me.m_oMeFormAvisosManualesCode.LimpiarDataSets()
                Me.m_oMeFormAvisosManualesCode.CargarAvisos()
                ' Set after the load. If the combo held another value, this raises
                ' WinTipoSerieEnc_CheckedChanged, which sets the same series and loads a second
                ' time.
                WinComboBoxTiposSeriesEnc.SelectedValue = ETipoSerie.NoColegiadoTieneMinutas

            End If


        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Otros recipients have no entity or series: the combos, labels and history box are hidden,
    ''' Item(0) is disabled and the series becomes Ninguna before the reload.
    ''' </summary>
    Private Sub WinRadioOtros_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles winradioOtros.CheckedChanged
        Try
            If winradioOtros.Checked And m_bLoad = True Then

                ETipoReceptor = EReceptoresAvisosManuales.Otros
                EnumSerieAviso = ETipoSerie.Ninguna
                m_bLoad = False
                m_bLoad = True

                Labelveraviso.Visible = False
                labelEntidad.Visible = False
                ComboEntidadEncargante.Visible = False
                comboEntidad.Visible = False
                m_WXPcontextMenu.Item(0).Enabled = False

                WinCheckBoxHistorico.Visible = False
                ' If the box was checked, this raises WinCheckBoxHistorico_CheckedChanged, whose
                ' unchecked branch re-enables the whole menu group and refreshes; Item(0) keeps
                ' the disabled state set above.
                WinCheckBoxHistorico.Checked = False
                Me.Refresh()
                Me.m_oMeFormAvisosManualesCode.LimpiarDataSets()
                Me.m_oMeFormAvisosManualesCode.CargarAvisos()

            End If
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps at least one of the two filter boxes checked. Unchecking the last one rechecks it with
    ''' m_bLoad cleared, so the nested event skips the reload and CargarAvisos runs only once. For
    ''' example, with only Visado checked, clearing it brings it back checked and the list reloads
    ''' with the same filters.
    ''' </summary>
    Private Sub CheckBoxVisado_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxVisado.CheckedChanged
        Try
            If m_bLoad = True Then
                If CheckBoxVisado.Checked = False And CheckBoxEconomicos.Checked = False Then
                    m_bLoad = False

                    CheckBoxVisado.Checked = True
                    m_bLoad = True
                End If
                Me.m_oMeFormAvisosManualesCode.CargarAvisos()
            End If

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try


    End Sub
    ''' <summary>
    ''' Mirror of CheckBoxVisado_CheckedChanged for the economic filter box.
    ''' </summary>
    Private Sub CheckBoxEconomicos_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxEconomicos.CheckedChanged
        Try
            If m_bLoad = True Then
                If CheckBoxVisado.Checked = False And CheckBoxEconomicos.Checked = False Then
                    m_bLoad = False

                    CheckBoxEconomicos.Checked = True
                    m_bLoad = True
                End If
                Me.m_oMeFormAvisosManualesCode.CargarAvisos()
            End If

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the grid's cell click arguments so the code object sees the clicked row and column.
    ''' </summary>
    Private Sub GridColaAvisos_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridColaAvisos.CellClick
        Try

            Me.m_oMeFormAvisosManualesCode.GridColaAvisos_CellClick(sender, e)

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ListViewHistorico_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewHistorico.Click
        Try
            Me.m_oMeFormAvisosManualesCode.ListViewHistorico_Click(sender, e)

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The wait cursor is reset in Finally, so it returns to the default even when the query fails.
    ''' </summary>
    Private Sub EstadoAcuseRecibo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.m_oMeFormAvisosManualesCode.EstadoAcuseRecibo()

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Acts only while the colegiado radio is checked. The selected value is converted to Int32 and
    ''' then to ETipoSerie, and a Nothing value converts to 0.
    ''' </summary>
    Private Sub WinTipoSerieCol_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboBoxTiposSeriesCol.SelectedValueChanged
        Try

            If WinRadioCol.Checked And m_bLoad = True Then

                ETipoReceptor = EReceptoresAvisosManuales.Colegiados
                EnumSerieAviso = DirectCast(CType(WinComboBoxTiposSeriesCol.SelectedValue, System.Int32), ETipoSerie)

                m_bLoad = False
                m_bLoad = True
                labelEntidad.Visible = True
                ComboEntidadEncargante.Visible = False
                comboEntidad.Visible = True
                m_WXPcontextMenu.Item(0).Enabled = True


                WinComboBoxTiposSeriesCol.Visible = True
                WinComboBoxTiposSeriesEnc.Visible = False


                ' Unlike the radio handlers, the series handlers actively hide and uncheck the
                ' history box for the Cuadriplicado format.
                If m_IdTratamientoFormato = TiposFormatos.Cuadriplicado Then
                    WinCheckBoxHistorico.Checked = False
                    WinCheckBoxHistorico.Visible = False

                End If

                Me.Refresh()

                Me.m_oMeFormAvisosManualesCode.LimpiarDataSets()
                Me.m_oMeFormAvisosManualesCode.CargarAvisos()

            End If
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Encargante counterpart of WinTipoSerieCol_CheckedChanged; the SelectedValue assignment in
    ''' WinRadioEnc_CheckedChanged also raises it.
    ''' </summary>
    Private Sub WinTipoSerieEnc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboBoxTiposSeriesEnc.SelectedValueChanged
        Try
            If WinRadioEnc.Checked And m_bLoad = True Then
                ETipoReceptor = EReceptoresAvisosManuales.Encargantes
                EnumSerieAviso = DirectCast(CType(WinComboBoxTiposSeriesEnc.SelectedValue, System.Int32), ETipoSerie)
                m_bLoad = False
                m_bLoad = True

                labelEntidad.Visible = True
                ComboEntidadEncargante.Visible = True
                comboEntidad.Visible = False
                m_WXPcontextMenu.Item(0).Enabled = True

                If m_IdTratamientoFormato = TiposFormatos.Cuadriplicado Then
                    WinCheckBoxHistorico.Checked = False
                    WinCheckBoxHistorico.Visible = False
                End If
                WinComboBoxTiposSeriesCol.Visible = False
                WinComboBoxTiposSeriesEnc.Visible = True
                Me.Refresh()
                Me.m_oMeFormAvisosManualesCode.LimpiarDataSets()
                Me.m_oMeFormAvisosManualesCode.CargarAvisos()

            End If
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Checking the box enters history mode: the context menu is disabled and the form switches to
    ''' EditSelection. The entity combo, the series combo for colegiados and the history box itself
    ''' then go back to Edit so the user can still change them. Unchecking restores Edit and the
    ''' menu, and both branches end with Refrescar. This handler is not gated by m_bLoad.
    ''' </summary>
    Private Sub WinCheckBoxHistorico_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinCheckBoxHistorico.CheckedChanged
        Try
            If WinCheckBoxHistorico.Checked = True Then

                Me.WinContextMenu.Enabled = False
                Me.ChangeDisplayMode(Gui.DisplayModes.EditSelection)

                ' The Otros radio stays visible only in renunciation mode, and both branches apply
                ' the same rule.
                If m_bDocumentodeRenuncia = False Then
                    winradioOtros.Visible = False
                End If
                If WinRadioCol.Checked = True Then
                    comboEntidad.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    WinComboBoxTiposSeriesCol.ChangeDisplayMode(Gui.DisplayModes.Edit)
                ElseIf WinRadioEnc.Checked = True Then
                    ComboEntidadEncargante.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    WinComboBoxTiposSeriesEnc.ChangeDisplayMode(Gui.DisplayModes.Edit)
                End If
                WinCheckBoxHistorico.ChangeDisplayMode(Gui.DisplayModes.Edit)
                Refrescar(sender, e)
            Else

                Me.WinContextMenu.Enabled = True
                Me.ChangeDisplayMode(Gui.DisplayModes.Edit)
                If m_bDocumentodeRenuncia = False Then
                    winradioOtros.Visible = False
                End If
                If WinRadioCol.Checked = True Then
                    comboEntidad.ChangeDisplayMode(Gui.DisplayModes.Edit)
                ElseIf WinRadioEnc.Checked = True Then
                    ComboEntidadEncargante.ChangeDisplayMode(Gui.DisplayModes.Edit)
                End If
                WinCheckBoxHistorico.ChangeDisplayMode(Gui.DisplayModes.Edit)
                Refrescar(sender, e)
            End If

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Activated fires each time the window gains focus, so the event repeats on every switch back
    ''' to this form.
    ''' </summary>
    Private Sub FormAvisosManuales_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            RaiseEvent FormFocoAvisosAExplorador(Me.Id_Expediente, Me.Id_Documento, Me.Name)

        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Host-triggered refresh. Refrescar handles its own errors, so the catch branches here mainly
    ''' cover the cursor changes, and Finally always restores the default cursor.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Cursor = Cursors.WaitCursor
            Me.Refrescar(sender, e)
        Catch oBsEx As LogSavedException
            ShowError(ResourcesPool.DefaultError, oBsEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            ShowError(ResourcesPool.DefaultError)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

End Class
