' Copies what the user changed on the architect record form into the rows of the member DataSet,
' then sends the record to the Arquitecto server component. GuardarCambios first runs
' CargarDataSetColegiado. It then compares each control with its stored column one field at a
' time, writes the values that differ and raises the shared flag m_bHaHabidoCambio. The selected
' member type decides whether the person tab or the organisation tab is read, and the member tab
' is read in both cases. The field comparisons pick one of three server calls: first-time update,
' insert or plain update. Afterwards the form's IdColegiado is set, AcceptChanges runs, and the
' Finally block resets m_bHaHabidoCambio.
Imports Generic

Partial Public Class FormFichaArquitectoCode

    ''' <summary>
    ''' Graba los cambios de DataSet en la BD. 
    ''' La tabla de entidades tiene que haberse poblado con una entidad.
    ''' </summary>
    Public Sub GuardarCambios()

        ' Row variables are filled once per save and edited in place. The person and organisation
        ' rows exclude each other, depending on the member type.
        Dim oRowPersona As DataRow
        Dim oRowOrganismo As DataRow
        Dim oRowColegiado As DataRow
        Dim oRowEntidad As DataRow

        ' Set only when the enabled column flips from one stored value to the other. It selects
        ' the InsertColegiado path and does not raise m_bHaHabidoCambio.
        Dim bInsertado As Boolean

        ' Stays Nothing when neither sex radio button is checked, and is passed that way to the
        ' server call.
        Dim sSexo As String

        ' Keeps the default Date value unless the birth date picker is checked for a person
        ' record.
        Dim dFechaNacimiento As Date
        Dim nFechaNacimientoCentinelaEnVacio As Integer
        ' Receives one of the TiposEntidades constants and tells the server call whether the
        ' record is a person or an organisation.
        Dim nTipoEntidad As Integer
        Dim sNIF As String
        Dim sNombre As String
        Dim sObservaciones As String
        ' One server component instance serves whichever of the three calls is chosen at the end.
        Dim oArquitecto As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

        Try
            ' Every read of Rows(0) below depends on the tables this leaves in m_dSetColegiado. If
            ' the entity table is empty, Rows(0) throws, and the generic catch logs it.
            CargarDataSetColegiado()

            ' Datos de pestaña Persona o Datos de pestaña Organismo.
            If m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos Then

                ' Datos de la persona.
                If m_dSetColegiado.Tables(TABLA_PERSONAS).Rows.Count > 0 Then
                    ' An existing person row is edited in place, so the comparisons below run
                    ' against the loaded values.
                    oRowPersona = m_dSetColegiado.Tables(TABLA_PERSONAS).Rows(0)
                Else
                    ' NewRow gives a row with the table's schema, so the DBNull branches below
                    ' fill its fields.
                    oRowPersona = m_dSetColegiado.Tables(TABLA_PERSONAS).NewRow()
                End If

                ' Datos de la entidad.
                oRowEntidad = m_dSetColegiado.Tables(TABLA_ENTIDADES).Rows(0)


                ' Datos de pestaña Persona
                If Not IsDBNull(oRowEntidad(CAMPO_NIF)) Then
                    ' The NIF is only compared and overwritten when a non-null value is stored. A
                    ' DBNull NIF stays DBNull, and the server call choice further down depends on
                    ' that.
                    If oRowEntidad(CAMPO_NIF) <> m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Text.Trim() Then
                        oRowEntidad(CAMPO_NIF) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Text.Trim()
                        m_bHaHabidoCambio = True
                    End If
                End If
                ' Pattern used for most fields: with a stored value, the field is written only
                ' when the trimmed control text differs; with DBNull, the control value is written
                ' unconditionally and counted as a change. Example: stored 'abc' against a box
                ' holding ' abc ' trims to equal, so nothing is written.
                If Not IsDBNull(oRowPersona(CAMPO_NOMBRE)) Then
                    If oRowPersona(CAMPO_NOMBRE) <> m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNombre.Text.Trim() Then
                        oRowPersona(CAMPO_NOMBRE) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNombre.Text.Trim()
                        m_bHaHabidoCambio = True
                    End If
                Else
                    oRowPersona(CAMPO_NOMBRE) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNombre.Text.Trim()
                    m_bHaHabidoCambio = True
                End If
                ' Both surnames follow the name rule. A DBNull stored surname is written even when
                ' the box is empty, so it becomes an empty string and still counts as a change.
                If Not IsDBNull(oRowPersona(CAMPO_APELLIDO1)) Then
                    If oRowPersona(CAMPO_APELLIDO1) <> m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text.Trim() _
                        Or IsDBNull(oRowPersona(CAMPO_APELLIDO1)) Then
                        oRowPersona(CAMPO_APELLIDO1) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text.Trim()
                        m_bHaHabidoCambio = True
                    End If
                Else
                    oRowPersona(CAMPO_APELLIDO1) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text.Trim
                    m_bHaHabidoCambio = True
                End If
                If Not IsDBNull(oRowPersona(CAMPO_APELLIDO2)) Then
                    If oRowPersona(CAMPO_APELLIDO2) <> m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text.Trim() _
                        Or IsDBNull(oRowPersona(CAMPO_APELLIDO2)) Then
                        oRowPersona(CAMPO_APELLIDO2) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text.Trim()
                        m_bHaHabidoCambio = True
                    End If
                Else
                    oRowPersona(CAMPO_APELLIDO2) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text.Trim
                    m_bHaHabidoCambio = True
                End If
                ' The picker's Checked state stands for whether a birth date exists. Stored null
                ' and checked writes the value. Stored value and unchecked clears it to DBNull.
                ' Stored value and checked writes only if Value differs. Stored null and unchecked
                ' does nothing.
                If IsDBNull(oRowPersona(CAMPO_NACIMIENTO)) Then
                    If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Checked = True Then
                        oRowPersona(CAMPO_NACIMIENTO) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Value
                        m_bHaHabidoCambio = True
                    End If
                Else
                    If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Checked = False Then
                        oRowPersona(CAMPO_NACIMIENTO) = DBNull.Value
                        m_bHaHabidoCambio = True
                    ElseIf oRowPersona(CAMPO_NACIMIENTO) <> m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Value Then
                        oRowPersona(CAMPO_NACIMIENTO) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Value
                        m_bHaHabidoCambio = True
                    End If
                End If
                ' Sex is stored as 'M' for the Mujer button and 'H' for the Hombre button. A
                ' stored 'H' is replaced only when Mujer is checked. Any other stored value,
                ' including 'M', is replaced only when Hombre is checked. With neither button
                ' checked nothing is written.
                If IsDBNull(oRowPersona(CAMPO_SEXO)) Then
                    If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonMujer.Checked = True Then
                        oRowPersona(CAMPO_SEXO) = "M"
                        m_bHaHabidoCambio = True
                    End If
                    If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonHombre.Checked = True Then
                        oRowPersona(CAMPO_SEXO) = "H"
                        m_bHaHabidoCambio = True
                    End If
                Else
                    If oRowPersona(CAMPO_SEXO) = "H" Then
                        If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonMujer.Checked = True Then
                            oRowPersona(CAMPO_SEXO) = "M"
                            m_bHaHabidoCambio = True
                        End If
                    Else
                        If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonHombre.Checked = True Then
                            oRowPersona(CAMPO_SEXO) = "H"
                            m_bHaHabidoCambio = True
                        End If
                    End If
                End If
                ' Stored flags go through CBool before being compared with the checkbox. A DBNull
                ' flag is always written from the box, so a null column gets an explicit True or
                ' False.
                If Not IsDBNull(oRowPersona(CAMPO_ARQUITECTO)) Then
                    If CBool(oRowPersona(CAMPO_ARQUITECTO)) <> m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked Then
                        oRowPersona(CAMPO_ARQUITECTO) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked
                        m_bHaHabidoCambio = True
                    End If
                Else
                    oRowPersona(CAMPO_ARQUITECTO) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked
                    m_bHaHabidoCambio = True
                End If
                ' Same flag rule as the architect checkbox.
                If Not IsDBNull(oRowPersona(CAMPO_EMPLEADO)) Then
                    If CBool(oRowPersona(CAMPO_EMPLEADO)) <> m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked Then
                        oRowPersona(CAMPO_EMPLEADO) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked
                        m_bHaHabidoCambio = True
                    End If
                Else
                    oRowPersona(CAMPO_EMPLEADO) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked
                    m_bHaHabidoCambio = True
                End If
                ' Same flag rule as the architect checkbox.
                If Not IsDBNull(oRowPersona(CAMPO_ENCARGANTE)) Then
                    If CBool(oRowPersona(CAMPO_ENCARGANTE)) <> m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked Then
                        oRowPersona(CAMPO_ENCARGANTE) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked
                        m_bHaHabidoCambio = True
                    End If
                Else
                    oRowPersona(CAMPO_ENCARGANTE) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked
                    m_bHaHabidoCambio = True
                End If
                ' A DBNull stored observation is replaced only when the box is non-empty. That
                ' test runs before trimming, so a box holding only spaces writes an empty string.
                ' A stored value is compared against the trimmed text.
                If IsDBNull(oRowEntidad(CAMPO_OBSERVACIONES)) Then
                    If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxObservaciones.Text <> "" Then
                        oRowEntidad(CAMPO_OBSERVACIONES) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxObservaciones.Text.Trim()
                        m_bHaHabidoCambio = True
                    End If
                Else
                    If oRowEntidad(CAMPO_OBSERVACIONES) <> m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxObservaciones.Text.Trim() Then
                        oRowEntidad(CAMPO_OBSERVACIONES) = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxObservaciones.Text.Trim()
                        m_bHaHabidoCambio = True
                    End If
                End If

            Else

                ' Datos del organismo.
                oRowOrganismo = m_dSetColegiado.Tables(TABLA_ORAGANISMOS).Rows(0)

                ' Datos de la entidad.
                oRowEntidad = m_dSetColegiado.Tables(TABLA_ENTIDADES).Rows(0)

                ' Datos de pestaña Organismo.
                If oRowOrganismo(CAMPO_NOMBRE) <> m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNombre.Text.Trim() Then
                    ' The organisation branch reads Rows(0) of both tables without a count check.
                    ' It compares the name without an IsDBNull guard, so it expects an existing
                    ' organisation row with a stored name. The organisation NIF is not written to
                    ' the entity row here.
                    oRowOrganismo(CAMPO_NOMBRE) = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNombre.Text.Trim()
                    m_bHaHabidoCambio = True
                End If
                ' Same observations rule as for the person, but reading UcDatosOrganismo1.
                If IsDBNull(oRowEntidad(CAMPO_OBSERVACIONES)) Then
                    If m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxObservaciones.Text <> "" Then
                        oRowEntidad(CAMPO_OBSERVACIONES) = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxObservaciones.Text.Trim()
                        m_bHaHabidoCambio = True
                    End If
                Else
                    If oRowEntidad(CAMPO_OBSERVACIONES) <> m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxObservaciones.Text.Trim() Then
                        oRowEntidad(CAMPO_OBSERVACIONES) = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxObservaciones.Text.Trim()
                        m_bHaHabidoCambio = True
                    End If
                End If
            End If


            ' Datos comunes a personas y organismos.

            ' Datos del colegiado.
            If m_dSetColegiado.Tables(TABLA_COLEGIADOS).Rows.Count <> 0 Then
                ' Same choice as for the person: reuse the loaded row or take a new one. The
                ' member fields below apply to both record types.
                oRowColegiado = m_dSetColegiado.Tables(TABLA_COLEGIADOS).Rows(0)
            Else
                oRowColegiado = m_dSetColegiado.Tables(TABLA_COLEGIADOS).NewRow()
            End If
            ' Datos de pestaña Colegiado.
            If IsDBNull(oRowColegiado(CAMPO_FECHA_PRIMERA_ALTA)) Then
                ' Campo NULL en BD.
                If m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Checked = True Then
                    ' A null first-registration date is set only when the picker is checked.
                    oRowColegiado(CAMPO_FECHA_PRIMERA_ALTA) = m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value
                    m_bHaHabidoCambio = True
                End If
            Else
                ' En la BD no es NULL la fecha de primera altada.
                If m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Checked = True _
                AndAlso oRowColegiado(CAMPO_FECHA_PRIMERA_ALTA) <> m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value Then
                    ' Unlike the birth date, unchecking this picker never clears a stored date.
                    ' AndAlso skips the comparison when the picker is unchecked, so the stored
                    ' value stays.
                    oRowColegiado(CAMPO_FECHA_PRIMERA_ALTA) = m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value
                    m_bHaHabidoCambio = True
                End If
            End If
            ' Council number follows the observations rule: a null is filled only from non-empty
            ' text, and a stored value is compared trimmed.
            If IsDBNull(oRowColegiado(CAMPO_NUMCONSEJOSUP)) Then
                If m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text <> "" Then
                    oRowColegiado(CAMPO_NUMCONSEJOSUP) = m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim()
                    m_bHaHabidoCambio = True
                End If
            Else
                If oRowColegiado(CAMPO_NUMCONSEJOSUP) <> m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim() Then
                    oRowColegiado(CAMPO_NUMCONSEJOSUP) = m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim()
                    m_bHaHabidoCambio = True
                End If
            End If
            ' SelectedValue is Nothing when no origin college is chosen, and that maps to DBNull.
            ' A stored value that differs is overwritten or cleared. A null stored value is filled
            ' only when something is selected.
            If Not IsDBNull(oRowColegiado(CAMPO_ID_COLEGIO_ORIGEN)) Then
                If oRowColegiado(CAMPO_ID_COLEGIO_ORIGEN) <> m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue Then
                    If m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue Is Nothing Then
                        oRowColegiado(CAMPO_ID_COLEGIO_ORIGEN) = DBNull.Value
                    Else
                        oRowColegiado(CAMPO_ID_COLEGIO_ORIGEN) = m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue
                    End If
                    m_bHaHabidoCambio = True
                End If
            Else
                If m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue IsNot Nothing Then
                    oRowColegiado(CAMPO_ID_COLEGIO_ORIGEN) = m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue
                    m_bHaHabidoCambio = True
                End If
            End If
            ' Origin code follows the same null-versus-text rule as the council number.
            If IsDBNull(oRowColegiado(CAMPO_CODIGO_ORIGEN)) Then
                If m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text <> "" Then
                    oRowColegiado(CAMPO_CODIGO_ORIGEN) = m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim()
                    m_bHaHabidoCambio = True
                End If
            Else
                If oRowColegiado(CAMPO_CODIGO_ORIGEN) <> m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim() Then
                    oRowColegiado(CAMPO_CODIGO_ORIGEN) = m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim()
                    m_bHaHabidoCambio = True
                End If
            End If
            ' A null stored foreign flag becomes True only when the box is checked. An unchecked
            ' box leaves it null instead of writing False, unlike the person flags.
            If IsDBNull(oRowColegiado(CAMPO_EXTRANJERO)) Then
                If m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked Then
                    oRowColegiado(CAMPO_EXTRANJERO) = True
                    m_bHaHabidoCambio = True
                End If
            Else
                If oRowColegiado(CAMPO_EXTRANJERO) <> m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked Then
                    oRowColegiado(CAMPO_EXTRANJERO) = m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked
                    m_bHaHabidoCambio = True
                End If
            End If

            ' The checkbox maps inversely to the TiposHabilitados constants: checked gives
            ' NoHabilitado and unchecked gives Habilitado. Switching between two stored values
            ' sets bInsertado. Example: stored Habilitado with the box checked becomes
            ' NoHabilitado and leads to the insert call, unless the NIF test chooses the
            ' first-time path.
            If Not IsDBNull(oRowColegiado(CAMPO_HABILITADO)) Then
                If (oRowColegiado(CAMPO_HABILITADO) = SolteVan.ComponentesDeServidor.Constantes.TiposHabilitados.Habilitado) Then
                    If m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked Then
                        oRowColegiado(CAMPO_HABILITADO) = SolteVan.ComponentesDeServidor.Constantes.TiposHabilitados.NoHabilitado
                        bInsertado = True
                    End If
                Else
                    If Not m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked Then
                        oRowColegiado(CAMPO_HABILITADO) = SolteVan.ComponentesDeServidor.Constantes.TiposHabilitados.Habilitado
                        bInsertado = True
                    End If
                End If
            Else
                ' A null enabled value is filled from the box and counts as an ordinary change, so
                ' bInsertado stays False.
                If m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked Then
                    oRowColegiado(CAMPO_HABILITADO) = SolteVan.ComponentesDeServidor.Constantes.TiposHabilitados.NoHabilitado
                Else
                    oRowColegiado(CAMPO_HABILITADO) = SolteVan.ComponentesDeServidor.Constantes.TiposHabilitados.Habilitado
                End If
                m_bHaHabidoCambio = True
            End If

            ' Collection management is only synchronised when a value is already stored. A null
            ' stays null in the DataSet, although the server call still receives the combo value
            ' through CInt.
            If Not IsDBNull(oRowColegiado(CAMPO_GESTIO_COBRO)) Then
                If oRowColegiado(CAMPO_GESTIO_COBRO) <> m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue Then
                    oRowColegiado(CAMPO_GESTIO_COBRO) = m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue
                    m_bHaHabidoCambio = True
                End If
            End If
            ' Labour status and college status are compared only when a value is stored. A null
            ' column is left untouched.
            If Not IsDBNull(oRowColegiado(CAMPO_ID_ESTATUS_LABORAL)) Then
                If oRowColegiado(CAMPO_ID_ESTATUS_LABORAL) <> m_frmMeFormFichaArquitecto.WinComboBoxSituacion.SelectedValue Then
                    oRowColegiado(CAMPO_ID_ESTATUS_LABORAL) = m_frmMeFormFichaArquitecto.WinComboBoxSituacion.SelectedValue
                    m_bHaHabidoCambio = True
                End If
            End If
            If Not IsDBNull(oRowColegiado(CAMPO_ID_ESTATUS_COLEGIAL)) Then
                If oRowColegiado(CAMPO_ID_ESTATUS_COLEGIAL) <> m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue Then
                    oRowColegiado(CAMPO_ID_ESTATUS_COLEGIAL) = m_frmMeFormFichaArquitecto.WinComboBoxEstado.SelectedValue
                    m_bHaHabidoCambio = True
                End If
            End If
            ' Residence differs from the fields above: a null stored value is always filled from
            ' WinComboBoxDelegacion and counted as a change.
            If Not IsDBNull(oRowColegiado(CAMPO_ID_RESIDENCIA)) Then
                If oRowColegiado(CAMPO_ID_RESIDENCIA) <> m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue Then
                    oRowColegiado(CAMPO_ID_RESIDENCIA) = m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue
                    m_bHaHabidoCambio = True
                End If
            Else
                oRowColegiado(CAMPO_ID_RESIDENCIA) = m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue
                m_bHaHabidoCambio = True
            End If
            ' The change-type combo is compared only when a value is stored.
            If Not IsDBNull(oRowColegiado(CAMPO_ID_TIPO_CAMBIO)) Then
                If oRowColegiado(CAMPO_ID_TIPO_CAMBIO) <> m_frmMeFormFichaArquitecto.WinComboBoxBajas.SelectedValue Then
                    oRowColegiado(CAMPO_ID_TIPO_CAMBIO) = m_frmMeFormFichaArquitecto.WinComboBoxBajas.SelectedValue
                    m_bHaHabidoCambio = True
                End If
            End If

            ' Parametros para el SP de insert o update.
            If m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue = SolteVan.ComponentesDeServidor.Constantes.TiposColegiados.Arquitectos Then
                ' PERSONAL.
                nTipoEntidad = SolteVan.ComponentesDeServidor.Constantes.TiposEntidades.Personas
                ' Server parameters are read again from the controls, not from the rows.
                ' Observations are passed untrimmed here, while the DataSet holds the trimmed
                ' text.
                sNIF = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNIF.Text.Trim()
                sObservaciones = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxObservaciones.Text
                sNombre = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxNombre.Text.Trim()
                If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Checked Then
                    ' Only a checked picker supplies a birth date. Otherwise dFechaNacimiento
                    ' keeps its default value.
                    dFechaNacimiento = m_frmMeFormFichaArquitecto.UcDatosPersona1.WinDateTimePickerNacimiento.Value
                End If
            Else
                ' ORGANISMO.
                nTipoEntidad = SolteVan.ComponentesDeServidor.Constantes.TiposEntidades.Organismo
                ' For an organisation no birth date is set. The surname, sex and flag arguments of
                ' the calls below still come from UcDatosPersona1.
                sNIF = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNIF.Text.Trim()
                sObservaciones = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxObservaciones.Text
                sNombre = m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinTextBoxNombre.Text.Trim()
            End If
            ' Sex is taken from the person radio buttons whatever the record type.
            If m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonHombre.Checked Then
                sSexo = "H"
            ElseIf m_frmMeFormFichaArquitecto.UcDatosPersona1.WinRadioButtonMujer.Checked Then
                sSexo = "M"
            End If

            ' The instance is created even when none of the three calls ends up being made.
            oArquitecto = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto()

            ' Call choice, in priority order. A stored NIF that is DBNull or empty gives
            ' UpdateColegiadoPrimeraVez. Otherwise a flipped enabled value gives InsertColegiado.
            ' Otherwise any recorded change gives UpdateColegiado. With none of these, no server
            ' call is made. For a person, a stored empty NIF was already overwritten by the box
            ' text above, so with box 'X' this test no longer sees it as empty. A DBNull NIF
            ' always ends up here.
            If IsDBNull(oRowEntidad(CAMPO_NIF)) OrElse oRowEntidad(CAMPO_NIF) = "" Then
                ' CLng throws on a member number that is not numeric, and the generic catch logs
                ' that. CInt of a Nothing SelectedValue gives 0. The origin college selection is
                ' wrapped in Generic.ServiceComponents.Number.
                oArquitecto.UpdateColegiadoPrimeraVez(CLng(m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text), nTipoEntidad, sNIF, _
                                                      sObservaciones, CInt(m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue), CInt(m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue), m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value, _
                                                      m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim(), New Generic.ServiceComponents.Number(m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue), m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim(), CInt(m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue), _
                                                      m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked, m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked, sNombre, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text.Trim, _
                                                      m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text.Trim, dFechaNacimiento, sSexo, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked, _
                                                      m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked, CInt(m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue), EstadoDeUsuario.UsuarioConectado)

            ElseIf bInsertado Then
                ' The insert takes the same arguments plus False, True and the member id as it was
                ' loaded. Reading DataRowVersion.Original needs the member table's first row to
                ' have an original version, which a row from NewRow lacks.
                oArquitecto.InsertColegiado(CLng(m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text), nTipoEntidad, sNIF, _
                                       sObservaciones, CInt(m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue), CInt(m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue), m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value, _
                                       m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim(), New Generic.ServiceComponents.Number(m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue), m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim(), CInt(m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue), _
                                       m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked, m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked, sNombre, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text.Trim(), _
                                       m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text.Trim(), dFechaNacimiento, sSexo, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked, _
                                       m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked, CInt(m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue), EstadoDeUsuario.UsuarioConectado, False, True, CInt(m_dSetColegiado.Tables(TABLA_COLEGIADOS).Rows(0)(CAMPO_ID_COLEGIADO, DataRowVersion.Original)))

            ElseIf m_bHaHabidoCambio Then

                ' Plain update, with the same argument list as the first-time call. It runs only
                ' when some comparison above recorded a change.
                oArquitecto.UpdateColegiado(CLng(m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text), nTipoEntidad, sNIF, _
                                       sObservaciones, CInt(m_frmMeFormFichaArquitecto.WinComboBoxTipoColegiado.SelectedValue), CInt(m_frmMeFormFichaArquitecto.WinComboBoxDelegacion.SelectedValue), m_frmMeFormFichaArquitecto.WinDateTimePickerAlta.Value, _
                                       m_frmMeFormFichaArquitecto.WinTextBoxNumConSup.Text.Trim(), New Generic.ServiceComponents.Number(m_frmMeFormFichaArquitecto.WinComboBoxColOrigen.SelectedValue), m_frmMeFormFichaArquitecto.WinTextBoxCodOrigen.Text.Trim(), CInt(m_frmMeFormFichaArquitecto.WinComboBoxGesCobro.SelectedValue), _
                                       m_frmMeFormFichaArquitecto.WinCheckBoxExtranjero.Checked, m_frmMeFormFichaArquitecto.WinCheckBoxHabilitado.Checked, sNombre, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxPApellido.Text.Trim(), _
                                       m_frmMeFormFichaArquitecto.UcDatosPersona1.WinTextBoxSApellido.Text.Trim(), dFechaNacimiento, sSexo, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEmpleado.Checked, _
                                       m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxArquitecto.Checked, m_frmMeFormFichaArquitecto.UcDatosPersona1.WinCheckBoxEncargante.Checked, CInt(m_frmMeFormFichaArquitecto.UcDatosOrganismo1.WinComboBoxTipos.SelectedValue), EstadoDeUsuario.UsuarioConectado)
            End If

            ' Actualizamos la propiedad IdColegiado del formulario ficha, con el número de colegiado.
            m_frmMeFormFichaArquitecto.IdColegiado = CLng(m_frmMeFormFichaArquitecto.WinTextBoxNumColegiado.Text)

            ' Marks every row of m_dSetColegiado as unchanged, so the values written above become
            ' the original values for later comparisons. It runs even when no server call was
            ' made.
            m_dSetColegiado.AcceptChanges()

        Catch ex As Log.LogSavedException
            ' The general catch below logs an error before throwing LogSavedException, so an
            ' exception of this type is passed on unchanged instead of being logged a second time.
            Throw ex

        Catch ex As Exception
            ' Grabamos nuestra propia traza.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            ' Grabado en el servidor el log de los mensajes, lo disparamos con una excepción.
            Throw New Log.LogSavedException

        Finally
            ' Runs on success and on failure alike, so a failed save does not leave
            ' m_bHaHabidoCambio set for the next call. Nothing resets the flag at the start of the
            ' method.
            m_bHaHabidoCambio = False
        End Try
    End Sub
End Class
