Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex

Namespace SolteVan.TorneRa.RegistroDocumental

''' <summary>
''' TorneRa's side of EvlaRex.RegistroDocumental.Utilidades: opens this part's technical data screens
''' (the ones whose menus lead back to TorneRa's expediente, document and economic concepts) and shows
''' a work screen in a modal window when the user works in modal windows.
''' </summary>
Public Class UtilidadesCE

    ''' <summary>
    ''' Chooses the technical data screen by the document's entry date, as EvlaRex's
    ''' Utilidades.IrADatosTecnicos does. Nothing when no screen applies.
    ''' </summary>
    Public Shared Function IrADatosTecnicos(ByVal dtFechaEntrada As DateTime, _
                                            ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                            ByVal sExpedienteCodigo As String, ByVal iIdTipoTrabajo As Integer, _
                                            ByVal iIdFormato As TiposFormatos, ByVal iEnvioCompleto As Integer, _
                                            ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer, _
                                            Optional ByVal iIdObjetoUnicoWorkflow As Integer = 0) As Gui.Forms.WinForm
        Dim dtFechaEntradaEnVigor As DateTime
        Dim dtFechaEntradaNuevoCalculocomplejidad As DateTime
        Dim oDatosTecnicos As New ComponentesDeServidor.RegistroDocumental.DatosTecnicos
        Dim oDocumentos As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim sCodigo As String = sExpedienteCodigo & ", " & iIdDocumento.ToString

        Try
            Try
                dtFechaEntradaEnVigor = Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculo")
            Catch ex As Exception
                dtFechaEntradaEnVigor = "01/02/2010"
            End Try
            Try
                dtFechaEntradaNuevoCalculocomplejidad = Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculoComplejidad")
            Catch ex As Exception
                dtFechaEntradaNuevoCalculocomplejidad = "01/09/2016"
            End Try

            If Not (dtFechaEntrada < dtFechaEntradaNuevoCalculocomplejidad) Then
                If oDocumentos.DameValorCampoEnDocumento(iIdExpediente, iIdDocumento, "id_tipo_grupo_obra") > 0 Then
                    If EvlaRex.RegistroDocumental.Utilidades.ComprobarNuevasTablasTiposParaCalculoComplejidadNuevosTrabajos() Then
                        Return LanzaPantallaDatosTecnicos(True, iIdExpediente, iIdDocumento, sCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)
                    End If
                Else
                    Return LanzaPantallaDatosTecnicos(False, iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)
                End If
            ElseIf dtFechaEntrada >= dtFechaEntradaEnVigor Then
                ' An existing base calculation is replaced only after the user says Yes.
                If oDatosTecnicos.bExisteCalculoBase(iIdExpediente, iIdDocumento) <> 0 Then
                    If Gui.Forms.WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageExisteBaremacionMetodoValoracionAnterior"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        oDatosTecnicos.EliminaBaremacion(iIdExpediente, iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                        Return LanzaPantallaDatosTecnicos(False, iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)
                    End If
                ElseIf EvlaRex.RegistroDocumental.Utilidades.bCompruebaDocumentoNoVigenteEnSuFechadeAlta(iIdTipoDocumentoTitulo, dtFechaEntrada) Then
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageDocumentoObsoletoDebeRetenerse"))
                Else
                    Return LanzaPantallaDatosTecnicos(False, iIdExpediente, iIdDocumento, sCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)
                End If
            ElseIf oDatosTecnicos.bExisteCalculoComplejidad(iIdExpediente, iIdDocumento) <> 0 Then
                Return LanzaPantallaDatosTecnicos(False, iIdExpediente, iIdDocumento, sCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)
            ElseIf iIdTipoTrabajo <> 1 Then
                ' Before the general calculation: work type 1 gets the building base screen, others the other-works screen.
                Return New FormDatosTecnicosOtrosTrabajos(iIdExpediente, iIdDocumento, sCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
            ElseIf EsObraOficial(iIdTipoDocumentoTitulo) Then
                Return New FormObraOficialAportaciones(iIdExpediente, iIdDocumento, sCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
            Else
                Return New FormDatosTecnicosEdificacion(iIdExpediente, iIdDocumento, sCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
            End If
            Return Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' The calculation screen of the title's price method: 0 the general (or 2016) screen, or the official
    ''' works one for the configured title; 1 the other-works screen; 2 nothing (the error was shown).
    ''' </summary>
    Private Shared Function LanzaPantallaDatosTecnicos(ByVal bNuevaComplejidad As Boolean, _
                 ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                 ByVal sExpedienteCodigo As String, ByVal iIdTipoTrabajo As Integer, _
                 ByVal iIdFormato As TiposFormatos, ByVal iEnvioCompleto As Integer, _
                 ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDelegacionTramite As Integer, ByVal dtFechaEntrada As DateTime) As Gui.Forms.WinForm
        Select Case EvlaRex.RegistroDocumental.Utilidades.ComprobarHayMetodoPlantillaParaCalculoPrecio(iIdTipoDocumentoTitulo, dtFechaEntrada)
            Case 0
                If EsObraOficial(iIdTipoDocumentoTitulo) Then
                    Return New FormObraOficialAportaciones(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                ElseIf bNuevaComplejidad Then
                    Return New FormDatosTecnicosNuevoCalculo2016(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite, dtFechaEntrada)
                Else
                    Return New FormDatosTecnicos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
                End If
            Case 1
                Return New FormDatosTecnicosOtrosTrabajos(iIdExpediente, iIdDocumento, sExpedienteCodigo, iIdTipoTrabajo, iIdFormato, iEnvioCompleto, iIdTipoDocumentoTitulo, iIdDelegacionTramite)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>Only the title id in the TiposDocumentosObraOficial setting opens the official works screen.</summary>
    Private Shared Function EsObraOficial(ByVal iIdTipoDocumentoTitulo As Integer) As Boolean
        Dim sTiposDocumentosObraOficial As String = Configuration.ConfigurationSettings.AppSettings("TiposDocumentosObraOficial")
        Return CType(sTiposDocumentosObraOficial, Double) = iIdTipoDocumentoTitulo
    End Function

    ''' <summary>
    ''' Working in modal windows, shows the screen as a dialog of the given size (iAlto -1 keeps its own
    ''' height), which can be maximized where bMaximizable says so; otherwise it opens as the other screens
    ''' do, through the owner's OnFormShow, with the screens it opens in turn, and stays open.
    ''' </summary>
    Public Shared Sub MostrarModal(ByVal frm As Gui.Forms.WinForm, ByVal iAlto As Integer, ByVal iAncho As Integer, ByVal frmPadre As Form, _
                                   Optional ByVal eBorde As FormBorderStyle = FormBorderStyle.FixedSingle, Optional ByVal bMaximizable As Boolean = True)
        Try
            If ValoresTrabajoUsuario.TrabajosEnVentanaModal Then
                If iAlto <> -1 Then frm.Height = iAlto
                frm.Width = iAncho
                frm.FormBorderStyle = eBorde
                frm.MaximizeBox = bMaximizable
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog(frmPadre)
            ElseIf TypeOf frmPadre Is Gui.Forms.WinForm Then
                CType(frmPadre, Gui.Forms.WinForm).OnFormShow(frm, True)
            Else
                frm.Show()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class

End Namespace
