' Gathers everything a client must send in one synchronisation run from the local DBCentral
' database and packs it into a single DataSet of named tables. obtenerDataSetPrimeraSincronizacion
' drives the run: it records colegiado numbers and the newest certificate date, and, when new
' users exist, exchanges certificates with the server through a web-service call and writes the
' reply back inside one transaction. It then adds authorised colegiados, expediente updates, new
' records (PrepararEnvio) and modified records (ObtenerInformacionModificada). The steps add their
' tables to one DataSet passed by reference, and later steps read tables that earlier ones left
' there, so the call order matters. Unexpected errors are logged once and rethrown as
' LogSavedException, while BusinessException travels up unchanged.
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Consultas
Imports SolteVan.EvlaRex
Imports Generic
Imports Generic.Security
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Databases
Imports Gui.Forms
Imports System.Text
Imports SolteVan.ComponentesDeServidor.Constantes

''' <summary>
''' Holds three table lists that the constructor builds once per instance; nothing changes them
''' afterwards. The only other state is the trace flag, which each main run reloads. Every database
''' call in this class names DBCentral.
''' </summary>
Public Class PrepararInformacion
    ''' <summary>
    ''' Placeholder for the colegiado column inside filter strings built by AniadirFiltroWhere. Each
    ''' consumer swaps it with String.Replace for the column its query joins on, usually
    ''' Dc.Id_Colegiado.
    ''' </summary>
    Const COLUMNA_PK As String = "$COLUMNA_PK"
    Const TABLA_ENTIDADES As String = "$TABLA_DATOS_ENTIDAD"
    ''' <summary>
    ''' Placeholder for the table whose Ultima_Modificacion_Fecha is compared. Consumers replace it
    ''' with a concrete table name, and String.Replace is case-sensitive, so the text must match
    ''' exactly.
    ''' </summary>
    Const TABLA_PEDIDA As String = "$TABLA_PEDIDA"
    ''' <summary>
    ''' Resource keys that ResourcesPool looks up to get user-facing error texts. Renaming a key
    ''' requires a matching entry in the resources.
    ''' </summary>
    Const RESOURCE_ERROR_PREPARAR_INFORMACION As String = "TextErrorPrepararInformacion"
    Const RESOURCE_ARCHIVOS_CORRUPTOS As String = "TextArchivosCorruptos"
    Private m_bActivarTraza As Boolean
    ''' <summary>
    ''' Tables whose entity column is rewritten when a certificate's entity id is adopted.
    ''' ActualizaIdEntidad reads only the first name in each entry's ColumnPK.
    ''' </summary>
    Private m_sTablasUpdateEntidades() As TablaSincronizar
    ''' <summary>
    ''' Expediente and document tables checked for changes by authorised colegiados.
    ''' ComprobarArqAutorizados passes True for this list, so a name without a dedicated query uses
    ''' the document query builder. Each entry's ColumnPK becomes the primary key of the resulting
    ''' Modif_ table.
    ''' </summary>
    Private m_oTablasArqAutorizadosDocumentosExpediente() As TablaSincronizar
    ''' <summary>
    ''' Tables tied only to the expediente. They are checked with bTablasDocumentos False, so a name
    ''' that is not special-cased falls to the plain expediente query builder.
    ''' </summary>
    Private m_oTablasArqAutorizadosExpediente() As TablaSincronizar

    Sub New()
        ' ReDim takes the upper bound, not the length: 9 gives ten slots, 0 to 9. To add a table,
        ' raise this bound and fill the next index. A slot left unset stays Nothing, and the loop
        ' in ActualizaIdEntidad reads a property of every slot.
        ReDim m_sTablasUpdateEntidades(9)

        m_sTablasUpdateEntidades(0) = New TablaSincronizar("DATOS_ENTIDADES_ENTIDADES_MAIL", "id_Entidad")
        m_sTablasUpdateEntidades(1) = New TablaSincronizar("DATOS_ENTIDADES_ENTIDADES_TELEFONOS", "id_Entidad")
        m_sTablasUpdateEntidades(2) = New TablaSincronizar("DATOS_ENTIDADES_ENTIDADES_TELEFONOS", "id_Entidad")
        m_sTablasUpdateEntidades(3) = New TablaSincronizar("DATOS_ENTIDADES_Personas", "id_Entidad")
        m_sTablasUpdateEntidades(4) = New TablaSincronizar("DATOS_OBJETOS_DOMICILIOS", "Id_Objeto_Con_Domicilio")
        m_sTablasUpdateEntidades(5) = New TablaSincronizar("DATOS_ENTIDADES_ENTIDADES_CUENTAS_BANCARIAS", "id_Entidad")
        m_sTablasUpdateEntidades(6) = New TablaSincronizar("ARQ_COLEGIADOS", "id_Entidad")
        m_sTablasUpdateEntidades(7) = New TablaSincronizar("Usuarios", "id_Entidad")
        m_sTablasUpdateEntidades(8) = New TablaSincronizar("ARQ_autorizados", "id_Entidad")
        m_sTablasUpdateEntidades(9) = New TablaSincronizar("CERTIFICADOS", "id_Entidad")

        ReDim m_oTablasArqAutorizadosDocumentosExpediente(36)

        ' Thirty-seven entries, 0 to 36, matching ReDim 36. ComprobarUnaTablaExpedienteDocumento
        ' looks up the key columns by name in each query result to set the Modif_ table's primary
        ' key, so those columns must exist there. A result holding duplicate key values makes that
        ' assignment throw.
        m_oTablasArqAutorizadosDocumentosExpediente(0) = New TablaSincronizar("Expedientes", "id_Expediente")
        ' Table names are compared in lower case against fixed strings in
        ' ComprobarUnaTablaExpedienteDocumento. Expedientes, CARPETAS, Incidencias_DOCUMENTOS, the
        ' two Conceptos_Economicos tables, Minutas, DOCUMENTOS_Colegiados_Sociedades and the three
        ' Estructura_Documental tables get dedicated queries; the rest use the generic document
        ' query. Renaming one of them changes which query runs.
        m_oTablasArqAutorizadosDocumentosExpediente(1) = New TablaSincronizar("CARPETAS", New String() {"id_Expediente", "Id_Carpeta"})
        m_oTablasArqAutorizadosDocumentosExpediente(2) = New TablaSincronizar("DOCUMENTOS", New String() {"id_Expediente", "Id_Documento"})
        m_oTablasArqAutorizadosDocumentosExpediente(3) = New TablaSincronizar("DOCUMENTOS_ATRIBUTOS", New String() {"id_Expediente", "Id_Documento", "Id_Atributo"})
        m_oTablasArqAutorizadosDocumentosExpediente(4) = New TablaSincronizar("DOCUMENTOS_Fases_Edificacion", New String() {"id_Expediente", "Id_Documento", "Id_Fase", "Grupo"})
        m_oTablasArqAutorizadosDocumentosExpediente(5) = New TablaSincronizar("DOCUMENTOS_DatosTecnicos", New String() {"id_Expediente", "Id_Documento"})
        m_oTablasArqAutorizadosDocumentosExpediente(6) = New TablaSincronizar("DOCUMENTOS_Superficies_Baremar", New String() {"id_Expediente", "Id_Documento", "Id_Superficie"})
        m_oTablasArqAutorizadosDocumentosExpediente(7) = New TablaSincronizar("Baremacion", New String() {"id_Expediente", "Id_Documento", "Id_Documento_Incluido"})
        m_oTablasArqAutorizadosDocumentosExpediente(8) = New TablaSincronizar("Baremacion_OtrosTrabajos", New String() {"id_Expediente", "Id_Documento"})
        m_oTablasArqAutorizadosDocumentosExpediente(9) = New TablaSincronizar("Baremacion_Parametros", New String() {"id_Expediente", "Id_Documento", "Id_Parametro"})
        m_oTablasArqAutorizadosDocumentosExpediente(10) = New TablaSincronizar("Honorarios", New String() {"id_Expediente", "Id_Documento"})
        m_oTablasArqAutorizadosDocumentosExpediente(11) = New TablaSincronizar("Honorarios_Edificacion", New String() {"Id_Expediente", "Id_Documento", "Id_Fase", "Grupo"})
        m_oTablasArqAutorizadosDocumentosExpediente(12) = New TablaSincronizar("Honorarios_OtrosTrabajos", New String() {"Id_Expediente", "Id_Documento", "Id_Trabajo"})
        m_oTablasArqAutorizadosDocumentosExpediente(13) = New TablaSincronizar("Incidencias_DOCUMENTOS", New String() {"id_Expediente", "Id_Documento", "Num_Incidencia"})
        m_oTablasArqAutorizadosDocumentosExpediente(14) = New TablaSincronizar("Estudios_Seguridad_Salud", New String() {"id_Expediente", "Id_Fase_SS", "ID_Orden"})
        m_oTablasArqAutorizadosDocumentosExpediente(15) = New TablaSincronizar("DOCUMENTOS_Encargantes", New String() {"id_Expediente", "Id_Documento", "Id_Encargante"})
        m_oTablasArqAutorizadosDocumentosExpediente(16) = New TablaSincronizar("Encargantes_Representantes", New String() {"id_Expediente", "Id_Documento", "Id_Encargante", "Id_Representante"})
        m_oTablasArqAutorizadosDocumentosExpediente(17) = New TablaSincronizar("DOCUMENTOS_Colegiados", New String() {"id_Expediente", "Id_Documento", "Id_Colegiado"})
        ' Conceptos_Economicos and Minutas are keyed by their own id alone, without id_Expediente.
        ' Their query results must therefore hold each concept or minute only once.
        m_oTablasArqAutorizadosDocumentosExpediente(18) = New TablaSincronizar("Conceptos_Economicos", New String() {"Id_Concepto"})
        m_oTablasArqAutorizadosDocumentosExpediente(19) = New TablaSincronizar("Minutas", New String() {"Id_Minuta"})
        m_oTablasArqAutorizadosDocumentosExpediente(20) = New TablaSincronizar("Conceptos_Economicos_Visado", New String() {"Id_Expediente", "Id_Documento", "Id_Concepto"})
        m_oTablasArqAutorizadosDocumentosExpediente(21) = New TablaSincronizar("DOCUMENTOS_Colegiados_Sociedades", New String() {"id_Expediente", "Id_Documento", "Id_Colegiado", "Id_Colegiado_Sociedad"})
        m_oTablasArqAutorizadosDocumentosExpediente(22) = New TablaSincronizar("Estructura_Documental", New String() {"Id_Expediente", "Id_Documento", "Id_Estructura"})
        m_oTablasArqAutorizadosDocumentosExpediente(23) = New TablaSincronizar("Documentos_DatosTecnicos_ObraOficial", New String() {"Id_Expediente", "Id_Documento"})
        m_oTablasArqAutorizadosDocumentosExpediente(24) = New TablaSincronizar("Estructura_Documental_Observaciones", New String() {"Id_Expediente", "Id_Documento", "Id_Estructura", "Id_Observacion"})
        m_oTablasArqAutorizadosDocumentosExpediente(25) = New TablaSincronizar("Estructura_Documental_Observaciones_Motivos", New String() {"Id_Expediente", "Id_Documento", "Id_Estructura", "Id_Observacion", "Id_Motivo"})
        m_oTablasArqAutorizadosDocumentosExpediente(26) = New TablaSincronizar("DOCUMENTOS_TIPO_OBRA", New String() {"id_Expediente", "Id_Documento"})
        m_oTablasArqAutorizadosDocumentosExpediente(27) = New TablaSincronizar("DOCUMENTOS_TIPOS_MODIFICACIONES", New String() {"id_Expediente", "Id_Documento"})
        m_oTablasArqAutorizadosDocumentosExpediente(28) = New TablaSincronizar("DOCUMENTOS_REFORMAS_PARCIALES", New String() {"id_Expediente", "Id_Documento", "Id_Reforma_Parcial"})
        m_oTablasArqAutorizadosDocumentosExpediente(29) = New TablaSincronizar("DOCUMENTOS_DOCUMENTACION_PARCIAL_VISADA", New String() {"id_Expediente", "Id_Documento", "Id_Documentacion_Parcial"})
        m_oTablasArqAutorizadosDocumentosExpediente(30) = New TablaSincronizar("DOCUMENTOS_ELEMENTOS_SINGULARES", New String() {"id_Expediente", "Id_Documento", "Id_Elemento_Singular"})
        m_oTablasArqAutorizadosDocumentosExpediente(31) = New TablaSincronizar("DOCUMENTOS_SUPERFICIES_SUPERVISION_TECNICA", New String() {"id_Expediente", "Id_Documento", "Id_Superficie"})
        m_oTablasArqAutorizadosDocumentosExpediente(32) = New TablaSincronizar("DOCUMENTOS_REFORMAS_PARCIALES_INSTALACIONES", New String() {"id_Expediente", "Id_Documento", "Id_Reforma_Parcial", "Id_Reforma_Parcial_Instalacion"})
        m_oTablasArqAutorizadosDocumentosExpediente(33) = New TablaSincronizar("DOCUMENTOS_Profesionales", New String() {"id_Expediente", "Id_Documento", "Id_Profesional"})
        m_oTablasArqAutorizadosDocumentosExpediente(34) = New TablaSincronizar("DOCUMENTOS_Profesionales_Funciones", New String() {"id_Expediente", "Id_Documento", "Id_Profesional", "Id_funcion", "Fecha_Inicial"})
        m_oTablasArqAutorizadosDocumentosExpediente(35) = New TablaSincronizar("DOCUMENTOS_Colegiados_Funciones", New String() {"id_Expediente", "Id_Documento", "Id_Colegiado", "Id_Funcion", "Fecha_Inicial"})
        m_oTablasArqAutorizadosDocumentosExpediente(36) = New TablaSincronizar("DOCUMENTOS_Colegiados_Sociedades_funciones", New String() {"id_Expediente", "Id_Documento", "Id_Colegiado", "Id_Colegiado_Sociedad", "Id_Funcion", "Fecha_Inicial"})

        ' Eleven entries, 0 to 10. The last three domicile tables get dedicated queries that reach
        ' addresses through Id_Objeto_Con_Domicilio.
        ReDim m_oTablasArqAutorizadosExpediente(10)

        m_oTablasArqAutorizadosExpediente(0) = New TablaSincronizar("Estudios_Seguridad_Salud", New String() {"id_Expediente", "Id_Fase_SS", "ID_Orden"})
        m_oTablasArqAutorizadosExpediente(1) = New TablaSincronizar("Libro_Ordenes", New String() {"id_Orden"})
        m_oTablasArqAutorizadosExpediente(2) = New TablaSincronizar("Libro_Incidencias", New String() {"id_Incidencia"})
        m_oTablasArqAutorizadosExpediente(3) = New TablaSincronizar("CALC_Expedientes_Datos", New String() {"id_Expediente"})
        m_oTablasArqAutorizadosExpediente(4) = New TablaSincronizar("Expedientes_Tipologias", New String() {"id_Expediente", "id_Tipologia", "id_tipo_tipologia"})
        m_oTablasArqAutorizadosExpediente(5) = New TablaSincronizar("Expedientes_Superficies", New String() {"id_Expediente", "id_Superficies", "id_Historico"})
        m_oTablasArqAutorizadosExpediente(6) = New TablaSincronizar("Expedientes_Tarifas", New String() {"id_Expediente", "id_Tarifa"})
        m_oTablasArqAutorizadosExpediente(7) = New TablaSincronizar("Expedientes_Atributos", New String() {"id_Expediente", "id_atributo"})
        m_oTablasArqAutorizadosExpediente(8) = New TablaSincronizar("Datos_Objetos_Domicilios", New String() {"Id_Objeto_Con_Domicilio", "Id_Domicilio", "Id_Tipo_Domicilio"})
        m_oTablasArqAutorizadosExpediente(9) = New TablaSincronizar("Datos_Domicilios", New String() {"Id_Domicilio"})
        m_oTablasArqAutorizadosExpediente(10) = New TablaSincronizar("Datos_Domicilios_GeoReferencias", New String() {"Id_Domicilio"})

    End Sub
    ''' <summary>
    ''' Runs one full preparation and returns the filled DataSet. Certificates are synchronised only
    ''' when GetNuevosUsuarios finds new users. If that exchange reports an error, nothing else is
    ''' gathered; after the Finally, the method throws a LogSavedException with the generic
    ''' preparation message instead of returning partial data.
    ''' </summary>
    Public Function obtenerDataSetPrimeraSincronizacion(ByRef sNumSerie As String, ByRef sFirmaNumSerieToken As String) As DataSet

        Dim strResultadoCifrado As String = ""
        Dim bResultado As Boolean = True
        Dim dsInformacionAEnviar As New DataSet
        Try

            ' Reloaded from AppSettings on every call, so a configuration change applies from the
            ' next run.
            m_bActivarTraza = CBool(System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza"))

            ' Must run first on the fresh DataSet. bCheckNumerosColegiadosEnCliente tests
            ' Tables(0), which is its own table only while nothing else has been added.
            bCheckNumerosColegiadosEnCliente(dsInformacionAEnviar)

            ' Adds MaxFechaModifCertificados. SincronizaTablaCertificados requires this table to
            ' have rows before it contacts the server, and the table travels in the XML it sends.
            GetMaximaFechaModificacionCertificados(dsInformacionAEnviar)

            ' Certificates are exchanged only when new users exist locally. When the count is
            ' zero, bResultado stays True and the run continues with local data only.
            If GetNuevosUsuarios() Then
                If Not SincronizaTablaCertificados(dsInformacionAEnviar) Then
                    bResultado = False
                End If
            End If

            If bResultado Then
                ' When the certificate sync ran, it removed the Autorizados table it had added, so
                ' this call adds the table again. ComprobarArqAutorizados later builds every
                ' change filter from these rows.
                GetColegiadosAutorizados(dsInformacionAEnviar)
                ' Descargar Actualizaciones de Expediente
                ObtenerDataSetActualizacionesExpediente(dsInformacionAEnviar)

                ' PrepararEnvio must come before ObtenerInformacionModificada, because the latter
                ' reads Nuevos_DATOS_ENTIDADES_Entidades, which the former adds.
                PrepararEnvio(dsInformacionAEnviar)

                ObtenerInformacionModificada(dsInformacionAEnviar)


            End If

        Catch exBus As Generic.ServiceComponents.BusinessException
            ' Business errors are rethrown unchanged so their message reaches the caller. Any
            ' other exception, LogSavedException included, is wrapped with the generic preparation
            ' message.
            Throw exBus
        Catch ex As Exception
            Throw New Generic.Log.LogSavedException(Generic.Resources.ResourcesPool.GetString(RESOURCE_ERROR_PREPARAR_INFORMACION), ex)
        Finally
            ' Runs on success and failure alike. It serialises the data and schema of whatever the
            ' DataSet holds at that moment, including after an exception.
            strResultadoCifrado = Generic.ServiceComponents.XmlUtils.GetXmlDataAndSchemaFromDataset(dsInformacionAEnviar)
        End Try

        ' Thrown after the Finally so that a failed certificate exchange surfaces as an exception
        ' even though no step threw.
        If Not bResultado Then
            Throw New Generic.Log.LogSavedException(Generic.Resources.ResourcesPool.GetString(RESOURCE_ERROR_PREPARAR_INFORMACION))
        End If

        Return dsInformacionAEnviar

    End Function

    ''' <summary>
    ''' Fills CheckNumerosColegiado from DBCentral and returns True when the DataSet's first table
    ''' has at least one row. It tests Tables(0) rather than the table by name, so the answer refers
    ''' to this query only when the DataSet was empty beforehand, as it is for both callers here.
    ''' </summary>
    Public Function bCheckNumerosColegiadosEnCliente(ByRef dsInformacionAEnviar As DataSet) As Boolean
        Dim dbCmd As IDbCommand
        Dim bResultado As Boolean = False
        Try
            dbCmd = MejoraConsultas.m_dbCmdCheckNumerosColegiado()
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsInformacionAEnviar, "CheckNumerosColegiado")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Unexpected errors are logged first and then replaced by an empty LogSavedException,
            ' which outer handlers rethrow as is. The same log-then-wrap pattern recurs through
            ' the class, so each failure is logged once.
            Server.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
        If dsInformacionAEnviar.Tables.Count > 0 AndAlso dsInformacionAEnviar.Tables(0).Rows.Count > 0 Then

            bResultado = True
        End If
        Return bResultado
    End Function

    ''' <summary>
    ''' Adds Actualizaciones_Expedientes keyed on Id_Expediente. Setting the key throws if the query
    ''' returned the same expediente twice, and that surfaces as a logged LogSavedException.
    ''' </summary>
    Private Sub ObtenerDataSetActualizacionesExpediente(ByRef dsInformacionAEnviar As DataSet)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectActualizacionesExpedientes
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInformacionAEnviar, "Actualizaciones_Expedientes")
            dsInformacionAEnviar.Tables("Actualizaciones_Expedientes").PrimaryKey = _
                {dsInformacionAEnviar.Tables("Actualizaciones_Expedientes").Columns("Id_Expediente")}

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sends the local certificate state to the server and applies the reply. It does anything only
    ''' when MaxFechaModifCertificados has rows; otherwise it returns True without contacting the
    ''' server. The request is the XML of the whole DataSet, which at this point holds the colegiado
    ''' numbers, the maximum certificate date and the newly added Autorizados table.
    ''' </summary>
    Private Function SincronizaTablaCertificados(ByRef dsInformacionAEnviar As DataSet) As Boolean

        Dim strResultadoCifrado As String
        Dim bResultado As Boolean = True
        Dim dbCmd As IDbCommand
        Dim dsNuevosCertificados As New DataSet

        Try

            If dsInformacionAEnviar.Tables.Count > 0 And dsInformacionAEnviar.Tables("MaxFechaModifCertificados").Rows.Count > 0 Then
                GetColegiadosAutorizados(dsInformacionAEnviar)
                ' Serialised after GetColegiadosAutorizados so that the Autorizados rows are part
                ' of the request.
                strResultadoCifrado = Generic.ServiceComponents.XmlUtils.GetXmlDataAndSchemaFromDataset(dsInformacionAEnviar)
                ' DoEvents lets the Windows Forms message loop repaint and respond before and
                ' after the blocking service call on this thread.
                Application.DoEvents()

                ' The service name comes from the EnviarRecibirServidor type and the operation is
                ' SincronizaTablaCertificados. The current user's entity id and login accompany
                ' the XML payload.
                strResultadoCifrado = MejoraAccesoWebService.Ejecutar(GetType(EnviarRecibirServidor).Name, _
                    "SincronizaTablaCertificados", _
                    EstadoDeUsuario.IdEntidadUsuario, _
                    EstadoDeUsuario.UsuarioConectado, _
                    strResultadoCifrado)

                Application.DoEvents()
                ' The reply counts as XML only when it starts with '<'. Any other text is treated
                ' as an error message: it is shown to the user, and the method returns False,
                ' which stops the main run.
                If Not strResultadoCifrado.StartsWith("<") Then
                    'Mostrar mensaje de error y salir 
                    WinMsgForm.ShowError(strResultadoCifrado)
                    bResultado = False
                Else

                    ' Parsed back into a DataSet. Its CertificadosColegiados, Certificados and,
                    ' when present, Tipos_Entidades_Certificadoras tables drive the local updates.
                    dsNuevosCertificados = Generic.ServiceComponents.XmlUtils.GetDataSetFromXmlString(strResultadoCifrado)

                    ' Applies the certificates inside a transaction of their own. If this throws,
                    ' the outer handlers log and rethrow, so Autorizados is not removed and the
                    ' result is not set.
                    ActualizaTablaCertificados(dsNuevosCertificados)

                    ' Removed so the DataSet no longer carries this request-only table when the
                    ' main run queries Autorizados again.
                    dsInformacionAEnviar.Tables.Remove("Autorizados")

                    Try
                        ' Passing Nothing runs these writes outside any transaction. If the reply
                        ' lacks this table, ActualizaTabla does nothing. Errors while writing it
                        ' are ignored and do not change the result. As for Certificados, the key
                        ' gives each UPDATE its WHERE.
                        If dsNuevosCertificados.Tables("Tipos_Entidades_Certificadoras") IsNot Nothing Then dsNuevosCertificados.Tables("Tipos_Entidades_Certificadoras").PrimaryKey = _
                                {dsNuevosCertificados.Tables("Tipos_Entidades_Certificadoras").Columns("Id_Entidad_Certificadora")}
                        ActualizaTabla(dsNuevosCertificados.Tables("Tipos_Entidades_Certificadoras"), Nothing)

                    Catch ex As Exception

                    End Try
                    bResultado = True

                End If
            End If
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex)
            ' Unexpected failures in the exchange are reported with the certificate-sync HTTP
            ' message instead of the generic preparation one.
            Throw New Log.LogSavedException(Generic.Resources.ResourcesPool.GetString("TextErrorHTTPSincCertificados"))
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
            End If
        End Try
        Return bResultado

    End Function
    ''' <summary>
    ''' Applies a server reply to the local certificate tables in one DBCentral transaction, and
    ''' does nothing unless both CertificadosColegiados and Certificados are present. The steps run
    ''' in a fixed order: repair missing entities, upsert certificates, repoint signature instances,
    ''' then EliminaCertificadosNegativos. A failure in any step rolls them all back.
    ''' </summary>
    Public Sub ActualizaTablaCertificados(ByVal dSetCertificados As DataSet)

        Dim dbConn As IDbConnection
        Dim dbTrans As IDbTransaction

        Try
            If dSetCertificados.Tables("CertificadosColegiados") IsNot Nothing AndAlso _
                    dSetCertificados.Tables("Certificados") IsNot Nothing Then
                dbTrans = Database("DBCentral").OpenTransaction
                dbConn = dbTrans.Connection

                ' Entities referenced by certificates must exist before the certificates are
                ' written, so the entity check runs first.
                CheckEntidadCertificado(dSetCertificados.Tables("CertificadosColegiados"), dbTrans)

                ' Keying Certificados on Id_Certificado makes ActualizaTabla put that column in
                ' the WHERE and leave it out of the SET.
                dSetCertificados.Tables("Certificados").PrimaryKey = _
                        {dSetCertificados.Tables("Certificados").Columns("Id_Certificado")}
                ActualizaTabla(dSetCertificados.Tables("Certificados"), dbTrans)
                ' Runs after the upsert in the same transaction, so its query sees the certificate
                ' rows just written.
                ActualizarIdsInstanciasFirmas(dbTrans)
                EliminaCertificadosNegativos(dbTrans)

                ' Commits only after all four steps succeed. Any exception reaches a Catch that
                ' rolls back first.
                dbTrans.Commit()
            End If
        Catch exLog As Log.LogSavedException
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            Throw exLog
        Catch ex As Exception
            If dbTrans IsNot Nothing Then dbTrans.Rollback()
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            ' Cleanup depends on dbTrans. When the reply lacked either table, no transaction was
            ' opened and there is nothing to close.
            If dbTrans IsNot Nothing Then
                Database("DBCentral").CloseTransaction(dbTrans)
                Database("DBCentral").CloseConnection(dbConn)
                dbTrans = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' For each certificate row whose ID_ENTIDAD does not exist locally, hands that id to
    ''' ActualizaIdEntidad. When a name came with the row, it also writes the NIF and names under
    ''' that id. Rows whose entity already exists are skipped. All work runs in the caller's
    ''' transaction.
    ''' </summary>
    Private Sub CheckEntidadCertificado(ByVal dTable As DataTable, ByVal dbTrans As IDbTransaction)

        Dim dvCertificados As DataView
        Dim i, iIdEntidad, iIdColegiado, iIdEntidadActual As Integer
        Dim objIdColegiado As Object


        Try
            dvCertificados = New DataView(dTable)

            For i = 0 To dvCertificados.Count - 1
                ' Implicit conversion: a DBNull or non-numeric ID_ENTIDAD throws here and rolls
                ' back the whole certificate update.
                iIdEntidad = dvCertificados(i)("ID_ENTIDAD")
                If Not CheckIdEntidad(dbTrans, iIdEntidad) Then

                    'Obtener Id_Entidad actual de la Entidad Colegiado asociada al certificado
                    objIdColegiado = dvCertificados(i)("ID_COLEGIADO")
                    ' A null ID_COLEGIADO is detected by its type name. Both ids then become
                    ' Integer.MinValue, the same negative value the lookup returns when a
                    ' colegiado has no entity.
                    If objIdColegiado.GetType.ToString = "System.DBNull" Then
                        iIdColegiado = Integer.MinValue
                        iIdEntidadActual = Integer.MinValue
                    Else
                        iIdColegiado = CInt(objIdColegiado)
                        ' Returns Integer.MinValue when the colegiado has no entity, so in both
                        ' branches a negative value means no entity was found.
                        iIdEntidadActual = EncuentraIdEntidadActualColegiado(iIdColegiado)
                    End If

                    ActualizaIdEntidad(dbTrans, iIdEntidad, iIdEntidadActual)

                    'Actualizar nombre y Apellidos del arquitecto de la Entidad y asociada al certificado
                    If dvCertificados(i)("nombre") IsNot System.DBNull.Value Then
                        ' Only nombre is tested for DBNull. nif, apellido1 and apellido2 go
                        ' through CStr, which throws on DBNull, so the server must send them
                        ' whenever it sends a name.
                        UpdateNifNombreEntidadArquitecto(dbTrans, iIdEntidad, _
                        CStr(dvCertificados(i)("nif")), CStr(dvCertificados(i)("nombre")), CStr(dvCertificados(i)("apellido1")), CStr(dvCertificados(i)("apellido2")))
                    End If
                End If

            Next
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Returns False only when the scalar query yields Nothing. The command is enlisted in the
    ''' caller's transaction, so it sees entities inserted earlier in the same certificate loop.
    ''' </summary>
    Private Function CheckIdEntidad(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer) As Boolean

        Dim dbCmdCheck As IDbCommand
        Dim bResultado As Boolean = True
        Dim objResultado As Object
        Try

            dbCmdCheck = Consultas.dbCmdSelectIdEntidad(iIdEntidad)
            dbCmdCheck.Transaction = dbTrans
            objResultado = Database("DBCentral").GetScalarFromQuery(dbCmdCheck)
            If objResultado Is Nothing Then bResultado = False
            Return bResultado

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try

    End Function
    ''' <summary>
    ''' Looks up the colegiado's current entity id and returns Integer.MinValue when nothing comes
    ''' back. Unlike CheckIdEntidad, this command is not attached to the open transaction.
    ''' </summary>
    Private Function EncuentraIdEntidadActualColegiado(ByVal iIdColegiado As Integer) As Integer

        Dim dbCmd As IDbCommand
        Dim iIdEntidadActual As Integer = Integer.MinValue
        Dim objResultado As Object

        Try

            dbCmd = ComponentesDeServidor.Consultas.dbCmdSelectIdEntidadDeColegiado(iIdColegiado)
            objResultado = Database("DBCentral").GetScalarFromQuery(dbCmd)
            If objResultado IsNot Nothing Then
                iIdEntidadActual = CInt(objResultado)
            End If
            Return iIdEntidadActual

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Acts only when iIdEntidadActual is negative, the value the lookups return for no entity, and
    ''' does nothing otherwise. It inserts an empty entity under the certificate's id and runs
    ''' UpdateIdEntidad over the ten tables of m_sTablasUpdateEntidades. It then replaces the
    ''' session's entity id if it matched, and deletes the entity with id iIdEntidadActual.
    ''' </summary>
    Private Sub ActualizaIdEntidad(ByVal dbTrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdEntidadActual As Integer)

        Dim dbCmdInsert, dbCmdAP As IDbCommand
        Dim sSqlAudit As String
        Dim sSqlAuditValues As String
        Dim i As Integer
        Dim mValuesInsert() As Object

        Try
            ' Audit strings are built only when audit columns exist. Otherwise sSqlAudit and
            ' sSqlAuditValues stay Nothing and are passed to the insert builder that way.
            mValuesInsert = New Object() {EstadoDeUsuario.UsuarioConectado}
            If Audit.IsAuditColumnsPresent Then

                sSqlAudit = Audit.GetSqlInsertIntoStringForAuditColumns
                sSqlAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(mValuesInsert)

            End If

            'Si la entidad del certificado no tiene colegiado asociado, damos de alta el idEntidadQueLlega
            If iIdEntidadActual < 0 Then

                'Dar de ALTA EntidadVacia con iIdEntidad (Entidad del certificado)
                dbCmdInsert = Consultas.dbCmdInsertEntidadVacia(iIdEntidad, sSqlAudit, sSqlAuditValues)

                ' Each command here is attached to the caller's transaction, so the insert,
                ' updates and delete commit or roll back together with the certificate upsert.
                dbCmdInsert.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdInsert)

                ' Passes the first ColumnPK name of each entry as the column to rewrite in that
                ' table.
                For i = 0 To m_sTablasUpdateEntidades.Length - 1
                    UpdateIdEntidad(dbTrans, iIdEntidad, iIdEntidadActual, m_sTablasUpdateEntidades(i).TableName, m_sTablasUpdateEntidades(i).ColumnPK(0))
                Next

                'Cambiar el IdEntidad del Usuario si tiene el iIdEntidadActual
                If iIdEntidadActual = CDbl(EstadoDeUsuario.IdEntidadUsuario) Then

                    EstadoDeUsuario.IdEntidadUsuario = CStr(iIdEntidad)

                End If

                'Borrar de Entidades Idenidad que llega
                dbCmdAP = Consultas.dbCmdDeleteEntidad(iIdEntidadActual)
                dbCmdAP.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmdAP)


            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            ' Both commands stay Nothing when the branch is skipped, hence the null checks.
            If dbCmdInsert IsNot Nothing Then dbCmdInsert.Dispose()
            If dbCmdAP IsNot Nothing Then dbCmdAP.Dispose()

        End Try

    End Sub


    ''' <summary>
    ''' Runs one UPDATE built by Consultas.dbCmdUpdateIdEntidad for one table and column inside the
    ''' given transaction. The affected row count is ignored, so a table with no matching rows is
    ''' not an error.
    ''' </summary>
    Private Sub UpdateIdEntidad(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal iIdEntidadActual As Integer, ByVal sTableName As String, ByVal sColumnaId As String)

        Dim dbCmdAP As IDbCommand

        Try

            dbCmdAP = Consultas.dbCmdUpdateIdEntidad(iIdEntidad, iIdEntidadActual, sTableName, sColumnaId)
            dbCmdAP.Transaction = dbtrans
            Database("DBCentral").ExecuteQuery(dbCmdAP)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmdAP IsNot Nothing Then dbCmdAP.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Writes the certificate's NIF to the entity and the name and surnames to the person row. The
    ''' update-audit string quotes the user through the database's literal formatter, while the
    ''' insert-audit values receive the raw user object.
    ''' </summary>
    Private Sub UpdateNifNombreEntidadArquitecto(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer, ByVal sNif As String, ByVal sNombre As String, ByVal sApellido1 As String, ByVal sApellido2 As String)

        Dim dbCmdInsert As IDbCommand
        Dim mValuesInsert() As Object
        Dim sSqlAudit, sSqlAuditValues, sSqlAuditUpdate As String

        Try
            mValuesInsert = New Object() {EstadoDeUsuario.UsuarioConectado}
            If Audit.IsAuditColumnsPresent Then

                sSqlAudit = Audit.GetSqlInsertIntoStringForAuditColumns
                sSqlAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(mValuesInsert)
                sSqlAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(New Object() {Database("DBCentral").QueryLiteral.FromString(EstadoDeUsuario.UsuarioConectado)})

            End If

            dbCmdInsert = dbCmdUpdateNIFDatosEntidades(iIdEntidad, sNif, sSqlAuditUpdate)
            dbCmdInsert.Transaction = dbtrans
            Database("DBCentral").ExecuteQuery(dbCmdInsert)

            dbCmdInsert = Consultas.dbCmdUpdatePersonaNombresApellidos(iIdEntidad, sNombre, sApellido1, sApellido2, sSqlAuditUpdate)
            dbCmdInsert.Transaction = dbtrans
            ' Update first, insert as fallback: zero affected rows means no person row exists yet
            ' for this entity. One is then created with the same names and the insert-audit
            ' strings.
            If Database("DBCentral").ExecuteQuery(dbCmdInsert) = 0 Then
                dbCmdInsert = Consultas.dbCmdInsertNombreApellidosPersonaArquitecto(iIdEntidad, 1, sNombre, sApellido1, sApellido2, _
                sSqlAudit, sSqlAuditValues)
                dbCmdInsert.Transaction = dbtrans
                Database("DBCentral").ExecuteQuery(dbCmdInsert)
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception

            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmdInsert IsNot Nothing Then dbCmdInsert.Dispose()

        End Try

    End Sub


    ''' <summary>
    ''' Hace un update en BBDD de la tabla indicada por parámetro; si la fila no existe, la inserta.
    ''' </summary>
    ''' <param name="dTable">Tabla modificada que llega del servidor</param>
    Private Sub ActualizaTabla(ByVal dTable As DataTable, ByVal dbTrans As IDbTransaction)

        ' Generic upsert driven by the DataTable's schema. Column names come from the table and
        ' values from ObtenerValorParaSQL, while the primary key splits the columns into SET and
        ' WHERE. Each row costs one UPDATE, plus one INSERT when the UPDATE affects zero rows.
        ' Both statements reuse a single command bound to dbTrans, which may be Nothing.
        Dim dbCmd As IDbCommand
        Dim sSQLBuilderInsert As New System.Text.StringBuilder
        Dim sSQLBuilderUpdate As New System.Text.StringBuilder
        Dim sSQLBuilderWhere As New System.Text.StringBuilder
        Dim dc As DataColumn
        Dim iFilas As Integer
        Dim sSqlInsert, sValue As String
        Dim sSqlUpdate As String
        Dim bEsPrimerCampoInsert As Boolean = True
        Dim bEsPrimerCampoUpdate As Boolean = True
        Dim i As Integer

        Try
            If Not dTable Is Nothing Then

                ' The INSERT prefix depends only on the columns, so it is built once per table.
                ' For columns Id_Certificado and Nombre of table Certificados it reads ' INSERT
                ' INTO  Certificados  ( Id_Certificado  , Nombre  )  VALUES '. Each row then
                ' appends its own values in parentheses.
                sSqlInsert = sQueryInsertDataSet(dTable)

                'Construir el UPDATE
                sSqlUpdate = " UPDATE " & dTable.TableName & " SET "

                dbCmd = Database("DBCentral").NewCommand()

                For Each dRow As DataRow In dTable.Rows

                    ' Both first-field flags reset for each row, so each row's lists start without
                    ' a leading comma.
                    bEsPrimerCampoInsert = True
                    bEsPrimerCampoUpdate = True

                    sSQLBuilderInsert.Append(" ( ")

                    For i = 0 To dTable.Columns.Count - 1

                        If bEsPrimerCampoInsert Then
                            bEsPrimerCampoInsert = False
                        Else
                            sSQLBuilderInsert.Append(" , ")
                        End If

                        ' One literal per column feeds both statements. The INSERT gets every
                        ' column in schema order, and the UPDATE reuses the same text for the
                        ' non-key columns.
                        sValue = ObtenerValorParaSQL(dRow(i))
                        sSQLBuilderInsert.Append(sValue)

                        'Si el campo no pertenece a las PK lo añadimos al SET
                        If Array.IndexOf(dTable.PrimaryKey, dTable.Columns(i)) = -1 Then

                            If bEsPrimerCampoUpdate Then
                                bEsPrimerCampoUpdate = False
                            Else
                                sSQLBuilderUpdate.Append(" , ")
                            End If
                            sSQLBuilderUpdate.Append(dTable.Columns(i).ColumnName & " = ")
                            sSQLBuilderUpdate.Append(sValue)

                        End If
                    Next

                    'construir el WHERE
                    bEsPrimerCampoInsert = True
                    ' The INSERT flag is reused here as the first-key flag, because the row's
                    ' value list is already complete. Key columns are joined with AND in
                    ' PrimaryKey order; a key of Id_Expediente and Id_Documento gives ' WHERE
                    ' Id_Expediente = x AND Id_Documento = y', padded with the literal's spaces.
                    For Each dc In dTable.PrimaryKey
                        If bEsPrimerCampoInsert Then
                            sSQLBuilderWhere.Append(" WHERE ")
                            bEsPrimerCampoInsert = False
                        Else
                            sSQLBuilderWhere.Append(" AND ")
                        End If
                        sSQLBuilderWhere.Append(dc.ColumnName & " = " & ObtenerValorParaSQL(dRow(dc.ColumnName)))
                    Next

                    dbCmd.CommandText = sSqlUpdate & sSQLBuilderUpdate.ToString & sSQLBuilderWhere.ToString
                    dbCmd.Transaction = dbTrans

                    ' The return value of ExecuteQuery is taken as the affected-row count. Zero
                    ' means the row is not yet in the local table.
                    iFilas = Database("DBCentral").ExecuteQuery(dbCmd)

                    If iFilas = 0 Then
                        ' The INSERT closes the value list that was opened with ' ( ' at the start
                        ' of the row.
                        dbCmd.CommandText = sSqlInsert & sSQLBuilderInsert.ToString & " ) "
                        dbCmd.Transaction = dbTrans
                        Database("DBCentral").ExecuteQuery(dbCmd)

                    End If
                    ' Clearing the builders keeps one row's fragments out of the next row's
                    ' statements.
                    sSQLBuilderInsert.Length = 0
                    sSQLBuilderUpdate.Length = 0
                    sSQLBuilderWhere.Length = 0
                Next

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception

            ' Logs the table name together with the exception so the failing table can be
            ' identified.
            Server.SaveErrorInLogFile(ex, dTable.TableName)
            Throw New Log.LogSavedException
        Finally

            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Builds only the column-list part of an INSERT, ending in VALUES. ActualizaTabla appends each
    ''' row's values and the closing parenthesis.
    ''' </summary>
    Private Function sQueryInsertDataSet(ByVal dTable As DataTable) As String
        Dim sSQLBuilderInsert As New System.Text.StringBuilder
        Dim dc As DataColumn
        Dim bEsPrimerCampoInsert As Boolean = True
        Dim sbNombresCampos As New System.Text.StringBuilder

        Try
            sSQLBuilderInsert.Append(" INSERT INTO  " & dTable.TableName & " ")

            'Obtener  el nombre de los Campos
            For Each dc In dTable.Columns
                If bEsPrimerCampoInsert Then
                    sbNombresCampos.Append(" ( " & dc.ColumnName & " ")
                    bEsPrimerCampoInsert = False
                Else
                    sbNombresCampos.Append(" , " & dc.ColumnName & " ")
                End If
            Next
            sbNombresCampos.Append(" ) ")
            sSQLBuilderInsert.Append(sbNombresCampos)

            'Construir el valor de los campos
            sSQLBuilderInsert.Append(" VALUES ")

            Return sSQLBuilderInsert.ToString

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception

            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Chooses the literal by runtime type name: String and TimeSpan through FromString, DateTime,
    ''' DBNull as " null ", and everything else through FromNumber, including booleans. Each
    ''' literal is padded with a space on both sides so callers can concatenate without separators.
    ''' A Nothing value fails on GetType.
    ''' </summary>
    Private Function ObtenerValorParaSQL(ByVal oValue As Object) As String

        Dim sValue As String
        Dim sTipo As String
        Try

            sTipo = oValue.GetType.ToString

            If sTipo = "System.String" Then

                sValue = " " & Database("DBCentral").QueryLiteral.FromString(CStr(oValue)) & " "

            ElseIf sTipo = "System.DateTime" Then

                sValue = " " & Database("DBCentral").QueryLiteral.FromDateTime(CDate(oValue)) & " "

            ElseIf sTipo = "System.TimeSpan" Then
                sValue = " " & Database("DBCentral").QueryLiteral.FromString(CType(oValue, TimeSpan).ToString) & " "

            ElseIf sTipo = "System.DBNull" Then
                sValue = " null "

            Else
                sValue = " " & Database("DBCentral").QueryLiteral.FromNumber(oValue) & " "
            End If


            Return sValue

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads pairs of antiguoCertificado and nuevoCertificado inside the transaction and issues one
    ''' update per pair through m_dbCmdUpdateIdCertificadoInstanciasFirmas. An empty result changes
    ''' nothing.
    ''' </summary>
    Private Sub ActualizarIdsInstanciasFirmas(ByVal dbTrans As IDbTransaction)
        Dim dbCmd As IDbCommand
        Dim dsCertificados As DataSet
        Try
            dsCertificados = New DataSet
            dbCmd = MejoraConsultas.m_dbCmdSelectIdCertificadosActualizarInstanciasFirmas()
            dbCmd.Transaction = dbTrans
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsCertificados, "Certificados")

            For Each dr As DataRow In dsCertificados.Tables("Certificados").Rows
                dbCmd = MejoraConsultas.m_dbCmdUpdateIdCertificadoInstanciasFirmas(CInt(dr.Item("antiguoCertificado")), _
                                                                                   CInt(dr.Item("nuevoCertificado")))
                dbCmd.Transaction = dbTrans
                Database("DBCentral").ExecuteQuery(dbCmd)
            Next

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' A single delete through m_dbCmdDeleteCertificadosNegativos, the last step before the commit.
    ''' </summary>
    Private Sub EliminaCertificadosNegativos(ByVal dbTrans As IDbTransaction)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = MejoraConsultas.m_dbCmdDeleteCertificadosNegativos()
            dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Adds MaxFechaModifCertificados to the DataSet being prepared. SincronizaTablaCertificados
    ''' checks this table before exchanging certificates, and the table is part of the XML sent.
    ''' </summary>
    Private Sub GetMaximaFechaModificacionCertificados(ByRef dsInformacionAEnviar As DataSet)
        Dim dbCmd As IDbCommand

        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectMaximaFechaModificacionCetificados()

            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInformacionAEnviar, "MaxFechaModifCertificados")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Public so that the certificate sync, the main run and ComprobarDocumentosIncluidosEnEnvio
    ''' can each fill an Autorizados table. Its Id_Colegiado column is what the change filters are
    ''' built from.
    ''' </summary>
    Public Sub GetColegiadosAutorizados(ByRef dsInformacionAEnviar As DataSet)
        Dim dbCmd As IDbCommand

        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectArqAutorizados()

            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInformacionAEnviar, "Autorizados")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reads one scalar from DBCentral, outside any transaction, and returns it as text.
    ''' </summary>
    Public Function GetFechaUltimaSincro() As String
        Dim dbCmd As IDbCommand

        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectFechaUltimaSincro()
            Return CStr(Database("DBCentral").GetScalarFromQuery(dbCmd))


        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' True when the count query returns more than zero. CInt turns a Nothing result into 0, so an
    ''' empty result means no new users and no certificate exchange.
    ''' </summary>
    Private Function GetNuevosUsuarios() As Boolean
        Dim dbCmd As IDbCommand
        Dim iCount As Integer
        Dim bResultado As Boolean = False
        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectNuevosUsuarios()

            iCount = CInt(Database("DBCentral").GetScalarFromQuery(dbCmd))

            If iCount > 0 Then
                bResultado = True
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
        Return bResultado
    End Function


#Region "PrepararEnvio"
    ''' <summary>
    ''' Collects new local records in dependency order. Expedientes, surfaces, economic concepts and
    ''' minutes come first, then parties and their contact data, then documents and structures.
    ''' Workflow, notices, signatures and files follow, and traceability ids come last. Several
    ''' later steps read tables added earlier, so the calls must not be reordered.
    ''' </summary>
    Private Sub PrepararEnvio(ByRef dsInformacionAEnviar As DataSet)

        Try

            ObtenerExpedientesNuevosEnviar(dsInformacionAEnviar)
            ObtenerSuperficiesExpedientesNuevosAEnviar(dsInformacionAEnviar)
            ObtenerConceptosEconomicosAsemasAEnviar(dsInformacionAEnviar)
            ObtenerMinutasNuevasEnviar(dsInformacionAEnviar)
            ' DoEvents between groups keeps the window responsive during the long series of
            ' queries.
            Application.DoEvents()

            ' The encargante and profesional steps both fill Nuevos_DATOS_ENTIDADES_Entidades and
            ' the same persona and organismo table names.
            ObtenerEncargantesNuevosEnviar(dsInformacionAEnviar)
            ObtenerProfesionalesNuevosEnviar(dsInformacionAEnviar)
            ObtenerDomiciliosNuevosEnviar(dsInformacionAEnviar)
            ObtenerTelefonosNuevosEnviar(dsInformacionAEnviar)
            ObtenerMailsNuevosEnviar(dsInformacionAEnviar)
            Application.DoEvents()

            ObtenerDocumentosNuevosEnviar(dsInformacionAEnviar)
            ObtenerSuperficiesBaremarNuevosAEnviar(dsInformacionAEnviar)
            ObtenerSuperficiesSupervisionTecnicaNuevosAEnviar(dsInformacionAEnviar)

            ObtenerEstructurasDocumentalesNuevas(dsInformacionAEnviar)

            ' Observation structures are optional for the send. Any failure here is swallowed, and
            ' the preparation continues without that table.
            Try
                ObtenerEstructurasDocumentalesObservacionesNuevas(dsInformacionAEnviar)
            Catch ex As Exception

            End Try


            ' ObtenerIdsDeWorkflow and several steps after it use Tables.Add, which throws
            ' DuplicateNameException on a repeated name. These steps can therefore run only once
            ' per DataSet.
            ObtenerIdsDeWorkflow(dsInformacionAEnviar)
            Application.DoEvents()

            ObtenerIdsDeAvisos(dsInformacionAEnviar)

            ObtenerIdsDeElementosFirmadosIncluyendoNuevasFirmas(dsInformacionAEnviar)

            ObtenerInstanciasFirmas(dsInformacionAEnviar)

            ' Must come before ObtenerFicherosAEnviar, which reads
            ' Nuevas_InstanciasNuevasFirmasDeArchivosEnviados from the DataSet.
            ObtenerInstanciasNuevasFirmas(dsInformacionAEnviar)

            ' Throws BusinessException when a referenced file is missing on disk. That aborts the
            ' whole preparation with the file path in the message.
            ObtenerFicherosAEnviar(dsInformacionAEnviar)

            ObtenerCarpetasFasesTemporalesAEnviar(dsInformacionAEnviar)
            ObtenerCarpetasFasesTemporalesEstructuraDocumentalAEnviar(dsInformacionAEnviar)

            ObtenerEstructurasDocumentalesConsolidadasArchivosFicherosAEnviar(dsInformacionAEnviar)

            ' Runs last and derives expediente codes from the tables added above.
            ObtenerIdsTablasTrazabilidad(dsInformacionAEnviar)

        Catch exBus As Generic.ServiceComponents.BusinessException
            Throw exBus
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Derives expediente codes from the tables already present, queries the structure-action ids
    ''' for them into a private DataSet, and adds a copy. The copy is needed because a DataTable can
    ''' belong to only one DataSet.
    ''' </summary>
    Private Sub ObtenerIdsTablasTrazabilidad(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsDatosTrazabilidad As New DataSet
        Dim alCodigosExpedientes As ArrayList
        Try

            alCodigosExpedientes = Util_EnviarRecibir.ObtenerCodigosExpedientes(dsDatosNuevos)

            dbCmd = MejoraConsultas.m_dbCmdSelectNuevosTpAccionesEstructuraDocumental(alCodigosExpedientes)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosTrazabilidad, "Nuevos_IdsTpAccionesEstructuraDocumental")
            dsDatosNuevos.Tables.Add(dsDatosTrazabilidad.Tables("Nuevos_IdsTpAccionesEstructuraDocumental").Copy)
        Catch exBus As Generic.ServiceComponents.BusinessException
            Throw exBus
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Same as ObtenerIdsTablasTrazabilidad, but the codes come from the modified-data tables and
    ''' the result is named Modif_Tp_Acciones_Estructura_Documental. It runs after
    ''' ComprobarArqAutorizados has filled those tables.
    ''' </summary>
    Private Sub ObtenerIdsModificadosTablasTrazabilidad(ByVal dsDatosModificados As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsDatosTrazabilidad As New DataSet
        Dim alCodigosExpedientes As ArrayList
        Try

            alCodigosExpedientes = Util_EnviarRecibir.ObtenerCodigosExpedientesModificados(dsDatosModificados)

            dbCmd = MejoraConsultas.m_dbCmdSelectModifTpAccionesEstructuraDocumental(alCodigosExpedientes)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosTrazabilidad, "Modif_Tp_Acciones_Estructura_Documental")
            dsDatosModificados.Tables.Add(dsDatosTrazabilidad.Tables("Modif_Tp_Acciones_Estructura_Documental").Copy)
        Catch exBus As Generic.ServiceComponents.BusinessException
            Throw exBus
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Adds Nuevos_Expedientes directly to the DataSet being sent, without further processing or a
    ''' key.
    ''' </summary>
    Private Sub ObtenerExpedientesNuevosEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand

        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectExpedientesNuevosEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_Expedientes")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Adds the expediente surface rows as returned by the query, under
    ''' Nuevas_Expedientes_Superficies.
    ''' </summary>
    Private Sub ObtenerSuperficiesExpedientesNuevosAEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand

        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectSuperficiesExpedientesAEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevas_Expedientes_Superficies")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Adds the new economic concepts as returned, under Nuevos_Conceptos_Economicos.
    ''' </summary>
    Private Sub ObtenerConceptosEconomicosAsemasAEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectconceptosEconomicosNuevos()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_Conceptos_Economicos")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Adds the new minutes as returned, under Nuevas_Minutas.
    ''' </summary>
    Private Sub ObtenerMinutasNuevasEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand

        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectMinutasNuevas()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevas_Minutas")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Obtiene los datos de las personas y organismos dados de alta en la BBDD cliente a enviar, obviando que hayamos recibido alguno por primera vez de la sincro
    ''' </summary>
    ''' <param name="dsDatosNuevos"></param>
    ''' <remarks></remarks>
    Private Sub ObtenerEncargantesNuevosEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim iIdEntidad As Integer
        Dim alIdsEntidadesPersona, alIdsEntidadesOrganismo As ArrayList

        Try
            alIdsEntidadesPersona = New ArrayList
            alIdsEntidadesOrganismo = New ArrayList


            dbCmd = MejoraConsultas.m_dbCmdSelectEncargantesNuevosEnviar()
            'Se obtienen todos los encargantes que o son nuevos o son nuevos de la BBDD cliente
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_DATOS_ENTIDADES_Entidades")

            ' iIdEntidad is a row index here, not an entity id. Rows of type Personas go to the
            ' persona list and every other type to the organismo list. The loop walks every row
            ' the table holds at this point.
            For iIdEntidad = 0 To dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades").Rows.Count - 1

                'Solo nos interesan las Personas o Organismos nuevos
                If CType(dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades").Rows(iIdEntidad).Item("id_tipo_entidad"), TiposEntidades) = TiposEntidades.Personas Then
                    alIdsEntidadesPersona.Add(dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades").Rows(iIdEntidad).Item("id_entidad"))
                Else
                    alIdsEntidadesOrganismo.Add(dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades").Rows(iIdEntidad).Item("id_entidad"))
                End If
            Next

            ' The three detail queries receive the lists as built. Both lists are empty when no
            ' entity was fetched.
            ObtenerDatosEntidadesPersonas(dsDatosNuevos, alIdsEntidadesPersona)
            ObtenerDatosEntidadesOrganismos(dsDatosNuevos, alIdsEntidadesOrganismo)
            ObtenerDatosEncargantes(dsDatosNuevos, alIdsEntidadesPersona, alIdsEntidadesOrganismo)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of ObtenerEncargantesNuevosEnviar for profesionales. It queries into the same
    ''' Nuevos_DATOS_ENTIDADES_Entidades name and the same persona and organismo tables, and only
    ''' its last query differs, adding Nuevos_Profesionales.
    ''' </summary>
    Private Sub ObtenerProfesionalesNuevosEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim iIdEntidad As Integer
        Dim alIdsEntidadesPersona, alIdsEntidadesOrganismo As ArrayList

        Try
            alIdsEntidadesPersona = New ArrayList
            alIdsEntidadesOrganismo = New ArrayList


            dbCmd = MejoraConsultas.m_dbCmdSelectProfesionalesNuevosEnviar()
            'Se obtienen todos los Profesionales que o son nuevos o son nuevos de la BBDD cliente
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_DATOS_ENTIDADES_Entidades")

            For iIdEntidad = 0 To dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades").Rows.Count - 1

                'Solo nos interesan las Personas o Organismos nuevos
                If CType(dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades").Rows(iIdEntidad).Item("id_tipo_entidad"), TiposEntidades) = TiposEntidades.Personas Then
                    alIdsEntidadesPersona.Add(dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades").Rows(iIdEntidad).Item("id_entidad"))
                Else
                    alIdsEntidadesOrganismo.Add(dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades").Rows(iIdEntidad).Item("id_entidad"))
                End If
            Next

            ObtenerDatosEntidadesPersonas(dsDatosNuevos, alIdsEntidadesPersona)
            ObtenerDatosEntidadesOrganismos(dsDatosNuevos, alIdsEntidadesOrganismo)
            ObtenerDatosProfesionales(dsDatosNuevos, alIdsEntidadesPersona, alIdsEntidadesOrganismo)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' The target name Nuevos_DATOS_ENTIDADES_Personas is shared by the encargante and profesional
    ''' passes.
    ''' </summary>
    Private Sub ObtenerDatosEntidadesPersonas(ByVal dsDatosNuevos As DataSet, ByVal oArrayIds As ArrayList)
        Dim dbCmd As IDbCommand

        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectDatosEntidadesPersonas(oArrayIds)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_DATOS_ENTIDADES_Personas")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' The target name Nuevos_DATOS_ENTIDADES_Organismos is likewise shared by both passes.
    ''' </summary>
    Private Sub ObtenerDatosEntidadesOrganismos(ByVal dsDatosNuevos As DataSet, ByVal oArrayIds As ArrayList)
        Dim dbCmd As IDbCommand
        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectDatosEntidadesOrganismos(oArrayIds)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_DATOS_ENTIDADES_Organismos")
        Catch exLog As Log.LogSavedException

            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    Private Sub ObtenerDatosEncargantes(ByVal dsDatosNuevos As DataSet, ByVal oArrayIdsPersonas As ArrayList, ByVal oArrayIdsOrganismos As ArrayList)
        Dim dbCmd As IDbCommand
        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectDatosEncargantes(oArrayIdsPersonas, oArrayIdsOrganismos)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_Encargantes")
        Catch exLog As Log.LogSavedException

            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    Private Sub ObtenerDatosProfesionales(ByVal dsDatosNuevos As DataSet, ByVal oArrayIdsPersonas As ArrayList, ByVal oArrayIdsOrganismos As ArrayList)
        Dim dbCmd As IDbCommand
        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectDatosProfesionales(oArrayIdsPersonas, oArrayIdsOrganismos)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_Profesionales")
        Catch exLog As Log.LogSavedException

            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Gathers domicile ids from three sources: expedientes, encargantes and profesionales. Each
    ''' source is queried into a throwaway DataSet, so their identically named tables never meet in
    ''' the sent DataSet. Ids are appended without removing repeats, and all addresses are then
    ''' fetched at once.
    ''' </summary>
    Private Sub ObtenerDomiciliosNuevosEnviar(ByVal dsDatosNuevos As DataSet)

        Dim dbCmd As IDbCommand
        Try
            Dim dsInfoDomiciliosExpediente As DataSet
            Dim iIdEntidad As Integer
            Dim alIdsDomicilios As ArrayList

            dbCmd = MejoraConsultas.m_dbCmdSelectDomiciliosExpedienteNuevosEnviar()
            dsInfoDomiciliosExpediente = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInfoDomiciliosExpediente, "DATOS_Objetos_Domicilios")
            alIdsDomicilios = New ArrayList
            For iIdEntidad = 0 To dsInfoDomiciliosExpediente.Tables("DATOS_Objetos_Domicilios").Rows.Count - 1

                alIdsDomicilios.Add(dsInfoDomiciliosExpediente.Tables("DATOS_Objetos_Domicilios").Rows(iIdEntidad).Item("id_domicilio"))
            Next

            dbCmd = MejoraConsultas.m_dbCmdSelectDomiciliosEncarganteNuevosEnviar()
            dsInfoDomiciliosExpediente = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInfoDomiciliosExpediente, "DATOS_Objetos_Domicilios")
            For iIdEntidad = 0 To dsInfoDomiciliosExpediente.Tables("DATOS_Objetos_Domicilios").Rows.Count - 1

                alIdsDomicilios.Add(dsInfoDomiciliosExpediente.Tables("DATOS_Objetos_Domicilios").Rows(iIdEntidad).Item("id_domicilio"))
            Next

            dbCmd = MejoraConsultas.m_dbCmdSelectDomiciliosProfesionalesNuevosEnviar()
            dsInfoDomiciliosExpediente = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInfoDomiciliosExpediente, "DATOS_Objetos_Domicilios")
            For iIdEntidad = 0 To dsInfoDomiciliosExpediente.Tables("DATOS_Objetos_Domicilios").Rows.Count - 1

                alIdsDomicilios.Add(dsInfoDomiciliosExpediente.Tables("DATOS_Objetos_Domicilios").Rows(iIdEntidad).Item("id_domicilio"))
            Next

            ' One combined id list drives both the address query and the georeference query.
            ObtenerDatosDomicilios(dsDatosNuevos, alIdsDomicilios)


        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Queries into fresh DataSets and appends into tables that accumulate. The first call clones
    ''' the schema into dsDatosNuevos and later calls only add rows, so repeated calls never collide
    ''' on a table name.
    ''' </summary>
    Private Sub ObtenerDatosDomicilios(ByVal dsDatosNuevos As DataSet, ByVal oArrayIds As ArrayList)
        Dim dbCmd As IDbCommand
        Dim dsInfoDomicilios, dsInfoGeoreferencias As DataSet
        Dim dtDatosDomicilios, dtDatosGeoreferencias As DataTable
        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectDatosDomicilios(oArrayIds)
            dsInfoDomicilios = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInfoDomicilios, "Nuevos_DATOS_Domicilios")
            ' Clone copies the schema without rows; AppendRowsToDataTable then copies the rows in.
            If dsDatosNuevos.Tables("Nuevos_DATOS_Domicilios") Is Nothing Then
                dtDatosDomicilios = dsInfoDomicilios.Tables("Nuevos_DATOS_Domicilios").Clone
                dsDatosNuevos.Tables.Add(dtDatosDomicilios)
            End If

            Utilities.AppendRowsToDataTable(dsDatosNuevos.Tables("Nuevos_DATOS_Domicilios"), _
            dsInfoDomicilios.Tables("Nuevos_DATOS_DOMICILIOS"))


            dbCmd = MejoraConsultas.m_dbCmdSelectDatosDomiciliosGeoReferencias(oArrayIds)
            dsInfoGeoreferencias = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInfoGeoreferencias, "Nuevos_DATOS_Domicilios_Georeferencias")
            If dsDatosNuevos.Tables("Nuevos_DATOS_Domicilios_Georeferencias") Is Nothing Then
                dtDatosGeoreferencias = dsInfoGeoreferencias.Tables("Nuevos_DATOS_Domicilios_Georeferencias").Clone
                dsDatosNuevos.Tables.Add(dtDatosGeoreferencias)
            End If

            Utilities.AppendRowsToDataTable(dsDatosNuevos.Tables("Nuevos_DATOS_Domicilios_Georeferencias"), _
            dsInfoGeoreferencias.Tables("Nuevos_DATOS_Domicilios_Georeferencias"))
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Adds the phone link rows to the sent DataSet and uses their id_telefono values to fetch the
    ''' phone details into a separate, differently named table.
    ''' </summary>
    Private Sub ObtenerTelefonosNuevosEnviar(ByVal dsDatosNuevos As DataSet)

        Dim dbCmd As IDbCommand
        Try
            Dim iIdEntidad As Integer
            Dim alIds As ArrayList

            dbCmd = MejoraConsultas.m_dbCmdSelectTelefonosNuevosEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_DATOS_ENTIDADES_Entidades_Telefonos")
            alIds = New ArrayList
            For iIdEntidad = 0 To dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades_Telefonos").Rows.Count - 1

                alIds.Add(dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades_Telefonos").Rows(iIdEntidad).Item("id_telefono"))
            Next

            ObtenerDatosTelefonos(dsDatosNuevos, alIds)


        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same clone-then-append pattern as ObtenerDatosDomicilios, targeting
    ''' Nuevos_DATOS_Entidades_Telefonos.
    ''' </summary>
    Private Sub ObtenerDatosTelefonos(ByVal dsDatosNuevos As DataSet, ByVal oArrayIds As ArrayList)
        Dim dbCmd As IDbCommand
        Dim dsInfoTelefonos As DataSet
        Dim dtDatosTelefonos As DataTable
        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectDatosTelefonos(oArrayIds)

            dsInfoTelefonos = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInfoTelefonos, "Nuevos_DATOS_Entidades_Telefonos")
            If dsDatosNuevos.Tables("Nuevos_DATOS_Entidades_Telefonos") Is Nothing Then
                dtDatosTelefonos = dsInfoTelefonos.Tables("Nuevos_DATOS_Entidades_Telefonos").Clone
                dsDatosNuevos.Tables.Add(dtDatosTelefonos)
            End If

            Utilities.AppendRowsToDataTable(dsDatosNuevos.Tables("Nuevos_DATOS_Entidades_Telefonos"), _
            dsInfoTelefonos.Tables("Nuevos_DATOS_Entidades_Telefonos"))

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Works like the phone step: the link rows keep their own table, and their id_mail values
    ''' fetch the mail details.
    ''' </summary>
    Private Sub ObtenerMailsNuevosEnviar(ByVal dsDatosNuevos As DataSet)

        Dim dbCmd As IDbCommand
        Try
            Dim iIdEntidad As Integer
            Dim alIds As ArrayList

            dbCmd = MejoraConsultas.m_dbCmdSelectMailsNuevosEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_DATOS_ENTIDADES_Entidades_Mail")
            alIds = New ArrayList
            For iIdEntidad = 0 To dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades_Mail").Rows.Count - 1

                alIds.Add(dsDatosNuevos.Tables("Nuevos_DATOS_ENTIDADES_Entidades_Mail").Rows(iIdEntidad).Item("id_mail"))
            Next

            ObtenerDatosMails(dsDatosNuevos, alIds)


        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try

    End Sub

    ''' <summary>
    ''' Uses the clone-then-append pattern for Nuevos_DATOS_Entidades_Mail, so mail details from
    ''' repeated calls accumulate in one table.
    ''' </summary>
    Private Sub ObtenerDatosMails(ByVal dsDatosNuevos As DataSet, ByVal oArrayIds As ArrayList)
        Dim dbCmd As IDbCommand
        Dim dsInfoMails As DataSet
        Dim dtDatosMails As DataTable
        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectDatosMails(oArrayIds)

            dsInfoMails = New DataSet
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInfoMails, "Nuevos_DATOS_Entidades_Mail")

            If dsDatosNuevos.Tables("Nuevos_DATOS_Entidades_Mail") Is Nothing Then
                dtDatosMails = dsInfoMails.Tables("Nuevos_DATOS_Entidades_Mail").Clone
                dsDatosNuevos.Tables.Add(dtDatosMails)
            End If

            Utilities.AppendRowsToDataTable(dsDatosNuevos.Tables("Nuevos_DATOS_Entidades_Mail"), _
            dsInfoMails.Tables("Nuevos_DATOS_Entidades_Mail"))

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Documents and the two surface tables that follow are added as returned, with no key set.
    ''' </summary>
    Private Sub ObtenerDocumentosNuevosEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand

        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectDocumentosAEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_Documentos")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    Private Sub ObtenerSuperficiesBaremarNuevosAEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand

        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectSuperficiesBaremarAEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_Documentos_Superficies_Baremar")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    Private Sub ObtenerSuperficiesSupervisionTecnicaNuevosAEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand

        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectSuperficiesSupervisionTecnicaAEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_Documentos_Superficies_Supervision_Tecnica")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub


    ''' <summary>
    ''' Adds the ids of new document structures under Nuevos_IdsEstructuraDocumental.
    ''' </summary>
    Private Sub ObtenerEstructurasDocumentalesNuevas(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectEstructurasDocumentalesAEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_IdsEstructuraDocumental")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    Private Sub ObtenerEstructurasDocumentalesObservacionesNuevas(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectEstructurasDocumentalObservacionesAEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_IdsEstructuraDocumentalObservaciones")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Adds observation-motive ids under Nuevos_IdsEstructuraDocumentalObservacionesMotivos,
    ''' following the same pattern as the observation step.
    ''' </summary>
    Private Sub ObtenerEstructurasDocumentalesObservacionesMotivosNuevas(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectEstructurasDocumentalObservacionesMotivosAEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_IdsEstructuraDocumentalObservacionesMotivos")
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Queries into a private DataSet and adds a copy, because a DataTable already owned by one
    ''' DataSet cannot be added to another.
    ''' </summary>
    Private Sub ObtenerIdsDeWorkflow(ByVal dSetIds As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsDatosNuevos As New DataSet
        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectIdsWorkflowEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_IdsWorkflow")
            dSetIds.Tables.Add(dsDatosNuevos.Tables("Nuevos_IdsWorkflow").Copy)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Adds a copy of Nuevos_IdsAvisos to the sent DataSet, using the same private-DataSet pattern
    ''' as the workflow ids.
    ''' </summary>
    Private Sub ObtenerIdsDeAvisos(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsIds As New DataSet
        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectIdsAvisosEnviar()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsIds, "Nuevos_IdsAvisos")
            dsDatosNuevos.Tables.Add(dsIds.Tables("Nuevos_IdsAvisos").Copy)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Collects signed-element ids from up to three queries under one table name. The two
    ''' forced-send queries are best effort and their failures are ignored; a failure of the first
    ''' query aborts.
    ''' </summary>
    Private Sub ObtenerIdsDeElementosFirmados(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsIdsElementosFirmados As New DataSet
        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectIdsElementosFirmados()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsIdsElementosFirmados, "Nuevos_IdsElementosFirmados")
            Try
                dbCmd = MejoraConsultas.m_dbCmdSelectIdsElementosFirmadosEnvioForzado()
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsIdsElementosFirmados, "Nuevos_IdsElementosFirmados")
            Catch ex As Exception

            End Try
            Try
                dbCmd = MejoraConsultas.m_dbCmdSelectIdsElementosFirmadosEnvioForzadoNuevasFirmas()
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsIdsElementosFirmados, "Nuevos_IdsElementosFirmados")
            Catch ex As Exception

            End Try
            dsDatosNuevos.Tables.Add(dsIdsElementosFirmados.Tables("Nuevos_IdsElementosFirmados").Copy)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' The variant PrepararEnvio uses. The base query and the positive-element query are required,
    ''' and the forced-send query for new signatures is best effort. All three target
    ''' Nuevos_IdsElementosFirmados in the private DataSet before the table is copied out.
    ''' </summary>
    Private Sub ObtenerIdsDeElementosFirmadosIncluyendoNuevasFirmas(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsIdsElementosFirmados As New DataSet
        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectIdsElementosFirmados()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsIdsElementosFirmados, "Nuevos_IdsElementosFirmados")
            dbCmd = MejoraConsultas.m_dbCmdSelectIdsElementosFirmadosPositivos()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsIdsElementosFirmados, "Nuevos_IdsElementosFirmados")
            Try
                dbCmd = MejoraConsultas.m_dbCmdSelectIdsElementosFirmadosEnvioForzadoNuevasFirmas()
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsIdsElementosFirmados, "Nuevos_IdsElementosFirmados")
            Catch ex As Exception

            End Try
            dsDatosNuevos.Tables.Add(dsIdsElementosFirmados.Tables("Nuevos_IdsElementosFirmados").Copy)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Collects signature instances plus, on a best-effort basis, forced-send instances, then
    ''' copies them out as Nuevas_InstanciasFirmas.
    ''' </summary>
    Private Sub ObtenerInstanciasFirmas(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsInstanciasFirma As New DataSet
        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectinstanciasfirmas()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInstanciasFirma, "Nuevas_InstanciasFirmas")
            Try
                dbCmd = MejoraConsultas.m_dbCmdSelectinstanciasfirmasEnvioForzado()
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsInstanciasFirma, "Nuevas_InstanciasFirmas")
            Catch ex As Exception
            End Try
            dsDatosNuevos.Tables.Add(dsInstanciasFirma.Tables("Nuevas_InstanciasFirmas").Copy)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub
    ''' <summary>
    ''' Builds two tables. Nuevas_InstanciasNuevasFirmas receives its own rows plus those of
    ''' Nuevas_InstanciasNuevasFirmasDeArchivosEnviados. The latter is also copied out on its own,
    ''' because ObtenerFicherosAEnviar uses it to find already-sent files that gained signatures.
    ''' </summary>
    Private Sub ObtenerInstanciasNuevasFirmas(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsNuevasInstanciasFirma As New DataSet
        Try
            dbCmd = MejoraConsultas.m_dbCmdSelectInstanciasNuevasfirmas()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsNuevasInstanciasFirma, "Nuevas_InstanciasNuevasFirmas")

            dbCmd = MejoraConsultas.m_dbCmdSelectinstanciasnuevasfirmasDeElementoFirmadoPositivo()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsNuevasInstanciasFirma, "Nuevas_InstanciasNuevasFirmasDeArchivosEnviados")

            ' The append happens before the forced-send query. The combined table thus holds
            ' regular and already-sent rows, plus forced rows when that query succeeds.
            Generic.ServiceComponents.Utilities.AppendRowsToDataTable(dsNuevasInstanciasFirma.Tables("Nuevas_InstanciasNuevasFirmas"), _
            dsNuevasInstanciasFirma.Tables("Nuevas_InstanciasNuevasFirmasDeArchivosEnviados"))

            Try
                dbCmd = MejoraConsultas.m_dbCmdSelectinstanciasnuevasfirmasEnvioForzado()
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsNuevasInstanciasFirma, "Nuevas_InstanciasNuevasFirmas")
            Catch ex As Exception
            End Try
            dsDatosNuevos.Tables.Add(dsNuevasInstanciasFirma.Tables("Nuevas_InstanciasNuevasFirmas").Copy)
            dsDatosNuevos.Tables.Add(dsNuevasInstanciasFirma.Tables("Nuevas_InstanciasNuevasFirmasDeArchivosEnviados").Copy)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Files to send come from two sources: files of the expedientes being sent, and already-sent
    ''' files that gained new signatures. The first source is queried straight into dsDatosNuevos as
    ''' FicherosEnviar and copied aside; the second is appended to the copy. The merged list is then
    ''' hashed into FicherosEnviarConHash.
    ''' </summary>
    Private Sub ObtenerFicherosAEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsFicheros As New DataSet
        Try
            Dim alCodigosExpedientes As ArrayList
            alCodigosExpedientes = Util_EnviarRecibir.ObtenerCodigosExpedientes(dsDatosNuevos)
            dbCmd = Consultas.dbCmdSelectFicherosAEnviar(alCodigosExpedientes)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "FicherosEnviar")
            dsFicheros.Tables.Add(dsDatosNuevos.Tables("FicherosEnviar").Copy)

            ' Reads the table left by ObtenerInstanciasNuevasFirmas, so that step must already
            ' have run on this DataSet.
            dbCmd = Consultas.dbCmdSelectFicherosAEnviarConNuevasFirmas(dsDatosNuevos.Tables("Nuevas_InstanciasNuevasFirmasDeArchivosEnviados"))
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsFicheros, "FicherosEnviarYaEnviadosConNuevasFirmas")
            Generic.ServiceComponents.Utilities.AppendRowsToDataTable(dsFicheros.Tables("FicherosEnviar"), _
            dsFicheros.Tables("FicherosEnviarYaEnviadosConNuevasFirmas"))
            ' Reads each listed file from disk to hash it. A missing file raises
            ' BusinessException, and nothing more is added.
            Dim dtFicherosEnviar As DataTable = dTableObtenerFicherosEnviar(dsFicheros.Tables("FicherosEnviar"))

            dsDatosNuevos.Tables.Add(dtFicherosEnviar)
            ' AcceptChanges marks every row in the DataSet as unchanged, so row states no longer
            ' reflect what was just added.
            dsDatosNuevos.AcceptChanges()
        Catch exBus As Generic.ServiceComponents.BusinessException
            Throw exBus
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Adds Nuevos_IdsTpFases for the expedientes whose codes are already in the DataSet.
    ''' </summary>
    Private Sub ObtenerCarpetasFasesTemporalesAEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsCarpetas As New DataSet
        Try
            Dim alCodigosExpedientes As ArrayList
            alCodigosExpedientes = Util_EnviarRecibir.ObtenerCodigosExpedientes(dsDatosNuevos)
            dbCmd = Consultas.dbCmdSelectTpfasesAEnviar(alCodigosExpedientes)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_IdsTpFases")
        Catch exBus As Generic.ServiceComponents.BusinessException
            Throw exBus
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Adds Nuevos_IdsTpFasesEstructura for the same expediente codes.
    ''' </summary>
    Private Sub ObtenerCarpetasFasesTemporalesEstructuraDocumentalAEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsCarpetas As New DataSet
        Try
            Dim alCodigosExpedientes As ArrayList
            alCodigosExpedientes = Util_EnviarRecibir.ObtenerCodigosExpedientes(dsDatosNuevos)
            dbCmd = Consultas.dbCmdSelectTpfasesEstructuraDocumentalAEnviar(alCodigosExpedientes)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevos_IdsTpFasesEstructura")
        Catch exBus As Generic.ServiceComponents.BusinessException
            Throw exBus
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Adds the consolidated document-structure files for the expedientes being sent, under
    ''' Nuevas_EstructurasDocumentalesConsolidadasFicherosEnviar.
    ''' </summary>
    Private Sub ObtenerEstructurasDocumentalesConsolidadasArchivosFicherosAEnviar(ByVal dsDatosNuevos As DataSet)
        Dim dbCmd As IDbCommand
        Dim dsFicheros As New DataSet
        Try
            Dim alCodigosExpedientes As ArrayList
            alCodigosExpedientes = Util_EnviarRecibir.ObtenerCodigosExpedientes(dsDatosNuevos)
            dbCmd = MejoraConsultas.m_dbCmdSelectEstructurasDocumentalesConsolidadasFicherosAEnviar(alCodigosExpedientes)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosNuevos, "Nuevas_EstructurasDocumentalesConsolidadasFicherosEnviar")

        Catch exBus As Generic.ServiceComponents.BusinessException
            Throw exBus
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()

        End Try
    End Sub

#End Region

#Region "ProcesarModificaciones"

    ''' <summary>
    ''' Adds the modified-data tables in order: change checks for authorised colegiados, then
    ''' contact data of the new entities, then traceability ids. The last step reads the Modif_
    ''' tables added by the first.
    ''' </summary>
    Private Sub ObtenerInformacionModificada(ByRef dsInformacionAEnviar As DataSet)
        Dim dsDatosNuevos As New DataSet

        Try

            ComprobarArqAutorizados(dsInformacionAEnviar)
            Application.DoEvents()

            ' Both passes read Nuevos_DATOS_ENTIDADES_Entidades, left by PrepararEnvio, and write
            ' to the same Modif_ table names.
            CogerDatosEncargantesNuevos(dsInformacionAEnviar)
            CogerDatosProfesionalesNuevos(dsInformacionAEnviar)
            ObtenerIdsModificadosTablasTrazabilidad(dsInformacionAEnviar)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "ProcesarModificaciones - funciones"

    ''' <summary>
    ''' Método que lanza una sentencia que obtiene los datos modificados de las tables de expedientes y documentos. Los datos modificados estaran determinados por los colegiados
    ''' autorizados que llegan del servidor y por la fecha de ultima sincronizacion del último colegiado que recibió informacion
    ''' </summary>
    ''' <param name="dSetDatos"></param>
    ''' <returns></returns>
    ''' <remarks>En la tabla de expedientes y documentos coincide la PK con el id de colegiado. Si se tratase de objetos de expediente con dos o mas niveles de profunidad en los joins
    ''' para obtener el id de colegiado debe hacerse un join en una segunda tabla pues la columna id_Colegiado es único de su tabla.
    ''' </remarks>
    Private Function ComprobarArqAutorizados(ByVal dSetDatos As DataSet) As DateTime
        ' Builds one OR filter with a term for each authorised colegiado, plus one for each row
        ' GetSociedadesDeColegiado returns for it. It then runs the change query for each
        ' configured table, for archivos and for the temporary phase folders. Colegiados 12 and 34
        ' with no sociedades give '( $COLUMNA_PK = 12 )  OR ( $COLUMNA_PK = 34 ) ', which each
        ' table query rewrites for its own join.
        Dim sbWhereExpedMod As New StringBuilder
        Dim arqColegiados As New Arquitecto
        Dim dtSociedadesColegiado As DataTable
        Dim dtmFechaUltimaSincro As DateTime
        Dim i, iIdColegiado As Integer

        Try
            ' Left at Nothing, which is DateTime.MinValue. AniadirFiltroWhere then adds no date
            ' condition, and rows linked to the colegiados are selected regardless of their
            ' modification date.
            dtmFechaUltimaSincro = Nothing

            ' With no Autorizados rows the filter stays empty, and the empty string is what the
            ' table queries receive.
            For Each rw As DataRow In dSetDatos.Tables("Autorizados").Rows
                ' OR goes before every term except the first; whether a term is first is judged by
                ' whether anything has been appended yet.
                If Not sbWhereExpedMod.Length = 0 Then sbWhereExpedMod.Append(" OR ")
                iIdColegiado = CInt(rw.Item("Id_Colegiado"))

                AniadirFiltroWhere(sbWhereExpedMod, iIdColegiado, TABLA_PEDIDA, dtmFechaUltimaSincro)

                'Comprobar si el Colegiado es autorizado de una Sociedad, si lo es cargamos los proyectos de dicha Sociedad para el colegiado
                'en cuestión
                dtSociedadesColegiado = arqColegiados.GetSociedadesDeColegiado(iIdColegiado)
                If dtSociedadesColegiado.Rows.Count > 0 Then
                    For Each dRow As DataRow In dtSociedadesColegiado.Rows
                        If Not sbWhereExpedMod.Length = 0 Then sbWhereExpedMod.Append(" OR ")
                        ' iIdColegiado is reused for the sociedad row's id. The outer row's id has
                        ' already been appended, so nothing is lost.
                        iIdColegiado = CInt(dRow.Item("arq_colegiados.Id_Colegiado"))
                        AniadirFiltroWhere(sbWhereExpedMod, iIdColegiado, TABLA_PEDIDA, dtmFechaUltimaSincro)

                    Next

                End If

            Next


            ' The same filter string goes to each table. Each call substitutes the placeholders on
            ' its own copy, so the shared text stays unchanged.
            For i = 0 To m_oTablasArqAutorizadosDocumentosExpediente.Length - 1
                ComprobarUnaTablaExpedienteDocumento(m_oTablasArqAutorizadosDocumentosExpediente(i), sbWhereExpedMod.ToString, dSetDatos, True)

            Next


            For i = 0 To m_oTablasArqAutorizadosExpediente.Length - 1
                ComprobarUnaTablaExpedienteDocumento(m_oTablasArqAutorizadosExpediente(i), sbWhereExpedMod.ToString, dSetDatos, False)

            Next

            ComprobarTablaArchivos(sbWhereExpedMod.ToString, dSetDatos)
            ComprobarTablaCarpetasFasesTemporales(sbWhereExpedMod.ToString, dSetDatos)
            ComprobarTablaCarpetasFasesTemporalesEstructuraDocumental(sbWhereExpedMod.ToString, dSetDatos)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try

    End Function
    ''' <summary>
    ''' Appends one parenthesised term. The date condition is added only when dtFecha differs from
    ''' the default DateTime. It compares sTableName.Ultima_Modificacion_Fecha against DBCentral's
    ''' date literal, and callers pass TABLA_PEDIDA so the real table name is filled in later by
    ''' Replace.
    ''' </summary>
    Private Sub AniadirFiltroWhere(ByVal sWhere As StringBuilder, ByVal iId As Integer, ByVal sTableName As String, ByVal dtFecha As DateTime)
        Try

            sWhere.Append("( " & PrepararInformacion.COLUMNA_PK & " = " & CStr(iId))

            If Not DateTime.Equals(dtFecha, Nothing) Then

                sWhere.Append(" AND " & sTableName & ".Ultima_Modificacion_Fecha > " & Database("DBCentral").QueryLiteral.FromDateTime(dtFecha))

            End If


            sWhere.Append(" ) ")

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Turns the shared filter into one table's change query and stores the result as Modif_ plus
    ''' the table name. The placeholders become Dc.Id_Colegiado and the table name. The table name
    ''' then selects a dedicated query builder, or else the document or expediente builder according
    ''' to bTablasDocumentos.
    ''' </summary>
    Private Sub ComprobarUnaTablaExpedienteDocumento(ByVal oTabla As TablaSincronizar, ByVal sWhere As String, ByVal dSetDatosGestion As DataSet, ByVal bTablasDocumentos As Boolean)
        Dim dbCmd As IDbCommand
        Dim iIndice As Integer
        Dim dcPks() As DataColumn
        Dim sWhereAux As String
        Dim row As DataRow
        Dim aryDRows() As DataRow
        Try
            sWhereAux = sWhere.Replace(COLUMNA_PK, "Dc.Id_Colegiado")
            sWhereAux = sWhereAux.Replace(TABLA_PEDIDA, oTabla.TableName)

            ' Comparisons use ToLower, so the case used in the constructor does not affect
            ' dispatch.
            If oTabla.TableName.ToLower = "datos_objetos_domicilios" Then
                dbCmd = MejoraConsultas.m_dbCmdSelectDomiciliosPorExpedientes(oTabla.TableName, "Id_Objeto_Con_Domicilio", sWhereAux)

            ElseIf oTabla.TableName.ToLower = "datos_domicilios_georeferencias" Then
                dbCmd = MejoraConsultas.m_dbCmdSelectDatosDomiciliosGeoreferenciasPorExpedientes(oTabla.TableName, "Id_Objeto_Con_Domicilio", sWhereAux)

            ElseIf oTabla.TableName.ToLower = "datos_domicilios" Then
                dbCmd = MejoraConsultas.m_dbCmdSelectDatosDomiciliosPorExpedientes(oTabla.TableName, "Id_Objeto_Con_Domicilio", sWhereAux)


            ElseIf oTabla.TableName.ToLower = "expedientes" Then
                dbCmd = MejoraConsultas.m_dbCmdSelectExpedientesConDocumentosColegiados(sWhereAux)

            ElseIf oTabla.TableName.ToLower = "incidencias_documentos" Then
                dbCmd = MejoraConsultas.m_dbCmdSelectIncidenciasDocumentos(sWhereAux)

            ElseIf oTabla.TableName.ToLower = "carpetas" Then
                dbCmd = MejoraConsultas.m_dbCmdSelectDatosExpedientes(oTabla.TableName, sWhereAux)


            ElseIf oTabla.TableName.ToLower = "conceptos_economicos" OrElse oTabla.TableName.ToLower = "conceptos_economicos_visado" Then
                dbCmd = MejoraConsultas.m_dbCmdSelectDocumentosConceptosEconomicos(oTabla.TableName, sWhereAux)

            ElseIf oTabla.TableName.ToLower = "minutas" Then
                dbCmd = MejoraConsultas.m_dbCmdSelectDocumentosMinutas(oTabla.TableName, sWhereAux)

            ElseIf oTabla.TableName.ToLower = "documentos_colegiados_sociedades" Then
                ' This builder receives the original filter with the colegiado placeholder set to
                ' this table's Id_Colegiado_Sociedad. Matching is on the sociedad rather than
                ' through Dc, and TABLA_PEDIDA is not replaced here.
                dbCmd = MejoraConsultas.m_dbCmdSelectDocumentosColegiadosSociedades(sWhere.Replace(COLUMNA_PK, oTabla.TableName.ToLower & ".Id_Colegiado_Sociedad"))


            ElseIf oTabla.TableName.ToLower = "estructura_documental" Then
                dbCmd = MejoraConsultas.m_dbCmdSelectDocumentosEstructuraDocumental(oTabla.TableName, sWhereAux)

            ElseIf oTabla.TableName.ToLower = "estructura_documental_observaciones" Then
                dbCmd = MejoraConsultas.m_dbCmdSelectDocumentosEstructuraDocumentalObservaciones(oTabla.TableName, sWhereAux)
            ElseIf oTabla.TableName.ToLower = "estructura_documental_observaciones_motivos" Then
                ' Motives reuse the observation query builder, passing their own table name.
                dbCmd = MejoraConsultas.m_dbCmdSelectDocumentosEstructuraDocumentalObservaciones(oTabla.TableName, sWhereAux)

            ElseIf bTablasDocumentos Then
                dbCmd = MejoraConsultas.m_dbCmdSelectDocumentosExpedientes(oTabla.TableName, sWhereAux)

            Else

                dbCmd = MejoraConsultas.m_dbCmdSelectDatosExpedientes(oTabla.TableName, sWhereAux)

            End If

            ' If a builder returns Nothing, no Modif_ table is added and no key is set for this
            ' table.
            If Not dbCmd Is Nothing Then
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatosGestion, "Modif_" & oTabla.TableName)
                If oTabla.TableName.ToLower = "estructura_documental_observaciones" Then
                    ' Rows may repeat the same estructura, expediente, documento and observación.
                    ' When a row's four values match more than one live row, the first match is
                    ' deleted. Select skips rows already marked deleted, so two identical rows end
                    ' with one left.
                    For Each row In dSetDatosGestion.Tables("Modif_" & oTabla.TableName).Rows

                        aryDRows = dSetDatosGestion.Tables("Modif_" & oTabla.TableName).Select("id_estructura=" & _
                            row.Item("id_estructura") & " And id_expediente= " & row.Item("id_Expediente") & " And " & _
                            "id_documento=" & row.Item("id_documento") & " And id_observacion= " & row.Item("id_observacion"))

                        If aryDRows.GetLength(0) > 1 Then
                            aryDRows(0).Delete()

                        End If

                    Next

                    ' AcceptChanges physically removes the rows marked deleted. That must happen
                    ' before the primary key is set below, because setting a key over duplicate
                    ' values throws.
                    dSetDatosGestion.Tables("Modif_" & oTabla.TableName).Columns.Remove("id_colegiado")
                    dSetDatosGestion.Tables("Modif_" & oTabla.TableName).AcceptChanges()

                End If

                If oTabla.TableName.ToLower = "estructura_documental_observaciones_motivos" Then
                    For Each row In dSetDatosGestion.Tables("Modif_" & oTabla.TableName).Rows

                        ' Same de-duplication, with id_motivo as a fifth matching column.
                        aryDRows = dSetDatosGestion.Tables("Modif_" & oTabla.TableName).Select("id_estructura=" & _
                            row.Item("id_estructura") & " And id_expediente= " & row.Item("id_Expediente") & " And " & _
                            "id_documento=" & row.Item("id_documento") & " And id_observacion= " & row.Item("id_observacion") & _
                             "And id_motivo=" & row.Item("id_motivo"))

                        If aryDRows.GetLength(0) > 1 Then
                            aryDRows(0).Delete()

                        End If

                    Next

                    dSetDatosGestion.Tables("Modif_" & oTabla.TableName).Columns.Remove("id_colegiado")
                    dSetDatosGestion.Tables("Modif_" & oTabla.TableName).AcceptChanges()

                End If

                ' Builds the key from the column names configured for this table. A result holding
                ' duplicate key values makes the assignment throw, and the run stops with a logged
                ' error.
                ReDim dcPks(oTabla.ColumnPK.Length - 1)
                For iIndice = 0 To oTabla.ColumnPK.Length - 1
                    dcPks(iIndice) = dSetDatosGestion.Tables("Modif_" & oTabla.TableName).Columns(oTabla.ColumnPK(iIndice))
                Next

                dSetDatosGestion.Tables("Modif_" & oTabla.TableName).PrimaryKey = dcPks

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Stand-alone check. It builds the same authorised-colegiado filter from a newly queried
    ''' Autorizados table and returns a new DataSet holding only Modif_Documentos. It does not touch
    ''' the DataSet of a running preparation.
    ''' </summary>
    Public Function ComprobarDocumentosIncluidosEnEnvio() As DataSet
        Dim dbCmd As IDbCommand
        Dim dsDocumentosIncluidos As DataSet
        Dim dsInformacionRecibida As DataSet
        Dim dtmFechaUltimaSincro As DateTime
        Dim arqColegiados As New Arquitecto
        Dim dtSociedadesColegiado As DataTable
        Dim iIdColegiado As Integer
        Dim sbWhereExpedMod As New StringBuilder
        Dim sWhere As String

        Try
            arqColegiados = New Arquitecto
            dsDocumentosIncluidos = New DataSet
            dsInformacionRecibida = New DataSet
            sbWhereExpedMod = New StringBuilder
            GetColegiadosAutorizados(dsInformacionRecibida)

            dtmFechaUltimaSincro = Nothing

            For Each rw As DataRow In dsInformacionRecibida.Tables("Autorizados").Rows
                If Not sbWhereExpedMod.Length = 0 Then sbWhereExpedMod.Append(" OR ")
                iIdColegiado = CInt(rw.Item("Id_Colegiado"))

                AniadirFiltroWhere(sbWhereExpedMod, iIdColegiado, TABLA_PEDIDA, dtmFechaUltimaSincro)

                dtSociedadesColegiado = arqColegiados.GetSociedadesDeColegiado(iIdColegiado)
                If dtSociedadesColegiado.Rows.Count > 0 Then
                    For Each dRow As DataRow In dtSociedadesColegiado.Rows
                        If Not sbWhereExpedMod.Length = 0 Then sbWhereExpedMod.Append(" OR ")
                        iIdColegiado = CInt(dRow.Item("arq_colegiados.Id_Colegiado"))
                        AniadirFiltroWhere(sbWhereExpedMod, iIdColegiado, TABLA_PEDIDA, dtmFechaUltimaSincro)

                    Next

                End If

            Next

            ' Placeholders are resolved for the Documentos table, joined through Dc.Id_Colegiado
            ' like the generic table queries.
            sWhere = sbWhereExpedMod.ToString.Replace(COLUMNA_PK, "Dc.Id_Colegiado")
            sWhere = sWhere.Replace(TABLA_PEDIDA, "Documentos")
            dbCmd = MejoraConsultas.m_dbCmdSelectDocumentosIncluidosEnEnvio("Documentos", sWhere)

            If Not dbCmd Is Nothing Then
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsDocumentosIncluidos, "Modif_Documentos")

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try
        Return dsDocumentosIncluidos
    End Function

    ''' <summary>
    ''' Adds Modif_Archivos keyed on Id_Archivo, with the table placeholder set to Archivos.
    ''' </summary>
    Private Sub ComprobarTablaArchivos(ByVal sWhere As String, ByVal dSetDatosGestion As DataSet)
        Dim dbCmd As IDbCommand
        Try
            Dim sWhereAux


            Try
                sWhereAux = sWhere.Replace(COLUMNA_PK, "Dc.Id_Colegiado")
                sWhereAux = sWhereAux.Replace(TABLA_PEDIDA, "Archivos")
                dbCmd = MejoraConsultas.m_dbCmdSelectArchivosDocumentoFechaModificacion(sWhereAux)
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatosGestion, "Modif_Archivos")

                dSetDatosGestion.Tables("Modif_Archivos").PrimaryKey = _
                {dSetDatosGestion.Tables("Modif_Archivos").Columns("Id_Archivo")}

            Catch exLog As Log.LogSavedException
                Throw exLog
            Catch ex As Exception
                Server.SaveErrorInLogFile(ex, ex.Message)
                Throw New Log.LogSavedException
            End Try

        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' The key is Id_Fase plus Id_Estructura_padre, so a phase may appear under several parent
    ''' structures but only once under each.
    ''' </summary>
    Private Sub ComprobarTablaCarpetasFasesTemporalesEstructuraDocumental(ByVal sWhere As String, ByVal dSetDatosGestion As DataSet)
        Dim dbCmd As IDbCommand
        Try
            Dim sWhereAux


            Try
                sWhereAux = sWhere.Replace(COLUMNA_PK, "Dc.Id_Colegiado")
                sWhereAux = sWhereAux.Replace(TABLA_PEDIDA, "Modif_Tp_Fases_Estructura_Documental")
                dbCmd = MejoraConsultas.m_dbCmdSelectCarpetasFasesTemporalesEstructuraDocumentalDocumentoFechaModificacion(sWhereAux)
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatosGestion, "Modif_Tp_Fases_Estructura_Documental")

                dSetDatosGestion.Tables("Modif_Tp_Fases_Estructura_Documental").PrimaryKey = _
                    {dSetDatosGestion.Tables("Modif_Tp_Fases_Estructura_Documental").Columns("Id_Fase"), dSetDatosGestion.Tables("Modif_Tp_Fases_Estructura_Documental").Columns("Id_Estructura_padre")}
            Catch exLog As Log.LogSavedException
                Throw exLog
            Catch ex As Exception
                Server.SaveErrorInLogFile(ex, ex.Message)
                Throw New Log.LogSavedException
            End Try

        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Keyed on Id_Fase alone, so a phase returned twice makes the key assignment throw.
    ''' </summary>
    Private Sub ComprobarTablaCarpetasFasesTemporales(ByVal sWhere As String, ByVal dSetDatosGestion As DataSet)
        Dim dbCmd As IDbCommand
        Try
            Dim sWhereAux


            Try
                sWhereAux = sWhere.Replace(COLUMNA_PK, "Dc.Id_Colegiado")
                sWhereAux = sWhereAux.Replace(TABLA_PEDIDA, "Modif_Tp_Fases")
                dbCmd = MejoraConsultas.m_dbCmdSelectCarpetasFasesTemporalesDocumentoFechaModificacion(sWhereAux)
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatosGestion, "Modif_Tp_Fases")

                dSetDatosGestion.Tables("Modif_Tp_Fases").PrimaryKey = _
                {dSetDatosGestion.Tables("Modif_Tp_Fases").Columns("Id_Fase")}

            Catch exLog As Log.LogSavedException
                Throw exLog
            Catch ex As Exception
                Server.SaveErrorInLogFile(ex, ex.Message)
                Throw New Log.LogSavedException
            End Try

        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern for document states, keyed on state, workflow object and Fecha_Inicial
    ''' together.
    ''' </summary>
    Private Sub ComprobarTablaEstadosDocumentos(ByVal sWhere As String, ByVal dSetDatosGestion As DataSet)
        Dim dbCmd As IDbCommand
        Try
            Dim sWhereAux


            Try
                sWhereAux = sWhere.Replace(COLUMNA_PK, "Dc.Id_Colegiado")
                sWhereAux = sWhereAux.Replace(TABLA_PEDIDA, "Estados_Documentos")
                dbCmd = MejoraConsultas.m_dbCmdSelectEstadoDocumentoFechaModificacionCS(sWhereAux)
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatosGestion, "Modif_Estados_Documentos")

                dSetDatosGestion.Tables("Modif_Estados_Documentos").PrimaryKey = _
                    {dSetDatosGestion.Tables("Modif_Estados_Documentos").Columns("Id_Estado_Documento"), dSetDatosGestion.Tables("Modif_Estados_Documentos").Columns("Id_Objeto_Unico_WorkFlow"), dSetDatosGestion.Tables("Modif_Estados_Documentos").Columns("Fecha_Inicial")}
            Catch exLog As Log.LogSavedException
                Throw exLog
            Catch ex As Exception
                Server.SaveErrorInLogFile(ex, ex.Message)
                Throw New Log.LogSavedException
            End Try

        Finally
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a comma-separated list of the new entities' ids, such as '5,9' for entities 5 and 9,
    ''' or an empty string when there are none. For mails, phones and domiciles it queries the
    ''' detail table, then the link table alone with empty detail arguments. Finally it adds the
    ''' existing encargantes.
    ''' </summary>
    Private Sub CogerDatosEncargantesNuevos(ByVal dSetDatos As DataSet)
        Dim dbCmd As IDbCommand
        Dim sbIdsEntidades As New StringBuilder
        Try
            For Each rwEntidad As DataRow In dSetDatos.Tables("Nuevos_DATOS_ENTIDADES_Entidades").Rows
                If sbIdsEntidades.Length > 0 Then sbIdsEntidades.Append(",")
                sbIdsEntidades.Append(rwEntidad.Item("id_entidad"))
            Next

            'DATOS_ENTIDADES
            dbCmd = MejoraConsultas.m_dbCmdSelectDatosEncargantesNuevos("DATOS_ENTIDADES_MAIL", "DATOS_ENTIDADES_ENTIDADES_MAIL", "ID_MAIL", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_ENTIDADES_MAIL")
            dbCmd = MejoraConsultas.m_dbCmdSelectDatosEncargantesNuevos("", "DATOS_ENTIDADES_ENTIDADES_MAIL", "", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_ENTIDADES_ENTIDADES_MAIL")

            dbCmd = MejoraConsultas.m_dbCmdSelectDatosEncargantesNuevos("DATOS_ENTIDADES_TELEFONOS", "DATOS_ENTIDADES_ENTIDADES_TELEFONOS", "ID_TELEFONO", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_ENTIDADES_TELEFONOS")
            dbCmd = MejoraConsultas.m_dbCmdSelectDatosEncargantesNuevos("", "DATOS_ENTIDADES_ENTIDADES_TELEFONOS", "", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_ENTIDADES_ENTIDADES_TELEFONOS")

            dbCmd = MejoraConsultas.m_dbCmdSelectDatosEncargantesNuevos("DATOS_DOMICILIOS", "DATOS_OBJETOS_DOMICILIOS", "ID_DOMICILIO", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_DOMICILIOS")
            dbCmd = MejoraConsultas.m_dbCmdSelectDatosEncargantesNuevos("", "DATOS_OBJETOS_DOMICILIOS", "", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_OBJETOS_DOMICILIOS")


            dbCmd = MejoraConsultas.m_dbCmdSelectEncargantesExistentes()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_ENCARGANTES")

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same as CogerDatosEncargantesNuevos but through the profesional query builders. It writes to
    ''' the same Modif_ table names and ends with the existing profesionales.
    ''' </summary>
    Private Sub CogerDatosProfesionalesNuevos(ByVal dSetDatos As DataSet)
        Dim dbCmd As IDbCommand
        Dim sbIdsEntidades As New StringBuilder
        Try
            For Each rwEntidad As DataRow In dSetDatos.Tables("Nuevos_DATOS_ENTIDADES_Entidades").Rows
                If sbIdsEntidades.Length > 0 Then sbIdsEntidades.Append(",")
                sbIdsEntidades.Append(rwEntidad.Item("id_entidad"))
            Next

            'DATOS_ENTIDADES
            dbCmd = MejoraConsultas.m_dbCmdSelectDatosProfesionalesNuevos("DATOS_ENTIDADES_MAIL", "DATOS_ENTIDADES_ENTIDADES_MAIL", "ID_MAIL", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_ENTIDADES_MAIL")
            dbCmd = MejoraConsultas.m_dbCmdSelectDatosProfesionalesNuevos("", "DATOS_ENTIDADES_ENTIDADES_MAIL", "", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_ENTIDADES_ENTIDADES_MAIL")

            dbCmd = MejoraConsultas.m_dbCmdSelectDatosProfesionalesNuevos("DATOS_ENTIDADES_TELEFONOS", "DATOS_ENTIDADES_ENTIDADES_TELEFONOS", "ID_TELEFONO", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_ENTIDADES_TELEFONOS")
            dbCmd = MejoraConsultas.m_dbCmdSelectDatosProfesionalesNuevos("", "DATOS_ENTIDADES_ENTIDADES_TELEFONOS", "", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_ENTIDADES_ENTIDADES_TELEFONOS")

            dbCmd = MejoraConsultas.m_dbCmdSelectDatosProfesionalesNuevos("DATOS_DOMICILIOS", "DATOS_OBJETOS_DOMICILIOS", "ID_DOMICILIO", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_DOMICILIOS")
            dbCmd = MejoraConsultas.m_dbCmdSelectDatosProfesionalesNuevos("", "DATOS_OBJETOS_DOMICILIOS", "", sbIdsEntidades.ToString)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_DATOS_OBJETOS_DOMICILIOS")

            dbCmd = MejoraConsultas.m_dbCmdSelectProfesionalesExistentes()
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "Modif_PROFESIONALES")

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds FicherosEnviarConHash with one row per file: its id, the relative path in both
    ''' ruta_local and PATH, SUBIR set, and the hash of the file under the document-structure base
    ''' folder. The columns are created without a type, so they hold strings and SUBIR stores True
    ''' as text. firma is not filled and stays DBNull.
    ''' </summary>
    Private Function dTableObtenerFicherosEnviar(ByVal dTableFicheros As DataTable) As DataTable
        Dim dtFicherosEnviar As DataTable
        Dim row As DataRow
        Dim sRutaAAbrir As String
        Dim drFicheroClon As DataRow
        Dim arryAux As ArrayList

        Dim estDoc As EstructuraDocumental = New EstructuraDocumental
        Try
            dtFicherosEnviar = New DataTable("FicherosEnviarConHash")
            arryAux = New ArrayList

            dtFicherosEnviar.Columns.Add(New DataColumn("id_archivo"))
            dtFicherosEnviar.Columns.Add(New DataColumn("firma"))
            dtFicherosEnviar.Columns.Add(New DataColumn("ruta_local"))
            dtFicherosEnviar.Columns.Add(New DataColumn("PATH"))
            dtFicherosEnviar.Columns.Add(New DataColumn("HASH"))
            dtFicherosEnviar.Columns.Add(New DataColumn("SUBIR"))

            For Each row In dTableFicheros.Rows
                drFicheroClon = dtFicherosEnviar.NewRow
                drFicheroClon.Item("ruta_local") = CStr(row.Item("ruta"))
                drFicheroClon.Item("id_archivo") = CStr(row.Item("id_archivo"))
                drFicheroClon.Item("PATH") = CStr(row.Item("ruta"))
                drFicheroClon.Item("SUBIR") = True
                ' The relative path is joined to the base folder with a backslash.
                sRutaAAbrir = estDoc.DameRutaBaseEstructuraDocumental & "\" & (CStr(row.Item("ruta")))
                If IO.File.Exists(sRutaAAbrir) Then
                    drFicheroClon.Item("HASH") = Generic.ServiceComponents.IOUtils.sHashFromFile(sRutaAAbrir)
                    dtFicherosEnviar.Rows.Add(drFicheroClon)
                Else
                    ' A missing file stops the whole send. The BusinessException passes each
                    ' handler unchanged up to the caller, with the full path in its message.
                    Throw New BusinessException(sRutaAAbrir & ". " & Generic.Resources.ResourcesPool.GetString(RESOURCE_ARCHIVOS_CORRUPTOS))
                End If

            Next
            Return dtFicherosEnviar

        Catch exBus As Generic.ServiceComponents.BusinessException
            Throw exBus
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
    End Function

#End Region

#Region "Temporal"
    'Temporal
    Public Function SincronizaTablaCertificados() As Boolean
        ' Parameterless overload that runs the certificate exchange alone on a fresh DataSet,
        ' after preparing the two tables the exchange needs. Unlike the main run, it does not
        ' first check for new users.
        Dim dataSetTemporal As New DataSet
        Try
            bCheckNumerosColegiadosEnCliente(dataSetTemporal)
            GetMaximaFechaModificacionCertificados(dataSetTemporal)
            Return SincronizaTablaCertificados(dataSetTemporal)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Server.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        End Try
    End Function
#End Region

End Class
