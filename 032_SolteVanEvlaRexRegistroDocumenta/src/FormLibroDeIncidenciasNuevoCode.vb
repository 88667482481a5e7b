' Drives the incidence-book form. It loads one DataSet for the expediente, optionally limited to
' one document, through Expediente.GetDatosLibroIncidencias, lists the books in GridLibros, shows
' the selected book's fields, and switches the controls between read-only consultation and four
' editing modes. FormLibroDeIncidencias_Load is the entry point and Refrescar simply repeats it,
' so most menu actions that write to the server end by reloading the whole DataSet and re-deriving
' the mode and menus. Menu availability comes from ComprobarEstadoDocumento, which combines the
' document's approval flags with the selected book's Estado. Saving first copies edited text back
' into the same DataSet through RecuperarDatosForm, and child forms are handed to the host through
' the FormShow event. Every method passes a LogSavedException on untouched; any other exception is
' logged remotely and replaced by a new LogSavedException, so each error is logged once on its way
' up.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Drawing.Printing
Imports Gui
Imports Gui.Forms
Imports Generic.Resources.ResourcesPool
Imports Generic.Log.Client.LogClient
Imports SolteVan
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports System.Security.Cryptography
Imports Generic.DataManager
Imports Generic.Databases
Imports System.Text
Imports System.Windows.Forms
Imports SolteVan.EvlaRex.InformesEImpresion
Public Class FormLibroDeIncidenciasNuevoCode
	''' <summary>
	''' Raised to ask the hosting code to show a child form: the expediente, the document, the
	''' visado form or another book list. Every raise in this class passes True as the Boolean.
	''' </summary>
	Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
	''' <summary>
	''' Passed as the first argument of every AñadirLinea call in LeerContenidoImprimible.
	''' </summary>
	Private Const TABLA_LIBRO_Incidencias As String = "Libro_Incidencias"
	Private Const KEY_TEXT_TOKEN_NECESARIO As String = "TextErrorTokenNecesario"
	Private Const KEY_TAMANO_CERTIFICADO As String = "BitsCertificado"
	Private Const RUTA_TRANSFORMACIONES_FIRMA As String = "RutaTransformacionesFirma"

	''' <summary>
	''' The form whose controls this class reads and writes. Its IdDocumento decides the scope: -1
	''' lists every book of the expediente and takes the document from the grid selection, while any
	''' other value ties the form to that one document.
	''' </summary>
	Private m_frmMeFormLibroDeIncidencias As FormLibroDeIncidenciasNuevo
	Private m_dTableNuevosColegiados As DataTable
	Private m_dTableNuevosEncargantes As DataTable
	Private m_sNuevoTitulo As String
	Private m_sSituacion As String
	''' <summary>
	''' Filled by FormLibroDeIncidencias_Load and replaced on every Refrescar. LibrosIncidencias
	''' holds one row per book, and row 0 of DatosObra holds the work's description and location
	''' plus the values written back before saving. The person lists (Promotores, DirectoresObra,
	''' Proyectistas and others) are rebuilt by RecuperarDatosForm. The same instance is sent to the
	''' server when saving, so any lookup of ids or old states must happen before a reload replaces
	''' it.
	''' </summary>
	Private m_dSetDatosLO As DataSet
	''' <summary>
	''' Current mode. Load, MenuNuevo, MenuEditar and the grid click set it, CambiarEstadoForm
	''' applies it to the controls, and WinButtonGuardar_Click reads it to choose between creating
	''' and modifying a book.
	''' </summary>
	Friend m_iEstadoForm As TiposEstadosForm
	''' <summary>
	''' Label content built by LeerContenidoImprimible just before ImprimirPegatinas hands it to the
	''' print configuration form.
	''' </summary>
	Private m_oContenidoImprimible As ContenidoImprimible
	''' <summary>
	''' Cached approval flags of the current document, refreshed from the server by
	''' ComprobarEstadoDocumento. ConfirmarRevAdm sets the administrative flag itself after
	''' inserting the approval, and AprobadoTecnico does nothing while the technical flag is True.
	''' </summary>
	Private m_bRevisadoAdministrativo As Boolean
	Private m_bAprobadoTecnico As Boolean
	''' <summary>
	''' Whether the selected grid row is a digital book, as computed by esFormatoDigital. For such a
	''' book ComprobarEstadoDocumento never enables marking as printed or printing labels.
	''' </summary>
	Private m_bEsDigital As Boolean

	''' <summary>
	''' Column names of the LibrosIncidencias rows read by CargarDatosControles and
	''' RellenarFormParaNuevo. CAMPO_IMPRESION is the printed mark, compared with 0 and 1 throughout
	''' the class.
	''' </summary>
	Private Const CAMPO_ID_INCIDENCIA As String = "Id_Incidencia"
	Private Const CAMPO_ID_EXPEDIENTE As String = "Id_Expediente"
	Private Const CAMPO_NUM_ORD_ANUAL As String = "Num_Ord_Anual"
	Private Const CAMPO_TITULO As String = "Titulo"
	Private Const CAMPO_FECHA_PRESENTACION As String = "Fecha_Presentacion"
	Private Const CAMPO_FECHA_APROBACION As String = "Fecha_Aprobacion"
	Private Const CAMPO_AUTOR_PLAN_SEGURIDAD As String = "Autor_Plan_Seguridad"
	Private Const CAMPO_COORDINADORSS As String = "CoordinadorSS"
	Private Const CAMPO_AUTORIDAD_LABORAL_RECEPTORA As String = "Autoridad_Laboral_Receptora"
	Private Const CAMPO_DIRECCION_FACULTATIVA As String = "Direccion_Facultativa"
	Private Const CAMPO_CONSTRUCTOR As String = "Constructor"
	Private Const CAMPO_PROPIETARIO As String = "Propietario"
	Private Const CAMPO_FECHA = "Fecha"
	Private Const CAMPO_COLEGIO As String = "Colegio"
	Private Const CAMPO_DELEGACION As String = "Delegacion"
	Private Const CAMPO_OFICINA_SUPERVISION As String = "Oficina_Supervision"
	Private Const CAMPO_IMPRESION As String = "Impresion"

	''' <summary>
	''' Modes handled by CambiarEstadoForm. Consulta makes everything read-only; the other four
	''' combine a new or existing book with the physical or digital format.
	''' </summary>
	Friend Enum TiposEstadosForm
		Consulta
		EditarNuevoFisico
		EditarExistenteFisico
		EditarNuevoDigital
		EditarExistenteDigital
	End Enum

#Region "INICIALIZACIÓN"
	''' <summary>
	''' Stores the form, the title and the situation text. No data is loaded until
	''' FormLibroDeIncidencias_Load runs.
	''' </summary>
	Public Sub New(ByRef frmLibroDeIncidencias As FormLibroDeIncidenciasNuevo, ByVal dTableColegiados As DataTable, ByVal dTableEncargantes As DataTable, ByVal sTitulo As String, ByVal sSituacion As String)
		Try
			m_frmMeFormLibroDeIncidencias = frmLibroDeIncidencias
			m_sNuevoTitulo = sTitulo
			m_sSituacion = sSituacion
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Only binds the form; the title and situation fields stay Nothing.
	''' </summary>
	Public Sub New(ByRef frmLibroDeIncidencias As FormLibroDeIncidenciasNuevo)
		Try
			m_frmMeFormLibroDeIncidencias = frmLibroDeIncidencias
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Builds the whole form state from the server, and the call order matters. The combos need
	''' their data sources before LimpiarForm selects values in them. LimpiarForm must run before
	''' CargarDatosGrid, because an empty grid may call MenuNuevo, and clearing afterwards would
	''' wipe its defaults. CargarDatosFijos refills the title that LimpiarForm empties.
	''' ComprobarEstadoDocumento comes last because, without a fixed document, it reads the document
	''' id from the grid selection that CargarDatosGrid sets.
	''' </summary>
	Friend Sub FormLibroDeIncidencias_Load()
		Try
			' Save and Cancel start hidden; only the editing modes of CambiarEstadoForm show them
			' again.
			m_frmMeFormLibroDeIncidencias.WinButtonGuardar.Visible = False
			m_frmMeFormLibroDeIncidencias.WinButtonCancelar.Visible = False
			m_frmMeFormLibroDeIncidencias.labelAdvertencia.ForeColor = Color.Red
			m_frmMeFormLibroDeIncidencias.TextBoxNumeroAnual.ChangeDisplayMode(DisplayModes.View)
			m_frmMeFormLibroDeIncidencias.TextBoxTitulo.ChangeDisplayMode(DisplayModes.View)
			m_frmMeFormLibroDeIncidencias.TextBoxNumero.ChangeDisplayMode(DisplayModes.View)
			Dim oExpediente As New Expediente
			m_dSetDatosLO = New DataSet
			' Loads the books and related tables for the expediente, limited by the form's
			' document id, with texts in the current resource language.
			m_dSetDatosLO = oExpediente.GetDatosLibroIncidencias(m_frmMeFormLibroDeIncidencias.IdExpediente, m_frmMeFormLibroDeIncidencias.IdDocumento, ResourcesPool.ActualLanguage)
			' Initial mode: any existing book opens read-only. With no books, a form tied to a
			' document goes straight to creating a digital book, while the expediente-wide view
			' stays read-only.
			If Not m_dSetDatosLO Is Nothing AndAlso Not m_dSetDatosLO.Tables("LibrosIncidencias") Is Nothing AndAlso m_dSetDatosLO.Tables("LibrosIncidencias").Rows.Count > 0 Then
				m_iEstadoForm = TiposEstadosForm.Consulta
			Else

				If m_frmMeFormLibroDeIncidencias.IdDocumento = -1 Then
					m_iEstadoForm = TiposEstadosForm.Consulta
				Else
					m_iEstadoForm = TiposEstadosForm.EditarNuevoDigital
				End If
			End If
			' Administrative review needs a specific document; ComprobarEstadoDocumento may change
			' this again further on.
			m_frmMeFormLibroDeIncidencias.WinMenuRevisionAdm.Enabled = Not m_frmMeFormLibroDeIncidencias.IdDocumento = -1
			CargarCombos()
			LimpiarForm()
			CambiarEstadoForm()
			CargarDatosFijos()
			CargarDatosGrid()
			ComprobarEstadoDocumento()
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As System.Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Re-runs the full load. The DataSet is fetched again, the mode is reset as on opening and the
	''' grid selects its first row. Callers that want to keep their selection therefore store the
	''' row index before calling and reselect that index afterwards.
	''' </summary>
	Friend Sub Refrescar()
		Try
			FormLibroDeIncidencias_Load()
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' In this class only CargarDatosFijos is rerun on a language change. The grid's state captions
	''' and the combo captions keep their old language until the next Refrescar.
	''' </summary>
	Friend Sub ChangeLanguage()
		Try
			CargarDatosFijos()
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Resolves the document the actions work on. A form opened for a document always returns its
	''' IdDocumento. In the expediente-wide view (-1), the Documento cell of the first selected grid
	''' row is used, and -1 comes back when nothing is selected or the cell is Nothing or DBNull.
	''' Example: IdDocumento -1 with a selected row whose Documento is 57 gives 57.
	''' </summary>
	Private Function GetIdDocumento() As Integer
		Try
			If m_frmMeFormLibroDeIncidencias.IdDocumento = -1 Then
				If m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows.Count > 0 AndAlso Not m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Documento").Value Is Nothing AndAlso Not m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Documento").Value Is DBNull.Value Then
					Return CInt(m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Documento").Value)
				Else
					Return -1
				End If
			Else
				Return m_frmMeFormLibroDeIncidencias.IdDocumento
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Function
	''' <summary>
	''' Sets the approval flags and the menu states for the resolved document. With no document,
	''' only marking as printed and printing labels stay enabled. With a document,
	''' CompruebaEstadosTramitacion supplies the approval flags, and the book row with that
	''' Id_Documento chooses the action menus by its Estado. A missing book or a null Estado
	''' disables every action, including both approvals.
	''' </summary>
	Friend Sub ComprobarEstadoDocumento()
		'estados del documento y ver si se ha dado la opción de aprobado administrativamente
		Try
			Dim oDtEstado As DataTable
			Dim oDocumento As Documento
			Dim m_iIdDocumentoAComprobar As Integer
			Dim oRow As DataRow
			m_iIdDocumentoAComprobar = GetIdDocumento()
			If m_iIdDocumentoAComprobar <> -1 Then
				oDocumento = New Documento
				' Computed before the menus are set, because the Emitido and Recepcionado cases
				' use it to block the printing actions for digital books.
				m_bEsDigital = esFormatoDigital()
				m_frmMeFormLibroDeIncidencias.WinMenuIrADocumento.Enabled = True
				m_frmMeFormLibroDeIncidencias.WinMenuAprobadoTecnico.Enabled = True
				m_frmMeFormLibroDeIncidencias.WinMenuRevisionAdm.Enabled = True
				oDtEstado = oDocumento.CompruebaEstadosTramitacion(m_frmMeFormLibroDeIncidencias.IdExpediente, m_iIdDocumentoAComprobar)
				' Row 0 of the server result must exist. Each flag also drives the check picture
				' on its menu item, so the picture always mirrors the cached value.
				If CBool(oDtEstado.Rows(0)("aprobadoadministrativo")) = True Then
					m_bRevisadoAdministrativo = True
					m_frmMeFormLibroDeIncidencias.WinMenuRevisionAdm.PictureVisible = True
				Else
					m_bRevisadoAdministrativo = False
					m_frmMeFormLibroDeIncidencias.WinMenuRevisionAdm.PictureVisible = False
				End If
				If CBool(oDtEstado.Rows(0)("AprobadoTecnico")) = True Then
					m_bAprobadoTecnico = True
					m_frmMeFormLibroDeIncidencias.WinMenuAprobadoTecnico.PictureVisible = True
				Else
					m_bAprobadoTecnico = False
					m_frmMeFormLibroDeIncidencias.WinMenuAprobadoTecnico.PictureVisible = False
				End If
				' If several books share the document, only the first row returned by Select
				' decides the menus.
				If m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_Documento = " & m_iIdDocumentoAComprobar).Length > 0 Then
					oRow = m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_Documento = " & m_iIdDocumentoAComprobar)(0)
					If Not oRow("Estado") Is DBNull.Value Then
						Select Case CInt(oRow("Estado"))
							' Requested and confirmed drafts may still be edited, but cannot yet
							' be received, annulled, marked as printed or labelled.
							Case TiposEstadosLibroIncidencias.Borrador
								m_frmMeFormLibroDeIncidencias.WinMenuEditar.Enabled = True
								m_frmMeFormLibroDeIncidencias.WinMenuRecepcionar.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuAnular.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
							Case TiposEstadosLibroIncidencias.BorradorConfirmado
								m_frmMeFormLibroDeIncidencias.WinMenuEditar.Enabled = True
								m_frmMeFormLibroDeIncidencias.WinMenuRecepcionar.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuAnular.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
							' An issued book can be received or annulled. Marking as printed needs
							' Impresion = 0 and a physical book: a physical book with Impresion 0
							' enables it, while Impresion 1 or a digital book disables it. Label
							' printing only needs the book to be physical.
							Case TiposEstadosLibroIncidencias.Emitido
								m_frmMeFormLibroDeIncidencias.WinMenuEditar.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuRecepcionar.Enabled = True
								m_frmMeFormLibroDeIncidencias.WinMenuAnular.Enabled = True
								m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = (CBool(oRow(CAMPO_IMPRESION) = 0) AndAlso Not m_bEsDigital)
								m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = Not m_bEsDigital
							Case TiposEstadosLibroIncidencias.Anulado
								m_frmMeFormLibroDeIncidencias.WinMenuEditar.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuRecepcionar.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuAnular.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
							' A received book can still be annulled but not received again; the
							' printing rules are the same as for an issued book.
							Case TiposEstadosLibroIncidencias.Recepcionado
								m_frmMeFormLibroDeIncidencias.WinMenuEditar.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuRecepcionar.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuAnular.Enabled = True
								m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = (CBool(oRow(CAMPO_IMPRESION) = 0) AndAlso Not m_bEsDigital)
								m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = Not m_bEsDigital
							' Any Estado outside the five known values disables every
							' state-dependent action.
							Case Else
								m_frmMeFormLibroDeIncidencias.WinMenuEditar.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuRecepcionar.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuAnular.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
								m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
						End Select
					Else
						m_frmMeFormLibroDeIncidencias.WinMenuAprobadoTecnico.Enabled = False
						m_frmMeFormLibroDeIncidencias.WinMenuAprobadoTecnico.PictureVisible = False
						m_frmMeFormLibroDeIncidencias.WinMenuRevisionAdm.Enabled = False
						m_frmMeFormLibroDeIncidencias.WinMenuRevisionAdm.PictureVisible = False
						m_frmMeFormLibroDeIncidencias.WinMenuEditar.Enabled = False
						m_frmMeFormLibroDeIncidencias.WinMenuRecepcionar.Enabled = False
						m_frmMeFormLibroDeIncidencias.WinMenuAnular.Enabled = False
						m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
						m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
					End If
				Else
					m_frmMeFormLibroDeIncidencias.WinMenuAprobadoTecnico.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuAprobadoTecnico.PictureVisible = False
					m_frmMeFormLibroDeIncidencias.WinMenuRevisionAdm.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuRevisionAdm.PictureVisible = False
					m_frmMeFormLibroDeIncidencias.WinMenuEditar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuRecepcionar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuAnular.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
				End If

			Else
				' No document was resolved, so the approvals and the document link are off, while
				' marking as printed and printing labels remain available.
				m_bRevisadoAdministrativo = False
				m_frmMeFormLibroDeIncidencias.WinMenuRevisionAdm.Enabled = False
				m_frmMeFormLibroDeIncidencias.WinMenuRevisionAdm.PictureVisible = False
				m_frmMeFormLibroDeIncidencias.WinMenuAprobadoTecnico.Enabled = False
				m_frmMeFormLibroDeIncidencias.WinMenuAprobadoTecnico.PictureVisible = False
				m_frmMeFormLibroDeIncidencias.WinMenuEditar.Enabled = False
				m_frmMeFormLibroDeIncidencias.WinMenuRecepcionar.Enabled = False
				m_frmMeFormLibroDeIncidencias.WinMenuAnular.Enabled = False
				m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = True
				m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = True 'Si no tiene documento se puede imprimir la pegatina
				m_frmMeFormLibroDeIncidencias.WinMenuIrADocumento.Enabled = False
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As System.Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub

#End Region
#Region "DATOS DE LO"
	''' <summary>
	''' Builds the grid's own DataTable from LibrosIncidencias, newest Fecha first, with one row per
	''' book: display number, document id, format and a localized state caption. The menu actions
	''' later match the Libro column against OrdenLi to find Id_incidencia, so the grid and
	''' m_dSetDatosLO must come from the same load.
	''' </summary>
	Private Sub CargarDatosGrid()
		Try
			Dim oTblLibros As New DataTable
			' Columns added without a type default to String, so Libro and Documento are read back
			' with CInt and concatenated as text into the Select filters.
			oTblLibros.Columns.Add("Libro")
			oTblLibros.Columns.Add("Documento")
			oTblLibros.Columns.Add("Formato", System.Type.GetType("System.String"))
			oTblLibros.Columns.Add("Estado", System.Type.GetType("System.String"))
			Dim oRowLibro As DataRow, oRowTable As DataRow
			Dim sFiltro As String
			' An empty filter makes Select return every book of the expediente; with a fixed
			' document only that document's books are listed.
			If m_frmMeFormLibroDeIncidencias.IdDocumento = -1 Then
				sFiltro = ""
			Else
				sFiltro = "Id_Documento = " & m_frmMeFormLibroDeIncidencias.IdDocumento
			End If
			For Each oRowLibro In m_dSetDatosLO.Tables("LibrosIncidencias").Select(sFiltro, "Fecha DESC")
				oRowTable = oTblLibros.NewRow
				oRowTable("Documento") = oRowLibro("Id_Documento")
				' A book without OrdenLi shows its Id_incidencia in the Libro column.
				If oRowLibro("OrdenLi") Is DBNull.Value Then
					oRowTable("Libro") = oRowLibro("Id_incidencia")
				Else
					oRowTable("Libro") = oRowLibro("OrdenLi")
				End If

				' A null format counts as physical, as does an explicit Fisico; any other value is
				' shown as digital. esFormatoDigital, MenuEditar and the grid click compare this
				' cell's text with TiposFormatos.Fisico.ToString.
				If Not oRowLibro("Id_Tipo_Formato") Is DBNull.Value Then
					If oRowLibro("Id_Tipo_Formato") = TiposFormatos.Fisico Then
						oRowTable("Formato") = TiposFormatos.Fisico
					Else
						oRowTable("Formato") = TiposFormatos.Digital
					End If
				Else
					oRowTable("Formato") = TiposFormatos.Fisico
				End If
				' A null Estado leaves the caption empty, and an unknown value gets the
				' TextIndeterminado caption.
				If Not oRowLibro("Estado") Is DBNull.Value Then
					Select Case CInt(oRowLibro("Estado"))
						Case TiposEstadosLibroIncidencias.Borrador
							oRowTable("Estado") = ResourcesPool.GetString("TextSolicitado")
						Case TiposEstadosLibroIncidencias.BorradorConfirmado
							oRowTable("Estado") = ResourcesPool.GetString("TextSolicitudRevisado")
						Case TiposEstadosLibroIncidencias.Emitido
							oRowTable("Estado") = ResourcesPool.GetString("TextEmitido")
						Case TiposEstadosLibroIncidencias.Anulado
							oRowTable("Estado") = ResourcesPool.GetString("TextAnulado")
						Case TiposEstadosLibroIncidencias.Recepcionado
							oRowTable("Estado") = ResourcesPool.GetString("TextRecepcionado")
						Case Else
							oRowTable("Estado") = ResourcesPool.GetString("TextIndeterminado")
					End Select
				Else
					oRowTable("Estado") = ""
				End If
				oTblLibros.Rows.Add(oRowTable)
			Next
			' With books, the grid is enabled, deleting is turned off and the first (newest) row
			' is selected; that selection feeds GetIdDocumento and esFormatoDigital. Without
			' books, a form tied to a document jumps into creating a new book through MenuNuevo,
			' while the expediente-wide view just shows an empty grid.
			If Not oTblLibros Is Nothing AndAlso oTblLibros.Rows.Count > 0 Then
				m_frmMeFormLibroDeIncidencias.GridLibros.DataSource = oTblLibros
				m_frmMeFormLibroDeIncidencias.GridLibros.ClearSelection()
				m_frmMeFormLibroDeIncidencias.GridLibros.Enabled = True
				m_frmMeFormLibroDeIncidencias.WinMenuEliminar.Enabled = False
				m_frmMeFormLibroDeIncidencias.GridLibros.Rows(0).Selected = True
			Else
				m_frmMeFormLibroDeIncidencias.GridLibros.DataSource = Nothing
				If m_frmMeFormLibroDeIncidencias.IdDocumento = -1 Then
				Else
					MenuNuevo()
				End If
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As System.Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Applies m_iEstadoForm to the controls. Consulta makes every field read-only and hides Save
	''' and Cancel. The editing modes open the fields the user may change, show Save, Cancel and the
	''' warning label, and disable Refrescar. The two new-book modes also disable the grid, so the
	''' selection cannot change while a book is being created; the existing-book modes leave the
	''' grid as it was.
	''' </summary>
	Private Sub CambiarEstadoForm()
		Try
			Select Case m_iEstadoForm
				Case TiposEstadosForm.Consulta
					m_frmMeFormLibroDeIncidencias.cmbFormato.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSProyecto.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutorSSproyecto.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.TextBoxProyectista.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.TextBoxDirectorEjecucion.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.cmbEstatus.ChangeDisplayMode(DisplayModes.View)

					m_frmMeFormLibroDeIncidencias.checkBoxImpreso.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinButtonGuardar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinButtonCancelar.Enabled = False
					m_frmMeFormLibroDeIncidencias.LabelEnlaceArchivo.Visible = False
					m_frmMeFormLibroDeIncidencias.picIconoPdf.Visible = False
					m_frmMeFormLibroDeIncidencias.GridLibros.Enabled = True
					m_frmMeFormLibroDeIncidencias.WinMenuEliminar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
					m_frmMeFormLibroDeIncidencias.txtMotivoAnulacion.ChangeDisplayMode(DisplayModes.View)
					' In Consulta the state combo is emptied; CargarDatosControles sets it again
					' from the selected book.
					m_frmMeFormLibroDeIncidencias.cmbEstatus.CurrentEditionMode = EditionModes.None
					m_frmMeFormLibroDeIncidencias.cmbEstatus.SelectedValue = Nothing
					m_frmMeFormLibroDeIncidencias.labelAdvertencia.Visible = False
					m_frmMeFormLibroDeIncidencias.WinButtonGuardar.Visible = False
					m_frmMeFormLibroDeIncidencias.WinButtonCancelar.Visible = False
					m_frmMeFormLibroDeIncidencias.WinMenuRefrescar.Enabled = True
				Case TiposEstadosForm.EditarNuevoFisico
					m_frmMeFormLibroDeIncidencias.cmbFormato.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSProyecto.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutorSSproyecto.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.TextBoxProyectista.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.TextBoxDirectorEjecucion.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.ChangeDisplayMode(DisplayModes.Edit)
					' Either branch sets NotMandatory, which is the mode
					' ComprobarCamposObligatorios checks, so an empty reason blocks saving in this
					' mode.
					If m_dSetDatosLO.Tables("LibrosIncidencias").Rows.Count > 0 Then
						m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.CurrentEditionMode = EditionModes.NotMandatory
					Else
						m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.CurrentEditionMode = EditionModes.NotMandatory
					End If

					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.CurrentEditionMode = EditionModes.NotMandatory
					m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.CurrentEditionMode = EditionModes.None
					m_frmMeFormLibroDeIncidencias.cmbEstatus.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.checkBoxImpreso.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinButtonGuardar.Enabled = True
					m_frmMeFormLibroDeIncidencias.WinButtonCancelar.Enabled = True
					m_frmMeFormLibroDeIncidencias.LabelEnlaceArchivo.Visible = False
					m_frmMeFormLibroDeIncidencias.picIconoPdf.Visible = False
					m_frmMeFormLibroDeIncidencias.GridLibros.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuEliminar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
					m_frmMeFormLibroDeIncidencias.cmbEstatus.SelectedValue = 0
					m_frmMeFormLibroDeIncidencias.txtMotivoAnulacion.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.cmbEstatus.CurrentEditionMode = EditionModes.None
					m_frmMeFormLibroDeIncidencias.labelAdvertencia.Visible = True
					m_frmMeFormLibroDeIncidencias.WinButtonGuardar.Visible = True
					m_frmMeFormLibroDeIncidencias.WinButtonCancelar.Visible = True
					m_frmMeFormLibroDeIncidencias.WinMenuRefrescar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.CurrentEditionMode = EditionModes.NotMandatory
					m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.CurrentEditionMode = EditionModes.None
				' Existing physical book: the dates, people and reason become editable but the
				' format is locked. The state combo gets NotMandatory here, but the shared block
				' after the Select puts it back to View.
				Case TiposEstadosForm.EditarExistenteFisico
					m_frmMeFormLibroDeIncidencias.cmbFormato.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.ChangeDisplayMode(DisplayModes.View)

					m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.ChangeDisplayMode(DisplayModes.Edit)
					If m_dSetDatosLO.Tables("LibrosIncidencias").Rows.Count > 0 Then
						m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.CurrentEditionMode = EditionModes.NotMandatory
					Else
						m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.CurrentEditionMode = EditionModes.NotMandatory
					End If

					m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.cmbEstatus.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.checkBoxImpreso.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSProyecto.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutorSSproyecto.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.TextBoxProyectista.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.TextBoxDirectorEjecucion.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinButtonGuardar.Enabled = True
					m_frmMeFormLibroDeIncidencias.WinButtonCancelar.Enabled = True
					m_frmMeFormLibroDeIncidencias.LabelEnlaceArchivo.Visible = False
					m_frmMeFormLibroDeIncidencias.picIconoPdf.Visible = False
					m_frmMeFormLibroDeIncidencias.WinMenuEliminar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
					m_frmMeFormLibroDeIncidencias.txtMotivoAnulacion.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.cmbEstatus.CurrentEditionMode = EditionModes.NotMandatory
					m_frmMeFormLibroDeIncidencias.labelAdvertencia.Visible = True
					m_frmMeFormLibroDeIncidencias.WinButtonGuardar.Visible = True
					m_frmMeFormLibroDeIncidencias.WinButtonCancelar.Visible = True
					m_frmMeFormLibroDeIncidencias.WinMenuRefrescar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.CurrentEditionMode = EditionModes.NotMandatory
					m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.CurrentEditionMode = EditionModes.None
				' New digital book: the same fields open as for a new physical book, except the
				' presentation and approval pickers, which are not switched here.
				' WinDateTimePickerFecha is first made editable and then set to View further down,
				' so it stays read-only and keeps the value RellenarFormParaNuevo gives it.
				Case TiposEstadosForm.EditarNuevoDigital
					m_frmMeFormLibroDeIncidencias.cmbFormato.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSProyecto.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutorSSproyecto.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.TextBoxProyectista.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.TextBoxDirectorEjecucion.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.ChangeDisplayMode(DisplayModes.View)

					m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.ChangeDisplayMode(DisplayModes.Edit)
					If m_dSetDatosLO.Tables("LibrosIncidencias").Rows.Count > 0 Then
						m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.CurrentEditionMode = EditionModes.NotMandatory
					Else
						m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.CurrentEditionMode = EditionModes.NotMandatory
					End If

					m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.cmbEstatus.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.checkBoxImpreso.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinButtonGuardar.Enabled = True
					m_frmMeFormLibroDeIncidencias.WinButtonCancelar.Enabled = True
					m_frmMeFormLibroDeIncidencias.LabelEnlaceArchivo.Visible = False
					m_frmMeFormLibroDeIncidencias.picIconoPdf.Visible = False
					m_frmMeFormLibroDeIncidencias.GridLibros.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuEliminar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
					m_frmMeFormLibroDeIncidencias.cmbEstatus.SelectedValue = Nothing
					m_frmMeFormLibroDeIncidencias.txtMotivoAnulacion.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.cmbEstatus.CurrentEditionMode = EditionModes.None
					m_frmMeFormLibroDeIncidencias.labelAdvertencia.Visible = True
					m_frmMeFormLibroDeIncidencias.WinButtonGuardar.Visible = True
					m_frmMeFormLibroDeIncidencias.WinButtonCancelar.Visible = True
					m_frmMeFormLibroDeIncidencias.WinMenuRefrescar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.CurrentEditionMode = EditionModes.NotMandatory
					m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.CurrentEditionMode = EditionModes.None
				' Existing digital book: like the existing physical case, except that the
				' presentation date is set to Edit here and back to View further down. Of the two
				' older dates, only the approval date stays editable.
				Case TiposEstadosForm.EditarExistenteDigital
					m_frmMeFormLibroDeIncidencias.cmbFormato.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.ChangeDisplayMode(DisplayModes.View)

					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSProyecto.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutorSSproyecto.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.TextBoxProyectista.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.TextBoxDirectorEjecucion.ChangeDisplayMode(DisplayModes.Edit)

					m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.ChangeDisplayMode(DisplayModes.Edit)
					m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.ChangeDisplayMode(DisplayModes.View)

					m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.ChangeDisplayMode(DisplayModes.Edit)
					If m_dSetDatosLO.Tables("LibrosIncidencias").Select("Estado < " & TiposEstadosLibroIncidencias.Borrador).Length > 0 Then
						m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.CurrentEditionMode = EditionModes.NotMandatory
					Else
						m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.CurrentEditionMode = EditionModes.NotMandatory
					End If

					m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.cmbEstatus.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.checkBoxImpreso.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.WinButtonGuardar.Enabled = True
					m_frmMeFormLibroDeIncidencias.WinButtonCancelar.Enabled = True
					m_frmMeFormLibroDeIncidencias.LabelEnlaceArchivo.Visible = False
					m_frmMeFormLibroDeIncidencias.picIconoPdf.Visible = False
					m_frmMeFormLibroDeIncidencias.WinMenuEliminar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
					m_frmMeFormLibroDeIncidencias.txtMotivoAnulacion.ChangeDisplayMode(DisplayModes.View)
					m_frmMeFormLibroDeIncidencias.cmbEstatus.CurrentEditionMode = EditionModes.NotMandatory
					m_frmMeFormLibroDeIncidencias.labelAdvertencia.Visible = True
					m_frmMeFormLibroDeIncidencias.WinButtonGuardar.Visible = True
					m_frmMeFormLibroDeIncidencias.WinButtonCancelar.Visible = True
					m_frmMeFormLibroDeIncidencias.WinMenuRefrescar.Enabled = False
					m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.CurrentEditionMode = EditionModes.NotMandatory
					m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.CurrentEditionMode = EditionModes.None
			End Select
			' Runs for every mode. It hides the older fields when a document is fixed, then forces
			' the annulment reason, the state combo and the printed checkbox to View. Those three
			' are therefore never editable in any mode; they only change through the menu actions.
			OcultarControlesAntiguos()
			m_frmMeFormLibroDeIncidencias.txtMotivoAnulacion.ChangeDisplayMode(DisplayModes.View)
			m_frmMeFormLibroDeIncidencias.cmbEstatus.ChangeDisplayMode(DisplayModes.View)
			m_frmMeFormLibroDeIncidencias.checkBoxImpreso.ChangeDisplayMode(DisplayModes.View)
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' The presentation and approval dates, college, delegation, labour authority, safety plan
	''' author and supervision office are shown only when the form is not tied to a document. An
	''' IdDocumento of 0 or -1 shows them; any positive id hides them.
	''' </summary>
	Private Sub OcultarControlesAntiguos()
		Try
			Dim bBooleano As Boolean
			If m_frmMeFormLibroDeIncidencias.IdDocumento > 0 Then bBooleano = False Else bBooleano = True
			m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinLabelFAprobacion.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinLabelFPrestacion.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinLabelColegio.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinLabelAutoridadLR.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinLabelAutorPlanSeguridad.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.Visible = bBooleano
			m_frmMeFormLibroDeIncidencias.WinLabelOficina.Visible = bBooleano
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Empties the book fields before another book or a new one is shown. The dates are unchecked,
	''' which LeerContenidoImprimible prints as a blank. Fields this method does not touch, such as
	''' txtMotivoSolicitud, TextBoxProyectista, TextBoxDirectorEjecucion and the project safety
	''' fields, keep their text until CargarDatosControles or RellenarFormParaNuevo overwrite it.
	''' </summary>
	Private Sub LimpiarForm()
		Try
			' Format 0 means no format chosen; ComprobarCamposObligatorios refuses to save until
			' one is picked.
			m_frmMeFormLibroDeIncidencias.cmbFormato.SelectedValue = 0
			m_frmMeFormLibroDeIncidencias.TextBoxNumero.Text = ""
			m_frmMeFormLibroDeIncidencias.TextBoxNumeroAnual.Text = ""
			m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked = False
			m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.ResetText()
			m_frmMeFormLibroDeIncidencias.TextBoxTitulo.Text = ""

			m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked = False
			m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.ResetText()

			m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = False
			m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.ResetText()

			m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Text = ""
			m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.Text = ""
			m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.Text = ""
			m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.Text = ""
			m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Text = ""
			m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text = ""
			m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text = ""
			m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.Text = ""

			m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.Text = ""
			m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked = False
			m_frmMeFormLibroDeIncidencias.picIconoPdf.Visible = False
			m_frmMeFormLibroDeIncidencias.LabelEnlaceArchivo.Visible = False
			m_frmMeFormLibroDeIncidencias.cmbEstatus.SelectedValue = Nothing
			m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked = False
			m_frmMeFormLibroDeIncidencias.txtMotivoAnulacion.Text = ""
			m_frmMeFormLibroDeIncidencias.WinMenuImprimirPegatinas.Enabled = False
			m_frmMeFormLibroDeIncidencias.WinMenuMarcarImpreso.Enabled = False
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Pre-fills a new book from one of three sources. A form tied to a document takes today's date
	''' and joins the expediente's promoters, site directors and designers into their boxes. The
	''' expediente-wide view copies the book with the latest approval date when books exist;
	''' otherwise it clears the fields and calls AñadirCamposPorDefecto. In every case the state
	''' combo and the printed checkbox are cleared at the end.
	''' </summary>
	Private Sub RellenarFormParaNuevo()
		'Inicializa los valores por defecto
		Try
			Dim drFila As DataRow
			If m_frmMeFormLibroDeIncidencias.IdDocumento <> -1 Then
				m_frmMeFormLibroDeIncidencias.cmbFormato.SelectedValue = 0
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Value = Now
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Visible = True
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked = True

				m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text = ""
				m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.Text = ""
				m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Text = ""
				m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.Text = ""
				Dim sbTextoPropietarios As String = ""
				If Not m_dSetDatosLO.Tables("Promotores") Is Nothing AndAlso m_dSetDatosLO.Tables("Promotores").Rows.Count > 0 Then
					Dim bPrimera As Boolean
					bPrimera = True
					' Names are joined with " | ", the separator RecuperarDatosForm splits on:
					' promoters A and B become "A | B". A missing or empty table leaves the box
					' empty.
					For Each drFila In m_dSetDatosLO.Tables("Promotores").Rows
						If bPrimera Then
							sbTextoPropietarios = drFila("Nombre")
							bPrimera = False
						Else
							sbTextoPropietarios = sbTextoPropietarios & (" | " & drFila("Nombre"))
						End If
					Next
				End If
				Dim sbTextoDireccionF As String = ""
				If Not m_dSetDatosLO.Tables("DirectoresObra") Is Nothing AndAlso m_dSetDatosLO.Tables("DirectoresObra").Rows.Count > 0 Then
					Dim bPrimera As Boolean
					bPrimera = True
					For Each drFila In m_dSetDatosLO.Tables("DirectoresObra").Rows
						If bPrimera Then
							sbTextoDireccionF = drFila("Nombre")
							bPrimera = False
						Else
							sbTextoDireccionF = sbTextoDireccionF & (" | " & drFila("Nombre"))
						End If
					Next
				End If
				Dim sbTextoProyectista As String = ""
				If Not m_dSetDatosLO.Tables("Proyectistas") Is Nothing AndAlso m_dSetDatosLO.Tables("Proyectistas").Rows.Count > 0 Then
					Dim bPrimera As Boolean
					bPrimera = True
					For Each drFila In m_dSetDatosLO.Tables("Proyectistas").Rows
						If bPrimera Then
							sbTextoProyectista = drFila("Nombre")
							bPrimera = False
						Else
							sbTextoProyectista = sbTextoProyectista & (" | " & drFila("Nombre"))
						End If
					Next
				End If
				' Only these three boxes get expediente data. The constructor, coordinator, labour
				' authority and reason boxes were emptied above, and the project safety fields are
				' not touched.
				m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.Text = sbTextoPropietarios
				m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text = sbTextoDireccionF
				m_frmMeFormLibroDeIncidencias.TextBoxProyectista.Text = sbTextoProyectista
			ElseIf Not m_dSetDatosLO Is Nothing AndAlso Not m_dSetDatosLO.Tables("LibrosIncidencias") Is Nothing AndAlso m_dSetDatosLO.Tables("LibrosIncidencias").Rows.Count > 0 Then
				' An empty filter sorted by Fecha_aprobacion DESC makes the first returned row,
				' the latest approved book, the template for the new one.
				drFila = m_dSetDatosLO.Tables("LibrosIncidencias").Select("", "Fecha_aprobacion DESC")(0)
				m_frmMeFormLibroDeIncidencias.cmbFormato.SelectedValue = 0
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Value = Now

				' The presentation picker is shown in both cases; a null date leaves it unchecked
				' rather than hidden.
				If drFila("Fecha_presentacion") IsNot DBNull.Value Then
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Visible = True
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked = True
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Value = CDate(drFila("Fecha_presentacion"))
				Else
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Visible = True
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked = False
				End If

				If drFila("Fecha_aprobacion") IsNot DBNull.Value Then
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = True
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Value = CDate(drFila("Fecha_aprobacion"))
				Else
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = False
				End If


				If drFila("Fecha_aprobacion") IsNot DBNull.Value Then
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = True
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Value = CDate(drFila("Fecha_aprobacion"))
				Else
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = False
				End If


				If drFila(CAMPO_FECHA) IsNot DBNull.Value Then
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = True
					m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Value = CDate(drFila(CAMPO_FECHA))
				Else

				End If

				' IIf maps DBNull to an empty string for each text copied from the template book.
				m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text = IIf(drFila(CAMPO_CONSTRUCTOR) Is DBNull.Value, "", drFila(CAMPO_CONSTRUCTOR))
				m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.Text = IIf(drFila("Coordinador_SS") Is DBNull.Value, "", drFila("Coordinador_SS"))
				m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.Text = IIf(drFila(CAMPO_PROPIETARIO) Is DBNull.Value, "", drFila(CAMPO_PROPIETARIO))
				m_frmMeFormLibroDeIncidencias.TextBoxProyectista.Text = IIf(drFila("Proyectista") Is DBNull.Value, "", drFila("Proyectista"))
				m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.Text = IIf(drFila("Motivo_Solicitud") Is DBNull.Value, "", drFila("Motivo_Solicitud"))
			Else
				' No books and no fixed document: start from a blank form with visible but
				' unchecked dates, then fill the designers and promoters from the expediente.
				m_frmMeFormLibroDeIncidencias.cmbFormato.SelectedValue = 0
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Value = Now
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = False
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Visible = True

				m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.Text = ""
				m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Text = ""
				m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text = ""
				m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.Text = ""
				m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text = ""
				m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.Text = ""
				m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.Text = ""
				m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Text = ""
				m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.Text = ""
				'Bug:2764
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked = False
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Visible = True
				'Inicializamos los datos de expediente (proyectistas y promotores del expediente)
				AñadirCamposPorDefecto()
			End If
			m_frmMeFormLibroDeIncidencias.cmbEstatus.SelectedValue = Nothing
			m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked = False
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	'Inicializa los valores fijos a ''fijo''
	'también el texto del label.
	Private Sub CargarDatosFijos()
		Try
			' DatosObra must hold at least one row. Its Descripcion and Emplazamiento fill the
			' title box and the location label, which LeerContenidoImprimible later prints.
			m_frmMeFormLibroDeIncidencias.TextBoxTitulo.Text = m_dSetDatosLO.Tables("DatosObra").Rows(0)("Descripcion")
			m_frmMeFormLibroDeIncidencias.WinLabelSituacionDato.Text = m_dSetDatosLO.Tables("DatosObra").Rows(0)("Emplazamiento")
			' Counts every row of the loaded LibrosIncidencias. One book uses the singular text;
			' three give "3" followed by the TextLibrosGenerados text; a missing table or no rows
			' uses TextNingunLibroGenerado.
			If Not m_dSetDatosLO Is Nothing AndAlso Not m_dSetDatosLO.Tables("LibrosIncidencias") Is Nothing AndAlso m_dSetDatosLO.Tables("LibrosIncidencias").Rows.Count > 0 Then
				If m_dSetDatosLO.Tables("LibrosIncidencias").Rows.Count = 1 Then
					m_frmMeFormLibroDeIncidencias.LabelNumeroLibrosGenerados.Text = ResourcesPool.GetString("TextUnLibroGenerado")
				Else
					m_frmMeFormLibroDeIncidencias.LabelNumeroLibrosGenerados.Text = m_dSetDatosLO.Tables("LibrosIncidencias").Rows.Count & ResourcesPool.GetString("TextLibrosGenerados")
				End If
			Else
				m_frmMeFormLibroDeIncidencias.LabelNumeroLibrosGenerados.Text = ResourcesPool.GetString("TextNingunLibroGenerado")
			End If

		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Binds the format and state combos to small Id/Descripcion tables built in code. Id holds the
	''' enum value, so a combo's SelectedValue lines up with a book's Id_Tipo_Formato or Estado.
	''' </summary>
	Private Sub CargarCombos()
		Try
			Dim oDtTabla As New DataTable("Tabla")
			Dim oDwFila As DataRow
			'Formato
			oDtTabla.Columns.Add("Id", System.Type.GetType("System.Int16"))
			oDtTabla.Columns.Add("Descripcion", System.Type.GetType("System.String"))

			' The format captions are the enum values stored as text, not resource strings.
			oDwFila = oDtTabla.NewRow
			oDwFila("Id") = TiposFormatos.Fisico
			oDwFila("Descripcion") = TiposFormatos.Fisico
			oDtTabla.Rows.Add(oDwFila)

			oDwFila = oDtTabla.NewRow
			oDwFila("Id") = TiposFormatos.Digital
			oDwFila("Descripcion") = TiposFormatos.Digital
			oDtTabla.Rows.Add(oDwFila)

			m_frmMeFormLibroDeIncidencias.cmbFormato.DataSource = oDtTabla
			m_frmMeFormLibroDeIncidencias.cmbFormato.ValueMember = "Id"
			m_frmMeFormLibroDeIncidencias.cmbFormato.DisplayMember = "Descripcion"

			oDtTabla.Rows.Clear()
			'Estado
			oDwFila = oDtTabla.NewRow
			oDwFila("Id") = TiposEstadosLibroIncidencias.Borrador
			oDwFila("Descripcion") = ResourcesPool.GetString("TextSolicitado")
			oDtTabla.Rows.Add(oDwFila)

			oDwFila = oDtTabla.NewRow
			oDwFila("Id") = TiposEstadosLibroIncidencias.BorradorConfirmado
			oDwFila("Descripcion") = ResourcesPool.GetString("TextSolicitudRevisado")
			oDtTabla.Rows.Add(oDwFila)

			oDwFila = oDtTabla.NewRow
			oDwFila("Id") = TiposEstadosLibroIncidencias.Emitido
			oDwFila("Descripcion") = ResourcesPool.GetString("TextEmitido")
			oDtTabla.Rows.Add(oDwFila)

			oDwFila = oDtTabla.NewRow
			oDwFila("Id") = TiposEstadosLibroIncidencias.Anulado
			oDwFila("Descripcion") = ResourcesPool.GetString("TextAnulado")
			oDtTabla.Rows.Add(oDwFila)

			oDwFila = oDtTabla.NewRow
			oDwFila("Id") = TiposEstadosLibroIncidencias.Recepcionado
			oDwFila("Descripcion") = ResourcesPool.GetString("TextRecepcionado")
			oDtTabla.Rows.Add(oDwFila)


			m_frmMeFormLibroDeIncidencias.cmbEstatus.DataSource = oDtTabla
			m_frmMeFormLibroDeIncidencias.cmbEstatus.ValueMember = "Id"
			m_frmMeFormLibroDeIncidencias.cmbEstatus.DisplayMember = "Descripcion"
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Copies the selected grid row's book into the controls, so a row must be selected. A row with
	''' a document is matched on OrdenLi plus id_documento, a row without one on Id_incidencia, and
	''' the first match is used. Most text boxes are written only when their column is not DBNull,
	''' so for those fields the form keeps whatever LimpiarForm or an earlier book left there.
	''' </summary>
	Private Sub CargarDatosControles()
		Try
			Dim Libro As Integer
			Dim drDatos As DataRow
			If Not m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Documento").Value Is DBNull.Value Then
				Libro = CInt(m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Libro").Value)
				Dim Documento As Integer
				Documento = CInt(m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("documento").Value)
				drDatos = m_dSetDatosLO.Tables("LibrosIncidencias").Select("OrdenLi = " & Libro & " And id_documento =" & Documento)(0)
			Else
				Dim Id_Libro As Integer
				Id_Libro = CInt(m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Libro").Value)
				drDatos = m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_incidencia = " & Id_Libro)(0)
			End If
			m_frmMeFormLibroDeIncidencias.TextBoxNumero.Text = Libro
			m_frmMeFormLibroDeIncidencias.TextBoxNumeroAnual.Text = drDatos(CAMPO_NUM_ORD_ANUAL)
			' A null format is shown as physical, as in the grid.
			m_frmMeFormLibroDeIncidencias.cmbFormato.SelectedValue = IIf(drDatos("Id_Tipo_Formato") Is DBNull.Value, TiposFormatos.Fisico, drDatos("Id_Tipo_Formato"))
			If Not IsDBNull(drDatos(CAMPO_TITULO)) Then m_frmMeFormLibroDeIncidencias.TextBoxTitulo.Text = drDatos(CAMPO_TITULO)

			If IsDBNull(drDatos(CAMPO_FECHA)) Then
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked = False
			Else
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked = True
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Value = CDate(drDatos(CAMPO_FECHA))
			End If

			If IsDBNull(drDatos(CAMPO_FECHA_PRESENTACION)) Then
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked = False
			Else
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked = True
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Value = CDate(drDatos(CAMPO_FECHA_PRESENTACION))
			End If

			If IsDBNull(drDatos(CAMPO_FECHA_APROBACION)) Then
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = False
			Else
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked = True
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Value = CDate(drDatos(CAMPO_FECHA_APROBACION))
			End If

			If Not IsDBNull(drDatos(CAMPO_COLEGIO)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxColegio.Text = drDatos(CAMPO_COLEGIO)
			If Not IsDBNull(drDatos(CAMPO_DELEGACION)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxDelegacion.Text = drDatos(CAMPO_DELEGACION)
			If Not IsDBNull(drDatos(CAMPO_AUTOR_PLAN_SEGURIDAD)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxAutorPlanSeguridad.Text = drDatos(CAMPO_AUTOR_PLAN_SEGURIDAD)
			If Not IsDBNull(drDatos(CAMPO_COORDINADORSS)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.Text = drDatos(CAMPO_COORDINADORSS)
			If Not IsDBNull(drDatos(CAMPO_AUTORIDAD_LABORAL_RECEPTORA)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxAutoridaLR.Text = drDatos(CAMPO_AUTORIDAD_LABORAL_RECEPTORA)
			If Not IsDBNull(drDatos(CAMPO_DIRECCION_FACULTATIVA)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text = drDatos(CAMPO_DIRECCION_FACULTATIVA)
			If Not IsDBNull(drDatos(CAMPO_CONSTRUCTOR)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text = drDatos(CAMPO_CONSTRUCTOR)
			If Not IsDBNull(drDatos(CAMPO_PROPIETARIO)) Then m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.Text = drDatos(CAMPO_PROPIETARIO)
			If Not IsDBNull(drDatos(CAMPO_OFICINA_SUPERVISION)) Then m_frmMeFormLibroDeIncidencias.WinTextBoxOficinaSP.Text = drDatos(CAMPO_OFICINA_SUPERVISION)
			If Not IsDBNull(drDatos("Director_Ejecucion")) Then m_frmMeFormLibroDeIncidencias.TextBoxDirectorEjecucion.Text = drDatos("Director_Ejecucion")
			m_frmMeFormLibroDeIncidencias.TextBoxProyectista.Text = IIf(drDatos("Proyectista") Is DBNull.Value, "", drDatos("Proyectista"))

			m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.Text = IIf(drDatos("Motivo_Solicitud") Is DBNull.Value, "", drDatos("Motivo_Solicitud"))
			m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.Text = drDatos(CAMPO_COORDINADORSS)
			m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSProyecto.Text = IIf(drDatos("coordinadorss_proyecto") Is DBNull.Value, "", drDatos("coordinadorss_proyecto"))
			m_frmMeFormLibroDeIncidencias.WinTextBoxAutorSSproyecto.Text = IIf(drDatos("autorss_proyecto") Is DBNull.Value, "", drDatos("autorss_proyecto"))

			' Only a digital book with a stored file gets a PDF link. The label text is built from
			' Codigo (Codigo 123 gives LibroIncidencias_123.pdf), and the Tag keeps Id_Archivo,
			' which LabelEnlaceArchivo_LinkClicked sends to the server.
			If drDatos("Id_Tipo_Formato") IsNot DBNull.Value AndAlso drDatos("Id_Tipo_Formato") = TiposFormatos.Digital AndAlso Not drDatos("Id_Archivo") Is DBNull.Value Then
				m_frmMeFormLibroDeIncidencias.LabelEnlaceArchivo.Text = "LibroIncidencias_" & drDatos("Codigo") & ".pdf"
				m_frmMeFormLibroDeIncidencias.LabelEnlaceArchivo.Tag = drDatos("Id_Archivo")
				m_frmMeFormLibroDeIncidencias.picIconoPdf.Visible = True
				m_frmMeFormLibroDeIncidencias.LabelEnlaceArchivo.Visible = True
			Else
				m_frmMeFormLibroDeIncidencias.picIconoPdf.Visible = False
				m_frmMeFormLibroDeIncidencias.LabelEnlaceArchivo.Visible = False
			End If

			If drDatos(CAMPO_FECHA) Is DBNull.Value Then
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked = False
			Else
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Checked = True
				m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Value = CDate(drDatos(CAMPO_FECHA))
			End If
			m_frmMeFormLibroDeIncidencias.txtMotivoAnulacion.Text = ""
			' The state combo shows the stored Estado. When Estado equals the Anulado value,
			' Motivo_Anulacion fills the reason box; otherwise the box stays blank from the line
			' above.
			If drDatos("Estado") Is DBNull.Value Then
				m_frmMeFormLibroDeIncidencias.cmbEstatus.SelectedValue = Nothing
			Else
				m_frmMeFormLibroDeIncidencias.cmbEstatus.SelectedValue = drDatos("Estado")
				If drDatos("Estado") = TiposEstadosLibroOrdenes.Anulado Then
					m_frmMeFormLibroDeIncidencias.txtMotivoAnulacion.Text = drDatos("Motivo_Anulacion")
				End If
			End If
			' The printed checkbox is ticked only for Impresion = 1; DBNull leaves it clear.
			If drDatos(CAMPO_IMPRESION) Is DBNull.Value Then
				m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked = False
			Else
				m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked = (drDatos(CAMPO_IMPRESION) = 1)
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Fills the designers and owners from the expediente's Proyectistas and Promotores tables,
	''' joined with " | ", and resets the date to now. A missing or empty table leaves its box
	''' empty.
	''' </summary>
	Private Sub AñadirCamposPorDefecto()

		Try
			Dim oRow As DataRow
			If Not m_dSetDatosLO.Tables("Proyectistas") Is Nothing AndAlso m_dSetDatosLO.Tables("Proyectistas").Rows.Count > 0 Then
				Dim Proyectistas As New StringBuilder
				For Each oRow In m_dSetDatosLO.Tables("Proyectistas").Rows
					'Si es la primera vez, para que meta sólo el nombre
					If oRow.Equals(m_dSetDatosLO.Tables("Proyectistas").Rows(0)) Then
						Proyectistas.Append(oRow("Nombre"))
					Else
						Proyectistas.Append(" | " & oRow("Nombre"))
					End If
				Next
				m_frmMeFormLibroDeIncidencias.TextBoxProyectista.Text = Proyectistas.ToString
			Else
				m_frmMeFormLibroDeIncidencias.TextBoxProyectista.Text = ""
			End If
			If Not m_dSetDatosLO.Tables("Promotores") Is Nothing AndAlso m_dSetDatosLO.Tables("Promotores").Rows.Count > 0 Then
				Dim sbPromotores As New StringBuilder
				For Each oRow In m_dSetDatosLO.Tables("Promotores").Rows
					'Si es la primera vez, para que meta sólo el nombre
					If oRow.Equals(m_dSetDatosLO.Tables("Promotores").Rows(0)) Then
						sbPromotores.Append(oRow("Nombre"))
					Else
						sbPromotores.Append(" | " & oRow("Nombre"))
					End If
				Next
				m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.Text = sbPromotores.ToString
			Else
				m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.Text = ""
			End If
			m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Value = Now
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Checks the format, the reason and the site coordinator in that order. It shows one error,
	''' focuses the first control that fails and returns False; it returns True only when all three
	''' pass. WinButtonGuardar_Click, MenuEmitir and AprobadoTecnico all run it before going on.
	''' </summary>
	Private Function ComprobarCamposObligatorios() As Boolean
		Try
			If m_frmMeFormLibroDeIncidencias.cmbFormato.SelectedValue = 0 Then
				WinMsgForm.ShowError(ResourcesPool.GetString("TextIntroducirFormato"))
				m_frmMeFormLibroDeIncidencias.cmbFormato.Focus()
				Return False
			End If
			' The reason is required only while its edition mode is NotMandatory. Every editing
			' mode in CambiarEstadoForm sets that mode, and Consulta does not change it.
			If m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.Text = "" AndAlso m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.CurrentEditionMode = EditionModes.NotMandatory Then
				WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltandatos"))
				m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.Focus()
				Return False
			End If
			If m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.Text = "" Then
				WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltandatos"))
				m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.Focus()
				Return False
			End If
			Return True
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Function
	''' <summary>
	''' Writes the edited values into m_dSetDatosLO before it is sent. The date, the reason and a
	''' cleared Fecha_Finalizacion go into DatosObra row 0. Each person list is rebuilt from its
	''' text box by splitting on "|" and trimming, so "A | B" becomes two rows, A and B.
	''' </summary>
	Private Sub RecuperarDatosForm()
		Try
			Dim drTablaDatosLO As DataRow
			Me.m_dSetDatosLO.Tables("DatosObra").Rows(0)(CAMPO_FECHA) = m_frmMeFormLibroDeIncidencias.WinDateTimePickerFecha.Value
			Me.m_dSetDatosLO.Tables("DatosObra").Rows(0)("Fecha_Finalizacion") = DBNull.Value
			Me.m_dSetDatosLO.Tables("DatosObra").Rows(0)("Motivo_Solicitud") = m_frmMeFormLibroDeIncidencias.txtMotivoSolicitud.Text

			Me.m_dSetDatosLO.Tables("Promotores").Clear()
			' Promoters, site directors, execution directors and constructors are split even when
			' the box is empty. Splitting an empty string yields one empty element, so each of
			' these tables then gets a single row with an empty Nombre.
			Dim sasCamposSepar As String() = m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.Text.Split("|")
			Dim NombreCampo As String
			For Each NombreCampo In sasCamposSepar
				drTablaDatosLO = Me.m_dSetDatosLO.Tables("Promotores").NewRow
				drTablaDatosLO("Nombre") = NombreCampo.Trim
				Me.m_dSetDatosLO.Tables("Promotores").Rows.Add(drTablaDatosLO)
			Next
			Me.m_dSetDatosLO.Tables("DirectoresObra").Clear()
			sasCamposSepar = m_frmMeFormLibroDeIncidencias.WinTextBoxDireccionF.Text.Split("|")
			For Each NombreCampo In sasCamposSepar
				drTablaDatosLO = Me.m_dSetDatosLO.Tables("DirectoresObra").NewRow
				drTablaDatosLO("Nombre") = NombreCampo.Trim
				Me.m_dSetDatosLO.Tables("DirectoresObra").Rows.Add(drTablaDatosLO)
			Next
			Me.m_dSetDatosLO.Tables("DirectoresEjecucion").Clear()
			sasCamposSepar = m_frmMeFormLibroDeIncidencias.TextBoxDirectorEjecucion.Text.Split("|")
			For Each NombreCampo In sasCamposSepar
				drTablaDatosLO = Me.m_dSetDatosLO.Tables("DirectoresEjecucion").NewRow
				drTablaDatosLO("Nombre") = NombreCampo.Trim
				Me.m_dSetDatosLO.Tables("DirectoresEjecucion").Rows.Add(drTablaDatosLO)
			Next
			Me.m_dSetDatosLO.Tables("Constructores").Clear()
			sasCamposSepar = m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text.Split("|")
			For Each NombreCampo In sasCamposSepar
				drTablaDatosLO = Me.m_dSetDatosLO.Tables("Constructores").NewRow
				drTablaDatosLO("Nombre") = NombreCampo.Trim
				Me.m_dSetDatosLO.Tables("Constructores").Rows.Add(drTablaDatosLO)
			Next
			' The remaining four lists are filled only when their box has text, so an empty box
			' leaves its table with no rows.
			Me.m_dSetDatosLO.Tables("CoordinadoresSS").Clear()
			If m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.Text <> "" Then
				sasCamposSepar = m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSObra.Text.Split("|")
				For Each NombreCampo In sasCamposSepar
					drTablaDatosLO = Me.m_dSetDatosLO.Tables("CoordinadoresSS").NewRow
					drTablaDatosLO("Nombre") = NombreCampo.Trim
					Me.m_dSetDatosLO.Tables("CoordinadoresSS").Rows.Add(drTablaDatosLO)
				Next
			End If
			' DataSet table names fall back to a case-insensitive match when only one table fits,
			' so "proyectistas" and "CoordinadoresSSproyecto" reach the same tables spelled with
			' other casing elsewhere.
			Me.m_dSetDatosLO.Tables("proyectistas").Clear()
			If m_frmMeFormLibroDeIncidencias.TextBoxProyectista.Text <> "" Then
				sasCamposSepar = m_frmMeFormLibroDeIncidencias.TextBoxProyectista.Text.Split("|")
				For Each NombreCampo In sasCamposSepar
					drTablaDatosLO = Me.m_dSetDatosLO.Tables("proyectistas").NewRow
					drTablaDatosLO("Nombre") = NombreCampo.Trim
					Me.m_dSetDatosLO.Tables("proyectistas").Rows.Add(drTablaDatosLO)
				Next
			End If
			Me.m_dSetDatosLO.Tables("CoordinadoresSSProyecto").Clear()
			If m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSProyecto.Text <> "" Then
				sasCamposSepar = m_frmMeFormLibroDeIncidencias.WinTextBoxCoordinadorSSProyecto.Text.Split("|")
				For Each NombreCampo In sasCamposSepar
					drTablaDatosLO = Me.m_dSetDatosLO.Tables("CoordinadoresSSproyecto").NewRow
					drTablaDatosLO("Nombre") = NombreCampo.Trim
					Me.m_dSetDatosLO.Tables("CoordinadoresSSproyecto").Rows.Add(drTablaDatosLO)
				Next
			End If
			Me.m_dSetDatosLO.Tables("AutoresSSProyecto").Clear()
			If m_frmMeFormLibroDeIncidencias.WinTextBoxAutorSSproyecto.Text <> "" Then
				sasCamposSepar = m_frmMeFormLibroDeIncidencias.WinTextBoxAutorSSproyecto.Text.Split("|")
				For Each NombreCampo In sasCamposSepar
					drTablaDatosLO = Me.m_dSetDatosLO.Tables("AutoresSSProyecto").NewRow
					drTablaDatosLO("Nombre") = NombreCampo.Trim
					Me.m_dSetDatosLO.Tables("AutoresSSProyecto").Rows.Add(drTablaDatosLO)
				Next
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Creates the new book on the server. The form values are first copied into the DataSet;
	''' EmitirLibroIncidencias then receives the expediente, the resolved document id (-1 when
	''' none), the selected format and that DataSet, with the two -1 arguments and True fixed here.
	''' </summary>
	Private Sub GuardarNuevoLibro()
		Dim oExpediente As Expediente
		Try
			RecuperarDatosForm()
			Dim iIdDocumento As Integer
			iIdDocumento = Me.GetIdDocumento()
			oExpediente = New Expediente
			oExpediente.EmitirLibroIncidencias(m_frmMeFormLibroDeIncidencias.IdExpediente, iIdDocumento, -1, m_frmMeFormLibroDeIncidencias.cmbFormato.SelectedValue, m_dSetDatosLO, True, EstadoDeUsuario.UsuarioConectado, -1)
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			oExpediente = Nothing
		End Try
	End Sub
	''' <summary>
	''' Sends the edits of the selected book, and does nothing when no row is selected. The
	''' incidence id, the old Estado and the grid index are all taken before Refrescar replaces the
	''' DataSet and the grid. Afterwards the row at the same index is selected again, which relies
	''' on the reload keeping the same order.
	''' </summary>
	Private Sub ModificarDatosLibro()
		Dim oExpediente As Expediente
		Try
			Dim iIdIncidencia As Integer
			Dim iPosicionLibro As Integer
			If m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows.Count > 0 Then
				' The Libro cell is matched against OrdenLi to find the book's Id_incidencia; the
				' first match is taken.
				iIdIncidencia = CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("OrdenLi = " & m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Libro").Value)(0)("Id_incidencia"))
				iPosicionLibro = m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Index

				RecuperarDatosForm()
				oExpediente = New Expediente
				' The new state comes from cmbEstatus, which CambiarEstadoForm keeps read-only, so
				' it is the state CargarDatosControles loaded. The old state is read from the
				' DataSet, and the printed flag and annulment reason come from the controls.
				oExpediente.ModificarDatosLibroIncidencias( _
				m_frmMeFormLibroDeIncidencias.IdExpediente, _
				iIdIncidencia, _
				Nothing, _
				CInt(m_frmMeFormLibroDeIncidencias.cmbEstatus.SelectedValue), _
				CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_incidencia = " & iIdIncidencia)(0)("Estado")), _
				m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked, _
				m_frmMeFormLibroDeIncidencias.txtMotivoAnulacion.Text, m_dSetDatosLO, _
				New Object() {EstadoDeUsuario.UsuarioConectado})
				Refrescar()
				m_frmMeFormLibroDeIncidencias.GridLibros.Rows(iPosicionLibro).Selected = True
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			oExpediente = Nothing
		End Try
	End Sub
	''' <summary>
	''' Builds the label from what the form's controls show right now, so the book to print must
	''' already be loaded into them. The entries use the second arguments 0, 1, 2, 3, 6 and 7.
	''' Entries that share a second argument differ in their last one: 0 and 57 for argument 0, and
	''' 0 and 46 for argument 7.
	''' </summary>
	Private Sub LeerContenidoImprimible()
		'Leemos el contenido que se imprimirá
		Try
			m_oContenidoImprimible = New ContenidoImprimible
			m_oContenidoImprimible.Imagen = ResourcesPool.GetBitmap("imgPegatina")

			With m_oContenidoImprimible
				.dInterlineado = 1.3
				.AñadirLinea(TABLA_LIBRO_Incidencias, 0, ResourcesPool.GetString("TextNumeroOrden"), m_frmMeFormLibroDeIncidencias.TextBoxNumeroAnual.Text, 0)
				.AñadirLinea(TABLA_LIBRO_Incidencias, 0, ResourcesPool.GetString("TextExpediente") & ":", m_frmMeFormLibroDeIncidencias.CodigoExpediente, 57)
				.AñadirLinea(TABLA_LIBRO_Incidencias, 1, ResourcesPool.GetString("TextObra"), m_frmMeFormLibroDeIncidencias.TextBoxTitulo.Text, 0)
				.AñadirLinea(TABLA_LIBRO_Incidencias, 2, ResourcesPool.GetString("TextSituacionEtiquetasExpediente"), m_frmMeFormLibroDeIncidencias.WinLabelSituacionDato.Text, 0)
				.AñadirLinea(TABLA_LIBRO_Incidencias, 3, ResourcesPool.GetString("TextPropietario"), m_frmMeFormLibroDeIncidencias.TextBoxPropietarios.Text, 0)
				.AñadirLinea(TABLA_LIBRO_Incidencias, 6, ResourcesPool.GetString("TextConstructor"), m_frmMeFormLibroDeIncidencias.WinTextBoxConstructor.Text, 0)

				' An unchecked date prints a single space, so its caption still appears with an
				' empty value.
				If m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Checked Then
					.AñadirLinea(TABLA_LIBRO_Incidencias, 7, ResourcesPool.GetString("TextFechaaprobacion"), m_frmMeFormLibroDeIncidencias.WinDateTimePickerAprobacion.Text, 0)
				Else
					.AñadirLinea(TABLA_LIBRO_Incidencias, 7, ResourcesPool.GetString("TextFechaaprobacion"), " ", 0)
				End If
				If m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Checked Then
					.AñadirLinea(TABLA_LIBRO_Incidencias, 7, ResourcesPool.GetString("TextFechapresentacion"), m_frmMeFormLibroDeIncidencias.WinDateTimePickerPresentacion.Text, 46)
				Else
					.AñadirLinea(TABLA_LIBRO_Incidencias, 7, ResourcesPool.GetString("TextFechapresentacion"), " ", 46)
				End If

			End With
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Returns True only when a row is selected, the DataSet has books, the selected index is below
	''' the last grid row, and that row's Formato text differs from TiposFormatos.Fisico.ToString.
	''' In every other case the function ends without a Return and yields False, the Boolean
	''' default. Example: with 3 grid rows, selecting index 2 returns False whatever its format.
	''' </summary>
	Private Function esFormatoDigital() As Boolean

		Try
			Dim DgView As DataGridView
			DgView = m_frmMeFormLibroDeIncidencias.GridLibros
			Dim i As Integer
			If DgView.Rows.Count > 0 AndAlso DgView.SelectedRows.Count > 0 Then
				' como nos situamos en la linea recien creada
				i = DgView.SelectedRows(0).Index
				If m_dSetDatosLO.Tables("LibrosIncidencias") IsNot Nothing AndAlso m_dSetDatosLO.Tables("LibrosIncidencias").Rows.Count > 0 Then
					If i >= 0 AndAlso i < DgView.Rows.Count - 1 Then
						If DgView.Rows(i).Cells("Formato").Value = TiposFormatos.Fisico.ToString Then
							Return False
						Else
							Return True
						End If
					End If
				End If
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Function
#End Region

#Region "EVENTOS FORMULARIO"

	''' <summary>
	''' Loads the clicked book only in Consulta, so a click during editing leaves the half-edited
	''' fields alone. For a selected index below the last grid row it reapplies read-only mode,
	''' fills the controls and recomputes the menus. For the last row it clears the form instead;
	''' with a single grid row, index 0 is the last row and clears.
	''' </summary>
	Friend Sub GridLibros_RowHeaderMouseClick()
		Try
			Dim DgView As DataGridView
			DgView = m_frmMeFormLibroDeIncidencias.GridLibros
			Dim i As Integer
			If DgView.Rows.Count > 0 AndAlso DgView.SelectedRows.Count > 0 Then
				' como nos situamos en la linea recien creada
				i = DgView.SelectedRows(0).Index
				If m_dSetDatosLO.Tables("LibrosIncidencias") IsNot Nothing AndAlso m_dSetDatosLO.Tables("LibrosIncidencias").Rows.Count > 0 Then
					If m_iEstadoForm = TiposEstadosForm.Consulta Then
						If i >= 0 AndAlso i < DgView.Rows.Count - 1 Then
							If DgView.Rows(i).Cells("Formato").Value IsNot DBNull.Value AndAlso DgView.Rows(i).Cells("Formato").Value = TiposFormatos.Fisico.ToString Then
								m_iEstadoForm = TiposEstadosForm.Consulta
							Else
								m_iEstadoForm = TiposEstadosForm.Consulta
							End If
							CambiarEstadoForm()
							CargarDatosControles()
							Me.ComprobarEstadoDocumento()
							OcultarControlesAntiguos()
						Else
							m_iEstadoForm = TiposEstadosForm.Consulta
							CambiarEstadoForm()
							LimpiarForm()
						End If

					End If
				End If
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try

	End Sub
	''' <summary>
	''' Cancelling throws away the edits by reloading everything from the server, which also
	''' restores the opening mode.
	''' </summary>
	Friend Sub WinButtonCancelar_Click()
		Try
			Refrescar()
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Runs only when the mandatory check passes. The mode chooses between creating and modifying;
	''' Consulta saves nothing but still reloads. The Finally block restores the cursor even when
	''' saving fails.
	''' </summary>
	Friend Sub WinButtonGuardar_Click()
		Try
			If ComprobarCamposObligatorios() Then
				m_frmMeFormLibroDeIncidencias.Cursor = Cursors.WaitCursor
				Select Case m_iEstadoForm
					Case TiposEstadosForm.EditarNuevoFisico, TiposEstadosForm.EditarNuevoDigital
						GuardarNuevoLibro()
					Case TiposEstadosForm.EditarExistenteFisico, TiposEstadosForm.EditarExistenteDigital
						ModificarDatosLibro()
				End Select
				Refrescar()
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			m_frmMeFormLibroDeIncidencias.Cursor = Cursors.Default
		End Try
	End Sub
	''' <summary>
	''' Downloads the PDF whose Id_Archivo CargarDatosControles stored in the link's Tag, turns the
	''' bytes into a file through GetPdfFromBytes and opens it. When no bytes come back, nothing
	''' opens.
	''' </summary>
	Friend Sub LabelEnlaceArchivo_LinkClicked()
		Dim oProxy As Expediente
		Dim dtBytesPDF As Byte()
		Try
			Dim sRutaArchivoPDF As String
			oProxy = New Expediente
			dtBytesPDF = oProxy.GetArchivoLibroIncidencias(m_frmMeFormLibroDeIncidencias.LabelEnlaceArchivo.Tag, False)
			If Not dtBytesPDF Is Nothing Then
				sRutaArchivoPDF = Generic.ServiceComponents.Utilities.GetPdfFromBytes(dtBytesPDF, "")
				'Ejecutamos el archivo
				Generic.ServiceComponents.IOUtils.StartFile(sRutaArchivoPDF)
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			dtBytesPDF = Nothing
			oProxy = Nothing
		End Try
	End Sub
	''' <summary>
	''' The handler body is empty, so changing the state combo triggers no work.
	''' </summary>
	Friend Sub cmbEstatus_SelectedIndexChanged()
		Try
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
		End Try
	End Sub
	''' <summary>
	''' Hands a new expediente form to the host through FormShow instead of showing it here.
	''' </summary>
	Friend Sub MostrarExpediente()
		Try
			'Ahora muestra únicamente el expediente del libro, pero en el futuro se mostrará el libro del expediente (si es que se decide algún día mostrar el libro de órdenes a secas)
			Dim frm As New FormExpediente(m_frmMeFormLibroDeIncidencias.IdExpediente)
			RaiseEvent FormShow(frm, True)
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	'SOLO RECIBE UN IDDOCUMENTO, NO UN IDBLOQUE
	Friend Sub MenuIrADocumento()
		Try
			Dim idDocumento As Integer = GetIdDocumento()
			' With no resolved document (-1) the menu does nothing; otherwise the document form
			' opens for that id.
			If idDocumento <> -1 Then
				Dim frm As New FormDocumentos(m_frmMeFormLibroDeIncidencias.IdExpediente, idDocumento)
				RaiseEvent FormShow(frm, True)
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
#End Region
#Region "Menú contextual"
	''' <summary>
	''' Switches to creating a digital book. The editing mode is applied first, then the defaults
	''' are filled in, and finally the server supplies the next annual and encargo order numbers
	''' through ByRef arguments, which are shown read-only. Reached from the menu and from
	''' CargarDatosGrid when a document has no book yet.
	''' </summary>
	Friend Sub MenuNuevo()
		Dim oExpediente As Expediente
		Dim iNumeroOrdenAnual As Integer
		Dim iNumeroOrdenEncargo As Integer
		Dim iIdExpediente As Integer
		Dim sCodigo As String
		Try
			m_iEstadoForm = TiposEstadosForm.EditarNuevoDigital
			CambiarEstadoForm()
			RellenarFormParaNuevo()
			oExpediente = New Expediente
			oExpediente.GetDatosNuevoLibroIncidencias(m_frmMeFormLibroDeIncidencias.IdExpediente, iNumeroOrdenAnual, iNumeroOrdenEncargo, iIdExpediente, sCodigo)
			m_frmMeFormLibroDeIncidencias.TextBoxNumeroAnual.Text = iNumeroOrdenAnual
			m_frmMeFormLibroDeIncidencias.TextBoxNumero.Text = iNumeroOrdenEncargo
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			oExpediente = Nothing
		End Try
	End Sub


	''' <summary>
	''' Moves the selected book to BorradorConfirmado, keeping its printed flag and sending no
	''' reason or DataSet. It does not reload; in this class its caller ConfirmarRevAdm reloads only
	''' when asked to.
	''' </summary>
	Friend Sub MenuConfirmarBorrador()
		'Para el estado borrador
		Dim oExpediente As Expediente
		Try
			'Recuperamos el Id de incidencia según la posición en el grid
			Dim Libro As Integer = CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("OrdenLI = " & m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Libro").Value)(0)("Id_incidencia"))
			Dim iPosicionLibro As Integer = m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Index
			Dim bImpreso As Boolean

			' The printed flag sent is True only when Impresion is 1, so the update keeps the
			' stored mark.
			If m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_incidencia = " & Libro)(0)(CAMPO_IMPRESION) = 1 Then
				bImpreso = True
			Else
				bImpreso = False
			End If

			'Modificamos el estado a solicitud revisada.
			oExpediente = New Expediente
			oExpediente.ModificarDatosLibroIncidencias( _
			m_frmMeFormLibroDeIncidencias.IdExpediente, _
			Libro, _
			Nothing, _
			TiposEstadosLibroIncidencias.BorradorConfirmado, _
			CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_incidencia = " & Libro)(0)("Estado")), _
			bImpreso, _
			"", Nothing, _
			New Object() {EstadoDeUsuario.UsuarioConectado})
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			oExpediente = Nothing
		End Try

	End Sub
	''' <summary>
	''' Validates and creates the book like the new-book path of the Save button. This method
	''' neither reloads the form nor restores the wait cursor it sets.
	''' </summary>
	Friend Sub MenuEmitir()
		Try
			If ComprobarCamposObligatorios() Then
				m_frmMeFormLibroDeIncidencias.Cursor = Cursors.WaitCursor
				GuardarNuevoLibro()
			End If

		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
		End Try
	End Sub
	''' <summary>
	''' Picks the existing-book editing mode from the selected row's Formato. If no usable row is
	''' selected (none, or the last row), the current mode is applied again unchanged. Nothing is
	''' reloaded, because the controls already hold the book the grid click loaded; the menus are
	''' recomputed afterwards.
	''' </summary>
	Friend Sub MenuEditar()
		Try
			Dim DgView As DataGridView
			DgView = m_frmMeFormLibroDeIncidencias.GridLibros
			Dim i As Integer
			If DgView.Rows.Count > 0 AndAlso DgView.SelectedRows.Count > 0 Then
				' como nos situamos en la linea recien creada
				i = DgView.SelectedRows(0).Index
				If m_dSetDatosLO.Tables("LibrosIncidencias") IsNot Nothing AndAlso m_dSetDatosLO.Tables("LibrosIncidencias").Rows.Count > 0 Then
					If i >= 0 AndAlso i < DgView.Rows.Count - 1 Then
						If DgView.Rows(i).Cells("Formato").Value = TiposFormatos.Fisico.ToString Then
							m_iEstadoForm = TiposEstadosForm.EditarExistenteFisico
						Else
							m_iEstadoForm = TiposEstadosForm.EditarExistenteDigital
						End If
					End If
				End If
			End If
			CambiarEstadoForm()
			ComprobarEstadoDocumento()
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
		End Try
	End Sub
	''' <summary>
	''' Asks for a reception date, starting at now. On OK it records the selected book as
	''' Recepcionado with that date and keeps its printed flag. The id and old state are read before
	''' Refrescar replaces the DataSet, and the same grid index is selected again afterwards.
	''' </summary>
	Friend Sub MenuRecepcionar()
		Dim oExpediente As Expediente
		Try
			Dim oFrmSelector As New FormComboSeleccion(Now)
			oFrmSelector.TituloForm = ""
			oFrmSelector.TituloLabel = ResourcesPool.GetString("TextFechaRecepcion")
			oFrmSelector.Width = 400
			Dim dtFechaRecepcion As DateTime
			Dim iPosicionLibro As Integer
			If oFrmSelector.ShowDialog() = DialogResult.OK Then
				'Lo pasamos a recepcionado
				'Obtenemos los datos seleccionados
				dtFechaRecepcion = oFrmSelector.dtValorSeleccionado
				Dim iIdIncidencia As Integer
				iIdIncidencia = CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("OrdenLi = " & m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Libro").Value)(0)("Id_incidencia"))
				iPosicionLibro = m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Index
				Dim bImpreso As Boolean

				If m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_incidencia = " & iIdIncidencia)(0)(CAMPO_IMPRESION) = 1 Then
					bImpreso = True
				Else
					bImpreso = False
				End If

				oExpediente = New Expediente
				oExpediente.ModificarDatosLibroIncidencias( _
						m_frmMeFormLibroDeIncidencias.IdExpediente, iIdIncidencia, dtFechaRecepcion, TiposEstadosLibroIncidencias.Recepcionado, _
						CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_incidencia = " & iIdIncidencia)(0)("Estado")), bImpreso, _
						"", Nothing, _
						New Object() {EstadoDeUsuario.UsuarioConectado})

				'Refrescamos
				Refrescar()
				m_frmMeFormLibroDeIncidencias.GridLibros.Rows(iPosicionLibro).Selected = True
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			oExpediente = Nothing
		End Try
	End Sub
	''' <summary>
	''' Asks for the annulment reason and, on OK, sets the selected book to Anulado with that text.
	''' The reply starts empty, so an empty reason is accepted. The printed flag and old state are
	''' carried over as in the other state changes.
	''' </summary>
	Friend Sub MenuAnular()
		Dim oExpediente As Expediente
		Try
			Dim sMotivoAnulacion As String
			'Devuelve el motivo de anulacion
			Dim frm As New FormInputBox
			frm.ResourceKeyForText = ""
			frm.ResourceKeyForQuestion = "TextMotivoAnulacion"
			frm.StartPosition = FormStartPosition.CenterParent
			frm.ApplyStyle(Constantes.oEstilo)
			frm.ChangeLanguage(ResourcesPool.Manager)
			frm.Respuesta = ""
			If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
				'Lo pasamos a anulado
				Dim iIdIncidencia As Integer
				Dim iPosicionLibro As Integer
				sMotivoAnulacion = frm.Respuesta.ToString()
				iIdIncidencia = CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("OrdenLi = " & m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Libro").Value)(0)("Id_incidencia"))
				iPosicionLibro = m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Index
				Dim bImpreso As Boolean

				If m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_incidencia = " & iIdIncidencia)(0)(CAMPO_IMPRESION) = 1 Then
					bImpreso = True
				Else
					bImpreso = False
				End If

				oExpediente = New Expediente

				oExpediente.ModificarDatosLibroIncidencias( _
						m_frmMeFormLibroDeIncidencias.IdExpediente, iIdIncidencia, Nothing, TiposEstadosLibroIncidencias.Anulado,
						CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_incidencia = " & iIdIncidencia)(0)("Estado")), bImpreso,
						sMotivoAnulacion, Nothing,
						New Object() {EstadoDeUsuario.UsuarioConectado})
				Refrescar()
				m_frmMeFormLibroDeIncidencias.GridLibros.Rows(iPosicionLibro).Selected = True
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			oExpediente = Nothing
		End Try
	End Sub
	''' <summary>
	''' Deletes the selected book by its Id_incidencia. The server's Boolean answer chooses between
	''' a success and a failure message, and the form reloads either way.
	''' </summary>
	Friend Sub MenuEliminar()
		Dim oExpediente As Expediente
		Try
			If m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows.Count > 0 Then
				Dim Libro As Integer = CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("OrdenLi = " & m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Libro").Value)(0)("Id_incidencia"))
				oExpediente = New Expediente
				If oExpediente.EliminarLibroIncidencias(m_frmMeFormLibroDeIncidencias.IdExpediente, Libro) Then
					WinMsgForm.ShowMsg(ResourcesPool.GetString("TextLibroEliminado"))
				Else
					WinMsgForm.ShowError(ResourcesPool.GetString("TextLibroNoEliminado"))
				End If
				'Actualizamos valores
				Refrescar()
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			oExpediente = Nothing
		End Try
	End Sub

	''' <summary>
	''' After confirmation, sends the book's current Estado as both the new and the old state with
	''' the printed flag True, so only the printed mark changes. The grid index is selected again
	''' after the reload.
	''' </summary>
	Friend Sub MenuMarcarImpreso()
		Dim oExpediente As Expediente
		Try
			If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageDeseaMarcarLibroIncidenciasComoImpreso"), MessageBoxButtons.OKCancel) = DialogResult.OK Then
				Dim Libro As Integer = CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("OrdenLi = " & m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Libro").Value)(0)("Id_incidencia"))
				Dim iPosicionLibro As Integer = m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Index
				Dim iEstado As Integer
				Dim bImpreso As Boolean
				iEstado = CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_incidencia = " & Libro)(0)("Estado"))
				bImpreso = True

				'Modificamos en la base de datos el registro de impreso
				oExpediente = New Expediente
				oExpediente.ModificarDatosLibroIncidencias( _
						m_frmMeFormLibroDeIncidencias.IdExpediente, Libro, _
						Nothing, iEstado, iEstado, _
						bImpreso, _
						"", Nothing, _
						New Object() {EstadoDeUsuario.UsuarioConectado})

				Refrescar()
				m_frmMeFormLibroDeIncidencias.GridLibros.Rows(iPosicionLibro).Selected = True
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			oExpediente = Nothing
		End Try
	End Sub
	''' <summary>
	''' Unless the constant TORNERA is True, it offers to mark an unprinted book as
	''' printed before building the label. The label is built and the print form shown whether
	''' or not the user accepts.
	''' </summary>
	Friend Sub ImprimirPegatinas()
		Try
			' The checkbox reflects the Impresion of the book last loaded into the controls; the
			' question is asked only when it is unticked.
			If ComponentesDeServidor.Constantes.TORNERA = False Then
				If Not m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked Then
					If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageDeseaMarcarLibroIncidenciasComoImpreso"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
						' Si pulsan dar por impreso tenemos que marcar la incidencia como impresa
						m_frmMeFormLibroDeIncidencias.Refresh()
						' The box is ticked first because its value is what gets sent as the
						' printed flag. With no grid selection only the on-screen box changes and
						' nothing is sent.
						m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked = True

						'Buscamos el id del libro
						If m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows.Count > 0 Then
							Dim iIdLibroIncidencia As Integer = CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("OrdenLi = " & m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Cells("Libro").Value)(0)("Id_incidencia"))
							Dim iPosicionLibro As Integer = m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Index
							Dim oExpediente As New Expediente
							' Passes -1 as the new state and, as the old state, the Estado read
							' from the DataSet before Refrescar replaces it.
							oExpediente.ModificarDatosLibroIncidencias( _
							m_frmMeFormLibroDeIncidencias.IdExpediente, iIdLibroIncidencia, Nothing, -1, _
							CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_incidencia = " & iIdLibroIncidencia)(0)("Estado")),
							m_frmMeFormLibroDeIncidencias.checkBoxImpreso.Checked, _
							"", Nothing, _
							New Object() {EstadoDeUsuario.UsuarioConectado})

							Refrescar()
							m_frmMeFormLibroDeIncidencias.GridLibros.Rows(iPosicionLibro).Selected = True
						End If
					End If
					m_frmMeFormLibroDeIncidencias.Refresh()
				End If
			End If
			LeerContenidoImprimible()
			Dim iModoImpresion As Integer
			' Print mode 1 goes to FormConfiguracionImpresion together with the preview dialog's
			' document, the label content, the user's entity id and the delegation code. That form
			' is shown through the form's OnFormShow rather than this class's FormShow event.
			iModoImpresion = 1
			Dim oFormConfiguracion As FormConfiguracionImpresion
			oFormConfiguracion = New FormConfiguracionImpresion(iModoImpresion, m_frmMeFormLibroDeIncidencias.PrintPreviewDialogLibroIncidencias.Document, m_oContenidoImprimible, CInt(EstadoDeUsuario.IdEntidadUsuario), EstadoDeUsuario.CodigoDelegacion)
			m_frmMeFormLibroDeIncidencias.OnFormShow(CType(oFormConfiguracion, WinForm), True)
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Sub
	''' <summary>
	''' Tries to mark the current document as administratively reviewed and returns the cached flag
	''' afterwards. It acts only when the document is not yet reviewed, a document is resolved and
	''' its book is not Anulado. The server check then answers 1 (ask and confirm) or 0, -1 or -2
	''' (each shows its own message); any other answer does nothing. With bRefrescar the form
	''' reloads and selects the remembered index again, which is 0 when the document has no book.
	''' </summary>
	Friend Function ConfirmarRevAdm(ByVal bRefrescar As Boolean) As Boolean
		Dim odocumento As Documento
		Dim intAprobacionAdministrativa As Integer
		Try
			Dim iDocumento As Integer = GetIdDocumento()
			Dim iEstadoLibro As TiposEstadosLibroIncidencias
			Dim iPuntero As Integer = 0
			' The book's Estado and the grid index are read only when the document has a book, and
			' a selected grid row is then required.
			If m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_Documento = " & iDocumento).Length > 0 Then
				iEstadoLibro = CInt(m_dSetDatosLO.Tables("LibrosIncidencias").Select("Id_Documento = " & iDocumento)(0)("Estado"))
				iPuntero = m_frmMeFormLibroDeIncidencias.GridLibros.SelectedRows(0).Index
			End If
			If Not m_bRevisadoAdministrativo AndAlso Not iDocumento = -1 AndAlso Not iEstadoLibro = TiposEstadosLibroIncidencias.Anulado Then
				odocumento = New Documento
				intAprobacionAdministrativa = odocumento.ComprobarAprobadoAdministrativo(m_frmMeFormLibroDeIncidencias.IdExpediente, iDocumento)
				If (intAprobacionAdministrativa = 1) Then
					If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextConfirmarRevisionAdministrativa"), MessageBoxButtons.OKCancel) = DialogResult.OK Then
						' A book still in Borrador is confirmed first, and then the document gets
						' the AprobadoAdministrativo state. The cached flag and the menu picture
						' are set at once rather than waiting for a reload.
						If iEstadoLibro = TiposEstadosLibroIncidencias.Borrador Then
							'Si el libro está solicitado se confirma el borrador
							MenuConfirmarBorrador()
						End If
						'Insertamos el estado de documento APROBADO_ADMINISTRATIVAMENTE
						odocumento.InsertarEstadoDocumento(iDocumento, m_frmMeFormLibroDeIncidencias.IdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AprobadoAdministrativo, New Object() {EstadoDeUsuario.UsuarioConectado})
						m_frmMeFormLibroDeIncidencias.WinMenuRevisionAdm.PictureVisible = True
						m_bRevisadoAdministrativo = True
					End If

				ElseIf intAprobacionAdministrativa = 0 Then
					WinMsgForm.ShowError(ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDatosTecnicosEconomicos"))
				ElseIf intAprobacionAdministrativa = -1 Then
					WinMsgForm.ShowError(ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDocumentacionDeRenunciaOtrosTecnicos"))
				ElseIf intAprobacionAdministrativa = -2 Then
					WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFaltaFuncionesCese"))
				End If
			End If
			If bRefrescar Then
				Me.Refrescar()
				m_frmMeFormLibroDeIncidencias.GridLibros.Rows(iPuntero).Selected = True
			End If
			Return m_bRevisadoAdministrativo
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			odocumento = Nothing
		End Try
	End Function

	''' <summary>
	''' Opens the visado form for the current document when it is not yet technically approved, the
	''' mandatory fields pass, and the administrative review is already done or confirmed now.
	''' ConfirmarRevAdm is called with False, so the form is not reloaded before the visado form
	''' appears.
	''' </summary>
	Friend Sub AprobadoTecnico()
		Dim odocumento As Documento
		Try
			Dim oFormVisado As FormVisado
			Dim iIdDocumento As Integer
			iIdDocumento = GetIdDocumento()
			If Not m_bAprobadoTecnico Then
				If ComprobarCamposObligatorios() Then
					m_frmMeFormLibroDeIncidencias.Cursor = Cursors.WaitCursor
					If ConfirmarRevAdm(False) Then

						Dim NumColegiadosActuacion As String

						' The actuation text is the expediente code itself when it already holds a
						' comma; otherwise it is the code, a comma and the document id, so code E1
						' with document 42 gives E1,42.
						If m_frmMeFormLibroDeIncidencias.CodigoExpediente.Contains(",") Then
							NumColegiadosActuacion = m_frmMeFormLibroDeIncidencias.CodigoExpediente
						Else
							NumColegiadosActuacion = m_frmMeFormLibroDeIncidencias.CodigoExpediente & "," & iIdDocumento.ToString
						End If
						Dim rDelegacionTramite As DataTable
						odocumento = New Documento
						Dim iIdDelegacion As Integer
						Dim Idtitulodocumento As Integer
						' Row 0 of the delegation result must exist. Its Id_Delegacion_Tramite and
						' the document's title id go to FormVisado with the digital format fixed.
						rDelegacionTramite = odocumento.DameDelegacionTramite(m_frmMeFormLibroDeIncidencias.IdExpediente, iIdDocumento)
						iIdDelegacion = rDelegacionTramite.Rows(0)("Id_Delegacion_Tramite")
						Idtitulodocumento = odocumento.iDameIdTituloDocumento(m_frmMeFormLibroDeIncidencias.IdExpediente, iIdDocumento)
						oFormVisado = New FormVisado(m_frmMeFormLibroDeIncidencias.IdExpediente, iIdDocumento, NumColegiadosActuacion, True, TiposFormatos.Digital, Idtitulodocumento, iIdDelegacion)
						RaiseEvent FormShow(oFormVisado, True)
					End If
				End If
			End If
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
			m_frmMeFormLibroDeIncidencias.Cursor = Cursors.Default
			odocumento = Nothing
		End Try
	End Sub

	Friend Sub MenuVerTodos()
		Try
			' Opens another book form for the same expediente with only the part of
			' CodigoExpediente before the first comma (E1,42 gives E1) and empty strings or
			' Nothing for the other arguments, handed to the host through FormShow.
			Dim frm As New FormLibroDeIncidenciasNuevo(m_frmMeFormLibroDeIncidencias.IdExpediente, m_frmMeFormLibroDeIncidencias.CodigoExpediente.Split(",")(0), "", Nothing, Nothing, "", "")
			RaiseEvent FormShow(frm, True)
		Catch etd As Generic.Log.LogSavedException
			Throw etd
		Catch ex As Exception
			SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException()
		Finally
		End Try
	End Sub
#End Region
End Class
