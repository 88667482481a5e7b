' Wraps the Windows Forms folder dialog and remembers the last folder the user confirmed, so the
' next ShowDialog opens on it.
Imports System.Windows.Forms

Namespace Generic.ServiceComponents.Client

    ''' <summary>Lets the user pick a folder; DirectoryPath is the folder chosen.</summary>
    Public Class FolderBrowser

        Private m_sDirectoryPath As String = ""

        Public ReadOnly Property DirectoryPath() As String
            Get
                Return m_sDirectoryPath
            End Get
        End Property

        Public Function ShowDialog() As DialogResult
            Using oDialogo As New FolderBrowserDialog()
                oDialogo.SelectedPath = m_sDirectoryPath
                Dim oResultado As DialogResult = oDialogo.ShowDialog()
                ' Cancel leaves the previous folder unchanged.
                If oResultado = DialogResult.OK Then m_sDirectoryPath = oDialogo.SelectedPath
                Return oResultado
            End Using
        End Function

    End Class

End Namespace
