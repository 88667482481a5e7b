' Stand-in for Syncfusion's controls (Syncfusion.Drawing): the brush description the grid styles use for cell backgrounds.
Namespace Syncfusion.Drawing

    ''' <summary>Solid or gradient fill description; the grid paints it as its back colour.</summary>
    Public Class BrushInfo

        Private m_oBackColor As Color
        Private m_oForeColor As Color

        Public Sub New()
            m_oBackColor = Color.Empty
            m_oForeColor = Color.Empty
        End Sub

        Public Sub New(ByVal color As Color)
            m_oBackColor = color
            m_oForeColor = color
        End Sub

        Public Sub New(ByVal foreColor As Color, ByVal backColor As Color)
            m_oForeColor = foreColor
            m_oBackColor = backColor
        End Sub

        Public ReadOnly Property BackColor() As Color
            Get
                Return m_oBackColor
            End Get
        End Property

        Public ReadOnly Property ForeColor() As Color
            Get
                Return m_oForeColor
            End Get
        End Property

        Public ReadOnly Property IsEmpty() As Boolean
            Get
                Return m_oBackColor.IsEmpty
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return m_oBackColor.ToString()
        End Function

    End Class

End Namespace
