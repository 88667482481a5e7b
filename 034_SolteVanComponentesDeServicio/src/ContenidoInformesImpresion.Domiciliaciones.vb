' Builds the printable lines of the direct-debit receipt table from the "Domiciliaciones" table of
' m_dSetInforme and appends them, in print order, to m_oLinea. Each line follows the same two
' steps: ConfiguracionLinea is called with the line's texts, column widths, styles, font sizes,
' fonts and alignments, and a LineaPintableInformesImpresion is then built from the AContenido,
' AAnchos, AEstilos, ATamFuentes, ATiposFuentes and AJustify members. The result is a bold header,
' one line per record and a separator plus total line, or no lines at all when the table is empty.
Imports System.Drawing
Imports Generic.ServiceComponents.Utilities
Imports Generic.Resources

Partial Public Class ContenidoInformesImpresion

#Region "Fase Desarrollo"

#Region "constantes"
    ''' <summary>
    ''' Alignment code given for each column; in the header and record lines only the last (amount)
    ''' column is Right.
    ''' </summary>
    Private Enum EJustify As Integer
        Left = 0
        Right = 1
    End Enum
#End Region

    '''<summary>
    ''' Procedimiento que crea la línea de cabecera de la tabla del recibo de domiciliaciones,
    ''' añade todas las líneas correspondientes a los objetos de tipo domiciliaciones
    ''' y las líneas del total.
    ''' Dejándolas preparadas para ser impresas por el formulario.
    ''' Todas estas líneas se almacenan en la arraylist m_oLinea
    '''</summary>
    Private Sub Domiciliaciones()
        Try
            Dim iImporteTotal As Double
            Dim sFactura As String

            Dim tDomiciliaciones As DataTable
            tDomiciliaciones = m_dSetInforme.Tables("Domiciliaciones")

            If tDomiciliaciones.Rows.Count > 0 Then
                ConfiguracionLinea(New Object() {ResourcesPool.GetString(TEXT_COLEGIADO), "Cuenta", "D.C.", ResourcesPool.GetString(TEXT_BANCO), "Fact.", ResourcesPool.GetString(TEXT_IMPORTE)}, New Object() {57, 18, 8, 60, 17, POSICIONY_INICIAL}, New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, New Object() {7, 7, 7, 7, 7, 7}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Right})
                m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                For i As Integer = 0 To tDomiciliaciones.Rows.Count - 1
                    Dim sBanco, sOficina, sCodigoBanco, sCodigoOficina, sCuenta, sDigControl As String

                    ' Every field is reset for each row, so a null column prints blank instead of
                    ' repeating the previous row's value; sFactura is declared outside the loop
                    ' and needs the same reset.
                    sBanco = "" : sOficina = "" : sCodigoBanco = "" : sCodigoOficina = "" : sCuenta = "" : sDigControl = ""
                    sFactura = ""

                    ' Bank and branch names stay blank when null or equal to the BANCO_DESCONOCIDO
                    ' or OFICINA_DESCONOCIDA placeholder values.
                    If Not tDomiciliaciones.Rows(i)("banco") Is System.DBNull.Value AndAlso Not tDomiciliaciones.Rows(i)("banco") = BANCO_DESCONOCIDO Then sBanco = CStr(tDomiciliaciones.Rows(i)("banco"))
                    If Not tDomiciliaciones.Rows(i)("oficina") Is System.DBNull.Value AndAlso Not tDomiciliaciones.Rows(i)("oficina") = OFICINA_DESCONOCIDA Then sOficina = CStr(tDomiciliaciones.Rows(i)("oficina"))

                    If Not tDomiciliaciones.Rows(i)("codigo_banco") Is System.DBNull.Value Then sCodigoBanco = CStr(tDomiciliaciones.Rows(i)("codigo_Banco"))
                    If Not tDomiciliaciones.Rows(i)("codigo_oficina") Is System.DBNull.Value Then sCodigoOficina = CStr(tDomiciliaciones.Rows(i)("codigo_oficina"))

                    If Not tDomiciliaciones.Rows(i)("Cuenta") Is System.DBNull.Value Then sCuenta = CStr(tDomiciliaciones.Rows(i)("cuenta"))
                    If Not tDomiciliaciones.Rows(i)("digito_control") Is System.DBNull.Value Then sDigControl = CStr(tDomiciliaciones.Rows(i)("digito_Control"))
                    If Not tDomiciliaciones.Rows(i)("factura_num") Is System.DBNull.Value Then sFactura = CStr(tDomiciliaciones.Rows(i)("factura_num"))

                    ' The bank column joins codes and names as
                    ' "codigo_banco/codigo_oficina:banco,oficina", so codes 1234 and 5678 with
                    ' unknown names give "1234/5678:,". The amount is printed with its sign
                    ' flipped, so a stored importe of -25.50 shows as 25.50.
                    ConfiguracionLinea(New Object() {CStr(tDomiciliaciones.Rows(i)("Nombre")).ToUpper, sCuenta, sDigControl, sCodigoBanco & "/" & sCodigoOficina & ":" & sBanco & "," & sOficina, sFactura, Round((-1) * tDomiciliaciones.Rows(i)("importe"), 2, "C")}, New Object() {57, 18, 8, 60, 17, POSICIONY_INICIAL}, New Object() {FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular}, New Object() {7, 7, 7, 7, 7, 7}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Left, EJustify.Right})
                    m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                    ' The total adds the same sign-flipped value rounded to two decimals, so it
                    ' matches the sum of the printed rows; rows stored as -12.50 and -7.25 give a
                    ' total of 19.75.
                    iImporteTotal += Round((-1) * tDomiciliaciones.Rows(i)("Importe"), 2)

                Next


                ' Separator line: the underline sits in the fourth column, above where the total
                ' amount is printed next.
                ConfiguracionLinea(New Object() {"", "", "", "_________________"}, New Object() {55, POSICIONY_INICIAL, 80, LONGITUD_MAXIMA_CLIENTE}, New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Regular}, New Object() {8, 8, 10, 7}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right})
                m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))
                ' Total line: the label goes in the right-aligned third column and the accumulated
                ' amount in the fourth.
                ConfiguracionLinea(New Object() {"", "", ResourcesPool.GetString(TEXT_TOTAL) & ": ", Round(iImporteTotal, 2, "C")}, New Object() {55, POSICIONY_INICIAL, 80, LONGITUD_MAXIMA_CLIENTE}, New Object() {FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular}, New Object() {8, 8, 9, 9}, New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT}, New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right})
                m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            End If

            tDomiciliaciones = Nothing

        Catch ex As Generic.Log.LogSavedException
            ' This exception has already been logged, so it is rethrown without being logged
            ' again.
            Throw ex
        Catch ex As Exception
            ' Any other error is written to the remote log once and replaced by LogSavedException,
            ' so callers that catch that type do not log it a second time.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

End Class
