' Declares completion-handler delegates and the XML-serializable enumerations used by the
' TortafenWSCve service. The enums carry the service's XmlType namespace, so the XML serializer
' writes and reads them as that service's types. The delegates follow the event-based async
' pattern, one for each of four operations.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TortafenWSCve
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub SetCVECompletedEventHandler(ByVal sender As Object, ByVal e As SetCVECompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub VerifyCVECompletedEventHandler(ByVal sender As Object, ByVal e As VerifyCVECompletedEventArgs)
    
    ''' <summary>
    ''' Takes the plain AsyncCompletedEventArgs, so a handler learns only of an error, a
    ''' cancellation and the user state; PublicacionEnumerados hands back no result through this
    ''' event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub PublicacionEnumeradosCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub RevocarCVECompletedEventHandler(ByVal sender As Object, ByVal e As RevocarCVECompletedEventArgs)
    
    ''' <summary>
    ''' The XML serializer writes enum members by name, not by the numbers shown, so renaming a
    ''' member here, Español and Galego included, changes the text sent and accepted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE")>  _
    Public Enum TiposCVE
        
        Generico = 0
        
        Visado = 1
        
        RegistroYCustodia = 2
    End Enum
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE")>  _
    Public Enum TiposIdiomas
        
        Español = 0
        
        Galego = 1
    End Enum
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE")>  _
    Public Enum TiposCVEMostrable
        
        No = 0
        
        Si = 1
        
        ''' <summary>
        ''' Indefinido is a third state beside No and Si, so code reading this value cannot treat it
        ''' as a Boolean.
        ''' </summary>
        Indefinido = 2
    End Enum
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/WebTORTAFEN.WebServices/wsCVE")>  _
    Public Enum TiposCVESeries
        
        CertColegiacion = 0
        
        CertCursos = 1
        
        ArchivosDigitales = 2
        
        CertProyectos = 3
        
        LibroOrdenes = 4
    End Enum
    
End Namespace
