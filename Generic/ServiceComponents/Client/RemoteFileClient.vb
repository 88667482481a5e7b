Imports System.IO
Imports Generic.ServiceComponents.Server

Namespace Generic.ServiceComponents.Client

    ''' <summary>
    ''' The client's side of the file exchange: sends files to ServerFolderPath and receives files
    ''' through a RemoteFileServer. Subclasses send them through other channels.
    ''' </summary>
    Public Class RemoteFileClient
        Inherits MarshalByRefObject

        Protected m_sServerFolderPath As String

        ''' <summary>The server folder the files are sent to.</summary>
        Public Property ServerFolderPath() As String
            Get
                Return m_sServerFolderPath
            End Get
            Set(ByVal Value As String)
                m_sServerFolderPath = Value
            End Set
        End Property

        ''' <summary>The size, in bytes, of the pieces a file is read and written in.</summary>
        Public Property BufferSize() As Integer = 4096

        ''' <summary>Sends the file to ServerFolderPath under its own name.</summary>
        Public Overridable Function SendFile(ByVal sFullPath As String) As Boolean
            Dim oServidor As New RemoteFileServer()
            oServidor.CreateDirectory(m_sServerFolderPath)
            oServidor.Write(File.ReadAllBytes(sFullPath), 0, IOUtils.GetFileNameFromPath(sFullPath), m_sServerFolderPath)
            Return True
        End Function

        ''' <summary>Receives the server's file sFullPathToRead and writes it as sFullPathToWrite.</summary>
        Public Overridable Function ReceiveFile(ByVal sFullPathToWrite As String, ByVal sFullPathToRead As String) As Boolean
            Dim abContenido() As Byte = New RemoteFileServer().ReadUnSecure(sFullPathToRead)
            Dim sCarpeta As String = Path.GetDirectoryName(Path.GetFullPath(sFullPathToWrite))
            Directory.CreateDirectory(sCarpeta)
            File.WriteAllBytes(sFullPathToWrite, abContenido)
            Return True
        End Function

    End Class

End Namespace
