''' <summary>
''' Subclass of EstadoDeUsuario that adds nothing and inherits all its behavior.
''' </summary>
Public Class EstadoDeUsuarioTorneRa
  Inherits SolteVan.EvlaRex.EstadoDeUsuario

End Class
