' Builds the printed summary sections for minutes and for charges and credits, turning rows of the
' dataset m_dSetInforme into lines appended to m_oLinea. Each line takes two steps:
' ConfiguracionLinea receives parallel arrays of texts, column widths, font styles, font sizes,
' font names and sometimes justifications, and then a LineaPintableInformesImpresion is built from
' the shared AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes and AJustify fields plus a
' spacing value. A section is emitted only when its table has rows. Unexpected errors are logged
' remotely and surface as LogSavedException.
Imports System.Configuration
Imports System.Text
Imports System.Drawing
Imports Generic
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Utilities
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationSettings

Partial Public Class ContenidoInformesImpresion

#Region "Resumen Minutas"

    ''' <summary>
    ''' Adds the minutes section: a title, an underline, a column header, one line per row of the
    ''' Minutas table and a bold totals line. The third column, the IVA number, is filled only when
    ''' the invoice date falls before the configured cutoff date; otherwise its header and cells
    ''' stay empty but keep their width, so the other columns do not shift.
    ''' </summary>
    Private Sub ResumenMinutas()
        Try
            Dim iTotalImporte As Double
            Dim iTotalIva As Double
            Dim iTotalIrpf As Double
            Dim i As Integer
            Dim FechaFacturaBO As Date
            Dim FechaFactura As Date

            ' The cutoff comes from the FechaMaximaCobroCX app setting. If the setting is missing
            ' or CDate cannot parse it, the exception is swallowed and a fixed fallback date is
            ' used instead.
            Try
                FechaFacturaBO = CDate(ConfigurationSettings.AppSettings("FechaMaximaCobroCX"))
            Catch ex As Exception
                FechaFacturaBO = CDate("1/1/2008")
            End Try

            ' The reference date is the Fecha of the first Facturas row, else the first Resumen
            ' row, else today. Today goes through ToShortDateString and back to Date, so its time
            ' part is dropped before the comparison with the cutoff.
            If m_dSetInforme.Tables("Facturas").Rows.Count > 0 Then
                FechaFactura = m_dSetInforme.Tables("Facturas").Rows(0).Item("Fecha")
            ElseIf m_dSetInforme.Tables("Resumen").Rows.Count > 0 Then
                FechaFactura = m_dSetInforme.Tables("Resumen").Rows(0).Item("Fecha")
            Else
                FechaFactura = Now.ToShortDateString()
            End If

            With m_dSetInforme.Tables("Minutas")
                If .Rows.Count > 0 Then
                    ' Every m_oLinea.Add below passes the shared A* fields, so each one must
                    ' follow its own ConfiguracionLinea call; reordering them would pair a line
                    ' with the wrong content.
                    ConfiguracionLinea(New Object() {ResourcesPool.GetString(TEXT_MINUTAS), ""}, New Object() {160, POSICIONY_INICIAL}, _
                                            New Object() {FontStyle.Bold, FontStyle.Regular}, New Object() {10, 8}, New Object() {DF_FONT, DF_FONT})

                    m_oLinea.Add(New LineaPintableInformesImpresion(ESPACIADO_LINEA, iPosicionX, _
                                                                            AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                    ' The underline line is added with a spacing of -11, unlike the title's
                    ' ESPACIADO_LINEA.
                    ConfiguracionLinea(New Object() {"_________________________"}, New Object() {180}, _
                                            New Object() {FontStyle.Regular}, New Object() {12}, New Object() {DF_FONT})
                    m_oLinea.Add(New LineaPintableInformesImpresion(-11, iPosicionX, _
                                                                           AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                    ' The eight widths total 200. The first four (19+17+14+62 = 112) match the
                    ' single 112-wide leading cell of the totals line, so the totals fall under
                    ' Importe, IVA, IRPF and Total.
                    If FechaFactura < FechaFacturaBO Then 'Antes de BO
                        ConfiguracionLinea(New Object() {"Minuta", "Expediente", ResourcesPool.GetString(TEXT_NUMIVA), ResourcesPool.GetString(TEXT_CLIENTE), ResourcesPool.GetString(TEXT_IMPORTE), ResourcesPool.GetString(TEXT_IVA), ResourcesPool.GetString(TEXT_IRPF), ResourcesPool.GetString(TEXT_TOTAL)}, New Object() {19, 17, 14, 62, 17, 17, 17, 17}, _
                                                New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8, 8, 8, 8, 8, 8, 8}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                    Else
                        ConfiguracionLinea(New Object() {"Minuta", "Expediente", "", ResourcesPool.GetString(TEXT_CLIENTE), ResourcesPool.GetString(TEXT_IMPORTE), ResourcesPool.GetString(TEXT_IVA), ResourcesPool.GetString(TEXT_IRPF), ResourcesPool.GetString(TEXT_TOTAL)}, New Object() {19, 17, 14, 62, 17, 17, 17, 17}, _
                                                New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8, 8, 8, 8, 8, 8, 8}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                    End If

                    m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, _
                                            AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))


                    ' Both branches build the same row except the third cell, which is numiva
                    ' before the cutoff and an empty string after it.
                    For i = 0 To .Rows.Count - 1
                        If FechaFactura < FechaFacturaBO Then
                            ' The row total is each amount rounded to two decimals, then importe
                            ' plus IVA minus IRPF, rounded again and formatted with "C". For
                            ' example, importe 100, IVA 21 and IRPF 15 print a total of 106.
                            ConfiguracionLinea(New Object() {.Rows(i).Item("minuta"), .Rows(i).Item("expediente"), .Rows(i).Item("numiva"), .Rows(i).Item("NifCliente") & ", " & CType(.Rows(i).Item("Cliente"), String), Round(.Rows(i).Item("importe"), 2, "C"), Round(.Rows(i).Item("IVA"), 2, "C"), Round(.Rows(i).Item("Importe_Irpf"), 2, "C"), _
                                                Round(Round(.Rows(i).Item("importe"), 2) + Round(.Rows(i).Item("iva"), 2) - Round(.Rows(i).Item("Importe_Irpf"), 2), 2, "C")}, _
                                                New Object() {19, 17, 14, 62, 17, 17, 17, 17}, _
                                                    New Object() {FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular}, New Object() {8, 8, 8, 8, 8, 8, 8, 8}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                        Else
                            ConfiguracionLinea(New Object() {.Rows(i).Item("minuta"), .Rows(i).Item("expediente"), "", .Rows(i).Item("NifCliente") & ", " & CType(.Rows(i).Item("Cliente"), String), Round(.Rows(i).Item("importe"), 2, "C"), Round(.Rows(i).Item("IVA"), 2, "C"), Round(.Rows(i).Item("Importe_Irpf"), 2, "C"), _
                                                Round(Round(.Rows(i).Item("importe"), 2) + Round(.Rows(i).Item("iva"), 2) - Round(.Rows(i).Item("Importe_Irpf"), 2), 2, "C")}, _
                                                New Object() {19, 17, 14, 62, 17, 17, 17, 17}, _
                                                    New Object() {FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular}, New Object() {8, 8, 8, 8, 8, 8, 8, 8}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                        End If

                        m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, _
                                            AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                        ' The running totals add the raw column values, not the rounded ones shown
                        ' on each line. A row whose value cannot be added raises an exception that
                        ' the outer handler logs.
                        iTotalImporte = iTotalImporte + .Rows(i).Item("Importe")
                        iTotalIva = iTotalIva + .Rows(i).Item("Iva")
                        iTotalIrpf = iTotalIrpf + .Rows(i).Item("Importe_Irpf")
                    Next

                    ' The grand total rounds each accumulated sum to two decimals before combining
                    ' them. Because of this, it can differ by a cent from the sum of the printed
                    ' row totals.
                    ConfiguracionLinea(New Object() {"", Round(iTotalImporte, 2, "C"), Round(iTotalIva, 2, "C"), Round(iTotalIrpf, 2, "C"), Round(Round(iTotalImporte, 2) + Round(iTotalIva, 2) - Round(iTotalIrpf, 2), 2, "C")}, New Object() {112, 17, 17, 17, 17}, _
                                           New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8, 8, 8, 8}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                    m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, _
                                            AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
                End If
            End With

        Catch exLog As LogSavedException
            ' An exception that has already been logged is rethrown unchanged, so it is not
            ' written to the remote log a second time.
            Throw exLog
        Catch ex As Exception
            ' Any other failure, such as a missing table or column, is written to the remote log
            ' and replaced by a new LogSavedException for the caller.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Adds the charges and credits section from the CargosAbonos table, with the same title,
    ''' underline, header, rows and totals pattern as the minutes section. It uses five columns and
    ''' no IRPF, so each total is simply importe plus IVA.
    ''' </summary>
    Private Sub ResumenCargosAbonos()
        Try
            Dim iTotalImporte As Double
            Dim iTotalIva As Double

            Dim i As Integer

            ' If the CargosAbonos table is absent, Tables returns Nothing and the resulting
            ' exception goes to the logging handler below.
            With m_dSetInforme.Tables("CargosAbonos")
                If .Rows.Count > 0 Then
                    ConfiguracionLinea(New Object() {ResourcesPool.GetString(TEXT_CARGOSABONOS), ""}, New Object() {160, POSICIONY_INICIAL}, _
                                            New Object() {FontStyle.Bold, FontStyle.Regular}, New Object() {10, 8}, New Object() {DF_FONT, DF_FONT})

                    m_oLinea.Add(New LineaPintableInformesImpresion(ESPACIADO_LINEA, iPosicionX, _
                                                                            AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                    ConfiguracionLinea(New Object() {"_________________________"}, New Object() {180}, _
                                            New Object() {FontStyle.Regular}, New Object() {12}, New Object() {DF_FONT})
                    m_oLinea.Add(New LineaPintableInformesImpresion(-11, iPosicionX, _
                                                                           AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                    ' The fourth column is left empty in the header, the rows and the totals line.
                    ' It keeps the 112 plus four 17 layout of the minutes totals line, so the
                    ' amounts line up the same way in both sections.
                    ConfiguracionLinea(New Object() {ResourcesPool.GetString(TEXT_CONCEPTO), ResourcesPool.GetString(TEXT_IMPORTE), ResourcesPool.GetString(TEXT_IVA), "", ResourcesPool.GetString(TEXT_TOTAL)}, New Object() {112, 17, 17, 17, 17}, _
                                            New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8, 8, 8, 8}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                    m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, _
                                            AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                    For i = 0 To .Rows.Count - 1
                        ' Each row total is the rounded importe plus the rounded IVA, rounded
                        ' again. For example, importe 50 and IVA 10.5 print 60.5 in the last
                        ' column, with "C" formatting.
                        ConfiguracionLinea(New Object() {.Rows(i).Item("descripcion"), Round(.Rows(i).Item("Importe"), 2, "C"), Round(.Rows(i).Item("IVA"), 2, "C"), "", Round(Round(.Rows(i).Item("importe"), 2) + Round(.Rows(i).Item("iva"), 2), 2, "C")}, New Object() {112, 17, 17, 17, 17}, _
                                                New Object() {FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular}, New Object() {8, 8, 8, 8, 8}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})

                        m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, _
                                            AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                        ' As in the minutes section, the sums add the unrounded values, and
                        ' rounding happens only when the totals line is built.
                        iTotalImporte = iTotalImporte + .Rows(i).Item("Importe")
                        iTotalIva = iTotalIva + .Rows(i).Item("Iva")
                    Next

                    ConfiguracionLinea(New Object() {"", Round(iTotalImporte, 2, "C"), Round(iTotalIva, 2, "C"), "", Round(Round(iTotalImporte, 2) + Round(iTotalIva, 2), 2, "C")}, New Object() {112, 17, 17, 17, 17}, _
                                           New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, New Object() {8, 8, 8, 8, 8}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                    m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, _
                                            AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
                End If
            End With

        Catch exLog As LogSavedException
            ' Already-logged exceptions pass through untouched; other exceptions are logged once
            ' and converted, matching the minutes section.
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
