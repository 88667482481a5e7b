' The delegates that go with the proxy in Reference.vb: the generated part of the web reference
' that the proxy names and that is not in the files (its event argument classes are in Reference.EventArgs.vb).
Imports System.ComponentModel

Namespace TortafenWsEstampadorRexistro
    Public Delegate Sub FirmarBytesArchivoNuevoSelloCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarBytesArchivoNuevoSelloCompletedEventArgs)

    Public Delegate Sub FirmarCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarCompletedEventArgs)

    Public Delegate Sub FirmarEstamparBytesArchivoSelloSoporteOriginalCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarEstamparBytesArchivoSelloSoporteOriginalCompletedEventArgs)

    Public Delegate Sub FirmarEstamparCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarEstamparCompletedEventArgs)

    Public Delegate Sub FirmarEstamparSelloCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarEstamparSelloCompletedEventArgs)

    Public Delegate Sub FirmarEstamparSelloNuevoCompletedEventHandler(ByVal sender As Object, ByVal e As FirmarEstamparSelloNuevoCompletedEventArgs)

End Namespace
