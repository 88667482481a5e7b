' Stand-in for the SQL parsers of SQL Server and of the Access/Jet engine: splits the text of a
' statement into tokens, so the dialects can rewrite it without touching what stands in quotes.
Imports System.Collections.Generic
Imports System.Text

Friend Enum TokenKind
    Space
    Word
    Number
    Text
    JetDate
    Bracketed
    Symbol
End Enum

Friend Class SqlToken
    Public Kind As TokenKind
    Public Value As String

    Public Sub New(ByVal eKind As TokenKind, ByVal sValue As String)
        Kind = eKind
        Value = sValue
    End Sub

    Public Function IsWord(ByVal ParamArray asWords() As String) As Boolean
        If Kind <> TokenKind.Word Then Return False
        For Each sWord As String In asWords
            If String.Equals(Value, sWord, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Function IsSymbol(ByVal sSymbol As String) As Boolean
        Return Kind = TokenKind.Symbol AndAlso Value = sSymbol
    End Function

    Public Overrides Function ToString() As String
        Return Value
    End Function
End Class

Friend Class SqlTokens

    ''' <summary>The tokens of the text; #...# is a date only in Jet's dialect.</summary>
    Public Shared Function Split(ByVal sSql As String, ByVal bJetDates As Boolean) As List(Of SqlToken)
        Dim oTokens As New List(Of SqlToken)
        Dim i As Integer = 0
        While i < sSql.Length
            Dim c As Char = sSql(i)
            Dim iStart As Integer = i
            If Char.IsWhiteSpace(c) Then
                While i < sSql.Length AndAlso Char.IsWhiteSpace(sSql(i))
                    i += 1
                End While
                oTokens.Add(New SqlToken(TokenKind.Space, sSql.Substring(iStart, i - iStart)))
            ElseIf c = "'"c Then
                ' An unclosed quote here runs as text to the end of the statement, whereas SQL
                ' Server and Jet reject the statement instead.
                i += 1
                While i < sSql.Length
                    If sSql(i) = "'"c Then
                        If i + 1 < sSql.Length AndAlso sSql(i + 1) = "'"c Then
                            i += 2
                            Continue While
                        End If
                        Exit While
                    End If
                    i += 1
                End While
                i = Math.Min(i + 1, sSql.Length)
                oTokens.Add(New SqlToken(TokenKind.Text, sSql.Substring(iStart, i - iStart)))
            ElseIf c = "#"c AndAlso bJetDates Then
                Dim iEnd As Integer = sSql.IndexOf("#"c, i + 1)
                If iEnd < 0 Then iEnd = sSql.Length - 1
                i = iEnd + 1
                oTokens.Add(New SqlToken(TokenKind.JetDate, sSql.Substring(iStart, i - iStart)))
            ElseIf c = "["c OrElse c = """"c Then
                ' The name ends at the first closing bracket, though SQL Server reads "]]" inside
                ' brackets as one "]" of the name.
                Dim iEnd As Integer = sSql.IndexOf(If(c = "["c, "]"c, """"c), i + 1)
                If iEnd < 0 Then iEnd = sSql.Length - 1
                i = iEnd + 1
                oTokens.Add(New SqlToken(TokenKind.Bracketed, sSql.Substring(iStart, i - iStart)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "$"c Then
                While i < sSql.Length AndAlso (Char.IsLetterOrDigit(sSql(i)) OrElse sSql(i) = "_"c OrElse sSql(i) = "@"c OrElse sSql(i) = "$"c)
                    i += 1
                End While
                oTokens.Add(New SqlToken(TokenKind.Word, sSql.Substring(iStart, i - iStart)))
            ElseIf Char.IsDigit(c) Then
                While i < sSql.Length AndAlso (Char.IsDigit(sSql(i)) OrElse sSql(i) = "."c)
                    i += 1
                End While
                oTokens.Add(New SqlToken(TokenKind.Number, sSql.Substring(iStart, i - iStart)))
                ' SQL Server ends a number where a word starts ("= 1and" reads as "= 1 and"); SQLite does not.
                If i < sSql.Length AndAlso Char.IsLetter(sSql(i)) AndAlso "eExX".IndexOf(sSql(i)) < 0 Then oTokens.Add(New SqlToken(TokenKind.Space, " "))
            ElseIf c = "-"c AndAlso i + 1 < sSql.Length AndAlso sSql(i + 1) = "-"c Then
                Dim iEnd As Integer = sSql.IndexOf(ControlChars.Lf, i)
                i = If(iEnd < 0, sSql.Length, iEnd)
                oTokens.Add(New SqlToken(TokenKind.Space, " "))
            Else
                Dim sTwo As String = If(i + 1 < sSql.Length, sSql.Substring(i, 2), "")
                If sTwo = "<>" OrElse sTwo = "<=" OrElse sTwo = ">=" OrElse sTwo = "!=" OrElse sTwo = "||" Then
                    i += 2
                Else
                    i += 1
                End If
                oTokens.Add(New SqlToken(TokenKind.Symbol, sSql.Substring(iStart, i - iStart)))
            End If
        End While
        Return oTokens
    End Function

    Public Shared Function Join(ByVal oTokens As IEnumerable(Of SqlToken)) As String
        Dim sb As New StringBuilder
        For Each oToken As SqlToken In oTokens
            sb.Append(oToken.Value)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>The index of the next token that is not space, or -1.</summary>
    Public Shared Function NextSolid(ByVal oTokens As List(Of SqlToken), ByVal iFrom As Integer) As Integer
        For i As Integer = iFrom To oTokens.Count - 1
            If oTokens(i).Kind <> TokenKind.Space Then Return i
        Next
        Return -1
    End Function

    ''' <summary>The index of the previous token that is not space, or -1.</summary>
    Public Shared Function PreviousSolid(ByVal oTokens As List(Of SqlToken), ByVal iFrom As Integer) As Integer
        For i As Integer = iFrom To 0 Step -1
            If oTokens(i).Kind <> TokenKind.Space Then Return i
        Next
        Return -1
    End Function

    ''' <summary>The index of the parenthesis that closes the one at iOpen.</summary>
    Public Shared Function Closing(ByVal oTokens As List(Of SqlToken), ByVal iOpen As Integer) As Integer
        Dim iDepth As Integer = 0
        For i As Integer = iOpen To oTokens.Count - 1
            If oTokens(i).IsSymbol("(") Then iDepth += 1
            If oTokens(i).IsSymbol(")") Then
                iDepth -= 1
                If iDepth = 0 Then Return i
            End If
        Next
        Return oTokens.Count - 1
    End Function

End Class
