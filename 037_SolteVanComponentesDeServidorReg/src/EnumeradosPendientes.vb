' The enumerations and constants that the files of this part name and that no file declares: the
' members are those the callers use. Their values follow the callers where they show one (the
' language numbers of Generic.Resources.LanguagesClass.Languages, the logical database name "DBCentral");
' elsewhere they are numbered in the order the callers use them, 0 for the member that means none.

Public Enum BooleanInteger
    ''' <summary>
    ''' Converting a member to Integer gives 0 or 1, and a BooleanInteger variable that is never
    ''' assigned holds False.
    ''' </summary>
    [False] = 0
    [True] = 1
End Enum

' The Retiene value that dbCmdSelectDatosXMLIncidencias filters on: incidences retain, observations do not.
Public Enum ClsDocumento
    Observaciones = 0
    Incidencias = 1
End Enum

''' <summary>Names of ConstantesConfiguracion.</summary>
Public NotInheritable Class ConstantesConfiguracion
    ''' <summary>
    ''' This holds the same text as DataBaseEnum.DBCentral and as the literal that BorrarEntrega
    ''' passes to Database.Item. All three name one database, so change them together.
    ''' </summary>
    Public Const DATABASE_CENTRAL As String = "DBCentral"
End Class

''' <summary>Names of DataBaseEnum.</summary>
Public NotInheritable Class DataBaseEnum
    ''' <summary>
    ''' This is a second name for the same logical database as
    ''' ConstantesConfiguracion.DATABASE_CENTRAL. Both constants hold equal text, so either can
    ''' stand where a database name string is expected.
    ''' </summary>
    Public Const DBCentral As String = "DBCentral"
End Class

Public Enum DocumentosInterinos
    ''' <summary>
    ''' Its value is 0, so it is also the value of any DocumentosInterinos variable that is never
    ''' assigned.
    ''' </summary>
    SinCambios = 0
End Enum

Public Enum eGrupoTipoTrabajo
    OtrosTrabajos = 1
End Enum

Public Enum EIdiomas
    Gallego = 2
End Enum

Public Enum ENUM_ESTADO_EXPS
    EN_TRAMITE = 1
End Enum

Public Enum EstadosAsistenteNuevoTrabajo
    ModificacionUnicoExpediente = 1
    ModificacionMultiplesExpedientes = 2
    BorrarTrabajos = 3
    RecuperarObservacionesIncidencias = 4
    BorrarTrabajosAbiertos = 5
End Enum

Public Enum EstadosDescarga
    NoTramitado = 1
    TecnicoSinAutorizar = 2
    NoAutorizado = 3
    NoAdaptadoProtocolo = 4
End Enum

Public Enum EstadosDiligenciaPreviaCOAATINFORMACION
    NoExistePropuestaTrabajosAdicionales = 1
    EnTramitacion = 2
    Realizado = 3
    DevueltoAlColegiado = 4
End Enum

Public Enum EstadosTramites
    Revision_Administrativa = 1
End Enum

Public Enum eTbTipoEstructura
    Tipo_Carpeta = 1
    Tipo_Documento = 2
    Tipo_Tabla = 3
End Enum

Public Enum eTipoConceptoFactura
    TCF_ADELANTO_PARA_PAGO_POSTERIOR = 1
End Enum

Public Enum eTipoDomicilio
    Obra = 1
End Enum

Public Enum eTipoEstructura
    ''' <summary>
    ''' The value comes from TiposEstructuras.Entrega as a constant expression. The two members
    ''' therefore compare equal after conversion to Integer, and this one follows the other on each
    ''' build.
    ''' </summary>
    Entrega = TiposEstructuras.Entrega
End Enum

Public Enum eTituloDocumento
    LiquidacionAcademia = 1
End Enum

Public Enum ExpedienteSubfases
    Proyecto_ejecucion = 1
    Encomiendas = 2
End Enum

Public Enum IdiomasBBDD
    Valenciano = 1
End Enum

Public Enum IdiomasPorDefecto
    English = 3
End Enum

Public NotInheritable Class LanguageConstants
    ''' <summary>
    ''' This is a constant taken from the library's Languages.Spanish member and widened to Integer,
    ''' so it tracks that member's number whenever the code is rebuilt.
    ''' </summary>
    Public Const SPANISH_ID As Integer = Generic.Resources.LanguagesClass.Languages.Spanish
End Class

Public Enum ProcesosWorkflow
    RestitucionDocumental = 1
    TramitacionDeExpedientes = 2
End Enum

''' <summary>Names of SequenceKeys.</summary>
Public NotInheritable Class SequenceKeys
    Public Const Expediente As String = "Expediente"
    Public Const Propietario As String = "Propietario"
End Class

Public Enum TipoDomicilio
    EMPLAZAMIENTO = 1
End Enum

Public Enum TipoEstadoCobro
    Cobrado = 1
    SubsanadoReclamado = 2
    ''' <summary>
    ''' It is declared last but is explicitly 0, so an unset TipoEstadoCobro reads as SinEstado;
    ''' declaration order never changes a member's value.
    ''' </summary>
    SinEstado = 0
End Enum

Public Enum TipoFormatoDocumento
    Electronico = 1
End Enum

Public Enum TiposArchivosDocumentos
    IdentificadorDeRenunciadelEncargado = 1
End Enum

Public Enum TiposAyudaTramite
    DescuentoColegioFijo = 1
    DescuentoColegiadoFijo = 2
    DescuentoRefundidoFijo = 3
    DescuentoColegioOficioOficialFijo = 4
    DescuentoColegiadoOficioOficialFijo = 5
    DescuentoRefundidoOficioOficialFijo = 6
End Enum

Public Enum TiposCodigoAutoridadCertificadora
    SinValidar = 0
End Enum

Public Enum TiposConceptoCobrado
    NoDefinido = 0
End Enum

Public Enum TiposConceptosEconomicos
    Encargante = 1
End Enum

Public Enum TiposConfiguracionColegiado
    DescuentoNoSupervisionEstudio = 1
End Enum

Public Enum TiposConfiguraciones
    DatosDelegacion = 1
End Enum

Public Enum TiposdeDocumentos
    Memoria = 1
End Enum

Public Enum TiposDeIdioma
    Castellano = 1
End Enum

Public Enum TiposDireccionesExp
    Emplazamiento = 1
End Enum

Public Enum TiposDocumentacion
    DocumentacionFisica = 1
    Documento = 2
    DocumentacionOpcional = 3
    _100_CARPETA_ESCOBA = 4
End Enum

Public Enum TiposDocumento
    LiquidacionOrdinaria = 1
    LiquidacionInicial = 2
    ConvalidacionParcial = 3
    RenunciaAntesVisado = 4
    ''' <summary>
    ''' The explicit 0 makes SinTipo the value of an unset TiposDocumento, even though it sits
    ''' between members numbered 1 to 5.
    ''' </summary>
    SinTipo = 0
    ''' <summary>
    ''' Without the explicit 5, this member would take the previous value plus one, 0 + 1 = 1, and
    ''' would equal LiquidacionOrdinaria.
    ''' </summary>
    RenunciaFunciones = 5
End Enum

Public Enum TiposDocumentos
    TituloProfesional = 1
End Enum

Public Enum TiposDocumentoValidacion
    ParaAdministracion = 1
End Enum

Public Enum TiposFirmas
    Digital = 1
End Enum

Public Enum TiposMedidas
    Analogico = 1
    ''' <summary>
    ''' The explicit 0 makes Desconocido the value of any unset TiposMedidas.
    ''' </summary>
    Desconocido = 0
End Enum

Public Enum TiposModalidadSellado
    FirmasColegiados = 1
End Enum

Public Enum TiposMotivos
    UrgenciaComunicacion = 1
End Enum

Public Enum tiposPapel
    DgnVisado = 1
End Enum

''' <summary>Names of TiposSecuencias.</summary>
Public NotInheritable Class TiposSecuencias
    Public Const TrabajosProfesional As String = "TrabajosProfesional"
End Class

Public Enum TiposTiTulosDocumentos
    TrabajoSinProducto = 1
End Enum

Public Enum TiposTratamientoFormato
    envio_a_administracion = 1
End Enum

Public Enum TiposVisibilidadSello
    Anexos = 1
End Enum

Public Enum TipoTrabajoFront
    LO = 1
End Enum

Public Enum TpEnvio
    EnviadoElectronicamente = 1
End Enum

Public Enum TratamientoFormatos
    FirmaWEB = 1
End Enum

Public NotInheritable Class ClsDomicilio
    ''' <summary>
    ''' The enumeration is nested, so callers write ClsDomicilio.TipoDeDomicilio.Social; the class
    ''' holds nothing else and only qualifies the name.
    ''' </summary>
    Public Enum TipoDeDomicilio
        Social = 1
    End Enum
End Class

Public NotInheritable Class CommonAttributeValues
    Public Enum Tipo_Grupo_Obra
        Obra_nueva = 1
    End Enum
End Class

Public NotInheritable Class Constantes_Front
    Public Enum TrabajoTareaFrontWebCe
        TIPO_TRABAJOS_ESTADOS_WEBCE = 1
    End Enum
End Class

Public NotInheritable Class Enumeradores
    Public Enum eCategoriaDocumento
        Causant_Facturas = 1
    End Enum
End Class

Public NotInheritable Class NuevoCalculoComplejidad
    Public Enum TiposCalculo
        ObraNueva = 1
        ''' <summary>
        ''' NoDefinido is the unset value. PrimeraOcupacion then needs its explicit 2, because
        ''' otherwise it would take 0 + 1 = 1 and equal ObraNueva.
        ''' </summary>
        NoDefinido = 0
        PrimeraOcupacion = 2
        DeclaracionResponsable = 3
        AperturaYFuncionamiento = 4
    End Enum
End Class

''' <summary>Document types by their title number, which each name ends with.</summary>
Public Enum ENUM_DOCUMENTO_GENERICO
    ''' <summary>
    ''' The values 91 and 97 are each shared by two members, so a comparison cannot tell a pair
    ''' apart. Converting 91 or 97 back to a name yields only one member of the pair, and the
    ''' enumeration does not fix which one.
    ''' </summary>
    CFOInicialPrevisado91 = 91
    ''' <summary>
    ''' This has the same value as CFOInicialPrevisado91. A Select Case that lists both runs only
    ''' the first of their cases.
    ''' </summary>
    ECFODIL91_RevisionDiligenciaCFO = 91
    PeticionDiligenciaVisado95 = 95
    CFOFinalPrevisado96 = 96
    CFOFinalPrevisado97 = 97
    ''' <summary>
    ''' This shares 97 with CFOFinalPrevisado97, just as the pair at 91 share their value.
    ''' </summary>
    ECFOActaFinalVisado97 = 97
    LIBORD124_LibroOrdenes = 124
    LIBORDINCID125_LibroIncidencias = 125
    ECFOInicialVisado213 = 213
    ECFOFINALVisado214 = 214
    PetDiligenciaVisadoCFOFinalVerifObras215 = 215
    VisadoCFODocumental224 = 224
    LIBORD225_LibroOrdenesIXMEVIO = 225
End Enum

Public Enum Fases
    ObraMayorNueva = 1
    Actividad = 2
    ObraMenor = 3
End Enum

Public Enum TiposFunciones
    DireccionDeObra = 1
    InstruccionArchivoDocumental = 2
End Enum

Public Enum Titulos
    Diligencia = 1
End Enum

Public Enum TiposDocumentosTitulos
    Certificacion_Fin_Obra = 1
End Enum
