' Declares the completion handler for EliminarArchivosTemporalesParaDescarga's asynchronous call.
' It takes plain AsyncCompletedEventArgs, so handlers see only the error, cancellation and user
' state.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace TortafenWsControlTortafenWebApi
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub EliminarArchivosTemporalesParaDescargaCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
End Namespace
