' Wraps a remote SOAP service as a client object. Each remote operation gets a blocking call, a
' Begin/End pair and an event-based Async call. All three pack their arguments into an object
' array in parameter order and hand it, with the operation name, to the SoapHttpClientProtocol
' base class. The Async forms route completion through one cached delegate per operation. That
' delegate turns the base class's InvokeCompletedEventArgs into a typed event args object and
' raises the matching Completed event. The Url and UseDefaultCredentials properties share one
' flag, so default credentials switched on for a localhost endpoint are dropped again when the
' address moves elsewhere, unless the caller set them.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TortafenWsEstampador

    ''' <summary>
    ''' One instance holds the endpoint address, the credential choice and the cached completion
    ''' delegates for the ServiceSoap binding. Pending Async calls on it are told apart by their
    ''' userState, which is also what CancelAsync matches on.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")> _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Completion delegate for FirmarAsync. It is Nothing until the first Async call, then
        ''' created once and reused for every later call. The four fields below follow the same
        ''' pattern for their own operations.
        ''' </summary>
        Private FirmarOperationCompleted As System.Threading.SendOrPostCallback

        Private FirmarEstamparOperationCompleted As System.Threading.SendOrPostCallback

        Private FirmarArchivoOperationCompleted As System.Threading.SendOrPostCallback

        Private FirmarArchivoVisibleOperationCompleted As System.Threading.SendOrPostCallback

        Private FirmarPruebaOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' True once the credential setting counts as chosen, either by the caller through
        ''' UseDefaultCredentials or by the constructor for a non-local endpoint. While True, the
        ''' Url setter leaves credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' Takes the endpoint from application settings, then settles the credential flag from
        ''' whether that endpoint is a localhost service.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' Assigning through Me.Url runs the shadowing setter below, not the base property
            ' directly.
            Me.Url = My.MySettings.Default.SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWsEstampador_Service
            If (Me.IsLocalFileSystemWebService(Me.Url) = True) Then
                ' Setting the property also marks the choice as explicit, so the next line must
                ' come after it to reset the flag. Swapped, the flag would stay True and a later
                ' move to a remote URL would keep default credentials.
                Me.UseDefaultCredentials = True
                Me.useDefaultCredentialsSetExplicitly = False
            Else
                ' A non-local endpoint counts as decided, so later Url changes never touch
                ' UseDefaultCredentials for this instance.
                Me.useDefaultCredentialsSetExplicitly = True
            End If
        End Sub

        ''' <summary>
        ''' Hides the base Url so each address change can first check whether automatically enabled
        ''' credentials should be switched off.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Example: built against host localhost on port 8080, then pointed at a remote
                ' host on port 80. The old URL is local, the flag is False and the new URL is not
                ' local, so credentials are cleared. Had the caller set UseDefaultCredentials in
                ' between, the flag would be True and they would stay.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = True) _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = False)) _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = False)) Then
                    ' Writes the base property directly, so the explicit flag stays False and a
                    ' later change of address is judged the same way.
                    MyBase.UseDefaultCredentials = False
                End If
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Hides the base property only to record that the caller made a choice. Any assignment,
        ''' True or False, pins the setting against the Url setter's automatic clearing.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = True
            End Set
        End Property

        ''' <summary>
        ''' Raised only for calls started through the matching Async method. The blocking and
        ''' Begin/End forms never raise these events.
        ''' </summary>
        Public Event FirmarCompleted As FirmarCompletedEventHandler

        Public Event FirmarEstamparCompleted As FirmarEstamparCompletedEventHandler

        Public Event FirmarArchivoCompleted As FirmarArchivoCompletedEventHandler

        Public Event FirmarArchivoVisibleCompleted As FirmarArchivoVisibleCompletedEventHandler

        Public Event FirmarPruebaCompleted As FirmarPruebaCompletedEventHandler

        ''' <summary>
        ''' Blocking call. The array order must match the parameter order, because the base class
        ''' maps it onto the request elements of the operation named in the attribute. results(0)
        ''' holds the return value. A SOAP fault or transport failure comes back as an exception
        ''' from Invoke, not as False.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Firmar", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function Firmar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean) As Boolean
            Dim results() As Object = Me.Invoke("Firmar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal})
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Starts the same request without blocking. The caller must later pass the returned
        ''' IAsyncResult to EndFirmar to get the Boolean or the exception.
        ''' </summary>
        Public Function BeginFirmar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Firmar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Only accepts an IAsyncResult from BeginFirmar on this proxy. It blocks until the reply
        ''' arrives if the call is still running, and rethrows any failure from the request.
        ''' </summary>
        Public Function EndFirmar(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Convenience overload that passes Nothing as userState. Such a call can then only be
        ''' cancelled through CancelAsync(Nothing).
        ''' </summary>
        Public Overloads Sub FirmarAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean)
            Me.FirmarAsync(dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, Nothing)
        End Sub

        ''' <summary>
        ''' Event-based form. The base class runs the request and hands the outcome to the cached
        ''' delegate, which raises FirmarCompleted. Failures never throw here; they arrive as the
        ''' Error of the event args.
        ''' </summary>
        Public Overloads Sub FirmarAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal userState As Object)
            If (Me.FirmarOperationCompleted Is Nothing) Then
                ' Creating the delegate once avoids a new delegate object on every call. Every
                ' FirmarAsync call shares it.
                Me.FirmarOperationCompleted = AddressOf Me.OnFirmarOperationCompleted
            End If
            Me.InvokeAsync("Firmar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal}, Me.FirmarOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Receives the base class's completion data for any FirmarAsync call and converts it into
        ''' the typed FirmarCompletedEventArgs.
        ''' </summary>
        Private Sub OnFirmarOperationCompleted(ByVal arg As Object)
            ' FirmarCompletedEvent is the event's hidden backing field. When no handler is
            ' attached, the outcome, including any error, is dropped silently.
            If (Not (Me.FirmarCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are passed through unchanged. Reading
                ' Result on the new object rethrows Error, so handlers should check Error or
                ' Cancelled first.
                RaiseEvent FirmarCompleted(Me, New FirmarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same shape as Firmar, with the Integer iIdSello appended last in the argument array to
        ''' match its parameter position.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarEstampar", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function FirmarEstampar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer) As Boolean
            Dim results() As Object = Me.Invoke("FirmarEstampar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello})
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Non-blocking start of FirmarEstampar. It must be paired with EndFirmarEstampar on the
        ''' same IAsyncResult.
        ''' </summary>
        Public Function BeginFirmarEstampar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarEstampar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Unpacks results(0) as the Boolean reply, or rethrows the failure of the request.
        ''' </summary>
        Public Function EndFirmarEstampar(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Passes Nothing as userState to the full overload.
        ''' </summary>
        Public Overloads Sub FirmarEstamparAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer)
            Me.FirmarEstamparAsync(dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, Nothing)
        End Sub

        ''' <summary>
        ''' Same flow as FirmarAsync, using the FirmarEstampar delegate and event.
        ''' </summary>
        Public Overloads Sub FirmarEstamparAsync(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal userState As Object)
            If (Me.FirmarEstamparOperationCompleted Is Nothing) Then
                Me.FirmarEstamparOperationCompleted = AddressOf Me.OnFirmarEstamparOperationCompleted
            End If
            Me.InvokeAsync("FirmarEstampar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello}, Me.FirmarEstamparOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Raises FirmarEstamparCompleted only when a handler is attached; otherwise the outcome is
        ''' discarded.
        ''' </summary>
        Private Sub OnFirmarEstamparOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarEstamparCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarEstamparCompleted(Me, New FirmarEstamparCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same Boolean reply as Firmar, but the request carries one path and sHashProteccion
        ''' instead of a DataSet and two folder paths, plus iIdSello and bProteger last.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function FirmarArchivo(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean) As Boolean
            Dim results() As Object = Me.Invoke("FirmarArchivo", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger})
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Non-blocking start of FirmarArchivo, to be finished with EndFirmarArchivo.
        ''' </summary>
        Public Function BeginFirmarArchivo(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivo", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Returns results(0) as Boolean, or rethrows the request's failure.
        ''' </summary>
        Public Function EndFirmarArchivo(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Passes Nothing as userState to the full overload.
        ''' </summary>
        Public Overloads Sub FirmarArchivoAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean)
            Me.FirmarArchivoAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger, Nothing)
        End Sub

        ''' <summary>
        ''' Same flow as the other Async methods, using the FirmarArchivo delegate and event.
        ''' </summary>
        Public Overloads Sub FirmarArchivoAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal bProteger As Boolean, ByVal userState As Object)
            If (Me.FirmarArchivoOperationCompleted Is Nothing) Then
                Me.FirmarArchivoOperationCompleted = AddressOf Me.OnFirmarArchivoOperationCompleted
            End If
            Me.InvokeAsync("FirmarArchivo", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, bProteger}, Me.FirmarArchivoOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Raises FirmarArchivoCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnFirmarArchivoOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarArchivoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarArchivoCompleted(Me, New FirmarArchivoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Extends the FirmarArchivo argument list (minus bProteger) with two strings and the
        ''' iCoordenadas Integer array. The array travels as a single element of the argument array
        ''' and is serialized by the base class as a nested list.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivoVisible", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function FirmarArchivoVisible(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer) As Boolean
            Dim results() As Object = Me.Invoke("FirmarArchivoVisible", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas})
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Non-blocking start of FirmarArchivoVisible, to be finished with EndFirmarArchivoVisible.
        ''' </summary>
        Public Function BeginFirmarArchivoVisible(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivoVisible", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Returns results(0) as Boolean, or rethrows the request's failure.
        ''' </summary>
        Public Function EndFirmarArchivoVisible(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Passes Nothing as userState to the full overload.
        ''' </summary>
        Public Overloads Sub FirmarArchivoVisibleAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer)
            Me.FirmarArchivoVisibleAsync(sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas, Nothing)
        End Sub

        ''' <summary>
        ''' Same flow as the other Async methods, using the FirmarArchivoVisible delegate and event.
        ''' </summary>
        Public Overloads Sub FirmarArchivoVisibleAsync(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal iIdSello As Integer, ByVal sRazon As String, ByVal sLocalizacion As String, ByVal iCoordenadas() As Integer, ByVal userState As Object)
            If (Me.FirmarArchivoVisibleOperationCompleted Is Nothing) Then
                Me.FirmarArchivoVisibleOperationCompleted = AddressOf Me.OnFirmarArchivoVisibleOperationCompleted
            End If
            Me.InvokeAsync("FirmarArchivoVisible", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal, iIdSello, sRazon, sLocalizacion, iCoordenadas}, Me.FirmarArchivoVisibleOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Raises FirmarArchivoVisibleCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnFirmarArchivoVisibleOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarArchivoVisibleCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarArchivoVisibleCompleted(Me, New FirmarArchivoVisibleCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The only operation here that returns a String and takes no arguments.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarPrueba", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function FirmarPrueba() As String
            ' New Object(-1) {} has upper bound -1, which means zero elements, matching an
            ' operation with no parameters.
            Dim results() As Object = Me.Invoke("FirmarPrueba", New Object(-1) {})
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Non-blocking form. It sends the same empty argument array and is finished with
        ''' EndFirmarPrueba.
        ''' </summary>
        Public Function BeginFirmarPrueba(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarPrueba", New Object(-1) {}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Returns results(0) as the reply String, or rethrows the request's failure.
        ''' </summary>
        Public Function EndFirmarPrueba(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Passes Nothing as userState to the full overload.
        ''' </summary>
        Public Overloads Sub FirmarPruebaAsync()
            Me.FirmarPruebaAsync(Nothing)
        End Sub

        ''' <summary>
        ''' Same flow as the other Async methods, with an empty argument array.
        ''' </summary>
        Public Overloads Sub FirmarPruebaAsync(ByVal userState As Object)
            If (Me.FirmarPruebaOperationCompleted Is Nothing) Then
                Me.FirmarPruebaOperationCompleted = AddressOf Me.OnFirmarPruebaOperationCompleted
            End If
            Me.InvokeAsync("FirmarPrueba", New Object(-1) {}, Me.FirmarPruebaOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Raises FirmarPruebaCompleted only when a handler is attached.
        ''' </summary>
        Private Sub OnFirmarPruebaOperationCompleted(ByVal arg As Object)
            If (Not (Me.FirmarPruebaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FirmarPruebaCompleted(Me, New FirmarPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Forwards to the base class, which cancels the pending Async call started with the same
        ''' userState. The completion event then reports Cancelled as True.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Decides whether the endpoint counts as a localhost service. This result drives whether
        ''' default credentials are switched on in the constructor and off in the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing and the empty string count as not local, so they never trigger the
            ' credential logic and skip the Uri parse below.
            If ((url Is Nothing) OrElse (url Is String.Empty)) Then
                Return False
            End If
            ' System.Uri throws UriFormatException for a relative or malformed string, so such a
            ' URL fails here rather than returning False.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both tests must hold. Host LOCALHOST on port 8080 gives True, while host localhost
            ' on the default HTTP port 80 gives False, as does any other host on any port.
            If ((wsUri.Port >= 1024) AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return True
            End If
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Typed completion data for FirmarAsync. It keeps the raw result array and exposes its first
    ''' element as a Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class FirmarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly, here the completion handler, builds these
        ''' objects.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' RaiseExceptionIfNecessary throws InvalidOperationException when the call was cancelled,
        ''' or a TargetInvocationException wrapping Error when it failed. It runs before results(0)
        ''' is read, because results is not expected to hold a value in those cases.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Typed completion data for FirmarEstamparAsync. It holds the same guard-then-unpack logic as
    ''' FirmarCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class FirmarEstamparCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Throws on cancellation or error before returning results(0) as Boolean.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Typed completion data for FirmarArchivoAsync, with a Boolean Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class FirmarArchivoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Throws on cancellation or error before returning results(0) as Boolean.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Typed completion data for FirmarArchivoVisibleAsync, with a Boolean Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class FirmarArchivoVisibleCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Throws on cancellation or error before returning results(0) as Boolean.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Typed completion data for FirmarPruebaAsync. It is the only one whose Result is a String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class FirmarPruebaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Throws on cancellation or error before casting results(0) to String. A Nothing reply
        ''' comes back as Nothing.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class
End Namespace
