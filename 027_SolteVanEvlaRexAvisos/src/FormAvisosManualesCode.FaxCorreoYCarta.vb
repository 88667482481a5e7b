' Creates manual notices for the current expediente and document by fax, email or letter, with
' each method called from the grids. Each generator resets the form's shared EnumSerieAviso to -1
' and reads the series from whichever entity combo is visible. For series that need it, it checks
' the document's state. It then loads candidate templates with CargarTablaDeTipos and picks one,
' showing a dialog when there are several. A positive template id leads to a GestorAvisos call,
' after which Refrescar redraws the grid. Business and already-logged exceptions propagate
' unchanged; any other exception is written to the remote log and replaced by a LogSavedException.
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.UtilityForms
Imports Generic.Resources
Imports Generic.Databases
Imports Gui.Forms

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class FormAvisosManualesCode

#Region "Métodos accesibles desde grids"

    ''' <summary>
    ''' Genera aviso por Fax
    ''' </summary>
    Friend Sub GenerarFax()
        ' Template id decided further down: values above 0 are real ids, -1 means no template
        ' exists for the series, and -2 means the user cancelled the selection dialog.
        Dim iIdPlantilla As Integer
        Dim oDataSetPlantillas As DataSet

        Dim oGestorAvisos As GestorAvisos
        Dim Entidad As String
        Dim oArquitecto As Arquitecto

        Try

            'Control de pulsación de boton con radiobutton
            'seleccionado para aviso canal Colegiado
            If CType(Me.m_frmMeFormAvisosManuales.WinRadioCol, RadioButton).Checked = True Then
                ' Fax is refused while the colegiado radio button is checked. The method returns
                ' before touching EnumSerieAviso, so the form keeps whatever series value it
                ' already had.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCanalNoPermitidoParaColegiados"))
                Exit Sub
            Else
                oDataSetPlantillas = New DataSet
                ' -1 is the sentinel for "no usable series". Resetting it here stops a value left
                ' by an earlier call from reaching the generation step.
                Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1

                ' The series comes from the colegiado series combo only while comboEntidad is
                ' shown. If both combos are visible, the encargante block below runs afterwards
                ' and its selection replaces this one.
                If Me.m_frmMeFormAvisosManuales.comboEntidad.Visible = True Then

                    If Not Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue Is Nothing Then
                        Me.m_frmMeFormAvisosManuales.EnumSerieAviso = Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue

                        If Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoSubsanaciones Or Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoRecepcionOficiodePago Then
                            Dim oDocumento As New Documento
                            ' Subsanaciones and RecepcionOficiodePago notices need the document in
                            ' Tramitado state. Otherwise the series goes back to -1 after the
                            ' message, and the final gate skips generation.
                            If Not oDocumento.ComprobarEstados(Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Tramitado) Then
                                Call WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoTramitado"))
                                Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1
                            End If
                        End If

                    Else
                        ' No series selected: the message is shown and EnumSerieAviso stays -1
                        ' unless the other combo sets it, so nothing is generated.
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionarSerie"))
                    End If
                End If

                ' Same selection and Tramitado check for the encargante side, reading
                ' WinComboBoxTiposSeriesEnc instead.
                If Me.m_frmMeFormAvisosManuales.ComboEntidadEncargante.Visible = True Then

                    If Not Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.SelectedValue Is Nothing Then
                        Me.m_frmMeFormAvisosManuales.EnumSerieAviso = Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.SelectedValue

                        If Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoSubsanaciones Or Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoRecepcionOficiodePago Then

                            Dim oDocumento As New Documento
                            If Not oDocumento.ComprobarEstados(Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Tramitado) Then
                                Call WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoTramitado"))
                                Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1
                            End If
                        End If

                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionarSerie"))
                    End If

                End If

                ' Generation needs non-empty comboEntidad text and a series other than -1. The
                ' text check uses comboEntidad whichever combo supplied the series.
                If Not Me.m_frmMeFormAvisosManuales.comboEntidad.Text.Trim = "" AndAlso Not Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1 Then

                    ' Loads the candidate templates for the chosen series. Of the four arguments,
                    ' only the third differs between the generators in this class: 2 here, 3 for
                    ' email and 4 for letters.
                    oDataSetPlantillas = CargarTablaDeTipos(2, Me.m_frmMeFormAvisosManuales.EnumSerieAviso, 2, 2)

                    Dim Formulario As FormTipoPlantilla
                    ' The selection dialog is built and styled in every case, even when the row
                    ' count means it is never shown, and it is disposed once the outcome is known.
                    Formulario = New FormTipoPlantilla(oDataSetPlantillas)
                    Formulario.StartPosition = FormStartPosition.CenterParent
                    Formulario.ApplyStyle(Constantes.oEstilo)
                    Formulario.ChangeLanguage(ResourcesPool.Manager)
                    ' Example: 3 rows open the dialog, where OK yields Formulario.iPlantilla and
                    ' Cancel yields -2. 1 row takes the id from its first column without asking. 0
                    ' rows gives -1. Tables(0) has to exist, otherwise indexing throws and ends as
                    ' a LogSavedException.
                    If oDataSetPlantillas.Tables(0).Rows.Count > 1 Then
                        If Formulario.ShowDialog = Windows.Forms.DialogResult.OK Then
                            iIdPlantilla = Formulario.iPlantilla
                        Else
                            iIdPlantilla = -2
                        End If

                    ElseIf oDataSetPlantillas.Tables(0).Rows.Count = 1 Then
                        iIdPlantilla = CType(oDataSetPlantillas.Tables(0).Rows(0).Item(0), Integer)
                    ElseIf oDataSetPlantillas.Tables(0).Rows.Count = 0 Then
                        iIdPlantilla = -1
                    End If
                    Formulario.Dispose()

                    ' Only a positive id generates a notice. The -2 from a cancelled dialog
                    ' matches neither branch, so cancelling ends silently.
                    If iIdPlantilla > 0 Then

                        'Generación de Aviso
                        oGestorAvisos = New GestorAvisos
                        ' The pending and history datasets are swapped for empty ones before the
                        ' new notice is created.
                        Me.m_dSetAvisosPendientes = New DataSet
                        Me.m_dSetAvisosHistorico = New DataSet
                        Entidad = Me.m_frmMeFormAvisosManuales.comboEntidad.Text.Trim

                        ' Passes the class member iEntidad as the entity id, together with the Fax
                        ' channel, the Digital format, the validated series, the chosen template
                        ' and the connected user.
                        oGestorAvisos.GeneraAvisoCanal(iEntidad, _
                                                       Me.m_frmMeFormAvisosManuales.Id_Expediente, _
                                                       Me.m_frmMeFormAvisosManuales.Id_Documento, _
                                                       ComponentesDeServidor.Constantes.ETipoCanal.Fax, _
                                                       ComponentesDeServidor.Constantes.ETipoFormatoAviso.Digital, _
                                                       Me.m_frmMeFormAvisosManuales.EnumSerieAviso, _
                                                       iIdPlantilla, _
                                                       EstadoDeUsuario.UsuarioConectado)

                        'Refresca el grid reflejando el aviso que se acaba de generar
                        Call Me.Refrescar()

                    ElseIf iIdPlantilla = -1 Then
                        ' -1 here means CargarTablaDeTipos returned no rows for this series and
                        ' channel.
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                    End If
                End If
            End If

        Catch ex As Generic.ServiceComponents.BusinessException
            ' Business exceptions and already-logged exceptions are rethrown as they are, so they
            ' are not logged a second time.
            Throw ex
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            ' Any other exception is written to the remote log and replaced by a new parameterless
            ' LogSavedException.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oGestorAvisos Is Nothing Then
                oGestorAvisos = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Grid entry point with no arguments; it delegates to the overload below using the class
    ''' member iEntidad. The overload already converts unexpected exceptions, so this wrapper only
    ''' logs failures that escape that conversion.
    ''' </summary>
    Friend Sub GenerarCorreoElectronico()
        Try
            Call GenerarCorreoElectronico(iEntidad)
        Catch ex As Generic.ServiceComponents.BusinessException
            Throw ex
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Genera aviso por Correo Electrónico
    ''' </summary>
    Friend Sub GenerarCorreoElectronico(ByVal iIdEntidad As Integer)
        ' A single Documento instance serves every state check in this method.
        Dim oDocumento As New Documento
        Dim oGestorAvisos As GestorAvisos

        Try

            Dim oDataSetPlantillas As New DataSet
            Dim iIdPlantilla As Integer
            Dim oArquitecto As Arquitecto
            Dim oFilaArquitecto As DataRow

            'obtener tipos de serie
            Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1

            ' Unlike fax and letter, email has no colegiado radio check, so it stays available for
            ' colegiados. Series selection and the Tramitado check otherwise match GenerarFax.
            If Me.m_frmMeFormAvisosManuales.comboEntidad.Visible = True Then

                If Not Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue Is Nothing Then
                    Me.m_frmMeFormAvisosManuales.EnumSerieAviso = Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue
                    If Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoSubsanaciones Or Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoRecepcionOficiodePago Then
                        If Not oDocumento.ComprobarEstados(Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Tramitado) Then
                            Call WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoTramitado"))
                            Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1
                        End If
                    End If
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionarSerie"))
                End If

            End If

            ' When both combos are visible, the encargante series read here overrides the
            ' colegiado one.
            If Me.m_frmMeFormAvisosManuales.ComboEntidadEncargante.Visible = True Then

                If Not Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.SelectedValue Is Nothing Then
                    Me.m_frmMeFormAvisosManuales.EnumSerieAviso = Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.SelectedValue
                    If Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoSubsanaciones Or Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoRecepcionOficiodePago Then
                        If Not oDocumento.ComprobarEstados(Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Tramitado) Then
                            Call WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoTramitado"))
                            Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1
                        End If
                    End If
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionarSerie"))
                End If

            End If

            ' Same gate as the other generators: comboEntidad text must be non-empty and the
            ' series must not be -1.
            If Not Me.m_frmMeFormAvisosManuales.comboEntidad.Text.Trim = "" AndAlso Not Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1 Then

                ' Email also needs the document in DocFirmadoEnConforme state or, for the
                ' SerieCartaFinObra series only, in AvisoConsultaInterna state. OrElse skips the
                ' second check once the first passes. If both fail,
                ' TextMessageDocumentoNoRevisadoAdm is shown.
                If oDocumento.ComprobarEstados(Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.DocFirmadoEnConforme) OrElse _
                    (Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieCartaFinObra AndAlso oDocumento.ComprobarEstados(Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AvisoConsultaInterna)) Then

                    ' When m_iIdTipoDocumentoTitulo is 95, templates are loaded for series 36
                    ' instead of the selected series; the generation step below uses the same
                    ' substitution.
                    If Me.m_frmMeFormAvisosManuales.m_iIdTipoDocumentoTitulo = 95 Then
                        oDataSetPlantillas = CargarTablaDeTipos(2, 36, 3, 2)
                    Else
                        oDataSetPlantillas = CargarTablaDeTipos(2, Me.m_frmMeFormAvisosManuales.EnumSerieAviso, 3, 2)
                    End If

                    Dim Formulario As FormTipoPlantilla
                    Formulario = New FormTipoPlantilla(oDataSetPlantillas)
                    Formulario.StartPosition = FormStartPosition.CenterParent
                    Formulario.ApplyStyle(Constantes.oEstilo)
                    Formulario.ChangeLanguage(ResourcesPool.Manager)
                    ' 0, 1 or many template rows decide iIdPlantilla exactly as in GenerarFax,
                    ' including -2 on cancel.
                    If oDataSetPlantillas.Tables(0).Rows.Count > 1 Then
                        If Formulario.ShowDialog = Windows.Forms.DialogResult.OK Then
                            iIdPlantilla = Formulario.iPlantilla
                        Else
                            iIdPlantilla = -2
                        End If

                    ElseIf oDataSetPlantillas.Tables(0).Rows.Count = 1 Then
                        iIdPlantilla = CType(oDataSetPlantillas.Tables(0).Rows(0).Item(0), Integer)

                    ElseIf oDataSetPlantillas.Tables(0).Rows.Count = 0 Then
                        iIdPlantilla = -1

                    End If
                    Formulario.Dispose()

                    ' A cancelled dialog (-2) ends here with no message.
                    If iIdPlantilla > 0 Then

                        'Generación de Aviso
                        oGestorAvisos = New GestorAvisos
                        ' The avisos datasets are emptied before generation, as in the other
                        ' channels.
                        Me.m_dSetAvisosPendientes = New DataSet
                        Me.m_dSetAvisosHistorico = New DataSet
                        Dim Entidad As String
                        Entidad = Me.m_frmMeFormAvisosManuales.comboEntidad.Text.Trim

                        ' Routing: a title type other than 95 uses the selected series, and the
                        ' two cese series go to their own GestorAvisos methods. Type 95 always
                        ' generates on series 36 through the email channel.
                        If Me.m_frmMeFormAvisosManuales.m_iIdTipoDocumentoTitulo <> 95 Then
                            If Me.m_frmMeFormAvisosManuales.EnumSerieAviso <> ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoCeseRenuncia And Me.m_frmMeFormAvisosManuales.EnumSerieAviso <> ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoCeseArquitecto Then
                                ' Standard email notice for the entity received as iIdEntidad, in
                                ' Digital format, with the template chosen above.
                                oGestorAvisos.GeneraAvisoCanal(iIdEntidad,
                                                               Me.m_frmMeFormAvisosManuales.Id_Expediente,
                                                               Me.m_frmMeFormAvisosManuales.Id_Documento,
                                                               ComponentesDeServidor.Constantes.ETipoCanal.CorreoElectronico,
                                                               ComponentesDeServidor.Constantes.ETipoFormatoAviso.Digital,
                                                               Me.m_frmMeFormAvisosManuales.EnumSerieAviso,
                                                               iIdPlantilla,
                                                               EstadoDeUsuario.UsuarioConectado)
                            Else
                                ' The cese methods receive only the expediente, the document and
                                ' the user; no entity, channel or template is passed. A positive
                                ' template id is still needed to reach this point.
                                If Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoCeseRenuncia Then
                                    oGestorAvisos.GenerarAvisosRenunciaOtrosTecnicos(Me.m_frmMeFormAvisosManuales.Id_Expediente, _
                                                                                     Me.m_frmMeFormAvisosManuales.Id_Documento, _
                                                                                     EstadoDeUsuario.UsuarioConectado)
                                ElseIf Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoCeseArquitecto Then
                                    oGestorAvisos.GeneraAvisosCeseArquitectoPorEncargante(Me.m_frmMeFormAvisosManuales.Id_Expediente, _
                                                                                          Me.m_frmMeFormAvisosManuales.Id_Documento, _
                                                                                          EstadoDeUsuario.UsuarioConectado)
                                End If

                            End If
                        Else
                            ' Series 36 is passed literally, matching the templates loaded for
                            ' title type 95.
                            oGestorAvisos.GeneraAvisoCanal(iIdEntidad,
                                                           Me.m_frmMeFormAvisosManuales.Id_Expediente,
                                                           Me.m_frmMeFormAvisosManuales.Id_Documento,
                                                           ComponentesDeServidor.Constantes.ETipoCanal.CorreoElectronico,
                                                           ComponentesDeServidor.Constantes.ETipoFormatoAviso.Digital,
                                                           36,
                                                           iIdPlantilla,
                                                           EstadoDeUsuario.UsuarioConectado)
                        End If

                        'Refresca el grid reflejando el aviso que se acaba de generar
                        Call Me.Refrescar()

                    ElseIf iIdPlantilla = -1 Then
                        ' -1 means no template rows exist for this series with the email argument
                        ' set.
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                    End If
                Else
                    ' Reached when neither of the document-state conditions checked above holds.
                    Call WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoRevisadoAdm"))
                End If

            End If

        Catch ex As Generic.ServiceComponents.BusinessException
            ' Same propagation rule as GenerarFax: business and already-logged exceptions pass
            ' through unchanged.
            Throw ex
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            ' Other failures are logged remotely and turned into a LogSavedException, which the
            ' parameterless overload then rethrows without logging again.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
            oGestorAvisos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Genera avisos por Carta
    ''' </summary>
    Friend Sub GenerarCarta()

        Dim iIdPlantilla As Integer
        Dim oDataSetPlantillas As DataSet

        Dim oGestorAvisos As GestorAvisos
        Dim Entidad As String
        Dim oArquitecto As Arquitecto

        Try

            'Control de pulsación de boton con radiobutton
            'seleccionado para aviso canal Colegiado
            If CType(Me.m_frmMeFormAvisosManuales.WinRadioCol, RadioButton).Checked = True Then
                ' Letters, like fax, are refused while the colegiado radio button is checked, and
                ' EnumSerieAviso is left untouched.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCanalNoPermitidoParaColegiados"))
                Exit Sub
            Else
                ' Reset to the -1 sentinel so that only a series validated in this call can reach
                ' generation.
                Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1


                ' Series selection mirrors GenerarFax: the colegiado combo is read first, and the
                ' encargante combo, when visible, has the last word.
                If Me.m_frmMeFormAvisosManuales.comboEntidad.Visible Then

                    If Not Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue Is Nothing Then
                        Me.m_frmMeFormAvisosManuales.EnumSerieAviso = Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesCol.SelectedValue

                        If Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoSubsanaciones Or Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoRecepcionOficiodePago Then
                            Dim oDocumento As New Documento
                            ' The Tramitado requirement applies to the Subsanaciones and
                            ' RecepcionOficiodePago series; on failure the series returns to -1.
                            If Not oDocumento.ComprobarEstados(Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Tramitado) Then
                                Call WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoTramitado"))
                                Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1
                            End If
                        End If
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionarSerie"))
                    End If
                End If

                If Me.m_frmMeFormAvisosManuales.ComboEntidadEncargante.Visible = True Then

                    If Not Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.SelectedValue Is Nothing Then
                        Me.m_frmMeFormAvisosManuales.EnumSerieAviso = Me.m_frmMeFormAvisosManuales.WinComboBoxTiposSeriesEnc.SelectedValue

                        If Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoSubsanaciones Or Me.m_frmMeFormAvisosManuales.EnumSerieAviso = ComponentesDeServidor.Constantes.ETipoSerie.SerieAvisoRecepcionOficiodePago Then

                            Dim oDocumento As New Documento
                            If Not oDocumento.ComprobarEstados(Me.m_frmMeFormAvisosManuales.Id_Expediente, Me.m_frmMeFormAvisosManuales.Id_Documento, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Tramitado) Then
                                Call WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoTramitado"))
                                Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1
                            End If
                        End If

                    Else
                        ' Missing encargante series: only the message is shown, and generation
                        ' proceeds only if the colegiado block left a valid series.
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionarSerie"))
                    End If

                End If

                ' Generation gate shared with the other channels: non-empty comboEntidad text and
                ' a series other than -1.
                If Not Me.m_frmMeFormAvisosManuales.comboEntidad.Text.Trim = "" AndAlso Not Me.m_frmMeFormAvisosManuales.EnumSerieAviso = -1 Then

                    ' Same template query as GenerarFax except for the third argument, which is 4
                    ' here.
                    oDataSetPlantillas = CargarTablaDeTipos(2, Me.m_frmMeFormAvisosManuales.EnumSerieAviso, 4, 2)

                    Dim Formulario As FormTipoPlantilla
                    Formulario = New FormTipoPlantilla(oDataSetPlantillas)
                    Formulario.StartPosition = FormStartPosition.CenterParent
                    Formulario.ApplyStyle(Constantes.oEstilo)
                    Formulario.ChangeLanguage(ResourcesPool.Manager)
                    ' Row count decides the template: many opens the dialog, one is taken directly
                    ' and none gives -1.
                    If oDataSetPlantillas.Tables(0).Rows.Count > 1 Then
                        If Formulario.ShowDialog = Windows.Forms.DialogResult.OK Then
                            iIdPlantilla = Formulario.iPlantilla
                        Else
                            iIdPlantilla = -2
                        End If

                    ElseIf oDataSetPlantillas.Tables(0).Rows.Count = 1 Then
                        iIdPlantilla = CType(oDataSetPlantillas.Tables(0).Rows(0).Item(0), Integer)
                    ElseIf oDataSetPlantillas.Tables(0).Rows.Count = 0 Then
                        iIdPlantilla = -1
                    End If
                    Formulario.Dispose()

                    ' Only a positive template id generates; a cancelled dialog (-2) exits without
                    ' a message.
                    If iIdPlantilla > 0 Then

                        'Generación de Aviso
                        oGestorAvisos = New GestorAvisos
                        Me.m_dSetAvisosPendientes = New DataSet
                        Me.m_dSetAvisosHistorico = New DataSet
                        Entidad = Me.m_frmMeFormAvisosManuales.comboEntidad.Text.Trim

                        ' Generates through the Carta channel but still with the Digital format.
                        ' The entity id is the class member iEntidad.
                        oGestorAvisos.GeneraAvisoCanal(iEntidad, _
                                                       Me.m_frmMeFormAvisosManuales.Id_Expediente, _
                                                       Me.m_frmMeFormAvisosManuales.Id_Documento, _
                                                       ComponentesDeServidor.Constantes.ETipoCanal.Carta, _
                                                       ComponentesDeServidor.Constantes.ETipoFormatoAviso.Digital, _
                                                       Me.m_frmMeFormAvisosManuales.EnumSerieAviso, _
                                                       iIdPlantilla, _
                                                       EstadoDeUsuario.UsuarioConectado)

                        'Refresca el grid reflejando el aviso que se acaba de generar
                        Call Me.Refrescar()

                    ElseIf iIdPlantilla = -1 Then
                        ' No template rows exist for this series with the letter argument set.
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoEstaDisponibleEsteTipoDeAviso"))
                    End If
                End If
            End If

        Catch ex As Generic.ServiceComponents.BusinessException
            ' Business and already-logged exceptions propagate unchanged to the caller.
            Throw ex
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            ' Unexpected exceptions are logged remotely and replaced by a LogSavedException.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oGestorAvisos Is Nothing Then
                oGestorAvisos = Nothing
            End If
        End Try
    End Sub

#End Region

End Class
