' Wraps a SOAP service in a SoapHttpClientProtocol subclass whose operations accept a DataSet, XML
' text, or two strings with a date, and answer with a Boolean or decoded bytes. Every method
' builds an object array from its parameters in declared order for Invoke. The Boolean or byte
' result is taken from index 0 of the response, and operations with a ByRef parameter also read
' index 1 and write it back to the caller. Requests carry no SOAP header, and the address comes
' from the constructor unless Url is reassigned. Asynchronous use needs each Begin call paired
' with its End call on the same IAsyncResult.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TORTAFENWsNav2009_Pruebas
    
    <System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="COAGWSNav2009Soap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class COAGWSNav2009
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '<remarks/>
        Public Sub New()
            MyBase.New
            ' This address is fixed at construction; changing Url on the instance is the only way
            ' to send its calls elsewhere.
            Me.Url = "http://erpserver.example/dynamics_v5_PRUEBAS/TORTAFENWsNav2009.asmx"
        End Sub
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_ValidarConceptos", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_ValidarConceptos(ByVal ds As System.Data.DataSet) As Boolean
            ' The DataSet goes out as its schema plus data in the ds element, and the service's
            ' verdict comes back as a Boolean.
            Dim results() As Object = Me.Invoke("CX_ValidarConceptos", New Object() {ds})
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        Public Function BeginCX_ValidarConceptos(ByVal ds As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The returned IAsyncResult is the only handle to the outcome, which
            ' EndCX_ValidarConceptos retrieves.
            Return Me.BeginInvoke("CX_ValidarConceptos", New Object() {ds}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndCX_ValidarConceptos(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Faults from the service are rethrown by EndInvoke above, so a False here means the
            ' service itself answered False.
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_ImprimirAcepta", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_ImprimirAcepta(ByVal ds As System.Data.DataSet) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Because the return is marked base64Binary, the serializer turns the response text
            ' into bytes, for example 16 base64 characters into 12 bytes.
            Dim results() As Object = Me.Invoke("CX_ImprimirAcepta", New Object() {ds})
            ' No content means Nothing or a zero-length array, which callers must handle before
            ' using the bytes as a document.
            Return CType(results(0),Byte())
        End Function
        
        '<remarks/>
        Public Function BeginCX_ImprimirAcepta(ByVal ds As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the request without waiting; the bytes are obtained from
            ' EndCX_ImprimirAcepta.
            Return Me.BeginInvoke("CX_ImprimirAcepta", New Object() {ds}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndCX_ImprimirAcepta(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_Imprimir", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_Imprimir(ByVal sNumFactura As String, ByVal sCodigoCliente As String, ByVal dFechaFactura As Date) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Elements are sent in the order invoice number, client code, date; the Date is
            ' serialized as an XML dateTime including its time and Kind, which can shift what the
            ' server sees as the day.
            Dim results() As Object = Me.Invoke("CX_Imprimir", New Object() {sNumFactura, sCodigoCliente, dFechaFactura})
            Return CType(results(0),Byte())
        End Function
        
        '<remarks/>
        Public Function BeginCX_Imprimir(ByVal sNumFactura As String, ByVal sCodigoCliente As String, ByVal dFechaFactura As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The argument array keeps the synchronous order, because the serializer binds array
            ' positions to parameters.
            Return Me.BeginInvoke("CX_Imprimir", New Object() {sNumFactura, sCodigoCliente, dFechaFactura}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndCX_Imprimir(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Decoding from base64 happens while the response is read, before this cast.
            Return CType(results(0),Byte())
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_GetPdfDocumento", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_GetPdfDocumento(ByVal sNumDocumento As String, ByVal sCodigoCliente As String, ByVal dFechaDocumento As Date) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Same shape as CX_Imprimir: a document key of two strings and a date in, decoded
            ' bytes out at index 0.
            Dim results() As Object = Me.Invoke("CX_GetPdfDocumento", New Object() {sNumDocumento, sCodigoCliente, dFechaDocumento})
            Return CType(results(0),Byte())
        End Function
        
        '<remarks/>
        Public Function BeginCX_GetPdfDocumento(ByVal sNumDocumento As String, ByVal sCodigoCliente As String, ByVal dFechaDocumento As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Keep this argument order in step with CX_GetPdfDocumento, or values land in the
            ' wrong request elements.
            Return Me.BeginInvoke("CX_GetPdfDocumento", New Object() {sNumDocumento, sCodigoCliente, dFechaDocumento}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndCX_GetPdfDocumento(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_SincronizarColegiados", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_SincronizarColegiados(ByVal sXmlDatosColegiado As String, ByRef sresult As String) As Boolean
            ' sresult travels in the request as well, since the operation treats it as input and
            ' output, and may be Nothing on the way in.
            Dim results() As Object = Me.Invoke("CX_SincronizarColegiados", New Object() {sXmlDatosColegiado, sresult})
            ' Index 1 carries the new sresult and is assigned unconditionally, so it is updated on
            ' a False result too.
            sresult = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        Public Function BeginCX_SincronizarColegiados(ByVal sXmlDatosColegiado As String, ByVal sresult As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The in-out value is sent ByVal; its new value is returned only through the ByRef
            ' parameter of EndCX_SincronizarColegiados.
            Return Me.BeginInvoke("CX_SincronizarColegiados", New Object() {sXmlDatosColegiado, sresult}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndCX_SincronizarColegiados(ByVal asyncResult As System.IAsyncResult, ByRef sresult As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same layout as the synchronous method: index 1 holds the out string, index 0 the
            ' Boolean.
            sresult = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TratarBancosXml", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TratarBancosXml(ByRef sXml As String) As Boolean
            ' sXml goes out as the request and is replaced by the service's returned text, so save
            ' the original first if it is still needed.
            Dim results() As Object = Me.Invoke("TratarBancosXml", New Object() {sXml})
            ' The returned text overwrites the caller's string before the Boolean is returned,
            ' whatever that Boolean is.
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        Public Function BeginTratarBancosXml(ByVal sXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Only EndTratarBancosXml can deliver the rewritten XML, through its ByRef parameter.
            Return Me.BeginInvoke("TratarBancosXml", New Object() {sXml}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndTratarBancosXml(ByVal asyncResult As System.IAsyncResult, ByRef sXml As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The out text at index 1 is written back before the Boolean at index 0 is returned.
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
    End Class

End Namespace
