' Holds the state and constants behind a document-structure form. That state is a reference to the
' form, the current document, the case dataset, colours and fonts for painting tree nodes, a node
' counter, a list of deleted nodes and the incidences context-menu items. The constants fix node
' tag names, XML attribute names, image indices, list column widths, resource keys and size
' limits. Every property wraps its body in the same error pattern: an incoming LogSavedException
' is rethrown as is, and any other exception is sent to the remote log through LogClient and
' replaced by a new LogSavedException. Callers of these properties therefore only ever see
' LogSavedException.
Imports System.IO
Imports SolteVan.EvlaRex.Entidades
Imports System.Web.Services.Protocols
Imports SolteVan.EvlaRex
Imports System.Drawing
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports System.IO.Path
Imports Generic.Resources
Imports System.Windows.Forms
Imports Generic.UtilityForms
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms

Partial Public Class FormEstructuraDocumentalCode

    ''' <summary>
    ''' Event whose handlers must match FormShowEventHandler; raising it is left to the code that
    ''' shows the form.
    ''' </summary>
    Public Event FormShow As FormShowEventHandler

    ''' <summary>
    ''' Form this class reads from: DataSetTipos returns its m_dSetTipos and DataSetEstructura uses
    ''' its m_iIdExpediente, so it must be assigned before either property is read or the resulting
    ''' NullReferenceException ends up logged and rethrown as LogSavedException.
    ''' </summary>
    Private m_frm As FormEstructuraDocumental
    Private m_oDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
    ''' <summary>
    ''' Friend rather than Private, so other code in the same assembly can read and replace this
    ''' dataset directly.
    ''' </summary>
    Friend m_dSetExpediente As DataSet
    Private m_bHayTrabajoProfesional As Boolean
    Private m_bActivarTraza As Boolean
    Private m_bActivarNuevoModelo As Boolean

    ' Colores para los nodos pintados
    Private m_colorNodoExpediente As Color
    Private m_colorNodoCarpeta As Color
    Private m_colorNodoDocumento As Color
    Private m_colorNodoDirectorio As Color
    Private m_colorNodoFichero As Color
    Private m_colorNodoEntrega As Color
    Private m_colorNodoNoSubir As Color
    Private m_colorFondoNodoBasico As Color
    Private m_colorNodoEnvioCompleto As Color
    Private m_colorNodoCarpetaOpcional As Color
    Private m_colorNodoCarpetaObligatoriaEnvioCompleto As Color
    Private m_colorNodoEstructuraImportada As Color
    Private m_colorNodoEstructuraSustituyendoImportada As Color
    Private m_colorNodoEstructuraExcluida As Color
    Private m_colorNodoEstructuraQueSustituyoImportadaEnAnteriorEntregaYEstaExcluidaTrasRestaurarImportadaEnActualEntrega As Color
    Private m_colorNodoEstructuraSustituida As Color
    Private m_colorNodoNormal As Color
    ''' <summary>
    ''' Backing field of ContadorNodos; it starts at 0 and accepts any value the setter is given,
    ''' negatives included.
    ''' </summary>
    Private m_iContadorNodos As Integer
    ''' <summary>
    ''' Backing field of ArrayNodosBorrados; it stays Nothing until something assigns it, and the
    ''' property then hands out this same list object.
    ''' </summary>
    Private m_oArrayNodosBorrados As ArrayList
    Private m_oMenuIncidenciasAdm As WinXPContextMenuItem
    Private m_oMenuIncidenciasTec As WinXPContextMenuItem
    Private m_oMenuIncidencias As WinXPContextMenuItem

    ''' <summary>
    ''' Declared WithEvents so methods can bind to their Click or other events with Handles clauses;
    ''' Public so the form side can reach the menu items.
    ''' </summary>
    Public WithEvents m_oMenuVerificarIncidencias As WinXPContextMenuItem
    Public WithEvents m_oMenuSalirMenuIncidencias As WinXPContextMenuItem
    Public WithEvents m_oMenuActivarFiltroIncidencias As WinXPContextMenuItem
    Public WithEvents m_oMenuActivarFiltroPorGrupoIncidencias As WinXPContextMenuItem
    Public WithEvents m_oMenuDesactivarFiltroIncidencias As WinXPContextMenuItem
    Public WithEvents m_oMenuVerCatalogoCompletoIncidencias As WinXPContextMenuItem
    Public WithEvents m_oMenuGuardarRapidoIncidencias As WinXPContextMenuItem
    Private m_sRutaBaseServidor As String
    ''' <summary>
    ''' Keeps the node that was selected last, so later code can return to it after the tree
    ''' changes.
    ''' </summary>
    Private m_tNodeUltimoNodoSeleccionado As TreeNode


    'constante que indica el numero de pasos para el progressBar

    Private m_iCurrentLanguage As Integer
    ''' <summary>
    ''' Friend flag visible across the assembly, read by code that needs to know whether the form
    ''' load is in progress or done.
    ''' </summary>
    Friend m_bFormLoad As Boolean

    Private m_bEnChangeLanguage As Boolean
    Private m_bContraerParaMostrar As Boolean
    Private m_bErrorMostrandoComunicacionesVisado As Boolean  '29.11.2012
    Private m_bHayDocumentosNuevoModelo As Boolean '[ENGLISH TRANSLATION]

    ''' <summary>
    ''' columna que se utiliza para ordenar
    ''' </summary>
    Private m_vColumnaOrdenaListViewArchivos As ColumnHeader
    ''' <summary>
    ''' sentido de ordenación
    ''' </summary>
    Private m_vOrdenListViewArchivos As SortOrder
    Private m_sRutaSeleccionada As String

#Region " CONSTANTES "


    ''' <summary>
    ''' Tag values that mark what kind of item a tree node stands for; code comparing node tags must
    ''' use these exact strings, case included.
    ''' </summary>
    Private Const TAG_EXPEDIENTE As String = "Expediente"
    Private Const TAG_DOCUMENTO As String = "Documento"
    Private Const TAG_DIRECTORIO As String = "Directorio"
    Private Const TAG_ARCHIVO As String = "Archivo"
    Private Const TAG_BORRADO As String = "Borrado"

    ''' <summary>
    ''' Element names, upper case, kept apart from the node tags above.
    ''' </summary>
    Private Const TAG_TITULO As String = "TITULO"
    Private Const TAG_ESTRUCTURA As String = "ESTRUCTURA"


    ''' <summary>
    ''' Attribute names, all upper case; lookups have to use the same spelling and case.
    ''' </summary>
    Private Const ATRIBUTO_ID As String = "ID"
    Private Const ATRIBUTO_ID_FICHERO_CLIENTE As String = "IDFICHEROCLIENTE"
    Private Const ATRIBUTO_ID_DOCUMENTACION As String = "IDDOCUMENTACION"
    Private Const ATRIBUTO_TIPO As String = "TIPO"
    Private Const ATRIBUTO_NOMBRE As String = "NOMBRE"
    Private Const ATRIBUTO_CREAR_ID_ARCHIVO As String = "CREARIDARCHIVO"

    Private Const ATRIBUTO_ESTATUS_VERIFICADO As String = "VERIFICADO"
    Private Const ATRIBUTO_ENVIO_COMPLETO As String = "ENVIOCOMPLETO"
    Private Const ATRIBUTO_FIRMA As String = "FIRMAARCHIVO"
    Private Const ATRIBUTO_ID_FASE As String = "IDFASE"
    Private Const ATRIBUTO_SELLO_BACKGROUND As String = "SELLOBACKGROUND"
    Private Const ATRIBUTO_ID_ELEMENTO_FIRMADO As String = "IDELEMENTOFIRMADO"
    Private Const ATRIBUTO_ID_GRUPO_DOCUMENTAL As String = "IDGRUPODOCUMENTAL"

    ''' <summary>
    ''' A single comma separates certificate entries when several are joined into one string.
    ''' </summary>
    Private Const SEPARADOR_CERTIFICADOS As String = ","

    ''' <summary>
    ''' Image indices numbered 0 to 29 with no gaps, one per node state; a new state would take 30,
    ''' and changing a number moves every node that uses it onto a different image.
    ''' </summary>
    Private Const CARPETA_INDEX As Integer = 0
    Private Const DOCUMENTO_INDEX As Integer = 1
    Private Const DOCUMENTO_RETENIDO_INDEX As Integer = 2
    Private Const DOCUMENTO_VISADO_INDEX As Integer = 3
    Private Const EXPEDIENTE_INDEX As Integer = 4
    Private Const FICHERO_INDEX As Integer = 5
    Private Const FICHERO_VERIFICADO_KO_INDEX As Integer = 6
    Private Const FICHERO_VERIFICADO_OK_INDEX As Integer = 7
    Private Const MEMORIA_INDEX As Integer = 8
    Private Const MEMORIA_VERIFICADO_KO_INDEX As Integer = 9
    Private Const MEMORIA_VERIFICADO_OK_INDEX As Integer = 10
    Private Const OTRO_DOCUMENTO_INDEX As Integer = 11
    Private Const PLANO_INDEX As Integer = 12
    Private Const PLANO_VERIFICADO_KO_INDEX As Integer = 13
    Private Const PLANO_VERIFICADO_OK_INDEX As Integer = 14
    Private Const PRESUPUESTO_INDEX As Integer = 15
    Private Const PRESUPUESTO_VERIFICADO_KO_INDEX As Integer = 16
    Private Const PRESUPUESTO_VERIFICADO_OK_INDEX As Integer = 17
    Private Const FICHERO_FIRMADO As Integer = 18
    Private Const FICHERO_FIRMADO_POR_TODOS As Integer = 19
    Private Const DOCUMENTO_EDITABLE As Integer = 20
    Private Const DOCUMENTO_NO_EDITABLE As Integer = 21
    Private Const CARPETA_TORTAFEN As Integer = 22
    Private Const DOCUMENTO_PREPARADOPARARETIRAR_INDEX As Integer = 23
    Private Const DOCUMENTO_RETENIDO_ENVIO_CERRADO As Integer = 24
    Private Const DOCUMENTO_RETIRADO_INDEX As Integer = 25
    Private Const DOCUMENTO_CORREGIDO_ENVIO_CERRADO_INDEX As Integer = 26
    Private Const FIRMA As Integer = 27
    Private Const PAPELERA As Integer = 28
    Private Const VERSION As Integer = 29

    ''' <summary>
    ''' Only columns 1 and 5 get a width (296 and 120); every other column is set to 0 and so takes
    ''' no visible space in the list.
    ''' </summary>
    Private Const CONST_ANCHO1_COLUMNA_LISTVIEW As Integer = 296
    Private Const CONST_ANCHO2_COLUMNA_LISTVIEW As Integer = 0
    Private Const CONST_ANCHO3_COLUMNA_LISTVIEW As Integer = 0
    Private Const CONST_ANCHO4_COLUMNA_LISTVIEW As Integer = 0
    Private Const CONST_ANCHO6_COLUMNA_LISTVIEW As Integer = 0
    '[RQF-039]
    Private Const CONST_ANCHO5_COLUMNA_LISTVIEW As Integer = 120
    Private Const CONST_ANCHO7_COLUMNA_LISTVIEW As Integer = 0

    ''' <summary>
    ''' These are resource keys, not display text; the shown message is looked up with them in the
    ''' current language.
    ''' </summary>
    Private Const KEY_MENSAJE_GUARDAR_OK As String = "TextEstructuraGuardadaOK"
    Private Const KEY_TAMANO_CERTIFICADO As String = "BitsCertificado"
    Private Const KEY_CARPETA_DESCARGADOS As String = "CarpetaDocumentosDescargados"
    Private Const KEY_RUTA_CERTIFICADO_TORTAFEN As String = "RutaCertificadoTORTAFEN"
    Private Const KEY_DIRECTORIO_BASE_REMOTO As String = "RemoteDocStructPath"
    Private Const KEY_TEXTO_ERROR_ABRIR_FICHERO_FISICO As String = "TextErrorAbrirFicheroFisico"
    Private Const KEY_TEXTO_ERROR_TOKEN As String = "TextErrorTokenNecesario"
    Private Const KEY_TEXTO_INTRODUCIR_TOKEN As String = "TextInsertarToken"
    Private Const KEY_TEXTO_NO_ESTRUCTURA_BASICA As String = "TextNoHayEstructuraBasica"
    Private Const KEY_CARPETA_TEMPORALES As String = "CarpetaTemporales"
    Private Const KEY_RUTA_INI_PDF995 As String = "RutaFicheroIniPDF995"
    Private Const KEY_TEXTO_ERROR_PDF995 As String = "TextFicheroIniNoEncontrado"
    Private Const KEY_NOMBRE_IMPRESORA_PDF995 As String = "NombreImpresoraPDF995"
    Private Const KEY_ERROR_DESCARGA_FICHERO As String = "TextErrorDescargaFichero"
    Private Const KEY_TEXTO_CAMBIO_TRATAMIENTO As String = "TextErrorCambioTratamiento"
    Private Const KEY_TEXTO_DEBEN_EXISTIR_FICHEROS As String = "TextDebenExistirFicheros"
    Private Const KEY_TEXTO_PREGUNTA_ENVIO_COMPLETO As String = "TextPreguntaEnvioCompleto"

    'Key de Sentencias para documentación Obligatoria
    Private Const KEY_TEXTO_DOC_DEBE_TENER_COLEGIADOS As String = "TextDebeTenerColegiados"
    Private Const KEY_TEXTO_DOC_DEBE_TENER_COLEGIADOS_PROPIETARIOS As String = "TextDebeTenerColegiadosPropietarios"
    Private Const KEY_TEXTO_DOC_DEBE_TENER_ENCARGANTES As String = "TextDebeTenerEncargantes"

    ''' <summary>
    ''' Message key paired with MAX_LONGITUD_NOMBRE_FICHERO below, a 50-character limit on file
    ''' names.
    ''' </summary>
    Private Const KEY_TEXTO_ERROR_MAX_LONGITUD_NOMBRE_FICHERO As String = "TextErrorMaxLongitudNombreFichero" 'CAL-640
    Private Const KEY_TEXTO_ERROR_EXTENSION_DE_FICHERO_INCORRECTA As String = "TextErrorExtensionDeFicheroIncorrecta" 'ERROR 0005279: Error en nombre de ficheros con caracter incorrecto
    Private Const KEY_TEXTO_VACIO As String = "TextVacio" 'ERROR 0005279: Error en nombre de ficheros con caracter incorrecto
    ''' <summary>
    ''' Messages for files not yet reviewed and for complete sending allowed only on documents,
    ''' folders and cases.
    ''' </summary>
    Private Const KEY_NO_VISAR_ARCHIVOS_NO_REVISADOS As String = "TextNoVisarArchivosNoRevisados"
    Private Const KEY_TEXTO_SÓLO_ENVIO_COMPLETO_EN_DOCS_CARPETAS_Y_EXPS As String = "TextSoloEnvioCompletoEnDocsCarpetasYExps"
    Private Const KEY_TEXTO_FICHERO_DEMASIADO_GRANDE As String = "TextFicheroDemasiadoGrande"
    ''' <summary>
    ''' Key under which the maximum file size is configured, paired with
    ''' KEY_TEXTO_FICHERO_DEMASIADO_GRANDE for the warning text.
    ''' </summary>
    Private Const KEY_FICHERO_TAMAÑO_MAXIMO As String = "Tamaño_Maximo_Fichero"

    ''' <summary>
    ''' Máximo número de caracteres permitidos para el path/ruta
    ''' </summary>
    Private Const MAX_LONG_RUTA As Integer = 225
    ''' <summary>
    ''' Messages for a file name already in a directory node and for a file that is open or
    ''' write-protected.
    ''' </summary>
    Private Const KEY_TEXTO_ERROR_FICHERO_EXISTENTE As String = "TextErrorFicheroExistenteEnNodoDirectorio"
    Private Const KEY_TEXTO_ERROR_ARCHIVO_PROTEGIDO As String = "TextMessageAchivoAbiertoProtegidoContraEscritura"

    Private Const KEY_TEXTO_DOC_DEBE_PREPARAR_ENVIO_COMUNICACION_ENCARGO As String = "TextDebeEnviarEncargo"

    ''' <summary>
    ''' Message keys for the signing flow: success, files or elements still unsigned, and no
    ''' certificates available.
    ''' </summary>
    Private Const KEY_MENSAJE_FIRMAR_OK As String = "TextFirmaOK"
    Private Const KEY_TEXTO_DOC_DEBE_TENER_TODOS_LOS_FICHEROS_FIRMADOS As String = "TextDebeTenerFicherosFirmados"
    Private Const KEY_TEXTO_DOC_DEBE_TENER_TODOS_LOS_FICHEROS_ELEMENTOS_FIRMADOS As String = "TextDebeTenerFicherosElementosFirmados"
    Private Const KEY_TEXTO_DOC_DEBE_TENER_CERTIFICADOS_PARA_FIRMAR As String = "TextDebeTenerCertificadosDisponiblesEnDocumentoParaFirmar"
    Private Const MAX_LONGITUD_NOMBRE_FICHERO As Integer = 50
    ''' <summary>
    ''' Written with a leading dot and in lower case, the same shape Path.GetExtension returns for
    ''' "plano.pdf".
    ''' </summary>
    Private Const EXTENSION_FICHERO_PDF As String = ".pdf"

    ''' <summary>
    ''' Máximo nivel de anidamiento de carpetas de documentación
    ''' </summary>
    Private Const MAX_NIVEL_ANIDAMIENTO_CARPETAS As Integer = 3

    ''' <summary>
    ''' Layout values in pixels: the details list view is not placed higher than 32, and controls
    ''' are kept 4 apart.
    ''' </summary>
    Private Const TOP_MINIMO_LISTVIEWDETALLES As Integer = 32
    Private Const SEPARACION_ENTRE_CONTROLES As Integer = 4

#End Region

#Region " FUENTES "

    ''' <summary>
    ''' Regular, bold and bold Tahoma fonts used when painting node text.
    ''' </summary>
    Private m_FontNormal As Font
    Private m_FontBold As Font
    Private m_FontBoldTahoma As Font

#End Region

#Region " PROPIEDADES "

    ''' <summary>
    ''' Gives callers the types dataset already held by the form, without copying it.
    ''' </summary>
    Public ReadOnly Property DataSetTipos() As DataSet
        Get
            ' A LogSavedException is passed through untouched so an error already logged is not
            ' logged a second time.
            Try
                Return m_frm.m_dSetTipos

            Catch oLogEx As LogSavedException
                Throw oLogEx
            Catch ex As Exception
                ' Any other failure is logged remotely first and then replaced, so the original
                ' exception detail only survives in the log.
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Propiedad que devuelve el dataset con toda la estructura de un documento
    ''' </summary>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <returns>DataSet con la estructura</returns>
    Public ReadOnly Property DataSetEstructura(ByVal iIdDocumento As Integer) As DataSet
        Get
            ' A new EstructuraDocumental is created on every read, so reading the property twice
            ' for document 5 calls DameEstructura twice; callers should keep the returned DataSet
            ' rather than read it repeatedly.
            Dim oEstructura As New EstructuraDocumental
            Try
                ' The structure is chosen by the form's case id, the given document id and the
                ' current resource language converted to its integer value.
                Return oEstructura.DameEstructura(m_frm.m_iIdExpediente, iIdDocumento, CType(ResourcesPool.ActualLanguage, Integer))

            Catch oLogEx As LogSavedException
                Throw oLogEx
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Obtiene o establece el ContadorNodos
    ''' 0338: Control de nodos de la estructura documental.
    ''' </summary>
    Public Property ContadorNodos() As Integer
        Get
            ' Reading the field cannot fail, so these handlers only keep the same shape as the
            ' other properties.
            Try
                Return m_iContadorNodos
            Catch oLogEx As LogSavedException
                Throw oLogEx
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                ' No range or duplicate check is made; whatever the caller counts is stored as
                ' given.
                m_iContadorNodos = value
            Catch oLogEx As LogSavedException
                Throw oLogEx
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Public ReadOnly Property ArrayNodosBorrados() As ArrayList
        Get
            Try
                ' The list object itself is returned, so callers can add or remove deleted nodes
                ' in it but cannot replace the field.
                Return m_oArrayNodosBorrados
            Catch oLogEx As LogSavedException
                Throw oLogEx
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
    End Property


#End Region


End Class
