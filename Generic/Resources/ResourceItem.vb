' Loads one resource assembly lazily and keeps a ResourceManager per base name, with a base name
' for each language and optionally one for images. Setting ResourceName drops the cached assembly
' and managers, so later lookups reload from the new name. Lookups go through LanguageManager to
' Manager, which builds and caches a manager on first use of a base name. It caches Nothing too
' when that base name has no resources.
Imports System.IO
Imports System.Reflection
Imports System.Resources

Namespace Generic.Resources

    ''' <summary>
    ''' One resource assembly (ResourceName) with the base name of its .resources for each language
    ''' and, optionally, of its images.
    ''' </summary>
    Public Class ResourceItem

        Private m_sResourceName As String
        Private m_oAssembly As [Assembly]
        Private ReadOnly m_oLanguages As New Dictionary(Of LanguagesClass.Languages, String)
        ''' <summary>
        ''' A value here may be Nothing: the base name was probed and had no resources, so it is not
        ''' probed again.
        ''' </summary>
        Private ReadOnly m_oManagers As New Dictionary(Of String, ResourceManager)
        Private m_sImagesResource As String

        ''' <summary>Name of the assembly (or its file beside the application) holding the resources.</summary>
        Public Property ResourceName() As String
            Get
                Return m_sResourceName
            End Get
            Set(ByVal Value As String)
                m_sResourceName = Value
                ' Both caches must be cleared, or managers built on the old assembly would keep
                ' serving its resources.
                m_oAssembly = Nothing
                m_oManagers.Clear()
            End Set
        End Property

        Public Sub AddLanguage(ByVal iLanguage As LanguagesClass.Languages, ByVal sResourceBaseName As String)
            m_oLanguages(iLanguage) = sResourceBaseName
        End Sub

        Public Sub AddImagesResource(ByVal sResourceBaseName As String)
            m_sImagesResource = sResourceBaseName
        End Sub

        Friend Function HasLanguage(ByVal iLanguage As LanguagesClass.Languages) As Boolean
            Return m_oLanguages.ContainsKey(iLanguage)
        End Function

        ''' <summary>The text under sKey in the language; a key that another language lacks gives its Spanish text.</summary>
        Friend Function GetString(ByVal sKey As String, ByVal iLanguage As LanguagesClass.Languages) As String
            Dim sTexto As String = Nothing
            Dim oManager As ResourceManager = LanguageManager(iLanguage)
            If Not oManager Is Nothing Then sTexto = oManager.GetString(sKey)
            ' Example: a key missing in English (3) is looked up again in Spanish (1), as is any
            ' key of a language never added. The Spanish call does not recurse, so it returns
            ' Nothing when Spanish lacks the key too.
            If sTexto Is Nothing AndAlso iLanguage <> LanguagesClass.Languages.Spanish Then Return GetString(sKey, LanguagesClass.Languages.Spanish)
            Return sTexto
        End Function

        ''' <summary>The object under sKey in the images resources, else in the language's resources.</summary>
        Friend Function GetObject(ByVal sKey As String, ByVal iLanguage As LanguagesClass.Languages) As Object
            Dim oObject As Object = Nothing
            ' With no images base name added, Manager gives Nothing and the search goes straight
            ' to the language's resources.
            Dim oManager As ResourceManager = Manager(m_sImagesResource)
            If Not oManager Is Nothing Then oObject = oManager.GetObject(sKey)
            If oObject Is Nothing Then
                oManager = LanguageManager(iLanguage)
                If Not oManager Is Nothing Then oObject = oManager.GetObject(sKey)
            End If
            Return oObject
        End Function

        Private Function LanguageManager(ByVal iLanguage As LanguagesClass.Languages) As ResourceManager
            Dim sBaseName As String = Nothing
            If Not m_oLanguages.TryGetValue(iLanguage, sBaseName) Then Return Nothing
            Return Manager(sBaseName)
        End Function

        Private Function Manager(ByVal sBaseName As String) As ResourceManager
            Dim oManager As ResourceManager = Nothing
            ' Nothing and "" are neither cached nor passed on to ResourceAssembly.
            If sBaseName Is Nothing OrElse sBaseName = "" Then Return Nothing
            If Not m_oManagers.TryGetValue(sBaseName, oManager) Then
                ' The assembly is first loaded here, on the first lookup. A load that throws
                ' leaves nothing cached, so the next lookup tries again.
                oManager = New ResourceManager(sBaseName, ResourceAssembly())
                ' The code reads one key in several spellings (imgIconoFichero, imgiconofichero).
                oManager.IgnoreCase = True
                ' A base name whose .resources is not in the assembly gives no resources.
                If Not HasResources(oManager) Then oManager = Nothing
                m_oManagers(sBaseName) = oManager
            End If
            Return oManager
        End Function

        Private Shared Function HasResources(ByVal oManager As ResourceManager) As Boolean
            Try
                ' The invariant culture with tryParents True reaches the neutral .resources; its
                ' absence surfaces as MissingManifestResourceException.
                Return Not oManager.GetResourceSet(Globalization.CultureInfo.InvariantCulture, True, True) Is Nothing
            Catch ex As MissingManifestResourceException
                Return False
            End Try
        End Function

        Private Function ResourceAssembly() As [Assembly]
            If m_oAssembly Is Nothing Then
                ' ResourceName must be set before the first lookup; with Nothing, EndsWith throws.
                Dim sFichero As String = m_sResourceName
                ' Example: "Textos" becomes "Textos.dll", while "Textos.exe" stays as it is.
                If Not sFichero.EndsWith(".dll", StringComparison.OrdinalIgnoreCase) AndAlso _
                   Not sFichero.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) Then sFichero &= ".dll"
                ' A relative name is resolved against the application's base folder, not the
                ' current directory.
                If Not Path.IsPathRooted(sFichero) Then sFichero = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sFichero)
                If File.Exists(sFichero) Then
                    m_oAssembly = [Assembly].LoadFrom(sFichero)
                Else
                    ' With no such file, the name as set, not the path built above, is given to
                    ' Assembly.Load as an assembly name.
                    m_oAssembly = [Assembly].Load(m_sResourceName)
                End If
            End If
            Return m_oAssembly
        End Function

    End Class

End Namespace
