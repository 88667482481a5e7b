' Holds one shared settings object with two application-scoped web service addresses, reached
' through the Default property. In Windows Forms builds, the first read of Default also attaches a
' shutdown handler that saves the settings when the application's save-on-exit option is on. Each
' address property reads its value by key from the base settings store.
<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"),  _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Wrapped by Synchronized so that every thread reading through Default shares this one
    ''' instance with thread-safe access to the store.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        MyBase.New()
    End Sub

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
Private Shared addedHandler As Boolean

Private Shared addedHandlerLockObject As New Object

<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
    ' Saving runs only when the application's save-on-exit option is on; otherwise nothing is
    ' written at shutdown.
    If My.Application.SaveMySettingsOnExit Then
        MySettings.Default.Save()
    End If
End Sub
#End If
#End Region

    Public Shared ReadOnly Property [Default]() As MySettings
        Get

#If _MyType = "WindowsForms" Then
           ' The outer check skips the lock on most reads. The inner check stops two threads that
           ' both passed the outer one from attaching the handler twice.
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
     Global.System.Configuration.DefaultSettingValueAttribute("http://intranet.example/wsnas/wservice.asmx")>  _
    Public ReadOnly Property SolteVan_ComponentesDeServidor_GestionEconomica_tortafenWsNas_COAGWService() As String
        Get
            ' Application-scoped, so there is no setter. The value comes from configuration or
            ' else the attribute's default, and the key string must match the property name
            ' exactly.
            Return CType(Me("SolteVan_ComponentesDeServidor_GestionEconomica_tortafenWsNas_COAGWService"),String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.services.example/Dynamics_v6/WSNav2009.asmx")>  _
    Public ReadOnly Property SolteVan_ComponentesDeServidor_GestionEconomica_TortafenWsNavs2009_COAGWSNav2009() As String
        Get
            ' Same keyed lookup as the first address property, with its own key.
            Return CType(Me("SolteVan_ComponentesDeServidor_GestionEconomica_TortafenWsNavs2009_COAGWSNav2009"),String)
        End Get
    End Property
End Class
