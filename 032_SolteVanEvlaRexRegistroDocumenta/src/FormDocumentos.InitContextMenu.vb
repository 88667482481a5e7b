' Builds the document form's context menus and hands its button, grid, display-mode and language
' events to the m_oFormDocumentosCode object, which does the actual work. CommonInit loads
' permissions and then calls InitContextMenu. InitContextMenu reads two configuration flags, the
' TORNERA constant and the permission flags to decide which menus and items exist and which are
' enabled. Each handler wraps its call in the same pattern: a LogSavedException only shows the
' default error, while any other exception is first written to the remote log and then shown. The
' menu fields assigned here are members of the partial class, so other code of the form can reach
' them.
Imports Generic.Resources
Imports Generic.DataManager
Imports Generic.Log
Imports Generic.Security
Imports Gui
Imports Gui.Forms
Imports System.Configuration
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.ComponentesDeServidor

Partial Public Class FormDocumentos
    Inherits WinForm
    Implements IContextMenuProvider
    Implements IResourceKeys
    Implements ISolapa


#Region " Atributos "

#End Region

#Region " Constructor/Destructor "

#End Region

#Region " Métodos Protegidos "
    ''' <summary>
    ''' Shared set-up step, with bModoEncomenda passed straight on to the menu builder. Permissions
    ''' are loaded before the menu is built because InitContextMenu reads the permission flags when
    ''' enabling items. If loading permissions throws, the menu is not built at all.
    ''' </summary>
    Protected Overridable Sub CommonInit(ByVal bModoEncomenda As Boolean)
        Try
            CargarPermisos()
            InitContextMenu(bModoEncomenda)
        Catch oLogEx As LogSavedException
            ' The exception's message is not shown here. Only the default error text appears,
            ' unlike the public handlers further down, which pass oLogEx.Message.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu enabling is left to the code object. Both catch branches only show the default error,
    ''' and neither writes to the remote log.
    ''' </summary>
    Protected Overridable Sub HabilitacionMenu()
        Try
            m_oFormDocumentosCode.HabilitacionMenu()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the context menu group in a fixed order: edit, documents, tramitación,
    ''' documentación, otros, navigation, ESS, CFO, renuncias. TORNERA removes the
    ''' documentación, otros, CFO and renuncias menus and some document items.
    ''' </summary>
    Protected Overridable Sub InitContextMenu(ByVal bModoEncomenda As Boolean)
        Try
            ' The AppSettings string is converted implicitly to Boolean. Unlike bProfCFO below, a
            ' failed conversion here is not caught locally, so it ends up in the outer catch and
            ' the whole menu build stops.
            Dim bTrazar As Boolean = ConfigurationSettings.AppSettings.Get("ActivarTraza")
            Dim bProfCFO As Boolean
            ' The inner Try makes any failure reading or converting "ActivarProfesionales" fall
            ' back to False, so the menu can still be built without that setting.
            Try
                bProfCFO = ConfigurationSettings.AppSettings.Get("ActivarProfesionales")
            Catch ex As Exception
                bProfCFO = False
            End Try

            ' A new group is created on every call, so calling InitContextMenu again replaces the
            ' earlier group instead of adding to it.
            m_WXPContextMenuGroup = New WinXPContextMenuGroup

            ' Menú de edición
            Dim WinXPContextMenu As New WinXPContextMenu
            ' "TextVacio" is the title key for this first menu, and for the otros and navigation
            ' menus too.
            WinXPContextMenu.ResourceKeyForText = "TextVacio"
            WinMenuMostrarExpediente = WinXPContextMenu.AddMenuItem("TextIraExpediente", New EventHandler(AddressOf MenuMostrarExpediente))
            WinMenuMostrarExpediente.ResourceKeyForPicture = "imgIconoExpediente"
            WinMenuMostrarExpediente.PictureVisible = True
            WinMenuEstructuraDocumental = WinXPContextMenu.AddMenuItem("TextIraEstructuraDocumental", New EventHandler(AddressOf MenuMostrarEstructuraDocumental))
            ' Opening the document structure depends on document-manager permission rather than on
            ' document management permission, as do the visado date change and Visar further down.
            WinMenuEstructuraDocumental.Enabled = bPermisosGestorDocumental
            WinMenuEstructuraDocumental.ResourceKeyForPicture = "imgPequeEstructuraParaMenu"
            WinMenuEstructuraDocumental.PictureVisible = True
            m_WXPContextMenuGroup.AddContextMenu(WinXPContextMenu)

            ' Menú de documentos
            WinXPContextMenu = New WinXPContextMenu()
            WinXPContextMenu.Name = "Documentos"
            WinXPContextMenu.ResourceKeyForText = "TextDocumento"
            ' Editing and editing states both need document management and registration
            ' permission. Without it the items still appear but are disabled.
            m_oWCMEditarDatos = WinXPContextMenu.AddMenuItem("TextEditarDocumento", New EventHandler(AddressOf MenuEditarDocumentoActual))
            m_oWCMEditarDatos.Enabled = bPermisoGestionYRegistroDeDocumentos
            WinMenuEditarEstadosDocumentos = WinXPContextMenu.AddMenuItem("TextEditarEstadosDocumentos", New EventHandler(AddressOf MenuMostrarEstadosDocumento))
            WinMenuEditarEstadosDocumentos.Enabled = bPermisoGestionYRegistroDeDocumentos

            ' The order and incident books are built only outside TORNERA, so their
            ' fields are left unassigned in that mode.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                WinMenuLibroOrdenes = WinXPContextMenu.AddMenuItem("TextLibroOrdenes", New EventHandler(AddressOf MenuVerEditarOrdenes))
                WinMenuLibroIncidencias = WinXPContextMenu.AddMenuItem("TextLibroIncidencias", New EventHandler(AddressOf MenuVerEditarIncidencias))
            End If

            m_oMenuAltaColegiado = WinXPContextMenu.AddMenuItem("TextAltaColegiado", New EventHandler(AddressOf MenuMostrarAltaColegiado))
            ' The same rule is used for every alta/baja item. A new document always disables the
            ' item, whatever the permission. For an existing document, the item follows
            ' bPermisoGestionYRegistroDeDocumentos. For example, a new document held by a user
            ' with full permission still gets a disabled item.
            If bEsDocumentoNuevo Then m_oMenuAltaColegiado.Enabled = False Else m_oMenuAltaColegiado.Enabled = bPermisoGestionYRegistroDeDocumentos
            m_oMenuBajaColegiado = WinXPContextMenu.AddMenuItem("TextBajaColegiado", New EventHandler(AddressOf MenuMostrarBajaColegiado))
            If bEsDocumentoNuevo Then m_oMenuBajaColegiado.Enabled = False Else m_oMenuBajaColegiado.Enabled = bPermisoGestionYRegistroDeDocumentos
            m_oMenuAltaEncargante = WinXPContextMenu.AddMenuItem("TextAltaEncargante", New EventHandler(AddressOf MenuMostrarAltaEncargante))
            If bEsDocumentoNuevo Then m_oMenuAltaEncargante.Enabled = False Else m_oMenuAltaEncargante.Enabled = bPermisoGestionYRegistroDeDocumentos
            m_oMenuBajaEncargante = WinXPContextMenu.AddMenuItem("TextBajaEncargante", New EventHandler(AddressOf MenuMostrarBajaEncargante))
            If bEsDocumentoNuevo Then m_oMenuBajaEncargante.Enabled = False Else m_oMenuBajaEncargante.Enabled = bPermisoGestionYRegistroDeDocumentos

            ' With tracing on, the professional alta/baja items go into the documents menu.
            ' Whether they also appear in the CFO menu is decided later, by the condition on
            ' bTrazar and bProfCFO.
            If bTrazar Then
                m_oMenuAltaProfesional = WinXPContextMenu.AddMenuItem("TextAltaProfesional", New EventHandler(AddressOf MenuMostrarAltaProfesional))
                If bEsDocumentoNuevo Then m_oMenuAltaProfesional.Enabled = False Else m_oMenuAltaProfesional.Enabled = bPermisoGestionYRegistroDeDocumentos
                m_oMenuBajaProfesional = WinXPContextMenu.AddMenuItem("TextBajaProfesionales", New EventHandler(AddressOf MenuMostrarBajaProfesional))
                If bEsDocumentoNuevo Then m_oMenuBajaProfesional.Enabled = False Else m_oMenuBajaProfesional.Enabled = bPermisoGestionYRegistroDeDocumentos
            End If

            WinMenuDocumentosRelacionados = WinXPContextMenu.AddMenuItem("TextDocumentosRelacionados", New EventHandler(AddressOf MenuMostrarDocumentosRelacionados))
            WinMenuDocumentosRelacionados.Enabled = bPermisoGestionYRegistroDeDocumentos
            WinMenuCambioFechaVisado = WinXPContextMenu.AddMenuItem("TextCambioFechaVisado", New EventHandler(AddressOf MenuCambiarFechaVisado))
            WinMenuCambioFechaVisado.Enabled = bPermisosGestorDocumental
            ' The clone item exists only while Utilidades.bEntradaEnVigorNuevoCalculoComplejidad()
            ' returns False. Once it returns True, the item is not created and
            ' WinMenuClonarDocumento is not assigned here.
            If Not Utilidades.bEntradaEnVigorNuevoCalculoComplejidad() Then
                WinMenuClonarDocumento = WinXPContextMenu.AddMenuItem("TextClonarDocumento", New EventHandler(AddressOf MenuClonarDocumento))
                WinMenuClonarDocumento.Enabled = bPermisoGestionYRegistroDeDocumentos
            End If
            WinMenuDocumentoEliminar = WinXPContextMenu.AddMenuItem("TextDocumentoEliminar", New EventHandler(AddressOf MenuDocumentoEliminar))
            WinMenuDocumentoEliminar.Enabled = bPermisoGestionYRegistroDeDocumentos

            ' The item is added only outside TORNERA and with visado or administrator
            ' permission. Otherwise it is never created and WinMenuDocumentoEliminarDeColas is
            ' not assigned here.
            If Not ComponentesDeServidor.Constantes.TORNERA And (bPermisosVisado Or bPermisosAdministrador) Then WinMenuDocumentoEliminarDeColas = WinXPContextMenu.AddMenuItem("TextDocumentoEliminarDeColas", New EventHandler(AddressOf MenuDocumentoEliminarDeColas))

            m_WXPContextMenuGroup.AddContextMenu(WinXPContextMenu)

            ' Menú de trámite
            WinXPContextMenu = New WinXPContextMenu()
            WinXPContextMenu.Name = "WXPCtxtMenuTramitacion"
            WinXPContextMenu.ResourceKeyForText = "TextMenuTramitacion"
            ' The first three tramitación items need document management permission, while Visar
            ' needs document-manager permission.
            WinMenuSituacionesIncidencias = WinXPContextMenu.AddMenuItem("TextSituacionesIncidencias", New EventHandler(AddressOf MenuMuestraIncidencias))
            WinMenuSituacionesIncidencias.Enabled = bPermisoGestionYRegistroDeDocumentos
            WinMenuSituacionesIncidencias.ResourceKeyForPicture = "ImgIncorrecto"
            WinMenuDatosTecnicos = WinXPContextMenu.AddMenuItem("TextDatosTecnicos", New EventHandler(AddressOf MenuMuestraDatosTecnicos))
            WinMenuDatosTecnicos.Enabled = bPermisoGestionYRegistroDeDocumentos
            WinMenuDatosTecnicos.ResourceKeyForPicture = "imgcorrectomenu"
            ' Datos técnicos, conceptos económicos and Visar start with their picture hidden. Each
            ' item gets the picture key of the other two, so the icon only shows once something
            ' makes it visible.
            WinMenuDatosTecnicos.PictureVisible = False
            WinMenuConceptosEconomicos = WinXPContextMenu.AddMenuItem("TextConceptosEconomicos", New EventHandler(AddressOf MenuMuestraConceptosEconomicos))
            WinMenuConceptosEconomicos.Enabled = bPermisoGestionYRegistroDeDocumentos
            WinMenuConceptosEconomicos.ResourceKeyForPicture = "imgcorrectomenu"
            WinMenuConceptosEconomicos.PictureVisible = False
            WinMenuVisar = WinXPContextMenu.AddMenuItem("TextVisado", New EventHandler(AddressOf MenuVisar))
            WinMenuVisar.Enabled = bPermisosGestorDocumental
            WinMenuVisar.ResourceKeyForPicture = "imgcorrectomenu"
            WinMenuVisar.PictureVisible = False
            m_WXPContextMenuGroup.AddContextMenu(WinXPContextMenu)


            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' Menú documentación
                WinXPContextMenu = New WinXPContextMenu()
                WinXPContextMenu.Name = "WXPCtxtMenuDocumentacion"
                WinXPContextMenu.ResourceKeyForText = "TextDocumentacion"
                ' This menu has a single item, and it uses the same resource key as the menu
                ' title.
                WinMenuDocumentacion = WinXPContextMenu.AddMenuItem("TextDocumentacion", New EventHandler(AddressOf MenuDocumentacion))
                WinMenuDocumentacion.ResourceKeyForPicture = "imgIconoFichero"
                m_WXPContextMenuGroup.AddContextMenu(WinXPContextMenu)
            End If

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' Menú de otros
                WinXPContextMenu = New WinXPContextMenu()
                WinXPContextMenu.Name = "WXPCtxtMenuOtros"
                WinXPContextMenu.ResourceKeyForText = "TextVacio"
                ' Certificado de registro, envío a administración and interterritorial are added
                ' with no Enabled setting from a permission flag here.
                WinMenuCertificadoRegistro = WinXPContextMenu.AddMenuItem("TextCertificadoRegistro", New EventHandler(AddressOf MenuVerCertificadoRegistro))

                WinMenuEnvioAdministracion = WinXPContextMenu.AddMenuItem("TextMenuEnvioAdministracion", New EventHandler(AddressOf MenuVerAutorizacionesEnvioAdministracion))

                WinMenuInterterritorial = WinXPContextMenu.AddMenuItem("TextMenuInterterritorial", New EventHandler(AddressOf MenuInterterritorial))
                WinMenuInterterritorial.PictureVisible = False

                m_WXPContextMenuGroup.AddContextMenu(WinXPContextMenu)
            End If

            ' Pestaña siguiente y anterior
            WinXPContextMenu = New WinXPContextMenu()
            WinXPContextMenu.Name = "WXPCtxtMenuOtros"
            WinXPContextMenu.ResourceKeyForText = "TextVacio"
            WinMenuDocumentoSiguiente = WinXPContextMenu.AddMenuItem("TextDocumentoSiguiente", New EventHandler(AddressOf MenuNextDocumento))
            ' The picture keys go the opposite way to the labels: "next" gets the left arrow and
            ' "previous" gets the right arrow.
            WinMenuDocumentoSiguiente.ResourceKeyForPicture = "imgFlechaIzquierdaPeque"
            WinMenuDocumentoSiguiente.PictureVisible = True
            WinMenuDocumentoAnterior = WinXPContextMenu.AddMenuItem("TextDocumentoAnterior", New EventHandler(AddressOf MenuPreviousDocumento))
            WinMenuDocumentoAnterior.ResourceKeyForPicture = "imgFlechaDerechaPeque"
            WinMenuDocumentoAnterior.PictureVisible = True
            WinMenuRefrescar = WinXPContextMenu.AddMenuItem("TextRefrescar", New EventHandler(AddressOf MenuRefrescar))
            WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
            WinMenuRefrescar.PictureVisible = True

            m_WXPContextMenuGroup.AddContextMenu(WinXPContextMenu)

            ' Menu de ESS
            WinMenuESS = New WinXPContextMenu
            WinMenuESS.Name = "ESS"
            WinMenuESS.ResourceKeyForText = "TextMenuESS"
            WinMenuESSNuevaFase = WinMenuESS.AddMenuItem("TextNuevaFase", New EventHandler(AddressOf MenuMenuNuevaFaseESS))
            WinMenuESSNuevaFase.Enabled = bPermisoGestionYRegistroDeDocumentos
            WinMenuESSMostrarFases = WinMenuESS.AddMenuItem("TextMenuESSMostrarFases", New EventHandler(AddressOf MenuMenuMostrarFasesESS))
            WinMenuESSMostrarFases.Enabled = bPermisoGestionYRegistroDeDocumentos
            m_WXPContextMenuGroup.AddContextMenu(WinMenuESS)
            WinMenuESS.Visible = False

            ' Menu de CFO
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                WinMenuCFO = New WinXPContextMenu
                WinMenuCFO.Name = "CFO"
                WinMenuCFOTramitacion = WinMenuCFO.AddMenuItem("TextTramitacionCFO", New EventHandler(AddressOf MenuTramitacionCFO))
                ' The CFO tramitación item starts disabled, and the whole CFO menu starts hidden.
                WinMenuCFOTramitacion.Enabled = False

                ' Because Not binds tighter than Or, this reads (Not bTrazar) Or bProfCFO. If
                ' bTrazar is False, the professional items live only in the CFO menu. If bTrazar
                ' is True and bProfCFO is False, they stay only in the documents menu. If both are
                ' True, they appear in both menus, and m_oMenuAltaProfesional and
                ' m_oMenuBajaProfesional end up referring to the CFO copies. Under TORNERA with
                ' bTrazar False, they are never created.
                If Not bTrazar Or bProfCFO Then
                    m_oMenuAltaProfesional = WinMenuCFO.AddMenuItem("TextAltaProfesional", New EventHandler(AddressOf MenuMostrarAltaProfesional))
                    If bEsDocumentoNuevo Then m_oMenuAltaProfesional.Enabled = False Else m_oMenuAltaProfesional.Enabled = bPermisoGestionYRegistroDeDocumentos
                    m_oMenuBajaProfesional = WinMenuCFO.AddMenuItem("TextBajaProfesionales", New EventHandler(AddressOf MenuMostrarBajaProfesional))
                    If bEsDocumentoNuevo Then m_oMenuBajaProfesional.Enabled = False Else m_oMenuBajaProfesional.Enabled = bPermisoGestionYRegistroDeDocumentos
                End If

                ' The CFO title key is set after the items are added, and before the menu joins
                ' the group.
                WinMenuCFO.ResourceKeyForText = "TextDocumentacionCFO"
                WinMenuCFO.Visible = False
                m_WXPContextMenuGroup.AddContextMenu(WinMenuCFO)
            End If

            ' Menu de renuncias
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                WinMenuRenuncias = New WinXPContextMenu
                WinMenuRenuncias.ResourceKeyForText = "TextRenuncias"
                WinMenuRenunciasTramitacion = WinMenuRenuncias.AddMenuItem("TextMenuTramitacion", New EventHandler(AddressOf MenuTramitacionRenuncias))
                ' The avisos item of the renuncias menu is added only when the user has the
                ' GestionDeArquitectos functionality. The tramitación item is added for everyone.
                If PermisosUsuario.TienePermisosPara(Funcionalidades.GestionDeArquitectos) Then
                    WinMenuRenunciasTramitacion = WinMenuRenuncias.AddMenuItem("TextAvisos", New EventHandler(AddressOf MenuRenuncias))
                End If

                m_WXPContextMenuGroup.AddContextMenu(WinMenuRenuncias)
                ' Like ESS and CFO, the renuncias menu joins the group hidden.
                WinMenuRenuncias.Visible = False
            End If

        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region " Métodos Públicos "
    ''' <summary>
    ''' Resource keys are set by the code object. Here the form itself only adds the error display
    ''' around the call.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            m_oFormDocumentosCode.SetResourceKeys()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' The title is the "TextDoc" resource string followed by the document code.
            Text = ResourcesPool.GetString("TextDoc") + m_oFormDocumentosCode.m_sCodigoDocumento
            ' FormId joins the expediente and document ids. For example, IdExpediente 12 and
            ' IdDocumento 5 give "Doc. 12,5".
            FormId = "Doc. " & m_oFormDocumentosCode.IdExpediente & "," & m_oFormDocumentosCode.IdDocumento
            ' Title and FormId are set before the base class runs its language change, and the
            ' code object updates its own controls afterwards.
            MyBase.ChangeLanguage(oMultiLanguage)
            m_oFormDocumentosCode.ChangeLanguage(oMultiLanguage)
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancelar.Click
        Try
            ' Cancel handling lives entirely in the code object.
            m_oFormDocumentosCode.buttonCancelar_Click()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonGuardar.Click
        Try
            Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento()
            Dim oNavision As New ComponentesDeServidor.GestionEconomica.Navision()
            ' The flag is cleared first, so it reads True only after a normal save that succeeded.
            bResultadoGuardar = False
            'Si antes hemos cambiado la fecha
            If dtFechaVisado.Visible = True Then
                m_oFormDocumentosCode.buttonGuardarFechaVisado_Click()
            Else
                ' Only when the code object reports success does the form set the flag. It then
                ' notifies listeners with the ids, the trimmed expediente texts and the document
                ' dataset.
                If m_oFormDocumentosCode.buttonGuardar_Click() Then
                    bResultadoGuardar = True
                    RaiseEvent FormDocumentoAExplorador(IdExpediente, IdDocumento, textBoxExpediente.Text.Trim, TextBoxExpedienteCodigoArchivo.Text.Trim, m_oFormDocumentosCode.m_dSetDocumento)
                End If
            End If
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides Sub ChangeDisplayMode(ByVal iMode As DisplayModes)
        Try
            ' The base class switches the mode first. The Nothing check stops the call from going
            ' further while the code object is not assigned.
            MyBase.ChangeDisplayMode(iMode)
            If Not m_oFormDocumentosCode Is Nothing Then
                m_oFormDocumentosCode.ChangeDisplayMode(iMode)
                ' After a mode change, the current language is applied again through
                ' ResourcesPool.Manager so the code object's texts match the new mode.
                m_oFormDocumentosCode.ChangeLanguage(ResourcesPool.Manager)
            End If
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub dataGridColegiadosDocumento_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles dataGridColegiadosDocumento.CurrentCellControlLostFocus
        Try
            ' When a cell editor in the colegiados grid loses focus, the code object checks the
            ' colegiados' percentages.
            m_oFormDocumentosCode.ComprobarPorcentajesColegiados()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub dataGridColegiadosDocumento_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles dataGridColegiadosDocumento.PrepareViewStyleInfo
        Try
            ' Cell styling for the colegiados grid is decided by the code object, which gets the
            ' same event arguments.
            m_oFormDocumentosCode.dataGridColegiadosDocumento_PrepareViewStyleInfo(e)
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub winDataGridEncargantesDocumento_RowEditing(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles winDataGridEncargantesDocumento.RowEditing
        Try
            ' Starting to edit a row in the encargantes grid makes the code object re-evaluate its
            ' buttons.
            m_oFormDocumentosCode.HabilitarBotones()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub winDataGridEncargantesDocumento_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles winDataGridEncargantesDocumento.CurrentCellControlLostFocus
        Try
            ' Leaving a cell in the encargantes grid runs the encargantes' percentage check.
            m_oFormDocumentosCode.ComprobarPorcentajesEncargantes()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub winDataGridEncargantesDocumento_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles winDataGridEncargantesDocumento.PrepareViewStyleInfo
        Try
            ' Cell styling for the encargantes grid is handed on with the original event
            ' arguments.
            m_oFormDocumentosCode.winDataGridEncargantesDocumento_PrepareViewStyleInfo(e)
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub winDataGridProfesionalesDocumento_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles WinDataGridProfesionales.CurrentCellControlLostFocus
        Try
            ' The professionals grid runs its own percentage check when a cell editor loses focus.
            m_oFormDocumentosCode.ComprobarPorcentajesProfesionales()
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Keys typed in the colegiados' grid go to the code object, which keeps the percentage cell numeric.
    ''' </summary>
    Private Sub dataGridColegiadosDocumento_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dataGridColegiadosDocumento.CurrentCellKeyPress
        Try
            ' The sender is passed on so that the shared key handler works on whichever grid
            ' raised the event.
            m_oFormDocumentosCode.Grid_CurrentCellKeyPress(sender, e)
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The same for the professionals' grid.
    ''' </summary>
    Private Sub winDataGridProfesionalesDocumento_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles WinDataGridProfesionales.CurrentCellKeyPress
        Try
            ' This is the same shared key handler as the colegiados grid, reached from
            ' WinDataGridProfesionales.
            m_oFormDocumentosCode.Grid_CurrentCellKeyPress(sender, e)
        Catch oLogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

End Class
