' Wraps a remote SOAP service in one client class that inherits the framework's SOAP HTTP client,
' exposing each remote operation four ways. There is a blocking call over Invoke, a Begin/End pair
' over BeginInvoke and EndInvoke, and two Async overloads over InvokeAsync whose completion a
' private handler turns into a typed Completed event. Every form packs its arguments into an
' object array in the order the service expects, then reads the return value from slot 0 and any
' by-reference outputs from the slots after it. The endpoint is read from application settings at
' construction. The shadowed Url and UseDefaultCredentials properties share one flag that decides
' whether moving away from a local endpoint drops default credentials.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TortafenWsEstampadorRexistro

    ''' <summary>
    ''' Proxy class bound to the service's SOAP binding named ServiceSoap. The debugger attribute
    ''' makes stepping pass over its members, and the designer category keeps it opened as code
    ''' rather than in a design surface. It holds no operation state beyond the cached completion
    ''' delegates and the credentials flag, so one instance can serve several operations. Requests
    ''' still go through the base class's shared connection settings such as Url, Timeout and
    ''' credentials.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Completion callback for FirmarAsync, created on the first Async call and reused
        ''' afterwards, so every asynchronous Firmar call is routed to OnFirmarOperationCompleted
        ''' through the same delegate instance.
        ''' </summary>
        Private FirmarOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Cached callback for FirmarEstamparAsync; it stays Nothing until the first asynchronous
        ''' FirmarEstampar call assigns OnFirmarEstamparOperationCompleted to it.
        ''' </summary>
        Private FirmarEstamparOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Cached callback for FirmarEstamparSelloNuevoAsync, filled lazily the same way and
        ''' pointing at OnFirmarEstamparSelloNuevoOperationCompleted.
        ''' </summary>
        Private FirmarEstamparSelloNuevoOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Cached callback for FirmarEstamparSelloAsync, assigned on first use to
        ''' OnFirmarEstamparSelloOperationCompleted.
        ''' </summary>
        Private FirmarEstamparSelloOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Cached callback for FirmarArchivoAsync, assigned on first use to
        ''' OnFirmarArchivoOperationCompleted.
        ''' </summary>
        Private FirmarArchivoOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Cached callback for FirmarArchivoModAsync, assigned on first use to
        ''' OnFirmarArchivoModOperationCompleted.
        ''' </summary>
        Private FirmarArchivoModOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Cached callback for FirmarArchivoNuevoSelloAsync, assigned on first use to
        ''' OnFirmarArchivoNuevoSelloOperationCompleted.
        ''' </summary>
        Private FirmarArchivoNuevoSelloOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Cached callback for FirmarArchivoSelloAsync, assigned on first use to
        ''' OnFirmarArchivoSelloOperationCompleted.
        ''' </summary>
        Private FirmarArchivoSelloOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Cached callback for FirmarBytesArchivoNuevoSelloAsync, assigned on first use to
        ''' OnFirmarBytesArchivoNuevoSelloOperationCompleted.
        ''' </summary>
        Private FirmarBytesArchivoNuevoSelloOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Cached callback for FirmarArchivoVisibleAsync, assigned on first use to
        ''' OnFirmarArchivoVisibleOperationCompleted.
        ''' </summary>
        Private FirmarArchivoVisibleOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Cached callback for FirmarEstamparBytesArchivoSelloSoporteOriginalAsync, assigned on
        ''' first use to the matching private completion handler.
        ''' </summary>
        Private FirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Records whether the credentials choice came from the caller (True) or was switched on
        ''' automatically because the endpoint was local (False). The Url setter reads it to decide
        ''' whether leaving a local endpoint should undo the automatic choice. The
        ''' UseDefaultCredentials setter sets it to True.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' Points the proxy at the configured endpoint and settles the initial credentials mode.
        ''' The Url assignment runs through the shadowed setter below, which at that moment sees an
        ''' empty base Url. That setter's local-endpoint test therefore returns False and it changes
        ''' nothing but the address.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The endpoint comes from a typed application setting, so changing the service address
            ' means editing configuration, not this code. A value that System.Uri cannot parse as
            ' an absolute URI makes the IsLocalFileSystemWebService check on the next line throw,
            ' and construction fails.
            Me.Url = Global.SolteVan.ComponentesDeServidor.RegistroDocumental.My.MySettings.Default.SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWsEstampadorRegistro1_Service
            ' A local endpoint is one whose host is localhost and whose port is 1024 or higher.
            ' Only in that case are the current user's Windows credentials sent by default.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Assigning through Me goes to the shadowed property, which would mark the choice
                ' explicit; the next line sets the flag back to False so the choice stays marked
                ' as automatic.
                Me.UseDefaultCredentials = true
                ' Keeps the flag at False so that a later change of Url to a non-local endpoint
                ' can switch default credentials off again.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a remote endpoint the current setting counts as deliberate, so later Url
                ' changes never touch UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        ''' <summary>
        ''' Shadows the base Url so that changing the endpoint can also undo the automatic
        ''' credentials choice made for a local endpoint. Code that holds the proxy through a
        ''' base-class reference calls the base property and skips this logic.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' The getter just returns the base value; no state is kept here.
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current address is local, credentials were
                ' switched on automatically, and the new address is not local. For example, going
                ' from host localhost on port 8080 to a remote host clears UseDefaultCredentials.
                ' Going from localhost on 8080 to localhost on 9090 keeps it. If the caller had
                ' set UseDefaultCredentials, the flag is True and nothing changes.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes to MyBase so the explicit flag stays False; going through Me would
                    ' mark the reset as a caller choice and change later Url behaviour.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The address is stored only after the credentials decision, because that decision
                ' compares the old base Url with the new value.
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows the base property so that any assignment by a caller is remembered as explicit
        ''' and no longer undone by the Url setter.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The value is stored first; the flag is then set whatever the value is, so
                ' setting False also counts as an explicit choice.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' Raised when an asynchronous Firmar call finishes, succeeds, fails or is cancelled. It is
        ''' only raised from OnFirmarOperationCompleted, and only if a handler is attached at that
        ''' moment.
        ''' </summary>
        Public Event FirmarCompleted As FirmarCompletedEventHandler

        ''' <summary>
        ''' Raised by OnFirmarEstamparOperationCompleted when a FirmarEstamparAsync call finishes.
        ''' </summary>
        Public Event FirmarEstamparCompleted As FirmarEstamparCompletedEventHandler

        ''' <summary>
        ''' Raised by OnFirmarEstamparSelloNuevoOperationCompleted; its event arguments carry the
        ''' full results array, including the certificate bytes and data table the service sends
        ''' back.
        ''' </summary>
        Public Event FirmarEstamparSelloNuevoCompleted As FirmarEstamparSelloNuevoCompletedEventHandler

        ''' <summary>
        ''' Raised by OnFirmarEstamparSelloOperationCompleted; like the previous event, its results
        ''' array includes the returned certificate bytes and data table.
        ''' </summary>
        Public Event FirmarEstamparSelloCompleted As FirmarEstamparSelloCompletedEventHandler

        ''' <summary>
        ''' Raised by OnFirmarArchivoOperationCompleted when a FirmarArchivoAsync call finishes.
        ''' </summary>
        Public Event FirmarArchivoCompleted As FirmarArchivoCompletedEventHandler

        ''' <summary>
        ''' Raised by OnFirmarArchivoModOperationCompleted when a FirmarArchivoModAsync call
        ''' finishes.
        ''' </summary>
        Public Event FirmarArchivoModCompleted As FirmarArchivoModCompletedEventHandler

        ''' <summary>
        ''' Raised by OnFirmarArchivoNuevoSelloOperationCompleted when a
        ''' FirmarArchivoNuevoSelloAsync call finishes.
        ''' </summary>
        Public Event FirmarArchivoNuevoSelloCompleted As FirmarArchivoNuevoSelloCompletedEventHandler

        ''' <summary>
        ''' Raised by OnFirmarArchivoSelloOperationCompleted when a FirmarArchivoSelloAsync call
        ''' finishes.
        ''' </summary>
        Public Event FirmarArchivoSelloCompleted As FirmarArchivoSelloCompletedEventHandler

        ''' <summary>
        ''' Raised by OnFirmarBytesArchivoNuevoSelloOperationCompleted; its results array holds the
        ''' byte array returned by the service at index 1.
        ''' </summary>
        Public Event FirmarBytesArchivoNuevoSelloCompleted As FirmarBytesArchivoNuevoSelloCompletedEventHandler

        ''' <summary>
        ''' Raised by OnFirmarArchivoVisibleOperationCompleted when a FirmarArchivoVisibleAsync call
        ''' finishes.
        ''' </summary>
        Public Event FirmarArchivoVisibleCompleted As FirmarArchivoVisibleCompletedEventHandler

        ''' <summary>
        ''' Raised by the matching private handler; its results array holds the returned byte array
        ''' at index 1.
        ''' </summary>
        Public Event FirmarEstamparBytesArchivoSelloSoporteOriginalCompleted As FirmarEstamparBytesArchivoSelloSoporteOriginalCompletedEventHandler

        ''' <summary>
        ''' Document/literal, wrapped: the nine parameters become child elements of one request
        ''' element named after the operation, and the SOAP action header carries the operation
        ''' name. Parameter names and order are part of the wire contract, so renaming or reordering
        ''' them breaks the call against the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Firmar", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Firmar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean) As Boolean
            ' Blocks until the response arrives. A SOAP fault comes back from Invoke as a
            ' SoapException, and a transport failure as a WebException, instead of as a False
            ' result. The array order must match the declared parameter order exactly.
            Dim results() As Object = Me.Invoke("Firmar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal})
            ' Slot 0 of the results is always the operation's return value; this operation has no
            ' by-reference outputs, so the array holds nothing else that is read.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Starts the same request without blocking. The caller must later pass the returned
        ''' IAsyncResult to EndFirmar to obtain the result, and the callback, if given, runs when
        ''' the response is ready.
        ''' </summary>
        Public Function BeginFirmar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Firmar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Completes a call started by BeginFirmar. EndInvoke waits if the response has not arrived
        ''' yet and rethrows any fault or transport error from the request here.
        ''' </summary>
        Public Function EndFirmar(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Convenience overload that passes Nothing as user state, so callers cannot tell its
        ''' completions apart from other calls that also pass Nothing.
        ''' </summary>
        Public Overloads Sub FirmarAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean)
            Me.FirmarAsync(dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, Nothing)
        End Sub

        ''' <summary>
        ''' Event-based form: the request runs in the background and the outcome is delivered
        ''' through FirmarCompleted rather than returned. The userState value comes back in the
        ''' event arguments and is what CancelAsync uses to target this call.
        ''' </summary>
        Public Overloads Sub FirmarAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal userState As Object)
            ' Lazily builds the completion delegate once and caches it in the field, so repeated
            ' calls do not allocate a new delegate each time.
            If (Me.FirmarOperationCompleted Is Nothing) Then
                Me.FirmarOperationCompleted = AddressOf Me.OnFirmarOperationCompleted
            End If
            ' InvokeAsync passes the completed InvokeCompletedEventArgs to the cached callback,
            ' posted through the synchronization context that was current when the call started,
            ' so a UI caller receives it on its own thread.
            Me.InvokeAsync("Firmar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal}, Me.FirmarOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Bridges the untyped callback argument to the typed event; it is the only place
        ''' FirmarCompleted is raised.
        ''' </summary>
        Private Sub OnFirmarOperationCompleted(ByVal arg As Object)
            ' FirmarCompletedEvent is the hidden backing field the language creates for the event.
            ' If no handler is attached, the whole completion, including any error, is dropped
            ' without notice.
            If (Not (Me.FirmarCompletedEvent) Is Nothing) Then
                ' The cast is sound because InvokeAsync always passes an InvokeCompletedEventArgs
                ' to the callback registered above.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are copied unchanged into the typed
                ' arguments; when Error is set or the call was cancelled, Results should not be
                ' relied on.
                RaiseEvent FirmarCompleted(Me, New FirmarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same wire contract as Firmar plus one trailing integer element, iIdSello; the SOAP
        ''' action is the operation name FirmarEstampar.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarEstampar", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarEstampar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer) As Boolean
            ' Ten values in declared order, with iIdSello last; a mismatch in count or order would
            ' send wrong elements to the service.
            Dim results() As Object = Me.Invoke("FirmarEstampar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello})
            ' Only the Boolean return value in slot 0 comes back; there are no output parameters.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Non-blocking start of FirmarEstampar; finish it with EndFirmarEstampar using the
        ''' returned IAsyncResult.
        ''' </summary>
        Public Function BeginFirmarEstampar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarEstampar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Waits for and unpacks the response of a call started by BeginFirmarEstampar, rethrowing
        ''' any error raised while the request ran.
        ''' </summary>
        Public Function EndFirmarEstampar(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Overload without user state; it forwards to the full overload with Nothing.
        ''' </summary>
        Public Overloads Sub FirmarEstamparAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer)
            Me.FirmarEstamparAsync(dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, Nothing)
        End Sub

        ''' <summary>
        ''' Starts FirmarEstampar in the background; the outcome arrives through
        ''' FirmarEstamparCompleted.
        ''' </summary>
        Public Overloads Sub FirmarEstamparAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal userState As Object)
            ' Lazy, one-time creation of the cached completion delegate for this operation.
            If (Me.FirmarEstamparOperationCompleted Is Nothing) Then
                Me.FirmarEstamparOperationCompleted = AddressOf Me.OnFirmarEstamparOperationCompleted
            End If
            ' Same argument array as the blocking call, so all three forms send an identical
            ' request body.
            Me.InvokeAsync("FirmarEstampar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello}, Me.FirmarEstamparOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Turns the untyped completion into the typed FirmarEstamparCompleted event, or drops it
        ''' when no handler is attached.
        ''' </summary>
        Private Sub OnFirmarEstamparOperationCompleted(ByVal arg As Object)
            ' Tests the event's hidden backing field; without a subscriber nothing is raised and
            ' errors go unseen.
            If (Not (Me.FirmarEstamparCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The raw results array is handed on, so slot 0 in the event arguments holds the
                ' Boolean return value.
                RaiseEvent FirmarEstamparCompleted(Me, New FirmarEstamparCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Adds two by-reference parameters. The byte array is sent as a base64Binary element, and
        ''' both it and the data table are sent in the request and then replaced with what the
        ''' response returns.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarEstamparSelloNuevo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarEstamparSelloNuevo(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oCertBytes() As Byte, ByRef dtDatosCertificados As System.Data.DataTable) As Boolean
            ' The by-reference values are sent in their current state as the eleventh and twelfth
            ' elements; passing Nothing sends them empty or omitted.
            Dim results() As Object = Me.Invoke("FirmarEstamparSelloNuevo", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados})
            ' Output slots follow the order of by-reference parameters in the signature: slot 1 is
            ' oCertBytes and slot 2 is dtDatosCertificados. Whatever the caller passed in is
            ' replaced, even by Nothing if the response carries no value.
            oCertBytes = CType(results(1),Byte())
            dtDatosCertificados = CType(results(2),System.Data.DataTable)
            ' The return value is read last but always sits in slot 0, ahead of the outputs.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Begin forms cannot have by-reference parameters, so the certificate bytes and table are
        ''' passed by value here, and their updated values only come back through
        ''' EndFirmarEstamparSelloNuevo.
        ''' </summary>
        Public Function BeginFirmarEstamparSelloNuevo(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarEstamparSelloNuevo", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Receives the outputs through its own by-reference parameters, using the same slot
        ''' mapping as the blocking call: 1 for the bytes, 2 for the table.
        ''' </summary>
        Public Function EndFirmarEstamparSelloNuevo(ByVal asyncResult As System.IAsyncResult, ByRef oCertBytes() As Byte, ByRef dtDatosCertificados As System.Data.DataTable) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oCertBytes = CType(results(1),Byte())
            dtDatosCertificados = CType(results(2),System.Data.DataTable)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' The Async forms also take the certificate bytes and table by value; the caller's
        ''' variables are never updated, and the returned values must be read from the completion
        ''' event's results.
        ''' </summary>
        Public Overloads Sub FirmarEstamparSelloNuevoAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable)
            Me.FirmarEstamparSelloNuevoAsync(dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados, Nothing)
        End Sub

        ''' <summary>
        ''' Background call whose updated certificate bytes and table appear in the
        ''' FirmarEstamparSelloNuevoCompleted results at indexes 1 and 2.
        ''' </summary>
        Public Overloads Sub FirmarEstamparSelloNuevoAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable, ByVal userState As Object)
            ' One-time creation of the cached completion delegate for this operation.
            If (Me.FirmarEstamparSelloNuevoOperationCompleted Is Nothing) Then
                Me.FirmarEstamparSelloNuevoOperationCompleted = AddressOf Me.OnFirmarEstamparSelloNuevoOperationCompleted
            End If
            ' Request body identical to the blocking form, including the current contents of the
            ' two in-out values.
            Me.InvokeAsync("FirmarEstamparSelloNuevo", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados}, Me.FirmarEstamparSelloNuevoOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Forwards the completion to FirmarEstamparSelloNuevoCompleted when at least one handler
        ''' is attached.
        ''' </summary>
        Private Sub OnFirmarEstamparSelloNuevoOperationCompleted(ByVal arg As Object)
            ' Without a subscriber the returned bytes and table are lost along with any error.
            If (Not (Me.FirmarEstamparSelloNuevoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results array is passed whole, so handlers must index into it themselves to
                ' reach the two outputs.
                RaiseEvent FirmarEstamparSelloNuevoCompleted(Me, New FirmarEstamparSelloNuevoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Extends FirmarEstamparSelloNuevo with three trailing inputs after the two in-out values;
        ''' the in-out values keep their positions 11 and 12 in the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarEstamparSello", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarEstamparSello(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oCertBytes() As Byte, ByRef dtDatosCertificados As System.Data.DataTable, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaExpedienteOriginalString As String) As Boolean
            ' Fifteen values in declared order, with the two in-out values in the middle of the
            ' array, not at the end.
            Dim results() As Object = Me.Invoke("FirmarEstamparSello", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados, bConDiligencia, sCodigoExpedienteOriginal, sFechaExpedienteOriginalString})
            ' Although the by-reference values sit in the middle of the request, they come back in
            ' slots 1 and 2 because the response lists only the return value and the outputs.
            oCertBytes = CType(results(1),Byte())
            dtDatosCertificados = CType(results(2),System.Data.DataTable)
            ' Slot 0 holds the Boolean result; the three trailing inputs have no counterpart in
            ' the response.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' By-value form of the same request; the updated bytes and table are retrieved only
        ''' through EndFirmarEstamparSello.
        ''' </summary>
        Public Function BeginFirmarEstamparSello(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaExpedienteOriginalString As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarEstamparSello", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados, bConDiligencia, sCodigoExpedienteOriginal, sFechaExpedienteOriginalString}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Copies slot 1 into oCertBytes and slot 2 into dtDatosCertificados before returning the
        ''' Boolean from slot 0.
        ''' </summary>
        Public Function EndFirmarEstamparSello(ByVal asyncResult As System.IAsyncResult, ByRef oCertBytes() As Byte, ByRef dtDatosCertificados As System.Data.DataTable) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oCertBytes = CType(results(1),Byte())
            dtDatosCertificados = CType(results(2),System.Data.DataTable)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Overload without user state that forwards every argument and passes Nothing as the
        ''' state.
        ''' </summary>
        Public Overloads Sub FirmarEstamparSelloAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaExpedienteOriginalString As String)
            Me.FirmarEstamparSelloAsync(dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados, bConDiligencia, sCodigoExpedienteOriginal, sFechaExpedienteOriginalString, Nothing)
        End Sub

        ''' <summary>
        ''' Background form; results for the two outputs appear in the FirmarEstamparSelloCompleted
        ''' event arguments, not in the caller's variables.
        ''' </summary>
        Public Overloads Sub FirmarEstamparSelloAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaExpedienteOriginalString As String, ByVal userState As Object)
            ' Lazily creates and caches the delegate that routes completions to
            ' OnFirmarEstamparSelloOperationCompleted.
            If (Me.FirmarEstamparSelloOperationCompleted Is Nothing) Then
                Me.FirmarEstamparSelloOperationCompleted = AddressOf Me.OnFirmarEstamparSelloOperationCompleted
            End If
            ' Sends exactly the fifteen-element array used by the blocking call.
            Me.InvokeAsync("FirmarEstamparSello", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados, bConDiligencia, sCodigoExpedienteOriginal, sFechaExpedienteOriginalString}, Me.FirmarEstamparSelloOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Raises FirmarEstamparSelloCompleted from the completion data, provided a handler is
        ''' attached.
        ''' </summary>
        Private Sub OnFirmarEstamparSelloOperationCompleted(ByVal arg As Object)
            ' No subscriber means no notification and no visible error.
            If (Not (Me.FirmarEstamparSelloCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, error, cancellation flag and user state pass through unchanged.
                RaiseEvent FirmarEstamparSelloCompleted(Me, New FirmarEstamparSelloCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' A path-based operation: it sends a file path string and other options instead of a data
        ''' set. The service reads the path on its own side, so it must be meaningful to the server,
        ''' not to this client.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarArchivo(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean) As Boolean
            ' Ten values in declared order, ending with iIdSello and bProteger.
            Dim results() As Object = Me.Invoke("FirmarArchivo", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger})
            ' No outputs: only the Boolean in slot 0 is read.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Non-blocking start of FirmarArchivo; pair it with EndFirmarArchivo.
        ''' </summary>
        Public Function BeginFirmarArchivo(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivo", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Completes a FirmarArchivo call started with BeginFirmarArchivo and returns slot 0.
        ''' </summary>
        Public Function EndFirmarArchivo(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Overload without user state; forwards with Nothing.
        ''' </summary>
        Public Overloads Sub FirmarArchivoAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean)
            Me.FirmarArchivoAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger, Nothing)
        End Sub

        ''' <summary>
        ''' Background FirmarArchivo call reported through FirmarArchivoCompleted.
        ''' </summary>
        Public Overloads Sub FirmarArchivoAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal userState As Object)
            ' One-time lazy creation of this operation's completion delegate.
            If (Me.FirmarArchivoOperationCompleted Is Nothing) Then
                Me.FirmarArchivoOperationCompleted = AddressOf Me.OnFirmarArchivoOperationCompleted
            End If
            ' Same request array as the blocking form.
            Me.InvokeAsync("FirmarArchivo", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger}, Me.FirmarArchivoOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Typed wrapper around the untyped completion for FirmarArchivo.
        ''' </summary>
        Private Sub OnFirmarArchivoOperationCompleted(ByVal arg As Object)
            ' Completion is dropped when the event has no handlers.
            If (Not (Me.FirmarArchivoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes the completion data through unchanged into the typed event arguments.
                RaiseEvent FirmarArchivoCompleted(Me, New FirmarArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' FirmarArchivo plus two trailing string elements; order is significant on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivoMod", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarArchivoMod(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal sCodigoExpedienteMod As String, ByVal sFechaVisadoMod As String) As Boolean
            ' Twelve values, the last two being sCodigoExpedienteMod and sFechaVisadoMod.
            Dim results() As Object = Me.Invoke("FirmarArchivoMod", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger, sCodigoExpedienteMod, sFechaVisadoMod})
            ' Only the Boolean in slot 0 comes back.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Begin form for FirmarArchivoMod; finish with EndFirmarArchivoMod.
        ''' </summary>
        Public Function BeginFirmarArchivoMod(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal sCodigoExpedienteMod As String, ByVal sFechaVisadoMod As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivoMod", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger, sCodigoExpedienteMod, sFechaVisadoMod}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Waits for completion of a BeginFirmarArchivoMod call and returns its Boolean.
        ''' </summary>
        Public Function EndFirmarArchivoMod(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Overload without user state; forwards with Nothing.
        ''' </summary>
        Public Overloads Sub FirmarArchivoModAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal sCodigoExpedienteMod As String, ByVal sFechaVisadoMod As String)
            Me.FirmarArchivoModAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger, sCodigoExpedienteMod, sFechaVisadoMod, Nothing)
        End Sub

        ''' <summary>
        ''' Background form reported through FirmarArchivoModCompleted.
        ''' </summary>
        Public Overloads Sub FirmarArchivoModAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal sCodigoExpedienteMod As String, ByVal sFechaVisadoMod As String, ByVal userState As Object)
            ' Lazy, cached creation of the completion delegate.
            If (Me.FirmarArchivoModOperationCompleted Is Nothing) Then
                Me.FirmarArchivoModOperationCompleted = AddressOf Me.OnFirmarArchivoModOperationCompleted
            End If
            ' Identical twelve-element request to the blocking form.
            Me.InvokeAsync("FirmarArchivoMod", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger, sCodigoExpedienteMod, sFechaVisadoMod}, Me.FirmarArchivoModOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Raises FirmarArchivoModCompleted when handlers exist.
        ''' </summary>
        Private Sub OnFirmarArchivoModOperationCompleted(ByVal arg As Object)
            ' Tests the hidden backing field of the event; with no subscriber nothing happens.
            If (Not (Me.FirmarArchivoModCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Forwards completion data without change.
                RaiseEvent FirmarArchivoModCompleted(Me, New FirmarArchivoModCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Path-based call that carries a date parameter. The Date value is serialized by the XML
        ''' serializer as a date-time element, so its Kind can affect how the time zone is written.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivoNuevoSello", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarArchivoNuevoSello(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date) As Boolean
            ' Twelve values in declared order; bProteger comes before iTipoSellado here, unlike
            ' FirmarArchivo, where iIdSello comes before bProteger.
            Dim results() As Object = Me.Invoke("FirmarArchivoNuevoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve})
            ' Only the Boolean in slot 0 is read; there are no outputs.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Begin form for FirmarArchivoNuevoSello; finish with EndFirmarArchivoNuevoSello.
        ''' </summary>
        Public Function BeginFirmarArchivoNuevoSello(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivoNuevoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Waits for a BeginFirmarArchivoNuevoSello call to complete and returns its Boolean.
        ''' </summary>
        Public Function EndFirmarArchivoNuevoSello(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Overload without user state; forwards with Nothing.
        ''' </summary>
        Public Overloads Sub FirmarArchivoNuevoSelloAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date)
            Me.FirmarArchivoNuevoSelloAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, Nothing)
        End Sub

        ''' <summary>
        ''' Background form reported through FirmarArchivoNuevoSelloCompleted.
        ''' </summary>
        Public Overloads Sub FirmarArchivoNuevoSelloAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal userState As Object)
            ' Lazy creation of the cached completion delegate.
            If (Me.FirmarArchivoNuevoSelloOperationCompleted Is Nothing) Then
                Me.FirmarArchivoNuevoSelloOperationCompleted = AddressOf Me.OnFirmarArchivoNuevoSelloOperationCompleted
            End If
            ' Same twelve-element request as the blocking form.
            Me.InvokeAsync("FirmarArchivoNuevoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve}, Me.FirmarArchivoNuevoSelloOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Converts the completion into FirmarArchivoNuevoSelloCompleted.
        ''' </summary>
        Private Sub OnFirmarArchivoNuevoSelloOperationCompleted(ByVal arg As Object)
            ' No handler, no notification.
            If (Not (Me.FirmarArchivoNuevoSelloCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Completion data is passed through unchanged.
                RaiseEvent FirmarArchivoNuevoSelloCompleted(Me, New FirmarArchivoNuevoSelloCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' FirmarArchivoNuevoSello plus three trailing inputs; still no outputs beyond the Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivoSello", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarArchivoSello(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaVisadoExpedienteOriginal As String) As Boolean
            ' Fifteen values in declared order; the three added values follow dFechaCve.
            Dim results() As Object = Me.Invoke("FirmarArchivoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, bConDiligencia, sCodigoExpedienteOriginal, sFechaVisadoExpedienteOriginal})
            ' Slot 0 holds the only value returned.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Begin form; complete with EndFirmarArchivoSello.
        ''' </summary>
        Public Function BeginFirmarArchivoSello(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaVisadoExpedienteOriginal As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, bConDiligencia, sCodigoExpedienteOriginal, sFechaVisadoExpedienteOriginal}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Returns the Boolean from a BeginFirmarArchivoSello call, rethrowing any request error.
        ''' </summary>
        Public Function EndFirmarArchivoSello(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Overload without user state; forwards with Nothing.
        ''' </summary>
        Public Overloads Sub FirmarArchivoSelloAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaVisadoExpedienteOriginal As String)
            Me.FirmarArchivoSelloAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, bConDiligencia, sCodigoExpedienteOriginal, sFechaVisadoExpedienteOriginal, Nothing)
        End Sub

        ''' <summary>
        ''' Background form reported through FirmarArchivoSelloCompleted.
        ''' </summary>
        Public Overloads Sub FirmarArchivoSelloAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaVisadoExpedienteOriginal As String, ByVal userState As Object)
            ' Lazy, one-time creation of this operation's completion delegate.
            If (Me.FirmarArchivoSelloOperationCompleted Is Nothing) Then
                Me.FirmarArchivoSelloOperationCompleted = AddressOf Me.OnFirmarArchivoSelloOperationCompleted
            End If
            ' Identical fifteen-element request to the blocking form.
            Me.InvokeAsync("FirmarArchivoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, bConDiligencia, sCodigoExpedienteOriginal, sFechaVisadoExpedienteOriginal}, Me.FirmarArchivoSelloOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Converts the completion into FirmarArchivoSelloCompleted.
        ''' </summary>
        Private Sub OnFirmarArchivoSelloOperationCompleted(ByVal arg As Object)
            ' Without a subscriber, completion and errors are dropped.
            If (Not (Me.FirmarArchivoSelloCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Completion data forwarded unchanged.
                RaiseEvent FirmarArchivoSelloCompleted(Me, New FirmarArchivoSelloCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends the file content itself as a base64Binary element instead of a path, and takes the
        ''' processed content back into the same variable.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarBytesArchivoNuevoSello", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarBytesArchivoNuevoSello(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oArchivo() As Byte, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date) As Boolean
            ' The whole byte array is embedded in the request body, so message size grows with the
            ' file, by about a third after base64 encoding.
            Dim results() As Object = Me.Invoke("FirmarBytesArchivoNuevoSello", New Object() {oArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve})
            ' The caller's array is replaced by slot 1 of the response; the original bytes are no
            ' longer referenced through oArchivo after this line.
            oArchivo = CType(results(1),Byte())
            ' The Boolean return is still in slot 0, ahead of the returned bytes.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' By-value form: the caller's array is not replaced; the returned bytes come only from
        ''' EndFirmarBytesArchivoNuevoSello.
        ''' </summary>
        Public Function BeginFirmarBytesArchivoNuevoSello(ByVal oArchivo() As Byte, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarBytesArchivoNuevoSello", New Object() {oArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Writes the returned bytes from slot 1 into oArchivo and returns the Boolean from slot 0.
        ''' </summary>
        Public Function EndFirmarBytesArchivoNuevoSello(ByVal asyncResult As System.IAsyncResult, ByRef oArchivo() As Byte) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oArchivo = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' The Async forms take the array by value, so the processed content has to be read from
        ''' the completion event's results at index 1.
        ''' </summary>
        Public Overloads Sub FirmarBytesArchivoNuevoSelloAsync(ByVal oArchivo() As Byte, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date)
            Me.FirmarBytesArchivoNuevoSelloAsync(oArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, Nothing)
        End Sub

        ''' <summary>
        ''' Background form reported through FirmarBytesArchivoNuevoSelloCompleted.
        ''' </summary>
        Public Overloads Sub FirmarBytesArchivoNuevoSelloAsync(ByVal oArchivo() As Byte, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal userState As Object)
            ' Lazy, cached creation of the completion delegate.
            If (Me.FirmarBytesArchivoNuevoSelloOperationCompleted Is Nothing) Then
                Me.FirmarBytesArchivoNuevoSelloOperationCompleted = AddressOf Me.OnFirmarBytesArchivoNuevoSelloOperationCompleted
            End If
            ' Sends the same array, content included, as the blocking form.
            Me.InvokeAsync("FirmarBytesArchivoNuevoSello", New Object() {oArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve}, Me.FirmarBytesArchivoNuevoSelloOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Converts the completion into FirmarBytesArchivoNuevoSelloCompleted.
        ''' </summary>
        Private Sub OnFirmarBytesArchivoNuevoSelloOperationCompleted(ByVal arg As Object)
            ' If nothing is subscribed, the returned bytes are discarded along with any error.
            If (Not (Me.FirmarBytesArchivoNuevoSelloCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results array, with the returned bytes at index 1, is passed through whole.
                RaiseEvent FirmarBytesArchivoNuevoSelloCompleted(Me, New FirmarBytesArchivoNuevoSelloCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Path-based call whose last three parameters are two strings and an integer array. The
        ''' array is serialized as a sequence of elements, and Nothing leaves it out of the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivoVisible", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarArchivoVisible(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer) As Boolean
            ' Twelve values in declared order, ending with the integer array.
            Dim results() As Object = Me.Invoke("FirmarArchivoVisible", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas})
            ' Only the Boolean in slot 0 comes back.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Begin form for FirmarArchivoVisible; finish with EndFirmarArchivoVisible.
        ''' </summary>
        Public Function BeginFirmarArchivoVisible(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivoVisible", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Returns the Boolean from a BeginFirmarArchivoVisible call.
        ''' </summary>
        Public Function EndFirmarArchivoVisible(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Overload without user state; forwards with Nothing.
        ''' </summary>
        Public Overloads Sub FirmarArchivoVisibleAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer)
            Me.FirmarArchivoVisibleAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas, Nothing)
        End Sub

        ''' <summary>
        ''' Background form reported through FirmarArchivoVisibleCompleted.
        ''' </summary>
        Public Overloads Sub FirmarArchivoVisibleAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer, ByVal userState As Object)
            ' Lazy creation of the cached completion delegate.
            If (Me.FirmarArchivoVisibleOperationCompleted Is Nothing) Then
                Me.FirmarArchivoVisibleOperationCompleted = AddressOf Me.OnFirmarArchivoVisibleOperationCompleted
            End If
            ' Same twelve-element request as the blocking form.
            Me.InvokeAsync("FirmarArchivoVisible", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas}, Me.FirmarArchivoVisibleOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Converts the completion into FirmarArchivoVisibleCompleted.
        ''' </summary>
        Private Sub OnFirmarArchivoVisibleOperationCompleted(ByVal arg As Object)
            ' Nothing is raised when no handler is attached.
            If (Not (Me.FirmarArchivoVisibleCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Completion data forwarded unchanged.
                RaiseEvent FirmarArchivoVisibleCompleted(Me, New FirmarArchivoVisibleCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Byte-content operation with its own parameter set; like FirmarBytesArchivoNuevoSello,
        ''' the content travels as base64 and the processed content replaces the caller's array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarEstamparBytesArchivoSelloSoporteOriginal", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarEstamparBytesArchivoSelloSoporteOriginal(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oArchivo() As Byte, ByVal sCodigo As String, ByVal sCve As String, ByVal dFechaCve As Date, ByVal sCodigoTP As String, ByVal sTextoCodigoQR As String, ByVal bFirmar As Boolean, ByVal iNumPaginasPortada As Integer, ByVal iNumCopiasPorPagina As Integer) As Boolean
            ' Nine values in declared order, starting with the content bytes.
            Dim results() As Object = Me.Invoke("FirmarEstamparBytesArchivoSelloSoporteOriginal", New Object() {oArchivo, sCodigo, sCve, dFechaCve, sCodigoTP, sTextoCodigoQR, bFirmar, iNumPaginasPortada, iNumCopiasPorPagina})
            ' Slot 1 holds the returned bytes and replaces the caller's array; slot 0 holds the
            ' Boolean.
            oArchivo = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' By-value form; retrieve the returned bytes with
        ''' EndFirmarEstamparBytesArchivoSelloSoporteOriginal.
        ''' </summary>
        Public Function BeginFirmarEstamparBytesArchivoSelloSoporteOriginal(ByVal oArchivo() As Byte, ByVal sCodigo As String, ByVal sCve As String, ByVal dFechaCve As Date, ByVal sCodigoTP As String, ByVal sTextoCodigoQR As String, ByVal bFirmar As Boolean, ByVal iNumPaginasPortada As Integer, ByVal iNumCopiasPorPagina As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarEstamparBytesArchivoSelloSoporteOriginal", New Object() {oArchivo, sCodigo, sCve, dFechaCve, sCodigoTP, sTextoCodigoQR, bFirmar, iNumPaginasPortada, iNumCopiasPorPagina}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Copies the returned bytes from slot 1 into oArchivo and returns the Boolean from slot 0.
        ''' </summary>
        Public Function EndFirmarEstamparBytesArchivoSelloSoporteOriginal(ByVal asyncResult As System.IAsyncResult, ByRef oArchivo() As Byte) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oArchivo = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Overload without user state; the processed content can only be read from the event's
        ''' results.
        ''' </summary>
        Public Overloads Sub FirmarEstamparBytesArchivoSelloSoporteOriginalAsync(ByVal oArchivo() As Byte, ByVal sCodigo As String, ByVal sCve As String, ByVal dFechaCve As Date, ByVal sCodigoTP As String, ByVal sTextoCodigoQR As String, ByVal bFirmar As Boolean, ByVal iNumPaginasPortada As Integer, ByVal iNumCopiasPorPagina As Integer)
            Me.FirmarEstamparBytesArchivoSelloSoporteOriginalAsync(oArchivo, sCodigo, sCve, dFechaCve, sCodigoTP, sTextoCodigoQR, bFirmar, iNumPaginasPortada, iNumCopiasPorPagina, Nothing)
        End Sub

        ''' <summary>
        ''' Background form reported through
        ''' FirmarEstamparBytesArchivoSelloSoporteOriginalCompleted.
        ''' </summary>
        Public Overloads Sub FirmarEstamparBytesArchivoSelloSoporteOriginalAsync(ByVal oArchivo() As Byte, ByVal sCodigo As String, ByVal sCve As String, ByVal dFechaCve As Date, ByVal sCodigoTP As String, ByVal sTextoCodigoQR As String, ByVal bFirmar As Boolean, ByVal iNumPaginasPortada As Integer, ByVal iNumCopiasPorPagina As Integer, ByVal userState As Object)
            ' Lazy, one-time creation of the cached completion delegate.
            If (Me.FirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted Is Nothing) Then
                Me.FirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted = AddressOf Me.OnFirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted
            End If
            ' Sends the same nine-element array as the blocking form.
            Me.InvokeAsync("FirmarEstamparBytesArchivoSelloSoporteOriginal", New Object() {oArchivo, sCodigo, sCve, dFechaCve, sCodigoTP, sTextoCodigoQR, bFirmar, iNumPaginasPortada, iNumCopiasPorPagina}, Me.FirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Converts the completion into the typed event for this operation.
        ''' </summary>
        Private Sub OnFirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted(ByVal arg As Object)
            ' Returned bytes and any error are dropped without a subscriber.
            If (Not (Me.FirmarEstamparBytesArchivoSelloSoporteOriginalCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The results array passes through whole, with the returned bytes at index 1.
                RaiseEvent FirmarEstamparBytesArchivoSelloSoporteOriginalCompleted(Me, New FirmarEstamparBytesArchivoSelloSoporteOriginalCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Cancels a pending Async call started with the same userState. It only forwards to the
        ''' base class, whose InvokeAsync completion then reports Cancelled. It has no effect on
        ''' Begin/End or blocking calls.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Decides whether an endpoint counts as local for the credentials rules. Nothing or an
        ''' empty string gives False; otherwise the string must parse as an absolute URI.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Returns early so the empty address seen during construction never reaches the
            ' System.Uri constructor.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed address makes System.Uri throw a UriFormatException, which
            ' then surfaces from the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both tests must pass, and the host comparison ignores case. Host localhost with port
            ' 8080 gives True, and LOCALHOST with port 5000 also gives True. Localhost with the
            ' default HTTP port 80 gives False because 80 is below 1024. A loopback IP address
            ' gives False because only the host text is compared.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

End Namespace
