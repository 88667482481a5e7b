' Spreads a fixed fee or a fixed price across the members linked to a case, and then adjusts the
' generated document rows so that their total matches the target. For fixed discounts, a first
' pass reads each member's college, member and refundido rates for the year of the case state. It
' uses the ordinary rate types, or the oficio/oficio oficial ones when besOO is set, and weights
' each member's rates by that member's share. The fee divided by this weighted sum becomes one
' common base, which is passed with each rate type to a per-member apply method. Fixed prices pass
' the final price straight to that method. In the two colegiado paths, the rows of
' m_dSetConceptosEconomicosDocumento are then summed, row 0 is moved one cent toward the target,
' and its IVA is recalculated.
#Region "Imports"

Imports System.Data.SqlClient
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Contabilidad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Expedientes
Imports SolteVan.ComponentesDeServidor.Facturacion
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.IT
Imports SolteVan.ComponentesDeServidor.Seguridad

#End Region

Partial Public Class ConceptosEconomicos
    Inherits MarshalByRefObject

#Region "Fields Generación Info"

#End Region

#Region "Fields Documento"

#End Region

#Region "Constantes"

#End Region

#Region "Private Functions"

#Region "Descuentos Precios Fijos"

    ''' <summary>
    ''' Works in two passes over the colegiados table. The first pass builds the share-weighted sum
    ''' of discount rates, and the second calls AplicaDescuentoColegiado three times per member with
    ''' a common base. A final step compares the total of the document rows with dCuotafija and
    ''' corrects row 0 by one cent. The method reads m_dSetConceptosEconomicosGeneracionInfo and
    ''' changes m_dSetConceptosEconomicosDocumento, so both must already be filled when it is
    ''' called.
    ''' </summary>
    Private Sub GeneraDescuentosFijos(ByVal dCuotafija As Double, ByVal besOO As Boolean, ByVal iIdDelegacionTramite As Integer, ByVal dtFecha As Date, ByVal iIdTratamientoFormato As Integer)

        Dim dSetDescuento As DataSet
        Dim dtFechaInicialEstado As Date

        Try
            ' The rates are looked up by the year of the first state row's fecha_inicial, not by
            ' dtFecha. If the state table is empty, the current year is used instead, so the same
            ' case can pick up different rates depending on when it is generated. dtFecha is only
            ' passed on to the apply calls.
            If (m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows.Count > 0) Then
                dtFechaInicialEstado = CDate(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows(0)!fecha_inicial)
            Else
                dtFechaInicialEstado = Now
            End If

            Dim iNumColegiados As Integer
            Dim iIdDelegacionEntidad As Integer
            Dim dPorcentajeDescuentoColegio As Double
            Dim dPorcentajeDescuentoColegiado As Double
            Dim dSumaTotalPorcDescuentoEnlace As Double
            Dim dFraccionPorcDescuentoEnlace As Double
            Dim iEntidad As Integer

            iNumColegiados = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows.Count

            dFraccionPorcDescuentoEnlace = 0

            'Primero sumamos el total de los porcentajes de descuento de los enlaces.
            For iEntidad = 0 To m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows.Count - 1
                ' The delegation comes from the COLEGIADOS_DEL_ECO table at the same row index as
                ' the colegiados table. The two tables must therefore list the members in the same
                ' order, and the DEL_ECO table needs at least as many rows as the colegiados
                ' table.
                iIdDelegacionEntidad = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS_DEL_ECO).Rows(iEntidad).Item(ID_DELEGACION_ECONOMICA)
                ' Both rates are reset on each pass, so a rate found for one member never carries
                ' over to the next.
                dPorcentajeDescuentoColegio = 0
                dPorcentajeDescuentoColegiado = 0

                'Para calcular el porcentaje de descuento entre el Colegio y el Colegiado
                If (Not besOO) Then
                    ' Only the first returned row's Porcentaje is used. If the lookup returns no
                    ' row, the college rate stays at 0 for this member.
                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoColegioFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegio = CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If

                    ' Plain assignment here, because the refundido rate further down is added on
                    ' top of this value.
                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoColegiadoFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegiado = CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If

                    ' When a refundido row exists its rate is added to the colegiado rate read
                    ' just above, as all three are applied below.
                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoRefundidoFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegiado += CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If
                Else
                    ' In the oficio/oficio oficial case, the same three lookups are made with the
                    ' OficioOficial rate types, and their results combine the same way: college on
                    ' its own, member plus refundido together.
                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoColegioOficioOficialFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegio = CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If

                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoColegiadoOficioOficialFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegiado = CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If

                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoRefundidoOficioOficialFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegiado += CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If
                End If

                ' Adds share/100 × (colegio + colegiado)/100 for this member. The rates are
                ' reset for each member, so a delegation whose lookup returns no row
                ' contributes 0 for that rate.
                dSumaTotalPorcDescuentoEnlace = dSumaTotalPorcDescuentoEnlace + ((m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Porcentaje") / 100) * ((dPorcentajeDescuentoColegio + dPorcentajeDescuentoColegiado) / 100))
            Next

            ' This is the base amount that, multiplied by the weighted rate sum, gives back
            ' dCuotafija. For example, with a fee of 50 and two members at shares 60 and 40 whose
            ' combined rates are 15 and 30, the sum is 0.6×0.15 + 0.4×0.30 = 0.21, and the base is
            ' 50 / 0.21 ≈ 238.10. If every rate and share is 0, the sum stays 0 and the division
            ' has no finite result.
            dFraccionPorcDescuentoEnlace = (dCuotafija / dSumaTotalPorcDescuentoEnlace)

            ' The second pass hands every member the same base together with that member's id,
            ' share and name. The delegation is read again per row, so each apply call looks up
            ' rates for the member's own delegation.
            For iEntidad = 0 To m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows.Count - 1
                iIdDelegacionEntidad = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS_DEL_ECO).Rows(iEntidad).Item(ID_DELEGACION_ECONOMICA)

                'Para calcular el porcentaje de descuento entre el Colegio y el Colegiado
                If (Not besOO) Then

                    'Descuentos fijos de Precio
                    AplicaDescuentoColegiado(TiposAyudaTramite.DescuentoColegioFijo,
                                             dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite,
                                             dtFecha, iIdTratamientoFormato,
                                             CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item(ID_ENTIDAD)),
                                             CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Porcentaje")),
                                             CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Nombre")))

                    ' Each rate type is applied in a separate call with identical arguments apart
                    ' from the type. The order college, member, refundido matches the order in
                    ' which the rates were summed above.
                    AplicaDescuentoColegiado(TiposAyudaTramite.DescuentoColegiadoFijo,
                                             dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite,
                                             dtFecha, iIdTratamientoFormato,
                                             CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item(ID_ENTIDAD)),
                                             CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Porcentaje")),
                                             CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Nombre")))

                    ' The refundido call is made even when no refundido row exists for the
                    ' member's delegation. Whatever happens in that case is decided inside
                    ' AplicaDescuentoColegiado.
                    AplicaDescuentoColegiado(TiposAyudaTramite.DescuentoRefundidoFijo,
                                             dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite,
                                             dtFecha, iIdTratamientoFormato,
                                             CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item(ID_ENTIDAD)),
                                             CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Porcentaje")),
                                             CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Nombre")))

                Else

                    'Descuentos fijos de Precio para Oficios/Oficios Oficiales
                    AplicaDescuentoColegiado(TiposAyudaTramite.DescuentoColegioOficioOficialFijo,
                                             dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite,
                                             dtFecha, iIdTratamientoFormato,
                                             CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item(ID_ENTIDAD)),
                                             CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Porcentaje")),
                                             CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Nombre")))

                    ' Oficio variant of the member-rate call. Like the ordinary branch, it always
                    ' makes all three calls for each member.
                    AplicaDescuentoColegiado(TiposAyudaTramite.DescuentoColegiadoOficioOficialFijo,
                                             dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite,
                                             dtFecha, iIdTratamientoFormato,
                                             CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item(ID_ENTIDAD)),
                                             CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Porcentaje")),
                                             CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Nombre")))

                    AplicaDescuentoColegiado(TiposAyudaTramite.DescuentoRefundidoOficioOficialFijo,
                                             dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite,
                                             dtFecha, iIdTratamientoFormato,
                                             CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item(ID_ENTIDAD)),
                                             CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Porcentaje")),
                                             CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Nombre")))
                End If
            Next

            ' The document rows written by the apply calls are totalled here so that rounding
            ' differences against the fee can be detected.
            Dim dImporteDocumento As Double
            Dim bIvaIncluido As Boolean

            dImporteDocumento = 0
            ' Every row in the document table is included, including any rows that were there
            ' before this method ran.
            For iEntidad = 0 To m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows.Count - 1
                dImporteDocumento = dImporteDocumento + m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(iEntidad).Item(IMPORTE)
            Next

            ' If the fee is 0 or the document total rounds to 0, nothing is adjusted, so an empty
            ' document is left untouched.
            If (Utilities.Round(dImporteDocumento, 2) <> 0) And (dCuotafija <> 0) Then
                ' The rounded total is compared exactly with dCuotafija, so any difference of at
                ' least one cent triggers the correction.
                If (Utilities.Round(dImporteDocumento, 2) <> dCuotafija) Then
                    If (m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows.Count > 0) Then
                        ' Only one cent is moved per call, and always on row 0. For example, a
                        ' total of 49.99 against a fee of 50 raises row 0 by 0.01, and 50.01
                        ' lowers it by 0.01. A gap of two cents or more leaves part of the
                        ' difference in place.
                        If (Utilities.Round(dImporteDocumento, 2) < dCuotafija) Then
                            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IMPORTE) = m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IMPORTE) + 0.01
                        Else
                            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IMPORTE) = m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IMPORTE) - 0.01
                        End If

                        ' The IVA rate is taken from the first lookup that returns a row, trying
                        ' college, college oficio, refundido and then refundido oficio in that
                        ' order. iIdDelegacionEntidad still holds the delegation of the last
                        ' member from the loop above. If all four lookups return no row, reading
                        ' Rows(0) below raises an error, which is logged and rethrown as
                        ' LogSavedException.
                        dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoColegioFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                        If (dSetDescuento.Tables(0).Rows.Count = 0) Then
                            dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoColegioOficioOficialFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                            If (dSetDescuento.Tables(0).Rows.Count = 0) Then
                                dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoRefundidoFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                                If (dSetDescuento.Tables(0).Rows.Count = 0) Then
                                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoRefundidoOficioOficialFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                                End If
                            End If
                        End If

                        ' bIvaIncluido is not assigned in this method, so it keeps its default
                        ' False and the PORCENTAJEIVA branch is the one taken.
                        If (Not bIvaIncluido) Then
                            ' The IVA is recalculated from the corrected IMPORTE and rounded to
                            ' two decimals. For example, an IMPORTE of 100.01 at a PORCENTAJEIVA
                            ' of 21 gives 21.0021, which is stored as 21.00. Only row 0's IVA
                            ' changes; the other rows keep their IVA.
                            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IVA) = Utilities.Round(m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IMPORTE) * (dSetDescuento.Tables(0).Rows(0).Item(PORCENTAJEIVA)) / 100, 2)
                        Else
                            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IVA) = Utilities.Round((m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IMPORTE) * 18) / 100, 2)
                        End If


                    End If
                End If
            End If

        Catch ex As LogSavedException
            ' An exception that has already been logged further down passes through unchanged, so
            ' it is not written to the log a second time.
            Throw ex
        Catch ex As Exception
            ' Any other error is logged once here and replaced by LogSavedException, which is the
            ' only exception type callers receive from this method.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on success and on failure alike, releasing the reference to the last lookup
            ' result.
            dSetDescuento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the discount method, this one makes no rate pass. Each member is given dPrecioFinal
    ''' directly along with its share, and then the same one-cent correction and IVA recalculation
    ''' are applied to row 0 of the document.
    ''' </summary>
    Private Sub GeneraPreciosFijos(ByVal dPrecioFinal As Double, ByVal besOO As Boolean, ByVal iIdDelegacionTramite As Integer, ByVal dtFechaConcepto As Date, ByVal iIdTratamientoFormato As Integer)

        Dim dSetDescuentoIva As DataSet

        Try
            Dim iNumColegiados As Integer
            Dim iEntidad As Integer
            Dim iIdDelegacionEntidad As Integer

            iNumColegiados = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows.Count

            ' Each member gets one call only, with the refundido type (ordinary or oficio), and
            ' the delegation comes from the DEL_ECO table at the same row index.
            For iEntidad = 0 To m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows.Count - 1
                iIdDelegacionEntidad = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS_DEL_ECO).Rows(iEntidad).Item(ID_DELEGACION_ECONOMICA)

                If (Not besOO) Then
                    ' The full final price is passed for every member, together with the member's
                    ' Porcentaje share, so any division by share is done inside
                    ' AplicaPrecioColegiado.
                    AplicaPrecioColegiado(TiposAyudaTramite.DescuentoRefundidoFijo,
                                             dPrecioFinal, iIdDelegacionEntidad, iIdDelegacionTramite,
                                             dtFechaConcepto, iIdTratamientoFormato,
                                             CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item(ID_ENTIDAD)),
                                             CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Porcentaje")),
                                             CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Nombre")))

                Else
                    ' Oficio/oficio oficial variant, chosen by besOO, using the oficio refundido
                    ' rate type.
                    AplicaPrecioColegiado(TiposAyudaTramite.DescuentoRefundidoOficioOficialFijo,
                                            dPrecioFinal, iIdDelegacionEntidad, iIdDelegacionTramite,
                                            dtFechaConcepto, iIdTratamientoFormato,
                                            CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item(ID_ENTIDAD)),
                                            CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Porcentaje")),
                                            CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_COLEGIADOS).Rows(iEntidad).Item("Nombre")))
                End If
            Next

            'Comprobamos que el precio no haya cambiado debido a los redondeos.
            Dim dImporteDocumento As Double

            ' The document rows are totalled after all apply calls so that the total can be
            ' compared with dPrecioFinal.
            dImporteDocumento = 0
            For iEntidad = 0 To m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows.Count - 1
                dImporteDocumento = dImporteDocumento + m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(iEntidad).Item(IMPORTE)
            Next

            ' If the price is 0 or the rounded total is 0, no correction is made.
            If (Utilities.Round(dImporteDocumento, 2) <> 0) And (dPrecioFinal <> 0) Then
                If (Utilities.Round(dImporteDocumento, 2) <> dPrecioFinal) Then
                    If (m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows.Count > 0) Then

                        ' The correction moves row 0 by one cent toward the price. For example,
                        ' 99.99 against a price of 100 adds 0.01, and a larger gap is only reduced
                        ' by one cent.
                        If (Utilities.Round(dImporteDocumento, 2) < dPrecioFinal) Then
                            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IMPORTE) = m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IMPORTE) + 0.01
                        Else
                            m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IMPORTE) = m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IMPORTE) - 0.01
                        End If

                        ' The lookup is by the year of dtFechaConcepto and by the delegation of
                        ' the last member in the loop. It tries the ordinary refundido rate first
                        ' and then the oficio one.
                        dSetDescuentoIva = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoRefundidoFijo, dtFechaConcepto.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                        If (dSetDescuentoIva.Tables(0).Rows.Count = 0) Then
                            dSetDescuentoIva = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoRefundidoOficioOficialFijo, dtFechaConcepto.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                        End If

                        ' IVA is always recomputed here from PORCENTAJEIVA of the first lookup row
                        ' and rounded to two decimals. If both lookups return no row, reading
                        ' Rows(0) fails and the error ends up as LogSavedException.
                        m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IVA) = Utilities.Round(m_dSetConceptosEconomicosDocumento.Tables(CONCEPTOS_ECONOMICOS_DOCUMENTO).Rows(0).Item(IMPORTE) * (dSetDescuentoIva.Tables(0).Rows(0).Item(PORCENTAJEIVA)) / 100, 2)

                    End If
                End If

            End If

        Catch ex As LogSavedException
            ' An exception that was already logged is passed on unchanged, to avoid logging it
            ' twice.
            Throw ex
        Catch ex As Exception
            ' Other errors are logged and replaced with LogSavedException, the same as in the
            ' other two methods.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSetDescuentoIva = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Does the same two-pass base calculation as GeneraDescuentosFijos, but over the professionals
    ''' table. It calls AplicaDescuentoAEntidad with the Profesionales entity type, and it makes no
    ''' rounding correction of the document rows afterwards.
    ''' </summary>
    Private Sub GeneraDescuentosFijosProfesionales(ByVal dCuotafija As Double, ByVal besOO As Boolean, ByVal iIdDelegacionTramite As Integer, ByVal dtFecha As Date, ByVal iIdTratamientoFormato As Integer)

        Dim dSetDescuento As DataSet
        Dim dtFechaInicialEstado As Date

        Try
            ' Same year choice as the colegiado method: fecha_inicial of the first state row, or
            ' the current date when there are no state rows.
            If (m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows.Count > 0) Then
                dtFechaInicialEstado = CDate(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_ESTADO_TRAMITE).Rows(0)!fecha_inicial)
            Else
                dtFechaInicialEstado = Now
            End If

            Dim iNumColegiados As Integer
            Dim iIdDelegacionEntidad As Integer
            Dim dPorcentajeDescuentoColegio As Double
            Dim dPorcentajeDescuentoColegiado As Double
            Dim dSumaTotalPorcDescuentoEnlace As Double
            Dim dFraccionPorcDescuentoEnlace As Double
            Dim iEntidad As Integer

            iNumColegiados = m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows.Count

            dFraccionPorcDescuentoEnlace = 0

            'Primero sumamos el total de los porcentajes de descuento de los enlaces.
            For iEntidad = 0 To m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows.Count - 1
                ' Professionals have no delegation of their own here, so every row uses the case's
                ' delegation. As a result, all professionals get the same rates and differ only by
                ' their share.
                iIdDelegacionEntidad = iIdDelegacionTramite
                dPorcentajeDescuentoColegio = 0
                dPorcentajeDescuentoColegiado = 0

                'Para calcular el porcentaje de descuento entre el Colegio y el Colegiado
                If (Not besOO) Then
                    ' Same three lookups as for colegiados. The college rate stands alone, and the
                    ' refundido rate is added to the member rate.
                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoColegioFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegio = CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If

                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoColegiadoFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegiado = CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If

                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoRefundidoFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegiado += CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If
                Else
                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoColegioOficioOficialFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegio = CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If

                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoColegiadoOficioOficialFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegiado = CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If

                    dSetDescuento = dSetGetInfoDescuentoFromDb(TiposAyudaTramite.DescuentoRefundidoOficioOficialFijo, dtFechaInicialEstado.Year, iIdDelegacionEntidad, iIdTratamientoFormato)
                    If (dSetDescuento.Tables(TABLA_TIPOS_CONCEPTOS_ECONOMICOS).Rows.Count > 0) Then
                        dPorcentajeDescuentoColegiado += CDbl(dSetDescuento.Tables(0).Rows(0).Item("Porcentaje"))
                    End If
                End If

                ' Because the rates are the same for every row, the sum reduces to (total of the
                ' shares / 100) × (combined rate / 100). For example, shares summing to 100 with a
                ' combined rate of 20 give 0.2.
                dSumaTotalPorcDescuentoEnlace = dSumaTotalPorcDescuentoEnlace + ((m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Porcentaje") / 100) * ((dPorcentajeDescuentoColegio + dPorcentajeDescuentoColegiado) / 100))
            Next

            ' With the sum from the example above, a fee of 40 gives a base of 40 / 0.2 = 200. If
            ' no professional rows exist, or no rate is found, the sum stays 0.
            dFraccionPorcDescuentoEnlace = (dCuotafija / dSumaTotalPorcDescuentoEnlace)

            For iEntidad = 0 To m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows.Count - 1
                ' The delegation is set to the case delegation again, mirroring the first pass, so
                ' the apply calls use the same rates that were summed.
                iIdDelegacionEntidad = iIdDelegacionTramite

                'Para calcular el porcentaje de descuento entre el Colegio y el Colegiado
                If (Not besOO) Then
                    'Descuentos fijos de Precio
                    AplicaDescuentoAEntidad(TiposEntidadesParaNavision.Profesionales, TiposAyudaTramite.DescuentoColegioFijo,
                                             dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite,
                                             dtFecha, iIdTratamientoFormato,
                                             CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item(ID_PROFESIONAL)),
                                             CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Porcentaje")),
                                             CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Nombre")))

                    ' Member-rate call for the professional, with the same base and the
                    ' professional's id, share and name.
                    AplicaDescuentoAEntidad(TiposEntidadesParaNavision.Profesionales, TiposAyudaTramite.DescuentoColegiadoFijo,
                                             dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite,
                                             dtFecha, iIdTratamientoFormato,
                                             CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item(ID_PROFESIONAL)),
                                             CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Porcentaje")),
                                             CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Nombre")))


                    ' The refundido call completes the three rate types for the ordinary case, in
                    ' the same order as they were summed.
                    AplicaDescuentoAEntidad(TiposEntidadesParaNavision.Profesionales, TiposAyudaTramite.DescuentoRefundidoFijo,
                                             dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite,
                                             dtFecha, iIdTratamientoFormato,
                                             CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item(ID_PROFESIONAL)),
                                             CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Porcentaje")),
                                             CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Nombre")))
                Else

                    'Descuentos fijos de Precio para Oficios/Oficios Oficiales
                    AplicaDescuentoAEntidad(TiposEntidadesParaNavision.Profesionales, TiposAyudaTramite.DescuentoColegioOficioOficialFijo,
                                             dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato,
                                             CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item(ID_PROFESIONAL)),
                                             CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Porcentaje")),
                                             CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Nombre")))

                    ' In the oficio branch, the three OficioOficial rate types are applied in the
                    ' same order: college, member, refundido.
                    AplicaDescuentoAEntidad(TiposEntidadesParaNavision.Profesionales, TiposAyudaTramite.DescuentoColegiadoOficioOficialFijo,
                                            dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato,
                                            CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item(ID_PROFESIONAL)),
                                            CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Porcentaje")),
                                            CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Nombre")))

                    ' Last of the three oficio calls. The loop then moves on to the next
                    ' professional, with no check of the document total afterwards.
                    AplicaDescuentoAEntidad(TiposEntidadesParaNavision.Profesionales, TiposAyudaTramite.DescuentoRefundidoOficioOficialFijo,
                                             dFraccionPorcDescuentoEnlace, iIdDelegacionEntidad, iIdDelegacionTramite, dtFecha, iIdTratamientoFormato,
                                            CInt(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item(ID_PROFESIONAL)),
                                            CDbl(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Porcentaje")),
                                            CStr(m_dSetConceptosEconomicosGeneracionInfo.Tables(CONCEPTOS_ECONOMICOS_INFO_PROFESIONALES).Rows(iEntidad).Item("Nombre")))
                End If
            Next

        Catch ex As LogSavedException
            ' An exception that was already logged is rethrown unchanged.
            Throw ex
        Catch ex As Exception
            ' Any other failure, such as a missing table or column in the generation info, is
            ' logged and then surfaced as LogSavedException.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSetDescuento = Nothing
        End Try
    End Sub



#End Region

#End Region

End Class
