' Event wiring for the technical-data form of a 2016 calculation: each menu, button, text-box,
' check-box, grid and form event is caught here and handed to the code object m_oFrmCode, which
' holds the document and file ids, the load flag and the real logic. Almost every handler follows
' one error pattern: a LogSavedException shows its own message, and any other exception is first
' saved to the remote log and then reported with the default error text. Several change handlers
' act only once m_oFrmCode.m_bFormLoad is set, so changes made while the form is still being
' filled do not trigger updates. Refresh runs Refrescar and then ModoConsulta, and closing
' disposes the top-level controls.
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Mensajes
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Arquitectos
Imports System.Web.Services
Imports SolteVan.EvlaRex.InformesEImpresion
Imports Generic.Security
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Syncfusion.Windows.Forms
Imports Generic.Resources.FileResources

Partial Public Class FormDatosTecnicosNuevoCalculo2016
    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider

#Region "Propiedades"
    ' Objeto Clase con el codigo del formulario

#End Region

#Region "Menús"

    ''' <summary>
    ''' Marks the document as administratively approved, with economic data entered and technically
    ''' approved, after a Yes/No question; answering No leaves the document untouched.
    ''' </summary>
    Public Sub MenuAprobadoAdmITES(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Created before the Try so that the Finally block can always release the reference, even
        ' when the question dialog itself throws.
        Dim oDoc As New Documento
        Try
            Dim sconfirm As DialogResult
            sconfirm = WinMsgForm.ShowQuestion("Indicarese que o documento está baremado, datos económicos confirmados e ten a revisión administrativa. ¿Desexa continuar?", MessageBoxButtons.YesNo)
            If sconfirm = Windows.Forms.DialogResult.Yes Then
                ' Three states are inserted one after another for the same document and file, each
                ' stamped with the connected user. If one insert throws, the later ones are
                ' skipped and the earlier ones are not undone in this method. The error then
                ' reaches the catch blocks below.
                Call oDoc.InsertarEstadoDocumento(m_oFrmCode.m_iIdDocumento, m_oFrmCode.m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AprobadoAdministrativo, New Object() {EstadoDeUsuario.UsuarioConectado})
                Call oDoc.InsertarEstadoDocumento(m_oFrmCode.m_iIdDocumento, m_oFrmCode.m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.DatosEconomicosIntroducidos, New Object() {EstadoDeUsuario.UsuarioConectado})
                Call oDoc.InsertarEstadoDocumento(m_oFrmCode.m_iIdDocumento, m_oFrmCode.m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AprobadoTecnico, New Object() {EstadoDeUsuario.UsuarioConectado})

            End If
        Catch ex As LogSavedException
            ' A LogSavedException carries a message that can be shown as is, so it is displayed
            ' without being logged again.
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is saved to the remote log before the user sees the generic
            ' error text.
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            oDoc = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Save button; the code object does the saving, and this handler only turns failures into
    ''' messages.
    ''' </summary>
    Private Sub buttonGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles buttonGuardar.Click
        Try
            Call m_oFrmCode.btnGuardar_Click()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cancel button, handed to the code object with the same error handling as Save.
    ''' </summary>
    Private Sub buttonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
              Handles buttonCancelar.Click
        Try
            Call m_oFrmCode.btnCancelar_Click()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu entry that puts the calculation into edit mode through the code object.
    ''' </summary>
    Protected Sub MenuEditarCalculo(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Call m_oFrmCode.MenuEditarCalculo()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>Menu "edit/calculate" of the surfaces (TextEditarCalcular), done by the code object.</summary>
    Protected Sub MenuEditar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Call m_oFrmCode.MenuEditar()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>Menu and link "add a use column" (TextAnadirColumnaCu), done by the code object.</summary>
    Protected Sub MenuAnadirUsos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Call m_oFrmCode.MenuAnadirUsos()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Confirms the calculation through the code object. The method is private and has no Handles
    ''' clause, so it must be attached to its menu item elsewhere in the class.
    ''' </summary>
    Private Sub ConfirmarCalculo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Call m_oFrmCode.ConfirmarCalculo()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Moves to the previous step or record through the code object's MenuAnterior.
    ''' </summary>
    Protected Sub Menuanterior(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Call m_oFrmCode.MenuAnterior()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of Menuanterior, moving forward through MenuSiguiente.
    ''' </summary>
    Protected Sub MenuSiguiente(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Call m_oFrmCode.MenuSiguiente()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overridable, so a derived form can replace how the economic concepts are shown. The base
    ''' version asks the code object.
    ''' </summary>
    Protected Overridable Sub MuestraConceptosEconomicos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Call m_oFrmCode.MuestraConceptosEconomicos()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The code object raises FormShow when it wants another form shown. This handler forwards that
    ''' form and the flag that says whether it has children to the form's OnFormShow, so the opening
    ''' happens on the form's side.
    ''' </summary>
    Private Sub m_oFrmCode_FormShow(frm As WinForm, bTieneHijos As Boolean) Handles m_oFrmCode.FormShow
        Try
            Call OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Visa menu; the name says "show", but the call goes to the code object's MenuVisar.
    ''' </summary>
    Protected Sub MenuMuestraVisar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Call m_oFrmCode.MenuVisar()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' Raised by the text box when it rejects non-numeric input. The box itself is passed along so
    ''' the code object knows which field failed and can deal with it there.
    ''' </summary>
    Private Sub txtCdvFinal_TextIsNotNumberException(ByVal sMessage As String) Handles txtCdvFinal.TextIsNotNumberException
        Try
            Call m_oFrmCode.TextIsNotNumberException(txtCdvFinal, sMessage)
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Same as for txtCdvFinal, for the final price field.
    ''' </summary>
    Private Sub txtPrecioFinal_TextIsNotNumberException(ByVal sMessage As String) Handles txtPrecioFinal.TextIsNotNumberException
        Try
            Call m_oFrmCode.TextIsNotNumberException(txtPrecioFinal, sMessage)
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Same non-numeric handling, for the PEM field.
    ''' </summary>
    Private Sub textboxPem_TextIsNotNumberException(ByVal sMessage As String) Handles txtPEM.TextIsNotNumberException
        Try
            Call m_oFrmCode.TextIsNotNumberException(txtPEM, sMessage)
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Same non-numeric handling, for the number of dwellings.
    ''' </summary>
    Private Sub textboxNumeroViviendas_TextIsNotNumberException(ByVal sMessage As String) Handles txtNumeroViviendas.TextIsNotNumberException
        Try
            Call m_oFrmCode.TextIsNotNumberException(txtNumeroViviendas, sMessage)
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same non-numeric handling, for the number of affected dwellings.
    ''' </summary>
    Private Sub textboxNumeroViviendasAfectadas_TextIsNotNumberException(ByVal sMessage As String) Handles txtNumeroViviendasAfectadas.TextIsNotNumberException
        Try
            Call m_oFrmCode.TextIsNotNumberException(txtNumeroViviendasAfectadas, sMessage)
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' On leaving the final CDV field, the code object handles the value entered there.
    ''' </summary>
    Private Sub txtCdvFinal_LostFocus(sender As Object, e As EventArgs) Handles txtCdvFinal.LostFocus
        Try
            Call m_oFrmCode.txtCdvFinal_LostFocus()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' On leaving the final price field, the code object handles the value, in the same way as
    ''' txtCdvFinal.
    ''' </summary>
    Private Sub txtPrecioFinal_LostFocus(sender As Object, e As EventArgs) Handles txtPrecioFinal.LostFocus
        Try
            Call m_oFrmCode.txtPrecioFinal_LostFocus()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub txtCdvFinal_TextChanged(sender As Object, e As EventArgs) Handles txtCdvFinal.TextChanged
        Try
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub rbtModificacionesSustanciales_CheckedChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub rbtModificacionesNoSustanciales_CheckedChanged(sender As Object, e As EventArgs)
    End Sub


    ''' <summary>
    ''' Updates the complexity data only when the edit-surfaces menu item is disabled and the
    ''' complexity group box is in Edit mode. With surface editing enabled, or the box in display
    ''' mode, a change of selection does nothing here.
    ''' </summary>
    Private Sub cmbElementosSingulares_SelectedIndexChanged(sender As Object, e As EventArgs)
        Try
            If Not m_oWCMEditarSuperficies.Enabled And Me.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then
                m_oFrmCode.ActualizarDatosComplejidad()
            End If
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' On activation the form raises FormFocoDatosTecnicosAExplorador with its file id, document id
    ''' and name, so listeners can follow which form has focus.
    ''' </summary>
    Private Sub FormDatosTecnicos_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            RaiseEvent FormFocoDatosTecnicosAExplorador(Me.IdExpediente, Me.IdDocumento, Me.Name)
            ' The modified-surfaces label is recolored blue only when it is visible, so a hidden
            ' label keeps its color.
            If Me.LabelSuperficiesModificadas.Visible Then
                Me.LabelSuperficiesModificadas.ForeColor = Color.Blue
            End If
        Catch ex2 As LogSavedException

        Catch ex As Exception
            ' Unlike the menu handlers, activation never shows a dialog: a LogSavedException is
            ' ignored and other errors are only logged. This keeps a focus change from popping up
            ' messages.
            Call LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Screen refresh runs only when the refresh menu item is enabled, under a wait cursor.
    ''' MenuRefrescar catches its own errors, so the catch blocks here mostly guard the cursor
    ''' change and the enabled check.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.m_oWCMrefrescar.Enabled Then
                Me.Cursor = Cursors.WaitCursor
                Call MenuRefrescar(sender, e)
            End If
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' The Finally block puts the default cursor back whether the refresh ran, was skipped
            ' or failed.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the building's technical data through the code object.
    ''' </summary>
    Protected Sub MenuEliminarDatosTecnicosEdificacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Call m_oFrmCode.MenuEliminarDatosTecnicosEdificacion()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes surface lines through the code object, with the usual error pattern.
    ''' </summary>
    Protected Sub MenuEliminarLineasSuperficies(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Call m_oFrmCode.MenuEliminarLineasSuperficies()
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Recalculates complexity when the number of dwellings changes. This happens only after
    ''' loading, only when the text is numeric and only when at least one dwelling use exists; for
    ''' example, with no uses loaded, typing "12" changes nothing.
    ''' </summary>
    Private Sub txtNumeroViviendas_TextChanged(sender As Object, e As EventArgs) Handles txtNumeroViviendas.TextChanged
        Try
            ' The inner Try silently drops a LogSavedException from the update, so the outer
            ' LogSavedException catch does not see those. Other exceptions still reach the outer
            ' logging and message.
            Try
                If m_oFrmCode.m_bFormLoad Then
                    If IsNumeric(Me.txtNumeroViviendas.Text) AndAlso m_oFrmCode.m_UsosVivienda IsNot Nothing AndAlso m_oFrmCode.m_UsosVivienda.Count > 0 Then
                        m_oFrmCode.ActualizarDatosComplejidad()
                    End If
                End If
            Catch ex As LogSavedException
            End Try
        Catch ex2 As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex2.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' After loading, toggling the modifications check box is handled by the code object. During
    ''' loading the change is ignored.
    ''' </summary>
    Private Sub CheckBoxModificacions_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxModificacions.CheckedChanged
        Try
            If m_oFrmCode.m_bFormLoad Then
                m_oFrmCode.CheckBoxModificacions_CheckedChanged()
            End If
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same load-flag guard as for the modifications check box, for the "new calculation, new
    ''' document" option.
    ''' </summary>
    Private Sub checkBoxNuevoCalculoNuevoDocumento_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxNuevoDocumento.CheckedChanged
        Try
            If m_oFrmCode.m_bFormLoad Then
                m_oFrmCode.CheckBoxNuevoCalculoNuevodocumento_CheckedChanged()
            End If
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The grid's event args are handed over by reference, so any style the code object sets on
    ''' them is what the grid draws for that cell.
    ''' </summary>
    Private Sub GridSuperficies_PrepareViewStyleInfo(sender As Object, e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridSuperficies.PrepareViewStyleInfo
        Try
            m_oFrmCode.GridSuperficies_PrepareViewStyleInfo(sender, e)
        Catch ex As LogSavedException
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

#Region "Eventos del formulario y de la rejilla de superficies"

    ''' <summary>
    ''' When the current cell of the surfaces grid changes, the code object reacts. The sender and
    ''' args are passed through so it can inspect the cell.
    ''' </summary>
    Private Sub GridSuperficies_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridSuperficies.CurrentCellChanged
        Try
            m_oFrmCode.GridSuperficies_CurrentCellChanged(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Hovering over a grid cell is passed to the code object with the mouse event args, for
    ''' example to show cell information.
    ''' </summary>
    Private Sub GridSuperficies_CellMouseHover(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellMouseEventArgs) Handles GridSuperficies.CellMouseHover
        Try
            m_oFrmCode.GridSuperficies_CellMouseHover(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Because the KeyPressEventArgs object is shared, setting its Handled flag inside the code
    ''' object stops the key from reaching the cell.
    ''' </summary>
    Private Sub GridSuperficies_CurrentCellKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles GridSuperficies.CurrentCellKeyPress
        Try
            ' The code object decides which keys a surface cell takes.
            m_oFrmCode.GridSuperficies_CurrentCellKeyPress(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Form loading is done by the code object. Until it sets m_bFormLoad, the guarded change
    ''' handlers in this file stay inactive.
    ''' </summary>
    Private Sub FormDatosTecnicos_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            m_oFrmCode.FormDatosTecnicos_Load()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' On close, the top-level controls are disposed. Errors are only logged, since the form is
    ''' going away and no message is shown.
    ''' </summary>
    Private Sub FormDatosTecnicos_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            'Libera todos los objetos contenidos en los distintos paneles
            Dim aControles(Me.Controls.Count - 1) As Control
            ' The controls are copied into an array first because disposing a control removes it
            ' from Me.Controls. Looping over the live collection would change it during the loop.
            Me.Controls.CopyTo(aControles, 0)
            For Each ctl As Control In aControles
                If Not ctl Is Nothing Then
                    ctl.Dispose()
                End If
            Next

            ' Marking Tag as Closed keeps a repeated Closed event from collecting again.
            If Me.Tag = "" Then GC.Collect()
            Me.Tag = "Closed"
        Catch exc As LogSavedException
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
        End Try
    End Sub

    ''' <summary>
    ''' Finish button; the code object runs the closing step for the technical data.
    ''' </summary>
    Private Sub buttonFinalizar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonFinalizar.Click
        Try
            m_oFrmCode.FormDatosTecnicos_Finalizar()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Funciones del botón derecho"

    ''' <summary>
    ''' Right-click option that opens the related file (expediente) through the code object.
    ''' </summary>
    Protected Sub MenuIraExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.MenuIrAExpediente()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Right-click option that opens the related document through the code object.
    ''' </summary>
    Protected Sub MenuIraDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.MenuIrADocumento()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Right-click option that imports surfaces through the code object's ImportarSuperficies.
    ''' </summary>
    Protected Sub MenuImportarSuperficies(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oFrmCode.ImportarSuperficies()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Public, and also called by RefrescarPantalla, so its own catch blocks report any refresh
    ''' failure.
    ''' </summary>
    Public Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Data is reloaded first and the form is then put into consult mode, so after a
            ' refresh the form is always read-only, whatever mode it was in before.
            m_oFrmCode.Refrescar()
            m_oFrmCode.ModoConsulta()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
