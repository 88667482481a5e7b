' Wraps the SOAP binding WebServiceServiciosExternosSoap in one client class whose twenty-six
' operations all follow the same path. A blocking function packs its arguments into an Object
' array in declaration order. Invoke sends them as a wrapped literal request and returns the reply
' values, and the function casts results(0) to the return type and copies any ByRef outputs from
' results(1) onward. Each operation's pair of Async overloads funnels into InvokeAsync with a
' per-operation SendOrPostCallback that is created lazily in its field, and that callback
' re-raises the outcome as the operation's Completed event. The constructor reads the endpoint
' from application settings and turns on default credentials for a localhost address on port 1024
' or above. The shadowed Url and UseDefaultCredentials properties share one flag, which decides
' whether moving away from such an address turns those credentials off again.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TortafenWSConsultas
    
    ''' <summary>
    ''' This is a typed SOAP client for the binding WebServiceServiciosExternosSoap. Each operation
    ''' has a blocking method, two Async overloads and a Completed event. DebuggerStepThrough makes
    ''' the debugger step over these members. DesignerCategory("code") makes the IDE open the file
    ''' as code rather than in a designer. An instance keeps its address, its credentials and one
    ''' callback per operation, and the base class tracks that instance's pending async calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WebServiceServiciosExternosSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class WebServiceServiciosExternos
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these fields holds the callback for one operation. Each stays Nothing until that
        ''' operation's first async call, and is then reused for the life of the instance.
        ''' </summary>
        Private SincronizarCalendariosOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Written only by the two-argument GetEventosAgendaPublicaTORTAFENAsync overload and read
        ''' only there, when it is passed to InvokeAsync. A Nothing value therefore means no async
        ''' call of this operation has yet been started on this instance, not that one failed.
        ''' </summary>
        Private GetEventosAgendaPublicaTORTAFENOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private InsertarNuevaConsultaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreaEstructuraDTableArchivosRepositorioOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDSetConsultaColexiadoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetNumConsultasPendientesLeerColegiadoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Callback for GetBytesFromIDArchivoRespositorio. Because the delegate is bound to this
        ''' instance with AddressOf Me, every async completion of that operation runs this
        ''' instance's handler and raises this instance's event, never another client object's.
        ''' </summary>
        Private GetBytesFromIDArchivoRespositorioOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDSetConsultaExpedienteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetNumConsultasPendientesProcesarUsuarioOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAmbitoXestionConsultaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SincronizarListaMailingOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LanzarAvisosFormacionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Callback for AltaSolicitudParticipacionTelematica, one of the operations with a ByRef
        ''' parameter in its blocking form. Its async completion is the only place the reply text
        ''' for sMensaje appears, at Results index 1.
        ''' </summary>
        Private AltaSolicitudParticipacionTelematicaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAltasSolicitudParticipacionTelematicaColegiadoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetNifsConPermisosParaFirmarParticipacionTelematicaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetdSetInfoAsambleasOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Callback for GetdSetInfoAsambleaVotosDelegadosColegiado. The Results array it carries
        ''' has four entries: the DataSet at index 0 and the three ByRef outputs at 1, 2 and 3.
        ''' </summary>
        Private GetdSetInfoAsambleaVotosDelegadosColegiadoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegistraCompromisoParticipacionTelematicaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private Tramitacion_InsertaVotoDelegadoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RegistraBajaVotoDelegadoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ObtenerGruposModalidadesOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' AltaEnConvocatoriaModalidad and BajaEnConvocatoriaModalidad take identical parameters,
        ''' but each keeps its own callback field. A completion of one therefore never raises the
        ''' other's event.
        ''' </summary>
        Private AltaEnConvocatoriaModalidadOperationCompleted As System.Threading.SendOrPostCallback
        
        Private BajaEnConvocatoriaModalidadOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is True once the credentials were set by hand or the first address was not local.
        ''' It is False only while the local-host default from the constructor is in force. Only the
        ''' Url setter reads it.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Only construction reads the endpoint from settings. An instance returned from here
        ''' already has its address and credential mode fixed before any caller can subscribe to an
        ''' event or start a call.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs first, so MyBase.Url is still Nothing when the next
            ' statement runs the shadowed setter. That setter's first IsLocalFileSystemWebService
            ' check then returns False, and the credential branch inside it is skipped on this
            ' first assignment.
            MyBase.New
            ' The address comes from the application settings, so each deployment points the
            ' client at its own service through configuration. Assigning through Me.Url runs the
            ' shadowed setter, not the base one.
            Me.Url = My.MySettings.Default.SolteVan_ComponentesDeServidor_Avisos_TortafenWSConsultas_WebServiceServiciosExternos
            ' The address is parsed here, after it has been stored. A setting that holds a
            ' relative or malformed address makes System.Uri throw at this point, so the
            ' constructor fails instead of returning a client. Example: a setting with host
            ' localhost and port 8080 takes the True branch, while the same host on port 80 takes
            ' the Else branch.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This assignment goes through the shadowed UseDefaultCredentials setter, which
                ' also sets useDefaultCredentialsSetExplicitly to True as a side effect.
                Me.UseDefaultCredentials = true
                ' Must stay after the line above, because it undoes the flag that the setter just
                ' raised. With the two lines swapped, the flag would end True, and a later move to
                ' a non-local address would keep the default credentials of the running account.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local starting address the flag becomes True. From then on the Url
                ' setter never changes UseDefaultCredentials on this instance, whatever address is
                ' assigned later.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Declared Shadows, not Overrides. Code that reaches this object through a
        ''' SoapHttpClientProtocol or WebClientProtocol variable sets the base Url directly and
        ''' skips the credential handling below. Keep the variable typed as
        ''' WebServiceServiciosExternos when changing the address.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' The getter adds nothing to the base value, so reading Url through a base-class
                ' reference returns the same text.
                Return MyBase.Url
            End Get
            Set
                ' All three checks must hold: the current address is local, the credentials were
                ' never chosen by hand, and the new address is not local. AndAlso stops at the
                ' first False, so the new value is parsed here only when the first two checks
                ' hold. In any other state it is stored without passing through System.Uri in this
                ' setter.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, not the shadowed one, so the flag stays
                    ' False. Example: start on a local address with default credentials on and the
                    ' flag False, then assign a remote address, and the credentials turn off.
                    ' Assign a local address again and they stay off, because nothing in this
                    ' setter turns them back on.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The address changes on every path, and only after the credential decision, which
                ' reads the old address through MyBase.Url. Moving this line above the If would
                ' compare the new address with itself, and the credentials would then never be
                ' turned off.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Also Shadows. Any assignment through this property marks the credentials as chosen by
        ''' hand, even one that repeats the current value. After that the Url setter leaves them
        ''' alone. An assignment through a base-class reference does not set the flag.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Reports the base value, which the Url setter can change without passing through
                ' this property and without touching the flag.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The base value is set first and the flag second, on every assignment, whether or
                ' not the value differs from the current one.
                MyBase.UseDefaultCredentials = value
                ' Once True, the flag stays True for the life of the instance, because only the
                ' constructor ever writes False to it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each event is raised only from its On...OperationCompleted method. Add the handler
        ''' before starting the async call, because a handler added after completion misses that
        ''' result.
        ''' </summary>
        Public Event SincronizarCalendariosCompleted As SincronizarCalendariosCompletedEventHandler
        
        ''' <summary>
        ''' Like every Completed event in this class, it is raised with Me as the sender. One
        ''' handler attached to several client instances can therefore tell them apart by sender.
        ''' This operation sends no parameters, so userState is the only way to tell its concurrent
        ''' calls apart.
        ''' </summary>
        Public Event GetEventosAgendaPublicaTORTAFENCompleted As GetEventosAgendaPublicaTORTAFENCompletedEventHandler
        
        ''' <summary>
        ''' The args for this event are built from invokeArgs.Results. When the call succeeded,
        ''' element 0 of that array holds the Boolean reply.
        ''' </summary>
        Public Event ActualizarEstadoOperacionPasarelaPagosColegiacionCompleted As ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEventHandler
        
        Public Event InsertarNuevaConsultaCompleted As InsertarNuevaConsultaCompletedEventHandler
        
        ''' <summary>
        ''' On success, element 0 of the Results behind this event holds the deserialized DataTable,
        ''' schema included, exactly as the blocking form would return it.
        ''' </summary>
        Public Event CreaEstructuraDTableArchivosRepositorioCompleted As CreaEstructuraDTableArchivosRepositorioCompletedEventHandler
        
        Public Event GetDSetConsultaColexiadoCompleted As GetDSetConsultaColexiadoCompletedEventHandler
        
        Public Event GetNumConsultasPendientesLeerColegiadoCompleted As GetNumConsultasPendientesLeerColegiadoCompletedEventHandler
        
        ''' <summary>
        ''' The Results behind this event carry the decoded byte array at index 0. The whole file
        ''' has been held in memory by the time a handler runs.
        ''' </summary>
        Public Event GetBytesFromIDArchivoRespositorioCompleted As GetBytesFromIDArchivoRespositorioCompletedEventHandler
        
        Public Event GetDSetConsultaExpedienteCompleted As GetDSetConsultaExpedienteCompletedEventHandler
        
        Public Event GetNumConsultasPendientesProcesarUsuarioCompleted As GetNumConsultasPendientesProcesarUsuarioCompletedEventHandler
        
        Public Event GetAmbitoXestionConsultaCompleted As GetAmbitoXestionConsultaCompletedEventHandler
        
        Public Event SincronizarListaMailingCompleted As SincronizarListaMailingCompletedEventHandler
        
        Public Event LanzarAvisosFormacionCompleted As LanzarAvisosFormacionCompletedEventHandler
        
        ''' <summary>
        ''' For this operation the Results array has two entries: the Boolean at index 0 and the
        ''' reply text for sMensaje at index 1.
        ''' </summary>
        Public Event AltaSolicitudParticipacionTelematicaCompleted As AltaSolicitudParticipacionTelematicaCompletedEventHandler
        
        Public Event GetAltasSolicitudParticipacionTelematicaColegiadoCompleted As GetAltasSolicitudParticipacionTelematicaColegiadoCompletedEventHandler
        
        Public Event Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaCompleted As Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaCompletedEventHandler
        
        Public Event GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaCompleted As GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaCompletedEventHandler
        
        Public Event GetNifsConPermisosParaFirmarParticipacionTelematicaCompleted As GetNifsConPermisosParaFirmarParticipacionTelematicaCompletedEventHandler
        
        Public Event GetdSetInfoAsambleasCompleted As GetdSetInfoAsambleasCompletedEventHandler
        
        ''' <summary>
        ''' Handlers of this event are the only place where the async form exposes
        ''' NumMaxRepresentacionesDelegadas, estaAbertoPeriodoRexistro and sMotivoPechadoRexistro,
        ''' at Results indices 1, 2 and 3 in that order.
        ''' </summary>
        Public Event GetdSetInfoAsambleaVotosDelegadosColegiadoCompleted As GetdSetInfoAsambleaVotosDelegadosColegiadoCompletedEventHandler
        
        ''' <summary>
        ''' The Results behind this event hold the Boolean at index 0 and the reply text for
        ''' sMensajeError at index 1.
        ''' </summary>
        Public Event RegistraCompromisoParticipacionTelematicaCompleted As RegistraCompromisoParticipacionTelematicaCompletedEventHandler
        
        ''' <summary>
        ''' Same layout as the previous event: the Boolean at index 0 and the reply text for
        ''' sMensaje at index 1.
        ''' </summary>
        Public Event Tramitacion_InsertaVotoDelegadoCompleted As Tramitacion_InsertaVotoDelegadoCompletedEventHandler
        
        Public Event RegistraBajaVotoDelegadoCompleted As RegistraBajaVotoDelegadoCompletedEventHandler
        
        Public Event ObtenerGruposModalidadesCompleted As ObtenerGruposModalidadesCompletedEventHandler
        
        Public Event AltaEnConvocatoriaModalidadCompleted As AltaEnConvocatoriaModalidadCompletedEventHandler
        
        ''' <summary>
        ''' The last of the twenty-six events, one per operation. Each is raised from exactly one
        ''' private completion method.
        ''' </summary>
        Public Event BajaEnConvocatoriaModalidadCompleted As BajaEnConvocatoriaModalidadCompletedEventHandler
        
        ''' <summary>
        ''' The SOAP action, the request and response namespaces and the Wrapped Literal style
        ''' together fix the XML on the wire. Each parameter name becomes an element name inside a
        ''' wrapper element named after the operation. Renaming a parameter changes the request, and
        ''' the service no longer receives that value. This holds for every operation in this class,
        ''' including parameters with unusual spellings.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SincronizarCalendarios", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SincronizarCalendarios(ByRef slog As String) As Boolean
            ' Invoke finds this method by the name string and reads its attributes, so the string
            ' must equal the method's own name. The reply array holds the return value first, then
            ' each ByRef value in declaration order. Here results(0) is the Boolean and results(1)
            ' is the new slog. The call blocks the calling thread until the reply arrives or
            ' Timeout expires, which is 100 seconds unless changed. A SOAP fault throws
            ' SoapException, and a transport failure throws WebException.
            Dim results() As Object = Me.Invoke("SincronizarCalendarios", New Object() {slog})
            ' slog is sent to the service and also read back from it. The caller's variable is
            ' overwritten with whatever the service returns, whether the Boolean is True or False.
            ' If Invoke throws, this line is never reached and the caller keeps the value it sent.
            slog = CType(results(1),String)
            ' The cast reads the boxed Boolean that Invoke placed first in the reply array. The
            ' ByRef output has already been written by this point.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The async form takes slog by value, so the caller's variable is never updated. The
        ''' returned text exists only in the Results array that the completed event receives.
        ''' </summary>
        Public Overloads Sub SincronizarCalendariosAsync(ByVal slog As String)
            ' Passing Nothing as userState also matters for concurrency. The base class keys its
            ' pending calls by userState, with Nothing counting as one key, so a second call with
            ' a key that is already pending is rejected and not sent.
            Me.SincronizarCalendariosAsync(slog, Nothing)
        End Sub
        
        ''' <summary>
        ''' This overload does the real work for both Async forms. slog is read into the request
        ''' array when this method runs, so changing the caller's variable afterwards does not alter
        ''' what is sent.
        ''' </summary>
        Public Overloads Sub SincronizarCalendariosAsync(ByVal slog As String, ByVal userState As Object)
            ' The callback delegate is created on first use and then shared by every later async
            ' call of this operation on the instance. Concurrent calls are told apart only by
            ' their userState.
            If (Me.SincronizarCalendariosOperationCompleted Is Nothing) Then
                Me.SincronizarCalendariosOperationCompleted = AddressOf Me.OnSincronizarCalendariosOperationCompleted
            End If
            ' Returns before the reply arrives, so the calling thread is free at once. When no
            ' synchronization context was current at the start, as in a console or service
            ' process, the callback runs on a thread-pool thread.
            Me.InvokeAsync("SincronizarCalendarios", New Object() {slog}, Me.SincronizarCalendariosOperationCompleted, userState)
        End Sub
        
        Private Sub OnSincronizarCalendariosOperationCompleted(ByVal arg As Object)
            ' VB keeps the event's subscribers in the hidden field
            ' SincronizarCalendariosCompletedEvent. With no subscriber, the outcome is dropped
            ' here, including any error. A failed async call does not throw; the error arrives in
            ' invokeArgs.Error. This method runs through the SendOrPostCallback, posted to the
            ' synchronization context that was current when the async call started.
            If (Not (Me.SincronizarCalendariosCompletedEvent) Is Nothing) Then
                ' The base class passes an InvokeCompletedEventArgs as the callback's object
                ' argument. This cast unpacks it so that its four values can be copied into the
                ' operation's own event args.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' RaiseEvent runs the handlers one after another on the callback's thread, in the
                ' order they were added. The check above also means no event-args object is built
                ' when nobody listens.
                RaiseEvent SincronizarCalendariosCompleted(Me, New SincronizarCalendariosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The action string travels in the SOAPAction HTTP header. With the Wrapped style and no
        ''' parameters, the request body holds only an empty element named after the operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetEventosAgendaPublicaTORTAFEN", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetEventosAgendaPublicaTORTAFEN() As String
            ' New Object(-1) {} is a zero-length array, because this operation takes no
            ' parameters.
            Dim results() As Object = Me.Invoke("GetEventosAgendaPublicaTORTAFEN", New Object(-1) {})
            ' For this operation the reply array has a single element, the String reply. No ByRef
            ' outputs follow it.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Shorthand for the overload below with Nothing as userState. Calls started here cannot be
        ''' told apart by state in the Completed event.
        ''' </summary>
        Public Overloads Sub GetEventosAgendaPublicaTORTAFENAsync()
            Me.GetEventosAgendaPublicaTORTAFENAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetEventosAgendaPublicaTORTAFENAsync(ByVal userState As Object)
            If (Me.GetEventosAgendaPublicaTORTAFENOperationCompleted Is Nothing) Then
                Me.GetEventosAgendaPublicaTORTAFENOperationCompleted = AddressOf Me.OnGetEventosAgendaPublicaTORTAFENOperationCompleted
            End If
            ' The async request carries no values either, only the empty wrapper element, so every
            ' call of this operation sends the same body.
            Me.InvokeAsync("GetEventosAgendaPublicaTORTAFEN", New Object(-1) {}, Me.GetEventosAgendaPublicaTORTAFENOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetEventosAgendaPublicaTORTAFENOperationCompleted(ByVal arg As Object)
            ' The event's backing field is tested here, not the event name itself, because within
            ' the class VB lets an event be checked for subscribers only through that field.
            If (Not (Me.GetEventosAgendaPublicaTORTAFENCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The sender is Me, and Error, Cancelled and UserState are passed through
                ' unchanged from the base arguments.
                RaiseEvent GetEventosAgendaPublicaTORTAFENCompleted(Me, New GetEventosAgendaPublicaTORTAFENCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This request has five child elements, named cod_operacion, resultado_operacion,
        ''' estatus_banco, precio_total and fecha_cobro after the parameters, in that order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ActualizarEstadoOperacionPasarelaPagosColegiacion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ActualizarEstadoOperacionPasarelaPagosColegiacion(ByVal cod_operacion As String, ByVal resultado_operacion As Integer, ByVal estatus_banco As String, ByVal precio_total As Double, ByVal fecha_cobro As Object) As Boolean
            ' fecha_cobro is typed Object, so the serializer picks its XML type from the runtime
            ' value and marks it with xsi:type. A value whose type the serializer does not know
            ' cannot be sent, and the call fails before any request goes out. precio_total is a
            ' Double and is sent as xsd:double. An amount such as 0.1 therefore travels as its
            ' nearest binary value rather than exactly.
            Dim results() As Object = Me.Invoke("ActualizarEstadoOperacionPasarelaPagosColegiacion", New Object() {cod_operacion, resultado_operacion, estatus_banco, precio_total, fecha_cobro})
            ' The service's Boolean is returned as it is. This client does not interpret a False
            ' reply, so a False comes back as a normal return value rather than an exception.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Both numeric parameters are boxed into the request array. The serializer writes them in
        ''' invariant format, so 12.5 goes out as 12.5 whatever the culture of the calling thread.
        ''' </summary>
        Public Overloads Sub ActualizarEstadoOperacionPasarelaPagosColegiacionAsync(ByVal cod_operacion As String, ByVal resultado_operacion As Integer, ByVal estatus_banco As String, ByVal precio_total As Double, ByVal fecha_cobro As Object)
            Me.ActualizarEstadoOperacionPasarelaPagosColegiacionAsync(cod_operacion, resultado_operacion, estatus_banco, precio_total, fecha_cobro, Nothing)
        End Sub
        
        ''' <summary>
        ''' Takes the same five values plus userState. fecha_cobro is still typed Object here, so
        ''' its XML type is again chosen from the runtime value.
        ''' </summary>
        Public Overloads Sub ActualizarEstadoOperacionPasarelaPagosColegiacionAsync(ByVal cod_operacion As String, ByVal resultado_operacion As Integer, ByVal estatus_banco As String, ByVal precio_total As Double, ByVal fecha_cobro As Object, ByVal userState As Object)
            If (Me.ActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted Is Nothing) Then
                Me.ActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted = AddressOf Me.OnActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted
            End If
            ' The values go in the same order as in the blocking call. If the two arrays ever
            ' differed, the same operation would send different requests depending on which form
            ' was used.
            Me.InvokeAsync("ActualizarEstadoOperacionPasarelaPagosColegiacion", New Object() {cod_operacion, resultado_operacion, estatus_banco, precio_total, fecha_cobro}, Me.ActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted, userState)
        End Sub
        
        Private Sub OnActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted(ByVal arg As Object)
            If (Not (Me.ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Boolean reply reaches handlers through the Results array at index 0, the
                ' same position the blocking form casts.
                RaiseEvent ActualizarEstadoOperacionPasarelaPagosColegiacionCompleted(Me, New ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The wrapper element for this request holds twenty children, one per parameter name, with
        ''' dTableArchivosRepositorio last.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/InsertarNuevaConsulta", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertarNuevaConsulta(ByVal id_consulta As String, ByVal asunto As String, ByVal pregunta As String, ByVal id_ambito As String, ByVal ClienteIdentificador As String, ByVal ClienteNome As String, ByVal ClienteNIF As String, ByVal ClienteEmail As String, ByVal ClienteNumColexiado As String, ByVal CodigoExpediente As String, ByVal numeroDocumento As String, ByVal codigoEstudo As String, ByVal reclamacion_tipo As String, ByVal reclamacion_relacion As String, ByVal reclamacion_primeiraVez As String, ByVal concurso_NumRexistro As String, ByVal concurso_obxeto As String, ByVal concurso_entidadeConvocante As String, ByVal concurso_tipoConsulta As String, ByVal dTableArchivosRepositorio As System.Data.DataTable) As Boolean
            ' The array holds twenty values in the same order as the parameters, and Invoke maps
            ' them to elements by position. Adding, removing or reordering one must match both the
            ' signature and the service. dTableArchivosRepositorio is sent as a DataTable together
            ' with its schema. A DataTable without a TableName cannot be serialized, so the call
            ' fails on this side.
            Dim results() As Object = Me.Invoke("InsertarNuevaConsulta", New Object() {id_consulta, asunto, pregunta, id_ambito, ClienteIdentificador, ClienteNome, ClienteNIF, ClienteEmail, ClienteNumColexiado, CodigoExpediente, numeroDocumento, codigoEstudo, reclamacion_tipo, reclamacion_relacion, reclamacion_primeiraVez, concurso_NumRexistro, concurso_obxeto, concurso_entidadeConvocante, concurso_tipoConsulta, dTableArchivosRepositorio})
            ' The reply is a single Boolean. A False reported by the service comes back as a
            ' return value, while a SOAP fault reply throws from Invoke before this line.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Twenty positional arguments. Swapping two String arguments, for example asunto and
        ''' pregunta, still compiles and sends, and the service then receives each value under the
        ''' other's element name.
        ''' </summary>
        Public Overloads Sub InsertarNuevaConsultaAsync(ByVal id_consulta As String, ByVal asunto As String, ByVal pregunta As String, ByVal id_ambito As String, ByVal ClienteIdentificador As String, ByVal ClienteNome As String, ByVal ClienteNIF As String, ByVal ClienteEmail As String, ByVal ClienteNumColexiado As String, ByVal CodigoExpediente As String, ByVal numeroDocumento As String, ByVal codigoEstudo As String, ByVal reclamacion_tipo As String, ByVal reclamacion_relacion As String, ByVal reclamacion_primeiraVez As String, ByVal concurso_NumRexistro As String, ByVal concurso_obxeto As String, ByVal concurso_entidadeConvocante As String, ByVal concurso_tipoConsulta As String, ByVal dTableArchivosRepositorio As System.Data.DataTable)
            Me.InsertarNuevaConsultaAsync(id_consulta, asunto, pregunta, id_ambito, ClienteIdentificador, ClienteNome, ClienteNIF, ClienteEmail, ClienteNumColexiado, CodigoExpediente, numeroDocumento, codigoEstudo, reclamacion_tipo, reclamacion_relacion, reclamacion_primeiraVez, concurso_NumRexistro, concurso_obxeto, concurso_entidadeConvocante, concurso_tipoConsulta, dTableArchivosRepositorio, Nothing)
        End Sub
        
        ''' <summary>
        ''' The full form adds userState as the twenty-first parameter. All twenty values are read
        ''' into the request array when this method runs.
        ''' </summary>
        Public Overloads Sub InsertarNuevaConsultaAsync(ByVal id_consulta As String, ByVal asunto As String, ByVal pregunta As String, ByVal id_ambito As String, ByVal ClienteIdentificador As String, ByVal ClienteNome As String, ByVal ClienteNIF As String, ByVal ClienteEmail As String, ByVal ClienteNumColexiado As String, ByVal CodigoExpediente As String, ByVal numeroDocumento As String, ByVal codigoEstudo As String, ByVal reclamacion_tipo As String, ByVal reclamacion_relacion As String, ByVal reclamacion_primeiraVez As String, ByVal concurso_NumRexistro As String, ByVal concurso_obxeto As String, ByVal concurso_entidadeConvocante As String, ByVal concurso_tipoConsulta As String, ByVal dTableArchivosRepositorio As System.Data.DataTable, ByVal userState As Object)
            If (Me.InsertarNuevaConsultaOperationCompleted Is Nothing) Then
                Me.InsertarNuevaConsultaOperationCompleted = AddressOf Me.OnInsertarNuevaConsultaOperationCompleted
            End If
            ' The request array matches the blocking call element for element. Only the trailing
            ' callback and userState arguments differ.
            Me.InvokeAsync("InsertarNuevaConsulta", New Object() {id_consulta, asunto, pregunta, id_ambito, ClienteIdentificador, ClienteNome, ClienteNIF, ClienteEmail, ClienteNumColexiado, CodigoExpediente, numeroDocumento, codigoEstudo, reclamacion_tipo, reclamacion_relacion, reclamacion_primeiraVez, concurso_NumRexistro, concurso_obxeto, concurso_entidadeConvocante, concurso_tipoConsulta, dTableArchivosRepositorio}, Me.InsertarNuevaConsultaOperationCompleted, userState)
        End Sub
        
        Private Sub OnInsertarNuevaConsultaOperationCompleted(ByVal arg As Object)
            If (Not (Me.InsertarNuevaConsultaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers read the Boolean from Results index 0. The table that was sent is not
                ' part of the reply.
                RaiseEvent InsertarNuevaConsultaCompleted(Me, New InsertarNuevaConsultaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The request for this operation is an empty wrapper element, and the reply element holds
        ''' the table's schema and its data.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CreaEstructuraDTableArchivosRepositorio", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreaEstructuraDTableArchivosRepositorio() As System.Data.DataTable
            ' Each call returns a new DataTable built from the reply, schema included. Nothing is
            ' cached on this side, so every call is a network round trip.
            Dim results() As Object = Me.Invoke("CreaEstructuraDTableArchivosRepositorio", New Object(-1) {})
            Return CType(results(0),System.Data.DataTable)
        End Function
        
        ''' <summary>
        ''' Starts the request with Nothing as userState. The table arrives only through the
        ''' Completed event.
        ''' </summary>
        Public Overloads Sub CreaEstructuraDTableArchivosRepositorioAsync()
            Me.CreaEstructuraDTableArchivosRepositorioAsync(Nothing)
        End Sub
        
        Public Overloads Sub CreaEstructuraDTableArchivosRepositorioAsync(ByVal userState As Object)
            If (Me.CreaEstructuraDTableArchivosRepositorioOperationCompleted Is Nothing) Then
                Me.CreaEstructuraDTableArchivosRepositorioOperationCompleted = AddressOf Me.OnCreaEstructuraDTableArchivosRepositorioOperationCompleted
            End If
            ' An empty parameter array, like the blocking form. Every call sends an identical
            ' request body.
            Me.InvokeAsync("CreaEstructuraDTableArchivosRepositorio", New Object(-1) {}, Me.CreaEstructuraDTableArchivosRepositorioOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreaEstructuraDTableArchivosRepositorioOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreaEstructuraDTableArchivosRepositorioCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Element 0 of the Results behind this event holds the DataTable, built on the
                ' callback's thread before the handlers run.
                RaiseEvent CreaEstructuraDTableArchivosRepositorioCompleted(Me, New CreaEstructuraDTableArchivosRepositorioCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Four children in the request: id_consulta, ClientenumColexiado, clienteidenficador and
        ''' actualizarLecturaSiAprobada, spelled exactly as declared.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetDSetConsultaColexiado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDSetConsultaColexiado(ByVal id_consulta As String, ByVal ClientenumColexiado As String, ByVal clienteidenficador As String, ByVal actualizarLecturaSiAprobada As Boolean) As System.Data.DataSet
            ' Three Strings then a Boolean. The Boolean is written as xsd:boolean, which appears
            ' in the XML as lowercase true or false.
            Dim results() As Object = Me.Invoke("GetDSetConsultaColexiado", New Object() {id_consulta, ClientenumColexiado, clienteidenficador, actualizarLecturaSiAprobada})
            ' The DataSet comes back with the schema the service wrote, so its table and column
            ' names are whatever the service chose. Code that reads it by name depends on the
            ' service, not on this client.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' Forwards to the full overload with Nothing as userState, so its completion cannot be
        ''' matched to a particular request by state.
        ''' </summary>
        Public Overloads Sub GetDSetConsultaColexiadoAsync(ByVal id_consulta As String, ByVal ClientenumColexiado As String, ByVal clienteidenficador As String, ByVal actualizarLecturaSiAprobada As Boolean)
            Me.GetDSetConsultaColexiadoAsync(id_consulta, ClientenumColexiado, clienteidenficador, actualizarLecturaSiAprobada, Nothing)
        End Sub
        
        Public Overloads Sub GetDSetConsultaColexiadoAsync(ByVal id_consulta As String, ByVal ClientenumColexiado As String, ByVal clienteidenficador As String, ByVal actualizarLecturaSiAprobada As Boolean, ByVal userState As Object)
            If (Me.GetDSetConsultaColexiadoOperationCompleted Is Nothing) Then
                Me.GetDSetConsultaColexiadoOperationCompleted = AddressOf Me.OnGetDSetConsultaColexiadoOperationCompleted
            End If
            ' The same four values in the same order as the blocking form, including the Boolean
            ' that is sent as the last element.
            Me.InvokeAsync("GetDSetConsultaColexiado", New Object() {id_consulta, ClientenumColexiado, clienteidenficador, actualizarLecturaSiAprobada}, Me.GetDSetConsultaColexiadoOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDSetConsultaColexiadoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDSetConsultaColexiadoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers find the DataSet at Results index 0. No ByRef outputs exist for this
                ' operation.
                RaiseEvent GetDSetConsultaColexiadoCompleted(Me, New GetDSetConsultaColexiadoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetNumConsultasPendientesLeerColegiado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetNumConsultasPendientesLeerColegiado(ByVal ClientenumColexiado As String) As Integer
            ' One String goes in and one Integer comes back. The Integer travels as xsd:int, so
            ' its range is that of a 32-bit signed value.
            Dim results() As Object = Me.Invoke("GetNumConsultasPendientesLeerColegiado", New Object() {ClientenumColexiado})
            ' CType unboxes the Integer the serializer read from the reply. A missing or
            ' non-numeric value fails during deserialization, inside Invoke, before this line.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Starts the count request with Nothing as userState.
        ''' </summary>
        Public Overloads Sub GetNumConsultasPendientesLeerColegiadoAsync(ByVal ClientenumColexiado As String)
            Me.GetNumConsultasPendientesLeerColegiadoAsync(ClientenumColexiado, Nothing)
        End Sub
        
        Public Overloads Sub GetNumConsultasPendientesLeerColegiadoAsync(ByVal ClientenumColexiado As String, ByVal userState As Object)
            If (Me.GetNumConsultasPendientesLeerColegiadoOperationCompleted Is Nothing) Then
                Me.GetNumConsultasPendientesLeerColegiadoOperationCompleted = AddressOf Me.OnGetNumConsultasPendientesLeerColegiadoOperationCompleted
            End If
            ' The single String is the whole request. Two calls with different arguments can be
            ' pending at once only if they use different userState values.
            Me.InvokeAsync("GetNumConsultasPendientesLeerColegiado", New Object() {ClientenumColexiado}, Me.GetNumConsultasPendientesLeerColegiadoOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetNumConsultasPendientesLeerColegiadoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetNumConsultasPendientesLeerColegiadoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Integer result arrives boxed at Results index 0.
                RaiseEvent GetNumConsultasPendientesLeerColegiadoCompleted(Me, New GetNumConsultasPendientesLeerColegiadoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The XmlElement attribute on the return type declares that the reply element holds base64
        ''' text. The serializer decodes that text into the byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetBytesFromIDArchivoRespositorio", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBytesFromIDArchivoRespositorio(ByVal id_archivo As Integer) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' id_archivo is an Integer here, sent as xsd:int, so only values from -2147483648 to
            ' 2147483647 can be requested.
            Dim results() As Object = Me.Invoke("GetBytesFromIDArchivoRespositorio", New Object() {id_archivo})
            ' The whole file arrives in memory at once. Base64 turns every 3 bytes into 4
            ' characters, so a 3 MB file travels as about 4 MB of text before decoding.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetBytesFromIDArchivoRespositorioAsync(ByVal id_archivo As Integer)
            ' Forwards to the full overload with Nothing as userState.
            Me.GetBytesFromIDArchivoRespositorioAsync(id_archivo, Nothing)
        End Sub
        
        Public Overloads Sub GetBytesFromIDArchivoRespositorioAsync(ByVal id_archivo As Integer, ByVal userState As Object)
            If (Me.GetBytesFromIDArchivoRespositorioOperationCompleted Is Nothing) Then
                Me.GetBytesFromIDArchivoRespositorioOperationCompleted = AddressOf Me.OnGetBytesFromIDArchivoRespositorioOperationCompleted
            End If
            ' Only the Integer identifier is sent, and the base64 payload comes back in the reply.
            Me.InvokeAsync("GetBytesFromIDArchivoRespositorio", New Object() {id_archivo}, Me.GetBytesFromIDArchivoRespositorioOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetBytesFromIDArchivoRespositorioOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetBytesFromIDArchivoRespositorioCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetBytesFromIDArchivoRespositorioCompleted(Me, New GetBytesFromIDArchivoRespositorioCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetDSetConsultaExpediente", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDSetConsultaExpediente(ByVal expediente_codigo As String) As System.Data.DataSet
            ' One String in, and a DataSet with its own schema back.
            Dim results() As Object = Me.Invoke("GetDSetConsultaExpediente", New Object() {expediente_codigo})
            ' The cast hands over the DataSet that the serializer built from the reply. Each call
            ' builds a new one.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetDSetConsultaExpedienteAsync(ByVal expediente_codigo As String)
            ' Starts the request with Nothing as userState.
            Me.GetDSetConsultaExpedienteAsync(expediente_codigo, Nothing)
        End Sub
        
        Public Overloads Sub GetDSetConsultaExpedienteAsync(ByVal expediente_codigo As String, ByVal userState As Object)
            If (Me.GetDSetConsultaExpedienteOperationCompleted Is Nothing) Then
                Me.GetDSetConsultaExpedienteOperationCompleted = AddressOf Me.OnGetDSetConsultaExpedienteOperationCompleted
            End If
            ' Same single-element request as the blocking form.
            Me.InvokeAsync("GetDSetConsultaExpediente", New Object() {expediente_codigo}, Me.GetDSetConsultaExpedienteOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDSetConsultaExpedienteOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDSetConsultaExpedienteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers read the DataSet at Results index 0.
                RaiseEvent GetDSetConsultaExpedienteCompleted(Me, New GetDSetConsultaExpedienteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetNumConsultasPendientesProcesarUsuario", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetNumConsultasPendientesProcesarUsuario(ByVal usuario As String) As Integer
            ' One String identifies the user, and the reply is a single Integer.
            Dim results() As Object = Me.Invoke("GetNumConsultasPendientesProcesarUsuario", New Object() {usuario})
            ' Unboxes the Integer at index 0. The reply array has no other elements for this
            ' operation.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub GetNumConsultasPendientesProcesarUsuarioAsync(ByVal usuario As String)
            ' Starts the count with Nothing as userState.
            Me.GetNumConsultasPendientesProcesarUsuarioAsync(usuario, Nothing)
        End Sub
        
        Public Overloads Sub GetNumConsultasPendientesProcesarUsuarioAsync(ByVal usuario As String, ByVal userState As Object)
            If (Me.GetNumConsultasPendientesProcesarUsuarioOperationCompleted Is Nothing) Then
                Me.GetNumConsultasPendientesProcesarUsuarioOperationCompleted = AddressOf Me.OnGetNumConsultasPendientesProcesarUsuarioOperationCompleted
            End If
            ' The single String goes out as the only child of the wrapper element.
            Me.InvokeAsync("GetNumConsultasPendientesProcesarUsuario", New Object() {usuario}, Me.GetNumConsultasPendientesProcesarUsuarioOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetNumConsultasPendientesProcesarUsuarioOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetNumConsultasPendientesProcesarUsuarioCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Integer result sits at Results index 0 of the args.
                RaiseEvent GetNumConsultasPendientesProcesarUsuarioCompleted(Me, New GetNumConsultasPendientesProcesarUsuarioCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAmbitoXestionConsulta", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAmbitoXestionConsulta(ByVal id_consulta As String, ByVal codigoSubConsulta As String, ByVal id_colexiado As String) As String
            ' Three strings are sent in this order and one String is read back from results(0).
            Dim results() As Object = Me.Invoke("GetAmbitoXestionConsulta", New Object() {id_consulta, codigoSubConsulta, id_colexiado})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards the three Strings with Nothing as userState.
        ''' </summary>
        Public Overloads Sub GetAmbitoXestionConsultaAsync(ByVal id_consulta As String, ByVal codigoSubConsulta As String, ByVal id_colexiado As String)
            Me.GetAmbitoXestionConsultaAsync(id_consulta, codigoSubConsulta, id_colexiado, Nothing)
        End Sub
        
        Public Overloads Sub GetAmbitoXestionConsultaAsync(ByVal id_consulta As String, ByVal codigoSubConsulta As String, ByVal id_colexiado As String, ByVal userState As Object)
            If (Me.GetAmbitoXestionConsultaOperationCompleted Is Nothing) Then
                Me.GetAmbitoXestionConsultaOperationCompleted = AddressOf Me.OnGetAmbitoXestionConsultaOperationCompleted
            End If
            ' The three values keep the order of the blocking call, which is also the order of the
            ' request's child elements.
            Me.InvokeAsync("GetAmbitoXestionConsulta", New Object() {id_consulta, codigoSubConsulta, id_colexiado}, Me.GetAmbitoXestionConsultaOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAmbitoXestionConsultaOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAmbitoXestionConsultaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The String result is at Results index 0.
                RaiseEvent GetAmbitoXestionConsultaCompleted(Me, New GetAmbitoXestionConsultaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SincronizarListaMailing", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SincronizarListaMailing() As Boolean
            ' No input is sent, so the outcome depends only on the service. The Boolean is all
            ' that comes back. If the service takes longer than Timeout, Invoke throws a
            ' WebException, and this client cannot tell whether the work on the service side
            ' finished.
            Dim results() As Object = Me.Invoke("SincronizarListaMailing", New Object(-1) {})
            ' Unboxes the single Boolean reply.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SincronizarListaMailingAsync()
            ' Starts the parameterless call with Nothing as userState.
            Me.SincronizarListaMailingAsync(Nothing)
        End Sub
        
        Public Overloads Sub SincronizarListaMailingAsync(ByVal userState As Object)
            If (Me.SincronizarListaMailingOperationCompleted Is Nothing) Then
                Me.SincronizarListaMailingOperationCompleted = AddressOf Me.OnSincronizarListaMailingOperationCompleted
            End If
            ' Sends the same empty body as the blocking form. Completion arrives through
            ' SincronizarListaMailingCompleted.
            Me.InvokeAsync("SincronizarListaMailing", New Object(-1) {}, Me.SincronizarListaMailingOperationCompleted, userState)
        End Sub
        
        Private Sub OnSincronizarListaMailingOperationCompleted(ByVal arg As Object)
            If (Not (Me.SincronizarListaMailingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SincronizarListaMailingCompleted(Me, New SincronizarListaMailingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LanzarAvisosFormacion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LanzarAvisosFormacion() As Boolean
            ' Another parameterless operation that returns only a Boolean. A long-running reply is
            ' bounded by Timeout in the same way as SincronizarListaMailing.
            Dim results() As Object = Me.Invoke("LanzarAvisosFormacion", New Object(-1) {})
            ' Unboxes the single Boolean reply.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub LanzarAvisosFormacionAsync()
            ' Starts the call with Nothing as userState.
            Me.LanzarAvisosFormacionAsync(Nothing)
        End Sub
        
        Public Overloads Sub LanzarAvisosFormacionAsync(ByVal userState As Object)
            If (Me.LanzarAvisosFormacionOperationCompleted Is Nothing) Then
                Me.LanzarAvisosFormacionOperationCompleted = AddressOf Me.OnLanzarAvisosFormacionOperationCompleted
            End If
            ' Empty request body, with completion delivered through
            ' LanzarAvisosFormacionCompleted.
            Me.InvokeAsync("LanzarAvisosFormacion", New Object(-1) {}, Me.LanzarAvisosFormacionOperationCompleted, userState)
        End Sub
        
        Private Sub OnLanzarAvisosFormacionOperationCompleted(ByVal arg As Object)
            If (Not (Me.LanzarAvisosFormacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LanzarAvisosFormacionCompleted(Me, New LanzarAvisosFormacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The XmlElement attribute on oBytesArchivoPDF makes that parameter travel as base64 text
        ''' inside its element, so the request is about four thirds the size of the file plus the
        ''' other elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AltaSolicitudParticipacionTelematica", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AltaSolicitudParticipacionTelematica(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal oBytesArchivoPDF() As Byte, ByRef sMensaje As String, ByVal usuarioGestion As String, ByVal tipo_gestion As tiposGestiones) As Boolean
            ' Four values are sent: the PDF bytes, the current sMensaje, usuarioGestion and
            ' tipo_gestion. sMensaje is sent as well as read back, because it is ByRef in this
            ' signature.
            Dim results() As Object = Me.Invoke("AltaSolicitudParticipacionTelematica", New Object() {oBytesArchivoPDF, sMensaje, usuarioGestion, tipo_gestion})
            ' This assignment happens only after a successful Invoke, so a thrown exception leaves
            ' sMensaje as the caller passed it.
            sMensaje = CType(results(1),String)
            ' The Boolean is cast after sMensaje has been updated, so a caller that checks the
            ' return value already has the service's message.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' sMensaje is taken ByVal here, so text the caller passes is sent to the service. The
        ''' service's reply text is reachable only at Results index 1 in the Completed event.
        ''' </summary>
        Public Overloads Sub AltaSolicitudParticipacionTelematicaAsync(ByVal oBytesArchivoPDF() As Byte, ByVal sMensaje As String, ByVal usuarioGestion As String, ByVal tipo_gestion As tiposGestiones)
            Me.AltaSolicitudParticipacionTelematicaAsync(oBytesArchivoPDF, sMensaje, usuarioGestion, tipo_gestion, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same four values plus userState. tipo_gestion is written by the serializer according to
        ''' its declared type, as in the blocking form.
        ''' </summary>
        Public Overloads Sub AltaSolicitudParticipacionTelematicaAsync(ByVal oBytesArchivoPDF() As Byte, ByVal sMensaje As String, ByVal usuarioGestion As String, ByVal tipo_gestion As tiposGestiones, ByVal userState As Object)
            If (Me.AltaSolicitudParticipacionTelematicaOperationCompleted Is Nothing) Then
                Me.AltaSolicitudParticipacionTelematicaOperationCompleted = AddressOf Me.OnAltaSolicitudParticipacionTelematicaOperationCompleted
            End If
            ' The request array keeps the order of the blocking call, with sMensaje in second
            ' place.
            Me.InvokeAsync("AltaSolicitudParticipacionTelematica", New Object() {oBytesArchivoPDF, sMensaje, usuarioGestion, tipo_gestion}, Me.AltaSolicitudParticipacionTelematicaOperationCompleted, userState)
        End Sub
        
        Private Sub OnAltaSolicitudParticipacionTelematicaOperationCompleted(ByVal arg As Object)
            If (Not (Me.AltaSolicitudParticipacionTelematicaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AltaSolicitudParticipacionTelematicaCompleted(Me, New AltaSolicitudParticipacionTelematicaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The single child element is id_colegiado, an Integer in this operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAltasSolicitudParticipacionTelematicaColegiado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAltasSolicitudParticipacionTelematicaColegiado(ByVal id_colegiado As Integer) As System.Data.DataSet
            ' id_colegiado is an Integer here, and the reply is read back as a DataSet together
            ' with its schema.
            Dim results() As Object = Me.Invoke("GetAltasSolicitudParticipacionTelematicaColegiado", New Object() {id_colegiado})
            ' Each call returns a new DataSet built from the reply.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetAltasSolicitudParticipacionTelematicaColegiadoAsync(ByVal id_colegiado As Integer)
            ' Forwards the Integer with Nothing as userState.
            Me.GetAltasSolicitudParticipacionTelematicaColegiadoAsync(id_colegiado, Nothing)
        End Sub
        
        Public Overloads Sub GetAltasSolicitudParticipacionTelematicaColegiadoAsync(ByVal id_colegiado As Integer, ByVal userState As Object)
            If (Me.GetAltasSolicitudParticipacionTelematicaColegiadoOperationCompleted Is Nothing) Then
                Me.GetAltasSolicitudParticipacionTelematicaColegiadoOperationCompleted = AddressOf Me.OnGetAltasSolicitudParticipacionTelematicaColegiadoOperationCompleted
            End If
            ' The Integer is boxed into the one-element request array.
            Me.InvokeAsync("GetAltasSolicitudParticipacionTelematicaColegiado", New Object() {id_colegiado}, Me.GetAltasSolicitudParticipacionTelematicaColegiadoOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAltasSolicitudParticipacionTelematicaColegiadoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAltasSolicitudParticipacionTelematicaColegiadoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAltasSolicitudParticipacionTelematicaColegiadoCompleted(Me, New GetAltasSolicitudParticipacionTelematicaColegiadoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' No parameters are sent. The action string and the Invoke name below must both keep the
        ''' full long name for the service to match the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTel" & _ 
            "ematica", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematica() As System.Data.DataSet
            ' The operation name string is long and must match the method name exactly. The
            ' attribute above splits the SOAP action over two lines, but it is still one string.
            Dim results() As Object = Me.Invoke("Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematica", New Object(-1) {})
            ' The DataSet reply is cast from index 0. There are no other reply values.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaAsync()
            ' Starts the parameterless call with Nothing as userState.
            Me.Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaAsync(Nothing)
        End Sub
        
        Public Overloads Sub Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaAsync(ByVal userState As Object)
            If (Me.Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaOperationCompleted Is Nothing) Then
                Me.Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaOperationCompleted = AddressOf Me.OnTramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaOperationCompleted
            End If
            ' The async request uses the same long operation name and an empty parameter array.
            Me.InvokeAsync("Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematica", New Object(-1) {}, Me.Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaOperationCompleted, userState)
        End Sub
        
        Private Sub OnTramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaOperationCompleted(ByVal arg As Object)
            If (Not (Me.Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers read the DataSet at Results index 0.
                RaiseEvent Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaCompleted(Me, New Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The reply element for this operation carries base64 text, which is decoded into the
        ''' returned byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematica", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematica(ByVal id_colegiado As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' id_colegiado is a String here, while
            ' GetAltasSolicitudParticipacionTelematicaColegiado takes an Integer. The same element
            ' name is written as xsd:string in one request and as xsd:int in the other.
            Dim results() As Object = Me.Invoke("GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematica", New Object() {id_colegiado})
            ' The decoded bytes are returned whole. Base64 makes the reply about a third larger on
            ' the wire than the file itself.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaAsync(ByVal id_colegiado As String)
            ' Forwards the String with Nothing as userState.
            Me.GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaAsync(id_colegiado, Nothing)
        End Sub
        
        Public Overloads Sub GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaAsync(ByVal id_colegiado As String, ByVal userState As Object)
            If (Me.GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaOperationCompleted Is Nothing) Then
                Me.GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaOperationCompleted = AddressOf Me.OnGetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaOperationCompleted
            End If
            ' The one-element request matches the blocking form.
            Me.InvokeAsync("GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematica", New Object() {id_colegiado}, Me.GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaCompleted(Me, New GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetNifsConPermisosParaFirmarParticipacionTelematica", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetNifsConPermisosParaFirmarParticipacionTelematica() As String
            ' No input is sent, and the reply is one String. Any structure inside that text is for
            ' the caller to parse.
            Dim results() As Object = Me.Invoke("GetNifsConPermisosParaFirmarParticipacionTelematica", New Object(-1) {})
            ' Casts the single String reply.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetNifsConPermisosParaFirmarParticipacionTelematicaAsync()
            ' Starts the call with Nothing as userState.
            Me.GetNifsConPermisosParaFirmarParticipacionTelematicaAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetNifsConPermisosParaFirmarParticipacionTelematicaAsync(ByVal userState As Object)
            If (Me.GetNifsConPermisosParaFirmarParticipacionTelematicaOperationCompleted Is Nothing) Then
                Me.GetNifsConPermisosParaFirmarParticipacionTelematicaOperationCompleted = AddressOf Me.OnGetNifsConPermisosParaFirmarParticipacionTelematicaOperationCompleted
            End If
            ' Sends an empty body, and the String arrives at Results index 0 of the Completed
            ' event.
            Me.InvokeAsync("GetNifsConPermisosParaFirmarParticipacionTelematica", New Object(-1) {}, Me.GetNifsConPermisosParaFirmarParticipacionTelematicaOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetNifsConPermisosParaFirmarParticipacionTelematicaOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetNifsConPermisosParaFirmarParticipacionTelematicaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetNifsConPermisosParaFirmarParticipacionTelematicaCompleted(Me, New GetNifsConPermisosParaFirmarParticipacionTelematicaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetdSetInfoAsambleas", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetdSetInfoAsambleas() As System.Data.DataSet
            ' Parameterless, and the reply is a DataSet with its schema.
            Dim results() As Object = Me.Invoke("GetdSetInfoAsambleas", New Object(-1) {})
            ' Returns the DataSet built from the reply. Each call builds a new one.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetdSetInfoAsambleasAsync()
            ' Starts the call with Nothing as userState.
            Me.GetdSetInfoAsambleasAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetdSetInfoAsambleasAsync(ByVal userState As Object)
            If (Me.GetdSetInfoAsambleasOperationCompleted Is Nothing) Then
                Me.GetdSetInfoAsambleasOperationCompleted = AddressOf Me.OnGetdSetInfoAsambleasOperationCompleted
            End If
            ' Sends an empty body, and the DataSet arrives at Results index 0.
            Me.InvokeAsync("GetdSetInfoAsambleas", New Object(-1) {}, Me.GetdSetInfoAsambleasOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetdSetInfoAsambleasOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetdSetInfoAsambleasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetdSetInfoAsambleasCompleted(Me, New GetdSetInfoAsambleasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The request has five children: id_asamblea, id_colegiado_delegado and the three ByRef
        ''' parameters. The reply carries the DataSet and the three outputs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetdSetInfoAsambleaVotosDelegadosColegiado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetdSetInfoAsambleaVotosDelegadosColegiado(ByVal id_asamblea As String, ByVal id_colegiado_delegado As String, ByRef NumMaxRepresentacionesDelegadas As Integer, ByRef estaAbertoPeriodoRexistro As Boolean, ByRef sMotivoPechadoRexistro As String) As System.Data.DataSet
            ' Five values go out: the two inputs and the current values of the three ByRef
            ' parameters. Those three are sent even though their replacements come back in the
            ' reply.
            Dim results() As Object = Me.Invoke("GetdSetInfoAsambleaVotosDelegadosColegiado", New Object() {id_asamblea, id_colegiado_delegado, NumMaxRepresentacionesDelegadas, estaAbertoPeriodoRexistro, sMotivoPechadoRexistro})
            ' Index 1 is the first ByRef parameter in declaration order, followed by 2 and 3, with
            ' the return value at 0. Reordering the ByRef parameters in the signature without
            ' moving these indices would hand each variable another output's value.
            NumMaxRepresentacionesDelegadas = CType(results(1),Integer)
            ' The Boolean at index 2 replaces the caller's estaAbertoPeriodoRexistro, whatever
            ' value the caller sent.
            estaAbertoPeriodoRexistro = CType(results(2),Boolean)
            ' The String at index 3 replaces the caller's sMotivoPechadoRexistro. The caller
            ' therefore sees the service's text, not its own.
            sMotivoPechadoRexistro = CType(results(3),String)
            ' The three ByRef assignments above run before the DataSet is returned. The caller
            ' therefore sees all four outputs together, or none of them if Invoke throws.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' These parameters are taken by value here, so none of the three outputs reach the
        ''' caller's variables. They appear only in the Results array passed to the completed event,
        ''' at the same indices as in the synchronous call.
        ''' </summary>
        Public Overloads Sub GetdSetInfoAsambleaVotosDelegadosColegiadoAsync(ByVal id_asamblea As String, ByVal id_colegiado_delegado As String, ByVal NumMaxRepresentacionesDelegadas As Integer, ByVal estaAbertoPeriodoRexistro As Boolean, ByVal sMotivoPechadoRexistro As String)
            ' All three output parameters still have to be supplied, because they are part of the
            ' request, even though nothing comes back into them.
            Me.GetdSetInfoAsambleaVotosDelegadosColegiadoAsync(id_asamblea, id_colegiado_delegado, NumMaxRepresentacionesDelegadas, estaAbertoPeriodoRexistro, sMotivoPechadoRexistro, Nothing)
        End Sub
        
        Public Overloads Sub GetdSetInfoAsambleaVotosDelegadosColegiadoAsync(ByVal id_asamblea As String, ByVal id_colegiado_delegado As String, ByVal NumMaxRepresentacionesDelegadas As Integer, ByVal estaAbertoPeriodoRexistro As Boolean, ByVal sMotivoPechadoRexistro As String, ByVal userState As Object)
            If (Me.GetdSetInfoAsambleaVotosDelegadosColegiadoOperationCompleted Is Nothing) Then
                Me.GetdSetInfoAsambleaVotosDelegadosColegiadoOperationCompleted = AddressOf Me.OnGetdSetInfoAsambleaVotosDelegadosColegiadoOperationCompleted
            End If
            ' The request array holds the same five values in the same order as the blocking form.
            Me.InvokeAsync("GetdSetInfoAsambleaVotosDelegadosColegiado", New Object() {id_asamblea, id_colegiado_delegado, NumMaxRepresentacionesDelegadas, estaAbertoPeriodoRexistro, sMotivoPechadoRexistro}, Me.GetdSetInfoAsambleaVotosDelegadosColegiadoOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetdSetInfoAsambleaVotosDelegadosColegiadoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetdSetInfoAsambleaVotosDelegadosColegiadoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The four-entry Results array reaches handlers unchanged, with the DataSet first
                ' and the three outputs after it.
                RaiseEvent GetdSetInfoAsambleaVotosDelegadosColegiadoCompleted(Me, New GetdSetInfoAsambleaVotosDelegadosColegiadoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The XmlElement attribute on oBytesArchivoCompromisoFirmado sends the signed file as
        ''' base64 text inside its element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RegistraCompromisoParticipacionTelematica", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RegistraCompromisoParticipacionTelematica(ByVal id_compromiso As Integer, ByVal id_colegiado As Integer, ByVal ultima_modificacion_usuario As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal oBytesArchivoCompromisoFirmado() As Byte, ByRef sMensajeError As String) As Boolean
            ' sMensajeError is sent too, in fifth place, and its reply value replaces the caller's
            ' variable on the next line. The two Integers go out as xsd:int.
            Dim results() As Object = Me.Invoke("RegistraCompromisoParticipacionTelematica", New Object() {id_compromiso, id_colegiado, ultima_modificacion_usuario, oBytesArchivoCompromisoFirmado, sMensajeError})
            ' Assigned before the Boolean is returned, so a False return already has its message
            ' in sMensajeError.
            sMensajeError = CType(results(1),String)
            ' Unboxes the Boolean at index 0.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub RegistraCompromisoParticipacionTelematicaAsync(ByVal id_compromiso As Integer, ByVal id_colegiado As Integer, ByVal ultima_modificacion_usuario As String, ByVal oBytesArchivoCompromisoFirmado() As Byte, ByVal sMensajeError As String)
            ' sMensajeError is ByVal here. Its reply text appears only at Results index 1 of the
            ' Completed event.
            Me.RegistraCompromisoParticipacionTelematicaAsync(id_compromiso, id_colegiado, ultima_modificacion_usuario, oBytesArchivoCompromisoFirmado, sMensajeError, Nothing)
        End Sub
        
        Public Overloads Sub RegistraCompromisoParticipacionTelematicaAsync(ByVal id_compromiso As Integer, ByVal id_colegiado As Integer, ByVal ultima_modificacion_usuario As String, ByVal oBytesArchivoCompromisoFirmado() As Byte, ByVal sMensajeError As String, ByVal userState As Object)
            If (Me.RegistraCompromisoParticipacionTelematicaOperationCompleted Is Nothing) Then
                Me.RegistraCompromisoParticipacionTelematicaOperationCompleted = AddressOf Me.OnRegistraCompromisoParticipacionTelematicaOperationCompleted
            End If
            ' The five values keep the order of the blocking call.
            Me.InvokeAsync("RegistraCompromisoParticipacionTelematica", New Object() {id_compromiso, id_colegiado, ultima_modificacion_usuario, oBytesArchivoCompromisoFirmado, sMensajeError}, Me.RegistraCompromisoParticipacionTelematicaOperationCompleted, userState)
        End Sub
        
        Private Sub OnRegistraCompromisoParticipacionTelematicaOperationCompleted(ByVal arg As Object)
            If (Not (Me.RegistraCompromisoParticipacionTelematicaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegistraCompromisoParticipacionTelematicaCompleted(Me, New RegistraCompromisoParticipacionTelematicaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Tramitacion_InsertaVotoDelegado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Tramitacion_InsertaVotoDelegado(ByVal id_asamblea As String, ByVal id_colegiado_delegado As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal oBytesArchivoPDF() As Byte, ByRef sMensaje As String, ByVal usuarioGestion As String) As Boolean
            ' Five values go out, with sMensaje in fourth place. The PDF bytes travel as base64
            ' text.
            Dim results() As Object = Me.Invoke("Tramitacion_InsertaVotoDelegado", New Object() {id_asamblea, id_colegiado_delegado, oBytesArchivoPDF, sMensaje, usuarioGestion})
            ' Updated only when Invoke returns normally, and before the Boolean is read.
            sMensaje = CType(results(1),String)
            ' Unboxes the Boolean at index 0.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub Tramitacion_InsertaVotoDelegadoAsync(ByVal id_asamblea As String, ByVal id_colegiado_delegado As String, ByVal oBytesArchivoPDF() As Byte, ByVal sMensaje As String, ByVal usuarioGestion As String)
            ' sMensaje is ByVal here, so the service's reply text is found only at Results index 1
            ' of the event.
            Me.Tramitacion_InsertaVotoDelegadoAsync(id_asamblea, id_colegiado_delegado, oBytesArchivoPDF, sMensaje, usuarioGestion, Nothing)
        End Sub
        
        Public Overloads Sub Tramitacion_InsertaVotoDelegadoAsync(ByVal id_asamblea As String, ByVal id_colegiado_delegado As String, ByVal oBytesArchivoPDF() As Byte, ByVal sMensaje As String, ByVal usuarioGestion As String, ByVal userState As Object)
            If (Me.Tramitacion_InsertaVotoDelegadoOperationCompleted Is Nothing) Then
                Me.Tramitacion_InsertaVotoDelegadoOperationCompleted = AddressOf Me.OnTramitacion_InsertaVotoDelegadoOperationCompleted
            End If
            ' Same five-element array as the blocking form.
            Me.InvokeAsync("Tramitacion_InsertaVotoDelegado", New Object() {id_asamblea, id_colegiado_delegado, oBytesArchivoPDF, sMensaje, usuarioGestion}, Me.Tramitacion_InsertaVotoDelegadoOperationCompleted, userState)
        End Sub
        
        Private Sub OnTramitacion_InsertaVotoDelegadoOperationCompleted(ByVal arg As Object)
            If (Not (Me.Tramitacion_InsertaVotoDelegadoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent Tramitacion_InsertaVotoDelegadoCompleted(Me, New Tramitacion_InsertaVotoDelegadoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RegistraBajaVotoDelegado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RegistraBajaVotoDelegado(ByVal id_asamblea As Integer, ByVal id_colegiado_delegador As String, ByVal id_colegiado_delegado As String, ByVal usuario_registro As String) As Boolean
            ' id_asamblea is an Integer in this operation, although
            ' Tramitacion_InsertaVotoDelegado and GetdSetInfoAsambleaVotosDelegadosColegiado take
            ' it as a String. A caller that holds it as text has to convert it before this call.
            Dim results() As Object = Me.Invoke("RegistraBajaVotoDelegado", New Object() {id_asamblea, id_colegiado_delegador, id_colegiado_delegado, usuario_registro})
            ' The Boolean at index 0 is the only reply value.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub RegistraBajaVotoDelegadoAsync(ByVal id_asamblea As Integer, ByVal id_colegiado_delegador As String, ByVal id_colegiado_delegado As String, ByVal usuario_registro As String)
            ' Forwards the four values with Nothing as userState.
            Me.RegistraBajaVotoDelegadoAsync(id_asamblea, id_colegiado_delegador, id_colegiado_delegado, usuario_registro, Nothing)
        End Sub
        
        Public Overloads Sub RegistraBajaVotoDelegadoAsync(ByVal id_asamblea As Integer, ByVal id_colegiado_delegador As String, ByVal id_colegiado_delegado As String, ByVal usuario_registro As String, ByVal userState As Object)
            If (Me.RegistraBajaVotoDelegadoOperationCompleted Is Nothing) Then
                Me.RegistraBajaVotoDelegadoOperationCompleted = AddressOf Me.OnRegistraBajaVotoDelegadoOperationCompleted
            End If
            ' The four values keep the order of the blocking call: the Integer first, then three
            ' Strings.
            Me.InvokeAsync("RegistraBajaVotoDelegado", New Object() {id_asamblea, id_colegiado_delegador, id_colegiado_delegado, usuario_registro}, Me.RegistraBajaVotoDelegadoOperationCompleted, userState)
        End Sub
        
        Private Sub OnRegistraBajaVotoDelegadoOperationCompleted(ByVal arg As Object)
            If (Not (Me.RegistraBajaVotoDelegadoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RegistraBajaVotoDelegadoCompleted(Me, New RegistraBajaVotoDelegadoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ObtenerGruposModalidades", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ObtenerGruposModalidades(ByVal id_convocatoria_grupo As String, ByVal titulo_convocatoria_grupo As String, ByVal id_tipo_convocatoria_grupo As String, ByVal Grupos_Vigentes As String, ByVal id_convocatoria_modalidad As String, ByVal titulo_convocatoria_modalidad As String, ByVal Modalidades_Vigentes As String, ByVal Modalidades_Abiertas_Or_Pendientes_Abrir As String, ByVal bIncluirInscritos As Boolean, ByVal id_colegiado As String, ByVal Id_Estatus_Inscrito As String) As System.Data.DataSet
            ' The array holds eleven values in signature order. Every filter is a String except
            ' bIncluirInscritos, and each value is sent exactly as given, with no conversion on
            ' this side.
            Dim results() As Object = Me.Invoke("ObtenerGruposModalidades", New Object() {id_convocatoria_grupo, titulo_convocatoria_grupo, id_tipo_convocatoria_grupo, Grupos_Vigentes, id_convocatoria_modalidad, titulo_convocatoria_modalidad, Modalidades_Vigentes, Modalidades_Abiertas_Or_Pendientes_Abrir, bIncluirInscritos, id_colegiado, Id_Estatus_Inscrito})
            ' The DataSet reply is cast from index 0. Which rows it holds is decided entirely by
            ' the service from the eleven values sent.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub ObtenerGruposModalidadesAsync(ByVal id_convocatoria_grupo As String, ByVal titulo_convocatoria_grupo As String, ByVal id_tipo_convocatoria_grupo As String, ByVal Grupos_Vigentes As String, ByVal id_convocatoria_modalidad As String, ByVal titulo_convocatoria_modalidad As String, ByVal Modalidades_Vigentes As String, ByVal Modalidades_Abiertas_Or_Pendientes_Abrir As String, ByVal bIncluirInscritos As Boolean, ByVal id_colegiado As String, ByVal Id_Estatus_Inscrito As String)
            ' Forwards all eleven filters with Nothing as userState.
            Me.ObtenerGruposModalidadesAsync(id_convocatoria_grupo, titulo_convocatoria_grupo, id_tipo_convocatoria_grupo, Grupos_Vigentes, id_convocatoria_modalidad, titulo_convocatoria_modalidad, Modalidades_Vigentes, Modalidades_Abiertas_Or_Pendientes_Abrir, bIncluirInscritos, id_colegiado, Id_Estatus_Inscrito, Nothing)
        End Sub
        
        Public Overloads Sub ObtenerGruposModalidadesAsync(ByVal id_convocatoria_grupo As String, ByVal titulo_convocatoria_grupo As String, ByVal id_tipo_convocatoria_grupo As String, ByVal Grupos_Vigentes As String, ByVal id_convocatoria_modalidad As String, ByVal titulo_convocatoria_modalidad As String, ByVal Modalidades_Vigentes As String, ByVal Modalidades_Abiertas_Or_Pendientes_Abrir As String, ByVal bIncluirInscritos As Boolean, ByVal id_colegiado As String, ByVal Id_Estatus_Inscrito As String, ByVal userState As Object)
            If (Me.ObtenerGruposModalidadesOperationCompleted Is Nothing) Then
                Me.ObtenerGruposModalidadesOperationCompleted = AddressOf Me.OnObtenerGruposModalidadesOperationCompleted
            End If
            ' The eleven-element array must stay in step with the blocking form. A value moved in
            ' one array but not in the other would make the two forms send different requests.
            Me.InvokeAsync("ObtenerGruposModalidades", New Object() {id_convocatoria_grupo, titulo_convocatoria_grupo, id_tipo_convocatoria_grupo, Grupos_Vigentes, id_convocatoria_modalidad, titulo_convocatoria_modalidad, Modalidades_Vigentes, Modalidades_Abiertas_Or_Pendientes_Abrir, bIncluirInscritos, id_colegiado, Id_Estatus_Inscrito}, Me.ObtenerGruposModalidadesOperationCompleted, userState)
        End Sub
        
        Private Sub OnObtenerGruposModalidadesOperationCompleted(ByVal arg As Object)
            If (Not (Me.ObtenerGruposModalidadesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers read the DataSet at Results index 0.
                RaiseEvent ObtenerGruposModalidadesCompleted(Me, New ObtenerGruposModalidadesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AltaEnConvocatoriaModalidad", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AltaEnConvocatoriaModalidad(ByVal id_convocatoria_modalidad As String, ByVal id_colegiado As String, ByVal sError As String, ByVal bNotificar As String, ByVal sUsuarioAuditoria As String) As Boolean
            ' sError is ByVal, so it is only sent, and the Boolean at results(0) is the only
            ' output. bNotificar is a String, so it is sent as whatever text the caller passes,
            ' not as xsd:boolean.
            Dim results() As Object = Me.Invoke("AltaEnConvocatoriaModalidad", New Object() {id_convocatoria_modalidad, id_colegiado, sError, bNotificar, sUsuarioAuditoria})
            ' Unboxes the Boolean reply.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub AltaEnConvocatoriaModalidadAsync(ByVal id_convocatoria_modalidad As String, ByVal id_colegiado As String, ByVal sError As String, ByVal bNotificar As String, ByVal sUsuarioAuditoria As String)
            ' Forwards the five Strings with Nothing as userState.
            Me.AltaEnConvocatoriaModalidadAsync(id_convocatoria_modalidad, id_colegiado, sError, bNotificar, sUsuarioAuditoria, Nothing)
        End Sub
        
        Public Overloads Sub AltaEnConvocatoriaModalidadAsync(ByVal id_convocatoria_modalidad As String, ByVal id_colegiado As String, ByVal sError As String, ByVal bNotificar As String, ByVal sUsuarioAuditoria As String, ByVal userState As Object)
            If (Me.AltaEnConvocatoriaModalidadOperationCompleted Is Nothing) Then
                Me.AltaEnConvocatoriaModalidadOperationCompleted = AddressOf Me.OnAltaEnConvocatoriaModalidadOperationCompleted
            End If
            ' The request array has the same five Strings in the same order.
            Me.InvokeAsync("AltaEnConvocatoriaModalidad", New Object() {id_convocatoria_modalidad, id_colegiado, sError, bNotificar, sUsuarioAuditoria}, Me.AltaEnConvocatoriaModalidadOperationCompleted, userState)
        End Sub
        
        Private Sub OnAltaEnConvocatoriaModalidadOperationCompleted(ByVal arg As Object)
            If (Not (Me.AltaEnConvocatoriaModalidadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AltaEnConvocatoriaModalidadCompleted(Me, New AltaEnConvocatoriaModalidadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/BajaEnConvocatoriaModalidad", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BajaEnConvocatoriaModalidad(ByVal id_convocatoria_modalidad As String, ByVal id_colegiado As String, ByVal sError As String, ByVal bNotificar As String, ByVal sUsuarioAuditoria As String) As Boolean
            ' Same five parameters, in the same order, as AltaEnConvocatoriaModalidad. The two
            ' differ only in the operation name and SOAP action, so calling the wrong method sends
            ' the other operation's request with identical data.
            Dim results() As Object = Me.Invoke("BajaEnConvocatoriaModalidad", New Object() {id_convocatoria_modalidad, id_colegiado, sError, bNotificar, sUsuarioAuditoria})
            ' Unboxes the Boolean reply, the only output of this operation.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub BajaEnConvocatoriaModalidadAsync(ByVal id_convocatoria_modalidad As String, ByVal id_colegiado As String, ByVal sError As String, ByVal bNotificar As String, ByVal sUsuarioAuditoria As String)
            ' Forwards the five Strings with Nothing as userState.
            Me.BajaEnConvocatoriaModalidadAsync(id_convocatoria_modalidad, id_colegiado, sError, bNotificar, sUsuarioAuditoria, Nothing)
        End Sub
        
        Public Overloads Sub BajaEnConvocatoriaModalidadAsync(ByVal id_convocatoria_modalidad As String, ByVal id_colegiado As String, ByVal sError As String, ByVal bNotificar As String, ByVal sUsuarioAuditoria As String, ByVal userState As Object)
            If (Me.BajaEnConvocatoriaModalidadOperationCompleted Is Nothing) Then
                Me.BajaEnConvocatoriaModalidadOperationCompleted = AddressOf Me.OnBajaEnConvocatoriaModalidadOperationCompleted
            End If
            ' The request array has the same five Strings as the blocking form.
            Me.InvokeAsync("BajaEnConvocatoriaModalidad", New Object() {id_convocatoria_modalidad, id_colegiado, sError, bNotificar, sUsuarioAuditoria}, Me.BajaEnConvocatoriaModalidadOperationCompleted, userState)
        End Sub
        
        Private Sub OnBajaEnConvocatoriaModalidadOperationCompleted(ByVal arg As Object)
            If (Not (Me.BajaEnConvocatoriaModalidadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BajaEnConvocatoriaModalidadCompleted(Me, New BajaEnConvocatoriaModalidadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The base CancelAsync is protected, so this makes cancelling available to users of the
        ''' class. It cancels the pending call started with this same userState object. The Async
        ''' overloads without a userState parameter pass Nothing, so calls started through them
        ''' cannot be singled out for cancelling.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Passes the request straight to the base class. This wrapper keeps no bookkeeping of
            ' its own, so which call is affected depends only on the userState entries that the
            ' base class holds.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an address counts as local for the credential rules. It reads only the
        ''' host name and the port, never the scheme or the path.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A Nothing address returns False here, before the Uri constructor is reached.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' System.Uri throws UriFormatException for a relative or malformed address. Such a
            ' value assigned to Url therefore fails inside the setter, before MyBase.Url changes.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both tests must pass. Example: host localhost on port 8080 gives True, and so does
            ' LOCALHOST on port 5000, because the comparison ignores case. Port 1024 itself passes
            ' because the test is greater than or equal.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' Reached only for the localhost name on a port from 1024 upward.
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
