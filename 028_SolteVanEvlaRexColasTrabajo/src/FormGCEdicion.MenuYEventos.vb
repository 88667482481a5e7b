' Localises the quality-incident editing form, builds its side context menu and turns every
' button, menu item, grid key press and date-picker event into a call on m_frmCode, which holds
' the form's actual logic. The one exception is the FormShow event that m_frmCode raises, which
' flows back into OnFormShow. The handlers share one error pattern. A LogSavedException is shown
' to the user with its own message and is not logged again. Any other exception is first written
' to the remote log, and the user only sees the default error text. State shared across the
' handlers is the m_frmCode instance, the m_iIdGC number used for the window title and the menu
' item fields filled by InitWXPContextMenu.
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports System.ComponentModel
Imports SolteVan.ComponentesDeServidor.Seguridad


Partial Public Class FormGCEdicion
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

    ''' <summary>
    ''' Only assigns resource keys; turning them into text and images is left to the base classes,
    ''' so a control added to the form is not localised unless it gets a line here. Several keys are
    ''' deliberately shared: the form and groupSGC both use "TextSGC", both add buttons use
    ''' "TextAniadir", and all four clock pictures use "imgReloj".
    ''' </summary>
    Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextSGC"
        Me.groupBoxIncidencia.ResourceKeyForText = "TextIncidencia"
        Me.labelEstado.ResourceKeyForText = "TextEstado"
        Me.labelEstadoResolucion.ResourceKeyForText = "TextEstadoResolucion"
        Me.CheckBoxEficaz.ResourceKeyForText = "TextEficaz"
        Me.labelSolucion.ResourceKeyForText = "TextSolucion"
        Me.labelCausas.ResourceKeyForText = "TextCausas"
        Me.labelDescripcion.ResourceKeyForText = "TextDescripcion"
        Me.labelobservaciones.ResourceKeyForText = "TextObservaciones"
        Me.labelAmbito.ResourceKeyForText = "TextAmbito"
        Me.labelColegiado.ResourceKeyForText = "TextCol"
        Me.labelExpediente.ResourceKeyForText = "TextExpedienteLabel"
        Me.labelFApertura.ResourceKeyForText = "TextFechaInicio"
        Me.labelFechaCierre.ResourceKeyForText = "TextFechaCierre"
        Me.labelNcRelacionada.ResourceKeyForText = "TextNcRelacionada"
        Me.labelPrioridad.ResourceKeyForText = "TextPrioridad"
        Me.labelProceso.ResourceKeyForText = "TextProcesos"
        Me.labelTipoDeteccion.ResourceKeyForText = "TextTipoDeteccion"
        Me.labelUsuarioCreador.ResourceKeyForText = "TextUsuarioApertura"
        Me.LabelUsuariorevisor.ResourceKeyForText = "TextUsuarioRevisor"
        Me.labelUsuarioActual.ResourceKeyForText = "TextUsuarioactual"
        Me.labelUsuarioCierra.ResourceKeyForText = "TextUsuarioCierre"
        Me.groupBoxSeguimiento.ResourceKeyForText = "TextSeguimiento"
        Me.groupboxUsuarios.ResourceKeyForText = "TextUsuariosGC"
        Me.groupboxUsuariosAcciones.ResourceKeyForText = "TextAcciones"
        Me.labelCodigo.ResourceKeyForText = "TextCodigo"
        Me.groupSGC.ResourceKeyForText = "TextSGC"
        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.winButtonCancelar.ResourceKeyForText = "TextCancel"
        ' Pictures take ResourceKeyForImage instead of ResourceKeyForText, so they are looked up
        ' in the image resources rather than the strings.
        Me.WinPictureExp.ResourceKeyForImage = "imgIconoExpediente"
        Me.labelAccion.ResourceKeyForText = "TextAccion"
        Me.labelminutos.ResourceKeyForText = "Textminutos"
        Me.pictureFechaFinal.ResourceKeyForImage = "imgReloj"
        Me.picturefechainicial.ResourceKeyForImage = "imgReloj"
        Me.LabelSegundos.ResourceKeyForText = "TextSegundos"
        Me.buttonUsuarioToGrid.ResourceKeyForText = "TextAniadir"
        Me.pictureFechaFinalusu.ResourceKeyForImage = "imgReloj"
        Me.picturefechainicialusu.ResourceKeyForImage = "imgReloj"
        Me.buttonAccionToGrid.ResourceKeyForText = "TextAniadir"
    End Sub

#Region "Procedimientos y Funciones del formulario"

    Private Sub CargarPermisos()
        Try

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Exposes the menu group for IContextMenuProvider, typed as WinPanel. Within this file the
    ''' field it returns is assigned only by InitWXPContextMenu, so reading it before that method
    ''' has run gives whatever the field held before.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh WinXPContextMenuGroup with four menus, added in this order: tasks (new, edit,
    ''' close, delete), users, actions, and a group keyed "TextVacio" holding next, previous and
    ''' refresh. Each item returned by AddMenuItem is kept in a WinMenu* field, which is the only
    ''' reference to it once the group is built. Calling this again replaces the whole group rather
    ''' than adding to it.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup

        Dim oContextMenu As New WinXPContextMenu
        oContextMenu.ResourceKeyForText = "TextTareas"
        ' AddMenuItem receives the item's resource key and the handler to run on click. Every
        ' handler wired here is a method of this form that forwards to m_frmCode.
        WinMenuNuevo = oContextMenu.AddMenuItem("TextNuevaIncidenciaGC", _
                         New EventHandler(AddressOf Me.Nuevo))
        WinMenuEditar = oContextMenu.AddMenuItem("TextEditar", _
                            New EventHandler(AddressOf Me.Editar))
        WinMenuCerrar = oContextMenu.AddMenuItem("TextCerrar", _
                            New EventHandler(AddressOf Me.Cerrar))

        WinMenuEliminar = oContextMenu.AddMenuItem("TextEliminar", _
                            New EventHandler(AddressOf Me.Eliminar))

        m_WXPcontextMenu.AddContextMenu(oContextMenu)

        ' The variable is reused, but New creates a separate menu each time, so the menu already
        ' added to the group stays there unchanged.
        oContextMenu = New WinXPContextMenu
        oContextMenu.ResourceKeyForText = "TextUsuarios"
        WinMenuEditarUsuarios = oContextMenu.AddMenuItem("TextEditarUsuariosGC", _
            New EventHandler(AddressOf Me.EditarUsuario))
        m_WXPcontextMenu.AddContextMenu(oContextMenu)


        oContextMenu = New WinXPContextMenu
        oContextMenu.ResourceKeyForText = "TextAcciones"
        WinMenueditarAcciones = oContextMenu.AddMenuItem("TextEditarAccionesGC", _
                       New EventHandler(AddressOf Me.editarAcciones))
        m_WXPcontextMenu.AddContextMenu(oContextMenu)


        oContextMenu = New WinXPContextMenu
        oContextMenu.ResourceKeyForText = "TextVacio"

        ' Unlike the other three groups, these items also show a picture, which needs both a
        ' ResourceKeyForPicture and PictureVisible set to True.
        WinMenuSiguiente = oContextMenu.AddMenuItem("TextExpedienteSiguiente", _
                            New EventHandler(AddressOf Me.MenuSiguiente))

        WinMenuSiguiente.ResourceKeyForPicture = "imgFlechaIzquierdaPeque"
        WinMenuSiguiente.PictureVisible = True
        WinMenuAnterior = oContextMenu.AddMenuItem("TextExpedienteAnterior", _
                            New EventHandler(AddressOf Me.MenuAnterior))

        WinMenuAnterior.ResourceKeyForPicture = "imgFlechaDerechaPeque"
        WinMenuAnterior.PictureVisible = True

        WinMenuRefrescar = oContextMenu.AddMenuItem("TextRefrescar", _
                                    New EventHandler(AddressOf Me.Refrescar))
        WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        WinMenuRefrescar.PictureVisible = True
        m_WXPcontextMenu.AddContextMenu(oContextMenu)

    End Sub
#End Region

#Region "FrmMethods"

    ''' <summary>
    ''' Loading is delegated entirely to m_frmCode.Load; if it throws, the form still opens, with
    ''' only the error message shown.
    ''' </summary>
    Private Sub FormExpediente_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            m_frmCode.Load()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Accepting and cancelling live in m_frmCode; this handler adds only the shared error
    ''' handling.
    ''' </summary>
    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try

            m_frmCode.Aceptar()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles winButtonCancelar.Click
        Try


            m_frmCode.Cancelar()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Protected rather than Private and attached through no Handles clause, so it runs only as the
    ''' refresh menu item's click handler.
    ''' </summary>
    Protected Sub Refrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            m_frmCode.Refrescar()


        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The Handles clause on m_frmCode.FormShow means m_frmCode is declared WithEvents. The form
    ''' and bTieneHijos flag it raises are passed unchanged to OnFormShow.
    ''' </summary>
    Private Sub m_oMeFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmCode.FormShow
        Try

            OnFormShow(frm, bTieneHijos)

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "FormMenu"

    ''' <summary>
    ''' Refreshes localised texts and then sets the title. For example, with m_iIdGC = 42 the title
    ''' is the "TextSGC" string, a space and "42". When m_iIdGC is zero or negative, the title is
    ''' the new-incidence text. Me.Text is assigned after MyBase.ChangeLanguage, so this title is
    ''' the one left in place.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try

            ' When the form's Tag is "Closing", the whole refresh, including the base call, is
            ' skipped and the current texts stay as they are.
            If Not Me.Tag = "Closing" Then
                MyBase.ChangeLanguage(oMultiLanguage)
                If m_iIdGC > 0 Then
                    Me.Text = ResourcesPool.GetString("TextSGC") + " " + m_iIdGC.ToString

                Else

                    Me.Text = ResourcesPool.GetString("TextNuevaIncidenciaGC")
                End If
            End If
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub Nuevo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' m_bFormLoad is cleared for the duration of Nuevo. The Finally block sets it back to
            ' True whether Nuevo succeeds or throws, so afterwards it is always True, whatever
            ' value it held before.
            m_frmCode.m_bFormLoad = False
            m_frmCode.Nuevo()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            m_frmCode.m_bFormLoad = True
        End Try
    End Sub

    Private Sub NuevaAccion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_frmCode.NuevaAccion()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Click handler of the "TextEditarAccionesGC" item in the actions menu.
    ''' </summary>
    Private Sub editarAcciones(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_frmCode.editarAcciones()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub NuevoUsuario(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_frmCode.NuevoUsuario()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Click handler of the users menu item; the m_frmCode method it calls is named editarUsuarios,
    ''' in plural.
    ''' </summary>
    Private Sub EditarUsuario(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_frmCode.editarUsuarios()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Editar, Cerrar and Eliminar are the click handlers of the tasks menu, and each forwards to
    ''' the m_frmCode method of the same name.
    ''' </summary>
    Private Sub Editar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_frmCode.Editar()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub Cerrar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_frmCode.Cerrar()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub Eliminar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_frmCode.Eliminar()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    Private Sub comboUsuarioApertura_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboUsuarioApertura.SelectedValueChanged
        Try


        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' Despite the callee's name, this forwards KeyPress, so the sender and KeyPressEventArgs it
    ''' receives are those of a key press, not a key down.
    ''' </summary>
    Private Sub GridUsuariosResponsables_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles GridUsuariosResponsables.KeyPress
        Try


            m_frmCode.GridUsuariosResponsables_KeyDown(sender, e)


        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same forwarding as the responsible-users grid, for the actions grid.
    ''' </summary>
    Private Sub GridAcciones_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles GridAcciones.KeyPress
        Try


            m_frmCode.GridAcciones_KeyDown(sender, e)


        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Clicking the expedient picture is the only trigger in this file for MenuIraExpediente.
    ''' </summary>
    Private Sub WinPictureExp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinPictureExp.Click
        Try

            m_frmCode.MenuIraExpediente()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Next item of the navigation group; moving to another incidence is handled entirely by
    ''' IncidenciaSiguiente.
    ''' </summary>
    Protected Sub MenuSiguiente(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            m_frmCode.IncidenciaSiguiente()


        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Previous item of the navigation group, forwarding to IncidenciaAnterior.
    ''' </summary>
    Protected Sub MenuAnterior(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            m_frmCode.IncidenciaAnterior()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The Nothing check skips the call if the picker raises this event before m_frmCode exists.
    ''' All four date handlers call the same parameterless method, so it cannot tell which picker
    ''' changed and has to read both dates itself.
    ''' </summary>
    Private Sub dtPickerFechaFinal_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtPickerFechaFinal.ValueChanged
        Try
            If Not m_frmCode Is Nothing Then
                Me.m_frmCode.dtPickerFechas_ValueChanged()
            End If
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same handling as the final-date picker, so changing either date runs the same check.
    ''' </summary>
    Private Sub dtPickerFechaInicial_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtPickerFechaInicial.ValueChanged
        Try
            If Not m_frmCode Is Nothing Then
                Me.m_frmCode.dtPickerFechas_ValueChanged()

            End If

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Leaving the picker runs the same date handling again, even when the value did not change, so
    ''' the dates are rechecked whenever focus moves away.
    ''' </summary>
    Private Sub dtPickerFechaFinal_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtPickerFechaFinal.LostFocus
        Try
            If Not m_frmCode Is Nothing Then
                Me.m_frmCode.dtPickerFechas_ValueChanged()
            End If


        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the final-date LostFocus handler for the initial-date picker, with the same guard
    ''' against m_frmCode being Nothing.
    ''' </summary>
    Private Sub dtPickerFechaInicial_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtPickerFechaInicial.LostFocus
        Try
            If Not m_frmCode Is Nothing Then
                Me.m_frmCode.dtPickerFechas_ValueChanged()

            End If

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
