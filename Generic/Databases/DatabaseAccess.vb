' In the global namespace, so that every file finds it before the imported type Generic.Databases.Database.
''' <summary>
''' The callers write Database("DBCentral") as well as Database.Item(...) and Database.SupportedDBProviders:
''' this property is named as its type, so Visual Basic reads Database(...) through the instance's default
''' property and Database.X through the type's members.
''' </summary>
Public Module DatabaseAccess

    Public ReadOnly Property Database() As Generic.Databases.Database
        Get
            Return Generic.Databases.Database.Instance
        End Get
    End Property

End Module
