' Draws a panel with rounded corners entirely by hand. The constructor turns on user painting with
' double buffering, and OnCreateControl makes the back color transparent. OnPaint clears the
' client area to the parent's back color, builds the rounded shape from rectangles and quarter
' pies, optionally lays a vertical gradient strip along the top, and then draws a border of lines
' and arcs. ApplyStyle copies a WinStyle's border and fill colors into the public fields and
' repaints, so the next OnPaint uses them. Inside each Try, a LogSavedException is rethrown as is;
' any other error is sent to the remote log and replaced by a new LogSavedException.
Imports System.Drawing.Drawing2D
Imports Generic.Log
Imports Generic.ServiceComponents

Public Class WinRoundPanel
    Inherits Gui.Forms.WinPanel

    ''' <summary>
    ''' Read on every paint and overwritten by ApplyStyle; the default equals WinStyle's default
    ''' FillColor.
    ''' </summary>
    Public m_fillColor As Color = Color.FromArgb(162, 183, 201)
    ''' <summary>
    ''' Pen color for the outline; the default equals WinStyle's default BorderColor.
    ''' </summary>
    Public m_borderColor As Color = Color.FromArgb(121, 147, 169)

    Public Sub New()

        'esto hay que hacer cuando se esta dibujando a mano un control...
        Try
            ' UserPaint hands all drawing to OnPaint, AllPaintingInWmPaint skips the separate
            ' background erase, and DoubleBuffer draws off screen so repaints do not flicker.
            Me.SetStyle(ControlStyles.UserPaint Or _
            ControlStyles.AllPaintingInWmPaint Or _
            ControlStyles.DoubleBuffer, True)
        Catch ex As LogSavedException
            ' An exception that was already logged passes through unchanged, so it is not logged a
            ' second time.
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' The new exception carries no inner exception, so callers only learn that the error
            ' was logged.
            Throw New LogSavedException
        End Try
    End Sub

    Protected Overrides Sub OnCreateControl()
        'set the default color to completly Transparent 
        Try
            ' With a transparent back color, OnPaint alone decides what each pixel shows, starting
            ' with the parent's color.
            Me.BackColor = Color.Transparent

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Dim ua As Color
    End Sub 'OnCreateControl

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' hago bordes redondos, en caso de xp o windows class siempre

        Dim fillBrush As New SolidBrush(Me.m_fillColor)
        Dim borderPen As New Pen(Me.m_borderColor)
        Dim x1 As LinearGradientBrush
        Dim grafico As Drawing.Graphics
        ' This uses Parent, so the panel must have a parent whenever it paints.
        Dim relleno As Brush = New SolidBrush(Me.Parent.BackColor)
        Dim miRectangulo As Rectangle
        Try
            ' Painting the parent color first makes the areas outside the rounded corners blend
            ' into the parent.
            e.Graphics.FillRectangle(relleno, Me.ClientRectangle)
            ' For a 100x50 panel, the center block is 94x44 at (3,3). The four 3 px strips below
            ' extend it to the edges but leave the 3x3 corner squares empty.
            e.Graphics.FillRectangle(fillBrush, New Rectangle(3, 3, Me.ClientRectangle.Width - 6, Me.ClientRectangle.Height - 6))
            e.Graphics.FillRectangle(fillBrush, New Rectangle(0, 3, 3, Me.ClientRectangle.Height - 6))
            e.Graphics.FillRectangle(fillBrush, New Rectangle(Me.ClientRectangle.Width - 4, 3, 3, Me.ClientRectangle.Height - 6))
            e.Graphics.FillRectangle(fillBrush, New Rectangle(3, 0, Me.ClientRectangle.Width - 6, 3))
            e.Graphics.FillRectangle(fillBrush, New Rectangle(3, Me.ClientRectangle.Height - 4, Me.ClientRectangle.Width - 6, 3))

            ' Quarter pies from a 7x7 circle fill those corners. Angles are in degrees, clockwise
            ' from the x axis: 180 for top-left, 270 for top-right, 90 for bottom-left and 0 for
            ' bottom-right.
            e.Graphics.FillPie(fillBrush, 0, 0, 7, 7, 180, 90)
            e.Graphics.FillPie(fillBrush, Me.ClientRectangle.Width - 7, 0, 7, 7, 270, 90)
            e.Graphics.FillPie(fillBrush, 0, Me.ClientRectangle.Height - 8, 7, 7, 90, 90)
            e.Graphics.FillPie(fillBrush, Me.ClientRectangle.Width - 7, Me.ClientRectangle.Height - 8, 7, 7, 0, 90)

            ' The gradient overlay appears only when the two stored color settings differ.
            If ColoresDeUsuario.ColorPanelIzquierda <> ColoresDeUsuario.ColorPanelIzquierdaDegradado Then
                grafico = e.Graphics


                ' The band is 5 px high from y=2, inset 1 px on each side. It blends from
                ' ColorPanelIzquierdaDegradado at the top to ColorPanelIzquierda at the bottom.
                miRectangulo = New Rectangle(1, 2, Me.ClientRectangle.Width - 2, 5)
                ' Creando un pincel de degradado
                x1 = New LinearGradientBrush(miRectangulo, Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierdaDegradado), Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda), LinearGradientMode.Vertical)

                ' Finalmente, se rellena el rectángulo
                grafico.FillRectangle(x1, miRectangulo)
                ' Disposed here because x1 is reassigned below, and Finally releases only the last
                ' brush.
                x1.Dispose()

                ' A 2 px band at y=1, inset 2 px, with the same color at both ends.
                miRectangulo = New Rectangle(2, 1, Me.ClientRectangle.Width - 4, 2)
                ' Creando un pincel de degradado
                x1 = New LinearGradientBrush(miRectangulo, Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierdaDegradado), Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierdaDegradado), LinearGradientMode.Vertical)

                ' Finalmente, se rellena el rectángulo
                grafico.FillRectangle(x1, miRectangulo)
            End If

            ' The straight border lines stop short of the corners, and the arcs below close those
            ' gaps.
            e.Graphics.DrawLine(borderPen, 3, 0, Me.ClientRectangle.Width - 4, 0)
            e.Graphics.DrawLine(borderPen, 0, 3, 0, Me.ClientRectangle.Height - 4)
            e.Graphics.DrawLine(borderPen, 3, Me.ClientRectangle.Height - 1, Me.ClientRectangle.Width - 4, Me.ClientRectangle.Height - 1)
            e.Graphics.DrawLine(borderPen, Me.ClientRectangle.Width - 1, 3, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 4)

            e.Graphics.DrawArc(borderPen, 0, 0, 7, 7, 180, 90)
            e.Graphics.DrawArc(borderPen, Me.ClientRectangle.Width - 8, 0, 7, 7, 270, 90)
            e.Graphics.DrawArc(borderPen, 0, Me.ClientRectangle.Height - 8, 7, 7, 90, 90)
            e.Graphics.DrawArc(borderPen, Me.ClientRectangle.Width - 8, Me.ClientRectangle.Height - 8, 7, 7, 0, 90)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' GDI objects are released even when painting throws. x1 is checked because it exists
            ' only when the gradient branch ran.
            borderPen.Dispose()
            fillBrush.Dispose()
            relleno.Dispose()
            If x1 IsNot Nothing Then x1.Dispose()
        End Try
    End Sub 'OnPaint

    ''' <summary>
    ''' Applys the specified style to this panel.
    ''' </summary>
    ''' <param name="oStyle">The style to apply to the panel</param>
    Public Overrides Sub ApplyStyle(ByVal oStyle As WinStyle)
        ' The base call sits outside the Try, so its exceptions pass through without being logged
        ' here.
        MyBase.ApplyStyle(oStyle)

        Try
            Me.m_borderColor = oStyle.BorderColor
            Me.m_fillColor = oStyle.FillColor

            ' Refresh repaints at once so the new colors show immediately.
            Me.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class 'WinRoundPanel
