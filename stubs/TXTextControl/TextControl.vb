' Stand-in for TX Text Control's TextControl, Image, Tables and Images, built on the Windows Forms RichTextBox.
Imports System.Drawing
Imports System.Windows.Forms

Namespace TXTextControl

    Public Enum StringStreamType
        RichTextFormat = 0
        PlainText = 1
    End Enum

    Public Enum ImageSaveMode
        IcoBMP = 0
    End Enum

    ''' <summary>An image taken from a file, to be put into the text.</summary>
    Public Class Image
        Public Property FileName() As String
        Public Property SaveMode() As ImageSaveMode
    End Class

    ''' <summary>A rich text editor that loads and saves its document as RTF (or plain text).</summary>
    Public Class TextControl
        Inherits RichTextBox

        Public Sub New()
            Tables = New TableCollection(Me)
            Images = New ImageCollection(Me)
        End Sub

        Public ReadOnly Property Tables() As TableCollection
        Public ReadOnly Property Images() As ImageCollection

        Public Overloads Sub Load(ByVal sText As String, ByVal iType As StringStreamType)
            If iType = StringStreamType.RichTextFormat Then Rtf = sText Else Text = sText
        End Sub

        Public Overloads Sub Save(ByRef sText As String, ByVal iType As StringStreamType)
            sText = If(iType = StringStreamType.RichTextFormat, Rtf, Text)
        End Sub

        ''' <summary>Tables of the text, each known by the id it was added with.</summary>
        Public Class TableCollection
            Private ReadOnly m_oOwner As TextControl
            Private ReadOnly m_oTables As New Dictionary(Of Integer, Integer())

            Friend Sub New(ByVal oOwner As TextControl)
                m_oOwner = oOwner
            End Sub

            ''' <summary>Puts an empty table of the given rows and columns at the caret.</summary>
            Public Function Add(ByVal iRows As Integer, ByVal iColumns As Integer, ByVal iId As Integer) As Boolean
                Dim oRtf As New System.Text.StringBuilder("{\rtf1 ")
                For iRow As Integer = 1 To iRows
                    oRtf.Append("\trowd")
                    For iColumn As Integer = 1 To iColumns
                        oRtf.Append("\cellx").Append(iColumn * 2000)
                    Next
                    For iColumn As Integer = 1 To iColumns
                        oRtf.Append("\intbl\cell")
                    Next
                    oRtf.Append("\row")
                Next
                oRtf.Append("}")
                Dim iStart As Integer = m_oOwner.SelectionStart
                Dim iLength As Integer = m_oOwner.TextLength
                m_oOwner.SelectedRtf = oRtf.ToString()
                m_oTables(iId) = New Integer() {iStart, m_oOwner.TextLength - iLength}
                m_oOwner.Select(iStart, 0)
                Return True
            End Function

            ''' <summary>Takes the table with this id out of the text.</summary>
            Public Function Remove(ByVal iId As Integer) As Boolean
                Dim aTable As Integer() = Nothing
                If Not m_oTables.TryGetValue(iId, aTable) Then Return False
                m_oOwner.Select(aTable(0), aTable(1))
                m_oOwner.SelectedText = ""
                m_oTables.Remove(iId)
                Return True
            End Function
        End Class

        ''' <summary>Images of the text.</summary>
        Public Class ImageCollection
            Private ReadOnly m_oOwner As TextControl

            Friend Sub New(ByVal oOwner As TextControl)
                m_oOwner = oOwner
            End Sub

            ''' <summary>Puts the image's picture into the text at the given character position.</summary>
            Public Function Add(ByVal oImage As Image, ByVal iTextPosition As Integer) As Boolean
                Dim sHex As String
                Dim oSize As Size
                Using oBitmap As New Bitmap(oImage.FileName), oStream As New IO.MemoryStream
                    oBitmap.Save(oStream, Imaging.ImageFormat.Png)
                    sHex = BitConverter.ToString(oStream.ToArray()).Replace("-", "")
                    oSize = oBitmap.Size
                End Using
                m_oOwner.Select(Math.Min(iTextPosition, m_oOwner.TextLength), 0)
                m_oOwner.SelectedRtf = "{\rtf1 {\pict\pngblip\picw" & oSize.Width & "\pich" & oSize.Height & " " & sHex & "}}"
                Return True
            End Function
        End Class

    End Class

End Namespace
