''' <summary>
''' Rich text box of the forms: View mode makes it read-only, the edition mode sets its back
''' colour as for WinTextBox, and FormatRange lays its text out page by page for printing.
''' </summary>
Public Class WinRichTextBox
    Inherits RichTextBox
    Implements IToolTipable
    Implements IMultiModeDisplayable

    Private m_sKeyForTooltip As String
    Private m_iEditionMode As EditionModes

    Public Property ResourceKeyForTooltip() As String Implements IToolTipable.ResourceKeyForTooltip
        Get
            Return m_sKeyForTooltip
        End Get
        Set(ByVal sKey As String)
            m_sKeyForTooltip = sKey
        End Set
    End Property

    Public Property CurrentEditionMode() As EditionModes
        Get
            Return m_iEditionMode
        End Get
        Set(ByVal Value As EditionModes)
            Try
                Select Case Value
                    Case EditionModes.Mandatory
                        BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxMandatory)
                    Case EditionModes.NotMandatory
                        BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorTextboxNotMandatory)
                End Select
                m_iEditionMode = Value
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex, Value)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements IMultiModeDisplayable.ChangeDisplayMode
        [ReadOnly] = (iMode = DisplayModes.View)
    End Sub

    ''' <summary>
    ''' Draws (or with bMeasureOnly only measures) the characters from iCharFrom on the page's
    ''' margin bounds and returns the index of the first character that did not fit.
    ''' </summary>
    Public Function FormatRange(ByVal bMeasureOnly As Boolean, ByVal ev As System.Drawing.Printing.PrintPageEventArgs, _
                                ByVal iCharFrom As Integer, ByVal iCharTo As Integer) As Integer
        Dim sText As String = Text.Substring(iCharFrom, iCharTo - iCharFrom)
        If sText.Length = 0 Then Return iCharTo
        Dim oBounds As RectangleF = ev.MarginBounds
        Dim oFormat As New StringFormat(StringFormatFlags.LineLimit)
        Dim iFitted As Integer
        Dim iLines As Integer
        ev.Graphics.MeasureString(sText, Font, oBounds.Size, oFormat, iFitted, iLines)
        If Not bMeasureOnly Then
            ev.Graphics.DrawString(sText.Substring(0, iFitted), Font, New SolidBrush(ForeColor), oBounds, oFormat)
        End If
        Return iCharFrom + Math.Max(iFitted, 1)
    End Function

    ''' <summary>
    ''' Ends a print job. The text is drawn with the page's own Graphics, so nothing is left to free.
    ''' </summary>
    Public Sub FormatRangeDone()
    End Sub

End Class
