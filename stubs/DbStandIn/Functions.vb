' Stand-in for the built-in functions of SQL Server (GETDATE, LEN, CHARINDEX, CONVERT, DATEDIFF, DATEADD,
' DATEPART, YEAR, MONTH, DAY, LEFT, RIGHT, HASHBYTES, fn_varbintohexstr) and of the Access/Jet engine (Now,
' Mid, Nz, IsNull, IIf, Len, InStr, UCase, LCase, CStr, CInt, CLng, CDbl, Val) that the queries call and SQLite has not: SQLite functions.
' Dates are kept as text yyyy-MM-dd HH:mm:ss.
Imports System.Globalization
Imports Mono.Data.Sqlite

''' <summary>
''' Register does its work only on its first call: it hands every nested SqliteFunction subclass to
''' SQLite, so queries written for SQL Server or Jet can call these names. Each Invoke takes
''' SQLite's argument values and reads dates through ToDate. Most functions return DBNull for a
''' null. Dates come back as text through DateText.
''' </summary>
Friend Class Functions

    Private Shared s_bRegistered As Boolean

    Public Shared Sub Register()
        If s_bRegistered Then Return
        s_bRegistered = True
        For Each oType As Type In GetType(Functions).GetNestedTypes(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
            If GetType(SqliteFunction).IsAssignableFrom(oType) Then SqliteFunction.RegisterFunction(oType)
        Next
    End Sub

    Public Shared Function DateText(ByVal dtDate As Date) As String
        Return dtDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    ' The college's server reads day/month/year text (its login's language is Spanish), as style 103 writes it.
    Private Shared ReadOnly s_asDateFormats() As String = {"yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyyMMdd", "yyyyMMdd HH:mm:ss", "dd/MM/yyyy", "dd/MM/yyyy HH:mm:ss"}

    Private Shared Function IsNull(ByVal oValue As Object) As Boolean
        Return oValue Is Nothing OrElse TypeOf oValue Is DBNull
    End Function

    Public Shared Function ToDate(ByVal oValue As Object) As Date
        If TypeOf oValue Is Date Then Return CDate(oValue)
        Dim sValue As String = Convert.ToString(oValue, CultureInfo.InvariantCulture).Trim()
        Dim dtDate As Date
        If Date.TryParseExact(sValue, s_asDateFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, dtDate) Then Return dtDate
        Return Date.Parse(sValue, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function Text(ByVal oValue As Object) As String
        Return Convert.ToString(oValue, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>yy, mm, dd, hh, mi, ss and their long names as one of year, month, day, hour, minute, second, week.</summary>
    Private Shared Function DatePart(ByVal oPart As Object) As String
        Select Case Text(oPart).Trim().ToLowerInvariant()
            Case "year", "yy", "yyyy" : Return "year"
            Case "month", "mm", "m" : Return "month"
            Case "day", "dd", "d", "dayofyear", "dy", "y" : Return "day"
            Case "week", "wk", "ww" : Return "week"
            Case "hour", "hh" : Return "hour"
            Case "minute", "mi", "n" : Return "minute"
            Case "second", "ss", "s" : Return "second"
            Case Else : Throw New ArgumentException("Unknown date part " & Text(oPart))
        End Select
    End Function

    <SqliteFunction(Name:="GETDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Private Class GetDate
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            ' Unlike SQL Server's GETDATE, which returns a datetime with milliseconds, this stub
            ' gives text cut to whole seconds.
            Return DateText(Date.Now)
        End Function
    End Class

    <SqliteFunction(Name:="NOW", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Private Class Now
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return DateText(Date.Now)
        End Function
    End Class

    <SqliteFunction(Name:="LEN", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class Len
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return Text(args(0)).TrimEnd(" "c).Length
        End Function
    End Class

    ''' <summary>CHARINDEX(sought, text[, start]): 1-based, 0 when absent, case apart.</summary>
    <SqliteFunction(Name:="CHARINDEX", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Private Class CharIndex
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) OrElse IsNull(args(1)) Then Return DBNull.Value
            Dim iStart As Integer = If(args.Length > 2 AndAlso Not IsNull(args(2)), Math.Max(CInt(args(2)), 1), 1)
            Dim sText As String = Text(args(1))
            If iStart > sText.Length Then Return 0
            ' SQL Server matches by the column's collation, which may be case sensitive; this stub
            ' always ignores case.
            Return sText.IndexOf(Text(args(0)), iStart - 1, StringComparison.OrdinalIgnoreCase) + 1
        End Function
    End Class

    ''' <summary>Jet's InStr(start, text, sought): 1-based, 0 when absent.</summary>
    <SqliteFunction(Name:="INSTR", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Private Class InStr3
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(1)) OrElse IsNull(args(2)) Then Return DBNull.Value
            Dim sText As String = Text(args(1))
            Dim iStart As Integer = Math.Max(CInt(args(0)), 1)
            If iStart > sText.Length Then Return 0
            Return sText.IndexOf(Text(args(2)), iStart - 1, StringComparison.OrdinalIgnoreCase) + 1
        End Function
    End Class

    ''' <summary>
    ''' CONVERT('type', value[, style]): to text (varchar/char, cut to its length; dates by style 101,
    ''' 103, 104, 105, 108, 112, 120, 121), to a number (int, bigint, decimal, float, money, bit) or to a
    ''' date (datetime, date, smalldatetime; text read by style 103 or 101 when given).
    ''' </summary>
    <SqliteFunction(Name:="CONVERT", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Private Class ConvertTo
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(1)) Then Return DBNull.Value
            Dim sType As String = Text(args(0)).ToLowerInvariant().Replace(" ", "")
            Dim iStyle As Integer = If(args.Length > 2 AndAlso Not IsNull(args(2)), CInt(args(2)), -1)
            Dim sBase As String = sType
            Dim iLength As Integer = -1
            If sType.Contains("(") Then
                sBase = sType.Substring(0, sType.IndexOf("("c))
                Integer.TryParse(sType.Substring(sType.IndexOf("("c) + 1).TrimEnd(")"c).Split(","c)(0), iLength)
            End If
            Select Case sBase
                Case "varchar", "nvarchar", "char", "nchar", "text", "ntext"
                    Dim sValue As String
                    If iStyle >= 0 Then
                        ' SQL Server applies a style only when the value is a date and returns a
                        ' text argument unchanged. This stub reads any value as a date and
                        ' reformats it, so a text that ToDate cannot read throws.
                        sValue = ToDate(args(1)).ToString(StyleFormat(iStyle), CultureInfo.InvariantCulture)
                    Else
                        sValue = Text(args(1))
                    End If
                    ' SQL Server cuts a varchar written without a length to 30 characters; here a
                    ' missing length leaves the text whole.
                    If iLength > 0 AndAlso sValue.Length > iLength Then sValue = sValue.Substring(0, iLength)
                    Return sValue
                Case "int", "bigint", "smallint", "tinyint", "bit"
                    ' SQL Server rejects text such as '3.5' when converting to int, while this
                    ' stub truncates it to 3.
                    Return CLng(Math.Truncate(Convert.ToDouble(args(1), CultureInfo.InvariantCulture)))
                Case "decimal", "numeric", "float", "real", "money"
                    Return Convert.ToDouble(args(1), CultureInfo.InvariantCulture)
                Case "datetime", "date", "smalldatetime", "datetime2"
                    Dim dtValue As Date
                    If iStyle >= 0 AndAlso TypeOf args(1) Is String Then
                        dtValue = Date.ParseExact(Text(args(1)).Trim(), StyleFormat(iStyle), CultureInfo.InvariantCulture)
                    Else
                        dtValue = ToDate(args(1))
                    End If
                    If sBase = "date" Then dtValue = dtValue.Date
                    Return DateText(dtValue)
                Case Else
                    Return args(1)
            End Select
        End Function

        Private Shared Function StyleFormat(ByVal iStyle As Integer) As String
            Select Case iStyle
                Case 101 : Return "MM/dd/yyyy"
                Case 103 : Return "dd/MM/yyyy"
                Case 104 : Return "dd.MM.yyyy"
                Case 105 : Return "dd-MM-yyyy"
                Case 108 : Return "HH:mm:ss"
                Case 112 : Return "yyyyMMdd"
                Case 121 : Return "yyyy-MM-dd HH:mm:ss.fff"
                ' SQL Server raises an error for a style it does not know; here any other style,
                ' 120 included, falls back to yyyy-MM-dd HH:mm:ss.
                Case Else : Return "yyyy-MM-dd HH:mm:ss"
            End Select
        End Function
    End Class

    ''' <summary>DATEDIFF('part', from, to): the part's boundaries crossed, as SQL Server counts them.</summary>
    <SqliteFunction(Name:="DATEDIFF", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Private Class DateDiff
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(1)) OrElse IsNull(args(2)) Then Return DBNull.Value
            Dim dtFrom As Date = ToDate(args(1))
            Dim dtTo As Date = ToDate(args(2))
            Select Case DatePart(args(0))
                Case "year" : Return dtTo.Year - dtFrom.Year
                Case "month" : Return (dtTo.Year - dtFrom.Year) * 12 + dtTo.Month - dtFrom.Month
                Case "day" : Return CLng((dtTo.Date - dtFrom.Date).TotalDays)
                Case "week" : Return CLng(Math.Floor((dtTo.Date.AddDays(-dtTo.DayOfWeek) - dtFrom.Date.AddDays(-dtFrom.DayOfWeek)).TotalDays / 7))
                Case "hour" : Return CLng((Trunc(dtTo, TimeSpan.TicksPerHour) - Trunc(dtFrom, TimeSpan.TicksPerHour)).TotalHours)
                Case "minute" : Return CLng((Trunc(dtTo, TimeSpan.TicksPerMinute) - Trunc(dtFrom, TimeSpan.TicksPerMinute)).TotalMinutes)
                Case Else : Return CLng((Trunc(dtTo, TimeSpan.TicksPerSecond) - Trunc(dtFrom, TimeSpan.TicksPerSecond)).TotalSeconds)
            End Select
        End Function

        Private Shared Function Trunc(ByVal dtDate As Date, ByVal lTicks As Long) As Date
            Return New Date(dtDate.Ticks - dtDate.Ticks Mod lTicks)
        End Function
    End Class

    <SqliteFunction(Name:="DATEADD", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Private Class DateAdd
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(1)) OrElse IsNull(args(2)) Then Return DBNull.Value
            Dim dtDate As Date = ToDate(args(2))
            Dim iAmount As Integer = CInt(args(1))
            Select Case DatePart(args(0))
                Case "year" : dtDate = dtDate.AddYears(iAmount)
                Case "month" : dtDate = dtDate.AddMonths(iAmount)
                Case "day" : dtDate = dtDate.AddDays(iAmount)
                Case "week" : dtDate = dtDate.AddDays(7 * iAmount)
                Case "hour" : dtDate = dtDate.AddHours(iAmount)
                Case "minute" : dtDate = dtDate.AddMinutes(iAmount)
                Case Else : dtDate = dtDate.AddSeconds(iAmount)
            End Select
            Return DateText(dtDate)
        End Function
    End Class

    <SqliteFunction(Name:="DATEPART", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class DatePartOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(1)) Then Return DBNull.Value
            Dim dtDate As Date = ToDate(args(1))
            Select Case DatePart(args(0))
                Case "year" : Return dtDate.Year
                Case "month" : Return dtDate.Month
                ' In SQL Server, dayofyear, dy and y give the day of the year. DatePart maps them
                ' to day, so here they give the day of the month instead.
                Case "day" : Return dtDate.Day
                Case "week" : Return CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(dtDate, CalendarWeekRule.FirstDay, DayOfWeek.Sunday)
                Case "hour" : Return dtDate.Hour
                Case "minute" : Return dtDate.Minute
                Case Else : Return dtDate.Second
            End Select
        End Function
    End Class

    <SqliteFunction(Name:="YEAR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class YearOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return ToDate(args(0)).Year
        End Function
    End Class

    <SqliteFunction(Name:="MONTH", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class MonthOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return ToDate(args(0)).Month
        End Function
    End Class

    <SqliteFunction(Name:="DAY", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class DayOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return ToDate(args(0)).Day
        End Function
    End Class

    <SqliteFunction(Name:="SQLLEFT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class LeftOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Dim sText As String = Text(args(0))
            ' SQL Server's LEFT raises an error on a negative length; here it is taken as 0.
            Return sText.Substring(0, Math.Min(Math.Max(CInt(args(1)), 0), sText.Length))
        End Function
    End Class

    <SqliteFunction(Name:="SQLRIGHT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class RightOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Dim sText As String = Text(args(0))
            ' As in LeftOf, a negative length gives empty text here, where SQL Server's RIGHT
            ' raises an error.
            Dim iLength As Integer = Math.Min(Math.Max(CInt(args(1)), 0), sText.Length)
            Return sText.Substring(sText.Length - iLength)
        End Function
    End Class

    ''' <summary>Jet's Mid(text, start[, length]).</summary>
    <SqliteFunction(Name:="MID", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Private Class MidOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            If args.Length > 2 Then Return Microsoft.VisualBasic.Mid(Text(args(0)), CInt(args(1)), CInt(args(2)))
            Return Microsoft.VisualBasic.Mid(Text(args(0)), CInt(args(1)))
        End Function
    End Class

    ''' <summary>Jet's Nz(value[, otherwise]): otherwise, or empty text, for a null.</summary>
    <SqliteFunction(Name:="NZ", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Private Class Nz
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If Not IsNull(args(0)) Then Return args(0)
            Return If(args.Length > 1, args(1), "")
        End Function
    End Class

    ''' <summary>
    ''' Jet's IIf(test, value[, otherwise]): the value where the test holds (IsTrue), else the otherwise part, or Null where it is
    ''' left out (037's list of a document's concepts sends one); it takes the place of SQLite's own iif, which reads a text by its
    ''' leading digits.
    ''' </summary>
    <SqliteFunction(Name:="IIF", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Private Class JetIif
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsTrue(args(0)) Then Return args(1)
            Return If(args.Length > 2, args(2), DBNull.Value)
        End Function
    End Class

    ''' <summary>Jet's truth of a test: Null is false; a text where it has one (037's IIf(NIF, NIF, ' ')), or where read as a number it is not 0; a number or a boolean where it is not 0.</summary>
    Private Shared Function IsTrue(ByVal oValue As Object) As Boolean
        Dim dValue As Double
        If IsNull(oValue) Then Return False
        If Not TypeOf oValue Is String Then Return CDbl(oValue) <> 0
        If Double.TryParse(Text(oValue), NumberStyles.Float, CultureInfo.InvariantCulture, dValue) Then Return dValue <> 0
        Return Text(oValue) <> ""
    End Function

    ''' <summary>Jet's IsNull(value): whether it is null.</summary>
    <SqliteFunction(Name:="JETISNULL", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class JetIsNull
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            ' Jet gives True as -1, while this stub gives 1 for a null and 0 otherwise.
            Return If(IsNull(args(0)), 1, 0)
        End Function
    End Class

    ''' <summary>HASHBYTES('MD5' | 'SHA1' | 'SHA2_256', text): the hash of the text's bytes (Unicode for N'' text is not told apart).</summary>
    <SqliteFunction(Name:="HASHBYTES", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class HashBytes
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(1)) Then Return DBNull.Value
            Dim abData() As Byte = If(TypeOf args(1) Is Byte(), CType(args(1), Byte()), System.Text.Encoding.Default.GetBytes(Text(args(1))))
            Using oHash As Security.Cryptography.HashAlgorithm = Security.Cryptography.HashAlgorithm.Create(Text(args(0)).Replace("SHA2_", "SHA").Replace("_", ""))
                Return oHash.ComputeHash(abData)
            End Using
        End Function
    End Class

    ''' <summary>fn_varbintohexstr(bytes): 0x and the bytes in hexadecimal.</summary>
    <SqliteFunction(Name:="FN_VARBINTOHEXSTR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class VarBinToHexStr
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return "0x" & BitConverter.ToString(CType(args(0), Byte())).Replace("-", "").ToLowerInvariant()
        End Function
    End Class

    <SqliteFunction(Name:="UCASE", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class UCase
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return Text(args(0)).ToUpperInvariant()
        End Function
    End Class

    ''' <summary>SQL Server's UPPER folds every letter (Ñ, accented ones); SQLite's own only a to z.</summary>
    <SqliteFunction(Name:="UPPER", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class Upper
        Inherits UCase
    End Class

    <SqliteFunction(Name:="LCASE", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class LCase
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return Text(args(0)).ToLowerInvariant()
        End Function
    End Class

    <SqliteFunction(Name:="CSTR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class CStrOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return Text(args(0))
        End Function
    End Class

    <SqliteFunction(Name:="CINT", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class CIntOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            ' Jet's CInt overflows outside -32768 to 32767; this stub returns any value that fits
            ' a Long, exactly as CLngOf does.
            Return CLng(Math.Round(Convert.ToDouble(args(0), CultureInfo.InvariantCulture), MidpointRounding.ToEven))
        End Function
    End Class

    <SqliteFunction(Name:="CLNG", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class CLngOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return CLng(Math.Round(Convert.ToDouble(args(0), CultureInfo.InvariantCulture), MidpointRounding.ToEven))
        End Function
    End Class

    <SqliteFunction(Name:="CDBL", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class CDblOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return DBNull.Value
            Return Convert.ToDouble(args(0), CultureInfo.InvariantCulture)
        End Function
    End Class

    <SqliteFunction(Name:="VAL", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Private Class ValOf
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsNull(args(0)) Then Return 0
            Return Microsoft.VisualBasic.Conversion.Val(Text(args(0)))
        End Function
    End Class

End Class
