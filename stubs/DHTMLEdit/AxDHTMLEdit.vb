' Stand-in for the DHTML Editing Control (AxDHTMLEDLib.AxDHTMLEdit, DHTMLEDLib.DHTMLEDITCMDID, mshtml's document body).
' Mono has no HTML engine: the control shows and edits the HTML source; commands wrap the selection in markup.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace DHTMLEDLib

    Public Enum DHTMLEDITCMDID
        DECMD_BOLD = 5000
        DECMD_ITALIC = 5023
        DECMD_UNDERLINE = 5048
        DECMD_FONT = 5009
        DECMD_JUSTIFYLEFT = 5026
        DECMD_JUSTIFYCENTER = 5024
        DECMD_JUSTIFYRIGHT = 5025
    End Enum

End Namespace

Namespace mshtml

    ''' <summary>The document's body: its markup and its text.</summary>
    Public Class HTMLBody
        Private ReadOnly m_oEditor As AxDHTMLEDLib.AxDHTMLEdit

        Friend Sub New(ByVal oEditor As AxDHTMLEDLib.AxDHTMLEdit)
            m_oEditor = oEditor
        End Sub

        Private Shared ReadOnly BODY As New Regex("(<body[^>]*>)(.*)(</body>)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        Public Property innerHTML() As String
            Get
                Dim oMatch As Match = BODY.Match(m_oEditor.DocumentHTML)
                ' With no body tag, the whole document stands in as the body.
                Return If(oMatch.Success, oMatch.Groups(2).Value, m_oEditor.DocumentHTML)
            End Get
            Set(ByVal sValue As String)
                Dim sDocument As String = m_oEditor.DocumentHTML
                If BODY.IsMatch(sDocument) Then
                    m_oEditor.DocumentHTML = BODY.Replace(sDocument, Function(m) m.Groups(1).Value & sValue & m.Groups(3).Value, 1)
                Else
                    m_oEditor.DocumentHTML = "<html><body>" & sValue & "</body></html>"
                End If
            End Set
        End Property

        Public Property innerText() As String
            Get
                ' Unlike a rendered page, only br, </p> and </div> give line breaks here, and
                ' whitespace in the source is not collapsed.
                Dim sText As String = Regex.Replace(innerHTML, "<br\s*/?>|</p>|</div>", vbCrLf, RegexOptions.IgnoreCase)
                Return System.Web.HttpUtility.HtmlDecode(Regex.Replace(sText, "<[^>]*>", ""))
            End Get
            Set(ByVal sValue As String)
                innerHTML = System.Web.HttpUtility.HtmlEncode(sValue).Replace(vbCrLf, "<br>")
            End Set
        End Property
    End Class

    Public Class HTMLDocument
        Public Sub New(ByVal oBody As HTMLBody)
            body = oBody
        End Sub
        Public ReadOnly Property body() As HTMLBody
    End Class

End Namespace

Namespace AxDHTMLEDLib

    ''' <summary>An HTML editor: DocumentHTML is the whole document, DOM.body its body.</summary>
    Public Class AxDHTMLEdit
        Inherits TextBox
        Implements ISupportInitialize

        Public Sub New()
            Multiline = True
            ScrollBars = Windows.Forms.ScrollBars.Both
            Text = "<html><body></body></html>"
        End Sub

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property OcxState() As AxHost.State

        Public Property DocumentHTML() As String
            Get
                Return Text
            End Get
            Set(ByVal sValue As String)
                Text = sValue
            End Set
        End Property

        Public ReadOnly Property DOM() As mshtml.HTMLDocument
            Get
                Return New mshtml.HTMLDocument(New mshtml.HTMLBody(Me))
            End Get
        End Property

        ''' <summary>Edits run at once here, so the control is never busy.</summary>
        Public ReadOnly Property Busy() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Wraps the selected markup in the tags of the command (the font one asks for the font).</summary>
        Public Sub ExecCommand(ByVal iCommand As DHTMLEDLib.DHTMLEDITCMDID, Optional ByVal iOption As Integer = 0)
            Dim sOpen As String, sClose As String
            Select Case iCommand
                Case DHTMLEDLib.DHTMLEDITCMDID.DECMD_BOLD : sOpen = "<b>" : sClose = "</b>"
                Case DHTMLEDLib.DHTMLEDITCMDID.DECMD_ITALIC : sOpen = "<i>" : sClose = "</i>"
                Case DHTMLEDLib.DHTMLEDITCMDID.DECMD_UNDERLINE : sOpen = "<u>" : sClose = "</u>"
                Case DHTMLEDLib.DHTMLEDITCMDID.DECMD_JUSTIFYLEFT : sOpen = "<div align=""left"">" : sClose = "</div>"
                Case DHTMLEDLib.DHTMLEDITCMDID.DECMD_JUSTIFYCENTER : sOpen = "<div align=""center"">" : sClose = "</div>"
                Case DHTMLEDLib.DHTMLEDITCMDID.DECMD_JUSTIFYRIGHT : sOpen = "<div align=""right"">" : sClose = "</div>"
                Case DHTMLEDLib.DHTMLEDITCMDID.DECMD_FONT
                    Using oDialog As New FontDialog
                        If oDialog.ShowDialog() <> DialogResult.OK Then Return
                        sOpen = String.Format("<span style=""font-family:{0};font-size:{1}pt"">", oDialog.Font.Name, oDialog.Font.SizeInPoints)
                        sClose = "</span>"
                    End Using
                Case Else : Return
            End Select
            ' Unlike the real control, a repeated command does not toggle the format off but nests
            ' another pair of tags; iOption is ignored.
            SelectedText = sOpen & SelectedText & sClose
        End Sub

        Public Sub SaveDocument(ByVal sPath As String, Optional ByVal bPromptUser As Boolean = False)
            ' bPromptUser is ignored: no save dialog is shown, and the HTML source is written
            ' straight to sPath.
            IO.File.WriteAllText(sPath, DocumentHTML)
        End Sub

        ''' <summary>Prints the body's text on the default printer.</summary>
        Public Sub PrintDocument(Optional ByVal bPromptUser As Boolean = False)
            ' bPromptUser is ignored and the markup is not rendered; HasMorePages is never set, so
            ' text beyond the first page is not printed.
            Dim sText As String = DOM.body.innerText
            Using oPrint As New Drawing.Printing.PrintDocument
                AddHandler oPrint.PrintPage, Sub(s, e) e.Graphics.DrawString(sText, Font, Brushes.Black, e.MarginBounds)
                oPrint.Print()
            End Using
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
