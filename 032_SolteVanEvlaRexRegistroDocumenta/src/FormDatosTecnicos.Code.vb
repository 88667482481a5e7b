' Partial form logic for a technical-data screen. It totals built surface from the surfaces grid,
' checks the dwelling count against that surface, and enables or disables the editing menu
' actions. It also feeds form state into a complexity calculator to get complexity, price and unit
' cost. CalculaSuperficie also stores the dwelling-use surface in m_dSuperficieTotalVivienda,
' which ControlHeuristicoViviendas reads right after calling it. Every method uses the same error
' pattern: an already logged LogSavedException is rethrown untouched, and any other exception is
' logged remotely and replaced by a new LogSavedException, so each error is logged once on its way
' up.
Option Strict Off

Imports System.Configuration
Imports Generic
Imports SolteVan.EvlaRex.GestionEconomica
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class FormDatosTecnicosCode

#Region "  Constantes  "

    ' Nombres de tablas

#End Region

    ''' <summary>
    ''' Shows grid column 13 while the "no normative review" checkbox is ticked and hides it
    ''' otherwise. When the box is unticked, the edit-surfaces menu is disabled and the complexity
    ''' group is in Edit mode, it also rewrites the Es_Sup_No_Requiere_Rev_Normativa flag on the
    ''' adapted data table. The rewrite runs only inside the unticked branch, so each row it touches
    ''' gets 0.
    ''' </summary>
    Private Sub MostrarOcultarColumnaGridEsSupNoRequiereRevNormativa()
        Try
            If m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Checked Then
                ' Passing 13 as both the start and end index makes SetColHidden act on that single
                ' column only.
                m_oFrm.GridSuperficies.SetColHidden(13, 13, False)
            Else
                m_oFrm.GridSuperficies.SetColHidden(13, 13, True)

                'Queremos indicar que si ya esta la superficie introducida y se desmarca el campo de marcar las superficies no requieren revision normativa que todas las superficies
                'sin baremar y no sin baremar pasen a no ser cero. De este sera necesario modificarla en el servidor.
                If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then
                    Dim row As DataRow

                    ' Deleted rows must be skipped because reading or writing a field of a deleted
                    ' DataRow throws in ADO.NET.
                    For Each row In m_dtDatosTecnicosAdaptado.Rows
                        'Al añadir una superficie nunca se añade una con estado eliminado
                        If Not row.RowState = DataRowState.Deleted Then
                            If m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Checked Then
                                row("Es_Sup_No_Requiere_Rev_Normativa") = 1
                            Else
                                row("Es_Sup_No_Requiere_Rev_Normativa") = 0
                            End If
                        End If
                    Next

                End If
            End If

        Catch ex As Log.LogSavedException
            ' The exception has already been logged further down, so it is passed on without being
            ' logged again.
            Throw ex
        Catch ex As Exception
            ' Any other failure is logged remotely once, then replaced by the marker exception so
            ' that callers up the chain skip logging it.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the total surface of grid rows whose column 5 is null (surfaces not yet scored).
    ''' Each use column from data-source index 14 onward is multiplied by the row's floor count in
    ''' column 10, which defaults to 1 when null. For example, 120 in a use column with 3 floors
    ''' adds 360. The part that belongs to dwelling uses is also accumulated into
    ''' m_dSuperficieTotalVivienda.
    ''' </summary>
    Private Function CalculaSuperficie() As Double
        Try
            Dim oDataGrid As Gui.Forms.WinDataGrid
            Dim iPlantas As Integer
            Dim dSuperficie As Double
            Dim dSuperficieTotal As Double
            Dim i As Integer
            Dim j As Integer

            dSuperficieTotal = 0
            ' The dwelling total is a field, so it is reset here; otherwise repeated calls would
            ' keep adding to it.
            m_dSuperficieTotalVivienda = 0

            oDataGrid = m_oFrm.GridSuperficies
            ' Grid coordinates are shifted by one because row 0 and column 0 of the bound grid are
            ' headers. Data row i is grid row i+1, and data column j is grid column j+1.
            For i = 0 To oDataGrid.Binder.RecordCount - 1
                'Condicion para superficies sin baremar
                If oDataGrid(i + 1, 5).CellValue Is System.DBNull.Value Then
                    For j = 14 To oDataGrid.Binder.DataSource.columns.count - 1
                        dSuperficie = 0
                        If oDataGrid(i + 1, j + 1).CellValue Is System.DBNull.Value Then
                            dSuperficie = 0
                        Else
                            dSuperficie = CType(oDataGrid(i + 1, j + 1).CellValue, Double)
                        End If

                        If oDataGrid(i + 1, 10).CellValue Is System.DBNull.Value Then
                            iPlantas = 1
                        Else
                            iPlantas = CType(oDataGrid(i + 1, 10).CellValue, Integer)
                        End If

                        dSuperficie = dSuperficie * iPlantas
                        ' The column header text is looked up in m_lUsos. The result, as a string,
                        ' decides whether this use counts as housing.
                        If m_UsosVivienda.Contains(CStr(m_lUsos.Item(CStr(oDataGrid(0, j + 1).Text)))) Then
                            m_dSuperficieTotalVivienda += dSuperficie
                        End If

                        dSuperficieTotal += dSuperficie
                    Next

                End If
            Next

            Return dSuperficieTotal
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns False when the user must correct the dwelling data or declines a statistical
    ''' warning, and True otherwise. It recalculates surfaces first so that
    ''' m_dSuperficieTotalVivienda is current.
    ''' </summary>
    Private Function ControlHeuristicoViviendas() As Boolean
        Try
            ControlHeuristicoViviendas = True
            Dim iNumeroDeViviendas As Integer
            Dim sIntervalos As String
            Dim sMargenesInferiores As String
            Dim sMargenesSuperiores As String
            Dim IntervaloEncontrado As Integer
            Dim mSuperficie As Double
            Dim i As Integer

            ' Calculo de la superficie
            CalculaSuperficie()

            ' When there is dwelling surface, an empty or zero dwelling count is a hard error:
            ' focus moves to the field and the check fails without asking anything.
            If m_dSuperficieTotalVivienda > 0 AndAlso m_oFrm.txtNumeroViviendas.Text.Trim = "" Then
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextComprobarNumeroViviendas"))
                m_oFrm.txtNumeroViviendas.Focus()
                m_oFrm.Refresh()
                ControlHeuristicoViviendas = False
            ElseIf m_dSuperficieTotalVivienda > 0 AndAlso m_oFrm.txtNumeroViviendas.DecimalNumber = 0 Then
                Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextComprobarNumeroViviendas"))
                m_oFrm.txtNumeroViviendas.Focus()
                m_oFrm.Refresh()
                ControlHeuristicoViviendas = False
            ElseIf m_dSuperficieTotalVivienda > 0 Then
                If m_oFrm.txtNumeroViviendas.Text.Trim <> "" Then
                    iNumeroDeViviendas = CType(m_oFrm.txtNumeroViviendas.Text.Trim, Integer)
                    sIntervalos = ConfigurationSettings.AppSettings(KEY_VIVIENDAS_INTERVALOS)
                    sMargenesInferiores = ConfigurationSettings.AppSettings(KEY_MARGENES_INFERIORES)
                    sMargenesSuperiores = ConfigurationSettings.AppSettings(KEY_MARGENES_SUPERIORES)
                    ' The range check runs only when all three configuration lists are present and
                    ' at least one dwelling use is defined; otherwise this branch adds no warning.
                    If sIntervalos <> "" And sMargenesInferiores <> "" And sMargenesSuperiores <> "" And m_UsosVivienda.Count > 0 Then
                        If Not iNumeroDeViviendas = 0 Then
                            ' Average surface per dwelling, for example 500 m² over 2 dwellings
                            ' gives 250. The guard leaves it at 0 when the count is zero.
                            mSuperficie = m_dSuperficieTotalVivienda / iNumeroDeViviendas
                        End If

                        Dim aIntervalos() As String
                        ' The intervals setting is a ";"-separated list of ascending thresholds. A
                        ' count belongs to interval i when it is above threshold i and at most
                        ' threshold i+1, and the last interval is open-ended. With "0;5;20", 8
                        ' dwellings gives index 1 and 25 gives index 2. A count not above the
                        ' first threshold leaves the index at 0.
                        aIntervalos = sIntervalos.Split(";")
                        For i = 0 To aIntervalos.Length - 1
                            If i < aIntervalos.Length - 1 Then
                                If iNumeroDeViviendas > CType(aIntervalos(i), Double) And iNumeroDeViviendas <= CType(aIntervalos(i + 1), Double) Then
                                    IntervaloEncontrado = i
                                End If
                            Else
                                If iNumeroDeViviendas > CType(aIntervalos(i), Double) Then
                                    IntervaloEncontrado = i
                                End If
                            End If

                        Next
                        ' The margin lists are indexed by the interval index found above, so each
                        ' needs an entry for every interval that can be reached.
                        Dim aMargenesSuperiores() As String = sMargenesSuperiores.Split(";")
                        Dim aMargenesInferiores() As String = sMargenesInferiores.Split(";")

                        ' Warns when the average surface falls outside the lower and upper margins
                        ' of its interval, or when exactly one of dwelling count and dwelling
                        ' surface is zero. With margins 40 and 200, an average of 250 triggers the
                        ' question.
                        If ((mSuperficie > 0 AndAlso (mSuperficie < CType(aMargenesInferiores(IntervaloEncontrado), Double) _
                        Or mSuperficie > CType(aMargenesSuperiores(IntervaloEncontrado), Double))) Or (iNumeroDeViviendas = 0 And m_dSuperficieTotalVivienda > 0) Or _
                         (iNumeroDeViviendas > 0 And m_dSuperficieTotalVivienda = 0)) Then
                            ' Answering No makes the check fail. Answering Yes lets it pass unless
                            ' the extra warning below applies.
                            If Not Gui.Forms.WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageControlEstadisticoM2Viviendas"), _
  MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                ControlHeuristicoViviendas = False
                            Else
                                ' ** 20060228. Aviso adicional viviendas "muy" pequeñas. **
                                m_oFrm.Refresh()

                                ' For counts at or above the configured minimum, the same question
                                ' is asked a second time, and a No there also fails the check.
                                If iNumeroDeViviendas >= CType(ConfigurationSettings.AppSettings(KEY_VIVIENDAS_MINIMAS_AVISO_ADICIONAL), Double) Then

                                    If Not Gui.Forms.WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageControlEstadisticoM2Viviendas"), _
                                       MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                        ControlHeuristicoViviendas = False
                                    End If

                                End If

                            End If
                            m_oFrm.Refresh()
                        End If
                    End If
                End If
            End If

            ' This check runs only while validation still holds. It asks a separate confirmation
            ' when the affected-dwellings field is filled and its value reaches the configured
            ' minimum.
            If ControlHeuristicoViviendas AndAlso m_oFrm.txtNumeroViviendasAfectadas.Text <> "" AndAlso _
               m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber >= CType(ConfigurationSettings.AppSettings(KEY_VIVIENDASAFECTADAS_MINIMAS_AVISO_ADICIONAL), Double) Then

                If Not Gui.Forms.WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageControlEstadisticoM2ViviendasAfectadas"), _
                                                              MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    ' On refusal, focus moves to the affected-dwellings field so the user can
                    ' correct it.
                    m_oFrm.txtNumeroViviendasAfectadas.Focus()

                    ControlHeuristicoViviendas = False
                End If

                m_oFrm.Refresh()
            Else
                ' In every other case, including a True result with no affected-dwellings warning,
                ' focus goes back to the dwelling count field.
                m_oFrm.txtNumeroViviendas.Focus()
            End If


        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function


    ''' <summary>
    ''' Enables or disables the form's menu actions according to the submission state and the
    ''' scoring flags. Which rule set applies depends on the TORNERA constant.
    ''' </summary>
    Friend Sub HabilitacionForm()

        Dim CASO_TRABAJO As Boolean = True

        Try

            ' TORNERA is a Boolean constant and CASO_TRABAJO is True, so this Select acts
            ' as an If/Else on that constant.
            Select Case SolteVan.ComponentesDeServidor.Constantes.TORNERA

                ' Branch used when TORNERA is False. A submission with EnvioCompleto 0 and
                ' TipoFormato 2 locks all six editing actions. Otherwise the form enters edit mode
                ' only if there is no scoring and it is not confirmed.
                Case False

                    'CONDICION PLAZA
                    If (m_oFrm.EnvioCompleto = 0) _
                        AndAlso (m_oFrm.TipoFormato = 2) Then

                        m_oFrm.m_oWCMEditarCalculo.Enabled = False
                        m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                        m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                        m_oFrm.m_oWCMAnadirUsos.Enabled = False
                        m_oFrm.m_oWCMImportar.Enabled = False
                        m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False

                    Else

                        If (m_bHayBaremacion = False) And (m_bBaremacionConfirmada = False) Then
                            Call ModoEdicion()
                        End If

                    End If

                ' Branch used when TORNERA is True. A complete submission or a confirmed scoring
                ' locks surface editing, scoring removal, import, save and adding uses. Otherwise
                ' the edit menu is set up only when no scoring exists yet.
                Case CASO_TRABAJO

                    'ASOCIADO 2

                    If (m_oFrm.EnvioCompleto = 1) _
                        Or (m_bBaremacionConfirmada = True) Then

                        m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                        m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                        m_oFrm.m_oWCMImportar.Enabled = False
                        m_oFrm.buttonGuardar.Enabled = False
                        m_oFrm.m_oWCMAnadirUsos.Enabled = False

                    Else

                        If (m_bHayBaremacion = False) Then
                            Call MenuEditar()
                        End If

                    End If

            End Select
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Replaces a database null with the given string and returns any other value unchanged. A
    ''' Nothing reference is not DBNull, so it is returned as is.
    ''' </summary>
    Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As Object
        Try
            If objeto Is System.DBNull.Value Then
                Return ValorSiEsNulo
            Else
                Return objeto
            End If
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Computes the unit cost. A fixed price gives price × type coefficient × format factor and
    ''' ignores complexity. Otherwise the result is complexity multiplier × type coefficient ×
    ''' format factor × dComplejidad, for example 10 × 1.2 × 0.5 × 2 = 12.
    ''' </summary>
    Public Function CalculaCoste(ByVal dComplejidad As Double) As Double

        Dim dCosteUdInicial As Double = 0
        Dim dPrecioFijo As Double = 0
        Dim dBaremoMinimoFijo As Double = 0
        Dim dCoeficientePrecioTipoDocumento As Double = 0
        Dim dPrecioRelativoFormato As Double = 0

        Try
            ' origen de coeficiente de precio
            dCoeficientePrecioTipoDocumento = CType(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Coeficiente_Precio"), Double)
            ' The format factor comes from the first row of the formats table whose Id_Formato
            ' equals the current format. If no row matches, indexing the empty result throws, and
            ' the error is logged like any other.
            dPrecioRelativoFormato = CType(m_dSetTipos.Tables(TABLA_TIPOS_FORMATOS).Select(TABLA_TIPOS_FORMATOS & ".Id_Formato = " & CInt(m_iFormatoDocumento))(0)("Precio_Relativo_Formato"), Double)

            ' Precio
            If (m_bPrecioFijo) Then
                dPrecioFijo = CType(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Precio"), Double)
                dCosteUdInicial = dPrecioFijo * dCoeficientePrecioTipoDocumento * dPrecioRelativoFormato
            Else
                ' origen de baremo mínimo
                dBaremoMinimoFijo = CType(m_dSetDatosTecnicos.Tables("DocumentosTitulosMultiplicadorComplejidad").Rows(0)("Multiplicador_Complejidad"), Double)
                dCosteUdInicial = dBaremoMinimoFijo * dCoeficientePrecioTipoDocumento * dPrecioRelativoFormato * dComplejidad
            End If

            ' A ticked visado-address box forces the cost to 0, unless the calculation is being
            ' edited by hand.
            If m_oFrm.chkDireccionVisada.Checked And Not m_bEditandoCalculo Then
                dCosteUdInicial = 0
            End If

            Return dCosteUdInicial
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Copies the form's checkboxes, checked-list selections, dwelling count and surfaces into
    ''' m_oCalculoComplejidad. It then runs the calculation and returns a dictionary with the keys
    ''' "Complejidad" and "Precio". As a side effect it refreshes the built-surface textbox and
    ''' m_dSuperficieTotalVivienda.
    ''' </summary>
    Public Function CalculaComplejidad() As Dictionary(Of String, Double)
        Try

            ' Calculo de la Complejidad
            Dim oDatos As New Dictionary(Of String, Double)
            Dim iCont As Integer
            Dim iControl As Integer
            Dim dComplejidad As Double
            Dim dPrecio As Double
            ' Sets the configuration key the calculator uses for its database connection.
            m_oCalculoComplejidad.DDBBTiposClaveConfigConexion = "DBCache"

            ' Determinación del tipo de documento
            m_oCalculoComplejidad.Tipo_Documento_Nuevo_Documento = m_oFrm.CheckBoxNuevoDocumento.Checked
            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado = m_oFrm.CheckBoxModificacions.Checked
            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion = m_oFrm.CheckBoxCambiosEdif.Checked
            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado_No_Afectan_Edificacion = m_oFrm.CheckBoxCambiosNonEdif.Checked
            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales = m_oFrm.rbtModificacionesSustanciales.Checked
            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_No_Sustanciales = m_oFrm.rbtModificacionesNoSustanciales.Checked
            m_oCalculoComplejidad.Tipo_Documento_Modificaciones_Ya_Visado_Doc_Adicional = m_oFrm.CheckBoxAdicional.Checked
            m_oCalculoComplejidad.Tipo_Documento_Existe_Documentacion_Previamente_Visada = (m_oFrm.checkedListDocumentacionVisada.CheckedItems.Count > 0)


            ' Each id table of the calculator is cleared before refilling, so repeated calls do
            ' not keep stale selections. Each row holds only the id of one checked item.
            m_oCalculoComplejidad.dSetDatosCalculo.Tables("DocumentacionParcialPreviamenteVisada").Clear()
            For iCont = 0 To m_oFrm.checkedListDocumentacionVisada.CheckedItems.Count - 1
                iControl = m_oFrm.checkedListDocumentacionVisada.CheckedItems(iCont)("Id_Documentacion_Parcial")
                m_oCalculoComplejidad.dSetDatosCalculo.Tables("DocumentacionParcialPreviamenteVisada").Rows.Add(New Object() {iControl})
            Next

            ' Determinación del tipo de obra
            m_oCalculoComplejidad.Tipo_Obra_Edificacion = m_oFrm.chkEdificacion.Checked
            m_oCalculoComplejidad.Tipo_Obra_Edificacion_Obra_Nueva = m_oFrm.chkObraNueva.Checked
            m_oCalculoComplejidad.Tipo_Obra_Edificacion_Reforma_Completa = m_oFrm.chkReformaCompleta.Checked
            m_oCalculoComplejidad.Tipo_Obra_Edificacion_Reforma_Parcial = m_oFrm.chkReformaParcial.Checked
            m_oCalculoComplejidad.Tipo_Obra_Edificacion_Demolicion_Parcial = m_oFrm.chkDemolicionParcial.Checked
            m_oCalculoComplejidad.Tipo_Obra_Edificacion_Cambio_Uso = m_oFrm.chkCambioUso.Checked
            m_oCalculoComplejidad.Tipo_Obra_Existen_Superficies_Sin_Revision_Normativa = m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Checked

            ' An empty or "0" dwelling count is sent as 1, so the calculator never receives zero
            ' dwellings.
            If m_oFrm.txtNumeroViviendas.Text = "" OrElse m_oFrm.txtNumeroViviendas.Text = "0" Then
                m_oCalculoComplejidad.Tipo_Obra_NumeroDeViviendasUnifamiliares = 1
            Else
                ' Text that does not convert to an integer throws here, and the error is logged
                ' and re-raised as the marker exception.
                m_oCalculoComplejidad.Tipo_Obra_NumeroDeViviendasUnifamiliares = CType(m_oFrm.txtNumeroViviendas.Text, Integer)
            End If

            ' Determinación de elementos singulares
            m_oCalculoComplejidad.Tipo_Obra_ElementosSingulares = m_oFrm.chkElementosSingulares.Checked
            m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Clear()
            For iCont = 0 To m_oFrm.CheckedListElementosSingulares.CheckedItems.Count - 1
                iControl = m_oFrm.CheckedListElementosSingulares.CheckedItems(iCont)("Id_Elemento_Singular")
                m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Rows.Add(New Object() {iControl})
            Next

            ' Determinación de reformas parciales
            m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Clear()
            For iCont = 0 To m_oFrm.checkedListReformasParciales.CheckedItems.Count - 1
                iControl = m_oFrm.checkedListReformasParciales.CheckedItems(iCont)("Id_Reforma_Parcial")
                m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Rows.Add(New Object() {iControl})
            Next

            ' Determinación de reformas parciales de instalaciones
            m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Clear()
            For iCont = 0 To m_oFrm.CheckedListTiposInstalaciones.CheckedItems.Count - 1
                iControl = m_oFrm.CheckedListTiposInstalaciones.CheckedItems(iCont)("Id_Reforma_Parcial_Instalacion")
                m_oCalculoComplejidad.dSetDatosCalculo.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Rows.Add(New Object() {iControl})
            Next

            Dim dtHecho As DataTable
            Dim drNevera As DataRow
            m_oCalculoComplejidad.Identificador_Documento = m_iIdTipoDocumentoTitulo
            ' Surface rows are rebuilt from the table returned for the calculation. The seven
            ' values are added positionally, so their order must match the column order of the
            ' calculator's Superficies table.
            dtHecho = CType(GetDataTableSuperficiesParaCalculo(), DataTable)
            m_oCalculoComplejidad.dSetDatosCalculo.Tables("Superficies").Clear()
            ' When no table comes back, Superficies stays empty after the clear above.
            If Not dtHecho Is Nothing AndAlso Not dtHecho Is Nothing Then

                For Each drNevera In dtHecho.Rows

                    m_oCalculoComplejidad.dSetDatosCalculo.Tables("Superficies").Rows.Add(New Object() {drNevera("Id_Tipo_Planta"), _
                                                                                                         drNevera("Nivel"), _
                                                                                                         drNevera("Es_reforma"), _
                                                                                                         drNevera("Es_sup_no_requiere_rev_normativa"), _
                                                                                                         drNevera("Numero_Plantas"), _
                                                                                                         drNevera("Id_Uso"), _
                                                                                                         drNevera("Superficie")})
                Next

            End If

            ' Determinación de la complejidad del documento
            m_oCalculoComplejidad.Reinicia_Parametros_Calculo()
            ' Parameters are reset before calculating so that results from an earlier run do not
            ' leak into this one.
            m_oCalculoComplejidad.Calcula_Complejidad_Documento()

            ' Muestra del resultado de complejidad
            dComplejidad = m_oCalculoComplejidad.Complejidad
            dPrecio = m_oCalculoComplejidad.Precio

            ' The dictionary is new on each call, so these two Adds cannot hit duplicate keys.
            oDatos.Add("Complejidad", dComplejidad)
            oDatos.Add("Precio", dPrecio)

            'Superficie Construida
            m_oFrm.txtSuperficie.DecimalNumber = CalculaSuperficie()
            Return oDatos
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
End Class
