' In the global namespace, so that every file finds these names before its imports: Database before the imported
' type Generic.Databases.Database, Audit before the two imported Audit classes (Generic.Databases.Audit and
' Database.Audit), which a file importing both namespaces would otherwise find ambiguous.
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

    ''' <summary>
    ''' Audit.IsAuditColumnsPresent() and the like: named as its type, so Visual Basic binds them to the
    ''' shared members of Generic.Databases.Audit without reading the property.
    ''' </summary>
    Public ReadOnly Property Audit() As Generic.Databases.Audit
        Get
            Return Nothing
        End Get
    End Property

End Module
