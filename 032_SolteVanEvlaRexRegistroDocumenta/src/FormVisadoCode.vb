' Drives the FormVisado screen, which either grants a visado or refuses one: it fills the motive
' tree and the stamp combo, signs documents with the user's certificate and sends the result to
' the server-side Documento component. The constructors only store the form and either one
' expediente/document pair or a DataSet of documents. ChangeLanguage runs CommonInit, which loads
' the lookup DataSets, binds the controls, marks a document that is already visado and builds the
' context menu. buttonAceptar_Click checks fields, rights and certificate; Visar or DenegarVisado
' then hand each document to Visar_DenegarVisado, which picks pending documents, runs
' bComprobarVisado, signs and calls Documento.Visar.
Imports System.Configuration.ConfigurationSettings
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.ServiceComponents.Helpers
Imports Generic.Log.Client
Imports System.Text
Imports System.Xml
Imports Generic.Resources
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Avisos
Imports Gui.Forms
Imports Generic.UtilityForms
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Arquitectos

Partial Public Class FormVisadoCode

#Region "DECLARACIONES"

#Region "FORMULARIO Y CLASE"
	''' <summary>
	''' Form whose controls every method reads and writes; Visar and buttonCancelar_Click close and
	''' dispose it, so nothing may touch its controls after those calls.
	''' </summary>
	Dim m_frm As FormVisado
	''' <summary>
	''' True puts the screen in visado mode (captions, tipos de visado query, Visar); False puts it
	''' in refusal mode (motivos de denegación query, DenegarVisado).
	''' </summary>
	Dim m_bEsFormularioDeVisado As Boolean
#End Region

#Region "PARÁMETROS"
	''' <summary>
	''' Stays 0 when the DataSet constructor is used, which makes CommonInit skip the lookup of an
	''' existing visado.
	''' </summary>
	Dim m_iIdExpediente As Integer
	Dim m_iIdDocumento As Integer
	Dim m_sTituloDocumento As String
	''' <summary>
	''' Held as a String although the full constructor passes an Integer; InicializarMenuContextual
	''' and InicializarSelloDefault compare it with 0 numerically, and only a nonzero value builds
	''' the menu and the title-specific stamp lookup.
	''' </summary>
	Dim m_IdTipoTituloDocumento As String
	Dim m_IdDelegacionTramite As Integer
	Dim m_iIdTipoFormato As TiposFormatos
#End Region

#Region "DATASETS"
	''' <summary>
	''' Filled by RellenarDataSetTiposVisado and rendered into the tree; InicializarSelloDefault
	''' later replaces it with a TIPOS_Documentos_Titulos_Sellos DataSet when a title type is set,
	''' after the tree has already been built from it.
	''' </summary>
	Dim m_dSetTiposEstadosDocumento As DataSet
	''' <summary>
	''' Holds the localized TIPOS_Sellos table that the combo binds to and TIPOS_Estados_Sellos,
	''' which maps each document state to the stamps allowed for it and is filtered in
	''' RellenarComboTipoSello.
	''' </summary>
	Dim m_dSetTiposSellos As DataSet
#End Region

#Region "CONSTANTES"
	' RECURSOS
	Const KEY_TEXT_FECHA_DENEGACION As String = "TextFechaDenegacion"
	''' <summary>
	''' Keys resolved through ResourcesPool or set as ResourceKeyForText; KEY_TEXT_VISADO serves
	''' both as the form title and as the Aceptar caption in visado mode.
	''' </summary>
	Const KEY_TEXT_FECHA_VISADO As String = "TextFechaVisado"
	Const KEY_TEXT_MOTIVO As String = "TextMotivo"
	Const KEY_TEXT_TIPO_SELLO As String = "TextTipoSello"
	Const KEY_TEXT_TIPO_VISADO As String = "TextTipoVisado"
	Const KEY_TEXT_ACEPTAR As String = "TextAceptar"
	Const KEY_TEXT_CANCELAR As String = "TextCancelar"
	Const KEY_TEXT_VISADO As String = "TextVisar"
	Const KEY_TEXT_DENEGAR_VISADO As String = "TextDenegarVisado"
	Const KEY_TEXT_INSERTAR_TOKEN As String = "TextInsertarToken"
	Const KEY_TEXT_ERROR_RELLENAR_CAMPOS As String = "TextErrorCamposNoRellenos"
	Const KEY_TEXT_TOKEN_NECESARIO As String = "TextErrorTokenNecesario"
	Const KEY_VISADO_OK As String = "TextVisadoOK"
	Const KEY_DENEGACION_VISADO_OK As String = "TextDenegacionVisadoOK"
	Const KEY_NO_VISAR_DOCUMENTO_VISADO As String = "TextNoVisarDocumentoVisado"

	''' <summary>
	''' These two are AppSettings keys, not resource keys: the id of the tree node to preselect and
	''' the stamp id to preselect.
	''' </summary>
	Const KEY_ID_VISADO_POR_DEFECTO As String = "TextIdVisadoPorDefecto"
	Const KEY_ID_SELLO_POR_DEFECTO As String = "TextIdSelloPorDefecto"

	' TRANSFORMACIONES Y CERTIFICADOS
	Const KEY_TAMANO_CERTIFICADO As String = "BitsCertificado"
	''' <summary>
	''' AppSettings key of the folder holding the XSL templates; each signing method appends the
	''' relative template path returned by DameInformacionDeFirma to it.
	''' </summary>
	Const RUTA_TRANSFORMACIONES_FIRMA As String = "RutaTransformacionesFirma"

	''' <summary>
	''' AppSettings values compared with the document's id_tipo_documento_titulo in bComprobarVisado
	''' to trigger the obra oficial and ITE questions.
	''' </summary>
	Const KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL As String = "TiposDocumentosObraOficial"
	Const KEY_TIPOS_DOCUMENTOS_ITE As String = "TiposDocumentosITE"
#End Region

#Region "MENÚ CONTEXTUAL"
	''' <summary>
	''' Built anew on each InicializarMenuContextual call and handed out through WinContextMenu; the
	''' item fields keep the entries so they can be reached later.
	''' </summary>
	Dim m_oWXPContextMenu As WinXPContextMenuGroup
	Dim m_oMenuIncidenciasAdm As WinXPContextMenuItem
	Dim m_oMenuIncidenciasTec As WinXPContextMenuItem
	Dim m_oMenuDesvisar As WinXPContextMenuItem
	Dim m_oMenuReGenerarCertificado As WinXPContextMenuItem
#End Region

#Region "VARIABLES DE CLASE"
	''' <summary>
	''' Rows chosen in FormSeleccionElementos by Visar_DenegarVisado; Nothing when the user cancels
	''' that dialog, which makes the per-row loop do nothing.
	''' </summary>
	Private m_dTableDocumentosVisarEnExpediente As DataTable
	''' <summary>
	''' Supplied by the DataSet constructor; Visar walks Tables(0) and handles only rows whose " "
	''' column equals 1.
	''' </summary>
	Private m_dSetDocumentosVisar As DataSet
	''' <summary>
	''' Set by Visar from AdminSeguridad before it calls Visar_DenegarVisado, which tests them for
	''' each selected row together with the row's visaADM and interterritorial flags.
	''' </summary>
	Private m_bUsuarioTienePermisosVisado As Boolean
	Private m_bUsuarioTienePermisosADM As Boolean
#End Region

#End Region

#Region "ACCIONES"
	''' <summary>
	''' Single-document constructor with no title; m_sTituloDocumento stays Nothing, so
	''' bComprobarVisado builds its message prefix from the expediente code instead.
	''' </summary>
	Sub New(ByVal frmVisado As FormVisado, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bEsFormularioDeVisado As Boolean)
		Try
			m_frm = frmVisado
			m_bEsFormularioDeVisado = bEsFormularioDeVisado
			m_iIdExpediente = iIdExpediente
			m_iIdDocumento = iIdDocumento
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Full single-document constructor; the title type, format and delegation it stores are what
	''' the incidencias form and the context menu need.
	''' </summary>
	Sub New(ByVal frmVisado As FormVisado, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sTituloDocumento As String, ByVal bEsFormularioDeVisado As Boolean, ByVal iIdTipoFormato As TiposFormatos, ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer)
		Try
			m_frm = frmVisado
			m_bEsFormularioDeVisado = bEsFormularioDeVisado
			m_iIdExpediente = iIdExpediente
			m_iIdDocumento = iIdDocumento
			m_sTituloDocumento = sTituloDocumento
			m_IdTipoTituloDocumento = iIdTipoDocumentoTitulo
			m_IdDelegacionTramite = iIdDelegacionTramite
			m_iIdTipoFormato = iIdTipoFormato
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Batch constructor; the ids stay 0 and Visar takes its documents from the DataSet instead.
	''' </summary>
	Sub New(ByVal frmVisado As FormVisado, ByVal dSetDocumentosAVisar As DataSet, ByVal bEsFormularioDeVisado As Boolean)
		Try
			m_frm = frmVisado
			m_bEsFormularioDeVisado = bEsFormularioDeVisado
			m_dSetDocumentosVisar = dSetDocumentosAVisar
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Chooses captions by mode; labelInfoVisado is reset to the TextVacio key here and CommonInit
	''' writes the already-visado notice into it when that applies.
	''' </summary>
	Friend Sub SetResourceKeys()
		Try
			If m_bEsFormularioDeVisado Then
				m_frm.labelFechaVisado.ResourceKeyForText = KEY_TEXT_FECHA_VISADO
				m_frm.labelTipoVisadoMotivo.ResourceKeyForText = KEY_TEXT_TIPO_VISADO
				m_frm.ResourceKeyForText = KEY_TEXT_VISADO
				m_frm.buttonAceptar.ResourceKeyForText = KEY_TEXT_VISADO
				m_frm.treeTiposVisadoMotivo.ResourceKeyForText = KEY_TEXT_MOTIVO
			Else
				m_frm.labelFechaVisado.ResourceKeyForText = KEY_TEXT_FECHA_DENEGACION
				m_frm.labelTipoVisadoMotivo.ResourceKeyForText = KEY_TEXT_MOTIVO
				m_frm.ResourceKeyForText = KEY_TEXT_DENEGAR_VISADO
				m_frm.buttonAceptar.ResourceKeyForText = KEY_TEXT_DENEGAR_VISADO
				m_frm.treeTiposVisadoMotivo.ResourceKeyForText = KEY_TEXT_MOTIVO
			End If
			m_frm.labelTipoSello.ResourceKeyForText = KEY_TEXT_TIPO_SELLO
			m_frm.buttonCancelar.ResourceKeyForText = KEY_TEXT_CANCELAR
			m_frm.labelInfoVisado.ResourceKeyForText = "TextVacio"
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Order matters: both DataSets must exist before the tree and combo are bound; the existing
	''' visado check may disable Aceptar before InicializarMenuContextual, which adds the
	''' regenerate-certificate item only when Aceptar is disabled; InicializarSelloDefault runs
	''' after binding so its stamp choice overrides the default set in CargarCombo.
	''' </summary>
	Private Sub CommonInit()
		Dim iIdVisadoPorDefecto As Integer
		Dim oEnumerador As IEnumerator
		Dim oNodo As TreeNode
		Dim odTable As DataTable
		Dim oDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

		Try

			Me.RellenarDataSetTiposVisado()
			Me.RellenarDataSetTiposSellos()
			Me.RellenarArbolTipoVisado()

			' Binds the combo to TIPOS_Sellos with Nombre as text and TIPOS_Sellos.Id_Sello as
			' value, then preselects the configured default stamp.
			Me.CargarCombo("TIPOS_Sellos", _
			"Nombre", "TIPOS_Sellos.Id_Sello", m_frm.comboTipoSello, m_dSetTiposSellos, AppSettings.Get(KEY_ID_SELLO_POR_DEFECTO))

			' Only the single-document constructors set an expediente, so batch mode never shows
			' the already-visado notice.
			If Me.m_iIdExpediente > 0 Then
				odTable = oDoc.ComprobarVisado(Me.m_iIdExpediente, Me.m_iIdDocumento)
				' Keeps Fecha_entrada of the first returned row in m_dtFechaEntrada.
				If odTable.Rows.Count > 0 Then m_dtFechaEntrada = odTable.Rows(0).Item("Fecha_entrada")
				' Rows.Count is used as a Boolean, so any nonzero count is True, and AndAlso keeps
				' Rows(0) from being read on an empty table.
				If odTable.Rows.Count AndAlso odTable.Rows(0)("Fecha_visado") IsNot DBNull.Value Then
					If odTable.Rows(0)("id_sello") IsNot DBNull.Value Then m_frm.comboTipoSello.SelectedValue = odTable.Rows(0)("id_sello")
					m_frm.dateTimePickerVisado.Value = odTable.Rows(0)("Fecha_visado")
					m_frm.labelInfoVisado.Text = Me.m_sTituloDocumento & ": " & ResourcesPool.GetString(KEY_NO_VISAR_DOCUMENTO_VISADO) & " " + " por " + odTable.Rows(0)("NOMBRE")
					' Disabling Aceptar stops a second visado from this screen and makes
					' InicializarMenuContextual offer the regenerate-certificate item.
					m_frm.buttonAceptar.Enabled = False
				End If
			End If
			Me.InicializarMenuContextual()
			Me.InicializarSelloDefault()

			' CInt of the setting; a missing or non-numeric value throws here and ends up logged
			' and rethrown as LogSavedException.
			iIdVisadoPorDefecto = CInt(AppSettings.Get(KEY_ID_VISADO_POR_DEFECTO))
			With m_frm.treeTiposVisadoMotivo
				' Walks the children of the first root node and stops on the one whose Tag equals
				' the default id, or on the last child if none matches; e.g. tags 3,5,7 with
				' default 5 stops on 5, default 9 stops on 7. With no children nothing is
				' selected, so ComprobarCamposRellenos later fails.
				oEnumerador = .Nodes(0).Nodes.GetEnumerator()
				If oEnumerador.MoveNext() Then
					oNodo = oEnumerador.Current
					Do While oEnumerador.MoveNext() AndAlso oNodo.Tag <> iIdVisadoPorDefecto
						oNodo = oEnumerador.Current
					Loop
					.SelectedNode = oNodo
				End If
			End With

			' Overrides the form caption keyed in SetResourceKeys with the resource text followed
			' by the document title.
			m_frm.Text = ResourcesPool.GetString(KEY_TEXT_VISADO) + " " + m_sTituloDocumento

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Starts an empty group each call; menus are added only when a title type was given, i.e. with
	''' the full constructor and a nonzero type.
	''' </summary>
	Private Sub InicializarMenuContextual()
		Dim oWXPMenu As WinXPContextMenu
		Try
			m_oWXPContextMenu = New WinXPContextMenuGroup

			If m_IdTipoTituloDocumento <> 0 Then

				'   Gestión Incidencias
				oWXPMenu = New WinXPContextMenu
				oWXPMenu.ResourceKeyForText = "TextIncidencias"
				' The item runs the EventHandler overload of MuestraIncidencias, which opens the
				' form for administrative and technical incidences together.
				m_oMenuIncidenciasTec = oWXPMenu.AddMenuItem("TextSituacionesIncidencias", New system.EventHandler(AddressOf Me.MuestraIncidencias))
				m_oWXPContextMenu.AddContextMenu(oWXPMenu)

				'   Desvisar
				oWXPMenu = New WinXPContextMenu
				oWXPMenu.ResourceKeyForText = "TextAnular"
				m_oMenuDesvisar = oWXPMenu.AddMenuItem("TextAnularVisado", New system.EventHandler(AddressOf AnularVisado))
				' The regenerate-certificate item needs the Visado or VisadoDigital right and a
				' disabled Aceptar, which CommonInit causes when the document is already visado;
				' VB's Or and And here evaluate both permission calls.
				If (Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.Visado) Or Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.VisadoDigital)) And Not m_frm.buttonAceptar.Enabled Then
					m_oMenuReGenerarCertificado = oWXPMenu.AddMenuItem("TextGenerarCertificado", New system.EventHandler(AddressOf Me.m_MenuGenerarCertificado_Click))
				End If
				m_oWXPContextMenu.AddContextMenu(oWXPMenu)
			End If

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	Public ReadOnly Property WinContextMenu() As WinXPContextMenuGroup
		Get
			Try
				Return m_oWXPContextMenu
			Catch exLog As LogSavedException
				Throw exLog
			Catch ex As Exception
				LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New LogSavedException
			End Try
		End Get
	End Property

	''' <summary>
	''' Loads the stamp names in the current language, keyed through Tipos_Sellos_Idiomas.id_sello,
	''' plus the state-to-stamp table; both land in a fresh DataSet, so a language change discards
	''' the previous one.
	''' </summary>
	Private Sub RellenarDataSetTiposSellos()
		Dim oCache As CacheBDCliente
		Try
			oCache = New CacheBDCliente
			m_dSetTiposSellos = New DataSet

			'   Diccionarios
			oCache.DameTablaEnIdioma(m_dSetTiposSellos, "TIPOS_Sellos", "ID_Sello", ResourcesPool.ActualLanguage, "", "Tipos_Sellos_Idiomas.id_sello")
			oCache.DameTabla(m_dSetTiposSellos, "TIPOS_Estados_Sellos")

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	Private Sub RellenarDataSetTiposVisado()
		'   Rellena el dataset m_dSetTiposEstadosDocumento que contendrá
		'   todos los tipos de visado posible.
		Dim oCache As CacheBDCliente
		Try
			oCache = New CacheBDCliente
			m_dSetTiposEstadosDocumento = New DataSet

			' Both queries load the same table name, so RellenarArbolTipoVisado reads it the same
			' way whichever mode is active.
			If m_bEsFormularioDeVisado Then
				'   Tipos de visado
				oCache.DameTablaSelect(m_dSetTiposEstadosDocumento, "TIPOS_Estados_Documento", Me.ConsultaTiposVisado)
			Else
				'   Motivos de denegación
				oCache.DameTablaSelect(m_dSetTiposEstadosDocumento, "TIPOS_Estados_Documento", Me.ConsultaMotivosDenegacion)
			End If

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Rebuilds the combo items by hand: a first blank item whose Value is Nothing, then one item
	''' per stamp allowed for the given state, looked up by id in TIPOS_Sellos for its name.
	''' </summary>
	Private Sub RellenarComboTipoSello(ByVal iIdEstadoActual As Integer)
		'   Esta función rellena el combo de sello 
		'   ('PAI', 'Doble Cara', etc...) 
		Dim oItem, oItemDefecto As WinComboBoxItem
		Dim oColTiposSellos As New ArrayList
		Dim iPos As Integer
		Dim dv As DataView
		Dim dv2 As DataView
		Dim i As Integer
		Dim selectedIndex As Integer = 0
		Dim iIdSelloPorDefecto As Integer
		Try
			m_frm.comboTipoSello.Items.Clear()
			oItemDefecto = New WinComboBoxItem
			oItemDefecto.DisplayText = ""
			oItemDefecto.Value = Nothing
			' Because the blank item has Value Nothing, ComprobarCamposRellenos fails while it
			' stays selected.
			m_frm.comboTipoSello.Items.Add(oItemDefecto)
			dv = New DataView(m_dSetTiposSellos.Tables("TIPOS_Estados_Sellos"))
			dv.RowFilter = "id_estado_documento = " & iIdEstadoActual
			iIdSelloPorDefecto = AppSettings.Get(KEY_ID_SELLO_POR_DEFECTO)


			For i = 0 To dv.Count - 1
				oItem = New WinComboBoxItem
				oItem.Value = dv(i).Item("id_sello")
				'   Resalta los sellos por defecto
				If oItem.Value = iIdSelloPorDefecto Then selectedIndex = i + 1
				dv2 = New DataView(m_dSetTiposSellos.Tables("TIPOS_Sellos"))
				dv2.RowFilter = "Tipos_sellos.id_sello = " & oItem.Value
				oItem.DisplayText = dv2(0)("nombre")
				m_frm.comboTipoSello.Items.Add(oItem)
			Next
			Me.m_frm.comboTipoSello.SelectedIndex = selectedIndex
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Configures the hierarchy control to build nodes from id_estado_documento and
	''' id_estado_documento_padre with nombre as text; CommonInit and Visar_DenegarVisado later read
	''' each node's Tag as the state id.
	''' </summary>
	Private Sub RellenarArbolTipoVisado()
		'   Esta función rellena el árbol que contine los diferentes tipos
		'   de visado que podemos llevar a cabo.
		Try
			' With no DataSet loaded the tree is left as it was, which leaves CommonInit's
			' default-node search without children to walk.
			If m_dSetTiposEstadosDocumento IsNot Nothing Then
				With m_frm.treeTiposVisadoMotivo
					.IdColumn = "id_estado_documento"
					.ParentIdColumn = "id_estado_documento_padre"
					.RootMode = 0
					.HideSelection = False
					.DescriptionColumn = "nombre"
					.TableName = "TIPOS_Estados_Documento"
					.HierarchyDataSet = m_dSetTiposEstadosDocumento
					.RenderTree(True)    '   CargarHijos = True
				End With
			End If

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	Friend Sub treeTiposVisadoMotivo_Click()
		Dim oNodoSeleccionado As TreeNode
		Try
			oNodoSeleccionado = m_frm.treeTiposVisadoMotivo.SelectedNode

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Filled by CommonInit from ComprobarVisado; bComprobarVisado uses its own local
	''' dtFechaEntrada rather than this field.
	''' </summary>
	Dim m_dtFechaEntrada As Date

	''' <summary>
	''' Runs field check, permission check and certificate acquisition in that order, then
	''' dispatches by mode; BusinessException passes through unchanged so the caller can show the
	''' business message.
	''' </summary>
	Friend Sub buttonAceptar_Click()
		Dim eRetVal As DialogResult
		Dim bHayDirectivaDeAcuerdoConEP As Boolean
		Dim frmCertificado As FormCertificadosCliente
		Dim sNIF As String
		Dim resumen, untex As String

		Try
			'   Evita que el usuario presione Aceptar para deshacer
			'   un visado
			If Me.ComprobarCamposRellenos Then

				' A user without Permisos.Funcionalidades.Visado gets the token window with the
				' message, and the method returns before any certificate prompt.
				If Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.Visado) Or Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.Visado) Then
				Else
					WinMsgForm.ShowTokenWindow("Sin permisos para Visado-Rexistro.")
					Exit Sub
				End If

				' The certificate is kept in EstadoDeUsuario, so the picker, filtered by the
				' entity's NIF, appears only the first time; cancelling it leaves the flag False
				' and the click ends with no message.
				If EstadoDeUsuario.CertificadoDigital Is Nothing Then
					Dim oEntidad As New Entidad
					sNIF = oEntidad.GetNifDeEntidad(EstadoDeUsuario.IdEntidadUsuario)
					frmCertificado = New FormCertificadosCliente(sNIF, sNIF)
					frmCertificado.ChangeLanguage(ResourcesPool.Manager)
					frmCertificado.ChangeColor()
					If frmCertificado.ShowDialog = DialogResult.OK Then
						m_frm.Cursor = Cursors.WaitCursor
						m_frm.Refresh()
						m_frm.BringToFront()
						EstadoDeUsuario.CertificadoDigital = frmCertificado.Certificado
						m_frm.Refresh()
						bHayDirectivaDeAcuerdoConEP = True
					End If
				Else
					bHayDirectivaDeAcuerdoConEP = True
				End If

				If bHayDirectivaDeAcuerdoConEP Then
					If bHayDirectivaDeAcuerdoConEP Then
						' Mode decides whether the document is granted the visado or refused it.
						If Me.m_bEsFormularioDeVisado Then
							Me.Visar()
						Else
							Me.DenegarVisado()
						End If
					End If
				Else
					'Error, no trabajamos con directivas de acuerdo con EP
				End If
			Else
				' Reached when either the stamp or the tree node is missing.
				WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXT_ERROR_RELLENAR_CAMPOS))
			End If
		Catch exSB As BusinessException
			Throw exSB
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Closes and disposes the form; nothing is saved on this path.
	''' </summary>
	Friend Sub buttonCancelar_Click()
		Try
			m_frm.Close()
			m_frm.Dispose()

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Loads dSetInfoVisado and runs a series of checks, each of which shows a message and sets its
	''' own flag when it fails; some block outright, others ask a question where Cancel or No counts
	''' as a failure. The result is True only when every flag stays False, and the message prefix
	''' identifies the document in every dialog.
	''' </summary>
	Friend Function bComprobarVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
		'   La función devuelve True si tenemos jurisdicción para actuar
		Dim bHayDocumentoVisado As Boolean = False
		Dim dtDocumentos As DataTable
		Dim oDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Dim drFila As DataRow
		Dim dsDatosVisado As DataSet
		Dim bHayColegiadoDeBaja As Boolean = False
		Dim sSancionesEncontradas As String
		Dim sAvisosEncontrados As String
		Dim frmInfo As FormInformacion
		Dim bHaySanciones As Boolean
		Dim bHayAvisos As Boolean
		Dim bHayArquitectoSinITE As Boolean
		Dim bHayLiquidacionSociedadPendiente As Boolean
		Dim bHayITEFavorable As Boolean
		Dim bHayDelegacionEconomicaNow As Boolean
		Dim bVisadoBloqueadoTesoreria As Boolean
		Dim bVisadoPendienteDeDiligencia As Boolean
		Dim bVisadoPendienteDeDelegacion As Boolean
		Dim bFechaEntradaSuperada As Boolean
		Dim dtFechaEntrada As DateTime
		Dim bNoTieneComunicacionEncargoVisada As Boolean
		Dim bArquitectoNoFirmaEnDocumento As Boolean
		Dim cMensaje2 As String
		Dim bHuboLiquidacionEconomiaControlAL As Boolean
		Dim nInd As Integer
		Dim nLastDay As Date
		Dim sNIFentrada As String

		Try

			If Me.m_sTituloDocumento IsNot Nothing Then
				' Prefix is the title up to its first comma, then the document id, e.g. "EXP-12,
				' Proyecto" with document 7 gives "Doc. EXP-12,7: "; a title without a comma makes
				' Substring throw, which ends in LogSavedException.
				cMensaje2 = "Doc. " + m_sTituloDocumento.Substring(0, m_sTituloDocumento.IndexOf(",")) & "," & iIdDocumento.ToString() & ": "
			Else
				Dim documento As New Expediente
				cMensaje2 = "Doc. " + documento.DameExpedienteCodigo(iIdExpediente.ToString()) & "," & iIdDocumento.ToString() & ": "
			End If

			' One server call returns many named tables; a check whose table is absent is skipped,
			' which counts as passing.
			dsDatosVisado = oDoc.dSetInfoVisado(iIdExpediente, iIdDocumento)
			dtDocumentos = dsDatosVisado.Tables("VISADO")

			' All row-level checks read this first VISADO row; an empty table throws and ends in
			' LogSavedException.
			drFila = dtDocumentos.Rows(0)

			' An existing visado date shows who granted it and when, and it skips every check
			' inside the following block.
			If Not drFila.IsNull("FECHA_VISADO") Then
				bHayDocumentoVisado = True
				WinMsgForm.ShowMsg(cMensaje2 & ResourcesPool.GetString(KEY_NO_VISAR_DOCUMENTO_VISADO) + " " + drFila.Item("FECHA_VISADO") & " por " + drFila.Item("NOMBRE"))
			End If

			If Not bHayDocumentoVisado Then
				sSancionesEncontradas = ""
				If dsDatosVisado.Tables("InfoSanciones") IsNot Nothing Then
					' Gathers every sanction description; a sanction of type Impidevisado makes
					' the whole list a blocking error. The mixed-case table names still resolve
					' because DataSet table lookup ignores case when only one table matches.
					For ind As Integer = 0 To dsDatosVisado.Tables("InfoSanciones").Rows.Count - 1
						If dsDatosVisado.Tables("Infosanciones").Rows(ind).Item("id_tipo_sancion") = TiposSancionesColegiado.Impidevisado Then bHaySanciones = True
						sSancionesEncontradas = sSancionesEncontradas & dsDatosVisado.Tables("InfoSanciones").Rows(ind).Item("Descripcion").ToString & ", "
					Next
				End If
				If sSancionesEncontradas.Trim <> "" Then
					' Strips the trailing ", ", e.g. "A, B, " becomes "A, B".
					sSancionesEncontradas = sSancionesEncontradas.Substring(0, sSancionesEncontradas.Length - 2)
					' Sanctions that do not block show a warning that needs its mandatory checkbox
					' ticked; OK clears bHayAvisos, and any other close leaves it True and fails
					' the check.
					If Not bHaySanciones Then
						bHayAvisos = True
						frmInfo = New FormInformacion(ResourcesPool.GetString("TextSancionesColegiado"), cMensaje2 + ResourcesPool.GetString("TextSancionesColegiado") + ":" + sSancionesEncontradas + " ¿Continuar?")
						frmInfo.ShowCheck = True
						frmInfo.ShowCancel = True
						frmInfo.CheckLabel = "TextMensajeAceptarVisadoConSancion"
						frmInfo.CheckMandatory = True
						frmInfo.IconImage = "imgIconoWarning32"
						frmInfo.Height = 300
						frmInfo.ChangeColor()
						frmInfo.ChangeLanguage(ResourcesPool.Manager)
						If frmInfo.ShowDialog = Windows.Forms.DialogResult.OK Then
							bHayAvisos = False
						End If
						frmInfo.Dispose()
					Else
						WinMsgForm.ShowError(cMensaje2 + ResourcesPool.GetString("TextSancionesColegiado") + ":" + sSancionesEncontradas)
					End If
				End If

				'  PREGUNTA POR AVISOS 

				sAvisosEncontrados = ""
				' Only avisos of type ImpideVisado contribute text, and each one sets
				' bHayArquitectoSinITE, which fails the final result.
				If dsDatosVisado.Tables("Infoavisos") IsNot Nothing Then
					For ind As Integer = 0 To dsDatosVisado.Tables("Infoavisos").Rows.Count - 1
						If dsDatosVisado.Tables("Infoavisos").Rows(ind).Item("id_tipo_aviso") = TiposAvisosColegiado.ImpideVisado Then sAvisosEncontrados = sAvisosEncontrados & dsDatosVisado.Tables("InfoAvisos").Rows(ind).Item("Descripcion").ToString & ", "
						If dsDatosVisado.Tables("Infoavisos").Rows(ind).Item("id_tipo_aviso") = TiposAvisosColegiado.ImpideVisado Then
							bHayArquitectoSinITE = True
							sAvisosEncontrados = sAvisosEncontrados & dsDatosVisado.Tables("InfoAvisos").Rows(ind).Item("Descripcion").ToString & ", "
						End If
					Next
				End If
				If sAvisosEncontrados.Trim <> "" Then
					sAvisosEncontrados = sAvisosEncontrados.Substring(0, sAvisosEncontrados.Length - 2)
					If Not bHayArquitectoSinITE Then
						bHayAvisos = True
						frmInfo = New FormInformacion(ResourcesPool.GetString("TextAvisosColegiado"), cMensaje2 + ResourcesPool.GetString("TextAvisosColegiado") + ":" + sAvisosEncontrados + " ¿Continuar?")
						frmInfo.ShowCheck = True
						frmInfo.ShowCancel = True
						frmInfo.CheckLabel = "TextMensajeAceptarVisadoConSancion"
						frmInfo.CheckMandatory = True
						frmInfo.IconImage = "imgIconoWarning32"
						frmInfo.Height = 300
						frmInfo.ChangeColor()
						frmInfo.ChangeLanguage(ResourcesPool.Manager)
						If frmInfo.ShowDialog = Windows.Forms.DialogResult.OK Then
							bHayAvisos = False
						End If
						frmInfo.Dispose()
					Else
						WinMsgForm.ShowError(cMensaje2 + ResourcesPool.GetString("TextAvisosColegiado") + ":" + sAvisosEncontrados)
					End If

				End If

				'Control Consulta IXMEVIO
				If dsDatosVisado.Tables("ValidacionCSAE") IsNot Nothing Then
					' Each colegiado row whose OK value is "0", "-1" or "-2" gets its own message
					' and fails the check; any other value passes.
					For Each ndrFila As DataRow In dsDatosVisado.Tables("ValidacionCSAE").Rows
						If ndrFila("OK") = "0" Then
							WinMsgForm.ShowError("Col. " & ndrFila("Id_Colegiado") & " atópase habilitado na base de datos do IXMEVIO, pero a ultima actualización é anterior ao prazo permitido. Consulta con secretaria.")
						End If
						If ndrFila("OK") = "-1" Then
							WinMsgForm.ShowError("Col. " & ndrFila("Id_Colegiado") & ". Non se atopou habilitación na base de datos do IXMEVIO.")
						End If
						If ndrFila("OK") = "-2" Then
							WinMsgForm.ShowError("Col. " & ndrFila("Id_Colegiado") & ". Non foi posible validar a habilitación. IXMEVIO non responde. Intenteo máis tarde.")
						End If
						If ndrFila("OK") = "0" Or ndrFila("OK") = "-1" Or ndrFila("OK") = "-2" Then bHuboLiquidacionEconomiaControlAL = True
					Next
				End If

				'Bajas per capital de Colegiados
				If dsDatosVisado.Tables("Colegiados") IsNot Nothing Then
					' A colegiado counts as inactive when its colegial status is Baja, or when its
					' labour status is neither Desempleado nor Activo; e.g. Activo with Baja still
					' counts. The list of ids starts as Nothing, which VB concatenation treats as
					' empty.
					For nInd = 0 To dsDatosVisado.Tables("Colegiados").Rows.Count - 1
						If dsDatosVisado.Tables("Colegiados").Rows(nInd).Item("id_Estatus_colegial") = TiposEstatusColegial.Baja Or _
							(dsDatosVisado.Tables("Colegiados").Rows(nInd).Item("id_Estatus_laboral") <> TiposEstatusLaboral.Desempleado And dsDatosVisado.Tables("Colegiados").Rows(nInd).Item("id_Estatus_laboral") <> TiposEstatusLaboral.Activo) Then
							bHayColegiadoDeBaja = True
							sNIFentrada = sNIFentrada & dsDatosVisado.Tables("Colegiados").Rows(nInd).Item("id_colegiado") & ", "
						End If
					Next
					If bHayColegiadoDeBaja Then
						sNIFentrada = sNIFentrada.Substring(0, sNIFentrada.Length - 2)
						' Shown as an information message, yet bHayColegiadoDeBaja still makes the
						' result False.
						WinMsgForm.ShowMsg(cMensaje2 + ResourcesPool.GetString("TextMensajeColegiadoDeBaja") + ":" + sNIFentrada)
					End If
				Else 'No se si ho vol o non, seguimos ou non?
					' With no Colegiados table the user decides; any answer other than Yes fails
					' the check.
					If WinMsgForm.ShowQuestion(cMensaje2 + ResourcesPool.GetString("TextMessageNoHayColegiadosEnDocumento") + ResourcesPool.GetString("TextPreguntaSeguir"), MessageBoxButtons.YesNo) <> DialogResult.Yes Then
						bHayColegiadoDeBaja = True
					End If
					m_frm.Refresh()
				End If

				' Server flag that asks for the obra oficial NIF confirmation; Cancel fails the
				' check through bHayLiquidacionSociedadPendiente.
				If dsDatosVisado IsNot Nothing AndAlso dsDatosVisado.Tables("ComprobarObraOficial") IsNot Nothing AndAlso dsDatosVisado.Tables("ComprobarObraOficial").Rows.Count > 0 _
					AndAlso CBool(dsDatosVisado.Tables("ComprobarObraOficial").Rows(0)("ComprobarObraOficial")) Then
					If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageControlNifObraOficialParaVisado"), MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.Cancel Then
						bHayLiquidacionSociedadPendiente = True
					End If
				End If

				' Asks when the server reports the work is not obra oficial but the title type
				' equals the configured obra oficial type; Cancel fails through the same flag as
				' the previous check.
				If dsDatosVisado IsNot Nothing AndAlso dsDatosVisado.Tables("ESObraOficial") IsNot Nothing AndAlso Not dsDatosVisado.Tables("ESObraOficial").Rows(0)(0) AndAlso _
				  drFila("id_tipo_documento_titulo") IsNot DBNull.Value AndAlso drFila("id_tipo_documento_titulo") = AppSettings.Item(KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL) Then
					If WinMsgForm.ShowQuestion(cMensaje2 + ResourcesPool.GetString("TextMessageControlObraOficialDocumentoRevisionObraOficial"), MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.Cancel Then
						bHayLiquidacionSociedadPendiente = True
					End If
				End If

				' For the configured ITE title type, asks when DocumentoAtributos holds a row with
				' Valor '0' and id_atributo 4; Cancel sets bHayITEFavorable.
				If dsDatosVisado IsNot Nothing AndAlso dsDatosVisado.Tables("DocumentoAtributos") IsNot Nothing AndAlso _
										drFila("id_tipo_documento_titulo") IsNot DBNull.Value AndAlso drFila("id_tipo_documento_titulo") = AppSettings.Item(KEY_TIPOS_DOCUMENTOS_ITE) AndAlso _
											dsDatosVisado.Tables("DocumentoAtributos").Select("Valor='0' And id_atributo =  4").GetLength(0) > 0 Then
					If WinMsgForm.ShowQuestion(cMensaje2 + ResourcesPool.GetString("TextMessageControlITEFavorableParaVisado"), MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.Cancel Then
						bHayITEFavorable = True
					End If
				End If


				' True when id_delegacion_Economica is DBNull or 0; e.g. 0 with interterritorial
				' null or 0 gives the blocking error, while a nonzero interterritorial value
				' passes.
				If (Not (dsDatosVisado Is Nothing OrElse (drFila("id_delegacion_Economica") IsNot DBNull.Value))) OrElse _
					  (drFila("id_delegacion_Economica") IsNot DBNull.Value AndAlso CBool(drFila("id_delegacion_Economica") = 0)) Then
					If (drFila("interterritorial") Is DBNull.Value) OrElse drFila("interterritorial") = 0 Then
						bHayDelegacionEconomicaNow = True
						WinMsgForm.ShowError(cMensaje2 + ResourcesPool.GetString("TextMessageControlDelegacionEconomicaParaVisado"))
					End If
				End If

				' Any row blocks; the message names the NumColegiado of the first row only.
				If dsDatosVisado IsNot Nothing AndAlso dsDatosVisado.Tables("VisadoBloqueadoTesoreria") IsNot Nothing AndAlso dsDatosVisado.Tables("VisadoBloqueadoTesoreria").Rows.Count > 0 Then
					bVisadoBloqueadoTesoreria = True
					WinMsgForm.ShowError(cMensaje2 & dsDatosVisado.Tables("VisadoBloqueadoTesoreria").Rows(0)("NumColegiado") & ": " & ResourcesPool.GetString("TextMessageColegiadoBloqueadoTesoreriaParaVisado"))
				End If

				'Control de aviso para tramite sin documento en visado final y fecha de entrada igual o posterior a la fecha límite
				Try
					' The limit comes from configuration; when the conversion fails, the literal
					' in the Catch is used instead.
					nLastDay = CDate(AppSettings.Get("FechaLimiteTramitacionCFO"))
				Catch ex As Exception
					nLastDay = "15/03/2011"
				End Try

				If Not drFila Is Nothing Then
					dtFechaEntrada = CDate(drFila("Fecha_Entrada"))
					' Applies to certificate-of-end-of-work titles entered on or after the limit
					' when a CFO_Diligencia table exists; it fails when that table has no row or
					' its first row's status is not Utilizada.
					If dtFechaEntrada >= nLastDay AndAlso drFila("id_tipo_documento_titulo") IsNot DBNull.Value AndAlso SolteVan.ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(drFila("id_tipo_documento_titulo")) AndAlso dsDatosVisado.Tables("CFO_Diligencia") IsNot Nothing Then
						If dsDatosVisado.Tables("CFO_Diligencia").Rows.Count = 0 OrElse (dsDatosVisado.Tables("CFO_Diligencia").Rows.Count > 0 AndAlso dsDatosVisado.Tables("CFO_Diligencia").Rows(0)("Id_Estatus_Diligencia") <> TiposEstadosCFODiligencia.Utilizada) Then
							bFechaEntradaSuperada = True
							WinMsgForm.ShowError(cMensaje2 + ResourcesPool.GetString("TextMessageVisadoPendienteDiligencia"))
						End If
					End If
				End If

				'Control de aviso para tramite sin documento Comunicacio de encargo aprobado
				If drFila("id_tipo_documento_titulo") = 95 AndAlso dsDatosVisado.Tables("CFO_Diligencia") IsNot Nothing AndAlso _
				  dsDatosVisado.Tables("CFO_Diligencia").Rows.Count > 0 AndAlso _
				  dsDatosVisado.Tables("CFO_Diligencia").Rows(0)("Id_Estatus_Diligencia") = TiposEstadosCFODiligencia.Diligenciado AndAlso _
				  (dsDatosVisado.Tables("CFO_Diligencia").Rows(0)("Delegada") Is DBNull.Value OrElse _
				  (dsDatosVisado.Tables("CFO_Diligencia").Rows(0)("Delegada") IsNot DBNull.Value AndAlso dsDatosVisado.Tables("CFO_Diligencia").Rows(0)("Delegada") = 0)) Then
					' Reached for that title type when the diligence is Aprobada but Delegada
					' is null or 0. A CFO_Diligencia table without rows skips this check.
					bVisadoPendienteDeDelegacion = True
					WinMsgForm.ShowError(cMensaje2 + ResourcesPool.GetString("TextMessageVisadoPendienteDelegacion"))
				End If

			End If

			'EncomendasVisadas
			If dsDatosVisado.Tables("IdDocEncomendaVisada") IsNot Nothing AndAlso dsDatosVisado.Tables("IdDocEncomendaVisada").Rows(0).Item("id_documento") = 0 Then
				' This check and the signer checks run outside the not-visado block, so they also
				' apply to documents that are already visado; an id_documento of 0 blocks unless
				' interterritorial is set and nonzero.
				If (drFila("interterritorial") Is DBNull.Value) OrElse drFila("interterritorial") = 0 Then
					bNoTieneComunicacionEncargoVisada = True
					WinMsgForm.ShowError(cMensaje2 + " Aprobar previamente Comunicación encargo ")
				End If
			End If

			'ControlesFirmantes
			If dsDatosVisado.Tables("DocumentoColegiados") IsNot Nothing Then
				For Each ndrFila As DataRow In dsDatosVisado.Tables("DocumentoColegiados").Rows
					' Every individual architect (id_sociedad 0) who does not sign fails the check
					' and gets one error each.
					If ndrFila("firma") = 0 And ndrFila("id_sociedad") = 0 And ndrFila("Id_tipo_colegiado") = TiposColegiados.Arquitecto Then
						bArquitectoNoFirmaEnDocumento = True
						WinMsgForm.ShowError(cMensaje2 + ResourcesPool.GetString("TextHayArquitectosQueNoFirmanEnDocumento"))
					End If
				Next
				For Each ndrFila As DataRow In dsDatosVisado.Tables("DocumentoColegiados").Rows
					' For architects of a company who do not sign, only the first match asks the
					' question (Exit For); No fails the check and Yes lets it pass.
					If ndrFila("firma") = 0 And ndrFila("id_sociedad") > 0 And ndrFila("Id_tipo_colegiado") = TiposColegiados.Arquitecto Then
						If WinMsgForm.ShowQuestion(cMensaje2 + ResourcesPool.GetString("TextHayArquitectosDeSociedadQueNoFirmanEnDocumento"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
							bArquitectoNoFirmaEnDocumento = True
						End If
						Exit For
					End If
				Next
			End If

			' Every flag must be False for True; any single failed check makes the result False.
			If Not bHayDocumentoVisado AndAlso Not bHaySanciones AndAlso Not bHayAvisos AndAlso Not bHayColegiadoDeBaja AndAlso Not bHayLiquidacionSociedadPendiente AndAlso Not bHayITEFavorable AndAlso Not bHayDelegacionEconomicaNow AndAlso _
				  Not bVisadoBloqueadoTesoreria AndAlso Not bVisadoPendienteDeDiligencia AndAlso Not bHuboLiquidacionEconomiaControlAL AndAlso Not bVisadoPendienteDeDelegacion AndAlso Not bFechaEntradaSuperada AndAlso Not bNoTieneComunicacionEncargoVisada AndAlso Not bArquitectoNoFirmaEnDocumento AndAlso Not bHayArquitectoSinITE Then
				Return True
			Else
				Return False
			End If
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function

	''' <summary>
	''' Returns the open-incidence count from the first cell of table 0, or -1 when there are none
	''' but PendienteModificacionTecnica holds a nonzero first value; e.g. count 0 with pending 1
	''' gives -1, count 3 gives 3 whatever is pending.
	''' </summary>
	Friend Function iDameIncidenciasActivas(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
		Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Dim odSet As DataSet
		Dim i As Integer

		Try
			oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
			odSet = New DataSet
			odSet = oDoc.DameIncidenciasAbiertasDocumento(ResourcesPool.ActualLanguage, iIdExpediente, iIdDocumento)

			'   La tabla 0 contiene las incidencias activas
			If odSet.Tables(0) IsNot Nothing Then
				' The first cell of the first row carries the count.
				i = odSet.Tables(0).Rows(0)(0)
			Else
				i = 0
			End If
			'   Por otra parte si el tipo de documento requería modificación técnica
			'   pendiente y ésta no ha sido aceptada en la ventana de visado entonces
			'   no lo visaremos.
			If i = 0 AndAlso odSet.Tables("PendienteModificacionTecnica").Rows.Count > 0 Then
				' A pending technical change that was not accepted turns a zero count into -1,
				' which Visar_DenegarVisado treats as a reason not to sign the row.
				If odSet.Tables("PendienteModificacionTecnica").Rows(0)(0) = 0 Then
					i = 0
				Else
					i = -1
				End If
			End If

			Return i

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			odSet = Nothing
			oDoc = Nothing
		End Try
	End Function

	''' <summary>
	''' Loads the two permission flags that Visar_DenegarVisado reads, then takes the batch path
	''' when m_dSetDocumentosVisar has rows, otherwise the single-document path; the form is closed
	''' and disposed afterwards whatever each document's outcome.
	''' </summary>
	Private Sub Visar()
		Dim oSeguridad As AdminSeguridad
		Dim oDoc As Documento

		Try
			'visadoDigital
			oSeguridad = New AdminSeguridad
			m_bUsuarioTienePermisosVisado = oSeguridad.bCompruebaFuncionalidadUsuario(EstadoDeUsuario.UsuarioConectado, Permisos.Funcionalidades.Visado)
			m_bUsuarioTienePermisosADM = oSeguridad.bCompruebaFuncionalidadUsuario(EstadoDeUsuario.UsuarioConectado, Permisos.Funcionalidades.VisadoADM)

			m_frm.Cursor = Cursors.WaitCursor
			oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

			If m_dSetDocumentosVisar IsNot Nothing AndAlso m_dSetDocumentosVisar.Tables(0).Rows.Count > 0 Then
				For i As Integer = 0 To m_dSetDocumentosVisar.Tables(0).Rows.Count - 1
					m_frm.Cursor = Cursors.WaitCursor
					If m_dSetDocumentosVisar.Tables(0).Rows(i)(" ") = 1 Then
						' In batch mode the state check gets -1 as title type, while the single
						' path passes m_IdTipoTituloDocumento.
						If oDoc.ComprobarEstadosPreviosParaVisado(m_dSetDocumentosVisar.Tables(0).Rows(i)("id_expediente"), m_dSetDocumentosVisar.Tables(0).Rows(i)("id_documento"), -1) Then
							' The code shown to the user is Documento_Codigo, a space and titulo.
							Me.Visar_DenegarVisado(m_dSetDocumentosVisar.Tables(0).Rows(i)("id_expediente"), m_dSetDocumentosVisar.Tables(0).Rows(i)("id_documento"), m_dSetDocumentosVisar.Tables(0).Rows(i)("Documento_Codigo") + " " + m_dSetDocumentosVisar.Tables(0).Rows(i)("titulo"), EstadosDocumento.Visado, KEY_VISADO_OK)
						Else
							' On a failed state check, the message names the missing confirmation:
							' administrative review when the title type requires it, technical and
							' economic data otherwise.
							If oDoc.ComprobarIdTipoDocumentoTituloRequiereRevisionAdministrativa(m_dSetDocumentosVisar.Tables(0).Rows(i)("id_tipo_documento_titulo")) Then
								WinMsgForm.ShowError(m_dSetDocumentosVisar.Tables(0).Rows(i)("Documento_Codigo") & ":    " & Chr(13) & Chr(10) & ResourcesPool.GetString("TextVisadoRequiereConfirmarRevisionAdministrativa"))
							Else
								WinMsgForm.ShowError(m_dSetDocumentosVisar.Tables(0).Rows(i)("Documento_Codigo") & ": " & Chr(13) & Chr(10) & ResourcesPool.GetString("TextVisadoRequiereConfirmarDatosTecnicosEconomicos"))
							End If

						End If

					End If
				Next
			Else
				If oDoc.ComprobarEstadosPreviosParaVisado(m_iIdExpediente, m_iIdDocumento, Me.m_IdTipoTituloDocumento) Then
					Me.Visar_DenegarVisado(m_iIdExpediente, m_iIdDocumento, m_sTituloDocumento, EstadosDocumento.Visado, KEY_VISADO_OK)
				Else
					If oDoc.ComprobarIdTipoDocumentoTituloRequiereRevisionAdministrativa(m_IdTipoTituloDocumento) Then
						WinMsgForm.ShowError(m_sTituloDocumento + ": " & Chr(13) & Chr(10) & ResourcesPool.GetString("TextVisadoRequiereConfirmarRevisionAdministrativa"))
					Else
						WinMsgForm.ShowError(m_sTituloDocumento + ": " & Chr(13) & Chr(10) & ResourcesPool.GetString("TextVisadoRequiereConfirmarDatosTecnicosEconomicos"))
					End If
				End If
			End If
			' Messages have already been shown per document, so the screen closes even when some
			' documents were not visado.
			m_frm.Cursor = Cursors.Default
			m_frm.Refresh()
			m_frm.Close()
			m_frm.Dispose()

		Catch exSB As BusinessException
			Throw exSB
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			m_frm.Cursor = Cursors.Default
			oDoc = Nothing
		End Try
	End Sub

	''' <summary>
	''' Refusal goes through the same pipeline as a visado, only with state NoAprobadoTecnico and
	''' the refusal success message.
	''' </summary>
	Private Sub DenegarVisado()
		Try
			Me.Visar_DenegarVisado(Me.m_iIdExpediente, Me.m_iIdDocumento, m_sTituloDocumento, EstadosDocumento.NoAprobadoTecnico, KEY_DENEGACION_VISADO_OK)

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Per call: lists the expediente's pending documents, lets the user pick when there are
	''' several, and for each chosen row checks rights, prior states and bComprobarVisado, signs its
	''' text, handles open incidences and an optional external request, chooses the stamp and calls
	''' Documento.Visar with the selected motive, date and signature.
	''' </summary>
	Private Sub Visar_DenegarVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
					ByVal sCodigo As String, ByVal iEstadoDocumento As EstadosDocumento, ByVal sKeyMensajeOK As String)
		Dim oDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Dim iIdSello As Integer
		Dim bSaltarDocumento As Boolean
		Dim iResultadoVerificacion As Integer
		Dim oExp As Expediente
		Dim sRespuesta As String
		Dim iIdTransformacion As Integer
		Dim iIdCertificado As Integer
		Dim sFirma As String
		Dim sResultado As String

		Try
			Dim sCadena As String

			Dim dsDatosVisado As DataSet = oDoc.dSetInfoVisado(iIdExpediente, iIdDocumento)

			' Dialog prompt is the document code, a line break and the resource text about other
			' pending documents.
			sCadena = sCodigo + " " & vbNewLine & ResourcesPool.GetString("TextMessageExistenOtrosDocumentosPendientesVisado")
			Dim frmSeleccionDocumentos As New FormSeleccionElementos(dsDatosVisado.Tables("DocumentosPendientesVisar"), True, sCadena, {" "})
			frmSeleccionDocumentos.ChangeLanguage(ResourcesPool.Manager)
			' Hidden columns stay in dTableSeleccion, and the loop below reads id_expediente,
			' id_tipo_documento_titulo, visaADM, id_visado_tramite and interterritorial from it.
			frmSeleccionDocumentos.ColumnasOcultas = New String() {"id_expediente", "id_tipo_documento_titulo", "visaADM", "id_visado_tramite", "id_doc_encomenda", "Fecha_visado", "interterritorial"}
			frmSeleccionDocumentos.Height = 300
			frmSeleccionDocumentos.Width = 700
			' With more than one pending document the user chooses; Cancel leaves the table
			' Nothing, so the loop does nothing. With one row or none, AceptarCambios takes the
			' table as it is without showing the dialog.
			If dsDatosVisado.Tables("DocumentosPendientesVisar").Rows.Count > 1 Then
				If frmSeleccionDocumentos.ShowDialog = Windows.Forms.DialogResult.OK Then
					m_dTableDocumentosVisarEnExpediente = frmSeleccionDocumentos.dTableSeleccion
				Else
					m_dTableDocumentosVisarEnExpediente = Nothing
					bSaltarDocumento = True
				End If
			Else
				frmSeleccionDocumentos.AceptarCambios()
				m_dTableDocumentosVisarEnExpediente = frmSeleccionDocumentos.dTableSeleccion
			End If
			frmSeleccionDocumentos.Dispose()

			m_frm.Cursor = Cursors.WaitCursor


			If m_dTableDocumentosVisarEnExpediente IsNot Nothing AndAlso m_dTableDocumentosVisarEnExpediente.Rows.Count > 0 Then
				For i As Integer = 0 To m_dTableDocumentosVisarEnExpediente.Rows.Count - 1
					' bSaltarDocumento True lets this row reach oDoc.Visar below; the
					' incidence answer and the IXMEVIO reply can set it False to keep the row
					' from being signed.
					bSaltarDocumento = True
					' And binds tighter than Or, so this reads Visado right OR (ADM right AND
					' (visaADM=1 OR interterritorial=1)); e.g. only ADM right with
					' interterritorial 1 is allowed, only ADM right with both flags 0 gets
					' TextUsuarioNoPuedeVisar.
					If m_bUsuarioTienePermisosVisado Or m_bUsuarioTienePermisosADM And _
						(m_dTableDocumentosVisarEnExpediente.Rows(i)("visaADM") = 1 Or _
							m_dTableDocumentosVisarEnExpediente.Rows(i)("interterritorial") = 1) Then
						' The state check uses the row's own title type.
						If oDoc.ComprobarEstadosPreviosParaVisado(m_dTableDocumentosVisarEnExpediente.Rows(i)("id_expediente"), _
							m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento"), m_dTableDocumentosVisarEnExpediente.Rows(i)("id_tipo_documento_titulo")) Then
							'PANTALLA_ACEPTAR
							'PANTALLA DN TEXTO
							If bComprobarVisado(m_dTableDocumentosVisarEnExpediente.Rows(i)("id_expediente"), m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento")) Then
								' Builds and signs the document text with the session certificate
								' before the incidence question, so the signature exists even when
								' the row is skipped afterwards.
								sObtenerTextoFirmaDeDocumento(EstadoDeUsuario.IdEntidadUsuario, New Object() {EstadoDeUsuario.UsuarioConectado}, m_dTableDocumentosVisarEnExpediente.Rows(i)("id_expediente"), m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento"), iIdTransformacion, sFirma, EstadoDeUsuario.CertificadoDigital)
								m_frm.Refresh()
								iResultadoVerificacion = Me.iDameIncidenciasActivas(m_dTableDocumentosVisarEnExpediente.Rows(i)("id_expediente"), m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento"))
								' A positive count asks whether to close the open incidences; Yes
								' closes them and records VisadoObservaciones before signing, No
								' skips the row.
								If iResultadoVerificacion > 0 Then
									If WinMsgForm.ShowQuestion(m_dTableDocumentosVisarEnExpediente.Rows(i)("titulo") + ":  " + ResourcesPool.GetString("TextMessageExistenIncidenciasAbiertas"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
										Me.DesactivaIncidenciasAbiertas(m_frm.dateTimePickerVisado.Value, m_dTableDocumentosVisarEnExpediente.Rows(i)("id_expediente"), m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento"))
									Else
										bSaltarDocumento = False
									End If
								ElseIf iResultadoVerificacion = -1 Then
									' The -1 result from iDameIncidenciasActivas skips the row
									' without asking.
									bSaltarDocumento = False
								End If
								m_frm.Refresh()

								' Only title type 225 in libroordenes format triggers the
								' IXMEVIO request. Any reply other than "OK" is shown, and the
								' row is not signed.
								If oDoc.iDameIdTituloDocumento(m_dTableDocumentosVisarEnExpediente.Rows(i)("id_expediente"), m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento")) = 225 Then
									'Según DT, sólo Libro Pedidos
									oExp = New Expediente
									' Only a libroordenes in digital format sends the request;
									' other formats go straight to signing.
									If oExp.GetFormatoLibroOrdenes(m_dTableDocumentosVisarEnExpediente.Rows(i)("id_expediente"), m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento")) = TiposFormatos.Digital Then
										sRespuesta = oExp.SolicitarLOCSCAE(m_dTableDocumentosVisarEnExpediente.Rows(i)("id_expediente"), m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento"))
										If sRespuesta <> "OK" Then
											WinMsgForm.ShowError("Trab. LO " & m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento").ToString & " " & sRespuesta)
											bSaltarDocumento = False
										End If
									End If
								End If

								If bSaltarDocumento Then
									' Starts from the combo's stamp, then the row's trámite type
									' overrides it: Normal uses SelloVisado, Visado uses
									' SelloEnlace, any other type keeps the combo value.
									iIdSello = m_frm.comboTipoSello.SelectedValue
									If m_dTableDocumentosVisarEnExpediente.Rows(i)("id_visado_tramite") = tiposTramite.Normal Then
										iIdSello = TiposSelloEnEstampador.SelloVisado
									End If
									If m_dTableDocumentosVisarEnExpediente.Rows(i)("id_visado_tramite") = tiposTramite.Visado Then
										iIdSello = TiposSelloEnEstampador.SelloEnlace
									End If
									'Visado Digital
									sResultado = oDoc.Visar(m_dTableDocumentosVisarEnExpediente.Rows(i)("id_expediente"), _
															m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento"), _
															iIdSello, _
															Me.m_frm.treeTiposVisadoMotivo.SelectedNode.Text, _
															iEstadoDocumento, _
															CInt(Me.m_frm.treeTiposVisadoMotivo.SelectedNode.Tag), _
															Me.m_frm.dateTimePickerVisado.Value, _
															sFirma, iIdTransformacion, iIdCertificado, EstadoDeUsuario.IdEntidadUsuario, New Object() {EstadoDeUsuario.UsuarioConectado}, EstadoDeUsuario.CertificadoDigital)
									' Any result other than "OK" is shown with the document id and
									' title; the loop carries on with the next row.
									If sResultado <> "OK" Then
										WinMsgForm.ShowError("Doc. " & m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento") & " - " &
															 m_dTableDocumentosVisarEnExpediente.Rows(i)("titulo") & ": " & " " & sResultado)
									End If
									' The success message appears only when the last row reaches
									' Documento.Visar and gets "OK"; e.g. three rows with the
									' third failing show no success message even if the first two
									' worked.
									If i = m_dTableDocumentosVisarEnExpediente.Rows.Count - 1 And sResultado = "OK" Then
										WinMsgForm.ShowMsg(ResourcesPool.GetString(sKeyMensajeOK))
									End If
									' Aceptar is disabled once any row reaches Documento.Visar,
									' whatever the result.
									m_frm.buttonAceptar.Enabled = False
								End If
							End If
						Else
							' Here a failed state check always shows the administrative review
							' text.
							WinMsgForm.ShowError("Doc. " & m_dTableDocumentosVisarEnExpediente.Rows(i)("id_documento") & " - " &
												 m_dTableDocumentosVisarEnExpediente.Rows(i)("titulo") & ": " & ResourcesPool.GetString("TextVisadoRequiereConfirmarRevisionAdministrativa"))
						End If
					Else
						' Shown as information; the loop goes on with the next row.
						WinMsgForm.ShowMsg(m_dTableDocumentosVisarEnExpediente.Rows(i)("titulo") + ": " + ResourcesPool.GetString("TextUsuarioNoPuedeVisar"))
					End If
				Next
			End If

		Catch exSB As BusinessException
			Throw exSB
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			oExp = Nothing
		End Try
	End Sub

	''' <summary>
	''' Builds the SQL for visado types: states joined to their localized names, their grouper and
	''' their stamps, restricted to the current language and grouper 1. DISTINCT is what collapses a
	''' state linked to several stamps into one row, since no stamp column is selected.
	''' </summary>
	Private Function ConsultaTiposVisado() As String
		'   Devuelve la sentencia sql que se utilizará para
		'   llenar el dataset con los tipos de visado disponibles
		Dim oReturn As New StringBuilder
		Dim iIdAgrupadorTipoVisado As Integer = 1
		Dim odtLocalDate As DateTime

		Try
			odtLocalDate = DateAndTime.Now

			oReturn.Append("SELECT DISTINCT ")
			oReturn.Append("TIPOS_Estados_Documento.id_estado_documento, ")
			oReturn.Append("TIPOS_Estados_Documento_Idiomas.nombre, ")
			oReturn.Append("TIPOS_Estados_Documento.id_estado_documento_padre ")
			oReturn.Append("FROM ")
			oReturn.Append("TIPOS_Estados_Documento, ")
			oReturn.Append("TIPOS_Estados_Documento_Idiomas, ")
			oReturn.Append("TIPOS_Estados_Agrupadores, TIPOS_Estados_Sellos ")
			oReturn.Append("WHERE ")
			oReturn.Append("TIPOS_Estados_Documento.id_estado_documento = TIPOS_Estados_Documento_Idiomas.id_estado_documento AND ")
			oReturn.Append("Tipos_Estados_Documento.id_estado_documento = TIPOS_Estados_Agrupadores.id_estado_documento AND ")
			oReturn.Append("Tipos_Estados_Documento.id_estado_documento = TIPOS_Estados_Sellos.id_estado_documento AND ")
			oReturn.Append("(Tipos_Estados_Documento.Fecha_Inicial is null OR ")
			' Validity clause reads (start is null OR (start <= now AND end is null) OR now <=
			' end); e.g. a state with start and end both in the past is excluded, one with no
			' start is always included. The date literal is formatted by the DBCache database.
			oReturn.Append("(Tipos_Estados_Documento.Fecha_Inicial <= " & Database("DBCache").QueryLiteral.FromDateTime(odtLocalDate) & " AND ")
			oReturn.Append("Tipos_Estados_Documento.Fecha_Final is null) OR ")
			oReturn.Append(" " & Database("DBCache").QueryLiteral.FromDateTime(odtLocalDate) & "<= Tipos_Estados_Documento.Fecha_Final) AND ")
			oReturn.Append("TIPOS_Estados_Documento_Idiomas.id_idioma = ")
			oReturn.Append(Database.QueryLiteral.FromNumber(ResourcesPool.ActualLanguage))
			oReturn.Append(" AND TIPOS_Estados_Agrupadores.id_agrupador_estado = ")
			oReturn.Append(Database.QueryLiteral.FromNumber(1))
			oReturn.Append(" order by nombre")

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
		Return oReturn.ToString
	End Function

	''' <summary>
	''' Same query with grouper 2 and without DISTINCT; it also selects
	''' TIPOS_Estados_Sellos.id_sello, so a motive linked to two stamps yields two rows.
	''' </summary>
	Private Function ConsultaMotivosDenegacion() As String
		'   Devuelve la sentencia sql que se utilizará para
		'   llenar el dataset con los tipos de visado disponibles
		Dim oReturn As New StringBuilder
		Dim iIdAgrupadorTipoSello As Integer = 2
		Dim odtLocalDate As DateTime

		Try
			odtLocalDate = DateAndTime.Now

			oReturn.Append("SELECT ")
			oReturn.Append("TIPOS_Estados_Documento.id_estado_documento, ")
			oReturn.Append("TIPOS_Estados_Documento_Idiomas.nombre, ")
			oReturn.Append("TIPOS_Estados_Documento.id_estado_documento_padre, ")
			oReturn.Append("TIPOS_Estados_Sellos.id_sello ")
			oReturn.Append("FROM ")
			oReturn.Append("TIPOS_Estados_Documento, ")
			oReturn.Append("TIPOS_Estados_Documento_Idiomas, ")
			oReturn.Append("TIPOS_Estados_Agrupadores, TIPOS_Estados_Sellos ")
			oReturn.Append("WHERE ")
			oReturn.Append("TIPOS_Estados_Documento.id_estado_documento = TIPOS_Estados_Documento_Idiomas.id_estado_documento AND ")
			oReturn.Append("Tipos_Estados_Documento.id_estado_documento = TIPOS_Estados_Agrupadores.id_estado_documento AND ")
			oReturn.Append("Tipos_Estados_Documento.id_estado_documento = TIPOS_Estados_Sellos.id_estado_documento AND ")
			oReturn.Append("(Tipos_Estados_Documento.Fecha_Inicial is null OR ")
			oReturn.Append("(Tipos_Estados_Documento.Fecha_Inicial <= " & Database("DBCache").QueryLiteral.FromDateTime(odtLocalDate) & " AND ")
			oReturn.Append("Tipos_Estados_Documento.Fecha_Final is null) OR ")
			oReturn.Append(" " & Database("DBCache").QueryLiteral.FromDateTime(odtLocalDate) & "<= Tipos_Estados_Documento.Fecha_Final) AND ")
			oReturn.Append("TIPOS_Estados_Documento_Idiomas.id_idioma = ")
			oReturn.Append(Database.QueryLiteral.FromNumber(ResourcesPool.ActualLanguage))
			oReturn.Append(" AND TIPOS_Estados_Agrupadores.id_agrupador_estado = ")
			oReturn.Append(Database.QueryLiteral.FromNumber(2))
			oReturn.Append(" order by nombre")

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
		Return oReturn.ToString
	End Function

	''' <summary>
	''' Both the visado/refusal button and the regenerate-certificate item are gated on this check.
	''' </summary>
	Private Function ComprobarCamposRellenos() As Boolean
		'   Devuelve False en el caso que no tengamos los datos necesarios
		'   relleno para llevar a cabo la operación de visado o denegación.
		Try
			If Me.m_frm.comboTipoSello.SelectedValue Is Nothing OrElse _
					Me.m_frm.treeTiposVisadoMotivo.SelectedNode Is Nothing Then
				Return False
			Else
				Return True
			End If

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function

	''' <summary>
	''' Fetches signing data for the document, transforms it with the XSL template into plain text
	''' and signs that text with the private key returned by the server, returning the signature;
	''' the filter uses the fields m_iIdExpediente and m_iIdDocumento.
	''' </summary>
	Private Function sObtenerFirmaDeDocumento(ByVal iIdEntidad As Integer, ByVal oAuditValues() As Object, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef iIdTransformacion As Integer, ByRef iIdCertificado As Integer) As String
		Dim oFirma As SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
		Dim sDatosDeFirma As String, sTextoAFirmar As String, sFirmaDigital As String, sRutaTransformacion As String
		Dim sClavePrivada As String

		Try
			oFirma = New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
			Dim oSignature As New Generic.Security.Signature

			'   ID del documento que firmamos
			Dim id As Integer
			'   Contenido del certificado
			Dim cert As String
			Dim sLlamadaVistaDocumentosVisados As String
			Dim iTamanyoCert As Integer


			Dim oDoc As New Documento
			Dim sFiltroDocumento As String
			Dim sTextoError As String
			'   Inicializamos la consulta que nos dará la firma del documento
			sFiltroDocumento = "id_expediente = " & Database.QueryLiteral.FromNumber(m_iIdExpediente) & " AND id_documento = " & Database.QueryLiteral.FromNumber(m_iIdDocumento)
			'   Obtenemos la firma del coelgiado  
			'   NO HAY CASO ESPECIAL PARA LAS SOCIEDADES 
			oFirma.DameInformacionDeFirma("Documentos", iIdEntidad, sDatosDeFirma, iIdTransformacion, sRutaTransformacion, iIdCertificado, sClavePrivada, sFiltroDocumento)

			'   Obtenemos el texto a firmar. Para ello 
			'   suministramos el xml y la plantilla de transformación
			'   de manera que obtengamos un texto plano
			'   legible por el usuario.
			sRutaTransformacion = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(RUTA_TRANSFORMACIONES_FIRMA) & "\" & sRutaTransformacion
			' The XSL path is the configured folder plus the relative path from
			' DameInformacionDeFirma, joined with a backslash.
			sTextoAFirmar = XmlUtils.XSLTransformation(sDatosDeFirma, False, sRutaTransformacion, True)

			'   Obtenemos el tamaño del certificado del usuario.
			iTamanyoCert = AppSettings.Get(KEY_TAMANO_CERTIFICADO)

			'   Firmamos el texto y obtenemos la firma digital
			sFirmaDigital = oSignature.Sign(sClavePrivada, sTextoAFirmar)

			' Only the signature is returned; the caller must store it itself.
			Return sFirmaDigital
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function

	''' <summary>
	''' Same signing steps as sObtenerFirmaDeDocumento, with literals formatted for DBCentral, then
	''' stores the signature through Documento.FirmarDocumento using the parameter ids with the
	''' transformation and certificate ids.
	''' </summary>
	Private Sub FirmarDocumento(ByVal iIdEntidad As Integer, ByVal oAuditValues() As Object, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
		Dim oFirma As SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
		Dim sDatosDeFirma As String, sTextoAFirmar As String, sFirmaDigital As String, sRutaTransformacion As String
		Dim sClavePrivada As String
		Dim iIdCertificado As Integer
		Dim iIdTransformacion As Integer

		Try
			oFirma = New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
			Dim oSignature As New Generic.Security.Signature

			Dim oDoc As New Documento
			Dim sFiltroDocumento As String

			'   Inicializamos la consulta que nos dará la firma del documento
			sFiltroDocumento = "id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(m_iIdExpediente) & " AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(m_iIdDocumento)

			'   Obtenemos la firma del coelgiado  
			'   NO HAY CASO ESPECIAL PARA LAS SOCIEDADES 
			oFirma.DameInformacionDeFirma("Documentos", iIdEntidad, sDatosDeFirma, iIdTransformacion, sRutaTransformacion, iIdCertificado, sClavePrivada, sFiltroDocumento)

			'   Obtenemos el texto a firmar. Para ello 
			'   suministramos el xml y la plantilla de transformación
			'   de manera que obtengamos un texto plano
			'   legible por el usuario.
			sRutaTransformacion = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(RUTA_TRANSFORMACIONES_FIRMA) & "\" & sRutaTransformacion
			sTextoAFirmar = XmlUtils.XSLTransformation(sDatosDeFirma, False, sRutaTransformacion, True)

			'   Obtenemos el tamaño del certificado del usuario.
			Dim iTamanyoCert As Integer = AppSettings.Get(KEY_TAMANO_CERTIFICADO)

			'   Firmamos el texto y obtenemos la firma digital
			sFirmaDigital = oSignature.Sign(sClavePrivada, sTextoAFirmar)

			' The text is signed in the client and only the signature and its ids reach the
			' server.
			oDoc.FirmarDocumento(iIdEntidad, oAuditValues, iIdExpediente, iIdDocumento, iIdTransformacion, iIdCertificado, sFirmaDigital)

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Cancels the visado of the document after asking (Documento.AnularVisado). A refused cancellation
	''' (a negative code: charged concepts, later documents, consolidated files, ...) is shown with its code;
	''' a done one closes the screen.
	''' </summary>
	Private Sub AnularVisado(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Dim iResultado As Integer
		Try
			' Any answer other than Yes ends the handler with nothing changed.
			If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextAnularVisado"), MessageBoxButtons.YesNo) <> DialogResult.Yes Then Exit Sub

			oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
			iResultado = oDoc.AnularVisado(m_iIdExpediente, m_iIdDocumento, New Object() {EstadoDeUsuario.UsuarioConectado})
			If iResultado < 0 Then
				WinMsgForm.ShowError(ResourcesPool.GetString("TextAnularVisado") & " (" & iResultado.ToString & ")")
			Else
				m_frm.Close()
			End If
		Catch exLog As LogSavedException
			' Being a menu handler, errors end here as a message box instead of being rethrown.
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	''' <summary>
	''' These three handlers differ only in the TiposIncidencias value passed on;
	''' InicializarMenuContextual wires the combined one, and none of the shown code wires the Adm
	''' or Tec variant.
	''' </summary>
	Private Sub MuestraIncidencias(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			MuestraIncidencias(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.TiposIncidencias.IncidenciasAdministrativasYTecnicas)
		Catch exLog As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	Private Sub MuestraIncidenciasAdm(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			MuestraIncidencias(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.TiposIncidencias.IncidenciasAdministrativas)
		Catch exLog As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	Private Sub MuestraIncidenciasTec(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			MuestraIncidencias(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.TiposIncidencias.IncidenciasTecnicas)
		Catch exLog As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	Private Sub MuestraIncidencias(ByVal iTipoIncidencias As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.TiposIncidencias)
		Dim frmIncidencias As FormIncidenciasDocumentoNuevo
		Try
			' Opens the incidences form for the document held by the fields, so it needs the full
			' constructor to have supplied format, title type and delegation.
			frmIncidencias = New FormIncidenciasDocumentoNuevo(Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_iIdTipoFormato, m_IdTipoTituloDocumento, Me.m_IdDelegacionTramite)
			frmIncidencias.CodigoDocumento = Me.m_sTituloDocumento
			m_frm.OnFormShow(frmIncidencias, True)

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	Private Sub DesactivaIncidenciasAbiertas(ByVal dtFechaDesactivacion As DateTime, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
		Dim oDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

		Try
			' Closes the document's open incidences on the chosen date, then records the
			' VisadoObservaciones state; both calls go to the server separately.
			oDoc.DarDeBajaIncidenciaDeDocumento(iIdExpediente, iIdDocumento, dtFechaDesactivacion, EstadoDeUsuario.UsuarioConectado)
			oDoc.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, EstadosDocumento.VisadoObservaciones, New String() {EstadoDeUsuario.UsuarioConectado})

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			oDoc = Nothing
		End Try
	End Sub

	Friend Sub ChangeLanguage()
		Try
			' Reruns the whole initialization: localized DataSets are reloaded, controls rebound,
			' defaults reapplied and the menu rebuilt, so user choices on screen are replaced.
			Me.CommonInit()

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Needs the Visado or VisadoDigital right, a stamp and a node selected, and a session
	''' certificate, asking for one if missing; it then regenerates the certificate only for a
	''' document that already has FECHA_VISADO, after a Yes.
	''' </summary>
	Friend Sub m_MenuGenerarCertificado_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim oDoc As New Documento

		Try

			If Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.Visado) Or Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.VisadoDigital) Or Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.Visado) Then
			Else
				WinMsgForm.ShowTokenWindow("Sin permisos")
				Exit Sub
			End If

			Dim dsDocumentoInfoVisado As DataSet
			Dim bSepuedeGenerarCertificado As Boolean


			If ComprobarCamposRellenos() Then
				bSepuedeGenerarCertificado = True
			Else
				bSepuedeGenerarCertificado = False
				WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXT_ERROR_RELLENAR_CAMPOS))
				Exit Sub
			End If
			' Cancelling the certificate picker sets the flag False and the handler ends without a
			' message.
			If EstadoDeUsuario.CertificadoDigital Is Nothing Then
				Dim oEntidad As New Entidad
				Dim sNIF As String
				Dim frmCertificado As FormCertificadosCliente
				sNIF = oEntidad.GetNifDeEntidad(EstadoDeUsuario.IdEntidadUsuario)
				frmCertificado = New FormCertificadosCliente(sNIF, sNIF)
				frmCertificado.ChangeLanguage(ResourcesPool.Manager)
				frmCertificado.ChangeColor()
				If frmCertificado.ShowDialog = DialogResult.OK Then
					m_frm.Cursor = Cursors.WaitCursor
					m_frm.Refresh()
					m_frm.BringToFront()
					EstadoDeUsuario.CertificadoDigital = frmCertificado.Certificado
					m_frm.Refresh()
					bSepuedeGenerarCertificado = True
				Else
					bSepuedeGenerarCertificado = False
				End If
			Else
				bSepuedeGenerarCertificado = True
			End If
			If bSepuedeGenerarCertificado Then
				dsDocumentoInfoVisado = oDoc.dSetInfoVisado(Me.m_iIdExpediente, Me.m_iIdDocumento)
				If dsDocumentoInfoVisado.Tables("VISADO").Rows(0).Item("FECHA_VISADO") IsNot DBNull.Value Then
					If bSepuedeGenerarCertificado Then
						If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextGenerarCertificado") & " " & ResourcesPool.GetString("TextPreguntaSeguir"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
							m_frm.Cursor = Cursors.WaitCursor
							m_frm.Refresh()
							oDoc = New Documento
							' Passes the combo's stamp and the selected node's text; the session
							' certificate is not passed to this call.
							oDoc.ReGenerarCertificado(Me.m_iIdExpediente, Me.m_iIdDocumento, m_frm.comboTipoSello.SelectedValue, m_frm.treeTiposVisadoMotivo.SelectedNode.Text, New Object() {EstadoDeUsuario.UsuarioConectado})
							m_frm.Cursor = Cursors.Default
						End If
					Else
					End If
				Else
					' A document with no visado date cannot have its certificate regenerated.
					WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageGenerarEfectosSinVisado"))
				End If
			End If

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			m_frm.Cursor = Cursors.Default
			oDoc = Nothing
		End Try
	End Sub


	''' <summary>
	''' Differs from m_MenuGenerarCertificado_Click: a missing Visado right shows the token window
	''' but carries on, and the refusal comes later as KEY_TEXT_TOKEN_NECESARIO once the fields are
	''' filled and the document is visado; no certificate is requested.
	''' </summary>
	Friend Sub m_MenuGenerarCertificadoAntiguo_Click(ByVal sender As Object, ByVal e As EventArgs)
		Dim oDoc As New Documento
		Dim dsDocumentoInfoVisado As DataSet
		Dim bSepuedeGenerarCertificado As Boolean

		Try

			If Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.Visado) Or Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.Visado) Then
				bSepuedeGenerarCertificado = True
			Else
				WinMsgForm.ShowTokenWindow("Sin permisos")

			End If

			If ComprobarCamposRellenos() Then
				dsDocumentoInfoVisado = oDoc.dSetInfoVisado(Me.m_iIdExpediente, Me.m_iIdDocumento)
				If dsDocumentoInfoVisado.Tables("VISADO").Rows(0).Item("FECHA_VISADO") IsNot DBNull.Value Then
					' False only when the permission check above failed.
					If bSepuedeGenerarCertificado Then
						If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageGenerarCertificadoAntiguo") & " " & ResourcesPool.GetString("TextPreguntaSeguir"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
							m_frm.Cursor = Cursors.WaitCursor
							m_frm.Refresh()

							oDoc = New Documento
							oDoc.ReGenerarCertificadoAntiguo(Me.m_iIdExpediente, Me.m_iIdDocumento, m_frm.comboTipoSello.SelectedValue, m_frm.treeTiposVisadoMotivo.SelectedNode.Text, New Object() {EstadoDeUsuario.UsuarioConectado})
							m_frm.Cursor = Cursors.Default
						End If
					Else
						WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXT_TOKEN_NECESARIO))
					End If
				Else
					WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageGenerarEfectosSinVisado"))
				End If
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXT_ERROR_RELLENAR_CAMPOS))
			End If

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			m_frm.Cursor = Cursors.Default
			oDoc = Nothing
		End Try
	End Sub

	''' <summary>
	''' True when the delegation table has a row whose id_entidad_delegacion equals the entity;
	''' otherwise the function ends without Return, which in VB yields False.
	''' </summary>
	Private Function CompruebaSiEntidadEsDirectiva(ByVal iIdEntidad As Integer) As Boolean
		Dim oCache As New CacheBDCliente
		Dim oDS As New DataSet

		Try
			If oCache.DameTablaSelect(oDS, "TIPOS_DELEGACIONES_FISICAS", Utilidades.sQueryIdDelegacionesFisicas).Select("id_entidad_delegacion=" & iIdEntidad.ToString).GetLength(0) > 0 Then
				Return True
			End If

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			oCache = Nothing
			oDS = Nothing
		End Try
	End Function

	Friend Sub CargarCombo(ByVal NameTable As String, ByVal NameColumnDisplayMember As String, ByVal NameColumnValueMember As String, ByRef Combo As WinComboBox, ByRef dSet As DataSet, ByVal SelectedValue As String)
		Try
			' Binds by DataSource; a missing column makes Columns(name) return Nothing, and
			' reading its ColumnName throws, which ends in LogSavedException.
			Combo.DataSource = dSet.Tables(NameTable)
			Combo.DisplayMember = dSet.Tables(NameTable).Columns(NameColumnDisplayMember).ColumnName
			Combo.ValueMember = dSet.Tables(NameTable).Columns(NameColumnValueMember).ColumnName
			' SelectedValue is set only when a default value was supplied.
			If SelectedValue IsNot Nothing Then Combo.SelectedValue = SelectedValue
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' When a title type is set, looks up its current stamp in TIPOS_Documentos_Titulos_Sellos and
	''' locks the combo on it, or falls back to the configured default; after that the combo is
	''' always set to SelloEnlace, or SelloVisado for a Normal trámite, and disabled.
	''' </summary>
	Private Sub InicializarSelloDefault()
		Dim oDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Dim iIdSello As Integer
		Dim oCache As CacheBDCliente
		Try
			If m_IdTipoTituloDocumento <> 0 Then
				oCache = New CacheBDCliente
				m_dSetTiposEstadosDocumento = New DataSet
				' Replaces m_dSetTiposEstadosDocumento; the tree keeps whatever it already
				' rendered from the previous DataSet.
				oCache.DameTabla(m_dSetTiposEstadosDocumento, "TIPOS_Documentos_Titulos_Sellos", "Fecha_Final is null And Id_Tipo_Documento_Titulo=" & m_IdTipoTituloDocumento)
				' Rows.Count as a Boolean: only a nonzero count reads the first row's id_sello.
				If m_dSetTiposEstadosDocumento.Tables("TIPOS_Documentos_Titulos_Sellos").Rows.Count Then
					iIdSello = m_dSetTiposEstadosDocumento.Tables("TIPOS_Documentos_Titulos_Sellos").Rows(0)("id_sello")
				End If

				' A stamp id of 0 counts as False and selects the configured default.
				If iIdSello Then
					m_frm.comboTipoSello.SelectedValue = iIdSello
					m_frm.comboTipoSello.Enabled = False
				Else
					m_frm.comboTipoSello.SelectedValue = AppSettings.Get(KEY_ID_SELLO_POR_DEFECTO)
					m_frm.comboTipoSello.Enabled = True
				End If
			Else
				m_frm.comboTipoSello.SelectedValue = AppSettings.Get(KEY_ID_SELLO_POR_DEFECTO)
			End If

			' Whatever the earlier branches chose, this and the next lines decide the final stamp;
			' e.g. a title stamp of 6 still ends as SelloEnlace unless the trámite is Normal.
			m_frm.comboTipoSello.SelectedValue = TiposSelloEnEstampador.SelloEnlace
			If oDoc.DameValorCampoEnDocumento(Me.m_iIdExpediente, Me.m_iIdDocumento, "id_visado_tramite") = tiposTramite.Normal Then
				m_frm.comboTipoSello.SelectedValue = TiposSelloEnEstampador.SelloVisado
			End If

			m_frm.comboTipoSello.Enabled = False

		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			oCache = Nothing
		End Try
	End Sub

	''' <summary>
	''' Builds the text to sign for the given expediente and document and signs it with oCert.
	''' The results come back through sFirma and iIdTransformacion.
	''' </summary>
	Private Sub sObtenerTextoFirmaDeDocumento(ByVal iIdEntidad As Integer, ByVal oAuditValues() As Object, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef iIdTransformacion As Integer, ByRef sFirma As String, ByVal oCert As System.Security.Cryptography.X509Certificates.X509Certificate2)
		Dim sDatosDeFirma As String, sTextoAFirmar As String, sFirmaDigital As String, sRutaTransformacion As String
		Dim sClavePrivada As String
		' Signs with the X509 certificate passed in rather than a server-side private key.
		Dim oPKCS7 As New SolteVan.EvlaRex.Seguridad.CertificadoTORTAFEN
		Dim oSignature As Generic.Security.Signature
		Dim iIdCertificado As Integer
		Dim oDoc As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

		Try
			' Unlike sObtenerFirmaDeDocumento, the filter here uses the parameter ids, formatted
			' for DBCache, and DameInformacionDeFirma gets 0 and an empty key for certificate id
			' and private key.
			Dim oFirma As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
			oSignature = New Generic.Security.Signature
			oDoc = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

			'   Inicializamos la consulta que nos dará la firma del documento
			Dim sFiltroDocumento As String = "id_expediente = " & Database("DBCache").QueryLiteral.FromNumber(iIdExpediente) & " AND id_documento = " & Database("DBCache").QueryLiteral.FromNumber(iIdDocumento)


			'   Obtenemos la firma del coelgiado  
			'   NO HAY CASO ESPECIAL PARA LAS SOCIEDADES 
			oFirma.DameInformacionDeFirma("Documentos", iIdEntidad, sDatosDeFirma, iIdTransformacion, sRutaTransformacion, 0, "", sFiltroDocumento)

			'   Obtenemos el texto a firmar. Para ello 
			'   suministramos el xml y la plantilla de transformación
			'   de manera que obtengamos un texto plano
			'   legible por el usuario.
			sRutaTransformacion = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(RUTA_TRANSFORMACIONES_FIRMA) & "\" & sRutaTransformacion
			' Same template resolution as the other signing methods: configured folder, a
			' backslash, then the relative path from the server.
			sTextoAFirmar = XmlUtils.XSLTransformation(sDatosDeFirma, False, sRutaTransformacion, True)

			' The signature comes back through the ByRef sFirma; iIdTransformacion was set by
			' DameInformacionDeFirma above.
			oPKCS7.FirmarTextoTokenString(sTextoAFirmar, sFirma, oCert)
		Catch exLog As LogSavedException
			Throw exLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

#End Region

End Class
