' Event handlers for a technical-data form that hand each control change to the helper object
' m_oFrmCode and then, under one shared guard, have it recalculate the complexity data. That guard
' requires the surface-editing menu item to be disabled and GroupBoxComplejidad to be in View
' mode. Every handler catches LogSavedException and shows its message, while any other exception
' is written to the remote log and a default error is shown. The two ItemCheck handlers
' unsubscribe themselves while they set check states, so SetItemCheckState does not raise the same
' event again.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.DatosTecnicos

Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports Generic.Security

Partial Public Class FormDatosTecnicosNuevoCalculo
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider


#Region "variables de clase"
    Public Delegate Sub BeforeCloseAction()
    Public Delegate Sub FinalizingAction()
    ''' <summary>
    ''' Carries the same three values that FormDatosTecnicos_Activated raises on activation:
    ''' expediente id, document id and form name.
    ''' </summary>
    Public Delegate Sub FormFocoDatosTecnicosAExploradorEventHandler(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFormName As String)

#End Region

#Region "propiedades de clase"


#End Region

#Region "Eventos"

    ''' <summary>
    ''' The helper first reacts to the demolition flag; only then is complexity recalculated, so the
    ''' recalculation sees the state the helper has just set.
    ''' </summary>
    Private Sub chkDemolicionParcial_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDemolicionParcial.CheckedChanged
        Try
            m_oFrmCode.chkDemolicionParcial_CheckedChanged()
            ' Complexity is recalculated only while surface editing is off and the complexity
            ' group is only displayed. Several handlers below repeat this same guard.
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = DisplayModes.View Then _
                m_oFrmCode.ActualizarDatosComplejidad()
        Catch ex As LogSavedException
            ' A LogSavedException arrives with a message that can be shown to the user, so it is
            ' shown without logging it again.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is first saved to the remote log, and then only the generic
            ' default error text is shown.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the item's state changes. The handler detaches itself so its own
    ''' SetItemCheckState calls below do not re-enter it.
    ''' </summary>
    Private Sub checkedListReformasParciales_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles checkedListReformasParciales.ItemCheck
        Try
            RemoveHandler checkedListReformasParciales.ItemCheck, AddressOf checkedListReformasParciales_ItemCheck

            ' For title document type 53, the two revoca adaptation reform values cannot be
            ' checked: NewValue is forced to Unchecked. The test uses the list's SelectedValue,
            ' not the item at e.Index.
            If m_iIdTipoDocumentoTitulo = 53 Then
                If (Me.checkedListReformasParciales.SelectedValue IsNot Nothing) Then
                    If Me.checkedListReformasParciales.SelectedValue = TiposReformasRevoca.REVOCA_ADAPTACION_LOCAL_POR_REFORMA_DEL_MISMO_AYTO OrElse Me.checkedListReformasParciales.SelectedValue = TiposReformasRevoca.REVOCA_ADAPTACION_LOCAL_PARA_LEGALIZAR_REFORMA Then
                        e.NewValue = CheckState.Unchecked
                    End If
                End If

            End If

            ' The new state is written onto the item now, so that ActualizarDatosComplejidad below
            ' reads the updated checks rather than the state from before the event.
            If e.NewValue = CheckState.Checked Then

                Me.checkedListReformasParciales.SetItemCheckState(e.Index, CheckState.Checked)
            Else
                Me.checkedListReformasParciales.SetItemCheckState(e.Index, CheckState.Unchecked)
            End If

            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = DisplayModes.View Then _
                m_oFrmCode.ActualizarDatosComplejidad()

            ' Re-attached before the visibility logic. The Finally block removes and adds the
            ' handler once more, so on every path exactly one subscription is left, never two.
            AddHandler checkedListReformasParciales.ItemCheck, AddressOf checkedListReformasParciales_ItemCheck

            ' Checking the Instalaciones reform clears every installation-type tick and shows that
            ' list only if the reform list itself is visible. Any other change shows the list only
            ' when the helper reports an installations reform.
            If Me.checkedListReformasParciales.SelectedItems.Count > 0 AndAlso Me.checkedListReformasParciales.SelectedValue = ComponentesDeServidor.RegistroDocumental.DatosTecnicos.TiposReformasNuevoCalculo.Instalaciones AndAlso e.NewValue = CheckState.Checked Then
                Dim i As Integer
                ' For example, with 3 installation types, items 0 to 2 are unticked; with no items
                ' the loop does nothing.
                For i = 0 To Me.CheckedListTiposInstalaciones.Items.Count - 1
                    Me.CheckedListTiposInstalaciones.SetItemChecked(i, False)
                Next
                Me.CheckedListTiposInstalaciones.Visible = Me.checkedListReformasParciales.Visible
                ' The label stays visible when either the checked list or the text box for
                ' installation types is visible.
                LabeltipoInstalaciones.Visible = Me.CheckedListTiposInstalaciones.Visible Or Me.txtTiposInstalaciones.visible
            Else
                If Me.checkedListReformasParciales.Visible AndAlso Me.m_oFrmCode.EsReformaInstalaciones Then
                    Me.CheckedListTiposInstalaciones.Visible = True
                Else
                    Me.CheckedListTiposInstalaciones.Visible = False
                End If
                LabeltipoInstalaciones.Visible = Me.CheckedListTiposInstalaciones.Visible Or Me.txtTiposInstalaciones.visible
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' Removing before adding keeps the subscription count at one, even though the handler
            ' was already re-added in the Try block.
            RemoveHandler checkedListReformasParciales.ItemCheck, AddressOf checkedListReformasParciales_ItemCheck
            AddHandler checkedListReformasParciales.ItemCheck, AddressOf checkedListReformasParciales_ItemCheck
        End Try
    End Sub

    Private Sub cmbElementosSingulares_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbElementosSingulares.SelectedIndexChanged
        Try

            ' A change of singular element in the combo only triggers the guarded complexity
            ' recalculation.
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = DisplayModes.View Then _
            m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub chkCambioUso_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCambioUso.CheckedChanged
        Try

            ' The helper handles the change-of-use flag before the guarded recalculation, so
            ' complexity reflects its changes.
            m_oFrmCode.chkCambioUso_CheckedChanged()

            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = DisplayModes.View Then _
                m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Raises the focus event on every activation so listeners learn which expediente, document and
    ''' form is active.
    ''' </summary>
    Private Sub FormDatosTecnicos_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            ' A LogSavedException is ignored and other errors are only logged. Activating the form
            ' therefore never opens an error dialog.
            RaiseEvent FormFocoDatosTecnicosAExplorador(Me.IdExpediente, Me.IdDocumento, Me.Name)
        Catch ex As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The refresh runs only while its menu item is enabled. The wait cursor is set only in that
    ''' case, but Finally always restores the default cursor, even after an error.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.m_oWCMrefrescar.Enabled = True Then
                Me.Cursor = Cursors.WaitCursor
                MenuRefrescar(sender, e)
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

    ''' <summary>
    ''' Menu handler that passes deletion of building technical data to the helper, with the
    ''' standard error handling.
    ''' </summary>
    Protected Sub MenuEliminarDatosTecnicosEdificacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.MenuEliminarDatosTecnicosEdificacion()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the documentation list first and the partial-reforms list second. If the first
    ''' throws, the second is skipped and the error is shown.
    ''' </summary>
    Public Sub ActualizarCheckedLists()
        Try
            m_oFrmCode.ActualizarCheckedListDocumentacionVisada()
            m_oFrmCode.ActualizarCheckedListReformasParciales()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu handler that passes deletion of surface lines to the helper.
    ''' </summary>
    Protected Sub MenuEliminarLineasSuperficies(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.MenuEliminarLineasSuperficies()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' A change of the direction flag only triggers the guarded complexity recalculation.
    ''' </summary>
    Private Sub chkDireccionVisada_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDireccionVisada.CheckedChanged
        Try
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = DisplayModes.View Then _
                m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Selection changes in the singular-elements list also recalculate complexity under the same
    ''' guard.
    ''' </summary>
    Private Sub CheckedListElementosSingulares_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckedListElementosSingulares.SelectedIndexChanged
        Try
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = DisplayModes.View Then _
            m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the reforms handler: detach, apply NewValue at once so the recalculation
    ''' sees it, then re-attach in Finally on every path.
    ''' </summary>
    Private Sub CheckedListTiposInstalaciones_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles CheckedListTiposInstalaciones.ItemCheck
        Try
            RemoveHandler CheckedListTiposInstalaciones.ItemCheck, AddressOf CheckedListTiposInstalaciones_ItemCheck
            If e.NewValue = CheckState.Checked Then
                Me.CheckedListTiposInstalaciones.SetItemCheckState(e.Index, CheckState.Checked)
            Else
                Me.CheckedListTiposInstalaciones.SetItemCheckState(e.Index, CheckState.Unchecked)
            End If
            ' Repaints the list so the explicitly set check state shows immediately.
            Me.CheckedListTiposInstalaciones.Refresh()
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = DisplayModes.View Then
                m_oFrmCode.ActualizarDatosComplejidad()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            AddHandler CheckedListTiposInstalaciones.ItemCheck, AddressOf CheckedListTiposInstalaciones_ItemCheck
        End Try
    End Sub

    ''' <summary>
    ''' One hover handler is shared by the checkboxes, radio buttons and checked lists listed in the
    ''' Handles clause, and each of them reactivates the tooltip through the helper.
    ''' </summary>
    Private Sub chk_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtModificacionesNoSustanciales.MouseHover, _
                                                                                            chkDemolicionParcial.MouseHover, _
                                                                                            chkDireccionVisada.MouseHover, _
                                                                                            chkEdificacion.MouseHover, _
                                                                                            checkedListReformasParciales.MouseHover, _
                                                                                            chkCambioUso.MouseHover, _
                                                                                            ChkReformaCompleta.MouseHover, _
                                                                                            chkReformaParcial.MouseHover, _
                                                                                            checkedListDocumentacionVisada.MouseHover, _
                                                                                            ChkSuperficiesNoRequierenRevisionNormativa.MouseHover, _
                                                                                            rbtModificacionesSustanciales.MouseHover
        Try
            m_oFrmCode.ReactivarToolTip()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Recalculates only after the helper's load flag is set, the text is numeric and there is at
    ''' least one housing use. For example, "" or "abc" fails IsNumeric, and a Nothing or empty use
    ''' list skips the call.
    ''' </summary>
    Private Sub txtNumeroViviendas_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumeroViviendas.TextChanged
        Try
            ' This inner Try swallows a LogSavedException from the recalculation without showing
            ' anything. Only other exceptions reach the outer catches.
            Try
                If m_oFrmCode.m_bFormLoad Then
                    If IsNumeric(txtNumeroViviendas.Text) Then
                        If m_oFrmCode.m_UsosVivienda IsNot Nothing AndAlso m_oFrmCode.m_UsosVivienda.Count > 0 Then
                            m_oFrmCode.ActualizarDatosComplejidad()
                        End If
                    End If
                End If
            Catch ex As Generic.Log.LogSavedException
            End Try

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
