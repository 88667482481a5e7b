' The part's settings (My.Settings): the address of the external-services web reference, read from the
' configuration file's applicationSettings, with a default on this machine.
Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/serviciosexternos/WebServiceServiciosExternos.asmx")> _
        Public ReadOnly Property SolteVan_ComponentesDeServidor_Avisos_TortafenWSConsultas_WebServiceServiciosExternos() As String
            Get
                Return CType(Me("SolteVan_ComponentesDeServidor_Avisos_TortafenWSConsultas_WebServiceServiciosExternos"), String)
            End Get
        End Property

    End Class

End Namespace
