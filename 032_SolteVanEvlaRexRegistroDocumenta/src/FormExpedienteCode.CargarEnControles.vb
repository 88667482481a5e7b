' Loads a stored case record from the shared DataSet m_dSetExpediente into the controls of
' m_frmMeFormExpediente, and builds the tables those controls bind to.
' CargarDataSetExpedienteEnControles is the main path: it maps the single Expediente row into text
' boxes, combos and date pickers, then fills the colegiados, encargantes, documents and address
' lists, and finally configures the attribute grid and the phases for new and existing records
' alike. Addresses and documents come from the server component SDC.RegistroDocumental.Expediente,
' keyed by IdExpediente, and lookup values come from m_dSetTipos and the client cache. A new
' record is marked by IdExpediente = -1; for it, InicializaNuevosAtributos must build the
' "Atributos" table before CargarAtributos binds the grid to it. Every method except
' SeleccionarValoresPorDefecto logs an unexpected exception remotely once and rethrows it as a
' LogSavedException.
Imports System.Drawing
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports Generic.Quixote
Imports Generic.DataManager

Imports Generic.BBDD
Imports Generic.Resources
Imports Generic.Quixote.OGD
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
Imports SolteVan.EvlaRex.Caches
Imports Generic.Log
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades
Imports GEC = Generic.Expression.Client
Imports SDCH = SolteVan.EvlaRex.Seguridad.CH
Imports GST = Generic.Security.Types
Imports SCC = SolteVan.EvlaRex.Core
Imports SCCT = SolteVan.EvlaRex.Core.Types
Imports SDC = SolteVan.ComponentesDeServidor
Imports SDCS = SolteVan.ComponentesDeServidor.Seguridad
Imports SCAR = SolteVan.EvlaRex.Arquitectos
Imports SCGE = SolteVan.EvlaRex.GestionEconomica
Imports SDCAR = SolteVan.ComponentesDeServidor.Arquitectos
Imports GSC = Generic.ServiceComponents
Imports GL = Generic.Log
Imports SCCH = SolteVan.EvlaRex.Core.Types
Imports System.Linq

Partial Public Class FormExpedienteCode



#Region " Declaraciones "

	'DATASET PARA ALMACENAR LOS DATOS DE LOS PRINCIPALES ATRIBUTOS DE LA TABLA TIPOS_expediente
	'RELACION DE EXPEDIENTES RELACIONADOS


#End Region 'Declaraciones

#Region " PrepararCampoFuncionesColegiado "

	''' <summary>
	''' Copies each Colegiados row's "funcion" value into its "funciones" column, so both columns
	''' must exist. An empty table changes nothing. A missing table gives a NullReferenceException,
	''' which is logged and rethrown as a LogSavedException.
	''' </summary>
	Private Sub PrepararCampoFuncionesColegiado()
		Try
			For Each oRowColegiados As DataRow In Me.m_dSetExpediente.Tables("Colegiados").Rows
				oRowColegiados("funciones") = oRowColegiados("funcion")
			Next
		Catch ex1 As GL.LogSavedException

			' An exception that is already a LogSavedException was logged further down, so it is
			' passed on unchanged rather than logged a second time.
			Throw ex1
		Catch ex As Exception

			' Any other exception is written to the remote log here and replaced by a
			' LogSavedException, so callers up the chain only rethrow it.
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New GL.LogSavedException()
		Finally

		End Try
	End Sub

#End Region ' PrepararCampoFuncionesColegiado

#Region " CargarDataSetDirecciones "

	'Inclusión de las direcciones al expediente
	Friend Sub CargarDataSetDirecciones()
		' Reloads the case's addresses from the server and keeps the returned DataSet in
		' m_dSetDirecciones. The shared m_dSetExpediente is passed to the call as well, and
		' CargarDataSetDireccionesEnControles later reads its "Direcciones" table.
		Dim oExpediente As SDC.RegistroDocumental.Expediente

		Try
			' Borramos la informacion de direcciones que pudiera existir en la tabla direcciones
			If Not m_dSetExpediente.Tables("Direcciones") Is Nothing Then
				' Dropping the earlier table means a reload does not start from stale address
				' rows. The presence check is needed because Tables.Remove throws for a table that
				' is not in the collection.
				m_dSetExpediente.Tables.Remove("Direcciones")
			End If
			oExpediente = New SDC.RegistroDocumental.Expediente
			' The current UI language is passed so the address data matches the language the rest
			' of the form uses.
			m_dSetDirecciones = oExpediente.GetDireccionesExpediente(m_frmMeFormExpediente.IdExpediente, m_dSetExpediente, ResourcesPool.ActualLanguage)
		Catch ex1 As GL.LogSavedException

			Throw ex1
		Catch ex As Exception

			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New GL.LogSavedException()
		Finally
			' Runs on success and on failure, so the server-component reference is released either
			' way.
			oExpediente = Nothing
		End Try
	End Sub

#End Region 'CargarDataSetDirecciones

#Region " DameCodigoFuncionDeColegiado "

	''' <summary>
	''' Looks up the "Codigo" of a colegiado function in the client cache table, in the current
	''' language. The filter is built by concatenation, so iIdFuncion 3 gives
	''' "Tipos_documentos_Funciones_colegiados.id_funcion=3". Only the first matching row is read.
	''' </summary>
	Private Function DameCodigoFuncionDeColegiado(iIdFuncion As Integer) As String

		Dim CacheBDCliente As CacheBDCliente = New CacheBDCliente
		Dim ChacheDataSetFunciones As DataSet = New DataSet
		Dim sCodigoFuncion As String

		Try

			CacheBDCliente.DameTablaEnIdioma(ChacheDataSetFunciones, "Tipos_documentos_Funciones_colegiados", "id_Funcion", _
			ResourcesPool.ActualLanguage, "Tipos_documentos_Funciones_colegiados.id_funcion=" & iIdFuncion & "")
			' When no row matches, sCodigoFuncion is never assigned, and the function returns
			' Nothing rather than an empty string.
			If ChacheDataSetFunciones.Tables(0).Rows.Count > 0 Then
				sCodigoFuncion = ChacheDataSetFunciones.Tables(0).Rows(0)("Codigo")
			End If

			Return sCodigoFuncion


		Catch ex1 As GL.LogSavedException

			Throw ex1
		Catch ex As Exception

			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New GL.LogSavedException()
		End Try
	End Function

#End Region ' DameCodigoFuncionDeColegiado

#Region " DTableGetDocumentosDeExpediente "

	''' <summary>
	''' Fetches a fresh documents table for the current IdExpediente on every call. Nothing is
	''' cached, and m_dSetExpediente is not changed.
	''' </summary>
	Private Function dTableGetDocumentosDeExpediente() As DataTable
		Dim oExpediente As SDC.RegistroDocumental.Expediente

		Try
			oExpediente = New SDC.RegistroDocumental.Expediente
			Return oExpediente.GetDocumentosDeExpediente(m_frmMeFormExpediente.IdExpediente)
		Catch ex1 As GL.LogSavedException

			Throw ex1

		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New GL.LogSavedException()

		Finally
			oExpediente = Nothing
		End Try
	End Function

#End Region ' DTableGetDocumentosDeExpediente

#Region " CargarDataSetDireccionesEnControles "

	'Inclusión de las direcciones en el expediente
	Friend Sub CargarDataSetDireccionesEnControles()
		Dim i As Integer

		Try

			' The image list is set up and attached before binding, so that ImageIndex 0 below
			' refers to an existing image.
			Me.InicializarImageList()
			m_frmMeFormExpediente.WinListViewDirecciones.SmallImageList = m_frmMeFormExpediente.ImageListDirecciones
			If Not m_dSetExpediente Is Nothing Then

				' Comprobamos si la tabla de direcciones está informada.
				If Not (m_dSetExpediente.Tables("Direcciones") Is Nothing) Then
					' Binding creates one list column per DataTable column in the same order. That
					' is why each width is set through the DataTable's Columns.IndexOf. A column
					' name missing from the table gives index -1, and that throws.
					m_frmMeFormExpediente.WinListViewDirecciones.Bind(m_dSetExpediente, "Direcciones")
					'Eliminamos las columnas que contienen la información correspondiente a los identificadores
					'del tipo de dirección, el municipio, la localidad y las coordenadas geográficas que no nos interesan
					'visualizar.
					m_frmMeFormExpediente.WinListViewDirecciones.Columns(m_dSetExpediente.Tables("Direcciones").Columns.IndexOf("TD")).Width = 0
					m_frmMeFormExpediente.WinListViewDirecciones.Columns(m_dSetExpediente.Tables("Direcciones").Columns.IndexOf("id_municipio")).Width = 0
					m_frmMeFormExpediente.WinListViewDirecciones.Columns(m_dSetExpediente.Tables("Direcciones").Columns.IndexOf("Localidad")).Width = 0
					m_frmMeFormExpediente.WinListViewDirecciones.Columns(m_dSetExpediente.Tables("Direcciones").Columns.IndexOf("Georeferencia")).Width = 0

					'Seteamos los anchos de las columnas a visualizar
					m_frmMeFormExpediente.WinListViewDirecciones.Columns(m_dSetExpediente.Tables("Direcciones").Columns.IndexOf("cp")).Width = 80
					m_frmMeFormExpediente.WinListViewDirecciones.Columns(m_dSetExpediente.Tables("Direcciones").Columns.IndexOf("calle")).Width = 350
					m_frmMeFormExpediente.WinListViewDirecciones.Columns(m_dSetExpediente.Tables("Direcciones").Columns.IndexOf("municipio")).Width = 170
					' Georeferencia was first set to width 0 above. This later assignment wins, so
					' the column is shown 150 wide.
					m_frmMeFormExpediente.WinListViewDirecciones.Columns(m_dSetExpediente.Tables("Direcciones").Columns.IndexOf("Georeferencia")).Width = 150

					' Assumes list item i was created from table row i. Rows with a non-empty
					' Georeferencia get image 0, and the rest keep no icon.
					For i = 0 To m_dSetExpediente.Tables("Direcciones").Rows.Count - 1
						If m_dSetExpediente.Tables("Direcciones").Rows(i)("Georeferencia") <> "" Then
							m_frmMeFormExpediente.WinListViewDirecciones.Items.Item(i).ImageIndex = 0
						End If
					Next

				End If

			End If

		Catch ex1 As GL.LogSavedException

			Throw ex1
		Catch ex As Exception

			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New GL.LogSavedException()
		End Try
	End Sub

#End Region ' CargarDataSetDireccionesEnControles

#Region " SeleccionarValoresPorDefecto "

	''' <summary>
	''' Puts fixed selected ids into the class, work-type, tariff and status combos. Unlike the
	''' other methods, a failure here is only logged and then swallowed. The caller goes on, and
	''' some combos may keep their earlier selection.
	''' </summary>
	Private Sub SeleccionarValoresPorDefecto()

		Try


			m_frmMeFormExpediente.WinComboBoxClaseEncargo.SelectedValue = 1
			m_frmMeFormExpediente.WinComboBoxTipoTrabajo.SelectedValue = 1
			m_frmMeFormExpediente.WinComboBoxTarifas.SelectedValue = 10
			m_frmMeFormExpediente.WinComboBoxEstado.SelectedValue = 1

		Catch ex As Exception

			LogClient.SaveErrorInRemoteLogFile(ex)
		End Try

	End Sub

#End Region 'SeleccionarValoresPorDefecto

#Region " RellenarListViewDocumentos "

	''' <summary>
	''' Shows the given documents table in WinListViewDocumentos. The caller passes a copy, so
	''' deleting columns here leaves the Documentos table in m_dSetExpediente intact. Coloring and
	''' date formatting run only after Bind, because they act on the list items that binding
	''' creates.
	''' </summary>
	Private Sub RellenarListViewDocumentos(ByVal dTableDocumentos As DataTable)

		Try

			If Not m_frmMeFormExpediente.WinListViewDocumentos Is Nothing Then
				'Damos formato de MODIFICACIONES A LOS DOCUMENTOS

				Utilidades.ConstruyeCampoTituloConPrefijosTiposModificaciones(dTableDocumentos)

				'Borramos los datos que no queremos enseñar en el listview:
				If Not SDC.Constantes.TORNERA Then
					' The two branches remove different column sets, with "carpeta" kept when
					' TORNERA is false. So the column positions used for widths below, and in
					' FormateaFechasListViewdocumentos, differ between the two modes.
					GSC.Utilities.DeleteColumnsFromTable(dTableDocumentos, {ID_DOCUMENTO, "titulo", "fecha_entrada", "fecha_visado", "Incidencias", "PendienteCols", "PendienteEncs"})
				Else
					GSC.Utilities.DeleteColumnsFromTable(dTableDocumentos, {ID_DOCUMENTO, "titulo", "carpeta", "fecha_entrada", "fecha_visado", "Incidencias"})
				End If

				m_frmMeFormExpediente.WinListViewDocumentos.Bind(dTableDocumentos)


				' Widths are given as strings and converted to Integer by VB's implicit
				' conversion.
				m_frmMeFormExpediente.WinListViewDocumentos.Columns(0).Width = "50"
				m_frmMeFormExpediente.WinListViewDocumentos.Columns(1).Width = "300"

				If Not SDC.Constantes.TORNERA Then

					m_frmMeFormExpediente.WinListViewDocumentos.Columns(4).Width = "35"
					m_frmMeFormExpediente.WinListViewDocumentos.Columns(5).Width = "90"
					m_frmMeFormExpediente.WinListViewDocumentos.Columns(6).Width = "90"
					m_frmMeFormExpediente.WinListViewDocumentos.Columns(2).Width = "75"
					m_frmMeFormExpediente.WinListViewDocumentos.Columns(3).Width = "75"

				Else
					m_frmMeFormExpediente.WinListViewDocumentos.Columns(2).Width = "115"
					m_frmMeFormExpediente.WinListViewDocumentos.Columns(5).Width = "40"
					m_frmMeFormExpediente.WinListViewDocumentos.Columns(3).Width = "80"
					m_frmMeFormExpediente.WinListViewDocumentos.Columns(4).Width = "80"
				End If
				' Column headers are translated after binding, because binding creates the headers
				' from the DataTable column names.
				m_frmMeFormExpediente.WinListViewDocumentos.ChangeLanguage(ResourcesPool.Manager)

				ColoreaDocumentosConIncidencias()
				FormateaFechasListViewdocumentos()

				m_frmMeFormExpediente.WinListViewDocumentos.Refresh()
			End If

		Catch ex1 As GL.LogSavedException

			Throw ex1

		Catch ex As Exception

			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New GL.LogSavedException()

		End Try

	End Sub

#End Region ' RellenarListViewDocumentos

#Region " FormateaFechasListViewdocumentos "

	''' <summary>
	''' Rewrites the date sub-items of each document row as dd/MM/yyyy. Under TORNERA the dates sit
	''' in sub-items 3 and 4, otherwise in 2 and 3, matching the columns left by
	''' RellenarListViewDocumentos. Empty cells are skipped. Any time part is dropped, so a value
	''' holding a date and a time keeps only its date. Text that CDate cannot parse under the
	''' current culture throws, and the error is logged.
	''' </summary>
	Private Sub FormateaFechasListViewdocumentos()
		Dim i As Integer

		Try

			' The guard checks the DataSet table, but the loop walks the list view items. An empty
			' list view simply makes no passes.
			If Not m_dSetExpediente.Tables("Documentos") Is Nothing Then
				For i = 0 To m_frmMeFormExpediente.WinListViewDocumentos.Items.Count() - 1
					If SDC.Constantes.TORNERA Then
						If Not m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(3).Text = "" Then
							m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(3).Text = CDate(m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(3).Text).ToString("dd/MM/yyyy")
						End If
						If Not m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(4).Text = "" Then
							m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(4).Text = CDate(m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(4).Text).ToString("dd/MM/yyyy")
						End If
					Else
						If Not m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(2).Text = "" Then
							m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(2).Text = CDate(m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(2).Text).ToString("dd/MM/yyyy")
						End If
						If Not m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(3).Text = "" Then
							m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(3).Text = CDate(m_frmMeFormExpediente.WinListViewDocumentos.Items(i).SubItems(3).Text).ToString("dd/MM/yyyy")
						End If
					End If
				Next
			End If
		Catch ex1 As GL.LogSavedException

			Throw ex1
		Catch ex As Exception

			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New GL.LogSavedException()
		End Try
	End Sub

#End Region ' FormateaFechasListViewdocumentos()

#Region " ComprobarMostrarIconoAntecedente "

	'ComprobarMostrarIconoAntecedente
	Private Sub ComprobarMostrarIconoAntecedente()
		'Inclusión del campo Antecedente a expedientes
		Try

			' Under TORNERA the antecedent controls are left exactly as they are. Otherwise the
			' text box and its label are shown, and the icon appears only when the text, after
			' trimming, is not blank. This depends on WinTextBoxAntecedente.Text already being
			' set, which CargarDataSetExpedienteEnControles does.
			If Not SDC.Constantes.TORNERA Then
				m_frmMeFormExpediente.WinTextBoxAntecedente.Visible = True
				m_frmMeFormExpediente.LabelAntecedente.Visible = True
				If m_frmMeFormExpediente.WinTextBoxAntecedente.Text.Trim() <> "" Then
					m_frmMeFormExpediente.WinPictureExp.Visible = True
				Else
					m_frmMeFormExpediente.WinPictureExp.Visible = False
				End If
			End If
		Catch ex1 As GL.LogSavedException

			Throw ex1
		Catch ex As Exception

			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New GL.LogSavedException()
		End Try
	End Sub

#End Region 'ComprobarMostrarIconoAntecedente

#Region " CargarDataSetExpedienteEnControles "

	''' <summary>
	''' For an existing record (IdExpediente other than -1), copies the first Expediente row into
	''' the form and then fills the lists. If that table has no rows, the mapping and the lists are
	''' skipped, but the related-cases flag is still set. ConfiguracionGridAtributos and
	''' MostrarFasesDeExpediente run for new records too.
	''' </summary>
	Private Sub CargarDataSetExpedienteEnControles()
		Dim oRowExp As DataRow
		Dim oDataTableDocumentos, oDataTableEncargantes, oDataTableColegiados As DataTable


		Try
			' Si se trata de un expediente ya guardado, cargaremos sus datos.
			If m_frmMeFormExpediente.IdExpediente <> -1 Then

				' Seleccionamos el primer registro ya que sólo debe existir uno.
				If m_dSetExpediente.Tables("Expediente").Rows.Count > 0 Then
					oRowExp = m_dSetExpediente.Tables("Expediente").Rows(0)

					''''''''''''''''''''''''''''''''''''''
					''' Comienzo del mapeo de datos
					''''''''''''''''''''''''''''''''''''''



					' Seteamos el código del expediente en el control de texto correspondiente.
					If Not IsDBNull(oRowExp.Item(EXPEDIENTE_CODIGO)) Then
						m_frmMeFormExpediente.WinTextBoxCodigo.Text = oRowExp.Item(EXPEDIENTE_CODIGO)
						'
						' Inicializamos el código del expediente que se ha asignado.
						m_frmMeFormExpediente.CodigoExpediente = oRowExp.Item(EXPEDIENTE_CODIGO)
					End If

					' Seteamos el código de estudio del expediente en el control de texto correspondiente.
					If Not IsDBNull(oRowExp.Item(EXPEDIENTE_CODIGO_ESTUDIO)) Then
						m_frmMeFormExpediente.WinTextBoxCodigoEstudio.Text = oRowExp.Item(EXPEDIENTE_CODIGO_ESTUDIO)
					End If

					' Seteamos el código archivo del expediente en el control de texto correspondiente.
					If Not IsDBNull(oRowExp.Item(EXPEDIENTE_CODIGO_ARCHIVO)) Then
						m_frmMeFormExpediente.WinTextBoxCodigoArchivo.Text = oRowExp.Item(EXPEDIENTE_CODIGO_ARCHIVO)
						m_frmMeFormExpediente.CodigoArchivoExpediente = oRowExp.Item(EXPEDIENTE_CODIGO_ARCHIVO)
					End If

					' Seteamos el título del expediente en el control de texto correspondiente.
					If Not IsDBNull(oRowExp.Item(TITULO)) Then
						m_frmMeFormExpediente.WinTextBoxTitulo.Text = oRowExp.Item(TITULO)
					End If

					' Built from the text boxes, not the row, so a null code or title shows
					' whatever the box already held. A code X1 with title T gives: Exp:      X1
					' "T".
					m_frmMeFormExpediente.EstablecerTitulo("Exp:      " & m_frmMeFormExpediente.WinTextBoxCodigo.Text & " """ & m_frmMeFormExpediente.WinTextBoxTitulo.Text & """")

					' Seteamos el estado del expediente en el control correspondiente.
					If Not IsDBNull(oRowExp.Item(ID_ESTATUS)) Then
						m_frmMeFormExpediente.WinComboBoxEstado.SelectedValue = oRowExp.Item(ID_ESTATUS)
					End If

					' Seteamos la fecha de entrada del expediente en el control correspondiente.
					m_frmMeFormExpediente.WinDateTimePickerEntrada.Value = CDate(CDate(oRowExp.Item(FECHA_ENTRADA)).ToShortDateString())
					m_frmMeFormExpediente.WinDateTimePickerEntrada.Text = CDate(oRowExp.Item(FECHA_ENTRADA)).ToShortDateString()

					' Seteamos la fecha de cierre del expediente en el control correspondiente.
					If IsDBNull(oRowExp.Item(FECHA_CIERRE)) Then
						m_frmMeFormExpediente.WinDateTimePickerCierre.Checked = False
					Else
						m_frmMeFormExpediente.WinDateTimePickerCierre.Checked = True
						m_frmMeFormExpediente.WinDateTimePickerCierre.Value = oRowExp.Item(FECHA_CIERRE)
					End If

					' Seteamos la clase de encargo del expediente en el control correspondiente.
					m_frmMeFormExpediente.WinComboBoxClaseEncargo.SelectedValue = oRowExp.Item(ID_CLASE_ENCARGO)

					' Seteamos el tipo de trabajo del expediente en el control correspondiente.
					If Not IsDBNull(oRowExp.Item(ID_TRABAJO)) Then
						m_frmMeFormExpediente.WinComboBoxTipoTrabajo.SelectedValue = oRowExp.Item(ID_TRABAJO)
					End If


					' Seteamos la tarifa del expediente en el control correspondiente.
					If Not IsDBNull(oRowExp.Item(ID_TARIFA)) Then
						m_frmMeFormExpediente.WinComboBoxTarifas.SelectedValue = oRowExp.Item(ID_TARIFA)
					End If

					' The raw item values, DBNull included, are handed to the tree-node selectors
					' unchanged.
					SeleccionarNodoTipologias(oRowExp.Item(ID_TIPOLOGIA))
					SeleccionarNodoTiposEncargantes(oRowExp.Item(ID_TIPO_ENCARGANTE))
					' Seteamos las observaciones del expediente en el control control de observaciones.
					If Not IsDBNull(oRowExp.Item(OBSERVACIONES)) Then
						m_frmMeFormExpediente.WinTextBoxObservaciones.Text = oRowExp.Item(OBSERVACIONES)
					Else
						m_frmMeFormExpediente.WinTextBoxObservaciones.Text = ""
					End If


					'Inclusión de la delegación de almacén en el expediente
					m_frmMeFormExpediente.ComboBoxAlmacen.SelectedValue = 0
					' Setting 0 first gives the combo a known value before the real one is
					' applied. A DBNull warehouse delegation maps to 0, and a DBNull antecedent
					' maps to an empty string.
					m_frmMeFormExpediente.ComboBoxAlmacen.SelectedValue = IIf(oRowExp.Item(ID_DELEGACION_ALMACEN) Is DBNull.Value, 0, oRowExp.Item(ID_DELEGACION_ALMACEN))
					m_frmMeFormExpediente.WinTextBoxAntecedente.Text = IIf(oRowExp.Item(ANTECEDENTE) Is DBNull.Value, "", oRowExp.Item(ANTECEDENTE))

					''''''''''''''''''''''''''''''''''''''
					''' Final del mapeo de datos
					''''''''''''''''''''''''''''''''''''''


					' Cargamos los colegiados en el listview correspondiente.
					' Guardamos en una variable la tabla de colegiados

					oDataTableColegiados = m_dSetExpediente.Tables("Colegiados").Copy()
					' Guardamos en una variable la tabla de encargantes
					oDataTableEncargantes = m_dSetExpediente.Tables("Encargantes").Copy()
					RellenarListViewColegiados()
					RellenarListViewEncargantes()

					If Not SDC.Constantes.TORNERA Then
						'Lo hacemos a nivel de documento:
						RellenarListViewColegiados()
						'Lo hacemos a nivel de documento:
						RellenarListViewEncargantes()
						' The documentation menu check runs only when TORNERA is false.
						ComprobarMenuDocumentacion()
					End If
					' Cargamos los documentos en el listview correspondiente.
					oDataTableDocumentos = m_dSetExpediente.Tables("Documentos").Copy()
					' A copy is passed because RellenarListViewDocumentos deletes columns from the
					' table it receives.
					RellenarListViewDocumentos(oDataTableDocumentos)
					CargarDataSetDireccionesEnControles()
				End If

				' Needs the Expedientes_Relacionados table whenever an existing record is loaded,
				' even if the Expediente table was empty. The flag is set before
				' ColoreaExpedientesRelacionados runs.
				If m_dSetExpediente.Tables("Expedientes_Relacionados").Rows.Count > 0 Then
					m_HayExpedientesRelacionados = True
				Else
					m_HayExpedientesRelacionados = False
				End If
				ColoreaExpedientesRelacionados()

			End If
			ConfiguracionGridAtributos()
			MostrarFasesDeExpediente()
		Catch ex1 As GL.LogSavedException

			Throw ex1
		Catch ex As Exception

			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New GL.LogSavedException()
		Finally
			' Clears the local table references whether loading succeeded or failed.
			oDataTableEncargantes = Nothing
			oDataTableDocumentos = Nothing
			oDataTableColegiados = Nothing
		End Try
	End Sub

#End Region ' CargarDataSetExpedienteEnControles

	' Inicializar Atributos
	Private Sub InicializaNuevosAtributos()

		' Only for a new record, creates the "Atributos" table with one row per attribute type in
		' m_dSetTipos, each holding "0". That is the unchecked value of the check-box column that
		' CargarAtributos binds to. Three attribute types give three rows, all "0". Tables.Add
		' throws if "Atributos" already exists, so this must run only once per DataSet.
		Try
			' Si estamos ante un expediente nuevo, inicializamos sus atributos
			If m_frmMeFormExpediente.IdExpediente = -1 Then

				' Creamos la tabla de atributos.
				Dim oDataTableAtributos As DataTable = m_dSetExpediente.Tables.Add("Atributos")

				'Estructura de la tabla de atributos
				oDataTableAtributos.Columns.Add("id_atributo", GetType(Integer))
				oDataTableAtributos.Columns.Add("Atributo", GetType(String))
				oDataTableAtributos.Columns.Add("valor", GetType(String))
				Dim fila As DataRow ' fila temporal auxiliar


				For i = 0 To m_dSetTipos.Tables(TIPOS_EXPEDIENTES_ATRIBUTOS).Rows.Count - 1
					fila = oDataTableAtributos.NewRow
					' The type table's key column has a table-qualified name, the same one
					' CargarAtributos uses as the combo's ValueMember.
					fila("id_atributo") = m_dSetTipos.Tables(TIPOS_EXPEDIENTES_ATRIBUTOS).Rows(i).Item("TIPOS_Expedientes_Atributos.id_atributo")
					fila("Atributo") = m_dSetTipos.Tables(TIPOS_EXPEDIENTES_ATRIBUTOS).Rows(i).Item("Descripcion")
					fila("valor") = "0"
					oDataTableAtributos.Rows.Add(fila)
				Next
			End If

		Catch ex1 As GL.LogSavedException

			Throw ex1
		Catch ex As Exception

			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New GL.LogSavedException()
		Finally
		End Try
	End Sub

#Region " CargarAtributos "

	''' <summary>
	''' Rebuilds the attribute grid on every call. The old DataSource and bound columns are cleared
	''' first, so repeated calls do not pile up columns. The grid is then bound to
	''' m_dSetExpediente.Tables("Atributos"), which must exist by then.
	''' </summary>
	Private Sub CargarAtributos()

		Try

			' The grid model is made editable as a whole. Per-column ReadOnly then keeps the
			' attribute column locked while the value column stays editable.
			m_frmMeFormExpediente.gridAtributos.Model.ReadOnly = False

			' Borramos contenido del grid.
			m_frmMeFormExpediente.gridAtributos.DataSource = Nothing
			m_frmMeFormExpediente.gridAtributos.GridBoundColumns.Clear()
			' Turning off EnableAddNew stops users from adding rows, so the grid keeps exactly the
			' rows in the Atributos table.
			m_frmMeFormExpediente.gridAtributos.EnableAddNew = False

			Dim grdColAtributos As New Syncfusion.Windows.Forms.Grid.GridBoundColumn
			Dim grdColValores As New Syncfusion.Windows.Forms.Grid.GridBoundColumn

			grdColAtributos.MappingName = "id_atributo"
			' The combo maps the stored id_atributo to the NOMBRE text of the types table, so each
			' row shows the attribute's name instead of its id. Hidden buttons, read-only and
			' disabled make this column display-only.
			grdColAtributos.StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_EXPEDIENTES_ATRIBUTOS)
			grdColAtributos.StyleInfo.ValueMember = TIPOS_EXPEDIENTES_ATRIBUTOS + ".id_atributo"
			grdColAtributos.StyleInfo.DisplayMember = NOMBRE
			grdColAtributos.StyleInfo.CellValueType = GetType(Integer)
			grdColAtributos.StyleInfo.CellType = Gui.Forms.WinDataGrid.CellTypes.ComboBox.ToString
			grdColAtributos.StyleInfo.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Hide
			grdColAtributos.StyleInfo.ReadOnly = True
			grdColAtributos.StyleInfo.Enabled = False


			m_frmMeFormExpediente.gridAtributos.GridBoundColumns.Add(grdColAtributos)

			grdColValores.MappingName = "valor"
			grdColValores.StyleInfo.DataSource = m_dSetExpediente.Tables("Atributos")
			' The check box writes the strings "1" and "0" into "valor", matching the "0" that
			' InicializaNuevosAtributos puts in new rows.
			grdColValores.StyleInfo.CheckBoxOptions.CheckedValue = "1"
			grdColValores.StyleInfo.CheckBoxOptions.UncheckedValue = "0"
			grdColValores.StyleInfo.CellType = Gui.Forms.WinDataGrid.CellTypes.CheckBox.ToString
			grdColValores.StyleInfo.CellValueType = GetType(String)
			grdColValores.StyleInfo.ReadOnly = False


			m_frmMeFormExpediente.gridAtributos.GridBoundColumns.Add(grdColValores)

			' The DataSource is assigned only after both bound columns are configured, so the grid
			' picks up their mappings when it binds.
			m_frmMeFormExpediente.gridAtributos.DataSource = m_dSetExpediente
			m_frmMeFormExpediente.gridAtributos.DataMember = "Atributos"

			m_frmMeFormExpediente.gridAtributos.ChangeLanguage(ResourcesPool.Manager)

			m_frmMeFormExpediente.gridAtributos.AllowDragSelectedCols = False

		Catch ex1 As GL.LogSavedException

			Throw ex1
		Catch ex As Exception

			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New GL.LogSavedException()
		End Try
	End Sub

#End Region 'CargarAtributos

End Class ' Class FormExpedienteCode
