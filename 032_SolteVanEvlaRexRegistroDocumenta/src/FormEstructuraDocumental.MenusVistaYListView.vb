' Handles the form's menu, view and list events, and almost every handler hands the real work to
' the shared m_oFrmCode object. All handlers use the same error policy. A LogSavedException is
' shown with its message and is not logged again here. Any other exception is first written to the
' remote log and then reported with only the generic error text. The view handlers keep the menu
' images, enabled states and the labelVista caption in step with the selected radio button and the
' chkHistorico check box. The full-send handler asks subscribers of the ComprobarOCSP event
' whether sending may go on before it delegates.
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.DataManager
Imports Generic.Security

Imports Gui.Forms
Imports Gui.FormsC
Imports Gui

Imports SolteVan.ComponentesDeServidor.Seguridad

Imports EvlaRex = SolteVan.EvlaRex
Imports ComponentesServidor = SolteVan.ComponentesDeServidor

Partial Public Class FormEstructuraDocumental
    Inherits WinForm
    Implements IContextMenuProvider, IResourceKeys, ISolapa


#Region " Eventos "
#End Region

#Region " Propiedades "

#End Region

#Region "Variables privadas"

#End Region

#Region " Propiedades designer"

#End Region


#Region "ComprobarVisadoUrgente"
    ''' <summary>
    ''' Hands the urgent-approval check to m_oFrmCode. Errors are reported to the user here, so
    ''' callers never see an exception from this method.
    ''' </summary>
    Private Sub ComprobarVisadoUrgente()
        Try
            m_oFrmCode.ComprobarVisadoUrgente()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region


#Region "m_MenuVerificarVerificado_Click"

    ''' <summary>
    ''' Forwards the "verified" menu choice to m_oFrmCode, using the file's usual two-level error
    ''' reporting.
    ''' </summary>
    Public Overridable Sub m_MenuVerificarVerificado_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.m_MenuVerificarVerificado_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "m_MenuVerificarIncorrecto_Click"

    ''' <summary>
    ''' Forwards the "incorrect" menu choice to m_oFrmCode. It is Overridable so that a derived form
    ''' can replace the reaction.
    ''' </summary>
    Public Overridable Sub m_MenuVerificarIncorrecto_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.m_MenuVerificarIncorrecto_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "RefrescarBdYDesplegarDocumento"

    ''' <summary>
    ''' Public entry point that lets other code ask the form to reload from the database and show
    ''' the document node. It delegates to RefrescarBdYDesplegarNodoDocumento, and any failure ends
    ''' in a message box rather than an exception.
    ''' </summary>
    Public Sub RefrescarBdYDesplegarDocumento()
        Try
            m_oFrmCode.RefrescarBdYDesplegarNodoDocumento()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region " m_MenuVistaTematica_Click "
    ''' <summary>
    ''' Switches to the thematic view and leaves history mode. Then it sets the menu state that
    ''' belongs to this view: the date filter and version history options are on, and the
    ''' sending-history option is off.
    ''' </summary>
    Friend Sub m_MenuVistaTematica_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            ' Resets the thematic date filter to one day after the current date. The value is
            ' assigned as a short date string, so it follows the machine's date format.
            m_oFrmCode.m_dtFechaFiltroDocTematica = Now.AddDays(1).ToShortDateString
            ' The flag is True only while chkHistorico is cleared by code, and it is False again
            ' before the view refresh starts. The Finally block also clears it in case the change
            ' throws.
            m_bIgnorarEvento = True
            chkHistorico.Checked = False
            bModoHistorico = False
            m_bIgnorarEvento = False
            Me.Cursor = Cursors.WaitCursor
            ' Setting Checked to the value it already has raises no CheckedChanged event. So when
            ' the thematic radio button is already selected, the view is refreshed directly.
            ' Otherwise this method only selects the button and does not call Refrescar itself.
            If rbtVistaTematica.Checked Then
                m_oFrmCode.Refrescar(True)
            Else
                rbtVistaTematica.Checked = True
            End If
            m_MenuVistaTematica.PictureVisible = True
            m_MenuDocumentacionaFecha.Enabled = True
            m_MenuVistaHistoricoversions.Enabled = True
            m_MenuVistaDocumentos.PictureVisible = False
            m_MenuVistaHistoricoenvios.Enabled = False
            ' The history menu item is shared between views, so its caption is switched here to
            ' the version-history text that fits the thematic view.
            m_MenuVistaHistoricoversions.Text = ResourcesPool.GetString("TextHistoricoversiones")
            labelVista.Text = ResourcesPool.GetString("TextVistaTematica")
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' Runs on success and on failure, so the wait cursor and the ignore flag never stay
            ' set after this handler.
            m_bIgnorarEvento = False
            Me.Cursor = Cursors.Default
        End Try
    End Sub


#End Region

#Region " m_MenuVistaDocumentos_Click "


    ''' <summary>
    ''' Switches to the documents view and leaves history mode. It refreshes or selects the radio
    ''' button in the same way as the thematic handler.
    ''' </summary>
    Friend Sub m_MenuVistaDocumentos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            m_bIgnorarEvento = True
            chkHistorico.Checked = False
            bModoHistorico = False
            m_bIgnorarEvento = False
            Me.Cursor = Cursors.WaitCursor
            If rbtVistaDocumentos.Checked Then
                m_oFrmCode.Refrescar(True)
            Else
                rbtVistaDocumentos.Checked = True
            End If
            m_MenuVistaHistoricoenvios.Enabled = True
            ' m_MenuVistaTematica can be Nothing, and then there is no thematic view. In that case
            ' the thematic-only menu items are left alone, and the caption says plain "documents"
            ' instead of "documents view".
            If Not m_MenuVistaTematica Is Nothing Then
                m_MenuVistaTematica.PictureVisible = False
                m_MenuVistaHistoricoversions.Enabled = False
                m_MenuDocumentacionaFecha.Enabled = False

            End If
            ' The shared history item is given the sending-history caption here, because in the
            ' documents view it stands for sent items rather than versions.
            m_MenuVistaHistoricoenvios.Text = ResourcesPool.GetString("TextHistoricoenvios")


            ' The caption and menu images depend on the check box state at this point. Unchecked
            ' gives the documents view. Checked gives the sending-history text placed before the
            ' view name.
            If Not chkHistorico.Checked Then
                m_MenuVistaDocumentos.PictureVisible = True
                m_MenuVistaHistoricoenvios.PictureVisible = False
                If Not m_MenuVistaTematica Is Nothing Then
                    labelVista.Text = ResourcesPool.GetString("TextVistaDocumentos")
                Else
                    labelVista.Text = ResourcesPool.GetString("TextDocumentos")
                End If
            Else

                m_MenuVistaDocumentos.PictureVisible = False
                m_MenuVistaHistoricoenvios.PictureVisible = True

                If Not m_MenuVistaTematica Is Nothing Then
                    labelVista.Text = ResourcesPool.GetString("TextHistoricoenvios") & " " & ResourcesPool.GetString("TextVistaDocumentos")
                Else
                    labelVista.Text = ResourcesPool.GetString("TextHistoricoenvios") & " " & ResourcesPool.GetString("TextDocumentos")
                End If

            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            m_bIgnorarEvento = False
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region " m_MenuVistaHistorico_Click "
    ''' <summary>
    ''' Turns on history mode for the current view. Unlike the two view handlers, it sets
    ''' chkHistorico without raising m_bIgnorarEvento, so any reaction to that check change runs
    ''' normally.
    ''' </summary>
    Friend Sub m_MenuVistaHistorico_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Me.Cursor = Cursors.WaitCursor
            ' Resets the thematic date filter to the day after today, as in the thematic view
            ' handler.
            m_oFrmCode.m_dtFechaFiltroDocTematica = Now.AddDays(1).ToShortDateString
            chkHistorico.Checked = True

            ' In the thematic view the caption becomes "version history" plus the view name. In
            ' the documents view the images and the caption switch to sending history. The
            ' no-thematic-menu case is handled the same way as in the documents handler.
            If rbtVistaTematica.Checked Then
                labelVista.Text = ResourcesPool.GetString("TextHistoricoversiones") & " " & ResourcesPool.GetString("TextVistatematica")
            Else

                m_MenuVistaDocumentos.PictureVisible = False
                m_MenuVistaHistoricoenvios.PictureVisible = True
                If Not m_MenuVistaTematica Is Nothing Then
                    labelVista.Text = ResourcesPool.GetString("TextHistoricoenvios") & " " & ResourcesPool.GetString("TextVistaDocumentos")
                Else
                    labelVista.Text = ResourcesPool.GetString("TextHistoricoenvios") & " " & ResourcesPool.GetString("TextDocumentos")
                End If

            End If
            ' Adding working files is turned off while history is shown, whichever view is active.
            buttonInfoAnadirArchivosTraballo.Enabled = False

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

#End Region

#Region "m_MenuExpandirContraer_Click"

    ''' <summary>
    ''' Toggles expansion of the selected tree node, and the rule depends on the node type. File
    ''' nodes are never changed. Expediente nodes are only ever expanded. Other nodes collapse when
    ''' open, or else expand fully. Document nodes add one more rule: while none of their children
    ''' is open, they expand fully even if they are already open.
    ''' </summary>
    Friend Sub m_MenuExpandirContraer_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oTN As TreeNode
        Dim bExisteNodoExpandido As Boolean
        Dim bEstabaExpandido As Boolean
        Try
            Me.Cursor = Cursors.WaitCursor
            ' The node type is read again for each test, so each comparison uses the selected
            ' node's TipoNodo attribute as it is at that moment.
            If ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.TipoNodo) <> TipoNodo.Fichero Then
                If Not ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Expediente Then
                    ' Example: a document is open but all its children are closed.
                    ' bExisteNodoExpandido stays False and bEstabaExpandido becomes True, so
                    ' ExpandAll runs. On the next click a child is open, so the document
                    ' collapses.
                    If ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.TipoNodo) = TipoNodo.Documento Then
                        For Each oTN In treeEstructura.SelectedNode.Nodes
                            If oTN.IsExpanded Then
                                bExisteNodoExpandido = True
                            End If
                        Next
                        If bExisteNodoExpandido = False Then
                            bEstabaExpandido = True
                        End If
                    End If
                    If treeEstructura.SelectedNode.IsExpanded And bEstabaExpandido = False Then
                        treeEstructura.SelectedNode.Collapse()
                    Else
                        ' EnsureVisible scrolls the tree so the expanded node stays in view after
                        ' its whole subtree has been opened.
                        treeEstructura.SelectedNode.ExpandAll()
                        treeEstructura.SelectedNode.EnsureVisible()
                    End If
                Else
                    ' Expediente branch. If the expediente and at least one child are open, it is
                    ' collapsed and then expanded again. In every other case it is just expanded,
                    ' so this option never leaves an expediente closed.
                    For Each oTN In treeEstructura.SelectedNode.Nodes
                        If oTN.IsExpanded Then
                            bExisteNodoExpandido = True
                        End If
                    Next
                    If treeEstructura.SelectedNode.IsExpanded And bExisteNodoExpandido = True Then
                        treeEstructura.SelectedNode.Collapse()
                        treeEstructura.SelectedNode.Expand()
                    Else
                        treeEstructura.SelectedNode.Expand()
                    End If
                End If
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

#Region "m_MenuContraer_Click"

    ''' <summary>
    ''' Collapses the selected tree node with no check on its type, unlike the expand/collapse
    ''' toggle above.
    ''' </summary>
    Friend Sub m_MenuContraer_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            treeEstructura.SelectedNode.Collapse()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#Region "DocumentacionaFechaDe "
    ''' <summary>
    ''' Forwards the "documentation as of date" menu choice to m_oFrmCode.
    ''' </summary>
    Friend Sub m_MenuDocumentacionaFechaDe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.m_MenuDocumentacionaFechaDe_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region
    '''<summary>
    '''Devolverán 2 opciones, una con el envío completo, y si todas las firmas tienen OCSP devolverá el valor 1.
    '''Si alguna no está comprobado capturaremos el valor 0 por si quieren enviar únicamente las comprobadas.
    '''</summary>
    Public Overridable Function m_MenuEnvioCompleto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As Byte
        ' The Byte result is the value from m_oFrmCode.m_MenuEnvioCompleto_Click. It is returned
        ' only when the OCSP check lets the send go on. Every other path, including errors,
        ' returns the default 0.
        Dim oDS As DataSet
        ' Starts at 1, and the event is raised with this variable. After the event, only a value
        ' still equal to 1 lets the full send go ahead.
        Dim iContinuar As Integer = 1
        Dim oED As ComponentesServidor.RegistroDocumental.EstructuraDocumental = New ComponentesServidor.RegistroDocumental.EstructuraDocumental
        Try
            ' While files are being added or deleted, nothing is done and the function returns 0.
            If Not m_bAnadiendoBorrandoFicheros Then
                ' Saving is turned off for the whole operation. The Finally block turns it back on
                ' after every path: early return, cancellation or exception.
                DesactivarGuardar(True)
                ' Gets the digital signatures of the presented documents for the current
                ' expediente and for the document ID stored on the selected tree node. The
                ' ComprobarOCSP subscribers then examine these signatures.
                oDS = oED.dSetFirmasDigitalesEnDocumentosPresentados(m_iIdExpediente, m_oFrmCode.ObtenerValorAtributoEnNodo(treeEstructura.SelectedNode, TipoAtributos.IdDocumento))
                RaiseEvent ComprobarOCSP(oDS, iContinuar)
                If iContinuar = 1 Then Return m_oFrmCode.m_MenuEnvioCompleto_Click()
            End If
        Catch ex As Generic.ServiceComponents.BusinessException
            WinMsgForm.ShowError(ex.MessageForUser)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            DesactivarGuardar(False)
        End Try
    End Function
    ''' <summary>
    ''' Lets Friend code raise ComprobarOCSP with its own signature DataSet. Exceptions from the
    ''' event handlers are reported here and are not passed back to the caller.
    ''' </summary>
    Friend Sub LanzarComprobarOCSP(ByVal dsetFirmasCertificados As DataSet, ByRef iContinuar As Byte)
        Try
            RaiseEvent ComprobarOCSP(dsetFirmasCertificados, iContinuar)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Evento Click del listview"

    ''' <summary>
    ''' A click reinitialises the details context menu, so that the menu options match the items
    ''' that are now selected.
    ''' </summary>
    Protected Overridable Sub listViewDetalles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewDetalles.Click
        Try
            m_oFrmCode.InicializarMenuListViewDetalles()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Evento Doble del listview detalles"
    Private Sub listViewDetalles_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewDetalles.DoubleClick
        Try
            m_oFrmCode.listViewDetalles_DoubleClick()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Evento keyDown del listviewDetalles"
    Private Sub listViewDetalles_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listViewDetalles.KeyDown
        Try

            ' Enter opens the item the same way a double-click does, and Delete runs the
            ' delete/exclude-file action.
            If e.KeyCode = Keys.Enter Then
                m_oFrmCode.listViewDetalles_DoubleClick()
            End If

            If e.KeyCode = Keys.Delete Then
                m_oFrmCode.m_MenuBorrarExcluirFichero_Click()
            End If

            ' Up and Down select the neighbour of the first selected item and then rebuild the
            ' menu for it. Example: with 5 items, Up on index 0 gives -1 and Down on index 4 gives
            ' 5. Both are out of range, so nothing changes.
            If listViewDetalles.Items.Count > 0 Then
                If listViewDetalles.SelectedIndices.Count > 0 Then
                    Dim iValor As Integer
                    If e.KeyCode = Keys.Up Then
                        iValor = listViewDetalles.SelectedIndices(0) - 1
                        If iValor >= 0 Then
                            listViewDetalles.Items(iValor).Selected = True
                            m_oFrmCode.InicializarMenuListViewDetalles()
                        End If
                    End If
                    If e.KeyCode = Keys.Down Then
                        iValor = listViewDetalles.SelectedIndices(0) + 1
                        If iValor <= listViewDetalles.Items.Count - 1 Then
                            listViewDetalles.Items(iValor).Selected = True
                            m_oFrmCode.InicializarMenuListViewDetalles()
                        End If
                    End If

                End If
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Double-clicking an action runs the same m_oFrmCode routine as pressing Enter in the key
    ''' handler below.
    ''' </summary>
    Private Sub listViewAcciones_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinListViewAcciones.DoubleClick
        Try
            m_oFrmCode.listViewAcciones_DoubleClick()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#Region " Evento keyDown del ListView de Acciones y OK actividades "
    ''' <summary>
    ''' Only Enter is handled here. All other keys are left to the list view's default behaviour.
    ''' </summary>
    Private Sub listView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles WinListViewAcciones.KeyDown
        Try

            If e.KeyCode = Keys.Enter Then
                m_oFrmCode.listViewAcciones_DoubleClick()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Evento doble click listview de Firmas archivos"
    ''' <summary>
    ''' The check reads a shared server-side constant each time the user double-clicks.
    ''' </summary>
    Private Sub listViewFirmas_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinListViewFirmasArchivo.DoubleClick
        Try
            ' Signature details are not opened when TORNERA is set.
            If Not ComponentesServidor.Constantes.TORNERA Then
                m_oFrmCode.WinListViewFirmasArchivos_DoubleClick()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Double-clicking the tree forwards to m_oFrmCode, which works on the node that is selected at
    ''' that moment.
    ''' </summary>
    Private Sub treeEstructura_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeEstructura.DoubleClick
        Try
            m_oFrmCode.treeEstructura_DoubleClick()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
