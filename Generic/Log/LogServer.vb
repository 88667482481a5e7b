' Appends events and errors as indented XML elements to one file per day, and lets callers read
' today's file or delete old ones. Every public write goes through WriteEntry, which builds the
' whole element in memory and only then appends it under the module's lock, so entries from
' concurrent threads do not interleave. The same lock guards reading and deletion. The folder is
' resolved, and created if missing, each time it is asked for, so a changed setting or a removed
' folder takes effect at the next write.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Configuration

Namespace Generic.Log.Server

    ''' <summary>
    ''' Writes events and errors to the daily log file (Log_yyyy_dd_MM.xml) of the log folder.
    ''' The folder is the "LogPath" setting when there is one, else the Log folder beside the application.
    ''' </summary>
    Public Module LogServer

        Private Const CLAVE_RUTA_LOG As String = "LogPath"
        Private Const CARPETA_LOG As String = "Log"
        Private Const PREFIJO_FICHERO As String = "Log_"
        Private Const EXTENSION_FICHERO As String = ".xml"

        ''' <summary>
        ''' Serialises appends, reads and deletions of the log files across threads.
        ''' </summary>
        Private ReadOnly m_oBloqueo As New Object()

        ''' <summary>Folder that holds the log files; it is created when missing.</summary>
        Friend ReadOnly Property LogDirectory() As String
            Get
                Dim sRuta As String = Nothing
                ' A configuration that cannot be read counts as no setting, so logging falls back
                ' to the default folder.
                Try
                    sRuta = ConfigurationManager.AppSettings(CLAVE_RUTA_LOG)
                Catch
                End Try
                If sRuta Is Nothing OrElse sRuta.Trim() = "" Then
                    sRuta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, CARPETA_LOG)
                ElseIf Not Path.IsPathRooted(sRuta) Then
                    sRuta = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sRuta)
                End If
                If Not Directory.Exists(sRuta) Then Directory.CreateDirectory(sRuta)
                Return sRuta
            End Get
        End Property

        ''' <summary>Today's log file.</summary>
        Friend ReadOnly Property LogFileName() As String
            Get
                ' Built from the clock on every access, so writes after midnight go to the next
                ' day's file.
                Return Path.Combine(LogDirectory, PREFIJO_FICHERO & Now.ToString("yyyy_dd_MM") & EXTENSION_FICHERO)
            End Get
        End Property

        Public Sub SaveErrorInLogFile(ByVal oException As Exception, ByVal ParamArray asInfo() As Object)
            ' A Nothing exception still logs an Error entry, with an empty message and no
            ' Exception element.
            WriteEntry("Error", If(oException Is Nothing, "", oException.Message), oException, asInfo)
        End Sub

        Public Sub SaveErrorInLogFile(ByVal sMessage As String, ByVal ParamArray asInfo() As Object)
            WriteEntry("Error", sMessage, Nothing, asInfo)
        End Sub

        Public Sub SaveEventInLogFile(ByVal sMessage As String, ByVal ParamArray asInfo() As Object)
            WriteEntry("Event", sMessage, Nothing, asInfo)
        End Sub

        ''' <summary>Deletes the log files last written before dteFecha.</summary>
        Public Sub DeleteOldFilesLog(ByVal dteFecha As Date)
            SyncLock m_oBloqueo
                ' The pattern limits deletion to this module's own file names; other files in the
                ' folder are left alone.
                For Each sFichero As String In Directory.GetFiles(LogDirectory, PREFIJO_FICHERO & "*" & EXTENSION_FICHERO)
                    If File.GetLastWriteTime(sFichero) < dteFecha Then
                        ' A file that is in use or not allowed is skipped, so the remaining files
                        ' are still checked; other errors propagate.
                        Try
                            File.Delete(sFichero)
                        Catch ex As IOException
                        Catch ex As UnauthorizedAccessException
                        End Try
                    End If
                Next
            End SyncLock
        End Sub

        ''' <summary>Text of today's log file ("" when nothing was logged today), to send with an error notice.</summary>
        Public Function ReadClientLogOnError() As String
            Dim sFichero As String = LogFileName
            SyncLock m_oBloqueo
                ' The check and the read happen under the lock, so an entry is never read half
                ' written.
                If Not File.Exists(sFichero) Then Return ""
                Return File.ReadAllText(sFichero, Encoding.UTF8)
            End SyncLock
        End Function

        Friend Sub WriteEntry(ByVal sType As String, ByVal sMessage As String, ByVal oException As Exception, ByVal asInfo() As Object)
            ' Logging must never raise an error of its own into the caller's error path.
            Try
                Dim oSettings As New XmlWriterSettings()
                oSettings.OmitXmlDeclaration = True
                ' Fragment level lets the writer emit a bare element with no declaration or
                ' document root, which is what each appended entry is; the file as a whole is a
                ' sequence of such elements.
                oSettings.ConformanceLevel = ConformanceLevel.Fragment
                oSettings.Indent = True
                Dim oTexto As New StringBuilder()
                Using oWriter As XmlWriter = XmlWriter.Create(oTexto, oSettings)
                    oWriter.WriteStartElement(sType)
                    oWriter.WriteAttributeString("date", Now.ToString("yyyy-MM-dd HH:mm:ss.fff"))
                    oWriter.WriteElementString("Message", If(sMessage, ""))
                    If Not asInfo Is Nothing Then
                        For Each oInfo As Object In asInfo
                            ' Each extra value gives one Info child, in order; a Nothing value
                            ' gives an empty element.
                            oWriter.WriteElementString("Info", If(oInfo Is Nothing, "", oInfo.ToString()))
                        Next
                    End If
                    If Not oException Is Nothing Then
                        oWriter.WriteElementString("Exception", oException.ToString())
                    End If
                    oWriter.WriteEndElement()
                End Using
                ' Starts the next entry on its own line.
                oTexto.AppendLine()
                SyncLock m_oBloqueo
                    ' Because the entry was built beforehand, the lock is held only for the
                    ' append, which also creates the day's file if it is missing.
                    File.AppendAllText(LogFileName, oTexto.ToString(), Encoding.UTF8)
                End SyncLock
            Catch
            End Try
        End Sub

    End Module

End Namespace
