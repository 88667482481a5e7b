''' <summary>
''' Wraps an open FileStream as a forward-only, read-only stream that reports how much of the file
''' has been consumed. Each Read passes straight through to the file and adds the returned count to
''' a running total. It then pumps the Windows Forms message queue, raises ProgressChanged, and
''' calls ActualizaInfoProgresoArchivoKb with the total and the length captured at construction.
''' Seeking, writing, resizing and reading Length all throw, so callers must read sequentially.
''' </summary>
Friend Class StreamWithProgress
    Inherits IO.Stream

    Private ReadOnly file As IO.FileStream
    ''' <summary>
    ''' Captured once at construction, so every progress report uses the file size as it was when
    ''' wrapping began.
    ''' </summary>
    Private ReadOnly m_length As Long
    Public Class ProgressChangedEventArgs
        Inherits EventArgs

        Public BytesRead As Long
        Public Length As Long

        Public Sub New(BytesRead As Long, Length As Long)
            Me.BytesRead = BytesRead
            Me.Length = Length
        End Sub
    End Class

    Public Event ProgressChanged As EventHandler(Of ProgressChangedEventArgs)

    Public Sub New(file As IO.FileStream)
        Me.file = file
        m_length = file.Length
        bytesRead = 0
        RaiseEvent ProgressChanged(Me, New ProgressChangedEventArgs(bytesRead, m_length))
    End Sub


    ''' <summary>
    ''' Divides the running total by the file's current length, e.g. 512 of 2048 bytes gives 0.25;
    ''' for an empty file this is 0/0, which in Double arithmetic is NaN.
    ''' </summary>
    Public Function GetProgress() As Double
        Return CDbl(bytesRead) / file.Length
    End Function

    Public Overrides ReadOnly Property CanRead() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanSeek() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Sub Flush()
    End Sub

    Public Overrides ReadOnly Property Length() As Long
        Get
            Throw New Exception("The method or operation is not implemented.")
        End Get
    End Property
    Private bytesRead As Long


    ''' <summary>
    ''' The getter returns the bytes handed out through Read so far; the setter throws because the
    ''' stream is forward-only.
    ''' </summary>
    Public Overrides Property Position() As Long
        Get
            Return bytesRead
        End Get
        Set(value As Long)
            Throw New Exception("The method or operation is not implemented.")
        End Set
    End Property

    Public Overrides Function Read(buffer() As Byte, offset As Integer, _
                                    count As Integer) As Integer
        ' The count may fall below the requested one and is 0 at end of file, yet progress is
        ' still reported for that call.
        Dim bytes = file.Read(buffer, offset, count)
        bytesRead += bytes
        ' Lets a form repaint between chunks when reading runs on the UI thread.
        System.Windows.Forms.Application.DoEvents()
        RaiseEvent ProgressChanged(Me, New ProgressChangedEventArgs(bytesRead, m_length))
        ActualizaInfoProgresoArchivoKb(CStr(bytesRead), CStr(m_length), True)

        Return bytes
    End Function

    Public Overrides Function Seek(offset As Long, origin As System.IO.SeekOrigin) As Long
        Throw New Exception("The method or operation is not implemented.")
    End Function

    Public Overrides Sub SetLength(value As Long)
        Throw New Exception("The method or operation is not implemented.")
    End Sub

    Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
        Throw New Exception("The method or operation is not implemented.")
    End Sub
End Class
