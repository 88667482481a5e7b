Option Explicit On

''' ----------------------------------------------------------------------------- 
''' <summary>
''' Incializa el proceso de ordenado ascendente 
''' </summary>
''' -----------------------------------------------------------------------------
Public Class ListViewColumnSorter
    Implements IComparer

#Region "Declaraciones"

    ''' <summary>
    ''' Fecha and Numero parse the cell text. If either value fails to parse, the pair is
    ''' compared as text, ignoring case.
    ''' </summary>
    Enum TipoCompare

        Cadena
        Numero
        Fecha
    End Enum

    ''' <summary>
    ''' Cadena, the first value, applies until this is set.
    ''' </summary>
    Public CompararPor As TipoCompare

    '  Specifies the column to be sorted
    Public ColumnIndex As Integer
    '  Specifies the order in which to sort (i.e. 'Ascending').
    Public Sorting As SortOrder

#End Region

#Region "Metodos"

    '  Class constructor.  Initializes various elements
    Public Sub New()

        ' Initialize the column to '0'.
        ColumnIndex = 0

        Sorting = SortOrder.Ascending

    End Sub

    ''' <summary>
    ''' Sorts on the given column, ascending until Sorting is changed.
    ''' </summary>
    Public Sub New(ByVal columna As Int32)

        ' Initialize the column to la pasada en parametros.
        ColumnIndex = columna

        Sorting = SortOrder.Ascending

    End Sub

    ''' ----------------------------------------------------------------------------- 
    ''' <summary>
    ''' Este método es heredado por la interfaz IComparer. Compara las 
    ''' dos entradas que fueron pasadas utilizando los archivos vbe 
    '''  incluidos en la clase
    '''  ListViewItemComparer. Debido a que el control ListView ya tiene una vista 
    '''  múltiples columnas, cada entrada ListViewItem ahora contiene más de un
    '''  dato. Este método decide qué datos utilizar. La variable Column Modo
    ''' indica esto.
    ''' </summary>
    ''' <param name="x">Primera objeto a comparar</param>
    ''' <param name="y">Segundo objeto a comparar</param>
    ''' <returns>-1, 0, or 1</returns>
    ''' -----------------------------------------------------------------------------
    Public Overridable Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim iResult As Integer
        ' Results for x below y and x above y are -1 and 1 when ascending, and swapped to 1
        ' and -1 when descending. For example, Numero 5 against 10 gives -1 ascending and 1
        ' descending.
        Dim solIorden As Integer = -1
        Dim solIordenM1 As Integer = 1
        Dim dFechaX As Date
        Dim dFechaY As Date
        Dim iNumeroX As Decimal
        Dim iNumeroY As Decimal

        'Muy importante: Si el orden es ascendente el orden sera positivo, caso contrario negativo.
        'Ello permite invertir el orden.
        If Sorting = SortOrder.None Then
            ' None makes every pair equal, leaving the order to the list.
            Return 0
        Else
            Dim cadenaA As String
            Dim cadenaB As String
            ' x and y must be ListViewItem objects with a subitem at ColumnIndex; otherwise
            ' the cast or the index throws.
            cadenaA = CType(x, ListViewItem).SubItems(ColumnIndex).Text
            cadenaB = CType(y, ListViewItem).SubItems(ColumnIndex).Text

            If Sorting = SortOrder.Descending Then
                solIorden = 1
                solIordenM1 = -1
            End If

            Select Case CompararPor
                Case TipoCompare.Fecha
                    Try
                        ' Parsed with the current culture.
                        dFechaX = Date.Parse(cadenaA)
                        dFechaY = Date.Parse(cadenaB)

                        If dFechaX < dFechaY Then
                            iResult = solIorden
                        ElseIf dFechaX = dFechaY Then
                            iResult = 0
                        Else
                            iResult = solIordenM1
                        End If
                    Catch
                        ' Only the sign of String.Compare matters; multiplying by solIordenM1
                        ' flips it for descending.
                        iResult = String.Compare(cadenaA, cadenaB, True) * solIordenM1
                    End Try
                    Exit Select
                Case TipoCompare.Numero
                    Try
                        iNumeroX = Decimal.Parse(cadenaA)
                        iNumeroY = Decimal.Parse(cadenaB)

                        If iNumeroX < iNumeroY Then
                            iResult = solIorden
                        ElseIf iNumeroX = iNumeroY Then
                            iResult = 0
                        Else
                            iResult = solIordenM1
                        End If
                    Catch
                        iResult = String.Compare(cadenaA, cadenaB, True) * solIordenM1
                    End Try
                    Exit Select
                Case Else
                    iResult = String.Compare(cadenaA, cadenaB, True) * solIordenM1
                    Exit Select
            End Select

            Return iResult
        End If



    End Function

#End Region

End Class
