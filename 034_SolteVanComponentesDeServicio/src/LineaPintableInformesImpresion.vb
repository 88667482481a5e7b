' Describes one printable line as parallel ArrayLists indexed by column: text, width, font style,
' font size, font family and justification. It also holds a starting X and RestaY, the extra
' vertical gap added after the line. InformesImpresion.PintarLinea reads the lists column by
' column, getting widths through the default property so Linea(I) works. It may write shortened
' text back through SetContenido.
Imports Generic

Public Class LineaPintableInformesImpresion
    '----------------------------------------------------------------------
    Private AContenido As ArrayList
    Private AAnchos As ArrayList
    Private AEstilos As ArrayList
    Private ATamFuentes As ArrayList
    Private ATiposFuentes As ArrayList
    Private AJustify As ArrayList
    Private m_X As Integer
    Private m_Y As Integer
    Private m_RestaY As Integer

    ''' <summary>
    ''' Default property, so line(i) returns column i's width; PintarLinea converts it with CInt and
    ''' uses it in millimetres.
    ''' </summary>
    Default Public ReadOnly Property GetAncho(ByVal indice As Integer) As Object
        Get
            Return Me.AAnchos.Item(indice)
        End Get
    End Property
    Public ReadOnly Property GetContenido(ByVal indice As Integer) As Object
        Get
            Return Me.AContenido.Item(indice)
        End Get
    End Property
    ''' <summary>
    ''' The printer casts this to System.Drawing.FontStyle, so entries must be FontStyle values or
    ''' their integer equivalents; GetFuente supplies the size in points and GetTipoFuente the font
    ''' family name.
    ''' </summary>
    Public ReadOnly Property GetEstilo(ByVal indice As Integer) As Object
        Get
            Return Me.AEstilos.Item(indice)
        End Get
    End Property
    Public ReadOnly Property GetFuente(ByVal indice As Integer) As Object
        Get
            Return Me.ATamFuentes.Item(indice)
        End Get
    End Property
    Public ReadOnly Property GetTipoFuente(ByVal indice As Integer) As Object
        Get
            Return Me.ATiposFuentes.Item(indice)
        End Get
    End Property
    ''' <summary>
    ''' Replaces the entry in the list passed to the constructor; lists are kept by reference, so
    ''' the caller's ArrayList also holds the truncated text.
    ''' </summary>
    Public WriteOnly Property SetContenido(ByVal indice As Integer) As String
        Set(ByVal Value As String)
            Me.AContenido.Item(indice) = Value
        End Set
    End Property
    ''' <summary>
    ''' 0 means left-aligned with truncation, 1 right-aligned, and Nothing leaves the column blank.
    ''' </summary>
    Public ReadOnly Property GetJustify(ByVal indice As Integer) As Object
        Get
            Return Me.AJustify.Item(indice)
        End Get
    End Property


    Public Property X() As Integer
        Get
            Return Me.m_X
        End Get
        Set(ByVal Value As Integer)
            Me.m_X = Value
        End Set
    End Property
    Public Property Y() As Integer
        Get
            Return Me.m_Y
        End Get
        Set(ByVal Value As Integer)
            Me.m_Y = Value
        End Set
    End Property
    Public Property RestaY() As Integer
        Get
            Return Me.m_RestaY
        End Get
        Set(ByVal Value As Integer)
            Me.m_RestaY = Value
        End Set
    End Property
    ''' <summary>
    ''' Column count taken from the content list alone.
    ''' </summary>
    Public ReadOnly Property ElementosLinea() As Integer
        Get
            Return Me.AContenido.Count
        End Get
    End Property
    '-----------------------------------------------------------------------------------
    Public Sub New(ByVal X As Integer, ByVal Y As Integer)
        Try
            Me.m_X = X
            Me.m_Y = Y
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub
    '-----------------------------------------------------------------------------------

    Public Sub New(ByVal restaY As Integer, ByVal X As Integer, ByVal Y As Integer, _
    ByVal AContenido As ArrayList, ByVal AAnchos As ArrayList, ByVal AEstilos As ArrayList, _
    ByVal ATamFuentes As ArrayList, ByVal ATiposFuentes As ArrayList, ByVal AJustify As ArrayList)
        Try
            Me.m_X = X
            Me.m_Y = Y
            Me.m_RestaY = restaY
            Me.AAnchos = AAnchos
            Me.AContenido = AContenido
            Me.AEstilos = AEstilos

            Me.AJustify = AJustify
            Me.ATiposFuentes = ATiposFuentes
            Me.ATamFuentes = ATamFuentes

        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub
    ''' <summary>
    ''' Same as the previous constructor without Y, which keeps the Integer default of 0.
    ''' </summary>
    Public Sub New(ByVal restaY As Integer, ByVal X As Integer, ByVal AContenido As ArrayList, ByVal AAnchos As ArrayList, ByVal AEstilos As ArrayList, ByVal ATamFuentes As ArrayList, ByVal ATiposFuentes As ArrayList, ByVal AJustify As ArrayList)
        Try
            Me.m_X = X
            Me.m_RestaY = restaY
            Me.AAnchos = AAnchos
            Me.AContenido = AContenido
            Me.AEstilos = AEstilos
            Me.AJustify = AJustify
            Me.ATiposFuentes = ATiposFuentes
            Me.ATamFuentes = ATamFuentes
        Catch exLogSaved As Log.LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub
End Class
