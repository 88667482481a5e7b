' Stand-in for the SQL dialects of SQL Server (T-SQL) and of the Access/Jet engine: rewrites only what
' SQLite lacks of each (TOP, DELETE without FROM, string + and &, N'', #dates#, ISO dates, @@IDENTITY,
' CONVERT/DATEDIFF with a type or date part for first argument, functions SQLite parses otherwise,
' ALTER COLUMN);
' the functions the queries call that SQLite has not are SQLite functions (Functions.vb).
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text.RegularExpressions

Public Enum SqlDialect
    SqlServer
    Jet
End Enum

Friend Class Dialect

    Private Shared ReadOnly s_oIsoDateTime As New Regex("^'(\d{4}-\d{2}-\d{2})T(\d{2}:\d{2}:\d{2})(\.\d+)?'$")

    ''' <summary>The statement in SQLite's dialect.</summary>
    Public Shared Function ToSqlite(ByVal sSql As String, ByVal eDialect As SqlDialect) As String
        Dim oTokens As List(Of SqlToken) = SqlTokens.Split(sSql, eDialect = SqlDialect.Jet)
        Dim sAlterColumn As String = AlterColumn(oTokens)
        If Not sAlterColumn Is Nothing Then Return sAlterColumn
        Dim iParameter As Integer = 0
        For i As Integer = 0 To oTokens.Count - 1
            Dim oToken As SqlToken = oTokens(i)
            Select Case oToken.Kind
                Case TokenKind.JetDate
                    oToken.Value = JetDate(oToken.Value)
                Case TokenKind.Text
                    Dim oMatch As Match = s_oIsoDateTime.Match(oToken.Value)
                    If oMatch.Success Then oToken.Value = "'" & oMatch.Groups(1).Value & " " & oMatch.Groups(2).Value & "'"
                    ' N'text' is text
                    If i > 0 AndAlso oTokens(i - 1).IsWord("N") Then oTokens(i - 1).Value = ""
                Case TokenKind.Symbol
                    If oToken.Value = "&" AndAlso eDialect = SqlDialect.Jet Then oToken.Value = "||"
                    ' OleDb's parameters go by position
                    If oToken.Value = "?" Then
                        oToken.Value = PositionalParameter(iParameter)
                        iParameter += 1
                    End If
                Case TokenKind.Word
                    RewriteWord(oTokens, i, eDialect)
            End Select
        Next
        If eDialect = SqlDialect.SqlServer Then StringConcatenation(oTokens)
        MoveTop(oTokens)
        Return SqlTokens.Join(oTokens)
    End Function

    ''' <summary>
    ''' ALTER TABLE t ALTER COLUMN c type: SQLite keeps text of any length in any column, so the change of
    ''' length the programs make has nothing to do; the statement only fails, as the servers would, when
    ''' the column is not there.
    ''' </summary>
    Private Shared Function AlterColumn(ByVal oTokens As List(Of SqlToken)) As String
        Dim aiSolid As New List(Of Integer)
        Dim i As Integer = SqlTokens.NextSolid(oTokens, 0)
        While i >= 0 AndAlso aiSolid.Count < 6
            aiSolid.Add(i)
            i = SqlTokens.NextSolid(oTokens, i + 1)
        End While
        If aiSolid.Count < 6 OrElse Not oTokens(aiSolid(0)).IsWord("ALTER") OrElse Not oTokens(aiSolid(1)).IsWord("TABLE") _
            OrElse Not oTokens(aiSolid(3)).IsWord("ALTER") OrElse Not oTokens(aiSolid(4)).IsWord("COLUMN") Then Return Nothing
        Return "SELECT " & oTokens(aiSolid(5)).Value & " FROM " & oTokens(aiSolid(2)).Value & " LIMIT 0"
    End Function

    ''' <summary>The name the i-th ? of a statement goes by in SQLite.</summary>
    Public Shared Function PositionalParameter(ByVal i As Integer) As String
        Return "@standin_" & i
    End Function

    Private Shared Sub RewriteWord(ByVal oTokens As List(Of SqlToken), ByVal i As Integer, ByVal eDialect As SqlDialect)
        Dim oToken As SqlToken = oTokens(i)
        Dim iNext As Integer = SqlTokens.NextSolid(oTokens, i + 1)
        Dim bCall As Boolean = iNext > 0 AndAlso oTokens(iNext).IsSymbol("(")
        If oToken.IsWord("@@IDENTITY") Then
            oToken.Value = "last_insert_rowid()"
        ElseIf oToken.IsWord("SCOPE_IDENTITY") AndAlso bCall Then
            oToken.Value = "last_insert_rowid"
        ElseIf oToken.IsWord("ISNULL") AndAlso bCall Then
            oToken.Value = "IFNULL"
        ElseIf oToken.IsWord("LEFT") AndAlso bCall Then
            oToken.Value = "SQLLEFT"
        ElseIf oToken.IsWord("RIGHT") AndAlso bCall Then
            oToken.Value = "SQLRIGHT"
        ElseIf oToken.IsWord("DISTINCTROW") Then
            oToken.Value = "DISTINCT"
        ElseIf oToken.IsWord("DELETE") Then
            ' DELETE table WHERE ... is DELETE FROM table WHERE ...
            If iNext > 0 AndAlso Not oTokens(iNext).IsWord("FROM") AndAlso (oTokens(iNext).Kind = TokenKind.Word OrElse oTokens(iNext).Kind = TokenKind.Bracketed) Then
                oToken.Value = "DELETE FROM"
            End If
        ElseIf oToken.IsWord("WITH") AndAlso bCall Then
            ' table hints: WITH (NOLOCK)
            Dim iHint As Integer = SqlTokens.NextSolid(oTokens, iNext + 1)
            If iHint > 0 AndAlso oTokens(iHint).IsWord("NOLOCK", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "READPAST") Then
                Dim iClose As Integer = SqlTokens.Closing(oTokens, iNext)
                For j As Integer = i To iClose
                    oTokens(j).Value = ""
                Next
            End If
        ElseIf oToken.IsWord("CONVERT", "DATEDIFF", "DATEADD", "DATEPART") AndAlso bCall AndAlso eDialect = SqlDialect.SqlServer Then
            ' the first argument is a type or a date part: it goes in as text
            Dim iFirst As Integer = SqlTokens.NextSolid(oTokens, iNext + 1)
            Dim iDepth As Integer = 0
            Dim j As Integer = iFirst
            Dim sFirst As String = ""
            While j < oTokens.Count
                If oTokens(j).IsSymbol("(") Then iDepth += 1
                If oTokens(j).IsSymbol(")") Then iDepth -= 1
                If iDepth = 0 AndAlso oTokens(j).IsSymbol(",") Then Exit While
                sFirst &= oTokens(j).Value
                oTokens(j).Value = ""
                j += 1
            End While
            oTokens(iFirst).Value = "'" & sFirst.Trim() & "'"
        End If
    End Sub

    ''' <summary>#MM/dd/yyyy HH:mm:ss# as the text SQLite keeps dates in.</summary>
    Private Shared Function JetDate(ByVal sJetDate As String) As String
        Dim sDate As String = sJetDate.Trim("#"c).Trim()
        Dim dtDate As Date = Date.Parse(sDate, CultureInfo.InvariantCulture)
        Return "'" & Functions.DateText(dtDate) & "'"
    End Function

    ''' <summary>
    ''' T-SQL's + joins text when one side is text: every + of a chain of operands that holds a text
    ''' literal becomes ||.
    ''' </summary>
    Private Shared Sub StringConcatenation(ByVal oTokens As List(Of SqlToken))
        For i As Integer = 0 To oTokens.Count - 1
            If oTokens(i).Kind <> TokenKind.Text Then Continue For
            Dim iLeft As Integer = SqlTokens.PreviousSolid(oTokens, i - 1)
            Dim iRight As Integer = SqlTokens.NextSolid(oTokens, i + 1)
            If (iLeft >= 0 AndAlso oTokens(iLeft).IsSymbol("+")) OrElse (iRight >= 0 AndAlso oTokens(iRight).IsSymbol("+")) Then
                ' walk the chain both ways
                Dim j As Integer = i
                While True
                    Dim iPlus As Integer = SqlTokens.PreviousSolid(oTokens, OperandStart(oTokens, j) - 1)
                    If iPlus < 0 OrElse Not (oTokens(iPlus).IsSymbol("+") OrElse oTokens(iPlus).IsSymbol("||")) Then Exit While
                    oTokens(iPlus).Value = "||"
                    j = SqlTokens.PreviousSolid(oTokens, iPlus - 1)
                    If j < 0 Then Exit While
                End While
                j = i
                While True
                    Dim iPlus As Integer = SqlTokens.NextSolid(oTokens, j + 1)
                    If iPlus < 0 OrElse Not (oTokens(iPlus).IsSymbol("+") OrElse oTokens(iPlus).IsSymbol("||")) Then Exit While
                    oTokens(iPlus).Value = "||"
                    Dim iOperand As Integer = SqlTokens.NextSolid(oTokens, iPlus + 1)
                    If iOperand < 0 Then Exit While
                    j = OperandEnd(oTokens, iOperand)
                End While
            End If
        Next
    End Sub

    ''' <summary>The first token of the operand that ends at iEnd: a name, a.b, f(...) or (...).</summary>
    Private Shared Function OperandStart(ByVal oTokens As List(Of SqlToken), ByVal iEnd As Integer) As Integer
        Dim i As Integer = iEnd
        If oTokens(i).IsSymbol(")") Then
            Dim iDepth As Integer = 0
            While i >= 0
                If oTokens(i).IsSymbol(")") Then iDepth += 1
                If oTokens(i).IsSymbol("(") Then
                    iDepth -= 1
                    If iDepth = 0 Then Exit While
                End If
                i -= 1
            End While
            Dim iName As Integer = SqlTokens.PreviousSolid(oTokens, i - 1)
            If iName >= 0 AndAlso oTokens(iName).Kind = TokenKind.Word Then i = iName
        End If
        While i >= 2 AndAlso oTokens(i - 1).IsSymbol(".")
            i -= 2
        End While
        Return i
    End Function

    ''' <summary>The last token of the operand that starts at iStart.</summary>
    Private Shared Function OperandEnd(ByVal oTokens As List(Of SqlToken), ByVal iStart As Integer) As Integer
        Dim i As Integer = iStart
        While i + 2 < oTokens.Count AndAlso oTokens(i + 1).IsSymbol(".")
            i += 2
        End While
        Dim iNext As Integer = SqlTokens.NextSolid(oTokens, i + 1)
        If oTokens(i).IsSymbol("(") Then Return SqlTokens.Closing(oTokens, i)
        If iNext > 0 AndAlso oTokens(iNext).IsSymbol("(") AndAlso oTokens(i).Kind = TokenKind.Word Then Return SqlTokens.Closing(oTokens, iNext)
        Return i
    End Function

    ''' <summary>SELECT [DISTINCT] TOP n ... is SELECT [DISTINCT] ... LIMIT n, at the end of its own query.</summary>
    Private Shared Sub MoveTop(ByVal oTokens As List(Of SqlToken))
        Dim i As Integer = -1
        While i < oTokens.Count - 1
            i += 1
            If Not oTokens(i).IsWord("TOP") Then Continue While
            Dim iPrevious As Integer = SqlTokens.PreviousSolid(oTokens, i - 1)
            If iPrevious < 0 OrElse Not oTokens(iPrevious).IsWord("SELECT", "DISTINCT", "ALL") Then Continue While
            Dim iCount As Integer = SqlTokens.NextSolid(oTokens, i + 1)
            Dim sCount As String
            Dim iLast As Integer
            If oTokens(iCount).IsSymbol("(") Then
                iLast = SqlTokens.Closing(oTokens, iCount)
                sCount = SqlTokens.Join(oTokens.GetRange(iCount + 1, iLast - iCount - 1))
            Else
                iLast = iCount
                sCount = oTokens(iCount).Value
            End If
            For j As Integer = i To iLast
                oTokens(j).Value = ""
            Next
            ' the end of this query: the parenthesis that encloses it, or the end of the statement
            Dim iDepth As Integer = 0
            Dim iEnd As Integer = oTokens.Count
            For j As Integer = iLast + 1 To oTokens.Count - 1
                If oTokens(j).IsSymbol("(") Then iDepth += 1
                If oTokens(j).IsSymbol(")") Then
                    iDepth -= 1
                    If iDepth < 0 Then
                        iEnd = j
                        Exit For
                    End If
                End If
                If iDepth = 0 AndAlso oTokens(j).IsSymbol(";") Then
                    iEnd = j
                    Exit For
                End If
            Next
            oTokens.Insert(iEnd, New SqlToken(TokenKind.Word, " LIMIT " & sCount.Trim() & " "))
        End While
    End Sub

End Class
