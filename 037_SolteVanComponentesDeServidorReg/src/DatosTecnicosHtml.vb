Imports System.Text

Partial Public Class DatosTecnicos

    ''' <summary>
    ''' The tables of the data set as HTML tables, one after another: a header row with the column
    ''' names and a row per data row, the values HTML-encoded. The web front shows the older technical
    ''' data from this text.
    ''' </summary>
    Private Function ConvertDataSetToHTMLTable(ByVal dSet As DataSet) As String
        Dim sb As New StringBuilder
        If dSet Is Nothing Then Return ""
        For Each dTable As DataTable In dSet.Tables
            sb.Append("<table>")
            sb.Append("<tr>")
            For Each dColumn As DataColumn In dTable.Columns
                sb.Append("<th>").Append(System.Net.WebUtility.HtmlEncode(dColumn.ColumnName)).Append("</th>")
            Next
            sb.Append("</tr>")
            For Each dRow As DataRow In dTable.Rows
                sb.Append("<tr>")
                For Each dColumn As DataColumn In dTable.Columns
                    sb.Append("<td>").Append(System.Net.WebUtility.HtmlEncode(Convert.ToString(dRow(dColumn)))).Append("</td>")
                Next
                sb.Append("</tr>")
            Next
            sb.Append("</table>")
        Next
        Return sb.ToString()
    End Function

End Class
