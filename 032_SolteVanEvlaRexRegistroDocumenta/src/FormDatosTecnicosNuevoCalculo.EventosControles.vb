' Event handlers for the form's controls and menus, almost all of which hand the work to
' m_oFrmCode; that object holds the document and file identifiers and the calculation logic.
' Several controls that change calculation data also trigger a refresh of the complexity data, but
' only when the surfaces editor is disabled and the complexity group is in Edit mode.
' MenuAprobadoAdmITES is the only handler that writes data itself: it inserts document states
' through a Documento instance. Every handler uses the same two-branch exception pattern, so a
' failure shows an error box instead of escaping the UI event.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.RegistroDocumental.Entidades
Imports Gui.Toolbars
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex

Partial Public Class FormDatosTecnicosNuevoCalculo
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

#Region "Variables de clase publicas"

#End Region

#Region "Manejadores de la cabecera"
    ''' <summary>
    ''' Moves the form to the previous document through m_oFrmCode. It has no Handles clause, so it
    ''' runs only when attached as a delegate, which its EventHandler-compatible signature allows.
    ''' </summary>
    Public Sub Menuanterior(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.PreviousDocumento()
        Catch ex As Generic.Log.LogSavedException
            ' For LogSavedException the handler shows the exception's own message and does not
            ' call the remote log. Every other exception takes the next branch.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is written to the remote log first, and then the user sees only
            ' the default error text, without ex.Message. The same split is repeated in every
            ' handler of this class.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    '''     Indicamos que el código está baremado, económicos confirmados y está revisado por Admnitivam. 
    '''     Lo declaramos como revisado por Admnitivam.
    '''     Indicamos que se puede desconfirmar para volverlo a corregir y mandarlo al arquitecto
    ''' </summary>
    Public Sub MenuAprobadoAdmITES(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Created before the Try so the Finally block can release the reference whatever happens.
        Dim oCGestionDocumento As New Documento
        Try
            ' Only a Yes answer goes on. No inserts nothing and shows no further message.
            If WinMsgForm.ShowQuestion("Indicarese que o documento está baremado, datos económicos confirmados e ten a revisión administrativa. ¿Desexa continuar?", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                ' The three states are inserted one call at a time, in this order: Baremado,
                ' AprobadoAdministrativo, DatosEconomicosIntroducidos. Each call stamps the
                ' connected user, passed inside an object array. If one call throws, the later
                ' ones are skipped and the catch blocks do not remove the ones already inserted,
                ' so the document can be left with only the first state, or the first two.
                oCGestionDocumento.InsertarEstadoDocumento(m_oFrmCode.m_iIdDocumento, _
                                                                   m_oFrmCode.m_iIdExpediente, _
                                                                   ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Baremado, _
                                                                   New Object() {EstadoDeUsuario.UsuarioConectado})
                oCGestionDocumento.InsertarEstadoDocumento(m_oFrmCode.m_iIdDocumento, _
                                                                m_oFrmCode.m_iIdExpediente, _
                                                                ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AprobadoAdministrativo, _
                                                                New Object() {EstadoDeUsuario.UsuarioConectado})

                ' The document and file ids are read from m_oFrmCode at each call, so all three
                ' inserts target the document the form is showing at that moment.
                oCGestionDocumento.InsertarEstadoDocumento(m_oFrmCode.m_iIdDocumento, _
                                                     m_oFrmCode.m_iIdExpediente, _
                                                     ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.DatosEconomicosIntroducidos, _
                                                     New Object() {EstadoDeUsuario.UsuarioConectado})
            End If
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' Only clears the local reference; no disposal is done here.
            oCGestionDocumento = Nothing
        End Try
    End Sub

    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            ' Saving is delegated completely; this form does no validation of its own before the
            ' call.
            Me.m_oFrmCode.btnGuardar_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' Cancel is delegated to m_oFrmCode in the same way as save, with the same error
            ' handling.
            Me.m_oFrmCode.btnCancelar_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region
   
    Private Sub chkElementosSingulares_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkElementosSingulares.CheckedChanged
        Try
            ' The controller handler runs first, so the refresh below sees whatever state it
            ' changed. The refresh then runs only when both conditions hold. For example, with the
            ' surfaces editor enabled nothing is refreshed whatever the display mode, and with it
            ' disabled but the group not in Edit mode nothing is refreshed either.
            Me.m_oFrmCode.chkElementosSingulares_CheckedChanged()
            'Si no hay CDV en grid de superficies volvemos a actualizar los datos de complejidad
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub chkEdificacion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEdificacion.CheckedChanged
        Try
            ' Same order as the other checkboxes: the controller updates its state from the
            ' checkbox first, and then the conditional complexity refresh may run.
            Me.m_oFrmCode.chkEdificacion_CheckedChanged()
            'Si no hay CDV en grid de superficies volvemos a actualizar los datos de complejidad
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub chkReformaParcial_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkReformaParcial.CheckedChanged
        Try
            ' Delegates to the matching controller method and then applies the same conditional
            ' complexity refresh.
            Me.m_oFrmCode.chkReformaParcial_CheckedChanged()
            'Si no hay CDV en grid de superficies volvemos a actualizar los datos de complejidad
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Wired through Handles to ChkSuperficiesNoRequierenRevisionNormativa and forwarded to
    ''' ChkSuperficiesNoRequiereCambioNormativa_CheckedChanged, whatever the method's own name
    ''' suggests.
    ''' </summary>
    Private Sub chkEsSupNoRequiereRevNormativa_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkSuperficiesNoRequierenRevisionNormativa.CheckedChanged
        Try
            Me.m_oFrmCode.ChkSuperficiesNoRequiereCambioNormativa_CheckedChanged()
            'Si no hay CDV en grid de superficies volvemos a actualizar los datos de complejidad
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub chkReformaCompleta_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkReformaCompleta.CheckedChanged
        Try
            ' Forwards to chkreformaCompleta_CheckedChanged. VB names are case-insensitive, so the
            ' lower-case spelling still binds to the controller method.
            Me.m_oFrmCode.chkreformaCompleta_CheckedChanged()
            'Si no hay CDV en grid de superficies volvemos a actualizar los datos de complejidad
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub chkObraNueva_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkObraNueva.CheckedChanged
        Try
            ' Delegates to the controller and then applies the same conditional complexity refresh
            ' as the other work-type checkboxes.
            Me.m_oFrmCode.chkObraNueva_CheckedChanged()
            'Si no hay CDV en grid de superficies volvemos a actualizar los datos de complejidad
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' WinForms raises ItemCheck before the item's state changes, so inside this handler the list
    ''' still reports the old value and only e.NewValue carries the pending one.
    ''' </summary>
    Private Sub checkedListDocumentacionVisada_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles checkedListDocumentacionVisada.ItemCheck
        Try
            ' The controller receives e while the list still holds the old state, so it can
            ' compare e.CurrentValue with e.NewValue.
            Me.m_oFrmCode.checkedListDocumentacionVisada_ItemCheck(e)

            ' SetItemCheckState raises ItemCheck again, so the handler is detached first. Without
            ' this step the call below would re-enter this method over and over.
            RemoveHandler checkedListDocumentacionVisada.ItemCheck, AddressOf checkedListDocumentacionVisada_ItemCheck
            Try

            ' Applying the new value now makes the list's checked items match e.NewValue before
            ' the complexity refresh reads them. An Indeterminate NewValue falls to the Else
            ' branch and is stored as Unchecked.
            If e.NewValue = CheckState.Checked Then
                checkedListDocumentacionVisada.SetItemCheckState(e.Index, CheckState.Checked)
            Else
                checkedListDocumentacionVisada.SetItemCheckState(e.Index, CheckState.Unchecked)
            End If

            'Si no hay CDV en grid de superficies volvemos a actualizar los datos de complejidad
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()

            Finally
            ' The Finally block reattaches the handler even when the refresh throws, so later
            ' clicks are still handled. The exception then reaches the outer catch blocks.
            AddHandler checkedListDocumentacionVisada.ItemCheck, AddressOf checkedListDocumentacionVisada_ItemCheck
            End Try

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Manejadores de los menus"

    ''' <summary>
    ''' Permite editar los datos de costes, de superficies y de técnicos del cálculo
    ''' </summary>
    Protected Sub MenuEditarCalculo(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Delegates the switch to edit mode for the costs, surfaces and technicians data to
            ' the controller.
            Me.m_oFrmCode.MenuEditarCalculo()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ConfirmarCalculo(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Confirmation of the calculation is decided entirely by m_oFrmCode. This method only
            ' wraps the call in the shared error handling.
            Me.m_oFrmCode.ConfirmarCalculo()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub MuestraConceptosEconomicos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Declared Overridable, so a derived form can replace how the economic concepts are
            ' shown while keeping the same delegate signature.
            Me.m_oFrmCode.MuestraConceptosEconomicos()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub m_oFrmCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFrmCode.FormShow
        Try
            ' Relays the controller's FormShow event to this form's OnFormShow, passing frm and
            ' bTieneHijos unchanged, so the child form is shown by the window that owns the
            ' controls.
            Me.OnFormShow(frm, bTieneHijos)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuMuestraVisar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' This menu handler forwards to MenuVisar on the controller; its own name differs from
            ' the method it calls.
            Me.m_oFrmCode.MenuVisar()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Muestra mensaje de control sobre la validación de los textbox que solo admiten números
    ''' </summary>
    ''' <remarks>Se muestra mensaje. El mensaje no se guarda en el Log</remarks>
    Private Sub txtCdvFinal_TextIsNotNumberException(ByVal sMessage As String) Handles txtCdvFinal.TextIsNotNumberException
        Try
            ' Passes the offending textbox itself along with the message, so the controller knows
            ' which field rejected a non-numeric entry.
            m_oFrmCode.TextIsNotNumberException(txtCdvFinal, sMessage)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Muestra mensaje de control sobre la validación de los textbox que solo admiten números
    ''' </summary>
    ''' <remarks>Se muestra mensaje. El mensaje no se guarda en el Log</remarks>
    Private Sub txtPrecioFinal_TextIsNotNumberException(ByVal sMessage As String) Handles txtPrecioFinal.TextIsNotNumberException
        Try
            ' Same forwarding as the other numeric fields, identifying txtPrecioFinal as the
            ' source.
            m_oFrmCode.TextIsNotNumberException(txtPrecioFinal, sMessage)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Muestra mensaje de control sobre la validación de los textbox que solo admiten números
    ''' </summary>
    ''' <remarks>Se muestra mensaje. El mensaje no se guarda en el Log</remarks>
    Private Sub textboxPem_TextIsNotNumberException(ByVal sMessage As String) Handles txtPEM.TextIsNotNumberException
        Try
            ' Same forwarding, identifying txtPEM as the field that raised the validation event.
            m_oFrmCode.TextIsNotNumberException(txtPEM, sMessage)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Muestra mensaje de control sobre la validación de los textbox que solo admiten números
    ''' </summary>
    ''' <remarks>Se muestra mensaje. El mensaje no se guarda en el Log</remarks>
    Private Sub textboxNumeroViviendas_TextIsNotNumberException(ByVal sMessage As String) Handles txtNumeroViviendas.TextIsNotNumberException
        Try
            ' Same forwarding, identifying txtNumeroViviendas as the source.
            m_oFrmCode.TextIsNotNumberException(txtNumeroViviendas, sMessage)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Muestra mensaje de control sobre la validación de los textbox que solo admiten números
    ''' </summary>
    ''' <remarks>Se muestra mensaje. El mensaje no se guarda en el Log</remarks>
    Private Sub textboxNumeroViviendasAfectadas_TextIsNotNumberException(ByVal sMessage As String) Handles txtNumeroViviendasAfectadas.TextIsNotNumberException
        Try
            ' Same forwarding, identifying txtNumeroViviendasAfectadas as the source.
            m_oFrmCode.TextIsNotNumberException(txtNumeroViviendasAfectadas, sMessage)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "TEVEOS DATOS ECC"

    Private Sub txtCdvFinal_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCdvFinal.LostFocus
        Try
            ' When the user leaves the field, the controller processes the typed value. Any error
            ' it raises is shown through the shared pattern and does not block the focus change.
            Me.m_oFrmCode.txtCdvFinal_LostFocus()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub txtPrecioFinal_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPrecioFinal.LostFocus
        Try
            ' Processing on focus loss follows the same pattern as txtCdvFinal, through the
            ' controller's own method for this field.
            Me.m_oFrmCode.txtPrecioFinal_LostFocus()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub txtCdvFinal_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCdvFinal.TextChanged
        Try
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region


#Region "Llamar actualziar datos de complejidad"

#Region "CORE-1309 Actualizar datos de complejidad"

#Region "Evento de selección de radiobutton de modificaciones del calculo económico de admnitivam"
    ''' <summary>
    ''' Unlike the checkboxes, the radio buttons call no per-control controller method, only the
    ''' conditional refresh. CheckedChanged fires both when a button becomes checked and when it
    ''' becomes unchecked.
    ''' </summary>
    Private Sub rbtModificacionesSustanciales_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtModificacionesSustanciales.CheckedChanged
        Try
            'CORE-1309 Actualizar datos de complejidad
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' If the two radio buttons share a container, one switch between them raises CheckedChanged on
    ''' each, so the refresh can run twice in a row.
    ''' </summary>
    Private Sub rbtModificacionesNoSustanciales_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtModificacionesNoSustanciales.CheckedChanged
        Try
            'CORE-1309 Actualizar datos de complejidad
            If Not m_oWCMEditarSuperficies.Enabled And GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then m_oFrmCode.ActualizarDatosComplejidad()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region
#End Region
#End Region

End Class
