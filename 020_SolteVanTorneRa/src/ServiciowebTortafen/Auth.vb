Option Strict On
Option Explicit On

Imports System
Imports System.Xml.Serialization

Namespace ServiciowebTortafen

    ''' <summary>
    ''' The credentials that Service.EjecutarConAutentificación sends as its first parameter
    ''' (the RPC binding ServiceTortafenSoap). Nothing in the program calls that binding, so the
    ''' type carries no members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://servicios.example/")>  _
    Partial Public Class Auth
    End Class
End Namespace
