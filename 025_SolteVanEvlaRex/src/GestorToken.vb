' Polls on a background thread whether the authentication token is inserted, every 200 ms, and
' raises TokenIntroducido or TokenExtraido when the state changes. IniciarComprobacion resets both
' stored states to extracted and starts the thread. TerminarComprobacion clears the flag so the
' loop ends after its current pass. The current state is written and read under a lock on the
' GestorToken type. Errors are logged remotely and rethrown as LogSavedException, while
' NombreValor is a plain name/value pair.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security

Public Class GestorToken

    Public Event TokenIntroducido()
    Public Event TokenExtraido()

    Private m_oAuthentication As Authentication

    Private m_bSeguirComprobando As Boolean
    Private m_oHiloComprobacion As Threading.Thread
    Private m_iEstadoTokenActual As EstadoToken
    Private m_iEstadoTokenAnterior As EstadoToken
    Private m_bCertificadoPropiedadesLeidasAnterior As Boolean

    Public Enum EstadoToken
        Introducido
        Extraido
    End Enum

    ''' <summary>
    ''' Milliseconds the polling thread sleeps between checks.
    ''' </summary>
    Private Const TIEMPO_ESPERA_CONSULTA As Integer = 200

    Public Sub New()
        ' An already-logged LogSavedException passes through unchanged; any other exception is
        ' logged remotely and replaced, so each error is logged once.
        Try
            Me.m_oAuthentication = New Authentication
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public ReadOnly Property EstadoDelToken As EstadoToken
        Get
            Try
                ' The type object is shared by all instances, so this is the same lock the polling
                ' loop takes.
                SyncLock GetType(GestorToken)
                    Return m_iEstadoTokenActual
                End SyncLock
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property

    Public Sub IniciarComprobacion()
        Try
            Me.m_bSeguirComprobando = True
            Me.m_oHiloComprobacion = New Threading.Thread(AddressOf BucleEstadoToken)
            Me.m_oHiloComprobacion.Name = "MNTokenChecker"
            ' A background thread does not keep the process alive if TerminarComprobacion is never
            ' called.
            Me.m_oHiloComprobacion.IsBackground = True
            ' Both states start as extracted, so a token already inserted at start raises
            ' TokenIntroducido on the first pass.
            Me.m_iEstadoTokenActual = EstadoToken.Extraido
            Me.m_iEstadoTokenAnterior = EstadoToken.Extraido
            Me.m_oHiloComprobacion.Start()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub TerminarComprobacion()
        Try
            ' Does not wait for the thread; it may finish one more check and sleep before the loop
            ' sees the flag.
            m_bSeguirComprobando = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub BucleEstadoToken()
        Try

            Do While Me.m_bSeguirComprobando

                SyncLock GetType(GestorToken)
                    Me.m_iEstadoTokenActual = If(Me.m_oAuthentication.IsTokenInserted(), EstadoToken.Introducido, EstadoToken.Extraido)

                    Me.m_bCertificadoPropiedadesLeidasAnterior = False
                End SyncLock

                ' Events are raised outside the lock and on the polling thread, so handlers run on
                ' that thread.
                If Me.m_iEstadoTokenActual <> Me.m_iEstadoTokenAnterior Then
                    If Me.m_iEstadoTokenActual = EstadoToken.Introducido Then
                        RaiseEvent TokenIntroducido()
                    Else
                        RaiseEvent TokenExtraido()
                    End If
                End If

                Me.m_bCertificadoPropiedadesLeidasAnterior = EstadoDeUsuario.TokenCertificadoPropiedadesLeidas
                Me.m_iEstadoTokenAnterior = Me.m_iEstadoTokenActual

                Threading.Thread.Sleep(TIEMPO_ESPERA_CONSULTA)
            Loop

        Catch ex As Exception
            ' Any failure ends polling after logging; the state keeps its last value and no event
            ' is raised.
            LogClient.SaveErrorInRemoteLogFile(ex)

        End Try
    End Sub


End Class

Public Class NombreValor
    Public Nombre As String
    Public Valor As Object

    Public Sub New(ByVal sNombre As String, ByVal oValor As Object)
        Me.Nombre = sNombre
        Me.Valor = oValor
    End Sub
End Class
