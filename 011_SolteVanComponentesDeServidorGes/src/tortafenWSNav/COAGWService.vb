' Wraps a remote SOAP web service so the rest of the program can call its twelve operations as
' ordinary methods on one object derived from SoapHttpClientProtocol. Each operation has three
' call styles. The first is a blocking method. The second is a Begin/End pair. The third is an
' XAsync method that reports back through an XCompleted event. All three pass the operation name
' and an Object array of arguments to the base class Invoke, BeginInvoke or InvokeAsync. The
' endpoint address and the choice to send Windows default credentials share one private flag,
' which records whether a caller set the credential option; the Url setter reads that flag before
' it changes credentials.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace tortafenWSNav
    
    ''' <summary>
    ''' The binding name and namespace here go with the request and response namespaces set on each
    ''' method below. The server reads message elements by these names, so a mismatch on either side
    ''' makes it reject or misread the message. DebuggerStepThrough makes the debugger step over
    ''' these members instead of into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="COAGWServiceSoap", [Namespace]:="http://ws.example/")>  _
    Public Class COAGWService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' This is one of a set of cached completion delegates, one per operation. Each XAsync
        ''' method creates its delegate on the first call and reuses it afterwards, so repeated
        ''' async calls do not allocate a new delegate.
        ''' </summary>
        Private DBStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        Private NasStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ExecuteNasActionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetTORTAFENDataSetOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetDataSetHCOAGXOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreatePDFOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetPDFBinaryFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is kept apart from the GetPDFBinaryFile field because the two-argument overload is
        ''' a distinct message with its own completion event.
        ''' </summary>
        Private GetPDFBinaryFile1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private PDFPrintTriggerOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PrintPDFFilesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ValidationTriggerOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateFieldsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This flag is True once the credential setting counts as the caller's choice. That
        ''' happens either by assignment through the shadowed UseDefaultCredentials property or
        ''' because the constructor found a non-local address. While it is True, changing Url never
        ''' touches credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The constructor decides the initial credential mode from the default endpoint. It must
        ''' assign Url before testing it, because the test reads the stored address.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' This assigns through the shadowed Url property, so its setter runs. MyBase.Url is
            ' still unset at this point, so the setter's local-to-remote test is False and only
            ' the address is stored.
            Me.Url = "http://intranet.example/WSnas/WService.asmx"
            ' For a localhost endpoint on port 1024 or higher, the current Windows credentials are
            ' sent and the flag stays False, so a later move to a non-local Url switches them back
            ' off. The address assigned above is not localhost, so the Else branch runs and
            ' credentials are left untouched.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Marking the setting as explicit here means that later Url changes never alter
                ' UseDefaultCredentials for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' This uses Shadows rather than Overrides, so the setter logic runs only when the object
        ''' is reached through a COAGWService reference. Through a base-class reference, the base
        ''' Url is set directly and credentials are never adjusted.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' The getter reads the base property, so both views of the object always report
                ' the same address.
                Return MyBase.Url
            End Get
            Set
                ' Example: an instance pointed at localhost:8080 has default credentials on and
                ' the flag False. Setting Url to a remote host makes all three tests True, so
                ' credentials are turned off. Moving to localhost:9090 instead fails the third
                ' test and keeps them on. The old address is tested, so this check must run before
                ' MyBase.Url is replaced.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes the base property directly so the explicit flag stays False.
                    ' Going through Me.UseDefaultCredentials would mark the setting as the
                    ' caller's choice.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment through this property, even of the current value, marks the setting as
        ''' the caller's choice. After that, the Url setter no longer changes it. An assignment
        ''' through a base-class reference skips this and leaves the flag as it was.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' The flag is set after the base value so that both change together for any code
                ' that reads them afterwards.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' DBStatusCompleted is raised when a DBStatusAsync call finishes. Like every XCompleted
        ''' event below, it is raised only from the OnXOperationCompleted handlers, which only the
        ''' XAsync methods register, so blocking and Begin/End calls never raise it.
        ''' </summary>
        Public Event DBStatusCompleted As DBStatusCompletedEventHandler
        
        Public Event NasStatusCompleted As NasStatusCompletedEventHandler
        
        Public Event ExecuteNasActionCompleted As ExecuteNasActionCompletedEventHandler
        
        Public Event GetTORTAFENDataSetCompleted As GetTORTAFENDataSetCompletedEventHandler
        
        Public Event GetDataSetHCOAGXCompleted As GetDataSetHCOAGXCompletedEventHandler
        
        Public Event CreatePDFCompleted As CreatePDFCompletedEventHandler
        
        Public Event GetPDFBinaryFileCompleted As GetPDFBinaryFileCompletedEventHandler
        
        Public Event GetPDFBinaryFile1Completed As GetPDFBinaryFile1CompletedEventHandler
        
        Public Event PDFPrintTriggerCompleted As PDFPrintTriggerCompletedEventHandler
        
        Public Event PrintPDFFilesCompleted As PrintPDFFilesCompletedEventHandler
        
        Public Event ValidationTriggerCompleted As ValidationTriggerCompletedEventHandler
        
        Public Event UpdateFieldsCompleted As UpdateFieldsCompletedEventHandler
        
        ''' <summary>
        ''' The attribute sets document/literal wrapped style. The request body is one element named
        ''' after the operation in the service namespace, with parameters as child elements, and the
        ''' first argument becomes the SOAPAction header. The base class finds this metadata by the
        ''' name string passed to Invoke, so renaming the method without updating that string breaks
        ''' the call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/DBStatus", RequestNamespace:="http://ws.example/", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DBStatus() As Integer
            ' This blocks the calling thread until the response arrives. A SOAP fault surfaces as
            ' a SoapException and a transport failure as a WebException, so no value is returned
            ' in those cases. The empty array means the request carries no parameters.
            Dim results() As Object = Me.Invoke("DBStatus", New Object(-1) {})
            ' results holds the return value at index 0, followed by any out parameters. This
            ' operation has none, so only index 0 is read.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' This starts the same request without blocking. The callback runs when the request
        ''' completes, and EndDBStatus must then be called with the IAsyncResult returned here to
        ''' get the value or the exception.
        ''' </summary>
        Public Function BeginDBStatus(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("DBStatus", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndDBStatus(ByVal asyncResult As System.IAsyncResult) As Integer
            ' EndInvoke rethrows any error from the call at this point, so a Begin/End caller sees
            ' failures only when ending the operation.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub DBStatusAsync()
            ' This passes Nothing as the userState, so the completion event carries no caller
            ' state to tell overlapping calls apart.
            Me.DBStatusAsync(Nothing)
        End Sub
        
        Public Overloads Sub DBStatusAsync(ByVal userState As Object)
            ' The completion delegate is created lazily, once, and every later DBStatusAsync call
            ' reuses it.
            If (Me.DBStatusOperationCompleted Is Nothing) Then
                Me.DBStatusOperationCompleted = AddressOf Me.OnDBStatusOperationCompleted
            End If
            ' InvokeAsync returns at once. On completion, the base class calls the delegate with
            ' an InvokeCompletedEventArgs, posted through the synchronization context captured
            ' when the call started, so a UI caller gets the event on its own thread.
            Me.InvokeAsync("DBStatus", New Object(-1) {}, Me.DBStatusOperationCompleted, userState)
        End Sub
        
        Private Sub OnDBStatusOperationCompleted(ByVal arg As Object)
            ' DBStatusCompletedEvent is the hidden backing field that VB creates for the event.
            ' Testing it skips building event arguments when nobody has subscribed, and the result
            ' is then dropped.
            If (Not (Me.DBStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState from the base arguments are passed
                ' unchanged to the operation's own event arguments. On failure, Error is set
                ' rather than an exception being thrown to the caller.
                RaiseEvent DBStatusCompleted(Me, New DBStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This has the same shape as DBStatus: no parameters and one Integer result, under its own
        ''' SOAPAction and element names.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/NasStatus", RequestNamespace:="http://ws.example/", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function NasStatus() As Integer
            Dim results() As Object = Me.Invoke("NasStatus", New Object(-1) {})
            ' Under VB conversion rules, a Nothing in results(0) converts to 0, so a missing value
            ' cannot be told apart from a status of zero.
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginNasStatus(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("NasStatus", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndNasStatus(ByVal asyncResult As System.IAsyncResult) As Integer
            ' EndNasStatus has to receive the IAsyncResult from BeginNasStatus. A result from
            ' another operation's Begin call would be read against the wrong response.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub NasStatusAsync()
            Me.NasStatusAsync(Nothing)
        End Sub
        
        Public Overloads Sub NasStatusAsync(ByVal userState As Object)
            If (Me.NasStatusOperationCompleted Is Nothing) Then
                Me.NasStatusOperationCompleted = AddressOf Me.OnNasStatusOperationCompleted
            End If
            ' The userState passed here comes back in NasStatusCompleted and is also the key that
            ' CancelAsync uses to find this pending call.
            Me.InvokeAsync("NasStatus", New Object(-1) {}, Me.NasStatusOperationCompleted, userState)
        End Sub
        
        Private Sub OnNasStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.NasStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent NasStatusCompleted(Me, New NasStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends a DataSet and an NASActionCodes value and gets a DataSet back. The XML
        ''' serializer writes the enum member by name, so the server must define the same member
        ''' names for Action to be understood.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/ExecuteNasAction", RequestNamespace:="http://ws.example/", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ExecuteNasAction(ByVal Data As System.Data.DataSet, ByVal Action As NASActionCodes) As System.Data.DataSet
            ' The order of the array must match the declared parameter order, Data then Action.
            ' The base class pairs values with parameters by position, not by name.
            Dim results() As Object = Me.Invoke("ExecuteNasAction", New Object() {Data, Action})
            ' The returned DataSet is rebuilt from the response XML. It is a separate object from
            ' Data, and changes the server made appear only in this return value.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginExecuteNasAction(ByVal Data As System.Data.DataSet, ByVal Action As NASActionCodes, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The same two-element argument array is built for the blocking, Begin and Async
            ' variants. Changing the parameter list means changing all three.
            Return Me.BeginInvoke("ExecuteNasAction", New Object() {Data, Action}, callback, asyncState)
        End Function
        
        Public Function EndExecuteNasAction(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub ExecuteNasActionAsync(ByVal Data As System.Data.DataSet, ByVal Action As NASActionCodes)
            Me.ExecuteNasActionAsync(Data, Action, Nothing)
        End Sub
        
        Public Overloads Sub ExecuteNasActionAsync(ByVal Data As System.Data.DataSet, ByVal Action As NASActionCodes, ByVal userState As Object)
            If (Me.ExecuteNasActionOperationCompleted Is Nothing) Then
                Me.ExecuteNasActionOperationCompleted = AddressOf Me.OnExecuteNasActionOperationCompleted
            End If
            ' Data is read when the request is serialized, so changing the DataSet right after
            ' this call may race with that serialization.
            Me.InvokeAsync("ExecuteNasAction", New Object() {Data, Action}, Me.ExecuteNasActionOperationCompleted, userState)
        End Sub
        
        Private Sub OnExecuteNasActionOperationCompleted(ByVal arg As Object)
            If (Not (Me.ExecuteNasActionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ExecuteNasActionCompleted(Me, New ExecuteNasActionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This passes a table name, a field list and a filter string to the server and returns the
        ''' server's DataSet.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/GetTORTAFENDataSet", RequestNamespace:="http://ws.example/", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTORTAFENDataSet(ByVal TORTAFENTableName As String, ByVal Fields As String, ByVal Filters As String) As System.Data.DataSet
            ' The three strings are sent exactly as given. This client builds no query and does no
            ' checking, so any validation of the table, field and filter text happens on the
            ' server.
            Dim results() As Object = Me.Invoke("GetTORTAFENDataSet", New Object() {TORTAFENTableName, Fields, Filters})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginGetTORTAFENDataSet(ByVal TORTAFENTableName As String, ByVal Fields As String, ByVal Filters As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetTORTAFENDataSet", New Object() {TORTAFENTableName, Fields, Filters}, callback, asyncState)
        End Function
        
        Public Function EndGetTORTAFENDataSet(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetTORTAFENDataSetAsync(ByVal TORTAFENTableName As String, ByVal Fields As String, ByVal Filters As String)
            Me.GetTORTAFENDataSetAsync(TORTAFENTableName, Fields, Filters, Nothing)
        End Sub
        
        Public Overloads Sub GetTORTAFENDataSetAsync(ByVal TORTAFENTableName As String, ByVal Fields As String, ByVal Filters As String, ByVal userState As Object)
            If (Me.GetTORTAFENDataSetOperationCompleted Is Nothing) Then
                Me.GetTORTAFENDataSetOperationCompleted = AddressOf Me.OnGetTORTAFENDataSetOperationCompleted
            End If
            ' The argument order here must stay the same as in the blocking method: table name,
            ' fields, filters.
            Me.InvokeAsync("GetTORTAFENDataSet", New Object() {TORTAFENTableName, Fields, Filters}, Me.GetTORTAFENDataSetOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetTORTAFENDataSetOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetTORTAFENDataSetCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetTORTAFENDataSetCompleted(Me, New GetTORTAFENDataSetCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This takes a DataSet of concept identifiers and returns a DataSet. PrintPDFFiles and
        ''' ValidationTrigger below take a parameter with the same name and type.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/GetDataSetHCOAGX", RequestNamespace:="http://ws.example/", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDataSetHCOAGX(ByVal IDConcepts As System.Data.DataSet) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("GetDataSetHCOAGX", New Object() {IDConcepts})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginGetDataSetHCOAGX(ByVal IDConcepts As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetDataSetHCOAGX", New Object() {IDConcepts}, callback, asyncState)
        End Function
        
        Public Function EndGetDataSetHCOAGX(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub GetDataSetHCOAGXAsync(ByVal IDConcepts As System.Data.DataSet)
            Me.GetDataSetHCOAGXAsync(IDConcepts, Nothing)
        End Sub
        
        Public Overloads Sub GetDataSetHCOAGXAsync(ByVal IDConcepts As System.Data.DataSet, ByVal userState As Object)
            If (Me.GetDataSetHCOAGXOperationCompleted Is Nothing) Then
                Me.GetDataSetHCOAGXOperationCompleted = AddressOf Me.OnGetDataSetHCOAGXOperationCompleted
            End If
            ' IDConcepts is wrapped in a one-element array. Passing the DataSet itself as the
            ' parameter array would not compile, because a DataSet is not an Object array.
            Me.InvokeAsync("GetDataSetHCOAGX", New Object() {IDConcepts}, Me.GetDataSetHCOAGXOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetDataSetHCOAGXOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDataSetHCOAGXCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDataSetHCOAGXCompleted(Me, New GetDataSetHCOAGXCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' CreatePDF sends a document identifier, a customer value and a reprint flag. The Boolean
        ''' reply is the server's answer; a failed call throws instead of returning False.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/CreatePDF", RequestNamespace:="http://ws.example/", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreatePDF(ByVal NavDocID As String, ByVal NCliente As String, ByVal reprint As Boolean) As Boolean
            Dim results() As Object = Me.Invoke("CreatePDF", New Object() {NavDocID, NCliente, reprint})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginCreatePDF(ByVal NavDocID As String, ByVal NCliente As String, ByVal reprint As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' reprint is boxed into the argument array and sent as an xsd boolean element.
            Return Me.BeginInvoke("CreatePDF", New Object() {NavDocID, NCliente, reprint}, callback, asyncState)
        End Function
        
        Public Function EndCreatePDF(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub CreatePDFAsync(ByVal NavDocID As String, ByVal NCliente As String, ByVal reprint As Boolean)
            Me.CreatePDFAsync(NavDocID, NCliente, reprint, Nothing)
        End Sub
        
        Public Overloads Sub CreatePDFAsync(ByVal NavDocID As String, ByVal NCliente As String, ByVal reprint As Boolean, ByVal userState As Object)
            If (Me.CreatePDFOperationCompleted Is Nothing) Then
                Me.CreatePDFOperationCompleted = AddressOf Me.OnCreatePDFOperationCompleted
            End If
            Me.InvokeAsync("CreatePDF", New Object() {NavDocID, NCliente, reprint}, Me.CreatePDFOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreatePDFOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreatePDFCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreatePDFCompleted(Me, New CreatePDFCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The base64Binary data type on the return value makes the serializer decode the response
        ''' text into raw bytes. The caller therefore gets the file content as a Byte array and
        ''' needs no further decoding.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/GetPDFBinaryFile", RequestNamespace:="http://ws.example/", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPDFBinaryFile(ByVal NavisionPDFFileName As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetPDFBinaryFile", New Object() {NavisionPDFFileName})
            ' CType passes a missing result through as Nothing, so callers writing the bytes to
            ' disk should check for Nothing first.
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginGetPDFBinaryFile(ByVal NavisionPDFFileName As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetPDFBinaryFile", New Object() {NavisionPDFFileName}, callback, asyncState)
        End Function
        
        Public Function EndGetPDFBinaryFile(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetPDFBinaryFileAsync(ByVal NavisionPDFFileName As String)
            Me.GetPDFBinaryFileAsync(NavisionPDFFileName, Nothing)
        End Sub
        
        Public Overloads Sub GetPDFBinaryFileAsync(ByVal NavisionPDFFileName As String, ByVal userState As Object)
            If (Me.GetPDFBinaryFileOperationCompleted Is Nothing) Then
                Me.GetPDFBinaryFileOperationCompleted = AddressOf Me.OnGetPDFBinaryFileOperationCompleted
            End If
            Me.InvokeAsync("GetPDFBinaryFile", New Object() {NavisionPDFFileName}, Me.GetPDFBinaryFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetPDFBinaryFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetPDFBinaryFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetPDFBinaryFileCompleted(Me, New GetPDFBinaryFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This overload of GetPDFBinaryFile adds a reprint flag. Overloads need distinct message
        ''' names, so MessageName gives it the internal name GetPDFBinaryFile1, while the wire
        ''' carries GetPDFBinaryFileEx elements and SOAPAction. The response element is
        ''' GetPDFBinaryFileExResult. Changing any of these names on only one side breaks the call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/GetPDFBinaryFileEx", RequestElementName:="GetPDFBinaryFileEx", RequestNamespace:="http://ws.example/", ResponseElementName:="GetPDFBinaryFileExResponse", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="GetPDFBinaryFile1")>  _
        Public Function GetPDFBinaryFile(ByVal NavisionPDFFileName As String, ByVal reprint As Boolean) As <System.Xml.Serialization.XmlElementAttribute("GetPDFBinaryFileExResult", DataType:="base64Binary")> Byte()
            ' This passes the MessageName, not the VB method name, because the base class finds
            ' this overload's metadata by that string. Passing GetPDFBinaryFile would select the
            ' one-argument overload, with its different wire names and argument count.
            Dim results() As Object = Me.Invoke("GetPDFBinaryFile1", New Object() {NavisionPDFFileName, reprint})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginGetPDFBinaryFile1(ByVal NavisionPDFFileName As String, ByVal reprint As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The Begin, End and Async members for this overload use the MessageName, so they stay
            ' distinct from the one-argument GetPDFBinaryFile members even when their parameter
            ' lists differ only by reprint.
            Return Me.BeginInvoke("GetPDFBinaryFile1", New Object() {NavisionPDFFileName, reprint}, callback, asyncState)
        End Function
        
        Public Function EndGetPDFBinaryFile1(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub GetPDFBinaryFile1Async(ByVal NavisionPDFFileName As String, ByVal reprint As Boolean)
            Me.GetPDFBinaryFile1Async(NavisionPDFFileName, reprint, Nothing)
        End Sub
        
        Public Overloads Sub GetPDFBinaryFile1Async(ByVal NavisionPDFFileName As String, ByVal reprint As Boolean, ByVal userState As Object)
            If (Me.GetPDFBinaryFile1OperationCompleted Is Nothing) Then
                Me.GetPDFBinaryFile1OperationCompleted = AddressOf Me.OnGetPDFBinaryFile1OperationCompleted
            End If
            ' This registers a completion handler of its own, so GetPDFBinaryFileCompleted and
            ' GetPDFBinaryFile1Completed never fire for each other's calls.
            Me.InvokeAsync("GetPDFBinaryFile1", New Object() {NavisionPDFFileName, reprint}, Me.GetPDFBinaryFile1OperationCompleted, userState)
        End Sub
        
        Private Sub OnGetPDFBinaryFile1OperationCompleted(ByVal arg As Object)
            If (Not (Me.GetPDFBinaryFile1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetPDFBinaryFile1Completed(Me, New GetPDFBinaryFile1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends no arguments and returns a 64-bit Long, read from an xsd long element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/PDFPrintTrigger", RequestNamespace:="http://ws.example/", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PDFPrintTrigger() As Long
            Dim results() As Object = Me.Invoke("PDFPrintTrigger", New Object(-1) {})
            ' The value is unboxed straight to Long. The serializer has already produced a Long
            ' for the declared return type, so no narrowing happens here.
            Return CType(results(0),Long)
        End Function
        
        Public Function BeginPDFPrintTrigger(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PDFPrintTrigger", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndPDFPrintTrigger(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        Public Overloads Sub PDFPrintTriggerAsync()
            Me.PDFPrintTriggerAsync(Nothing)
        End Sub
        
        Public Overloads Sub PDFPrintTriggerAsync(ByVal userState As Object)
            If (Me.PDFPrintTriggerOperationCompleted Is Nothing) Then
                Me.PDFPrintTriggerOperationCompleted = AddressOf Me.OnPDFPrintTriggerOperationCompleted
            End If
            ' The shared empty argument pattern, New Object(-1), is a zero-length array, not
            ' Nothing. The base class reads its length to match the parameter list.
            Me.InvokeAsync("PDFPrintTrigger", New Object(-1) {}, Me.PDFPrintTriggerOperationCompleted, userState)
        End Sub
        
        Private Sub OnPDFPrintTriggerOperationCompleted(ByVal arg As Object)
            If (Not (Me.PDFPrintTriggerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PDFPrintTriggerCompleted(Me, New PDFPrintTriggerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends a DataSet of concept identifiers and returns True or False from the server.
        ''' Transport and SOAP failures throw instead of returning False.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/PrintPDFFiles", RequestNamespace:="http://ws.example/", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PrintPDFFiles(ByVal IDConcepts As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.Invoke("PrintPDFFiles", New Object() {IDConcepts})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginPrintPDFFiles(ByVal IDConcepts As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PrintPDFFiles", New Object() {IDConcepts}, callback, asyncState)
        End Function
        
        Public Function EndPrintPDFFiles(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub PrintPDFFilesAsync(ByVal IDConcepts As System.Data.DataSet)
            Me.PrintPDFFilesAsync(IDConcepts, Nothing)
        End Sub
        
        Public Overloads Sub PrintPDFFilesAsync(ByVal IDConcepts As System.Data.DataSet, ByVal userState As Object)
            If (Me.PrintPDFFilesOperationCompleted Is Nothing) Then
                Me.PrintPDFFilesOperationCompleted = AddressOf Me.OnPrintPDFFilesOperationCompleted
            End If
            ' The same one-element array shape is used as for GetDataSetHCOAGX and
            ' ValidationTrigger, since all three take only IDConcepts.
            Me.InvokeAsync("PrintPDFFiles", New Object() {IDConcepts}, Me.PrintPDFFilesOperationCompleted, userState)
        End Sub
        
        Private Sub OnPrintPDFFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.PrintPDFFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PrintPDFFilesCompleted(Me, New PrintPDFFilesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This sends the identifier DataSet and returns a separate DataSet built from the server's
        ''' reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/ValidationTrigger", RequestNamespace:="http://ws.example/", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidationTrigger(ByVal IDConcepts As System.Data.DataSet) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("ValidationTrigger", New Object() {IDConcepts})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginValidationTrigger(ByVal IDConcepts As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ValidationTrigger", New Object() {IDConcepts}, callback, asyncState)
        End Function
        
        Public Function EndValidationTrigger(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub ValidationTriggerAsync(ByVal IDConcepts As System.Data.DataSet)
            Me.ValidationTriggerAsync(IDConcepts, Nothing)
        End Sub
        
        Public Overloads Sub ValidationTriggerAsync(ByVal IDConcepts As System.Data.DataSet, ByVal userState As Object)
            If (Me.ValidationTriggerOperationCompleted Is Nothing) Then
                Me.ValidationTriggerOperationCompleted = AddressOf Me.OnValidationTriggerOperationCompleted
            End If
            ' The completion for this call goes to OnValidationTriggerOperationCompleted, which
            ' raises ValidationTriggerCompleted only if a handler is attached at that moment.
            Me.InvokeAsync("ValidationTrigger", New Object() {IDConcepts}, Me.ValidationTriggerOperationCompleted, userState)
        End Sub
        
        Private Sub OnValidationTriggerOperationCompleted(ByVal arg As Object)
            If (Not (Me.ValidationTriggerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ValidationTriggerCompleted(Me, New ValidationTriggerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Data is sent as passed. This client does not reduce it to changed rows, so whatever rows
        ''' the DataSet holds when the request is serialized reach the server.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws.example/UpdateFields", RequestNamespace:="http://ws.example/", ResponseNamespace:="http://ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateFields(ByVal Data As System.Data.DataSet) As Boolean
            Dim results() As Object = Me.Invoke("UpdateFields", New Object() {Data})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginUpdateFields(ByVal Data As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("UpdateFields", New Object() {Data}, callback, asyncState)
        End Function
        
        Public Function EndUpdateFields(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub UpdateFieldsAsync(ByVal Data As System.Data.DataSet)
            Me.UpdateFieldsAsync(Data, Nothing)
        End Sub
        
        Public Overloads Sub UpdateFieldsAsync(ByVal Data As System.Data.DataSet, ByVal userState As Object)
            If (Me.UpdateFieldsOperationCompleted Is Nothing) Then
                Me.UpdateFieldsOperationCompleted = AddressOf Me.OnUpdateFieldsOperationCompleted
            End If
            ' As with the other XAsync methods, the Boolean result arrives only through
            ' UpdateFieldsCompleted. This method itself returns nothing.
            Me.InvokeAsync("UpdateFields", New Object() {Data}, Me.UpdateFieldsOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateFieldsOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateFieldsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateFieldsCompleted(Me, New UpdateFieldsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This works through the shadowing class by handing the userState to the base CancelAsync.
        ''' Only a pending XAsync call started with that same userState object is the target.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for an absolute URI whose host is localhost, compared without regard
        ''' to case, and whose port is 1024 or higher. Nothing returns False before any parsing. A
        ''' non-empty string that is not an absolute URI makes the Uri constructor throw, and that
        ''' exception leaves the constructor or the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The string is parsed so that the port and host can be compared as values, whether or
            ' not the port is written out.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Example: localhost on port 8080 returns True. Localhost with no port written gets
            ' the http default of 80, which is below 1024, so it returns False. A numeric loopback
            ' address also returns False, because only the host name text is compared.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
