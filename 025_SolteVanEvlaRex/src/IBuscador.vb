' ElementosSelecionados carries the kind of entity searched and an ArrayList of the chosen rows,
' and LevantarElementosSeleccionados takes the same two arguments.
Imports SolteVan.ComponentesDeServidor.Constantes

Public Interface IBuscador
    Event ElementosSelecionados(ByVal iEntidadBuscada As TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList)
    Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList)
End Interface
