' Prints the contents of a WinRichTextBox across as many pages as needed. Each OnPrintPage call
' renders from the saved character position onward and keeps where the page ended, and OnEndPrint
' resets that position so the next print job starts from the beginning.
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client

Public Class RTFPrintDocument
    Inherits System.Drawing.Printing.PrintDocument

    Dim m_richTextBox As WinRichTextBox
    ''' <summary>
    ''' Index of the first character not yet printed; it carries over between page callbacks.
    ''' </summary>
    Dim m_firstChar As Integer

    Public Sub New()
        Try
            m_richTextBox = New WinRichTextBox
            m_firstChar = 0
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The box is stored in a WinRichTextBox field, so a plain RichTextBox that is not a
    ''' WinRichTextBox fails the conversion, and that error is logged.
    ''' </summary>
    Public Sub New(ByVal richTextBox As System.Windows.Forms.RichTextBox)
        Try
            m_richTextBox = richTextBox
            m_firstChar = 0
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex, richTextBox.Name)
            Throw New LogSavedException
        End Try
    End Sub

    Public Property RichTextBoxControl() As System.Windows.Forms.RichTextBox
        Get
            Return m_richTextBox
        End Get
        Set(ByVal Value As System.Windows.Forms.RichTextBox)
            Try
                m_richTextBox = Value
                m_richTextBox.Refresh()
            Catch ex As LogSavedException
                Throw ex
            Catch ex As System.Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Protected Overrides Sub OnPrintPage(ByVal ev As System.Drawing.Printing.PrintPageEventArgs)
        ' The base call runs first, so PrintPage handlers see the page before the text is drawn.
        MyBase.OnPrintPage(ev)

        Try
            ' FormatRange returns the first character that did not fit: for 5000 characters where
            ' the first page holds 1800, it returns 1800 and another page follows, and once it
            ' returns 5000 printing stops.
            m_firstChar = m_richTextBox.FormatRange(False, ev, m_firstChar, m_richTextBox.TextLength)
            If m_firstChar < m_richTextBox.TextLength Then
                ev.HasMorePages = True
            Else
                ev.HasMorePages = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Protected Overrides Sub OnEndPrint(ByVal ev As System.Drawing.Printing.PrintEventArgs)
        MyBase.OnEndPrint(ev)

        Try
            ' Resetting here lets the same document be printed again from the first character.
            m_firstChar = 0
            m_richTextBox.FormatRangeDone()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

End Class
