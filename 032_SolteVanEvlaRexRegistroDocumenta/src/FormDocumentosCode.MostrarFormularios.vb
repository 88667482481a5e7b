' Opens the secondary screens of a document (incidents, economic data, visado, documentary
' structure, file, notices, related documents, safety phases, states, order and incident books,
' phases) and checks whether the modification-type flags have changed. Most methods build the form
' and raise FormShow with it, leaving the display to whoever handles that event. Some attach
' Closed handlers or delegates that refresh menus on m_frm or continue a new-document flow.
' MostrarEstadosDocumento and MuestraFases instead open their form modally and reload data
' afterwards. Errors follow one pattern: a LogSavedException is rethrown as is, and any other
' exception is logged remotely and replaced by a new LogSavedException.
Imports System.Text
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Security
Imports Generic.DataManager
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.UtilityForms
Imports Generic.Resources
Imports SolteVan.EvlaRex
Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports SolteVan.EvlaRex.Arquitectos

Partial Public Class FormDocumentosCode


	''' <summary>
	''' Returns True when the first row of the "Tipos_Modificaciones" table disagrees with the form
	''' controls. Each stored flag is compared with 1 for checked and 0 for unchecked. For example,
	''' a stored modificaciones of 1 with the box cleared gives 1 &lt;&gt; 0, so the result is True.
	''' m_bNuevoModeloTrabajos selects which set of controls is compared.
	''' </summary>
	Private Function CompruebaHuboCambiosEnTiposModificaciones() As Boolean
		Try

			Dim dtFechaEntradaCambiosNuevoCalculo As Date

			' The cutoff comes from the "FechaEntradaNuevoCalculo" app setting. If reading or
			' converting it throws, the literal fallback below is used instead, so the check still
			' runs.
			Try
				dtFechaEntradaCambiosNuevoCalculo = ConfigurationSettings.AppSettings.Item("FechaEntradaNuevoCalculo")
			Catch ex As Exception
				dtFechaEntradaCambiosNuevoCalculo = "01/03/2011"
			End Try


			' In the old model every nested guard must pass before anything is compared. A missing
			' or empty table, or an entry date before the cutoff, falls through to False.
			If Not m_bNuevoModeloTrabajos Then

				If m_dSetDocumento IsNot Nothing Then

					If m_dSetDocumento.Tables("Tipos_Modificaciones") IsNot Nothing Then

						If m_dSetDocumento.Tables("Tipos_Modificaciones").Rows.Count <> 0 Then

							If m_frm.dtPickerFechaEntrada.Value.ToShortDateString() >= dtFechaEntradaCambiosNuevoCalculo Then
								' The sustancial column counts only when it is not DBNull. A null
								' value there never reports a change by itself.
								If m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("modificaciones") <> IIf(m_frm.CheckBoxModificacions.Checked, 1, 0) _
																 Or m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Afectan_Edificacion") <> IIf(m_frm.CheckBoxCambiosEdif.Checked, 1, 0) _
															 Or m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Documentacion_Adicional") <> IIf(m_frm.CheckBoxAdicional.Checked, 1, 0) _
															 Or m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("No_Afectan_Edificacion") <> IIf(m_frm.CheckBoxCambiosNonEdif.Checked, 1, 0) _
															 Or m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("nuevo_documento") <> IIf(m_frm.CheckBoxNuevoDocumento.Checked, 1, 0) _
															  Or (m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("sustancial") IsNot DBNull.Value AndAlso m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("sustancial") <> IIf(m_frm.rbtModificacionesSustanciales.Checked, 1, 0)) Then
									Return True
								End If
							End If
						End If
					End If
				End If

			Else

				' The new model compares the NuevoCalculo controls and the municipal-requirement
				' checkbox. Unlike sustancial above, a DBNull requerido_administracion is itself
				' treated as a change, so such a row always returns True.
				If m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("modificaciones") <> IIf(m_frm.CheckBoxNuevoCalculoModificaciones.Checked, 1, 0) _
																										Or m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Afectan_Edificacion") <> IIf(m_frm.rbtNuevoCalculoModificacionesSustanciales.Checked, 1, 0) _
																										Or m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("No_Afectan_Edificacion") <> IIf(m_frm.rbtNuevoCalculoModificacionesBasicas.Checked, 1, 0) _
																										Or (m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("requerido_administracion") Is DBNull.Value OrElse m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("requerido_administracion") <> IIf(m_frm.CheckBoxRequerimientoMunicipal.Checked, 1, 0)) _
																										Or m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("nuevo_documento") <> IIf(m_frm.checkBoxNuevoCalculoNuevoDocumento.Checked, 1, 0) Then
					Return True

				End If
			End If
			Return False
		Catch ex As LogSavedException
			' The error was already logged, so it is passed up unchanged. Other exceptions below
			' are logged once and wrapped, so callers do not log them again.
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		Finally
		End Try
	End Function

	''' <summary>
	''' Muestra la incidencias
	''' en el ExpedienteNuevo
	''' </summary>
	''' <remarks></remarks>
	Friend Sub MuestraIncidenciasNuevo()
		Try
			' The document code is set after construction rather than passed in the constructor.
			Dim frmLibroIncidencias As New FormIncidenciasDocumentoNuevo(m_iIdExpediente, m_iIdDocumento, Me.TipoFormato, Me.m_iIdTituloDocumento, Me.m_frm.IdDelegacionTramite)
			frmLibroIncidencias.CodigoDocumento = Me.m_sCodigoDocumento
			If Not ComponentesDeServidor.Constantes.TORNERA Then
				If Not m_frm.bEsDocumentoNuevo Then
					' The incidents menu is refreshed on close only for existing documents
					' outside TORNERA.
					AddHandler frmLibroIncidencias.Closed, AddressOf RefrescarMenuIncidencias
				End If
			End If
			' The True argument travels with the form to the FormShow handler. This method does
			' not wait for the form to close.
			RaiseEvent FormShow(frmLibroIncidencias, True)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	''' <summary>
	''' Has the (sender, e) event-handler signature so it can be attached to an event. It opens a
	''' new FormDocumentos for the same file and document ids.
	''' </summary>
	Friend Sub MuestraDocumento(ByVal sender As Object, ByVal e As EventArgs)
		Try
			Dim frmDocumentoEstructura As New FormDocumentos(m_iIdExpediente, m_iIdDocumento)
			RaiseEvent FormShow(frmDocumentoEstructura, True)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	Friend Sub MuestraConceptosEconomicos()
		Try
			' Sets the wait cursor and repaints the menu group and form before the economic-data
			' form is built. Every exit path, including both catch blocks, puts the default cursor
			' back.
			m_frm.Cursor = Cursors.WaitCursor
			m_frm.m_WXPContextMenuGroup.Refresh()
			m_frm.Refresh()


			Dim frmDatosEc As New FormDatosEconomicos(m_iIdExpediente, m_iIdDocumento, m_frm.textBoxExpediente.Text, CInt(m_frm.comboTrabajoDe.SelectedValue), m_frm.TipoFormato, m_frm.EnvioCompleto, m_frm.IdTituloDocumento, Me.IdDelegacionTramite)


			If Not m_frm.bEsDocumentoNuevo Then
				' For an existing document, a message is shown instead of the screen when the
				' economic-concepts menu picture is hidden and the title was not in force on the
				' entry date. Otherwise both Closed handlers refresh the economic-data and
				' administrative-review menus.
				If Not m_frm.WinMenuConceptosEconomicos.PictureVisible AndAlso Utilidades.bCompruebaDocumentoNoVigenteEnSuFechadeAlta(CInt(m_frm.comboTitulo.SelectedValue), m_frm.dtPickerFechaEntrada.Value) Then
					m_frm.Cursor = Cursors.Default
					WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoObsoletoDebeRetenerse"))
					m_frm.Refresh()
				Else
					AddHandler frmDatosEc.Closed, AddressOf m_frm.RefrescarMenuDatosEconomicos
					AddHandler frmDatosEc.Closed, AddressOf m_frm.RefrescarMenuRevisionAdm
					RaiseEvent FormShow(frmDatosEc, True)
					m_frm.Cursor = Cursors.Default
				End If
			Else
				'En caso de documento nuevo
				m_frm.Refresh()

				' Both modes set the same before-close action. Only TORNERA also
				' opens the document structure when the screen finishes.
				If ComponentesDeServidor.Constantes.TORNERA Then
					frmDatosEc.BeforeCloseActionDelegate = AddressOf m_frm.EditandoDatosEconomicosNuevoDocumento
					frmDatosEc.FinalizingDelegate = AddressOf MostrarEstructuraDocumental
				Else
					frmDatosEc.BeforeCloseActionDelegate = AddressOf m_frm.EditandoDatosEconomicosNuevoDocumento
				End If

				' For a new document, closing the screen goes to
				' CerrarAltaDatosEconomicosNuevoDocumento. bEditandoEstDocNuevoDocumento is set to
				' True before the screen is shown.
				AddHandler frmDatosEc.Closed, AddressOf m_frm.CerrarAltaDatosEconomicosNuevoDocumento
				m_frm.bEditandoEstDocNuevoDocumento = True
				RaiseEvent FormShow(frmDatosEc, True)
				m_frm.Cursor = Cursors.Default
			End If

		Catch ex As LogSavedException
			m_frm.Cursor = Cursors.Default
			Throw ex
		Catch ex As Exception
			m_frm.Cursor = Cursors.Default
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	''' <summary>
	''' Which screen opens depends on the format. For a physical document,
	''' Utilidades.MostrarPantallaVisado decides whether the visado form opens. If it does not, only
	''' title id 124 opens the orders book, and otherwise nothing is shown. For an electronic
	''' document, an empty visador user opens the documentary structure instead. Any other format
	''' shows nothing. The visado menu is refreshed on close only for existing documents.
	''' </summary>
	Friend Sub MenuVisar()
		Dim documentoAPIGD As Documento = Nothing
		Try
			If m_frm.TipoFormato = ComponentesDeServidor.Constantes.TiposFormatos.Fisico Then
				documentoAPIGD = New Documento()

				If Utilidades.MostrarPantallaVisado(m_iIdExpediente, m_iIdDocumento, m_frm.IdTituloDocumento) Then
					Dim frmVisado As New FormVisado(m_iIdExpediente, m_iIdDocumento, m_sCodigoDocumento, True, m_frm.TipoFormato, m_frm.IdTituloDocumento, m_frm.IdDelegacionTramite)
					If Not m_frm.bEsDocumentoNuevo Then
						AddHandler frmVisado.Closed, AddressOf RefrescarMenuVisar
					End If
					RaiseEvent FormShow(frmVisado, True)
				Else
					If m_iIdTituloDocumento = 124 Then
						MenuVerEditarOrdenes()
					End If
				End If

			ElseIf m_frm.TipoFormato = ComponentesDeServidor.Constantes.TiposFormatos.Electronico Then
				If m_frm.TextBoxUsuarioVisador.Text.Trim() = "" Then
					' This structure form is built from the file id alone, unlike
					' MostrarEstructuraDocumental, which also passes the document id.
					Dim frmAE As New SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumental(m_iIdExpediente)
					RaiseEvent FormShow(frmAE, True)
				Else
					Dim frmVisado As New FormVisado(m_iIdExpediente, m_iIdDocumento, m_sCodigoDocumento, True, m_frm.TipoFormato, m_frm.IdTituloDocumento, m_frm.IdDelegacionTramite)
					If Not m_frm.bEsDocumentoNuevo Then
						AddHandler frmVisado.Closed, AddressOf RefrescarMenuVisar
					End If
					RaiseEvent FormShow(frmVisado, True)
				End If
			End If
		Catch ex As Generic.Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			documentoAPIGD = Nothing
		End Try
	End Sub

	''' <summary>
	''' Puts the visado date into edit mode unless the document is already stored; in that case only
	''' an error is shown. Without gestor documental permission, the picker is kept in View mode and
	''' hidden.
	''' </summary>
	Friend Sub CambioFechaVisado()
		Try
			If m_bDocumentoAlmacenado Then
				WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorEdicionDocYaAlmacenado"))
			Else
				If m_frm.bPermisosGestorDocumental Then
					m_frm.gridAtributos.EnableAddNew = False
					m_frm.panelbotones.Enabled = True
					m_frm.ButtonCancelar.Enabled = True
					m_frm.ButtonGuardar.Enabled = True
					m_frm.dtFechaVisado.Focus()
					m_frm.dtFechaVisado.ChangeDisplayMode(DisplayModes.Edit)
					' The label reads "-" when there is no visado date yet, so the picker starts
					' at the current date and time.
					If m_frm.labelMuestraFechaVisado.Text = "-" Then
						m_frm.dtFechaVisado.Value = Date.Now
					End If
					m_frm.dtFechaVisado.Visible = True
					m_frm.dtFechaVisado.BringToFront()

					' se inhabilitan menues de titulo
					m_frm.m_oWCMEditarDatos.Enabled = False
					If m_frm.m_oWCMEditarTitulo IsNot Nothing Then m_frm.m_oWCMEditarTitulo.Enabled = False

				Else
					m_frm.dtFechaVisado.ChangeDisplayMode(DisplayModes.View)
					m_frm.dtFechaVisado.Visible = False
				End If
				' Runs in both permission branches. Focus moves to comboTratamiento between
				' SuspendLayout and ResumeLayout(True), so layout is recalculated once after all
				' the control changes above.
				m_frm.SuspendLayout()
				m_frm.comboTratamiento.Focus()
				m_frm.ResumeLayout(True)

			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub


	''' <summary>
	''' Also used as the FinalizingDelegate of the economic-data screen in TORNERA mode. The Tag is
	''' always set to the document id as a string before the form is shown.
	''' </summary>
	Friend Sub MostrarEstructuraDocumental()
		Try
			Dim frmDocumentoEstructura As New FormEstructuraDocumental(m_iIdExpediente, m_iIdDocumento)
			If Not m_frm.bEsDocumentoNuevo Then
			Else
				' Close callbacks for a new document are wired only in TORNERA mode.
				If ComponentesDeServidor.Constantes.TORNERA Then
					frmDocumentoEstructura.BeforeCloseActionDelegate = AddressOf m_frm.EditandoEstrDocNuevoDocumento
					AddHandler frmDocumentoEstructura.Closed, AddressOf m_frm.CerrarAltaEstructuraDocumentalNuevoDocumento
					frmDocumentoEstructura.Tag = m_iIdDocumento.ToString()
					m_frm.bEditandoEstDocNuevoDocumento = True
				End If
			End If

			' ID de documento
			frmDocumentoEstructura.Tag = m_iIdDocumento.ToString()

			RaiseEvent FormShow(frmDocumentoEstructura, True)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	Friend Sub MostrarExpediente()
		Try
			Dim frmExpEst As New FormExpediente(m_iIdExpediente)
			RaiseEvent FormShow(frmExpEst, True)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	Friend Sub GestionarAvisosRenuncias()
		Try
			' Opens manual notices for all series (ETipoSerie.Todas), with Otros as the receiver
			' type, carrying the file code, format, title and delegation.
			Dim avisos As New SolteVan.EvlaRex.Avisos.FormAvisosManuales(m_frm.textBoxExpediente.Text, m_iIdExpediente, m_iIdDocumento, ComponentesDeServidor.Constantes.ETipoSerie.Todas, ComponentesDeServidor.Constantes.EReceptoresAvisosManuales.Otros, m_frm.TipoFormato, m_frm.IdTituloDocumento, m_frm.IdDelegacionTramite)
			RaiseEvent FormShow(avisos, True)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	Friend Sub MostrarDocumentosRelacionados()
		Try
			Dim frmDocRelacionados As New FormDocumentosRelacionados(m_iIdExpediente, m_iIdDocumento)
			RaiseEvent FormShow(frmDocRelacionados, True)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	''' <summary>
	''' Nueva Fase Seguridad y Salud
	''' </summary>
	Friend Sub MenuNuevaFaseESS()
		Try
			' Copies header data from m_frm into the new-phase form. Before showing it, the
			' work-type combo switches to View mode and m_bTipoTrabajoYahaSidoSeleccionado is set
			' to True.
			Dim frmNuevaFaseESS As New FormFaseSeguridadySalud(Me.IdExpediente, m_iIdDocumento)
			frmNuevaFaseESS.CodigoExpediente = m_frm.textBoxExpediente.Text
			frmNuevaFaseESS.NombreDocumento = m_frm.comboTitulo.Text
			frmNuevaFaseESS.FechaEntrada = m_frm.dtPickerFechaEntrada.Value
			frmNuevaFaseESS.FechaVisado = m_frm.labelMuestraFechaVisado.Text
			m_frm.comboTrabajoDe.ChangeDisplayMode(DisplayModes.View)
			m_bTipoTrabajoYahaSidoSeleccionado = True
			RaiseEvent FormShow(frmNuevaFaseESS, True)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	''' <summary>
	''' Muestra la pantalla de las fases de Seguridad y Salud
	''' </summary>
	Friend Sub MenuMostrarFasesESS()
		Try
			' Receives the same header data as the new-phase form, plus the folder name.
			Dim frmFasesESS As New FormFasesESS(Me.IdExpediente, m_iIdDocumento)
			frmFasesESS.CodigoExpediente = m_frm.textBoxExpediente.Text
			frmFasesESS.NombreDocumento = m_frm.comboTitulo.Text
			frmFasesESS.FechaEntrada = m_frm.dtPickerFechaEntrada.Value
			frmFasesESS.FechaVisado = m_frm.labelMuestraFechaVisado.Text
			frmFasesESS.NombreCarpeta = m_frm.comboCarpeta.Text

			RaiseEvent FormShow(frmFasesESS, True)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	''' <summary>
	''' Unlike most methods here, the form is shown modally, disposed, and then the state progress
	''' is reloaded under a wait cursor. Errors are shown to the user rather than rethrown; a
	''' LogSavedException shows its message with the default error.
	''' </summary>
	Friend Sub MostrarEstadosDocumento()
		Try
			Dim objFrmEstadoDocumento As New FormEstadosDocumento(m_iIdExpediente, m_iIdDocumento)
			objFrmEstadoDocumento.ShowDialog()
			objFrmEstadoDocumento.Dispose()
			m_frm.Refresh()
			m_frm.Cursor = Cursors.WaitCursor
			RecargarProgressEstados()
			m_frm.Cursor = Cursors.Default
		Catch ex As Generic.Log.LogSavedException
			m_frm.Cursor = Cursors.Default
			WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
		Catch ex As Exception
			m_frm.Cursor = Cursors.Default
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	Friend Sub MenuVerEditarOrdenes()
		Try
			' Spaces are stripped from the file code before it is passed, so "AB 12" becomes
			' "AB12".
			Dim frmLibroOrdenesNuevo As New FormLibroDeOrdenesNuevo(m_iIdExpediente, m_iIdDocumento, _
															  Replace(m_frm.textBoxExpediente.Text, " ", ""))
			RaiseEvent FormShow(frmLibroOrdenesNuevo, True)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	Friend Sub MenuVerEditarincidencias()
		Try
			' The file code is stripped of spaces in the same way as for the orders book.
			Dim frmLibroIncidenciasNuevo As New FormLibroDeIncidenciasNuevo(m_iIdExpediente, m_iIdDocumento, Replace(m_frm.textBoxExpediente.Text, " ", ""))
			RaiseEvent FormShow(frmLibroIncidenciasNuevo, True)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	Friend Sub MuestraFases()
		'FASES
		Try
			' Shown modally after its language is set from ResourcesPool.Manager. Once it closes
			' and is disposed, RecargarFasesDocumento reloads the phases. Unlike
			' MostrarEstadosDocumento, errors are rethrown.
			Dim frmFases As New FormDocumentosFases(m_iIdExpediente, m_iIdDocumento)
			frmFases.ChangeLanguage(ResourcesPool.Manager)
			frmFases.ShowDialog()
			frmFases.Dispose()
			RecargarFasesDocumento()
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

End Class
