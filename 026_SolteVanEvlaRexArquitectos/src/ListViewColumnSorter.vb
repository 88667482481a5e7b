' Orders ListView rows by the text of one subitem column, compared as text, as a decimal number or
' as a date, through IComparer. The caller sets CompararPor, ColumnIndex and Sorting, and Compare
' reads those fields on every call. Descending order is produced by swapping the signs of the
' results. When either value in a pair fails to parse as a number or date, that pair is compared
' as case-insensitive text instead.
Imports System
Imports System.Collections
Imports System.Windows.Forms

''' <summary>
''' ListView Column Sorter.
''' </summary>
Public Class ListViewColumnSorter
    Implements IComparer
    Public Enum TipoCompare
        Cadena
        Numero
        Fecha
    End Enum
    ''' <summary>
    ''' Defaults to Cadena, the first enum member, so a new sorter compares text unless this is set
    ''' otherwise.
    ''' </summary>
    Public CompararPor As TipoCompare
    ' Specifies the column to be sorted.
    Public ColumnIndex As Integer = 0
    ' Specifies the order in which to sort.
    Public Sorting As SortOrder = SortOrder.Ascending

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets only the column, so order stays Ascending and the comparison type stays Cadena.
    ''' </summary>
    Public Sub New(ByVal columna As Integer)
        ColumnIndex = columna
    End Sub

    Public Overridable Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
        Dim resultado As Integer
        ' Compara las listas
        Dim resultadoCompraraDirecto As Integer = -1
        ' These hold the results for "a before b" and "a after b". They are -1 and 1 for
        ' ascending, and Descending swaps them so the branches below reverse the order.
        Dim resultadoCompararInverso As Integer = 1

        ' With SortOrder.None every pair counts as equal.
        If Sorting = SortOrder.None Then
            resultado = 0
        Else
            ' Get the text to compare.
            Dim x As String = CType(a, ListViewItem).SubItems(ColumnIndex).Text
            ' Both objects must be ListViewItem with a subitem at ColumnIndex, otherwise the cast
            ' or index throws, and nothing here catches it.
            Dim y As String = CType(b, ListViewItem).SubItems(ColumnIndex).Text

            If Sorting = SortOrder.Descending Then
                resultadoCompraraDirecto = 1
                resultadoCompararInverso = -1
            End If

            Select Case CompararPor
                Case TipoCompare.Numero
                    ' Example, ascending: "2" vs "10" gives n1 < n2, so -1 and "2" sorts first. As
                    ' Cadena, the same pair gives a positive result, so "10" sorts first.
                    Try
                        Dim n1 As Decimal = Decimal.Parse(x)
                        Dim n2 As Decimal = Decimal.Parse(y)
                        If n1 < n2 Then
                            resultado = resultadoCompraraDirecto
                        ElseIf n1 = n2 Then
                            resultado = 0
                        Else
                            resultado = resultadoCompararInverso
                        End If
                    Catch
                        ' Compare the 2 items as strings.
                        resultado = String.Compare(x, y, True) * resultadoCompararInverso
                    End Try
                Case TipoCompare.Fecha
                    Try
                        ' DateTime.Parse follows the current culture, so the date formats it
                        ' accepts depend on the machine's settings.
                        Dim d1 As DateTime = DateTime.Parse(x)
                        Dim d2 As DateTime = DateTime.Parse(y)
                        If d1 < d2 Then
                            resultado = resultadoCompraraDirecto
                        ElseIf d1 = d2 Then
                            resultado = 0
                        Else
                            resultado = resultadoCompararInverso
                        End If
                    Catch
                        ' Compare the 2 items as strings.
                        resultado = String.Compare(x, y, True) * resultadoCompararInverso
                    End Try
                Case Else
                    ' Multiplying by resultadoCompararInverso keeps the case-insensitive text
                    ' order for ascending and negates it for descending.
                    resultado = String.Compare(x, y, True) * resultadoCompararInverso
            End Select

        End If

        ' Return the result of the comparison.
        Return resultado
    End Function
End Class
