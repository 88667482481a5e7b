' A SOAP client proxy for a remote signing web service, built on SoapHttpClientProtocol. Each
' remote operation comes in three forms. The synchronous form blocks until the reply arrives. The
' Begin form starts the request and returns an IAsyncResult, which must then be passed to the
' matching End method to get the result. Every call goes to the address set in the constructor,
' and callers may change it through Url before calling. Each argument array must list values in
' the same order as the service's parameters.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TortafenWSFirma
    
    ''' <summary>
    ''' The binding name and namespace here must agree with the SOAP actions and namespaces on each
    ''' method, or the service will not match the requests.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' This is the default endpoint for every call made by this instance; assign Url
            ' afterwards to target another server.
            Me.Url = "http://servidor-firma.example/WSFirma/WSSign.asmx"
        End Sub
        
        ''' <summary>
        ''' With literal, wrapped style, each parameter becomes a child element named after it
        ''' inside an element named after the operation, so renaming a parameter changes the message
        ''' sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Firmar", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Firmar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean) As Boolean
            ' The string passed to Invoke must name a method of this class that carries the SOAP
            ' attribute, because the framework reads the message layout from that method.
            Dim results() As Object = Me.Invoke("Firmar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal})
            ' Element 0 of the reply array is the return value. With Option Strict Off, CType also
            ' converts values that are not Boolean.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFirmar(ByVal dSetArchivos As System.Data.DataSet, ByVal sRutaBase As String, ByVal sRutaSalida As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Returns as soon as the request is started; callback, if given, runs when the reply
            ' is ready, and asyncState is handed back through the IAsyncResult.
            Return Me.BeginInvoke("Firmar", New Object() {dSetArchivos, sRutaBase, sRutaSalida, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal}, callback, asyncState)
        End Function
        
        Public Function EndFirmar(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' EndInvoke waits for the call to finish if it has not, and raises here any SOAP fault
            ' or transport error from the request.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarArchivo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarArchivo(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean) As Boolean
            ' Sends a single absolute file path and a protection hash string instead of a DataSet
            ' of files and base/output folders.
            Dim results() As Object = Me.Invoke("FirmarArchivo", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFirmarArchivo(ByVal sRutaAbsolutaArchivo As String, ByVal sHashProteccion As String, ByVal sCodigo As String, ByVal sFechaString As String, ByVal bEstampar As Boolean, ByVal bFirmar As Boolean, ByVal bBackGround As Boolean, ByVal bUsarHoraLocal As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarArchivo", New Object() {sRutaAbsolutaArchivo, sHashProteccion, sCodigo, sFechaString, bEstampar, bFirmar, bBackGround, bUsarHoraLocal}, callback, asyncState)
        End Function
        
        Public Function EndFirmarArchivo(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/FirmarPrueba", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FirmarPrueba() As String
            ' New Object(-1) {} is an empty array, because the operation takes no arguments.
            Dim results() As Object = Me.Invoke("FirmarPrueba", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginFirmarPrueba(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FirmarPrueba", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndFirmarPrueba(ByVal asyncResult As System.IAsyncResult) As String
            ' The reply is returned as a String rather than the Boolean returned by the other
            ' operations.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
