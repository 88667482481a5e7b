' Wraps four SOAP operations of a remote web service (ping, FechaYHora, Ejecutar and
' EjecutarConAutentificación) in a client class built on SoapHttpClientProtocol. Each operation
' can be called three ways: blocking, as a Begin/End pair, or through an Async method that raises
' an event. Blocking and Begin/End calls pass the operation name and an argument array to the base
' Invoke, BeginInvoke or EndInvoke, then cast element 0 of the returned array to the declared
' type. Async calls finish through a per-operation SendOrPostCallback, which wraps the base
' completion data in a typed event-args class and raises the matching Completed event. The
' constructor and the shadowed Url and UseDefaultCredentials properties share one flag that
' decides whether leaving a localhost endpoint should switch default credentials back off.
Option Strict Off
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
     System.Web.Services.WebServiceBindingAttribute(Name:="ServicioWebTortafenSoap", [Namespace]:="http://tempuri.org/SolteVan.Web/ServicioWebTortafen"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Object()))>  _
    Public Class ServicioWebTortafen
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion delegate for pingAsync, created on first use and then reused, so every later
        ''' call passes the same delegate instance to InvokeAsync.
        ''' </summary>
        Private pingOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Cached completion delegate for FechaYHoraAsync, created lazily like the one above.
        ''' </summary>
        Private FechaYHoraOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Cached completion delegate for EjecutarAsync, created lazily like the one above.
        ''' </summary>
        Private EjecutarOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Cached completion delegate for EjecutarConAutentificaciónAsync, created lazily like the
        ''' one above.
        ''' </summary>
        Private EjecutarConAutentificaciónOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on automatically for a localhost
        ''' endpoint; in that state the Url setter may turn them off again when the endpoint moves
        ''' elsewhere.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url runs the shadowed setter below, which looks at the base Url
            ' before it is replaced.
            Me.Url = Global.SolteVan.TorneRa.My.MySettings.Default.SolteVan_TorneRa_ServiciowebTortafen_ServicioWebTortafen
            ' For a localhost endpoint on port 1024 or higher, default credentials are enabled,
            ' but the flag stays false to mark the choice as automatic, so a later move to another
            ' host can undo it.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint the flag is set true, so later Url changes never touch
                ' UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so credential handling follows endpoint changes; a call made
        ''' through a base-class reference skips this setter.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are cleared only when all three conditions hold: the current
                ' Url is local, the credentials were set automatically, and the new value is not
                ' local. Example: moving from localhost on port 8080 to another host clears them,
                ' while moving to localhost on port 9090 keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base Url is updated after the check because the check needs the old value.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed so that any explicit assignment, true or false, sets the flag and stops the Url
        ''' setter from overriding the caller's choice.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event pingCompleted As pingCompletedEventHandler
        
        '''<remarks/>
        Public Event FechaYHoraCompleted As FechaYHoraCompletedEventHandler
        
        '''<remarks/>
        Public Event EjecutarCompleted As EjecutarCompletedEventHandler
        
        '''<remarks/>
        Public Event EjecutarConAutentificaciónCompleted As EjecutarConAutentificaciónCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web/ServicioWebTortafen/Ping", RequestElementName:="Ping", RequestNamespace:="http://tempuri.org/SolteVan.Web/ServicioWebTortafen", ResponseElementName:="PingResponse", ResponseNamespace:="http://tempuri.org/SolteVan.Web/ServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ping() As <System.Xml.Serialization.XmlElementAttribute("PingResult")> Boolean
            ' New Object(-1) {} is an empty array, since Ping takes no arguments; the single
            ' PingResult value comes back in element 0 and is unboxed to Boolean.
            Dim results() As Object = Me.Invoke("ping", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Function Beginping(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the same request without blocking; the result must be collected with Endping
            ' using the returned IAsyncResult.
            Return Me.BeginInvoke("ping", New Object(-1) {}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function Endping(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' Waits for the call started by Beginping to finish; a SOAP fault or transport error
            ' is thrown here by EndInvoke rather than in Beginping.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub pingAsync()
            ' Passes Nothing as the user state, so the completion event cannot tell this call
            ' apart from other calls that also used no state.
            Me.pingAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub pingAsync(ByVal userState As Object)
            ' The delegate is created once and reused by all later calls.
            If (Me.pingOperationCompleted Is Nothing) Then
                Me.pingOperationCompleted = AddressOf Me.OnpingOperationCompleted
            End If
            ' When the call ends, the base class invokes OnpingOperationCompleted with an
            ' InvokeCompletedEventArgs.
            Me.InvokeAsync("ping", New Object(-1) {}, Me.pingOperationCompleted, userState)
        End Sub
        
        Private Sub OnpingOperationCompleted(ByVal arg As Object)
            ' pingCompletedEvent is the backing field VB creates for the pingCompleted event; it
            ' is Nothing when no handler is attached, in which case no event args are built.
            If (Not (Me.pingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error, Cancelled and UserState are copied unchanged; reading Result on the new
                ' args throws if the call failed or was cancelled.
                RaiseEvent pingCompleted(Me, New pingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web/ServicioWebTortafen/FechaYHora", RequestNamespace:="http://tempuri.org/SolteVan.Web/ServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web/ServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FechaYHora() As Date
            ' The service's date-time value arrives in element 0 and is unboxed to Date; a missing
            ' or non-date value makes CType throw.
            Dim results() As Object = Me.Invoke("FechaYHora", New Object(-1) {})
            Return CType(results(0),Date)
        End Function
        
        '''<remarks/>
        Public Function BeginFechaYHora(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Paired with EndFechaYHora, which returns the Date once the call finishes.
            Return Me.BeginInvoke("FechaYHora", New Object(-1) {}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndFechaYHora(ByVal asyncResult As System.IAsyncResult) As Date
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Date)
        End Function
        
        '''<remarks/>
        Public Overloads Sub FechaYHoraAsync()
            Me.FechaYHoraAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub FechaYHoraAsync(ByVal userState As Object)
            ' The delegate is created once and reused, as in pingAsync.
            If (Me.FechaYHoraOperationCompleted Is Nothing) Then
                Me.FechaYHoraOperationCompleted = AddressOf Me.OnFechaYHoraOperationCompleted
            End If
            Me.InvokeAsync("FechaYHora", New Object(-1) {}, Me.FechaYHoraOperationCompleted, userState)
        End Sub
        
        Private Sub OnFechaYHoraOperationCompleted(ByVal arg As Object)
            ' Events are raised only when at least one handler is attached to FechaYHoraCompleted.
            If (Not (Me.FechaYHoraCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FechaYHoraCompleted(Me, New FechaYHoraCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web/ServicioWebTortafen/Ejecutar", RequestNamespace:="http://tempuri.org/SolteVan.Web/ServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web/ServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Ejecutar(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object) As Object
            ' The argument array must follow the service's parameter order (Clase, Metodo, page
            ' number, page size, Parametros), because Invoke matches values to message parts by
            ' position. The result is returned as an untyped Object, so the caller must cast it to
            ' whatever the remote method produced.
            Dim results() As Object = Me.Invoke("Ejecutar", New Object() {Clase, Metodo, iNumPagina, iTamPagina, Parametros})
            Return results(0)
        End Function
        
        '''<remarks/>
        Public Function BeginEjecutar(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Sends the same five arguments, in the same order, as Ejecutar.
            Return Me.BeginInvoke("Ejecutar", New Object() {Clase, Metodo, iNumPagina, iTamPagina, Parametros}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndEjecutar(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Returns element 0 uncast, exactly like the blocking Ejecutar.
            Return results(0)
        End Function
        
        '''<remarks/>
        Public Overloads Sub EjecutarAsync(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object)
            Me.EjecutarAsync(Clase, Metodo, iNumPagina, iTamPagina, Parametros, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub EjecutarAsync(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal userState As Object)
            ' The delegate is created once and reused, as in pingAsync.
            If (Me.EjecutarOperationCompleted Is Nothing) Then
                Me.EjecutarOperationCompleted = AddressOf Me.OnEjecutarOperationCompleted
            End If
            ' The argument order must match Ejecutar so the server receives identical requests
            ' from both calling styles.
            Me.InvokeAsync("Ejecutar", New Object() {Clase, Metodo, iNumPagina, iTamPagina, Parametros}, Me.EjecutarOperationCompleted, userState)
        End Sub
        
        Private Sub OnEjecutarOperationCompleted(ByVal arg As Object)
            ' Events are raised only when a handler is attached to EjecutarCompleted.
            If (Not (Me.EjecutarCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EjecutarCompleted(Me, New EjecutarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web/ServicioWebTortafen/EjecutarConAutentificación", RequestNamespace:="http://tempuri.org/SolteVan.Web/ServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web/ServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EjecutarConAutentificación(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object) As Object
            ' Same as Ejecutar, with the token number and its signature prepended; these seven
            ' positions must match the service's parameter order.
            Dim results() As Object = Me.Invoke("EjecutarConAutentificación", New Object() {NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros})
            Return results(0)
        End Function
        
        '''<remarks/>
        Public Function BeginEjecutarConAutentificación(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Sends the same seven-element argument array as the blocking call.
            Return Me.BeginInvoke("EjecutarConAutentificación", New Object() {NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndEjecutarConAutentificación(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return results(0)
        End Function
        
        '''<remarks/>
        Public Overloads Sub EjecutarConAutentificaciónAsync(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object)
            Me.EjecutarConAutentificaciónAsync(NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub EjecutarConAutentificaciónAsync(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal userState As Object)
            ' The delegate is created once and reused, as in pingAsync.
            If (Me.EjecutarConAutentificaciónOperationCompleted Is Nothing) Then
                Me.EjecutarConAutentificaciónOperationCompleted = AddressOf Me.OnEjecutarConAutentificaciónOperationCompleted
            End If
            Me.InvokeAsync("EjecutarConAutentificación", New Object() {NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros}, Me.EjecutarConAutentificaciónOperationCompleted, userState)
        End Sub
        
        Private Sub OnEjecutarConAutentificaciónOperationCompleted(ByVal arg As Object)
            ' Events are raised only when a handler is attached to
            ' EjecutarConAutentificaciónCompleted.
            If (Not (Me.EjecutarConAutentificaciónCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EjecutarConAutentificaciónCompleted(Me, New EjecutarConAutentificaciónCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending Async call that was started with this same userState object;
            ' calls started with Nothing as state share that key.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing, or the String.Empty instance, returns false before any parsing is
            ' attempted.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed string makes the Uri constructor throw UriFormatException
            ' here instead of returning false.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class pingCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw response array from the base class; element 0 is the operation's return
        ''' value.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' RaiseExceptionIfNecessary throws when the call was cancelled or ended with an
                ' error, so handlers should check Error or Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                ' Unboxes the PingResult value from element 0.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class FechaYHoraCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Keeps the response array for the Result property below.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Date
            Get
                ' Throws on a failed or cancelled call before element 0 is read.
                Me.RaiseExceptionIfNecessary
                ' Unboxes the service's date-time value to Date.
                Return CType(Me.results(0),Date)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EjecutarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                ' Throws on a failed or cancelled call before element 0 is read.
                Me.RaiseExceptionIfNecessary
                ' The CType to Object changes nothing; the value is passed through untyped, as
                ' Ejecutar does.
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EjecutarConAutentificaciónCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Object
            Get
                ' Throws on a failed or cancelled call before element 0 is read.
                Me.RaiseExceptionIfNecessary
                ' The value is returned untyped, matching EjecutarConAutentificación.
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
End Namespace
