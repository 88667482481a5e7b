Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TortafenWSConsultas
    
    ''' <summary>
    ''' Proxy for the external SOAP service. Each operation comes in four forms: a blocking call, a
    ''' Begin/End pair, and an event-based Async overload with its Completed event. The action URIs
    ''' and namespaces in the attributes must match the service binding exactly, or the server will
    ''' not dispatch the request.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WebServiceServiciosExternosSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class WebServiceServiciosExternos
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each completion delegate is created on first use of its Async overload and reused after
        ''' that.
        ''' </summary>
        Private SincronizarCalendariosOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Like every completion field here, it is written only by its own Async overload and never
        ''' reset, so once built the delegate stays for the life of the proxy.
        ''' </summary>
        Private ActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private InsertarNuevaConsultaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreaEstructuraDTableArchivosRepositorioOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDSetConsultaColexiadoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetNumConsultasPendientesLeerColegiadoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetBytesFromIDArchivoRespositorioOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDSetConsultaExpedienteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetNumConsultasPendientesProcesarUsuarioOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAmbitoXestionConsultaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is False only while default credentials were switched on automatically for a local
        ''' URL. Once any caller assigns UseDefaultCredentials, the Url setter leaves the
        ''' credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The default endpoint comes from application settings.
        ''' </summary>
        Public Sub New()
            ' MyBase.New has to be the first statement. The assignment below then goes through the
            ' shadowed Url setter while useDefaultCredentialsSetExplicitly still holds its default
            ' False, and the If block that follows sets both the credentials and the flag for the
            ' starting URL.
            MyBase.New
            ' The setting is read once, into this instance. Changing the setting afterwards does
            ' not move a proxy that already exists, so pointing it at a new endpoint needs an
            ' assignment to Url.
            Me.Url = Global.SolteVan.ComponentesDeServidor.RegistroDocumental.My.MySettings.Default.SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWSConsultas_WebServiceServiciosExternos
            ' A local endpoint runs with the current Windows identity. A remote endpoint keeps
            ' whatever credentials the caller supplies.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Assigning through the shadowed property also sets the explicit flag to True,
                ' which is why the next line must come after this one. If the two lines were
                ' swapped, the flag would stay True and the Url setter would never turn these
                ' credentials off when the endpoint later moves to a remote host.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Marked explicit here so that a later URL change never switches credentials off
                ' for an endpoint that started out remote.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' This is Shadows, not Overrides. Code holding this object as a SoapHttpClientProtocol
        ''' sets the base Url directly and skips the credential check below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reads the base value with no side effect, so it returns whatever was assigned
                ' last, whether through this property or through a reference typed as the base
                ' class.
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Goes through MyBase so the explicit flag stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base value changes only after the tests above return, so if parsing throws,
                ' the proxy keeps its old endpoint. AndAlso stops at the first False, so the new
                ' value is parsed above only when the old URL is local and the flag is still
                ' False; in every other case this class does not parse it before storing it.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same Shadows caveat as Url: only assignments made through this type are recorded as
        ''' explicit.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Assigning False counts as explicit too: after any assignment through this
                ' property, the Url setter stops changing credentials for good, whatever value was
                ' set. The flag is read only by the Url setter, so the order of these two lines
                ' does not change the result.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only for the Async overloads, on the synchronization context captured when the
        ''' call started. Begin/End calls never raise it.
        ''' </summary>
        Public Event SincronizarCalendariosCompleted As SincronizarCalendariosCompletedEventHandler
        
        ''' <summary>
        ''' Handlers attached after a call has finished miss that call's result, because the
        ''' completion method checks for handlers only at the moment it runs.
        ''' </summary>
        Public Event ActualizarEstadoOperacionPasarelaPagosColegiacionCompleted As ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEventHandler
        
        Public Event InsertarNuevaConsultaCompleted As InsertarNuevaConsultaCompletedEventHandler
        
        Public Event CreaEstructuraDTableArchivosRepositorioCompleted As CreaEstructuraDTableArchivosRepositorioCompletedEventHandler
        
        Public Event GetDSetConsultaColexiadoCompleted As GetDSetConsultaColexiadoCompletedEventHandler
        
        Public Event GetNumConsultasPendientesLeerColegiadoCompleted As GetNumConsultasPendientesLeerColegiadoCompletedEventHandler
        
        Public Event GetBytesFromIDArchivoRespositorioCompleted As GetBytesFromIDArchivoRespositorioCompletedEventHandler
        
        Public Event GetDSetConsultaExpedienteCompleted As GetDSetConsultaExpedienteCompletedEventHandler
        
        Public Event GetNumConsultasPendientesProcesarUsuarioCompleted As GetNumConsultasPendientesProcesarUsuarioCompletedEventHandler
        
        Public Event GetAmbitoXestionConsultaCompleted As GetAmbitoXestionConsultaCompletedEventHandler
        
        ''' <summary>
        ''' The first argument is sent as the SOAPAction header. Literal use with Wrapped style
        ''' sends one request element named after the operation, in the RequestNamespace, with one
        ''' child element per argument. The reply is expected to be wrapped the same way in the
        ''' ResponseNamespace.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SincronizarCalendarios", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SincronizarCalendarios(ByRef slog As String) As Boolean
            ' Invoke returns the function result at index 0, followed by the ByRef parameters in
            ' declaration order, so slog is at index 1.
            Dim results() As Object = Me.Invoke("SincronizarCalendarios", New Object() {slog})
            ' Read before the return so the updated value reaches the caller; a result element
            ' that deserializes to Nothing leaves slog as Nothing.
            slog = CType(results(1),String)
            ' Under Option Strict Off this is a runtime conversion from Object. If slot 0 is
            ' Nothing, VB converts it to False, which looks the same as a False sent by the
            ' service.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' slog is sent here, but the returned value is only available through
        ''' EndSincronizarCalendarios.
        ''' </summary>
        Public Function BeginSincronizarCalendarios(ByVal slog As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Uses the same operation name as the blocking method, so BeginInvoke reads that
            ' method's attribute, and changing the action URI there changes this call too.
            ' asyncState comes back as the AsyncState of the returned IAsyncResult for the
            ' callback to read.
            Return Me.BeginInvoke("SincronizarCalendarios", New Object() {slog}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Needs the IAsyncResult from the matching Begin call. A fault raised by the service is
        ''' thrown here, not in Begin.
        ''' </summary>
        Public Function EndSincronizarCalendarios(ByVal asyncResult As System.IAsyncResult, ByRef slog As String) As Boolean
            ' If the reply has not arrived yet, EndInvoke waits for it, so calling this before the
            ' callback fires blocks the calling thread until the call finishes.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            slog = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SincronizarCalendariosAsync(ByVal slog As String)
            Me.SincronizarCalendariosAsync(slog, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState identifies the call for CancelAsync and in the Completed event. While a call
        ''' is pending, starting another with the same non-Nothing state is rejected.
        ''' </summary>
        Public Overloads Sub SincronizarCalendariosAsync(ByVal slog As String, ByVal userState As Object)
            ' The stored delegate points at this instance's
            ' OnSincronizarCalendariosOperationCompleted, so every Async call of this operation
            ' reports through that one method, whatever userState it carries.
            If (Me.SincronizarCalendariosOperationCompleted Is Nothing) Then
                Me.SincronizarCalendariosOperationCompleted = AddressOf Me.OnSincronizarCalendariosOperationCompleted
            End If
            ' Returns before the reply arrives. The base class later calls the stored delegate
            ' with an InvokeCompletedEventArgs, which is the type the handler below casts arg to.
            Me.InvokeAsync("SincronizarCalendarios", New Object() {slog}, Me.SincronizarCalendariosOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs once for each Async call that finishes, fails or is cancelled. Error and Cancelled
        ''' are passed on as received, so a failure appears only in the event arguments and is never
        ''' thrown from here.
        ''' </summary>
        Private Sub OnSincronizarCalendariosOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the result is discarded, including any error.
            If (Not (Me.SincronizarCalendariosCompletedEvent) Is Nothing) Then
                ' invokeArgs.Results is the same kind of array the blocking form reads, so for
                ' this operation slot 0 holds the Boolean and slot 1 the returned slog.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SincronizarCalendariosCompleted(Me, New SincronizarCalendariosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Shares the request and response namespace, literal use and wrapped style of every other
        ''' operation here; only the action URI and the operation name differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ActualizarEstadoOperacionPasarelaPagosColegiacion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ActualizarEstadoOperacionPasarelaPagosColegiacion(ByVal cod_operacion As String, ByVal resultado_operacion As Integer, ByVal estatus_banco As String, ByVal precio_total As Double, ByVal fecha_cobro As Object) As Boolean
            ' Values are sent in array order, which must follow the parameter order. fecha_cobro
            ' is typed Object, so the XML carries the runtime type of whatever is passed.
            Dim results() As Object = Me.Invoke("ActualizarEstadoOperacionPasarelaPagosColegiacion", New Object() {cod_operacion, resultado_operacion, estatus_banco, precio_total, fecha_cobro})
            ' A False here is a value the service sent. A SOAP fault from the service is thrown by
            ' Invoke as a SoapException before this line runs, so no Boolean is returned in that
            ' case.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginActualizarEstadoOperacionPasarelaPagosColegiacion(ByVal cod_operacion As String, ByVal resultado_operacion As Integer, ByVal estatus_banco As String, ByVal precio_total As Double, ByVal fecha_cobro As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The five values must stay in the same order as in the blocking call, because
            ' BeginInvoke serializes them against that method's parameter list. callback and
            ' asyncState are not sent to the service.
            Return Me.BeginInvoke("ActualizarEstadoOperacionPasarelaPagosColegiacion", New Object() {cod_operacion, resultado_operacion, estatus_banco, precio_total, fecha_cobro}, callback, asyncState)
        End Function
        
        Public Function EndActualizarEstadoOperacionPasarelaPagosColegiacion(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' This operation has no ByRef parameters, so only slot 0 of the array is read.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub ActualizarEstadoOperacionPasarelaPagosColegiacionAsync(ByVal cod_operacion As String, ByVal resultado_operacion As Integer, ByVal estatus_banco As String, ByVal precio_total As Double, ByVal fecha_cobro As Object)
            Me.ActualizarEstadoOperacionPasarelaPagosColegiacionAsync(cod_operacion, resultado_operacion, estatus_banco, precio_total, fecha_cobro, Nothing)
        End Sub
        
        ''' <summary>
        ''' Sends the same five values as the blocking form but returns at once. The Boolean reaches
        ''' callers only through ActualizarEstadoOperacionPasarelaPagosColegiacionCompleted.
        ''' </summary>
        Public Overloads Sub ActualizarEstadoOperacionPasarelaPagosColegiacionAsync(ByVal cod_operacion As String, ByVal resultado_operacion As Integer, ByVal estatus_banco As String, ByVal precio_total As Double, ByVal fecha_cobro As Object, ByVal userState As Object)
            If (Me.ActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted Is Nothing) Then
                Me.ActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted = AddressOf Me.OnActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted
            End If
            Me.InvokeAsync("ActualizarEstadoOperacionPasarelaPagosColegiacion", New Object() {cod_operacion, resultado_operacion, estatus_banco, precio_total, fecha_cobro}, Me.ActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted, userState)
        End Sub
        
        Private Sub OnActualizarEstadoOperacionPasarelaPagosColegiacionOperationCompleted(ByVal arg As Object)
            ' ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEvent is the hidden
            ' backing field VB creates for the Event declaration. It is Nothing exactly when no
            ' handler is attached, which is what this test checks.
            If (Not (Me.ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ActualizarEstadoOperacionPasarelaPagosColegiacionCompleted(Me, New ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' dTableArchivosRepositorio travels inside the request as XML carrying its schema and
        ''' rows. No input, the table included, is checked on this side before sending.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/InsertarNuevaConsulta", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertarNuevaConsulta(ByVal id_consulta As String, ByVal asunto As String, ByVal pregunta As String, ByVal id_ambito As String, ByVal ClienteIdentificador As String, ByVal ClienteNome As String, ByVal ClienteNIF As String, ByVal ClienteEmail As String, ByVal ClienteNumColexiado As String, ByVal CodigoExpediente As String, ByVal numeroDocumento As String, ByVal codigoEstudo As String, ByVal reclamacion_tipo As String, ByVal reclamacion_relacion As String, ByVal reclamacion_primeiraVez As String, ByVal concurso_NumRexistro As String, ByVal concurso_obxeto As String, ByVal concurso_entidadeConvocante As String, ByVal concurso_tipoConsulta As String, ByVal dTableArchivosRepositorio As System.Data.DataTable) As Boolean
            ' Twenty values go in signature order. Swapping two String arguments still compiles,
            ' but their values are sent under the wrong element names.
            Dim results() As Object = Me.Invoke("InsertarNuevaConsulta", New Object() {id_consulta, asunto, pregunta, id_ambito, ClienteIdentificador, ClienteNome, ClienteNIF, ClienteEmail, ClienteNumColexiado, CodigoExpediente, numeroDocumento, codigoEstudo, reclamacion_tipo, reclamacion_relacion, reclamacion_primeiraVez, concurso_NumRexistro, concurso_obxeto, concurso_entidadeConvocante, concurso_tipoConsulta, dTableArchivosRepositorio})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginInsertarNuevaConsulta(ByVal id_consulta As String, ByVal asunto As String, ByVal pregunta As String, ByVal id_ambito As String, ByVal ClienteIdentificador As String, ByVal ClienteNome As String, ByVal ClienteNIF As String, ByVal ClienteEmail As String, ByVal ClienteNumColexiado As String, ByVal CodigoExpediente As String, ByVal numeroDocumento As String, ByVal codigoEstudo As String, ByVal reclamacion_tipo As String, ByVal reclamacion_relacion As String, ByVal reclamacion_primeiraVez As String, ByVal concurso_NumRexistro As String, ByVal concurso_obxeto As String, ByVal concurso_entidadeConvocante As String, ByVal concurso_tipoConsulta As String, ByVal dTableArchivosRepositorio As System.Data.DataTable, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The twenty values come first and callback and asyncState last; only the twenty go
            ' into the request.
            Return Me.BeginInvoke("InsertarNuevaConsulta", New Object() {id_consulta, asunto, pregunta, id_ambito, ClienteIdentificador, ClienteNome, ClienteNIF, ClienteEmail, ClienteNumColexiado, CodigoExpediente, numeroDocumento, codigoEstudo, reclamacion_tipo, reclamacion_relacion, reclamacion_primeiraVez, concurso_NumRexistro, concurso_obxeto, concurso_entidadeConvocante, concurso_tipoConsulta, dTableArchivosRepositorio}, callback, asyncState)
        End Function
        
        Public Function EndInsertarNuevaConsulta(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' Pass the IAsyncResult returned by BeginInsertarNuevaConsulta; the array read here
            ' has the same layout as in the blocking form, with the Boolean in slot 0.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub InsertarNuevaConsultaAsync(ByVal id_consulta As String, ByVal asunto As String, ByVal pregunta As String, ByVal id_ambito As String, ByVal ClienteIdentificador As String, ByVal ClienteNome As String, ByVal ClienteNIF As String, ByVal ClienteEmail As String, ByVal ClienteNumColexiado As String, ByVal CodigoExpediente As String, ByVal numeroDocumento As String, ByVal codigoEstudo As String, ByVal reclamacion_tipo As String, ByVal reclamacion_relacion As String, ByVal reclamacion_primeiraVez As String, ByVal concurso_NumRexistro As String, ByVal concurso_obxeto As String, ByVal concurso_entidadeConvocante As String, ByVal concurso_tipoConsulta As String, ByVal dTableArchivosRepositorio As System.Data.DataTable)
            Me.InsertarNuevaConsultaAsync(id_consulta, asunto, pregunta, id_ambito, ClienteIdentificador, ClienteNome, ClienteNIF, ClienteEmail, ClienteNumColexiado, CodigoExpediente, numeroDocumento, codigoEstudo, reclamacion_tipo, reclamacion_relacion, reclamacion_primeiraVez, concurso_NumRexistro, concurso_obxeto, concurso_entidadeConvocante, concurso_tipoConsulta, dTableArchivosRepositorio, Nothing)
        End Sub
        
        Public Overloads Sub InsertarNuevaConsultaAsync(ByVal id_consulta As String, ByVal asunto As String, ByVal pregunta As String, ByVal id_ambito As String, ByVal ClienteIdentificador As String, ByVal ClienteNome As String, ByVal ClienteNIF As String, ByVal ClienteEmail As String, ByVal ClienteNumColexiado As String, ByVal CodigoExpediente As String, ByVal numeroDocumento As String, ByVal codigoEstudo As String, ByVal reclamacion_tipo As String, ByVal reclamacion_relacion As String, ByVal reclamacion_primeiraVez As String, ByVal concurso_NumRexistro As String, ByVal concurso_obxeto As String, ByVal concurso_entidadeConvocante As String, ByVal concurso_tipoConsulta As String, ByVal dTableArchivosRepositorio As System.Data.DataTable, ByVal userState As Object)
            If (Me.InsertarNuevaConsultaOperationCompleted Is Nothing) Then
                Me.InsertarNuevaConsultaOperationCompleted = AddressOf Me.OnInsertarNuevaConsultaOperationCompleted
            End If
            ' The array must match the blocking method's twenty parameters in count and order. It
            ' is built separately in the blocking, Begin and Async forms, so a change to the
            ' parameters must be made in all three.
            Me.InvokeAsync("InsertarNuevaConsulta", New Object() {id_consulta, asunto, pregunta, id_ambito, ClienteIdentificador, ClienteNome, ClienteNIF, ClienteEmail, ClienteNumColexiado, CodigoExpediente, numeroDocumento, codigoEstudo, reclamacion_tipo, reclamacion_relacion, reclamacion_primeiraVez, concurso_NumRexistro, concurso_obxeto, concurso_entidadeConvocante, concurso_tipoConsulta, dTableArchivosRepositorio}, Me.InsertarNuevaConsultaOperationCompleted, userState)
        End Sub
        
        Private Sub OnInsertarNuevaConsultaOperationCompleted(ByVal arg As Object)
            If (Not (Me.InsertarNuevaConsultaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent InsertarNuevaConsultaCompleted(Me, New InsertarNuevaConsultaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes no arguments: the request carries an empty operation element, and the reply
        ''' carries one DataTable with its schema and any rows.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CreaEstructuraDTableArchivosRepositorio", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreaEstructuraDTableArchivosRepositorio() As System.Data.DataTable
            ' A parameterless operation still needs an empty array, not Nothing.
            Dim results() As Object = Me.Invoke("CreaEstructuraDTableArchivosRepositorio", New Object(-1) {})
            ' If the result deserializes to Nothing, CType passes Nothing through, so callers that
            ' use the table straight away need to allow for it.
            Return CType(results(0),System.Data.DataTable)
        End Function
        
        Public Function BeginCreaEstructuraDTableArchivosRepositorio(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' New Object(-1) {} gives an array whose upper bound is -1, that is, zero elements,
            ' one for each of the zero parameters.
            Return Me.BeginInvoke("CreaEstructuraDTableArchivosRepositorio", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndCreaEstructuraDTableArchivosRepositorio(ByVal asyncResult As System.IAsyncResult) As System.Data.DataTable
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataTable)
        End Function
        
        Public Overloads Sub CreaEstructuraDTableArchivosRepositorioAsync()
            ' Every form of this operation builds the same zero-element array; only the overload
            ' below can carry a userState.
            Me.CreaEstructuraDTableArchivosRepositorioAsync(Nothing)
        End Sub
        
        Public Overloads Sub CreaEstructuraDTableArchivosRepositorioAsync(ByVal userState As Object)
            If (Me.CreaEstructuraDTableArchivosRepositorioOperationCompleted Is Nothing) Then
                Me.CreaEstructuraDTableArchivosRepositorioOperationCompleted = AddressOf Me.OnCreaEstructuraDTableArchivosRepositorioOperationCompleted
            End If
            Me.InvokeAsync("CreaEstructuraDTableArchivosRepositorio", New Object(-1) {}, Me.CreaEstructuraDTableArchivosRepositorioOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreaEstructuraDTableArchivosRepositorioOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreaEstructuraDTableArchivosRepositorioCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreaEstructuraDTableArchivosRepositorioCompleted(Me, New CreaEstructuraDTableArchivosRepositorioCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The Boolean travels as the text true or false. The strings are sent in the order
        ''' id_consulta, ClientenumColexiado, clienteidenficador, so swapping the last two at a call
        ''' site still compiles but sends each value under the other's element name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetDSetConsultaColexiado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDSetConsultaColexiado(ByVal id_consulta As String, ByVal ClientenumColexiado As String, ByVal clienteidenficador As String, ByVal actualizarLecturaSiAprobada As Boolean) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetDSetConsultaColexiado", New Object() {id_consulta, ClientenumColexiado, clienteidenficador, actualizarLecturaSiAprobada})
            ' The DataSet is rebuilt from the schema and data in each reply, so every call returns
            ' a separate object, and a caller that changes it changes no other result.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginGetDSetConsultaColexiado(ByVal id_consulta As String, ByVal ClientenumColexiado As String, ByVal clienteidenficador As String, ByVal actualizarLecturaSiAprobada As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetDSetConsultaColexiado", New Object() {id_consulta, ClientenumColexiado, clienteidenficador, actualizarLecturaSiAprobada}, callback, asyncState)
        End Function
        
        Public Function EndGetDSetConsultaColexiado(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetDSetConsultaColexiadoAsync(ByVal id_consulta As String, ByVal ClientenumColexiado As String, ByVal clienteidenficador As String, ByVal actualizarLecturaSiAprobada As Boolean)
            Me.GetDSetConsultaColexiadoAsync(id_consulta, ClientenumColexiado, clienteidenficador, actualizarLecturaSiAprobada, Nothing)
        End Sub
        
        Public Overloads Sub GetDSetConsultaColexiadoAsync(ByVal id_consulta As String, ByVal ClientenumColexiado As String, ByVal clienteidenficador As String, ByVal actualizarLecturaSiAprobada As Boolean, ByVal userState As Object)
            If (Me.GetDSetConsultaColexiadoOperationCompleted Is Nothing) Then
                Me.GetDSetConsultaColexiadoOperationCompleted = AddressOf Me.OnGetDSetConsultaColexiadoOperationCompleted
            End If
            Me.InvokeAsync("GetDSetConsultaColexiado", New Object() {id_consulta, ClientenumColexiado, clienteidenficador, actualizarLecturaSiAprobada}, Me.GetDSetConsultaColexiadoOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDSetConsultaColexiadoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDSetConsultaColexiadoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDSetConsultaColexiadoCompleted(Me, New GetDSetConsultaColexiadoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetNumConsultasPendientesLeerColegiado", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetNumConsultasPendientesLeerColegiado(ByVal ClientenumColexiado As String) As Integer
            Dim results() As Object = Me.Invoke("GetNumConsultasPendientesLeerColegiado", New Object() {ClientenumColexiado})
            ' If the element deserializes to Nothing, CType turns it into 0, which cannot be told
            ' apart from a real count of zero.
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGetNumConsultasPendientesLeerColegiado(ByVal ClientenumColexiado As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetNumConsultasPendientesLeerColegiado", New Object() {ClientenumColexiado}, callback, asyncState)
        End Function
        
        Public Function EndGetNumConsultasPendientesLeerColegiado(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub GetNumConsultasPendientesLeerColegiadoAsync(ByVal ClientenumColexiado As String)
            Me.GetNumConsultasPendientesLeerColegiadoAsync(ClientenumColexiado, Nothing)
        End Sub
        
        Public Overloads Sub GetNumConsultasPendientesLeerColegiadoAsync(ByVal ClientenumColexiado As String, ByVal userState As Object)
            If (Me.GetNumConsultasPendientesLeerColegiadoOperationCompleted Is Nothing) Then
                Me.GetNumConsultasPendientesLeerColegiadoOperationCompleted = AddressOf Me.OnGetNumConsultasPendientesLeerColegiadoOperationCompleted
            End If
            ' userState is checked against every pending Async call on this proxy, not only calls
            ' to this operation, because the base class keeps one table of pending calls per
            ' instance. Reusing one state object for two operations at once is therefore rejected
            ' as well.
            Me.InvokeAsync("GetNumConsultasPendientesLeerColegiado", New Object() {ClientenumColexiado}, Me.GetNumConsultasPendientesLeerColegiadoOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetNumConsultasPendientesLeerColegiadoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetNumConsultasPendientesLeerColegiadoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetNumConsultasPendientesLeerColegiadoCompleted(Me, New GetNumConsultasPendientesLeerColegiadoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The reply's bytes travel as base64 text, four characters for every three bytes, so a
        ''' 300-byte file arrives as 400 characters. The attribute on the return type tells the
        ''' serializer to decode them back into a Byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetBytesFromIDArchivoRespositorio", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBytesFromIDArchivoRespositorio(ByVal id_archivo As Integer) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetBytesFromIDArchivoRespositorio", New Object() {id_archivo})
            ' If the element deserializes to Nothing, so does the result, so callers must allow
            ' for Nothing as well as for an empty array.
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginGetBytesFromIDArchivoRespositorio(ByVal id_archivo As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' id_archivo goes out as an integer element with whatever value the caller passes,
            ' zero and negatives included; no range check is made here.
            Return Me.BeginInvoke("GetBytesFromIDArchivoRespositorio", New Object() {id_archivo}, callback, asyncState)
        End Function
        
        Public Function EndGetBytesFromIDArchivoRespositorio(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetBytesFromIDArchivoRespositorioAsync(ByVal id_archivo As Integer)
            Me.GetBytesFromIDArchivoRespositorioAsync(id_archivo, Nothing)
        End Sub
        
        Public Overloads Sub GetBytesFromIDArchivoRespositorioAsync(ByVal id_archivo As Integer, ByVal userState As Object)
            If (Me.GetBytesFromIDArchivoRespositorioOperationCompleted Is Nothing) Then
                Me.GetBytesFromIDArchivoRespositorioOperationCompleted = AddressOf Me.OnGetBytesFromIDArchivoRespositorioOperationCompleted
            End If
            Me.InvokeAsync("GetBytesFromIDArchivoRespositorio", New Object() {id_archivo}, Me.GetBytesFromIDArchivoRespositorioOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetBytesFromIDArchivoRespositorioOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetBytesFromIDArchivoRespositorioCompletedEvent) Is Nothing) Then
                ' The Byte array is already decoded in invokeArgs.Results, so the whole file is
                ' held in memory before the event is raised.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetBytesFromIDArchivoRespositorioCompleted(Me, New GetBytesFromIDArchivoRespositorioCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one string; expediente_codigo is passed to the serializer exactly as given, with
        ''' no check by the proxy.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetDSetConsultaExpediente", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDSetConsultaExpediente(ByVal expediente_codigo As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetDSetConsultaExpediente", New Object() {expediente_codigo})
            ' As with GetDSetConsultaColexiado, each call yields a new DataSet built from its own
            ' reply.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginGetDSetConsultaExpediente(ByVal expediente_codigo As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetDSetConsultaExpediente", New Object() {expediente_codigo}, callback, asyncState)
        End Function
        
        Public Function EndGetDSetConsultaExpediente(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetDSetConsultaExpedienteAsync(ByVal expediente_codigo As String)
            Me.GetDSetConsultaExpedienteAsync(expediente_codigo, Nothing)
        End Sub
        
        Public Overloads Sub GetDSetConsultaExpedienteAsync(ByVal expediente_codigo As String, ByVal userState As Object)
            If (Me.GetDSetConsultaExpedienteOperationCompleted Is Nothing) Then
                Me.GetDSetConsultaExpedienteOperationCompleted = AddressOf Me.OnGetDSetConsultaExpedienteOperationCompleted
            End If
            Me.InvokeAsync("GetDSetConsultaExpediente", New Object() {expediente_codigo}, Me.GetDSetConsultaExpedienteOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDSetConsultaExpedienteOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDSetConsultaExpedienteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDSetConsultaExpedienteCompleted(Me, New GetDSetConsultaExpedienteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' usuario is sent as given; the proxy does not trim it or change its case.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetNumConsultasPendientesProcesarUsuario", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetNumConsultasPendientesProcesarUsuario(ByVal usuario As String) As Integer
            Dim results() As Object = Me.Invoke("GetNumConsultasPendientesProcesarUsuario", New Object() {usuario})
            ' As in GetNumConsultasPendientesLeerColegiado, a result that deserializes to Nothing
            ' becomes 0 here.
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginGetNumConsultasPendientesProcesarUsuario(ByVal usuario As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetNumConsultasPendientesProcesarUsuario", New Object() {usuario}, callback, asyncState)
        End Function
        
        Public Function EndGetNumConsultasPendientesProcesarUsuario(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub GetNumConsultasPendientesProcesarUsuarioAsync(ByVal usuario As String)
            Me.GetNumConsultasPendientesProcesarUsuarioAsync(usuario, Nothing)
        End Sub
        
        Public Overloads Sub GetNumConsultasPendientesProcesarUsuarioAsync(ByVal usuario As String, ByVal userState As Object)
            If (Me.GetNumConsultasPendientesProcesarUsuarioOperationCompleted Is Nothing) Then
                Me.GetNumConsultasPendientesProcesarUsuarioOperationCompleted = AddressOf Me.OnGetNumConsultasPendientesProcesarUsuarioOperationCompleted
            End If
            Me.InvokeAsync("GetNumConsultasPendientesProcesarUsuario", New Object() {usuario}, Me.GetNumConsultasPendientesProcesarUsuarioOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetNumConsultasPendientesProcesarUsuarioOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetNumConsultasPendientesProcesarUsuarioCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetNumConsultasPendientesProcesarUsuarioCompleted(Me, New GetNumConsultasPendientesProcesarUsuarioCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Three strings go out in the order id_consulta, codigoSubConsulta, id_colexiado, and one
        ''' string comes back.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAmbitoXestionConsulta", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAmbitoXestionConsulta(ByVal id_consulta As String, ByVal codigoSubConsulta As String, ByVal id_colexiado As String) As String
            Dim results() As Object = Me.Invoke("GetAmbitoXestionConsulta", New Object() {id_consulta, codigoSubConsulta, id_colexiado})
            ' Unlike the Integer and Boolean results, a String result that deserializes to Nothing
            ' stays Nothing here, so callers can tell it apart from an empty string.
            Return CType(results(0),String)
        End Function
        
        Public Function BeginGetAmbitoXestionConsulta(ByVal id_consulta As String, ByVal codigoSubConsulta As String, ByVal id_colexiado As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetAmbitoXestionConsulta", New Object() {id_consulta, codigoSubConsulta, id_colexiado}, callback, asyncState)
        End Function
        
        Public Function EndGetAmbitoXestionConsulta(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetAmbitoXestionConsultaAsync(ByVal id_consulta As String, ByVal codigoSubConsulta As String, ByVal id_colexiado As String)
            Me.GetAmbitoXestionConsultaAsync(id_consulta, codigoSubConsulta, id_colexiado, Nothing)
        End Sub
        
        Public Overloads Sub GetAmbitoXestionConsultaAsync(ByVal id_consulta As String, ByVal codigoSubConsulta As String, ByVal id_colexiado As String, ByVal userState As Object)
            If (Me.GetAmbitoXestionConsultaOperationCompleted Is Nothing) Then
                Me.GetAmbitoXestionConsultaOperationCompleted = AddressOf Me.OnGetAmbitoXestionConsultaOperationCompleted
            End If
            ' Starting this operation twice with different userState values runs both calls at
            ' once, and each completion raises GetAmbitoXestionConsultaCompleted with its own
            ' UserState.
            Me.InvokeAsync("GetAmbitoXestionConsulta", New Object() {id_consulta, codigoSubConsulta, id_colexiado}, Me.GetAmbitoXestionConsultaOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAmbitoXestionConsultaOperationCompleted(ByVal arg As Object)
            ' This handler, like the others, runs through the synchronization context captured
            ' when the call started. With none, as in a console or service process, it runs on a
            ' thread-pool thread.
            If (Not (Me.GetAmbitoXestionConsultaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAmbitoXestionConsultaCompleted(Me, New GetAmbitoXestionConsultaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels only an Async call started with the same userState; that call's Completed event
        ''' then reports Cancelled. Calls made with Begin/End are not tracked by this.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Only forwards to the base method, so code that holds the proxy as its base type and
            ' calls CancelAsync there gets the same result.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether the constructor may switch on the current Windows identity and whether
        ''' the Url setter may switch it off. It returns True only for the host name localhost on a
        ''' port of 1024 or above.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing returns False without parsing.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Returning False makes a missing URL count as remote, so the Url setter makes no
                ' credential change when the old URL was never set.
                Return false
            End If
            ' A relative or malformed URL throws UriFormatException here, so a bad setting
            ' surfaces in the constructor or in the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
