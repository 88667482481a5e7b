' Declares one Sub delegate per asynchronous operation of the MejoraServiciowebTortafen reference.
' Each delegate takes an Object sender and an event-argument class named after its operation. The
' delegates hold no state and call nothing. They only fix the signature a method must have to be
' attached, with AddHandler or Handles, to the matching completion event. Because each is a Sub, a
' handler returns nothing and can pass a result on only through its own side effects.
Namespace MejoraServiciowebTortafen

    ''' <summary>
    ''' Handler types for the completion events of the asynchronous calls on the
    ''' MejoraServiciowebTortafen web reference. Each takes the sender and its matching
    ''' CompletedEventArgs type. The web reference tool writes this file, so regenerating the
    ''' reference replaces it along with any hand edits.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub AprobarDiligenciaBELLAREXCompletedEventHandler(ByVal sender As Object, ByVal e As AprobarDiligenciaBELLAREXCompletedEventArgs)

    ''' <summary>
    ''' Each plain and BELLAREX pair, such as AprobarDiligencia and AprobarDiligenciaBELLAREX, has its
    ''' own handler type and argument type. Each event therefore needs a handler written for its own
    ''' argument type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub AprobarDiligenciaCompletedEventHandler(ByVal sender As Object, ByVal e As AprobarDiligenciaCompletedEventArgs)

    ''' <summary>
    ''' A handler bound through this type must declare e as
    ''' AsociarArchivoCFOTramiteCompletedEventArgs. Because sender arrives typed as Object, reaching
    ''' the raising object needs a cast.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub AsociarArchivoCFOTramiteCompletedEventHandler(ByVal sender As Object, ByVal e As AsociarArchivoCFOTramiteCompletedEventArgs)

    ''' <summary>
    ''' DameListadoDeDocumentos has no BELLAREX twin among these delegates, so this single handler
    ''' type serves that operation alone.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub DameListadoDeDocumentosCompletedEventHandler(ByVal sender As Object, ByVal e As DameListadoDeDocumentosCompletedEventArgs)

    ''' <summary>
    ''' This delegate is tied to its own argument type, like the Aprobar and Denegar handlers. A
    ''' method written for those events cannot be attached here unless its e parameter type is
    ''' changed.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub DelegarDiligenciaCompletedEventHandler(ByVal sender As Object, ByVal e As DelegarDiligenciaCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub DenegarDiligenciaBELLAREXCompletedEventHandler(ByVal sender As Object, ByVal e As DenegarDiligenciaBELLAREXCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub DenegarDiligenciaCompletedEventHandler(ByVal sender As Object, ByVal e As DenegarDiligenciaCompletedEventArgs)

    ''' <summary>
    ''' Shares its name with the handler in the ServiciowebTortafen namespace but is a distinct
    ''' type. The two are not interchangeable, and the imported namespace decides which one a
    ''' handler binds to.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub EjecutarCompletedEventHandler(ByVal sender As Object, ByVal e As EjecutarCompletedEventArgs)

    ''' <summary>
    ''' This name has no accent, so unlike EjecutarCompletedEventHandler it does not clash with
    ''' EjecutarConAutentificaciónCompletedEventHandler in ServiciowebTortafen. Code that imports
    ''' both namespaces can name either one unqualified.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub EjecutarConAutentificacionCompletedEventHandler(ByVal sender As Object, ByVal e As EjecutarConAutentificacionCompletedEventArgs)

    ''' <summary>
    ''' GetBytesArchivoCFO and GetBytesCompendioCFO differ only in the middle word, and a handler
    ''' written for one does not match the other's signature because the e types differ.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetBytesArchivoCFOCompletedEventHandler(ByVal sender As Object, ByVal e As GetBytesArchivoCFOCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetBytesCompendioCFOCompletedEventHandler(ByVal sender As Object, ByVal e As GetBytesCompendioCFOCompletedEventArgs)

    ''' <summary>
    ''' The event can hold several handlers at once, since VB events are multicast. They run one
    ''' after another in the order they were attached.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetColegiadoFromNifCompletedEventHandler(ByVal sender As Object, ByVal e As GetColegiadoFromNifCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetDatosCatastroCompletedEventHandler(ByVal sender As Object, ByVal e As GetDatosCatastroCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetHistoricoColegioAparejadoresCompletedEventHandler(ByVal sender As Object, ByVal e As GetHistoricoColegioAparejadoresCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetInfoDocumentoCompletedEventHandler(ByVal sender As Object, ByVal e As GetInfoDocumentoCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub GetInfoExpedienteCompletedEventHandler(ByVal sender As Object, ByVal e As GetInfoExpedienteCompletedEventArgs)

    ''' <summary>
    ''' The upper-case TORTAFEN in the name has to be matched exactly by any code that names this
    ''' type or its argument class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub InformacionTORTAFENCompletedEventHandler(ByVal sender As Object, ByVal e As InformacionTORTAFENCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub IniciarCFOTramitePorOtrosColegiosBELLAREXCompletedEventHandler(ByVal sender As Object, ByVal e As IniciarCFOTramitePorOtrosColegiosBELLAREXCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub IniciarCFOTramitePorOtrosColegiosCompletedEventHandler(ByVal sender As Object, ByVal e As IniciarCFOTramitePorOtrosColegiosCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub IniciarRenunciasTramiteCompletedEventHandler(ByVal sender As Object, ByVal e As IniciarRenunciasTramiteCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub ObtenerAvisosArquitectosTecnicosCompletedEventHandler(ByVal sender As Object, ByVal e As ObtenerAvisosArquitectosTecnicosCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub ObtenerTextoAvisoCompletedEventHandler(ByVal sender As Object, ByVal e As ObtenerTextoAvisoCompletedEventArgs)

    ''' <summary>
    ''' Every delegate in this namespace has the same two-parameter shape. A handler type for a new
    ''' operation follows it and pairs it with that operation's own argument class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Delegate Sub SincroFechaHoraCompletedEventHandler(ByVal sender As Object, ByVal e As SincroFechaHoraCompletedEventArgs)

End Namespace
