Imports System.Runtime.CompilerServices
Imports Generic.Databases

' The pieces Consultas.AportacionesYMinutas builds its WHERE clauses from: a condition on one column of a table,
' joined with WHERE or AND and compared with = or <>, written through the database's QueryLiteral.

''' <summary>How a condition joins the query: as its WHERE or as one more AND.</summary>
Friend Enum JuncionSql
    Where = 0
    AndSql = 1
End Enum

''' <summary>Comparison of a condition: N (normal) is equality, DIF is inequality.</summary>
Friend Enum TipoComparadorSQL
    N = 0
    DIF = 1
End Enum

''' <summary>Column names the conditions filter on.</summary>
Friend Module Lenguaje
    Public Const L_ID_CONCEPTON As String = "id_concepto"
    Public Const L_ID_EXPEDIENTE As String = "id_expediente"
    Public Const L_ID_DOCUMENTO As String = "id_documento"
    Public Const L_IDENTIFICADOR As String = "identificador"
    Public Const L_ID_COLEGIADO As String = "id_colegiado"
    Public Const L_ID_ENTIDAD_DESTINO As String = "id_entidad_destino"
    Public Const L_ID_ENTIDAD_EMISORA As String = "id_entidad_emisora"
    Public Const L_ID_FACTURA As String = "id_factura"
End Module

''' <summary>Identificador (tipos_conceptos_economicos.identificador) of the classes of concept.</summary>
Friend Enum ConceptosEconomicosClase
    MINUTA = ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.TipoDescuentoMinuta
    ASE = ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.TipoDescuentoAsemas
End Enum

''' <summary>A column and the value it is compared with.</summary>
Friend Class CondicionSql
    Public ReadOnly Columna As String
    Public ReadOnly Valor As Object

    Public Sub New(ByVal sColumna As String, ByVal oValor As Object)
        Columna = sColumna
        Valor = oValor
    End Sub
End Class

''' <summary>
''' A table the conditions are on. The column is written without the table's name, so it must be
''' one that only that table of the query has.
''' </summary>
Friend MustInherit Class TablaSql
    Public Shared Function WhereClause(ByVal sColumna As String, ByVal oValor As Object) As CondicionSql
        Return New CondicionSql(sColumna, oValor)
    End Function
End Class

''' <summary>conceptos_economicos</summary>
Friend Class ConceptoEconomico
    Inherits TablaSql
    Public Const ESTATUS_PENDIENTE As String = "P"
    Public Const ESTATUS_ANULADO As String = "N"
End Class

''' <summary>conceptos_economicos_visado</summary>
Friend Class ConceptoEconomicoVisado
    Inherits TablaSql
End Class

''' <summary>tipos_conceptos_economicos</summary>
Friend Class TipoConceptoEconomico
    Inherits TablaSql
End Class

''' <summary>documentos_colegiados</summary>
Friend Class Colegiado
    Inherits TablaSql
End Class

''' <summary>resumenes_conceptos_economicos</summary>
Friend Class ResumenConceptoEconomico
    Inherits TablaSql
End Class

Friend Module MiUtilidades
    ''' <summary>The text after the joiner of the given kind: 1 a space, 2 a comma, 3 OR.</summary>
    Public Function CadenaUnir(ByVal iTipoUnion As Integer, ByVal sTexto As String) As String
        Select Case iTipoUnion
            Case 2
                Return ", " & sTexto
            Case 3
                Return " OR " & sTexto
            Case Else
                Return " " & sTexto
        End Select
    End Function
End Module

Friend Module QueryLiteralClausulas
    ''' <summary>" WHERE column = literal" (or AND, or &lt;&gt;), the value written as text or number.</summary>
    <Extension()>
    Public Function WhereClause(ByVal oLiteral As QueryLiteral, ByVal eJuncion As JuncionSql, ByVal oCondicion As CondicionSql, ByVal eComparador As TipoComparadorSQL) As String
        Dim sValor As String
        If TypeOf oCondicion.Valor Is String Then
            sValor = oLiteral.FromString(CStr(oCondicion.Valor))
        Else
            sValor = oLiteral.FromNumber(oCondicion.Valor)
        End If
        Return If(eJuncion = JuncionSql.Where, " WHERE ", " AND ") & oCondicion.Columna & If(eComparador = TipoComparadorSQL.DIF, " <> ", " = ") & sValor & " "
    End Function

    ''' <summary>The text between brackets.</summary>
    <Extension()>
    Public Function AddBracketsAndParent(ByVal oLiteral As QueryLiteral, ByVal sTexto As String) As String
        Return "(" & sTexto & ")"
    End Function
End Module
