' The delegates and event argument classes that go with the proxy in Reference.vb: the generated
' part of the web reference that the proxy names and that is not in the files.
Imports System.ComponentModel

Namespace MejoraServicioWebTortafenRF
    Public Delegate Sub EjecutarCompletedEventHandler(ByVal sender As Object, ByVal e As EjecutarCompletedEventArgs)

    Public Delegate Sub EjecutarConAutentificacionCompletedEventHandler(ByVal sender As Object, ByVal e As EjecutarConAutentificacionCompletedEventArgs)

    Public Delegate Sub SincroFechaHoraCompletedEventHandler(ByVal sender As Object, ByVal e As SincroFechaHoraCompletedEventArgs)

End Namespace
