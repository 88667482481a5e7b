' Client proxy for a SOAP web service that signs and stamps documents given as datasets of files,
' as file paths or as byte arrays. Each operation can be called three ways: a blocking call built
' on Invoke, a Begin/End pair built on BeginInvoke and EndInvoke, and an ...Async method. The
' ...Async method hands a cached callback to InvokeAsync, which later runs the matching
' On...OperationCompleted handler that raises the ...Completed event. All three forms pack the
' arguments into an object array in the same order. Each reads the answer from a result array
' whose first slot is the Boolean return value and whose later slots hold any ByRef outputs. The
' constructor reads the address from application settings and turns on default Windows credentials
' only for a localhost address on a port of 1024 or above, and the shadowed Url and
' UseDefaultCredentials share a flag that decides whether a later address change turns them off
' again.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TortafenWSEstampadorSelloNuevo
    
    ''' <summary>
    ''' Requests and responses use the tempuri.org namespace and the ServiceSoap binding, and the
    ''' server must declare the same values.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Holds one completion callback per operation. It stays Nothing until that operation's
        ''' first ...Async call.
        ''' </summary>
        Private FirmarOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Each remaining field serves the operation whose name it carries and is filled in by that
        ''' operation's ...Async overload that takes userState. The delegate is bound to Me, so a
        ''' completion raises the event on the proxy that started the call.
        ''' </summary>
        Private FirmarEstamparOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FirmarEstamparSelloNuevoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FirmarEstamparSelloOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FirmarArchivoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FirmarArchivoModOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FirmarArchivoNuevoSelloOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FirmarArchivoSelloOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FirmarBytesArchivoNuevoSelloOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FirmarArchivoVisibleOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has set UseDefaultCredentials, or when the initial address was not
        ''' local. False only while default credentials were turned on by the constructor, which is
        ''' the only state in which the Url setter may turn them off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' No request is sent during construction. The only work done here is choosing the address
        ''' and the credential state.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs first, so MyBase.Url and MyBase.UseDefaultCredentials hold
            ' their base-class defaults before the shadowing members below read them.
            MyBase.New
            ' The address is read from application settings once per instance. A settings change
            ' affects only instances created afterwards.
            Me.Url = My.MySettings.Default.SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWSEstampadorSelloNuevo_Service
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowing setter, which also sets
                ' useDefaultCredentialsSetExplicitly to True, and that is why the flag is written
                ' again on the next line. Swapping these two lines would leave the flag True, so a
                ' later move to a remote address would keep these credentials.
                Me.UseDefaultCredentials = true
                ' False marks the credentials as set by this constructor, so a later change of Url
                ' to a remote host turns them off again.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' True here means the Url setter never changes UseDefaultCredentials for this
                ' instance, wherever the address is later moved.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that address changes made through this type can reset
        ''' credentials granted by the constructor. An assignment made through a
        ''' SoapHttpClientProtocol reference reaches MyBase.Url directly and skips that check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Returns the base value unchanged, so a read through this type and a read through
                ' a SoapHttpClientProtocol reference agree. Only assignment behaves differently
                ' between the two.
                Return MyBase.Url
            End Get
            Set
                ' The credentials are cleared only when all three conditions hold. The old address
                ' is a localhost one. Default credentials were switched on by the constructor
                ' rather than by the caller. The new address is not localhost. MyBase.Url is read
                ' before the assignment below, so this compares the old address with the new one;
                ' assigning first would compare the new address with itself and the credentials
                ' would never be cleared.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Stops the automatically granted Windows credentials from being sent to a
                    ' remote host once the address leaves localhost.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Assigned last so the check above still sees the previous address.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the caller chose a value. A value set
        ''' through a base-class reference is not recorded, so a later Url change may still clear
        ''' it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Reads pass straight through, and the flag is neither read nor changed here.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Example: the constructor enabled credentials for a localhost address, and the
                ' caller then sets this to True again. The flag becomes True, so a later Url
                ' change to a remote host keeps sending default credentials.
                MyBase.UseDefaultCredentials = value
                ' Any explicit assignment, True or False, pins the value, and later Url changes
                ' leave it alone.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each event is raised only for calls started with the matching ...Async method.
        ''' Synchronous calls and Begin/End calls never raise it.
        ''' </summary>
        Public Event FirmarCompleted As FirmarCompletedEventHandler
        
        Public Event FirmarEstamparCompleted As FirmarEstamparCompletedEventHandler
        
        Public Event FirmarEstamparSelloNuevoCompleted As FirmarEstamparSelloNuevoCompletedEventHandler
        
        Public Event FirmarEstamparSelloCompleted As FirmarEstamparSelloCompletedEventHandler
        
        Public Event FirmarArchivoCompleted As FirmarArchivoCompletedEventHandler
        
        Public Event FirmarArchivoModCompleted As FirmarArchivoModCompletedEventHandler
        
        Public Event FirmarArchivoNuevoSelloCompleted As FirmarArchivoNuevoSelloCompletedEventHandler
        
        Public Event FirmarArchivoSelloCompleted As FirmarArchivoSelloCompletedEventHandler
        
        Public Event FirmarBytesArchivoNuevoSelloCompleted As FirmarBytesArchivoNuevoSelloCompletedEventHandler
        
        Public Event FirmarArchivoVisibleCompleted As FirmarArchivoVisibleCompletedEventHandler
        
        Public Event FirmarEstamparBytesArchivoSelloSoporteOriginalCompleted As FirmarEstamparBytesArchivoSelloSoporteOriginalCompletedEventHandler
        
        ''' <summary>
        ''' Blocks the calling thread, including the Windows Forms UI thread, until the server
        ''' replies or the request times out. A SOAP fault is thrown as an exception, so a False
        ''' result is the server's own answer and not a transport failure.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Firmar", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Firmar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean) As Boolean
            ' The values must appear in the same order as this method's parameters, because they
            ' are serialized by position into the wrapped request.
            Dim results() As Object = Me.Invoke("Firmar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal})
            ' results(0) always holds the return value. Any ByRef outputs follow it from
            ' results(1) onward.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The result of a Begin call is available only by passing the returned IAsyncResult to
        ''' EndFirmar.
        ''' </summary>
        Public Function BeginFirmar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' BeginInvoke returns as soon as the request is started, and asyncState comes back as
            ' the AsyncState of the returned IAsyncResult. Unlike FirmarAsync, this path does not
            ' post the callback to a synchronization context, so a Windows Forms callback must
            ' marshal to the UI thread itself.
            Return Me.BeginInvoke("Firmar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Call once for each BeginFirmar result. If the call is still running, EndInvoke waits for
        ''' it, so calling this from the UI thread before completion blocks just as the synchronous
        ''' Firmar does.
        ''' </summary>
        Public Function EndFirmar(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' EndInvoke rethrows any exception raised by the call, including SOAP faults.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Forwards Nothing as userState, so the completed event reports Nothing in UserState.
        ''' </summary>
        Public Overloads Sub FirmarAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean)
            ' Every call made through this overload carries the same Nothing state. A second such
            ' call on this proxy while the first is still pending makes the base class throw, so
            ' use the overload below with a fresh object for each call when calls can overlap.
            Me.FirmarAsync(dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState comes back unchanged in the event's UserState and is the object CancelAsync
        ''' uses to pick out this call, so a distinct object per call lets one handler tell
        ''' overlapping calls apart.
        ''' </summary>
        Public Overloads Sub FirmarAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal userState As Object)
            ' The delegate is created on the first async call and reused for every later
            ' FirmarAsync call on this instance.
            If (Me.FirmarOperationCompleted Is Nothing) Then
                Me.FirmarOperationCompleted = AddressOf Me.OnFirmarOperationCompleted
            End If
            ' Returns at once, and the result arrives through FirmarCompleted. In a Windows Forms
            ' app the handlers run on the thread that started the call when that thread has a
            ' synchronization context.
            Me.InvokeAsync("Firmar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal}, Me.FirmarOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the call finishes, fails or is cancelled. arg is the InvokeCompletedEventArgs
        ''' supplied by InvokeAsync.
        ''' </summary>
        Private Sub OnFirmarOperationCompleted(ByVal arg As Object)
            ' FirmarCompletedEvent is the event's backing delegate. With no handler attached, the
            ' result and any error are dropped without notice.
            If (Not (Me.FirmarCompletedEvent) Is Nothing) Then
                ' invokeArgs.Results has the same layout as the array Invoke returns to Firmar,
                ' with the Boolean at index 0. It is handed whole to the event arguments.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error and Cancelled are passed on unchanged, so handlers must check them before
                ' reading the result.
                RaiseEvent FirmarCompleted(Me, New FirmarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Under document/literal wrapped style, each parameter's name becomes the name of its XML
        ''' element in the request. Renaming a parameter here changes the message, and the server no
        ''' longer matches that value to its own parameter. The SOAPAction URI must also equal the
        ''' server's action for FirmarEstampar.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarEstampar", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarEstampar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer) As Boolean
            ' Takes the Firmar argument list with iIdSello appended last, and the array order must
            ' keep it last.
            Dim results() As Object = Me.Invoke("FirmarEstampar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFirmarEstampar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Sends the same ten-value array as FirmarEstampar. Keeping the three array literals
            ' of this operation identical is what makes the synchronous, Begin and Async forms
            ' send the same message.
            Return Me.BeginInvoke("FirmarEstampar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pass only an IAsyncResult returned by BeginFirmarEstampar on this instance. The result
        ''' array is read by position as if it came from FirmarEstampar.
        ''' </summary>
        Public Function EndFirmarEstampar(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub FirmarEstamparAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer)
            ' Delegates with Nothing as userState, the same way FirmarAsync does for Firmar, and
            ' the same rule on overlapping calls applies.
            Me.FirmarEstamparAsync(dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, Nothing)
        End Sub
        
        Public Overloads Sub FirmarEstamparAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal userState As Object)
            If (Me.FirmarEstamparOperationCompleted Is Nothing) Then
                Me.FirmarEstamparOperationCompleted = AddressOf Me.OnFirmarEstamparOperationCompleted
            End If
            Me.InvokeAsync("FirmarEstampar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello}, Me.FirmarEstamparOperationCompleted, userState)
        End Sub
        
        Private Sub OnFirmarEstamparOperationCompleted(ByVal arg As Object)
            ' The handler list is read when the call completes, not when it starts. A handler
            ' attached after the call began but before it finished still receives the result, and
            ' one attached later receives nothing.
            If (Not (Me.FirmarEstamparCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event's sender is this proxy, so one handler shared by several proxies can
                ' tell them apart by sender.
                RaiseEvent FirmarEstamparCompleted(Me, New FirmarEstamparCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' oCertBytes and dtDatosCertificados travel both ways. The values passed in are sent to
        ''' the server, and the caller's variables are then replaced by what it returns, not filled
        ''' in place.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarEstamparSelloNuevo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarEstamparSelloNuevo(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oCertBytes() As Byte, ByRef dtDatosCertificados As System.Data.DataTable) As Boolean
            ' Twelve values go out, and the ByRef pair sits at zero-based positions 10 and 11 of
            ' the request. The response carries only the return value and the two outputs, so
            ' results has three entries.
            Dim results() As Object = Me.Invoke("FirmarEstamparSelloNuevo", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados})
            ' Outputs follow the return value in declaration order: results(1) holds the
            ' certificate bytes and results(2) holds the certificate table.
            oCertBytes = CType(results(1),Byte())
            ' A Nothing entry in results(1) or results(2) converts to Nothing, so the caller's
            ' array or table is cleared rather than kept.
            dtDatosCertificados = CType(results(2),System.Data.DataTable)
            ' Both outputs are written before the return value is read, so the caller's variables
            ' are updated even when the returned Boolean is False.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Begin takes the two in/out parameters ByVal. Their new values reach the caller only
        ''' through EndFirmarEstamparSelloNuevo.
        ''' </summary>
        Public Function BeginFirmarEstamparSelloNuevo(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarEstamparSelloNuevo", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pass variables here to receive the returned certificate bytes and table. The objects
        ''' given to BeginFirmarEstamparSelloNuevo are not updated.
        ''' </summary>
        Public Function EndFirmarEstamparSelloNuevo(ByVal asyncResult As System.IAsyncResult, ByRef oCertBytes() As Byte, ByRef dtDatosCertificados As System.Data.DataTable) As Boolean
            ' Must receive the IAsyncResult from BeginFirmarEstamparSelloNuevo, because the
            ' indexes below assume that operation's three-entry result array.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oCertBytes = CType(results(1),Byte())
            dtDatosCertificados = CType(results(2),System.Data.DataTable)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The async form takes the in/out parameters ByVal, so the returned values are available
        ''' only from the completed event's arguments.
        ''' </summary>
        Public Overloads Sub FirmarEstamparSelloNuevoAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable)
            Me.FirmarEstamparSelloNuevoAsync(dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados, Nothing)
        End Sub
        
        Public Overloads Sub FirmarEstamparSelloNuevoAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable, ByVal userState As Object)
            If (Me.FirmarEstamparSelloNuevoOperationCompleted Is Nothing) Then
                Me.FirmarEstamparSelloNuevoOperationCompleted = AddressOf Me.OnFirmarEstamparSelloNuevoOperationCompleted
            End If
            ' The values go in the same twelve-value order as the synchronous form. The returned
            ' bytes and table come back in the completed event's Results at indexes 1 and 2, next
            ' to the Boolean at index 0.
            Me.InvokeAsync("FirmarEstamparSelloNuevo", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados}, Me.FirmarEstamparSelloNuevoOperationCompleted, userState)
        End Sub
        
        Private Sub OnFirmarEstamparSelloNuevoOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarEstamparSelloNuevoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The whole Results array is passed on, so the event arguments keep the return
                ' value and both outputs together.
                RaiseEvent FirmarEstamparSelloNuevoCompleted(Me, New FirmarEstamparSelloNuevoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Adds three trailing arguments to the FirmarEstamparSelloNuevo list. The in/out pair
        ''' keeps its position, so results(1) and results(2) still map to the same two outputs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarEstamparSello", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarEstamparSello(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oCertBytes() As Byte, ByRef dtDatosCertificados As System.Data.DataTable, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaExpedienteOriginalString As String) As Boolean
            ' Fifteen values go out: the twelve of FirmarEstamparSelloNuevo, then bConDiligencia,
            ' sCodigoExpedienteOriginal and sFechaExpedienteOriginalString at indexes 12 to 14.
            Dim results() As Object = Me.Invoke("FirmarEstamparSello", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados, bConDiligencia, sCodigoExpedienteOriginal, sFechaExpedienteOriginalString})
            oCertBytes = CType(results(1),Byte())
            dtDatosCertificados = CType(results(2),System.Data.DataTable)
            ' As in FirmarEstamparSelloNuevo, the outputs are assigned before the Boolean is
            ' returned.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFirmarEstamparSello(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaExpedienteOriginalString As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarEstamparSello", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados, bConDiligencia, sCodigoExpedienteOriginal, sFechaExpedienteOriginalString}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Reads the same three-entry result array as EndFirmarEstamparSelloNuevo. The three extra
        ''' request values produce no outputs.
        ''' </summary>
        Public Function EndFirmarEstamparSello(ByVal asyncResult As System.IAsyncResult, ByRef oCertBytes() As Byte, ByRef dtDatosCertificados As System.Data.DataTable) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oCertBytes = CType(results(1),Byte())
            dtDatosCertificados = CType(results(2),System.Data.DataTable)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub FirmarEstamparSelloAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaExpedienteOriginalString As String)
            Me.FirmarEstamparSelloAsync(dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados, bConDiligencia, sCodigoExpedienteOriginal, sFechaExpedienteOriginalString, Nothing)
        End Sub
        
        ''' <summary>
        ''' Uses its own callback field, so a FirmarEstamparSello completion never raises
        ''' FirmarEstamparSelloNuevoCompleted, even though the two operations share most parameters.
        ''' </summary>
        Public Overloads Sub FirmarEstamparSelloAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iTipoSellado As Integer, ByVal oCertBytes() As Byte, ByVal dtDatosCertificados As System.Data.DataTable, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaExpedienteOriginalString As String, ByVal userState As Object)
            If (Me.FirmarEstamparSelloOperationCompleted Is Nothing) Then
                Me.FirmarEstamparSelloOperationCompleted = AddressOf Me.OnFirmarEstamparSelloOperationCompleted
            End If
            Me.InvokeAsync("FirmarEstamparSello", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iTipoSellado, oCertBytes, dtDatosCertificados, bConDiligencia, sCodigoExpedienteOriginal, sFechaExpedienteOriginalString}, Me.FirmarEstamparSelloOperationCompleted, userState)
        End Sub
        
        Private Sub OnFirmarEstamparSelloOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarEstamparSelloCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarEstamparSelloCompleted(Me, New FirmarEstamparSelloCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Only the path string is sent, and no file content leaves this process.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarArchivo(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean) As Boolean
            ' Ten values go out. Here iIdSello comes before bProteger, whereas
            ' FirmarArchivoNuevoSello sends bProteger before iTipoSellado, so when moving a call
            ' between the two operations, match the arguments by name and not by position.
            Dim results() As Object = Me.Invoke("FirmarArchivo", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFirmarArchivo(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivo", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger}, callback, asyncState)
        End Function
        
        Public Function EndFirmarArchivo(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Sends all ten values with no state object, and the same rule on overlapping calls as
        ''' FirmarAsync applies.
        ''' </summary>
        Public Overloads Sub FirmarArchivoAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean)
            Me.FirmarArchivoAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger, Nothing)
        End Sub
        
        Public Overloads Sub FirmarArchivoAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal userState As Object)
            If (Me.FirmarArchivoOperationCompleted Is Nothing) Then
                Me.FirmarArchivoOperationCompleted = AddressOf Me.OnFirmarArchivoOperationCompleted
            End If
            Me.InvokeAsync("FirmarArchivo", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger}, Me.FirmarArchivoOperationCompleted, userState)
        End Sub
        
        Private Sub OnFirmarArchivoOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarArchivoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarArchivoCompleted(Me, New FirmarArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The string passed to Invoke, BeginInvoke and InvokeAsync must be the name of this
        ''' method, because the base class looks up the method and this attribute by that name.
        ''' Renaming the function without changing the three strings breaks all three forms.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivoMod", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarArchivoMod(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal sCodigoExpedienteMod As String, ByVal sFechaVisadoMod As String) As Boolean
            ' Twelve values go out: the ten of FirmarArchivo, then sCodigoExpedienteMod and
            ' sFechaVisadoMod as plain strings. That date is text, not a Date, so its format is
            ' whatever the caller builds.
            Dim results() As Object = Me.Invoke("FirmarArchivoMod", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger, sCodigoExpedienteMod, sFechaVisadoMod})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFirmarArchivoMod(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal sCodigoExpedienteMod As String, ByVal sFechaVisadoMod As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivoMod", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger, sCodigoExpedienteMod, sFechaVisadoMod}, callback, asyncState)
        End Function
        
        Public Function EndFirmarArchivoMod(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub FirmarArchivoModAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal sCodigoExpedienteMod As String, ByVal sFechaVisadoMod As String)
            Me.FirmarArchivoModAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger, sCodigoExpedienteMod, sFechaVisadoMod, Nothing)
        End Sub
        
        Public Overloads Sub FirmarArchivoModAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal sCodigoExpedienteMod As String, ByVal sFechaVisadoMod As String, ByVal userState As Object)
            If (Me.FirmarArchivoModOperationCompleted Is Nothing) Then
                Me.FirmarArchivoModOperationCompleted = AddressOf Me.OnFirmarArchivoModOperationCompleted
            End If
            Me.InvokeAsync("FirmarArchivoMod", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger, sCodigoExpedienteMod, sFechaVisadoMod}, Me.FirmarArchivoModOperationCompleted, userState)
        End Sub
        
        Private Sub OnFirmarArchivoModOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarArchivoModCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarArchivoModCompleted(Me, New FirmarArchivoModCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' dFechaCve is a Date and is serialized as an XML dateTime, whereas sFechaString is sent
        ''' as text exactly as given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivoNuevoSello", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarArchivoNuevoSello(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date) As Boolean
            ' dFechaCve cannot be Nothing, because Date is a value type, so an unset Date variable
            ' is sent as 1 January of year 1 instead of being left out. A value of Kind Local is
            ' written with its UTC offset, one of Kind Utc with a Z suffix, and one of Kind
            ' Unspecified with neither.
            Dim results() As Object = Me.Invoke("FirmarArchivoNuevoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFirmarArchivoNuevoSello(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivoNuevoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve}, callback, asyncState)
        End Function
        
        Public Function EndFirmarArchivoNuevoSello(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub FirmarArchivoNuevoSelloAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date)
            Me.FirmarArchivoNuevoSelloAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, Nothing)
        End Sub
        
        Public Overloads Sub FirmarArchivoNuevoSelloAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal userState As Object)
            If (Me.FirmarArchivoNuevoSelloOperationCompleted Is Nothing) Then
                Me.FirmarArchivoNuevoSelloOperationCompleted = AddressOf Me.OnFirmarArchivoNuevoSelloOperationCompleted
            End If
            Me.InvokeAsync("FirmarArchivoNuevoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve}, Me.FirmarArchivoNuevoSelloOperationCompleted, userState)
        End Sub
        
        Private Sub OnFirmarArchivoNuevoSelloOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarArchivoNuevoSelloCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarArchivoNuevoSelloCompleted(Me, New FirmarArchivoNuevoSelloCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivoSello", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarArchivoSello(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaVisadoExpedienteOriginal As String) As Boolean
            ' Fifteen values go out, and the last one is named sFechaVisadoExpedienteOriginal.
            ' FirmarEstamparSello names its counterpart sFechaExpedienteOriginalString, and
            ' element names follow parameter names, so the two messages are not interchangeable.
            Dim results() As Object = Me.Invoke("FirmarArchivoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, bConDiligencia, sCodigoExpedienteOriginal, sFechaVisadoExpedienteOriginal})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFirmarArchivoSello(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaVisadoExpedienteOriginal As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, bConDiligencia, sCodigoExpedienteOriginal, sFechaVisadoExpedienteOriginal}, callback, asyncState)
        End Function
        
        Public Function EndFirmarArchivoSello(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub FirmarArchivoSelloAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaVisadoExpedienteOriginal As String)
            Me.FirmarArchivoSelloAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, bConDiligencia, sCodigoExpedienteOriginal, sFechaVisadoExpedienteOriginal, Nothing)
        End Sub
        
        Public Overloads Sub FirmarArchivoSelloAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal bConDiligencia As Boolean, ByVal sCodigoExpedienteOriginal As String, ByVal sFechaVisadoExpedienteOriginal As String, ByVal userState As Object)
            If (Me.FirmarArchivoSelloOperationCompleted Is Nothing) Then
                Me.FirmarArchivoSelloOperationCompleted = AddressOf Me.OnFirmarArchivoSelloOperationCompleted
            End If
            Me.InvokeAsync("FirmarArchivoSello", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, bConDiligencia, sCodigoExpedienteOriginal, sFechaVisadoExpedienteOriginal}, Me.FirmarArchivoSelloOperationCompleted, userState)
        End Sub
        
        Private Sub OnFirmarArchivoSelloOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarArchivoSelloCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarArchivoSelloCompleted(Me, New FirmarArchivoSelloCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' oArchivo carries the file content both ways. The bytes passed in are sent, and the
        ''' variable is then replaced with the array the server returns.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarBytesArchivoNuevoSello", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarBytesArchivoNuevoSello(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oArchivo() As Byte, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date) As Boolean
            ' oArchivo travels inside the XML as base64 text, about four characters for every
            ' three bytes. Example: a 3,000,000-byte file adds about 4,000,000 characters to the
            ' request, and a reply of similar size is held in memory before this line returns.
            Dim results() As Object = Me.Invoke("FirmarBytesArchivoNuevoSello", New Object() {oArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve})
            ' The caller's variable now points to a new array. Keep a separate reference
            ' beforehand if the original bytes are still needed.
            oArchivo = CType(results(1),Byte())
            ' The return value is read after oArchivo is replaced, so the caller holds the
            ' returned bytes even when the Boolean is False.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFirmarBytesArchivoNuevoSello(ByVal oArchivo() As Byte, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The caller's oArchivo is sent but never updated here, so keep the IAsyncResult to
            ' collect the new bytes.
            Return Me.BeginInvoke("FirmarBytesArchivoNuevoSello", New Object() {oArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The signed bytes from a Begin call are obtained only through this ByRef parameter.
        ''' </summary>
        Public Function EndFirmarBytesArchivoNuevoSello(ByVal asyncResult As System.IAsyncResult, ByRef oArchivo() As Byte) As Boolean
            ' Results here has two entries: the Boolean at index 0 and the returned bytes at index
            ' 1.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Replaces the caller's variable, and a Nothing entry leaves it Nothing.
            oArchivo = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The async form sends oArchivo ByVal, so the returned bytes are available only from the
        ''' completed event's results.
        ''' </summary>
        Public Overloads Sub FirmarBytesArchivoNuevoSelloAsync(ByVal oArchivo() As Byte, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date)
            Me.FirmarBytesArchivoNuevoSelloAsync(oArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve, Nothing)
        End Sub
        
        Public Overloads Sub FirmarBytesArchivoNuevoSelloAsync(ByVal oArchivo() As Byte, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal bProteger As Boolean, ByVal iTipoSellado As Integer, ByVal sCve As String, ByVal dFechaCve As Date, ByVal userState As Object)
            If (Me.FirmarBytesArchivoNuevoSelloOperationCompleted Is Nothing) Then
                Me.FirmarBytesArchivoNuevoSelloOperationCompleted = AddressOf Me.OnFirmarBytesArchivoNuevoSelloOperationCompleted
            End If
            ' The returned bytes arrive in the event's Results at index 1, next to the Boolean at
            ' index 0.
            Me.InvokeAsync("FirmarBytesArchivoNuevoSello", New Object() {oArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, bProteger, iTipoSellado, sCve, dFechaCve}, Me.FirmarBytesArchivoNuevoSelloOperationCompleted, userState)
        End Sub
        
        Private Sub OnFirmarBytesArchivoNuevoSelloOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarBytesArchivoNuevoSelloCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarBytesArchivoNuevoSelloCompleted(Me, New FirmarBytesArchivoNuevoSelloCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' iCoordenadas is sent as given, and no length or value check happens on this side.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivoVisible", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarArchivoVisible(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer) As Boolean
            ' The integer array is written as a sequence of child elements in array order, so the
            ' server reads each coordinate by its position.
            Dim results() As Object = Me.Invoke("FirmarArchivoVisible", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFirmarArchivoVisible(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivoVisible", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas}, callback, asyncState)
        End Function
        
        Public Function EndFirmarArchivoVisible(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub FirmarArchivoVisibleAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer)
            Me.FirmarArchivoVisibleAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas, Nothing)
        End Sub
        
        Public Overloads Sub FirmarArchivoVisibleAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer, ByVal userState As Object)
            If (Me.FirmarArchivoVisibleOperationCompleted Is Nothing) Then
                Me.FirmarArchivoVisibleOperationCompleted = AddressOf Me.OnFirmarArchivoVisibleOperationCompleted
            End If
            Me.InvokeAsync("FirmarArchivoVisible", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas}, Me.FirmarArchivoVisibleOperationCompleted, userState)
        End Sub
        
        Private Sub OnFirmarArchivoVisibleOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarArchivoVisibleCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarArchivoVisibleCompleted(Me, New FirmarArchivoVisibleCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' oArchivo is handled as in FirmarBytesArchivoNuevoSello: it is sent and then replaced by
        ''' the returned array. The page and copy counts are sent as given, with no range check on
        ''' this side.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarEstamparBytesArchivoSelloSoporteOriginal", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarEstamparBytesArchivoSelloSoporteOriginal(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef oArchivo() As Byte, ByVal sCodigo As String, ByVal sCve As String, ByVal dFechaCve As Date, ByVal sCodigoTP As String, ByVal sTextoCodigoQR As String, ByVal bFirmar As Boolean, ByVal iNumPaginasPortada As Integer, ByVal iNumCopiasPorPagina As Integer) As Boolean
            ' Nine values go out, in a layout unlike the other byte operations: oArchivo first,
            ' then sCodigo, sCve and dFechaCve. There is no hash, protection or time-zone flag,
            ' and bFirmar is the only switch.
            Dim results() As Object = Me.Invoke("FirmarEstamparBytesArchivoSelloSoporteOriginal", New Object() {oArchivo, sCodigo, sCve, dFechaCve, sCodigoTP, sTextoCodigoQR, bFirmar, iNumPaginasPortada, iNumCopiasPorPagina})
            oArchivo = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFirmarEstamparBytesArchivoSelloSoporteOriginal(ByVal oArchivo() As Byte, ByVal sCodigo As String, ByVal sCve As String, ByVal dFechaCve As Date, ByVal sCodigoTP As String, ByVal sTextoCodigoQR As String, ByVal bFirmar As Boolean, ByVal iNumPaginasPortada As Integer, ByVal iNumCopiasPorPagina As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarEstamparBytesArchivoSelloSoporteOriginal", New Object() {oArchivo, sCodigo, sCve, dFechaCve, sCodigoTP, sTextoCodigoQR, bFirmar, iNumPaginasPortada, iNumCopiasPorPagina}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Call with the IAsyncResult from BeginFirmarEstamparBytesArchivoSelloSoporteOriginal and
        ''' a variable to receive the processed bytes. The array passed to Begin stays as it was.
        ''' </summary>
        Public Function EndFirmarEstamparBytesArchivoSelloSoporteOriginal(ByVal asyncResult As System.IAsyncResult, ByRef oArchivo() As Byte) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Index 1 holds the returned bytes, as in EndFirmarBytesArchivoNuevoSello.
            oArchivo = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub FirmarEstamparBytesArchivoSelloSoporteOriginalAsync(ByVal oArchivo() As Byte, ByVal sCodigo As String, ByVal sCve As String, ByVal dFechaCve As Date, ByVal sCodigoTP As String, ByVal sTextoCodigoQR As String, ByVal bFirmar As Boolean, ByVal iNumPaginasPortada As Integer, ByVal iNumCopiasPorPagina As Integer)
            Me.FirmarEstamparBytesArchivoSelloSoporteOriginalAsync(oArchivo, sCodigo, sCve, dFechaCve, sCodigoTP, sTextoCodigoQR, bFirmar, iNumPaginasPortada, iNumCopiasPorPagina, Nothing)
        End Sub
        
        Public Overloads Sub FirmarEstamparBytesArchivoSelloSoporteOriginalAsync(ByVal oArchivo() As Byte, ByVal sCodigo As String, ByVal sCve As String, ByVal dFechaCve As Date, ByVal sCodigoTP As String, ByVal sTextoCodigoQR As String, ByVal bFirmar As Boolean, ByVal iNumPaginasPortada As Integer, ByVal iNumCopiasPorPagina As Integer, ByVal userState As Object)
            If (Me.FirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted Is Nothing) Then
                Me.FirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted = AddressOf Me.OnFirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted
            End If
            Me.InvokeAsync("FirmarEstamparBytesArchivoSelloSoporteOriginal", New Object() {oArchivo, sCodigo, sCve, dFechaCve, sCodigoTP, sTextoCodigoQR, bFirmar, iNumPaginasPortada, iNumCopiasPorPagina}, Me.FirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted, userState)
        End Sub
        
        Private Sub OnFirmarEstamparBytesArchivoSelloSoporteOriginalOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarEstamparBytesArchivoSelloSoporteOriginalCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarEstamparBytesArchivoSelloSoporteOriginalCompleted(Me, New FirmarEstamparBytesArchivoSelloSoporteOriginalCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class, which cancels the pending ...Async call that was started
        ''' with the same userState object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' The method shadows rather than overrides, so the call reaches the same base method
            ' whichever reference type is used. A cancelled call still completes through its
            ' On...OperationCompleted handler with Cancelled set to True, and a userState that
            ' matches no pending call has no effect.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Nothing and the empty string count as non-local. Any other value must be an absolute
        ''' URI.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' No address is tested before parsing, because New Uri with Nothing would throw.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed address throws UriFormatException here, and it surfaces from
            ' the constructor or from the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
