' Forwards context-menu clicks, tree drag-and-drop, view toggles and toolbar clicks on the
' document-structure form to the helper m_oFrmCode, which does the actual work. Most handlers wrap
' the call in one error pattern: a LogSavedException has already been logged, so only its message
' is shown, while any other exception is first written to the remote log and then reported with
' the default error text. After a failure, several menu handlers call OperacionesSiError, and the
' generic branch also clears m_bCambiosEstructuraDocumental. The drag handlers share
' m_bIgnorarEvento, and the view toggles act only once m_oFrmCode.m_bFormLoad is True.
Imports Gui.Forms

Imports System.Windows.Forms
Imports Gui.Forms.Constantes
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports Generic.Resources
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica

Partial Public Class FormEstructuraDocumental
       Inherits WinForm
       Implements Gui.Forms.IContextMenuProvider
       Implements Generic.Resources.IResourceKeys
       Implements ISolapa



#Region " Eventos lanzados por el menú"

       ''' <summary>
       ''' Only the generic-exception branch clears m_bCambiosEstructuraDocumental; after a
       ''' LogSavedException the pending-change flag keeps its value and only OperacionesSiError
       ''' runs.
       ''' </summary>
       Public Sub m_MenuBorrarCarpeta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
           Try
               m_oFrmCode.m_MenuBorrarCarpeta_Click()
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
               OperacionesSiError()
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
               m_bCambiosEstructuraDocumental = False
               OperacionesSiError()
           End Try

       End Sub

       ''' <summary>
       ''' Uses the same recovery as folder deletion: the message is shown, then OperacionesSiError
       ''' runs, and the change flag is dropped only for unexpected exceptions.
       ''' </summary>
       Public Sub m_MenuBorrarEntrega_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
           Try
               m_oFrmCode.m_MenuBorrarEntrega_Click()
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
               OperacionesSiError()
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
               m_bCambiosEstructuraDocumental = False
               OperacionesSiError()
           End Try
       End Sub

       ''' <summary>
       ''' The work is done by m_oFrmCode.m_MenuDeshacerRetencion_Click, so behaviour for this menu
       ''' entry must be traced there.
       ''' </summary>
       Public Sub m_MenuCerrarEntrega_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
           Try
               m_oFrmCode.m_MenuDeshacerRetencion_Click()
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
               OperacionesSiError()
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
               m_bCambiosEstructuraDocumental = False
               OperacionesSiError()
           End Try
       End Sub

       ''' <summary>
       ''' Plain delegation with the standard menu recovery; a failure leaves the structure to
       ''' OperacionesSiError.
       ''' </summary>
       Public Sub m_MenuAsesoria_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
           Try
               m_oFrmCode.m_MenuAsesoria_Click()
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
               OperacionesSiError()
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
               m_bCambiosEstructuraDocumental = False
               OperacionesSiError()
           End Try
       End Sub

       ''' <summary>
       ''' Same wrapper as the other state-changing menu entries; only the target method on
       ''' m_oFrmCode differs.
       ''' </summary>
       Public Sub m_MenuEnRevision_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
           Try
               m_oFrmCode.m_MenuEnRevision_Click()
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
               OperacionesSiError()
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
               m_bCambiosEstructuraDocumental = False
               OperacionesSiError()
           End Try
       End Sub

       ''' <summary>
       ''' Overridable, so derived forms can replace the signing flow. The whole click is ignored
       ''' while m_bAnadiendoBorrandoFicheros is True, with no message to the user.
       ''' </summary>
       Public Overridable Sub m_MenuFirmar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
           Try
               If (Me.m_bAnadiendoBorrandoFicheros = False) Then
                   ' Saving stays disabled during signing. On success it is re-enabled only when
                   ' TORNERA is off, but both error paths always re-enable it.
                   DesactivarGuardar(True)
                   Me.m_oFrmCode.m_MenuFirmar_Click()
                   If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                       DesactivarGuardar(False)
                   End If
               End If
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
               DesactivarGuardar(False)
               OperacionesSiError()
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
               DesactivarGuardar(False)
               OperacionesSiError()
           End Try
       End Sub

       ''' <summary>
       ''' Only shows information, so on failure it neither calls OperacionesSiError nor touches
       ''' m_bCambiosEstructuraDocumental.
       ''' </summary>
       Public Sub m_MenuInformacionFirma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
           Try
               m_oFrmCode.m_MenuInformacionFirma_Click()
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try
       End Sub

       ''' <summary>
       ''' Expanding or collapsing changes no data, so errors are only reported and no recovery is
       ''' done.
       ''' </summary>
       Public Sub m_MenuExpandirContraerNodo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
           Try
               m_oFrmCode.m_MenuExpandirContraer_Click()
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try

       End Sub

       ''' <summary>
       ''' Recovers differently from the other menus: both error branches drop the change flag and
       ''' call Refrescar with the original sender and arguments instead of OperacionesSiError.
       ''' </summary>
       Public Sub m_MenuRenombrarDirectorio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
           Try
               m_oFrmCode.m_MenuRenombrarDirectorio_Click()
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
               Me.m_bCambiosEstructuraDocumental = False
               Refrescar(sender, e)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
               Me.m_bCambiosEstructuraDocumental = False
               Refrescar(sender, e)
           End Try
       End Sub

       ''' <summary>
       ''' MenuDocumentoEliminar returns the id of the affected document; the event is raised only
       ''' for a positive id. For example, a return of 57 raises EliminarDocumento(m_iIdExpediente,
       ''' 57, trimmed expediente text), while 0 or a negative value raises nothing.
       ''' </summary>
       Friend Sub m_MenuEliminarDocumento_Click(ByVal sender As Object, ByVal e As System.EventArgs)
           Try
               Dim iDocumento As Integer = m_oFrmCode.MenuDocumentoEliminar(sender, e)
               If iDocumento > 0 Then
                   RaiseEvent EliminarDocumento(Me.m_iIdExpediente, iDocumento, Me.textBoxExpediente.Text.Trim)
               End If
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
               OperacionesSiError()
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
               m_bCambiosEstructuraDocumental = False
               OperacionesSiError()
           End Try
       End Sub

#End Region

#Region " Operaciones con arbol"


       ''' <summary>
       ''' Decides whether a drag may start from the tree. Any started drag is always a single-node
       ''' Move; a node that does not qualify is silently not dragged.
       ''' </summary>
       Public Sub TreeEstructura_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) _
           Handles treeEstructura.ItemDrag
           Try
               ' Dragging depends on the TORNERA constant. When it is set, drag is
               ' allowed outside the thematic view and outside history mode, and only for files
               ' with EnvioCompleto = 0. When it is not set, drag is allowed outside the thematic
               ' view, requires the FirmarYComprimir permission, and only for files with
               ' EnvioCompleto = 1.
               If (SolteVan.ComponentesDeServidor.Constantes.TORNERA And rbtVistaTematica.Checked = False And Me.bModoHistorico = False) Or (Not SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso Not bModoVistatematica AndAlso PermisosUsuario.TienePermisosPara(Funcionalidades.GestorDocumental)) Then
                   ' sender is used late-bound (selectednode, selectednodes), so it must be a tree
                   ' control that exposes those members. The type check uses AndAlso, but the
                   ' inner TORNERA branches use And, so both EnvioCompleto lookups are always
                   ' evaluated.
                   If ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.TipoNodo) = TipoNodo.Fichero AndAlso ((SolteVan.ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 0) Or (Not SolteVan.ComponentesDeServidor.Constantes.TORNERA And ObtenerValorAtributoEnNodo(sender.selectednode, TipoAtributos.EnvioCompleto) = 1)) Then
                       ' With several nodes selected, no drag starts and the user is told that
                       ' multi-selection is not allowed for this operation.
                       If (sender.selectednodes.count = 1) Then
                           Me.DoDragDrop(e.Item, DragDropEffects.Move)
                       Else
                           WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageProhibidoMultiSeleccionEnOperacion"))
                       End If
                   End If
                   ' Runs whenever the outer permission/view condition holds, even if the node did
                   ' not qualify and no drag began.
                   Me.m_oFrmCode.RepintaSeleccionados()
               End If
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           Finally
               ' Cleared in Finally so the flag ends False even if the drag or repaint throws.
               Me.m_bIgnorarEvento = False
           End Try
       End Sub

       Public Sub TreeEstructura_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
           Handles treeEstructura.DragEnter
           Try
               ' All DragEnter logic lives in m_oFrmCode, which receives the raw DragEventArgs.
               Me.m_oFrmCode.TreeEstructura_DragEnter(sender, e)
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           Finally
               Me.m_bIgnorarEvento = False
           End Try
       End Sub

       Public Sub TreeEstructura_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
           Handles treeEstructura.DragOver
           Try
               ' The flag is True for the whole DragOver call, so any code that checks
               ' m_bIgnorarEvento during that call sees it set; Finally resets it even on error.
               Me.m_bIgnorarEvento = True
               Me.m_oFrmCode.TreeEstructura_DragOver(sender, e)
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           Finally
               Me.m_bIgnorarEvento = False
           End Try
       End Sub

       ''' <summary>
       ''' Returns whatever string m_oFrmCode produces for the drop. If an exception is caught, the
       ''' function ends without a Return and yields Nothing, so callers must accept a Nothing
       ''' result.
       ''' </summary>
       Public Overridable Function TreeEstructura_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) As String _
           Handles treeEstructura.DragDrop
           Try
               Return Me.m_oFrmCode.TreeEstructuraListView_DragDrop(sender, e)
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           Finally
               Me.m_bIgnorarEvento = False
           End Try
       End Function

       ''' <summary>
       ''' The wait cursor is shown only while Refrescar runs; Finally restores the default cursor
       ''' on both success and error.
       ''' </summary>
       Public Overrides Sub RefrescarPantalla(ByVal sender As System.Object, ByVal e As System.EventArgs)
           Try
               Me.Cursor = Cursors.WaitCursor
               Refrescar(sender, e)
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


       ''' <summary>
       ''' The m_oFrmCode null check and the m_bFormLoad check make this a no-op while the form is
       ''' still loading, when CheckedChanged can fire from setting initial values.
       ''' </summary>
       Private Sub chkMostarEntregas_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVerEntregas.CheckedChanged
           Try
               If Me.m_oFrmCode IsNot Nothing Then
                   If Me.m_oFrmCode.m_bFormLoad Then
                       Me.bModoMostrarEntregas = chkVerEntregas.Checked

                       ' Only the document view is rebuilt for the new delivery setting; in other
                       ' views just the mode flag changes. Save is re-enabled either way.
                       If rbtVistaDocumentos.Checked Then
                           Me.m_oFrmCode.Refrescar(True)
                       End If
                       Me.DesactivarGuardar(False)
                   End If
               End If
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           Finally
           End Try
       End Sub

       ''' <summary>
       ''' CheckedChanged fires on both checking and unchecking, so the mode flags are set from the
       ''' current state each time, while the reload happens only when this button becomes checked.
       ''' </summary>
       Private Sub rbtVistaDocumentos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtVistaDocumentos.CheckedChanged
           Try
               If Me.m_oFrmCode IsNot Nothing Then
                   If Me.m_oFrmCode.m_bFormLoad Then
                       ' Hidden in both directions; this handler never makes the delivery checkbox
                       ' visible again.
                       chkVerEntregas.Visible = False

                       Me.bModoVistaDocumentos = rbtVistaDocumentos.Checked
                       Me.bModoVistatematica = Not Me.bModoVistaDocumentos

                       If rbtVistaDocumentos.Checked Then
                           Me.m_oFrmCode.Refrescar(True)
                       End If

                       Me.DesactivarGuardar(False)
                   End If
               End If
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           Finally
           End Try
       End Sub

       Private Sub rbtVistatematica_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtVistaTematica.CheckedChanged
           Try
               If Me.m_oFrmCode IsNot Nothing Then
                   If Me.m_oFrmCode.m_bFormLoad Then
                       ' Resetting the history and delivery checkboxes before reading them means
                       ' bModoHistorico is always False afterwards. If chkVerEntregas was checked,
                       ' unchecking it also raises chkMostarEntregas_CheckedChanged.
                       chkHistorico.Checked = False
                       chkVerEntregas.Visible = False
                       chkVerEntregas.Checked = False
                       Me.bModoHistorico = chkHistorico.Checked
                       Me.bModoVistatematica = rbtVistaTematica.Checked
                       Me.bModoVistaDocumentos = Not Me.bModoVistatematica


                       ' Only entering the thematic view reloads the tree. Leaving it relies on
                       ' the document-view handler, which reloads when its own button becomes
                       ' checked.
                       If Me.bModoVistatematica Then
                           Me.Cursor = Cursors.WaitCursor
                           ' The history checkbox caption depends on the view: version history in
                           ' the thematic view, send history otherwise.
                           chkHistorico.Text = ResourcesPool.GetString("Texthistoricoversiones")
                           ' Repaints first, so the wait cursor and the new caption are visible
                           ' before Refrescar starts.
                           Me.Refresh()
                           Me.m_oFrmCode.Refrescar(True)
                       Else
                           chkHistorico.Text = ResourcesPool.GetString("Texthistoricoenvios")
                       End If
                       Me.DesactivarGuardar(False)
                   End If
               End If
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           Finally
               ' Resets the cursor on every path, including the non-thematic one where it was
               ' never changed.
               Me.Cursor = Cursors.Default
           End Try
       End Sub

       ''' <summary>
       ''' Unlike the menu handlers, this shows nothing. A LogSavedException is rethrown, and any
       ''' other exception is logged and replaced by a new LogSavedException, so callers must catch
       ''' that type.
       ''' </summary>
       Friend Sub MenuSellar(ByVal sender As Object, ByVal e As System.EventArgs)
           Try
               Me.m_oFrmCode.MenuSellar()
           Catch ex As LogSavedException
               Throw ex
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New LogSavedException
           End Try
       End Sub

       ''' <summary>
       ''' The iButtonIndex value is passed through to m_oFrmCode unchanged; this wrapper does not
       ''' interpret it.
       ''' </summary>
       Private Sub toolbarMenu_ButtonClick(ByVal sender As WinToolbarButton, _
                                   ByVal iButtonIndex As Integer, ByVal ev As EventArgs)

           Try
               Me.m_oFrmCode.toolBarMenu_ButtonClick(sender, iButtonIndex, ev)
           Catch exBusiness As BusinessException
               WinMsgForm.ShowError(exBusiness.MessageForUser, "")
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
           End Try
       End Sub

       ''' <summary>
       ''' Delegates to m_oFrmCode; a failure is only reported, and no state is reset.
       ''' </summary>
       Private Sub pictureUpToolTip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pictureUpToolTip.Click
           Try
               Me.m_oFrmCode.pictureupToolTip_Click()
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           Finally

           End Try
       End Sub

       ''' <summary>
       ''' Mirrors the up-arrow handler, with the same error reporting and no recovery step.
       ''' </summary>
       Private Sub picturedownToolTip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picturedownTooltip.Click
           Try
               Me.m_oFrmCode.picturedownToolTip_Click()
           Catch ex As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
           Catch ex As Exception
               LogClient.SaveErrorInRemoteLogFile(ex)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           Finally
           End Try
       End Sub

   End Class
