Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms
Imports System.Xml

Namespace Generic.ServiceComponents

    ''' <summary>Small helpers shared by the screens and the server components.</summary>
    Public Class Utilities

        ''' <summary>Direction of the ordering of a paged result.</summary>
        Public Enum DataOrdering
            Ascending = 0
            Descending = 1
        End Enum

        Private Const LETRAS_ANCHAS As String = "MWmwQOGDÑ@%"
        Private Const CARACTERES_ALEATORIOS As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
        Private Shared ReadOnly m_oAleatorio As New Random()

#Region "Colores"
        ''' <summary>The color written as "r,g,b" (or as an HTML color such as "#4D6782").</summary>
        Public Shared Function ColorStringToRGB(ByVal sColor As String) As Color
            ' A colour not yet set (the user's colours are read after the splash is up) is no colour: the control keeps its own.
            If String.IsNullOrEmpty(sColor) Then Return Color.Empty
            Dim asPartes() As String = sColor.Split(","c)
            If asPartes.Length = 3 Then
                Return Color.FromArgb(CInt(asPartes(0).Trim()), CInt(asPartes(1).Trim()), CInt(asPartes(2).Trim()))
            End If
            Return ColorTranslator.FromHtml(sColor.Trim())
        End Function

        ''' <summary>The color as "r,g,b".</summary>
        Public Shared Function RGBToColorString(ByVal oColor As Color) As String
            Return oColor.R & "," & oColor.G & "," & oColor.B
        End Function

        ''' <summary>The color with iCantidad added to each of its components (kept within 0-255).</summary>
        Public Shared Function SumaColor(ByVal oColor As Color, ByVal iCantidad As Integer) As Color
            Return Color.FromArgb(oColor.A, Limita(oColor.R + iCantidad), Limita(oColor.G + iCantidad), Limita(oColor.B + iCantidad))
        End Function

        Private Shared Function Limita(ByVal iValor As Integer) As Integer
            Return Math.Max(0, Math.Min(255, iValor))
        End Function
#End Region

#Region "Números y textos"
        ''' <summary>Rounds half away from zero (2,345 gives 2,35 with two decimals).</summary>
        Public Shared Function Round(ByVal dValor As Double, ByVal iDecimales As Integer) As Double
            Return Math.Round(dValor, iDecimales, MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>The rounded value written with the format given (e.g. "C" for currency).</summary>
        Public Shared Function Round(ByVal dValor As Double, ByVal iDecimales As Integer, ByVal sFormato As String) As String
            Return Round(dValor, iDecimales).ToString(sFormato)
        End Function

        ''' <summary>True when the regional settings read numbers with a decimal comma, as the application writes them.</summary>
        Public Shared Function CompruebaFormatoNumerico() As Boolean
            Dim oFormato As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
            Return oFormato.NumberDecimalSeparator = "," AndAlso oFormato.NumberGroupSeparator <> ","
        End Function

        ''' <summary>How many wide letters (M, W, Q, O...) the text has.</summary>
        Public Shared Function NumeroCaracteresLargosEnTexto(ByVal sTexto As String) As Integer
            Dim iNumero As Integer = 0
            If sTexto Is Nothing Then Return 0
            For Each cLetra As Char In sTexto
                If LETRAS_ANCHAS.IndexOf(cLetra) >= 0 Then iNumero += 1
            Next
            Return iNumero
        End Function

        ''' <summary>A random text of iLongitud capital letters and digits.</summary>
        Public Shared Function CadenaAleatoria(ByVal iLongitud As Integer) As String
            Dim sb As New StringBuilder(iLongitud)
            SyncLock m_oAleatorio
                For i As Integer = 1 To iLongitud
                    sb.Append(CARACTERES_ALEATORIOS(m_oAleatorio.Next(CARACTERES_ALEATORIOS.Length)))
                Next
            End SyncLock
            Return sb.ToString()
        End Function

        ''' <summary>Seconds from dteFecha2 to dteFecha1 (positive when dteFecha1 is later).</summary>
        Public Shared Function CompareDatesInSeconds(ByVal dteFecha1 As Date, ByVal dteFecha2 As Date) As Long
            Return CLng(Math.Truncate((dteFecha1 - dteFecha2).TotalSeconds))
        End Function

        ''' <summary>SHA-1 of the text (UTF-8), as 40 capital hexadecimal digits.</summary>
        Public Shared Function GeneraHash(ByVal sTexto As String) As String
            Using oSha As SHA1 = SHA1.Create()
                Return Hexadecimal(oSha.ComputeHash(Encoding.UTF8.GetBytes(If(sTexto, ""))), True)
            End Using
        End Function

        ''' <summary>MD5 of the text (UTF-8), as 32 small hexadecimal digits.</summary>
        Public Shared Function CalcularHash(ByVal sTexto As String) As String
            Using oMd5 As MD5 = MD5.Create()
                Return Hexadecimal(oMd5.ComputeHash(Encoding.UTF8.GetBytes(If(sTexto, ""))), False)
            End Using
        End Function

        Friend Shared Function Hexadecimal(ByVal abBytes() As Byte, ByVal bMayusculas As Boolean) As String
            Dim sb As New StringBuilder(abBytes.Length * 2)
            For Each b As Byte In abBytes
                sb.Append(b.ToString(If(bMayusculas, "X2", "x2")))
            Next
            Return sb.ToString()
        End Function
#End Region

#Region "Datos"
        ''' <summary>Adds a copy of every row of dTableOrigen to dTableDestino (columns matched by name).</summary>
        Public Shared Sub AppendRowsToDataTable(ByVal dTableDestino As DataTable, ByVal dTableOrigen As DataTable)
            For Each dRow As DataRow In dTableOrigen.Rows
                dTableDestino.ImportRow(dRow)
            Next
        End Sub

        ''' <summary>Keeps only the columns named (in any case): removes every other column of the table.</summary>
        Public Shared Sub DeleteColumnsFromTable(ByVal dTable As DataTable, ByVal ParamArray asColumnas() As String)
            For i As Integer = dTable.Columns.Count - 1 To 0 Step -1
                If Array.FindIndex(asColumnas, Function(s) String.Compare(s, dTable.Columns(i).ColumnName, True) = 0) < 0 Then dTable.Columns.RemoveAt(i)
            Next
        End Sub

        ''' <summary>
        ''' Page iNumPagina (from 1) of iFilasPagina rows of the table, under the table's name; the whole
        ''' table when either is 0. The table is taken out of its DataSet, so that the page can take its place.
        ''' </summary>
        Public Shared Function PaginaResultados(ByVal dTable As DataTable, ByVal iNumPagina As Integer, ByVal iFilasPagina As Integer) As DataTable
            Dim dTablePagina As DataTable = dTable.Clone()
            Dim iInicio As Integer = 0
            Dim iFin As Integer = dTable.Rows.Count - 1
            If iNumPagina > 0 AndAlso iFilasPagina > 0 Then
                iInicio = (iNumPagina - 1) * iFilasPagina
                iFin = Math.Min(iFin, iInicio + iFilasPagina - 1)
            End If
            For i As Integer = iInicio To iFin
                dTablePagina.ImportRow(dTable.Rows(i))
            Next
            If Not dTable.DataSet Is Nothing Then dTable.DataSet.Tables.Remove(dTable)
            Return dTablePagina
        End Function

        ''' <summary>The table as text: the column names, then each row, fields split by sSeparadorColumnas.</summary>
        Public Shared Function GetSeparatedStringFromDataTable(ByVal dTable As DataTable, ByVal sSeparadorColumnas As String, ByVal sSeparadorFilas As String) As String
            Dim sb As New StringBuilder()
            Dim asCampos(dTable.Columns.Count - 1) As String
            For i As Integer = 0 To dTable.Columns.Count - 1
                asCampos(i) = dTable.Columns(i).ColumnName
            Next
            sb.Append(String.Join(sSeparadorColumnas, asCampos))
            For Each dRow As DataRow In dTable.Rows
                sb.Append(sSeparadorFilas)
                For i As Integer = 0 To dTable.Columns.Count - 1
                    asCampos(i) = If(dRow.IsNull(i), "", dRow(i).ToString())
                Next
                sb.Append(String.Join(sSeparadorColumnas, asCampos))
            Next
            Return sb.ToString()
        End Function

        ''' <summary>Adds to oPadre an element sNombre whose text is oValor ("" for DBNull); returns it.</summary>
        Public Shared Function CrearElementoXML(ByVal xmlDoc As XmlDocument, ByVal oPadre As XmlNode, ByVal sNombre As String, ByVal oValor As Object) As XmlElement
            Dim xmlElemento As XmlElement = xmlDoc.CreateElement(sNombre)
            If Not oValor Is Nothing AndAlso Not TypeOf oValor Is DBNull Then xmlElemento.InnerText = oValor.ToString()
            oPadre.AppendChild(xmlElemento)
            Return xmlElemento
        End Function
#End Region

#Region "Ficheros, procesos y pantalla"
        ''' <summary>Writes the PDF to a file (sNombre in the temporary folder, or a new name there when "") and returns its path.</summary>
        Public Shared Function GetPdfFromBytes(ByVal abPdf() As Byte, ByVal sNombre As String) As String
            Dim sRuta As String
            If sNombre Is Nothing OrElse sNombre = "" Then
                sRuta = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pdf")
            Else
                sRuta = Path.Combine(Path.GetTempPath(), sNombre)
            End If
            File.WriteAllBytes(sRuta, abPdf)
            Return sRuta
        End Function

        ''' <summary>Runs the command line through the shell; waits for it when bSincrono. Returns the process id.</summary>
        Public Shared Function ExecuteCommandLineApp(ByVal sComando As String, ByVal bSincrono As Boolean, ByVal bVisible As Boolean) As Integer
            Dim oInfo As ProcessStartInfo
            If Path.DirectorySeparatorChar = "\"c Then
                oInfo = New ProcessStartInfo("cmd.exe", "/S /C """ & sComando & """")
            Else
                oInfo = New ProcessStartInfo("/bin/sh", "-c """ & sComando.Replace("""", "\""") & """")
            End If
            Return Ejecuta(oInfo, bSincrono, bVisible)
        End Function

        ''' <summary>Runs the program with its arguments; waits for it when bSincrono. Returns the process id.</summary>
        Public Shared Function ExecuteCommandLineAppWithArguments(ByVal sAplicacion As String, ByVal bSincrono As Boolean, ByVal bVisible As Boolean, ByVal sArgumentos As String) As Integer
            Return Ejecuta(New ProcessStartInfo(sAplicacion, sArgumentos), bSincrono, bVisible)
        End Function

        Private Shared Function Ejecuta(ByVal oInfo As ProcessStartInfo, ByVal bSincrono As Boolean, ByVal bVisible As Boolean) As Integer
            oInfo.UseShellExecute = False
            oInfo.CreateNoWindow = Not bVisible
            oInfo.WindowStyle = If(bVisible, ProcessWindowStyle.Normal, ProcessWindowStyle.Hidden)
            Using oProceso As Process = Process.Start(oInfo)
                Dim iId As Integer = oProceso.Id
                If bSincrono Then oProceso.WaitForExit()
                Return iId
            End Using
        End Function

        Public Shared Function IsProcessRunning(ByVal sNombreProceso As String) As Boolean
            Return Process.GetProcessesByName(sNombreProceso).Length > 0
        End Function

        ''' <summary>Ends every process of that name (but this one); waits for each to end when bEsperar.</summary>
        Public Shared Sub KillProcess(ByVal sNombreProceso As String, ByVal bEsperar As Boolean)
            Dim iActual As Integer = Process.GetCurrentProcess().Id
            For Each oProceso As Process In Process.GetProcessesByName(sNombreProceso)
                If oProceso.Id <> iActual Then
                    oProceso.Kill()
                    If bEsperar Then oProceso.WaitForExit()
                End If
            Next
        End Sub

        Public Shared Function PrintersAvailable() As Boolean
            Return Printing.PrinterSettings.InstalledPrinters.Count > 0
        End Function

        ''' <summary>A picture of the window's top left iAncho x iAlto area.</summary>
        Public Shared Function FormCapture(ByVal hVentana As IntPtr, ByVal iAncho As Integer, ByVal iAlto As Integer) As Image
            Dim oControl As Control = Control.FromHandle(hVentana)
            If oControl Is Nothing OrElse iAncho <= 0 OrElse iAlto <= 0 Then Return Nothing
            Dim oCompleta As New Bitmap(Math.Max(oControl.Width, iAncho), Math.Max(oControl.Height, iAlto))
            oControl.DrawToBitmap(oCompleta, New Rectangle(0, 0, oCompleta.Width, oCompleta.Height))
            Dim oCaptura As New Bitmap(iAncho, iAlto)
            Using g As Graphics = Graphics.FromImage(oCaptura)
                g.DrawImage(oCompleta, New Rectangle(0, 0, iAncho, iAlto), New Rectangle(0, 0, iAncho, iAlto), GraphicsUnit.Pixel)
            End Using
            oCompleta.Dispose()
            Return oCaptura
        End Function
#End Region

    End Class

End Namespace
