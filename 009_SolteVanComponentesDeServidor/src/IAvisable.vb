''' <summary>
''' An object that avisos can be about (a document, an expediente): it gives the data that fills an
''' aviso's template, the user an aviso is registered under and the documents pending an aviso.
''' Aviso (SolteVan.ComponentesDeServidor.Avisos) reads it; RegistroDocumental's classes implement it.
''' </summary>
Public Interface IAvisable

    Function DameDatosParaAviso(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Generic.ServiceComponents.Number, ByVal iIdEntidad As Generic.ServiceComponents.Number) As DataSet

    Function DameDatosParaAviso(ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Generic.ServiceComponents.Number, ByVal iIdEntidad As Generic.ServiceComponents.Number, ByVal oValues() As Object) As DataSet

    Function DameDatosParaAviso(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Generic.ServiceComponents.Number, ByVal iIdEntidad As Generic.ServiceComponents.Number) As DataSet

    Function DameDatosParaAviso(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Generic.ServiceComponents.Number, ByVal iIdEntidad As Generic.ServiceComponents.Number, ByVal oValues() As Object) As DataSet

    Function DameUsuarioParaAviso(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoUnicoAvisable As Integer, ByVal iIdSerie As Constantes.ETipoSerie, ByVal sUsuario As String) As String

    Function GetDocumentosAviso() As DataSet

End Interface
