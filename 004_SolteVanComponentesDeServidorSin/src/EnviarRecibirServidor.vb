Imports System.IO
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Server

''' <summary>
''' The college server's synchronisation class. TorneRa names it (GetType(EnviarRecibirServidor).Name) in its calls to
''' the college's web service, Ejecutar(Clase, Metodo, Parametros), with the method to run here on DBCentral: the
''' checks of the start and of each synchronisation (time, member, certificates), the package of relational data that
''' the client sends (RemoteFileServer.Write) written on the server with its new ids, and the package that goes back
''' (RemoteFileServer.Read): the ids given, the server's changes for the client's members and their certificates.
''' </summary>
Public Class EnviarRecibirServidor
    Inherits MarshalByRefObject

    ''' <summary>How far the client's clock may be from the server's (ComparaFechaYHora), in minutes.</summary>
    Private Const MINUTOS_DIFERENCIA_FECHA_HORA As Integer = 5
    ''' <summary>The package that the client sends (EnviarInformacion zips it under this name).</summary>
    Private Const PAQUETE_CLIENTE As String = "DatosRelacionales.zip"
    Private Const TABLA_ARCHIVOS_DESCARGAR As String = "SERVIDOR_NOACTUALIZABLE_Archivos_Descargar"
    Private Const PREFIJO_SERVIDOR As String = "SERVIDOR_"

    ''' <summary>
    ''' The ids that a client gives its new rows (negative ones) and the server replaces: the client's table of new
    ''' rows, its key, the server's table, the name of the table of pairs (Id_Antiguo, Id_Nuevo) that goes back and
    ''' the columns of any table that hold that id.
    ''' </summary>
    Private Shared ReadOnly m_aoIdsNuevos(,) As String = { _
        {"Nuevos_Expedientes", "Id_Expediente", "Expedientes", "Expedientes", "Id_Expediente,Id_Objeto_Con_Domicilio"}, _
        {"Nuevos_DATOS_ENTIDADES_Entidades", "Id_Entidad", "DATOS_ENTIDADES_Entidades", "DATOS_ENTIDADES_Entidades", "Id_Entidad,Id_Encargante,Id_Representante,Id_Profesional,Id_Entidad_Destino,Id_Objeto_Con_Domicilio"}, _
        {"Nuevos_DATOS_Domicilios", "Id_Domicilio", "DATOS_Domicilios", "DATOS_Domicilios", "Id_Domicilio"}, _
        {"Nuevos_DATOS_Entidades_Telefonos", "Id_Telefono", "DATOS_ENTIDADES_Telefonos", "DATOS_ENTIDADES_Telefonos", "Id_Telefono"}, _
        {"Nuevos_DATOS_Entidades_Mail", "Id_Mail", "DATOS_ENTIDADES_Mail", "DATOS_ENTIDADES_Mail", "Id_Mail"}, _
        {"Nuevas_Expedientes_Superficies", "Id_Superficie", "Expedientes_Superficies", "Expedientes_Superficies", ""}, _
        {"Nuevos_Documentos_Superficies_Baremar", "Id_Superficie", "Documentos_Superficies_Baremar", "Documentos_Superficies_Baremar", ""}, _
        {"Nuevos_Conceptos_Economicos", "Id_Concepto", "Conceptos_Economicos", "Conceptos_Economicos", "Id_Concepto"}, _
        {"Nuevas_Minutas", "Id_Minuta", "Minutas", "Minutas", "Id_Minuta"}, _
        {"Nuevos_IdsEstructuraDocumental", "Id_Estructura", "Estructura_Documental", "IdsEstructuraDocumental", "Id_Estructura,Id_Estructura_Padre"}, _
        {"Nuevos_IdsElementosFirmados", "Id_Elemento_Firmado", "Elementos_Firmados", "IdsElementosFirmados", "Id_Elemento_Firmado"}, _
        {"Nuevos_IdsEstructuraDocumentalObservaciones", "Id_Observacion", "Estructura_Documental_Observaciones", "IdsEstructuraDocumentalObservaciones", "Id_Observacion"}, _
        {"Nuevos_Documentos_Superficies_Supervision_Tecnica", "Id_Superficie", "Documentos_Superficies_Supervision_Tecnica", "Documentos_Superficies_Supervision_Tecnica", ""}, _
        {"Nuevos_IdsTpAccionesEstructuraDocumental", "Id_Accion", "Tp_Acciones_Estructura_Documental", "IdsTpAccionesEstructuraDocumental", "Id_Accion"}, _
        {"Nuevos_IdsTpFases", "Id_Fase", "Tp_Fases", "IdsTpFases", "Id_Fase"}, _
        {"Nuevos_IdsAvisos", "Id_Objeto_Unico_Avisable", "", "IdsAvisos", "Id_Objeto_Unico_Avisable"}, _
        {"Nuevos_IdsWorkflow", "Id_Objeto_Unico_Workflow", "", "IdsWorkflow", "Id_Objeto_Unico_Workflow"}, _
        {"FicherosEnviar", "Id_Archivo", "Archivos", "IdsArchivos", "Id_Archivo"}}
    ''' <summary>
    ''' The ids that come from the server's sequences: those that no table holds (objects of notices and of workflow) and
    ''' those of case files and entities, which share one counter (Id_Objeto_Con_Domicilio holds either).
    ''' </summary>
    Private Shared ReadOnly m_oSecuencias As New Dictionary(Of String, Integer) From { _
        {"Expedientes", SolteVan.ComponentesDeServidor.Constantes.Secuencias.EntidadesExpedientes}, _
        {"DATOS_ENTIDADES_Entidades", SolteVan.ComponentesDeServidor.Constantes.Secuencias.EntidadesExpedientes}, _
        {"IdsAvisos", SolteVan.ComponentesDeServidor.Constantes.Secuencias.ObjetoAvisable}, _
        {"IdsWorkflow", SolteVan.ComponentesDeServidor.Constantes.Secuencias.ObjetoWorkflow}}
    ''' <summary>The tables of pairs that the client always reads (those of the objects of workflow and notices are the server's own).</summary>
    Private Shared ReadOnly m_asTablasIds() As String = {"CodsExpedientes"}
    ''' <summary>The server's tables that the client names otherwise: its signed elements (their ids only) and their signatures.</summary>
    Private Shared ReadOnly m_oTablasCliente As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From { _
        {"IdsElementosFirmados", "Elementos_Firmados"}, {"InstanciasFirmas", "Instancias_Firmas"}, {"InstanciasNuevasFirmas", "Instancias_Nuevas_Firmas"}}

#Region " Comprobaciones "

    ''' <summary>
    ''' The server's time as ticks and how far the client's may be: "F&lt;ticks&gt;=days=hours=minutes=seconds/".
    ''' </summary>
    Public Function ComparaFechaYHora(ByVal iIdEntidad As Integer) As String
        Return "F" & Now.Ticks.ToString() & "=0=0=" & MINUTOS_DIFERENCIA_FECHA_HORA & "=0/"
    End Function

    ''' <summary>The member's NIF (table "Nif", column Nif); no row when the college does not know the number.</summary>
    Public Function CompruebaEsColegiadodeTORTAFEN(ByVal iIdColegiado As Integer) As String
        Dim dSet As New DataSet("Colegiado")
        Consultar(dSet, "Nif", "SELECT e.NIF AS Nif FROM ARQ_Colegiados a INNER JOIN DATOS_ENTIDADES_Entidades e ON e.Id_Entidad = a.Id_Entidad WHERE a.Id_Colegiado = {0}", iIdColegiado)
        Return XmlUtils.GetXmlDataAndSchemaFromDataset(dSet)
    End Function

    ''' <summary>
    ''' Whether the installation may synchronise: "&lt;OK/&gt;" when the college knows the owner (iIdColegiado) and every
    ''' authorised member the client names (ArqAutorizados), and each certificate serial number the client holds for a
    ''' member (CheckNumerosColegiado) is one of that member's certificates on the server; "&lt;FALSE/&gt;" otherwise.
    ''' </summary>
    Public Function CheckNumerosColegiado(ByVal iIdColegiado As Integer, ByVal sXmlCliente As String) As String
        Dim dSetCliente As DataSet = XmlUtils.GetDataSetFromXmlString(sXmlCliente)
        Dim aoColegiados As New List(Of Integer) From {iIdColegiado}
        If dSetCliente.Tables("ArqAutorizados") IsNot Nothing Then
            For Each dRow As DataRow In dSetCliente.Tables("ArqAutorizados").Rows
                If Not IsDBNull(dRow("id_colegiado")) Then aoColegiados.Add(CInt(dRow("id_colegiado")))
            Next
        End If
        For Each iColegiado As Integer In aoColegiados.Distinct()
            Dim dSet As New DataSet
            Consultar(dSet, "Colegiado", "SELECT Id_Colegiado FROM ARQ_Colegiados WHERE Id_Colegiado = {0}", iColegiado)
            If dSet.Tables("Colegiado").Rows.Count = 0 Then Return MejoraEnviarRecibirServidor.XML_FALSE
        Next
        If dSetCliente.Tables("CheckNumerosColegiado") IsNot Nothing Then
            For Each dRow As DataRow In dSetCliente.Tables("CheckNumerosColegiado").Rows
                If IsDBNull(dRow("NUMERO_SERIE")) OrElse IsDBNull(dRow("ID_COLEGIADO")) Then Continue For
                Dim dSet As New DataSet
                Consultar(dSet, "Certificado", "SELECT c.Id_Certificado FROM Certificados c INNER JOIN ARQ_Colegiados a ON a.Id_Entidad = c.Id_Entidad " & _
                          "WHERE a.Id_Colegiado = {0} AND c.Numero_Serie = {1}", CInt(dRow("ID_COLEGIADO")), CStr(dRow("NUMERO_SERIE")))
                If dSet.Tables("Certificado").Rows.Count = 0 Then Return MejoraEnviarRecibirServidor.XML_FALSE
            Next
        End If
        Return MejoraEnviarRecibirServidor.XML_OK
    End Function

    ''' <summary>A client's notice (of a synchronisation, an update, an error) is kept in the synchronisation log.</summary>
    Public Function NotificaSincronizacion(ByVal iIdEntidad As Integer, ByVal sLog1 As String, ByVal sLog2 As String, ByVal sLog3 As String, ByVal sLog4 As String) As String
        LogSincronizacion.InsertarLog(iIdEntidad, "Entidad " & iIdEntidad, "", "NotificaSincronizacion", String.Join(" ", New String() {sLog1, sLog2, sLog3, sLog4}.Where(Function(s) Not String.IsNullOrEmpty(s))))
        Return MejoraEnviarRecibirServidor.XML_OK
    End Function

#End Region

#Region " Certificados "

    ''' <summary>
    ''' The certificates modified after the client's latest (MaxFechaModifCertificados) of the members it authorises
    ''' (Autorizados), as XML with schema (tables CertificadosColegiados and Certificados).
    ''' </summary>
    Public Function SincronizaTablaCertificados(ByVal iIdEntidad As Integer, ByVal sUsuario As String, ByVal sXmlCliente As String) As String
        Dim dSetCliente As DataSet = XmlUtils.GetDataSetFromXmlString(sXmlCliente)
        Dim oFecha As Object = DBNull.Value
        If dSetCliente.Tables("MaxFechaModifCertificados") IsNot Nothing AndAlso dSetCliente.Tables("MaxFechaModifCertificados").Rows.Count > 0 Then oFecha = dSetCliente.Tables("MaxFechaModifCertificados").Rows(0)(0)
        Return SincronizaTablaCertificados(If(IsDBNull(oFecha), Date.MinValue, CDate(oFecha)), ColegiadosAutorizados(dSetCliente))
    End Function

    ''' <summary>The certificates modified after dtDesde of the members in sColegiados (ids, comma-separated).</summary>
    Public Function SincronizaTablaCertificados(ByVal dtDesde As Date, ByVal sColegiados As String) As String
        Return XmlUtils.GetXmlDataAndSchemaFromDataset(New MejoraEnviarRecibirServidor().SincronizaTablaCertificados(dtDesde, sColegiados))
    End Function

    ''' <summary>
    ''' The certificate waiting to replace the entity's (FirmaDigital's renewal certificate) when it is not the one on
    ''' the token (sNumeroSerie): "&lt;True=path=container=password/&gt;", the path being the file that
    ''' RemoteFileServer.Read hands out; "&lt;False=/&gt;" when there is none to import (the client reads the flag before the first "=").
    ''' </summary>
    Public Function DameInfoImportacionPfx(ByVal iIdEntidad As Integer, ByVal sNumeroSerie As String) As String
        Dim dTable As DataTable = New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital().DameCertificados(iIdEntidad, False).Tables("CertificadosRenovacion")
        For Each dRow As DataRow In dTable.Rows
            If IsDBNull(dRow("Ruta_Certificado")) OrElse String.Equals(CStr(If(IsDBNull(dRow("Numero_Serie")), "", dRow("Numero_Serie"))), sNumeroSerie, StringComparison.OrdinalIgnoreCase) Then Continue For
            Return "<True=" & CStr(dRow("Ruta_Certificado")) & "=" & CStr(If(IsDBNull(dRow("NombreContenedor")), "-", dRow("NombreContenedor"))) & "=" & _
                CStr(If(IsDBNull(dRow("Password")), "", dRow("Password"))) & "/>"
        Next
        Return "<False=/>"
    End Function

    ''' <summary>
    ''' Renews the entity's certificate: its renewal certificate becomes an issued one (FirmaDigital.Renovar).
    ''' "&lt;OK/&gt;", or the error's text when the entity has no renewal certificate.
    ''' </summary>
    Public Function RenovarCertificado(ByVal iIdEntidad As Integer, ByVal sUsuario As String) As String
        If New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital().Renovar(iIdEntidad, Left(sUsuario, 50)) = 1 Then Return MejoraEnviarRecibirServidor.XML_OK
        Return "Error&No hay ningún certificado pendiente de renovación para la entidad " & iIdEntidad
    End Function

#End Region

#Region " Sincronización "

    ''' <summary>
    ''' What the client applies before it prepares its changes: the documents of its members' case files that the college
    ''' marked for it to take again (DocumentosResincronizar, pending ones: the client drops its copy and the sync brings the
    ''' college's) and the entities merged into others since its last synchronisation (EntidadesFusionadas, oldest first; a
    ''' first synchronisation holds no entity to merge).
    ''' </summary>
    Public Function DameDatosPreSincro(ByVal sXmlCliente As String) As String
        Dim dSetCliente As DataSet = XmlUtils.GetDataSetFromXmlString(sXmlCliente)
        Dim sColegiados As String = ColegiadosAutorizados(dSetCliente)
        Dim dtDesde As Date = UltimaSincronizacion(dSetCliente)
        Dim dSet As New DataSet("DatosPreSincro")
        Consultar(dSet, MejoraEnviarRecibirServidor.DOCUMENTOS_RESINCRONIZAR, "SELECT r.Id_Expediente, r.Id_Documento, r.Id_Estado_Resincronizacion FROM Documentos_Resincronizar r " & _
                  "WHERE r.Id_Estado_Resincronizacion = {0} AND r.Id_Expediente IN (SELECT dc.Id_Expediente FROM Documentos_Colegiados dc WHERE dc.Id_Colegiado IN (" & ListaIds(sColegiados) & "))", _
                  CInt(SolteVan.ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.Pendiente))
        Consultar(dSet, MejoraEnviarRecibirServidor.ENTIDADES_FUSIONADAS, "SELECT Id_Entidad_Origen, Id_Entidad_Destino, Ultima_Modificacion_Fecha FROM Entidades_Fusionadas " & _
                  "WHERE Ultima_Modificacion_Fecha > {0} ORDER BY Ultima_Modificacion_Fecha", If(dtDesde = Date.MinValue, Now, dtDesde))
        Return XmlUtils.GetXmlDataAndSchemaFromDataset(dSet)
    End Function

    ''' <summary>
    ''' The client's cache of types (its Tipos_Ultimas_Modificaciones) against the server's (CacheBDServidor): the whole
    ''' of each table of types that the client lacks, the rows changed since the client's date of one it holds older.
    ''' </summary>
    Public Function SincronizaCache(ByVal sXmlCliente As String) As String
        Return XmlUtils.GetXmlDataAndSchemaFromDataset(New CacheBDServidor().CompruebaTablas(XmlUtils.GetDataSetFromXmlString(sXmlCliente)))
    End Function

    ''' <summary>
    ''' Writes on the server the package that the client sent (RemoteFileServer.Write): its new rows get the server's
    ''' ids, and the new and changed rows of every table that the server holds are stored. Then leaves in the entity's
    ''' folder the package the client takes (RemoteFileServer.Read, FicheroDatosRelacionalesSincro): the pairs of ids,
    ''' the date of this synchronisation for each member (Autorizados), the server's rows changed since the client's
    ''' previous synchronisation in each table it sent (SERVIDOR_*, with the client's columns) and the certificates.
    ''' </summary>
    Public Function SincronizaInformacionEnServidor(ByVal iIdEntidad As Integer, ByVal sUsuario As String) As String
        Dim sCarpeta As String = RemoteFileServer.CarpetaSincronizacion(iIdEntidad)
        Dim dSetCliente As DataSet = RemoteFileServer.LeerPaquete(Path.Combine(sCarpeta, PAQUETE_CLIENTE))
        Dim dtAhora As Date = Now
        Dim dSetRespuesta As New DataSet(Path.GetFileNameWithoutExtension(FicheroRespuesta()))
        Dim oIds As Dictionary(Of String, Dictionary(Of Long, Long)) = AsignarIdsNuevos(dSetCliente, dSetRespuesta)
        GuardarDatos(dSetCliente, oIds, dtAhora, iIdEntidad, sUsuario, "SincronizaInformacionEnServidor")
        Dim sColegiados As String = ColegiadosAutorizados(dSetCliente)
        Dim oMejora As New MejoraEnviarRecibirServidor

        ' What goes back.
        Dim dtDesde As Date = UltimaSincronizacion(dSetCliente)
        Dim dTableAutorizados As DataTable = dSetRespuesta.Tables.Add("Autorizados")
        dTableAutorizados.Columns.Add("Id_Colegiado", GetType(Integer))
        dTableAutorizados.Columns.Add("Fecha_Ultima_Sincronizacion_Servidor", GetType(Date))
        If dSetCliente.Tables("Autorizados") IsNot Nothing Then
            For Each dRow As DataRow In dSetCliente.Tables("Autorizados").Rows
                dTableAutorizados.Rows.Add(dRow("Id_Colegiado"), dtAhora)
            Next
        End If
        For Each dTableCliente As DataTable In dSetCliente.Tables
            If Not dTableCliente.TableName.StartsWith("Modif_", StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim sTabla As String = dTableCliente.TableName.Substring("Modif_".Length)
            Dim dTableServidor As DataTable = TablaServidor(sTabla)
            If dTableServidor Is Nothing OrElse dSetRespuesta.Tables.Contains(PREFIJO_SERVIDOR & sTabla) Then Continue For
            Dim dTable As DataTable = CambiosDelServidor(dTableServidor, dTableCliente, sColegiados, dtDesde)
            If dTable IsNot Nothing Then dSetRespuesta.Tables.Add(dTable)
        Next
        For Each sTabla As String In New String() {"EXPEDIENTES", "Documentos"}
            If Not dSetRespuesta.Tables.Contains(PREFIJO_SERVIDOR & sTabla) Then
                Dim dTable As DataTable = dSetRespuesta.Tables.Add(PREFIJO_SERVIDOR & sTabla)
                dTable.Columns.Add("Id_Expediente", GetType(Integer))
                If sTabla = "Documentos" Then dTable.Columns.Add("Id_Documento", GetType(Integer))
                dTable.PrimaryKey = dTable.Columns.Cast(Of DataColumn)().ToArray()
            End If
        Next
        ArchivosDelServidor(dSetRespuesta, sColegiados, dtDesde, oIds)
        dSetRespuesta.Merge(oMejora.SincronizaTablaCertificados(dtDesde, sColegiados))

        Dim sZip As String = SolteVan.ComponentesDeServidor.Utilidades.zip_Response(XmlUtils.GetXmlDataAndSchemaFromDataset(dSetRespuesta), dSetRespuesta.DataSetName & ".xml", FicheroRespuesta())
        File.Copy(sZip, Path.Combine(sCarpeta, FicheroRespuesta()), True)
        File.Delete(sZip)
        LogSincronizacion.InsertarLog(iIdEntidad, sUsuario, GetType(EnviarRecibirServidor).Name, "SincronizaInformacionEnServidor", PAQUETE_CLIENTE)
        Return MejoraEnviarRecibirServidor.XML_OK
    End Function

    ''' <summary>The client took the package: the entity's packages of this synchronisation go.</summary>
    Public Function ConfirmarSincronizacion(ByVal iIdEntidad As Integer, ByVal sFichero As String, ByVal sXmlDocumentos As String) As String
        Dim sCarpeta As String = RemoteFileServer.CarpetaSincronizacion(iIdEntidad)
        For Each sNombre As String In New String() {PAQUETE_CLIENTE, If(sFichero, FicheroRespuesta())}
            If File.Exists(Path.Combine(sCarpeta, sNombre)) Then File.Delete(Path.Combine(sCarpeta, sNombre))
        Next
        ' The client's states of the documents it was to take again (CompruebaEstadosDocumentosTrasSincronizacion).
        ActualizarEstadosResincronizacion(sXmlDocumentos)
        LogSincronizacion.InsertarLog(iIdEntidad, "Entidad " & iIdEntidad, GetType(EnviarRecibirServidor).Name, "ConfirmarSincronizacion", If(sFichero, ""))
        Return MejoraEnviarRecibirServidor.XML_OK
    End Function

#End Region

#Region " Sincronización anterior "

    ' The previous synchronisation (020's EnviarRecibir, which SincroVersion.xml selects for the entities it names): the
    ' same work as the one above, asked step by step.

    ''' <summary>The server's changes for the members the client names (Autorizados) since their last synchronisation, by table (Expedientes, Documentos...).</summary>
    Public Function ComprobarSincronizacion(ByVal sXmlCliente As String) As String
        Dim dSetCliente As DataSet = XmlUtils.GetDataSetFromXmlString(sXmlCliente)
        Dim sColegiados As String = ColegiadosAutorizados(dSetCliente)
        Dim dtDesde As Date = UltimaSincronizacion(dSetCliente)
        Dim dSet As New DataSet("Sincronizacion")
        For Each sTabla As String In New String() {"Expedientes", "Documentos", "Documentos_Colegiados", "Estructura_Documental"}
            Dim dTableServidor As DataTable = TablaServidor(sTabla)
            If dTableServidor Is Nothing Then Continue For
            Dim dTableCliente As DataTable = dTableServidor.Clone()
            dTableCliente.TableName = "Modif_" & sTabla
            Dim dTable As DataTable = CambiosDelServidor(dTableServidor, dTableCliente, sColegiados, dtDesde)
            If dTable Is Nothing Then Continue For
            dTable.TableName = sTabla
            dSet.Tables.Add(dTable)
        Next
        Return XmlUtils.GetXmlDataAndSchemaFromDataset(dSet)
    End Function

    ''' <summary>The client's new case files and entities (its tables of new rows) stored with the server's ids; the pairs go back (CodsExpedientes, Expedientes...).</summary>
    Public Function CrearExpedientesYEntidadesNuevosSincro(ByVal sXmlCliente As String, ByVal iIdEntidad As Integer) As String
        Dim dSetCliente As DataSet = XmlUtils.GetDataSetFromXmlString(sXmlCliente)
        Dim dSetRespuesta As New DataSet("Ids")
        GuardarDatos(dSetCliente, AsignarIdsNuevos(dSetCliente, dSetRespuesta), Now, iIdEntidad, "Entidad " & iIdEntidad, "CrearExpedientesYEntidadesNuevosSincro")
        Return XmlUtils.GetXmlDataAndSchemaFromDataset(dSetRespuesta)
    End Function

    ''' <summary>The client's rows (with the server's ids already) stored on the server.</summary>
    Public Function ActualizarDatosGestion(ByVal sXmlCliente As String, ByVal iIdEntidad As Integer) As String
        GuardarDatos(XmlUtils.GetDataSetFromXmlString(sXmlCliente), New Dictionary(Of String, Dictionary(Of Long, Long)), Now, iIdEntidad, "Entidad " & iIdEntidad, "ActualizarDatosGestion")
        Return MejoraEnviarRecibirServidor.XML_OK
    End Function

    ''' <summary>The files the client lists (its first table) with SUBIR True for those the server does not hold yet.</summary>
    Public Function DameRutasHashes(ByVal sXmlFicheros As String, ByVal iIdEntidad As Integer) As String
        Dim dSet As DataSet = XmlUtils.GetDataSetFromXmlString(sXmlFicheros)
        For Each dRow As DataRow In dSet.Tables(0).Rows
            If Not IsDBNull(dRow("ruta_local")) Then dRow("SUBIR") = Not File.Exists(RutaDocumentos(CStr(dRow("ruta_local"))))
        Next
        Return XmlUtils.GetXmlDataAndSchemaFromDataset(dSet)
    End Function

    ''' <summary>The documents of the client's members pending a resynchronisation (DameDatosPreSincro's first table).</summary>
    Public Function DameDocumentosResincronizar(ByVal sXmlCliente As String) As String
        Return DameDatosPreSincro(sXmlCliente)
    End Function

    ''' <summary>The entities merged since the client's last synchronisation, alone in the answer.</summary>
    Public Function DameEntidadesFusionar(ByVal sXmlCliente As String) As String
        Dim dSet As DataSet = XmlUtils.GetDataSetFromXmlString(DameDatosPreSincro(sXmlCliente))
        dSet.Tables.Remove(MejoraEnviarRecibirServidor.DOCUMENTOS_RESINCRONIZAR)
        Return XmlUtils.GetXmlDataAndSchemaFromDataset(dSet)
    End Function

    ''' <summary>The client's states of the documents it was to take again.</summary>
    Public Function ActualizaEstadosDocumentosResincronizados(ByVal sXmlResincronizados As String, ByVal sXmlDocumentos As String, ByVal iIdEntidad As Integer) As String
        ActualizarEstadosResincronizacion(sXmlResincronizados)
        Return MejoraEnviarRecibirServidor.XML_OK
    End Function

    ''' <summary>The client consolidated its synchronisation: the states of the documents it took again are stored.</summary>
    Public Function ConsolidarDatos(ByVal iIdEntidad As Integer, ByVal sXmlResincronizacion As String) As String
        ActualizarEstadosResincronizacion(sXmlResincronizacion)
        LogSincronizacion.InsertarLog(iIdEntidad, "Entidad " & iIdEntidad, GetType(EnviarRecibirServidor).Name, "ConsolidarDatos", "")
        Return MejoraEnviarRecibirServidor.XML_OK
    End Function

#End Region

#Region " Privados "

    ''' <summary>The name of the package that goes back (the setting FicheroDatosRelacionalesSincro).</summary>
    Private Shared Function FicheroRespuesta() As String
        Return Configuration.ConfigurationManager.AppSettings(MejoraEnviarRecibirServidor.KEY_FICH_INFO_RELACIONAL)
    End Function

    ''' <summary>The members the client authorises (its table Autorizados), comma-separated.</summary>
    Private Shared Function ColegiadosAutorizados(ByVal dSetCliente As DataSet) As String
        If dSetCliente.Tables("Autorizados") Is Nothing Then Return ""
        Return String.Join(",", dSetCliente.Tables("Autorizados").Rows.Cast(Of DataRow)().Where(Function(r) Not IsDBNull(r("Id_Colegiado"))).Select(Function(r) CStr(r("Id_Colegiado"))))
    End Function

    ''' <summary>The states a client gives the documents it was to take again (its table DocumentosResincronizar), over the pending ones.</summary>
    Private Shared Sub ActualizarEstadosResincronizacion(ByVal sXmlDocumentos As String)
        Dim dSetDocumentos As DataSet = If(String.IsNullOrEmpty(sXmlDocumentos), Nothing, XmlUtils.GetDataSetFromXmlString(sXmlDocumentos))
        If dSetDocumentos Is Nothing OrElse dSetDocumentos.Tables(MejoraEnviarRecibirServidor.DOCUMENTOS_RESINCRONIZAR) Is Nothing Then Return
        For Each dRow As DataRow In dSetDocumentos.Tables(MejoraEnviarRecibirServidor.DOCUMENTOS_RESINCRONIZAR).Rows
            Using dbCmd As IDbCommand = Comando("UPDATE Documentos_Resincronizar SET Id_Estado_Resincronizacion = {0}, Ultima_Modificacion_Fecha = {1} WHERE Id_Expediente = {2} AND Id_Documento = {3} AND Id_Estado_Resincronizacion = {4}", _
                                                CInt(dRow("Id_Estado_Resincronizacion")), Now, CInt(dRow("Id_Expediente")), CInt(dRow("Id_Documento")), CInt(SolteVan.ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.Pendiente))
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End Using
        Next
    End Sub

    ''' <summary>A path relative to the documents' folder of the server (RemoteDocStructPathServer), where RemoteFileServer reads the files.</summary>
    Private Shared Function RutaDocumentos(ByVal sRuta As String) As String
        Return Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPathServer"), sRuta.Replace("\"c, Path.DirectorySeparatorChar))
    End Function

    ''' <summary>The oldest of the members' last synchronisations (their Autorizados); Date.MinValue on a first one.</summary>
    Private Shared Function UltimaSincronizacion(ByVal dSetCliente As DataSet) As Date
        Dim dtDesde As Date = Date.MinValue
        If dSetCliente.Tables("Autorizados") Is Nothing OrElse Not dSetCliente.Tables("Autorizados").Columns.Contains("Fecha_Ultima_Sincronizacion_Servidor") Then Return dtDesde
        For Each dRow As DataRow In dSetCliente.Tables("Autorizados").Rows
            If Not IsDBNull(dRow("Fecha_Ultima_Sincronizacion_Servidor")) AndAlso (dtDesde = Date.MinValue OrElse CDate(dRow("Fecha_Ultima_Sincronizacion_Servidor")) < dtDesde) Then
                dtDesde = CDate(dRow("Fecha_Ultima_Sincronizacion_Servidor"))
            End If
        Next
        Return dtDesde
    End Function

    ''' <summary>The ids of a comma-separated list, checked as numbers, for an IN (...) ("NULL" when there is none).</summary>
    Private Shared Function ListaIds(ByVal sIds As String) As String
        If sIds = "" Then Return "NULL"
        Return String.Join(", ", sIds.Split(","c).Select(Function(s) CInt(s).ToString()))
    End Function

    ''' <summary>
    ''' The pairs (Id_Antiguo, Id_Nuevo) for the negative ids of the client's new rows: the server's next ones (after
    ''' the highest of its table, or from its sequence when it has one).
    ''' </summary>
    Private Function AsignarIds(ByVal dTableNuevos As DataTable, ByVal sColumna As String, ByVal sTabla As String, ByVal sNombre As String) As DataTable
        Dim dTableIds As New DataTable(sNombre)
        dTableIds.Columns.Add("Id_Antiguo", GetType(Integer))
        dTableIds.Columns.Add("Id_Nuevo", GetType(Integer))
        If Not dTableNuevos.Columns.Contains(sColumna) Then Return dTableIds
        Dim lSiguiente As Long
        If sTabla <> "" AndAlso Not m_oSecuencias.ContainsKey(sNombre) Then
            Dim dSet As New DataSet
            Consultar(dSet, "Maximo", "SELECT MAX(" & sColumna & ") FROM " & sTabla)
            lSiguiente = If(IsDBNull(dSet.Tables(0).Rows(0)(0)), 0, CLng(dSet.Tables(0).Rows(0)(0))) + 1
        End If
        For Each dRow As DataRow In dTableNuevos.Rows
            If IsDBNull(dRow(sColumna)) OrElse CLng(dRow(sColumna)) >= 0 Then Continue For
            If dTableIds.Select("Id_Antiguo = " & CLng(dRow(sColumna))).Length > 0 Then Continue For
            If m_oSecuencias.ContainsKey(sNombre) Then lSiguiente = Database.Item("DBCentral").Sequences.GetNextSequence(m_oSecuencias(sNombre))
            dTableIds.Rows.Add(CInt(dRow(sColumna)), CInt(lSiguiente))
            lSiguiente += 1
        Next
        Return dTableIds
    End Function

    ''' <summary>
    ''' The server's ids for the client's new rows (negative ids) of its package: the tables of pairs go in the answer
    ''' (those the client always reads, empty when there are none), and the pairs by the columns that hold each id.
    ''' </summary>
    Private Function AsignarIdsNuevos(ByVal dSetCliente As DataSet, ByVal dSetRespuesta As DataSet) As Dictionary(Of String, Dictionary(Of Long, Long))
        Dim oIds As New Dictionary(Of String, Dictionary(Of Long, Long))(StringComparer.OrdinalIgnoreCase)

        For i As Integer = 0 To m_aoIdsNuevos.GetLength(0) - 1
            Dim dTableNuevos As DataTable = dSetCliente.Tables(m_aoIdsNuevos(i, 0))
            If dTableNuevos Is Nothing OrElse dTableNuevos.Rows.Count = 0 OrElse (m_aoIdsNuevos(i, 2) <> "" AndAlso TablaServidor(m_aoIdsNuevos(i, 2)) Is Nothing) Then Continue For
            Dim dTableIds As DataTable = AsignarIds(dTableNuevos, m_aoIdsNuevos(i, 1), m_aoIdsNuevos(i, 2), m_aoIdsNuevos(i, 3))
            If dTableIds.Rows.Count = 0 Then Continue For
            dSetRespuesta.Tables.Add(dTableIds)
            If dTableIds.TableName = "Expedientes" Then
                Dim dTableCodigos As DataTable = dTableIds.Copy()
                dTableCodigos.TableName = "CodsExpedientes"
                dSetRespuesta.Tables.Add(dTableCodigos)
            End If
            Dim oPares As New Dictionary(Of Long, Long)
            For Each dRow As DataRow In dTableIds.Rows
                oPares(CLng(dRow("Id_Antiguo"))) = CLng(dRow("Id_Nuevo"))
            Next
            For Each sColumna As String In m_aoIdsNuevos(i, 4).Split(","c)
                If sColumna <> "" Then oIds(sColumna) = If(oIds.ContainsKey(sColumna), oIds(sColumna).Concat(oPares).ToDictionary(Function(p) p.Key, Function(p) p.Value), oPares)
            Next
            ' The keys of a table whose ids no other table holds are replaced in that table only.
            If m_aoIdsNuevos(i, 4) = "" Then oIds(m_aoIdsNuevos(i, 2) & "." & m_aoIdsNuevos(i, 1)) = oPares
        Next

        For Each sTabla As String In m_asTablasIds.Concat(Enumerable.Range(0, m_aoIdsNuevos.GetLength(0)).Select(Function(i) m_aoIdsNuevos(i, 3)))
            If dSetRespuesta.Tables.Contains(sTabla) Then Continue For
            Dim dTableIds As DataTable = dSetRespuesta.Tables.Add(sTabla)
            dTableIds.Columns.Add("Id_Antiguo", GetType(Integer))
            dTableIds.Columns.Add("Id_Nuevo", GetType(Integer))
        Next
        Return oIds
    End Function

    ''' <summary>
    ''' Stores on the server the new and changed rows of every table of the client's package that the server holds
    ''' (Nuevos_, Nuevas_, Modif_), with the server's ids, and the files of the documents sent.
    ''' </summary>
    Private Sub GuardarDatos(ByVal dSetCliente As DataSet, ByVal oIds As Dictionary(Of String, Dictionary(Of Long, Long)), ByVal dtAhora As Date, ByVal iIdEntidad As Integer, ByVal sUsuario As String, ByVal sMetodo As String)
        ' The new rows go first and the changed ones after them, so that a row sent both ways is stored as changed.
        Dim dSetDatos As New DataSet
        ' The tables whose new ids other tables hold go first, so that a row is stored before the rows that refer to it.
        For i As Integer = 0 To m_aoIdsNuevos.GetLength(0) - 1
            If m_aoIdsNuevos(i, 2) <> "" AndAlso dSetCliente.Tables.Contains(m_aoIdsNuevos(i, 0)) AndAlso TablaServidor(m_aoIdsNuevos(i, 2)) IsNot Nothing AndAlso Not dSetDatos.Tables.Contains(TablaServidor(m_aoIdsNuevos(i, 2)).TableName) Then dSetDatos.Tables.Add(TablaServidor(m_aoIdsNuevos(i, 2)).TableName)
        Next
        For Each sPrefijo As String In New String() {"Nuevos_", "Nuevas_", "Modif_"}
            For Each dTableCliente As DataTable In dSetCliente.Tables
                If Not dTableCliente.TableName.StartsWith(sPrefijo, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim sTabla As String = dTableCliente.TableName.Substring(sPrefijo.Length)
                If m_oTablasCliente.ContainsKey(sTabla) Then sTabla = m_oTablasCliente(sTabla)
                Dim dTableServidor As DataTable = TablaServidor(sTabla)
                If dTableServidor Is Nothing Then Continue For
                Dim dTable As DataTable = dSetDatos.Tables(dTableServidor.TableName)
                If dTable Is Nothing Then dTable = dSetDatos.Tables.Add(dTableServidor.TableName)
                For Each dCol As DataColumn In dTableCliente.Columns
                    If dTableServidor.Columns.Contains(dCol.ColumnName) AndAlso Not dTable.Columns.Contains(dCol.ColumnName) Then
                        dTable.Columns.Add(dTableServidor.Columns(dCol.ColumnName).ColumnName, dTableServidor.Columns(dCol.ColumnName).DataType)
                    End If
                Next
                For Each dRowCliente As DataRow In dTableCliente.Rows
                    ' A signed element that the server holds (one signed again) keeps its row: only the new ones are added.
                    If dTableCliente.TableName = "Nuevos_IdsElementosFirmados" AndAlso CLng(dRowCliente(0)) >= 0 Then Continue For
                    Dim dRow As DataRow = dTable.NewRow()
                    For Each dCol As DataColumn In dTable.Columns
                        If dTableCliente.Columns.Contains(dCol.ColumnName) Then dRow(dCol) = IdServidor(oIds, dTable.TableName, dCol.ColumnName, dRowCliente(dCol.ColumnName))
                    Next
                    dTable.Rows.Add(dRow)
                Next
            Next
        Next
        For Each dTable As DataTable In dSetDatos.Tables
            Dim aoClave() As DataColumn = TablaServidor(dTable.TableName).PrimaryKey.Where(Function(c) dTable.Columns.Contains(c.ColumnName)).Select(Function(c) dTable.Columns(c.ColumnName)).ToArray()
            Dim oVistas As New HashSet(Of String)
            For i As Integer = dTable.Rows.Count - 1 To 0 Step -1
                If Not oVistas.Add(String.Join(ChrW(0), aoClave.Select(Function(c) dTable.Rows(i)(c).ToString()))) Then dTable.Rows.RemoveAt(i)
            Next
            dTable.PrimaryKey = aoClave
        Next
        CodigosExpedientesNuevos(dSetDatos, oIds)
        AnadirArchivos(dSetCliente, dSetDatos, oIds)
        Call New MejoraEnviarRecibirServidor().SincronizaInformacionEnServidor(dSetDatos, Nothing, 0, 0, dtAhora, iIdEntidad, sUsuario, 0, GetType(EnviarRecibirServidor).Name, sMetodo)
    End Sub

    ''' <summary>A new case file's code is its server id, as the client gives its own (CodsExpedientes).</summary>
    Private Shared Sub CodigosExpedientesNuevos(ByVal dSetDatos As DataSet, ByVal oIds As Dictionary(Of String, Dictionary(Of Long, Long)))
        Dim dTable As DataTable = dSetDatos.Tables("Expedientes")
        If dTable Is Nothing OrElse Not dTable.Columns.Contains("Expediente_Codigo") OrElse Not oIds.ContainsKey("Id_Expediente") Then Return
        For Each dRow As DataRow In dTable.Rows
            If oIds("Id_Expediente").ContainsValue(CLng(dRow("Id_Expediente"))) Then dRow("Expediente_Codigo") = CStr(dRow("Id_Expediente"))
        Next
    End Sub

    ''' <summary>
    ''' The files of the documents sent (FicherosEnviar) with their server ids, at their path under the case file's server
    ''' code (as the client renames them), and their links to the structure. The file that the file service took at the
    ''' client's path moves there, in the documents' folder where RemoteFileServer reads it.
    ''' </summary>
    Private Sub AnadirArchivos(ByVal dSetCliente As DataSet, ByVal dSetDatos As DataSet, ByVal oIds As Dictionary(Of String, Dictionary(Of Long, Long)))
        Dim dTableFicheros As DataTable = dSetCliente.Tables("FicherosEnviar")
        If dTableFicheros Is Nothing OrElse TablaServidor("Archivos") Is Nothing OrElse TablaServidor("Estructura_Documental_Archivos") Is Nothing Then Return
        Dim dTableArchivos As DataTable = If(dSetDatos.Tables("Archivos"), dSetDatos.Tables.Add("Archivos"))
        For Each dCol As DataColumn In TablaServidor("Archivos").Columns
            If dTableFicheros.Columns.Contains(dCol.ColumnName) AndAlso Not dTableArchivos.Columns.Contains(dCol.ColumnName) Then dTableArchivos.Columns.Add(dCol.ColumnName, dCol.DataType)
        Next
        dTableArchivos.PrimaryKey = {dTableArchivos.Columns("Id_Archivo")}
        Dim dTableEnlaces As DataTable = If(dSetDatos.Tables("Estructura_Documental_Archivos"), dSetDatos.Tables.Add("Estructura_Documental_Archivos"))
        For Each sColumna As String In New String() {"Id_Estructura", "Id_Archivo"}
            If Not dTableEnlaces.Columns.Contains(sColumna) Then dTableEnlaces.Columns.Add(sColumna, GetType(Integer))
        Next
        dTableEnlaces.PrimaryKey = {dTableEnlaces.Columns("Id_Estructura"), dTableEnlaces.Columns("Id_Archivo")}
        For Each dRowCliente As DataRow In dTableFicheros.Rows
            If IsDBNull(dRowCliente("ruta")) Then Continue For
            Dim sRuta As String = CStr(dRowCliente("ruta"))
            Dim oIdExpediente As Object = IdServidor(oIds, "Expedientes", "Id_Expediente", dRowCliente("id_expediente"))
            If Not oIdExpediente.Equals(dRowCliente("id_expediente")) AndAlso sRuta.Contains("\") Then sRuta = CStr(oIdExpediente) & sRuta.Substring(sRuta.IndexOf("\"c))
            Dim dRow As DataRow = dTableArchivos.NewRow()
            For Each dCol As DataColumn In dTableArchivos.Columns
                dRow(dCol) = IdServidor(oIds, "Archivos", dCol.ColumnName, dRowCliente(dCol.ColumnName))
            Next
            dRow("Ruta") = sRuta
            If dTableArchivos.Rows.Find(dRow("Id_Archivo")) Is Nothing Then dTableArchivos.Rows.Add(dRow)
            Dim aoEnlace() As Object = {IdServidor(oIds, "Estructura_Documental", "Id_Estructura", dRowCliente("id_estructura")), dRow("Id_Archivo")}
            If dTableEnlaces.Rows.Find(aoEnlace) Is Nothing Then dTableEnlaces.Rows.Add(aoEnlace)
            Dim sOrigen As String = RutaDocumentos(CStr(dRowCliente("ruta")))
            Dim sDestino As String = RutaDocumentos(sRuta)
            If sOrigen <> sDestino AndAlso File.Exists(sOrigen) Then
                Directory.CreateDirectory(Path.GetDirectoryName(sDestino))
                If File.Exists(sDestino) Then File.Delete(sDestino)
                File.Move(sOrigen, sDestino)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The files of the members' case files that the server linked or changed since the client's previous synchronisation
    ''' (all on a first one, the whole case file when a document of it is pending a resynchronisation): their links
    ''' (SERVIDOR_Estructura_Documental_Archivos), their rows (SERVIDOR_Archivos) and the list of those to download
    ''' (SERVIDOR_NOACTUALIZABLE_Archivos_Descargar: path, size and date of the file in the server's documents' folder),
    ''' but for the files that the client sent in this synchronisation.
    ''' </summary>
    Private Sub ArchivosDelServidor(ByVal dSetRespuesta As DataSet, ByVal sColegiados As String, ByVal dtDesde As Date, ByVal oIds As Dictionary(Of String, Dictionary(Of Long, Long)))
        Dim dTableDescargar As DataTable = dSetRespuesta.Tables.Add(TABLA_ARCHIVOS_DESCARGAR)
        dTableDescargar.Columns.Add("Ruta", GetType(String))
        dTableDescargar.Columns.Add("Tamano_Fichero", GetType(Integer))
        dTableDescargar.Columns.Add("Fecha_Modificacion", GetType(Date))
        dTableDescargar.Columns.Add("Bajar_Archivo", GetType(Integer))
        If sColegiados = "" OrElse TablaServidor("Archivos") Is Nothing OrElse TablaServidor("Estructura_Documental_Archivos") Is Nothing Then Return
        Dim sEnlaces As String = "FROM Estructura_Documental_Archivos ea INNER JOIN Estructura_Documental ed ON ed.Id_Estructura = ea.Id_Estructura " & _
            "WHERE ed.Id_Expediente IN (SELECT dc.Id_Expediente FROM Documentos_Colegiados dc WHERE dc.Id_Colegiado IN (" & ListaIds(sColegiados) & "))"
        If dtDesde <> Date.MinValue Then sEnlaces &= " AND (ea.Ultima_Modificacion_Fecha > {0} OR ed.Id_Expediente IN (SELECT r.Id_Expediente FROM Documentos_Resincronizar r WHERE r.Id_Estado_Resincronizacion = {1}))"
        Dim dSet As New DataSet
        Consultar(dSet, PREFIJO_SERVIDOR & "Estructura_Documental_Archivos", "SELECT ea.Id_Estructura, ea.Id_Archivo, ea.Fecha_Final, ea.Ultima_Modificacion_Usuario, ea.Ultima_Modificacion_Fecha " & sEnlaces, _
                  dtDesde, CInt(SolteVan.ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.Pendiente))
        Consultar(dSet, PREFIJO_SERVIDOR & "Archivos", "SELECT a.Id_Archivo, a.Ruta, a.Id_Estado_Informatico, a.Id_Tipo_Archivo, a.Id_Estatus_Verificado, a.Id_Entrada_Archivo, a.Id_Formato, " & _
                  "a.Usuario_Validacion, a.Fecha_Validacion, a.Id_Elemento_Firmado FROM Archivos a WHERE a.Id_Archivo IN (SELECT ea.Id_Archivo " & sEnlaces & ")", _
                  dtDesde, CInt(SolteVan.ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.Pendiente))
        Dim oEnviados As New HashSet(Of Long)
        If oIds.ContainsKey("Id_Archivo") Then oEnviados.UnionWith(oIds("Id_Archivo").Values)
        For Each dTable As DataTable In dSet.Tables.Cast(Of DataTable)().ToList()
            dSet.Tables.Remove(dTable)
            If dSetRespuesta.Tables.Contains(dTable.TableName) Then Continue For
            dTable.PrimaryKey = If(dTable.Columns.Contains("Id_Estructura"), {dTable.Columns("Id_Estructura"), dTable.Columns("Id_Archivo")}, {dTable.Columns("Id_Archivo")})
            dSetRespuesta.Tables.Add(dTable)
        Next
        For Each dRow As DataRow In dSetRespuesta.Tables(PREFIJO_SERVIDOR & "Archivos").Rows
            If IsDBNull(dRow("Ruta")) OrElse oEnviados.Contains(CLng(dRow("Id_Archivo"))) OrElse Not File.Exists(RutaDocumentos(CStr(dRow("Ruta")))) Then Continue For
            Dim oFichero As New FileInfo(RutaDocumentos(CStr(dRow("Ruta"))))
            dTableDescargar.Rows.Add(CStr(dRow("Ruta")), CInt(oFichero.Length), oFichero.LastWriteTime, 1)
        Next
    End Sub

    ''' <summary>The server's id for a client's value of that column (its own when it is not a new one).</summary>
    Private Shared Function IdServidor(ByVal oIds As Dictionary(Of String, Dictionary(Of Long, Long)), ByVal sTabla As String, ByVal sColumna As String, ByVal oValor As Object) As Object
        If IsDBNull(oValor) OrElse Not (TypeOf oValor Is Integer OrElse TypeOf oValor Is Long OrElse TypeOf oValor Is Short OrElse TypeOf oValor Is Decimal) Then Return oValor
        Dim oPares As Dictionary(Of Long, Long) = Nothing
        If Not oIds.TryGetValue(sTabla & "." & sColumna, oPares) AndAlso Not oIds.TryGetValue(sColumna, oPares) Then Return oValor
        Dim lNuevo As Long
        If oPares.TryGetValue(CLng(oValor), lNuevo) Then Return lNuevo
        Return oValor
    End Function

    Private ReadOnly m_oTablasServidor As New Dictionary(Of String, DataTable)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The server's table of that name, empty, with its columns and key; Nothing when the server has none.</summary>
    Private Function TablaServidor(ByVal sTabla As String) As DataTable
        Dim dTable As DataTable = Nothing
        If m_oTablasServidor.TryGetValue(sTabla, dTable) Then Return dTable
        Try
            Dim dSet As New DataSet
            Using dbCmd As IDbCommand = Database.Item("DBCentral").NewCommand("SELECT * FROM " & sTabla & " WHERE 1 = 0")
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, sTabla, True, 0)
            End Using
            dTable = dSet.Tables(0)
        Catch ex As Exception
            dTable = Nothing
        End Try
        m_oTablasServidor(sTabla) = dTable
        Return dTable
    End Function

    ''' <summary>
    ''' The server's rows of the table, changed after dtDesde (all of them on a first synchronisation), of the
    ''' expedientes of the members (their Documentos_Colegiados), with the columns that the client's table has; Nothing
    ''' when the table does not belong to an expediente.
    ''' </summary>
    Private Function CambiosDelServidor(ByVal dTableServidor As DataTable, ByVal dTableCliente As DataTable, ByVal sColegiados As String, ByVal dtDesde As Date) As DataTable
        If Not dTableServidor.Columns.Contains("Id_Expediente") OrElse sColegiados = "" OrElse TablaServidor("Documentos_Colegiados") Is Nothing Then Return Nothing
        Dim asColumnas As List(Of String) = dTableServidor.Columns.Cast(Of DataColumn)().Where(Function(c) dTableCliente.Columns.Contains(c.ColumnName)).Select(Function(c) c.ColumnName).ToList()
        Dim sSql As String = "SELECT " & String.Join(", ", asColumnas.Select(Function(c) "t." & c)) & " FROM " & dTableServidor.TableName & " t WHERE t.Id_Expediente IN " & _
            "(SELECT dc.Id_Expediente FROM Documentos_Colegiados dc WHERE dc.Id_Colegiado IN (" & ListaIds(sColegiados) & "))"
        ' The case files of documents pending a resynchronisation go whole (the client dropped its copy, DameDatosPreSincro).
        If dtDesde <> Date.MinValue AndAlso dTableServidor.Columns.Contains("Ultima_Modificacion_Fecha") Then
            sSql &= " AND (t.Ultima_Modificacion_Fecha > {0} OR t.Id_Expediente IN (SELECT r.Id_Expediente FROM Documentos_Resincronizar r WHERE r.Id_Estado_Resincronizacion = {1}))"
        End If
        Dim dSet As New DataSet
        Consultar(dSet, PREFIJO_SERVIDOR & dTableServidor.TableName, sSql, dtDesde, CInt(SolteVan.ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.Pendiente))
        Dim dTable As DataTable = dSet.Tables(0)
        dTable.TableName = PREFIJO_SERVIDOR & dTableCliente.TableName.Substring("Modif_".Length)
        dTable.PrimaryKey = dTableServidor.PrimaryKey.Where(Function(c) dTable.Columns.Contains(c.ColumnName)).Select(Function(c) dTable.Columns(c.ColumnName)).ToArray()
        dSet.Tables.Remove(dTable)
        Return dTable
    End Function

    ''' <summary>Fills the table of the data set with the query, whose values ({0}, {1}...) go as parameters.</summary>
    Private Shared Sub Consultar(ByVal dSet As DataSet, ByVal sTabla As String, ByVal sQuery As String, ByVal ParamArray aoValores() As Object)
        Using dbCmd As IDbCommand = Comando(sQuery, aoValores)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, sTabla)
        End Using
    End Sub

    Private Shared Function Comando(ByVal sQuery As String, ByVal ParamArray aoValores() As Object) As IDbCommand
        Return MejoraEnviarRecibirServidor.Comando(Database.Item("DBCentral"), sQuery, aoValores)
    End Function

#End Region

End Class
