' Drives the right-click menu and toolbar of the document-structure tree held by m_frm, and
' carries out the add, delete and reorder actions on its directory and file nodes. Each node keeps
' its attributes in its Tag, which are read through ObtenerValorAtributoEnNodo. The TipoNodo
' attribute decides which menu initialiser runs and which actions are allowed. Edits change the
' tree first, then record removed nodes with IntroducirNodosEnListaBorrados, renumber siblings
' with ReasignarOrdenCarpeta, refresh the detail list with ActualizarListView and raise
' m_bCambiosEstructuraDocumental. The TORNERA constant switches several behaviours, and every
' method rethrows LogSavedException unchanged while logging any other exception remotely before
' replacing it with one.
Imports System.Windows.Forms
Imports System.Drawing
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Imports System.IO

Imports Syncfusion.Windows.Forms.Grid

Imports SolteVan.EvlaRex.Seguridad
Imports Gui.FormsC

Imports VIBlend.WinForms.Controls
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.AnalizadorDeEstructura.DetectorDeCambios

Imports Generic.Log


Partial Public Class FormEstructuraDocumentalCode

#Region "Métodos Constructores de la clase"
#End Region

#Region "Métodos proporciona al ContextMenu "
    ''' <summary>
    ''' Rebuilds the context menu for the selected tree node: it sets the EnvioCompleto check and,
    ''' in TORNERA mode, the enabled state of the retain option, then hands the node to the
    ''' initialiser for its type. The selection is read once at the start and used throughout, so
    ''' the tree selection must already be updated when this is called.
    ''' </summary>
    Friend Sub m_oContextMenu_Update()
        Try
            Dim oNodoSeleccionado As TreeNode = m_frm.treeEstructura.SelectedNode

            ' Layout is suspended so the item changes made by the initialisers are applied in one
            ' pass at the ResumeLayout call below.
            m_frm.m_oContextMenu.SuspendLayout()

            ' The check is cleared when the attribute is missing or false; only a stored true
            ' value leaves the item checked.
            If (ObtenerValorAtributoEnNodo(oNodoSeleccionado, SolteVan.EvlaRex.RegistroDocumental.TipoAtributos.EnvioCompleto) Is Nothing) _
                OrElse (ObtenerValorAtributoEnNodo(oNodoSeleccionado, SolteVan.EvlaRex.RegistroDocumental.TipoAtributos.EnvioCompleto) = False) Then
                m_frm.m_MenuEnvioCompleto.Checked = False
            Else
                m_frm.m_MenuEnvioCompleto.Checked = True
            End If

            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' Retaining is offered only when the document is pending technical approval, is
                ' not pending a technical modification, and has no visado or a false one; any
                ' other combination disables the item. Outside TORNERA this item's Enabled state
                ' is left as it was.
                If (ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.PendienteAprobadoTecnico) IsNot Nothing AndAlso
                    CBool(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.PendienteAprobadoTecnico)) AndAlso
                    Not ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.PendienteModificacionTecnica) AndAlso
                    (ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.Visado) Is Nothing OrElse Not ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.Visado))) Then
                    m_frm.m_MenuRetenerDocumento.Enabled = True
                Else
                    m_frm.m_MenuRetenerDocumento.Enabled = False
                End If

            End If

            ' With no selected node every menu item is disabled and no type lookup happens.
            If oNodoSeleccionado Is Nothing Then
                DeshabilitarTodosLosMenus()
            Else

                ' Directorio and DirectorioFaseTemporal share one menu; file menus are set up only
                ' outside TORNERA; any other type falls to the expediente menu.
                Select Case CType(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.TipoNodo), TipoNodo)
                    Case TipoNodo.Carpeta
                        InicializarMenuCarpeta(oNodoSeleccionado)
                    Case TipoNodo.Documento
                        InicializarMenuDocumento(oNodoSeleccionado)
                    Case TipoNodo.Directorio
                        InicializarMenuDirectorio(oNodoSeleccionado)
                    Case TipoNodo.DirectorioFaseTemporal
                        InicializarMenuDirectorio(oNodoSeleccionado)
                    Case TipoNodo.Fichero
                        If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
                            InicializarMenuFichero(oNodoSeleccionado)
                        End If
                    Case Else
                        InicializarMenuExpediente(oNodoSeleccionado)
                End Select
            End If
            m_frm.m_oContextMenu.ResumeLayout()

            ' The visado checks run only outside TORNERA, after the layout is resumed.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then

                ComprobarComunicacionesVisado()
                ComprobarVisadoUrgente()
            End If
        Catch exLogAndSave As LogSavedException
            ' This exception was already logged further down, so it is passed on unchanged and not
            ' logged a second time.
            Throw exLogAndSave
        Catch ex As Exception
            ' Any other failure is logged remotely here and replaced by LogSavedException, which
            ' tells callers the error is already recorded.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Switches between the document view and the thematic view by checking the matching radio
    ''' button on the form. Only a pushed button acts: index 0 picks the document view, index 1 the
    ''' thematic view, and any other index does nothing.
    ''' </summary>
    Friend Sub toolBarMenu_ButtonClick(ByVal sender As Gui.Forms.WinToolbarButton, ByVal iButtonIndex As Integer, ByVal ev As System.EventArgs)
        Try
            If sender.ButtonPushed Then
                ' The wait cursor is set and painted before the radio button changes.
                m_frm.Cursor = Cursors.WaitCursor
                m_frm.Refresh()
                With m_frm

                    Select Case iButtonIndex
                        Case 0
                            'Vista por documentos
                            .rbtVistaDocumentos.Checked = True

                        Case 1
                            'Vista por temática
                            .rbtVistaTematica.Checked = True

                        Case Else
                    End Select

                End With
            Else
                ' Leaving here still runs the Finally block, so the cursor is reset on this path
                ' too.
                Exit Sub
            End If


        Catch exN As Generic.ServiceComponents.BusinessException
            ' Business exceptions pass through untouched, neither logged nor wrapped.
            Throw exN
        Catch exLogAndSave As LogSavedException
            Throw exLogAndSave
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on every exit, including errors, so the form does not stay on the wait cursor.
            m_frm.Cursor = Cursors.Default
            m_frm.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the marker picture on the technical-data and economic-data menu items according to the
    ''' node's Baremado and DatosEconomicosIntroducidos attributes. The attribute values are
    ''' assigned straight to the Boolean PictureVisible property and converted at run time.
    ''' </summary>
    Private Sub IconosDatosTecEcoMenu(ByVal oNodoSeleccionado As TreeNode)
        Try
            m_frm.m_MenuIrADatosTecnicos.PictureVisible = ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.Baremado)
            m_frm.m_MenuIrADatosEconomicos.PictureVisible = ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.DatosEconomicosIntroducidos)
        Catch exN As LogSavedException
            Throw exN
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

#Region "Implements Menú"
    ''' <summary>
    ''' Adds a subdirectory under the selected node, named by the clicked menu item's text; the
    ''' item's Tag becomes the new node's IdDocumentacion. Before creating it, the code requires a
    ''' non-blank name, no child with that name, fewer than three levels between the selected node
    ''' and its document, and a resulting server path no longer than MAX_LONG_RUTA.
    ''' </summary>
    Friend Sub m_MenuAniadirDirectorio_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim oNodoSeleccionado As TreeNode, oNodoNC As TreeNode
        Dim hashAtrib As Hashtable
        Dim MiAtributo As AtributoEstructuraDocumental
        Dim MiEnumerador As IDictionaryEnumerator
        Dim m_WinXPContextMenuItem As WinXPContextMenuItem
        Dim miNodo As TreeNode
        Dim sRutaCompleta As String
        Dim Longitud As Integer
        Dim nivel As Integer
        Dim oNodoAux As TreeNode
        Dim bEncontrado As Boolean

        Try
            oNodoSeleccionado = m_frm.treeEstructura.SelectedNode
            If Not oNodoSeleccionado Is Nothing Then
                m_WinXPContextMenuItem = CType(sender, WinXPContextMenuItem)
                If m_WinXPContextMenuItem.Text.Trim <> "" Then

                    'Antes de eliminar verificamos que existan directorios de transferencia
                    For Each oNodoNC In oNodoSeleccionado.Nodes
                        ' Both texts are trimmed, so names that differ only by surrounding spaces
                        ' count as duplicates.
                        If oNodoNC.Text.Trim = m_WinXPContextMenuItem.Text.Trim Then bEncontrado = True
                    Next

                    If Not bEncontrado Then

                        'Ruta base del temporal
                        sRutaCompleta = m_sRutaBaseServidor & "\" & m_frm.textBoxExpediente.Text & "\"

                        'Tenemos que ver cual es la posición del padre con respecto al documento del que cuelga
                        'para saber cuanto nos va a quedar la ruta completa desde hay..Asi que Obtenemos rutabase
                        sRutaCompleta = sRutaCompleta & m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdDocumento) & "\ENTREGA\"

                        'Obtenemos de el documento en el que estamos hasta la actual posición de anidamiento
                        oNodoAux = oNodoSeleccionado
                        ' Walks up from the selected node to its Documento ancestor, appending
                        ' each node's text and counting steps in nivel. Segments are appended
                        ' child first, but only the total length is used later. Example: a
                        ' Directorio directly under the Documento gives nivel 1, and selecting the
                        ' Documento itself gives nivel 0.
                        Do While ObtenerValorAtributoEnNodo(oNodoAux, TipoAtributos.TipoNodo) <> TipoNodo.Documento
                            sRutaCompleta = sRutaCompleta & oNodoAux.Text & "\"
                            oNodoAux = oNodoAux.Parent
                            nivel += 1
                        Loop

                        ' A new directory can be created only while the selected node is at most
                        ' two levels below its document; selecting a third-level directory shows
                        ' the nesting error.
                        If nivel < 3 Then
                            sRutaCompleta = sRutaCompleta & Trim(m_WinXPContextMenuItem.Text) & "\"
                            Longitud = sRutaCompleta.Length

                            ' The length includes the new folder name and its trailing backslash.
                            ' Example: a built path of 120 characters is accepted only when
                            ' MAX_LONG_RUTA is at least 120.
                            If Longitud <= MAX_LONG_RUTA Then

                                miNodo = oNodoSeleccionado.Nodes.Add(Trim(m_WinXPContextMenuItem.Text))
                                miNodo.ForeColor = m_colorNodoDirectorio

                                ' Every attribute of the parent marked Heredable is copied onto
                                ' the new node; attributes without that flag stay on the parent
                                ' only.
                                hashAtrib = oNodoSeleccionado.Tag

                                If Not hashAtrib Is Nothing Then
                                    MiEnumerador = hashAtrib.GetEnumerator
                                    MiEnumerador.Reset()

                                    Do While MiEnumerador.MoveNext
                                        MiAtributo = hashAtrib.Item(MiEnumerador.Key)
                                        If MiAtributo.Heredable Then AsignarAtributoANodo(MiAtributo, miNodo)
                                    Loop

                                End If
                                oNodoSeleccionado.Expand()

                                ' The node's type, structure type, documentation id and client
                                ' file id are assigned after the inherited attributes have been
                                ' copied.
                                AsignarAtributoANodo(miNodo, "TipoDeNodo", SolteVan.EvlaRex.RegistroDocumental.TipoAtributos.TipoNodo, False, GetType(SolteVan.EvlaRex.RegistroDocumental.TipoNodo), SolteVan.EvlaRex.RegistroDocumental.TipoNodo.Directorio)
                                AsignarAtributoANodo(miNodo, "IdTipoEstructura", SolteVan.EvlaRex.RegistroDocumental.TipoAtributos.EstructuraIdTipoEstructura, False, GetType(SolteVan.ComponentesDeServidor.RegistroDocumental.TiposEstructuras), SolteVan.ComponentesDeServidor.RegistroDocumental.TiposEstructuras.DirectorioBasico)
                                AsignarAtributoANodo(miNodo, "IdDocumentacion", SolteVan.EvlaRex.RegistroDocumental.TipoAtributos.EstructuraIdDocumentacion, True, GetType(System.Int32), m_WinXPContextMenuItem.Tag)
                                ' IdFicheroCliente takes the running m_iContadorNodos value, which
                                ' is incremented right after, so each node added this way gets a
                                ' different client id.
                                AsignarAtributoANodo(miNodo, "IdFicheroCliente", SolteVan.EvlaRex.RegistroDocumental.TipoAtributos.ArchivoIdCliente, False, GetType(System.Int32), m_iContadorNodos)

                                PonIconoSegunNodo(miNodo)

                                m_iContadorNodos += 1

                                ' Refreshes the detail list so the new directory appears, then
                                ' marks the structure as having unsaved changes.
                                ActualizarListView()

                                m_frm.m_bCambiosEstructuraDocumental = True
                            Else
                                ' When the path is too long, no node is created and nothing else
                                ' changes.
                                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextRutaDemasiadoLarga"))
                                m_frm.Refresh()
                            End If
                        Else
                            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextNivelAnidamientoDirectoriosEnEstructuraExcedido"))
                            m_frm.Refresh()
                        End If
                    Else
                        ' The duplicate message appends the parent's text so the user sees where
                        ' the name clashes.
                        WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageExisteCarpeta") + " en " + oNodoSeleccionado.Text)
                    End If

                End If
            End If


        Catch exLogAndSave As LogSavedException
            Throw exLogAndSave
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected node only when it is a plain Directorio with no children.
    ''' DirectorioFaseTemporal and other node types are ignored without a message, and a directory
    ''' that still has children shows a message instead.
    ''' </summary>
    Friend Sub m_MenuBorrarDirectorio_Click()
        Try
            Dim oNodoSeleccionado As TreeNode = m_frm.treeEstructura.SelectedNode
            If ObtenerValorAtributoEnNodo(oNodoSeleccionado, SolteVan.EvlaRex.RegistroDocumental.TipoAtributos.TipoNodo) = SolteVan.EvlaRex.RegistroDocumental.TipoNodo.Directorio Then
                If oNodoSeleccionado.Nodes.Count = 0 Then

                    If Not oNodoSeleccionado Is Nothing Then
                        m_frm.treeEstructura.Nodes.Remove(oNodoSeleccionado)
                    End If
                    ' The node is recorded in the deleted list after it has left the tree; the
                    ' node object still carries its attributes.
                    IntroducirNodosEnListaBorrados(oNodoSeleccionado)

                    ActualizarListView()

                    m_frm.m_bCambiosEstructuraDocumental = True
                Else
                    WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageBorrarCarpetaConArchivos"))
                End If
            End If
        Catch exLogAndSave As LogSavedException
            Throw exLogAndSave
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Adds a directory described by a DataRow with the columns id_documentacion_padre and
    ''' nombredoc. When the parent id is present, the parent is searched for by
    ''' EstructuraIdDocumentacion starting at the selected node; otherwise the selected node itself
    ''' becomes the parent.
    ''' </summary>
    Friend Sub AniadirDirectorioCarpeta(ByVal drowDirectorio As DataRow)
        Dim oNodoSeleccionado As TreeNode, oNodoNC As TreeNode
        Dim sRutaCompleta As String
        Dim Longitud As Integer
        Dim nivel As Integer
        Dim oNodoAux As TreeNode
        Dim bEncontrado As Boolean

        Try
            oNodoSeleccionado = m_frm.treeEstructura.SelectedNode

            If drowDirectorio.Item("id_documentacion_padre") IsNot DBNull.Value Then
                ' If the search yields Nothing, the check below ends the method without any
                ' change.
                oNodoSeleccionado = BuscarNodoPorAtributo(oNodoSeleccionado, TipoAtributos.EstructuraIdDocumentacion, drowDirectorio.Item("id_documentacion_padre"), False)
            End If

            If Not oNodoSeleccionado Is Nothing Then

                ' The trimmed name is written back into the row, so AnhadirNodoDirectorioCarpeta
                ' later receives it without surrounding spaces.
                drowDirectorio("nombredoc") = drowDirectorio("nombredoc").trim

                ' A blank name ends the method silently.
                If drowDirectorio("nombredoc") <> "" Then

                    'Antes de eliminar verificamos que existan directorios de transferencia
                    For Each oNodoNC In oNodoSeleccionado.Nodes
                        If oNodoNC.Text.Trim = drowDirectorio("nombredoc") Then bEncontrado = True
                    Next

                    If Not bEncontrado Then

                        'Ruta base del temporal
                        sRutaCompleta = m_sRutaBaseServidor & "\" & m_frm.textBoxExpediente.Text & "\"

                        'Tenemos que ver cual es la posición del padre con respecto al documento del que cuelga
                        'para saber cuanto nos va a quedar la ruta completa desde hay..Asi que Obtenemos rutabase
                        sRutaCompleta = sRutaCompleta & m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.IdDocumento) & "\ENTREGA\"

                        'Obtenemos de el documento en el que estamos hasta la actual posición de anidamiento
                        oNodoAux = oNodoSeleccionado
                        ' This is the same walk as in m_MenuAniadirDirectorio_Click, but here only
                        ' the path length decides whether the directory is added.
                        Do While ObtenerValorAtributoEnNodo(oNodoAux, TipoAtributos.TipoNodo) <> TipoNodo.Documento
                            sRutaCompleta = sRutaCompleta & oNodoAux.Text & "\"
                            oNodoAux = oNodoAux.Parent
                            nivel += 1
                        Loop

                        sRutaCompleta = sRutaCompleta + Trim(drowDirectorio("nombredoc")) + "\"
                        Longitud = sRutaCompleta.Length

                        If Longitud <= MAX_LONG_RUTA Then

                            ' The node and its attributes are built from the row by
                            ' AnhadirNodoDirectorioCarpeta, and the node counter then advances as
                            ' it does in the menu path.
                            oNodoAux = AnhadirNodoDirectorioCarpeta(oNodoSeleccionado, drowDirectorio)
                            PonIconoSegunNodo(oNodoAux)

                            m_iContadorNodos += 1

                            ActualizarListView()

                            m_frm.m_bCambiosEstructuraDocumental = True
                        Else
                            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextRutaDemasiadoLarga"))
                            m_frm.Refresh()
                        End If
                    Else
                        WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageExisteCarpeta") + " en " + oNodoSeleccionado.Text)
                    End If
                End If
            End If
        Catch exLogAndSave As LogSavedException
            Throw exLogAndSave
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' After confirmation, deletes file nodes under the selected Directorio and returns how many
    ''' were deleted. The result is 0 when the detail list is empty, the user declines or the node
    ''' is not a Directorio. The outer loop walks the selected node's children, and the inner loop
    ''' drains files from the end of a child list backwards, because each removal changes the
    ''' sibling chain.
    ''' </summary>
    Friend Function BorrarArchivosCarpeta() As Integer
        Try
            Dim mNodo As TreeNode = m_frm.treeEstructura.SelectedNode
            Dim miRecorrido As TreeNode
            Dim miRecorridoDentro As TreeNode        'Para recorrer los archivos dentro de carpeta
            Dim miPadre As TreeNode
            Dim oNodoPadre As TreeNode

            ' An empty detail list means nothing to delete, so no question is asked.
            If m_frm.listViewDetalles.Items.Count > 0 Then
                If WinMsgForm.ShowQuestion("¿Eliminar toda documentación de " & mNodo.Text & "?", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    If m_frm.ObtenerValorAtributoEnNodo(mNodo, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                        ' Example: a directory holding files [F1, F2] starts at F1 and deletes it.
                        ' It then jumps to the directory's LastNode F2 and deletes it, finds
                        ' LastNode Nothing, stops and returns 2.
                        miRecorrido = mNodo.FirstNode
                        Do While Not (miRecorrido Is Nothing)
                            miRecorridoDentro = miRecorrido
                            Do While Not (miRecorridoDentro Is Nothing)
                                ' The previous sibling is read before removal, while the node is
                                ' still linked into its parent's children.
                                oNodoPadre = miRecorridoDentro.PrevNode
                                If ObtenerValorAtributoEnNodo(miRecorridoDentro, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                                    ' The Eliminar action is set before removal, and the detached
                                    ' node keeps that attribute.
                                    AsignarAtributoANodo(miRecorridoDentro, "IDTIPOACCION", SolteVan.EvlaRex.RegistroDocumental.TipoAtributos.IdTipoAccion, False, GetType(System.Byte), SolteVan.ComponentesDeServidor.Constantes.TiposAcciones.Eliminar)
                                    BorrarNodoFichero(miRecorridoDentro)
                                    BorrarArchivosCarpeta += 1
                                End If
                                ' A subfolder met while draining is stepped past to its previous sibling.
                                If ObtenerValorAtributoEnNodo(miRecorridoDentro, TipoAtributos.TipoNodo) <> TipoNodo.Fichero AndAlso miRecorridoDentro IsNot miRecorrido Then
                                    miRecorridoDentro = oNodoPadre
                                ElseIf ObtenerValorAtributoEnNodo(miRecorrido, TipoAtributos.TipoNodo) = TipoNodo.Fichero Then
                                    ' The outer position is a file of the selected directory, so
                                    ' draining restarts from that directory's current last child.
                                    ' After each removal a new node is last, until the list
                                    ' empties or a subfolder is reached.
                                    miRecorridoDentro = mNodo.LastNode
                                Else
                                    ' The outer position is a subfolder, so its own children are
                                    ' drained from the last one. Example: subfolder S with [F1,
                                    ' F2] deletes F2, then F1, and then S.LastNode is Nothing.
                                    miRecorridoDentro = miRecorrido.LastNode
                                End If
                            Loop
                            ' After a subfolder the walk moves to the selected directory's next
                            ' child. After a file the walk ends, because that branch already
                            ' drained the directory from its last child.
                            If ObtenerValorAtributoEnNodo(miRecorrido, TipoAtributos.TipoNodo) = TipoNodo.Directorio Then
                                miRecorrido = miRecorrido.NextNode
                            Else
                                miRecorrido = Nothing
                            End If
                        Loop
                    End If
                    ActualizarListView()
                End If
            End If
        Catch exLogAndSave As LogSavedException
            Throw exLogAndSave
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on every exit, resetting the cursor and hiding the working panel.
            m_frm.Cursor = Cursors.Default
            m_frm.WinPanelWorking.Visible = False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the file nodes selected in the tree and returns how many were handled; nodes whose
    ''' ImportadaVersionProcedencia is 1 are skipped and not counted. Nothing happens unless the
    ''' delete menu item is enabled.
    ''' </summary>
    Friend Function m_MenuBorrarExcluirFichero_Click() As Integer
        Try
            If m_frm.m_MenuBorrarFichero.Enabled Then

                Dim RutaEnServidor() As String
                Dim s_isfirstrowselected As Boolean

                ' The node returned here is replaced inside the loop before it is used; the
                ' selection count below is taken after this call.
                Dim oNodoSeleccionado As TreeNode = SeleccionarArchivoDeDetalleEnEstructura()
                Dim numSeleccionados As Integer = m_frm.treeEstructura.SelectedNodes.Count
                Dim contador As Integer

                contador = 1

                If numSeleccionados > 0 Then
                    ' Walks the selection from last to first: with 3 selected nodes, contador
                    ' values 1, 2, 3 read indices 2, 1, 0. BorrarNodoFichero removes each node
                    ' from SelectedNodes, so going backwards keeps the indices still to visit
                    ' valid.
                    Do While contador <= numSeleccionados

                        oNodoSeleccionado = m_frm.treeEstructura.SelectedNodes.Item(numSeleccionados - contador)

                        If ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.ImportadaVersionProcedencia) = 1 Then
                            'no se le puede borrar nada ya que es una versión procedente
                        Else

                            AsignarAtributoANodo(oNodoSeleccionado, "IDTIPOACCION", SolteVan.EvlaRex.RegistroDocumental.TipoAtributos.IdTipoAccion, False, GetType(System.Byte), SolteVan.ComponentesDeServidor.Constantes.TiposAcciones.Eliminar)

                            BorrarNodoFichero(oNodoSeleccionado)
                            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                                Dim OoEstructuraDocumental As New SolteVan.ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                                ' Outside TORNERA the server record and the file are
                                ' deleted at once, using attributes still held by the removed
                                ' node. Path.Combine returns the second path unchanged if it is
                                ' rooted.
                                OoEstructuraDocumental.BorrarEstructuraPorId(ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EstructuraIdEstructura), New Object() {EstadoDeUsuario.UsuarioConectado})
                                OoEstructuraDocumental.EliminarArchivo(Path.Combine(OoEstructuraDocumental.DameRutaBaseEstructuraDocumental, ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.ArchivoRutaServidor)))
                            End If

                            ' The function name serves as its return variable and counts each node
                            ' handled.
                            m_MenuBorrarExcluirFichero_Click = m_MenuBorrarExcluirFichero_Click + 1
                        End If

                        contador = contador + 1
                        s_isfirstrowselected = True
                    Loop

                    ' The detail list is refreshed once, after the whole batch.
                    ActualizarListView()
                End If

            End If

        Catch exLogAndSave As LogSavedException
            Throw exLogAndSave
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
            m_frm.WinPanelWorking.Visible = False
        End Try
    End Function


    ''' <summary>
    ''' Removes one file node from the tree and from the multi-selection, keeps some node selected,
    ''' renumbers the siblings and marks the structure as changed.
    ''' </summary>
    Private Sub BorrarNodoFichero(ByVal oNodoSeleccionado As TreeNode)
        Dim nodoFather As TreeNode
        Dim oNodoPrev As TreeNode, oNodoAux As TreeNode

        Try

            ' Skips the removal only in TORNERA mode when EnvioCompleto is 1; outside
            ' that mode every file can be removed. Or evaluates both sides.
            If Not (m_frm.treeEstructura.SelectedNodes Is Nothing) AndAlso Not (oNodoSeleccionado Is Nothing) AndAlso (Not m_frm.ObtenerValorAtributoEnNodo(oNodoSeleccionado, TipoAtributos.EnvioCompleto) = 1 Or Not SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then

                ' Parent and previous sibling are read before removal, from the removed
                ' node, so a replacement selection can still be found afterwards.
                nodoFather = oNodoSeleccionado.Parent
                oNodoPrev = oNodoSeleccionado.PrevNode

                ' The node is recorded in the deleted list while it is still attached to its
                ' parent.
                IntroducirNodosEnListaBorrados(oNodoSeleccionado)

                oNodoSeleccionado.Parent.Nodes.Remove(oNodoSeleccionado)
                m_frm.treeEstructura.RemoveNodeInSelectedNodes(oNodoSeleccionado)

                'elegimos un nodo hermano como activo por si se modifica manualmente el tema!!

                If m_frm.treeEstructura.SelectedNodes.Count = 0 Then

                    ' With nothing left selected, the previous sibling is chosen; failing that,
                    ' the parent's first remaining child; failing that, the parent itself.
                    If oNodoPrev IsNot Nothing Then
                        m_frm.treeEstructura.SelectedNode = oNodoPrev
                    Else
                        If nodoFather.Nodes.Count > 0 Then
                            oNodoAux = nodoFather.Nodes.Item(0)
                            m_frm.treeEstructura.SelectedNode = oNodoAux
                        Else
                            m_frm.treeEstructura.SelectedNode = nodoFather
                        End If
                    End If

                End If


                ' Siblings are renumbered only when a previous sibling existed or a first child
                ' was picked for selection, so removing an only child leaves the parent without
                ' renumbering.
                If (Not oNodoPrev Is Nothing) Or (Not oNodoAux Is Nothing) Then
                    Me.ReasignarOrdenCarpeta(nodoFather)
                End If

                ' Raised on every removal that passes the guard, so the form knows there are
                ' unsaved changes.
                m_frm.m_bCambiosEstructuraDocumental = True

            End If

        Catch exLogAndSave As LogSavedException
            Throw exLogAndSave
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Moves a single selected file one place up inside its Directorio or DirectorioFaseTemporal
    ''' parent and renumbers the siblings. With more than one node selected it shows a message
    ''' instead, and other node types are ignored.
    ''' </summary>
    Friend Sub m_menuSubirOrdenfichero_click()
        Try
            Dim oNewNode As TreeNode
            Dim oFather As TreeNode
            Dim iIndex, iIndexPrev As Integer

            If Not m_frm.treeEstructura.SelectedNodes Is Nothing Then
                If m_frm.treeEstructura.SelectedNodes.Count = 1 Then
                    oNewNode = m_frm.treeEstructura.SelectedNode
                    If m_frm.ObtenerValorAtributoEnNodo(oNewNode, TipoAtributos.TipoNodo) = TipoNodo.Fichero _
                        AndAlso (m_frm.ObtenerValorAtributoEnNodo(oNewNode.Parent, TipoAtributos.TipoNodo) = TipoNodo.Directorio _
                            Or m_frm.ObtenerValorAtributoEnNodo(oNewNode.Parent, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal) Then

                        oFather = oNewNode.Parent
                        iIndex = oNewNode.Index

                        If iIndex > 0 Then iIndexPrev = iIndex - 1

                        ' A file that is already first keeps its place; for example, index 2
                        ' becomes 1.
                        If iIndex > 0 Then

                            ' Removing the node and then inserting it at index minus one places it
                            ' before its former previous sibling.
                            oNewNode.Parent.Nodes.Remove(oNewNode)
                            oFather.Nodes.Insert(iIndexPrev, oNewNode)

                            ' After reinsertion the node's Parent is oFather again, so the same
                            ' folder is renumbered.
                            Me.ReasignarOrdenCarpeta(oNewNode.Parent)

                        End If

                        ' The node is reselected because taking it out of the tree can drop it
                        ' from the selection; this also happens when nothing moved.
                        m_frm.treeEstructura.SelectedNode = oNewNode

                    End If
                Else
                    WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageProhibidoMultiSeleccionEnOperacion"))
                End If
            End If


        Catch exLogAndSave As LogSavedException
            Throw exLogAndSave
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the move up, moving the file one place down instead; the last file keeps its place.
    ''' </summary>
    Friend Sub m_menuBajarOrdenfichero_click()
        Try
            Dim oNewNode As TreeNode
            Dim oFather As TreeNode
            Dim iIndex, iIndexNext As Integer

            If Not m_frm.treeEstructura.SelectedNodes Is Nothing Then
                If m_frm.treeEstructura.SelectedNodes.Count = 1 Then
                    oNewNode = m_frm.treeEstructura.SelectedNode
                    If m_frm.ObtenerValorAtributoEnNodo(oNewNode, TipoAtributos.TipoNodo) = TipoNodo.Fichero _
                        AndAlso (m_frm.ObtenerValorAtributoEnNodo(oNewNode.Parent, TipoAtributos.TipoNodo) = TipoNodo.Directorio _
                            Or m_frm.ObtenerValorAtributoEnNodo(oNewNode.Parent, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal) Then

                        oFather = oNewNode.Parent
                        iIndex = oNewNode.Index

                        If iIndex < oFather.Nodes.Count - 1 Then iIndexNext = iIndex + 1

                        If iIndex < oFather.Nodes.Count - 1 Then


                            ' Example: for children [A, B, C], moving A (index 0) leaves [B, C]
                            ' after removal, and inserting at 1 gives [B, A, C].
                            oNewNode.Parent.Nodes.Remove(oNewNode)
                            oFather.Nodes.Insert(iIndexNext, oNewNode)

                            Me.ReasignarOrdenCarpeta(oNewNode.Parent)

                        End If

                        ' Reselects the moved node, as in the move up.
                        m_frm.treeEstructura.SelectedNode = oNewNode

                    End If
                Else
                    WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageProhibidoMultiSeleccionEnOperacion"))
                End If
            End If


        Catch exLogAndSave As LogSavedException
            Throw exLogAndSave
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
