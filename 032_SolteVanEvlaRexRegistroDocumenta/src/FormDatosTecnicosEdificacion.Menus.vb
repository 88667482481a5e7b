' The form is a thin shell around m_oFrmCode, a FormDatosTecnicosEdificacionCode built with a
' reference to this form, which holds the document ids and does the work behind every menu entry,
' button and control event. The constructor fills the code object's ids before
' InitializeComponent, then sets resource keys and the context menu. Each handler except Closed
' wraps one forwarded call in the same guard: an already logged error shows the default text plus
' its message, and any other error is logged remotely and then shown as the default text alone.
' Closing disposes the child controls and forces at most one garbage collection.
Imports Generic.Resources
Imports Generic.Log.Client

Partial Public Class FormDatosTecnicosEdificacion
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' The ids and format describe the document whose technical data is edited here. They are
    ''' copied to m_oFrmCode, which does the work. This class only forwards events and reports
    ''' errors.
    ''' </summary>
    Public Sub New(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal sExpedienteCodigo As String, _
                   ByVal iIdTipoTrabajoDocumento As Integer, ByVal iFormatoDocumento As ComponentesDeServidor.Constantes.TiposFormatos, _
                   ByVal iEnvioCompleto As Integer, ByVal iIdTituloDocumento As Integer, ByVal iIdDelegacionTramite As Integer)
        ' The base form is constructed before anything else, so the guard below covers only this
        ' form's own setup.
        MyBase.New()
        Try
            ' Every space is removed, not just leading and trailing ones. For example "AB 12
            ' 3" becomes "AB123".
            m_sExpedienteCodigo = Replace(sExpedienteCodigo, " ", "")

            '' Initializes form Code
            Me.m_oFrmCode = New FormDatosTecnicosEdificacionCode(Me)

            ' The code object's constructor runs before these assignments, so it cannot read the
            ' ids. Setting them before InitializeComponent means they are already in place if a
            ' control event handled below reaches m_oFrmCode while the designer code runs.
            Me.m_oFrmCode.m_iIdExpediente = IdExpediente
            Me.m_oFrmCode.m_iIdDocumento = IdDocumento
            Me.m_oFrmCode.m_iIdTituloDocumento = iIdTituloDocumento
            Me.m_oFrmCode.m_iIdTipoTrabajoDocumento = iIdTipoTrabajoDocumento
            Me.m_oFrmCode.m_iIdDelegacionTramite = iIdDelegacionTramite
            Me.m_oFrmCode.m_iIdTipoFormato = iFormatoDocumento
            Me.m_oFrmCode.m_iIdEnvioCompleto = iEnvioCompleto

            '
            'This call is required by the Windows Form Designer.
            '
            Me.InitializeComponent()

            ' If any step in this block throws, the catches show the error and the constructor
            ' still returns a form, left only partly initialised.
            Me.SetResourceKeys()

            '
            'Initializes contextual menu
            '

            Me.InitWinXPContextMenu()

        Catch ex As Generic.Log.LogSavedException
            ' The error was already logged before it reached here, so only its message is
            ' added to the default error text.
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Errors not yet logged are saved remotely first, and the user then sees only the
            ' generic text, never the raw exception message.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Menu handlers "

    ''' <summary>
    ''' This handler and the two below have no Handles clause, so they run only when code attaches
    ''' them to a menu item.
    ''' </summary>
    Protected Sub Menurefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Reloading the shown data is left wholly to the code object.
            Me.m_oFrmCode.Refrescar()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub Menuanterior(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Moving to the previous entry is handled by the code object, which knows the current
            ' position.
            Me.m_oFrmCode.MenuAnterior()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuSiguiente(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Moving to the next entry is handled by the code object, the counterpart of
            ' Menuanterior.
            Me.m_oFrmCode.MenuSiguiente()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region ' Menu handlers

#Region " FormCode events "

    ''' <summary>
    ''' The code object raises FormShow when a child window has to be opened. The window and its
    ''' child flag are handed on to OnFormShow unchanged.
    ''' </summary>
    Private Sub m_oFrmCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFrmCode.FormShow
        Try
            ' OnFormShow is inherited from the base WinForm. Errors raised while opening the child
            ' window are reported here, on this form.
            Me.OnFormShow(frm, bTieneHijos)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region ' FormCode events

#Region "Eventos de la forma"

    ''' <summary>
    ''' Handles MyBase.Load binds this handler whatever its name. It is the only handler that also
    ''' catches BusinessException, whose message is shown on its own, without the default error text
    ''' and without remote logging.
    ''' </summary>
    Private Sub FormDatosTecnicosBaremacion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_oFrmCode.FormDatosTecnicosBaremacion_Load()
        Catch ex As Generic.ServiceComponents.BusinessException
            Gui.Forms.WinMsgForm.ShowError(ex.Message)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormDatosTecnicosEdificacion_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            Dim osender As System.Windows.Forms.Control
            ' Each child control is disposed directly rather than left to the form's own
            ' disposal.
            Dim aControles(Me.Controls.Count - 1) As System.Windows.Forms.Control
            ' The controls are copied to an array first because disposing a control removes it
            ' from its parent's Controls collection. Iterating the live collection would then skip
            ' entries. With zero controls the array is declared with upper bound -1, so it is
            ' empty and the loop does nothing.
            Me.Controls.CopyTo(aControles, 0)
            For Each osender In aControles
                If (Not osender Is Nothing) Then
                    osender.Dispose()
                    osender = Nothing
                End If
            Next
            ' The collection runs only while Tag is still empty. Setting it to "Closed"
            ' afterwards keeps a repeated Closed event from collecting again.
            If (Me.Tag = "") Then GC.Collect()
            Me.Tag = "Closed"
        Catch ex As Generic.Log.LogSavedException
        Catch ex As Exception
            ' Errors while closing are only logged, never shown, because the window is already
            ' going away. An already logged error is dropped silently.
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Finishing is delegated entirely to the code object. Any failure is reported by the
    ''' catches below, not by the button itself.
    ''' </summary>
    Private Sub buttonFinalizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonFinalizar.Click
        Try
            ' Finishing is a separate action from saving, which goes through buttonGuardar_Click.
            Me.m_oFrmCode.FormDatosTecnicosBaremacion_Finalizar()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Menu Handlers (Cabecera)"

    ''' <summary>
    ''' This handler opens the parent record, the case file. It has no Handles clause, like the
    ''' other menu handlers.
    ''' </summary>
    Protected Sub MenuIraExpediente(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuIrAExpediente()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Being Overridable, this handler lets a derived form change how navigation to the document
    ''' works. Any override loses this guard unless it repeats it.
    ''' </summary>
    Protected Overridable Sub MenuIraDocumento(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuIrADocumento()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Menu Handlers (Datos Tecnicos)"

    Protected Sub EditarDatosTecnicosEdificacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Unlike the other handlers, this one passes sender and e on to the code object, so it
            ' can tell which menu item raised the edit.
            Me.m_oFrmCode.MenuEditarDatosTecnicosEdificacion(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub RefrescarBaremacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' This recomputes only the fee scale, not the full technical data recalculation run by
            ' RecalcularDatosTecnicosEdificacion.
            Me.m_oFrmCode.RefrescarBaremacion()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub EditarHonorariosManuales(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Manual fees are edited through the code object. The handler is Overridable so a
            ' derived form can replace the editor.
            Me.m_oFrmCode.MenuHonorariosManuales()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub EliminarDatosTecnicosEdificacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Deletion is delegated in full. Any confirmation step is the code object's concern.
            Me.m_oFrmCode.MenuEliminarDatosTecnicosEdificacion()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ConfirmarBaremacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' This is the only Private menu handler, so only code inside this class can attach it.
            Me.m_oFrmCode.ConfirmarBaremacion()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub RecalcularDatosTecnicosEdificacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The same recalculation is also started by comboModulos and CheckBoxBasico. A change
            ' to it affects all three entry points.
            Me.m_oFrmCode.MenuReCalcularDatosTecnicosEdificacion()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Choosing another module reruns the full recalculation, the same as the recalculate menu
    ''' entry.
    ''' </summary>
    Protected Sub comboModulos_SelectedValueChanged(sender As System.Object, e As System.EventArgs) Handles comboModulos.SelectedValueChanged
        Try
            ' SelectedValueChanged also fires when code changes the selection, so this
            ' recalculation can run during loading as well as after a user choice.
            Me.m_oFrmCode.MenuReCalcularDatosTecnicosEdificacion()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Ticking the box is only allowed when ComprobarSegundoPeriodoIntervalosBaremacion finds a
    ''' second period in the fee scale intervals. Otherwise the error is shown and the box is
    ''' unticked again.
    ''' </summary>
    Protected Sub CheckBoxBasico_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CheckBoxBasico.CheckedChanged
        ' The flag starts as True, so unticking the box always leads to a recalculation. Only a
        ' rejected tick sets it to False.
        Dim bProceder As Boolean = True
        Try
            ' The second period check runs only when the box has just been ticked. Unticking never
            ' needs it.
            If (DirectCast(Me.CheckBoxBasico, CheckBox).Checked) Then
                ' For example, if the fee scale has a single interval, the check fails: the
                ' matching message is shown, bProceder becomes False, and the recalculation below
                ' is skipped.
                If Not (Me.m_oFrmCode.ComprobarSegundoPeriodoIntervalosBaremacion()) Then
                    bProceder = False
                    ' The constant picks which of the two message keys is shown. Both report
                    ' the same missing second interval.
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoExisteSegundoIntervaloCoeficientesBaremacion"))
                    Else
                        Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoExisteSegundoIntervaloCoeficientesBaremacionEvlaRex"))
                    End If
                End If
            End If
            ' Accepted ticks and all unticks recalculate here. A rejected tick instead clears the
            ' box, which re-enters this handler.
            If (bProceder) Then
                Me.m_oFrmCode.MenuReCalcularDatosTecnicosEdificacion()
            Else
                ' Unticking raises CheckedChanged again with Checked False. That second call
                ' skips the check and recalculates, so a rejected tick still ends in a
                ' recalculation with the box cleared.
                DirectCast(Me.CheckBoxBasico, CheckBox).Checked = False
            End If

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the entry date recomputes the update coefficients, since they depend on that
    ''' date.
    ''' </summary>
    Private Sub dtPickerFechaEntrada_ValueChanged(sender As System.Object, e As System.EventArgs) Handles dtPickerFechaEntrada.ValueChanged
        Try
            ' ValueChanged fires on changes made by code as well as by the user, so setting the
            ' date while loading also recomputes the coefficients.
            Me.m_oFrmCode.CalcularCoeficientesActualizacion()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub buttonGuardar_Click(sender As System.Object, e As System.EventArgs) Handles buttonGuardar.Click
        Try
            ' Saving is done entirely by the code object. This form adds only the error reporting.
            Me.m_oFrmCode.buttonGuardar_Click()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Edición de textboxes de importes"
    ''' <summary>
    ''' The three fee textboxes share one routine in m_oFrmCode. Each handler passes its own
    ''' textbox so the message refers to the field that rejected the text.
    ''' </summary>
    Private Sub textboxHonorariosFinales_TextIsNotNumberException(ByVal sMessage As String) Handles textboxHonorariosFinales.TextIsNotNumberException
        Try
            ' The message comes from the textbox event. It is passed on together with the textbox
            ' that raised it.
            Me.m_oFrmCode.TextIsNotNumberException(Me.textboxHonorariosFinales, sMessage)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub textboxHonorariosRec_TextIsNotNumberException(ByVal sMessage As String) Handles textboxHonorariosRec.TextIsNotNumberException
        Try
            ' This is the same routine as for the final fees, here given the textbox that raised
            ' the event.
            Me.m_oFrmCode.TextIsNotNumberException(Me.textboxHonorariosRec, sMessage)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub textboxHonorariosReales_TextIsNotNumberException(ByVal sMessage As String) Handles textboxHonorariosReales.TextIsNotNumberException
        Try
            ' This is the same routine again, for the actual fees textbox.
            Me.m_oFrmCode.TextIsNotNumberException(Me.textboxHonorariosReales, sMessage)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Menu Handlers (Datos Tecnicos)"

    Protected Sub MenuMuestraFases(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The phases view is opened by the code object. If it opens a child window, that comes
            ' back through the FormShow event.
            Me.m_oFrmCode.MuestraFases()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuMuestraVisar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Approval is delegated. The menu name says Muestra, but the call made is MenuVisar.
            Me.m_oFrmCode.MenuVisar()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub MenuMuestraConceptosEconomicos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Overridable, so a derived form can show the economic concepts in another way.
            Me.m_oFrmCode.MuestraConceptosEconomicos()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region


#Region " Botones "


    Private Sub buttonCancelar_Click(sender As System.Object, e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' Cancelling is left to the code object, which decides what happens to unsaved edits
            ' and to the window.
            Me.m_oFrmCode.buttonCancelar_Click()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
