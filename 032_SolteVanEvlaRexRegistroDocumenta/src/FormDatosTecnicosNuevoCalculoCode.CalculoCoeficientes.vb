Imports System.Data.SqlClient
Imports Generic.Log.Client
Imports Generic.Log
Imports System.Windows.Forms
Imports Generic.Security.Objects
Imports Generic.Security.Common
Imports SolteVan.EvlaRex
Imports Gui.Forms
Imports Gui

Partial Public Class FormDatosTecnicosNuevoCalculoCode

#Region "Campos"

    'variables de datos de tipos

    'variables para datos del cálculo de tasas

    'Variables para el calculo del cu

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Calcula la complejidad que aporta la superficie por un uso
    ''' </summary>
    ''' <param name="iIdUso">Identificador del uso</param>
    ''' <param name="dSuperficie">Valor de la supeficie</param>
    ''' <param name="bEsSuperficieSinMsMinimo">Indica si la superficie y el uso sobre el que calculamos cu publica una superficie sin Ms mínimo</param>
    ''' <returns>Double. Valor de la complejidad que aporta la superficie por un uso</returns>
    ''' <remarks></remarks>
    Private Function CalculaCuSuperficieUso(ByVal iIdUso As Integer, ByVal dSuperficie As Double, ByVal bEsSuperficieSinMsMinimo As Boolean) As Double
        Dim oDataViewUsos As DataView
        Dim dMsMinimoUso As Double
        Dim dMsMaximoUso As Double
        Dim dEsfuerzoMinimoUso As Double
        Dim dFactorEscalaUso As Double

        Dim dValorCuUso As Double
        Dim dValorMinimoCuSuperficieSinMinimo As Double

        dValorCuUso = 0

        Try

            ' A surface of zero or less contributes nothing and skips every table lookup.
            If dSuperficie > 0 Then

                'recuperamos el valor mínimo de cu para superficie sin ms minimo
                Try
                    dValorMinimoCuSuperficieSinMinimo = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0).Item("Valor_Minimo_Cu_A")
                Catch ex As Exception
                    ' Any failure reading the coefficient, including an empty table or a
                    ' DBNull value, falls back to a minimum of 40.
                    dValorMinimoCuSuperficieSinMinimo = 40
                End Try

                oDataViewUsos = m_dSetTipos.Tables(TABLA_TIPOS_USO).DefaultView
                ' The filter is set on the table's DefaultView, so it stays applied for any
                ' other code using that view. An id with no row makes Item(0) throw, which is
                ' logged below.
                oDataViewUsos.RowFilter = "Id_Uso = " & iIdUso

                dMsMinimoUso = oDataViewUsos.Item(0).Item("MsMinimo")
                dMsMaximoUso = oDataViewUsos.Item(0).Item("MsMaximo")
                dEsfuerzoMinimoUso = oDataViewUsos.Item(0).Item("Esfuerzo_Minimo")
                dFactorEscalaUso = oDataViewUsos.Item(0).Item("Factor_Escala")

                If dSuperficie <= dMsMinimoUso Then
                    dValorCuUso = dEsfuerzoMinimoUso
                    'si sólo se ha publicado superficie sin Ms de uso no aplicamos el Esfuerzo mínimo de la tabla de Usos
                    If bEsSuperficieSinMsMinimo Then
                        ' Below MsMinimo the ratio is under 1, so the scaled term is negative.
                        ' MsMinimo 100, esfuerzo 50, factor 10 and surface 50 give 45, then
                        ' raised to the minimum of 40 if lower.
                        dValorCuUso = dEsfuerzoMinimoUso + ((dSuperficie / dMsMinimoUso) - 1) * (dFactorEscalaUso)
                        If dValorCuUso < dValorMinimoCuSuperficieSinMinimo Then
                            dValorCuUso = dValorMinimoCuSuperficieSinMinimo
                        End If
                    End If
                ElseIf dSuperficie < dMsMaximoUso Then
                    ' The formula divides by MsMinimo, so the uses table must hold a non-zero
                    ' value. Example: MsMinimo 100, esfuerzo 50, factor 10 and surface 300
                    ' give 50 + (3 - 1) * 10 = 70.
                    dValorCuUso = dEsfuerzoMinimoUso + ((dSuperficie / dMsMinimoUso) - 1) * (dFactorEscalaUso)
                Else
                    ' Surfaces at or above MsMaximo are capped: MsMaximo 1000 with the figures
                    ' above gives 50 + 9 * 10 = 140 for any larger surface.
                    dValorCuUso = dEsfuerzoMinimoUso + ((dMsMaximoUso / dMsMinimoUso) - 1) * (dFactorEscalaUso)
                End If

            End If

            Return dValorCuUso

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Sums one deduction per checked approved partial document. Each deduction is taken from
    ''' the full dComplejidadTotal, not from what is left after earlier ones. No checked items
    ''' gives 0, and an id missing from the partial documentation table makes Select(...)(0)
    ''' throw.
    ''' </summary>
    Private Function CalculaComplejidadADescontarPorParcialYaVisada(ByVal dComplejidadTotal As Double) As Double
        Dim dComplejidad As Double = 0
        Try
            Dim i As Integer
            Dim iIdDocumentacionParcial As Integer
            Dim oRowTipoDocumentacionParcial As DataRow

            For i = 0 To m_oFrm.checkedListDocumentacionVisada.CheckedItems.Count - 1
                'obtenemos el valor del documento parcial a añadir
                iIdDocumentacionParcial = m_oFrm.checkedListDocumentacionVisada.CheckedItems(i)("Id_Documentacion_Parcial")
                oRowTipoDocumentacionParcial = m_dSetTipos.Tables(TABLA_TIPOS_DOCUMENTACION_PARCIAL).Select("Id_Documentacion_Parcial = " & iIdDocumentacionParcial)(0)
                dComplejidad = dComplejidad + ComplejidadADescontarProyectoParcial(oRowTipoDocumentacionParcial.Item("Porcentaje"), oRowTipoDocumentacionParcial.Item("Maximo"), dComplejidadTotal)
            Next

            Return dComplejidad
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Percentage is in 0 to 100 units. Example: total 200, 50%, maximum 80 gives 80; total 120
    ''' gives 60. A product equal to the maximum takes the maximum, which is the same value.
    ''' </summary>
    Private Function ComplejidadADescontarProyectoParcial(ByVal dPorcentajeProyectoParcial As Double, ByVal dFijaSuperiorProyectoParcial As Double,
                                                       ByVal dComplejidadTotalDocumentacion As Double) As Double

        Dim dComplejidadADescontarProyectoParcial As Double = 0

        Try
            'Si la mitad del valor total de la documentación es menor que el valor  maximo el valor será la mitad del valor total
            If dComplejidadTotalDocumentacion * dPorcentajeProyectoParcial / 100 < dFijaSuperiorProyectoParcial Then
                dComplejidadADescontarProyectoParcial = dComplejidadTotalDocumentacion * dPorcentajeProyectoParcial / 100
            Else
                dComplejidadADescontarProyectoParcial = dFijaSuperiorProyectoParcial
            End If

            Return dComplejidadADescontarProyectoParcial

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 unless chkEdificacion is checked. ObraNueva_A and Reforma_A match no case and
    ''' also give 0.
    ''' </summary>
    Private Function CalculaCe(ByVal iTipoCalculo As TiposCalculoCu) As Double
        Dim dCe As Double = 0

        Try

            'Comprobamos que sea una edificación, en otro caso el Ce=0
            If m_oFrm.chkEdificacion.Checked Then

                Dim oRowCoeficientes As DataRow = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)

                Select Case iTipoCalculo
                    'Si es un proyecto básico y de ejecución de obra nueva el Ce es patrimonio documental obra nueva (9%)
                    Case TiposCalculoCu.ObraNueva
                        If m_oFrm.chkObraNueva.Checked Then
                            dCe = oRowCoeficientes.Item("Porcentaje_Obra_Nueva")
                        End If

                    Case TiposCalculoCu.Reforma
                        'Si es reforma parcial con o sin cambio de uso el ce es el 8%
                        If m_oFrm.chkReformaParcial.Checked Then
                            dCe = oRowCoeficientes.Item("Porcentaje_Reforma_Parcial")
                        End If

                        'Si es reforma completa el ce es el 40%
                        If m_oFrm.chkReformaCompleta.Checked Then
                            dCe = oRowCoeficientes.Item("Porcentaje_Reforma_Completa")
                        End If

                    Case TiposCalculoCu.Completo
                        'Calculo del cu para el caso completo (coste total de obras)
                        'Proyecto de obra nueva (9%)
                        If m_oFrm.chkObraNueva.Checked And Not m_oFrm.chkReformaCompleta.Checked And Not m_oFrm.chkReformaParcial.Checked And Not m_oFrm.chkDemolicionParcial.Checked Then
                            dCe = oRowCoeficientes.Item("Porcentaje_Obra_Nueva")
                        End If

                        'Proyecto de Reforma completa (40%)
                        If Not m_oFrm.chkObraNueva.Checked And m_oFrm.chkReformaCompleta.Checked And Not m_oFrm.chkReformaParcial.Checked And Not m_oFrm.chkDemolicionParcial.Checked Then
                            dCe = oRowCoeficientes.Item("Porcentaje_Reforma_Completa")
                        End If

                        'Proyecto de Reforma parcial (8%)
                        If Not m_oFrm.chkObraNueva.Checked And Not m_oFrm.chkReformaCompleta.Checked And m_oFrm.chkReformaParcial.Checked And Not m_oFrm.chkDemolicionParcial.Checked Then
                            dCe = oRowCoeficientes.Item("Porcentaje_Reforma_Parcial")
                        End If

                        'Proyecto de Obra Nueva y Reforma (49%)
                        If m_oFrm.chkObraNueva.Checked And (m_oFrm.chkReformaCompleta.Checked Or m_oFrm.chkReformaParcial.Checked) Then
                            dCe = oRowCoeficientes.Item("Porcentaje_Obra_Nueva_Y_Reforma")
                        End If

                        'Proyecto de Obra Nueva y Demolición (53,5%)
                        If m_oFrm.chkObraNueva.Checked And m_oFrm.chkDemolicionParcial.Checked Then
                            dCe = oRowCoeficientes.Item("Porcentaje_Obra_Nueva_Y_Demolicion")
                        End If

                        'Proyecto de Reforma con cambio de uso (40%)
                        If m_oFrm.chkCambioUso.Checked Then
                            dCe = oRowCoeficientes.Item("Porcentaje_Estructura_Cambio_Uso")
                        End If

                        'Proyecto de demolicion parcial (5%)
                        If m_oFrm.chkDemolicionParcial.Checked Then
                            dCe = dCe + oRowCoeficientes.Item("Porcentaje_Estructura_Demolicion_Parcial")
                        End If

                End Select
            End If
            Return dCe
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    Private Function CalculaCo() As Double
        Dim dCo As Double = 0
        Dim dCoReformasParciales As Double = 0
        Dim dCoInstalaciones As Double = 0

        Dim i As Integer
        Dim iIdReformaParcial As Integer
        Dim iIdReformaInstalaciones As Integer
        Dim oRowReformaParcial As DataRow
        Dim oRowReformaInstalacion As DataRow
        Dim dProporcion As Double

        Try

            ' Read before the chkEdificacion test, so an empty coefficients table throws even
            ' when the result would be 0.
            Dim oRowCoeficientes As DataRow = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)

            'Sólo calculamos Co para los casos en los que ha marcado edificación
            'ya que en otro caso, el Co=0
            If m_oFrm.chkEdificacion.Checked Then

                'El factor de cuantificación de los trabajos efectuados del coste en el proyecto de reforma será 1 si es un proyecto de
                'reforma total, pero para reformas parciales dependerá de las reformas parciales elegidas
                If m_oFrm.chkReformaParcial.Checked AndAlso Not m_oFrm.chkReformaCompleta.Checked Then

                    dProporcion = 1

                    'Si introduce una reforma parcial deberá marcar necesariamente alguna de la lista de checks
                    'El checklist muestra las reformas parciales elegidas
                    'Para cada elemento calculamos el porcentaje que le corresponde 
                    For i = 0 To m_oFrm.checkedListReformasParciales.CheckedItems.Count - 1
                        iIdReformaParcial = m_oFrm.checkedListReformasParciales.CheckedItems(i)("Id_Reforma_Parcial")

                        'Si se ha elegido alguna reforma!=9 (ningún tipo) demás de la reforma 9 calculamos el valor de la misma
                        If iIdReformaParcial <> 9 Then

                            oRowReformaParcial = m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES).Select("Tipos_Reformas_Parciales.Id_Reforma_Parcial = " & iIdReformaParcial)(0)

                            If m_oFrm.chkCambioUso.Checked Then
                                dCoReformasParciales = dCoReformasParciales + oRowReformaParcial.Item("Porcentaje_Con_Cambio_uso")
                            Else
                                dCoReformasParciales = dCoReformasParciales + oRowReformaParcial.Item("Porcentaje_Sin_Cambio_uso")
                            End If
                        End If
                    Next

                    'Ahora calculamos el Co para las reformas parciales de instalaciones
                    If EsReformaInstalaciones() Then
                        For i = 0 To m_oFrm.CheckedListTiposInstalaciones.CheckedItems.Count - 1
                            iIdReformaInstalaciones = m_oFrm.CheckedListTiposInstalaciones.CheckedItems(i)("Id_Reforma_Parcial_Instalacion")
                            oRowReformaInstalacion = m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES_INSTALACIONES).Select("Tipos_Reformas_Parciales_Instalaciones.Id_Reforma_Parcial_instalacion = " & iIdReformaInstalaciones)(0)

                            If m_oFrm.chkCambioUso.Checked Then
                                dCoInstalaciones = dCoInstalaciones + oRowReformaInstalacion.Item("Porcentaje_Con_Cambio_uso")
                            Else
                                dCoInstalaciones = dCoInstalaciones + oRowReformaInstalacion.Item("Porcentaje_Sin_Cambio_uso")
                            End If
                        Next
                    End If

                    ' Example: partial reforms 10 + 5, installations 3 and extra percentage 2
                    ' give Co = 20.
                    dCoReformasParciales = dCoReformasParciales + dCoInstalaciones

                    'Sobre la superficie de las reformas añadimos un porcentaje extra por el tipo de reforma y cambio/sin cambio de uso segun tabla de tipos
                    If m_oFrm.chkCambioUso.Checked Then
                        dCoReformasParciales = dCoReformasParciales + oRowCoeficientes.Item("Porcentaje_Extra_Reforma_Parcial_Con_Cambio_Uso")
                    Else
                        dCoReformasParciales = dCoReformasParciales + oRowCoeficientes.Item("Porcentaje_Extra_Reforma_Parcial_Sin_Cambio_Uso")
                    End If

                    'multiplicamos la proporción de tarbajos que se ejecuta por el porcentaje calculado por la /las reformas parciales
                    dCo = dProporcion * dCoReformasParciales
                Else
                    'Caso de reforma total
                    If m_oFrm.chkReformaCompleta.Checked Then
                        dCo = 1
                    End If
                End If

            End If

            Return dCo
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    Private Function CalculaCd() As Double

        Dim dCd As Double = 100

        Dim sTipoProyectoParcial As Integer = 0
        ' Starts at 0, so with no modification and no new document Cd is 0, not the full
        ' proportion.
        Dim dMultiplicadorComplejidadDocumentacion As Double = 0
        Dim oRowCoeficientes As DataRow

        Try

            'Definimos aquí e valor sobre el que se calcula 
            'el cu. Esta proporción siempre será igual al pe
            dCd = m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Proporcion_PE")

            'Si el pe es 0 el cu será el 100%
            If dCd = 0 Then
                dCd = 100
            End If

            'La reducción depede del tipo de proyecto parcial que se presente, aplicándose el porcentaje correspondiente

            'Proyecto parcial modificado (No Sustancial) x 20% Reduccion
            'Proyecto parcial modificado (No Sustancial) y Nuevo 100 % Reduccion
            If m_oFrm.CheckBoxModificacions.Checked AndAlso m_oFrm.CheckBoxCambiosEdif.Checked AndAlso m_oFrm.rbtModificacionesNoSustanciales.Checked AndAlso Not m_oFrm.CheckBoxNuevoDocumento.Checked Then
                dMultiplicadorComplejidadDocumentacion = 0
            End If

            'Proyecto parcial modificado (Sustancial) y Nuevo
            If m_oFrm.CheckBoxNuevoDocumento.Checked Then
                If m_oFrm.CheckBoxModificacions.Checked AndAlso m_oFrm.CheckBoxCambiosEdif.Checked AndAlso m_oFrm.rbtModificacionesSustanciales.Checked Then
                    dMultiplicadorComplejidadDocumentacion = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0).Item("Porcentaje_Reduccion_Modificado_Sustancial_Y_Nuevo")
                Else
                    dMultiplicadorComplejidadDocumentacion = 1
                End If
            Else

                'Proyecto parcial modificado (Sustancial) x 100 % Reduccion
                If m_oFrm.CheckBoxModificacions.Checked AndAlso m_oFrm.CheckBoxCambiosEdif.Checked AndAlso m_oFrm.rbtModificacionesSustanciales.Checked Then
                    dMultiplicadorComplejidadDocumentacion = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0).Item("Porcentaje_Reduccion_Modificado_Sustancial")
                End If

            End If

            ' Proportion_PE is a percentage: PE 60 with multiplier 1 gives Cd = 0.6, and PE 0
            ' is treated as 100, giving 1.
            dCd = dMultiplicadorComplejidadDocumentacion * dCd / 100

            Return dCd
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Returns the sum of fixed difficulties only when every checked reform has one. The first
    ''' reform with a DBNull Dificultad_Fija resets the sum to 0 and sets the ByRef table to
    ''' Nothing. With nothing checked it returns 0 and an empty table, not Nothing. If
    ''' chkReformaParcial is unchecked the table is left as the caller passed it.
    ''' </summary>
    Private Function dCalculoSoloReformasParcialesDeElementosConDificultadFija(ByRef dtElementosReformaParcial As DataTable) As Double
        Dim dDificultadFija As Double = 0

        Dim i As Integer
        Dim iIdReformaParcial As Integer
        Dim oRowReformaParcial As DataRow
        Dim oRowElementoReformaParcial As DataRow

        Try

            If m_oFrm.chkReformaParcial.Checked Then

                dtElementosReformaParcial = New DataTable
                ' Columns added without a type are String, so Valor holds text despite the
                ' CDbl below.
                dtElementosReformaParcial.Columns.Add("Id_Reforma")
                dtElementosReformaParcial.Columns.Add("Valor")

                'Para cada elemento en la tabla la dificultad aportada será la que aporten las reformas marcadas
                'Para cada una de las reformas calculamos el porecentaje que aporta
                For i = 0 To m_oFrm.checkedListReformasParciales.CheckedItems.Count - 1
                    iIdReformaParcial = m_oFrm.checkedListReformasParciales.CheckedItems(i)("Id_Reforma_Parcial")

                    oRowReformaParcial = m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES).Select("Tipos_Reformas_Parciales.Id_Reforma_Parcial = " & iIdReformaParcial)(0)

                    'Si tiene dificultad fija
                    If Not oRowReformaParcial.Item("Dificultad_Fija") Is System.DBNull.Value Then
                        'la sumamos
                        dDificultadFija = dDificultadFija + oRowReformaParcial.Item("Dificultad_Fija")

                        oRowElementoReformaParcial = dtElementosReformaParcial.NewRow
                        ' The id column is read under its table-prefixed name, the same name
                        ' the Select above filters on.
                        oRowElementoReformaParcial.Item("Id_Reforma") = oRowReformaParcial.Item("Tipos_Reformas_Parciales.Id_Reforma_Parcial")
                        oRowElementoReformaParcial.Item("Valor") = CDbl(oRowReformaParcial.Item("Dificultad_Fija"))
                        dtElementosReformaParcial.Rows.Add(oRowElementoReformaParcial)

                    Else
                        dDificultadFija = 0
                        dtElementosReformaParcial = Nothing
                        Exit For
                    End If
                Next
            End If

            Return dDificultadFija
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Unlike dCalculoSoloReformasParcialesDeElementosConDificultadFija, this adds the fixed
    ''' difficulty of the reforms that have one and skips the rest. For fixed 3, fixed 2 and one
    ''' variable it returns 5 where that method returns 0.
    ''' </summary>
    Private Function dCalculoReformasParcialesDeElementosConDificultadFija() As Double
        Dim dDificultadFija As Double = 0

        Dim i As Integer
        Dim iIdReformaParcial As Integer
        Dim oRowReformaParcial As DataRow

        Try
            If m_oFrm.chkReformaParcial.Checked Then
                'Para cada elemento en la tabla la dificultad aportada será la que aporten las reformas marcadas
                'Para cada una de las reformas calculamos el porecentaje que aporta
                For i = 0 To m_oFrm.checkedListReformasParciales.CheckedItems.Count - 1
                    iIdReformaParcial = m_oFrm.checkedListReformasParciales.CheckedItems(i)("Id_Reforma_Parcial")

                    oRowReformaParcial = m_dSetTipos.Tables(TABLA_TIPOS_REFORMAS_PARCIALES).Select("Tipos_Reformas_Parciales.Id_Reforma_Parcial = " & iIdReformaParcial)(0)

                    'Si tiene dificultad fija
                    If Not oRowReformaParcial.Item("Dificultad_Fija") Is System.DBNull.Value Then
                        'la sumamos
                        dDificultadFija = dDificultadFija + oRowReformaParcial.Item("Dificultad_Fija")
                    Else
                        'Si ha marcado reformas parciales de elementos con dificultad fija y dificultad variable
                        'Sumamos 0 en las de dificultad fija y se sumará lo proporcional en las de dificultad variable
                        dDificultadFija = dDificultadFija + 0
                    End If
                Next
            End If

            Return dDificultadFija
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function


#End Region


#Region "Enumeraciones"

    Private Enum TiposCalculoCu
        ObraNueva
        Reforma
        ObraNueva_A
        Reforma_A
        Completo
    End Enum

    ''' <summary>
    ''' Values are explicit, so reordering members does not change them.
    ''' </summary>
    Private Enum EstadoFilaSuperficie
        Normal = 0
        Nueva = 1
        Modificada = 2
        Eliminada = 3
    End Enum

    ''' <summary>
    ''' Members number from 0 in declaration order, so inserting or reordering one shifts every
    ''' later value.
    ''' </summary>
    Private Enum ColumnasSuperficies
        Id_Superficie
        Id_Expediente
        Id_Documento
        Id_Fila_Transformacion
        Fecha_Eliminacion
        Nivel 'Para saber si es un sótano, planta baja o planta alta
        Id_Uso 'Identificador del uso en la tabla de tipos
        Uso
        Uso_Corto
        Numero_Plantas
        Id_Tipo_Planta
        Es_Reforma
        Es_Sup_No_Requiere_Rev_Normativa
        Superficie
    End Enum


#End Region


#Region "Delegados"

    'Define Delegate.
    Public Delegate Sub FormShowEventHandler(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

End Class
