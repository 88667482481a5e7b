' Builds, but does not run, SQL commands against the "DBCentral" database. They cover fase audit
' timestamps, document weights (Documentos_Peso), available visadores, document counts, external
' agents and the documents visible to them, and SEI authorizations. Every function assembles its
' statement text in a StringBuilder, passes it to Database("DBCentral").NewCommand and returns the
' resulting IDbCommand for the caller to execute and dispose. On any exception the function
' disposes any command it holds, writes the error to the server log and throws
' Generic.Log.LogSavedException instead. The insert and update builders splice in audit-column
' fragments from Audit only when Audit.IsAuditColumnsPresent is true.
Option Strict Off
Option Explicit On
Imports Generic
Imports System.Text
Imports SolteVan.Constantes
Imports System.Web
Imports Generic.Databases
Imports Generic.Ficheros
Imports System.Collections
Imports System.Resources
Imports Generic.CadenasExcel
Partial Public Module Consultas

    ''' <summary>
    ''' Sets the modification time of every tp_fases row that the inner joins tie to an
    ''' estructura_documental row. sIdsEstructuras is appended verbatim after the closing
    ''' parenthesis of the joins, so it carries the whole filter clause. With an empty string, every
    ''' joined phase row is updated.
    ''' </summary>
    Public Function m_dbCmdUpdateAuditoriaTpFases(ByVal sIdsEstructuras As String) As IDbCommand
        Dim sSQL As New StringBuilder(556)
        Dim dbCmd As IDbCommand = Nothing
        Try
            ' getdate() is evaluated by the database server when the command runs, not when the
            ' command is built.
            sSQL.Append(" update Tp_fases set Tp_fases.ultima_modificacion_fecha= getdate() ")
            sSQL.Append("FROM ((tp_fases INNER JOIN tp_fases_estructura_documental ON tp_fases.id_fase = tp_fases_estructura_documental.id_fase) ")
            sSQL.Append("INNER JOIN estructura_documental ON tp_fases_estructura_documental.id_estructura_padre = estructura_documental.id_estructura) ")
            sSQL.Append(sIdsEstructuras)
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            ' This is the only builder in the module that passes ex.Message as the extra log text;
            ' the others pass only the exception.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, ex.Message)
            ' Callers get LogSavedException rather than the original exception, whose details end
            ' up only in the log file.
            Throw New Generic.Log.LogSavedException
        Finally
            ' Dropping the builder reference does not affect the returned command, because the SQL
            ' text was already copied into it by ToString.
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Changes only Peso for the single row keyed by expediente, document and workflow object. For
    ''' iPeso=3, iIdExpediente=10, iIdDocumento=2 and iIdObjetoUnicoWorkFlow=7 without audit
    ''' columns, the text is "UPDATE Documentos_Peso SET  Peso = 3 WHERE id_Expediente = 10 AND
    ''' id_Documento = 2 AND id_Objeto_Unico_WorkFlow = 7".
    ''' </summary>
    Public Function dbCmdUpdateDocumentoPeso(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdObjetoUnicoWorkFlow As Integer, ByVal iPeso As Integer, ByVal oAuditUpdate() As Object) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            Dim sIdValues As String = ""
            ' The audit fragment lands directly after the Peso assignment inside the SET list, so
            ' any text it returns has to start with its own separator for the statement to stay
            ' valid. It stays empty when audit columns are absent.
            If Audit.IsAuditColumnsPresent Then sIdValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            sSQL = New StringBuilder(295)
            sSQL.Append("UPDATE Documentos_Peso SET ")
            sSQL.Append(" Peso = " & iPeso & "")
            sSQL.Append(sIdValues)
            sSQL.Append(" WHERE id_Expediente = ")
            ' Integers are concatenated as-is here, while the insert builder below formats the
            ' same keys through QueryLiteral.FromNumber.
            sSQL.Append(iIdExpediente)
            sSQL.Append(" AND id_Documento = " & iIdDocumento & "")
            sSQL.Append(" AND id_Objeto_Unico_WorkFlow = " & iIdObjetoUnicoWorkFlow & "")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Inserts one Documentos_Peso row with the same four keys the update above uses. The caller
    ''' picks insert or update, for example after a count or lookup.
    ''' </summary>
    Public Function dbCmdInsertDocumentoPeso(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdObjetoUnicoWorkFlow As Integer, ByVal iPeso As Integer, ByVal oAuditvalues() As Object) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            Dim sAuditInsertKeys As String = ""
            Dim sAuditInsertValues As String = ""
            If Audit.IsAuditColumnsPresent Then
                ' The audit key list goes inside the column parentheses and the audit values
                ' inside the VALUES parentheses. The two fragments must therefore match in count
                ' and order, and each must bring its own leading comma after Peso.
                sAuditInsertKeys = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditvalues)
            End If

            sSQL = New StringBuilder(835)
            sSQL.Append("INSERT INTO Documentos_Peso ( ")
            sSQL.Append("Id_Expediente, Id_Documento, Id_Objeto_Unico_Workflow, Peso")
            sSQL.Append(" " & sAuditInsertKeys & ")")
            sSQL.Append("VALUES ( ")
            ' Each number goes through the database's literal formatter, so the value text follows
            ' that provider's rules rather than the current culture.
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" , ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sSQL.Append(" , ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoWorkFlow))
            sSQL.Append(" , ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iPeso))
            sSQL.Append(" " & " ")
            sSQL.Append(" " & sAuditInsertValues)
            sSQL.Append(") ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Reads only visadores whose Fecha_Fin is still null, ordered by usuario. The selected columns
    ''' are the same ones dbCmdUpdateNuevoRepartoVD reads back from a DataRow, so a row from this
    ''' result can be passed to it directly.
    ''' </summary>
    Friend Function dbCmdGetDatosNuevoRepartoVD() As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sSQL = New StringBuilder(376)
            sSQL.Append("SELECT id_entidad,usuario, Estatus_Reparto, Xestion_interterritorial ")
            sSQL.Append("FROM VisadoresDisponibles ")
            sSQL.Append("WHERE Fecha_Fin is null ")
            sSQL.Append("ORDER BY usuario ")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Writes a row's Estatus_Reparto and xestion_interterritorial back to VisadoresDisponibles,
    ''' matched on Id_Entidad. If the DataRow lacks any of those three columns, the indexer throws,
    ''' and the error is logged and rethrown as LogSavedException.
    ''' </summary>
    Friend Function dbCmdUpdateNuevoRepartoVD(ByVal drow As DataRow, ByVal oAuditUpdate() As Object) As IDbCommand

        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing


        Try
            sSQL = New StringBuilder


            Dim sIdValues As String = ""
            If Audit.IsAuditColumnsPresent Then sIdValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            sSQL.Append("Update VisadoresDisponibles SET ")
            ' The row values arrive as Object and are handed to FromNumber unchanged, so their
            ' stored type decides how the literal is rendered.
            sSQL.Append("Estatus_Reparto = " & Database("DBCentral").QueryLiteral.FromNumber(drow("Estatus_Reparto")) & " ")
            sSQL.Append(", xestion_interterritorial = " & Database("DBCentral").QueryLiteral.FromNumber(drow("xestion_interterritorial")) & " ")
            sSQL.Append(sIdValues)
            ' Id_Entidad is concatenated with its default string conversion rather than through
            ' QueryLiteral like the two SET values.
            sSQL.Append(" WHERE Id_Entidad = " & drow("Id_Entidad"))

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns a single scalar, the number of Documentos rows for the expediente and document ids.
    ''' A result of 0 means the pair does not exist.
    ''' </summary>
    Friend Function dbCmdSelectNumDocumentos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sSQL = New StringBuilder
            sSQL.Append("SELECT Count(Id_Documento) ")
            sSQL.Append("FROM Documentos ")
            sSQL.Append("WHERE  Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" And Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())
        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Same count as the overload above, but the expediente is identified by its Expediente_Codigo
    ''' through a join to Expedientes. The code is quoted with FromString rather than concatenated.
    ''' </summary>
    Friend Function dbCmdSelectNumDocumentos(ByVal sCodExpediente As String, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sSQL = New StringBuilder
            sSQL.Append("SELECT Count(Id_Documento) ")
            sSQL.Append("FROM Documentos ")
            sSQL.Append("INNER JOIN Expedientes ON Expedientes.Id_Expediente = Documentos.Id_Expediente ")
            sSQL.Append("WHERE Expediente_Codigo = " & Database("DBCentral").QueryLiteral.FromString(sCodExpediente))
            sSQL.Append(" And Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Fetches one agent by id. This is the only agent query here that also returns ips_vinculadas,
    ''' and it applies no Activo filter, so inactive agents are returned too.
    ''' </summary>
    Friend Function dbCmdSelectAgenteExterno(ByVal iIdAgente As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sSQL = New StringBuilder
            sSQL.Append("SELECT Id_Agente, Id_Entidad, Descripcion, Contraseña, Query, Activo ,ips_vinculadas ")
            sSQL.Append("FROM SEI_Agentes_Externos ")
            sSQL.Append("WHERE Id_Agente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdAgente))
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Finds agents that either belong to the entity directly or list it in Entidades_Vinculadas.
    ''' The trailing Activo and avisos_Activos conditions sit outside the parentheses, so they apply
    ''' to both alternatives.
    ''' </summary>
    Friend Function dbCmdSelectAgenteExternoEntidad(ByVal iIdEntidad As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sSQL = New StringBuilder
            sSQL.Append("SELECT Id_Agente, Id_Entidad, Descripcion, Contraseña, Query, Activo ")
            sSQL.Append("FROM SEI_Agentes_Externos ")
            sSQL.Append("WHERE (Id_Entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            ' Spaces are stripped and the list is wrapped in commas before searching for ",id,",
            ' so only whole entries match. For "3, 15,7" the searched text becomes ",3,15,7,"; id
            ' 15 finds ",15," while id 1 or 5 finds nothing.
            sSQL.Append(" OR charindex('," & iIdEntidad.ToString & ",',',' + replace(Entidades_Vinculadas,' ','') + ',')>0 ) And Activo =1 And avisos_Activos=1")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Same lookup against SEI_Agentes_Externos_cliente, returning only id, entity and description.
    ''' It requires only Activo = 1, with no avisos_Activos condition.
    ''' </summary>
    Friend Function dbCmdSelectAgenteExternoEntidadCliente(ByVal iIdEntidad As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sSQL = New StringBuilder
            sSQL.Append("SELECT Id_Agente, Id_Entidad, Descripcion  ")
            sSQL.Append("FROM SEI_Agentes_Externos_cliente ")
            sSQL.Append("WHERE (Id_Entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            ' This variant builds the wrapped list with INSTR and & and does not remove spaces.
            ' Entries must be stored without spaces to match: ",3,15," contains ",15," but ",3,
            ' 15," does not.
            sSQL.Append(" OR INSTR(',' & Entidades_Vinculadas & ',', '," & iIdEntidad.ToString() & ",')>0 )")
            sSQL.Append("AND Activo = 1")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

            sSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Lists documents visado strictly between the two dates whose workflow object is in sQuery,
    ''' with one row per document and matching documentos_tipos_modificaciones row (nulls when
    ''' none). Each extra column is a correlated TOP 1 subquery, so it yields at most one value per
    ''' row and null when nothing matches.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosAgente(ByVal sFechaInicial As String, ByVal sFechaFinal As String, ByVal sQuery As String, ByVal iIdAgente As Integer) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sSQL = New StringBuilder
            sSQL.Append(" SELECT e.Id_Expediente, d.Id_Documento, e.Expediente_Codigo, e.Titulo as titulo_expediente, d.Titulo, d.Fecha_Entrada, d.Fecha_Visado, nuevo_documento, modificaciones,afectan_edificacion, no_afectan_edificacion, sustancial,documentacion_adicional, id_tipo_autorizacion_municipal ")
            ' Id_Concello, Concello and Emplazamiento all look only at domicile links with a null
            ' Fecha_Final. The name lookups also require Id_Idioma = 2; a municipality without a
            ' name in that language gives null for both Concello and Emplazamiento.
            sSQL.Append(" , (SELECT     TOP 1   DATOS_Domicilios.Id_Municipio ")
            sSQL.Append(" From DATOS_Objetos_Domicilios INNER Join ")
            sSQL.Append(" DATOS_Domicilios On DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ")
            sSQL.Append(" Where DATOS_Objetos_Domicilios.Fecha_Final Is NULL And DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = e.id_expediente) As Id_Concello ")
            sSQL.Append(" ,(Select TOP 1 TIPOS_Areas_Geograficas_Idiomas.Nombre  ")
            sSQL.Append(" From DATOS_Objetos_Domicilios INNER Join ")
            sSQL.Append(" DATOS_Domicilios On DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio INNER Join ")
            sSQL.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area ")
            sSQL.Append(" Where (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = e.id_expediente) ")
            sSQL.Append(" And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)) as Concello ")
            sSQL.Append(" ,(Select TOP 1 DATOS_Domicilios.Calle + ' '+  DATOS_Domicilios.Numero + ' ' +DATOS_Domicilios.Piso ")
            sSQL.Append(" From DATOS_Objetos_Domicilios INNER Join ")
            sSQL.Append(" DATOS_Domicilios On DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio INNER Join ")
            sSQL.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area ")
            sSQL.Append(" Where (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = e.id_expediente) ")
            sSQL.Append(" And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)) as Emplazamiento ")

            ' COALESCE falls back to the organismo name when the person name is null. That happens
            ' when the encargante has no Personas row, because the left join then yields nulls for
            ' every name part.
            sSQL.Append(" ,(Select  top 1 COALESCE (DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2, DATOS_ENTIDADES_Organismos.Nombre) ")
            sSQL.Append(" From Documentos_Encargantes INNER Join ")
            sSQL.Append(" DATOS_ENTIDADES_Entidades On Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER Join ")
            sSQL.Append(" DATOS_ENTIDADES_Personas On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER Join ")
            sSQL.Append(" DATOS_ENTIDADES_Organismos On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            sSQL.Append(" WHERE Documentos_encargantes.Id_Expediente = d.id_expediente And Documentos_encargantes.Id_Documento = d.id_documento) as Promotor  ")

            sSQL.Append(", ( Select  top 1 Id_Colegiado ")
            sSQL.Append(" From Documentos_Colegiados ")
            sSQL.Append(" Where Documentos_Colegiados.Id_Expediente = d.id_expediente  And Documentos_Colegiados.Id_Documento =d.id_documento  ) As Colegiado ")

            sSQL.Append("  ,( Select  top 1 Fecha_Descarga ")
            sSQL.Append(" From SEI_Log_Descargas ")
            ' iIdAgente restricts download history to this agent. With ascending order and TOP 1
            ' the column holds the agent's first download, and it is null if the agent never
            ' downloaded the document.
            sSQL.Append(" Where Id_Expediente = e.id_expediente And Id_Documento = d.id_documento And Id_Agente = " & iIdAgente.ToString() & " ORDER BY Fecha_Descarga ASC ) As Fecha_Descarga ")

            sSQL.Append("  ,( Select  top 1 Fecha_Inicial ")
            sSQL.Append(" From estados_documentos  ")
            ' Takes the earliest still-open (fecha_final null) state with id_estado_documento=20
            ' for the document's workflow object.
            sSQL.Append(" Where Id_Objeto_Unico_WorkFlow = d.Id_Objeto_Unico_WorkFlow And fecha_final Is null And id_estado_documento=20  ")
            sSQL.Append(" ORDER BY Fecha_Inicial ASC ) As Fecha_Preparado_Para_Retirar, modalidad_presentacion  ")

            sSQL.Append(" From Documentos d INNER Join Expedientes e On e.Id_Expediente = d.Id_Expediente ")
            sSQL.Append(" left outer Join documentos_tipos_modificaciones dtm On d.Id_Expediente = dtm.Id_Expediente And d.Id_documento = dtm.Id_documento ")

            ' CDate parses the strings with the current culture, and an unparseable value throws,
            ' which ends in LogSavedException. Both bounds are exclusive, so a visado exactly at
            ' either instant is left out.
            sSQL.Append(" Where d.Fecha_Visado > " & Database("DBCentral").QueryLiteral.FromDateTime(CDate(sFechaInicial)))
            sSQL.Append(" And d.Fecha_Visado < " & Database("DBCentral").QueryLiteral.FromDateTime(CDate(sFechaFinal)))
            ' sQuery is placed inside IN ( ... ) unchanged, so it has to be a comma-separated list
            ' or a subquery returning workflow object ids. Unlike dbCmdSelectHayDocumento, this
            ' builder has no branch for an empty sQuery.
            sSQL.Append(" And d.Id_Objeto_Unico_Workflow In (" & sQuery)
            sSQL.Append(") ORDER BY e.Id_Expediente, d.Id_Documento")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Counts matching documents of the expediente. An iIdDocumento of 0 or less drops the document
    ''' filter, and an empty sQuery drops the workflow filter. For example (10, 0, "") counts every
    ''' document of expediente 10, while (10, 2, "7,8") counts document 2 only if its workflow
    ''' object is 7 or 8.
    ''' </summary>
    Friend Function dbCmdSelectHayDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sQuery As String) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sSQL = New StringBuilder
            sSQL.Append("Select COUNT(*) ")
            sSQL.Append("FROM Documentos ")
            sSQL.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            If iIdDocumento > 0 Then
                sSQL.Append(" And Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            End If
            If sQuery <> "" Then sSQL.Append(" And Id_Objeto_Unico_Workflow In (" & sQuery & ")")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function
#Region "SEIAUTORIZACIONES"

    ''' <summary>
    ''' Comprueba que existe ya autorización previa sobre el documento.
    ''' </summary>
    Friend Function dbCmdSelectAutorizacionesDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sSQL = New StringBuilder()

            ' Only granted rows (Autorizacion = 1) are returned, newest Ultima_Modificacion_Fecha
            ' first, so the first row read is the latest authorization for the document.
            sSQL.Append("Select Id_Expediente, Id_Documento, Id_Colegiado, Autorizacion, Ultima_Modificacion_Fecha ")
            sSQL.Append("FROM SEI_Autorizaciones ")
            sSQL.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" And Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sSQL.Append(" And Autorizacion = 1")
            sSQL.Append(" ORDER BY Ultima_Modificacion_Fecha DESC")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Returns granted authorizations for many documents at once. sFiltroDocumentos becomes the
    ''' whole WHERE condition before " And Autorizacion = 1", so it must be non-empty. Because AND
    ''' binds tighter than OR, a filter with OR alternatives needs its own parentheses: "A OR B"
    ''' would only apply the Autorizacion check to B.
    ''' </summary>
    Friend Function dbCmdSelectAutorizacionesDeDocumentos(ByVal sFiltroDocumentos As String) As IDbCommand

        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sSQL = New StringBuilder()

            sSQL.Append("Select Id_Expediente, Id_Documento, Id_Colegiado, Autorizacion, Ultima_Modificacion_Fecha ")
            sSQL.Append(" FROM SEI_Autorizaciones ")
            sSQL.Append(" WHERE ")
            sSQL.Append(" " & sFiltroDocumentos & "")
            sSQL.Append(" And Autorizacion = 1")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' Comprueba que existe ya autorización previa sobre el documento del colegiado.
    ''' </summary>
    Friend Function dbCmdSelectSEIAutorizacionesDocumentoColegiado(ByVal iIdColegiado As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sSQL = New StringBuilder()

            ' Unlike the two queries above, this has no Autorizacion condition, so it finds the
            ' colegiado's row whether access is currently granted or withdrawn. A returned row is
            ' the one dbCmdUpdateSEIAutorizacionDocumento below would change.
            sSQL.Append("Select * ")
            sSQL.Append("FROM SEI_Autorizaciones ")
            sSQL.Append("WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" And Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sSQL.Append(" And Id_Colegiado = " & Database("DBCentral").QueryLiteral.FromNumber(iIdColegiado))

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Overwrites Autorizacion for the row keyed by expediente, document and colegiado. The audit
    ''' fragment follows the assignment in the SET list, and if no row has that key the command
    ''' changes nothing.
    ''' </summary>
    Friend Function dbCmdUpdateSEIAutorizacionDocumento(ByVal iIdColegiado As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iAutorizacion As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim sSQL As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sSQL = New StringBuilder

            Dim sIdValues As String = ""
            If Audit.IsAuditColumnsPresent Then sIdValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            sSQL.Append("Update SEI_Autorizaciones Set ")
            sSQL.Append("Autorizacion = " & Database("DBCentral").QueryLiteral.FromNumber(iAutorizacion))
            sSQL.Append(sIdValues)
            sSQL.Append(" WHERE Id_Expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" And Id_Documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sSQL.Append(" And Id_Colegiado = " & Database("DBCentral").QueryLiteral.FromNumber(iIdColegiado))

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function


#End Region

End Module
