#Region "Imports"

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Generic
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Resources
Imports Gui

#End Region

''' <summary>
''' Overrides ApplyStyle and ChangeColor from WinPanel to take its step colours and label colour
''' from the user's colour settings.
''' </summary>
Public Class WinProgressBar
    Inherits WinPanel

#Region "Enums"

    ''' <summary>
    ''' Horizontal puts the bar in the bottom 19 pixels of the client area with the labels in a row
    ''' above it; Vertical puts it in the left 19 pixels with the labels to its right.
    ''' </summary>
    Public Enum ProgressOrientation
        Horizontal
        Vertical
    End Enum

    ''' <summary>
    ''' Sequential fills steps 1 to CurrentStep and bolds the current step's label; Random fills
    ''' each step whose LitStep flag is True and bolds each label whose BoldTextAtStep flag is True.
    ''' </summary>
    Public Enum ProgressWorkingMode
        Sequential
        Random
    End Enum

#End Region

#Region "Declaraciones Privadas"

    ''' <summary>
    ''' Step count, started at 5 by the constructor; zero or a negative value leaves the per-step
    ''' lists empty.
    ''' </summary>
    Private m_iSteps As Integer
    ''' <summary>
    ''' Number of filled steps in Sequential mode, counted from 1: 0 fills nothing and 3 fills the
    ''' first three. Values above m_iSteps are stored but capped by Math.Min when drawing.
    ''' </summary>
    Private m_iCurrentStep As Integer
    ''' <summary>
    ''' Colour of the final step; steps in between are interpolated per channel between
    ''' m_colorFirstStep and this value.
    ''' </summary>
    Private m_colorLastStep As Color
    ''' <summary>
    ''' Colour of step 1 and the base of every interpolated step colour.
    ''' </summary>
    Private m_colorFirstStep As Color
    Private m_colorBorder As Color
    ''' <summary>
    ''' Chooses GetBarRectangle's placement and which horizontal or vertical helper draws steps and
    ''' labels.
    ''' </summary>
    Private m_iOrientation As ProgressOrientation
    Private m_iWorkingMode As ProgressWorkingMode
    ''' <summary>
    ''' Per-step lit flags, index 0 being the first step, read only in Random mode. The three lists
    ''' stay at m_iSteps entries each, because only the TotalNumberOfSteps setter resizes them and
    ''' the indexed properties ignore indexes at or beyond m_iSteps.
    ''' </summary>
    Private m_oArrayLit As ArrayList
    ''' <summary>
    ''' Per-step label texts, empty strings by default, drawn in both modes.
    ''' </summary>
    Private m_oArrayText As ArrayList
    ''' <summary>
    ''' Per-step bold flags, read by DrawText only in Random mode.
    ''' </summary>
    Private m_oArrayBoldText As ArrayList

#End Region

#Region "Propiedades"

    Public Property TotalNumberOfSteps() As Integer
        Get
            Try
                Return m_iSteps
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal ProgressBarSteps As Integer)
            Try
                ' Changing the count discards every text, lit flag and bold flag already set,
                ' because all three lists are rebuilt with defaults; set per-step values only
                ' after this.
                m_iSteps = ProgressBarSteps

                ' Clear array list and create empty entries
                m_oArrayText.Clear()
                m_oArrayLit.Clear()
                m_oArrayBoldText.Clear()

                ' Inserting at iIndex into a just-cleared list appends, so 5 steps gives entries 0
                ' to 4 of each list. For 0 or a negative count the loop runs no iterations and the
                ' lists stay empty.
                For iIndex As Integer = 0 To ProgressBarSteps - 1
                    m_oArrayLit.Insert(iIndex, False)
                    m_oArrayText.Insert(iIndex, "")
                    m_oArrayBoldText.Insert(iIndex, False)
                Next

                ' Refresh if current step does not exceed the steps
                If m_iCurrentStep <= m_iSteps Then
                    ' The repaint is skipped while CurrentStep exceeds the new count, for example
                    ' CurrentStep 7 with 5 steps.
                    Me.Refresh()
                End If
            Catch ex As LogSavedException
            Catch ex As Exception
                ' Unlike the other members, this setter rethrows nothing: a LogSavedException is
                ' dropped at the empty Catch above and any other exception is logged and then
                ' dropped, so callers never see a failure from changing the step count.
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            End Try
        End Set
    End Property

    Public Property CurrentStep() As Integer
        Get
            Try
                Return m_iCurrentStep
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal iStep As Integer)
            Try
                ' The value is stored even when it exceeds the step count, because drawing caps it
                ' with Math.Min; only the repaint is skipped then. Zero or a negative value shows
                ' an empty bar in Sequential mode.
                m_iCurrentStep = iStep
                If iStep <= m_iSteps Then
                    Me.Refresh()
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Property LastStepColor() As Color
        Get
            Try
                Return m_colorLastStep
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal colorLast As Color)
            Try
                ' The three colour setters share the CurrentStep guard, so while CurrentStep
                ' exceeds the step count they store the colour without repainting and it shows on
                ' the next paint.
                m_colorLastStep = colorLast
                ' Refresh if current step does not exceed the steps
                If m_iCurrentStep <= m_iSteps Then
                    Me.Refresh()
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Property FirstStepColor() As Color
        Get
            Try
                Return m_colorFirstStep
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal colorFirst As Color)
            Try
                m_colorFirstStep = colorFirst
                ' Refresh if current step does not exceed the steps
                If m_iCurrentStep <= m_iSteps Then
                    Me.Refresh()
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Try
                Return m_colorBorder
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal colorLine As Color)
            Try
                m_colorBorder = colorLine
                ' Refresh if current step does not exceed the steps
                If m_iCurrentStep <= m_iSteps Then
                    Me.Refresh()
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Property Orientation() As ProgressOrientation
        Get
            Try
                Return m_iOrientation
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal IOrient As ProgressOrientation)
            Try
                ' Switching orientation moves both the bar and the labels, since GetBarRectangle
                ' and every Draw helper branch on this field.
                m_iOrientation = IOrient
                If m_iCurrentStep <= m_iSteps Then
                    Me.Refresh()
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Property WorkingMode() As ProgressWorkingMode
        Get
            Try
                Return m_iWorkingMode
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal IWorkingMode As ProgressWorkingMode)
            Try
                m_iWorkingMode = IWorkingMode
                ' Repaints unconditionally, unlike the colour setters, since the mode decides
                ' which steps are filled and which labels are bold.
                Me.Refresh()
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Default property, so a caller can write bar(2) = "Done" to label the third step. Indexes at
    ''' or past the step count are ignored, but a negative index reaches the ArrayList, which
    ''' throws; that is logged and rethrown as LogSavedException. The control repaints in every
    ''' non-failing case.
    ''' </summary>
    Default Public WriteOnly Property TextAtStep(ByVal iStep As Integer) As String
        Set(ByVal Value As String)
            Try
                If iStep < m_iSteps Then
                    m_oArrayText(iStep) = Value
                End If
                Me.Refresh()
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Indexes at or above the step count read False and writes to them are ignored. The setter
    ''' does not repaint, so a caller that lights several steps must call Refresh or Invalidate
    ''' afterwards to see them; only Random mode draws from these flags.
    ''' </summary>
    Public Property LitStep(ByVal iStep As Integer) As Boolean
        Get
            Try
                If iStep < m_iSteps Then
                    Return CBool(m_oArrayLit(iStep))
                Else
                    Return False
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                If iStep < m_iSteps Then
                    m_oArrayLit(iStep) = Value
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Same index rules as LitStep and likewise no repaint; DrawText reads these flags only in
    ''' Random mode, while Sequential mode bolds the current step's label instead.
    ''' </summary>
    Public Property BoldTextAtStep(ByVal iStep As Integer) As Boolean
        Get
            Try
                If iStep < m_iSteps Then
                    Return CBool(m_oArrayBoldText(iStep))
                Else
                    Return False
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                If iStep < m_iSteps Then
                    m_oArrayBoldText(iStep) = Value
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

#End Region

#Region "Methods & Functions"

    ''' <summary>
    ''' The colour setters below call Refresh before the lists exist. m_iSteps is assigned
    ''' directly, and TotalNumberOfSteps fills the lists once they exist, since painting labels
    ''' needs one entry per step.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Try
            ' Same border colour that ApplyStyle sets.
            BorderColor = Color.FromArgb(121, 147, 169)
            ' Assigning the step-colour fields to themselves leaves their values unchanged; the
            ' only effect is each setter's Refresh, and the colours stay at the default Color
            ' value until ApplyStyle sets them.
            FirstStepColor = m_colorFirstStep
            LastStepColor = m_colorLastStep
            BackColor = Color.FromArgb(255, 255, 255)
            ' Initial step values
            m_iCurrentStep = 0
            m_iSteps = 5
            ' WorkingMode is not set here and stays Sequential, the enum's first value.
            m_iOrientation = ProgressOrientation.Vertical
            ' Set redraw style of control
            SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or _
            ControlStyles.AllPaintingInWmPaint, True)

            m_oArrayLit = New ArrayList()
            m_oArrayText = New ArrayList()
            m_oArrayBoldText = New ArrayList()
            ' Passing the already-set count through the property fills each list with 5 default
            ' entries.
            TotalNumberOfSteps = m_iSteps
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: DrawBorder clears the client area to the parent's colour and draws the
    ''' empty frame, the fill helper paints steps over that frame, and DrawText paints labels last
    ''' so no fill covers them.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Try
            ' Draw progress bar border
            DrawBorder(e)

            ' Call respective procedure for sequential or lit steps
            If m_iWorkingMode = ProgressWorkingMode.Sequential Then
                DrawSteps(e)
            Else
                DrawLitSteps(e)
            End If

            ' Draw steps text
            DrawText(e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The bar's thickness is fixed at 19 pixels whatever the control size or font. Example: a 200
    ''' x 60 client gives (0, 41, 200, 19) when horizontal and (0, 0, 19, 60) when vertical; the
    ''' rest of the client area is left for labels.
    ''' </summary>
    Private Function GetBarRectangle() As Rectangle
        Dim rect As Rectangle
        Try
            If m_iOrientation = ProgressOrientation.Horizontal Then
                rect = New Rectangle(Me.ClientRectangle.Left, Me.ClientRectangle.Height - 19, Me.ClientRectangle.Width, 19)
            Else
                rect = New Rectangle(Me.ClientRectangle.Left, Me.ClientRectangle.Top, 19, Me.ClientRectangle.Height)
            End If
            Return rect
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads Parent.BackColor, so the control must have a parent whenever it paints. The outline is
    ''' four straight lines stopping 4 pixels short of each corner plus four 8-pixel arcs; the
    ''' inside is then filled with BackColor in a centre rectangle, four edge strips and four corner
    ''' pies that follow the rounded outline.
    ''' </summary>
    Private Sub DrawBorder(ByVal e As PaintEventArgs)
        Dim penBorder As Pen = New Pen(m_colorBorder)
        Dim oBackColor As Brush = New SolidBrush(Me.Parent.BackColor)
        Dim oProgressBarBackColor As Brush = New SolidBrush(Me.BackColor)
        Try
            ' Paint parent control back color
            e.Graphics.FillRectangle(oBackColor, Me.ClientRectangle)

            ' Example: for the frame (0, 41, 200, 19) the top line runs from x 4 to 195 at y 41
            ' and the right line sits at x 199 from y 45 to 55.
            Dim rectFrame As Rectangle = GetBarRectangle()

            ' Draw top border
            e.Graphics.DrawLine(penBorder, rectFrame.Left + 4, rectFrame.Top, rectFrame.Left + rectFrame.Width - 5, rectFrame.Top)

            ' Draw left border
            e.Graphics.DrawLine(penBorder, rectFrame.Left, rectFrame.Top + 4, rectFrame.Left, rectFrame.Top + rectFrame.Height - 5)

            ' Draw bottom border
            e.Graphics.DrawLine(penBorder, rectFrame.Left + 4, rectFrame.Top + rectFrame.Height - 1, rectFrame.Left + rectFrame.Width - 5, rectFrame.Top + rectFrame.Height - 1)

            ' Draw right border
            e.Graphics.DrawLine(penBorder, rectFrame.Left + rectFrame.Width - 1, rectFrame.Top + 4, rectFrame.Left + rectFrame.Width - 1, rectFrame.Top + rectFrame.Height - 5)

            ' Draw four rounded corners
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' Arc boxes are 8 by 8, a 4-pixel radius matching the 4-pixel gaps left by the lines;
            ' the right and bottom boxes start at Width - 9 and Height - 9 so they end on the last
            ' column and row.
            e.Graphics.DrawArc(penBorder, rectFrame.Left, rectFrame.Top, 8, 8, 180, 90)
            e.Graphics.DrawArc(penBorder, rectFrame.Left + rectFrame.Width - 9, rectFrame.Top, 8, 8, 270, 90)
            e.Graphics.DrawArc(penBorder, rectFrame.Left, rectFrame.Top + rectFrame.Height - 9, 8, 8, 90, 90)
            e.Graphics.DrawArc(penBorder, rectFrame.Left + rectFrame.Width - 9, rectFrame.Top + rectFrame.Height - 9, 8, 8, 0, 90)

            ' Turn AntiAlias off as FillRectangle does not fill right and bottom line
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None

            ' Fill progress bar background
            e.Graphics.FillRectangle(oProgressBarBackColor, New Rectangle(rectFrame.Left + 4, rectFrame.Top + 4, rectFrame.Width - 8, rectFrame.Height - 8))

            ' Fill left, right, top and bottom borders
            e.Graphics.FillRectangle(oProgressBarBackColor, New Rectangle(rectFrame.Left, rectFrame.Top + 4, 4, rectFrame.Height - 8))
            e.Graphics.FillRectangle(oProgressBarBackColor, New Rectangle(rectFrame.Left + rectFrame.Width - 5, rectFrame.Top + 4, 4, rectFrame.Height - 8))
            e.Graphics.FillRectangle(oProgressBarBackColor, New Rectangle(rectFrame.Left + 4, rectFrame.Top, rectFrame.Width - 8, 4))
            e.Graphics.FillRectangle(oProgressBarBackColor, New Rectangle(rectFrame.Left + 4, rectFrame.Top + rectFrame.Height - 5, rectFrame.Width - 8, 4))

            ' Fill four rounded corners
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' The pies reuse the arcs' boxes and angles, filling the quarter circle inside each
            ' rounded corner.
            e.Graphics.FillPie(oProgressBarBackColor, rectFrame.Left, rectFrame.Top, 8, 8, 180, 90)
            e.Graphics.FillPie(oProgressBarBackColor, rectFrame.Left + rectFrame.Width - 9, rectFrame.Top, 8, 8, 270, 90)
            e.Graphics.FillPie(oProgressBarBackColor, rectFrame.Left, rectFrame.Top + rectFrame.Height - 9, 8, 8, 90, 90)
            e.Graphics.FillPie(oProgressBarBackColor, rectFrame.Left + rectFrame.Width - 9, rectFrame.Top + rectFrame.Height - 9, 8, 8, 0, 90)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            penBorder.Dispose()
            oBackColor.Dispose()
            oProgressBarBackColor.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Computes per-channel colour increments, then delegates by orientation. With one step or none
    ''' the increments stay 0 and any drawn step uses FirstStepColor; with zero steps the helpers'
    ''' loops run no iterations. Example: first G 100, last G 40 and 5 steps give -15, so steps 1 to
    ''' 5 get G 100, 85, 70, 55 and 40.
    ''' </summary>
    Private Sub DrawLitSteps(ByVal e As PaintEventArgs)
        Dim rectBar As Rectangle
        Dim fRedIncrement, fGreenIncrement, fBlueIncrement As Single
        Try
            rectBar = GetBarRectangle()
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None

            ' Calculate steps for color change
            If m_iSteps > 1 Then
                ' Each byte is widened to Single before subtracting so the difference can be
                ' negative and fractional increments are kept.
                fRedIncrement = CSng(CSng(m_colorLastStep.R) - CSng(m_colorFirstStep.R)) / CSng(m_iSteps - 1)
                fGreenIncrement = CSng(CSng(m_colorLastStep.G) - CSng(m_colorFirstStep.G)) / CSng(m_iSteps - 1)
                fBlueIncrement = CSng(CSng(m_colorLastStep.B) - CSng(m_colorFirstStep.B)) / CSng(m_iSteps - 1)
            End If

            ' Draw lit steps by orientation
            If Orientation = ProgressOrientation.Horizontal Then
                DrawHorizontalLitSteps(e, rectBar, fRedIncrement, fGreenIncrement, fBlueIncrement)
            Else
                DrawVerticalLitSteps(e, rectBar, fRedIncrement, fGreenIncrement, fBlueIncrement)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Places every step at a fixed position whether lit or not and fills only lit ones, so unlit
    ''' steps show the frame's background. Steps are (Width - 3) / steps - 2 wide with 2-pixel gaps
    ''' from x 2; step 0 gets rounded left corners and the last step, one pixel wider, rounded right
    ''' corners.
    ''' </summary>
    Private Sub DrawHorizontalLitSteps(ByVal e As PaintEventArgs, _
    ByVal rectBar As Rectangle, _
    ByVal fRedIncrement As Single, _
    ByVal fGreenIncrement As Single, _
    ByVal fBlueIncrement As Single)
        Dim i As Integer
        Dim fBarWidthWithoutSteps As Single
        Dim fStepHeight As Single
        Dim fLeft As Single
        Dim colorStep As Color
        Dim br, oBackBrush, c As Brush
        Dim penBorder, oBackPen As Pen
        penBorder = New Pen(m_colorBorder)
        oBackPen = New Pen(Me.Parent.BackColor)
        c = New SolidBrush(Me.Parent.BackColor)
        oBackBrush = New SolidBrush(Me.BackColor)

        Try
            ' Calculates the step sizes
            fBarWidthWithoutSteps = CSng((rectBar.Width - 3) / m_iSteps - 2)
            fStepHeight = CSng(rectBar.Height - 4)
            fLeft = CSng(2)

            ' Now draw the lit steps of progress bar
            For i = 0 To m_iSteps - 1
                If i = 0 Then
                    colorStep = m_colorFirstStep
                    ' Step 0 starts at x 2 and is drawn as a body inset 4 pixels from its left
                    ' edge, a 4-pixel strip beside it shortened by 4 at top and bottom, and two
                    ' 10-pixel quarter pies for the rounded corners.
                    If CBool(m_oArrayLit(i)) Then
                        br = New SolidBrush(colorStep)
                        e.Graphics.FillRectangle(br, rectBar.Left + fLeft + 4, rectBar.Top + 2, fBarWidthWithoutSteps - 4, fStepHeight)
                        e.Graphics.FillRectangle(br, rectBar.Left + fLeft, rectBar.Top + 6, CSng(4), fStepHeight - 8)
                        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                        e.Graphics.FillPie(br, rectBar.Left + 1, rectBar.Top + 1, 10, 10, 180, 90)
                        e.Graphics.FillPie(br, rectBar.Left + 1, rectBar.Top + rectBar.Height - 12, 10, 10, 90, 90)
                        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
                        br.Dispose()
                    End If
                Else
                    ' Variation of steps change
                    fLeft += fBarWidthWithoutSteps + 2

                    ' fLeft advances before the lit test, so later steps keep their positions
                    ' whichever earlier steps are lit. Each colour is FirstStepColor plus i
                    ' increments, so index 4 of 5 gives LastStepColor after rounding.
                    colorStep = Color.FromArgb(iGetTruncateByteValue(m_colorFirstStep.R + fRedIncrement * i), _
                    iGetTruncateByteValue(m_colorFirstStep.G + fGreenIncrement * i), _
                    iGetTruncateByteValue(m_colorFirstStep.B + fBlueIncrement * i))
                    If CBool(m_oArrayLit(i)) Then
                        br = New SolidBrush(colorStep)
                        If i < m_iSteps - 1 Then
                            e.Graphics.FillRectangle(br, rectBar.Left + fLeft, rectBar.Top + 2, fBarWidthWithoutSteps, fStepHeight)
                        Else
                            ' Widening by 1 moves the last step's right edge from 197 to 198 in
                            ' the example above; as this is the final iteration no other step is
                            ' affected.
                            fBarWidthWithoutSteps += 1
                            ' Drawing the last cubito
                            e.Graphics.FillRectangle(br, rectBar.Left + fLeft, rectBar.Top + 2, fBarWidthWithoutSteps - 4, fStepHeight)
                            e.Graphics.FillRectangle(br, rectBar.Left + fLeft + fBarWidthWithoutSteps - 4, rectBar.Top + 6, CSng(4), fStepHeight - 8)


                            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                            ' In the example these right-corner pies span x 187 to 197, ending one
                            ' pixel before the step's right edge.
                            e.Graphics.FillPie(br, rectBar.Left + fLeft + fBarWidthWithoutSteps - 11, rectBar.Top + 1, 10, 10, 270, 90)
                            e.Graphics.FillPie(br, rectBar.Left + fLeft + fBarWidthWithoutSteps - 11, rectBar.Top + rectBar.Height - 12, 10, 10, 0, 90)

                            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
                            ' Rows Top + 1 and Top + Height - 2 are reached by the pies but not by
                            ' the step body, which covers Top + 2 to Top + Height - 3, so they are
                            ' repainted in the parent's colour.
                            e.Graphics.DrawLine(oBackPen, rectBar.Left + fLeft, rectBar.Top + 1, rectBar.Left + fLeft + fBarWidthWithoutSteps - 3, rectBar.Top + 1)
                            e.Graphics.DrawLine(oBackPen, rectBar.Left + fLeft, rectBar.Top + rectBar.Height - 2, rectBar.Left + fLeft + fBarWidthWithoutSteps - 3, rectBar.Top + rectBar.Height - 2)
                        End If
                        br.Dispose()
                    End If
                End If
            Next

            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oBackBrush.Dispose()
            c.Dispose()
            oBackPen.Dispose()
            penBorder.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Steps stack downward, step 1 at the top with rounded top corners and the last at the bottom
    ''' with rounded bottom corners. fTop holds the current step's bottom edge and each step spans
    ''' fTop - height to fTop; the counter is 1-based, so the lit flag and colour use i - 1.
    ''' </summary>
    Private Sub DrawVerticalLitSteps(ByVal e As PaintEventArgs, _
    ByVal rectBar As Rectangle, _
    ByVal fRedIncrement As Single, _
    ByVal fGreenIncrement As Single, _
    ByVal fBlueIncrement As Single)
        Dim i As Integer
        Dim fBarHeightWithoutSteps As Single
        Dim fStepWidth As Single
        Dim fTop As Single
        Dim colorStep As Color
        Dim br As Brush
        Dim c As Brush
        Dim oBackBrush As Brush
        Dim penBorder As Pen
        Dim oBackPen As Pen
        penBorder = New Pen(m_colorBorder)
        oBackPen = New Pen(Me.Parent.BackColor)
        c = New SolidBrush(Me.Parent.BackColor)
        oBackBrush = New SolidBrush(Me.BackColor)

        Try

            ' Calculates the step sizes
            fBarHeightWithoutSteps = CSng((rectBar.Height - 3) / m_iSteps - 2)
            fStepWidth = CSng(rectBar.Width - 4)
            ' Example: a 200-pixel-high bar with 5 steps gives height 37.4 and width 15; step 1
            ' spans y 2 to 39.4, then steps 2 to 5, each 36.4 high, end at 77.8, 116.2, 154.6 and
            ' 193.0.
            fTop = fBarHeightWithoutSteps + 2

            ' Now draw the lit steps of progress bar
            colorStep = m_colorFirstStep

            For i = 1 To m_iSteps
                ' Variation of steps change
                If i > 1 Then
                    ' Step 1 keeps FirstStepColor; step i adds i - 1 increments, so the last step
                    ' gets LastStepColor.
                    colorStep = Color.FromArgb(iGetTruncateByteValue(m_colorFirstStep.R + fRedIncrement * (i - 1)), iGetTruncateByteValue(m_colorFirstStep.G + fGreenIncrement * (i - 1)), iGetTruncateByteValue(m_colorFirstStep.B + fBlueIncrement * (i - 1)))
                End If

                ' Unlit steps draw nothing and show the frame's background; fTop still advances
                ' below so later positions do not change.
                If CBool(m_oArrayLit(i - 1)) Then
                    If i = 1 Then
                        ' Draw first cubito
                        br = New SolidBrush(colorStep)
                        ' The body starts 4 pixels below the step's top, and a 4-pixel strip inset
                        ' 6 from the bar's left fills the gap between the two top pies at x 1 and
                        ' Width - 12.
                        e.Graphics.FillRectangle(br, rectBar.Left + 2, rectBar.Top + fTop - fBarHeightWithoutSteps + 4, fStepWidth, fBarHeightWithoutSteps - 4)
                        e.Graphics.FillRectangle(br, rectBar.Left + 6, rectBar.Top + fTop - fBarHeightWithoutSteps, fStepWidth - 8, 4)
                        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                        e.Graphics.FillPie(br, rectBar.Left + 1, rectBar.Top + fTop - fBarHeightWithoutSteps, 10, 10, 180, 90)
                        e.Graphics.FillPie(br, rectBar.Left + rectBar.Width - 12, rectBar.Top + fTop - fBarHeightWithoutSteps, 10, 10, 270, 90)
                        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
                        ' The lines at x 1 and Width - 2, from the step's bottom to 3 pixels below
                        ' its top, repaint in the parent's colour the columns the pies reach
                        ' beside the body, which covers x 2 to Width - 3.
                        e.Graphics.DrawLine(oBackPen, rectBar.Left + 1, rectBar.Top + fTop, rectBar.Left + 1, rectBar.Top + fTop - fBarHeightWithoutSteps + 3)
                        e.Graphics.DrawLine(oBackPen, rectBar.Left + rectBar.Width - 2, rectBar.Top + fTop, rectBar.Left + rectBar.Width - 2, rectBar.Top + fTop - fBarHeightWithoutSteps + 3)
                        br.Dispose()
                    Else
                        br = New SolidBrush(colorStep)
                        ' One cubito
                        If i < m_iSteps Then
                            e.Graphics.FillRectangle(br, rectBar.Left + 2, rectBar.Top + fTop - fBarHeightWithoutSteps, fStepWidth, fBarHeightWithoutSteps)
                        Else
                            ' The last step's body is 4 pixels shorter, with a narrower strip and
                            ' two bottom pies ending exactly at fTop, mirroring the first step.
                            e.Graphics.FillRectangle(br, rectBar.Left + 2, rectBar.Top + fTop - fBarHeightWithoutSteps, fStepWidth, fBarHeightWithoutSteps - 4)
                            e.Graphics.FillRectangle(br, rectBar.Left + 6, rectBar.Top + fTop - 4, fStepWidth - 8, 4)
                            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                            e.Graphics.FillPie(br, rectBar.Left + 1, rectBar.Top + fTop - 10, 10, 10, 90, 90)
                            e.Graphics.FillPie(br, rectBar.Left + rectBar.Width - 12, rectBar.Top + fTop - 10, 10, 10, 0, 90)
                            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
                        End If
                        br.Dispose()
                    End If
                End If
                ' From here the following steps are one pixel shorter than the first,
                ' as in DrawVerticalSteps, whether or not the first step was lit.
                If i = 1 Then
                    fBarHeightWithoutSteps -= 1
                End If
                fTop += fBarHeightWithoutSteps + 2
            Next

            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oBackBrush.Dispose()
            c.Dispose()
            oBackPen.Dispose()
            penBorder.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Sequential counterpart of DrawLitSteps with the same increment maths, but it draws nothing
    ''' when the step count is 0 or negative, so the helpers' division by the step count never sees
    ''' zero from here.
    ''' </summary>
    Private Sub DrawSteps(ByVal e As PaintEventArgs)
        Dim rectBar As Rectangle
        Dim fRedIncrement, fGreenIncrement, fBlueIncrement As Single
        Try
            rectBar = GetBarRectangle()
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None

            ' Draw progress bar steps
            If m_iSteps > 0 Then
                ' Calculate steps for color change
                If m_iSteps > 1 Then
                    fRedIncrement = (CSng(m_colorLastStep.R) - CSng(m_colorFirstStep.R)) / CSng(m_iSteps - 1)
                    fGreenIncrement = (CSng(m_colorLastStep.G) - CSng(m_colorFirstStep.G)) / CSng(m_iSteps - 1)
                    fBlueIncrement = (CSng(m_colorLastStep.B) - CSng(m_colorFirstStep.B)) / CSng(m_iSteps - 1)
                End If

                ' Draw horizontal or vertical steps
                If Orientation = ProgressOrientation.Horizontal Then
                    DrawHorizontalSteps(e, rectBar, fRedIncrement, fGreenIncrement, fBlueIncrement)
                Else
                    DrawVerticalSteps(e, rectBar, fRedIncrement, fGreenIncrement, fBlueIncrement)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fills steps 1 to Math.Min(CurrentStep, steps) with the same geometry as
    ''' DrawHorizontalLitSteps, so switching modes moves no step, and draws nothing when CurrentStep
    ''' is 0 or less. Example: CurrentStep 3 of 5 fills three steps with only the left end rounded;
    ''' the rounded right end appears once CurrentStep reaches the count.
    ''' </summary>
    Private Sub DrawHorizontalSteps(ByVal e As PaintEventArgs, _
   ByVal rectBar As Rectangle, _
   ByVal fRedIncrement As Single, _
   ByVal fGreenIncrement As Single, _
   ByVal fBlueIncrement As Single)
        Dim i As Integer
        Dim fBarWidthWithoutSteps As Single
        Dim fStepHeight As Single
        Dim fLeft As Single
        Dim bBrush As Brush
        Dim colorStep As Color
        Dim br As Brush
        Dim c As Brush
        Dim penBorder As Pen
        Dim oBackPen As Pen
        penBorder = New Pen(m_colorBorder)
        oBackPen = New Pen(Me.Parent.BackColor)
        c = New SolidBrush(Me.Parent.BackColor)
        bBrush = New SolidBrush(Me.BackColor)


        Try
            ' Calculates the step sizes
            fBarWidthWithoutSteps = CSng((rectBar.Width - 3) / m_iSteps - 2)
            fStepHeight = CSng(rectBar.Height - 4)
            fLeft = CSng(2)

            ' Now draw the steps up to the current one
            If m_iCurrentStep > 0 Then
                ' Draw first cubito
                colorStep = m_colorFirstStep
                ' Step 1 is drawn before the loop in FirstStepColor; with a single step the loop
                ' from 2 runs no iterations, so that step keeps only its left rounding.
                br = New SolidBrush(colorStep)
                e.Graphics.FillRectangle(br, rectBar.Left + fLeft + 4, rectBar.Top + 2, fBarWidthWithoutSteps - 4, fStepHeight)
                e.Graphics.FillRectangle(br, rectBar.Left + fLeft, rectBar.Top + 6, CSng(4), fStepHeight - 8)

                e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                e.Graphics.FillPie(br, rectBar.Left + 1, rectBar.Top + 1, 10, 10, 180, 90)
                e.Graphics.FillPie(br, rectBar.Left + 1, rectBar.Top + rectBar.Height - 12, 10, 10, 90, 90)
                e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None

                br.Dispose()
                ' variation of steps change
                For i = 2 To Math.Min(m_iCurrentStep, m_iSteps)
                    ' Here i counts from 1, so the colour uses i - 1 increments and the rounded
                    ' last step is i = m_iSteps.
                    fLeft += fBarWidthWithoutSteps + 2

                    colorStep = Color.FromArgb(iGetTruncateByteValue(m_colorFirstStep.R + fRedIncrement * (i - 1)), _
                    iGetTruncateByteValue(m_colorFirstStep.G + fGreenIncrement * (i - 1)), _
                    iGetTruncateByteValue(m_colorFirstStep.B + fBlueIncrement * (i - 1)))

                    br = New SolidBrush(colorStep)
                    If i < m_iSteps Then
                        e.Graphics.FillRectangle(br, rectBar.Left + fLeft, rectBar.Top + 2, fBarWidthWithoutSteps, fStepHeight)
                    Else
                        ' Drawing the last cubito
                        fBarWidthWithoutSteps += 1
                        e.Graphics.FillRectangle(br, rectBar.Left + fLeft, rectBar.Top + 2, fBarWidthWithoutSteps - 4, fStepHeight)
                        e.Graphics.FillRectangle(br, rectBar.Left + fLeft + fBarWidthWithoutSteps - 4, rectBar.Top + 6, CSng(4), fStepHeight - 8)
                        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                        e.Graphics.FillPie(br, rectBar.Left + fLeft + fBarWidthWithoutSteps - 11, rectBar.Top + 1, 10, 10, 270, 90)
                        e.Graphics.FillPie(br, rectBar.Left + fLeft + fBarWidthWithoutSteps - 11, rectBar.Top + rectBar.Height - 12, 10, 10, 0, 90)

                        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
                        ' Draw top and bottom lines with parent back color
                        e.Graphics.DrawLine(oBackPen, rectBar.Left + fLeft, rectBar.Top + 1, rectBar.Left + fLeft + fBarWidthWithoutSteps - 3, rectBar.Top + 1)
                        e.Graphics.DrawLine(oBackPen, rectBar.Left + fLeft, rectBar.Top + rectBar.Height - 2, rectBar.Left + fLeft + fBarWidthWithoutSteps - 3, rectBar.Top + rectBar.Height - 2)
                    End If
                    br.Dispose()
                Next
            End If

            ' Restore smoothing mode
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            bBrush.Dispose()
            c.Dispose()
            oBackPen.Dispose()
            penBorder.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Fills steps 1 to Math.Min(CurrentStep, steps) from the top down with the geometry of
    ''' DrawVerticalLitSteps: rounded top corners on step 1, and rounded bottom corners on the last
    ''' step only once CurrentStep reaches the count.
    ''' </summary>
    Private Sub DrawVerticalSteps(ByVal e As PaintEventArgs, _
    ByVal rectBar As Rectangle, _
    ByVal fRedIncrement As Single, _
    ByVal fGreenIncrement As Single, _
    ByVal fBlueIncrement As Single)
        Dim i As Integer
        Dim fBarHeightWithoutSteps As Single
        Dim fStepWidth As Single
        Dim fTop As Single
        Dim bBrush As Brush
        Dim colorStep As Color
        Dim br As Brush
        Dim c As Brush
        Dim penBorder As Pen
        Dim oBackPen As Pen
        penBorder = New Pen(m_colorBorder)
        oBackPen = New Pen(Me.Parent.BackColor)
        c = New SolidBrush(Me.Parent.BackColor)
        bBrush = New SolidBrush(Me.BackColor)

        Try
            ' Calculates the step sizes
            fBarHeightWithoutSteps = CSng((rectBar.Height - 3) / m_iSteps - 2)
            fStepWidth = CSng(rectBar.Width - 4)
            fTop = fBarHeightWithoutSteps + 2

            ' Now draw the steps up to the current one
            If m_iCurrentStep > 0 Then
                ' Draw first cubito
                colorStep = m_colorFirstStep
                br = New SolidBrush(colorStep)
                e.Graphics.FillRectangle(br, rectBar.Left + 2, rectBar.Top + fTop - fBarHeightWithoutSteps + 4, fStepWidth, fBarHeightWithoutSteps - 4)
                e.Graphics.FillRectangle(br, rectBar.Left + 6, rectBar.Top + fTop - fBarHeightWithoutSteps, fStepWidth - 8, 4)

                e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                e.Graphics.FillPie(br, rectBar.Left + 1, rectBar.Top + fTop - fBarHeightWithoutSteps, 10, 10, 180, 90)
                e.Graphics.FillPie(br, rectBar.Left + rectBar.Width - 12, rectBar.Top + fTop - fBarHeightWithoutSteps, 10, 10, 270, 90)

                e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None

                e.Graphics.DrawLine(oBackPen, rectBar.Left + 1, rectBar.Top + fTop, rectBar.Left + 1, rectBar.Top + fTop - fBarHeightWithoutSteps + 3)
                e.Graphics.DrawLine(oBackPen, rectBar.Left + rectBar.Width - 2, rectBar.Top + fTop, rectBar.Left + rectBar.Width - 2, rectBar.Top + fTop - fBarHeightWithoutSteps + 3)

                br.Dispose()

                ' The reduction runs once, after step 1, so every later step is one pixel shorter
                ' and fTop advances by the reduced height plus the 2-pixel gap.
                fBarHeightWithoutSteps -= 1

                ' variation of steps change
                For i = 2 To Math.Min(m_iCurrentStep, m_iSteps)
                    fTop += fBarHeightWithoutSteps + 2

                    colorStep = Color.FromArgb(iGetTruncateByteValue(m_colorFirstStep.R + fRedIncrement * (i - 1)), _
                    iGetTruncateByteValue(m_colorFirstStep.G + fGreenIncrement * (i - 1)), _
                    iGetTruncateByteValue(m_colorFirstStep.B + fBlueIncrement * (i - 1)))
                    br = New SolidBrush(colorStep)
                    ' Only the step equal to the step count gets the rounded foot, so a
                    ' CurrentStep below the count ends in a square edge.
                    If i < m_iSteps Then
                        e.Graphics.FillRectangle(br, rectBar.Left + 2, rectBar.Top + fTop - fBarHeightWithoutSteps, fStepWidth, fBarHeightWithoutSteps)
                    Else
                        e.Graphics.FillRectangle(br, rectBar.Left + 2, rectBar.Top + fTop - fBarHeightWithoutSteps, fStepWidth, fBarHeightWithoutSteps - 4)
                        e.Graphics.FillRectangle(br, rectBar.Left + 6, rectBar.Top + fTop - 4, fStepWidth - 8, 4)

                        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                        e.Graphics.FillPie(br, rectBar.Left + 1, rectBar.Top + fTop - 10, 10, 10, 90, 90)
                        e.Graphics.FillPie(br, rectBar.Left + rectBar.Width - 12, rectBar.Top + fTop - 10, 10, 10, 0, 90)

                        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None
                    End If
                    br.Dispose()
                Next
            End If

            ' Restore smoothing mode
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.None

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            bBrush.Dispose()
            c.Dispose()
            oBackPen.Dispose()
            penBorder.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Labels each step in ForeColor, using a bold copy of Font for the current step in Sequential
    ''' mode, where CurrentStep 3 bolds index 2 and CurrentStep 0 bolds none, or for flagged steps
    ''' in Random mode. Step pitch comes from the fill helpers' formula. In the horizontal branch
    ''' fStepHeight holds the step width along the bar, fStepTop the running x position, and
    ''' fStepTextWidth the y of the text row.
    ''' </summary>
    Private Sub DrawText(ByVal e As PaintEventArgs)
        Dim fStepWidth As Single
        Dim fStepTop As Single
        Dim fStepHeight As Single
        Dim fStepTextWidth As Single
        Dim fStepLitsWidth As Single
        Dim fFontHeight As Single
        Dim i As Integer
        Dim rectBar As Rectangle
        Dim rectClientArea As Rectangle
        Dim br As New SolidBrush(Me.ForeColor)
        Dim fontBold As Font
        Dim rectF As RectangleF
        Try
            fontBold = New Font(Me.Font, FontStyle.Bold)
            ' Display the text of the steps
            rectBar = GetBarRectangle()
            rectClientArea = Me.ClientRectangle
            ' Line height measured on a sample with both a tall letter and a descender, used to
            ' place the text row or centre each label.
            fFontHeight = e.Graphics.MeasureString("lg", Me.Font).Height
            ' Draw text under horizontal bar
            If m_iOrientation = ProgressOrientation.Horizontal Then
                ' Example: width 200 and 5 steps give 37.4 per step, so a 20-pixel-wide label on
                ' the first step starts at 2 + (37.4 - 20) / 2 = 10.7, centred over that step.
                fStepHeight = CSng((rectBar.Width - 3) / m_iSteps - 2)
                fStepWidth = CSng(rectBar.Height - 4)
                ' The text row sits above the bar: a 60-pixel-high client and a 15-pixel font give
                ' y = 60 - 19 - 15 - 2 = 24, so the text ends 2 pixels above the bar's top at 41.
                fStepTop = CSng(2)
                ' Calculates the free space of control under progress bar
                fStepTextWidth = (CSng(rectClientArea.Height) - CSng(rectBar.Height)) - fFontHeight - CSng(2)
                ' Paint texts
                For i = 0 To m_iSteps - 1
                    ' Bold text for current step in sequential mode or marked steps in random mode
                    If (m_iWorkingMode = ProgressWorkingMode.Sequential AndAlso i = m_iCurrentStep - 1) OrElse _
                    (m_iWorkingMode = ProgressWorkingMode.Random AndAlso m_oArrayBoldText(i) = True) Then
                        ' Calculates text width of each step
                        fStepLitsWidth = e.Graphics.MeasureString(CStr(m_oArrayText(i)), fontBold).Width
                        ' Draw step text centered horizontally under the step
                        e.Graphics.DrawString(CStr(m_oArrayText(i)), fontBold, br, fStepTop + (fStepHeight - fStepLitsWidth) / CSng(2), fStepTextWidth)
                    Else
                        ' Calculates text width of each step
                        fStepLitsWidth = e.Graphics.MeasureString(CStr(m_oArrayText(i)), Me.Font).Width
                        ' Draw step text centered horizontally under the step
                        e.Graphics.DrawString(CStr(m_oArrayText(i)), Me.Font, br, fStepTop + (fStepHeight - fStepLitsWidth) / CSng(2), fStepTextWidth)
                    End If
                    ' Set left of next cubito
                    fStepTop += fStepHeight + CSng(2)
                Next
            Else
                ' Draw text beside vertical bar
                ' Calculates the step sizes
                fStepWidth = CSng((rectBar.Height - 3) / m_iSteps - 2)
                fStepHeight = CSng(rectBar.Width - 4)
                ' fStepTop starts at the bottom of step 1, as fTop does in the vertical fill
                ' helpers; the y formula subtracts the font height and half the leftover space to
                ' centre the label. Example: step 1 ending at 39.4, 37.4 high, with a 15-pixel
                ' font gives 39.4 - 15 - 11.2 = 13.2, text spanning 13.2 to 28.2 around the step's
                ' centre 20.7.
                fStepTop = fStepWidth + CSng(2)

                ' Paint texts
                For i = 0 To m_iSteps - 1
                    ' Bold text for current step in sequential mode or marked steps in random mode
                    If (m_iWorkingMode = ProgressWorkingMode.Sequential AndAlso i = m_iCurrentStep - 1) OrElse _
                    (m_iWorkingMode = ProgressWorkingMode.Random AndAlso m_oArrayBoldText(i) = True) Then
                        ' Labels start at x 21, 2 pixels right of the 19-pixel bar, and advance by
                        ' the uniform pitch, without the one-pixel reduction the fill helpers
                        ' apply after step 1.
                        e.Graphics.DrawString(CStr(m_oArrayText(i)), fontBold, br, CSng(rectBar.Width + 2), _
                        fStepTop - fFontHeight - (fStepWidth - fFontHeight) / CSng(2))
                    Else
                        e.Graphics.DrawString(CStr(m_oArrayText(i)), Me.Font, br, CSng(rectBar.Width + 2), _
                        fStepTop - fFontHeight - (fStepWidth - fFontHeight) / CSng(2))
                    End If
                    ' Set top of next cubito
                    fStepTop += fStepWidth + CSng(2)
                Next

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' fontBold is tested before disposal because the Font constructor at the start of the
            ' Try can fail before anything is assigned to it.
            br.Dispose()
            ' Restore values
            If fontBold IsNot Nothing Then
                fontBold.Dispose()
            End If
        End Try
    End Sub

    Protected Overrides Sub OnCreateControl()
        Try
            ' Once the control is created its BackColor is fully transparent, so the interior
            ' fills in DrawBorder that use BackColor add nothing and the parent-colour fill
            ' painted first shows through.
            Me.BackColor = Color.Transparent
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal eventargs As EventArgs)
        Try
            ' Every position in the paint helpers depends on the client size, so after the base
            ' handler runs the control repaints at once.
            MyBase.OnResize(eventargs)
            Me.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Derives both step colours from the user's progress-bar colour and never reads oStyle, which
    ''' ChangeColor passes as Nothing. The first step is that colour lightened by 50 per channel,
    ''' capped at 255, and the last step is it darkened by 50, floored at 0. Example: (100, 150,
    ''' 230) gives first (150, 200, 255) and last (50, 100, 180).
    ''' </summary>
    Public Overrides Sub ApplyStyle(ByVal oStyle As WinStyle)
        Dim R, G, B As Byte
        Dim cColorFondo As Color
        Try
            ' Lighter shade of the user's progress bar color for the first step
            cColorFondo = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorProgressBar)

            ' Adding the Integer literal to a Byte yields an Integer, so 230 + 50 = 280 does not
            ' overflow before the test picks 255.
            R = IIf(cColorFondo.R + 50 < 255, cColorFondo.R + 50, 255)
            G = IIf(cColorFondo.G + 50 < 255, cColorFondo.G + 50, 255)
            B = IIf(cColorFondo.B + 50 < 255, cColorFondo.B + 50, 255)

            BorderColor = Color.FromArgb(121, 147, 169)

            ' The step colours go straight into the fields, so unlike BorderColor above they
            ' trigger no repaint of their own.
            m_colorFirstStep = Color.FromArgb(R, G, B)

            ' Darker shade of the user's progress bar color for the last step
            cColorFondo = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorProgressBar)

            R = IIf(cColorFondo.R - 50 > 0, cColorFondo.R - 50, 0)
            G = IIf(cColorFondo.G - 50 > 0, cColorFondo.G - 50, 0)
            B = IIf(cColorFondo.B - 50 > 0, cColorFondo.B - 50, 0)

            m_colorLastStep = Color.FromArgb(R, G, B)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Overrides Sub ChangeColor()
        Try
            ' ForeColor feeds the label brush in DrawText.
            ForeColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorLabel)
            ApplyStyle(Nothing)
            ' This Refresh is what shows the new step colours, since ApplyStyle stores them
            ' without repainting.
            Me.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Each channel arrives as a Single, and VB rounds it to the nearest Integer (ties to even)
    ''' before the clamp. Callers compute each step from FirstStepColor, so rounding does not
    ''' accumulate. First R 200 and last R 150 over 4 steps give -16.67 per step and 200,
    ''' 183, 167, 150. Values out of range are clamped: -7 becomes 0 and 300
    ''' becomes 255. The Byte comes back boxed as an Object.
    ''' </summary>
    Private Function iGetTruncateByteValue(ByVal Value As Integer) As Object
        Dim bLocalValue As Byte
        Try

            ' The three tests between them cover every Integer, so exactly one assignment runs
            ' before the Return.
            If Value >= 0 And Value <= 255 Then
                ' Calculate right color. 
                bLocalValue = CByte(Value)
            End If

            If Value < 0 Then
                bLocalValue = CByte(0)
            End If
            If Value > 255 Then
                bLocalValue = CByte(255)
            End If
            Return bLocalValue
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region


End Class ' Fin de la clase
