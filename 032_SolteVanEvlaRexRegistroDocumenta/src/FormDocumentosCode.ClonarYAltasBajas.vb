' Clones a document inside its expedient and opens the modal dialogs that add or remove
' colegiados, encargantes and profesionales of the current document, refreshing the parent form
' m_frm afterwards. Each operation first checks whether the document may still be edited, using
' the TORNERA flag, the connected user name and the server's DameDocumentosEnvioCompleto answer.
' For a new document, the add dialogs are chained through FinalizingDelegate and
' BeforeCloseActionDelegate, and the bEditando...NuevoDocumento flags on m_frm decide what runs
' after each dialog closes. The ids m_iIdExpediente and m_iIdDocumento are shared by every method.
' Unexpected exceptions are logged remotely and replaced by LogSavedException, while an existing
' LogSavedException is rethrown without being logged again.
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Encargos
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms

Partial Public Class FormDocumentosCode

    'Evento que se lanza al hacer un ShowForm

#Region "Botones y operaciones CLONAR"

    ''' <summary>
    ''' proceso de clonado de un documento en el mismo expediente
    ''' </summary>
    Friend Sub ClonarDocumento()
        ' These are declared before Try so that Finally can dispose the clone dialog and release
        ' the references whichever path the method takes.
        Dim oFormClonado As FormClonadoDocumento
        Dim oDocumento As Documento
        Dim oExpediente As Expediente
        Dim dsObrasHabilitadas As DataSet
        Try
            oExpediente = New Expediente
            ' Outside TORNERA, users whose delegation code equals the
            ' CodDelegacionDigital setting cannot clone. AndAlso means the setting is read only
            ' when TORNERA is False.
            If (TORNERA = False AndAlso (CType(ConfigurationSettings.AppSettings("CodDelegacionDigital"), Double) = EstadoDeUsuario.CodigoDelegacion)) Then
                WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageNoEsPosibleClonarDocumentosDigitales"))
            Else
                'lanzar formulario de clonado de documentos
                If ComprobarNuevasTablasTipos() Then
                    ' The clone dialog is opened only when ComprobarNuevasTablasTipos returns
                    ' True; otherwise the method ends without any message. The dialog receives the
                    ' expedient id, the current document id and the trimmed archive code shown on
                    ' the parent form.
                    oFormClonado = New FormClonadoDocumento(m_iIdExpediente, m_iIdDocumento, m_frm.TextBoxExpedienteCodigoArchivo.Text.Trim)
                    oFormClonado.ChangeLanguage(Resources.ResourcesPool.Manager)
                    oFormClonado.ChangeColor()
                    oFormClonado.StartPosition = FormStartPosition.CenterParent
                    ' Only an OK result goes on to open the clone and check enabled works; any
                    ' other result simply falls through to the dialog cleanup.
                    If oFormClonado.ShowDialog = DialogResult.OK Then
                        Dim iIdDocumentoAbrir As Integer
                        If oFormClonado.IdDocumentoClonado.Count > 0 Then
                            ' The dialog is released and the form repainted before the new
                            ' document form is built, and the wait cursor covers that build.
                            oFormClonado.Close()
                            oFormClonado.Dispose()
                            m_frm.Refresh()
                            m_frm.Cursor = Cursors.WaitCursor
                            ' Only the first id in IdDocumentoClonado is opened. For example, if
                            ' it holds 57 and 58, only document 57 is shown. A value of 0 or less
                            ' opens nothing and also skips the enabled-works check below.
                            iIdDocumentoAbrir = CInt(oFormClonado.IdDocumentoClonado(0))
                            If (iIdDocumentoAbrir > 0) Then
                                Dim oFormDocumentos As New FormDocumentos(IdExpediente, iIdDocumentoAbrir)
                                ' Showing the new form is left to whatever handles FormShow.
                                RaiseEvent FormShow(oFormDocumentos, True)
                            End If
                        End If
                        'Una vez finalizado el clonado del documento, comprobamos si los colegiados tienen obras habilitadas
                        If TORNERA = False AndAlso iIdDocumentoAbrir > 0 Then
                            oDocumento = New Documento
                            Dim oRow As DataRow
                            Dim sMensaje As String
                            Dim i As Integer
                            ' The loop walks the Colegiados rows of m_dSetDocumento, which belong
                            ' to the document that was cloned from. Each id_colegiado_actual is
                            ' queried against the newly opened document id.
                            For Each oRow In m_dSetDocumento.Tables("Colegiados").Rows()
                                dsObrasHabilitadas = oDocumento.DameColegiadoEnDocumento(oRow("id_colegiado_actual"), IdExpediente, iIdDocumentoAbrir)

                                ' If the InfoObrasHabilitadasEnMunicipio table is missing, nothing
                                ' is shown for that colegiado. If it is empty, the no-recent-works
                                ' message is shown. Otherwise every Descripcion is gathered into
                                ' one list; for example, rows A and B give " - A" and " - B" on
                                ' separate lines.
                                If dsObrasHabilitadas.Tables("InfoObrasHabilitadasEnMunicipio") IsNot Nothing Then
                                    sMensaje = ""
                                    If dsObrasHabilitadas.Tables("InfoObrasHabilitadasEnMunicipio").Rows.Count > 0 Then
                                        For i = 0 To dsObrasHabilitadas.Tables("InfoObrasHabilitadasEnMunicipio").Rows.Count - 1
                                            sMensaje &= " - " & dsObrasHabilitadas.Tables("InfoObrasHabilitadasEnMunicipio").Rows(i).Item("Descripcion").ToString & vbNewLine
                                        Next
                                    Else
                                        WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMensajeNoHayObrasHabilitadasColegiadoEnMunicipioRecientes"))
                                    End If
                                    ' sMensaje stays empty only in the empty-table case, so each
                                    ' colegiado gets at most one of the two messages.
                                    If sMensaje.Trim <> "" Then
                                        WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextObrasHabilitadasEnMunicipio") & ":" & vbNewLine & sMensaje)
                                    End If
                                End If
                            Next
                        End If
                        ' The cursor is reset only inside the OK branch, because the wait cursor
                        ' is set only there. The Catch blocks reset it on errors.
                        m_frm.Cursor = Cursors.Default
                    End If
                    If Not oFormClonado Is Nothing Then
                        oFormClonado.Close()
                        oFormClonado.Dispose()
                    End If
                End If
            End If
        Catch ex As LogSavedException
            ' An already-logged LogSavedException only has the cursor restored before it is
            ' rethrown, so it is not logged twice.
            m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Finally disposes the dialog again even if it was already closed above, then releases
            ' the server helper and the data set.
            If Not oFormClonado Is Nothing Then
                oFormClonado.Dispose()
                oFormClonado = Nothing
            End If
            oDocumento = Nothing
            dsObrasHabilitadas = Nothing
        End Try
    End Sub


#End Region

#Region "Operaciones que implican arrancar otros Formularios"

    ''' <summary>
    ''' Opens the colegiados dialog when the document is editable. Afterwards it either refreshes
    ''' the colegiados list or, while a new document is being set up, moves on to the encargantes
    ''' step and closes the colegiados step.
    ''' </summary>
    Friend Sub MostrarAltaColegiado()
        Dim Formulario As FormFichaColegiadosDocumento
        Dim oDocumento As New Documento
        Try
            ' The wait cursor and repaint come before the editability check, which may call the
            ' server. Finally resets the cursor on every exit, including the early Exit Sub.
            m_frm.Cursor = Cursors.WaitCursor
            m_frm.m_WXPContextMenuGroup.Refresh()
            m_frm.Refresh()

            ' Editing is allowed in four cases: the document is new, TORNERA is False,
            ' the user is "userwebcall" (in any case), or, in TORNERA,
            ' DameDocumentosEnvioCompleto returns 0. Because of OrElse, the server is asked only
            ' when none of the earlier terms holds. Otherwise a message is shown and Save is
            ' disabled.
            If (m_frm.bEsDocumentoNuevo = True Or TORNERA = False) OrElse EstadoDeUsuario.UsuarioConectado.ToLower() = "userwebcall" OrElse (TORNERA And oDocumento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0) Then
                If m_bNuevoModeloTrabajos Then
                    ' Under the new work model, adding members needs the title
                    ' CertificadoDeNoExistenciaSinEfecto. Outside TORNERA, the title
                    ' DireccionObras or the user "usercoag" also allows it. Exit Sub still runs
                    ' Finally, which restores the cursor set above.
                    If Not m_frm.IdTituloDocumento = CLng(TiposDocumentoTitulo.CertificadoDeNoExistenciaSinEfecto) _
                    And Not (TORNERA = False And m_frm.IdTituloDocumento = CLng(TiposDocumentoTitulo.DireccionObras)) _
                    And Not ((TORNERA = False) And EstadoDeUsuario.UsuarioConectado.ToLower() = "usercoag") Then
                        WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextEditarcolegiadosEncargantesHacefaltaComunicacionEncargo"))
                        Exit Sub
                    End If
                End If
                ' The dialog is built with the expedient id, the document id and
                ' m_sCodigoDocumento.
                Formulario = New FormFichaColegiadosDocumento(m_iIdExpediente, m_iIdDocumento, m_sCodigoDocumento)
                ' For a new document, the dialog gets EditandoEncargantesNuevoDocumento as its
                ' before-close action and the colegiados step is flagged as in progress. These two
                ' flags decide what happens after ShowDialog returns.
                If m_frm.bEsDocumentoNuevo = True Then
                    Formulario.BeforeCloseActionDelegate = AddressOf m_frm.EditandoEncargantesNuevoDocumento
                    m_frm.bEditandoColegiadosNuevoDocumento = True
                End If

                Formulario.ChangeLanguage(Resources.ResourcesPool.Manager)
                Formulario.ChangeColor()
                Formulario.ShowDialog()
                m_frm.Refresh()
                ' If the encargantes flag is set once the dialog closes, the encargantes dialog
                ' opens next. Its sender and e arguments are not used, so Nothing is passed.
                If m_frm.bEditandoEncargantesNuevoDocumento = True Then
                    MostrarAltaEncargante(Nothing, Nothing)
                    m_frm.Refresh()
                End If

                ' While the colegiados flag is still set, the step is closed through
                ' CerrarAltaColegiadosNuevoDocumento instead of refreshing the list.
                If m_frm.bEditandoColegiadosNuevoDocumento = False Then
                    m_frm.Refresh()
                    RefrescarListViewColegiados()
                Else
                    CerrarAltaColegiadosNuevoDocumento()
                End If
            Else
                ' The document cannot be edited in this case, so besides the message the parent's
                ' Save button is disabled.
                WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                m_frm.ButtonGuardar.Enabled = False
            End If
            m_frm.Cursor = Cursors.Default
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
            m_frm.Cursor = Cursors.Default
            If Not Formulario Is Nothing Then
                Formulario.Dispose()
                Formulario = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows the parent form again, with the same logging and rethrow pattern as the other
    ''' operations.
    ''' </summary>
    Private Sub VolverAFormularioActual()
        Try
            m_frm.Show()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens the encargantes dialog and, for a new document, picks which step follows it. The
    ''' sender and e arguments are not read, so it can be called directly with Nothing. Unlike the
    ''' colegiados version, the new-work-model check runs before the cursor change and before the
    ''' editability check, and it accepts only the CertificadoDeNoExistenciaSinEfecto title, with no
    ''' DireccionObras or usercoag exception.
    ''' </summary>
    Friend Sub MostrarAltaEncargante(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oFormFichaEncargante As FormFichaEncargante
        Dim oDocumento As New Documento
        Dim oCache As CacheBDCliente

        Try

            If m_bNuevoModeloTrabajos Then
                If Not m_frm.IdTituloDocumento = CLng(TiposDocumentoTitulo.CertificadoDeNoExistenciaSinEfecto) Then
                    WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextEditarcolegiadosEncargantesHacefaltaComunicacionEncargo"))
                    Exit Sub
                End If
            End If
            m_frm.Cursor = Cursors.WaitCursor
            m_frm.Refresh()
            ' This uses the same editability test as the other operations; in TORNERA the server
            ' is asked only when the document is not new and the user is not "userwebcall".
            If (m_frm.bEsDocumentoNuevo = True Or TORNERA = False) OrElse EstadoDeUsuario.UsuarioConectado.ToLower() = "userwebcall" OrElse (TORNERA And oDocumento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0) Then
                oFormFichaEncargante = New FormFichaEncargante(m_iIdExpediente, m_iIdDocumento, m_sCodigoDocumento)

                If m_frm.bEsDocumentoNuevo = True Then

                    'Gestionar accesos segun rol, etapa y tipo proceso:

                    Dim byIntroduccionDatosTecnicosNuevoDocumento As Byte
                    ' Both settings are Byte values compared with the string "1", which Visual
                    ' Basic converts for a numeric comparison, so each test is equality with 1.
                    Dim byIntroduccionDatosEconomicosNuevoDocumento As Byte

                    ' In TORNERA the entry settings come from
                    ' ComponentesDeServidor.Utilidades. Otherwise they come from a CacheBDCliente
                    ' that is created only for this branch.
                    If (TORNERA) Then
                        byIntroduccionDatosTecnicosNuevoDocumento = ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento")
                        byIntroduccionDatosEconomicosNuevoDocumento = ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                    Else
                        oCache = New CacheBDCliente

                        byIntroduccionDatosTecnicosNuevoDocumento = oCache.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento")
                        byIntroduccionDatosEconomicosNuevoDocumento = oCache.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                    End If



                    ' The branches are tried in order, and the first match wins. A final-works
                    ' certificate title always leads to the profesionales step. Next, a barema
                    ' check with technical entry enabled leads to technical data. Economic
                    ' concepts are chosen only when devenga holds, technical entry is off and
                    ' economic entry is on. For example, with barema and devenga both True,
                    ' technical 0 and economic 1, the economic branch is chosen.
                    If (ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(CType(m_frm.comboTitulo.SelectedValue, Integer))) Then
                        ' When the dialog finishes, MostrarAltaProfesional in this class runs and
                        ' continues the setup chain.
                        oFormFichaEncargante.FinalizingDelegate = AddressOf MostrarAltaProfesional
                        oFormFichaEncargante.BeforeCloseActionDelegate = AddressOf m_frm.EditantoProfesionalesNuevoDocumento

                    ElseIf (m_frm.bComprobarBarema()) AndAlso (byIntroduccionDatosTecnicosNuevoDocumento = "1") Then

                        ' MuestraDatosTecnicos runs when the dialog finishes, and the before-close
                        ' action marks technical data as being edited.
                        oFormFichaEncargante.FinalizingDelegate = AddressOf MuestraDatosTecnicos
                        oFormFichaEncargante.BeforeCloseActionDelegate = AddressOf m_frm.EditandoDatosTecnicosNuevoDocumento

                    ElseIf (m_frm.bComprobarDevenga()) AndAlso (byIntroduccionDatosTecnicosNuevoDocumento <> "1") AndAlso (byIntroduccionDatosEconomicosNuevoDocumento = "1") Then

                        ' MuestraConceptosEconomicos runs when the dialog finishes, and the
                        ' before-close action marks economic data as being edited.
                        oFormFichaEncargante.FinalizingDelegate = AddressOf MuestraConceptosEconomicos
                        oFormFichaEncargante.BeforeCloseActionDelegate = AddressOf m_frm.EditandoDatosEconomicosNuevoDocumento
                    Else

                        ' Fallback: clients are only marked as edited, and in TORNERA the
                        ' document structure opens next.
                        oFormFichaEncargante.BeforeCloseActionDelegate = AddressOf m_frm.EditandoEncargantesNuevoDocumento

                        If (TORNERA) Then
                            ' Outside TORNERA the fallback sets no FinalizingDelegate, so nothing
                            ' runs automatically after the dialog.
                            oFormFichaEncargante.FinalizingDelegate = AddressOf MostrarEstructuraDocumental
                        End If


                    End If

                    'FIN Gestionar accesos segun rol, etapa y tipo proceso:


                    m_frm.bEditandoEncargantesNuevoDocumento = True
                End If
                oFormFichaEncargante.ChangeLanguage(Resources.ResourcesPool.Manager)
                oFormFichaEncargante.ChangeColor()
                oFormFichaEncargante.ShowDialog()

                m_frm.Refresh()
                ' A cleared flag means a normal edit, so only the encargantes list is refreshed; a
                ' flag still set means the new-document step is closed instead.
                If m_frm.bEditandoEncargantesNuevoDocumento = False Then
                    RefrescarListViewEncargantes()
                Else
                    CerrarAltaEncargantesNuevoDocumento()
                End If
            Else
                WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                m_frm.ButtonGuardar.Enabled = False
            End If
            m_frm.Cursor = Cursors.Default
        Catch ex As LogSavedException
            m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
            If Not oFormFichaEncargante Is Nothing Then
                oFormFichaEncargante.Dispose()
                oFormFichaEncargante = Nothing
            End If
            ' The cache is created only outside TORNERA and only for a new document; otherwise it
            ' is already Nothing here.
            oCache = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Opens the profesionales dialog after the same editability test, with no new-work-model title
    ''' check. For a new document it chains to technical data, economic concepts or, in TORNERA, the
    ''' document structure. It has no certificate branch, because this dialog is itself the step
    ''' reached from that branch.
    ''' </summary>
    Friend Sub MostrarAltaProfesional()
        Dim oFichaProfesional As FormFichaProfesional
        Dim oDocumento As New Documento
        Dim oCache As CacheBDCliente

        Try
            m_frm.Cursor = Cursors.WaitCursor
            m_frm.Refresh()
            If (m_frm.bEsDocumentoNuevo = True Or TORNERA = False) OrElse EstadoDeUsuario.UsuarioConectado.ToLower() = "userwebcall" OrElse (TORNERA And oDocumento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0) Then
                oFichaProfesional = New FormFichaProfesional(m_iIdExpediente, m_iIdDocumento, m_sCodigoDocumento)

                If m_frm.bEsDocumentoNuevo = True Then

                    'Gestionar accesos segun rol, etapa y tipo proceso:

                    Dim byIntroduccionDatosTecnicosNuevoDocumento As Byte
                    Dim byIntroduccionDatosEconomicosNuevoDocumento As Byte

                    If (TORNERA) Then
                        byIntroduccionDatosTecnicosNuevoDocumento = ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento")
                        byIntroduccionDatosEconomicosNuevoDocumento = ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                    Else
                        oCache = New CacheBDCliente

                        byIntroduccionDatosTecnicosNuevoDocumento = oCache.DameValorDeAtributo("IntroduccionDatosTecnicosNuevoDocumento")
                        byIntroduccionDatosEconomicosNuevoDocumento = oCache.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento")
                    End If


                    ' The barema and devenga rules here are the same as in MostrarAltaEncargante,
                    ' so both dialogs choose the same next step for the same settings.
                    If (m_frm.bComprobarBarema()) AndAlso (byIntroduccionDatosTecnicosNuevoDocumento = "1") Then
                        oFichaProfesional.FinalizingDelegate = AddressOf MuestraDatosTecnicos
                        oFichaProfesional.BeforeCloseActionDelegate = AddressOf m_frm.EditandoDatosTecnicosNuevoDocumento

                    ElseIf (m_frm.bComprobarDevenga()) AndAlso (byIntroduccionDatosTecnicosNuevoDocumento <> "1") AndAlso (byIntroduccionDatosEconomicosNuevoDocumento = "1") Then
                        oFichaProfesional.FinalizingDelegate = AddressOf MuestraConceptosEconomicos
                        oFichaProfesional.BeforeCloseActionDelegate = AddressOf m_frm.EditandoDatosEconomicosNuevoDocumento
                    Else

                        ' The fallback flags profesionales as being edited. In TORNERA,
                        ' MostrarEstructuraDocumental also runs when the dialog finishes.
                        oFichaProfesional.BeforeCloseActionDelegate = AddressOf m_frm.EditantoProfesionalesNuevoDocumento

                        If (TORNERA) Then
                            oFichaProfesional.FinalizingDelegate = AddressOf MostrarEstructuraDocumental
                        End If
                    End If


                    'FIN Gestionar accesos segun rol, etapa y tipo proceso:


                    m_frm.bEditandoProfesionalesNuevoDocumento = True
                End If
                oFichaProfesional.ChangeLanguage(Resources.ResourcesPool.Manager)
                oFichaProfesional.ChangeColor()
                oFichaProfesional.ShowDialog()

                m_frm.Refresh()
                ' The list is always refreshed, with no separate close step for a new document.
                ' The remove-agents link is enabled only if the grid still has at least one
                ' record.
                RefrescarListViewProfesionales()
                m_frm.WinLinkLabelBajaAgentes.Enabled = (m_frm.WinDataGridProfesionales.Binder.RecordCount > 0)
            Else
                WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                m_frm.ButtonGuardar.Enabled = False
            End If
            m_frm.Cursor = Cursors.Default
        Catch ex As LogSavedException
            m_frm.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frm.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCache = Nothing
            oDocumento = Nothing
            If Not oFichaProfesional Is Nothing Then
                oFichaProfesional.Dispose()
                oFichaProfesional = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Opens the remove-colegiados dialog only if the document is editable, the new-work-model
    ''' title rules allow it, the document has colegiados and no effects have been collected. Each
    ''' refusal shows its own message. The cursor is not changed here.
    ''' </summary>
    Friend Sub MostrarBajaColegiado()
        Dim oDoc As Documento
        Dim oFormBajaColegiado As FormBajaColegiado
        Try
            oDoc = New Documento
            If (m_frm.bEsDocumentoNuevo = True Or TORNERA = False) OrElse EstadoDeUsuario.UsuarioConectado.ToLower() = "userwebcall" OrElse (TORNERA And oDoc.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0) Then
                If m_bNuevoModeloTrabajos Then
                    ' This uses the same title and user exceptions as MostrarAltaColegiado, but
                    ' with AndAlso, so the later terms are evaluated only while the earlier ones
                    ' hold.
                    If Not m_frm.IdTituloDocumento = CLng(TiposDocumentoTitulo.CertificadoDeNoExistenciaSinEfecto) _
                    AndAlso Not (TORNERA = False And m_frm.IdTituloDocumento = CLng(TiposDocumentoTitulo.DireccionObras)) _
                    AndAlso Not ((TORNERA = False) And EstadoDeUsuario.UsuarioConectado.ToLower() = "usercoag") Then
                        WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextEditarcolegiadosEncargantesHacefaltaComunicacionEncargo"))
                        Exit Sub
                    End If
                End If
                Dim dSetBajaColegiado As New DataSet
                ' The empty DataSet created on the previous line is replaced at once by the server
                ' result.
                dSetBajaColegiado = oDoc.DameInfoBajaColegiadosDeDocumento(m_iIdExpediente, m_iIdDocumento)
                ' At least one Colegiados row is needed. The first column of the first
                ' EfectosCobrados row is then read as a boolean, and when it is True the removal
                ' is refused.
                If dSetBajaColegiado.Tables("Colegiados").Rows.Count > 0 Then
                    If Not dSetBajaColegiado.Tables("EfectosCobrados").Rows(0).Item(0) Then
                        oFormBajaColegiado = New FormBajaColegiado(m_iIdExpediente, m_iIdDocumento)

                        oFormBajaColegiado.ChangeLanguage(Resources.ResourcesPool.Manager)
                        oFormBajaColegiado.ChangeColor()
                        oFormBajaColegiado.ShowDialog()
                        m_frm.Refresh()
                        RefrescarListViewColegiados()

                        ' After the removal, the remove-colegiados link stays enabled only while
                        ' the grid still has records.
                        m_frm.WinLinkLabelBajaArquitectos.Enabled = (m_frm.dataGridColegiadosDocumento.Binder.RecordCount > 0)
                    Else
                        WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageBajaColegiadosDocumentoEfectosCobrados"))
                    End If
                Else
                    WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageNoHayColegiadosEnDocumento"))
                End If
            Else
                WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                m_frm.ButtonGuardar.Enabled = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDoc = Nothing
            If Not oFormBajaColegiado Is Nothing Then
                oFormBajaColegiado.Dispose()
                oFormBajaColegiado = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the remove-encargantes dialog after the same editability test, then refreshes the
    ''' encargantes list and enables the remove link only while the grid still has records.
    ''' </summary>
    Friend Sub MostrarBajaEncargante()
        Dim oDoc As Documento
        Dim oFormBajaEncargante As FormBajaEncargante

        Try
            oDoc = New Documento
            If (m_frm.bEsDocumentoNuevo = True Or TORNERA = False) OrElse EstadoDeUsuario.UsuarioConectado.ToLower() = "userwebcall" OrElse (TORNERA And oDoc.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0) Then
                ' Here the EdicionRegistro permission can lift the title restriction. Because And
                ' does not short-circuit, the permission is checked even when
                ' m_bNuevoModeloTrabajos is False.
                If m_bNuevoModeloTrabajos _
                And Not m_frm.IdTituloDocumento = CLng(TiposDocumentoTitulo.CertificadoDeNoExistenciaSinEfecto) _
                And Not SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.EdicionRegistro) Then

                    WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextEditarcolegiadosEncargantesHacefaltaComunicacionEncargo"))
                    Exit Sub
                End If
                oFormBajaEncargante = New FormBajaEncargante(m_iIdExpediente, m_iIdDocumento)

                oFormBajaEncargante.ChangeLanguage(Resources.ResourcesPool.Manager)
                oFormBajaEncargante.ChangeColor()
                oFormBajaEncargante.ShowDialog()
                m_frm.Refresh()
                RefrescarListViewEncargantes()
                m_frm.WinLinkLabelBajapromotores.Enabled = (m_frm.winDataGridEncargantesDocumento.Binder.RecordCount > 0)

            Else
                WinMsgForm.ShowMsg(Resources.ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                m_frm.ButtonGuardar.Enabled = False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDoc = Nothing
            If Not oFormBajaEncargante Is Nothing Then
                oFormBajaEncargante.Dispose()
                oFormBajaEncargante = Nothing
            End If
        End Try
    End Sub

#End Region
End Class
