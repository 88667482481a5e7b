Imports Syncfusion.Grid
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Constantes
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Gui.Forms
Imports Gui
Imports System.Text
Imports Generic.Tools.Validations
Imports Generic.UtilityForms
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports System.ComponentModel.ComponentResourceManager
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Comun
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.RegistroDocumentalConstantes
Imports SolteVan.EvlaRex.Arquitectos.ArquitectosConstantes
Imports SolteVan.EvlaRex.GestionEconomica.GestionEconomicaConstantes
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Avisos.AvisosConstantes
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Avisos.AvisosConstantes
Imports SolteVan.EvlaRex.InformesEImpresion.InformesEImpresionConstantes
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Security
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases.SqlServer
Imports Generic.Databases
Imports Generic.Databases.Database

Imports Syncfusion.Windows.Forms.Grid.Grouping

Partial Public Class FormEstructuraDocumentalCode

#Region " Expande recursivamente el arbol hasta el nodo tipo 'iIdTipoNodo' que se pase como parámetro "
	''' <summary>
	''' iIdTipoNodo is not read; which nodes are expanded depends only on node type, view mode and
	''' download state.
	''' </summary>
	Friend Sub ExpandirNodosRecursivamenteHastaTipoNodo(ByVal tNodeActual As TreeNode, ByVal iIdTipoNodo As TipoNodo)
		Dim i As Integer
		Try

			' Or evaluates both sides. A document, or a directory in thematic view, that is not
			' yet downloaded is collapsed and not descended into. Every other node is expanded,
			' and each child goes to ExpandirNodosRecursivamente.
			If CBool((m_frm.ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = TipoNodo.Documento Or _
				(m_frm.bModoVistatematica AndAlso CBool(m_frm.ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = TipoNodo.Directorio))) AndAlso _
					CBool(m_frm.ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.DocumentoDescargado) = False)) Then
				tNodeActual.Collapse()
			Else
				tNodeActual.Expand()
				For i = 0 To tNodeActual.Nodes.Count - 1
					ExpandirNodosRecursivamente(tNodeActual.Nodes(i))
				Next
			End If

		Catch ex As LogSavedException
			' A LogSavedException has already been logged, so it is rethrown as is. Any other
			' exception is logged once and replaced, so it is not logged again further up.
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub
#End Region

#Region " Contrae recursivamente el arbol "

	'Contrae recursivamente el arbol
	Friend Sub ContraerNodosRecursivamente(ByVal tNodeActual As TreeNode)
		Dim i As Integer
		Try

			' The node is collapsed in both branches. In the second branch, children not marked
			' Contraido are then passed to ExpandirNodosRecursivamente.
			If (CBool(m_frm.ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = TipoNodo.Documento) AndAlso _
				CBool(m_frm.ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.DocumentoDescargado) = False)) Then
				tNodeActual.Collapse()
			Else
				' 10/09/2007 Si es un nodo Directorio y con doble click se contraen los hijos
				tNodeActual.Collapse()
				For i = 0 To tNodeActual.Nodes.Count - 1
					If CBool(Not m_frm.ObtenerValorAtributoEnNodo(tNodeActual.Nodes(i), TipoAtributos.Contraido)) Then
						ExpandirNodosRecursivamente(tNodeActual.Nodes(i))
					End If
				Next
			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub
#End Region

#Region " Establece modo consulta (habilita o no los botones guardar y cancelar "

	Private Sub ControlesModoConsultaDelegacion(ByVal bEnabled As Boolean)
		Try

			m_frm.buttonCancelar.Enabled = bEnabled
			m_frm.buttonGuardar.Enabled = bEnabled

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub
#End Region

#Region " Cambia el idioma de todas las cadenas del form "

	Friend Sub ChangeLanguage()
		Dim estr As EstructuraDocumental
		Dim dsetTemp As DataSet
		Dim tableTemp As DataTable
		Try

			' Set for the duration of the relabel; cleared again before Form_Activated and at the
			' end.
			m_bEnChangeLanguage = True

			' Titulo del formulario:
			m_frm.Text &= " " & m_frm.textBoxExpediente.Text

			'Si el formulario está creado y visible se "implanta" la tabla
			'de documentos por si se produce un cambio de idioma para que se vea
			'la descripción del documento
			If TORNERA And _
			   Not ValoresTrabajoUsuario.TrabajosEnVentanaModal And _
			   m_bFormLoad And _
			   m_iCurrentLanguage <> ResourcesPool.ActualLanguage And _
			   (Not m_frm.Tag = "Closed") Then

				' This reload runs only when the active language differs from the stored one; the
				' block further down then stores the new language.
				estr = New EstructuraDocumental
				If Not (m_dSetExpediente Is Nothing) Then
					dsetTemp = estr.DameDatosExpedienteMinimos(m_frm.m_iIdExpediente, _
															   Generic.Resources.ResourcesPool.ActualLanguage)
					AnexarCamposEndTableDocumentosParaExplorador(dsetTemp.Tables("documentos"), _
																 m_dSetExpediente.Tables("estados_documentos"), _
																 m_dSetExpediente.Tables("incidencias"))

					Utilidades.ConstruyeCampoTituloConPrefijosTiposModificaciones(dsetTemp.Tables("documentos"))

					' Only tables that already exist in m_dSetExpediente are replaced; tables it
					' lacks are not added.
					For Each tableTemp In dsetTemp.Tables
						If Not m_dSetExpediente.Tables(tableTemp.TableName) Is Nothing Then
							' A DataSet cannot hold two tables with the same name, so the old
							' table is removed before the new one is added.
							m_dSetExpediente.Tables.Remove(tableTemp.TableName)
							' Copy is needed because a DataTable that already belongs to dsetTemp
							' cannot be added to another DataSet.
							m_dSetExpediente.Tables.Add(dsetTemp.Tables(tableTemp.TableName).Copy())
						End If
					Next

					' The root node gets the street of the first address, or an empty string when
					' there are no addresses.
					If Not m_dSetExpediente Is Nothing AndAlso (m_dSetExpediente.Tables("direcciones").Rows.Count > 0) Then
						Me.AsignarAtributoANodo( _
							m_frm.treeEstructura.Nodes(0), _
							"Emplazamiento", _
							TipoAtributos.Emplazamiento, _
							True, _
							GetType(String), _
							m_dSetExpediente.Tables("direcciones").Rows(0)("calle"))
					Else
						AsignarAtributoANodo(m_frm.treeEstructura.Nodes(0), _
							"Emplazamiento", _
							TipoAtributos.Emplazamiento, _
							True, _
							GetType(String), _
							"")
					End If

					' Existence checks are skipped in historical and thematic modes, and when the
					' tree has no root.
					If Not (m_frm.bModoHistorico Or m_frm.bModoVistatematica) Then
						If (m_frm.treeEstructura.Nodes.Count > 0) Then
							ComprobarExistenciaEnDbNodosDocumento(m_frm.treeEstructura.Nodes(0))
							ComprobarExistenciaEnNodosDeDocumentoDb()
						End If
					End If

				End If
			End If

			If m_iCurrentLanguage <> ResourcesPool.ActualLanguage Then
				InicializarDSetTipos()
				' The stored language is updated before the check further down, so after a switch
				' that check compares equal and the document id in Tag is read back and
				' Form_Activated runs.
				m_iCurrentLanguage = ResourcesPool.ActualLanguage
				EstablecerRecursoBotonesPanelAcciones()

				ConfigurarToolTip()
				' Errors while redrawing the state info are ignored so the rest of the relabelling
				' still completes.
				Try
					DesplegarInfoEstadoDeDocumentoODirectorioOFichero()
				Catch
				End Try
			End If

			If m_frm.bModoVistatematica Then
				m_frm.chkHistorico.Text = ResourcesPool.GetString("Texthistoricoversiones")
				m_frm.labelVista.Text = ResourcesPool.GetString("TextVistaTematicaafecha")
			Else
				m_frm.chkHistorico.Text = ResourcesPool.GetString("Texthistoricoenvios")
				If Not m_frm.m_MenuVistaTematica Is Nothing Then
					m_frm.labelVista.Text = ResourcesPool.GetString("TextVistaDocumentos")
				Else
					m_frm.labelVista.Text = ResourcesPool.GetString("TextDocumentos")
				End If
			End If

			If Not (m_dSetExpediente Is Nothing) Then
				' An empty expediente table resets the case id to 0.
				If (m_dSetExpediente.Tables("expediente").Rows.Count = 0) Then
					m_frm.m_iIdExpediente = 0
				End If
			End If

			If TORNERA AndAlso _
					Not m_frm.Tag = "Closed" AndAlso _
					m_iCurrentLanguage = ResourcesPool.ActualLanguage AndAlso _
					(IsNumeric(m_frm.Tag) And m_bFormLoad) Then

				' A numeric Tag holds the id of the document to reselect.
				m_frm.m_iIdDocumento = CInt(m_frm.Tag)

				' The flag is cleared before Form_Activated runs, so that call sees it off.
				m_bEnChangeLanguage = False

				'habilita o desabilita los controles de la consulta
				Me.Form_Activated()
			End If

			ActualizarLabelTituloModoInsercionArchivosTrabajo()
			m_bEnChangeLanguage = False

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub
#End Region

#Region "Vuelve a cargar el documento seleccionado de la base de datos"
	''' <summary>
	''' Needs m_dSetExpediente already loaded. The state and incident tables are read from it before
	''' its tables are replaced.
	''' </summary>
	Friend Sub RefrescarBdYDesplegarNodoDocumento()
		Dim estr As New EstructuraDocumental
		Dim dsetTemp As DataSet
		Dim tableTemp As DataTable

		Try

			dsetTemp = estr.DameDatosExpedienteMinimos(m_frm.m_iIdExpediente, Generic.Resources.ResourcesPool.ActualLanguage)
			AnexarCamposEndTableDocumentosParaExplorador(dsetTemp.Tables("documentos"), m_dSetExpediente.Tables("estados_documentos"), m_dSetExpediente.Tables("incidencias"))
			Utilidades.ConstruyeCampoTituloConPrefijosTiposModificaciones(dsetTemp.Tables("documentos"))
			For Each tableTemp In dsetTemp.Tables
				If Not m_dSetExpediente.Tables(tableTemp.TableName) Is Nothing Then
					m_dSetExpediente.Tables.Remove(tableTemp.TableName)
					m_dSetExpediente.Tables.Add(dsetTemp.Tables(tableTemp.TableName).Copy())
				End If
			Next

			ComprobarTipoExpedienteEnNuevoModelo()

			RefrescarDocumento(True)

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub
#End Region

#Region "Sustituye el texto de ayuda flotante por los recursos externos. Para poder cambiar de idioma"
	Private Sub EstablecerRecursoBotonesPanelAcciones()

		Try

			If Not (m_frm.m_MenuBorrarDirectorio Is Nothing) Then
				' When the delete-directory menu is disabled the button is captioned to add a
				' directory. The caption is not changed when that menu does not exist.
				If Not (CBool(m_frm.m_MenuBorrarDirectorio.Enabled)) Then
					m_frm.buttonInfoDirectorioBorrarArchivos.Text = " " & ResourcesPool.GetString("TextAñadirDirectorio")
				Else
					m_frm.buttonInfoDirectorioBorrarArchivos.Text = " " & ResourcesPool.GetString("TextBorrarDirectorio")
				End If
			End If
			m_frm.buttonInfoDirectorioAnadirfichero.Text = " " & ResourcesPool.GetString("TextAñadirFichero")
			m_frm.buttonInfoDirectoriofirmar.Text = " " & ResourcesPool.GetString("Textfirmar") & " " & ResourcesPool.GetString("TextColumncarpeta")
			m_frm.buttonInfoDocComunicacionesVisado.Text = "   " & ResourcesPool.GetString("TextComunicacionesVisado")
			m_frm.buttonInfoDocPrepararParaEnviar.Text = ResourcesPool.GetString("TExtbuttonEnvioCompleto")
			m_frm.buttonInfoDocFirmar.Text = "   " & ResourcesPool.GetString("textfirmar") & " " & ResourcesPool.GetString("TextDocumento")
			m_frm.buttonInfoFicheroExcluir.Text = ResourcesPool.GetString("TextborrarFichero")
			m_frm.buttonInfoFicheroFirmar.Text = ResourcesPool.GetString("textfirmar") & "  " & ResourcesPool.GetString("TextColumnArchivo")
			m_frm.buttonInfoFicheroSustituir.Text = ResourcesPool.GetString("TExtsustituirfichero")
			m_frm.buttonInfoDocAutoRetencion.Text = "  " & ResourcesPool.GetString("TextRetenerDocumentoTorneRa")
			m_frm.buttonInfoDocVisadoUrgente.Text = "  " & ResourcesPool.GetString("Textvisadourgente")
			m_frm.buttonInfoAnadirArchivosTraballo.Text = "   " & ResourcesPool.GetString("TextModoAñadirArchivostrabajo")

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub
#End Region

	#Region "Comprueba que cada nodo de documento existe en la tabla de BD de carpetas"
	' 1º Comprueba cada nodo de documento, recorrerla, en la BD, y si ha sido borrada, elimina el nodo
	' 2º Comprueba, además, que ha cambiado algún título, botón tipificar documentos NO visado
	Private Sub ComprobarExistenciaEnDbNodosDocumento( _
				ByVal tNodeActual As TreeNode)

		Dim idDoc As Integer
		Dim sTituloNodo As String
		Dim drDoc As DataRow()
		Dim i As Integer

		Try

			If ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
				' Si es documento, lo comprobamos
				' Obtenemos los valores. El título del nodo (se ha podido editar)
				idDoc = CInt(ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.IdDocumento))
				' The title is trimmed before it is compared with the title built from the
				' database row.
				sTituloNodo = tNodeActual.Text.Trim

				' Seleccionamos el documento
				drDoc = m_dSetExpediente.Tables("Documentos").Select("id_documento = " & idDoc.ToString)
				' Comprobamos si ha sido visado o borrado (NOTA: NO PueDE ser visado sin ser firmado,
				'	ya que si de este nodo se le ha pasado al nodo de Documentos de Coagestión es porque estaba firmado)
				If (drDoc.Length = 0) Then
					' El documento ya no existe (lo han eliminado o visado)
					tNodeActual.Remove()
				Else
					'11/12/2009 La función FormatearTítuloEnArbol sólo me devuelve el título en el idioma predeterminado
					'si no está el recurso en el idioma. Esto al comparar el título del documento me puede dar problemas por
					'lo que se pasa además como parámetro el título del documento obtenido de la BD.
					If Not sTituloNodo = FormatearTituloDocumentoEnArbol(idDoc, drDoc(0)("titulo")) Then
						' ha cambiado de título, lo actualizamos en la BD y en el arbol
						tNodeActual.Text = FormatearTituloDocumentoEnArbol(idDoc, drDoc(0)("titulo"))

						'Si estamos en tortafen estudio y se ha cambiado el título del documento no se pueden tipificar más 
						'documentos.
						If Isnull(drDoc(0)("id_tipo_documento_titulo"), CStr(-99)) = ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.IdTipoTituloDocumento) Then

							Dim dvDoc As DataView = New DataView(m_dSetExpediente.Tables("documentos"))
							dvDoc.RowFilter = "id_documento = " & Generic.Databases.Database.QueryLiteral.FromNumber(idDoc)

							' Actualizamos los atributos de titulo, títulos específicos, ...
							Me.AnadirInformaciondeDocumentoANodoDocumento(tNodeActual, idDoc, dvDoc(0), m_dSetExpediente.Tables("estados_Documentos"), m_dSetExpediente.Tables("incidencias"), Nothing)

							' The document's information was just reloaded, so the node is marked
							' as downloaded.
							AsignarAtributoANodo(tNodeActual, _
												 "Descargado", _
												 TipoAtributos.DocumentoDescargado, _
												 False, _
												 GetType(Boolean), _
												 True)

							'-We need to update data from the DB on documents. Info for sign cannot be obtained from treenodes-
							Me.AnadirInformacionDeFirmaANodoDocumentoSobreAgentes(tNodeActual, m_frm.m_iIdExpediente, idDoc, CInt(drDoc(0)("id_tipo_documento_titulo")))

						Else
							' The title changed but the title type did not match the node's, so
							' the whole document is refreshed instead of patching the node.
							Me.RefrescarDocumento(False)

						End If

					Else
						' no ha cambiado el titulo
						Me.AnadirInformacionDeFirmaANodoDocumentoSobreAgentes(tNodeActual, m_frm.m_iIdExpediente, idDoc, CInt(drDoc(0)("id_tipo_documento_titulo")))
					End If
					Me.ComprobarFirmaRequeridaCompletaArchivosDedocumento(tNodeActual)

					' Actualizamos el listview
					Me.ActualizarListView()
				End If

			Else
				' Seguimos buscando nodos de documento
				For i = tNodeActual.Nodes.Count - 1 To 0 Step -1
					' Each child is checked in its own Try, so one failure is logged and the
					' remaining children are still visited.
					Try
						ComprobarExistenciaEnDbNodosDocumento(tNodeActual.Nodes(i))
					Catch ex As Exception
						LogClient.SaveErrorInRemoteLogFile(ex, "El nodo ha sido eliminado")
					End Try
				Next i
			End If

		Catch ex As LogSavedException
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
		End Try

	End Sub
#End Region

	' Nos devuelve el número de fichero de que consta un (o varios) nodos de fase de proyecto, documentos,
	'	fichero, ...
	Private Sub DameFicherosEnNodo( _
				ByVal tNodeActual As TreeNode, _
				ByRef iNumHijos As Integer)
		' iNumHijos accumulates and is not reset, so the caller must initialise it. Directories
		' are counted, not descended: two directories with 3 and 2 children add 5.
		Dim i As Integer

		Try

			If (ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = _
				TipoNodo.Directorio) Then
				' Si es directorio, devolvemos el número de hijos que contiene
				iNumHijos += tNodeActual.Nodes.Count
			Else
				' Seguimos buscando nodos de documento
				For i = 0 To tNodeActual.Nodes.Count - 1
					DameFicherosEnNodo(tNodeActual.Nodes(i), iNumHijos)
				Next i
			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try

	End Sub

#Region "Obtención del siguiente y anterior exepediente"
	Friend Sub NextExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim iter As Integer
		Dim cexpediente As Expediente
		Try

			cexpediente = New Expediente
			If Not TORNERA Then
				' Outside Tortafen Estudio the lookup uses the case number text; inside, it uses
				' the case id.
				iter = cexpediente.CompruebaExpedienteSiguiente(m_frm.textBoxExpediente.Text)
			Else
				iter = cexpediente.CompruebaExpedienteSiguienteTorneRa(m_frm.m_iIdExpediente)
			End If
			' -1 means there is no case in that direction; the current id and view stay unchanged.
			If (iter = -1) Then
				WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))
			Else
				m_frm.m_iIdExpediente = iter
				Refrescar()
				m_frm.ActualizarTituloSolapa()
			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub

	Friend Sub PreviousExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim iter As Integer
		Dim cexpediente As Expediente

		Try

			cexpediente = New Expediente
			If Not TORNERA Then
				iter = cexpediente.CompruebaExpedienteAnterior(m_frm.textBoxExpediente.Text)
			Else
				iter = cexpediente.CompruebaExpedienteAnteriorTorneRa(m_frm.m_iIdExpediente)
			End If
			' -1 means there is no previous case; the current id and view stay unchanged.
			If (iter = -1) Then
				WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoseEncuentranDatos"))
			Else
				m_frm.m_iIdExpediente = iter
				Refrescar()
				m_frm.ActualizarTituloSolapa()
			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try
	End Sub
#End Region

#Region "23/04/2010"

	'22/02/2010 Comprueba que el archivo está en el directorio proporcionado por el path.
	Private Function ComprobarExistenciaFicheroEnDirectorio(ByVal tNodeActual As TreeNode, ByVal sNombreFichero As String) As Boolean

		Dim iFich As Integer
		Dim sRutaFich As String
		Dim iHijo As Integer

		Try
			' A temporal directory is swapped for its parent, so the search covers its sibling
			' files too.
			If ObtenerValorAtributoEnNodo(tNodeActual, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Then
				tNodeActual = tNodeActual.Parent
			End If

			' Si es directorio, devolvemos el archivo
			For iFich = 0 To tNodeActual.Nodes.Count - 1

				'Si es directorio, pero no de los temporales salimos. Son los que están colgados del directorio al que queremos añadir archivos
				' No deberían existir ya que los archivos se sustituyen, por lo que es un caso extraño, pero aún así se comprueba.
				If Not ObtenerValorAtributoEnNodo(tNodeActual.Nodes(iFich), TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
					If ObtenerValorAtributoEnNodo(tNodeActual.Nodes(iFich), TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal Then
						For iHijo = 0 To tNodeActual.Nodes(iFich).Nodes.Count - 1
							If ObtenerValorAtributoEnNodo(tNodeActual.Nodes(iFich).Nodes(iHijo), TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
								'Nombre del fichero en su ruta.
								sRutaFich = ObtenerValorAtributoEnNodo(tNodeActual.Nodes(iFich).Nodes(iHijo), TipoAtributos.ArchivoRutaServidor)

								'Comprobar que el nombre del archivo está en el nodo
								If (Not sRutaFich Is Nothing) AndAlso (IOUtils.GetFileNameFromPath(sRutaFich).ToUpper = IOUtils.GetFileNameFromPath(sNombreFichero).ToUpper) Then
									Return True
								End If
							End If
						Next
					End If
				Else
					'Nombre del fichero en su ruta.
					sRutaFich = ObtenerValorAtributoEnNodo(tNodeActual.Nodes(iFich), TipoAtributos.ArchivoRutaServidor)

					'Comprobar que el nombre del archivo está en el nodo
					If Not sRutaFich Is Nothing AndAlso (IOUtils.GetFileNameFromPath(sRutaFich).ToUpper = IOUtils.GetFileNameFromPath(sNombreFichero).ToUpper) Then
						Return True
					End If
				End If

			Next iFich


		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try

	End Function

	Private Function ComprobarExistenciaFicheroEnDocumento(ByVal tNodeActual As TreeNode, ByVal sNombreFichero As String) As Boolean
		Dim tNodoDoc As TreeNode

		' Buscamos el nodo del documento en el que se ha dado la orden de crear el directorio y se busca el archivo
		Try
			tNodoDoc = tNodeActual
			' The node must be a document or lie under one. Otherwise Parent reaches Nothing and
			' the lookup ends in the catch.
			While ObtenerValorAtributoEnNodo(tNodoDoc, TipoAtributos.TipoNodo) <> TipoNodo.Documento
				tNodoDoc = tNodoDoc.Parent
			End While

			If BuscarNodoPorNombre(tNodoDoc, IOUtils.GetFileNameFromPath(sNombreFichero)) IsNot Nothing Then
				Return True
			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New LogSavedException()
		End Try

	End Function


#End Region

End Class
