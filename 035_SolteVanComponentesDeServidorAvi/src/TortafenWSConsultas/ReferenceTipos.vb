' The delegates, event argument classes and enumeration that go with the proxy in Reference.vb: the
' generated part of the web reference that the proxy names and that is not in the files.
Imports System.ComponentModel

Namespace TortafenWSConsultas
    ''' <summary>
    ''' The service's enumeration of management types, sent as the tipo_gestion parameter of
    ''' AltaSolicitudParticipacionTelematica. Its values are the service's; no caller in the program sets one.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")> _
    Public Enum tiposGestiones
        Alta
    End Enum
    ''' <summary>
    ''' A handler of this shape gets the finished call's outcome in e. It should test e.Error and
    ''' e.Cancelled before reading Result or slog, because any property read on a failed or
    ''' cancelled call throws instead of returning a value.
    ''' </summary>
    Public Delegate Sub SincronizarCalendariosCompletedEventHandler(ByVal sender As Object, ByVal e As SincronizarCalendariosCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous SincronizarCalendarios call: the return value first, then the ByRef values.</summary>
    Public Class SincronizarCalendariosCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        ''' <summary>
        ''' Positional results of the call as given to the constructor: index 0 holds the return
        ''' value and index 1 the ByRef slog value. The array reference is kept, not copied, so the
        ''' code that filled it must not change it afterwards.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly can build these arguments. The caller sets the
        ''' order of results, and the properties below rely on that order and on there being at
        ''' least two entries.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Hands the exception, cancel flag and user state to AsyncCompletedEventArgs, which
            ' exposes them as Error, Cancelled and UserState and consults them in
            ' RaiseExceptionIfNecessary.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws a TargetInvocationException wrapping Error when the call failed, or an
                ' InvalidOperationException when it was cancelled, so a bad outcome never reads as
                ' an ordinary value. Error is checked before Cancelled.
                Me.RaiseExceptionIfNecessary()
                ' Conversion from Object goes through the Visual Basic runtime, so a boxed True
                ' comes back as True and a Nothing entry reads as False, the same as an ordinary
                ' negative answer.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        ''' <summary>
        ''' Index 1 holds the ByRef value, so this property needs an array of at least two entries.
        ''' With a one-entry array it throws IndexOutOfRangeException once the error check has
        ''' passed.
        ''' </summary>
        Public ReadOnly Property slog() As String
            Get
                ' The check runs again on every property read, not once per object, so reading
                ' slog after Result on a failed call throws a second time.
                Me.RaiseExceptionIfNecessary()
                ' A Nothing entry stays Nothing rather than becoming an empty string. With results
                ' {True, "ok"} this returns "ok" and Result returns True.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Unlike the calendar call, this outcome carries only a return value, so handlers get no ByRef
    ''' values from it.
    ''' </summary>
    Public Delegate Sub GetEventosAgendaPublicaTORTAFENCompletedEventHandler(ByVal sender As Object, ByVal e As GetEventosAgendaPublicaTORTAFENCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetEventosAgendaPublicaTORTAFEN call: the return value first, then the ByRef values.</summary>
    Public Class GetEventosAgendaPublicaTORTAFENCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        ''' <summary>
        ''' Only index 0 is read, so a one-entry array is enough. A Nothing array fails on the first
        ''' read of Result, after the error check.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' The stored Error is rethrown wrapped in a TargetInvocationException. The
                ' original exception is on InnerException, and that is where a handler finds the
                ' service's fault.
                Me.RaiseExceptionIfNecessary()
                ' Nothing comes back as Nothing, so callers that treat an empty text and a missing
                ' one differently must test for both.
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same shape as the other calls in this file that return Boolean: one success flag and no
    ''' ByRef values.
    ''' </summary>
    Public Delegate Sub ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEventHandler(ByVal sender As Object, ByVal e As ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous ActualizarEstadoOperacionPasarelaPagosColegiacion call: the return value first, then the ByRef values.</summary>
    Public Class ActualizarEstadoOperacionPasarelaPagosColegiacionCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Whatever results holds on a failed or cancelled call is never indexed, because every
        ''' read throws before it reaches the array.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                ' Conversions.ToBoolean also accepts strings such as "True" and numbers, where any
                ' nonzero value gives True. A boxed Boolean is simply unboxed.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers for this call receive a single Boolean in Result.
    ''' </summary>
    Public Delegate Sub InsertarNuevaConsultaCompletedEventHandler(ByVal sender As Object, ByVal e As InsertarNuevaConsultaCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous InsertarNuevaConsulta call: the return value first, then the ByRef values.</summary>
    Public Class InsertarNuevaConsultaCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' As elsewhere in this file, the constructor keeps no copy: later reads index straight
        ''' into the array passed here.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                ' A False from the service is returned as is. Only Error or Cancelled makes the
                ' read throw, so a False answer is not an exception.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The result of this call is a DataTable, handed over as the table object itself.
    ''' </summary>
    Public Delegate Sub CreaEstructuraDTableArchivosRepositorioCompletedEventHandler(ByVal sender As Object, ByVal e As CreaEstructuraDTableArchivosRepositorioCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous CreaEstructuraDTableArchivosRepositorio call: the return value first, then the ByRef values.</summary>
    Public Class CreaEstructuraDTableArchivosRepositorioCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' results(0) must hold a DataTable or Nothing, or the cast in Result fails.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Data.DataTable
            Get
                Me.RaiseExceptionIfNecessary()
                ' A reference conversion: the same table object is returned on every read, so
                ' changes a handler makes to it show in later reads of Result. An entry of another
                ' type throws InvalidCastException.
                Return CType(Me.results(0), System.Data.DataTable)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape receive a DataSet in Result.
    ''' </summary>
    Public Delegate Sub GetDSetConsultaColexiadoCompletedEventHandler(ByVal sender As Object, ByVal e As GetDSetConsultaColexiadoCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetDSetConsultaColexiado call: the return value first, then the ByRef values.</summary>
    Public Class GetDSetConsultaColexiadoCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The results array is only stored here. Its contents are first checked when a
            ' property is read.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary()
                ' Returns the same DataSet instance each time. A Nothing entry stays Nothing, so
                ' test it before reading Tables.
                Return CType(Me.results(0), System.Data.DataSet)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This call's outcome is a single Integer.
    ''' </summary>
    Public Delegate Sub GetNumConsultasPendientesLeerColegiadoCompletedEventHandler(ByVal sender As Object, ByVal e As GetNumConsultasPendientesLeerColegiadoCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetNumConsultasPendientesLeerColegiado call: the return value first, then the ByRef values.</summary>
    Public Class GetNumConsultasPendientesLeerColegiadoCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' One entry in results is enough here, since only index 0 is read.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                ' Conversions.ToInteger turns a Nothing entry into 0, so zero is also what a
                ' missing value gives. With results {7} this returns 7.
                Return CType(Me.results(0), Integer)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape receive raw bytes in Result.
    ''' </summary>
    Public Delegate Sub GetBytesFromIDArchivoRespositorioCompletedEventHandler(ByVal sender As Object, ByVal e As GetBytesFromIDArchivoRespositorioCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetBytesFromIDArchivoRespositorio call: the return value first, then the ByRef values.</summary>
    Public Class GetBytesFromIDArchivoRespositorioCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' results(0) must be a Byte array or Nothing for the cast in Result to succeed.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary()
                ' The array is returned by reference without copying, so writing into it changes
                ' what every later read of Result sees. A Nothing entry gives Nothing, not an
                ' empty array.
                Return CType(Me.results(0), Byte())
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same DataSet-returning shape as GetDSetConsultaColexiado.
    ''' </summary>
    Public Delegate Sub GetDSetConsultaExpedienteCompletedEventHandler(ByVal sender As Object, ByVal e As GetDSetConsultaExpedienteCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetDSetConsultaExpediente call: the return value first, then the ByRef values.</summary>
    Public Class GetDSetConsultaExpedienteCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array keeps whatever order the caller used. Result reads only the first slot.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary()
                ' The cast does not clone the DataSet, so all readers of this argument share one
                ' instance.
                Return CType(Me.results(0), System.Data.DataSet)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The outcome is one Integer, read from results(0).
    ''' </summary>
    Public Delegate Sub GetNumConsultasPendientesProcesarUsuarioCompletedEventHandler(ByVal sender As Object, ByVal e As GetNumConsultasPendientesProcesarUsuarioCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetNumConsultasPendientesProcesarUsuario call: the return value first, then the ByRef values.</summary>
    Public Class GetNumConsultasPendientesProcesarUsuarioCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' The cancel flag given here makes every read below throw InvalidOperationException, even
        ''' when results holds a value.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                ' With results {12} this returns 12. With {Nothing} it returns 0, so that case
                ' reads the same as a real zero.
                Return CType(Me.results(0), Integer)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape receive a single String.
    ''' </summary>
    Public Delegate Sub GetAmbitoXestionConsultaCompletedEventHandler(ByVal sender As Object, ByVal e As GetAmbitoXestionConsultaCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetAmbitoXestionConsulta call: the return value first, then the ByRef values.</summary>
    Public Class GetAmbitoXestionConsultaCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' No ByRef values come back for this call, so nothing past index 0 is read.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                ' Nothing stays Nothing here. The cast adds no default text.
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Boolean outcome with no ByRef values.
    ''' </summary>
    Public Delegate Sub SincronizarListaMailingCompletedEventHandler(ByVal sender As Object, ByVal e As SincronizarListaMailingCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous SincronizarListaMailing call: the return value first, then the ByRef values.</summary>
    Public Class SincronizarListaMailingCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' UserState set here through the base class lets a handler match this outcome to the call
        ''' that started it when several calls are in flight.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                ' A Nothing entry reads as False, so a missing value cannot be told apart from a
                ' negative answer.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Single Boolean outcome.
    ''' </summary>
    Public Delegate Sub LanzarAvisosFormacionCompletedEventHandler(ByVal sender As Object, ByVal e As LanzarAvisosFormacionCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous LanzarAvisosFormacion call: the return value first, then the ByRef values.</summary>
    Public Class LanzarAvisosFormacionCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Exception and cancellation are fixed at construction and cannot change later, so every
        ''' read of this object behaves the same way.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                ' The boxed value is converted each time Result is read. No cached copy is kept.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape get two values: the Boolean return and the ByRef sMensaje text.
    ''' </summary>
    Public Delegate Sub AltaSolicitudParticipacionTelematicaCompletedEventHandler(ByVal sender As Object, ByVal e As AltaSolicitudParticipacionTelematicaCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous AltaSolicitudParticipacionTelematica call: the return value first, then the ByRef values.</summary>
    Public Class AltaSolicitudParticipacionTelematicaCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        ''' <summary>
        ''' Two entries are needed: index 0 is the Boolean return and index 1 the sMensaje text.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' The properties rely on the caller putting the return value before the ByRef value in
        ''' results.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                ' Reading Result does not touch index 1, so a short array fails only when sMensaje
                ' is read.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        ''' <summary>
        ''' With results {False, "texto"} Result gives False and this gives "texto". Reading the
        ''' text is the only way to get the ByRef value back from this outcome.
        ''' </summary>
        Public ReadOnly Property sMensaje() As String
            Get
                Me.RaiseExceptionIfNecessary()
                ' A one-entry array throws IndexOutOfRangeException here, after the error check
                ' has passed.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape receive a DataSet in Result.
    ''' </summary>
    Public Delegate Sub GetAltasSolicitudParticipacionTelematicaColegiadoCompletedEventHandler(ByVal sender As Object, ByVal e As GetAltasSolicitudParticipacionTelematicaColegiadoCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetAltasSolicitudParticipacionTelematicaColegiado call: the return value first, then the ByRef values.</summary>
    Public Class GetAltasSolicitudParticipacionTelematicaColegiadoCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The stored array is shared with the caller. Nothing is copied out of it until a
            ' property is read.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary()
                ' The same DataSet object comes back on every read, and Nothing stays Nothing.
                Return CType(Me.results(0), System.Data.DataSet)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape receive a DataSet and no ByRef values.
    ''' </summary>
    Public Delegate Sub Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaCompletedEventHandler(ByVal sender As Object, ByVal e As Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematica call: the return value first, then the ByRef values.</summary>
    Public Class Tramitacion_GetdSetSolicitudesPendientesFimarTORTAFEN_ParticipacionViaTelematicaCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Only index 0 of this array is used.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary()
                ' An entry that is not a DataSet throws InvalidCastException here, and only after
                ' the error check has passed.
                Return CType(Me.results(0), System.Data.DataSet)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape receive a Byte array in Result.
    ''' </summary>
    Public Delegate Sub GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaCompletedEventHandler(ByVal sender As Object, ByVal e As GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematica call: the return value first, then the ByRef values.</summary>
    Public Class GetArchivoSolicitudPendienteFimarTORTAFEN_ParaParticipacionViaTelematicaCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' results(0) must hold a Byte array or Nothing.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary()
                ' The returned array is the stored one, not a copy, so a handler that modifies it
                ' changes what later reads of Result return.
                Return CType(Me.results(0), Byte())
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape receive one String.
    ''' </summary>
    Public Delegate Sub GetNifsConPermisosParaFirmarParticipacionTelematicaCompletedEventHandler(ByVal sender As Object, ByVal e As GetNifsConPermisosParaFirmarParticipacionTelematicaCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetNifsConPermisosParaFirmarParticipacionTelematica call: the return value first, then the ByRef values.</summary>
    Public Class GetNifsConPermisosParaFirmarParticipacionTelematicaCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Only the first entry of results is read by this class.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                ' The text is passed through unchanged. Nothing is not turned into an empty
                ' string.
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape receive a DataSet.
    ''' </summary>
    Public Delegate Sub GetdSetInfoAsambleasCompletedEventHandler(ByVal sender As Object, ByVal e As GetdSetInfoAsambleasCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetdSetInfoAsambleas call: the return value first, then the ByRef values.</summary>
    Public Class GetdSetInfoAsambleasCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array order is set by whoever builds this object. Result reads slot 0.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary()
                ' Shared DataSet instance: every read returns the same object.
                Return CType(Me.results(0), System.Data.DataSet)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape get four values: a DataSet return and three ByRef values.
    ''' </summary>
    Public Delegate Sub GetdSetInfoAsambleaVotosDelegadosColegiadoCompletedEventHandler(ByVal sender As Object, ByVal e As GetdSetInfoAsambleaVotosDelegadosColegiadoCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous GetdSetInfoAsambleaVotosDelegadosColegiado call: the return value first, then the ByRef values.</summary>
    Public Class GetdSetInfoAsambleaVotosDelegadosColegiadoCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        ''' <summary>
        ''' Four entries are required, in this order: the DataSet return, then
        ''' NumMaxRepresentacionesDelegadas, estaAbertoPeriodoRexistro and sMotivoPechadoRexistro.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' The properties index 0 to 3 directly, so an array shorter than four entries makes the
        ''' later ones throw IndexOutOfRangeException.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary()
                ' Reads only index 0, so it still works when the later entries are missing.
                Return CType(Me.results(0), System.Data.DataSet)
            End Get
        End Property

        ''' <summary>
        ''' Index 1. With results {ds, 5, False, "x"} this returns 5. A Nothing entry reads as 0.
        ''' </summary>
        Public ReadOnly Property NumMaxRepresentacionesDelegadas() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                ' Every property repeats the error check, so on a failed call each of the four
                ' reads throws.
                Return CType(Me.results(1), Integer)
            End Get
        End Property

        ''' <summary>
        ''' Index 2. In the example {ds, 5, False, "x"} this returns False, and a Nothing entry also
        ''' reads as False.
        ''' </summary>
        Public ReadOnly Property estaAbertoPeriodoRexistro() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(2), Boolean)
            End Get
        End Property

        ''' <summary>
        ''' Index 3. In the same example it returns "x". A Nothing entry stays Nothing.
        ''' </summary>
        Public ReadOnly Property sMotivoPechadoRexistro() As String
            Get
                Me.RaiseExceptionIfNecessary()
                ' The highest index read in this class, so it is the first read to fail when
                ' results holds fewer than four entries.
                Return CType(Me.results(3), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape get a Boolean return and the ByRef sMensajeError text.
    ''' </summary>
    Public Delegate Sub RegistraCompromisoParticipacionTelematicaCompletedEventHandler(ByVal sender As Object, ByVal e As RegistraCompromisoParticipacionTelematicaCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous RegistraCompromisoParticipacionTelematica call: the return value first, then the ByRef values.</summary>
    Public Class RegistraCompromisoParticipacionTelematicaCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        ''' <summary>
        ''' Two entries: the Boolean return at index 0 and sMensajeError at index 1.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                ' A False here does not throw. Any text explaining it is read separately, from
                ' sMensajeError.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        ''' <summary>
        ''' With results {False, "texto"} this returns "texto" and Result returns False.
        ''' </summary>
        Public ReadOnly Property sMensajeError() As String
            Get
                Me.RaiseExceptionIfNecessary()
                ' Needs the second entry, so a one-entry array throws IndexOutOfRangeException
                ' here.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape get a Boolean return and the ByRef sMensaje text.
    ''' </summary>
    Public Delegate Sub Tramitacion_InsertaVotoDelegadoCompletedEventHandler(ByVal sender As Object, ByVal e As Tramitacion_InsertaVotoDelegadoCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous Tramitacion_InsertaVotoDelegado call: the return value first, then the ByRef values.</summary>
    Public Class Tramitacion_InsertaVotoDelegadoCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        ''' <summary>
        ''' Same two-entry layout as the other calls with a message: return value first, then the
        ''' text.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                ' A Nothing entry reads as False.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        ''' <summary>
        ''' Reads index 1. With results {True, ""} it returns an empty string, and with {True,
        ''' Nothing} it returns Nothing.
        ''' </summary>
        Public ReadOnly Property sMensaje() As String
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Single Boolean outcome, with no ByRef values.
    ''' </summary>
    Public Delegate Sub RegistraBajaVotoDelegadoCompletedEventHandler(ByVal sender As Object, ByVal e As RegistraBajaVotoDelegadoCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous RegistraBajaVotoDelegado call: the return value first, then the ByRef values.</summary>
    Public Class RegistraBajaVotoDelegadoCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Only results(0) is ever read from this array.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                ' A Nothing entry reads as False. A boxed Boolean is unboxed as is.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handlers of this shape receive a DataSet.
    ''' </summary>
    Public Delegate Sub ObtenerGruposModalidadesCompletedEventHandler(ByVal sender As Object, ByVal e As ObtenerGruposModalidadesCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous ObtenerGruposModalidades call: the return value first, then the ByRef values.</summary>
    Public Class ObtenerGruposModalidadesCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array reference is kept as given. Result reads slot 0.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary()
                ' The DataSet object is shared between reads and not cloned.
                Return CType(Me.results(0), System.Data.DataSet)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Single Boolean outcome.
    ''' </summary>
    Public Delegate Sub AltaEnConvocatoriaModalidadCompletedEventHandler(ByVal sender As Object, ByVal e As AltaEnConvocatoriaModalidadCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous AltaEnConvocatoriaModalidad call: the return value first, then the ByRef values.</summary>
    Public Class AltaEnConvocatoriaModalidadCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' As in every class here, the constructor only stores the results. Conversion happens
            ' on each property read.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                ' Both Error and Cancelled are checked before this conversion, so a False here is
                ' a value actually stored in results(0), or a Nothing entry.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Single Boolean outcome, with no ByRef values.
    ''' </summary>
    Public Delegate Sub BajaEnConvocatoriaModalidadCompletedEventHandler(ByVal sender As Object, ByVal e As BajaEnConvocatoriaModalidadCompletedEventArgs)

    ''' <summary>The outcome of an asynchronous BajaEnConvocatoriaModalidad call: the return value first, then the ByRef values.</summary>
    Public Class BajaEnConvocatoriaModalidadCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Only index 0 of this array is used by the class.
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                ' Converted on each read. A Nothing entry gives False, and a nonzero number or the
                ' text "True" gives True.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

End Namespace
