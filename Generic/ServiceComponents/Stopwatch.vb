Namespace Generic.ServiceComponents

    ''' <summary>
    ''' Times a piece of work: Stop writes the text and the milliseconds since Start to the trace
    ''' (System.Diagnostics.Trace). StartGlobal/StopGlobal time one span shared by the whole application.
    ''' </summary>
    Public Class Stopwatch

        Private Shared ReadOnly m_oGlobal As New Stopwatch()
        Private ReadOnly m_oReloj As New Global.System.Diagnostics.Stopwatch()

        Public Sub Start()
            m_oReloj.Reset()
            m_oReloj.Start()
        End Sub

        ''' <summary>Stops the watch, traces "sTexto: N ms" and returns N.</summary>
        Public Function [Stop](Optional ByVal sTexto As String = "") As Long
            m_oReloj.Stop()
            Dim lMilisegundos As Long = m_oReloj.ElapsedMilliseconds
            Global.System.Diagnostics.Trace.WriteLine(sTexto & ": " & lMilisegundos & " ms", "Stopwatch")
            Return lMilisegundos
        End Function

        Public Shared Sub StartGlobal()
            SyncLock m_oGlobal
                m_oGlobal.Start()
            End SyncLock
        End Sub

        Public Shared Function StopGlobal(Optional ByVal sTexto As String = "") As Long
            SyncLock m_oGlobal
                Return m_oGlobal.Stop(sTexto)
            End SyncLock
        End Function

    End Class

End Namespace
