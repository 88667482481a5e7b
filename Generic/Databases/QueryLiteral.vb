Imports System.Globalization

Namespace Generic.Databases

    ''' <summary>
    ''' Writes values as literals of one database's SQL dialect: SQL Server ('text', 1/0, ISO 8601 dates
    ''' in quotes) or the Access file through OleDb ('text', True/False, #MM/dd/yyyy HH:mm:ss#).
    ''' Nothing and DBNull give NULL; so does Date.MinValue, which the callers pass for "no date".
    ''' </summary>
    Public Class QueryLiteral

        ''' <summary>What stands at one end of the text of a LIKE pattern.</summary>
        Public Enum WildCard
            None = 0
            ''' <summary>Any run of characters (%).</summary>
            Any = 1
            ''' <summary>The names other callers give Any (a % at the end they are passed for).</summary>
            Both = Any
            After = Any
        End Enum

        Private Const NULL_LITERAL As String = "NULL"

        Private ReadOnly m_eDBProvider As Database.SupportedDBProviders

        Public Sub New(ByVal eDBProvider As Database.SupportedDBProviders)
            m_eDBProvider = eDBProvider
        End Sub

        Private ReadOnly Property IsAccess() As Boolean
            Get
                Return m_eDBProvider = Database.SupportedDBProviders.OleDB
            End Get
        End Property

        Private Shared Function IsNull(ByVal oValue As Object) As Boolean
            Return oValue Is Nothing OrElse TypeOf oValue Is DBNull
        End Function

        Public Function FromNumber(ByVal oValue As Object) As String
            ' A Generic.ServiceComponents.Number stands for its value (Nothing when it is missing).
            If TypeOf oValue Is Generic.ServiceComponents.Number Then oValue = DirectCast(oValue, Generic.ServiceComponents.Number).Value
            If IsNull(oValue) Then Return NULL_LITERAL
            If TypeOf oValue Is Boolean Then Return FromBoolean(CBool(oValue))
            ' an enumeration's member stands for its number
            If TypeOf oValue Is [Enum] Then oValue = Convert.ToInt64(oValue, CultureInfo.InvariantCulture)
            Return Convert.ToString(oValue, CultureInfo.InvariantCulture).Trim()
        End Function

        Public Function FromLong(ByVal lValue As Long) As String
            Return lValue.ToString(CultureInfo.InvariantCulture)
        End Function

        Public Function FromString(ByVal sValue As String) As String
            If sValue Is Nothing Then Return NULL_LITERAL
            Return "'" & sValue.Replace("'", "''") & "'"
        End Function

        ''' <summary>The text between quotes with a % at each end the wildcards ask for.</summary>
        Public Function FromStringWithWildcards(ByVal eBefore As WildCard, ByVal sValue As String, ByVal eAfter As WildCard) As String
            Return "'" & If(eBefore = WildCard.Any, "%", "") & If(sValue, "").Replace("'", "''") & If(eAfter = WildCard.Any, "%", "") & "'"
        End Function

        Public Function FromBoolean(ByVal bValue As Boolean) As String
            If IsAccess Then Return If(bValue, "True", "False")
            Return If(bValue, "1", "0")
        End Function

        Public Function FromDateTime(ByVal oValue As Object) As String
            If IsNull(oValue) OrElse CDate(oValue) = Date.MinValue Then Return NULL_LITERAL
            Dim dtValue As Date = CDate(oValue)
            If IsAccess Then Return dtValue.ToString("\#MM\/dd\/yyyy HH\:mm\:ss\#", CultureInfo.InvariantCulture)
            Return dtValue.ToString("\'yyyy\-MM\-dd\THH\:mm\:ss\'", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The day alone, at midnight.</summary>
        Public Function FromDate(ByVal oValue As Object) As String
            If IsNull(oValue) OrElse CDate(oValue) = Date.MinValue Then Return NULL_LITERAL
            Dim dtValue As Date = CDate(oValue).Date
            If IsAccess Then Return dtValue.ToString("\#yyyy\-MM\-dd\#", CultureInfo.InvariantCulture)
            Return dtValue.ToString("\'yyyy\-MM\-dd\T00\:00\:00\'", CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
