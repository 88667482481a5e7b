' Handles the mouse, click and drag-and-drop events of the document-structure form and hands most
' of the work to the m_oFrmCode object, which refreshes the tree, shows info text and opens
' related windows. Most handlers first read attributes of the selected tree node through
' ObtenerValorAtributoEnNodo and act only when those values allow it. The retention and
' urgent-approval paths confirm with a FormInformacion dialog, then raise events carrying the
' expediente id, the document id and the root node text, so the operation itself is done by
' whoever handles those events. The work-files mode shows a file panel whose list items can be
' dragged into the tree, and buttonFinalizar closes that mode and restores the selection. Error
' handling differs by handler: some log and show the default error, some only log, and others log
' and rethrow a LogSavedException for the caller.
Imports Generic

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Utilidades

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.InformesEImpresion

Partial Public Class FormEstructuraDocumental
    Inherits Gui.Forms.WinForm

#Region " Parciales eventos internos "
    ''' <summary>
    ''' Shows the hand cursor while the pointer is over the up picture, signalling that it can be
    ''' clicked.
    ''' </summary>
    Private Sub pictureUpToolTip_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictureUpToolTip.MouseHover
        Try
            Me.Cursor = Cursors.Hand
        Catch eLog As Log.LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown; any other
            ' exception is first written to the remote log and then reported with the generic text
            ' only.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, eLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Same hand-cursor behaviour for the down picture; it pairs with the MouseLeave handler below,
    ''' which restores the default cursor.
    ''' </summary>
    Private Sub picturedownToolTip_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picturedownTooltip.MouseHover
        Try
            Me.Cursor = Cursors.Hand
        Catch eLog As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, eLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub
    Private Sub picturedownToolTip_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picturedownTooltip.MouseLeave
        Try
            Me.Cursor = Cursors.Default
        Catch eLog As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, eLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Pressing Enter in the date picker forces a refresh through Refrescar(True); other keys are
    ''' ignored, and the Finally block restores the default cursor even when the refresh throws.
    ''' </summary>
    Private Sub dtPickerFecha_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = Keys.Enter Then
                Cursor = Cursors.WaitCursor
                m_oFrmCode.Refrescar(True)
            End If
        Catch eLog As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, eLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub WinPictureRefrescar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' BeginUpdate suspends tree repainting while Refrescar rebuilds it; the matching
            ' EndUpdate sits in Finally so painting resumes even if the refresh fails, otherwise
            ' the tree would stay frozen.
            treeEstructura.BeginUpdate()
            Cursor = Cursors.WaitCursor
            m_oFrmCode.Refrescar(True)
        Catch eLog As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, eLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            Cursor = Cursors.Default
            treeEstructura.EndUpdate()
        End Try
    End Sub
    ''' <summary>
    ''' The link click is passed straight to the same-named method on m_oFrmCode; the Finally only
    ''' resets the cursor.
    ''' </summary>
    Private Sub WinLinkLabeInfo_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabeInfo.LinkClicked
        Try
            m_oFrmCode.WinLinkLabeInfo_LinkClicked()
        Catch eLog As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, eLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Opens the approval communications view through m_oFrmCode with the original sender and
    ''' arguments. A LogSavedException is swallowed here, and other exceptions are logged without
    ''' showing the user anything.
    ''' </summary>
    Private Sub buttonInfoDocComunicacionesVisado_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonInfoDocComunicacionesVisado.Click
        Try
            Cursor = Cursors.WaitCursor
            m_oFrmCode.MuestraComunicacionesVisado(sender, e)
        Catch eLog As Log.LogSavedException

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' The info-panel button reuses the menu routine, so both entry points share the same guard,
    ''' confirmation dialog and event.
    ''' </summary>
    Private Sub buttonInfoDocAutoRetencion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonInfoDocAutoRetencion.Click
        Try
            m_MenuRetenerDocumentoTorneRa_Click(sender, e)
        Catch eLog As Log.LogSavedException

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub
#End Region

#Region " Parciales de HandlersEventosControles, enlaces web "

    ''' <summary>
    ''' One handler serves the hover of twelve action buttons. sender.name is read late-bound, so
    ''' every sender must expose a Name property; that name tells MostrarMensajeInfoPanelAcciones
    ''' which text to display.
    ''' </summary>
    Private Sub buttonInfoAcciones_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonInfoDirectorioBorrarArchivos.MouseHover, buttonInfoDirectorioAnadirfichero.MouseHover, buttonInfoFicheroExcluir.MouseHover, buttonInfoFicheroSustituir.MouseHover, buttonInfoFicheroFirmar.MouseHover, buttonInfoDirectoriofirmar.MouseHover, buttonInfoDocFirmar.MouseHover, buttonInfoDocComunicacionesVisado.MouseHover, buttonInfoDocPrepararParaEnviar.MouseHover, buttonInfoDocVisadoUrgente.MouseHover, buttonInfoAnadirArchivosTraballo.MouseHover, buttonInfoDocAutoRetencion.MouseHover
        Try
            m_oFrmCode.MostrarMensajeInfoPanelAcciones(sender.name)

        Catch eLog As Log.LogSavedException

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' All three info labels are cleared on any leave, whichever button was hovered, because the
    ''' hover may have filled any of them.
    ''' </summary>
    Private Sub buttonInfoAcciones_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonInfoDirectorioBorrarArchivos.MouseLeave, buttonInfoDirectorioAnadirfichero.MouseLeave, buttonInfoFicheroExcluir.MouseLeave, buttonInfoFicheroSustituir.MouseLeave, buttonInfoFicheroFirmar.MouseLeave, buttonInfoDirectoriofirmar.MouseLeave, buttonInfoDocFirmar.MouseLeave, buttonInfoDocComunicacionesVisado.MouseLeave, buttonInfoDocPrepararParaEnviar.MouseLeave, buttonInfoDocVisadoUrgente.MouseLeave, buttonInfoAnadirArchivosTraballo.MouseLeave, buttonInfoDocAutoRetencion.MouseLeave
        Try
            LabelMensajeInfoDirectorio.Text = ""
            labelMensajeInfoDocumento.Text = ""
            LabelMessageInfoArchivo.Text = ""
        Catch eLog As Log.LogSavedException

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Declared Protected Overridable, so a derived form can replace what the order-type link
    ''' opens.
    ''' </summary>
    Protected Overridable Sub WinLinkLabelTipoEncomenda_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelTipoEncomenda.LinkClicked
        Try
            m_oFrmCode.m_MenuIraEncargo_Click()
        Catch eLog As Log.LogSavedException

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub
    Private Sub WinLinkLabelestado_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelEstado.LinkClicked
        Try
            ' The location view opens only when the status link has text and the selected node's
            ' TipoNodo attribute is Expediente; for document or file nodes the click does nothing.
            If WinLinkLabelEstado.Text <> "" And _
               ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Expediente Then
                m_oFrmCode.MostrarEmplazamiento(WinLinkLabelEstado.Text, TextBoxInfoEstado.Text)
            End If
        Catch eLog As Log.LogSavedException

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub

    Private Sub WinPictureBoxCatastro_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinPictureBoxCatastro.Click
        Try
            ' Uses the same condition and call as the status link, so the cadastre picture and the
            ' link open the same location view.
            If WinLinkLabelEstado.Text <> "" And _
                ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Expediente Then
                m_oFrmCode.MostrarEmplazamiento(WinLinkLabelEstado.Text, TextBoxInfoEstado.Text)
            End If
        Catch eLog As Log.LogSavedException

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub

#End Region


#Region "Retención definitiva Tortafen Estudio (Automática)"

    ''' <summary>
    ''' Starts the automatic retention of the selected document. While m_bAnadiendoBorrandoFicheros
    ''' is set the request is ignored; otherwise the user confirms in a dialog with Cancel, and only
    ''' OK raises RetenerDocumentoTorneRa.
    ''' </summary>
    Friend Sub m_MenuRetenerDocumentoTorneRa_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not m_bAnadiendoBorrandoFicheros Then
                Dim sTextNodoExpediente As String
                Dim nDocumento As Integer
                Dim nExpediente As Integer

                Dim oFormMensaje As New Generic.UtilityForms.FormInformacion(Generic.Resources.ResourcesPool.GetString("TextRetenerDocumentoTorneRa"), _
                                                               Generic.Resources.ResourcesPool.GetString("TextMensajeAutoRetencion"))
                oFormMensaje.Height = 250
                oFormMensaje.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                oFormMensaje.ShowCancel = True
                oFormMensaje.ShowCheck = False

                If oFormMensaje.ShowDialog = DialogResult.OK Then
                    ' The expediente and document ids come from attributes of the selected node,
                    ' while the label text comes from the root node Nodes(0), not from the
                    ' selected node.
                    nExpediente = ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.IdExpediente)
                    sTextNodoExpediente = treeEstructura.Nodes(0).Text
                    nDocumento = ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.IdDocumento)

                    ' Saving is disabled before the event is raised, so handlers of
                    ' RetenerDocumentoTorneRa run with saving disabled.
                    DesactivarGuardar(True)

                    ' The event carries the expediente id, the document id and the root node text;
                    ' the retention itself is carried out by the event's handlers.
                    RaiseEvent RetenerDocumentoTorneRa(nExpediente, nDocumento, sTextNodoExpediente)
                End If
            End If

        Catch eBus As Generic.ServiceComponents.BusinessException
            ' A BusinessException raised by a handler shows its user-facing message and is not
            ' written to the remote log.
            Gui.Forms.WinMsgForm.ShowError(eBus.MessageForUser)
        Catch eLog As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, eLog.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            ' Runs on every exit path, including Cancel and the guard case, so
            ' DesactivarGuardar(False) is called even when DesactivarGuardar(True) never ran.
            DesactivarGuardar(False) 'En el caso de que se este retendiendo el documento, no se podra tocar nada hasta que se gestione la operación de retención
        End Try
    End Sub

    ''' <summary>
    ''' Opens the urgent-approval window for the selected document through m_oFrmCode, with a wait
    ''' cursor that the Finally restores.
    ''' </summary>
    Private Sub buttonInfoDocVisadoUrgente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonInfoDocVisadoUrgente.Click

        'le pasamos el valor a la hora de alcanzar la condición
        Dim bHayVisadoUrgenteAntesDeFormulario As Boolean
        Dim sTextoNodoExpediente As String
        Dim nDocumento As Integer
        Dim nExpediente As Integer
        Dim oFormMensaje As Generic.UtilityForms.FormInformacion

        Try
            Cursor = Cursors.WaitCursor

            'Actualizamos por si con el visado realizado se pueda hacer la retención forzada
            If ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.TieneVisadoUrgente) <> 0 Then
                bHayVisadoUrgenteAntesDeFormulario = True
            End If

            If m_oFrmCode.MuestraVisadoUrgente(sender, e) Then

            End If
        Catch eLog As Log.LogSavedException

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub


    ''' <summary>
    ''' Offers the urgent-approval operation after the approval window closes. The caller passes
    ''' whether an urgent approval existed beforehand. The dialog appears only when EnvioCompleto is
    ''' 1 and either no approval existed before or the node has a positive IdObjetoUnicoWorkflow.
    ''' Example: flag True, workflow id 0 gives no dialog; flag True, workflow id 15 and
    ''' EnvioCompleto 1 shows it.
    ''' </summary>
    Friend Sub CompruebaSiHayQueSincronizarTrasVisadoUrgente(ByVal bhayVisadoUrgenteAntesDeFormulario As Boolean)

        Dim sTextoNodoExpediente As String
        Dim nDocumento As Integer
        Dim nExpediente As Integer

        Dim oFormMensaje As Generic.UtilityForms.FormInformacion

        Try

            If (bhayVisadoUrgenteAntesDeFormulario = False _
                    Or ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.IdObjetoUnicoWorkflow) > 0) _
                    AndAlso ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.EnvioCompleto) = 1 Then

                ' Ids are read from the selected node and the label from the root node, as in the
                ' retention routine, so both events receive the same kind of arguments.
                nExpediente = ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.IdExpediente)
                sTextoNodoExpediente = treeEstructura.Nodes(0).Text
                nDocumento = ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.IdDocumento)


                oFormMensaje = New Generic.UtilityForms.FormInformacion( _
                                (Generic.Resources.ResourcesPool.GetString("TextVisadoUrgente")), _
                                   Generic.Resources.ResourcesPool.GetString("TextMensajeVisadoUrgenteTorneRa"))
                oFormMensaje.Height = 250
                oFormMensaje.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                oFormMensaje.ShowCancel = True
                oFormMensaje.ShowCheck = False
                If oFormMensaje.ShowDialog = DialogResult.OK Then
                    ' Raised only after the user presses OK; Cancel leaves everything unchanged.
                    RaiseEvent VisadoUrgenteDocumentoTorneRa(nExpediente, nDocumento, sTextoNodoExpediente)
                End If

            End If
        Catch eLog As Log.LogSavedException
            ' Errors are not shown here: an already-logged exception is passed up as is, and any
            ' other is logged and replaced by a new LogSavedException, so the caller treats it as
            ' already logged.
            Throw eLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

#End Region
#Region "Métodos para Añadir archivos de trabajo"

    Private Sub listView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListViewModoArchivos.ItemDrag
        '' Set the DragDrop effect to move the data.
        Try
            ' Starts a move drag whose payload is the list view's SelectedItems collection; the
            ' tree's DragEnter and DragDrop handlers look for exactly that type.
            ListViewModoArchivos.DoDragDrop(ListViewModoArchivos.SelectedItems, DragDropEffects.Move)
        Catch eLog As Log.LogSavedException
            Throw eLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    Private Sub treeView1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Only a drag carrying a SelectedListViewItemCollection is accepted, as a move; any other
        ' data leaves the effect at None, so the drop is refused.
        If e.Data.GetDataPresent(GetType(System.Windows.Forms.ListView.SelectedListViewItemCollection)) Then
            e.Effect = DragDropEffects.Move
        End If
    End Sub

    Private Sub treeView1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim treeEstructuraDocumentalNode As TreeNode
        Dim newNode As TreeNode

        Try
            ' Checks by the type's full name with autoConvert False, so only that exact collection
            ' type passes, not data convertible to it.
            If e.Data.GetDataPresent(GetType(System.Windows.Forms.ListView.SelectedListViewItemCollection).ToString, False) Then
                Dim pt As Point
                ' The drag event gives screen coordinates; they are converted to tree client
                ' coordinates before GetNodeAt can find the node under the pointer.
                pt = CType(sender, TreeView).PointToClient(New Point(e.X, e.Y))
                treeEstructuraDocumentalNode = CType(sender, TreeView).GetNodeAt(pt)
                ' A drop over empty tree space finds no node and is ignored, leaving the list
                ' items where they were.
                If treeEstructuraDocumentalNode Is Nothing Then Exit Sub

                Dim seleccionados As ListView.SelectedListViewItemCollection
                seleccionados = e.Data.GetData(GetType(ListView.SelectedListViewItemCollection))

                For Each itemRemover As ListViewItem In seleccionados
                    newNode = New TreeNode(itemRemover.Text)
                    ' The new tree node keeps the ListViewItem in its Tag, so later code can get
                    ' back to the dragged item's data.
                    newNode.Tag = itemRemover
                    ' The child position is the target's own index among its siblings plus one.
                    ' Example: a target at index 2 gets the new node inserted at position 3 of its
                    ' children.
                    treeEstructuraDocumentalNode.Nodes.Insert(treeEstructuraDocumentalNode.Index + 1, newNode)
                    treeEstructuraDocumentalNode.Expand()
                    ' Removing the item from the list makes a moved file leave the pending list,
                    ' so it cannot be dropped twice.
                    itemRemover.Remove()
                Next
            End If
        Catch eLog As Log.LogSavedException
            Throw eLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

#End Region
#Region "Entrada Archivos por Lotes"

    Private Sub buttonIniciar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonIniciarArchivosPorLotes.Click
        Try

            ' leerDir(True) loads the batch folder into the list; nothing else happens unless it
            ' returns True.
            If m_oFrmCode.leerDir(True) Then

                ' Assimilation starts automatically only when its check box is ticked and at least
                ' one file was read, reusing the Asimilar button handler with the same sender and
                ' arguments.
                If chkLanzarAsimiliacionCarpetas.Checked And ListViewModoArchivos.Items.Count > 0 Then
                    buttonAsimilar_Click(sender, e)
                End If

            End If

        Catch eLog As Log.LogSavedException
            Throw eLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try


    End Sub
#End Region
#Region "Modo añador Archivos de Trabajo"

    Public Sub buttonInfoAnadirArchivosTraballo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonInfoAnadirArchivosTraballo.Click
        Try
            ' Switches the form into work-files mode: the file panel replaces the details list,
            ' the tooltip pictures and quick-actions text are hidden and the history menu is
            ' disabled until the mode ends.
            PanelGestorArchivos.Visible = True
            listViewDetalles.Visible = False
            picturedownTooltip.Visible = False
            WinLabelAccionesrapidas.Text = ""
            ColumnasListViewModoArchivos()

            picturedownTooltip.Visible = False
            pictureUpToolTip.Visible = False
            m_MenuVistaHistoricoenvios.Enabled = False
            ' Needs a selected node; with none, SelectedNode is Nothing, the call throws, and the
            ' error is logged and rethrown as a LogSavedException.
            If Not treeEstructura.SelectedNode.IsExpanded Then
                treeEstructura.SelectedNode.ExpandAll()
            End If

            '------------ Mensaje por modificación de estrdocs respecto uso añadir archivos de trabajo
            If SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("MensajeModoAnhadirArchivosEstrdocLeido") <> "1" Then
                Dim formInfo As New Generic.UtilityForms.FormInformacion(Generic.Resources.ResourcesPool.GetString("TextModoAñadirArchivostrabajo").Replace("&", ""), _
                    Generic.Resources.ResourcesPool.GetString("TextMessageModoAnhadirArchivosEstructuradocumental"))

                formInfo.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                formInfo.ChangeColor()
                formInfo.Height = 400
                formInfo.ShowCheck = True
                formInfo.ShowCancel = False


                ' The dialog has no Cancel button and shows the do-not-show-again check box, which
                ' NoVolverAMostrar reports after it closes.
                formInfo.ShowDialog()
                ' The "1" is stored only when TORNERA is true and the user ticked the
                ' do-not-show-again box.
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso formInfo.NoVolverAMostrar Then
                    ActualizaValorDeAtributo("MensajeModoAnhadirArchivosEstrdocLeido", "1")
                End If
            Else

            End If
            '------------ Mensaje por modificación de estrdocs respecto uso del modo añadir archivos de trabajo

        Catch eLog As Log.LogSavedException
            Throw eLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    Private Sub buttonlimpiar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonLimpiar.Click
        Try
            ' Clearing rebuilds the list through ColumnasListViewModoArchivos, the same call made
            ' on entering the mode.
            ColumnasListViewModoArchivos()
        Catch eLog As Log.LogSavedException
            Throw eLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub
    Private Sub buttonFinalizar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonFinalizar.Click
        Dim nodoBusqueda As TreeNode
        Try

            ' Ends file-insertion mode and repaints before searching, because the search below
            ' uses the tree as it is after the mode ends.
            FinalizarModoInsercionArchivos()
            Refresh()
            Try
                ' Finds, from the root, the node with the selected node's IdDocumento, so the
                ' document stays selected after the tree changes.
                nodoBusqueda = BuscarNodoPorAtributo(treeEstructura.Nodes(0), TipoAtributos.IdDocumento, ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.IdDocumento))
                ' Re-selects only when a match exists and is a different node from the current
                ' selection, then RepintaSeleccionados updates the highlighting.
                If Not nodoBusqueda Is Nothing And Not nodoBusqueda Is treeEstructura.SelectedNode Then
                    treeEstructura.SelectedNode = nodoBusqueda
                    m_oFrmCode.RepintaSeleccionados()
                End If
            Catch ex As Exception
                'Ignoramos la excepcion de Buscar nodo
            End Try

        Catch eLog As Log.LogSavedException
            Throw eLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub
#End Region

End Class
