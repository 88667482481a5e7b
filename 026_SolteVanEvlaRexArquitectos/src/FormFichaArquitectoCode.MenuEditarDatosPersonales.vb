' Menu handlers for the architect record form; each one opens an editor, a dialog or a viewer for
' one part of the member's data, or switches the form into edit mode. All of them work through
' m_frmMeFormFichaArquitecto, reading IdEntidad and IdColegiado from it and updating its controls
' and menu items. Most editors first require IdEntidad to be set, keep the matching menu item
' checked while the dialog is open, and some then reload the form through
' FormFichaArquitecto_Load. Every method passes Log.LogSavedException through unchanged and turns
' any other exception into a fresh LogSavedException after saving it to the remote log, so each
' error is logged once before it reaches the caller.
Option Strict Off

Imports Generic
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.UtilityForms
Imports System.IO

Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Entidades


Partial Public Class FormFichaArquitectoCode

#Region "Privadas"
#End Region

	''' <summary>
	''' Shows the member's advisory consultations as HTML. The consultation list comes from the
	''' server, the user picks one when there are several, and the HTML is fetched with the
	''' connected user's name and password. The result opens in a non-modal information window.
	''' </summary>
	Friend Sub m_MenuAsesoria_Click()
		Dim entExp As New ComponentesDeServidor.RegistroDocumental.Expediente
		Dim dTable As DataTable
		Dim formNuevaInfo As FormInformacion
		Dim frmSelMov As FormSeleccionElementos
		Dim sHtml As String
		Dim sUuid As String
		Dim errorData As Exception
		Dim dSet As DataSet
		Try
			Try
				' A failed query is kept in errorData and not rethrown, so dSet stays Nothing and
				' the method ends without showing anything.
				dSet = entExp.dSetConsultasAsesoriaColegiado(m_frmMeFormFichaArquitecto.IdColegiado.ToString)
			Catch ex As Exception
				errorData = ex
			End Try

			If Not dSet Is Nothing AndAlso dSet.Tables.Count > 0 Then
				' With two or more rows the user must choose one. Otherwise the first row's uuid
				' is used directly.
				If dSet.Tables(0).Rows.Count > 1 Then
					frmSelMov = New FormSeleccionElementos(dSet.Tables(0), False, ResourcesPool.GetString("TextConsultasRelacionadasSeleccion"), New String() {" "})
					frmSelMov.ChangeColor()
					frmSelMov.ChangeLanguage(ResourcesPool.Manager)
					' Limits the selection grid to the code, management area and subject columns,
					' although the whole table is passed in.
					frmSelMov.ColumnasVisibles = New String() {"codigoConsulta", "ambitoXestion", "asunto"}
					If frmSelMov.ShowDialog() = DialogResult.OK Then
						dTable = frmSelMov.dTableSeleccion
						If dTable.Rows.Count > 0 Then
							' Only the first selected row is used, even if the dialog returned
							' several.
							sUuid = dTable.Rows(0).Item("uuid")
							Try
								' A failure here is reported as a permissions problem, and sHtml
								' stays Nothing.
								sHtml = entExp.DameHtmlConsultaAsesoria(sUuid, EstadoDeUsuario.UsuarioConectado, EstadoDeUsuario.UsuarioConectadoClave)
							Catch ex As Exception
								WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageUsuarioNoTienePermisos"))
							End Try
						End If
					End If
				Else
					sUuid = dSet.Tables(0).Rows(0).Item("uuid")
					Try
						sHtml = entExp.DameHtmlConsultaAsesoria(sUuid, EstadoDeUsuario.UsuarioConectado, EstadoDeUsuario.UsuarioConectadoClave)
					Catch ex As Exception
						WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageUsuarioNoTienePermisos"))
					End Try
				End If

				' In VB, Nothing compares equal to "", so a cancelled selection and a failed HTML
				' fetch both skip the window.
				If sHtml <> "" Then
					formNuevaInfo = New FormInformacion(ResourcesPool.GetString("TextConsultasRelacionadas"), sHtml)
					formNuevaInfo.ChangeColor()
					formNuevaInfo.ChangeLanguage(ResourcesPool.Manager)
					formNuevaInfo.ShowImage = False
					formNuevaInfo.Width = 1050
					formNuevaInfo.Height = 800
					formNuevaInfo.ShowScrollBar = True
					formNuevaInfo.FormBorderStyle = FormBorderStyle.Sizable
					formNuevaInfo.ShowCheck = False
					formNuevaInfo.ShowCancel = False
					' Show is non-modal, so the window outlives this method and is not disposed
					' here.
					formNuevaInfo.Show()
				End If
			End If
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		Finally
			' Only the selection dialog is disposed. The information window must stay open.
			If Not frmSelMov Is Nothing Then frmSelMov.Dispose()
			entExp = Nothing
			dSet = Nothing
		End Try
	End Sub

	''' <summary>
	''' Opens the documentation window. The title is made of two resource texts followed by the
	''' member id. The window gets the server path from the entity configuration key
	''' "DocumentacionColegiados" and the local download folder from the app setting
	''' "DocumentacionDescargadaColegiados".
	''' </summary>
	Friend Sub MenuDocumentacion()
		Dim formNueva As FormDocumentacion
		Dim entidad As SolteVan.ComponentesDeServidor.Entidad
		Dim sPath, sFolder As String
		Try
			entidad = New SolteVan.ComponentesDeServidor.Entidad
			sPath = entidad.GetPathConfig("DocumentacionColegiados")
			sFolder = System.Configuration.ConfigurationSettings.AppSettings.Get("DocumentacionDescargadaColegiados")
			formNueva = New FormDocumentacion(ResourcesPool.GetString("TextDocumentacionAsociada") & " " & ResourcesPool.GetString("TextCol") & " " & m_frmMeFormFichaArquitecto.IdColegiado, sPath, sFolder, m_frmMeFormFichaArquitecto.IdColegiado)
			RaiseEvent FormShow(formNueva, True)

		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Puts the personal and membership data into edit mode. The form-wide mode change comes first,
	''' and then selected controls are set one by one, so those later settings are the ones left in
	''' effect. Layout is suspended while the per-control changes are made.
	''' </summary>
	Friend Sub MenuEditarDatosPerYCol()
		Try
			Me.m_bYaCambioModoView = False 'lo pongo en False para que cargue los datos al cambiar de modo
			m_frmMeFormFichaArquitecto.SuspendLayout()
			m_frmMeFormFichaArquitecto.ChangeDisplayMode(Gui.DisplayModes.Edit)
			' The current and original membership numbers stay read-only even in edit mode.
			m_frmMeFormFichaArquitecto.textNumCol.ChangeDisplayMode(Gui.DisplayModes.View)
			m_frmMeFormFichaArquitecto.textNumColActual.ChangeDisplayMode(Gui.DisplayModes.View)
			m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Enabled = False
			' Outside TORNERA, the employee and client check boxes become editable. The architect
			' check box is always disabled.
			If Not ComponentesDeServidor.Constantes.TORNERA Then
				m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Enabled = True 'solo si no es TORNERA
				m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Enabled = True
			End If

			m_frmMeFormFichaArquitecto.ResumeLayout()

			'En modoEdicion solo pueden modificar el NIF los de TORNERA
			If ComponentesDeServidor.Constantes.TORNERA Then
				m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Enabled = True
				If m_frmMeFormFichaArquitecto.m_bAltapropietario Then
					m_frmMeFormFichaArquitecto.WinRoundPanel1.Enabled = True
				End If

			Else
				m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Enabled = False
			End If

			m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Enabled = False
			m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.Enabled = False
			m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNIF.Enabled = False
			' A value is filled in before the combo is locked, so the form never leaves edit mode
			' with no member type selected.
			If m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue Is Nothing Then
				m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = 1 'Ponemos por defecto el Particular
			End If
			m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.Enabled = False
			' This is reached only if every step succeeded. If an exception occurs,
			' m_bYaCambioModoView stays False.
			m_bYaCambioModoView = True

		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Opens the address editor as a modal dialog. When it closes, the address, phone and e-mail
	''' tables are reloaded into the controls, and then the whole form is reloaded. This happens
	''' whether or not anything was changed.
	''' </summary>
	Friend Sub MenuEditarDirecciones()
		Dim formDir As FormDirecciones
		Try
			If Not (m_frmMeFormFichaArquitecto.IdEntidad = Nothing) Then
				m_frmMeFormFichaArquitecto.WinMenuEditarDirecciones.Checkable = True
				m_frmMeFormFichaArquitecto.WinMenuEditarDirecciones.Checked = True
				' The dialog is keyed by the entity id and the Colegio grouping. Its third
				' argument is False.
				formDir = New FormDirecciones(m_frmMeFormFichaArquitecto.IdEntidad, ComponentesDeServidor.Constantes.AgrupadoresTipos.Colegio, False)
				formDir.ChangeLanguage(ResourcesPool.Manager)
				formDir.ChangeColor()

				formDir.ShowDialog()
				'Volvemos a poner un color si se ha restablecido
				m_frmMeFormFichaArquitecto.Refresh()
				CargarTablasDomTelMails()
				CargarDataSetDomTelMailEnControles()
				Me.FormFichaArquitecto_Load()

				m_frmMeFormFichaArquitecto.WinMenuEditarDirecciones.Checked = False
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
			End If

		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		Finally
			' The dialog is disposed in Finally, so it is released on the error path too.
			If Not formDir Is Nothing Then formDir.Dispose()
		End Try

	End Sub

	''' <summary>
	''' Edits phones through ConfiguracionABMsColegiado over the form's TablesManager1. The form is
	''' reloaded only when ABMTelefonos returns True.
	''' </summary>
	Friend Sub MenuEditarTelefonos()
		Dim config As ConfiguracionABMsColegiado
		Try
			If Not (m_frmMeFormFichaArquitecto.IdEntidad = Nothing) Then
				m_frmMeFormFichaArquitecto.WinMenuEditarTelefonos.Checkable = True
				m_frmMeFormFichaArquitecto.WinMenuEditarTelefonos.Checked = True
				config = New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
				If config.ABMTelefonos(m_frmMeFormFichaArquitecto.IdEntidad) Then
					Me.FormFichaArquitecto_Load()
				End If
				config = Nothing
				m_frmMeFormFichaArquitecto.WinMenuEditarTelefonos.Checked = False
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
			End If
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Same flow as the phone editor, but for e-mail addresses: the form is reloaded only when
	''' ABMMails returns True.
	''' </summary>
	Friend Sub MenuEditarMails()
		Dim config As ConfiguracionABMsColegiado
		Try
			If Not (m_frmMeFormFichaArquitecto.IdEntidad = Nothing) Then
				m_frmMeFormFichaArquitecto.WinMenuEditarMails.Checkable = True
				m_frmMeFormFichaArquitecto.WinMenuEditarMails.Checked = True
				config = New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
				If config.ABMMails(m_frmMeFormFichaArquitecto.IdEntidad) Then
					Me.FormFichaArquitecto_Load()
				End If
				config = Nothing
				m_frmMeFormFichaArquitecto.WinMenuEditarMails.Checked = False
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))

			End If
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try
	End Sub


	''' <summary>
	''' Opens the bank account dialog modally with both the entity id and the member id. The form is
	''' not reloaded afterwards.
	''' </summary>
	Friend Sub MenuEditarCuentas()
		Dim formNueva As FormCuentasBancarias
		Try

			If Not (m_frmMeFormFichaArquitecto.IdEntidad = Nothing) Then
				m_frmMeFormFichaArquitecto.WinMenuEditarCuentas.Checkable = True
				m_frmMeFormFichaArquitecto.WinMenuEditarCuentas.Checked = True
				formNueva = New FormCuentasBancarias(m_frmMeFormFichaArquitecto.IdEntidad, m_frmMeFormFichaArquitecto.IdColegiado)
				formNueva.ChangeLanguage(ResourcesPool.Manager)
				formNueva.ShowDialog()
				formNueva.Dispose()
				m_frmMeFormFichaArquitecto.WinMenuEditarCuentas.Checked = False
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
			End If
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try
	End Sub
	''' <summary>
	''' The guard checks IdEntidad, but the notices are edited by IdColegiado. The editor's result
	''' is not checked, and the form is not reloaded.
	''' </summary>
	Friend Sub MenuEditarAvisos()
		Dim config As ConfiguracionABMsColegiado
		Try
			If Not (m_frmMeFormFichaArquitecto.IdEntidad = Nothing) Then
				m_frmMeFormFichaArquitecto.WinMenuEditarAvisos.Checkable = True
				m_frmMeFormFichaArquitecto.WinMenuEditarAvisos.Checked = True
				config = New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
				config.ABMAvisos(m_frmMeFormFichaArquitecto.IdColegiado)
				config = Nothing
				m_frmMeFormFichaArquitecto.WinMenuEditarAvisos.Checked = False
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
			End If
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Opens the certificate manager for the member as a fixed-size modal dialog, centred on its
	''' parent, with no minimise or maximise boxes.
	''' </summary>
	Friend Sub MenuverCertificados()
		Dim formExp As FormGestionCertificados
		Try
			If Not (m_frmMeFormFichaArquitecto.IdEntidad = Nothing) Then
				formExp = New FormGestionCertificados(m_frmMeFormFichaArquitecto.IdColegiado)
				formExp.ChangeColor()
				formExp.StartPosition = FormStartPosition.CenterParent
				formExp.MinimizeBox = False
				formExp.MaximizeBox = False
				formExp.FormBorderStyle = FormBorderStyle.FixedSingle
				formExp.ChangeLanguage(ResourcesPool.Manager)
				formExp.ShowDialog()
				formExp.Dispose()
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
			End If
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Produces the membership certificate as a PDF and opens it. A certificate is only possible
	''' when the member is not in BAJA status and not marked as habilitado. A suspended or
	''' sanctioned member gets a server-supplied error instead.
	''' </summary>
	Friend Sub MenuCertificadoColegiacion()
		Dim fs As FileStream
		Dim bytCert() As Byte
		Dim entdoc As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
		Dim sError, sNameFile, sPathFile, sPath, sIdioma As String

		Try
			If Not (m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue = ComponentesDeServidor.Constantes.TiposEstatusColegial.BAJA) And Not m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked Then
				entdoc = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental

				If Not m_bSuspendidoSancionado Then
					sIdioma = ""
					' sIdioma is cleared first so that any text the call leaves in it can be
					' treated as an error message.
					bytCert = entdoc.GetBytesCertificadoColegiacionCVE(m_frmMeFormFichaArquitecto.IdColegiado, CInt(ResourcesPool.ActualLanguage), EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado, sIdioma)
					If sIdioma <> "" Then      'Hubo algún problema y generó un código de error
						WinMsgForm.ShowError(sIdioma)
						Exit Sub
					End If

					If Not bytCert Is Nothing Then
						sPath = ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CarpetaTemporales")
						If Not Directory.Exists(sPath) Then
							Directory.CreateDirectory(sPath)
						End If
						' The file name depends only on the member id, e.g. member 1234 gives
						' CertCol1234.pdf. FileMode.Create overwrites any earlier copy in the
						' temporary folder.
						sNameFile = "CertCol" & m_frmMeFormFichaArquitecto.IdColegiado & ".pdf"
						sPathFile = Path.Combine(sPath, sNameFile)
						fs = New FileStream(sPathFile, FileMode.Create, FileAccess.Write)
						fs.Write(bytCert, 0, bytCert.Length)
						fs.Close()

						ServiceComponents.IOUtils.StartFile(sPathFile)
					End If
				Else
					' The server returns a resource key, which is translated before it is shown.
					sError = entdoc.GetErrorCertificadoColegiacion(m_frmMeFormFichaArquitecto.IdColegiado)
					WinMsgForm.ShowError(ResourcesPool.GetString(sError))
					Exit Sub
				End If

			Else
				' When both conditions block the certificate, the habilitado message takes
				' precedence over the BAJA message.
				If m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked Then
					WinMsgForm.ShowError(ResourcesPool.GetString("TextMensajeColegiadoHabilitado"))
				Else
					WinMsgForm.ShowError(ResourcesPool.GetString("TextMensajeColegiadoDeBaja"))
				End If
			End If
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException

		Finally
			If Not entdoc Is Nothing Then
				entdoc = Nothing
			End If
		End Try

	End Sub

	''' <summary>
	''' Prints a PDF by running pdfp.exe from the application folder with a copy count. Both paths
	''' are quoted so that spaces survive. For example, folder C:\App, 2 copies and file C:\t\a.pdf
	''' give "C:\App\pdfp.exe" -c 2 "C:\t\a.pdf". If the file does not exist, nothing happens.
	''' </summary>
	Private Sub ImprimirPdf(ByVal sRutaPdf As String, ByVal iCopias As Integer)
		Dim sPath, sComando As String

		Try
			sPath = Windows.Forms.Application.StartupPath

			If File.Exists(sRutaPdf) Then
				sComando = """" & sPath & "\pdfp.exe"" -c " & iCopias.ToString & " """ & sRutaPdf & """"
				ServiceComponents.Utilities.ExecuteCommandLineApp(sComando, False, False)
			End If
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Changes the NIF through FormCambioNif, starting from the current NIF. The current NIF is
	''' read from the person control for architects and from the organisation control for other
	''' member types. After OK, the new NIF is written to the person control and the record is
	''' saved.
	''' </summary>
	Friend Sub MenuCambioNif()
		Dim formCNIF As FormCambioNif
		Dim sNIF As String
		Try

			If m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos Then
				sNIF = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Text.Trim
			Else
				sNIF = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNIF.Text.Trim
			End If

			formCNIF = New FormCambioNif(m_frmMeFormFichaArquitecto.IdEntidad, sNIF)
			If formCNIF.ShowDialog() = DialogResult.OK Then
				m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Text = formCNIF.NIF.Trim
				'Volvemos a poner un color si se ha restablecido
				m_frmMeFormFichaArquitecto.Refresh()
				formCNIF.Dispose()
				' The change flag is set before GuardarCambios runs, so the save sees the form as
				' modified.
				m_bHaHabidoCambio = True

				GuardarCambios()
			End If

		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Edits the member's sanctions through ConfiguracionABMsColegiado, keyed by IdColegiado. The
	''' result is not used, and the form is not reloaded.
	''' </summary>
	Friend Sub MenuEditarSanciones()
		Dim config As ConfiguracionABMsColegiado
		Try
			If Not (m_frmMeFormFichaArquitecto.IdEntidad = Nothing) Then
				m_frmMeFormFichaArquitecto.WinMenuEditarSanciones.Checkable = True
				m_frmMeFormFichaArquitecto.WinMenuEditarSanciones.Checked = True
				config = New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
				config.ABMSanciones(m_frmMeFormFichaArquitecto.IdColegiado)
				config = Nothing
				m_frmMeFormFichaArquitecto.WinMenuEditarSanciones.Checked = False
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
			End If
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Edits the member's specialities through ABMEspecialistas, keyed by IdColegiado, with the
	''' same menu check handling as the other editors.
	''' </summary>
	Friend Sub MenuEditarEspecialidades()
		Dim config As ConfiguracionABMsColegiado
		Try
			If Not (m_frmMeFormFichaArquitecto.IdEntidad = Nothing) Then
				m_frmMeFormFichaArquitecto.WinMenuEditarEspecialidades.Checkable = True
				m_frmMeFormFichaArquitecto.WinMenuEditarEspecialidades.Checked = True
				config = New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
				config.ABMEspecialistas(m_frmMeFormFichaArquitecto.IdColegiado)
				config = Nothing
				m_frmMeFormFichaArquitecto.WinMenuEditarEspecialidades.Checked = False
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
			End If
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try
	End Sub


	''' <summary>
	''' The positions window is raised through FormShow with False instead of being shown here. It
	''' is not disposed in this method.
	''' </summary>
	Friend Sub MenuEditarCargos()
		Dim formCargos As FormCargos
		Try
			If Not (m_frmMeFormFichaArquitecto.IdEntidad = Nothing) Then
				formCargos = New FormCargos(m_frmMeFormFichaArquitecto.IdColegiado)
				RaiseEvent FormShow(formCargos, False)
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
			End If
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Edits the member's incompatibilities by IdColegiado. Unlike the other handlers,
	''' BusinessException is rethrown without remote logging or wrapping.
	''' </summary>
	Friend Sub MenuEditarIncompatibilidades()
		Dim config As ConfiguracionABMsColegiado
		Try
			If Not (m_frmMeFormFichaArquitecto.IdEntidad = Nothing) Then
				m_frmMeFormFichaArquitecto.WinMenuEditarIncompatibilidades.Checkable = True
				m_frmMeFormFichaArquitecto.WinMenuEditarIncompatibilidades.Checked = True
				config = New ConfiguracionABMsColegiado(m_frmMeFormFichaArquitecto.TablesManager1)
				config.ABMIncompatibilidades(m_frmMeFormFichaArquitecto.IdColegiado)
				config = Nothing
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString("TextCondicionEditar"))
			End If
		Catch ex As ServiceComponents.BusinessException
			Throw ex
		Catch ex As Log.LogSavedException
			Throw ex
		Catch ex As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Log.LogSavedException
		Finally
			' Unchecking in Finally clears the menu item even when the editor throws.
			m_frmMeFormFichaArquitecto.WinMenuEditarIncompatibilidades.Checked = False
		End Try
	End Sub


End Class
