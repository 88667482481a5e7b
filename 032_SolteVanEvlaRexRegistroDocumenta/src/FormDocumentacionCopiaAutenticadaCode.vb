' Drives a screen that manages authenticated copies in two grids. The first grid holds pending
' copies, which a user verifies, deletes or processes. The second holds processed copies, searched
' by expediente, col, date range and user. Load fills cached lookup tables and the user combos,
' then MenuRefrescar has the document component register new copies and reloads both DataSets,
' rebinding and restyling each grid over the first table. Columns are addressed through the
' columnas enum, which relies on the bound table's column order plus the two columns
' AñadirColumnas appends; grid cell indexes add one for the row-header column. Processing takes
' the selected row's expediente, requires all its copies to be verified, dispatches each group of
' copies by type and next tramitación to the server components, then refreshes.
Option Explicit On 

Imports Gui
Imports Gui.Forms
Imports Generic
Imports Generic.Log
Imports Generic.Security
Imports Generic.Databases
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Resources
Imports Syncfusion.Windows.Forms.Grid
Imports System.Drawing
Imports Generic.DataManager
Imports System.Data.DataRowExtensions
Imports System.Data.DataTableExtensions

''' <summary>
''' Holds the logic for one FormDocumentacionCopiaAutenticada: every control is reached through
''' m_frm, and the Friend members are the menu commands and grid event handlers the form calls into.
''' </summary>
Public Class FormDocumentacionCopiaAutenticadaCode

#Region " Atributos "

	Friend m_bCargandoDatos As Boolean
	Private m_frm As FormDocumentacionCopiaAutenticada
	Private m_iIdExpediente As Integer
	Private m_iIdDocumento As Integer
	Private m_iIdTipoDocumentoTitulo As Integer
	''' <summary>
	''' First table is both the binding source of GridPendientes and the set MenuProcesar filters
	''' with Select; each GetDatosPendientes replaces it, so earlier Select results are not kept in
	''' step.
	''' </summary>
	Private m_dSetDatosPendientes As System.Data.DataSet
	''' <summary>
	''' Processed copies matching the current search filters, rebuilt by GetDatosProcesados and
	''' bound to GridProcesados.
	''' </summary>
	Private m_dsetDatosProcesados As System.Data.DataSet
	Private m_dTableTipos As DataTable
	Private m_dTableTramites As DataTable
	Private m_dTableEstatus As DataTable
	Private m_dTableTipos1 As DataTable
	Private m_dTableTramites1 As DataTable
	Private m_dTableEstatus1 As DataTable
	Private m_sCodigoExpediente As String
	Private m_iFilaSeleccionada As Integer

#End Region

#Region " Eventos disparables "

	''' <summary>
	''' Raised by IrAlExpediente with a newly created FormExpediente and True, leaving it to the
	''' handler to show that form.
	''' </summary>
	Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

	''' <summary>
	''' Cached lookup tables, filled once during load; the tramitaciones table feeds the combo
	''' column of both grids, so load has to run before either grid is configured.
	''' </summary>
	Private m_dSetTipos As DataSet

#Region " Constructor "

	''' <summary>
	''' Keeps the form reference that every other method uses to reach grids, combos, pickers and
	''' menu items.
	''' </summary>
	Public Sub New(ByRef frmFormDocumentacionCopiaAutenticada As FormDocumentacionCopiaAutenticada)
		Try
			' Inicializa control y atributos del control
			m_frm = frmFormDocumentacionCopiaAutenticada
		Catch erflex As LogSavedException
			' An exception already logged deeper passes through unchanged so it is not logged
			' twice; any other is written to the remote log and replaced by a LogSavedException, a
			' pattern every method here repeats.
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
		End Try
	End Sub

#End Region

#Region " Carga "

	''' <summary>
	''' Loading order matters: lookup tables first, then the date range and user combos, and only
	''' then MenuRefrescar, whose queries and grid styling read all of them.
	''' </summary>
	Friend Sub FormDocumentacionCopiaAutenticadaCode_Load()
		Dim oCache As New CacheBDCliente
		Try

			m_dSetTipos = New DataSet
			' Each call adds one named cache table to the same DataSet, so later code finds them
			' by table name.
			oCache.DameTabla(m_dSetTipos, "Tipos_Copia_Autenticada")
			oCache.DameTabla(m_dSetTipos, "Tipos_Copia_Autenticada_Tramitaciones")
			oCache.DameTabla(m_dSetTipos, "Tipos_Copia_Autenticada_Estados")

			m_bCargandoDatos = False
			' Default search window runs from two months before the current moment up to now.
			m_frm.dtPickerFechaInicial.Value = Now.AddMonths(-2)
			m_frm.dtPickerFechaFinal.Value = Now
			' Users are loaded before MenuRefrescar because both queries filter by the Text of the
			' user combos.
			CargaComboUsuarios()
			MenuRefrescar()

		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Fills both user combos from one filtered table of active users, preselects the connected
	''' user and decides which combo the user may change.
	''' </summary>
	Private Sub CargaComboUsuarios()
		Dim dTableUsuarios As DataTable
		Dim dVistaUsuarios As DataView
		Dim oAdminSeg As New SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad
		Try
			' Copy detaches the result, so the filtering below works on its own table rather than
			' the one the security component returned.
			dTableUsuarios = oAdminSeg.GetUsuariosActivosConPermisos(2).Copy
			' filtrar para que coja solo usuarios 
			dVistaUsuarios = New DataView(dTableUsuarios, "id_entidad>11", "", DataViewRowState.CurrentRows)
			' Only rows with id_entidad above 11 remain; ToTable turns the filtered view into the
			' new table bound to both combos.
			dTableUsuarios = dVistaUsuarios.ToTable()

			' Combo Pendientes
			Me.m_frm.cboUsuarios.DataSource = dTableUsuarios
			Me.m_frm.cboUsuarios.DisplayMember = dTableUsuarios.Columns.Item("id_nombre_usuario").ColumnName
			Me.m_frm.cboUsuarios.ValueMember = dTableUsuarios.Columns.Item("id_entidad").ColumnName
			' Both combos start on the connected user's entity, so the first refresh shows that
			' user's copies.
			Me.m_frm.cboUsuarios.SelectedValue = EstadoDeUsuario.IdEntidadUsuario
			' comprueba que el usuario es gestor
			If Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.CopiaAutenticada) Then
				' Only holders of the CopiaAutenticada permission may switch the pending combo to
				' another user; anyone else stays on their own pending copies.
				m_frm.cboUsuarios.Enabled = True
				Me.m_frm.cboUsuarios.ChangeDisplayMode(DisplayModes.Edit)
			Else
				m_frm.cboUsuarios.Enabled = False
			End If
			' Combo Procesados
			Me.m_frm.cboUsuariosProcesados.DataSource = dTableUsuarios
			Me.m_frm.cboUsuariosProcesados.DisplayMember = dTableUsuarios.Columns.Item("id_nombre_usuario").ColumnName
			Me.m_frm.cboUsuariosProcesados.ValueMember = dTableUsuarios.Columns.Item("id_entidad").ColumnName
			Me.m_frm.cboUsuariosProcesados.SelectedValue = EstadoDeUsuario.IdEntidadUsuario
			' The processed combo is editable for every user, so searching processed copies is not
			' restricted by the permission checked above.
			m_frm.cboUsuariosProcesados.Enabled = True
			Me.m_frm.cboUsuariosProcesados.ChangeDisplayMode(DisplayModes.Edit)

		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

#End Region

#Region " Menú "

	''' <summary>
	''' Full refresh: registers new copies, reloads the pending grid, then runs the processed search
	''' with the filters currently on screen.
	''' </summary>
	Friend Sub MenuRefrescar()
		Try
			'Comprueba existencia de nuevas copias autenticadas y refresca pendientes y procesados
			Comprobar()
			' Comprobar has already reloaded pending copies after registering; this second reload
			' precedes the processed search and its grid styling.
			RefrescarPendientes()
			GetDatosProcesados()
			Configura_Columnas_GridProcesados()
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Reloads pending copies and rebinds GridPendientes; Configura_Columnas_Grid binds to the
	''' DataSet GetDatosPendientes has just replaced, so the two are called in this order.
	''' </summary>
	Friend Sub RefrescarPendientes()
		Try
			GetDatosPendientes()
			Configura_Columnas_Grid()
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub
	''' <summary>
	''' Processes the expediente of the selected pending row. Row 0 is the header, so nothing
	''' happens without a data row. Processing stops with a message when the current row or any
	''' other copy of the same expediente is not verified. Otherwise four passes run over the
	''' pending table, each filtered by expediente, copy type and next tramitación, and the screen
	''' is refreshed at the end.
	''' </summary>
	Friend Sub MenuProcesar()
		Dim oGestorDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Dim oGestorAvisos As New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
		Dim iIdExpediente As Integer
		Dim dTable As DataTable
		Dim bPrimerDia As Boolean = True
		Dim iIdCopia As Integer
		Dim sNombre As String
		Try
			' comprueba que hay fila para procesar
			If Me.m_frm.GridPendientes.CurrentCell.RowIndex > 0 Then

				' Commits any edit pending in the current cell, so the grid text read below
				' already holds it.
				Me.m_frm.GridPendientes.CurrentCell.ConfirmChanges()
				' mueve la selección de modo que se quite la selección de la columna de verificar
				Me.m_frm.GridPendientes.CurrentCell.MoveTo(Me.m_frm.GridPendientes.CurrentCell.RowIndex, CInt(columnas.Expediente_Codigo) + 1)
				' bPrimerDia works as the go-ahead flag: a Verificado text of "0" on the current
				' row clears it, and so does any unverified copy of the same expediente found
				' next.
				If Me.m_frm.GridPendientes(Me.m_frm.GridPendientes.CurrentCell.RowIndex, CInt(columnas.Verificado) + 1).Text = "0" Then
					WinMsgForm.ShowError("Os datos vinculados a Copia autenticada deben ser verificados")
					bPrimerDia = False
				End If


				' The check covers the whole expediente, not only the selected row: any pending
				' copy of it with verificado other than 1 blocks processing.
				iIdExpediente = CInt(Me.m_frm.GridPendientes(Me.m_frm.GridPendientes.CurrentCell.RowIndex, CInt(columnas.Id_Expediente) + 1).Text)
				If bPrimerDia AndAlso m_dSetDatosPendientes.Tables(0).Select("id_expediente =" + iIdExpediente.ToString + " And verificado<>1").Length > 0 Then
					WinMsgForm.ShowError("Copias en expediente sin verificar")
					bPrimerDia = False
				End If

				If bPrimerDia Then
					' procesar copias cuya proxima tramitación es envíar a la AEAT
					If m_dSetDatosPendientes.Tables(0).Select("id_expediente =" + iIdExpediente.ToString + " And id_tipo_tramitacion=" + CStr(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.CopiaAutenticadaTramites.EnvioAEAT)).Length > 0 Then
						' Copies whose next step is EnvioAEAT go one row at a time: the
						' preprocessing file is renamed, a notification is generated with the new
						' name and the copy is marked processed.
						dTable = m_dSetDatosPendientes.Tables(0).Select("id_expediente =" + iIdExpediente.ToString + " And id_tipo_tramitacion=" + CStr(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.CopiaAutenticadaTramites.EnvioAEAT)).CopyToDataTable
						If dTable.Rows.Count > 0 Then
							oGestorAvisos = New SolteVan.ComponentesDeServidor.Avisos.GestorAvisos
							For Each dRow As DataRow In dTable.Rows
								' Cambio de nombre
								Try
									' Name example: Tipo LO and expediente_codigo X1 give "LO_X1 "
									' followed by the DameFechaHoraMinuto text and ".pdf". A
									' failure in any of the three calls for a row is caught, that
									' row is marked processed with error status, and the loop goes
									' on with the next row.
									sNombre = dRow.Item("Tipo") & "_" & dRow.Item("expediente_codigo") & " " & SolteVan.ComponentesDeServidor.Utilidades.DameFechaHoraMinuto & ".pdf"
									'cambiar nombre del fichero en preprocesado
									oGestorDocumento.CambiarNombreArchivoEnPreProcesamiento(Nothing, CInt(dRow("id_copia")), CStr(dRow("nombre")), sNombre, New Object() {"sa"})
									' The trailing 0 takes the place of the copy id that the other
									' passes get back from ProcesarDocumentoCopiaAutenticada.
									oGestorAvisos.GenerarEnvioCopiaAutenticada(CInt(dRow("cod_col")), CInt(dRow("id_expediente")), CInt(dRow("id_copia")), sNombre, 0)
									' marcar como procesada
									oGestorDocumento.MarcarComoProcesada(Nothing, CInt(dRow("id_copia")), New Generic.ServiceComponents.Number(Nothing), New Object() {"sa"})
								Catch ex As Exception
									' marca como procesada con error
									oGestorDocumento.MarcarComoProcesada(Nothing, CInt(dRow("id_copia")), New Generic.ServiceComponents.Number(Nothing), "Error procesando", SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.CopiaAutenticadaEstatus.[Error], New Object() {"sa"})
								End Try
							Next
						End If

					End If
					' Procesar copia cuya siguiente tramitación es introducir
					If m_dSetDatosPendientes.Tables(0).Select("(tipo ='LO' or tipo='LI') and id_expediente =" + iIdExpediente.ToString + " And id_tipo_tramitacion=" + CStr(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.CopiaAutenticadaTramites.En)).Length > 0 Then
						' The whole filtered table goes to ProcesarDocumentoCopiaAutenticada in
						' one call; a positive returned id triggers one notice built from the
						' first row's cod_col, id_expediente and id_copia.
						dTable = m_dSetDatosPendientes.Tables(0).Select("id_expediente =" + iIdExpediente.ToString + " And id_tipo_tramitacion=" + CStr(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.CopiaAutenticadaTramites.En)).CopyToDataTable
						If dTable.Rows.Count > 0 Then
							oGestorDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
							iIdCopia = oGestorDocumento.ProcesarDocumentoCopiaAutenticada(dTable)

							If iIdCopia > 0 Then
								' envía aviso a DPD
								oGestorAvisos.GenerarEnvioCopiaAutenticada(CInt(dTable.Rows(0).Item("cod_col")), CInt(dTable.Rows(0).Item("id_expediente")), CInt(dTable.Rows(0).Item("id_copia")), Nothing, iIdCopia)
							End If
						End If
					End If

					' Procesar copia cuya siguiente tramitación es tramitación total
					If m_dSetDatosPendientes.Tables(0).Select(" (tipo ='LO' or tipo='LI') and id_expediente =" + iIdExpediente.ToString + " And id_tipo_tramitacion=" + CStr(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.CopiaAutenticadaTramites.Ta)).Length > 0 Then
						' Same pattern for LO and LI copies whose next step is the Ta tramitación:
						' one processing call for the group and one notice when the returned id is
						' positive.
						dTable = m_dSetDatosPendientes.Tables(0).Select("(tipo ='LO' or tipo='LI') and id_expediente =" + iIdExpediente.ToString + " And id_tipo_tramitacion=" + CStr(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.CopiaAutenticadaTramites.Ta)).CopyToDataTable
						If dTable.Rows.Count > 0 Then
							oGestorDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
							iIdCopia = oGestorDocumento.ProcesarDocumentoCopiaAutenticada(dTable)

							If iIdCopia > 0 Then
								' envía aviso a DPD
								oGestorAvisos.GenerarEnvioCopiaAutenticada(CInt(dTable.Rows(0).Item("cod_col")), CInt(dTable.Rows(0).Item("id_expediente")), CInt(dTable.Rows(0).Item("id_copia")), Nothing, iIdCopia)
							End If
						End If
					End If

					' Procesar copias de tipo RA y CP
					If m_dSetDatosPendientes.Tables(0).Select(" (tipo ='RA' or tipo='CP') and id_expediente =" + iIdExpediente.ToString + " And id_tipo_tramitacion=" + CStr(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.CopiaAutenticadaTramites.Ta)).Length > 0 Then
						' RA and CP copies, which MenuVerificar always sets to Ta, go through the
						' same processing call, but no notice is generated for them.
						dTable = m_dSetDatosPendientes.Tables(0).Select("(tipo ='RA' or tipo='CP') and id_expediente =" + iIdExpediente.ToString + " And id_tipo_tramitacion=" + CStr(SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.CopiaAutenticadaTramites.Ta)).CopyToDataTable
						If dTable.Rows.Count > 0 Then
							oGestorDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
							iIdCopia = oGestorDocumento.ProcesarDocumentoCopiaAutenticada(dTable)
						End If
					End If
					' Refresca datos
					MenuRefrescar()
				End If
			End If
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			' Both component references are dropped whatever the outcome, including after a logged
			' failure.
			oGestorDocumento = Nothing
			oGestorAvisos = Nothing
		End Try
	End Sub

	''' <summary>
	''' Re-runs only the processed search with the current expediente, col, date and user filters,
	''' leaving the pending grid as it is.
	''' </summary>
	Friend Sub MenuBuscar()
		Try
			GetDatosProcesados()
			Configura_Columnas_GridProcesados()

		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Asks the document component to register copies found in the expedientes, then reloads the
	''' pending grid so they appear.
	''' </summary>
	Private Sub Comprobar()
		Dim oGestorDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Try
			'comprueba nuevas copias autenticadas en los expedientes y las registra
			m_frm.Cursor = Cursors.WaitCursor
			' Registration comes first so that the pending reload below already includes any newly
			' registered copies.
			oGestorDocumento.RegistrarNuevasCopiasAutenticadas()
			RefrescarPendientes()
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			oGestorDocumento = Nothing
			' The default cursor is restored in Finally, so a failed registration or reload does
			' not leave the wait cursor on the form.
			m_frm.Cursor = Cursors.Default
		End Try
	End Sub

	''' <summary>
	''' Same registration and pending reload as a refresh, followed by a completion message; the
	''' processed grid is not reloaded.
	''' </summary>
	Friend Sub MenuComprobar()
		Try
			Comprobar()
			WinMsgForm.ShowMsg("Lectura Copias autenticadas finalizada")
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
		End Try
	End Sub

	''' <summary>
	''' Switches to verification mode: only the verify action stays enabled, processing and deleting
	''' are disabled, and the pending grid becomes editable.
	''' </summary>
	Friend Sub MenuEditar()
		Try
			Me.m_frm.m_oWCMVerificar.Enabled = True
			Me.m_frm.m_oWCMProcesar.Enabled = False
			Me.m_frm.m_oWCMEliminar.Enabled = False
			Me.m_frm.panelBotones.Enabled = True
			Me.m_frm.GridPendientes.ChangeDisplayMode(DisplayModes.Edit)
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Marks the selected pending copy as deleted after a confirmation, then reloads the pending
	''' grid.
	''' </summary>
	Friend Sub MenuEliminar()
		Dim oGestorDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Dim iIdCopia As Integer
		Dim ret As Byte
		Try
			'comprueba que hay filas en el grid y marca la copia como eliminada con la hora actual
			if m_frm.GridPendientes.CurrentCell.RowIndex > 0 then
				if m_frm.GridPendientes(m_frm.GridPendientes.CurrentCell.RowIndex, CInt(columnas.Id_Copia) + 1).Text <> "" then
					iIdCopia = CInt(m_frm.GridPendientes(m_frm.GridPendientes.CurrentCell.RowIndex, CInt(columnas.Id_Copia) + 1).Text)
					if WinMsgForm.ShowQuestion("¿Eliminar Datos copia autenticada " + iIdCopia.ToString + "?", MessageBoxButtons.YesNo) = DialogResult.Yes then
						' Deletion is a mark stamped with the current time and the connected user;
						' the grid reloads only when the component returns a positive result.
						ret = oGestorDocumento.MarcarComoEliminada(Nothing, iIdCopia, Now, New Object() {EstadoDeUsuario.UsuarioConectado})
						if ret > 0 then
							RefrescarPendientes()
						End If
					End If
				End If
			End If
			
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			oGestorDocumento = Nothing
		End Try
	End Sub

	''' <summary>
	''' Validates the values typed into the current pending row through the document component and
	''' writes the outcome back into that row's cells.
	''' </summary>
	Friend Sub MenuVerificar()
		Dim oGestorDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Dim iIdCopia As Integer
		Dim sTipo As String
		Dim sTramitacion As String
		Dim sExpediente As String
		Dim sCol As String
		Dim bProcesable As Boolean = True
		Try
			Dim sRet As String
			With m_frm.GridPendientes
				' Cells are read by enum value plus one, because grid column 0 holds the row
				' headers.
				iIdCopia = CInt(.Item(.CurrentCell.RowIndex, CInt(columnas.Id_Copia) + 1).CellValue)
				sTipo = .Item(.CurrentCell.RowIndex, CInt(columnas.Id_Tipo) + 1).Text
				sTramitacion = .Item(.CurrentCell.RowIndex, CInt(columnas.Id_Tipo_Tramitacion) + 1).Text
				sExpediente = .Item(.CurrentCell.RowIndex, CInt(columnas.Expediente_Codigo) + 1).Text
				sCol = .Item(.CurrentCell.RowIndex, CInt(columnas.Cod_Col) + 1).Text
				' comprueba que los valores insertados son viables
				If sExpediente.Trim = "" Then
					' A missing expediente code and a missing col each show their own error; both
					' checks run, so every problem is reported before validation is skipped.
					WinMsgForm.ShowError(" Código Expediente inexistente ")
					bProcesable = False
				End If
				If sCol.Trim = "" Then
					WinMsgForm.ShowError(" Col. inexistente ")
					bProcesable = False
				End If
				' las copias de tipo RA o CP siempre tienen tramitación completa
				If sTipo = "RA" Or sTipo = "CP" Then
					' Writing the cell value and then rereading its Text makes sTramitacion follow
					' the forced Ta value.
					.Item(.CurrentCell.RowIndex, CInt(columnas.Id_Tipo_Tramitacion) + 1).CellValue = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.CopiaAutenticadaTramites.Ta
					sTramitacion = .Item(.CurrentCell.RowIndex, CInt(columnas.Id_Tipo_Tramitacion) + 1).Text
				End If
				oGestorDocumento.ComprobarValores(sTipo, sTramitacion)
				If sTipo = 0 Then
					WinMsgForm.ShowError(" Tipo de copia autenticada invalido ")
					bProcesable = False
				End If
				If bProcesable Then
					' The returned string decides the outcome: text that IsDate accepts is the
					' processing time, and any other text is the reason the data did not verify.
					sRet = oGestorDocumento.ValidarDocumentacionCopiaAutenticada(Nothing, iIdCopia, sTipo, sTramitacion, sExpediente, sCol, Now, New Object() {EstadoDeUsuario.UsuarioConectado})
					' se analiza la devolución
					If IsDate(sRet) Then
						' se marca como verificado, se marca la hora de cambios y se pasa como estatus a procesable
						.Item(.CurrentCell.RowIndex, CInt(columnas.Verificado) + 1).Text = "1"
						' Verificado "1" is the value MenuProcesar and the V column icon read as
						' verified.
						.Item(.CurrentCell.RowIndex, CInt(columnas.Fecha_Procesado) + 1).Text = sRet
						.Item(.CurrentCell.RowIndex, CInt(columnas.Id_Estatus) + 1).Text = "A procesar"
						' blanquea los resultados del proceso
						.Item(.CurrentCell.RowIndex, CInt(columnas.Motivo_Modificaciones) + 1).Text = ""
						' Rebinding reapplies the grid styling after the cell changes above.
						Configura_Columnas_Grid()
						WinMsgForm.ShowMsg(" Hora de procesado:  " + .Item(.CurrentCell.RowIndex, CInt(columnas.Fecha_Procesado) + 1).Text)
					Else
						' se marca como no verificado, se anota en el resultado del proceso el motivo de la No verificación
						.Item(.CurrentCell.RowIndex, CInt(columnas.Verificado) + 1).Text = "0"
						.Item(.CurrentCell.RowIndex, CInt(columnas.Fecha_Procesado) + 1).Text = ""
						' Status shows the name of the enum member NoVerificado rather than a
						' translated text.
						.Item(.CurrentCell.RowIndex, CInt(columnas.Id_Estatus) + 1).Text = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.CopiaAutenticadaEstatus.NoVerificado.ToString()
						.Item(.CurrentCell.RowIndex, CInt(columnas.Motivo_Modificaciones) + 1).Text = sRet
						Configura_Columnas_Grid()
						WinMsgForm.ShowError(" Datos non verificados:" + sRet)
					End If
				End If
			End With
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub
#End Region

#Region " Gestión de datos "

	''' <summary>
	''' Loads processed copies for the expediente text, col text, date range and user typed on
	''' screen, then appends the icon columns.
	''' </summary>
	Private Sub GetDatosProcesados()
		' obtener documentos procesados aplica filtro por usuario
		Dim oGestorDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		' A picker that is not checked leaves its variable at the DateTime default, and that
		' default is what the query receives as the bound.
		Dim dtFechaFinal As DateTime = Nothing
		Dim dtFechaInicial As DateTime = Nothing
		Try
			oGestorDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
			m_dsetDatosProcesados = New DataSet
			' Before the query, one day is added to the end bound, so copies from the chosen final
			' day are included.
			If m_frm.dtPickerFechaFinal.Checked = True Then
				dtFechaFinal = m_frm.dtPickerFechaFinal.Value
			End If
			If m_frm.dtPickerFechaInicial.Checked = True Then
				dtFechaInicial = m_frm.dtPickerFechaInicial.Value
			End If
			' 3 es el código de procesado
			m_dsetDatosProcesados = oGestorDocumento.GetCopiasAutenticadas(3, m_frm.textBoxExpediente.Text, m_frm.textboxCol.Text, dtFechaInicial, dtFechaFinal.AddDays(1), m_frm.cboUsuariosProcesados.Text)
			'Añadir Columnas para el control de incidencias
			AñadirColumnas(m_dsetDatosProcesados.Tables(0))
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Loads pending copies for the user shown in cboUsuarios and appends the icon columns; the
	''' returned DataSet replaces the one MenuProcesar filters.
	''' </summary>
	Private Sub GetDatosPendientes()
		' obtener documentos pendientes aplica filtro por usuario
		Dim oGestorDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
		Try
			oGestorDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
			m_dSetDatosPendientes = New DataSet
			' -1 es el código de pendiente
			m_dSetDatosPendientes = oGestorDocumento.GetCopiasAutenticadas(-1, 0, m_frm.cboUsuarios.Text)
			'Añadir Columnas para el control de incidencias
			AñadirColumnas(m_dSetDatosPendientes.Tables(0))
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			If oGestorDocumento IsNot Nothing Then oGestorDocumento = Nothing
		End Try
	End Sub

#End Region

#Region " Apariencia de los Grid "

	''' <summary>
	''' Rebinds GridPendientes to the pending table and reapplies every style, since Bind rebuilds
	''' the columns on each reload.
	''' </summary>
	Private Sub Configura_Columnas_Grid()
		Try
			Dim intColumn As Integer
			With Me.m_frm.GridPendientes
				' Layout and painting stay suspended while the columns are restyled, and resume at
				' the end of the block.
				.SuspendLayout()
				.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
				' preparación del grid para no añadir ni borrar filas
				.EnableAddNew = False
				.EnableRemove = False
				.Bind(m_dSetDatosPendientes.Tables(0))
				' fijação do tipo de colunas ao grid
				For intColumn = 0 To Me.m_frm.GridPendientes.Binder.DataSource.columns.count - 1
					' Every bound column starts as a top-aligned text box; particular columns are
					' overridden afterwards.
					Me.m_frm.GridPendientes.SetColumnCellType(intColumn, Forms.WinDataGrid.CellTypes.TextBox)
					Me.m_frm.GridPendientes.Binder.InternalColumns(intColumn).StyleInfo.VerticalAlignment = GridVerticalAlignment.Top
				Next
				' marca una altura de 28 para todas las  filas
				Me.m_frm.GridPendientes.SetRowHeight(1, .Binder.RecordCount, 28)
				' Rows get a height of 28 and the header row 35 before the per-column settings.
				Me.m_frm.GridPendientes.ChangeDisplayMode(DisplayModes.Edit)
				' borde del grid
				.BorderStyle = BorderStyle.FixedSingle
				.Refresh()
				'Cambia el tamaño de la cabecera del grid
				.SetRowHeight(0, 0, 35)
				' tipos de celda de determinadas columnas
				Me.m_frm.GridPendientes.SetColumnCellType(CInt(columnas.Cod_Col), Forms.WinDataGrid.CellTypes.TextBox)
				Me.m_frm.GridPendientes.SetColumnCellType(CInt(columnas.Expediente_Codigo), Forms.WinDataGrid.CellTypes.TextBox)
				Me.m_frm.GridPendientes.SetColumnCellType(CInt(columnas.Id_Tipo), Forms.WinDataGrid.CellTypes.TextBox)
				'Tramitación
				Me.m_frm.GridPendientes.SetColumnCellType(CInt(columnas.Id_Tipo_Tramitacion), Forms.WinDataGrid.CellTypes.ComboBox)
				Me.m_frm.GridPendientes.SetColumnCellType(CInt(columnas.Id_Estatus), Forms.WinDataGrid.CellTypes.TextBox)
				Me.m_frm.GridPendientes.SetColumnCellType(CInt(columnas.Motivo_Modificaciones), Forms.WinDataGrid.CellTypes.TextBox)
				' anchura de las columnas en píxels
				.SetColWidth(1, 21, New Integer() {40, 0, 0, 0, 60, 0, 60, 60, 70, 90, 90, 90, 90, 310, 0, 0, 0, 0, 0, 20, 20})
				'fijar formato de las columnas de fecha
				.Binder.InternalColumns(CInt(columnas.Fecha_Registro)).StyleInfo.Format = "dd-MM-yy HH: mm"
				.Binder.InternalColumns(CInt(columnas.Fecha_Procesado)).StyleInfo.Format = "dd-MM-yy HH:mm"

				' The tramitación column becomes a drop-down over the cached tramitaciones table:
				' it stores Id_Tipo_Tramitacion as a Byte, shows Nombre, and ExclusiveChoiceList
				' accepts only listed entries.
				.Binder.InternalColumns(CInt(columnas.Id_Tipo_Tramitacion)).StyleInfo.DataSource = m_dSetTipos.Tables("Tipos_Copia_Autenticada_Tramitaciones")
				.Binder.InternalColumns(CInt(columnas.Id_Tipo_Tramitacion)).StyleInfo.ValueMember = m_dSetTipos.Tables("Tipos_Copia_Autenticada_Tramitaciones").Columns("Id_Tipo_Tramitacion").ColumnName
				.Binder.InternalColumns(CInt(columnas.Id_Tipo_Tramitacion)).StyleInfo.DisplayMember = m_dSetTipos.Tables("Tipos_Copia_Autenticada_Tramitaciones").Columns("Nombre").ColumnName
				.Binder.InternalColumns(CInt(columnas.Id_Tipo_Tramitacion)).StyleInfo.CellValueType = System.Type.GetType("System.Byte")
				.Binder.InternalColumns(CInt(columnas.Id_Tipo_Tramitacion)).StyleInfo.ExclusiveChoiceList = True
				' se fija la longitud de las entradas para que no den error los procesos de verificación
				.Binder.InternalColumns(CInt(columnas.Id_Tipo)).StyleInfo.MaxLength = 2
				' oculta columnas de BBDD
				'id expediente, id documento, tipo expediente
				.SetColHidden(2, 4, True)
				.SetColHidden(7, 6, True)
				' oculta columnas de control
				.SetColHidden(15, 18, True)
				' Grid columns 2–4 (Nombre, Hash, Id_Expediente), 15–18 (the four _Registrado
				' columns) and 19 (Verificado) are hidden. The width array above has 21 entries
				' for grid columns 1 to 21, one per columnas member, with 20 pixels for the
				' Archivo and V icon columns.
				.SetColHidden(19, 19, True)
				' renombrar columnas
				Me.m_frm.GridPendientes.ChangeLanguage(ResourcesPool.Manager)
				' Set after ChangeLanguage, so the resource headers that call applies do not
				' replace it.
				.Binder.InternalColumns(CInt(columnas.Id_Copia)).HeaderText = "Id"
	
				.Refresh()
				' EndUpdate and ResumeLayout close the BeginUpdate and SuspendLayout opened at the
				' top.
				.EndUpdate(True)
				.ResumeLayout()
			End With
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub
	''' <summary>
	''' Applies the pending grid's styling to the processed table without suspending layout;
	''' Id_Documento gets a visible 40-pixel width and Fecha_Procesado is headed "Procesado".
	''' </summary>
	Private Sub Configura_Columnas_GridProcesados()
		Try

			Dim intColumn As Integer
			With Me.m_frm.GridProcesados
				' preparación del grid para no añadir ni borrar filas
				.EnableAddNew = False
				.EnableRemove = False
				.Bind(Me.m_dsetDatosProcesados.Tables(0))
				Me.m_frm.GridProcesados.ChangeDisplayMode(DisplayModes.Edit)
				' borde del grid
				.BorderStyle = BorderStyle.FixedSingle
				.Refresh()
				'Cambia el tamaño de la cabecera del grid
				.SetRowHeight(0, 0, 35)
				' fijación del tipo de colunas ao grid
				For intColumn = 0 To .Binder.DataSource.columns.count - 1
					.SetColumnCellType(intColumn, Forms.WinDataGrid.CellTypes.TextBox)
					.Binder.InternalColumns(intColumn).StyleInfo.VerticalAlignment = GridVerticalAlignment.Top
				Next
				.SetRowHeight(1, .Binder.RecordCount - 1, 25)
				' tramitación
				Me.m_frm.GridProcesados.SetColumnCellType(CInt(columnas.Id_Tipo_Tramitacion), Forms.WinDataGrid.CellTypes.ComboBox)
				' anchura de las columnas en píxels
				.SetColWidth(1, 21, New Integer() {40, 0, 0, 0, 60, 40, 60, 60, 70, 90, 90, 90, 90, 310, 0, 0, 0, 0, 0, 20, 20})
				'fijar formato de las columnas de fecha
				.Binder.InternalColumns(CInt(columnas.Fecha_Registro)).StyleInfo.Format = "dd-MM-yy HH: mm"
				.Binder.InternalColumns(CInt(columnas.Fecha_Procesado)).StyleInfo.Format = "dd-MM-yy HH:mm"

				.Binder.InternalColumns(CInt(columnas.Id_Tipo_Tramitacion)).StyleInfo.DataSource = m_dSetTipos.Tables("Tipos_Copia_Autenticada_Tramitaciones")
				.Binder.InternalColumns(CInt(columnas.Id_Tipo_Tramitacion)).StyleInfo.ValueMember = m_dSetTipos.Tables("Tipos_Copia_Autenticada_Tramitaciones").Columns("Id_Tipo_Tramitacion").ColumnName
				.Binder.InternalColumns(CInt(columnas.Id_Tipo_Tramitacion)).StyleInfo.DisplayMember = m_dSetTipos.Tables("Tipos_Copia_Autenticada_Tramitaciones").Columns("Nombre").ColumnName
				.Binder.InternalColumns(CInt(columnas.Id_Tipo_Tramitacion)).StyleInfo.CellValueType = System.Type.GetType("System.Byte")
				.Binder.InternalColumns(CInt(columnas.Id_Tipo_Tramitacion)).StyleInfo.ExclusiveChoiceList = True
				' se fija la longitud de las entradas para que no den error los procesos de verificación
				.Binder.InternalColumns(CInt(columnas.Id_Tipo)).StyleInfo.MaxLength = 2
				' oculta columnas de BBDD
				'id expediente, id documento, tipo expediente	
				.SetColHidden(2, 4, True)
				' oculta columnas de control
				.SetColHidden(15, 18, True)
				.SetColHidden(19, 19, True)
				' forzar el modo grid 
				Me.m_frm.GridProcesados.ChangeDisplayMode(DisplayModes.Edit)
				Me.m_frm.GridProcesados.ChangeLanguage(ResourcesPool.Manager)
				' Headers are fixed after ChangeLanguage, as in the pending grid, so resource text
				' does not overwrite them.
				.Binder.InternalColumns(CInt(columnas.Fecha_Procesado)).HeaderText = "Procesado"
				.Binder.InternalColumns(CInt(columnas.Id_Copia)).HeaderText = "Id"
				.Refresh()
			End With
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Paints the two appended columns of either grid: a PDF icon in Archivo and a verification
	''' icon in V, both on a near-white background.
	''' </summary>
	Friend Sub Grid_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
		Try
			Dim grid As WinDataGrid

			grid = CType(sender, WinDataGrid)

			If grid IsNot Nothing Then
				' CHEQUEA QUE NO SE ESTÁ PROCESANDO UNA FILA CABECERA Y QUE EXISTEN FILAS CON DATOS EN EL GRID
				If grid.Binder.RecordCount > 0 And e.RowIndex > grid.Model.Rows.HeaderCount Then
					' Only data rows are styled; empty grids and header rows are left as they are.
					If e.ColIndex = CInt(columnas.Archivo) + 1 Then
						e.Style.BackColor = Color.FromArgb(254, 254, 254)
						' pone el icono de pdf en la columna de archivo
						If grid(e.RowIndex, CInt(columnas.Archivo) + 1).Text = "" Then
							' AñadirColumnas defaults the Ar column to an empty string, so the PDF
							' icon shows on each row that still holds that default.
							e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgiconopdf_16")
						End If
					End If
					If e.ColIndex = CInt(columnas.V) + 1 Then
						e.Style.BackColor = Color.FromArgb(254, 254, 254)
						' pone el icono segun el estado de verificación
						If grid(e.RowIndex, CInt(columnas.Verificado) + 1).Text = "1" Then 
							' Verificado "1" shows the correct icon and "0" the incidence icon;
							' any other text leaves the V cell without an icon.
							e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgCorrecto")
						Else
							If grid(e.RowIndex, CInt(columnas.Verificado) + 1).Text = "0" Then
								e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoIncidenciaNoMarcadaRetiene")

							End If

						End If
					End If

				End If

			End If
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Commits the pending grid's current cell edit whenever its editing control loses focus, so
	''' the bound data holds what was typed.
	''' </summary>
	Friend Sub CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
		Try
			' confirma los cambios en el grid pendientes
			Dim gcell As GridCurrentCell = Me.m_frm.GridPendientes.CurrentCell
			gcell.ConfirmChanges()

		Catch erflex As LogSavedException
			' quita el wait cursor del control principal en caso de error
			m_frm.Cursor = Cursors.Default
			Throw erflex
		Catch ex As Exception
			' quita el wait cursor del control principal en caso de error
			m_frm.Cursor = Cursors.Default
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Clicks on col or expediente code open the expediente only while the grid is not editable, so
	''' verification edits are not interrupted; clicks on Archivo open the file in either mode.
	''' </summary>
	Friend Sub Grid_CellClick_Pendientes(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
		Try
			Dim grid As WinDataGrid
			grid = m_frm.GridPendientes
			'Si el grid no está en edición 
			If grid.EnableEdit = False Then
				'Si se ha pulsado la columna del colegio o la del código de expediente se muestra la ficha del expediente
				If e.RowIndex > 0 AndAlso (grid.CurrentCell.ColIndex = CInt(columnas.Cod_Col) + 1 Or grid.CurrentCell.ColIndex = CInt(columnas.Expediente_Codigo) + 1) Then
					m_frm.Cursor = Cursors.WaitCursor
					' The current cell moves to column 1 without activating an editor, so the
					' clicked cell does not start editing.
					grid.CurrentCell.SetCurrentCellNoActivate(grid.CurrentCell.RowIndex, 1)
					IrAlExpediente(m_frm.GridPendientes)
					m_frm.Cursor = Cursors.Default
				End If
			End If
			If e.RowIndex > 0 AndAlso grid.CurrentCell.ColIndex = CInt(columnas.Archivo) + 1 Then
				m_frm.Cursor = Cursors.WaitCursor
				grid.CurrentCell.SetCurrentCellNoActivate(grid.CurrentCell.RowIndex, 1)
				MenuVerArchivo(sender)
				m_frm.Cursor = Cursors.Default
			End If


		Catch erflex As LogSavedException
			' quita el wait cursor del control principal en caso de error
			m_frm.Cursor = Cursors.Default
			Throw erflex
		Catch ex As Exception
			' quita el wait cursor del control principal en caso de error
			m_frm.Cursor = Cursors.Default
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Same handling as the pending grid but without an edit-mode check, so col and expediente
	''' clicks always open the expediente.
	''' </summary>
	Friend Sub Grid_CellClick_Procesados(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
		Try
			Dim grid As WinDataGrid
			grid = m_frm.GridProcesados
			'Si se ha pulsado la columna del colegio o la del código de expediente se muestra la ficha del expediente
			If e.RowIndex > 0 AndAlso (grid.CurrentCell.ColIndex = CInt(columnas.Cod_Col) + 1 Or grid.CurrentCell.ColIndex = CInt(columnas.Expediente_Codigo) + 1) Then
				m_frm.Cursor = Cursors.WaitCursor
				grid.CurrentCell.SetCurrentCellNoActivate(grid.CurrentCell.RowIndex, 1)
				IrAlExpediente(m_frm.GridProcesados)
				m_frm.Cursor = Cursors.Default
			End If
			If e.RowIndex > 0 AndAlso grid.CurrentCell.ColIndex = CInt(columnas.Archivo) + 1 Then
				m_frm.Cursor = Cursors.WaitCursor
				grid.CurrentCell.SetCurrentCellNoActivate(grid.CurrentCell.RowIndex, 1)
				MenuVerArchivo(sender)
				m_frm.Cursor = Cursors.Default
			End If

		Catch erflex As LogSavedException
			' quita el wait cursor del control principal en caso de error
			m_frm.Cursor = Cursors.Default
			Throw erflex
		Catch ex As Exception
			' quita el wait cursor del control principal en caso de error
			m_frm.Cursor = Cursors.Default
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub
	''' <summary>
	''' Appends the string columns Ar and V, defaulting to empty strings, that back the Archivo and
	''' V enum members; Contains guards make repeated calls on the same table harmless.
	''' </summary>
	Private Sub AñadirColumnas(ByVal dTable As DataTable)
		Try
			' Añadir Columnas para el control de incidencias
			' las dos últimas columnas cubren el control de errores
			If Not dTable.Columns.Contains("Ar") Then
				dTable.Columns.Add("Ar", System.Type.GetType("System.String"))
				dTable.Columns("Ar").DefaultValue = ""
			End If
			If Not dTable.Columns.Contains("V") Then
				dTable.Columns.Add("V", System.Type.GetType("System.String"))
				dTable.Columns("V").DefaultValue = ""
			End If

		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub
	
	''' <summary>
	''' Opens the expediente of the grid's current row by raising FormShow with a new
	''' FormExpediente.
	''' </summary>
	Friend Sub IrAlExpediente(ByVal grid As Forms.WinDataGrid)

		Dim frm As FormExpediente
		Dim iIdExpediente As Integer

		Try
			With grid
				If grid.Binder.RecordCount > 0 Then
					' Row -1 means there is no current cell and row 0 is the header; both are
					' skipped.
					If Not .CurrentCell.RowIndex = -1 And .CurrentCell.RowIndex <> 0 Then
						If .Item(.CurrentCell.RowIndex, CInt(columnas.Id_Expediente) + 1).Text <> "" Then
							iIdExpediente = CInt(.Item(.CurrentCell.RowIndex, CInt(columnas.Id_Expediente) + 1).Text)
							' An id of 0 or less shows an error instead of opening the form.
							If iIdExpediente > 0 Then
								frm = New FormExpediente(iIdExpediente)
								RaiseEvent FormShow(frm, True)
							Else
								WinMsgForm.ShowError("Expediente inexistente")
							End If
						End If
					End If
				End If
			End With
		Catch erflex As LogSavedException
			Throw erflex
		Catch ex As Exception
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try

	End Sub
	''' <summary>
	''' Downloads the current row's file from the configured server folder to a local folder and
	''' opens it.
	''' </summary>
	Friend Sub MenuVerArchivo(ByVal Grid As Forms.WinDataGrid)
		Dim sNombreTemporal As String
		Dim sNombreArchivo As String
		Dim sCarpetaArchivos As String
		Dim sRutaArchivos As String
		Dim oClienteFicheroSeguro As Seguridad.ClienteFicherosSeguro

		Dim oEntidad As New SolteVan.ComponentesDeServidor.Entidad
		Try

			With Grid
				If .Binder.RecordCount > 0 And .CurrentCell.RowIndex > .Model.Rows.HeaderCount Then
					m_frm.Cursor = Cursors.WaitCursor
					'Descarga del fichero desde remoto a ruta local
					' obtiene la carpeta de archivos pdf 
					sCarpetaArchivos = CStr(oEntidad.GetPathConfig("CopiaAutenticadaPdfsLeidosPath"))
					' The server folder comes from the CopiaAutenticadaPdfsLeidosPath setting and
					' the file name from the hidden Nombre column.
					sNombreArchivo = .Item(.CurrentCell.RowIndex, CInt(columnas.Nombre) + 1).Text
					If sNombreArchivo <> "" Then
						'Obtiene la ruta del archivo en el servidor y la ruta local
						sNombreTemporal = IO.Path.Combine(sCarpetaArchivos, sNombreArchivo)
						' Path.Combine returns its second argument when that argument is rooted:
						' if the configured download folder resolves to an absolute path, the
						' StartupPath combine below leaves it unchanged, otherwise the path
						' becomes relative to the startup folder.
						sRutaArchivos = IO.Path.Combine(Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionDescargadaDocumentos"), sNombreArchivo)
						sRutaArchivos = IO.Path.Combine(System.Windows.Forms.Application.StartupPath, sRutaArchivos)
						' descarga del fichero del servidor a local y lo abre
						oClienteFicheroSeguro = New Seguridad.ClienteFicherosSeguro
						' The file is opened only when the download reports success; a failed
						' download shows no message.
						If oClienteFicheroSeguro.UnSecureReceiveZipFile(sRutaArchivos, sNombreTemporal) Then
							Generic.ServiceComponents.IOUtils.StartFile(sRutaArchivos)
						End If
					Else
						' An empty Nombre cell gets the download error text from the resource
						' pool.
						WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorDescargaFichero"))
					End If
				End If
			End With

		Catch erflex As LogSavedException
			m_frm.Cursor = Cursors.Default
			Throw erflex
		Catch ex As Exception
			m_frm.Cursor = Cursors.Default
			Log.Client.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			oEntidad = Nothing
		End Try
	End Sub
#End Region

#Region " Enumeraciones "

	''' <summary>
	''' Order of the bound table's columns: members up to Verificado come from the
	''' GetCopiasAutenticadas result, and Archivo and V are the columns AñadirColumnas appends.
	''' Binder.InternalColumns use the value directly, while grid cell access adds one for the
	''' row-header column.
	''' </summary>
	Friend Enum columnas
		Id_Copia
		Nombre
		Hash
		Id_Expediente
		Expediente_Codigo
		Id_Documento
		Cod_Col
		Id_Tipo
		Id_Tipo_Tramitacion
		Usuario_Centro
		Id_Estatus
		Fecha_Registro
		Fecha_Procesado
		Motivo_Modificaciones
		Expediente_Codigo_Registrado
		Id_Tipo_Registrado
		Id_Tipo_Tramitacion_Registrado
		Cod_Col_Registrado
		Verificado
		Archivo
		V
	End Enum
#End Region

End Class
