' Keeps a set of label rows from the Documento_Etiquetas_Visado table for one expediente and
' document, shows them one at a time through the form's record navigator, and lets the user add,
' edit, delete and print them. The constructor copies the caller's document, colegiados,
' encargantes, address and technical-data tables, which are used later to prefill a new label.
' FormEtiquetasDeVisado_Load must run next: it configures a TablesManagerData, fetches the rows
' into m_dSetEtiqueta and sets the navigator range. The handlers share m_iRowIndiceActual, a
' 1-based position, to pick the current row, and m_bNuevaEtiqueta to choose between insert and
' update. ModoConsulta and ModoEdicion switch buttons, menu items and the navigator between
' viewing and editing, and PermisosDelegacion can then lock the form to view-only.
Imports SolteVan.EvlaRex
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor
Imports Generic.DataManager
Imports Generic.DataManager.Client
Imports Generic.DataManager.Server
Imports SolteVan.EvlaRex.InformesEImpresion


''' <summary>
''' The Friend methods are the ones reachable from outside the class, named after the form's
''' loading, buttons, menu actions and record navigation. The Private methods are helpers they call,
''' and the controls they touch are reached through the form passed to the constructor.
''' </summary>
Public Class FormEtiquetasDeVisadoCode

#Region "Constantes"

	Const IMAGEN_LOGO_TORTAFEN As String = "logoTORTAFEN"
	''' <summary>
	''' Used as the key of the table inside m_dSetEtiqueta, as the table registered with
	''' TablesManagerData and as the table requested from the server, so all three uses must agree.
	''' </summary>
	Const TABLA_LIBRO_ETIQUETAS As String = "Documento_Etiquetas_Visado"
	'campos tabla documentos
	Const CAMPO_ID_ETIQUETA As String = "Id_Etiqueta"
	''' <summary>
	''' The CAMPO_ constants are column names of the label table, and every one of them that
	''' CargarRowEtiquetas, GuardarCambios or GuardarNuevaEtiqueta reads or writes is registered in
	''' ConfiguraTablesManagerData. Encargantes and Colegiados are also table names in the
	''' constructor's DataSet, and Obra, Municipio, PEM and Superficie are also read from the copied
	''' tables.
	''' </summary>
	Const CAMPO_ID_EXPEDIENTE As String = "Id_Expediente"
	Const CAMPO_EXPEDIENTE_CODIGO As String = "Expediente_Codigo"
	Const CAMPO_ID_DOCUMENTO As String = "Id_Documento"
	Const CAMPO_DOCUMENTO_CODIGO As String = "Documento_Codigo"
	Const CAMPO_FEC_VISADO As String = "Fecha_Visado"
	Const CAMPO_NUMERO_PEGATINAS As String = "Num_Pegatinas"
	Const CAMPO_OBRA As String = "Expediente_Titulo"
	Const CAMPO_SITUACION As String = "Situacion"
	Const CAMPO_MUNICIPIO As String = "Municipio"
	Const CAMPO_TITULO_DOCUMENTO As String = "Documento_Titulo"
	Const CAMPO_SUPERFICIE As String = "Superficie"
	Const CAMPO_PEM As String = "PEM"
	Const CAMPO_COLEGIADOS As String = "Colegiados"
	Const CAMPO_ENCARGANTES As String = "Encargantes"
	Const CAMPO_FECHA_ALTA As String = "Fecha_Alta"


	''' <summary>
	''' EDITAR_INDEX selects the top-level WinContextMenu entry whose sub-items the mode methods
	''' toggle. It is reused as sub-item index 0 and ELIMINAR_INDEX as sub-item 2, while sub-item 1
	''' is written as a literal.
	''' </summary>
	Const EDITAR_INDEX As Int32 = 0
	Const IMPRIMIR_INDEX As Int32 = 1
	Const ELIMINAR_INDEX As Int32 = 2

#End Region

#Region "Atributos"
	''' <summary>
	''' This holds a resource key, not message text. WinButtonGuardar_Click passes it to
	''' ResourcesPool.GetString when the sticker count box is empty.
	''' </summary>
	Private MSG_ERROR_PEGATINAS = "TextNoPegatinas"
	Private m_frmMeFormEtiquetasDeVisado As FormEtiquetasDeVisado
	Private m_oTablesManagerData As TablesManagerData
	Private m_dSetEtiqueta As DataSet
	Private m_iUltimoRecordVisualizado As Integer
	''' <summary>
	''' 1-based position of the displayed row, which the code reads as Rows(m_iRowIndiceActual - 1).
	''' Zero means no row is shown, and WinButtonCancelar_Click then clears the controls instead of
	''' reloading a row.
	''' </summary>
	Private m_iRowIndiceActual As Integer
	''' <summary>
	''' Row count taken at load and after a successful insert. A navigator record number above it
	''' means a new label rather than an existing row.
	''' </summary>
	Private m_iNumRows As Integer
	''' <summary>
	''' When saving, this picks GuardarNuevaEtiqueta (insert) or GuardarCambios (update of the
	''' current row).
	''' </summary>
	Private m_bNuevaEtiqueta As Boolean
	''' <summary>
	''' Set at the end of the first load. Until then
	''' RecordNavigationControlEtiquetas_CurrentRecordChanged ignores record changes, so the
	''' navigator settings made during load cannot load rows or start a new label. Nothing resets
	''' it, so a reload after Eliminar runs with it already True.
	''' </summary>
	Private m_bYaFormLoad As Boolean
	Private m_iIdEtiqueta As Integer
	Private m_oContenidoImprimible As ContenidoImprimible
	''' <summary>
	''' These five tables are copies taken in the constructor. AñadirCamposPorDefecto reads them to
	''' prefill a new label, using row 0 of the document, address and technical-data tables.
	''' </summary>
	Private m_dTableNuevosEncargantes As DataTable
	Private m_dTable_Colegiados As DataTable
	Private m_dTableDocumento As DataTable
	Private m_dTableDirecciones As DataTable
	Private m_dTableDatosTecnicos As DataTable
	Private m_sNuevoTitulo As String
	Private m_sSituacion As String
	Private m_sMunicipio As String
	''' <summary>
	''' Passed to the printing utility. The constructor sets it first, and CargarRowEtiquetas then
	''' replaces it with the ids of each row it shows.
	''' </summary>
	Private m_iIdExpediente As String
	Private m_iIdDocumento As String
	Private m_sColegio As String
	''' <summary>
	''' Set only when TORNERA is False and the lookup in FormEtiquetasDeVisado_Load finds a row.
	''' ControlesModoConsultaDelegacion compares it with the first two characters of
	''' CodigoExpediente.
	''' </summary>
	Private m_sDelegacion As String
	Private m_sDelegacionCodigo As String
	''' <summary>
	''' The document's visado date with the time part dropped; it becomes the default date of a new
	''' label.
	''' </summary>
	Private m_FechaVisado As Date

#End Region

#Region "Constructor"

	''' <summary>
	''' Requires dSetDocumento to contain tables named Encargantes, Colegiados, Documento and
	''' ResumenDatosTecnicos, with at least one row in Documento, and requires DsetDirecciones to
	''' have at least one table. Copy gives this class its own tables, so later changes to the
	''' caller's DataSets are not seen here. No label rows are read yet; FormEtiquetasDeVisado_Load
	''' does that.
	''' </summary>
	Public Sub New(ByRef frmEtiquetasDeVisado As FormEtiquetasDeVisado, ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32, _
									   ByVal dSetDocumento As DataSet, ByVal DsetDirecciones As DataSet)
		Try
			'asociamos el formulario al codigo 
			m_frmMeFormEtiquetasDeVisado = frmEtiquetasDeVisado
			m_dTableNuevosEncargantes = dSetDocumento.Tables(CAMPO_ENCARGANTES).Copy()
			m_dTable_Colegiados = dSetDocumento.Tables(CAMPO_COLEGIADOS).Copy()
			m_dTableDocumento = dSetDocumento.Tables.Item("Documento").Copy()
			m_dTableDirecciones = DsetDirecciones.Tables(0).Copy()
			m_dTableDatosTecnicos = dSetDocumento.Tables("ResumenDatosTecnicos").Copy()
			' Converting with ToShortDateString and back to Date keeps only the day, so a visado
			' stamped 14:30 becomes midnight of the same day. The round trip goes through the
			' current culture's short date format.
			m_FechaVisado = CType(CDate(m_dTableDocumento.Rows(0).Item("fecha_visado")).ToShortDateString, Date)
			m_iIdExpediente = iIdExpediente
			m_iIdDocumento = iIdDocumento

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub

#End Region

#Region "Métodos Generador"
	Public Delegate Sub FormShowEventHandler(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
	Public Event FormShow As FormShowEventHandler


	Friend Sub FormEtiquetasDeVisado_Load()

		Try

			' Outside TORNERA mode, the delegation code is read from the cached delegation table,
			' using the id in the CodDelegacionDigital app setting. If no row matches,
			' m_sDelegacionCodigo keeps whatever value it had.
			If ComponentesDeServidor.Constantes.TORNERA = False Then
				Dim cache As CacheBDCliente = New CacheBDCliente
				Dim dSet As DataSet = New DataSet
				cache.DameTabla(dSet, "Datos_Entidades_Colegios_Delegaciones", "id_entidad_delegacion=" & System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital"))
				If dSet.Tables("Datos_Entidades_Colegios_Delegaciones").Rows.Count > 0 Then
					m_sDelegacionCodigo = dSet.Tables("Datos_Entidades_Colegios_Delegaciones").Rows(0).Item("Codigo_Delegacion")
				End If

			End If

			' These fill the colegio and delegation names and the two code boxes; they do not
			' depend on the label rows loaded next.
			CargarColegioDelegacion()
			CargarDatosExpediente()

			'inicializamos y configuramos TablesAmanagerData
			ConfiguraTablesManagerData()
			'cargamos las pruebas en un dataSet
			CargarDataSetEtiquetas()

			'establecemos el valor del maximo numero de registros a visualizar
			m_iNumRows = m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows.Count

			' With rows, the first one is shown and the navigator spans 1 to the row count. For
			' example, 3 rows give MinRecord 1, CurrentRecord 1 and MaxRecord 3.
			If m_iNumRows > 0 Then
				m_iRowIndiceActual = 1
				CargarRowEtiquetas(m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows(m_iRowIndiceActual - 1))
				With m_frmMeFormEtiquetasDeVisado.RecordNavigationControlEtiquetas
					.MinRecord = 1
					.CurrentRecord = 1
					.MaxRecord = m_iNumRows
				End With
				ModoConsulta()
			Else
				' With no rows, the controls are cleared and the navigator is set to 0..0.
				' m_bNuevaEtiqueta is set to True, yet the form still opens in view mode with Save
				' disabled.
				LimpiarControles()
				With m_frmMeFormEtiquetasDeVisado.RecordNavigationControlEtiquetas
					.MinRecord = 0
					.CurrentRecord = 0
					.MaxRecord = m_iNumRows
				End With
				m_bNuevaEtiqueta = True
				ModoConsulta()
			End If

			m_bYaFormLoad = True

			' Runs last so that its view-only restrictions override what ModoConsulta has just
			' enabled.
			PermisosDelegacion()

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try

	End Sub

	''' <summary>
	''' Keeps the shown row and switches to edit mode. Clearing m_bNuevaEtiqueta makes the next save
	''' update Rows(m_iRowIndiceActual - 1) instead of inserting.
	''' </summary>
	Friend Sub EditarDatos()
		Try

			ModoEdicion()
			m_bNuevaEtiqueta = False

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Discards edits by refilling the controls from the DataSet row, which typing in the controls
	''' does not touch before a save. The navigation handler does not change m_iRowIndiceActual when
	''' it starts a new label, so cancelling a new label brings back the row shown before it. For
	''' example, with row 2 of 3 shown, moving to record 4 and cancelling redisplays row 2 and sets
	''' the navigator back to 2.
	''' </summary>
	Friend Sub WinButtonCancelar_Click()

		Try

			With m_frmMeFormEtiquetasDeVisado

				If m_iRowIndiceActual > 0 Then
					CargarRowEtiquetas(m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows(m_iRowIndiceActual - 1))
				Else
					LimpiarControles()
				End If
				ModoConsulta()

				.RecordNavigationControlEtiquetas.CurrentRecord = m_iRowIndiceActual
				m_bNuevaEtiqueta = False
			End With

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub

	Friend Sub WinButtonGuardar_Click()

		Dim bSaved As Boolean

		Try
			' The save is refused only when the sticker count box is empty; no other box is
			' checked here.
			If m_frmMeFormEtiquetasDeVisado.WinTextBoxNumeroPegatinas.Text <> "" Then
				'los guardamos el DataSet

				If m_bNuevaEtiqueta Then
					' A new row is appended at the end of the table, so its 1-based position
					' equals the new row count. With 3 rows before the insert, the count becomes 4
					' and m_iRowIndiceActual becomes 4, pointing at Rows(3).
					bSaved = GuardarNuevaEtiqueta()
					If bSaved Then
						m_iRowIndiceActual = m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows.Count
					End If
				Else
					' Update path, which overwrites the current row from the controls.
					bSaved = GuardarCambios()
				End If

				'Tratamiento de retorno
				If bSaved Then
					'cambiamos a modo consulta y actualizamos los datos
					m_frmMeFormEtiquetasDeVisado.RecordNavigationControlEtiquetas.MinRecord = 1

					' MinRecord is first raised to 1, because an empty form set it to 0. The saved
					' row is then reloaded into the controls and view mode is restored. A failed
					' save stays in edit mode and shows the default error.
					CargarRowEtiquetas(m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows(m_iRowIndiceActual - 1))
					ModoConsulta()
				Else
					Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
				End If

			Else
				Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(MSG_ERROR_PEGATINAS))
			End If

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Prints the label at m_iRowIndiceActual, so a row must be shown. The utility builds the
	''' content from that row and the expediente and document ids. The configuration form opens
	''' through the form's OnFormShow only when the content has a DataSet.
	''' </summary>
	Friend Sub Imprimir()
		Try
			Dim frm As FormConfiguracionImpresion

			Dim oContenido As New ContenidoImprimible
			Dim oUtilImpresion As UtilidadesImpresion = New UtilidadesImpresion

			oContenido = oUtilImpresion.ConfigurarContenidoImprimibleEtiquetaVisado(Nothing, oContenido, m_iIdExpediente, m_iIdDocumento, m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows(m_iRowIndiceActual - 1))

			If Not oContenido.dSetContenido Is Nothing Then
				frm = New FormConfiguracionImpresion(2, oContenido, EstadoDeUsuario.IdEntidadUsuario, EstadoDeUsuario.CodigoDelegacion)
				m_frmMeFormEtiquetasDeVisado.OnFormShow(frm, True)
			End If

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub

	Friend Sub Eliminar()

		Dim alErrores As ArrayList

		Try
			' Marks the current row as Deleted in the manager's table, which is the same DataTable
			' held in m_dSetEtiqueta, and then saves. When no errors come back, the whole load
			' sequence runs again: the manager and DataSet are rebuilt from the database, and the
			' form shows the first remaining row or the empty state.
			m_oTablesManagerData.dTable.Rows(m_iRowIndiceActual - 1).Delete()
			alErrores = New ArrayList
			alErrores = m_oTablesManagerData.SaveTable("DBCentral")
			If alErrores.Count = 0 Then FormEtiquetasDeVisado_Load()
		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub
	''' <summary>
	''' Ignored until the first load finishes. A record above m_iNumRows starts a new label and
	''' leaves m_iRowIndiceActual unchanged. A record from 1 to m_iNumRows shows that row; for
	''' example, record 2 of 3 loads Rows(1) and sets the index to 2. Record 0 only sets the index
	''' to 0.
	''' </summary>
	Friend Sub RecordNavigationControlEtiquetas_CurrentRecordChanged(ByVal e As Syncfusion.Windows.Forms.CurrentRecordEventArgs)
		Dim iRecord As Int32

		Try
			If m_bYaFormLoad Then

				iRecord = e.Record

				If iRecord > m_iNumRows Then
					NuevaEtiqueta()
				Else
					'visualizacion de las pruebas
					If iRecord > 0 Then
						' PermisosDelegacion is applied again after each row load, because
						' ModoConsulta re-enables the items and navigator it may have locked.
						CargarRowEtiquetas(m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows(iRecord - 1))
						ModoConsulta()
						PermisosDelegacion()
					End If
					m_iRowIndiceActual = iRecord
				End If
			End If

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub

#End Region

#Region "Métodos Programador"

	''' <summary>
	''' View-only state for users without edit rights on the expediente's delegation. Save, cancel,
	''' edit (sub-item 0) and delete (sub-item 2) are disabled, and adding through the navigator is
	''' blocked. Print stays enabled only when the first two characters of CodigoExpediente equal
	''' m_sDelegacionCodigo. CodigoExpediente needs at least two characters, otherwise Substring
	''' throws.
	''' </summary>
	Private Sub ControlesModoConsultaDelegacion()
		Try
			With Me.m_frmMeFormEtiquetasDeVisado
				.WinButtonGuardar.Enabled = False
				.WinButtonCancelar.Enabled = False
				.WinContextMenu.Item(EDITAR_INDEX).Item(0).Enabled = False
				.WinContextMenu.Item(EDITAR_INDEX).Item(2).Enabled = False
				If m_frmMeFormEtiquetasDeVisado.CodigoExpediente.Substring(0, 2) = m_sDelegacionCodigo Then
					.WinContextMenu.Item(EDITAR_INDEX).Item(1).Enabled = True
				Else
					.WinContextMenu.Item(EDITAR_INDEX).Item(1).Enabled = False
				End If
				.RecordNavigationControlEtiquetas.AllowAddNew = False
				.ChangeDisplayMode(Gui.DisplayModes.View)
			End With
		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Describes the label table to TablesManagerData. Id_Expediente, Id_Documento and Id_Etiqueta
	''' are marked as key columns, and the first two carry the filters ' = ' plus the form's
	''' IdExpediente and IdDocumento. The other columns are plain fields. Must run before
	''' CargarDataSetEtiquetas, which passes these tables and columns to the server.
	''' </summary>
	Private Sub ConfiguraTablesManagerData()

		Dim tcColumn As TablesManagerColumn

		Try
			m_oTablesManagerData = New TablesManagerData

			m_oTablesManagerData.AddTable(TABLA_LIBRO_ETIQUETAS, 1)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_ID_EXPEDIENTE
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			tcColumn.IsPK = True
			tcColumn.Filter = " = " & m_frmMeFormEtiquetasDeVisado.IdExpediente
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_ID_DOCUMENTO
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			tcColumn.IsPK = True
			tcColumn.Filter = " = " & m_frmMeFormEtiquetasDeVisado.IdDocumento
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_ID_ETIQUETA
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			tcColumn.IsPK = True
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_EXPEDIENTE_CODIGO
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_DOCUMENTO_CODIGO
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_FEC_VISADO
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_NUMERO_PEGATINAS
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_OBRA
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_SITUACION
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_MUNICIPIO
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_TITULO_DOCUMENTO
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_SUPERFICIE
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_PEM
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_COLEGIADOS
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_ENCARGANTES
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			tcColumn = New TablesManagerColumn
			tcColumn.ColumnName = CAMPO_FECHA_ALTA
			tcColumn.TableName = TABLA_LIBRO_ETIQUETAS
			m_oTablesManagerData.AddColumn(tcColumn)

			' The connected user is set as the manager's audit value before any save.
			m_oTablesManagerData.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			tcColumn = Nothing
		End Try
	End Sub
	''' <summary>
	''' Fetches the label table with the columns and filters from ConfiguraTablesManagerData and
	''' puts it in a fresh DataSet. The same DataTable is then handed to the manager as dTable. Rows
	''' changed through m_dSetEtiqueta and rows added through dTable therefore sit in the one table
	''' that SaveTable works on.
	''' </summary>
	Private Sub CargarDataSetEtiquetas()

		Dim tsServer As TablesManagerServer

		Try
			tsServer = New TablesManagerServer
			m_dSetEtiqueta = New DataSet
			m_dSetEtiqueta.Tables.Add(tsServer.GetTable("DBCentral", TABLA_LIBRO_ETIQUETAS, m_oTablesManagerData.Tables, m_oTablesManagerData.TablesOnlyForFilter, m_oTablesManagerData.Columns, m_oTablesManagerData.ColumnsOnlyForFilter))

			m_oTablesManagerData.dTable = m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS)


		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			tsServer = Nothing
		End Try
	End Sub
	Private Sub CargarRowEtiquetas(ByVal dRow As DataRow)
		Try
			'carga de los datos devueltos por la consulta
			LimpiarControles()

			' The controls are cleared first, so a NULL field leaves its box empty instead of
			' keeping the previous row's text. m_iIdExpediente and m_iIdDocumento also take this
			' row's ids, which Imprimir then uses.
			With m_frmMeFormEtiquetasDeVisado
				.WinTextBoxImpresionNumero.Text = dRow.Item(CAMPO_ID_ETIQUETA)
				m_iIdExpediente = dRow.Item(CAMPO_ID_EXPEDIENTE)
				m_iIdDocumento = dRow.Item(CAMPO_ID_DOCUMENTO)
				' A NULL visado date leaves the picker as LimpiarControles reset it.
				If IsDBNull(dRow.Item(CAMPO_FEC_VISADO)) Then

				Else
					.WinDateTimePickerVisado.Value = dRow.Item(CAMPO_FEC_VISADO)
				End If

				' These three columns, and Id_Etiqueta above, are assigned without a DBNull check,
				' so they must hold values. Assigning DBNull to Text raises an
				' InvalidCastException, which is logged and rethrown.
				.WinTextBoxExpediente.Text = dRow.Item(CAMPO_EXPEDIENTE_CODIGO)
				.WinTextBoxDocumentoNumero.Text = dRow.Item(CAMPO_DOCUMENTO_CODIGO)
				.WinTextBoxNumeroPegatinas.Text = dRow.Item(CAMPO_NUMERO_PEGATINAS)

				If Not IsDBNull(dRow.Item(CAMPO_OBRA)) Then _
				.WinTextBoxObra.Text = dRow.Item(CAMPO_OBRA)
				If Not IsDBNull(dRow.Item(CAMPO_SITUACION)) Then _
				.WinTextBoxSituacion.Text = dRow.Item(CAMPO_SITUACION)
				If Not IsDBNull(dRow.Item(CAMPO_MUNICIPIO)) Then _
				.WinTextBoxMunicipio.Text = dRow.Item(CAMPO_MUNICIPIO)
				If Not IsDBNull(dRow.Item(CAMPO_TITULO_DOCUMENTO)) Then _
				.WinTextBoxTituloDocumento.Text = dRow.Item(CAMPO_TITULO_DOCUMENTO)
				If Not IsDBNull(dRow.Item(CAMPO_SUPERFICIE)) Then _
				.WinTextBoxSuperficie.Text = dRow.Item(CAMPO_SUPERFICIE)
				If Not IsDBNull(dRow.Item(CAMPO_PEM)) Then _
				.WinTextBoxPEM.Text = dRow.Item(CAMPO_PEM)
				If Not IsDBNull(dRow.Item(CAMPO_COLEGIADOS)) Then _
				.WinTextBoxColegiados.Text = dRow.Item(CAMPO_COLEGIADOS)
				If Not IsDBNull(dRow.Item(CAMPO_ENCARGANTES)) Then _
				.WinTextBoxEncargantes.Text = dRow.Item(CAMPO_ENCARGANTES)

			End With

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub

	Private Function GuardarCambios() As Boolean

		Dim dRowPrueba As DataRow
		Dim alErrores As ArrayList
		Dim bSaved As Boolean

		Try
			' Copies the controls into the current row, turning empty boxes into DBNull, and then
			' saves through the manager. Keys, codes and Fecha_Alta stay as loaded. Returns True
			' only when SaveTable returns an empty error list.
			dRowPrueba = m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows(m_iRowIndiceActual - 1)

			dRowPrueba.Item(CAMPO_FEC_VISADO) = m_frmMeFormEtiquetasDeVisado.WinDateTimePickerVisado.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxNumeroPegatinas.Text <> "" Then dRowPrueba.Item(CAMPO_NUMERO_PEGATINAS) = m_frmMeFormEtiquetasDeVisado.WinTextBoxNumeroPegatinas.Text _
			Else dRowPrueba.Item(CAMPO_NUMERO_PEGATINAS) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxObra.Text <> "" Then dRowPrueba.Item(CAMPO_OBRA) = m_frmMeFormEtiquetasDeVisado.WinTextBoxObra.Text _
			Else dRowPrueba.Item(CAMPO_OBRA) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxSituacion.Text <> "" Then dRowPrueba.Item(CAMPO_SITUACION) = m_frmMeFormEtiquetasDeVisado.WinTextBoxSituacion.Text _
			Else dRowPrueba.Item(CAMPO_SITUACION) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxMunicipio.Text <> "" Then dRowPrueba.Item(CAMPO_MUNICIPIO) = m_frmMeFormEtiquetasDeVisado.WinTextBoxMunicipio.Text _
			Else dRowPrueba.Item(CAMPO_MUNICIPIO) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxTituloDocumento.Text <> "" Then dRowPrueba.Item(CAMPO_TITULO_DOCUMENTO) = m_frmMeFormEtiquetasDeVisado.WinTextBoxTituloDocumento.Text _
			Else dRowPrueba.Item(CAMPO_TITULO_DOCUMENTO) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxSuperficie.Text <> "" Then dRowPrueba.Item(CAMPO_SUPERFICIE) = m_frmMeFormEtiquetasDeVisado.WinTextBoxSuperficie.Text _
			Else dRowPrueba.Item(CAMPO_SUPERFICIE) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxPEM.Text <> "" Then dRowPrueba.Item(CAMPO_PEM) = m_frmMeFormEtiquetasDeVisado.WinTextBoxPEM.Text _
			Else dRowPrueba.Item(CAMPO_PEM) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxColegiados.Text <> "" Then dRowPrueba.Item(CAMPO_COLEGIADOS) = m_frmMeFormEtiquetasDeVisado.WinTextBoxColegiados.Text _
			Else dRowPrueba.Item(CAMPO_COLEGIADOS) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxEncargantes.Text <> "" Then dRowPrueba.Item(CAMPO_ENCARGANTES) = m_frmMeFormEtiquetasDeVisado.WinTextBoxEncargantes.Text _
			Else dRowPrueba.Item(CAMPO_ENCARGANTES) = DBNull.Value

			alErrores = m_oTablesManagerData.SaveTable("DBCentral")

			If alErrores.Count = 0 Then bSaved = True

			Return bSaved

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Function

	Private Sub LimpiarControles()

		Try
			' Empties every box that CargarRowEtiquetas fills; the date picker is reset with
			' ResetText instead of being given a value.
			With m_frmMeFormEtiquetasDeVisado
				.WinTextBoxImpresionNumero.Text = ""
				.WinDateTimePickerVisado.ResetText()
				.WinTextBoxExpediente.Text = ""
				.WinTextBoxDocumentoNumero.Text = ""
				.WinTextBoxNumeroPegatinas.Text = ""
				.WinTextBoxObra.Text = ""
				.WinTextBoxSituacion.Text = ""
				.WinTextBoxMunicipio.Text = ""
				.WinTextBoxTituloDocumento.Text = ""
				.WinTextBoxSuperficie.Text = ""
				.WinTextBoxPEM.Text = ""
				.WinTextBoxColegiados.Text = ""
				.WinTextBoxEncargantes.Text = ""
			End With
		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub

	Private Sub NuevaEtiqueta()

		Try
			' Order matters here: the controls are cleared and edit mode is entered before
			' AñadirCamposPorDefecto writes the defaults, so nothing wipes those defaults
			' afterwards.
			LimpiarControles()
			m_bNuevaEtiqueta = True
			ModoEdicion()
			AñadirCamposPorDefecto()

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub
	Private Sub AñadirCamposPorDefecto()
		Dim sEncargantes As String
		Dim sColegiados As String
		Dim iIndice As Integer

		Try

			' Encargantes names are joined with ' - ', so names A, B and C give 'A - B - C'. With
			' no rows, the box stays as it was cleared.
			If m_dTableNuevosEncargantes IsNot Nothing Then
				If m_dTableNuevosEncargantes.Rows.Count > 0 Then
					sEncargantes = ""
					For iIndice = 0 To m_dTableNuevosEncargantes.Rows.Count - 1
						If iIndice > 0 Then
							sEncargantes = sEncargantes & " - " & m_dTableNuevosEncargantes.Rows(iIndice).Item("nombre")
						Else
							sEncargantes = sEncargantes & m_dTableNuevosEncargantes.Rows(iIndice).Item("nombre")
						End If

					Next
					m_frmMeFormEtiquetasDeVisado.WinTextBoxEncargantes.Text = sEncargantes
				End If
			End If

			' A colegiado is listed when firma is 1 or id_sociedad is 0, and VB Or evaluates both
			' comparisons on each row. Rows (firma 1, sociedad 5, id 10), (0, 5, 11) and (0, 0,
			' 12) give '10 - 12'.
			If m_dTable_Colegiados IsNot Nothing Then
				If m_dTable_Colegiados.Rows.Count > 0 Then
					sColegiados = ""
					For iIndice = 0 To m_dTable_Colegiados.Rows.Count - 1
						If m_dTable_Colegiados.Rows(iIndice).Item("firma") = 1 Or m_dTable_Colegiados.Rows(iIndice).Item("id_sociedad") = 0 Then
							If sColegiados <> "" Then
								sColegiados = sColegiados & " - " & m_dTable_Colegiados.Rows(iIndice).Item("id_colegiado_actual")
							Else
								sColegiados = sColegiados & m_dTable_Colegiados.Rows(iIndice).Item("id_colegiado_actual")
							End If
						End If
					Next
					m_frmMeFormEtiquetasDeVisado.WinTextBoxColegiados.Text = sColegiados
				End If
			End If
			' The proposed number is the last row's Id_Etiqueta plus one, so 7 gives 8, and an
			' empty table starts at 1. It is the last row in table order that counts, not the
			' largest id. GuardarNuevaEtiqueta later stores this text as the new key.
			If m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows.Count > 0 Then
				m_frmMeFormEtiquetasDeVisado.WinTextBoxImpresionNumero.Text = m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows(m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows.Count - 1).Item(CAMPO_ID_ETIQUETA) + 1
			Else
				m_frmMeFormEtiquetasDeVisado.WinTextBoxImpresionNumero.Text = 1
			End If

			m_frmMeFormEtiquetasDeVisado.WinTextBoxExpediente.Text = m_frmMeFormEtiquetasDeVisado.CodigoExpediente
			m_frmMeFormEtiquetasDeVisado.WinTextBoxDocumentoNumero.Text = m_frmMeFormEtiquetasDeVisado.CodigoDocumento

			'Poner DatePickerValueFecha 
			m_frmMeFormEtiquetasDeVisado.WinDateTimePickerVisado.Value = m_FechaVisado
			m_frmMeFormEtiquetasDeVisado.WinTextBoxNumeroPegatinas.Text = 1

			' Row 0 of the document, address and technical-data tables must exist for the defaults
			' below.
			If Not IsDBNull(m_dTableDocumento.Rows(0).Item(CAMPO_OBRA)) Then _
			m_frmMeFormEtiquetasDeVisado.WinTextBoxObra.Text = m_dTableDocumento.Rows(0).Item(CAMPO_OBRA)
			' Titulo and Titulo_Complementario are joined with ' - '. With only the complement
			' present, the box reads ' - ' followed by the complement.
			If (m_dTableDocumento.Rows(0).Item("Titulo") IsNot DBNull.Value) Then
				m_frmMeFormEtiquetasDeVisado.WinTextBoxTituloDocumento.Text = m_dTableDocumento.Rows(0).Item("Titulo")
			End If

			If (m_dTableDocumento.Rows(0).Item("Titulo_Complementario") IsNot DBNull.Value) Then
				m_frmMeFormEtiquetasDeVisado.WinTextBoxTituloDocumento.Text = m_frmMeFormEtiquetasDeVisado.WinTextBoxTituloDocumento.Text & " - " & m_dTableDocumento.Rows(0).Item("Titulo_Complementario")
			End If
			If (m_dTableDocumento.Rows(0).Item(CAMPO_OBRA) IsNot DBNull.Value) Then
				m_frmMeFormEtiquetasDeVisado.WinTextBoxObra.Text = m_dTableDocumento.Rows(0).Item(CAMPO_OBRA)
			End If
			' Situacion is filled from the Calle column of the first address row.
			If (m_dTableDirecciones.Rows(0).Item("Calle") IsNot DBNull.Value) Then
				m_frmMeFormEtiquetasDeVisado.WinTextBoxSituacion.Text = m_dTableDirecciones.Rows(0).Item("Calle")
			End If
			If (m_dTableDirecciones.Rows(0).Item(CAMPO_MUNICIPIO) IsNot DBNull.Value) Then
				m_frmMeFormEtiquetasDeVisado.WinTextBoxMunicipio.Text = m_dTableDirecciones.Rows(0).Item(CAMPO_MUNICIPIO)
			End If
			If (m_dTableDatosTecnicos.Rows(0).Item(CAMPO_PEM) IsNot DBNull.Value) Then
				m_frmMeFormEtiquetasDeVisado.WinTextBoxPEM.Text = m_dTableDatosTecnicos.Rows(0).Item(CAMPO_PEM)
			End If
			If (m_dTableDatosTecnicos.Rows(0).Item(CAMPO_SUPERFICIE) IsNot DBNull.Value) Then
				m_frmMeFormEtiquetasDeVisado.WinTextBoxSuperficie.Text = m_dTableDatosTecnicos.Rows(0).Item(CAMPO_SUPERFICIE)
			End If

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub

	Private Function GuardarNuevaEtiqueta() As Boolean
		Dim dRowPrueba As DataRow
		Dim alErrores As ArrayList
		Dim bSaved As Boolean

		Try
			' Builds the new row from the controls and the form's ids and codes. Id_Etiqueta is
			' whatever the number box holds, as prefilled by AñadirCamposPorDefecto, and
			' Fecha_Alta is the current date and time.
			dRowPrueba = m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).NewRow


			dRowPrueba.Item(CAMPO_ID_ETIQUETA) = m_frmMeFormEtiquetasDeVisado.WinTextBoxImpresionNumero.Text
			dRowPrueba.Item(CAMPO_ID_EXPEDIENTE) = m_frmMeFormEtiquetasDeVisado.IdExpediente
			dRowPrueba.Item(CAMPO_ID_DOCUMENTO) = m_frmMeFormEtiquetasDeVisado.IdDocumento
			dRowPrueba.Item(CAMPO_EXPEDIENTE_CODIGO) = m_frmMeFormEtiquetasDeVisado.CodigoExpediente
			dRowPrueba.Item(CAMPO_DOCUMENTO_CODIGO) = m_frmMeFormEtiquetasDeVisado.CodigoDocumento
			dRowPrueba.Item(CAMPO_FEC_VISADO) = m_frmMeFormEtiquetasDeVisado.WinDateTimePickerVisado.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxNumeroPegatinas.Text <> "" Then dRowPrueba.Item(CAMPO_NUMERO_PEGATINAS) = m_frmMeFormEtiquetasDeVisado.WinTextBoxNumeroPegatinas.Text _
			Else dRowPrueba.Item(CAMPO_NUMERO_PEGATINAS) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxObra.Text <> "" Then dRowPrueba.Item(CAMPO_OBRA) = m_frmMeFormEtiquetasDeVisado.WinTextBoxObra.Text _
			Else dRowPrueba.Item(CAMPO_OBRA) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxSituacion.Text <> "" Then dRowPrueba.Item(CAMPO_SITUACION) = m_frmMeFormEtiquetasDeVisado.WinTextBoxSituacion.Text _
			Else dRowPrueba.Item(CAMPO_SITUACION) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxMunicipio.Text <> "" Then dRowPrueba.Item(CAMPO_MUNICIPIO) = m_frmMeFormEtiquetasDeVisado.WinTextBoxMunicipio.Text _
			Else dRowPrueba.Item(CAMPO_MUNICIPIO) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxTituloDocumento.Text <> "" Then dRowPrueba.Item(CAMPO_TITULO_DOCUMENTO) = m_frmMeFormEtiquetasDeVisado.WinTextBoxTituloDocumento.Text _
			Else dRowPrueba.Item(CAMPO_TITULO_DOCUMENTO) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxSuperficie.Text <> "" Then dRowPrueba.Item(CAMPO_SUPERFICIE) = m_frmMeFormEtiquetasDeVisado.WinTextBoxSuperficie.Text _
			Else dRowPrueba.Item(CAMPO_SUPERFICIE) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxPEM.Text <> "" Then dRowPrueba.Item(CAMPO_PEM) = m_frmMeFormEtiquetasDeVisado.WinTextBoxPEM.Text _
			Else dRowPrueba.Item(CAMPO_PEM) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxColegiados.Text <> "" Then dRowPrueba.Item(CAMPO_COLEGIADOS) = m_frmMeFormEtiquetasDeVisado.WinTextBoxColegiados.Text _
			Else dRowPrueba.Item(CAMPO_COLEGIADOS) = DBNull.Value

			If m_frmMeFormEtiquetasDeVisado.WinTextBoxEncargantes.Text <> "" Then dRowPrueba.Item(CAMPO_ENCARGANTES) = m_frmMeFormEtiquetasDeVisado.WinTextBoxEncargantes.Text _
			Else dRowPrueba.Item(CAMPO_ENCARGANTES) = DBNull.Value

			dRowPrueba.Item(CAMPO_FECHA_ALTA) = Now()

			' The row is added to the manager's table, the same object as the DataSet table,
			' before the save. On success, MaxRecord and m_iNumRows take the new count, so the
			' navigator can reach the new row.
			m_oTablesManagerData.dTable.Rows.Add(dRowPrueba)
			alErrores = New ArrayList
			alErrores = m_oTablesManagerData.SaveTable("DBCentral")

			If alErrores.Count = 0 Then
				With m_frmMeFormEtiquetasDeVisado.RecordNavigationControlEtiquetas
					.MaxRecord = m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows.Count
					m_iNumRows = m_dSetEtiqueta.Tables(TABLA_LIBRO_ETIQUETAS).Rows.Count
					bSaved = True
				End With
			End If
			Return bSaved

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try

	End Function

	Private Sub CargarColegioDelegacion()
		Dim oCache As CacheBDCliente
		Dim oDSet As DataSet

		Try

			' Loads the organism rows whose id_entidad is 0 or the user's delegation code. The row
			' with id 0 gives m_sColegio and the matching row gives m_sDelegacion. When the
			' delegation code is itself 0, the ElseIf is never reached and only m_sColegio is set.
			oDSet = New DataSet
			oCache = New CacheBDCliente
			'Cargamos colegio
			oCache.DameTabla(oDSet, "Datos_Entidades_Organismos", "id_entidad=" & 0.ToString & " or id_entidad=" & EstadoDeUsuario.CodigoDelegacion)

			'Se comprueba si es colegio o delegación por la fila
			If oDSet.Tables("Datos_Entidades_Organismos").Rows.Count > 0 Then
				Dim iXRow As Integer = 0

				For iXRow = 0 To oDSet.Tables("Datos_Entidades_Organismos").Rows.Count - 1

					If oDSet.Tables("Datos_Entidades_Organismos").Rows(iXRow).Item("id_entidad") = 0 Then
						m_sColegio = oDSet.Tables("Datos_Entidades_Organismos").Rows(iXRow).Item("nombre")
					ElseIf oDSet.Tables("Datos_Entidades_Organismos").Rows(iXRow).Item("id_entidad") = EstadoDeUsuario.CodigoDelegacion Then
						m_sDelegacion = oDSet.Tables("Datos_Entidades_Organismos").Rows(iXRow).Item("nombre")
					End If

				Next iXRow
			End If

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException

		Finally
			oDSet = Nothing
			oCache = Nothing
		End Try
	End Sub
	Private Sub CargarDatosExpediente()
		Try
			' Shows the form's expediente and document codes; ChangeLanguage writes the same two
			' boxes again.
			m_frmMeFormEtiquetasDeVisado.WinTextBoxExpediente.Text = m_frmMeFormEtiquetasDeVisado.CodigoExpediente
			m_frmMeFormEtiquetasDeVisado.WinTextBoxDocumentoNumero.Text = m_frmMeFormEtiquetasDeVisado.CodigoDocumento


		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try

	End Sub
	Friend Sub ChangeLanguage()
		Try
			' Only these two boxes are refilled; their text comes from the form's code properties.
			m_frmMeFormEtiquetasDeVisado.WinTextBoxExpediente.Text = m_frmMeFormEtiquetasDeVisado.CodigoExpediente
			m_frmMeFormEtiquetasDeVisado.WinTextBoxDocumentoNumero.Text = m_frmMeFormEtiquetasDeVisado.CodigoDocumento


		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try

	End Sub
	Private Sub ModoConsulta()

		Dim tFrm As FormEtiquetasDeVisado

		Try
			' View mode. Layout is suspended while the display mode changes, and the buttons and
			' menu items are then set according to whether any label rows exist.
			tFrm = Me.m_frmMeFormEtiquetasDeVisado

			tFrm.SuspendLayout()
			tFrm.ChangeDisplayMode(Gui.DisplayModes.View)

			tFrm.ResumeLayout()

			m_frmMeFormEtiquetasDeVisado.WinButtonGuardar.Enabled = False
			m_frmMeFormEtiquetasDeVisado.WinButtonCancelar.Enabled = False
			If m_iNumRows > 0 Then
				m_frmMeFormEtiquetasDeVisado.WinContextMenu.Item(EDITAR_INDEX).Item(1).Enabled = True
				' Menu sub-items 0, 1 and 2 match EDITAR_INDEX, IMPRIMIR_INDEX and
				' ELIMINAR_INDEX. In TORNERA mode, delete is enabled only when
				' m_iIdEtiqueta is below zero.
				If (m_iIdEtiqueta < 0) Or (ComponentesDeServidor.Constantes.TORNERA = False) Then
					m_frmMeFormEtiquetasDeVisado.WinContextMenu.Item(EDITAR_INDEX).Item(ELIMINAR_INDEX).Enabled = True
				End If
				m_frmMeFormEtiquetasDeVisado.WinContextMenu.Item(EDITAR_INDEX).Item(0).Enabled = True
			Else
				' With no rows there is nothing to edit, print or delete.
				m_frmMeFormEtiquetasDeVisado.WinContextMenu.Item(EDITAR_INDEX).Item(1).Enabled = False
				m_frmMeFormEtiquetasDeVisado.WinContextMenu.Item(EDITAR_INDEX).Item(2).Enabled = False
				m_frmMeFormEtiquetasDeVisado.WinContextMenu.Item(EDITAR_INDEX).Item(0).Enabled = False
			End If

			' This runs after the row-count branch, so in TORNERA mode item 1 is
			' always disabled.
			If ComponentesDeServidor.Constantes.TORNERA Then
				m_frmMeFormEtiquetasDeVisado.WinContextMenu.Item(EDITAR_INDEX).Item(1).Enabled = False
			End If

			m_frmMeFormEtiquetasDeVisado.WinButtonGuardar.Enabled = False
			m_frmMeFormEtiquetasDeVisado.WinButtonCancelar.Enabled = False
			m_frmMeFormEtiquetasDeVisado.RecordNavigationControlEtiquetas.Enabled = True
			' AllowAddNew is turned back on here, which undoes ControlesModoConsultaDelegacion.
			' Load and the navigation handler call PermisosDelegacion after this to restore
			' restrictions.
			m_frmMeFormEtiquetasDeVisado.RecordNavigationControlEtiquetas.AllowAddNew = True
			m_frmMeFormEtiquetasDeVisado.WinTextBoxImpresionNumero.Enabled = True
			m_frmMeFormEtiquetasDeVisado.WinTextBoxImpresionNumero.Visible = True

			' The number, expediente and document boxes are read-only because their values come
			' from the row or the form, not from the user.
			m_frmMeFormEtiquetasDeVisado.WinTextBoxImpresionNumero.ReadOnly = True
			m_frmMeFormEtiquetasDeVisado.WinTextBoxExpediente.ReadOnly = True
			m_frmMeFormEtiquetasDeVisado.WinTextBoxDocumentoNumero.ReadOnly = True

			m_frmMeFormEtiquetasDeVisado.WinTextBoxPEM.Enabled = True
			m_frmMeFormEtiquetasDeVisado.WinTextBoxPEM.Visible = True

			m_frmMeFormEtiquetasDeVisado.WinTextBoxImpresionNumero.Visible = True

			' The date picker is made visible only when rows exist; with none, its visibility is
			' left unchanged.
			If m_iNumRows > 0 Then m_frmMeFormEtiquetasDeVisado.WinDateTimePickerVisado.Visible = True

			tFrm = Nothing

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub
	Private Sub ModoEdicion()
		Dim tFrm As FormEtiquetasDeVisado

		Try

			' Edit mode disables the three menu sub-items and locks the navigator, so the user
			' cannot leave the label until a save succeeds or Cancel runs. Save and Cancel are
			' enabled last.
			tFrm = Me.m_frmMeFormEtiquetasDeVisado

			tFrm.SuspendLayout()
			m_frmMeFormEtiquetasDeVisado.WinContextMenu.Item(EDITAR_INDEX).Item(0).Enabled = False
			m_frmMeFormEtiquetasDeVisado.WinContextMenu.Item(EDITAR_INDEX).Item(1).Enabled = False
			m_frmMeFormEtiquetasDeVisado.WinContextMenu.Item(EDITAR_INDEX).Item(2).Enabled = False

			m_frmMeFormEtiquetasDeVisado.ChangeDisplayMode(Gui.DisplayModes.Edit)

			If ComponentesDeServidor.Constantes.TORNERA Then
				m_frmMeFormEtiquetasDeVisado.WinContextMenu.Item(EDITAR_INDEX).Item(1).Enabled = False
			End If

			m_frmMeFormEtiquetasDeVisado.RecordNavigationControlEtiquetas.Enabled = False
			m_frmMeFormEtiquetasDeVisado.ResumeLayout()
			m_frmMeFormEtiquetasDeVisado.WinButtonGuardar.Enabled = True
			m_frmMeFormEtiquetasDeVisado.WinButtonCancelar.Enabled = True


		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub
	Private Sub PermisosDelegacion()

		Dim bEditDelegacion As Boolean

		Try
			' Applies delegation edit rights on top of what ModoConsulta set: users without them
			' get ControlesModoConsultaDelegacion. When the rights are granted, nothing changes.
			If Not ComponentesDeServidor.Constantes.TORNERA Then
				' Edit rights are checked against the same two-character prefix of the
				' expediente code. This check is skipped in TORNERA mode.
				bEditDelegacion = Seguridad.Permisos.PermisosUsuario.TienePermisosEdicionDelegacion(m_frmMeFormEtiquetasDeVisado.CodigoExpediente.Substring(0, 2))

				If Not bEditDelegacion Then
					ControlesModoConsultaDelegacion()
				End If
			End If

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try

	End Sub

#End Region

#Region "Otros Métodos"

	Friend Sub TextIsNotNumberException(ByVal TextboxObject As Gui.Forms.WinTextBox, ByVal sMessage As String)
		Try
			' Shows sMessage, then selects the whole text of the box and focuses it so the user
			' can retype the value.
			Gui.Forms.WinMsgForm.ShowError(sMessage)
			TextboxObject.SelectionStart = 0
			TextboxObject.SelectionLength = Len(TextboxObject.Text)
			TextboxObject.Focus()

		Catch ex As Generic.Log.LogSavedException
			Throw
		Catch ex As Exception
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		End Try
	End Sub


#End Region

End Class
