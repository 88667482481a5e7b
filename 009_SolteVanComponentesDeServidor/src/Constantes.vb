''' <summary>
''' Gathers the shared vocabulary of the server components. It holds string keys for tables,
''' database providers and stored attributes, and numeric ids and enums for aviso series, channels,
''' document, work and folder types, economic codes, entity and person kinds, signature and OCSP
''' results, and the states of CFO diligences and books. Being a Module, each field and constant is
''' shared and can be named without qualification wherever the module is visible, so one number
''' links database rows, server methods and client screens. Const values are copied into each
''' compiled caller, so a caller sees a new value only after a rebuild. The few Public fields
''' (FILTRO_EXCLUIR_BORRADORES_WEBCE, TORNERA, NIF_COLEXIO, DELEGACION_NO_RESIDENTE) are read at run
''' time and any code may reassign them; several enums mirror stored ids, so renumbering a member
''' changes what existing rows mean.
''' </summary>
Public Module Constantes

#Region "Campos Tablas"
    ''' <summary>
    ''' Table and column names that queries reach only through these strings; nothing checks them at
    ''' compile time, so a renamed table or column must be renamed here as well.
    ''' </summary>
    Public Const NOMBRE_TABLA_TIPOS As String = "Tipos_Ultimas_Modificaciones"
    Public Const COLUMNA_NOMBRE_TABLA As String = "Id_Nombre_Tabla"
    Public Const COLUMNA_ULTIMA_ACTUALIZACION As String = "Ultima_Modificacion"
    ''' <summary>
    ''' A single semicolon: a list joined with it splits back on ';', so a name inside such a list
    ''' must not itself contain a semicolon.
    ''' </summary>
    Public Const SEPARADOR_CAMPOS_COLUMNAS_BUSQUEDA_PREDEFINIDA As String = ";"

    ''' <summary>
    ''' Provider keys are compared as text, so the literal, not the constant's name, must match
    ''' wherever a provider is named; two constants with the same literal would select the same
    ''' provider.
    ''' </summary>
    Public Const DBPROVIDER_CENTRAL As String = "DBCentral"
    Public Const DBPROVIDER_CACHE As String = "DBCache"
    Public Const DBPROVIDER_CENTRAL_NAVISION As String = "DBCentralNavision"
    Public Const DBPROVIDER_WEB As String = "DBWEB"
    Public Const DBPROVIDER_LOGIC_EMPRESA As String = "DBLogicEmpresa"
    Public Const DBPROVIDER_LOGIC_EJERCICIO As String = "DBLogicEjercicio"

    ''' <summary>
    ''' A SQL condition padded with a space on both sides so it can be concatenated between other
    ''' clauses without running words together; it keeps rows whose presentado is nonzero or null.
    ''' It is a field, not a Const, so its text is read at run time and one assignment changes it
    ''' for every caller in the process.
    ''' </summary>
    Public FILTRO_EXCLUIR_BORRADORES_WEBCE As String = " (presentado<>0 Or Presentado Is null) "

    ''' <summary>
    ''' Explicit values 1 to 11 with no gap, so 0 names no member; the value is what is stored, so
    ''' members must keep their numbers.
    ''' </summary>
    Public Enum AgrupadoresTipos
        Expediente = 1
        Colegiado = 2
        Encargante = 3
        Persona = 4
        Banco = 5
        Oficina = 6
        Organismo = 7
        Colegio = 8
        Delegacion = 9
        ''' <summary>The office (estudio) of the colegiado, whose addresses TorneRa shows read-only.</summary>
        Estudio = 10
        ''' <summary>Professional offices (despachos), whose new addresses default to the building type.</summary>
        DespachosProfesionales = 11
    End Enum

#End Region

#Region "Operaciones con valores en BBDD"
    Public Enum AmbitosAtributosColegiados

        ProteccionDeDatos = 1
        NovedadesWeb = 2
        NotificacionVisado = 3
        ConcursosUrgentes = 4
        SeccionesWebMiTORTAFEN = 5
        DatosPublicosWeb = 6
        ''' <summary>
        ''' Has no initializer, so it takes DatosPublicosWeb plus one, 7; a valueless member
        ''' inserted before it would take 7 and push this one to 8.
        ''' </summary>
        DatosEditablesColegiado
    End Enum

    ''' <summary>
    ''' Apart from Todas, the values run from 1 to 161 with no gap, so the next free id is 162.
    ''' Enum.GetValues sorts by unsigned magnitude, so Todas (-1) comes out last, after otraEX, not
    ''' first.
    ''' </summary>
    Public Enum ETipoSerie
        Visado = 1
        RetencionAdministracion = 2
        RetencionVisado = 3
        NoticiasCambio = 4
        NoticiasNormativa = 5
        NoticiasConvocatoriaReunion = 6
        NoticiasNuevasPlantillas = 7
        EconomicaDevengoAportaciones = 8
        EconomicaLiquidacion = 9
        EconomicaTransferencia = 10
        DocumentoIncorporadoAGestion = 11
        DocumentoRegistrado = 12
        Facturas = 13
        DocumentoEntregado = 14
        DocumentoPendienteDeRetirar = 15
        EconomicaDevengoMinuta = 16
        EconomicaSegundoDevengoMinuta = 17
        EconomicaTercerDevengoMinuta = 18
        EconomicaSegundoDevengoAportaciones = 19
        EconomicaTercerDevengoAportaciones = 20
        DocumentoPreparadoParaRetirar = 21
        RenunciaTORTAFENAyuntamiento = 22
        RenunciaTORTAFENAyuntamientoAsume = 23
        RenunciaCOAGCOAAT = 24
        RenunciaCOAGCOAATAsume = 25
        RenunciaTORTAFENPropiedade = 26
        RenunciaTORTAFENColegiado = 27
        RevisionObraOficial = 28
        RevisionObraOficialSegundoAviso = 29
        RenunciaOtrosTecnicos = 30
        ExpedienteDocumentosEnTramite = 31
        RevisionObraOficialTercerAviso = 32
        DocumentoDescargadoAdministracion = 33
        SolicitudDiligenciaBELLAREX = 34
        DiligenciaConformeBELLAREX = 35
        DiligenciaNoConformeBELLAREX = 36
        CeseArquitectoPorEncargante = 37
        AcuseRecibo = 38
        LibroOrdenes = 39
        Libroincidencias = 40
        NotificacionCoaatsCfoVisado = 41
        CopiaAutenticada = 42
        ''' <summary>Every series: -1 leaves the series out of the avisos' filters.</summary>
        Todas = -1
        ''' <summary>The series the server's avisos (GestorAvisos, ColaAvisos, Aviso) also send.</summary>
        AvisoPagoVisadoCierreArquitecto = 43
        AvisoRetencionDocumentos = 44
        AvisoRenunciaArquitectoTecnico = 45
        AvisoPagoRenunciaTecnicosRetirarDocumento = 46
        AvisoPagoMinutaAdeudoAEntidad = 47
        AvisoPagoMinutaAEntidad = 48
        SerieA = 49
        SerieB = 50
        SerieC = 51
        AvisoRetencionCFODiligencia = 52
        AvisoDiligenciaPendienteVerOVisar = 53
        IdSerieVisadoProyecto = 54
        IdSerieCertificacionObra = 55
        IdSerieFichaTrabajadorTotal = 56
        IdSerieIdFichaTrabajadorParcial = 57
        AvisoRenunciaArquitectoTecnicoSinVisado = 58
        NotificacionPeticionContinuarConRevisionTecnica = 59
        NotificacionPeticionConfirmacionDocumentacion = 60
        RetencionDocumentacion = 61
        ''' <summary>Named by the client's avisos screens (SolteVan.EvlaRex.Avisos).</summary>
        AAE2_ActuacionesRegistradas = 62
        AAE3_ActuacionesRegistradas = 63
        APM = 64
        ActuacionesPendientesArq = 65
        ActuacionesPendientesArq_AAL3 = 66
        ActuacionesRegistradas = 67
        ActuacionesVisadasArq_30 = 68
        ActualizacionEstadoEntidadManual = 69
        Ambiental = 70
        AperConOP = 71
        AutoresEstudioGeotecnico = 72
        AutorizaDocumento = 73
        AvisoPeq = 74
        AvisoResponsabilidadAudit = 75
        Aviso_de_Baja_No_Presentacion_pago_MUSAAT = 76
        Aviso_de_Baja_Voluntaria_por_la_Junta_de_Gobierno_Propuesta = 77
        CertificadoFinObra = 78
        CertificadoFinalObraModificado = 79
        CertificadoNConVFirmaWeb = 80
        ColegiadoTieneEfectos = 81
        ConsultaAdhQualifiedAudit = 82
        ConsultaRegistroPII = 83
        Correspondencia = 84
        DILIGENCIA = 85
        DILIGENCIA_DOC_CONFORME = 86
        DILIGENCIA_DOC_NO_CONFORME = 87
        DOCUMENTOS_DESCARGADOS = 88
        DocAperConOP = 89
        Documento_Alegaciones = 90
        Documento_Alegaciones_de_clientes_y_compañias_de_seguros_reingreso_rehabilitacion = 91
        Documento_Aviso_Calificacion_Favorable = 92
        Documento_Aviso_Comision_contencion = 93
        Documento_Aviso_Comision_contencionsobre_Baja_No_Presentacion_pago_MUSAAT = 94
        Documento_Aviso_Comision_contencionsobre_Baja_voluntaria = 95
        Documento_Aviso_Renuncia_al_colegiado = 96
        Documento_Aviso_Resolucion_Comision_Deontologica_Protocolo_Sindicaturos_Ratificacion = 97
        Documento_Aviso_baja_por_renuncia_sanidaturos = 98
        Documento_Bajas_Alegaciones_a_la_Deontologica_Resolucion_Baja_Alegaciones_a_la_deontologica = 99
        Documento_Bajas_Alegaciones_a_la_deontologica = 100
        Documento_Bajas_Suspension_Propuesto = 101
        Documento_Designacion_Comision_Contencion_MUSSAT = 102
        Documento_Exposicion_de_personas_con_interes_legitimo_reingreso_rehabilitacion = 103
        Documento_Propuesta_de_Reserva = 104
        Documento_Ratificacion_de_bajas_por_la_Junta_de_Gobierno = 105
        Documento_Resolucion_Citacion_Comision_Deontologia = 106
        Documento_Resolucion_Comision_Deontologica_PROTOCOLO_SINDICATUROS_CALIFIFICACION = 107
        Documento_Resolucion_Desfavorable_Comision_Deontologica_Protocolo_Sindicaturos_Ratificacion = 108
        Documento_Resolucion_Junta_Directiva_de_Reingreso = 109
        Documento_Resolucion_Junta_de_Gobierno_Baja_Realizada_Protocolo_Sindicaturos = 110
        Documento_Resolucion_Reingreso_Rehabilitacion = 111
        Documento_Resolucion_baja_no_presentacion_MUSAAT = 112
        Documento_Valoracion_Solicitud_de_Reingreso = 113
        Documento_Valoracion_y_propuesta_de_resolucion_proceso_de_reingreso = 114
        ELECRegistroPII = 115
        Eco = 116
        Economico = 117
        Economicos_exentos = 118
        ElevProtocol = 119
        ElevProtocolNO_SDS = 120
        FacturacionP = 121
        Generico = 122
        INTERCAMBIO_DE_DOCUMENATACION = 123
        Inc = 124
        Incidencia = 125
        InfoInteresados = 126
        Licencia_apertura = 127
        ListadoPeticDocTrib = 128
        NPSerieA = 129
        Ninguna = 130
        NoAValidReFirWeb = 131
        NoAutorizaDocumento = 132
        NoColegiadoTieneMinutas = 133
        ObraOficial1 = 134
        ObraOficial2 = 135
        ObraOficial3 = 136
        Obra_civil = 137
        PREPARADO = 138
        PROTOCOLO_DE_SINDICATUROS = 139
        PreguntasAudited = 140
        PrevioVisadoDesdeEntidad = 141
        Primera_Ocupacion = 142
        PropuestaResol = 143
        PropuestaResolNO_SDS = 144
        ProyectoModificado = 145
        QuejaPeticInfoCerr = 146
        QuejaPeticInfoPend = 147
        RenunRetir = 148
        RevocNoResponsable = 149
        SerieAvisoCeseArquitecto = 150
        SerieAvisoCeseRenuncia = 151
        SerieAvisoRecepcionOficiodePago = 152
        SerieAvisoSubsanaciones = 153
        SerieCartaFinObra = 154
        SerieFactura = 155
        SerieRenuncia = 156
        TramitesEntrada = 157
        TraslInoperante = 158
        Urbanismo = 159
        VisConsultaADHAudited = 160
        otraEX = 161
    End Enum


    ''' <summary>
    ''' No initializers, so Colegiados is 0, Encargantes 1 and Otros 2; the position is the number,
    ''' so a new receiver must be appended, not inserted.
    ''' </summary>
    Public Enum EReceptoresAvisosManuales
        Colegiados
        Encargantes
        Otros
    End Enum

    ''' <summary>
    ''' Declared without an As clause, so its type comes from the literal 2, an Integer; 2 is also
    ''' TiposEstatusPagos.Moroso.
    ''' </summary>
    Public Const CODIGO_COLEGIADO_MOROSO_AVISAR = 2


    ''' <summary>
    ''' Declared out of numeric order. [Enum].GetValues returns members sorted by value, so
    ''' TorneRa (5) comes before SMS (6). TorneRa is also 5 in TiposCanales.
    ''' </summary>
    Public Enum ETipoCanal
        ''' <summary>
        ''' Values 1 to 16 are all taken with no gap, so the next free channel id is 17.
        ''' </summary>
        ContactoHablado = 1
        Fax = 2
        CorreoElectronico = 3
        CorreoOrdinario = 4
        SMS = 6
        TorneRa = 5
        ''' <summary>The channels the server's avisos also name: bulk printing and the web ones.</summary>
        IdCanalImpresionMasiva = 7
        eNotificacionWeb = 8
        EPV = 9
        Internet = 10
        ''' <summary>Named by the client's avisos screens (SolteVan.EvlaRex.Avisos).</summary>
        Almacen = 11
        Carta = 12
        Correo = 13
        ELECTRONICO_INTERNET = 14
        Llamada_telefonica_notarial = 15
        SEDE_ELECTRONICA = 16
    End Enum

    ''' <summary>
    ''' PDF (3) is declared before HTML (2), so Enum.GetValues returns HTML first; the values run 1
    ''' to 9 with no gap.
    ''' </summary>
    Public Enum ETipoFormatoAviso
        Texto = 1
        PDF = 3
        HTML = 2
        ''' <summary>Named by the client's avisos screens (SolteVan.EvlaRex.Avisos).</summary>
        Carta = 4
        Digital = 5
        FORMATO_CARD = 6
        PLANTILLA_PREDEFINIDA = 7
        Plantilla = 8
        PorDefecto = 9
    End Enum


    ''' <summary>
    ''' Documento and Expediente have no initializer and take 0 and 1; ColegiadoNumColegio is then
    ''' set to 2, the value it would have had by position, so the four run 0 to 3.
    ''' </summary>
    Public Enum ETipoObjetoAvisable
        Documento
        Expediente
        ''' <summary>An aviso about a colegiado (by number) or an entity.</summary>
        ColegiadoNumColegio = 2
        Entidad = 3
    End Enum

    ''' <summary>
    ''' Numbers here are not shared with the other person enums: Encargante is 5 here, 3 in
    ''' AgrupadoresTipos and 2 in TipoPersona, so an id must be read with the enum its caller means.
    ''' </summary>
    Public Enum TiposClientesParaAvisosEconomicos
        ColegiadoTORTAFEN = 1
        ColegiadoHabilitado = 2
        Profesional = 3
        Firmante = 4
        Encargante = 5
        NoColegiadoExtranjero = 6
    End Enum


#End Region

#Region "Atributos"
    ''' <summary>
    ''' Names of stored attributes, matched as strings; the literal is the key, so its spelling and
    ''' case must stay exactly as stored even where it differs from the constant's name.
    ''' </summary>
    Public Const ATRIBUTO_DATOS_PROPIETARIO_EXISTEN As String = "DatosPropietarioCompletos"
    Public Const ATRIBUTO_BACKUP As String = "ConBakcup"
    Public Const ATRIBUTO_IDIOMA_PREDEFINIDO As String = "IdiomaPredefinido"
    Public Const ATRIBUTO_CANAL_PAGO_PREDEFINIDO As String = "CanalPagoPredefinido"
    Public Const ATRIBUTO_INTRODUCIR_DATOS_TECNICOS_NUEVO_DOCUMENTO As String = "IntroduccionDatosTecnicosNuevoDocumento"
    Public Const ATRIBUTO_INTRODUCIR_DATOS_ECONOMICOS_NUEVO_DOCUMENTO As String = "IntroduccionDatosEconomicosNuevoDocumento"
    Public Const ATRIBUTO_PETICION_TOKEN_TORTAFEN As String = "PeticionTokenTortafen"
    Public Const ATRIBUTO_MAPEO_CERT_TOKEN_STORE_WINDOWS As String = "MapeoCertTokenTortafenToStoreWindows"
    Public Const ATRIBUTO_MB_MINIMOS_PARA_TROCEO_MTOM As String = "MbMinimosParaTroceoMTOM"
    Public Const ATRIBUTO_TIPO_CONEXION_WSE_2 As String = "TipoConexionWSE2"
    Public Const ATRIBUTO_TIPO_CONEXION_WSE_3 As String = "TipoConexionWSE3"
    Public Const ATRIBUTO_DATOS_ECONOMICOS_RESENA As String = "DatosEconomicosResena"
    Public Const ATRIBUTO_COLUMNAS_INCIDENCIAS As String = "ColumnasIncidencias"

    'oficina Virtal - Sincroinización de atributos (Name, Value) en Cliente.
    'Basado en enum Atributos["Name", "Value"].
    'Añadimos Atributos pendientes de sincronizar al valor CORRECTO EN CLIENTE:
    Public Const ATRIBUTO_LINEAS_GESTION_VISADO As String = "LineasGestionVisado"
    ''' <summary>
    ''' An Integer (3), not a key string like its neighbours, so it cannot stand where an attribute
    ''' name is expected without a conversion.
    ''' </summary>
    Public Const ATRIBUTO_COLUMNAS_INCIDENCIAS_PREDEFINIDO As Integer = 3

    Public Const ATRIBUTO_EXPEDIENTES_RECIENTES As String = "NumeroExpedientesRecientes"

    Public Const ATRIBUTO_PREFERENCIAS_ALMACEN As String = "Almacen"

    ''' <summary>
    ''' Keys for the explorer's options; as with the others, the literal text is what is looked up,
    ''' so it must not be corrected or reformatted on its own.
    ''' </summary>
    Public Const ATRIBUTO_VER_EXPLORADOR_TORTAFEN As String = "VerExploraradorTortafenInicioAplicacion"
    Public Const ATRIBUTO_EXPLORADOR_TORTAFEN_ORDEN As String = "ExploraradorTortafenOrden"
    Public Const ATRIBUTO_EXPLORADOR_TORTAFEN_FECHA_MESES_ATRAS As String = "ExploraradorMesesAtrasFecha"
    Public Const ATRIBUTO_EXPLORADOR_MOSTRAR_TITULO As String = "ExploradorMostrarTitulo"
    Public Const ATRIBUTO_EXPLORADOR_MOSTRAR_MUNICIPIO As String = "ExploradorMostrarMunicipio"
    Public Const ATRIBUTO_EXPLORADOR_MOSTRAR_PROMOTOR As String = "ExploradorMostrarPromotor"

    Public Const ATRIBUTO_ENVIO_ADMINISTRACION As String = "EnvioAdministracion"


    Public Const ATRIBUTO_SELLO_BACKGROUND As String = "SelloBackground"

    Public Const ATRIBUTO_NO_VOLVER_A_MOSTRAR_MENSAJE_ASISTENTE_DOCUMENTO As String = "NoVolveraMostrarMensajeAsistenteDocumento"

    Public Const ATRIBUTO_MOSTRAR_PANTALLA_INCORPORACION_ARCHIVOS As String = "MostrarConfirmacionIncorporacionArchivos"

    Public Const ATRIBUTO_AVISO_RETENCION_DOCUMENTOS_OBSOLETOS_REALIZADO As String = "AvisarRetenerDocumentosObsoletos"
    Public Const ATRIBUTO_AVISO_DOCUMENTOS_FIRMADOS_TOKEN_REALIZADO As String = "AvisarDocumentosFirmasToken"

    Public Const ATRIBUTO_TIPO_ESTRUCTURA As String = "TipoEstructura"


#End Region

    ''' <summary>
    ''' -1 lies outside the range ID_PRIMERA_DELEGACION_FISICA to ID_ULTIMA_DELEGACION_FISICA (1 to
    ''' 7), so a range test reports it as not physical.
    ''' </summary>
    Public Const CONST_DELEGACION_FICTICIA As Integer = -1
    ''' <summary>
    ''' Same number as ID_ENTIDAD_TORTAFEN.
    ''' </summary>
    Public Const CONST_ID_ENTIDAD_DELEGACION_TORTAFEN As Integer = 0


    'La constante de presentación de trabajos habilita el almacenamiento de los trabajos. Por defecto, la tabla almacena por escenarios.
    'Con la presentación de trabajos, esto pasará a ser trabajos profesionales únicos por expediente.
    Public Const ATRIBUTO_MODO_PRESENTACION_TRABAJOS As String = "ModoPresentacionTrabajos"
    ''' <summary>
    ''' A module-level Boolean, False until some code sets it; one assignment is seen by every
    ''' caller in the process.
    ''' </summary>
    Public TORNERA As Boolean

    'Hay trazas que no provienen de un usuario, por lo tanto, se firman con SYSTEM
    Public Const SYSTEM_USER As String = "SYSTEM"

    ''' <summary>
    ''' Stored in a Byte, so every value must lie in 0 to 255; NINGUNO takes the top value 255 and
    ''' DesdeServidor is 17, which leaves 18 to 254 free for new origins.
    ''' </summary>
    Public Enum TiposAplicacionesOrigen As Byte
        CX = 0
        CE = 1
        Web = 2
        WebCe = 3
        Expedientes = 4
        Tramitador = 5
        Interesado = 6
        ConcellosWeb = 7
        CanalDocumentalWeb = 8
        ApplicacionExternaSolteVan = 9
        AplicacionVenBas = 10
        ConsolaServicios = 11
        GestionEconomicaAdministracionDocumento = 12
        DatosSala = 13
        EREG = 14
        CASA = 15
        Jalvario = 16
        DesdeServidor = 17
        NINGUNO = 255
    End Enum

    ''' <summary>
    ''' NoIdentificado is 0, the value a field of this type holds before assignment; the first three
    ''' rise from unidentified to authorized.
    ''' </summary>
    Public Enum TiposEstadoAutenticacion
        NoIdentificado = 0
        IdentificadoNoAutorizado = 1
        IdentificadoAutorizado = 2
        ''' <summary>The client's certificate checks (EvlaRex.Seguridad's CertificadoTORTAFEN): a certificate
        ''' of the entity's authority is in the store but is not the valid one, or it is.</summary>
        CertificadoCaducado = 3
        CertificadoCorrecto = 4
    End Enum

    ''' <summary>
    ''' Starts at 1, so 0 names no language.
    ''' </summary>
    Public Enum TiposIdiomas
        Español = 1
        Galego = 2
    End Enum

    ''' <summary>
    ''' Values are not in declaration order: CatastroNoDisponible (101) and OperacionProhibida (403)
    ''' sit among 1 to 6, and the later members run 404 to 431 apart from Información, so
    ''' Enum.GetValues returns a different order from the one written.
    ''' </summary>
    Public Enum TiposProcesadoMensajes
        ObservacionesPrevias = 1
        IncidenciasPrevias = 2
        ObservacionesPosteriores = 3
        ErrorEnProcesado = 4
        CatastroNoDisponible = 101
        OperacionProhibida = 403
        RequisitosEconomicosNoSatisfechos = 5
        Informacion = 6
        Incidencia = 404
        ''' <summary>
        ''' VB names are case-insensitive, so informacion resolves to Informacion and this member
        ''' takes 6; Información and Informacion differ only by the accent, so they are two names
        ''' for one value and converting 6 to text returns one of them, not a fixed one.
        ''' </summary>
        Información = informacion
        Errores = 405
        Avisos = 406
        ''' <summary>
        ''' Brackets let the keyword Error serve as a member name; code must write
        ''' TiposProcesadoMensajes.[ERROR] or qualify it the same way.
        ''' </summary>
        [ERROR] = 407
        aceptacion = 408
        observaciones = 409
        clObservacion = 410
        clIncidencia = 411
        PermisoDenegado = 412
        Observacion = 413
        Aviso = 414
        Pregunta = 415
        ''' <summary>
        ''' Distinct from Observacion (413) by the accent alone, so the two names carry different
        ''' values and a test for one does not match the other.
        ''' </summary>
        Observación = 416
        Warning = 417
        Comprobacion = 418
        ErrorControlado = 419
        AccionRealizada = 420
        MensajeValidacion = 421
        ErrorMensaje = 422
        Confirmacion = 423
        Advertencia = 424
        ErrorDeInsertContenidoEnElServidor = 425
        ErrorAlProcessoPeticion = 426
        ErrorSinPermisosSobreEsteExpediente = 427
        ErrorIncidencia = 428
        AvisoModificable = 429
        ErrorNoModificable = 430
        Proceso = 431
    End Enum

#Region "Libros"

    ''' <summary>
    ''' 200 lies above the highest ETipoSerie value, 161.
    ''' </summary>
    Public Const NUM_SERIE_BASE_DOCS_FISICOS_DIXITAL As Integer = 200

#End Region

#Region "Incidencias CFO - diligencia"

    'Constantes que afectan al proceso de diligencias CFO
    Public Const ID_INCIDENCIA_CFO_DILIGENCIA As Integer = 888
    Public Const ID_INCIDENCIA_CFO_DILIGENCIA_OBSERVACION As Integer = 913

#End Region

#Region "Trabajos"

    'Tipos de documentos
    Public Const ID_TIPO_DOCUMENTO_PROYECTO_BASICO As Integer = 34


    Public Const ID_TIPO_DOCUMENTO_PROYECTO_EJECUCION As Integer = 39
    Public Const ID_TIPO_DOCUMENTO_DIRECCION As Integer = 48
    Public Const ID_TIPO_DOCUMENTO_CERTIFICADO_FO As Integer = 7
    Public Const ID_TIPO_DOCUMENTO_CERTIFICADO_FO_OTRAS As Integer = 74


    ''' <summary>
    ''' The new-CFO document types are 91, 96 and 97, while the matching work types below are 213,
    ''' 215 and 214: the partial and modifications variants swap order between the two sets.
    ''' </summary>
    Public Const ID_TIPO_DOCUMENTO_CERTIFICADO_FO_NUEVO As Integer = 91
    Public Const ID_TIPO_DOCUMENTO_CERTIFICADO_FO_NUEVO_PARCIAL As Integer = 96
    Public Const ID_TIPO_DOCUMENTO_CERTIFICADO_FO_NUEVO_MODIFICACIONES As Integer = 97

    ''' <summary>
    ''' Folder ids for the new-CFO document, declared out of numeric order (SOLICITUD 113 before CFO
    ''' 19). The next enum uses the same member names with work-folder ids, so moving between them
    ''' goes by name: SOLICITUD is 113 here and 229 there.
    ''' </summary>
    Public Enum ID_TIPO_CARPETAS_CERTIFICADO_FO_NUEVO
        SOLICITUD = 113
        CFO = 19
        ANEXOIDESCRIPCIONMODIFICACIONES = 27
        ANEXOIIRELACIONCONTROLES = 35
        ANEXOIIICUMPLIMIENTO = 79
        AUTORIZACIONCSS = 120
    End Enum

    'Ids tipos trabajos profesionales
    Public Const ID_TIPO_TRABAJO_CERTIFICADO_FO_NUEVO As Integer = 213
    Public Const ID_TIPO_TRABAJO_CERTIFICADO_FO_NUEVO_PARCIAL As Integer = 215
    Public Const ID_TIPO_TRABAJO_CERTIFICADO_FO_NUEVO_MODIFICACIONES As Integer = 214
    Public Const ID_TIPO_TRABAJO_DOCUMENTO_SEGUIMIENTO_OBRAS_EDIFICACION As Integer = 223
    Public Const ID_TIPO_TRABAJO_ESTADO_FINAL_EDIFICACION As Integer = 227

    ''' <summary>
    ''' Here the ids run 224 to 229 in an order unlike the document folders: CFO is 224 and
    ''' SOLICITUD 229, so a number from one enum must not be cast to the other.
    ''' </summary>
    Public Enum ID_TIPO_CARPETAS_TRABAJO_CERTIFICADO_FO_NUEVO
        SOLICITUD = 229
        CFO = 224
        ANEXOIDESCRIPCIONMODIFICACIONES = 225
        ANEXOIIRELACIONCONTROLES = 226
        ANEXOIIICUMPLIMIENTO = 227
        AUTORIZACIONCSS = 228
    End Enum

    ''' <summary>
    ''' Document-type and work-type ids share one range of numbers: 103 is a work type here and a
    ''' document type in ID_TIPO_DOCUMENTO_RENUNCIA_OTROS_TECNICOS, so an id means something only
    ''' together with the set it came from.
    ''' </summary>
    Public Const ID_TIPO_TRABAJO_RENUNCIA_ARQ_TECNICO As Integer = 103
    Public Const ID_TIPO_TRABAJO_CESE_ARQ_POR_PROMOTOR As Integer = 218

    Public Const ID_TIPO_DOCUMENTO_CESE_ARQUITECTO_POR_ENCARGANTE As Integer = 140

    'Antiguos id's de renuncia
    Public Const ID_TIPO_DOCUMENTO_RENUNCIA As Integer = 44
    Public Const ID_TIPO_DOCUMENTO_RENUNCIA_OTROS_TECNICOS As Integer = 103

    'Tipo documento comunicacion encomendado
    Public Const ID_TIPO_DOCUMENTO_COMUNICACION_ENCOMENDA As Integer = 219

    'Tipos de Documento CFO
    Public Enum TiposArchivosCFO
        Solicitud = 1
        AnexoI = 2
        AnexoII = 3
        CFO = 4
        Diligencia = 5
        AnexoIII = 6
        Visado = 7
        AutorizacionCSS = 8
        VisadoRiesgo = 9
        Indice = 10
        Coletivos = 11
    End Enum

    ''' <summary>
    ''' This and ID_TIPO_DOCUMENTO_TITULO_CFO_DILIGENCIA both hold 95, so a test against either
    ''' matches the same document type; changing one alone makes them differ.
    ''' </summary>
    Public Const ID_TIPO_DOCUMENTO_DILIGENCIA As Integer = 95
    Public Const ID_TIPO_DOCUMENTO_PROYECTO_EJECUCION_CON_BASICO As Integer = 83
    Public Const ID_TIPO_DOCUMENTO_PROYECTO_EJECUCION_SIN_BASICO As Integer = 84

    Public Const ID_TIPO_DOCUMENTO_ITE_VIGO As Integer = 101

    'Títulos
    Public Const ID_TIPO_DOCUMENTO_TITULO_CFO_DILIGENCIA As Integer = 95
    Public Const ID_TIPO_DOCUMENTO_TITULO_MEMORIA_OBRA_MENOR As Integer = 53
    Public Const ID_TIPO_DOCUMENTO_TITULO_DOCUMENTACION_SEGUIMIENTO_COORDINACION_SS As Integer = 87

    ''' <summary>
    ''' Descagable is 1 and No_Descargable 0, so a field of this type that is never assigned holds
    ''' No_Descargable.
    ''' </summary>
    Public Enum PermisoDecarga
        Descagable = 1
        No_Descargable = 0
    End Enum

    ' Solicitud libro ordenes
    Public Const ID_TIPO_DOCUMENTO_SOLICITUD_LIBRO_ORDENES As Integer = 124
    ''' <summary>
    ''' Each book has a document-type id and a work-type id: orders 124 and 225, incidents 125 and
    ''' 224, so the work ids run in the opposite order to the document ids.
    ''' </summary>
    Public Const ID_TIPO_TRABAJO_SOLICITUD_LIBRO_ORDENES As Integer = 225
    Public Const ID_TIPO_DOCUMENTO_SOLICITUD_LIBRO_INCIDENCIAS As Integer = 125
    Public Const ID_TIPO_TRABAJO_SOLICITUD_LIBRO_INCIDENCIAS As Integer = 224

    ''' <summary>
    ''' The spaces around the dash are part of the value, so a comparison with trimmed text does not
    ''' match it.
    ''' </summary>
    Public Const CADENA_SIN_DATOS_COLA_VISADO As String = " - "

    Public Const ID_TIPO_ARCHIVO_CFO_DILIGENCIA As Integer = 5
    ''' <summary>
    ''' Two constants with the same value; changing the page count of one book leaves the other at
    ''' 50.
    ''' </summary>
    Public Const NUM_PAGINAS_LIBRO_ORDENES As Integer = 50
    Public Const NUM_PAGINAS_LIBRO_INCIDENCIAS As Integer = 50

#End Region

#Region "Economica"
    ''' <summary>
    ''' The unknown bank has a text code ('9999') and an Integer id (385); neither is derived from
    ''' the other here, so a lookup by code and a lookup by id must each use its own constant.
    ''' </summary>
    Public Const CODIGO_ENTIDAD_BANCO_DESCONOCIDO As String = "9999"
    Public Const ID_ENTIDAD_BANCO_DESCONOCIDO As Integer = 385
    ''' <summary>
    ''' The unknown office is the text '-1', not an Integer, so it compares against office codes
    ''' held as strings.
    ''' </summary>
    Public Const CODIGO_OFICINA_DESCONOCIDA_BANCO_EXISTENTE As String = "-1"
    ''' <summary>
    ''' The leading space is part of the suffix, so appending it needs no separator and a test for
    ''' the suffix must include that space.
    ''' </summary>
    Public Const SUFIJO_CUENTAS_BAJA As String = " - B"

    ''' <summary>
    ''' Single-letter status codes compared as strings; 'C' is also CODIGO_ASIENTO_COBRO and 'T'
    ''' also CODIGO_ASIENTO_TRANSFERENCIA, so only the field a letter comes from tells its meaning.
    ''' </summary>
    Public Const CODIGO_ESTATUS_CONCEPTO_GENERADO As String = "A"
    Public Const CODIGO_ESTATUS_RESUMEN_PROVISIONAL As String = "P"
    Public Const CODIGO_ESTATUS_RESUMEN_CONFIRMADO As String = "C"
    Public Const CODIGO_ESTATUS_RESUMEN_COBRADO As String = "Z"
    Public Const CODIGO_ESTATUS_RESUMEN_TRANSFERIDO As String = "T"

    Public Enum TiposCuentasBancarias
        Cuotas_Colegiales = 1
        Liquidacion_Honorarios_Encargantes = 2
        Cuotas_Variables_Visados = 3
    End Enum

    Public Enum TiposEntidadesEnCobroPago
        Colegiado = 1
        Encargante = 2
    End Enum

    ''' <summary>
    ''' Colegiado (1) and Encargante (2) keep the numbers they have in TiposEntidadesEnCobroPago, so
    ''' a value of that enum converts to this one without renumbering; 1 to 10 run with no gap.
    ''' </summary>
    Public Enum TiposEntidadesParaNavision
        Colegiado = 1
        Encargante = 2
        OtrosProfesionales = 3
        ColegiosArquitectosTecnicos = 4
        Otros = 5
        DIRECCION = 6
        Profesionales = 7
        UnidadAdministrativa = 8
        Profesional = 9
        Dilixencia = 10
    End Enum
#End Region

#Region "Expedientes"
    ''' <summary>
    ''' The obra oficial and VPO attributes have ids 2 and 1, the same numbers as
    ''' ETiposExpedientesAtributos.ObraOficial and VPO; the value that marks them set is the text
    ''' '1', so it is compared as a string, not a number.
    ''' </summary>
    Public Const ID_ATRIBUTO_OBRAOFICIAL As Integer = 2
    Public Const VALOR_ATRIBUTO_EXPEDIENTE_OBRA_OFICIAL As String = "1"

    Public Const ID_ATRIBUTO_VPO As Integer = 1
    Public Const VALOR_ATRIBUTO_EXPEDIENTE_VPO As String = "1"

#End Region

#Region "Pagos"

    Public Const ENTIDAD_TORTAFEN As String = "TORTAFEN"
    Public Const ID_ENTIDAD_TORTAFEN As Integer = 0

    Public Const PREFIJO_MINUTA_HONORARIOS As String = "H"
    Public Const PREFIJO_MINUTA_OBRAOFICIAL As String = "O"

    ''' <summary>
    ''' The payment and collection codes are lowercase 'p' and 'c', the asiento codes uppercase;
    ''' under a binary, case-sensitive comparison 'c' and 'C' are different, so CODIGO_COBRO does
    ''' not match CODIGO_ASIENTO_COBRO.
    ''' </summary>
    Public Const CODIGO_PAGO As String = "p"
    Public Const CODIGO_COBRO As String = "c"
    Public Const CODIGO_ASIENTO_COBRO As String = "C"
    Public Const CODIGO_ASIENTO_LIQUIDACION As String = "L"
    Public Const CODIGO_ASIENTO_TRANSFERENCIA As String = "T"

    ''' <summary>
    ''' 2 is COBRO_COLEGIO here but Encargante in TiposEntidadesEnCobroPago, so these plain Integers
    ''' do not convert to that enum by value.
    ''' </summary>
    Public Const COBRO_COLEGIADO As Integer = 1
    Public Const COBRO_COLEGIO As Integer = 2

    ''' <summary>
    ''' Typed Byte, unlike the Integer ids around it; it widens to Integer without a cast.
    ''' </summary>
    Public Const ID_IRPF_DEFAULT As Byte = 0

    ''' <summary>
    ''' 1, the same value as iTiposCanalesEconomicos.Transferencia.
    ''' </summary>
    Public Const ID_TIPO_CANAL_ECONOMICO_DEFAULT As Integer = 1

#End Region

#Region "Rama"
    Public Const ID_TIPO_RAMA_PROYECTO As Integer = 1
    Public Const ID_TIPO_RAMA_DEMOLICION As Integer = 2

    Public Const ID_TIPO_GRUPO_TEMATICO_EDIFICACION As Integer = 1
#End Region

#Region "Webs de colaboración"

    'Valores de secuencias, grupos tematicos, fases , etc´
    Public Enum Secuencias
        ''' <summary>
        ''' Sequence ids with gaps, declared out of numeric order (21 after 25, 99 before 28);
        ''' Enum.GetValues lists them by value. The member Secuencias shares the enum's name, so it
        ''' is written Secuencias.Secuencias and is 0.
        ''' </summary>
        Secuencias = 0
        FiltrosPredefinidos = 1
        ARQColegiados = 2
        EntidadesExpedientes = 3
        TIPOSSEGFuncionalidades = 4
        TextosPredefinidos = 5
        Telefonos = 7
        Mails = 8
        Domicilios = 9

        ObjetoWorkflow = 15
        LibroIncidencias = 17
        ObjetoAvisable = 25
        Documentos_Superficies_Baremar = 21
        Trabajos_Superficies_Supervision_Tecnica = 99
        LibroOrdenes = 28
        RegistroSociedad = 70
        Registro = 72
        Estructura_Documental_Observaciones = 77
        Documentos_Superficies_Supervision_Tecnica = 79
        Id_Objeto_Unico_OCSP = 82
        Trabajos_Profesionales = 83
        Trabajos_Profesionales_Ramas = 84
        Trabajos_Profesionales_Versiones = 85
        Trabajos_Profesionales_Acciones = 86
        Trabajos_Profesionales_Fases_Estructura_Documental = 87
        Documentacion_Fisica_Tramitada = 90
        Superficie = 100
        Tra_superficies = 101
        Id_DocumentoObservacion = 102
        tp_acciones_por_estructura = 103
        DocumentoObservacion = 104
        ''' <summary>TorneRa's sequences registered by its version updates (Actualizacion_15, Actualizacion_16).</summary>
        EntregaOdenObservaciones = 105
        secuenciasSuperficiesSupervicionTecnica = 106
    End Enum


    ''' <summary>
    ''' No initializers up to Profesionales, so Arquitectos is 0 and Profesionales 15; OtrosTecnicos
    ''' reuses 15 and the three after it continue from there: OtrosAgentes 16, Usuarios 17,
    ''' ArquitectosEnConflicto 18. Inserting a member above shifts every later value.
    ''' </summary>
    Public Enum TiposEntidadesBuscables
        Arquitectos
        Expedientes
        Documentos
        Minutas
        Liquidaciones
        Encargantes
        Registros
        Dietas
        Bancos
        Oficinas
        Personas
        Organismos
        Colegios
        Sociedades
        PersonasYOrganismos
        Profesionales
        ''' <summary>The other technicians are the professionals; other agents (by NIF) and the users the search panels also offer.</summary>
        OtrosTecnicos = Profesionales
        OtrosAgentes
        Usuarios
        ''' <summary>TorneRa's search of the architects in conflict (they open as encargantes).</summary>
        ArquitectosEnConflicto
    End Enum

    ''' <summary>
    ''' No initializers, so Asistente is 0 and VideoFuncionalidades 7; the position is the number.
    ''' </summary>
    Public Enum UrlTramitacionTraballos
        Asistente
        Firma
        Superficies
        AsimilacionCarpetas
        GuiaRapida
        VideoNuevoExpediente
        VideoMeterArchivos
        VideoFuncionalidades
    End Enum

    ''' <summary>
    ''' Ids 1 to 17 with no gap, plus OtrosCertificados (-1) declared between 14 and 15;
    ''' Enum.GetValues sorts by unsigned magnitude, so -1 is listed last.
    ''' </summary>
    Public Enum TiposEntidadesCertificadorasReconocidas
        TORTAFEN = 1
        DNIe = 2
        Camerfirma = 3
        FNMT = 4
        FirmaProfesional = 5
        Generica = 6
        FNMTUsuarios = 7
        ''' <summary>
        ''' The authorities the server's certificate checks name (ids of TIPOS_Entidades_Certificadoras).
        ''' OtrosCertificados (-1) is an issuer that matches none of them.
        ''' </summary>
        ACCV = 8
        ACA_Colegios_Profesionales = 9
        CAMERFIRMA_AA_PP = 10
        CERES = 11
        ZENITH = 12
        CERES_UAE = 13
        CERES_CAMERFIRMA = 14
        OtrosCertificados = -1
        Camerfirma_Cam = 15
        ''' <summary>The authorities the client's certificate checks also name: an administration's
        ''' own authority, and a test one whose OCSP check always answers valid.</summary>
        ESPECIALIZADO_ADMON_ECLERCAL_TOLEDO = 16
        OSCP_FICTICIO = 17
    End Enum

    ''' <summary>
    ''' Sin_Permiso is 0, the value of a field of this type before assignment.
    ''' </summary>
    Public Enum TiposPermisoSincronizacion
        Sin_Permiso = 0
        Con_Permiso = 1
    End Enum


    ''' <summary>
    ''' Values 1 to 7 and then 12 to 15, each set explicitly, so inserting a member cannot move the
    ''' others.
    ''' </summary>
    Public Enum TiposSelloEnEstampador
        SelloVisado = 1
        SelloDenegado = 2
        SelloTrasparente = 3
        Selloborrador = 4
        SelloRegistroentrada = 5
        SelloRegistrosalida = 6
        SelloRegistro = 7
        SelloRexistroCustodia = 12
        SelloEnlace = 13
        SelloEnlaceDocParcial = 14
        ConSello = 15
    End Enum
#End Region

#Region "Campos necesarios por comunicación Traballos-Webs 8.6"


#Region "Acciones sobre comu"

    ''' <summary>
    ''' RestaurarFichero and Annadir_Documento are other names for Restaurar (3) and Agregar (4): a
    ''' variable holding 3 equals both names, and converting it to text returns one of them.
    ''' </summary>
    Public Enum TiposAcciones
        Ninguna = 0
        Sustituir = 1
        Excluir = 2
        Restaurar = 3
        RestaurarFichero = Restaurar
        Agregar = 4
        Eliminar = 5
        Accion_IniciarTrabajoConFichero = 6
        ' A file added to a folder (032 AniadirFichero): the client sends Agregar.
        Annadir_Documento = Agregar
        DiligenciaArchivoExcluir = 8
        DiligenciaCertificadoSustituyeArchivo = 9
        ' Saves of the structure screen (023) that only check it: they copy no file to the server.
        Comprobar = 10
        Comprobar_Historial = 11
    End Enum

    ''' <summary>
    ''' Explicit values 1 to 10 with no gap; the enum starts at 1, so 0 names no member.
    ''' </summary>
    Public Enum TiposAnulacionArchivoCVE
        Anulado = 1
        Sustituido = 2
        AnuladoSustituido = 3
        AnuladoSensometido = 4
        Retirada = 5
        Rectificada = 6
        Reemplazada = 7
        TramitacionAnulada = 8
        AnuladoPorUsuario = 9
        ModificacionExpediente = 10
    End Enum

    ''' <summary>
    ''' Valido is 0, the value a field of this type holds before assignment. good (5) is a separate
    ''' member, so a test for Valido does not accept good, nor the reverse.
    ''' </summary>
    Public Enum TipoRespuestaOCSP
        Valido = 0
        Caducado = 1
        Revocado = 2
        Desconocido = 3
        ''' <summary>No answer could be had from the OCSP server.</summary>
        ErrorDesconocido = 4
        good = 5
    End Enum

    ''' <summary>
    ''' AcuseRecibo is 4 here and 38 in ETipoSerie; the two enums number their members
    ''' independently.
    ''' </summary>
    Public Enum TiposArchivosRenuncias
        ComunicacionRenuncia = 1
        CertificadoExtincionObra = 2
        Anexos = 3
        AcuseRecibo = 4
    End Enum
    ''' <summary>
    ''' Denegada (3) and Denegado (13) are different states, and Visado (7) and Diligenciado (12)
    ''' are members of this enum only, unrelated to the same names elsewhere.
    ''' </summary>
    Public Enum TiposEstadosCFODiligencia
        Solicitada = 1
        Emitida = 2
        Denegada = 3
        Utilizada = 4
        PendienteRevisarTecnico = 5
        NoCreada = 6
        Visado = 7
        Pendiente = 8
        Desestimado = 9
        SolicitadoParaCopiar = 10
        EnRevisionVisadoCFOCOAG95 = 11
        Diligenciado = 12
        Denegado = 13
    End Enum


#End Region

    ''' <summary>
    ''' Valido is 0; each failure has its own nonzero value.
    ''' </summary>
    Public Enum TiposErroresValidacionFirmas
        Valido = 0
        CertificadoRevocado = 1
        ImposibleComprobarRevocacion = 2
        NoCumpleIntegridad = 3
    End Enum

    ''' <summary>
    ''' Emitido is 0, so a state never assigned reads as issued, not as a draft. The first five
    ''' values match TiposEstadosLibroIncidencias, and PendienteEmisionIXMEVIO (5) exists only
    ''' here.
    ''' </summary>
    Public Enum TiposEstadosLibroOrdenes
        Emitido = 0
        Anulado = 1
        Recepcionado = 2
        Borrador = 3
        BorradorConfirmado = 4
        PendienteEmisionIXMEVIO = 5
        Trabajo_Anulado = 6
        PendienteFirma = 7
        Instado = 8
        Vigente = 9
        CargadaPedidoCSAE = 10
        Obsoleta = 11
        Pendiente = 12
        Anulada = 13
        Recibida = 14
    End Enum

    ''' <summary>
    ''' Shares 0 to 4 with TiposEstadosLibroOrdenes and diverges after: 7 is Pendientefirmar here
    ''' and PendienteFirma there, and 6 is SinDefinir here but Trabajo_Anulado there.
    ''' </summary>
    Public Enum TiposEstadosLibroIncidencias
        Emitido = 0
        Anulado = 1
        Recepcionado = 2
        Borrador = 3
        BorradorConfirmado = 4
        NoDefinido = 5
        SinDefinir = 6
        Pendientefirmar = 7
        SOE = 8
    End Enum

    Public Enum TiposEstadoAvisosConAcusesRecibo
        EnEspera = 0
        Positivo = 1
        Negativo = 2
        ''' <summary>No acuse yet: the client's avisos screens (SolteVan.EvlaRex.Avisos) name EnEspera so.</summary>
        NoAcuse = EnEspera
    End Enum

    ''' <summary>
    ''' Each level's name adds one check to the previous one, and the values rise 0, 1, 2 in that
    ''' order.
    ''' </summary>
    Public Enum TiposVerificacionFirmas
        Integridad = 0
        Integridad_ConcordanciaBBDD = 1
        Integridad_ConcordanciaBBDD_OCSP = 2
    End Enum


    ''' <summary>
    ''' Values 1 to 25 with no gap; LibroIncidencias (4) and LibroIncidencias1 (24) are separate
    ''' members with separate values.
    ''' </summary>
    Public Enum TiposCategoriasArchivos
        CFO = 1
        Renuncias = 2
        LibroOrdenes = 3
        LibroIncidencias = 4
        AcusesRecibo = 5
        ''' <summary>The audit files and the generated files that the avisos attach.</summary>
        eAuditoria = 6
        eGenerado = 7
        Diligencia = 8
        DocumentosPrincipales = 9
        ArchivosCFO = 10
        TiposCFOArchivos = 11
        RenunciasFunciones = 12
        Biblioteca = 13
        CategoríaCFO = 14
        FuncionesEncargado = 15
        DocumentacionRenuncia = 16
        DocumentacionLibroOrdenes = 17
        DocumentacionDocumento = 18
        DocumentacionAcusesRecibo = 19
        _Sin_categoria = 20
        Recepcion = 21
        Ninguno = 22
        SoporteModificado = 23
        LibroIncidencias1 = 24
        ''' <summary>Named by the client's avisos screens (SolteVan.EvlaRex.Avisos).</summary>
        Anexos = 25
    End Enum

#Region "Caracteristicas fisicas"

    Public Enum TiposMapasReferenciaCatastral
        GoogleMaps = 0
        GoolZoom = 1
    End Enum

#End Region


#End Region

#Region "Personas y organismos"


    'Datos públicos web
    Public Enum TiposDatosPublicosWeb
        ''' <summary>
        ''' Values 1 to 7 with no gap, all explicit.
        ''' </summary>
        Foto = 1
        Nif = 2
        FechaNacimiento = 3
        DirEstudioTelefonoFax = 4
        DirParticularTelefono = 5
        CorreoElectronico = 6
        CircularesEnPapel = 7
    End Enum

    'Importante: No aplica para personas físicas (Arquitectos o Geol, Ing y Otros)
    'Entidad coleigial (TORTAFEN y COAATs)
    Public Enum TiposEntidades
        ''' <summary>
        ''' Colegio is 3 and Colegiado 4 here, while AgrupadoresTipos gives them 8 and 2, so an id
        ''' from one enum cannot be read as the other.
        ''' </summary>
        Personas = 1
        Organismo = 2
        Colegio = 3
        Colegiado = 4
        PFS = 5
        EntidadesJuridicas = 6
    End Enum

    Public Enum TiposPublicacionesTecnicasTipo
        Libros = 0
        Programas = 1
    End Enum

    Public Enum TipoPersona
        Colegiado = 1
        Encargante = 2
        Empleado = 3
    End Enum

    ''' <summary>
    ''' Values 1 to 10 with no gap; NADA (8) and SinCualificar (9) are separate members.
    ''' </summary>
    Public Enum TiposProfesionales
        ArquitectoTecnico = 1
        Arquitecto = 2
        Geologo = 3
        Ingeniero = 4
        Otrosprofesionales = 5
        Constructor = 6
        Colegiado = 7
        NADA = 8
        SinCualificar = 9
        ''' <summary>The visado's person (the professionals' ficha asks for its mail).</summary>
        PERSONA_VISADOR = 10
    End Enum

    Public Enum TiposHabilitados
        NoHabilitado = 1
        Habilitado = 2
        Titular = 3
        Laboral = 4
    End Enum

    ''' <summary>
    ''' Arquitectos (1) and Arquitecto (11) are distinct members; Colegiado is 9 here but 7 in
    ''' TiposProfesionales.
    ''' </summary>
    Public Enum TiposColegiados
        Arquitectos = 1
        Sociedades = 2
        SociedadProfesional = 3
        SociedadMultidisciplinar = 4
        SCP = 5
        SLP = 6
        UTE = 7
        Profesional = 8
        Colegiado = 9
        Individual = 10
        Arquitecto = 11
        TipoDesconocido = 12
        SociedadST = 13
        SociedadCT = 14
    End Enum

    Public Enum TiposEstatusColegial
        Alta = 1
        Baja = 2
        CambioResidencia = 3
        AltaEspecial = 4
        Ejerciente = 5
        JUBILADO = 6
        Comisionado = 7
        Colegiado = 8
        clColegiadoDeBaja = 9
        No_colegiado = 10
    End Enum

    ''' <summary>
    ''' Ejerciente is 5 both here and in TiposEstatusColegial, but the types are separate, so
    ''' comparing the two needs a conversion.
    ''' </summary>
    Public Enum TiposEstatusLaboral
        Activo = 1
        Jubilado = 2
        Fallecido = 3
        ActivoNoEjerciente = 4
        Ejerciente = 5
        EjercienteYAsalariado = 6
        PARADO = 7
        DESEMPLEADO = 8
        BajaLaboral = 9
        BajaTemporal = 10
        Eventual = 11
        clEstatusLaboralActivo = 12
    End Enum

    Public Enum TiposEstatusPagos
        SinDeudas = 1
        Moroso = 2
    End Enum

    ''' <summary>
    ''' Preguntavisado is 3 here but 0 in TiposSancionesColegiado, and ImpideVisado 5 here against
    ''' Impidevisado 1 there, so moving between the two enums goes by name, not by number.
    ''' </summary>
    Public Enum TiposAvisosColegiado
        Comentario = 0
        Urgente = 1
        Otro = 2
        Preguntavisado = 3
        ImpideVisado = 5
    End Enum

    Public Enum TiposSancionesColegiado
        Preguntavisado = 0
        Impidevisado = 1
    End Enum

    ''' <summary>
    ''' Estudio is 2 here and 10 in AgrupadoresTipos; the two enums number independently.
    ''' </summary>
    Public Enum TiposDomicilios
        Particular = 1
        Estudio = 2
        Ubicacion = 3
        Social = 4
        ProfesionalPersonal = 5
        Notificaciones = 6
        Avisos = 7
        dtProfesional = 8
        dtPersonal = 9
        Profesional = 10
        Fiscal = 11
    End Enum

    ''' <summary>
    ''' Every member has an explicit number, so inserting one shifts none of the others; the
    ''' declaration order is not numeric (ColegiosAparejadores 18 before otros 15), so
    ''' Enum.GetValues returns them in a different order.
    ''' </summary>
    Public Enum TiposOrganismos
        SociedadesDeArquitectura = 0
        SociedadesAnonimas = 1
        SociedadesLimitadas = 2
        ComunidadesDeVecinos = 3
        Instituciones = 4
        Colegios = 5
        Delegaciones = 6
        Bancos = 7
        OficinasBanco = 8
        ColegiosAparejadores = 18
        otros = 15
        ''' <summary>
        ''' The organisms the persons-and-organisms search leaves out. TORTAFEN is the college
        ''' itself (Colegios); no file gives the other three ids, so they take free numbers.
        ''' </summary>
        TORTAFEN = 5
        Notaria = 12
        Europrofesionales = 13
        ColegioArquitectosOtraProvincia = 14
        Promotor = 19
        GrupoPromotorSinADefinir = 20
        Banco = 21
        OficinaBanco = 22
        Colegio = 23
        DelegacionColegio = 24
        ''' <summary>The public bodies the encargantes' ficha names (a new encargante may not be one of the
        ''' first four; PÚBLICO is its default type) and a type still to be defined.</summary>
        ORGANISMO_PÚBLICO = 25
        JUNTA_GOBIERNO_COLEGIO = 26
        CONSEJERIA_SOLDEREL = 27
        DSNGP_DIPUTACION_SEVILLA = 28
        PÚBLICO = 29
        TIPOS_NO_DEFINIDOS = 30
        ''' <summary>Named by the client's avisos screens (SolteVan.EvlaRex.Avisos).</summary>
        ICP = 31
        TipoCFinalObraParaLAT = 32
    End Enum

    ''' <summary>The organism types that take no part in a visado (a new professional may not be one).</summary>
    Public Enum TiposEntidadesNoVisadas
        ''' <summary>
        ''' Bound to TiposOrganismos.Promotor, so it follows that member's value (19) if it changes.
        ''' The other three are plain numbers; 31 and 32 are also TiposOrganismos.ICP and
        ''' TipoCFinalObraParaLAT, so a stored 31 reads as a different name in each enum.
        ''' </summary>
        ENTIDAD_PROMOTORA = TiposOrganismos.Promotor
        ENTIDAD_CONTRATISTA = 31
        ENTIDAD_SUBCONTRATISTA = 32
        ENTIDAD_LABORATORIO = 33
    End Enum

    ''' <summary>
    ''' Role of a promoter in Encargantes; the web registration writes 3 as id_tipo_encargante.
    ''' </summary>
    Public Enum TiposEncargantes
        representantelegal = 3
    End Enum

#Region "Delegaciones"
    ' Id de delegaciones en BBDD TORTAFEN
    Public Const ID_PRIMERA_DELEGACION_FISICA As Integer = 1
    ''' <summary>
    ''' The physical delegations are ids 1 to 7 inclusive; Vigo (5) lies inside that range, while
    ''' the digital delegation (9) and DELEGACION_NO_RESIDENTE (10) lie outside it.
    ''' </summary>
    Public Const ID_ULTIMA_DELEGACION_FISICA As Integer = 7

    Public Const ID_DELEGACION_VIGO As Integer = 5
    Public Const ID_DELEGACION_DIGITAL As Integer = 9

    ''' <summary>
    ''' A field, not a Const, so code can reassign it at run time and every later reader sees the
    ''' new text.
    ''' </summary>
    Public NIF_COLEXIO As String = "1575005B"


    ''' <summary>
    ''' Also a field, so its value can change at run time, while the delegation constants above are
    ''' fixed when the caller compiles.
    ''' </summary>
    Public DELEGACION_NO_RESIDENTE As Integer = 10

#End Region

#End Region

#Region "Plantillas"

    ''' <summary>
    ''' Report ids 21 to 24, each explicit.
    ''' </summary>
    Public Enum ETiposInformesRtf
        OficioDeDireccion = 21
        DeclaracionCompatibilidad = 22
        HojaDeValoracion = 23
        ComunicacionEncargo = 24
    End Enum

#End Region

#Region "Grupos de plantillas"
    Public Enum EGruposPlantillas
        Informes = 16
    End Enum

#End Region

#Region "Concursos"

    ''' <summary>
    ''' Values 1 to 5 and 7 to 10, each explicit; no member has 6.
    ''' </summary>
    Public Enum TiposConcursos
        Edificacion = 1
        Urbanizacion_Espacios_Publicos = 2
        Planeamiento_Asesoramiento = 3
        Urbanizacion_Edificacion = 4
        Direccion_Obras = 5
        Seguridad_Salud = 7
        Rehabilitacion = 8
        Diseño = 9
        Otros = 10
    End Enum

#End Region

#Region "Privacidad"

    ''' <summary>
    ''' Values 1 to 15 with no gap; Fisico (1) and Papel (9), and Pdf (10) and archivoPDF (11), are
    ''' separate values.
    ''' </summary>
    Public Enum TiposFormatos
        Fisico = 1
        Digital = 2
        Tramitado = 3
        NoTramitado = 4
        Numérico = 5
        SellosNoIncorporados = 6
        SellosIncorporados = 7
        Electronico = 8
        Papel = 9
        Pdf = 10
        archivoPDF = 11
        FDB_Digital = 12
        ''' <summary>Named by the client's avisos screens (SolteVan.EvlaRex.Avisos).</summary>
        Cuadriplicado = 13
        ''' <summary>Named by the client's work queues (SolteVan.EvlaRex.ColasTrabajo).</summary>
        Manual = 14
        TipoDinamico = 15
    End Enum

    ''' <summary>
    ''' Format of a predefined text (id_formato): 1 plain body text, 2 HTML.
    ''' </summary>
    Public Enum TiposFormatoTexto
        Texto = 1
        Html = 2
    End Enum

    ''' <summary>
    ''' Shares 1 and 2 with TiposFormatos. Digital_IXMEVIO (3) has no counterpart there.
    ''' </summary>
    Public Enum TiposFormatosLO
        Fisico = 1
        Digital = 2
        Digital_IXMEVIO = 3
        IXMEVIO_FirmaColegio = 4
    End Enum

    ''' <summary>
    ''' Values 1 to 13 with no gap, each explicit.
    ''' </summary>
    Public Enum TiposMail
        Tortafen = 1
        NovedadesWebTortafen = 2
        VisadosTortafen = 3
        Concursos = 4
        Estudio = 5
        Particular = 6
        Sociedad = 7
        ''' <summary>The addresses the avisos also use.</summary>
        IdMailTrabajador = 8
        Aviso = 9
        Trabajo = 10
        Profesionales = 11
        TrabajoProfesional = 12
        GeneralProfesional = 13
    End Enum

    ''' <summary>
    ''' Fax_Estudio (5) and Fax (7) are separate phone types.
    ''' </summary>
    Public Enum TiposTelefonos
        ParticularFijo = 1
        ParticularMovil = 2
        EstudioFijo = 3
        EstudioMovil = 4
        Fax_Estudio = 5
        Contacto = 6
        Fax = 7
    End Enum

    ''' <summary>
    ''' Values 0 to 13 with no gap; Colegiados_Delegaciones is 0, the value of an unassigned field.
    ''' </summary>
    Public Enum TiposWebTORTAFEN
        Colegiados_Delegaciones = 0
        Circulares_Años = 1
        Circulares_Tipos = 2
        Circulares_Procedencia = 3
        Concursos_Tramitacion = 4
        Concursos_Procedimiento = 5
        Concursos_Ambito = 6
        Archivos_Relacion_Contenido = 7
        Tipos_Publicaciones_Tecnicas_Grupo_Libros = 8
        Tipos_Publicaciones_Tecnicas_Grupo_Aplicaciones = 9
        Tipos_Telefonos = 10
        Tipos_Direcciones = 11
        Tipos_Direcciones_Sociedad = 12
        Prensa_Medios = 13
    End Enum


    'Medios de comunicacion
    Public Enum TiposEnvio
        ''' <summary>
        ''' No_Completo is 0, the value a field of this type holds before assignment.
        ''' </summary>
        No_Completo = 0
        Completo = 1
    End Enum


#End Region

#Region "Firma"
    ''' <summary>
    ''' Starts at 1, so 0 names no member; Ninguna (3) and SinFirma (4) are different values.
    ''' </summary>
    Public Enum TiposFirma

        PorFuera = 1
        PorDentro = 2
        Ninguna = 3
        SinFirma = 4
    End Enum

    ''' <summary>
    ''' Values 1 to 8 with no gap; Firmado is 1, so 0 names no result.
    ''' </summary>
    Public Enum TiposResultadosFirma
        Firmado = 1
        YaFirmado = 2
        AgenteSinFuncionRequerida = 3
        AgenteNoFirmaDocTecnico = 4
        CarpetaNoFirmable = 5
        ArchivoProtegido = 6
        FirmasArchivoNoCumplenIntegridad = 7
        ArchivoEnUso = 8
    End Enum

    Public Enum tiposRestricciones
        Advertir = 1
        Denegar = 2
        Incompatibilidad = 3
        ' Named by the earlier new-document wizard (032 WizardDocumentoNuevo.wuc).
        Mensaje_No_puede_cambiar_opcion_estricta = 4
    End Enum

    ''' <summary>
    ''' Values 0 to 11 with no gap; Registrado is 0, the default of a field of this type.
    ''' </summary>
    Public Enum tiposRestriccionesRelaciones
        Registrado = 0
        Presentado = 1
        Retenido = 2
        Visado = 3
        Ninguno = 4
        Pendientes = 5
        NecesitanModificacion = 6
        Historicos = 7
        RetencionSubsanacion = 8
        VisadoSubsanacion = 9
        Redactar = 10
        VisadoContenido = 11
    End Enum

    ''' <summary>
    ''' NoReset is 0, the value of an unassigned field; the values run 0 to 5.
    ''' </summary>
    Public Enum tiposRestriccionesReset
        NoReset = 0
        ResetCompleto = 1
        ResetParcial = 2
        Borrar = 3
        ' Named by the earlier new-document wizard (032 WizardDocumentoNuevo2).
        ChBCopia = 4
        NOAPLICARESTRICCION = 5
    End Enum
#End Region

#Region "Certificaciones finales de obra (CFO)"
    'Aclaración: El tiposTramite simplemente indica datos por defecto para mostrar en la oficina virtual, el servidor los valida posteriormente
    Public Enum tiposTramite
        ''' <summary>
        ''' Encomienda (10), ENCOMIENDAS (13) and Encomenda (15) are three different members, as are
        ''' Registro (2), Rexistro (5) and TramiteRegistro (22).
        ''' </summary>
        Visado = 0
        VisadoUrgente = 1
        Registro = 2
        licencias = 3
        comunicaciones = 4
        Rexistro = 5
        PresentadoTORTAFEN = 6
        interColegial = 7
        VisadoSinPresupuesto = 8
        TrabajoTradicional = 9
        Encomienda = 10
        TrabajoAmplicion = 11
        SinTipo = 12
        ENCOMIENDAS = 13
        PermisoFachada = 14
        Encomenda = 15
        clItemTipoTramiteEnMunicipal = 16
        clItemTipoTramiteEnInicio = 17
        PresentadoSinProyecto = 18
        Normal = 19
        Conjunto = 20
        Colegiacion = 21
        TramiteRegistro = 22
    End Enum

    ''' <summary>
    ''' Documentos.id_visado_tramite of a visado that comes back in (its title is shown with "(Re)").
    ''' No file gives the id; it follows tiposTramite's.
    ''' </summary>
    Public Enum Visados
        VisadoDeReentrada = 3
    End Enum


#End Region

#Region "Documentación Física"

    ''' <summary>
    ''' indistinta is 0, the value of an unassigned field.
    ''' </summary>
    Public Enum tiposAutorizacionMunicipal
        indistinta = 0
        urbanísticaordinaria = 1
        Legalizacionobraterminada = 2
        LegalizacionconobrasderemateEdificación = 3
        Legalizacionconobrasderemateordinarias = 4
    End Enum


#End Region

#Region "Registro"

    Public Enum TiposGruposRegistro
        Entrada = 1
        Salida = 2
    End Enum

#End Region

#Region "Opciones"

    ''' <summary>
    ''' Values 1 to 5 with no gap.
    ''' </summary>
    Public Enum TiposRenunciasFunciones

        ProyectistaAutor = 1
        Direccionejecucion = 2
        Direccionobra = 3
        CoordSeguridadSalud = 4
        otros = 5
    End Enum

    ''' <summary>
    ''' A separate type from ETipoCanal, so a value must be converted before it is compared with an
    ''' ETipoCanal one; the number 5 carries over unchanged.
    ''' </summary>
    Public Enum TiposCanales

        TorneRa = 5
    End Enum

    ''' <summary>
    ''' Sobres (3) is declared before Etiquetas (2), so Enum.GetValues returns Pegatinas, Etiquetas,
    ''' Sobres.
    ''' </summary>
    Public Enum TiposImprimibles
        Pegatinas = 1
        Sobres = 3
        Etiquetas = 2
    End Enum


    ''' <summary>
    ''' NoPuede is 0, the value of a field of this type before assignment; the values run 0 to 5.
    ''' </summary>
    Public Enum TiposRequerimientosFirmaAchivosFuncion
        NoPuede = 0
        Puede = 1
        DebenTodosConAlmenosUnaFuncion = 2
        DebenTodosConTodaslasFunciones = 3
        FirmaObligatoria = 4
        FirmaRQEnColegioO1Colegiado = 5
    End Enum

    Public Enum ETiposExpedientesAtributos
        VPO = 1
        ObraOficial = 2
    End Enum

    ''' <summary>
    ''' Ejecucion has no initializer and follows OtrosTramites (8), so it is 9; Arquitecto is then
    ''' set to 10 and the values run 1 to 18 with no gap.
    ''' </summary>
    Public Enum tiposFases
        Proyecto = 1
        DocumentosTecnicos = 2
        Direccion = 3
        CoordinacionSS = 4
        Legalizacion = 5
        Urbanismo = 6
        OtrosTrabajos = 7
        OtrosTramites = 8
        Ejecucion
        Arquitecto = 10
        ' Phases that the earlier new-document wizard (032 WizardDocumentoNuevo1-4) names.
        FasePataformaTrabajo = 11
        FasePataformaModificarProyecto = 12
        FaseAltaEstructura = 13
        FaseInicioTramite = 14
        ReformadoProyecto = 15
        EstructurasProyecto = 16
        InstalacionesProyecto = 17
        UrbanizacionProyecto = 18
    End Enum

    ''' <summary>
    ''' Obras is 1; Planeamiento and OtrosTrabajos take 2 and 3 by position.
    ''' </summary>
    Public Enum tiposGruposRaiz
        Obras = 1
        Planeamiento
        OtrosTrabajos
    End Enum

    ''' <summary>
    ''' This enum's name differs from tiposCalculoGrupoTematico only in word order; Demolicion is 2
    ''' here, while 1 there is Demolicion_Urbanizacion.
    ''' </summary>
    Public Enum tiposGruposTematicosCalculo
        Variable = 1
        Demolicion = 2
        otros = 3
    End Enum
    ''' <summary>
    ''' Stored in a Byte, so values must lie in 0 to 255; 1 to 13 are used with no gap.
    ''' </summary>
    Public Enum tiposGrupostematicos As Byte
        Construccion = 1
        Ordinarias = 2
        Demoliciones = 3
        Urbanizacion = 4
        Planeamiento = 5
        OtrosTrabajos = 6
        encomiendas = 7
        GT_EDIFICACION = 8
        NODEFINIDO = 9
        ' Groups that the earlier new-document wizard (032 WizardDocumentoNuevo1-4) names.
        Valla_Obra = 10
        Actualización_Proyecto = 11
        Alta_Estructura = 12
        Certificado_Visado_Tecnico_Urbanistico_Cam = 13
    End Enum
#End Region

#Region "Servicios"
    ''' <summary>
    ''' No initializers, so Visado is 0 and Custodia 1.
    ''' </summary>
    Public Enum TiposServicios
        Visado
        Custodia
    End Enum

    ''' <summary>
    ''' SIN_RAMA is 0, the value of an unassigned field. PRO (1) and DEM (2) equal
    ''' ID_TIPO_RAMA_PROYECTO and ID_TIPO_RAMA_DEMOLICION, while Proyecto (7) is a separate member
    ''' from PRO.
    ''' </summary>
    Public Enum TiposRamas
        ' No branch (032 WizardDocumentoNuevo2).
        SIN_RAMA = 0
        PRO = 1
        DEM = 2
        GEN = 3
        Arquitectura = 4
        Urbanismo = 5
        Instalaciones = 6
        Proyecto = 7
        Dirección = 8
        Ejecución = 9
        ''' <summary>The request's branch, whose folders 032 FormEstructuraDocumentalCompararVersiones does not match against the document's.</summary>
        Solicitud = 10
    End Enum
#End Region

#Region "Trabajos"


    ''' <summary>
    ''' Values 0 to 3 with no gap; Encabezado is 0.
    ''' </summary>
    Public Enum TiposRestriccionesMensajes
        Encabezado = 0
        Pie = 1
        Info = 2
        Advertencia = 3
    End Enum

    ''' <summary>
    ''' Only the first and last members have values; the twelve between take 2 to 13 by position, so
    ''' RECONOCIMIENTO_FIRMA is 13 and the explicit Edificacion = 14 follows it. A member inserted
    ''' among them would push RECONOCIMIENTO_FIRMA to 14, the value of Edificacion.
    ''' </summary>
    Public Enum TiposTrabajos
        FasesEdificacion = 1
        REDACCION_INSTRUMENTOS_PLANEAMENTO_ORDENACION_MUNICIPAL
        REDACCION_INSTRUMENTOS_PLANEAMENTO_DESENVOLVEMENTO
        REDACCION_PROXECTOS_URBANIZACION_NON_EDIFICACION
        DESLINDES_MARCACIONS_TRAZADOS_MEDICONES_TASACIONS
        RECOÑOCEMENTO_EXAME_CONSULTA_DILIXENCIAS_INFORME_DICTAME_PERITACION_CERTIFICADO_ARBITRAXE
        TRABALLOS_ESPECIAIS
        TRABALLOS_VALORADOS_TEMPO_ADICADO
        GASTOS_DESPLAZAMENTOS_DIETAS
        ESTUDIOSEGURIDADYSALUD
        HONORARIOS_MANUALES
        CERTIFICADOS_FINALES_OBRA
        RECONOCIMIENTO_FIRMA
        Edificacion = 14
    End Enum
#End Region

#Region "Publicaciones técnicas"


    ''' <summary>
    ''' Instalaciones is 1 and the rest follow by position, Estructuras 2 up to Utilidades_CAT 6.
    ''' </summary>
    Public Enum TiposPublicacionesTecnicasGrupos
        Instalaciones = 1
        Estructuras
        Construcción
        Otros
        Programas
        Utilidades_CAT
    End Enum


#End Region

#Region "cheks"

    ''' <summary>
    ''' Pendiente is 0, the value of an unassigned field; the values run 0 to 3.
    ''' </summary>
    Public Enum iTiposEstadosResincronizacion
        Pendiente = 0
        EliminadoEnCliente = 1
        Resincronizado = 2
        EliminacionNoPermitidaEnTraza = 3
    End Enum

    Public Enum iTiposPagos
        Liquidaciones = 1
        Cuotas = 2
        PagosColegios = 3
    End Enum

    Public Enum iTiposCanalesEconomicos
        Transferencia = 1
        Talon = 2
        Caja = 3
        Domiciliacion = 4
    End Enum

    ''' <summary>
    ''' Explicit values from 1 to 22 with 8, 12 and 14 unused; since Minutas shares 5 with
    ''' TipoDescuentoMinuta, converting 5 to a name returns one of the two, not a fixed one.
    ''' </summary>
    Public Enum iTiposConceptosEconomicos
        TipoDescuentoSede = 1
        TipoDescuentoDelegacion = 2
        TipoDescuentoSedeOO = 3
        TipoDescuentoDelegacionOO = 4
        TipoDescuentoMinuta = 5
        TipoDescuentoAsemas = 6
        TipoDescuentoUniversidad = 7
        TipoDescuentoContabilidad = 9
        TipoDescuentoHonorariosMinuta = 10
        TipoDescuentoDV = 11
        TipoFav = 13
        TipoServicioVisado = 15
        TipoServicioVisadoOO = 16
        ''' <summary>The commission (encargo) concept the encargantes' avisos look for.</summary>
        eEncargo = 17
        SELLO_PROVISIONAL = 18
        REPERCUSION_COSTE = 19
        DescuentoCentroUnidadadAdministrativa = 20
        FacturacionHonorarios = 21
        Editable_por_el_Colegiado = 22
        ''' <summary>The fees' identifier (037 PreparaMinutasProvisionalesParaGrabacion), that of their concept type, TipoDescuentoMinuta.</summary>
        Minutas = 5
    End Enum

#End Region

#Region "Secciones de mensajes contextuales"

    ''' <summary>
    ''' No member has a value, so each takes its position: Firma 0, AsistenteOtrosTramites 13,
    ''' Usuarios 14, Construccion 15, up to RegistroDocumental 22. A member inserted in the middle
    ''' shifts the number of every member after it, though not its name.
    ''' </summary>
    Public Enum SeccionesAyudaContextual
        Firma
        Certificados
        CertificadosNoTORTAFEN
        Asistente
        AsistenteCambioTipoDocumento
        AsistenteGruposTematicos
        AsistenteFases
        AsistenteDocumentoModificado
        AsistenteDocumentoNuevo
        AsistenteDocumentoTecnico
        AsistenteDocumentacionTecnica
        AsistenteTiposDocumentos
        AsistenteTiposDocumentacion

        AsistenteOtrosTramites
        ''' <summary>The help on the user's certificates (FormCertificadosCliente).</summary>
        Usuarios
        ' The help sections of the earlier new-document wizard (032 WizardDocumentoNuevo1-4): the
        ' name is what the help address carries.
        Construccion
        Fases
        Modificaciones
        DocNueva
        DocTecnicos
        DocTecnicos2
        OtrosTramites
        RegistroDocumental
    End Enum
#End Region

#Region "Ambitos de areas geográficas"

    ''' <summary>
    ''' As Integer is the default underlying type. The numbers fall from Localidad (5) to Pais (1)
    ''' in declaration order, and Enum.GetValues returns them the other way, Pais first.
    ''' </summary>
    Public Enum AmbitosAreasGeograficas As Integer
        Localidad = 5
        Municipio = 4
        Provincia = 3
        Region = 2
        Pais = 1
    End Enum

#End Region

#Region "Constantes que nombran los componentes de servidor (añadidas para RegistroDocumental)"
    ' Names the server components use and that this module did not declare. Values are numbered in
    ' the order the callers use them, 0 for the member that means none.

    Public Enum CategoriasArchivos
        ''' <summary>
        ''' Documento is 1 here, while 1 in TiposCategoriasArchivos is CFO; the two enums are
        ''' separate types.
        ''' </summary>
        Documento = 1
    End Enum

    ''' <summary>
    ''' A class nested in the module, NotInheritable so nothing derives from it; its members are
    ''' reached through the class name, as in Constantes_Booleanos.BooleanByte.True, unlike the
    ''' module's own members. BooleanByte holds a flag in one byte, False 0 and True 1; the brackets
    ''' let the keywords serve as member names.
    ''' </summary>
    Public NotInheritable Class Constantes_Booleanos
        Public Const Boolean_True As Boolean = True
        Public Enum BooleanByte As Byte
            [False] = 0
            [True] = 1
        End Enum
    End Class

    ''' <summary>
    ''' Nested like Constantes_Booleanos, so its TiposTrabajo is a different type from the module's
    ''' TiposTrabajos: ENCOMENDA is 1 here, while 1 there is FasesEdificacion.
    ''' </summary>
    Public NotInheritable Class Constantes_Tramitacion
        Public Enum TiposTrabajo
            ENCOMENDA = 1
            LIBRO_INCIDENCIAS = 2
        End Enum
    End Class

    Public Enum TipoProceso
        tramitacion = 1
    End Enum

    Public Enum TiposAreas
        Administrativo = 1
    End Enum

    ''' <summary>
    ''' TiposDeDocumento and TiposDeDocumentos differ by one letter and are unrelated types; each
    ''' starts at 1.
    ''' </summary>
    Public Enum TiposDeDocumento
        CFP = 1
        Encargo = 2
    End Enum

    Public Enum TiposDeDocumentos
        AutorizacionCertificadoFinalObra = 1
    End Enum

    Public Enum TiposDireccionesIncidencias
        Aviso = 1
    End Enum

    ''' <summary>
    ''' VacioOSinArchivos is 0, the value of a field of this type before assignment.
    ''' </summary>
    Public Enum TiposEstadoVisualEstructura
        VacioOSinArchivos = 0
        NormalOConMenosDe20Archivos = 1
        FirmasRestantes = 2
    End Enum

    Public Enum iTipoDocumentoTitulo
        ModificacionProyectoEnEjecucion = 1
    End Enum

    ''' <summary>A flag stored as a number: Cierto (1) or Falso (0).</summary>
    Public Enum CosasGuapas
        Falso = 0
        Cierto = 1
    End Enum

    ''' <summary>
    ''' Demolicion_Urbanizacion (1) is distinct from tiposGruposTematicosCalculo.Demolicion (2); the
    ''' values run 1 to 4 with no gap.
    ''' </summary>
    Public Enum tiposCalculoGrupoTematico
        Demolicion_Urbanizacion = 1
        sustitucionDeRedesYPavimentacion = 2
        EdificioPreexistente = 3
        Demoler_Baleirar_Edificio = 4
    End Enum

#End Region

End Module
