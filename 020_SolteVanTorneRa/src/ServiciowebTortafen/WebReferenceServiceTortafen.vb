' Defines Service, a SOAP client on SoapHttpClientProtocol for four RPC-style operations. Ejecutar
' and EjecutarConAutentificación send a class name, a method name and a parameter array and return
' one untyped result, while ping and FechaYHora send nothing and return a String. Each operation
' can be called three ways, all packing the arguments into the same positional Object array: a
' blocking call through Invoke, a Begin/End pair through BeginInvoke and EndInvoke, or an Async
' method through InvokeAsync that later raises a Completed event. The Async path caches a
' per-operation callback that wraps the base InvokeCompletedEventArgs in the operation's own args
' class.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ServiciowebTortafen
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceTortafenSoap", [Namespace]:="http://servicios.example/")>  _
    Partial Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Service is the SOAP client for the ServiceTortafenSoap binding. Each field here holds
        ''' one operation's async completion callback and stays Nothing until the first matching
        ''' Async call.
        ''' </summary>
        Private EjecutarOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EjecutarConAutentificaciónOperationCompleted As System.Threading.SendOrPostCallback
        
        Private pingOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FechaYHoraOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' The constructor sets no Url, so callers assign one before the first request.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Only the Async methods lead to this event, and the blocking and Begin/End forms never
        ''' raise it. VB backs the event with a hidden EjecutarCompletedEvent field, which
        ''' OnEjecutarOperationCompleted tests for Nothing.
        ''' </summary>
        Public Event EjecutarCompleted As EjecutarCompletedEventHandler
        
        Public Event EjecutarConAutentificaciónCompleted As EjecutarConAutentificaciónCompletedEventHandler
        
        Public Event pingCompleted As pingCompletedEventHandler
        
        Public Event FechaYHoraCompleted As FechaYHoraCompletedEventHandler
        
        ''' <summary>
        ''' RPC-style call that names a server class and method and passes vParams. The single
        ''' vResult element comes back as Object, so callers cast it to what the named method
        ''' returns. With IsNullable, Nothing values travel as nil elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://servicios.example/Ejecutar", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/")>  _
        Public Function Ejecutar(ByVal sNombreClase As String, ByVal sNombreMetodo As String, <System.Xml.Serialization.XmlElementAttribute("vParams", IsNullable:=true)> ByVal vParams() As Object) As <System.Xml.Serialization.XmlElementAttribute("vResult", IsNullable:=true)> Object
            ' Invoke maps arguments by position, so this array must follow the method's parameter
            ' order.
            Dim results() As Object = Me.Invoke("Ejecutar", New Object() {sNombreClase, sNombreMetodo, vParams})
            ' results holds the response values in order, so index 0 is the vResult element. A nil
            ' element comes back as Nothing, and CType to Object performs no conversion.
            Return CType(results(0),Object)
        End Function
        
        ''' <summary>
        ''' BeginEjecutar returns at once, and the AsyncCallback runs when the reply arrives.
        ''' EndEjecutar must then be called with the same IAsyncResult to collect the result.
        ''' </summary>
        Public Function BeginEjecutar(ByVal sNombreClase As String, ByVal sNombreMetodo As String, ByVal vParams() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Ejecutar", New Object() {sNombreClase, sNombreMetodo, vParams}, callback, asyncState)
        End Function
        
        Public Function EndEjecutar(ByVal asyncResult As System.IAsyncResult) As Object
            ' A SOAP fault or transport failure of the call surfaces here as an exception thrown
            ' by EndInvoke, not at BeginEjecutar.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function
        
        ''' <summary>
        ''' This overload passes Nothing as userState, so e.UserState is Nothing in the completed
        ''' event and the caller has no token of its own to pass to CancelAsync.
        ''' </summary>
        Public Overloads Sub EjecutarAsync(ByVal sNombreClase As String, ByVal sNombreMetodo As String, ByVal vParams() As Object)
            Me.EjecutarAsync(sNombreClase, sNombreMetodo, vParams, Nothing)
        End Sub
        
        ''' <summary>
        ''' InvokeAsync returns at once, so the result reaches the caller only through
        ''' EjecutarCompleted. The argument array here must match the order used by Ejecutar.
        ''' </summary>
        Public Overloads Sub EjecutarAsync(ByVal sNombreClase As String, ByVal sNombreMetodo As String, ByVal vParams() As Object, ByVal userState As Object)
            If (Me.EjecutarOperationCompleted Is Nothing) Then
                Me.EjecutarOperationCompleted = AddressOf Me.OnEjecutarOperationCompleted
            End If
            Me.InvokeAsync("Ejecutar", New Object() {sNombreClase, sNombreMetodo, vParams}, Me.EjecutarOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The event is raised only when a handler is attached. Otherwise the result, including any
        ''' error, is dropped.
        ''' </summary>
        Private Sub OnEjecutarOperationCompleted(ByVal arg As Object)
            If (Not (Me.EjecutarCompletedEvent) Is Nothing) Then
                ' SendOrPostCallback types its argument as Object, but InvokeAsync hands this
                ' callback an InvokeCompletedEventArgs, so the cast holds.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event runs on the context captured when the call started, so in Windows
                ' Forms a call started on the UI thread completes on that thread.
                RaiseEvent EjecutarCompleted(Me, New EjecutarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same dispatch as Ejecutar, with the Auth object sent as the first parameter.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://servicios.example/EjecutarConAutentificación", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/")>  _
        Public Function EjecutarConAutentificación(ByVal AuthTortafen As Auth, ByVal sNombreClase As String, ByVal sNombreMetodo As String, <System.Xml.Serialization.XmlElementAttribute("vParams", IsNullable:=true)> ByVal vParams() As Object) As <System.Xml.Serialization.XmlElementAttribute("vResult", IsNullable:=true)> Object
            ' AuthTortafen is an ordinary parameter, not a SOAP header, so it is serialized into
            ' the request body at position 0, ahead of the class and method names.
            Dim results() As Object = Me.Invoke("EjecutarConAutentificación", New Object() {AuthTortafen, sNombreClase, sNombreMetodo, vParams})
            Return CType(results(0),Object)
        End Function
        
        Public Function BeginEjecutarConAutentificación(ByVal AuthTortafen As Auth, ByVal sNombreClase As String, ByVal sNombreMetodo As String, ByVal vParams() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("EjecutarConAutentificación", New Object() {AuthTortafen, sNombreClase, sNombreMetodo, vParams}, callback, asyncState)
        End Function
        
        Public Function EndEjecutarConAutentificación(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function
        
        Public Overloads Sub EjecutarConAutentificaciónAsync(ByVal AuthTortafen As Auth, ByVal sNombreClase As String, ByVal sNombreMetodo As String, ByVal vParams() As Object)
            Me.EjecutarConAutentificaciónAsync(AuthTortafen, sNombreClase, sNombreMetodo, vParams, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState identifies this call in EjecutarConAutentificaciónCompleted and in
        ''' CancelAsync. Giving each concurrent call a distinct object keeps their completions
        ''' apart.
        ''' </summary>
        Public Overloads Sub EjecutarConAutentificaciónAsync(ByVal AuthTortafen As Auth, ByVal sNombreClase As String, ByVal sNombreMetodo As String, ByVal vParams() As Object, ByVal userState As Object)
            If (Me.EjecutarConAutentificaciónOperationCompleted Is Nothing) Then
                Me.EjecutarConAutentificaciónOperationCompleted = AddressOf Me.OnEjecutarConAutentificaciónOperationCompleted
            End If
            Me.InvokeAsync("EjecutarConAutentificación", New Object() {AuthTortafen, sNombreClase, sNombreMetodo, vParams}, Me.EjecutarConAutentificaciónOperationCompleted, userState)
        End Sub
        
        Private Sub OnEjecutarConAutentificaciónOperationCompleted(ByVal arg As Object)
            If (Not (Me.EjecutarConAutentificaciónCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error, Cancelled and UserState pass through unchanged from the base args. The
                ' new args object is built only after the handler check, so nothing is allocated
                ' when no one listens.
                RaiseEvent EjecutarConAutentificaciónCompleted(Me, New EjecutarConAutentificaciónCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://servicios.example/ping", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/")>  _
        Public Function ping() As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> String
            ' ping takes no parameters, so an empty array is passed rather than Nothing.
            Dim results() As Object = Me.Invoke("ping", New Object(-1) {})
            ' The response element is read as a String, and a nil element gives Nothing, so
            ' callers comparing the reply must allow for that case.
            Return CType(results(0),String)
        End Function
        
        Public Function Beginping(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' New Object(-1) {} has upper bound -1, which in VB means zero elements, so the
            ' request carries an empty argument list.
            Return Me.BeginInvoke("ping", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function Endping(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub pingAsync()
            Me.pingAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Like the other Async methods, this fills its callback field on the first call and reuses
        ''' it afterwards. The empty argument array is still rebuilt on every call.
        ''' </summary>
        Public Overloads Sub pingAsync(ByVal userState As Object)
            If (Me.pingOperationCompleted Is Nothing) Then
                Me.pingOperationCompleted = AddressOf Me.OnpingOperationCompleted
            End If
            Me.InvokeAsync("ping", New Object(-1) {}, Me.pingOperationCompleted, userState)
        End Sub
        
        Private Sub OnpingOperationCompleted(ByVal arg As Object)
            If (Not (Me.pingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent pingCompleted(Me, New pingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The reply is returned as the raw String from the return element; any parsing is left to
        ''' the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://servicios.example/FechaYHora", RequestNamespace:="http://servicios.example/", ResponseNamespace:="http://servicios.example/")>  _
        Public Function FechaYHora() As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> String
            Dim results() As Object = Me.Invoke("FechaYHora", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginFechaYHora(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FechaYHora", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Any failure of the call is rethrown here by EndInvoke, so callers wrap EndFechaYHora
        ''' rather than BeginFechaYHora in error handling.
        ''' </summary>
        Public Function EndFechaYHora(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub FechaYHoraAsync()
            Me.FechaYHoraAsync(Nothing)
        End Sub
        
        Public Overloads Sub FechaYHoraAsync(ByVal userState As Object)
            If (Me.FechaYHoraOperationCompleted Is Nothing) Then
                Me.FechaYHoraOperationCompleted = AddressOf Me.OnFechaYHoraOperationCompleted
            End If
            ' FechaYHora sends no parameters, so from one call to the next only userState differs.
            Me.InvokeAsync("FechaYHora", New Object(-1) {}, Me.FechaYHoraOperationCompleted, userState)
        End Sub
        
        Private Sub OnFechaYHoraOperationCompleted(ByVal arg As Object)
            If (Not (Me.FechaYHoraCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' e carries the raw reply String from Results together with Error and Cancelled,
                ' so a handler checks Error before using the reply.
                RaiseEvent FechaYHoraCompleted(Me, New FechaYHoraCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows makes the base CancelAsync public. It cancels the pending call that was started
        ''' with the same userState.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Only calls started through the Async methods are tracked by userState, so the
            ' blocking and Begin/End forms cannot be stopped this way. A cancelled call still ends
            ' in its Completed event, with Cancelled set to True.
            MyBase.CancelAsync(userState)
        End Sub
    End Class
    
    ''' <summary>
    ''' Handler types for the Service events above. They are distinct from the like-named types in
    ''' the MejoraServiciowebTortafen namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub EjecutarCompletedEventHandler(ByVal sender As Object, ByVal e As EjecutarCompletedEventArgs)
    
    ''' <summary>
    ''' The accented name differs from EjecutarConAutentificacionCompletedEventHandler in
    ''' MejoraServiciowebTortafen, so the two are separate types despite looking alike.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub EjecutarConAutentificaciónCompletedEventHandler(ByVal sender As Object, ByVal e As EjecutarConAutentificaciónCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub pingCompletedEventHandler(ByVal sender As Object, ByVal e As pingCompletedEventArgs)
    
    ''' <summary>
    ''' Each delegate's e type is the class its On...OperationCompleted method constructs, so a
    ''' handler must declare exactly that type to match.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub FechaYHoraCompletedEventHandler(ByVal sender As Object, ByVal e As FechaYHoraCompletedEventArgs)
    
End Namespace
