' Acts as a SOAP client for one remote service. The MejoraServicioWebTortafenWse class picks its
' endpoint when constructed and exposes SincroFechaHora, EjecutarConAutentificacion and Ejecutar,
' each as a blocking call plus a Begin/End pair, all passed through the inherited Invoke,
' BeginInvoke and EndInvoke. Each call yields an Object array: slot 0 holds the return value and
' later slots hold output values in declaration order. The CompletedEventArgs classes wrap such an
' array with an error, a cancel flag and caller state, and each accessor checks error and cancel
' before reading its fixed slot. Option Strict Off lets CType convert those untyped slots at run
' time.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Imports Microsoft.Web.Services2

Namespace MejoraServiciowebTortafen
    
    ''' <summary>
    ''' Carries the outcome of an asynchronous SincroFechaHora call. The base class stores the
    ''' error, the cancel flag and the user state; this class keeps only the raw reply array, whose
    ''' slot 0 is the untyped return value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SincroFechaHoraCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the caller's array by reference, so changes its owner makes to that array later
        ''' show through Result. The array is never checked for Nothing or for length here.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend scope limits construction to this assembly. The base constructor must receive
        ''' exception and cancelled so that RaiseExceptionIfNecessary can act on them later.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Only the reference is stored; no copy is made and the contents are not validated.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Object
            Get
                ' RaiseExceptionIfNecessary throws a TargetInvocationException wrapping the stored
                ' error if there is one, or an InvalidOperationException if the call was
                ' cancelled. The array is therefore read only after a successful call.
                Me.RaiseExceptionIfNecessary
                ' The cast to Object changes nothing. Callers get whatever the XML serializer
                ' produced for the untyped reply and must inspect its type themselves.
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape as SincroFechaHoraCompletedEventArgs, for the EjecutarConAutentificacion call:
    ''' one untyped reply in slot 0, read only through Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EjecutarConAutentificacionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                ' An empty results array would make this line throw IndexOutOfRangeException even
                ' after a successful call, because the class assumes at least one slot.
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Pairs with Ejecutar, the variant without the token and signature arguments. Its reply is
    ''' likewise one untyped value in slot 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class EjecutarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Object
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Holds two slots. Slot 0 is the return value and slot 1 is the text the remote method sends
    ''' back as an output value, in that order because the reply lists the return element before
    ''' output elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class InformacionTORTAFENCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Object
            Get
                ' Result and sXmlResponse read the same array, so each property runs the error and
                ' cancel check on its own.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object)
            End Get
        End Property
        
        ''' <summary>
        ''' Reading only this property still throws for a failed or cancelled call, because the same
        ''' check runs first.
        ''' </summary>
        Public ReadOnly Property sXmlResponse() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' CType of Nothing to String yields Nothing, so if slot 1 holds Nothing the caller
                ' gets Nothing rather than an empty string.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Unlike the untyped classes, slot 0 holds a System.Data.DataSet and slot 1 holds error text.
    ''' One reply can therefore deliver both a data set and a message.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetDatosCatastroCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' A slot holding any other type makes CType throw InvalidCastException, while
                ' Nothing passes through as Nothing.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
        
        ''' <summary>
        ''' sError is a value the service returned, not the stored Error. RaiseExceptionIfNecessary
        ''' reacts only to the stored Error, so text here arrives with a call that did not fail.
        ''' </summary>
        Public ReadOnly Property sError() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Needs an array of at least two elements, or this line throws
                ' IndexOutOfRangeException.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Slot 0 holds a String return value and slot 1 holds an Integer output value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetInfoExpedienteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        Public ReadOnly Property iEstadoDiligencia() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' Under Option Strict Off, CType of Nothing to Integer gives 0, so a missing value
                ' reads as 0 and cannot be told apart from a real 0.
                Return CType(Me.results(1),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Mirrors GetInfoExpedienteCompletedEventArgs, except that both slots are strings: slot 0 is
    ''' the return text and slot 1 is sXmlDatosAparejadores.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetInfoDocumentoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
        
        Public ReadOnly Property sXmlDatosAparejadores() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Slot 1 is converted to String, so Nothing stays Nothing and any non-string value
                ' is coerced at run time.
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' One String return value in slot 0; a Nothing slot comes back as Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetColegiadoFromNifCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' The error and cancel check runs before this conversion, so a cancelled call
                ' never reaches the array.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Integer return value in slot 0. Because Option Strict Off allows run-time coercion, CType
    ''' accepts anything VB can convert to Integer; for example, the string "7" becomes 7.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class IniciarCFOTramitePorOtrosColegiosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same layout as the non-BELLAREX variant: one Integer at index 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class IniciarCFOTramitePorOtrosColegiosBELLAREXCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Built the same way as the other result classes: the base constructor takes error, cancel
        ''' and state, then the array is kept as given.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing slot converts to 0 rather than throwing.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Integer return value in slot 0, read through Result after the usual error and cancel check.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AsociarArchivoCFOTramiteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' A slot value that VB cannot coerce to Integer, such as a non-numeric string,
                ' makes CType throw InvalidCastException.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Integer return value in slot 0. A value too large for Integer, for example a Long of
    ''' 3000000000 stored in the slot, makes CType throw OverflowException.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DenegarDiligenciaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Integer return value in slot 0, with the same conversion rules as
    ''' DenegarDiligenciaCompletedEventArgs: Nothing gives 0 and out-of-range values overflow.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AprobarDiligenciaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same single-Integer layout as AprobarDiligenciaCompletedEventArgs, so code reading either
    ''' class can treat Result alike.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AprobarDiligenciaBELLAREXCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same single-Integer layout as DenegarDiligenciaCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DenegarDiligenciaBELLAREXCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Slot 0 holds a Byte array, and Result returns that same array instance. A caller that
    ''' changes its bytes changes what every other reader of this object sees.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetBytesArchivoCFOCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same Byte array layout as GetBytesArchivoCFOCompletedEventArgs. A Nothing slot yields
    ''' Nothing, and reading Length on it then throws NullReferenceException.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetBytesCompendioCFOCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Three slots: a Boolean return value at 0, then two strings at 1 and 2, in the order the
    ''' output elements appear in the reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetHistoricoColegioAparejadoresCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' CType of Nothing to Boolean gives False, so a missing return value reads the
                ' same as an explicit False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
        
        Public ReadOnly Property sXmlTramites() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        Public ReadOnly Property sXmlDiligencias() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Needs an array of at least three elements. Each property checks for errors
                ' independently, so reading all three properties runs the check three times.
                Return CType(Me.results(2),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' One Boolean return value in slot 0; Nothing reads as False.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DelegarDiligenciaCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' One String return value in slot 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ObtenerAvisosArquitectosTecnicosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same layout as ObtenerAvisosArquitectosTecnicosCompletedEventArgs: a single String in slot
    ''' 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ObtenerTextoAvisoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' One Integer return value in slot 0, converted with the same rules as the other Integer
    ''' results.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class IniciarRenunciasTramiteCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' One String return value in slot 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DameListadoDeDocumentosCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Binds the client to the SOAP binding named MejoraServicioWebTortafenSoap in the given XML
    ''' namespace. It derives from the WSE 2.0 client protocol, from which Url and the Invoke family
    ''' come. DebuggerStepThrough makes the debugger step over its members.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="MejoraServicioWebTortafenSoap", [Namespace]:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class MejoraServicioWebTortafenWse
        Inherits Microsoft.Web.Services2.WebServicesClientProtocol
        
        ''' <summary>
        ''' Resolves the endpoint once, at construction, in this order:
        ''' Util_EnviarRecibir.UrlMejoraServicioWebTortafen, then the application setting, then a
        ''' built-in address. Changing the shared value later does not move an existing instance;
        ''' set Url on it instead.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Dim urlSetting As String
            
            ' VB string comparison treats Nothing as equal to "", so a Nothing shared value
            ' already fails the first test. And evaluates both sides, and neither side can throw
            ' here.
            If ((Util_EnviarRecibir.UrlMejoraServicioWebTortafen <> "") And (Not (Util_EnviarRecibir.UrlMejoraServicioWebTortafen) Is Nothing)) Then
                urlSetting = Util_EnviarRecibir.UrlMejoraServicioWebTortafen
            Else
                ' AppSettings returns Nothing when the key is absent, which leads to the built-in
                ' address below.
                urlSetting = System.Configuration.ConfigurationSettings.AppSettings("SolteVan.TorneRa.SolteVan.Web.des.MejoraServicioWebTortafen")
            End If
            
            ' Only Nothing triggers the fallback. An app setting that is present but empty is not
            ' Nothing, so Url then becomes an empty string.
            If (Not (urlSetting) Is Nothing) Then
                ' Concatenating with an empty string yields text equal to urlSetting.
                Me.Url = String.Concat(urlSetting, "")
            Else
                Me.Url = "https://www.colegio.example/Soltevan.Web.Des/MejoraServiciowebTortafen.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' This attribute supplies the SOAPAction header and the request and response namespaces.
        ''' Wrapped style puts the arguments inside one element named after the operation, and
        ''' Literal use sends them without SOAP encoding.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/SincroFechaHora", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SincroFechaHora() As Object
            ' Invoke finds this method's attribute by the name string, so the string must match
            ' the method name exactly. New Object(-1) {} has upper bound -1 and so zero elements,
            ' matching an operation without arguments.
            Dim results() As Object = Me.Invoke("SincroFechaHora", New Object(-1) {})
            ' The call blocks until the reply arrives, and a SOAP fault is raised from Invoke, so
            ' this line runs only on success.
            Return CType(results(0),Object)
        End Function
        
        Public Function BeginSincroFechaHora(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Sends the same request without blocking. The callback runs when the reply arrives,
            ' and asyncState is handed back on the IAsyncResult.
            Return Me.BeginInvoke("SincroFechaHora", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndSincroFechaHora(ByVal asyncResult As System.IAsyncResult) As Object
            ' Must receive the IAsyncResult that BeginSincroFechaHora returned on this instance; a
            ' fault the server returns surfaces here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/EjecutarConAutentificacion", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EjecutarConAutentificacion(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object) As Object
            ' Argument positions must follow the parameter list, because Invoke maps array slots
            ' to the method's parameters in order. The token serial and its signature travel as
            ' strings alongside the class and method names.
            Dim results() As Object = Me.Invoke("EjecutarConAutentificacion", New Object() {NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros})
            Return CType(results(0),Object)
        End Function
        
        Public Function BeginEjecutarConAutentificacion(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Builds the same argument array as the blocking call, so both paths send identical
            ' messages.
            Return Me.BeginInvoke("EjecutarConAutentificacion", New Object() {NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumPagina, iTamPagina, Parametros}, callback, asyncState)
        End Function
        
        Public Function EndEjecutarConAutentificacion(ByVal asyncResult As System.IAsyncResult) As Object
            ' EndInvoke yields the reply array, and slot 0 is returned untyped.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen/Ejecutar", RequestNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", ResponseNamespace:="http://tempuri.org/SolteVan.Web.des/MejoraServicioWebTortafen", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Ejecutar(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object) As Object
            ' Same as EjecutarConAutentificacion without the two token arguments. Parametros is
            ' sent as an array of untyped elements, so each element must be a type the XML
            ' serializer can write.
            Dim results() As Object = Me.Invoke("Ejecutar", New Object() {Clase, Metodo, iNumPagina, iTamPagina, Parametros})
            Return CType(results(0),Object)
        End Function
        
        Public Function BeginEjecutar(ByVal Clase As String, ByVal Metodo As String, ByVal iNumPagina As Integer, ByVal iTamPagina As Integer, ByVal Parametros() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The argument array matches Ejecutar's, which keeps the asynchronous message
            ' identical to the blocking one.
            Return Me.BeginInvoke("Ejecutar", New Object() {Clase, Metodo, iNumPagina, iTamPagina, Parametros}, callback, asyncState)
        End Function
        
        Public Function EndEjecutar(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Slot 0 is the untyped reply; callers cast it themselves.
            Return CType(results(0),Object)
        End Function
    End Class
    
End Namespace
