' Routes the menu items and form events of the architect record form to the code object held in
' m_oMeFormFichaArquitectoCode, so this partial class holds no logic of its own beyond error
' handling. Every handler catches errors and reports them the same way: a LogSavedException has
' already been written to the remote log, so only its message is shown. Any other exception is
' logged remotely here and then reported with the default error text. A few print and payment
' handlers first show a BusinessException's user message. ActualizarTituloSolapa is the one method
' that passes errors back to its caller instead of showing them.
Imports Generic.Resources
Imports Generic.ServiceComponents

Partial Public Class FormFichaArquitecto
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys, Gui.Forms.IContextMenuProvider, IBuscador, ISolapa


#Region "Atributos"

    ''' <summary>
    ''' Menu handlers carry no Handles clause, so they run only for the menu events they are
    ''' attached to at run time. Their catch chain is the pattern for the whole class: a
    ''' LogSavedException is shown with its own message and not logged again, and any other
    ''' exception is logged before the generic error box appears.
    ''' </summary>
    Protected Sub MenuEditarDatosPublicos(ByVal sender As Object, ByVal e As _
            System.EventArgs)


        Try
            ' All handlers share this one code object, so it must be assigned before any menu or
            ' form event fires. If it is Nothing, the NullReferenceException falls into the
            ' generic catch and is logged and shown as the default error.
            m_oMeFormFichaArquitectoCode.MenuEditarDatosPublicos()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            ' The exception is saved before the error box is shown, so the log record exists even
            ' if showing the message then fails.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuEditarOtrosDatos(ByVal sender As Object, ByVal e As _
            System.EventArgs)


        Try
            m_oMeFormFichaArquitectoCode.MenuEditarOtrosDatos()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuDatosServiciosContratados(ByVal sender As Object, ByVal e As _
            System.EventArgs)
        Try
            ' The handler name and the called member differ here: the menu handler for contracted
            ' services calls MenuServiciosSuscritos, so a search by the handler's name will not
            ' find the target.
            m_oMeFormFichaArquitectoCode.MenuServiciosSuscritos()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuEditarProtecciondeDatos(ByVal sender As Object, ByVal e As _
            System.EventArgs)

        Try
            m_oMeFormFichaArquitectoCode.MenuEditarProtecciondeDatos()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuVerCertificados(ByVal sender As Object, ByVal e As _
            System.EventArgs)

        Try
            ' The call is spelled MenuverCertificados, but Visual Basic ignores case in
            ' identifiers, so it binds to the same member however the v is written.
            m_oMeFormFichaArquitectoCode.MenuverCertificados()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuCertificadoColegiacion(ByVal sender As Object, ByVal e As _
            System.EventArgs)
        Try
            m_oMeFormFichaArquitectoCode.MenuCertificadoColegiacion()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuEditarDescuentosPersonales(ByVal sender As Object, ByVal e As _
            System.EventArgs)
        Try
            m_oMeFormFichaArquitectoCode.MenuEditarDescuentosPersonales()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The BusinessException catch must stay above the general Exception catch, because Visual
    ''' Basic takes the first catch that matches. If it moved lower, business rule messages would be
    ''' logged as faults and replaced by the default error text. Business errors are shown through
    ''' ShowMsg with MessageForUser and are never logged.
    ''' </summary>
    Protected Sub MenuEditarCobrosPagos(ByVal sender As Object, ByVal e As _
            System.EventArgs)
        Try
            m_oMeFormFichaArquitectoCode.MenuEditarCobrosPagos()
        Catch oe As BusinessException
            Gui.Forms.WinMsgForm.ShowMsg(oe.MessageForUser)
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Envelope printing uses the same three-level catch as payments, so a rejected print request
    ''' reaches the user as a plain message rather than as an error.
    ''' </summary>
    Protected Sub MenuImprimirSobres(ByVal sender As Object, ByVal e As _
            System.EventArgs)

        Try
            m_oMeFormFichaArquitectoCode.MenuImprimirSobres()
        Catch oe As BusinessException
            Gui.Forms.WinMsgForm.ShowMsg(oe.MessageForUser)
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Label printing follows the envelope handler exactly: business message first, then an
    ''' already-logged error, then log-and-report for anything else.
    ''' </summary>
    Protected Sub MenuImprimirEtiquetas(ByVal sender As Object, ByVal e As _
            System.EventArgs)

        Try
            m_oMeFormFichaArquitectoCode.MenuImprimirEtiquetas()
        Catch oe As BusinessException
            Gui.Forms.WinMsgForm.ShowMsg(oe.MessageForUser)
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuEditarSociedades(ByVal sender As Object, ByVal e As _
            System.EventArgs)

        Try
            m_oMeFormFichaArquitectoCode.MenuEditarSociedades()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Protected Sub MenuEditarSobresyEtiquetas(ByVal sender As Object, ByVal e As _
            System.EventArgs)

        Try
            m_oMeFormFichaArquitectoCode.MenuEditarSobresyEtiquetas()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuVerExpedientes(ByVal sender As Object, ByVal e As _
            System.EventArgs)

        Try
            m_oMeFormFichaArquitectoCode.MenuVerExpedientes()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuVerDocumentos(ByVal sender As Object, ByVal e As _
            System.EventArgs)

        Try
            m_oMeFormFichaArquitectoCode.MenuVerDocumentos()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This handler is Private, unlike most menu handlers, so only code in this class can attach
    ''' it. It forwards to m_MenuAsesoria_Click on the code object.
    ''' </summary>
    Private Sub MenuVerConsultas(ByVal sender As Object, ByVal e As _
            System.EventArgs)


        Try
            m_oMeFormFichaArquitectoCode.m_MenuAsesoria_Click()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Enlarging the photo is delegated to UcDatosPersona1_WinPictureBox_Click, the same member a
    ''' picture-box click would reach.
    ''' </summary>
    Private Sub VerFotoMayorTamano(ByVal sender As Object, ByVal e As _
            System.EventArgs)

        Try
            m_oMeFormFichaArquitectoCode.UcDatosPersona1_WinPictureBox_Click()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuRefrescar(ByVal sender As Object, ByVal e As _
            System.EventArgs)

        Try
            ' A failure while refreshing is reported but not rethrown, so the form keeps whatever
            ' data it showed before the call.
            m_oMeFormFichaArquitectoCode.Refrescar()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuRegistroSociedad(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaArquitectoCode.MenuRegistroSociedad()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuSeguros(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            m_oMeFormFichaArquitectoCode.MenuSeguros()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Métodos de sistema generados automáticamente"

    ''' <summary>
    ''' Activated fires every time the form becomes the active window, not only the first time. The
    ''' forwarded Activated call therefore runs repeatedly and has to tolerate that.
    ''' </summary>
    Private Sub FormFichaArquitecto_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    Me.Activated

        Try
            m_oMeFormFichaArquitectoCode.Activated()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Because the exception is caught here, a failure in the forwarded load does not abort the
    ''' Load event, and the form still opens after the error box. The method is Overridable so
    ''' derived forms can replace the load step.
    ''' </summary>
    Protected Overridable Sub FormFichaArquitecto_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    MyBase.Load
        Try
            m_oMeFormFichaArquitectoCode.FormFichaArquitecto_Load()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' SelectedValueChanged also fires when the value is set from code, for example while the
    ''' record is being filled. The forwarded method then runs without any user action.
    ''' </summary>
    Private Sub WinComboBoxTipoColegiado_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinComboBoxTipoColegiado.SelectedValueChanged
        Try
            m_oMeFormFichaArquitectoCode.WinComboBoxTipoColegiado_SelectedValueChanged()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the event handlers, this method shows nothing and passes errors up, leaving the
    ''' caller to decide how to report them.
    ''' </summary>
    Public Sub ActualizarTituloSolapa() Implements ISolapa.ActualizarTituloSolapa
        Try
            ' The title and FormId are built the same way: the TextCol resource string followed by
            ' m_iIdColegiado, turned into text by the & operator. For example, an id of 1234 gives
            ' the resource text with 1234 appended.
            Me.Text = ResourcesPool.GetString("TextCol") & m_iIdColegiado
            Me.FormId = ResourcesPool.GetString("TextCol") & m_iIdColegiado
        Catch oe As Generic.Log.LogSavedException
            ' A LogSavedException is rethrown unchanged because it is already in the remote log.
            Throw oe
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Any other error is logged here and replaced by a fresh LogSavedException. The
            ' caller's LogSavedException catch can then report it without logging it a second
            ' time.
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: the title and FormId are rebuilt first, then the base form
    ''' updates its own texts, then the code object updates the rest. Errors are shown rather than
    ''' rethrown, so a failed language switch leaves the form open with partly updated texts.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)

        Try
            ' GetString is called on the shared ResourcesPool, not on the oMultiLanguage argument,
            ' so the title uses whatever resources the pool currently holds.
            Me.Text = ResourcesPool.GetString("TextCol") & m_iIdColegiado
            Me.FormId = ResourcesPool.GetString("TextCol") & m_iIdColegiado

            MyBase.ChangeLanguage(oMultiLanguage)
            ' The code object's ChangeLanguage runs after the base class call, so any text it sets
            ' is not overwritten by the base form's update.
            m_oMeFormFichaArquitectoCode.ChangeLanguage()

        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged also fires when Checked is set from code, not only when the user clicks, so
    ''' the forwarded method runs in both cases.
    ''' </summary>
    Private Sub WinCheckBoxHabilitado_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinCheckBoxHabilitado.CheckedChanged
        Try
            m_oMeFormFichaArquitectoCode.WinCheckBoxHabilitado_CheckedChanged()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Accept is Overridable, so a derived form can replace the whole step, error handling
    ''' included.
    ''' </summary>
    Protected Overridable Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            m_oMeFormFichaArquitectoCode.WinButtonAceptar_Click()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Cancel mirrors Accept: it is Overridable and uses the same catch chain around the forwarded
    ''' call.
    ''' </summary>
    Protected Overridable Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormFichaArquitectoCode.WinButtonCancelar_Click()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Like the other menu handlers, this one has no Handles clause. It moves to the previous
    ''' record through PreviousColegiado, and any error leaves the current record on screen.
    ''' </summary>
    Private Sub MenuPreviousColegiado(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaArquitectoCode.PreviousColegiado()
        Catch oe As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oe.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

End Class
