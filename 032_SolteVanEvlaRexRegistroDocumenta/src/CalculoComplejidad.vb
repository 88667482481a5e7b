Imports System.Text
Imports Generic.Log
Imports SolteVan.EvlaRex.Entidades
Imports Generic
Imports Generic.Databases

''' <summary>
''' Stateful calculator. Construct it with the document id and language, set the Tipo_Obra_ and
''' Tipo_Documento_ flags, and fill the tables in dSetDatosCalculo. Call Reinicia_Parametros_Calculo
''' before each later run, then Calcula_Complejidad_Documento. Then read Complejidad and Precio.
''' </summary>
Public Class CalculoComplejidad


    ''' <summary>
    ''' This id must equal the Id_Reforma_Parcial of the installations row in
    ''' TIPOS_Reformas_Parciales. Calcula_Co_Reforma_Parcial never reads that row's own percentages
    ''' for it. It adds the sum of the entries in ReformasParcialesInstalaciones instead.
    ''' </summary>
    Private Const IDENTIFICADOR_REFORMA_PARCIAL_INSTALACIONES As Integer = 3
    'Identificador de la reforma parcial instalaciones de la tabla TIPOS_Reformas_Parciales
    Private Const IDENTIFICADOR_USO_VIVIENDA_UNIFAMILIAR As Integer = 11
    'Identificador del uso vivienda unifamiliar

    'Database Tipos
    Private DBPROVIDER_KEY As String = "DBCache"

    'Tablas Tipos
    Private dSetTipos As DataSet

    'Tablas cálculos
    Private dSetCalculos As DataSet

    'Tablas Datos del titulo a calcular
    Private dSetDatosACalcular As DataSet


    'Tabla Tipos_Documento_Titulos
    Private id_tipo_documento_titulo As Integer = -1

    Private bTipo_Documento_Nuevo_Documento As Boolean
    Private bTipo_Documento_Modificaciones_Ya_Visado As Boolean
    Private bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion As Boolean
    Private bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales As Boolean
    Private bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_No_Sustanciales As Boolean
    Private bTipo_Documento_Modificaciones_Ya_Visado_No_Afectan_Edificacion As Boolean
    Private bTipo_Documento_Modificaciones_Ya_Visado_Doc_Adicional As Boolean
    Private bTipo_Documento_Existe_Documentacion_Previamente_Visada As Boolean
    Private cTipo_Documento_EsComplejidad_Fija As Boolean
    Private cTipo_Documento_EsComplejidad_Fija_Complejidad As Double
    Private cTipo_Documento_Requiere_Superficies As Boolean
    Private cTipo_Documento_Permite_Documentacion_Parcial As Boolean
    Private cTipo_Documento_Permite_Cambio_Uso As Boolean
    Private cTipo_Documento_Ocultar_Tipo_Obra As Boolean
    Private cTipo_Documento_Id_Multiplicador_Precio As Integer


    ''' <summary>
    ''' Holds the table value until Calcula_Cd reduces it and divides it by 100. After a calculation
    ''' it holds the scaled figure.
    ''' </summary>
    Private cTipo_Documento_Cd As Double
    Private cTipo_Documento_Cp As Double


    Private cCu_Nueva_Planta As Double
    Private cCu_Reforma As Double
    Private cCo_Nueva_Planta As Double
    Private cCo_Reforma As Double
    Private cCe_Nueva_Planta As Double
    Private cCe_Reforma As Double
    Private cCoeficiente_Demolicion_Parcial As Double
    Private UsosDistintos_Nueva_Planta As Integer
    Private UsosDistintos_Reforma As Integer

    Private cComplejidadDocumentacionYaVisada As Double
    Private cComplejidadElementosSingulares As Double
    Private cComplejidadTotal As Double

    Private cPrecioTotal As Double


    'Datos del tipo de obra
    Private bTipo_Obra_Edificacion As Boolean
    Private bTipo_Obra_Edificacion_Obra_Nueva As Boolean
    Private bTipo_Obra_Edificacion_Reforma_Completa As Boolean
    Private bTipo_Obra_Edificacion_Reforma_Parcial As Boolean
    Private bTipo_Obra_Edificacion_Demolicion_Parcial As Boolean
    Private bTipo_Obra_Edificacion_Cambio_Uso As Boolean

    Private bTipo_Obra_Existen_Superficies_Sin_Revision_Normativa As Boolean

    ''' <summary>
    ''' With the default of 1, the division in Calcula_Cu changes nothing and the extra-house term
    ''' adds nothing.
    ''' </summary>
    Private NumeroViviendasUnifamiliares As Integer = 1

    Private bTipo_Obra_ElementosSingulares As Boolean

    'Coeficientes de la tabla tipos
    Private coef_Multiplicador_Plantas_Repetidas As Double
    Private coef_Porcentaje_Obra_Nueva As Double
    Private coef_Porcentaje_Reforma_Completa As Double
    Private coef_Porcentaje_Reforma_Parcial As Double
    Private coef_Porcentaje_Obra_Nueva_Y_Reforma As Double
    Private coef_Porcentaje_Obra_Nueva_Y_Demolicion As Double
    Private coef_Porcentaje_Extra_Reforma_Parcial_Sin_Cambio_Uso As Double
    Private coef_Porcentaje_Extra_Reforma_Parcial_Con_Cambio_Uso As Double
    Private coef_Porcentaje_Reduccion_Modificado_Sustancial_Y_Nuevo As Double
    Private coef_Porcentaje_Reduccion_Modificado_Sustancial As Double
    Private coef_Porcentaje_Estructura As Double
    Private coef_Porcentaje_Estructura_Demolicion_Parcial As Double
    Private coef_Porcentaje_Estructura_Cambio_Uso As Double
    Private coef_Valor_Minimo_Cu_A As Double
    Private coef_Porcentaje_Aplicacion_Otros_Elementos_Singulares As Double
    Private coef_Porcentaje_Descuento_Factor_Estructura_A_Partir_Del_Maximo As Double
    Private coef_Porcentaje_Complejidad_Viviendas_Unifamiliares_Adicionales As Double

    Private sTextoDebug As String = ""

    ''' <summary>
    ''' Only read when conCampoVersion is True, and every load in CargaDataSetTipos passes False.
    ''' </summary>
    Public ID_VERSION_TIPOS As Integer = 0


#Region "Properties"

    'Database Tipos
    Public Property DDBBTiposClaveConfigConexion() As String
        Get
            Return DBPROVIDER_KEY
        End Get
        Set(ByVal Value As String)
            ' The types are loaded in the constructor with the default key, so changing the key
            ' afterwards only affects later calls to GetTableTiposDocumentosTitulos.
            DBPROVIDER_KEY = Value
        End Set
    End Property

    Public Property Tipo_Obra_Edificacion() As Boolean
        Get
            Return bTipo_Obra_Edificacion
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Obra_Edificacion = Value
        End Set
    End Property

    Public Property Tipo_Obra_Edificacion_Obra_Nueva() As Boolean
        Get
            Return bTipo_Obra_Edificacion_Obra_Nueva
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Obra_Edificacion_Obra_Nueva = Value
        End Set
    End Property

    Public Property Tipo_Obra_Edificacion_Reforma_Completa() As Boolean
        Get
            Return bTipo_Obra_Edificacion_Reforma_Completa
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Obra_Edificacion_Reforma_Completa = Value
        End Set
    End Property

    Public Property Tipo_Obra_Edificacion_Reforma_Parcial() As Boolean
        Get
            Return bTipo_Obra_Edificacion_Reforma_Parcial
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Obra_Edificacion_Reforma_Parcial = Value
        End Set
    End Property

    Public Property Tipo_Obra_Edificacion_Demolicion_Parcial() As Boolean
        Get
            Return bTipo_Obra_Edificacion_Demolicion_Parcial
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Obra_Edificacion_Demolicion_Parcial = Value
        End Set
    End Property

    Public Property Tipo_Obra_Edificacion_Cambio_Uso() As Boolean
        Get
            Return bTipo_Obra_Edificacion_Cambio_Uso
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Obra_Edificacion_Cambio_Uso = Value
        End Set
    End Property

    Public Property Tipo_Obra_Existen_Superficies_Sin_Revision_Normativa() As Boolean
        Get
            Return bTipo_Obra_Existen_Superficies_Sin_Revision_Normativa
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Obra_Existen_Superficies_Sin_Revision_Normativa = Value
        End Set
    End Property

    ''' <summary>
    ''' True or False informando de si la obra contiene o no elementos singulares.
    ''' </summary>
    Public Property Tipo_Obra_ElementosSingulares() As Boolean
        Get
            Return bTipo_Obra_ElementosSingulares
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Obra_ElementosSingulares = Value
        End Set
    End Property

    ''' <summary>
    ''' A count of 0 or below turns off both the per-house division and the extra-house term, even
    ''' when use 11 has surface.
    ''' </summary>
    Public Property Tipo_Obra_NumeroDeViviendasUnifamiliares() As Integer
        Get
            Return NumeroViviendasUnifamiliares
        End Get
        Set(ByVal value As Integer)
            NumeroViviendasUnifamiliares = value
        End Set
    End Property


    ''' <summary>
    ''' Identificador del documento de titulo
    ''' </summary>
    Public Property Identificador_Documento() As Integer
        Get
            Return id_tipo_documento_titulo
        End Get
        Set(ByVal Value As Integer)
            id_tipo_documento_titulo = Value
            ' Setting the id reloads the document's table values, including the unscaled Cd. With
            ' -1, ConsultarPropiedadesDocumento does nothing and the previous document's values
            ' stay.
            ConsultarPropiedadesDocumento()
        End Set
    End Property

    ' Tipos_Documentos_Titulos

    Public Property Tipo_Documento_Nuevo_Documento() As Boolean
        Get
            Return bTipo_Documento_Nuevo_Documento
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Documento_Nuevo_Documento = Value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado = Value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion = Value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales = Value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_No_Sustanciales() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_No_Sustanciales
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_No_Sustanciales = Value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado_No_Afectan_Edificacion() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado_No_Afectan_Edificacion
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado_No_Afectan_Edificacion = Value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado_Doc_Adicional() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado_Doc_Adicional
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado_Doc_Adicional = Value
        End Set
    End Property

    Public Property Tipo_Documento_Existe_Documentacion_Previamente_Visada() As Boolean

        Get
            Return bTipo_Documento_Existe_Documentacion_Previamente_Visada
        End Get
        Set(ByVal Value As Boolean)
            bTipo_Documento_Existe_Documentacion_Previamente_Visada = Value
        End Set
    End Property

    ''' <summary>
    ''' True (el titulo no se calcula en función de las superficies de las plantas y en su lugar se da un valor fijo)
    ''' False (el titulo se calcula en función de las superficies de las plantas)
    ''' </summary>
    Public ReadOnly Property Tipo_Documento_Es_Complejidad_Fija() As Boolean
        Get
            Return cTipo_Documento_EsComplejidad_Fija
        End Get
    End Property

    ''' <summary>
    ''' Complejidad fija que se aplica al titulo cuando no se calcula en función de las superficies de las plantas
    ''' </summary>
    Public ReadOnly Property Tipo_Documento_Complejidad_Fija() As Double
        Get
            Return cTipo_Documento_EsComplejidad_Fija_Complejidad
        End Get
    End Property

    ''' <summary>
    ''' Hay titulos que no permiten indicar superficies o son documentos que por su propia naturaleza 
    ''' permiten indicar superficies pero en un determinado que no se desea consignar superficies los programas de gestión
    ''' TortafenGestión y FastTitulos deberan mirar si se deben habilitar las superficies no: True o False
    ''' </summary>
    Public ReadOnly Property Tipo_Documento_Requiere_Superficies() As Boolean
        Get
            Dim bResultado As Boolean = False
            ' True only for building work whose document type requires surfaces and that is not
            ' the facade-only partial reform case. Each read re-evaluates the partial reforms
            ' entered so far.
            If Tipo_Obra_Edificacion Then
                'Si el tipo de obra no tiene solo fachada y cubierta revisado
                If (ComplejidadSoloFachadaYCubierta() = 0 And Me.cTipo_Documento_Requiere_Superficies) Then
                    bResultado = True
                End If
            End If
            Return bResultado
        End Get
    End Property

    ''' <summary>
    ''' Unicamente en caso de cumplirse ciertas condiciones relacionadas con el estado del documentos 
    '''(Documento Nuevo, Modificado o Visado previamente)
    ''' es posible que se pueda visar solo una obra menor que dependiendo de las superficies del documento
    ''' determinaran si se permite o no
    ''' </summary>
    Public ReadOnly Property Tipo_Documento_Permite_Documentacion_Parcial() As Boolean
        Get
            Return cTipo_Documento_Permite_Documentacion_Parcial
        End Get
    End Property

    ''' <summary>
    ''' Dependiendo de la naturaleza del documento de título es posible que sea obligatorio indicar un tipo de obra o no
    ''' Con el siguiente atributo se indica si el documento permite un cambio de uso
    ''' En caso de que el documento lo permita será necesario que tanto en las superficies como en el tipo de obra
    ''' los programas de gestión muestren la opción de indicar cambio de uso
    ''' </summary>
    Public ReadOnly Property Tipo_Documento_Permite_Cambio_Uso() As Boolean
        Get
            Return cTipo_Documento_Permite_Cambio_Uso
        End Get
    End Property

    ''' <summary>
    ''' Hay titulos que no tienen que ocultar el tipo de obra (generalmente estudios) de los programas de gestión
    ''' </summary>
    Public ReadOnly Property Tipo_Documento_Ocultar_Tipo_Obra() As Boolean
        Get
            Return cTipo_Documento_Ocultar_Tipo_Obra
        End Get
    End Property

    ' Coeficiente Cd 
    Public ReadOnly Property Tipo_Documento_Coeficiente_Documento_Cd() As Double
        Get
            Return cTipo_Documento_Cd
        End Get
    End Property

    ' Coeficiente Cp 
    Public ReadOnly Property Tipo_Documento_Coeficiente_Documento_Cp() As Double
        Get
            Return cTipo_Documento_Cp
        End Get
    End Property

    ' Complejidad
    Public ReadOnly Property Complejidad() As Double
        Get
            Return cComplejidadTotal
        End Get
    End Property

    ' Precio
    Public ReadOnly Property Precio() As Double
        Get
            Return cPrecioTotal
        End Get
    End Property

    ' Tabla Complejidad_Supervision_Uso
    Public ReadOnly Property dTableCalculoSuperficiesUsos() As DataTable
        Get
            ' This is the live table. After a calculation its Cu columns hold Co-weighted values,
            ' not the raw Cu.
            Return dSetCalculos.Tables("Complejidad_Supervision_Uso")
        End Get
    End Property

    ''' <summary>
    ''' Tablas de datos para realizar los cálculos
    ''' </summary>
    Public Property dSetDatosCalculo() As DataSet
        Get
            Return dSetDatosACalcular
        End Get
        Set(ByVal Value As DataSet)
            ' Replacing the DataSet drops the tables created by the constructor.
            ' InicializarDataSetDatosACalcular shows what must be present.
            dSetDatosACalcular = Value
        End Set
    End Property

    ''' <summary>
    ''' Retorna una tabla que contiene los tipos de elementos singulares. Estos son: Muros, Arco, Pilar, etc
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposElementosSingulares() As DataTable
        Get
            Dim dataV As New DataView()
            Dim dataT As New DataTable
            ' Distinct projection of id and name, so repeated rows collapse. When the type table
            ' is absent, an empty table without columns is returned. The other dTableTipos
            ' properties work the same way.
            If Not dSetTipos.Tables("TIPOS_Elementos_Singulares") Is Nothing Then
                dataV.Table = dSetTipos.Tables("TIPOS_Elementos_Singulares")
                dataT = dataV.ToTable(True, New String() {"Id_Elemento_Singular", "Nombre"})
            End If
            Return dataT
        End Get
    End Property

    ''' <summary>
    ''' Retorna una tabla que contiene los tipos de reformas parciales. Estos son: Reforma de fachadas por ejemplo
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposReformas_Parciales() As DataTable
        Get
            Dim dataV As New DataView()
            Dim dataT As New DataTable
            If Not dSetTipos.Tables("TIPOS_Reformas_Parciales") Is Nothing Then
                dataV.Table = dSetTipos.Tables("TIPOS_Reformas_Parciales")
                dataV.Sort = "orden ASC" 'Nos interesa que el value que necesitemos en el combo coincida con el orden en que aparece en las tablas para no obtener un valor por la posición en la tabla
                dataT = dataV.ToTable(True, New String() {"Id_Reforma_Parcial", "Nombre"})
            End If
            Return dataT
        End Get
    End Property

    ''' <summary>
    ''' Retorna una tabla que contiene los tipos de instalaciones que existen en una reforma parcial. Estos son: 
    ''' Electricidad y electrónica por ejemplo.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposReformas_Parciales_Instalaciones() As DataTable
        Get
            Dim dataV As New DataView()
            Dim dataT As New DataTable
            If Not dSetTipos.Tables("TIPOS_Reformas_Parciales_Instalaciones") Is Nothing Then
                dataV.Table = dSetTipos.Tables("TIPOS_Reformas_Parciales_Instalaciones")
                dataT = dataV.ToTable(True, New String() {"Id_Reforma_Parcial_Instalacion", "Nombre"})
            End If
            Return dataT
        End Get
    End Property

    ''' <summary>
    ''' Retorna una tabla que contiene los tipos de usos que se utilizan en obras de edificación y en obras de
    ''' urbanización. Estos son: Biblioteca, Edificios en general, Jardinería, etc.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposUsos_Supervision_Tecnica() As DataTable
        Get
            Dim dataV As New DataView()
            Dim dataT As New DataTable
            If Not dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica") Is Nothing Then
                dataV.Table = dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica")
                dataT = dataV.ToTable(True, New String() {"Id_Uso", "Nombre"})
            End If
            Return dataT
        End Get
    End Property


    ''' <summary>
    ''' Retorna una tabla que contiene los tipos de plantas a considerar (producto de la baremación)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposPlantas_Supervision_Tecnica() As DataTable
        Get
            Dim dataV As New DataView()
            Dim dataT As New DataTable
            If Not dSetTipos.Tables("TIPOS_Baremacion_Plantas") Is Nothing Then
                dataV.Table = dSetTipos.Tables("TIPOS_Baremacion_Plantas")
                dataT = dataV.ToTable(True, New String() {"Id_Tipo_Planta", "Nombre"})
            End If
            Return dataT
        End Get
    End Property

    Public ReadOnly Property dTableTiposDocumentacion_Parcial() As DataTable
        Get
            Dim dataV As New DataView()
            Dim dataT As New DataTable
            If Not dSetTipos.Tables("Tipos_Documentacion_Parcial") Is Nothing Then
                dataV.Table = dSetTipos.Tables("Tipos_Documentacion_Parcial")
                dataT = dataV.ToTable(True, New String() {"Id_Documentacion_Parcial", "Nombre"})
            End If
            Return dataT
        End Get
    End Property


    Public ReadOnly Property TextoDebugCalculo() As String
        Get
            ' Rebuilt on every read from the current fields, so it reflects the last calculation
            ' and the already scaled Cd.
            RecopilaDebugCalculo()
            Return sTextoDebug
        End Get
    End Property

#End Region


#Region "Métodos públicos"


    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    ''' <param name="id_idioma">Idioma del que consultar los tipos</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal id_Documento As Integer, ByVal id_idioma As Idioma)
        ' Order matters. The types must load before the document id is set, because setting it
        ' reads them, and before the coefficients are read. Errors are logged once: a
        ' LogSavedException from below is rethrown as is, and anything else is logged and replaced
        ' by one. Every method here follows the same pattern.
        Try

            'Cargamos todos los tipos necesarios para hacer los cálculos
            CargaDataSetTipos(id_idioma)

            'Cargamos los datos del documento de titulo a calcular
            Identificador_Documento = id_Documento

            'Consultamos los coeficientes del cálculo que necesitamos para calcular el precio y la complejidad
            ConsultarCoeficientes()

            'Inicializamos dSetDatosACalcular
            InicializarDataSetDatosACalcular()

            'Inicializamos dSetCalculos
            InicializarDataSetCalculos()

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Inicialización del dataset de tipos. Contendrá las tablas de tipos necesarias
    ''' </summary>
    ''' <param name="id_idioma">Idioma del que consultar los tipos</param>
    ''' <remarks></remarks>
    Private Sub CargaDataSetTipos(ByVal id_idioma As Idioma)
        ' A third argument of True means no fecha_final filter. A fourth argument of True joins
        ' the _idiomas table for Nombre in the given language. Tables loaded without the join have
        ' no Nombre column, which is why the dTableTipos properties only project joined tables.
        Try

            'Creamos el dataset de tipos
            dSetTipos = New DataSet()

            'Inicializamos el dataset de tipos  que utilizaremos para visualizar los contenidos de las tablas de tipos
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Documentos_Titulos", True, True, New String() {"id_tipo_documento_titulo"}, id_idioma, False)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Documentos_Titulos_Complejidad_Valores", True, False, Nothing, id_idioma, False)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Documentacion_Parcial", False, True, New String() {"Id_Documentacion_Parcial"}, id_idioma, False)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Reformas_Parciales", False, True, New String() {"Id_Reforma_Parcial"}, id_idioma, False)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Reformas_Parciales_Instalaciones", False, True, New String() {"Id_Reforma_Parcial_Instalacion"}, id_idioma, False)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Elementos_Singulares", False, True, New String() {"Id_Elemento_Singular"}, id_idioma, False)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Usos_Supervision_Tecnica", False, True, New String() {"Id_Uso"}, id_idioma, False)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Usos_Supervision_Tecnica_Intervalos", True, False, Nothing, id_idioma, False)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Baremacion_Plantas", False, True, New String() {"Id_Tipo_Planta"}, id_idioma, False)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Coeficientes_Calculo_Complejidad", True, False, Nothing, id_idioma, False)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores", True, False, Nothing, id_idioma, False)



        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' A table already present in DataSetTipos is left untouched, so the first load wins. When
    ''' conidiomas is True, camposjoinidiomas must list at least one column, otherwise the ON clause
    ''' comes out empty.
    ''' </summary>
    Public Sub GetTableTiposDocumentosTitulos(ByRef DataSetTipos As DataSet, _
                                              ByVal TablaTipos As String, _
                                              ByVal sinfechafin As Boolean, _
                                              ByVal conidiomas As Boolean, _
                                              ByVal camposjoinidiomas() As String, _
                                              ByVal id_idioma As Integer, _
                                              ByVal conCampoVersion As Boolean)
        Try
            Dim dsTable As New DataSet
            Dim dataCommand As System.Data.IDbCommand = Me.GetQueryGenericaTiposVigentes(TablaTipos, sinfechafin, conidiomas, _
                                                                                         camposjoinidiomas, id_idioma, _
                                                                                         conCampoVersion)
            Database.Item(Me.DBPROVIDER_KEY).GetDataSetFromQuery(dataCommand, dsTable, TablaTipos)
            If Not dsTable Is Nothing Then
                If Not (DataSetTipos.Tables.Contains(TablaTipos)) Then
                    DataSetTipos.Tables.Add(dsTable.Tables(0).Copy)
                End If
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Function GetQueryGenericaTiposVigentes(ByVal tabla As String, _
                                                ByVal sinfechafin As Boolean, _
                                                ByVal conidiomas As Boolean, _
                                                ByVal camposjoinidiomas() As String, _
                                                ByVal id_idioma As Integer) As System.Data.IDbCommand

        Try
            Dim tablelem As String = tabla
            Dim tableIdioms As String = tabla & "_idiomas"
            Dim sbGetQUery As New StringBuilder

            'SELECT
            If conidiomas Then
                sbGetQUery.Append("Select " & tablelem & ".*," & tableIdioms & ".nombre ")
            Else
                sbGetQUery.Append("Select " & tablelem & ".* ")
            End If

            'FROM
            sbGetQUery.Append(" FROM ")
            sbGetQUery.Append(tablelem)
            If conidiomas Then
                sbGetQUery.Append(" INNER JOIN ")
                sbGetQUery.Append(tableIdioms)
                sbGetQUery.Append(" ON ")
                Dim ijoinidiomas As String = ""
                Dim scampojoinidiomas As String = ""
                For Each scampojoinidiomas In camposjoinidiomas
                    If ijoinidiomas = "" Then
                        ijoinidiomas = ijoinidiomas & tablelem & "." & scampojoinidiomas & "=" & tableIdioms & "." & scampojoinidiomas
                    Else
                        ijoinidiomas = ijoinidiomas & " AND " & tablelem & "." & scampojoinidiomas & "=" & tableIdioms & "." & scampojoinidiomas
                    End If
                Next
                sbGetQUery.Append(ijoinidiomas)

                'WHERE idioms
                sbGetQUery.Append(" WHERE ")
                sbGetQUery.Append(tableIdioms & ".id_idioma=" & id_idioma)
            End If
            'fecha final
            If Not sinfechafin Then
                If Not sbGetQUery.ToString.Contains("WHERE") Then
                    sbGetQUery.Append(" WHERE ")
                Else
                    sbGetQUery.Append(" AND ")
                End If
                sbGetQUery.Append(tablelem & ".fecha_final IS NULL")
            End If

            Return Database.Item(Me.DBPROVIDER_KEY).NewCommand(sbGetQUery.ToString)

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Example for table T joined on id, language 1 and sinfechafin False: "Select
    ''' T.*,T_idiomas.nombre  FROM T INNER JOIN T_idiomas ON T.id=T_idiomas.id WHERE
    ''' T_idiomas.id_idioma=1 AND T.fecha_final IS NULL". The language table is always the table
    ''' name plus _idiomas and must carry nombre and every join column.
    ''' </summary>
    Private Function GetQueryGenericaTiposVigentes(ByVal tabla As String, _
                                                   ByVal sinfechafin As Boolean, _
                                                   ByVal conidiomas As Boolean, _
                                                   ByVal camposjoinidiomas() As String, _
                                                   ByVal id_idioma As Integer, _
                                                   ByVal conCampoVersion As Boolean) As System.Data.IDbCommand

        Try
            Dim tablelem As String = tabla
            Dim tableIdioms As String = tabla & "_idiomas"
            Dim sbGetQUery As New StringBuilder

            'SELECT
            If conidiomas Then
                sbGetQUery.Append("Select " & tablelem & ".*," & tableIdioms & ".nombre ")
            Else
                sbGetQUery.Append("Select " & tablelem & ".* ")
            End If

            'FROM
            sbGetQUery.Append(" FROM ")
            sbGetQUery.Append(tablelem)
            If conidiomas Then
                sbGetQUery.Append(" INNER JOIN ")
                sbGetQUery.Append(tableIdioms)
                sbGetQUery.Append(" ON ")
                Dim ijoinidiomas As String = ""
                Dim scampojoinidiomas As String = ""
                For Each scampojoinidiomas In camposjoinidiomas
                    If ijoinidiomas = "" Then
                        ijoinidiomas = ijoinidiomas & tablelem & "." & scampojoinidiomas & "=" & tableIdioms & "." & scampojoinidiomas
                    Else
                        ijoinidiomas = ijoinidiomas & " AND " & tablelem & "." & scampojoinidiomas & "=" & tableIdioms & "." & scampojoinidiomas
                    End If
                Next
                sbGetQUery.Append(ijoinidiomas)

                'WHERE idioms
                sbGetQUery.Append(" WHERE ")
                sbGetQUery.Append(tableIdioms & ".id_idioma=" & id_idioma)
            End If
            'fecha final
            If Not sinfechafin Then
                ' Searching the text built so far decides whether this filter opens the WHERE
                ' clause or extends it with AND.
                If Not sbGetQUery.ToString.Contains("WHERE") Then
                    sbGetQUery.Append(" WHERE ")
                Else
                    sbGetQUery.Append(" AND ")
                End If
                sbGetQUery.Append(tablelem & ".fecha_final IS NULL")
            End If

            'id_version
            If conCampoVersion Then
                If Not sbGetQUery.ToString.Contains("WHERE") Then
                    sbGetQUery.Append(" WHERE ")
                Else
                    sbGetQUery.Append(" AND ")
                End If
                sbGetQUery.Append(tablelem & ".id_version =" & ID_VERSION_TIPOS)
            End If

            Return Database.Item(Me.DBPROVIDER_KEY).NewCommand(sbGetQUery.ToString)

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Hace las consultas a los tipos necesarias para controlar los visiblidades de la ventana de tipos etc...
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ConsultarPropiedadesDocumento()
        Try
            ' -1 is the unset id. Values from an earlier document are kept.
            If Not id_tipo_documento_titulo = -1 Then
                Dim oHashParamEstado As New Hashtable()
                oHashParamEstado.Add("id_tipo_documento_titulo", id_tipo_documento_titulo)

                Try
                    ' Any failure while reading this table moves to the catch, which rereads all
                    ' nine values from Tipos_Documentos_Titulos, including the ones already read.
                    ' A failure here means a missing table, or a null value that cannot convert to
                    ' Boolean or a number. A missing or duplicated row is not a failure: the
                    ' values just become False or 0. DataSet table lookup ignores case when only
                    ' one table matches, so the Tipos_ and TIPOS_ spellings reach the same table.
                    cTipo_Documento_EsComplejidad_Fija = GetValorTipo("Dificultad_fija", "Tipos_Documentos_Titulos_Complejidad_Valores", oHashParamEstado)
                    cTipo_Documento_EsComplejidad_Fija_Complejidad = GetValorTipo("Dificultad", "TIPOS_Documentos_Titulos_Complejidad_Valores", oHashParamEstado)
                    cTipo_Documento_Requiere_Superficies = GetValorTipo("Requiere_Superficies", "TIPOS_Documentos_Titulos_Complejidad_Valores", oHashParamEstado)
                    cTipo_Documento_Permite_Documentacion_Parcial = GetValorTipo("Permite_Documentacion_Previa_Visada", "TIPOS_Documentos_Titulos_Complejidad_Valores", oHashParamEstado)
                    cTipo_Documento_Permite_Cambio_Uso = GetValorTipo("Permite_Cambio_Uso", "TIPOS_Documentos_Titulos_Complejidad_Valores", oHashParamEstado)
                    cTipo_Documento_Ocultar_Tipo_Obra = GetValorTipo("Ocultar_Tipo_Obra", "TIPOS_Documentos_Titulos_Complejidad_Valores", oHashParamEstado)
                    cTipo_Documento_Cd = GetValorTipo("Proporcion_PE", "TIPOS_Documentos_Titulos_Complejidad_Valores", oHashParamEstado)
                    cTipo_Documento_Cp = GetValorTipo("Coeficiente_precio", "TIPOS_Documentos_Titulos_Complejidad_Valores", oHashParamEstado)
                    cTipo_Documento_Id_Multiplicador_Precio = GetValorTipo("Id_Multiplicador_Complejidad", "TIPOS_Documentos_Titulos_Complejidad_Valores", oHashParamEstado)

                Catch
                    cTipo_Documento_EsComplejidad_Fija = GetValorTipo("Dificultad_fija", "Tipos_Documentos_Titulos", oHashParamEstado)
                    cTipo_Documento_EsComplejidad_Fija_Complejidad = GetValorTipo("Dificultad", "Tipos_Documentos_Titulos", oHashParamEstado)
                    cTipo_Documento_Requiere_Superficies = GetValorTipo("Requiere_Superficies", "Tipos_Documentos_Titulos", oHashParamEstado)
                    cTipo_Documento_Permite_Documentacion_Parcial = GetValorTipo("Permite_Documentacion_Previa_Visada", "Tipos_Documentos_Titulos", oHashParamEstado)
                    cTipo_Documento_Permite_Cambio_Uso = GetValorTipo("Permite_Cambio_Uso", "Tipos_Documentos_Titulos", oHashParamEstado)
                    cTipo_Documento_Ocultar_Tipo_Obra = GetValorTipo("Ocultar_Tipo_Obra", "Tipos_Documentos_Titulos", oHashParamEstado)
                    cTipo_Documento_Cd = GetValorTipo("Proporcion_PE", "Tipos_Documentos_Titulos", oHashParamEstado)
                    cTipo_Documento_Cp = GetValorTipo("Coeficiente_precio", "Tipos_Documentos_Titulos", oHashParamEstado)
                    cTipo_Documento_Id_Multiplicador_Precio = GetValorTipo("Id_Multiplicador_Complejidad", "Tipos_Documentos_Titulos", oHashParamEstado)
                End Try

            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Consultar los coeficientes de los cálculos de la tabla de Tipos dataset dSetTipos
    ''' </summary>
    Private Sub ConsultarCoeficientes()
        ' Hash para los parámetros de los métodos GetValorTipo
        Try
            Dim oHashParam As New Hashtable()
            ' Every coefficient comes from the single row with id_coeficiente 1. If that row is
            ' absent, every coefficient is 0. A null column makes the conversion throw, which ends
            ' in LogSavedException.
            oHashParam.Add("id_coeficiente", 1)
            coef_Multiplicador_Plantas_Repetidas = GetValorTipo("Multiplicador_Plantas_Repetidas", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Obra_Nueva = GetValorTipo("Porcentaje_Obra_Nueva", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Reforma_Completa = GetValorTipo("Porcentaje_Reforma_Completa", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Reforma_Parcial = GetValorTipo("Porcentaje_Reforma_Parcial", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Obra_Nueva_Y_Reforma = GetValorTipo("Porcentaje_Obra_Nueva_Y_Reforma", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Obra_Nueva_Y_Demolicion = GetValorTipo("Porcentaje_Obra_Nueva_Y_Demolicion", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Extra_Reforma_Parcial_Sin_Cambio_Uso = GetValorTipo("Porcentaje_Extra_Reforma_Parcial_Sin_Cambio_Uso", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Extra_Reforma_Parcial_Con_Cambio_Uso = GetValorTipo("Porcentaje_Extra_Reforma_Parcial_Con_Cambio_Uso", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Reduccion_Modificado_Sustancial_Y_Nuevo = GetValorTipo("Porcentaje_Reduccion_Modificado_Sustancial_Y_Nuevo", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Reduccion_Modificado_Sustancial = GetValorTipo("Porcentaje_Reduccion_Modificado_Sustancial", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Estructura = GetValorTipo("Porcentaje_Estructura", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Estructura_Demolicion_Parcial = GetValorTipo("Porcentaje_Estructura_Demolicion_Parcial", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Estructura_Cambio_Uso = GetValorTipo("Porcentaje_Estructura_Cambio_Uso", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Valor_Minimo_Cu_A = GetValorTipo("Valor_Minimo_Cu_A", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Aplicacion_Otros_Elementos_Singulares = GetValorTipo("Porcentaje_Aplicacion_Otros_Elementos_Singulares", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Descuento_Factor_Estructura_A_Partir_Del_Maximo = GetValorTipo("Porcentaje_Descuento_Factor_Estructura_A_Partir_Del_Maximo", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
            coef_Porcentaje_Complejidad_Viviendas_Unifamiliares_Adicionales = GetValorTipo("Porcentaje_Complejidad_Viviendas_Unifamiliares_Adicionales", "Tipos_Coeficientes_Calculo_Complejidad", oHashParam)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Inicializamos los parámetros de cálculo que almacenan el Cd, Cp, Complejidad y Precio del titulo
    ''' </summary>
    Public Sub Reinicia_Parametros_Calculo()
        Try
            cComplejidadTotal = 0
            cPrecioTotal = 0
            cCo_Nueva_Planta = 0
            cCo_Reforma = 0
            cCe_Nueva_Planta = 0
            cCe_Reforma = 0
            cCoeficiente_Demolicion_Parcial = 0
            cComplejidadDocumentacionYaVisada = 0
            cComplejidadElementosSingulares = 0
            ConsultarPropiedadesDocumento()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Función que calcula la complejidad de un documento a partir de su estado y de sus 
    ''' superficies.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Calcula_Complejidad_Documento()

        ' A document that is not building work passes the first two checks but skips the block
        ' below. Its complexity is then whatever Reinicia_Parametros_Calculo left (0) plus the
        ' singular-element term.
        Try

            Dim bCalculoSigueActivo As Object = True

            'Calculamos para obtener Cd
            Calcula_Cd()

            'Calculamos la totalidad  suma de las complejidades de cada uso con la seguridadad activa(bExisteErrorSeguridad=False)
            If cTipo_Documento_EsComplejidad_Fija Then
                ' Fixed complexity counts only for new documents; any other state is charged 0.
                ' Either way, the facade, surface and singular-element steps are all skipped.
                If Me.bTipo_Documento_Nuevo_Documento Then
                    cComplejidadTotal = cTipo_Documento_EsComplejidad_Fija_Complejidad
                Else
                    cComplejidadTotal = 0
                End If
                bCalculoSigueActivo = False
            End If

            If bCalculoSigueActivo Then
                'Si se cumplen requisitos para indicar solo fachada y cubierta
                'en la edificación entonces Ce=SumatorioDeComplejidadesLasDosMismas* Cd
                Dim ComplejidadSoloFachadaCubierta As Double = ComplejidadSoloFachadaYCubierta()

                ' A positive value means every listed partial reform has a fixed difficulty. That
                ' sum times Cd replaces the surface path. On this route, the deduction for earlier
                ' endorsed documentation and the single-family term are not applied.
                If ComplejidadSoloFachadaCubierta > 0 Then
                    cComplejidadTotal = ComplejidadSoloFachadaCubierta * Me.cTipo_Documento_Cd
                    bCalculoSigueActivo = False
                End If

                'En caso de existir en la obra Elementos Singulares hay que sumarle la complejidad 
                'de los elementos singulares a la complejidad Ce
                If Not bCalculoSigueActivo AndAlso Me.bTipo_Obra_ElementosSingulares Then
                    ' The singular-element complexity is compared against the total already scaled
                    ' by Cd, and is then scaled by Cd itself before being added.
                    cComplejidadTotal = cComplejidadTotal + Calcula_Complejidad_Elementos_Singulares(cComplejidadTotal) * Me.cTipo_Documento_Cd
                End If

            End If

            If bCalculoSigueActivo Then


                'Cálculos
                If bTipo_Obra_Edificacion Then
                    'Si el tipo de obra está marcado como edificación (En el fichero de Visual Basic.Net 
                    'tidoc_000326.vb en la funcipón DoCargaTiposEnComboTiposDocumentosTitulo() se da valor a
                    'Form_ModificaEstadoYTipoDeObra.bTipoDeObraEsEdificacion=True, entonces se mostraran en obras de
                    'Edificación etc..) y tendremos que realizar los cálculos oportunos, en caso de no ser edificación
                    'no se realizaran estos cálculos y se cogeran los coeficientes ahí indicador de la tabla del documento 
                    'de titulos
                    Calcula_Co()
                    ' Calcula_Cu rebuilds Complejidad_Supervision_Uso from the input surfaces.
                    ' Calcula_Co and Calcula_Ce must have set their fields before the row loop
                    ' below uses them.
                    Calcula_Cu()
                    Calcula_Ce()

                    'Realizamos los cálculos de las filas del datatable dSetCalculos de tabla Complejidad_Supervision_Uso
                    'para obtener la Ce y Cu de cada uso
                    If Not dSetDatosCalculo Is Nothing Then

                        'Ce para cada uso de la tabla Complejidad_Supervision_Uso 
                        Dim dataRow As System.Data.DataRow

                        For Each dataRow In dSetCalculos.Tables("Complejidad_Supervision_Uso").Rows
                            'Si hay superficie nueva planta calculamos la complejidad de la superficie de
                            'nueva planta para cada uso
                            If dataRow.Item("Cu_Nueva_Planta") > 0 Then
                                dataRow.Item("Ce_Nueva_Planta") = (cCe_Nueva_Planta * cCo_Nueva_Planta + Me.cCoeficiente_Demolicion_Parcial) * dataRow.Item("Cu_Nueva_Planta")
                            End If
                            'Si hay superficie de reforma calculamos la complejidad de la suerficie de reforma
                            'para cada uso
                            If dataRow.Item("Cu_Reforma") > 0 Then
                                ' With no partial demolition this reduces to cCe_Reforma *
                                ' cCo_Reforma * (Cu_Nueva_Planta_mas_Reforma - Cu_Nueva_Planta),
                                ' so the reform share is the Cu the reform surface adds on top of
                                ' the new-build Cu. Example: combined Cu 3 and new-build Cu 2,
                                ' with Ce and Co at 1, give 1. The gate above only uses the raw
                                ' Cu_Reforma to decide whether the use has any reform surface.
                                dataRow.Item("Ce_Reforma") = (cCe_Reforma * cCo_Reforma + Me.cCoeficiente_Demolicion_Parcial) * dataRow.Item("Cu_Nueva_Planta_mas_Reforma") - ((cCe_Reforma + Me.cCoeficiente_Demolicion_Parcial) * dataRow.Item("Cu_Nueva_Planta") * cCo_Reforma)
                            End If

                            'Calculamos Cu_Reforma
                            dataRow.Item("Cu_Reforma") = cCo_Reforma * (dataRow.Item("Cu_Nueva_Planta_mas_Reforma") - dataRow.Item("Cu_Nueva_Planta"))

                            'Calculamos Cu_Nueva_Planta
                            dataRow.Item("Cu_Nueva_Planta") = cCo_Nueva_Planta * dataRow.Item("Cu_Nueva_Planta")

                            'Calculamos Ce_Total_Uso
                            dataRow.Item("Ce_Total_Uso") = dataRow.Item("Ce_Nueva_Planta") + dataRow.Item("Ce_Reforma")

                            'Calculamos Cu_Total_Uso
                            dataRow.Item("Cu_Total_Uso") = dataRow.Item("Cu_Nueva_Planta") + dataRow.Item("Cu_Reforma")

                            'Calculamos CE= ((SUMATORIO.Cu*ce)+ (SUMTORIO.Cu sin considerar el primer elemento)*0,05)
                        Next

                    End If

                    'Ordenamos los usos por Ce_total_uso desc
                    Dim dtComplejidadesUsosOrdenado As DataView = New DataView()
                    Dim i As Integer = 0
                    Dim Cu_Total As Double = 0
                    Dim Cu_Total_Sin_Primer_Elemento As Double = 0


                    'Ordenamos por Ce_Total_Uso desc
                    dtComplejidadesUsosOrdenado.Table = dSetCalculos.Tables("Complejidad_Supervision_Uso")
                    ' The descending sort puts the use with the highest Ce_Total_Uso at index 0,
                    ' which is the only one the loop below counts without reduction. Tied values
                    ' give the same sums in any order.
                    dtComplejidadesUsosOrdenado.Sort = "Ce_Total_Uso DESC"
                    'Calculamos Cu_Total y Cu_Total_Sin_Primer_Elemento
                    For i = 0 To dtComplejidadesUsosOrdenado.Count - 1
                        ' Cu_Total adds every use's Cu_Total_Uso in full. The second accumulator
                        ' adds Ce_Total_Uso, not Cu: the largest in full and every other use
                        ' scaled by
                        ' coef_Porcentaje_Descuento_Factor_Estructura_A_Partir_Del_Maximo.
                        ' Example: Cu 3 and 1, Ce 4 and 2, coefficient 0.05 give 4 + (4 + 0.1) =
                        ' 8.1. An empty table gives 0.
                        Cu_Total = Cu_Total + dtComplejidadesUsosOrdenado(i).Item("Cu_Total_Uso")
                        If i = 0 Then
                            Cu_Total_Sin_Primer_Elemento = Cu_Total_Sin_Primer_Elemento + dtComplejidadesUsosOrdenado(i).Item("Ce_Total_Uso")
                        Else
                            Cu_Total_Sin_Primer_Elemento = Cu_Total_Sin_Primer_Elemento + coef_Porcentaje_Descuento_Factor_Estructura_A_Partir_Del_Maximo * dtComplejidadesUsosOrdenado(i).Item("Ce_Total_Uso")
                        End If
                    Next

                    Dim ComplejidadEstructuraNuevaDemolicionReformaCambioUso As Double = Cu_Total + Cu_Total_Sin_Primer_Elemento

                    'Calculamos Complejidad
                    cComplejidadTotal = ComplejidadEstructuraNuevaDemolicionReformaCambioUso * Me.cTipo_Documento_Cd

                    ' 3.2 Necesitamos la descripción de ciertas tareas que supongan una baja o nula complejidad 
                    '   en comparación con la edificación como conjunto y que son, por tanto, complementarias y 
                    '   subordinadas a las tareas principales consistentes en la Redacción de proyectos. Por ello, 
                    '   se ha de calcular un amortiguador de la complejidad global que recogemos como coeficiente 
                    '   mediador de la complejidad asociada a o deducción de la complejidad asociada a otras tareas 
                    '   concretas de la edificación
                    'SolamentePodremosAplicarElCoeficienteSiHaHabidoAlgunaModificacionDeTipoDeObra
                    'HayQueCalcularlo_Aplicarlo Solo A Las Modificaciones que afectan a la edificación.
                    'Cte y Cte fueron los compromisarios
                    If cComplejidadTotal > 0 And Me.bTipo_Documento_Existe_Documentacion_Previamente_Visada Then
                        Calcula_Complejidad_DocumentacionYaVisada(cComplejidadTotal)
                        cComplejidadTotal = cComplejidadTotal - Me.cComplejidadDocumentacionYaVisada

                    End If

                End If

                'Finalmente añadimos el 5% por cada vivienda unifamiliar aislada a mayores de la primera en 
                'cualquier tipo de uso
                If EsCasoVariasViviendasUnifamiliares() And NumeroViviendasUnifamiliares > 0 Then
                    ' Runs after the deduction and before singular elements, so only the surface
                    ' complexity is multiplied. Example: complexity 10, 3 houses and coefficient
                    ' 0.05 give 10 + 10 * 2 * 0.05 = 11. A count of 1 adds nothing.
                    cComplejidadTotal = cComplejidadTotal + (((cComplejidadTotal * (NumeroViviendasUnifamiliares - 1)) * coef_Porcentaje_Complejidad_Viviendas_Unifamiliares_Adicionales))
                End If

                'Nos queda sumar la complejidad de los Elementos Singulares a cComplejidadTotal
                'En caso de existir en la obra Elementos Singulares hay que sumarle la complejidad 
                'de los elementos singulares a la complejidad Ce
                If bTipo_Obra_ElementosSingulares Then
                    ' Singular elements are added last, so neither the deduction nor the house
                    ' multiplier touches them.
                    cComplejidadTotal = cComplejidadTotal + Calcula_Complejidad_Elementos_Singulares(cComplejidadTotal) * Me.cTipo_Documento_Cd
                End If

            End If

            'Calculamos el valor del precio
            Dim valorPrecio As Double = 0
            If Not dSetTipos Is Nothing Then
                'Filtramos la tabla tipos para obtener el valor del precio
                Dim dvPrecio As New DataView(dSetTipos.Tables("Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores"))
                ' The id is compared as quoted text, which the filter converts to the column type.
                dvPrecio.RowFilter = "Id_Multiplicador_Complejidad='" & cTipo_Documento_Id_Multiplicador_Precio & "'"

                ' Every row that is valid now is read in turn, so when validity windows overlap,
                ' the last one in table order sets the multiplier. If none is valid, the
                ' multiplier stays 0 and so does the price. This table is loaded without the
                ' fecha_final filter, so validity is decided only here, inclusive at both ends.
                For Each dr As DataRow In dvPrecio.ToTable().Rows
                    If dr("Fecha_Inicial") <= Now() And Now() <= dr("Fecha_Final") Then
                        valorPrecio = dr("Multiplicador_Complejidad")
                    End If
                Next
            End If

            ' Example: complexity 2, multiplier 50 and Cp 1.2 give a price of 120. The price is
            ' computed on every path, including fixed complexity.
            cPrecioTotal = cComplejidadTotal * valorPrecio * cTipo_Documento_Cp

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Dependiendo del tipo de obra calcula Cu para cada fila de la tabla Complejidad_Supervision_Uso
    ''' Cu_Nueva_Planta
    ''' Cu_Reforma
    ''' Cu_Nueva_Planta_mas_Reforma
    ''' 
    ''' Las superficies sin revisión normativa del cálculo de Cu deben generar de forma automática un valor de Cu 
    ''' que debería ser del 0,7 de una superficie del mismo uso pero superiores a 450 m2. 
    ''' Se calculará de forma automática un coeficiente de mayoración por el que se debe multiplicar la superficie construida 
    ''' para calcular la complejidad de la estructura de forma que un tipo de uso de menos de 450 m2 se le aplicaría un 
    ''' multiplicador que consideramos del 10% siempre que el dicho multiplicador se sumáse al doble el valor de Cu de 450 m2 
    ''' del mismo uso dé un valor superior a 0,7
    ''' 
    ''' Cualquier valor de Cu menor de 0,7 se establecerá en el caso de superficies sin revisión normativa a un valor mínimo de Cu
    ''' de 0,7 y no a un valor cercano o próximo a cero. Con lo anterior nunca podremos indicar superficies por debajo de una cota 
    ''' de 450m2 siempre que su Cu supere 0,7
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Calcula_Cu()
        Try
            If Not dSetDatosACalcular Is Nothing Then

                'Cu(Nueva_Planta)=SumatorioCu(todos los usos con nueva planta)
                'Cu(Reforma)=SumatorioCu(todos los usos con reforma)
                'Cu(Nueva_Planta_Mas_Reforma)=SumatorioCu(todos los usos con nueva planta y reforma)
                Dim dtSuperficies As DataTable = dSetDatosACalcular.Tables("Superficies").Copy()
                Dim dr_aux As DataRow
                For Each dr_aux In dtSuperficies.Rows
                    ' Any row with more than one floor is raised by
                    ' coef_Multiplicador_Plantas_Repetidas once, whatever the count. With
                    ' coefficient 0.1, 200 m² becomes 220 for 2 floors and also for 10. Only a
                    ' working copy of the input is changed, so calculating again on the same data
                    ' gives 220 again.
                    If dr_aux.Item("Numero_Plantas") > 1 Then
                        'Multiplicador por numero plantas repetidas
                        dr_aux.Item("Superficie") = dr_aux.Item("Superficie") + dr_aux.Item("Superficie") * Me.coef_Multiplicador_Plantas_Repetidas
                    End If

                    'Inicializador de es_Reforma al tipo de obra, (se quita un poco y se pone a 0 si es Complejo que se pone "AB" y no Reforma, ni demolición)
                    If Not (Me.bTipo_Obra_Edificacion_Reforma_Completa Or Me.bTipo_Obra_Edificacion_Reforma_Parcial) Then dr_aux.Item("Es_Reforma") = 0
                    ' The line above clears Es_Reforma when no reform is selected. This one forces
                    ' it to 1 when neither new build nor change of use is selected, and it runs
                    ' last, so it wins. A row keeps its own flag only when a reform is combined
                    ' with new build or change of use. With no work flag set at all, every row
                    ' ends up as reform.
                    If Not Me.bTipo_Obra_Edificacion_Obra_Nueva And Not Me.bTipo_Obra_Edificacion_Cambio_Uso Then dr_aux.Item("Es_Reforma") = 1

                    'Inicializador de Es_Sup_No_Requiere_Rev_Normativa
                    If Not bTipo_Obra_Existen_Superficies_Sin_Revision_Normativa Then dr_aux.Item("Es_Sup_No_Requiere_Rev_Normativa") = 0
                Next

                Dim dtUsos As DataTable
                ' One row per distinct Id_Uso in the input. Each becomes one row of
                ' Complejidad_Supervision_Uso.
                dtUsos = New DataView(dtSuperficies).ToTable(True, "Id_Uso")

                'Limpiamos la tabla
                dSetCalculos.Tables("Complejidad_Supervision_Uso").Clear()

                For Each dataRow As DataRow In dtUsos.Rows

                    Dim CaluloCuNuevaPlanta As Double = 0
                    Dim CaluloCuNuevaPlantaReforma As Double = 0
                    Dim CalculoCuReforma As Double = 0
                    Dim CalculoCu_Cf As Double = 0


                    'Buscamos los usos de la tabla de superficies en la que no se han marcado como superficie nueva planta
                    'y no se han marcado como reforma (o sea que son obra nueva).
                    For Each valor As Double In From p In dtSuperficies.AsEnumerable() Where p.Item("Es_Sup_No_Requiere_Rev_Normativa") = 0 And p.Item("Es_Reforma") = 0 And p.Item("Id_Uso") = dataRow.Item("Id_Uso") Group By Es_Reforma = p.Item("Es_Reforma"), Es_Sup_No_Requiere_Rev_Normativa = p.Item("Es_Sup_No_Requiere_Rev_Normativa"), uso = p.Item("Id_Uso") Into Superficie = Sum(Convert.ToDouble(p.Item("Superficie"))) Select Superficie
                        CaluloCuNuevaPlanta = valor.ToString
                    Next


                    'Buscamos los usos de la tabla de superficies en la que se ha marcado como reforma
                    For Each valor As Double In From p In dtSuperficies.AsEnumerable() Where p.Item("Es_Sup_No_Requiere_Rev_Normativa") = 0 And p.Item("Es_Reforma") = 1 And p.Item("Id_Uso") = dataRow.Item("Id_Uso") Group By Es_Reforma = p.Item("Es_Reforma"), Es_Sup_No_Requiere_Rev_Normativa = p.Item("Es_Sup_No_Requiere_Rev_Normativa"), uso = p.Item("Id_Uso") Into Superficie = Sum(Convert.ToDouble(p.Item("Superficie"))) Select Superficie
                        CaluloCuNuevaPlantaReforma = valor.ToString
                    Next

                    'Buscamos los usos de la tabla de superficies sin revisión normativa que no se han marcado como reforma
                    For Each valor As Double In From p In dtSuperficies.AsEnumerable() Where p.Item("Es_Sup_No_Requiere_Rev_Normativa") = 1 And p.Item("Es_Reforma") = 0 And p.Item("Id_Uso") = dataRow.Item("Id_Uso") Group By Es_Reforma = p.Item("Es_Reforma"), Es_Sup_No_Requiere_Rev_Normativa = p.Item("Es_Sup_No_Requiere_Rev_Normativa"), uso = p.Item("Id_Uso") Into Superficie = Sum(Convert.ToDouble(p.Item("Superficie"))) Select Superficie
                        CalculoCuReforma = valor.ToString
                    Next

                    'Buscamos los usos de la tabla de superficies sin revisión normativa que se han marcado como reforma

                    For Each valor As Double In From p In dtSuperficies.AsEnumerable() Where p.Item("Es_Sup_No_Requiere_Rev_Normativa") = 1 And p.Item("Es_Reforma") = 1 And p.Item("Id_Uso") = dataRow.Item("Id_Uso") Group By Es_Reforma = p.Item("Es_Reforma"), Es_Sup_No_Requiere_Rev_Normativa = p.Item("Es_Sup_No_Requiere_Rev_Normativa"), uso = p.Item("Id_Uso") Into Superficie = Sum(Convert.ToDouble(p.Item("Superficie"))) Select Superficie
                        CalculoCu_Cf = valor.ToString
                    Next


                    If Me.EsCasoVariasViviendasUnifamiliares() And NumeroViviendasUnifamiliares > 0 Then
                        'Si es el caso de calcular un modificado o nuevo de menos de 1000 m2 con viviendas
                        '   unifamiliares adicionales 
                        CaluloCuNuevaPlanta /= NumeroViviendasUnifamiliares
                        CaluloCuNuevaPlantaReforma /= NumeroViviendasUnifamiliares
                        CalculoCuReforma /= NumeroViviendasUnifamiliares
                        CalculoCu_Cf /= NumeroViviendasUnifamiliares


                    End If

                    'Introducimos los datos correspondientes a un uso en la tabla Complejidad_Supervision_Uso
                    dSetCalculos.Tables("Complejidad_Supervision_Uso").Rows.Add(New Object() {dataRow.Item("Id_Uso"), "",
                    0, CaluloCuNuevaPlanta, CaluloCuNuevaPlantaReforma, 0, CalculoCuReforma, CalculoCu_Cf, 0, 0, 0, 0, 0, 0, 0})

                Next

                'Completamos las demás filas del datatable dSetCalculos de tabla Complejidad_Supervision_Uso calculando los datos
                'de las demás columnas
                'cada uso
                Dim dRowComplejidad As DataRow
                For Each dRowComplejidad In dSetCalculos.Tables("Complejidad_Supervision_Uso").Rows

                    dRowComplejidad("CON_REVISON_NORMATIVA_Superficie_Total") =
                        dRowComplejidad("CON_REVISON_NORMATIVA_Superficie_Nueva_Planta") +
                        dRowComplejidad("CON_REVISON_NORMATIVA_Superficie_Reforma")

                    dRowComplejidad("SIN_REVISON_NORMATIVA_Superficie_Total") =
                   dRowComplejidad("SIN_REVISON_NORMATIVA_Superficie_Nueva_Planta") +
                   dRowComplejidad("SIN_REVISON_NORMATIVA_Superficie_Reforma")

                    dRowComplejidad("Superficie_Nueva_Planta") =
                       dRowComplejidad("CON_REVISON_NORMATIVA_Superficie_Nueva_Planta") +
                        dRowComplejidad("SIN_REVISON_NORMATIVA_Superficie_Nueva_Planta")

                    dRowComplejidad("Superficie_Reforma") =
                       dRowComplejidad("CON_REVISON_NORMATIVA_Superficie_Reforma") +
                        dRowComplejidad("SIN_REVISON_NORMATIVA_Superficie_Reforma")

                    'Limpiamos el contenido de las variables que mas abajo van a recoger los datos CcRev_con_norma_A_nueva,...B,
                    Dim CcRev_con_norma_A_1 As Double = 0
                    Dim CcRev_con_norma_A_2 As Double = 0
                    'Llamamos a los métodos de cálculo del Cu (con revisión normativa) y (sin revisión normativa)

                    CcRev_con_norma_A_1 = Calcula_Cu_Superficie_Uso(dRowComplejidad("Id_Uso"), dRowComplejidad("CON_REVISON_NORMATIVA_Superficie_Nueva_Planta"), False)
                    CcRev_con_norma_A_2 = Calcula_Cu_Superficie_Uso(dRowComplejidad("Id_Uso"), dRowComplejidad("CON_REVISON_NORMATIVA_Superficie_Reforma"), False)


                    'En el caso de no estar definidas superficies que necesiten revisión normativa, ya que todas
                    'son de Cf los dejamos en una Cu mínima de 0,7
                    If CcRev_con_norma_A_1 + CcRev_con_norma_A_2 = 0 Then
                        ' Reached only when no reviewed surface gives a Cu. Once any reviewed
                        ' surface counts, surfaces without review add nothing to Cu_Nueva_Planta
                        ' or Cu_Reforma and only enter Cu_Nueva_Planta_mas_Reforma below. This
                        ' relies on Calcula_Cu_Superficie_Uso returning 0 for a zero surface.
                        dRowComplejidad("Cu_Nueva_Planta") = Calcula_Cu_Superficie_Uso(dRowComplejidad("Id_Uso"), dRowComplejidad("SIN_REVISON_NORMATIVA_Superficie_Nueva_Planta"), True)
                        dRowComplejidad("Cu_Reforma") = Calcula_Cu_Superficie_Uso(dRowComplejidad("Id_Uso"), dRowComplejidad("SIN_REVISON_NORMATIVA_Superficie_Reforma"), True)
                    Else
                        dRowComplejidad("Cu_Nueva_Planta") = CcRev_con_norma_A_1
                        dRowComplejidad("Cu_Reforma") = CcRev_con_norma_A_2
                    End If



                    ' Cu is taken on each summed surface rather than added per part, and the two
                    ' differ. With MsMinimo 100, Factor_Escala 0.5 and Esfuerzo_Minimo 1, Cu(300)
                    ' is 2 and Cu(200) is 1.5, but Cu(500) is 3, not 3.5.
                    dRowComplejidad("Cu_Nueva_Planta_mas_Reforma") =
                            Calcula_Cu_Superficie_Uso(dRowComplejidad("Id_Uso"), dRowComplejidad("CON_REVISON_NORMATIVA_Superficie_Total"), False) + Calcula_Cu_Superficie_Uso(dRowComplejidad("Id_Uso"), dRowComplejidad("SIN_REVISON_NORMATIVA_Superficie_Total"), True)

                Next

            End If

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Dependiendo del tipo de obra calcula Ce 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Calcula_Ce()
        Try
            If Not dSetDatosACalcular Is Nothing Then


                'Ce(Nueva_Planta)=Cu(Nueva_Planta)*0,9*Co(Nueva_Planta)+ (((Cd(Nueva_Planta)*Ce(Nueva_Planta))-Cd(Nueva_Planta))*Co(Nueva_Planta))
                'Ce(Reforma)=Cd(Reforma)*0,1*Co(Reforma)+((Cd(Reforma)-Cd(Nueva_Planta))*Ce(Nueva_Planta))

                'Llamamos a los métodos de cálculo del Ce(Reforma) y Ce(Nueva_Planta)

                If Me.Tipo_Obra_Edificacion_Obra_Nueva Then Me.cCe_Nueva_Planta = Me.coef_Porcentaje_Obra_Nueva

                'Saneamos valores
                If Me.bTipo_Obra_Edificacion_Reforma_Completa Or Me.bTipo_Obra_Edificacion_Reforma_Parcial Then
                    ' Partial reform also takes the complete-reform coefficient for Ce. Its
                    ' partial share enters through Co, which Calcula_Co_Reforma_Parcial provides.
                    Me.cCe_Reforma = Me.coef_Porcentaje_Reforma_Completa

                End If

                'Obtenemos el Ce demolición parcial
                If Me.bTipo_Obra_Edificacion_Demolicion_Parcial Then
                    ' Partial demolition adds a flat term to both Ce formulas in the row loop; it
                    ' is not a multiplier.
                    Me.cCoeficiente_Demolicion_Parcial = coef_Porcentaje_Estructura_Demolicion_Parcial
                End If

                'Obtenemos el Ce cambio de uso
                If Me.bTipo_Obra_Edificacion_Cambio_Uso Then

                    'Rev-19 dado que el único caso que existe de cambio de uso en un documento que no necesite proyecto técnico 
                    '(proyecto de edificación) sino proyecto de reforma es el que corresponde al Informe de Inspección Técnica de 
                    'Edificios (usando las palabras textuales del manual de usuario).
                    'Entonces cuando este documento no tenga ningún tipo de obra diferente del de cambio de usos se deberá habilitar
                    'el campo de cambio de uso para este tipo de documentos y cuando sea una obra de edificación de tipo estructura
                    'se deberá considerar de forma automática el 100% de los parámetros Co y Ce como si no existiera reforma tal y 
                    'como se hace con las obras nuevas ya que no existe reforma.
                    'Como se ve en la planilla de ejemplo del informe de seguimiento 20150404 el ud-031i (cambio de uso) se ha tomado 
                    'Co=1,1 y Ce=Cf 

                    'Los siquientes dos bucles IF solo se disparan cuando el tipo de obra sea solo cambio de uso:
                    If Not Me.Tipo_Obra_Edificacion_Obra_Nueva And Not Me.bTipo_Obra_Edificacion_Reforma_Completa And Not Me.bTipo_Obra_Edificacion_Reforma_Parcial And Not Me.bTipo_Obra_Edificacion_Demolicion_Parcial Then
                        ' Change of use on its own is valued like new build. Ce takes the
                        ' new-build coefficient, Co comes from
                        ' coef_Porcentaje_Estructura_Cambio_Uso in Calcula_Co, and there is no
                        ' reform share.
                        Me.cCe_Nueva_Planta = Me.coef_Porcentaje_Obra_Nueva
                        Me.cCe_Reforma = 0

                    End If


                End If

            End If


        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Dependiendo del tipo de obra calcula Co 
    ''' </summary>
    Private Sub Calcula_Co()
        Try
            If bTipo_Obra_Edificacion Then
                'Si Obra nueva entonces Co(Nueva_Planta)=1
                If Me.bTipo_Obra_Edificacion_Obra_Nueva Then Me.cCo_Nueva_Planta = 1

                'Si Reforma entonces co(Reforma)=1 (UTILIZAR TABLA DE SUPERFICIES)
                If Me.bTipo_Obra_Edificacion_Reforma_Completa Then
                    Me.cCo_Reforma = 1
                ElseIf Me.bTipo_Obra_Edificacion_Reforma_Parcial Then
                    ' Co for a partial reform is a summed percentage, not the fixed 1 used for a
                    ' complete reform.
                    Me.cCo_Reforma = Calcula_Co_Reforma_Parcial()
                End If

                'Obtenemos el Co del cambio de uso
                If Me.bTipo_Obra_Edificacion_Cambio_Uso Then

                    'Los siquientes dos bucles IF solo se disparan cuando el tipo de obra sea solo cambio de uso:
                    If Not Me.Tipo_Obra_Edificacion_Obra_Nueva And Not Me.bTipo_Obra_Edificacion_Reforma_Completa And Not Me.bTipo_Obra_Edificacion_Reforma_Parcial And Not Me.bTipo_Obra_Edificacion_Demolicion_Parcial Then
                        Me.cCo_Reforma = 0
                        Me.cCo_Nueva_Planta = coef_Porcentaje_Estructura_Cambio_Uso

                    End If
                End If
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#Region "Copilada Rev18"
    'Que hacia la Cd, el 1.1 o 1.2 queda así:
    '1.2. Coeficiente ‘Cd’ de dificultad de las modificaciones 
    '       En el caso de que se trate de un documento modificado el coeficiente ‘Cd’ refleja el porcentaje de la relación 
    '       que existe entre la complejidad del Proyecto modificado y la del Proyecto original, (suponiendo ambos proyectos 
    '       supervisados o informados con la misma dificultad técnica)  y en el caso de que el proyecto principal haya sido previamente
    '       informado o visado se debe inferir de forma razonada este porcentaje por parte del técnico valorador (en el caso de que toda
    '       la documentación del proyecto haya sido presentada de forma previa, este coeficiente puede llegar a reflejar una reducción 
    '       abismal de la complejidad del Proyecto modificado que formaría parte de un 0 a un 15% de la complejidad del proyecto original). 
    '       El coeficiente Cd será del 1, es decir el 100% de la complejidad a efectos del precio en el caso de documentos 
    '       nuevos (redacción y asistencia) de aquellos documentos que no requieren ningún cálculo de complejidad en función
    '       de las superficies asociadas a los usos y tipos de planta (como es el caso de los informes y estudios ajenos a redacción 
    '       y asistencia). Por supuesto que la complejidad Ce será exclusivamente la recogida en la tabla de tipos de informes y 
    '       estudios en función de su impacto en obra, finalidad y dificultad. 
    Private Sub Calcula_Cd()
        Try
            'Buscamos el valor del Cd en dSetTipos 

            'Se debe entrar cuando el proyecto no es nuevo, modificado visado, y con modificaciones sustanciales
            Dim cTipo_Documento_Aux As Double
            ' Fixed-complexity documents end with Cd 0. Calcula_Complejidad_Documento takes their
            ' complexity straight from the table and never multiplies it by Cd.
            If Me.cTipo_Documento_EsComplejidad_Fija Then
                cTipo_Documento_Aux = 0
            Else
                cTipo_Documento_Aux = Me.cTipo_Documento_Cd
            End If

            ' A document that is not new keeps a Cd only when it is a substantial modification of
            ' an endorsed document that affects the building. Then it is scaled by
            ' coef_Porcentaje_Reduccion_Modificado_Sustancial. Every other case gets 0. A new
            ' document keeps the full Cd unless the same three flags are set, which apply the
            ' _Y_Nuevo reduction.
            If Me.bTipo_Documento_Nuevo_Documento = False Then

                If Me.bTipo_Documento_Modificaciones_Ya_Visado And Me.bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion And Me.bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales Then
                    cTipo_Documento_Aux = cTipo_Documento_Aux * Me.coef_Porcentaje_Reduccion_Modificado_Sustancial
                Else
                    cTipo_Documento_Aux = 0
                End If
            Else
                'Para documentos nuevos, pero modificados sobre no visado
                If Me.bTipo_Documento_Modificaciones_Ya_Visado And Me.bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion And Me.bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales Then
                    cTipo_Documento_Aux = cTipo_Documento_Aux * Me.coef_Porcentaje_Reduccion_Modificado_Sustancial_Y_Nuevo

                End If
            End If

            ' The table value is overwritten in place. A second call starts from the already
            ' scaled figure, so Reinicia_Parametros_Calculo, which reloads it, must run
            ' before recalculating. Example: a stored 100 on a new document with no modification
            ' becomes 1.
            Me.cTipo_Documento_Cd = cTipo_Documento_Aux / 100

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Each earlier endorsed entry removes its Porcentaje of the given complexity, capped at its
    ''' Maximo, and the results are summed. Example: complexity 40, Porcentaje 25 and Maximo 8 give
    ''' 10, capped to 8. Ids not found exactly once are skipped; repeats count each time.
    ''' </summary>
    Private Sub Calcula_Complejidad_DocumentacionYaVisada(ByVal complejidadTotal As Double)
        'Cte y Cte fueron los compromisarios

        Try
            Dim dComplejidadTotal As Double = 0

            If Not Me.dSetDatosACalcular.Tables("DocumentacionParcialPreviamenteVisada") Is Nothing Then

                Dim DrReformas As DataRow
                For Each DrReformas In dSetDatosACalcular.Tables("DocumentacionParcialPreviamenteVisada").Rows
                    'Para cada reforma parcial repasamos la tabla de tipos que contiene las reformas y obtenemos sus Dificultades fijas o Porcentajes
                    'sin cambio de uso y con cambio de uso
                    If dSetTipos.Tables("Tipos_Documentacion_Parcial").Select("Id_Documentacion_Parcial='" & DrReformas.Item("Id_Documentacion_Parcial") & "'").Count = 1 Then
                        Dim dPorcParaAplicar As Double = 0
                        Dim dComplejidadMaxima As Double = 9999999
                        Dim dComplejidadParaEstaDoc As Double = 0

                        dPorcParaAplicar = dSetTipos.Tables("Tipos_Documentacion_Parcial").Select("Id_Documentacion_Parcial='" & DrReformas.Item("Id_Documentacion_Parcial") & "'")(0).Item("Porcentaje")
                        dComplejidadMaxima = dSetTipos.Tables("Tipos_Documentacion_Parcial").Select("Id_Documentacion_Parcial='" & DrReformas.Item("Id_Documentacion_Parcial") & "'")(0).Item("Maximo")
                        dComplejidadParaEstaDoc = complejidadTotal * dPorcParaAplicar / 100
                        If dComplejidadParaEstaDoc > dComplejidadMaxima Then
                            dComplejidadParaEstaDoc = dComplejidadMaxima

                        End If

                        'Seguimos con la suma
                        dComplejidadTotal = dComplejidadTotal + dComplejidadParaEstaDoc
                    End If

                Next
            End If

            Dim valorAvolcada As Double
            valorAvolcada = dComplejidadTotal
            cComplejidadDocumentacionYaVisada = valorAvolcada

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try


    End Sub

    ''' <summary>
    ''' Realiza el cálculo de Co para reforma parcial
    ''' </summary>
    ''' <returns>Porcentaje Co de reforma parcial</returns>
    ''' <remarks></remarks>
    Private Function Calcula_Co_Reforma_Parcial() As Double
        ' Co for a partial reform is the sum of the listed reforms' percentages, with or without
        ' change of use, plus one extra percentage. Example: reforms of 10 and 15 without change
        ' of use and an extra of 5 give 35. Ids not found exactly once in the types are skipped. A
        ' repeated id counts each time.
        Try
            Dim dComplejidadTotal As Double = 0

            If Not Me.dSetDatosACalcular.Tables("ReformasParciales") Is Nothing Then

                Dim DrReformas As DataRow
                For Each DrReformas In dSetDatosACalcular.Tables("ReformasParciales").Rows
                    'Para cada reforma parcial repasamos la tabla de tipos que contiene las reformas y obtenemos sus Dificultades fijas o Porcentajes
                    'sin cambio de uso y con cambio de uso
                    If DrReformas.Item("Id_Reforma_Parcial") = IDENTIFICADOR_REFORMA_PARCIAL_INSTALACIONES Then
                        ' The installations sum is added again each time this id appears in
                        ' ReformasParciales.
                        dComplejidadTotal += Calcula_Porcentaje_Co_Reforma_Parcial_Instalaciones()
                    Else

                        If dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & DrReformas.Item("Id_Reforma_Parcial") & "'").Count = 1 Then

                            If Me.bTipo_Obra_Edificacion_Cambio_Uso Then
                                dComplejidadTotal = dComplejidadTotal + dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & DrReformas.Item("Id_Reforma_Parcial") & "'")(0).Item("Porcentaje_Con_Cambio_Uso")
                            Else
                                dComplejidadTotal = dComplejidadTotal + dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & DrReformas.Item("Id_Reforma_Parcial") & "'")(0).Item("Porcentaje_Sin_Cambio_Uso")
                            End If
                        End If
                    End If


                Next
            End If

            If Me.Tipo_Obra_Edificacion_Cambio_Uso Then
                dComplejidadTotal = dComplejidadTotal + Me.coef_Porcentaje_Extra_Reforma_Parcial_Con_Cambio_Uso
            Else
                dComplejidadTotal = dComplejidadTotal + Me.coef_Porcentaje_Extra_Reforma_Parcial_Sin_Cambio_Uso
            End If

            Return dComplejidadTotal

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try


    End Function

    ''' <summary>
    ''' Obtiene el porcentaje de coeficiente de obra para una reforma parcial de Instalaciones
    ''' </summary>
    ''' <returns>Porcentaje Co de reforma parcial de Instalaciones</returns>
    ''' <remarks></remarks>
    Private Function Calcula_Porcentaje_Co_Reforma_Parcial_Instalaciones() As Double
        ' Sums the percentage of each listed installation, choosing the column by change of use.
        ' Ids not found exactly once are skipped; repeats count each time. An empty table gives 0.
        Try
            Dim dComplejidadTotal As Double = 0

            If Not Me.dSetDatosACalcular.Tables("ReformasParcialesInstalaciones") Is Nothing Then

                Dim DrReformas As DataRow
                For Each DrReformas In dSetDatosACalcular.Tables("ReformasParcialesInstalaciones").Rows
                    'Para cada reforma parcial repasamos la tabla de tipos que contiene las reformas y obtenemos sus Dificultades fijas o Porcentajes
                    'sin cambio de uso y con cambio de uso
                    If dSetTipos.Tables("TIPOS_Reformas_Parciales_Instalaciones").Select("Id_Reforma_Parcial_Instalacion='" & DrReformas.Item("Id_Reforma_Parcial_Instalacion") & "'").Count = 1 Then
                        If Me.bTipo_Obra_Edificacion_Cambio_Uso Then
                            dComplejidadTotal = dComplejidadTotal + dSetTipos.Tables("TIPOS_Reformas_Parciales_Instalaciones").Select("Id_Reforma_Parcial_Instalacion='" & DrReformas.Item("Id_Reforma_Parcial_Instalacion") & "'")(0).Item("Porcentaje_Con_Cambio_Uso")
                        Else
                            dComplejidadTotal = dComplejidadTotal + dSetTipos.Tables("TIPOS_Reformas_Parciales_Instalaciones").Select("Id_Reforma_Parcial_Instalacion='" & DrReformas.Item("Id_Reforma_Parcial_Instalacion") & "'")(0).Item("Porcentaje_Sin_Cambio_Uso")
                        End If
                    End If
                Next
            End If

            Return dComplejidadTotal

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try


    End Function

    ''' <summary>
    ''' Calcula Cu dependiendo del ID_Uso, y la superficie del uso de la tabla Complejidad_Supervision_Uso
    ''' </summary>
    ''' <param name="id_uso">Identificador del uso</param>
    ''' <param name="superficie">Superficie del uso</param>
    ''' <param name="bNOTieneRevisionNormativa">True=ES SIN REVISIÓN NORMATIVA, FALSE= CON REVISIÓN NORMATIVA</param>
    ''' <returns>Valor del Cu calculado</returns>
    ''' <remarks></remarks>
    Private Function Calcula_Cu_Superficie_Uso(ByVal id_uso As Integer, ByVal superficie As Double, ByVal bNOTieneRevisionNormativa As Boolean) As Double
        'Ver ANEXO1:CÁLCULO DEL COEFICIENTE MARCADO'Cu

        Try
            Dim bResultado As Double = 0
            Dim dMsMinimo As Double = 0
            Dim dMsMaximo As Double = 0
            Dim dSeparacionCuEstructuraMin As Double = 0
            Dim dEsfuerzoMinimoCuEstructura As Double = 0
            Dim dCfCuEstructura As Double = 0

            Dim dSuperficieMinimaCf As Double = 0

            ' A zero surface returns 0 without any lookup. Calcula_Cu relies on this to detect
            ' that no reviewed surface exists.
            If Not superficie = 0 Then
                Dim oDataView As DataView
                oDataView = New DataView(dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica"))
                oDataView.RowFilter = "Id_uso='" & id_uso & "'"

                ' A use that is missing from Tipos_Usos_Supervision_Tecnica, or present in more
                ' than one row, yields Cu 0.
                If oDataView.Count = 1 Then
                    dMsMinimo = oDataView(0).Item("MsMinimo")
                    dMsMaximo = oDataView(0).Item("MsMaximo")
                    dSeparacionCuEstructuraMin = oDataView(0).Item("Factor_Escala")
                    dEsfuerzoMinimoCuEstructura = oDataView(0).Item("Esfuerzo_Minimo")
                    dCfCuEstructura = oDataView(0).Item("Seguridad")

                    ' For a surface without review below MsMinimo the lower bound drops to zero.
                    ' The first branch then cannot apply to a positive surface, and the linear
                    ' branch extrapolates below Esfuerzo_Minimo. The clamp after the branches
                    ' keeps the result between Seguridad and Esfuerzo_Minimo. Example with
                    ' MsMinimo 100, Factor_Escala 0.5, Esfuerzo_Minimo 1 and Seguridad 0.7: 50 m²
                    ' gives 0.75, and 10 m² gives 0.55, raised to 0.7. With review, both surfaces
                    ' give 1.
                    If bNOTieneRevisionNormativa And superficie < dMsMinimo Then
                        dSuperficieMinimaCf = dMsMinimo
                    End If

                    ' Piecewise rule. At or below MsMinimo the Cu is Esfuerzo_Minimo. Between
                    ' MsMinimo and MsMaximo it grows linearly with surface / MsMinimo. Above
                    ' MsMaximo it stays at the MsMaximo value. Example with MsMinimo 100, MsMaximo
                    ' 1000, Factor_Escala 0.5, Esfuerzo_Minimo 1: 300 m² gives 1 + 2 * 0.5 = 2,
                    ' and 2000 m² gives 1 + 9 * 0.5 = 5.5. At exactly MsMinimo the first two
                    ' branches both run and agree.
                    If superficie <= dMsMinimo - dSuperficieMinimaCf Then
                        bResultado = dEsfuerzoMinimoCuEstructura
                    End If
                    If superficie >= dMsMinimo - dSuperficieMinimaCf And superficie < dMsMaximo Then
                        bResultado = dEsfuerzoMinimoCuEstructura + ((superficie / dMsMinimo - 1) * dSeparacionCuEstructuraMin)
                    End If
                    If superficie > dMsMaximo Then
                        bResultado = dEsfuerzoMinimoCuEstructura + ((dMsMaximo / dMsMinimo - 1) * dSeparacionCuEstructuraMin)
                    End If

                    If bNOTieneRevisionNormativa And superficie < dMsMinimo Then
                        'En el caso de que superficie sea menor a 450 bajamos el resultado hasta un máximo de Cu=0,7
                        If bResultado < dCfCuEstructura Then bResultado = dCfCuEstructura
                        'Y nos aseguramos que nunca se aplique una Cu mayor que el Cu del mínimo Ms (dEsfuerzoMinimoCuEstructura = Cu) que es el máximo Cu que podra soportar
                        'En el caso de que superfice sea mayor que 450 (o sea todas las superficies con rev normativa) el Cu sera superior o igual al Cu de Ms
                        If bResultado > dEsfuerzoMinimoCuEstructura Then bResultado = dEsfuerzoMinimoCuEstructura
                    End If
                End If
            End If

            Return bResultado

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Con el siguiente método se obtiene el número distinto de usos en función del estado del documento 
    ''' (obra nueva, modificada).
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UsosDistintosComputablesEdificacion()
        Try
            'Rev12 -problema en el computo que incrementa la complejidad de forma importante a partir de 7 usos distinos (por error)
            '(determina que a partir de 7 usos diferentes al primero, a efectos del computo de la complejidad se tendrían que sumar cuando realmente lo que debe busacarse es un aumento de complejidad progresivo
            'hasta máximo 7 usos diferentes que es el máximo de usos distintos considerado. (a partir de sete usos diferentes da igual cuantos usos tenga porque la complejidad que supondría sumar más usos 
            'sería del 0.05 que unido a solo 7 usos sumaría 0,35 sin embargo si se consideran 10 usos la complejidad con cálculo aumentado sería del 0.5 que es 1.5 veces más que con solo 7 usos que es la anterior
            ' (10X0,05-7X0,05=0,5-0,35 (10x7)= 1,5
            'Corregimos dicho error

            'Obtenemos los usos distintos de la obra nueva (UsosDistintos_Nueva_Planta)
            Dim UsosDistintosNuevaPlanta As Integer = 0
            Dim dSupNuevaPlanta As DataTable = New DataTable()
            If Not dSetDatosCalculo.Tables("Complejidad_Supervision_Uso") Is Nothing Then
                dSupNuevaPlanta = dSetDatosCalculo.Tables("Complejidad_Supervision_Uso").Copy
            End If
            If Not dSupNuevaPlanta Is Nothing Then
                If Not dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica") Is Nothing Then
                    For Each drSupNuevaPlanta As DataRow In dSupNuevaPlanta.Select("Superficie_Nueva_Planta>0")
                        If dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica").Select("Id_Uso='" & drSupNuevaPlanta("Id_Uso") & "' AND uso_edificacion=1").Count > 0 Then
                            UsosDistintosNuevaPlanta = UsosDistintosNuevaPlanta + 1
                        End If
                    Next
                End If
            End If

            If UsosDistintosNuevaPlanta = 0 Then UsosDistintosNuevaPlanta = 1
            UsosDistintos_Nueva_Planta = UsosDistintosNuevaPlanta
            UsosDistintosNuevaPlanta = 0 'initializamos el valor de usos distintos

            'Obtenemos los usos distintos de la reforma (UsosDistintos_Reforma)
            If Not dSupNuevaPlanta Is Nothing Then
                If Not dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica") Is Nothing Then
                    For Each drSupReforma As DataRow In dSupNuevaPlanta.Select("Superficie_Reforma>0")
                        If dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica").Select("Id_Uso='" & drSupReforma("Id_Uso") & "' AND uso_edificacion=1").Count > 0 Then
                            UsosDistintosNuevaPlanta = UsosDistintosNuevaPlanta + 1
                        End If
                    Next
                End If
            End If

            If UsosDistintosNuevaPlanta = 0 Then UsosDistintosNuevaPlanta = 1
            UsosDistintos_Reforma = UsosDistintosNuevaPlanta

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Calcula la complejidad de fachadas y cubiertas
    ''' </summary>
    ''' <returns>Complejidad de fachadas y cubiertas</returns>
    ''' <remarks></remarks>
    Private Function ComplejidadSoloFachadaYCubierta() As Double
        'NOTA; NOCA ESTÁ PENSDO PARA AMPLIAR REFORMAS PARCIALES AMPLIABLES (SOLO LAS FACHADAS Y CUBIERTAS). SE HACE
        'SOLO REFERENCIA CON LAS REFORMAS PARCIALES AMPLIABLES,
        'SI QUIEREN QUE SE ARREGLEN HAY QUE REVISAR Y REESCRIBIR LA FORMA DE PROGRAMACIÓN

        Try
            'Complejidad que se devuelve
            Dim complejidadTotalEdificacion As Double

            'Complejidad de cada reforma parcial ampliable
            Dim cComplejidadReformaAmpliable As Double

            'Tendremos que controlar si todas las reformas parciales son fachadas o cubiertas
            Dim bTodasFachadasCubiertas As Boolean = True

            'Solo se entra cuando el documento NO es de obra nueva o modificación o cambio de uso sino que es realamente una reforma parcial ampliable o asociada a elementos singulares
            If bTipo_Obra_Edificacion Then
                ' Applies only to building work that is a partial reform with neither new build
                ' nor complete reform. Change of use and partial demolition are not checked. It
                ' returns the sum of Dificultad_Fija over the listed reforms. The result is 0 if
                ' any found reform has no fixed difficulty, or if nothing is listed. Ids not found
                ' in the types are skipped and do not cancel the result.
                If Not bTipo_Obra_Edificacion_Obra_Nueva And Not bTipo_Obra_Edificacion_Reforma_Completa And bTipo_Obra_Edificacion_Reforma_Parcial Then
                    If Not dSetDatosACalcular.Tables("ReformasParciales") Is Nothing Then
                        For Each drTablaReformasParciales As DataRow In dSetDatosACalcular.Tables("ReformasParciales").Rows
                            If dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & drTablaReformasParciales("Id_Reforma_Parcial") & "'").Count = 1 Then
                                If Not IsDBNull(dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & drTablaReformasParciales("Id_Reforma_Parcial") & "'")(0).Item("Dificultad_Fija")) Then
                                    cComplejidadReformaAmpliable = dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & drTablaReformasParciales("Id_Reforma_Parcial") & "'")(0).Item("Dificultad_Fija")
                                Else
                                    bTodasFachadasCubiertas = False
                                End If
                                'Como una reforma parcial ampliable (cubierta o fachada, ya que solo son estas las permitidas) no lleva superficies
                                'calculamos mediante el diccionario de datos la complejidad de la reforma parcial
                                complejidadTotalEdificacion = complejidadTotalEdificacion + cComplejidadReformaAmpliable

                            End If
                        Next
                    End If
                End If
            End If

            'Si no hemos visto todas las cubiertas y fachadas no podemos permitir poner solo la fachada y cubierta (aunque no
            'haya más reformas parciales)
            If bTodasFachadasCubiertas = False Then
                complejidadTotalEdificacion = 0
            End If

            Return complejidadTotalEdificacion

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Calcula la complejidad tras haber calculado la complejidad por edificación
    ''' </summary>
    Private Function Calcula_Complejidad_Elementos_Singulares(ByVal complejidadTotalEdificacion As Double) As Double
        ' The elements are sorted by their Porcentaje. The largest counts in full only when it
        ' exceeds the complexity passed in; otherwise it, like every other element, is scaled by
        ' coef_Porcentaje_Aplicacion_Otros_Elementos_Singulares. Example: elements 30 and 20,
        ' complexity 25, coefficient 0.5 give 30 + 10 = 40. With complexity 35 they give 15 + 10 =
        ' 25. Callers multiply the result by Cd.
        Try
            Dim cComplejidad As Double

            'Relacionamos con el datatable dSetTipos.Tables("TIPOS_Elementos_Singulares") cada fila del datatable 
            'Colecion_datos_identificativos_elementos y Tabla_Superficies_Datos
            'creamos una variable dataRow de dSetCalculosDatosDetallado.Tables("Tabla_Superficies_Datos"), 
            'una nueva variable datarow de la colección de datos identificativos "Colección_datos_identificativos_elementos")
            'actualizamos la variable dataRow de la colección de datos identificativos con el valor del Cd
            'y la insertamos ordenada en la primera posición (Que determinará el tipo de orden descendente por cd) 


            Dim dtComplejidadElementoSingular As New DataTable("complejidadesParaOrdenar")
            Dim dcIdComplejidad As New DataColumn("Id_Elemento_Singular", GetType(Integer))
            ' This column is Integer, so each Porcentaje is stored rounded to a whole number; for
            ' example, 12.7 becomes 13.
            Dim dcComplejidad As New DataColumn("Complejidad", GetType(Integer))

            dtComplejidadElementoSingular.Columns.Add(dcIdComplejidad)
            dtComplejidadElementoSingular.Columns.Add(dcComplejidad)

            If Not dSetDatosACalcular.Tables("ElementosSingulares") Is Nothing Then
                Dim drElementoSingular As DataRow
                For Each drElementoSingular In dSetDatosACalcular.Tables("ElementosSingulares").Rows
                    If dSetTipos.Tables("TIPOS_Elementos_Singulares").Select("Id_Elemento_Singular='" & drElementoSingular("Id_Elemento_Singular") & "'").Count = 1 Then
                        Dim cComplejidadParaEsteElemento As Double = 0
                        cComplejidadParaEsteElemento = dSetTipos.Tables("TIPOS_Elementos_Singulares").Select("Id_Elemento_Singular='" & drElementoSingular("Id_Elemento_Singular") & "'")(0).Item("Porcentaje")
                        ' A repeated element id adds one row per occurrence.
                        dtComplejidadElementoSingular.Rows.Add(New Object() {drElementoSingular("Id_Elemento_Singular"), cComplejidadParaEsteElemento})
                    End If
                Next
            End If

            'Ordenamos según las complejidades
            Dim DV_ComplejidadesOrdenadas As New DataView(dtComplejidadElementoSingular)
            DV_ComplejidadesOrdenadas.Sort = "Complejidad DESC"
            Dim I As Integer
            Dim ComplejidadTotal As Double = 0
            For I = 0 To DV_ComplejidadesOrdenadas.Count - 1
                If I = 0 Then
                    If complejidadTotalEdificacion < DV_ComplejidadesOrdenadas(I).Item("complejidad") Then
                        ComplejidadTotal = ComplejidadTotal + DV_ComplejidadesOrdenadas(I).Item("complejidad")
                    Else
                        ComplejidadTotal = ComplejidadTotal + coef_Porcentaje_Aplicacion_Otros_Elementos_Singulares * DV_ComplejidadesOrdenadas(I).Item("complejidad")
                    End If

                Else
                    ComplejidadTotal = ComplejidadTotal + coef_Porcentaje_Aplicacion_Otros_Elementos_Singulares * DV_ComplejidadesOrdenadas(I).Item("complejidad")
                End If

            Next

            cComplejidad = ComplejidadTotal
            cComplejidadElementosSingulares = cComplejidad

            Return cComplejidad

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' True only when some Superficies row of use 11 has a positive surface. Otherwise the house
    ''' count is ignored both in Calcula_Cu and in the final multiplier.
    ''' </summary>
    Private Function EsCasoVariasViviendasUnifamiliares() As Boolean
        Try
            Dim bEsVivienda As Boolean
            'Comprobamos si hay algúna superficie introducida de usos vivienda unifamiliar para saber
            'si tenemos que tener en cuenta las unidades de viviendas para multiplicar por aquellas y no
            'hacer igualmente este cálculo si no tenemos viviendas unifamiliares
            If Not dSetDatosACalcular Is Nothing Then
                If dSetDatosACalcular.Tables("Superficies").Select("id_uso='" & IDENTIFICADOR_USO_VIVIENDA_UNIFAMILIAR & "' AND superficie>0").Count > 0 Then
                    bEsVivienda = True
                End If
            End If

            Return bEsVivienda
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Private Sub InicializarDataSetDatosACalcular()
        'Inicializamos el dataset de la tablas Planta_Uso
        Try
            ' Creates the empty input tables that the caller fills through dSetDatosCalculo.
            ' Superficies is later read without a Nothing check, so a replacement DataSet must
            ' keep it with these column names. The other tables may be absent, and then they
            ' contribute nothing.
            dSetDatosACalcular = New DataSet
            '**************************************************************************
            '****Por cada anotación de superficie vamos a tener una fila en dicha tabla
            '**************************************************************************

            'Creamos la tabla de Superficies que contendrá cada una de las superficies a calcular con
            'sus respectivos datosTabla
            Dim dtSuperficies As New DataTable("Superficies")

            'Creamos las columnas de la tabla
            'Id de Tipo de planta
            Dim dcId_Superficie_Planta As DataColumn = New DataColumn("Id_Tipo_Planta", GetType(Integer))
            'Nivel. Introducimos un valor en la tabla nivel planta si es rasante una S si está por debajo
            'una subterránea
            Dim dcNivel_Superficie_Planta As DataColumn = New DataColumn("Nivel", GetType(String))
            'Modificadas por reforma parcial o por documento de modificación. Nos indica si la superficie
            'pertence al documento original o ha sido moficicada a partir del titulo principal
            Dim dcModificadas_Documento As DataColumn = New DataColumn("Es_Reforma", GetType(Integer))
            'Marcada Sin revisión normativa.
            Dim dcSin_Revision_Normativa As DataColumn = New DataColumn("Es_Sup_No_Requiere_Rev_Normativa", GetType(Integer))
            'Número de plantas
            Dim dcNumero_Plantas As DataColumn = New DataColumn("Numero_Plantas", GetType(Integer))
            'Id de uso
            Dim dcId_Uso As DataColumn = New DataColumn("Id_Uso", GetType(Integer))
            'Superficie
            Dim dcSuperficie As DataColumn = New DataColumn("Superficie", GetType(Double))

            'Añadiomos las columnas creadas a la tabla Superficies
            dtSuperficies.Columns.Add(dcId_Superficie_Planta)
            dtSuperficies.Columns.Add(dcNivel_Superficie_Planta)
            dtSuperficies.Columns.Add(dcModificadas_Documento)
            dtSuperficies.Columns.Add(dcSin_Revision_Normativa)
            dtSuperficies.Columns.Add(dcNumero_Plantas)
            dtSuperficies.Columns.Add(dcId_Uso)
            dtSuperficies.Columns.Add(dcSuperficie)

            'Añadimos la tabla  Superficies al DataSetPlanta_Uso
            If Not dSetDatosACalcular Is Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("Superficies") Then
                    dSetDatosACalcular.Tables.Add(dtSuperficies)
                End If
            End If

            'Creamos la tabla que contendrá cada uno de los tipos de elementos singulares
            'a calcular
            Dim dtElementosSingulares As New DataTable("ElementosSingulares")

            'Creamos las columnas de la tabla
            'Id del tipo de elemento singular
            Dim dcId_TipoElemSing As DataColumn = New DataColumn("Id_Elemento_Singular", GetType(Integer))

            'Añadiomos las columnas creadas a la tabla Superficies
            dtElementosSingulares.Columns.Add(dcId_TipoElemSing)

            'Añadimos la tabla de elementos singulares al DataSetCalculos
            If Not dSetDatosACalcular Is Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("ElementosSingulares") Then
                    dSetDatosACalcular.Tables.Add(dtElementosSingulares)
                End If
            End If

            'Creamos la tabla que contendrá cada uno de los tipos de documentación parcial
            'a calcular
            Dim dtDocumentacionParcialVisado As New DataTable("DocumentacionParcialPreviamenteVisada")

            'Creamos las columnas de la tabla
            'Id del tipo de documentación parcial 
            Dim dcId_TipoDocParcial As DataColumn = New DataColumn("Id_Documentacion_Parcial", GetType(Integer))

            'Añadiomos las columnas creadas a la tabla DocumentacionParcialPreviamenteVisada
            dtDocumentacionParcialVisado.Columns.Add(dcId_TipoDocParcial)

            'Añadimos la tabla de elementos singulares al DataSetCalculos
            If Not dSetDatosACalcular Is Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("DocumentacionParcialPreviamenteVisada") Then
                    dSetDatosACalcular.Tables.Add(dtDocumentacionParcialVisado)
                End If
            End If

            'Creamos la tabla que contendrá cada uno de los tipos de elementos singulares
            'a calcular
            Dim dtReformasParciales As New DataTable("ReformasParciales")

            'Creamos las columnas de la tabla
            Dim dcId_TipoReformaParcial As DataColumn = New DataColumn("Id_Reforma_Parcial", GetType(Integer))

            'Añadiomos las columnas creadas a la tabla ReformasParciales
            dtReformasParciales.Columns.Add(dcId_TipoReformaParcial)

            'Añadimos la tabla de elementos singulares al DataSetCalculos
            If Not dSetDatosACalcular Is Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("ReformasParciales") Then
                    dSetDatosACalcular.Tables.Add(dtReformasParciales)
                End If
            End If


            Dim dtReformasParcialesInstalaciones As New DataTable("ReformasParcialesInstalaciones")

            'Creamos las columnas de la tabla
            Dim dcId_TipoReformaParcialInstalaciones As DataColumn = New DataColumn("Id_Reforma_Parcial_Instalacion", GetType(Integer))

            'Añadiomos las columnas creadas a la tabla ReformasParciales
            dtReformasParcialesInstalaciones.Columns.Add(dcId_TipoReformaParcialInstalaciones)

            'Añadimos la tabla de elementos singulares al DataSetCalculos
            If Not dSetDatosACalcular Is Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("ReformasParcialesInstalaciones") Then
                    dSetDatosACalcular.Tables.Add(dtReformasParcialesInstalaciones)
                End If
            End If

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Complejidad_Supervision_Uso holds one row per use. Calcula_Cu clears and rebuilds it on
    ''' every building calculation.
    ''' </summary>
    Private Sub InicializarDataSetCalculos()
        Try
            dSetCalculos = New DataSet
            '*********************************************************************
            '****Por cada uso  vamos a tener una fila en dichas dos tablas(UsoSA y UsoCA)
            '*********************************************************************

            'Creamos la tabla que contendrá el cálculo de la complejidad para cada uso 
            Dim dtComplejidad_Supervision_Uso As New DataTable("Complejidad_Supervision_Uso")

            'Creamos las columnas de la tabla Complejidad_Supervision_Uso
            'Id de uso
            Dim dcId_Uso_Planta_Uso_SA As DataColumn = New DataColumn("Id_Uso", GetType(Integer))
            'Uso
            Dim dcUso_SA As DataColumn = New DataColumn("Uso", GetType(String))

            'Total CON_REVISON_NORMATIVA SIN_REVISON_NORMATIVA 

            'Superficie total de revisión normativa para el uso 
            Dim dcREVISON_NORMATIVA_Superficie_Total As DataColumn = New DataColumn("CON_REVISON_NORMATIVA_Superficie_Total", GetType(Double))
            dcREVISON_NORMATIVA_Superficie_Total.DefaultValue = 0
            'Superficie de revisión normativa para el uso de nueva planta
            Dim dcREVISON_NORMATIVA_Superficie_Nueva_Planta As DataColumn = New DataColumn("CON_REVISON_NORMATIVA_Superficie_Nueva_Planta", GetType(Double))
            dcREVISON_NORMATIVA_Superficie_Nueva_Planta.DefaultValue = 0
            'Superficie de revisión normativa para el uso de reforma
            Dim dcREVISON_NORMATIVA_Superficie_Reforma As DataColumn = New DataColumn("CON_REVISON_NORMATIVA_Superficie_Reforma", GetType(Double))
            dcREVISON_NORMATIVA_Superficie_Reforma.DefaultValue = 0

            'Superficie total sin revisión normativa para el uso 
            Dim dcSIN_REVISON_NORMATIVA_Superficie_Total As DataColumn = New DataColumn("SIN_REVISON_NORMATIVA_Superficie_Total", GetType(Double))
            dcSIN_REVISON_NORMATIVA_Superficie_Total.DefaultValue = 0
            'Superficie sin revisión normativa para el uso de nueva planta
            Dim dcSIN_REVISON_NORMATIVA_Superficie_Nueva_Planta As DataColumn = New DataColumn("SIN_REVISON_NORMATIVA_Superficie_Nueva_Planta", GetType(Double))
            dcSIN_REVISON_NORMATIVA_Superficie_Nueva_Planta.DefaultValue = 0
            'Superficie sin revisión normativa para el uso de reforma
            Dim dcSIN_REVISON_NORMATIVA_Superficie_Reforma As DataColumn = New DataColumn("SIN_REVISON_NORMATIVA_Superficie_Reforma", GetType(Double))
            dcSIN_REVISON_NORMATIVA_Superficie_Reforma.DefaultValue = 0

            'Superficie de nueva planta para el Uso
            Dim dcSuperficie_Nueva_Planta As DataColumn = New DataColumn("Superficie_Nueva_Planta", GetType(Double))
            dcSuperficie_Nueva_Planta.DefaultValue = 0

            'Superficie de reforma para el Uso
            Dim dcSuperficie_Reforma As DataColumn = New DataColumn("Superficie_Reforma", GetType(Double))
            dcSuperficie_Reforma.DefaultValue = 0

            'Cu para la superficie de nueva planta
            Dim dcCu_Nueva_Planta As DataColumn = New DataColumn("Cu_Nueva_Planta", GetType(Double))
            dcCu_Nueva_Planta.DefaultValue = 0

            'Cu para la superficie de reforma
            Dim dcCu_Reforma As DataColumn = New DataColumn("Cu_Reforma", GetType(Double))
            dcCu_Reforma.DefaultValue = 0

            'Cu para la superficie de nueva planta mas reforma
            Dim dcCu_Nueva_Planta_mas_Reforma As DataColumn = New DataColumn("Cu_Nueva_Planta_mas_Reforma", GetType(Double))
            dcCu_Nueva_Planta_mas_Reforma.DefaultValue = 0

            'Ce para la superficie de nueva planta del uso
            Dim dcCe_Nueva_Planta As DataColumn = New DataColumn("Ce_Nueva_Planta", GetType(Double))
            dcCe_Nueva_Planta.DefaultValue = 0

            'Ce para la superficie de reforma del uso
            Dim dcCe_Reforma As DataColumn = New DataColumn("Ce_Reforma", GetType(Double))
            dcCe_Reforma.DefaultValue = 0

            'Cu_Total_Uso
            Dim dcCu_Total_Uso As DataColumn = New DataColumn("Cu_Total_Uso", GetType(Double))
            dcCe_Nueva_Planta.DefaultValue = 0

            'Ce_Total_Uso
            Dim dcCe_Total_Uso As DataColumn = New DataColumn("Ce_Total_Uso", GetType(Double))
            dcCe_Total_Uso.DefaultValue = 0

            'Añadiomos las columnas creadas a la tabla Complejidad_Supervision_Uso
            dtComplejidad_Supervision_Uso.Columns.Add(dcId_Uso_Planta_Uso_SA)
            dtComplejidad_Supervision_Uso.Columns.Add(dcUso_SA)
            dtComplejidad_Supervision_Uso.Columns.Add(dcREVISON_NORMATIVA_Superficie_Total)
            dtComplejidad_Supervision_Uso.Columns.Add(dcREVISON_NORMATIVA_Superficie_Nueva_Planta)
            dtComplejidad_Supervision_Uso.Columns.Add(dcREVISON_NORMATIVA_Superficie_Reforma)
            dtComplejidad_Supervision_Uso.Columns.Add(dcSIN_REVISON_NORMATIVA_Superficie_Total)
            dtComplejidad_Supervision_Uso.Columns.Add(dcSIN_REVISON_NORMATIVA_Superficie_Nueva_Planta)
            dtComplejidad_Supervision_Uso.Columns.Add(dcSIN_REVISON_NORMATIVA_Superficie_Reforma)
            dtComplejidad_Supervision_Uso.Columns.Add(dcSuperficie_Nueva_Planta)
            dtComplejidad_Supervision_Uso.Columns.Add(dcSuperficie_Reforma)
            dtComplejidad_Supervision_Uso.Columns.Add(dcCu_Nueva_Planta)
            dtComplejidad_Supervision_Uso.Columns.Add(dcCu_Reforma)
            dtComplejidad_Supervision_Uso.Columns.Add(dcCu_Nueva_Planta_mas_Reforma)
            dtComplejidad_Supervision_Uso.Columns.Add(dcCe_Nueva_Planta)
            dtComplejidad_Supervision_Uso.Columns.Add(dcCe_Reforma)
            dtComplejidad_Supervision_Uso.Columns.Add(dcCu_Total_Uso)
            dtComplejidad_Supervision_Uso.Columns.Add(dcCe_Total_Uso)
            If Not dSetCalculos Is Nothing Then
                'Añadimos la tabla al DataSetPlanta_Uso
                If Not dSetCalculos.Tables.Contains("Complejidad_Supervision_Uso") Then
                    dSetCalculos.Tables.Add(dtComplejidad_Supervision_Uso)
                End If
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Devuelve un valor de la tabla de tipos a partir del nombre de la columna, el nombre de la 
    ''' tabla y un identificador único (o varios) de la tabla
    ''' Vamos rellenando un Hashtable con el identificador y filtramos la tabla recibida por parámetro
    ''' </summary>
    ''' <param name="columna">Nombre de la columna</param>
    ''' <param name="tabla">Nombre de la tabla donde se encuentra la columna</param>
    ''' <param name="oHashClaveValor">Hashtable con los identificadores y sus valores</param>
    ''' <returns>El valor (String) de la columna</returns>
    ''' <remarks></remarks>
    Private Function GetValorTipo(ByVal columna As String, ByVal tabla As String, ByVal oHashClaveValor As Hashtable) As String
        ' Returns the value as text and relies on implicit conversion at the caller. No single
        ' matching row, or a missing column, returns Nothing, which converts to False or 0. A null
        ' column returns "", which fails to convert to a number or Boolean and ends in
        ' LogSavedException. Exactly one row must match, so a duplicated row counts as missing.
        Try
            Dim sValorRetorno As String = Nothing
            If Not dSetTipos Is Nothing Then
                Dim dv As New DataView(dSetTipos.Tables(tabla))
                For i = 0 To oHashClaveValor.Count - 1
                    If dv.RowFilter.Length = 0 Then
                        dv.RowFilter = oHashClaveValor.Keys(i) & "='" & oHashClaveValor.Values(i) & "'"
                    Else
                        dv.RowFilter = " AND " & oHashClaveValor.Keys(i) & "='" & oHashClaveValor.Values(i) & "'"
                    End If
                Next
                If dv.Table.Columns.Contains(columna) AndAlso dv.Count = 1 Then
                    If IsDBNull(dv(0)(columna)) Then sValorRetorno = "" Else sValorRetorno = dv(0)(columna)
                End If
            End If
            Return sValorRetorno
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Metodo que se implemento en su dia para hacer debug del metodo de calculo, podria servir para crear 
    ''' un historico en la BBDD donde se guardase un registro de los cálculos que se van efectuando a lo largo del documento.
    ''' </summary>
    Private Sub RecopilaDebugCalculo()
        'Para uso del DEBUG del metodo de cálculo de la complejidad
        'Recopilamos información de los coeficientes
        Try
            Dim sbDebugTextoCoeficientes As New StringBuilder

            sbDebugTextoCoeficientes.AppendLine("Identificador de documento:")
            sbDebugTextoCoeficientes.AppendLine(Me.id_tipo_documento_titulo & "")

            sbDebugTextoCoeficientes.AppendLine("Cd de documento:")
            sbDebugTextoCoeficientes.AppendLine(Me.cTipo_Documento_Cd & "")

            sbDebugTextoCoeficientes.AppendLine("Co Nueva Planta: ")
            sbDebugTextoCoeficientes.AppendLine(Me.cCo_Nueva_Planta & "")

            sbDebugTextoCoeficientes.AppendLine("Co Reforma: ")
            sbDebugTextoCoeficientes.AppendLine(Me.cCo_Reforma & "")

            sbDebugTextoCoeficientes.AppendLine("Ce Nueva Planta: ")
            sbDebugTextoCoeficientes.AppendLine(Me.cCe_Nueva_Planta & "")

            sbDebugTextoCoeficientes.AppendLine("Ce Reforma: ")
            sbDebugTextoCoeficientes.AppendLine(Me.cCe_Reforma & "")

            sbDebugTextoCoeficientes.AppendLine("Complejidad documentación ya visada: ")
            sbDebugTextoCoeficientes.AppendLine(Me.cComplejidadDocumentacionYaVisada & "")

            sbDebugTextoCoeficientes.AppendLine("Complejidad elementos singulares: ")
            sbDebugTextoCoeficientes.AppendLine(Me.cComplejidadElementosSingulares & "")

            sTextoDebug = sbDebugTextoCoeficientes.ToString

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' These values go straight into the id_idioma filter on the _idiomas tables.
    ''' </summary>
    Public Enum Idioma
        castellano = 1
        galego = 2
    End Enum

End Class
