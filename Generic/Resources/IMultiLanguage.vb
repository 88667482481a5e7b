Namespace Generic.Resources

    ''' <summary>A control or form that takes its texts from the resources of the current language.</summary>
    Public Interface IMultiLanguage
        Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
    End Interface

    ''' <summary>A screen that sets the resource keys of its controls.</summary>
    Public Interface IResourceKeys
        Sub SetResourceKeys()
    End Interface

End Namespace
