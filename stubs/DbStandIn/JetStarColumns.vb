' Stand-in for the Access/Jet engine's naming of the columns of SELECT * over several tables: Jet names a column that
' several of the tables hold "table.column" (the name or alias the table goes by), and in a derived table
' (SELECT * FROM a, b ...) AS x it lets the outer query reach the inner tables' columns through their own names;
' SQLite does neither. The star becomes the column list, with those names, and the outer references (in the SELECT
' that holds the derived table, not in another UNION branch) go through the derived table's alias.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Class JetStarColumns

    ''' <summary>
    ''' Only a star that follows SELECT directly is spelled out, so SELECT DISTINCT * or SELECT TOP
    ''' n * keeps SQLite's own naming, whereas Jet names the columns of those stars the same way.
    ''' </summary>
    Private Shared ReadOnly s_oStar As New Regex("\bselect\s+\*\s+from\b", RegexOptions.IgnoreCase)
    Private Shared ReadOnly s_oSource As New Regex("(?:\bfrom|\bjoin|,)[\s(]*(\w+)(?:\s+(?:as\s+)?(?!(?:on|inner|left|right|outer|cross|join|where|group|order|union|having)\b)(\w+))?", RegexOptions.IgnoreCase)
    Private Shared ReadOnly s_oClauseEnd As New Regex("\b(where|group|order|union|having)\b", RegexOptions.IgnoreCase)
    Private Shared ReadOnly s_oAlias As New Regex("^\s*(?:as\s+)?(\w+)", RegexOptions.IgnoreCase)
    Private Shared ReadOnly s_oSelect As New Regex("\bselect\b", RegexOptions.IgnoreCase)
    Private Shared ReadOnly s_oUnion As New Regex("\bunion\b", RegexOptions.IgnoreCase)

    ''' <summary>The statement with each such star spelled out for SQLite.</summary>
    Public Shared Function Expand(ByVal sSql As String, ByVal oConnection As SqliteConnection) As String
        Dim oMatch As Match = s_oStar.Match(sSql)
        While oMatch.Success
            Dim iNext As Integer = oMatch.Index + oMatch.Length
            Dim iFromEnd As Integer = FromEnd(sSql, iNext)
            Dim oColumns As New List(Of KeyValuePair(Of String, String))
            Dim oCount As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Dim bTables As Boolean = True
            For Each oSource As Match In s_oSource.Matches(sSql.Substring(oMatch.Index + oMatch.Length - 4, iFromEnd - (oMatch.Index + oMatch.Length - 4)))
                Dim sName As String = If(oSource.Groups(2).Success, oSource.Groups(2).Value, oSource.Groups(1).Value)
                Dim oTableColumns As List(Of String) = TableColumns(oSource.Groups(1).Value, oConnection)
                If oTableColumns.Count = 0 Then bTables = False
                For Each sColumn As String In oTableColumns
                    oColumns.Add(New KeyValuePair(Of String, String)(sName, sColumn))
                    oCount(sColumn) = If(oCount.ContainsKey(sColumn), oCount(sColumn), 0) + 1
                Next
            Next
            Dim sBefore As String = sSql.Substring(0, oMatch.Index)
            Dim bDerived As Boolean = sBefore.TrimEnd().EndsWith("(")
            Dim bRepeated As Boolean = oCount.Count < oColumns.Count
            If bTables AndAlso oColumns.Count > 0 AndAlso (bRepeated OrElse bDerived) Then
                Dim oList As New List(Of String)
                For Each oColumn In oColumns
                    oList.Add(oColumn.Key & "." & oColumn.Value & If(oCount(oColumn.Value) > 1, " AS """ & oColumn.Key & "." & oColumn.Value & """", ""))
                Next
                Dim iStar As Integer = sSql.IndexOf("*", oMatch.Index)
                Dim sSelect As String = sSql.Substring(oMatch.Index, iStar - oMatch.Index) & String.Join(", ", oList)
                Dim sAfter As String = sSql.Substring(iStar + 1)
                If bDerived Then
                    Dim iEnd As Integer = ClosingParenthesis(sSql, sBefore.TrimEnd().Length - 1) - iStar - 1
                    Dim oAlias As Match = If(iEnd >= 0, s_oAlias.Match(sAfter.Substring(iEnd + 1)), Nothing)
                    If Not oAlias Is Nothing AndAlso oAlias.Success Then
                        Dim sInner As String = sAfter.Substring(0, iEnd + 1)
                        Dim sRest As String = sAfter.Substring(iEnd + 1)
                        Reference(sBefore, sRest, oAlias.Groups(1).Value, oColumns, oCount)
                        sAfter = sInner & sRest
                    End If
                End If
                sSql = sBefore & sSelect & sAfter
                iNext = sBefore.Length + sSelect.Length
            End If
            oMatch = s_oStar.Match(sSql, iNext)
        End While
        Return sSql
    End Function

    ''' <summary>
    ''' The outer references to an inner table that the outer query does not name itself go through the alias; the outer
    ''' query is the SELECT that holds the derived table, up to a UNION of its own level (another branch is a query of its own).
    ''' </summary>
    Private Shared Sub Reference(ByRef sBefore As String, ByRef sAfter As String, ByVal sDerived As String,
                                 ByVal oColumns As List(Of KeyValuePair(Of String, String)), ByVal oCount As Dictionary(Of String, Integer))
        Dim iStart As Integer = 0
        Dim iEnd As Integer = sAfter.Length
        Dim iDepth As Integer = 0
        Dim iSelectDepth As Integer = Integer.MinValue
        Dim bQuoted As Boolean = False
        Dim oSelects As New HashSet(Of Integer)
        For Each oSelect As Match In s_oSelect.Matches(sBefore)
            oSelects.Add(oSelect.Index)
        Next
        For i As Integer = sBefore.TrimEnd().Length - 2 To 0 Step -1
            If sBefore(i) = "'"c Then bQuoted = Not bQuoted
            If bQuoted Then Continue For
            If sBefore(i) = ")"c Then iDepth += 1
            If sBefore(i) = "("c Then iDepth -= 1
            If iDepth <= 0 AndAlso oSelects.Contains(i) Then iStart = i : iSelectDepth = iDepth : Exit For
        Next
        Dim oUnions As New HashSet(Of Integer)
        For Each oUnion As Match In s_oUnion.Matches(sAfter)
            oUnions.Add(oUnion.Index)
        Next
        iDepth = 0
        For i As Integer = 0 To sAfter.Length - 1
            If sAfter(i) = "'"c Then bQuoted = Not bQuoted
            If bQuoted Then Continue For
            If sAfter(i) = "("c Then iDepth += 1
            If sAfter(i) = ")"c Then iDepth -= 1
            If iDepth < iSelectDepth OrElse (iDepth = iSelectDepth AndAlso oUnions.Contains(i)) Then iEnd = i : Exit For
        Next
        Dim sHead As String = sBefore.Substring(0, iStart)
        Dim sTail As String = sAfter.Substring(iEnd)
        sBefore = sBefore.Substring(iStart)
        sAfter = sAfter.Substring(0, iEnd)
        ReferenceInBranch(sBefore, sAfter, sDerived, oColumns, oCount)
        sBefore = sHead & sBefore
        sAfter = sAfter & sTail
    End Sub

    Private Shared Sub ReferenceInBranch(ByRef sBefore As String, ByRef sAfter As String, ByVal sDerived As String,
                                         ByVal oColumns As List(Of KeyValuePair(Of String, String)), ByVal oCount As Dictionary(Of String, Integer))
        For Each sName As String In New HashSet(Of String)(oColumns.ConvertAll(Function(o) o.Key), StringComparer.OrdinalIgnoreCase)
            If String.Equals(sName, sDerived, StringComparison.OrdinalIgnoreCase) Then Continue For
            If Regex.IsMatch(sBefore & " " & sAfter, "(?<![\w.])" & sName & "\b(?!\s*\.)", RegexOptions.IgnoreCase) Then Continue For
            Dim sTable As String = sName
            Dim oReference As MatchEvaluator = Function(m As Match) If(oCount.ContainsKey(m.Groups(1).Value) AndAlso oCount(m.Groups(1).Value) > 1, sDerived & ".""" & sTable & "." & m.Groups(1).Value & """", sDerived & "." & m.Groups(1).Value)
            sBefore = Regex.Replace(sBefore, "(?<![\w.])" & sName & "\.(\w+)", oReference, RegexOptions.IgnoreCase)
            sAfter = Regex.Replace(sAfter, "(?<![\w.])" & sName & "\.(\w+)", oReference, RegexOptions.IgnoreCase)
        Next
    End Sub

    ''' <summary>Where the FROM clause that starts at iStart ends: at its next clause or where its parenthesis closes.</summary>
    Private Shared Function FromEnd(ByVal sSql As String, ByVal iStart As Integer) As Integer
        Dim iDepth As Integer = 0
        Dim bQuoted As Boolean = False
        For i As Integer = iStart To sSql.Length - 1
            If sSql(i) = "'"c Then bQuoted = Not bQuoted
            If bQuoted Then Continue For
            If sSql(i) = "("c Then iDepth += 1
            If sSql(i) = ")"c Then iDepth -= 1
            If iDepth < 0 Then Return i
            If iDepth = 0 AndAlso s_oClauseEnd.Match(sSql, i).Index = i AndAlso s_oClauseEnd.IsMatch(sSql.Substring(i, Math.Min(7, sSql.Length - i))) AndAlso (i = 0 OrElse Not Char.IsLetterOrDigit(sSql(i - 1))) Then Return i
        Next
        Return sSql.Length
    End Function

    Private Shared Function ClosingParenthesis(ByVal sSql As String, ByVal iOpen As Integer) As Integer
        Dim iDepth As Integer = 0
        Dim bQuoted As Boolean = False
        For i As Integer = iOpen To sSql.Length - 1
            If sSql(i) = "'"c Then bQuoted = Not bQuoted
            If bQuoted Then Continue For
            If sSql(i) = "("c Then iDepth += 1
            If sSql(i) = ")"c Then
                iDepth -= 1
                If iDepth = 0 Then Return i
            End If
        Next
        Return -1
    End Function

    Private Shared Function TableColumns(ByVal sTable As String, ByVal oConnection As SqliteConnection) As List(Of String)
        Dim oColumns As New List(Of String)
        Using oCommand As New SqliteCommand("PRAGMA table_info(""" & sTable & """)", oConnection)
            Using oReader As SqliteDataReader = oCommand.ExecuteReader()
                While oReader.Read()
                    oColumns.Add(CStr(oReader("name")))
                End While
            End Using
        End Using
        Return oColumns
    End Function

End Class
