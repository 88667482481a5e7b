' Works out the complexity coefficient of a visa from the technical-data form's checkboxes, the
' surfaces grid and the coefficient tables in m_dSetTipos. CalculaComplejidadObsolete decides
' which path applies: fixed price, fixed difficulty, partial reforms of fixed-difficulty elements,
' or the general surface calculation. The general path first writes the structure, work and
' partial-demolition factors into shared fields, then calls CalculaCu. CalculaCu reads those
' fields while it groups grid surfaces by use and turns them into a Cu value. Singular elements
' and the work-type checkboxes can then replace or zero the result, and every error leaves as a
' single LogSavedException.
Imports Generic.Resources
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Arquitectos.DatosTecnicos
Imports SolteVan.EvlaRex.RegistroDocumental.DatosTecnicos

Partial Public Class FormDatosTecnicosCode

#Region "Declaraciones"

#End Region

#Region "Métodos asociados a Cálculo de Complejidad"

       '' <summary>
       '' Método que calcula la complejidad de visado por elemento
       '' </summary>
       '' <remarks></remarks>
	Public Function CalculaComplejidadObsolete() As Double
		' The result is returned by assigning to the function name, so later blocks can overwrite
		' what an earlier branch set; explicit Return is used only for the early exits.
		Try
			Dim dComplejidad As Double
			Dim dComplejidadElementoSingular As Double
			Dim dComplejidadOtroElementoSingular As Double
			Dim bDotacionComplejidadCajaInternacional As Boolean
			Dim dComplejidadPorParcial As Double
			Dim dCD As Double = 0.0
			Dim sUso As String
			Dim dfactorDotacion As Double = 0.0
			Dim dFactorSuperficie As Double = 0.0
			Dim dFactorDificultad As Double = 0.0
			Dim dFactorUso As Double = 0.0
			Dim dCMV As Double = 0.0
			Dim iId As Integer
			Dim iPlanta As Integer
			Dim rAux As DataRow
			Dim dtAux As DataTable
			Dim dvAux As DataView
			Dim dValorPorcentajeOtros As Double
			Dim dtOtros As DataTable = Nothing
			Dim dTemp As Double

			' With a fixed price there is no complexity at all, so every other check is skipped.
			If m_bPrecioFijo Then
				Return 0.0
			End If

			' With fixed difficulty the value comes straight from the document title table and is
			' not multiplied by Cd, unless the modifications row is flagged with 1, which gives 0.
			If m_bDificultadFija Then
				If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Modificaciones") = 1 Then
					Return 0.0
				Else
					'' Dificultad fija
					Return CDbl(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Dificultad"))
				End If
			End If

			' Primero comprobamos si es una reforma parcial con dificultad fija, y no tiene parciales no visadas y sin reformas parciales de elementos de dificultad fija
			dTemp = dCalculoSoloReformasParcialesDeElementosConDificultadFija(dtOtros)
			' This path applies only to a partial reform: a positive value combined with reforma
			' completa or obra nueva falls through to the next checks.
			If dTemp > 0.0 AndAlso Not CType(m_oFrm.chkReformaCompleta, System.Windows.Forms.CheckBox).Checked AndAlso Not CType(m_oFrm.chkObraNueva, System.Windows.Forms.CheckBox).Checked Then
				CalculaComplejidadObsolete = (dTemp * CalculaCd())

				' Caso especial que pasa cuando el visado es una reforma parcial con al menos una reforma parcial con elementos de dificultad fija.
				' El cálculo de la complejidad de todas la reformas parciales de elementos de dificultad fija se gestiona a través de la propia pantalla.
				' El cálculo de la complejidad sin dificultad es sobre la superficie.

			ElseIf (dCalculoReformasParcialesDeElementosConDificultadFija() > 0.0 AndAlso Not CType(m_oFrm.chkReformaCompleta, System.Windows.Forms.CheckBox).Checked AndAlso Not CType(m_oFrm.chkObraNueva, System.Windows.Forms.CheckBox).Checked) And (CType(m_oFrm.GridSuperficies, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.RecordCount = 0) Then
				' The second helper is used only when the surfaces grid has no records, because
				' with surfaces present the general calculation must run instead. The helper is
				' evaluated twice, once in the test and once here.
				CalculaComplejidadObsolete = (dCalculoReformasParcialesDeElementosConDificultadFija() * CalculaCd())

			Else
				bDotacionComplejidadCajaInternacional = False
				' Cd is computed once and multiplies the Cu sum below.
				dCD = CalculaCd()

				'' Se calculan los conceptos generales:
				' Estructura
				'' TOTAL
				m_dFactorEstructura = CalculaCe(TiposCalculoCu.Completo)
				'' Obra Nueva
				m_dFactorEstructuraObraNueva = CalculaCe(TiposCalculoCu.ObraNueva)
				'' Reforma
				m_dFactorEstructuraReforma = CalculaCe(TiposCalculoCu.Reforma)

				' Obra
				' Se establecen los valores por defecto.
				m_dFactorObra = CalculaCo()
				' New-build work gets a neutral factor of 1.0 by default; only the change-of-use
				' case below replaces it.
				m_dFactorObraObraNueva = 1.0
				m_dFactorObraReforma = CalculaCo()

				' Pure change of use (no reform and no new build checked) moves all weight to the
				' new-build factors from the coefficient table and zeroes both reform factors.
				' This must happen before CalculaCu, which reads these fields.
				If CType(m_oFrm.chkCambioUso, System.Windows.Forms.CheckBox).Checked _
				AndAlso Not CType(m_oFrm.chkReformaParcial, System.Windows.Forms.CheckBox).Checked _
				AndAlso Not CType(m_oFrm.chkReformaCompleta, System.Windows.Forms.CheckBox).Checked _
				AndAlso Not CType(m_oFrm.chkObraNueva, System.Windows.Forms.CheckBox).Checked Then
					m_dFactorObraObraNueva = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0).Item("Porcentaje_Estructura_Cambio_Uso")
					m_dFactorObraReforma = 0.0
					m_dFactorEstructuraObraNueva = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0).Item("Porcentaje_Obra_Nueva")
					m_dFactorEstructuraReforma = 0.0
				End If

				' Demolición Parcial
				If CType(m_oFrm.chkDemolicionParcial, System.Windows.Forms.CheckBox).Checked Then
					' The partial-demolition factor is added to both structure terms inside
					' CalculaCu, so it has to be 0.0 rather than left stale when the box is
					' unchecked.
					m_dFactorEstructuraDemolicionParcial = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0).Item("Porcentaje_Estructura_Demolicion_Parcial")
				Else
					m_dFactorEstructuraDemolicionParcial = 0.0
				End If

				' CalculaCu also refreshes the surface totals and txtSuperficie as a side effect,
				' so this call must come after the factor fields above are set.
				dComplejidad = CalculaCu
				dComplejidad = dComplejidad * dCD
				' Only a positive discount for partial work already visaed is subtracted; zero or
				' negative values leave the complexity unchanged.
				dComplejidadPorParcial = CalculaComplejidadADescontarPorParcialYaVisada(dComplejidad)
				If dComplejidadPorParcial > 0 Then
					dComplejidad -= dComplejidadPorParcial
				End If

				CalculaComplejidadObsolete = dComplejidad

			End If

			'' Elementos Singulares
			If m_oFrm.CheckedListElementosSingulares.Visible Then
				' Without the building box checked, the surface complexity is dropped and only
				' singular elements count. For example, a general result of 80 becomes 0 here.
				If Not CType(m_oFrm.chkEdificacion, System.Windows.Forms.CheckBox).Checked Then
					CalculaComplejidadObsolete = 0

				End If

				'Elementos Singulares
				'''' añadir complejidad de los elementos edificatorios  '''' y además se le suma el conjunto 
				'' almacenar los valores de un elemento singular conjuntamente
				dComplejidadElementoSingular = CalculaComplejidadObsolete

				'' realizar una consulta para recuperar solo los elementos singulares seleccionados
				dtAux = m_dSetTipos.Tables(TABLA_TIPOS_ELEMENTOS_SINGULARES).Clone
				' Copies the table row of each checked element into a clone with the same schema,
				' so that only the selected elements get sorted and costed.
				For iId = 0 To m_oFrm.CheckedListElementosSingulares.CheckedItems.Count - 1
					iPlanta = CInt(m_oFrm.CheckedListElementosSingulares.CheckedItems.Item(iId)(0))
					' The first field of the checked item is used as the element id. If no table
					' row matches it, indexing (0) throws, and the outer handler logs the error
					' and rethrows it.
					rAux = m_dSetTipos.Tables(TABLA_TIPOS_ELEMENTOS_SINGULARES).Select("Tipos_Elementos_Singulares.Id_Elemento_Singular = " & iPlanta)(0)
					dtAux.Rows.Add(rAux.ItemArray)
				Next iId

				Try
					' Any failure reading the coefficient, such as a missing row, column or a
					' DBNull, falls back to 0.5 for the share applied to secondary elements.
					dValorPorcentajeOtros = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0)("Porcentaje_Aplicacion_Otros_Elementos_Singulares")
				Catch ex As Exception
					dValorPorcentajeOtros = 0.5
				End Try

				'' ordenarlos de mayor a menor porcentaje
				dvAux = New DataView(dtAux)
				' The elements are sorted by descending Porcentaje, so the loop's first item is
				' the heaviest element and is the only one that may count in full.
				dvAux.Sort = "Porcentaje DESC"
				For iId = 0 To dvAux.Table.Rows.Count - 1
					' The first element competes with the building complexity: the smaller of the
					' two is scaled by the others percentage. For example, with Cd 1, building
					' 100, elements 30 and 20 and a share of 0.5, the element becomes 15, the
					' second adds 10, and the total is 125. With a building of 20 instead, the
					' building becomes 10, the element stays 30, and the total is 50.
					If iId = 0 Then
						'' 100 de complejidad para cada elemento singular
						dComplejidadOtroElementoSingular = CDbl(dvAux(iId)("porcentaje")) * CalculaCd()
						' When the building complexity is zero, the top element keeps its full
						' value and there is nothing to scale.
						If dComplejidadElementoSingular > 0 Then
							If dComplejidadElementoSingular > dComplejidadOtroElementoSingular Then
								'resto
								dComplejidadOtroElementoSingular *= dValorPorcentajeOtros
							Else
								'resto
								dComplejidadElementoSingular *= dValorPorcentajeOtros
							End If
						End If
					Else
						'' 50% de complejidad para el resto
						dComplejidadOtroElementoSingular += (CDbl(dvAux(iId)("porcentaje")) * dValorPorcentajeOtros) * CalculaCd
					End If


				Next iId

				' The new result replaces, rather than adds to, whatever the earlier branches
				' assigned.
				CalculaComplejidadObsolete = dComplejidadElementoSingular + dComplejidadOtroElementoSingular

			End If

			'' Se introduce esta parte para contemplar un nuevo caso
			'' Cuando sólamente se marca obra => licencia de obras y no se marca ninguna casilla se da el valor 0 al calculo de complejidad
			If m_oFrm.GroupBoxTipoObra.Visible And Not CType(m_oFrm.chkReformaCompleta, System.Windows.Forms.CheckBox).Checked And Not CType(m_oFrm.chkObraNueva, System.Windows.Forms.CheckBox).Checked And Not CType(m_oFrm.chkReformaParcial, System.Windows.Forms.CheckBox).Checked And Not CType(m_oFrm.chkCambioUso, System.Windows.Forms.CheckBox).Checked And Not CType(m_oFrm.chkDemolicionParcial, System.Windows.Forms.CheckBox).Checked And Not CType(m_oFrm.chkElementosSingulares, System.Windows.Forms.CheckBox).Checked Then
				' This check runs last, so with the work-type group visible and no box ticked it
				' overrides every earlier result, singular elements included.
				Return 0.0
			End If

		Catch ex As Generic.Log.LogSavedException
			' An exception that was already logged is rethrown unchanged, so it is not logged
			' twice.
			Throw ex
		Catch ex As Exception
			' Any other exception is sent to the remote log and replaced by a LogSavedException,
			' which callers use to tell that logging already happened.
			Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally

		End Try

	End Function
#End Region


#Region "Métodos privados..."

#Region "Tratamiento de Superficies"

       ''' <summary>
       ''' Builds m_dtComplejidad, one row per use id, from the surfaces grid. Each row gets Cu and
       ''' Ce for new build and reform, and the method returns m_dCdv: the summed Cu values plus the
       ''' summed Ce values divided by the number of building uses. It relies on the m_dFactor*
       ''' fields that CalculaComplejidadObsolete sets beforehand.
       ''' </summary>
       Private Function CalculaCu() As Double
           Dim rwComplejidad As DataRow
           Dim drvUsos As DataView
           Dim dSuperficie As Double
           Dim dTemp As Double
           Dim i As Integer
           Dim j As Integer
           Dim iPlantasRep As Integer
           Dim sMensaje As String
           Dim eTipoCalculo As TiposCalculoCu
           Dim dValorTotalEstructuraObraNueva As Double = 0.0
           Dim dValorTotalEstructuraReforma As Double = 0.0
           Dim dValorTotalObraNueva As Double = 0.0
           Dim dValorTotalReforma As Double = 0.0
           Dim dValorMinimoCu As Double
           Dim gridTemp As Gui.Forms.WinDataGrid

           Try
               ' The totals are shared fields, so they are reset on every call; otherwise a second
               ' calculation would add onto the first one.
               m_dCdv = 0.0
               m_dSuperficieTotalVivienda = 0.0
               m_dSuperficieTotalNP = 0.0
               m_dSuperficieTotalRE = 0.0
               m_dSuperficieTotal = 0.0
               m_dSuperficieTotalNP_A = 0.0
               m_dSuperficieTotalRE_A = 0.0
               m_iUsosDistintos = 0

               '' Generar la tabla de Complejidad a partir de las definiciones de las plantas
               m_dtComplejidad = New DataTable
               ' The table is rebuilt from scratch each time, so rows from a previous call never
               ' leak in.
               m_dtComplejidad.Columns.Add("Id_Uso", System.Type.GetType("System.Int32"))
               m_dtComplejidad.Columns.Add("SuperficieNP", System.Type.GetType("System.Double"))
               m_dtComplejidad.Columns.Add("SuperficieRE", System.Type.GetType("System.Double"))
               m_dtComplejidad.Columns.Add("SuperficieNP_A", System.Type.GetType("System.Double"))
               m_dtComplejidad.Columns.Add("SuperficieRE_A", System.Type.GetType("System.Double"))
               m_dtComplejidad.Columns.Add("CuNP", System.Type.GetType("System.Double"))
               m_dtComplejidad.Columns.Add("CuRE", System.Type.GetType("System.Double"))
               m_dtComplejidad.Columns.Add("CuNP_RE", System.Type.GetType("System.Double"))
               m_dtComplejidad.Columns.Add("CeNP", System.Type.GetType("System.Double"))
               m_dtComplejidad.Columns.Add("CeRE", System.Type.GetType("System.Double"))

               ' Grid rows are 1-based (row 0 holds the headers), which is why every cell access
               ' uses i + 1.
               gridTemp = m_oFrm.GridSuperficies
               For i = 0 To CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.RecordCount - 1

                   ' Only rows whose column 5 is empty take part; any row with a value there is
                   ' skipped entirely.
                   If CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 5).CellValue Is DBNull.Value Then

                       ' Se lanza un aviso en caso de que no verifque la superfice máxima para el uso seleccionado.
                       drvUsos = m_dSetTipos.Tables(TABLA_TIPOS_USO).DefaultView

                       ' Column 12 empty or anything other than 1 means new build, and 1 means
                       ' reform. A 1 in column 13 switches either case to its _A variant, which is
                       ' totalled separately.
                       If CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 12).CellValue Is DBNull.Value Then
                           eTipoCalculo = TiposCalculoCu.ObraNueva
                           If Not CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 13).CellValue Is DBNull.Value AndAlso CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 13).CellValue = 1 Then
                               eTipoCalculo = TiposCalculoCu.ObraNueva_A
                           End If
                       Else
                           If CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 12).CellValue = 1 Then
                               eTipoCalculo = TiposCalculoCu.Reforma
                               If Not CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 13).CellValue Is DBNull.Value AndAlso CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 13).CellValue = 1 Then
                                   eTipoCalculo = TiposCalculoCu.Reforma_A
                               End If
                           Else
                               eTipoCalculo = TiposCalculoCu.ObraNueva
                               If Not CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 13).CellValue Is DBNull.Value AndAlso CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 13).CellValue = 1 Then
                                   eTipoCalculo = TiposCalculoCu.ObraNueva_A
                               End If
                           End If
                       End If

                       ' Data columns from index 14 onward each hold the surface for one use. The
                       ' grid cell is j + 1, and the header text of that column identifies the
                       ' use.
                       For j = 14 To CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.DataSource.columns.count - 1

                           ' An empty repeated-floors count means a single floor.
                           If CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 10).CellValue Is DBNull.Value Then
                               iPlantasRep = 1
                           Else
                               iPlantasRep = CInt(CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 10).CellValue)
                           End If

                           dTemp = 0.0
                           dSuperficie = 0.0

                           ' An empty surface cell counts as 0, which later skips the grouping
                           ' because dTemp stays 0.
                           If CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, j + 1).CellValue Is DBNull.Value Then
                               dSuperficie = 0.0
                           Else
                               dSuperficie = CDbl(CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, j + 1).CellValue)
                           End If

                           'Comprobamos las superficies repetidas, solo contabilizarán una vez.
                           dTemp = dSuperficie + (dSuperficie * (iPlantasRep - 1)) * m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0).Item("Multiplicador_Plantas_Repetidas")
                           ' Totals use the full repeated area, while dTemp, which feeds Cu,
                           ' weights the extra floors by the table multiplier. For example, 100 m²
                           ' on 3 floors with a multiplier of 0.5 gives dTemp = 100 + 200 × 0.5 =
                           ' 200, but dSuperficie = 300.
                           dSuperficie = dSuperficie * iPlantasRep

                           ' Añadimos la superficie a la superficie total de viviendas
                           If m_UsosVivienda.Contains(CInt(m_lUsos(CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(0, j + 1).Text))) Then
                               ' The living-space total counts only columns whose use id is in
                               ' m_UsosVivienda.
                               m_dSuperficieTotalVivienda += dSuperficie
                           End If

                           ' Añadimos la superficie a la superficie total
                           m_dSuperficieTotal += dSuperficie

                           'Acumulamos la superficie si es de viviendas, locales, ...
                           Select Case eTipoCalculo
                               Case TiposCalculoCu.ObraNueva
                                   m_dSuperficieTotalNP += dSuperficie
                               Case TiposCalculoCu.Reforma
                                   m_dSuperficieTotalRE += dSuperficie
                               Case TiposCalculoCu.ObraNueva_A
                                   m_dSuperficieTotalNP_A += dSuperficie
                               Case TiposCalculoCu.Reforma_A
                                   m_dSuperficieTotalRE_A += dSuperficie
                           End Select

                           ' Surfaces of 0 create no row, so uses with no area never reach the Cu
                           ' loop.
                           If dTemp > 0 Then
                               '' Agrupar las superficies para el cálculo del coeficiente Cu.
                               If m_dtComplejidad.Select("Id_Uso = " & m_lUsos(CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(0, j + 1).Text)).Length > 0 Then
                                   ' An existing row for the use accumulates into the column that
                                   ' matches the calculation type, so several floors of one use
                                   ' are grouped before Cu is computed.
                                   Select Case eTipoCalculo
                                       Case TiposCalculoCu.ObraNueva
                                           With m_dtComplejidad.Select("Id_Uso = " & m_lUsos(CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(0, j + 1).Text))(0)
                                               .Item("SuperficieNP") += dTemp
                                           End With

                                       Case TiposCalculoCu.Reforma
                                           With m_dtComplejidad.Select("Id_Uso = " & m_lUsos(CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(0, j + 1).Text))(0)
                                               .Item("SuperficieRE") += dTemp
                                           End With

                                       Case TiposCalculoCu.ObraNueva_A
                                           With m_dtComplejidad.Select("Id_Uso = " & m_lUsos(CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(0, j + 1).Text))(0)
                                               .Item("SuperficieNP_A") += dTemp
                                           End With

                                       Case TiposCalculoCu.Reforma_A
                                           With m_dtComplejidad.Select("Id_Uso = " & m_lUsos(CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(0, j + 1).Text))(0)
                                               .Item("SuperficieRE_A") += dTemp
                                           End With

                                   End Select
                               Else
                                   ' Generamos sin agrupar
                                   rwComplejidad = m_dtComplejidad.NewRow
                                   ' A new row sets the other three surface columns to 0
                                   ' explicitly, because the later additions and Cu calls would
                                   ' fail on DBNull.
                                   rwComplejidad.Item("Id_Uso") = m_lUsos(CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(0, j + 1).Text)

                                   Select Case eTipoCalculo
                                       Case TiposCalculoCu.ObraNueva
                                           rwComplejidad.Item("SuperficieNP") = dTemp
                                           rwComplejidad.Item("SuperficieRE") = 0
                                           rwComplejidad.Item("SuperficieNP_A") = 0
                                           rwComplejidad.Item("SuperficieRE_A") = 0
                                       Case TiposCalculoCu.Reforma
                                           rwComplejidad.Item("SuperficieNP") = 0
                                           rwComplejidad.Item("SuperficieRE") = dTemp
                                           rwComplejidad.Item("SuperficieNP_A") = 0
                                           rwComplejidad.Item("SuperficieRE_A") = 0
                                       Case TiposCalculoCu.ObraNueva_A
                                           rwComplejidad.Item("SuperficieNP") = 0
                                           rwComplejidad.Item("SuperficieRE") = 0
                                           rwComplejidad.Item("SuperficieNP_A") = dTemp
                                           rwComplejidad.Item("SuperficieRE_A") = 0
                                       Case TiposCalculoCu.Reforma_A
                                           rwComplejidad.Item("SuperficieNP") = 0
                                           rwComplejidad.Item("SuperficieRE") = 0
                                           rwComplejidad.Item("SuperficieNP_A") = 0
                                           rwComplejidad.Item("SuperficieRE_A") = dTemp
                                   End Select

                                   m_dtComplejidad.Rows.Add(rwComplejidad)
                               End If

                               ' The row is looked up again because it may have just been created
                               ' in the Else branch.
                               rwComplejidad = m_dtComplejidad.Select("Id_Uso = " & m_lUsos(CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(0, j + 1).Text))(0)
                               drvUsos.RowFilter = "Id_Uso = " & m_lUsos(CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(0, j + 1).Text)
                               ' The warning fires only when checking is enabled, the use's
                               ' Seguridad value is above this cell's surface, and this surface
                               ' equals the use's accumulated NP plus RE area, which is the case
                               ' when the row was just created from this cell.
                               If drvUsos(0)("Seguridad") > dSuperficie AndAlso rwComplejidad("SuperficieNP") + rwComplejidad("SuperficieRE") = dSuperficie AndAlso m_bComprobarMargenSeguridad Then
                                   sMensaje = "Planta: " & CType(gridTemp, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid)(i + 1, 11).FormattedText & " - Uso: " & drvUsos(0)("Nombre_Corto") & vbCrLf & ResourcesPool.GetString("TextVerificarSuperficieUso")
                                   Gui.Forms.WinMsgForm.ShowMsg(sMensaje)
                               End If
                           End If

                       Next

                   End If

               Next

               ' The grid reference is released once all rows have been read.
               gridTemp = Nothing

               '' Calcular el Cu para cada uso.
               ' Valor Mínimo es el Coeficiente Cu mínimo para asegurar que siempre como mínimo hay 1 arquitecto super imprescindible. En la bbdd el valor esta a 40
               Try
                   ' Any failure reading the coefficient sets the fallback value of 40.
                   dValorMinimoCu = m_dSetTipos.Tables(TABLA_TIPOS_COEFICIENTES).Rows(0).Item("Valor_Minimo_Cu_A")
               Catch ex As Exception
                   dValorMinimoCu = 40
               End Try

               ' drvUsos is reset to the full use table, because the filter from the grid loop may
               ' still be applied, or the variable may never have been assigned if every row was
               ' skipped.
               drvUsos = m_dSetTipos.Tables(TABLA_TIPOS_USO).DefaultView
               For Each rwComplejidad In m_dtComplejidad.Rows
                   '' Calcular el Cu
                   rwComplejidad.Item("CuNP") = CalculaCuSuperficieUso(rwComplejidad.Item("Id_Uso"), rwComplejidad.Item("SuperficieNP"))
                   ' CuNP_RE is computed on the combined area rather than by adding the two Cu
                   ' values, so the reform Cu below is the increase caused by the reform surface
                   ' on top of the new-build surface.
                   rwComplejidad.Item("CuRE") = CalculaCuSuperficieUso(rwComplejidad.Item("Id_Uso"), rwComplejidad.Item("SuperficieRE"))
                   rwComplejidad.Item("CuNP_RE") = CalculaCuSuperficieUso(rwComplejidad.Item("Id_Uso"), rwComplejidad.Item("SuperficieNP") + rwComplejidad.Item("SuperficieRE"))

                   ' The _A surfaces are used only when the ordinary surfaces gave no Cu at all;
                   ' the extra True argument selects the other variant of the same calculation.
                   If rwComplejidad.Item("CuNP") = 0 And rwComplejidad.Item("CuRE") = 0 Then
                       rwComplejidad.Item("CuNP") += CalculaCuSuperficieUso(rwComplejidad.Item("Id_Uso"), rwComplejidad.Item("SuperficieNP_A"), True)
                       rwComplejidad.Item("CuRE") += CalculaCuSuperficieUso(rwComplejidad.Item("Id_Uso"), rwComplejidad.Item("SuperficieRE_A"), True)
                       rwComplejidad.Item("CuNP_RE") += CalculaCuSuperficieUso(rwComplejidad.Item("Id_Uso"), rwComplejidad.Item("SuperficieNP_A") + rwComplejidad.Item("SuperficieRE_A"), True)
                   End If

                   '' Calcular el Ce por uso
                   rwComplejidad.Item("CeNP") = (m_dFactorEstructuraObraNueva * m_dFactorObraObraNueva + m_dFactorEstructuraDemolicionParcial) * rwComplejidad.Item("CuNP")
                   ' Both Ce values are computed before CuNP is scaled on the next lines, so CeRE
                   ' uses the unscaled new-build Cu. Moving these lines below would change the
                   ' result.
                   rwComplejidad.Item("CeRE") = (m_dFactorEstructuraReforma * m_dFactorObraReforma + m_dFactorEstructuraDemolicionParcial) * rwComplejidad.Item("CuNP_RE") - (m_dFactorEstructuraReforma + m_dFactorEstructuraDemolicionParcial) * rwComplejidad.Item("CuNP") * m_dFactorObraReforma

                   ' Calcular el Cu de Reformas o Parciales por uso
                   rwComplejidad.Item("CuNP") *= m_dFactorObraObraNueva
                   ' This uses CuNP after scaling. For example, with CuNP_RE 100, CuNP 60, a
                   ' new-build factor of 1 and a reform factor of 0.8, CuRE = (100 − 60) × 0.8 =
                   ' 32.
                   rwComplejidad.Item("CuRE") = (rwComplejidad.Item("CuNP_RE") - rwComplejidad.Item("CuNP")) * m_dFactorObraReforma

                   '' Calcular el CdV
                   dValorTotalObraNueva += rwComplejidad.Item("CuNP")
                   dValorTotalReforma += rwComplejidad.Item("CuRE")

                   dValorTotalEstructuraObraNueva += rwComplejidad.Item("CeNP")
                   dValorTotalEstructuraReforma += rwComplejidad.Item("CeRE")

                   '' Calcular el número de usos para calcular el CdV
                   drvUsos.RowFilter = "Id_Uso = " & rwComplejidad.Item("Id_Uso")
                   ' Only uses flagged Uso_Edificacion = 1 count as distinct uses for sharing the
                   ' structure term.
                   If CInt(drvUsos(0)("Uso_Edificacion")) = 1 Then
                       m_iUsosDistintos += 1
                   End If
               Next

               ' With no building use counted, the divisor is forced to 1 to avoid dividing by
               ' zero.
               m_iUsosDistintos = CInt(IIf(m_iUsosDistintos = 0, 1, m_iUsosDistintos))

               ' Structure terms are averaged over the building uses, while Cu terms are summed.
               ' For example, Cu 60 + 32 and Ce total 20 over 2 uses gives 92 + 10 = 102.
               m_dCdv = dValorTotalObraNueva + dValorTotalReforma + (dValorTotalEstructuraObraNueva + dValorTotalEstructuraReforma) / m_iUsosDistintos

               ' The form's total surface field shows the full repeated area, not the weighted
               ' one.
               m_oFrm.txtSuperficie.DecimalNumber = m_dSuperficieTotal

               Return m_dCdv

           Catch ex As Generic.Log.LogSavedException
               ' Same logging rule as the public method: an already-logged exception passes
               ' through, and anything else is logged once and wrapped.
               Throw ex
           Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Generic.Log.LogSavedException
           End Try
       End Function

       ''' <summary>
       ''' Overload for the ordinary surfaces; it delegates with False, while the _A surfaces call
       ''' the three-argument version with True.
       ''' </summary>
       Private Function CalculaCuSuperficieUso(iIdUso As Integer, dSuperficie As Double) As Double
           Try
               Return CalculaCuSuperficieUso(iIdUso, dSuperficie, False)
           Catch ex As Generic.Log.LogSavedException
               Throw ex
           Catch ex As Exception
               Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
               Throw New Generic.Log.LogSavedException
           End Try
       End Function

#End Region

#End Region

End Class
