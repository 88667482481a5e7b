' Event handlers for this form's parameter text boxes, usage combo, check boxes, radio button,
' link labels and help icon, plus three delegate types the form exposes. Apart from the label
' visibility rule and MenuAnadirUsos, each handler passes its work to the shared m_oFrmCode
' object. Every handler uses the same error pattern: a LogSavedException shows its own message
' under the default error caption, and any other exception is sent to the remote log before a
' generic error box appears. Because every exception is caught, no control event ever propagates
' one out of the form.
Imports System.Resources
Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.DataBinding
Imports Generic.DataManager
Imports Generic.Exceptions
Imports SolteVan.ComponentesDeServidor.Seguridad

Partial Public Class FormDatosTecnicosNuevoCalculo2016
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

    ''' <summary>
    ''' Parameterless delegate types; nothing in these handlers invokes them.
    ''' </summary>
    Public Delegate Sub BeforeCloseAction()
    Public Delegate Sub FinalizingAction()
    ''' <summary>
    ''' Delegate signature carrying an expediente id, a documento id and the name of the form that
    ''' raises it.
    ''' </summary>
    Public Delegate Sub FormFocoDatosTecnicosAExploradorEventHandler(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFormName As String)

    Private Sub textboxsuperficiebruta_TextIsNotNumberException(ByVal sMessage As String) Handles TextboxSuperficiebruta.TextIsNotNumberException
        Try
            ' The text box is passed along with the message, so one shared routine can serve all
            ' three numeric fields and still act on the control that rejected its input.
            m_oFrmCode.TextIsNotNumberException(TextboxSuperficiebruta, _
                sMessage)
        Catch exLog As LogSavedException
            ' This clause must stay above the general Exception catch because Catch clauses are
            ' tried in order. On this path the exception's own message is shown and
            ' SaveErrorInRemoteLogFile is not called.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            ' Unexpected exceptions are logged remotely before the user sees a generic message
            ' with no details.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub TextBoxEdificabilidad_TextIsNotNumberException(ByVal sMessage As String) Handles TextBoxEdificabilidad.TextIsNotNumberException
        Try
            m_oFrmCode.TextIsNotNumberException(TextBoxEdificabilidad, _
               sMessage)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its method name, this handler is wired to textboxVolumenDemolicion, so it reports
    ''' errors from that box.
    ''' </summary>
    Private Sub textboxvolumenedificacion_TextIsNotNumberException(ByVal sMessage As String) Handles textboxVolumenDemolicion.TextIsNotNumberException
        Try
            m_oFrmCode.TextIsNotNumberException(textboxVolumenDemolicion, _
                  sMessage)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves LostFocus on all three parameter boxes, so complexity data is
    ''' recalculated each time any of them loses focus, even if its value did not change.
    ''' </summary>
    Private Sub txtParametros_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextboxSuperficiebruta.LostFocus, _
        TextBoxEdificabilidad.LostFocus, _
        textboxVolumenDemolicion.LostFocus
        Try
            m_oFrmCode.ActualizarDatosComplejidadParametrosDemolicionUrbanismo()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The usage combo triggers the same recalculation as the parameter boxes, so a new selection
    ''' takes effect without the user leaving a text field.
    ''' </summary>
    Private Sub ComboBoxUsocaracteristico_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBoxUsocaracteristico.SelectedIndexChanged
        Try
            m_oFrmCode.ActualizarDatosComplejidadParametrosDemolicionUrbanismo()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub WinLinkLabeInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabeInfo.LinkClicked
        Try
            Me.m_oFrmCode.WinLinkLabeInfo_LinkClicked()
        Catch exLog As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' The cursor is reset to default whether the call succeeds or fails, so a cursor
            ' changed during the call is not left on the form after an error.
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub


    Private Sub checkboxDocumentacionParcialVisada_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles checkboxDocumentacionParcialVisada.CheckedChanged
        Try
            ' The recalculation runs only in Edit mode; in any other display mode, toggling the
            ' check box leaves the complexity data untouched.
            If Me.DisplayMode = DisplayModes.Edit Then
                Me.m_oFrmCode.ActualizarDatosComplejidad()
            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    Private Sub picIconoAyuda_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picIconoAyuda.Click
        Try
            Me.m_oFrmCode.picHelp_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub
    Private Sub rbtModificacionesSustanciales_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtModificacionesSustanciales.CheckedChanged
        Try
            ' The label shows only when all three conditions hold; And does not short-circuit, so
            ' all three are read. Example: modifications checked and substantial selected, but the
            ' grid's EnableEdit is False, so the label stays hidden. Only this radio button's
            ' CheckedChanged is wired here, so changing the check box or the grid's edit state
            ' does not refresh the label through this handler.
            Me.LabelSuperficiesModificadas.Visible = Me.CheckBoxModificacions.Checked And Me.rbtModificacionesSustanciales.Checked And Me.GridSuperficies.EnableEdit
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub
    Private Sub WinLinkLabelUsos_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelUsos.LinkClicked
        Try
            ' The link label's own sender and event arguments are passed straight to
            ' MenuAnadirUsos, so that routine receives the link rather than a menu item as sender.
            MenuAnadirUsos(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    Private Sub WinLinkLabelEliminarLinea_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelEliminarLinea.LinkClicked
        Try
            Me.m_oFrmCode.MenuEliminarLineasSuperficies()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub
    Private Sub CheckBoxHayElementosSoloEnvolvente_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxHayElementosSoloEnvolvente.CheckedChanged
        Try
            ' The False argument marks a change of the check box; the link label below calls the
            ' same method with True, and that flag is the only difference between the two paths.
            Me.m_oFrmCode.CheckSoloEnvolvente(False)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    Private Sub LinkLabelSoloEnvolvente_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabelSoloEnvolvente.LinkClicked
        Try
            Me.m_oFrmCode.CheckSoloEnvolvente(True)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

End Class
