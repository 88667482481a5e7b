' Drives the tree views of a file explorer control: it toggles folder nodes, moves a focus
' highlight to a document's information node, removes file and document nodes, reloads the trees
' from server components, and adds document-structure nodes under file nodes. m_frm.Modo picks the
' tree: mode 0 works on TreeView, where roots are files with documents under a structure node, and
' other modes work on TreeViewDocs. Each node carries typed attributes written with
' AsignarAtributoANodo and read or searched with ObtenerValorAtributoEnNodo and
' BuscarNodoPorAtributo. These attributes (focus flag, ids, codes, node type, downloaded flag) are
' the state the methods share. The Friend methods other than the menu handler wrap their changes
' in BeginUpdate and EndUpdate, and log unexpected errors remotely before rethrowing them as
' LogSavedException.
#Region "Imports"

Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Syncfusion.Windows.Forms.Tools
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades.RegistroDocumental
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad


#End Region

Partial Public Class UcExploradorExpedientesCode

#Region "Zona de Atributos Privados"

#End Region

#Region "Zona de Procedimientos Privados"

#Region "Eventos Declarados"

#End Region

#End Region

#Region "Zona de Procedimientos Internos"

#Region "Eventos de Formularios"

    ''' <summary>
    ''' Menu handler that toggles the selected node: it collapses it if expanded, otherwise it
    ''' expands its whole subtree. It acts only when the node type is Directorio or
    ''' EstructuraDocumentalArchivos. Because sender is typed Object, SelectedNode is resolved
    ''' late-bound at run time. As an event handler it reports errors in a message box instead of
    ''' rethrowing them.
    ''' </summary>
    Friend Sub m_MenuExpandirContraer_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oTreeNodeExpediente As TreeNode
        Dim bTieneHijosExpediente As Boolean
        Dim bTieneHijosDocumento As Boolean

        Try

            ' The wait cursor is restored in the Finally block, so it is reset even when the node
            ' lookup throws.
            m_frm.Cursor = Cursors.WaitCursor

            ' Or does not short-circuit, so the node type is read twice even when the first test
            ' already matches.
            If ObtenerValorAtributoEnNodo(sender.SelectedNode, UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.Directorio Or ObtenerValorAtributoEnNodo(sender.SelectedNode(), UcExploradorExpedientes.TipoAtributos.TipoNodo) = UcExploradorExpedientes.TipoNodo.EstructuraDocumentalArchivos Then
                If sender.SelectedNode.IsExpanded Then
                    sender.SelectedNode.Collapse()
                Else
                    ' ExpandAll opens every descendant level, not only the direct children.
                    ' EnsureVisible then scrolls so the node stays on screen after the tree grows.
                    sender.SelectedNode.ExpandAll()
                    sender.SelectedNode.EnsureVisible()
                End If
            End If
        Catch exLog As LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown. Any other
            ' exception is first sent to the remote log and then shown with the default error text
            ' only.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Moves the focus highlight to the child of a document whose TipoNodo equals
    ''' iTipoNodoInformacion. The steps are: clear the previous focus, locate the file, locate the
    ''' document, load its information, and paint the matching child. A value of -1 in iIdExpediente
    ''' or iIdDocumento means "unknown". Errors are logged and rethrown as LogSavedException. Both
    ''' trees have EndUpdate called in Finally.
    ''' </summary>
    Friend Sub FocalizaNodoDeDocumentoEnExploradorDeExpedientes(ByVal iIdExpediente As Integer, _
                                                                ByVal iIdDocumento As Integer, _
                                                                ByVal sExpCod As String, _
                                                                ByVal iTipoNodoInformacion As UcExploradorExpedientes.TipoNodo)
        Dim oTreeNodeExpediente As TreeNode = Nothing
        Dim oTreeNodeDocumentos As TreeNode = Nothing
        Dim oTreeNodeDocumento As TreeNode = Nothing
        Dim oTreeNodeFoco As TreeNode = Nothing

        Dim i As Integer

        Try
            ' Mode 0 searches TreeView, where documents sit under each file's structure node.
            ' Every other mode value takes the TreeViewDocs branch.
            If m_frm.Modo = 0 Then
                m_frm.TreeView.BeginUpdate()

                ' The loop stops at the first root holding a node with Foco set to True, so it
                ' relies on there being a single focused node in the tree at a time.
                For i = 0 To m_frm.TreeView.Nodes.Count - 1
                    oTreeNodeFoco = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), UcExploradorExpedientes.TipoAtributos.Foco, True)

                    If oTreeNodeFoco IsNot Nothing Then
                        'quitamos actual foco
                        oTreeNodeFoco.BackColor = m_frm.TreeView.BackColor
                        ' Resetting the attribute as well as the colour keeps a later focus search
                        ' from finding this node again.
                        AsignarAtributoANodo(oTreeNodeFoco, "foco", UcExploradorExpedientes.TipoAtributos.Foco, False, GetType(Boolean), False)
                        oTreeNodeFoco = Nothing
                        Exit For
                    End If
                Next

                'para todos los expedientes abiertos, buscamos el expediente al que pertenece el documento seleccionado
                For i = 0 To m_frm.TreeView.Nodes.Count - 1
                    ' Each root is tried first by id, when the id is known, and then by code. For
                    ' example, with iIdExpediente = -1 and sExpCod = "X", every root is searched
                    ' only by ExpedienteCodigo.
                    If iIdExpediente <> -1 Then
                        oTreeNodeExpediente = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), UcExploradorExpedientes.TipoAtributos.IdExpediente, iIdExpediente)
                        If oTreeNodeExpediente IsNot Nothing Then Exit For
                    End If

                    ' This code search also runs for a root whose id search just failed, so a file
                    ' whose id does not match can still be found by its code.
                    oTreeNodeExpediente = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo, sExpCod)
                    If oTreeNodeExpediente IsNot Nothing Then
                        Exit For
                    End If

                Next

                ' Both a located file and a known document id are needed. With iIdDocumento = -1,
                ' oTreeNodeDocumentos stays Nothing, and the rest of this branch only ends the
                ' update.
                If Not oTreeNodeExpediente Is Nothing And iIdDocumento <> -1 Then 'encontrado el expediente y el nodo sabemos que no tiene doc
                    'colapsamos todos los expedientes que no tengan actiVo el documento
                    For i = 0 To m_frm.TreeView.Nodes.Count - 1
                        ' Roots that do not contain the file id are collapsed, except under
                        ' TORNERA, where every root keeps its state.
                        oTreeNodeFoco = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), UcExploradorExpedientes.TipoAtributos.IdExpediente, iIdExpediente)

                        If oTreeNodeFoco Is Nothing Then
                            'colapsAMOS
                            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                                m_frm.TreeView.Nodes(i).Collapse()
                            End If
                        End If
                    Next

                    ' The document structure is taken to be the file node's first child. If the
                    ' file node has no children, this throws, and the error is logged and rethrown
                    ' as LogSavedException.
                    oTreeNodeDocumentos = oTreeNodeExpediente.Nodes(0)
                End If

                'si hemos encontrado ek expediente
                If Not oTreeNodeDocumentos Is Nothing Then
                    'localizamos el nodo documentoentre sus hijos
                    For i = 0 To oTreeNodeDocumentos.Nodes.Count - 1
                        'buscamos el nodo entre sus hijos

                        oTreeNodeDocumento = BuscarNodoPorAtributo(oTreeNodeDocumentos.Nodes(i), UcExploradorExpedientes.TipoAtributos.IdDocumento, iIdDocumento)

                        If oTreeNodeDocumento IsNot Nothing Then
                            'encontrado salimos del bucle
                            Exit For
                        End If
                    Next

                    'si lo encontramos
                    If Not oTreeNodeDocumento Is Nothing Then

                        ' Runs before the document's children are scanned, so any information
                        ' nodes it adds are included in the type search below.
                        If oTreeNodeDocumento IsNot Nothing Then DescargaInfoDocSiNecesario(oTreeNodeDocumento)

                        'buscamos el nodo del tipo de información a mostrar
                        For i = 0 To oTreeNodeDocumento.Nodes.Count - 1
                            oTreeNodeFoco = BuscarNodoPorAtributo(oTreeNodeDocumento.Nodes(i), UcExploradorExpedientes.TipoAtributos.TipoNodo, iTipoNodoInformacion)

                            If oTreeNodeFoco IsNot Nothing Then
                                'Colocamos el foco según el tipo información
                                Exit For
                            End If
                        Next

                        If Not oTreeNodeFoco Is Nothing Then
                            ' When no child has the requested type, nothing is painted. The old
                            ' focus was already cleared, so the tree is left with no focused node.
                            PintarNodoDeSolapaActual(oTreeNodeFoco)
                        End If

                        ' This expands the tree's current selection, which is not necessarily the
                        ' document found above, and only if it is collapsed.
                        If m_frm.TreeView.SelectedNode IsNot Nothing AndAlso Not m_frm.TreeView.SelectedNode.IsExpanded Then
                            m_frm.TreeView.SelectedNode.Expand()
                        End If
                    End If
                End If

                ' The Finally block calls EndUpdate again on both trees, so redrawing is
                ' re-enabled even when an exception skips this line.
                m_frm.TreeView.EndUpdate()
            Else
                ' In TreeViewDocs the node found for the file id is itself the candidate target,
                ' with no structure node in between.
                m_frm.TreeViewDocs.BeginUpdate()

                For i = 0 To m_frm.TreeViewDocs.Nodes.Count - 1
                    oTreeNodeFoco = BuscarNodoPorAtributo(m_frm.TreeViewDocs.Nodes(i), UcExploradorExpedientes.TipoAtributos.Foco, True)

                    If oTreeNodeFoco IsNot Nothing Then
                        'quitamos actual foco
                        oTreeNodeFoco.BackColor = m_frm.TreeViewDocs.BackColor
                        AsignarAtributoANodo(oTreeNodeFoco, "foco", UcExploradorExpedientes.TipoAtributos.Foco, False, GetType(Boolean), False)
                        oTreeNodeFoco = Nothing

                        Exit For
                    End If
                Next

                ' With iIdDocumento > 0, the node found must also carry that document id,
                ' otherwise the next root is tried. With iIdDocumento <= 0, the first match is
                ' taken. For example, iIdDocumento = 0 with type Expediente paints the file node
                ' itself and skips the child search.
                For i = 0 To m_frm.TreeViewDocs.Nodes.Count - 1
                    oTreeNodeExpediente = BuscarNodoPorAtributo(m_frm.TreeViewDocs.Nodes(i), UcExploradorExpedientes.TipoAtributos.IdExpediente, iIdExpediente)
                    If oTreeNodeExpediente IsNot Nothing Then
                        'encontrado el expediente, buscamos el documento
                        If iIdDocumento > 0 Then
                            ' The document id is read from the node the search returned, not from
                            ' the root at index i.
                            If ObtenerValorAtributoEnNodo(oTreeNodeExpediente, UcExploradorExpedientes.TipoAtributos.IdDocumento) = iIdDocumento Then
                                oTreeNodeDocumento = oTreeNodeExpediente
                                ' When the requested type is the document itself, that node is
                                ' painted and then cleared, so the child search below is skipped.
                                If iTipoNodoInformacion = UcExploradorExpedientes.TipoNodo.Documento Then
                                    PintarNodoDeSolapaActual(oTreeNodeDocumento)
                                    oTreeNodeDocumento = Nothing
                                End If
                                Exit For
                            End If
                        Else
                            ' A document id of 0 or below means only the file is wanted. Unless
                            ' the requested type is Expediente, its children are still searched
                            ' below.
                            oTreeNodeDocumento = oTreeNodeExpediente
                            'solo buscamos expedientes, salimos
                            If iTipoNodoInformacion = UcExploradorExpedientes.TipoNodo.Expediente Then
                                PintarNodoDeSolapaActual(oTreeNodeDocumento)
                                oTreeNodeDocumento = Nothing
                            End If
                            Exit For
                        End If
                    End If
                Next

                'si hemos encontrado ek expediente
                If Not oTreeNodeDocumento Is Nothing Then

                    ' As in mode 0, information is loaded before the child scan so that nodes it
                    ' adds can be matched.
                    If oTreeNodeDocumento IsNot Nothing Then DescargaInfoDocSiNecesario(oTreeNodeDocumento)

                    'localizamos el nodo documentoentre sus hijos
                    For i = 0 To oTreeNodeDocumento.Nodes.Count - 1
                        'buscamos el nodo entre sus hijos

                        oTreeNodeFoco = BuscarNodoPorAtributo(oTreeNodeDocumento.Nodes(i), UcExploradorExpedientes.TipoAtributos.TipoNodo, iTipoNodoInformacion)

                        If oTreeNodeFoco IsNot Nothing Then
                            'encontrado salimos del bucle
                            Exit For
                        End If
                    Next

                    'si lo encontramos
                    If Not oTreeNodeFoco Is Nothing Then
                        PintarNodoDeSolapaActual(oTreeNodeFoco)
                    End If

                    If m_frm.TreeViewDocs.SelectedNode IsNot Nothing AndAlso Not m_frm.TreeViewDocs.SelectedNode.IsExpanded Then
                        m_frm.TreeViewDocs.SelectedNode.Expand()
                    End If

                    ' When no node was kept, this line is skipped and the Finally block ends the
                    ' update instead.
                    m_frm.TreeViewDocs.EndUpdate()
                End If
            End If

        Catch exLog As LogSavedException
            ' Errors already logged pass through unchanged. Any other error is logged remotely
            ' once and replaced by a bare LogSavedException, so callers handle a single type.
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            'siempre que saMOS del proceso nos aseguramos de que tenemos el comportamiento del treeView
            'activado
            m_frm.TreeView.EndUpdate()
            ' Both trees are ended whatever the mode, since the Try can be left from either
            ' branch.
            m_frm.TreeViewDocs.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Removes a file's node from TreeView. Only the subtree of the first root is searched. With no
    ''' roots, or no node carrying the id, the tree is left as it is.
    ''' </summary>
    Friend Sub EliminaExpedienteEnExploradorDeExpedientes(ByVal iIdExpediente As Integer)
        Dim oTreeNodeExpediente As TreeNode

        Try
            m_frm.TreeView.BeginUpdate()

            If m_frm.TreeView.Nodes.Count > 0 Then
                ' The search starts at Nodes(0) only, so files under later roots are not reached
                ' by this call.
                oTreeNodeExpediente = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(0), UcExploradorExpedientes.TipoAtributos.IdExpediente, iIdExpediente)

                If Not oTreeNodeExpediente Is Nothing Then
                    m_frm.TreeView.Nodes.Remove(oTreeNodeExpediente)
                End If
            End If

            m_frm.TreeView.EndUpdate()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            'siempre que saMOS del proceso nos aseguramos de que tenemos el comportamiento del treeView
            'activado
            m_frm.TreeView.EndUpdate()
        End Try
    End Sub

    Friend Sub EliminaDocumentoEnExploradorDeExpedientes(ByVal sCodExp As String, _
                                                         ByVal iIdDocumento As Integer)
        Dim oTreeNodeDocumento As TreeNode

        Try
            m_frm.TreeView.BeginUpdate()

            If m_frm.TreeView.Nodes.Count > 0 Then
                ' The document key is the file code and the document id joined by a comma. For
                ' example, sCodExp "A1" with iIdDocumento 7 looks for DocumentoCodigo "A1,7",
                ' which must match the stored attribute exactly.
                oTreeNodeDocumento = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(0), UcExploradorExpedientes.TipoAtributos.DocumentoCodigo, sCodExp & "," & iIdDocumento)

                If Not oTreeNodeDocumento Is Nothing Then
                    m_frm.TreeView.Nodes.Remove(oTreeNodeDocumento)
                End If
            End If

            m_frm.TreeView.EndUpdate()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            'siempre que saMOS del proceso nos aseguramos de que tenemos el comportamiento del treeView
            'activado
            m_frm.TreeView.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the active tree. In mode 0 under TORNERA it rebuilds every file root from the
    ''' server. Outside TORNERA it keeps the roots, empties them, and searches them again. In mode 1
    ''' it rebuilds TreeViewDocs from documents filtered by workflow state, delegation, date and
    ''' user. Other mode values do nothing. Errors follow the same log-then-LogSavedException
    ''' pattern.
    ''' </summary>
    Friend Sub Refrescar()
        Dim oExp As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
        Dim iEstDoc As Integer
        Dim oEstDoc As New EstructuraDocumental()
        Dim dtsEstDoc As New DataSet
        Dim oAdminSeguridad As AdminSeguridad
        Dim oTreeNodeExpediente As TreeNode
        Dim i As Integer
        Dim arIdDelegacion() As Integer
        Dim arEstadosDoc() As EstadosWorkflow
        Dim dFechaDoc As Object
        Dim iIdUser As Integer
        Dim sExpCod As String
        Dim dFechaDo As Date
        Dim bAplicaModifOrden As Boolean
        Dim oConfigTextoCodEx As CacheBDCliente

        Try

            ' Any Modo other than 0 or 1 falls through both branches and leaves the trees
            ' untouched.
            If m_frm.Modo = 0 Then

                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    m_frm.TreeView.BeginUpdate()
                    'ahora rehacer el explorador
                    m_frm.TreeView.Nodes.Clear()
                    'insertamos nuevo expediente
                    InsertaExpedienteEnTreeView(-1, _
                                                ResourcesPool.GetString("TextNuevoExpediente"), "")

                    ' The start date is the picker value when it is checked, otherwise a fixed
                    ' literal converted to Date at run time.
                    If m_frm.WinDateTimePickerFechaEntradaI.Checked = True Then
                        dFechaDo = m_frm.WinDateTimePickerFechaEntradaI.Value
                    Else
                        dFechaDo = "01/01/2004"
                    End If

                    ' bAplicaModifOrden becomes True when the cached attribute equals 0 or when
                    ' reading it throws. For any other value, such as 1, it keeps its default of
                    ' False.
                    oConfigTextoCodEx = New CacheBDCliente
                    Try
                        If oConfigTextoCodEx.DameValorDeAtributo("ExploraradorTortafenOrden") = 0 Then
                            bAplicaModifOrden = True
                        End If

                    Catch ex As Exception
                        bAplicaModifOrden = True
                    End Try

                    ' aplicamos el cambio en el orden del WebService solo si lo pide
                    dtsEstDoc = oExp.DameExpedientesParaExplorador(dFechaDo, "", "", bAplicaModifOrden)

                    ' Called once before the row loop, ahead of the per-row
                    ' DameTextoAcompañaCodigoExpediente calls that build each node's accompanying
                    ' text.
                    DameConfiguracionTextoAcompañaCodigoExpediente()

                    'cargamos todos los expedientes nuevos
                    For i = 0 To dtsEstDoc.Tables(0).Rows.Count - 1
                        ' Rows with an id above 0 also pass the study code, while others pass an
                        ' empty one. DataRow lookup by column name ignores case here, so
                        ' id_Expediente and id_expediente name the same column.
                        If dtsEstDoc.Tables(0).Rows(i).Item("id_Expediente") > 0 Then
                            InsertaExpedienteEnTreeView(dtsEstDoc.Tables(0).Rows(i).Item("id_expediente"), _
                                                  dtsEstDoc.Tables(0).Rows(i).Item("expediente_codigo").ToString, _
                                                  dtsEstDoc.Tables(0).Rows(i).Item("expediente_codigo_estudio").ToString, _
                                                  DameTextoAcompañaCodigoExpediente(dtsEstDoc.Tables(0).Rows(i)))
                        Else
                            InsertaExpedienteEnTreeView(dtsEstDoc.Tables(0).Rows(i).Item("id_expediente"), _
                                                          dtsEstDoc.Tables(0).Rows(i).Item("expediente_codigo").ToString, "", DameTextoAcompañaCodigoExpediente(dtsEstDoc.Tables(0).Rows(i)))
                        End If

                    Next

                    If m_frm.TreeView.Nodes.Count > 0 Then

                        ' The placeholder root inserted above is recognised by its code matching
                        ' the TextNuevoExpediente resource. For example, a placeholder plus three
                        ' files selects Nodes(1). A tree holding only the placeholder gets no
                        ' selection and no download.
                        If ObtenerValorAtributoEnNodo(m_frm.TreeView.Nodes(0), UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo) = ResourcesPool.GetString("TextNuevoExpediente") Then
                            If m_frm.TreeView.Nodes.Count > 1 Then
                                m_frm.TreeView.SelectedNode = m_frm.TreeView.Nodes(1)
                                DescargaDocSiNecesario(m_frm.TreeView.SelectedNode, True)
                            End If
                        Else
                            m_frm.TreeView.SelectedNode = m_frm.TreeView.Nodes(0)

                            DescargaDocSiNecesario(m_frm.TreeView.SelectedNode, True)
                        End If

                        ' The trimmed filter text is passed here, while the non-TORNERA branch
                        ' passes it uppercased with a different last flag.
                        BuscarExpediente(m_frm.WinTextBoxCodExp.Text.Trim, True, False)

                        m_frm.TreeView.EndUpdate()
                    End If

                Else
                    m_frm.TreeView.BeginUpdate()

                    ' Outside TORNERA the root file nodes are kept. Each one is
                    ' marked as not downloaded and emptied of its children, and
                    ' BuscarExpediente below is then called for the filter code.
                    For i = 0 To m_frm.TreeView.Nodes.Count - 1

                        'desmarcamos todos los nodos como descargados 
                        AsignarAtributoANodo(m_frm.TreeView.Nodes(i), "Descargado", UcExploradorExpedientes.TipoAtributos.DocumentoDescargado, False, GetType(Boolean), False)

                        ' Children are removed from the last index down, so each removal does not
                        ' shift the indexes still to be visited.
                        For iEstDoc = m_frm.TreeView.Nodes(i).Nodes.Count - 1 To 0 Step -1
                            m_frm.TreeView.Nodes(i).Nodes(iEstDoc).Remove()
                        Next
                    Next

                    'obtenemos el codigo expediente para ltro poste´rior
                    sExpCod = m_frm.WinTextBoxCodExp.Text.ToUpper
                    ' With an empty filter, the selected node's code is used as stored, without
                    ' the uppercasing applied to the typed text.
                    If sExpCod.Trim = "" Then
                        'obtenemos el expediente del nodo seleccionado
                        sExpCod = ObtenerValorAtributoEnNodo(m_frm.TreeView.SelectedNode, UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo)
                    End If
                    ' When neither the filter nor the selected node yields a code, the emptied
                    ' roots are left without children.
                    If sExpCod <> "" Then BuscarExpediente(sExpCod, True, True)
                    m_frm.TreeView.EndUpdate()
                End If


                ' Refresh forces an immediate repaint of the rebuilt tree.
                m_frm.TreeView.Refresh()
            ElseIf m_frm.Modo = 1 Then

                ' Refreshing the form right after Clear paints the empty list before the server
                ' query below runs.
                m_frm.TreeViewDocs.Nodes.Clear()
                m_frm.Refresh()

                ' The query takes an array of delegation ids, here holding only the current user's
                ' delegation.
                ReDim arIdDelegacion(0)

                arIdDelegacion(0) = EstadoDeUsuario.CodigoDelegacion

                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then

                    ' Outside TORNERA only documents pending visa are listed. The
                    ' date filter is Nothing when the picker is unchecked, and the user filter
                    ' is 0 when no visa reviewer is selected.
                    ReDim arEstadosDoc(0)

                    arEstadosDoc(0) = EstadosWorkflow.PendienteDeRevisar

                    dFechaDoc = Nothing
                    If m_frm.WinDateTimePickerFechaEntradaI.Checked Then dFechaDoc = m_frm.WinDateTimePickerFechaEntradaI.Value

                    iIdUser = 0
                    ' SelectedValue is converted to Integer by late binding. When nothing is
                    ' selected, the user filter stays 0.
                    If Not m_frm.cboVisadores.SelectedValue Is Nothing Then iIdUser = m_frm.cboVisadores.SelectedValue

                    oEstDoc = New EstructuraDocumental()
                    dtsEstDoc = oEstDoc.DameDocumentosEstadosPesoCacheParaExplorador(dFechaDoc, arIdDelegacion, arEstadosDoc, iIdUser)

                    ' After loading, the first root is given its documents and information and the
                    ' tree takes keyboard focus. An empty result leaves focus where it was.
                    InsertaNuevosDocumentosGestionVisadoEnTreeView(dtsEstDoc.Tables(0))

                    If m_frm.TreeViewDocs.Nodes.Count > 0 Then
                        DescargaDocGestionVisadoSiNecesario(m_frm.TreeViewDocs.Nodes(0))
                        DescargaInfoDocSiNecesario(m_frm.TreeViewDocs.Nodes(0))
                        m_frm.TreeViewDocs.Focus()
                    End If
                Else
                    ' Under TORNERA two workflow states are listed, from the picker
                    ' date, or 1 January 2004, up to now, with the user filter always 0.
                    ReDim arEstadosDoc(1)

                    ' Unlike the other branch, this query gets Now as an upper date bound and the
                    ' delegation code directly instead of the array.
                    arEstadosDoc(0) = EstadosWorkflow.Tramitado
                    arEstadosDoc(1) = EstadosWorkflow.PendienteDeRevisar


                    dFechaDoc = Nothing
                    If m_frm.WinDateTimePickerFechaEntradaI.Checked Then
                        dFechaDoc = m_frm.WinDateTimePickerFechaEntradaI.Value
                    Else
                        dFechaDoc = CDate("01/01/2004")
                    End If

                    iIdUser = 0


                    oEstDoc = New EstructuraDocumental()
                    ' The picker value or the fixed literal is the lower bound and Now the upper
                    ' bound, with the user filter fixed at 0.
                    dtsEstDoc = oEstDoc.DameDocumentosEstadosPesoCache(dFechaDoc, Now, EstadoDeUsuario.CodigoDelegacion, arEstadosDoc, True, iIdUser)
                    InsertaNuevosDocumentosGestionVisadoEnTreeView(dtsEstDoc.Tables(0))

                    If m_frm.TreeViewDocs.Nodes.Count > 0 Then
                        DescargaDocGestionVisadoSiNecesario(m_frm.TreeViewDocs.Nodes(0))
                        DescargaInfoDocSiNecesario(m_frm.TreeViewDocs.Nodes(0))
                        m_frm.TreeViewDocs.Focus()
                    End If

                End If

                m_frm.TreeViewDocs.Refresh()

            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            'siempre que saMOS del proceso nos aseguramos de que tenemos el comportamiento del treeView
            'activado
            m_frm.TreeView.EndUpdate()
            'siempre nos aseguramosque se liberan los componentes de servidor 
            oEstDoc = Nothing
            ' Setting these locals to Nothing only drops this method's references to the server
            ' components.
            oExp = Nothing
            oConfigTextoCodEx = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' RaiseEvent runs the FormShow handlers synchronously, so any exception they throw is caught
    ''' here and shown instead of reaching the caller.
    ''' </summary>
    Private Sub MostrarFormulario(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
        Try
            RaiseEvent FormShow(frm, bTieneHijos)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Funciones Inserción de Documentos en el componente de expedientes"


#Region "Insertar documentos enExpediente"
    ''' <summary>
    ''' Inserta un grupo Documentos dentro de otro Expediente
    ''' </summary>
    Private Function InsertaDocumentosEnExpediente(ByVal oTreeNodeExp As TreeNode, _
                                                   ByVal iIdExpediente As Integer, _
                                                   ByVal sCodExp As String, _
                                                   ByVal sCodExpArchivo As String, _
                                                   ByVal dTableDocumentos As DataTable, _
                                                   ByVal dTableDirecciones As DataTable _
                                                  ) As TreeNode
        ' Always adds a new structure node under the file node, without checking for an existing
        ' one, and then tags it with type, file id, code and archive code. Documents are inserted
        ' and the node is marked downloaded only when a table is given. With Nothing, the
        ' structure node stays empty and is not marked downloaded.
        Try
            Dim oTreeNode As TreeNode

            ' The new node takes the menu label colour, the same as the structure node built in
            ' InsertaDocumentoEnExpediente.
            oTreeNode = oTreeNodeExp.Nodes.Add(ResourcesPool.GetString("TextEstructuraDocumental"))
            oTreeNode.ForeColor = m_oColorLabelsMenu

            AsignarAtributoANodo(oTreeNode, "TipoDeNodo", UcExploradorExpedientes.TipoAtributos.TipoNodo, False, GetType(UcExploradorExpedientes.TipoNodo), UcExploradorExpedientes.TipoNodo.EstructuraDocumental)
            AsignarAtributoANodo(oTreeNode, "IdExpediente", UcExploradorExpedientes.TipoAtributos.IdExpediente, False, GetType(Integer), iIdExpediente)
            AsignarAtributoANodo(oTreeNode, "ExpedienteCodigo", UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo, False, GetType(String), sCodExp)
            AsignarAtributoANodo(oTreeNode, "ExpedienteCodigoArchivo", UcExploradorExpedientes.TipoAtributos.ExpedienteCodigoArchivo, False, GetType(String), sCodExpArchivo)
            PonIconoSegunNodo(oTreeNode)

            ' dTableDirecciones is not used here; only the documents table fills the node.
            If dTableDocumentos IsNot Nothing Then
                InsertarDocumentosEnNodo(sCodExp, dTableDocumentos, oTreeNode)
                AsignarAtributoANodo(oTreeNode, "Descargado", UcExploradorExpedientes.TipoAtributos.DocumentoDescargado, False, GetType(Boolean), True)
            End If

            oTreeNode.Expand()

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

        ' Returns the file node that was passed in, not the structure node just added.
        Return oTreeNodeExp
    End Function


#End Region

#Region "Insertar Un documento en un expediente"

    ''' <summary>
    ''' Inserts a single document under the file's structure node, reusing an existing structure
    ''' node or creating one if none is found. It then loads the document's information and marks
    ''' the document node downloaded. The new document node is returned.
    ''' </summary>
    Private Function InsertaDocumentoEnExpediente(ByVal oTreeNodeExp As TreeNode, _
                                                  ByVal iIdExpediente As Integer, _
                                                  ByVal sCodExp As String, _
                                                  ByVal dSetDocumentos As DataSet _
                                                  ) As TreeNode

        Dim oTreeNodeDoc As TreeNode
        Dim oTreeNodeDocPadre As TreeNode

        Try
            If dSetDocumentos IsNot Nothing Then

                ' Searching by node type first keeps repeated single inserts under one structure
                ' node instead of adding a new one each time.
                oTreeNodeDocPadre = BuscarNodoPorAtributo(oTreeNodeExp, UcExploradorExpedientes.TipoAtributos.TipoNodo, UcExploradorExpedientes.TipoNodo.EstructuraDocumental)

                If oTreeNodeDocPadre Is Nothing Then
                    oTreeNodeDocPadre = oTreeNodeExp.Nodes.Add(ResourcesPool.GetString("TextEstructuraDocumental"))
                    oTreeNodeDocPadre.ForeColor = m_oColorLabelsMenu

                    AsignarAtributoANodo(oTreeNodeDocPadre, "TipoDeNodo", UcExploradorExpedientes.TipoAtributos.TipoNodo, False, GetType(UcExploradorExpedientes.TipoNodo), UcExploradorExpedientes.TipoNodo.EstructuraDocumental)
                    AsignarAtributoANodo(oTreeNodeDocPadre, "IdExpediente", UcExploradorExpedientes.TipoAtributos.IdExpediente, False, GetType(Integer), iIdExpediente)
                    AsignarAtributoANodo(oTreeNodeDocPadre, "ExpedienteCodigo", UcExploradorExpedientes.TipoAtributos.ExpedienteCodigo, False, GetType(Boolean), sCodExp)
                    PonIconoSegunNodo(oTreeNodeDocPadre)
                End If

                ' The downloaded flag is set on the document node after its information is loaded,
                ' not on the structure node as InsertaDocumentosEnExpediente does.
                oTreeNodeDoc = InsertarDocumentoEnNodo(sCodExp, dSetDocumentos, oTreeNodeDocPadre)
                DescargaInfoDocSiNecesario(oTreeNodeDoc)
                AsignarAtributoANodo(oTreeNodeDoc, "Descargado", UcExploradorExpedientes.TipoAtributos.DocumentoDescargado, False, GetType(Boolean), True)

            End If

            ' When dSetDocumentos is Nothing, nothing is inserted and oTreeNodeDoc is returned
            ' unassigned, so the caller receives Nothing.
            Return oTreeNodeDoc
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

#End Region

#End Region

#End Region

#End Region

End Class
