' Stand-in for MRG.Controls.UI.LoadingCircle: a ring of spokes that turns while Active.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace MRG.Controls.UI

    Public Class LoadingCircle
        Inherits Control

        Public Enum StylePresets
            MacOSX
            Firefox
            IE7
            Custom
        End Enum

        Private ReadOnly m_oTimer As New Timer
        Private m_iStep As Integer

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            AddHandler m_oTimer.Tick, Sub()
                                          m_iStep = (m_iStep + 1) Mod Math.Max(NumberSpoke, 1)
                                          Invalidate()
                                      End Sub
        End Sub

        Public Property Color() As Color = Color.DarkGray
        Public Property InnerCircleRadius() As Integer = 8
        Public Property OuterCircleRadius() As Integer = 10
        Public Property NumberSpoke() As Integer = 10
        Public Property SpokeThickness() As Integer = 4
        ''' <summary>
        ''' Setting a preset changes nothing in this stub, unlike the real LoadingCircle, which sets
        ''' the spoke count, radii and thickness to match the preset.
        ''' </summary>
        Public Property StylePreset() As StylePresets = StylePresets.Custom

        ''' <summary>Milliseconds between two steps of the turn.</summary>
        Public Property RotationSpeed() As Integer
            Get
                Return m_oTimer.Interval
            End Get
            Set(ByVal iValue As Integer)
                m_oTimer.Interval = Math.Max(iValue, 1)
            End Set
        End Property

        Public Property Active() As Boolean
            Get
                Return m_oTimer.Enabled
            End Get
            Set(ByVal bValue As Boolean)
                m_oTimer.Enabled = bValue
                Invalidate()
            End Set
        End Property

        ''' <summary>Each spoke fades behind the leading one.</summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Not Active OrElse NumberSpoke <= 0 Then Return
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            Dim oCentre As New PointF(Width / 2.0F, Height / 2.0F)
            For i As Integer = 0 To NumberSpoke - 1
                Dim dAngle As Double = 2 * Math.PI * ((m_iStep + i) Mod NumberSpoke) / NumberSpoke
                Dim iAlpha As Integer = 255 * (i + 1) \ NumberSpoke
                Using oPen As New Pen(Color.FromArgb(iAlpha, Color), SpokeThickness)
                    oPen.StartCap = LineCap.Round : oPen.EndCap = LineCap.Round
                    e.Graphics.DrawLine(oPen,
                        oCentre.X + CSng(InnerCircleRadius * Math.Cos(dAngle)), oCentre.Y + CSng(InnerCircleRadius * Math.Sin(dAngle)),
                        oCentre.X + CSng(OuterCircleRadius * Math.Cos(dAngle)), oCentre.Y + CSng(OuterCircleRadius * Math.Sin(dAngle)))
                End Using
            Next
        End Sub

        Protected Overrides Sub Dispose(ByVal bDisposing As Boolean)
            If bDisposing Then m_oTimer.Dispose()
            MyBase.Dispose(bDisposing)
        End Sub

    End Class

End Namespace
