' Stand-in for the web browser ActiveX (AxSHDocVw.AxWebBrowser). Mono has no HTML engine: the control fetches
' the page (http, https or file) and shows its HTML as text.
Imports System.Windows.Forms

Namespace AxSHDocVw

    Public Class AxWebBrowser
        Inherits TextBox

        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            ScrollBars = Windows.Forms.ScrollBars.Both
        End Sub

        ''' <summary>The address of the page shown.</summary>
        Public ReadOnly Property LocationURL() As String = ""

        Public Sub Navigate(ByVal sUrl As String)
            Using oClient As New Net.WebClient
                Text = oClient.DownloadString(sUrl)
            End Using
            _LocationURL = sUrl
        End Sub

    End Class

End Namespace
