Imports Generic.ServiceComponents

Namespace Global.SolteVan.ComponentesDeServidor

    ''' <summary>
    ''' An object that notices (avisos) can be raised on: it gives the data that a notice of a series
    ''' is composed from, and the user to name in it. Documento and Expediente implement it; the notice
    ''' engine (Avisos) calls it.
    ''' </summary>
    Public Interface IAvisable

        Function DameDatosParaAviso(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number, ByVal oValues() As Object) As DataSet
        Function DameDatosParaAviso(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number, ByVal oValues() As Object) As DataSet
        Function DameDatosParaAviso(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number) As DataSet
        Function DameDatosParaAviso(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Number, ByVal iIdEntidad As Number) As DataSet
        Function DameUsuarioParaAviso(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Constantes.ETipoSerie, ByVal sUsuario As String) As String

    End Interface

End Namespace
