Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports ZipForge.SpanTypes
Imports Generic.Security
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor
Imports Generic.DataBases
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports System.IO
Imports System.Text
Imports System.Xml

''' <summary>
''' Clase para gestionar la descarga en microestaciones
''' </summary>
Public Class MejoraEnviarRecibirServidor
    Inherits MarshalByRefObject
    Public Const XML_OK As String = "<OK/>"
    Public Const XML_FALSE As String = "<FALSE/>"
    Public Const KEY_DIR_SINC_TEMP As String = "DirectorySincTemp"
    Public Const KEY_COMPRESSION_PATH As String = "CompressionPath"
    Public Const KEY_FICH_INFO_RELACIONAL As String = "FicheroDatosRelacionalesSincro"
    Private Const TABLA_PEDIDA As String = "$TABLA_PEDIDA"
    Private Const COLUMNA_PK As String = "$COLUMNA_PK"

    Private Const TABLA_AGRUPACIONES As String = "Superficies_Agrupaciones"
    Private Const TABLA_EXPEDIENTES As String = "Expedientes"
    Private Const TABLA_DOCUMENTOS As String = "Documentos"

    Private Const TABLA_LIBRO_ORDENES As String = "Libro_Ordenes"
    Private Const TABLA_LIBRO_INCIDENCIAS As String = "Libro_Incidencias"
    Private Const TABLA_CONCEPTOS_ECONOMICOS As String = "Conceptos_Economicos"
    Private Const TABLA_DOCUMENTOS_CONTADORES As String = "Documentos_Contadores"
    Private Const TABLA_DOCUMENTOS_OBRAFICIAL As String = "Documentos_DatosTecnicos_ObraOficial"
    Private Const TABLA_DOCUMENTOS_INCIDENCIAS As String = "Incidencias_Documentos"
    Private Const TABLA_DOCUMENTOS_HONORARIOS As String = "Honorarios"
    Private Const TABLA_DOCUMENTOS_SUPERFICIES_SUPERVISION_TECNICA As String = "DOCUMENTOS_SUPERFICIES_SUPERVISION_TECNICA"
    Private Const TABLA_DOCUMENTOS_TIPOS_MODIFICACIONES As String = "DOCUMENTOS_TIPOS_MODIFICACIONES"
    Private Const TABLA_DOCUMENTOS_FUNCIONES_COLEGIADOS As String = "DOCUMENTOS_COLEGIADOS_FUNCIONES"
    Private Const SECUENCIA_ENTIDADES_EXPEDIENTES As Integer = 3
    Private sWhereEntidades As New StringBuilder
    Private sWhereColegiados As New StringBuilder
    Private sWhereExpedientes As New StringBuilder
    Private sWhereExpedientesIdentificadores As New StringBuilder
    Private sWhereInDocumentosSinPropietarios As New StringBuilder
    Private sWhereInDocumentosIdObjetosWorkflowSinPropietarios As New StringBuilder
    Public Const DOCUMENTOS_RESINCRONIZAR As String = "DocumentosResincronizar"
    Public Const ENTIDADES_FUSIONADAS As String = "EntidadesFusionadas"
    Private Const ColumnaIdExpediente As String = "Id_Expediente"
    Private Const ColumnaIdDocumento As String = "Id_Documento"
    Private Const ColumnaSTate As String = "Id_Estado_Resincronizacion"
    Private Const ColumnaUsuario As String = "Ultima_Modificacion_Usuario"
    Private Const CONST_MARCA_ERROR = "Error&"
    Private Const KEY_FICH_SINCRO_OK As String = "FicheroSincronizacionOK"
    Private Const UNCOMPRESSED_FILE_NAME As String = "DatosRelacionalesServidor.xml"
    Private Const COMPRESSED_FILE_NAME As String = "DatosRelacionalesServidor.zip"
    Private Const FECHA_PUBLICACION_DOCUMENTOS_CONTADORES As String = "20/12/2008"
    Private Const ERROR_LOG_FOREING_KEY_INSERT_DOC_NO_CAR As String = "FK_Documentos_Carpetas"


    Private m_oTablasArqAutorizadosDocumentosExpediente() As TablaSincronizar = { _
        New TablaSincronizar("EXPEDIENTES", "id_Expediente"), _
        New TablaSincronizar("CARPETAS", New String() {"id_Expediente", "Id_Carpeta"}), _
        New TablaSincronizar("DOCUMENTOS", New String() {"id_Expediente", ColumnaIdDocumento}), _
        New TablaSincronizar("DOCUMENTOS_ATRIBUTOS", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Atributo"}), _
        New TablaSincronizar("DOCUMENTOS_Fases_Edificacion", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Fase", "Grupo"}), _
        New TablaSincronizar("DOCUMENTOS_DatosTecnicos", New String() {"id_Expediente", ColumnaIdDocumento}), _
        New TablaSincronizar("DOCUMENTOS_Superficies_Baremar", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Superficie"}), _
        New TablaSincronizar("Baremacion", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Documento_Incluido"}), _
        New TablaSincronizar("Baremacion_OtrosTrabajos", New String() {"id_Expediente", ColumnaIdDocumento}), _
        New TablaSincronizar("Baremacion_Parametros", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Parametro"}), _
        New TablaSincronizar(TABLA_DOCUMENTOS_HONORARIOS, New String() {"id_Expediente", ColumnaIdDocumento}), _
        New TablaSincronizar("Honorarios_Edificacion", New String() {ColumnaIdExpediente, ColumnaIdDocumento, "Id_Fase", "Grupo"}), _
        New TablaSincronizar("Honorarios_OtrosTrabajos", New String() {ColumnaIdExpediente, ColumnaIdDocumento, "Id_Trabajo"}), _
        New TablaSincronizar("Incidencias_DOCUMENTOS", New String() {"id_Expediente", ColumnaIdDocumento, "Num_Incidencia"}), _
        New TablaSincronizar("Estudios_Seguridad_Salud", New String() {"id_Expediente", "Id_Fase_SS", "Id_Orden"}), _
        New TablaSincronizar("Estudios_Seguridad_Salud_Autores", New String() {"id_Expediente", "Id_Fase_SS", "Num_orden", "Id_Autor"}), _
        New TablaSincronizar("Estudios_Seguridad_Salud_Colegiados", New String() {"id_Expediente", "Id_Fase_SS", "Num_Orden", "Id_Colegiado"}), _
        New TablaSincronizar("DOCUMENTOS_Encargantes", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Encargante"}), _
        New TablaSincronizar("Encargantes_Representantes", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Encargante", "Id_Representante"}), _
        New TablaSincronizar("DOCUMENTOS_Colegiados", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Colegiado"}), _
        New TablaSincronizar(TABLA_LIBRO_ORDENES, New String() {"id_Orden"}), _
        New TablaSincronizar(TABLA_LIBRO_INCIDENCIAS, New String() {"id_Incidencia"}), _
        New TablaSincronizar("CALC_Expedientes_Datos", New String() {"id_Expediente"}), _
        New TablaSincronizar("Expedientes_Tipologias", New String() {"id_Expediente", "id_Tipologia", "id_tipo_tipologia"}), _
        New TablaSincronizar(TABLA_AGRUPACIONES, New String() {"id_agrupacion"}), _
        New TablaSincronizar("Expedientes_Superficies", New String() {"id_Expediente", "id_Superficie", "id_Historico"}), _
        New TablaSincronizar("Expedientes_Tarifas", New String() {"id_Expediente", "id_Tarifa"}), _
        New TablaSincronizar("Expedientes_Atributos", New String() {"id_Expediente", "id_atributo"}), _
        New TablaSincronizar("DOCUMENTOS_Contadores", New String() {"id_Expediente", ColumnaIdDocumento}), _
        New TablaSincronizar("DOCUMENTOS_DatosTecnicos_ObraOficial", New String() {"id_Expediente", ColumnaIdDocumento}), _
        New TablaSincronizar("DOCUMENTOS_TIPO_OBRA", New String() {"id_Expediente", ColumnaIdDocumento}), _
        New TablaSincronizar(TABLA_DOCUMENTOS_TIPOS_MODIFICACIONES, New String() {"id_Expediente", ColumnaIdDocumento}), _
        New TablaSincronizar("DOCUMENTOS_REFORMAS_PARCIALES", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Reforma_Parcial"}), _
        New TablaSincronizar("DOCUMENTOS_DOCUMENTACION_PARCIAL_VISADA", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Documentacion_Parcial"}), _
        New TablaSincronizar("DOCUMENTOS_ELEMENTOS_SINGULARES", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Elemento_Singular"}), _
        New TablaSincronizar(TABLA_DOCUMENTOS_SUPERFICIES_SUPERVISION_TECNICA, New String() {"id_Expediente", ColumnaIdDocumento, "Id_Superficie"}), _
        New TablaSincronizar("DOCUMENTOS_REFORMAS_PARCIALES_INSTALACIONES", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Reforma_Parcial", "Id_Reforma_Parcial_Instalacion"}), _
        New TablaSincronizar("DOCUMENTOS_REFORMAS_PARCIALES", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Reforma_Parcial"}), _
        New TablaSincronizar("DOCUMENTOS_DOCUMENTACION_PARCIAL_VISADA", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Documentacion_Parcial"}), _
        New TablaSincronizar("DOCUMENTOS_ELEMENTOS_SINGULARES", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Elemento_Singular"}), _
        New TablaSincronizar(TABLA_DOCUMENTOS_SUPERFICIES_SUPERVISION_TECNICA, New String() {"id_Expediente", ColumnaIdDocumento, "Id_Superficie"}), _
        New TablaSincronizar("DOCUMENTOS_REFORMAS_PARCIALES_INSTALACIONES", New String() {"id_Expediente", ColumnaIdDocumento, "Id_Reforma_Parcial", "Id_Reforma_Parcial_Instalacion"})}

    Private m_oTablasArqAutorizadosArquitectos() As TablaSincronizar = { _
        New TablaSincronizar("ARQ_COLEGIADOS", "id_colegiado"), _
        New TablaSincronizar("ARQ_ATRIBUTOS", New String() {"id_Colegiado", "id_Ambito", "Id_Atributo"}), _
        New TablaSincronizar("ARQ_AVISOS", New String() {"id_Colegiado", "Num_Aviso"}), _
        New TablaSincronizar("ARQ_CARGOS", New String() {"id_Colegiado", "Num_Cargo"}), _
        New TablaSincronizar("ARQ_DESCUENTOS_PERSONALES", New String() {"id_Colegiado", "Identificador_Descuento"}), _
        New TablaSincronizar("ARQ_ESTATUS_COLEGIAL", New String() {"id_Colegiado", "Fecha_Inicial"}), _
        New TablaSincronizar("ARQ_ESTATUS_LABORAL", New String() {"id_Colegiado", "Fecha_Inicial"}), _
        New TablaSincronizar("ARQ_ESTATUS_HABILITADO", New String() {"id_Colegiado", "Fecha_Inicial"}), _
        New TablaSincronizar("ARQ_ESTATUS_PAGOS", New String() {"id_Colegiado", "Fecha_Inicial"}), _
        New TablaSincronizar("ARQ_INCOMPATIBILIDADES", New String() {"id_Colegiado", "Num_Incompatibilidad"}), _
        New TablaSincronizar("ARQ_OBRASHABILITADOS", New String() {"id_Colegiado", "Num_Obra"}), _
        New TablaSincronizar("ARQ_TITULOS", New String() {"id_Colegiado", "Num_Titulo"}), _
        New TablaSincronizar("ARQ_SOCIEDADES", "id_Colegiado_Sociedad")}

    Private m_oTablasComunesGestion() As TablaSincronizar = { _
        New TablaSincronizar("TIPOS_CRITERIOS_ENTIDADES_BUSCABLES", "id_Criterio_Busqueda"), _
        New TablaSincronizar("TIPOS_FORMATOS_AVISOS", "Id_Tipo_Formato_Aviso"), _
        New TablaSincronizar("DATOS_ENTIDADES_BANCOS", "Id_Entidad_Banco"), _
        New TablaSincronizar("DATOS_ENTIDADES_BANCOS_OFICINAS", "Id_Entidad_Oficina"), _
        New TablaSincronizar("DATOS_ENTIDADES_COLEGIOS", "Id_Entidad_Colegio"), _
        New TablaSincronizar("DATOS_ENTIDADES_COLEGIOS_DELEGACIONES", "Id_Entidad_Delegacion") _
        }

    ''' <summary>
    ''' Indica si se ha de activar el log de traza en el servidor
    ''' </summary>
    Private m_bActivarTraza As Boolean

    ''' <summary>
    ''' Indica la versión del cliente de sincronización que invoca los métodos de TorneRa
    ''' </summary>
    Private m_iVersionClienteTorneRa As Byte

    ''' <summary>
    ''' Nº de filtros por consulta máximo que van a soportar las invocaciones de Estudios
    ''' </summary>
    ''' <remarks>Se introdujo en la reescritura de los métodos para que Estudios
    ''' pueda ser compatible con la versión Framework 1.1 para todas sus instalaciones
    ''' del cliente de sincronización</remarks>
    Private m_iFiltrosPorConsulta As Integer = 100


    ''' <summary>
    ''' Indica si se van a excluir los filtros de fecha en las consultas que se 
    ''' ejecutan para obtener la información relacional a sincronizar
    ''' </summary>
    ''' <remarks>Estos filtros son los que hacen referencia a las fechas
    ''' relativas de última modificación de datos.
    ''' </remarks>
    Private m_bExcluirFiltrosFechaEnConsultas As Boolean


    ''' <summary>
    ''' Obtiene un stream asociado a un fichero de disco para poder ser 
    ''' transferido al cliente con la llamada de sincronización
    ''' </summary>
    ''' <param name="sFile">Ruta del fichero de disco</param>
    ''' <param name="sFileMode">Modo de apertura del fichero</param>
    ''' <param name="sStream">Stream que será proporcionado al llamante</param>
    ''' <returns>True si se obtuvo el stream, false en caso contrario</returns>
    Public Function GetFileStream(ByVal sFile As String, ByVal sFileMode As FileMode, ByRef sStream As Stream) As Boolean

        Try
            sStream = New FileStream(sFile, sFileMode)
            Return True

        Catch ex As Exception
            Throw ex

        Finally

        End Try

    End Function
    Private Function GeneraTablaConFiltrosOrEnFilas(ByVal sFiltrosOR As String, ByVal iNumeroFiltrosPorFila As Integer) As DataTable

        Dim dtTablaFiltros As DataTable

        Dim iNumeroFiltros As Integer
        Dim iPosFiltro As Integer
        Dim sFiltro As String
        Dim sFiltrosRestantes As String
        Dim sFiltroPorFila As String
        Dim iPosSeparadorFiltrosOr As Integer
        Dim sLineasFiltroCondiciones() As String
        Dim iNumeroFilas As Integer
        Dim iNumeroFilasTotales As Integer

        Try

            'Se crea una tabla vacía
            dtTablaFiltros = New DataTable("Filtro")
            dtTablaFiltros.Columns.Add("Filtro", Type.GetType("System.String"))

            If Not sFiltrosOR = "" Then

                iNumeroFiltros = 0
                sFiltrosRestantes = sFiltrosOR

                For iPosFiltro = 0 To sFiltrosOR.Length - 1

                    'Se localiza en qué posición está en siguiente OR
                    iPosSeparadorFiltrosOr = sFiltrosRestantes.IndexOf("OR ")

                    If Not iPosSeparadorFiltrosOr = -1 Then

                        'Obtener el filtro
                        sFiltro = sFiltrosRestantes.Substring(0, iPosSeparadorFiltrosOr - 1)

                        'Se quita del filtro restante este último
                        sFiltrosRestantes = sFiltrosRestantes.Substring(iPosSeparadorFiltrosOr + 3)

                        iNumeroFiltros = iNumeroFiltros + 1

                    Else

                        'Es el último filtro
                        sFiltro = sFiltrosRestantes

                        iNumeroFiltros = iNumeroFiltros + 1

                    End If

                    If iNumeroFiltros < iNumeroFiltrosPorFila And Not iPosSeparadorFiltrosOr = -1 Then

                        'Concatenarlo al filtro por fila
                        sFiltroPorFila = sFiltroPorFila + sFiltro + " " + "OR" + " "

                    Else

                        'Ya tenemos el filtro de la fila por crear
                        sFiltroPorFila = sFiltroPorFila + sFiltro

                        'Entonces hay que concatenarlo
                        dtTablaFiltros.NewRow()
                        dtTablaFiltros.Rows.Add(New Object() {sFiltroPorFila})

                        'Hay que reiniciar el contador de nº de filtros
                        iNumeroFiltros = 0

                        'Reiniciar para el siguiente filtro por fila
                        sFiltroPorFila = ""
                        If iPosSeparadorFiltrosOr = -1 Then
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch loge As LogSavedException
            Throw loge

        Catch ex As Exception
            Throw New LogSavedException()

        Finally
            sLineasFiltroCondiciones = Nothing
        End Try

        Return dtTablaFiltros

    End Function


#Region " Creación filtros "


    ' Crea una tabla en la que cada fila tiene una serie de filtros where separados por un OR
    '     OR
    ' Ej: Where Empresa = 1
    '     OR
    ' Empresa like '%SD%' union select 
    '     OR
    ' FechahoraMod > '09/09/0099'
    ' El número de OR por fila es parametrizable. Se le pasa una cadena en la que
    ' cada filtro where está separado por un OR
    '
    Private Function GeneraTablaConFiltrosOrEnFilasExcluyendoFiltrodeFechas(ByVal sFiltrosOR As String, ByVal iNumeroFiltrosPorFila As Integer) As DataTable

        Dim dtTablaFiltros As DataTable


        Dim iNumeroFiltros As Integer
        Dim iPosFiltro As Integer
        Dim sFiltro As String
        Dim sFiltrosRestantes As String
        Dim sFiltroPorFila As String
        Dim iPosSeguidaAND As Integer
        Dim iPosSeguidaOR As Integer
        Dim sLineasFiltroCondiciones() As String
        Dim iNumeroFilas As Integer
        Dim iNumeroFilasTotales As Integer

        Try

            'Se crea una tabla vacía
            dtTablaFiltros = New DataTable("Filtro")
            dtTablaFiltros.Columns.Add("Filtro", Type.GetType("System.String"))

            If Not sFiltrosOR = "" Then

                iNumeroFiltros = 0
                sFiltrosRestantes = sFiltrosOR

                For iPosFiltro = 0 To sFiltrosOR.Length - 1

                    iPosSeguidaOR = sFiltrosRestantes.IndexOf("OR ")

                    iPosSeguidaAND = sFiltrosRestantes.IndexOf("AND ")

                    If Not iPosSeguidaOR = -1 Then

                        'Obtener el filtro sin la condición de fechas que sigue al AND

                        If Not iPosSeguidaAND = -1 AndAlso iPosSeguidaAND < iPosSeguidaOR Then


                            sFiltro = sFiltrosRestantes.Substring(0, iPosSeguidaAND - 1)
                            sFiltro = sFiltro + ")"

                        Else
                            'Obtener el filtro hasta el siguiente OR

                            sFiltro = sFiltrosRestantes.Substring(0, iPosSeguidaOR - 1)

                        End If
                        'Se quita del filtro restante este último
                        sFiltrosRestantes = sFiltrosRestantes.Substring(iPosSeguidaOR + 3)

                        iNumeroFiltros = iNumeroFiltros + 1

                    Else

                        'Es el último filtro
                        sFiltro = sFiltrosRestantes

                        iNumeroFiltros = iNumeroFiltros + 1

                    End If

                    If iNumeroFiltros < iNumeroFiltrosPorFila And Not iPosSeguidaOR = -1 Then

                        'Concatenarlo al filtro por fila
                        sFiltroPorFila = sFiltroPorFila + sFiltro + " " + "OR" + " "

                    Else

                        'Se quita la condición de fechas que sigue al AND, si la hay

                        If Not sFiltro.IndexOf("AND") = -1 Then

                            sFiltroPorFila = sFiltroPorFila + sFiltro.Substring(0, sFiltro.IndexOf("AND") - 1)
                            sFiltroPorFila = sFiltroPorFila + ")"

                        Else

                            sFiltroPorFila = sFiltroPorFila + sFiltro

                        End If

                        'Entonces hay que concatenarlo
                        dtTablaFiltros.NewRow()
                        dtTablaFiltros.Rows.Add(New Object() {sFiltroPorFila})

                        'Hay que reiniciar el contador de nº de filtros
                        iNumeroFiltros = 0

                        'Reiniciar para el siguiente filtro por fila
                        sFiltroPorFila = ""
                        If iPosSeguidaOR = -1 Then
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch loge As LogSavedException
            Throw loge

        Catch ex As Exception
            Throw New LogSavedException()

        Finally
            sLineasFiltroCondiciones = Nothing
        End Try

        Return dtTablaFiltros

    End Function
    ''' <summary>
    ''' Genera un único filtro a partir de los filtros separados por OR, excluyendo las condiciones de fecha
    ''' </summary>
    ''' <param name="sFiltrosOR">Filtros separados por OR</param>
    ''' <returns>El filtro resultante</returns>
    Private Function GeneraFiltroExcluyendoFiltrodeFechas(ByVal sFiltrosOR As String) As String

        Dim sResultado As String
        Dim dtTablaFiltros As DataTable

        Try

            dtTablaFiltros = GeneraTablaConFiltrosOrEnFilasExcluyendoFiltrodeFechas(sFiltrosOR, _
                        9000000)

            If dtTablaFiltros.Rows.Count > 0 Then
                sResultado = dtTablaFiltros.Rows(0).Item(0)
            End If
        Catch loge As LogSavedException
            Throw loge

        Catch ex As Exception
            Throw New LogSavedException()

        Finally

        End Try

        Return sResultado

    End Function
#End Region

    ''' <summary>
    ''' Tipos de IDs de versiones de cliente de TorneRa
    ''' </summary>
    Private Enum TiposVersionesClienteTorneRa As Byte
        Framework1 = 1
        Framework4 = 4
    End Enum

End Class

Public Class TablaSincronizar

    Private m_sTableName As String
    Private m_sColumnPK() As String

    Public Sub New(ByVal sTableName As String, ByVal sColumnPK As String)
        m_sTableName = sTableName
        m_sColumnPK = {sColumnPK}
    End Sub

    Public Sub New(ByVal sTableName As String, ByVal ParamArray sColumnPK() As String)
        m_sTableName = sTableName
        m_sColumnPK = sColumnPK
    End Sub

    ReadOnly Property TableName() As String
        Get
            Return m_sTableName
        End Get
    End Property

    ReadOnly Property ColumnPK() As String()
        Get
            Return m_sColumnPK
        End Get
    End Property
End Class
