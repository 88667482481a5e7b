' Runs a print preview form. It keeps the zoom factor, the document being previewed and a running
' count of pages. Assigning Document connects the preview control and resets page navigation.
' While the preview renders, the PrintPage handler counts pages and raises the page selector's
' upper limit. The Friend methods act on the preview control for page choice, zoom, page layout
' and printing. Each member writes unexpected exceptions to the remote log and rethrows them as
' LogSavedException.
Imports Generic.Log

Public Class FormPrintPreviewCode
    Private m_frm As FormPrintPreview
    ''' <summary>
    ''' Starts at 1 and is only doubled or halved, so it stays a power of two; exact Single
    ''' comparisons against the limits below therefore hold.
    ''' </summary>
    Private m_fZoom As Single
    ''' <summary>
    ''' Declared WithEvents so the PrintPage handler follows whichever document the Document setter
    ''' assigns.
    ''' </summary>
    Private WithEvents m_oPrintDoc As Drawing.Printing.PrintDocument
    ''' <summary>
    ''' Counts pages rendered for preview and is reset to zero whenever a new document is assigned.
    ''' </summary>
    Private m_iTotalPages As Integer
    Public Sub New(frm As FormPrintPreview)
        Try
            m_frm = frm
            m_fZoom = 1.0F
            SetResourceKeys()
        Catch exception1 As LogSavedException
            ' An exception that was already logged further down passes on unchanged, so it is not
            ' written to the remote log a second time.
            Throw exception1
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#Region "Resource management"
    Friend Sub SetResourceKeys()
        Try
            m_frm.ResourceKeyForText = "TextPrintPreview"
            m_frm.labelPage.ResourceKeyForText = "TextPage"
            m_frm.buttonPrint.ResourceKeyForText = "TextPrint"
        Catch exception1 As LogSavedException
            Throw exception1
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region
    Friend Property Document As Drawing.Printing.PrintDocument
        Get
            Try
                Return m_frm.oPrintPreview.Document
            Catch exception1 As LogSavedException
                Throw exception1
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal value As Drawing.Printing.PrintDocument)
            Try
                m_frm.oPrintPreview.Document = value
                m_oPrintDoc = value
                ' Counting restarts because the new document's pages will be rendered again by the
                ' preview.
                m_iTotalPages = 0
                If ((value Is Nothing)) Then
                    m_frm.panelButtons.Enabled = False
                    ' Minimum drops to 0 first so Value 0 is valid, and Maximum is lowered only
                    ' after Value is no longer above it.
                    m_frm.numericUpDownPage.Minimum = 0
                    m_frm.numericUpDownPage.Value = 0
                    m_frm.numericUpDownPage.Maximum = 0
                    m_frm.numericUpDownPage.Enabled = False
                Else
                    m_frm.oPrintPreview.UseAntiAlias = True
                    m_frm.oPrintPreview.SuspendLayout()
                    ' StartPage is zero-based, so 0 shows the first page of the new document.
                    m_frm.oPrintPreview.StartPage = 0
                    m_frm.oPrintPreview.ResumeLayout()

                    m_frm.panelButtons.Enabled = True
                    m_frm.numericUpDownPage.Enabled = True
                    ' The selector is one-based, so a MinimumPage of 0 gives 1. Maximum is left
                    ' for the PrintPage handler to raise as pages render.
                    m_frm.numericUpDownPage.Minimum = value.PrinterSettings.MinimumPage + 1
                    m_frm.numericUpDownPage.Value = m_frm.numericUpDownPage.Minimum
                End If
            Catch exception1 As LogSavedException
                Throw exception1
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Friend Sub numericUpDownPage_ValueChanged()
        Try
            ' Converts the one-based selector back to the zero-based StartPage, so selector value
            ' 3 shows page index 2.
            m_frm.oPrintPreview.StartPage = CInt(m_frm.numericUpDownPage.Value - 1)
        Catch exception1 As LogSavedException
            Throw exception1
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub buttonPrint_Click()
        Try
            ' Prints through the document's own print controller, so the PrintPage handler sees
            ' IsPreview as false and leaves the page count alone.
            m_frm.oPrintPreview.Document.Print()
        Catch exception1 As LogSavedException
            Throw exception1
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub buttonZoomIn_Click()
        Try
            ' Starting from 1, three clicks reach 2, 4 and then 8, and at 8 zoom-in is disabled.
            ' Any click also re-enables zoom-out.
            m_fZoom *= 2
            If ((m_fZoom = 8.0F)) Then
                m_frm.m_WXPMenuItemZoomIn.Enabled = False
            End If
            m_frm.m_WXPMenuItemZoomOut.Enabled = True
            m_frm.oPrintPreview.Zoom = m_fZoom
        Catch exception1 As LogSavedException
            Throw exception1
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub buttonZoomOut_Click()
        Try
            ' Starting from 1, three clicks reach 0.5, 0.25 and then 0.125, and at 0.125 zoom-out
            ' is disabled. Any click also re-enables zoom-in.
            m_fZoom /= 2
            If ((m_fZoom = 0.125F)) Then
                m_frm.m_WXPMenuItemZoomOut.Enabled = False
            End If
            m_frm.m_WXPMenuItemZoomIn.Enabled = True
            m_frm.oPrintPreview.Zoom = m_fZoom
        Catch exception1 As LogSavedException
            Throw exception1
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub buttonOnePage_Click()
        Try
            ' The preview lays pages out in a grid of Rows by Columns. The two handlers below use
            ' 1 by 2 and 2 by 2.
            m_frm.oPrintPreview.Rows = 1
            m_frm.oPrintPreview.Columns = 1
        Catch exception1 As LogSavedException
            Throw exception1
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub buttonTwoPages_Click()
        Try
            m_frm.oPrintPreview.Rows = 1
            m_frm.oPrintPreview.Columns = 2
        Catch exception1 As LogSavedException
            Throw exception1
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub buttonFourPages_Click()
        Try
            m_frm.oPrintPreview.Rows = 2
            m_frm.oPrintPreview.Columns = 2
        Catch exception1 As LogSavedException
            Throw exception1
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub m_oPrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) _
            Handles m_oPrintDoc.PrintPage
        Try
            ' PrintPage fires both while the preview renders and while printing for real, and only
            ' preview pages are counted. A three-page document raises Maximum to 1, 2 and then 3.
            If ((m_oPrintDoc.PrintController.IsPreview)) Then
                m_iTotalPages += 1
                m_frm.numericUpDownPage.Maximum = CDec(m_iTotalPages)
            End If
        Catch exception1 As LogSavedException
            Throw exception1
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
