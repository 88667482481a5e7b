' Loads, saves and displays the technical data of one official-works document, which is held in
' m_dSetDatosTecnicos and shaped by the type in m_iTipo (1, 2 or 3).
' DameDatosTecnicosEdificacionObraOficial fills the dataset from the server component.
' GuardarDocumentoDatosTecnicosObraOficial later copies form values into the
' DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL table and calls the server's update or insert, with
' m_bHayDatosTecnicosObraOficial choosing which. InicializarControlesSegunTipoBaremacion resets
' the form for the current type and then rebuilds its labels through
' ConfigurarTextoLabelsSegunBaremacion. Each method logs unexpected exceptions remotely and
' rethrows them as LogSavedException, while an already-logged LogSavedException passes through
' unchanged.
Imports Generic.Log.Client

Partial Public Class FormObraOficialAportacionesCode




    ''' <summary>
    ''' Writes the form's values into the table's row and sends them to the server; on any failure
    ''' it rejects pending table changes, so the table returns to its last accepted state.
    ''' </summary>
    Private Function GuardarDocumentoDatosTecnicosObraOficial()

        Dim oDocDatosTec As ComponentesDeServidor.RegistroDocumental.DatosTecnicos


        Try

            oDocDatosTec = New ComponentesDeServidor.RegistroDocumental.DatosTecnicos

            ' When m_bHayDatosTecnicosObraOficial is True, row 0 of this table must already exist,
            ' because the update path edits it directly.
            Dim tbBaremacion As DataTable = m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL)

            If Me.m_bHayDatosTecnicosObraOficial Then
                tbBaremacion.Rows(0).Item("Id_Tipo") = Me.m_iTipo
                tbBaremacion.Rows(0).Item("FECHA") = Me.m_oFrm.dtPickerFechaEntrada.Value

                ' Check boxes are stored as integers 1 or 0, not as Booleans.
                tbBaremacion.Rows(0).Item("Anulado") = IIf(Me.m_oFrm.checkboxAnulado.Checked, 1, 0)
                tbBaremacion.Rows(0).Item("Cobrado") = IIf(Me.m_oFrm.CheckBoxCobrado.Checked, 1, 0)
                tbBaremacion.Rows(0).Item("Recalculo") = IIf(Me.m_oFrm.checkboxRecalculo.Checked, 1, 0)
                tbBaremacion.Rows(0).Item("Pendiente_Confirmar") = IIf(Me.m_oFrm.checkBoxConfirmar.Checked, 1, 0)
                tbBaremacion.Rows(0).Item("Error_objetivo") = IIf(Me.m_oFrm.checkBoxError.Checked, 1, 0)
                tbBaremacion.Rows(0).Item("Anulado_Razon") = Me.m_oFrm.textboxRazones.Text.Trim

                ' Type 1 keeps only Hb and clears Pc and the four housing and admin columns; types
                ' 2 and 3 write the same set of columns (Pc, flags, percentages) and clear Hb. Any
                ' other m_iTipo leaves all of these columns as they were.
                Select Case Me.m_iTipo
                    Case 1
                        If Me.m_oFrm.textboxHb.Text.Trim <> "" Then
                            ' AndAlso binds tighter than Or, so this reads (stored not null
                            ' AndAlso stored differs) Or stored is null. Example: stored 12.5 with
                            ' box 12.5 skips the write, while a null stored value is always
                            ' overwritten.
                            If Not (tbBaremacion.Rows(0).Item("Hb") Is DBNull.Value) AndAlso tbBaremacion.Rows(0).Item("Hb") <> Me.m_oFrm.textboxHb.DecimalNumber Or tbBaremacion.Rows(0).Item("Hb") Is DBNull.Value Then
                                tbBaremacion.Rows(0).Item("Hb") = Me.m_oFrm.textboxHb.DecimalNumber
                            End If
                        Else
                            ' Blank text stores DBNull, not zero.
                            tbBaremacion.Rows(0).Item("Hb") = DBNull.Value
                        End If
                        tbBaremacion.Rows(0).Item("Pc") = DBNull.Value
                        tbBaremacion.Rows(0).Item("Vivienda_Social") = DBNull.Value
                        tbBaremacion.Rows(0).Item("Expediente_Admin") = DBNull.Value
                        tbBaremacion.Rows(0).Item("Porcen_Vivienda_Social") = DBNull.Value
                        tbBaremacion.Rows(0).Item("Porcen_Expediente_Admin") = DBNull.Value
                    Case 2
                        If Me.m_oFrm.textboxPc.Text.Trim <> "" Then
                            If Not (tbBaremacion.Rows(0).Item("Pc") Is DBNull.Value) AndAlso tbBaremacion.Rows(0).Item("Pc") <> Me.m_oFrm.textboxPc.DecimalNumber Or tbBaremacion.Rows(0).Item("Pc") Is DBNull.Value Then
                                tbBaremacion.Rows(0).Item("Pc") = Me.m_oFrm.textboxPc.DecimalNumber
                            End If
                        Else
                            tbBaremacion.Rows(0).Item("Pc") = DBNull.Value
                        End If
                        tbBaremacion.Rows(0).Item("Hb") = DBNull.Value
                        tbBaremacion.Rows(0).Item("Vivienda_Social") = IIf(Me.m_oFrm.checkboxVivSocial.Checked, 1, 0)
                        tbBaremacion.Rows(0).Item("Expediente_Admin") = IIf(Me.m_oFrm.checkBoxAdmin.Checked, 1, 0)
                        ' Without social housing the column gets PORCEN_IVA; with it, 4.0 when
                        ' radio4 is checked, otherwise 7.0. Example: box checked and radio4
                        ' unchecked gives 7.0.
                        If Not Me.m_oFrm.checkboxVivSocial.Checked Then
                            tbBaremacion.Rows(0).Item("Porcen_Vivienda_Social") = PORCEN_IVA
                        Else
                            tbBaremacion.Rows(0).Item("Porcen_Vivienda_Social") = IIf(Me.m_oFrm.radio4.Checked, 4.0#, 7.0#)
                        End If
                        ' The admin check box picks between the two expediente percentage
                        ' constants, mirroring the 1/0 flag stored above.
                        tbBaremacion.Rows(0).Item("Porcen_Expediente_Admin") = IIf(Me.m_oFrm.checkBoxAdmin.Checked, PORCEN_EXPEDIENTE_ADMIN, PORCEN_EXPEDIENTE_NO_ADMIN)
                    Case 3
                        If Me.m_oFrm.textboxPc.Text.Trim <> "" Then
                            If Not (tbBaremacion.Rows(0).Item("Pc") Is DBNull.Value) AndAlso tbBaremacion.Rows(0).Item("Pc") <> Me.m_oFrm.textboxPc.DecimalNumber Or tbBaremacion.Rows(0).Item("Pc") Is DBNull.Value Then
                                tbBaremacion.Rows(0).Item("Pc") = Me.m_oFrm.textboxPc.DecimalNumber
                            End If
                        Else
                            tbBaremacion.Rows(0).Item("Pc") = DBNull.Value
                        End If
                        tbBaremacion.Rows(0).Item("Hb") = DBNull.Value
                        tbBaremacion.Rows(0).Item("Vivienda_Social") = IIf(Me.m_oFrm.checkboxVivSocial.Checked, 1, 0)
                        tbBaremacion.Rows(0).Item("Expediente_Admin") = IIf(Me.m_oFrm.checkBoxAdmin.Checked, 1, 0)
                        If Not Me.m_oFrm.checkboxVivSocial.Checked Then
                            tbBaremacion.Rows(0).Item("Porcen_Vivienda_Social") = PORCEN_IVA
                        Else
                            tbBaremacion.Rows(0).Item("Porcen_Vivienda_Social") = IIf(Me.m_oFrm.radio4.Checked, 4.0#, 7.0#)
                        End If
                        tbBaremacion.Rows(0).Item("Porcen_Expediente_Admin") = IIf(Me.m_oFrm.checkBoxAdmin.Checked, PORCEN_EXPEDIENTE_ADMIN, PORCEN_EXPEDIENTE_NO_ADMIN)
                End Select

                ' A row still Unchanged skips the server call. AcceptChanges after a successful
                ' update makes a later RejectChanges in the Catch revert only to these saved
                ' values.
                If tbBaremacion.Rows(0).RowState = DataRowState.Modified Then
                    oDocDatosTec.UpdateDocumentoDatosTecnicosObraOficial(Me.m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL), EstadoDeUsuario.UsuarioConectado)
                    Me.m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL).AcceptChanges()
                End If
            Else
                ' A fresh row carries the expediente and document keys from the fields, which the
                ' update path never rewrites.
                Dim oRow As DataRow = tbBaremacion.NewRow
                oRow.Item("Id_Expediente") = Me.m_iIdExpediente
                oRow.Item("Id_Documento") = Me.m_iIdDocumento
                oRow.Item("Id_Tipo") = Me.m_iTipo
                oRow.Item("FECHA") = Me.m_oFrm.dtPickerFechaEntrada.Value
                oRow.Item("Anulado") = IIf(Me.m_oFrm.checkboxAnulado.Checked, 1, 0)
                oRow.Item("Cobrado") = IIf(Me.m_oFrm.CheckBoxCobrado.Checked, 1, 0)
                oRow.Item("Recalculo") = IIf(Me.m_oFrm.checkboxRecalculo.Checked, 1, 0)
                oRow.Item("Pendiente_Confirmar") = IIf(Me.m_oFrm.checkBoxConfirmar.Checked, 1, 0)
                oRow.Item("Error_objetivo") = IIf(Me.m_oFrm.checkBoxError.Checked, 1, 0)
                oRow.Item("Anulado_Razon") = Me.m_oFrm.textboxRazones.Text.Trim

                Select Case Me.m_iTipo
                    Case 1
                        ' No stored value exists yet, so the number is written without the change
                        ' check used on update.
                        If Me.m_oFrm.textboxHb.Text.Trim <> "" Then
                            oRow.Item("Hb") = Me.m_oFrm.textboxHb.DecimalNumber
                        Else
                            oRow.Item("Hb") = DBNull.Value
                        End If
                        oRow.Item("Pc") = DBNull.Value
                        oRow.Item("Vivienda_Social") = DBNull.Value
                        oRow.Item("Expediente_Admin") = DBNull.Value
                        oRow.Item("Porcen_Vivienda_Social") = DBNull.Value
                        oRow.Item("Porcen_Expediente_Admin") = DBNull.Value
                    Case 2
                        If Me.m_oFrm.textboxPc.Text.Trim <> "" Then
                            oRow.Item("Pc") = Me.m_oFrm.textboxPc.DecimalNumber
                        Else
                            oRow.Item("Pc") = DBNull.Value
                        End If
                        oRow.Item("Hb") = DBNull.Value
                        oRow.Item("Vivienda_Social") = IIf(Me.m_oFrm.checkboxVivSocial.Checked, 1, 0)
                        oRow.Item("Expediente_Admin") = IIf(Me.m_oFrm.checkBoxAdmin.Checked, 1, 0)
                        If Not Me.m_oFrm.checkboxVivSocial.Checked Then
                            oRow.Item("Porcen_Vivienda_Social") = PORCEN_IVA
                        Else
                            oRow.Item("Porcen_Vivienda_Social") = IIf(Me.m_oFrm.radio4.Checked, 4.0#, 7.0#)
                        End If
                        oRow.Item("Porcen_Expediente_Admin") = IIf(Me.m_oFrm.checkBoxAdmin.Checked, PORCEN_EXPEDIENTE_ADMIN, PORCEN_EXPEDIENTE_NO_ADMIN)
                    Case 3
                        If Me.m_oFrm.textboxPc.Text.Trim <> "" Then
                            oRow.Item("Pc") = Me.m_oFrm.textboxPc.DecimalNumber
                        Else
                            oRow.Item("Pc") = DBNull.Value
                        End If
                        oRow.Item("Hb") = DBNull.Value
                        oRow.Item("Vivienda_Social") = IIf(Me.m_oFrm.checkboxVivSocial.Checked, 1, 0)
                        oRow.Item("Expediente_Admin") = IIf(Me.m_oFrm.checkBoxAdmin.Checked, 1, 0)
                        If Not Me.m_oFrm.checkboxVivSocial.Checked Then
                            oRow.Item("Porcen_Vivienda_Social") = PORCEN_IVA
                        Else
                            oRow.Item("Porcen_Vivienda_Social") = IIf(Me.m_oFrm.radio4.Checked, 4.0#, 7.0#)
                        End If

                        oRow.Item("Porcen_Expediente_Admin") = IIf(Me.m_oFrm.checkBoxAdmin.Checked, PORCEN_EXPEDIENTE_ADMIN, PORCEN_EXPEDIENTE_NO_ADMIN)

                End Select

                ' The row must be in the table before the call, because the server receives the
                ' whole table and the row is in the Added state.
                tbBaremacion.Rows.Add(oRow)
                oDocDatosTec.InsertDocumentoDatosTecnicosObraOficial(Me.m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL), EstadoDeUsuario.UsuarioConectado)

                Me.m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL).AcceptChanges()

                ' Later saves take the update path on row 0, which is this row when the table was
                ' empty before the insert.
                Me.m_bHayDatosTecnicosObraOficial = True

            End If

            tbBaremacion = Nothing

        Catch ex As Generic.Log.LogSavedException
            ' The exception is already logged, so it only undoes the pending edits and rethrows.
            Me.m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL).RejectChanges()
            Throw ex
        Catch ex As Exception
            ' Other errors are logged remotely, the edits are rejected, and a new
            ' LogSavedException replaces them; the other methods' handlers then rethrow it without
            ' logging again.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Me.m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL).RejectChanges()
            Throw New Generic.Log.LogSavedException
        Finally
            oDocDatosTec = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Must run before a save, because the save reads its table from the dataset loaded here.
    ''' </summary>
    Private Sub DameDatosTecnicosEdificacionObraOficial()

        Dim oDoc As ComponentesDeServidor.RegistroDocumental.DatosTecnicos

        Try
            oDoc = New ComponentesDeServidor.RegistroDocumental.DatosTecnicos
            ' The whole dataset is replaced by the server's result for the current expediente and
            ' document, so unsaved edits in the previous dataset are discarded.
            Me.m_dSetDatosTecnicos = oDoc.dSetGetDatosTecnicosEdificacionObraOficial(Me.m_iIdExpediente, Me.m_iIdDocumento)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDoc = Nothing
        End Try

    End Sub


    Private Sub ConfigurarTextoLabelsSegunBaremacion()

        Try
            If Me.m_oFrm.radioC.Checked Then
                ' With radioC the label joins the Pc and Hb resource texts, colons removed, with
                ' "+"; with radioB it shows the Pc text as is. With neither checked, the label
                ' keeps its current text.
                Me.m_oFrm.LabelPc.Text = Generic.Resources.ResourcesPool.GetString("TextPc").Replace(":", "") & "+" & Generic.Resources.ResourcesPool.GetString("TextHb").Replace(":", "")
            ElseIf Me.m_oFrm.radioB.Checked Then
                Me.m_oFrm.LabelPc.Text = Generic.Resources.ResourcesPool.GetString("TextPc")
            End If

            Me.m_oFrm.labelPorcenAplicadoHr.Text = Generic.Resources.ResourcesPool.GetString("TextInfoPorcenAplicadoObraOficialHr") & " " & PORCEN_IVA

            ' The label is rebuilt from default percentages on each call and then patched by text
            ' replacement. Replace turns the numbers into strings and swaps every matching
            ' occurrence in the whole label, resource text included. Example: with radio4 checked,
            ' the text of PORCEN_IVA becomes "4".
            Me.m_oFrm.labelPorcenAplicadoPc.Text = Generic.Resources.ResourcesPool.GetString("TextInfoPorcenAplicadoObraOficialPMb") & " " & PORCEN_IVA & "; " & PORCEN_EXPEDIENTE_NO_ADMIN
            If Me.m_oFrm.radio4.Checked Then
                Me.m_oFrm.labelPorcenAplicadoPc.Text = Replace(Me.m_oFrm.labelPorcenAplicadoPc.Text, PORCEN_IVA, 4.0#)
            ElseIf Me.m_oFrm.radio7.Checked Then
                Me.m_oFrm.labelPorcenAplicadoPc.Text = Replace(Me.m_oFrm.labelPorcenAplicadoPc.Text, PORCEN_IVA, 7.0#)
            End If
            ' When admin is checked, the non-admin percentage text is swapped for the admin one,
            ' matching the value the save writes to Porcen_Expediente_Admin.
            If Me.m_oFrm.checkBoxAdmin.Checked Then
                Me.m_oFrm.labelPorcenAplicadoPc.Text = Replace(Me.m_oFrm.labelPorcenAplicadoPc.Text, PORCEN_EXPEDIENTE_NO_ADMIN, PORCEN_EXPEDIENTE_ADMIN)

            End If


            ' Sets the group caption to a), b) or c). Types 1 and 2 also set the Pmb labels, while
            ' any unlisted type only gets the "a)" caption.
            Select Case Me.m_iTipo
                Case 1
                    Me.m_oFrm.groupPc.text = "a)"

                    Me.m_oFrm.labelPmbActual.Text = Generic.Resources.ResourcesPool.GetString("TextPmbActual")
                    Me.m_oFrm.labelPmbEntrada.Text = Generic.Resources.ResourcesPool.GetString("TextPmbEntrada")
                    Me.m_oFrm.labelPmbAplicacion.Text = Generic.Resources.ResourcesPool.GetString("TextPmbAplicacion")
                Case 2
                    Me.m_oFrm.groupPc.text = "b)"

                    Me.m_oFrm.labelPmbActual.Text = Generic.Resources.ResourcesPool.GetString("TextPmbActual")
                    Me.m_oFrm.labelPmbEntrada.Text = Generic.Resources.ResourcesPool.GetString("TextPmbEntrada")
                    Me.m_oFrm.labelPmbAplicacion.Text = Generic.Resources.ResourcesPool.GetString("TextPmbAplicacion")
                Case 3
                    Me.m_oFrm.groupPc.text = "c)"

                    ' Appends the reduction as a percentage rounded to two decimals. Example: a
                    ' factor of 0.85 gives (1 - 0.85) * 100 = 15, shown as "15%". The += does not
                    ' build up over repeated calls, because the label was reset just above.
                    Me.m_oFrm.labelPorcenAplicadoPc.Text += "    Minoración de Pc+Hb: " & Generic.ServiceComponents.Utilities.Round((1 - m_dFactorBaremoObraOficialPcHc) * 100, 2).ToString & "%"

                Case Else
                    Me.m_oFrm.groupPc.text = "a)"

            End Select
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' The order matters: visibility and reset come first, then type-specific changes, and labels
    ''' last, so the labels read the check boxes after they are unchecked.
    ''' </summary>
    Private Sub InicializarControlesSegunTipoBaremacion()

        Try
            Me.VisibilidadControlesSegunTipoBaremacion()

            Me.ResetControlesPorCambioOpcion()

            Select Case Me.m_iTipo
                Case 1
                    ' Focus goes to the input field the save path reads for this type: Hb for type
                    ' 1, Pc for types 2 and 3.
                    Me.m_oFrm.textboxHb.Focus()
                Case 2
                    Me.m_oFrm.textboxPc.Focus()
                    ' Unchecking both boxes makes the labels show PORCEN_IVA and the non-admin
                    ' percentage. A save without re-checking them would also write those values
                    ' and store 0 for both flags.
                    Me.m_oFrm.checkboxVivSocial.Checked = False
                    Me.m_oFrm.checkBoxAdmin.Checked = False
                Case 3
                    Me.m_oFrm.textboxPc.Focus()
                    Me.m_oFrm.checkboxVivSocial.Checked = False
                    Me.m_oFrm.checkBoxAdmin.Checked = False
            End Select

            Me.ConfigurarTextoLabelsSegunBaremacion()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub


End Class
