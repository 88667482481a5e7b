' Builds the window for an expediente's technical-data document. The constructor stores the
' expediente code and creates the code-behind object FormDatosTecnicosNuevoCalculo2016Code from
' its arguments. It then lays out the controls, binds their captions to resource keys and builds a
' side context menu of five WinXPContextMenu sections. ChangeLanguage re-applies the captions,
' retitles the window and passes the new language on to the code-behind. GridSuperficies events
' are forwarded to the code-behind. Every entry point handles errors the same way: a
' LogSavedException's message is shown, and any other exception is logged remotely and reported
' with the default error text.
Option Strict Off
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Avisos
Imports Gui
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms

Partial Public Class FormDatosTecnicosNuevoCalculo2016
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, IContextMenuProvider

#Region "   Atributos privados"

#End Region

#Region "   Atributos publicos"

    'Variables Submenu texto libre

    'Menu documentos

    'Menu Datos Tecnicos

#End Region

#Region "   Controles"

#End Region

#Region "  Metodos publicos "

    ''' <summary>
    ''' Inicializa todos los componentes necesarios para el funcionamiento del formulario.
    ''' </summary>
    ''' <param name="iIdExpediente">ID del expediente</param>
    ''' <param name="sExpedienteCodigo">Codigo del expediente</param>
    ''' <param name="iIdDocumento">ID del del documento</param>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                   ByVal sExpedienteCodigo As String, ByVal iIdTipoTrabajoDocumento As Integer, _
                   ByVal iFormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos, _
                   ByVal iEnvioCompleto As Integer, ByVal iIdTituloDocumento As Integer, _
                   ByVal iIdDelegacionTramite As Integer, ByVal dtFechaEntrada As DateTime)
        ' The steps run in a fixed order. The code-behind is created before InitializeComponent,
        ' so its constructor gets the form before any designer control exists.
        ' m_iIdTipoDocumentoTitulo is stored before InitWinXPContextMenu, which reads it to label
        ' a menu item. Spaces are stripped from the code, so "AB 12 3" is kept as "AB123".
        ' Exceptions are caught here, so the caller always gets a form back, though later steps
        ' may not have run.
        Try
            'Para no trabajar en logs con expedientes que posean centenas referencias de la TORTAFEN, filtramos la referencia
            m_sExpedienteCodigo = Replace(sExpedienteCodigo, " ", "")
            'Inicializamos el codebehind
            Me.m_oFrmCode = New FormDatosTecnicosNuevoCalculo2016Code(Me, iIdExpediente, iIdDocumento, _
                                                            iIdTituloDocumento, iFormatoDocumento, _
                                                            iEnvioCompleto, iIdDelegacionTramite, _
                                                            iIdTipoTrabajoDocumento, dtFechaEntrada)

            'Recordamos el Identificador del tipo de documento.
            m_iIdTipoDocumentoTitulo = iIdTituloDocumento

            'Inicializa los componentes
            Me.InitializeComponent()

            'Establece las etiquetas
            SetResourceKeys()

            'Inicializa el menu contextual.
            Me.InitWinXPContextMenu()
        Catch exLogSaved As LogSavedException
            ' A LogSavedException already carries a message to show, so it is displayed next to
            ' the default error and not sent to the remote log as the general catch below does.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            'Guardamos en el log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mensaje al usuario
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Called from the constructor straight after InitializeComponent, because the controls must
    ''' exist before keys can be assigned to them. Captions come from these keys rather than literal
    ''' text, so a new caption needs a key here and a matching entry in the resource pool.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            ' Button captions. buttonFinalizar starts on TextFinalizar; ChangeLanguage may switch
            ' it to TextContinuar.
            Me.buttonGuardar.ResourceKeyForText = "TextAceptar"
            Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
            Me.buttonFinalizar.ResourceKeyForText = "TextFinalizar"
            Me.LabelNumeroViviendas.ResourceKeyForText = "TextNumeroViviendasNuevas"
            Me.labelNumeroViviendasAfectadas.ResourceKeyForText = "TextNumeroViviendasAfectadasIncremento"
            Me.labelPem.ResourceKeyForText = "TextPEM"
            Me.LabelSuperficie.ResourceKeyForText = "TextSuperficie"
            Me.labelPrecioVisado.ResourceKeyForText = "TextPrecioVisado"
            Me.labelPrecioFinal.ResourceKeyForText = "TextPrecioFinal"
            Me.labelComplejidad.ResourceKeyForText = "textComplejidad"
            Me.LabelComplejidadFinal.ResourceKeyForText = "textComplejidadFinal"
            Me.labelMotivo.ResourceKeyForText = "TextMotivo"
            Me.LabelSuperficie.ResourceKeyForText = "TextSuperficie2"
            Me.labelConfirmacion.ResourceKeyForText = "TextBaremacionConfirmada"
            ' Pictures are bound with ResourceKeyForImage, not ResourceKeyForText.
            Me.pictureConfirmacion.ResourceKeyForImage = "imgDatosTecnicosConfirmados"

            ' Captions for the group boxes, the document-type options and the characteristics
            ' fields follow.
            Me.GroupBoxTiposModificaciones.ResourceKeyForText = "TextTipoDocumentoReg"
            Me.groupboxsuperficies.ResourceKeyForText = "TextUsosSuperficies"
            Me.groupDatos.ResourceKeyForText = "TextDatosEstadisticos"
            Me.GroupBoxComplejidad.ResourceKeyForText = "TextComplejidadSupervision"
            Me.groupBoxCaracteristicas.ResourceKeyForText = "TextCaracteristicas"
            Me.labelTipoTramite.ResourceKeyForText = "TextTipoTramite"
            Me.rbtModificacionesSustanciales.ResourceKeyForText = "TextSustancial"
            Me.rbtModificacionesBasicas.ResourceKeyForText = "TextModificacionesBasicas"
            Me.CheckBoxNuevoDocumento.ResourceKeyForText = "TextTipoNuevoDocumento"
            Me.CheckBoxModificacions.ResourceKeyForText = "TextModificaciones"
            Me.rbtModificacionesSustanciales.ResourceKeyForText = "TextModificacionsustancial"
            Me.rbtModificacionesBasicas.ResourceKeyForText = "TextCorrecionBasica"
            Me.CheckBoxRequerimientoMunicipal.ResourceKeyForText = "TextRequeridoAyuntammiento"
            Me.labelTramiteMunicipal.ResourceKeyForText = "TextTramiteMunicipal"
            Me.labelTrabajoDe.ResourceKeyForText = "TextTrabajoDe"
            Me.LabelFase.ResourceKeyForText = "TextFaseDocumentacionDe"
            Me.labelEdificabilidad.ResourceKeyForText = "TextEdificabilidad"
            Me.LabelSuperficieBruta.ResourceKeyForText = "TextSuperficieBruta"
            Me.labelVolumenDemolicion.ResourceKeyForText = "TextVolumenDemolicion"
            Me.LabelUsoCararcteristico.ResourceKeyForText = "TextUsocaracteristico"
            Me.WinLinkLabeInfo.ResourceKeyForText = "TextDetallesCalculo"
            Me.checkboxDocumentacionParcialVisada.ResourceKeyForText = "TextDocumentacionPreviaInstalacionesvisada"
            Me.picIconoAyuda.ResourceKeyForImage = "imgHelp16"

            Me.LabelSuperficiesModificadas.ResourceKeyForText = "TextMensajeSuperficiesModificadas"
            ' This link shares its key with the menu item m_oWCMAnadirUsos, so both show the same
            ' caption in every language.
            Me.WinLinkLabelUsos.ResourceKeyForText = "TextAnadirColumnaCu"
            ' Shares its key with the menu item m_oWCMEliminarSuperficies in the same way.
            Me.WinLinkLabelEliminarLinea.ResourceKeyForText = "TextEliminarLineasSuperficies"

            ' Captions for the non-building calculation group and its envelope-only option.
            Me.GroupBoxDatosNoEdificacion.ResourceKeyForText = "TextDatosCalculo"
            Me.LinkLabelSoloEnvolvente.ResourceKeyForText = "TextEditar"
            Me.CheckBoxHayElementosSoloEnvolvente.ResourceKeyForText = "TextTrabajoSoloElementosEnvolvente"

        Catch exLogSaved As LogSavedException
            ' Same error handling as the constructor: the logged message is shown, other errors go
            ' to the remote log.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            'Guardamos en el log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mensaje al usuario
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Re-applies all language-dependent text: the finish button's key, the base form's captions,
    ''' the window title and then the code-behind.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The key is chosen before the base call runs. While m_dlgFinalizingAction is set, the
            ' button reads TextContinuar; otherwise it reads TextFinalizar.
            If m_dlgFinalizingAction IsNot Nothing Then buttonFinalizar.ResourceKeyForText = "TextContinuar" Else buttonFinalizar.ResourceKeyForText = "TextFinalizar"
            MyBase.ChangeLanguage(oMultiLanguage)
            'Actualizamos el titulo del documento con el codigo de expediente
            Me.Text = ResourcesPool.GetString("TextDocDatosTecnicos") + " " + Me.ExpedienteCodigo
            ' The title is built from the TextDocDatosTecnicos string, a space and
            ' ExpedienteCodigo. The language change is passed to the code-behind last, after the
            ' form's own texts are updated.
            m_oFrmCode.ChangeLanguage(oMultiLanguage)
        Catch exLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            'Error en el log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mensaje al usuario
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "   Iniciar y cargar el menu superior"

    ''' <summary>
    ''' Definimos el menu contextual del formulario
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            ' Returns the group built by InitWinXPContextMenu. It holds Nothing until that method
            ' has assigned it.
            Return Me.m_WinXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Inicializa el menu contextual.
    ''' </summary>
    Protected Overridable Sub InitWinXPContextMenu()
        ' Builds the menu as five sections, each added to m_WinXPcontextMenu in turn, so the order
        ' of the AddContextMenu calls is the order of the sections. Each item returned by
        ' AddMenuItem is kept in an m_oWCM field so other code can reach it later, and is wired to
        ' the handler named by its delegate.
        Try
            ' Reused for every section: a new instance is created, filled and added before the
            ' variable is pointed at the next one.
            Dim oWCM As Gui.Forms.WinXPContextMenu           'Grupo
            'Inicializamos el context menu.

            Me.m_WinXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup

            'Expedientes
            oWCM = New Gui.Forms.WinXPContextMenu
            ' Three sections use TextVacio as their title key. The other two use TextDatosTecnicos
            ' and TextMenuTramitacion.
            oWCM.ResourceKeyForText = "TextVacio"
            ' Items are created by resource key and handler. Picture keys and PictureVisible are
            ' set on the returned item afterwards.
            Me.m_oWCMExpediente = oWCM.AddMenuItem("TextIraExpediente", AddressOf MenuIraExpediente)
            Me.m_oWCMExpediente.ResourceKeyForPicture = "imgPequeExpediente"
            Me.m_oWCMExpediente.PictureVisible = True
            ' When the stored title document id equals 219, the item uses the TextIraEncargo
            ' caption. Either way it calls MenuIraDocumento and is kept in the same field.
            If m_iIdTipoDocumentoTitulo = 219 Then
                Me.m_oWCMDocumento = oWCM.AddMenuItem("TextIraEncargo", AddressOf MenuIraDocumento)
            Else
                Me.m_oWCMDocumento = oWCM.AddMenuItem("TextIraDocumento", AddressOf MenuIraDocumento)
            End If
            Me.m_oWCMDocumento.ResourceKeyForPicture = "imgPequeDocumento"
            Me.m_oWCMDocumento.PictureVisible = True

            ' First section: navigation to the expediente and to the document.
            Me.m_WinXPcontextMenu.AddContextMenu(oWCM)

            '---------------------- Menu Acciones --------------------------

            'Datos Tecnicos, Aqui estan todos los comandos del Menu Acciones
            oWCM = New Gui.Forms.WinXPContextMenu
            ' Second section: editing, importing and deleting surfaces and adding use columns.
            oWCM.ResourceKeyForText = "TextDatosTecnicos"
            'MENU calculo y superficies
            Me.m_oWCMEditarSuperficies = oWCM.AddMenuItem("TextEditarCalcular", AddressOf MenuEditar)
            Me.m_oWCMImportar = oWCM.AddMenuItem("TextImportarSuperficies", AddressOf MenuImportarSuperficies)
            Me.m_oWCMAnadirUsos = oWCM.AddMenuItem("TextAnadirColumnaCu", AddressOf MenuAnadirUsos)
            Me.m_oWCMEliminarSuperficies = oWCM.AddMenuItem("TextEliminarLineasSuperficies", AddressOf MenuEliminarLineasSuperficies)
            Me.m_WinXPcontextMenu.AddContextMenu(oWCM)

            '---------------------- Menu Varios --------------------------
            oWCM = New Gui.Forms.WinXPContextMenu
            oWCM.ResourceKeyForText = "TextVacio"

            ' When TORNERA is true, m_oWCMConfirmarBaremacion and m_oWCMEditarCalculo
            ' are never created and stay Nothing, so any code that enables or hides them must
            ' check for Nothing first.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                Me.m_oWCMConfirmarBaremacion = oWCM.AddMenuItem("TextMenuConfirmarCalculoComplejidad", AddressOf ConfirmarCalculo)
                Me.m_oWCMEditarCalculo = oWCM.AddMenuItem("TextMenuEditarCalculoComplejidad", AddressOf MenuEditarCalculo)
            End If

            ' Created whatever the value of TORNERA, so when TORNERA is true this item is the only
            ' one in the section.
            Me.m_oWCMEliminarBaremacion = oWCM.AddMenuItem("TextMenuEliminarDatosTecnicosEdificacion", AddressOf MenuEliminarDatosTecnicosEdificacion)
            Me.m_WinXPcontextMenu.AddContextMenu(oWCM)


            '---------------------- Menu tramitacion y firma --------------------------
            oWCM = New Gui.Forms.WinXPContextMenu
            oWCM.ResourceKeyForText = "TextMenuTramitacion"
            Me.m_oWCMDatosEconomicos = oWCM.AddMenuItem("TextConceptosEconomicos", AddressOf MuestraConceptosEconomicos)
            Me.m_oWCMDatosEconomicos.ResourceKeyForPicture = "Imgcorrectomenu"

            ' Like the items in the previous section, m_oWCMVisar is only created when TORNERA is
            ' false and otherwise stays Nothing. m_oWCMDatosEconomicos is always created.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                Me.m_oWCMVisar = oWCM.AddMenuItem("TextVisado", AddressOf MenuMuestraVisar)
                Me.m_oWCMVisar.ResourceKeyForPicture = "imgcorrectomenu"
            End If

            Me.m_WinXPcontextMenu.AddContextMenu(oWCM)

            '---------------------- Menu Ver --------------------------
            oWCM = New Gui.Forms.WinXPContextMenu
            oWCM.ResourceKeyForText = "TextVacio"
            ' Last section: moving to the next or previous document and refreshing. The picture
            ' keys and PictureVisible are set once all three items exist.
            Me.m_oWCMSiguiente = oWCM.AddMenuItem("TextDocumentoSiguiente", AddressOf MenuSiguiente)
            Me.m_oWCMAnterior = oWCM.AddMenuItem("TextDocumentoAnterior", AddressOf Menuanterior)
            Me.m_oWCMrefrescar = oWCM.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)
            Me.m_oWCMrefrescar.ResourceKeyForPicture = "imgRefrescar"
            Me.m_oWCMAnterior.ResourceKeyForPicture = "imgFlechaDerechaPeque"
            Me.m_oWCMAnterior.PictureVisible = True
            Me.m_oWCMSiguiente.ResourceKeyForPicture = "imgFlechaIzquierdaPeque"
            Me.m_oWCMSiguiente.PictureVisible = True
            Me.m_oWCMrefrescar.PictureVisible = True
            Me.m_WinXPcontextMenu.AddContextMenu(oWCM)
        Catch exLogSaved As LogSavedException
            ' A failure here leaves the menu holding only the sections added before the error, and
            ' any item fields not yet assigned stay Nothing.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            'Guardamos en el log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mensaje al usuario
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

#Region "     Eventos"

    ''' <summary>
    ''' Grid editing logic lives in the code-behind. This handler only forwards the event and turns
    ''' any exception into the usual logged message.
    ''' </summary>
    Private Sub GridSuperficies_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles GridSuperficies.CurrentCellControlLostFocus
        Try
            m_oFrmCode.GridSuperficies_CurrentCellControlLostFocus(sender, e)
        Catch exLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            'Guardamos en el log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mensaje al usuario
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only the event arguments are forwarded; the code-behind's RowInserting takes no sender.
    ''' </summary>
    Private Sub GridSuperficies_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridSuperficies.RowInserting
        Try
            m_oFrmCode.GridSuperficies_RowInserting(e)
        Catch exLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            'Guardamos en el log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mensaje al usuario
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the deleted row range, without the sender, to the code-behind.
    ''' </summary>
    Private Sub GridSuperficies_RowsDeleted(ByVal sender As Object, ByVal e As GridRowRangeEventArgs) Handles GridSuperficies.RowsDeleted
        Try
            m_oFrmCode.GridSuperficies_RowsDeleted(e)
        Catch exLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            'Guardamos en el log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mensaje al usuario
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this handles GridSuperficies.CurrentCellKeyDown and forwards both sender
    ''' and arguments to the code-behind's GridSuperficies_CurrentCellKeyDown.
    ''' </summary>
    Private Sub GridSuperficiesPlanta_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridSuperficies.CurrentCellKeyDown
        Try
            m_oFrmCode.GridSuperficies_CurrentCellKeyDown(sender, e)
        Catch exLogSaved As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogSaved.Message)
        Catch ex As Exception
            'Guardamos en el log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)
            'Mensaje al usuario
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
