' Gathers the program's shared codes, status enumerations, user-facing error texts and XML element
' names in one place, so callers compare against named values instead of bare literals. Most
' members are compile-time constants or enums. Two read-only properties forward flags held by the
' server components' own constants. One field, CARPETA_ENTREGA, can be written. Several groups
' reuse the same numbers with different meanings, so a stored value only makes sense together with
' the constant or enum of the group it came from.
Imports System
Imports System.Text

''' <summary>
''' As a Visual Basic Module, every member here is shared and can be reached from the rest of the
''' project by its bare name, without the Constantes prefix. If another member in scope has the same
''' name, the call becomes ambiguous and must be qualified.
''' </summary>
Public Module Constantes

#Region "Constantes de grafos"
    Public Const GRAFO_DOCUMENTO As Integer = 2
#End Region

#Region "Constantes de Objetos Workflow"
    Public Const ID_ENTIDAD_TITULAR_OBJETOS_WORKFLOW_DEFAULT As Integer = 53756
#End Region

#Region "Tipos de Gestión Económica Administrativa (ITES, Cobro-Copias, etc)"
    Public Const ID_TIPO_GESTION_COBRO_DEFAULT As Integer = 1
#End Region

#Region "Campos con identificadores documentales"
    ''' <summary>
    ''' The document markers run from -1 down to -9 with no gap and no repeat among themselves. The
    ''' value -4 comes back later as EXPEDIENTE_PADRE and as DOCUMENTO_RETIRADO, so a bare -4 must
    ''' be matched against the constant of the region that produced it.
    ''' </summary>
    Public Const DOCUMENTO_PADRE As Integer = -1
    Public Const DOCUMENTO_EFECTOS_GENERADOS As Integer = -2
    Public Const DOCUMENTO_AVISOS_ENVIADOS As Integer = -3
    Public Const DOCUMENTO_EXISTENTE_EN_SERVIDOR As Integer = -4
    Public Const DOCUMENTO_DILIGENCIA As Integer = -5
    Public Const DOCUMENTO_CON_APROBADO_TECNICO As Integer = -6
    Public Const DOCUMENTO_CON_ARCHIVOS_CONSOLIDADOS_EN_OTROS_DOCUMENTOS As Integer = -7
    Public Const DOCUMENTO_SIN_BACKUP_ULTIMA_ENTREGA As Integer = -8
    Public Const DOCUMENTO_ENCOMENDA_CON_DOCUMENTOS_POSTERIORES As Integer = -9


#End Region

#Region "Campos correspondientes a Carpetas de expedientes"
    ''' <summary>
    ''' Has the same value, -4, as DOCUMENTO_EXISTENTE_EN_SERVIDOR, but belongs to the case-file
    ''' folder fields, not the document fields, so the two cannot be swapped.
    ''' </summary>
    Public Const EXPEDIENTE_PADRE As Integer = -4
#End Region

#Region "Borrar Documento y Borrar expediente"
    ''' <summary>
    ''' Deletion results use 1 for success, for documents and case files alike. The refusals are
    ''' negative: -4, -5, -6, -7 and -9, with -8 unused. A caller can therefore treat 1 as done and
    ''' read any of the negative values as the reason it was refused.
    ''' </summary>
    Public Const DOCUMENTO_BORRADO_OK As Integer = 1
    Public Const EXPEDIENTE_BORRADO_OK As Integer = 1
    Public Const DOCUMENTO_RETIRADO As Integer = -4
    Public Const DOCUMENTO_ALMACENADO As Integer = -5
    Public Const DOCUMENTO_CERTIFICANDOSE As Integer = -6
    Public Const DOCUMENTOS_POSTERIORES As Integer = -7
    Public Const DOCUMENTOS_POSTERIORES_EN_RAMA As Integer = -9
#End Region

#Region "Tipo Gestión Económica"
    ''' <summary>
    ''' Declared as Double, like PORCENTAJE_FASE_DEFAULT below, so both percentages enter
    ''' floating-point arithmetic without conversion. The signer default is 0 while the phase
    ''' default is 100.
    ''' </summary>
    Public Const PORCENTAJE_COLEGIADO_FIRMANTE_DEFAULT As Double = 0
#End Region

#Region "Documento asociado a un tramite"
    Public Const TIPO_TRAMITE_DOCUMENTO_DEFAULT As Integer = 0
#End Region

#Region "Fases documento"
    Public Const PORCENTAJE_FASE_DEFAULT As Double = 100
    ''' <summary>
    ''' Typed Byte, so it only holds 0 to 255. Assigning an Integer to it needs an explicit
    ''' narrowing conversion under Option Strict On.
    ''' </summary>
    Public Const INSTALACION_FASE_DEFAULT As Byte = 0
#End Region

#Region "Rutas y archivos"
    ''' <summary>
    ''' Unlike its neighbours this is a Public field, not a Const. Any code can reassign it at run
    ''' time, and every later reader sees the new folder name. It also cannot appear in another
    ''' Const initialiser or in an attribute argument.
    ''' </summary>
    Public CARPETA_ENTREGA As String = "ENTREGA"
    Public Const COLUMNA_RUTAS_ARCHIVOS As String = "Rutas"
#End Region

#Region "Tipos documento ESS"
    ''' <summary>
    ''' The ESS document types are 14, 16 and 17, which are not contiguous. A range test from 14 to
    ''' 17 would also take in 15, so compare against each constant separately.
    ''' </summary>
    Public Const CONST_TIPO_DOC_ESS As Integer = 16
    Public Const CONST_TIPO_DOC_ESS_OTROS As Integer = 17
    Public Const CONST_TIPO_DOC_ESS_BASICO As Integer = 14
#End Region

#Region "Tipos documento CFO"
    ''' <summary>
    ''' CONST_TIPO_CARPETA_TORTAFEN is the only negative folder type in this group. The others are
    ''' the positive codes 8, 100, 120 and 298.
    ''' </summary>
    Public Const CONST_TIPO_CARPETA_TORTAFEN As Integer = -1
    Public Const CONST_TIPO_CARPETA_ANEXOS As Integer = 8
    Public Const CONST_TIPO_CARPETA_CFO_AUTORIZACION_CSS As Integer = 120
    Public Const CONST_TIPO_CARPETA_ESCOBA As Integer = 100
    Public Const CONST_TIPO_CARPETA_ANEXOS_NUEVOS_TRABAJOS As Integer = 298
#End Region

    ''' <summary>
    ''' The marker includes the square brackets, so any comparison or search must use the full text
    ''' "[Anulado]", not just the word.
    ''' </summary>
    Public Const TITULO_DOCUMENTO_ANULADO As String = "[Anulado]"


#Region "Atributos"
    ''' <summary>
    ''' The attribute codes are strings, not numbers, so they match the text "4" or "2". Comparing
    ''' them with the Integer 4 depends on implicit conversion and fails to compile under Option
    ''' Strict On.
    ''' </summary>
    Public Const CODIGO_ATRIBUTO_ITES As String = "4"
    Public Const CODIGO_ATRIBUTO_NUMERO_COPIAS As String = "2"
#End Region

#Region "Tipos Nuevas Funciones"
    ''' <summary>
    ''' Has no As clause, so it takes the type of its literal, Integer. It equals the lowest member
    ''' of NuevasFuncionesDeColegiado, Proyectista = 30. That enumeration runs 30 to 37 with 35
    ''' missing, so an id of 30 or more can pass a minimum check without naming any member, as 35
    ''' shows.
    ''' </summary>
    Public Const ID_TIPO_MINIMO_NUEVAS_FUNCIONES = 30
#End Region

#Region "Motivo Solicitud Visado"
    ''' <summary>
    ''' Also declared without a type, so it is an Integer valued 7.
    ''' </summary>
    Public Const ID_TIPO_MOTIVO_VISADO_URGENTE = 7
#End Region

#Region "SEI - Servicio Externo de acceso a la Información"
    ''' <summary>
    ''' The SEI reply codes are the one-character strings "0" and "1", while the operation codes
    ''' further down are two-character strings from "00" to "28". Because they are strings, "0" and
    ''' "00" never compare equal, so each reply must be checked against its own family of codes.
    ''' </summary>
    Public Const SEI_CODIGO_RESPUESTA_OK As String = "0"
    Public Const SEI_CODIGO_RESPUESTA_ERROR As String = "1"

    ''' <summary>
    ''' Fixed Spanish texts. Several of them name the XML elements a request must carry:
    ''' ParamRequest, IdAgente, Password, Clase and Metodo. If those elements are renamed in the
    ''' request format, these texts no longer describe it.
    ''' </summary>
    Public Const SEI_MSG_ERROR_TIPO As String = "Se ha producido un error procesando la solicitud. En caso de repetirse, póngase en contacto con el área de informática del TORTAFEN"
    Public Const SEI_MSG_ERROR_DATOS_AGENTE As String = "Existe algún problema con sus datos. Póngase en contacto con el área de informática del TORTAFEN"
    Public Const SEI_MSG_ERROR_FORMATO_FECHAS As String = "Las fechas no tienen un formato correcto"
    Public Const SEI_MSG_ERROR_ID_DESCARGA_NO_EXISTE As String = "El archivo indicado con el Id de descarga no existe"
    Public Const SEI_MSG_ERROR_METODO_NO_EXISTE As String = "El método que está invocando no existe"
    Public Const SEI_MSG_ERROR_AGENTE_NO_PERMISOS As String = "No tiene permisos para acceder a la información"
    Public Const SEI_MSG_ERROR_AGENTE_DOCUMENTO_NO_PERMISOS As String = "No tiene permisos para acceder a la información del documento"
    Public Const SEI_MSG_ERROR_PARAMREQUEST_NO_EXISTE As String = "No existe el elemento ParamRequest en el xml"
    Public Const SEI_MSG_ERROR_AGENTE_NO_EXISTE As String = "No existe el elemento IdAgente en el xml"
    Public Const SEI_MSG_ERROR_PASSWORD_NO_EXISTE As String = "No existe el elemento Password en el xml"
    Public Const SEI_MSG_ERROR_PARAM_NO_EXISTE As String = "El xml no contiene parámetros"
    Public Const SEI_MSG_ERROR_NUM_PARAM_INCORRECTO As String = "El número de parámetros del xml es incorrecto para el método invocado"
    Public Const SEI_MSG_ERROR_ELEMENTO_CLASE_NO_EXISTE As String = "No existe el elemento Clase en el xml"
    Public Const SEI_MSG_ERROR_ELEMENTO_METODO_NO_EXISTE As String = "No existe el elemento Metodo en el xml"


    ''' <summary>
    ''' "00" marks success and "10" a generic error. The specific errors fill "20" to "28" without
    ''' gaps, so the next free code in that run is "29".
    ''' </summary>
    Public Const CODIGO_OPERACION_CORRECTA As String = "00"
    Public Const CODIGO_ERROR_GENERICO As String = "10"
    Public Const CODIGO_ERROR_TOKEN_NO_VALIDO As String = "20"
    Public Const CODIGO_ERROR_NO_EXISTE_TRABAJO_PROFESIONAL As String = "21"
    Public Const CODIGO_ERROR_NO_EXISTE_CODIGO_ENVIO As String = "22"
    Public Const CODIGO_ERROR_PROBLEMA_DATOS_TRABAJO_PROFESIONAL As String = "23"
    Public Const CODIGO_ERROR_NO_EXISTE_ARCHIVO As String = "24"
    Public Const CODIGO_ERROR_CODIGO_DESCARGA As String = "25"
    Public Const CODIGO_ERROR_NO_EXISTE_CODIGO_EXPEDIENTE As String = "26"
    Public Const CODIGO_ERROR_ARCHIVO_NO_DESCARGABLE As String = "27"
    Public Const CODIGO_ERROR_COLECCION_ARCHIVOS_VACIA As String = "28"

#End Region

#Region "Especializaciones expedientes y colegiados"
    ''' <summary>
    ''' Fixed ids of the template case file (8) and the template member (1). Code comparing against
    ''' them treats those two records differently from all other ids.
    ''' </summary>
    Public Const ID_EXPEDIENTE_MOLDE As Integer = 8
    Public Const ID_COLEGIADO_MOLDE As Integer = 1
#End Region

#Region "Enumerados"

    Public Enum SEI_Documentos_Descargables As Integer
        NoDescargable
        Descargable
        Todos
    End Enum

    Public Enum SEI_Documentos_Descargados As Integer
        NoDescargado
        Descargado
        Todos
    End Enum
#End Region

#Region "Enumeraciones"
    ''' <summary>
    ''' The series are numbered 1 to 7, so 0 is not a member. An uninitialised variable of this type
    ''' holds 0.
    ''' </summary>
    Public Enum TiposCVESeries As Integer
        ''' <summary>Certificados digitales con CVE</summary>
        CertColegiacion = 1
        ''' <summary>Certificados digitales con CVE</summary>
        CertCursos = 2
        ''' <summary>Archivos digitales con CVE</summary>
        ArchivosDigitales = 3
        ''' <summary>Certificados digitales con CVE</summary>
        CertProyectos = 4
        ''' <summary>Libro de Ordenes y Asistencias digiatable</summary>
        LibroOrdenes = 5
        ''' <summary>Libro de Incidencias digiatable</summary>
        LibroIncidencias = 6
        VisadoWeb = 7
    End Enum

    ''' <summary>
    ''' Fisico = 1 and Digital = 2. TratamientoFormato.Telematico further down also uses 1, but it
    ''' is a separate type, so a stored 1 has to be read through the enum it was written from.
    ''' </summary>
    Public Enum TratamientoFormatoDocumento
        Fisico = 1
        Digital = 2
    End Enum

    Public Enum TiposHash As Integer
        MD5 = 1
        SHA1 = 2
    End Enum

    ''' <summary>
    ''' Values 1 to 4 name the roles given in the trailing comments. SinAgrupacion is 5, not 0, so a
    ''' default-initialised value of 0 is neither a role nor SinAgrupacion.
    ''' </summary>
    Public Enum TiposAgrupaciones
        DocProy = 1                  'Proyectista actual del Documento
        DocDirProy = 2               'Director de proyecto del Documento
        DocProyDem = 3               'Proyectista demandante del Documento
        DocDirDem = 4                'Director de proyecto demandante del Documento
        SinAgrupacion = 5
    End Enum

    Public Enum Tipo_Calculo_Grupos_Tematicos As Integer
        Edificacion_Variable = 1
        Derrubo = 2
        Urbanizacion = 3
        Planeamento = 4
    End Enum

    ''' <summary>
    ''' Starts at ID_TIPO_MINIMO_NUEVAS_FUNCIONES = 30 and skips 35. Converting 35 to this type
    ''' gives a value with no name, and its ToString returns "35".
    ''' </summary>
    Public Enum NuevasFuncionesDeColegiado
        Proyectista = 30
        DirectorObra = 31
        DirectorEjec = 32
        CoordinadorCSS = 33
        Promotor = 34
        OtrosTecnicos = 36
        CoordinadorSeguridadSalud = 37
    End Enum

    Public Enum TiposBorrado
        BorradoDeDocumento = 1
        BorradoDeExpediente = 2
    End Enum

    ''' <summary>
    ''' These are sequential codes, not bit flags. For example, 0 Or 1 gives 1, not
    ''' IncidenciasAdministrativasYTecnicas = 2, so the combined case must be assigned directly.
    ''' </summary>
    Public Enum TiposIncidencias
        IncidenciasAdministrativas = 0
        IncidenciasTecnicas = 1
        IncidenciasAdministrativasYTecnicas = 2
    End Enum

    ''' <summary>
    ''' Trace statuses run 1 to 7 with no 0 member. A default-initialised value therefore matches
    ''' none of the cases described in the summaries.
    ''' </summary>
    Public Enum EstatusTraza
        ''' <summary>Documento añadido a la entrega, archivo nuevo</summary>
        Anhadida = 1
        ''' <summary>Documento importado de la ultima entrega</summary>
        Importada = 2
        ''' <summary>Está sustituyendo (desmarcando el archivo si la entrega no se realiza) a un documento importado de la última entrega </summary>
        SustituyendoImportada = 3
        ''' <summary>Estaba importado o se subió de nuevo y ha sido sustituido por un documento existente en repositorio (otra nueva revisión o se ha restaurado el archivo sustituído tras sutituirse el actual) </summary>
        Sustituida = 4
        ''' <summary>Estaba marcado y ha sido desmarcado por el agente </summary>
        Excluida = 5
        ''' <summary>Ha sido sustituido por otro documento y no ha sido restaurado el sustituido, así que se ha recuperador una versión anterior (se excluye para que no entre en la entrega actual</summary>
        Sustituyo_Importada_En_Anterior_Entrega_Y_Ahora_Esta_Excluida_Tras_Restaurar_Importada_En_Actual_Entrega = 6
        ''' <summary>Archivos incorporados en cada serie (CFO, ESS)</summary>
        Tramitada = 7
    End Enum

#End Region

#Region "Enumeración Estados Documentos"

    ''' <summary>
    ''' Shares many stage names with EstadosWorkflow but not their numbers. Up to
    ''' AprobadoAdministrativo, the workflow value is this one plus 3: Entregado is 2 here and 5
    ''' there, AprobadoAdministrativo is 17 here and 20 there. After that the two diverge, since
    ''' EstadosWorkflow puts EsperandoATramitar at 21, making Tramitado 18 here and 22 there.
    ''' Convert between them by stage, not by adding an offset.
    ''' </summary>
    Public Enum EstadosDocumento
        Preentrega = 0
        PendienteRevision = 1
        Entregado = 2
        IncorporadoAGestion = 3
        Registrado = 4
        EnTramite = 5
        PendienteAprobadoTecnico = 6
        PendienteModificacionTecnica = 7
        NoAprobadoTecnico = 8
        AprobadoTecnico = 9
        PendienteBaremacion = 10
        Baremado = 11
        PendienteDatosEconomicos = 12
        DatosEconomicosIntroducidos = 13
        PendienteAprobadoAdministrativo = 14
        PendienteModificacionAdministrativa = 15
        NoAprobadoAdministrativo = 16
        AprobadoAdministrativo = 17
        Tramitado = 18
        CertificacionesRealizadas = 19
        PreparadoParaRetirar = 20
        Pagado = 21
        Retirado = 22
        Almacenado = 23
        ''' <summary>States the workflow's actions and transitions (SolteVan.ComponentesDeServidor.Workflow) also record and check.</summary>
        PendienteRevisarEntrega = 24
        PendienteFirmarElectronica = 25
        PendienteFirmarElectronica2 = 26
        RetiradoPendientePagar = 27
        RetiradoNoPendienteDePago = 28
        ''' <summary>
        ''' The numbering jumps from RetiradoNoPendienteDePago = 28 to EsperandoATramitar = 31, so
        ''' 29 and 30 have no name in this type.
        ''' </summary>
        EsperandoATramitar = 31
        EsperandoARetirar = 32
        EsperandoAAlmacenar = 33
        PendienteDeSellar = 34
        CertificacionesRealizadasCopiaColegial = 35
        PendienteDeSellarCopiaColegial = 36
        EsperandoARecuperarAlmacen = 37
        RecuperadoAlmacen = 38
        Otros = 39
        enRegistrado = 40
        ''' <summary>Approved with incidents, and registered (TorneRa's start panel lists it).</summary>
        AprobadoPeroConIncidenciasYRegistro = 41
        ''' <summary>
        ''' Correcta has the same value, 41, as the member above. Both names compare equal to a
        ''' stored 41, and converting 41 back to a name can return either of them.
        ''' </summary>
        Correcta = 41
        Renovada = 42
        Interterritorial = 43
        ComprobacionAdministrativa = 44
        RecusoIncorrectoReposicion = 45
        RecursoIncorrecteReposicio = 46
        Retenido = 47
        AceptadoTecnico = 48
        FinalizadoTecnico = 49
        enCorreccion = 50
        enDigitalSinOriginalPap = 51
        Notificado = 52
        DigitalCompletado = 53
        Pendiente = 54
        Emitido = 55
        EnTramitacionColegial = 56
        VisadoObservaciones = 57
        Visado = 58
        ''' <summary>Named by the client's avisos screens (SolteVan.EvlaRex.Avisos).</summary>
        AvisoConsultaInterna = 59
        DocFirmadoEnConforme = 60
        Renunciado = 61
        ''' <summary>Sealed on the day the fees are collected (the client's GestionEconomica and ColasTrabajo).</summary>
        Sellado = 62
        ''' <summary>Named by the client's work queues (SolteVan.EvlaRex.ColasTrabajo).</summary>
        AlmacenadoFinal = 63
        ConfirmacionRevisionAdmin = 64
        ContabilidadComprobada = 65
        EnProceso = 66
        PedidoFechaConsultaContable = 67
        PendienteDatosEconomicosIntroducidos = 68
        PendienteRegistrar = 69
        PendienteRevisionAdministrativa = 70
        PendienteTramitar = 71
        PresentadoRevisionAdministrativa = 72
        RegistradoDevuelto = 73
        RetenidoAdm = 74
        RetenidoTecnico = 75
        RetiradoFinal = 76
        RetiradoObra = 77
        Sellado_firmar = 78
    End Enum

#End Region

#Region "Enumeración Estados Workflow"

    ''' <summary>
    ''' Starts at 3, so 0 to 2 name no workflow state here, unlike EstadosDocumento, whose
    ''' Preentrega is 0.
    ''' </summary>
    Public Enum EstadosWorkflow
        Preentrega = 3
        PendienteDeRevisar = 4
        Entregado = 5
        IncorpadoAGestion = 6
        Registrado = 7
        EnTramite = 8
        PendienteAprobadoTecnico = 9
        PendienteModificacionTecnica = 10
        NoAprobadoTecnico = 11
        AprobadoTecnico = 12
        PendienteBaremacion = 13
        Baremado = 14
        PendienteDatosEconomicos = 15
        DatosEconomicosIntroducidos = 16
        PendienteAprobadoAdministrativo = 17
        PendienteModificacionAdministrativa = 18
        NoAprobadoAdministrativo = 19
        AprobadoAdministrativo = 20
        ''' <summary>
        ''' EsperandoATramitar = 21 comes before Tramitado = 22 here. In EstadosDocumento the order
        ''' is reversed: Tramitado is 18 and EsperandoATramitar is 31.
        ''' </summary>
        EsperandoATramitar = 21
        Tramitado = 22
        CertificacionesOficialesRealizadas = 23
        PreparadoParaRetirar = 24
        EsperandoARetirar = 25
        EsperandoAAlmacenar = 26
        RetiradoPendientePagar = 27
        Retirado = 28
        Almacenado = 29
        PendienteSellar = 30
        CertificacionesRealizadasCopiaColegial = 31
        PendienteSellarCopiaColegial = 32
        EsperandoARecuperarAlmacen = 33
        RecuperadoAlmacen = 34
        Expedientes = 35
        ''' <summary>Named by the client's work queues (SolteVan.EvlaRex.ColasTrabajo).</summary>
        Almacen_Colegio_para_archivar = 36
        Archivo_ArchivarDocOriginal = 37
        ColaRetirado = 38
        ESTADO_ALMACENADO = 39
        ESTADO_BAREMADO = 40
        ESTADO_EMITIDO = 41
        ESTADO_EN_REVISION_TECNICO = 42
        ESTADO_EN_TRAMITE = 43
        ESTADO_INCORPORADO_A_GESTION = 44
        ESTADO_NO_TRATADO = 45
        ESTADO_PAGADO = 46
        ESTADO_PAHO_A_BAREMO = 47
        ESTADO_PRE_INCORPORADO_A_GESTION = 48
        ESTADO_RETIRADO = 49
        ESTADO_RETIRADO_FINAL = 50
        ESTADO_REVISION_TECNICA_FINALIZADA = 51
        Flujo_Pendiente_Visar = 52
        Flujo_Pendiente_Visar_Retenido = 53
        PedidoRetenidoSinCerrar = 54
        PedidoSinCerrar = 55
        PendienteModifTecnica = 56
        Reprogramado = 57
        Sellado = 58
        SellarCopias = 59
        Visado = 60
    End Enum

#End Region

#Region "Estados que pueden derivarse de una aprobación técnica del documento"
    ''' <summary>
    ''' Together with EstadosDocumentoNoAprobadoTecnico, these values cover 24 to 30 once each. The
    ''' approvals take 24, 25, 26 and 30, and the denials take 27, 28 and 29, so a value in that
    ''' band belongs to exactly one of the two types.
    ''' </summary>
    Public Enum EstadosDocumentoAprobadoTecnico
        VisadoEfectosReglamentarios = 24
        VisadoConObservaciones = 25
        VisadoJuntaDirectiva = 26
        VisadoConObservacionesJuntaDirectiva = 30
    End Enum

    Public Enum EstadosDocumentoNoAprobadoTecnico
        DenegadoAprobadoTecnico = 27
        DenegadoAprobadoTecnicoJuntaDirectiva = 28
        DenegadoAprobadoTecnicoAnulacionDocumento = 29
    End Enum

#End Region

#Region "Parámetros de Copias Autenticadas"

    ''' <summary>
    ''' The statuses run 0 to 5, so a default-initialised value reads as Registrada. The last member
    ''' is written [Error] because Error is a Visual Basic keyword; code refers to it as
    ''' CopiaAutenticadaEstatus.Error.
    ''' </summary>
    Public Enum CopiaAutenticadaEstatus
        Registrada = 0
        Pendiente = 1
        AProcesar = 2
        Procesada = 3
        NoVerificado = 4
        ''' <summary>A copy whose processing failed (032 FormDocumentacionCopiaAutenticada marks it so).</summary>
        [Error] = 5
    End Enum

    ''' <summary>
    ''' SinEspecificar = 0 is what a default-initialised value holds. Every other type is a
    ''' two-letter code from 1 to 8.
    ''' </summary>
    Public Enum CopiaAutenticadaTipos
        SinEspecificar = 0
        LO = 1
        LI = 2
        CP = 3
        RA = 4
        PP = 5
        RT = 6
        PC = 7
        CN = 8
    End Enum

    ''' <summary>
    ''' The trailing comments give the meaning of values 1 to 3. SinEspecificar = 0 is the default,
    ''' and EnvioAEAT = 4 follows them.
    ''' </summary>
    Public Enum CopiaAutenticadaTramites
        SinEspecificar = 0
        En = 1 'ENTREGA
        Ta = 2 'TRAMITACION
        Tt = 3 'REANALISIS TOMA DE TEXTOS
        ''' <summary>Sending to the tax agency (AEAT), the next step 032 FormDocumentacionCopiaAutenticada gives some copies.</summary>
        EnvioAEAT = 4
    End Enum

#End Region

    ''' <summary>
    ''' The action filter of the WebCe case-file search: TODOS leaves the list unfiltered; a higher
    ''' value names the filter that WebCeAplicarFiltroAccion applies.
    ''' </summary>
    Public Enum FiltroAccionWebCeBusquedaExpedientes As Byte
        TODOS = 0
    End Enum

#Region "XML Parámetros cobro"
    ''' <summary>
    ''' XML element names are case-sensitive, so a document must use exactly "Pagos", "Cobros" and
    ''' the other texts here. For example, "pagos" would not match.
    ''' </summary>
    Public Const XML_NODE_PAGOS As String = "Pagos"
    Public Const XML_NODE_COBROS As String = "Cobros"
    Public Const XML_NODE_OTROS As String = "Otros"
    Public Const XML_NODE_DATOS As String = "Datos"
    Public Const XML_NODE_APAREJADORES As String = "Aparejadores"
    Public Const XML_NODE_ENTIDAD As String = "DatosEntidad"
    Public Const XML_NODE_PERSONA As String = "DatosPersona"
    Public Const XML_NODE_ORGANISMO As String = "DatosOrganismo"
    Public Const XML_NODE_BANCO As String = "DatosBanco"
    Public Const XML_NODE_OFICINA As String = "DatosOficina"
    Public Const XML_NODE_COLEGIO As String = "DatosColegio"
    Public Const XML_NODE_DELEGACION As String = "DatosDelegacion"
#End Region

#Region "XML Atributos y nombres de los nodos XML"
    ''' <summary>
    ''' Chr(34) is the double-quote character, so this constant reads &lt;?xml version="1.0"
    ''' encoding="ISO-8859-1"?&gt;. Text written after it must really be encoded as ISO-8859-1;
    ''' otherwise a parser that trusts the declaration misreads accented characters such as the ñ in
    ''' Coruña.
    ''' </summary>
    Public Const XML_ENCODING As String = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "ISO-8859-1" & Chr(34) & "?>"
    Public Const XML_NODE_CERTIFICADO As String = "Certificado"
    Public Const XML_NODE_DATOS_GENERALES As String = "DatosGenerales"
    Public Const XML_NODE_DATOS_PERSONALES As String = "DatosPersonales"
    Public Const XML_NODE_ATRIBUTOS As String = "Atributos"
    Public Const XML_NODE_ATRIBUTO As String = "Atributo"
    Public Const XML_NODE_DOMICILIOS As String = "Domicilios"
    Public Const XML_NODE_DOMICILIO As String = "Domicilio"
    ''' <summary>
    ''' The two XML_ATRIBUTO_ constants name attributes, not elements. The text of this one is
    ''' desde_estudio, which differs from its constant name.
    ''' </summary>
    Public Const XML_ATRIBUTO_DESDE_TORNERA As String = "desde_estudio"
    Public Const XML_ATRIBUTO_FECHA_EXPORTACION As String = "fecha"

    ''' <summary>
    ''' List and item elements are separate constants, such as Tarifas and Tarifa or Tipologias and
    ''' Tipologia. Each level of the XML has to use the matching one.
    ''' </summary>
    Public Const XML_NODE_EXPORTACION As String = "ExportacionDatos"
    Public Const XML_NODE_EXPEDIENTE As String = "Expediente"
    Public Const XML_NODE_DATOS_EXPEDIENTE As String = "DatosExpediente"
    Public Const XML_NODE_DATOS_ADICIONALES As String = "DatosAdicionales"
    Public Const XML_NODE_EXPEDIENTES_RELACIONADOS As String = "ExpedientesRelacionados"
    Public Const XML_NODE_EXPEDIENTE_RELACIONADO As String = "ExpedienteRelacionado"
    Public Const XML_NODE_DOCUMENTOS As String = "Documentos"
    Public Const XML_NODE_TARIFAS As String = "Tarifas"
    Public Const XML_NODE_TARIFA As String = "Tarifa"
    Public Const XML_NODE_TIPOLOGIAS As String = "Tipologias"
    Public Const XML_NODE_TIPOLOGIA As String = "Tipologia"

    Public Const XML_NODE_LIBRO_ORDENES As String = "LibroOrdenes"
    Public Const XML_NODE_ORDEN As String = "Orden"

    Public Const XML_NODE_LIBRO_INCIDENCIAS As String = "LibroIncidencias"
    Public Const XML_NODE_INCIDENCIAS As String = "Incidencias"
    Public Const XML_NODE_INCIDENCIA As String = "Incidencia"
    Public Const XML_NODE_DETALLES_INCIDENCIA As String = "DetallesIncidencia"

    Public Const XML_NODE_CARPETAS As String = "Carpetas"
    Public Const XML_NODE_CARPETA As String = "Carpeta"
    Public Const XML_NODE_OBJETOS_AVISABLES As String = "ObjetosAvisables"
    Public Const XML_NODE_OBJETO_AVISABLE As String = "ObjetoAvisable"
    Public Const XML_NODE_DOCUMENTO As String = "Documento"
    Public Const XML_NODE_DATOS_DOCUMENTO As String = "DatosDocumento"
    Public Const XML_NODE_DOCUMENTOS_RELACIONADOS As String = "DocumentosRelacionados"
    Public Const XML_NODE_DATOS_COMPLEMENTARIOS As String = "DatosComplementarios"
    Public Const XML_NODE_PARTICIPANTES As String = "Participantes"
    Public Const XML_NODE_ESTRUCTURA_DOCUMENTAL As String = "EstructuraDocumental"
    Public Const XML_NODE_DATOS_ESTRUCTURA As String = "DatosEstructura"
    Public Const XML_NODE_ENTREGAS As String = "Entregas"
    Public Const XML_NODE_ENTREGA As String = "Entrega"
    Public Const XML_NODE_DIRECTORIO As String = "Directorio"
    Public Const XML_NODE_ARCHIVOS As String = "Archivos"
    Public Const XML_NODE_ESTRUCTURA_ARCHIVO As String = "EstructuraArchivo"
    Public Const XML_NODE_ARCHIVO As String = "Archivo"
    Public Const XML_NODE_DATOS_ARCHIVO As String = "Archivo"
    Public Const XML_NODE_DIRECTORIO_BORRADO As String = "DirectorioBorrado"
    Public Const XML_NODE_ARCHIVO_BORRADO As String = "ArchivoBorrado"
    Public Const XML_NODE_ESTRUCTURA As String = "Estructura"
    Public Const XML_NODE_TITULO As String = "Titulo"
    Public Const XML_NODE_DATOS_TECNICOS As String = "DatosTecnicos"
    Public Const XML_NODE_INFO_ECONOMICA As String = "InfoEconomica"
    Public Const XML_NODE_SEGURIDAD_Y_SALUD As String = "SeguridadYSalud"
    Public Const XML_NODE_CERTIFICADO_FINAL_DE_OBRA As String = "CertificadoFinalDeObra"
    Public Const XML_NODE_INFO_ENTREGA As String = "InfoEntrega"
    Public Const XML_NODE_ESTADOS As String = "Estados"
    Public Const XML_NODE_ESTADO As String = "Estado"
    Public Const XML_NODE_FUNCIONES As String = "Funciones"
    Public Const XML_NODE_FUNCION As String = "Funcion"
    ''' <summary>
    ''' The element text is "ArquitectoVisado", not the constant's name. Documents are matched on
    ''' the text, so renaming the constant leaves the XML unchanged.
    ''' </summary>
    Public Const XML_NODE_VISADOR As String = "ArquitectoVisado"
    Public Const XML_NODE_DATOS_ARQUITECTO_DOC As String = "DatosArquitectoDoc"
    Public Const XML_NODE_DELEGACION_TRAMITE As String = "DelegacionTramite"
    Public Const XML_NODE_DELEGACION_ECONOMICA As String = "DelegacionEconomica"

    Public Const XML_NODE_ELEMENTO_FIRMADO As String = "ElementoFirmado"
    Public Const XML_NODE_FIRMAS_DOCUMENTO As String = "FirmasDocumento"
    Public Const XML_NODE_FIRMAS_ARCHIVO As String = "FirmasArchivo"
    Public Const XML_NODE_FIRMA As String = "Firma"
    Public Const XML_NODE_AUTORES As String = "Autores"
    Public Const XML_NODE_AUTOR As String = "Autor"

    Public Const XML_NODE_COLEGIADOS As String = "Colegiados"
    Public Const XML_NODE_COLEGIADO As String = "Colegiado"
    Public Const XML_NODE_ARQUITECTOS As String = "Arquitectos"
    Public Const XML_NODE_ARQUITECTO As String = "Arquitecto"
    Public Const XML_NODE_DATOS_ARQUITECTO As String = "DatosArquitecto"
    Public Const XML_NODE_ENCARGANTES As String = "Encargantes"
    Public Const XML_NODE_ENCARGANTE As String = "Encargante"
    Public Const XML_NODE_DATOS_ENCARGANTE As String = "DatosEncargante"
    Public Const XML_NODE_REPRESENTANTE As String = "Representante"
    Public Const XML_NODE_DATOS_REPRESENTANTE As String = "DatosRepresentante"
    Public Const XML_NODE_BAJAS As String = "Bajas"

    Public Const XML_NODE_FASES As String = "Fases"
    Public Const XML_NODE_FASE As String = "Fase"
    Public Const XML_NODE_DATOS_FASE As String = "DatosFase"

    Public Const XML_NODE_BAREMACIONES As String = "Baremaciones"
    Public Const XML_NODE_BAREMACION As String = "Baremacion"
    Public Const XML_NODE_SUPERFICIES_BAREMACION As String = "SuperficiesBaremacion"
    Public Const XML_NODE_SUPERFICIES As String = "Superficies"
    Public Const XML_NODE_SUPERFICIE As String = "Superficie"
    Public Const XML_NODE_DATOS_BAREMACION As String = "DatosBaremacion"
    Public Const XML_NODE_BAREMACION_FASES As String = "BaremacionFases"
    Public Const XML_NODE_BAREMACION_GENERICA As String = "BaremacionGenerica"
    Public Const XML_NODE_PARAMETRO As String = "Parametro"
    Public Const XML_NODE_DOCUMENTOS_BAREMACION As String = "DocumentosBaremacion"

    Public Const XML_NODE_VIVIENDAS As String = "Parametro"
    Public Const XML_NODE_BAREMACION_OTROS_TRABAJOS As String = "BaremacionOtrosTrabajos"


    ''' <summary>
    ''' Three separate surface elements, one each for the plain, the structure and the case-file
    ''' variants. Each must be read and written under its own name.
    ''' </summary>
    Public Const XML_NODE_DATOS_SUPERFICIE As String = "DatosSuperficie"
    Public Const XML_NODE_DATOS_SUPERFICIE_ESTRUCTURA As String = "DatosSuperficieEstructura"
    Public Const XML_NODE_DATOS_SUPERFICIE_EXPEDIENTE As String = "DatosSuperficieExpediente"


    Public Const XML_NODE_OTROS_CONCEPTOS As String = "OtrosConceptos"

#End Region

#Region "Constantes que nombran los componentes de RegistroDocumental"
    ' Names the files use and that this module did not declare. Values follow the callers where they
    ' show one; elsewhere they are numbered in the order the callers use them, 0 for none.

    ''' <summary>The server components' TORNERA flag (the program runs as TorneRa).</summary>
    Public ReadOnly Property TORNERA As Boolean
        Get
            ' Each read forwards to the server components' constant and keeps no copy of its own.
            ' Code using this property therefore sees whatever value that member returns at the
            ' moment of the call.
            Return ComponentesDeServidor.Constantes.TORNERA
        End Get
    End Property

    ''' <summary>The server components' filter of the web drafts.</summary>
    Public ReadOnly Property FILTRO_EXCLUIR_BORRADORES_WEBCE As String
        Get
            ' Forwards to the server components' filter on each read, in the same way as TORNERA
            ' above.
            Return ComponentesDeServidor.Constantes.FILTRO_EXCLUIR_BORRADORES_WEBCE
        End Get
    End Property
    ''' <summary>The start of the names the methods give themselves in their traces.</summary>
    Public Const CLASS_NAME_BASE As String = "SolteVan.ComponentesDeServidor.RegistroDocumental."
    ''' <summary>The logical database of the program.</summary>
    Public Const DBCentral As String = "DBCentral"
    ''' <summary>Document type of the work entered as visado with archive conditions.</summary>
    Public Const ENTRADO_VISADO_ACTUACIONES_CON_CONDICIONES_DE_ARCHIVO As Integer = 1

    Public Enum ClasesDeNodos
        TipoDocumento = 1
    End Enum

    ''' <summary>The provinces of the delegations: an address id starts with its province code.</summary>
    Public Enum DelegacionGalicia
        ''' <summary>
        ''' An address id is matched to its delegation by its first two digits. For example, an id
        ''' starting with 36 maps to Pontevedra and one starting with 15 maps to Coruña.
        ''' </summary>
        Coruña = 15
        Lugo = 27
        Ourense = 32
        Pontevedra = 36
    End Enum

    ''' <summary>
    ''' EstadosDocumentos, Estados_Documentos and EstadosDocumento are three distinct types with
    ''' overlapping values. For example, 1 is PendienteDeFirmar here,
    ''' Documento_Visado_Preparado_Firma_electronica in Estados_Documentos and PendienteRevision in
    ''' EstadosDocumento, so the type a number came from decides its meaning.
    ''' </summary>
    Public Enum EstadosDocumentos
        PendienteDeFirmar = 1
        PendienteDeFirmarP = 2
        PendienteRevisarTecnicamente = 3
        RevisadoTecnicamente = 4
    End Enum

    Public Enum EstadosVerificado
        Verde = 1
    End Enum

    Public Enum Estados_Documentos
        Documento_Visado_Preparado_Firma_electronica = 1
        Documento_Corregido_Preparado_Firma_Electronica = 2
        Documento_Corregido_Autorizado = 3
    End Enum

    ''' <summary>Languages, numbered as Generic.Resources.LanguagesClass.Languages; Sistema is none.</summary>
    Public Enum Idiomas
        ''' <summary>
        ''' Sistema = 0 is also what a new, default-initialised Idiomas variable holds.
        ''' </summary>
        Sistema = 0
        Castellano = 1
    End Enum

    Public Enum ObjetoInicioProceso
        RenunciaCargoColegiado = 1
    End Enum

    Public Enum TipoEntidadDocumento
        EncDocumento = 1
        ProfDocumento = 2
    End Enum

    Public Enum TiposAccesosObjetoInicioProceso
        PROCESOACTUALIZACIONAUTOMATICO = 1
    End Enum

    Public Enum TiposArchivoParaDescargar
        Archivos = 1
        ArchivosYSubapretos = 2
        MarcadoComoDefinitivo = 3
        SoloArchivos = 4
    End Enum

    Public Enum TiposAvisos
        Defuncion = 1
    End Enum

    ''' <summary>
    ''' The member types are numbered 1 to 6. externo is spelled in lower case, and references must
    ''' use that exact name.
    ''' </summary>
    Public Enum TiposColegiado
        CLG_COLECTIVO = 1
        CLG_TEMPORAL = 2
        SOCIEDAD = 3
        OtroColegio = 4
        UECAC = 5
        externo = 6
    End Enum

    ''' <summary>
    ''' NoObligado = 0 and Obligado = 1, which is the same 0/1 layout as TiposNumericosSINO below.
    ''' </summary>
    Public Enum TiposColegiadoObligado
        NoObligado = 0
        Obligado = 1
    End Enum

    Public Enum TiposDelegaciones
        dtDtGeneral = 1
    End Enum

    Public Enum TiposDocumentosTiposImpresos
        EstudiosTecnicosyProyectos = 1
        autorizacionLicenciasObras = 2
        licenciasObras = 3
    End Enum

    ''' <summary>
    ''' NO = 0 and SI = 1. In Visual Basic, CInt(True) is -1, so a Boolean should become one of
    ''' these values through If(flag, SI, NO), not through a numeric conversion.
    ''' </summary>
    Public Enum TiposNumericosSINO
        NO = 0
        SI = 1
    End Enum

    Public Enum Tipos_Incidencias_Incidencias
        Abogacia_no_autoriza_firmar_acta_apertura = 1
    End Enum

    Public Enum TratamientoFormato
        Telematico = 1
    End Enum

    Public Enum iTiposDeDomicilio
        DomicilioNotificacion = 1
    End Enum

    Public Enum iTiposModulos
        Economico = 1
    End Enum

    Public Enum tiposDSVisapages
        Consorcio = 1
    End Enum

    Public Enum tiposSanciones
        Visado = 1
    End Enum

#End Region

End Module
