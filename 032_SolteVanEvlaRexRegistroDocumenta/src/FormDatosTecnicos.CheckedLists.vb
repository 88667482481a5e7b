' Event handlers for the technical-data form's check boxes, checked lists and menu commands; each
' one hands the real work to m_oFrmCode and adds only UI state on top. Most handlers end by
' recomputing the complexity data through m_oFrmCode.ActualizarDatosComplejidad, and only when
' m_oWCMEditarSuperficies is disabled and GroupBoxComplejidad is in Edit mode. The two ItemCheck
' handlers detach themselves while they set the check state, then reattach in a Finally. Errors
' follow one pattern: a Log.LogSavedException is already logged, so only its message is shown; any
' other exception is first saved to the remote log, then a generic error is shown.
Imports Gui.Forms
Imports Generic
Imports System.Windows.Forms
Imports Generic.Log.Client
Imports Generic.Resources
Imports SolteVan.EvlaRex.RegistroDocumental.ComponentesListView
Imports SolteVan.EvlaRex.RegistroDocumental.FormDatosTecnicosCode
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.RegistroDocumental.TablasDocumentos

Partial Public Class FormDatosTecnicos
    Inherits WinForm
    Implements IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

#Region "Properties"

#End Region

#Region "Fields"

#Region "Controls"

#End Region

#End Region

#Region "Programador"

    ''' <summary>
    ''' Delegado para la ejecución de métodos antes del cierre 
    ''' </summary>
    Public Delegate Sub BeforeCloseAction()

    ''' <summary>
    ''' Delegado para la ejecución de métodos al finalizar un proceso (con independencia de que se haya acpetado o cancelado).
    ''' </summary>
    Public Delegate Sub FinalizingAction()

    ''' <summary>
    ''' Signature of the FormFocoDatosTecnicosAExplorador event, which carries the expediente id,
    ''' the document id and the form's Name.
    ''' </summary>
    Public Delegate Sub FormFocoDatosTecnicosAExploradorEventHandler(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFormName As String)

    ''' <summary>
    ''' Ordena aotualizar los datos de complejidad al cambiar el estado del check Demolicion Parcial
    ''' </summary>
    Private Sub chkDemolicionParcial_CheckedChanged(sender As Object, e As EventArgs) Handles chkDemolicionParcial.CheckedChanged
        Try
            ' m_oFrmCode reacts to the new check state first, so the complexity recalculation
            ' below sees that result.
            m_oFrmCode.chkDemolicionParcial_CheckedChanged()
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode() = Gui.DisplayModes.Edit Then Call m_oFrmCode.ActualizarDatosComplejidad()
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the CheckedListBox applies e.NewValue, so reading the list here would
    ''' still give the old state.
    ''' </summary>
    Private Sub checkedListReformasParciales_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles checkedListReformasParciales.ItemCheck
        Try
            ' SetItemCheckState raises ItemCheck again, and this handler would call itself without
            ' this removal.
            RemoveHandler checkedListReformasParciales.ItemCheck, AddressOf checkedListReformasParciales_ItemCheck
            Try

            ' For this title document type, checking the ReformaInterior item is refused by
            ' forcing the new value to Unchecked.
            If m_iIdTipoDocumentoTitulo = 53 Then
                If (checkedListReformasParciales.SelectedValue IsNot Nothing) Then
                    If (checkedListReformasParciales.SelectedValue = DatosTecnicos.TiposReformas.ReformaInterior) OrElse (checkedListReformasParciales.SelectedValue = DatosTecnicos.TiposReformas.ReformaInterior) Then
                        e.NewValue = CheckState.Unchecked
                    End If
                End If
            End If

            ' Applying the new value right away makes the list's checked items current before
            ' ActualizarDatosComplejidad reads them.
            If e.NewValue = CheckState.Checked Then
                checkedListReformasParciales.SetItemCheckState(e.Index, CheckState.Checked)
            Else
                checkedListReformasParciales.SetItemCheckState(e.Index, CheckState.Unchecked)
            End If

            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode() = Gui.DisplayModes.Edit Then Call m_oFrmCode.ActualizarDatosComplejidad()

            Finally
                ' Reattaching in a Finally keeps the handler wired even if the recalculation
                ' throws.
                AddHandler checkedListReformasParciales.ItemCheck, AddressOf checkedListReformasParciales_ItemCheck
            End Try

            ''''Activamos/desactivamos la lista de Intalaciones según el Tipo de Reforma seleccionada
            If (checkedListReformasParciales.SelectedItems.Count > 0) AndAlso (checkedListReformasParciales.SelectedValue = DatosTecnicos.TiposReformas.ReformaInterior) AndAlso e.NewValue = CheckState.Checked Then
                ' Each SetItemChecked call here passes through
                ' CheckedListTiposInstalaciones_ItemCheck.
                For i As Integer = 0 To CheckedListTiposInstalaciones.Items.Count - 1
                    CheckedListTiposInstalaciones.SetItemChecked(i, False)
                Next
                CheckedListTiposInstalaciones.Visible = checkedListReformasParciales.Visible
                ' The label stays shown while either the installation checked list or its text box
                ' is visible.
                Me.LabeltipoInstalaciones.Visible = CheckedListTiposInstalaciones.Visible Or Me.txtTiposInstalaciones.Visible
            Else
                ' Otherwise the installation list is shown only while the reform list is visible
                ' and its first item is checked, so this reads item 0 and needs the list to have
                ' at least one item.
                If checkedListReformasParciales.Visible AndAlso checkedListReformasParciales.GetItemChecked(0) Then
                    CheckedListTiposInstalaciones.Visible = True
                Else
                    CheckedListTiposInstalaciones.Visible = False
                End If
                Me.LabeltipoInstalaciones.Visible = CheckedListTiposInstalaciones.Visible Or Me.txtTiposInstalaciones.Visible
            End If
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Al actualizar los Elementos singulares, se ha de actualizar la tabla de datos de la complejidad de la vivienda
    ''' </summary>
    Private Sub cmbElementosSingulares_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbElementosSingulares.SelectedIndexChanged
        Try
            ' Changing the singular-elements selection only recomputes complexity, with the same
            ' edit-mode guard as the other handlers.
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode() = Gui.DisplayModes.Edit Then Call m_oFrmCode.ActualizarDatosComplejidad()
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub chkCambioUso_CheckedChanged(sender As Object, e As EventArgs) Handles chkCambioUso.CheckedChanged
        Try
            ' Same order as for demolicion parcial: m_oFrmCode updates first, then complexity is
            ' recomputed.
            m_oFrmCode.chkCambioUso_CheckedChanged()
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode() = Gui.DisplayModes.Edit Then Call m_oFrmCode.ActualizarDatosComplejidad()
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormDatosTecnicos_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Each activation tells listeners which expediente and document this form shows, with the
        ' form's Name, so the explorer can follow the focused form.
        Try
            RaiseEvent FormFocoDatosTecnicosAExplorador(Me.IdExpediente, Me.IdDocumento, Me.Name)
        Catch oLogEx As Log.LogSavedException
            ''' do nothing
        Catch ex As Exception
            ' Errors on activation never show a message; only exceptions not already logged are
            ' written to the remote log.
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            ''' do nothing
        End Try
    End Sub

    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Nothing is refreshed while the refresh command is disabled.
            If Me.m_oWCMrefrescar.Enabled Then
                Me.Cursor = Cursors.WaitCursor
                MenuRefrescar(sender, e)
            End If
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' The Finally always restores the default cursor, even when no refresh ran or
            ' MenuRefrescar failed.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Menu entry point; deleting the building's technical data is left entirely to m_oFrmCode.
    ''' </summary>
    Protected Sub MenuEliminarDatosTecnicosEdificacion(sender As Object, e As EventArgs)
        Try
            Call m_oFrmCode.MenuEliminarDatosTecnicosEdificacion()
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Carga y activa los Tree y los elementos Check de los diferentes CheckedList que contengan elementos que se establecen desde
    ''' la ficha del Titular de la licencia
    ''' </summary>
    Public Sub ActualizarCheckedLists()
        Try
            ' The visada documentation list is loaded before the partial reforms list, and an
            ' error in the first call skips the second.
            Call m_oFrmCode.ActualizarCheckedListDocumentacionVisada()
            Call m_oFrmCode.ActualizarCheckedListReformasParciales()
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu entry point; deleting surface lines is done in m_oFrmCode.
    ''' </summary>
    Protected Sub MenuEliminarLineasSuperficies(sender As Object, e As EventArgs)
        Try
            Call m_oFrmCode.MenuEliminarLineasSuperficies()
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza la tabla de datos de la complejidad de la vivienda
    ''' </summary>
    Private Sub chkDireccionVisada_CheckedChanged(sender As Object, e As EventArgs) Handles chkDireccionVisada.CheckedChanged
        Try
            ' Toggling direccion visada changes only the complexity data, under the usual
            ' edit-mode guard.
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode() = Gui.DisplayModes.Edit Then Call m_oFrmCode.ActualizarDatosComplejidad()
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub CheckedListElementosSingulares_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CheckedListElementosSingulares.SelectedIndexChanged
        Try
            ' A change in the singular-elements checked list triggers the same guarded
            ' recalculation.
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode() = Gui.DisplayModes.Edit Then Call m_oFrmCode.ActualizarDatosComplejidad()
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the partial reforms handler, with no filtering of values.
    ''' </summary>
    Private Sub CheckedListTiposInstalaciones_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles CheckedListTiposInstalaciones.ItemCheck
        Try
            ' The handler is removed so that SetItemCheckState below does not raise ItemCheck into
            ' this handler again.
            RemoveHandler CheckedListTiposInstalaciones.ItemCheck, AddressOf CheckedListTiposInstalaciones_ItemCheck
            Try

            If e.NewValue = CheckState.Checked Then
                CheckedListTiposInstalaciones.SetItemCheckState(e.Index, CheckState.Checked)
            Else
                CheckedListTiposInstalaciones.SetItemCheckState(e.Index, CheckState.Unchecked)
            End If
            ' Refresh repaints the list so the new check shows at once.
            CheckedListTiposInstalaciones.Refresh()

            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode() = Gui.DisplayModes.Edit Then Call m_oFrmCode.ActualizarDatosComplejidad()

            Finally
                ' The Finally restores the handler whatever happened in the recalculation.
                AddHandler CheckedListTiposInstalaciones.ItemCheck, AddressOf CheckedListTiposInstalaciones_ItemCheck
            End Try
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves the hover of eleven option controls; each hover asks m_oFrmCode to
    ''' reactivate the tooltip.
    ''' </summary>
    Private Sub chk_MouseHover(sender As Object, e As EventArgs) Handles chkReformaCompleta.MouseHover, rbtModificacionesNoSustanciales.MouseHover, rbtModificacionesSustanciales.MouseHover, chkEdificacion.MouseHover, chkDemolicionParcial.MouseHover, checkedListReformasParciales.MouseHover, checkedListDocumentacionVisada.MouseHover, chkCambioUso.MouseHover, chkReformaParcial.MouseHover, chkDireccionVisada.MouseHover, ChkSuperficiesNoRequierenRevisionNormativa.MouseHover
        Try
            m_oFrmCode.ReactivarToolTip()
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub txtNumeroViviendas_TextChanged(sender As Object, e As EventArgs) Handles txtNumeroViviendas.TextChanged
        Try
            Try
                ' Complexity is recomputed only after m_oFrmCode.m_bFormLoad is set, the text is
                ' numeric and at least one housing use is loaded. For example "12" triggers it,
                ' while "" or "1a" are skipped. A LogSavedException raised here is swallowed by
                ' the inner Try, so typing shows no message, while any other exception reaches the
                ' outer handlers.
                If m_oFrmCode.m_bFormLoad AndAlso IsNumeric(txtNumeroViviendas.Text) AndAlso m_oFrmCode.m_UsosVivienda IsNot Nothing AndAlso m_oFrmCode.m_UsosVivienda.Count > 0 Then m_oFrmCode.ActualizarDatosComplejidad()
            Catch oLogEx As Log.LogSavedException
            End Try
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu handler; moving to the next document is done by m_oFrmCode.NextDocumento.
    ''' </summary>
    Public Sub Menusiguiente(sender As Object, e As EventArgs)
        Try
            m_oFrmCode.NextDocumento()
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu handler; moving to the previous document is done by m_oFrmCode.PreviousDocumento.
    ''' </summary>
    Public Sub Menuanterior(sender As Object, e As EventArgs)
        Try
            m_oFrmCode.PreviousDocumento()
        Catch oLogEx As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
