' Handles the documents form's check boxes, attribute grid and link labels; most handlers forward
' to the shared m_oFormDocumentosCode object or to the form's own Menu* methods, while two apply
' their own rules. The additional-items and administration-submission handlers act only while
' m_oFormDocumentosCode.m_bLanzarEvento is true, and the latter also reads the m_dSetDocumento
' data set held by that object. Every handler uses the same error pattern: a LogSavedException
' shows its own message, and any other exception is first saved to the remote log and then
' reported with the default error text.
Imports System.Windows.Forms

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.Security

Imports Gui.Forms

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad

Imports Generic.Resources
Imports SolteVan.EvlaRex.RegistroDocumental.My.Resources
Imports System.Data.SqlClient
Imports Generic

Partial Public Class FormDocumentos
    Inherits Gui.Forms.WinForm
    Implements Gui.Forms.IContextMenuProvider
    Implements IResourceKeys
    Implements ISolapa

#Region "Declaraciones públicas"

    ''' <summary>
    ''' When CheckBoxAdicional is cleared while CheckBoxCambiosNonEdif and CheckBoxCambiosEdif are
    ''' both unchecked, CheckBoxCambiosEdif is checked instead. For example, if all three end up
    ''' false and CheckBoxCambiosEdif is visible, it becomes true. If CheckBoxCambiosEdif is hidden,
    ''' nothing is changed and all three stay unchecked.
    ''' </summary>
    Private Sub CheckBoxAdicional_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAdicional.CheckedChanged
        Try
            If Me.m_oFormDocumentosCode.m_bLanzarEvento Then
                If Not Me.CheckBoxAdicional.Checked Then
                    If Not Me.CheckBoxCambiosNonEdif.Checked And Not Me.CheckBoxCambiosEdif.Checked Then
                        If CheckBoxCambiosEdif.Visible = True Then
                            CheckBoxCambiosEdif.Checked = True
                        End If
                    End If
                End If
            End If
        Catch ex As LogSavedException
            ' LogSavedException carries a message meant for the user, so it is shown here and not
            ' written to the log a second time.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is saved remotely before the user sees only the generic default
            ' error, without the exception details.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' When the editor of the current cell loses focus, its value is confirmed on the cell first
    ''' and the grid then commits its changes. This order lets the commit include the edit that was
    ''' just made.
    ''' </summary>
    Private Sub gridAtributos_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles gridAtributos.CurrentCellControlLostFocus
        Try
            Me.gridAtributos.CurrentCell.ConfirmChanges()
            Me.gridAtributos.CommitChanges()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves the MouseHover event of seven check boxes and radio buttons; each hover
    ''' asks the shared code object to reactivate the tooltip.
    ''' </summary>
    Private Sub chk_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxNuevoDocumento.MouseHover, CheckBoxModificacions.MouseHover, CheckBoxCambiosEdif.MouseHover, CheckBoxCambiosNonEdif.MouseHover, CheckBoxAdicional.MouseHover, rbtModificacionesNoSustanciales.MouseHover, rbtModificacionesSustanciales.MouseHover

        Try
            m_oFormDocumentosCode.ReactivarToolTip()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this method handles CheckBoxNuevoCalculoModificaciones and passes the
    ''' change to the shared code object without looking at the new state.
    ''' </summary>
    Private Sub CheckBoxModificaciones_CheckedChanged(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) Handles CheckBoxNuevoCalculoModificaciones.CheckedChanged

        Try
            Me.m_oFormDocumentosCode.CheckBoxNuevoCalculoModificaciones_CheckedChanged()


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the change to the shared code object, which reads the check box state itself; no
    ''' arguments are passed.
    ''' </summary>
    Private Sub checkBoxNuevoCalculoNuevoDocumento_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles checkBoxNuevoCalculoNuevoDocumento.CheckedChanged

        Try
            Me.m_oFormDocumentosCode.CheckBoxNuevoCalculoNuevodocumento_CheckedChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Clicking this link calls MostrarOcultarAgentes on the shared code object.
    ''' </summary>
    Private Sub WinLinkLabeInfo_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles WinLinkLabeInfo.LinkClicked
        Try
            m_oFormDocumentosCode.MostrarOcultarAgentes()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Each of the six add/remove link labels forwards its sender and event arguments unchanged to
    ''' the matching Menu* method of this form. A link click therefore behaves the same as the
    ''' corresponding menu entry.
    ''' </summary>
    Private Sub buttonAltaArquitectos_Click(sender As Object, e As EventArgs) Handles WinLinkLabelAltaArquitectos.LinkClicked
        Try
            Me.MenuMostrarAltaColegiado(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAltapromotores_Click(sender As Object, e As EventArgs) Handles WinLinkLabelAltapromotores.LinkClicked
        Try
            Me.MenuMostrarAltaEncargante(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonAltaAgentes_Click(sender As Object, e As EventArgs) Handles WinLinkLabelAltaAgentes.LinkClicked
        Try
            Me.MenuMostrarAltaProfesional(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonBajaArquitectos_Click(sender As Object, e As EventArgs) Handles WinLinkLabelBajaArquitectos.LinkClicked
        Try
            Me.MenuMostrarBajaColegiado(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonbajapromotores_Click(sender As Object, e As EventArgs) Handles WinLinkLabelBajapromotores.LinkClicked
        Try
            Me.MenuMostrarBajaEncargante(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub buttonBajaAgentes_Click(sender As Object, e As EventArgs) Handles WinLinkLabelBajaAgentes.LinkClicked
        Try
            Me.MenuMostrarBajaProfesional(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' In this class the handler has an empty body, so clicking the link does nothing. Because it
    ''' is Protected Overridable, a derived form can override it to supply the behaviour.
    ''' </summary>
    Protected Overridable Sub WinLinkLabelCambiartipoEncargo_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelCambiartipoEncargo.LinkClicked
        Try
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub CheckBoxEnvioAdministracion_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxEnvioAdministracion.CheckedChanged
        Try
            ' AndAlso short-circuits, so m_dSetDocumento is tested for Nothing before any table is
            ' read, and DBNull is ruled out before the >= comparison. The tables
            ' ConvenioAdministracion and Documento must each hold a row; an empty table throws and
            ' ends in the generic error path. For example, with the flag true, the box just
            ' checked, a convenio value of 1 and Modalidad_presentacion 2, the submission is
            ' refused. A Modalidad_presentacion of 0 or DBNull lets the check stand.
            If Me.m_oFormDocumentosCode.m_bLanzarEvento _
               AndAlso Not Me.m_oFormDocumentosCode.m_dSetDocumento Is Nothing _
               AndAlso Me.CheckBoxEnvioAdministracion.Checked _
               AndAlso CBool(Me.m_oFormDocumentosCode.m_dSetDocumento.Tables("ConvenioAdministracion").Rows(0)(0)) _
               AndAlso Not Me.m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows(0)("Modalidad_presentacion") Is DBNull.Value _
               AndAlso Me.m_oFormDocumentosCode.m_dSetDocumento.Tables("Documento").Rows(0)("Modalidad_presentacion") >= 1 Then
                ' The user is told why the box is being cleared before its state is reset.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageEstructuraNoGuiadaNoPermitidadAdministracion"))
                ' The handler is detached so that setting Checked to False does not raise this
                ' event again. It is re-attached right after, so later clicks by the user are
                ' still validated.
                RemoveHandler CheckBoxEnvioAdministracion.CheckedChanged, AddressOf CheckBoxEnvioAdministracion_CheckedChanged
                Me.CheckBoxEnvioAdministracion.Checked = False
                AddHandler CheckBoxEnvioAdministracion.CheckedChanged, AddressOf CheckBoxEnvioAdministracion_CheckedChanged
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region 'Declaraciones públicas

#Region "Declaraciones privadas"

#End Region 'Declaraciones privadas

#Region "Propiedades"

#End Region 'Propiedades

End Class
