Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "14.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://appserver.example:40004/wsfirmasellonuevo/coagwssign.asmx")>  _
        Public ReadOnly Property SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWSEstampadorSelloNuevo_Service() As String
            Get
                Return CType(Me("SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWSEstampadorSelloNuevo_Service"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.colegio.example/serviciosexternos/WebServiceServiciosExternos.asmx")>  _
        Public ReadOnly Property SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWSConsultas_WebServiceServiciosExternos() As String
            Get
                Return CType(Me("SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWSConsultas_WebServiceServiciosExternos"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://regserver.example:40004/WSFirmaRegistro/TortafenWSSign.asmx")>  _
        Public ReadOnly Property SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWsEstampadorRegistro_Service() As String
            Get
                Return CType(Me("SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWsEstampadorRegistro_Service"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://appserver.example:40004/WSFirmaRegistro/TortafenWSSign.asmx")>  _
        Public ReadOnly Property SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWsEstampadorRegistro1_Service() As String
            Get
                Return CType(Me("SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWsEstampadorRegistro1_Service"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://appserver.example:40004/wsfirma/coagwssign.asmx")>  _
        Public ReadOnly Property SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWsEstampador_Service() As String
            Get
                Return CType(Me("SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWsEstampador_Service"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.colegio.example/WebTORTAFEN.WebServices/WsControlTortafenWebApi.asmx")>  _
        Public ReadOnly Property SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWsControlTortafenWebApi_WsControlTortafenWebApi() As String
            Get
                Return CType(Me("SolteVan_ComponentesDeServidor_RegistroDocumental_TortafenWsControlTortafenWebApi_WsControlTortafenWebApi"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://www.colegio.example/soltevan.web.desrf/mejoraserviciowebcoag.asmx")>  _
        Public ReadOnly Property SolteVan_ComponentesDeServidor_RegistroDocumental_MejoraServicioWebTortafenRF_MejoraServicioWebTortafen() As String
            Get
                Return CType(Me("SolteVan_ComponentesDeServidor_RegistroDocumental_MejoraServicioWebTortafenRF_MejoraServicioWebTortafen"),String)
            End Get
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.SolteVan.ComponentesDeServidor.RegistroDocumental.My.MySettings
            Get
                Return Global.SolteVan.ComponentesDeServidor.RegistroDocumental.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
