Imports System.Drawing

Namespace Generic.Resources

    ''' <summary>
    ''' Serves strings, bitmaps and icons by key from the resource items registered with AddResourceItem
    ''' (searched in the order of their keys), in the language loaded with LoadLanguage.
    ''' </summary>
    Public Class ResourcesPool

        Private Shared ReadOnly m_oItems As New SortedDictionary(Of Integer, ResourceItem)
        Private Shared m_iActualLanguage As LanguagesClass.Languages = LanguagesClass.Languages.Spanish
        Private Shared m_sDefaultErrorKey As String
        Private Shared m_oManager As ResourcesPool

        ''' <summary>Kinds of resource files.</summary>
        Public Enum TypeOfResourcesFile
            Text
            Images
        End Enum

        Private ReadOnly m_sResourceName As String
        Private ReadOnly m_iTypeOfResources As TypeOfResourcesFile

        Private Sub New()
        End Sub

        ''' <summary>A pool for the resources of one assembly, to hand to ChangeLanguage; the texts come from the registered items.</summary>
        Public Sub New(ByVal sResourceName As String, ByVal iTypeOfResources As TypeOfResourcesFile)
            m_sResourceName = sResourceName
            m_iTypeOfResources = iTypeOfResources
        End Sub

        ''' <summary>Gives its texts to the control and to every control inside it that is IMultiLanguage.</summary>
        Public Sub LightLoad(ByVal oControl As Windows.Forms.Control)
            If TypeOf oControl Is IMultiLanguage Then DirectCast(oControl, IMultiLanguage).ChangeLanguage(Me)
            For Each oHijo As Windows.Forms.Control In oControl.Controls
                LightLoad(oHijo)
            Next
        End Sub

        ''' <summary>The pool handed to IMultiLanguage.ChangeLanguage.</summary>
        Public Shared ReadOnly Property Manager() As ResourcesPool
            Get
                If m_oManager Is Nothing Then m_oManager = New ResourcesPool()
                Return m_oManager
            End Get
        End Property

        Public Shared Sub AddResourceItem(ByVal iKey As Integer, ByVal oItem As ResourceItem)
            SyncLock m_oItems
                m_oItems(iKey) = oItem
            End SyncLock
        End Sub

        Public Shared Sub LoadLanguage(ByVal iLanguage As LanguagesClass.Languages)
            m_iActualLanguage = iLanguage
        End Sub

        Public Shared ReadOnly Property ActualLanguage() As LanguagesClass.Languages
            Get
                Return m_iActualLanguage
            End Get
        End Property

        ''' <summary>Key of the generic error message (the "Clave del mensaje genérico de error" setting).</summary>
        Public Shared Property DefaultErrorKey() As String
            Get
                Return m_sDefaultErrorKey
            End Get
            Set(ByVal Value As String)
                m_sDefaultErrorKey = Value
            End Set
        End Property

        ''' <summary>The generic error message in the current language (its key when it has no text).</summary>
        Public Shared ReadOnly Property DefaultError() As String
            Get
                If m_sDefaultErrorKey Is Nothing OrElse m_sDefaultErrorKey = "" Then Return m_sDefaultErrorKey
                Return GetString(m_sDefaultErrorKey)
            End Get
        End Property

        ''' <summary>The error message of the synchronisation (key DefaultErrorKey &amp; "Sincro"), else DefaultError.</summary>
        Public Shared ReadOnly Property DefaultErrorSincro() As String
            Get
                Dim sTexto As String = Nothing
                If Not m_sDefaultErrorKey Is Nothing AndAlso m_sDefaultErrorKey <> "" Then sTexto = Texto(m_sDefaultErrorKey & "Sincro", m_iActualLanguage)
                If sTexto Is Nothing Then sTexto = DefaultError
                Return sTexto
            End Get
        End Property

        ''' <summary>The text under sKey in the current language; the key itself when no item has it.</summary>
        Public Shared Function GetString(ByVal sKey As String) As String
            Return GetStringServidor(sKey, m_iActualLanguage)
        End Function

        ''' <summary>
        ''' The text under sKey in the language asked for (the server answers in the caller's language);
        ''' the key itself when no item has it.
        ''' </summary>
        Public Shared Function GetStringServidor(ByVal sKey As String, ByVal iLanguage As LanguagesClass.Languages) As String
            Dim sTexto As String = Texto(sKey, iLanguage)
            If sTexto Is Nothing Then Return sKey
            Return sTexto
        End Function

        Private Shared Function Texto(ByVal sKey As String, ByVal iLanguage As LanguagesClass.Languages) As String
            Dim sTexto As String
            For Each oItem As ResourceItem In Items()
                sTexto = oItem.GetString(sKey, iLanguage)
                If Not sTexto Is Nothing Then Return sTexto
            Next
            Return Nothing
        End Function

        ''' <summary>The object (image, icon...) under sKey; Nothing when no item has it.</summary>
        Public Shared Function GetObject(ByVal sKey As String) As Object
            Dim oObjeto As Object
            For Each oItem As ResourceItem In Items()
                oObjeto = oItem.GetObject(sKey, m_iActualLanguage)
                If Not oObjeto Is Nothing Then Return oObjeto
            Next
            Return Nothing
        End Function

        Public Shared Function GetBitmap(ByVal sKey As String) As Bitmap
            Dim oObjeto As Object = GetObject(sKey)
            If oObjeto Is Nothing Then Return Nothing
            If TypeOf oObjeto Is Bitmap Then Return DirectCast(oObjeto, Bitmap)
            If TypeOf oObjeto Is Icon Then Return DirectCast(oObjeto, Icon).ToBitmap()
            If TypeOf oObjeto Is Image Then Return New Bitmap(DirectCast(oObjeto, Image))
            If TypeOf oObjeto Is Byte() Then Return New Bitmap(New IO.MemoryStream(DirectCast(oObjeto, Byte())))
            Return Nothing
        End Function

        Public Shared Function GetIcon(ByVal sKey As String) As Icon
            Dim oObjeto As Object = GetObject(sKey)
            If oObjeto Is Nothing Then Return Nothing
            If TypeOf oObjeto Is Icon Then Return DirectCast(oObjeto, Icon)
            If TypeOf oObjeto Is Bitmap Then Return Icon.FromHandle(DirectCast(oObjeto, Bitmap).GetHicon())
            If TypeOf oObjeto Is Byte() Then Return New Icon(New IO.MemoryStream(DirectCast(oObjeto, Byte())))
            Return Nothing
        End Function

        Private Shared Function Items() As List(Of ResourceItem)
            SyncLock m_oItems
                Return New List(Of ResourceItem)(m_oItems.Values)
            End SyncLock
        End Function

    End Class

End Namespace
