' Delegates of the WScscae proxy's completion events (Reference.WScscae.vb), as the proxy generator writes them.
Option Strict Off
Option Explicit On

Namespace IXMEVIO

    Public Delegate Sub EsArquitectoHabilitadoCompletedEventHandler(ByVal sender As Object, ByVal e As EsArquitectoHabilitadoCompletedEventArgs)

    Public Delegate Sub DameFechaDeActualizacionRegistroDeArquitectoHabilitadoCompletedEventHandler(ByVal sender As Object, ByVal e As DameFechaDeActualizacionRegistroDeArquitectoHabilitadoCompletedEventArgs)

    Public Delegate Sub DameDatosDeRegistroDeArquitectoHabilitadoCompletedEventHandler(ByVal sender As Object, ByVal e As DameDatosDeRegistroDeArquitectoHabilitadoCompletedEventArgs)

End Namespace
