' Builds the printable lines for two reports: the minuta amounts and number block, and the
' transfer letter with its header, salutation, body text and place-and-date line. Each line is
' made the same way: call ConfiguracionLinea with parallel arrays of content, column widths, font
' styles, font sizes, font names and sometimes justification, then append to m_oLinea a new
' LineaPintableInformesImpresion built from the class-level arrays AContenido, AAnchos, AEstilos,
' ATamFuentes, ATiposFuentes and AJustify. Lines are added in the order they are built. Data comes
' from the first row of named tables in the shared m_dSetInforme data set and from ResourcesPool
' strings.
Imports System.Drawing
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client

Partial Public Class ContenidoInformesImpresion


    'Posiciin dond se empezar a pintar el informe (posX altura, posY anchura) 

    'Arrays auxiliares par crear cada lnea del informe

    ' Cambiado propiedad Image a objeto Image para usar Image.FromFile

    Private Const LONGITUD_MAXIMA_CLIENTE As Integer = 25

    ''' <summary>
    ''' Resource keys passed to ResourcesPool.GetString for the IRPF label, the amounts heading and
    ''' the letter salutation.
    ''' </summary>
    Private Const TEXT_IRPF As String = "TextIrpf"
    Private Const TEXT_CANTIDADES As String = "TextCantidades"
    Private Const TEXT_DISTINGUIDOSR As String = "TextDistinguidoSr"

#Region "Minuta"
    ''' <summary>
    ''' Adds a bold heading and, only when the Minutas table has at least one row, four label/value
    ''' lines for base, IVA, IRPF and total. With no rows, only the heading is added.
    ''' </summary>
    Private Function MinutaCantidades()
        Try

            Dim dBase As Double
            Dim dIrfp As Double
            Dim dIva As Double
            Dim dTotal As Double

            ' Heading line: a single 60-wide bold 10-point column. Each ConfiguracionLinea call
            ' must come before the Add that uses the arrays it sets up for that line.
            ConfiguracionLinea(New Object() {ResourcesPool.GetString(TEXT_CANTIDADES)}, _
                               New Object() {60}, _
                               New Object() {FontStyle.Bold}, _
                               New Object() {10}, _
                               New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            'recuperar valor 
            If (m_dSetInforme.Tables("Minutas").Rows.Count > 0) Then
                ' Base, IVA and IRPF are each rounded to two decimals before the total is
                ' computed, so the printed total matches the sum of the printed figures. A DBNull
                ' in any of these columns makes CDbl throw, which goes to the generic Catch below.
                dBase = Utilities.Round(CDbl(m_dSetInforme.Tables("Minutas").Rows(0)("importe")), 2)
                dIva = Utilities.Round(CDbl(m_dSetInforme.Tables("Minutas").Rows(0)("iva")), 2)
                dIrfp = Utilities.Round(CDbl(m_dSetInforme.Tables("Minutas").Rows(0)("Irpf")), 2)
                ' IRPF is a withholding, so it is subtracted. Example: base 100.00, IVA 21.00,
                ' IRPF 15.00 gives a total of 100 + 21 - 15 = 106.00.
                dTotal = dBase + dIva - dIrfp

                ' Three columns: a 6-wide empty indent, a label as wide as POSICIONY_INICIAL, and
                ' the amount formatted with the "C" format. The amount column is
                ' LONGITUD_MAXIMA_CLIENTE (25) wide and right-justified, so the figures line up.
                ConfiguracionLinea(New Object() {"", ResourcesPool.GetString(TEXT_IMPORTE) & ": ", Utilities.Round(dBase, 2, "C")}, _
                                   New Object() {6, POSICIONY_INICIAL, LONGITUD_MAXIMA_CLIENTE}, _
                                   New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, _
                                   New Object() {8, 8, 8}, _
                                   New Object() {DF_FONT, DF_FONT, DF_FONT}, _
                                   New Object() {EJustify.Left, EJustify.Left, EJustify.Right})
                m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                ConfiguracionLinea(New Object() {"", "Iva.: ", Utilities.Round(dIva, 2, "C")}, _
                                   New Object() {6, POSICIONY_INICIAL, LONGITUD_MAXIMA_CLIENTE}, _
                                   New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, _
                                   New Object() {8, 8, 8}, _
                                   New Object() {DF_FONT, DF_FONT, DF_FONT}, _
                                   New Object() {EJustify.Left, EJustify.Left, EJustify.Right})
                m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                ConfiguracionLinea(New Object() {"", ResourcesPool.GetString(TEXT_IRPF) & ": ", Utilities.Round(dIrfp, 2, "C")}, _
                                   New Object() {6, POSICIONY_INICIAL, LONGITUD_MAXIMA_CLIENTE}, _
                                   New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, _
                                   New Object() {8, 8, 8}, _
                                   New Object() {DF_FONT, DF_FONT, DF_FONT}, _
                                   New Object() {EJustify.Left, EJustify.Left, EJustify.Right})
                m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

                ConfiguracionLinea(New Object() {"", ResourcesPool.GetString(TEXT_TOTAL) & ": ", Utilities.Round(dTotal, 2, "C")}, _
                                   New Object() {6, POSICIONY_INICIAL, LONGITUD_MAXIMA_CLIENTE}, _
                                   New Object() {FontStyle.Bold, FontStyle.Bold, FontStyle.Bold}, _
                                   New Object() {8, 8, 8}, _
                                   New Object() {DF_FONT, DF_FONT, DF_FONT}, _
                                   New Object() {EJustify.Left, EJustify.Left, EJustify.Right})
                ' The total line is added with -6 as its first argument instead of the -7 used by
                ' the three lines above it.
                m_oLinea.Add(New LineaPintableInformesImpresion(-6, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            End If

        Catch ex As LogSavedException
            ' A LogSavedException has already been logged, so it is passed on unchanged and not
            ' logged a second time.
            Throw ex
        Catch ex As Exception
            ' Any other error is written to the remote log and then replaced by a
            ' LogSavedException. Callers therefore only ever see that one exception type from this
            ' method.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Adds the minuta number line, with the date in a second column, followed by a rule line.
    ''' </summary>
    Private Function MinutaNumero()
        Try

            Dim ultimoDiaMes As Date
            Dim MinutaNum As String


            ' Holds the current date, converted to a Date from its short-date string, despite the
            ' variable's name.
            ultimoDiaMes = Now.ToShortDateString

            'recuperar valor 
            If (m_dSetInforme.Tables("Minutas").Rows.Count > 0) Then
                ' Only the first row is read. With no rows MinutaNum stays Nothing, and the
                ' concatenation below prints the label with no number.
                MinutaNum = m_dSetInforme.Tables("Minutas").Rows(0)("Minuta_Num")

            End If

            'Contenido MINUTA
            ConfiguracionLinea(New Object() {"Xustificante de pago da minuta número:   " & MinutaNum, _
                                             ultimoDiaMes}, _
                              New Object() {160, POSICIONY_INICIAL}, _
                              New Object() {FontStyle.Bold, FontStyle.Regular}, _
                               New Object() {10, 8}, _
                               New Object() {DF_FONT, DF_FONT})

            ' Unlike the other lines in this file, this one uses the ESPACIADO_LINEA constant as
            ' its first argument instead of a literal.
            m_oLinea.Add(New LineaPintableInformesImpresion(ESPACIADO_LINEA, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            ' A row of underscores in a single 180-wide bold 12-point column serves as a separator
            ' under the number line.
            ConfiguracionLinea(New Object() {"_______________________________________"}, _
                               New Object() {180}, _
                               New Object() {FontStyle.Bold}, _
                               New Object() {12}, _
                               New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

        Catch lex As LogSavedException
            Throw lex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region 'Minuta

#Region "Transferencias"

    ''' <summary>
    ''' Runs the transfer letter sections in print order: header, salutation and body text, the
    ''' transfers, then place and date. The header must run first because it resets iPosicionX and
    ''' iPosicionY, which the later lines use.
    ''' </summary>
    Private Sub SetContenidoTransferencias()
        Try
            TransferenciasEncabezado()
            TransferenciasTexto()
            Transferencias()
            LugarFecha()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#Region "Encabezado  Transferencias"
    ''' <summary>
    ''' Builds the letter header: logo placement, organisation name, delegation name, a rule line,
    ''' and then the address and NIF.
    ''' </summary>
    Private Function TransferenciasEncabezado()

        Try
            Dim oImg As Graphics

            Dim oLinea As LineaPintableInformesImpresion
            Dim NombreTORTAFEN As String
            Dim NombreDelegacion As String
            Dim DireccionDelegacion As String = Nothing
            Dim ColegiadoNIF As String

            ' Rows(0) is read without a row count check on Colegio and Delegacion. An empty table
            ' throws here and reaches the caller as a LogSavedException.
            NombreTORTAFEN = CStr(m_dSetInforme.Tables("Colegio").Rows(0)("nombre"))
            NombreDelegacion = CStr(m_dSetInforme.Tables("Delegacion").Rows(0)("nombre"))
            ' The NIF comes from the Delegacion table, not from a colegiado record.
            ColegiadoNIF = CStr(m_dSetInforme.Tables("Delegacion").Rows(0)("nif"))

            ' The address is optional. Without a row, DireccionDelegacion stays Nothing and the
            ' address column prints empty.
            If m_dSetInforme.Tables("DireccionDelegacion").Rows.Count > 0 Then

                ' Formatted as "calle, CP municipio " with a trailing space. Example: calle "Rúa
                ' Nova 3", CP 15001 and municipio "A Coruña" give "Rúa Nova 3, 15001 A Coruña ".
                DireccionDelegacion = m_dSetInforme.Tables("DireccionDelegacion").Rows(0)("calle") & ", " & m_dSetInforme.Tables("DireccionDelegacion").Rows(0)("CP") & " " & _
                m_dSetInforme.Tables("DireccionDelegacion").Rows(0)("municipio") & " "
            End If

            ' Resets the drawing position to the report origin before any header line is added.
            iPosicionX = POSICIONX_INICIAL
            iPosicionY = POSICIONY_INICIAL

            'Recupera 
            m_oImage = Image.FromFile(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaImagenFacturasLogoTortafen"))
            ' Logo position and size, set as fields. The image itself is loaded from the path
            ' stored under the RutaImagenFacturasLogoTortafen configuration key.
            CoordenadaXImage = 170
            CoordenadaYImage = 10

            TamañoXImage = 30
            TamañoYImage = 30

            'Encabezado
            ConfiguracionLinea(New Object() {NombreTORTAFEN}, _
                               New Object() {160}, _
                               New Object() {FontStyle.Regular}, _
                               New Object() {16}, _
                               New Object() {DF_FONT})

            ' The first line of the page: the organisation name in a single 160-wide regular
            ' 16-point column.
            oLinea = New LineaPintableInformesImpresion(-15, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify)
            m_oLinea.Add(oLinea)

            ConfiguracionLinea(New Object() {NombreDelegacion}, _
                                       New Object() {160}, _
                                       New Object() {FontStyle.Bold}, _
                                       New Object() {12}, _
                                       New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-10, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            ConfiguracionLinea(New Object() {"___________________________________________________________________________"}, _
                                       New Object() {185}, _
                                       New Object() {FontStyle.Bold}, _
                                       New Object() {12}, _
                                       New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-10, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            ' Two columns on one line: the address in 150 width and the NIF in 30 width, both
            ' regular 10-point.
            ConfiguracionLinea(New Object() {DireccionDelegacion, "  NIF: " & ColegiadoNIF}, _
                                                 New Object() {150, 30}, _
                                                 New Object() {FontStyle.Regular, FontStyle.Regular}, _
                                                 New Object() {10, 10}, _
                                                 New Object() {DF_FONT, DF_FONT})
            ' This is the only line in the file added with a positive first argument.
            m_oLinea.Add(New LineaPintableInformesImpresion(7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function


#End Region 'Encabezados


#Region "Lugar y Fecha"

    ''' <summary>
    ''' Adds the closing "En &lt;municipio&gt; a &lt;date&gt;" line after a 10-wide empty indent
    ''' column.
    ''' </summary>
    Private Sub LugarFecha()
        Try
            Dim Municipio As String
            Dim Fecha As String

            ' Without an address row, Municipio stays Nothing and the line reads "En    a
            ' <date>".
            If m_dSetInforme.Tables("DireccionDelegacion").Rows.Count > 0 Then
                Municipio = CStr(m_dSetInforme.Tables("DireccionDelegacion").Rows(0)("municipio"))

            End If

            ' Uses today's date in the current culture's short date format.
            Fecha = Now.ToShortDateString

            ConfiguracionLinea(New Object() {"", "En  " & Municipio & "  a  " & Fecha}, _
                           New Object() {10, 160}, _
                           New Object() {FontStyle.Regular, FontStyle.Regular}, _
                           New Object() {10, 10}, _
                           New Object() {DF_FONT, DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(0, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Texto  Transferencias"


    ''' <summary>
    ''' Adds the salutation and then the fixed body text of the transfer letter, both taken from
    ''' resources.
    ''' </summary>
    Private Sub TransferenciasTexto()
        Try
            Dim Texto As String

            Texto = ResourcesPool.GetString(TEXT_DISTINGUIDOSR)

            ConfiguracionLinea(New Object() {Texto}, _
                               New Object() {180}, _
                               New Object() {FontStyle.Regular}, _
                               New Object() {10}, _
                               New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-8, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

            Texto = ResourcesPool.GetString("TextTextoInformeTransferencias")

            ' The body text gets a single 250-wide column, wider than the 180 used for the
            ' salutation.
            ConfiguracionLinea(New Object() {Texto}, _
                               New Object() {250}, _
                               New Object() {FontStyle.Regular}, _
                               New Object() {10}, _
                               New Object() {DF_FONT})
            m_oLinea.Add(New LineaPintableInformesImpresion(-7, iPosicionX, AContenido, AAnchos, AEstilos, ATamFuentes, ATiposFuentes, AJustify))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#End Region 'Transferencias

End Class
