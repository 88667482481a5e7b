' Stand-in for the Access/Jet engine's naming of the columns of a derived table (SELECT * FROM a, b ...) AS x:
' Jet names a column that several of its tables hold "table.column" and lets the outer query reach any of the
' inner tables' columns through the inner table's name; SQLite sees neither. The star becomes the column list,
' with those names, and the outer references go through the derived table's alias.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Class JetDerivedTables

    Private Shared ReadOnly s_oStar As New Regex("\(\s*select\s+\*\s+from\s+((?:\w+(?:\s+(?:as\s+)?\w+)?\s*,\s*)+\w+(?:\s+(?:as\s+)?\w+)?)\s+where\b", RegexOptions.IgnoreCase)
    Private Shared ReadOnly s_oSource As New Regex("^(\w+)(?:\s+(?:as\s+)?(\w+))?$", RegexOptions.IgnoreCase)
    Private Shared ReadOnly s_oAlias As New Regex("^\s*(?:as\s+)?(\w+)", RegexOptions.IgnoreCase)

    ''' <summary>The statement with each such derived table spelled out for SQLite.</summary>
    Public Shared Function Expand(ByVal sSql As String, ByVal oConnection As SqliteConnection) As String
        Dim oMatch As Match = s_oStar.Match(sSql)
        While oMatch.Success
            Dim iEnd As Integer = ClosingParenthesis(sSql, oMatch.Index)
            Dim oAlias As Match = s_oAlias.Match(sSql.Substring(iEnd + 1))
            If iEnd < 0 OrElse Not oAlias.Success Then Exit While
            Dim sDerived As String = oAlias.Groups(1).Value
            ' The inner tables' columns, by the name (or alias) each table goes by.
            Dim oColumns As New List(Of KeyValuePair(Of String, String))
            Dim oCount As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            For Each sSource As String In oMatch.Groups(1).Value.Split(","c)
                Dim oSource As Match = s_oSource.Match(sSource.Trim())
                Dim sName As String = If(oSource.Groups(2).Success, oSource.Groups(2).Value, oSource.Groups(1).Value)
                For Each sColumn As String In TableColumns(oSource.Groups(1).Value, oConnection)
                    oColumns.Add(New KeyValuePair(Of String, String)(sName, sColumn))
                    oCount(sColumn) = If(oCount.ContainsKey(sColumn), oCount(sColumn), 0) + 1
                Next
            Next
            If oColumns.Count = 0 Then Exit While
            Dim oList As New List(Of String)
            For Each oColumn In oColumns
                oList.Add(oColumn.Key & "." & oColumn.Value & If(oCount(oColumn.Value) > 1, " AS """ & oColumn.Key & "." & oColumn.Value & """", ""))
            Next
            Dim iStar As Integer = sSql.IndexOf("*", oMatch.Index)
            Dim sInner As String = sSql.Substring(oMatch.Index, iEnd + 1 - oMatch.Index)
            Dim sNewInner As String = sInner.Substring(0, iStar - oMatch.Index) & String.Join(", ", oList) & sInner.Substring(iStar - oMatch.Index + 1)
            Dim sBefore As String = sSql.Substring(0, oMatch.Index)
            Dim sAfter As String = sSql.Substring(iEnd + 1)
            ' The outer references to an inner table that the outer query does not name itself.
            Dim sOuter As String = sBefore & " " & sAfter
            For Each sName As String In New HashSet(Of String)(oColumns.ConvertAll(Function(o) o.Key), StringComparer.OrdinalIgnoreCase)
                If String.Equals(sName, sDerived, StringComparison.OrdinalIgnoreCase) Then Continue For
                If Regex.IsMatch(sOuter, "(?<![\w.])" & sName & "\b(?!\s*\.)", RegexOptions.IgnoreCase) Then Continue For
                Dim sTable As String = sName
                Dim oReference As MatchEvaluator = Function(m As Match) If(oCount.ContainsKey(m.Groups(1).Value) AndAlso oCount(m.Groups(1).Value) > 1, sDerived & ".""" & sTable & "." & m.Groups(1).Value & """", sDerived & "." & m.Groups(1).Value)
                sBefore = Regex.Replace(sBefore, "(?<![\w.])" & sName & "\.(\w+)", oReference, RegexOptions.IgnoreCase)
                sAfter = Regex.Replace(sAfter, "(?<![\w.])" & sName & "\.(\w+)", oReference, RegexOptions.IgnoreCase)
            Next
            sSql = sBefore & sNewInner & sAfter
            oMatch = s_oStar.Match(sSql, sBefore.Length + sNewInner.Length)
        End While
        Return sSql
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
