' Code behind the main MDI form that opens document forms from the file explorer tree and applies
' the user's colors and icons. The two tree handlers read attributes of the clicked node and pass
' them to a form shown through MostrarFormulario. The economic-data handler sends some documents
' to the document view instead. ChangeColor recolors the shell and the active tab's form, and is
' hooked to the color dialog's Aceptar event. Unexpected errors are logged remotely and rethrown
' as LogSavedException, which is passed up unchanged.
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.EvlaRex
Imports Gui.Forms
Imports SolteVan.EvlaRex.RegistroDocumental
Imports Generic.Log.Client
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Resources
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa.Avisos
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Log
Imports Generic.ServiceComponents
Imports CINO = SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes

Partial Public Class MDICode

#Region "Métodos privados"

	''' <summary>
	''' Opens the economic concepts form for the document in the node. When the document is flagged
	''' obsolete, it opens the document itself instead.
	''' </summary>
	Private Sub TreeWiewIrADatosEconomicos_Click(ByVal tNode As TreeNode)
		Try
			m_frmMeMDI.Cursor = Cursors.WaitCursor
			Dim iCodigoInterno As Integer = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.CODIGO_INTERNO)
			Dim bCodigoPropiedadIntelectual As Byte = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.CODIGO_PROPIEDAD_INTELECTUAL)
			Dim tfFormatoProyecto As TiposFormatos = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.FORMATO)
			Dim ttTipodeTrabajo As TiposTrabajos = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.TIPO_DE_TRABAJO)
			Dim iCodigoSubFormato As Integer
			' CODIGO_SUB_FORMATO may be DBNull; in that case iCodigoSubFormato keeps the Integer
			' default of 0, and that 0 is what reaches the obsolescence check and the form.
			If m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.CODIGO_SUB_FORMATO) IsNot DBNull.Value Then
				iCodigoSubFormato = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.CODIGO_SUB_FORMATO)
			End If
			Dim dodTipodeVisado As Byte = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.VISADO)
			Dim sDescripcion As String = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.DESCRIPCION)
			Dim iCodigoCentro As Integer = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.CODIGO_CENTRO)
			Dim dtFechadeAlta As Date = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.FECHADEALTA)
			Dim iPropietario As Integer = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.PROPIETARIO)
			' All three parts must hold: a negative owner, a visado byte of 0, and a true result
			' from the Utilidades check on subformat and registration date. For example, owner -1
			' with visado 0 redirects, while owner 5 always opens the economic form.
			If iPropietario < 0 And dodTipodeVisado = 0 AndAlso Utilidades.bCompruebaDocumentoNoVigenteEnSuFechadeAlta(iCodigoSubFormato, dtFechadeAlta) Then
				WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoObsoletoDebeEditar"))
				' Repaints the MDI form after the message box closes and before the document view
				' is opened.
				m_frmMeMDI.Refresh()
				TreeWiewIrADocumento_Click(tNode)
			Else
				' The third argument joins description and intellectual-property code with a
				' comma, so "Plano" with code 3 gives "Plano,3". The code is also passed on its
				' own.
				Dim tFrmDatosEconomicosProy As RegistroDocumental.FormConceptosEconomicos = New RegistroDocumental.FormConceptosEconomicos(iCodigoInterno, bCodigoPropiedadIntelectual, sDescripcion & "," & bCodigoPropiedadIntelectual, ttTipodeTrabajo, tfFormatoProyecto, dodTipodeVisado, iCodigoSubFormato, iCodigoCentro)
				MostrarFormulario(tFrmDatosEconomicosProy, True)
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			' Runs on success and on every exception path, so the wait cursor never stays on.
			m_frmMeMDI.Cursor = Cursors.Default
		End Try
	End Sub

	''' <summary>
	''' Opens the incidents form for the node's document, using the same "description,code" label as
	''' the economic-data handler.
	''' </summary>
	Private Sub TreeWiewIrAIncidencias_Click(ByVal tNode As TreeNode)
		Try
			m_frmMeMDI.Cursor = Cursors.WaitCursor
			Dim iCodigoInterno As Integer = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.CODIGO_INTERNO)
			' Unlike the economic-data handler, the property code is read as Integer here, not
			' Byte.
			Dim bCodigoPropiedadIntelectual As Integer = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.CODIGO_PROPIEDAD_INTELECTUAL)
			Dim tfFormatoProyecto As TiposFormatos = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.FORMATO)
			Dim sCodigoDocumento As String = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.DESCRIPCION) & "," & bCodigoPropiedadIntelectual.ToString
			Dim iCodigoSubFormato As Integer
			If m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.CODIGO_SUB_FORMATO) IsNot DBNull.Value Then
				iCodigoSubFormato = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.CODIGO_SUB_FORMATO)
			End If
			Dim iCodigoCentro As Integer = m_frmMeMDI.UcExploradorExpedientes1.ObtenerValorAtributoEnNodo(tNode, CINO.TipoAtributos.CODIGO_CENTRO)
			Dim tFrmIncidenciasDocumentoNuevo As RegistroDocumental.FormIncidenciasDocumentoNuevo = New RegistroDocumental.FormIncidenciasDocumentoNuevo(iCodigoInterno, bCodigoPropiedadIntelectual, tfFormatoProyecto, iCodigoSubFormato, iCodigoCentro)
			' Set after construction and before the form is shown, because the constructor does
			' not take the label.
			tFrmIncidenciasDocumentoNuevo.CodigoDocumento = sCodigoDocumento
			MostrarFormulario(tFrmIncidenciasDocumentoNuevo, True)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			m_frmMeMDI.Cursor = Cursors.Default
		End Try
	End Sub

	''' <summary>
	''' Recolors the shell controls, the context menu and the main menu. It then recolors the
	''' selected tab's form, which spreads the change to its own controls. Layout is suspended while
	''' the shell controls change.
	''' </summary>
	Friend Sub ChangeColor()
		Try
			m_frmMeMDI.SuspendLayout()
			Dim C As Control
			'Cambiamos el color de los controles del formulario que no son formularios
			Dim controlEnumerator As IEnumerator = m_frmMeMDI.Controls.GetEnumerator
			While controlEnumerator.MoveNext()
				C = CType(controlEnumerator.Current, Control)
				' WinForm children are skipped here; only the selected tab's form is recolored,
				' further down.
				If TypeOf C Is IColorChanged AndAlso Not TypeOf C Is WinForm Then
					CType(C, IColorChanged).ChangeColor()
				End If
			End While
			'Cambiamos el color del menu Contextual
			If TypeOf m_frmMeMDI.ContextMenu Is WinContextMenu Then
				CType(m_frmMeMDI.ContextMenu, WinContextMenu).ChangeColor()
			End If
			For i As Integer = 0 To m_frmMeMDI.MenuPrincipal.MenuItems.Count - 1
				' Each top-level menu item is cast to WinMenuItem. An item of another type throws,
				' and that error is logged and rethrown as LogSavedException.
				CType(m_frmMeMDI.MenuPrincipal.MenuItems(i), WinMenuItem).ChangeColor()
			Next
			m_frmMeMDI.ResumeLayout(True)
			'Cambiamos el color del formulario activo (Para que envie un mensaje a todos los controles dentro de el)
			If m_frmMeMDI.tabctlpestanias.TabPages.Count > 0 Then
				CType(m_frmMeMDI.tabctlpestanias.SelectedTab, WinTabPage).FormToShow.ChangeColor()
				m_frmMeMDI.ResumeLayout(True)
			End If
			' Both sides pass through RGBToColorString, so the comparison is made on normalized
			' text. A match with no open tabs hides the context menu group and shows the
			' placeholder image. Any other case only hides the image; the group is not shown again
			' here.
			If Utilities.RGBToColorString(m_frmMeMDI.panelMenuContextual.BackColor) = Utilities.RGBToColorString(Utilities.ColorStringToRGB("162,183, 201")) _
			AndAlso m_frmMeMDI.tabctlpestanias.TabPages.Count = 0 Then
				m_frmMeMDI.GrupoMenusContextuales.Hide()
				m_frmMeMDI.imgNoMenuContextual.Visible = True
			Else
				m_frmMeMDI.imgNoMenuContextual.Visible = False
			End If
			m_frmMeMDI.WinPanelSeparadorToolbar.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorSeparadorToolBarSolapas)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Shows the user color dialog modally, already localized and colored. Errors are shown to the
	''' user rather than passed up.
	''' </summary>
	Friend Sub MenuHerramientasColoresUsuario()
		Try
			Dim nFrmColoresUsuario As FormColoresUsuario = New FormColoresUsuario
			nFrmColoresUsuario.ChangeLanguage(ResourcesPool.Manager)
			nFrmColoresUsuario.Changecolor()
			' The dialog is shortened to 420 when not in TORNERA and the user lacks the
			' configuration permission.
			If Not Constantes.TORNERA AndAlso Not PermisosUsuario.TienePermisosPara(Funcionalidades.CAMBIAR_CONFIGURACION) Then nFrmColoresUsuario.Height = 420
			' Accepting the dialog raises Aceptar, which runs ChangeColor on this form.
			AddHandler nFrmColoresUsuario.Aceptar, AddressOf ChangeColor
			nFrmColoresUsuario.ShowDialog()
			' ShowDialog does not dispose the form when it closes, so it is disposed here.
			nFrmColoresUsuario.Dispose()
		Catch ex As Generic.Log.LogSavedException
			' This exception was already logged, so only its message is shown.
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextErrCambiarIdioma"))
		End Try

	End Sub

	''' <summary>
	''' Refills the shared document icon list. The position of each image is the index callers use.
	''' </summary>
	Friend Sub InicializarImageList()
		Try
			Dim tImageList As ImageList = m_frmMeMDI.ImageListIconos
			' Clearing before setting ImageSize leaves the list empty, so the nine additions below
			' take indices 0 to 8 in order.
			tImageList.Images.Clear()
			tImageList.ImageSize = New Size(16, 16)
			' Esta colección tiene que ir de acuerdo a lo que indique la clase EstadosProyecto en SolteVan.Component
			m_frmMeMDI.ImageListIconos.Images.Add(ResourcesPool.GetBitmap("imgIconoDocumentoNoEditable"))
			m_frmMeMDI.ImageListIconos.Images.Add(ResourcesPool.GetBitmap("imgIconoDocumentoEditable"))
			m_frmMeMDI.ImageListIconos.Images.Add(ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoBmp"))
			m_frmMeMDI.ImageListIconos.Images.Add(ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioAbiertoBmp"))
			m_frmMeMDI.ImageListIconos.Images.Add(ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioCerradoBmp"))
			m_frmMeMDI.ImageListIconos.Images.Add(ResourcesPool.GetBitmap("imgIconoDocumentoVisadoBmp"))
			m_frmMeMDI.ImageListIconos.Images.Add(ResourcesPool.GetBitmap("imgIconoDocumentoPreparadoParaRetirarBmp"))
			m_frmMeMDI.ImageListIconos.Images.Add(ResourcesPool.GetBitmap("imgIconoDocumentoRetiradoBmp"))
			m_frmMeMDI.ImageListIconos.Images.Add(ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoEnvioCerradoBmp"))

			' ImageList is a reference type, so ImagesLists shares this same instance, including
			' any later changes made through the form.
			ImagesLists.ImageListDocumentos = m_frmMeMDI.ImageListIconos
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

#End Region

End Class
