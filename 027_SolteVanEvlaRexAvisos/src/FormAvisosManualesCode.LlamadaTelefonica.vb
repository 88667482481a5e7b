' Lets a user generate a notarial phone-call notice for the current file and document, reload the
' form afterwards, and open a stored notice from the history list. GenerarLlamadatelefonica reads
' the series and entity from the form's combos, asks for a template when needed, creates the
' notice through GestorAvisos and then calls Refrescar. Refrescar sets which entity combo is
' visible for the receptor type, refills it, reloads the notices and applies delegation
' permissions. The double-click handler reads the row in m_dSetAvisosHistorico whose position
' matches the selected history item. Unexpected errors are logged remotely and rethrown as
' LogSavedException.
#Region "Imports"
Option Strict On
Option Explicit On

Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex

Imports System.Data
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor.Generales
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Notariado
Imports SolteVan.ComponentesDeServidor.GestionColegial
Imports SolteVan.ComponentesDeServidor.Administracion
Imports SolteVan.ComponentesDeServidor.Economicos
Imports SolteVan.ComponentesDeServidor.BurofaxCorreos
Imports SolteVan.ComponentesDeServidor.Sistema
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.GestionColegial
Imports SolteVan.EvlaRex.Arquitectos
Imports System.Windows.Forms
#End Region

Partial Public Class FormAvisosManualesCode

	Friend Sub GenerarLlamadatelefonica()
		Dim oGestorAvisos As GestorAvisos = Nothing
		Try
			Dim dsPlantillas As New DataSet()
			Dim iPlantilla As Integer

			m_frmMeFormAvisosManuales.EnumSerieAviso = CType(-1, SolteVan.ComponentesDeServidor.Constantes.ETipoSerie)

			'Obtenemos la serie del aviso
			If m_frmMeFormAvisosManuales.comboEntidad.Visible Then
				' The two combo blocks run in sequence, so if both are visible the encargante
				' combo's series replaces the colegiado one.
				If m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue IsNot Nothing Then
					m_frmMeFormAvisosManuales.EnumSerieAviso = CType(CType(m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue, Integer), SolteVan.ComponentesDeServidor.Constantes.ETipoSerie)
					' Only Licencia_apertura and Obra_civil series require the document to be in
					' the Tramitado state; if it is not, the series goes back to -1 and no notice
					' is created.
					If m_frmMeFormAvisosManuales.EnumSerieAviso = SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.Licencia_apertura Or m_frmMeFormAvisosManuales.EnumSerieAviso = SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.Obra_civil Then
						Dim oDocumento As New Documento
						If Not oDocumento.ComprobarEstados(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Tramitado) Then
							WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoTramitado"))
							m_frmMeFormAvisosManuales.EnumSerieAviso = CType(-1, SolteVan.ComponentesDeServidor.Constantes.ETipoSerie)
						End If
					End If
				Else
					WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionarSerie"))
				End If
			End If
			If m_frmMeFormAvisosManuales.ComboEntidadEncargante.Visible Then
				If m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.SelectedValue IsNot Nothing Then
					m_frmMeFormAvisosManuales.EnumSerieAviso = CType(CType(m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.SelectedValue, Integer), SolteVan.ComponentesDeServidor.Constantes.ETipoSerie)
					If m_frmMeFormAvisosManuales.EnumSerieAviso = SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.Licencia_apertura Or m_frmMeFormAvisosManuales.EnumSerieAviso = SolteVan.ComponentesDeServidor.Constantes.ETipoSerie.Obra_civil Then
						Dim oDocumento As New Documento
						If Not oDocumento.ComprobarEstados(m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Tramitado) Then
							WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoTramitado"))
							m_frmMeFormAvisosManuales.EnumSerieAviso = CType(-1, SolteVan.ComponentesDeServidor.Constantes.ETipoSerie)
						End If
					End If
				Else
					WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionarSerie"))
				End If
			End If

			Dim bAltaPeticion As Boolean
			' The entity check always uses comboEntidad's text, whichever combo is visible; a
			' blank text or the -1 series stops the whole generation.
			If m_frmMeFormAvisosManuales.comboEntidad.Text.Trim() = "" OrElse m_frmMeFormAvisosManuales.EnumSerieAviso = CType(-1, SolteVan.ComponentesDeServidor.Constantes.ETipoSerie) Then
				bAltaPeticion = False
			Else
				bAltaPeticion = True
			End If

			If bAltaPeticion = True Then

				' The first table of the returned set holds the templates for the chosen series;
				' its row count decides how the template is picked below.
				dsPlantillas = CargarTablaDeTipos(CType(2, Integer), CType(CType(m_frmMeFormAvisosManuales.EnumSerieAviso, Integer), Integer), 1, 2)		'Telefono Notarial

				Dim frmSeleccionarTipoPlantilla As FormTipoPlantilla
				frmSeleccionarTipoPlantilla = New FormTipoPlantilla(dsPlantillas)
				frmSeleccionarTipoPlantilla.StartPosition = FormStartPosition.CenterParent
				frmSeleccionarTipoPlantilla.ApplyStyle(Constantes.oEstilo)
				frmSeleccionarTipoPlantilla.ChangeLanguage(ResourcesPool.Manager)

				' With several rows the user chooses and cancelling gives -2, which matches
				' neither later branch and so does nothing silently. One row takes its first
				' column as the template id. No rows gives -1, which shows the "not available"
				' message.
				If dsPlantillas.Tables(0).Rows.Count > 1 Then
					If frmSeleccionarTipoPlantilla.ShowDialog = Windows.Forms.DialogResult.OK Then
						iPlantilla = frmSeleccionarTipoPlantilla.iPlantilla
					Else
						iPlantilla = -2
					End If
				ElseIf dsPlantillas.Tables(0).Rows.Count = 1 Then
					iPlantilla = CInt(dsPlantillas.Tables(0).Rows(0)(0))
				ElseIf dsPlantillas.Tables(0).Rows.Count = 0 Then
					iPlantilla = -1
				End If
				' The dialog is disposed on every path, including when it was never shown.
				frmSeleccionarTipoPlantilla.Dispose()

				If iPlantilla > 0 Then
					' Both DataSets are replaced with empty ones just before generating; Refrescar
					' then reloads the form.
					oGestorAvisos = New GestorAvisos()
					m_dSetAvisosPendientes = New DataSet
					m_dSetAvisosHistorico = New DataSet

					Dim Entidad As String = m_frmMeFormAvisosManuales.comboEntidad.Text.Trim()
					' The notice is created for iEntidad on the notarial phone-call channel in
					' HTML format, using the series and template chosen above.
					oGestorAvisos.GeneraAvisoCanal(iEntidad, m_frmMeFormAvisosManuales.Id_Expediente, m_frmMeFormAvisosManuales.Id_Documento, SolteVan.ComponentesDeServidor.Constantes.ETipoCanal.Llamada_telefonica_notarial, SolteVan.ComponentesDeServidor.Constantes.ETipoFormatoAviso.Html, m_frmMeFormAvisosManuales.EnumSerieAviso, iPlantilla, EstadoDeUsuario.UsuarioConectado)

					Refrescar()
				ElseIf iPlantilla = -1 Then
					Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
				End If
			End If

		Catch oBusinessException As BusinessException
			Throw oBusinessException
		Catch oLogSavedException As LogSavedException
			Throw oLogSavedException
		Catch ex As Exception
			' BusinessException and LogSavedException pass through unchanged. Any other error is
			' logged first and then replaced, so callers only see already-logged exceptions.
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		Finally
			If Not oGestorAvisos Is Nothing Then oGestorAvisos = Nothing
		End Try
	End Sub

	Friend Sub Refrescar()

		Try

			' The wait cursor is reset after the normal path and again in Finally, so an exception
			' cannot leave it stuck.
			m_frmMeFormAvisosManuales.Cursor = Cursors.WaitCursor

			iEntidadSeleccionada = 0


			' m_bLoad stays False while the combos are refilled and becomes True before
			' CargarAvisos runs.
			m_frmMeFormAvisosManuales.m_bLoad = False

			Select Case m_frmMeFormAvisosManuales.ETipoReceptor
				Case SolteVan.ComponentesDeServidor.Constantes.EReceptoresAvisosManuales.Colegiados
					m_frmMeFormAvisosManuales.comboEntidad.Visible = True
					m_frmMeFormAvisosManuales.ComboEntidadEncargante.Visible = False
					Me.CargarComboEntidadesColegiados(Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento)
				Case SolteVan.ComponentesDeServidor.Constantes.EReceptoresAvisosManuales.Encargantes
					m_frmMeFormAvisosManuales.comboEntidad.Visible = False
					m_frmMeFormAvisosManuales.ComboEntidadEncargante.Visible = True
					Me.CargarComboEntidadesEncargantes(Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento)
				' For other receptor types, a positive Id_Documento hides both combos and clears
				' the DataSets. Id_Documento = 0 shows only the colegiado combo and hides the
				' history checkbox. A negative value matches neither branch and leaves visibility
				' as it was.
				Case Else
					If m_frmMeFormAvisosManuales.Id_Documento > 0 Then
						m_frmMeFormAvisosManuales.comboEntidad.Visible = False
						m_frmMeFormAvisosManuales.ComboEntidadEncargante.Visible = False
						LimpiarDataSets()
					End If

					If m_frmMeFormAvisosManuales.Id_Documento = 0 Then
						m_frmMeFormAvisosManuales.comboEntidad.Visible = True
						m_frmMeFormAvisosManuales.ComboEntidadEncargante.Visible = False
						m_frmMeFormAvisosManuales.WinCheckBoxHistorico.Visible = False
						Me.CargarComboEntidadesColegiados(Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento)
					End If
			End Select

			m_frmMeFormAvisosManuales.m_bLoad = True

			Me.CargarAvisos()

			' The read-only check is skipped when TORNERA is set. Once the flag
			' becomes True, this method never sets it back to False.
			If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
				' Permission is checked against the delegation handling the procedure.
				' ControlesModoConsultaDelegacion runs before the flag is set.
				If Not PermisosUsuario.TienePermisosEdicionDelegacion(m_frmMeFormAvisosManuales.m_iIdDelegacionTramite) Then
					ControlesModoConsultaDelegacion()
					m_bModoConsultaDelegacion = True
				End If
			End If

			m_frmMeFormAvisosManuales.Cursor = Cursors.Default

		Catch oLogSavedException As LogSavedException
			Throw oLogSavedException
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		Finally
			m_frmMeFormAvisosManuales.Cursor = Cursors.Default
		End Try

	End Sub

	Friend Sub ListViewHistorico_ItemDblClick()
		Try
			' The selected item's index is used directly as a row index into Tables(0), so the
			' list must show those rows in the same order. At least one item must be selected, or
			' the code throws an exception that is logged and rethrown.
			If Not m_dSetAvisosHistorico Is Nothing AndAlso m_dSetAvisosHistorico.Tables(0) IsNot Nothing Then

				' Column positions used: 0 notice id, 4 text, 5 destination, 6 recipient, 7 email,
				' 12 subject.
				Dim iAviso As Integer = CType(m_dSetAvisosHistorico.Tables(0).Rows(m_frmMeFormAvisosManuales.ListViewHistorico.SelectedItems(0).Index)(0), Integer)
				Dim sDestinatario As String = CType(m_dSetAvisosHistorico.Tables(0).Rows(m_frmMeFormAvisosManuales.ListViewHistorico.SelectedItems(0).Index)(6), String)
				Dim sEmail As String = CType(m_dSetAvisosHistorico.Tables(0).Rows(m_frmMeFormAvisosManuales.ListViewHistorico.SelectedItems(0).Index)(7), String)

				Dim sDestino As String = CType(m_dSetAvisosHistorico.Tables(0).Rows(m_frmMeFormAvisosManuales.ListViewHistorico.SelectedItems(0).Index)(5), String)

				Dim sTextoAviso As String = CType(m_dSetAvisosHistorico.Tables(0).Rows(m_frmMeFormAvisosManuales.ListViewHistorico.SelectedItems(0).Index)(4), String)

				Dim sAsunto As String = CType(m_dSetAvisosHistorico.Tables(0).Rows(m_frmMeFormAvisosManuales.ListViewHistorico.SelectedItems(0).Index)(12), String)

				Dim frmDetalleAviso As FormConfirmacionAvisado
				' Text beginning with the RTF header and plain text build the form the same way:
				' no template, both flags False, plus the stored text and subject.
				If sTextoAviso.Length >= 7 AndAlso sTextoAviso.Substring(0, 7) = "{\rtf1\" Then
					frmDetalleAviso = New FormConfirmacionAvisado(iAviso, sDestinatario, sEmail, sDestino, PlantillaAvisos.SinPlantilla, sTextoAviso, False, False, sAsunto)
				Else
					frmDetalleAviso = New FormConfirmacionAvisado(iAviso, sDestinatario, sEmail, sDestino, PlantillaAvisos.SinPlantilla, sTextoAviso, False, False, sAsunto)
				End If

				' The detail form is not shown here; it is passed out through FormShow with False
				' for the handler to display.
				RaiseEvent FormShow(frmDetalleAviso, False)
			End If
		Catch oLogSavedException As LogSavedException
			Throw oLogSavedException
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try

	End Sub
End Class
