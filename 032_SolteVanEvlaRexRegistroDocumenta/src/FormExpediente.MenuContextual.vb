' Sets up the record form's resource keys, permission flags and context menu, and passes its load,
' button and menu events to the m_oMeFormExpedienteCode helper, which does the real work.
' CargarPermisos fills three permission flags that InitWXPContextMenu reads when it enables items,
' so the flags only take effect if they are loaded before the menu is built. The TORNERA constant
' and the CodDelegacionDigital setting decide which items and whole sections exist. Every handler
' uses the same error guard, so no exception leaves a handler.
Imports Generic.Resources
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex.Avisos
Imports Generic.DataManager
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Utils
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports Gui.FormsC
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.Entidades



Partial Public Class FormExpediente
	Inherits WinForm
	Implements IResourceKeys, IContextMenuProvider, ISolapa

#Region "Setbusiness and resources"

	''' <summary>
	''' Setea las claves con que se accede a los textos
	''' incluidos en el fichero de resources.
	''' </summary>
	''' <remarks></remarks>
	Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
		'Setea las claves con las que se accede a los textos
		'en el fichero de resources
		Me.ResourceKeyForText = "TextExp"
		' Each control only receives a key here; the text shown is whatever the resource file
		' holds under that key.
		WinLabelCodigo.ResourceKeyForText = "TextExpedienteCodigo"

		WinLabelTitulo.ResourceKeyForText = "TextTitulo"

		WinGroupBoxEstadoFechas.ResourceKeyForText = "TextEstadoYFechas"
		WinLabelEstado.ResourceKeyForText = "TextEstado"

		WinLabelFEntrada.ResourceKeyForText = "TextFechaEntrada"
		WinLabelFCierre.ResourceKeyForText = "TextFechaCierre"

		WinGroupBoxTipologias.ResourceKeyForText = "TextCaracteristicas"
		WinLabelClaseEncargo.ResourceKeyForText = "TextClaseEncargo"

		WinLabelTipoTrabajo.ResourceKeyForText = "TextTipoEncargo"
		WinLabelTarifa.ResourceKeyForText = "TextTarifa"

		WinLabelTipologia.ResourceKeyForText = "TextTipologia"
		WinLabelTipoEncargante.ResourceKeyForText = "TextTipoEncargante"

		WinLabelObservaciones.ResourceKeyForText = "TextObservaciones"

		' This key is replaced further down by TextEmplazamiento, so the label ends up keyed to
		' TextEmplazamiento.
		WinLabelDomicilios.ResourceKeyForText = "TextDirecciones"

		WinButtonAceptar.ResourceKeyForText = "TextAceptar"

		winButtonCancelar.ResourceKeyForText = "TextCancel"

		' Tooltips are tied to a control, so the document list and the antecedent label each show
		' the text stored under their key.
		WinToolTipExpediente.AddControl(WinListViewDocumentos, "TextToolTipVerDocumento")
		WinToolTipExpediente.AddControl(LabelAntecedente, "TextAntecedenteToolTip")
		WinLabelCodigoEstudio.ResourceKeyForText = "TextCodigoEstudio"

		' Image keys work like the text keys above, but they pick pictures for the small icons
		' beside each section.
		pictureColegiados.ResourceKeyForImage = "imgPequeArquitecto"
		pictureEncargantes.ResourceKeyForImage = "imgPequeEncargante"
		pictureEncargantes.ResourceKeyForImage = "imgPequeEncargante"
		pictureDocumentos.ResourceKeyForImage = "imgPequeDocumento"
		labelAlmacen.ResourceKeyForText = "TextAlmacenDocumentacionFisica"
		LabelAntecedente.ResourceKeyForText = "TextAntecedente"
		WinPictureExp.ResourceKeyForImage = "imgIconoExpediente"
		labeldocumentos.ResourceKeyForText = "TextDocumentos"
		' This second assignment to WinLabelDomicilios is the one that remains, because it runs
		' after the TextDirecciones key set above.
		WinLabelDomicilios.ResourceKeyForText = "TextEmplazamiento"
		LabelColegiados.ResourceKeyForText = "TextColegiadosEnDocumentos"
		LabelEncargantes.ResourceKeyForText = "TextEncargantesEnDocumentos"
		labelCodigoArchivo.ResourceKeyForText = "TextExpedienteCodigo"
		WinGroupboxArchivo.ResourceKeyForText = "TextMenuArchivo"
		GroupBoxObservaciones.ResourceKeyForText = "TextObservacionesDoc"
		' TextVacio is also used for the titles of untitled menu sections, so this label gets the
		' same resource entry.
		WinLabelTipoObraAutorizacionMunicipal.ResourceKeyForText = "TextVacio"
		WinLinkLabeInfoExpurgo.ResourceKeyForText = "TextInfoExpurgo"

	End Sub

#End Region

	''' <summary>
	''' Fills the three permission flags that InitWXPContextMenu later copies into the Enabled state
	''' of menu items.
	''' </summary>
	Private Sub CargarPermisos()
		Try
			' With no permissions object, both editing flags are set to True, but
			' m_bPermisosAdministracion is not assigned and keeps its previous value.
			If Permisos.PermisosUsuario Is Nothing = False Then
				m_bPermisoGestionYRegistroDeDocumentos = Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.EdicionRegistro)
				m_bPermisosGestorDocumental = Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestorDocumental)
				m_bPermisosAdministracion = Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal)
			Else
				m_bPermisoGestionYRegistroDeDocumentos = True
				m_bPermisosGestorDocumental = True
			End If
		Catch exA As Generic.Log.LogSavedException
			' A LogSavedException has already been logged, so only its message is shown. Any other
			' exception is sent to the remote log first and then reported with the generic error
			' text.
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

#Region "ContextMenus"

	''' <summary>
	''' Returns the group that InitWXPContextMenu builds; until that method has run it holds
	''' whatever the field was first set to.
	''' </summary>
	Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
		Get
			Return m_WXPcontextMenu
		End Get
	End Property

	''' <summary>
	''' Builds the menu as a series of sections, each a new WinXPContextMenu filled with items and
	''' then added to the group. The sections are document structure, new document, record actions,
	''' documentation, navigation plus refresh, and administration, and they appear in the order
	''' they are added. Each item gets its resource key and the handler that runs when it is
	''' clicked.
	''' </summary>
	Protected Overridable Sub InitWXPContextMenu()
		Dim WXPCtxtMenu As WinXPContextMenu

		Try
			' A new group is created on each call, so calling this again rebuilds the whole menu
			' rather than adding to the old one.
			m_WXPcontextMenu = New WinXPContextMenuGroup

			' Read once and used twice below: to decide whether the recover item is shown, and
			' whether the administration section is built.
			Dim sCodigoDelegacionDigital As String = ConfigurationSettings.AppSettings("CodDelegacionDigital")

			' +++ *Seccion de gestor documental

			WXPCtxtMenu = New WinXPContextMenu
			' Sections titled with TextVacio are meant to be shown without a heading text.
			WXPCtxtMenu.ResourceKeyForText = "TextVacio"

			WinMenuEstructuraDocumental = WXPCtxtMenu.AddMenuItem("TextIraEstructuraDocumental", AddressOf MenuEstructuraDocumental)
			' The item stays visible without the document manager permission; it is only disabled.
			WinMenuEstructuraDocumental.Enabled = m_bPermisosGestorDocumental
			WinMenuEstructuraDocumental.ResourceKeyForPicture = "imgPequeEstructuraParaMenu"
			WinMenuEstructuraDocumental.PictureVisible = True
			m_WXPcontextMenu.AddContextMenu(WXPCtxtMenu)


			' +++ *Seccion de nuevo documento
			WXPCtxtMenu = New WinXPContextMenu
			WXPCtxtMenu.ResourceKeyForText = "TextVacio"

			WinMenuNuevoDocumento = WXPCtxtMenu.AddMenuItem("TextNuevoDocumento", AddressOf MenuNuevoDocumento)
			WinMenuNuevoDocumento.Enabled = m_bPermisoGestionYRegistroDeDocumentos
			WinMenuNuevoDocumento.ResourceKeyForPicture = "imgPequeDocumentoNuevo"
			WinMenuNuevoDocumento.PictureVisible = True
			m_WXPcontextMenu.AddContextMenu(WXPCtxtMenu)


			' ==========================================================
			' *Seccion de Menu Edicion
			' en el caso de que se add alguna funcionalidad de este
			' se añadirá la claves para las traducciones en el set resources

			WXPCtxtMenu = New WinXPContextMenu
			WXPCtxtMenu.ResourceKeyForText = "TextExpediente"

			' Edit data and site address are both enabled by the same registry permission flag.
			WinMenuEditarDatos = WXPCtxtMenu.AddMenuItem("TextEditarDatos", AddressOf MenuEditarDatos)
			WinMenuEditarDatos.Enabled = m_bPermisoGestionYRegistroDeDocumentos
			WinMenuEditarDatos.ResourceKeyForPicture = "icomenueditar"
			WinMenuEditarDatos.PictureVisible = True

			WinMenuEditarDirecciones = WXPCtxtMenu.AddMenuItem("TextEmplazamiento", AddressOf MenuEditarDirecciones)
			WinMenuEditarDirecciones.Enabled = m_bPermisoGestionYRegistroDeDocumentos
			WinMenuEditarDirecciones.ResourceKeyForPicture = "imgMenuEmplazamiento"
			WinMenuEditarDirecciones.PictureVisible = True

			' When TORNERA is set, this section keeps only edit data, site address,
			' technical summary, both histories and delete.
			If Not ComponentesDeServidor.Constantes.TORNERA Then
				WinMenuEditarIncidencias = WXPCtxtMenu.AddMenuItem("TextLibroIncidencias", AddressOf MenuVerEditarIncidencias)
				WinMenuEditarIncidencias.Enabled = m_bPermisoGestionYRegistroDeDocumentos


				WinMenuEditarOrdenes = WXPCtxtMenu.AddMenuItem("TextLibroOrdenes", AddressOf MenuVerEditarOrdenes)
				WinMenuEditarOrdenes.Enabled = m_bPermisoGestionYRegistroDeDocumentos


				WinMenuExpedientesRelacionados = WXPCtxtMenu.AddMenuItem("TextExpedientesRelacionados", AddressOf MenuVerExpedientesRelacionados)
				WinMenuExpedientesRelacionados.Enabled = m_bPermisoGestionYRegistroDeDocumentos
				WinMenuExpedientesRelacionados.ResourceKeyForPicture = "imgPequeExpediente"
			End If

			If Not ComponentesDeServidor.Constantes.TORNERA Then
				WinMenuClonarExpediente = WXPCtxtMenu.AddMenuItem("TextClonarExpediente", AddressOf MenuClonarExpediente)
				WinMenuClonarExpediente.Enabled = m_bPermisoGestionYRegistroDeDocumentos
			End If

			If Not ComponentesDeServidor.Constantes.TORNERA Then
				WinMenuExpedientesSuperficies = WXPCtxtMenu.AddMenuItem("TextSuperficies", AddressOf MenuVerExpedientesSuperficies)
				WinMenuExpedientesSuperficies.Enabled = m_bPermisoGestionYRegistroDeDocumentos
			End If

			' No permission flag is applied to these three items, and they are added whether or
			' not TORNERA is set.
			WinMenuResumenDatosTecnicos = WXPCtxtMenu.AddMenuItem("TextResumenDatosTecnicos", AddressOf MenuResumenDatosTecnicos)
			WinMenuHistorialColegiados = WXPCtxtMenu.AddMenuItem("TextHistorialColegiados", AddressOf MenuHistorialColegiados)
			WinMenuHistorialEncargantes = WXPCtxtMenu.AddMenuItem("TextHistorialEncargantes", AddressOf MenuHistorialEncargantes)

			If Not ComponentesDeServidor.Constantes.TORNERA Then
				WinMenuIncidenciasAntiguas = WXPCtxtMenu.AddMenuItem("TextIncidenciasAntiguas", AddressOf MenuIncidenciasAntiguas)
				WinMenuIncidenciasAntiguas.Enabled = m_bPermisoGestionYRegistroDeDocumentos

			End If

			' Delete stays in the menu whichever way TORNERA is set, and is enabled
			' only by m_bPermisoGestionYRegistroDeDocumentos.
			WinMenuExpedienteEliminar = WXPCtxtMenu.AddMenuItem("TextExpedienteEliminar", AddressOf MenuExpedienteEliminar)
			WinMenuExpedienteEliminar.Enabled = m_bPermisoGestionYRegistroDeDocumentos

			If Not ComponentesDeServidor.Constantes.TORNERA Then
				WinMenuDocumentosTitulares = WXPCtxtMenu.AddMenuItem("TextMenuDocumentosTitulares", AddressOf MenuMostrarDocumentosTitulares)
				WinMenuDocumentosTitulares.Enabled = m_bPermisoGestionYRegistroDeDocumentos
				' This line overwrites the value set just above, so only the AdministradorGlobal
				' check decides whether the item is enabled.
				WinMenuDocumentosTitulares.Enabled = Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal)

			End If

			If Not ComponentesDeServidor.Constantes.TORNERA Then
				' Obras del encargante en el municipio
				WinMenuObrasEncarganteMunicipio = WXPCtxtMenu.AddMenuItem("TextMenuObrasEncarganteMunicipio", AddressOf MenuMostrarObrasEncarganteMunicipio)
				WinMenuObrasEncarganteMunicipio.Enabled = m_bPermisoGestionYRegistroDeDocumentos
				' As with the item above, the second assignment wins, so only AdministradorGlobal
				' enables this item.
				WinMenuObrasEncarganteMunicipio.Enabled = Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal)

				' Avisos and the consultations item are added with no Enabled assignment, so no
				' permission check is applied here.
				WinMenuAvisosExpedientes = WXPCtxtMenu.AddMenuItem("TextAvisos", AddressOf MenuMostraravisos)

				' Example: if the setting is "10" and the user's delegation is "20", the recover
				' item is added. If both are "10", it is left out, and that same case is what lets
				' the administration section below be built.
				If sCodigoDelegacionDigital <> EstadoDeUsuario.CodigoDelegacion Then
					WinMenuRecuperarArchivo = WXPCtxtMenu.AddMenuItem("TextMarcarParaRecuperar", AddressOf MenuMarcarParaRecuperarArquivo)
				End If

				WinMenuAsesoria = WXPCtxtMenu.AddMenuItem("TextConsultasRelacionadas", AddressOf m_MenuAsesoria)

			End If


			' The record actions section is added only after all of its conditional items, so any
			' item skipped above is simply absent from it.
			m_WXPcontextMenu.AddContextMenu(WXPCtxtMenu)

			' +++ SeCCION Menu de documentacion
			If Not ComponentesDeServidor.Constantes.TORNERA Then

				' The whole documentation section is left out when TORNERA is set.
				WXPCtxtMenu = New WinXPContextMenu
				' This is the only section given a Name, so code elsewhere can find it by name.
				WXPCtxtMenu.Name = "WXPCtxtMenuDocumentacion"
				WXPCtxtMenu.ResourceKeyForText = "TextDocumentacion"

				WinMenuDocumentacion = WXPCtxtMenu.AddMenuItem("TextDocumentacion", AddressOf MenuDocumentacion)
				WinMenuDocumentacion.ResourceKeyForPicture = "imgIconoFichero"
				m_WXPcontextMenu.AddContextMenu(WXPCtxtMenu)

			End If

			' When TORNERA is set, this section holds only Refrescar, since the four
			' navigation items are skipped.
			WXPCtxtMenu = New WinXPContextMenu
			WXPCtxtMenu.ResourceKeyForText = "TextVacio"

			If Not ComponentesDeServidor.Constantes.TORNERA Then

				' Both "next" items use the left-arrow picture and both "previous" items use the
				' right-arrow picture, as these resource keys are written.
				WinMenuExpedienteSiguiente = WXPCtxtMenu.AddMenuItem("TextExpedienteSiguiente", AddressOf MenuNextExpediente)
				WinMenuExpedienteSiguiente.ResourceKeyForPicture = "imgFlechaIzquierdaPeque"
				WinMenuExpedienteSiguiente.PictureVisible = True

				WinMenuExpedienteAnterior = WXPCtxtMenu.AddMenuItem("TextExpedienteAnterior", AddressOf MenuPreviousExpediente)
				WinMenuExpedienteAnterior.ResourceKeyForPicture = "imgFlechaDerechaPeque"
				WinMenuExpedienteAnterior.PictureVisible = True

				WinMenuExpedienteSiguienteEnArchivo = WXPCtxtMenu.AddMenuItem("TextExpedienteSiguienteEnArchivo", AddressOf MenuNextExpedienteEnArchivo)
				WinMenuExpedienteSiguienteEnArchivo.ResourceKeyForPicture = "imgFlechaIzquierdaPeque"
				WinMenuExpedienteSiguienteEnArchivo.PictureVisible = True

				WinMenuExpedienteAnteriorEnArchivo = WXPCtxtMenu.AddMenuItem("TextExpedienteAnteriorEnArchivo", AddressOf MenuPreviousExpedienteEnArchivo)
				WinMenuExpedienteAnteriorEnArchivo.ResourceKeyForPicture = "imgFlechaDerechaPeque"
				WinMenuExpedienteAnteriorEnArchivo.PictureVisible = True
			End If


			' Refrescar is added whatever TORNERA is set to, so this section always has at least
			' one item.
			WinMenuRefrescar = WXPCtxtMenu.AddMenuItem("TextRefrescar", AddressOf Refrescar)
			WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
			WinMenuRefrescar.PictureVisible = True

			m_WXPcontextMenu.AddContextMenu(WXPCtxtMenu)


			If Not ComponentesDeServidor.Constantes.TORNERA Then

				' The administration section needs three conditions together: TORNERA
				' not set, administration permission, and the user's delegation equal to
				' CodDelegacionDigital.
				If m_bPermisosAdministracion Then
					' String equality here is the opposite of the test for the recover item, so a
					' user sees either the recover item or the administration section, never both.
					If sCodigoDelegacionDigital = EstadoDeUsuario.CodigoDelegacion Then

						WXPCtxtMenu = New WinXPContextMenu
						WXPCtxtMenu.ResourceKeyForText = "TextAdministracion"

						WinMenuDocumentosResincronizar = WXPCtxtMenu.AddMenuItem("TextDocumentosReSincronizar", AddressOf DocumentosReSincronizar)

						m_WXPcontextMenu.AddContextMenu(WXPCtxtMenu)

					End If
				End If
			End If

		Catch exA As Generic.Log.LogSavedException

			' Unlike the other handlers, this catch does not pass exA.Message, so only the generic
			' error text is shown.
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try

	End Sub

#End Region

	''' <summary>
	''' Runs when the form loads and passes the work to the helper's own FormExpediente_Load.
	''' </summary>
	Private Sub FormExpediente_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			' The flag stays False throughout loading and is set to True only if the helper
			' returns without throwing, so after a failed load it remains False.
			m_bYaFormLoad = False
			' The image lists are assigned before the helper fills the lists, so the items it adds
			' can show their icons.
			WinListViewDocumentos.SmallImageList = ImagesLists.ImageListDocumentos
			WinListViewDirecciones.SmallImageList = ImageListDirecciones
			m_oMeFormExpedienteCode.FormExpediente_Load()
			m_bYaFormLoad = True

		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try

	End Sub

	Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
		Try
			' The event fires only when the helper reports success and the dataset has at least
			' one "direcciones" row. Example: if the save succeeds but the dataset has 0 address
			' rows, no event is raised.
			If m_oMeFormExpedienteCode.WinButtonAceptar_Click() Then
				If m_oMeFormExpedienteCode.m_dSetExpediente IsNot Nothing AndAlso m_oMeFormExpedienteCode.m_dSetExpediente.Tables("direcciones").Rows.Count > 0 Then
					' Codes are trimmed, so surrounding spaces typed in the text boxes do not
					' reach the event's handlers.
					RaiseEvent FormExpedienteAExplorador(m_iIdExpediente, WinTextBoxCodigo.Text.Trim, WinTextBoxCodigoArchivo.Text.Trim, m_oMeFormExpedienteCode.m_dSetExpediente)
				End If
			End If
		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles winButtonCancelar.Click
		Try
			' Cancelling is left entirely to the helper; this handler only adds the shared error
			' guard.
			m_oMeFormExpedienteCode.WinButtonCancelar_Click()

		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

#Region "MenusProcedmiento"

	''' <summary>
	''' Unlike the handlers below it, this one has no -1 check, so it runs the helper even when
	''' m_iIdExpediente is -1.
	''' </summary>
	Protected Friend Overridable Sub MenuEditarDirecciones(ByVal sender As Object, ByVal e As EventArgs)
		Try
			m_oMeFormExpedienteCode.MenuEditarDirecciones()


		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try
	End Sub

	Protected Sub MenuEditarDatos(ByVal sender As Object, ByVal e As EventArgs)
		Try
			' Does nothing while m_iIdExpediente is -1. The same check guards most of the handlers
			' that follow.
			If m_iIdExpediente <> -1 Then
				m_oMeFormExpedienteCode.MenuEditarDatos()
			End If
		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try
	End Sub

	''' <summary>
	''' Runs for the incidents item, which is only added when TORNERA is not set.
	''' </summary>
	Protected Overridable Sub MenuVerEditarIncidencias(ByVal sender As Object, ByVal e As EventArgs)
		Try
			If m_iIdExpediente <> -1 Then
				m_oMeFormExpedienteCode.MenuVerEditarIncidencias()
			End If

		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try
	End Sub

	''' <summary>
	''' Opens a new document through the helper, but only when m_iIdExpediente is not -1.
	''' </summary>
	Protected Overridable Sub MenuNuevoDocumento(ByVal sender As Object, ByVal e As EventArgs)
		Try
			If m_iIdExpediente <> -1 Then
				Me.m_oMeFormExpedienteCode.MostrarDocumentoNuevo()
			End If
		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try
	End Sub

	''' <summary>
	''' None of the menu items built in InitWXPContextMenu points at this handler; it follows the
	''' same -1 check as the others.
	''' </summary>
	Protected Overridable Sub MenuNuevaComunicacionEncargo(ByVal sender As Object, ByVal e As EventArgs)
		Try
			If m_iIdExpediente <> -1 Then
				Me.m_oMeFormExpedienteCode.MostrarComunicacionEncomendaNuevo()
			End If
		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try
	End Sub


	''' <summary>
	''' Has no -1 check, so the helper's MenuClonarExpediente is called whatever m_iIdExpediente
	''' holds.
	''' </summary>
	Protected Overridable Sub MenuClonarExpediente(ByVal sender As Object, ByVal e As EventArgs)
		Try
			Me.m_oMeFormExpedienteCode.MenuClonarExpediente()

		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try
	End Sub


	''' <summary>
	''' Runs for the document structure item, which is enabled by m_bPermisosGestorDocumental; it
	''' does nothing while m_iIdExpediente is -1.
	''' </summary>
	Protected Friend Overridable Sub MenuEstructuraDocumental(ByVal sender As Object, ByVal e As EventArgs)
		Try
			If m_iIdExpediente <> -1 Then
				Me.m_oMeFormExpedienteCode.MostrarEstructuraDocumental()
			End If

		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try
	End Sub

	''' <summary>
	''' Runs for the surfaces item, which is only added when TORNERA is not set; it does nothing
	''' while the id is -1.
	''' </summary>
	Protected Sub MenuVerExpedientesSuperficies(ByVal sender As Object, ByVal e As EventArgs)
		Try
			If m_iIdExpediente <> -1 Then
				Me.m_oMeFormExpedienteCode.MenuVerExpedientesSuperficies()
			End If

		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try
	End Sub

	''' <summary>
	''' Has no -1 check and no permission flag on its menu item, so it always reaches the helper
	''' when clicked.
	''' </summary>
	Protected Sub MenuHistorialColegiados(ByVal sender As Object, ByVal e As EventArgs)
		Try
			Me.m_oMeFormExpedienteCode.MenuHistorialColegiados()

		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try
	End Sub

	''' <summary>
	''' Works like the colegiados history handler above: no -1 check, and the call goes straight to
	''' the helper.
	''' </summary>
	Protected Sub MenuHistorialEncargantes(ByVal sender As Object, ByVal e As EventArgs)
		Try
			Me.m_oMeFormExpedienteCode.MenuHistorialEncargantes()

		Catch exA As Generic.Log.LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exA.Message)

		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)

		End Try
	End Sub

#End Region


End Class
