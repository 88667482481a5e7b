' Keeps the document-structure tree and its context menu in step with the attributes stored on
' each tree node. MarcarEnvioCompletoEnArbol walks a subtree depth-first and sets each node's
' colour and icon from its EnvioCompleto and Incidencias attributes. When it reaches the selected
' node, it first runs the invalid-path check. InicializarMenuCarpeta and InicializarMenuDocumento
' enable, disable and relabel the items on m_frm for a selected folder or document, based on node
' attributes, the historic and thematic view flags, and the TORNERA constant. Unexpected errors
' are logged and replaced with LogSavedException, and an existing LogSavedException is rethrown
' unchanged so that outer handlers do not log it again.
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Gestioneconomica
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Arquitectos
Imports Generic.Types.DataManager.DatasetExtended
Imports System.IO
Imports Generic.Security
Imports System.Security.AccessControl
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.MarshalByReferenceType
Imports SolteVan.EvlaRex.RegistroDocumental.RegistroDocumental
Imports System.Data.SqlClient
Imports SolteVan.EvlaRex.Entidades
Imports System.Drawing.Imaging
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.RegistroDocumental.RegistroDocumental.DatosRegistroDocumental
Imports SolteVan.ComponentesDeServidor

Partial Public Class FormEstructuraDocumentalCode

#Region "Ruta física de los ficheros"

#Region "-- Funciones sobre la estructura documental --"


#Region "-- Marcar un encargo como Enviado Completo en el Árbol --"

    ''' <summary>
    ''' Marca en el árbol de Estructura Documental el nodo pasado como Enviado Completo
    ''' </summary>
    Friend Sub MarcarEnvioCompletoEnArbol(ByVal tNodeRaiz As TreeNode, Optional ByVal iNSteps As Integer = 0)
        ' The subtree is processed depth-first: the current node is coloured before its children,
        ' and every child call receives the same iNSteps value.
        Try
            Dim bEnvioCompleto As Object
            Dim iNodo As Integer

            ' The path check runs only when the recursion is on the selected node. Children of the
            ' selected node are never the selected node themselves, so the check runs at most once
            ' per call tree.
            If m_frm.treeEstructura.SelectedNode Is tNodeRaiz Then
                ' If invalid paths are found, the list view is refreshed before throwing so the
                ' user can see the affected files. The BusinessException stops the walk, so no
                ' nodes below or after this one get recoloured, and buttonGuardar stays in its
                ' previous state.
                If Me.ComprobacionDeRutasinvalidasEnArbol(m_frm.treeEstructura.SelectedNode, iNSteps, 0) Then
                    ActualizarListView(True)
                    Throw New BusinessException(Generic.Resources.ResourcesPool.GetString("TextArchivosInvalidos"), "Rutas absolutas")
                End If
                m_frm.buttonGuardar.Enabled = True
            End If

            ' A missing EnvioCompleto attribute (Nothing) is treated the same as False and gives
            ' the normal colour.
            bEnvioCompleto = ObtenerValorAtributoEnNodo(tNodeRaiz, TipoAtributos.EnvioCompleto)
            If bEnvioCompleto Is Nothing OrElse CBool(bEnvioCompleto) = False Then
                tNodeRaiz.ForeColor = m_colorNodoNormal
            Else
                tNodeRaiz.ForeColor = m_colorNodoEnvioCompleto
                ' Only document nodes switch to the non-editable icon when complete; folders keep
                ' their icon. The normal-colour branch does not reset the icon.
                If ObtenerValorAtributoEnNodo(tNodeRaiz, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                    tNodeRaiz.ImageIndex = DOCUMENTO_NO_EDITABLE
                    tNodeRaiz.SelectedImageIndex = DOCUMENTO_NO_EDITABLE
                End If
            End If

            ' This runs after the completion colour, so incidences take priority. For example, a
            ' complete document with incidences ends up red while keeping the non-editable icon.
            If CBool((ObtenerValorAtributoEnNodo(tNodeRaiz, TipoAtributos.TipoNodo) = TipoNodo.Documento) AndAlso (ObtenerValorAtributoEnNodo(tNodeRaiz, TipoAtributos.Incidencias))) Then
                tNodeRaiz.ForeColor = Color.Red
            End If

            ' Each child is visited recursively, so a mark applied at the root reaches every
            ' descendant.
            For iNodo = 0 To tNodeRaiz.Nodes.Count - 1
                MarcarEnvioCompletoEnArbol(tNodeRaiz.Nodes(iNodo), iNSteps)
            Next
        Catch exBL As BusinessException
            ' Business errors are logged using their log message and then rethrown as-is, so the
            ' caller can still show the original text.
            LogClient.SaveErrorInRemoteLogFile(exBL.MessageForLog)
            Throw exBL
        Catch exLog As LogSavedException
            ' An exception already marked as logged passes straight through without being logged a
            ' second time.
            Throw exLog
        Catch ex As Exception
            ' Any other error is logged here and replaced by LogSavedException, which tells outer
            ' handlers that logging is already done.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Turns off the file, complete-submission, go-to-document, basic-structure and signature
    ''' items. Optional items are checked for Nothing first, but m_MenuIrADocumento is accessed
    ''' directly and so is expected to exist.
    ''' </summary>
    Private Sub DeshabilitarTodosLosMenus()
        Dim iNumOpciones As Integer
        Dim oRowMenus As DataRow
        Try
            With m_frm
                'Se deshabilitan los menús
                If Not .m_MenuAniadirFichero Is Nothing Then
                    .m_MenuAniadirFichero.Enabled = False
                End If
                If Not .m_MenuBorrarFichero Is Nothing Then
                    .m_MenuBorrarFichero.Enabled = False
                End If
                If Not .m_MenuEnvioCompleto Is Nothing Then
                    .m_MenuEnvioCompleto.Enabled = False
                End If
                .m_MenuIrADocumento.Enabled = False
                If Not .m_MenuCrearEstructuraBasica Is Nothing Then
                    .m_MenuCrearEstructuraBasica.Enabled = False
                End If
                If Not .m_MenuFirmar Is Nothing Then
                    .m_MenuFirmar.Enabled = False
                End If
                If Not .m_MenuFirmasDocumento Is Nothing Then
                    .m_MenuFirmasDocumento.Enabled = False
                End If
            End With
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the context menu for a folder node. Compendium, technical/economic data, file and
    ''' incidence items are turned off, and the deletion and approval items depend on the folder's
    ''' state.
    ''' </summary>
    Private Sub InicializarMenuCarpeta(ByVal oNodoSeleccionado As TreeNode)
        Dim iNumOpciones As Integer
        Dim oRowMenus As DataRow
        Dim oVisado As Object
        Try
            With m_frm
                If Not .m_MenuExportarADisco Is Nothing Then
                    .m_MenuExportarADisco.Enabled = False
                End If
                If Not .m_MenuGenerarCompendioTorneRa Is Nothing Then
                    .m_MenuGenerarCompendioTorneRa.Enabled = False
                End If
                .m_MenuAbrirCompendio.Enabled = False
                .m_MenuGenerarCompendio.Enabled = False
                .m_MenuAbrirCompendio.PictureVisible = False
                m_oMenuIncidencias.Enabled = False
                .m_MenuIrADatosTecnicos.Enabled = False
                .m_MenuIrADatosEconomicos.Enabled = False
                If Not .m_MenuBorrarCarpeta Is Nothing Then
                    ' A folder can be deleted only when it has no child nodes. For example, a
                    ' folder containing one document gets a disabled delete item.
                    If oNodoSeleccionado.Nodes.Count = 0 Then
                        .m_MenuBorrarCarpeta.Enabled = True
                    Else
                        .m_MenuBorrarCarpeta.Enabled = False
                    End If
                End If
                If Not .m_MenuBorrarEntrega Is Nothing Then
                    ' Deleting the delivery is always offered on a folder, as long as that menu
                    ' item exists.
                    .m_MenuBorrarEntrega.Enabled = True
                End If
                If Not .m_MenuDeshacerRetencion Is Nothing Then
                    .m_MenuDeshacerRetencion.Enabled = False
                End If
                If Not .m_MenuAniadirFichero Is Nothing Then
                    .m_MenuAniadirFichero.Enabled = False
                End If
                If Not .m_MenuBorrarFichero Is Nothing Then
                    .m_MenuBorrarFichero.Enabled = False
                End If
                If Not .m_MenuBorrarDirectorio Is Nothing Then
                    .m_MenuBorrarDirectorio.Enabled = False
                End If
                .m_MenuIrADocumento.Enabled = False

                ' For a complete folder, Visar is enabled only while the node has no Visado
                ' attribute (Nothing). The verification items also require the form to be outside
                ' both historic and thematic modes.
                If CBool(.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnvioCompleto)) Then
                    If Not ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.Visado) Is Nothing Then
                        .m_MenuVisar.Enabled = False
                    Else
                        .m_MenuVisar.Enabled = True
                    End If
                    ' Complete-submission is disabled here and again after this block, so it is
                    ' off in every folder case.
                    If Not (.m_MenuEnvioCompleto Is Nothing) Then
                        .m_MenuEnvioCompleto.Enabled = False
                    End If
                    .m_MenuVerificarVerificado.Enabled = (Not .bModoHistorico And Not .bModoVistatematica)
                    .m_MenuVerificarIncorrecto.Enabled = (Not .bModoHistorico And Not .bModoVistatematica)
                Else
                    .m_MenuVisar.Enabled = False
                    .m_MenuVerificarVerificado.Enabled = False
                    .m_MenuVerificarIncorrecto.Enabled = False
                End If

                If Not .m_MenuCrearEstructuraBasica Is Nothing Then
                    .m_MenuCrearEstructuraBasica.Enabled = False
                End If
                If Not (.m_MenuFirmar Is Nothing) Then
                    .m_MenuFirmar.Enabled = False
                End If
                If Not (.m_MenuEnvioCompleto Is Nothing) Then
                    .m_MenuEnvioCompleto.Enabled = False
                End If
                ' Resets the form flag for incidence verification each time a folder is selected.
                .m_bVerificandoIncidencias = False
                If Not .m_MenuFirmasDocumento Is Nothing Then
                    .m_MenuFirmasDocumento.Enabled = False
                End If

                ' Physical documentation and CFO tramitation are touched only outside TORNERA, and
                ' only when the physical documentation item exists.
                If Not ComponentesDeServidor.Constantes.TORNERA And Not .m_MenuDocumentacionFisica Is Nothing Then
                    .m_MenuDocumentacionFisica.Enabled = False
                    If Not .WinMenuCFO Is Nothing Then
                        .WinMenuCFOTramitacion.Enabled = False
                    End If
                End If

                ' The in-review item is also disabled only outside TORNERA.
                If Not ComponentesDeServidor.Constantes.TORNERA And Not .m_MenuEnRevision Is Nothing Then
                    .m_MenuEnRevision.Enabled = False
                End If

                ' Visa communications and urgent visa apply to documents only, so they are always
                ' off for a folder.
                .m_oMenuComunicacionesVisado.Enabled = False

                .m_MenuVisadoUrgente.Enabled = False
            End With
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the context menu for a document node. It relabels the document items, enables
    ''' navigation and incidences, and gates signing, approval, verification, revision and deletion
    ''' on the node's EnvioCompleto, Visado and workflow attributes, plus the view modes and
    ''' TORNERA.
    ''' </summary>
    Private Sub InicializarMenuDocumento(ByVal oNodoSeleccionado As TreeNode)
        Dim iNumOpciones As Integer
        Dim oRowMenus As DataRow
        Try
            ' Both flags are read once up front and reused for the signing, retention, comparison
            ' and revision decisions below.
            Dim bNodoCompleto As Boolean = CBool(m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnvioCompleto))
            Dim bVisado As Boolean = CBool(m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.Visado))

            ' A title-type id of 219 switches the menu header at index 2, the go-to item and the
            ' delete item to the "encargo" resource texts; any other value uses the document
            ' texts. ChangeLanguage reapplies the text after its resource key changes.
            If m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdTipoTituloDocumento) = 219 Then
                m_frm.m_oContextMenu.Item(2).ResourceKeyForText = "TextEncargo"
                m_frm.m_oContextMenu.Item(2).ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                m_frm.m_MenuIrADocumento.Text = Generic.Resources.ResourcesPool.GetString("TextIraEncargo")
                If Not m_frm.m_MenuEliminarTrabajo Is Nothing Then
                    m_frm.m_MenuEliminarTrabajo.Text = Generic.Resources.ResourcesPool.GetString("TextEliminarEncargo")
                End If
            Else
                m_frm.m_oContextMenu.Item(2).ResourceKeyForText = "Textdocumentos"
                m_frm.m_oContextMenu.Item(2).ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                m_frm.m_MenuIrADocumento.Text = Generic.Resources.ResourcesPool.GetString("TextIraDocumento")
                If Not m_frm.m_MenuEliminarTrabajo Is Nothing Then
                    m_frm.m_MenuEliminarTrabajo.Text = Generic.Resources.ResourcesPool.GetString("TextDocumentoEliminar")
                End If
            End If

            With m_frm
                ' Under TORNERA, export-to-disk and the TORNERA compendium item share one state:
                ' enabled only outside historic and thematic modes.
                If ComponentesDeServidor.Constantes.TORNERA Then
                    'Hemos cambiado la función de Exportar a Disco a que saque un Compendio
                    .m_MenuExportarADisco.Enabled = (Not .bModoVistatematica And Not .bModoHistorico)
                    .m_MenuGenerarCompendioTorneRa.Enabled = .m_MenuExportarADisco.Enabled
                End If
                If Not (.m_MenuBorrarCarpeta Is Nothing) Then
                    .m_MenuBorrarCarpeta.Enabled = False
                End If
                If Not (.m_MenuBorrarEntrega Is Nothing) Then
                    .m_MenuBorrarEntrega.Enabled = False
                End If
                If Not (.m_MenuDeshacerRetencion Is Nothing) Then
                    ' Undoing a retention is offered only while the document is not yet complete.
                    .m_MenuDeshacerRetencion.Enabled = Not bNodoCompleto
                End If
                ' The incidences link turns red when the node has incidences; otherwise it uses
                ' the user's configured context-menu label colour. In both cases the item is
                ' enabled.
                If CBool(.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.Incidencias)) Then
                    m_oMenuIncidencias.EnabledLinkColor = Color.Red
                Else
                    m_oMenuIncidencias.EnabledLinkColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorMenuContextualLabel)
                End If
                m_oMenuIncidencias.Enabled = True
                .m_MenuIrADatosTecnicos.Enabled = True
                .m_MenuIrADatosEconomicos.Enabled = True
                If Not .m_MenuAniadirFichero Is Nothing Then
                    .m_MenuAniadirFichero.Enabled = False
                End If
                If Not .m_MenuBorrarFichero Is Nothing Then
                    .m_MenuBorrarFichero.Enabled = False
                End If
                If Not .m_MenuBorrarDirectorio Is Nothing Then
                    .m_MenuBorrarDirectorio.Enabled = False
                End If
                .m_MenuVerificarVerificado.Enabled = False
                .m_MenuVerificarIncorrecto.Enabled = False
                .m_MenuIrADocumento.Enabled = True

                .m_MenuAbrirCompendio.Enabled = (Not .bModoVistatematica And Not .bModoHistorico)
                .m_MenuGenerarCompendio.Enabled = (Not .bModoVistatematica And Not .bModoHistorico)
                ' Outside TORNERA, the compendium icon is shown only if the file at
                ' DameRutaCompendio exists on disk and neither mode is active. The wait cursor
                ' covers the duration of the file check.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    'Comprobamos si existe el Compendio del trabajo
                    .Cursor = Cursors.WaitCursor
                    If System.IO.File.Exists(DameRutaCompendio()) Then
                        .m_MenuAbrirCompendio.PictureVisible = (Not .bModoVistatematica And Not .bModoHistorico)
                    Else
                        .m_MenuAbrirCompendio.PictureVisible = False
                    End If
                    .Cursor = Cursors.Default
                End If

                ' A complete document cannot be signed or resubmitted, and no directory can be
                ' added to it here.
                If bNodoCompleto Then
                    If Not (.m_MenuFirmar Is Nothing) Then
                        .m_MenuFirmar.Enabled = False
                    End If
                    If Not (.m_MenuEnvioCompleto Is Nothing) Then
                        .m_MenuEnvioCompleto.Enabled = False
                    End If
                    If Not .m_MenuAniadirDirectorio Is Nothing Then
                        .m_MenuAniadirDirectorio.Enabled = False
                    End If
                    ' Visar ends up enabled whether or not the Visado attribute is set.
                    If Not ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.Visado) Is Nothing Then
                        .m_MenuVisar.Enabled = True
                    Else
                        .m_MenuVisar.Enabled = True
                    End If
                    .m_MenuVerificarVerificado.Enabled = (Not .bModoHistorico And Not .bModoVistatematica)
                    .m_MenuVerificarIncorrecto.Enabled = (Not .bModoHistorico And Not .bModoVistatematica)
                Else
                    'Todos los usuarios tenemos permisos para enviar a visar y firmar
                    If Not (.m_MenuFirmar Is Nothing) Then
                        .m_MenuFirmar.Enabled = (Not .bModoHistorico And Not .bModoVistatematica)
                    End If
                    If Not (.m_MenuAniadirDirectorio Is Nothing) Then
                        .m_MenuAniadirDirectorio.Enabled = False
                    End If
                    If Not (.m_MenuCrearEstructuraBasica Is Nothing) Then
                        .m_MenuCrearEstructuraBasica.Enabled = False
                    End If
                    .m_MenuVisar.Enabled = False
                    .m_MenuVerificarVerificado.Enabled = False
                    .m_MenuVerificarIncorrecto.Enabled = False
                End If

                If Not .m_MenuFirmasDocumento Is Nothing Then
                    .m_MenuFirmasDocumento.Enabled = (Not .bModoHistorico And Not .bModoVistatematica)
                End If

                ' Version comparison is considered only when m_bHayTrabajoProfesional is set. It
                ' is enabled only for a document without a visa and outside both modes.
                If m_bHayTrabajoProfesional And Not (.m_MenuCompararVersiones Is Nothing) Then
                    .m_MenuCompararVersiones.Enabled = (Not bVisado And Not .bModoHistorico And Not .bModoVistatematica)
                End If

                If Not ComponentesDeServidor.Constantes.TORNERA And Not .m_MenuDocumentacionFisica Is Nothing Then
                    ' The physical documentation link turns red when the node's
                    ' DocumentacionFisica attribute is true, mirroring the incidence link
                    ' colouring.
                    If .ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DocumentacionFisica) Then
                        .m_MenuDocumentacionFisica.EnabledLinkColor = Color.Red
                    Else
                        .m_MenuDocumentacionFisica.EnabledLinkColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorMenuContextualLabel)
                    End If
                    .m_MenuDocumentacionFisica.Enabled = True
                End If

                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    Me.ComprobarMenuCFO()
                End If

                ' This block makes the final decision on adding a directory and overrides the
                ' earlier settings. It is enabled only outside TORNERA, for a user with the Visado
                ' permission, on a node whose Visado attribute is true.
                If Not ComponentesDeServidor.Constantes.TORNERA AndAlso PermisosUsuario.TienePermisosPara(SolteVan.EvlaRex.Seguridad.Permisos.Funcionalidades.Visado) And .ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.Visado) Then
                    If Not (.m_MenuAniadirDirectorio Is Nothing) Then
                        .m_MenuAniadirDirectorio.Enabled = True
                    End If
                Else
                    If Not (.m_MenuAniadirDirectorio Is Nothing) Then
                        .m_MenuAniadirDirectorio.Enabled = False
                    End If
                End If
                If Not ComponentesDeServidor.Constantes.TORNERA And Not .m_MenuEnRevision Is Nothing Then
                    ' In-review can be toggled only on a complete document that has no visa. Its
                    ' icon is shown when the EnRevision attribute is not DBNull and is true; for
                    ' example, a complete, unvisaed document with EnRevision = True shows the
                    ' enabled item with its picture.
                    If bNodoCompleto AndAlso Not bVisado Then
                        .m_MenuEnRevision.Enabled = True
                        If (Not ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnRevision) Is System.DBNull.Value) AndAlso ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnRevision) Then
                            .m_MenuEnRevision.PictureVisible = True
                        Else
                            .m_MenuEnRevision.PictureVisible = False
                        End If
                    Else
                        .m_MenuEnRevision.Enabled = False
                        .m_MenuEnRevision.PictureVisible = False
                    End If
                End If
                If Not .m_MenuEliminarTrabajo Is Nothing Then
                    ' A document with a positive workflow object id cannot be deleted from here; a
                    ' zero or negative id leaves deletion enabled.
                    If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdObjetoUnicoWorkflow) > 0 Then
                        .m_MenuEliminarTrabajo.Enabled = False
                    Else
                        .m_MenuEliminarTrabajo.Enabled = True
                    End If
                End If

                .m_oMenuComunicacionesVisado.Enabled = True

                .m_MenuVisadoUrgente.Enabled = True
            End With

            ' The technical and economic data icons are updated after the menu states, once all
            ' items above are configured.
            Me.IconosDatosTecEcoMenu(oNodoSeleccionado)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Unexpected failures are logged and replaced with LogSavedException, following the
            ' same pattern as the other methods.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region
#End Region

#End Region

End Class
