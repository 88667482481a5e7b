' Calls a remote SOAP service through the .NET XML Web Services client stack, with
' Registro_Consolidado deriving from SoapHttpClientProtocol. Each operation places its single
' string argument in an object array, passes it to Invoke or BeginInvoke under the operation name,
' and casts element 0 of the returned array to the declared result type. Each synchronous
' operation's SoapHeader attribute names AuthHeaderValue as its header source, so set that field
' to an AuthHeader holding login and password before calling. Each Begin method returns an
' IAsyncResult that must be handed to the matching End method to get the result. Search results
' arrive as loose XML elements rather than typed rows.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace IXMEVIO
    
    <System.Web.Services.WebServiceBindingAttribute(Name:="Registro_ConsolidadoSoap", [Namespace]:="https://www.ixmevio.com/ws_ixmevio/registro_consolidado"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class Registro_Consolidado
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '<remarks/>
        Public AuthHeaderValue As AuthHeader
        
        '<remarks/>
        Public Sub New()
            MyBase.New
            ' Every operation posts to this address; assigning Url on an instance after
            ' construction redirects all of that instance's calls.
            Me.Url = "https://www.ixmevio.com/ws_ixmevio/registro_consolidado.asmx"
        End Sub
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("AuthHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.ixmevio.com/ws_ixmevio/registro_consolidado/Formato_NIF_Valido", RequestNamespace:="https://www.ixmevio.com/ws_ixmevio/registro_consolidado", ResponseNamespace:="https://www.ixmevio.com/ws_ixmevio/registro_consolidado", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=system.web.services.protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Formato_NIF_Valido(ByVal nif As String) As Boolean
            ' Invoke serializes nif as the only child of the wrapped request element, sends the
            ' message and returns the deserialized response parts; a SOAP fault from the server is
            ' raised here as an exception instead of producing False.
            Dim results() As Object = Me.Invoke("Formato_NIF_Valido", New Object() {nif})
            ' Element 0 is the operation's return value, and CType unboxes it to Boolean.
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        Public Function BeginFormato_NIF_Valido(ByVal nif As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the same exchange without blocking; the result and any fault are only
            ' obtained by passing the returned IAsyncResult to EndFormato_NIF_Valido.
            Return Me.BeginInvoke("Formato_NIF_Valido", New Object() {nif}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndFormato_NIF_Valido(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' EndInvoke blocks until the call finishes if it is still running, and rethrows any
            ' failure of the exchange.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("AuthHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.ixmevio.com/ws_ixmevio/registro_consolidado/Consulta_Acreditacion_Arquitecto", RequestNamespace:="https://www.ixmevio.com/ws_ixmevio/registro_consolidado", ResponseNamespace:="https://www.ixmevio.com/ws_ixmevio/registro_consolidado", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=system.web.services.protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Consulta_Acreditacion_Arquitecto(ByVal identificador As String) As Acreditacion_Intercolegial_IXMEVIO
            ' identificador is the only request element, and the response element is deserialized
            ' into an Acreditacion_Intercolegial_IXMEVIO instance.
            Dim results() As Object = Me.Invoke("Consulta_Acreditacion_Arquitecto", New Object() {identificador})
            ' A response without a result element deserializes to Nothing, which CType passes
            ' through, so callers should allow for a Nothing return.
            Return CType(results(0),Acreditacion_Intercolegial_IXMEVIO)
        End Function
        
        '<remarks/>
        Public Function BeginConsulta_Acreditacion_Arquitecto(ByVal identificador As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Consulta_Acreditacion_Arquitecto", New Object() {identificador}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndConsulta_Acreditacion_Arquitecto(ByVal asyncResult As System.IAsyncResult) As Acreditacion_Intercolegial_IXMEVIO
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Acreditacion_Intercolegial_IXMEVIO)
        End Function
        
        '<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("AuthHeaderValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.ixmevio.com/ws_ixmevio/registro_consolidado/Busqueda_Arquitectos", RequestNamespace:="https://www.ixmevio.com/ws_ixmevio/registro_consolidado", ResponseNamespace:="https://www.ixmevio.com/ws_ixmevio/registro_consolidado", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=system.web.services.protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Busqueda_Arquitectos(ByVal patron_nombre As String) As Busqueda_ArquitectosResponseBusqueda_ArquitectosResult
            ' The pattern is sent unchanged; any matching or wildcard rules are applied by the
            ' service, not by this method.
            Dim results() As Object = Me.Invoke("Busqueda_Arquitectos", New Object() {patron_nombre})
            ' The returned object holds the data as raw XmlElement values in Any and Any1, so
            ' callers must walk that XML themselves to read the rows.
            Return CType(results(0),Busqueda_ArquitectosResponseBusqueda_ArquitectosResult)
        End Function
        
        '<remarks/>
        Public Function BeginBusqueda_Arquitectos(ByVal patron_nombre As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The returned IAsyncResult is needed later by EndBusqueda_Arquitectos; losing it
            ' leaves the result unreachable.
            Return Me.BeginInvoke("Busqueda_Arquitectos", New Object() {patron_nombre}, callback, asyncState)
        End Function
        
        '<remarks/>
        Public Function EndBusqueda_Arquitectos(ByVal asyncResult As System.IAsyncResult) As Busqueda_ArquitectosResponseBusqueda_ArquitectosResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same cast as in the synchronous search, so the result has the same raw XML shape.
            Return CType(results(0),Busqueda_ArquitectosResponseBusqueda_ArquitectosResult)
        End Function
    End Class
    
    '<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www.ixmevio.com/ws_ixmevio/registro_consolidado"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="https://www.ixmevio.com/ws_ixmevio/registro_consolidado", IsNullable:=false)>  _
    Partial Public Class AuthHeader
        Inherits System.Web.Services.Protocols.SoapHeader
        
        '<remarks/>
        Public login As String
        
        '<remarks/>
        Public password As String
        
        '<remarks/>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public AnyAttr() As System.Xml.XmlAttribute
        
        '<remarks/>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    '<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www.ixmevio.com/ws_ixmevio/registro_consolidado")>  _
    Partial Public Class Busqueda_ArquitectosResponseBusqueda_ArquitectosResult
        
        '<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute()>  _
        Public Any() As System.Xml.XmlElement
        
        '<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute()>  _
        Public Any1 As System.Xml.XmlElement
        
        '<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(),  _
         System.ComponentModel.DefaultValueAttribute("")>  _
        Public [namespace] As String
        
        '<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(),  _
         System.ComponentModel.DefaultValueAttribute("LISTA_ARQUITECTOSDataTable")>  _
        Public tableTypeName As String
        
        '<remarks/>
        Public Sub New()
            ' XmlSerializer leaves out attributes whose value equals their DefaultValue, so
            ' starting both fields at those defaults means an unchanged object writes neither
            ' attribute.
            MyBase.New
            Me.[namespace] = ""
            ' If the response omits tableTypeName, this value remains on the deserialized object.
            Me.tableTypeName = "LISTA_ARQUITECTOSDataTable"
        End Sub
    End Class
    
End Namespace
