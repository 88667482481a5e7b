Option Strict On
Option Explicit On


Namespace My
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New()
        MyBase.New()
    End Sub
    
    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("https://www.colegio.example/Soltevan.Web/ServiciowebTortafen.asmx"),  _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl)>  _
    Public ReadOnly Property SolteVan_TorneRa_ServiciowebTortafen_ServicioWebTortafen() As String
        Get
            Return CType(Me("SolteVan_TorneRa_ServiciowebTortafen_ServicioWebTortafen"),String)
        End Get
    End Property
    
    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("https://www.colegio.example/Soltevan.Web.Des_4/MejoraServiciowebTortafen.asmx"),  _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl)>  _
    Public ReadOnly Property SolteVan_TorneRa_MejoraServiciowebTortafen_MejoraServicioWebTortafen() As String
        Get
            Return CType(Me("SolteVan_TorneRa_MejoraServiciowebTortafen_MejoraServicioWebTortafen"),String)
        End Get
    End Property
End Class
End Namespace
