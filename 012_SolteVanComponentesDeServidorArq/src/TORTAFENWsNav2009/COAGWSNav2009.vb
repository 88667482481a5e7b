' Client proxy derived from SoapHttpClientProtocol for a SOAP service whose operations take a
' DataSet, a document key made of two strings and a date, or XML text, and return a Boolean or a
' byte array. Each method puts its parameters, in declaration order, into an object array for
' Invoke, then reads the return value from index 0 of the response array. Where a parameter is
' ByRef, the service sends back a new value at index 1 and the method copies it into the caller's
' variable. No SOAP header is declared, so requests carry only what the instance's transport
' settings add. Each Begin method starts the exchange, and the matching End method must receive
' its IAsyncResult to get the result and any out value.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TORTAFENWsNav2009
    
    <System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="COAGWSNav2009Soap", [Namespace]:="http://tempuri.org/"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class COAGWSNav2009
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '<remarks/>
        Public Sub New()
            MyBase.New
            ' All operations of a new instance go to this endpoint; set Url afterwards to aim the
            ' same proxy at another server.
            Me.Url = "http://erpserver.example/dynamics_v5/TORTAFENWsNav2009.asmx"
        End Sub
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_ValidarConceptos", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_ValidarConceptos(ByVal ds As System.Data.DataSet) As Boolean
            ' The DataSet is written by its own XML serialization, schema together with data,
            ' inside the ds request element; the Boolean returned is whatever the service decides.
            Dim results() As Object = Me.Invoke("CX_ValidarConceptos", New Object() {ds})
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        Public Function BeginCX_ValidarConceptos(ByVal ds As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Only EndCX_ValidarConceptos can get the Boolean from this call; the DataSet is
            ' serialized when the request is built.
            Return Me.BeginInvoke("CX_ValidarConceptos", New Object() {ds}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndCX_ValidarConceptos(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' A SOAP fault raised by the service comes out of EndInvoke as an exception rather
            ' than as False.
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_ImprimirAcepta", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_ImprimirAcepta(ByVal ds As System.Data.DataSet) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The base64Binary data type makes the serializer decode the response text into raw
            ' bytes, four characters into three bytes, so a 12-character payload arrives as a
            ' 9-byte array.
            Dim results() As Object = Me.Invoke("CX_ImprimirAcepta", New Object() {ds})
            ' An empty or missing result element leaves Nothing or an empty array here, so callers
            ' should check before writing the bytes out.
            Return CType(results(0),Byte())
        End Function
        
        '<remarks/>
        Public Function BeginCX_ImprimirAcepta(ByVal ds As System.Data.DataSet, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The decoded bytes are only available from EndCX_ImprimirAcepta.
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
            ' The three values go out as elements named after the parameters, in this order; the
            ' Date is written as an XML dateTime, so its time part and Kind reach the server along
            ' with the day.
            Dim results() As Object = Me.Invoke("CX_Imprimir", New Object() {sNumFactura, sCodigoCliente, dFechaFactura})
            Return CType(results(0),Byte())
        End Function
        
        '<remarks/>
        Public Function BeginCX_Imprimir(ByVal sNumFactura As String, ByVal sCodigoCliente As String, ByVal dFechaFactura As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same three request elements as the synchronous call, with the result left for
            ' EndCX_Imprimir.
            Return Me.BeginInvoke("CX_Imprimir", New Object() {sNumFactura, sCodigoCliente, dFechaFactura}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndCX_Imprimir(ByVal asyncResult As System.IAsyncResult) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same base64 decoding as the synchronous call, applied when the response is read.
            Return CType(results(0),Byte())
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CX_GetPdfDocumento", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CX_GetPdfDocumento(ByVal sNumDocumento As String, ByVal sCodigoCliente As String, ByVal dFechaDocumento As Date) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Takes the same kind of key as CX_Imprimir (two strings plus a date) and returns the
            ' decoded document bytes at index 0.
            Dim results() As Object = Me.Invoke("CX_GetPdfDocumento", New Object() {sNumDocumento, sCodigoCliente, dFechaDocumento})
            Return CType(results(0),Byte())
        End Function
        
        '<remarks/>
        Public Function BeginCX_GetPdfDocumento(ByVal sNumDocumento As String, ByVal sCodigoCliente As String, ByVal dFechaDocumento As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The argument order must match the synchronous method, because the serializer maps
            ' array positions to parameters.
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
            ' sresult is also sent in the request, because the operation declares it as both input
            ' and output; Nothing is allowed as its incoming value.
            Dim results() As Object = Me.Invoke("CX_SincronizarColegiados", New Object() {sXmlDatosColegiado, sresult})
            ' The out value sits at index 1 and is copied back whatever the Boolean says, so the
            ' caller's sresult changes even when the call returns False.
            sresult = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        Public Function BeginCX_SincronizarColegiados(ByVal sXmlDatosColegiado As String, ByVal sresult As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' sresult is passed ByVal here because the updated value can only be returned through
            ' EndCX_SincronizarColegiados.
            Return Me.BeginInvoke("CX_SincronizarColegiados", New Object() {sXmlDatosColegiado, sresult}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndCX_SincronizarColegiados(ByVal asyncResult As System.IAsyncResult, ByRef sresult As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The index layout matches the synchronous call: 1 holds the new sresult, 0 the
            ' Boolean.
            sresult = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TratarBancosXml", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TratarBancosXml(ByRef sXml As String) As Boolean
            ' sXml is the request payload and is then overwritten with the text the service
            ' returns, so keep a copy first if the original string is still needed.
            Dim results() As Object = Me.Invoke("TratarBancosXml", New Object() {sXml})
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        Public Function BeginTratarBancosXml(ByVal sXml As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The updated XML text comes back only through the ByRef parameter of
            ' EndTratarBancosXml.
            Return Me.BeginInvoke("TratarBancosXml", New Object() {sXml}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndTratarBancosXml(ByVal asyncResult As System.IAsyncResult, ByRef sXml As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The caller's variable gets the returned text before the Boolean is read, just as in
            ' the synchronous form.
            sXml = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
    End Class

End Namespace
