' Drives the automatic notice generation form. On load it fills the unpaid-days box from the
' PlazoDiasPagosAvisosDevengo_Primero application setting and derives a default date range from
' it. On request it reads the range and day count, picks one of six GestorAvisos calls from the
' recipient choice (colegiado or encargante) and the notice level (first, second or third), and
' reports how many notices were created. The delegation code and connected user come from
' EstadoDeUsuario. Unexpected errors are logged remotely and replaced by LogSavedException, while
' already logged ones pass through.
Option Strict Off
Option Explicit On
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Seguridad

Public Class FormSecuenciaAvisosAutomaticaCode

    ''' <summary>
    ''' Form whose controls hold every input; it is set only by the constructor and used by every
    ''' other method.
    ''' </summary>
    Private m_oForm As FormSecuenciaAvisosAutomatica

    Private Const CONCEPTO_MAXIMO_PAGAR_VISADO As Integer = 4

    '<INICIO_VARIABLES_DE_ACCESO>
    '<FIN_VARIABLES_DE_ACCESO>

    Public Sub New(ByRef frmForm As FormSecuenciaAvisosAutomatica)

        MyBase.New()

        Try

            m_oForm = frmForm

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub Form_Load()

        Dim dFechaDesde As Date
        Dim dFechaHasta As Date

        Try

            ' The setting is read as text and assigned through implicit conversion, which Option
            ' Strict Off allows; the range below is then computed from the box's Text, not from
            ' the setting itself.
            Me.m_oForm.textboxNumeroDias.DecimalNumber = System.Configuration.ConfigurationSettings.AppSettings("PlazoDiasPagosAvisosDevengo_Primero")

            'EL FORMULARIO SE INICIA CON LAS SIGUIENTES FECHAS
            dFechaDesde = Now.AddDays(-CInt(Me.m_oForm.textboxNumeroDias.Text))
            dFechaHasta = Now

            ' The pickers get a range ending now and starting that many days earlier; e.g. with 30
            ' in the box, the from date is exactly 30 days before the current moment, with the
            ' same time of day.
            Me.m_oForm.dtFechaPartida.Value = dFechaDesde
            Me.m_oForm.dtFechaHasta.Value = dFechaHasta

            ' Defaults to architect recipients and the first notice, which selects the first of
            ' the six generation calls.
            Me.m_oForm.WinRadioButtonColegiado.Checked = True
            Me.m_oForm.RadioPrimerAviso.Checked = True
            Me.m_oForm.radioSegundoAviso.Checked = False
            Me.m_oForm.radioTercerAviso.Checked = False

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub GenerarAvisos()

        Dim iNumeroAvisosGenerados As Integer
        Dim dFechaDesde As Date
        Dim dFechaHasta As Date
        Dim iNumeroDiasSinPagar As Integer
        Dim strMensaje As String()
        Dim oGestorAvisos As GestorAvisos

        Try

            oGestorAvisos = New GestorAvisos


            dFechaDesde = Me.m_oForm.dtFechaPartida.Value
            dFechaHasta = Me.m_oForm.dtFechaHasta.Value
            ' Implicit conversion from the box text to Integer; non-numeric text raises an
            ' exception here, before any message or cursor change, and it is logged and rethrown
            ' as LogSavedException.
            iNumeroDiasSinPagar = Me.m_oForm.textboxNumeroDias.Text

            Gui.Forms.WinMsgForm.showMsg(ResourcesPool.GetString("TextMessageProcesoGeneracionAutomaticaAvisos"))

            ' Repainting before the wait cursor is set keeps the form drawn while the generation
            ' call runs on the same thread.
            Me.m_oForm.Refresh()
            Me.m_oForm.Cursor = System.Windows.Forms.Cursors.WaitCursor

            'Generamos los avisos automáticos 
            If Me.m_oForm.WinRadioButtonColegiado.Checked Then

                ' Both recipient branches chain their series: each level passes, as its first
                ' series argument, the second series of the level below. For example, the
                ' architect second notice pairs ActuacionesPendientesArq with
                ' ActuacionesVisadasArq_30, and the third starts from ActuacionesVisadasArq_30.
                ' The trailing numeric argument differs per case (5, 6, 7 for architects; 9, 10,
                ' 11 for encargantes). If no option in a group is checked, no call is made and the
                ' count stays 0.
                If Me.m_oForm.RadioPrimerAviso.Checked Then
                    ' las series de actuaciones visadas colegiado para pago de visado de colegiacion y de control de fin de obra
                    iNumeroAvisosGenerados = oGestorAvisos.GenerarSerieConsecutivaAvisosArquitectos(ETipoSerie.ActuacionesPendientesArq, ETipoSerie.ActuacionesPendientesArq, 4, dFechaDesde, dFechaHasta, iNumeroDiasSinPagar, ETIPOCANAL.ELECTRONICO_INTERNET, ETIPOFORMATOAVISO.FORMATO_CARD, 5, EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado)

                ElseIf Me.m_oForm.radioSegundoAviso.Checked Then
                    iNumeroAvisosGenerados = oGestorAvisos.GenerarSerieConsecutivaAvisosArquitectos(ETipoSerie.ActuacionesPendientesArq, ETipoSerie.ActuacionesVisadasArq_30, 4, dFechaDesde, dFechaHasta, iNumeroDiasSinPagar, ETIPOCANAL.ELECTRONICO_INTERNET, ETIPOFORMATOAVISO.FORMATO_CARD, 6, EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado)

                ElseIf Me.m_oForm.radioTercerAviso.Checked Then
                    iNumeroAvisosGenerados = oGestorAvisos.GenerarSerieConsecutivaAvisosArquitectos(ETipoSerie.ActuacionesVisadasArq_30, ETipoSerie.ActuacionesPendientesArq_AAL3, 4, dFechaDesde, dFechaHasta, iNumeroDiasSinPagar, ETIPOCANAL.ELECTRONICO_INTERNET, ETIPOFORMATOAVISO.FORMATO_CARD, 7, EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado)
                End If

            ElseIf Me.m_oForm.WinRadioButtonEncargante.Checked Then

                If Me.m_oForm.RadioPrimerAviso.Checked Then
                    'AAE_1
                    iNumeroAvisosGenerados = oGestorAvisos.GenerarSerieConsecutivaAvisosEncargantes(ETipoSerie.ActuacionesRegistradas, ETipoSerie.ActuacionesRegistradas, dFechaDesde, dFechaHasta, iNumeroDiasSinPagar, ETIPOCANAL.ELECTRONICO_INTERNET, ETIPOFORMATOAVISO.FORMATO_CARD, 9, EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado)

                ElseIf Me.m_oForm.radioSegundoAviso.Checked Then
                    'AAE_2
                    iNumeroAvisosGenerados = oGestorAvisos.GenerarSerieConsecutivaAvisosEncargantes(ETipoSerie.ActuacionesRegistradas, ETipoSerie.AAE2_ActuacionesRegistradas, dFechaDesde, dFechaHasta, iNumeroDiasSinPagar, ETIPOCANAL.ELECTRONICO_INTERNET, ETIPOFORMATOAVISO.FORMATO_CARD, 10, EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado)

                ElseIf Me.m_oForm.radioTercerAviso.Checked Then
                    'AAE_3
                    iNumeroAvisosGenerados = oGestorAvisos.GenerarSerieConsecutivaAvisosEncargantes(ETipoSerie.AAE2_ActuacionesRegistradas, ETipoSerie.AAE3_ActuacionesRegistradas, dFechaDesde, dFechaHasta, iNumeroDiasSinPagar, ETIPOCANAL.ELECTRONICO_INTERNET, ETIPOFORMATOAVISO.FORMATO_CARD, 11, EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado)

                End If

            End If

            ' The cursor is restored before any result message, and each catch below restores it
            ' too, so a failed generation does not leave the wait cursor on.
            Me.m_oForm.Cursor = System.Windows.Forms.Cursors.Default

            'Mostramos el resultado de los Avisos automáticos generados
            If iNumeroAvisosGenerados > 0 Then

                'Avisos Automaticos Generados

                ReDim strMensaje(4)
                ' Five pieces are joined with String.Concat; e.g. 12 notices gives the
                ' generated-notices text, a space, "12", ". " and the text asking the user to
                ' consult them.
                strMensaje(0) = Generic.Resources.ResourcesPool.GetString("TextAvisoAutomaticosGenerados")
                strMensaje(1) = " "
                strMensaje(2) = iNumeroAvisosGenerados
                strMensaje(3) = ". "
                strMensaje(4) = Generic.Resources.ResourcesPool.GetString("TextConsultarAvisoAutomaticosGenerados")

                Gui.Forms.WinMsgForm.showMsg(String.Concat(strMensaje))

            ElseIf iNumeroAvisosGenerados = 0 Then

                ' Reached for a count of zero, including when no generation call was made; it
                ' shows only the generated-notices text followed by " 0 ". A negative count shows
                ' no message at all.
                Gui.Forms.WinMsgForm.showMsg(Generic.Resources.ResourcesPool.GetString("TextAvisoAutomaticosGenerados") & " " & iNumeroAvisosGenerados & " ")

            End If

        Catch ex As BusinessException

            ' Business errors are passed on without remote logging, after the cursor is reset.
            Me.m_oForm.Cursor = System.Windows.Forms.Cursors.Default

            Throw ex

        Catch ex As LogSavedException

            Me.m_oForm.Cursor = System.Windows.Forms.Cursors.Default

            Throw ex

        Catch ex As Exception

            Me.m_oForm.Cursor = System.Windows.Forms.Cursors.Default

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Shows the error text, then selects the whole contents of the given box and focuses it, so
    ''' the user can type straight over the bad entry.
    ''' </summary>
    Friend Sub TextIsNotNumberException(ByVal TextboxObject As Gui.Forms.WinTextBox, ByVal sMessage As String)

        Try

            Gui.Forms.WinMsgForm.ShowError(sMessage)

            'SELCCIONAMOS EL TEXTO  QUE INTRODUJO DE MANERA INCORRECTA
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)

            TextboxObject.Focus()

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    Friend Sub AvisosPendientes()

        Dim oForm As FormAvisosPendientes

        Try

            oForm = New FormAvisosPendientes

            ' Only raises FormShow with a new pending-notices window and the has-children flag set
            ' to True; how that window is shown is left to the event's handler.
            RaiseEvent FormShow(oForm, True)

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    ' Cambia el idioma.
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            ' Se ha producido un error grave que se registra.
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

    '<KEYWORD_DE_EVENTOS>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
    '<FIN_KEYWORD_DE_EVENTOS>
End Class
