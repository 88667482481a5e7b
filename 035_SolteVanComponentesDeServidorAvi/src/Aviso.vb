Imports SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Log.Server.LogServer
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Server.SendMail
Imports Generic.ServiceComponents.Server
Imports Generic.ServiceComponents.Server.SendMail.MessageTypes
Imports System.Collections
Imports System.Threading
Imports System.IO

''' <summary>
''' One notice: builds its text from data and an XSL template, stores it in the queue with its
''' pending destinations, and later sends it by e-mail, PDF report or SMS, deleting each destination
''' once delivered.
''' </summary>
Public Class Aviso

#Region "Variables Locales"

    Private m_iIdAviso As Integer
    Private m_iIdTipoSerie As Constantes.ETipoSerie
    Private m_iIdTipoCanal As Constantes.ETipoCanal
    Private m_iIdTipoFormatoAviso As Constantes.ETipoFormatoAviso
    Private m_iIdEntidad As Integer
    Private m_sMensaje As String
    Private m_dFechaGeneracion As DateTime
    Private m_iIdObjetoUnicoAvisable As Number
    Private m_sUsuario As String
    Private m_bEnEspera As Boolean

    Private m_sFicherosAdjuntos As String 'Guarda los ficheros adjuntos a un aviso
    Private m_iAcuseRecibo As Number

#End Region

#Region "Constantes"

    'Key para obtener la configuración de la ruta de las plantillas xsl en el fichero .config
    Private Const KEY_RUTA_PLANTILLAS As String = "RutaPlantillasXsl"

    Private Shared m_sRutaPlantillas As String

    'Usuario para cuando se realizan procesos en servidor
    Private Const KEY_USUARIO_DE_SERVIDOR As String = "NombreUsuarioQueRegistraCuandoElSistemaMandaAvisos"

    'Servidor que se utiliza para el envío de correo
    Private Const KEY_SERVIDOR_ENVIO_SMTP As String = "ServidorCorreo"

    'Cuenta de correo en copia oculta
    Private Const KEY_SERVIDOR_ENVIO_BCC As String = "CuentaCorreoBcc"

    'Mensaje de Error
    Private Const ERROR_PLANTILLA_NO_EXISTE As String = "La XSL para componer el aviso está vacía o no existe."

    'Mensaje de Error
    Public Const MENSAJE_DATOS_INCOMPLETOS As String = "No se cumplen los requisitos para generar un aviso a la entidad"

    'Mensaje de Error
    Public Const MENSAJE_SIN_DESTINO As String = "No hay destino para el canal existente"

    'Remitente por defecto para los mensajes de aviso
    Private Const KEY_FROM_PARA_MENSAJES_AVISO As String = "RemitenteEMail"
    'Asunto por defecto para los mensajes de aviso
    Private Const KEY_SUBJECT_PARA_MENSAJES_AVISO As String = "AsuntoEMail"

    'Usuario que accede al servicio de mensajes SMS
    Private Const KEY_USUARIO_ENVIO_SMS As String = "UsuarioEnvioSMS"

    'Contraseña de acceso al servicio de mensajes SMS
    Private Const KEY_PASSWORD_ENVIO_SMS As String = "ContrasenEnvioSMS"
    Private Const KEY_ENVIO_SMS_ACTIVADO As String = "EnvioSMSActivado"
    'Dirección email de la persona que no recibe avisos.
    Private Const KEY_USUARIO_ERROR_ENVIANDO_AVISO As String = "MailError"
    'Dirección email para el control del envío por email en aviso de documentos caducados
    Private Const KEY_MAIL_AVISOS As String = "MailAvisos"
#End Region

#Region "Probiedades de Lectura"

    ReadOnly Property IdAviso() As Integer
        Get
            Return m_iIdAviso
        End Get
    End Property

#End Region

#Region "Constructores"

    Shared Sub New()
        ' Fills the shared template folder once for the type. An error here reaches callers as a
        ' TypeInitializationException on first use of the class.
        Try
            'Carga las Plantillas bajo la ruta definida en el fichero de configuración
            m_sRutaPlantillas = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_RUTA_PLANTILLAS) & "\"
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try
    End Sub


    'Constructor por defecto
    Public Sub New()
        ' Recomputes the same shared folder. The value is shared by all instances, so every New
        ' overwrites it for all of them.
        Try
            'Carga las Plantillas bajo la ruta definida en el fichero de configuración
            m_sRutaPlantillas = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(KEY_RUTA_PLANTILLAS) & "\"
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub

    'Constructor de un Aviso que NO TIENE PARÁMETROS VARIABLES, que se lanza cuando se llama a la aplicación que manda los avisos
    'Este constructor sólo carga el aviso no lo manda.
    Public Sub New(
           ByVal iIdTipoSerie As Constantes.ETipoSerie,
           ByVal iIdTipoCanal As Constantes.ETipoCanal,
           ByVal iIdTipoFormatoAviso As Constantes.ETipoFormatoAviso,
           ByVal iIdEntidad As Integer,
           ByVal sUsuario As String,
           ByVal iIdObjetoUnicoAvisable As Integer,
           ByVal iEnumTipoObjetoAvisable As Constantes.ETipoObjetoAvisable,
           ByVal iTipoPlantillaXSL As Integer)

        Try
            m_iIdAviso = -1
            m_iIdTipoSerie = iIdTipoSerie
            m_iIdTipoCanal = iIdTipoCanal
            m_iIdTipoFormatoAviso = iIdTipoFormatoAviso
            m_iIdEntidad = iIdEntidad
            ' The generation time is when the object is built, not when it is queued or sent.
            m_dFechaGeneracion = DateTime.Now
            m_sUsuario = sUsuario
            m_sFicherosAdjuntos = ""
            m_iIdObjetoUnicoAvisable = New Number(iIdObjetoUnicoAvisable)

            m_bEnEspera = False

            ' The fields must be set before this call, since CommonNew reads them to pick the
            ' template, check the destination and queue the aviso.
            CommonNew(Nothing, iEnumTipoObjetoAvisable, iTipoPlantillaXSL, Nothing)

        Catch ex As BusinessException
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub

    Public Sub New(
           ByVal iIdTipoSerie As Constantes.ETipoSerie,
           ByVal iIdTipoCanal As Constantes.ETipoCanal,
           ByVal iIdTipoFormatoAviso As Constantes.ETipoFormatoAviso,
           ByVal iIdEntidad As Integer,
           ByVal sUsuario As String,
           ByVal iIdObjetoUnicoAvisable As Integer,
           ByVal iEnumTipoObjetoAvisable As Constantes.ETipoObjetoAvisable,
           ByVal iTipoPlantillaXSL As Integer,
           ByVal bEnEspera As Boolean,
           ByVal sFicherosAdjuntos As String,
           ByVal iAcuseRecibo As Number,
           ByVal Values() As Object
           )

        Dim oEntidad As Entidad = New Entidad()
        Try
            m_iIdAviso = -1
            m_iIdTipoSerie = iIdTipoSerie
            m_iIdTipoCanal = iIdTipoCanal
            m_iIdTipoFormatoAviso = iIdTipoFormatoAviso
            m_iIdEntidad = iIdEntidad
            m_dFechaGeneracion = DateTime.Now
            m_sUsuario = sUsuario
            m_iIdObjetoUnicoAvisable = New Number(iIdObjetoUnicoAvisable)
            m_sFicherosAdjuntos = sFicherosAdjuntos
            m_bEnEspera = bEnEspera
            m_iAcuseRecibo = iAcuseRecibo

            CommonNew(Nothing, iEnumTipoObjetoAvisable, iTipoPlantillaXSL, Values)

        Catch ex As BusinessException
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub

    Public Sub New(
            ByVal iIdTipoSerie As Constantes.ETipoSerie,
            ByVal iIdTipoCanal As Constantes.ETipoCanal,
            ByVal iIdTipoFormatoAviso As Constantes.ETipoFormatoAviso,
            ByVal iIdEntidad As Integer,
            ByVal sUsuario As String,
            ByVal iIdObjetoUnicoAvisable As Integer,
            ByVal iEnumTipoObjetoAvisable As Constantes.ETipoObjetoAvisable,
            ByVal iTipoPlantillaXSL As Integer,
            ByVal bEnEspera As Boolean
            )

        Try
            m_iIdAviso = -1
            m_iIdTipoSerie = iIdTipoSerie
            m_iIdTipoCanal = iIdTipoCanal
            m_iIdTipoFormatoAviso = iIdTipoFormatoAviso
            m_iIdEntidad = iIdEntidad
            m_dFechaGeneracion = DateTime.Now
            m_sUsuario = sUsuario
            m_iIdObjetoUnicoAvisable = New Number(iIdObjetoUnicoAvisable)
            m_sFicherosAdjuntos = ""
            m_bEnEspera = bEnEspera
            m_iAcuseRecibo = New Number()

            CommonNew(Nothing, iEnumTipoObjetoAvisable, iTipoPlantillaXSL, Nothing)

        Catch ex As BusinessException
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub

    Public Sub New(
           ByVal iIdTipoSerie As Constantes.ETipoSerie,
           ByVal iIdTipoCanal As Constantes.ETipoCanal,
           ByVal iIdTipoFormatoAviso As Constantes.ETipoFormatoAviso,
           ByVal iIdEntidad As Integer,
           ByVal sUsuario As String,
           ByVal iIdObjetoUnicoAvisable As Integer,
           ByVal iEnumTipoObjetoAvisable As Constantes.ETipoObjetoAvisable,
           ByVal iTipoPlantillaXSL As Integer,
           ByVal bEnEspera As Boolean,
           ByVal sFicherosAdjuntos As String,
           ByVal iAcuseRecibo As Number,
           ByVal Values() As Object,
           ByVal dbtrans As IDbTransaction
           )

        Dim oEntidad As Entidad = New Entidad()
        Try
            m_iIdAviso = -1
            m_iIdTipoSerie = iIdTipoSerie
            m_iIdTipoCanal = iIdTipoCanal
            m_iIdTipoFormatoAviso = iIdTipoFormatoAviso
            m_iIdEntidad = iIdEntidad
            m_dFechaGeneracion = DateTime.Now
            m_sUsuario = sUsuario
            m_iIdObjetoUnicoAvisable = New Number(iIdObjetoUnicoAvisable)
            m_sFicherosAdjuntos = sFicherosAdjuntos
            m_bEnEspera = bEnEspera
            m_iAcuseRecibo = iAcuseRecibo

            CommonNew(dbtrans, iEnumTipoObjetoAvisable, iTipoPlantillaXSL, Values)

        Catch ex As BusinessException
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub
    Public Sub New(ByVal dbRow As DataRow, ByVal sUsuario As String)

        ' Rebuilds a queued aviso from its table row for sending. Attachments are left empty;
        ' e-mail attachments come from each destination's "adjuntos" column instead. Column values
        ' convert implicitly, so a value that cannot convert fails here and is logged.
        Try

            m_bEnEspera = dbRow("En_Espera")
            m_iIdAviso = dbRow("Id_Aviso")

            m_iIdTipoSerie = dbRow("Id_Tipo_Serie")
            m_iIdTipoCanal = dbRow("Id_Tipo_Canal")
            m_iIdTipoFormatoAviso = dbRow("Id_Tipo_Formato_Aviso")

            m_iIdEntidad = dbRow("Id_Entidad")

            ' A blank is appended to every message loaded from a row.
            m_sMensaje = dbRow("Mensaje") & " "
            m_dFechaGeneracion = dbRow("Fecha_Generacion")

            m_sUsuario = sUsuario

            m_sFicherosAdjuntos = ""
            m_iAcuseRecibo = New Number(dbRow("Acuse_Recibo"))

            'Nuevos campos
            m_iIdObjetoUnicoAvisable = New Number(dbRow("Id_Objeto_Unico_Avisable"))

        Catch ex As BusinessException
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Métodos"

    'Constructor de un Aviso que NO TIENE PARÁMETROS VARIABLES, que se lanza cuando se llama a la aplicación que manda los avisos
    '''<summary>
    ''' Constructor protegido que permite a los constructores de las clases que heredan de esta poder arrancar con un nuevo.
    ''' </summary>
    ''' <param name="dbTrans">Transacción dentro de la cual se inserta el aviso</param>
    ''' <param name="iIdEntidad">Id de la entidad</param>
    ''' <param name="iIdTipoSerie">Id del tipo de serie</param>
    ''' <param name="iIdTipoCanal">Id del tipo de canal</param>
    ''' <param name="iIdTipoFormatoAviso">Id del tipo de formato de aviso</param>
    ''' <param name="idObjetoUnicoAvisable">Id del objeto único avisable (normalmente IdDocumento o bien IdExpediente</param>
    ''' <param name="iEnumTipoObjetoAvisable">Id del tipo de objeto avisable</param>
    ''' <param name="iTipoPlantillaXSL">Id del tipo de plantilla que se utilizará para compner el mensaje</param>
    ''' <param name="sUsuario">Id del usuario que genera el aviso</param>
    ''' <remarks>
    ''' Constructor protegido.
    ''' La función lo que hace es inicializar el objeto, cargar los parámetros del aviso, componer el mensaje del aviso,
    ''' meter el objeto aviso en la cola de avisos y... optionalmente, lo envía
    ''' </remarks>
    Protected Sub CommonNew(
            ByVal dbTrans As IDbTransaction,
            ByVal iIdEntidad As Integer,
            ByVal iIdTipoSerie As Integer,
            ByVal iIdTipoCanal As Integer,
            ByVal iIdTipoFormatoAviso As Integer,
            ByVal idObjetoUnicoAvisable As Integer,
            ByVal iEnumTipoObjetoAvisable As Constantes.ETipoObjetoAvisable,
            ByVal iTipoPlantillaXSL As Integer,
            ByVal bEnEspera As Boolean,
            ByVal sUsuario As String)

        ' Sets the same fields as the public constructors, then runs the overload that composes
        ' and queues. The acknowledgement is left empty and no extra Values are passed.
        Try
            m_iIdAviso = -1
            m_iIdTipoSerie = iIdTipoSerie
            m_iIdTipoCanal = iIdTipoCanal
            m_iIdTipoFormatoAviso = iIdTipoFormatoAviso
            m_iIdEntidad = iIdEntidad
            m_dFechaGeneracion = DateTime.Now
            m_sUsuario = sUsuario
            m_iIdObjetoUnicoAvisable = New Number(idObjetoUnicoAvisable)
            m_sFicherosAdjuntos = ""
            m_bEnEspera = bEnEspera
            m_iAcuseRecibo = New Number()

            CommonNew(dbTrans, iEnumTipoObjetoAvisable, iTipoPlantillaXSL, Nothing)

        Catch ex As BusinessException
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdEntidad, iIdTipoSerie, idObjetoUnicoAvisable, iEnumTipoObjetoAvisable, sUsuario)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    '''<summary>
    ''' Constructor protegido que permite a los constructores de las clases que heredan de esta poder arrancar con un nuevo.
    ''' </summary>
    ''' <param name="dbTrans">Transacción dentro de la cual se inserta el aviso</param>
    ''' <param name="iEnumTipoObjetoAvisable">Id del tipo de objeto avisable</param>
    ''' <param name="iTipoPlantillaXSL">Id del tipo de plantilla que se utilizará para compner el mensaje</param>
    ''' <param name="Values">Array de objetos que contiene los datos adicionales que deben entregarse para componer avisos adicionales.</param>
    ''' <remarks>
    ''' Constructor protegido.
    ''' La función lo que hace es inicializar el objeto, cargar los parámetros del aviso, componer el mensaje del aviso,
    ''' meter el objeto aviso en la cola de avisos y... optionalmente, lo envía
    ''' </remarks>
    Protected Sub CommonNew(
     ByVal dbTrans As IDbTransaction,
     ByVal iEnumTipoObjetoAvisable As Constantes.ETipoObjetoAvisable,
     ByVal iTipoPlantillaXSL As Integer,
     ByVal Values() As Object)
        Dim dbCmdRutaPlantilla As IDbCommand
        Dim dtsRutaPlantilla As DataSet
        Dim oDelegacionTramiteObjetoAvisable As IAvisable
        Dim oExpedienteAvisable As IAvisable
        Dim sXMLDatos As String
        Dim oArquiectoGestor As Arquitecto
        Dim dbCmd As IDbCommand
        Dim dts As DataSet
        Dim iEsColegiado As Boolean

        Try

            oArquiectoGestor = New Arquitecto()
            ' -1 marks an aviso that has not been queued. InsertAviso replaces it with the next
            ' sequence value.
            m_iIdAviso = -1
            'Averiguamos si la entidad es Colegiado
            iEsColegiado = oArquiectoGestor.GetEsColegiado(m_iIdEntidad)

            If iEsColegiado = False Then 'Es delegación
                'Carga la ruta relativa de la Plantilla
                dtsRutaPlantilla = New DataSet
                dbCmdRutaPlantilla = Consultas.dbCmdSelectRutaCanalSerieFormatoPlantilla(2, m_iIdTipoCanal, m_iIdTipoSerie, m_iIdTipoFormatoAviso, iTipoPlantillaXSL)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdRutaPlantilla, dtsRutaPlantilla, "Ruta")
            Else
                If iEsColegiado = True Then 'Es delegación colegiado
                    'Carga la ruta relativa de la Plantilla
                    dtsRutaPlantilla = New DataSet
                    dbCmdRutaPlantilla = Consultas.dbCmdSelectPlantillaColegiado(2, m_iIdEntidad, m_iIdTipoSerie, m_iIdTipoCanal, iTipoPlantillaXSL)
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmdRutaPlantilla, dtsRutaPlantilla, "Ruta")
                End If
            End If

            'El siguiente codigo analiza en aviso que acabamos de crear y si el canal de envio tiene el destino selecionado 
            'si tiene un destino para envio de aviso no hacemos nada 
            'pero si no existe este destio tenemos que mandar una mensaje de error explicando que no se efectura el aviso
            If (DameDisponibilidadEntidadMedioEnvio(m_iIdEntidad, m_iIdTipoCanal, iEsColegiado) = True) Then

                dts = New DataSet()
                Select Case iEnumTipoObjetoAvisable
                    Case Constantes.ETipoObjetoAvisable.DOCUMENTO
                        oDelegacionTramiteObjetoAvisable = New Documento()
                        dts = oDelegacionTramiteObjetoAvisable.DameDatosParaAviso(CInt(m_iIdObjetoUnicoAvisable.Value), New Number(m_iIdTipoSerie), New Number(m_iIdEntidad), Values)
                        oDelegacionTramiteObjetoAvisable = Nothing

                    Case Constantes.ETipoObjetoAvisable.EXPEDIENTE
                        oExpedienteAvisable = New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente()
                        dts = oExpedienteAvisable.DameDatosParaAviso(dbTrans, CInt(m_iIdObjetoUnicoAvisable.Value), New Number(m_iIdTipoSerie), New Number(m_iIdEntidad), Values)
                        oExpedienteAvisable = Nothing

                End Select
                'Si se han obtenido datos del objeto avisable asociado a la serie con la que se ha lanzado
                If dts.Tables.Count > 0 Then
                'Construimos el mensaje.
                    'Cargamos los datos del usuario
                    dbCmd = Consultas.dbCmdSelectInfoUsuarioParaAvisos(2, m_sUsuario)
                    ' The user information is added as another table of the same DataSet, so the
                    ' XSL receives object data and user data in one XML document.
                    Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dts, "InformacionUsuario")
                    sXMLDatos = dts.GetXml()

                    ' Expects the template query to return at least one row; with none, Rows(0)
                    ' throws and the aviso fails as a logged error. A row with a null Ruta is
                    ' logged, and the raw data XML is queued as the message instead of failing.
                    If IsDBNull(dtsRutaPlantilla.Tables(0).Rows(0)("Ruta")) Then 'Si no hay plantilla xsl
                        Dim ex As Exception = New BusinessException(ERROR_PLANTILLA_NO_EXISTE)
                        LogServer.SaveErrorInLogFile(ex, sXMLDatos, m_iIdEntidad, m_iIdTipoSerie, m_iIdObjetoUnicoAvisable.Value, iEnumTipoObjetoAvisable, m_sUsuario)
                        m_sMensaje = sXMLDatos
                    Else 'Si la plantilla xsl existe
                        m_sMensaje = CrearMensaje(sXMLDatos, m_sRutaPlantillas & dtsRutaPlantilla.Tables(0).Rows(0)("Ruta"))
                        'Por un problema se ha grabado los simbolos < y > en el campo Base_Texto de la tabla Plantilla_Aviso. El tag correcto es <br/>.
                        'Por lo tanto quitamos los tags erroneos (&lt; y &gt;).
                        ' Además <br/> debe sustituirse por un blanco pues al hacer la transofrmación del xml pierde el lenguaje xhtml. Es lo que
                        'suele ponerse en los navegadores....
                        m_sMensaje = m_sMensaje.Replace("&lt;", "<")
                        m_sMensaje = m_sMensaje.Replace("&gt;", ">")
                        m_sMensaje = m_sMensaje.Replace("&amp;nbsp;", " ")
                        m_sMensaje = m_sMensaje.Replace("#@\\@#", "")
                        m_sMensaje = m_sMensaje.Replace("#@//@#", "")
                    End If
                    'Lo metemos en la Cola de Avisos
                    MeterEnCola(dbTrans)
                Else 'Sin datos: no se mete el aviso en la cola pues no hay destinatarios.
                    LogServer.SaveErrorInLogFile(MENSAJE_DATOS_INCOMPLETOS & " Serie=" & m_iIdTipoSerie.ToString & ", Entidad=" & m_iIdEntidad.ToString & ", Objeto=" & m_iIdObjetoUnicoAvisable.ToString, m_sUsuario)
                    'Esta exception no puede devolverse cuando es una certificacion se ignorado en la llamda a CrearConParametros() y no 
                    'se ha propagado en este punto.
                    If m_iIdTipoSerie = Constantes.ETipoSerie.IdSerieCertificacionObra Or m_iIdTipoSerie = Constantes.ETipoSerie.IdSerieVisadoProyecto Then
                        Throw New BusinessException(MENSAJE_DATOS_INCOMPLETOS)
                    End If
                End If
            Else
                'Aqui se comprueba si el destino existe para el correo , teléfono , fax , etc
                'se crea un registro marcado como error pero no se lanza
                'lo mismo que ocurre cuando no hay plantilla
                LogServer.SaveErrorInLogFile(MENSAJE_SIN_DESTINO & " Canal" & m_iIdTipoCanal.ToString & ", Serie=" & m_iIdTipoSerie.ToString & ", Entidad=" & m_iIdEntidad.ToString & ", Objeto=" & m_iIdObjetoUnicoAvisable.ToString, m_sUsuario)
                Throw New BusinessException(MENSAJE_SIN_DESTINO)
            End If
        Catch ex As BusinessException
            Throw ex
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, m_iIdEntidad, m_iIdTipoSerie, m_iIdObjetoUnicoAvisable.Value, iEnumTipoObjetoAvisable, m_sUsuario)
            Throw New LogSavedException
        Finally
            dbCmdRutaPlantilla = Nothing
        End Try

    End Sub


    Public Sub MeterEnCola(ByVal dbTrans As IDbTransaction)

        Try
            ' Runs inside the caller's transaction; committing or rolling back is left to the
            ' caller.
            InsertAviso(dbTrans)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub
    Public Sub MeterEnCola()

        Dim oTrans As IDbTransaction
        Dim dbConn As IDbConnection

        Try
            ' Owns its transaction: it commits only if the insert succeeds, rolls back on any
            ' error, and always closes the transaction and connection.
            oTrans = Database.Item("DBCentral").OpenTransaction()
            dbConn = oTrans.Connection

            MeterEnCola(oTrans)

            oTrans.Commit()
        Catch exLog As LogSavedException
            If Not oTrans Is Nothing Then oTrans.Rollback()
            Throw exLog
        Catch ex As Exception
            If Not oTrans Is Nothing Then oTrans.Rollback()
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        Finally
            Database.Item("DBCentral").CloseTransaction(oTrans)
            Database.Item("DBCentral").CloseConnection(dbConn)
        End Try

    End Sub
    'Funciones que determinan si un aviso esta o no en espera
    ReadOnly Property EnEspera() As Boolean
        Get
            Return m_bEnEspera
        End Get
    End Property
    'Funciones que determinan si un aviso se envía automáticamente
    ReadOnly Property EsDeEnvioAutomatico() As Boolean
        Get
            Try
                ' Only e-mail and SMS count as automatic.
                Return (m_iIdTipoCanal = Constantes.ETipoCanal.CorreoElectronico) OrElse (m_iIdTipoCanal = Constantes.ETipoCanal.SMS)
            Catch exLog As LogSavedException
                Throw exLog
            Catch ex As Exception
                LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
            End Try
        End Get
    End Property

    Public Sub Confirmar()

        Try
            Dim oGestorAvisos As New GestorAvisos()

            ' Passes the current id, which is -1 unless the aviso has been queued or loaded from a
            ' row.
            oGestorAvisos.ConfirmarAviso(m_iIdAviso, m_sUsuario, "")

            oGestorAvisos = Nothing

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub

    'Método que envía un aviso
    Friend Function EnviarAviso() As Boolean

        ' Never throws: every error is logged, or was already logged, and the result is False, so
        ' the loop that calls this keeps going. True means the channel handler finished. For PDF
        ' and SMS that is any run without an exception; for plain e-mail it means at least one
        ' message was delivered. Avisos on hold, bulk printing and unhandled channels return
        ' False.
        Dim bSend As Boolean
        Try
            'Sólo mandamos los avisos que accetamos que se manden en el momento
            If Not m_bEnEspera Then

                Select Case m_iIdTipoCanal
                    Case Constantes.ETipoCanal.CorreoElectronico
                        If m_iIdTipoFormatoAviso = Constantes.ETipoFormatoAviso.PDF Then
                            'Si se ha especificado adjuntar informe en PDF
                            GenerarInformePDFPorCorreoElectronico()
                            bSend = True
                        Else
                            'Si no se ha especificado adjuntar informe en PDF: 
                            If EnviarAvisoPorCorreoElectronico() Then
                                bSend = True
                            End If
                        End If
                    Case Constantes.ETipoCanal.SMS 'Si el canal es SMS
                        EnviarAvisoPorSMS()
                        bSend = True
                    Case Constantes.ETipoCanal.IdCanalImpresionMasiva 'Si el canal es impresión masiva
                    Case Else 'Para aquellos canales que aún no hemos implementado...
                        'No hacemos nada por que si no el programa no podrá llamar a la función desde el Avisador y 
                        'no mandará nunca ningún aviso hasta que lo hayamos implementado...
                End Select

            End If
        Catch exLog As LogSavedException
            'No lanzamos la excepción pues no debe parar el programa que envía los avisos.....   
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            'No lanzamos la excepción pues el programma externo no se cargará bien y no enviará más avisos....
        End Try

        Return bSend

    End Function
    Private Function CrearMensaje(ByVal sXML As String, ByVal sRutaXSL As String) As String

        ' An empty or missing template path is logged, and the data XML is returned unchanged as
        ' the message.
        Try
            'Si no hay plantilla XSL
            '*************************
            If sRutaXSL Is Nothing OrElse sRutaXSL.Trim = "" Then
                Dim ex As Exception = New BusinessException(ERROR_PLANTILLA_NO_EXISTE)
                LogServer.SaveErrorInLogFile(ex, sXML, sRutaXSL)
                Return sXML
            Else 'Si hay plantilla XSL: se hace la transformación
                '****************************************************
                Return XmlUtils.XSLTransformation(sXML, False, sRutaXSL, True)
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sXML, sRutaXSL) : Throw New LogSavedException
        End Try

    End Function

    Private Sub InsertAviso(ByVal dbTrans As IDbTransaction)

        Dim dbCmd(1) As IDbCommand

        Try

            ' The id comes from the "Avisos" sequence before the insert and is kept in m_iIdAviso,
            ' so IdAviso, Confirmar and the sending methods all use it afterwards.
            m_iIdAviso = GetNextIdAviso() 'Obtenemos la secuencia del nuevo Aviso

            'Realizamos la inserción del aviso
            dbCmd(0) = Consultas.dbCmdInsertAviso(m_iIdAviso,
                                                  m_iIdTipoSerie,
                                                  m_iIdTipoCanal,
                                                  m_iIdTipoFormatoAviso,
                                                  m_iIdEntidad,
                                                  m_dFechaGeneracion,
                                                  m_sMensaje,
                                                  m_sUsuario,
                                                  m_iIdObjetoUnicoAvisable,
                                                  m_bEnEspera,
                                                  m_iAcuseRecibo,
                                                  m_sFicherosAdjuntos)
            dbCmd(0).Transaction = dbTrans
            'Si el aviso es Vía MAIL, creamos el registro en la cola de salida del aviso 
            If (m_iIdTipoCanal = Constantes.ETipoCanal.CorreoElectronico) Then
                'Creamos el registro de los destinatarios pendientes de envíos Mails
                dbCmd(1) = Consultas.dbCmdInsertAvisosDestinatariosPendientesMail(m_iIdAviso, "")
                ' For the two worker-record series the generic pending row is replaced by one with
                ' mail type IdMailTrabajador. Either way only one pending row is inserted.
                If (m_iIdTipoSerie = Constantes.ETipoSerie.IdSerieFichaTrabajadorTotal Or m_iIdTipoSerie = Constantes.ETipoSerie.IdSerieIdFichaTrabajadorParcial) Then
                    dbCmd(1) = Consultas.dbCmdInsertAvisosDestinatariosPendientesMail(m_iIdAviso, "", Constantes.TiposMail.IdMailTrabajador)
                End If
                dbCmd(1).Transaction = dbTrans

                ' The aviso row is written before its pending-destination row, which carries the
                ' same id. Both commands are given dbTrans.
                Database.Item("DBCentral").ExecuteQuery(dbCmd(0))
                Database.Item("DBCentral").ExecuteQuery(dbCmd(1))
            ElseIf (m_iIdTipoCanal = Constantes.ETipoCanal.SMS) Then
                'Creamos el registro de los destinatarios pendientes de envíos SMS
                dbCmd(1) = Consultas.dbCmdInsertAvisosDestinatariosPendientesSMS(m_iIdAviso)
                dbCmd(1).Transaction = dbTrans

                Database.Item("DBCentral").ExecuteQuery(dbCmd(0))
                Database.Item("DBCentral").ExecuteQuery(dbCmd(1))
            Else 'Comparte el control de envío con los ciudadanos
                ' Other channels get only the aviso row and no pending destinations.
                Database.Item("DBCentral").ExecuteQuery(dbCmd(0))
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub

    'Obtiene la secuencia del siguiente aviso
    Private Function GetNextIdAviso() As Integer

        Try
            Return Database.Item("DBCentral").Sequences.GetNextSequence("Avisos")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Function

    Private Function EnviarAvisoPorCorreoElectronico() As Boolean
        Dim oSendMail As Generic.ServiceComponents.Server.SendMail
        Dim dtsDestinosDeAviso As DataSet
        Dim drDestinoDeAvisoActual As DataRow
        Dim sFrom As String
        Dim sSubject As String
        Dim sMailServer As String
        Dim sMailServerBCC As String
        Dim oGestorAvisos As GestorAvisos
        Dim iDelegacionTramiteAviso As Integer
        Dim bEnviado As Boolean

        Dim dsAviso As DataSet
        Dim sPathUnidadDocumental As String
        Dim sPathLegajoAlmacenDocumentos As String


        Dim sListaAdjuntos() As String
        Dim i As Integer

        Try
            'Recuperamos la delegación para obtener el correo remitente
            iDelegacionTramiteAviso = iGetDelegacionTramiteObjetoAvisable(m_iIdAviso)
            'Recuperamos del config y si no existe del registro el correo (campo valor) remitente
            sFrom = sGetDireccionCorreoRemitente(iDelegacionTramiteAviso)

            'Si el resultado de la búsqueda de correo remitente es vacío, recogemos el predefinido
            If sFrom.Trim = "" Then
                sFrom = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_FROM_PARA_MENSAJES_AVISO)
            End If

            'Parámetros de salida que no se obtiene de la BBDD sino del fichero de configuración.
            sSubject = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_SUBJECT_PARA_MENSAJES_AVISO)
            sMailServer = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_SERVIDOR_ENVIO_SMTP)
            sMailServerBCC = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_SERVIDOR_ENVIO_BCC)

            dtsDestinosDeAviso = dSetDestinosDeAviso(m_iIdAviso)

            'Control para no acceder a la tabla de una transformación si ya se ha hecho en el bucle
            For Each drDestinoDeAvisoActual In dtsDestinosDeAviso.Tables(0).Rows

                ' The two folder paths are read once, on the first row that has attachments, and
                ' reused for the rest of the loop. A Nothing string compares equal to "" in Visual
                ' Basic, so the first check passes before anything is loaded.
                If sPathUnidadDocumental = "" AndAlso _
                    (Not drDestinoDeAvisoActual("adjuntos") Is DBNull.Value AndAlso _
                     drDestinoDeAvisoActual("adjuntos") <> "") Then
                    'Si se han adjuntado documentos sin ser ciudadano
                    Dim oEntidad As Entidad = New Entidad
                    sPathUnidadDocumental = oEntidad.GetPathConfig("DocumentacionDocumentos")
                    sPathLegajoAlmacenDocumentos = oEntidad.GetPathConfig("DocumentacionAlmacenDocumentos")
                End If

                ' Rows whose Destino is empty are skipped and never deleted, so they stay in the
                ' pending list.
                If drDestinoDeAvisoActual("Destino") <> "" Then
                    'Construimos el envío de correo electrónico
                    oSendMail = New Generic.ServiceComponents.Server.SendMail()
                    oSendMail.From = sFrom
                    oSendMail.Subject = sSubject
                    oSendMail.ToPerson = drDestinoDeAvisoActual("Destino")
                    oSendMail.MailServer = sMailServer

                    'Combrobamos que el fichero  de mensaje XML contenga el tag correcto:
                    ' Si es así cortamos el XML ya que sino el envío por correo electrónico sale mal
                    ' ya que manda una lista larga de fuentes con letras raras....
                    If m_sMensaje.IndexOf("</BODY></HTML>") <> -1 Then
                        Dim sMensaje As String
                        ' Keeps everything up to the first "</BODY></HTML>" and re-appends that
                        ' tag, so anything the transformation produced after it is dropped. For
                        ' example, "<HTML><BODY>Hola</BODY></HTML>xyz" becomes
                        ' "<HTML><BODY>Hola</BODY></HTML>". The result is written back to
                        ' m_sMensaje, so later recipients and the support copy get the cut text,
                        ' and cutting it again changes nothing.
                        sMensaje = m_sMensaje.Substring(0, m_sMensaje.IndexOf("</BODY></HTML>")) + "</BODY></HTML>"
                        m_sMensaje = sMensaje
                    End If
                        oSendMail.Message = m_sMensaje
                        oSendMail.MessageType = SendMail.MessageTypes.IdFormatHTML
                        'Si hay adjuntos los cargamos
                        If Not drDestinoDeAvisoActual("adjuntos") Is DBNull.Value AndAlso _
                            drDestinoDeAvisoActual("adjuntos") <> "" Then
                            
                            ' The attachment list is one string separated by "|". Empty items are
                            ' skipped, and each name is looked up in both document folders, so a
                            ' file present in both is attached twice.
                            sListaAdjuntos = drDestinoDeAvisoActual("adjuntos").ToString().Split("|")
                            For i = 0 To sListaAdjuntos.GetLength(0) - 1
                                If sListaAdjuntos(i) <> "" AndAlso File.Exists(sPathUnidadDocumental & "\" & _
                                                sListaAdjuntos(i)) Then
                                    oSendMail.AddAttachment(sPathUnidadDocumental & "\" & sListaAdjuntos(i).TrimEnd)
                                End If

                                If sListaAdjuntos(i) <> "" AndAlso File.Exists(sPathLegajoAlmacenDocumentos & "\" & _
                                                sListaAdjuntos(i)) Then
                                    oSendMail.AddAttachment(sPathLegajoAlmacenDocumentos & "\" & sListaAdjuntos(i).TrimEnd)
                                End If

                            Next
                        End If

                        ' A failure for one recipient is handled here. Its destination row is not
                        ' deleted, so it stays pending, and a copy of the message goes to the
                        ' support mailbox. If that second Send also throws, the outer Catch ends
                        ' the loop and the remaining recipients are not tried in this call.
                        Try
                            oSendMail.Send()
                            ' Becomes True as soon as any one recipient succeeds, even if others
                            ' fail.
                            bEnviado = True

                            'Si el envió es correcto eliminamos el destino del aviso
                            EliminarDestinoAviso(m_iIdAviso, drDestinoDeAvisoActual("Destino"))
                        Catch exc As Exception
                            'Enviamos el aviso a los correspondientes administradores
                            LogServer.SaveErrorInLogFile((exc.ToString & "To:" & oSendMail.ToPerson))

                            Dim sPara = oSendMail.ToPerson
                            oSendMail = New Generic.ServiceComponents.Server.SendMail()
                            oSendMail.From = sFrom
                            oSendMail.Subject = "Error enviando aviso a " & sPara
                            oSendMail.ToPerson = "soporte@correo-avisos.example"
                            oSendMail.MailServer = sMailServer
                            oSendMail.Message = m_sMensaje
                            oSendMail.MessageType = SendMail.MessageTypes.IdFormatHTML
                            oSendMail.Send()

                            oGestorAvisos = New GestorAvisos()
                        End Try
                        ' Runs after every attempted recipient, whether the send worked or not. An
                        ' aviso with 6 destinations therefore keeps the caller busy for at least
                        ' 60 seconds.
                        Threading.Thread.Sleep(10000)

                End If

            Next
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        Finally
            oSendMail = Nothing
            oGestorAvisos = Nothing
        End Try

        Return bEnviado

    End Function

    Private Sub EnviarAvisoPorSMS()

        ' Sends the same message to every pending destination, using the login and password from
        ' the .config.
        Dim oSMS As Generic.ServiceComponents.Sms = New Generic.ServiceComponents.Sms()
        Dim dtsDestinosDeAviso As DataSet
        Dim drDestinoDeAvisoActual As DataRow

        Try

            ' A missing setting converts to False, so SMS stays off unless EnvioSMSActivado is
            ' set. When it is off, nothing is sent, the destinations stay pending and an error is
            ' raised.
            If CType(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_ENVIO_SMS_ACTIVADO), Boolean) Then
                dtsDestinosDeAviso = dSetDestinosDeAviso(m_iIdAviso)

                For Each drDestinoDeAvisoActual In dtsDestinosDeAviso.Tables(0).Rows

                    oSMS.TargetPhoneNumber = drDestinoDeAvisoActual("Destino")
                    oSMS.Message = m_sMensaje 'mensaje a enviar
                    oSMS.Login = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_USUARIO_ENVIO_SMS)
                    oSMS.Password = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_PASSWORD_ENVIO_SMS)
                    oSMS.Send()
                    'Si el envió es correcto eliminamos el destino del aviso
                    EliminarDestinoAviso(m_iIdAviso, drDestinoDeAvisoActual("Destino"))

                Next

            Else
                Throw New BusinessException("El sistema tiene desactivado el envío de SMSs")
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub

    Public Function dSetDestinosDeAviso(ByVal iIdAviso As Integer) As DataSet

        Try

            Dim dts As DataSet
            Dim dbCmd As IDbCommand

            ' Returns the pending destinations in a table named "Destinos"; callers read it as
            ' Tables(0).
            dts = New DataSet
            dbCmd = Consultas.dbCmdSelectDestinosAvisos(iIdAviso)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dts, "Destinos")
            'Devolvemos el DataSet
            Return dts

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Function
    Private Sub EliminarDestinoAviso(ByVal iIdAviso As Integer, ByVal sDestino As String)

        Try
            'borramos el aviso
            Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdDeleteDestinoAviso(iIdAviso, sDestino))
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub

    Private Sub GenerarInformePDFPorCorreoElectronico()

        Dim oGestorInformes As New SolteVan.ComponentesDeServidor.InformesEImpresion.GestorInformes
        Dim dtsDestinosDeAviso As DataSet
        Dim drDestinoDeAvisoActual As DataRow

        Dim dtsDatosInforme As DataSet
        Dim iIdInforme As Integer
        Dim iIdIdioma As Integer

        Dim dtsParametrosInforme As DataSet
        Dim sNombreInforme As String

        Dim oInformes As SolteVan.ComponentesDeServidor.InformesEImpresion.Informes

        Try

            ' Expects at least one report row for the aviso; with none, Rows(0) throws and the
            ' error is logged.
            dtsDatosInforme = dSetDatosDeInforme(m_iIdAviso)
            iIdInforme = dtsDatosInforme.Tables(0).Rows(0)("Id_Informe")
            iIdIdioma = dtsDatosInforme.Tables(0).Rows(0)("Id_Idioma")

            'Averiguamos si necesita parámetros
            oInformes = New SolteVan.ComponentesDeServidor.InformesEImpresion.Informes
            dtsParametrosInforme = oInformes.GetParametrosDeInforme(iIdInforme, iIdIdioma)

            'PARA poner el Nombre Propuesto ...
            sNombreInforme = oInformes.GetNombrePropuestoDeInforme(iIdInforme, iIdIdioma)
            oInformes = Nothing
            sNombreInforme = ComponNombrePropuestoDeInformeConDiaYHora(sNombreInforme)

            ' Reports that ask for parameters cannot be filled in here, so they are rejected
            ' before any destination is handled.
            If dtsParametrosInforme.Tables(0).Rows.Count > 0 Then
                'Si necesita parámetros lanzamos una exception
                Throw (New BusinessException("", "No se puede dar un aviso con un informe adjunto que requiera parámetros"))
            End If

            'Si no necesita parámetros pedimos el informe
            'y pedimos una impresión de Informe con valores para todos los destinatarios de nuestro listado.
            dtsDestinosDeAviso = dSetDestinosDeAviso(m_iIdAviso)
            For Each drDestinoDeAvisoActual In dtsDestinosDeAviso.Tables(0).Rows

                'Solicitamos el informe
                oGestorInformes.SolicitudDeInforme(iIdInforme, Nothing, iIdIdioma, True, sNombreInforme, drDestinoDeAvisoActual("Destino"))
                EliminarDestinoAviso(m_iIdAviso, drDestinoDeAvisoActual("Destino"))
            Next
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub

    Private Function dSetDatosDeInforme(ByVal iIdAviso As Integer) As DataSet

        Try
            Dim dts As DataSet
            Dim dbCmd As IDbCommand
            dts = New DataSet

            dbCmd = Consultas.dbCmdSelectDatosDeInforme(iIdAviso)

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dts, "Destinos")
            Return dts
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Function

    Private Function iGetDelegacionTramiteObjetoAvisable(ByVal iIdAviso As Integer) As Integer

        Dim dts As DataSet
        Dim dbcmd As IDbCommand
        Dim sID As String

        Try
            dts = New DataSet
            dbcmd = Consultas.dbCmdSelectDelegacionTramiteIdObjetoAvisable(iIdAviso)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dts, "DelegacionTramiteAviso")

            If dts.Tables("DelegacionTramiteAviso").Rows.Count > 0 Then
                sID = dts.Tables("DelegacionTramiteAviso").Rows(0)("id_delegacion_Tramite")
            Else
                ' -1 is returned when the aviso has no delegation row.
                sID = -1
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

        Return sID
    End Function

    Private Function sGetDireccionCorreoRemitente(ByVal iIdDelegacion As Integer) As String

        Dim dts As DataSet
        Dim dbcmd As IDbCommand
        Dim sRtdo As String

        Try
            sRtdo = ""
            dts = New DataSet
            dbcmd = Consultas.dbCmdSelectConfiguracionDelegacionClave(iIdDelegacion, KEY_MAIL_AVISOS, 2)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dts, KEY_MAIL_AVISOS)

            ' Returns an empty string when the delegation has no MailAvisos entry; the caller then
            ' uses the .config sender.
            If dts.Tables(KEY_MAIL_AVISOS).Rows.Count > 0 Then
                sRtdo = dts.Tables(KEY_MAIL_AVISOS).Rows(0)("valor")
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

        Return sRtdo
    End Function

    Private Function ComponNombrePropuestoDeInformeConDiaYHora(ByVal sNombre As String) As String
        Dim sDia As String
        Dim sMes As String
        Dim sAno As String
        Dim sHora As String
        Dim sMinutos As String
        Dim sSegundos As String

        Try
            ' Now is read once through With, so all six parts come from the same instant and
            ' cannot straddle a minute or day change.
            With Now()
                sDia = .Day
                sMes = .Month
                sAno = .Year
                sHora = .Hour
                sMinutos = .Minute
                sSegundos = .Second
            End With

            PonNumeroConDosDigitos(sDia)
            PonNumeroConDosDigitos(sMes)
            PonNumeroConDosDigitos(sHora)
            PonNumeroConDosDigitos(sMinutos)
            PonNumeroConDosDigitos(sSegundos)

            ' The year is left unpadded. For example, "Informe" at 9:07:03 on day 5 of month 3
            ' gives "Informe_05-03-" followed by the year and "_09-07-03".
            Return (sNombre & "_" & sDia & "-" & sMes & "-" & sAno & "_" & sHora & "-" & sMinutos & "-" & sSegundos)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sNombre) : Throw New LogSavedException
        End Try
    End Function

    Private Sub PonNumeroConDosDigitos(ByRef sNumero As String)
        Try
            ' Pads only one-character values: "7" becomes "07" and "12" stays as it is.
            If sNumero.Length = 1 Then
                sNumero = "0" & sNumero
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, sNumero) : Throw New LogSavedException
        End Try
    End Sub

    Private Function DameDisponibilidadEntidadMedioEnvio(ByVal iIdEntidad As Integer, _
                                                 ByVal iIdCanal As Constantes.ETipoCanal, _
                                                 ByVal bEsArquitecto As Boolean) As Boolean
        Dim bSiExisteDatoEnvio As Boolean
        Dim oEntidad As Entidad
        Dim oComponenteTipoDomicilios As SolteVan.ComponentesDeServidor.InformesEImpresion.Impresion

        ' True when the entity has somewhere to receive the channel. Checks run only for postal,
        ' e-mail and mobile; fax and every other channel always count as available.
        Try
            'Recogemos si existe en la base de datos el destino para el correo , teléfono , fax, etc

            'Comprobamos si el aviso a enviar va por correo postal.
            If (iIdCanal = Constantes.ETipoCanal.CorreoOrdinario) Then
                oComponenteTipoDomicilios = New SolteVan.ComponentesDeServidor.InformesEImpresion.Impresion()

                ' Colegiados need a work address; others need a private address or, failing that,
                ' a work address.
                If (bEsArquitecto = True) Then
                    'Existe una dirección laboral registrada?
                    If oComponenteTipoDomicilios.DameDireccionesDeEntidades(iIdEntidad.ToString(), Constantes.TiposDomicilios.Estudio).Tables("Direcciones").Rows.Count > 0 Then
                        'Hay dirección laboral.
                        bSiExisteDatoEnvio = True
                    End If
                Else
                    'Existe una dirección fiscal o particular registrada?
                    'Mandamos los avisos a la dirección particular...
                    If oComponenteTipoDomicilios.DameDireccionesDeEntidades(iIdEntidad.ToString(), Constantes.TiposDomicilios.Particular).Tables("Direcciones").Rows.Count > 0 Then
                        'Hay dirección particular.
                        bSiExisteDatoEnvio = True
                    End If
                    If ((bSiExisteDatoEnvio = False) And (oComponenteTipoDomicilios.DameDireccionesDeEntidades(iIdEntidad.ToString(), Constantes.TiposDomicilios.Estudio).Tables("Direcciones").Rows.Count > 0)) Then
                        'Hay dirección laboral.
                        bSiExisteDatoEnvio = True
                    End If
                End If


            ElseIf (iIdCanal = Constantes.ETipoCanal.CorreoElectronico) Then
                ' Both branches check the same current work e-mail; a non-Nothing result counts as
                ' a destination.
                If (bEsArquitecto = True) Then
                    oEntidad = New Entidad()
                    'Comprobamos si el aviso a enviar va por determinados tipos de correo.
                    If Not oEntidad.GetMailVigente(iIdEntidad, Constantes.TiposMail.Estudio) Is Nothing Then
                        bSiExisteDatoEnvio = True
                    End If
                Else
                    oEntidad = New Entidad()
                    'Para el resto de tipos
                    'Comprobamos si el aviso a enviar va por el correo laboral.
                    If Not oEntidad.GetMailVigente(iIdEntidad, Constantes.TiposMail.Estudio) Is Nothing Then
                        bSiExisteDatoEnvio = True
                    End If
                End If
                'Comprobamos si el aviso a enviar es por teléfono móvil.
            ElseIf iIdCanal = Constantes.ETipoCanal.SMS Then

                ' Only colegiados are checked here. For anyone else the result stays False, and
                ' CommonNew raises MENSAJE_SIN_DESTINO.
                If (bEsArquitecto = True) Then
                    oEntidad = New Entidad()
                    'Comprobamos si existe un teléfono móvil vigente.
                    If Not oEntidad.GetTelefonoVigente(iIdEntidad, Constantes.TiposTelefonos.ParticularMovil) Is Nothing Then
                        bSiExisteDatoEnvio = True
                    End If
                End If
            ElseIf iIdCanal = Constantes.ETipoCanal.Fax Then
                'Comprobamos si el aviso a enviar va por fax.
                'Hasta que no tengamos definido el identificador del tipo de teléfono 
                'de fax en las tablas podemos considerar 100% segura la exisencia 
                'en el sistema de un teléfono de facturación.... hay que definir el tipo de origen....
                bSiExisteDatoEnvio = True
            Else
                'Los demás tipos de aviso sí existen.
                bSiExisteDatoEnvio = True
            End If

            DameDisponibilidadEntidadMedioEnvio = bSiExisteDatoEnvio

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        Finally
            oEntidad = Nothing
        End Try
    End Function
    'Insert de últimas modiifcaciones
    Public Sub InsertAviso(ByVal dbTrans As IDbTransaction, ByVal iIdTipoSerie As Constantes.ETipoSerie, ByVal iIdTipoCanal As Constantes.ETipoCanal, ByVal iIdTipoFormatoAviso As Constantes.ETipoFormatoAviso, ByVal iIdEntidad As Integer, ByVal dtFechaGeneracion As Date, ByVal sMensaje As String, ByVal sUsuario As String, ByVal iIdObjetoUnicoAvisable As Number, ByVal bEnEspera As Boolean)
        ' Queues an aviso from ready-made values without composing a message. It takes its own
        ' sequence id, which is not kept in m_iIdAviso, stores no acknowledgement or attachments,
        ' and has no worker-mail variant.
        Dim dbCmd(1) As IDbCommand
        Dim iIdAviso As Integer

        Try
            iIdAviso = GetNextIdAviso() 'Obtenemos la secuencia del nuevo Aviso

            'Realizamos la inserción del aviso
            dbCmd(0) = Consultas.dbCmdInsertAviso(iIdAviso, iIdTipoSerie, iIdTipoCanal, iIdTipoFormatoAviso, iIdEntidad, dtFechaGeneracion, sMensaje, sUsuario, iIdObjetoUnicoAvisable, bEnEspera, New Number(), "")
            dbCmd(0).Transaction = dbTrans
            'Si el aviso es Vía MAIL, creamos el registro en la cola de salida del aviso 
            If (iIdTipoCanal = Constantes.ETipoCanal.CorreoElectronico) Then
                'Creamos el registro de los destinatarios pendientes de envíos Mails
                dbCmd(1) = Consultas.dbCmdInsertAvisosDestinatariosPendientesMail(iIdAviso, "")
                dbCmd(1).Transaction = dbTrans

                Database.Item("DBCentral").ExecuteQuery(dbCmd(0))
                Database.Item("DBCentral").ExecuteQuery(dbCmd(1))
            ElseIf (iIdTipoCanal = Constantes.ETipoCanal.SMS) Then
                'Creamos el registro de los destinatarios pendientes de envíos SMS
                dbCmd(1) = Consultas.dbCmdInsertAvisosDestinatariosPendientesSMS(iIdAviso)
                dbCmd(1).Transaction = dbTrans

                Database.Item("DBCentral").ExecuteQuery(dbCmd(0))
                Database.Item("DBCentral").ExecuteQuery(dbCmd(1))
            Else 'Comparte el control de envío con los ciudadanos
                Database.Item("DBCentral").ExecuteQuery(dbCmd(0))
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
        End Try

    End Sub

#End Region

End Class
