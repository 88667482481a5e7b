Option Explicit On

Imports Generic
Imports Generic.Forms
Imports Generic.FormsC
Imports Generic.Resources
Imports Syncfusion.Grid
Imports Syncfusion.Windows.Forms.Grid
Imports Gui.Forms
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.GestionEconomica

Partial Public Class FormDatosTecnicosNuevoCalculoCode
#Region "Propiedades y variables a nivel de formulario"

#End Region
#Region "Calculos de target complejidad"
	''' <summary>
	''' This returns the complexity amount. The order of checks is fixed price, then fixed
	''' difficulty, then fixed-difficulty assembly, then the surface-based Cu, then singular
	''' elements. It also sets the form-level structure and works factors that CalculaCu reads.
	''' </summary>
	Public Function CalculaComplejidadObsolete() As Double
		' Cálculo de target complejidad (T1, T2, Ka)
		Dim dTargetTotal As Double
		Dim dTargetTotalAux As Double = 0
		Dim dComplejidad As Double
		Dim dComplejidadADescontarParcial As Double = 0
		Dim dCd As Double
		Dim dCv As Double
		Dim dCeCo As Double
		Dim dImporteModificaciones As Double = 0
		Dim dImporteElemSingulares As Double = 0
		Dim iInd As Integer
		Dim iIdElemSing As Integer
		Dim rwEle As DataRow
		Dim dtClon As DataTable
		Dim dvClon As DataView
		Dim dPorc As Double
		Dim dtMontaje As DataTable = Nothing
		Dim dImporteMontaje As Double
		Dim dvUsos As DataView
		Dim iUsos As Integer

		Try
			' A fixed price leaves no complexity to charge.
			If (m_bPrecioFijo) Then
				Return 0
			End If
			' With fixed difficulty the title's Dificultad is returned unless the document is
			' a modification, which yields 0. Both tables need a row 0.
			If (m_bDificultadFija) Then
				If (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Modificaciones") = 1) Then
					Return 0
				Else
					Return CDbl(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Dificultad"))
				End If
			End If

			dImporteMontaje = dCalculoSoloReformasParcialesDeElementosConDificultadFija(dtMontaje)
			' A partial assembly of a fixed-difficulty element with no full reform or new work
			' is priced only from that amount times Cd.
			If (dImporteMontaje > 0 AndAlso Not m_oFrm.chkReformaCompleta.Checked AndAlso Not m_oFrm.chkObraNueva.Checked) Then
				'Sólo se hace una reforma parcial de montaje de un elemento con dificultad fija
				dTargetTotal = dImporteMontaje * CalculaCd()
			ElseIf (dCalculoReformasParcialesDeElementosConDificultadFija() > 0 AndAlso Not m_oFrm.chkReformaCompleta.Checked AndAlso Not m_oFrm.chkObraNueva.Checked) And m_oFrm.GridSuperficies.Binder.RecordCount = 0 Then
				'hay una reforma parcial de montaje de un elemento con dificultad fija y sin fincas asociadas
				dTargetTotal = dCalculoReformasParcialesDeElementosConDificultadFija() * CalculaCd()
			Else
				'Si no es carga de un elemento singular, ni el montaje de un elemento con coste fijado por Tortafen
				'calculo la Cd y los tipos de complejidad
				Dim bEsObraNueva As Boolean = False
				Dim dCeNP As Double = 0
				Dim dCeRE As Double = 0
				dCd = CalculaCd()
				m_dFactorEstructura = CalculaCe(TiposCalculoCu.Completo)
				m_dFactorEstructuraObraNueva = CalculaCe(TiposCalculoCu.ObraNueva)
				m_dFactorEstructuraReforma = CalculaCe(TiposCalculoCu.Reforma)
				m_dFactorObra = CalculaCo()
				' New work takes its full Cu unless pure change of use replaces this factor.
				m_dFactorObraObraNueva = 1
				m_dFactorObraReforma = CalculaCo()

				'Si es cambio de uso puro hay que aplicar a todo la obra nueva pero sólo un factor del 10% por obra
				If (m_oFrm.chkCambioUso.Checked AndAlso Not m_oFrm.chkReformaParcial.Checked AndAlso Not m_oFrm.chkReformaCompleta.Checked AndAlso Not m_oFrm.chkObraNueva.Checked) Then
					m_dFactorObraObraNueva = CDbl(m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)("Porcentaje_Estructura_Cambio_Uso"))
					m_dFactorObraReforma = 0
					m_dFactorEstructuraObraNueva = CDbl(m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)("Porcentaje_Obra_Nueva"))
					m_dFactorEstructuraReforma = 0
				End If
				If (m_oFrm.chkDemolicionParcial.Checked) Then
					m_dFactorEstructuraDemolicionParcial = CDbl(m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)("Porcentaje_Estructura_Demolicion_Parcial"))
				Else
					m_dFactorEstructuraDemolicionParcial = 0
				End If

				'Evaluo Cu, según los valores introducidos en la tabla de complejidad
				dComplejidad = CalculaCu()
				'cálculo por coef corrector
				dComplejidad *= dCd

				'descuento por restar la parte proporcional complejidad por haber presentado ya los metros en 
				'parcial
				dTargetTotalAux = CalculaComplejidadADescontarPorParcialYaVisada(dComplejidad)
				' Only a positive discount is subtracted, and a zero or negative one leaves
				' the amount unchanged.
				If (dTargetTotalAux > 0) Then
					dComplejidad -= dTargetTotalAux
				End If
				dTargetTotal = dComplejidad
			End If

			'Si tengo elementos singulares calculo el target de elementos singulares
			'y lo sumo al target obtenido previamente
			If m_oFrm.CheckedListElementosSingulares.Visible Then
				' Without Edificacion, the surface-based amount is dropped and only singular
				' elements are priced.
				If (Not m_oFrm.chkEdificacion.Checked) Then
					dTargetTotal = 0
				End If
				dImporteModificaciones = dTargetTotal
				'Genero un dataview con los elementos singulares seleccionados
				'para ordenarlo en función de sus valores de porcentaje
				dtClon = m_dSetTipos.Tables(TABLA_TIPOS_ELEMENTOS_SINGULARES).Clone
				For iInd = 0 To m_oFrm.CheckedListElementosSingulares.CheckedItems.Count - 1
					iIdElemSing = CInt(m_oFrm.CheckedListElementosSingulares.CheckedItems(iInd)(0))
					rwEle = m_dSetTipos.Tables(TABLA_TIPOS_ELEMENTOS_SINGULARES).Select("Tipos_Elementos_Singulares.Id_Elemento_Singular = " & iIdElemSing)(0)
					dtClon.Rows.Add(rwEle.ItemArray)
				Next

				'Calculo el porcentaje de afección
				Dim dPorcOtros As Double
				Try
					' If the coefficient is missing or unreadable, half of the amount applies.
					dPorcOtros = CDbl(m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)("Porcentaje_Aplicacion_Otros_Elementos_Singulares"))
				Catch ex As Exception
					dPorcOtros = 0.5
				End Try
				dvClon = New DataView(dtClon)
				'Ordeno por la columna porcentaje
				dvClon.Sort = "Porcentaje DESC"
				'Recorro el dataview ordenado
				For iInd = 0 To dvClon.Table.Rows.Count - 1

					' The element with the highest percentage is priced in full. When there is
					' a surface amount, whichever of the two is smaller is reduced by
					' dPorcOtros. Example: surface 1000 and first element 300 become 1000 +
					' 150.
					If (iInd = 0) Then
						'Si es el primero, obtengo el porcentaje sobre el importe de obra mayor
						dImporteElemSingulares = CDbl(dvClon(iInd)("porcentaje")) * CalculaCd()
						'Se aplica el porcentaje de afección al menor de los dos importes
						If dImporteModificaciones > 0 Then
							If dImporteModificaciones > dImporteElemSingulares Then
								dImporteElemSingulares *= dPorcOtros
							Else
								dImporteModificaciones *= dPorcOtros
							End If
						End If
					Else
						' Every other element is reduced by dPorcOtros. Example: 20 with Cd 10
						' adds 20*0.5*10 = 100.
						dImporteElemSingulares += (CDbl(dvClon(iInd)("porcentaje")) * dPorcOtros * CalculaCd())
					End If
				Next
				dTargetTotal = dImporteModificaciones + dImporteElemSingulares
			End If

			' If the work-type group is shown but no work type is ticked, nothing is charged,
			' even when singular elements were priced.
			If (m_oFrm.GroupBoxTipoObra.Visible _
				And Not m_oFrm.chkReformaCompleta.Checked _
				And Not m_oFrm.chkObraNueva.Checked _
				And Not m_oFrm.chkReformaParcial.Checked _
				And Not m_oFrm.chkCambioUso.Checked _
				And Not m_oFrm.chkDemolicionParcial.Checked _
				And Not m_oFrm.chkElementosSingulares.Checked) Then
				dTargetTotal = 0
			End If

			Return dTargetTotal

		Catch oEx As Log.LogSavedException
			Throw oEx
		Catch oEx As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)
			Throw New Log.LogSavedException
		Finally
		End Try

	End Function
	''' <summary>
	''' This builds per-use areas from GridSuperficies and turns them into Cu and Ce. It returns
	''' works Cu plus the averaged structure share and updates the area totals. The factors set
	''' by CalculaComplejidadObsolete must be assigned before this runs.
	''' </summary>
	Private Function CalculaCu() As Double
		'Cálculo de target complejidad (T1, T2, Ka)
		Dim dCeNP As Double = 0
		Dim dCeRE As Double = 0
		Dim dCdNP As Double = 0
		Dim dCdRE As Double = 0
		Dim dCuNP As Double
		Dim iFila As Integer
		Dim iColumna As Integer
		Dim dSuperficie As Double
		Dim iUsos As Integer
		Dim dvUsos As DataView
		Dim rwComplejidad As DataRow
		Dim iTipoCalculo As TiposCalculoCu

		Try
			' These totals are accumulators, so they must be reset on every call or repeated
			' calculations would add up.
			m_dCdv = 0
			m_dSuperficieTotalVivienda = 0
			m_dSuperficieTotalNP = 0
			m_dSuperficieTotalRE = 0
			m_dSuperficieTotal = 0
			m_dSuperficieTotalNP_A = 0
			m_dSuperficieTotalRE_A = 0
			m_iUsosDistintos = 0

			' The table is rebuilt on each call, and CalculaCe/CalculaCo are not given it
			' here.
			m_dtComplejidad = New DataTable
			m_dtComplejidad.Columns.Add("Id_Uso", Type.GetType("System.Int32"))
			m_dtComplejidad.Columns.Add("SuperficieNP", Type.GetType("System.Double"))
			m_dtComplejidad.Columns.Add("SuperficieRE", Type.GetType("System.Double"))
			m_dtComplejidad.Columns.Add("SuperficieNP_A", Type.GetType("System.Double"))
			m_dtComplejidad.Columns.Add("SuperficieRE_A", Type.GetType("System.Double"))
			m_dtComplejidad.Columns.Add("CuNP", Type.GetType("System.Double"))
			m_dtComplejidad.Columns.Add("CuRE", Type.GetType("System.Double"))
			m_dtComplejidad.Columns.Add("CuNP_RE", Type.GetType("System.Double"))
			m_dtComplejidad.Columns.Add("CeNP", Type.GetType("System.Double"))
			m_dtComplejidad.Columns.Add("CeRE", Type.GetType("System.Double"))

			With Me.m_oFrm.GridSuperficies
				For iFila = 0 To .Binder.RecordCount - 1
					' Rows with any value in column 5 are left out of every total and of the
					' Cu.
					If (.Item(iFila + 1, 5).CellValue Is DBNull.Value) Then
						dvUsos = m_dSetTipos.Tables(TABLA_TIPOS_USO).DefaultView
						'Obtengo el tipo de cálculo que toca con la fila
						If .Item(iFila + 1, 12).CellValue Is DBNull.Value Then
							iTipoCalculo = TiposCalculoCu.ObraNueva
							If (Not .Item(iFila + 1, 13).CellValue Is DBNull.Value) Then
								If (CStr(.Item(iFila + 1, 13).CellValue) = CStr(1)) Then
									iTipoCalculo = TiposCalculoCu.ObraNueva_A
								End If
							End If
						Else
							If (CStr(.Item(iFila + 1, 12).CellValue) = CStr(1)) Then
								iTipoCalculo = TiposCalculoCu.Reforma
								If (Not .Item(iFila + 1, 13).CellValue Is DBNull.Value) Then
									If (CStr(.Item(iFila + 1, 13).CellValue) = CStr(1)) Then
										iTipoCalculo = TiposCalculoCu.Reforma_A
									End If
								End If
							Else
								iTipoCalculo = TiposCalculoCu.ObraNueva
								If (Not .Item(iFila + 1, 13).CellValue Is DBNull.Value) Then
									If (CStr(.Item(iFila + 1, 13).CellValue) = CStr(1)) Then
										iTipoCalculo = TiposCalculoCu.ObraNueva_A
									End If
								End If
							End If
						End If

						'Hay que recorrer todas las columnas que representan cada uno de los usos
						For iColumna = 14 To CType(.Binder.DataSource.columns.count, Integer) - 1
							'Calculo el multiplicador, independientemente de ser afectado o no por el factor de obra
							If (.Item(iFila + 1, 10).CellValue Is DBNull.Value) Then
								' If column 10 is empty, the floor is counted once.
								iUsos = 1
							Else
								iUsos = CType(.Item(iFila + 1, 10).CellValue, Integer)
							End If

							dSuperficie = 0
							dCuNP = 0

							'Obtengo el importe de la superficie estándar multiplicando su superficie real por su valor estándar
							If .Item(iFila + 1, iColumna + 1).CellValue Is DBNull.Value Then
								dSuperficie = 0
							Else
								dSuperficie = CDbl(.Item(iFila + 1, iColumna + 1).CellValue)
							End If

							' Repeated floors are weighted for Cu but counted in full for the
							' totals. Example: 100 m² on 3 floors with a multiplier of 0.5
							' gives dCuNP = 100 + 100*2*0.5 = 200, while the totals below
							' receive 300.
							dCuNP = dSuperficie + dSuperficie * (iUsos - 1) * m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)("Multiplicador_Plantas_Repetidas")
							dSuperficie *= iUsos

							'No los voy a afectar por el factor de obra
							If m_UsosVivienda.Contains(CType(m_lUsos.Item(.Item(0, iColumna + 1).Text), Integer)) Then
								m_dSuperficieTotalVivienda += dSuperficie
							End If
							m_dSuperficieTotal += dSuperficie
							Select Case iTipoCalculo
								Case TiposCalculoCu.ObraNueva
									m_dSuperficieTotalNP += dSuperficie
								Case TiposCalculoCu.Reforma
									m_dSuperficieTotalRE += dSuperficie
								Case TiposCalculoCu.ObraNueva_A
									m_dSuperficieTotalNP_A += dSuperficie
								Case TiposCalculoCu.Reforma_A
									m_dSuperficieTotalRE_A += dSuperficie
							End Select

							' Only positive areas create or update a row, so m_dtComplejidad
							' holds only uses that have area.
							If dCuNP > 0 Then
								'Si tengo una superficie a calcular la recorro en el grid buscando si 
								' la columna debe ser calculada o no
								If m_dtComplejidad.Select("Id_Uso = " & m_lUsos.Item(.Item(0, iColumna + 1).Text)).Length > 0 Then
									'Hay valores ya introducidos, las sumo a las obtenidas de la superficie actual
									Select Case iTipoCalculo
										Case TiposCalculoCu.ObraNueva
											rwComplejidad = m_dtComplejidad.Select("Id_Uso = " & m_lUsos.Item(.Item(0, iColumna + 1).Text))(0)
											rwComplejidad("SuperficieNP") = rwComplejidad("SuperficieNP") + dCuNP
										Case TiposCalculoCu.Reforma
											rwComplejidad = m_dtComplejidad.Select("Id_Uso = " & m_lUsos.Item(.Item(0, iColumna + 1).Text))(0)
											rwComplejidad("SuperficieRE") = rwComplejidad("SuperficieRE") + dCuNP
										Case TiposCalculoCu.ObraNueva_A
											rwComplejidad = m_dtComplejidad.Select("Id_Uso = " & m_lUsos.Item(.Item(0, iColumna + 1).Text))(0)
											rwComplejidad("SuperficieNP_A") = rwComplejidad("SuperficieNP_A") + dCuNP
										Case TiposCalculoCu.Reforma_A
											rwComplejidad = m_dtComplejidad.Select("Id_Uso = " & m_lUsos.Item(.Item(0, iColumna + 1).Text))(0)
											rwComplejidad("SuperficieRE_A") = rwComplejidad("SuperficieRE_A") + dCuNP
									End Select
								Else
									'No hay valores ya introducidos, los creo
									rwComplejidad = m_dtComplejidad.NewRow
									rwComplejidad("Id_Uso") = m_lUsos.Item(.Item(0, iColumna + 1).Text)
									Select Case iTipoCalculo
										Case TiposCalculoCu.ObraNueva
											rwComplejidad("SuperficieNP") = dCuNP
											rwComplejidad("SuperficieRE") = 0
											rwComplejidad("SuperficieNP_A") = 0
											rwComplejidad("SuperficieRE_A") = 0
										Case TiposCalculoCu.Reforma
											rwComplejidad("SuperficieNP") = 0
											rwComplejidad("SuperficieRE") = dCuNP
											rwComplejidad("SuperficieNP_A") = 0
											rwComplejidad("SuperficieRE_A") = 0
										Case TiposCalculoCu.ObraNueva_A
											rwComplejidad("SuperficieNP") = 0
											rwComplejidad("SuperficieRE") = 0
											rwComplejidad("SuperficieNP_A") = dCuNP
											rwComplejidad("SuperficieRE_A") = 0
										Case TiposCalculoCu.Reforma_A
											rwComplejidad("SuperficieNP") = 0
											rwComplejidad("SuperficieRE") = 0
											rwComplejidad("SuperficieNP_A") = 0
											rwComplejidad("SuperficieRE_A") = dCuNP
									End Select
									m_dtComplejidad.Rows.Add(rwComplejidad)
								End If
								'Localizo el uso de la columna actual
								rwComplejidad = m_dtComplejidad.Select("Id_Uso = " & m_lUsos.Item(.Item(0, iColumna + 1).Text))(0)
								dvUsos.RowFilter = "Id_Uso = " & m_lUsos.Item(.Item(0, iColumna + 1).Text)
								If dvUsos(0)("Seguridad") > dSuperficie Then
									' The warning fires only while this floor holds all of the
									' use's NP+RE area, that is when the use first appears. It
									' also needs an area below the use's Seguridad value.
									If rwComplejidad("SuperficieNP") + rwComplejidad("SuperficieRE") = dSuperficie Then
										If m_bComprobarMargenSeguridad Then
											Dim sLit As String = "Planta: " & .Item(iFila + 1, 11).FormattedText & " - Uso: " & dvUsos(0)("Nombre_Corto") & vbCrLf & ResourcesPool.GetString("TextVerificarSuperficieUso")
											WinMsgForm.ShowMsg(sLit)
										End If
									End If
								End If
							End If
						Next
					End If
				Next
			End With

			Dim dvalor_minimo_cu_a As Double
			Try
				dvalor_minimo_cu_a = CDbl(m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)("Valor_Minimo_Cu_A"))
			Catch ex As Exception
				'Para el caso de tablas de tipos en los que no está este valor, aplicamos el valor inicial
				dvalor_minimo_cu_a = 40
			End Try

			'Una vez he cargado la tabla de complejidad con todas las superficies
			'realizo la verificación del valor Cu y calculo los parciales de Ce
			dvUsos = m_dSetTipos.Tables(TABLA_TIPOS_USO).DefaultView
			For Each rwComplejidad In m_dtComplejidad.Rows

				rwComplejidad("CuNP") = CalculaCuSuperficieUso(CInt(rwComplejidad("Id_Uso")), CDbl(rwComplejidad("SuperficieNP")))
				rwComplejidad("CuRE") = CalculaCuSuperficieUso(CInt(rwComplejidad("Id_Uso")), CDbl(rwComplejidad("SuperficieRE")))
				rwComplejidad("CuNP_RE") = CalculaCuSuperficieUso(CInt(rwComplejidad("Id_Uso")), CDbl(rwComplejidad("SuperficieNP") + rwComplejidad("SuperficieRE")))

				' The surfaces flagged in column 13 are used only when a use has neither
				' new-work nor reform Cu. Otherwise they add nothing to Cu.
				If CBool(rwComplejidad("CuNP") = 0 And rwComplejidad("CuRE") = 0) Then
					'D9520 D9521:
					'Para verificar si la apliación de un arquitecto a modificiones a varias habitaciones 
					'de una edificación antes terminada, obtiene un valor inferior al menor permitido, 
					'cargó parte o todas las superficies con la casilla de Tipos de Obra sin 
					'seleccionar.En este caso, toda la obra se pasará a modificaciones y se calculará 
					'el Cu mínimo para m modificacioneas
					rwComplejidad("CuNP") += CalculaCuSuperficieUso(CInt(rwComplejidad("Id_Uso")), CDbl(rwComplejidad("SuperficieNP_A")), True)
					rwComplejidad("CuRE") += CalculaCuSuperficieUso(CInt(rwComplejidad("Id_Uso")), CDbl(rwComplejidad("SuperficieRE_A")), True)
					rwComplejidad("CuNP_RE") += CalculaCuSuperficieUso(CInt(rwComplejidad("Id_Uso")), CDbl(rwComplejidad("SuperficieNP_A") + rwComplejidad("SuperficieRE_A")), True)
				End If
				rwComplejidad("CeNP") = (m_dFactorEstructuraObraNueva * m_dFactorObraObraNueva + m_dFactorEstructuraDemolicionParcial) * rwComplejidad("CuNP")
				' Reform structure share is taken on the combined new-plus-reform Cu and then
				' the new-work part is removed. Example: with CuNP 10, CuNP_RE 25, reform
				' structure factor 0.2, reform works factor 0.5 and no demolition, CeRE =
				' 0.1*25 - 0.2*10*0.5 = 1.5.
				rwComplejidad("CeRE") = (m_dFactorEstructuraReforma * m_dFactorObraReforma + m_dFactorEstructuraDemolicionParcial) * rwComplejidad("CuNP_RE") - (m_dFactorEstructuraReforma + m_dFactorEstructuraDemolicionParcial) * rwComplejidad("CuNP") * m_dFactorObraReforma
				rwComplejidad("CuNP") *= m_dFactorObraObraNueva
				' This reads CuNP after the previous line has scaled it by the new-work works
				' factor, while the two Ce lines above use the unscaled value. Moving these
				' lines changes the result.
				rwComplejidad("CuRE") = (rwComplejidad("CuNP_RE") - rwComplejidad("CuNP")) * m_dFactorObraReforma
				dCdNP = CDbl(dCdNP + rwComplejidad("CuNP"))
				dCdRE = CDbl(dCdRE + rwComplejidad("CuRE"))
				dCeNP = CDbl(dCeNP + rwComplejidad("CeNP"))
				dCeRE = CDbl(dCeRE + rwComplejidad("CeRE"))

				'Calculo el número de usos distintos
				dvUsos.RowFilter = "Id_Uso = " & rwComplejidad("Id_Uso")
				' Only uses with Uso_Edificacion = 1 count toward the divisor.
				If CInt(dvUsos(0)("Uso_Edificacion")) = 1 Then
					m_iUsosDistintos += 1
				End If

			Next
			' This keeps the divisor at least 1 when no use counts as a building use or the
			' table is empty.
			m_iUsosDistintos = CInt(IIf(m_iUsosDistintos = 0, 1, m_iUsosDistintos))
			' Structure shares are averaged over the distinct building uses, and the works Cu
			' is summed. Example: CuNP 40, CuRE 20, Ce total 12 over 2 uses gives 40 + 20 + 6
			' = 66.
			m_dCdv = dCdNP + dCdRE + (dCeNP + dCeRE) / m_iUsosDistintos
			' This side effect shows the total area on the form, including the _A surfaces.
			m_oFrm.txtSuperficie.DecimalNumber = m_dSuperficieTotal

			Return m_dCdv

		Catch oEx As Log.LogSavedException
			Throw oEx
		Catch oEx As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)
			Throw New Log.LogSavedException
		End Try
	End Function
	''' <summary>
	''' This is the normal case, calling the three-argument overload with False.
	''' </summary>
	Private Function CalculaCuSuperficieUso(ByVal iIdUso As Integer, ByVal dSuperficie As Double) As Double
		Try
			Return Me.CalculaCuSuperficieUso(iIdUso, dSuperficie, False)
		Catch oEx As Log.LogSavedException
			Throw oEx
		Catch oEx As Exception
			Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)
			Throw New Log.LogSavedException
		End Try
	End Function
#End Region
End Class
