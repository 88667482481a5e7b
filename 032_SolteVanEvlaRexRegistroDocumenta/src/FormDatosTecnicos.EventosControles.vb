' Handles the technical-data form's control events and menu commands, mostly by passing each one
' on to m_oFrmCode, the object that holds the form's logic and the current document and expediente
' IDs. Every handler uses the same two-level catch: a LogSavedException shows the default error
' with its message, and any other exception is first written to the remote log and then shown as
' the bare default error. Changes to the work-type checkboxes, the visa-documentation list and the
' modification radio buttons also ask m_oFrmCode to recalculate the complexity data. That
' recalculation runs only while m_oWCMEditarSuperficies is disabled and GroupBoxComplejidad is in
' edit mode. One menu handler skips m_oFrmCode's logic and writes document states itself through a
' Documento object.
Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms
Imports Gui
Imports System.Data.SqlClient
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.InformesEImpresion

Partial Public Class FormDatosTecnicos
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider


#Region "Menú contextual"

    'Menu contextual

#End Region

    ''' <summary>
    ''' Has no Handles clause, but its signature fits EventHandler, so it can be attached to a menu
    ''' item. If the user answers No, nothing is written. If the user answers Yes, three states are
    ''' inserted for the same document and expediente, in the order AprobadoTecnico, Pagado,
    ''' DatosEconomicosIntroducidos, and each one is tagged with the connected user. If one
    ''' insertion throws, the states after it are skipped, and this method does not undo the ones
    ''' already written.
    ''' </summary>
    Public Sub MenuAprobadoAdmITES(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oEstadosDocumento As New Documento()
        Try
            If WinMsgForm.ShowQuestion("Indicarese que o documento está baremado, datos económicos confirmados e ten a revisión administrativa. ¿Desexa continuar?", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                ' Both IDs are read from m_oFrmCode on every call, so all three states refer to
                ' the document and expediente currently loaded in the form.
                oEstadosDocumento.InsertarEstadoDocumento(m_oFrmCode.m_iIdDocumento, m_oFrmCode.m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AprobadoTecnico, New Object() {EstadoDeUsuario.UsuarioConectado})
                oEstadosDocumento.InsertarEstadoDocumento(m_oFrmCode.m_iIdDocumento, m_oFrmCode.m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Pagado, New Object() {EstadoDeUsuario.UsuarioConectado})
                oEstadosDocumento.InsertarEstadoDocumento(m_oFrmCode.m_iIdDocumento, m_oFrmCode.m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.DatosEconomicosIntroducidos, New Object() {EstadoDeUsuario.UsuarioConectado})
            End If

        Catch ex As LogSavedException
            ' For this exception type only its message is shown; the method does no further
            ' logging, unlike the general branch below.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' The exception is logged remotely before the dialog appears, so the user sees only
            ' the generic resource text and no exception detail.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' This only drops the local reference; the Documento object is not disposed here.
            oEstadosDocumento = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' All save logic, including validation and persistence, lives in m_oFrmCode; this handler only
    ''' adds the shared error handling.
    ''' </summary>
    Private Sub buttonGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            m_oFrmCode.btnGuardar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling is delegated the same way as saving, so what happens to unsaved edits depends on
    ''' m_oFrmCode.btnCancelar_Click.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            m_oFrmCode.btnCancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' First m_oFrmCode's own handler updates the form for the checkbox, and only after that does
    ''' the complexity recalculation run, so it sees the updated state. The condition uses And,
    ''' which does not short-circuit, so both operands are always evaluated and
    ''' m_oWCMEditarSuperficies must not be Nothing. For example, if the surface-editing item is
    ''' enabled (Enabled = True), no recalculation happens even when the group box is in edit mode.
    ''' </summary>
    Private Sub chkElementosSingulares_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkElementosSingulares.CheckedChanged
        Try
            m_oFrmCode.chkElementosSingulares_CheckedChanged()
            If m_oWCMEditarSuperficies.Enabled = False And Me.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the singular-elements checkbox: delegate first, then recalculate complexity
    ''' under the same condition.
    ''' </summary>
    Private Sub chkEdificacion_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEdificacion.CheckedChanged
        Try
            m_oFrmCode.chkEdificacion_CheckedChanged()
            If m_oWCMEditarSuperficies.Enabled = False And Me.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same delegate-then-recalculate order as the other work-type checkboxes.
    ''' </summary>
    Private Sub chkReformaParcial_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkReformaParcial.CheckedChanged
        Try
            m_oFrmCode.chkReformaParcial_CheckedChanged()
            If m_oWCMEditarSuperficies.Enabled = False And Me.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The handler name, the control name and the m_oFrmCode method name all differ here, so search
    ''' for the control name when tracing this event.
    ''' </summary>
    Private Sub chkEsSupNoRequiereRevNormativa_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkSuperficiesNoRequierenRevisionNormativa.CheckedChanged
        Try
            m_oFrmCode.ChkSuperficiesNoRequiereCambioNormativa_CheckedChanged()
            If m_oWCMEditarSuperficies.Enabled = False And Me.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The m_oFrmCode method is called with a lowercase "reforma"; VB names are case-insensitive,
    ''' so this binds to the same member either way.
    ''' </summary>
    Private Sub chkReformaCompleta_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkReformaCompleta.CheckedChanged
        Try
            m_oFrmCode.chkreformaCompleta_CheckedChanged()
            If m_oWCMEditarSuperficies.Enabled = False And Me.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Last of the work-type checkboxes that share the delegate-then-recalculate pattern.
    ''' </summary>
    Private Sub chkObraNueva_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkObraNueva.CheckedChanged
        Try
            m_oFrmCode.chkObraNueva_CheckedChanged()
            If m_oWCMEditarSuperficies.Enabled = False And Me.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' ItemCheck is raised before the list changes the item, and e.NewValue holds the pending
    ''' state. The handler detaches itself, sets the item explicitly to that state, recalculates
    ''' complexity, and re-attaches itself. Without the detach, SetItemCheckState would raise
    ''' ItemCheck again and re-enter this method without end. For example, when the user ticks item
    ''' 2, e.NewValue is Checked and SetItemCheckState(2, Checked) runs with no handler attached.
    ''' </summary>
    Private Sub checkedListDocumentacionVisada_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles checkedListDocumentacionVisada.ItemCheck
        Try
            m_oFrmCode.checkedListDocumentacionVisada_ItemCheck(e)

            ' The handler is detached only after m_oFrmCode has seen the event, so m_oFrmCode
            ' handles each user click exactly once.
            RemoveHandler checkedListDocumentacionVisada.ItemCheck, AddressOf checkedListDocumentacionVisada_ItemCheck 'Quito y pongo el handler para que no se produzca un bucle
            Try
            ' Any state other than Checked, including Indeterminate, falls to the Unchecked
            ' branch, so this list only ever holds two states.
            If e.NewValue = CheckState.Checked Then
                checkedListDocumentacionVisada.SetItemCheckState(e.Index, CheckState.Checked)
            Else
                checkedListDocumentacionVisada.SetItemCheckState(e.Index, CheckState.Unchecked) 'No sé porque tengo que decirle esto si hay un DefaultValue False en"checkedListDocumentacionVisada"
            End If
            ' The recalculation sits inside the inner Try, so the handler is re-attached even if
            ' the recalculation throws.
            If m_oWCMEditarSuperficies.Enabled = False And Me.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()
            Finally
            ' Being in Finally, this runs on every path, so an exception in the set or the
            ' recalculation cannot leave the list without its ItemCheck handler.
            AddHandler checkedListDocumentacionVisada.ItemCheck, AddressOf checkedListDocumentacionVisada_ItemCheck
            End Try

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Menu handler without a Handles clause; it only adds error handling around
    ''' m_oFrmCode.MenuEditarCalculo.
    ''' </summary>
    Protected Sub MenuEditarCalculo(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oFrmCode.MenuEditarCalculo()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Confirm and unconfirm are separate entry points into m_oFrmCode; this form keeps no flag of
    ''' its own about whether the calculation is confirmed.
    ''' </summary>
    Private Sub ConfirmarCalculo(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oFrmCode.ConfirmarCalculo()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes the confirmation through m_oFrmCode, with the same error handling as the other
    ''' handlers.
    ''' </summary>
    Private Sub DesConfirmarCalculo(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oFrmCode.DesConfirmarCalculo()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overridable, so a derived form can replace how the economic concepts are shown while keeping
    ''' this error handling as a model.
    ''' </summary>
    Protected Overridable Sub MuestraConceptosEconomicos(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oFrmCode.MuestraConceptosEconomicos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' m_oFrmCode raises FormShow with a form and a flag saying whether it has child forms. Both
    ''' are passed unchanged to OnFormShow, so the window that hosts this form decides how the new
    ''' form is shown.
    ''' </summary>
    Private Sub m_oFrmCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFrmCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The handler name says "MuestraVisar", but it calls m_oFrmCode.MenuVisar.
    ''' </summary>
    Protected Sub MenuMuestraVisar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oFrmCode.MenuVisar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The numeric text boxes raise TextIsNotNumberException with a message. All five handlers pass
    ''' their own control and that message to one shared m_oFrmCode method, so every box responds to
    ''' non-numeric input in the same way.
    ''' </summary>
    Private Sub txtCdvFinal_TextIsNotNumberException(ByVal sMessage As String) Handles txtCdvFinal.TextIsNotNumberException
        Try
            m_oFrmCode.TextIsNotNumberException(txtCdvFinal, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same shared non-numeric handling, applied to the final-price box.
    ''' </summary>
    Private Sub txtPrecioFinal_TextIsNotNumberException(ByVal sMessage As String) Handles txtPrecioFinal.TextIsNotNumberException
        Try
            m_oFrmCode.TextIsNotNumberException(txtPrecioFinal, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The handler name uses "textboxPem", but the control it handles is txtPEM.
    ''' </summary>
    Private Sub textboxPem_TextIsNotNumberException(ByVal sMessage As String) Handles txtPEM.TextIsNotNumberException
        Try
            m_oFrmCode.TextIsNotNumberException(txtPEM, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same shared handling for the number-of-dwellings box.
    ''' </summary>
    Private Sub textboxNumeroViviendas_TextIsNotNumberException(ByVal sMessage As String) Handles txtNumeroViviendas.TextIsNotNumberException
        Try
            m_oFrmCode.TextIsNotNumberException(txtNumeroViviendas, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same shared handling for the affected-dwellings box.
    ''' </summary>
    Private Sub textboxNumeroViviendasAfectadas_TextIsNotNumberException(ByVal sMessage As String) Handles txtNumeroViviendasAfectadas.TextIsNotNumberException
        Try
            m_oFrmCode.TextIsNotNumberException(txtNumeroViviendasAfectadas, sMessage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The final value is handled when focus leaves the box, not on every keystroke, so m_oFrmCode
    ''' sees the finished entry.
    ''' </summary>
    Private Sub txtCdvFinal_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCdvFinal.LostFocus
        Try
            m_oFrmCode.txtCdvFinal_LostFocus()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Same as the previous handler, but for the final price, which has its own LostFocus logic in
    ''' m_oFrmCode.
    ''' </summary>
    Private Sub txtPrecioFinal_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrecioFinal.LostFocus
        Try
            m_oFrmCode.txtPrecioFinal_LostFocus()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub txtCdvFinal_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCdvFinal.TextChanged
        Try


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Unlike the checkboxes, no m_oFrmCode handler runs first; only the complexity recalculation
    ''' is triggered. If the two radio buttons share a container, switching between them raises
    ''' CheckedChanged on both, so the recalculation can run twice.
    ''' </summary>
    Private Sub rbtModificacionesSustanciales_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtModificacionesSustanciales.CheckedChanged
        Try
            If m_oWCMEditarSuperficies.Enabled = False And Me.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Mirror of the substantial-modifications handler, with the same condition and the same
    ''' recalculation.
    ''' </summary>
    Private Sub rbtModificacionesNoSustanciales_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtModificacionesNoSustanciales.CheckedChanged
        Try
            If m_oWCMEditarSuperficies.Enabled = False And Me.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


End Class
