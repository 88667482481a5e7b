' Client proxy for the college's WsControlTortafenWebApi web service, in the style of the generated
' Reference.vb proxies (this one came without its class). Only the operation the server calls is here;
' the address comes from the application settings (My.Settings), which point at this machine in runs.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace TortafenWsControlTortafenWebApi

    ''' <summary>
    ''' The binding name and namespace here, with the SOAP action on the method below, are what the
    ''' messages carry, so they must stay as the service declares them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="WsControlTortafenWebApiSoap", [Namespace]:="http://tempuri.org/WebTORTAFEN.WebServices/WsControlTortafenWebApi")> _
    Public Class WsControlTortafenWebApi
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Set on the first asynchronous call and reused by every later one.
        ''' </summary>
        Private EliminarArchivosTemporalesParaDescargaOperationCompleted As System.Threading.SendOrPostCallback

        Public Sub New()
            MyBase.New()
            ' The address is read once, when the proxy is built; setting Url afterwards moves only
            ' this instance.
            Me.Url = My.MySettings.Default.SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWsControlTortafenWebApi_WsControlTortafenWebApi
        End Sub

        Public Event EliminarArchivosTemporalesParaDescargaCompleted As EliminarArchivosTemporalesParaDescargaCompletedEventHandler

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/WebTORTAFEN.WebServices/WsControlTortafenWebApi/EliminarArchivosTemporalesParaDescarga", RequestNamespace:="http://tempuri.org/WebTORTAFEN.WebServices/WsControlTortafenWebApi", ResponseNamespace:="http://tempuri.org/WebTORTAFEN.WebServices/WsControlTortafenWebApi", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Sub EliminarArchivosTemporalesParaDescarga()
            ' The operation takes no arguments and returns nothing, so an empty array is sent; a
            ' SOAP fault or HTTP error comes back as an exception from Invoke.
            Me.Invoke("EliminarArchivosTemporalesParaDescarga", New Object(-1) {})
        End Sub

        Public Overloads Sub EliminarArchivosTemporalesParaDescargaAsync()
            Me.EliminarArchivosTemporalesParaDescargaAsync(Nothing)
        End Sub

        Public Overloads Sub EliminarArchivosTemporalesParaDescargaAsync(ByVal userState As Object)
            If (Me.EliminarArchivosTemporalesParaDescargaOperationCompleted Is Nothing) Then
                Me.EliminarArchivosTemporalesParaDescargaOperationCompleted = AddressOf Me.OnEliminarArchivosTemporalesParaDescargaOperationCompleted
            End If
            ' InvokeAsync returns at once; when the call ends, the base class passes the outcome
            ' to the callback, and userState identifies this call for CancelAsync.
            Me.InvokeAsync("EliminarArchivosTemporalesParaDescarga", New Object(-1) {}, Me.EliminarArchivosTemporalesParaDescargaOperationCompleted, userState)
        End Sub

        Private Sub OnEliminarArchivosTemporalesParaDescargaOperationCompleted(ByVal arg As Object)
            ' Nothing is raised when no handler is attached; otherwise the base's
            ' InvokeCompletedEventArgs is reduced to a plain AsyncCompletedEventArgs, since the
            ' operation has no result, only its error, cancellation and user state.
            If (Not (Me.EliminarArchivosTemporalesParaDescargaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EliminarArchivosTemporalesParaDescargaCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Cancels the pending call started with the same userState; its completed event then
        ''' reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

    End Class

End Namespace
