Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TortafenWsNavs2009
    
    ''' <summary>
    ''' Binds the class to the SOAP binding COAGWSNav2009Soap, whose operations the attributed
    ''' methods below describe. DebuggerStepThrough makes the debugger step over these members, and
    ''' DesignerCategory("code") keeps the designer from opening the class as a component surface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="COAGWSNav2009Soap", [Namespace]:="http://tempuri.org/")>  _
    Public Class COAGWSNav2009
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Cached completion callback for CX_ValidarConceptosAsync. It stays Nothing until the
        ''' first event-based call creates it, and each later call reuses the same delegate.
        ''' </summary>
        Private CX_ValidarConceptosOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Same lazily created callback slot, used by CX_ImprimirAceptaAsync.
        ''' </summary>
        Private CX_ImprimirAceptaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Callback slot filled on the first CX_ImprimirAsync call.
        ''' </summary>
        Private CX_ImprimirOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Delegate cache for CX_GetPdfDocumentoAsync completions.
        ''' </summary>
        Private CX_GetPdfDocumentoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Delegate cache for CX_SincronizarColegiadosAsync completions.
        ''' </summary>
        Private CX_SincronizarColegiadosOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Callback reused by every TratarBancosXmlAsync call after the first.
        ''' </summary>
        Private TratarBancosXmlOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ConsultarBancosClienteAsync, created on demand.
        ''' </summary>
        Private ConsultarBancosClienteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ConsultarClienteAsync, created on demand.
        ''' </summary>
        Private ConsultarClienteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for InsertarFacturaAsync.
        ''' </summary>
        Private InsertarFacturaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for AprobarFacturaAsync.
        ''' </summary>
        Private AprobarFacturaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for AprobarFactura2Async, kept apart from AprobarFactura's because
        ''' the two are separate remote operations.
        ''' </summary>
        Private AprobarFactura2OperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for DesaprobarFacturaAsync.
        ''' </summary>
        Private DesaprobarFacturaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for EliminarFacturaAsync.
        ''' </summary>
        Private EliminarFacturaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ListaAreasAsync.
        ''' </summary>
        Private ListaAreasOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ListaCodClasificacionAsync.
        ''' </summary>
        Private ListaCodClasificacionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ConsultarFacturasPendientesAsync.
        ''' </summary>
        Private ConsultarFacturasPendientesOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ConsultarFacturasAprobadasAsync.
        ''' </summary>
        Private ConsultarFacturasAprobadasOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for DescargarDocFacturaAsync.
        ''' </summary>
        Private DescargarDocFacturaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for DescargarDocAprobFacturaAsync.
        ''' </summary>
        Private DescargarDocAprobFacturaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ConsultarPagosPendientesAsync.
        ''' </summary>
        Private ConsultarPagosPendientesOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for GenerarRemesaAsync.
        ''' </summary>
        Private GenerarRemesaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ConsultarRemesasAsync.
        ''' </summary>
        Private ConsultarRemesasOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for AprobarRemesaAsync.
        ''' </summary>
        Private AprobarRemesaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ConsultarInfoEconomicaAsync.
        ''' </summary>
        Private ConsultarInfoEconomicaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ImprimirEsquemaAsync.
        ''' </summary>
        Private ImprimirEsquemaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ImprimirDocumentoAsync.
        ''' </summary>
        Private ImprimirDocumentoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for DescargarDocRemesaAsync.
        ''' </summary>
        Private DescargarDocRemesaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for ConsultaServiciosClienteAsync.
        ''' </summary>
        Private ConsultaServiciosClienteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Completion delegate for EstadoClienteAsync.
        ''' </summary>
        Private EstadoClienteOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were switched on by the constructor's
        ''' local-endpoint branch rather than chosen by a caller. Any assignment through the
        ''' shadowed UseDefaultCredentials property, and the constructor's non-local branch, set it
        ''' True, and the Url setter resets credentials only while it is False.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Sets the fixed endpoint and decides the initial credential mode from it, so a new proxy
        ''' is ready to call without further setup.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url runs the shadowed setter below, not the base setter
            ' directly, so the credential-reset rule is evaluated even during construction.
            Me.Url = "http://servicios.example/Dynamics_v6/COAGWSNav2009.asmx"
            ' The fixed endpoint names no port, so System.Uri reports the scheme default of 80,
            ' which is below 1024, and its host is not the local name either. The test therefore
            ' returns False and the Else branch runs for this URL.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' For a local endpoint, default credentials are turned on through the shadowed
                ' property. That sets the flag True, which is why the next line must put it back
                ' to False.
                Me.UseDefaultCredentials = true
                ' Marks the credentials as automatic, so a later move to a non-local URL may undo
                ' them.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A remote endpoint leaves credentials at the base default and records that choice
                ' as explicit, so the Url setter will not touch UseDefaultCredentials afterwards.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base Url, so the reset rule applies only when the property is set
        ''' through a reference typed as COAGWSNav2009. A reference typed as the base class reaches
        ''' the base setter and skips it.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The reset needs all three conditions. Example: the old URL is the local host on
                ' port 8080, the flag is False, and the new URL is a remote host, so credentials
                ' are cleared. If the new URL were the local host on port 5000, or a caller had
                ' set UseDefaultCredentials, they stay. AndAlso short-circuits, so the new value
                ' is parsed only when the first two tests pass.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes to MyBase rather than Me so the flag stays False. Going through the
                    ' shadowed property would mark the choice as explicit and block later resets.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The base URL is replaced only after the checks, because the first test has to
                ' read the old value through MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any caller assignment is remembered as deliberate.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' From here on the Url setter never overrides the caller's choice, even when
                ' moving from a local to a remote endpoint.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised by OnCX_ValidarConceptosOperationCompleted once CX_ValidarConceptosAsync
        ''' finishes, whether it succeeded, failed or was cancelled. The blocking and Begin/End
        ''' forms never raise it.
        ''' </summary>
        Public Event CX_ValidarConceptosCompleted As CX_ValidarConceptosCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for CX_ImprimirAceptaAsync. It fires after a failure or cancellation
        ''' too.
        ''' </summary>
        Public Event CX_ImprimirAceptaCompleted As CX_ImprimirAceptaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for CX_ImprimirAsync, raised from its private handler.
        ''' </summary>
        Public Event CX_ImprimirCompleted As CX_ImprimirCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for CX_GetPdfDocumentoAsync.
        ''' </summary>
        Public Event CX_GetPdfDocumentoCompleted As CX_GetPdfDocumentoCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for CX_SincronizarColegiadosAsync. Its arguments are built from the
        ''' whole reply array, including the returned sresult text.
        ''' </summary>
        Public Event CX_SincronizarColegiadosCompleted As CX_SincronizarColegiadosCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for TratarBancosXmlAsync. The rewritten sXml reaches subscribers only
        ''' through the event arguments.
        ''' </summary>
        Public Event TratarBancosXmlCompleted As TratarBancosXmlCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ConsultarBancosClienteAsync.
        ''' </summary>
        Public Event ConsultarBancosClienteCompleted As ConsultarBancosClienteCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ConsultarClienteAsync.
        ''' </summary>
        Public Event ConsultarClienteCompleted As ConsultarClienteCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for InsertarFacturaAsync.
        ''' </summary>
        Public Event InsertarFacturaCompleted As InsertarFacturaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for AprobarFacturaAsync.
        ''' </summary>
        Public Event AprobarFacturaCompleted As AprobarFacturaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for AprobarFactura2Async. It is separate from AprobarFacturaCompleted,
        ''' so subscribing to one does not observe the other.
        ''' </summary>
        Public Event AprobarFactura2Completed As AprobarFactura2CompletedEventHandler
        
        ''' <summary>
        ''' Completion event for DesaprobarFacturaAsync.
        ''' </summary>
        Public Event DesaprobarFacturaCompleted As DesaprobarFacturaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for EliminarFacturaAsync.
        ''' </summary>
        Public Event EliminarFacturaCompleted As EliminarFacturaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ListaAreasAsync.
        ''' </summary>
        Public Event ListaAreasCompleted As ListaAreasCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ListaCodClasificacionAsync.
        ''' </summary>
        Public Event ListaCodClasificacionCompleted As ListaCodClasificacionCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ConsultarFacturasPendientesAsync.
        ''' </summary>
        Public Event ConsultarFacturasPendientesCompleted As ConsultarFacturasPendientesCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ConsultarFacturasAprobadasAsync.
        ''' </summary>
        Public Event ConsultarFacturasAprobadasCompleted As ConsultarFacturasAprobadasCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for DescargarDocFacturaAsync. The downloaded bytes travel in its
        ''' arguments, not in the array the caller passed.
        ''' </summary>
        Public Event DescargarDocFacturaCompleted As DescargarDocFacturaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for DescargarDocAprobFacturaAsync.
        ''' </summary>
        Public Event DescargarDocAprobFacturaCompleted As DescargarDocAprobFacturaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ConsultarPagosPendientesAsync.
        ''' </summary>
        Public Event ConsultarPagosPendientesCompleted As ConsultarPagosPendientesCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for GenerarRemesaAsync.
        ''' </summary>
        Public Event GenerarRemesaCompleted As GenerarRemesaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ConsultarRemesasAsync.
        ''' </summary>
        Public Event ConsultarRemesasCompleted As ConsultarRemesasCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for AprobarRemesaAsync.
        ''' </summary>
        Public Event AprobarRemesaCompleted As AprobarRemesaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ConsultarInfoEconomicaAsync.
        ''' </summary>
        Public Event ConsultarInfoEconomicaCompleted As ConsultarInfoEconomicaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ImprimirEsquemaAsync.
        ''' </summary>
        Public Event ImprimirEsquemaCompleted As ImprimirEsquemaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ImprimirDocumentoAsync.
        ''' </summary>
        Public Event ImprimirDocumentoCompleted As ImprimirDocumentoCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for DescargarDocRemesaAsync.
        ''' </summary>
        Public Event DescargarDocRemesaCompleted As DescargarDocRemesaCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for ConsultaServiciosClienteAsync.
        ''' </summary>
        Public Event ConsultaServiciosClienteCompleted As ConsultaServiciosClienteCompletedEventHandler
        
        ''' <summary>
        ''' Completion event for EstadoClienteAsync, the last operation of the binding.
        ''' </summary>
        Public Event EstadoClienteCompleted As EstadoClienteCompletedEventHandler
        
        ''' <summary>
        ''' The attribute supplies the SOAPAction header and request and response namespaces, with
        ''' literal, wrapped parameters: the body holds one element named after the operation, with
        ''' a child per parameter named after that parameter. Renaming a parameter therefore changes
        ''' the message. Invoke, BeginInvoke and InvokeAsync all locate this metadata through the
        ''' method name string, so renaming this method breaks the Begin and Async forms too.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_ValidarConceptos", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_ValidarConceptos(ByVal ds As System.Data.DataSet) As Boolean
            ' Blocks the calling thread until the reply arrives. The array must follow the
            ' parameter order, since the base class maps it by position onto this method's
            ' signature. A SOAP fault surfaces as a SoapException and a transport failure as a
            ' WebException. The DataSet is serialized into the request by the XML serializer.
            Dim results() As Object = Me.Invoke("CX_ValidarConceptos", New Object() {ds})
            ' results(0) is the return value. With Option Strict Off, CType converts it to Boolean
            ' without a compile-time check.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Starts the same request without blocking. The callback runs on whichever thread
        ''' completes the call, not on the caller's context, and asyncState comes back through
        ''' IAsyncResult.AsyncState.
        ''' </summary>
        Public Function BeginCX_ValidarConceptos(ByVal ds As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CX_ValidarConceptos", New Object() {ds}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must receive the IAsyncResult from BeginCX_ValidarConceptos on this same instance. It
        ''' waits if the call is still running and rethrows any fault or transport error.
        ''' </summary>
        Public Function EndCX_ValidarConceptos(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState, so this call carries no token that CancelAsync could match.
        ''' </summary>
        Public Overloads Sub CX_ValidarConceptosAsync(ByVal ds As System.Data.DataSet)
            Me.CX_ValidarConceptosAsync(ds, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based form: returns at once and reports through CX_ValidarConceptosCompleted.
        ''' CancelAsync matches operations by userState, so concurrent calls that need to be
        ''' cancelled separately require distinct userState objects.
        ''' </summary>
        Public Overloads Sub CX_ValidarConceptosAsync(ByVal ds As System.Data.DataSet, ByVal userState As Object)
            ' Creating the delegate once and keeping it in the field saves an allocation on each
            ' later call.
            If (Me.CX_ValidarConceptosOperationCompleted Is Nothing) Then
                Me.CX_ValidarConceptosOperationCompleted = AddressOf Me.OnCX_ValidarConceptosOperationCompleted
            End If
            ' InvokeAsync captures the caller's synchronization context, so the completion handler
            ' is posted back to it, for example a UI thread.
            Me.InvokeAsync("CX_ValidarConceptos", New Object() {ds}, Me.CX_ValidarConceptosOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' arg is the InvokeCompletedEventArgs built by the base class. Its Results, Error,
        ''' Cancelled and UserState are copied unchanged into the operation-specific arguments.
        ''' </summary>
        Private Sub OnCX_ValidarConceptosOperationCompleted(ByVal arg As Object)
            ' CX_ValidarConceptosCompletedEvent is the hidden delegate field Visual Basic creates
            ' for the event. When it is Nothing nobody is subscribed, and the outcome, including
            ' any error, is dropped without a trace.
            If (Not (Me.CX_ValidarConceptosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CX_ValidarConceptosCompleted(Me, New CX_ValidarConceptosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends a DataSet and returns a byte array. The base64Binary data type on the return value
        ''' makes the serializer decode base64 text from the reply into raw bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_ImprimirAcepta", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_ImprimirAcepta(ByVal ds As System.Data.DataSet) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' One in-argument and no ByRef parameter, so the reply array carries only the return
            ' value.
            Dim results() As Object = Me.Invoke("CX_ImprimirAcepta", New Object() {ds})
            ' CType of a Nothing element yields Nothing, so callers should handle a missing array
            ' as well as an empty one.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Non-blocking start of CX_ImprimirAcepta. The AsyncCallback fires on the completing
        ''' thread.
        ''' </summary>
        Public Function BeginCX_ImprimirAcepta(ByVal ds As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CX_ImprimirAcepta", New Object() {ds}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pairs with BeginCX_ImprimirAcepta and returns the decoded bytes, or rethrows the call's
        ''' failure.
        ''' </summary>
        Public Function EndCX_ImprimirAcepta(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Convenience overload without a userState token.
        ''' </summary>
        Public Overloads Sub CX_ImprimirAceptaAsync(ByVal ds As System.Data.DataSet)
            Me.CX_ImprimirAceptaAsync(ds, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based CX_ImprimirAcepta. The bytes are delivered through
        ''' CX_ImprimirAceptaCompleted.
        ''' </summary>
        Public Overloads Sub CX_ImprimirAceptaAsync(ByVal ds As System.Data.DataSet, ByVal userState As Object)
            If (Me.CX_ImprimirAceptaOperationCompleted Is Nothing) Then
                Me.CX_ImprimirAceptaOperationCompleted = AddressOf Me.OnCX_ImprimirAceptaOperationCompleted
            End If
            ' Reuses the cached delegate, so every pending CX_ImprimirAcepta call funnels into the
            ' same private handler.
            Me.InvokeAsync("CX_ImprimirAcepta", New Object() {ds}, Me.CX_ImprimirAceptaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Converts the base-class completion into a CX_ImprimirAceptaCompleted event, and does so
        ''' only when a subscriber exists.
        ''' </summary>
        Private Sub OnCX_ImprimirAceptaOperationCompleted(ByVal arg As Object)
            If (Not (Me.CX_ImprimirAceptaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CX_ImprimirAceptaCompleted(Me, New CX_ImprimirAceptaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Three arguments, two strings and a Date, go out as wrapped elements; the reply is a
        ''' base64 byte array. A Date is written as xs:dateTime, and its Kind decides whether an
        ''' offset is added, so a Local value and the same clock time marked Utc can differ on the
        ''' wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_Imprimir", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_Imprimir(ByVal sNumFactura As String, ByVal sCodigoCliente As String, ByVal dFechaFactura As Date) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Array order sNumFactura, sCodigoCliente, dFechaFactura must match the signature, or
            ' values land in the wrong elements.
            Dim results() As Object = Me.Invoke("CX_Imprimir", New Object() {sNumFactura, sCodigoCliente, dFechaFactura})
            ' Returns the decoded bytes from results(0).
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Begin form of CX_Imprimir. It takes the same three values before the callback and state.
        ''' </summary>
        Public Function BeginCX_Imprimir(ByVal sNumFactura As String, ByVal sCodigoCliente As String, ByVal dFechaFactura As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CX_Imprimir", New Object() {sNumFactura, sCodigoCliente, dFechaFactura}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Completes a CX_Imprimir started with BeginCX_Imprimir on this proxy and yields its
        ''' bytes.
        ''' </summary>
        Public Function EndCX_Imprimir(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Forwards with Nothing as userState.
        ''' </summary>
        Public Overloads Sub CX_ImprimirAsync(ByVal sNumFactura As String, ByVal sCodigoCliente As String, ByVal dFechaFactura As Date)
            Me.CX_ImprimirAsync(sNumFactura, sCodigoCliente, dFechaFactura, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based CX_Imprimir. The result arrives through CX_ImprimirCompleted on the captured
        ''' context.
        ''' </summary>
        Public Overloads Sub CX_ImprimirAsync(ByVal sNumFactura As String, ByVal sCodigoCliente As String, ByVal dFechaFactura As Date, ByVal userState As Object)
            If (Me.CX_ImprimirOperationCompleted Is Nothing) Then
                Me.CX_ImprimirOperationCompleted = AddressOf Me.OnCX_ImprimirOperationCompleted
            End If
            ' The argument array is rebuilt per call here as in the other two forms, so the three
            ' must be kept in step when a parameter changes.
            Me.InvokeAsync("CX_Imprimir", New Object() {sNumFactura, sCodigoCliente, dFechaFactura}, Me.CX_ImprimirOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises CX_ImprimirCompleted only if some code subscribed.
        ''' </summary>
        Private Sub OnCX_ImprimirOperationCompleted(ByVal arg As Object)
            If (Not (Me.CX_ImprimirCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CX_ImprimirCompleted(Me, New CX_ImprimirCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as CX_Imprimir, a number, a client code and a Date, but bound to its own
        ''' SOAPAction CX_GetPdfDocumento. The base64 reply is decoded into a byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_GetPdfDocumento", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_GetPdfDocumento(ByVal sNumDocumento As String, ByVal sCodigoCliente As String, ByVal dFechaDocumento As Date) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The Date element is serialized as xs:dateTime like the other date parameters of this
            ' proxy.
            Dim results() As Object = Me.Invoke("CX_GetPdfDocumento", New Object() {sNumDocumento, sCodigoCliente, dFechaDocumento})
            ' A reply lacking the element gives Nothing here.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Starts CX_GetPdfDocumento without blocking.
        ''' </summary>
        Public Function BeginCX_GetPdfDocumento(ByVal sNumDocumento As String, ByVal sCodigoCliente As String, ByVal dFechaDocumento As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CX_GetPdfDocumento", New Object() {sNumDocumento, sCodigoCliente, dFechaDocumento}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Waits for, or collects, the CX_GetPdfDocumento reply and rethrows its error if it
        ''' failed.
        ''' </summary>
        Public Function EndCX_GetPdfDocumento(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Overload that supplies Nothing for userState.
        ''' </summary>
        Public Overloads Sub CX_GetPdfDocumentoAsync(ByVal sNumDocumento As String, ByVal sCodigoCliente As String, ByVal dFechaDocumento As Date)
            Me.CX_GetPdfDocumentoAsync(sNumDocumento, sCodigoCliente, dFechaDocumento, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based CX_GetPdfDocumento, reporting through CX_GetPdfDocumentoCompleted.
        ''' </summary>
        Public Overloads Sub CX_GetPdfDocumentoAsync(ByVal sNumDocumento As String, ByVal sCodigoCliente As String, ByVal dFechaDocumento As Date, ByVal userState As Object)
            If (Me.CX_GetPdfDocumentoOperationCompleted Is Nothing) Then
                Me.CX_GetPdfDocumentoOperationCompleted = AddressOf Me.OnCX_GetPdfDocumentoOperationCompleted
            End If
            ' Hands the cached delegate to InvokeAsync so completion reaches
            ' OnCX_GetPdfDocumentoOperationCompleted.
            Me.InvokeAsync("CX_GetPdfDocumento", New Object() {sNumDocumento, sCodigoCliente, dFechaDocumento}, Me.CX_GetPdfDocumentoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the base-class completion data as CX_GetPdfDocumentoCompleted when handled.
        ''' </summary>
        Private Sub OnCX_GetPdfDocumentoOperationCompleted(ByVal arg As Object)
            If (Not (Me.CX_GetPdfDocumentoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CX_GetPdfDocumentoCompleted(Me, New CX_GetPdfDocumentoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' sresult is ByRef: the caller's value is sent in the request and replaced by the
        ''' service's value from the reply. sXmlDatosColegiado is in-only.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_SincronizarColegiados", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_SincronizarColegiados(ByVal sXmlDatosColegiado As String, ByRef sresult As String) As Boolean
            ' Both values go out in signature order, so whatever sresult holds on entry is
            ' transmitted.
            Dim results() As Object = Me.Invoke("CX_SincronizarColegiados", New Object() {sXmlDatosColegiado, sresult})
            ' results(1) is the returned sresult. It is written back before the Boolean is
            ' returned, so the caller sees the new text even when the result is False.
            sresult = CType(results(1),String)
            ' Element 0 is the Boolean return value.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Here sresult is ByVal and is only sent. The reply value must be read through
        ''' EndCX_SincronizarColegiados.
        ''' </summary>
        Public Function BeginCX_SincronizarColegiados(ByVal sXmlDatosColegiado As String, ByVal sresult As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CX_SincronizarColegiados", New Object() {sXmlDatosColegiado, sresult}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Writes the reply's sresult into the caller's variable, then returns the Boolean, in the
        ''' same order as the blocking form.
        ''' </summary>
        Public Function EndCX_SincronizarColegiados(ByVal asyncResult As System.IAsyncResult, ByRef sresult As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sresult = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Adds a Nothing userState.
        ''' </summary>
        Public Overloads Sub CX_SincronizarColegiadosAsync(ByVal sXmlDatosColegiado As String, ByVal sresult As String)
            Me.CX_SincronizarColegiadosAsync(sXmlDatosColegiado, sresult, Nothing)
        End Sub
        
        ''' <summary>
        ''' sresult is ByVal here, so no caller variable is updated. The returned text is available
        ''' only in the Results array handed to CX_SincronizarColegiadosCompleted.
        ''' </summary>
        Public Overloads Sub CX_SincronizarColegiadosAsync(ByVal sXmlDatosColegiado As String, ByVal sresult As String, ByVal userState As Object)
            If (Me.CX_SincronizarColegiadosOperationCompleted Is Nothing) Then
                Me.CX_SincronizarColegiadosOperationCompleted = AddressOf Me.OnCX_SincronizarColegiadosOperationCompleted
            End If
            ' Same two-element request as the blocking form.
            Me.InvokeAsync("CX_SincronizarColegiados", New Object() {sXmlDatosColegiado, sresult}, Me.CX_SincronizarColegiadosOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The reply array, including the sresult element, passes unchanged into the event
        ''' arguments.
        ''' </summary>
        Private Sub OnCX_SincronizarColegiadosOperationCompleted(ByVal arg As Object)
            If (Not (Me.CX_SincronizarColegiadosCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CX_SincronizarColegiadosCompleted(Me, New CX_SincronizarColegiadosCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' sXml is both the only input and the output: the service receives the caller's text and
        ''' the reply replaces it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TratarBancosXml", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TratarBancosXml(ByRef sXml As String) As Boolean
            ' The request array holds just sXml.
            Dim results() As Object = Me.Invoke("TratarBancosXml", New Object() {sXml})
            ' Overwrites the caller's sXml with the returned text, so keep a copy beforehand if
            ' the original is needed.
            sXml = CType(results(1),String)
            ' Boolean result from element 0.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' ByVal sXml is the outgoing text only.
        ''' </summary>
        Public Function BeginTratarBancosXml(ByVal sXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TratarBancosXml", New Object() {sXml}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Delivers the returned sXml through the ByRef argument and the Boolean as the result.
        ''' </summary>
        Public Function EndTratarBancosXml(ByVal asyncResult As System.IAsyncResult, ByRef sXml As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Shorthand with no userState.
        ''' </summary>
        Public Overloads Sub TratarBancosXmlAsync(ByVal sXml As String)
            Me.TratarBancosXmlAsync(sXml, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based TratarBancosXml. The caller's string is left untouched and the new text
        ''' arrives in the event arguments.
        ''' </summary>
        Public Overloads Sub TratarBancosXmlAsync(ByVal sXml As String, ByVal userState As Object)
            If (Me.TratarBancosXmlOperationCompleted Is Nothing) Then
                Me.TratarBancosXmlOperationCompleted = AddressOf Me.OnTratarBancosXmlOperationCompleted
            End If
            ' One-element request, matching the signature.
            Me.InvokeAsync("TratarBancosXml", New Object() {sXml}, Me.TratarBancosXmlOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises TratarBancosXmlCompleted when subscribed.
        ''' </summary>
        Private Sub OnTratarBancosXmlOperationCompleted(ByVal arg As Object)
            If (Not (Me.TratarBancosXmlCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TratarBancosXmlCompleted(Me, New TratarBancosXmlCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends an Integer and sXml; the reply returns a Boolean and a new sXml. Only the return
        ''' value and ByRef parameters appear in the reply array, so sXml is results(1) although it
        ''' is the second request element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultarBancosCliente", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarBancosCliente(ByVal iIdColegiado As Integer, ByRef sXml As String) As Boolean
            ' Request order: iIdColegiado then sXml.
            Dim results() As Object = Me.Invoke("ConsultarBancosCliente", New Object() {iIdColegiado, sXml})
            ' Example: a request of {iIdColegiado, sXml} comes back as {Boolean, sXml}, with the
            ' Integer absent, so index 1 is always the ByRef string.
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form. sXml is sent but not updated.
        ''' </summary>
        Public Function BeginConsultarBancosCliente(ByVal iIdColegiado As Integer, ByVal sXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarBancosCliente", New Object() {iIdColegiado, sXml}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The returned sXml is written to the ByRef argument.
        ''' </summary>
        Public Function EndConsultarBancosCliente(ByVal asyncResult As System.IAsyncResult, ByRef sXml As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub ConsultarBancosClienteAsync(ByVal iIdColegiado As Integer, ByVal sXml As String)
            Me.ConsultarBancosClienteAsync(iIdColegiado, sXml, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ConsultarBancosCliente, reporting through ConsultarBancosClienteCompleted.
        ''' </summary>
        Public Overloads Sub ConsultarBancosClienteAsync(ByVal iIdColegiado As Integer, ByVal sXml As String, ByVal userState As Object)
            If (Me.ConsultarBancosClienteOperationCompleted Is Nothing) Then
                Me.ConsultarBancosClienteOperationCompleted = AddressOf Me.OnConsultarBancosClienteOperationCompleted
            End If
            ' Starts the call with the cached completion delegate.
            Me.InvokeAsync("ConsultarBancosCliente", New Object() {iIdColegiado, sXml}, Me.ConsultarBancosClienteOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Passes reply data on as ConsultarBancosClienteCompleted.
        ''' </summary>
        Private Sub OnConsultarBancosClienteOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarBancosClienteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarBancosClienteCompleted(Me, New ConsultarBancosClienteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Four inputs, an Integer, two Dates and sXml. sXml is ByRef and is returned replaced.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultarCliente", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCliente(ByVal iIdColegiado As Integer, ByVal dtFechaInicio As Date, ByVal dtFechaFinal As Date, ByRef sXml As String) As Boolean
            ' sXml sits fourth in the request but comes back at index 1, because the reply holds
            ' only the return value and the ByRef parameter.
            Dim results() As Object = Me.Invoke("ConsultarCliente", New Object() {iIdColegiado, dtFechaInicio, dtFechaFinal, sXml})
            ' Writes the returned XML text into the caller's variable.
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form with all four inputs by value.
        ''' </summary>
        Public Function BeginConsultarCliente(ByVal iIdColegiado As Integer, ByVal dtFechaInicio As Date, ByVal dtFechaFinal As Date, ByVal sXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarCliente", New Object() {iIdColegiado, dtFechaInicio, dtFechaFinal, sXml}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Retrieves both the Boolean and the new sXml once the call completes.
        ''' </summary>
        Public Function EndConsultarCliente(ByVal asyncResult As System.IAsyncResult, ByRef sXml As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload with Nothing for userState.
        ''' </summary>
        Public Overloads Sub ConsultarClienteAsync(ByVal iIdColegiado As Integer, ByVal dtFechaInicio As Date, ByVal dtFechaFinal As Date, ByVal sXml As String)
            Me.ConsultarClienteAsync(iIdColegiado, dtFechaInicio, dtFechaFinal, sXml, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ConsultarCliente.
        ''' </summary>
        Public Overloads Sub ConsultarClienteAsync(ByVal iIdColegiado As Integer, ByVal dtFechaInicio As Date, ByVal dtFechaFinal As Date, ByVal sXml As String, ByVal userState As Object)
            If (Me.ConsultarClienteOperationCompleted Is Nothing) Then
                Me.ConsultarClienteOperationCompleted = AddressOf Me.OnConsultarClienteOperationCompleted
            End If
            ' The request array mirrors the blocking call's four elements.
            Me.InvokeAsync("ConsultarCliente", New Object() {iIdColegiado, dtFechaInicio, dtFechaFinal, sXml}, Me.ConsultarClienteOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ConsultarClienteCompleted if anyone listens.
        ''' </summary>
        Private Sub OnConsultarClienteOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarClienteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarClienteCompleted(Me, New ConsultarClienteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Seven in-only parameters and a Boolean reply. dImporte travels as an xs:double, and the
        ''' sDoc bytes are base64 encoded into the request by the XmlElement data type.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/InsertarFactura", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function InsertarFactura(ByVal sProveedor As String, ByVal dImporte As Double, ByVal sDelegacion As String, ByVal sArea As String, ByVal sUsuario As String, ByVal dFechaFactura As Date, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sDoc() As Byte) As Boolean
            ' Seven elements in the exact signature order. Swapping the two Date-adjacent strings,
            ' for instance, would still serialize but send the wrong values.
            Dim results() As Object = Me.Invoke("InsertarFactura", New Object() {sProveedor, dImporte, sDelegacion, sArea, sUsuario, dFechaFactura, sDoc})
            ' No ByRef parameters, so only results(0) exists.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of InsertarFactura. The whole byte array is serialized before the request
        ''' goes out.
        ''' </summary>
        Public Function BeginInsertarFactura(ByVal sProveedor As String, ByVal dImporte As Double, ByVal sDelegacion As String, ByVal sArea As String, ByVal sUsuario As String, ByVal dFechaFactura As Date, ByVal sDoc() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("InsertarFactura", New Object() {sProveedor, dImporte, sDelegacion, sArea, sUsuario, dFechaFactura, sDoc}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Returns InsertarFactura's Boolean or rethrows its error.
        ''' </summary>
        Public Function EndInsertarFactura(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Convenience overload passing Nothing as userState.
        ''' </summary>
        Public Overloads Sub InsertarFacturaAsync(ByVal sProveedor As String, ByVal dImporte As Double, ByVal sDelegacion As String, ByVal sArea As String, ByVal sUsuario As String, ByVal dFechaFactura As Date, ByVal sDoc() As Byte)
            Me.InsertarFacturaAsync(sProveedor, dImporte, sDelegacion, sArea, sUsuario, dFechaFactura, sDoc, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based InsertarFactura, reporting through InsertarFacturaCompleted.
        ''' </summary>
        Public Overloads Sub InsertarFacturaAsync(ByVal sProveedor As String, ByVal dImporte As Double, ByVal sDelegacion As String, ByVal sArea As String, ByVal sUsuario As String, ByVal dFechaFactura As Date, ByVal sDoc() As Byte, ByVal userState As Object)
            If (Me.InsertarFacturaOperationCompleted Is Nothing) Then
                Me.InsertarFacturaOperationCompleted = AddressOf Me.OnInsertarFacturaOperationCompleted
            End If
            ' Same seven-element array as the other two forms.
            Me.InvokeAsync("InsertarFactura", New Object() {sProveedor, dImporte, sDelegacion, sArea, sUsuario, dFechaFactura, sDoc}, Me.InsertarFacturaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises InsertarFacturaCompleted when it has handlers.
        ''' </summary>
        Private Sub OnInsertarFacturaOperationCompleted(ByVal arg As Object)
            If (Not (Me.InsertarFacturaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent InsertarFacturaCompleted(Me, New InsertarFacturaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Seven in-only arguments, the last a base64-encoded document, and a Boolean reply. The
        ''' SOAPAction is AprobarFactura, distinct from AprobarFactura2.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AprobarFactura", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AprobarFactura(ByVal sNumFactura As String, ByVal sAprobador As String, ByVal sClasifDeuda As String, ByVal sDelegacion As String, ByVal sArea As String, ByVal sObservaciones As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sDoc() As Byte) As Boolean
            ' Order sNumFactura, sAprobador, sClasifDeuda, sDelegacion, sArea, sObservaciones,
            ' sDoc must match the signature.
            Dim results() As Object = Me.Invoke("AprobarFactura", New Object() {sNumFactura, sAprobador, sClasifDeuda, sDelegacion, sArea, sObservaciones, sDoc})
            ' Boolean from element 0.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of AprobarFactura.
        ''' </summary>
        Public Function BeginAprobarFactura(ByVal sNumFactura As String, ByVal sAprobador As String, ByVal sClasifDeuda As String, ByVal sDelegacion As String, ByVal sArea As String, ByVal sObservaciones As String, ByVal sDoc() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AprobarFactura", New Object() {sNumFactura, sAprobador, sClasifDeuda, sDelegacion, sArea, sObservaciones, sDoc}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Finishes AprobarFactura and yields its Boolean.
        ''' </summary>
        Public Function EndAprobarFactura(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub AprobarFacturaAsync(ByVal sNumFactura As String, ByVal sAprobador As String, ByVal sClasifDeuda As String, ByVal sDelegacion As String, ByVal sArea As String, ByVal sObservaciones As String, ByVal sDoc() As Byte)
            Me.AprobarFacturaAsync(sNumFactura, sAprobador, sClasifDeuda, sDelegacion, sArea, sObservaciones, sDoc, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based AprobarFactura.
        ''' </summary>
        Public Overloads Sub AprobarFacturaAsync(ByVal sNumFactura As String, ByVal sAprobador As String, ByVal sClasifDeuda As String, ByVal sDelegacion As String, ByVal sArea As String, ByVal sObservaciones As String, ByVal sDoc() As Byte, ByVal userState As Object)
            If (Me.AprobarFacturaOperationCompleted Is Nothing) Then
                Me.AprobarFacturaOperationCompleted = AddressOf Me.OnAprobarFacturaOperationCompleted
            End If
            ' Starts the call with the cached delegate.
            Me.InvokeAsync("AprobarFactura", New Object() {sNumFactura, sAprobador, sClasifDeuda, sDelegacion, sArea, sObservaciones, sDoc}, Me.AprobarFacturaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises AprobarFacturaCompleted if subscribed.
        ''' </summary>
        Private Sub OnAprobarFacturaOperationCompleted(ByVal arg As Object)
            If (Not (Me.AprobarFacturaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AprobarFacturaCompleted(Me, New AprobarFacturaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Six arguments, which are AprobarFactura's minus sDelegacion. It is a separate remote
        ''' operation with its own SOAPAction, not an overload, so the service decides independently
        ''' what each one does.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AprobarFactura2", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AprobarFactura2(ByVal sNumFactura As String, ByVal sAprobador As String, ByVal sClasifDeuda As String, ByVal sArea As String, ByVal sObservaciones As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal sDoc() As Byte) As Boolean
            ' Six-element array. Adding sDelegacion here would send an element the AprobarFactura2
            ' operation does not declare.
            Dim results() As Object = Me.Invoke("AprobarFactura2", New Object() {sNumFactura, sAprobador, sClasifDeuda, sArea, sObservaciones, sDoc})
            ' Boolean result.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of AprobarFactura2.
        ''' </summary>
        Public Function BeginAprobarFactura2(ByVal sNumFactura As String, ByVal sAprobador As String, ByVal sClasifDeuda As String, ByVal sArea As String, ByVal sObservaciones As String, ByVal sDoc() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AprobarFactura2", New Object() {sNumFactura, sAprobador, sClasifDeuda, sArea, sObservaciones, sDoc}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form of AprobarFactura2.
        ''' </summary>
        Public Function EndAprobarFactura2(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload passing Nothing as userState.
        ''' </summary>
        Public Overloads Sub AprobarFactura2Async(ByVal sNumFactura As String, ByVal sAprobador As String, ByVal sClasifDeuda As String, ByVal sArea As String, ByVal sObservaciones As String, ByVal sDoc() As Byte)
            Me.AprobarFactura2Async(sNumFactura, sAprobador, sClasifDeuda, sArea, sObservaciones, sDoc, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based AprobarFactura2.
        ''' </summary>
        Public Overloads Sub AprobarFactura2Async(ByVal sNumFactura As String, ByVal sAprobador As String, ByVal sClasifDeuda As String, ByVal sArea As String, ByVal sObservaciones As String, ByVal sDoc() As Byte, ByVal userState As Object)
            If (Me.AprobarFactura2OperationCompleted Is Nothing) Then
                Me.AprobarFactura2OperationCompleted = AddressOf Me.OnAprobarFactura2OperationCompleted
            End If
            ' Uses AprobarFactura2's own cached delegate, so its completions never reach
            ' AprobarFactura's handler.
            Me.InvokeAsync("AprobarFactura2", New Object() {sNumFactura, sAprobador, sClasifDeuda, sArea, sObservaciones, sDoc}, Me.AprobarFactura2OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises AprobarFactura2Completed when handled.
        ''' </summary>
        Private Sub OnAprobarFactura2OperationCompleted(ByVal arg As Object)
            If (Not (Me.AprobarFactura2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AprobarFactura2Completed(Me, New AprobarFactura2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Three strings in and a Boolean out; nothing is returned by reference.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DesaprobarFactura", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DesaprobarFactura(ByVal sNumFactura As String, ByVal sDesaprobador As String, ByVal sObservaciones As String) As Boolean
            ' Request order sNumFactura, sDesaprobador, sObservaciones.
            Dim results() As Object = Me.Invoke("DesaprobarFactura", New Object() {sNumFactura, sDesaprobador, sObservaciones})
            ' Boolean from element 0.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of DesaprobarFactura.
        ''' </summary>
        Public Function BeginDesaprobarFactura(ByVal sNumFactura As String, ByVal sDesaprobador As String, ByVal sObservaciones As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DesaprobarFactura", New Object() {sNumFactura, sDesaprobador, sObservaciones}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form of DesaprobarFactura.
        ''' </summary>
        Public Function EndDesaprobarFactura(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub DesaprobarFacturaAsync(ByVal sNumFactura As String, ByVal sDesaprobador As String, ByVal sObservaciones As String)
            Me.DesaprobarFacturaAsync(sNumFactura, sDesaprobador, sObservaciones, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based DesaprobarFactura.
        ''' </summary>
        Public Overloads Sub DesaprobarFacturaAsync(ByVal sNumFactura As String, ByVal sDesaprobador As String, ByVal sObservaciones As String, ByVal userState As Object)
            If (Me.DesaprobarFacturaOperationCompleted Is Nothing) Then
                Me.DesaprobarFacturaOperationCompleted = AddressOf Me.OnDesaprobarFacturaOperationCompleted
            End If
            ' Starts the asynchronous request.
            Me.InvokeAsync("DesaprobarFactura", New Object() {sNumFactura, sDesaprobador, sObservaciones}, Me.DesaprobarFacturaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises DesaprobarFacturaCompleted if there are subscribers.
        ''' </summary>
        Private Sub OnDesaprobarFacturaOperationCompleted(ByVal arg As Object)
            If (Not (Me.DesaprobarFacturaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DesaprobarFacturaCompleted(Me, New DesaprobarFacturaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' One string in and a Boolean out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EliminarFactura", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EliminarFactura(ByVal sNumFactura As String) As Boolean
            ' Single-element request.
            Dim results() As Object = Me.Invoke("EliminarFactura", New Object() {sNumFactura})
            ' Boolean from element 0.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of EliminarFactura.
        ''' </summary>
        Public Function BeginEliminarFactura(ByVal sNumFactura As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("EliminarFactura", New Object() {sNumFactura}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form of EliminarFactura.
        ''' </summary>
        Public Function EndEliminarFactura(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload with Nothing as userState.
        ''' </summary>
        Public Overloads Sub EliminarFacturaAsync(ByVal sNumFactura As String)
            Me.EliminarFacturaAsync(sNumFactura, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based EliminarFactura.
        ''' </summary>
        Public Overloads Sub EliminarFacturaAsync(ByVal sNumFactura As String, ByVal userState As Object)
            If (Me.EliminarFacturaOperationCompleted Is Nothing) Then
                Me.EliminarFacturaOperationCompleted = AddressOf Me.OnEliminarFacturaOperationCompleted
            End If
            ' Starts the request with the cached delegate.
            Me.InvokeAsync("EliminarFactura", New Object() {sNumFactura}, Me.EliminarFacturaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises EliminarFacturaCompleted when handled.
        ''' </summary>
        Private Sub OnEliminarFacturaOperationCompleted(ByVal arg As Object)
            If (Not (Me.EliminarFacturaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EliminarFacturaCompleted(Me, New EliminarFacturaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' An Integer in, with sDocXML ByRef: the caller's text is sent and replaced by the
        ''' reply's.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ListaAreas", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListaAreas(ByVal iIdEntidad As Integer, ByRef sDocXML As String) As Boolean
            ' The request carries the current sDocXML even though the reply supersedes it.
            Dim results() As Object = Me.Invoke("ListaAreas", New Object() {iIdEntidad, sDocXML})
            ' Returned XML text at index 1 overwrites the caller's variable.
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form. sDocXML is only sent.
        ''' </summary>
        Public Function BeginListaAreas(ByVal iIdEntidad As Integer, ByVal sDocXML As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ListaAreas", New Object() {iIdEntidad, sDocXML}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Writes the returned sDocXML through the ByRef argument.
        ''' </summary>
        Public Function EndListaAreas(ByVal asyncResult As System.IAsyncResult, ByRef sDocXML As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub ListaAreasAsync(ByVal iIdEntidad As Integer, ByVal sDocXML As String)
            Me.ListaAreasAsync(iIdEntidad, sDocXML, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ListaAreas. The returned text is only in the event arguments.
        ''' </summary>
        Public Overloads Sub ListaAreasAsync(ByVal iIdEntidad As Integer, ByVal sDocXML As String, ByVal userState As Object)
            If (Me.ListaAreasOperationCompleted Is Nothing) Then
                Me.ListaAreasOperationCompleted = AddressOf Me.OnListaAreasOperationCompleted
            End If
            ' Two-element request matching the signature.
            Me.InvokeAsync("ListaAreas", New Object() {iIdEntidad, sDocXML}, Me.ListaAreasOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ListaAreasCompleted when subscribed.
        ''' </summary>
        Private Sub OnListaAreasOperationCompleted(ByVal arg As Object)
            If (Not (Me.ListaAreasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ListaAreasCompleted(Me, New ListaAreasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as ListaAreas, an Integer plus ByRef sDocXML, but a different SOAPAction.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ListaCodClasificacion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ListaCodClasificacion(ByVal iIdEntidad As Integer, ByRef sDocXML As String) As Boolean
            ' The request holds iIdEntidad and the current sDocXML.
            Dim results() As Object = Me.Invoke("ListaCodClasificacion", New Object() {iIdEntidad, sDocXML})
            ' Replaces sDocXML with the reply's index 1 value.
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of ListaCodClasificacion.
        ''' </summary>
        Public Function BeginListaCodClasificacion(ByVal iIdEntidad As Integer, ByVal sDocXML As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ListaCodClasificacion", New Object() {iIdEntidad, sDocXML}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It fills sDocXML and returns the Boolean.
        ''' </summary>
        Public Function EndListaCodClasificacion(ByVal asyncResult As System.IAsyncResult, ByRef sDocXML As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub ListaCodClasificacionAsync(ByVal iIdEntidad As Integer, ByVal sDocXML As String)
            Me.ListaCodClasificacionAsync(iIdEntidad, sDocXML, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ListaCodClasificacion.
        ''' </summary>
        Public Overloads Sub ListaCodClasificacionAsync(ByVal iIdEntidad As Integer, ByVal sDocXML As String, ByVal userState As Object)
            If (Me.ListaCodClasificacionOperationCompleted Is Nothing) Then
                Me.ListaCodClasificacionOperationCompleted = AddressOf Me.OnListaCodClasificacionOperationCompleted
            End If
            ' Starts the call with its cached delegate.
            Me.InvokeAsync("ListaCodClasificacion", New Object() {iIdEntidad, sDocXML}, Me.ListaCodClasificacionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ListaCodClasificacionCompleted when handled.
        ''' </summary>
        Private Sub OnListaCodClasificacionOperationCompleted(ByVal arg As Object)
            If (Not (Me.ListaCodClasificacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ListaCodClasificacionCompleted(Me, New ListaCodClasificacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' An Integer and a string in, with ByRef sDocXML returned replaced and a Boolean result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultarFacturasPendientes", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarFacturasPendientes(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByRef sDocXML As String) As Boolean
            ' Three elements; sDocXML is last in the request but first after the return value in
            ' the reply.
            Dim results() As Object = Me.Invoke("ConsultarFacturasPendientes", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML})
            ' Index 1 carries the returned sDocXML.
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of ConsultarFacturasPendientes.
        ''' </summary>
        Public Function BeginConsultarFacturasPendientes(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarFacturasPendientes", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It writes the returned text into sDocXML.
        ''' </summary>
        Public Function EndConsultarFacturasPendientes(ByVal asyncResult As System.IAsyncResult, ByRef sDocXML As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub ConsultarFacturasPendientesAsync(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String)
            Me.ConsultarFacturasPendientesAsync(iIdEntidad, sCentroResponsabilidad, sDocXML, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ConsultarFacturasPendientes.
        ''' </summary>
        Public Overloads Sub ConsultarFacturasPendientesAsync(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String, ByVal userState As Object)
            If (Me.ConsultarFacturasPendientesOperationCompleted Is Nothing) Then
                Me.ConsultarFacturasPendientesOperationCompleted = AddressOf Me.OnConsultarFacturasPendientesOperationCompleted
            End If
            ' Same three-element request.
            Me.InvokeAsync("ConsultarFacturasPendientes", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML}, Me.ConsultarFacturasPendientesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ConsultarFacturasPendientesCompleted when subscribed.
        ''' </summary>
        Private Sub OnConsultarFacturasPendientesOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarFacturasPendientesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarFacturasPendientesCompleted(Me, New ConsultarFacturasPendientesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Identical signature to ConsultarFacturasPendientes but bound to the
        ''' ConsultarFacturasAprobadas action.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultarFacturasAprobadas", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarFacturasAprobadas(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByRef sDocXML As String) As Boolean
            ' Three-element request in signature order.
            Dim results() As Object = Me.Invoke("ConsultarFacturasAprobadas", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML})
            ' Returned sDocXML replaces the caller's value.
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of ConsultarFacturasAprobadas.
        ''' </summary>
        Public Function BeginConsultarFacturasAprobadas(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarFacturasAprobadas", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It fills sDocXML and returns the Boolean.
        ''' </summary>
        Public Function EndConsultarFacturasAprobadas(ByVal asyncResult As System.IAsyncResult, ByRef sDocXML As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub ConsultarFacturasAprobadasAsync(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String)
            Me.ConsultarFacturasAprobadasAsync(iIdEntidad, sCentroResponsabilidad, sDocXML, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ConsultarFacturasAprobadas.
        ''' </summary>
        Public Overloads Sub ConsultarFacturasAprobadasAsync(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String, ByVal userState As Object)
            If (Me.ConsultarFacturasAprobadasOperationCompleted Is Nothing) Then
                Me.ConsultarFacturasAprobadasOperationCompleted = AddressOf Me.OnConsultarFacturasAprobadasOperationCompleted
            End If
            ' Starts the asynchronous request.
            Me.InvokeAsync("ConsultarFacturasAprobadas", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML}, Me.ConsultarFacturasAprobadasOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ConsultarFacturasAprobadasCompleted when handled.
        ''' </summary>
        Private Sub OnConsultarFacturasAprobadasOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarFacturasAprobadasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarFacturasAprobadasCompleted(Me, New ConsultarFacturasAprobadasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' oDoc is a ByRef byte array encoded as base64 in both directions. The caller's array is
        ''' serialized into the request too, so a large buffer passed in travels both ways.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DescargarDocFactura", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DescargarDocFactura(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oDoc() As Byte) As Boolean
            ' Request order iIdEntidad, sNoa46, oDoc.
            Dim results() As Object = Me.Invoke("DescargarDocFactura", New Object() {iIdEntidad, sNoa46, oDoc})
            ' The reply's bytes at index 1 replace the caller's array reference. The old array
            ' object itself is not modified.
            oDoc = CType(results(1),Byte())
            ' Boolean from element 0.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form. oDoc is ByVal here, so it is sent and never replaced.
        ''' </summary>
        Public Function BeginDescargarDocFactura(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, ByVal oDoc() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DescargarDocFactura", New Object() {iIdEntidad, sNoa46, oDoc}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Delivers the reply's bytes through the ByRef oDoc.
        ''' </summary>
        Public Function EndDescargarDocFactura(ByVal asyncResult As System.IAsyncResult, ByRef oDoc() As Byte) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oDoc = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub DescargarDocFacturaAsync(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, ByVal oDoc() As Byte)
            Me.DescargarDocFacturaAsync(iIdEntidad, sNoa46, oDoc, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based DescargarDocFactura. The returned bytes appear only in the event arguments.
        ''' </summary>
        Public Overloads Sub DescargarDocFacturaAsync(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, ByVal oDoc() As Byte, ByVal userState As Object)
            If (Me.DescargarDocFacturaOperationCompleted Is Nothing) Then
                Me.DescargarDocFacturaOperationCompleted = AddressOf Me.OnDescargarDocFacturaOperationCompleted
            End If
            ' Three-element request as in the blocking form.
            Me.InvokeAsync("DescargarDocFactura", New Object() {iIdEntidad, sNoa46, oDoc}, Me.DescargarDocFacturaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises DescargarDocFacturaCompleted when subscribed.
        ''' </summary>
        Private Sub OnDescargarDocFacturaOperationCompleted(ByVal arg As Object)
            If (Not (Me.DescargarDocFacturaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DescargarDocFacturaCompleted(Me, New DescargarDocFacturaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as DescargarDocFactura, with ByRef base64 oDoc and a Boolean result, bound to
        ''' a different action.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DescargarDocAprobFactura", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DescargarDocAprobFactura(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oDoc() As Byte) As Boolean
            ' The request includes the current oDoc contents.
            Dim results() As Object = Me.Invoke("DescargarDocAprobFactura", New Object() {iIdEntidad, sNoa46, oDoc})
            ' Replaces oDoc with the returned bytes.
            oDoc = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of DescargarDocAprobFactura.
        ''' </summary>
        Public Function BeginDescargarDocAprobFactura(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, ByVal oDoc() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DescargarDocAprobFactura", New Object() {iIdEntidad, sNoa46, oDoc}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It assigns the returned bytes to oDoc.
        ''' </summary>
        Public Function EndDescargarDocAprobFactura(ByVal asyncResult As System.IAsyncResult, ByRef oDoc() As Byte) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oDoc = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub DescargarDocAprobFacturaAsync(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, ByVal oDoc() As Byte)
            Me.DescargarDocAprobFacturaAsync(iIdEntidad, sNoa46, oDoc, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based DescargarDocAprobFactura.
        ''' </summary>
        Public Overloads Sub DescargarDocAprobFacturaAsync(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, ByVal oDoc() As Byte, ByVal userState As Object)
            If (Me.DescargarDocAprobFacturaOperationCompleted Is Nothing) Then
                Me.DescargarDocAprobFacturaOperationCompleted = AddressOf Me.OnDescargarDocAprobFacturaOperationCompleted
            End If
            ' Starts the request with the cached delegate.
            Me.InvokeAsync("DescargarDocAprobFactura", New Object() {iIdEntidad, sNoa46, oDoc}, Me.DescargarDocAprobFacturaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises DescargarDocAprobFacturaCompleted when handled.
        ''' </summary>
        Private Sub OnDescargarDocAprobFacturaOperationCompleted(ByVal arg As Object)
            If (Not (Me.DescargarDocAprobFacturaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DescargarDocAprobFacturaCompleted(Me, New DescargarDocAprobFacturaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' An Integer and a string in; sDocXML ByRef; Boolean out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultarPagosPendientes", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarPagosPendientes(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByRef sDocXML As String) As Boolean
            ' Three-element request.
            Dim results() As Object = Me.Invoke("ConsultarPagosPendientes", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML})
            ' Returned sDocXML at index 1.
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of ConsultarPagosPendientes.
        ''' </summary>
        Public Function BeginConsultarPagosPendientes(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarPagosPendientes", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It writes sDocXML back.
        ''' </summary>
        Public Function EndConsultarPagosPendientes(ByVal asyncResult As System.IAsyncResult, ByRef sDocXML As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub ConsultarPagosPendientesAsync(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String)
            Me.ConsultarPagosPendientesAsync(iIdEntidad, sCentroResponsabilidad, sDocXML, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ConsultarPagosPendientes.
        ''' </summary>
        Public Overloads Sub ConsultarPagosPendientesAsync(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String, ByVal userState As Object)
            If (Me.ConsultarPagosPendientesOperationCompleted Is Nothing) Then
                Me.ConsultarPagosPendientesOperationCompleted = AddressOf Me.OnConsultarPagosPendientesOperationCompleted
            End If
            ' Same request array as the blocking call.
            Me.InvokeAsync("ConsultarPagosPendientes", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML}, Me.ConsultarPagosPendientesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ConsultarPagosPendientesCompleted when subscribed.
        ''' </summary>
        Private Sub OnConsultarPagosPendientesOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarPagosPendientesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarPagosPendientesCompleted(Me, New ConsultarPagosPendientesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike the query operations, sDocXML is ByVal here: it is sent only and nothing comes
        ''' back but the Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GenerarRemesa", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarRemesa(ByVal sDocXML As String) As Boolean
            ' Single-element request.
            Dim results() As Object = Me.Invoke("GenerarRemesa", New Object() {sDocXML})
            ' results(0) is the only reply element.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of GenerarRemesa.
        ''' </summary>
        Public Function BeginGenerarRemesa(ByVal sDocXML As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GenerarRemesa", New Object() {sDocXML}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form of GenerarRemesa.
        ''' </summary>
        Public Function EndGenerarRemesa(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub GenerarRemesaAsync(ByVal sDocXML As String)
            Me.GenerarRemesaAsync(sDocXML, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based GenerarRemesa.
        ''' </summary>
        Public Overloads Sub GenerarRemesaAsync(ByVal sDocXML As String, ByVal userState As Object)
            If (Me.GenerarRemesaOperationCompleted Is Nothing) Then
                Me.GenerarRemesaOperationCompleted = AddressOf Me.OnGenerarRemesaOperationCompleted
            End If
            ' Starts the asynchronous request.
            Me.InvokeAsync("GenerarRemesa", New Object() {sDocXML}, Me.GenerarRemesaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GenerarRemesaCompleted when handled.
        ''' </summary>
        Private Sub OnGenerarRemesaOperationCompleted(ByVal arg As Object)
            If (Not (Me.GenerarRemesaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GenerarRemesaCompleted(Me, New GenerarRemesaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same pattern as ConsultarPagosPendientes: an Integer, a string and ByRef sDocXML.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultarRemesas", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarRemesas(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByRef sDocXML As String) As Boolean
            ' Three-element request.
            Dim results() As Object = Me.Invoke("ConsultarRemesas", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML})
            ' Replaces sDocXML with the returned text.
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of ConsultarRemesas.
        ''' </summary>
        Public Function BeginConsultarRemesas(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarRemesas", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It fills sDocXML.
        ''' </summary>
        Public Function EndConsultarRemesas(ByVal asyncResult As System.IAsyncResult, ByRef sDocXML As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub ConsultarRemesasAsync(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String)
            Me.ConsultarRemesasAsync(iIdEntidad, sCentroResponsabilidad, sDocXML, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ConsultarRemesas.
        ''' </summary>
        Public Overloads Sub ConsultarRemesasAsync(ByVal iIdEntidad As Integer, ByVal sCentroResponsabilidad As String, ByVal sDocXML As String, ByVal userState As Object)
            If (Me.ConsultarRemesasOperationCompleted Is Nothing) Then
                Me.ConsultarRemesasOperationCompleted = AddressOf Me.OnConsultarRemesasOperationCompleted
            End If
            ' Starts the call.
            Me.InvokeAsync("ConsultarRemesas", New Object() {iIdEntidad, sCentroResponsabilidad, sDocXML}, Me.ConsultarRemesasOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ConsultarRemesasCompleted when subscribed.
        ''' </summary>
        Private Sub OnConsultarRemesasOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarRemesasCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarRemesasCompleted(Me, New ConsultarRemesasCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The first parameter, sNumRemesa, is the ByRef one: its value is sent and the reply's
        ''' value replaces it. sAprobador and the base64 oDoc are in-only.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AprobarRemesa", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AprobarRemesa(ByRef sNumRemesa As String, ByVal sAprobador As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal oDoc() As Byte) As Boolean
            ' Request order sNumRemesa, sAprobador, oDoc.
            Dim results() As Object = Me.Invoke("AprobarRemesa", New Object() {sNumRemesa, sAprobador, oDoc})
            ' Example: the request {sNumRemesa, sAprobador, oDoc} yields the reply {Boolean,
            ' sNumRemesa}, so index 1 is the string, never the document.
            sNumRemesa = CType(results(1),String)
            ' Boolean from element 0.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form. sNumRemesa is only sent.
        ''' </summary>
        Public Function BeginAprobarRemesa(ByVal sNumRemesa As String, ByVal sAprobador As String, ByVal oDoc() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("AprobarRemesa", New Object() {sNumRemesa, sAprobador, oDoc}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It takes no oDoc because only sNumRemesa returns.
        ''' </summary>
        Public Function EndAprobarRemesa(ByVal asyncResult As System.IAsyncResult, ByRef sNumRemesa As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sNumRemesa = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub AprobarRemesaAsync(ByVal sNumRemesa As String, ByVal sAprobador As String, ByVal oDoc() As Byte)
            Me.AprobarRemesaAsync(sNumRemesa, sAprobador, oDoc, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based AprobarRemesa. The returned sNumRemesa is only in the event arguments.
        ''' </summary>
        Public Overloads Sub AprobarRemesaAsync(ByVal sNumRemesa As String, ByVal sAprobador As String, ByVal oDoc() As Byte, ByVal userState As Object)
            If (Me.AprobarRemesaOperationCompleted Is Nothing) Then
                Me.AprobarRemesaOperationCompleted = AddressOf Me.OnAprobarRemesaOperationCompleted
            End If
            ' Three-element request.
            Me.InvokeAsync("AprobarRemesa", New Object() {sNumRemesa, sAprobador, oDoc}, Me.AprobarRemesaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises AprobarRemesaCompleted when handled.
        ''' </summary>
        Private Sub OnAprobarRemesaOperationCompleted(ByVal arg As Object)
            If (Not (Me.AprobarRemesaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AprobarRemesaCompleted(Me, New AprobarRemesaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' A string and two Dates in; sDocXML ByRef; Boolean out. Both Dates serialize as
        ''' xs:dateTime.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultarInfoEconomica", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarInfoEconomica(ByVal sDelegacion As String, ByVal dFechaInicio As Date, ByVal dFechaFin As Date, ByRef sDocXML As String) As Boolean
            ' sDocXML is fourth in the request and index 1 in the reply.
            Dim results() As Object = Me.Invoke("ConsultarInfoEconomica", New Object() {sDelegacion, dFechaInicio, dFechaFin, sDocXML})
            ' Writes the returned text into sDocXML.
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of ConsultarInfoEconomica.
        ''' </summary>
        Public Function BeginConsultarInfoEconomica(ByVal sDelegacion As String, ByVal dFechaInicio As Date, ByVal dFechaFin As Date, ByVal sDocXML As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultarInfoEconomica", New Object() {sDelegacion, dFechaInicio, dFechaFin, sDocXML}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It fills sDocXML.
        ''' </summary>
        Public Function EndConsultarInfoEconomica(ByVal asyncResult As System.IAsyncResult, ByRef sDocXML As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sDocXML = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub ConsultarInfoEconomicaAsync(ByVal sDelegacion As String, ByVal dFechaInicio As Date, ByVal dFechaFin As Date, ByVal sDocXML As String)
            Me.ConsultarInfoEconomicaAsync(sDelegacion, dFechaInicio, dFechaFin, sDocXML, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ConsultarInfoEconomica.
        ''' </summary>
        Public Overloads Sub ConsultarInfoEconomicaAsync(ByVal sDelegacion As String, ByVal dFechaInicio As Date, ByVal dFechaFin As Date, ByVal sDocXML As String, ByVal userState As Object)
            If (Me.ConsultarInfoEconomicaOperationCompleted Is Nothing) Then
                Me.ConsultarInfoEconomicaOperationCompleted = AddressOf Me.OnConsultarInfoEconomicaOperationCompleted
            End If
            ' Four-element request.
            Me.InvokeAsync("ConsultarInfoEconomica", New Object() {sDelegacion, dFechaInicio, dFechaFin, sDocXML}, Me.ConsultarInfoEconomicaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ConsultarInfoEconomicaCompleted when subscribed.
        ''' </summary>
        Private Sub OnConsultarInfoEconomicaOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultarInfoEconomicaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultarInfoEconomicaCompleted(Me, New ConsultarInfoEconomicaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Two strings and two Dates in, base64 bytes out. The parameter is spelled sdelegacion,
        ''' and the wrapped element takes that exact spelling, so it differs in case from
        ''' sDelegacion in other operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ImprimirEsquema", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ImprimirEsquema(ByVal sdelegacion As String, ByVal sCodEsquema As String, ByVal dFechaInicio As Date, ByVal dFechaFin As Date) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Four elements in signature order.
            Dim results() As Object = Me.Invoke("ImprimirEsquema", New Object() {sdelegacion, sCodEsquema, dFechaInicio, dFechaFin})
            ' Decoded bytes, or Nothing if the element is missing.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Begin form of ImprimirEsquema.
        ''' </summary>
        Public Function BeginImprimirEsquema(ByVal sdelegacion As String, ByVal sCodEsquema As String, ByVal dFechaInicio As Date, ByVal dFechaFin As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ImprimirEsquema", New Object() {sdelegacion, sCodEsquema, dFechaInicio, dFechaFin}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It yields the bytes.
        ''' </summary>
        Public Function EndImprimirEsquema(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub ImprimirEsquemaAsync(ByVal sdelegacion As String, ByVal sCodEsquema As String, ByVal dFechaInicio As Date, ByVal dFechaFin As Date)
            Me.ImprimirEsquemaAsync(sdelegacion, sCodEsquema, dFechaInicio, dFechaFin, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ImprimirEsquema.
        ''' </summary>
        Public Overloads Sub ImprimirEsquemaAsync(ByVal sdelegacion As String, ByVal sCodEsquema As String, ByVal dFechaInicio As Date, ByVal dFechaFin As Date, ByVal userState As Object)
            If (Me.ImprimirEsquemaOperationCompleted Is Nothing) Then
                Me.ImprimirEsquemaOperationCompleted = AddressOf Me.OnImprimirEsquemaOperationCompleted
            End If
            ' Starts the request with the cached delegate.
            Me.InvokeAsync("ImprimirEsquema", New Object() {sdelegacion, sCodEsquema, dFechaInicio, dFechaFin}, Me.ImprimirEsquemaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ImprimirEsquemaCompleted when handled.
        ''' </summary>
        Private Sub OnImprimirEsquemaOperationCompleted(ByVal arg As Object)
            If (Not (Me.ImprimirEsquemaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ImprimirEsquemaCompleted(Me, New ImprimirEsquemaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' An Integer, two strings and a Date in; base64 bytes out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ImprimirDocumento", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ImprimirDocumento(ByVal iTipoDocumento As Integer, ByVal sNumDocumento As String, ByVal sCodCuenta As String, ByVal dFecha As Date) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Request order iTipoDocumento, sNumDocumento, sCodCuenta, dFecha.
            Dim results() As Object = Me.Invoke("ImprimirDocumento", New Object() {iTipoDocumento, sNumDocumento, sCodCuenta, dFecha})
            ' Decoded document bytes from element 0.
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Begin form of ImprimirDocumento.
        ''' </summary>
        Public Function BeginImprimirDocumento(ByVal iTipoDocumento As Integer, ByVal sNumDocumento As String, ByVal sCodCuenta As String, ByVal dFecha As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ImprimirDocumento", New Object() {iTipoDocumento, sNumDocumento, sCodCuenta, dFecha}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It returns the bytes.
        ''' </summary>
        Public Function EndImprimirDocumento(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub ImprimirDocumentoAsync(ByVal iTipoDocumento As Integer, ByVal sNumDocumento As String, ByVal sCodCuenta As String, ByVal dFecha As Date)
            Me.ImprimirDocumentoAsync(iTipoDocumento, sNumDocumento, sCodCuenta, dFecha, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ImprimirDocumento.
        ''' </summary>
        Public Overloads Sub ImprimirDocumentoAsync(ByVal iTipoDocumento As Integer, ByVal sNumDocumento As String, ByVal sCodCuenta As String, ByVal dFecha As Date, ByVal userState As Object)
            If (Me.ImprimirDocumentoOperationCompleted Is Nothing) Then
                Me.ImprimirDocumentoOperationCompleted = AddressOf Me.OnImprimirDocumentoOperationCompleted
            End If
            ' Four-element request.
            Me.InvokeAsync("ImprimirDocumento", New Object() {iTipoDocumento, sNumDocumento, sCodCuenta, dFecha}, Me.ImprimirDocumentoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ImprimirDocumentoCompleted when subscribed.
        ''' </summary>
        Private Sub OnImprimirDocumentoOperationCompleted(ByVal arg As Object)
            If (Not (Me.ImprimirDocumentoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ImprimirDocumentoCompleted(Me, New ImprimirDocumentoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as DescargarDocFactura, with ByRef base64 oDoc sent and replaced, for the
        ''' DescargarDocRemesa action.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DescargarDocRemesa", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DescargarDocRemesa(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oDoc() As Byte) As Boolean
            ' The request includes oDoc's current bytes.
            Dim results() As Object = Me.Invoke("DescargarDocRemesa", New Object() {iIdEntidad, sNoa46, oDoc})
            ' The returned bytes replace the caller's array reference.
            oDoc = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form. oDoc is only sent.
        ''' </summary>
        Public Function BeginDescargarDocRemesa(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, ByVal oDoc() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DescargarDocRemesa", New Object() {iIdEntidad, sNoa46, oDoc}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It assigns the returned bytes to oDoc.
        ''' </summary>
        Public Function EndDescargarDocRemesa(ByVal asyncResult As System.IAsyncResult, ByRef oDoc() As Byte) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oDoc = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub DescargarDocRemesaAsync(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, ByVal oDoc() As Byte)
            Me.DescargarDocRemesaAsync(iIdEntidad, sNoa46, oDoc, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based DescargarDocRemesa.
        ''' </summary>
        Public Overloads Sub DescargarDocRemesaAsync(ByVal iIdEntidad As Integer, ByVal sNoa46 As String, ByVal oDoc() As Byte, ByVal userState As Object)
            If (Me.DescargarDocRemesaOperationCompleted Is Nothing) Then
                Me.DescargarDocRemesaOperationCompleted = AddressOf Me.OnDescargarDocRemesaOperationCompleted
            End If
            ' Three-element request.
            Me.InvokeAsync("DescargarDocRemesa", New Object() {iIdEntidad, sNoa46, oDoc}, Me.DescargarDocRemesaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises DescargarDocRemesaCompleted when handled.
        ''' </summary>
        Private Sub OnDescargarDocRemesaOperationCompleted(ByVal arg As Object)
            If (Not (Me.DescargarDocRemesaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DescargarDocRemesaCompleted(Me, New DescargarDocRemesaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Two Integers in; sXml ByRef; Boolean out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ConsultaServiciosCliente", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultaServiciosCliente(ByVal iTipo As Integer, ByVal iIdEntidad As Integer, ByRef sXml As String) As Boolean
            ' Request order iTipo, iIdEntidad, sXml.
            Dim results() As Object = Me.Invoke("ConsultaServiciosCliente", New Object() {iTipo, iIdEntidad, sXml})
            ' Returned sXml at index 1.
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of ConsultaServiciosCliente.
        ''' </summary>
        Public Function BeginConsultaServiciosCliente(ByVal iTipo As Integer, ByVal iIdEntidad As Integer, ByVal sXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ConsultaServiciosCliente", New Object() {iTipo, iIdEntidad, sXml}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It writes sXml back.
        ''' </summary>
        Public Function EndConsultaServiciosCliente(ByVal asyncResult As System.IAsyncResult, ByRef sXml As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub ConsultaServiciosClienteAsync(ByVal iTipo As Integer, ByVal iIdEntidad As Integer, ByVal sXml As String)
            Me.ConsultaServiciosClienteAsync(iTipo, iIdEntidad, sXml, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based ConsultaServiciosCliente.
        ''' </summary>
        Public Overloads Sub ConsultaServiciosClienteAsync(ByVal iTipo As Integer, ByVal iIdEntidad As Integer, ByVal sXml As String, ByVal userState As Object)
            If (Me.ConsultaServiciosClienteOperationCompleted Is Nothing) Then
                Me.ConsultaServiciosClienteOperationCompleted = AddressOf Me.OnConsultaServiciosClienteOperationCompleted
            End If
            ' Starts the asynchronous request.
            Me.InvokeAsync("ConsultaServiciosCliente", New Object() {iTipo, iIdEntidad, sXml}, Me.ConsultaServiciosClienteOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ConsultaServiciosClienteCompleted when subscribed.
        ''' </summary>
        Private Sub OnConsultaServiciosClienteOperationCompleted(ByVal arg As Object)
            If (Not (Me.ConsultaServiciosClienteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ConsultaServiciosClienteCompleted(Me, New ConsultaServiciosClienteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same signature as ConsultaServiciosCliente, bound to the EstadoCliente action.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EstadoCliente", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EstadoCliente(ByVal iTipo As Integer, ByVal iIdEntidad As Integer, ByRef sXml As String) As Boolean
            ' Three-element request.
            Dim results() As Object = Me.Invoke("EstadoCliente", New Object() {iTipo, iIdEntidad, sXml})
            ' Replaces sXml with the reply's text.
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin form of EstadoCliente.
        ''' </summary>
        Public Function BeginEstadoCliente(ByVal iTipo As Integer, ByVal iIdEntidad As Integer, ByVal sXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("EstadoCliente", New Object() {iTipo, iIdEntidad, sXml}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' End form. It fills sXml.
        ''' </summary>
        Public Function EndEstadoCliente(ByVal asyncResult As System.IAsyncResult, ByRef sXml As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Overload without userState.
        ''' </summary>
        Public Overloads Sub EstadoClienteAsync(ByVal iTipo As Integer, ByVal iIdEntidad As Integer, ByVal sXml As String)
            Me.EstadoClienteAsync(iTipo, iIdEntidad, sXml, Nothing)
        End Sub
        
        ''' <summary>
        ''' Event-based EstadoCliente.
        ''' </summary>
        Public Overloads Sub EstadoClienteAsync(ByVal iTipo As Integer, ByVal iIdEntidad As Integer, ByVal sXml As String, ByVal userState As Object)
            If (Me.EstadoClienteOperationCompleted Is Nothing) Then
                Me.EstadoClienteOperationCompleted = AddressOf Me.OnEstadoClienteOperationCompleted
            End If
            ' Starts the call with the cached delegate.
            Me.InvokeAsync("EstadoCliente", New Object() {iTipo, iIdEntidad, sXml}, Me.EstadoClienteOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises EstadoClienteCompleted when handled.
        ''' </summary>
        Private Sub OnEstadoClienteOperationCompleted(ByVal arg As Object)
            If (Not (Me.EstadoClienteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EstadoClienteCompleted(Me, New EstadoClienteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class, which cancels the pending event-based call started with this
        ''' same userState. That call's Completed event still fires, with Cancelled set. Calls
        ''' started through the short overloads carry Nothing and cannot be matched individually.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL counts as a local endpoint for the credential rules: the host must
        ''' be the local name, compared ignoring case, and the port must be 1024 or above.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A Nothing URL returns False before any parsing.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' System.Uri throws UriFormatException for relative or malformed text. Because of the
            ' AndAlso chain in the Url setter, a bad new value is parsed, and so can throw, only
            ' when the old URL was local and credentials are automatic.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
