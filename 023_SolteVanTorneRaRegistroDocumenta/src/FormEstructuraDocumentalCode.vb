' Backs the document-structure form: it keeps a reference to the form it was built with and works
' directly on that form's tree, list view, context-menu items, mode flags and progress controls,
' holding almost no state of its own. Before the context menu shows, it picks an initializer from
' the selected node's type attribute, then applies file-menu rules and the historic-mode lockdown.
' Saving builds the delivery XML on the form, consolidates it on the server, copies pending files
' to the remote base folder, and rolls back any entry left unuploaded. It then writes the server
' ids back into the tree and clears the form's change flag. Other methods open related forms for
' the selected node, clean or rewrite stored file routes, and run the new-document wizard, whose
' UserChoice event this class handles; most methods log unexpected exceptions remotely and rethrow
' them as LogSavedException.
Imports System
Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Data

Imports Generic
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.UtilityForms
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.RegistroDocumental

Imports SolteVan.EvlaRex.RegistroDocumental.Utilidades


Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Constantes
Namespace SolteVan.TorneRa.RegistroDocumental

	''' <summary>
	''' All working data lives on the form passed to the constructor; besides that reference, the
	''' only other field is the wizard, and it is kept only so its event can be handled.
	''' </summary>
	Public Class FormEstructuraDocumentalCode

#Region " Constantes "
		''' <summary>
		''' Resource key declared Friend, so code elsewhere in the assembly can read it; the
		''' remaining keys are private to this class.
		''' </summary>
		Friend Const KEY_MENSAJE_GUARDAR_OK As String = "TextEstructuraGuardadaOK"

		Private Const KEY_TEXTO_ERROR_TOKEN As String = "TextErrorTokenNecesario"
		Private Const KEY_TEXTO_INTRODUCIR_TOKEN As String = "TextInsertarToken"
		''' <summary>
		''' App-settings key whose value is the remote base folder; SubirFicheros and
		''' AbrirArchivoListViewDetalles join that value, a backslash and a relative server path to
		''' get a full file path.
		''' </summary>
		Private Const KEY_DIRECTORIO_BASE_REMOTO As String = "RemoteDocStructPath"
		Private Const KEY_TEXTO_ERROR_ABRIR_FICHERO_FISICO As String = "TextErrorAbrirFicheroFisico"

		Private Const KEY_TAMANO_CERTIFICADO As String = "BitsCertificado"

		Private Const KEY_TEXTO_CAMBIO_TRATAMIENTO As String = "TextErrorCambioTratamiento"

		''' <summary>
		''' Upper bound on progress-bar segments: with more items than this, each segment stands for
		''' several items (see ActualizaBarraProgreso); with fewer, there is one segment per item.
		''' </summary>
		Private Const NSTEPS As Integer = 40

		Private Const TAG_EXPEDIENTE As String = "Expediente"
		Private Const TAG_DOCUMENTO As String = "Documento"
		Private Const TAG_DIRECTORIO As String = "Directorio"
		''' <summary>
		''' Element name of the file entries in the consolidated XML; the upload, rollback and
		''' progress code iterate over every element with this tag.
		''' </summary>
		Private Const TAG_ARCHIVO As String = "Archivo"
		Private Const TAG_BORRADO As String = "Borrado"
		Private Const TAG_TITULO As String = "TITULO"
		Private Const TAG_ESTRUCTURA As String = "ESTRUCTURA"
		''' <summary>
		''' On a file entry this holds the server structure id, which is used for server paths, the
		''' local pending-upload table and rollback deletes.
		''' </summary>
		Private Const ATRIBUTO_ID As String = "ID"
		''' <summary>
		''' Links a file entry in the XML back to its tree node through the node's ArchivoIdCliente
		''' attribute; an empty value is turned into -1 before the lookup.
		''' </summary>
		Private Const ATRIBUTO_ID_FICHERO_CLIENTE As String = "IDFICHEROCLIENTE"
		Private Const ATRIBUTO_ID_DOCUMENTACION As String = "IDDOCUMENTACION"
		Private Const ATRIBUTO_TIPO As String = "TIPO"
		Private Const ATRIBUTO_NOMBRE As String = "NOMBRE"
		Private Const ATRIBUTO_CREAR_ID_ARCHIVO As String = "CREARIDARCHIVO"
		Private Const ATRIBUTO_ESTATUS_VERIFICADO As String = "VERIFICADO"
		Private Const ATRIBUTO_ENVIO_COMPLETO As String = "ENVIOCOMPLETO"
		Private Const ATRIBUTO_FIRMA As String = "FIRMAARCHIVO"
		Private Const ATRIBUTO_ID_CERTIFICADO As String = "IDCERT"
		Private Const ATRIBUTO_ID_PRIVADO As String = "PRIVADO"
#End Region

#Region "Variables"

		''' <summary>
		''' Set once by the constructor and dereferenced without a null check by every method, so
		''' the helper needs a non-null form.
		''' </summary>
		Private m_frm As FormEstructuraDocumental
		''' <summary>
		''' WithEvents so that the UserChoice handler below is attached whenever
		''' LanzarAsistenteDocumentoNuevo assigns a new wizard to this field.
		''' </summary>
		Private WithEvents m_oFormAsistenteDocNuevo As FormWizardNuevo
#End Region

#Region " Constructores "
		Public Sub New(ByVal frm As FormEstructuraDocumental)
			m_frm = frm
		End Sub
#End Region

#Region " Menús contextuales "

		' Carga el menú contextual
		Friend Sub InicializarMenuContextual()
			' Removes the item by position, so each call removes whatever item currently sits at
			' index 6; running it a second time would take out a different item.
			Try
				' Elimnar la opción de firmar / borrar firma
				m_frm.m_oContextMenu.RemoveContextMenuAt(6)
			Catch excp As Generic.Log.LogSavedException
				' An already logged LogSavedException is passed on unchanged so it is not logged
				' twice; any other exception is logged remotely and replaced by a new
				' LogSavedException. The same pattern recurs throughout this class.
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub
		' Se produce antes de mostrar el menú contextual
		Friend Sub m_oContextMenu_Update()
			Try
				Dim nodeSeleccionado As TreeNode = m_frm.treeEstructura.SelectedNode
				' Sets the check mark from the node's EnvioCompleto attribute, treating a missing
				' attribute as unchecked. It runs before the per-type initializers because several
				' of them decide Enabled from this Checked value.
				If m_frm.ObtenerValorAtributoEnNodo(nodeSeleccionado, TipoAtributos.EnvioCompleto) Is Nothing OrElse m_frm.ObtenerValorAtributoEnNodo(nodeSeleccionado, TipoAtributos.EnvioCompleto) = False Then
					m_frm.m_MenuEnvioCompleto.Checked = False
				Else : m_frm.m_MenuEnvioCompleto.Checked = True
				End If
				If nodeSeleccionado Is Nothing Then
					' No hay ningún nodo seleccionado
					DeshabilitarTodosLosMenus()
				Else
					' Inicializar el menú de acuerdo a las características del nodo seleccionado
					Select Case CType(m_frm.ObtenerValorAtributoEnNodo(nodeSeleccionado, TipoAtributos.TipoNodo), TipoNodo)
						' Dispatches on the node type: a deleted directory shares the directory
						' initializer, and any type not listed here falls through to the generic
						' initializer.
						Case TipoNodo.Carpeta
							InicializarMenuCarpeta(nodeSeleccionado)
						Case TipoNodo.Documento
							InicializarMenuDocumento(nodeSeleccionado)
						Case TipoNodo.Directorio
							InicializarMenuDirectorio(nodeSeleccionado)
						Case TipoNodo.DirBorrado
							InicializarMenuDirectorio(nodeSeleccionado)
						Case TipoNodo.Archivo
							InicializarMenuFichero(nodeSeleccionado)
						Case TipoNodo.Expediente
							InicializarMenuExpediente(nodeSeleccionado)
						Case Else
							InicializarMenuGenerico(nodeSeleccionado)
					End Select
				End If
				' Runs after the per-type setup, so in historic mode every menu ends up disabled,
				' whatever the initializer enabled.
				If m_frm.bModoHistorico Then DeshabilitarTodosLosMenus()
				' Refresh lets the menu show the Enabled and Checked states set above.
				If m_frm.m_oContextMenu IsNot Nothing Then m_frm.m_oContextMenu.Refresh()
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub
		''' <summary>
		''' Used when no node is selected and for historic mode. Items tested for Nothing may be
		''' absent from the form's menu; the others are used without a check.
		''' </summary>
		Private Sub DeshabilitarTodosLosMenus()
			Try
				If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then m_frm.m_MenuAniadirDirectorio.Enabled = False
				If m_frm.m_MenuGestionarDirectoriosFasesTemporales IsNot Nothing Then m_frm.m_MenuGestionarDirectoriosFasesTemporales.Enabled = False
				m_frm.m_MenuAniadirFichero.Enabled = False
				If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then m_frm.m_MenuBorrarDirectorio.Enabled = False
				m_frm.m_MenuBorrarFichero.Enabled = False
				If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Enabled = False
				m_frm.m_MenuEnvioCompleto.Enabled = False

				' The restore, replace and restore-excluded items are treated as one group, and
				' only the restore item is checked for existence.
				If m_frm.m_MenurestaurarFichero IsNot Nothing Then
					m_frm.m_MenurestaurarFichero.Enabled = False
					m_frm.m_MenuSustituirFichero.Enabled = False
					m_frm.m_MenurestaurarFicherosExcluidos.Enabled = False
				End If

				' The basic-structure item stays visible while it is disabled; only the historic
				' or thematic lockdown in InicializarMenuGenerico hides it.
				If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Visible = True
				m_frm.m_MenuFirmar.Enabled = False
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub
		''' <summary>
		''' For a folder node, every structural item is switched off; InicializaMenusFicheros then
		''' decides the file items, and the document-signatures item is disabled after that call.
		''' </summary>
		Private Sub InicializarMenuCarpeta(ByVal oNodoSeleccionado As TreeNode)
			Try
				m_frm.m_MenuAbrirCompendio.Enabled = False
				If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then m_frm.m_MenuAniadirDirectorio.Enabled = False
				If m_frm.m_MenuGestionarDirectoriosFasesTemporales IsNot Nothing Then m_frm.m_MenuGestionarDirectoriosFasesTemporales.Enabled = False
				m_frm.m_MenuAniadirFichero.Enabled = False
				If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then m_frm.m_MenuBorrarDirectorio.Enabled = False

				If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Enabled = False
				m_frm.m_MenuIrADocumento.Enabled = False
				m_frm.m_MenuEnvioCompleto.Enabled = False
				m_frm.m_MenuVisadoUrgente.Enabled = False
				m_frm.m_MenuRetenerDocumento.Enabled = False

				InicializaMenusFicheros(oNodoSeleccionado)
				If m_frm.m_MenuFirmasDocumento IsNot Nothing Then m_frm.m_MenuFirmasDocumento.Enabled = False
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub
		''' <summary>
		''' For a document node, a completed delivery (Checked), historic mode or thematic view
		''' locks the structural items; otherwise each item is enabled from attributes read off the
		''' node.
		''' </summary>
		Private Sub InicializarMenuDocumento(ByVal oNodoSeleccionado As TreeNode)
			Try
				m_frm.m_MenuAniadirFichero.Enabled = False
				If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then m_frm.m_MenuBorrarDirectorio.Enabled = False
				m_frm.m_MenuIrADocumento.Enabled = True
				If m_frm.m_MenuEnvioCompleto.Checked Or m_frm.bModoHistorico Or m_frm.bModoVistatematica Then
					m_frm.m_MenuEnvioCompleto.Checkable = True
					m_frm.m_MenuEnvioCompleto.Enabled = False
					If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then m_frm.m_MenuAniadirDirectorio.Enabled = False
					If m_frm.m_MenuGestionarDirectoriosFasesTemporales IsNot Nothing Then m_frm.m_MenuGestionarDirectoriosFasesTemporales.Enabled = False
					If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Enabled = False
				Else
					' Enabled only when delivery is not yet marked complete and the node allows
					' basic structures. Example: Checked False and PermitirCrearEstructurasBasicas
					' True gives Enabled True.
					m_frm.m_MenuEnvioCompleto.Enabled = (Not m_frm.m_MenuEnvioCompleto.Checked And m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.PermitirCrearEstructurasBasicas))
					' Add-directory can only be switched on when the node has a title type and the
					' certificate check on that type returns False. In this branch Checked is
					' False, so the assignment sets True.
					If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdTipoTituloDocumento) IsNot Nothing Then
						If Not ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdTipoTituloDocumento)) Then
							If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then m_frm.m_MenuAniadirDirectorio.Enabled = Not m_frm.m_MenuEnvioCompleto.Checked
						End If
					End If


					' Comes after the title-type step, so a node carrying this certificate
					' attribute always ends with add-directory disabled.
					If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.CERTIFICADO_DIJeI2007) Then
						If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then m_frm.m_MenuAniadirDirectorio.Enabled = False
					End If

					If m_frm.m_MenuGestionarDirectoriosFasesTemporales IsNot Nothing Then m_frm.m_MenuGestionarDirectoriosFasesTemporales.Enabled = Not m_frm.m_MenuEnvioCompleto.Checked
					' A node marked CheckBoxSinFormato cannot create basic structures; for other
					' nodes the item follows the inverse of the complete-delivery check.
					If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.CheckBoxSinFormato) = True Then
						If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Enabled = False
					Else : If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Enabled = (Not m_frm.m_MenuEnvioCompleto.Checked)
					End If
				End If

				' File-level items are set last, so they are decided by InicializaMenusFicheros
				' rather than by the lines above.
				InicializaMenusFicheros(oNodoSeleccionado)
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub

		''' <summary>
		''' Directory and deleted-directory nodes: the go-to-document item is hidden in thematic
		''' view, and a completed delivery, thematic view or historic mode locks adding and
		''' deleting.
		''' </summary>
		Private Sub InicializarMenuDirectorio(ByVal oNodoSeleccionado As TreeNode)
			Try
				m_frm.m_MenuIrADocumento.Enabled = (Not m_frm.bModoVistatematica)
				m_frm.m_MenuEnvioCompleto.Enabled = True
				m_frm.m_MenuBorrarFichero.Enabled = False
				If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Enabled = False
				If m_frm.m_MenuEnvioCompleto.Checked Or m_frm.bModoVistatematica Or m_frm.bModoHistorico Then
					m_frm.m_MenuEnvioCompleto.Enabled = False
					If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then m_frm.m_MenuAniadirDirectorio.Enabled = False
					If m_frm.m_MenuGestionarDirectoriosFasesTemporales IsNot Nothing Then m_frm.m_MenuGestionarDirectoriosFasesTemporales.Enabled = False
					If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then m_frm.m_MenuBorrarDirectorio.Enabled = False
					m_frm.m_MenuAniadirFichero.Enabled = False
				Else
					m_frm.m_MenuEnvioCompleto.Enabled = False 'NO SE PUEDEN DEFINIR DOS SUBFASES CON EL MISMO CODIGO
					If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.CodigoSubfase) IsNot Nothing AndAlso Not m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.CodigoSubfase).isnothing Then
					End If
					If m_frm.m_MenuGestionarDirectoriosFasesTemporales IsNot Nothing Then m_frm.m_MenuGestionarDirectoriosFasesTemporales.Enabled = False
					' A directory whose structure type is Fichero can never be deleted from here;
					' other directories can be deleted while delivery is not complete.
					If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdTipoEstructura) = TiposEstructuras.Fichero Then
						If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then m_frm.m_MenuBorrarDirectorio.Enabled = False
					Else : If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then m_frm.m_MenuBorrarDirectorio.Enabled = Not m_frm.m_MenuEnvioCompleto.Checked
					End If
					' Add-file needs the template to accept modifications and an informatic status
					' other than 100; both attributes are read because And does not short-circuit.
					m_frm.m_MenuAniadirFichero.Enabled = (m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TemplateAceptaModif) And Not m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.ArchivoEstatusInformatico) = 100)

				End If
				' Whichever branch ran above, complete delivery and retain-document both end
				' disabled for directories.
				m_frm.m_MenuEnvioCompleto.Enabled = False
				m_frm.m_MenuRetenerDocumento.Enabled = False
				InicializaMenusFicheros(oNodoSeleccionado)
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub

		''' <summary>
		''' For a file node, every structural item is off; delete, sign, reorder and restore are
		''' left entirely to InicializaMenusFicheros.
		''' </summary>
		Private Sub InicializarMenuFichero(ByVal oNodoSeleccionado As TreeNode)
			Try
				m_frm.m_MenuIrADocumento.Enabled = (Not m_frm.bModoVistatematica)
				If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then m_frm.m_MenuAniadirDirectorio.Enabled = False
				If m_frm.m_MenuGestionarDirectoriosFasesTemporales IsNot Nothing Then m_frm.m_MenuGestionarDirectoriosFasesTemporales.Enabled = False
				m_frm.m_MenuAniadirFichero.Enabled = False
				If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then m_frm.m_MenuBorrarDirectorio.Enabled = False
				m_frm.m_MenuEnvioCompleto.Enabled = False
				If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Enabled = False
				If m_frm.m_MenuEliminarTrabajo IsNot Nothing Then m_frm.m_MenuEliminarTrabajo.Enabled = False
				m_frm.m_MenuRetenerDocumento.Enabled = False

				InicializaMenusFicheros(oNodoSeleccionado)
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub
		''' <summary>
		''' For the case-file node, every editing item is off and the basic-structure item is shown
		''' but disabled; the signatures and retain items are set after the file-menu call.
		''' </summary>
		Private Sub InicializarMenuExpediente(ByVal oNodoSeleccionado As TreeNode)
			Try
				m_frm.m_MenuIrADocumento.Enabled = False
				If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then m_frm.m_MenuAniadirDirectorio.Enabled = False
				If m_frm.m_MenuGestionarDirectoriosFasesTemporales IsNot Nothing Then m_frm.m_MenuGestionarDirectoriosFasesTemporales.Enabled = False
				m_frm.m_MenuAniadirFichero.Enabled = False
				If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then m_frm.m_MenuBorrarDirectorio.Enabled = False
				m_frm.m_MenuBorrarFichero.Enabled = False
				If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then
					m_frm.m_MenuCrearEstructuraBasica.Enabled = False
					m_frm.m_MenuCrearEstructuraBasica.Visible = True
				End If
				m_frm.m_MenuEnvioCompleto.Enabled = False

				InicializaMenusFicheros(oNodoSeleccionado)
				If m_frm.m_MenuFirmasDocumento IsNot Nothing Then m_frm.m_MenuFirmasDocumento.Enabled = False
				m_frm.m_MenuRetenerDocumento.Enabled = False
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub
		''' <summary>
		''' Used for node types without their own initializer, typically the tree root. Both
		''' branches of the import-wait flag enable the compendium and leave complete delivery
		''' disabled in the end.
		''' </summary>
		Private Sub InicializarMenuGenerico(ByVal oNodoSeleccionado As TreeNode)
			Try
				If Not m_frm.m_bEsperandoImportacion Then
					m_frm.m_MenuAbrirCompendio.Enabled = True
					m_frm.m_MenuIrADocumento.Enabled = False
					If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then m_frm.m_MenuAniadirDirectorio.Enabled = False
					If m_frm.m_MenuGestionarDirectoriosFasesTemporales IsNot Nothing Then m_frm.m_MenuGestionarDirectoriosFasesTemporales.Enabled = False
					m_frm.m_MenuAniadirFichero.Enabled = False
					If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then m_frm.m_MenuBorrarDirectorio.Enabled = False
					m_frm.m_MenuBorrarFichero.Enabled = False
					If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Enabled = False
					If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Visible = True
					If m_frm.m_MenuEnvioCompleto.Checked Then
						m_frm.m_MenuEnvioCompleto.Enabled = False
					Else
						m_frm.m_MenuEnvioCompleto.Enabled = True
					End If
					m_frm.m_MenuEnvioCompleto.Enabled = False

				Else
					m_frm.m_MenuAbrirCompendio.Enabled = True
					m_frm.m_MenuIrADocumento.Enabled = False
					If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then m_frm.m_MenuAniadirDirectorio.Enabled = False
					If m_frm.m_MenuGestionarDirectoriosFasesTemporales IsNot Nothing Then m_frm.m_MenuGestionarDirectoriosFasesTemporales.Enabled = False

					m_frm.m_MenuAniadirFichero.Enabled = False
					If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then m_frm.m_MenuBorrarDirectorio.Enabled = False
					m_frm.m_MenuBorrarFichero.Enabled = False
					If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Enabled = False
					If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Visible = True

					m_frm.m_MenuEnvioCompleto.Enabled = False
					m_frm.m_MenuEnvioCompleto.Enabled = False
				End If
				' Historic and thematic lockdown: it hides the basic-structure item, makes
				' complete delivery non-checkable and only shows go-to-document outside thematic
				' view.
				If m_frm.bModoHistorico Or m_frm.bModoVistatematica Then
					m_frm.m_MenuAniadirFichero.Enabled = False
					If m_frm.m_MenuBorrarDirectorio IsNot Nothing Then m_frm.m_MenuBorrarDirectorio.Enabled = False
					m_frm.m_MenuBorrarFichero.Enabled = False
					m_frm.m_MenuIrADocumento.Enabled = Not m_frm.bModoVistatematica 'Permitir mostrar a los documentos solo desde el árbol documental.
					If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Visible = False
					m_frm.m_MenuFirmar.Enabled = False
					m_frm.m_MenuEnvioCompleto.Checkable = False
					m_frm.m_MenuEnvioCompleto.Enabled = False
					If m_frm.m_MenuCrearEstructuraBasica IsNot Nothing Then m_frm.m_MenuCrearEstructuraBasica.Enabled = False
					m_frm.m_MenuEnvioCompleto.Enabled = False
					If m_frm.m_MenuAniadirDirectorio IsNot Nothing Then m_frm.m_MenuAniadirDirectorio.Enabled = False
					If m_frm.m_MenuGestionarDirectoriosFasesTemporales IsNot Nothing Then m_frm.m_MenuGestionarDirectoriosFasesTemporales.Enabled = False
				End If
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub

#End Region

#Region " Métodos para guardar la inf. de la estructura "

		' Método que se llama cuando se ordendan cerrar el formulario.
		' Pregunta si se quieren guardar cambios por si se ha cerrado
		' sin guardar la estructura.
		Friend Sub OnClose()
			' Historic mode is read-only, so closing never prompts; otherwise an unsaved change
			' asks with a literal prompt and saves through the no-argument overload.
			Try
				If m_frm.bModoHistorico Then Exit Sub
				If m_frm.m_bCambiosEstructuraDocumental Then
					If WinMsgForm.ShowQuestion("Desea guardar los cambios ?", MessageBoxButtons.YesNo) = DialogResult.Yes Then
						' Repaints the form before the save starts, so it is not left half drawn
						' behind the closed question box.
						m_frm.Refresh()
						buttonGuardar_Click()
					End If
				End If
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub

		Friend Function buttonGuardar_Click() As Boolean
			Try
				' Action Ninguna means files are uploaded during the save unless the form already
				' recorded a successful signing.
				buttonGuardar_Click(TiposAcciones.Ninguna)
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Function

		''' <summary>
		''' Main save path: generate, consolidate on the server, upload files, copy server ids back
		''' into the tree, then reset the form's change state.
		''' </summary>
		Friend Function buttonGuardar_Click(ByVal iAccion As TiposAcciones) As Boolean
			Dim sXmlEntrega As String
			Dim sXmlEstructura As String
			Dim oEstructuraDocumental As EstructuraDocumental
			Dim xmlDocret As XmlDocument = Nothing
			Dim bProcesoEstructuraDocumentalOK As Boolean
			Dim msg As String
			Try

				m_frm.Cursor = Cursors.WaitCursor

				' The delivery XML describes the tree as it is now; the server consolidates it as
				' the connected user and returns XML whose Archivo entries carry server ids.
				sXmlEntrega = m_frm.GenerarXMLEntrega()
				oEstructuraDocumental = New EstructuraDocumental
				sXmlEstructura = oEstructuraDocumental.ConsolidaEstructuraDocumental(sXmlEntrega, New Object() {EstadoDeUsuario.UsuarioConectado})
				xmlDocret = New XmlDocument
				xmlDocret.LoadXml(sXmlEstructura)
				' The upload is skipped after a successful signing and for the two Comprobar
				' actions; the ids are still applied to the tree below in every case.
				If Not Me.m_frm.m_bSeHaFirmadoConExito And Not (iAccion = TiposAcciones.Comprobar Or iAccion = TiposAcciones.Comprobar_Historial) Then
					' When the upload reports a failure, the rollback removes every entry still
					' flagged for upload and returns their names. Example: of two files, one
					' copies and one fails; only the failed one keeps SubirAServidor True, so only
					' its name appears in the BusinessException.
					If Not SubirFicheros(xmlDocret) Then
						msg = RoollBackFicherosNoSubidos(xmlDocret)
						If msg <> "" Then
							Throw New Generic.ServiceComponents.BusinessException(msg, "Error copiando ficheros")
						End If
					End If
				End If
				' The server ids must reach the tree before the deleted-node list and the change
				' flag are cleared, and before the list view is rebuilt from those nodes.
				m_frm.ActualizarIdDirectorios(xmlDocret)
				m_frm.ActualizarIdElementosFirmados(xmlDocret)
				m_frm.ArrayNodosBorrados.Clear()
				m_frm.m_bCambiosEstructuraDocumental = False
				m_frm.ActualizarListView()

				Try
					' A failure while rewriting routes is ignored, so it cannot turn a finished
					' save into an error.
					Me.ActualizarRutasAbsolutas()
				Catch ex As Exception
					' Dejar pasar la excepción
				End Try


				buttonGuardar_Click = True

				m_frm.m_bCambiosEstructuraDocumental = False

			Catch ex As Generic.ServiceComponents.BusinessException
				' A BusinessException is raised after the rollback has already run, so it is only
				' rethrown here.
				m_frm.Cursor = Cursors.Default
				Throw ex
			Catch ex As Log.LogSavedException
				' For other failures, flagged files are rolled back with the XML loaded so far
				' before the exception goes up; in the generic case the rollback's list of names
				' becomes the message.
				msg = RoollBackFicherosNoSubidos(xmlDocret)
				m_frm.Cursor = Cursors.Default
				Throw ex
			Catch ex As Exception
				msg = RoollBackFicherosNoSubidos(xmlDocret)
				m_frm.Cursor = Cursors.Default
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Log.LogSavedException(msg)
			Finally

				' Finally puts the cursor back in every path, success included.
				m_frm.Cursor = Cursors.Default
			End Try

		End Function

		''' <summary>
		''' Unlike OnClose, the prompt comes from resources and historic mode is not checked; the
		''' change flag is cleared whatever the answer or the result, so the user is not asked
		''' twice.
		''' </summary>
		Friend Sub ComprobarPendienteGuardar()
			Try
				If m_frm.m_bCambiosEstructuraDocumental Then
					If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextDeseaGuardarCambios"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
						m_frm.Refresh()
						buttonGuardar_Click()
					End If
					m_frm.m_bCambiosEstructuraDocumental = False
					m_frm.WinPanelWorking.Visible = False
				End If
			Catch excp As Generic.Log.LogSavedException
				m_frm.m_bCambiosEstructuraDocumental = False
				Throw excp

			Catch ex As Exception
				m_frm.m_bCambiosEstructuraDocumental = False
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				m_frm.m_bCambiosEstructuraDocumental = False
			End Try

		End Sub

		''' <summary>
		''' Caps the segment count at NSTEPS. Example: 100 steps gives 40 segments and 12 steps
		''' gives 12. CreateControl comes first so the bar has a handle before it is configured.
		''' </summary>
		Friend Sub InicializaLaBarra(ByVal iNSteps As Integer, Optional ByVal sText As String = "")
			Try

				m_frm.ProgressBarWorking.CreateControl()
				m_frm.ProgressBarWorking.WorkingMode = WinProgressBar.ProgressWorkingMode.Sequential
				m_frm.ProgressBarWorking.BorderStyle = BorderStyle.None
				If iNSteps >= NSTEPS Then
					m_frm.ProgressBarWorking.TotalNumberOfSteps = NSTEPS
				Else
					m_frm.ProgressBarWorking.TotalNumberOfSteps = iNSteps
				End If

				m_frm.WinLabelProgressBar.Text = sText
				m_frm.WinPanelWorking.Visible = True
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub
		''' <summary>
		''' Declared as a Function without a return type and used as a procedure. A bar with zero
		''' segments is first given one. Every segment up to the current step is lit again on each
		''' call.
		''' </summary>
		Private Function ActualizaBarraProgreso(ByVal iNSteps As Integer, ByVal iPasoActual As Integer)
			Try

				If m_frm.ProgressBarWorking.TotalNumberOfSteps = 0 Then InicializaLaBarra(1)
				Dim dFactor As Double
				Dim i As Integer
				Dim iPaso As Integer
				' Items per segment. Example: 100 files on 40 segments gives a factor of 2.5, so
				' at step i = 10 the loop lights segments Floor(0/2.5) through Floor(10/2.5), that
				' is 0 to 4.
				dFactor = iNSteps / m_frm.ProgressBarWorking.TotalNumberOfSteps
				For i = 0 To iPasoActual
					If m_frm.ProgressBarWorking.TotalNumberOfSteps = NSTEPS Then
						iPaso = Math.Floor(i / dFactor)
						m_frm.ProgressBarWorking.LitStep(iPaso) = True
					Else
						m_frm.ProgressBarWorking.LitStep(i) = True
					End If
				Next
				m_frm.WinPanelWorking.Refresh()

			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Function

		''' <summary>
		''' Two passes over the file entries: the first records each pending upload in the local
		''' DBCache table, and the second copies the file, registers it on the server and removes
		''' its pending row.
		''' </summary>
		Private Function SubirFicheros(ByVal xmlDocEntrega As XmlDocument) As Boolean
			Dim i As Integer
			Dim xNodeLista As XmlNodeList
			Dim xNodo As XmlNode
			Dim path As String
			Dim origen As String
			Dim nodo As TreeNode
			Dim valNulo As Object
			Dim iAbsoluta As Integer
			Dim iIdArchivoValido As Integer
			Dim iIdEstructura As Integer
			Dim iIdExpedFondo As Integer
			Dim sRutaEntrega As String
			Dim iIdArchivo As Integer
			Dim bRes As Boolean
			Dim cmdComando As IDbCommand
			Dim sFichDestino As String
			Dim sRutaFichero As String
			Dim oArchivoConFormato As TreeNode
			Dim cmdBorrarArchivo As IDbCommand
			Dim nPasos As Double

			'//////////////////////////////////////////////////////////////////////////////////////
			'Ahora recupera el idfichero que nos hemos guardado al añadir el fichero
			'//////////////////////////////////////////////////////////////////////////////////////
			Dim valCliente As Integer
			Dim oEstructuraDocumental As EstructuraDocumental
			Try
				oEstructuraDocumental = New EstructuraDocumental
				xNodeLista = xmlDocEntrega.GetElementsByTagName(TAG_ARCHIVO)
				sRutaEntrega = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO)

				bRes = True
				For i = 0 To xNodeLista.Count - 1
					m_frm.WinPanelWorking.Refresh()
					xNodo = xNodeLista.Item(i)
					' An entry without a client id looks up the tree with -1.
					valCliente = -1
					If xNodo.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value IsNot Nothing AndAlso xNodo.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value <> "" Then
						valCliente = xNodo.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value
					End If
					nodo = Me.m_frm.BuscarNodoPorAtributo(Me.m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, valCliente)
					' Only nodes still flagged SubirAServidor are recorded, with a missing
					' absolute id stored as -1, so they stay in the local table until the copy and
					' registration succeed.
					If m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.ArchivoSubirAServidor) = True Then
						valNulo = m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.IdArchivoAbsoluto)
						If valNulo Is Nothing OrElse valNulo Is DBNull.Value Then
							iAbsoluta = -1
						Else
							iAbsoluta = CType(valNulo, Integer)
						End If
						sFichDestino = CType(m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.ArchivoRutaCliente), String)
						iIdArchivo = xNodo.Attributes(ATRIBUTO_ID).Value
						cmdComando = m_frm.dbCmdInsertarArchivoPorSubir(iIdArchivo, sFichDestino, iAbsoluta)
						Database.Item("DBCache").ExecuteQuery(cmdComando)
					End If
				Next

				' Second pass; the progress bar's segment count is recomputed on each iteration
				' with the same NSTEPS cap as InicializaLaBarra.
				For i = 0 To xNodeLista.Count - 1
					If Not m_frm.ProgressBarWorking Is Nothing Then
						m_frm.WinLabelProgressBar.Text = ResourcesPool.GetString("TextIncorporando")
						If xNodeLista.Count >= NSTEPS Then
							m_frm.ProgressBarWorking.TotalNumberOfSteps = NSTEPS
						Else
							m_frm.ProgressBarWorking.TotalNumberOfSteps = xNodeLista.Count
						End If

						Me.ActualizaBarraProgreso(xNodeLista.Count, i)

					End If
					xNodo = xNodeLista.Item(i)
					iIdEstructura = xNodo.Attributes(ATRIBUTO_ID).Value
					valCliente = -1
					If xNodo.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value IsNot Nothing AndAlso xNodo.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value <> "" Then
						valCliente = xNodo.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value
					End If
					nodo = Me.m_frm.BuscarNodoPorAtributo(Me.m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, valCliente)
					' Every file entry, uploaded or not, gets its server structure id written into
					' the tree node.
					m_frm.AsignarAtributoANodo(nodo, "IdEstructura", TipoAtributos.EstructuraIdEstructura, False, GetType(System.Int32), iIdEstructura)
					If m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.ArchivoSubirAServidor) = True Then
						valNulo = m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.IdArchivoAbsoluto)
						If valNulo Is Nothing OrElse valNulo Is DBNull.Value Then
							iAbsoluta = -1
						Else
							iAbsoluta = CType(valNulo, Integer)
						End If
						' Se mueve el documento a la ruta definitiva en tortafen
						iIdExpedFondo = CType(m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.IdDocumento), Integer)
						' The destination is the relative folder returned for this case file,
						' document and structure plus the node text as file name. Example: if the
						' folder is "A\B\" and the node is "x.pdf", the file goes to
						' base\A\B\x.pdf and base\A\B is created first.
						origen = oEstructuraDocumental.DameRutaDeFichero(m_frm.m_iIdExpediente, iIdExpedFondo, iIdEstructura)
						path = origen + nodo.Text
						System.IO.Directory.CreateDirectory(sRutaEntrega & "\" & path.Substring(0, path.LastIndexOf("\")))
						Try
							' Overwrite is allowed; a failed copy only clears bRes, so the
							' remaining files are still processed.
							System.IO.File.Copy(CType(m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.ArchivoRutaCliente), String), sRutaEntrega & "\" & path, True)
						Catch ex As Exception
							bRes = False
						End Try
						' Finalizes only when the destination exists, which a file already at that
						' path also satisfies. Setting SubirAServidor to False is what keeps this
						' file out of a later rollback.
						If System.IO.File.Exists(sRutaEntrega & "\" & path) Then
							iIdArchivoValido = oEstructuraDocumental.ArchivoValido(origen + nodo.Text, iIdEstructura, iAbsoluta)
							m_frm.AsignarAtributoANodo(nodo, "IdArchivo", TipoAtributos.ArchivoIdArchivo, False, GetType(System.Int32), iIdArchivoValido)
							m_frm.AsignarAtributoANodo(nodo, "SubirAServidor", TipoAtributos.ArchivoSubirAServidor, True, GetType(System.Boolean), False)
							m_frm.AsignarAtributoANodo(nodo, "EstatusInformatico", TipoAtributos.ArchivoEstatusInformatico, False, GetType(TiposEstadosInformaticos), TiposEstadosInformaticos.FicheroVisadoOPresentado)
							m_frm.AsignarAtributoANodo(nodo, "RutaServidor", TipoAtributos.ArchivoRutaServidor, True, GetType(System.String), origen + nodo.Text)
							cmdBorrarArchivo = m_frm.dbCmdBorrarArchivoPorSubir(iIdEstructura)
							Database.Item("DBCache").ExecuteQuery(cmdBorrarArchivo)
						End If
					ElseIf m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.Formato) = TratamientoFormatoDocumento.Fisico Then
						' Se mueven los archivos con formato que están en la ruta de entrega y ya existen
						' en prod.
						oArchivoConFormato = nodo
						' Climbs to the nearest Documento ancestor to read its complete-delivery
						' flag; the loop relies on each file node having one.
						While Not CType(m_frm.ObtenerValorAtributoEnNodo(oArchivoConFormato, TipoAtributos.TipoNodo), Integer) = TipoNodo.Documento
							oArchivoConFormato = oArchivoConFormato.Parent
						End While
						If m_frm.ObtenerValorAtributoEnNodo(oArchivoConFormato, TipoAtributos.EnvioCompleto) = True Then
							If m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.ArchivoRutaServidor) IsNot Nothing Then
								sFichDestino = sRutaEntrega & "\" & m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.ArchivoRutaServidor)
								' A server path still containing ENTREGA is moved on the server to
								' the definitive folder, built as in the upload branch, keeping
								' its file name; otherwise only a console note is written.
								If sFichDestino.LastIndexOf("ENTREGA") > -1 Then
									sRutaFichero = sRutaEntrega & "\" & oEstructuraDocumental.DameRutaDeFichero(m_frm.m_iIdExpediente, CType(m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.IdDocumento), Integer), iIdEstructura) & Generic.ServiceComponents.IOUtils.GetFileNameFromPath(sFichDestino)
									oEstructuraDocumental.MoverArchivo(m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.ArchivoIdArchivo), sFichDestino, sRutaFichero)
								Else
									Console.WriteLine("El archivo {0} ya fue movido de la entrega a la ruta definitiva.", sFichDestino)
								End If
							End If
						End If
					End If

				Next
			Catch ex As Log.LogSavedException
				' bRes is cleared before rethrowing, but the caller only sees the exception, and
				' its catch blocks run the rollback.
				bRes = False
				Throw ex
			Catch ex As Exception
				bRes = False
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Log.LogSavedException
			Finally
				' The progress panel is hidden whether the upload finished or failed.
				m_frm.WinPanelWorking.Visible = False
			End Try
			Return bRes
		End Function

#End Region

#Region " Métodos para el ListView "
		' Abrir el formulario asociado a un nodo que se seleccione en la lista
		Friend Sub listViewDetalles_DoubleClick()
			Dim oEstructuraDocumental As New EstructuraDocumental
			Try
				' Opens the first selected item; with no selection it shows the token-required
				' message instead.
				If m_frm.listViewDetalles.SelectedItems.Count > 0 Then
					Dim oNodo As ListViewItem = m_frm.listViewDetalles.SelectedItems(0)
					m_frm.Cursor = Cursors.WaitCursor
					AbrirArchivoListViewDetalles(oNodo)
				Else
					WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXTO_ERROR_TOKEN))
					m_frm.Refresh()
				End If
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				m_frm.Cursor = Cursors.Default
			End Try
		End Sub

		Friend Sub treeEstructura_DoubleClick()
			Dim nodo As TreeNode
			Dim path As String
			Dim oEstructuraDocumental As EstructuraDocumental
			Dim tratamiento As TratamientoFormatoDocumento

			Try
				nodo = m_frm.treeEstructura.SelectedNode
				With m_frm
					' Only a file node opens on double-click, and only when the list shows exactly
					' one item; passing Nothing makes the opener use item 0.
					If .ObtenerValorAtributoEnNodo(nodo, TipoAtributos.TipoNodo) = TipoNodo.Archivo Then
						If (m_frm.listViewDetalles.Items.Count = 1) Then
							AbrirArchivoListViewDetalles(Nothing)
						End If
					End If
				End With
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
			End Try
		End Sub

#End Region

#Region " Métodos para la lanzar pantallas "

		Friend Sub m_MenuIrAExpediente_Click()
			Try
				Dim frmPadre As New FormExpediente(m_frm.m_iIdExpediente)
				m_frm.OnFormShow(frmPadre, True)
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub

		Friend Sub m_MenuIrADocumento_Click()
			Try
				Dim frm As FormDocumento
				' The selected node's document id is passed as the phase; a DialogResult of OK
				' reloads the form, and the dialog is disposed only when modal works are enabled.
				Dim idFase As Integer = m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento)
				m_frm.Cursor = Cursors.WaitCursor
				frm = New FormDocumento(m_frm.m_iIdExpediente, idFase)
				UtilidadesCE.MostrarModal(frm, 395, 822, m_frm, FormBorderStyle.FixedSingle, False)
				If frm IsNot Nothing Then
					If frm.DialogResult = DialogResult.OK Then
						m_frm.RefrescarBdYDesplegarDocumento()
					End If
					If ValoresTrabajoUsuario.TrabajosEnVentanaModal Then frm.Dispose()
				End If
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				m_frm.Cursor = Cursors.Default
			End Try
		End Sub
		Friend Sub m_MenuIraEncargo_Click()
			Try
				Dim frm As FormDocumento
				' Uses the assignment document id instead; a value of zero or less means there is
				' nothing to open, and the dialog is always disposed here.
				Dim idFase As Integer = m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocEncomenda)
				If idFase > 0 Then
					m_frm.Cursor = Cursors.WaitCursor
					frm = New FormDocumento(m_frm.m_iIdExpediente, idFase)
					UtilidadesCE.MostrarModal(frm, 666, 820, m_frm, FormBorderStyle.FixedSingle, False)
					If frm IsNot Nothing Then
						If frm.DialogResult = DialogResult.OK Then
							m_frm.RefrescarBdYDesplegarDocumento()
						End If
						frm.Dispose()
					End If
				End If
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				m_frm.Cursor = Cursors.Default
			End Try

		End Sub
		Friend Sub m_MenuIrAIncidencias_Click()
			Try
				Dim frmIncidencias As FormIncidenciasDocumentoNuevo
				Dim idFase As Integer = m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento)
				Dim idTipoFormato As Integer = m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Formato)
				Dim idTipoDoc As Integer
				Dim idTipoAgrupacion As Integer = m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDelegacionTramite)

				idTipoDoc = m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento)
				frmIncidencias = New FormIncidenciasDocumentoNuevo(m_frm.m_iIdExpediente, idFase, idTipoFormato, idTipoDoc, idTipoAgrupacion)
				' The document code shown on the incidents form is the case-file text, a comma and
				' the phase id, for example "text, 12".
				Dim sCodFase As String = m_frm.textBoxExpediente.Text & ", " & idFase
				frmIncidencias.CodigoDocumento = sCodFase

				' Shown non-modally unless both TORNERA and modal works are on. In modal mode the
				' width is 1084 when ColumnasIncidencias is "3", and 804 otherwise.
				If Not ComponentesDeServidor.Constantes.TORNERA Or Not ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
					m_frm.OnFormShow(frmIncidencias, True)
				Else
					If ComponentesDeServidor.Utilidades.DameValorDeAtributo("ColumnasIncidencias") <> "3" Then
						UtilidadesCE.MostrarModal(frmIncidencias, 700, 804, Nothing, FormBorderStyle.FixedSingle, True)
					Else
						UtilidadesCE.MostrarModal(frmIncidencias, 700, 1084, Nothing, FormBorderStyle.FixedSingle, True)
					End If
				End If

			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub
		Friend Sub MuestraDatosTecnicos()
			Try
				m_frm.Cursor = Cursors.WaitCursor
				m_frm.Refresh()

				' Compares enum values, so every node type ordered at or after Documento
				' qualifies; other nodes do nothing.
				If Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.TipoNodo) >= TipoNodo.Documento Then
					Dim frmDatosTecnicos As WinForm = UtilidadesCE.IrADatosTecnicos(Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.FechaEntrada), Me.m_frm.m_iIdExpediente, Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento), Me.m_frm.textBoxExpediente.Text, Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTrabajo), Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.Formato), Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto), Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento), Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDelegacionTramite), 0)
					' A Nothing result from IrADatosTecnicos means no form is opened.
					If frmDatosTecnicos IsNot Nothing Then UtilidadesCE.MostrarModal(frmDatosTecnicos, -1, 840, Me.m_frm)
				End If

			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				m_frm.Cursor = Cursors.Default
			End Try
		End Sub

		Friend Sub MuestraDatosEconomicos()
			Try
				' Passes the same node attributes as the technical-data screen, without the entry
				' date, and always opens modally.
				Dim frmConceptosEconomicos As New FormConceptosEconomicos(m_frm.m_iIdExpediente, m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento), m_frm.textBoxExpediente.Text, m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTrabajo), m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Formato), m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto), m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento), m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDelegacionTramite))
				UtilidadesCE.MostrarModal(frmConceptosEconomicos, 296, 818, m_frm, FormBorderStyle.FixedSingle, True)
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				m_frm.Cursor = Cursors.Default
			End Try
		End Sub
		Friend Sub chkHistorico_CheckedChanged()
			Try

				' The same flag is read by OnClose and by the context menu; the save button
				' follows it, and Refrescar reloads the tree in the new mode.
				m_frm.bModoHistorico = m_frm.chkHistorico.Checked

				If m_frm.bModoHistorico Then
					m_frm.buttonGuardar.Enabled = False
				Else
					m_frm.buttonGuardar.Enabled = True
				End If
				m_frm.Refrescar(Nothing, Nothing)

			Catch excp As Generic.Log.LogSavedException
				m_frm.Cursor = Cursors.Default
				Throw excp
			Catch ex As Exception
				m_frm.Cursor = Cursors.Default
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub

#End Region

#Region "Control flujo ficheros"

		''' <summary>
		''' For every Archivo entry whose node is still flagged for upload, deletes the server
		''' structure and the local pending row and appends a line " - name". With no flagged
		''' entries the result stays Nothing, which VB compares equal to "", so the save raises no
		''' error.
		''' </summary>
		Private Function RoollBackFicherosNoSubidos(ByVal xmlDocEntrega As XmlDocument) As String
			Dim sNodosNoOk As String
			Try
				Dim xNodeLista As XmlNodeList
				Dim xNodo As XmlNode
				Dim oEstructura As EstructuraDocumental = New EstructuraDocumental
				Dim nodo As TreeNode
				Dim iIdEstructura As Integer
				Dim iIdFichDesdeCliente As Integer
				Dim cmdBorrarEstr As IDbCommand

				xNodeLista = xmlDocEntrega.GetElementsByTagName(TAG_ARCHIVO)
				For i As Integer = 0 To xNodeLista.Count - 1
					xNodo = xNodeLista.Item(i)
					iIdEstructura = xNodo.Attributes(ATRIBUTO_ID).Value
					iIdFichDesdeCliente = -1
					If xNodo.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value IsNot Nothing AndAlso xNodo.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value <> "" Then
						iIdFichDesdeCliente = xNodo.Attributes(ATRIBUTO_ID_FICHERO_CLIENTE).Value
					End If
					nodo = m_frm.BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, iIdFichDesdeCliente)
					If m_frm.ObtenerValorAtributoEnNodo(nodo, TipoAtributos.ArchivoSubirAServidor) = True Then
						iIdEstructura = xNodo.Attributes(ATRIBUTO_ID).Value
						oEstructura.BorrarEstructuraPorId(iIdEstructura, New Object() {SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado})
						cmdBorrarEstr = m_frm.dbCmdBorrarArchivoPorSubir(iIdEstructura)
						Database.Item("DBCache").ExecuteQuery(cmdBorrarEstr)
						sNodosNoOk = sNodosNoOk & vbCrLf & " - " & nodo.Text
					End If
				Next
			Catch excp As Generic.Log.LogSavedException
				Throw excp

			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
			Return sNodosNoOk
		End Function
		''' <summary>
		''' Deletes the server structure and local pending row of every file of this case file whose
		''' route contains the application folder; rows with a null route also match the query and
		''' are deleted as well.
		''' </summary>
		Friend Sub BorrarRutasAbsolutas()
			Dim oEstructuraDocumental As EstructuraDocumental
			Dim ColRutasAbsolutas As DataSet
			Dim i As Integer
			Dim iIdArchivoAbsoluto As Integer
			Dim dbCmdArchivos As IDbCommand
			Try
				oEstructuraDocumental = New EstructuraDocumental
				ColRutasAbsolutas = New DataSet
				'Esta sección elimina todos los ficheros en la base de datos que tengan en el campo ruta la ruta absoluta
				dbCmdArchivos = dbCmdSelectArchivosDeExpedienteConRuta(m_frm.m_iIdExpediente, System.Windows.Forms.Application.StartupPath)
				Database.Item("DBCache").GetDataSetFromQuery(dbCmdArchivos, ColRutasAbsolutas, "Archivos")
				For i = 0 To ColRutasAbsolutas.Tables(0).Rows.Count - 1
					iIdArchivoAbsoluto = ColRutasAbsolutas.Tables(0).Rows(i).Item("id_estructura")
					oEstructuraDocumental.BorrarEstructuraPorId(iIdArchivoAbsoluto, New Object() {EstadoDeUsuario.UsuarioConectado})
					dbCmdArchivos = m_frm.dbCmdBorrarArchivoPorSubir(iIdArchivoAbsoluto)
					Database.Item("DBCache").ExecuteQuery(dbCmdArchivos)
				Next
			Catch excp As Generic.Log.LogSavedException
				Throw excp

			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				ColRutasAbsolutas = Nothing
				oEstructuraDocumental = Nothing
			End Try

		End Sub
		''' <summary>
		''' Querying with an empty route makes the pattern match every route, so rows are filtered
		''' here instead. DBNull.ToString gives "", so null routes are deleted as well as blank
		''' ones.
		''' </summary>
		Friend Sub BorrarRutasVacias()
			Dim oEstructuraDocumental As EstructuraDocumental
			Dim ColRutasAbsolutas As DataSet
			Dim i As Integer
			Dim iIdArchivoAbsoluto As Integer
			Dim dbCmdArchivos As IDbCommand
			Try
				oEstructuraDocumental = New EstructuraDocumental
				ColRutasAbsolutas = New DataSet
				'sección para borrar los archivos que figuran sin ruta, presumiblemente porque hay problemas con su almacenamiento en prod
				dbCmdArchivos = dbCmdSelectArchivosDeExpedienteConRuta(m_frm.m_iIdExpediente, "")
				Database.Item("DBCache").GetDataSetFromQuery(dbCmdArchivos, ColRutasAbsolutas, "Archivos")
				For i = 0 To ColRutasAbsolutas.Tables(0).Rows.Count - 1
					If ColRutasAbsolutas.Tables(0).Rows(i).Item("ruta").ToString().Trim() = "" Then
						iIdArchivoAbsoluto = ColRutasAbsolutas.Tables(0).Rows(i).Item("id_estructura")
						oEstructuraDocumental.BorrarEstructuraPorId(iIdArchivoAbsoluto, New Object() {EstadoDeUsuario.UsuarioConectado})
						dbCmdArchivos = m_frm.dbCmdBorrarArchivoPorSubir(iIdArchivoAbsoluto)
						Database.Item("DBCache").ExecuteQuery(dbCmdArchivos)
					End If
				Next
			Catch excp As Generic.Log.LogSavedException
				Throw excp

			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				ColRutasAbsolutas = Nothing
				oEstructuraDocumental = Nothing
			End Try

		End Sub
		''' <summary>
		''' Joins structure, structure files and files for one case file; the route is matched with
		''' wildcards on both sides, or is null. The 532 passed to the builder is only its starting
		''' capacity.
		''' </summary>
		Public Function dbCmdSelectArchivosDeExpedienteConRuta(ByVal iIdExpediente As Integer, ByVal sRuta As String) As IDbCommand
			Dim sbCadenita As System.Text.StringBuilder
			Try
				sbCadenita = New Text.StringBuilder(532)
				sbCadenita.Append("SELECT archivos.ruta , archivos.id_estado_informatico , estructura_documental_archivos.fecha_final,estructura_documental_archivos.id_estructura, archivos.id_archivo ")
				sbCadenita.Append("FROM (estructura_documental ")
				sbCadenita.Append("INNER JOIN estructura_documental_archivos ON estructura_documental.id_estructura ")
				sbCadenita.Append("= estructura_documental_archivos.id_estructura) ")
				sbCadenita.Append("INNER JOIN archivos ON estructura_documental_archivos.id_archivo = archivos.id_archivo ")
				sbCadenita.Append("WHERE   ")
				sbCadenita.Append(" ( ARCHIVOS.Ruta like " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sRuta, QueryLiteral.WildCard.Both) & " or archivos.ruta is null) ")
				sbCadenita.Append(" AND ( estructura_documental.id_expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ") ")

				' REALIZAR LA CONSULTA
				dbCmdSelectArchivosDeExpedienteConRuta = Database.Item("DBCentral").NewCommand(sbCadenita.ToString)
			Catch excp As Generic.Log.LogSavedException
				Throw excp

			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				If sbCadenita IsNot Nothing Then sbCadenita.Length = 0
			End Try
		End Function
		''' <summary>
		''' Turns stored routes that contain the application folder into relative ones. Example:
		''' with startup path C:\App, route C:\App\docs\a.pdf becomes docs\a.pdf. Single quotes are
		''' doubled before the route is placed in the UPDATE text.
		''' </summary>
		Friend Sub ActualizarRutasAbsolutas()
			Dim oEstructuraDocumental As EstructuraDocumental
			Dim ColRutasAbsolutas As DataSet
			Dim i As Integer
			Dim iIdArchivoAbsoluto As Integer
			Dim dbCmdArchivos As IDbCommand
			Dim strRuta As String
			Dim sUpdate As String
			Try
				oEstructuraDocumental = New EstructuraDocumental
				ColRutasAbsolutas = New DataSet
				dbCmdArchivos = dbCmdSelectArchivosDeExpedienteConRuta(m_frm.m_iIdExpediente, Application.StartupPath & "\")
				Database.Item("DBCache").GetDataSetFromQuery(dbCmdArchivos, ColRutasAbsolutas, "Archivos")
				For i = 0 To ColRutasAbsolutas.Tables(0).Rows.Count - 1
					' The query also returns the rows without a route, which have nothing to rewrite.
					If IsDBNull(ColRutasAbsolutas.Tables(0).Rows(i).Item("ruta")) Then Continue For
					iIdArchivoAbsoluto = ColRutasAbsolutas.Tables(0).Rows(i).Item("id_archivo")
					' Replace removes every occurrence of the prefix, not just a leading one.
					strRuta = ColRutasAbsolutas.Tables(0).Rows(i).Item("ruta").Replace(Application.StartupPath & "\", "")
					sUpdate = "UPDATE ARCHIVOS SET RUTA='" & strRuta.Replace("'", "''") & "' where id_archivo =" & iIdArchivoAbsoluto.ToString
					dbCmdArchivos = Database.Item("DBCentral").NewCommand()
					dbCmdArchivos.CommandText = sUpdate
					Database.Item("DBCentral").ExecuteQuery(dbCmdArchivos)
				Next
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				ColRutasAbsolutas = Nothing
				oEstructuraDocumental = Nothing
			End Try
		End Sub

#End Region

#Region "Métodos privados"

		' Recupera el nodo y el tipo de tratamiento del formato y lanza el 
		' método ExecuteFile
		Private Sub AbrirArchivoListViewDetalles(ByVal oLvwItem As System.Windows.Forms.ListViewItem)

			Dim path As String
			Dim sRutaBase As String
			Dim iId As Object
			Dim iIdArchivo As Integer
			Dim tratamiento As TratamientoFormatoDocumento
			Dim nodo As TreeNode
			Dim oEstructuraDocumental As New EstructuraDocumental

			' With Nothing, the first list item is used; an empty list leaves the item Nothing,
			' and then nothing is opened.
			Try
				If oLvwItem Is Nothing Then
					Try
						oLvwItem = m_frm.listViewDetalles.Items(0)
					Catch ex As Exception
						' Dejar pasar la excepción
					End Try
				End If
				If oLvwItem IsNot Nothing Then
					sRutaBase = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DIRECTORIO_BASE_REMOTO)
					tratamiento = m_frm.ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.Formato)
					' Abre el fichero asociado al tipo de formato físico
					If tratamiento = TratamientoFormatoDocumento.Fisico Then
						iId = m_frm.ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoIdArchivo)
						If iId IsNot Nothing Then
							iIdArchivo = iId
						Else
							iIdArchivo = 0
						End If
						nodo = m_frm.BuscarNodoPorAtributo(m_frm.treeEstructura.Nodes(0), TipoAtributos.ArchivoIdCliente, m_frm.ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoIdCliente))
						path = m_frm.ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoRutaCliente)
						If iIdArchivo = 0 Then
							If File.Exists(path) Then
								Generic.ServiceComponents.IOUtils.StartFile(path)
							Else
								WinMsgForm.ShowError(ResourcesPool.GetString("TextArchivoInexistente"))
								m_frm.Refresh()

							End If
						Else
							path = m_frm.ObtenerValorAtributoEnListView(oLvwItem, TipoAtributos.ArchivoRutaServidor)
							path = System.Configuration.ConfigurationSettings.AppSettings.Get(FormEstructuraDocumentalCode.KEY_DIRECTORIO_BASE_REMOTO) + "\" + path
							If File.Exists(path) Then
								Generic.ServiceComponents.IOUtils.StartFile(path)
							Else
								WinMsgForm.ShowError(ResourcesPool.GetString("TextArchivoInexistente"))
								m_frm.Refresh()

							End If
						End If

					Else
						WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TEXTO_ERROR_ABRIR_FICHERO_FISICO))
						m_frm.Refresh()
					End If
				End If

			Catch excp As Log.LogSavedException
				Throw excp

			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Log.LogSavedException
			Finally
			End Try

		End Sub
#End Region

#Region " Trabajo en especifico para la CA Andalucia"
		' Si la estructura presenta la plantilla de medición, abrir el formulario
		' para el cálculo de dificultades.
		Friend Sub LanzaPantallaDatosTecnicosCalculoDificultades()
			' Like MuestraDatosTecnicos, but the case-file id comes from the node, the code is
			' "text, document id", the work type is fixed at 1, and the form opens non-modally.
			Try
				Dim sCodExp As String
				Dim validacion As Boolean
				Dim frmDatosTecnicos As WinForm
				frmDatosTecnicos = UtilidadesCE.IrADatosTecnicos(Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.FechaEntrada), Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdExpediente), Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento), Me.m_frm.textBoxExpediente.Text & ", " & Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDocumento), 1, Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.Formato), Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto), Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdTipoTituloDocumento), Me.m_frm.ObtenerValorAtributoEnNodo(Me.m_frm.treeEstructura.SelectedNode, TipoAtributos.IdDelegacionTramite), 0)
				If frmDatosTecnicos IsNot Nothing Then m_frm.OnFormShow(frmDatosTecnicos, True)
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub
		''' <summary>
		''' Shared by every per-type initializer except the generic one. Complete delivery
		''' (EnvioCompleto on the node, with a missing value read as False), historic mode or
		''' thematic view locks file editing.
		''' </summary>
		Private Sub InicializaMenusFicheros(ByVal oNodoSeleccionado As TreeNode)
			Try
				Dim bFichFasesTemporales As Boolean
				bFichFasesTemporales = m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnvioCompleto)

				If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.Archivo Then
					If bFichFasesTemporales Or m_frm.bModoHistorico Or m_frm.bModoVistatematica Then
						m_frm.m_MenuBorrarFichero.Enabled = False
						m_frm.m_MenusubirordenFichero.Enabled = False
						m_frm.m_MenubajarordenFichero.Enabled = False
						If m_frm.m_MenurestaurarFichero IsNot Nothing Then
							m_frm.m_MenurestaurarFichero.Enabled = False
							m_frm.m_MenuSustituirFichero.Enabled = False
							m_frm.m_MenurestaurarFicherosExcluidos.Enabled = False
						End If
					Else
						' Signing needs a status other than 100; the complete-delivery term is
						' always True in this branch.
						m_frm.m_MenuFirmar.Enabled = (Not bFichFasesTemporales And Not m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.ArchivoEstatusInformatico) = 100)
						' Delete is allowed when PermitirEliminarFichero is 0 or the flow is 1.
						' Example: Permitir 1 and flow 2 disables delete, and then the block below
						' enables restore and replace.
						m_frm.m_MenuBorrarFichero.Enabled = (Not bFichFasesTemporales And (m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.PermitirEliminarFichero) = 0 Or m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdFlujo) = 1))
						m_frm.m_MenusubirordenFichero.Enabled = True
						m_frm.m_MenubajarordenFichero.Enabled = True
						If m_frm.m_MenurestaurarFichero IsNot Nothing Then
							m_frm.m_MenurestaurarFichero.Enabled = False
							m_frm.m_MenuSustituirFichero.Enabled = False

							m_frm.m_MenurestaurarFicherosExcluidos.Enabled = True
							' With deletion restricted, flow 1 only allows replacing, while other
							' flows allow both restoring and replacing.
							If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.PermitirEliminarFichero) <> 0 Then
								If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdFlujo) = 1 Then
									m_frm.m_MenuSustituirFichero.Enabled = True
								Else
									m_frm.m_MenurestaurarFichero.Enabled = True
									m_frm.m_MenuSustituirFichero.Enabled = True
								End If
							End If
						End If
					End If
					' When the menu has no restore item, replace follows the delete item and needs
					' a status other than 100.
					If m_frm.m_MenurestaurarFichero Is Nothing AndAlso m_frm.m_MenuSustituirFichero IsNot Nothing Then m_frm.m_MenuSustituirFichero.Enabled = m_frm.m_MenuBorrarFichero.Enabled And Not m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.ArchivoEstatusInformatico) = 100
				Else
					If m_frm.m_MenusubirordenFichero IsNot Nothing Then m_frm.m_MenusubirordenFichero.Enabled = False
					If m_frm.m_MenubajarordenFichero IsNot Nothing Then m_frm.m_MenubajarordenFichero.Enabled = False
					If m_frm.m_MenurestaurarFichero IsNot Nothing Then
						m_frm.m_MenurestaurarFichero.Enabled = False
						m_frm.m_MenuSustituirFichero.Enabled = False
						m_frm.m_MenuBorrarFichero.Enabled = False

						If m_frm.m_MenurestaurarFicherosExcluidos IsNot Nothing Then
							If bFichFasesTemporales Then
								m_frm.m_MenurestaurarFicherosExcluidos.Enabled = False
							Else
								' For non-file nodes, restore-excluded is offered on documents and
								' directories but not on the case-file or folder node, and never
								' after complete delivery.
								m_frm.m_MenurestaurarFicherosExcluidos.Enabled = (Not m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.Expediente And Not m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo) = TipoNodo.Carpeta)
							End If
						End If
					End If
					If m_frm.m_MenurestaurarFichero Is Nothing AndAlso m_frm.m_MenuSustituirFichero IsNot Nothing Then m_frm.m_MenuSustituirFichero.Enabled = m_frm.m_MenuBorrarFichero.Enabled And Not m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.ArchivoEstatusInformatico) = 100
				End If
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			End Try
		End Sub

#End Region

#Region " Alta Colegiado "
		''' <summary>
		''' Applies language and colours before the modal dialog opens; Finally resets the cursor
		''' and disposes the dialog even when it fails.
		''' </summary>
		Friend Sub MostrarAltaColegiado(ByVal iIdexpediente As Integer, ByVal iIdDocumentoEncomenda As Integer, ByVal sCodExpediente As String)
			Dim frmFichaColegiadosDocumento As FormFichaColegiadosDocumento
			Dim oDocumento As New Documento
			Try
				m_frm.Cursor = System.Windows.Forms.Cursors.WaitCursor
				m_frm.Refresh()
				frmFichaColegiadosDocumento = New FormFichaColegiadosDocumento(iIdexpediente, iIdDocumentoEncomenda, sCodExpediente)
				frmFichaColegiadosDocumento.ChangeLanguage(ResourcesPool.Manager)
				frmFichaColegiadosDocumento.ChangeColor()
				frmFichaColegiadosDocumento.ShowDialog()
				m_frm.Refresh()
				m_frm.Cursor = System.Windows.Forms.Cursors.Default

			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				m_frm.Cursor = System.Windows.Forms.Cursors.Default
				oDocumento = Nothing
				If frmFichaColegiadosDocumento IsNot Nothing Then
					frmFichaColegiadosDocumento.Dispose()
					frmFichaColegiadosDocumento = Nothing
				End If
			End Try
		End Sub
#End Region

#Region "AccesoGestorDocumental"
		''' <summary>
		''' Same flow as MostrarAltaColegiado for the commissioner card: modal, then disposed in
		''' Finally.
		''' </summary>
		Friend Sub MostrarAltaEncargante(ByVal iIdexpediente As Integer, ByVal iIdDocumentoEncomenda As Integer, ByVal sCodExpediente As String)
			Dim frmFichaEncargante As EvlaRex.Entidades.FormFichaEncargante
			Try
				m_frm.Cursor = System.Windows.Forms.Cursors.WaitCursor
				m_frm.Refresh()
				frmFichaEncargante = New EvlaRex.Entidades.FormFichaEncargante(iIdexpediente, iIdDocumentoEncomenda, sCodExpediente)
				frmFichaEncargante.ChangeLanguage(ResourcesPool.Manager)
				frmFichaEncargante.ChangeColor()
				frmFichaEncargante.ShowDialog()
				m_frm.Cursor = System.Windows.Forms.Cursors.Default


			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				If frmFichaEncargante IsNot Nothing Then
					frmFichaEncargante.Dispose()
					frmFichaEncargante = Nothing
				End If
				m_frm.Cursor = System.Windows.Forms.Cursors.Default
			End Try

		End Sub
#End Region

#Region " -- Lanzar Asistente documento nuevo-- "
		''' <summary>
		''' Reads the wizard's choices from fixed hashtable keys, saves the new document, optionally
		''' runs the registration dialogs, then reloads the form on the resulting document.
		''' </summary>
		Private Sub m_oFormAsistenteDocNuevo_UserChoice(ByVal hChoice As System.Collections.Hashtable) Handles m_oFormAsistenteDocNuevo.UserChoice
			Dim oDocumento As Documento
			Dim expedienteOm As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
			Dim iidDocumento As Integer
			Dim iIdexpediente As Integer
			Dim iIdOtrosTrabajos As Integer
			Dim iAltaColegiados As Integer = 0
			Try
				m_frm.Cursor = System.Windows.Forms.Cursors.WaitCursor
				m_frm.Cursor = System.Windows.Forms.Cursors.WaitCursor
				m_frm.Refresh()
				m_frm.BringToFront()
				oDocumento = New Documento
				expedienteOm = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
				iIdexpediente = hChoice("DOCUMENTONUEVOEXPEDIENTE")
				Dim bModoFormatoDinamico As Boolean
				Dim sCodexpediente As String = expedienteOm.DameExpedienteCodigo(iIdexpediente)
				' The attribute value is converted to Integer and passed to the save as the
				' registration argument.
				iAltaColegiados = ComponentesDeServidor.Utilidades.DameValorDeAtributo("EnvioAdministracion")

				' Dynamic-format mode is on only when colegiados are copied and the wizard is not
				' in communication mode.
				bModoFormatoDinamico = hChoice("DOCUMENTONUEVOCOPIARCOLEGIADOS") And Not (hChoice("DOCUMENTOMODOCOMUNICACIONENCOMENDA"))

				iidDocumento = oDocumento.GuardarDocumentoTrabajoNuevoAsistente(iIdexpediente, hChoice("DOCUMENTONUEVODATOS"), hChoice("DOCUMENTONUEVOIDTIPOGRUPOTEMATICO"), hChoice("DOCUMENTONUEVOIDTIPOTRAMITEMUNICIPAL"), iAltaColegiados, ResourcesPool.ActualLanguage, bModoFormatoDinamico, New Object() {EstadoDeUsuario.UsuarioConectado})
				If hChoice("DOCUMENTOMODOCOMUNICACIONENCOMENDA") Then
					m_frm.BringToFront()
					' A title id other than 219 only shows an error; processing continues with the
					' saved document.
					If oDocumento.iDameIdTituloDocumento(iIdexpediente, iidDocumento) <> 219 Then
						WinMsgForm.ShowError("Traballo debería ser Comunicación de Encargo")
					End If
					' Places the wizard's corner at the middle of the screen holding point (0,0).
					' Example: a 1920x1080 screen gives Top 540 and Left 960.
					m_oFormAsistenteDocNuevo.Top = CInt(Screen.GetBounds(New Point(0, 0)).Height / 2)
					m_oFormAsistenteDocNuevo.Left = CInt(Screen.GetBounds(New Point(0, 0)).Width / 2)
					' Without copied colegiados, the two registration dialogs run one after the
					' other, and the wizard caption is changed before each.
					If Not hChoice("DOCUMENTONUEVOCOPIARCOLEGIADOS") Then
						m_oFormAsistenteDocNuevo.Width = 200
						m_oFormAsistenteDocNuevo.Height = 0
						m_oFormAsistenteDocNuevo.Text = ResourcesPool.GetString("TextaltaColegiado")
						MostrarAltaColegiado(iIdexpediente, iidDocumento, sCodexpediente)
						m_oFormAsistenteDocNuevo.Text = ResourcesPool.GetString("Textaltaencargante")
						MostrarAltaEncargante(iIdexpediente, iidDocumento, sCodexpediente)
					End If
				End If

				' Communication-only mode: reload on the new document, select the root's last
				' child, then offer another document, which re-enters MenuNuevoDocumento before
				' the wizard is hidden.
				If hChoice("DOCUMENTOMODOCOMUNICACIONENCOMENDA") And Not (hChoice("DOCUMENTOMODOTRABAJOSCONCOMUNICACIONENCOMENDA")) Then
					m_oFormAsistenteDocNuevo.Width = 160

					m_oFormAsistenteDocNuevo.Text = ResourcesPool.GetString("TextNuevoDocumento")
					m_frm.BringToFront()
					m_frm.m_iIdDocumento = iidDocumento
					m_frm.Refrescar(Nothing, Nothing)
					' Desplegar el último documento
					If m_frm.treeEstructura.Nodes(0) IsNot Nothing Then
						m_frm.treeEstructura.SelectedNode = m_frm.treeEstructura.Nodes(0).LastNode
					End If
					If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextComunicacionEncargoRegistrada"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
						MenuNuevoDocumento(iIdexpediente)
					End If
					m_oFormAsistenteDocNuevo.Visible = False

					Me.m_frm.treeEstructura.Refresh()
					m_oFormAsistenteDocNuevo.Refresh()
				Else
					m_frm.BringToFront()
					' Otherwise, a document with title id 219 may be replaced by the id returned
					' from CompruebaDocumentoSiguiente, unless that id is -1.
					If oDocumento.iDameIdTituloDocumento(iIdexpediente, iidDocumento) = 219 Then
						iIdOtrosTrabajos = oDocumento.CompruebaDocumentoSiguiente(iIdexpediente, iidDocumento)
						If iIdOtrosTrabajos <> -1 Then
							iidDocumento = iIdOtrosTrabajos
						End If
					End If
					m_frm.m_iIdDocumento = iidDocumento
					m_frm.Refrescar(Nothing, Nothing)
					' Desplegar el último documento
					If m_frm.treeEstructura.Nodes(0) IsNot Nothing Then
						m_frm.treeEstructura.SelectedNode = m_frm.treeEstructura.Nodes(0).LastNode
					End If

				End If
				m_frm.Refresh()

			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				m_frm.Cursor = System.Windows.Forms.Cursors.Default
			End Try

		End Sub

		''' <summary>
		''' The wizard is stored in the WithEvents field before ShowDialog, so UserChoice fires
		''' while it is open; the two flags choose the communication modes.
		''' </summary>
		Private Sub LanzarAsistenteDocumentoNuevo(ByVal iIdExpediente As Integer, ByVal dSetDatosAsistente As DataSet, ByVal dSetTiposAsistente As DataSet, Optional ByVal bModoComunicacionEncomendaExclusiva As Boolean = False, Optional ByVal bModoComunicacionEncomendaYOtrosTrabajos As Boolean = False)
			Dim oExpediente As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
			Try
				m_frm.Cursor = System.Windows.Forms.Cursors.WaitCursor
				m_frm.Refresh()
				m_oFormAsistenteDocNuevo = GetWizardDocumentoNuevo2(iIdExpediente, dSetDatosAsistente, dSetTiposAsistente, oExpediente.DameExpedienteCodigo(iIdExpediente), bModoComunicacionEncomendaExclusiva, bModoComunicacionEncomendaYOtrosTrabajos)
				m_oFormAsistenteDocNuevo.BackColor = System.Drawing.Color.White
				m_oFormAsistenteDocNuevo.Icon = ResourcesPool.GetIcon("imgIconoCe")
				m_oFormAsistenteDocNuevo.ShowDialog()

			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				m_frm.Cursor = System.Windows.Forms.Cursors.Default
			End Try

		End Sub

		''' <summary>
		''' Requires the case file's address (Emplazamiento) on the selected node. Before the new complexity calculation
		''' starts, the plain document form opens. After that date, a case file with no documents
		''' must start with an assignment notice. A file with documents but no notice gets a notice
		''' plus other works. Otherwise a new work is allowed only if
		''' ComprobarSiEsPosibleCrearNuevosTraballos agrees.
		''' </summary>
		Friend Function MenuNuevoDocumento(ByVal iIdExpediente As Integer) As Integer
			Dim oNuevoDoc As FormDocumento
			Dim expedienteOm As SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
			Dim oEstDocumental As New EstructuraDocumental
			Dim oDatasetDocumento As New DataSet
			Dim oDatasetTipos As New DataSet
			Try
				If m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Emplazamiento) <> "" Then
					' A False result ends the method without any message.
					If ComprobarNuevasTablasTipos() Then
						If Not bEntradaEnVigorNuevoCalculoComplejidad(Now) Then
							oNuevoDoc = New FormDocumento(iIdExpediente)
							m_frm.OnFormShow(oNuevoDoc, True)
						Else

							'Comprobamos que exista la encomenda del expediente.
							GetDatosAsistenteDocumentoNuevo(iIdExpediente, oDatasetDocumento, oDatasetTipos)
							' The table name and the zero-row test decide whether this is the case
							' file's first document.
							If oDatasetDocumento.Tables("Documentos_Expediente").Rows.Count = 0 Then
								MensajeInicialRequerirEncomendaPrimerDocumentoEnExpedienteNuevoModelo()
								LanzarAsistenteDocumentoNuevo(iIdExpediente, oDatasetDocumento, oDatasetTipos, True, False)
							Else

								If ComprobarComunicacionEncomenda(oDatasetDocumento) = 0 Then
									MensajeRequerirEncomendaEnExpedienteExistente()
									LanzarAsistenteDocumentoNuevo(iIdExpediente, oDatasetDocumento, oDatasetTipos, False, True)
								Else
									' Si existe la encomenda => Obtener datos del asistente de nuevo documento
									expedienteOm = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
									If expedienteOm.ComprobarSiEsPosibleCrearNuevosTraballos(iIdExpediente, False) Then
										LanzarAsistenteDocumentoNuevo(iIdExpediente, oDatasetDocumento, oDatasetTipos, False, False)
									Else
										WinMsgForm.ShowMsg(ResourcesPool.GetString("TextultimaComunicacionEncargoNoVisada"))
									End If

								End If
							End If
						End If
					End If
				Else
					WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNuevoDocumentoRequisitos"))
				End If
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				expedienteOm = Nothing
			End Try
		End Function
		''' <summary>
		''' Unlike MenuNuevoDocumento, the date check comes before the tables check. An existing row
		''' with title id 219 asks for confirmation first; declining stops the wizard from opening.
		''' </summary>
		Friend Function MenuNuevoEncargo(ByVal iIdExpediente As Integer) As Integer
			Dim oNuevoDoc As FormDocumento
			Dim expedienteOm As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
			Dim oDoc As Documento
			Dim oDatasetDocumento As New DataSet
			Dim oDatasetTipos As New DataSet
			Dim obCrearComunicacionEncargo As Boolean = True
			Try
				If m_frm.ObtenerValorAtributoEnNodo(m_frm.treeEstructura.SelectedNode, TipoAtributos.Emplazamiento) <> "" Then
					If Not bEntradaEnVigorNuevoCalculoComplejidad(Now) Then
						oNuevoDoc = New FormDocumento(iIdExpediente)
						m_frm.OnFormShow(oNuevoDoc, True)
					Else 'Comprobamos que exista la encomenda del expediente.
						If ComprobarNuevasTablasTipos() Then
							GetDatosAsistenteDocumentoNuevo(iIdExpediente, oDatasetDocumento, oDatasetTipos)
							If oDatasetDocumento.Tables("documentos_expediente").Select("id_tipo_documento_titulo=" & 219).Length > 0 Then
								If Not MensajeEncomendaExistenteEnExpediente() Then obCrearComunicacionEncargo = False
							End If
							If obCrearComunicacionEncargo Then
								LanzarAsistenteDocumentoNuevo(iIdExpediente, oDatasetDocumento, oDatasetTipos, True, False)
							End If
						End If
					End If
				Else
					WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNuevoDocumentoRequisitos"))
				End If
			Catch excp As Generic.Log.LogSavedException
				Throw excp
			Catch ex As Exception
				Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
				Throw New Generic.Log.LogSavedException
			Finally
				expedienteOm = Nothing
				oDoc = Nothing
			End Try
		End Function


#End Region

	End Class

End Namespace
