' Sets up and keeps current the case explorer's two tree views. InicializarControl loads cached
' lookup tables, styles the form, sets icons and tooltips by explorer type and TORNERA, chooses
' the starting entry-date filter, loads the visador list, and seeds the tree with a "new case"
' entry when the rules allow it. The code text box runs a case search when a given key is pressed.
' The three Actualiza methods share one sequence in GestionVisado mode: find the case root by its
' id attribute, clear the old focus marker, insert or rebuild the case or document, collapse the
' other roots, then select, highlight and mark the new focus node. In any other mode they pass the
' work to FocalizaNodoDeDocumentoEnExploradorDeExpedientes. Unexpected errors are logged remotely
' once and rethrown as LogSavedException, which every method rethrows unchanged.
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms.ColoresDeUsuario
Imports Gui.Forms
Imports Generic.ServiceComponents.Utilities
Imports Generic.Resources
Imports System.Data.SqlClient
Imports System.Resources
Imports SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes
Imports SolteVan.EvlaRex
Imports s = SolteVan.EvlaRex.InformesEImpresion
Imports c = SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades
Imports System.Windows.Forms
Imports Gui

Partial Public Class UcExploradorExpedientesCode


    ''' <summary>
    ''' Prepares the control for use. Appearance, tooltips, the date filter, the visador list and
    ''' the first tree entries all come from here, and the mode is set to GestionVisado before
    ''' ControlesSegunModo applies it. Any failure is logged remotely and raised as
    ''' LogSavedException.
    ''' </summary>
    Friend Sub InicializarControl()
        Dim oExpediente As New c.Expediente()
        Dim oEstructuraDocumental As New c.EstructuraDocumental()
        Dim dSet As New DataSet
        Dim oBoton As New WinImageButton
        Try
            ' A new DataSet and cache are created on every call, so calling this again replaces
            ' the lookup tables loaded before. Both named tables go into the same m_dSetTipos.
            m_dSetTipos = New DataSet
            m_oCache = New CacheBDCliente
            m_oCache.DameTabla(m_dSetTipos, "DATOS_ENTIDADES_COLEGIOS_DELEGACIONES")
            m_oCache.DameTabla(m_dSetTipos, "TIPOS_Grupos_documentales_Documentacion")

            ' The custom format shows the entry date as two-digit day, month and year.
            m_frm.WinDateTimePickerFechaEntradaI.Format = DateTimePickerFormat.Custom
            m_frm.WinDateTimePickerFechaEntradaI.CustomFormat = "dd/MM/yy"

            ' Colours are given as "R,G,B" strings and turned into colours by ColorStringToRGB.
            m_frm.BackColor = ColorStringToRGB("219,233,242")
            m_frm.TreeView.BackColor = ColorStringToRGB("248,251,252")

            m_frm.LabelTitulo.ForeColor = ColorStringToRGB(ColorMenuContextualLabel)
            m_oColorLabelsMenu = ColorStringToRGB("73,98,122")
            m_oColorLabelsMenu = ColorStringToRGB("73,98,130")


            ' The title label and title panel share one colour: the left-panel colour shifted by
            ' FICHERO_INDEX through SumaColor.
            m_frm.LabelTitulo.BackColor = SumaColor(ColorStringToRGB(ColorPanelIzquierda), FICHERO_INDEX)
            m_frm.PanelTitulo.BackColor = SumaColor(ColorStringToRGB(ColorPanelIzquierda), FICHERO_INDEX)

            ' Every border and separator panel uses the same rounded-panel border colour.
            m_frm.PanelLineaDerecha.BackColor = ColorStringToRGB(ColorPanelRedondoBorde)
            m_frm.PanelLineaDerechaTitulo.BackColor = ColorStringToRGB(ColorPanelRedondoBorde)
            m_frm.PanelLineaIzquierda.BackColor = ColorStringToRGB(ColorPanelRedondoBorde)
            m_frm.PanelLineaIzquierdaTitulo.BackColor = ColorStringToRGB(ColorPanelRedondoBorde)
            m_frm.PanelSeparadorInferior.BackColor = ColorStringToRGB(ColorPanelRedondoBorde)
            m_frm.PanelSeparadorSuperior.BackColor = ColorStringToRGB(ColorPanelRedondoBorde)
            m_frm.PanelSeparadorSuperiorInicial.BackColor = ColorStringToRGB(ColorPanelRedondoBorde)

            ' Both trees get identical settings: no sorting, a backslash separator and empty id
            ' and parent-id columns.
            m_frm.TreeView.Sorted = False
            m_frm.TreeView.Separator = "\"
            m_frm.TreeView.IdColumn = ""
            m_frm.TreeView.ParentIdColumn = ""

            m_frm.TreeViewDocs.Sorted = False
            m_frm.TreeViewDocs.Separator = "\"
            m_frm.TreeViewDocs.IdColumn = ""
            m_frm.TreeViewDocs.ParentIdColumn = ""

            ' Both trees use the same 8-point Tahoma font.
            m_frm.TreeView.Font = New Drawing.Font("tahoma", 8)
            m_frm.TreeViewDocs.Font = New Drawing.Font("tahoma", 8)


            ' The code box is emptied and repainted at once, so no earlier search text stays
            ' visible.
            m_frm.WinTextBoxCodExp.Text = ""
            m_frm.WinTextBoxCodExp.Refresh()


            ' The image list is only built and assigned while the tree has none. Both trees then
            ' share m_frm.ImageListIconos.
            If m_frm.TreeView.NodeImages Is Nothing Then
                InicializarImageList()
                m_frm.TreeView.NodeImages = m_frm.ImageListIconos
            End If
            ' With TORNERA the new-document picture is hidden, though its tooltip is
            ' still set below.
            If TORNERA Then m_frm.WinPictureNuevoDoc.Visible = False

            If m_frm.TreeViewDocs.NodeImages Is Nothing Then
                InicializarImageList()
                m_frm.TreeViewDocs.NodeImages = m_frm.ImageListIconos
            End If

            'Fijamos los iconos de las imágenes
            m_frm.ButtonClosePanelExp.ResourceKeyForImage = "ImageCloseTab"
            ' The close button takes its normal, pressed and hover images from resource keys.
            m_frm.ButtonClosePanelExp.ResourceKeyForImageDown = "ImageCloseTabDown"
            m_frm.ButtonClosePanelExp.ResourceKeyForImageOver = "ImageCloseTabOver"


            ' The close tooltip joins two resource strings with a space.
            m_frm.WinToolTip1.ChangeToolTipText(m_frm.ButtonClosePanelExp, ResourcesPool.GetString("TextCerrar") & " " & ResourcesPool.GetString("TextExploradorExpedientes"))

            ' A floating explorer shows the collapse image and an MDI explorer shows the expand
            ' image, using the same key for normal, pressed and hover states. Each type also gets
            ' its own tooltip.
            If m_frm.TipoExplorador = UcExploradorExpedientes.TiposExplorador.Flotante Then
                m_frm.ButtonShowPanelExpFlotante.ResourceKeyForImage = "ImageCollapseExplorador"
                m_frm.ButtonShowPanelExpFlotante.ResourceKeyForImageDown = "ImageCollapseExplorador"
                m_frm.ButtonShowPanelExpFlotante.ResourceKeyForImageOver = "ImageCollapseExplorador"
                m_frm.ButtonShowPanelExpFlotante.ResourceKeyForImageOver = "ImageCollapseExplorador"

                m_frm.WinToolTip1.ChangeToolTipText(m_frm.ButtonShowPanelExpFlotante, ResourcesPool.GetString("TextToolTipVerExploradorFlotante"))

            Else 'Explorador MDI
                m_frm.ButtonShowPanelExpFlotante.ResourceKeyForImage = "ImageExpandExplorador"
                m_frm.ButtonShowPanelExpFlotante.ResourceKeyForImageDown = "ImageExpandExplorador"
                m_frm.ButtonShowPanelExpFlotante.ResourceKeyForImageOver = "ImageExpandExplorador"
                m_frm.WinToolTip1.ChangeToolTipText(m_frm.ButtonShowPanelExpFlotante, ResourcesPool.GetString("TextToolTipVerExploradorMdi"))


            End If


            ' The column button uses one image for all three states.
            m_frm.buttonVerCampos.ResourceKeyForImage = "ImageBasicColumns"
            m_frm.buttonVerCampos.ResourceKeyForImageDown = "ImageBasicColumns"
            m_frm.buttonVerCampos.ResourceKeyForImageOver = "ImageBasicColumns"

            ' The same picture gets a different target-mode text depending on TORNERA.
            If Not TORNERA Then
                m_frm.WinToolTip1.ChangeToolTipText(m_frm.WinPictureNuevoDoc, "Ir a modo " & ResourcesPool.GetString("TextGestionVisado"))
            Else
                m_frm.WinToolTip1.ChangeToolTipText(m_frm.WinPictureNuevoDoc, "Ir a modo " & ResourcesPool.GetString("TextUltimosDocumentos"))
            End If

            m_frm.WinToolTip1.ChangeToolTipText(m_frm.WinPictureNuevoExp, "Ir a modo " & ResourcesPool.GetString("TextExploradorExpedientes"))

            ' Without TORNERA the clear picture's tooltip offers to restart the explorer. With
            ' TORNERA it offers to collapse the tree.
            If Not TORNERA Then
                m_frm.WinToolTip1.ChangeToolTipText(m_frm.WinPictureLimpiar, ResourcesPool.GetString("TextIniciarExplorador"))
            Else
                m_frm.WinToolTip1.ChangeToolTipText(m_frm.WinPictureLimpiar, ResourcesPool.GetString("TextContraerArbol"))

            End If
            m_frm.WinToolTip1.ChangeToolTipText(m_frm.WinPictureRefrescar, ResourcesPool.GetString("TextRefrescar"))
            m_frm.WinToolTip1.ChangeToolTipText(m_frm.buttonVerCampos, ResourcesPool.GetString("TextVerTodasLasColumnas"))
            m_frm.WinToolTip1.ChangeToolTipText(m_frm.WinPictureContraer, ResourcesPool.GetString("TextContraerArbol"))


            'Por defecto, ponemos la gestión de visado
            m_frm.Modo = UcExploradorExpedientes.TiposModo.GestionVisado


                ' Sets the lower bound of the entry-date filter. Without TORNERA, the appSetting
                ' PeriodoVisualizacionGestionVisado gives a number of days and is converted from
                ' its string at run time. If that key is missing or not numeric, the error reaches
                ' the outer handler.
                Dim iMesesAtras As Integer
                If Not TORNERA Then
                    m_frm.WinDateTimePickerFechaEntradaI.Value = Now.AddDays(-System.Configuration.ConfigurationSettings.AppSettings("PeriodoVisualizacionGestionVisado"))
                Else
                    Try
                        ' The attribute gives a number of months. Both a value of 0 and a failed
                        ' read or conversion fall back to 6, so the filter starts six months
                        ' before now. A value of 3 would start it three months back.
                        iMesesAtras = CType(SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("ExploraradorMesesAtrasFecha"), Integer)
                        If iMesesAtras = 0 Then iMesesAtras = 6 ' seis meses si no esta definido en el fichero config

                    Catch ex As Exception
                        iMesesAtras = 6 ' seis meses si no esta definido en el fichero config
                    End Try
                    m_frm.WinDateTimePickerFechaEntradaI.Value = Now.AddMonths(-iMesesAtras)
                End If

                ' iCodigoVisador stays 0 unless the visador combo has a selected value.
                Dim iCodigoVisador As Integer
                If Not TORNERA Then
                    ' The visador list is loaded from AdminSeguridad only the first time, while
                    ' m_dSetVisadores is Nothing. The list holds users with the Visado permission
                    ' in the current delegation. Later calls reuse the cached DataSet and do not
                    ' refill the combo.
                    If m_dSetVisadores Is Nothing Then
                        m_dSetVisadores = New DataSet
                        Dim ofSeguridad As New SolteVan.ComponentesDeServidor.Seguridad.AdminSeguridad
                        ' The returned table is copied before it is added to the DataSet.
                        m_dSetVisadores.Tables.Add(ofSeguridad.GetUsuariosConPermisos(SolteVan.EvlaRex.Seguridad.Permisos.Funcionalidades.Visado, EstadoDeUsuario.CodigoDelegacion).Copy)
                        CargaComboVisadores()
                    End If

                    If m_frm.cboVisadores.SelectedValue IsNot Nothing Then
                        iCodigoVisador = CType(m_frm.cboVisadores.SelectedValue, Integer)
                    End If
                End If

                ' Without TORNERA, the "new case" entry with id -1 is added only if three things
                ' hold: the current delegation differs from the CodDelegacionDigital setting
                ' (compared as numbers through CDbl), the user can edit that delegation, and the
                ' user holds the GestionYRegistroDeDocumentos permission.
                If Not TORNERA Then
                    If Not CDbl(System.Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital")) = EstadoDeUsuario.CodigoDelegacion Then
                        'Insertamos <<Nuevo Expediente>>, si tienes permisos de grabación para la delegación seleccionada
                        If PermisosUsuario.TienePermisosEdicionDelegacion(EstadoDeUsuario.CodigoDelegacion) Then

                            If PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestionYRegistroDeDocumentos) Then
                                InsertaExpedienteEnTreeView(-1, ResourcesPool.GetString("TextNuevoExpediente"), "")
                            End If


                        End If
                    End If
                Else

                    ' With TORNERA the entry needs no permission, and the tree is
                    ' refreshed straight away.
                    InsertaExpedienteEnTreeView(-1, ResourcesPool.GetString("TextNuevoExpediente"), "")
                    Refrescar()


                End If
                ' Runs last, so the controls match the GestionVisado mode set above and the
                ' entries inserted.
                ControlesSegunModo(m_frm.Modo)
            Catch ex As LogSavedException
                ' An exception that is already logged is passed on as it is, so it is not logged a
                ' second time.
                Throw ex
            Catch ex As Exception
                ' Any other exception is written to the remote log first, then replaced by
                ' LogSavedException so callers know it has been recorded.
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            Finally
                ' Only releases the two local references. No other state is reset if an error
                ' occurs.
                oEstructuraDocumental = Nothing
                oExpediente = Nothing
            End Try
    End Sub

    ''' <summary>
    ''' Starts a case search from the code box, but only when the pressed key's value equals
    ''' PLANO_INDEX; every other key is ignored. The text is trimmed and written back into the box
    ''' first.
    ''' </summary>
    Friend Sub WinTextBoxCodExp_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyValue = PLANO_INDEX Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                m_frm.WinTextBoxCodExp.Text = m_frm.WinTextBoxCodExp.Text.Trim

                ' Without TORNERA the box text is rewritten through
                ' ConstruyeWhereCodigoExpediente, and that rewritten text is what gets searched,
                ' with both flags True. With TORNERA the trimmed text is searched as typed, with
                ' the second flag False.
                If Not TORNERA Then
                    m_frm.WinTextBoxCodExp.Text = ConstruyeWhereCodigoExpediente(m_frm.WinTextBoxCodExp.Text)
                    BuscarExpediente(m_frm.WinTextBoxCodExp.Text, True, True)
                Else
                    BuscarExpediente(m_frm.WinTextBoxCodExp.Text, True, False)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The default cursor comes back even when the search throws.
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes one case in the explorer after it changes. In GestionVisado mode the case node is
    ''' found or inserted, its children are rebuilt from dSetExpediente, and the node is selected,
    ''' expanded and marked as the focus. In other modes the helper focuses the case with document
    ''' id 0 and node type Expediente.
    ''' </summary>
    Friend Sub ActualizaExpedienteEnExploradorDeExpedientes(ByVal iIdExpediente As Integer, ByVal sCodExp As String, ByVal sCodExpArchivo As String, ByVal dSetExpediente As DataSet)

        Dim oNodoEncontradoExp As TreeNode
        Dim i As Integer
        Dim oNodoOrigen As TreeNode
        Try
            If m_frm.Modo = UcExploradorExpedientes.TiposModo.GestionVisado Then
                ' BeginUpdate holds back repainting while nodes are cleared and rebuilt. The
                ' Finally block also calls EndUpdate, so the tree is released even when an error
                ' occurs.
                m_frm.TreeView.BeginUpdate()
                'Buscamos el nodo del expediente
                For i = 0 To m_frm.TreeView.Nodes.Count - 1
                    ' Each root's subtree is searched, and the loop stops at the first root
                    ' holding a node with this case id.
                    oNodoEncontradoExp = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), TipoAtributos.IdExpediente, iIdExpediente)
                    If oNodoEncontradoExp IsNot Nothing Then
                        Exit For
                    End If
                Next
                'Nos cargamos el foco que pudiese haber
                For i = 0 To m_frm.TreeView.Nodes.Count - 1
                    '(Buscamos el nodo de menor nivel que tenga el foco (el del último documento tratado)
                    oNodoOrigen = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), TipoAtributos.Foco, True)
                    ' Only the first focused node found is cleared: its back colour returns to the
                    ' tree's and its Foco attribute is set to False. Without this, the old and new
                    ' focus nodes would both appear highlighted.
                    If oNodoOrigen IsNot Nothing Then
                        oNodoOrigen.BackColor = m_frm.TreeView.BackColor
                        AsignarAtributoANodo(oNodoOrigen, "foco", TipoAtributos.Foco, False, GetType(Boolean), False)
                        Exit For
                    End If
                Next

                ' If no node has this id, InsertaExpedienteEnTreeView builds the case from the
                ' DataSet and returns the new node, which is then used for selection.
                If oNodoEncontradoExp Is Nothing Then
                    'Es la primenra vez que se inserta
                    oNodoEncontradoExp = InsertaExpedienteEnTreeView(iIdExpediente, sCodExp, sCodExpArchivo, dSetExpediente)
                Else
                    'El expediente ya  estaba insertad. Borramos todos sus hijos y los sustituimos por su información actualizada
                    oNodoEncontradoExp.Nodes.Clear()
                    ' Children are rebuilt only when the DataSet has a "documentos" table.
                    ' Otherwise the case node is left with no children after Clear. The
                    ' information text is added before the documents, and the "direcciones" table
                    ' is passed along with them.
                    If dSetExpediente IsNot Nothing AndAlso dSetExpediente.Tables("documentos") IsNot Nothing Then
                        AnadeTextoInformacionExpediente(oNodoEncontradoExp, iIdExpediente, dSetExpediente)

                        InsertaDocumentosEnExpediente(oNodoEncontradoExp, iIdExpediente, sCodExp, sCodExpArchivo, dSetExpediente.Tables("documentos"), dSetExpediente.Tables("direcciones"))
                    End If
                End If

                If oNodoEncontradoExp IsNot Nothing Then
                    'Cerramos el resto de expedientes del explorador (y sus hijos)
                    For i = 0 To m_frm.TreeView.Nodes.Count - 1
                        ' A root is collapsed when its subtree does not hold this case id.
                        oNodoOrigen = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), TipoAtributos.IdExpediente, iIdExpediente)
                        ' Every root whose subtree does not hold this case is collapsed, leaving
                        ' only the updated case open; with TORNERA nothing is collapsed.
                        If oNodoOrigen Is Nothing Then If Not TORNERA Then m_frm.TreeView.Nodes(i).Collapse()

                    Next

                    ' The selected node is shaded light grey and gets Foco True. That is the
                    ' marker the next update looks for and clears.
                    m_frm.TreeView.SelectedNode = oNodoEncontradoExp
                    m_frm.TreeView.SelectedNode.BackColor = Color.LightGray
                    AsignarAtributoANodo(oNodoEncontradoExp, "foco", TipoAtributos.Foco, False, GetType(Boolean), True)

                    'Nos aseguramos que se abra el nodo
                    If m_frm.TreeView.SelectedNode IsNot Nothing Then
                        If Not m_frm.TreeView.SelectedNode.IsExpanded Then

                            m_frm.TreeView.SelectedNode.Expand()
                        End If
                    End If

                End If
                m_frm.TreeView.EndUpdate()
            Else
                ' Outside GestionVisado mode the tree is not touched here. The case is focused by
                ' the helper instead.
                FocalizaNodoDeDocumentoEnExploradorDeExpedientes(iIdExpediente, 0, "", TipoNodo.Expediente)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.TreeView.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Works like ActualizaExpedienteEnExploradorDeExpedientes, with two differences: selection
    ''' goes to the case's first child rather than to the case node, and other modes focus the given
    ''' document with node type EstructuraDocumentalArchivos.
    ''' </summary>
    Friend Sub ActualizaEstructuraDocumentalEnExploradorDeExpedientes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodExp As String, ByVal sCodExpArchivo As String, ByVal dSetExpediente As DataSet)

        Dim oNodoEncontradoExp As TreeNode
        Dim oNodoActivo As TreeNode
        Dim i As Integer
        Dim oNodoOrigen As TreeNode
        Try
            If m_frm.Modo = UcExploradorExpedientes.TiposModo.GestionVisado Then
                m_frm.TreeView.BeginUpdate()
                'Buscamos el nodo del expediente
                For i = 0 To m_frm.TreeView.Nodes.Count - 1
                    oNodoEncontradoExp = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), TipoAtributos.IdExpediente, iIdExpediente)
                    If oNodoEncontradoExp IsNot Nothing Then
                        Exit For
                    End If
                Next
                'Nos cargamos el foco que pudiese haber
                For i = 0 To m_frm.TreeView.Nodes.Count - 1
                    'Buscamos el nodo de menor nivel que tenga el foco (el del último documento tratado)
                    oNodoOrigen = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), TipoAtributos.Foco, True)
                    If oNodoOrigen IsNot Nothing Then
                        oNodoOrigen.BackColor = m_frm.TreeView.BackColor
                        AsignarAtributoANodo(oNodoOrigen, "foco", TipoAtributos.Foco, False, GetType(Boolean), False)
                        Exit For
                    End If
                Next

                ' Both branches make the same call, so a case id of zero or less (a document not
                ' yet filed) is inserted the same way as a positive one.
                If oNodoEncontradoExp Is Nothing Then
                    'Es la primenra vez que se inserta
                    If iIdExpediente > 0 Then
                        oNodoEncontradoExp = InsertaExpedienteEnTreeView(iIdExpediente, sCodExp, sCodExpArchivo, dSetExpediente)
                    Else
                        'Es un documento sin presentar
                        oNodoEncontradoExp = InsertaExpedienteEnTreeView(iIdExpediente, sCodExp, sCodExpArchivo, dSetExpediente)
                    End If
                Else
                    'El expediente ya  estaba insertad. Borramos todos sus hijos y los sustituimos por su información actualizada
                    oNodoEncontradoExp.Nodes.Clear()
                    ' As in the case update, the children are only rebuilt when the "documentos"
                    ' table is present.
                    If dSetExpediente IsNot Nothing AndAlso dSetExpediente.Tables("documentos") IsNot Nothing Then
                        AnadeTextoInformacionExpediente(oNodoEncontradoExp, iIdExpediente, dSetExpediente)

                        InsertaDocumentosEnExpediente(oNodoEncontradoExp, iIdExpediente, sCodExp, sCodExpArchivo, dSetExpediente.Tables("documentos"), dSetExpediente.Tables("direcciones"))
                    End If
                End If

                If oNodoEncontradoExp IsNot Nothing Then
                    'Cerramos el resto de expedientes del explorador (y sus hijos)
                    For i = 0 To m_frm.TreeView.Nodes.Count - 1
                        oNodoOrigen = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), TipoAtributos.IdExpediente, iIdExpediente)
                        ' A root is collapsed unless TORNERA is set or its subtree holds this case
                        ' id.
                        If oNodoOrigen Is Nothing Then If Not TORNERA Then m_frm.TreeView.Nodes(i).Collapse()

                    Next

                    'Buscamos el primer documento del expdiente actualizado
                    If oNodoEncontradoExp.Nodes.Count > 0 Then
                        ' If the rebuilt case has children, its first child (index 0) takes the
                        ' selection and the focus marker.
                        oNodoActivo = oNodoEncontradoExp.Nodes(0)
                    Else
                        oNodoActivo = oNodoEncontradoExp
                    End If
                    ' oNodoActivo is the case's first child, or the case node itself when it has
                    ' no children.
                    m_frm.TreeView.SelectedNode = oNodoActivo
                    m_frm.TreeView.SelectedNode.BackColor = Color.LightGray
                    AsignarAtributoANodo(oNodoActivo, "foco", TipoAtributos.Foco, False, GetType(Boolean), True)

                    If m_frm.TreeView.SelectedNode IsNot Nothing Then
                        ' The selected node is expanded only if it is not open already.
                        If Not m_frm.TreeView.SelectedNode.IsExpanded Then m_frm.TreeView.SelectedNode.Expand()
                    End If

                End If
                m_frm.TreeView.EndUpdate()
            Else
                ' Outside GestionVisado mode the helper is given the document id together with the
                ' EstructuraDocumentalArchivos node type.
                FocalizaNodoDeDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, "", TipoNodo.EstructuraDocumentalArchivos)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.TreeView.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes or adds one document node under its case. In GestionVisado mode the document is
    ''' looked up inside the case's first EstructuraDocumental child. It is updated in place if
    ''' found, and inserted under that child if not, when the "documento" table exists. The document
    ''' node is then selected and marked as the focus. In other modes the helper focuses it with
    ''' node type Documento.
    ''' </summary>
    Friend Sub ActualizaDocumentoEnExploradorDeExpedientes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodExp As String, ByVal sCodExpArchivo As String, ByVal dSetDocumento As DataSet)

        Dim oNodoEncontradoExp As TreeNode
        Dim oNodoEncontradoDoc As TreeNode
        Dim oNodoEncontradoTipo As TreeNode
        Dim i As Integer
        Dim j As Integer
        Dim oNodoOrigen As TreeNode
        Try
            If m_frm.Modo = UcExploradorExpedientes.TiposModo.GestionVisado Then
                m_frm.TreeView.BeginUpdate()
                'Buscamos el nodo del expediente
                For i = 0 To m_frm.TreeView.Nodes.Count - 1
                    oNodoEncontradoExp = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), TipoAtributos.IdExpediente, iIdExpediente)
                    If oNodoEncontradoExp IsNot Nothing Then
                        Exit For
                    End If
                Next
                'Nos cargamos el foco que pudiese haber
                For i = 0 To m_frm.TreeView.Nodes.Count - 1
                    'Buscamos el nodo de menor nivel que tenga el foco (el del último documento tratado)
                    oNodoOrigen = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), TipoAtributos.Foco, True)
                    If oNodoOrigen IsNot Nothing Then
                        oNodoOrigen.BackColor = m_frm.TreeView.BackColor
                        AsignarAtributoANodo(oNodoOrigen, "foco", TipoAtributos.Foco, False, GetType(Boolean), False)
                        Exit For
                    End If
                Next

                ' When the case is missing, it is inserted without a DataSet. The document then
                ' goes straight under the case node rather than under a structure node.
                If oNodoEncontradoExp Is Nothing Then
                    'Es la primenra vez que se inserta
                    '#Realmente nunca debería pasar por aquí , pq a nivel de documento, para que salga ha debido estar insertado el expediente
                    oNodoEncontradoExp = InsertaExpedienteEnTreeView(iIdExpediente, sCodExp, sCodExpArchivo)
                    If dSetDocumento IsNot Nothing AndAlso dSetDocumento.Tables("documento") IsNot Nothing Then

                        oNodoEncontradoDoc = InsertaDocumentoEnExpediente(oNodoEncontradoExp, iIdExpediente, sCodExp, dSetDocumento)

                    End If
                Else
                    'El expediente ya  estaba insertado.
                    For j = 0 To oNodoEncontradoExp.Nodes.Count - 1
                        'Buscamos el documento dentro del expdiente
                        If ObtenerValorAtributoEnNodo(oNodoEncontradoExp.Nodes(j), TipoAtributos.TipoNodo) = TipoNodo.EstructuraDocumental Then
                            ' Only the first child of type EstructuraDocumental is examined; the
                            ' Exit For after its inner loop stops the search there.
                            oNodoEncontradoTipo = oNodoEncontradoExp.Nodes(j)
                            For i = 0 To oNodoEncontradoTipo.Nodes.Count - 1
                                ' When a child of type Documento is met, the whole structure
                                ' node's subtree is searched for the document id. On a match the
                                ' node's data is updated from dSetDocumento and the inner loop
                                ' ends.
                                If ObtenerValorAtributoEnNodo(oNodoEncontradoTipo.Nodes(i), TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                                    oNodoEncontradoDoc = BuscarNodoPorAtributo(oNodoEncontradoExp.Nodes(j), TipoAtributos.IdDocumento, iIdDocumento)
                                    If oNodoEncontradoDoc IsNot Nothing Then
                                        ActualizaDatosDeDocumentoEnExpediente(oNodoEncontradoDoc, sCodExp, dSetDocumento)
                                        Exit For
                                    End If
                                End If

                            Next
                            Exit For
                        End If
                    Next
                    ' A new document node is inserted only when a structure node exists and no
                    ' node has the document id. If the case has no EstructuraDocumental child,
                    ' nothing is inserted and no document gets selected.
                    If oNodoEncontradoDoc Is Nothing And oNodoEncontradoTipo IsNot Nothing Then
                        'El docuemnto que se está tratando no estaba insertado
                        If dSetDocumento IsNot Nothing AndAlso dSetDocumento.Tables("documento") IsNot Nothing Then
                            oNodoEncontradoDoc = InsertaDocumentoEnExpediente(oNodoEncontradoTipo, iIdExpediente, sCodExp, dSetDocumento)

                        End If
                    End If
                End If

                If oNodoEncontradoExp IsNot Nothing Then
                    'Cerramos el resto de expedientes del explorador (y sus hijos)
                    For i = 0 To m_frm.TreeView.Nodes.Count - 1
                        oNodoOrigen = BuscarNodoPorAtributo(m_frm.TreeView.Nodes(i), TipoAtributos.IdExpediente, iIdExpediente)
                        If oNodoOrigen Is Nothing Then If Not TORNERA Then m_frm.TreeView.Nodes(i).Collapse()

                    Next
                    'Se trata de reposicionar el explorador en el doc. tratado, aunque bloqueando que se detone el evento
                    '(Que de nuevo, aplicará filtros)
                    If oNodoEncontradoDoc IsNot Nothing Then
                        ' m_blanzarevento is set to False while the selection changes so the
                        ' form's selection handler does not run its filters again. It is set back
                        ' to True right after the focus attribute is assigned.
                        m_frm.m_blanzarevento = False
                        m_frm.TreeView.SelectedNode = oNodoEncontradoDoc
                        m_frm.TreeView.SelectedNode.BackColor = Color.LightGray
                        AsignarAtributoANodo(oNodoEncontradoDoc, "foco", TipoAtributos.Foco, False, GetType(Boolean), True)
                        m_frm.m_blanzarevento = True
                    End If
                    ' This expands whichever node is selected. That may be the earlier selection
                    ' if no document node was found or inserted.
                    If m_frm.TreeView.SelectedNode IsNot Nothing Then
                        If Not m_frm.TreeView.SelectedNode.IsExpanded Then m_frm.TreeView.SelectedNode.Expand()
                    End If
                End If
                m_frm.TreeView.EndUpdate()
            Else
                ' In other modes only the helper is called, with the document id and node type
                ' Documento.
                FocalizaNodoDeDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, "", TipoNodo.Documento)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.TreeView.EndUpdate()
        End Try
    End Sub



End Class
