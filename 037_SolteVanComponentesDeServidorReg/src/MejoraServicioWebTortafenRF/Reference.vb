' Wraps a SOAP endpoint as a client proxy built on SoapHttpClientProtocol, exposing four remote
' operations: SincroFechaHora, EjecutarConAutentificacion, Ejecutar and InformacionTORTAFEN. Each
' call packs its arguments into an Object array in the order the operation declares, hands it to
' Invoke, BeginInvoke or InvokeAsync, and unpacks slot 0 as the return value, with a later slot
' holding a ByRef output. The event-based Async calls send completion through a private callback
' that wraps the raw InvokeCompletedEventArgs in an operation-specific args class, whose Result
' rethrows failures. The Url and UseDefaultCredentials shadows share one flag, so credentials
' switched on automatically for a local endpoint are switched off again when the URL moves
' elsewhere.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace MejoraServicioWebTortafenRF
    
    ''' <summary>
    ''' The SOAP messages are built from this binding attribute and from each operation's
    ''' SoapDocumentMethod attribute, so changing a namespace or action string changes what is sent
    ''' on the wire.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="MejoraServicioWebTortafenSoap", [Namespace]:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen")> _
    Public Class MejoraServicioWebTortafen
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Completion callbacks for the event-based calls, one per operation; each is created on
        ''' the first Async call of its operation and reused for every later call.
        ''' </summary>
        Private SincroFechaHoraOperationCompleted As System.Threading.SendOrPostCallback

        Private EjecutarConAutentificacionOperationCompleted As System.Threading.SendOrPostCallback

        Private EjecutarOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Set to True when the caller assigns UseDefaultCredentials or when the constructor finds
        ''' a non-local URL. While it is False, the Url setter may clear default credentials that
        ''' were turned on only because the endpoint was local.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        Public Sub New()
            MyBase.New()
            ' The endpoint comes from the application settings entry, so pointing the proxy at
            ' another server is a configuration change.
            Me.Url = My.MySettings.Default.SolteVan_ComponentesDeServidor_RegistroDocumental_MejoraServicioWebTortafenRF_MejoraServicioWebTortafen
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Going through the public setter turns default credentials on but also sets the
                ' explicit flag to True; the next line puts it back to False so a later Url change
                ' can undo this automatic choice. Swapping the two lines would leave the flag
                ' True, and credentials would stay on after a move to a remote host.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A remote endpoint counts as an explicit choice, so the Url setter will never
                ' clear credentials for this instance afterwards.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Clears default credentials only when all three conditions hold: the current URL
                ' is local, the caller never chose credentials, and the new URL is not local.
                ' Example: moving from localhost on port 8080 to another host switches them off.
                ' Moving from localhost port 8080 to localhost port 9090 keeps them on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes to MyBase so that the explicit flag stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property

        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment, even one that repeats the current value, marks the choice as
                ' explicit. After that, the Url setter no longer touches credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' Each event is raised when the matching Async call finishes. A call made while no handler
        ''' is attached finishes without notifying anyone.
        ''' </summary>
        Public Event SincroFechaHoraCompleted As SincroFechaHoraCompletedEventHandler

        Public Event EjecutarConAutentificacionCompleted As EjecutarConAutentificacionCompletedEventHandler

        Public Event EjecutarCompleted As EjecutarCompletedEventHandler

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/SincroFechaHora", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function SincroFechaHora() As <System.Xml.Serialization.XmlElementAttribute("SincroFechaHoraResult")> Object
            ' New Object(-1) {} is an array with no elements, because the operation takes no
            ' parameters. results(0) is the deserialized return value, typed Object, so the caller
            ' must cast it.
            Dim results() As Object = Me.Invoke("SincroFechaHora", New Object(-1) {})
            Return CType(results(0),Object)
        End Function

        ''' <summary>
        ''' In the Begin/End pattern, the IAsyncResult returned here must go to EndSincroFechaHora,
        ''' which yields the value or throws the exception the call produced.
        ''' </summary>
        Public Function BeginSincroFechaHora(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SincroFechaHora", New Object(-1) {}, callback, asyncState)
        End Function

        Public Function EndSincroFechaHora(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function

        Public Overloads Sub SincroFechaHoraAsync()
            ' Passes Nothing as userState, so the completed event's arguments carry no caller
            ' state.
            Me.SincroFechaHoraAsync(Nothing)
        End Sub

        Public Overloads Sub SincroFechaHoraAsync(ByVal userState As Object)
            ' The callback delegate is built only once and kept in the field for later calls.
            If (Me.SincroFechaHoraOperationCompleted Is Nothing) Then
                Me.SincroFechaHoraOperationCompleted = AddressOf Me.OnSincroFechaHoraOperationCompleted
            End If
            ' InvokeAsync returns at once and later runs the callback with an
            ' InvokeCompletedEventArgs, on the synchronization context current when the call
            ' began.
            Me.InvokeAsync("SincroFechaHora", New Object(-1) {}, Me.SincroFechaHoraOperationCompleted, userState)
        End Sub

        Private Sub OnSincroFechaHoraOperationCompleted(ByVal arg As Object)
            ' Tests the event's hidden backing field. With no subscriber, the result and any error
            ' are dropped silently.
            If (Not (Me.SincroFechaHoraCompletedEvent) Is Nothing) Then
                ' The argument arrives as Object because SendOrPostCallback takes Object. Its
                ' Results, Error, Cancelled and UserState are copied into the typed args.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SincroFechaHoraCompleted(Me, New SincroFechaHoraCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/EjecutarConAutentific" & _
            "acion", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function EjecutarConAutentificacion(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object) As <System.Xml.Serialization.XmlElementAttribute("EjecutarConAutentificacionResult")> Object
            ' Sends NumSerieToken and FirmaDeNumSerieToken ahead of the same five arguments
            ' Ejecutar sends. The array order must follow the operation's parameter order, and
            ' each element of Parametros must be of a type the XML serializer can write into an
            ' Object slot.
            Dim results() As Object = Me.Invoke("EjecutarConAutentificacion", New Object() {NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros})
            Return CType(results(0),Object)
        End Function

        Public Function BeginEjecutarConAutentificacion(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("EjecutarConAutentificacion", New Object() {NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros}, callback, asyncState)
        End Function

        Public Function EndEjecutarConAutentificacion(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Any exception from the remote call surfaces here, not in
            ' BeginEjecutarConAutentificacion.
            Return CType(results(0),Object)
        End Function

        Public Overloads Sub EjecutarConAutentificacionAsync(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object)
            Me.EjecutarConAutentificacionAsync(NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros, Nothing)
        End Sub

        Public Overloads Sub EjecutarConAutentificacionAsync(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal userState As Object)
            If (Me.EjecutarConAutentificacionOperationCompleted Is Nothing) Then
                Me.EjecutarConAutentificacionOperationCompleted = AddressOf Me.OnEjecutarConAutentificacionOperationCompleted
            End If
            ' The argument array is built exactly as in the synchronous call; only the completion
            ' path differs.
            Me.InvokeAsync("EjecutarConAutentificacion", New Object() {NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros}, Me.EjecutarConAutentificacionOperationCompleted, userState)
        End Sub

        Private Sub OnEjecutarConAutentificacionOperationCompleted(ByVal arg As Object)
            If (Not (Me.EjecutarConAutentificacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' EjecutarConAutentificacionCompletedEventArgs holds the whole results array. Its
                ' Result property exposes slot 0.
                RaiseEvent EjecutarConAutentificacionCompleted(Me, New EjecutarConAutentificacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/Ejecutar", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Ejecutar(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object) As <System.Xml.Serialization.XmlElementAttribute("EjecutarResult")> Object
            ' Has the same call shape as EjecutarConAutentificacion without the token pair.
            ' iNumPagina and iTamPagina are sent as given, with no range check here.
            Dim results() As Object = Me.Invoke("Ejecutar", New Object() {Clase, Metodo, iNumPagina, iTamPagina, Parametros})
            Return CType(results(0),Object)
        End Function

        Public Function BeginEjecutar(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Ejecutar", New Object() {Clase, Metodo, iNumPagina, iTamPagina, Parametros}, callback, asyncState)
        End Function

        Public Function EndEjecutar(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function

        Public Overloads Sub EjecutarAsync(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object)
            Me.EjecutarAsync(Clase, Metodo, iNumPagina, iTamPagina, Parametros, Nothing)
        End Sub

        Public Overloads Sub EjecutarAsync(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal userState As Object)
            If (Me.EjecutarOperationCompleted Is Nothing) Then
                Me.EjecutarOperationCompleted = AddressOf Me.OnEjecutarOperationCompleted
            End If
            ' Runs without a callback to the caller; the outcome arrives only through the
            ' EjecutarCompleted event.
            Me.InvokeAsync("Ejecutar", New Object() {Clase, Metodo, iNumPagina, iTamPagina, Parametros}, Me.EjecutarOperationCompleted, userState)
        End Sub

        Private Sub OnEjecutarOperationCompleted(ByVal arg As Object)
            If (Not (Me.EjecutarCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EjecutarCompleted(Me, New EjecutarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/InformacionTORTAFEN", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function InformacionTORTAFEN(ByVal sXmlRequest As String, ByRef sXmlResponse As String) As <System.Xml.Serialization.XmlElementAttribute("InformacionTORTAFENResult")> Object
            ' sXmlResponse travels both ways: its incoming value is sent with the request, and
            ' results(1) then overwrites it with the value returned in the response. results(0) is
            ' the return value.
            Dim results() As Object = Me.Invoke("InformacionTORTAFEN", New Object() {sXmlRequest, sXmlResponse})
            sXmlResponse = CType(results(1),String)
            Return CType(results(0),Object)
        End Function

        Public Function BeginInformacionTORTAFEN(ByVal sXmlRequest As String, ByVal sXmlResponse As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Here the response string goes by value; the returned one is read only in
            ' EndInformacionTORTAFEN.
            Return Me.BeginInvoke("InformacionTORTAFEN", New Object() {sXmlRequest, sXmlResponse}, callback, asyncState)
        End Function

        Public Function EndInformacionTORTAFEN(ByVal asyncResult As System.IAsyncResult, ByRef sXmlResponse As String) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Unpacks the slots as the synchronous call does: slot 1 for the response string and
            ' slot 0 for the return value.
            sXmlResponse = CType(results(1),String)
            Return CType(results(0),Object)
        End Function

        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels a pending Async call started with this same userState object. Its completed
            ' event, if handled, then reports Cancelled, and reading Result throws.
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Treats a URL as local only when its host is localhost, compared ignoring case, and its
        ''' port is 1024 or above. Example: localhost on port 8080 gives True; localhost on the
        ''' default HTTP port 80 gives False, as does any other host.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' New Uri throws UriFormatException for a relative or malformed string. In the Url
            ' setter, the new value reaches this check only when the short-circuited conditions
            ' before it held.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    ''' <summary>
    ''' Carries the raw results array of a finished SincroFechaHora call, with the error, cancel
    ''' flag and user state kept by AsyncCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class SincroFechaHoraCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Declared Friend, so only code in this assembly builds it. The array is stored as given.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object
            Get
                ' RaiseExceptionIfNecessary throws InvalidOperationException when the call was
                ' cancelled, and TargetInvocationException wrapping Error when it failed. So
                ' Result can be read only after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Has the same shape as SincroFechaHoraCompletedEventArgs, for EjecutarConAutentificacion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class EjecutarConAutentificacionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Has the same shape again, for Ejecutar. Result rethrows a failure before reading slot 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class EjecutarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class

End Namespace
