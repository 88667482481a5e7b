' Event handlers for the technical-data form, each acting on the form held in m_oFrm. The checkbox
' handlers keep the work-type boxes consistent with each other: new work, complete reform, partial
' reform, partial demolition and change of use. They also show or hide the lists that depend on
' those boxes and call MostrarOcultarColumnaGridEsReforma so the surfaces grid follows the
' selection. Grid handlers recompute complexity after edits and build header tooltips, and menu
' handlers start editing of the technical data or of the fee calculation, add uses and open the
' economic-data form. Every handler rethrows a LogSavedException unchanged and turns any other
' exception into a remote log entry plus a new LogSavedException, so each error is logged once and
' callers see one exception type.
Imports Gui
Imports Gui.Forms
Imports Gui.FormsC
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor.Arquitectos.ObRaMenor
Imports System.Web.Services
Imports Generic.Resources

Partial Public Class FormDatosTecnicosCode


#Region "Eventos"

#End Region
#Region "Constantes"

#End Region
#Region "Variables"

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Compares the final price with the computed price when the final-price box loses focus. If
    ''' they differ, the reason combo becomes NotMandatory, its selection is cleared and its label
    ''' shown. If they are equal, the combo goes to None. For example, a price of 1200 and a final
    ''' price of 1000 clear the reason, and typing 1200 back sets it to None. Text that IsNumeric
    ''' rejects leaves the combo as it was.
    ''' </summary>
    Friend Sub txtPrecioFinal_LostFocus()
        Try


            'Si escriben en el campo precio edición, cambiamos el motivo a motivoEditado para que sea obligatorio
            If IsNumeric(m_oFrm.txtPrecioFinal.Text) Then


                ' The test uses the DecimalNumber of both boxes, not their text, so different
                ' formatting of the same amount counts as equal.
                If m_oFrm.txtPrecioFinal.DecimalNumber <> m_oFrm.txtPrecio.DecimalNumber Then

                    m_oFrm.comboMotivo.ChangeEditionMode(EditionModes.NotMandatory)
                    ' Drops any reason picked for an earlier final price so it does not carry over
                    ' to the new one.
                    m_oFrm.comboMotivo.SelectedValue = Nothing
                    m_oFrm.labelMotivo.Visible = True

                Else

                    ' On this path the current selection is kept and only the edition mode
                    ' changes.
                    m_oFrm.comboMotivo.ChangeEditionMode(EditionModes.None)

                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes complexity after a cell of the surfaces grid loses focus. This happens only for
    ''' columns 6, 10, 11, 12 and 13 or above, and only for a row that
    ''' ComprobarFilaGridSuperficiesIntroducida accepts. The column test is joined to the row check
    ''' with And rather than AndAlso, so the row check runs for every column.
    ''' </summary>
    Friend Sub GridSuperficies_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        Try

            Dim oCelda As GridCurrentCell

            oCelda = m_oFrm.GridSuperficies.CurrentCell
            ' Commits the edit before the condition below so that ActualizarDatosComplejidad reads
            ' the new cell value rather than the one shown before editing.
            oCelda.ConfirmChanges()

            'si hemos cambiado una celda donde varia la complejidad
            If (oCelda.ColIndex = 10 OrElse oCelda.ColIndex = 11 OrElse oCelda.ColIndex = 6 _
                    OrElse oCelda.ColIndex = 12 OrElse oCelda.ColIndex >= 13) And ComprobarFilaGridSuperficiesIntroducida(oCelda.RowIndex) Then

                ' Same guard used by the checkbox handlers below: act only while the
                ' surfaces-editing command is disabled and the complexity group is in Edit mode.
                If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then

                    ActualizarDatosComplejidad()

                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Checking the box shows the singular-elements checklist and makes the combo NotMandatory.
    ''' This path leaves the combo's visibility untouched. Unchecking hides both controls and sets
    ''' the combo to None.
    ''' </summary>
    Friend Sub chkElementosSingulares_CheckedChanged()
        Try

            If m_oFrm.chkElementosSingulares.Checked Then
                m_oFrm.CheckedListElementosSingulares.Visible = True
                m_oFrm.cmbElementosSingulares.CurrentEditionMode = EditionModes.NotMandatory
            Else
                m_oFrm.cmbElementosSingulares.Visible = False
                m_oFrm.CheckedListElementosSingulares.Visible = False
                m_oFrm.cmbElementosSingulares.CurrentEditionMode = EditionModes.None
                ' Together with chkEdificacion_CheckedChanged this keeps at least one of building
                ' and singular elements checked. Unchecking one while the other is clear checks
                ' the other.
                If Not m_oFrm.chkEdificacion.Checked Then
                    m_oFrm.chkEdificacion.Checked = True
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Checking building shows the five work-type boxes and then calls
    ''' ControlesTiposObraInicialesMemoriaObrasMenores. Unchecking hides them, clears every work
    ''' type and its partial-reform marks, and forces singular elements on.
    ''' </summary>
    Friend Sub chkEdificacion_CheckedChanged()
        Try

            If m_oFrm.chkEdificacion.Checked Then
                m_oFrm.chkObraNueva.Visible = True
                m_oFrm.chkReformaCompleta.Visible = True
                m_oFrm.chkReformaParcial.Visible = True
                m_oFrm.chkDemolicionParcial.Visible = True
                m_oFrm.chkCambioUso.Visible = True
                ' The partial-reform list and its label are shown only when partial reform is
                ' already checked. When it is, the installations list's visibility is left as it
                ' was.
                If m_oFrm.chkReformaParcial.Checked Then
                    m_oFrm.checkedListReformasParciales.Visible = True
                    m_oFrm.LabelTipoReformaParcial.Visible = True

                Else
                    m_oFrm.checkedListReformasParciales.Visible = False
                    m_oFrm.LabelTipoReformaParcial.Visible = False
                    m_oFrm.CheckedListTiposInstalaciones.Visible = False
                    m_oFrm.LabeltipoInstalaciones.Visible = False

                End If
                ' Runs only on the checked path, after all visibility has been set.
                ControlesTiposObraInicialesMemoriaObrasMenores()
            Else
                m_oFrm.chkObraNueva.Visible = False
                m_oFrm.chkReformaCompleta.Visible = False
                m_oFrm.chkReformaParcial.Visible = False
                m_oFrm.chkDemolicionParcial.Visible = False
                m_oFrm.checkedListReformasParciales.Visible = False
                m_oFrm.LabelTipoReformaParcial.Visible = False
                m_oFrm.CheckedListTiposInstalaciones.Visible = False
                m_oFrm.LabeltipoInstalaciones.Visible = False
                m_oFrm.chkCambioUso.Visible = False

                If Not m_oFrm.chkElementosSingulares.Checked Then
                    m_oFrm.chkElementosSingulares.Checked = True
                End If

                m_oFrm.chkObraNueva.Checked = False
                m_oFrm.chkReformaCompleta.Checked = False
                m_oFrm.chkReformaParcial.Checked = False
                m_oFrm.chkDemolicionParcial.Checked = False
                m_oFrm.chkCambioUso.Checked = False
                ' ClearSelected only removes the highlight. The loop below is what removes the
                ' check marks from every item.
                m_oFrm.checkedListReformasParciales.ClearSelected()

                Dim i As Integer
                For i = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1
                    m_oFrm.checkedListReformasParciales.SetItemChecked(i, False)
                Next

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Complete reform excludes partial reform and change of use, so both are cleared when it is
    ''' checked. If new work is checked too, the surfaces warning is shown under the editing guard.
    ''' The grid column is refreshed whether the box was checked or unchecked.
    ''' </summary>
    Friend Sub chkreformaCompleta_CheckedChanged()
        Try

            If m_oFrm.chkReformaCompleta.Checked Then
                m_oFrm.chkReformaParcial.Checked = False
                If m_oFrm.chkCambioUso.Checked Then

                    m_oFrm.chkCambioUso.Checked = False
                End If

                If m_oFrm.chkObraNueva.Checked Then
                    If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then

                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSuperficiesEsReforma"))

                    End If
                End If
            Else
            End If
            MostrarOcultarColumnaGridEsReforma()


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Muestra u oculta el CheckItemList de reformas parciales
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub chkReformaParcial_CheckedChanged()
        ' Checking partial reform clears complete reform and partial demolition. It then sets the
        ' initial marks of the list and calls bCompruebaMemoriaObrasMenores once those marks are
        ' set. After that it refreshes the column and warns if new work is also checked.
        ' Unchecking hides the list and the installations list, removes every mark and refreshes
        ' the column.
        Try

            If m_oFrm.chkReformaParcial.Checked Then
                m_oFrm.checkedListReformasParciales.Visible = True
                m_oFrm.LabelTipoReformaParcial.Visible = True
                m_oFrm.chkReformaCompleta.Checked = False
                m_oFrm.chkDemolicionParcial.Checked = False

                Dim i As Integer

                ' When the title document type is 53 the list starts with every item unchecked.
                ' For any other value every item starts checked.
                If m_iIdTipoDocumentoTitulo <> 53 Then

                    For i = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1
                        m_oFrm.checkedListReformasParciales.SetItemChecked(i, True)
                    Next

                Else

                    For i = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1
                        m_oFrm.checkedListReformasParciales.SetItemChecked(i, False)
                    Next

                End If
                bCompruebaMemoriaObrasMenores()

                MostrarOcultarColumnaGridEsReforma()
                If m_oFrm.chkObraNueva.Checked Then
                    If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then

                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSuperficiesEsReforma"))

                    End If
                End If

            Else
                m_oFrm.checkedListReformasParciales.Visible = False
                m_oFrm.LabelTipoReformaParcial.Visible = False
                ' Change of use is cleared only when partial demolition is still checked. This
                ' matches chkDemolicionParcial_CheckedChanged, which keeps demolition and change
                ' of use together only while partial reform is checked.
                If m_oFrm.chkDemolicionParcial.Checked = True Then
                    If m_oFrm.chkCambioUso.Checked Then
                        m_oFrm.chkCambioUso.Checked = False
                    End If
                End If
                m_oFrm.checkedListReformasParciales.ClearSelected()

                Dim i As Integer
                For i = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1
                    m_oFrm.checkedListReformasParciales.SetItemChecked(i, False)
                Next

                m_oFrm.CheckedListTiposInstalaciones.Visible = False
                m_oFrm.LabeltipoInstalaciones.Visible = False
                MostrarOcultarColumnaGridEsReforma()


            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes the no-review column first, then warns when this box and new work are both
    ''' checked, under the same editing guard as the other handlers.
    ''' </summary>
    Friend Sub ChkSuperficiesNoRequiereCambioNormativa_CheckedChanged()
        Try

            MostrarOcultarColumnaGridEsSupNoRequiereRevNormativa()

            If m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Checked Then

                If m_oFrm.chkObraNueva.Checked Then
                    If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then

                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSuperficiesEsSupNoRequiereRevisionNormativa"))

                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub
    ''' <summary>
    ''' Refreshes the reform column before anything else. Checking new work clears change of use
    ''' unless partial reform is checked, and shows the surfaces warning when a complete or partial
    ''' reform is also checked. For example, new work plus partial reform plus change of use keeps
    ''' all three boxes and shows the warning.
    ''' </summary>
    Friend Sub chkObraNueva_CheckedChanged()
        Try

            MostrarOcultarColumnaGridEsReforma()
            If m_oFrm.chkObraNueva.Checked Then
                If Not m_oFrm.chkReformaParcial.Checked Then

                    m_oFrm.chkCambioUso.Checked = False

                End If
                If m_oFrm.chkReformaCompleta.Checked Or m_oFrm.chkReformaParcial.Checked Then

                    If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = DisplayModes.Edit Then

                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSuperficiesEsReforma"))

                    End If

                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Checking change of use always clears complete reform. It clears new work and partial
    ''' demolition only when partial reform is not checked. For example, new work alone followed by
    ''' checking change of use leaves only change of use, while adding partial reform first keeps
    ''' new work. The column is refreshed in every case.
    ''' </summary>
    Friend Sub chkCambioUso_CheckedChanged()
        Try

            If m_oFrm.chkCambioUso.Checked Then
                If Not m_oFrm.chkReformaParcial.Checked Then
                    m_oFrm.chkObraNueva.Checked = False
                End If
                m_oFrm.chkReformaCompleta.Checked = False

                If m_oFrm.chkDemolicionParcial.Checked Then
                    If Not m_oFrm.chkReformaParcial.Checked Then
                        m_oFrm.chkDemolicionParcial.Checked = False
                    End If
                End If
            End If
            MostrarOcultarColumnaGridEsReforma()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Checking partial demolition clears change of use unless partial reform is checked, the same
    ''' exception that chkCambioUso_CheckedChanged makes. The column is refreshed for both states.
    ''' </summary>
    Friend Sub chkDemolicionParcial_CheckedChanged()
        Try

            If (m_oFrm.chkDemolicionParcial.Checked) Then
                If m_oFrm.chkCambioUso.Checked Then
                    If Not m_oFrm.chkReformaParcial.Checked Then
                        m_oFrm.chkCambioUso.Checked = False
                    End If
                End If
            End If
            MostrarOcultarColumnaGridEsReforma()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Makes the items whose Id_Documentacion_Parcial is "2" and "3" exclusive. The code relies on
    ''' the "3" item sitting directly after the "2" item, because it reaches the other one by index
    ''' plus or minus one. Only a change to Checked clears the partner item, and unchecking leaves
    ''' it alone.
    ''' </summary>
    Friend Sub checkedListDocumentacionVisada_ItemCheck(ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        Try
            If m_oFrm.checkedListDocumentacionVisada.Items.Item(e.Index)("Id_Documentacion_Parcial") = "2" Then
                If e.NewValue = CheckState.Checked Then
                    'desmarcamos la casilla del elemento siguiente
                    m_oFrm.checkedListDocumentacionVisada.SetItemChecked(e.Index + 1, False)
                End If

            End If

            If m_oFrm.checkedListDocumentacionVisada.Items.Item(e.Index)("Id_Documentacion_Parcial") = "3" Then
                If e.NewValue = CheckState.Checked Then
                    'se desmarca el primer elemento al marcar el segundo
                    m_oFrm.checkedListDocumentacionVisada.SetItemChecked(e.Index - 1, False)

                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Sets the grid tooltip from header cells. Only row 0 produces text: column 10 gets the
    ''' repetitions text, 12 the reform text and 13 the no-review text. Columns above 14 show the
    ''' Nombre of the use row whose Nombre_Corto equals the header. Column 14, other columns and
    ''' headers with no matching use activate the tooltip with empty text.
    ''' </summary>
    Friend Sub GridSuperficies_CellMouseHover(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellMouseEventArgs)
        Try
            Dim oGridSuperficies As Gui.Forms.WinDataGrid
            oGridSuperficies = DirectCast(sender, Gui.Forms.WinDataGrid)
            Dim sMensaje As String = ""
            ' Cells holding DBNull are skipped entirely, so the tooltip keeps whatever state it
            ' had.
            If Not oGridSuperficies.Item(e.RowIndex, e.ColIndex).CellValue Is DBNull.Value Then
                If e.RowIndex = 0 Then
                    Select Case e.ColIndex
                        Case 10
                            sMensaje = ResourcesPool.GetString("TextNumRepeticionesPlanta")
                        Case 12
                            sMensaje = ResourcesPool.GetString("TextReformaORehabilitacion")
                        Case 13
                            sMensaje = ResourcesPool.GetString("TextTooltipColumnaHaySuperficiesNoRequierenRevisionDeNormativa")
                        Case Is > 14
                            'Mostramos el tooltip con el nombre
                            If m_dSetTipos.Tables(TABLA_TIPOS_USO).Select("Nombre_Corto = '" & oGridSuperficies.Item(e.RowIndex, e.ColIndex).CellValue & "'").GetLength(0) > 0 Then
                                ' The same filter runs again here. The first call only checked
                                ' that it matched, and this one reads Nombre from the first
                                ' matching row.
                                sMensaje = m_dSetTipos.Tables(TABLA_TIPOS_USO).Select("Nombre_Corto = '" & oGridSuperficies.Item(e.RowIndex, e.ColIndex).CellValue & "'")(0)("Nombre")
                            End If
                    End Select

                    ' AutoPopDelay is in milliseconds, so the text disappears after one second.
                    Me.m_oFrm.ToolTipUsos.AutoPopDelay = 1000

                    ' One tooltip is attached to the whole grid, and its text is replaced on each
                    ' hover rather than being set per cell.
                    Me.m_oFrm.ToolTipUsos.SetToolTip(Me.m_oFrm.GridSuperficies, sMensaje)

                    Me.m_oFrm.ToolTipUsos.Active = True
                Else
                    ' Moving over any non-header cell turns the tooltip off until a header is
                    ' hovered again.
                    Me.m_oFrm.ToolTipUsos.Active = False
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Edits the technical data. Outside TORNERA, editing a document that has already been
    ''' charged needs a Yes from the user. Any other answer only refreshes the form.
    ''' </summary>
    Friend Sub MenuEditar()

        ' The Documento instance is needed only for the complete-send query below, and the Finally
        ' block releases the reference on every path.
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento
        Dim bEditar As Boolean = True

        Try


            If Not ComponentesDeServidor.Constantes.TORNERA Then

                If m_bDocumentoCobrado Then

                    ' Any answer other than Yes, including closing the dialog, cancels the edit.
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBaremacionDocumentoCobrado"), MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                        Me.m_oFrm.Refresh()
                        bEditar = False
                    End If

                End If

            End If

            ' Runs whatever the user answered, before the edit decision is applied.
            ConfigurarToolTip()

            ' Edit mode is entered outside TORNERA, for the userwebcall user, or when the
            ' document was not sent complete. The complexity data are refreshed and the grid
            ' focused even when edit mode is not entered.
            If bEditar Then
                'Comprobamos si el usuario es CU y si el documento se ha enviado completo.
                'Si es asi no puede editar.
                If (Not ComponentesDeServidor.Constantes.TORNERA OrElse EstadoDeUsuario.UsuarioConectado.ToLower() = "userwebcall") OrElse (ComponentesDeServidor.Constantes.TORNERA And oDocumento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = ComponentesDeServidor.RegistroDocumental.Constantes.TiposNumericosSINO.NO) Then
                    ' ModoEdicion runs before the checked lists are refreshed. The installations
                    ' list is refreshed last because it depends on the partial-reform types.
                    ModoEdicion()

                    ActualizarCheckedListDocumentacionVisada()
                    ActualizarCheckedListElementosSingulares()
                    ActualizarCheckedListReformasParciales()
                    'comprobamos los tipos de instalaciones que se actualiza cuando hay tipo de reformas parciales 
                    ActualizarCheckedListReformasParcialesinstalaciones()

                End If
                ActualizarDatosComplejidad()
                m_oFrm.GridSuperficies.Focus()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Runs after a rethrow as well, so the reference is dropped on every exit.
            oDocumento = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Fee calculation editing is set up only outside TORNERA and, for a charged document,
    ''' only after the user answers Yes.
    ''' </summary>
    Friend Sub MenuEditarCalculo()
        ' When editing goes ahead, m_bEditandoCalculo is set and the edit, surfaces, confirm and
        ' refresh commands are disabled. The button panel is enabled and the reason combo is
        ' opened for editing. All four price boxes are put in View mode, and then exactly one is
        ' reopened: the final price when m_bPrecioFijo is set, otherwise the final Cdv box.
        Dim bEditar As Boolean = True
        Try


            If Not ComponentesDeServidor.Constantes.TORNERA Then

                If m_bDocumentoCobrado Then

                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBaremacionDocumentoCobrado"), MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                        Me.m_oFrm.Refresh()
                        bEditar = False
                    End If
                End If

                If bEditar Then
                    m_bEditandoCalculo = True

                    m_oFrm.m_oWCMEditarCalculo.Enabled = False
                    ' Disabling this command also meets the first half of the guard used by the
                    ' grid and checkbox handlers. From then on, only the complexity group's
                    ' display mode decides whether they recalculate or warn.
                    m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                    m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                    m_oFrm.m_oWCMrefrescar.Enabled = False
                    m_oFrm.panelBotones.Enabled = True

                    m_oFrm.comboMotivo.ChangeDisplayMode(DisplayModes.Edit)
                    m_oFrm.labelMotivo.Visible = True

                    ' Resetting all four boxes first ensures that a box opened by an earlier call
                    ' does not stay editable when the other branch is taken.
                    m_oFrm.txtPrecio.ChangeDisplayMode(DisplayModes.View)
                    m_oFrm.txtPrecioFinal.ChangeDisplayMode(DisplayModes.View)
                    m_oFrm.txtCdv.ChangeDisplayMode(DisplayModes.View)
                    m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.View)

                    If (m_bPrecioFijo) Then

                        m_oFrm.txtPrecioFinal.ChangeDisplayMode(DisplayModes.Edit)
                        ' The fixed-price path also makes the final price NotMandatory, which the
                        ' Cdv path does not do for its box.
                        m_oFrm.txtPrecioFinal.CurrentEditionMode = EditionModes.NotMandatory

                    Else

                        m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.Edit)

                    End If

                End If

            End If
            ' Deleting the fee calculation is disabled in every case, including when the user
            ' declined or in TORNERA.
            m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Opens a selection dialog over the use types, with the active uses preselected. On OK with at
    ''' least one row it updates the surfaces dataset, reloads the grid and refreshes both columns
    ''' and the complexity. An empty selection shows a message and changes nothing, and any result
    ''' other than OK returns with no change. The dialog is disposed in Finally on every path,
    ''' including the Exit Sub exits.
    ''' </summary>
    Friend Sub MenuAnadirUsos()


        Dim oFrmSeleccionElementos As FormSeleccionElementos = Nothing
        Try
            ' The dialog gets a copy, so whatever it does to its table does not touch m_dSetTipos.
            oFrmSeleccionElementos = New FormSeleccionElementos(m_dSetTipos.Tables(TABLA_TIPOS_USO).Copy, True, ResourcesPool.GetString("TextSeleccionarUsosCu"), New String() {"Activo"})
            oFrmSeleccionElementos.ColumnasOcultas = New String() {"Id_Uso", "Esfuerzo_Minimo", "MsMinimo", "MsMaximo", "Factor_Escala", "Seguridad", "Uso_Edificacion", "Seguridad", "Orden", "Visible", "Fecha_Inicial", "Fecha_Final"}


            Dim i As Integer
            Dim usosSeleccionados As ArrayList
            Dim DTableSeleccionados As DataTable
            usosSeleccionados = New ArrayList

            ' Preselection works by row index. The indexes taken from the original table match the
            ' copy because DataTable.Copy keeps the row order.
            For i = 0 To m_dSetTipos.Tables(TABLA_TIPOS_USO).Rows.Count - 1
                If m_UsosActivos.Contains(m_dSetTipos.Tables(TABLA_TIPOS_USO).Rows(i)("Nombre_Corto")) Then
                    usosSeleccionados.Add(i)
                End If
            Next

            oFrmSeleccionElementos.ItemsSeleccionados = usosSeleccionados

            oFrmSeleccionElementos.FormWidth = 600
            oFrmSeleccionElementos.FormHeight = 550
            oFrmSeleccionElementos.ChangeLanguage(ResourcesPool.Manager)

            If oFrmSeleccionElementos.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

            ' Confirming with nothing selected leaves the current uses in place, since the dataset
            ' and grid are updated only in this branch.
            If oFrmSeleccionElementos.dTableSeleccion.Rows.Count > 0 Then
                DTableSeleccionados = oFrmSeleccionElementos.dTableSeleccion


                'actualizamos el dataset dSetSuperficies con los usos seleccionados
                ActualizarUsosEnDataSetSuperficies(DTableSeleccionados)

                'recargamos el grid con los datos
                CargarGridSuperficies()

                'Dependiendo del tipo de CT, mostramos la columna SupNoRequierenRevisionDeNormativa
                MostrarOcultarColumnaGridEsReforma()
                ' Both column refreshes and the complexity update run after CargarGridSuperficies,
                ' so they act on the reloaded grid.
                MostrarOcultarColumnaGridEsSupNoRequiereRevNormativa()
                ActualizarDatosComplejidad()
            Else

                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDebeHaberUnUsoCt"))

                Exit Sub

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If oFrmSeleccionElementos IsNot Nothing Then oFrmSeleccionElementos.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Builds the economic-data form from this form's case, document, format, complete-send,
    ''' title-type and delegation values. It raises FormShow with True instead of showing the form
    ''' directly, so whoever handles that event decides how it is displayed.
    ''' </summary>
    Friend Sub MuestraConceptosEconomicos()
        Try
            Dim frmCalculo As FormDatosEconomicos

            frmCalculo = New FormDatosEconomicos(Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_oFrm.ExpedienteCodigo, -1, Me.m_iFormatoDocumento, Me.m_iEnvioCompleto, Me.m_iIdTipoDocumentoTitulo, Me.m_iIdDelegacionTramite)

            RaiseEvent FormShow(frmCalculo, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

End Class
