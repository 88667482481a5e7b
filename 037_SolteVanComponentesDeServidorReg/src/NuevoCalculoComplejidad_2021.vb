Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Databases
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Log
Imports Generic.Log.Server.LogServer

''' <summary>
''' Clase que calcula complejida
''' </summary>
''' <remarks></remarks>
Public Class NuevoCalculoComplejidad_2021

#Region "Declaraciones"

    ''' <summary>
    ''' Titles with an id up to and including this value take their complexity from Dificultad
    ''' instead of being calculated.
    ''' </summary>
    Private Const ID_DOCUMENTOS_TITULOS_MIN_NUEVO_METODO As Integer = 200 'El identificador de tipo de documento mínimo donde se incluye la superficie de los nuevos replanteos

    'Documentacion Complejidad fija
    Private Const COMPLEJIDAD_MINIMA_SUPERVISION_PROXECTO_BASICO As Double = 60 'complejidad minima de visado cuando el tipo de trabajo es proyecto basico de ejecución
    ''' <summary>
    ''' This title always gets COMPLEJIDAD_MINIMA_SUPERVISION_PROXECTO_BASICO as its group minimum.
    ''' </summary>
    Private Const ID_TIPO_DOCUMENTO_TITULO_BASICO As Integer = 248 'Proxecto Básico e de Execución de Edificación

    'Correccion basica
    Private Const COMPLEJIDAD_MINIMA_SUPERVISION_CORRECCION_BASICA As Double = 15 'pone un mínimo que es el que trae campo visado de la tabla Tipos_Wizard_Documentos_Grupos_Tematicos ,'= 150 'complejidad minima de visado cuando el tipo de trabajo es CORRECTION BASICA

    'Factores para calculo de complejidad variable
    Private Const DERRUBO_fo As Double = 0.3
    ''' <summary>
    ''' The fo factors are used only in the Derrubo, Urbanizacion and Planeamento branches of
    ''' Calcula_Complejidad_Variable.
    ''' </summary>
    Private Const URBANIZACION_fo As Double = 0.5
    Private Const PLANEAMENTO_fo As Double = 0.25

    ''' <summary>
    ''' The matching fu factors for those same branches.
    ''' </summary>
    Private Const DERRUBO_fu As Double = 0.3
    Private Const URBANIZACION_fu As Double = 0.6
    Private Const PLANEAMENTO_fu As Double = 0.6

    ''' <summary>
    ''' Multiplies the gross area in hectares by the average edificabilidade to give Sc.
    ''' </summary>
    Private Const FACTOR_RESIDENCIAL_HOSTALEIRO_Urbanizacion_Planeamento_Tipo_De_Edificabilidade As Double = 2400
    Private Const FACTOR_TERCIARIO_INDUSTRIAL_Urbanizacion_Planeamento_Tipo_De_Edificabilidade As Double = 1800
    ''' <summary>
    ''' Multiplies the variable complexity when an installations project was already approved.
    ''' </summary>
    Private Const PORCENTAXE_REDUCCION_EXISTE_DOCUMENTACION_PROXECTO_PARCIAL_PREVIAMENTE_VISADA As Double = 0.8

    'Precio unitario
    Private Const PRECIO_UNITARIO_define_complicacion As Double = 0.76 '€/ud.C

    'Id de los documentos parciales preguntados en el wizard
    Private Const ID_DDBB_PROXECTO_PARCIAL_INSTALACIONES_YA_VISADO As Integer = 8

    ''' <summary>
    ''' Parameter ids looked up in Baremacion_Parametros.
    ''' </summary>
    Private Const ID_DDBB_PARAMETRO_VOLUMEN_DEMOLICION As Integer = 184
    Private Const ID_DDBB_PARAMETRO_SUPERFICIE_BRUTA_AMBITO_HA As Integer = 185
    Private Const ID_DDBB_PARAMETRO_EDIFICABILIDAD As Integer = 186
    Private Const ID_DDBB_PARAMETRO_USO_CARACTERISTICO As Integer = 187

    'valores factor obra por ID_Caso
    Private Const ID_fo_CASO_1 As Double = 1.3
    ''' <summary>
    ''' The fo value for each case returned by Get_ID_Caso_Fo_Factor_Obra.
    ''' </summary>
    Private Const ID_fo_CASO_2 As Double = 0.65
    Private Const ID_fo_CASO_3 As Double = 0.8
    Private Const ID_fo_CASO_4 As Double = 0.25
    Private Const ID_fo_CASO_5 As Double = 0.1
    Private Const ID_fo_CASO_6 As Double = 1.1
    Private Const ID_fo_CASO_7 As Double = 0.8

    'Clave string de configuracion
    Private DBPROVIDER_KEY_ACCESS As String = "DBCentral"
    ''' <summary>
    ''' Both keys start with the same value and are replaced by the first constructor.
    ''' </summary>
    Private DBPROVIDER_KEY_SQLSERVER As String = "DBCentral"

    'Tipo de cálculo que se hace
    Private oTipo_Calculo_Grupo_Tematico As Tipo_Calculo_Grupos_Tematicos = Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable

    'Precio unitario vigente
    Private Pu As Double = PRECIO_UNITARIO_define_complicacion

    'Datasets de tipos documentos
    Private dSetTipos As DataSet

    'Dataset de los cálculos realizados
    Private dSetCalculos As DataSet

    'Dataset que contiene el origen de los datos para realizar el cálculo
    Private dSetDatosACalcular As DataSet

    'recoge el tipo de Autorización municipal que se esta calculando
    Private id_Tipo_Grupo_Obra As Int32

    'recoge el tipo de grupo temático 
    Private id_Tipo_Tramitacion_Municipal As Int32

    'Recoge el tipo de fas
    Private Id_Fase As Int32

    'recoge el tipo de documento titulo
    Private id_tipo_documento_titulo As String

    'tipo de tramitacion del visado (visado normal, registro , etc). Se permiten tipos de tramitación mas alla
    Private id_tipo_tramitacion As TipoTramitacion

    'determina si el documento a calcular el complejidad es un documento de la oficina virtual antigua anterior al 2011 en tal_visado
    Private bDocumentoComplejidadAnterior As Boolean

    'Descripcion de tipo de modificaciones del trabajo
    Private b_Tipo_Modificacion_Traballo_Novo As Boolean
    Private b_Tipo_Modificacion_Correccion_Basica As Boolean
    Private b_Tipo_Modificacion_Modificacion_Substancial As Boolean
    Private b_Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion As Boolean

    'Determina si el documento tiene "Complejidad fija" información por el wizard y no por el análsis de un proyecto
    Private cTipo_Documento_EsComplejidad_Fija As Boolean

    'Determina si tipo de documento "Electricidad" ha sido visado previamente como proxecto parcial de instalaciones
    Private bTiene_Proyecto_Parcial_Instalaciones_Previamente_Visado As Boolean

    'Variables para realizar el cálculo
    'superficie calculo
    Private Sc_superficie_calculo As Double

    'Complejidad Calculo
    Private Cc_complexidade_calculo As Double


    'Factor documental
    Private fd_factor_documental As Double = 1

    'Complejidad variable calculada
    Private C_complexidade_variable_total As Double

    'Precio trámite
    Private d_Prezo_Tramitacion As Double

    'Superficie reducida calculada
    Private Sr_superficie_reducida As Double


    'Variables adicionales que pueden hacer falta para otros grupos temáticos diferentes a edificación
    'Derrubo: Datos para calcular complejidad variable
    Private oDerrubo_Volume_Edificacion_Demoler_Baleirar As Double
    'Tipo_Calculo_Grupos_Tematicos.Urbanizacion' Or tipo_calculo=Tipo_Calculo_Grupos_Tematicos.Planeamento
    Private oUrbanizacion_Planeamento_Superficie_bruta_ambito As Double
    Private oUrbanizacion_Planeamento_Edificabilidade As Double
    Private oUrbanizacion_Planeamento_Tipo_De_Edificabilidade As Planeamento_Urbanizacion_Tipo_Edificabilidade
    Private obCalculoNecesitaDatosTecnicos As Boolean

    'Determina la fecha de entrada del traballo que va a servir para apliccar una regla u otra
    Private dtFechaEntradaTraballo As Date 'fecha entrada del trabajo

    'texto debug
    Private sTextoDebug As String = ""

    'Idioma
    Private id_idioma As Idioma
#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Devuelve clave accesso a la DDBB
    ''' </summary>
    Public Property DDBBTiposClaveConfigConexion() As String
        Get
            Return DBPROVIDER_KEY_ACCESS
        End Get
        Set(ByVal sValue As String)
            ' Changing the key after construction does not reload the type tables. Calcula reads
            ' its groups query through this key.
            DBPROVIDER_KEY_ACCESS = sValue
        End Set
    End Property

    ''' <summary>
    ''' Devuelve clave accesso a la DDBB
    ''' </summary>
    Public Property DDBBTiposClaveConfigConexionSqlServer() As String
        Get
            Return DBPROVIDER_KEY_SQLSERVER
        End Get
        Set(ByVal sValue As String)
            DBPROVIDER_KEY_SQLSERVER = sValue
        End Set
    End Property


    ''' <summary>
    ''' Determina la tramitación que se va a calcular la complejidad, visado o registro
    ''' </summary>
    Public Property Tipo_Tramitacion() As TipoTramitacion
        Get
            Return id_tipo_tramitacion
        End Get
        Set(ByVal Value As TipoTramitacion)
            id_tipo_tramitacion = Value
        End Set
    End Property

    ''' <summary>
    ''' Recoge el método de cálculo que se le aplica al tipo de documento
    ''' </summary>
    Public Property Tipo_Calculo_Grupo_Tematico() As Tipo_Calculo_Grupos_Tematicos
        Get
            Return oTipo_Calculo_Grupo_Tematico
        End Get
        Set(ByVal Value As Tipo_Calculo_Grupos_Tematicos)
            oTipo_Calculo_Grupo_Tematico = Value
        End Set
    End Property

    ''' <summary>
    ''' Recoge el tipo de Autorización municipal que se esta calculando
    ''' </summary>
    Public Property Tipo_Grupo_Obra() As Int32
        Get
            Return id_Tipo_Grupo_Obra
        End Get
        Set(ByVal Value As Int32)
            id_Tipo_Grupo_Obra = Value
        End Set
    End Property

    ''' <summary>
    ''' Recoge el tipo de Autorización municipal que se esta calculando
    ''' </summary>
    Public Property Tipo_Tramitacion_Municipal() As Int32
        Get
            Return id_Tipo_Tramitacion_Municipal
        End Get
        Set(ByVal Value As Int32)
            id_Tipo_Tramitacion_Municipal = Value
        End Set
    End Property

    ''' <summary>
    ''' Recoge el tipo de Fase que se esta calculando
    ''' </summary>
    Public Property Tipo_Fase() As Int32
        Get
            Return Id_Fase
        End Get
        Set(ByVal Value As Int32)

            Id_Fase = Value

        End Set
    End Property

    '''<summary>
    ''' Recoge el documento que se esta calculando
    ''' Tipos de documentos du ddbb
    ''' </summary>
    Public Property Tipo_Documento_Titulo() As Int32
        Get
            ' Before any set, the String field is Nothing and converts to 0.
            Return id_tipo_documento_titulo
        End Get

        'Tipos de documentos du ddbb
        Set(ByVal Value As Int32)

            'solo consulto las propiedades del documento cuando se ha dado valor
            id_tipo_documento_titulo = Value

        End Set

    End Property

    ''' <summary>
    ''' recoge si el documento a calcular es de la oficina virtual antigua antes de 2011
    ''' </summary>
    Public Property esDocumentoComplejidadAnterior() As Boolean
        Get
            Return bDocumentoComplejidadAnterior
        End Get
        Set(ByVal Value As Boolean)
            bDocumentoComplejidadAnterior = Value
        End Set
    End Property

    ''' <summary>
    ''' Recoge el documento que se esta calculando
    ''' Clave para calculo de documento
    ''' </summary>
    Public Property Identificador_Documento() As Int32
        Get
            Return id_tipo_documento_titulo
        End Get

        'Clave para cálculo de complejidad
        Set(ByVal Value As Int32)

            ' This sets the same field as Tipo_Documento_Titulo, but also runs
            ' ConsultarPropiedadesDocumento.
            id_tipo_documento_titulo = Value

            'consulta las propiedades del documento del que se calcula la complejidad
            ConsultarPropiedadesDocumento()
        End Set

    End Property


    ''' <summary>
    ''' Determina si el documento a realizar es un trabajo Nuevo
    ''' </summary>
    Public Property Tipo_Modificacion_Traballo_Novo() As Boolean
        Get
            Return b_Tipo_Modificacion_Traballo_Novo
        End Get
        Set(ByVal Value As Boolean)
            b_Tipo_Modificacion_Traballo_Novo = Value
        End Set
    End Property


    ''' <summary>
    ''' Determina si el documento a realizar es una modificación de corrección básica
    ''' </summary>
    Public Property Tipo_Modificacion_Correccion_Basica() As Boolean
        Get
            Return b_Tipo_Modificacion_Correccion_Basica
        End Get
        Set(ByVal Value As Boolean)
            b_Tipo_Modificacion_Correccion_Basica = Value
        End Set
    End Property

    ''' <summary>
    ''' Determina si el documento a realizar es una modificación de cambio substancial
    ''' </summary>
    Public Property Tipo_Modificacion_Modificacion_Substancial() As Boolean
        Get
            Return b_Tipo_Modificacion_Modificacion_Substancial
        End Get
        Set(ByVal Value As Boolean)
            b_Tipo_Modificacion_Modificacion_Substancial = Value
        End Set
    End Property

    ''' <summary>
    ''' Determina si el documento a realizar es una modificación motivada por el requerimiento de la administración
    ''' </summary>
    Public Property Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion() As Boolean
        Get
            Return b_Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion
        End Get
        Set(ByVal Value As Boolean)
            b_Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion = Value
        End Set
    End Property


    ''' <summary>
    ''' Volumen edificacion a demoler baleirar
    ''' </summary>
    Public Property Derrubo_Volume_Edificacion_Demoler_Baleirar() As Double
        Get
            Return oDerrubo_Volume_Edificacion_Demoler_Baleirar
        End Get
        Set(ByVal Value As Double)
            oDerrubo_Volume_Edificacion_Demoler_Baleirar = Value
        End Set
    End Property

    ''' <summary>
    ''' Superficie bruta total del ámbito en Ha
    ''' </summary>
    Public Property Urbanizacion_Planeamento_Superficie_bruta_ambito() As Double
        Get
            Return oUrbanizacion_Planeamento_Superficie_bruta_ambito
        End Get
        Set(ByVal Value As Double)
            oUrbanizacion_Planeamento_Superficie_bruta_ambito = Value
        End Set
    End Property

    ''' <summary>
    ''' Edificabilidade media total en m2/m2
    ''' </summary>
    Public Property Urbanizacion_Planeamento_Edificabilidade() As Double
        Get
            Return oUrbanizacion_Planeamento_Edificabilidade
        End Get
        Set(ByVal Value As Double)
            oUrbanizacion_Planeamento_Edificabilidade = Value
        End Set
    End Property

    ''' <summary>
    ''' Determina el tipo de edifciabilidad Residencial/Hostaleiro ('+ de 80m2/viv') o Terciario/Industrial ('Valor 80m2/viv')
    ''' </summary>
    Public Property Urbanizacion_Planeamento_Tipo_De_Edificabilidade() As Planeamento_Urbanizacion_Tipo_Edificabilidade
        Get
            Return oUrbanizacion_Planeamento_Tipo_De_Edificabilidade
        End Get
        Set(ByVal Value As Planeamento_Urbanizacion_Tipo_Edificabilidade)
            oUrbanizacion_Planeamento_Tipo_De_Edificabilidade = Value
        End Set
    End Property


    ''' <summary>
    ''' Determina si tipo de documento "Electricidade" ha sido visado previamente como proxecto parcial de instalaciones
    ''' </summary>
    Public Property Tiene_Proyecto_Parcial_Instalaciones_Previamente_Visado() As Boolean
        Get
            Return bTiene_Proyecto_Parcial_Instalaciones_Previamente_Visado
        End Get
        Set(ByVal Value As Boolean)
            bTiene_Proyecto_Parcial_Instalaciones_Previamente_Visado = Value
        End Set
    End Property

    ''' <summary>
    ''' Muestra si el tipo de documento es "complejidad fija" y por lo tanto no se realiza cálculo aquí sino en el wizard
    ''' </summary>'
    ReadOnly Property Tipo_Documento_Es_Complejidad_Fija() As Boolean
        Get
            Return cTipo_Documento_EsComplejidad_Fija
        End Get
    End Property

    ''' <summary>
    ''' Recoge el idioma que se esta calculando
    ''' </summary>
    Public Property Idioma_Configuracion() As Int32
        Get
            Return id_idioma
        End Get
        Set(ByVal Value As Int32)
            ' Changing the language does not reload the type tables, which keep the language they
            ' were loaded with in the constructor.
            id_idioma = Value
        End Set
    End Property

    ''' <summary>
    ''' Devuelve el cálculo de complejidad variable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Complejidad_Variable() As Double
        Get
            Return C_complexidade_variable_total
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el prezo de tramitación calculado
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Prezo() As Double
        Get
            Return d_Prezo_Tramitacion
        End Get
    End Property


    ''' <summary>
    ''' Calcula el prezo unitario vigente
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Prezo_unitario() As Double
        Get
            Get_Pu_Vigente()
            ' Each read refreshes Pu from the coefficient table at the entry date, so the value
            ' depends on FechaEntradaTraballo.
            Return Pu
        End Get
    End Property

    ''' <summary>
    ''' Devuelve el dataset de cálculo de los datos que se han usado para el cálculo
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property CalculoNecesitaDatosTecnicos() As Boolean
        Get
            ' Each read runs the whole calculation again, adding Traballos rows and increasing the
            ' summed surfaces. Call Reinicia_Parametros_Calculo before reading again.
            Calcula()
            Return obCalculoNecesitaDatosTecnicos
        End Get
    End Property


    ''' <summary>
    ''' Devuelve el dataset de cálculo de los datos que se han usado para el cálculo
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property dSetDatosCalculoRealizado() As DataSet
        Get
            Return dSetCalculos
        End Get
    End Property


    ''' <summary>
    ''' Dataset que contiene el origen de los datos para realizar el cálculo
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property dSetDatosCalcular() As DataSet
        Get
            Return dSetDatosACalcular
        End Get
        Set(ByVal Value As DataSet)
            dSetDatosACalcular = Value
        End Set
    End Property


    ''' <summary>
    ''' Devuelve un datatable con los tipos de trabajos-usos con los que se puede medir la superficie
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property dTableTiposUsos_Supervision_Tecnica() As DataTable
        Get
            Dim dView As New DataView
            'Filtro los campos que necesito
            Dim dTable As New DataTable
            ' When the table is missing, an empty DataTable is returned. ToTable(True, ...) keeps
            ' only distinct rows.
            If dSetTipos.Tables("Tipos_Trabajos_Usos") IsNot Nothing Then
                dView.Table = dSetTipos.Tables("Tipos_Trabajos_Usos")
                dView.Sort = "orden ASC"
                dTable = dView.ToTable(True, "id_tipo_trabajo_uso", "nombre")
            End If
            Return dTable

        End Get
    End Property

    ''' <summary>
    ''' Devuelve un datatable con los tipos de trabajos-usos de intervalos para calcular la superficie reducida
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property dTableTiposUsos_Supervision_Tecnica_Intervalos() As DataTable
        Get
            Dim dView As New DataView
            'Filtro los campos que necesito
            Dim dTable As New DataTable
            If dSetTipos.Tables("Tipos_Trabajos_Superficie_Reducida_Intervalos") IsNot Nothing Then
                dView.Table = dSetTipos.Tables("Tipos_Trabajos_Superficie_Reducida_Intervalos")
                dTable = dView.ToTable(True, "Id_Uso", "Base")
            End If
            Return dTable

        End Get
    End Property


    ''' <summary>
    ''' Devuelve un datatable con los tipos de alturas con los que se puede medir la superficie
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property dTableTiposPlantas_Supervision_Tecnica() As DataTable
        Get
            Dim dView As New DataView
            'Filtro los campos que necesito
            Dim dTable As New DataTable
            If dSetTipos.Tables("TIPOS_Baremacion_Plantas") IsNot Nothing Then
                dView.Table = dSetTipos.Tables("TIPOS_Baremacion_Plantas")
                ' The table is rebuilt on every access. InsertaLineaDataSetCalculos reads it for
                ' each level.
                dTable = dView.ToTable(True, "Id_Tipo_Planta", "Nombre")
            End If
            Return dTable
        End Get
    End Property


    ''' <summary>
    ''' Recoge y escribe el log de las propiedades del cálculo realizado
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property TextoDebugCalculo() As String
        Get
            ' The text is rebuilt on every read and holds only a fixed heading.
            RecopilaDebugCalculo()
            Return sTextoDebug
        End Get
    End Property


    ''' <summary>
    ''' Determina la fecha entrada del traballo
    ''' </summary>
    Public Property FechaEntradaTraballo() As Date
        Get
            Return dtFechaEntradaTraballo
        End Get
        Set(ByVal Value As Date)
            dtFechaEntradaTraballo = Value
        End Set
    End Property

#End Region

#Region "Constructores"

    ''' <summary>
    ''' Crea un objeto de calculo de complejidad con las propiedades iniciales
    ''' Pensado para consultar las tablas de tipos de documentos
    ''' </summary>
    ''' <param name="ididioma">Idioma</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ididioma As Idioma, ByVal sDbProvider As String, ByVal sDbProviderSQlServer As String)

        ' The type tables must be loaded before InicializarDataSetDatosACalcular and before any
        ' call to ConsultarPropiedadesDocumento or Calcula, because those read dSetTipos.
        Try

            DBPROVIDER_KEY_ACCESS = sDbProvider
            DBPROVIDER_KEY_SQLSERVER = sDbProviderSQlServer
            'Determina que tipo de trámitación que calcular24'
            Tipo_Tramitacion = TipoTramitacion.visado

            'establece la propiedad de idioma
            id_idioma = ididioma

            'Carga los dataSet con los datos de los tipos
            'de la ddbb
            CargaDataSetTipos(id_idioma)

            'crea el dataset de donde se sacan los datos para realizar el cálculo
            InicializarDataSetDatosACalcular()

            'Inicializa el dataset de resultados del cálculo
            InicializarDataSetCalculos()


        Catch ex As LogSavedException
            ' A LogSavedException has already been logged and is passed on unchanged. Any other
            ' error is logged once and replaced with a LogSavedException.
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Crea un objeto de calculo de complejidad con las propiedades iniciales
    ''' Pensado para consultar las tablas de tipos de documentos
    ''' </summary>
    ''' <param name="ididioma">Idioma</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ididioma As Idioma)

        Try

            'establece la propiedad de idioma
            id_idioma = ididioma

            'Determina que tipo de trámitación que calcular24'
            Tipo_Tramitacion = TipoTramitacion.visado

            'Carga los dataSet con los datos de los tipos
            'de la ddbb
            CargaDataSetTipos(id_idioma)

            'crea el dataset de donde se sacan los datos para realizar el cálculo
            InicializarDataSetDatosACalcular()

            'Inicializa el dataset de resultados del cálculo
            InicializarDataSetCalculos()


        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Crea un objeto que realiza cálculo de complejidad con las propiedades iniciales,
    ''' El error que hubiese generado se devuelve en sError, sino estará vacío
    ''' Pensado para un expediente-documento en oficina elctrónica
    ''' </summary>
    ''' <param name="id_expediente">Id_expediente</param>
    ''' <param name="id_documento">Id_documento</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal id_expediente As String, _
                   ByVal id_documento As String, _
                   ByVal DbProvider As String, _
                   ByVal dbTrans As IDbTransaction)


        ' The order matters: the type tables are needed to resolve id_metodo_calculo, and the
        ' Superficies table must exist before the loader adds rows to it. The document data is
        ' read with DbProvider, while the type tables use DBPROVIDER_KEY_ACCESS.
        Try

            'establece la propiedad de idioma
            id_idioma = Idioma.galego

            'Carga los dataSet con los datos de los tipos
            'de la ddbb
            CargaDataSetTipos(id_idioma)


            'crea el dataset de donde se sacan los datos para realizar el cálculo
            InicializarDataSetDatosACalcular()


            'Inicializa el dataset de resultados del cálculo
            InicializarDataSetCalculos()

            'carga los datos del expediente documento en la ddbb
            CargaValoresDesdeExpedienteDocumento_DDBB(id_expediente, id_documento, DbProvider, dbTrans)


        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Carga de tipos"

    ''' <summary>
    ''' Carga en el dataset de tipos las tablas de tipos necesarias para el cálculo
    ''' </summary>
    ''' <param name="id_idioma">Idioma</param>
    ''' <remarks></remarks>
    Private Sub CargaDataSetTipos(ByVal id_idioma As Idioma)

        Try

            dSetTipos = New DataSet

            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Documentos_Titulos", True, True, New String() {"id_tipo_documento_titulo"}, id_idioma, False, DBPROVIDER_KEY_ACCESS)
            ' Only Tipos_Trabajos_Usos is limited to rows valid at the current moment.
            ' GetFu_Factor_Uso then filters these rows by the entry date.
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Trabajos_Usos", False, True, New String() {"Id_Tipo_Trabajo_Uso"}, id_idioma, True, DBPROVIDER_KEY_ACCESS)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Baremacion_Plantas", False, True, New String() {"Id_Tipo_Planta"}, id_idioma, False, DBPROVIDER_KEY_ACCESS)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Autorizacion_Municipal", False, True, New String() {"Id_tipo_autorizacion_municipal"}, id_idioma, False, DBPROVIDER_KEY_ACCESS)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Wizard_Grupos_Tematicos", False, True, New String() {"Id_Tipo_Grupo_Tematico"}, id_idioma, False, DBPROVIDER_KEY_ACCESS)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Trabajos_Superficie_Reducida_Intervalos", False, False, New String() {"id_intervalo"}, id_idioma, False, DBPROVIDER_KEY_ACCESS)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Baremacion_Plantas", False, True, New String() {"Id_Tipo_Planta"}, id_idioma, False, DBPROVIDER_KEY_ACCESS)
            ' The coefficient and wizard tables are read with no language join and no end-date
            ' filter, so their closed rows are kept too.
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores", True, False, Nothing, id_idioma, False, DBPROVIDER_KEY_ACCESS)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Wizard_Documentos_Grupos_Tematicos", True, False, Nothing, id_idioma, False, DBPROVIDER_KEY_ACCESS)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Lee una tabla de tipos vigentes y la añade al dataset de tipos si aún no existe
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetTableTiposDocumentosTitulos(ByRef DataSetTipos As DataSet, ByVal TablaTipos As String, ByVal sinfechafin As Boolean, ByVal conidiomas As Boolean, ByVal camposjoinidiomas As String(), ByVal id_idioma As Int32, ByVal conIntervaloTemporalValidez As Boolean, ByVal DBProvider As String)

        Try

            'Objeto con el resulado
            Dim dSet As New DataSet

            'obtiene comando que hace select de las tablas de idioma y tipo para una tabla de tipo
            Dim cmd As IDbCommand = GetQueryGenericaTiposVigentes(TablaTipos, sinfechafin, conidiomas, camposjoinidiomas, id_idioma, conIntervaloTemporalValidez, DBProvider)

            'ejecutamos la instruccion y recogemos el resultado
            Database.Item(DBProvider).GetDataSetFromQuery(cmd, dSet, TablaTipos)

            'Añade la tabla al dataset de tipos
            If dSet IsNot Nothing Then
                ' The table is copied because it already belongs to dSet. A table that is already
                ' present is not loaded again.
                If Not DataSetTipos.Tables.Contains(TablaTipos) Then DataSetTipos.Tables.Add(dSet.Tables(0).Copy)
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Devuelve el query de una tabla de tipos vigentes, con sus idiomas si se piden
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetQueryGenericaTiposVigentes(ByVal tabla As String, ByVal sinfechafin As Boolean, ByVal conidiomas As Boolean, ByVal camposjoinidiomas As String(), ByVal id_idioma As Int32, ByVal conIntervaloTemporalValidez As Boolean, ByVal DBProvider As String) As IDbCommand

        Try
            Dim cmd As IDbCommand
            Dim tabla_origen As String = tabla
            Dim tabla_idiomas As String = tabla & "_idiomas"

            'Creamos el string donde se construye la consulta
            Dim sInstruccion As New Text.StringBuilder

            'Elegimos qué campos coger
            If conidiomas Then
                sInstruccion.Append("Select " & tabla_origen & ".*," & tabla_idiomas & ".nombre ")
            Else
                sInstruccion.Append("Select " & tabla_origen & ".* ")
            End If

            sInstruccion.Append(" FROM ")
            sInstruccion.Append(tabla_origen)

            'Unimos con la tabla de idiomas
            If conidiomas Then
                sInstruccion.Append(" INNER JOIN ")
                sInstruccion.Append(tabla_idiomas)
                sInstruccion.Append(" ON ")

                Dim sJoin As String = ""
                Dim campo As String = ""
                For Each campo In camposjoinidiomas
                    If sJoin = "" Then
                        ' Several key fields are joined with AND. For example,
                        ' {"id_tipo_documento_titulo"} gives
                        ' T.id_tipo_documento_titulo=T_idiomas.id_tipo_documento_titulo.
                        sJoin = sJoin & tabla_origen & "." & campo & "=" & tabla_idiomas & "." & campo
                    Else
                        sJoin = sJoin & " AND " & tabla_origen & "." & campo & "=" & tabla_idiomas & "." & campo
                    End If
                Next
                sInstruccion.Append(sJoin)

                sInstruccion.Append(" WHERE ")
                sInstruccion.Append(tabla_idiomas & ".id_idioma=" & id_idioma)
            End If

            'Solo los tipos sin fecha final
            If Not sinfechafin Then
                ' The WHERE keyword is looked up in the text built so far, to decide whether the
                ' next condition starts the clause or is joined with AND.
                If Not sInstruccion.ToString.Contains("WHERE") Then
                    sInstruccion.Append(" WHERE ")
                Else
                    sInstruccion.Append(" AND ")
                End If
                sInstruccion.Append(tabla_origen & ".fecha_final IS NULL")
            End If

            'Solo los tipos vigentes en la fecha actual
            If conIntervaloTemporalValidez Then
                If Not sInstruccion.ToString.Contains("WHERE") Then
                    sInstruccion.Append(" WHERE ")
                Else
                    sInstruccion.Append(" AND ")
                End If
                ' CDate(Now.ToString) goes through text in the current culture, which drops
                ' fractions of a second from the comparison time.
                sInstruccion.Append(tabla_origen & ".fecha_inicio_aplicacion <= " & Database.Item(DBProvider).QueryLiteral.FromDateTime(CDate(Now.ToString)))
                sInstruccion.Append(" AND ")
                sInstruccion.Append(" ( ")
                sInstruccion.Append(" ( ")
                sInstruccion.Append(tabla_origen & ".fecha_fin_aplicacion >= " & Database.Item(DBProvider).QueryLiteral.FromDateTime(CDate(Now.ToString)))
                sInstruccion.Append(" ) ")
                sInstruccion.Append(" OR ")
                sInstruccion.Append(" ( ")
                sInstruccion.Append(tabla_origen & ".fecha_fin_aplicacion is null")
                sInstruccion.Append(" ) ")
                sInstruccion.Append(" ) ")
            End If

            'Preparamos el Command que contiene el select
            cmd = Database.Item(DBProvider).NewCommand(sInstruccion.ToString)

            'Devolvemos el command
            Return cmd

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Consulta las propiedades del documento del que se calcula la complejidad
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ConsultarPropiedadesDocumento()

        Try

            If id_tipo_documento_titulo <> -1 Then
                Dim oHashClaveValor As New Hashtable
                oHashClaveValor.Add("id_tipo_documento_titulo", id_tipo_documento_titulo)
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Devuelve el dataset con los grupos de tramitación y trabajos de la fase, grupo obra y autorización municipal
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetdSet_Grupos_Tramitacions_Traballos(ByVal DBProvider As String, ByVal id_idioma As Idioma) As DataSet

        Try

            Dim dSet As New DataSet
            Dim cmd As IDbCommand = GetQuery_Grupos_Tramitacions_Traballos(DBProvider, id_idioma)

            'ejecutamos la instruccion y recogemos el resultado
            Database.Item(DBProvider).GetDataSetFromQuery(cmd, dSet, "Tipos_Wizard_Documentos_Grupos_Tematicos")

            Return dSet

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Devuelve el query de los grupos de tramitación y trabajos
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetQuery_Grupos_Tramitacions_Traballos(ByVal DBProvider As String, ByVal id_idioma As Idioma) As IDbCommand

        Try
            Dim cmd As IDbCommand
            Dim sInstruccion As New Text.StringBuilder

            sInstruccion.Append("Select ")
            sInstruccion.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Fase, Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico, Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_autorizacion_Municipal, ")
            ' Calcula reads Id_traballo from each row as the work id of its Traballos line.
            sInstruccion.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_documento_titulo, TIPOS_Documentos_Titulos.id_tipo_documento_titulo AS Id_traballo, ")
            sInstruccion.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.rexistro, Tipos_Wizard_Documentos_Grupos_Tematicos.visado, ")
            sInstruccion.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.orden, Tipos_Wizard_Documentos_Grupos_Tematicos.visado_obrigatorio, ")
            sInstruccion.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.rexistro_obrigatorio, Tipos_Wizard_Documentos_Grupos_Tematicos.fd,  TIPOS_Documentos_Titulos_Idiomas.Nombre as traballo, Tipos_Wizard_Documentos_Grupos_Tematicos.Correcciones_Basicas_Es_Nuevo ")
            sInstruccion.Append(" FROM (TIPOS_Documentos_Titulos INNER JOIN TIPOS_Documentos_Titulos_Idiomas ON TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos_Idiomas.Id_Tipo_Documento_Titulo) INNER JOIN Tipos_Wizard_Documentos_Grupos_Tematicos ON TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo = Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_documento_titulo ")
            sInstruccion.Append(" WHERE (((Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Fase)= " & Id_Fase & ") ")
            sInstruccion.Append(" AND ((Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico)= " & id_Tipo_Grupo_Obra & ")")
            sInstruccion.Append(" AND ((Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_autorizacion_Municipal)= " & id_Tipo_Tramitacion_Municipal & ")")

            'Filtra por el documento titulo si es valido
            If id_tipo_documento_titulo IsNot Nothing AndAlso IsNumeric(id_tipo_documento_titulo) AndAlso id_tipo_documento_titulo > 0 Then sInstruccion.Append(" AND ((Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_documento_titulo)= " & id_tipo_documento_titulo & ")")

            ' Inner joins keep only current titles that have a name in the requested language.
            sInstruccion.Append(" AND ((TIPOS_Documentos_Titulos.Fecha_Final) Is Null) ")
            sInstruccion.Append(" AND ((TIPOS_Documentos_Titulos_Idiomas.Id_Idioma)=" & CInt(id_idioma) & ")) ")
            ' This order decides which row is last in the loop of Calcula, and so which row's
            ' complexity and price remain.
            sInstruccion.Append(" ORDER BY Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico, Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_autorizacion_Municipal, Tipos_Wizard_Documentos_Grupos_Tematicos.orden ")

            'Preparamos el Command que contiene el select
            cmd = Database.Item(DBProvider).NewCommand(sInstruccion.ToString)

            Return cmd

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region

#Region "Reiniciar estado cálculo complejidad"

    ''' <summary>
    ''' Reinicia las propiedades relacionadas con el cálculo de complejidad en el caso de que cambiara el tipo de fase o el tipo de documento para que no tuviera datos guardados de anteriores cálculos
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reinicia_Parametros_Calculo()

        ' Only the calculation values and both datasets are cleared. The modification flags, the
        ' entry date, Pu, the method and the old-document flag are kept.
        Try

            'Variables para realizar el cálculo
            Sc_superficie_calculo = 0

            'Complejidad Calculo
            Cc_complexidade_calculo = 0

            'Factor documental para complejidad fija
            fd_factor_documental = 1

            'Complejidad variable calculada
            C_complexidade_variable_total = 0

            'Datos para calcular complejidade variable urbanización ó planeamento
            Urbanizacion_Planeamento_Edificabilidade = 0
            ' These go through the properties, which have no side effects, so this is the same as
            ' clearing the fields.
            Urbanizacion_Planeamento_Superficie_bruta_ambito = 0
            Urbanizacion_Planeamento_Tipo_De_Edificabilidade = 0

            'Datos para calcular complejidade variable derrubo
            Derrubo_Volume_Edificacion_Demoler_Baleirar = 0

            'Prezo tramitacion
            d_Prezo_Tramitacion = 0

            'Inicializa los dataset de donde se sacan los datos para realizar el cálculo
            InicializarDataSetDatosACalcular()

            'INICIALIZA EL DATASET DE CALCULOS EN EL CASO DE QUE HUBIERA CALCULOS PREVIOS
            InicializarDataSetCalculos()


        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

#End Region

#Region "Calcula"


    ''' <summary>
    ''' Calcula la complejidad
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Calcula()

        Try

            'determina si el documento a calcula la complejidad procede de un documento de la oficina virtual antigua ante de 2011 (en talvisado) y no la nueva (bd mongo)
            CompruebaSiEsDocumentoComplejidadAnterior()

            'Asegura que tiene una fecha de entrada del traballo, es ella la que determina que método de cálculo usar
            EstableceFechaEntradaTraballo()


            'si es documento es de la oficina antigua, el cálculo es directamente sacado de la ddbb
            'y no se recalculan los datos
            'NO aplica para documentación complejidad fija
            If bDocumentoComplejidadAnterior Then


                'COMPRUEBA QUE EXISTA EL DOCUMENTO EN LA BD
                'si no hay identificador de documento no se busca 
                'un tipo de documento
                Dim dView As DataView
                Dim xElemento As Double
                If dSetTipos IsNot Nothing Then
                    If dSetTipos.Tables.Contains("Tipos_Documentos_Titulos") Then
                        dView = New DataView(dSetTipos.Tables("Tipos_Documentos_Titulos"))
                        ' This is the same filter as in CompruebaSiEsDocumentoComplejidadAnterior.
                        ' The stored Dificultad is taken as the complexity as it is, without the
                        ' group minimum or any modification rules.
                        dView.RowFilter = "id_tipo_documento_titulo='" & id_tipo_documento_titulo & "' AND id_tipo_documento_titulo<='" & ID_DOCUMENTOS_TITULOS_MIN_NUEVO_METODO & "'"

                        'Si hay alguno devuelvo ese valor
                        If dView.Count > 0 Then

                            'consula el valor de complejidad 
                            xElemento = dView(0)("Dificultad")

                            'asigna ese valor a la complejidad
                            C_complexidade_variable_total = xElemento

                            'Identifica este parámetro de cálculo
                            EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Fixa_Visado, Math.Round(C_complexidade_variable_total, 2).ToString)

                            'engade tambien al dataset el precio unitario
                            If C_complexidade_variable_total > 0 Then EngadeParametroaCalculo(ParametrosCalculo.Prezo_Unitario, Math.Round(Prezo_unitario, 2).ToString)
                        End If
                    End If
                End If
            Else

                '-----------------------------------
                'sino es documento antiguo, se calcula la complejidad y se carga la información en cada tabla de la ddbb local del calculo
                '-----------------------------------
                Dim dSet_Grupos_Tramitacions_Traballos As New DataSet
                ' Names are always read in galego here, whatever id_idioma is, and from the
                ' connection key DBPROVIDER_KEY_ACCESS.
                dSet_Grupos_Tramitacions_Traballos = GetdSet_Grupos_Tramitacions_Traballos(DBPROVIDER_KEY_ACCESS, Idioma.galego)

                If dSet_Grupos_Tramitacions_Traballos IsNot Nothing Then
                    If dSet_Grupos_Tramitacions_Traballos.Tables.Contains("Tipos_Wizard_Documentos_Grupos_Tematicos") Then

                        'variables en las que esta el trabajo, grupo obra, tipo tramitación y tipo visado
                        Dim id_traballo As String
                        Dim nome_tipo_traballo As String
                        Dim id_visado_complejidade_fixa As Int32
                        Dim id_rexistro_obrigatorio As Int32

                        'determina si ya se ha calculado el visado del trámite
                        Dim bCalculoVisadoRealizado As Boolean

                        'Variables de calculo complejidad variable
                        Dim Ca_Ca As Double
                        Dim cr_cr As Double
                        Dim C_variable_calculada As Double

                        'Coge todos los grupos di tipo de tramitación para el idioma - fase - grupo obra (de con xuntas - a subestacion de electricidad)  y tipo tramitación ( usualmente visado)
                        For Each fila As DataRow In dSet_Grupos_Tramitacions_Traballos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Rows

                            If Not IsDBNull(fila("Id_traballo")) Then id_traballo = CType(fila("Id_traballo"), String)

                            'RECOGE EL NOMBRE DEL TIPO DE TRABAJO PARA EL IDIOMA
                            If Not IsDBNull(fila("Traballo")) Then nome_tipo_traballo = fila("Traballo")

                            'ID VISADO OBRIGATORIO 
                            If Not IsDBNull(fila("visado_obrigatorio")) Then id_visado_complejidade_fixa = fila("visado_obrigatorio")

                            'ID REXISTRO_OBRIGATORIO 
                            If Not IsDBNull(fila("Rexistro_Obrigatorio")) Then id_rexistro_obrigatorio = fila("Rexistro_Obrigatorio")

                            'Calcula la complejidad de visado o registro según el tipo de documento, tipo de tramitación
                            Select Case Tipo_Tramitacion


                                ' Values of Tipo_Tramitacion other than visado (0) and registro
                                ' (2) match neither branch, so the row keeps the previous
                                ' complexity.
                                Case TipoTramitacion.visado

                                    '' --------------------------------------------------------------------------------------
                                    ''GUARDA SE O DOCUMENTO ENTRA EN VISADO, SUPERVISIÓN TÉCNICA E PRESUPOÑASTO
                                    '' --------------------------------------------------------------------------------------

                                    If Not IsDBNull(fila("visado")) Then
                                        ' A visado value of 0 marks a row whose complexity comes
                                        ' from the variable calculation. Any other value is used
                                        ' directly as a fixed complexity in the Else branch below.
                                        If fila("visado") = 0 Then

                                            'Si el trámite se hace en municipio, aunque el trámite de visado no sea de supervisión técnica, 
                                            'se calcula complejidad variable ya que es necesario conocer los datos de cálculo de supervisión técnica
                                            '--------------------------------------------------------------------------------------
                                            If Not bCalculoVisadoRealizado Then

                                                'En principio el trámite de visado de complejidad no lleva datos técnicos
                                                '1 si para el cálculo de supervisión técnica
                                                'y actualiza la determinación de si el cálculo necesita realizar datos tecnicos
                                                bCalculoVisadoRealizado = True

                                                ' Only new work or a substantial modification needs
                                                ' surfaces and runs the variable calculation. A
                                                ' basic correction never computes it here.
                                                If b_Tipo_Modificacion_Traballo_Novo = True Or b_Tipo_Modificacion_Modificacion_Substancial = True Then
                                                    obCalculoNecesitaDatosTecnicos = True

                                                    'si el trabajo es nuevo se calcula complejidad variable
                                                    Calcula_Complejidad_Variable()
                                                    C_variable_calculada = C_complexidade_variable_total
                                                End If
                                            End If
                                        End If
                                    End If

                                    'Calcula complejidad fija
                                    '--------------------------------------------------------------------------------------
                                    If Not IsDBNull(fila("visado")) Then
                                        If fila("visado") = 0 Then
                                            If Not IsDBNull(fila("fd")) Then
                                                '--------------------------------------------------------------------------------------
                                                'si la modificación es substancial o es la supervisión por traballo novo...
                                                'tiene en cuenta el factor documental para corrección para complejidade fija
                                                '--------------------------------------------------------------------------------------
                                                If b_Tipo_Modificacion_Traballo_Novo = True Or b_Tipo_Modificacion_Modificacion_Substancial = True Then

                                                    ' The documental factor scales the variable
                                                    ' complexity. For example, fd 0.6 on 250 units gives
                                                    ' 150.
                                                    Ca_Ca = fila("fd") * C_variable_calculada

                                                    'IDENTIFICA Y GUARDA LA MULTIPIcación DEL FACTOR DOCUMENTAL POR COMPLEJIDAD FIJA
                                                    If fila("fd") <> 1 Then
                                                        EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Factor_Traballo, Math.Round(fila("fd"), 2).ToString)
                                                    End If

                                                    'OJO: Como correción tenemos que comprobar si la complejidad fija que nos da, ca_ca, es menor que la Complejidade_minima_grupo_obra
                                                    ' y entonces utilizamos esta última, ver ayuda_idx
                                                    'y luego lo multiplicamos por el factor de corrección
                                                    '*************************
                                                    'comprobar la complejidad_minima_grupo_obra
                                                    Dim db_complejidade_minima_grupo_obra As Double
                                                    db_complejidade_minima_grupo_obra = GetComplejidadMinimaGrupoObra()
                                                    ' This raises the scaled value back to the group
                                                    ' minimum. For example, 60 units with fd 0.5 gives
                                                    ' 30, and that is raised to 60 again.
                                                    If db_complejidade_minima_grupo_obra > Ca_Ca Then Ca_Ca = db_complejidade_minima_grupo_obra
                                                    '**************************
                                                End If 'no es traballo novo

                                                'Si la modificación es de corrección básica ...
                                                '--------------------------------------------------------------------------------------
                                                If b_Tipo_Modificacion_Correccion_Basica = True Then

                                                    'los trámites de supervisión de complejidad fija no llevan datos técnicos
                                                    obCalculoNecesitaDatosTecnicos = False

                                                    'La corrección es una complejidad fija que ya incluye la complejidad fija + variable
                                                    'Corrección básica es de: = 15 €
                                                    Ca_Ca = COMPLEJIDAD_MINIMA_SUPERVISION_CORRECCION_BASICA

                                                    'IDENTIFICA Y GUARDA EL MÍNIMO DE COMPLEJIdamde fija ADD
                                                    EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Fixa_Visado, Math.Round(Ca_Ca, 2).ToString)
                                                End If
                                            End If ' Not IsDBNull(fila("fd")) Then

                                        Else 'No es complejidad fija
                                            '--------------------------------------------------------------------------------------
                                            'TRATAR AQUÍ LA CORRECIÓN PARA GRUPOS VARIABLES
                                            '--------------------------------------------------------------------------------------
                                            If b_Tipo_Modificacion_Correccion_Basica = True Or b_Tipo_Modificacion_Modificacion_Substancial = True Then
                                                'complejidad mínima
                                                Ca_Ca = COMPLEJIDAD_MINIMA_SUPERVISION_CORRECCION_BASICA

                                                'correción para red y telecomunicación si el docuemnto es nuevo
                                                If Not IsDBNull(fila("Correcciones_Basicas_Es_Nuevo")) Then
                                                    ' When Correcciones_Basicas_Es_Nuevo is "1", a
                                                    ' correction or substantial modification is charged
                                                    ' the row's full visado value instead of the 15-unit
                                                    ' minimum.
                                                    If fila("Correcciones_Basicas_Es_Nuevo") = "1" Then Ca_Ca = fila("visado")
                                                End If

                                            Else 'no es corrección
                                                Ca_Ca = fila("visado")
                                            End If

                                            'IDENTIFICA Y GUARDA EL MÍNIMO DE COMPLEJIdamde fija ADD
                                            EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Fixa_Visado, Math.Round(Ca_Ca, 2).ToString)

                                        End If

                                        ' The row's result becomes the reported complexity for
                                        ' every row that has a visado value.
                                        C_complexidade_variable_total = Ca_Ca

                                    End If
                                Case TipoTramitacion.registro

                                    'AQUI AUN NO SE HAN METIDO LOS TIPOS DE REGISTRO
                                    If Not IsDBNull(fila("rexistro")) Then
                                        ' Registration uses the row's rexistro value as it is, and
                                        ' none of the modification flags apply.
                                        cr_cr = fila("rexistro")

                                        C_complexidade_variable_total = cr_cr
                                        'IDENTIFICA Y GUARDA EL MÍNIMO DE COMPLEJIdamde fija ADD
                                        EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Fixa_Rexistro, Math.Round(C_complexidade_variable_total, 2).ToString)
                                    End If

                            End Select 'FIN DE SELECCION DEL TIPO DE TRAMITACIÓN


                            'añade al dataset el precio unitario
                            If C_complexidade_variable_total > 0 Then EngadeParametroaCalculo(ParametrosCalculo.Prezo_Unitario, Math.Round(Prezo_unitario, 2).ToString)

                            'Da valor al prezo unitario
                            d_Prezo_Tramitacion = C_complexidade_variable_total * Prezo_unitario


                            '--------------------------------------------------------------------------------------
                            'si el traballo es una corrección ó modificación substancial pero con requerimiento de la administración 
                            'Se cobran SOLO los honorarios variables y no los fijos de esa fase de corrección por requerimiento de la administración
                            '--------------------------------------------------------------------------------------
                            If Tipo_Tramitacion = TipoTramitacion.visado Then
                                ' A correction or substantial modification required by the
                                ' administration keeps its reported complexity, but its price is
                                ' set to 0. The check runs after the price is computed so that it
                                ' overrides it.
                                If b_Tipo_Modificacion_Correccion_Basica = True Or b_Tipo_Modificacion_Modificacion_Substancial = True Then
                                    If b_Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion = True Then
                                        EngadeParametroaCalculo(ParametrosCalculo.ExisteRequerimientoAdministracion, "")

                                        'Ahora el precio de estos trámites se calcula a partir de la complejidad variable no de ninguna que ya vaya por defecto en el tipo
                                        d_Prezo_Tramitacion = 0
                                    End If
                                End If
                            End If

                            'Añade la línea de datos de esta complejidad al dataset
                            dSetDatosACalcular.Tables("Traballos").Rows.Add(New Object() {id_traballo, nome_tipo_traballo, Ca_Ca, cr_cr, id_visado_complejidade_fixa, id_rexistro_obrigatorio, bCalculoVisadoRealizado})

                        Next 'FIN DE GRUPO DE TRAMITACION-GRUPO OBRA

                    End If 'no existe tabla de tipos de grupos-obra-tramitaciones
                End If


            End If 'llevamos aquí las complejidades de documentos de tipos antiguos por no hacer dos funciones de cálculo


        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub Calcula_Complejidad_Variable()

        Try

            Select Case oTipo_Calculo_Grupo_Tematico

                Case Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable

                    '---------------------------------------------------
                    'CALCULAMOS LA SUPERFICIE DE CALCULO POR DEFECTO ( S.c )
                    '---------------------------------------------------

                    If dSetDatosACalcular IsNot Nothing Then
                        If dSetDatosACalcular.Tables.Contains("Superficies") Then

                            'recoge cada una de las superficies de los niveles
                            For Each fila As DataRow In dSetDatosACalcular.Tables("Superficies").Rows

                                'determina si el dato de :Edificacion es True
                                Dim Edificacion As Boolean
                                ' A flag counts as set only when the stored value is 1. DBNull or
                                ' any other value counts as not set.
                                If Not IsDBNull(fila("Edificacion")) AndAlso fila("Edificacion") = 1 Then
                                    Edificacion = True
                                Else
                                    Edificacion = False
                                End If
                                'determina si el dato de :Mayor Estructura es True
                                Dim Mayor_Estructura As Boolean
                                If Not IsDBNull(fila("Mayor_Estructura")) AndAlso fila("Mayor_Estructura") = 1 Then
                                    Mayor_Estructura = True
                                Else
                                    Mayor_Estructura = False
                                End If

                                'determina si el dato de :Mayor_Envolvente es True
                                Dim Mayor_Envolvente As Boolean
                                ' From an entry year of 2018 on, the envelope flag is always
                                ' reported as not set. It does not change the fo case in either
                                ' period.
                                If Year(dtFechaEntradaTraballo) < 2018 Then
                                    If Not IsDBNull(fila("Mayor_Envolvente")) AndAlso fila("Mayor_Envolvente") = 1 Then
                                        Mayor_Envolvente = True
                                    Else
                                        Mayor_Envolvente = False
                                    End If
                                Else
                                    Mayor_Envolvente = False
                                End If

                                'determina si el dato de :Mayor Reforma Interior es True
                                Dim Mayor_Reforma_Interior As Boolean
                                If Not IsDBNull(fila("Mayor_Reforma_Interior")) AndAlso fila("Mayor_Reforma_Interior") = 1 Then
                                    Mayor_Reforma_Interior = True
                                Else
                                    Mayor_Reforma_Interior = False
                                End If

                                'determina si el dato de :Instalaciones es True
                                Dim Instalaciones As Boolean
                                If Not IsDBNull(fila("Instalaciones")) AndAlso fila("Instalaciones") = 1 Then
                                    Instalaciones = True
                                Else
                                    Instalaciones = False
                                End If

                                'determina si el dato de :Acabados es True
                                Dim Acabados As Boolean
                                If Not IsDBNull(fila("Acabados")) AndAlso fila("Acabados") = 1 Then
                                    Acabados = True
                                Else
                                    Acabados = False
                                End If

                                'CONSULTA EL ID_CASO_FOI
                                'segun las obras realizadas en el nivel se consulta cual es el factor obra
                                'Determina el ID del ID_caso_fo a aplicar encada caso según el tipo de obras realizar en ese nivel
                                Dim id_caso_fo As fo_Casos = Get_ID_Caso_Fo_Factor_Obra(Edificacion, Mayor_Estructura, Mayor_Envolvente, Mayor_Reforma_Interior, Instalaciones, Acabados)
                                Dim id_tipo_trabajo_uso As Int32 = 0
                                Dim fu_factor_uso As Double = 0
                                If Not IsDBNull(fila("Id_Uso")) Then
                                    id_tipo_trabajo_uso = fila("Id_Uso")
                                    fu_factor_uso = GetFu_Factor_Uso(id_tipo_trabajo_uso)
                                End If

                                Dim superficie As Double = 0

                                If Not IsDBNull(fila("superficie")) Then
                                    ' The level surface is multiplied by its number of floors, so
                                    ' 120 m2 on 3 floors counts as 360 m2.
                                    superficie = fila("superficie") * fila("numero_plantas")
                                End If

                                'multilica las superficies por el numero de plantas
                                Sc_superficie_calculo += superficie

                                'Inserta línea de cálculo SI HAY SUPERFICIE
                                If superficie > 0 Then InsertaLineaDataSetCalculos(IIf(fila("nivel") Is DBNull.Value, "", fila("nivel")), fila("id_tipo_planta"), fila("Numero_Plantas"), Edificacion, Mayor_Estructura, Mayor_Envolvente, Mayor_Reforma_Interior, Instalaciones, Acabados, id_tipo_trabajo_uso, superficie, id_caso_fo)

                            Next

                            'Obtiene el ID del Caso Fo de aplicar para cada caso que tenga distinto fo y fu
                            Dim d As DataTable = dSetCalculos.Tables("SuperficiesResumen").Copy

                            ' Rows of SuperficiesResumen are grouped by fo case and use, and their
                            ' surfaces are added before Sr is looked up. Two rows of the same use
                            ' and case, 200 m2 and 160 m2, form one group of 360 m2, and the
                            ' reduced surface is taken for 360 as a whole, not for each row.
                            Dim s1 = From row In d
                                     Group row By CasoFoUsoGrupo = New With {Key .Id_Caso_Fo = row.Field(Of Integer)("Id_caso_foi"), Key .Id_Uso = row.Field(Of Integer)("id_tipo_trabajo_uso")}
                                     Into Group
                                     Select Grupo = CasoFoUsoGrupo,
                                            SumaSuperficie = Group.Sum(Function(x) x.Field(Of Double)("Superficie"))

                            'recorre el resumen por Tipo de Caso utilizados para rectiicar los factores obras y el factor uso en casos de estructura(tengan o no mas obras los niveles con estructura) según CTE
                            Dim g As Object
                            ' g is declared as Object, so Grupo and SumaSuperficie are resolved by
                            ' late binding. This needs Option Strict Off.
                            For Each g In s1
                                Dim Id_Uso As Integer = g.Grupo.Id_Uso
                                Dim Id_CasoFo As Integer = g.Grupo.Id_Caso_Fo
                                ' The sum, the factors and the product are handled as Decimal. The
                                ' result becomes Double again when it is added to Cc.
                                Dim SumaSuperficie As Decimal = g.SumaSuperficie
                                Dim ValorFo As New Decimal(Get_Valor_Fo_Factor_Obra_Segun_ID_Caso(Id_CasoFo))
                                Dim ValorFu As New Decimal(GetFu_Factor_Uso(Id_Uso))
                                Dim ValorSr As New Decimal(GetSr_Superficie_Reducida(SumaSuperficie))
                                ' For example, a group with fo 1.3 (case 1), a use whose fu is 1.2
                                ' and an Sr of 250 gives 1.3 × 1.2 × 250 = 390 units. The group
                                ' sums then add up into Cc_complexidade_calculo.
                                Dim compl As Decimal = ((ValorFo * ValorFu) * ValorSr)

                                ' Cc_complexidade_calculo and Sc_superficie_calculo grow with +=
                                ' and are cleared only by Reinicia_Parametros_Calculo. Calling
                                ' Calcula twice on the same instance without a reset adds the
                                ' surfaces again.
                                Cc_complexidade_calculo += compl

                                Dim dRow As DataRow = dSetCalculos.Tables("SuperficiesResumenCasos_Fo_Fu_Agregados").NewRow
                                dRow("UsoAgregacion") = Id_Uso
                                ' The use column shows the use name when Tipos_Trabajos_Usos has
                                ' it, and keeps the numeric id otherwise.
                                Dim dView As New DataView(dSetTipos.Tables("Tipos_Trabajos_Usos"))
                                dView.RowFilter = "id_tipo_trabajo_uso='" & Id_Uso & "'"
                                'Si hay algun tipo de traballo lo selecciono
                                If dView.Count <> 0 Then dRow("UsoAgregacion") = dView(0)("nombre")
                                dRow("Caso_Fo_Agregacion") = Id_CasoFo
                                dRow("SuperficieAgregada") = SumaSuperficie
                                dRow("Valor_Fo_Caso") = ValorFo
                                dRow("Valor_Fu_Caso") = ValorFu
                                dRow("SuperficieAgregadaReferencia") = ValorSr
                                dRow("ComplejidadVariableCaso") = compl
                                dSetCalculos.Tables("SuperficiesResumenCasos_Fo_Fu_Agregados").Rows.Add(dRow)
                            Next

                        End If 'no existe la tabla de superficies calculadas

                    End If

                    'SE ACUMULA EL VALOR DE LAS COMPLEJIDADES VARIABLES Y LAS SUPERFICIES
                    '-------------------------------------------------------------------------

                    If Sc_superficie_calculo > 0 Then

                        EngadeParametroaCalculo(ParametrosCalculo.Superficie_Construida, Math.Round(Sc_superficie_calculo, 2).ToString)
                        ' C takes the summed group complexities Cc only when some surface was
                        ' found. Otherwise it keeps its earlier value, which is 0 after
                        ' Reinicia_Parametros_Calculo.
                        C_complexidade_variable_total = Cc_complexidade_calculo

                    End If

                    '---------------------------------------------------------------------------------------------
                    'para edificacion residencial, comercial y administrativa que ya han sido proyectadas previamente
                    'solo se acepta el proxecto de instalaciones si en el proyecto parcial el fo=1.3 y no se aplica el caso de obras fo
                    '---------------------------------------------------------------------------------------------
                    If bTiene_Proyecto_Parcial_Instalaciones_Previamente_Visado Then
                        ' Math.Round of 0.8 to 2 places is still 0.8. A variable complexity of 150
                        ' becomes 120 before the minimum check below.
                        C_complexidade_variable_total = C_complexidade_variable_total * Math.Round(PORCENTAXE_REDUCCION_EXISTE_DOCUMENTACION_PROXECTO_PARCIAL_PREVIAMENTE_VISADA, 2)

                        EngadeParametroaCalculo(ParametrosCalculo.Existe_Documentacion_Parcial_Previamente_Visada, Math.Round(PORCENTAXE_REDUCCION_EXISTE_DOCUMENTACION_PROXECTO_PARCIAL_PREVIAMENTE_VISADA, 2).ToString)
                    End If


                    'S.c = Superficie cálculo
                    If C_complexidade_variable_total <> 0 Then EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Variable_Calculada, Math.Round(C_complexidade_variable_total, 2).ToString)


                Case Tipo_Calculo_Grupos_Tematicos.Derrubo

                    '------------------------------------------------------------------
                    '          SI ES DEMOLICION o 'EXTRACCION DE AMIANTO' 
                    ' DEFINIMOS EL METODO DE CALCULO DE LA SUPERFICIE DE CALCULO
                    Sc_superficie_calculo = oDerrubo_Volume_Edificacion_Demoler_Baleirar / 3
                    EngadeParametroaCalculo(ParametrosCalculo.Superficie_Construida, Math.Round(Sc_superficie_calculo, 2).ToString)
                    'Calculamos S.r
                    Sr_superficie_reducida = GetSr_Superficie_Reducida(Sc_superficie_calculo)
                    ' Sc is multiplied and then divided out again, so whenever Sc is not zero the
                    ' result equals DERRUBO_fo × DERRUBO_fu × Sr = 0.09 × Sr. Sc only chooses the
                    ' interval that Sr comes from.
                    If Sc_superficie_calculo > 0 Then
                        C_complexidade_variable_total = Sc_superficie_calculo * DERRUBO_fo * DERRUBO_fu * Sr_superficie_reducida / Sc_superficie_calculo
                    Else
                        C_complexidade_variable_total = 0
                    End If
                    'Añade los paramétros que se usan para el calculo
                    EngadeParametroaCalculo(ParametrosCalculo.Superficie_Referencia, Math.Round(Sr_superficie_reducida, 2).ToString)
                    EngadeParametroaCalculo(ParametrosCalculo.Fo_Global, Math.Round(DERRUBO_fo, 2).ToString)
                    EngadeParametroaCalculo(ParametrosCalculo.Fu_Global, Math.Round(DERRUBO_fu, 2).ToString)
                    EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Variable_Calculada, Math.Round(C_complexidade_variable_total, 2).ToString)

                '-----------------
                'TODOS los demás grupos temáticos que haya que calcular cada uno de forma diferente
                'Ahora solo quedan 2 casos incluido el de edificación : 'Planeamento' Or tipo_calculo=Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable
                '-----------------
                Case Tipo_Calculo_Grupos_Tematicos.Urbanizacion, Tipo_Calculo_Grupos_Tematicos.Planeamento
                    '-----------------
                    '          SI ES urbanizacion o planeamento                  
                    '-----------------

                    '-----------------
                    'Cargamos los factores de difcultade y factor de uso
                    Dim fc_factor_complexidade As Double
                    Dim fu_factor_uso As Double
                    If oTipo_Calculo_Grupo_Tematico = Tipo_Calculo_Grupos_Tematicos.Planeamento Then
                        fc_factor_complexidade = PLANEAMENTO_fo
                        fu_factor_uso = PLANEAMENTO_fu
                    End If
                    If oTipo_Calculo_Grupo_Tematico = Tipo_Calculo_Grupos_Tematicos.Urbanizacion Then
                        fc_factor_complexidade = URBANIZACION_fo
                        fu_factor_uso = URBANIZACION_fu
                    End If

                    'Damos valor al factor de edificacion
                    Dim factor_edificacion As Double
                    ' Only the two enum values set a factor. Any other stored value, including the
                    ' 0 that Reinicia_Parametros_Calculo leaves, keeps factor_edificacion at 0 and
                    ' so Sc at 0.
                    Select Case oUrbanizacion_Planeamento_Tipo_De_Edificabilidade
                        Case Planeamento_Urbanizacion_Tipo_Edificabilidade.Residencial_Hostaleiro
                            factor_edificacion = FACTOR_RESIDENCIAL_HOSTALEIRO_Urbanizacion_Planeamento_Tipo_De_Edificabilidade
                        Case Planeamento_Urbanizacion_Tipo_Edificabilidade.Terciario_Industrial
                            factor_edificacion = FACTOR_TERCIARIO_INDUSTRIAL_Urbanizacion_Planeamento_Tipo_De_Edificabilidade
                    End Select

                    'Calculamos S.c
                    Sc_superficie_calculo = factor_edificacion * oUrbanizacion_Planeamento_Superficie_bruta_ambito * oUrbanizacion_Planeamento_Edificabilidade

                    ' Sc is factor × gross area in hectares × average edificabilidade. For
                    ' example, Residencial_Hostaleiro with 2 ha at 0.5 m2/m2 gives 2400 × 2 × 0.5
                    ' = 2400.
                    EngadeParametroaCalculo(ParametrosCalculo.Superficie_Construida, Math.Round(Sc_superficie_calculo, 2).ToString)
                    'Calculamos S.r
                    Sr_superficie_reducida = GetSr_Superficie_Reducida(Sc_superficie_calculo)
                    ' As in demolition, Sc cancels out, so C equals fc × fu × Sr. Planeamento
                    ' gives 0.25 × 0.6 = 0.15 × Sr, and Urbanizacion gives 0.5 × 0.6 = 0.30 × Sr.
                    If Sc_superficie_calculo > 0 Then
                        C_complexidade_variable_total = Sc_superficie_calculo * fc_factor_complexidade * fu_factor_uso * Sr_superficie_reducida / Sc_superficie_calculo
                    Else
                        C_complexidade_variable_total = 0
                    End If

                    EngadeParametroaCalculo(ParametrosCalculo.Superficie_Referencia, Math.Round(Sr_superficie_reducida, 2).ToString)
                    EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Variable_Calculada, Math.Round(C_complexidade_variable_total, 2).ToString)


            End Select


            'HAY UNA COMPLEJIDAD INFERIOR AL MÍNIMO ESTABELEcido (60€ HAY QUE ESTABELcerlo en las funciones correspondientes)
            Dim db_complejidade_minima_grupo_obra As Double
            db_complejidade_minima_grupo_obra = GetComplejidadMinimaGrupoObra()

            ' This minimum is applied after the partial-project reduction and after every
            ' calculation method, so neither the 0.8 factor nor a small surface can push C below
            ' the group minimum.
            If C_complexidade_variable_total < db_complejidade_minima_grupo_obra Then
                C_complexidade_variable_total = db_complejidade_minima_grupo_obra
                EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Variable_Minima, Math.Round(db_complejidade_minima_grupo_obra, 2).ToString)
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Function GetComplejidadMinimaGrupoObra() As Double
        Try

            ' Assigning Nothing to a Double function result gives 0.
            GetComplejidadMinimaGrupoObra = Nothing
            Dim valor As Double = 0
            If dSetTipos IsNot Nothing Then
                Dim dView As New DataView(dSetTipos.Tables("Tipos_Wizard_Grupos_Tematicos"))
                dView.RowFilter = "Id_Tipo_Grupo_Tematico='" & id_Tipo_Grupo_Obra & "'"
                ' The first row for the group is used. A group with no row gives a minimum of 0.
                If dView.Count > 0 Then valor = dView(0)("complejidad_minima")
            End If

            ' SI ES PROYECTO BASICO Y DE EJECUCIÓN, PONEMOS EL MÍNIMO DE 60 € PARA VISADO COMO EN LA VERSIÓN ANTIGUA
            If id_tipo_documento_titulo = ID_TIPO_DOCUMENTO_TITULO_BASICO Then
                ' The title with id ID_TIPO_DOCUMENTO_TITULO_BASICO always gets the minimum of 60,
                ' whatever the group table holds. The comparison converts the String field to a
                ' number.
                valor = COMPLEJIDAD_MINIMA_SUPERVISION_PROXECTO_BASICO
            End If

            'APUNTAMOS LA COMPLEJIDAD MÍNIMA 
            EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Variable_Minima, Math.Round(valor, 2).ToString)

            'devuelve el valor
            Return valor

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Function Get_ID_Caso_Fo_Factor_Obra(ByVal TenObrasEdificacion As Boolean, ByVal TenObrasEstructura As Boolean, ByVal TenObrasEnvolvente As Boolean, ByVal TenObrasReformaInterior As Boolean, ByVal TenObrasInstalacion As Boolean, ByVal TenObrasAcabados As Boolean) As Int32

        Try

            ' Case 1 stays when there is building work, and also when no other flag is set.
            ' TenObrasEnvolvente takes no part in choosing the case.
            Dim id_caso As Int32 = 1

            '-------------
            'Antes de procesar cada nivel y dar el valor de fo por cada nivel sumando las superficies anteriores
            ' PASO 3ª REVISAR LAS APLICACIONES DE LAS SUPERFICIES CALCULABLES A CADA NIVEL: PUEDEN SER MÁS DE UNA
            '-------------
            If Not TenObrasEdificacion Then

                ' These six tests exclude one another, so their order does not matter. Structure
                ' only gives 2, no structure with interior reform gives 3, installations only
                ' gives 4, finishes only gives 5, structure with reform gives 6, and structure
                ' with installations but no reform gives 7.
                If TenObrasEstructura And Not TenObrasReformaInterior And Not TenObrasInstalacion Then id_caso = 2
                If Not TenObrasEstructura And TenObrasReformaInterior Then id_caso = 3
                If Not TenObrasEstructura And Not TenObrasReformaInterior And TenObrasInstalacion Then id_caso = 4
                If Not TenObrasEstructura And Not TenObrasReformaInterior And Not TenObrasInstalacion And TenObrasAcabados Then id_caso = 5
                If TenObrasEstructura And TenObrasReformaInterior Then id_caso = 6
                If TenObrasEstructura And Not TenObrasReformaInterior And TenObrasInstalacion Then id_caso = 7

            End If

            'RESUMEN DE CASOS POSIBLES PRESENTADOS
            '------------------
            'CASO 1: obras de edificación (incluidas con estructura) (nueva planta y ampliación) ƒ 1,3
            'CASO 2: só obras de estructura   ƒ 0,65
            'CASO 3: só obras de reformas interiores   ƒ 0,8
            'CASO 4: só obras de instalacións ? 0,25
            'CASO 5: só obras de acabados   ƒ 0,1
            'CASO 6: obras de estructura + reformas interiores   ƒ 1,1
            'CASO 7: obras de estructura + instalacións   ƒ 0,8
            '-----------------
            Return id_caso

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    Private Function Get_Valor_Fo_Factor_Obra_Segun_ID_Caso(ByVal id_caso_fo As fo_Casos) As Double

        Try

            ' Get_ID_Caso_Fo_Factor_Obra only returns 1 to 7, so this starting value is kept only
            ' for an id outside that range.
            Dim fo_factor_obra As Double = 999999
            Select Case id_caso_fo

                Case fo_Casos.c1_nueva_planta_ampliacion : fo_factor_obra = ID_fo_CASO_1
                Case fo_Casos.c2_so_estrutura : fo_factor_obra = ID_fo_CASO_2
                Case fo_Casos.c3_so_reforma_interior : fo_factor_obra = ID_fo_CASO_3
                Case fo_Casos.c4_so_instalacions : fo_factor_obra = ID_fo_CASO_4
                Case fo_Casos.c5_so_acabados : fo_factor_obra = ID_fo_CASO_5
                Case fo_Casos.c6_estrutura_reforma_interior : fo_factor_obra = ID_fo_CASO_6
                Case fo_Casos.c7_estrutura_instalacions : fo_factor_obra = ID_fo_CASO_7


            End Select

            Return fo_factor_obra

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Función que devuelve el factor de uso según 
    ''' </summary>
    ''' <param name="id_tipo_trabajo_uso"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFu_Factor_Uso(ByVal id_tipo_trabajo_uso As Int32) As Double

        Try

            GetFu_Factor_Uso = Nothing

            'realiza la consulta ala ddbb y recoge la tabla
            If dSetTipos IsNot Nothing Then
                If dSetTipos.Tables.Contains("Tipos_Trabajos_Usos") Then
                    'Comprueba que exitse un tipo documento con la misma clave distinto al tipo documento
                    Dim dView As New DataView(dSetTipos.Tables("Tipos_Trabajos_Usos"))
                    '  son documentos antiguos('31/12/2011') 
                    If dSetTipos.Tables("Tipos_Trabajos_Usos").Columns.Contains("Fecha_Inicio_Aplicacion") Then
                        ' Tipos_Trabajos_Usos was loaded with only the rows valid today, so this
                        ' filter by entry date can only match rows valid both on that date and
                        ' now. A use with no matching row gives fu 0, and so its group contributes
                        ' no complexity.
                        dView.RowFilter = "id_tipo_trabajo_uso='" & id_tipo_trabajo_uso.ToString & "' AND Fecha_Inicio_Aplicacion<='" & dtFechaEntradaTraballo & "' and (Fecha_Fin_Aplicacion>='" & dtFechaEntradaTraballo & "' OR Fecha_Fin_Aplicacion IS NULL)"
                    Else
                        'traballo sin fecha final sobre la fecha entrada del traballo
                        dView.RowFilter = "id_tipo_trabajo_uso='" & id_tipo_trabajo_uso.ToString & "' "
                    End If

                    'Si hay alguno devuelvo ese valor
                    If dView.Count > 0 Then
                        Return dView(0)("fu")
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    Private Function GetSr_Superficie_Reducida(ByVal superficie As Double) As Double

        Try


            GetSr_Superficie_Reducida = Nothing

            'realiza la consulta ala ddbb y recoge la tabla
            If dSetTipos IsNot Nothing Then
                If dSetTipos.Tables.Contains("Tipos_Trabajos_Superficie_Reducida_Intervalos") Then
                    'Comprueba que exitse un tipo documento con la misma clave distinto al tipo documento
                    Dim dView As New DataView(dSetTipos.Tables("Tipos_Trabajos_Superficie_Reducida_Intervalos"))
                    ' An interval includes its lower bound and excludes its upper one, so a
                    ' surface equal to Superficie_Construida_Limite falls into the next interval.
                    ' When no interval matches, the function returns 0, because Nothing converts
                    ' to 0 for Double.
                    dView.RowFilter = "Superficie_Construida_Base<='" & superficie & "' and Superficie_Construida_Limite>'" & superficie & "'"

                    'Si hay alguno devuelvo ese valor
                    If dView.Count > 0 Then
                        'devuelvo valor base
                        Return dView(0)("base") + dView(0)("ft") * (superficie - dView(0)("Superficie_Construida_Base"))
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    Private Sub Get_Pu_Vigente()

        Try

            If dSetTipos IsNot Nothing Then
                If dSetTipos.Tables.Contains("Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores") Then
                    'Comprueba que exitse un tipo documento con la misma clave distinto al tipo documento
                    Dim dView As New DataView(dSetTipos.Tables("Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores"))
                    ' Pu is replaced only by the row with Id_Multiplicador_Complejidad 1 whose
                    ' period covers the entry date. When there is none, Pu keeps its previous
                    ' value, which starts as 0.76 €/ud.C.
                    dView.RowFilter = "Fecha_Inicial<='" & dtFechaEntradaTraballo & "' and Fecha_Final>='" & dtFechaEntradaTraballo & "' AND Id_Multiplicador_Complejidad='1'"

                    'Si hay alguno devuelvo ese valor
                    If dView.Count > 0 Then
                        'devuelvo ambos
                        Pu = dView(0)("Multiplicador_Complejidad")
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' determina si el documento a calcular el complejidad procede de un documento de la oficina virtual antigua ante de 2011 (en talvisado) y no la nueva (bd mongo)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CompruebaSiEsDocumentoComplejidadAnterior()

        Try

            If dSetTipos IsNot Nothing Then
                If dSetTipos.Tables.Contains("Tipos_Documentos_Titulos") Then
                    'Comprueba que exitse un tipo documento con la misma clave distinto al tipo documento
                    Dim dView As New DataView(dSetTipos.Tables("Tipos_Documentos_Titulos"))
                    ' Titles whose id is at most ID_DOCUMENTOS_TITULOS_MIN_NUEVO_METODO (200
                    ' included) are handled by the old method. The flag is set on every call
                    ' from the current title.
                    dView.RowFilter = "id_tipo_documento_titulo='" & id_tipo_documento_titulo & "' AND id_tipo_documento_titulo<='" & ID_DOCUMENTOS_TITULOS_MIN_NUEVO_METODO & "'"

                    'Si hay alguno devuelvo ese valor
                    If dView.Count > 0 Then
                        bDocumentoComplejidadAnterior = True
                    Else
                        bDocumentoComplejidadAnterior = False
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub EstableceFechaEntradaTraballo()

        Try

            ' Date.MinValue is the default of an unset Date. Without a stored entry date, the
            ' current moment decides Pu, fu and the 2018 envelope rule.
            If dtFechaEntradaTraballo.Equals(Date.MinValue) Then dtFechaEntradaTraballo = Now

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Inicializar DataSets"

    ''' <summary>
    ''' Inicializa el dataset que contiene el origen de los datos para realizar el cálculo
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InicializarDataSetDatosACalcular()
        Try

            dSetDatosACalcular = New DataSet

            '-------------------#SUPERFICIES-----------------------------------------

            Dim dTSuperficies As New DataTable("Superficies")

            '----------TIPO PLANTA----------------------------------
            Dim dCTipo_Planta As New DataColumn("Id_Tipo_Planta", GetType(Int32))

            '----------NIVEL----------------------------------
            Dim dCNivel As New DataColumn("Nivel", GetType(String))

            '----------NUMERO DE PLANTAS----------------------------------
            Dim dCNumero_Plantas As New DataColumn("Numero_Plantas", GetType(Int32))

            '----------EDIFICACION----------------------------------
            Dim dCEdificacion As New DataColumn("Edificacion", GetType(Int32))

            '----------MAYOR_ESTRUCTURA----------------------------------
            Dim dCMayor_Estructura As New DataColumn("Mayor_Estructura", GetType(Int32))

            '----------MAYOR_ENVOLVENTE----------------------------------
            Dim dCMayor_Envolvente As New DataColumn("Mayor_Envolvente", GetType(Int32))

            '----------MAYOR_REFORMA_INTEREIOR----------------------------------
            Dim dCMayor_Reforma_Interior As New DataColumn("Mayor_Reforma_Interior", GetType(Int32))

            '----------INSTALACIONES----------------------------------
            Dim dCInstalaciones As New DataColumn("Instalaciones", GetType(Int32))

            '----------ACABADOS----------------------------------
            Dim dCAcabados As New DataColumn("Acabados", GetType(Int32))

            '----------ID_USO----------------------------------
            Dim dCId_Uso As New DataColumn("Id_Uso", GetType(Int32))

            '----------SUPERFICIE----------------------------------
            Dim dCSuperficie As New DataColumn("Superficie", GetType(Double))

            dTSuperficies.Columns.Add(dCTipo_Planta)
            dTSuperficies.Columns.Add(dCNivel)
            dTSuperficies.Columns.Add(dCNumero_Plantas)
            dTSuperficies.Columns.Add(dCEdificacion)
            dTSuperficies.Columns.Add(dCMayor_Estructura)
            dTSuperficies.Columns.Add(dCMayor_Envolvente)
            dTSuperficies.Columns.Add(dCMayor_Reforma_Interior)
            dTSuperficies.Columns.Add(dCInstalaciones)
            dTSuperficies.Columns.Add(dCAcabados)
            dTSuperficies.Columns.Add(dCId_Uso)
            dTSuperficies.Columns.Add(dCSuperficie)

            'AÑADE LA TABLA AL DATASET
            If dSetDatosACalcular IsNot Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("Superficies") Then dSetDatosACalcular.Tables.Add(dTSuperficies)
            End If
            '---------------------#FIN DE SUPERFICIES---------------------------------

            '------------------------------------------
            '
            '-----Datos globales de cada tipo de trabajo formado por los que caen en el mismo grupo de tramitación y grupo obra
            '-----------------------------------------
            Dim dTTraballos As New DataTable("Traballos")

            '----------ID TRABAJO USO----------------------------------
            Dim dCId_Trabajo As New DataColumn("Id_Traballo", GetType(Int32))

            '----------TRABAJO USO----------------------------------
            Dim dCTrabajo As New DataColumn("Traballo", GetType(String))

            '----------COMPLEJIDAD_VISADO ----------------------------------
            Dim dCComplexidade_Visado As New DataColumn("Complexidade_Visado", GetType(Double))

            '----------COMPLEJIDAD_Rexistro ----------------------------------
            Dim dCComplexidade_Rexistro As New DataColumn("Complexidade_Rexistro", GetType(Double))

            '----------VISADO_OBRIGATORIO----------------------------------
            Dim dCVisado_Obrigatorio As New DataColumn("Visado_Obrigatorio", GetType(Int32))

            '----------¿Rexistro_Obrigatorio?----------------------------------
            Dim dCRexistro_Obrigatorio As New DataColumn("Rexistro_Obrigatorio", GetType(Int32))

            '----------Si hay complejidad variable----------------------------------
            Dim dCTiene_complejidad_variable As New DataColumn("Tiene_complejidad_variable", GetType(Boolean))

            dTTraballos.Columns.Add(dCId_Trabajo)
            dTTraballos.Columns.Add(dCTrabajo)
            dTTraballos.Columns.Add(dCComplexidade_Visado)
            dTTraballos.Columns.Add(dCComplexidade_Rexistro)
            dTTraballos.Columns.Add(dCVisado_Obrigatorio)
            dTTraballos.Columns.Add(dCRexistro_Obrigatorio)
            dTTraballos.Columns.Add(dCTiene_complejidad_variable)

            'AÑADE LA TABLA AL DATASET
            If dSetDatosACalcular IsNot Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("Traballos") Then dSetDatosACalcular.Tables.Add(dTTraballos)
            End If
            '---------------------#FIN DE TRABAJOS---------------------------------


        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Inicializa el dataset que recoge el resulta de los cálculos realizados
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InicializarDataSetCalculos()

        Try

            dSetCalculos = New DataSet

            '-------------------#-----------------------------------------
            '       RESUMEN DE SUPERFICIES SEGÚN ALTURAS DE PLANTAS
            '-------------------#-----------------------------------------

            Dim dTSuperficies As New DataTable("SuperficiesResumen")

            '----------NIVEL----------------------------------
            Dim dCNivel As New DataColumn("Nivel", GetType(String))

            '----------TIPO PLANTA----------------------------------
            Dim dCTipo_Planta As New DataColumn("Tipo_Planta", GetType(String))

            '----------NUMERO DE PLANTAS----------------------------------
            Dim dCNumero_Plantas As New DataColumn("Numero_Plantas", GetType(String))

            '----------EDIFICACION----------------------------------
            Dim dCEdificacion As New DataColumn("Edificacion", GetType(String))

            '----------MAYOR_ESTRUCTURA----------------------------------
            Dim dCMayor_Estructura As New DataColumn("Mayor_Estructura", GetType(String))

            '----------MAYOR_ENVOLVENTE----------------------------------
            Dim dCMayor_Envolvente As New DataColumn("Mayor_Envolvente", GetType(String))

            '----------MAYOR_REFORMA_INTEREIOR----------------------------------
            Dim dCMayor_Reforma_Interior As New DataColumn("Mayor_Reforma_Interior", GetType(String))

            '----------INSTALACIONES----------------------------------
            Dim dCInstalaciones As New DataColumn("Instalaciones", GetType(String))

            '----------ACABADOS----------------------------------
            Dim dCAcabados As New DataColumn("Acabados", GetType(String))

            '----------USO----------------------------------
            Dim dCUso As New DataColumn("Uso", GetType(String))

            '----------id_tipo_trabajo_uso----------------------------------
            Dim dCid_tipo_trabajo_uso As New DataColumn("id_tipo_trabajo_uso", GetType(Int32))

            '----------SUPERFICIE----------------------------------
            Dim dCSuperficie As New DataColumn("Superficie", GetType(Double))

            '----------ID_Caso_foi----------------------------------
            Dim dCID_Caso_foi As New DataColumn("Id_caso_foi", GetType(Int32))

            ' Id_caso_foi and id_tipo_trabajo_uso must stay Int32, and Superficie must stay
            ' Double, because the grouping in Calcula_Complejidad_Variable reads them with
            ' Field(Of Integer) and Field(Of Double).
            dTSuperficies.Columns.Add(dCNivel)
            dTSuperficies.Columns.Add(dCTipo_Planta)
            dTSuperficies.Columns.Add(dCNumero_Plantas)
            dTSuperficies.Columns.Add(dCEdificacion)
            dTSuperficies.Columns.Add(dCMayor_Estructura)
            dTSuperficies.Columns.Add(dCMayor_Envolvente)
            dTSuperficies.Columns.Add(dCMayor_Reforma_Interior)
            dTSuperficies.Columns.Add(dCInstalaciones)
            dTSuperficies.Columns.Add(dCAcabados)
            dTSuperficies.Columns.Add(dCUso)
            dTSuperficies.Columns.Add(dCid_tipo_trabajo_uso)
            dTSuperficies.Columns.Add(dCSuperficie)
            dTSuperficies.Columns.Add(dCID_Caso_foi)

            'AÑADE LA TABLA AL DATASET
            dSetCalculos.Tables.Add(dTSuperficies)
            '---------------------#FIN DE SUPERFICIES---------------------------------


            '-------------------#-----------------------------------------
            '       RESUMEN DE SUPERFICIES SEGÚN ALTURAS DE PLANTAS
            '-------------------#-----------------------------------------

            Dim dTSuperficiesResumen As New DataTable("SuperficiesResumenCasos_Fo_Fu_Agregados")

            '----------UsoAgregacion----------------------------------
            Dim dCUsoAgregacion As New DataColumn("UsoAgregacion", GetType(String))

            '----------Caso_Fo_Agregacion----------------------------------
            Dim dCCaso_Fo_Agregacion As New DataColumn("Caso_Fo_Agregacion", GetType(String))

            '----------SuperficieAgregada----------------------------------
            Dim dCSuperficieAgregada As New DataColumn("SuperficieAgregada", GetType(Double))

            '----------Valor_Fo_Caso----------------------------------
            Dim dCValor_Fo_Caso As New DataColumn("Valor_Fo_Caso", GetType(Double))

            '----------Valor_Fu_Caso----------------------------------
            Dim dCValor_Fu_Caso As New DataColumn("Valor_Fu_Caso", GetType(Double))

            '----------SuperficieAgregadaReferencia----------------------------------
            Dim dCSuperficieAgregadaReferencia As New DataColumn("SuperficieAgregadaReferencia", GetType(Double))

            '----------complejidadVariableCaso----------------------------------
            Dim dCComplejidadVariableCaso As New DataColumn("ComplejidadVariableCaso", GetType(Double))

            dTSuperficiesResumen.Columns.Add(dCUsoAgregacion)
            dTSuperficiesResumen.Columns.Add(dCCaso_Fo_Agregacion)
            dTSuperficiesResumen.Columns.Add(dCSuperficieAgregada)
            dTSuperficiesResumen.Columns.Add(dCValor_Fo_Caso)
            dTSuperficiesResumen.Columns.Add(dCValor_Fu_Caso)
            dTSuperficiesResumen.Columns.Add(dCSuperficieAgregadaReferencia)
            dTSuperficiesResumen.Columns.Add(dCComplejidadVariableCaso)

            'AÑADE LA TABLA AL DATASET
            dSetCalculos.Tables.Add(dTSuperficiesResumen)
            '---------------------#FIN DE SUPERFICIES---------------------------------


            '------------------------------------------
            '
            '-----Datos globales de cada tipo de trabajo formado por los que caen en el mismo grupo de tramitación y grupo obra
            '-----------------------------------------
            Dim dTTraballos As New DataTable("Traballos")

            '----------ID TRABAJO USO----------------------------------
            Dim dCId_Trabajo As New DataColumn("Id_Traballo", GetType(Int32))

            '----------TRABAJO USO----------------------------------
            Dim dCTrabajo As New DataColumn("Traballo", GetType(String))

            '----------COMPLEJIDAD_VISADO ----------------------------------
            Dim dCComplexidade_Visado As New DataColumn("Complexidade_Visado", GetType(Double))

            '----------COMPLEJIDAD_Rexistro ----------------------------------
            Dim dCComplexidade_Rexistro As New DataColumn("Complexidade_Rexistro", GetType(Double))

            '----------VISADO_OBRIGATORIO----------------------------------
            Dim dCVisado_Obrigatorio As New DataColumn("Visado_Obrigatorio", GetType(Int32))

            '----------¿Rexistro_Obrigatorio?----------------------------------
            Dim dCRexistro_Obrigatorio As New DataColumn("Rexistro_Obrigatorio", GetType(Int32))

            '----------Si hay complejidad variable----------------------------------
            Dim dCTiene_complejidad_variable As New DataColumn("Tiene_complejidad_variable", GetType(Boolean))

            dTTraballos.Columns.Add(dCId_Trabajo)
            dTTraballos.Columns.Add(dCTrabajo)
            dTTraballos.Columns.Add(dCComplexidade_Visado)
            dTTraballos.Columns.Add(dCComplexidade_Rexistro)
            dTTraballos.Columns.Add(dCVisado_Obrigatorio)
            dTTraballos.Columns.Add(dCRexistro_Obrigatorio)
            dTTraballos.Columns.Add(dCTiene_complejidad_variable)

            'AÑADE LA TABLA AL DATASET
            dSetCalculos.Tables.Add(dTTraballos)
            '---------------------#FIN DE TRABAJOS---------------------------------


            '------------------------------------------
            '
            '-----Parámetros de cálculo realizados
            '-----------------------------------------
            Dim dTParametros As New DataTable("ParametrosCalculo")

            '----------ID TRABAJO USO----------------------------------
            Dim dCId_Parametro As New DataColumn("Id_Parametro", GetType(Int32))

            '----------TRABAJO USO----------------------------------
            Dim dCParametro As New DataColumn("Parametro", GetType(String))

            '----------TRABAJO USO----------------------------------
            Dim dCValorParametro As New DataColumn("Valor_Parametro", GetType(String))

            ' Id_Parametro is the key for the one-value-per-parameter rule in
            ' EngadeParametroaCalculo.
            dTParametros.Columns.Add(dCId_Parametro)
            dTParametros.Columns.Add(dCParametro)
            dTParametros.Columns.Add(dCValorParametro)

            'AÑADE LA TABLA AL DATASET
            dSetCalculos.Tables.Add(dTParametros)
            '---------------------#FIN DE TRABAJOS---------------------------------


        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region


#Region "Funciones Tablas Con Información Tipos"

    '<summary>
    'Recoge del dataset de tipos un valor dada una tabla, columna, clave y valor
    ' y el valor de otra columna
    ' Devuele Nothing si no se ha podido encontrar el valor
    '</summary>
    Private Function GetValorTipo(ByVal columna As String, ByVal tabla As String, ByVal oHashClaveValor As Hashtable) As String

        Try

            GetValorTipo = Nothing

            'Si no hay propiedades de Tipo documento no busco
            If dSetTipos IsNot Nothing Then

                'no busco si no me informan de la columna de salida y la tabla de tipos
                Dim dView As New DataView(dSetTipos.Tables(tabla))

                'Selecciono las filas que tienen como clave-valor el pasado
                If oHashClaveValor IsNot Nothing Then
                    Dim i As Int32
                    ' Each key–value pair becomes an equality term in the filter, and the terms
                    ' are joined with AND.
                    For i = 0 To oHashClaveValor.Count - 1
                        If dView.RowFilter.Length = 0 Then
                            dView.RowFilter = oHashClaveValor.Keys(i) & "='" & oHashClaveValor.Values(i) & "'"
                        Else
                            dView.RowFilter = dView.RowFilter & " AND " & oHashClaveValor.Keys(i) & "='" & oHashClaveValor.Values(i) & "'"
                        End If
                    Next
                End If

                'Si hay alguno devuelvo ese valor
                If dView.Table.Columns.Contains(columna) Then
                    ' A value is returned only when exactly one row matches. A DBNull value gives
                    ' an empty string, and no match or several matches give Nothing.
                    If dView.Count = 1 Then
                        'devuelvo valor            
                        If IsDBNull(dView(0)(columna)) Then
                            Return ""
                        Else
                            Return dView(0)(columna)
                        End If
                    End If
                End If

            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function


#End Region


#Region "Cargar datos del expediente documento BD"

    ''' <summary>
    ''' Carga los datos iniciales del cálculo de complejidad desde la ddbb del
    ''' expediente documento pasado
    ''' </summary>
    ''' <param name="id_expediente"></param>
    ''' <param name="id_documento"></param>
    ''' <remarks></remarks>
    Private Sub CargaValoresDesdeExpedienteDocumento_DDBB(ByVal id_expediente As String, ByVal id_documento As String, ByVal DBProvider As String, ByVal dbTrans As IDbTransaction)

        Try

            'coge los datos de la ddbb de elementos específicos necesarios
            Dim dSetExpedienteDocumento As New DataSet
            dSetExpedienteDocumento = GetdSetTablasDatosExpedienteDocumento(id_expediente, id_documento, DBProvider, dbTrans)

            'si la tabla, datarow y columnas existen les daré valores
            If dSetExpedienteDocumento.Tables("Documentos") IsNot Nothing Then
                ' Without a Documentos row, or with a null Id_tipo_grupo_obra, nothing is loaded
                ' and the object keeps its defaults.
                If dSetExpedienteDocumento.Tables("Documentos").Rows.Count > 0 AndAlso Not IsDBNull(dSetExpedienteDocumento.Tables("Documentos").Rows(0)("Id_tipo_grupo_obra")) Then

                    'establece los valores al cálculo del dataset recogido
                    Tipo_Grupo_Obra = dSetExpedienteDocumento.Tables("Documentos").Rows(0)("Id_tipo_grupo_obra")
                    Tipo_Tramitacion_Municipal = dSetExpedienteDocumento.Tables("Documentos").Rows(0)("Id_Tipo_Autorizacion_Municipal")
                    Tipo_Fase = dSetExpedienteDocumento.Tables("Documentos").Rows(0)("Id_Tipo_Fase")
                    ' Id_visado_tramite is taken as a TipoTramitacion: 0 is visado and 2 is
                    ' registro.
                    Tipo_Tramitacion = dSetExpedienteDocumento.Tables("Documentos").Rows(0)("Id_visado_tramite")
                    Tipo_Documento_Titulo = dSetExpedienteDocumento.Tables("Documentos").Rows(0)("id_tipo_documento_titulo")

                    'Fecha entrada traballo
                    If dSetExpedienteDocumento.Tables("Documentos").Rows(0)("fecha_entrada") IsNot Nothing AndAlso Not IsDBNull(dSetExpedienteDocumento.Tables("Documentos").Rows(0)("fecha_entrada")) Then
                        ' Without a stored entry date, EstableceFechaEntradaTraballo later uses
                        ' the current moment.
                        dtFechaEntradaTraballo = (dSetExpedienteDocumento.Tables("Documentos").Rows(0)("fecha_entrada"))
                    End If


                    'Establece el tipo de que se va realizar según el grupo obra-tipo trámite-tipo grupo temático
                    'Busca determinar cual es el tipode cálculo a realizar para este tipo de trabajo, grupo obra, tipo tramite y documento titulo
                    Dim dView As DataView
                    If dSetTipos IsNot Nothing Then
                        If dSetTipos.Tables.Contains("Tipos_Wizard_Documentos_Grupos_Tematicos") Then
                            dView = New DataView(dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos"))
                            ' The method must be settled before the Select below, because it
                            ' decides which data is loaded. When there is no row or
                            ' id_metodo_calculo is null, the current method is kept, which is
                            ' Edificacion_Variable by default.
                            dView.RowFilter = " id_tipo_grupo_tematico='" & Tipo_Grupo_Obra & "' AND id_tipo_autorizacion_municipal='" & id_Tipo_Tramitacion_Municipal & "' AND id_tipo_fase='" & Id_Fase & "' AND id_tipo_documento_titulo='" & Tipo_Documento_Titulo & "'"

                            'si se ha definido un método de cálculo para el tipo documento seleccionado, coge éste
                            If dView.Count > 0 AndAlso Not IsDBNull(dView(0)("id_metodo_calculo")) Then oTipo_Calculo_Grupo_Tematico = dView(0)("id_metodo_calculo")

                        End If
                    End If


                    '-------------------------------
                    ' TIPO DE MODIFICACION TRABAJO
                    '--------------------------------
                    'SALVO QUE ME INDIQUEN LO CONTRARIO, INICIALMENTE NO SE DETERMINAN NINGUNO DE LOS TIPOS DEMODIFICACIONES
                    'ESTO EVITA ERRORES AL COLOCAR TIPO DOCUMENTO
                    'el valor de Tipo_DEmodifiucacion se va determinando por precedencia, si es "traballo novo" se asume que todas las otras opciones como correcci´´on ho modificacóin substancial
                    '-----------------------------------------------------
                    Tipo_Modificacion_Traballo_Novo = False
                    Tipo_Modificacion_Modificacion_Substancial = False
                    Tipo_Modificacion_Correccion_Basica = False
                    Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion = False

                    ' Order of precedence: a new document sets only Traballo_Novo. Otherwise
                    ' Afectan_Edificacion and No_Afectan_Edificacion can both be set. The
                    ' administration requirement is read only for documents that are not new.
                    If dSetExpedienteDocumento.Tables("Documentos_Tipos_Modificaciones").Rows.Count > 0 Then
                        If Not IsDBNull(dSetExpedienteDocumento.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Nuevo_Documento")) AndAlso dSetExpedienteDocumento.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Nuevo_Documento") = 1 Then
                            'Si es nuevo, se determian solo el trabajo nuevo y no se evalúa ningnuno
                            Tipo_Modificacion_Traballo_Novo = True
                        Else
                            'SI NO ES NUEVO SE EVALÚAN  EL RESTO DE TIPO DE TRABAJOS REAALIZADOS...
                            If Not IsDBNull(dSetExpedienteDocumento.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Modificaciones")) AndAlso dSetExpedienteDocumento.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Modificaciones") = 1 Then

                                'Si es una modificación antes de evaluar las correcciones evalúo si el documento es de modificación substancial
                                If Not IsDBNull(dSetExpedienteDocumento.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Afectan_Edificacion")) Then
                                    If dSetExpedienteDocumento.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Afectan_Edificacion") = 1 Then Tipo_Modificacion_Modificacion_Substancial = True
                                End If
                                'Si es una modificación y no es substancial se pregunta si es corrrección basica
                                If Not IsDBNull(dSetExpedienteDocumento.Tables("Documentos_Tipos_Modificaciones").Rows(0)("No_Afectan_Edificacion")) Then
                                    If dSetExpedienteDocumento.Tables("Documentos_Tipos_Modificaciones").Rows(0)("No_Afectan_Edificacion") = 1 Then Tipo_Modificacion_Correccion_Basica = True
                                End If
                            End If

                            'administración
                            If Not IsDBNull(dSetExpedienteDocumento.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Requerido_administracion")) Then
                                If dSetExpedienteDocumento.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Requerido_administracion") = 1 Then Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion = True
                            End If
                        End If

                    End If


                    'Carga de datos según el método de cálculo
                    Select Case oTipo_Calculo_Grupo_Tematico

                        Case Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable

                            '-------------------------------------------
                            ' PROYECTO PARCIAL DE INSTALACIONES YA VISADO PREVIAMENTE
                            ' Pollete, Aparcamientos, Nave de almacen hasta 1000 m2, Adecuación de local
                            '-------------------------------------------
                            Tiene_Proyecto_Parcial_Instalaciones_Previamente_Visado = False
                            ' The flag is cleared first, so a reused instance does not keep the
                            ' previous document's answer.
                            If dSetExpedienteDocumento.Tables("Documentos_Documentacion_Parcial_Visada").Rows.Count > 0 Then

                                'comprueba que el el dataview existan independientes o que el documento parcial al que haga referencia sea el de proyecto de instalacions
                                Dim dView_xtables As DataView
                                ' Only a row whose id_documentacion_parcial is
                                ' ID_DDBB_PROXECTO_PARCIAL_INSTALACIONES_YA_VISADO and whose valor
                                ' is 1 turns on the 0.8 reduction.
                                dView_xtables = New DataView(dSetExpedienteDocumento.Tables("Documentos_Documentacion_Parcial_Visada"))
                                ' MATIZ: SI ES = 1 le da el valor de que ya ha sido presentado por los tipos de proyecto a continucación.
                                dView_xtables.RowFilter = "valor='1' AND id_documentacion_parcial='" & ID_DDBB_PROXECTO_PARCIAL_INSTALACIONES_YA_VISADO & "'"

                                If dView_xtables.Count > 0 Then Tiene_Proyecto_Parcial_Instalaciones_Previamente_Visado = True
                            End If

                            'Recoge los datos iniciales para luego realizar los cálculos sea complejidad fija o variable
                            If dSetExpedienteDocumento.Tables("Trabajos_Superficies_Supervision_Tecnica").Rows.Count > 0 Then

                                For Each fila As DataRow In dSetExpedienteDocumento.Tables("Trabajos_Superficies_Supervision_Tecnica").Rows

                                    ' The values must follow the column order of the Superficies
                                    ' table in InicializarDataSetDatosACalcular, from
                                    ' Id_Tipo_Planta to Superficie.
                                    dSetDatosCalcular.Tables("Superficies").Rows.Add(New Object() {fila("id_tipo_planta"), fila("nivel"), fila("Numero_Plantas"), fila("Edificacion"), fila("Mayor_Estructura"), fila("Mayor_Envolvente"), fila("Mayor_Reforma_Interior"), fila("Instalaciones"), fila("Acabados"), fila("Id_Uso"), fila("Superficie")})


                                Next
                            End If


                        Case Tipo_Calculo_Grupos_Tematicos.Derrubo

                            '----------------------------------------------------
                            ' Inicializa las varaibles de cálculo de demoliciones
                            '----------------------------------------------------
                            oDerrubo_Volume_Edificacion_Demoler_Baleirar = 0

                            ' The volume stays 0 when the parameter row is missing or null.
                            ' Demolition then gives Sc = 0.
                            If dSetExpedienteDocumento.Tables("Baremacion_Parametros").Rows.Count > 0 Then

                                Dim dView_xtables As DataView
                                dView_xtables = New DataView(dSetExpedienteDocumento.Tables("Baremacion_Parametros"))

                                dView_xtables.RowFilter = "id_parametro='" & ID_DDBB_PARAMETRO_VOLUMEN_DEMOLICION & "'"

                                If dView_xtables.Count > 0 Then
                                    If Not IsDBNull(dView_xtables(0)("valor")) Then
                                        Derrubo_Volume_Edificacion_Demoler_Baleirar = dView_xtables(0)("valor")
                                    End If
                                End If
                            End If

                            'SI EL CALCULADO DE COMPLEJIDAD ES PLANEAMENTO O URBANIZACIÓN SE OBTIENEN LOS ATRIBUTOS NECESARIOS
                        Case Tipo_Calculo_Grupos_Tematicos.Urbanizacion, Tipo_Calculo_Grupos_Tematicos.Planeamento

                            '----------------------------------------------------
                            ' Inicializa las varaibles de cálculo de planeamento o urbanización
                            '----------------------------------------------------
                            Urbanizacion_Planeamento_Edificabilidade = 0
                            Urbanizacion_Planeamento_Superficie_bruta_ambito = 0

                            ' Each of the three values stays at 0 when its parameter row is
                            ' missing or null. The usage value must be 1 or 2 to set an
                            ' edificabilidade factor.
                            If dSetExpedienteDocumento.Tables("Baremacion_Parametros").Rows.Count > 0 Then

                                Dim dView_xtables As DataView
                                dView_xtables = New DataView(dSetExpedienteDocumento.Tables("Baremacion_Parametros"))

                                dView_xtables.RowFilter = "id_parametro='" & ID_DDBB_PARAMETRO_EDIFICABILIDAD & "'"

                                If dView_xtables.Count > 0 Then
                                    If Not IsDBNull(dView_xtables(0)("valor")) Then
                                        Urbanizacion_Planeamento_Edificabilidade = dView_xtables(0)("valor")
                                    End If
                                End If

                                dView_xtables.RowFilter = "id_parametro='" & ID_DDBB_PARAMETRO_SUPERFICIE_BRUTA_AMBITO_HA & "'"

                                If dView_xtables.Count > 0 Then
                                    If Not IsDBNull(dView_xtables(0)("valor")) Then
                                        Urbanizacion_Planeamento_Superficie_bruta_ambito = dView_xtables(0)("valor")
                                    End If
                                End If

                                dView_xtables.RowFilter = "id_parametro='" & ID_DDBB_PARAMETRO_USO_CARACTERISTICO & "'"

                                If dView_xtables.Count > 0 Then
                                    If Not IsDBNull(dView_xtables(0)("valor")) Then
                                        Urbanizacion_Planeamento_Tipo_De_Edificabilidade = dView_xtables(0)("valor")
                                    End If
                                End If

                            End If

                    End Select

                End If
            End If


        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Devuelve el dataset con todas las tablas de las que se coge información de datos
    ''' del expediente documento en la ddbb
    ''' </summary>
    ''' <param name="id_expediente"></param>
    ''' <param name="id_documento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetdSetTablasDatosExpedienteDocumento(ByVal id_expediente As String, ByVal id_documento As String, ByVal DBProvider As String, ByVal dbTrans As IDbTransaction) As DataSet
        Try

            'Añade tablas para luego hacer relación de datos entre ellas
            Dim dSet_Resultado As New DataSet
            Dim dSet_Temp As New DataSet

            'Lee las tablas de expediente documento con los datos vigentes necesarios para el cálculo
            ' de honorarios

            '--------------
            'DOCUMENTOS
            dSet_Temp = GetdSetTablaExpedienteDocumento(id_expediente, id_documento, "Documentos", DBProvider, dbTrans)
            If dSet_Temp IsNot Nothing Then
                ' A table taken from a query result is copied, because a DataTable can belong to
                ' only one DataSet.
                If dSet_Temp.Tables.Contains("Documentos") Then dSet_Resultado.Tables.Add(dSet_Temp.Tables(0).Copy)
            End If

            '--------------
            'TABLA Trabajos_Superficies_Supervision_Tecnica
            dSet_Temp = GetdSetTablaExpedienteDocumento(id_expediente, id_documento, "Trabajos_Superficies_Supervision_Tecnica", DBProvider, dbTrans)
            If dSet_Temp IsNot Nothing Then
                If dSet_Temp.Tables.Contains("Trabajos_Superficies_Supervision_Tecnica") Then
                    'Aplicamos un DW a la tabla, y luego la añadimos a la tabla qje luego llevaba al resultado, dSet_Resultado
                    Dim dView As New DataView(dSet_Temp.Tables(0))
                    ' Rows with a fecha_eliminacion are left out. ToTable keeps the source table
                    ' name, which later lookups by name depend on.
                    dView.RowFilter = "fecha_eliminacion is null"
                    dSet_Resultado.Tables.Add(dView.ToTable)
                End If
            End If

            '--------------
            'TABLA Documentos_Tipos_Modificaciones
            dSet_Temp = GetdSetTablaExpedienteDocumento(id_expediente, id_documento, "Documentos_Tipos_Modificaciones", DBProvider, dbTrans)
            If dSet_Temp IsNot Nothing Then
                If dSet_Temp.Tables.Contains("Documentos_Tipos_Modificaciones") Then dSet_Resultado.Tables.Add(dSet_Temp.Tables(0).Copy)
            End If

            '--------------
            'TABLA Baremacion_Parametros
            dSet_Temp = GetdSetTablaExpedienteDocumento(id_expediente, id_documento, "Baremacion_Parametros", DBProvider, dbTrans)
            If dSet_Temp IsNot Nothing Then
                If dSet_Temp.Tables.Contains("Baremacion_Parametros") Then dSet_Resultado.Tables.Add(dSet_Temp.Tables(0).Copy)
            End If

            '--------------
            'TABLA Documentos_Documentacion_Parcial_Visada
            dSet_Temp = GetdSetTablaExpedienteDocumento(id_expediente, id_documento, "Documentos_Documentacion_Parcial_Visada", DBProvider, dbTrans)
            If dSet_Temp IsNot Nothing Then
                If dSet_Temp.Tables.Contains("Documentos_Documentacion_Parcial_Visada") Then dSet_Resultado.Tables.Add(dSet_Temp.Tables(0).Copy)
            End If

            Return dSet_Resultado

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Devuelve el dataset de la Tabla pasada según el id_expediente
    ''' </summary>
    ''' <param name="id_expediente"></param>
    ''' <param name="id_documento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetdSetTablaExpedienteDocumento(ByVal id_expediente As String, ByVal id_documento As String, ByVal Tabla As String, ByVal DBProvider As String, ByVal dbTrans As IDbTransaction) As DataSet

        Try

            'Objeto con el resulado
            Dim dSet As New DataSet

            'obtiene comando que hace select de las tablas de idioma y tipo para una tabla de tipo
            Dim cmd As IDbCommand
            ' When the caller passes a transaction, it is attached so that the read runs inside
            ' that transaction.
            cmd = GetQueryGenericaTablaExpedienteDocumento(Tabla, id_expediente, id_documento, DBProvider)

            'Ponemos el command con la transacción actual si existiera
            If dbTrans IsNot Nothing Then cmd.Transaction = dbTrans

            'ejecutamos la instruccion y recogemos el resultado
            Database.Item(DBProvider).GetDataSetFromQuery(cmd, dSet, Tabla)

            Return dSet

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Devuelve el query de la Tabla a modificar
    ''' </summary>
    ''' <param name="tabla"></param>
    ''' <param name="id_expediente"></param>
    ''' <param name="id_documento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetQueryGenericaTablaExpedienteDocumento(ByVal tabla As String, ByVal id_expediente As String, ByVal id_documento As String, ByVal DBProvider As String) As IDbCommand

        Try
            Dim tabla_idiomas As String
            Dim cmd As IDbCommand

            'Recogemos la tabla de idiomas y código de la tabla origen
            tabla_idiomas = tabla & "_idiomas"

            'Creamos el string donde se construye la consulta
            Dim sInstruccion As New Text.StringBuilder

            'Elegimos qué campos coger
            'Cogemos siempre el numérico y el nombre
            sInstruccion.Append("Select " + tabla + ".*")

            'Cogemos las 2 tablas
            sInstruccion.Append(" FROM ")
            ' The table name is inserted as given. The two id filters that follow pass through Val
            ' and CLng, so only the leading number is kept: "12abc" becomes 12, and a non-numeric
            ' id becomes 0.
            sInstruccion.Append(tabla)

            'Filtramos la fila a seleccionar (solo valores numéricos)
            sInstruccion.Append(" where id_expediente=" & CLng(Val(id_expediente)).ToString)

            'Filtramos la fila a seleccionar (solo valores numéricos)
            sInstruccion.Append(" and id_documento=" & CLng(Val(id_documento)).ToString)

            'Preparamos el Command que contiene el select
            cmd = Database.Item(DBProvider).NewCommand(sInstruccion.ToString)

            'Devolvemos el command
            Return cmd

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

#End Region

#Region "Debug"

    ''' <summary>
    ''' Recoge el log de las propiedades del cálculo realizado
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RecopilaDebugCalculo()

        Try

            Dim sTextoDev As New Text.StringBuilder
            sTextoDev.AppendLine("<br>")
            sTextoDev.AppendLine("<h4>Detalles do cáculo realizado</h4>")

            sTextoDebug = sTextoDev.ToString

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Resumen de resultados"

    Private Sub EngadeParametroaCalculo(ByVal id_parametro As ParametrosCalculo, ByVal valor As String)

        Try

            Dim parametro As String = ""
            Select Case id_parametro

                ' Languages other than galego and castellano leave the label empty, but the value
                ' is still stored.
                Case ParametrosCalculo.Superficie_Construida
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Superficie de Cálculo, S.c"
                        Case Idioma.castellano : parametro = "Superficie de Cálculo, S.c"
                    End Select

                Case ParametrosCalculo.Superficie_Referencia
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Superficie de referencia, S.r"
                        Case Idioma.castellano : parametro = "Superficie de referencia, S.r"
                    End Select

                Case ParametrosCalculo.Complexidade_Variable_Minima
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Complexidade mínima, C.m"
                        Case Idioma.castellano : parametro = "Complejidad mínima, C.m"
                    End Select

                Case ParametrosCalculo.Complexidade_Factor_Traballo
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Redución de complexidade sobre proxecto de execución, C.pe"
                        Case Idioma.castellano : parametro = "Redución de complejidad sobre proxecto de ejecución, C.pe"
                    End Select

                Case ParametrosCalculo.Prezo_Unitario
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Prezo unitario da unidade de complexidade, P.u (€/ud.C)"
                        Case Idioma.castellano : parametro = "Precio unitario de la unidad de complejidad, P.u (€/ud.C)"
                    End Select

                Case ParametrosCalculo.Complexidade_Variable_Calculada
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Complexidade Calculada, C (ud.C)"
                        Case Idioma.castellano : parametro = "Complejidad Calculada, C (ud.C)"
                    End Select

                Case ParametrosCalculo.Fo_Global
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Factor de Obra, Fo "
                        Case Idioma.castellano : parametro = "Factor de Obra, Fo "
                    End Select

                Case ParametrosCalculo.Fu_Global
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Factor de Uso, Fu "
                        Case Idioma.castellano : parametro = "Factor de Uso, Fu "
                    End Select

                Case ParametrosCalculo.Existe_Documentacion_Parcial_Previamente_Visada
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Redución de fo por existencia de proxecto parcial previamente visado "
                        Case Idioma.castellano : parametro = "Reducción de fo por existencia de proyecto parcial previamente visado "
                    End Select

                Case ParametrosCalculo.Complexidade_Fixa_Rexistro
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Complexidade fixa rexistro (independente do tipo de modificacións) "
                        Case Idioma.castellano : parametro = "Complejidad fija registro (independiente del tipo de modificaciones) "
                    End Select

                Case ParametrosCalculo.Complexidade_Fixa_Visado
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Complexidade fixa visado (independente do tipo de modificacións) "
                        Case Idioma.castellano : parametro = "Complejidad fija visado (independiente del tipo de modificaciones) "
                    End Select

                Case ParametrosCalculo.ExisteRequerimientoAdministracion
                    Select Case id_idioma
                        Case Idioma.galego : parametro = "Gratuidade do visado (modificación por requirimento da administración) "
                        Case Idioma.castellano : parametro = "Gratuidad del visado (modificación por requerimiento de la administración) "
                    End Select


            End Select


            'Añadimos los datos al dataset
            If dSetCalculos IsNot Nothing Then

                'Si no hay propiedades de Tipo documento no busco
                Dim dView As New DataView(dSetCalculos.Tables("ParametrosCalculo"))
                ' Only the first value for each parameter id is kept, and later calls with the
                ' same id are ignored. For this reason, the minimum that
                ' GetComplejidadMinimaGrupoObra records first is the one shown, even if a later
                ' step records it again.
                dView.RowFilter = "Id_Parametro='" & id_parametro & "'"
                If dView.Count = 0 Then
                    ' Numeric text is reformatted with FormatNumber, which uses the current
                    ' culture and 2 decimals by default. Non-numeric text, such as the empty value
                    ' for the administration requirement, is stored unchanged.
                    If IsNumeric(valor) Then valor = FormatNumber(valor).ToString
                    dSetCalculos.Tables("ParametrosCalculo").Rows.Add(New Object() {id_parametro, parametro, valor})
                End If
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub InsertaLineaDataSetCalculos(ByVal Nivel As String, ByVal Id_tipo_planta As String, ByVal Numero_Plantas As String, ByVal Edificacion As Boolean, ByVal Mayor_Estructura As Boolean, ByVal Mayor_Envolvente As Boolean, ByVal Mayor_Reforma_Interior As Boolean, ByVal Instalaciones As Boolean, ByVal Acabados As Boolean, ByVal id_tipo_uso As Int32, ByVal superficie As Double, ByVal ID_Caso_foi As Int32)

        Try

            If dSetCalculos IsNot Nothing Then
                If dSetCalculos.Tables.Contains("SuperficiesResumen") Then
                    'crea una nueva fila
                    Dim newRow As DataRow = dSetCalculos.Tables("SuperficiesResumen").NewRow
                    newRow("nivel") = Nivel


                    'si existe el tipo de planta lo coge, si no queda vacio
                    newRow("Tipo_Planta") = ""

                    ' When no floor type matches, Tipo_Planta stays empty.
                    If dTableTiposPlantas_Supervision_Tecnica IsNot Nothing Then
                        'Filtro los campos que necesito
                        Dim dViewPlanta As New DataView(dTableTiposPlantas_Supervision_Tecnica)
                        dViewPlanta.RowFilter = "id_tipo_planta='" & Id_tipo_planta & "'"

                        'Si hay alguno devuelvo ese valor
                        'RESCATO EN LAS NUEVAS PLANTAS EL NOMBRE DE TIPO PLANTA
                        If dViewPlanta.Count > 0 Then newRow("Tipo_Planta") = dViewPlanta(0)("nombre")
                    End If


                    newRow("Numero_plantas") = Numero_Plantas
                    If Edificacion = True Then
                        newRow("Edificacion") = "Si"
                    Else
                        newRow("Edificacion") = ""
                    End If
                    If Mayor_Estructura = True Then
                        newRow("Mayor_Estructura") = "Si"
                    Else
                        newRow("Mayor_Estructura") = ""
                    End If
                    If Mayor_Envolvente = True Then
                        newRow("Mayor_Envolvente") = "Si"
                    Else
                        newRow("Mayor_Envolvente") = ""
                    End If
                    If Mayor_Reforma_Interior = True Then
                        newRow("Mayor_Reforma_Interior") = "Si"
                    Else
                        newRow("Mayor_Reforma_Interior") = ""
                    End If
                    If Instalaciones = True Then
                        newRow("Instalaciones") = "Si"
                    Else
                        newRow("Instalaciones") = ""
                    End If
                    If Acabados = True Then
                        newRow("Acabados") = "Si"
                    Else
                        newRow("Acabados") = ""
                    End If

                    'si existe el uso se selecciona:
                    Dim dView As New DataView(dSetTipos.Tables("Tipos_Trabajos_Usos"))
                    dView.RowFilter = "id_tipo_trabajo_uso='" & id_tipo_uso & "'"

                    'Si hay algun tipo de traballo lo selecciono
                    If dView.Count <> 0 Then newRow("uso") = dView(0)("nombre")
                    newRow("id_tipo_trabajo_uso") = id_tipo_uso

                    newRow("Superficie") = superficie
                    newRow("ID_Caso_foi") = ID_Caso_foi
                    'Añade línea a la tabla
                    dSetCalculos.Tables("SuperficiesResumen").Rows.Add(newRow)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region


    Public Function DataTableToHTMLTable(ByVal inTable As DataTable) As String
        Dim html As Text.StringBuilder = New Text.StringBuilder()

        'start table html
        html.Append("<table style='border:1px solid black'>")

        'build headers
        html.Append(Me.GetHeader(inTable))

        'build body
        html.Append(Me.GetBody(inTable))

        'end table html
        html.Append("</table>")

        'donee,  return our resultant html string
        Return html.ToString()
    End Function

    Private Function GetHeader(ByVal dTable As DataTable) As String
        Dim th As Text.StringBuilder = New Text.StringBuilder()
        th.Append("<thead><tr>")
        For Each column As DataColumn In dTable.Columns
            ' One header cell is written per column name and one cell per value. DBNull values are
            ' written as empty text.
            th.AppendFormat("<th>{0}</th>", column.ColumnName)
        Next
        th.Append("</tr></thead>")
        Return th.ToString()
    End Function

    Private Function GetBody(ByVal dTable As DataTable) As String
        Dim tbody As Text.StringBuilder = New Text.StringBuilder()
        tbody.Append("<tbody>")
        For Each row As DataRow In dTable.Rows
            tbody.Append("<tr>")
            For i As Integer = 0 To dTable.Columns.Count - 1
                tbody.AppendFormat("<td>{0}</td>", System.Net.WebUtility.HtmlEncode(row(i).ToString))
            Next
            tbody.Append("</tr>")
        Next
        tbody.Append("</tbody>")
        Return tbody.ToString
    End Function

#Region "Enumeraciones"


    ''' <summary>
    ''' The values must match the ids returned by Get_ID_Caso_Fo_Factor_Obra, which are also stored
    ''' in Id_caso_foi.
    ''' </summary>
    Public Enum fo_Casos
        c1_nueva_planta_ampliacion = 1
        c2_so_estrutura = 2
        c3_so_reforma_interior = 3
        c4_so_instalacions = 4
        c5_so_acabados = 5
        c6_estrutura_reforma_interior = 6
        c7_estrutura_instalacions = 7
    End Enum

    'Identifica los tipos de cálculo que se hacen en elos grupos temáticos
    Public Enum Tipo_Calculo_Grupos_Tematicos

        ''' <summary>
        ''' These values are compared with id_metodo_calculo from
        ''' Tipos_Wizard_Documentos_Grupos_Tematicos.
        ''' </summary>
        Edificacion_Variable = 1
        Derrubo = 2
        Urbanizacion = 3
        Planeamento = 4
    End Enum
    'Identifica los parámetros que se reconocen como calculados y se guardan en la ddbb
    Public Enum ParametrosCalculo

        ''' <summary>
        ''' The numeric value is stored in Id_Parametro, and each value can appear only once per
        ''' calculation.
        ''' </summary>
        Superficie_Construida = 0
        Complexidade_Variable_Minima = 1
        Prezo_Unitario = 2
        Complexidade_Variable_Calculada = 3
        Existe_Documentacion_Parcial_Previamente_Visada = 4
        Complexidade_Fixa_Rexistro = 5
        Complexidade_Fixa_Visado = 6
        ExisteRequerimientoAdministracion = 7
        Complexidade_Factor_Traballo = 8
        Superficie_Referencia = 9
        Fo_Global = 10
        Fu_Global = 11
    End Enum

    'Identifdica los posibles tipos de edifciabilidade a seleccionar para planeamento y urbanizacion
    Public Enum Planeamento_Urbanizacion_Tipo_Edificabilidade
        ''' <summary>
        ''' These values are compared with the stored value of parameter
        ''' ID_DDBB_PARAMETRO_USO_CARACTERISTICO.
        ''' </summary>
        Residencial_Hostaleiro = 1
        Terciario_Industrial = 2
    End Enum

    ''' <summary>
    ''' Identidica los posibles idiomas que se pueden calcular
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum Idioma
        ''' <summary>
        ''' Both languages currently give the same labels for most parameters.
        ''' </summary>
        castellano = 1
        galego = 2
    End Enum


    ''' <summary>
    ''' Identidica los posibles tipos de trámite de visado
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum TipoTramitacion

        ''' <summary>
        ''' trámite de visado
        ''' </summary>
        ''' <remarks></remarks>
        visado = 0

        ''' <summary>
        ''' Trámite de visado de solo rexistro
        ''' </summary>
        ''' <remarks></remarks>
        registro = 2
    End Enum
#End Region
End Class
