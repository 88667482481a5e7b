' Builds the invoice blocks of a printed report: discount and outlay rows with totals, the
' place-and-date line, and a list of expedientes with their location and commissioning documents.
' Each block is added by appending LineaPintableInformesImpresion rows to m_oLinea, so the order
' of calls sets the printed order. Every row takes two steps. First, ConfiguracionLinea is called
' with parallel arrays of cell text, widths, styles, font sizes, font names and, in some calls,
' justification. Then the line object is built from the shared AContenido, AAnchos, AEstilos,
' ATamFuentes, ATiposFuentes and AJustify fields, so the two calls must stay together and in that
' order. Data comes from tables of m_dSetInforme, labels come from the first row of the Textos
' table in dSetTextos, and Documentos calls both Resumen methods once per expediente heading.
Imports Generic.Log
Imports Generic.ServiceComponents
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Text.Encoding
Imports System.Data.SqlClient

Partial Public Class ContenidoInformesImpresion



    Private Const DF_FONT As String = "Arial"
    ''' <summary>
    ''' Used below as the 20-unit width of each amount column.
    ''' </summary>
    Private Const POSICIONY_INICIAL As Integer = 20
    ''' <summary>
    ''' Passed as the first line-object argument for the column-title and separator rows; other rows
    ''' pass literal values such as -6, -7, -8 and 0.
    ''' </summary>
    Private Const ESPACIADO_LINEA As Integer = -12
    ''' <summary>
    ''' Column names read from the first row of the Textos table to get label text.
    ''' </summary>
    Private Const TEXT_APORTACIONES As String = "TextAportaciones"
    Private Const TEXT_IMPORTE As String = "TextImporte"
    Private Const TEXT_CONCEPTO As String = "TextConcepto"

#Region "Cabecera del informe"
    '------------------------
    'Informe de Gestión y de Facturación de la empresa concesionaria
    '------------------------
    'Version: U 112
    'Fecha: 02/04/2007
    '------------------------
    'Descuentos de la factura
    '------------------------

    Private Sub DescuentosFactura()
        ' A LogSavedException from deeper calls is rethrown as is. Any other error is logged
        ' remotely once and replaced by a new LogSavedException, so callers only ever see that
        ' type; every method here uses the same pattern.
        Try
            ' Running totals over both the discount and the outlay rows; they start at 0 and sum
            ' the unrounded column values.
            Dim dTotalImporte As Double
            Dim dTotalIva As Double

            ' Section title in one bold 60-wide cell; no justification array is passed for it.
            ConfiguracionLinea(
                                                    New Object() {dSetTextos.Tables("Textos").Rows(0)(TEXT_APORTACIONES)},
                                                    New Object() {60},
                                                    New Object() {FontStyle.Bold},
                                                    New Object() {10},
                                                    New Object() {DF_FONT}
                                            )
            m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))


            ' Column titles: a 120-wide left-aligned concept cell, then three 20-wide
            ' right-aligned cells for amount, VAT and total.
            ConfiguracionLinea(
                                                    New Object() {dSetTextos.Tables("Textos").Rows(0)(TEXT_CONCEPTO), dSetTextos.Tables("Textos").Rows(0)(TEXT_IMPORTE), dSetTextos.Tables("Textos").Rows(0)("TextIVA"), dSetTextos.Tables("Textos").Rows(0)("TextTOTAL")},
                                                    New Object() {120, POSICIONY_INICIAL, POSICIONY_INICIAL, POSICIONY_INICIAL},
                                                    New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold},
                                                    New Object() {10, 10, 10, 10},
                                                    New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT},
                                                    New Object() {ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Right, ContenidoInformesImpresion.EJustify.Right, ContenidoInformesImpresion.EJustify.Right}
                                         )

            m_oLinea.Add(New LineaPintableInformesImpresion(ESPACIADO_LINEA, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            ' A run of underscores in a single 270-wide cell draws the rule under the column
            ' titles.
            ConfiguracionLinea(
                    New Object() {"__________________________________________________________________________"},
                    New Object() {270},
                    New Object() {FontStyle.Bold},
                    New Object() {12},
                    New Object() {DF_FONT}
            )
            m_oLinea.Add(New LineaPintableInformesImpresion(ESPACIADO_LINEA, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))


            Dim dtDescuentos As DataTable

            Dim nI As Integer

            ' A missing Descuentos table leaves dtDescuentos as Nothing, so reading Rows throws
            ' and the method ends through the catch below; the same holds for Suplidos.
            dtDescuentos = m_dSetInforme.Tables("Descuentos")
            If dtDescuentos.Rows.Count > 0 Then

                For nI = 0 To dtDescuentos.Rows.Count - 1

                    ' The row total is the sum of the two amounts after each is rounded to 2
                    ' places, rounded again and formatted with "C"; the row values themselves are
                    ' not changed.
                    ConfiguracionLinea(
                         New Object() {dtDescuentos.Rows(nI)("descripcion"), Utilities.Round(dtDescuentos.Rows(nI)("Importe"), 2, "C"), Utilities.Round(dtDescuentos.Rows(nI)("IVA"), 2, "C"), Utilities.Round(Utilities.Round(dtDescuentos.Rows(nI)("importe"), 2) + Utilities.Round(dtDescuentos.Rows(nI)("iva"), 2), 2, "C")},
                         New Object() {120, POSICIONY_INICIAL, POSICIONY_INICIAL, POSICIONY_INICIAL},
                         New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold},
                         New Object() {8, 8, 8, 8},
                         New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT},
                         New Object() {ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Right, ContenidoInformesImpresion.EJustify.Right, ContenidoInformesImpresion.EJustify.Right}
                     )

                    ' Each data row passes -7; the totals row at the end passes 0.
                    m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                    ' The totals add the raw column values, not the displayed rounded ones; for
                    ' example, two rows of 1.004 add up to 2.008 before the totals line rounds it,
                    ' so the total can differ from the sum of the printed cells.
                    dTotalImporte += dtDescuentos.Rows(nI)("Importe")
                    dTotalIva += dtDescuentos.Rows(nI)("Iva")
                Next
            End If

            dtDescuentos = Nothing

            ' Suplidos
            Dim dTDataTable As DataTable
            dTDataTable = m_dSetInforme.Tables("Suplidos")
            If dTDataTable.Rows.Count > 0 Then

                For nI = 0 To dTDataTable.Rows.Count - 1

                    ' Outlay rows use the same layout as discount rows, with "(1) " before the
                    ' description, and feed the same running totals.
                    ConfiguracionLinea(
                         New Object() {"(1) " & dTDataTable.Rows(nI)("descripcion"), Utilities.Round(dTDataTable.Rows(nI)("Importe"), 2, "C"), Utilities.Round(dTDataTable.Rows(nI)("IVA"), 2, "C"), Utilities.Round(Utilities.Round(dTDataTable.Rows(nI)("importe"), 2) + Utilities.Round(dTDataTable.Rows(nI)("iva"), 2), 2, "C")},
                         New Object() {120, POSICIONY_INICIAL, POSICIONY_INICIAL, POSICIONY_INICIAL},
                         New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold},
                         New Object() {8, 8, 8, 8},
                         New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT},
                         New Object() {ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Right, ContenidoInformesImpresion.EJustify.Right, ContenidoInformesImpresion.EJustify.Right}
                     )

                    m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                    dTotalImporte += dTDataTable.Rows(nI)("Importe")
                    dTotalIva += dTDataTable.Rows(nI)("Iva")

                Next

            End If

            dTDataTable = Nothing


            ' Totals line: its label comes from TEXTTOTALES, every cell is right-aligned, and its
            ' total column is built from the rounded totals in the same way as for each row.
            ConfiguracionLinea(
                                                   New Object() {dSetTextos.Tables("Textos").Rows(0)("TEXTTOTALES"), Utilities.Round(dTotalImporte, 2, "C"), Utilities.Round(dTotalIva, 2, "C"), Utilities.Round(Utilities.Round(dTotalImporte, 2) + Utilities.Round(dTotalIva, 2), 2, "C")},
                                                   New Object() {120, POSICIONY_INICIAL, POSICIONY_INICIAL, POSICIONY_INICIAL},
                                                   New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold},
                                                   New Object() {8, 8, 8, 8},
                                                   New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT},
                                                   New Object() {ContenidoInformesImpresion.EJustify.Right, ContenidoInformesImpresion.EJustify.Right, ContenidoInformesImpresion.EJustify.Right, ContenidoInformesImpresion.EJustify.Right}
                                       )
            m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    '------------------------
    'Informe de Gestión y de Facturación de la empresa concesionaria
    '------------------------
    'Version: U 621
    'Fecha: 02/04/2007
    '------------------------
    'Lugar y fecha
    '------------------------
    Private Sub LugarFechaFactura()
        Try
            Dim sFecha As String
            Dim sMunicipio As String

            ' Without a DireccionDelegacion row, sMunicipio stays Nothing, which concatenates as
            ' an empty string.
            If m_dSetInforme.Tables("DireccionDelegacion").Rows.Count > 0 Then
                sMunicipio = m_dSetInforme.Tables("DireccionDelegacion").Rows(0)("municipio")
            End If

            ' The date falls back from the first Facturas row, to the first Resumen row, to
            ' today's short date string.
            If m_dSetInforme.Tables("Facturas").Rows.Count > 0 Then
                sFecha = m_dSetInforme.Tables("Facturas").Rows(0)("Fecha")
            Else
                If m_dSetInforme.Tables("Resumen").Rows.Count > 0 Then
                    sFecha = m_dSetInforme.Tables("Resumen").Rows(0)("Fecha")
                Else
                    sFecha = Now.ToShortDateString
                End If
            End If

            ' An empty 10-wide first cell indents the 160-wide text, which keeps two spaces on
            ' each side of "en" and "a".
            ConfiguracionLinea(
                                                    New Object() {"", "En  " & sMunicipio & "  a  " & sFecha},
                                                    New Object() {10, 160},
                                                    New Object() {FontStyle.Bold, FontStyle.Bold},
                                                    New Object() {10, 10},
                                                    New Object() {DF_FONT, DF_FONT}
                                           )
            m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#End Region

#Region "Documentos"

    '------------------------
    'Informe de Gestión y de Facturación de la empresa concesionaria
    '------------------------
    'Version: U 7121
    'Fecha: 02/04/2007
    '------------------------
    'Documentos encargantes
    '------------------------

    Private Sub Documentos()
        Try
            Dim dtDocEnc As DataTable
            Dim sExpCod As String
            Dim I As Integer

            dtDocEnc = m_dSetInforme.Tables("DocumentosEncargantes")
            ' Heading row: a bold label with ": " appended, followed by an empty regular cell.
            ConfiguracionLinea(
                                                   New Object() {dSetTextos.Tables("Textos").Rows(0)("TextRelacion_Expedientes") & ": ", ""},
                                                   New Object() {160, POSICIONY_INICIAL},
                                                   New Object() {FontStyle.Bold, FontStyle.Regular},
                                                   New Object() {9, 8},
                                                   New Object() {DF_FONT, DF_FONT}
                                           )
            m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
            If dtDocEnc.Rows.Count > 0 Then
                For I = 0 To dtDocEnc.Rows.Count - 1
                    ' A heading prints only when the code differs from the previous row's, so rows
                    ' of one expediente must be contiguous; if a code reappears after another, its
                    ' heading and details print again. sExpCod starts as Nothing, which compares
                    ' equal to an empty code, so a first row with an empty code gets no heading.
                    If dtDocEnc.Rows(I)("expediente_Codigo") <> sExpCod Then
                        sExpCod = dtDocEnc.Rows(I)("expediente_Codigo")

                        ' Heading cells: a 6-wide blank indent, a 2-wide dash, then "code, title"
                        ' in a 148-wide cell.
                        ConfiguracionLinea(
                                        New Object() {"", "-", dtDocEnc.Rows(I)("expediente_Codigo") & ", " & dtDocEnc.Rows(I)("Expediente_titulo")},
                                        New Object() {6, 2, 148},
                                        New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold},
                                        New Object() {8, 8, 8},
                                        New Object() {DF_FONT, DF_FONT, DF_FONT},
                                        New Object() {ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Left}
                                         )
                        m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
                        ' The details follow their heading in this order: the location line, then
                        ' the document lines of the same expediente.
                        Call ResumenExpedientesSituacion(dtDocEnc.Rows(I)("expediente_Codigo"))
                        Call ResumenExpedientesDocumentosEncargantes(dtDocEnc.Rows(I)("expediente_Codigo"))
                    End If
                Next
            End If
            dtDocEnc = Nothing
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '------------------------
    'Informe de Gestión y de Facturación de la empresa concesionaria
    '------------------------
    'Version: U 7121
    'Fecha: 02/04/2007
    '------------------------
    'Expedientes
    '------------------------
    Private Sub ResumenExpedientesSituacion(ByVal sExpCod As String)
        Try
            Dim sCalle As String
            Dim rows As DataRow()
            Dim iResult As Integer

            ' Single quotes in the code are doubled for the Select filter, so A'B becomes 'A''B'
            ' instead of ending the literal early.
            rows = m_dSetInforme.Tables("Expedientes").Select("Expediente_Codigo='" & Replace(sExpCod, "'", "''") & "'")
            ' iResult is never assigned, so it stays 0 and only the first matching row is used;
            ' when no row matches, nothing is printed.
            If rows.GetLength(0) > 0 Then
                sCalle = rows(iResult)("Calle")
                ' Blank municipio or cp values are skipped after trimming. Municipio and cp are
                ' each appended after a comma: Calle "Mayor 1", Municipio "", cp
                ' "28001" gives "Mayor 1,28001".
                If Trim(rows(iResult)("Municipio")) <> "" Then sCalle = sCalle & "," & Trim(rows(iResult)("Municipio"))
                If Trim(rows(iResult)("cp")) <> "" Then sCalle = sCalle & "," & Trim(rows(iResult)("cp"))

                ' An 8-wide blank indent, then the TEXTSITUACION label and the built address in a
                ' 164-wide cell.
                ConfiguracionLinea(
                                        New Object() {"", dSetTextos.Tables("Textos").Rows(0)("TEXTSITUACION") & ": " & sCalle},
                                        New Object() {8, 164},
                                        New Object() {FontStyle.Regular, FontStyle.Regular},
                                        New Object() {8, 8},
                                        New Object() {DF_FONT, DF_FONT},
                                        New Object() {ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Left}
                                )
                m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '------------------------
    'Informe de Gestión y de Facturación de la empresa concesionaria
    '------------------------
    'Version: U 7121
    'Fecha: 02/04/2007
    '------------------------
    'Documentos Encargantes de cada expediente
    '------------------------
    Private Sub ResumenExpedientesDocumentosEncargantes(ByVal sExpCod As String)
        Try
            Dim rows As DataRow()
            Dim idDoc As Integer
            Dim sEncargante As String
            Dim sTituloDocumento As String
            Dim sTitulo As String
            Dim nI As Integer

            ' Re-reads DocumentosEncargantes filtered to this expediente, with quotes escaped the
            ' same way as in ResumenExpedientesSituacion.
            rows = m_dSetInforme.Tables("DocumentosEncargantes").Select("Expediente_Codigo='" & Replace(sExpCod, "'", "''") & "'")
            ' idDoc starts at -1, so the first row prints unless its id is -1. Consecutive rows
            ' that share id_documento collapse into one line, which takes Titulo and Encargante
            ' from the first of those rows.
            idDoc = -1
            For nI = 0 To rows.GetLength(0) - 1
                If idDoc <> rows(nI)("id_documento") Then

                    sTituloDocumento = rows(nI)("Titulo")
                    idDoc = rows(nI)("id_documento")
                    sEncargante = rows(nI)("Encargante")
                    ' For id 3, title Plano and commissioner A, this gives "<TEXTFASE> 3: Plano.
                    ' <TEXTENCARGANTE>: A".
                    sTitulo = dSetTextos.Tables("Textos").Rows(0)("TEXTFASE") & " " & idDoc.ToString & ": " & sTituloDocumento & ". " & dSetTextos.Tables("Textos").Rows(0)("TEXTENCARGANTE") & ": " & sEncargante

                    ' Uses the same 8-wide indent as the location line, with a 166-wide text cell.
                    ConfiguracionLinea(
                                            New Object() {"", sTitulo},
                                            New Object() {8, 166},
                                            New Object() {FontStyle.Regular, FontStyle.Regular},
                                            New Object() {8, 8},
                                            New Object() {DF_FONT, DF_FONT},
                                            New Object() {ContenidoInformesImpresion.EJustify.Left, ContenidoInformesImpresion.EJustify.Left}
                                    )
                    m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                End If
            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

End Class
