' Declares the synchronisation settings for the TorneRa client and shows a waiting splash while it
' receives the certificates table from the server. The constants are resource keys, table names
' and tokens. The TablaSincronizar arrays list each table with the key columns that identify its
' rows, grouped as entity data, document-per-case data and case-level data.
' SincronizarTablaCertificados shows the splash, checks the connection with an HTTP ping and calls
' SincronizaTablaCertificados only if that succeeds, then reports the outcome to the user. Every
' member uses the same error handling: an exception that is not a LogSavedException is logged and
' replaced by a LogSavedException, so callers only see exceptions that are already logged.
Imports System.Data
Imports System.Windows.Forms
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic
Imports Generic.Resources
Imports Generic.Databases
Imports System.Drawing
Imports Generic.UtilityForms
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports Gui.Forms
Imports Generic.AppUpdater
Imports System.Text
Imports System.Collections
Imports System.Security.Cryptography
Imports System.Web.Services
Imports System.Security.Cryptography.X509Certificates
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Partial Public Class EnviarRecibir
    Implements IDisposable

#Region "Constantes"
    Private Const KEY_URL_PING As String = "UrlPing"
    Private Const CLAVE_IMAGEN_ENVIAR As String = "imgEnviando"
    ''' <summary>
    ''' Resource key passed to ResourcesPool.GetBitmap in SincronizarTablaCertificados to get the
    ''' image the waiting splash shows while data is received.
    ''' </summary>
    Private Const CLAVE_IMAGEN_RECIBIR As String = "imgRecibiendo"
    Private Const m_URL_UPDATER As String = "UrlUpdater"
    Private Const TABLA_NO_ACTUALIZABLE_ARCHIVOS As String = "NOACTUALIZABLE_Archivos_Descargar"
    Private Const CAMPO_BAJAR_ARCHIVOS As String = "bajar_archivo"

    Private Const XML_OK As String = "<OK/>"

    Private Const TABLA_ARCHIVOS_DESCARGABLES As String = "TABLA_ARCHIVOS_NO_EXISTENTES_CLIENTE"

#End Region
#Region "Atributos"

    'Actualizable entidades
    Private m_sTablasUpdateEntidades() As TablaSincronizar = {
        New TablaSincronizar("DATOS_ENTIDADES_ENTIDADES_MAIL", "id_Entidad"), _
        New TablaSincronizar("DATOS_ENTIDADES_ENTIDADES_TELEFONOS", "id_Entidad"), _
            New TablaSincronizar("DATOS_ENTIDADES_ENTIDADES_TELEFONOS", "id_Entidad"), _
            New TablaSincronizar("DATOS_ENTIDADES_Personas", "id_Entidad"), _
            New TablaSincronizar("DATOS_OBJETOS_DOMICILIOS", "Id_Objeto_Con_Domicilio"), _
            New TablaSincronizar("DATOS_ENTIDADES_ENTIDADES_CUENTAS_BANCARIAS", "id_Entidad"), _
            New TablaSincronizar("ARQ_COLEGIADOS", "id_Entidad"), _
            New TablaSincronizar("Usuarios", "id_Entidad"), _
            New TablaSincronizar("ARQ_autorizados", "id_Entidad"), _
            New TablaSincronizar("CERTIFICADOS", "id_Entidad"), _
            New TablaSincronizar("CONCEPTOS_ECONOMICOS", "id_Entidad_Destino")}

    'Campos
    Private Const COLUMNA_PK As String = "$COLUMNA_PK"
    Private Const TABLA_ENTIDADES As String = "$TABLA_DATOS_ENTIDAD"
    Private Const TABLA_PEDIDA As String = "$TABLA_PEDIDA"

    ''' <summary>
    ''' DOCUMENTOS EXPEDIENTES
    ''' </summary>
    Private m_oTablasArqAutorizadosDocumentosExpediente() As TablaSincronizar = {
        New TablaSincronizar("Expedientes", "id_Expediente"), _
        New TablaSincronizar("CARPETAS", "id_Expediente", "Id_Carpeta"), _
        New TablaSincronizar("DOCUMENTOS", "id_Expediente", "Id_Documento"), _
        New TablaSincronizar("DOCUMENTOS_ATRIBUTOS", "id_Expediente", "Id_Documento", "Id_Atributo"), _
        New TablaSincronizar("DOCUMENTOS_Fases_Edificacion", "id_Expediente", "Id_Documento", "Id_Fase", "Grupo"), _
        New TablaSincronizar("DOCUMENTOS_DatosTecnicos", "id_Expediente", "Id_Documento"), _
        New TablaSincronizar("DOCUMENTOS_Superficies_Baremar", "id_Expediente", "Id_Documento", "Id_Superficie"), _
        New TablaSincronizar("Baremacion", "id_Expediente", "Id_Documento", "Id_Documento_Incluido"), _
        New TablaSincronizar("Baremacion_OtrosTrabajos", "id_Expediente", "Id_Documento"), _
        New TablaSincronizar("Baremacion_Parametros", "id_Expediente", "Id_Documento", "Id_Parametro"), _
        New TablaSincronizar("Honorarios", "id_Expediente", "Id_Documento"), _
        New TablaSincronizar("Honorarios_Edificacion", "Id_Expediente", "Id_Documento", "Id_Fase", "Grupo"), _
        New TablaSincronizar("Honorarios_OtrosTrabajos", "Id_Expediente", "Id_Documento", "Id_Trabajo"), _
        New TablaSincronizar("Incidencias_DOCUMENTOS", "id_Expediente", "Id_Documento", "Num_Incidencia"), _
        New TablaSincronizar("Estudios_Seguridad_Salud", "id_Expediente", "Id_Fase_SS", "ID_Orden"), _
        New TablaSincronizar("DOCUMENTOS_Encargantes", "id_Expediente", "Id_Documento", "Id_Encargante"), _
        New TablaSincronizar("Encargantes_Representantes", "id_Expediente", "Id_Documento", "Id_Encargante", "Id_Representante"), _
        New TablaSincronizar("DOCUMENTOS_Colegiados", "id_Expediente", "Id_Documento", "Id_Colegiado"), _
        New TablaSincronizar("Conceptos_Economicos", New String() {"Id_Concepto"}), _
        New TablaSincronizar("Minutas", New String() {"Id_Minuta"}), _
        New TablaSincronizar("Conceptos_Economicos_Visado", "Id_Expediente", "Id_Documento", "Id_Concepto"), _
        New TablaSincronizar("DOCUMENTOS_Colegiados_Funciones", "id_Expediente", "Id_Documento", "Id_Colegiado", "Id_Funcion"), _
        New TablaSincronizar("DOCUMENTOS_Colegiados_Sociedades", "id_Expediente", "Id_Documento", "Id_Colegiado", "Id_Colegiado_Sociedad"), _
        New TablaSincronizar("Estructura_Documental", "Id_Expediente", "Id_Documento", "Id_Estructura"), _
        New TablaSincronizar("Estructura_Documental_Observaciones", "Id_Expediente", "Id_Documento", "Id_Estructura", "Id_Observacion"), _
        New TablaSincronizar("Estructura_Documental_Observaciones_Motivos", "Id_Expediente", "Id_Documento", "Id_Estructura", "Id_Observacion", "Id_Motivo"), _
        New TablaSincronizar("DOCUMENTOS_TIPO_OBRA", "id_Expediente", "Id_Documento"), _
        New TablaSincronizar("DOCUMENTOS_TIPOS_MODIFICACIONES", "id_Expediente", "Id_Documento"), _
        New TablaSincronizar("DOCUMENTOS_REFORMAS_PARCIALES", "id_Expediente", "Id_Documento", "Id_Reforma_Parcial"), _
        New TablaSincronizar("DOCUMENTOS_DOCUMENTACION_PARCIAL_VISADA", "id_Expediente", "Id_Documento", "Id_Documentacion_Parcial"), _
        New TablaSincronizar("DOCUMENTOS_ELEMENTOS_SINGULARES", "id_Expediente", "Id_Documento", "Id_Elemento_Singular"), _
        New TablaSincronizar("DOCUMENTOS_SUPERFICIES_SUPERVISION_TECNICA", "id_Expediente", "Id_Documento", "Id_Superficie"), _
        New TablaSincronizar("DOCUMENTOS_REFORMAS_PARCIALES_INSTALACIONES", "id_Expediente", "Id_Documento", "Id_Reforma_Parcial", "Id_Reforma_Parcial_Instalacion"), _
        New TablaSincronizar("DOCUMENTOS_Profesionales", "id_Expediente", "Id_Documento", "Id_Profesional"), _
        New TablaSincronizar("DOCUMENTOS_Profesionales_Funciones", "id_Expediente", "Id_Documento", "Id_Profesional", "Id_funcion"), _
        New TablaSincronizar("DOCUMENTOS_Colegiados_Sociedades_funciones", "id_Expediente", "Id_Documento", "Id_Colegiado", "Id_Colegiado_Sociedad", "Id_Funcion")}

    ''' <summary>
    ''' EXPEDIENTES
    ''' </summary>
    Private m_oTablasArqAutorizadosExpediente() As TablaSincronizar = {
        New TablaSincronizar("Estudios_Seguridad_Salud", "id_Expediente", "Id_Fase_SS", "ID_Orden"), _
        New TablaSincronizar("Libro_Ordenes", New String() {"id_Orden"}), _
        New TablaSincronizar("Libro_Incidencias", New String() {"id_Incidencia"}), _
        New TablaSincronizar("CALC_Expedientes_Datos", New String() {"id_Expediente"}), _
        New TablaSincronizar("Expedientes_Tipologias", "id_Expediente", "id_Tipologia", "id_tipo_tipologia"), _
        New TablaSincronizar("Expedientes_Superficies", "id_Expediente", "id_Superficies", "id_Historico"), _
        New TablaSincronizar("Expedientes_Tarifas", "id_Expediente", "id_Tarifa"), _
        New TablaSincronizar("Expedientes_Atributos", "id_Expediente", "id_atributo"), _
               New TablaSincronizar("Datos_Objetos_Domicilios", "Id_Objeto_Con_Domicilio", "Id_Domicilio", "Id_Tipo_Domicilio")}

    Private m_oAppUpdater As AppUpdater

    ''' <summary>
    ''' Directorios origen
    ''' </summary>
    Private oArrayDirectoriosAntiguos As Collections.ArrayList

    ''' <summary>
    ''' Directorios a copiar
    ''' </summary>
    Private oArrayDirectoriosNuevos As Collections.ArrayList

    ''' <summary>
    ''' Numero de serie almacenado en la bd 
    ''' </summary>
    Private m_sNumSerie As String

    ''' <summary>
    ''' Numero de serie con firma de datos y token
    ''' </summary>
    Private m_sFirmaNumSerieToken As String


#End Region

#Region "Metodos"

    ''' <summary>
    ''' The Try body is empty, so only the shared error handling is present: a LogSavedException
    ''' passes straight through, and any other exception is written to the log file and replaced by
    ''' a new LogSavedException.
    ''' </summary>
    Public Sub New()
        Try

        Catch _savedEx As Generic.Log.LogSavedException
            ' This exception was already logged where it was first caught, so it is passed up
            ' without logging it a second time.
            Throw _savedEx
        Catch _ex As Exception
            LogServer.SaveErrorInLogFile(_ex)
            ' The original exception is not given to the new one, so its details can only be found
            ' in the log entry written on the line above.
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same error handling as the constructor, with an empty Try body, so disposal itself
    ''' releases nothing here.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Try

        Catch _savedEx As Generic.Log.LogSavedException
            Throw _savedEx
        Catch _ex As Exception
            LogServer.SaveErrorInLogFile(_ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' LLama web server para sincronizar la tabla certificados y actualizar datos en el lado 
    ''' </summary>
    ''' <remarks>Necesario la actualizacion de datos con cliente y servidor </remarks>
    Public Function SincronizarTablaCertificados() As Boolean
        ' Starts as False, so the no-connection branch returns False without any further
        ' assignment.
        Dim _bResultado As Boolean = False
        ' Starts as Nothing so the Finally block can tell whether the splash was ever created
        ' before it tries to close it.
        Dim _frmEspera As FormSplash = Nothing
        Try

            Dim _Imagen As Bitmap = ResourcesPool.GetBitmap(CLAVE_IMAGEN_RECIBIR)

            _frmEspera = New FormSplash(_Imagen)
            _frmEspera.Icon = ResourcesPool.GetIcon("ImgIconoTorneRa")
            PresentacionLabelFormSplashSincro(_frmEspera)
            _frmEspera.Show()

            ' Set before the ping, so this text is already on screen while the synchronous
            ' connection check blocks.
            _frmEspera.StatusText = ResourcesPool.GetString("TextComprobandoConexion")

            ' Synchronisation runs only when the ping succeeds. Otherwise the user gets a
            ' no-connection error and the function returns False without contacting the server for
            ' data.
            If AccesoWebService.pingHTTP Then

                _frmEspera.StatusText = ResourcesPool.GetString("TextRecibiendoDatos")

                'Compruebo si tengo que ver los certificados

                _bResultado = Me.SincronizaTablaCertificados()

                ' The splash is refreshed, closed and disposed before the result message appears,
                ' so it does not stay on screen behind the modal message box.
                _frmEspera.Refresh()
                _frmEspera.Close()
                _frmEspera.Dispose()

                ' Only the Boolean from SincronizaTablaCertificados decides the message. Success
                ' shows TextSincronizacionOK, and any False result shows the generic
                ' TextDefaultErrorSincro text without further detail.
                If _bResultado Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSincronizacionOK"))
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextDefaultErrorSincro"))
                End If

            Else
                ' On this branch the splash is closed before ShowError, so the error dialog is not
                ' covered by the waiting form.
                _frmEspera.Close()
                _frmEspera.Dispose()

                ' DefaultError and the TextSinConexion string come from ResourcesPool, so the
                ' wording shown to the user is taken from resources and not from this code.
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextSinConexion"))
            End If

        Catch _savedEx As Generic.Log.LogSavedException
            ' An exception that has already been logged, possibly one raised inside
            ' SincronizaTablaCertificados, reaches the caller unchanged. In that case the Return
            ' below is never reached.
            Throw _savedEx
        Catch _ex As Exception
            ' Any other failure, such as a missing resource or a failed form call, is logged here
            ' before it is wrapped, so nothing is swallowed silently.
            LogServer.SaveErrorInLogFile(_ex)
            Throw New LogSavedException
        Finally
            ' Finally runs on every exit, including when an exception escapes from the ping or
            ' from the synchronisation before the explicit Close calls above run, so the splash is
            ' also shut in those cases. On the normal paths this repeats the Close and Dispose
            ' already done above.
            If Not _frmEspera Is Nothing Then
                _frmEspera.Close()
                _frmEspera.Dispose()
            End If
        End Try
        ' Reached only when no exception was thrown. The value is True only when the ping
        ' succeeded and SincronizaTablaCertificados returned True. For example, a failed ping
        ' returns False, and so does a completed synchronisation that reported failure.
        Return _bResultado
    End Function

#End Region
End Class
