' Stand-in for the SQL dialects of SQL Server (T-SQL) and of the Access/Jet engine: rewrites only what
' SQLite lacks of each (TOP, DELETE without FROM, string + and &, N'', #dates#, ISO dates, @@IDENTITY, IDENTITY columns,
' CONVERT/DATEDIFF with a type or date part for first argument, functions SQLite parses otherwise, Jet's ';' ending a subquery,
' ALTER COLUMN, dbo., joins nested without parentheses, DELETE from a join, SELECT Alias = expression, UPDATE t SET t.c, text compared
' regardless of case);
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
        DeleteFromJoin(oTokens)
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
                    ' Jet lets a subquery end with ';'
                    If oToken.Value = ";" AndAlso eDialect = SqlDialect.Jet AndAlso SqlTokens.NextSolid(oTokens, i + 1) >= 0 AndAlso oTokens(SqlTokens.NextSolid(oTokens, i + 1)).IsSymbol(")") Then oToken.Value = ""
                    ' SQL Server reads "> =" and "< =" as >= and <=
                    If oToken.Value = "=" AndAlso i > 1 AndAlso oTokens(i - 1).Kind = TokenKind.Space AndAlso
                        (oTokens(i - 2).IsSymbol("<") OrElse oTokens(i - 2).IsSymbol(">") OrElse oTokens(i - 2).IsSymbol("!")) Then oTokens(i - 1).Value = ""
                    ' OleDb's parameters go by position
                    If oToken.Value = "?" Then
                        oToken.Value = PositionalParameter(iParameter)
                        iParameter += 1
                    End If
                Case TokenKind.Word
                    ' Jet takes a name it does not know, such as @name, for a parameter too, by position
                    If eDialect = SqlDialect.Jet AndAlso oToken.Value.StartsWith("@") AndAlso Not oToken.Value.StartsWith("@@") Then
                        oToken.Value = PositionalParameter(iParameter)
                        iParameter += 1
                    Else
                        RewriteWord(oTokens, i, eDialect)
                    End If
            End Select
        Next
        oTokens.RemoveAll(Function(oToken) oToken.Value.Length = 0)
        StringConcatenation(oTokens)
        CaseInsensitiveText(oTokens)
        If eDialect = SqlDialect.SqlServer Then ColumnAliases(oTokens)
        QualifiedColumnNames(oTokens)
        If eDialect = SqlDialect.SqlServer Then UpdateFromSameTable(oTokens)
        UpdateQualifiedColumns(oTokens)
        NestedJoins(oTokens)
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
        ElseIf oToken.IsWord("IDENTITY") AndAlso bCall AndAlso i >= 2 AndAlso oTokens(SqlTokens.PreviousSolid(oTokens, i - 1)).IsWord("int", "integer") Then
            ' a column int IDENTITY(seed, step) is SQLite's INTEGER (PRIMARY KEY), which numbers the rows itself
            oTokens(SqlTokens.PreviousSolid(oTokens, i - 1)).Value = "INTEGER"
            oToken.Value = ""
            For j As Integer = iNext To SqlTokens.Closing(oTokens, iNext)
                oTokens(j).Value = ""
            Next
        ElseIf oToken.IsWord("ISNULL") AndAlso bCall Then
            ' T-SQL's ISNULL(value, otherwise); Jet's IsNull(value) is a test
            oToken.Value = If(eDialect = SqlDialect.SqlServer, "IFNULL", "JETISNULL")
        ElseIf oToken.IsWord("dbo") AndAlso i + 1 < oTokens.Count AndAlso oTokens(i + 1).IsSymbol(".") Then
            ' [master.]dbo.name is name: the file holds one database and one schema
            oToken.Value = ""
            oTokens(i + 1).Value = ""
            If i >= 2 AndAlso oTokens(i - 1).IsSymbol(".") AndAlso oTokens(i - 2).Kind = TokenKind.Word Then
                oTokens(i - 1).Value = ""
                oTokens(i - 2).Value = ""
            End If
        ElseIf i + 2 < oTokens.Count AndAlso oTokens(i + 1).IsSymbol(".") AndAlso oTokens(i + 2).IsSymbol(".") Then
            ' database..name (as dynamicsnav..[TORTAFEN$Customer]) is name: the file holds one database
            oToken.Value = ""
            oTokens(i + 1).Value = ""
            oTokens(i + 2).Value = ""
        ElseIf oToken.IsWord("LEFT") AndAlso bCall Then
            oToken.Value = "SQLLEFT"
        ElseIf oToken.IsWord("RIGHT") AndAlso bCall Then
            oToken.Value = "SQLRIGHT"
        ElseIf oToken.IsWord("DISTINCTROW") Then
            oToken.Value = "DISTINCT"
        ElseIf oToken.IsWord("DELETE") Then
            ' DELETE table.* FROM table (Jet) is DELETE FROM table
            Dim iDot As Integer = If(iNext > 0, SqlTokens.NextSolid(oTokens, iNext + 1), -1)
            Dim iStar As Integer = If(iDot > 0, SqlTokens.NextSolid(oTokens, iDot + 1), -1)
            If iStar > 0 AndAlso oTokens(iDot).IsSymbol(".") AndAlso oTokens(iStar).IsSymbol("*") Then
                For j As Integer = iNext To iStar
                    oTokens(j).Value = ""
                Next
            ' DELETE table WHERE ... is DELETE FROM table WHERE ...
            ElseIf iNext > 0 AndAlso Not oTokens(iNext).IsWord("FROM") AndAlso (oTokens(iNext).Kind = TokenKind.Word OrElse oTokens(iNext).Kind = TokenKind.Bracketed) Then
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
        ElseIf oToken.IsWord("CONVERT", "DATEDIFF", "DATEADD", "DATEPART") AndAlso bCall AndAlso (eDialect = SqlDialect.SqlServer OrElse oToken.IsWord("CONVERT")) Then
            ' the first argument is a type or a date part: it goes in as text (CONVERT(type, value) also on the Jet file, where
            ' TorneRa's technical data screen sends it: 037 Consultas.dbCmdSelectDocumentoSuperficies)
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
    ''' T-SQL's + (and Jet's) joins text when one side is text: every + of a chain of operands that holds a text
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

    Private Shared ReadOnly s_asTextTypes() As String = {"VARCHAR", "NVARCHAR", "CHAR", "NCHAR", "TEXT", "NTEXT", "MEMO", "LONGTEXT", "STRING"}

    ''' <summary>
    ''' SQL Server's usual collation and Jet compare text without regard to case: the text columns of
    ''' CREATE TABLE and ALTER TABLE are COLLATE NOCASE.
    ''' </summary>
    Private Shared Sub CaseInsensitiveText(ByVal oTokens As List(Of SqlToken))
        Dim iFirst As Integer = SqlTokens.NextSolid(oTokens, 0)
        Dim iSecond As Integer = If(iFirst >= 0, SqlTokens.NextSolid(oTokens, iFirst + 1), -1)
        If iSecond < 0 OrElse Not oTokens(iFirst).IsWord("CREATE", "ALTER") OrElse Not oTokens(iSecond).IsWord("TABLE") Then Return
        For i As Integer = iSecond + 1 To oTokens.Count - 1
            If Not oTokens(i).IsWord(s_asTextTypes) Then Continue For
            Dim iPrevious As Integer = SqlTokens.PreviousSolid(oTokens, i - 1)
            ' a type follows a column's name
            If iPrevious < 0 OrElse Not (oTokens(iPrevious).Kind = TokenKind.Word OrElse oTokens(iPrevious).Kind = TokenKind.Bracketed) Then Continue For
            Dim iLast As Integer = i
            Dim iNext As Integer = SqlTokens.NextSolid(oTokens, i + 1)
            If iNext >= 0 AndAlso oTokens(iNext).IsSymbol("(") Then iLast = SqlTokens.Closing(oTokens, iNext)
            oTokens(iLast).Value &= " COLLATE NOCASE"
        Next
    End Sub

    ''' <summary>T-SQL's SELECT Alias = expression, ... is SELECT expression AS Alias, ...</summary>
    Private Shared Sub ColumnAliases(ByVal oTokens As List(Of SqlToken))
        For i As Integer = 0 To oTokens.Count - 1
            If Not oTokens(i).IsWord("SELECT") Then Continue For
            Dim iItem As Integer = i + 1
            Dim j As Integer = i + 1
            While j <= oTokens.Count
                Dim bEnd As Boolean = j = oTokens.Count OrElse oTokens(j).IsSymbol(")") OrElse oTokens(j).IsWord("FROM", "INTO", "UNION")
                If bEnd OrElse oTokens(j).IsSymbol(",") Then
                    Dim iName As Integer = SqlTokens.NextSolid(oTokens, iItem)
                    Dim iEquals As Integer = If(iName >= 0 AndAlso iName < j, SqlTokens.NextSolid(oTokens, iName + 1), -1)
                    If iEquals >= 0 AndAlso iEquals < j AndAlso oTokens(iEquals).IsSymbol("=") AndAlso Not oTokens(iName).IsWord("TOP", "DISTINCT", "ALL") _
                        AndAlso (oTokens(iName).Kind = TokenKind.Word OrElse oTokens(iName).Kind = TokenKind.Bracketed) Then
                        Dim sName As String = oTokens(iName).Value
                        oTokens(iName).Value = ""
                        oTokens(iEquals).Value = ""
                        Dim iLast As Integer = SqlTokens.PreviousSolid(oTokens, j - 1)
                        oTokens(iLast).Value &= " AS " & sName
                    End If
                    If bEnd Then Exit While
                    iItem = j + 1
                ElseIf oTokens(j).IsSymbol("(") Then
                    j = SqlTokens.Closing(oTokens, j)
                End If
                j += 1
            End While
        Next
    End Sub

    ''' <summary>
    ''' SELECT t.column, ... is SELECT t.column AS column, ...: the servers name such an item after its column, and
    ''' so does SQLite, but not inside joins it has to nest (there it adds ":1" to names that two tables share).
    ''' </summary>
    Private Shared Sub QualifiedColumnNames(ByVal oTokens As List(Of SqlToken))
        For i As Integer = 0 To oTokens.Count - 1
            If Not oTokens(i).IsWord("SELECT") Then Continue For
            Dim iItem As Integer = i + 1
            Dim j As Integer = i + 1
            While j <= oTokens.Count
                Dim bEnd As Boolean = j = oTokens.Count OrElse oTokens(j).IsSymbol(")") OrElse oTokens(j).IsWord("FROM", "INTO", "UNION")
                If bEnd OrElse oTokens(j).IsSymbol(",") Then
                    Dim aiSolid As New List(Of Integer)
                    Dim k As Integer = SqlTokens.NextSolid(oTokens, iItem)
                    While k >= 0 AndAlso k < j
                        If aiSolid.Count > 0 OrElse Not oTokens(k).IsWord("DISTINCT", "ALL") Then aiSolid.Add(k)
                        k = SqlTokens.NextSolid(oTokens, k + 1)
                    End While
                    If aiSolid.Count > 1 AndAlso oTokens(aiSolid(0)).IsWord("TOP") Then aiSolid.RemoveRange(0, 2)
                    If aiSolid.Count = 3 AndAlso oTokens(aiSolid(1)).IsSymbol(".") _
                        AndAlso (oTokens(aiSolid(0)).Kind = TokenKind.Word OrElse oTokens(aiSolid(0)).Kind = TokenKind.Bracketed) _
                        AndAlso (oTokens(aiSolid(2)).Kind = TokenKind.Word OrElse oTokens(aiSolid(2)).Kind = TokenKind.Bracketed) Then
                        oTokens(aiSolid(2)).Value &= " AS " & oTokens(aiSolid(2)).Value
                    End If
                    If bEnd Then Exit While
                    iItem = j + 1
                ElseIf oTokens(j).IsSymbol("(") Then
                    j = SqlTokens.Closing(oTokens, j)
                End If
                j += 1
            End While
        Next
    End Sub

#Region "Nested joins"

    ' a JOIN b JOIN c ON x ON y is a JOIN (b JOIN c ON x) ON y: SQLite wants the parentheses

    Private Shared ReadOnly s_asJoinWords() As String = {"JOIN", "INNER", "LEFT", "RIGHT", "FULL", "OUTER", "CROSS"}
    Private Shared ReadOnly s_asClauseEnds() As String = {"WHERE", "GROUP", "ORDER", "HAVING", "UNION", "SELECT", "SET", "VALUES", "LIMIT"}

    Private Shared Sub NestedJoins(ByVal oTokens As List(Of SqlToken))
        For i As Integer = 0 To oTokens.Count - 1
            If oTokens(i).IsWord("FROM") OrElse oTokens(i).IsWord("UPDATE") Then
                Dim iStart As Integer = SqlTokens.NextSolid(oTokens, i + 1)
                If iStart < 0 Then Exit For
                JoinSource(oTokens, iStart)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads a source and the joins on it from iStart, wraps each right side that is itself a join in
    ''' parentheses, and returns the index after it.
    ''' </summary>
    Private Shared Function JoinSource(ByVal oTokens As List(Of SqlToken), ByVal iStart As Integer) As Integer
        Dim i As Integer = Primary(oTokens, iStart)
        Do
            Dim iJoin As Integer = SqlTokens.NextSolid(oTokens, i)
            If iJoin < 0 OrElse Not oTokens(iJoin).IsWord(s_asJoinWords) Then Return i
            Dim iRight As Integer = iJoin
            While iRight < oTokens.Count AndAlso (oTokens(iRight).IsWord(s_asJoinWords) OrElse oTokens(iRight).Kind = TokenKind.Space)
                iRight += 1
            End While
            Dim bCross As Boolean = oTokens(iJoin).IsWord("CROSS")
            Dim iRightEnd As Integer = RightSource(oTokens, iRight)
            Dim iOn As Integer = SqlTokens.NextSolid(oTokens, iRightEnd)
            If iOn >= 0 AndAlso oTokens(iOn).IsWord("ON") AndAlso Not bCross Then
                i = Condition(oTokens, iOn + 1)
            Else
                i = iRightEnd
            End If
        Loop
    End Function

    ''' <summary>The right side of a join: a source with its own joins, wrapped when there are any.</summary>
    Private Shared Function RightSource(ByVal oTokens As List(Of SqlToken), ByVal iStart As Integer) As Integer
        Dim iPrimaryEnd As Integer = Primary(oTokens, iStart)
        Dim iEnd As Integer = JoinSource(oTokens, iStart)
        If iEnd <> iPrimaryEnd Then
            oTokens(iStart).Value = "(" & oTokens(iStart).Value
            oTokens(iEnd - 1).Value = oTokens(iEnd - 1).Value & ")"
        End If
        Return iEnd
    End Function

    ''' <summary>A table or (subquery) with its alias; returns the index after it.</summary>
    Private Shared Function Primary(ByVal oTokens As List(Of SqlToken), ByVal iStart As Integer) As Integer
        Dim i As Integer = iStart
        If oTokens(i).IsSymbol("(") Then
            i = SqlTokens.Closing(oTokens, i) + 1
        Else
            i += 1
            While i + 1 < oTokens.Count AndAlso oTokens(i).IsSymbol(".")
                i += 2
            End While
        End If
        Dim iNext As Integer = SqlTokens.NextSolid(oTokens, i)
        If iNext >= 0 AndAlso oTokens(iNext).IsWord("AS") Then iNext = SqlTokens.NextSolid(oTokens, iNext + 1)
        If iNext >= 0 AndAlso (oTokens(iNext).Kind = TokenKind.Word OrElse oTokens(iNext).Kind = TokenKind.Bracketed) _
            AndAlso Not oTokens(iNext).IsWord(s_asJoinWords) AndAlso Not oTokens(iNext).IsWord(s_asClauseEnds) _
            AndAlso Not oTokens(iNext).IsWord("ON", "WITH") Then
            i = iNext + 1
        End If
        Return i
    End Function

    ''' <summary>The end of a join condition: a join, another ON, a clause, a comma or the query's end.</summary>
    Private Shared Function Condition(ByVal oTokens As List(Of SqlToken), ByVal iStart As Integer) As Integer
        Dim i As Integer = iStart
        While i < oTokens.Count
            Dim oToken As SqlToken = oTokens(i)
            If oToken.IsSymbol("(") Then
                i = SqlTokens.Closing(oTokens, i) + 1
                Continue While
            End If
            If oToken.IsSymbol(")") OrElse oToken.IsSymbol(",") OrElse oToken.IsSymbol(";") OrElse oToken.IsWord("ON") _
                OrElse oToken.IsWord(s_asClauseEnds) OrElse (oToken.IsWord(s_asJoinWords) AndAlso Not oToken.IsWord("LEFT", "RIGHT")) _
                OrElse (oToken.IsWord("LEFT", "RIGHT") AndAlso Not NextIsCall(oTokens, i)) Then
                ' back over the space before it
                While i > iStart AndAlso oTokens(i - 1).Kind = TokenKind.Space
                    i -= 1
                End While
                Return i
            End If
            i += 1
        End While
        Return i
    End Function

    Private Shared Function NextIsCall(ByVal oTokens As List(Of SqlToken), ByVal i As Integer) As Boolean
        Dim iNext As Integer = SqlTokens.NextSolid(oTokens, i + 1)
        Return iNext >= 0 AndAlso oTokens(iNext).IsSymbol("(")
    End Function

#End Region

    ''' <summary>
    ''' T-SQL's UPDATE t SET ... FROM t [alias], u ... WHERE ... updates the rows of t the FROM names;
    ''' SQLite's UPDATE t [AS alias] SET ... FROM u ... WHERE ... does so (its FROM may not name t again).
    ''' </summary>
    Private Shared Sub UpdateFromSameTable(ByVal oTokens As List(Of SqlToken))
        Dim iUpdate As Integer = SqlTokens.NextSolid(oTokens, 0)
        If iUpdate < 0 OrElse Not oTokens(iUpdate).IsWord("UPDATE") Then Return
        Dim iTarget As Integer = SqlTokens.NextSolid(oTokens, iUpdate + 1)
        If iTarget < 0 Then Return
        Dim sTarget As String = oTokens(iTarget).Value.Trim("["c, "]"c)
        ' the FROM of the statement itself, its list up to WHERE
        Dim iDepth As Integer = 0
        Dim iFrom As Integer = -1
        Dim iEnd As Integer = oTokens.Count
        For j As Integer = iTarget + 1 To oTokens.Count - 1
            If oTokens(j).IsSymbol("(") Then iDepth += 1
            If oTokens(j).IsSymbol(")") Then iDepth -= 1
            If iDepth <> 0 Then Continue For
            If iFrom < 0 AndAlso oTokens(j).IsWord("FROM") Then
                iFrom = j
            ElseIf iFrom >= 0 AndAlso oTokens(j).IsWord("WHERE") Then
                iEnd = j
                Exit For
            End If
        Next
        If iFrom < 0 Then Return
        ' FROM t INNER JOIN u ON c: u is SQLite's FROM, and c goes to the WHERE
        Dim iSource As Integer = SqlTokens.NextSolid(oTokens, iFrom + 1)
        Dim iInner As Integer = If(iSource >= 0 AndAlso iSource < iEnd, SqlTokens.NextSolid(oTokens, iSource + 1), -1)
        If iInner >= 0 AndAlso iInner < iEnd AndAlso oTokens(iInner).IsWord("INNER") _
            AndAlso String.Equals(oTokens(iSource).Value.Trim("["c, "]"c), sTarget, StringComparison.OrdinalIgnoreCase) Then
            Dim iJoin As Integer = SqlTokens.NextSolid(oTokens, iInner + 1)
            Dim iOn As Integer = -1
            For j As Integer = iJoin + 1 To iEnd - 1
                If oTokens(j).IsWord("JOIN") Then Return
                If iOn < 0 AndAlso oTokens(j).IsWord("ON") Then iOn = j
            Next
            If iJoin < 0 OrElse Not oTokens(iJoin).IsWord("JOIN") OrElse iOn < 0 Then Return
            oTokens(iSource).Value = ""
            oTokens(iInner).Value = ""
            oTokens(iJoin).Value = ""
            oTokens(iOn).Value = "WHERE ("
            If iEnd < oTokens.Count Then oTokens(iEnd).Value = ") AND ("
            oTokens(oTokens.Count - 1).Value &= ")"
            Return
        End If
        ' the items of the list, token ranges between commas
        Dim iStart As Integer = iFrom + 1
        iDepth = 0
        For j As Integer = iFrom + 1 To iEnd
            If j < iEnd AndAlso oTokens(j).IsSymbol("(") Then iDepth += 1
            If j < iEnd AndAlso oTokens(j).IsSymbol(")") Then iDepth -= 1
            If j = iEnd OrElse (iDepth = 0 AndAlso oTokens(j).IsSymbol(",")) Then
                Dim iName As Integer = SqlTokens.NextSolid(oTokens, iStart)
                Dim iAlias As Integer = If(iName >= 0 AndAlso iName < j, SqlTokens.NextSolid(oTokens, iName + 1), -1)
                If iAlias >= 0 AndAlso iAlias < j AndAlso oTokens(iAlias).IsWord("AS") Then iAlias = SqlTokens.NextSolid(oTokens, iAlias + 1)
                Dim bAlias As Boolean = iAlias >= 0 AndAlso iAlias < j AndAlso oTokens(iAlias).Kind = TokenKind.Word
                If iName >= 0 AndAlso iName < j AndAlso (bAlias OrElse iAlias < 0 OrElse iAlias >= j) _
                    AndAlso String.Equals(oTokens(iName).Value.Trim("["c, "]"c), sTarget, StringComparison.OrdinalIgnoreCase) Then
                    ' the item goes with the comma after it, or before it when it is the last
                    Dim iFirst As Integer = If(j = iEnd AndAlso iStart > iFrom + 1, iStart - 1, iStart)
                    Dim iLast As Integer = If(j < iEnd, j, j - 1)
                    Dim sAlias As String = If(bAlias, oTokens(iAlias).Value, "")
                    For k As Integer = iFirst To iLast
                        oTokens(k).Value = ""
                    Next
                    If iFirst = iFrom + 1 AndAlso j = iEnd Then oTokens(iFrom).Value = ""
                    If bAlias Then oTokens(iTarget).Value &= " AS " & sAlias
                    Return
                End If
                iStart = j + 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' DELETE [t[.*]] FROM (a INNER JOIN t ON ...) WHERE ... deletes the rows of t (of the first table when none is
    ''' named) that the join selects; SQLite deletes from one table: DELETE FROM t WHERE rowid IN (SELECT t.rowid FROM ...).
    ''' </summary>
    Private Shared Sub DeleteFromJoin(ByVal oTokens As List(Of SqlToken))
        Dim iDelete As Integer = SqlTokens.NextSolid(oTokens, 0)
        If iDelete < 0 OrElse Not oTokens(iDelete).IsWord("DELETE") Then Return
        Dim iFrom As Integer = -1
        For j As Integer = iDelete + 1 To oTokens.Count - 1
            If oTokens(j).IsWord("FROM") Then iFrom = j : Exit For
        Next
        If iFrom < 0 Then Return
        ' the join is the source itself, before the statement's WHERE (not a subquery's)
        Dim iDepth As Integer = 0
        Dim bJoin As Boolean = False
        For j As Integer = iFrom + 1 To oTokens.Count - 1
            If oTokens(j).IsSymbol("(") Then iDepth += 1
            If oTokens(j).IsSymbol(")") Then iDepth -= 1
            If iDepth = 0 AndAlso oTokens(j).IsWord("WHERE") Then Exit For
            If oTokens(j).IsWord("JOIN") Then bJoin = True
        Next
        If Not bJoin Then Return
        Dim sTarget As String = SqlTokens.Join(oTokens.GetRange(iDelete + 1, iFrom - iDelete - 1)).Trim()
        If sTarget.EndsWith("*") Then sTarget = sTarget.Substring(0, sTarget.Length - 1).TrimEnd().TrimEnd("."c).TrimEnd()
        If sTarget = "" Then sTarget = oTokens.Skip(iFrom + 1).First(Function(t) t.Kind = TokenKind.Word OrElse t.Kind = TokenKind.Bracketed).Value
        oTokens.RemoveRange(iDelete + 1, iFrom - iDelete)
        oTokens.InsertRange(iDelete + 1, SqlTokens.Split(" FROM " & sTarget & " WHERE rowid IN (SELECT " & sTarget & ".rowid FROM", False))
        oTokens.Add(New SqlToken(TokenKind.Symbol, ")"))
    End Sub

    ''' <summary>UPDATE t SET t.c = ...: the columns SET names are t's own, unqualified in SQLite.</summary>
    Private Shared Sub UpdateQualifiedColumns(ByVal oTokens As List(Of SqlToken))
        Dim iUpdate As Integer = SqlTokens.NextSolid(oTokens, 0)
        If iUpdate < 0 OrElse Not oTokens(iUpdate).IsWord("UPDATE") Then Return
        Dim iTarget As Integer = SqlTokens.NextSolid(oTokens, iUpdate + 1)
        If iTarget < 0 Then Return
        Dim sTarget As String = oTokens(iTarget).Value.Trim("["c, "]"c)
        Dim iDepth As Integer = 0
        Dim bSet As Boolean = False
        For j As Integer = iTarget + 1 To oTokens.Count - 3
            If oTokens(j).IsSymbol("(") Then iDepth += 1
            If oTokens(j).IsSymbol(")") Then iDepth -= 1
            If iDepth <> 0 Then Continue For
            If oTokens(j).IsWord("SET") Then bSet = True
            If oTokens(j).IsWord("WHERE", "FROM") Then Exit For
            If Not bSet OrElse Not oTokens(j + 1).IsSymbol(".") Then Continue For
            Dim iPrevious As Integer = SqlTokens.PreviousSolid(oTokens, j - 1)
            If iPrevious >= 0 AndAlso (oTokens(iPrevious).IsWord("SET") OrElse oTokens(iPrevious).IsSymbol(",")) AndAlso
                String.Equals(oTokens(j).Value.Trim("["c, "]"c), sTarget, StringComparison.OrdinalIgnoreCase) Then
                oTokens(j).Value = ""
                oTokens(j + 1).Value = ""
            End If
        Next
    End Sub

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
