' Builds the summary part of a printed invoice report as a list of printable lines. The header,
' discount, supplementary-charge and note data come from the m_dSetInforme dataset and the fixed
' texts from dSetTextos. Every line is made in two steps: ConfiguracionLinea fills the shared
' arrays AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes and AJustify, then a new
' LineaPintableInformesImpresion is built from those arrays and appended to m_oLinea. Because the
' arrays are shared, each Add must come right after its own ConfiguracionLinea call.
' SetContenidoResumen sets the order in which the blocks are appended.
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Data
Imports System.Collections
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents

Partial Public Class ContenidoInformesImpresion

#Region "Declaraciones"


    ' Declaramos coordenadas principales:
    Private Const POSICIONX_INICIAL As Integer = 15

    ' Declaramos otras constantes

    Private Const TEXT_TOTAL As String = "TextTotal"
    ''' <summary>
    ''' These keys, together with TEXT_TOTAL, are resource names passed to ResourcesPool.GetString
    ''' to get the column headings of the discounts table, so they must match entries in the
    ''' resource store.
    ''' </summary>
    Private Const TEXT_IVA As String = "TextIva"
    Private Const TEXT_DESCUENTOS As String = "TextDescuentos"

#End Region


#Region "Seccion resumen"

    ''' <summary>
    ''' Appends an optional note block and then an optional explanation block for the
    ''' supplementary-charge invoice, each shown only when its data exists. Nothing is appended when
    ''' both are absent.
    ''' </summary>
    Private Function ResumenResena() ' As Object
        Dim sDescripcion As String
        Try

            ' AndAlso stops the check on an empty "resena" table, so Rows(0) is never read when
            ' there are no rows. A DBNull note also leaves sDescripcion unassigned.
            If m_dSetInforme.Tables("resena").Rows.Count > 0 AndAlso m_dSetInforme. _
            Tables("resena").Rows(0)("Resena") IsNot DBNull.Value Then
                sDescripcion = m_dSetInforme.Tables("resena").Rows(0)("Resena")
            End If

            ' An unassigned sDescripcion is Nothing, and in VB Nothing compares equal to "". A
            ' missing note or an empty note therefore both skip the whole block.
            If sDescripcion <> "" Then
                ' The two blank two-column lines (widths 10 and 160) only separate the note from
                ' what comes before it. The body is then built from the fixed texts
                ' TextCuerpoResena1, the note prefixed with "   - ", and TextCuerpoResena2.
                ConfiguracionLinea(New Object() {"", ""}, New Object() {10, 160}, _
                New Object() {FontStyle.Regular, FontStyle.Regular}, New Object() {8, 8}, _
                New Object() {Me.DF_FONT, Me.DF_FONT}, _
                New Object() {EJustify.Left, EJustify.Left})
                Me.m_oLinea.Add(New LineaPintableInformesImpresion(-6, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                ConfiguracionLinea(New Object() {"", ""}, New Object() {10, 160}, _
                New Object() {FontStyle.Regular, FontStyle.Regular}, New Object() {8, 8}, _
                New Object() {Me.DF_FONT, Me.DF_FONT}, _
                New Object() {EJustify.Left, EJustify.Left})
                Me.m_oLinea.Add(New LineaPintableInformesImpresion(-6, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                ' The text is read from the first row of the "Textos" table in dSetTextos. That
                ' table must have at least one row with this column, or the lookup throws and the
                ' exception is logged.
                ConfiguracionLinea(New Object() {" " & dSetTextos.Tables("Textos").Rows(0).Item("TextCuerpoResena1")}, _
                New Object() {180}, _
                New Object() {FontStyle.Bold}, New Object() {8}, _
                New Object() {Me.DF_FONT})
                Me.m_oLinea.Add(New LineaPintableInformesImpresion(-7, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                ConfiguracionLinea(New Object() {"   - " & sDescripcion}, _
                New Object() {170}, _
                New Object() {FontStyle.Bold}, New Object() {8}, _
                New Object() {Me.DF_FONT})
                Me.m_oLinea.Add(New LineaPintableInformesImpresion(-7, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                ConfiguracionLinea(New Object() {" " & dSetTextos.Tables("Textos").Rows(0).Item("TextCuerpoResena2")}, _
                New Object() {180}, _
                New Object() {FontStyle.Bold}, New Object() {8}, _
                New Object() {Me.DF_FONT})
                Me.m_oLinea.Add(New LineaPintableInformesImpresion(0, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

            End If

            ' incorporamos los datos de la factura de suplidos
            With m_dSetInforme.Tables("Suplidos")
                ' The explanation is printed once for the whole table, not once per row, as soon
                ' as any supplementary-charge row exists. The rows themselves are listed by
                ' ResumenDescuentos.
                If .Rows.Count > 0 Then
                    ConfiguracionLinea(New Object() {"", ""}, _
                        New Object() {10, 160}, _
                        New Object() {FontStyle.Regular, FontStyle.Regular}, _
                        New Object() {8, 8}, _
                        New Object() {Me.DF_FONT, Me.DF_FONT}, _
                        New Object() {EJustify.Left, EJustify.Left})
                    Me.m_oLinea.Add(New LineaPintableInformesImpresion _
                        (-6, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                        Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                    ConfiguracionLinea(New Object() _
                        {" " & dSetTextos.Tables("Textos").Rows(0).Item("TextExplicacionFacturaSuplido1")}, _
                        New Object() {180}, _
                        New Object() {FontStyle.Bold}, New Object() {8}, _
                        New Object() {Me.DF_FONT})
                    Me.m_oLinea.Add(New LineaPintableInformesImpresion _
                        (-7, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                        Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                    ConfiguracionLinea(New Object() _
                        {" " & dSetTextos.Tables("Textos").Rows(0).Item("TextExplicacionFacturaSuplido2")}, _
                        New Object() {180}, _
                        New Object() {FontStyle.Bold}, New Object() {8}, _
                        New Object() {Me.DF_FONT})
                    Me.m_oLinea.Add(New LineaPintableInformesImpresion _
                        (-7, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                        Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))
                End If
            End With


        Catch ex As LogSavedException
            ' A LogSavedException means the error was already recorded further down, so it is
            ' passed on without logging it again.
            Throw ex
        Catch ex As Exception
            ' Any other error is written to the remote log once and replaced by LogSavedException.
            ' Callers up the chain then know that no further logging is needed.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Fills the summary by calling each block method in turn, and the call order is the order the
    ''' lines appear in m_oLinea. ResumenEncabezado goes first because it resets iPosicionX and
    ''' iPosicionY, which every later line uses.
    ''' </summary>
    Private Sub SetContenidoResumen()

        Try

            Me.ResumenEncabezado()
            Me.ResumenNumero()
            Me.Colegiado()
            Me.ResumenMinutas()
            Me.ResumenDescuentos()
            Me.ResumenCargosAbonos()
            Me.ResumenAnticipos()
            Me.ResumenTotal()
            Me.ResumenCuentaBancaria()
            ' The invoiced-document block is appended last, after the bank account details.
            Me.Documentos()     ' 20130911  se incorpora la impresión de documento facturado.

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Builds the page header: the logo image, the college name, the delegation name, a ruled
    ''' separator, and then the delegation address with its NIF on one row. It needs at least one
    ''' row in "Colegio" and in "Delegacion". An empty table throws on Rows(0), and the error is
    ''' logged and turned into LogSavedException.
    ''' </summary>
    Private Function ResumenEncabezado() ' As Object
        Try
            Dim sDescripcion As String
            Dim colegioNombre As String, delegacionNombre As String, delegacionDireccion As String, delegacionNIF As String
            Dim linea As LineaPintableInformesImpresion

            sDescripcion = m_dSetInforme.DataSetName

            colegioNombre = m_dSetInforme.Tables("Colegio").Rows(0).Item("nombre")
            delegacionNombre = m_dSetInforme.Tables("Delegacion").Rows(0).Item("nombre")
            delegacionNIF = m_dSetInforme.Tables("Delegacion").Rows(0).Item("nif")
            ' The address is optional. With no "DireccionDelegacion" rows, delegacionDireccion
            ' stays Nothing, and the address cell prints empty next to the NIF. When present, it
            ' is made as calle & ", " & CP & " " & municipio & " ".
            If m_dSetInforme.Tables("DireccionDelegacion").Rows.Count > 0 Then
                delegacionDireccion = m_dSetInforme.Tables("DireccionDelegacion").Rows(0).Item("calle") & _
                    ", " & m_dSetInforme.Tables("DireccionDelegacion").Rows(0).Item("CP") & _
                    " " & m_dSetInforme.Tables("DireccionDelegacion").Rows(0).Item("municipio") & " "
            End If

            ' Situamos posición 1er renglón:
            Me.iPosicionX = POSICIONX_INICIAL
            ' Sets the starting point for the lines that follow, with X starting at
            ' POSICIONX_INICIAL (15). Every line built afterwards takes Me.iPosicionX from here.
            Me.iPosicionY = POSICIONY_INICIAL


            'establecemos variables y colocamos la imagen del logo:
            m_oImage = Drawing.Image.FromFile(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaImagenFacturasLogoTortafen"))
            Me.CoordenadaXImage = 170
            Me.CoordenadaYImage = 10
            Me.TamañoXImage = 30
            Me.TamañoYImage = 30


            ' The college name has a single 160-wide cell at size 16. The delegation name below it
            ' is bold at size 12.
            ConfiguracionLinea(New Object() {colegioNombre}, _
                New Object() {160}, _
                New Object() {FontStyle.Regular}, New Object() {16}, _
                New Object() {Me.DF_FONT})
            linea = New LineaPintableInformesImpresion(-15, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify)
            Me.m_oLinea.Add(linea)

            ConfiguracionLinea(New Object() _
                {delegacionNombre}, _
                New Object() {160}, _
                New Object() {FontStyle.Bold}, New Object() {12}, _
                New Object() {Me.DF_FONT})
            Me.m_oLinea.Add(New LineaPintableInformesImpresion(-10, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

            ConfiguracionLinea(New Object() _
                {"___________________________________________________________________________"}, _
                New Object() {185}, New Object() {FontStyle.Bold}, New Object() {12}, _
                New Object() {Me.DF_FONT})
            Me.m_oLinea.Add(New LineaPintableInformesImpresion(-10, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

            ' The two cells are 150 and 30 wide, 180 in total, matching the width of the discounts
            ' table rows.
            ConfiguracionLinea(New Object() _
                {delegacionDireccion, "  NIF: " & delegacionNIF}, _
                New Object() {150, 30}, _
                New Object() {FontStyle.Regular, FontStyle.Regular}, New Object() {10, 10}, _
                New Object() {Me.DF_FONT, Me.DF_FONT})
            Me.m_oLinea.Add(New LineaPintableInformesImpresion(-6, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


#Region "Seccion Descuentos, Suplidos y Cargos"

    ''' <summary>
    ''' Prints one table for the rows of "Descuentos" followed by the rows of "Suplidos", both with
    ''' the same five columns: concept, amount, VAT, an empty column, and total. It ends with one
    ''' bold row that sums both tables together.
    ''' </summary>
    Private Sub ResumenDescuentos()
        ' The running sums of the raw amounts and raw VAT from both tables. They start at 0, so if
        ' both tables are empty the closing row prints zeros.
        Dim dbTotal, dbIVA As Double
        Try
            Dim i As Integer

            ' The heading row has two cells: the localized "discounts" title in bold, and an empty
            ' second cell.
            ConfiguracionLinea(New Object() _
                {ResourcesPool.GetString(TEXT_DESCUENTOS), ""}, _
                New Object() {160, Me.POSICIONY_INICIAL}, _
                New Object() {FontStyle.Bold, FontStyle.Regular}, _
                New Object() {10, 8}, _
                New Object() {Me.DF_FONT, Me.DF_FONT})
            Me.m_oLinea.Add(New LineaPintableInformesImpresion(ESPACIADO_LINEA, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

            ConfiguracionLinea(New Object() {"_________________________"}, _
                New Object() {180}, New Object() {FontStyle.Regular}, _
                New Object() {12}, New Object() {Me.DF_FONT})
            Me.m_oLinea.Add(New LineaPintableInformesImpresion(-11, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

            ' The column widths 112+17+17+17+17 add up to 180. The heading row and every data row
            ' use the same widths and justification so the columns line up.
            ConfiguracionLinea(New Object() {ResourcesPool.GetString(TEXT_CONCEPTO), _
                ResourcesPool.GetString(TEXT_IMPORTE), _
                ResourcesPool.GetString(TEXT_IVA), "", _
                ResourcesPool.GetString(TEXT_TOTAL)}, _
                New Object() {112, 17, 17, 17, 17}, _
                New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, _
                New Object() {8, 8, 8, 8, 8}, _
                New Object() {Me.DF_FONT, Me.DF_FONT, Me.DF_FONT, Me.DF_FONT, Me.DF_FONT}, _
                New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
            Me.m_oLinea.Add(New LineaPintableInformesImpresion(-6, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

            ' Recorremos los resultados:
            With m_dSetInforme.Tables("Descuentos")
                If .Rows.Count > 0 Then
                    ' The total for each row is worked out as Utilities.Round(Round(importe,2) +
                    ' Round(iva,2), 2). For example, an amount of 12.344 and VAT of 2.592 round to
                    ' 12.34 and 2.59, giving 14.93. This is the sum of the two figures printed
                    ' beside it.
                    For i = 0 To .Rows.Count - 1
                        ' Añadimos un elemento y posicionamos y rellenamos su contenido:
                        ConfiguracionLinea(New Object() {.Rows(i).Item("descripcion"), _
                            Utilities.Round(CDbl(.Rows(i).Item("Importe")), 2, "C"), _
                            Utilities.Round(CDbl(.Rows(i).Item("IVA")), 2, "C"), _
                            "", _
                            Utilities.Round(Utilities.Round(CDbl(.Rows(i).Item("importe")), 2) + Utilities.Round(CDbl(.Rows(i).Item("iva")), 2), 2, "C")}, _
                            New Object() {112, 17, 17, 17, 17}, _
                            New Object() {FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular}, _
                            New Object() {8, 8, 8, 8, 8}, _
                            New Object() {Me.DF_FONT, Me.DF_FONT, Me.DF_FONT, Me.DF_FONT, Me.DF_FONT}, _
                            New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                        Me.m_oLinea.Add(New LineaPintableInformesImpresion(-8, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                            Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                        ' The sums use the unrounded values, with late-bound addition of the cell
                        ' object. A DBNull amount or VAT throws here (as does CDbl above), and the
                        ' error is logged.
                        dbTotal += .Rows(i).Item("Importe")
                        dbIVA += .Rows(i).Item("Iva")
                    Next
                End If
            End With

            ' Sección suplidos
            ' en la tabla de suplidos hay las mismas columnas que en descuentos así que 
            ' añadimos el código necesario para la impresión de los suplidos
            With m_dSetInforme.Tables("Suplidos")

                ' Recorremos los resultados:
                If .Rows.Count > 0 Then
                    ' The supplementary-charge rows have the same columns as the discounts, so
                    ' they use the same cell layout and add into the same dbTotal and dbIVA. The
                    ' closing row therefore covers both tables.
                    For i = 0 To .Rows.Count - 1
                        ' Añadimos un elemento y posicionamos y rellenamos su contenido:
                        ConfiguracionLinea(New Object() {.Rows(i).Item("descripcion"), _
                            Utilities.Round(CDbl(.Rows(i).Item("Importe")), 2, "C"), _
                            Utilities.Round(CDbl(.Rows(i).Item("IVA")), 2, "C"), _
                            "", _
                            Utilities.Round(Utilities.Round(CDbl(.Rows(i).Item("importe")), 2) + Utilities.Round(CDbl(.Rows(i).Item("iva")), 2), 2, "C")}, _
                            New Object() {112, 17, 17, 17, 17}, _
                            New Object() {FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular}, _
                            New Object() {8, 8, 8, 8, 8}, _
                            New Object() {Me.DF_FONT, Me.DF_FONT, Me.DF_FONT, Me.DF_FONT, Me.DF_FONT}, _
                            New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                        Me.m_oLinea.Add(New LineaPintableInformesImpresion(-7, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                            Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                        ' Adding to the same accumulators makes the closing row a combined figure
                        ' for discounts plus supplementary charges.
                        dbTotal += .Rows(i).Item("Importe")
                        dbIVA += .Rows(i).Item("Iva")
                    Next
                End If
            End With

            ' Sección total
            ConfiguracionLinea(New Object() _
                {"", _
                Utilities.Round(dbTotal, 2, "C"), _
                 Utilities.Round(dbIVA, 2, "C"), _
                 "", _
                 Utilities.Round(Utilities.Round(dbTotal, 2) + Utilities.Round(dbIVA, 2), 2, "C")}, _
                New Object() {112, 17, 17, 17, 17}, _
                New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, _
                New Object() {8, 8, 8, 8, 8}, _
                New Object() {Me.DF_FONT, Me.DF_FONT, Me.DF_FONT, Me.DF_FONT, Me.DF_FONT}, _
                New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
            ' The closing row rounds the accumulated sums only at this point. For example, amounts
            ' of 1.004 and 1.004 sum to 2.008 and print as 2.01, while the rows above show 1.00
            ' each. The total for this row is again made from the two separately rounded sums.
            Me.m_oLinea.Add(New LineaPintableInformesImpresion(0, Me.iPosicionX, Me.AContenido, Me.AAnchos, _
                Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

        Catch ex As LogSavedException
            ' A LogSavedException from further down is rethrown as-is, so it is not logged twice.
            Throw ex
        Catch ex As Exception
            ' Any other failure, such as a missing table, a missing column or a DBNull amount, is
            ' logged remotely and then reported as LogSavedException.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region


#End Region

End Class
