' Prints a list of reports through the .NET PrintDocument pipeline, measuring in millimetres.
' OnBeginPrint resets the shared cursor: current report, line counter, page number within the
' report, and X/Y position. The framework then calls OnPrintPage once per sheet. It draws each
' report's image on that report's first sheet and passes lines one at a time to PintarLinea. After
' each line, ComprobarNuevaPagina decides whether the sheet is full or the report is finished;
' each report starts on a fresh sheet.
Imports System.Drawing
Imports Generic

Public Class InformesImpresion
    Inherits System.Drawing.Printing.PrintDocument
    Private m_dSetInforme As DataSet
    Private Const IMAGEN_LOGO_TORTAFEN = "logoTORTAFEN"
    Private bnuevaPagina As Boolean
    ''' <summary>
    ''' Page height in millimetres; ComprobarNuevaPagina ends a sheet once Y reaches 280 - 15 = 265.
    ''' </summary>
    Private Const TamañoPaginaY = 280
    Private oImage As Image
    Private iPosicionX As Integer
    Private iPosicionY As Integer
    ''' <summary>
    ''' Reports to print, read late-bound through iInforme: each item must expose Imagen,
    ''' CoordenadaXImage, CoordenadaYImage, TamañoXImage, TamañoYImage, NumeroLineas and
    ''' GetLinea(index) returning a LineaPintableInformesImpresion.
    ''' </summary>
    Private m_AoContenido As ArrayList
    Private iContadorLineas As Integer
    ''' <summary>
    ''' Page number within the current report, not the job; 0 marks the report's first sheet, the
    ''' only one where its image is drawn.
    ''' </summary>
    Private iNumeroPagina As Integer
    Private iInforme As Integer
    '----------------------------------------------------------------------
    Private AContenido As ArrayList
    Private AAnchos As ArrayList
    Private AEstilos As ArrayList
    Private ATamFuentes As ArrayList
    Private ATiposFuentes As ArrayList
    Private AJustify As ArrayList

    Public Event ImpresionFinalizada(ByVal e As System.Drawing.Printing.PrintEventArgs)
    Public Event ImpresionIniciada(ByVal e As System.Drawing.Printing.PrintEventArgs)

    ''' <summary>
    ''' Values match the Select Case in PintarLinea: Left = 0 truncates and left-aligns, Right = 1
    ''' right-aligns within the column.
    ''' </summary>
    Private Enum EJustify
        Left
        Right
    End Enum

    Const DF_FONT As String = "Arial"
    Const POSICIONX_INICIAL As Integer = 15
    Const POSICIONY_INICIAL As Integer = 20
    Const POSICIONY_INICIAL_NUEVA_PAGINA As Integer = 20
    Const MARGEN_INFERIOR As Integer = 15

    Public Sub New(ByVal AoContenido As ArrayList)
        Me.m_AoContenido = AoContenido
    End Sub
    'Se marca el bnueva pagina a false, y se calcula el lugar del texto  
    Protected Overrides Sub OnBeginPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
        ' Runs once per print job before any page, so the reset lets the same instance print again
        ' from the first report. Error pattern used throughout: a LogSavedException is rethrown
        ' untouched, and any other exception is written to the remote log and replaced by a
        ' LogSavedException, so each failure is logged once.
        Try
            MyBase.OnBeginPrint(e)
            bnuevaPagina = False
            iPosicionX = POSICIONX_INICIAL
            iPosicionY = POSICIONY_INICIAL
            iInforme = 0
            iNumeroPagina = 0
            'Variable que obtendra el numero de lineas de cada informe
            iContadorLineas = 0
            RaiseEvent ImpresionIniciada(e)
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub 'OnBeginPrint
    Protected Overrides Sub OnEndPrint(ByVal e As System.Drawing.Printing.PrintEventArgs)
        Try
            MyBase.OnEndPrint(e)
            RaiseEvent ImpresionFinalizada(e)
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub
    Public Property Imagen() As Image
        Get
            Return oImage
        End Get
        Set(ByVal value As Image)
            oImage = value
        End Set
    End Property
    'completada pagina o informe, tanto si hay mas informes como si no
    Private Sub ComprobarNuevaPagina(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal NLineas As Integer, ByVal NInformes As Integer)
        Try
            bnuevaPagina = False
            If iPosicionY >= TamañoPaginaY - 15 Then
                If iContadorLineas < NLineas Then
                    'Cuando el informe no cabe en la pagina, aumentamos el numero de pagina
                    iNumeroPagina = iNumeroPagina + 1
                    ' la posicion en Y para empezar se resetea
                    iPosicionY = POSICIONY_INICIAL_NUEVA_PAGINA ' se resetea
                    bnuevaPagina = True
                End If
            End If

            'Cuando hemos terminado con un informe
            If iContadorLineas = NLineas Then
                'Pasamos al siguiente informe
                iInforme = iInforme + 1
                'Comprobamos que haya informes que imprimir
                If iInforme < NInformes Then
                    'Si hay informes más, se resetea las paginas, el contador de lineas, la posicion de Y, y se indica que debe crear nueva pagina
                    iContadorLineas = 0
                    iNumeroPagina = 0
                    iPosicionY = POSICIONY_INICIAL_NUEVA_PAGINA
                    bnuevaPagina = True
                End If
            End If
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub 'ComprobarNuevaPagina
    Private Function PintarLinea(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal Linea As LineaPintableInformesImpresion)
        Dim g As System.Drawing.Graphics
        Dim I As Integer
        Dim oFont As System.Drawing.Font
        Dim iPosicionJustify As Double
        Dim oBrush As System.Drawing.Brush
        Dim oFuente As System.Drawing.Font
        Dim SCadena As String
        Dim oSize As System.Drawing.SizeF

        Try
            g = e.Graphics
            g.PageUnit = System.Drawing.GraphicsUnit.Millimeter
            oBrush = System.Drawing.Brushes.Black

            ' Each line starts at its own X; the cursor then moves right by every column width,
            ' whether or not that element is drawn.
            iPosicionX = Linea.X

            'pintamos cada uno de los elementos ( cajas de texto ) que componen la linea.
            For I = 0 To Linea.ElementosLinea - 1
                If oFont IsNot Nothing Then oFont.Dispose()
                oFont = New System.Drawing.Font(CStr(Linea.GetTipoFuente(I)), CInt(Linea.GetFuente(I)), CType(Linea.GetEstilo(I), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point)

                ' Nothing, or a value other than 0 or 1, leaves the column blank but still
                ' reserves its width.
                If IsNothing(Linea.GetJustify(I)) = False Then
                    Select Case CInt(Linea.GetJustify(I))
                        Case 0
                            oSize = g.MeasureString(Linea.GetContenido(I), oFont)
                            ' Drops the last character until the width, rounded to whole
                            ' millimetres, fits the column width from the default property. The
                            ' shortened text is written back into the line's content list. An
                            ' empty string measures 0 wide, so the loop always stops.
                            While CInt(oSize.Width) > CInt(Linea(I))
                                Linea.SetContenido(I) = Linea.GetContenido(I).Substring(0, Linea.GetContenido(I).Length - 1)
                                oSize = g.MeasureString(Linea.GetContenido(I), oFont)
                            End While
                            g.DrawString(Linea.GetContenido(I), oFont, oBrush, iPosicionX, iPosicionY)
                        Case 1
                            oSize = g.MeasureString(Linea.GetContenido(I), oFont)
                            ' Right edge of the column minus text width: a column at 15, 40 wide,
                            ' with text 12 wide, draws at 15 + 40 - 12 = 43.
                            iPosicionJustify = (iPosicionX + Linea(I)) - oSize.Width
                            g.DrawString(Linea.GetContenido(I), oFont, oBrush, iPosicionJustify, iPosicionY)
                    End Select
                End If

                iPosicionX = iPosicionX + CInt(Linea(I))
            Next
            ' Height comes from the last element's font only, and the sum is rounded into an
            ' Integer. A line with no elements has no font here and fails with a
            ' NullReferenceException, which surfaces as a LogSavedException.
            iPosicionY = iPosicionY + oFont.GetHeight()
            oFont.Dispose()
            ' RestaY is added after the line, so a positive value leaves extra space below it.
            iPosicionY = iPosicionY + Linea.RestaY
            Return iPosicionY
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function
    Protected Overrides Sub OnPrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim g As System.Drawing.Graphics
        Dim NumeroMaximoLineas As Integer

        Try
            'INICIAMOS PAGINA
            bnuevaPagina = False
            'Obtenemos el objeto grafico
            g = e.Graphics
            g.PageScale = 1
            g.PageUnit = System.Drawing.GraphicsUnit.Millimeter

            'Comprobamos que no hay que crear nueva pagina
            If (bnuevaPagina = False) Then
                'Comprobamos que existe un informe que imprimir
                While iInforme < m_AoContenido.Count And bnuevaPagina = False
                    If iNumeroPagina = 0 Then
                        'COMPROBAMOS SI HAY QUE PONER IMAGEN
                        If Not (m_AoContenido(iInforme).Imagen Is Nothing) Then
                            g.DrawImage(m_AoContenido(iInforme).Imagen, m_AoContenido(iInforme).CoordenadaXImage, m_AoContenido(iInforme).CoordenadaYImage, m_AoContenido(iInforme).TamañoXImage, m_AoContenido(iInforme).TamañoYImage)
                        End If
                        'FIN COMPROBACION IMAGENES
                    End If
                    'Obtenemos el numero de lineas del informe
                    NumeroMaximoLineas = m_AoContenido(iInforme).NumeroLineas
                    ' A report with no lines never enters the inner loop, so this call is what
                    ' moves past it.
                    If NumeroMaximoLineas = 0 Then
                        ComprobarNuevaPagina(e, NumeroMaximoLineas, m_AoContenido.Count)
                    End If

                    While iContadorLineas < NumeroMaximoLineas And bnuevaPagina = False
                        If bnuevaPagina = False Then
                            Me.PintarLinea(e, m_AoContenido(iInforme).GetLinea(iContadorLineas))
                            ' The counter rises before the check so ComprobarNuevaPagina compares
                            ' completed lines with the total.
                            iContadorLineas = iContadorLineas + 1
                            ComprobarNuevaPagina(e, NumeroMaximoLineas, m_AoContenido.Count)
                        End If
                    End While
                End While
            End If
            ' The flag is True only when a sheet filled or a report ended with more reports left;
            ' otherwise every report has been drawn.
            If bnuevaPagina = True Then
                'Quedan mas paginas
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub 'OnPrintPage


End Class
