' Connects the controls, menu commands and lifecycle events of the form to the form's logic object
' m_oFormCode, and wraps each call in the same error handling. Each handler forwards its event to
' a matching method on m_oFormCode, sometimes with the sender and event arguments and sometimes
' without them. A LogSavedException is shown with its own message and is not logged again here.
' Any other exception is first written to the remote log and then reported with only the generic
' default error text. The activation handlers raise FormFocoDatosTecnicosAExplorador instead, and
' RefrescarPantalla refreshes the form only in Edit mode.
Imports Gui.Forms
Imports Gui
Imports Generic.Resources
Imports Gui.FormsC
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.Datatypes.EvlaRex.GestionEconomica
Imports SolteVan.Datatypes.EvlaRex
Imports Generic.Log.Client
Imports Gui.Forms.FormsTools
Imports Generic.Log
Imports SolteVan.EvlaRex


Partial Public Class FormObraOficialAportaciones
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

#Region "--- Atributos ---"


#End Region

#Region "--- Apertura Pantalla    ( FormDatosTecnicos_Closed -> Apertura ) ---"
    ''' <summary>
    ''' Hands the close-time work to m_oFormCode. The form has already closed when this runs, so any
    ''' failure can only reach the user through the standalone message box.
    ''' </summary>
    Private Sub FormDatosTecnicosEdificacion_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Try
            m_oFormCode.FormDatosTecnicosBaremacion_Closed()

        Catch Exc As LogSavedException
            ' This Catch must stay ahead of the general Exception one, because VB uses the first
            ' Catch whose type matches. If the order were swapped, this exception would be logged
            ' a second time and its message would be replaced by the generic text.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            ' The exception is logged before the dialog is shown, so the record exists even if the
            ' user leaves the modal box open. The user sees no detail from the exception itself.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub
#End Region

#Region "Menú Contextual"
    'EJECUTAR COMANDOS
    Protected Sub MenuIraExpediente(ByVal sender As Object, ByVal e As EventArgs)
        ' This method has no Handles clause, so it runs only when it is attached as a handler
        ' elsewhere, for example to a context menu item.
        Try
            m_oFormCode.MenuIrAExpediente()


        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Being Overridable, this method can be replaced by a derived form, which would bypass the
    ''' forward to m_oFormCode.MenuIrADocumento.
    ''' </summary>
    Protected Overridable Sub MenuIraDocumento(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oFormCode.MenuIrADocumento()


        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Every change to the entry date recalculates the update coefficients. As a result, code that
    ''' sets this picker's value also starts the recalculation.
    ''' </summary>
    Private Sub dtPickerFechaEntrada_ValueChanged(sender As Object, e As EventArgs) Handles dtPickerFechaEntrada.ValueChanged
        Try
            m_oFormCode.CalcularCoeficientesActualizacion()

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' The event carries only a message, so the control is passed along with it. This lets the one
    ''' shared TextIsNotNumberException method on m_oFormCode know which box held the invalid text.
    ''' </summary>
    Private Sub textboxHb_TextIsNotNumberException(ByVal sMessage As String) Handles textboxHb.TextIsNotNumberException
        Try
            m_oFormCode.TextIsNotNumberException(textboxHb, sMessage)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as textboxHb: the textboxPc control is paired with the message it raised.
    ''' </summary>
    Private Sub textboxpc_TextIsNotNumberException(ByVal sMessage As String) Handles textboxPc.TextIsNotNumberException
        Try
            m_oFormCode.TextIsNotNumberException(textboxPc, sMessage)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the invalid-number message together with textboxHonorariosFinales.
    ''' </summary>
    Private Sub textboxhonorariosfinales_TextIsNotNumberException(ByVal sMessage As String) Handles textboxHonorariosFinales.TextIsNotNumberException
        Try
            m_oFormCode.TextIsNotNumberException(textboxHonorariosFinales, sMessage)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the invalid-number message together with textboxHonorariosReales.
    ''' </summary>
    Private Sub textboxhonorariosreales_TextIsNotNumberException(ByVal sMessage As String) Handles textboxHonorariosReales.TextIsNotNumberException
        Try
            m_oFormCode.TextIsNotNumberException(textboxHonorariosReales, sMessage)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' This handler is bound to radioA even though it is named for Hr. It forwards to
    ''' m_oFormCode.radioHr_CheckedChanged, passing sender and e unchanged so the callee can inspect
    ''' which control changed.
    ''' </summary>
    Private Sub radioHr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioA.CheckedChanged
        Try
            m_oFormCode.radioHr_CheckedChanged(sender, e)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Bound to radioB and forwarded to m_oFormCode.radioPc_CheckedChanged.
    ''' </summary>
    Private Sub radioPc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioB.CheckedChanged
        Try
            m_oFormCode.radioPc_CheckedChanged(sender, e)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Bound to radioC, and the sender and e are passed through unchanged.
    ''' </summary>
    Private Sub radioC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioC.CheckedChanged
        Try
            m_oFormCode.radioC_CheckedChanged(sender, e)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the change to the social-housing checkbox along with its sender.
    ''' </summary>
    Private Sub checkboxVivSocial_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkboxVivSocial.CheckedChanged
        Try
            m_oFormCode.checkboxVivSocial_CheckedChanged(sender, e)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the change to checkBoxAdmin along with the original sender and arguments.
    ''' </summary>
    Private Sub CheckBoxAdmin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkBoxAdmin.CheckedChanged
        Try
            m_oFormCode.CheckBoxAdmin_CheckedChanged(sender, e)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub radio4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radio4.CheckedChanged
        Try
            m_oFormCode.radio4_CheckedChanged(sender, e)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub radio7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radio7.CheckedChanged
        Try
            m_oFormCode.radio7_CheckedChanged(sender, e)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' The calculation runs in m_oFormCode. This handler only turns any failure into a message box.
    ''' </summary>
    Private Sub buttonCalcHr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCalcHr.Click
        Try
            m_oFormCode.buttonCalcHr_Click(sender, e)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' The handler is named buttonCalcpmb_Click but forwards to buttonCalcPmb_Click. VB identifiers
    ''' are case-insensitive, so the difference in casing has no effect.
    ''' </summary>
    Private Sub buttonCalcpmb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCalcPMb.Click
        Try
            m_oFormCode.buttonCalcPmb_Click(sender, e)

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' The finish action receives no sender or arguments, so m_oFormCode works from its own state.
    ''' </summary>
    Private Sub buttonFinalizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonFinalizar.Click
        Try
            m_oFormCode.buttonFinalizar_Click()

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Tells listeners which file (IdExpediente), document (IdDocumento) and form now have focus.
    ''' Failures here are never shown to the user: a LogSavedException is ignored, and any other
    ''' exception is only logged, so activation is never interrupted by a dialog.
    ''' </summary>
    Private Sub FormDatosTecnicos_Activated(sender As System.Object, e As System.EventArgs) Handles Me.Activated
        Try
            RaiseEvent FormFocoDatosTecnicosAExplorador(IdExpediente, IdDocumento, Me.Name)

        Catch Exc As LogSavedException

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)

        End Try
    End Sub

    Private Sub WinbuttonOO_Click(sender As System.Object, e As System.EventArgs) Handles WinbuttonOO.Click
        Try


        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Because this method is Private and has no Handles clause, it can only be wired up by code
    ''' inside this class, through AddressOf.
    ''' </summary>
    Private Sub MenuDocumentacion(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oFormCode.MenuDocumentacion()

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' The callee is given no arguments, so it must read the checkbox state itself.
    ''' </summary>
    Private Sub checkboxAnulado_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles checkboxAnulado.CheckedChanged
        Try
            m_oFormCode.checkboxAnulado_CheckedChanged()

        Catch Exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' This is a second handler on Me.Activated that raises the same event. Since both handlers run
    ''' on each activation, listeners receive FormFocoDatosTecnicosAExplorador twice per activation.
    ''' </summary>
    Private Sub FormDatosEconomicos_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            RaiseEvent FormFocoDatosTecnicosAExplorador(IdExpediente, IdDocumento, Me.Name)

        Catch Exc As LogSavedException

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)

        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the form only when DisplayMode is Edit. In any other mode the call does nothing,
    ''' apart from the cursor reset in Finally.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If (DisplayMode = Gui.DisplayModes.Edit) Then
                ' The wait cursor is set before Menurefrescar so the user sees activity while the
                ' refresh runs.
                Me.Cursor = Cursors.WaitCursor
                Menurefrescar(sender, e)
            End If

        Catch Exc As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, Exc.Message)

        Catch Exc As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Exc)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)

        Finally
            ' Finally runs on every path, whether the refresh succeeds, fails or is skipped
            ' outside Edit mode, so the cursor is never left as the wait cursor.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#Region " Eventos "

    ''' <summary>
    ''' A parameterless delegate type. Any method with no arguments and no return value can be
    ''' assigned to it.
    ''' </summary>
    Public Delegate Sub BeforeCloseAction()
    Public Delegate Sub FinalizingAction()
    ''' <summary>
    ''' The parameters match what the activation handlers pass: the file id, the document id and the
    ''' form's Name.
    ''' </summary>
    Public Delegate Sub FormFocoDatosTecnicosAExploradorEventHandler(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFormName As String)

#End Region
End Class
