Public Class NuevoCalculoComplejidad

    Private Const IDENTIFICADOR_REFORMA_PARCIAL_INSTALACIONES As Integer = 9
    Private Const COMPLEJIDAD_MINIMA As Double = 10.0#

    ''' <summary>
    ''' Constante para identificar el id_tipo_de_reforma_parcial para Reforma Parcial por Cambio de Uso
    ''' </summary>
    ''' <remarks></remarks>
    Private Const IDENTIFICADOR_TIPO_REFORMA_PARCIAL_CAMBIO_USO As Integer = 10

    ''' <summary>
    ''' Variable de configuración de Base de Datos para acceder a los recursos de Tipos y Configuración Detallada de Libro
    ''' </summary>
    ''' <remarks></remarks>
    Private DBPROVIDER_KEY_ACCESS As String = "DBTiposConfiguracionCalculoComplejidad"

    ''' <summary>
    ''' Variable de configuración de Base de Datos para acceder a los recursos de Tipos y Configuración Detallada de Libro
    ''' </summary>
    ''' <remarks></remarks>
    Private DBPROVIDER_KEY_SQLSERVER As String = "DBPruebas"

    ''' <summary>
    ''' DataSet con las tablas de TIPOS
    ''' </summary>
    ''' <remarks></remarks>
    Private dSetTipos As DataSet
    Private dSetCalculos As DataSet

    ''' <summary>
    ''' DataSet que representa los datos de entrada para el cálculo de complejidad a partir de una configuración
    ''' de estructura de datos fijada
    ''' </summary>
    ''' <remarks></remarks>
    Private dSetDatosACalcular As DataSet


#Region "Tipos de atributos y coeficientes y valores de calculo"
    Private id_tipo_documento_titulo As Integer = -1

    ''' <summary>
    ''' atributo estable para definiar si el tipo de documento en estudio es de la clase nuevo documento
    ''' </summary>
    ''' <remarks></remarks>
    Private bTipo_Documento_Nuevo_Documento As Boolean

    ''' <summary>
    ''' Atributo para definir si el tipo de documento en estudio es de la clase Modificaciones Documentos ya Visados
    ''' </summary>
    ''' <remarks></remarks>
    Private bTipo_Documento_Modificaciones_Ya_Visado As Boolean

    ''' <summary>
    ''' Modificaciones de documentos ya visados que afectan a la edificación
    ''' </summary>
    ''' <remarks></remarks>
    Private bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion As Boolean

    ''' <summary>
    ''' Flag para detectar si las modificaciones que afectan a la edificación son sustanciales
    ''' </summary>
    ''' <remarks></remarks>
    Private bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales As Boolean

    ''' <summary>
    ''' Flag para detectar si las modificaciones que afectan a la edificación son No sustanciales
    ''' </summary>
    ''' <remarks></remarks>
    Private bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_No_Sustanciales As Boolean

    ''' <summary>
    ''' Atributo para definir si el tipo de documento en estudio es de la clase Modificaciones Documentos ya Visados
    ''' Que no afectan a la edificación
    ''' </summary>
    ''' <remarks></remarks>
    Private bTipo_Documento_Modificaciones_Ya_Visado_No_Afectan_Edificacion As Boolean

    ''' <summary>
    ''' Atributo para definir si el tipo de documento en estudio es de la clase Modificaciones Documentos ya Visados
    ''' Que es de tipo Documento Adicional
    ''' </summary>
    ''' <remarks></remarks>
    Private bTipo_Documento_Modificaciones_Ya_Visado_Doc_Adicional As Boolean

    ''' <summary>
    ''' Atributo para definir si para el documento en estudio existe documentación previamente visada
    ''' </summary>
    ''' <remarks></remarks>
    Private bTipo_Documento_Existe_Documentacion_Previamente_Visada As Boolean

    ''' <summary>
    ''' Flag para identificar si el tipo de documento asociado tiene la complejidad fija
    ''' </summary>
    ''' <remarks></remarks>
    Private cTipo_Documento_EsComplejidad_Fija As Boolean

    ''' <summary>
    ''' Complejidad fija del tipo de documento en caso de ser de
    ''' complejidad fija
    ''' </summary>
    ''' <remarks></remarks>
    Private cTipo_Documento_EsComplejidad_Fija_Complejidad As Double

    ''' <summary>
    ''' Flag para determinar si el tipo de documento en estudio requiere la definición
    ''' de las superficies de las plantas constructivas
    ''' </summary>
    ''' <remarks></remarks>
    Private cTipo_Documento_Requiere_Superficies As Boolean

    ''' <summary>
    ''' Flag para consultar si el tipo de documento permite su documentación
    ''' en modo parcial
    ''' </summary>
    ''' <remarks></remarks>
    Private cTipo_Documento_Permite_Documentacion_Parcial As Boolean

    ''' <summary>
    ''' Propiedad para definir si el tipo de documento permite el cambio de uso o no
    ''' </summary>
    ''' <remarks></remarks>
    Private cTipo_Documento_Permite_Cambio_Uso As Boolean

    ''' <summary>
    ''' Indica si en un tipo de documento se debe ocultar el apartado de Tipos de obra de la interfaz de usuario
    ''' </summary>
    ''' <remarks></remarks>
    Private cTipo_Documento_Ocultar_Tipo_Obra As Boolean

    ''' <summary>
    ''' Atributo que indica el identificador de multiplicador para el
    ''' cálculo del documento en estudio
    ''' </summary>
    ''' <remarks></remarks>
    Private cTipo_Documento_Id_Multiplicador_Precio As Integer

    ''' <summary>
    ''' Coeficiente del docuemnto para modificar el precio
    ''' </summary>
    ''' <remarks></remarks>
    Private cTipo_Documento_Cd As Double
    ''' <summary>
    ''' Porcentaje Cd leído del tipo de documento, sin convertir
    ''' </summary>
    ''' <remarks></remarks>
    Private cTipo_Documento_Cd_Porcentaje As Double
    ''' <summary>
    ''' Coeficiente Económico
    ''' </summary>
    ''' <remarks></remarks>
    Private cTipo_Documento_Cp As Double

    ''' <summary>
    ''' Atributo que expone el coeficiente Cu para el caso de la nueva planta, cuando es nueva planta
    ''' </summary>
    ''' <remarks></remarks>
    Private cCu_Nueva_Planta As Double

    ''' <summary>
    ''' Atributo que expone el coeficiente Cu para el caso de Reforma, cuando es reforma
    ''' </summary>
    ''' <remarks></remarks>
    Private cCu_Reforma As Double

    ''' <summary>
    ''' Atributo que expone el coeficiente Co para el caso de la nueva planta, cuando es nueva planta
    ''' </summary>
    ''' <remarks></remarks>
    Private cCo_Nueva_Planta As Double

    ''' <summary>
    ''' Atributo que expone el coeficiente Co para el caso de Reforma, cuando es reforma
    ''' </summary>
    ''' <remarks></remarks>
    Private cCo_Reforma As Double

    ''' <summary>
    ''' Atributo que expone el coeficiente Ce del documento
    ''' </summary>
    ''' <remarks></remarks>
    Private cCe_Documento As Double


    ''' <summary>
    ''' Unidades No nulas Computables de la edificación 
    ''' </summary>
    ''' <remarks></remarks>
    Private UsosDistintos_Nueva_Planta As Integer
    ''' <summary>
    ''' Unidades No nulas Computables de Reforma en el Documento
    ''' </summary>
    ''' <remarks></remarks>
    Private UsosDistintos_Reforma As Integer

    ''' <summary>
    ''' Complejidad de documentación ya visada para restar del cálculo total si las modificaciones no
    ''' afecta a la edificación
    ''' </summary>
    ''' <remarks></remarks>
    Private cComplejidadDocumentacionYaVisada As Double

    ''' <summary>
    ''' Propiedad que define la complejidad  de adicional del proyecto en caso de existir elementos singulares
    ''' </summary>
    ''' <remarks></remarks>
    Private cComplejidadElementosSingulares As Double

    ''' <summary>
    ''' Valores finales del cálculo del documento de complejidad total
    ''' </summary>
    ''' <remarks></remarks>
    Private cComplejidadTotal As Double

    ''' <summary>
    ''' Precio total después de haber calculado la complejidad del documento
    ''' </summary>
    ''' <remarks></remarks>
    Private cPrecioTotal As Double

    Public Property Tipo_Documento_Nuevo_Documento() As Boolean
        Get
            Return bTipo_Documento_Nuevo_Documento
        End Get
        Set(ByVal value As Boolean)
            bTipo_Documento_Nuevo_Documento = value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado
        End Get
        Set(ByVal value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado = value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion
        End Get
        Set(ByVal value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion = value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales
        End Get
        Set(ByVal value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales = value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_No_Sustanciales() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_No_Sustanciales
        End Get
        Set(ByVal value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_No_Sustanciales = value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado_No_Afectan_Edificacion() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado_No_Afectan_Edificacion
        End Get
        Set(ByVal value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado_No_Afectan_Edificacion = value
        End Set
    End Property

    Public Property Tipo_Documento_Modificaciones_Ya_Visado_Doc_Adicional() As Boolean
        Get
            Return bTipo_Documento_Modificaciones_Ya_Visado_Doc_Adicional
        End Get
        Set(ByVal value As Boolean)
            bTipo_Documento_Modificaciones_Ya_Visado_Doc_Adicional = value
        End Set
    End Property

    Public Property Tipo_Documento_Existe_Documentacion_Previamente_Visada() As Boolean
        Get
            Return bTipo_Documento_Existe_Documentacion_Previamente_Visada
        End Get
        Set(ByVal value As Boolean)
            bTipo_Documento_Existe_Documentacion_Previamente_Visada = value
        End Set
    End Property

    Public ReadOnly Property Tipo_Documento_Es_Complejidad_Fija() As Boolean
        Get
            Return cTipo_Documento_EsComplejidad_Fija
        End Get
    End Property

    Public ReadOnly Property Tipo_Documento_Complejidad_Fija() As Double
        Get
            Return cTipo_Documento_EsComplejidad_Fija_Complejidad
        End Get
    End Property

    ''' <summary>
    ''' Devuelve si el tipo de documento en estudio requiere o no la inclusión de superficies
    ''' y dependiendo del tipo de obra y subtipo de obra establecido en cada momento por el usuario
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tipo_Documento_Requiere_Superficies() As Boolean
        Get
            Dim bReturn As Boolean = False
            ' Surfaces are requested only for building work whose selected partial reforms do not
            ' all have a fixed difficulty, and only when the document type asks for them.
            If Me.Tipo_Obra_Edificacion Then
                If Me.ComplejidadSoloFachadaYCubierta = 0.0# And cTipo_Documento_Requiere_Superficies = True Then
                    bReturn = True
                End If
            End If
            Return bReturn
        End Get
    End Property

    Public ReadOnly Property Tipo_Documento_Permite_Documentacion_Parcial() As Boolean
        Get
            Return cTipo_Documento_Permite_Documentacion_Parcial
        End Get
    End Property


    Public ReadOnly Property Tipo_Documento_Permite_Cambio_Uso() As Boolean
        Get
            Return cTipo_Documento_Permite_Cambio_Uso
        End Get
    End Property

    ''' <summary>
    ''' Propiedad que informa si para el documento actual hay que ocultarle el apartado de tipos de obra
    ''' en el interfaz de usuario
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tipo_Documento_Ocultar_Tipo_Obra() As Boolean
        Get
            Return cTipo_Documento_Ocultar_Tipo_Obra
        End Get
    End Property

    ''' <summary>
    ''' Propiedad que devuelve el coeficiente Cd del documento
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tipo_Documento_Coeficiente_Documento_Cd() As Double
        Get
            Return cTipo_Documento_Cd
        End Get
    End Property

    ''' <summary>
    ''' Propiedad que devuelve el coeficiente Cp del documento
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Tipo_Documento_Coeficiente_Documento_Cp() As Double
        Get
            Return cTipo_Documento_Cp
        End Get
    End Property

#End Region

#Region "Propiedades de salida para obtener la complejidad y el precio una vez calculado"
    Public ReadOnly Property Complejidad() As Double
        Get
            Return cComplejidadTotal
        End Get
    End Property

    Public ReadOnly Property Precio() As Double
        Get
            Return cPrecioTotal
        End Get
    End Property

    Public ReadOnly Property dTableCalculoSuperficiesUsos() As DataTable
        Get
            ' This returns the internal table itself, not a copy. Its rows are replaced by the
            ' next calculation.
            Return dSetCalculos.Tables("Complejidad_Supervision_Uso")
        End Get
    End Property

    ''' <summary>
    ''' DataSet con los datos de entrada para el cálculo de complejidad
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property dSetDatosCalculo() As DataSet
        Get
            Return dSetDatosACalcular
        End Get
        Set(ByVal value As DataSet)
            ' A replacement set must contain the same table and column names as
            ' InicializarDataSetDatosACalcular, because the calculation reads them by name.
            dSetDatosACalcular = value
        End Set
    End Property

#End Region

#Region "Propiedades para definir los datos a calcular"
    ''' <summary>
    ''' Propiedad que permite definir la clase de obra a calcular
    ''' </summary>
    ''' <remarks></remarks>
    Private bTipo_Obra_Edificacion As Boolean
    Private bTipo_Obra_Edificacion_Obra_Nueva As Boolean
    Private bTipo_Obra_Edificacion_Reforma_Completa As Boolean
    Private bTipo_Obra_Edificacion_Reforma_Parcial As Boolean
    Private bTipo_Obra_Edificacion_Demolicion_Parcial As Boolean
    Private bTipo_Obra_Edificacion_Cambio_Uso As Boolean
    Private bTipo_Obra_Existen_Superficies_Sin_Revision_Normativa As Boolean

    ''' <summary>
    ''' Propiedad que define el número de viviendas unifamiliares, en caso de ser que la obra sea de este tipo
    ''' y distinto al estándar de una vivienda unifamiliar
    ''' </summary>
    ''' <remarks></remarks>
    Private NumeroViviendasUnifamiliares As Integer = 1

    ''' <summary>
    ''' Coeficientes de cálculo de complejidad obtenidos de la base de datos de configuración
    ''' </summary>
    ''' <remarks></remarks>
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
    Private coef_Porcentaje_Complejidad_Viviendas_Unifamiliares_Adicionales As Double

    Private bTipo_Obra_ElementosSingulares As Boolean

    Public Property Tipo_Obra_Edificacion() As Boolean
        Get
            Return bTipo_Obra_Edificacion
        End Get
        Set(ByVal value As Boolean)
            bTipo_Obra_Edificacion = value
        End Set
    End Property

    Public Property Tipo_Obra_Edificacion_Obra_Nueva() As Boolean
        Get
            Return bTipo_Obra_Edificacion_Obra_Nueva
        End Get
        Set(ByVal value As Boolean)
            bTipo_Obra_Edificacion_Obra_Nueva = value
        End Set
    End Property

    Public Property Tipo_Obra_Edificacion_Reforma_Completa() As Boolean
        Get
            Return bTipo_Obra_Edificacion_Reforma_Completa
        End Get
        Set(ByVal value As Boolean)
            bTipo_Obra_Edificacion_Reforma_Completa = value
        End Set
    End Property

    Public Property Tipo_Obra_Edificacion_Reforma_Parcial() As Boolean
        Get
            Return bTipo_Obra_Edificacion_Reforma_Parcial
        End Get
        Set(ByVal value As Boolean)
            bTipo_Obra_Edificacion_Reforma_Parcial = value
        End Set
    End Property

    Public Property Tipo_Obra_Edificacion_Demolicion_Parcial() As Boolean
        Get
            Return bTipo_Obra_Edificacion_Demolicion_Parcial
        End Get
        Set(ByVal value As Boolean)
            bTipo_Obra_Edificacion_Demolicion_Parcial = value
        End Set
    End Property

    Public Property Tipo_Obra_Edificacion_Cambio_Uso() As Boolean
        Get
            Return bTipo_Obra_Edificacion_Cambio_Uso
        End Get
        Set(ByVal value As Boolean)
            bTipo_Obra_Edificacion_Cambio_Uso = value
        End Set
    End Property

    Public Property Tipo_Obra_Existen_Superficies_Sin_Revision_Normativa() As Boolean
        Get
            Return bTipo_Obra_Existen_Superficies_Sin_Revision_Normativa
        End Get
        Set(ByVal value As Boolean)
            bTipo_Obra_Existen_Superficies_Sin_Revision_Normativa = value
        End Set
    End Property

    Public Property Tipo_Obra_ElementosSingulares() As Boolean
        Get
            Return bTipo_Obra_ElementosSingulares
        End Get
        Set(ByVal value As Boolean)
            bTipo_Obra_ElementosSingulares = value
        End Set
    End Property

    Public Property Tipo_Obra_NumeroDeViviendasUnifamiliares() As Integer
        Get
            Return NumeroViviendasUnifamiliares
        End Get
        Set(ByVal value As Integer)
            NumeroViviendasUnifamiliares = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal id_Documento As Integer, _
                  ByVal id_idioma As Idioma, _
                  ByVal sDbProvider As String, _
                  ByVal sDbProviderSQlServer As String)

        Try

            ' The connection keys must be set before anything is loaded, because every type query
            ' reads them.
            Me.DDBBTiposClaveConfigConexion = sDbProvider
            Me.DDBBTiposClaveConfigConexionSqlServer = sDbProviderSQlServer

            ''Cargamos los dataset con los datos fijos 
            CargaDataSetTipos(id_idioma)

            'Asignamos los identificadores
            Me.Identificador_Documento = id_Documento
            ' The type tables must be loaded before Identificador_Documento is set, because its
            ' setter reads the document properties from them. They are loaded with the version
            ' value current at construction, which is 1 by default. Changing
            ' Id_Version_Tipos_Calculo afterwards does not reload them.
            Me.ConsultarCoeficientes()

            ''Inicializamos el conjunto de datos de entrada de datos para el cálculo de complejidad
            InicializarDataSetDatosACalcular()

            ''Inicializamos el conjunto de datos de salida del cálculo del documento por complejidad de la coagc
            InicializarDataSetCalculos()

        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException was already logged further down, so it is passed on without
            ' logging it again. This keeps one log entry per error as it goes up through the
            ' nested calls.
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            ' Other errors are written to the system log and replaced by LogSavedException, so
            ' callers only need to catch that one type.
            Throw New Generic.Log.LogSavedException()

        End Try


    End Sub


#Region "Carga de DataSets de Tipos y configuración fija que comparte todos los modelos de documentos"
    ''' <summary>
    ''' Clave de configuración de la conexión a la base de datos de tipos
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DDBBTiposClaveConfigConexion() As String
        Get
            Return DBPROVIDER_KEY_ACCESS
        End Get
        Set(ByVal value As String)
            DBPROVIDER_KEY_ACCESS = value
        End Set
    End Property

    ''' <summary>
    ''' Clave de configuración de la conexión a la base de datos SQL Server de tipos
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DDBBTiposClaveConfigConexionSqlServer() As String
        Get
            Return DBPROVIDER_KEY_SQLSERVER
        End Get
        Set(ByVal value As String)
            DBPROVIDER_KEY_SQLSERVER = value
        End Set
    End Property

    ''' <summary>
    ''' Procedimiento que carga un dataset con las tablas de obtiene de la base de datos
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargaDataSetTipos(ByVal id_idioma As Idioma)
        Try

            dSetTipos = New DataSet

            ' The flags are, in order: skip the end-date filter, join the language table for
            ' Nombre, the key fields for that join, the language, and filter on id_version.
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Documentos_Titulos", True, True, New String() {"id_tipo_documento_titulo"}, id_idioma, False, Me.DDBBTiposClaveConfigConexionSqlServer)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Documentos_Titulos_Complejidad_Valores", True, False, New String() {"id_tipo_documento_titulo"}, id_idioma, True, Me.DDBBTiposClaveConfigConexionSqlServer)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Documentacion_Parcial", False, True, New String() {"Id_Documentacion_Parcial"}, id_idioma, False, Me.DDBBTiposClaveConfigConexionSqlServer)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Reformas_Parciales", False, True, New String() {"Id_Reforma_Parcial"}, id_idioma, True, Me.DDBBTiposClaveConfigConexionSqlServer)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Reformas_Parciales_Instalaciones", False, True, New String() {"Id_Reforma_Parcial_Instalacion"}, id_idioma, True, Me.DDBBTiposClaveConfigConexionSqlServer)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Elementos_Singulares", False, True, New String() {"Id_Elemento_Singular"}, id_idioma, True, Me.DDBBTiposClaveConfigConexionSqlServer)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Usos_Supervision_Tecnica", False, True, New String() {"Id_Uso"}, id_idioma, True, Me.DDBBTiposClaveConfigConexionSqlServer)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Usos_Supervision_Tecnica_Intervalos", True, False, Nothing, id_idioma, False, Me.DDBBTiposClaveConfigConexionSqlServer)
            GetTableTiposDocumentosTitulos(dSetTipos, "TIPOS_Baremacion_Plantas", False, True, New String() {"Id_Tipo_Planta"}, id_idioma, False, Me.DDBBTiposClaveConfigConexionSqlServer)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Coeficientes_Calculo_Complejidad", True, False, Nothing, id_idioma, True, Me.DDBBTiposClaveConfigConexionSqlServer)
            GetTableTiposDocumentosTitulos(dSetTipos, "Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores", True, False, Nothing, id_idioma, False, Me.DDBBTiposClaveConfigConexionSqlServer)

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Función que devuelve el identificador del
    ''' tipo de documento en estudio
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Identificador_Documento() As Integer
        Get
            Return id_tipo_documento_titulo
        End Get
        Set(ByVal value As Integer)
            id_tipo_documento_titulo = value
            ' Setting the id reloads all document-type settings. A value of -1 leaves the earlier
            ' settings in place.
            Me.ConsultarPropiedadesDocumento()
        End Set
    End Property


    ''' <summary>
    ''' Establece los valores de entorno parametrizados a nivel de tablas de tipos
    ''' que  definen los condicionantes del tipo de documento en estudio
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ConsultarPropiedadesDocumento()
        Try

            ' -1 is the initial value and means no document type has been chosen yet.
            If Me.Identificador_Documento <> -1 Then

                Dim oHashClaveValor As New Hashtable

                With oHashClaveValor
                    .Add("id_tipo_documento_titulo", Me.Identificador_Documento)
                End With

                'Comprobamos si el tipo de documento tiene la complejidad fija, en cuyo caso la Cd=100%
                cTipo_Documento_EsComplejidad_Fija = GetValorTipo("Dificultad_fija", "Tipos_Documentos_Titulos_Complejidad_Valores", oHashClaveValor)

                'En un if, si es True la condición, tenemos el valor de la complejidad fija del documento en estudio
                cTipo_Documento_EsComplejidad_Fija_Complejidad = GetValorTipo("Dificultad", "Tipos_Documentos_Titulos_Complejidad_Valores", oHashClaveValor)

                'Determinamos si hay que introducir superficies
                'Hasta ahora, todos todos los tipos de documentos fija o ajustada, requieren incluir superficies
                'La proposición de empaquetar este tipo en la clase es para el futuro que TENDRÁ que haber, creo
                'que excepciones, concretamente, yo jamás incorporaría la complejidad de la cubierta y fachada en el
                'tipo de obra de estructuras. Si con ello no se recalcula la complejidad de la estructura de una o varias
                'plantas constructivas, literalmente NO se debe dar complejidad a la estructura ya que no hay cálculo,
                'puesto que no tiene complejidad que valorar si no se consideran las partes que la componen: las plantas constructivas

                cTipo_Documento_Requiere_Superficies = GetValorTipo("Requiere_Superficies", "Tipos_Documentos_Titulos_Complejidad_Valores", oHashClaveValor)

                'Informamos si el tipo de documento permite su tramitación definincdo el documento para únicamente
                'elementos de proyecto anteriormente fuera de plazo
                'En el caso de la v11, esto sucederá con las 'Modificaciones de Documentos ya Visados'
                'En caso de ser Modificaciones de Documentos ya Visados, el tratamiento de nuevo calculo de libros,
                'simplificados, etc. se debe de definir para todos aquellos elementos que ya estén presentados, .
                'Sin embargo, hay casos p.e. de Memoria Informe Estructural y Certificado Estructural, que en el caso
                'de certificado, ya incluyen las partes "Vigas, Forjados" pero que serán modificables las plantas de la
                'estructura que no tengan que ver con forjados y vigas.

                cTipo_Documento_Permite_Documentacion_Parcial = GetValorTipo("Permite_Documentacion_Previa_Visada", "Tipos_Documentos_Titulos_Complejidad_Valores", oHashClaveValor)

                cTipo_Documento_Permite_Cambio_Uso = GetValorTipo("Permite_Cambio_Uso", "Tipos_Documentos_Titulos_Complejidad_Valores", oHashClaveValor)

                cTipo_Documento_Ocultar_Tipo_Obra = GetValorTipo("Ocultar_Tipo_Obra", "Tipos_Documentos_Titulos_Complejidad_Valores", oHashClaveValor)


                'Se obtiene el valor del cd del documento en estudio
                cTipo_Documento_Cd = GetValorTipo("Proporcion_PE", "Tipos_Documentos_Titulos_Complejidad_Valores", oHashClaveValor)
                cTipo_Documento_Cd_Porcentaje = cTipo_Documento_Cd

                'Se obtiene el valor del precio del documento a clacular
                cTipo_Documento_Cp = GetValorTipo("Coeficiente_precio", "Tipos_Documentos_Titulos_Complejidad_Valores", oHashClaveValor)

                ' Se obtiene el multiplicador del precio del documento a calcular
                cTipo_Documento_Id_Multiplicador_Precio = CInt(GetValorTipo("Id_Multiplicador_Complejidad", "Tipos_Documentos_Titulos_Complejidad_Valores", oHashClaveValor))

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

    ''' <summary>
    ''' Establece los coeficientes definidos en la base de datos de configuración 
    ''' de la aplicación válidos para  el cálculo de complejidad
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ConsultarCoeficientes()
        Try
            Dim oHashClaveValor As New Hashtable

            ' With no conditions the whole coefficients table is searched. GetValorTipo returns a
            ' value only when exactly one row is present, so that table must hold a single row for
            ' the loaded version.
            oHashClaveValor = Nothing


            coef_Multiplicador_Plantas_Repetidas = CDbl(GetValorTipo("Multiplicador_Plantas_Repetidas", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))
            coef_Porcentaje_Obra_Nueva = CDbl(GetValorTipo("Porcentaje_Obra_Nueva", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))
            coef_Porcentaje_Reforma_Completa = CDbl(GetValorTipo("Porcentaje_Reforma_Completa", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))
            coef_Porcentaje_Reforma_Parcial = CDbl(GetValorTipo("Porcentaje_Reforma_Parcial", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))
            coef_Porcentaje_Obra_Nueva_Y_Reforma = CDbl(GetValorTipo("Porcentaje_Obra_Nueva_Y_Reforma", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))
            coef_Porcentaje_Obra_Nueva_Y_Demolicion = CDbl(GetValorTipo("Porcentaje_Obra_Nueva_Y_Demolicion", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))

            coef_Porcentaje_Extra_Reforma_Parcial_Sin_Cambio_Uso = CDbl(GetValorTipo("Porcentaje_Extra_Reforma_Parcial_Sin_Cambio_Uso", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))
            coef_Porcentaje_Extra_Reforma_Parcial_Con_Cambio_Uso = CDbl(GetValorTipo("Porcentaje_Extra_Reforma_Parcial_Con_Cambio_Uso", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))

            coef_Porcentaje_Reduccion_Modificado_Sustancial_Y_Nuevo = CDbl(GetValorTipo("Porcentaje_Reduccion_Modificado_Sustancial_Y_Nuevo", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))
            coef_Porcentaje_Reduccion_Modificado_Sustancial = CDbl(GetValorTipo("Porcentaje_Reduccion_Modificado_Sustancial", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))

            coef_Porcentaje_Estructura = CDbl(GetValorTipo("Porcentaje_Estructura", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))
            coef_Porcentaje_Estructura_Demolicion_Parcial = CDbl(GetValorTipo("Porcentaje_Estructura_Demolicion_Parcial", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))

            'Tratamiento para la incorporación del valor de Cu mínimo por obra nueva
            coef_Porcentaje_Estructura_Cambio_Uso = CDbl(GetValorTipo("Porcentaje_Estructura_Cambio_Uso", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))
            coef_Valor_Minimo_Cu_A = CDbl(GetValorTipo("Valor_Minimo_Cu_A", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))

            coef_Porcentaje_Aplicacion_Otros_Elementos_Singulares = CDbl(GetValorTipo("Porcentaje_Aplicacion_Otros_Elementos_Singulares", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))

            coef_Porcentaje_Complejidad_Viviendas_Unifamiliares_Adicionales = CDbl(GetValorTipo("Porcentaje_Complejidad_Viviendas_Unifamiliares_Adicionales", "Tipos_Coeficientes_Calculo_Complejidad", oHashClaveValor))

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Función que devuelte la tabla de tipos y la solicitada
    ''' </summary>
    ''' <param name="DataSetTipos"></param>
    ''' <param name="TablaTipos"></param>
    ''' <remarks></remarks>
    Public Sub GetTableTiposDocumentosTitulos(ByRef DataSetTipos As DataSet, _
                                        ByVal TablaTipos As String, _
                                        ByVal sinfechafin As Boolean, _
                                        ByVal conidiomas As Boolean, _
                                        ByVal camposjoinidiomas As String(), _
                                        ByVal id_idioma As Integer, _
                                        ByVal conCampoVersion As Boolean, _
                                        ByVal DBProvider As String)
        Try

            Dim DatasetTemporal As New Data.DataSet
            Dim oCommand As IDbCommand = GetQueryGenericaTiposVigentes(TablaTipos, sinfechafin, conidiomas, camposjoinidiomas, id_idioma, conCampoVersion, DBProvider)
            Generic.Databases.Database.Item(DBProvider).GetDataSetFromQuery(oCommand, DatasetTemporal, TablaTipos)
            If DatasetTemporal IsNot Nothing Then
                If Not DataSetTipos.Tables.Contains(TablaTipos) Then
                    ' The table is copied because a DataTable can belong to only one DataSet. If
                    ' the name is already present, the first loaded table is kept and the new
                    ' result is dropped.
                    DataSetTipos.Tables.Add(DatasetTemporal.Tables(0).Copy)
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Función que devuelve sólo tipos vigentes genéricos
    ''' </summary>
    ''' <param name="tabla"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetQueryGenericaTiposVigentes(ByVal tabla As String, _
                                                   ByVal sinfechafin As Boolean, _
                                                   ByVal conidiomas As Boolean, _
                                                   ByVal camposjoinidiomas As String(), _
                                                   ByVal id_idioma As Integer, _
                                                   ByVal conCampoVersion As Boolean, _
                                                   ByVal DBProvider As String) As IDbCommand
        Try

            Dim oCommand As IDbCommand
            Dim TablaPrincipal As String = tabla
            Dim TablaPrincipalIdiomas As String = tabla + "_idiomas"
            Dim SQL As New System.Text.StringBuilder

            ' With conidiomas set, camposjoinidiomas must hold at least one field, because the
            ' join condition is built from it.
            If conidiomas = True Then
                SQL.Append("Select " & TablaPrincipal & ".*," & TablaPrincipalIdiomas & ".nombre ")
            Else
                SQL.Append("Select " & TablaPrincipal & ".* ")
            End If

            SQL.Append(" FROM ")
            SQL.Append(TablaPrincipal)

            If conidiomas = True Then
                SQL.Append(" INNER JOIN ")
                SQL.Append(TablaPrincipalIdiomas)
                SQL.Append(" ON ")
                Dim condicionjoin As String = ""
                Dim campo As String = ""
                ' Each key field adds an equality, and the equalities are joined with AND to pair
                ' a row with its row in the language table.
                For Each campo In camposjoinidiomas
                    If condicionjoin = "" Then
                        condicionjoin = condicionjoin & TablaPrincipal & "." & campo & "=" & TablaPrincipalIdiomas & "." & campo
                    Else
                        condicionjoin = condicionjoin & " AND " & TablaPrincipal & "." & campo & "=" & TablaPrincipalIdiomas & "." & campo
                    End If
                Next

                SQL.Append(condicionjoin)
                SQL.Append(" WHERE ")
                SQL.Append(TablaPrincipalIdiomas + ".id_idioma=" & id_idioma)
            End If

            'Si se aplica la fecha Fin
            If sinfechafin = False Then
                ' Searching the text for WHERE decides whether this filter opens the clause or is
                ' added with AND.
                If SQL.ToString.Contains("WHERE") = False Then
                    SQL.Append(" WHERE ")
                Else
                    SQL.Append(" AND ")
                End If
                SQL.Append(TablaPrincipal & ".fecha_final IS NULL")
            End If

            'Si se aplica el campo versión
            If conCampoVersion = True Then
                If SQL.ToString.Contains("WHERE") = False Then
                    SQL.Append(" WHERE ")
                Else
                    SQL.Append(" AND ")
                End If
                SQL.Append(TablaPrincipal & ".id_version =" & Me.ID_VERSION_TIPOS)
            End If

            ' Example for table T, key id, language 1, end-date filter and version 1: "Select
            ' T.*,T_idiomas.nombre FROM T INNER JOIN T_idiomas ON T.id=T_idiomas.id WHERE
            ' T_idiomas.id_idioma=1 AND T.fecha_final IS NULL AND T.id_version =1".
            oCommand = Generic.Databases.Database.Item(DBProvider).NewCommand(SQL.ToString)

            Return oCommand

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Function


#End Region

#Region "Reinicializa todos los coeficientes y valores de salida del cálculo de la complejidad"
    ''' <summary>
    ''' Call this before every Calcula_Complejidad_Documento after the first one. The total is built
    ''' with += and the grouped rows are appended to, so skipping it adds the previous run into the
    ''' new result. Cd, Cu, Ce and the flags are not reset here.
    ''' </summary>
    Public Sub Reinicia_Parametros_Calculo()
        Try

            cComplejidadTotal = 0.0#
            cPrecioTotal = 0.0#
            cCo_Nueva_Planta = 0.0#
            cCo_Reforma = 0.0#

            cComplejidadDocumentacionYaVisada = 0.0#
            cComplejidadElementosSingulares = 0.0#

            If dSetCalculos IsNot Nothing AndAlso dSetCalculos.Tables("Complejidad_Supervision_Uso_Agrupado") IsNot Nothing AndAlso dSetCalculos.Tables("Complejidad_Supervision_Uso_Agrupado").Rows.Count > 0 Then
                dSetCalculos.Tables("Complejidad_Supervision_Uso_Agrupado").Clear()
                dSetCalculos.Tables("Complejidad_Supervision_Uso_Agrupado").AcceptChanges()
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub
#End Region

#Region "Cálculo de complejidad según los datos de entrada"
    ''' <summary>
    ''' Procedimiento que calcula la complejidad del documento
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Calcula_Complejidad_Documento()
        Try

            'Definimos un flag para saber si seguimos con la ejecución del código
            Dim bCalcula As Boolean = True

            'Obtenemos el Cd del documento
            Calcula_Cd()

            'Saneamos los datos de entrada con los identificadores de tipos anteriores
            ActualizarDataSetDatosACalcularDatosAnteriores()

            'Si la complejidad del documento es fija, el resultado es la propia complejidad
            If cTipo_Documento_EsComplejidad_Fija = True Then
                ' A fixed-complexity type gives its fixed value only for a new document. Any other
                ' kind gets 0 here, and then only the processing minimum further down can raise
                ' it.
                If Me.bTipo_Documento_Nuevo_Documento Then
                    cComplejidadTotal = cTipo_Documento_EsComplejidad_Fija_Complejidad
                Else
                    cComplejidadTotal = 0
                End If
                bCalcula = False

            End If

            'Para el caso de ser un documento de tipo complejidad fija, donde la complejidad no se define,
            'sino que se calcula en función de las reformas parciales hay que efectuar las siguientes consideraciones:
            'Un documento que es de Dificultad Fija, pero que tiene dificultad fija con complejidad de reformas parciales
            'Como obtener la complejidad, y no se necesita cálculo lo único que hay que hacer es pasar la complejidad
            'estraida únicamente mediante la suma de los registros de la tabla DataTable de reformas parciales

            'Tiene que tener dificultad fija así que, además, debemos de saber si también tiene o no la configuración de dificultad fija. Si la tuviese, evidentemente consultar la complejidad como fija para la reforma parcial, haría una suma de fijas + fijas.
            'Si la reforma parcial no tiene dificultad fija significa que se calcula por otras vías, por lo que, la complejidad no
            'se puede obtener sólo por este apartado

            If bCalcula = True Then

                Dim compljidad_Solo_Reformas_Parciales As Double

                compljidad_Solo_Reformas_Parciales = Me.ComplejidadSoloReformasParcialesFijas

                ' Fixed partial reforms replace the surface calculation completely. Example: two
                ' selected reforms with Dificultad_Fija 15 and 20 with Cd 0.8 give (15 + 20) * 0.8
                ' = 28, and singular elements are not added.
                If Me.ComplejidadSoloReformasParcialesFijas > 0 Then
                    cComplejidadTotal = compljidad_Solo_Reformas_Parciales * cTipo_Documento_Cd
                    bCalcula = False
                End If
            End If


            If bCalcula = True Then

                'Si es obra de edificación....
                If bTipo_Obra_Edificacion = True Then

                    Dim iUso As Integer

                    'Calculamos Co
                    Calcula_Co()

                    'Calculamos Cu
                    Calcula_Cu()

                    'Calculamos Ce
                    Calcula_Ce()

                    For iUso = 0 To dSetCalculos.Tables("Complejidad_Supervision_Uso_Agrupado").Rows.Count - 1
                        cComplejidadTotal += dSetCalculos.Tables("Complejidad_Supervision_Uso_Agrupado").Rows(iUso).Item("Complejidad_Uso_Total")
                    Next

                    ' Ce is 1 whenever an input data set exists. If there is no input data set, Ce
                    ' keeps its earlier value, which starts at 0, and the total stays 0.
                    cComplejidadTotal = cComplejidadTotal * cCe_Documento

                    ' The variable minimum only lifts a positive result. A zero result is left at
                    ' 0 so that no surface means no building complexity. Example: minimum 5 and a
                    ' summed total of 3 give 5, before Cd is applied.
                    If cComplejidadTotal > 0 And cComplejidadTotal < GetValorTipo("complejidad_minima_variable", "Tipos_Coeficientes_Calculo_Complejidad", Nothing) Then
                        cComplejidadTotal = GetValorTipo("complejidad_minima_variable", "Tipos_Coeficientes_Calculo_Complejidad", Nothing)
                    End If

                    'Multiplicamos por Cd
                    cComplejidadTotal = cComplejidadTotal * cTipo_Documento_Cd

                    If cComplejidadTotal > 0 And bTipo_Documento_Existe_Documentacion_Previamente_Visada Then

                        ' The discount is worked out on the total after Cd and is then multiplied
                        ' by Cd again. Example: total 50, one previously approved part at 20%
                        ' gives 10, Cd 0.8 gives 8, and the result is 42.
                        Calcula_Complejidad_DocumentacionYaVisada(cComplejidadTotal)
                        'La complejidad total descontando la complejidad de la documentación ya presentada
                        cComplejidadTotal = cComplejidadTotal - (cComplejidadDocumentacionYaVisada * cTipo_Documento_Cd)
                    End If

                End If

                'Ahora incluimos la complejidad adicional de los elementos singulares que 
                'contenga la construcción y que estén desglosados en superficies 
                If (bTipo_Obra_ElementosSingulares = True And Me.bTipo_Documento_Nuevo_Documento = True) Then
                    ' This runs only for new documents. It is based on the total reached so far,
                    ' which stays 0 when the work is not building work, and the added part is also
                    ' scaled by Cd.
                    cComplejidadTotal = cComplejidadTotal + (Calcula_Complejidad_Elementos_Singulares(cComplejidadTotal) * cTipo_Documento_Cd)
                End If

            End If

            ' The processing minimum also applies when every earlier step left 0, and it applies
            ' to modifications as well as new documents. Other document kinds keep the computed
            ' value, even 0.
            If cComplejidadTotal < GetValorTipo("complejidad_minima_tramitacion", "Tipos_Coeficientes_Calculo_Complejidad", Nothing) And (Me.bTipo_Documento_Nuevo_Documento Or Me.bTipo_Documento_Modificaciones_Ya_Visado) Then
                cComplejidadTotal = GetValorTipo("complejidad_minima_tramitacion", "Tipos_Coeficientes_Calculo_Complejidad", Nothing)
            End If

            ' Price = complexity * multiplier valid now * Cp. Example: 40 * 2.5 * 1.2 = 120. With
            ' no valid multiplier the price is 0.
            Dim dProporcion_Precio As Double = 0
            Dim rowDatosPrecio As DataRow

            If Not dSetTipos Is Nothing Then
                Dim viewMultiplicadores As New DataView(dSetTipos.Tables("Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores"))
                viewMultiplicadores.RowFilter = "Id_Multiplicador_Complejidad='" & Me.cTipo_Documento_Id_Multiplicador_Precio & "'"

                For Each rowDatosPrecio In viewMultiplicadores.ToTable.Rows()
                    ' Both date bounds are inclusive. If several rows are valid at the same
                    ' moment, the last one in view order wins.
                    If rowDatosPrecio.Item("Fecha_Inicial") <= Now And Now <= rowDatosPrecio.Item("Fecha_Final") Then
                        dProporcion_Precio = rowDatosPrecio.Item("Multiplicador_Complejidad")
                    End If

                Next

            End If

            'Finalmente, el cálculo del precio por pero que no incluimos en un dataset o dataview, al no estar supeditado a las superfices ni usos
            cPrecioTotal = (cComplejidadTotal * dProporcion_Precio * cTipo_Documento_Cp)


        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub
    ''' <summary>
    ''' Builds the per-use table and then the per-group table with NP, RE and AM surfaces and their
    ''' complexities. Every run clears and refills the per-use table, but it only appends to the
    ''' grouped table.
    ''' </summary>
    Private Sub Calcula_Cu()

        Try

            Dim rowDataRow As DataRow
            Dim VARS As Double

            If dSetDatosACalcular IsNot Nothing Then

                Dim vdrowDataRow As DataRow
                Dim fila As DataRow

                'Recorremos las superficies para:
                '1) Incrementar las superficies del multiplicador de plantas repetidas
                '2) Asignar a todas las superficies Es_Reforma=1 en el caso de ser obras de reforma
                For Each rowDataRow In dSetDatosACalcular.Tables("Superficies").Rows
                    If rowDataRow.Item("Numero_Plantas") > 1 Then
                        ' The repeated-floor increase is applied once for any floor count above 1.
                        ' Example: Superficie 100, Numero_Plantas 3 and multiplier 0.2 give 120.
                        ' The value is written back into the caller's Superficies rows, so running
                        ' again on the same rows raises it again.
                        rowDataRow.Item("Superficie") = rowDataRow.Item("Superficie") + (rowDataRow.Item("Superficie") * coef_Multiplicador_Plantas_Repetidas)
                    End If
                    ' If the work is neither a complete nor a partial reform, every surface counts
                    ' as new build.
                    If Me.bTipo_Obra_Edificacion_Reforma_Completa = False And Me.bTipo_Obra_Edificacion_Reforma_Parcial = False Then
                        rowDataRow.Item("Es_Reforma") = 0
                    End If
                    ' This runs after the previous rule and wins over it. If the work is not new
                    ' build and there are no surfaces exempt from normative review, every surface
                    ' counts as reform.
                    If Me.bTipo_Obra_Edificacion_Obra_Nueva = False And Me.bTipo_Obra_Existen_Superficies_Sin_Revision_Normativa = False Then
                        rowDataRow.Item("Es_Reforma") = 1
                    End If

                    If Me.bTipo_Obra_Existen_Superficies_Sin_Revision_Normativa = False Then
                        ' When the exempt-surface option is off, a leftover exempt flag in the
                        ' input cannot move a surface into AM.
                        rowDataRow.Item("Es_Sup_No_Requiere_Rev_Normativa") = 0
                    End If
                Next

                'Guardamos un dataTable con los usos predefinidos y almacenamos los usos que tienen superficie
                Dim dUsosTemp As DataTable = New DataView(dSetDatosACalcular.Tables("Superficies")).ToTable(True, New String() {"Id_Uso"})
                Dim iSuperficieTotal As Double

                'Limpiamos el contenido del datatable donde calcular las complejidades y superficies por Uso
                dSetCalculos.Tables("Complejidad_Supervision_Uso").Clear()

                'Usamos el usoTemporal y agrupamos las superifices por su uso preclasificado en el dataset de
                'visión global de superficies
                For Each vdrowDataRow In dUsosTemp.Rows

                    Dim superficieTotalNP As Double = 0
                    Dim superficieTotalRE As Double = 0
                    Dim superficieTotalAM As Double = 0

                    ' Each query fixes all of its grouping keys for one use, so it yields at most
                    ' one sum. The loop keeps that single value, and an empty result leaves 0. NP
                    ' means not exempt and not reform, RE means reform and not exempt, and AM
                    ' means every exempt row whatever its Es_Reforma value.
                    Dim u1 As Object = From p In dSetDatosACalcular.Tables("Superficies").AsEnumerable() _
                                       Where p.Item("Es_Sup_No_Requiere_Rev_Normativa") = 0 And p.Item("Es_Reforma") = 0 And p.Item("Id_Uso") = vdrowDataRow.Item("Id_Uso") _
                                       Group By Es_Reforma = p.Item("Es_Reforma"), Es_Sup_No_Requiere_Rev_Normativa = p.Item("Es_Sup_No_Requiere_Rev_Normativa"), uso = p.Item("Id_Uso") _
                                       Into Superficie = Sum(Convert.ToDouble(p.Item("Superficie"))) _
                                       Select Superficie

                    For Each VARS In u1
                        superficieTotalNP = VARS.ToString()
                    Next


                    Dim u2 As Object = From p In dSetDatosACalcular.Tables("Superficies").AsEnumerable() _
                                       Where p.Item("Es_Reforma") = 1 And p.Item("Es_Sup_No_Requiere_Rev_Normativa") = 0 And p.Item("Id_Uso") = vdrowDataRow.Item("Id_Uso") _
                                       Group By Es_Reforma = p.Item("Es_Reforma"), Es_Sup_No_Requiere_Rev_Normativa = p.Item("Es_Sup_No_Requiere_Rev_Normativa"), uso = p.Item("Id_Uso") _
                                       Into Superficie = Sum(Convert.ToDouble(p.Item("Superficie"))) _
                                       Select Superficie

                    For Each VARS In u2
                        superficieTotalRE = VARS.ToString()
                    Next

                    Dim u3 As Object = From p In dSetDatosACalcular.Tables("Superficies").AsEnumerable() _
                                       Where p.Item("Es_Sup_No_Requiere_Rev_Normativa") = 1 And p.Item("Id_Uso") = vdrowDataRow.Item("Id_Uso") _
                                       Group By Es_Reforma = p.Item("Es_Reforma"), Es_Sup_No_Requiere_Rev_Normativa = p.Item("Es_Sup_No_Requiere_Rev_Normativa"), uso = p.Item("Id_Uso") _
                                       Into Superficie = Sum(Convert.ToDouble(p.Item("Superficie"))) _
                                       Select Superficie

                    For Each VARS In u3
                        superficieTotalAM = VARS.ToString()
                    Next

                    iSuperficieTotal = 0
                    iSuperficieTotal = superficieTotalNP + superficieTotalRE + superficieTotalAM

                    Dim dataTableIntervalos As DataView = New DataView(dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica_Intervalos"))
                    ' The intervals are half-open: superficie_min <= total < superficie_max.
                    ' Example: with intervals 0-500 and 500-1000, a total of 500 takes the second
                    ' one.
                    dataTableIntervalos.RowFilter = "Id_uso='" & vdrowDataRow.Item("Id_Uso") & "' AND superficie_min <= '" & iSuperficieTotal & "' AND superficie_max > '" & iSuperficieTotal & "'"

                    ' If no interval covers the total, row 0 does not exist. The error is logged
                    ' and rethrown as LogSavedException, and the whole calculation stops.
                    Dim iId_grupo As Integer = CInt(dataTableIntervalos(0).Item("id_grupo"))
                    Dim cu_Min As Double = CDbl(dataTableIntervalos(0).Item("CuMin"))
                    Dim nombreGrupo As String = CStr(dataTableIntervalos(0).Item("nombre_grupo"))
                    Dim CorteOrigen As Double = CDbl(dataTableIntervalos(0).Item("CorteOrigen"))
                    Dim Pendiente As Double = CDbl(dataTableIntervalos(0).Item("Pendiente"))

                    ' The values follow the column order of Complejidad_Supervision_Uso set in
                    ' InicializarDataSetCalculos. Changing one of them means changing both places.
                    dSetCalculos.Tables("Complejidad_Supervision_Uso").Rows.Add(vdrowDataRow.Item("Id_Uso"), iId_grupo, cu_Min, CorteOrigen, Pendiente, nombreGrupo, False, iSuperficieTotal, superficieTotalNP, superficieTotalRE, superficieTotalAM)

                Next
                'Una vez disponemos del usoTemporal con las superficies agrupadas por grupos
                'seleccionamos el máximo de aquella superficie de uso que por Cu mínimo ha de ser tomado (contiene la máxima superficie)
                'Las superficies inferiores del mismo grupo serán absorvidas por la superficie del Uso tomado como máximo
                'Seleccionadas las unidades computables mayores para facilitar los cálculos.
                'Para ello:
                Dim dtUsosTemp As New DataTable

                Dim rowUsosTemp As DataRow

                ' These are the distinct groups present in the current data. Every group gets
                ' exactly one row in the grouped table.
                dtUsosTemp = New DataView(dSetCalculos.Tables("Complejidad_Supervision_Uso")).ToTable(True, New String() {"id_grupo"})
                Dim dDatosCu As New DataTable 'TABLA que aglutina los grupos de uso y la máxima superficie existente


                dDatosCu.Columns.Add("id_grupo", GetType(Integer))
                dDatosCu.Columns.Add("maximo", GetType(Double))

                For Each fila In dtUsosTemp.Rows

                    'Selecciona las filas de la tabla de uso que tienen el id_grupo

                    Dim qMax As Object = From r In dSetCalculos.Tables("Complejidad_Supervision_Uso").AsEnumerable() _
                                         Where r.Item("Id_Grupo") = fila.Item("Id_Grupo") _
                                         Group By id_Grupo = r.Item("Id_grupo") _
                                         Into CuMaxMinimoGrupo = Max(Convert.ToDouble(r.Item("Superficie_Total"))) _
                                         Select CuMaxMinimoGrupo

                    ' dDatosCu keeps the largest use surface of each group. The next loop uses it
                    ' to choose which use supplies the group's coefficients.
                    For Each VARS In qMax
                        dDatosCu.Rows.Add(fila.Item("Id_Grupo"), VARS.ToString)
                    Next

                Next

                Dim iPosi As Integer
                Dim iIdGrupo As Integer
                Dim superficieTotalUso As Double
                Dim dataView As DataView

                For iPosi = 0 To dSetCalculos.Tables("Complejidad_Supervision_Uso").Rows.Count - 1

                    iIdGrupo = dSetCalculos.Tables("Complejidad_Supervision_Uso").Rows(iPosi).Item("id_grupo")
                    superficieTotalUso = dSetCalculos.Tables("Complejidad_Supervision_Uso").Rows(iPosi).Item("Superficie_Total")
                    dataView = New DataView(dDatosCu)
                    dataView.RowFilter = "id_grupo='" & iIdGrupo & "' AND maximo='" & superficieTotalUso & "'"

                    ' Only the first row in table order that matches the group maximum is flagged.
                    ' A later row with the same surface sees one already flagged and gets False,
                    ' so ties are decided by row order.
                    If dataView.Count > 0 And dSetCalculos.Tables("Complejidad_Supervision_Uso").Select("id_grupo='" & iIdGrupo & "' AND Es_Uso_MaximaSuperficie='True'").Count = 0 Then
                        dSetCalculos.Tables("Complejidad_Supervision_Uso").Rows(iPosi).Item("Es_Uso_MaximaSuperficie") = True
                    Else
                        dSetCalculos.Tables("Complejidad_Supervision_Uso").Rows(iPosi).Item("Es_Uso_MaximaSuperficie") = False
                    End If
                Next


                'Calculamos Co
                Calcula_Co()

                Dim idGrupoAgrupado As Integer

                'Tenemos dusotemp estable y la tabla de calculos ya preparada 
                For Each rowUsosTemp In dtUsosTemp.Rows

                    Dim dataHijo As New DataView(dSetCalculos.Tables("Complejidad_Supervision_Uso"))
                    dataHijo.RowFilter = "id_grupo='" & rowUsosTemp.Item("id_grupo") & "'"

                    Dim superficieTotal As Double = 0
                    Dim superficieTotalNP As Double = 0
                    Dim superficieTotalRE As Double = 0
                    Dim superficieTotalAM As Double = 0

                    Dim nombreGrupo As String = ""
                    Dim cu_Min As Double = 0
                    Dim CorteOrigen As Double = 0
                    Dim Pendiente As Double = 0

                    'Recopiamos la complejidad de todos los usos que forman parte del grupo
                    For Each rowGrupo As DataRow In dataHijo.ToTable.Rows
                        idGrupoAgrupado = CInt(rowGrupo.Item("id_grupo"))
                        ' The group name is taken from the last row read for the group.
                        nombreGrupo = rowGrupo.Item("Uso")
                        superficieTotalNP = superficieTotalNP + (rowGrupo.Item("superficie_NP"))
                        superficieTotalRE = superficieTotalRE + (rowGrupo.Item("superficie_RE"))
                        superficieTotalAM = superficieTotalAM + (rowGrupo.Item("superficie_AM"))
                        superficieTotal = superficieTotalNP + superficieTotalRE + superficieTotalAM
                        'Obtenemos los coeficientes del grupo
                        If (rowGrupo.Item("Es_Uso_MaximaSuperficie") = True) Then
                            cu_Min = CDbl(rowGrupo.Item("Cu_Min"))
                            CorteOrigen = CDbl(rowGrupo.Item("CorteOrigen"))
                            Pendiente = CDbl(rowGrupo.Item("Pendiente"))
                        End If

                    Next

                    Dim complejidadTotalUso As Double = 0
                    Dim complejidadNP As Double = 0
                    Dim complejidadRE As Double = 0
                    Dim complejidadAM As Double = 0

                    Dim Cu_Menor As Double = 0
                    Dim Cu_RE_AM As Double = 0

                    'Bivalencia de calculo clase-uso
                    If superficieTotalNP > 0 And superficieTotalAM + superficieTotalRE > 0 Then

                        ' When a group has new-build surface together with reform or AM surface,
                        ' the new-build part is moved into AM. It is then charged on the slope
                        ' without the Cu minimum, and the group falls into exactly one of the
                        ' branches below. Example: NP 200, RE 100, AM 0 becomes NP 0, RE 100, AM
                        ' 200 and goes to the "Reforma y AM" branch.
                        superficieTotalAM = superficieTotalAM + superficieTotalNP
                        superficieTotalNP = 0.0#
                    End If

                    'Solo superficies AM
                    If superficieTotalNP + superficieTotalRE = 0 And superficieTotalAM > 0 Then
                        ' AM surface alone is charged on the line with no Cu minimum, using the
                        ' new-build Co.
                        Cu_Menor = Calcula_Cu_Superficie_Uso(superficieTotalAM, CorteOrigen, Pendiente, False, 0)
                        complejidadAM = cCo_Nueva_Planta * Cu_Menor
                    End If

                    'Solo Nueva Planta
                    If superficieTotalRE + superficieTotalAM = 0 And superficieTotalNP > 0 Then
                        ' New build alone is charged with the group minimum applied, using the
                        ' new-build Co.
                        Cu_Menor = Calcula_Cu_Superficie_Uso(superficieTotalNP, CorteOrigen, Pendiente, True, cu_Min)
                        complejidadNP = cCo_Nueva_Planta * Cu_Menor
                    End If

                    'Solo Reforma
                    If superficieTotalNP + superficieTotalAM = 0 And superficieTotalRE > 0 Then
                        ' Reform alone is charged with the group minimum applied, using the reform
                        ' Co.
                        Cu_RE_AM = Calcula_Cu_Superficie_Uso(superficieTotalRE, CorteOrigen, Pendiente, True, cu_Min)
                        complejidadRE = cCo_Reforma * Cu_RE_AM
                    End If

                    'Reforma y AM
                    If superficieTotalAM > 0 And superficieTotalRE > 0 Then
                        Cu_Menor = Calcula_Cu_Superficie_Uso(superficieTotalAM, CorteOrigen, Pendiente, False, 0)

                        Cu_RE_AM = Calcula_Cu_Superficie_Uso(superficieTotalRE, CorteOrigen, Pendiente, True, cu_Min)
                        ' In the mixed case the AM part already includes the intercept, so it is
                        ' taken off the reform Cu to count it only once. Example with Pendiente
                        ' 0.01, CorteOrigen 20, Cu_Min 0 and both Co equal to 1: AM 300 gives 23,
                        ' RE 100 gives 21 - 20 = 1, and the group total is 24. If Cu_Min raised
                        ' the reform Cu, the intercept is taken off that minimum.
                        Cu_RE_AM = Cu_RE_AM - CorteOrigen
                        complejidadAM = cCo_Nueva_Planta * Cu_Menor
                        complejidadRE = cCo_Reforma * Cu_RE_AM

                    End If

                    ' If a group has no surface at all, no branch runs and its complexity is 0.
                    complejidadTotalUso = complejidadNP + complejidadRE + complejidadAM

                    ' The values follow the column order of Complejidad_Supervision_Uso_Agrupado
                    ' set in InicializarDataSetCalculos.
                    dSetCalculos.Tables("Complejidad_Supervision_Uso_Agrupado").Rows.Add(idGrupoAgrupado, cu_Min, CorteOrigen, Pendiente, nombreGrupo, superficieTotal, superficieTotalNP, superficieTotalRE, superficieTotalAM, complejidadTotalUso, complejidadNP, complejidadRE, complejidadAM)

                Next

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

    Private Sub Calcula_Ce()
        Try

            If Not dSetDatosACalcular Is Nothing Then
                ' Ce is always 1 in this version of the calculation. The value depends only on
                ' input data being present.
                cCe_Documento = 1
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub

    Private Sub Calcula_Co()
        Try
            If bTipo_Obra_Edificacion Then

                ' The new-build Co is always 1.
                cCo_Nueva_Planta = 1.0#

                If bTipo_Obra_Edificacion_Obra_Nueva Then
                    cCo_Nueva_Planta = 1.0#
                End If

                If bTipo_Obra_Edificacion_Reforma_Completa Then
                    ' A complete reform uses a fixed Co of 1.05. When neither reform flag is set,
                    ' cCo_Reforma keeps its earlier value.
                    cCo_Reforma = 1.05
                Else
                    If bTipo_Obra_Edificacion_Reforma_Parcial Then
                        ' For a partial reform, Co is the sum of the percentages that
                        ' Calcula_Co_Reforma_Parcial returns, not divided by 100.
                        cCo_Reforma = Calcula_Co_Reforma_Parcial()
                    End If
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub

    Private Sub Calcula_Cd()
        Try

            Dim dcd As Double

            ' A fixed-complexity type gets Cd 0, so only its fixed value counts.
            If cTipo_Documento_EsComplejidad_Fija = False Then
                dcd = cTipo_Documento_Cd_Porcentaje
            Else
                dcd = 0
            End If

            If bTipo_Documento_Nuevo_Documento = False Then
                ' Any document that is not new keeps Cd only when it is a modification that
                ' affects the building and is substantial. All other modifications get 0.
                If (bTipo_Documento_Modificaciones_Ya_Visado And bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion And bTipo_Documento_Modificaciones_Ya_Visado_Afectan_Edificacion_Sustanciales) = False Then
                    dcd = 0
                End If

            End If

            ' Until this line the field holds the stored percentage, and after it the field holds
            ' a fraction. Example: 80 becomes 0.8. Setting Identificador_Documento reloads the
            ' percentage.
            cTipo_Documento_Cd = dcd / 100

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub

    Private Sub Calcula_Complejidad_DocumentacionYaVisada(ByVal complejidadTotal As Double)
        Try

            Dim rowDataRow As DataRow
            Dim dComplejidadYaVisada As Double
            Dim dComplejidadCalculadoTemp As Double


            ' Ids missing from Tipos_Documentacion_Parcial are skipped. A repeated id is counted
            ' once per row.
            If dSetDatosACalcular.Tables("DocumentacionParcialPreviamenteVisada") IsNot Nothing Then
                For Each rowDataRow In dSetDatosACalcular.Tables("DocumentacionParcialPreviamenteVisada").Rows
                    'Comprobamos la documentación
                    If dSetTipos.Tables("Tipos_Documentacion_Parcial").Select("Id_Documentacion_Parcial='" & rowDataRow.Item("Id_Documentacion_Parcial") & "'").Count = 1 Then
                        Dim porcentajeTempo As Double = 0.0#
                        Dim maximoTempo As Double = 9999999
                        Dim complejidadParcial As Double = 0.0#

                        porcentajeTempo = dSetTipos.Tables("Tipos_Documentacion_Parcial").Select("Id_Documentacion_Parcial='" & rowDataRow.Item("Id_Documentacion_Parcial") & "'")(0).Item("Porcentaje")
                        maximoTempo = dSetTipos.Tables("Tipos_Documentacion_Parcial").Select("Id_Documentacion_Parcial='" & rowDataRow.Item("Id_Documentacion_Parcial") & "'")(0).Item("Maximo")

                        ' Each part is a percentage of the total it receives, capped by its
                        ' Maximo. Example: total 200 and 25% give 50, and a Maximo of 40 leaves
                        ' 40.
                        complejidadParcial = (complejidadTotal * porcentajeTempo) / 100

                        If complejidadParcial > maximoTempo Then
                            complejidadParcial = maximoTempo
                        End If

                        dComplejidadCalculadoTemp += complejidadParcial
                    End If
                Next
            End If

            dComplejidadYaVisada = dComplejidadCalculadoTemp
            cComplejidadDocumentacionYaVisada = dComplejidadYaVisada

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub

    Private Function Calcula_Co_Reforma_Parcial() As Double
        Try
            Dim rowDataRow As DataRow
            Dim dPorcentaje_Sin_Cambio_Uso As Double
            Dim dPorcentaje_Sin_Cambio_Uso_Uso_Comun As Double
            Dim dPorcentaje_Obras_Sin_Cambio_Uso As Double

            dPorcentaje_Sin_Cambio_Uso_Uso_Comun = 0
            dPorcentaje_Obras_Sin_Cambio_Uso = 0

            If dSetDatosACalcular.Tables("ReformasParciales") IsNot Nothing Then
                ' Each selected reform adds its own Porcentaje_Sin_Cambio_Uso. The Comun and
                ' Comun_Obras lookups read row 0 without a count check, so every selected id,
                ' including the installations one, must exist in TIPOS_Reformas_Parciales or the
                ' lookup throws.
                For Each rowDataRow In dSetDatosACalcular.Tables("ReformasParciales").Rows


                    ' The installations reform takes its percentage from the selected installation
                    ' items instead of from its own row. If it is selected twice, those items are
                    ' added twice.
                    If rowDataRow.Item("Id_Reforma_Parcial") = IDENTIFICADOR_REFORMA_PARCIAL_INSTALACIONES Then
                        'Obtenemos el porcentaje 
                        dPorcentaje_Sin_Cambio_Uso = dPorcentaje_Sin_Cambio_Uso + Calcula_Porcentaje_Co_Reforma_Parcial_Instalaciones()

                    Else
                        ' An id that is not in the type table adds nothing to the sum.
                        If dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'").Count = 1 Then
                            dPorcentaje_Sin_Cambio_Uso = dPorcentaje_Sin_Cambio_Uso + dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'")(0).Item("Porcentaje_Sin_Cambio_Uso")

                        End If


                    End If

                    'Buscamos el coeficiente comun de las reformas parciales, si lo hubiera.
                    'Deriva del AM, pero sólo de las reformas parciales, de las modificaciones no valía sumar nunca nada aquí.
                    'ES SOLO LA PARTE DE REFORMAS, no de las modificaciones que NO la incorporarán
                    'Se toma el comun mayor de todas las reformas parciales
                    If dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'")(0).Item("Comun") > dPorcentaje_Sin_Cambio_Uso_Uso_Comun Then
                        dPorcentaje_Sin_Cambio_Uso_Uso_Comun = dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'")(0).Item("Comun")
                    End If

                    'Buscamos el coeficiente comun de obras de las reformas parciales, si lo hubiera.
                    'Deriva del AM, pero sólo de las reformas parciales, de las modificaciones no valía sumar nunca nada aquí.
                    'ES SOLO LA PARTE DE REFORMAS, no de las modificaciones que NO la incorporarán
                    If dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'")(0).Item("Comun_Obras") > dPorcentaje_Obras_Sin_Cambio_Uso Then
                        dPorcentaje_Obras_Sin_Cambio_Uso = dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'")(0).Item("Comun_Obras")
                    End If


                Next
            End If

            ' Only the largest Comun and the largest Comun_Obras among the selected reforms are
            ' added, once each. Example: percentages 10 and 15, Comun 2 and 5, Comun_Obras 3 and 1
            ' give 25 + 5 + 3 = 33.
            dPorcentaje_Sin_Cambio_Uso = dPorcentaje_Sin_Cambio_Uso + dPorcentaje_Sin_Cambio_Uso_Uso_Comun + dPorcentaje_Obras_Sin_Cambio_Uso


            Calcula_Co_Reforma_Parcial = dPorcentaje_Sin_Cambio_Uso

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Function

    Private Function Calcula_Porcentaje_Co_Reforma_Parcial_Instalaciones() As Double
        Try
            Dim rowDataRow As DataRow
            Dim dPorcentaje_Sin_Cambio_Uso As Double

            ' This adds the Porcentaje_Sin_Cambio_Uso of every selected installation item that is
            ' known to the type table. With none selected the result is 0.
            If dSetDatosACalcular.Tables("ReformasParcialesInstalaciones") IsNot Nothing Then
                For Each rowDataRow In dSetDatosACalcular.Tables("ReformasParcialesInstalaciones").Rows
                    'Obtenemos el porcentaje 
                    If dSetTipos.Tables("TIPOS_Reformas_Parciales_Instalaciones").Select("Id_Reforma_Parcial_Instalacion='" & rowDataRow.Item("Id_Reforma_Parcial_Instalacion") & "'").Count = 1 Then
                        dPorcentaje_Sin_Cambio_Uso = dPorcentaje_Sin_Cambio_Uso + dSetTipos.Tables("TIPOS_Reformas_Parciales_Instalaciones").Select("Id_Reforma_Parcial_Instalacion='" & rowDataRow.Item("Id_Reforma_Parcial_Instalacion") & "'")(0).Item("Porcentaje_Sin_Cambio_Uso")
                    End If
                Next
            End If


            Calcula_Porcentaje_Co_Reforma_Parcial_Instalaciones = dPorcentaje_Sin_Cambio_Uso

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Function

    Private Function Calcula_Cu_Superficie_Uso(ByVal superficie As Double, ByVal CorteOrigen As Double, ByVal pendiente As Double, ByVal bAplicarMinimo As Boolean, ByVal CuMinimo As Double) As Double
        Try
            Calcula_Cu_Superficie_Uso = 0.0#
            If superficie <> 0 Then
                ' Cu grows linearly with the surface. Example: Pendiente 0.01, superficie 500 and
                ' CorteOrigen 20 give 25. With bAplicarMinimo and CuMinimo 30 the result is 30. A
                ' zero surface returns 0 even when a minimum is requested, so an empty part adds
                ' nothing.
                Calcula_Cu_Superficie_Uso = (pendiente * superficie) + CorteOrigen
                If bAplicarMinimo = True And Calcula_Cu_Superficie_Uso < CuMinimo Then
                    Calcula_Cu_Superficie_Uso = CuMinimo
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Function

    Private Sub UsosDistintosComputablesEdificacion()
        Try
            Dim iUsos As Integer = 0
            Dim dUsos As New DataTable
            Dim row As DataRow

            If dSetDatosCalculo.Tables("Complejidad_Supervision_Uso") IsNot Nothing Then
                dUsos = dSetDatosCalculo.Tables("Complejidad_Supervision_Uso").Copy
            End If

            'Contamos las superficies de nueva planta
            If Not dUsos Is Nothing AndAlso Not dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica") Is Nothing Then

                For Each row In dUsos.Select("Superficie_Nueva_Planta>0")
                    'Buscamos el uso en la lista de usos_supervision_tecnica
                    If dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica").Select("Id_Uso='" & row.Item("Id_Uso") & "' AND uso_edificacion=1").Count > 0 Then
                        iUsos = iUsos + 1
                    End If
                Next

            End If
            If iUsos = 0 Then iUsos = 1

            Me.UsosDistintos_Nueva_Planta = iUsos


            'Contamos las superficies de reforma
            iUsos = 0
            If Not dUsos Is Nothing AndAlso Not dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica") Is Nothing Then

                For Each row In dUsos.Select("Superficie_Reforma>0")
                    'Buscamos el uso en la lista de usos_supervision_tecnica
                    If dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica").Select("Id_Uso='" & row.Item("Id_Uso") & "' AND uso_edificacion=1").Count > 0 Then
                        iUsos = iUsos + 1
                    End If
                Next

            End If
            If iUsos = 0 Then iUsos = 1

            Me.UsosDistintos_Reforma = iUsos

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Sum of Dificultad_Fija for the selected partial reforms. It applies only to building work
    ''' that is a partial reform and neither new build nor complete reform. Ids missing from the
    ''' type table are ignored.
    ''' </summary>
    Private Function ComplejidadSoloReformasParcialesFijas() As Double
        Try
            Dim rowDataRow As DataRow
            Dim dComplejidadCalculadoTemp As Double
            Dim bEsTipoDeObraCorrecto As Boolean

            bEsTipoDeObraCorrecto = True

            If Me.bTipo_Obra_Edificacion Then
                If Not Me.bTipo_Obra_Edificacion_Obra_Nueva And Not Me.bTipo_Obra_Edificacion_Reforma_Completa And Me.bTipo_Obra_Edificacion_Reforma_Parcial Then
                    If dSetDatosACalcular.Tables("ReformasParciales") IsNot Nothing Then
                        For Each rowDataRow In dSetDatosACalcular.Tables("ReformasParciales").Rows
                            If dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'").Count = 1 Then
                                If Not IsDBNull(dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'")(0).Item("Dificultad_Fija")) Then
                                    dComplejidadCalculadoTemp = dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'")(0).Item("Dificultad_Fija")
                                Else
                                    ' If any selected reform has no fixed difficulty, the whole
                                    ' sum is set to 0 below. The calculation then goes through the
                                    ' surfaces instead.
                                    bEsTipoDeObraCorrecto = False
                                End If
                                ComplejidadSoloReformasParcialesFijas = ComplejidadSoloReformasParcialesFijas + dComplejidadCalculadoTemp
                            End If
                        Next
                    End If
                End If
            End If

            If bEsTipoDeObraCorrecto = False Then
                ComplejidadSoloReformasParcialesFijas = 0.0#
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Function

    Private Function Calcula_Complejidad_Elementos_Singulares(ByVal complejidadTotalEdificacion As Double) As Double
        Try
            'Buscamos y calculamos todos los elementos singulares del proyecto

            'Buscamos el elemento singular de MAYOR COMPLEJIDAD INTRÍNSECA y obtenemos su complejidad.
            'Los ordenamos de mayor a menor en un DataTable.
            'Si la complejidad de la edificación no supera la del elemento de mayor complejidad, éste se suma completo;
            'en otro caso, y para el resto de elementos singulares, se suma su complejidad multiplicada por el
            'porcentaje de aplicación de otros elementos singulares.

            Dim dTablaTempComplejidades As New DataTable("complejidadesParaOrdenar")
            Dim dColumnaId_Elemento_Singular As New DataColumn("Id_Elemento_Singular", GetType(Integer))
            ' The Complejidad column is typed Integer, so each Porcentaje is converted to a whole
            ' number when the row is added.
            Dim dColumnaComplejidad As New DataColumn("Complejidad", GetType(Integer))


            dTablaTempComplejidades.Columns.Add(dColumnaId_Elemento_Singular)
            dTablaTempComplejidades.Columns.Add(dColumnaComplejidad)


            If dSetDatosACalcular.Tables("ElementosSingulares") IsNot Nothing Then

                For Each rowDataRow As DataRow In dSetDatosACalcular.Tables("ElementosSingulares").Rows

                    ' Ids missing from TIPOS_Elementos_Singulares are skipped. A repeated element
                    ' is counted once per row.
                    If dSetTipos.Tables("TIPOS_Elementos_Singulares").Select("Id_Elemento_Singular='" & rowDataRow.Item("Id_Elemento_Singular") & "'").Count = 1 Then

                        Dim dComplejidadIntrinsecaElementosSingulares As Double = 0.0#

                        dComplejidadIntrinsecaElementosSingulares = dSetTipos.Tables("TIPOS_Elementos_Singulares").Select("Id_Elemento_Singular='" & rowDataRow.Item("Id_Elemento_Singular") & "'")(0).Item("Porcentaje")
                        dTablaTempComplejidades.Rows.Add(rowDataRow.Item("Id_Elemento_Singular"), dComplejidadIntrinsecaElementosSingulares)

                    End If

                Next

            End If

            Dim dVistaTemporalOrdenadaComplejidades As New DataView(dTablaTempComplejidades)
            ' Sorting by complexity, highest first, puts the highest element at position 0, and
            ' only that element can count in full.
            dVistaTemporalOrdenadaComplejidades.Sort = "Complejidad DESC"

            Dim iPos As Integer
            Dim cComplejidadTotalDeClculoSin100 As Double

            For iPos = 0 To dVistaTemporalOrdenadaComplejidades.Count - 1

                If iPos = 0 Then
                    ' The highest element counts in full only when the building complexity does
                    ' not exceed it. Every other element is scaled by the application percentage.
                    ' Example: elements 30 and 20 with coefficient 0.5 give 30 + 10 = 40 for a
                    ' building complexity of 25, and 15 + 10 = 25 for 50. With no elements the
                    ' result is 0.
                    If complejidadTotalEdificacion <= dVistaTemporalOrdenadaComplejidades.Item(iPos)("complejidad") Then
                        cComplejidadTotalDeClculoSin100 += dVistaTemporalOrdenadaComplejidades.Item(iPos)("complejidad")
                    Else
                        cComplejidadTotalDeClculoSin100 += coef_Porcentaje_Aplicacion_Otros_Elementos_Singulares * dVistaTemporalOrdenadaComplejidades.Item(iPos)("complejidad")
                    End If

                Else
                    cComplejidadTotalDeClculoSin100 += coef_Porcentaje_Aplicacion_Otros_Elementos_Singulares * dVistaTemporalOrdenadaComplejidades.Item(iPos)("complejidad")
                End If
            Next

            Calcula_Complejidad_Elementos_Singulares = cComplejidadTotalDeClculoSin100
            Me.cComplejidadElementosSingulares = Calcula_Complejidad_Elementos_Singulares

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Function

    Private Function EsCasoVariasViviendasUnifamiliares() As Boolean
        Try
            Dim bResultado As Boolean = False

            'Hay que tener en cuenta DOS condiciones para que el resultado de la función sea True:
            '1) Que el total de complejidad entre elementos de proyecto sea MENOR que la Complejidad del tipo de obra de "vivienda unifamiliar" calculada para una vivienda
            'aislada. En caso que sea complejidad fija se establece una única complejidad para la obra nueva de cubre, fachada y estructura
            '2) NO se sea tipo de obra: MEDIA UNIFAMILIAR, SOLO ESTRUCTURA  o Solo Cubierta y Fachada.

            Return bResultado

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Function

    ''' <summary>
    ''' This does the same sum as ComplejidadSoloReformasParcialesFijas. A non-zero result makes
    ''' Tipo_Documento_Requiere_Superficies return False.
    ''' </summary>
    Private Function ComplejidadSoloFachadaYCubierta() As Double
        Try

            'Determinamos si el cálculo requiere incluir superficies de plantas constructivas
            'basado en elementos de estructura o en elementos singulares considerados como superficies
            'En caso de elementos singulares se suponen elementos lineizados, por lo que es estructura
            'obligatoriamente
            '***********************************************************************************************
            Dim rowDataRow As DataRow
            Dim dComplejidadCalculadoTemp As Double
            Dim bEsTipoDeObraCorrecto As Boolean

            bEsTipoDeObraCorrecto = True

            If Me.bTipo_Obra_Edificacion Then
                If Not Me.bTipo_Obra_Edificacion_Obra_Nueva And Not Me.bTipo_Obra_Edificacion_Reforma_Completa And Me.bTipo_Obra_Edificacion_Reforma_Parcial Then
                    If dSetDatosACalcular.Tables("ReformasParciales") IsNot Nothing Then
                        For Each rowDataRow In dSetDatosACalcular.Tables("ReformasParciales").Rows
                            If dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'").Count = 1 Then
                                If Not IsDBNull(dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'")(0).Item("Dificultad_Fija")) Then
                                    dComplejidadCalculadoTemp = dSetTipos.Tables("TIPOS_Reformas_Parciales").Select("Id_Reforma_Parcial='" & rowDataRow.Item("Id_Reforma_Parcial") & "'")(0).Item("Dificultad_Fija")
                                Else
                                    bEsTipoDeObraCorrecto = False
                                End If
                                ComplejidadSoloFachadaYCubierta += dComplejidadCalculadoTemp
                            End If
                        Next
                    End If
                End If
            End If

            If bEsTipoDeObraCorrecto = False Then
                ComplejidadSoloFachadaYCubierta = 0.0#
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try

    End Function
#End Region

#Region "Inicialización de estructura a calcular "
    ''' <summary>
    ''' Procedimiento que inicializa la estructura de datos a calcular según la descomposición documental
    ''' fijada de un documento conforme a la propia definición de documentos de la coagc
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InicializarDataSetDatosACalcular()
        Try

            ' Callers fill these tables before calculating. The calculation looks them up by these
            ' exact table and column names.
            dSetDatosACalcular = New DataSet

            'Tabla de Superficies
            Dim _dTableSuperficies As New DataTable("Superficies")
            Dim _Id_Tipo_Planta As New DataColumn("Id_Tipo_Planta", GetType(Integer))
            Dim _Nivel As New DataColumn("Nivel", GetType(String))
            ' Es_Reforma and Es_Sup_No_Requiere_Rev_Normativa are read as 0 or 1 in the grouping
            ' queries. Any other value leaves the row out of NP, RE and AM.
            Dim _Es_Reforma As New DataColumn("Es_Reforma", GetType(Integer))
            Dim _Es_Sup_No_Requiere_Rev_Normativa As New DataColumn("Es_Sup_No_Requiere_Rev_Normativa", GetType(Integer))
            ' Only values above 1 trigger the repeated-floor increase.
            Dim _Numero_Plantas As New DataColumn("Numero_Plantas", GetType(Integer))
            Dim _Id_Uso As New DataColumn("Id_Uso", GetType(Integer))
            Dim _Superficie As New DataColumn("Superficie", GetType(Double))


            _dTableSuperficies.Columns.Add(_Id_Tipo_Planta)
            _dTableSuperficies.Columns.Add(_Nivel)
            _dTableSuperficies.Columns.Add(_Es_Reforma)
            _dTableSuperficies.Columns.Add(_Es_Sup_No_Requiere_Rev_Normativa)
            _dTableSuperficies.Columns.Add(_Numero_Plantas)
            _dTableSuperficies.Columns.Add(_Id_Uso)
            _dTableSuperficies.Columns.Add(_Superficie)

            If dSetDatosACalcular IsNot Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("Superficies") Then
                    dSetDatosACalcular.Tables.Add(_dTableSuperficies)
                End If
            End If


            'Tabla de Elementos Singulares
            Dim _dTableElementosSingulares As New DataTable("ElementosSingulares")
            Dim _ElementosSingulares As New DataColumn("Id_Elemento_Singular", GetType(Integer))

            _dTableElementosSingulares.Columns.Add(_ElementosSingulares)

            If dSetDatosACalcular IsNot Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("ElementosSingulares") Then
                    dSetDatosACalcular.Tables.Add(_dTableElementosSingulares)
                End If
            End If

            'Tabla de Documentación Parcial Previa Visada
            Dim _dTableDocumentacionParcialPreviamenteVisada As New DataTable("DocumentacionParcialPreviamenteVisada")
            Dim _Id_Documentacion_Parcial As New DataColumn("Id_Documentacion_Parcial", GetType(Integer))

            _dTableDocumentacionParcialPreviamenteVisada.Columns.Add(_Id_Documentacion_Parcial)

            If dSetDatosACalcular IsNot Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("DocumentacionParcialPreviamenteVisada") Then
                    dSetDatosACalcular.Tables.Add(_dTableDocumentacionParcialPreviamenteVisada)
                End If
            End If


            'Tabla de Reformas Parciales
            Dim _dTableReformasParciales As New DataTable("ReformasParciales")
            Dim _Id_Reforma_Parcial As New DataColumn("Id_Reforma_Parcial", GetType(Integer))

            _dTableReformasParciales.Columns.Add(_Id_Reforma_Parcial)

            If dSetDatosACalcular IsNot Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("ReformasParciales") Then
                    dSetDatosACalcular.Tables.Add(_dTableReformasParciales)
                End If
            End If

            'Tabla de Reformas Parciales Instalaciones
            Dim _dTableReformasParcialesInstalaciones As New DataTable("ReformasParcialesInstalaciones")
            Dim _Id_Reforma_Parcial_Instalacion As New DataColumn("Id_Reforma_Parcial_Instalacion", GetType(Integer))

            _dTableReformasParcialesInstalaciones.Columns.Add(_Id_Reforma_Parcial_Instalacion)

            If dSetDatosACalcular IsNot Nothing Then
                If Not dSetDatosACalcular.Tables.Contains("ReformasParcialesInstalaciones") Then
                    dSetDatosACalcular.Tables.Add(_dTableReformasParcialesInstalaciones)
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

    ''' <summary>
    ''' Procedimiento que inicializa la estructura de datos de salida
    ''' y almacenará todos los valores coeficientes y parciales que formarán parte del cálculo global del documento de la coagc
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InicializarDataSetCalculos()
        Try

            ' These output tables are created once and reused. Calcula_Cu clears the per-use table
            ' itself, and Reinicia_Parametros_Calculo clears the grouped one.
            dSetCalculos = New DataSet

            'Tablas de cálculo para la Edificación
            Dim _dTableCalculos As New DataTable("Complejidad_Supervision_Uso")
            Dim _dTableCalculosAgrupado As New DataTable("Complejidad_Supervision_Uso_Agrupado")

            Dim cUso As New DataColumn("Id_Uso", GetType(Integer))
            Dim cId_Grupo As New DataColumn("Id_Grupo", GetType(Integer))
            Dim cCu_Min As New DataColumn("Cu_Min", GetType(Double))
            Dim cCorteOrigen As New DataColumn("CorteOrigen", GetType(Double))
            Dim cPendiente As New DataColumn("Pendiente", GetType(Double))
            Dim cDescripcion_Grupo As New DataColumn("Uso", GetType(String))
            Dim cEs_Uso_MaximaSuperficie_Grupo As New DataColumn("Es_Uso_MaximaSuperficie", GetType(Boolean))
            cEs_Uso_MaximaSuperficie_Grupo.DefaultValue = False
            Dim cSuperficie_Total As New DataColumn("Superficie_Total", GetType(Double))
            cSuperficie_Total.DefaultValue = 0
            Dim cSuperficie_Total_NP As New DataColumn("Superficie_NP", GetType(Double))
            cSuperficie_Total_NP.DefaultValue = 0
            Dim cSuperficie_Total_RE As New DataColumn("Superficie_RE", GetType(Double))
            cSuperficie_Total_RE.DefaultValue = 0
            Dim cSuperficie_Total_AM As New DataColumn("Superficie_AM", GetType(Double))
            cSuperficie_Total_AM.DefaultValue = 0

            _dTableCalculos.Columns.Add(cUso)
            _dTableCalculos.Columns.Add(cId_Grupo)
            _dTableCalculos.Columns.Add(cCu_Min)
            _dTableCalculos.Columns.Add(cCorteOrigen)
            _dTableCalculos.Columns.Add(cPendiente)
            _dTableCalculos.Columns.Add(cDescripcion_Grupo)
            _dTableCalculos.Columns.Add(cEs_Uso_MaximaSuperficie_Grupo)
            _dTableCalculos.Columns.Add(cSuperficie_Total)
            _dTableCalculos.Columns.Add(cSuperficie_Total_NP)
            _dTableCalculos.Columns.Add(cSuperficie_Total_RE)
            _dTableCalculos.Columns.Add(cSuperficie_Total_AM)

            If dSetCalculos IsNot Nothing Then
                If Not dSetCalculos.Tables.Contains("Complejidad_Supervision_Uso") Then
                    dSetCalculos.Tables.Add(_dTableCalculos)
                End If
            End If

            ' New column objects are needed because a DataColumn can belong to only one table.
            cUso = New DataColumn("Id_Uso", GetType(Integer))
            cId_Grupo = New DataColumn("Id_Grupo", GetType(Integer))
            cCu_Min = New DataColumn("Cu_Min", GetType(Double))
            cCorteOrigen = New DataColumn("CorteOrigen", GetType(Double))
            cPendiente = New DataColumn("Pendiente", GetType(Double))
            cDescripcion_Grupo = New DataColumn("Uso", GetType(String))
            cEs_Uso_MaximaSuperficie_Grupo = New DataColumn("Es_Uso_MaximaSuperficie", GetType(Boolean))
            cEs_Uso_MaximaSuperficie_Grupo.DefaultValue = False
            cSuperficie_Total = New DataColumn("Superficie_Total", GetType(Double))
            cSuperficie_Total.DefaultValue = 0
            cSuperficie_Total_NP = New DataColumn("Superficie_NP", GetType(Double))
            cSuperficie_Total_NP.DefaultValue = 0
            cSuperficie_Total_RE = New DataColumn("Superficie_RE", GetType(Double))
            cSuperficie_Total_RE.DefaultValue = 0
            cSuperficie_Total_AM = New DataColumn("Superficie_AM", GetType(Double))
            cSuperficie_Total_AM.DefaultValue = 0
            Dim cComplejidad_Uso_Total As New DataColumn("Complejidad_Uso_Total", GetType(Double))
            cComplejidad_Uso_Total.DefaultValue = 0
            Dim cComplejidad_Uso_Total_NP As New DataColumn("Complejidad_Uso_NP", GetType(Double))
            cComplejidad_Uso_Total_NP.DefaultValue = 0
            Dim cComplejidad_Uso_Total_RE As New DataColumn("Complejidad_Uso_RE", GetType(Double))
            cComplejidad_Uso_Total_RE.DefaultValue = 0
            Dim cComplejidad_Uso_Total_AM As New DataColumn("Complejidad_Uso_AM", GetType(Double))
            cComplejidad_Uso_Total_AM.DefaultValue = 0

            _dTableCalculosAgrupado.Columns.Add(cId_Grupo)
            _dTableCalculosAgrupado.Columns.Add(cCu_Min)
            _dTableCalculosAgrupado.Columns.Add(cCorteOrigen)
            _dTableCalculosAgrupado.Columns.Add(cPendiente)
            _dTableCalculosAgrupado.Columns.Add(cDescripcion_Grupo)
            _dTableCalculosAgrupado.Columns.Add(cSuperficie_Total)
            _dTableCalculosAgrupado.Columns.Add(cSuperficie_Total_NP)
            _dTableCalculosAgrupado.Columns.Add(cSuperficie_Total_RE)
            _dTableCalculosAgrupado.Columns.Add(cSuperficie_Total_AM)
            _dTableCalculosAgrupado.Columns.Add(cComplejidad_Uso_Total)
            _dTableCalculosAgrupado.Columns.Add(cComplejidad_Uso_Total_NP)
            _dTableCalculosAgrupado.Columns.Add(cComplejidad_Uso_Total_RE)
            _dTableCalculosAgrupado.Columns.Add(cComplejidad_Uso_Total_AM)

            If dSetCalculos IsNot Nothing Then
                If Not dSetCalculos.Tables.Contains("Complejidad_Supervision_Uso_Agrupado") Then
                    dSetCalculos.Tables.Add(_dTableCalculosAgrupado)
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Función que informa el contenido del dataset de datos de entrada para sanear cambios de tipos
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ActualizarDataSetDatosACalcularDatosAnteriores()
        Try

            Dim dTableInfo As DataTable
            Dim oHashClaveValor As Hashtable
            Dim iRow As Integer
            Dim iSubRow As Integer
            Dim rRowOrigen As DataRow
            Dim iIdOrigen As Integer
            Dim iSection As Integer
            Dim rRowDestino As DataRow

            oHashClaveValor = New Hashtable

            If dSetDatosACalcular IsNot Nothing Then
                'Comprobamos las reformas para sanearlas
                'Por un lado hay que sanitizar identificadores de reformas parciales superados y obsoletos.
                dTableInfo = dTableTiposReformas_Parciales
                ' Selected partial-reform ids that have been replaced are mapped to their
                ' replacement through the equivalencias_anterior column of the type table.
                For iRow = 0 To dSetDatosACalcular.Tables("ReformasParciales").Rows.Count - 1
                    rRowOrigen = dSetDatosACalcular.Tables("ReformasParciales").Rows(iRow)
                    iIdOrigen = rRowOrigen.Item("id_reforma_parcial")

                    For iSubRow = 0 To dSetTipos.Tables("TIPOS_Reformas_Parciales").Rows.Count - 1
                        rRowDestino = dSetTipos.Tables("TIPOS_Reformas_Parciales").Rows(iSubRow)
                        ' A match means the type row lists this old id after a "|" in
                        ' equivalencias_anterior.
                        If Not IsDBNull(rRowDestino.Item("equivalencias_anterior")) AndAlso Array.IndexOf(rRowDestino.Item("equivalencias_anterior").ToString.Split("|"c), iIdOrigen.ToString) >= 0 Then
                            'As? obtenemos las nuevas
                            If dSetDatosACalcular.Tables("ReformasParciales").Select("id_reforma_parcial='" & rRowDestino.Item("id_reforma_parcial") & "'").Count <= 0 Then
                                ' The row is renamed in place only when the replacement id is not
                                ' already selected. Otherwise the old row is queued for removal so
                                ' the same reform is not counted twice.
                                rRowOrigen.Item("id_reforma_parcial") = rRowDestino.Item("id_reforma_parcial")

                            Else
                                'El identificador off está en la lista y, por tanto, debe borrarse.
                                oHashClaveValor.Add(iRow, rRowOrigen.Item("id_reforma_parcial"))
                            End If
                        End If
                    Next
                Next

                ' Rows are removed only after the scan, so that the index loop above is not
                ' changed while it runs.
                Dim aIndices(oHashClaveValor.Count - 1) As Integer
                oHashClaveValor.Keys.CopyTo(aIndices, 0)
                Array.Sort(aIndices)
                Array.Reverse(aIndices)
                For Each iSection In aIndices
                    dSetDatosACalcular.Tables("ReformasParciales").Rows.RemoveAt(iSection)
                Next

                'Reformas parciales Instalaciones.
                oHashClaveValor = New Hashtable
                dTableInfo = dTableTiposReformas_Parciales_Instalaciones
                For iRow = 0 To dSetDatosACalcular.Tables("ReformasParcialesInstalaciones").Rows.Count - 1
                    rRowOrigen = dSetDatosACalcular.Tables("ReformasParcialesInstalaciones").Rows(iRow)
                    iIdOrigen = rRowOrigen.Item("Id_Reforma_Parcial_Instalacion")

                    For iSubRow = 0 To dSetTipos.Tables("TIPOS_Reformas_Parciales_Instalaciones").Rows.Count - 1
                        rRowDestino = dSetTipos.Tables("TIPOS_Reformas_Parciales_Instalaciones").Rows(iSubRow)
                        If Not IsDBNull(rRowDestino.Item("equivalencias_anterior")) AndAlso Array.IndexOf(rRowDestino.Item("equivalencias_anterior").ToString.Split("|"c), iIdOrigen.ToString) >= 0 Then
                            'As? obtenemos las nuevas
                            If dSetDatosACalcular.Tables("ReformasParcialesInstalaciones").Select("Id_Reforma_Parcial_Instalacion='" & rRowDestino.Item("Id_Reforma_Parcial_Instalacion") & "'").Count <= 0 Then
                                rRowOrigen.Item("Id_Reforma_Parcial_Instalacion") = rRowDestino.Item("Id_Reforma_Parcial_Instalacion")
                            Else
                                'El identificador off está en la lista y, por tanto, debe borrarse.
                                oHashClaveValor.Add(iRow, rRowOrigen.Item("Id_Reforma_Parcial_Instalacion"))
                            End If
                        End If

                    Next
                Next

                ' The installation items follow the same rules: rename when the new id is free,
                ' otherwise remove the old row.
                aIndices = New Integer(oHashClaveValor.Count - 1) {}
                oHashClaveValor.Keys.CopyTo(aIndices, 0)
                Array.Sort(aIndices)
                Array.Reverse(aIndices)
                For Each iSection In aIndices
                    dSetDatosACalcular.Tables("ReformasParcialesInstalaciones").Rows.RemoveAt(iSection)
                Next

                'Tratamiento para anyadir un "cambio de uso" en el caso de verificar que se cumplen los requisitos
                'Cumplir con el tipo de obra
                'Cumplir con que no existe el cambio de uso de reformas parciales seleccionados
                If bTipo_Obra_Edificacion_Cambio_Uso = True AndAlso Not dSetDatosACalcular.Tables("ReformasParciales").Select("id_reforma_parcial='" & IDENTIFICADOR_TIPO_REFORMA_PARCIAL_CAMBIO_USO & "'").Count = 1 Then

                    ' Change of use is modelled as a partial reform. Setting the partial-reform
                    ' flag here lets Co and the fixed-reform check pick it up. It is added only
                    ' when it is not already selected, so repeated calculations do not duplicate
                    ' it.
                    dSetDatosACalcular.Tables("ReformasParciales").Rows.Add(IDENTIFICADOR_TIPO_REFORMA_PARCIAL_CAMBIO_USO)
                    bTipo_Obra_Edificacion_Reforma_Parcial = True
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

    ''' <summary>
    ''' Devuelve el valor de un determinato tipo a partir de sus condiciones:
    ''' por ejemplo, devolver el valor de una columna asociado al valor de otra columna que lo determina.
    ''' Por ejemplo, si queremos obtener el valor Fecha_Inicial de un determinado tipo, especificamos el nombre de la tabla y la columna Fecha_Inicial, y 
    ''' para determinar que tipo deseamos, ya que Fecha_Inicial el un único valor, deberemos de informar de alguna otra columna de la tabla que
    ''' relaciones Fecha_Inicial con un valor que conozcamos a priori.
    ''' Por ejemplo, el Fecha_Inicial, para el tipo "Proyecto" o el tipo "Sanejamento", son valores diferentes, y se relacionan con otra columna
    ''' que guarde el valor "Proyecto", por tanto... Lo valores que conozcamos a priori los pasaremos en un Hashtable,
    ''' si los hubiera. El Hashtable indicará de manera genérica, las condiciones que determinan el valor del tipo a obtener.
    ''' Las condiciones se traducen a filtros de la vista que restringirán la obtención de la información.
    ''' </summary>
    ''' <param name="columna">Columna de la tabla a obtener su valor. CAMPO A ENTENDER COMO COLUMNA DEL DATASET DE OBTENCIÓN DEL VALOR</param>
    ''' <param name="tabla">Tabla que contiene el valor columna o valor DEL VALOR. CAMPO A ENTENDER NOMBRE DE TABLA DEL DATASET.</param>
    ''' <param name="oHashClaveValor">Si el valor necesita ser determinado por otras condiciones que se deban construir, se pasa esta variable especial para tal fin.
    ''' Cada CLAVE, representa una condición a evaluar, cada ELEMENTO/VALOR DE CADA CLAVE, el valor esperado de cada condición evaluada.
    ''' </param>
    ''' <returns>Valor del campo solicitado</returns>
    ''' <remarks></remarks>
    Private Function GetValorTipo(ByVal columna As String, _
                                  ByVal tabla As String, _
                                  ByVal oHashClaveValor As Hashtable) As String
        Try

            ' The result is Nothing when the type set, the column or exactly one matching row is
            ' missing. A DBNull value comes back as an empty string. Callers rely on implicit
            ' conversion of this string to Boolean, Double or Integer.
            GetValorTipo = Nothing

            If dSetTipos IsNot Nothing Then

                Dim iCampoHash As Integer
                Dim oView As DataView

                oView = New DataView(dSetTipos.Tables(tabla))

                If oHashClaveValor IsNot Nothing Then

                    For iCampoHash = 0 To oHashClaveValor.Count - 1
                        If oView.RowFilter.Length = 0 Then
                            ' Every condition compares the column with the value in quotes, so the
                            ' comparison follows DataView filter conversion rules.
                            oView.RowFilter = oHashClaveValor.Keys(iCampoHash) & "='" & oHashClaveValor.Values(iCampoHash) & "'"
                        Else
                            oView.RowFilter = " AND " & oHashClaveValor.Keys(iCampoHash) & "='" & oHashClaveValor.Values(iCampoHash) & "'"
                        End If
                    Next

                End If

                ' Zero rows or more than one row both count as not found.
                If oView.Table.Columns.Contains(columna) AndAlso oView.Count = 1 Then

                    If IsDBNull(oView.Item(0).Item(columna)) Then
                        GetValorTipo = ""
                    Else
                        GetValorTipo = oView.Item(0).Item(columna)
                    End If

                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try

        Return GetValorTipo
    End Function
#End Region

#Region "Localización de tipos"

    ''' <summary>
    ''' Datatable que informa de los identificadores de tipo para los Elementos Singulares
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposElementosSingulares() As DataTable
        Get
            Dim dViewTablaTiposElementosSingulares As New DataView
            Dim dTableReturn As New DataTable

            If Not dSetTipos.Tables("TIPOS_Elementos_Singulares") Is Nothing Then
                dViewTablaTiposElementosSingulares.Table = dSetTipos.Tables("TIPOS_Elementos_Singulares")
                dTableReturn = dViewTablaTiposElementosSingulares.ToTable(True, New String() {"Id_Elemento_Singular", "Nombre"})

            End If
            Return dTableReturn
        End Get
    End Property

    ''' <summary>
    ''' Datatable que informa de los identificadores de tipo para las Reformas Parciales
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposReformas_Parciales() As DataTable
        Get
            Dim dViewTablaReformasParciales As New DataView
            Dim dTableReturn As New DataTable

            If Not dSetTipos.Tables("TIPOS_Reformas_Parciales") Is Nothing Then
                dViewTablaReformasParciales.Table = dSetTipos.Tables("TIPOS_Reformas_Parciales")
                ' Sorting by orden before the distinct copy fixes the order in which the rows come
                ' out.
                dViewTablaReformasParciales.Sort = "orden ASC"
                dTableReturn = dViewTablaReformasParciales.ToTable(True, New String() {"Id_Reforma_Parcial", "Nombre"})

            End If

            Return dTableReturn
        End Get
    End Property

    ''' <summary>
    ''' Datatable que informa de los identificadores de tipo para las REFORMAS PARCIALES DE INSTALACIONES
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposReformas_Parciales_Instalaciones() As DataTable
        Get
            Dim dViewTablaReformasParcialesInstalaciones As New DataView
            Dim dTableReturn As New DataTable

            If Not dSetTipos.Tables("TIPOS_Reformas_Parciales_Instalaciones") Is Nothing Then
                dViewTablaReformasParcialesInstalaciones.Table = dSetTipos.Tables("TIPOS_Reformas_Parciales_Instalaciones")
                dTableReturn = dViewTablaReformasParcialesInstalaciones.ToTable(True, New String() {"Id_Reforma_Parcial_Instalacion", "Nombre"})
            End If
            Return dTableReturn
        End Get
    End Property

    ''' <summary>
    ''' Datatable que informa de los identificadores de tipo para los uso_supervision_tecnica
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposUsos_Supervision_Tecnica() As DataTable
        Get
            Dim dViewTablaUsos_Supervision_Tecnica As New DataView
            Dim dTableReturn As New DataTable

            If Not dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica") Is Nothing Then
                dViewTablaUsos_Supervision_Tecnica.Table = dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica")
                dViewTablaUsos_Supervision_Tecnica.Sort = "orden ASC"
                dTableReturn = dViewTablaUsos_Supervision_Tecnica.ToTable(True, New String() {"Id_Uso", "Nombre"})
            End If

            Return dTableReturn
        End Get
    End Property

    ''' <summary>
    ''' Datatable que informa los intervalos de supervisión por usos
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposUsos_Supervision_Tecnica_Intervalos() As DataTable
        Get
            Dim dViewTablaUsos_Supervision_Tecnica As New DataView
            Dim dTableReturn As New DataTable

            If Not dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica_Intervalos") Is Nothing Then
                dViewTablaUsos_Supervision_Tecnica.Table = dSetTipos.Tables("Tipos_Usos_Supervision_Tecnica_Intervalos")
                dTableReturn = dViewTablaUsos_Supervision_Tecnica.ToTable(True, New String() {"Id_Uso", "Nombre"})
            End If

            Return dTableReturn
        End Get
    End Property

    ''' <summary>
    ''' Datatable que informa de los identificadores de tipo para los coeficientes de las plantas constructivas
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposPlantas_Supervision_Tecnica() As DataTable
        Get
            Dim dViewTablaPlantas_Supervision_Tecnica As New DataView
            Dim dTableReturn As New DataTable

            If Not dSetTipos.Tables("TIPOS_Baremacion_Plantas") Is Nothing Then
                dViewTablaPlantas_Supervision_Tecnica.Table = dSetTipos.Tables("TIPOS_Baremacion_Plantas")
                dTableReturn = dViewTablaPlantas_Supervision_Tecnica.ToTable(True, New String() {"Id_Tipo_Planta", "Nombre"})
            End If

            Return dTableReturn
        End Get
    End Property

    ''' <summary>
    ''' Datatable que informa de los identificadores de tipo para la Documentación Parcial Previa Visada
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property dTableTiposDocumentacion_Parcial() As DataTable
        Get
            Dim dViewTablaTiposDocumentacionParcial As New DataView
            Dim dTableReturn As New DataTable

            If Not dSetTipos.Tables("Tipos_Documentacion_Parcial") Is Nothing Then
                dViewTablaTiposDocumentacionParcial.Table = dSetTipos.Tables("Tipos_Documentacion_Parcial")
                dTableReturn = dViewTablaTiposDocumentacionParcial.ToTable(True, New String() {"Id_Documentacion_Parcial", "Nombre"})
            End If

            Return dTableReturn
        End Get
    End Property

#End Region

#Region "Inclusión de parametrización de versiones de tipos"
    Public Property Id_Version_Tipos_Calculo() As Integer
        Get
            Return ID_VERSION_TIPOS
        End Get
        Set(ByVal value As Integer)
            ID_VERSION_TIPOS = value
        End Set
    End Property

    Public ID_VERSION_TIPOS As Integer = 1
#End Region

#Region "TextoDebugCalculo"
    Public ReadOnly Property TextoDebugCalculo() As String
        Get
            ' Every read rebuilds the text from the values of the last calculation. After a
            ' calculation, Cd appears as a fraction.
            Me.RecopilaDebugCalculo()
            Return sTextoDebug
        End Get
    End Property


    Private sTextoDebug As String = ""
#End Region

#Region "Tratamiento de los dataset marco a Webservice"
    Private Sub RecopilaDebugCalculo()
        Try

            Dim textoSalidaDebug As New Text.StringBuilder

            textoSalidaDebug.AppendLine("<br>")
            textoSalidaDebug.AppendLine("<h4>" & "DATOS DEPURACIÓN DE CÁLCULO REALIZADO" & "</h4>")
            textoSalidaDebug.AppendLine("Identificador de documento:")
            textoSalidaDebug.AppendLine(id_tipo_documento_titulo & "")
            textoSalidaDebug.AppendLine("Cd de documento:")
            textoSalidaDebug.AppendLine(cTipo_Documento_Cd & "")
            textoSalidaDebug.AppendLine("Co Nueva Planta: ")
            textoSalidaDebug.AppendLine(cCo_Nueva_Planta & "")
            textoSalidaDebug.AppendLine("Co Reforma: ")
            textoSalidaDebug.AppendLine(cCo_Reforma & "")
            textoSalidaDebug.AppendLine("Ce Documento: ")
            textoSalidaDebug.AppendLine(cCe_Documento & "")
            textoSalidaDebug.AppendLine("Complejidad documentación ya visada: ")
            textoSalidaDebug.AppendLine(Me.cComplejidadDocumentacionYaVisada & "")
            textoSalidaDebug.AppendLine("Complejidad elementos singulares: ")
            textoSalidaDebug.AppendLine(Me.cComplejidadElementosSingulares & "")
            textoSalidaDebug.AppendLine("<br>")
            textoSalidaDebug.AppendLine("Tabla de Superficies Efectivas por uso (asimila también media unifamilares)")
            If dSetCalculos.Tables("Complejidad_Supervision_Uso") IsNot Nothing Then
                textoSalidaDebug.AppendLine(DataTableToHTMLTable(dSetCalculos.Tables("Complejidad_Supervision_Uso")))
            End If

            textoSalidaDebug.AppendLine("Tabla de cálculo realizado por grupos de uso")
            If dSetCalculos.Tables("Complejidad_Supervision_Uso_Agrupado") IsNot Nothing Then
                textoSalidaDebug.AppendLine(DataTableToHTMLTable(dSetCalculos.Tables("Complejidad_Supervision_Uso_Agrupado")))
            End If

            sTextoDebug = textoSalidaDebug.ToString

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            'Proceso para el tratamiento de log

            'Se intenta guardar el error en logs del SO
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException()

        End Try


    End Sub

    Public Function DataTableToHTMLTable(ByVal inTable As DataTable) As String
        Dim sb As New Text.StringBuilder
        ' Column names become headers, and cell values are written as they stand, in column order.
        sb.Append("<table style='border:1px solid black'>")
        sb.Append(Me.GetHeader(inTable))
        sb.Append(Me.GetBody(inTable))
        sb.Append("</table>")
        Return sb.ToString()
    End Function

    Private Function GetHeader(ByVal dTable As DataTable) As String
        Dim sb As New Text.StringBuilder
        sb.Append("<thead>")
        sb.Append("<tr>")
        For Each c As DataColumn In dTable.Columns
            sb.AppendFormat("<th>{0}</th>", c.ColumnName)
        Next
        sb.Append("</tr>")
        sb.Append("</thead>")
        Return sb.ToString()
    End Function

    Private Function GetBody(ByVal dTable As DataTable) As String
        Dim sb As New Text.StringBuilder
        sb.Append("<tbody>")

        For Each r As DataRow In dTable.Rows
            sb.Append("<tr>")
            For i As Integer = 0 To dTable.Columns.Count - 1
                sb.AppendFormat("<td>{0}</td>", r(i))
            Next
            sb.Append("</tr>")
        Next
        sb.Append("</tbody>")

        Return sb.ToString()
    End Function

#End Region

    ''' <summary>
    ''' These values are passed as id_idioma to the language join in the type queries.
    ''' </summary>
    Public Enum Idioma As Integer
        castellano = 1
        galego = 2
    End Enum
End Class
