' Computes the complexity coefficients for a technical-data form: base complexity of a surface by
' its use (Cu), the increment by project type (Ce), the partial-reform correction (Co), the
' reduction for modified documents (Cd), the deduction for partial projects already approved, and
' the fixed difficulty of partial reforms. Every method reads parameter rows from the m_dSetTipos
' tables and the current state of checkboxes and checked lists on m_oFrm, so the type tables must
' be loaded and the controls set before any call. Each method rethrows LogSavedException untouched
' and sends any other exception to the remote log before throwing a new LogSavedException, so a
' failure is logged once however deep it starts.
Imports System.Data
Imports System.Data.SqlClient
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports System.Windows.Forms.DataGridView
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.RegistroDocumental


Partial Public Class FormDatosTecnicosCode


#Region "Campos"
    ''' <summary>
    ''' Members are numbered from 0 in declaration order, so inserting or reordering members changes
    ''' the integer value of every later member.
    ''' </summary>
    Private Enum EstadoFilaSuperficie
        Normal
        Nueva
        Modificada
        Eliminada
    End Enum
    ''' <summary>
    ''' Members are numbered from 0 in the order listed, so any code that turns a member into an
    ''' integer column index depends on this order matching the column order.
    ''' </summary>
    Private Enum ColumnasSuperficies
        Id_Superficie
        Id_Expediente
        Id_Documento
        Id_Fila_Transformacion
        Fecha_Eliminacion
        Nivel
        Id_Uso
        Uso
        Uso_Corto
        Numero_Plantas
        Id_Tipo_Planta
        Es_Reforma
        Es_Sup_No_Requiere_Rev_Normativa
        Superficie
    End Enum

#End Region

#Region "CalculoCu"
    ''' <summary>
    ''' CalculaCe handles only ObraNueva, Reforma and Completo; ObraNueva_A and Reforma_A reach no
    ''' Case there, so that method returns 0 for them.
    ''' </summary>
    Private Enum TiposCalculoCu
        ObraNueva
        Reforma
        ObraNueva_A
        Reforma_A
        Completo
    End Enum

#End Region

#Region "CalculoCd"

#End Region

#Region "CorreccionCd "

#End Region

#Region "Correccion Ci"
#End Region


#Region "CorreccionCe"
#End Region

    Public Delegate Sub FormShowEventHandler(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)


#Region "Calculo Cu"
    ''' <summary>
    ''' <para>Calcula la complejidad de una superficie en funcion de su uso</para>
    ''' </summary>
    ''' <param name="iIdUso">Identificador del Uso del Objeto Dwg</param>
    ''' <param name="dSuperficie">Superficie sobre la que se calcula la complejidad</param>
    ''' <param name="bEsSuperficieSinMsMinimo">True-La superficie no supera el uso Ms Minimo</param>
    ''' <returns>Complejidad en función del uso y superficie</returns>
    Private Function CalculaCuSuperficieUso(ByVal iIdUso As Integer _
                                            , ByVal dSuperficie As Double _
                                            , ByVal bEsSuperficieSinMsMinimo As Boolean _
                                            ) As Double

        ' The result stays 0 when the surface is 0 or negative, because all the work sits inside
        ' the positive-surface test.
        Dim dviewUsos As DataView
        Dim dCuTotal As Double = 0
        Dim dMsMinimo As Double
        Dim dMsMaximo As Double
        Dim dCuMinimo As Double
        Dim dFactorEscala As Double
        Dim dValorCuAMin As Double

        Try

            If dSuperficie > 0 Then

                Try
                    ' The first row of the coefficients table supplies the floor applied to the
                    ' reduced Cu; reading it fails if that table has no rows or lacks the column.
                    dValorCuAMin = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)("Valor_Minimo_Cu_A")
                Catch ex As Exception
                    ' Any failure reading the floor is absorbed here and the fixed fallback is
                    ' used, so a missing coefficient row does not stop the Cu calculation.
                    dValorCuAMin = 40
                End Try

                ' Setting RowFilter on DefaultView changes the shared default view of the uses
                ' table, and the filter stays in place after this method returns.
                dviewUsos = m_dSetTipos.Tables(TABLA_TIPOS_USO).DefaultView
                dviewUsos.RowFilter = "Id_Uso = " & iIdUso

                ' If no use matches iIdUso the view is empty, dviewUsos(0) throws, and the error
                ' is logged and rethrown as LogSavedException.
                dMsMinimo = dviewUsos(0)("MsMinimo")
                dMsMaximo = dviewUsos(0)("MsMaximo")
                dCuMinimo = dviewUsos(0)("Esfuerzo_Minimo")
                ' Worked example with MsMinimo 100, MsMaximo 1000, Esfuerzo_Minimo 50 and
                ' Factor_Escala 10: a surface of 300 gives 50 + (3 - 1) * 10 = 70, and a surface
                ' of 2000 is capped at the MsMaximo value, 50 + (10 - 1) * 10 = 140.
                dFactorEscala = dviewUsos(0)("Factor_Escala")
                '--s_superficie <= MSmin
                'Cu = Cu_min
                'si es_cu_sin_ms_min=1 then Cu = max(Cu_min + (s_superficie/MSmin -1)*factor_escala,Valor_Minimo_Cu_a)
                If dSuperficie <= dMsMinimo Then
                    ' At or below MsMinimo the result is flat at the minimum effort unless the
                    ' caller asks for the reduced value below.
                    dCuTotal = dCuMinimo
                    If bEsSuperficieSinMsMinimo Then
                        ' Below MsMinimo the ratio is under 1, so this gives a value below
                        ' Esfuerzo_Minimo; with the figures above, a surface of 50 gives 50 + (0.5
                        ' - 1) * 10 = 45, and the next line raises anything under
                        ' Valor_Minimo_Cu_A to that floor.
                        dCuTotal = dCuMinimo + ((dSuperficie / dMsMinimo) - 1) * dFactorEscala
                        If dCuTotal < dValorCuAMin Then dCuTotal = dValorCuAMin
                    End If

                ElseIf dSuperficie < dMsMaximo Then
                    '--s_superficie >= MSmin y superficie < MSmax
                    'Cu = Cu_min + (superficie/ms_min-1) * factor_escala
                    dCuTotal = dCuMinimo + ((dSuperficie / dMsMinimo) - 1) * dFactorEscala
                Else
                    '--s_superficie >= MSmax
                    'Cu = Cu_min+ (MSMax/ms_min-1) * factor_escala
                    dCuTotal = dCuMinimo + ((dMsMaximo / dMsMinimo) - 1) * dFactorEscala

                End If

            End If

            ' The three branches meet at MsMinimo, so Cu grows continuously up to MsMaximo and
            ' stays constant above it.
            Return (dCuTotal)

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
#End Region
#Region "Calculo Cd"
    ''' <summary>
    ''' <para>Calcula la complejidad que debe deducirse de los proyectos parciales que ya se han visado anteriormente y tomando en cuenta las deducciones máximas para cada caso.</para>
    ''' </summary>
    ''' <param name="dComplejidadTotal">parámetro que indica la complejidad Total calculada. #a</param>
    ''' <returns>Retorna la complejidad a descontar por proyecto parcial. Si no hay documentación parcial ya presentada retorna "0"</returns>
    ''' <remarks>Se utiliza el campo "Maximo" de la tabla #TIPOS_DOCUMENTACION_PARCIAL para descontar una complejidad máxima por cada proyecto parcial</remarks>
    Private Function CalculaComplejidadADescontarPorParcialYaVisada(ByVal dComplejidadTotal As Double) As Double
        Dim dComplejidadAdescontar As Double = 0
        Dim dComplejidadADescotarProyParcial As Double
        Dim index As Integer
        Dim iIdDocumentacionParcial As Integer
        Dim drFila As DataRow

        Try
            ' Only the items checked in the approved-documentation list count; with none checked
            ' the loop does not run and the method returns 0.
            For index = 0 To Me.m_oFrm.checkedListDocumentacionVisada.CheckedItems.Count - 1
                iIdDocumentacionParcial = Me.m_oFrm.checkedListDocumentacionVisada.CheckedItems(index)!Id_Documentacion_Parcial
                ' Select(...)(0) throws if the checked item has no matching row in the
                ' partial-documentation table, which ends in a LogSavedException.
                drFila = m_dSetTipos.Tables(TABLA_TIPOS_DOCUMENTACION_PARCIAL).Select("Id_Documentacion_Parcial = " & iIdDocumentacionParcial)(0)

                'Calculamos la Complejidad a descontar
                dComplejidadADescotarProyParcial = ComplejidadADescontarProyectoParcial(CDbl(drFila!Porcentaje), _
                                                                                        CDbl(drFila!Maximo), _
                                                                                        dComplejidadTotal)
                ' Each partial project is capped separately before being added, so the total
                ' deduction can exceed any single Maximo.
                dComplejidadAdescontar += dComplejidadADescotarProyParcial
            Next

            ' The same dComplejidadTotal is used as the base for every item, so deductions are not
            ' applied one after another.
            Return dComplejidadAdescontar

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Calcula la complejidad que se debe de descontar por proyecto parcial a presentar
    ''' </summary>
    ''' <param name="dPorcentajeProyectoParcial"></param>
    ''' <param name="dFijaSuperiorProyectoParcial"></param>
    ''' <param name="dComplejidadTotalDocumentacion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ComplejidadADescontarProyectoParcial(ByVal dPorcentajeProyectoParcial As Double, _
                                                   ByVal dFijaSuperiorProyectoParcial As Double, _
                                                   ByVal dComplejidadTotalDocumentacion As Double) As Double

        Dim dComplejidadADescontar As Double = 0

        Try
            ' Returns the smaller of the percentage share and the fixed cap; for a total of 200,
            ' 10 percent and a cap of 15, the share is 20, so 15 is returned, and for a total of
            ' 100 the share of 10 is returned.
            If (dComplejidadTotalDocumentacion * dPorcentajeProyectoParcial / 100) < dFijaSuperiorProyectoParcial Then
                dComplejidadADescontar = (dComplejidadTotalDocumentacion * dPorcentajeProyectoParcial / 100)
            Else
                dComplejidadADescontar = dFijaSuperiorProyectoParcial
            End If

            Return dComplejidadADescontar

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function


    ''' <summary>
    ''' <para>Índice de incremento de dificultad/complejidad por Tipo de Proyecto</para>
    ''' </summary>
    ''' <returns>Índice de incremento de complejidad por tipo de proyecto. Número entre 0 y 1</returns>
    Private Function CalculaCe(ByVal iTipoCalculo As TiposCalculoCu) As Double
        Dim dCeTemporal As Double = 0

        Try


            ' Without the building checkbox no coefficient is read and Ce is 0 whatever the
            ' project type.
            If Me.m_oFrm.chkEdificacion.Checked Then
                With m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)

                    Select Case iTipoCalculo
                        Case TiposCalculoCu.ObraNueva
                            If Me.m_oFrm.chkObraNueva.Checked Then
                                dCeTemporal = CDbl(.Item("Porcentaje_Obra_Nueva"))
                            End If

                        ' Both reform checks run in turn, so when partial and complete reform are
                        ' both checked the complete-reform percentage wins.
                        Case TiposCalculoCu.Reforma
                            If Me.m_oFrm.chkReformaParcial.Checked Then
                                dCeTemporal = CDbl(.Item("Porcentaje_Reforma_Parcial"))
                            End If
                            If Me.m_oFrm.chkReformaCompleta.Checked Then
                                dCeTemporal = CDbl(.Item("Porcentaje_Reforma_Completa"))
                            End If

                        ' The rules run in order and each one that matches overwrites dCeTemporal,
                        ' so a later rule takes priority over an earlier one.
                        Case TiposCalculoCu.Completo
                            If Me.m_oFrm.chkObraNueva.Checked And
                                Not (Me.m_oFrm.chkReformaCompleta.Checked) And
                                Not (Me.m_oFrm.chkReformaParcial.Checked) And
                                Not (Me.m_oFrm.chkDemolicionParcial.Checked) Then dCeTemporal = CDbl(.Item("Porcentaje_Obra_Nueva")) 'Completo

                            If Not Me.m_oFrm.chkObraNueva.Checked And
                                Me.m_oFrm.chkReformaCompleta.Checked And
                                Not (Me.m_oFrm.chkReformaParcial.Checked) And
                                Not (Me.m_oFrm.chkDemolicionParcial.Checked) Then dCeTemporal = CDbl(.Item("Porcentaje_Reforma_Completa")) 'Completo

                            If Not Me.m_oFrm.chkObraNueva.Checked And
                                Not (Me.m_oFrm.chkReformaCompleta.Checked) And
                                Me.m_oFrm.chkReformaParcial.Checked And
                                Not (Me.m_oFrm.chkDemolicionParcial.Checked) Then dCeTemporal = CDbl(.Item("Porcentaje_Reforma_Parcial")) 'Completo

                            ' New work combined with any reform replaces the single-type values
                            ' chosen by the three preceding rules.
                            If Me.m_oFrm.chkObraNueva.Checked And
                                (Me.m_oFrm.chkReformaCompleta.Checked Or Me.m_oFrm.chkReformaParcial.Checked) Then dCeTemporal = CDbl(.Item("Porcentaje_Obra_Nueva_Y_Reforma")) 'Completo

                            If Me.m_oFrm.chkObraNueva.Checked And
                                Me.m_oFrm.chkDemolicionParcial.Checked Then dCeTemporal = CDbl(.Item("Porcentaje_Obra_Nueva_Y_Demolicion")) 'Completo

                            ' A change of use replaces whatever value the earlier rules set,
                            ' including the mixed-work percentages.
                            If Me.m_oFrm.chkCambioUso.Checked Then
                                dCeTemporal = CDbl(.Item("Porcentaje_Estructura_Cambio_Uso")) 'Completo
                            End If

                            ' Partial demolition is added on top of the value already chosen; for
                            ' example, new work plus partial demolition gives
                            ' Porcentaje_Obra_Nueva_Y_Demolicion plus
                            ' Porcentaje_Estructura_Demolicion_Parcial.
                            If Me.m_oFrm.chkDemolicionParcial.Checked Then
                                dCeTemporal += .Item("Porcentaje_Estructura_Demolicion_Parcial") 'Completo
                            End If

                    End Select

                End With
            End If


            Return (dCeTemporal)

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function
#End Region


#Region "CalculoCo"
    ''' <summary>
    ''' Calculalo el coeficiente  de corrección de complejidad por Tipo de Proyecto
    ''' </summary>
    ''' <returns>Indice de coeficiente de incremento de complejidad por tipo de proyecto</returns>
    ''' <remarks></remarks>
    Private Function CalculaCo() As Double

        Dim dCoefComplejidadReformasParciales As Double = 0
        Dim dCoefComplejidadReformasParcInstalaciones As Double = 0
        Dim d_CO As Double = 0
        Dim indexReformas As Integer
        Dim indexTiposInstalaciones As Integer
        Dim iIdReformaParcialInstalacion As Integer
        Dim iIdReformaParcial As Integer
        Dim drReforma As DataRow
        Dim drTiposCoeficientes As DataRow

        Try
            ' The coefficient row is read before the building check, so an empty coefficients
            ' table fails even in cases where Co would be 0.
            drTiposCoeficientes = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)


            If Me.m_oFrm.chkEdificacion.Checked Then
                ' Co is 0 when building is unchecked or no reform is chosen, 1 for a complete
                ' reform, and the summed percentages only for a partial reform without a complete
                ' reform.
                If Me.m_oFrm.chkReformaParcial.Checked AndAlso Not Me.m_oFrm.chkReformaCompleta.Checked Then
                    d_CO = 1
                    ' Each checked reform adds its percentage, chosen by the change-of-use
                    ' checkbox; with reforms worth 5 and 10 and no change of use, the sum so far
                    ' is 15.
                    For indexReformas = 0 To Me.m_oFrm.checkedListReformasParciales.CheckedItems.Count - 1
                        iIdReformaParcial = CInt(Me.m_oFrm.checkedListReformasParciales.CheckedItems(indexReformas)!Id_Reforma_Parcial)
                        If Not iIdReformaParcial = 3 Then 'No considera el tipo de reforma "Otros"
                            drReforma = m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES).Select("Tipos_Reformas_Parciales.Id_Reforma_Parcial = " & CStr(iIdReformaParcial))(0)
                            If Me.m_oFrm.chkCambioUso.Checked Then
                                dCoefComplejidadReformasParciales += CDbl(drReforma!Porcentaje_Con_Cambio_uso)
                            Else
                                dCoefComplejidadReformasParciales += CDbl(drReforma!Porcentaje_Sin_Cambio_uso)
                            End If
                        End If
                    Next

                    ' Installation reforms are counted only while the first entry of the
                    ' partial-reform list is checked, whatever installation types are ticked in
                    ' the other list.
                    If Me.m_oFrm.checkedListReformasParciales.GetItemChecked(0) Then
                        For indexTiposInstalaciones = 0 To Me.m_oFrm.CheckedListTiposInstalaciones.CheckedItems.Count - 1
                            iIdReformaParcialInstalacion = CInt(Me.m_oFrm.CheckedListTiposInstalaciones.CheckedItems(indexTiposInstalaciones)!Id_Reforma_Parcial_Instalacion)
                            drReforma = m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES_INSTALACIONES).Select("Tipos_Reformas_Parciales_Instalaciones.Id_Reforma_Parcial_instalacion = " & CStr(iIdReformaParcialInstalacion))(0)

                            'Los registros tienen valor tanto para la columna: Porcentaje_Con_Cambio_uso como para Porcentaje_Sin_Cambio_uso. El cálculo tiene en cuenta el Si o No de El cambio de uso.
                            If Me.m_oFrm.chkCambioUso.Checked Then
                                dCoefComplejidadReformasParcInstalaciones += CDbl(drReforma!Porcentaje_Con_Cambio_uso)
                            Else
                                dCoefComplejidadReformasParcInstalaciones += CDbl(drReforma!Porcentaje_Sin_Cambio_uso)
                            End If
                        Next
                    End If

                    ' The installation total is folded into the reform total before the extra
                    ' percentage is added.
                    dCoefComplejidadReformasParciales += dCoefComplejidadReformasParcInstalaciones

                    ' The extra percentage is added once per calculation, not once per reform;
                    ' continuing the example with an extra of 20, the sum becomes 35.
                    If Me.m_oFrm.chkCambioUso.Checked Then
                        dCoefComplejidadReformasParciales += drTiposCoeficientes!Porcentaje_Extra_Reforma_Parcial_Con_Cambio_Uso
                    Else
                        dCoefComplejidadReformasParciales += drTiposCoeficientes!Porcentaje_Extra_Reforma_Parcial_Sin_Cambio_Uso
                    End If


                    ' d_CO is 1 at this point, so the product equals the summed percentages, 35 in
                    ' the example.
                    d_CO = dCoefComplejidadReformasParciales * d_CO

                ElseIf Me.m_oFrm.chkReformaCompleta.Checked Then
                    ' A complete reform uses the neutral factor 1 and ignores the individual
                    ' partial reforms.
                    d_CO = 1
                End If
            End If


            Return (d_CO)

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function
#End Region

#Region "Calculo Cd"

    Private Function CalculaCd() As Double
        Dim dValorProporcionPE As Double = 100
        Dim dCdTotal As Double = 0
        Dim dCdTemporal As Double = 0
        Dim drowDatosTecnicos As DataRow

        Try
            ' The PE proportion comes from the first row of the document-titles table in
            ' m_dSetDatosTecnicos; a missing row or a null value throws and is logged.
            dValorProporcionPE = CDbl(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)!Proporcion_PE)


            ' A proportion of 0 is treated as 100, so the reduction is applied in full rather than
            ' cancelled.
            If dValorProporcionPE = 0 Then dValorProporcionPE = 100

            If m_oFrm.CheckBoxModificacions.Checked _
                AndAlso m_oFrm.CheckBoxCambiosEdif.Checked _
                AndAlso m_oFrm.rbtModificacionesNoSustanciales.Checked _
                AndAlso Not m_oFrm.CheckBoxNuevoDocumento.Checked Then

                dCdTemporal = 0

            End If
            '/**Nuevo documento... Añadir el porcentaje de reducción por modificaciones sustanciales puesto que se le añade a la complejidad del nuevo documento
            If m_oFrm.CheckBoxNuevoDocumento.Checked Then

                ' For a new document, substantial modifications use their own reduction
                ' percentage; any other combination yields 1, which after scaling by a proportion
                ' of 100 gives Cd = 1.
                If m_oFrm.CheckBoxModificacions.Checked _
                    AndAlso m_oFrm.CheckBoxCambiosEdif.Checked _
                    AndAlso m_oFrm.rbtModificacionesSustanciales.Checked Then
                    dCdTemporal = CDbl(m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)("Porcentaje_Reduccion_Modificado_Sustancial_Y_Nuevo"))
                Else
                    dCdTemporal = 1
                End If

            Else    'Modificado sustancial

                ' For an existing document only substantial modifications give a reduction;
                ' non-substantial changes and no modifications leave dCdTemporal at 0.
                If m_oFrm.CheckBoxModificacions.Checked _
                    AndAlso m_oFrm.CheckBoxCambiosEdif.Checked _
                    AndAlso m_oFrm.rbtModificacionesSustanciales.Checked Then
                    dCdTemporal = CDbl(m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)("Porcentaje_Reduccion_Modificado_Sustancial"))
                End If

            End If

            ' The percentage is scaled by the PE share; a reduction of 30 with a proportion of 50
            ' gives 30 * 50 / 100 = 15.
            dCdTotal = (dCdTemporal * dValorProporcionPE) / 100

            Return dCdTotal

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region

#Region "Calculo Ce"

    ''' <summary>
    ''' Calcula la complejidad  de reformas parciales sobre elementos con dificultad fija.
    ''' </summary>
    ''' <returns>Devuelve la complejidad de las reformas parciales de los elementos que tienen la complejidad fija independientemente del uso.</returns>
    ''' <remarks></remarks>
    Private Function dCalculoSoloReformasParcialesDeElementosConDificultadFija(ByRef dtElementosReformaParcial As DataTable) As Double
        Dim dComplejidadReformasParcialesFija As Double = 0
        Dim indexReformas As Integer
        Dim iIdReformaParcial As Integer
        Dim drReforma As DataRow
        Dim drElementoReforma As DataRow

        Try
            ' When partial reform is unchecked the ByRef table is left as the caller passed it and
            ' the method returns 0.
            If Me.m_oFrm.chkReformaParcial.Checked Then
                ' The table is rebuilt on every call, so rows from an earlier call never carry
                ' over; with no reforms checked it comes back empty with its two columns.
                dtElementosReformaParcial = New DataTable

                ' Columns added without a type hold String, so the Id and Valor values are stored
                ' as text.
                dtElementosReformaParcial.Columns.Add("Id_Reforma")
                dtElementosReformaParcial.Columns.Add("Valor")

                For indexReformas = 0 To Me.m_oFrm.checkedListReformasParciales.CheckedItems.Count - 1
                    iIdReformaParcial = CInt(Me.m_oFrm.checkedListReformasParciales.CheckedItems(indexReformas)!Id_Reforma_Parcial)
                    drReforma = m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES).Select("Tipos_Reformas_Parciales.Id_Reforma_Parcial = " & CStr(iIdReformaParcial))(0)

                    ' The sum and the table are kept only while every checked reform has a fixed
                    ' difficulty; reforms worth 10 and 20 give 30 and two rows.
                    If Not drReforma!Dificultad_Fija Is DBNull.Value Then
                        dComplejidadReformasParcialesFija += CDbl(drReforma!Dificultad_Fija)

                        drElementoReforma = dtElementosReformaParcial.NewRow

                        drElementoReforma!Id_Reforma = drReforma("Tipos_Reformas_Parciales.Id_Reforma_Parcial")
                        drElementoReforma!Valor = CDbl(drReforma!Dificultad_Fija)

                        dtElementosReformaParcial.Rows.Add(drElementoReforma)

                    Else
                        ' One checked reform without a fixed difficulty discards the whole result:
                        ' the method returns 0 and hands back Nothing in place of the table, so
                        ' callers must test for Nothing.
                        dComplejidadReformasParcialesFija = 0
                        dtElementosReformaParcial = Nothing
                        Exit For


                    End If

                Next


            End If

            Return dComplejidadReformasParcialesFija

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Function

    ''' <summary>
    ''' Calcula la complejidad  de reformas parciales sobre elementos con dificultad fija.
    ''' </summary>
    ''' <returns>Devuelve la complejidad de las reformas parciales de los elementos que tienen la complejidad fija independientemente del uso.</returns>
    ''' <remarks></remarks>
    Private Function dCalculoReformasParcialesDeElementosConDificultadFija() As Double
        Dim dComplejidadReformasParcialesFija As Double = 0
        Dim indexReformas As Integer
        Dim iIdReformaParcial As Integer
        Dim drReforma As DataRow

        Try
            ' Unlike the method above, this one skips reforms with no fixed difficulty instead of
            ' discarding the total, so reforms worth 10 and null give 10, and it builds no table.
            If Me.m_oFrm.chkReformaParcial.Checked Then

                For indexReformas = 0 To Me.m_oFrm.checkedListReformasParciales.CheckedItems.Count - 1
                    iIdReformaParcial = CInt(Me.m_oFrm.checkedListReformasParciales.CheckedItems(indexReformas)!Id_Reforma_Parcial)
                    ' The filter and the column name both carry the table prefix, and a checked id
                    ' with no matching row throws and is logged.
                    drReforma = m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES).Select("Tipos_Reformas_Parciales.Id_Reforma_Parcial = " & CStr(iIdReformaParcial))(0)

                    If Not drReforma!Dificultad_Fija Is DBNull.Value Then
                        dComplejidadReformasParcialesFija += CDbl(drReforma!Dificultad_Fija)

                    Else
                        dComplejidadReformasParcialesFija += 0R

                    End If

                Next
            End If

            Return dComplejidadReformasParcialesFija

        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Function

#End Region

End Class
