' Manages the Datos Técnicos and Baremación tab of the Obra Oficial form: it fills the controls
' from the tables in m_dSetDatosTecnicos, computes the display-only Pmb and Hr values, validates
' required fields and saves the PEM and housing counts to the server. The fill methods and the
' radio handlers share m_iTipo, which decides whether CalcularPmb applies the PcHr factor. The
' has-data flags (m_bHayDatosTecnicos, m_bHayPresupuestos, m_bHayHonorarios,
' m_bHayDatosTecnicosObraOficial) choose between reading row 0 of a table and clearing the
' controls. Every method logs unexpected errors remotely and rethrows them as LogSavedException,
' so callers only rethrow that type.
Imports Generic.ServiceComponents
Imports Gui.Forms

Partial Public Class FormObraOficialAportacionesCode


    ' La Pmb y las Honorarios Finales son las únicas partes de la baremacion en Obra Oficial que se sacan a oro
    ' Aunque tambien se sacan a oro el CA y el CA anual (de otra manera)
    ' El resto de parámetros son iguales a los de particular
    ' Esos 3 parámetros se guardan en las mismas tablas que en particular

    ''' <summary>
    ''' These are percentages, divided by 100 in CalcularPmb: 22 with an administrative file, 19
    ''' without.
    ''' </summary>
    ''' <summary>
    ''' CalcularPmb uses this for non-social housing. CalcularHr does not read it.
    ''' </summary>

#Region "Grabar"

#Region "Datos técnicos"

    ''' <summary>
    ''' Saves the three fields on Documentos_Datos_Tecnicos. The update path runs when a row already
    ''' exists and the insert path runs otherwise. Both paths call AcceptChanges only after the
    ''' server call returns. On any failure the pending row changes are rejected, so the local table
    ''' is not left holding unsent edits.
    ''' </summary>
    Private Function GuardarDocumentoDatosTecnicos()
        Dim oRowNew As DataRow
        Dim oDatosTecnicos As SolteVan.ComponentesDeServidor.RegistroDocumental.DatosTecnicos
        Dim bInsertar As Boolean

        Try
            With m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos")

                ' When this flag is set, row 0 is assumed to exist. Only that row is read or
                ' edited.
                If m_bHayDatosTecnicos Then
                    If Not m_oFrm.TextBoxPem.Text.Trim = "" Then
                        ' The cell is assigned only when it is null or differs from the textbox.
                        ' Leaving equal values unassigned keeps the row Unchanged, so the server
                        ' update is skipped when nothing was edited.
                        If CBool(.Rows(0)("PEM") Is DBNull.Value OrElse .Rows(0)("PEM") <> m_oFrm.TextBoxPem.DecimalNumber) OrElse .Rows(0)("PEM") Is DBNull.Value Then
                            .Rows(0)("PEM") = m_oFrm.TextBoxPem.DecimalNumber
                        End If
                    End If
                    ' An empty textbox leaves the stored value as it was. Clearing a field on the
                    ' update path never writes a null.
                    If Not m_oFrm.textboxNumeroViviendas.Text.Trim = "" Then
                        If CBool(.Rows(0)("Numero_Viviendas") Is DBNull.Value OrElse .Rows(0)("Numero_Viviendas") <> m_oFrm.textboxNumeroViviendas.DecimalNumber) OrElse .Rows(0)("Numero_Viviendas") Is DBNull.Value Then
                            .Rows(0)("Numero_Viviendas") = m_oFrm.textboxNumeroViviendas.DecimalNumber
                        End If

                    End If

                    If Not m_oFrm.textboxNumeroViviendasAfectadas.Text.Trim = "" Then
                        If CBool(.Rows(0)("Numero_Viviendas_Afectadas") Is DBNull.Value OrElse .Rows(0)("Numero_Viviendas_Afectadas") <> m_oFrm.textboxNumeroViviendasAfectadas.DecimalNumber) OrElse .Rows(0)("Numero_Viviendas_Afectadas") Is DBNull.Value Then
                            .Rows(0)("Numero_Viviendas_Afectadas") = m_oFrm.textboxNumeroViviendasAfectadas.DecimalNumber
                        End If

                    End If

                    ' Modified is reached only if at least one of the three cells above was
                    ' assigned.
                    If .Rows(0).RowState = DataRowState.Modified Then

                        oDatosTecnicos = New SolteVan.ComponentesDeServidor.RegistroDocumental.DatosTecnicos()
                        oDatosTecnicos.UpdateDocumentoDatosTecnicos(m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos"), EstadoDeUsuario.UsuarioConectado)
                        ' Marks the row Unchanged, so a second save with the same values finds no
                        ' modification and makes no server call.
                        m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos").AcceptChanges()
                    End If
                Else

                    'Comprobar si hay que hacer un insert o un update
                    oRowNew = .NewRow
                    ' The row is keyed by the expediente and document identifiers. These are
                    ' filled even when no data field is, but such a row is never added.
                    oRowNew("Id_Expediente") = m_iIdExpediente
                    oRowNew("Id_Documento") = m_iIdDocumento
                    ' bInsertar becomes True if any one of the three fields has text. With all
                    ' three empty, nothing is inserted and m_bHayDatosTecnicos stays False.
                    If Not m_oFrm.TextBoxPem.Text.Trim = "" Then
                        oRowNew("PEM") = m_oFrm.TextBoxPem.DecimalNumber
                        bInsertar = True
                    Else
                        oRowNew("PEM") = System.DBNull.Value
                    End If

                    If Not m_oFrm.textboxNumeroViviendas.Text.Trim = "" Then
                        ' Here the raw text is stored, where the PEM uses DecimalNumber.
                        oRowNew("Numero_Viviendas") = m_oFrm.textboxNumeroViviendas.Text
                        bInsertar = True
                    Else
                        oRowNew("Numero_Viviendas") = System.DBNull.Value
                    End If

                    If Not m_oFrm.textboxNumeroViviendasAfectadas.Text.Trim = "" Then
                        oRowNew("Numero_Viviendas_Afectadas") = m_oFrm.textboxNumeroViviendasAfectadas.Text
                        bInsertar = True
                    Else
                        oRowNew("Numero_Viviendas_Afectadas") = System.DBNull.Value

                    End If


                    If bInsertar Then
                        .Rows.Add(oRowNew)
                        oDatosTecnicos = New SolteVan.ComponentesDeServidor.RegistroDocumental.DatosTecnicos()
                        oDatosTecnicos.InsertDocumentoDatosTecnicos(m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos"), EstadoDeUsuario.UsuarioConectado)
                        m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos").AcceptChanges()
                        ' From now on, saves take the update path against the row that was just
                        ' added.
                        m_bHayDatosTecnicos = True
                    End If

                End If


            End With

        Catch oEx As Generic.Log.LogSavedException
            ' Undoes the edited or added row so the table matches the server state.
            m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos").RejectChanges()

            ' Already logged, so it is rethrown unchanged rather than wrapped again.
            Throw oEx
        Catch ex As Exception
            ' Unexpected errors are logged once here and replaced by a LogSavedException. That
            ' tells every caller up the chain the error is already recorded.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos").RejectChanges()
            Throw New Generic.Log.LogSavedException
        Finally
            ' The server component is created per save and never reused.
            oDatosTecnicos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False as soon as one of Numero_Viviendas, PEM or Numero_Viviendas_Afectadas is empty
    ''' while its CurrentEditionMode is 0. It shows no message and sets no focus; the caller does
    ''' both.
    ''' </summary>
    Private Function ComprobarCamposObligatoriosPEMNumeroViviendas() As Boolean
        Dim bRes As Boolean

        Try
            bRes = True
            If m_oFrm.textboxNumeroViviendas.CurrentEditionMode = 0 And m_oFrm.textboxNumeroViviendas.Text.Trim = "" Then
                bRes = False
            ElseIf m_oFrm.TextBoxPem.CurrentEditionMode = 0 And m_oFrm.TextBoxPem.Text.Trim = "" Then
                bRes = False
            ElseIf m_oFrm.textboxNumeroViviendasAfectadas.CurrentEditionMode = 0 And m_oFrm.textboxNumeroViviendasAfectadas.Text.Trim = "" Then
                bRes = False
            End If

            Return bRes
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function
#End Region

#End Region

#Region "Métodos para el control de los datos del formulario"

#Region "Baremación"


    ''' <summary>
    ''' Loads the phases grid and the budget and fee textboxes from their tables. Each group is
    ''' cleared when its flag says no row exists.
    ''' </summary>
    Private Sub RellenarControlesBaremacion()

        Try
            ' The copy is taken before the grid is filled, giving m_dTableResultadoFases its own
            ' rows independent of the table the grid is bound from.
            m_dTableResultadoFases = m_dSetDatosTecnicos.Tables("Baremacion_Fases").Copy

            RellenarGridFases(m_dSetDatosTecnicos.Tables("Baremacion_Fases"))

            ' Layout is suspended while many controls change, then resumed once at the end.
            m_oFrm.SuspendLayout()

            With m_dSetDatosTecnicos
                If m_bHayPresupuestos Then
                    ' Null cells go through IsNull with a fallback of 0, so a missing value shows
                    ' as 0 rather than an empty box.
                    m_oFrm.textboxPmbActual.DecimalNumber = IsNull(.Tables("BAREMACION_PRESUPUESTOS").Rows(0)("PMb"), 0)
                    m_oFrm.textBoxPmbAplicacion.DecimalNumber = IsNull(.Tables("BAREMACION_PRESUPUESTOS").Rows(0)("PMb_Aplicacion"), 0)
                    m_oFrm.textBoxPmbEntrada.DecimalNumber = IsNull(.Tables("BAREMACION_PRESUPUESTOS").Rows(0)("PMb_Entrada"), 0)

                    m_oFrm.textboxCa.DecimalNumber = IsNull(.Tables("BAREMACION_PRESUPUESTOS").Rows(0)("Ca"), 0)
                    m_oFrm.textboxCaAnual.DecimalNumber = IsNull(.Tables("BAREMACION_PRESUPUESTOS").Rows(0)("Ca_Anual"), 0)

                Else
                    ' In this branch the Ca and Ca_Anual textboxes are not cleared and keep
                    ' whatever they already showed.
                    m_oFrm.textboxPmbActual.Text = ""
                    m_oFrm.textBoxPmbAplicacion.Text = ""
                    m_oFrm.textBoxPmbEntrada.Text = ""
                End If

                If m_bHayHonorarios Then
                    m_oFrm.textboxHonorariosFinales.DecimalNumber = IsNull(.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Finales"), 0)
                    m_oFrm.textboxHonorariosReales.DecimalNumber = IsNull(.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Reales"), 0)
                    m_oFrm.textboxHonorariosRec.DecimalNumber = IsNull(.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Referencia"), 0)
                    m_oFrm.comboMotivo.SelectedValue = IsNull(.Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo"), 0)
                Else
                    m_oFrm.textboxHonorariosFinales.Text = ""
                    m_oFrm.textboxHonorariosReales.Text = ""
                    m_oFrm.textboxHonorariosRec.Text = ""
                    ' An index of -1 leaves the combo with no reason selected.
                    m_oFrm.comboMotivo.SelectedIndex = -1
                End If


            End With

            m_oFrm.ResumeLayout()

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the picture on the economic-data and visado menu items to match the two
    ''' document flags.
    ''' </summary>
    Private Sub ComprobarMenuDatosEconomicosVisado()

        Try

            ' The economic-data and visado icons are updated only when TORNERA is false.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                If m_bDocumentoDatosEconomicos Then
                    m_oFrm.m_oWCMDatosEconomicos.PictureVisible = True

                    ' Refresh repaints the item immediately, so the icon change is visible without
                    ' waiting for the next paint.
                    m_oFrm.m_oWCMDatosEconomicos.Refresh()
                Else
                    m_oFrm.m_oWCMDatosEconomicos.PictureVisible = False

                    m_oFrm.m_oWCMDatosEconomicos.Refresh()
                End If

                If m_bDocumentoVisado Then
                    m_oFrm.m_oWCMVisar.PictureVisible = True
                    m_oFrm.m_oWCMVisar.Refresh()
                Else
                    m_oFrm.m_oWCMVisar.PictureVisible = False
                    m_oFrm.m_oWCMVisar.Refresh()
                End If
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first column of the first row of Baremacion_Confirmacion. A value of 0 means not
    ''' confirmed, and any other value means confirmed. The display and m_bBaremacionConfirmada are
    ''' kept in step.
    ''' </summary>
    Private Sub ComprobarConfirmacionBaremacion()
        Try
            ' With no rows, both the display and m_bBaremacionConfirmada keep their previous
            ' state.
            If m_dSetDatosTecnicos.Tables("Baremacion_Confirmacion").Rows.Count > 0 Then
                If m_dSetDatosTecnicos.Tables("Baremacion_Confirmacion").Rows(0).Item(0) = 0 Then
                    MostrarConfirmacionBaremacion(False)
                    m_bBaremacionConfirmada = False
                Else
                    MostrarConfirmacionBaremacion(True)
                    m_bBaremacionConfirmada = True
                End If
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


#End Region

#Region "Datos Técnicos"

    ' Funciones que me realizan los cálculos que se muestran en el form y que no se guardan. Solo son datos informativos.

    Private Function CalcularPmb() As Double
        Dim Pem As Double
        Dim PorcenIVA As Double

        Try

            ' The value is taken from textboxPc, despite the variable name.
            Pem = m_oFrm.textboxPc.DecimalNumber

            ' Primero calculamos el porcentaje de IVA
            If m_oFrm.checkboxVivSocial.Checked Then
                ' With social housing ticked but neither radio selected, PorcenIVA stays 0 and
                ' only the administrative percentage is removed.
                If m_oFrm.radio4.Checked Then
                    PorcenIVA = 4
                ElseIf m_oFrm.radio7.Checked Then
                    PorcenIVA = 7
                End If
            Else
                PorcenIVA = PORCEN_IVA
            End If

            Dim PorcenExpedienteAdmin As Double

            ' Luego el porcentaje del expediente administrativo
            If m_oFrm.checkBoxAdmin.Checked Then
                PorcenExpedienteAdmin = PORCEN_EXPEDIENTE_ADMIN
            Else
                PorcenExpedienteAdmin = PORCEN_EXPEDIENTE_NO_ADMIN
            End If

            ' Both percentages are removed from the amount by one divisor. For example, with an
            ' administrative percentage of 22 and IVA of 4, a Pc of 1260 gives 1260 / (1 + 0.22 +
            ' 0.04) = 1000.00.
            CalcularPmb = Math.Round(Pem / (1 + (PorcenExpedienteAdmin / 100) + (PorcenIVA / 100)), 2)

            ' Si la baremación es Pem / Hc cogemos la Pmb (el Pem actual) y le multiplicamos el factor
            If m_iTipo = FormObraOficialAportacionesCode.iTiposBaremacion.PcHr Then
                ' Rounded a second time after the factor, so the result always has at most two
                ' decimals.
                CalcularPmb = Math.Round(CalcularPmb * m_dFactorBaremoObraOficialPcHc, 2)
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns Hb with the fixed IVA removed. For example, an Hb of 116 gives 116 / 1.16 = 100.
    ''' Unlike CalcularPmb, the quotient is not rounded.
    ''' </summary>
    Private Function CalcularHr() As Double
        Dim Hb As Double
        Dim PorcenIVA As Double

        Try
            Hb = m_oFrm.textboxHb.DecimalNumber()

            ' Primero calculamos el porcentaje de IVA
            ' OBRA OFICIAL: El contrato de obra oficial tiene un 16% de IVA fijo. Eliinamos la posibilidad de escoger cualquier porcentaje.
            PorcenIVA = PORCEN_IVA
            CalcularHr = Hb / 1.16
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Recomputes Pmb only when textboxPc has text. Otherwise textboxPmb keeps its previous value.
    ''' </summary>
    Friend Sub MuestraPmb()
        Try
            If Not (m_oFrm.textboxPc.Text = "") Then
                ' The Double is converted implicitly to text, without the two-decimal formatting a
                ' DecimalNumber assignment would give.
                m_oFrm.textboxPmb.Text = CalcularPmb()
                m_oFrm.textboxPmb.Refresh()
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as MuestraPmb, keyed on textboxHb. Empty input leaves textboxhr untouched.
    ''' </summary>
    Friend Sub MuestraHr()
        Try
            If Not (m_oFrm.textboxHb.Text = "") Then
                m_oFrm.textboxhr.Text = CalcularHr()
                m_oFrm.textboxhr.Refresh()
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' CheckedChanged fires on both the radio being cleared and the one being set. The Checked test
    ''' ensures only the newly selected radio changes m_iTipo.
    ''' </summary>
    Friend Sub radioHr_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' The form-load and m_bLanzarEventos flags stop programmatic radio changes from
            ' resetting the controls while the form is being filled.
            If m_oFrm.m_bFormLoad And m_oFrm.radioA.Checked And m_bLanzarEventos Then
                m_iTipo = iTiposBaremacion.Hr
                InicializarControlesSegunTipoBaremacion()
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' radioB maps to the Pc type, matching the mapping used when loading from Id_Tipo.
    ''' </summary>
    Friend Sub radioPc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If m_oFrm.m_bFormLoad And m_oFrm.radioB.Checked And m_bLanzarEventos Then
                m_iTipo = iTiposBaremacion.Pc
                InicializarControlesSegunTipoBaremacion()
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' radioC selects PcHr, the only type for which CalcularPmb applies the factor.
    ''' </summary>
    Friend Sub radioC_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If m_oFrm.m_bFormLoad And m_oFrm.radioC.Checked And m_bLanzarEventos Then
                m_iTipo = iTiposBaremacion.PcHr
                InicializarControlesSegunTipoBaremacion()
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads the Obra Oficial technical data from row 0 of its table when the flag is set.
    ''' Otherwise it applies defaults.
    ''' </summary>
    Private Sub RellenarDatosTecnicosObraOficialDocumento()
        Dim dTable As DataTable

        Try
            If m_bHayDatosTecnicosObraOficial Then

                dTable = m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL)

                ' An Id_Tipo outside the three known types leaves the radios as they were.
                Select Case dTable.Rows(0).Item("Id_Tipo")
                    Case FormObraOficialAportacionesCode.iTiposBaremacion.Hr
                        m_oFrm.radioA.Checked = True
                    Case FormObraOficialAportacionesCode.iTiposBaremacion.Pc
                        m_oFrm.radioB.Checked = True
                    Case FormObraOficialAportacionesCode.iTiposBaremacion.PcHr
                        m_oFrm.radioC.Checked = True
                End Select

                ' A null Hb clears the text and also zeroes DecimalNumber, so later calculations
                ' read 0.
                If dTable.Rows(0).Item("Hb") Is DBNull.Value Then
                    m_oFrm.textboxHb.Text = ""
                    m_oFrm.textboxHb.DecimalNumber = 0
                Else
                    m_oFrm.textboxHb.DecimalNumber = IsNull(dTable.Rows(0).Item("Hb"), "")
                End If


                If dTable.Rows(0).Item("Pc") Is DBNull.Value Then
                    m_oFrm.textboxPc.Text = ""
                    m_oFrm.textboxPc.DecimalNumber = 0
                Else
                    m_oFrm.textboxPc.DecimalNumber = IsNull(dTable.Rows(0).Item("Pc"), "")
                End If


                ' Baremación
                If Not dTable.Rows(0).Item("Vivienda_Social") Is DBNull.Value Then
                    ' Any nonzero stored value ticks the box, and 0 clears it.
                    m_oFrm.checkboxVivSocial.Checked = IIf(dTable.Rows(0).Item("Vivienda_Social") = 0, 0, 1)
                Else
                    m_oFrm.checkboxVivSocial.Checked = False
                End If

                If Not dTable.Rows(0).Item("Expediente_Admin") Is DBNull.Value Then
                    m_oFrm.checkBoxAdmin.Checked = IIf(dTable.Rows(0).Item("Expediente_Admin") = 0, 0, 1)
                Else
                    m_oFrm.checkBoxAdmin.Checked = False
                End If

                If Not dTable.Rows(0).Item("Porcen_Vivienda_Social") Is DBNull.Value Then
                    ' Only exact values of 4 and 7 select a radio. Any other stored percentage
                    ' leaves both radios unchecked.
                    m_oFrm.radio4.Checked = IIf(dTable.Rows(0).Item("Porcen_Vivienda_Social") = 4.0R, 1, 0)
                    m_oFrm.radio7.Checked = IIf(dTable.Rows(0).Item("Porcen_Vivienda_Social") = 7.0R, 1, 0)
                Else
                    m_oFrm.radio4.Checked = False
                    m_oFrm.radio7.Checked = False
                End If

                ' The date cell is assigned without a null check, unlike the other columns.
                m_oFrm.dtPickerFechaEntrada.Value = dTable.Rows(0).Item("FECHA")

                m_oFrm.textboxCa.Text = Math.Round(m_dCa, 2)
                m_oFrm.textboxCaAnual.Text = Math.Round(m_dCaAnual, 2)

                'Calculamos los campos automáticos para guardar su valor en el momento de grabar
                m_oFrm.textboxhr.DecimalNumber = CalcularHr()
                m_oFrm.textboxPmb.DecimalNumber = CalcularPmb()

                dTable = Nothing
            Else

                ' Baremación

                m_oFrm.radioA.Checked = True

                m_oFrm.textboxHb.Text = ""
                m_oFrm.textboxhr.Text = ""
                m_oFrm.textboxPc.Text = ""
                m_oFrm.textboxPmb.Text = ""

                m_oFrm.checkboxVivSocial.Checked = False
                m_oFrm.checkBoxAdmin.Checked = False
                m_oFrm.radio4.Checked = False
                m_oFrm.radio7.Checked = False

                ' Now includes the current time as well as the date.
                m_oFrm.dtPickerFechaEntrada.Value = Now

                m_oFrm.textboxCa.Text = Math.Round(m_dCa, 2)
                m_oFrm.textboxCaAnual.Text = Math.Round(m_dCaAnual, 2)

            End If

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#Region "Comprobaciones en Tab Datos Técnicos"

    ''' <summary>
    ''' ComprobarCamposObligatoriosDatosTecnicosObraOficial
    ''' </summary>
    ''' <returns>True si la comprobación ha ido bien</returns>
    Private Function ComprobarCamposObligatoriosDatosTecnicosObraOficial() As Boolean
        ' Starts from the PEM and housing check, then tests Pc, Hb and the cancellation reasons in
        ' that order. Only the first failing control among those three gets focus.
        Dim bRes As Boolean

        Try
            bRes = True
            'Comprobamos la viabilidad de grabar.            
            bRes = ComprobarCamposObligatoriosPEMNumeroViviendas()
            ' Pc and Hb are required only while visible, so the chosen baremación type decides
            ' which one is checked.
            If m_oFrm.textboxPc.Visible AndAlso m_oFrm.textboxPc.CurrentEditionMode = 0 AndAlso m_oFrm.textboxPc.Text.Trim = "" Then
                bRes = False

                m_oFrm.textboxPc.Focus()

            ElseIf m_oFrm.textboxHb.Visible AndAlso m_oFrm.textboxHb.CurrentEditionMode = 0 AndAlso m_oFrm.textboxHb.Text.Trim = "" Then
                bRes = False

                m_oFrm.textboxHb.Focus()

            ElseIf m_oFrm.checkboxAnulado.Checked AndAlso m_oFrm.textboxRazones.Text.Trim = "" Then
                bRes = False

                m_oFrm.textboxRazones.Focus()

            End If

            ' One generic message covers every failure. If only the PEM and housing check failed,
            ' no control is focused.
            If bRes = False Then
                WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextFaltanDatos"))
            End If

            Return bRes
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function


#End Region

#End Region

End Class
