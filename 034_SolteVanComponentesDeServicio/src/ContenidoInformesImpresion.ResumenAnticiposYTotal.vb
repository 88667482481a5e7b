' Builds the summary blocks of a printed report: the advances per minute, the final net total, the
' bank account line, the list of files with their locations, and the settlement number heading.
' Every block reads from the shared DataSet m_dSetInforme and makes each line the same way. It
' calls ConfiguracionLinea to set the content, widths, styles, font sizes, font names and,
' optionally, alignment. It then appends a new LineaPintableInformesImpresion built from the
' instance's A* members to m_oLinea, so each ConfiguracionLinea must come right before its Add.
' Every method uses the same error handling: a LogSavedException is rethrown as it is, and any
' other exception is logged remotely and replaced by a LogSavedException, so each error is logged
' only once.
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports System.Configuration
Imports System.Drawing
Imports Generic.Log
Imports Generic.Log.Client

Partial Public Class ContenidoInformesImpresion

#Region "Miembros para la linea del resumen"


#End Region


#Region "Resumen Anticipos"

    ''' <summary>
    ''' Adds a block listing the minutes that have advances, and their total. It does this only when
    ''' the "Minutas" table has at least one row whose "anticipos" value is greater than zero;
    ''' otherwise it adds nothing.
    ''' </summary>
    Private Sub ResumenAnticipos()
        Try
            Dim bMostrarAnticipos As Boolean
            Dim totalAnticipos As Double
            Dim dtMINUTAS As DataTable = Me.m_dSetInforme.Tables("Minutas")
            Dim iIndex As Integer
            ' With an empty "Minutas" table, no lines are added at all, including the total line.
            If dtMINUTAS.Rows.Count > 0 Then
                ' The first pass only decides whether the heading lines are needed. It does not
                ' stop at the first match, but the flag can only go from False to True.
                For iIndex = 0 To dtMINUTAS.Rows.Count - 1
                    If dtMINUTAS.Rows(iIndex).Item("anticipos") > 0 Then
                        bMostrarAnticipos = True
                    End If
                Next
                If bMostrarAnticipos Then
                    ' The heading line gets a width of 160 plus POSICIONY_INICIAL as its second
                    ' width, the same layout used by the ResumenNumero heading.
                    ConfiguracionLinea(New Object() {ResourcesPool.GetString(TEXT_ANTICIPOS), ""}, _
                        New Object() {160, POSICIONY_INICIAL}, _
                        New Object() {FontStyle.Bold, FontStyle.Regular}, _
                        New Object() {10, 8}, _
                        New Object() {DF_FONT, DF_FONT})
                    m_oLinea.Add(New LineaPintableInformesImpresion(ESPACIADO_LINEA, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                    ' A single-column underline 180 wide, matching the table width below: 112 + 4
                    ' × 17 = 180.
                    ConfiguracionLinea(New Object() {"_________________________"}, _
                        New Object() {180}, _
                        New Object() {FontStyle.Regular}, _
                        New Object() {12}, _
                        New Object() {DF_FONT})
                    m_oLinea.Add(New LineaPintableInformesImpresion(-11, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                    ' The column header has five cells. The two middle cells are blank, so only
                    ' the first, second and fifth columns show text, and the amount columns are
                    ' right-aligned.
                    ConfiguracionLinea(New Object() {ResourcesPool.GetString(TEXT_MINUTAS), _
                                                     ResourcesPool.GetString(TEXT_IMPORTE), _
                                                     "", _
                                                     "", _
                                                     ResourcesPool.GetString(TEXT_TOTAL)}, _
                        New Object() {112, 17, 17, 17, 17}, _
                        New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, _
                        New Object() {8, 8, 8, 8, 8}, _
                        New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, _
                        New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                    m_oLinea.Add(New LineaPintableInformesImpresion(-6, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))


                End If

                ' The second pass prints one line per minute with a positive advance. It puts the
                ' same amount in the second and fifth columns and adds the raw column value, not
                ' the formatted string, to the running total.
                For iIndex = 0 To dtMINUTAS.Rows.Count - 1
                    If dtMINUTAS.Rows(iIndex).Item("anticipos") > 0 Then
                        ConfiguracionLinea(New Object() {dtMINUTAS.Rows(iIndex).Item("minuta"), Utilities.Round(dtMINUTAS.Rows(iIndex).Item("Anticipos"), 2, "C"), "", "", Utilities.Round(dtMINUTAS.Rows(iIndex).Item("Anticipos"), 2, "C")}, _
                        New Object() {112, 17, 17, 17, 17}, _
                        New Object() {FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular, FontStyle.Regular}, _
                        New Object() {8, 8, 8, 8, 8}, _
                        New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, _
                        New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                        m_oLinea.Add(New LineaPintableInformesImpresion(-8, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))
                        ' The total is kept as a Double and formatted only once, at the end. For
                        ' two rows of 100 and 50.25 it holds 150.25, which is printed in both
                        ' amount columns of the closing line.
                        totalAnticipos += dtMINUTAS.Rows(iIndex).Item("Anticipos")
                    End If
                Next
                ' The bold total line is added only when the heading was added, so the table is
                ' never left half-drawn.
                If bMostrarAnticipos Then
                    ConfiguracionLinea(New Object() {"", Utilities.Round(totalAnticipos, 2, "C"), "", "", Utilities.Round(totalAnticipos, 2, "C")}, _
                        New Object() {112, 17, 17, 17, 17}, _
                        New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, _
                        New Object() {8, 8, 8, 8, 8}, _
                        New Object() {DF_FONT, DF_FONT, DF_FONT, DF_FONT, DF_FONT}, _
                        New Object() {EJustify.Left, EJustify.Right, EJustify.Right, EJustify.Right, EJustify.Right})
                    m_oLinea.Add(New LineaPintableInformesImpresion(0, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                End If
            End If
            ' Setting the variable to Nothing drops only this local reference; the table stays in
            ' m_dSetInforme.
            dtMINUTAS = Nothing
        Catch swExc As Generic.Log.LogSavedException
            Throw swExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Resumen Total"
    ''' <summary>
    ''' Adds the final net amount line, plus a "PROVISIONAL" line when the summary status calls for
    ''' it. It requires "Resumen" to have at least one row, because row 0 is read without checking
    ''' the row count.
    ''' </summary>
    Private Sub ResumenTotal()
        Try
            Dim strTipoTotal As String
            Dim strImporte As String
            Dim strProvisional As String
            ' The sign of "importe" picks the label. Zero or more uses TEXT_TOTALLIQUIDORECIBIR
            ' with the amount as it is. A negative value uses TEXT_TOTALLIQUIDOPERCIBIR and is
            ' multiplied by -1, so -125.5 prints as 125.5 under the second label and the printed
            ' amount never has a minus sign.
            If Me.m_dSetInforme.Tables("Resumen").Rows(0).Item("importe") >= 0 Then
                strTipoTotal = ResourcesPool.GetString(TEXT_TOTALLIQUIDORECIBIR)
                strImporte = Utilities.Round(Me.m_dSetInforme.Tables("Resumen").Rows(0).Item("importe"), 2, "C")
            Else
                strTipoTotal = ResourcesPool.GetString(TEXT_TOTALLIQUIDOPERCIBIR)
                strImporte = Utilities.Round(-1 * Me.m_dSetInforme.Tables("Resumen").Rows(0).Item("importe"), 2, "C")
            End If

            strProvisional = ""
            ' The marker is added only when "estatus" equals CODIGO_ESTATUS_RESUMEN_PROVISIONAL;
            ' any other status leaves strProvisional empty and skips the extra line.
            If Me.m_dSetInforme.Tables("Resumen").Rows(0).Item("estatus") = CODIGO_ESTATUS_RESUMEN_PROVISIONAL Then
                strProvisional = "PROVISIONAL"
            End If
            ' The first, empty cell is 110 wide and pushes the label and amount to the right. The
            ' amount takes POSICIONY_INICIAL as its width.
            ConfiguracionLinea(New Object() {"", strTipoTotal, strImporte}, _
                New Object() {110, 50, POSICIONY_INICIAL}, _
                New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, _
                New Object() {10, 10, 10}, _
                New Object() {DF_FONT, DF_FONT, DF_FONT}, _
                New Object() {EJustify.Left, EJustify.Right, EJustify.Right})
            m_oLinea.Add(New LineaPintableInformesImpresion(-6, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

            ' The marker line has an empty cell 60 wide, then the text at size 11, which is larger
            ' than the size-10 total line above it.
            If strProvisional <> "" Then
                ConfiguracionLinea(New Object() {"", strProvisional}, _
                    New Object() {60, 50}, _
                    New Object() {FontStyle.Bold, FontStyle.Bold}, _
                    New Object() {11, 11}, _
                    New Object() {DF_FONT, DF_FONT}, _
                    New Object() {EJustify.Left, EJustify.Left})
                m_oLinea.Add(New LineaPintableInformesImpresion(-6, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))
            End If

        Catch swExc As Generic.Log.LogSavedException
            Throw swExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Resumen Cuenta Bancaria"
    ''' <summary>
    ''' Adds one line naming the bank account used for payment. Nothing is added when the
    ''' "CuentaBancaria" table is missing or empty, and only its first row is used.
    ''' </summary>
    Private Sub ResumenCuentaBancaria()
        Try
            Dim strLiquidaEfectivaPorAbono As String
            Dim strBanco As String
            Dim strOficina As String
            Dim strCuenta As String
            If Me.m_dSetInforme.Tables("CuentaBancaria") IsNot Nothing Then
                With Me.m_dSetInforme.Tables("CuentaBancaria")
                    If .Rows.Count > 0 Then
                        ' All three parts start empty, so a DBNull column leaves a blank in the
                        ' sentence instead of causing a failed conversion.
                        strBanco = ""
                        strOficina = ""
                        strCuenta = ""
                        If .Rows(0).Item("banco") IsNot System.DBNull.Value Then
                            ' A bank equal to BANCO_DESCONOCIDO is treated like a missing one and
                            ' printed as blank. The office gets the same treatment with
                            ' OFICINA_DESCONOCIDA below, while the account number has no such
                            ' sentinel check.
                            If Not .Rows(0).Item("banco") = BANCO_DESCONOCIDO Then
                                strBanco = .Rows(0).Item("banco")
                            End If
                        End If
                        If .Rows(0).Item("oficina") IsNot System.DBNull.Value Then
                            If Not .Rows(0).Item("oficina") = OFICINA_DESCONOCIDA Then
                                strOficina = .Rows(0).Item("oficina")
                            End If
                        End If
                        If .Rows(0).Item("cuenta_completa") IsNot System.DBNull.Value Then
                            strCuenta = .Rows(0).Item("cuenta_completa")
                        End If
                        ' Each part is trimmed and then joined with fixed separators. For account
                        ' "X", bank "B" and office "O" the text is the resource text followed by "
                        ' X de B. O". When all three are blank the separators still appear.
                        strLiquidaEfectivaPorAbono = ResourcesPool.GetString(TEXT_LIQUIDACIONEFECTIVACUENTA) & " " & strCuenta.Trim() & " de " & strBanco.Trim() & ". " & strOficina.Trim()

                        Me.ConfiguracionLinea(New Object() {strLiquidaEfectivaPorAbono}, _
                            New Object() {180}, _
                            New Object() {FontStyle.Regular}, _
                            New Object() {10}, _
                            New Object() {DF_FONT})

                        Me.m_oLinea.Add(New LineaPintableInformesImpresion(-6, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                    End If
                End With
            End If
        Catch swExc As Generic.Log.LogSavedException
            Throw swExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region


#Region "Resumen de expedientes"
    ''' <summary>
    ''' Adds the file list. The heading is always added, even when "Expedientes" has no rows. Each
    ''' row then gets a location line and a call to ResumenExpedientesDocumentosEncargantes.
    ''' </summary>
    Private Sub ResumenExpedientes()
        Try
            'Cargar datos disponible
            Dim dtExpedientes As DataTable = Me.m_dSetInforme.Tables("Expedientes")
            Dim strLoc As String

            ConfiguracionLinea(New Object() {"- Relación de Expedientes: ", ""}, _
                New Object() {160, POSICIONY_INICIAL}, _
                New Object() {FontStyle.Bold, FontStyle.Regular}, _
                New Object() {9, 8}, _
                New Object() {DF_FONT, DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-6, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

            ' strExp holds the code of the last file whose title line was printed.
            Dim iIndex As Integer
            Dim strExp As String

            If dtExpedientes.Rows.Count > 0 Then

                For iIndex = 0 To dtExpedientes.Rows.Count - 1
                    ' A title line is printed only when the code differs from the previous row's
                    ' code. The rows must therefore arrive grouped by "expediente_Codigo": codes
                    ' A, A, B print two title lines, but A, B, A print three.
                    If dtExpedientes.Rows(iIndex).Item("expediente_Codigo") <> strExp Then
                        strExp = dtExpedientes.Rows(iIndex).Item("expediente_Codigo")
                        ' The three cells are an indent of 6, a label of 18 and the code joined to
                        ' "titulo" with ", " in 150. That is 174 in total, the same as the
                        ' location line below.
                        ConfiguracionLinea(New Object() {"", "Expediente: ", dtExpedientes.Rows(iIndex).Item("expediente_Codigo") & ", " & dtExpedientes.Rows(iIndex).Item("titulo")}, _
                            New Object() {6, 18, 150}, _
                            New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, _
                            New Object() {8, 8, 8}, _
                            New Object() {DF_FONT, DF_FONT, DF_FONT}, _
                            New Object() {EJustify.Right, EJustify.Right, EJustify.Left})
                        m_oLinea.Add(New LineaPintableInformesImpresion(-8, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))
                    End If

                    ' Street and municipality are joined with a comma, and the postcode
                    ' follows a comma. "Mayor 1", "Lugo" and "27001" give "Mayor 1,Lugo,27001".
                    ' Empty municipality or postcode is skipped.
                    strLoc = dtExpedientes.Rows(iIndex).Item("Calle")
                    If Trim(dtExpedientes.Rows(iIndex).Item("Municipio")) <> "" Then
                        strLoc = strLoc & "," & Trim(dtExpedientes.Rows(iIndex).Item("Municipio"))
                    End If
                    If Trim(dtExpedientes.Rows(iIndex).Item("cp")) <> "" Then
                        strLoc = strLoc & "," & Trim(dtExpedientes.Rows(iIndex).Item("cp"))
                    End If

                    ConfiguracionLinea(New Object() {"", ResourcesPool.GetString(TEXT_SITUACION) & ":", strLoc}, _
                        New Object() {6, 18, 150}, _
                        New Object() {FontStyle.Regular, FontStyle.Regular, FontStyle.Regular}, _
                        New Object() {8, 8, 8}, _
                        New Object() {DF_FONT, DF_FONT, DF_FONT}, _
                        New Object() {EJustify.Right, EJustify.Right, EJustify.Left})
                    m_oLinea.Add(New LineaPintableInformesImpresion(-8, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))

                    ' This runs for every row, not once per file, so a file with two location rows
                    ' gets two calls with the same code.
                    ResumenExpedientesDocumentosEncargantes(CStr(dtExpedientes.Rows(iIndex).Item("expediente_Codigo")))

                Next iIndex
            End If
            dtExpedientes = Nothing
        Catch swExc As Generic.Log.LogSavedException
            Throw swExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Numero"
    ''' <summary>
    ''' Fecha liquidacion
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ResumenNumero()
        ' Adds the settlement number heading and a rule under it. The wording of the heading
        ' depends on whether the settlement date falls before a limit date read from
        ' configuration.
        Dim dFechaLimite As Date
        Dim strNumLiquidacion As String
        Dim dFechaLiq As Date
        Try
            ' If the "FechaMaximaCobroCX" setting cannot be read or converted to a Date, the inner
            ' Catch uses a fixed date string instead, so a bad setting never stops the report.
            Try
                dFechaLimite = ConfigurationSettings.AppSettings("FechaMaximaCobroCX")
            Catch ex As Exception
                dFechaLimite = "1/1/2008"
            End Try

            ' DataSet table lookup ignores case unless two tables differ only by case, so
            ' "resumen" and "Resumen" here reach the same table. With no summary row,
            ' strNumLiquidacion stays Nothing and the heading shows only its label.
            If Me.m_dSetInforme.Tables("resumen").Rows.Count > 0 Then
                strNumLiquidacion = Me.m_dSetInforme.Tables("resumen").Rows(0).Item("Num_Liq")
            End If

            ' The settlement date comes from the first of three sources that has data: the first
            ' "Facturas" row, then the first "Resumen" row, then today's date. The "Facturas"
            ' table must exist even when it is empty.
            If Me.m_dSetInforme.Tables("Facturas").Rows.Count > 0 Then
                dFechaLiq = Me.m_dSetInforme.Tables("Facturas").Rows(0).Item("Fecha")
            Else

                If Me.m_dSetInforme.Tables("Resumen").Rows.Count > 0 Then
                    dFechaLiq = Me.m_dSetInforme.Tables("Resumen").Rows(0).Item("Fecha")
                Else
                    dFechaLiq = Now.ToShortDateString
                End If
            End If

            ' Only the label text differs between the two branches. Dates strictly before the
            ' limit use the first wording, and a date equal to the limit uses the second. Both
            ' branches put the date in the second cell with the same layout.
            If dFechaLiq < dFechaLimite Then
                ConfiguracionLinea(New Object() {"Liquidación Número:   " & strNumLiquidacion, dFechaLiq}, _
                                New Object() {160, POSICIONY_INICIAL}, _
                                New Object() {FontStyle.Bold, FontStyle.Regular}, _
                                New Object() {10, 8}, _
                                New Object() {DF_FONT, DF_FONT})
                m_oLinea.Add(New LineaPintableInformesImpresion(ESPACIADO_LINEA, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))
            Else
                ConfiguracionLinea(New Object() {"Xustificante de Liquidación número:   " & strNumLiquidacion, dFechaLiq}, _
                                New Object() {160, POSICIONY_INICIAL}, _
                                New Object() {FontStyle.Bold, FontStyle.Regular}, _
                                New Object() {10, 8}, _
                                New Object() {DF_FONT, DF_FONT})
                m_oLinea.Add(New LineaPintableInformesImpresion(ESPACIADO_LINEA, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))
            End If

            ' A bold underline 180 wide under the heading, the full width of the report lines.
            ConfiguracionLinea(New Object() {"____________________________________"}, _
                            New Object() {180}, _
                            New Object() {FontStyle.Bold}, _
                            New Object() {12}, _
                            New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-7, Me.iPosicionX, Me.AContenido, Me.AAnchos, Me.AEstilos, Me.ATamFuentes, Me.ATiposFuentes, Me.AJustify))
        Catch swExc As Generic.Log.LogSavedException
            Throw swExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Runs the minute content steps in a fixed sequence. An exception in one step stops the
    ''' remaining steps and goes through the same log-once handling.
    ''' </summary>
    Private Sub SetContenidoMinuta()
        Try
            MinutaEncabezado()
            MinutaNumero()
            MinutaDatos()
            MinutaColegiado()
            MinutaEncargantes()
            MinutaLocalizacion()
            MinutaCantidades()
        Catch swExc As Generic.Log.LogSavedException
            Throw swExc
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
