' The delegates and event argument classes that go with the proxy in Reference.vb: the generated
' part of the web reference that the proxy names and that is not in the files.
Imports System.ComponentModel

Namespace TortafenWSConsultas
    ''' <summary>The outcome of an asynchronous ActualizarEstadoOperacionPasarelaPagosColegiacion call: the return value first, then the ByRef values.</summary>
    Public Class ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>The outcome of an asynchronous CreaEstructuraDTableArchivosRepositorio call: the return value first, then the ByRef values.</summary>
    Public Class CreaEstructuraDTableArchivosRepositorioCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Data.DataTable
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), System.Data.DataTable)
            End Get
        End Property
    End Class

    ''' <summary>The outcome of an asynchronous GetAmbitoXestionConsulta call: the return value first, then the ByRef values.</summary>
    Public Class GetAmbitoXestionConsultaCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>The outcome of an asynchronous GetBytesFromIDArchivoRespositorio call: the return value first, then the ByRef values.</summary>
    Public Class GetBytesFromIDArchivoRespositorioCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Byte())
            End Get
        End Property
    End Class

    ''' <summary>The outcome of an asynchronous GetDSetConsultaColexiado call: the return value first, then the ByRef values.</summary>
    Public Class GetDSetConsultaColexiadoCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), System.Data.DataSet)
            End Get
        End Property
    End Class

    ''' <summary>The outcome of an asynchronous GetDSetConsultaExpediente call: the return value first, then the ByRef values.</summary>
    Public Class GetDSetConsultaExpedienteCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), System.Data.DataSet)
            End Get
        End Property
    End Class

    ''' <summary>The outcome of an asynchronous GetNumConsultasPendientesLeerColegiado call: the return value first, then the ByRef values.</summary>
    Public Class GetNumConsultasPendientesLeerColegiadoCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Integer)
            End Get
        End Property
    End Class

    ''' <summary>The outcome of an asynchronous GetNumConsultasPendientesProcesarUsuario call: the return value first, then the ByRef values.</summary>
    Public Class GetNumConsultasPendientesProcesarUsuarioCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Integer)
            End Get
        End Property
    End Class

    ''' <summary>The outcome of an asynchronous InsertarNuevaConsulta call: the return value first, then the ByRef values.</summary>
    Public Class InsertarNuevaConsultaCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>The outcome of an asynchronous SincronizarCalendarios call: the return value first, then the ByRef values.</summary>
    Public Class SincronizarCalendariosCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        Public ReadOnly Property slog() As String
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

End Namespace
