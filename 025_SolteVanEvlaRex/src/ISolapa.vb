''' <summary>
''' This contract has a single member, ActualizarTituloSolapa, which takes no arguments and returns
''' nothing.
''' </summary>
Public Interface ISolapa
    Sub ActualizarTituloSolapa()
End Interface
