' Switches the form between view and edit modes, and shows the field set that matches the type
' held in m_iTipo (1, 2 or 3). Each routine works through m_oFrm, setting Visible, Enabled or
' DisplayMode on its controls. The routines share the flags m_bHayBaremacion, m_bHayDocumentos and
' m_bBaremacionConfirmada, and the global TORNERA constant, which selects a smaller set of
' commands. The edit entry points put groups into Edit, push chosen inner fields back to View, and
' then disable menu commands through ControlesModoEdicionBaremacion; the view counterparts
' re-enable those commands according to the flags. Every routine rethrows LogSavedException
' unchanged, and logs any other exception remotely before replacing it with a new
' LogSavedException, so callers only ever see that type.
Option Explicit On
Imports System.Data
Imports Gui
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Resources

Imports SolteVan.EvlaRex.GestionEconomica.Capa_Negocio
Imports SolteVan.EvlaRex.GestionEconomica.Capa_Datos
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.RegistroDocumental.Capa_Datos
Imports SolteVan.EvlaRex.Avisos.Capa_Negocio
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Imports Gui.Forms.WinComboBox
Partial Public Class FormObraOficialAportacionesCode

#Region "Propiedades Privadas"

#End Region

#Region "Subrutinas Private"

    ''' <summary>
    ''' Shows, hides and primes controls for the current m_iTipo. Type 1 shows the Hb/hr pair and
    ''' hides the Pc/Pmb pair; types 2 and 3 do the reverse. Any other value leaves the form
    ''' untouched. The calculate buttons depend on groupPc already being in Edit, so call this after
    ''' ModoEdicionDatosTecnicosObraOficial if the button should appear.
    ''' </summary>
    Private Sub VisibilidadControlesSegunTipoBaremacion()

        Try
            Select Case m_iTipo
                Case 1
                    m_oFrm.textboxHb.Focus()
                    ' Both defaults are written only when textboxHb is empty; a non-empty
                    ' textboxHb leaves textboxhr as it is, even if textboxhr is empty.
                    If m_oFrm.textboxHb.Text = "" Then
                        m_oFrm.textboxHb.Text = "0,00"
                        m_oFrm.textboxhr.Text = "0,00"
                    End If
                    ' Selecting the whole text lets the first keystroke replace it: for "0,00",
                    ' SelectionStart = 0 and SelectionLength = 4.
                    m_oFrm.textboxHb.SelectionStart = 0
                    m_oFrm.textboxHb.SelectionLength = Len(m_oFrm.textboxHb.Text)
                    m_oFrm.labelHb.Visible = True
                    m_oFrm.labelHr.Visible = True
                    m_oFrm.textboxHb.Visible = True
                    m_oFrm.textboxhr.Visible = True
                    ' Case 1 does not touch groupCoeficientes, so it keeps whatever visibility an
                    ' earlier call gave it.
                    m_oFrm.textboxPc.Visible = False
                    m_oFrm.textboxPmb.Visible = False
                    m_oFrm.LabelPc.Visible = False
                    m_oFrm.labelPmb.Visible = False
                    m_oFrm.checkboxVivSocial.Visible = False
                    m_oFrm.checkBoxAdmin.Visible = False
                    m_oFrm.radio7.Visible = False
                    m_oFrm.radio4.Visible = False
                    m_oFrm.groupfases.Visible = False
                    m_oFrm.groupPresupuestos.Visible = False
                    m_oFrm.groupHonorarios.Visible = True
                    m_oFrm.labelPorcenAplicadoHr.Visible = True
                    m_oFrm.labelPorcenAplicadoPc.Visible = False
                    m_oFrm.labelPorcenAplicadoHr.Visible = True
                    m_oFrm.labelPorcenAplicadoPc.Visible = False
                    ' buttonCalcHr is shown only for type 1 while groupPc is in Edit; in view mode
                    ' it stays hidden.
                    If (m_oFrm.groupPc.DisplayMode = DisplayModes.Edit) Then
                        m_oFrm.buttonCalcHr.Visible = True
                    Else
                        m_oFrm.buttonCalcHr.Visible = False
                    End If
                    m_oFrm.buttonCalcPMb.Visible = False

                Case 2
                    m_oFrm.textboxPc.Visible = True
                    m_oFrm.textboxPmb.Visible = True
                    m_oFrm.LabelPc.Visible = True
                    m_oFrm.labelPmb.Visible = True
                    m_oFrm.checkboxVivSocial.Visible = True
                    m_oFrm.checkBoxAdmin.Visible = True
                    ' radio7 and radio4 follow the current tick of checkboxVivSocial, so they
                    ' appear only while that box is checked.
                    m_oFrm.radio7.Visible = m_oFrm.checkboxVivSocial.Checked
                    m_oFrm.radio4.Visible = m_oFrm.checkboxVivSocial.Checked
                    m_oFrm.labelHb.Visible = False
                    m_oFrm.labelHr.Visible = False
                    m_oFrm.textboxHb.Visible = False
                    m_oFrm.textboxhr.Visible = False
                    m_oFrm.groupCoeficientes.Visible = True
                    m_oFrm.groupfases.Visible = True
                    m_oFrm.groupPresupuestos.Visible = True
                    m_oFrm.groupHonorarios.Visible = True
                    m_oFrm.labelPorcenAplicadoHr.Visible = False
                    m_oFrm.labelPorcenAplicadoPc.Visible = True
                    m_oFrm.textboxPc.Focus()
                    If m_oFrm.textboxPc.Text = "" Then
                        m_oFrm.textboxPc.Text = "0,00"
                        m_oFrm.textboxPmb.Text = "0,00"
                    End If
                    m_oFrm.textboxPc.SelectionStart = 0
                    m_oFrm.textboxPc.SelectionLength = Len(m_oFrm.textboxPc.Text)

                    If (m_oFrm.groupPc.DisplayMode = DisplayModes.Edit) Then
                        m_oFrm.buttonCalcPMb.Visible = True
                    Else
                        m_oFrm.buttonCalcPMb.Visible = False
                    End If

                    m_oFrm.buttonCalcHr.Visible = False

                ' Type 3 shows the same controls as type 2, and also relabels the three Pmb labels
                ' from resources, with every ":" removed (for example "Label:" becomes "Label").
                Case 3
                    m_oFrm.labelPmbActual.Text = ResourcesPool.GetString("TextPmbActual").Replace(":", "")
                    m_oFrm.labelPmbEntrada.Text = ResourcesPool.GetString("TextPmbEntrada").Replace(":", "")
                    m_oFrm.labelPmbAplicacion.Text = ResourcesPool.GetString("TextPmbaplicacion").Replace(":", "")
                    m_oFrm.textboxPc.Visible = True
                    m_oFrm.textboxPmb.Visible = True
                    m_oFrm.LabelPc.Visible = True
                    m_oFrm.labelPmb.Visible = True
                    m_oFrm.checkboxVivSocial.Visible = True
                    m_oFrm.checkBoxAdmin.Visible = True
                    m_oFrm.radio7.Visible = m_oFrm.checkboxVivSocial.Checked
                    m_oFrm.radio4.Visible = m_oFrm.checkboxVivSocial.Checked
                    m_oFrm.labelHb.Visible = False
                    m_oFrm.labelHr.Visible = False
                    m_oFrm.textboxHb.Visible = False
                    m_oFrm.textboxhr.Visible = False
                    m_oFrm.groupCoeficientes.Visible = True
                    m_oFrm.groupfases.Visible = True
                    m_oFrm.groupPresupuestos.Visible = True
                    m_oFrm.groupHonorarios.Visible = True
                    m_oFrm.textboxPc.Focus()
                    If m_oFrm.textboxPc.Text = "" Then
                        m_oFrm.textboxPc.Text = "0,00"
                        m_oFrm.textboxPmb.Text = "0,00"
                    End If
                    m_oFrm.textboxPc.SelectionStart = 0
                    m_oFrm.textboxPc.SelectionLength = Len(m_oFrm.textboxPc.Text)
                    m_oFrm.labelPorcenAplicadoHr.Visible = False
                    m_oFrm.labelPorcenAplicadoPc.Visible = True
                    If (m_oFrm.groupPc.DisplayMode = DisplayModes.Edit) Then
                        m_oFrm.buttonCalcPMb.Visible = True
                    Else
                        m_oFrm.buttonCalcPMb.Visible = False
                    End If

                    m_oFrm.buttonCalcHr.Visible = False
            End Select
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' A lighter version of VisibilidadControlesSegunTipoBaremacion that toggles only the input
    ''' pairs, their labels and the applied-percentage labels. It leaves focus, text, groups,
    ''' checkboxes and calculate buttons alone. Types 2 and 3 produce the same result here, and
    ''' radio7/radio4 are hidden only for type 1.
    ''' </summary>
    Private Sub VisibilidadTextboxsLabelsChecksParaCalculoSegunTipoBaremacion()

        Try
            Select Case Me.m_iTipo

                Case 1
                    m_oFrm.labelHb.Visible = True
                    m_oFrm.labelHr.Visible = True
                    m_oFrm.textboxHb.Visible = True
                    m_oFrm.textboxhr.Visible = True
                    m_oFrm.textboxPc.Visible = False
                    m_oFrm.textboxPmb.Visible = False
                    m_oFrm.LabelPc.Visible = False
                    m_oFrm.labelPmb.Visible = False
                    m_oFrm.labelPorcenAplicadoHr.Visible = True
                    m_oFrm.labelPorcenAplicadoPc.Visible = False
                    m_oFrm.radio7.Visible = False
                    m_oFrm.radio4.Visible = False

                Case 2

                    m_oFrm.textboxPc.Visible = True
                    m_oFrm.textboxPmb.Visible = True
                    m_oFrm.LabelPc.Visible = True
                    m_oFrm.labelPmb.Visible = True
                    m_oFrm.labelHb.Visible = False
                    m_oFrm.labelHr.Visible = False
                    m_oFrm.textboxHb.Visible = False
                    m_oFrm.textboxhr.Visible = False
                    m_oFrm.labelPorcenAplicadoHr.Visible = False
                    m_oFrm.labelPorcenAplicadoPc.Visible = True
                Case 3

                    m_oFrm.textboxPc.Visible = True
                    m_oFrm.textboxPmb.Visible = True
                    m_oFrm.LabelPc.Visible = True
                    m_oFrm.labelPmb.Visible = True
                    m_oFrm.labelHb.Visible = False
                    m_oFrm.labelHr.Visible = False
                    m_oFrm.textboxHb.Visible = False
                    m_oFrm.textboxhr.Visible = False
                    m_oFrm.labelPorcenAplicadoHr.Visible = False
                    m_oFrm.labelPorcenAplicadoPc.Visible = True

            End Select

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

#End Region 'Subrutinas

#Region "Funciones Privadas"

    ''' <summary>
    ''' Only ever disables commands and buttonGuardar and never re-enables them, so its effect
    ''' survives only if it runs after ControlesModoConsultaBaremacion, which turns several of them
    ''' back on.
    ''' </summary>
    Friend Sub HabilitacionForm()
        Dim bHayDelegacion As Boolean = True
        Try


            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' Outside TORNERA, commands are locked only while nothing has been sent
                ' (EnvioCompleto = 0) and the format is the definitive one.
                If (m_oFrm.EnvioCompleto = 0 AndAlso m_oFrm.TipoFormato = SolteVan.ComponentesDeServidor.Constantes.TiposFormatos.Tramitado) Then
                    m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                    m_oFrm.m_oWCMModificarBaremacion.Enabled = False
                    m_oFrm.m_oWCMHonorariosManuales.Enabled = False
                    m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                    m_oFrm.m_oWCMFases.Enabled = False
                    m_oFrm.buttonGuardar.Enabled = False
                End If
            Else
                Select Case SolteVan.ComponentesDeServidor.Constantes.TORNERA
                    ' bHayDelegacion is always True, so this case matches whenever
                    ' TORNERA is set, and the Else branch already requires that. In this
                    ' mode commands are disabled once the assessment is fully sent (EnvioCompleto
                    ' = 1) or confirmed.
                    Case bHayDelegacion
                        ' Or evaluates both operands; either condition alone is enough to lock the
                        ' commands. m_oWCMConfirmarBaremacion is not touched in this branch.
                        If (m_oFrm.EnvioCompleto = 1 Or m_bBaremacionConfirmada) Then
                            m_oFrm.m_oWCMModificarBaremacion.Enabled = False
                            m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                            m_oFrm.m_oWCMModificarBaremacion.Enabled = False
                            m_oFrm.m_oWCMHonorariosManuales.Enabled = False
                            m_oFrm.m_oWCMFases.Enabled = False
                            m_oFrm.buttonGuardar.Enabled = False

                        End If

                End Select

            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Maps DBNull.Value to the given fallback string and returns anything else unchanged. A VB
    ''' Nothing is not DBNull, so Nothing is returned as is and not replaced.
    ''' </summary>
    Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As Object
        Try
            If (objeto Is DBNull.Value) Then
                Return ValorSiEsNulo
            Else
                Return objeto
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function


    ''' <summary>
    ''' Binds a combo to one table of the data set. DataSource is set first, then the display and
    ''' value columns; SelectedValue is set last because it is matched against ValueMember. Looking
    ''' up a missing table or column leads to a NullReferenceException, which is logged and becomes
    ''' a LogSavedException.
    ''' </summary>
    Friend Sub CargarCombo(ByVal NameTable As String, ByVal NameColumnDisplayMember As String, _
    ByVal NameColumnValueMember As String, ByRef Combo As WinComboBox, ByRef dSet As DataSet, ByVal SelectedValue As String)

        Try
            Combo.DataSource = dSet.Tables(NameTable)
            Combo.DisplayMember = dSet.Tables(NameTable).Columns(NameColumnDisplayMember).ColumnName
            Combo.ValueMember = dSet.Tables(NameTable).Columns(NameColumnValueMember).ColumnName

            ' With SelectedValue Nothing, the combo keeps whatever item the binding selects by
            ' default.
            If Not SelectedValue Is Nothing Then
                Combo.SelectedValue = SelectedValue
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ControlesModoConsultaDelegacion()

        Try
            ' Only forwards to ControlesModoConsultaDelegacionBaremacion inside the common logging
            ' wrapper.
            ControlesModoConsultaDelegacionBaremacion()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Puts the whole form into edit mode in this fixed order: technical data, then the baremación
    ''' area, then the states group. Each step suspends and resumes layout on its own.
    ''' </summary>
    Private Sub ModoEdicion()

        Try

            ModoEdicionDatosTecnicosObraOficial()
            ModoEdicionBaremacion()
            ModoEdicionDatosTecnicosEstados()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub ModoEdicionDatosTecnicosObraOficial()

        Try
            m_oFrm.SuspendLayout()

            ' The three radios and both groups become editable first; the two boxes below are set
            ' to View afterwards, so they stay read-only while the inputs around them switch to
            ' Edit.
            m_oFrm.radioA.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.radioB.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.radioC.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.groupCoeficientes.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.groupPc.ChangeDisplayMode(DisplayModes.Edit)

            m_oFrm.textboxhr.ChangeDisplayMode(DisplayModes.View)

            m_oFrm.textboxPmb.ChangeDisplayMode(DisplayModes.View)

            ' Chooses the calculate button from radioA, not from m_iTipo. radioA checked shows
            ' buttonCalcHr; otherwise buttonCalcPMb is shown.
            If m_oFrm.radioA.Checked Then
                m_oFrm.buttonCalcHr.Visible = True
                m_oFrm.buttonCalcPMb.Visible = False
                ' BringToFront/SendToBack change z-order, so the button is drawn above the label
                ' it shares space with.
                m_oFrm.buttonCalcHr.BringToFront()
                m_oFrm.labelHr.SendToBack()
            Else
                m_oFrm.buttonCalcHr.Visible = False
                m_oFrm.buttonCalcPMb.Visible = True
                m_oFrm.buttonCalcPMb.BringToFront()
                m_oFrm.labelPmb.SendToBack()
            End If

            m_oFrm.ResumeLayout()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' States are editable only when TORNERA is off. ModoConsultaDatosTecnicosestados
    ''' switches them back to Browse unconditionally.
    ''' </summary>
    Private Sub ModoEdicionDatosTecnicosEstados()
        Try

            m_oFrm.SuspendLayout()
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                m_oFrm.groupBoxEstado.ChangeDisplayMode(DisplayModes.Edit)
            End If

            Me.m_oFrm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reverses ModoEdicionDatosTecnicosObraOficial. It also puts both checkboxes into View and
    ''' hides both calculate buttons, whatever the type is.
    ''' </summary>
    Private Sub ModoConsultaDatosTecnicosObraOficial()

        Try
            m_oFrm.SuspendLayout()

            m_oFrm.radioA.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.radioB.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.radioC.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.groupCoeficientes.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.groupPc.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.checkBoxAdmin.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.checkboxVivSocial.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.buttonCalcHr.Visible = False
            m_oFrm.buttonCalcPMb.Visible = False

            m_oFrm.ResumeLayout()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Unlike its edit counterpart, this ignores TORNERA, so the states group returns to View in
    ''' both modes.
    ''' </summary>
    Private Sub ModoConsultaDatosTecnicosestados()
        Try
            m_oFrm.SuspendLayout()
            m_oFrm.groupBoxEstado.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Enters baremación editing. The groups are switched to Edit first, then the grid and the Pmb,
    ''' entry and received-fee boxes inside them are forced back to View, so only the remaining
    ''' fields accept input. After that, ControlesModoEdicionBaremacion disables the menu commands.
    ''' </summary>
    Private Sub ModoEdicionBaremacion()
        Try

            m_oFrm.SuspendLayout()

            ' Under TORNERA only the real-fees box becomes editable, not the whole fees
            ' group.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                m_oFrm.groupHonorarios.ChangeDisplayMode(DisplayModes.Edit)
            Else
                m_oFrm.textboxHonorariosReales.ChangeDisplayMode(DisplayModes.Edit)
            End If

            ' groupCoeficientes is also set to Edit by ModoEdicionDatosTecnicosObraOficial, so
            ' calling it here again keeps this routine usable on its own.
            m_oFrm.groupCoeficientes.ChangeDisplayMode(DisplayModes.Edit)

            m_oFrm.groupfases.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.groupPresupuestos.ChangeDisplayMode(DisplayModes.Edit)

            m_oFrm.GridFases.ChangeDisplayMode(DisplayModes.View)


            m_oFrm.textBoxPmbEntrada.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.textBoxPmbAplicacion.ChangeDisplayMode(DisplayModes.View)

            m_oFrm.textboxPmbActual.ChangeDisplayMode(DisplayModes.View)

            m_oFrm.textboxHonorariosRec.ChangeDisplayMode(DisplayModes.View)

            ControlesModoEdicionBaremacion()

            m_oFrm.ResumeLayout()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fee-only edit: unlike ModoEdicionBaremacion, it leaves the phase, budget and coefficient
    ''' groups in their current mode and does not suspend layout. It still locks the same commands
    ''' through ControlesModoEdicionBaremacion.
    ''' </summary>
    Private Sub ModoEdicionHonorarios()
        Try
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                m_oFrm.groupHonorarios.ChangeDisplayMode(DisplayModes.Edit)
            Else
                m_oFrm.textboxHonorariosReales.ChangeDisplayMode(DisplayModes.Edit)
            End If

            ' The received-fee box stays read-only even when groupHonorarios as a whole becomes
            ' editable.
            m_oFrm.textboxHonorariosRec.ChangeDisplayMode(DisplayModes.View)

            ControlesModoEdicionBaremacion()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the baremación area to View and hands command enabling to
    ''' ControlesModoConsultaBaremacion, which decides from the flags which commands reopen.
    ''' </summary>
    Private Sub ModoConsultaBaremacion()

        Try
            m_oFrm.SuspendLayout()


            m_oFrm.groupHonorarios.ChangeDisplayMode(DisplayModes.View)

            m_oFrm.panelBotones.ChangeDisplayMode(DisplayModes.View)

            m_oFrm.groupfases.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.groupPresupuestos.ChangeDisplayMode(DisplayModes.View)

            ControlesModoConsultaBaremacion()

            m_oFrm.ResumeLayout()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' While editing, panelBotones is enabled, and the modify, manual-fee, delete, phases and
    ''' economic-data commands are switched off. Without TORNERA, confirm, visar, expediente,
    ''' documento and refrescar are switched off too, so none of them can run in the middle of an
    ''' edit. ControlesModoConsultaBaremacion undoes this.
    ''' </summary>
    Private Sub ControlesModoEdicionBaremacion()

        Try

            m_oFrm.dtPickerFechaEntrada.Visible = True
            m_oFrm.panelBotones.Enabled = True

            ' The Ca boxes are made read-only through ReadOnly, not DisplayMode, so they stay
            ' visible but cannot be typed into.
            m_oFrm.textboxCa.ReadOnly = True
            m_oFrm.textboxCaAnual.ReadOnly = True


            ' The application-date Pmb label and box are hidden in both edit and view mode.
            m_oFrm.labelPmbAplicacion.Visible = False
            m_oFrm.textBoxPmbAplicacion.Visible = False


            m_oFrm.m_oWCMModificarBaremacion.Enabled = False

            m_oFrm.m_oWCMHonorariosManuales.Enabled = False
            m_oFrm.m_oWCMEliminarBaremacion.Enabled = False

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' m_oWCMConfirmarBaremacion may be Nothing and is checked first. m_oWCMVisar and
                ' the other commands below are used directly, so they must exist when
                ' TORNERA is off.
                If Not m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then
                    m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                End If
                m_oFrm.m_oWCMVisar.Enabled = False
            End If


            m_oFrm.m_oWCMFases.Enabled = False
            m_oFrm.m_oWCMDatosEconomicos.Enabled = False
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                m_oFrm.m_oWCMExpediente.Enabled = False
                m_oFrm.m_oWCMDocumento.Enabled = False
                m_oFrm.m_oWCMRefrescar.Enabled = False
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of ControlesModoEdicionBaremacion: it disables panelBotones and re-enables commands
    ''' according to the flags. Phases and economic data are always re-enabled; expediente,
    ''' documento, refrescar and visar are re-enabled only without TORNERA.
    ''' </summary>
    Private Sub ControlesModoConsultaBaremacion()

        Try

            m_oFrm.panelBotones.Enabled = False

            m_oFrm.labelPmbAplicacion.Visible = False
            m_oFrm.textBoxPmbAplicacion.Visible = False

            ' With no baremación, only modify can be enabled, and only when documents exist. For
            ' example, m_bHayBaremacion False and m_bHayDocumentos True leave modify on and manual
            ' fees and delete off. With a baremación, all three are on.
            If Not m_bHayBaremacion Then

                If Not m_bHayDocumentos Then
                    m_oFrm.m_oWCMModificarBaremacion.Enabled = False
                Else
                    m_oFrm.m_oWCMModificarBaremacion.Enabled = True
                End If

                m_oFrm.m_oWCMHonorariosManuales.Enabled = False
                m_oFrm.m_oWCMEliminarBaremacion.Enabled = False

            Else
                m_oFrm.m_oWCMModificarBaremacion.Enabled = True
                m_oFrm.m_oWCMHonorariosManuales.Enabled = True
                m_oFrm.m_oWCMEliminarBaremacion.Enabled = True

            End If

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' Confirm is offered only while the baremación is unconfirmed. The Nothing checks
                ' mirror those in edit mode, because this command may be absent.
                If m_bBaremacionConfirmada Then
                    If Not m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then
                        m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                    End If

                Else
                    If Not m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then
                        m_oFrm.m_oWCMConfirmarBaremacion.Enabled = True
                    End If
                End If

                m_oFrm.m_oWCMVisar.Enabled = True
            End If


            ' These two commands are re-enabled whatever the flags or TORNERA say;
            ' HabilitacionForm, if run later, may still disable m_oWCMFases.
            m_oFrm.m_oWCMFases.Enabled = True
            m_oFrm.m_oWCMDatosEconomicos.Enabled = True
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                m_oFrm.m_oWCMExpediente.Enabled = True
                m_oFrm.m_oWCMDocumento.Enabled = True
                m_oFrm.m_oWCMRefrescar.Enabled = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#End Region 'Funciones

End Class
