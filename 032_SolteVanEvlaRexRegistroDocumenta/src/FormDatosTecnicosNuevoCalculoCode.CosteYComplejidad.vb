' Handles the surfaces, housing check, menu enabling and fee calculation for a technical-data
' form. CalculaComplejidad copies the form's checkboxes, checked lists and surface rows into the
' shared m_oCalculoComplejidad object, runs its calculation, and returns complexity and price;
' CalculaCoste then turns a complexity into a cost using document, format and multiplier tables.
' CalculaSuperficie sums the surfaces grid and also refreshes m_dSuperficieTotalVivienda, which
' ControlHeuristicoViviendas reads right after calling it. Every method follows one error pattern:
' a LogSavedException is rethrown unchanged, and any other exception is logged remotely and
' replaced by a new LogSavedException, so an error is logged only where it is first caught.
#Region "Imports"

Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Resources
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex
Imports Gui.Forms
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.Entidades
Imports Gui.FormsC
Imports SolteVan.EvlaRex.Arquitectos
Imports System.Collections.Generic
#End Region

Partial Public Class FormDatosTecnicosNuevoCalculoCode

#Region "Declaraciones"


    'Tablas del dataset con los objetos del documento.

    'Constantes del control heuristico

#End Region

#Region "Funciones"

    Private Sub MostrarOcultarColumnaGridEsSupNoRequiereRevNormativa()
        Try
            ' Column 13 of the surfaces grid holds the per-row flag for surfaces that need no code
            ' review, so it is shown only while the form-level checkbox is ticked.
            If Me.m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Checked Then
                Me.m_oFrm.GridSuperficies.SetColHidden(13, 13, False)
            Else
                Me.m_oFrm.GridSuperficies.SetColHidden(13, 13, True)
                ' Rows are reset only when the surfaces edit menu is disabled and the complexity
                ' group is in edit mode; since this is the unchecked branch, every live row gets
                ' 0. Both operands of And are always evaluated.
                If Not Me.m_oFrm.m_oWCMEditarSuperficies.Enabled And Me.m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then
                    For Each oRow As DataRow In Me.m_dtDatosTecnicosAdaptado.Rows
                        ' Deleted rows are skipped because reading a field of a deleted DataRow
                        ' throws.
                        If Not oRow.RowState = DataRowState.Deleted Then
                            If Me.m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Checked Then
                                oRow("Es_Sup_No_Requiere_Rev_Normativa") = 1
                            Else
                                oRow("Es_Sup_No_Requiere_Rev_Normativa") = 0
                            End If
                        End If
                    Next
                End If
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the total surface of the grid and, as a side effect, sets m_dSuperficieTotalVivienda
    ''' to the part of that total that belongs to housing uses.
    ''' </summary>
    Private Function CalculaSuperficie() As Double
        Try
            CalculaSuperficie = 0
            Dim dCount As Double
            Dim iMultiplicador As Integer

            Dim iFila As Integer
            Dim iColumna As Integer

            ' Reset first so repeated calls do not add onto an earlier total.
            m_dSuperficieTotalVivienda = 0

            With Me.m_oFrm.GridSuperficies

                For iFila = 0 To .Binder.RecordCount - 1
                    ' Only rows whose grid column 5 is null are summed; rows with a value there
                    ' add nothing.
                    If .Item(iFila + 1, 5).CellValue Is DBNull.Value Then
                        'Cantidad

                        For iColumna = 14 To CInt(.Binder.DataSource.columns.count - 1)

                            dCount = 0

                            ' A null cell counts as 0. Data column iColumna sits at grid column
                            ' iColumna + 1, so the loop reads grid columns 15 onward, one per use.
                            If .Item(iFila + 1, iColumna + 1).CellValue Is DBNull.Value Then
                                dCount = 0
                            Else
                                dCount = CType(.Item(iFila + 1, iColumna + 1).CellValue, Double)
                            End If

                            ' Grid column 10 is the row multiplier; a null means 1. For example,
                            ' cells of 120 and 80 with multiplier 2 add 240 and 160, so 400 in
                            ' all.
                            If .Item(iFila + 1, 10).CellValue Is DBNull.Value Then
                                iMultiplicador = 1
                            Else
                                iMultiplicador = CType(.Item(iFila + 1, 10).CellValue, Integer)
                            End If
                            dCount = dCount * iMultiplicador

                            ' The header text is looked up in m_lUsos and the result is tested
                            ' against m_UsosVivienda; only matching columns feed the housing
                            ' total.
                            If m_UsosVivienda.Contains(CStr(m_lUsos(.Item(0, iColumna + 1).Text))) Then
                                m_dSuperficieTotalVivienda += dCount
                            End If
                            ' Assigning to the function name accumulates the return value, so
                            ' every counted cell is added whether or not it is housing.
                            CalculaSuperficie += dCount
                        Next
                    End If


                Next
            End With

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns False when the dwelling count is missing or zero, or when the user answers anything
    ''' but Yes to a warning; otherwise True. It focuses the offending textbox for the caller.
    ''' </summary>
    Private Function ControlHeuristicoViviendas() As Boolean

        Dim sIntervalos As String
        Dim sMargenesInferiores As String
        Dim sMargenesSuperiores As String
        Dim iViviendas As Integer
        Dim i As Integer
        Dim j As Integer
        Dim Superficie As Double

        Dim aIntervalos() As String
        Dim aMargenesSuperiores() As String
        Dim aMargenesInferiores() As String

        ' Defaults to True, so any path that raises no warning passes.
        ControlHeuristicoViviendas = True

        Try
            'Primero me aseguro que la superficie este actualizada.
            'llamando a la funcion que la calcula. En m_dSuperficieTotalVivienda queda grabado lo que 
            'valga la superficie de vivienda dentro de esta función.
            CalculaSuperficie()

            ' A housing surface with no dwelling count is rejected outright, with no question to
            ' the user.
            If Me.m_dSuperficieTotalVivienda > 0 AndAlso m_oFrm.txtNumeroViviendas.Text.Trim() = "" Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextComprobarNumeroViviendas"))
                m_oFrm.txtNumeroViviendas.Focus()
                m_oFrm.Refresh()
                ControlHeuristicoViviendas = False
            ElseIf Me.m_dSuperficieTotalVivienda > 0 AndAlso Me.m_oFrm.txtNumeroViviendas.DecimalNumber = 0 Then
                WinMsgForm.ShowError((Generic.Resources.ResourcesPool.GetString("TextComprobarNumeroViviendas")))
                m_oFrm.txtNumeroViviendas.Focus()
                m_oFrm.Refresh()
                ControlHeuristicoViviendas = False
            ElseIf Me.m_dSuperficieTotalVivienda > 0 Then
                If Me.m_oFrm.txtNumeroViviendas.Text.Trim() <> "" Then
                    ' CInt on the trimmed text; non-numeric text throws here and surfaces as a
                    ' logged LogSavedException.
                    iViviendas = CInt(Me.m_oFrm.txtNumeroViviendas.Text.Trim())

                    sIntervalos = ConfigurationSettings.AppSettings(KEY_VIVIENDAS_INTERVALOS)
                    sMargenesInferiores = ConfigurationSettings.AppSettings(KEY_MARGENES_INFERIORES)
                    sMargenesSuperiores = ConfigurationSettings.AppSettings(KEY_MARGENES_SUPERIORES)

                    ' The statistical check runs only if all three config lists are set and at
                    ' least one housing use is known; otherwise the method passes silently.
                    If sIntervalos <> "" And _
                       sMargenesInferiores <> "" And _
                       sMargenesSuperiores <> "" And _
                       m_UsosVivienda.Count > 0 Then

                        ' Superficie is the average housing surface per dwelling; with a zero
                        ' count it stays 0 and the margin test below is skipped.
                        If iViviendas <> 0 Then
                            Superficie = m_dSuperficieTotalVivienda / iViviendas
                        End If

                        aIntervalos = sIntervalos.Split(";"c)
                        ' Picks i as the interval that holds the count: (a[j], a[j+1]] for inner
                        ' bounds and above the last bound for the final one. With "0;10;50", 12
                        ' dwellings gives i = 1, 60 gives i = 2, and a count at or under the first
                        ' bound leaves i at 0.
                        For j = 0 To aIntervalos.Length - 1
                            If j < aIntervalos.Length - 1 Then
                                'Si el numero de viviendas se encuentra en el intervalo lo anoto.
                                If iViviendas > CDbl(aIntervalos(j)) And iViviendas <= CDbl(aIntervalos(j + 1)) Then
                                    i = j
                                End If
                            Else
                                If iViviendas > CDbl(aIntervalos(j)) Then
                                    i = j
                                End If
                            End If
                        Next

                        ' Both margin lists are read with the same index i, so each needs an entry
                        ' for every interval; a shorter list throws on indexing.
                        aMargenesSuperiores = sMargenesSuperiores.Split(";"c)
                        aMargenesInferiores = sMargenesInferiores.Split(";"c)

                        ' Warns when the average falls outside the interval's margins, e.g. 300 m²
                        ' over 2 dwellings gives 150, which exceeds an upper margin of 120. In
                        ' this branch the housing total is positive, so the final clause cannot
                        ' hold.
                        If (Superficie > 0 AndAlso (Superficie < CDbl(aMargenesInferiores(i)) Or _
                            Superficie > CDbl(aMargenesSuperiores(i)))) Or _
                            (iViviendas = 0 And m_dSuperficieTotalVivienda > 0) Or _
                            (iViviendas > 0 And m_dSuperficieTotalVivienda = 0) Then

                            ' Any answer other than Yes fails the check.
                            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageControlEstadisticoM2Viviendas"), _
                                MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                                ControlHeuristicoViviendas = False
                            Else
                                m_oFrm.Refresh()
                                ' At or above a configured dwelling count, the same question is
                                ' asked a second time, and a No there also fails.
                                If iViviendas >= CDbl(ConfigurationSettings.AppSettings(KEY_VIVIENDAS_MINIMAS_AVISO_ADICIONAL)) Then
                                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageControlEstadisticoM2Viviendas"), _
                                    MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                                        ControlHeuristicoViviendas = False
                                    End If
                                End If
                            End If
                            m_oFrm.Refresh()
                        End If
                    End If
                End If
            End If


            ' The affected-dwellings question is asked only if the check still passes, the field
            ' is filled in and its value reaches the configured threshold.
            If ControlHeuristicoViviendas AndAlso Me.m_oFrm.txtNumeroViviendasAfectadas.Text <> "" AndAlso _
                Me.m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber >= CDbl(ConfigurationSettings.AppSettings(KEY_VIVIENDASAFECTADAS_MINIMAS_AVISO_ADICIONAL)) Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageControlEstadisticoM2ViviendasAfectadas"), _
                    MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                    m_oFrm.txtNumeroViviendasAfectadas.Focus()
                    ControlHeuristicoViviendas = False
                End If
                m_oFrm.Refresh()
            Else
                ' Reached whenever the condition above is false, including after an earlier
                ' failure, so focus moves to the dwelling count field.
                m_oFrm.txtNumeroViviendas.Focus()
            End If

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    'Estas funciones las que están respecto al estado del formulario y el seteo de los
    'controles antes de modificaciones
    Friend Sub HabilitacionForm()
        Dim bHabilitar As Boolean
        bHabilitar = True

        Try


            ' The TORNERA constant picks which of the two enabling rules below applies.
            Dim bEsEstudio As Boolean = SolteVan.ComponentesDeServidor.Constantes.TORNERA

            'Deshabilitamos todo si estatutaria menos envio ya hecho o baremación confirmada, 
            'no requiere control matiz estatutaria y envio ya hecho.
            If Not bEsEstudio Then
                ' A completed electronic submission locks all six calculation menu entries;
                ' otherwise edit mode is entered only when no scoring exists yet.
                If m_oFrm.EnvioCompleto = ComponentesDeServidor.RegistroDocumental.Constantes.TiposNumericosSINO.SI AndAlso _
                   m_oFrm.TipoFormato = ComponentesDeServidor.Constantes.TiposFormatos.Electronico Then
                    m_oFrm.m_oWCMEditarCalculo.Enabled = False
                    m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                    m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                    m_oFrm.m_oWCMAnadirUsos.Enabled = False
                    m_oFrm.m_oWCMImportar.Enabled = False
                    m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                Else
                    If Not m_bHayBaremacion Then
                        ModoEdicion()
                    End If
                End If
            Else
                ' bHabilitar is always True here, so this test holds whenever this branch is
                ' reached.
                If bEsEstudio = bHabilitar Then
                    ' An incomplete submission or a confirmed scoring disables surface editing,
                    ' deletion, import, save and add-uses; Or evaluates both operands.
                    If m_oFrm.EnvioCompleto = ComponentesDeServidor.RegistroDocumental.Constantes.TiposNumericosSINO.NO Or m_bBaremacionConfirmada Then
                        m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                        m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                        m_oFrm.m_oWCMImportar.Enabled = False
                        m_oFrm.buttonGuardar.Enabled = False
                        m_oFrm.m_oWCMAnadirUsos.Enabled = False
                    Else
                        If Not m_bHayBaremacion Then
                            ' With no scoring yet, the edit menu is set up through MenuEditar
                            ' instead of ModoEdicion.
                            MenuEditar()
                        End If
                    End If
                End If
            End If

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces DBNull.Value with the given string and returns any other value unchanged; Nothing
    ''' is not DBNull, so it is returned as is.
    ''' </summary>
    Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As Object
        Try
            If objeto Is System.DBNull.Value Then
                Return ValorSiEsNulo
            Else
                Return objeto
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

#End Region

#Region "Métodos Publicos"

    ''' <summary>
    ''' Turns a complexity into a cost using the document type's price coefficient and the current
    ''' format's relative price, both read from cached datasets.
    ''' </summary>
    Public Function CalculaCoste(ByVal dComplejidad As Double) As Double
        Dim dCoste As Double = 0R
        Dim dPrecio As Double = 0R
        Dim dMultiplicadorComplejidad As Double = 0R
        Dim dCoeficientePrecio As Double = 0R
        Dim dPrecioRelativoFormato As Double = 0R

        Try


            ' Reads the first row of the document-title table, so that table must hold at least
            ' one row.
            dCoeficientePrecio = CType(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Coeficiente_Precio"), Double)

            ' Takes the first format row whose Id_Formato equals the current format; if no row
            ' matches, indexing the empty result throws.
            dPrecioRelativoFormato = CType(m_dSetTipos.Tables(TABLA_TIPOS_FORMATOS).Select("TIPOS_Formatos.Id_Formato = " & CInt(m_iFormatoDocumento))(0)("Precio_Relativo_Formato"), Double)


            ' Fixed price ignores dComplejidad: Precio 200 × coefficient 1.5 × format 0.8 gives
            ' 240.
            If m_bPrecioFijo Then
                'En el caso de Precio Fijo no hay complejidad. El precio se coge de la tabla tipos documentos.
                dPrecio = CType(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Precio"), Double)
                dCoste = (dPrecio * dCoeficientePrecio * dPrecioRelativoFormato)
            Else
                dMultiplicadorComplejidad = CType(m_dSetDatosTecnicos.Tables("DocumentosTitulosMultiplicadorComplejidad").Rows(0)("Multiplicador_Complejidad"), Double)
                ' Otherwise multiplier 10 × coefficient 1.5 × format 0.8 × complexity 3 gives 36.
                dCoste = dMultiplicadorComplejidad * dCoeficientePrecio * dPrecioRelativoFormato * dComplejidad
            End If

            ' When the supervised-direction box is ticked and no calculation edit is in progress,
            ' the cost is forced to 0.
            If Me.m_oFrm.chkDireccionVisada.Checked = True And Not Me.m_bEditandoCalculo Then
                dCoste = 0
            End If

            Return dCoste

        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Calcula la complejidad de la baremación de un documento (Proyecto, Otros Entregables o Direcciones y dirección de obras.
    ''' </summary>
    ''' <returns>Un Dictionary con Complejidad y Precio calculado.</returns>
    ''' <remarks></remarks>
    Public Function CalculaComplejidad() As Dictionary(Of String, Double)

        Dim dTipoPlantas As DataTable
        Dim drTipoPlantas As DataRow
        Dim valoresCalculados As New Dictionary(Of String, Double)
        Dim i As Integer
        Dim numeroElementoSingular As Integer
        Dim numeroReformaParcial As Integer
        Dim numeroReformaParcialInstalaciones As Integer
        Dim dComplejidad As Double
        Dim dPrecio As Double


        Try


            ' The calculator is given its connection keys, then reset, then filled from the form;
            ' Calcula_Complejidad_Documento runs only after every input below is set.
            m_oCalculoComplejidad.DDBBTiposClaveConfigConexion = "DBCache"
            m_oCalculoComplejidad.DDBBTiposClaveConfigConexionSqlServer = "DBCache"
            m_oCalculoComplejidad.Reinicia_Parametros_Calculo()

            'CALCULOS COMPLEJIDAD.
            'A partir de aquí, rellenamos el objeto Calculo que calculará la Complejidad de la baremacion.

            'Tipo_Documento_Nuevo_Documento
            m_oCalculoComplejidad.Tipo_Documento_Nuevo_Documento = (CType(Me.m_oFrm.CheckBoxNuevoDocumento, System.Windows.Forms.CheckBox).Checked)
            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado = (CType(Me.m_oFrm.CheckBoxModificacions, System.Windows.Forms.CheckBox).Checked)

            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion = (CType(Me.m_oFrm.CheckBoxCambiosEdif, System.Windows.Forms.CheckBox).Checked)
            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado_No_Afectan_Edificacion = (CType(Me.m_oFrm.CheckBoxCambiosNonEdif, System.Windows.Forms.CheckBox).Checked)
            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales = (CType(Me.m_oFrm.rbtModificacionesSustanciales, System.Windows.Forms.RadioButton).Checked)
            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_No_Sustanciales = (CType(Me.m_oFrm.rbtModificacionesNoSustanciales, System.Windows.Forms.RadioButton).Checked)

            'Tipo_Documento_Modificaciones_Ya_Visado_Doc_Adicional
            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado_Doc_Adicional = (CType(Me.m_oFrm.CheckBoxAdicional, System.Windows.Forms.CheckBox).Checked)

            'DocumentacionParcialPreviamenteVisada
            'Tipo_Documento_Existe_Documentacion_Previamente_Visada
            m_oCalculoComplejidad.Tipo_Documento_Existe_Documentacion_Previamente_Visada = (Me.m_oFrm.checkedListDocumentacionVisada.CheckedItems.Count > 0)

            ' Each child table is cleared before refilling, because m_oCalculoComplejidad is a
            ' field reused across calls and old rows would otherwise remain.
            m_oCalculoComplejidad.dSetDatosCalculo.Tables("DocumentacionParcialPreviamenteVisada").Clear()
            For i = 0 To Me.m_oFrm.checkedListDocumentacionVisada.CheckedItems.Count - 1
                ' Checked items are indexed by column name, and only the id column is copied as
                ' the new row's single value.
                numeroReformaParcial = CType(Me.m_oFrm.checkedListDocumentacionVisada.CheckedItems(i)("Id_Documentacion_Parcial"), Integer)
                m_oCalculoComplejidad.dSetDatosCalculo.Tables("DocumentacionParcialPreviamenteVisada").Rows.Add(numeroReformaParcial)
            Next

            'ObraEdificacion
            'Tipo_Obra_Edificacion
            m_oCalculoComplejidad.Tipo_Obra_Edificacion = CType(Me.m_oFrm.chkEdificacion, System.Windows.Forms.CheckBox).Checked

            'Tipo_Obra_Edificacion_Obra_Nueva
            m_oCalculoComplejidad.Tipo_Obra_Edificacion_Obra_Nueva = CType(Me.m_oFrm.chkObraNueva, System.Windows.Forms.CheckBox).Checked

            'Tipo_Obra_Edificacion_Reforma_Completa
            m_oCalculoComplejidad.Tipo_Obra_Edificacion_Reforma_Completa = CType(Me.m_oFrm.chkReformaCompleta, System.Windows.Forms.CheckBox).Checked

            'Tipo_Obra_Edificacion_Reforma_Parcial
            m_oCalculoComplejidad.Tipo_Obra_Edificacion_Reforma_Parcial = CType(Me.m_oFrm.chkReformaParcial, System.Windows.Forms.CheckBox).Checked

            'Tipo_Obra_Edificacion_Demolicion_Parcial
            m_oCalculoComplejidad.Tipo_Obra_Edificacion_Demolicion_Parcial = CType(Me.m_oFrm.chkDemolicionParcial, System.Windows.Forms.CheckBox).Checked

            'Tipo_Obra_Edificacion_Cambio_Uso
            m_oCalculoComplejidad.Tipo_Obra_Edificacion_Cambio_Uso = CType(Me.m_oFrm.chkCambioUso, System.Windows.Forms.CheckBox).Checked

            'Tipo_Obra_Existen_Superficies_Sin_Revision_Normativa
            m_oCalculoComplejidad.Tipo_Obra_Existen_Superficies_Sin_Revision_Normativa = CType(Me.m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa, System.Windows.Forms.CheckBox).Checked

            'ObraNumeroDeViviendasUnifamiliares
            'Tipo_Obra_NumeroDeViviendasUnifamiliares
            If (Me.m_oFrm.txtNumeroViviendas.Text = "") OrElse (Me.m_oFrm.txtNumeroViviendas.Text = "0") Then
                m_oCalculoComplejidad.Tipo_Obra_NumeroDeViviendasUnifamiliares = 1
            Else
                m_oCalculoComplejidad.Tipo_Obra_NumeroDeViviendasUnifamiliares = CInt(Me.m_oFrm.txtNumeroViviendas.Text)
            End If

            'ObraElementosSingulares
            'Tipo_Obra_ElementosSingulares
            m_oCalculoComplejidad.Tipo_Obra_ElementosSingulares = CType(Me.m_oFrm.chkElementosSingulares, System.Windows.Forms.CheckBox).Checked
            m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Clear()
            For i = 0 To Me.m_oFrm.CheckedListElementosSingulares.CheckedItems.Count - 1
                numeroElementoSingular = CType(Me.m_oFrm.CheckedListElementosSingulares.CheckedItems(i)("Id_Elemento_Singular"), Integer)
                m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Rows.Add(numeroElementoSingular)
            Next

            'ObraReformasParciales
            m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Clear()
            For i = 0 To Me.m_oFrm.checkedListReformasParciales.CheckedItems.Count - 1
                numeroReformaParcial = CType(Me.m_oFrm.checkedListReformasParciales.CheckedItems(i)("Id_Reforma_Parcial"), Integer)
                m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Rows.Add(numeroReformaParcial)
            Next

            'ObraReformasParcialesInstalaciones
            m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Clear()
            For i = 0 To Me.m_oFrm.CheckedListTiposInstalaciones.CheckedItems.Count - 1
                numeroReformaParcialInstalaciones = CType(Me.m_oFrm.CheckedListTiposInstalaciones.CheckedItems(i)("Id_Reforma_Parcial_Instalacion"), Integer)
                m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Rows.Add(numeroReformaParcialInstalaciones)
            Next

            ' Tells the calculator which document type is being scored.
            m_oCalculoComplejidad.Identificador_Documento = m_iIdTipoDocumentoTitulo

            dTipoPlantas = Me.GetDataTableSuperficiesParaCalculo()

            ' If GetDataTableSuperficiesParaCalculo returns Nothing, Superficies stays empty after
            ' this clear.
            m_oCalculoComplejidad.dSetDatosCalculo.Tables("Superficies").Clear()

            'Recorremos los datos tecnicos introducidos por el usuario y los pasamos al objeto encargado de los cálculos.
            If dTipoPlantas IsNot Nothing AndAlso dTipoPlantas IsNot Nothing Then
                For Each drTipoPlantas In dTipoPlantas.Rows
                    ' Values are added by position, so their order must match the column order of
                    ' the calculator's Superficies table.
                    m_oCalculoComplejidad.dSetDatosCalculo.Tables("Superficies").Rows.Add( _
                        drTipoPlantas("Id_Tipo_Planta"), _
                        drTipoPlantas("Nivel"), _
                        drTipoPlantas("Es_reforma"), _
                        drTipoPlantas("Es_sup_no_requiere_rev_normativa"), _
                        drTipoPlantas("Numero_Plantas"), _
                        drTipoPlantas("Id_Uso"), _
                        drTipoPlantas("Superficie"))
                Next
            End If

            'Y por último, calculamos...
            m_oCalculoComplejidad.Calcula_Complejidad_Documento()

            'Mostramos la información calculada.
            dComplejidad = m_oCalculoComplejidad.Complejidad
            dPrecio = m_oCalculoComplejidad.Precio

            ' Callers read the results under the keys "Complejidad" and "Precio".
            valoresCalculados.Add("Complejidad", dComplejidad)
            valoresCalculados.Add("Precio", dPrecio)

            ' Also refreshes the surface textbox; calling CalculaSuperficie here recomputes
            ' m_dSuperficieTotalVivienda as well.
            Me.m_oFrm.txtSuperficie.DecimalNumber = Me.CalculaSuperficie


            Return valoresCalculados
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function


#End Region

End Class
