' Drives the professional-company registration form for one member, identified by the form's
' m_iIdColegiado. It loads that member's registrations through Arquitecto, shows either the
' current or the removed ones in a grid, and runs two flows: adding a registration, and marking
' one as removed with a reason. CargarDatosRegistro is the common reload path: it resets the form
' to browse mode, loads the reason types, refetches the registrations and rebinds the grid. Every
' successful insert or removal ends with that reload. Municipality and removal-reason lists are
' fetched once through CacheBDCliente and kept in m_dSetConcellos and m_dSetTipos. Most methods
' log unexpected exceptions and rethrow them as LogSavedException; ChangeLanguage and three menu
' handlers show an error message instead.
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports System.Configuration

Imports Generic.Databases
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor
Imports Gui
Imports Gui.Forms
Imports SolteVan.EvlaRex.InformesEImpresion
Public Class FormRegistroSociedadCode
	Private Const EXTENSION_FICHERO_PDF As String = ".pdf"
	Private Const KEY_ERROR_DESCARGA_FICHERO As String = "TextErrorDescargaFichero"
	Private Const KEY_RUTA_CERTIFICADO_TORTAFEN As String = "RutaCertificadoTORTAFEN"
	' VARIABLES UTILIZADAS EN EL FORMULARIO
       Private m_frmMeFormRegistroSociedad As FormRegistroSociedad
       Private oArrayRecursosImagenes() As String = {"imgIconoFichero"}

	''' <summary>
	''' Registrations of the member as returned by GetRegistrosSociedad; replaced wholesale on every
	''' reload, and its first table feeds both the grid view and the new-registration check.
	''' </summary>
	Private m_dSetRegistro As DataSet
	''' <summary>
	''' Per-instance cache of the municipality table; CargaComboMunicipios fetches it only while the
	''' "TIPOS_Municipios" table is absent.
	''' </summary>
	Private m_dSetConcellos As DataSet
       ''' <summary>
       ''' Per-instance cache of removal reasons, filled once by CargarTipos and read by both the
       ''' grid's reason column and the removal combo.
       ''' </summary>
       Private m_dSetTipos As DataSet
	''' <summary>
	''' The grid's bound view, which is the registration table's DefaultView, so every call to
	''' GetDataViewRegistros returns this same object with a new filter.
	''' </summary>
	Private m_dView As DataView
	Private m_iCurrentLanguage As LanguagesClass.Languages
	''' <summary>
	''' Stays False until ChangeLanguage runs once, so the first call always records the language.
	''' </summary>
	Private m_bLenguajeCargado As Boolean
	Private m_sRutaDocumentos As String

	''' <summary>
	''' Id of the registration chosen for removal; 0 means none is chosen, and CargarDatosRegistro
	''' resets it to 0 on every reload.
	''' </summary>
	Private m_iIdRegistroEliminar As Integer
	''' <summary>
	''' Set only in FormRegistroSociedad_Load and only when PermisosUsuario exists; otherwise it
	''' stays False.
	''' </summary>
	Private m_bPermisoArq As Boolean

	' ESTRUCTURAS POSIBLES DEL GRID

	Private Enum Columnas
		Id_Registro = 0
		Id_Colegiado_Sociedad
		Notario
		Lugar
		Protocolo
		Fecha_Inscripcion
		Fecha_Escrituras
		Fecha_Alta
		Fecha_Baja
		Historico
		Ultima_Modificacion_Fecha
		Ultima_Modificacion_Usuario
	End Enum

	''' <summary>
	''' Asks the host to display a child form; MenuDocumentacion raises it with bTieneHijos set to
	''' True.
	''' </summary>
	Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

	Public Sub New(ByRef frmFormRegistroSociedad As FormRegistroSociedad)
		Try
			m_frmMeFormRegistroSociedad = frmFormRegistroSociedad
			' The title combines the localized "TextRegistro" text, " Soc. " and the member id, so
			' member 12 gives "<text> Soc. 12".
			m_frmMeFormRegistroSociedad.Text = ResourcesPool.GetString("TextRegistro") & " Soc. " & m_frmMeFormRegistroSociedad.m_iIdColegiado
			m_iCurrentLanguage = ResourcesPool.ActualLanguage
               ' Both caches start as empty DataSets so the later table-name checks find Nothing
               ' rather than failing on a null DataSet.
               m_dSetConcellos = New DataSet
               m_dSetTipos = New DataSet

		Catch eLog As LogSavedException
			Throw eLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' This sub handles all language changes
	''' </summary>
	''' <param name="oMultiLanguage">ResourcesPool object used within entire application.</param>
	''' <remarks></remarks>
	Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
		Try
			' Runs on the first call, or whenever the language differs from the recorded one. It
			' only records the language: cached tables and the grid keep the language they were
			' loaded in.
			If Not (m_iCurrentLanguage = ResourcesPool.ActualLanguage And m_bLenguajeCargado) Then
				m_bLenguajeCargado = True
				m_iCurrentLanguage = ResourcesPool.ActualLanguage
			End If
		Catch eLog As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	Friend Sub FormRegistroSociedad_Load()
		Try
			' The permission check below has to come after this reload, because
			' InicializarFormularioRegistro re-enables both menus unconditionally.
			Me.CargarDatosRegistro()
			Me.CargaComboMunicipios()
               If Not PermisosUsuario Is Nothing Then
                   m_bPermisoArq = PermisosUsuario.TienePermisosPara(Funcionalidades.GestionDeArquitectos)
                   If Not m_bPermisoArq Then
                       m_frmMeFormRegistroSociedad.WinMenuNuevaInscripcion.Enabled = False
                       m_frmMeFormRegistroSociedad.WinMenuEliminarInscripcion.Enabled = False
                   End If
               End If
		Catch eLog As LogSavedException
			Throw eLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	Friend Sub WinRbtVigentes_CheckedChanged()
		Try
			Me.ConfiguraGridRegistro()
               If m_bPermisoArq Then
               ' Removal is offered only while current registrations are listed and only to users
               ' with architect-management permission.
               m_frmMeFormRegistroSociedad.WinMenuEliminarInscripcion.Enabled = m_frmMeFormRegistroSociedad.rbtVigentes.Checked
                   End If
			' Removed registrations are read-only; current ones return the grid to edit display
			' mode.
			If m_frmMeFormRegistroSociedad.rbtEliminados.Checked Then
				m_frmMeFormRegistroSociedad.GridRegistro.ChangeDisplayMode(DisplayModes.View)
			Else
				m_frmMeFormRegistroSociedad.GridRegistro.ChangeDisplayMode(DisplayModes.Edit)
			End If
		Catch eLog As LogSavedException
			Throw eLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	Friend Sub WinButtonAceptar_Click()
		Dim oArquitectos As Arquitecto
		Dim strConfirmacion As String
		Try
			' Nothing is saved unless both the notary and municipality texts are non-blank and the
			' user confirms with OK.
			If ComprobarCamposObligatorios() Then
				strConfirmacion = ResourcesPool.GetString("TextConfirmacionAltaRegistro") & m_frmMeFormRegistroSociedad.m_iIdColegiado & ResourcesPool.GetString("TextConfirmacionAltaRegistro2") & _
					m_frmMeFormRegistroSociedad.txtNotario.Text & ResourcesPool.GetString("TextConfirmacionAltaRegistro3") & m_frmMeFormRegistroSociedad.cmbConcellos.Text
				If WinMsgForm.ShowQuestion(strConfirmacion, MessageBoxButtons.OKCancel) = DialogResult.OK Then
					oArquitectos = New Arquitecto
                       ' The municipality is sent as the combo's trimmed display text, not its
                       ' Id_Area value; the dates come straight from the pickers.
                       oArquitectos.InsertRegistroSociedad(m_frmMeFormRegistroSociedad.m_iIdColegiado, m_frmMeFormRegistroSociedad.txtNotario.Text.Trim, m_frmMeFormRegistroSociedad.cmbConcellos.Text.Trim, m_frmMeFormRegistroSociedad.dtpFechaInscripcion.Value, m_frmMeFormRegistroSociedad.dtpFechaEscrituras.Value, m_frmMeFormRegistroSociedad.TextBoxProtocolo.Text.Trim, EstadoDeUsuario.UsuarioConectado)
					Me.CargarDatosRegistro()
				End If
			End If
		Catch eLog As LogSavedException
			Throw eLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			oArquitectos = Nothing
		End Try
	End Sub

	Friend Sub WinButtonAceptarEliminacion_Click()
		Dim iMotivoBaja As Integer
		Dim oArquitectos As Arquitecto
		Try
			' Does nothing unless MenuEliminarInscripcion picked a registration, since the id is 0
			' after every reload.
			If m_iIdRegistroEliminar <> 0 Then
				If m_frmMeFormRegistroSociedad.cmbTiposBorrado.SelectedIndex > -1 Then
					' The reason sent is the item's bound value, the reason id.
					iMotivoBaja = CInt(m_frmMeFormRegistroSociedad.cmbTiposBorrado.SelectedValue)
					oArquitectos = New Arquitecto
                       oArquitectos.UpdateFechaBajaRegistroSociedad(m_iIdRegistroEliminar, iMotivoBaja, EstadoDeUsuario.UsuarioConectado)
					' Reloading also resets the pending id to 0 and hides the removal panel, so a
					' second click cannot resend the same removal.
					Me.CargarDatosRegistro()
				Else
					WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
				End If
			End If
		Catch eLog As LogSavedException
			Throw eLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			oArquitectos = Nothing
		End Try
	End Sub

	Friend Sub Refrescar()
		Try
			' Refreshing repeats the full load, including fetching the registrations again and
			' reapplying the permission-based menu state.
			Me.FormRegistroSociedad_Load()
		Catch eLog As LogSavedException
			Throw eLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	Friend Sub MenuNuevaInscripcion()
		Dim dView As DataView
		Try
			' A separate view counts the current rows, so the shared view and the grid keep
			' their filter. A new registration is only offered while the member has no current
			' registration.
			dView = New DataView(m_dSetRegistro.Tables(0), "Fecha_Baja IS NULL ", "", DataViewRowState.CurrentRows)
			If dView.Count = 0 Then
				' While the entry panel is open, the grid, filter options and both menus are
				' locked. They come back only through InicializarFormularioRegistro on the next
				' reload.
				m_frmMeFormRegistroSociedad.GridRegistro.ChangeDisplayMode(DisplayModes.View)
				m_frmMeFormRegistroSociedad.rbtVigentes.ChangeDisplayMode(DisplayModes.View)
				m_frmMeFormRegistroSociedad.rbtEliminados.ChangeDisplayMode(DisplayModes.View)

				m_frmMeFormRegistroSociedad.WinMenuEliminarInscripcion.Enabled = False
				m_frmMeFormRegistroSociedad.WinMenuNuevaInscripcion.Enabled = False

				m_frmMeFormRegistroSociedad.grpInscripcionMercantil.Visible = True
				m_frmMeFormRegistroSociedad.PanelRedondo2.Visible = True

				m_frmMeFormRegistroSociedad.txtNotario.Text = ""
				m_frmMeFormRegistroSociedad.cmbConcellos.Text = ""
				m_frmMeFormRegistroSociedad.dtpFechaInscripcion.Value = Now
				m_frmMeFormRegistroSociedad.dtpFechaEscrituras.Value = Now
				m_frmMeFormRegistroSociedad.txtNotario.Focus()
				m_frmMeFormRegistroSociedad.cmbConcellos.Enabled = True
				' Date pickers start at the current moment and the municipality selection is
				' reset, so no previous entry carries over. The protocol box is left as it was.
				m_frmMeFormRegistroSociedad.cmbConcellos.SelectedValue = 0
			Else
				WinMsgForm.ShowError(ResourcesPool.GetString("TextInscripcionActiva"))
			End If
		Catch eLog As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	Friend Sub MenuEliminarInscripcion()
		Dim iFila As Integer
		Try
			' Both conditions are always evaluated, because And does not short-circuit, so m_dView
			' must already be bound. Row index 0 never starts a removal.
			If Me.m_frmMeFormRegistroSociedad.GridRegistro.CurrentCell.RowIndex > 0 And m_dView.Count > 0 Then
				m_frmMeFormRegistroSociedad.WinMenuEliminarInscripcion.Enabled = False
				m_frmMeFormRegistroSociedad.WinMenuNuevaInscripcion.Enabled = False
				m_frmMeFormRegistroSociedad.GridRegistro.ChangeDisplayMode(DisplayModes.View)
				m_frmMeFormRegistroSociedad.rbtVigentes.ChangeDisplayMode(DisplayModes.View)
				m_frmMeFormRegistroSociedad.rbtEliminados.ChangeDisplayMode(DisplayModes.View)
				m_frmMeFormRegistroSociedad.grpDatosEliminacion.Visible = True
				' Reads the cell at grid column 1, the Id_Colegiado_Sociedad value, in the current
				' row. That column is hidden by ConfiguraGridRegistro, and the value becomes the
				' id sent to UpdateFechaBajaRegistroSociedad.
				iFila = Me.m_frmMeFormRegistroSociedad.GridRegistro.CurrentCell.RowIndex
				m_iIdRegistroEliminar = CInt(m_frmMeFormRegistroSociedad.GridRegistro(iFila, Columnas.Id_Colegiado_Sociedad).Text)
				Me.CargaComboTiposBorrado()
			End If
		Catch eLog As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	Friend Sub MenuVerOcultarHistorico()
		Try
			' Only flips which of the two options is checked; rebuilding the grid is left to
			' WinRbtVigentes_CheckedChanged.
			If m_frmMeFormRegistroSociedad.rbtVigentes.Checked Then
				m_frmMeFormRegistroSociedad.rbtEliminados.Checked = True
			Else
				m_frmMeFormRegistroSociedad.rbtVigentes.Checked = True
			End If
		Catch eLog As LogSavedException
			WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			WinMsgForm.ShowError(ResourcesPool.DefaultError)
		End Try
	End Sub

	Friend Sub MenuDocumentacion()
		Dim oFormDocumentacion As FormDocumentacion
		Dim oEntidades As Entidad
		Dim strPath As String
		Dim strConfigKey As String
		Try
			oEntidades = New Entidad
			' The base folder comes from entity configuration, and the second setting comes from
			' the application config file. The member's own subfolder is the member id followed by
			' a backslash, for example "12\".
			strPath = oEntidades.GetPathConfig("DocumentacionColegiados")

			strConfigKey = ConfigurationSettings.AppSettings.Get("DocumentacionDescargadaColegiados")
			oFormDocumentacion = New FormDocumentacion(ResourcesPool.GetString("TextDocumentacionAsociada") & " " & ResourcesPool.GetString("TextCol") & " " & m_frmMeFormRegistroSociedad.m_iIdColegiado, strPath, strConfigKey, CStr(m_frmMeFormRegistroSociedad.m_iIdColegiado) & "\")
			' The form is not shown here; displaying it is left to whoever handles FormShow.
			RaiseEvent FormShow(oFormDocumentacion, True)
		Catch eLog As LogSavedException
			Throw eLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

       Private Sub ConfiguraGridRegistro()
           Try
               If m_frmMeFormRegistroSociedad.rbtVigentes.Checked Then
                   m_dView = GetDataViewRegistros(True)
               Else
                   m_dView = GetDataViewRegistros(False)
               End If
               ' The grid is only browsed: adding, removing and direct editing are off. Data
               ' columns 1–2 and 8–12 are hidden before binding, and the filter choice only
               ' changes which rows the same view exposes.
               With Me.m_frmMeFormRegistroSociedad.GridRegistro
                   .EnableAddNew = False
                   .EnableRemove = False
                   .EnableEdit = False
                   .SetColHidden(1, 2, True)
                   .SetColHidden(8, 12, True)
                   .Bind(m_dView)
                   .ChangeLanguage(ResourcesPool.Manager)
                   m_frmMeFormRegistroSociedad.Refresh()

                   .SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)
                   .SetColumnCellType(3, WinDataGrid.CellTypes.TextBox)
                   .SetColumnCellType(5, WinDataGrid.CellTypes.TextBox)
                   .SetColumnCellType(6, WinDataGrid.CellTypes.TextBox)
                   ' For removed registrations, column 9 shows the reason name while keeping the
                   ' Int32 reason id as its value. This needs m_dSetTipos loaded, which
                   ' CargarDatosRegistro does before configuring the grid.
                   If m_frmMeFormRegistroSociedad.rbtEliminados.Checked Then
                       .SetColumnCellType(9, WinDataGrid.CellTypes.ComboBox)
                       .Binder.InternalColumns(9).StyleInfo.DataSource = m_dSetTipos.Tables(0)
                       .Binder.InternalColumns(9).StyleInfo.DisplayMember = m_dSetTipos.Tables(0).Columns("Nombre").ColumnName
                       .Binder.InternalColumns(9).StyleInfo.ValueMember = m_dSetTipos.Tables(0).Columns("Id_Tipo_motivo_Baja").ColumnName
                       .Binder.InternalColumns(9).StyleInfo.CellValueType = _
                       Type.GetType("System.Int32")
                       .Binder.InternalColumns(9).StyleInfo.ExclusiveChoiceList = True
                       .Binder.InternalColumns(9).StyleInfo.HorizontalAlignment = _
                           Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
                   End If
                   .Model.ColWidths.Item(4) = 130
                   .Model.ColWidths.Item(6) = 80
                   .Model.ColWidths.Item(7) = 80
                   .Model.ColWidths.Item(5) = 85

                   ' In the removed view column 10 is made visible at 85 wide, and column 3
                   ' narrows from 279 to 219.
                   If m_frmMeFormRegistroSociedad.rbtEliminados.Checked Then
                       .SetColHidden(10, 10, False)
                       .Model.ColWidths.Item(10) = 85
                       .Model.ColWidths.Item(3) = 219
                   Else
                       .Model.ColWidths.Item(3) = 279
                       .Model.ColWidths.Item(4) = 130
                   End If
                   m_frmMeFormRegistroSociedad.Refresh()
               End With
           Catch eLog As LogSavedException
               Throw eLog
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub

	Private Sub CargaDataSetRegistro()
		Dim oArquitectos As Arquitecto
		Try
			oArquitectos = New Arquitecto
			' The member id is read from the form at call time, so a reload always fetches that
			' member's current data.
			m_dSetRegistro = oArquitectos.GetRegistrosSociedad(m_frmMeFormRegistroSociedad.m_iIdColegiado)
		Catch eLog As LogSavedException
			Throw eLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		Finally
			oArquitectos = Nothing
		End Try
	End Sub

	Private Function GetDataViewRegistros(ByVal bVigentes As Boolean) As DataView
		Dim vDataTable As DataTable
		Dim vDataView As DataView
		Try
			vDataTable = New DataTable
			' The freshly created table is discarded; the view is the shared DefaultView of the
			' loaded table. Changing its RowFilter therefore also changes what any control bound
			' to m_dView shows.
			vDataTable = m_dSetRegistro.Tables(0)
			vDataView = vDataTable.DefaultView
			If bVigentes Then
				vDataView.RowFilter = "Fecha_Baja IS NULL "
			Else
				vDataView.RowFilter = "Fecha_Baja IS NOT NULL "
			End If
			Return vDataView
		Catch eLog As LogSavedException
			Throw eLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function

	Private Sub CargaComboMunicipios()
           Dim drConcellos As DataRow()
           Dim dsConcellos As DataSet = Nothing
		Dim oCache As CacheBDCliente
		Try
               ' The municipality query runs only on the first load; later calls skip rebinding
               ' and only clear the selection.
               If m_dSetConcellos.Tables("TIPOS_Municipios") Is Nothing Then
                   oCache = New CacheBDCliente
                   oCache.DameTablaSelect(m_dSetConcellos, "TIPOS_Municipios", Consultas.sQuerySelectAreasGeograficas(ResourcesPool.ActualLanguage, SolteVan.EvlaRex.Constantes.TipoAreaGeografica.Municipio))

                   drConcellos = m_dSetConcellos.Tables("TIPOS_Municipios").Select()
                   dsConcellos = New DataSet
                   ' The combo is bound to a separate DataSet holding merged copies of the cached
                   ' rows, with key schema added, rather than to the cache itself.
                   dsConcellos.Merge(drConcellos, True, MissingSchemaAction.AddWithKey)
                   With Me.m_frmMeFormRegistroSociedad.cmbConcellos
                       .DataSource = dsConcellos
                       .DisplayMember = "Nombre"
                       .ValueMember = "Id_Area"
                   End With
               End If
               ' A value of -1 leaves the combo with no municipality selected after every load or
               ' refresh.
               Me.m_frmMeFormRegistroSociedad.cmbConcellos.SelectedValue = -1
           Catch ex As LogSavedException
               Throw ex
           Catch oEx As Exception
               LogClient.SaveErrorInRemoteLogFile(oEx)
               Throw New LogSavedException
           Finally
               oCache = Nothing
               If Not dsConcellos Is Nothing Then
                   dsConcellos.Dispose()
               End If
               dsConcellos = Nothing
           End Try
       End Sub

	Private Sub InicializarFormularioRegistro()
		Try
               ' Restores browse mode after an entry or removal flow. Setting rbtVigentes.Checked
               ' makes the grid show current registrations again.
               Me.m_frmMeFormRegistroSociedad.WinMenuEliminarInscripcion.Enabled = True
               Me.m_frmMeFormRegistroSociedad.WinMenuNuevaInscripcion.Enabled = True
               Me.m_frmMeFormRegistroSociedad.GridRegistro.ChangeDisplayMode(DisplayModes.Edit)
               Me.m_frmMeFormRegistroSociedad.rbtVigentes.ChangeDisplayMode(DisplayModes.Edit)
               Me.m_frmMeFormRegistroSociedad.rbtEliminados.ChangeDisplayMode(DisplayModes.Edit)
               Me.m_frmMeFormRegistroSociedad.grpInscripcionMercantil.Visible = False
               Me.m_frmMeFormRegistroSociedad.grpDatosEliminacion.Visible = False
               Me.m_frmMeFormRegistroSociedad.PanelRedondo2.Visible = False
               Me.m_frmMeFormRegistroSociedad.rbtVigentes.Checked = True
		Catch eLog As LogSavedException
			Throw eLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Sub

	Private Function ComprobarCamposObligatorios() As Boolean
		Try
			' Or evaluates both tests; either blank field shows the missing-data message and
			' blocks the save. The protocol is not checked.
			If m_frmMeFormRegistroSociedad.txtNotario.Text.Trim = "" Or m_frmMeFormRegistroSociedad.cmbConcellos.Text.Trim = "" Then
				WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
				Return False
			Else
				Return True
			End If
		Catch eLog As LogSavedException
			Throw eLog
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException
		End Try
	End Function

       Private Sub CargarDatosRegistro()
           Try
               ' Clearing the pending removal first means a failure later in the reload still
               ' leaves no stale id behind.
               m_iIdRegistroEliminar = 0
               Me.InicializarFormularioRegistro()
               ' Order matters: reason types and registrations must both exist before
               ' ConfiguraGridRegistro binds the view and the reason column.
               Me.CargarTipos()
               Me.CargaDataSetRegistro()
               Me.ConfiguraGridRegistro()

           Catch eLog As LogSavedException
               Throw eLog
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub
	Private Sub CargarTipos()
		Try
			' Fetched once per instance, in the language active on the first load, with
			' Id_Tipo_motivo_Baja as its key column.
			If m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja") Is Nothing Then
				Dim dCache As New CacheBDCliente
				dCache.DameTablaEnIdioma(m_dSetTipos, "Tipos_Arq_SociedadesProfesionales_Motivos_Baja", "Id_Tipo_motivo_Baja", ResourcesPool.ActualLanguage)
               End If
           Catch eLog As LogSavedException
               Throw eLog
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub
	Private Sub CargaComboTiposBorrado()
		Dim drTipos As DataRow()
		Dim dsTiposBorrado As DataSet
		Try
			' If the reasons were never loaded the combo is left untouched, so
			' WinButtonAceptarEliminacion_Click will report missing data.
			If Not m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja") Is Nothing Then
				drTipos = m_dSetTipos.Tables("Tipos_Arq_SociedadesProfesionales_Motivos_Baja").Select
				dsTiposBorrado = New DataSet
				dsTiposBorrado.Merge(drTipos, True, MissingSchemaAction.AddWithKey)
				With Me.m_frmMeFormRegistroSociedad.cmbTiposBorrado
                       .DataSource = dsTiposBorrado
                       .DisplayMember = "Nombre"
                       ' The value member is qualified with the table name because the combo's
                       ' data source is the whole DataSet; SelectedValue therefore yields the
                       ' reason id read by the removal confirmation.
                       .ValueMember = "Tipos_Arq_SociedadesProfesionales_Motivos_Baja.Id_Tipo_Motivo_Baja"
				End With
                   Me.m_frmMeFormRegistroSociedad.cmbTiposBorrado.SelectedValue = 0
               End If
           Catch eLog As LogSavedException
               Throw eLog
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub


End Class
