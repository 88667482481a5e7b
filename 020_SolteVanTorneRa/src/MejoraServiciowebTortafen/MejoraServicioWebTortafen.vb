' Wraps a set of remote SOAP operations behind one client class, leaving serialization and the
' HTTP exchange to the SoapHttpClientProtocol base. Each public method packs its arguments into an
' Object array in wire order and passes that array, with the operation name, to Invoke,
' BeginInvoke or InvokeAsync. It then unpacks the returned array, reading the reply value from
' index 0 and any ByRef values from index 1 onward. The constructor takes the endpoint from
' application settings, and the shadowed Url and UseDefaultCredentials properties share a private
' flag that decides whether leaving a localhost endpoint switches default credentials off.
' Event-based calls use one lazily created SendOrPostCallback per operation, which wraps the base
' InvokeCompletedEventArgs in the operation's own args and raises its Completed event.
Namespace MejoraServiciowebTortafen
    
    ''' <summary>
    ''' SOAP client for the MejoraServicioWebTortafen service. Each operation comes in three forms:
    ''' a blocking call, a Begin/End pair on IAsyncResult, and an Async method that reports through
    ''' a Completed event. The blocking and End forms throw on SOAP faults and transport errors,
    ''' while the Async form puts them in the event args Error property. DesignerCategory "code"
    ''' keeps the designer from opening this class, and DebuggerStepThrough makes the debugger step
    ''' over its members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MejoraServicioWebTortafenSoap", [Namespace]:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen")>  _
    Public Class MejoraServicioWebTortafen
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Cached completion delegate for SincroFechaHoraAsync. It stays Nothing until the first
        ''' Async call of that operation, is then assigned once, and is reused by every later call
        ''' on this instance. Each OperationCompleted field below follows the same rule for its own
        ''' operation.
        ''' </summary>
        Private SincroFechaHoraOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EjecutarConAutentificacionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EjecutarOperationCompleted As System.Threading.SendOrPostCallback
        
        Private InformacionTORTAFENOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDatosCatastroOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetInfoExpedienteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetInfoDocumentoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetColegiadoFromNifOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Each BELLAREX variant has a field and event of its own, separate from its plain
        ''' counterpart, so a handler attached to one never fires for the other.
        ''' </summary>
        Private IniciarCFOTramitePorOtrosColegiosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IniciarCFOTramitePorOtrosColegiosBELLAREXOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AsociarArchivoCFOTramiteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DenegarDiligenciaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AprobarDiligenciaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AprobarDiligenciaBELLAREXOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DenegarDiligenciaBELLAREXOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegates for operations that return byte arrays; the bytes reach the handler
        ''' inside the Results array that the base class hands over.
        ''' </summary>
        Private GetBytesArchivoCFOOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetBytesCompendioCFOOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetHistoricoColegioAparejadoresOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DelegarDiligenciaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ObtenerAvisosArquitectosTecnicosOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ObtenerTextoAvisoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IniciarRenunciasTramiteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Last of the per-operation delegate fields. One field per operation means two different
        ''' operations running at once never share a callback, while repeated calls of one operation
        ''' do.
        ''' </summary>
        Private DameListadoDeDocumentosOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes True once a caller sets credentials through the shadowed UseDefaultCredentials,
        ''' or when the constructor's endpoint is not a localhost one. While it is False, the Url
        ''' setter may clear default credentials on its own. Only the constructor's local branch
        ''' leaves it False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint from the application settings entry and then decides the starting
        ''' credential mode from that URL alone.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The assignment goes through the shadowed Url setter below. That setter changes
            ' credentials only when the previous base URL was already a localhost one, so here it
            ' simply stores the configured value.
            Me.Url = Global.SolteVan.TorneRa.My.MySettings.Default.SolteVan_TorneRa_MejoraServiciowebTortafen_MejoraServicioWebTortafen
            ' A localhost URL on port 1024 or higher, as judged by IsLocalFileSystemWebService,
            ' starts with the process's default credentials switched on.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed UseDefaultCredentials setter, which also sets the
                ' explicit flag to True as a side effect.
                Me.UseDefaultCredentials = true
                ' Must run after the line above, because it undoes that side effect and marks the
                ' credentials as automatic. If the two lines were swapped, the flag would stay
                ' True and the Url setter would never switch default credentials off.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local starting URL counts as an explicit choice. From here on no Url
                ' change touches UseDefaultCredentials, whatever its value.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows rather than overrides, so this logic runs only when the instance is reached
        ''' through this class's type. Code that holds a SoapHttpClientProtocol reference calls the
        ''' base Url directly and bypasses the credential check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are cleared only when all three conditions hold: the current
                ' URL is local, credentials were never set explicitly, and the new URL is not
                ' local. Example: an instance built with a localhost URL on port 8080 has the flag
                ' False, so setting Url to a remote host runs the branch and credentials go off.
                ' Setting Url to localhost on port 9090 instead leaves them as they were.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property, not the shadowed one, so the flag stays False. A
                    ' later move back to a localhost URL does not switch default credentials on
                    ' again, because nothing on that path sets them to True.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base URL is replaced only after the check, because the check must read the
                ' old value through MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed like Url. Any assignment through this class, True or False, counts as an
        ''' explicit choice, after which the Url setter leaves credentials alone.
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
        
        ''' <summary>
        ''' Raised only from OnSincroFechaHoraOperationCompleted, which is wired up solely by
        ''' SincroFechaHoraAsync. The blocking and Begin/End forms never raise this event or any of
        ''' the Completed events below.
        ''' </summary>
        Public Event SincroFechaHoraCompleted As SincroFechaHoraCompletedEventHandler
        
        ''' <summary>
        ''' VB backs each event with a hidden delegate field named after it plus Event, for example
        ''' EjecutarConAutentificacionCompletedEvent. The completion handlers test that field to see
        ''' whether any handler is attached.
        ''' </summary>
        Public Event EjecutarConAutentificacionCompleted As EjecutarConAutentificacionCompletedEventHandler
        
        Public Event EjecutarCompleted As EjecutarCompletedEventHandler
        
        Public Event InformacionTORTAFENCompleted As InformacionTORTAFENCompletedEventHandler
        
        Public Event GetDatosCatastroCompleted As GetDatosCatastroCompletedEventHandler
        
        Public Event GetInfoExpedienteCompleted As GetInfoExpedienteCompletedEventHandler
        
        Public Event GetInfoDocumentoCompleted As GetInfoDocumentoCompletedEventHandler
        
        Public Event GetColegiadoFromNifCompleted As GetColegiadoFromNifCompletedEventHandler
        
        ''' <summary>
        ''' Handlers for this event and the BELLAREX variant below are independent; a call made
        ''' through one Async method raises only its own event.
        ''' </summary>
        Public Event IniciarCFOTramitePorOtrosColegiosCompleted As IniciarCFOTramitePorOtrosColegiosCompletedEventHandler
        
        Public Event IniciarCFOTramitePorOtrosColegiosBELLAREXCompleted As IniciarCFOTramitePorOtrosColegiosBELLAREXCompletedEventHandler
        
        Public Event AsociarArchivoCFOTramiteCompleted As AsociarArchivoCFOTramiteCompletedEventHandler
        
        Public Event DenegarDiligenciaCompleted As DenegarDiligenciaCompletedEventHandler
        
        Public Event AprobarDiligenciaCompleted As AprobarDiligenciaCompletedEventHandler
        
        Public Event AprobarDiligenciaBELLAREXCompleted As AprobarDiligenciaBELLAREXCompletedEventHandler
        
        Public Event DenegarDiligenciaBELLAREXCompleted As DenegarDiligenciaBELLAREXCompletedEventHandler
        
        Public Event GetBytesArchivoCFOCompleted As GetBytesArchivoCFOCompletedEventHandler
        
        Public Event GetBytesCompendioCFOCompleted As GetBytesCompendioCFOCompletedEventHandler
        
        Public Event GetHistoricoColegioAparejadoresCompleted As GetHistoricoColegioAparejadoresCompletedEventHandler
        
        Public Event DelegarDiligenciaCompleted As DelegarDiligenciaCompletedEventHandler
        
        Public Event ObtenerAvisosArquitectosTecnicosCompleted As ObtenerAvisosArquitectosTecnicosCompletedEventHandler
        
        Public Event ObtenerTextoAvisoCompleted As ObtenerTextoAvisoCompletedEventHandler
        
        Public Event IniciarRenunciasTramiteCompleted As IniciarRenunciasTramiteCompletedEventHandler
        
        ''' <summary>
        ''' Last of the Completed events. Like the others, its handler runs on the synchronization
        ''' context that was current when the matching Async method was called.
        ''' </summary>
        Public Event DameListadoDeDocumentosCompleted As DameListadoDeDocumentosCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal, wrapped: the parameters become child elements of a single request
        ''' element named after the operation, under the given request namespace. The action string
        ''' and both namespaces have to match what the service expects, or every call of this
        ''' operation fails.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/SincroFechaHora", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SincroFechaHora() As Object
            ' New Object(-1) {} is an empty array (upper bound -1), so the request wrapper carries
            ' no child elements.
            Dim results() As Object = Me.Invoke("SincroFechaHora", New Object(-1) {})
            ' The return type is Object, so the value is left as the serializer produced it, and
            ' the caller must check its runtime type before using it.
            Return CType(results(0),Object)
        End Function
        
        ''' <summary>
        ''' Returns at once. callback may be Nothing, and asyncState comes back unchanged in the
        ''' AsyncState property of the returned IAsyncResult.
        ''' </summary>
        Public Function BeginSincroFechaHora(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SincroFechaHora", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Expects the IAsyncResult from BeginSincroFechaHora. EndInvoke blocks if the call is
        ''' still running and rethrows any fault at this point.
        ''' </summary>
        Public Function EndSincroFechaHora(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function
        
        ''' <summary>
        ''' Forwards with userState Nothing; use the other overload when several calls must be told
        ''' apart in the event args or one of them must be passed to CancelAsync.
        ''' </summary>
        Public Overloads Sub SincroFechaHoraAsync()
            Me.SincroFechaHoraAsync(Nothing)
        End Sub
        
        Public Overloads Sub SincroFechaHoraAsync(ByVal userState As Object)
            ' The delegate is built on the first Async call and cached, so it is created once per
            ' instance, not once per call.
            If (Me.SincroFechaHoraOperationCompleted Is Nothing) Then
                Me.SincroFechaHoraOperationCompleted = AddressOf Me.OnSincroFechaHoraOperationCompleted
            End If
            ' Returns at once. When the reply or an error arrives, the base class calls the cached
            ' delegate with an InvokeCompletedEventArgs through the synchronization context
            ' captured here, so in a UI application the handler runs on the thread that made the
            ' call.
            Me.InvokeAsync("SincroFechaHora", New Object(-1) {}, Me.SincroFechaHoraOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Adapter between the base class's untyped callback and this operation's typed event.
        ''' </summary>
        Private Sub OnSincroFechaHoraOperationCompleted(ByVal arg As Object)
            ' If no handler is attached the outcome is dropped, including any error, because
            ' nothing here logs or rethrows it.
            If (Not (Me.SincroFechaHoraCompletedEvent) Is Nothing) Then
                ' The cast always holds, since this method is only ever passed to InvokeAsync as
                ' its completion callback, and InvokeAsync supplies InvokeCompletedEventArgs.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results is the raw reply array, passed whole; Error, Cancelled and UserState are
                ' copied across unchanged.
                RaiseEvent SincroFechaHoraCompleted(Me, New SincroFechaHoraCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes seven values in wire order, two of them Integer paging values and the rest
        ''' strings, plus the Parametros array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/EjecutarConAutentificacion", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EjecutarConAutentificacion(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object) As Object
            ' Order is NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina,
            ' Parametros. The first four are all strings, so a swap among them compiles and is
            ' sent under the wrong element names. Parametros is serialized by the runtime type of
            ' each item, and an item whose type the serializer was never told about makes building
            ' the request fail.
            Dim results() As Object = Me.Invoke("EjecutarConAutentificacion", New Object() {NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros})
            ' Only results(0) is read, because the operation has no ByRef parameters.
            Return CType(results(0),Object)
        End Function
        
        Public Function BeginEjecutarConAutentificacion(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Builds the same seven-element array as the blocking form. If the signature changes,
            ' the arrays in the blocking, Begin and Async forms must all change in step.
            Return Me.BeginInvoke("EjecutarConAutentificacion", New Object() {NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns results(0) of the finished call. Passing an IAsyncResult from a different Begin
        ''' method would hand back that operation's reply instead.
        ''' </summary>
        Public Function EndEjecutarConAutentificacion(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function
        
        Public Overloads Sub EjecutarConAutentificacionAsync(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object)
            ' userState Nothing; the completion can still be told apart from other operations,
            ' because each one raises its own event.
            Me.EjecutarConAutentificacionAsync(NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros, Nothing)
        End Sub
        
        Public Overloads Sub EjecutarConAutentificacionAsync(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal userState As Object)
            If (Me.EjecutarConAutentificacionOperationCompleted Is Nothing) Then
                ' Cached on first use, like every OperationCompleted field.
                Me.EjecutarConAutentificacionOperationCompleted = AddressOf Me.OnEjecutarConAutentificacionOperationCompleted
            End If
            ' Sends the same seven values in the same order as the blocking form.
            Me.InvokeAsync("EjecutarConAutentificacion", New Object() {NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros}, Me.EjecutarConAutentificacionOperationCompleted, userState)
        End Sub
        
        Private Sub OnEjecutarConAutentificacionOperationCompleted(ByVal arg As Object)
            ' No handler attached means the reply is discarded.
            If (Not (Me.EjecutarConAutentificacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Wraps the base args in EjecutarConAutentificacionCompletedEventArgs and hands
                ' over the whole Results array.
                RaiseEvent EjecutarConAutentificacionCompleted(Me, New EjecutarConAutentificacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same action and namespace pattern as the other operations, with the operation name as
        ''' the last path segment.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/Ejecutar", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Ejecutar(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object) As Object
            ' Same as EjecutarConAutentificacion without the two leading token strings: Clase,
            ' Metodo, iNumPagina, iTamPagina, Parametros. The paging values are sent exactly as
            ' given, because nothing in this class checks their range.
            Dim results() As Object = Me.Invoke("Ejecutar", New Object() {Clase, Metodo, iNumPagina, iTamPagina, Parametros})
            Return CType(results(0),Object)
        End Function
        
        Public Function BeginEjecutar(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Five-element array, identical in order to the blocking call.
            Return Me.BeginInvoke("Ejecutar", New Object() {Clase, Metodo, iNumPagina, iTamPagina, Parametros}, callback, asyncState)
        End Function
        
        Public Function EndEjecutar(ByVal asyncResult As System.IAsyncResult) As Object
            ' EndInvoke rethrows faults, so a SOAP fault from the service surfaces here rather
            ' than in BeginEjecutar.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function
        
        Public Overloads Sub EjecutarAsync(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object)
            Me.EjecutarAsync(Clase, Metodo, iNumPagina, iTamPagina, Parametros, Nothing)
        End Sub
        
        ''' <summary>
        ''' Three forms share one operation name but keep separate completion paths: Begin/End use
        ''' the callback passed by the caller, while this form uses the cached delegate.
        ''' </summary>
        Public Overloads Sub EjecutarAsync(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal userState As Object)
            If (Me.EjecutarOperationCompleted Is Nothing) Then
                Me.EjecutarOperationCompleted = AddressOf Me.OnEjecutarOperationCompleted
            End If
            ' The array passed here is what gets serialized, so changes a caller makes to
            ' Parametros after this call returns may or may not be sent.
            Me.InvokeAsync("Ejecutar", New Object() {Clase, Metodo, iNumPagina, iTamPagina, Parametros}, Me.EjecutarOperationCompleted, userState)
        End Sub
        
        Private Sub OnEjecutarOperationCompleted(ByVal arg As Object)
            ' Checks EjecutarCompletedEvent, the hidden field behind EjecutarCompleted.
            If (Not (Me.EjecutarCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EjecutarCompleted(Me, New EjecutarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/InformacionTORTAFEN", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InformacionTORTAFEN(ByVal sXmlRequest As String, ByRef sXmlResponse As String) As Object
            ' sXmlResponse is sent with whatever value it has and occupies the second request
            ' slot. The reply value arrives in results(0) and the returned sXmlResponse in
            ' results(1).
            Dim results() As Object = Me.Invoke("InformacionTORTAFEN", New Object() {sXmlRequest, sXmlResponse})
            ' Written back before the return. Example: called with sXmlResponse = Nothing, on
            ' return the variable holds the string the service put in the first out slot, and the
            ' function value is the separate reply element.
            sXmlResponse = CType(results(1),String)
            ' The return type is Object, so, as with SincroFechaHora, the caller must check the
            ' runtime type.
            Return CType(results(0),Object)
        End Function
        
        ''' <summary>
        ''' In the Begin and Async forms the ByRef parameter becomes ByVal, so the given value is
        ''' only sent. The reply copy comes back from EndInformacionTORTAFEN or from the event args.
        ''' </summary>
        Public Function BeginInformacionTORTAFEN(ByVal sXmlRequest As String, ByVal sXmlResponse As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("InformacionTORTAFEN", New Object() {sXmlRequest, sXmlResponse}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Only the End form takes sXmlResponse ByRef, so the caller's variable is filled here and
        ''' not when Begin is called.
        ''' </summary>
        Public Function EndInformacionTORTAFEN(ByVal asyncResult As System.IAsyncResult, ByRef sXmlResponse As String) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same slot as the blocking form: results(1).
            sXmlResponse = CType(results(1),String)
            Return CType(results(0),Object)
        End Function
        
        ''' <summary>
        ''' sXmlResponse is ByVal here. The value is only sent and the caller's variable is never
        ''' updated, so read the returned string from the event args.
        ''' </summary>
        Public Overloads Sub InformacionTORTAFENAsync(ByVal sXmlRequest As String, ByVal sXmlResponse As String)
            Me.InformacionTORTAFENAsync(sXmlRequest, sXmlResponse, Nothing)
        End Sub
        
        Public Overloads Sub InformacionTORTAFENAsync(ByVal sXmlRequest As String, ByVal sXmlResponse As String, ByVal userState As Object)
            If (Me.InformacionTORTAFENOperationCompleted Is Nothing) Then
                Me.InformacionTORTAFENOperationCompleted = AddressOf Me.OnInformacionTORTAFENOperationCompleted
            End If
            ' Request array in the same two-element order as the blocking form.
            Me.InvokeAsync("InformacionTORTAFEN", New Object() {sXmlRequest, sXmlResponse}, Me.InformacionTORTAFENOperationCompleted, userState)
        End Sub
        
        Private Sub OnInformacionTORTAFENOperationCompleted(ByVal arg As Object)
            ' Reached only through InformacionTORTAFENAsync.
            If (Not (Me.InformacionTORTAFENCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The args receive the full Results array, which holds both the reply value and
                ' the returned sXmlResponse.
                RaiseEvent InformacionTORTAFENCompleted(Me, New InformacionTORTAFENCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Four request elements; sError travels both ways.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/GetDatosCatastro", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDatosCatastro(ByVal sReferenciaCatastral As String, ByVal iIdIdioma As Integer, ByRef sError As String, ByVal bCargarTablaEnlaces As Boolean) As System.Data.DataSet
            ' sError is the third of four request values but the only ByRef one, so it comes back
            ' in results(1), not results(3). The DataSet is results(0).
            Dim results() As Object = Me.Invoke("GetDatosCatastro", New Object() {sReferenciaCatastral, iIdIdioma, sError, bCargarTablaEnlaces})
            ' Written before the DataSet is returned, so the caller sees the returned sError even
            ' when the DataSet is Nothing.
            sError = CType(results(1),String)
            ' CType turns a Nothing slot into a Nothing DataSet; a value of any other type raises
            ' InvalidCastException.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' sError is ByVal here, so its value is only sent.
        ''' </summary>
        Public Function BeginGetDatosCatastro(ByVal sReferenciaCatastral As String, ByVal iIdIdioma As Integer, ByVal sError As String, ByVal bCargarTablaEnlaces As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetDatosCatastro", New Object() {sReferenciaCatastral, iIdIdioma, sError, bCargarTablaEnlaces}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The returned sError is read here, from results(1), the same index as in the blocking
        ''' form.
        ''' </summary>
        Public Function EndGetDatosCatastro(ByVal asyncResult As System.IAsyncResult, ByRef sError As String) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sError = CType(results(1),String)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' With sError ByVal, the caller's own variable never changes; the returned text is only in
        ''' the event args.
        ''' </summary>
        Public Overloads Sub GetDatosCatastroAsync(ByVal sReferenciaCatastral As String, ByVal iIdIdioma As Integer, ByVal sError As String, ByVal bCargarTablaEnlaces As Boolean)
            Me.GetDatosCatastroAsync(sReferenciaCatastral, iIdIdioma, sError, bCargarTablaEnlaces, Nothing)
        End Sub
        
        Public Overloads Sub GetDatosCatastroAsync(ByVal sReferenciaCatastral As String, ByVal iIdIdioma As Integer, ByVal sError As String, ByVal bCargarTablaEnlaces As Boolean, ByVal userState As Object)
            If (Me.GetDatosCatastroOperationCompleted Is Nothing) Then
                Me.GetDatosCatastroOperationCompleted = AddressOf Me.OnGetDatosCatastroOperationCompleted
            End If
            ' The order sReferenciaCatastral, iIdIdioma, sError, bCargarTablaEnlaces has to match
            ' the blocking form exactly.
            Me.InvokeAsync("GetDatosCatastro", New Object() {sReferenciaCatastral, iIdIdioma, sError, bCargarTablaEnlaces}, Me.GetDatosCatastroOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDatosCatastroOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDatosCatastroCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results carries the DataSet at index 0 and the returned sError at index 1.
                RaiseEvent GetDatosCatastroCompleted(Me, New GetDatosCatastroCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/GetInfoExpediente", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetInfoExpediente(ByVal sCodigoExpediente As String, ByRef iEstadoDiligencia As Integer) As String
            ' iEstadoDiligencia is sent with its current value and returned in results(1).
            Dim results() As Object = Me.Invoke("GetInfoExpediente", New Object() {sCodigoExpediente, iEstadoDiligencia})
            ' CType turns a Nothing slot into 0, so a returned 0 looks the same as an absent
            ' value.
            iEstadoDiligencia = CType(results(1),Integer)
            ' The reply string comes from results(0), and is Nothing if that slot is Nothing.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' iEstadoDiligencia becomes ByVal here; the updated state is read through
        ''' EndGetInfoExpediente.
        ''' </summary>
        Public Function BeginGetInfoExpediente(ByVal sCodigoExpediente As String, ByVal iEstadoDiligencia As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetInfoExpediente", New Object() {sCodigoExpediente, iEstadoDiligencia}, callback, asyncState)
        End Function
        
        Public Function EndGetInfoExpediente(ByVal asyncResult As System.IAsyncResult, ByRef iEstadoDiligencia As Integer) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same index as the blocking form: results(1).
            iEstadoDiligencia = CType(results(1),Integer)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetInfoExpedienteAsync(ByVal sCodigoExpediente As String, ByVal iEstadoDiligencia As Integer)
            Me.GetInfoExpedienteAsync(sCodigoExpediente, iEstadoDiligencia, Nothing)
        End Sub
        
        ''' <summary>
        ''' The Integer argument is only sent, and the caller's variable keeps its old value.
        ''' </summary>
        Public Overloads Sub GetInfoExpedienteAsync(ByVal sCodigoExpediente As String, ByVal iEstadoDiligencia As Integer, ByVal userState As Object)
            If (Me.GetInfoExpedienteOperationCompleted Is Nothing) Then
                Me.GetInfoExpedienteOperationCompleted = AddressOf Me.OnGetInfoExpedienteOperationCompleted
            End If
            ' Two-element request, code first, state second.
            Me.InvokeAsync("GetInfoExpediente", New Object() {sCodigoExpediente, iEstadoDiligencia}, Me.GetInfoExpedienteOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetInfoExpedienteOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetInfoExpedienteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetInfoExpedienteCompleted(Me, New GetInfoExpedienteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/GetInfoDocumento", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetInfoDocumento(ByVal sCodigoExpediente As String, ByVal iIdDocumento As Integer, ByRef sXmlDatosAparejadores As String) As String
            ' sXmlDatosAparejadores is the third request value and the only ByRef one, so it
            ' returns in results(1).
            Dim results() As Object = Me.Invoke("GetInfoDocumento", New Object() {sCodigoExpediente, iIdDocumento, sXmlDatosAparejadores})
            ' Overwrites the caller's string with the returned one, even if the caller passed a
            ' non-empty XML string.
            sXmlDatosAparejadores = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The XML string is ByVal here and only sent.
        ''' </summary>
        Public Function BeginGetInfoDocumento(ByVal sCodigoExpediente As String, ByVal iIdDocumento As Integer, ByVal sXmlDatosAparejadores As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetInfoDocumento", New Object() {sCodigoExpediente, iIdDocumento, sXmlDatosAparejadores}, callback, asyncState)
        End Function
        
        Public Function EndGetInfoDocumento(ByVal asyncResult As System.IAsyncResult, ByRef sXmlDatosAparejadores As String) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The returned XML arrives at the same index, results(1).
            sXmlDatosAparejadores = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetInfoDocumentoAsync(ByVal sCodigoExpediente As String, ByVal iIdDocumento As Integer, ByVal sXmlDatosAparejadores As String)
            Me.GetInfoDocumentoAsync(sCodigoExpediente, iIdDocumento, sXmlDatosAparejadores, Nothing)
        End Sub
        
        ''' <summary>
        ''' The returned XML string reaches the handler only inside the Results array.
        ''' </summary>
        Public Overloads Sub GetInfoDocumentoAsync(ByVal sCodigoExpediente As String, ByVal iIdDocumento As Integer, ByVal sXmlDatosAparejadores As String, ByVal userState As Object)
            If (Me.GetInfoDocumentoOperationCompleted Is Nothing) Then
                Me.GetInfoDocumentoOperationCompleted = AddressOf Me.OnGetInfoDocumentoOperationCompleted
            End If
            ' Same three-element order as the blocking form.
            Me.InvokeAsync("GetInfoDocumento", New Object() {sCodigoExpediente, iIdDocumento, sXmlDatosAparejadores}, Me.GetInfoDocumentoOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetInfoDocumentoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetInfoDocumentoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetInfoDocumentoCompleted(Me, New GetInfoDocumentoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/GetColegiadoFromNif", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetColegiadoFromNif(ByVal sNif As String) As String
            ' One-element request; the reply string comes from results(0).
            Dim results() As Object = Me.Invoke("GetColegiadoFromNif", New Object() {sNif})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginGetColegiadoFromNif(ByVal sNif As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The one-element array matches the blocking form.
            Return Me.BeginInvoke("GetColegiadoFromNif", New Object() {sNif}, callback, asyncState)
        End Function
        
        Public Function EndGetColegiadoFromNif(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetColegiadoFromNifAsync(ByVal sNif As String)
            Me.GetColegiadoFromNifAsync(sNif, Nothing)
        End Sub
        
        ''' <summary>
        ''' Like every Async overload, this one returns before the reply arrives; the result arrives
        ''' only through GetColegiadoFromNifCompleted.
        ''' </summary>
        Public Overloads Sub GetColegiadoFromNifAsync(ByVal sNif As String, ByVal userState As Object)
            If (Me.GetColegiadoFromNifOperationCompleted Is Nothing) Then
                Me.GetColegiadoFromNifOperationCompleted = AddressOf Me.OnGetColegiadoFromNifOperationCompleted
            End If
            ' Sent under the same operation name as the blocking form.
            Me.InvokeAsync("GetColegiadoFromNif", New Object() {sNif}, Me.GetColegiadoFromNifOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetColegiadoFromNifOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetColegiadoFromNifCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetColegiadoFromNifCompleted(Me, New GetColegiadoFromNifCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/IniciarCFOTramitePorOtrosColegios", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IniciarCFOTramitePorOtrosColegios(ByVal iIdExpediente As Integer, ByVal iIdEntidadTramite As Integer, ByVal oColegiados() As Object, ByVal bCorreccion As Boolean, ByVal sUsuario As String) As Integer
            ' oColegiados is an Object array serialized item by item by runtime type, as
            ' Parametros is in Ejecutar. bCorreccion is sent as a Boolean element. The Integer
            ' reply is results(0), and CType turns a Nothing slot into 0.
            Dim results() As Object = Me.Invoke("IniciarCFOTramitePorOtrosColegios", New Object() {iIdExpediente, iIdEntidadTramite, oColegiados, bCorreccion, sUsuario})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginIniciarCFOTramitePorOtrosColegios(ByVal iIdExpediente As Integer, ByVal iIdEntidadTramite As Integer, ByVal oColegiados() As Object, ByVal bCorreccion As Boolean, ByVal sUsuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Five values in the same order as the blocking form: iIdExpediente,
            ' iIdEntidadTramite, oColegiados, bCorreccion, sUsuario.
            Return Me.BeginInvoke("IniciarCFOTramitePorOtrosColegios", New Object() {iIdExpediente, iIdEntidadTramite, oColegiados, bCorreccion, sUsuario}, callback, asyncState)
        End Function
        
        Public Function EndIniciarCFOTramitePorOtrosColegios(ByVal asyncResult As System.IAsyncResult) As Integer
            ' Faults raised by the service surface here, not in
            ' BeginIniciarCFOTramitePorOtrosColegios.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub IniciarCFOTramitePorOtrosColegiosAsync(ByVal iIdExpediente As Integer, ByVal iIdEntidadTramite As Integer, ByVal oColegiados() As Object, ByVal bCorreccion As Boolean, ByVal sUsuario As String)
            Me.IniciarCFOTramitePorOtrosColegiosAsync(iIdExpediente, iIdEntidadTramite, oColegiados, bCorreccion, sUsuario, Nothing)
        End Sub
        
        Public Overloads Sub IniciarCFOTramitePorOtrosColegiosAsync(ByVal iIdExpediente As Integer, ByVal iIdEntidadTramite As Integer, ByVal oColegiados() As Object, ByVal bCorreccion As Boolean, ByVal sUsuario As String, ByVal userState As Object)
            If (Me.IniciarCFOTramitePorOtrosColegiosOperationCompleted Is Nothing) Then
                Me.IniciarCFOTramitePorOtrosColegiosOperationCompleted = AddressOf Me.OnIniciarCFOTramitePorOtrosColegiosOperationCompleted
            End If
            ' Same five-element order as the blocking form.
            Me.InvokeAsync("IniciarCFOTramitePorOtrosColegios", New Object() {iIdExpediente, iIdEntidadTramite, oColegiados, bCorreccion, sUsuario}, Me.IniciarCFOTramitePorOtrosColegiosOperationCompleted, userState)
        End Sub
        
        Private Sub OnIniciarCFOTramitePorOtrosColegiosOperationCompleted(ByVal arg As Object)
            If (Not (Me.IniciarCFOTramitePorOtrosColegiosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises the plain event only; completions of the BELLAREX variant go through
                ' their own handler.
                RaiseEvent IniciarCFOTramitePorOtrosColegiosCompleted(Me, New IniciarCFOTramitePorOtrosColegiosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the same values as IniciarCFOTramitePorOtrosColegios, plus sCodigoBELLAREX placed
        ''' just before sUsuario. Both are strings, so a swap in the array below would not be caught
        ''' at compile time.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/IniciarCFOTramitePorOtrosColegiosBELLAREX", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IniciarCFOTramitePorOtrosColegiosBELLAREX(ByVal iIdExpediente As Integer, ByVal iIdEntidadTramite As Integer, ByVal oColegiados() As Object, ByVal bCorreccion As Boolean, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String) As Integer
            ' Six values. The Begin and Async forms below build the same array, so all three must
            ' change together if the operation changes.
            Dim results() As Object = Me.Invoke("IniciarCFOTramitePorOtrosColegiosBELLAREX", New Object() {iIdExpediente, iIdEntidadTramite, oColegiados, bCorreccion, sCodigoBELLAREX, sUsuario})
            ' The Integer reply comes from results(0); CType turns a Nothing slot into 0.
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginIniciarCFOTramitePorOtrosColegiosBELLAREX(ByVal iIdExpediente As Integer, ByVal iIdEntidadTramite As Integer, ByVal oColegiados() As Object, ByVal bCorreccion As Boolean, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The array must keep sCodigoBELLAREX fifth, as in the blocking form.
            Return Me.BeginInvoke("IniciarCFOTramitePorOtrosColegiosBELLAREX", New Object() {iIdExpediente, iIdEntidadTramite, oColegiados, bCorreccion, sCodigoBELLAREX, sUsuario}, callback, asyncState)
        End Function
        
        Public Function EndIniciarCFOTramitePorOtrosColegiosBELLAREX(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub IniciarCFOTramitePorOtrosColegiosBELLAREXAsync(ByVal iIdExpediente As Integer, ByVal iIdEntidadTramite As Integer, ByVal oColegiados() As Object, ByVal bCorreccion As Boolean, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String)
            Me.IniciarCFOTramitePorOtrosColegiosBELLAREXAsync(iIdExpediente, iIdEntidadTramite, oColegiados, bCorreccion, sCodigoBELLAREX, sUsuario, Nothing)
        End Sub
        
        Public Overloads Sub IniciarCFOTramitePorOtrosColegiosBELLAREXAsync(ByVal iIdExpediente As Integer, ByVal iIdEntidadTramite As Integer, ByVal oColegiados() As Object, ByVal bCorreccion As Boolean, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String, ByVal userState As Object)
            If (Me.IniciarCFOTramitePorOtrosColegiosBELLAREXOperationCompleted Is Nothing) Then
                Me.IniciarCFOTramitePorOtrosColegiosBELLAREXOperationCompleted = AddressOf Me.OnIniciarCFOTramitePorOtrosColegiosBELLAREXOperationCompleted
            End If
            ' Same six-element order as the blocking and Begin forms.
            Me.InvokeAsync("IniciarCFOTramitePorOtrosColegiosBELLAREX", New Object() {iIdExpediente, iIdEntidadTramite, oColegiados, bCorreccion, sCodigoBELLAREX, sUsuario}, Me.IniciarCFOTramitePorOtrosColegiosBELLAREXOperationCompleted, userState)
        End Sub
        
        Private Sub OnIniciarCFOTramitePorOtrosColegiosBELLAREXOperationCompleted(ByVal arg As Object)
            If (Not (Me.IniciarCFOTramitePorOtrosColegiosBELLAREXCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises only IniciarCFOTramitePorOtrosColegiosBELLAREXCompleted, never the plain
                ' variant's event.
                RaiseEvent IniciarCFOTramitePorOtrosColegiosBELLAREXCompleted(Me, New IniciarCFOTramitePorOtrosColegiosBELLAREXCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The base64Binary attribute on oArchivo makes the bytes travel as base64 text, which
        ''' grows them by a third: a 3,000-byte file becomes 4,000 characters. The Begin and Async
        ''' forms have no attribute of their own; they pass the same operation name, and the base
        ''' class serializes by the metadata of the method with that name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/AsociarArchivoCFOTramite", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AsociarArchivoCFOTramite(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoArchivoCFO As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sUsuario As String) As Integer
            ' Order is iIdExpediente, iIdDocumento, iIdTipoArchivoCFO, oArchivo, sNombreArchivo,
            ' sUsuario. The first three are all Integer, so a swap among them compiles unnoticed.
            Dim results() As Object = Me.Invoke("AsociarArchivoCFOTramite", New Object() {iIdExpediente, iIdDocumento, iIdTipoArchivoCFO, oArchivo, sNombreArchivo, sUsuario})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginAsociarArchivoCFOTramite(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoArchivoCFO As Integer, ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sUsuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The whole byte array is placed in the request array, so the file is held in memory
            ' until the request has been written.
            Return Me.BeginInvoke("AsociarArchivoCFOTramite", New Object() {iIdExpediente, iIdDocumento, iIdTipoArchivoCFO, oArchivo, sNombreArchivo, sUsuario}, callback, asyncState)
        End Function
        
        Public Function EndAsociarArchivoCFOTramite(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub AsociarArchivoCFOTramiteAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoArchivoCFO As Integer, ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sUsuario As String)
            Me.AsociarArchivoCFOTramiteAsync(iIdExpediente, iIdDocumento, iIdTipoArchivoCFO, oArchivo, sNombreArchivo, sUsuario, Nothing)
        End Sub
        
        Public Overloads Sub AsociarArchivoCFOTramiteAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoArchivoCFO As Integer, ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sUsuario As String, ByVal userState As Object)
            If (Me.AsociarArchivoCFOTramiteOperationCompleted Is Nothing) Then
                Me.AsociarArchivoCFOTramiteOperationCompleted = AddressOf Me.OnAsociarArchivoCFOTramiteOperationCompleted
            End If
            ' Same six values in the same order as the blocking form.
            Me.InvokeAsync("AsociarArchivoCFOTramite", New Object() {iIdExpediente, iIdDocumento, iIdTipoArchivoCFO, oArchivo, sNombreArchivo, sUsuario}, Me.AsociarArchivoCFOTramiteOperationCompleted, userState)
        End Sub
        
        Private Sub OnAsociarArchivoCFOTramiteOperationCompleted(ByVal arg As Object)
            If (Not (Me.AsociarArchivoCFOTramiteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results holds only the Integer reply at index 0.
                RaiseEvent AsociarArchivoCFOTramiteCompleted(Me, New AsociarArchivoCFOTramiteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/DenegarDiligencia", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DenegarDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sXmlDatosAparejadores As String, ByVal sObservaciones As String, ByVal sUsuario As String) As Integer
            ' Five values. sXmlDatosAparejadores, sObservaciones and sUsuario are consecutive
            ' strings, so their order is checked by nothing but this array.
            Dim results() As Object = Me.Invoke("DenegarDiligencia", New Object() {iIdExpediente, iIdDocumento, sXmlDatosAparejadores, sObservaciones, sUsuario})
            ' The Integer reply comes from results(0).
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginDenegarDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sXmlDatosAparejadores As String, ByVal sObservaciones As String, ByVal sUsuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same order as the blocking form; DenegarDiligenciaBELLAREX adds one string before
            ' sUsuario, so its arrays are not interchangeable with these.
            Return Me.BeginInvoke("DenegarDiligencia", New Object() {iIdExpediente, iIdDocumento, sXmlDatosAparejadores, sObservaciones, sUsuario}, callback, asyncState)
        End Function
        
        Public Function EndDenegarDiligencia(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub DenegarDiligenciaAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sXmlDatosAparejadores As String, ByVal sObservaciones As String, ByVal sUsuario As String)
            Me.DenegarDiligenciaAsync(iIdExpediente, iIdDocumento, sXmlDatosAparejadores, sObservaciones, sUsuario, Nothing)
        End Sub
        
        Public Overloads Sub DenegarDiligenciaAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sXmlDatosAparejadores As String, ByVal sObservaciones As String, ByVal sUsuario As String, ByVal userState As Object)
            If (Me.DenegarDiligenciaOperationCompleted Is Nothing) Then
                Me.DenegarDiligenciaOperationCompleted = AddressOf Me.OnDenegarDiligenciaOperationCompleted
            End If
            ' Same five-element order as the blocking form.
            Me.InvokeAsync("DenegarDiligencia", New Object() {iIdExpediente, iIdDocumento, sXmlDatosAparejadores, sObservaciones, sUsuario}, Me.DenegarDiligenciaOperationCompleted, userState)
        End Sub
        
        Private Sub OnDenegarDiligenciaOperationCompleted(ByVal arg As Object)
            If (Not (Me.DenegarDiligenciaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DenegarDiligenciaCompleted(Me, New DenegarDiligenciaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/AprobarDiligencia", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AprobarDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dPrecio As Double, ByVal sXmlDatosAparejadores As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sCodigoBELLAREX As String, ByVal sObservaciones As String, ByVal sUsuario As String) As Integer
            ' Nine values in fixed order: dPrecio third, oArchivo fifth, sCodigoBELLAREX seventh.
            ' Several neighbours are strings, so a misplaced one compiles and is sent under the
            ' wrong element.
            Dim results() As Object = Me.Invoke("AprobarDiligencia", New Object() {iIdExpediente, iIdDocumento, dPrecio, sXmlDatosAparejadores, oArchivo, sNombreArchivo, sCodigoBELLAREX, sObservaciones, sUsuario})
            ' The Integer reply comes from results(0), with 0 when that slot is Nothing.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The nine values follow the order set out in AprobarDiligencia. dPrecio is a Double, not
        ''' a Decimal, so an amount such as 19.99 is carried as the nearest binary double.
        ''' </summary>
        Public Function BeginAprobarDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dPrecio As Double, ByVal sXmlDatosAparejadores As String, ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sCodigoBELLAREX As String, ByVal sObservaciones As String, ByVal sUsuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AprobarDiligencia", New Object() {iIdExpediente, iIdDocumento, dPrecio, sXmlDatosAparejadores, oArchivo, sNombreArchivo, sCodigoBELLAREX, sObservaciones, sUsuario}, callback, asyncState)
        End Function
        
        Public Function EndAprobarDiligencia(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' EndInvoke rethrows faults raised by the service.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub AprobarDiligenciaAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dPrecio As Double, ByVal sXmlDatosAparejadores As String, ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sCodigoBELLAREX As String, ByVal sObservaciones As String, ByVal sUsuario As String)
            Me.AprobarDiligenciaAsync(iIdExpediente, iIdDocumento, dPrecio, sXmlDatosAparejadores, oArchivo, sNombreArchivo, sCodigoBELLAREX, sObservaciones, sUsuario, Nothing)
        End Sub
        
        Public Overloads Sub AprobarDiligenciaAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dPrecio As Double, ByVal sXmlDatosAparejadores As String, ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sCodigoBELLAREX As String, ByVal sObservaciones As String, ByVal sUsuario As String, ByVal userState As Object)
            If (Me.AprobarDiligenciaOperationCompleted Is Nothing) Then
                Me.AprobarDiligenciaOperationCompleted = AddressOf Me.OnAprobarDiligenciaOperationCompleted
            End If
            ' Nine values, in the same order as the blocking form.
            Me.InvokeAsync("AprobarDiligencia", New Object() {iIdExpediente, iIdDocumento, dPrecio, sXmlDatosAparejadores, oArchivo, sNombreArchivo, sCodigoBELLAREX, sObservaciones, sUsuario}, Me.AprobarDiligenciaOperationCompleted, userState)
        End Sub
        
        Private Sub OnAprobarDiligenciaOperationCompleted(ByVal arg As Object)
            If (Not (Me.AprobarDiligenciaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Raises the plain approval event, separate from the BELLAREX variant.
                RaiseEvent AprobarDiligenciaCompleted(Me, New AprobarDiligenciaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Differs from AprobarDiligencia only in having no sObservaciones, which leaves
        ''' sCodigoBELLAREX just before sUsuario.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/AprobarDiligenciaBELLAREX", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AprobarDiligenciaBELLAREX(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dPrecio As Double, ByVal sXmlDatosAparejadores As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String) As Integer
            ' Eight values: the nine of AprobarDiligencia minus sObservaciones. oArchivo is still
            ' fifth and goes out as base64 through the blocking method's attribute.
            Dim results() As Object = Me.Invoke("AprobarDiligenciaBELLAREX", New Object() {iIdExpediente, iIdDocumento, dPrecio, sXmlDatosAparejadores, oArchivo, sNombreArchivo, sCodigoBELLAREX, sUsuario})
            ' The Integer reply comes from results(0).
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginAprobarDiligenciaBELLAREX(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dPrecio As Double, ByVal sXmlDatosAparejadores As String, ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same eight-element order as the blocking form.
            Return Me.BeginInvoke("AprobarDiligenciaBELLAREX", New Object() {iIdExpediente, iIdDocumento, dPrecio, sXmlDatosAparejadores, oArchivo, sNombreArchivo, sCodigoBELLAREX, sUsuario}, callback, asyncState)
        End Function
        
        Public Function EndAprobarDiligenciaBELLAREX(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub AprobarDiligenciaBELLAREXAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dPrecio As Double, ByVal sXmlDatosAparejadores As String, ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String)
            Me.AprobarDiligenciaBELLAREXAsync(iIdExpediente, iIdDocumento, dPrecio, sXmlDatosAparejadores, oArchivo, sNombreArchivo, sCodigoBELLAREX, sUsuario, Nothing)
        End Sub
        
        Public Overloads Sub AprobarDiligenciaBELLAREXAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dPrecio As Double, ByVal sXmlDatosAparejadores As String, ByVal oArchivo() As Byte, ByVal sNombreArchivo As String, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String, ByVal userState As Object)
            If (Me.AprobarDiligenciaBELLAREXOperationCompleted Is Nothing) Then
                Me.AprobarDiligenciaBELLAREXOperationCompleted = AddressOf Me.OnAprobarDiligenciaBELLAREXOperationCompleted
            End If
            ' Same eight-element order as the blocking form.
            Me.InvokeAsync("AprobarDiligenciaBELLAREX", New Object() {iIdExpediente, iIdDocumento, dPrecio, sXmlDatosAparejadores, oArchivo, sNombreArchivo, sCodigoBELLAREX, sUsuario}, Me.AprobarDiligenciaBELLAREXOperationCompleted, userState)
        End Sub
        
        Private Sub OnAprobarDiligenciaBELLAREXOperationCompleted(ByVal arg As Object)
            If (Not (Me.AprobarDiligenciaBELLAREXCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AprobarDiligenciaBELLAREXCompleted(Me, New AprobarDiligenciaBELLAREXCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Here sCodigoBELLAREX comes after sObservaciones. This is the reverse of where
        ''' DenegarDiligencia has nothing, so the arrays of the two operations are not
        ''' interchangeable.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/DenegarDiligenciaBELLAREX", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DenegarDiligenciaBELLAREX(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sXmlDatosAparejadores As String, ByVal sObservaciones As String, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String) As Integer
            ' Six values: iIdExpediente, iIdDocumento, sXmlDatosAparejadores, sObservaciones,
            ' sCodigoBELLAREX, sUsuario. The last four are strings in a row.
            Dim results() As Object = Me.Invoke("DenegarDiligenciaBELLAREX", New Object() {iIdExpediente, iIdDocumento, sXmlDatosAparejadores, sObservaciones, sCodigoBELLAREX, sUsuario})
            ' The Integer reply comes from results(0).
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginDenegarDiligenciaBELLAREX(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sXmlDatosAparejadores As String, ByVal sObservaciones As String, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same six-element order as the blocking form.
            Return Me.BeginInvoke("DenegarDiligenciaBELLAREX", New Object() {iIdExpediente, iIdDocumento, sXmlDatosAparejadores, sObservaciones, sCodigoBELLAREX, sUsuario}, callback, asyncState)
        End Function
        
        Public Function EndDenegarDiligenciaBELLAREX(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub DenegarDiligenciaBELLAREXAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sXmlDatosAparejadores As String, ByVal sObservaciones As String, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String)
            Me.DenegarDiligenciaBELLAREXAsync(iIdExpediente, iIdDocumento, sXmlDatosAparejadores, sObservaciones, sCodigoBELLAREX, sUsuario, Nothing)
        End Sub
        
        Public Overloads Sub DenegarDiligenciaBELLAREXAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sXmlDatosAparejadores As String, ByVal sObservaciones As String, ByVal sCodigoBELLAREX As String, ByVal sUsuario As String, ByVal userState As Object)
            If (Me.DenegarDiligenciaBELLAREXOperationCompleted Is Nothing) Then
                Me.DenegarDiligenciaBELLAREXOperationCompleted = AddressOf Me.OnDenegarDiligenciaBELLAREXOperationCompleted
            End If
            ' Same order as the blocking form; the array has one more string than
            ' DenegarDiligenciaAsync builds.
            Me.InvokeAsync("DenegarDiligenciaBELLAREX", New Object() {iIdExpediente, iIdDocumento, sXmlDatosAparejadores, sObservaciones, sCodigoBELLAREX, sUsuario}, Me.DenegarDiligenciaBELLAREXOperationCompleted, userState)
        End Sub
        
        Private Sub OnDenegarDiligenciaBELLAREXOperationCompleted(ByVal arg As Object)
            If (Not (Me.DenegarDiligenciaBELLAREXCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DenegarDiligenciaBELLAREXCompleted(Me, New DenegarDiligenciaBELLAREXCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/GetBytesArchivoCFO", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBytesArchivoCFO(ByVal iIdArchivo As Integer) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' One Integer in, one byte array out.
            Dim results() As Object = Me.Invoke("GetBytesArchivoCFO", New Object() {iIdArchivo})
            ' The whole file arrives as one array in memory; CType turns a Nothing slot into a
            ' Nothing array rather than an empty one.
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginGetBytesArchivoCFO(ByVal iIdArchivo As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The base64 reply is decoded during EndInvoke, not when Begin is called.
            Return Me.BeginInvoke("GetBytesArchivoCFO", New Object() {iIdArchivo}, callback, asyncState)
        End Function
        
        Public Function EndGetBytesArchivoCFO(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetBytesArchivoCFOAsync(ByVal iIdArchivo As Integer)
            Me.GetBytesArchivoCFOAsync(iIdArchivo, Nothing)
        End Sub
        
        Public Overloads Sub GetBytesArchivoCFOAsync(ByVal iIdArchivo As Integer, ByVal userState As Object)
            If (Me.GetBytesArchivoCFOOperationCompleted Is Nothing) Then
                Me.GetBytesArchivoCFOOperationCompleted = AddressOf Me.OnGetBytesArchivoCFOOperationCompleted
            End If
            ' The decoded bytes reach the handler inside the Results array.
            Me.InvokeAsync("GetBytesArchivoCFO", New Object() {iIdArchivo}, Me.GetBytesArchivoCFOOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetBytesArchivoCFOOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetBytesArchivoCFOCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetBytesArchivoCFOCompleted(Me, New GetBytesArchivoCFOCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/GetBytesCompendioCFO", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBytesCompendioCFO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Two Integer values, iIdExpediente then iIdDocumento. They share a type, so swapping
            ' them compiles.
            Dim results() As Object = Me.Invoke("GetBytesCompendioCFO", New Object() {iIdExpediente, iIdDocumento})
            ' Same base64 decoding and Nothing handling as GetBytesArchivoCFO.
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginGetBytesCompendioCFO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same two-element order as the blocking form.
            Return Me.BeginInvoke("GetBytesCompendioCFO", New Object() {iIdExpediente, iIdDocumento}, callback, asyncState)
        End Function
        
        Public Function EndGetBytesCompendioCFO(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetBytesCompendioCFOAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
            Me.GetBytesCompendioCFOAsync(iIdExpediente, iIdDocumento, Nothing)
        End Sub
        
        Public Overloads Sub GetBytesCompendioCFOAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal userState As Object)
            If (Me.GetBytesCompendioCFOOperationCompleted Is Nothing) Then
                Me.GetBytesCompendioCFOOperationCompleted = AddressOf Me.OnGetBytesCompendioCFOOperationCompleted
            End If
            ' Same order as the blocking form.
            Me.InvokeAsync("GetBytesCompendioCFO", New Object() {iIdExpediente, iIdDocumento}, Me.GetBytesCompendioCFOOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetBytesCompendioCFOOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetBytesCompendioCFOCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetBytesCompendioCFOCompleted(Me, New GetBytesCompendioCFOCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/GetHistoricoColegioAparejadores", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetHistoricoColegioAparejadores(ByVal iIdEntidadColegioAparejadores As Integer, ByVal dFechaInicio As Date, ByVal dFechaFin As Date, ByRef sXmlTramites As String, ByRef sXmlDiligencias As String) As Boolean
            ' Five values go out. dFechaInicio and dFechaFin are sent as xsd:dateTime, whose text
            ' follows the Kind of each Date, so a local, UTC or unspecified value is written
            ' differently. Nothing here checks that the start comes before the end.
            Dim results() As Object = Me.Invoke("GetHistoricoColegioAparejadores", New Object() {iIdEntidadColegioAparejadores, dFechaInicio, dFechaFin, sXmlTramites, sXmlDiligencias})
            ' The reply array holds three entries: Boolean at 0, sXmlTramites at 1 and
            ' sXmlDiligencias at 2. The indexes follow the order of the ByRef parameters, not
            ' their request positions, 4 and 5.
            sXmlTramites = CType(results(1),String)
            ' Read after sXmlTramites; both are written before the Boolean is returned.
            sXmlDiligencias = CType(results(2),String)
            ' CType turns a Nothing slot into False.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Both XML strings are ByVal here and only sent.
        ''' </summary>
        Public Function BeginGetHistoricoColegioAparejadores(ByVal iIdEntidadColegioAparejadores As Integer, ByVal dFechaInicio As Date, ByVal dFechaFin As Date, ByVal sXmlTramites As String, ByVal sXmlDiligencias As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetHistoricoColegioAparejadores", New Object() {iIdEntidadColegioAparejadores, dFechaInicio, dFechaFin, sXmlTramites, sXmlDiligencias}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Same indexes as the blocking form: 1 for sXmlTramites, 2 for sXmlDiligencias.
        ''' </summary>
        Public Function EndGetHistoricoColegioAparejadores(ByVal asyncResult As System.IAsyncResult, ByRef sXmlTramites As String, ByRef sXmlDiligencias As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sXmlTramites = CType(results(1),String)
            sXmlDiligencias = CType(results(2),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GetHistoricoColegioAparejadoresAsync(ByVal iIdEntidadColegioAparejadores As Integer, ByVal dFechaInicio As Date, ByVal dFechaFin As Date, ByVal sXmlTramites As String, ByVal sXmlDiligencias As String)
            Me.GetHistoricoColegioAparejadoresAsync(iIdEntidadColegioAparejadores, dFechaInicio, dFechaFin, sXmlTramites, sXmlDiligencias, Nothing)
        End Sub
        
        Public Overloads Sub GetHistoricoColegioAparejadoresAsync(ByVal iIdEntidadColegioAparejadores As Integer, ByVal dFechaInicio As Date, ByVal dFechaFin As Date, ByVal sXmlTramites As String, ByVal sXmlDiligencias As String, ByVal userState As Object)
            If (Me.GetHistoricoColegioAparejadoresOperationCompleted Is Nothing) Then
                Me.GetHistoricoColegioAparejadoresOperationCompleted = AddressOf Me.OnGetHistoricoColegioAparejadoresOperationCompleted
            End If
            ' Both XML strings are sent, and the returned ones reach the handler only through the
            ' Results array.
            Me.InvokeAsync("GetHistoricoColegioAparejadores", New Object() {iIdEntidadColegioAparejadores, dFechaInicio, dFechaFin, sXmlTramites, sXmlDiligencias}, Me.GetHistoricoColegioAparejadoresOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetHistoricoColegioAparejadoresOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetHistoricoColegioAparejadoresCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results carries three entries, the Boolean and the two XML strings.
                RaiseEvent GetHistoricoColegioAparejadoresCompleted(Me, New GetHistoricoColegioAparejadoresCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/DelegarDiligencia", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DelegarDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iDelegacion As Integer, ByVal sUsuario As String) As Boolean
            ' Four values: three Integers then sUsuario. The three Integers share a type, so
            ' swapping them compiles.
            Dim results() As Object = Me.Invoke("DelegarDiligencia", New Object() {iIdExpediente, iIdDocumento, iDelegacion, sUsuario})
            ' CType turns a Nothing slot into False.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginDelegarDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iDelegacion As Integer, ByVal sUsuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same four-element order as the blocking form.
            Return Me.BeginInvoke("DelegarDiligencia", New Object() {iIdExpediente, iIdDocumento, iDelegacion, sUsuario}, callback, asyncState)
        End Function
        
        Public Function EndDelegarDiligencia(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub DelegarDiligenciaAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iDelegacion As Integer, ByVal sUsuario As String)
            Me.DelegarDiligenciaAsync(iIdExpediente, iIdDocumento, iDelegacion, sUsuario, Nothing)
        End Sub
        
        Public Overloads Sub DelegarDiligenciaAsync(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iDelegacion As Integer, ByVal sUsuario As String, ByVal userState As Object)
            If (Me.DelegarDiligenciaOperationCompleted Is Nothing) Then
                Me.DelegarDiligenciaOperationCompleted = AddressOf Me.OnDelegarDiligenciaOperationCompleted
            End If
            ' Same order as the blocking form.
            Me.InvokeAsync("DelegarDiligencia", New Object() {iIdExpediente, iIdDocumento, iDelegacion, sUsuario}, Me.DelegarDiligenciaOperationCompleted, userState)
        End Sub
        
        Private Sub OnDelegarDiligenciaOperationCompleted(ByVal arg As Object)
            If (Not (Me.DelegarDiligenciaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DelegarDiligenciaCompleted(Me, New DelegarDiligenciaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/ObtenerAvisosArquitectosTecnicos", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtenerAvisosArquitectosTecnicos(ByVal iIdEntidadColegioAparejadores As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date) As String
            ' Three values, one Integer and two Dates, sent as xsd:dateTime according to each
            ' Date's Kind.
            Dim results() As Object = Me.Invoke("ObtenerAvisosArquitectosTecnicos", New Object() {iIdEntidadColegioAparejadores, dtFechaInicial, dtFechaFinal})
            ' The reply string comes from results(0).
            Return CType(results(0),String)
        End Function
        
        Public Function BeginObtenerAvisosArquitectosTecnicos(ByVal iIdEntidadColegioAparejadores As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same order as the blocking form.
            Return Me.BeginInvoke("ObtenerAvisosArquitectosTecnicos", New Object() {iIdEntidadColegioAparejadores, dtFechaInicial, dtFechaFinal}, callback, asyncState)
        End Function
        
        Public Function EndObtenerAvisosArquitectosTecnicos(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ObtenerAvisosArquitectosTecnicosAsync(ByVal iIdEntidadColegioAparejadores As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date)
            Me.ObtenerAvisosArquitectosTecnicosAsync(iIdEntidadColegioAparejadores, dtFechaInicial, dtFechaFinal, Nothing)
        End Sub
        
        Public Overloads Sub ObtenerAvisosArquitectosTecnicosAsync(ByVal iIdEntidadColegioAparejadores As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal userState As Object)
            If (Me.ObtenerAvisosArquitectosTecnicosOperationCompleted Is Nothing) Then
                Me.ObtenerAvisosArquitectosTecnicosOperationCompleted = AddressOf Me.OnObtenerAvisosArquitectosTecnicosOperationCompleted
            End If
            ' Same three-element order as the blocking form.
            Me.InvokeAsync("ObtenerAvisosArquitectosTecnicos", New Object() {iIdEntidadColegioAparejadores, dtFechaInicial, dtFechaFinal}, Me.ObtenerAvisosArquitectosTecnicosOperationCompleted, userState)
        End Sub
        
        Private Sub OnObtenerAvisosArquitectosTecnicosOperationCompleted(ByVal arg As Object)
            If (Not (Me.ObtenerAvisosArquitectosTecnicosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ObtenerAvisosArquitectosTecnicosCompleted(Me, New ObtenerAvisosArquitectosTecnicosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/ObtenerTextoAviso", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtenerTextoAviso(ByVal iIdAviso As Integer) As String
            ' One Integer in, one string out.
            Dim results() As Object = Me.Invoke("ObtenerTextoAviso", New Object() {iIdAviso})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginObtenerTextoAviso(ByVal iIdAviso As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' One-element array, as in the blocking form.
            Return Me.BeginInvoke("ObtenerTextoAviso", New Object() {iIdAviso}, callback, asyncState)
        End Function
        
        Public Function EndObtenerTextoAviso(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ObtenerTextoAvisoAsync(ByVal iIdAviso As Integer)
            Me.ObtenerTextoAvisoAsync(iIdAviso, Nothing)
        End Sub
        
        Public Overloads Sub ObtenerTextoAvisoAsync(ByVal iIdAviso As Integer, ByVal userState As Object)
            If (Me.ObtenerTextoAvisoOperationCompleted Is Nothing) Then
                Me.ObtenerTextoAvisoOperationCompleted = AddressOf Me.OnObtenerTextoAvisoOperationCompleted
            End If
            ' Same request as the blocking form.
            Me.InvokeAsync("ObtenerTextoAviso", New Object() {iIdAviso}, Me.ObtenerTextoAvisoOperationCompleted, userState)
        End Sub
        
        Private Sub OnObtenerTextoAvisoOperationCompleted(ByVal arg As Object)
            If (Not (Me.ObtenerTextoAvisoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ObtenerTextoAvisoCompleted(Me, New ObtenerTextoAvisoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The action text is split with &amp; across two lines; the joined constant must still end
        ''' with the same name passed to Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/IniciarRenunciasTramit" & _ 
            "e", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IniciarRenunciasTramite(ByVal iIdColegiado As Integer, ByVal sXml As String, ByVal sUsuario As String) As Integer
            ' iIdColegiado, then sXml and sUsuario, two strings whose swap compiles.
            Dim results() As Object = Me.Invoke("IniciarRenunciasTramite", New Object() {iIdColegiado, sXml, sUsuario})
            ' The Integer reply comes from results(0).
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginIniciarRenunciasTramite(ByVal iIdColegiado As Integer, ByVal sXml As String, ByVal sUsuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same three-element order as the blocking form.
            Return Me.BeginInvoke("IniciarRenunciasTramite", New Object() {iIdColegiado, sXml, sUsuario}, callback, asyncState)
        End Function
        
        Public Function EndIniciarRenunciasTramite(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub IniciarRenunciasTramiteAsync(ByVal iIdColegiado As Integer, ByVal sXml As String, ByVal sUsuario As String)
            Me.IniciarRenunciasTramiteAsync(iIdColegiado, sXml, sUsuario, Nothing)
        End Sub
        
        Public Overloads Sub IniciarRenunciasTramiteAsync(ByVal iIdColegiado As Integer, ByVal sXml As String, ByVal sUsuario As String, ByVal userState As Object)
            If (Me.IniciarRenunciasTramiteOperationCompleted Is Nothing) Then
                Me.IniciarRenunciasTramiteOperationCompleted = AddressOf Me.OnIniciarRenunciasTramiteOperationCompleted
            End If
            ' Same order as the blocking form.
            Me.InvokeAsync("IniciarRenunciasTramite", New Object() {iIdColegiado, sXml, sUsuario}, Me.IniciarRenunciasTramiteOperationCompleted, userState)
        End Sub
        
        Private Sub OnIniciarRenunciasTramiteOperationCompleted(ByVal arg As Object)
            If (Not (Me.IniciarRenunciasTramiteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IniciarRenunciasTramiteCompleted(Me, New IniciarRenunciasTramiteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Split with &amp; like the IniciarRenunciasTramite action; the joined text must end with
        ''' the operation name used below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/DameListadoDeDocume" & _ 
            "ntos", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DameListadoDeDocumentos(ByVal iIdColegiado As Integer, ByVal sExpedienteCodigo As String, ByVal iIdDocumento As Integer, ByVal iidtipodocumentotiulo As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdioma As Integer, ByVal iIdTipoEstado As Integer) As String
            ' Eight values: Integer, String, Integer, Integer, Date, Date, Integer, Integer.
            ' iIdDocumento and iidtipodocumentotiulo are adjacent Integers, and so are iIdioma and
            ' iIdTipoEstado, so a swap in either pair compiles and is sent under the wrong
            ' elements.
            Dim results() As Object = Me.Invoke("DameListadoDeDocumentos", New Object() {iIdColegiado, sExpedienteCodigo, iIdDocumento, iidtipodocumentotiulo, dtFechaInicial, dtFechaFinal, iIdioma, iIdTipoEstado})
            ' The reply string comes from results(0).
            Return CType(results(0),String)
        End Function
        
        Public Function BeginDameListadoDeDocumentos(ByVal iIdColegiado As Integer, ByVal sExpedienteCodigo As String, ByVal iIdDocumento As Integer, ByVal iidtipodocumentotiulo As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdioma As Integer, ByVal iIdTipoEstado As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same eight-element order as the blocking form.
            Return Me.BeginInvoke("DameListadoDeDocumentos", New Object() {iIdColegiado, sExpedienteCodigo, iIdDocumento, iidtipodocumentotiulo, dtFechaInicial, dtFechaFinal, iIdioma, iIdTipoEstado}, callback, asyncState)
        End Function
        
        Public Function EndDameListadoDeDocumentos(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub DameListadoDeDocumentosAsync(ByVal iIdColegiado As Integer, ByVal sExpedienteCodigo As String, ByVal iIdDocumento As Integer, ByVal iidtipodocumentotiulo As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdioma As Integer, ByVal iIdTipoEstado As Integer)
            Me.DameListadoDeDocumentosAsync(iIdColegiado, sExpedienteCodigo, iIdDocumento, iidtipodocumentotiulo, dtFechaInicial, dtFechaFinal, iIdioma, iIdTipoEstado, Nothing)
        End Sub
        
        Public Overloads Sub DameListadoDeDocumentosAsync(ByVal iIdColegiado As Integer, ByVal sExpedienteCodigo As String, ByVal iIdDocumento As Integer, ByVal iidtipodocumentotiulo As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdioma As Integer, ByVal iIdTipoEstado As Integer, ByVal userState As Object)
            If (Me.DameListadoDeDocumentosOperationCompleted Is Nothing) Then
                Me.DameListadoDeDocumentosOperationCompleted = AddressOf Me.OnDameListadoDeDocumentosOperationCompleted
            End If
            ' Same eight-element order as the blocking form.
            Me.InvokeAsync("DameListadoDeDocumentos", New Object() {iIdColegiado, sExpedienteCodigo, iIdDocumento, iidtipodocumentotiulo, dtFechaInicial, dtFechaFinal, iIdioma, iIdTipoEstado}, Me.DameListadoDeDocumentosOperationCompleted, userState)
        End Sub
        
        Private Sub OnDameListadoDeDocumentosOperationCompleted(ByVal arg As Object)
            If (Not (Me.DameListadoDeDocumentosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DameListadoDeDocumentosCompleted(Me, New DameListadoDeDocumentosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The base CancelAsync is protected; this Public Shadows version exposes it and forwards
        ''' the call unchanged. userState must be the object passed to an Async overload, so calls
        ''' started with Nothing cannot be targeted individually.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL counts as local for the credential rules in the constructor and
        ''' the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A Nothing URL, or the String.Empty instance, returns False before any parsing.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' New Uri throws UriFormatException for a relative or malformed string, so a bad
            ' settings value fails here, in the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
