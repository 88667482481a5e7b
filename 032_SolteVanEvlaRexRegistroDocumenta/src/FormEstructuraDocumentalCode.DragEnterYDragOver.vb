' Decides, while something is dragged over the document-structure tree, whether a drop is allowed,
' and shows the answer through DragEventArgs.Effect and sometimes the cursor. It tells apart a
' tree node dragged inside the tree from other data such as files, which must also pass
' ComprobarExtensionFicherosDragAnDrop. Every check reads node attributes through
' ObtenerValorAtributoEnNodo: node type, whether a directory accepts attachments, and
' EnvioCompleto, whose required value depends on Constantes.TORNERA (0 when set, 1 when not). The
' DragOver handlers move the tree selection onto the hovered node, so later checks compare against
' it, and they refuse dropping a node into its own subtree.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades
Imports System.Drawing
Imports System.Windows.Forms
Imports Gui.Forms
Imports Syncfusion.GridHelperClasses
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex.InformesEImpresion
Imports Generic.Log
Imports Generic.Log.Client
Imports Syncfusion.Grid
Imports SolteVan.EvlaRex.Arquitectos
Imports Generic.Resources
Imports WinControls
Imports SolteVan.EvlaRex.Resources

Partial Public Class FormEstructuraDocumentalCode

    ''' <summary>
    ''' Runs once when a drag enters the tree. It judges the currently selected node, not the node
    ''' under the pointer, except for external data, where the node under the pointer is selected
    ''' first.
    ''' </summary>
    Friend Sub TreeEstructura_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim objNode As TreeNode

        Try

            ' Internal drag: a TreeNode is being moved within the tree, so the selected node's
            ' state decides the effect.
            If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then


                ' Gate on mode: under TORNERA the thematic view and historic mode must be off and
                ' the node must have a positive EstructuraIdEstructura; otherwise the thematic
                ' view must be off and the user needs the GestorDocumental permission. If the gate
                ' fails, Effect is left as it was.
                If ((ComponentesDeServidor.Constantes.TORNERA And Not m_frm.rbtVistaTematica.Checked And Not m_frm.bModoHistorico) And
                    (ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EstructuraIdEstructura) > 0)) Or
                    (Not ComponentesDeServidor.Constantes.TORNERA AndAlso Not m_frm.bModoVistatematica AndAlso Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestorDocumental)) Then


                    ' The node qualifies if it is a Directorio whose
                    ' DirectorioPermiteAnexarArchivos is 1 or absent, a Fichero, or a
                    ' DirectorioFaseTemporal, and its EnvioCompleto matches the mode. Example:
                    ' with TORNERA set, a Fichero with EnvioCompleto 0 gives Move, the same node
                    ' with 1 gives None.
                    If (((ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.TipoNodo) = TipoNodo.Directorio) AndAlso (ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.DirectorioPermiteAnexarArchivos) = 1 Or (ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.DirectorioPermiteAnexarArchivos) Is Nothing))) Or
                   (ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.TipoNodo) = TipoNodo.Fichero) Or
                   (ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal)) AndAlso ((ComponentesDeServidor.Constantes.TORNERA And (ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 0)) Or (Not ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 1)) Then
                        e.Effect = DragDropEffects.Move
                    Else
                        ' Refusal also changes the form cursor to Cursors.No, which this handler
                        ' does not reset.
                        e.Effect = DragDropEffects.None
                        m_frm.Cursor = Cursors.No
                    End If
                End If

            Else

                ' External drag: the node under the pointer is selected, so the checks below and
                ' the DragOver handlers read that node. sender is Object, so selectednode is
                ' reached late-bound.
                objNode = CType(sender, TreeView).GetNodeAt(CType(sender, TreeView).PointToClient(New Point(e.X, e.Y)))
                sender.selectednode = objNode
                ' Only the TORNERA path with thematic view and historic mode off sets an effect
                ' for external data; in any other mode Effect is left untouched here.
                If ComponentesDeServidor.Constantes.TORNERA And Not m_frm.rbtVistaTematica.Checked And Not m_frm.bModoHistorico Then
                    If (((ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.TipoNodo) = TipoNodo.Directorio) AndAlso (ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.DirectorioPermiteAnexarArchivos) = 1 Or (ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.DirectorioPermiteAnexarArchivos) Is Nothing))) Or
                   (ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.TipoNodo) = TipoNodo.Fichero) Or
                   (ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal)) AndAlso ((ComponentesDeServidor.Constantes.TORNERA And (ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 0)) Or (Not ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 1)) AndAlso ComprobarExtensionFicherosDragAnDrop(e) Then


                        ' Even after the node and extension checks pass, only a FileDrop payload
                        ' is accepted.
                        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                            e.Effect = DragDropEffects.Move
                        Else
                            e.Effect = DragDropEffects.None
                            m_frm.Cursor = Cursors.No
                        End If
                    End If
                End If
            End If
            ' Repaints the selected nodes after the selection or effect may have changed.
            RepintaSeleccionados()
        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ' Any other error is logged remotely first, then a generic error is shown; the drag
            ' itself is not interrupted by a rethrow.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Runs on every pointer move during a drag and sets Effect from the node under the pointer,
    ''' which may be Nothing when the pointer is over empty space.
    ''' </summary>
    Friend Sub TreeEstructura_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

        Try

            Dim tr As MultiSelectTreeview = CType(sender, MultiSelectTreeview)

            ' Obtenemos el punto del arrastre.
            Dim pt As Point = CType(sender, TreeView).PointToClient(New Point(e.X, e.Y))

            ' Obtenemos el nodo en el que terminamos de dejar.
            Dim objTargetNode As TreeNode = tr.GetNodeAt(pt)


            '*******************************
            '   VALIDACIONES DEL TARGET
            '*******************************

            If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then

                ' A node may only land inside the same document: the target's IdDocumento must
                ' equal that of the selected node, which earlier moves of this handler set to the
                ' last accepted target. Both target and selected node must then meet the type and
                ' EnvioCompleto rules used in DragEnter.
                If ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.IdDocumento) = ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.IdDocumento) AndAlso
                    ((((ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.Directorio) AndAlso (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.DirectorioPermiteAnexarArchivos) = 1 Or (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.DirectorioPermiteAnexarArchivos) Is Nothing))) Or (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.Fichero) Or (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal)) AndAlso ((ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.EnvioCompleto) = 0) Or (Not ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.EnvioCompleto) = 1))) AndAlso
                    ((ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 0) Or (Not ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 1)) Then

                    ' The target is selected only when the hovered node changes, but the
                    ' ancestor walk runs on every move, also over the current selection.
                    If objTargetNode IsNot tr.SelectedNode Then
                        tr.SelectedNode = objTargetNode
                    End If
                    ' Walk and source lookup are skipped when no node is under the pointer, yet
                    ' Move is still set below.
                    If objTargetNode IsNot Nothing Then

                        ' Ahora obtenemos el objeto (TreeNode) arrastrado.
                        Dim objSourceNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), _
                                                              TreeNode)

                        ' Si objetivo es un padre, quitamos el objetivo del check
                        ' y comprobamos que el padre no sea hijo de el.
                        If (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.Directorio) Then

                            ' Climbs from the target to the root; reaching the dragged node means
                            ' the target lies inside it. Example: dragging folder A over A/B/C
                            ' visits C, B, then A, and the drop is refused.
                            While (Not objTargetNode Is Nothing)

                                ' Miramos si el padre es el arrastrado.
                                If objTargetNode Is objSourceNode Then

                                    ' Si lo es, ponemos el efecto None y salimos.
                                    e.Effect = DragDropEffects.None
                                    ' Leaving here skips
                                    ' DesplegarInfoEstadoDeDocumentoODirectorioOFichero and
                                    ' RepintaSeleccionados for this move.
                                    Exit Sub
                                End If

                                objTargetNode = objTargetNode.Parent

                            End While
                        End If
                    End If

                    ' Si (objetivo == rama Y el objSource no es el padre del objTarget) 
                    '    ... ok  
                    ' Sino
                    '    no se puede mover
                    e.Effect = DragDropEffects.Move
                    ' Refreshes the status display for the newly selected node.
                    DesplegarInfoEstadoDeDocumentoODirectorioOFichero()
                Else
                    e.Effect = DragDropEffects.None
                End If
            Else
                ' Data that fails the extension check returns at once, keeping whatever Effect the
                ' last event set and skipping the repaint.
                If Not ComprobarExtensionFicherosDragAnDrop(e) Then
                    Exit Sub
                Else
                    ' Selecting the hovered node first makes the IdDocumento comparison below
                    ' compare the target with the node just selected.
                    If objTargetNode IsNot tr.SelectedNode Then
                        tr.SelectedNode = objTargetNode
                    End If
                End If

                ' Same document, type and EnvioCompleto rules as the internal branch, with the
                ' extension check required once more.
                If ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.IdDocumento) = ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.IdDocumento) AndAlso
                    ((((ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.Directorio) AndAlso (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.DirectorioPermiteAnexarArchivos) = 1 Or (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.DirectorioPermiteAnexarArchivos) Is Nothing))) Or (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.Fichero) Or (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal)) AndAlso ((ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.EnvioCompleto) = 0) Or (Not ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.EnvioCompleto) = 1))) AndAlso
                    ((ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 0) Or (Not ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 1)) AndAlso
                    ComprobarExtensionFicherosDragAnDrop(e) Then
                    ' The ancestor walk runs only when the target is not the selected node.
                    If objTargetNode IsNot tr.SelectedNode Then
                        ' Ahora obtenemos el objeto (TreeNode) arrastrado.
                        Dim objSourceNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), _
                                                              TreeNode)
                        ' Si objetivo es un padre, quitamos el objetivo del check
                        ' y comprobamos que el padre no sea hijo de el.
                        If (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.Directorio) Then
                            While (objTargetNode IsNot Nothing)

                                ' Miramos si el padre es el arrastrado.
                                If objTargetNode Is objSourceNode Then

                                    ' Si lo es, ponemos el efecto None y salimos.
                                    e.Effect = DragDropEffects.None
                                    Exit Sub
                                End If

                                objTargetNode = objTargetNode.Parent

                            End While
                        End If
                    End If

                    ' Reads the attribute from objTargetNode as it stands after any ancestor walk
                    ' above, which ends with it at Nothing. A DBNull ModadalidadPresentacion
                    ' allows Move; any stored value refuses the drop.
                    If ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.ModadalidadPresentacion) Is DBNull.Value Then
                        e.Effect = DragDropEffects.Move
                    Else
                        e.Effect = DragDropEffects.None
                    End If

                    DesplegarInfoEstadoDeDocumentoODirectorioOFichero()
                Else
                    e.Effect = DragDropEffects.None
                End If

            End If

            RepintaSeleccionados()
        Catch ex As Generic.Log.LogSavedException
            ' Already logged, so it is passed on to the caller unchanged.
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Other errors are logged remotely and replaced by LogSavedException, so callers know
            ' logging is done.
            Throw New LogSavedException
        Finally
            If e.Effect <> DragDropEffects.None Then

            End If
        End Try

    End Sub

    ''' <summary>
    ''' Single-path variant of the DragOver check: it selects the hovered node only for external
    ''' data, applies one combined rule to both kinds of drag, and neither refreshes the status
    ''' display nor repaints.
    ''' </summary>
    Friend Sub newTreeEstructura_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

        Try

            Dim objTargetNode As TreeNode
            Dim tr As MultiSelectTreeview = CType(sender, MultiSelectTreeview)
            ' Obtenemos el punto del arrastre.
            Dim pt As Point = CType(sender, TreeView).PointToClient(New Point(e.X, e.Y))

            ' Obtenemos el nodo en el que terminamos de dejar.
            objTargetNode = tr.GetNodeAt(pt)


            ' Only non-node data that passes the extension check moves the selection; internal
            ' node drags keep the existing selection.
            If Not (e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True)) Then
                ''Cargamos tb las extensiones
                If ComprobarExtensionFicherosDragAnDrop(e) Then
                    If objTargetNode IsNot tr.SelectedNode Then
                        tr.SelectedNode = objTargetNode
                    End If
                End If
            End If

            '*******************************
            '   VALIDACIONES DEL TARGET
            '*******************************
            If ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.IdDocumento) = ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.IdDocumento) AndAlso
                ((((ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.Directorio) AndAlso (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.DirectorioPermiteAnexarArchivos) = 1 Or (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.DirectorioPermiteAnexarArchivos) Is Nothing))) Or (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.Fichero) Or (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.DirectorioFaseTemporal)) AndAlso ((ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.EnvioCompleto) = 0) Or (Not ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.EnvioCompleto) = 1))) AndAlso
                ((ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 0) Or (Not ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 1)) AndAlso
                ComprobarExtensionFicherosDragAnDrop(e) Then
                ' The validation above also requires ComprobarExtensionFicherosDragAnDrop to pass
                ' for internal node drags.
                If objTargetNode IsNot tr.SelectedNode Then
                    ' Ahora obtenemos el objeto (TreeNode) arrastrado.
                    Dim objSourceNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
                    ' Si objetivo es un padre, quitamos el objetivo del check
                    ' y comprobamos que el padre no sea hijo de el.
                    If (ObtenerValorAtributoEnNodo(objTargetNode, TipoAtributos.TipoNodo) = TipoNodo.Directorio) Then
                        ' When the data carries no TreeNode, GetData gives Nothing, so no ancestor
                        ' can match and the walk never refuses the drop.
                        While (objTargetNode IsNot Nothing)
                            ' Miramos si el padre es el arrastrado.
                            If objTargetNode Is objSourceNode Then
                                ' Si lo es, ponemos el efecto None y salimos.
                                e.Effect = DragDropEffects.None
                                Exit Sub
                            End If
                            objTargetNode = objTargetNode.Parent
                        End While
                    End If
                End If
                ' Reached both after a walk that found no match and when the walk was skipped
                ' because the target was already selected.
                e.Effect = DragDropEffects.Move
            Else
                e.Effect = DragDropEffects.None
            End If

        Catch ex As Generic.Log.LogSavedException
            ' Errors follow the same scheme as TreeEstructura_DragOver: logged ones are rethrown,
            ' others are logged and wrapped.
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


End Class
