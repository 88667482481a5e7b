' Computes the complexity units and the processing price of one work of a case file. The inputs
' come either from properties set by the caller or from the case-file tables, read by id. The
' constructors load the catalogue tables into dSetTipos and create an empty input DataSet and an
' empty result DataSet. Calcula is the entry point: it takes the older fixed-difficulty path, or
' it walks the wizard rows for the current phase, thematic group and municipal authorisation. For
' each row it takes a fixed value or runs Calcula_Complejidad_Variable, applies minimums and
' multiplies by the unit price. Each step records a labelled value in ParametrosCalculo, and sums
' and results live in fields, so Reinicia_Parametros_Calculo must run between works.
Imports Generic.Log
Imports Generic.ServiceComponents
Imports System.Text
Imports Generic.Databases

''' <summary>
''' All inputs, running sums and results are instance fields, so one instance holds one calculation
''' at a time. The surface sums grow with += and ParametrosCalculo keeps the first value stored for
''' each id. A second Calcula without Reinicia_Parametros_Calculo in between therefore mixes in the
''' figures of the previous work.
''' </summary>
Public Class NuevoCalculoComplejidad_2016

#Region "Constantes"
    'PARA LOS DOCUMENTOS COMENZAR EL ID_TIPO_DOCUMENTO_TITULO POR LOS DOCUMENTOS ANTERIORES AL 01-01-2016, A PARTIR DE AHÍ SE USA EL NUEVO CÁLCULO
    Private Const ID_DOCUMENTOS_TITULOS_MIN_NUEVO_METODO As Integer = 200
    ''' <summary>
    ''' GetComplejidadMinimaGrupoObra returns this value instead of the thematic group's
    ''' complejidad_minima whenever the current title equals ID_TIPO_DOCUMENTO_TITULO_BASICO. It
    ''' replaces the group value whether that value was higher or lower.
    ''' </summary>
    Private Const COMPLEJIDAD_MINIMA_SUPERVISION_PROXECTO_BASICO As Double = 60.0
    Private Const ID_TIPO_DOCUMENTO_TITULO_BASICO As Integer = 248
    ''' <summary>
    ''' Fixed complexity for basic corrections under visado. With the default Pu of 0.76 it gives a
    ''' price of 15 × 0.76 = 11.4. When a requirement of the administration is flagged, the price is
    ''' then set to 0.
    ''' </summary>
    Private Const COMPLEJIDAD_MINIMA_SUPERVISION_CORRECCION_BASICA As Double = 15.0
    ''' <summary>
    ''' Multiplier for residential or hotel use in the Urbanizacion and Planeamento formulas: Sc =
    ''' factor × gross area × edificability. For example, 1 ha at 0.5 gives 2400 × 1 × 0.5 = 1200.
    ''' </summary>
    Private Const FACTOR_RESIDENCIAL_HOSTALEIRO_Urbanizacion_Planeamento_Tipo_De_Edificabilidade As Double = 2400.0
    ''' <summary>
    ''' Same role for tertiary or industrial use. For example, 2 ha at 0.4 gives 1800 × 2 × 0.4 =
    ''' 1440.
    ''' </summary>
    Private Const FACTOR_TERCIARIO_INDUSTRIAL_Urbanizacion_Planeamento_Tipo_De_Edificabilidade As Double = 1800.0

    ''' <summary>
    ''' Fraction removed from fo by GetFo_Factor_Obra when a partial installations project was
    ''' already visado. The amount removed is rounded to two decimals, so fo 1.3 becomes 1.3 − 0.26
    ''' = 1.04 and fo 0.5 becomes 0.5 − 0.1 = 0.4.
    ''' </summary>
    Private Const PORCENTAXE_REDUCCION_EXISTE_DOCUMENTACION_PROXECTO_PARCIAL_PREVIAMENTE_VISADA As Double = 0.2
    'PROXECTO PARCIAL, A TABLA TIPO_DOCUMENTACION_PARCIAL
    Private Const ID_DDBB_PROXECTO_PARCIAL_INSTALACIONES_YA_VISADO As Integer = 8

    'PARÁMETROS PARA EL MIGMODULE PORQUÉ ESTOS DOS MÉTODOS DE CÁLCULO, TAMBIÉN USAN EL PARÁMETRO SUPERFICIE BRUTA DE AMBITO
    'SON DE CALCULO 4 Y 5
    Private Const ID_DDBB_PARAMETRO_VOLUMEN_DEMOLICION As Integer = 184
    ''' <summary>
    ''' These ids select rows of Baremacion_Parametros in CargaValoresDesdeExpedienteDocumento_DDBB.
    ''' The demolition volume feeds the Derrubo branch. Gross area, edificability and characteristic
    ''' use feed the Urbanizacion and Planeamento branches.
    ''' </summary>
    Private Const ID_DDBB_PARAMETRO_SUPERFICIE_BRUTA_AMBITO_HA As Integer = 185
    Private Const ID_DDBB_PARAMETRO_EDIFICABILIDAD As Integer = 186
    ''' <summary>
    ''' Its valor is assigned straight to the Planeamento_Urbanizacion_Tipo_Edificabilidade enum, so
    ''' only 1 or 2 picks a factor. Any other stored value leaves the factor at 0, which makes Sc
    ''' and C zero before the group minimum is applied.
    ''' </summary>
    Private Const ID_DDBB_PARAMETRO_USO_CARACTERISTICO As Integer = 187
    'BAREMACIÓN DE PARÁMETROS (c4 Y C5)

#End Region

#Region "Factores Noviembre 2016"
    ''' <summary>
    ''' GetFo_Factor_Obra combines these work factors per plant. A plant marked as new building
    ''' takes 1.3 alone. Otherwise structure 0.3, envelope 0.3 and interior reform 0.5 add up, so
    ''' all three give 1.1. Installations add 0.2 only without interior reform, and finishes give
    ''' 0.1 only when nothing else is marked.
    ''' </summary>
    Private Const fo_EDIFICACION As Double = 1.3
    Private Const fo_ESTRUTURA As Double = 0.3
    Private Const fo_ENVOLVENTE As Double = 0.3
    Private Const fo_REFORMA_INTERIOR As Double = 0.5
    Private Const fo_INTALACIONS As Double = 0.2
    Private Const fo_ACABADOS As Double = 0.1
#End Region

#Region "Declaraciones"
    ''' <summary>
    ''' Connection key passed to Database.Item for every catalogue load in CargaDataSetTipos and for
    ''' the wizard query in Calcula.
    ''' </summary>
    Private DBPROVIDER_KEY_ACCESS As String = "DBCentral"
    Private DBPROVIDER_KEY_SQLSERVER As String = "DBCentral"
    ''' <summary>
    ''' Selects the formula branch of Calcula_Complejidad_Variable. It stays Edificacion_Variable
    ''' unless the caller sets it or, when loading from the database, a wizard catalogue row with a
    ''' non-null id_metodo_calculo matches the document.
    ''' </summary>
    Private oTipo_Calculo_Grupo_Tematico As Tipo_Calculo_Grupos_Tematicos = Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable
    ''' <summary>
    ''' Unit price per complexity unit. Get_Pu_Vigente overwrites it on every read of Prezo_unitario
    ''' when a multiplier row covers the entry date. Otherwise it keeps the last value found, or
    ''' 0.76 if none was ever found.
    ''' </summary>
    Private Pu As Double = 0.76
    Private dSetTipos As DataSet

    ''' <summary>
    ''' Result tables SuperficiesResumen, Traballos and ParametrosCalculo.
    ''' InicializarDataSetCalculos recreates them, and dSetDatosCalculoRealizado returns them to the
    ''' caller.
    ''' </summary>
    Private dSetCalculos As DataSet
    ''' <summary>
    ''' Input tables. Superficies is filled by the caller or from the case file and is read by the
    ''' Edificacion_Variable branch. Traballos gets one row per wizard row processed in Calcula.
    ''' </summary>
    Private dSetDatosACalcular As DataSet
    Private id_Tipo_Grupo_Obra As Integer 'Id_Tipo_Grupo_Obra seleccionado en expediente.tipos
    Private id_Tipo_Tramitacion_Municipal As Integer 'Id_Tipo_autorizacion_municipal del expediente
    Private Id_Fase As Integer ' Id_Fase del expediente
    ''' <summary>
    ''' Kept as text although the properties set it from Integer. It is concatenated into RowFilters
    ''' and SQL text, and only a numeric value above 0 narrows the wizard query to a single title.
    ''' </summary>
    Private id_tipo_documento_titulo As String
    ''' <summary>
    ''' Holds 0 for visado or 2 for registro. When loaded from the case file, Id_visado_tramite is
    ''' cast directly, and a value matching neither leaves Calcula's Select with no case to run for
    ''' any row.
    ''' </summary>
    Private id_tipo_tramitacion As NuevoCalculoComplejidad_2016.TipoTramitacion
    ''' <summary>
    ''' CompruebaSiEsDocumentoComplejidadAnterior sets it from the current title on every Calcula;
    ''' Reinicia_Parametros_Calculo leaves it as is.
    ''' </summary>
    Private bDocumentoComplejidadAnterior As Boolean

    ''' <summary>
    ''' Modification flags; several can be True at once. In Calcula the corrección básica test runs
    ''' after the new-work/substantial test for the same row, so it overwrites that complexity with
    ''' 15.
    ''' </summary>
    Private b_Tipo_Modificacion_Traballo_Novo As Boolean
    Private b_Tipo_Modificacion_Correccion_Basica As Boolean
    Private b_Tipo_Modificacion_Modificacion_Substancial As Boolean
    Private b_Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion As Boolean
    ''' <summary>
    ''' Set only for Edificacion_Variable when loading from the case file. While True,
    ''' GetFo_Factor_Obra lowers the fo of every plant by 20%.
    ''' </summary>
    Private bTiene_Proyecto_Parcial_Instalaciones_Previamente_Visado As Boolean

    ''' <summary>
    ''' Sc and Cc grow with += for each plant in Calcula_Complejidad_Variable, and only
    ''' Reinicia_Parametros_Calculo clears them. The unit complexity is Cc / Sc, and C = unit
    ''' complexity × Sr.
    ''' </summary>
    Private Sc_superficie_calculo As Double
    Private Cc_complexidade_calculo As Double
    Private Cc_complexidade_unitaria As Double
    Private Sr_superficie_reducida As Double
    Private fd_factor_documental As Double = 1.0 'fd  
    ''' <summary>
    ''' Result of the last complexity step. Calcula overwrites it for each wizard row, so after the
    ''' loop it holds the value of the last row processed.
    ''' </summary>
    Private C_complexidade_variable_total As Double
    ''' <summary>
    ''' Price of the last wizard row processed: C × Pu, or 0 when a requirement of the
    ''' administration makes the visado free.
    ''' </summary>
    Private d_Prezo_Tramitacion As Double
    ''' <summary>
    ''' Inputs for the Derrubo branch (volume) and for the Urbanizacion and Planeamento branches
    ''' (gross area in ha, edificability and use type). They are set through the properties or
    ''' loaded from Baremacion_Parametros.
    ''' </summary>
    Private oDerrubo_Volume_Edificacion_Demoler_Baleirar As Double
    Private oUrbanizacion_Planeamento_Superficie_bruta_ambito As Double
    Private oUrbanizacion_Planeamento_Edificabilidade As Double
    Private oUrbanizacion_Planeamento_Tipo_De_Edificabilidade As Planeamento_Urbanizacion_Tipo_Edificabilidade


    ''' <summary>
    ''' Global work factors. For Derrubo, C = Sc × 0.3 × 0.3 × Sr / Sc = 0.09 × Sr, because Sc
    ''' cancels out whenever it is positive.
    ''' </summary>
    Private Const DERRUBO_fo As Double = 0.3
    Private Const URBANIZACION_fo As Double = 0.5
    Private Const PLANEAMENTO_fo As Double = 0.25

    ''' <summary>
    ''' Matching use factors. Urbanizacion gives C = 0.5 × 0.6 × Sr = 0.3 × Sr, and Planeamento
    ''' gives 0.25 × 0.6 × Sr = 0.15 × Sr.
    ''' </summary>
    Private Const DERRUBO_fu As Double = 0.3
    Private Const URBANIZACION_fu As Double = 0.6
    Private Const PLANEAMENTO_fu As Double = 0.6

    ''' <summary>
    ''' Set True when a variable calculation runs for new work or a substantial modification, and
    ''' set False on corrección básica. Nothing else resets it, so it keeps its value across Calcula
    ''' calls and across Reinicia_Parametros_Calculo.
    ''' </summary>
    Private obCalculoNecesitaDatosTecnicos As Boolean
    ''' <summary>
    ''' Date the calculation is priced at; Date.MinValue means unset, and
    ''' EstableceFechaEntradaTraballo then replaces it with Now at the start of Calcula. The date
    ''' selects the fu rows, the Pu multiplier and whether the envelope flag still counts.
    ''' </summary>
    Private dtFechaEntradaTraballo As DateTime
    Private sTextoDebug As String = ""
    Private id_idioma As NuevoCalculoComplejidad_2016.Idioma


    ''' <summary>
    ''' Values match the stored valor of the characteristic-use parameter and choose which factor
    ''' multiplies the gross area.
    ''' </summary>
    Public Enum Planeamento_Urbanizacion_Tipo_Edificabilidade
        Residencial_Hostaleiro = 1
        Terciario_Industrial = 2
    End Enum

    ''' <summary>
    ''' Values come from id_metodo_calculo in the wizard catalogue and choose the formula in
    ''' Calcula_Complejidad_Variable.
    ''' </summary>
    Public Enum Tipo_Calculo_Grupos_Tematicos
        Edificacion_Variable = 1
        Derrubo = 2
        Urbanizacion = 3
        Planeamento = 4
    End Enum

    ''' <summary>
    ''' Numeric values match Id_visado_tramite. Visado reads the visado and fd columns of each
    ''' wizard row; registro reads the rexistro column.
    ''' </summary>
    Public Enum TipoTramitacion
        visado = 0
        registro = 2
    End Enum

#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Changing the key after construction affects only later queries, such as the wizard query in
    ''' Calcula. dSetTipos was already loaded with the key in use at construction.
    ''' </summary>
    Public Property DDBBTiposClaveConfigConexion() As String
        Get
            Return DBPROVIDER_KEY_ACCESS
        End Get
        Set(ByVal value As String)
            DBPROVIDER_KEY_ACCESS = value
        End Set
    End Property

    Public Property DDBBTiposClaveConfigConexionSqlServer() As String
        Get
            Return DBPROVIDER_KEY_SQLSERVER
        End Get
        Set(ByVal value As String)
            DBPROVIDER_KEY_SQLSERVER = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses which column of each wizard row Calcula reads and whether the free-for-requirement
    ''' rule applies (only under visado).
    ''' </summary>
    Public Property Tipo_Tramitacion() As NuevoCalculoComplejidad_2016.TipoTramitacion
        Get
            Return id_tipo_tramitacion
        End Get
        Set(ByVal value As NuevoCalculoComplejidad_2016.TipoTramitacion)
            id_tipo_tramitacion = value
        End Set
    End Property

    ''' <summary>
    ''' Lets a caller that fills inputs by hand pick the formula; loading from the case file sets
    ''' the field from the catalogue instead.
    ''' </summary>
    Public Property Tipo_Calculo_Grupo_Tematico() As NuevoCalculoComplejidad_2016.Tipo_Calculo_Grupos_Tematicos
        Get
            Return oTipo_Calculo_Grupo_Tematico
        End Get
        Set(ByVal value As NuevoCalculoComplejidad_2016.Tipo_Calculo_Grupos_Tematicos)
            oTipo_Calculo_Grupo_Tematico = value
        End Set
    End Property

    ''' <summary>
    ''' Used as Id_Tipo_Grupo_Tematico in the wizard query and in the minimum-complexity lookup, so
    ''' it must hold a thematic group id.
    ''' </summary>
    Public Property Tipo_Grupo_Obra() As Integer
        Get
            Return id_Tipo_Grupo_Obra
        End Get
        Set(ByVal value As Integer)
            id_Tipo_Grupo_Obra = value
        End Set
    End Property
    ''' <summary>
    ''' Compared with id_tipo_autorizacion_Municipal in the wizard query, so it must be set before
    ''' Calcula.
    ''' </summary>
    Public Property Tipo_Tramitacion_Municipal() As Integer
        Get
            Return id_Tipo_Tramitacion_Municipal
        End Get
        Set(ByVal value As Integer)
            id_Tipo_Tramitacion_Municipal = value
        End Set
    End Property
    ''' <summary>
    ''' Must be set, together with Tipo_Grupo_Obra and Tipo_Tramitacion_Municipal, before Calcula,
    ''' because the wizard query filters on all three.
    ''' </summary>
    Public Property Tipo_Fase() As Integer
        Get
            Return Id_Fase
        End Get
        Set(ByVal value As Integer)
            Id_Fase = value
        End Set
    End Property

    ''' <summary>
    ''' Shares its backing field with Identificador_Documento. A value of 0 or below leaves the
    ''' wizard query unfiltered by title, so every current title for the phase, group and
    ''' authorisation becomes a row in Calcula.
    ''' </summary>
    Public Property Tipo_Documento_Titulo() As Integer
        Get
            Return CType(id_tipo_documento_titulo, Integer)
        End Get
        Set(ByVal value As Integer)
            id_tipo_documento_titulo = CType(value, String)
        End Set
    End Property

    Public Property esDocumentoComplejidadAnterior() As Boolean
        Get
            Return bDocumentoComplejidadAnterior
        End Get
        Set(ByVal value As Boolean)
            bDocumentoComplejidadAnterior = value
        End Set
    End Property

    Public Property Identificador_Documento() As Integer
        Get
            Return CType(id_tipo_documento_titulo, Integer)
        End Get
        Set(ByVal value As Integer)
            id_tipo_documento_titulo = CType(value, String)
            ConsultarPropiedadesDocumento()
        End Set
    End Property

    ''' <summary>
    ''' The four modification flags below are read only under visado. Registro ignores them and
    ''' takes the fixed rexistro value.
    ''' </summary>
    Public Property Tipo_Modificacion_Traballo_Novo() As Boolean
        Get
            Return b_Tipo_Modificacion_Traballo_Novo
        End Get
        Set(ByVal value As Boolean)
            b_Tipo_Modificacion_Traballo_Novo = value
        End Set
    End Property

    Public Property Tipo_Modificacion_Correccion_Basica() As Boolean
        Get
            Return b_Tipo_Modificacion_Correccion_Basica
        End Get
        Set(ByVal value As Boolean)
            b_Tipo_Modificacion_Correccion_Basica = value
        End Set
    End Property

    Public Property Tipo_Modificacion_Modificacion_Substancial() As Boolean
        Get
            Return b_Tipo_Modificacion_Modificacion_Substancial
        End Get
        Set(ByVal value As Boolean)
            b_Tipo_Modificacion_Modificacion_Substancial = value
        End Set
    End Property


    Public Property Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion() As Boolean
        Get
            Return b_Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion
        End Get
        Set(ByVal value As Boolean)
            b_Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion = value
        End Set
    End Property

    ''' <summary>
    ''' Volume to demolish or empty. The Derrubo branch divides it by 3 to get Sc, so 1500 gives Sc
    ''' = 500.
    ''' </summary>
    Public Property Derrubo_Volume_Edificacion_Demoler_Baleirar() As Double
        Get
            Return oDerrubo_Volume_Edificacion_Demoler_Baleirar
        End Get
        Set(ByVal value As Double)
            oDerrubo_Volume_Edificacion_Demoler_Baleirar = value
        End Set
    End Property

    Public Property Urbanizacion_Planeamento_Superficie_bruta_ambito() As Double
        Get
            Return oUrbanizacion_Planeamento_Superficie_bruta_ambito
        End Get
        Set(ByVal value As Double)
            oUrbanizacion_Planeamento_Superficie_bruta_ambito = value
        End Set
    End Property

    ''' <summary>
    ''' Edificability index. It multiplies the gross area and the type factor, so 0 makes Sc 0.
    ''' </summary>
    Public Property Urbanizacion_Planeamento_Edificabilidade() As Double
        Get
            Return oUrbanizacion_Planeamento_Edificabilidade
        End Get
        Set(ByVal value As Double)
            oUrbanizacion_Planeamento_Edificabilidade = value
        End Set
    End Property

    Public Property Urbanizacion_Planeamento_Tipo_De_Edificabilidade() As Planeamento_Urbanizacion_Tipo_Edificabilidade
        Get
            Return oUrbanizacion_Planeamento_Tipo_De_Edificabilidade
        End Get
        Set(ByVal value As Planeamento_Urbanizacion_Tipo_Edificabilidade)
            oUrbanizacion_Planeamento_Tipo_De_Edificabilidade = value
        End Set
    End Property

    ''' <summary>
    ''' The caller can set this directly; CargaValoresDesdeExpedienteDocumento_DDBB overwrites it
    ''' only for Edificacion_Variable.
    ''' </summary>
    Public Property Tiene_Proyecto_Parcial_Instalaciones_Previamente_Visado() As Boolean
        Get
            Return bTiene_Proyecto_Parcial_Instalaciones_Previamente_Visado
        End Get
        Set(ByVal value As Boolean)
            bTiene_Proyecto_Parcial_Instalaciones_Previamente_Visado = value
        End Set
    End Property

    ''' <summary>
    ''' Converted to the Idioma enum. It changes only the labels written by EngadeParametroaCalculo;
    ''' the catalogue names were loaded in the language passed to the constructor.
    ''' </summary>
    Public Property Idioma_Configuracion() As Integer
        Get
            Return CType(id_idioma, NuevoCalculoComplejidad_2016.Idioma)
        End Get
        Set(ByVal value As Integer)
            id_idioma = CType(value, NuevoCalculoComplejidad_2016.Idioma)
        End Set
    End Property

    ''' <summary>
    ''' C of the last wizard row processed by Calcula, after fd and minimums, or the Dificultad
    ''' value on the older path.
    ''' </summary>
    Public ReadOnly Property Complejidad_Variable() As Double
        Get
            Return C_complexidade_variable_total
        End Get
    End Property

    ''' <summary>
    ''' Price of the last wizard row; on the older path Calcula does not assign it.
    ''' </summary>
    Public ReadOnly Property Prezo() As Double
        Get
            Return d_Prezo_Tramitacion
        End Get
    End Property

    ''' <summary>
    ''' Each read runs Get_Pu_Vigente, so the value follows the current entry date, and Pu keeps
    ''' whatever that lookup found.
    ''' </summary>
    Public ReadOnly Property Prezo_unitario() As Double
        Get
            Get_Pu_Vigente()
            Return Pu
        End Get
    End Property

    ''' <summary>
    ''' Reading this runs a full Calcula, with every side effect on the sums, the Traballos rows and
    ''' ParametrosCalculo. Call Reinicia_Parametros_Calculo first when a clean result is wanted.
    ''' </summary>
    Public ReadOnly Property CalculoNecesitaDatosTecnicos() As Boolean
        Get
            Calcula()
            Return obCalculoNecesitaDatosTecnicos
        End Get
    End Property

    Public ReadOnly Property dSetDatosCalculoRealizado() As DataSet
        Get 'aquí se retorna un dataset para registrar con los resultados del cálculo
            Return dSetCalculos
        End Get
    End Property

    ''' <summary>
    ''' A replacement DataSet needs Superficies and Traballos tables with the column order of
    ''' InicializarDataSetDatosACalcular, because rows are added to both by position.
    ''' </summary>
    Public Property dSetDatosCalcular() As DataSet
        Get
            Return dSetDatosACalcular
        End Get
        Set(value As DataSet)
            dSetDatosACalcular = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new table on every read: distinct id/name pairs of uses, ordered by orden. The
    ''' table is empty when the catalogue lacks Tipos_Trabajos_Usos.
    ''' </summary>
    Public ReadOnly Property dTableTiposUsos_Supervision_Tecnica() As DataTable
        Get
            Dim oView As New DataView
            Dim oTable As New DataTable
            If dSetTipos.Tables("Tipos_Trabajos_Usos") IsNot Nothing Then
                oView.Table = dSetTipos.Tables("Tipos_Trabajos_Usos")
                oView.Sort = "orden ASC"
                oTable = oView.ToTable(True, "id_tipo_trabajo_uso", "nombre")
            End If
            Return oTable
        End Get
    End Property

    ''' <summary>
    ''' Builds a new table of distinct Id_Uso/Base pairs from the reduced-surface intervals, or an
    ''' empty table when they are absent.
    ''' </summary>
    Public ReadOnly Property dTableTiposUsos_Supervision_Tecnica_Intervalos() As DataTable
        Get
            Dim oView As New DataView
            Dim oTable As New DataTable
            If dSetTipos.Tables("Tipos_Trabajos_Superficie_Reducida_Intervalos") IsNot Nothing Then
                oView.Table = dSetTipos.Tables("Tipos_Trabajos_Superficie_Reducida_Intervalos")
                oTable = oView.ToTable(True, "Id_Uso", "Base")
            End If
            Return oTable
        End Get
    End Property

    ''' <summary>
    ''' Built anew on every read. InsertaLineaDataSetCalculos reads it once per plant to resolve
    ''' plant names.
    ''' </summary>
    Public ReadOnly Property dTableTiposPlantas_Supervision_Tecnica() As DataTable
        Get
            Dim oView As New DataView
            Dim oTable As New DataTable
            If dSetTipos.Tables("TIPOS_Baremacion_Plantas") IsNot Nothing Then
                oView.Table = dSetTipos.Tables("TIPOS_Baremacion_Plantas")
                oTable = oView.ToTable(True, "Id_Tipo_Planta", "Nombre")
            End If
            Return oTable
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds sTextoDebug through RecopilaDebugCalculo on every read.
    ''' </summary>
    Public ReadOnly Property TextoDebugCalculo() As String
        Get
            RecopilaDebugCalculo()
            Return sTextoDebug
        End Get
    End Property

    ''' <summary>
    ''' Setting it before Calcula prices the work as of that date. Left at Date.MinValue, it becomes
    ''' Now on the first Calcula.
    ''' </summary>
    Public Property FechaEntradaTraballo() As DateTime
        Get
            Return dtFechaEntradaTraballo
        End Get
        Set(ByVal value As DateTime)
            dtFechaEntradaTraballo = value
        End Set
    End Property


#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' The provider keys are stored before CargaDataSetTipos, so the catalogue loads through them.
    ''' Tipo_Tramitacion 0 is visado.
    ''' </summary>
    Public Sub New(ByVal ididioma As NuevoCalculoComplejidad_2016.Idioma, sDbProvider As String, sDbProviderSQlServer As String)
        'creación del nuevo objeto para el cálculo
        Try
            DBPROVIDER_KEY_ACCESS = sDbProvider
            DBPROVIDER_KEY_SQLSERVER = sDbProviderSQlServer
            Tipo_Tramitacion = 0
            id_idioma = ididioma
            'inicializaciones 
            CargaDataSetTipos(id_idioma)
            InicializarDataSetDatosACalcular() 'prepara el dataset dónde se guardan los datos a calcular
            InicializarDataSetCalculos() 'prepara el dataset donde se guadan cmo quedó el cálculo
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same setup, but the catalogue loads through the default key DBCentral.
    ''' </summary>
    Public Sub New(ByVal ididioma As NuevoCalculoComplejidad_2016.Idioma)

        'creación del nuevo objeto para el cálculo
        Try
            id_idioma = ididioma
            Tipo_Tramitacion = NuevoCalculoComplejidad_2016.TipoTramitacion.visado
            CargaDataSetTipos(id_idioma)
            InicializarDataSetDatosACalcular() 'prepara el dataset dónde se guardan los datos a calcular
            InicializarDataSetCalculos() 'prepara el dataset donde se guadan cmo quedó el cálculo
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads everything from the case file. The language is fixed to galego and the catalogue uses
    ''' the default key; DbProvider and dbTrans serve only the case-file tables. The catalogue and
    ''' the empty DataSets must exist first, because loading reads the wizard catalogue and adds
    ''' rows to Superficies.
    ''' </summary>
    Public Sub New(ByVal id_expediente As String, ByVal id_documento As String, ByVal DbProvider As String, dbTrans As IDbTransaction)
        'creación del nuevo objeto para el cálculo
        'necesitamos como parámetro el identificador del documento que se está tratando.
        Try
            id_idioma = Idioma.galego
            CargaDataSetTipos(id_idioma)

            InicializarDataSetDatosACalcular() 'prepara el dataset dónde se guardan los datos a calcular
            InicializarDataSetCalculos() 'prepara el dataset donde se guadan cmo quedó el cálculo
            CargaValoresDesdeExpedienteDocumento_DDBB(id_expediente, id_documento, DbProvider, dbTrans)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Loads each catalogue table once. sinfechafin True keeps rows that have a fecha_final; the
    ''' title lookups, the date-filtered multipliers and the wizard catalogue read those rows.
    ''' conidiomas True adds the nombre for id_idioma through the matching _idiomas table.
    ''' </summary>
    Private Sub CargaDataSetTipos(id_idioma As Idioma)
        Try
            dSetTipos = New System.Data.DataSet

            ' Titles are loaded with ended rows too, so both the older-title check and the
            ' Dificultad lookup in Calcula can find them.
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Documentos_Titulos", True, True, New String() {"id_tipo_documento_titulo"}, id_idioma, DBPROVIDER_KEY_ACCESS)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Trabajos_Usos", False, True, New String() {"Id_Tipo_Trabajo_Uso"}, id_idioma, DBPROVIDER_KEY_ACCESS)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Baremacion_Plantas", False, True, New String() {"Id_Tipo_Planta"}, id_idioma, DBPROVIDER_KEY_ACCESS)

            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Autorizacion_Municipal", False, True, New String() {"Id_tipo_autorizacion_municipal"}, id_idioma, DBPROVIDER_KEY_ACCESS)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Wizard_Grupos_Tematicos", False, True, New String() {"Id_Tipo_Grupo_Tematico"}, id_idioma, DBPROVIDER_KEY_ACCESS)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Trabajos_Superficie_Reducida_Intervalos", False, False, New String() {"id_intervalo"}, id_idioma, DBPROVIDER_KEY_ACCESS)
            ' Second load of TIPOS_Baremacion_Plantas. GetTableTiposDocumentosTitulos skips it
            ' because a table of that name is already present.
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Baremacion_Plantas", False, True, New String() {"Id_Tipo_Planta"}, id_idioma, DBPROVIDER_KEY_ACCESS)

            ' The multipliers come without language join and without date filter; Get_Pu_Vigente
            ' picks the row valid on the entry date.
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores", True, False, Nothing, id_idioma, DBPROVIDER_KEY_ACCESS)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Wizard_Documentos_Grupos_Tematicos", True, False, Nothing, id_idioma, DBPROVIDER_KEY_ACCESS)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Runs the query into a scratch DataSet and copies its first table into the target only when
    ''' no table of that name exists yet, so the first load of a name wins.
    ''' </summary>
    Private Sub GetTableTiposDocumentosTitulos(ByRef DataSetTipos As DataSet, TablaTipos As String, sinfechafin As Boolean, conidiomas As Boolean, camposjoinidiomas As String(), id_idioma As Integer, DBProvider As String)
        Try
            Dim tablatiposcalculo As New DataSet
            Dim SelectQuery As IDbCommand = GetQueryGenericaTiposVigentes(TablaTipos, sinfechafin, conidiomas, camposjoinidiomas, id_idioma, DBProvider)
            Database.Item(DBProvider).GetDataSetFromQuery(SelectQuery, tablatiposcalculo, TablaTipos)

            If tablatiposcalculo IsNot Nothing Then
                If Not DataSetTipos.Tables.Contains(TablaTipos) Then
                    ' The copy is needed because a DataTable can belong to only one DataSet.
                    DataSetTipos.Tables.Add(tablatiposcalculo.Tables(0).Copy)
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Example: tabla Tipos_Trabajos_Usos, conidiomas True, key Id_Tipo_Trabajo_Uso, language 2 and
    ''' sinfechafin False give Select Tipos_Trabajos_Usos.*,Tipos_Trabajos_Usos_idiomas.nombre FROM
    ''' Tipos_Trabajos_Usos INNER JOIN Tipos_Trabajos_Usos_idiomas ON
    ''' Tipos_Trabajos_Usos.Id_Tipo_Trabajo_Uso=Tipos_Trabajos_Usos_idiomas.Id_Tipo_Trabajo_Uso
    ''' WHERE Tipos_Trabajos_Usos_idiomas.id_idioma=2 AND Tipos_Trabajos_Usos.fecha_final IS NULL.
    ''' </summary>
    Private Function GetQueryGenericaTiposVigentes(ByVal tabla As String, ByVal sinfechafin As Boolean, ByVal conidiomas As Boolean, ByVal camposjoinidiomas As String(), ByVal id_idioma As Integer, ByVal DBProvider As String) As IDbCommand
        Try
            Dim retorno As IDbCommand
            Dim strTabla_Tipos As String = tabla
            Dim strTabla_Tipos_idiomas As String = tabla & "_idiomas"
            Dim camposIdioma, onJoinIdioma As String
            Dim sqlString As New StringBuilder

            'Query de seleccion
            If conidiomas Then
                sqlString.Append("Select " & strTabla_Tipos & ".*," & strTabla_Tipos_idiomas & ".nombre ")
            Else
                sqlString.Append("Select " & strTabla_Tipos & ".* ")
            End If

            sqlString.Append(" FROM ")
            sqlString.Append(strTabla_Tipos)

            If conidiomas Then
                'join con el idioma
                sqlString.Append(" INNER JOIN ")
                sqlString.Append(strTabla_Tipos_idiomas)
                sqlString.Append(" ON ")
                onJoinIdioma = ""
                camposIdioma = ""
                ' Each key field adds an equality between the base table and the _idiomas table,
                ' joined by AND. Every caller that sets conidiomas also passes at least one field.
                For Each campo In camposjoinidiomas
                    camposIdioma = campo
                    If onJoinIdioma = "" Then
                        onJoinIdioma = onJoinIdioma & strTabla_Tipos & "." & camposIdioma & "=" & strTabla_Tipos_idiomas & "." & camposIdioma
                    Else
                        onJoinIdioma = onJoinIdioma & " AND " & strTabla_Tipos & "." & camposIdioma & "=" & strTabla_Tipos_idiomas & "." & camposIdioma
                    End If
                Next

                sqlString.Append(onJoinIdioma)
                sqlString.Append(" WHERE ")
                sqlString.Append(strTabla_Tipos_idiomas & ".id_idioma=" & id_idioma)
            End If

            'Query de condiciones
            'De no indicar la variable sinfechafin, solo trae los vigentes
            If Not sinfechafin Then
                ' Looks for WHERE in the text built so far, to choose between starting the clause
                ' and extending it with AND.
                If Not sqlString.ToString.Contains("WHERE") Then
                    sqlString.Append(" WHERE ")
                Else
                    sqlString.Append(" AND ")
                End If
                sqlString.Append(strTabla_Tipos & ".fecha_final IS NULL")
            End If

            retorno = Database.Item(DBProvider).NewCommand(sqlString.ToString)
            Return retorno
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Sub ConsultarPropiedadesDocumento()
        Try
            If id_tipo_documento_titulo <> -1 Then
                Dim oConditionsValue As New System.Collections.Hashtable

                oConditionsValue.Add("id_tipo_documento_titulo", id_tipo_documento_titulo)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The result table is named Tipos_Wizard_Documentos_Grupos_Tematicos, which is the name
    ''' Calcula checks for.
    ''' </summary>
    Private Function GetdSet_Grupos_Tramitacions_Traballos(DBProvider As String, id_idioma As NuevoCalculoComplejidad_2016.Idioma) As DataSet
        Try
            Dim oDataSet_Grupos_Tareas As New System.Data.DataSet
            Dim SelectQuery As IDbCommand = GetQuery_Grupos_Tramitacions_Traballos(DBProvider, id_idioma)

            Database.Item(DBProvider).GetDataSetFromQuery(SelectQuery, oDataSet_Grupos_Tareas, "Tipos_Wizard_Documentos_Grupos_Tematicos")

            Return oDataSet_Grupos_Tareas
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads Id_Fase, id_Tipo_Grupo_Obra and id_Tipo_Tramitacion_Municipal from the fields, so they
    ''' must be set before Calcula. Only titles without Fecha_Final are joined, with names in the
    ''' given language. Rows come ordered by group, authorisation and orden, which is the order
    ''' Calcula processes them.
    ''' </summary>
    Private Function GetQuery_Grupos_Tramitacions_Traballos(DBProvider As String, id_idioma As NuevoCalculoComplejidad_2016.Idioma) As IDbCommand
        Try
            'Columnas de las tablas a seleccionar Tipos_Wizard_Documentos_Grupos_Tematicos , tipos_Documento_titulo
            Dim retorno As IDbCommand

            Dim SqlString As New StringBuilder
            SqlString.Append("Select ")
            SqlString.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Fase, Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico, Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_autorizacion_Municipal, ")
            SqlString.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_documento_titulo, TIPOS_Documentos_Titulos.id_tipo_documento_titulo AS Id_traballo, ")
            SqlString.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.rexistro, Tipos_Wizard_Documentos_Grupos_Tematicos.visado, ")
            SqlString.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.orden, Tipos_Wizard_Documentos_Grupos_Tematicos.visado_obrigatorio, ")
            SqlString.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.rexistro_obrigatorio, Tipos_Wizard_Documentos_Grupos_Tematicos.fd,  TIPOS_Documentos_Titulos_Idiomas.Nombre as traballo, Tipos_Wizard_Documentos_Grupos_Tematicos.Correcciones_Basicas_Es_Nuevo ")
            SqlString.Append(" FROM (TIPOS_Documentos_Titulos INNER JOIN TIPOS_Documentos_Titulos_Idiomas ON TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos_Idiomas.Id_Tipo_Documento_Titulo) INNER JOIN Tipos_Wizard_Documentos_Grupos_Tematicos ON TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo = Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_documento_titulo ")
            SqlString.Append(" WHERE (((Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Fase)= " & Id_Fase & ") ")
            SqlString.Append(" AND ((Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico)= " & Me.id_Tipo_Grupo_Obra & ")")
            SqlString.Append(" AND ((Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_autorizacion_Municipal)= " & Me.id_Tipo_Tramitacion_Municipal & ")")
            ' The title filter is added only for a numeric value above 0.
            If Me.id_tipo_documento_titulo IsNot Nothing AndAlso IsNumeric(Me.id_tipo_documento_titulo) AndAlso Me.id_tipo_documento_titulo > 0 Then
                SqlString.Append(" AND ((Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_documento_titulo)= " & Me.id_tipo_documento_titulo & ")")
            End If
            SqlString.Append(" AND ((TIPOS_Documentos_Titulos.Fecha_Final) Is Null) ")
            SqlString.Append(" AND ((TIPOS_Documentos_Titulos_Idiomas.Id_Idioma)=" & id_idioma & ")) ")
            SqlString.Append(" ORDER BY Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico, Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_autorizacion_Municipal, Tipos_Wizard_Documentos_Grupos_Tematicos.orden ")

            retorno = Database.Item(DBProvider).NewCommand(SqlString.ToString)

            Return retorno
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Clears sums and results and recreates both DataSets, which discards Superficies rows already
    ''' added. Modification flags, group, phase, authorisation, title, entry date, Pu and
    ''' obCalculoNecesitaDatosTecnicos stay as they are. A caller reusing the instance therefore
    ''' adds the new surfaces after this call.
    ''' </summary>
    Public Sub Reinicia_Parametros_Calculo()
        Try
            'Parametros internos al objeto que cambian para cada traballo
            Sc_superficie_calculo = 0
            Cc_complexidade_calculo = 0
            Cc_complexidade_unitaria = 0
            Sr_superficie_reducida = 0
            fd_factor_documental = 1.0 'fd
            C_complexidade_variable_total = 0
            Me.Urbanizacion_Planeamento_Edificabilidade = 0
            Me.Urbanizacion_Planeamento_Superficie_bruta_ambito = 0
            ' Nothing gives enum value 0, which matches neither edificability type, so the factor
            ' and Sc stay 0 until a type is set.
            Me.Urbanizacion_Planeamento_Tipo_De_Edificabilidade = Nothing
            Me.Derrubo_Volume_Edificacion_Demoler_Baleirar = 0
            d_Prezo_Tramitacion = 0

            InicializarDataSetDatosACalcular()
            'inicializar memory tables para el dataset de resultados del calculo
            InicializarDataSetCalculos()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' The order is: decide the path for the title, fix the entry date, then compute. The older
    ''' path reads one value and adds no Traballos row. The wizard path handles one row per step and
    ''' leaves the complexity and price of the last row in the fields.
    ''' </summary>
    Public Sub Calcula()
        Try
            Dim id_traballo As String
            Dim complexidad_visado As Double = 0
            Dim complexidad_rexistro As Double = 0
            Dim visado_obrigatorio As Integer = 0
            Dim rexistro_obrigatorio As Integer = 0

            'si el tipo de documento es del antiguo cálculo no se puede ofertar

            CompruebaSiEsDocumentoComplejidadAnterior()

            EstableceFechaEntradaTraballo()

            ' d_Prezo_Tramitacion is not assigned on this path, so Prezo keeps its earlier value,
            ' which is 0 after a reset.
            If bDocumentoComplejidadAnterior Then
                'Es un trabajo anterior al 01-01-2016. No están bien fijados los factores ni la complejidad unitaria. Calculamos suponiendo un nuevo trabajo
                'La tramitación por registro está bien fijada, de modo que no se toca el cálculo
                'Buscaremos la complejidad en el dataset de tipos
                If dSetTipos IsNot Nothing AndAlso dSetTipos.Tables.Contains("Tipos_Documentos_Titulos") Then
                    Dim DatosTrabajoFila As DataView = New DataView(dSetTipos.Tables("Tipos_Documentos_Titulos"))
                    ' Same filter as CompruebaSiEsDocumentoComplejidadAnterior, so when the flag
                    ' is True a row is found here.
                    DatosTrabajoFila.RowFilter = "id_tipo_documento_titulo='" & id_tipo_documento_titulo & "' AND id_tipo_documento_titulo<='" & ID_DOCUMENTOS_TITULOS_MIN_NUEVO_METODO & "'"
                    If DatosTrabajoFila.Count > 0 Then
                        Me.C_complexidade_variable_total = DatosTrabajoFila(0)("Dificultad")
                        EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Fixa_Visado, Math.Round(Me.C_complexidade_variable_total, 2).ToString)
                        If Me.C_complexidade_variable_total > 0 Then
                            EngadeParametroaCalculo(ParametrosCalculo.Prezo_Unitario, Math.Round(Me.Prezo_unitario, 2).ToString)
                        End If
                    End If
                End If

                'fin cambios 12 - 2016
            Else
                Dim dSetTipos_Paso As New DataSet

                'cada fila representa una operación que ha de realizar el tramitador
                dSetTipos_Paso = GetdSet_Grupos_Tramitacions_Traballos(DBPROVIDER_KEY_ACCESS, NuevoCalculoComplejidad_2016.Idioma.galego) 'hay que añadir id_Tipo_Grupo_Obra, id_Tipo_Tramitacion_Municipal, id_Fase

                If dSetTipos_Paso IsNot Nothing AndAlso dSetTipos_Paso.Tables.Contains("Tipos_Wizard_Documentos_Grupos_Tematicos") Then
                    Dim C_variable_calculada As Double
                    ' A VB local declared inside a loop without an initializer keeps its value
                    ' between iterations. Once tiene_complejidad_variable is True, the variable
                    ' calculation is not repeated for later rows and C_variable_calculada is
                    ' reused. id_traballo and the obligation values, declared above the loop, also
                    ' carry over when a column is DBNull.
                    For Each fila As DataRow In dSetTipos_Paso.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Rows
                        Dim tiene_complejidad_variable As Boolean

                        If Not IsDBNull(fila("Id_traballo")) Then
                            id_traballo = CType(fila("Id_traballo"), String)
                        End If

                        Dim traballo As String
                        If Not IsDBNull(fila("Traballo")) Then
                            traballo = CType(fila("Traballo"), String)
                        End If

                        If Not IsDBNull(fila("visado_obrigatorio")) Then
                            visado_obrigatorio = fila("visado_obrigatorio")
                        End If

                        If Not IsDBNull(fila("Rexistro_Obrigatorio")) Then
                            rexistro_obrigatorio = fila("Rexistro_Obrigatorio")
                        End If

                        Select Case id_tipo_tramitacion
                            Case TipoTramitacion.visado

                                If Not IsDBNull(fila("visado")) Then
                                    ' A visado value of 0 marks a row whose complexity is
                                    ' computed; a non-zero value is itself the fixed complexity.
                                    If fila("visado") = 0 Then
                                        If Not tiene_complejidad_variable Then
                                            tiene_complejidad_variable = True
                                            If b_Tipo_Modificacion_Traballo_Novo Or b_Tipo_Modificacion_Modificacion_Substancial Then
                                                'Los Proyectos de Ejecución y las Modificaciones Sustanciales de Proyectos de Ejecución para Visar, no pueden ofertarse on-line sin datos tecnicos
                                                '      - Deben tener Superficies
                                                '      - En traballos tipo modificación asegurarse de que tiene la marca ...ModificacionesMenores... RadioButtonVisadoCorreccion...   RadioButtonVisadoModificacionPequeña
                                                '      - En de modificación de núcleo no poner complejidad 15

                                                obCalculoNecesitaDatosTecnicos = True

                                                ' Runs only for new work or a substantial
                                                ' modification. Other modification types on a
                                                ' variable row get no computed value here.
                                                Calcula_Complejidad_Variable()
                                                C_variable_calculada = Me.C_complexidade_variable_total
                                            End If
                                        End If
                                    End If
                                End If
                                If Not IsDBNull(fila("visado")) Then
                                    If fila("visado") = 0 Then
                                        If Not IsDBNull(fila("fd")) Then
                                            If b_Tipo_Modificacion_Traballo_Novo Or b_Tipo_Modificacion_Modificacion_Substancial Then
                                                ' Scales the computed C by the row's fd: C 100 with
                                                ' fd 0.5 gives 50. The fd is recorded only when it
                                                ' differs from 1. For a basic-project title, the
                                                ' minimum of 60 then raises 50 to 60.
                                                complexidad_visado = (fila("fd") * C_variable_calculada)
                                                If Not fila("fd") = 1 Then
                                                    EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Factor_Traballo, System.Math.Round(fila("fd"), 2).ToString)
                                                End If
                                                Dim complexidad_minima As Double =
                                                    GetComplejidadMinimaGrupoObra()

                                                'los proyectos básicos, tienen una complejidad de 60
                                                If complexidad_minima > complexidad_visado Then
                                                    complexidad_visado = complexidad_minima
                                                End If
                                            End If

                                            ' Tested after the previous block, so when corrección
                                            ' básica is flagged together with new work or a
                                            ' substantial change, 15 replaces the scaled value.
                                            If b_Tipo_Modificacion_Correccion_Basica Then
                                                'correccion basica visado 15
                                                obCalculoNecesitaDatosTecnicos = False
                                                complexidad_visado = COMPLEJIDAD_MINIMA_SUPERVISION_CORRECCION_BASICA
                                                EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Fixa_Visado, Math.Round(complexidad_visado, 2).ToString)
                                            End If
                                        End If
                                    Else
                                        ' Fixed-complexity row: corrección básica or a substantial
                                        ' modification gets 15, unless
                                        ' Correcciones_Basicas_Es_Nuevo is '1', in which case the
                                        ' row's visado value is kept. New work takes the row
                                        ' value.
                                        If b_Tipo_Modificacion_Correccion_Basica Or b_Tipo_Modificacion_Modificacion_Substancial Then
                                            complexidad_visado = COMPLEJIDAD_MINIMA_SUPERVISION_CORRECCION_BASICA
                                            If Not IsDBNull(fila.Item("Correcciones_Basicas_Es_Nuevo")) Then
                                                'nos dicen que sólo en el caso del proyecto parcial de instalaciones previamente visado se tiene dos entradas
                                                If fila.Item("Correcciones_Basicas_Es_Nuevo") = "1" Then
                                                    complexidad_visado = fila("visado")
                                                End If
                                            End If
                                        Else
                                            complexidad_visado = fila("visado") 'se toma la que se ha escrito. A Demanda se toma el valor máximo
                                        End If
                                        EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Fixa_Visado, Math.Round(complexidad_visado, 2).ToString)
                                    End If
                                    ' complexidad_visado is declared above the loop, so a row that
                                    ' meets none of the branches passes on the previous row's
                                    ' value, or 0 on the first row.
                                    Me.C_complexidade_variable_total = complexidad_visado
                                End If
                            Case TipoTramitacion.registro
                                ' Takes the row's fixed rexistro value whatever the modification
                                ' flags, and a DBNull rexistro leaves C as it was.
                                If Not IsDBNull(fila("rexistro")) Then
                                    complexidad_rexistro = fila("rexistro")
                                    Me.C_complexidade_variable_total = complexidad_rexistro
                                    'Proyecto fijo para rexistro (Proyecto parcial). 
                                    EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Fixa_Rexistro, Math.Round(Me.C_complexidade_variable_total, 2).ToString)
                                End If
                        End Select

                        ' The unit price is recorded only for a positive C; its read also
                        ' refreshes Pu.
                        If Me.C_complexidade_variable_total > 0 Then
                            EngadeParametroaCalculo(ParametrosCalculo.Prezo_Unitario, Math.Round(Me.Prezo_unitario, 2).ToString)
                        End If

                        'cuando la tramitacion sea por registro, multiplicar por la complejidad fija que se haya introducido
                        d_Prezo_Tramitacion = Me.C_complexidade_variable_total * Me.Prezo_unitario

                        ' Under visado, a corrección básica or substantial modification requested
                        ' by the administration is free. The price drops to 0, and a marker
                        ' parameter is stored with an empty value.
                        If Tipo_Tramitacion = TipoTramitacion.visado Then
                            'ÚNICAMENTE SE CONTEMPLA EL CASO DE MODIFICACIONES MENORES
                            If b_Tipo_Modificacion_Correccion_Basica Or b_Tipo_Modificacion_Modificacion_Substancial Then
                                'PARA EL CASO DE MODIFICACIONES, SI TIENE EL REQUERIEMIENTO DE LA ADMON, SERÁ GRATUITA
                                If b_Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion Then
                                    'para este caso hay que asignarle una bandera: existerequerimiento = 1
                                    EngadeParametroaCalculo(ParametrosCalculo.ExisteRequerimientoAdministracion, "")
                                    d_Prezo_Tramitacion = 0
                                End If
                            End If
                        End If

                        ' Values go in by position, matching the column order set in
                        ' InicializarDataSetDatosACalcular.
                        dSetDatosACalcular.Tables("Traballos").Rows.Add(New Object() {id_traballo, traballo, complexidad_visado, complexidad_rexistro, visado_obrigatorio, rexistro_obrigatorio, tiene_complejidad_variable})
                    Next
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fills Sc, Sr and C_complexidade_variable_total with the formula of
    ''' oTipo_Calculo_Grupo_Tematico, then raises C to the group minimum. Calcula reads the field
    ''' right after the call.
    ''' </summary>
    Private Sub Calcula_Complejidad_Variable()
        Try
            ''A estas alturas ya se ha consultado la tabla de complejidad variable si es que tiene.
            ''Hay que calcular, guardar los resultados en una tabla aparte para que puedan ser guardados y recuperados posteriormente para depuración y trazabilidad

            Select Case oTipo_Calculo_Grupo_Tematico
                Case Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable
                    ' Traballos En Edificios Para Calcular        Id_Trabajo = 18

                    If dSetDatosACalcular IsNot Nothing AndAlso dSetDatosACalcular.Tables.Contains("Superficies") Then
                        ' Each Superficies row is one plant or a group of equal plants. A flag
                        ' counts only when its column equals 1; DBNull counts as not marked.
                        For Each fila As DataRow In dSetDatosACalcular.Tables("Superficies").Rows
                            Dim Edificacion As Boolean
                            Dim Mayor_Estructura As Boolean
                            Dim Mayor_Envolvente As Boolean
                            Dim Mayor_Reforma_Interior As Boolean
                            Dim Instalaciones As Boolean
                            Dim Acabados As Boolean

                            Dim id_uso As Integer = 0
                            Dim Z_superficie As Double = 0

                            Dim Fu_factor_uso As Double = 0
                            Dim Fo_factor_obra As Double

                            'cada fila representa una planta
                            If Not IsDBNull(fila("Edificacion")) AndAlso fila("Edificacion") = 1 Then
                                Edificacion = True
                            Else
                                Edificacion = False
                            End If
                            If Not IsDBNull(fila("Mayor_Estructura")) AndAlso fila("Mayor_Estructura") = 1 Then
                                Mayor_Estructura = True
                            Else
                                Mayor_Estructura = False
                            End If
                            ' The year of an unset Date.MinValue is 1, which would count as before
                            ' 2018, but Calcula sets the date before calling here.
                            If (Year(dtFechaEntradaTraballo) < 2018) Then 'A partir de 2018 se modificó la forma de calcular la supervision
                                If Not IsDBNull(fila("Mayor_Envolvente")) AndAlso fila("Mayor_Envolvente") = 1 Then
                                    Mayor_Envolvente = True
                                Else
                                    Mayor_Envolvente = False
                                End If
                            Else
                                'no pasa a su fórmula original a partir de 2018, simpre es cero
                                Mayor_Envolvente = False
                            End If

                            If Not IsDBNull(fila("Mayor_Reforma_Interior")) AndAlso fila("Mayor_Reforma_Interior") = 1 Then
                                Mayor_Reforma_Interior = True
                            Else
                                Mayor_Reforma_Interior = False
                            End If
                            If Not IsDBNull(fila("Instalaciones")) AndAlso fila("Instalaciones") = 1 Then
                                Instalaciones = True
                            Else
                                Instalaciones = False
                            End If
                            If Not IsDBNull(fila("Acabados")) AndAlso fila("Acabados") = 1 Then
                                Acabados = True
                            Else
                                Acabados = False
                            End If
                            ' Example: structure and installations without interior reform give
                            ' 0.3 + 0.2 = 0.5; interior reform with installations also gives 0.5.
                            Fo_factor_obra = GetFo_Factor_Obra(Edificacion, Mayor_Estructura, Mayor_Envolvente, Mayor_Reforma_Interior, Instalaciones, Acabados)
                            ' Without Id_Uso, fu stays 0, so the plant adds nothing to Cc while
                            ' its area still adds to Sc, which lowers the unit complexity.
                            If Not IsDBNull(fila("Id_Uso")) Then
                                id_uso = CType(fila("Id_Uso"), Integer)
                                Fu_factor_uso = GetFu_Factor_Uso(id_uso)
                            End If
                            If Not IsDBNull(fila("superficie")) Then
                                ' Area counts once per plant: 120 m² over 3 plants gives Z = 360.
                                Z_superficie = fila("superficie") * fila("numero_plantas") 'da igual planta ou semiplanta
                            End If

                            ' Worked sum: a plant of 360 m² with fo 1.3 and fu 1.0 adds 468, and
                            ' one of 100 m² with fo 0.5 and fu 1.2 adds 60. That gives Cc = 528
                            ' and Sc = 460.
                            Cc_complexidade_calculo += Fo_factor_obra * Fu_factor_uso * Z_superficie
                            Sc_superficie_calculo += Z_superficie

                            ' Only plants with area reach the summary table.
                            If Z_superficie > 0 Then
                                InsertaLineaDataSetCalculos(IIf(fila("nivel") Is DBNull.Value, "", fila("nivel")),
                                                            fila("id_tipo_planta"),
                                                            fila("Numero_Plantas"),
                                                            Edificacion,
                                                            Mayor_Estructura,
                                                            Mayor_Envolvente,
                                                            Mayor_Reforma_Interior,
                                                            Instalaciones,
                                                            Acabados,
                                                            id_uso,
                                                            Z_superficie,
                                                            Fo_factor_obra,
                                                            Fu_factor_uso,
                                                            Fo_factor_obra * Fu_factor_uso * Z_superficie
                                                            )
                            End If
                        Next
                    End If

                    If Sc_superficie_calculo > 0 Then
                        EngadeParametroaCalculo(ParametrosCalculo.Superficie_Construida, Math.Round(Sc_superficie_calculo, 2).ToString)
                        ' Unit complexity from the example: 528 / 460 ≈ 1.148. The guard keeps an
                        ' Sc of 0 from dividing and leaves the unit value at 0.
                        Cc_complexidade_unitaria = Cc_complexidade_calculo / Sc_superficie_calculo
                        EngadeParametroaCalculo(ParametrosCalculo.Sumatorio_Superficie_Fui_Foi, Math.Round(Cc_complexidade_calculo, 2).ToString)
                    End If

                    Sr_superficie_reducida = GetSr_Superficie_Reducida(Sc_superficie_calculo)

                    If Sc_superficie_calculo > 0 Then
                        EngadeParametroaCalculo(ParametrosCalculo.Superficie_de_referencia_Sr, Math.Round(Sr_superficie_reducida, 2).ToString)
                    End If

                    ' C = unit complexity × Sr. With no surfaces both are 0, and the minimum at
                    ' the end of the method sets the result.
                    C_complexidade_variable_total = Cc_complexidade_unitaria * Sr_superficie_reducida

                    'para que haya datos, el resultado ha de ser distinto de 0
                    If C_complexidade_variable_total <> 0 Then
                        EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Variable_Calculada, Math.Round(C_complexidade_variable_total, 2).ToString)
                    End If

                Case Tipo_Calculo_Grupos_Tematicos.Derrubo
                    'Traballos en derrubos        Id_Trabajo = 22
                    'calculo de derrubos
                    ' S.c = volume edificacion a demoler o baleirar /3 
                    Sc_superficie_calculo = Derrubo_Volume_Edificacion_Demoler_Baleirar / 3.0
                    EngadeParametroaCalculo(ParametrosCalculo.Superficie_Construida, Math.Round(Sc_superficie_calculo, 2).ToString)
                    ' Sr = Sr_superficie_reducida(S.c)
                    Sr_superficie_reducida = GetSr_Superficie_Reducida(Sc_superficie_calculo)
                    ' C= Sc*fo*fu*Sr/Sc
                    If Sc_superficie_calculo > 0 Then
                        C_complexidade_variable_total = Sc_superficie_calculo * DERRUBO_fo * DERRUBO_fu * Sr_superficie_reducida / Sc_superficie_calculo
                    Else
                        C_complexidade_variable_total = 0
                    End If
                    EngadeParametroaCalculo(ParametrosCalculo.Superficie_de_referencia_Sr, Math.Round(Sr_superficie_reducida, 2).ToString)
                    EngadeParametroaCalculo(ParametrosCalculo.Fo_Global, Math.Round(DERRUBO_fo, 2).ToString)
                    EngadeParametroaCalculo(ParametrosCalculo.Fu_Global, Math.Round(DERRUBO_fu, 2).ToString)
                    EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Variable_Calculada, Math.Round(C_complexidade_variable_total, 2).ToString)

                Case Tipo_Calculo_Grupos_Tematicos.Urbanizacion, Tipo_Calculo_Grupos_Tematicos.Planeamento
                    'Traballos en Planeamento Desarrollo y Urbanizacion   Idtrabajo = 19
                    'calculo de planeamento desarrollo y urbanización 
                    ' S.c = factor edificabilidad * superficie bruta * index de edificabilidad
                    'depende del ambito (Residencias, hostaleiro, Terciario, Industrial) 
                    Dim factor_edificabilidad As Double
                    Dim oFactor_fo As Double
                    Dim oFactor_fu As Double


                    ' fo and fu come from the branch's own constants; the two tests exclude each
                    ' other within this Case.
                    If oTipo_Calculo_Grupo_Tematico = Tipo_Calculo_Grupos_Tematicos.Planeamento Then
                        oFactor_fo = PLANEAMENTO_fo
                        oFactor_fu = PLANEAMENTO_fu
                    End If

                    If oTipo_Calculo_Grupo_Tematico = Tipo_Calculo_Grupos_Tematicos.Urbanizacion Then
                        oFactor_fo = URBANIZACION_fo
                        oFactor_fu = URBANIZACION_fu
                    End If

                    Select Case oUrbanizacion_Planeamento_Tipo_De_Edificabilidade
                        Case Planeamento_Urbanizacion_Tipo_Edificabilidade.Residencial_Hostaleiro
                            factor_edificabilidad = FACTOR_RESIDENCIAL_HOSTALEIRO_Urbanizacion_Planeamento_Tipo_De_Edificabilidade
                        Case Planeamento_Urbanizacion_Tipo_Edificabilidade.Terciario_Industrial
                            factor_edificabilidad = FACTOR_TERCIARIO_INDUSTRIAL_Urbanizacion_Planeamento_Tipo_De_Edificabilidade
                    End Select
                    ' Example: Terciario_Industrial, 2 ha and edificability 0.4 give Sc = 1440;
                    ' Urbanizacion then gives C = 0.3 × Sr(1440).
                    Sc_superficie_calculo = factor_edificabilidad * oUrbanizacion_Planeamento_Superficie_bruta_ambito * oUrbanizacion_Planeamento_Edificabilidade

                    EngadeParametroaCalculo(ParametrosCalculo.Superficie_Construida, Math.Round(Sc_superficie_calculo, 2).ToString)
                    'Trabajos 19, 20: S.r.= Sreducida(S.c)
                    Sr_superficie_reducida = GetSr_Superficie_Reducida(Sc_superficie_calculo)
                    'C= Sc * fo * fu * Sr / Sc
                    If Sc_superficie_calculo > 0 Then
                        C_complexidade_variable_total = Sc_superficie_calculo * oFactor_fo * oFactor_fu * Sr_superficie_reducida / Sc_superficie_calculo
                    Else
                        C_complexidade_variable_total = 0
                    End If
                    EngadeParametroaCalculo(ParametrosCalculo.Superficie_de_referencia_Sr, Math.Round(Sr_superficie_reducida, 2).ToString)
                    EngadeParametroaCalculo(ParametrosCalculo.Fo_Global, Math.Round(oFactor_fo, 2).ToString)
                    EngadeParametroaCalculo(ParametrosCalculo.Fu_Global, Math.Round(oFactor_fu, 2).ToString)
                    EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Variable_Calculada, Math.Round(C_complexidade_variable_total, 2).ToString)

            End Select

            ' The minimum applies to every branch. GetComplejidadMinimaGrupoObra has already
            ' stored Complexidade_Variable_Minima, so the store here adds nothing, because the
            ' first value for an id is kept.
            Dim complejidad_minima As Double = GetComplejidadMinimaGrupoObra()
            If C_complexidade_variable_total < complejidad_minima Then
                C_complexidade_variable_total = complejidad_minima
                EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Variable_Minima, Math.Round(complejidad_minima, 2).ToString)
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Returns complejidad_minima from the Tipos_Wizard_Grupos_Tematicos row whose id equals
    ''' id_Tipo_Grupo_Obra, or 0 when none matches. A basic-project title gets 60 instead. The
    ''' method also records the value, which only its first call in a calculation can do.
    ''' </summary>
    Private Function GetComplejidadMinimaGrupoObra() As Double
        Try
            Dim complejidad_minima As Double = 0
            'Métodos de cálculo 1,2,3 (id_metodo_calculo)
            'Número 1 = variable
            'Si 2 = CUBE,  así que complejidad mínima 0

            'Miramos el grupo temático (no el grupo de obra, que es mucho más amplio) indicado en el expediente y su complejidad mínima

            If dSetTipos IsNot Nothing Then
                ' Filters the thematic groups, not the wider work groups, by the id held in
                ' id_Tipo_Grupo_Obra.
                Dim DatosGrupoTematicoFila As DataView = New DataView(dSetTipos.Tables("Tipos_Wizard_Grupos_Tematicos"))
                DatosGrupoTematicoFila.RowFilter = "Id_Tipo_Grupo_Tematico='" & id_Tipo_Grupo_Obra & "'"
                If DatosGrupoTematicoFila.Count > 0 Then
                    'La formula debería estar en la B.D. pero no existe motor público de evaluacion de formulas
                    'Complexidade_Variable_Total = Minimo(Complexidade_Minima, Complexidade_Variable_Total)
                    complejidad_minima = DatosGrupoTematicoFila(0)("complejidad_minima")
                End If
            End If

            If Me.id_tipo_documento_titulo = ID_TIPO_DOCUMENTO_TITULO_BASICO Then
                complejidad_minima = COMPLEJIDAD_MINIMA_SUPERVISION_PROXECTO_BASICO
            End If

            EngadeParametroaCalculo(ParametrosCalculo.Complexidade_Variable_Minima, Math.Round(complejidad_minima, 2).ToString)

            Return complejidad_minima

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Combines the six plant flags into fo by the rules in the comments below, then applies the
    ''' partial-project reduction. With no flag set, fo is 0. Finishes marked together with any
    ''' other work are ignored, so finishes plus structure give 0.3.
    ''' </summary>
    Private Function GetFo_Factor_Obra(TenObrasEdificacion As Boolean,
                                       TenObrasEstructura As Boolean,
                                       TenObrasEnvolvente As Boolean,
                                       TenObrasReformaInterior As Boolean,
                                       TenObrasInstalacion As Boolean,
                                       TenObrasAcabados As Boolean) As Double
        Try
            Dim FO_result As Double
            'SI la planta es del edificio, fo = 1.3, 
            'si la planta no es del edificio fo suma 0.3 si tiene obras en estructura
            'fo suma 0.3 si tiene obras en elementos de envolvente
            'fo suma 0.5 si tiene obras en reforma interior
            'fo suma 0.2 si tiene obras en instalaciones y no se han computado al sumar reforma interior
            'no si sólo hay obras de acabados, que fo valdrá 0.1
            'nota: los verbos, son tenga obras, es decir, como si fueran preguntas del tipo si/no

            If TenObrasEdificacion Then
                FO_result = fo_EDIFICACION
            Else
                If TenObrasAcabados And (Not (TenObrasEstructura Or TenObrasEnvolvente Or TenObrasReformaInterior Or TenObrasInstalacion)) Then
                    FO_result = fo_ACABADOS
                Else
                    If TenObrasEstructura Then
                        FO_result += fo_ESTRUTURA
                    End If
                    If TenObrasEnvolvente Then
                        FO_result += fo_ENVOLVENTE
                    End If
                    If TenObrasReformaInterior Then
                        FO_result += fo_REFORMA_INTERIOR
                    End If
                    If TenObrasInstalacion And (Not TenObrasReformaInterior) Then
                        FO_result += fo_INTALACIONS
                    End If
                End If
            End If

            '- Los proyectos parciales de instalaciones tendrán una redución de  del  20%  del  factor  de  obra  fo,  siempre que justifiquen la visación previa de un proyecto parcial en el que se detallen los criterios utilizados para el dimensionamiento de las instalaciones.

            If Me.bTiene_Proyecto_Parcial_Instalaciones_Previamente_Visado Then
                ' Applies to every plant, new building included. The reduction fraction is
                ' recorded once per calculation.
                FO_result -= Math.Round((FO_result * PORCENTAXE_REDUCCION_EXISTE_DOCUMENTACION_PROXECTO_PARCIAL_PREVIAMENTE_VISADA), 2)
                EngadeParametroaCalculo(ParametrosCalculo.Existe_Documentacion_Parcial_Previamente_Visada, Math.Round(PORCENTAXE_REDUCCION_EXISTE_DOCUMENTACION_PROXECTO_PARCIAL_PREVIAMENTE_VISADA, 2).ToString)
            End If

            'fin cambios 12-2016
            Return FO_result
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns fu for a use, or 0 when nothing matches. When the catalogue has
    ''' Fecha_Inicio_Aplicacion, only a row whose application window contains the entry date counts,
    ''' and the first matching row is taken.
    ''' </summary>
    Private Function GetFu_Factor_Uso(ByVal id_tipo_trabajo_uso As Integer) As Double
        Try
            Dim fu_busqueda As Double

            If dSetTipos IsNot Nothing AndAlso dSetTipos.Tables.Contains("Tipos_Trabajos_Usos") Then
                Dim DatosUsoFila As DataView = New DataView(dSetTipos.Tables("Tipos_Trabajos_Usos"))
                'aplicará a los traballos 16 17 (Traballos ED824 con id_trabajo 16 = 1 (vivienda unifamiliar) = Traballos ED824 con id_trabajo 17 = 2 (edificación otros usos)
                'los traballos 16 y 17 son visados por rexistro
                If dSetTipos.Tables("Tipos_Trabajos_Usos").Columns.Contains("Fecha_Inicio_Aplicacion") Then
                    DatosUsoFila.RowFilter = "id_tipo_trabajo_uso='" & id_tipo_trabajo_uso.ToString & "' AND Fecha_Inicio_Aplicacion<='" & dtFechaEntradaTraballo & "' and Fecha_Fin_Aplicacion>='" & dtFechaEntradaTraballo & "'"
                Else
                    'aquí vienen los valores que se usaban antes de la entrada en vigor de la modificación de cálculo aplicable a partir de 13/02/2018
                    DatosUsoFila.RowFilter = "id_tipo_trabajo_uso='" & id_tipo_trabajo_uso.ToString & "' "
                End If
                If DatosUsoFila.Count > 0 Then
                    fu_busqueda = DatosUsoFila(0)("fu")
                End If
            End If

            Return fu_busqueda

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Finds the interval with Superficie_Construida_Base ≤ S &lt; Superficie_Construida_Limite and
    ''' returns base + ft × (S − Superficie_Construida_Base). For an interval from 400 to 1000 with
    ''' base 350 and ft 0.5, S = 460 gives 350 + 0.5 × 60 = 380. No matching interval gives 0.
    ''' </summary>
    Private Function GetSr_Superficie_Reducida(ByVal superficie As Double) As Double
        Try
            Dim sr_busqueda As Double

            If dSetTipos IsNot Nothing AndAlso dSetTipos.Tables.Contains("Tipos_Trabajos_Superficie_Reducida_Intervalos") Then
                Dim DatosIntervaloFila As DataView = New DataView(dSetTipos.Tables("Tipos_Trabajos_Superficie_Reducida_Intervalos"))
                DatosIntervaloFila.RowFilter = "Superficie_Construida_Base<='" & superficie & "' and Superficie_Construida_Limite>'" & superficie & "'"
                If DatosIntervaloFila.Count > 0 Then
                    sr_busqueda = DatosIntervaloFila(0)("base") + DatosIntervaloFila(0)("ft") * (superficie - DatosIntervaloFila(0)("Superficie_Construida_Base"))
                    ' Interval details are recorded only for a positive area, so S = 0 returns an
                    ' Sr without them.
                    If superficie > 0 Then
                        EngadeParametroaCalculo(ParametrosCalculo.Superficie_Referencia_Superficie_Construida_Base, Math.Round(DatosIntervaloFila(0)("Superficie_Construida_Base"), 2).ToString)
                        EngadeParametroaCalculo(ParametrosCalculo.Superficie_Referencia_Superficie_Construida_Limite, Math.Round(DatosIntervaloFila(0)("Superficie_Construida_Limite"), 2).ToString)
                        EngadeParametroaCalculo(ParametrosCalculo.Superficie_Referencia_Base, Math.Round(DatosIntervaloFila(0)("base"), 2).ToString)
                        EngadeParametroaCalculo(ParametrosCalculo.Superficie_Referencia_ft, Math.Round(DatosIntervaloFila(0)("ft"), 2).ToString)
                    End If
                End If
            End If
            Return sr_busqueda
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Takes Multiplicador_Complejidad of multiplier 1 from the row whose
    ''' Fecha_Inicial-to-Fecha_Final range contains the entry date. If no row matches, Pu keeps its
    ''' current value.
    ''' </summary>
    Private Sub Get_Pu_Vigente()
        'Para el cálculo de la tramitación de proyectos ponemos el multiplicador en la base de datos. De momento lo usamos en el precio, pero debería haber también multiplicador de fu, fo , coeficiente corrector, etc...
        'se usa como multiplicador_complejidad = 1

        Try
            If dSetTipos IsNot Nothing AndAlso dSetTipos.Tables.Contains("Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores") Then
                Dim coeficientes_calculo_comlejidad_Fila As DataView = New DataView(dSetTipos.Tables("Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores"))

                coeficientes_calculo_comlejidad_Fila.RowFilter = "Fecha_Inicial<='" & dtFechaEntradaTraballo & "' and Fecha_Final>='" & dtFechaEntradaTraballo & "' AND Id_Multiplicador_Complejidad='1'"

                If coeficientes_calculo_comlejidad_Fila.Count > 0 Then
                    Pu = coeficientes_calculo_comlejidad_Fila(0)("Multiplicador_Complejidad")
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets the flag from the current title; see bDocumentoComplejidadAnterior.
    ''' </summary>
    Private Sub CompruebaSiEsDocumentoComplejidadAnterior()
        Try
            ' Without the titles catalogue the flag keeps its previous value.
            If dSetTipos IsNot Nothing AndAlso dSetTipos.Tables.Contains("Tipos_Documentos_Titulos") Then
                Dim DatosDocumentoFila As DataView = New DataView(dSetTipos.Tables("Tipos_Documentos_Titulos"))
                DatosDocumentoFila.RowFilter = "id_tipo_documento_titulo='" & id_tipo_documento_titulo & "' AND id_tipo_documento_titulo<='" & ID_DOCUMENTOS_TITULOS_MIN_NUEVO_METODO & "'"
                If DatosDocumentoFila.Count > 0 Then
                    bDocumentoComplejidadAnterior = True
                Else
                    bDocumentoComplejidadAnterior = False
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' A DateTime field starts as Date.MinValue, so this sets Now only when no date was given or
    ''' loaded.
    ''' </summary>
    Private Sub EstableceFechaEntradaTraballo()
        Try
            If dtFechaEntradaTraballo.Equals(Date.MinValue) Then
                dtFechaEntradaTraballo = Now
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new input DataSet on each call, dropping surfaces the caller added. The column
    ''' order of both tables defines the positional row arrays used when loading surfaces and in
    ''' Calcula.
    ''' </summary>
    Private Sub InicializarDataSetDatosACalcular()
        Try
            dSetDatosACalcular = New DataSet

            Dim SuperficiesTable As New DataTable("Superficies")
            Dim Id_Tipo_Planta As New DataColumn("Id_Tipo_Planta", GetType(Int32))
            Dim Nivel As New DataColumn("Nivel", GetType(String))
            Dim Numero_Plantas As New DataColumn("Numero_Plantas", GetType(Int32))
            Dim Edificacion As New DataColumn("Edificacion", GetType(Int32))
            Dim Mayor_Estructura As New DataColumn("Mayor_Estructura", GetType(Int32))
            Dim Mayor_Envolvente As New DataColumn("Mayor_Envolvente", GetType(Int32))
            Dim Mayor_Reforma_Interior As New DataColumn("Mayor_Reforma_Interior", GetType(Int32))
            Dim Instalaciones As New DataColumn("Instalaciones", GetType(Int32))
            Dim Acabados As New DataColumn("Acabados", GetType(Int32))
            Dim Id_Uso As New DataColumn("Id_Uso", GetType(Int32))
            Dim Superficie As New DataColumn("Superficie", GetType(Double))

            SuperficiesTable.Columns.Add(Id_Tipo_Planta)
            SuperficiesTable.Columns.Add(Nivel)
            SuperficiesTable.Columns.Add(Numero_Plantas)
            SuperficiesTable.Columns.Add(Edificacion)
            SuperficiesTable.Columns.Add(Mayor_Estructura)
            SuperficiesTable.Columns.Add(Mayor_Envolvente)
            SuperficiesTable.Columns.Add(Mayor_Reforma_Interior)
            SuperficiesTable.Columns.Add(Instalaciones)
            SuperficiesTable.Columns.Add(Acabados)
            SuperficiesTable.Columns.Add(Id_Uso)
            SuperficiesTable.Columns.Add(Superficie)

            If dSetDatosACalcular IsNot Nothing AndAlso Not dSetDatosACalcular.Tables.Contains("Superficies") Then
                dSetDatosACalcular.Tables.Add(SuperficiesTable)
            End If


            Dim TraballosTable As New DataTable("Traballos")
            Dim Id_Traballo As New DataColumn("Id_Traballo", GetType(Int32))
            Dim Traballo As New DataColumn("Traballo", GetType(String))
            Dim Complexidade_Visado As New DataColumn("Complexidade_Visado", GetType(Double))
            Dim Complexidade_Rexistro As New DataColumn("Complexidade_Rexistro", GetType(Double))
            Dim Visado_Obrigatorio As New DataColumn("Visado_Obrigatorio", GetType(Int32))
            Dim Rexistro_Obrigatorio As New DataColumn("Rexistro_Obrigatorio", GetType(Int32))
            Dim Tiene_complejidad_variable As New DataColumn("Tiene_complejidad_variable", GetType(Boolean))

            TraballosTable.Columns.Add(Id_Traballo)
            TraballosTable.Columns.Add(Traballo)
            TraballosTable.Columns.Add(Complexidade_Visado)
            TraballosTable.Columns.Add(Complexidade_Rexistro)
            TraballosTable.Columns.Add(Visado_Obrigatorio)
            TraballosTable.Columns.Add(Rexistro_Obrigatorio)
            TraballosTable.Columns.Add(Tiene_complejidad_variable)

            If dSetDatosACalcular IsNot Nothing AndAlso Not dSetDatosACalcular.Tables.Contains("Traballos") Then
                dSetDatosACalcular.Tables.Add(TraballosTable)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new result DataSet. ParametrosCalculo holds one row per parameter id, and
    ''' SuperficiesResumen one row per plant with area.
    ''' </summary>
    Private Sub InicializarDataSetCalculos()
        Try
            dSetCalculos = New DataSet

            'datos superficie  
            Dim SuperficiesTableResumen As New DataTable("SuperficiesResumen")
            Dim Nivel As New DataColumn("Nivel", GetType(String))
            Dim Tipo_Planta As New DataColumn("Tipo_Planta", GetType(String))
            Dim Numero_Plantas As New DataColumn("Numero_Plantas", GetType(String))
            Dim Edificacion As New DataColumn("Edificacion", GetType(String))
            Dim Mayor_Estructura As New DataColumn("Mayor_Estructura", GetType(String))
            Dim Mayor_Envolvente As New DataColumn("Mayor_Envolvente", GetType(String))
            Dim Mayor_Reforma_Interior As New DataColumn("Mayor_Reforma_Interior", GetType(String))
            Dim Instalaciones As New DataColumn("Instalaciones", GetType(String))
            Dim Acabados As New DataColumn("Acabados", GetType(String))
            Dim Uso As New DataColumn("Uso", GetType(String))
            Dim Superficie As New DataColumn("Superficie", GetType(Double))
            Dim Foi As New DataColumn("foi", GetType(Double))
            Dim Fui As New DataColumn("fui", GetType(Double))
            Dim Cunitaria As New DataColumn("Cunitaria", GetType(Double))

            SuperficiesTableResumen.Columns.Add(Nivel)
            SuperficiesTableResumen.Columns.Add(Tipo_Planta)
            SuperficiesTableResumen.Columns.Add(Numero_Plantas)
            SuperficiesTableResumen.Columns.Add(Edificacion)
            SuperficiesTableResumen.Columns.Add(Mayor_Estructura)
            SuperficiesTableResumen.Columns.Add(Mayor_Envolvente)
            SuperficiesTableResumen.Columns.Add(Mayor_Reforma_Interior)
            SuperficiesTableResumen.Columns.Add(Instalaciones)
            SuperficiesTableResumen.Columns.Add(Acabados)
            SuperficiesTableResumen.Columns.Add(Uso)
            SuperficiesTableResumen.Columns.Add(Superficie)
            SuperficiesTableResumen.Columns.Add(Foi)
            SuperficiesTableResumen.Columns.Add(Fui)
            SuperficiesTableResumen.Columns.Add(Cunitaria)


            dSetCalculos.Tables.Add(SuperficiesTableResumen)

            Dim TraballosTableResumen As New DataTable("Traballos")
            Dim Id_Traballo As New DataColumn("Id_Traballo", GetType(Int32))
            Dim Traballo As New DataColumn("Traballo", GetType(String))
            Dim Complexidade_Visado As New DataColumn("Complexidade_Visado", GetType(Double))
            Dim Complexidade_Rexistro As New DataColumn("Complexidade_Rexistro", GetType(Double))
            Dim Visado_Obrigatorio As New DataColumn("Visado_Obrigatorio", GetType(Int32))
            Dim Rexistro_Obrigatorio As New DataColumn("Rexistro_Obrigatorio", GetType(Int32))
            Dim Tiene_complejidad_variable As New DataColumn("Tiene_complejidad_variable", GetType(Boolean))

            TraballosTableResumen.Columns.Add(Id_Traballo)
            TraballosTableResumen.Columns.Add(Traballo)
            TraballosTableResumen.Columns.Add(Complexidade_Visado)
            TraballosTableResumen.Columns.Add(Complexidade_Rexistro)
            TraballosTableResumen.Columns.Add(Visado_Obrigatorio)
            TraballosTableResumen.Columns.Add(Rexistro_Obrigatorio)
            TraballosTableResumen.Columns.Add(Tiene_complejidad_variable)

            dSetCalculos.Tables.Add(TraballosTableResumen)

            Dim ParametrosCalculoTable As New DataTable("ParametrosCalculo")
            Dim Id_Parametro As New DataColumn("Id_Parametro", GetType(Int32))
            Dim Parametro As New DataColumn("Parametro", GetType(String))
            Dim Valor_Parametro As New DataColumn("Valor_Parametro", GetType(String))

            ParametrosCalculoTable.Columns.Add(Id_Parametro)
            ParametrosCalculoTable.Columns.Add(Parametro)
            ParametrosCalculoTable.Columns.Add(Valor_Parametro)

            dSetCalculos.Tables.Add(ParametrosCalculoTable)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Function GetValorTipo(ByVal columna As String, ByVal tabla As String, oHashClaveValor As System.Collections.Hashtable) As String
        Try
            Dim Valor As String
            Valor = Nothing
            If dSetTipos IsNot Nothing Then
                Dim DatosTipoFila As DataView = New DataView(dSetTipos.Tables(tabla))
                If oHashClaveValor IsNot Nothing Then
                    For i As Integer = 0 To oHashClaveValor.Count - 1
                        If DatosTipoFila.RowFilter.Length = 0 Then
                            DatosTipoFila.RowFilter = oHashClaveValor.Keys(i) & "='" & oHashClaveValor.Values(i) & "'"
                        Else
                            DatosTipoFila.RowFilter = DatosTipoFila.RowFilter & " AND " & oHashClaveValor.Keys(i) & "='" & oHashClaveValor.Values(i) & "'"
                        End If
                    Next
                End If

                If DatosTipoFila.Table.Columns.Contains(columna) AndAlso DatosTipoFila.Count = 1 Then
                    If IsDBNull(DatosTipoFila(0)(columna)) Then
                        Valor = ""
                    Else
                        Valor = CType(DatosTipoFila(0)(columna), String)
                    End If
                End If

            End If
            Return Valor
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads the document row and proceeds only when Id_tipo_grupo_obra is set. It then copies the
    ''' ids, tramitación type, title and entry date into fields, picks the calculation method from
    ''' the wizard catalogue, derives the modification flags and loads the inputs of that method.
    ''' </summary>
    Private Sub CargaValoresDesdeExpedienteDocumento_DDBB(id_expediente As String, id_documento As String, DBProvider As String, dbTrans As IDbTransaction)
        Try
            Dim dSetDatosExpediente As New DataSet
            dSetDatosExpediente = GetdSetTablasDatosExpedienteDocumento(id_expediente, id_documento, DBProvider, dbTrans)

            If dSetDatosExpediente.Tables("Documentos") IsNot Nothing AndAlso dSetDatosExpediente.Tables("Documentos").Rows.Count > 0 AndAlso Not IsDBNull(dSetDatosExpediente.Tables("Documentos").Rows(0)("Id_tipo_grupo_obra")) Then
                id_Tipo_Grupo_Obra = dSetDatosExpediente.Tables("Documentos").Rows(0)("Id_tipo_grupo_obra")
                id_Tipo_Tramitacion_Municipal = dSetDatosExpediente.Tables("Documentos").Rows(0)("Id_Tipo_Autorizacion_Municipal")
                Id_Fase = dSetDatosExpediente.Tables("Documentos").Rows(0)("Id_Tipo_Fase")
                id_tipo_tramitacion = CType(dSetDatosExpediente.Tables("Documentos").Rows(0)("Id_visado_tramite"), TipoTramitacion)
                id_tipo_documento_titulo = CType(dSetDatosExpediente.Tables("Documentos").Rows(0)("id_tipo_documento_titulo"), Integer)

                ' A null fecha_entrada leaves the date unset, so Calcula later uses Now.
                If dSetDatosExpediente.Tables("Documentos").Rows(0)("fecha_entrada") IsNot Nothing AndAlso Not IsDBNull(dSetDatosExpediente.Tables("Documentos").Rows(0)("fecha_entrada")) Then
                    dtFechaEntradaTraballo = dSetDatosExpediente.Tables("Documentos").Rows(0)("fecha_entrada")
                End If

                'Establece la variable oTipo_Calculo_Grupo_Tematico diferenciando el método de cálculo aplicable al grupo temático

                If dSetTipos IsNot Nothing AndAlso dSetTipos.Tables.Contains("Tipos_Wizard_Documentos_Grupos_Tematicos") Then
                    Dim DatosTrabajoFila As DataView = New DataView(dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos"))
                    ' Matches all four keys. Without a match the method stays at its current
                    ' value, Edificacion_Variable by default.
                    DatosTrabajoFila.RowFilter = " id_tipo_grupo_tematico='" & id_Tipo_Grupo_Obra & "' AND id_tipo_autorizacion_municipal='" & id_Tipo_Tramitacion_Municipal & "' AND id_tipo_fase='" & Id_Fase & "' AND id_tipo_documento_titulo='" & id_tipo_documento_titulo & "'"
                    If DatosTrabajoFila.Count > 0 Then
                        If Not IsDBNull(DatosTrabajoFila(0)("id_metodo_calculo")) Then
                            oTipo_Calculo_Grupo_Tematico = CType(DatosTrabajoFila(0)("id_metodo_calculo"), NuevoCalculoComplejidad_2016.Tipo_Calculo_Grupos_Tematicos)
                        End If
                    End If
                End If

                ' Nuevo_Documento = 1 means new work and skips the rest. Otherwise, with
                ' Modificaciones = 1, Afectan_Edificacion sets substantial and
                ' No_Afectan_Edificacion sets corrección básica, possibly both.
                ' Requerido_administracion is read whenever the work is not new.
                Me.Tipo_Modificacion_Traballo_Novo = False
                Me.Tipo_Modificacion_Modificacion_Substancial = False
                Me.Tipo_Modificacion_Correccion_Basica = False
                Me.Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion = False
                If dSetDatosExpediente.Tables("Documentos_Tipos_Modificaciones").Rows.Count > 0 Then
                    If Not IsDBNull(dSetDatosExpediente.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Nuevo_Documento")) AndAlso dSetDatosExpediente.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Nuevo_Documento") = 1 Then
                        Me.Tipo_Modificacion_Traballo_Novo = True
                    Else
                        If Not IsDBNull(dSetDatosExpediente.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Modificaciones")) AndAlso dSetDatosExpediente.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Modificaciones") = 1 Then
                            If Not IsDBNull(dSetDatosExpediente.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Afectan_Edificacion")) Then
                                If dSetDatosExpediente.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Afectan_Edificacion") = 1 Then
                                    Me.Tipo_Modificacion_Modificacion_Substancial = True
                                End If
                            End If
                            If Not IsDBNull(dSetDatosExpediente.Tables("Documentos_Tipos_Modificaciones").Rows(0)("No_Afectan_Edificacion")) Then
                                If dSetDatosExpediente.Tables("Documentos_Tipos_Modificaciones").Rows(0)("No_Afectan_Edificacion") = 1 Then
                                    Me.Tipo_Modificacion_Correccion_Basica = True
                                End If
                            End If
                        End If
                        If Not IsDBNull(dSetDatosExpediente.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Requerido_administracion")) Then
                            If dSetDatosExpediente.Tables("Documentos_Tipos_Modificaciones").Rows(0)("Requerido_administracion") = 1 Then
                                Me.Tipo_Modificacion_Modificacion_PorRequerimiento_Administracion = True
                            End If
                        End If
                    End If
                End If


                Select Case oTipo_Calculo_Grupo_Tematico
                    Case Tipo_Calculo_Grupos_Tematicos.Edificacion_Variable

                        'incluye traballos 16 
                        'C.1 Complexidad Fixa Visado
                        'C.2 Complexidad Fixa Rexistro
                        'C.3 Complexidade Variable con calculo baseado nos Datos Edificacion-Supervision Técnica
                        '    C.3.1 Proyecto de Execucion Parcial
                        '    C.3.2 Modificacions
                        '    C.3.3 Correccion Basica


                        Me.Tiene_Proyecto_Parcial_Instalaciones_Previamente_Visado = False
                        ' The flag is set when a row for the partial installations project has
                        ' valor '1'.
                        If dSetDatosExpediente.Tables("Documentos_Documentacion_Parcial_Visada").Rows.Count > 0 Then
                            Dim documentos_documentacion_parcial_Fila As DataView = New DataView(dSetDatosExpediente.Tables("Documentos_Documentacion_Parcial_Visada"))
                            'hay que ver si tiene el proxecto parcial de instalacions....
                            documentos_documentacion_parcial_Fila.RowFilter = "valor='1' AND id_documentacion_parcial='" & ID_DDBB_PROXECTO_PARCIAL_INSTALACIONES_YA_VISADO & "'"
                            If documentos_documentacion_parcial_Fila.Count > 0 Then
                                'tiene documentacación parcial visado
                                Me.Tiene_Proyecto_Parcial_Instalaciones_Previamente_Visado = True
                            End If
                        End If

                        ' Copies each remaining supervision row into Superficies by position, in
                        ' the column order of that table.
                        If dSetDatosExpediente.Tables("Trabajos_Superficies_Supervision_Tecnica").Rows.Count > 0 Then
                            For Each fila As DataRow In dSetDatosExpediente.Tables("Trabajos_Superficies_Supervision_Tecnica").Rows
                                dSetDatosCalcular.Tables("Superficies").Rows.Add(New Object() {fila.Item("id_tipo_planta"), fila.Item("nivel"), fila.Item("Numero_Plantas"), fila.Item("Edificacion"), fila.Item("Mayor_Estructura"), fila.Item("Mayor_Envolvente"), fila.Item("Mayor_Reforma_Interior"), fila.Item("Instalaciones"), fila.Item("Acabados"), fila.Item("Id_Uso"), fila.Item("Superficie")})
                            Next
                        End If

                    Case Tipo_Calculo_Grupos_Tematicos.Derrubo

                        ' Reset first, so a missing or null parameter gives volume 0.
                        Me.Derrubo_Volume_Edificacion_Demoler_Baleirar = 0
                        If dSetDatosExpediente.Tables("Baremacion_Parametros").Rows.Count > 0 Then
                            Dim baremacion_parametros_Fila As DataView = New DataView(dSetDatosExpediente.Tables("Baremacion_Parametros"))
                            baremacion_parametros_Fila.RowFilter = "id_parametro='" & ID_DDBB_PARAMETRO_VOLUMEN_DEMOLICION & "'"
                            If baremacion_parametros_Fila.Count > 0 Then
                                If Not IsDBNull(baremacion_parametros_Fila(0)("valor")) Then
                                    Me.Derrubo_Volume_Edificacion_Demoler_Baleirar = baremacion_parametros_Fila(0)("valor")
                                End If

                            End If
                        End If

                    Case Tipo_Calculo_Grupos_Tematicos.Urbanizacion, Tipo_Calculo_Grupos_Tematicos.Planeamento

                        'id_expediente, id_documento, id_parametro, valor

                        Me.Urbanizacion_Planeamento_Edificabilidade = 0
                        Me.Urbanizacion_Planeamento_Superficie_bruta_ambito = 0
                        If dSetDatosExpediente.Tables("Baremacion_Parametros").Rows.Count > 0 Then
                            Dim baremacion_parametros_Fila As DataView = New DataView(dSetDatosExpediente.Tables("Baremacion_Parametros"))

                            ' The same DataView is reused with a new RowFilter for each parameter.
                            baremacion_parametros_Fila.RowFilter = "id_parametro='" & ID_DDBB_PARAMETRO_EDIFICABILIDAD & "'"
                            If baremacion_parametros_Fila.Count > 0 Then
                                If Not IsDBNull(baremacion_parametros_Fila(0)("valor")) Then
                                    Me.Urbanizacion_Planeamento_Edificabilidade = baremacion_parametros_Fila(0)("valor")
                                End If
                            End If

                            baremacion_parametros_Fila.RowFilter = "id_parametro='" & ID_DDBB_PARAMETRO_SUPERFICIE_BRUTA_AMBITO_HA & "'"
                            If baremacion_parametros_Fila.Count > 0 Then
                                If Not IsDBNull(baremacion_parametros_Fila(0)("valor")) Then
                                    Me.Urbanizacion_Planeamento_Superficie_bruta_ambito = baremacion_parametros_Fila(0)("valor")
                                End If
                            End If

                            baremacion_parametros_Fila.RowFilter = "id_parametro='" & ID_DDBB_PARAMETRO_USO_CARACTERISTICO & "'"
                            If baremacion_parametros_Fila.Count > 0 Then
                                If Not IsDBNull(baremacion_parametros_Fila(0)("valor")) Then
                                    Me.Urbanizacion_Planeamento_Tipo_De_Edificabilidade = baremacion_parametros_Fila(0)("valor")
                                End If
                            End If

                        End If

                End Select
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Gathers five case-file tables into one DataSet. Supervision rows with a fecha_eliminacion
    ''' are dropped through a DataView before being added.
    ''' </summary>
    Private Function GetdSetTablasDatosExpedienteDocumento(id_expediente As String, id_documento As String, DBProvider As String, dbTrans As IDbTransaction) As DataSet
        'objeto para recoger el resulutado de calcular la supervision técnica
        'PARA CALCULO DE BACKOFFICE, POR TANTO CON ID_EXPEDIENTE, ID_DOCUMENTO

        Try
            Dim dsetDatosDocumentoTitulo As New DataSet
            '1. Saca la tabla de documentos
            '2. saca la tabla de supervision técnica
            '3. Saca la tabla de tipos de modificaciones.
            '4. Saca la tabla baremacion para derrubo urbanizacion, etc
            'Con id_expediente, id_documento sacar los datos

            Dim oDS As New DataSet

            oDS = GetdSetTablaExpedienteDocumento(id_expediente, id_documento, "Documentos", DBProvider, dbTrans)
            If oDS IsNot Nothing AndAlso oDS.Tables.Contains("Documentos") Then
                dsetDatosDocumentoTitulo.Tables.Add(oDS.Tables(0).Copy)
            End If

            oDS = GetdSetTablaExpedienteDocumento(id_expediente, id_documento, "Trabajos_Superficies_Supervision_Tecnica", DBProvider, dbTrans)
            If oDS IsNot Nothing AndAlso oDS.Tables.Contains("Trabajos_Superficies_Supervision_Tecnica") Then
                Dim oViewTrabajos_Superficies_Supervision_Tecnica As New DataView(oDS.Tables(0))
                ' Only rows not marked as removed reach Superficies, so removed plants never enter
                ' the sums.
                oViewTrabajos_Superficies_Supervision_Tecnica.RowFilter = "fecha_eliminacion is null"
                dsetDatosDocumentoTitulo.Tables.Add(oViewTrabajos_Superficies_Supervision_Tecnica.ToTable)

            End If

            oDS = GetdSetTablaExpedienteDocumento(id_expediente, id_documento, "Documentos_Tipos_Modificaciones", DBProvider, dbTrans)
            If oDS IsNot Nothing AndAlso oDS.Tables.Contains("Documentos_Tipos_Modificaciones") Then
                dsetDatosDocumentoTitulo.Tables.Add(oDS.Tables(0).Copy)
            End If


            oDS = GetdSetTablaExpedienteDocumento(id_expediente, id_documento, "Baremacion_Parametros", DBProvider, dbTrans)
            If oDS IsNot Nothing AndAlso oDS.Tables.Contains("Baremacion_Parametros") Then
                dsetDatosDocumentoTitulo.Tables.Add(oDS.Tables(0).Copy)
            End If


            oDS = GetdSetTablaExpedienteDocumento(id_expediente, id_documento, "Documentos_Documentacion_Parcial_Visada", DBProvider, dbTrans)
            If oDS IsNot Nothing AndAlso oDS.Tables.Contains("Documentos_Documentacion_Parcial_Visada") Then
                dsetDatosDocumentoTitulo.Tables.Add(oDS.Tables(0).Copy)
            End If


            Return dsetDatosDocumentoTitulo
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Attaching dbTrans makes the query run inside the caller's transaction.
    ''' </summary>
    Private Function GetdSetTablaExpedienteDocumento(id_expediente As String, id_documento As String, Tabla As String, DBProvider As String, dbTrans As IDbTransaction) As DataSet
        Try
            'Columnas de las tablas a seleccionar tipos_Documento_titulo, Trabajos_Superficies_Ted824, TIPOS_Trabajos_Usos
            Dim dsetTablas_supervision_tecnica As New DataSet

            Dim SelectQuery As IDbCommand = GetQueryGenericaTablaExpedienteDocumento(Tabla, id_expediente, id_documento, DBProvider)
            If dbTrans IsNot Nothing Then
                SelectQuery.Transaction = dbTrans
            End If
            Database.Item(DBProvider).GetDataSetFromQuery(SelectQuery, dsetTablas_supervision_tecnica, Tabla)
            Return dsetTablas_supervision_tecnica
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds a query for one document: id_expediente '15' and id_documento '3' give Select
    ''' Documentos.* FROM Documentos where id_expediente=15 and id_documento=3. CLng fails on a
    ''' non-numeric id, which ends as LogSavedException.
    ''' </summary>
    Private Function GetQueryGenericaTablaExpedienteDocumento(ByVal tabla As String, id_expediente As String, id_documento As String, DBProvider As String) As IDbCommand
        Try
            Dim retorno As IDbCommand

            Dim strTabla_Tipos As String = tabla
            Dim strTabla_Tipos_idiomas As String = tabla & "_idiomas"
            Dim sqlString As New StringBuilder

            'Query de seleccion
            sqlString.Append("Select " & strTabla_Tipos & ".*")
            sqlString.Append(" FROM ")
            sqlString.Append(strTabla_Tipos)

            sqlString.Append(" where id_expediente=" & CLng(id_expediente))
            sqlString.Append(" and id_documento=" & CLng(id_documento))

            retorno = Database.Item(DBProvider).NewCommand(sqlString.ToString)

            Return retorno
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "refinamiento variables de seguimiento durante el programa"
    ''' <summary>
    ''' Produces a fixed HTML header only; no calculation values are added to the text.
    ''' </summary>
    Private Sub RecopilaDebugCalculo()
        Try
            Dim sTexto As New StringBuilder
            sTexto.AppendLine("<br>")
            sTexto.AppendLine("<h4>Detalles do cáculo realizado</h4>")

            sTextoDebug = sTexto.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Métodos de tratamiento de memory tables"

    ''' <summary>
    ''' Ids stored in Id_Parametro. Rows appear in the order parameters are first reported, not in
    ''' numeric order.
    ''' </summary>
    Public Enum ParametrosCalculo
        Superficie_Construida = 0
        Superficie_de_referencia_Sr = 1
        Complexidade_Unitaria = 2
        Complexidade_Variable_Minima = 3
        Superficie_Referencia_Superficie_Construida_Base = 4
        Superficie_Referencia_Superficie_Construida_Limite = 5
        Superficie_Referencia_Base = 6
        Superficie_Referencia_ft = 7
        Sumatorio_Superficie_Fui_Foi = 8
        Complexidade_Factor_Traballo = 9
        Prezo_Unitario = 10
        Complexidade_Variable_Calculada = 11
        Fo_Global = 12
        Fu_Global = 13
        Existe_Documentacion_Parcial_Previamente_Visada = 14
        Complexidade_Fixa_Rexistro = 15
        Complexidade_Fixa_Visado = 16
        ExisteRequerimientoAdministracion = 17
    End Enum

    ''' <summary>
    ''' Adds a labelled value once per id. A later call with the same id is ignored, so the first
    ''' value reported wins. Numeric text is re-formatted with FormatNumber under the regional
    ''' settings. The label stays empty for a language outside the cases.
    ''' </summary>
    Private Sub EngadeParametroaCalculo(ByVal id_parametro As ParametrosCalculo, valor As String)
        Try
            Dim sTexto As String = ""

            Select Case id_parametro
                Case ParametrosCalculo.Superficie_Construida
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Superficie de Cálculo, S.c"
                        Case Idioma.castellano
                            sTexto = "Superficie de Cálculo, S.c"
                    End Select

                Case ParametrosCalculo.Superficie_de_referencia_Sr
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Superficie de referencia, S.r"
                        Case Idioma.castellano
                            sTexto = "Superficie de referencia, S.r"
                    End Select

                Case ParametrosCalculo.Complexidade_Unitaria
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Complexidade unitaria"
                        Case Idioma.castellano
                            sTexto = "Complejidad unitaria"
                    End Select

                Case ParametrosCalculo.Complexidade_Variable_Minima
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Complexidade mínima, C.m"
                        Case Idioma.castellano
                            sTexto = "Complejidad mínima, C.m"
                    End Select


                Case ParametrosCalculo.Superficie_Referencia_Superficie_Construida_Base
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Superficie de referencia, intervalo: S.base"
                        Case Idioma.castellano
                            sTexto = "Superficie de referencia, intervalo: S.base"
                    End Select


                Case ParametrosCalculo.Superficie_Referencia_Superficie_Construida_Limite
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Superficie de referencia, intervalo: S.límite"
                        Case Idioma.castellano
                            sTexto = "Superficie de referencia, intervalo: S.límite"
                    End Select

                Case ParametrosCalculo.Superficie_Referencia_Base
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Superficie de referencia, base"
                        Case Idioma.castellano
                            sTexto = "Superficie de referencia, base"
                    End Select

                Case ParametrosCalculo.Superficie_Referencia_ft
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Superficie de referencia, f.tramo"
                        Case Idioma.castellano
                            sTexto = "Superficie de referencia, f.tramo"
                    End Select

                Case ParametrosCalculo.Sumatorio_Superficie_Fui_Foi
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Sumatorio (Si*fui*foi)"
                        Case Idioma.castellano
                            sTexto = "Sumatorio (Si*fui*foi)"
                    End Select

                Case ParametrosCalculo.Complexidade_Factor_Traballo
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Redución de complexidade sobre proxecto de execución, C.pe"
                        Case Idioma.castellano
                            sTexto = "Redución de complejidad sobre proxecto de ejecución, C.pe"
                    End Select

                Case ParametrosCalculo.Prezo_Unitario
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Prezo unitario da unidade de complexidade, P.u (€/ud.C)"
                        Case Idioma.castellano
                            sTexto = "Precio unitario de la unidad de complejidad, P.u (€/ud.C)"
                    End Select

                Case ParametrosCalculo.Complexidade_Variable_Calculada
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Complexidade Calculada, C (ud.C)"
                        Case Idioma.castellano
                            sTexto = "Complejidad Calculada, C (ud.C)"
                    End Select

                Case ParametrosCalculo.Fo_Global
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Factor de Obra, Fo "
                        Case Idioma.castellano
                            sTexto = "Factor de Obra, Fo "
                    End Select

                Case ParametrosCalculo.Fu_Global
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Factor de Uso, Fu "
                        Case Idioma.castellano
                            sTexto = "Factor de Uso, Fu "
                    End Select

                Case ParametrosCalculo.Existe_Documentacion_Parcial_Previamente_Visada
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Redución de fo por existencia de proxecto parcial previamente visado "
                        Case Idioma.castellano
                            sTexto = "Reducción de fo por existencia de proyecto parcial previamente visado "
                    End Select

                Case ParametrosCalculo.Complexidade_Fixa_Rexistro
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Complexidade fixa rexistro (independente do tipo de modificacións) "
                        Case Idioma.castellano
                            sTexto = "Complejidad fija registro (independiente del tipo de modificaciones) "
                    End Select

                Case ParametrosCalculo.Complexidade_Fixa_Visado
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Complexidade fixa visado (independente do tipo de modificacións) "
                        Case Idioma.castellano
                            sTexto = "Complejidad fija visado (independiente del tipo de modificaciones) "
                    End Select
                Case ParametrosCalculo.ExisteRequerimientoAdministracion
                    'se da por buena la tramitación por requirimento de la administración, por tanto es gratuita para el visado
                    Select Case id_idioma
                        Case Idioma.galego
                            sTexto = "Gratuidade do visado (modificación por requirimento da administración) "
                        Case Idioma.castellano
                            sTexto = "Gratuidad del visado (modificación por requerimiento de la administración) "
                    End Select
            End Select

            'guarda a parametro asi:

            If dSetCalculos IsNot Nothing Then
                Dim DatosFilaParametro As DataView = New DataView(dSetCalculos.Tables("ParametrosCalculo"))
                ' Looks for an existing row with this id; only when none exists is a new one
                ' added.
                DatosFilaParametro.RowFilter = "Id_Parametro='" & id_parametro & "'"

                If DatosFilaParametro.Count = 0 Then
                    If IsNumeric(valor) Then
                        valor = FormatNumber(valor).ToString
                    End If
                    dSetCalculos.Tables("ParametrosCalculo").Rows.Add(New Object() {CInt(id_parametro), sTexto, valor})
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds one SuperficiesResumen row. Plant and use names are looked up by id, flags become
    ''' 'Si' or empty text, and the figures are stored as given.
    ''' </summary>
    Private Sub InsertaLineaDataSetCalculos(ByVal Nivel As String,
                                            ByVal Id_tipo_planta As String,
                                            ByVal Numero_Plantas As String,
                                            ByVal Edificacion As Boolean,
                                            ByVal Mayor_Estructura As Boolean,
                                            ByVal Mayor_Envolvente As Boolean,
                                            ByVal Mayor_Reforma_Interior As Boolean,
                                            ByVal Instalaciones As Boolean,
                                            ByVal Acabados As Boolean,
                                            ByVal id_tipo_uso As Integer,
                                            ByVal superficie As Double,
                                            ByVal foi As Double,
                                            ByVal fui As Double,
                                            ByVal Cunitaria As Double
                                            )
        Try
            If dSetCalculos IsNot Nothing AndAlso dSetCalculos.Tables.Contains("SuperficiesResumen") Then
                Dim fila As DataRow

                fila = dSetCalculos.Tables("SuperficiesResumen").NewRow
                fila("nivel") = Nivel
                fila("Tipo_Planta") = ""

                ' Reading the property builds a fresh table on each call.
                If dTableTiposPlantas_Supervision_Tecnica IsNot Nothing Then
                    Dim uso As DataView = New DataView(dTableTiposPlantas_Supervision_Tecnica)
                    uso.RowFilter = "id_tipo_planta='" & Id_tipo_planta & "'"
                    If uso.Count > 0 Then
                        fila("Tipo_Planta") = uso(0)("nombre")
                    End If
                End If
                fila("Numero_plantas") = Numero_Plantas

                If Edificacion Then fila("Edificacion") = "Si" Else fila("Edificacion") = ""
                If Mayor_Estructura Then fila("Mayor_Estructura") = "Si" Else fila("Mayor_Estructura") = ""
                If Mayor_Envolvente Then fila("Mayor_Envolvente") = "Si" Else fila("Mayor_Envolvente") = ""
                If Mayor_Reforma_Interior Then fila("Mayor_Reforma_Interior") = "Si" Else fila("Mayor_Reforma_Interior") = ""
                If Instalaciones Then fila("Instalaciones") = "Si" Else fila("Instalaciones") = ""
                If Acabados Then fila("Acabados") = "Si" Else fila("Acabados") = ""

                ' Without a matching use, the uso column is left unset.
                Dim uso2 As DataView = New DataView(dSetTipos.Tables("Tipos_Trabajos_Usos"))
                uso2.RowFilter = "id_tipo_trabajo_uso='" & id_tipo_uso & "'"
                If uso2.Count <> 0 Then
                    fila("uso") = uso2(0)("nombre")
                End If

                fila("Superficie") = superficie
                fila("foi") = foi ' Fo
                fila("fui") = fui
                fila("Cunitaria") = Cunitaria
                dSetCalculos.Tables("SuperficiesResumen").Rows.Add(fila)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Export to HTML"

    ''' <summary>
    ''' Values are used as id_idioma in the _idiomas joins and choose the labels in
    ''' EngadeParametroaCalculo.
    ''' </summary>
    Public Enum Idioma
        castellano = 1
        galego = 2
    End Enum


    ''' <summary>
    ''' Renders a DataTable as an HTML table. Column names form the header, and each cell is encoded
    ''' with WebUtility.HtmlEncode; column names are inserted as they are.
    ''' </summary>
    Public Function DataTableToHTMLTable(inTable As DataTable) As String
        Dim sHTML As New StringBuilder
        sHTML.Append("<table style='border:1px solid black'>")
        sHTML.Append(GetHeader(inTable))
        sHTML.Append(GetBody(inTable))
        sHTML.Append("</table>")

        Return sHTML.ToString
    End Function

    Private Function GetHeader(dTable As DataTable) As String
        Dim sHTMLHeader As New StringBuilder
        sHTMLHeader.Append("<thead><tr>")
        For Each col As DataColumn In dTable.Columns
            sHTMLHeader.AppendFormat("<th>{0}</th>", col.ColumnName)
        Next
        sHTMLHeader.Append("</tr></thead>")

        Return sHTMLHeader.ToString
    End Function

    Private Function GetBody(dTable As DataTable) As String
        Dim sHTMLBody As New StringBuilder
        sHTMLBody.Append("<tbody>")
        For Each row As DataRow In dTable.Rows
            sHTMLBody.Append("<tr>")
            ' Cells are written by column index, so they line up with the header order.
            For i As Integer = 0 To dTable.Columns.Count - 1
                sHTMLBody.AppendFormat("<td>{0}</td>", System.Net.WebUtility.HtmlEncode(row(i).ToString))
            Next
            sHTMLBody.Append("</tr>")
        Next
        sHTMLBody.Append("</tbody>")
        Return sHTMLBody.ToString
    End Function

#End Region

End Class
