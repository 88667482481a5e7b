Imports Generic
Imports Generic.ServiceComponents
Imports Generic.Configuration
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources
Imports Generic.Databases
Imports Gui.Forms
Imports System.Text
Imports System.Web
Imports System.Web.Services
Imports Microsoft.Web.Services2
Imports Microsoft.Web.Services2.Security
Imports Microsoft.Web.Services2.Security.X509
Imports SolteVan.ComponentesDeServidor.Seguridad.Tokens
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml
Imports System.IO.Path
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad.CertificadosFirma
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.CacheBDCliente


Partial Public Class EnviarRecibir
    Implements IDisposable

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sincroniza info para el proceso de Sincronización
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Sub Sincronizar(ByVal sPathRelativoMDB As String, ByVal sNumSerie As String, ByVal sFirmaNumSerieToken As String)
        ' This flag is set to False once the checks pass. The Finally block then writes
        ' iIdUsuarioCambiado back to EstadoDeUsuario.IdEntidadUsuario, which undoes any change
        ' made to the user id during the sync.
        Dim bUsuarioOriginal As Boolean = True
        Dim dsPreSincro As DataSet
        Dim dsPostSincro As DataSet
        Dim dsRecibidos As DataSet
        Dim dsPermisos As DataSet
        Dim dTableDocumentosEnvioCompleto As DataTable
        Dim dTableExpedientesSubidos As DataTable
        Dim dtFechaUltimaModificacionExpedientesBajados As DateTime
        Dim dtFechaUltimaModificacionExpedientesSubidos As DateTime
        Dim iIdUsuarioCambiado As Integer
        Dim alDocumentosAEnviar As ArrayList
        Dim oAutenticacion As EvlaRex.Seguridad.Autenticacion
        Dim oBackUp As BackUp
        Dim oCacheBDClienteTorneRa As CacheBDClienteTorneRa
        Dim sResultadoPreSincro As String
        Dim sError As String
        ' The Finally blocks of Enviar and ConsolidarDatos delete folders from these lists, so they
        ' start empty for each sync.
        oArrayDirectoriosAntiguos = Nothing
        oArrayDirectoriosNuevos = Nothing
        Try
            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobarConexion"), True, False)
            ' The backup is taken and the "ConBakcup" preference is set before anything else. Only
            ' the full success branch deletes that preference, so it stays set after a missing
            ' connection, a server error reply or any exception. The key must be spelt exactly as
            ' in the delete call below.
            oBackUp = New BackUp
            oBackUp.hacerBackupSincronizacion(sPathRelativoMDB)
            ComponentesDeServidor.Utilidades.InsertarAtributoPreferencias("ConBakcup", "1")
            m_sNumSerie = sNumSerie
            m_sFirmaNumSerieToken = sFirmaNumSerieToken
            'Verificar la disponibilidad de la
            'conexión (internet)
            If ComprobarConexion() Then
                Try
                Catch oExSaved As LogSavedException
                    Throw New LogSavedException(ResourcesPool.GetString("TextErrorObtenerFirma"))
                Catch ex As Exception
                    LogServer.SaveErrorInLogFile(ex)
                    Throw New LogSavedException(ResourcesPool.GetString("TextErrorObtenerFirma"))
                End Try
                'Obtener la fecha actual (del cliente)
                'Para poder comparar los campos de fecha
                dtFechaUltimaModificacionExpedientesBajados = Now
                'Verificar la integridad de la fecha y hora
                'del equipo
                If ComparaFechaYHora(m_sNumSerie, m_sFirmaNumSerieToken) Then
                    'verificar numeros de colegiado contra la firma
                    If CheckNumerosColegiado(m_sNumSerie, m_sFirmaNumSerieToken) Then
                        ' This captures the user id that the Finally block restores.
                        iIdUsuarioCambiado = EstadoDeUsuario.IdEntidadUsuario
                        ' A second backup is taken once the connection, clock and member-number
                        ' checks have passed, just before any data work begins.
                        oBackUp = New BackUp
                        oBackUp.hacerBackupSincronizacion(sPathRelativoMDB)
                        'no es el usuario original
                        bUsuarioOriginal = False
                        Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobandoIntegridadDocumental"), False, False)
                        dsPreSincro = ObtenerDataSetAutorizadosYActualizacionesExpediente()
                        sResultadoPreSincro = XmlUtils.GetXmlDataAndSchemaFromDataset(dsPreSincro)
                        Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobandoIntegridadDocumental"), False, False)
                        ' When PreSincro returns any permission rows, the local data set is read
                        ' and serialised again. This way the XML sent to ComprobarSincronizacion
                        ' reflects the state after PreSincro. dsPermisos must contain at least one
                        ' table.
                        dsPermisos = PreSincro(sResultadoPreSincro)
                        If dsPermisos.Tables(0).Rows.Count > 0 Then
                            dsPreSincro = ObtenerDataSetAutorizadosYActualizacionesExpediente()
                            sResultadoPreSincro = XmlUtils.GetXmlDataAndSchemaFromDataset(dsPreSincro)
                        End If
                        Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextPreparandoSincronizacion"), True, False)
                        'enviar sincronizacion
                        sError = ComprobarSincronizacion( _
                            m_sNumSerie, _
                            m_sFirmaNumSerieToken, _
                            sResultadoPreSincro)

                        ' The reply is either XML, starting with "<", or a plain error message. On
                        ' a plain message the send and receive steps are skipped, but the cache is
                        ' still cleared. The backup preference is left in place.
                        If Not sError.StartsWith("<") Then
                            'Se ha producido un error
                            WinMsgForm.ShowError(sError)
                        Else
                            Try
                                ' The server reply is parsed before anything is uploaded. Recibir
                                ' therefore applies data the server produced before this upload.
                                dsRecibidos = XmlUtils.GetDataSetFromXmlString(sError)
                                'Preparar datos para el envio
                                dsPostSincro = PrepararEnvio()
                            Catch oExSaved As LogSavedException
                                Throw New LogSavedException(ResourcesPool.GetString("TextErrorPrepararEnvio"))
                            Catch ex As Exception
                                LogServer.SaveErrorInLogFile(ex)
                                Throw New LogSavedException(ResourcesPool.GetString("TextErrorPrepararEnvio"))
                            End Try

                            Try
                                'Enviar
                                alDocumentosAEnviar = DameArrayListDocumentosEnviar(dsPostSincro)
                                Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextEnviandoDatos"), True, False)
                                ' The returned table needs id_expediente and id_documento columns,
                                ' because both date updates build their filters from them.
                                dTableExpedientesSubidos = Enviar(dsPostSincro, alDocumentosAEnviar)
                                'Consolidar sincronización local
                                ConsolidarDatos(m_sNumSerie, m_sFirmaNumSerieToken, dsPermisos)
                                'Se espera un segundo para hacer la siguiente consulta de fecha máxima.
                                'Si no existiese este retardo la próxima sincronización traería todos los documentos subidos en el envío anterior
                                'pues la fecha límite sería la misma
                                Threading.Thread.Sleep(1000)

                                'Obtener la fecha de sincronización después de acabar de sincronizar (del cliente)
                                dtFechaUltimaModificacionExpedientesSubidos = Now
                                'Registrar la fecha de sincronización de los expedientes con envio
                                ActualizarFechaUltimaSincronizacionExpedientesSubidos(dtFechaUltimaModificacionExpedientesSubidos, dTableExpedientesSubidos)
                                ' A backup is taken again after the upload has been consolidated
                                ' and its dates recorded. From here on, the outer Catch blocks
                                ' restore through this instance.
                                oBackUp = New BackUp
                                oBackUp.hacerBackupSincronizacion(sPathRelativoMDB)
                                'obtener los documentos correspondientes a
                                'Expedientes con Envio completo.
                                'Se obtienen antes de actualizar la fecha porque las comparaciones de fechas
                                ' sólo tienen precisión de segundos y alguno se puede dejar
                                dTableDocumentosEnvioCompleto = dameDocumentosConEnvioCompleto()
                            Catch boxEx As Generic.ServiceComponents.BusinessException
                                ' BusinessException is rethrown unchanged so the outer handler
                                ' reports it to NotificaSincronizacion as a business error, not a
                                ' generic one.
                                Throw boxEx
                            Catch userEx As Generic.Log.LogSavedException
                                If userEx.Message Is Nothing Then
                                    Throw New Generic.Log.LogSavedException(Generic.Resources.ResourcesPool.GetString("TextErrorEnviarDatos"))
                                Else
                                    Throw userEx
                                End If
                            Catch ex As Exception
                                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
                                Throw New Generic.Log.LogSavedException(Generic.Resources.ResourcesPool.GetString("TextErrorEnviarDatos"))
                            End Try
                            Try
                                Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextRecbiendoDatos"), False, False)
                                Recibir(dsRecibidos)
                            Catch boxEx As Generic.ServiceComponents.BusinessException
                                Throw boxEx
                            Catch userEx As Generic.Log.LogSavedException
                                If userEx.Message Is Nothing Then
                                    Throw New Generic.Log.LogSavedException(Generic.Resources.ResourcesPool.GetString("TextErrorRecibirDatos"))
                                Else
                                    Throw userEx
                                End If
                            Catch ex As Exception
                                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
                                Throw New Generic.Log.LogSavedException(Generic.Resources.ResourcesPool.GetString("TextErrorRecibirDatos"))
                            End Try
                            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextFinalizandoSincronizacion"), False, False)
                            ' Downloads are stamped with the time captured before the clock check.
                            ' That time is earlier than the upload stamp.
                            ActualizarFechaUltimaSincronizacionExpedientesBajados(
                                dtFechaUltimaModificacionExpedientesBajados,
                                dsRecibidos.Tables("Expedientes"),
                                dsRecibidos.Tables("Documentos"),
                                dTableDocumentosEnvioCompleto)
                            ' This repeats the upload stamping after the download stamping.
                            ' Expedientes that were uploaded end with the later upload time even
                            ' if the download step wrote the earlier time over them.
                            ActualizarFechaUltimaSincronizacionExpedientesSubidos(dtFechaUltimaModificacionExpedientesSubidos, dTableExpedientesSubidos)
                            'Todo ha ido OK. Borramos el atributo preferencias de backup,
                            'por si lo hubiera creado en la última sincronización,
                            ComponentesDeServidor.Utilidades.BorraAtributoPreferencias("ConBakcup")
                            'pues no queremos recuperar el backup en el siguiente arranque de la aplicación
                            Try
                                'Compruebo en estado de los documentos tras la sincronizacion
                                Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextFinalizandoSincronizacion"), True, False)
                                ' Errors here are ignored. The sync has already completed and the
                                ' backup preference has been removed, so a failed check does not
                                ' roll anything back.
                                CompruebaEstadoDocsTrasSincronizacion(dsPermisos)
                            Catch ex As Exception
                            End Try
                            CierraInfoProgreso()
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSincronizacionOK"))
                        End If
                        ' This runs after both a server error reply and a successful sync.
                        ' Failures are swallowed.
                        Try
                            oCacheBDClienteTorneRa = New CacheBDClienteTorneRa()
                            SolteVan.EvlaRex.CacheBDCliente.LimpiarCache()
                            oCacheBDClienteTorneRa = Nothing
                        Catch ex As Exception
                        End Try
                    Else
                        'Si no verifica, mensaje de error.
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextNumSerieNoCoincideConCodigoColegiado"))
                    End If
                End If
            Else
                'No hay conexion : mensaje de error y sale
                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorHTTPSinc"))
            End If
        Catch oExBox As BusinessException
            ' The local database is restored before the error is reported and rethrown.
            oBackUp.recuperaBackupSincronizacion(sPathRelativoMDB)
            NotificaSincronizacion(EstadoDeUsuario.IdEntidadUsuario, ResourcesPool.GetString("TextNotificandoErrorSincronizacion"), "", Nothing, Nothing, oExBox)
            Throw oExBox
        Catch oExSaved As LogSavedException
            oBackUp.recuperaBackupSincronizacion(sPathRelativoMDB)
            NotificaSincronizacion(EstadoDeUsuario.IdEntidadUsuario, ResourcesPool.GetString("TextNotificandoErrorSincronizacion"), "", oExSaved, Nothing, Nothing)
            Throw oExSaved
        Catch ex As Exception
            oBackUp.recuperaBackupSincronizacion(sPathRelativoMDB)
            ' Unexpected exceptions are logged with the last server reply, then surfaced as a
            ' LogSavedException with no message.
            LogServer.SaveErrorInLogFile(ex, sError)
            NotificaSincronizacion(EstadoDeUsuario.IdEntidadUsuario, ResourcesPool.GetString("TextNotificandoErrorSincronizacion"), "", Nothing, ex, Nothing)
            Throw New LogSavedException
        Finally
            oCacheBDClienteTorneRa = Nothing
            oBackUp = Nothing
            CierraInfoProgreso()
            ' This runs on every exit path, including early returns and exceptions.
            If Not bUsuarioOriginal Then EstadoDeUsuario.IdEntidadUsuario = iIdUsuarioCambiado
        End Try
    End Sub

    Private Function dameDocumentosConEnvioCompleto() As DataTable
        Try
            Dim dsDocumentos As DataSet
            Dim oDocumento As New Documento()
            dsDocumentos = oDocumento.DameTodosDocumentosConEnvioCompleto("1")
            Return dsDocumentos.Tables("Documentos")
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' This sends local check data, as XML with its schema, to the server under serial-number
    ''' authentication. It returns True only when the reply equals XML_OK. Exceptions are logged
    ''' together with the serial number and rethrown as LogSavedException.
    ''' </summary>
    Private Function CheckNumerosColegiado(ByVal sNumeroSerie As String, ByVal sFirmaNumeroSerie As String) As Boolean
        Dim sResultado As String
        Dim cmd As IDbCommand
        Dim dsDatos As DataSet
        Dim sxml As String
        Try
            dsDatos = New DataSet
            'ejecutar checks
            cmd = dbCmdCheckNumerosColegiado()
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "CheckNumerosColegiado")
            sxml = XmlUtils.GetXmlDataAndSchemaFromDataset(dsDatos)
            'pasamos “<xml><Tablas/><Esquema/></xml>”
            sResultado = AccesoWebService.EjecutarConAutentificacion(sNumeroSerie, sFirmaNumeroSerie, GetType(EnviarRecibirServidor).Name, _
                "CheckNumerosColegiado", sxml)
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx, sNumeroSerie)
            Throw New LogSavedException
        End Try
        'responde “<OK/>” o “<Error documenais />” 2 valores posibles
        If sResultado = XML_OK Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The reply is split on "=" with empty pieces dropped. Piece 0 holds one leading character
    ''' followed by server ticks. Pieces 1 to 4 give days, hours, minutes and seconds of the allowed
    ''' difference. Piece 4 is cut at its first "/", so a reply without "/" throws and ends as
    ''' LogSavedException. On a mismatch the user may choose to continue.
    ''' </summary>
    Public Function ComparaFechaYHora(ByVal sNumeroSerie As String, ByVal sFirmaNumeroSerie As String) As Boolean
        Dim dtFechaDesCifrada As DateTime
        Dim dtFechaServidor As DateTime
        Dim dtMaximo As DateTime
        Dim dtMinimo As DateTime
        Dim tsDiferencia As TimeSpan
        Dim sFechaDataSchema As String
        Dim sFechas() As String
        Dim sIdEntidadUsuario As String
        Dim Resultadowebsv As DialogResult
        Dim sParametros() As String
        Try
            sParametros = New String() {"="}
            sFechaDataSchema = AccesoWebService.EjecutarConAutentificacion(sNumeroSerie, sFirmaNumeroSerie, GetType(EnviarRecibirServidor).Name, _
                "ComparaFechaYHora", sIdEntidadUsuario)
            'Toma la fecha actual del cliente.
            dtFechaDesCifrada = Now
            'Separa los datos recibidos por el servidor.
            sFechas = sFechaDataSchema.Split(sParametros, StringSplitOptions.RemoveEmptyEntries)
            'cargamos una fecha desde el tiks obtenido del servidor
            dtFechaServidor = New DateTime(CType(sFechas(0).Substring(1), Long))
            'cargamos la diferencia en días, horas, minutos y segundos que hay 
            'entre la fecha del cliente y la del servidor
            'sFechas(4)= 3/92861297 puede tener un máximo de 8 digito, pero siempre son 7,
            'el siguiente código nos aparece el 7 mientras nos sobra la barra y el número
            'de segundos restantes.
            tsDiferencia = New TimeSpan(CInt(sFechas(1)), _
                CInt(sFechas(2)), _
                CInt(sFechas(3)), _
                CInt(sFechas(4).Substring(0, sFechas(4).IndexOf("/"))))
            ' Both bounds are exclusive. Example: server time 10:00:00 with pieces 0, 0, 5 and
            ' "0/…" gives 5 minutes, so the client clock must lie strictly between 09:55:00 and
            ' 10:05:00.
            dtMinimo = dtFechaServidor.Subtract(tsDiferencia)
            dtMaximo = dtFechaServidor.Add(tsDiferencia)
            'Se verifica si la fecha del cliente está dentro del rango permitido.
            If Not (dtFechaDesCifrada > dtMinimo And dtFechaDesCifrada < dtMaximo) Then
                'no coincide la fecha
                'Mostrar box
                Resultadowebsv = New DialogResult
                ' Answering Yes accepts the mismatched clock and the sync goes on.
                Resultadowebsv = WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageNoCoincidenFechasYHoras") & _
                    ": " & vbCrLf & dtFechaServidor.ToShortDateString _
                    & " " & dtFechaServidor.Hour _
                    & ":" & dtFechaServidor.Minute.ToString.PadLeft(2, "0"c) & " " & vbCrLf & ResourcesPool.GetString("TextDeseaContinuar"), MessageBoxButtons.YesNo)
                If Resultadowebsv = DialogResult.Yes Then
                    'Continuar
                    Return True
                Else
                    'Cancelar
                    Return False
                End If
            End If
            Return True
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx, sNumeroSerie)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' This overload calls the service without serial-number authentication and sends the current
    ''' user id. The accepted window is always 5 minutes either side of the server time. A mismatch
    ''' only shows a message and returns False, with no option to continue.
    ''' </summary>
    Public Function ComparaFechaYHora() As Boolean
        Dim dtFechaDesCifrada As DateTime
        Dim dtFechaServidor As DateTime
        Dim dtMaximo As DateTime
        Dim dtMinimo As DateTime
        Dim tsDiferencia As TimeSpan
        Dim sFechaDataSchema As String
        Dim sFechas() As String
        Dim sIdEntidadUsuario As String
        Dim Resultadowebsv As DialogResult
        Dim sParametros() As String
        Try
            sParametros = New String() {"="}
            sFechaDataSchema = AccesoWebService.Ejecutar(GetType(EnviarRecibirServidor).Name, _
                "ComparaFechaYHora", EstadoDeUsuario.IdEntidadUsuario)
            'Toma la fecha actual del cliente.
            dtFechaDesCifrada = Now
            'Separa los datos recibidos por el servidor.
            sFechas = sFechaDataSchema.Split(sParametros, StringSplitOptions.RemoveEmptyEntries)
            'cargamos una fecha desde el tiks obtenido del servidor
            dtFechaServidor = New DateTime(CType(sFechas(0).Substring(1), Long))
            'cargamos la diferencia en días, horas, minutos y segundos que hay 
            'entre la fecha del cliente y la del servidor
            'sFechas(4)= 3/92861297 puede tener un máximo de 8 digito, pero siempre son 7,
            'el siguiente código nos aparece el 7 mientras nos sobra la barra y el número
            'de segundos restantes.
            tsDiferencia = New TimeSpan(CInt(sFechas(1)), _
                CInt(sFechas(2)), _
                CInt(sFechas(3)), _
                CInt(sFechas(4).Substring(0, sFechas(4).IndexOf("/"))))
            'dtMinimo nos muestra la fecha del servidor - 5 minutos
            dtMinimo = dtFechaServidor.AddMinutes(-5)
            'dtMaximo nos muestra la fecha del servidor + 5 minutos
            dtMaximo = dtFechaServidor.AddMinutes(5)
            'Se verifica si la fecha del cliente está dentro del rango permitido.
            If Not (dtFechaDesCifrada > dtMinimo And dtFechaDesCifrada < dtMaximo) Then
                'no coincide la fecha
                'Mostrar box
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoCoincidenFechasYHoras") & _
                    ": " & vbCrLf & dtFechaServidor.ToShortDateString _
                    & " " & dtFechaServidor.Hour _
                    & ":" & dtFechaServidor.Minute.ToString.PadLeft(2, "0"c) & " " & vbCrLf)
                'matarlo hebra principal
                Resultadowebsv = DialogResult.None
                Return False
            End If
            Return True
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' The rows are loaded into a table named "Expedientes_Sincronizando".
    ''' </summary>
    Private Function ObtenerExpedientesASincronizar() As DataSet
        'Se recogen los datos de los expedientes que son
        'posibles de enviar
        Try
            Dim cmd As IDbCommand
            Dim ds As New DataSet
            cmd = dbCmdSelectExpedientesASincronizar()
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, ds, "Expedientes_Sincronizando")
            Return ds
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function
    'Fin de la función "ObtenerExpedientesASincronizar"

    'Actualizamos los exepdientes subidos con la fecha de envio de sincronizacion tras enviarRecibir
    Private Sub ActualizarFechaUltimaSincronizacionExpedientesSubidos(
        ByVal dtFechaUltimaModificacionExpedientesEnviados As DateTime,
        ByVal dTableExpedientesEnviados As DataTable)
        Dim cmd As IDbCommand
        Dim oExpediente As Expediente
        Dim sBuExpedientes As StringBuilder
        Dim sBuDocumentos As StringBuilder
        Dim dr As DataRow
        Try
            ' When the table is Nothing or empty, nothing is updated.
            If dTableExpedientesEnviados IsNot Nothing AndAlso dTableExpedientesEnviados.Rows.Count > 0 Then
                'Registrar la fecha de sincronización de los expedientes subidos
                sBuExpedientes = New StringBuilder
                sBuDocumentos = New StringBuilder
                ' This builds an id list such as "3,3,7" and a filter such as " ( id_expediente =
                ' 3 AND id_documento=1 ) OR ( id_expediente = 3 AND id_documento=2 ) ". An
                ' expediente appears once for each of its documents. CInt keeps only integers in
                ' the SQL text.
                For Each dr In dTableExpedientesEnviados.Rows
                    If sBuExpedientes.Length > 0 Then sBuExpedientes.Append(",")
                    sBuExpedientes.Append(CInt(dr("id_expediente")))
                    If sBuDocumentos.Length > 0 Then sBuDocumentos.Append("OR")
                    sBuDocumentos.Append(" ( id_expediente = " & CInt(dr("id_expediente")) _
                        & " AND id_documento=" & CInt(dr("id_documento")) & " ) ")
                Next

                ' marca en Expedientes
                cmd = dbCmdUpdateFechaUltimaModificacionExpedientes(dtFechaUltimaModificacionExpedientesEnviados, sBuExpedientes.ToString)
                Database.Item("DBCentral").ExecuteQuery(cmd)

                ' marca en Documento_ultimaModificacion
                cmd = dbCmdUpdateFechaUltimaModificacionDocumentos(dtFechaUltimaModificacionExpedientesEnviados, sBuDocumentos.ToString)
                Database.Item("DBCentral").ExecuteQuery(cmd)
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub


    'Para cada expediente que pueda haberse descargado, marcamos el expediente y sus
    'documentos con la fecha de la última sincronización
    Private Sub ActualizarFechaUltimaSincronizacionExpedientesBajados(
        ByVal dtFechaUltimaModificacion As DateTime,
        ByVal dTableExpedientesNuevos As DataTable,
        ByVal dTableDocumentos As DataTable,
        ByVal dTAbleDocumentosEnvioCompleto As DataTable)
        Dim cmd As IDbCommand
        Dim dataV As DataView
        Dim oDocumento As Documento
        Dim oExpediente As Expediente
        Dim sBuDocumentos As StringBuilder
        Dim sFiltro As String
        Dim dr As DataRow
        Dim iActualizarCada As Integer
        Dim iDocumento As Integer
        Try
            oExpediente = New Expediente
            oDocumento = New Documento
            sBuDocumentos = New StringBuilder

            'Dentro de cada expediente, se insertan todos
            'los documentos que son añadidos a partir de la
            'última sincronización (fecha).
            cmd = dbCmdUpdateFechaUltimaModificacionAutorizado(dtFechaUltimaModificacion)
            Database.Item("DBCentral").ExecuteQuery(cmd)

            cmd = dbCmdUpdateFechaUltimaModificacionExpedientes(dtFechaUltimaModificacion)
            Database.Item("DBCentral").ExecuteQuery(cmd)

            ' Document marks are written in batches of 50 filter terms, with the remainder written
            ' after the loop. Example: 120 rows give batches of 50, 50 and 20. The counter starts
            ' at 1 and resets to 0 before its increment, which keeps every full batch at exactly
            ' 50.
            sFiltro = ""
            iActualizarCada = 1
            ' dTAbleDocumentosEnvioCompleto must not be Nothing. A null table ends as
            ' LogSavedException.
            For Each dr In dTAbleDocumentosEnvioCompleto.Rows

                If sFiltro <> "" Then
                    sFiltro &= " OR "
                End If
                sFiltro &= " ( id_expediente = " & CInt(dr("id_expediente")) & " AND id_documento=" & CInt(dr("id_documento")) & " ) "

                If iActualizarCada >= 50 Then
                    ' marca en Documento_ultimaModificacion
                    cmd = dbCmdUpdateFechaUltimaModificacionDocumentos(dtFechaUltimaModificacion, sFiltro)
                    Database.Item("DBCentral").ExecuteQuery(cmd)
                    sFiltro = ""
                    iActualizarCada = 0
                End If
                iActualizarCada += 1
            Next

            If sFiltro <> "" Then
                ' marca en Documento_ultimaModificacion
                cmd = dbCmdUpdateFechaUltimaModificacionDocumentos(dtFechaUltimaModificacion, sFiltro)
                Database.Item("DBCentral").ExecuteQuery(cmd)
            End If

            ' dsRecibidos must contain "Expedientes" and "Documentos" tables. A missing table ends
            ' in the exception path.
            dataV = New DataView(dTableDocumentos)
            'Se marcan los documentos dados de alta en la última sincronización
            For Each dr In dTableExpedientesNuevos.Rows
                'actualizar expedientes
                oExpediente.InsertarActualizacionExpediente(dr("id_expediente"), dtFechaUltimaModificacion, False, DateTime.MinValue)
                'actualizar documento
                dataV.RowFilter = "id_Expediente = " & dr("id_expediente")
                For iDocumento = 0 To dataV.Count - 1
                    oDocumento.InsertarActualizacionDocumento(Nothing, _
                        dr("id_expediente"), _
                        dataV(iDocumento)("id_documento"), _
                        dtFechaUltimaModificacion, False)
                Next
            Next
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

End Class
'Fin de la clase EnviarRecibir
