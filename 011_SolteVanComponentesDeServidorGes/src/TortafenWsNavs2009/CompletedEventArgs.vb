' Event-based call support of the generated COAGWSNav2009 SOAP client: one completion delegate and
' event arguments per operation (results(0) the reply, then the ByRef parameters in order).
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel

Namespace TortafenWsNavs2009

    '''<remarks/>
    Public Delegate Sub CX_ValidarConceptosCompletedEventHandler(ByVal sender As Object, ByVal e As CX_ValidarConceptosCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class CX_ValidarConceptosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the values handed in at construction. The class only reads this array by a fixed
        ''' index and never resizes or replaces it after the constructor.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in the same assembly can build these arguments. When exception is
        ''' set or cancelled is True, results is never indexed, because Result checks those first.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' AsyncCompletedEventArgs exposes these three values as Error, Cancelled and
            ' UserState. A handler can read them without passing through the check that guards
            ' Result.
            MyBase.New(exception, cancelled, userState)
            ' Stores the caller's array reference, not a copy. Later writes to that array by its
            ' owner show through Result.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws before the array is touched. If Error is not Nothing it throws a
                ' TargetInvocationException wrapping it; otherwise, if Cancelled is True, it
                ' throws an InvalidOperationException. A handler that must not throw should test
                ' e.Error and e.Cancelled first.
                Me.RaiseExceptionIfNecessary
                ' With Option Strict Off, CType goes through the VB runtime conversion. Nothing
                ' gives False, a Boolean passes through, a string such as "True" is parsed, and a
                ' number gives True when nonzero. Other types throw InvalidCastException, and an
                ' empty array throws IndexOutOfRangeException.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub CX_ImprimirAceptaCompletedEventHandler(ByVal sender As Object, ByVal e As CX_ImprimirAceptaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class CX_ImprimirAceptaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Same single array as in CX_ValidarConceptosCompletedEventArgs, but here index 0 is read
        ''' as bytes rather than a flag.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Builds the arguments in the same way as the other classes here. The array is only
        ''' checked for length when Result is read.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                ' Error is checked ahead of Cancelled, so a cancelled call that also carries an
                ' error surfaces as TargetInvocationException.
                Me.RaiseExceptionIfNecessary
                ' Casting an Object to Byte() keeps the reference: Nothing stays Nothing, a Byte()
                ' comes back as the very same instance, and any other type throws
                ' InvalidCastException. Every read of Result therefore shares one array, so bytes
                ' written into it change what later readers see.
                Return CType(Me.results(0), Byte())
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub CX_ImprimirCompletedEventHandler(ByVal sender As Object, ByVal e As CX_ImprimirCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class CX_ImprimirCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Only index 0 is read. Extra elements in the array are ignored.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' A zero-length array is accepted here and fails only when Result is read on a successful
        ''' call.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Kept by reference, as in the other argument classes.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                ' Guards the read, so a failed or cancelled call never returns bytes, even if the
                ' array holds some.
                Me.RaiseExceptionIfNecessary
                ' Returns the stored Byte() instance itself. A caller that needs its own copy must
                ' clone it before changing it.
                Return CType(Me.results(0), Byte())
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub CX_GetPdfDocumentoCompletedEventHandler(ByVal sender As Object, ByVal e As CX_GetPdfDocumentoCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class CX_GetPdfDocumentoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply values. Only element 0 is used by this class.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend constructor, as elsewhere in this namespace. UserState passes through untouched
        ''' so a handler can match the reply to its request.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                ' Throws TargetInvocationException or InvalidOperationException instead of
                ' returning Nothing for a failed or cancelled call.
                Me.RaiseExceptionIfNecessary
                ' A reply with no bytes can arrive either as Nothing or as an empty array. The
                ' cast keeps whichever it gets, so a caller should test for both.
                Return CType(Me.results(0), Byte())
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub CX_SincronizarColegiadosCompletedEventHandler(ByVal sender As Object, ByVal e As CX_SincronizarColegiadosCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class CX_SincronizarColegiadosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Two elements are read here: a Boolean at index 0 and a String at index 1.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Needs at least two elements for both properties to work. With a one-element array such
        ''' as {True}, Result returns True but sresult throws IndexOutOfRangeException.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The same reference is read by both properties, so they always see the same reply.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Each property runs this check on its own. On a failed call, whichever property
                ' is read first is the one that throws.
                Me.RaiseExceptionIfNecessary
                ' Converted by the VB runtime as in CX_ValidarConceptosCompletedEventArgs, so
                ' Nothing at index 0 reads as False.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sresult() As String
            Get
                ' Repeats the check so sresult cannot be read from a failed call, even when Result
                ' was never read.
                Me.RaiseExceptionIfNecessary
                ' CType to String with Option Strict Off: Nothing stays Nothing, a String passes
                ' through, and other simple values such as a Boolean True are turned into text
                ' ("True").
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub TratarBancosXmlCompletedEventHandler(ByVal sender As Object, ByVal e As TratarBancosXmlCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class TratarBancosXmlCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Same two-slot layout as CX_SincronizarColegiadosCompletedEventArgs.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Both slots are expected to be filled before a successful completion is reported.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Reading Result on a cancelled call throws InvalidOperationException.
                Me.RaiseExceptionIfNecessary
                ' False here can mean an actual False reply or a Nothing element; the conversion
                ' does not tell them apart.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sXml() As String
            Get
                ' sXml is guarded independently of Result.
                Me.RaiseExceptionIfNecessary
                ' Returned as stored: no XML parsing or validation happens here, and Nothing is
                ' passed on unchanged.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ConsultarBancosClienteCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarBancosClienteCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ConsultarBancosClienteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the flag and the text for this operation.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' The element count is not checked at construction, only on reading.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws when the call failed, before the flag is converted.
                Me.RaiseExceptionIfNecessary
                ' Index 0 is converted to Boolean through the runtime rules described for the
                ' first class.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sXml() As String
            Get
                ' Runs the check again, so sXml is unreadable after an error.
                Me.RaiseExceptionIfNecessary
                ' Index 1 is converted to String. A missing second element throws
                ' IndexOutOfRangeException.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ConsultarClienteCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarClienteCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ConsultarClienteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Two elements are read: the flag first, then the text.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend constructor; exception and cancelled decide whether the properties throw.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Error takes precedence over Cancelled when both are set.
                Me.RaiseExceptionIfNecessary
                ' A string element "False" converts to False, and "1" converts to True.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sXml() As String
            Get
                ' Guards sXml with the same check.
                Me.RaiseExceptionIfNecessary
                ' The text is returned as stored, including Nothing.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub InsertarFacturaCompletedEventHandler(ByVal sender As Object, ByVal e As InsertarFacturaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class InsertarFacturaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Only one value is read by this class: the Boolean at index 0.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Built like CX_ValidarConceptosCompletedEventArgs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' A failed call throws here, so Result never reports a value for it.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element yields False rather than an error.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub AprobarFacturaCompletedEventHandler(ByVal sender As Object, ByVal e As AprobarFacturaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class AprobarFacturaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply; only index 0 is read.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' userState comes back unchanged as UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws for error or cancellation.
                Me.RaiseExceptionIfNecessary
                ' Converted with the VB runtime rules. A Byte() element would throw
                ' InvalidCastException.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub AprobarFactura2CompletedEventHandler(ByVal sender As Object, ByVal e As AprobarFactura2CompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class AprobarFactura2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Single-flag layout, like AprobarFacturaCompletedEventArgs.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Stores nothing beyond the array and the base-class fields.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Same exception check as the other Result getters.
                Me.RaiseExceptionIfNecessary
                ' Reads index 0 as Boolean.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub DesaprobarFacturaCompletedEventHandler(ByVal sender As Object, ByVal e As DesaprobarFacturaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DesaprobarFacturaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Only element 0 is used.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' A Nothing results array fails only if Result is read on a successful call, with a
        ''' NullReferenceException.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Error is checked first, then Cancelled.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element converts to False.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub EliminarFacturaCompletedEventHandler(ByVal sender As Object, ByVal e As EliminarFacturaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class EliminarFacturaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the one reply flag.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Same construction as the other single-flag classes.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Prevents a value from being read after a failed call.
                Me.RaiseExceptionIfNecessary
                ' A number at index 0 converts to True when nonzero: 0 gives False, 5 gives True.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ListaAreasCompletedEventHandler(ByVal sender As Object, ByVal e As ListaAreasCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ListaAreasCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' A flag at index 0 and text at index 1.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' For sDocXML to be readable, the array needs two elements.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' The check is repeated in each getter.
                Me.RaiseExceptionIfNecessary
                ' Converted to Boolean as in the first class.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sDocXML() As String
            Get
                ' sDocXML throws on error or cancellation just like Result.
                Me.RaiseExceptionIfNecessary
                ' Passed back as stored; the XML is not parsed here.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ListaCodClasificacionCompletedEventHandler(ByVal sender As Object, ByVal e As ListaCodClasificacionCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ListaCodClasificacionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Same two-slot layout as ListaAreasCompletedEventArgs.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend constructor; no check on the array at this point.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws before conversion.
                Me.RaiseExceptionIfNecessary
                ' Index 0 is read as Boolean.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sDocXML() As String
            Get
                ' Guards the text read.
                Me.RaiseExceptionIfNecessary
                ' A one-element array makes this read throw IndexOutOfRangeException while Result
                ' still works.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ConsultarFacturasPendientesCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarFacturasPendientesCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ConsultarFacturasPendientesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the flag and the text.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' The base class keeps the outcome; this class keeps only the values.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Failed calls throw here.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element reads as False.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sDocXML() As String
            Get
                ' Separately guarded, so reading only sDocXML still throws on error.
                Me.RaiseExceptionIfNecessary
                ' Nothing stays Nothing after the conversion.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ConsultarFacturasAprobadasCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarFacturasAprobadasCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ConsultarFacturasAprobadasCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Two slots, read by index.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Built the same way as the other two-value classes.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Cancelled calls throw InvalidOperationException here.
                Me.RaiseExceptionIfNecessary
                ' Converted with the VB runtime rules.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sDocXML() As String
            Get
                ' Guards sDocXML.
                Me.RaiseExceptionIfNecessary
                ' Index 1 is returned as text.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub DescargarDocFacturaCompletedEventHandler(ByVal sender As Object, ByVal e As DescargarDocFacturaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DescargarDocFacturaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' A flag at index 0 and bytes at index 1.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Both slots are needed for oDoc to be readable.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws on error or cancellation.
                Me.RaiseExceptionIfNecessary
                ' Index 0 is read as Boolean.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property oDoc() As Byte()
            Get
                ' oDoc is guarded independently of Result.
                Me.RaiseExceptionIfNecessary
                ' Casts index 1 to Byte(), keeping the same instance, so changes to the returned
                ' array are shared with any later read.
                Return CType(Me.results(1), Byte())
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub DescargarDocAprobFacturaCompletedEventHandler(ByVal sender As Object, ByVal e As DescargarDocAprobFacturaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DescargarDocAprobFacturaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Same layout as DescargarDocFacturaCompletedEventArgs.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend constructor; the array is stored as given.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws before reading.
                Me.RaiseExceptionIfNecessary
                ' Converted to Boolean as in the first class.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property oDoc() As Byte()
            Get
                ' Repeats the check for the byte read.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element gives Nothing, and a String element throws
                ' InvalidCastException.
                Return CType(Me.results(1), Byte())
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ConsultarPagosPendientesCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarPagosPendientesCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ConsultarPagosPendientesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the flag and the text.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Same construction as the other classes here.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws on failure.
                Me.RaiseExceptionIfNecessary
                ' Index 0 is read as Boolean.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sDocXML() As String
            Get
                ' Guards the text read.
                Me.RaiseExceptionIfNecessary
                ' Returned without parsing.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub GenerarRemesaCompletedEventHandler(ByVal sender As Object, ByVal e As GenerarRemesaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class GenerarRemesaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Only index 0 is read.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Same construction as the single-flag classes.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws for error or cancellation.
                Me.RaiseExceptionIfNecessary
                ' Nothing reads as False.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ConsultarRemesasCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarRemesasCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ConsultarRemesasCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Two slots: the flag and the text.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' The array is kept by reference.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' The check runs before any index is read.
                Me.RaiseExceptionIfNecessary
                ' Read as Boolean.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sDocXML() As String
            Get
                ' sDocXML is separately guarded.
                Me.RaiseExceptionIfNecessary
                ' Index 1 is returned as text.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub AprobarRemesaCompletedEventHandler(ByVal sender As Object, ByVal e As AprobarRemesaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class AprobarRemesaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' A flag at index 0 and a string at index 1 for sNumRemesa.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Needs two elements for sNumRemesa.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws on a failed call.
                Me.RaiseExceptionIfNecessary
                ' Read as Boolean.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sNumRemesa() As String
            Get
                ' Guards sNumRemesa the same way.
                Me.RaiseExceptionIfNecessary
                ' A numeric element at index 1 is turned into its text form by the conversion, and
                ' Nothing stays Nothing.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ConsultarInfoEconomicaCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultarInfoEconomicaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ConsultarInfoEconomicaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Two slots, read by index.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend constructor, as in the other classes.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws before conversion.
                Me.RaiseExceptionIfNecessary
                ' Read as Boolean.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sDocXML() As String
            Get
                ' Guards the text.
                Me.RaiseExceptionIfNecessary
                ' Returned as stored.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ImprimirEsquemaCompletedEventHandler(ByVal sender As Object, ByVal e As ImprimirEsquemaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ImprimirEsquemaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Only index 0 is read, as bytes.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Same construction as CX_ImprimirAceptaCompletedEventArgs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                ' Throws for error or cancellation.
                Me.RaiseExceptionIfNecessary
                ' The same Byte() instance is returned each time it is read.
                Return CType(Me.results(0), Byte())
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ImprimirDocumentoCompletedEventHandler(ByVal sender As Object, ByVal e As ImprimirDocumentoCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ImprimirDocumentoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the bytes at index 0.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' The array is stored by reference.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Byte()
            Get
                ' Guards the byte read.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element stays Nothing, and a non-byte element throws
                ' InvalidCastException.
                Return CType(Me.results(0), Byte())
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub DescargarDocRemesaCompletedEventHandler(ByVal sender As Object, ByVal e As DescargarDocRemesaCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class DescargarDocRemesaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' A flag at index 0 and bytes at index 1.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Both elements are needed for oDoc.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws on failure.
                Me.RaiseExceptionIfNecessary
                ' Read as Boolean.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property oDoc() As Byte()
            Get
                ' Guards oDoc separately.
                Me.RaiseExceptionIfNecessary
                ' Returns the stored array itself, not a copy.
                Return CType(Me.results(1), Byte())
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub ConsultaServiciosClienteCompletedEventHandler(ByVal sender As Object, ByVal e As ConsultaServiciosClienteCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class ConsultaServiciosClienteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Two slots: the flag and the text.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend constructor, as elsewhere.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws before reading.
                Me.RaiseExceptionIfNecessary
                ' Read as Boolean.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sXml() As String
            Get
                ' Guards sXml.
                Me.RaiseExceptionIfNecessary
                ' Index 1 is returned as text.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class

    '''<remarks/>
    Public Delegate Sub EstadoClienteCompletedEventHandler(ByVal sender As Object, ByVal e As EstadoClienteCompletedEventArgs)

    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(), System.ComponentModel.DesignerCategoryAttribute("code")> _
    Partial Public Class EstadoClienteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the flag and the text.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Same construction as the other two-value classes.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Error is checked ahead of Cancelled.
                Me.RaiseExceptionIfNecessary
                ' Nothing reads as False.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        '''<remarks/>
        Public ReadOnly Property sXml() As String
            Get
                ' Guards sXml independently of Result.
                Me.RaiseExceptionIfNecessary
                ' Returned as stored, with Nothing passed on unchanged.
                Return CType(Me.results(1), String)
            End Get
        End Property
    End Class
End Namespace
