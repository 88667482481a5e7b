''' <summary>
''' Holds four colours. WinRoundPanel.ApplyStyle copies only BorderColor and FillColor.
''' </summary>
Public Class WinStyle

    ''' <summary>
    ''' These defaults equal WinRoundPanel's initial colours.
    ''' </summary>
    Private m_borderColor As Color = Color.FromArgb(121, 147, 169)
    Private m_fillColor As Color = Color.FromArgb(162, 183, 201)
    ''' <summary>
    ''' The step colours are not read by WinRoundPanel. Color is a structure, so the getters return
    ''' copies.
    ''' </summary>
    Private m_firstStep As Color = Color.FromArgb(226, 236, 242)
    Private m_lastStep As Color = Color.FromArgb(46, 94, 124)

    ''' <summary>
    ''' The color applied to the border of the panel.
    ''' </summary>
    ''' <value>Color.</value>
    ''' <returns>Color.</returns>
    Public Property BorderColor() As Color
        Get
            Return m_borderColor
        End Get
        Set(ByVal Value As Color)
            m_borderColor = Value
        End Set
    End Property

    ''' <summary>
    ''' The fill color.
    ''' </summary>
    ''' <value>Color.</value>
    ''' <returns>Color.</returns>
    Public Property FillColor() As Color
        Get
            Return m_fillColor
        End Get
        Set(ByVal Value As Color)
            m_fillColor = Value
        End Set
    End Property

    ''' <summary>
    ''' The first step color.
    ''' </summary>
    ''' <value>color.</value>
    ''' <returns>color.</returns>
    Public Property FirstStepInProgress() As Color
        Get
            Return m_firstStep
        End Get
        Set(ByVal Value As Color)
            m_firstStep = Value
        End Set
    End Property

    ''' <summary>
    ''' The last step color.
    ''' </summary>
    ''' <value>color.</value>
    ''' <returns>color.</returns>
    Public Property LastStepInProgress() As Color
        Get
            Return m_lastStep
        End Get
        Set(ByVal Value As Color)
            m_lastStep = Value
        End Set
    End Property

End Class
