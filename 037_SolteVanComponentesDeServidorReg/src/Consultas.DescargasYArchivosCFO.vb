' Builds SQL commands against the "DBCentral" database without running them. The commands cover
' document authorizations, the download log, user activity entries and lookups of file types and
' attached files. Each function assembles the statement in a StringBuilder and turns its arguments
' into SQL text through that database's QueryLiteral helper. It then returns the IDbCommand from
' NewCommand, which the caller must execute and dispose. The download log has a cycle: rows are
' inserted with Notificado 0, the notice query reads first downloads still at 0, and the update
' sets them to 1. Any error while building is logged and rethrown as LogSavedException.
#Region "Imports"

Imports System.Text
Imports System.Data.SqlTypes
Imports SolteVan.ComponentesDeServidor.AccesoADatos.ConstantesAccesoADatos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.TiposFirma
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.FuncionesSentencias
Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.Security.Cryptography
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.FuncionesBase64
Imports SolteVan.ComponentesDeServidor.FuncionesDePago
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Sentencias
Imports Generic
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Sentencias.TiposDatos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Estructura.TareasSistemaYProgramadas
Imports SolteVan.ComponentesDeServidor.Interfaces
Imports System.Reflection

#End Region

Partial Public Module Consultas


    ''' <summary>
    ''' Inserta la autorización de un documento.
    ''' </summary>
    Public Function dbCmdInsertSEIAutorizacionDocumento(ByVal iIdColegiado As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iAutorizacion As Integer, ByVal oAuditValues() As Object) As System.Data.IDbCommand
        ' Builds one INSERT into SEI_Autorizaciones for a colegiado, expediente and documento,
        ' storing iAutorizacion as given; nothing is executed here.
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim sZonaAuditCol As String = ""
        Dim sZonaAuditVal As String = ""
        Try
            ' Audit columns are added only when the audit subsystem reports them present;
            ' otherwise both fragments stay empty and only the four business columns are written.
            ' The column fragment ends the column list and the value fragment ends the VALUES
            ' list, so both must come from the same audit configuration and match in count and
            ' order for the INSERT to be valid.
            If Databases.Audit.IsAuditColumnsPresent Then
                sZonaAuditCol = Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sZonaAuditVal = Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            ' 835 is only the starting capacity; the builder grows if the audit fragments make the
            ' text longer.
            sSql = New StringBuilder(835)
            sSql.Append("INSERT INTO SEI_Autorizaciones ( ")
            sSql.Append("Id_Colegiado, Id_Expediente, Id_Documento, Autorizacion ")
            ' The column list is closed here, after any audit columns, and "VALUES" is appended
            ' straight after the parenthesis.
            sSql.Append(String.Concat(" ", sZonaAuditCol, ")"))
            sSql.Append("VALUES ( ")
            ' Every value goes through the DBCentral literal helper, the same database that
            ' creates the command, so literal formatting matches the target connection.
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            sSql.Append(" , ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSql.Append(" , ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sSql.Append(" , ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iAutorizacion))
            sSql.Append(String.Concat(" ", sZonaAuditVal))
            sSql.Append(") ")

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' Clearing the builder only drops the local reference; there is nothing else to
            ' release.
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Lists download log rows for one expediente and documento, oldest first. Passing -1 as
    ''' iIdAgente removes the agent condition and returns the downloads of every agent.
    ''' </summary>
    Friend Function dbCmdSelectDescargasDocumento(ByVal iIdExpediente As Integer, _
                                                  ByVal iIdDocumento As Integer, _
                                                  ByVal iIdAgente As Integer) As System.Data.IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            sSql.Append("Select Id_Agente, Id_Expediente, Id_Documento, Fecha_Descarga, Ordinal_Descarga, Notificado ")
            sSql.Append("FROM SEI_Log_Descargas ")
            sSql.Append(String.Concat("WHERE Id_Expediente = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente)))
            sSql.Append(String.Concat(" And Id_Documento = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento)))
            ' Example: with iIdExpediente 7, iIdDocumento 3 and iIdAgente -1, the WHERE holds only
            ' the expediente and documento conditions. With iIdAgente 5 it also gets "And
            ' Id_Agente =" followed by the literal for 5, placed before the ORDER BY.
            If iIdAgente <> -1 Then
                sSql.Append(String.Concat(" And Id_Agente = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdAgente)))
            End If
            sSql.Append(" ORDER BY Fecha_Descarga ASC")

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns the highest Ordinal_Descarga stored for one agent, expediente and documento. Unlike
    ''' the listing above, the agent condition is always added, so -1 is matched as an ordinary id.
    ''' An aggregate without GROUP BY yields one row even when nothing matches, holding NULL, so the
    ''' reader must handle a null value before treating it as a number.
    ''' </summary>
    Friend Function dbCmdSelectMaxDescargaDocumento(ByVal iIdExpediente As Integer, _
                                                    ByVal iIdDocumento As Integer, _
                                                    ByVal iIdAgente As Integer) As System.Data.IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            sSql.Append("Select MAX(Ordinal_Descarga) ")
            sSql.Append("FROM SEI_Log_Descargas ")
            sSql.Append(String.Concat("WHERE Id_Expediente = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente)))
            sSql.Append(String.Concat(" And Id_Documento = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento)))
            sSql.Append(String.Concat(" And Id_Agente = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdAgente)))


            ' The statement has no ORDER BY because MAX already reduces the result to a single
            ' value.
            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Log de descargas del documento.
    ''' </summary>
    Public Function dbCmdInsertSEILogDescargas(ByVal iIdAgente As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iOrdinal As Integer, ByVal oAuditvalues() As Object) As System.Data.IDbCommand
        ' Writes one download row. The ordinal is stored exactly as passed, so the numbering per
        ' agent and document is up to the caller; dbCmdSelectMaxDescargaDocumento reads the
        ' current highest value from the same column.
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim sZonaAuditCol As String = ""
        Dim sZonaAuditVal As String = ""
        Try
            If Databases.Audit.IsAuditColumnsPresent Then
                sZonaAuditCol = Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sZonaAuditVal = Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditvalues)
            End If
            sSql = New StringBuilder(835)
            sSql.Append("INSERT INTO SEI_Log_Descargas ( ")
            sSql.Append("Id_Agente, Id_Expediente, Id_Documento, Fecha_Descarga, Ordinal_Descarga, Notificado ")
            sSql.Append(String.Concat(" ", sZonaAuditCol, ")"))
            sSql.Append("VALUES ( ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdAgente))
            sSql.Append(" , ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSql.Append(" , ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sSql.Append(" , ")
            ' The download time comes from the database server's getdate(), not from the
            ' application clock.
            sSql.Append("getdate()")
            sSql.Append(" , ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iOrdinal))
            ' Notificado always starts at 0. The notice query picks only rows at 0, and
            ' dbCmdUpdateSEINotificadoDescargaDocumento later sets them to 1.
            sSql.Append(" , 0 ")
            sSql.Append(String.Concat(" ", sZonaAuditVal))
            sSql.Append(") ")

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Log de actividad de los usuarios.
    ''' </summary>
    Public Function dbCmdInsertSEILogActividad(ByVal iIdAgente As Integer, ByVal iExito As Integer, ByVal sClase As String, _
                                               ByVal sMetodo As String, ByVal sXmlRequest As String, ByVal sXmlResponse As String, _
                                                ByVal oAuditValues() As Object) As System.Data.IDbCommand
        ' Records one user activity entry: agent, success flag, class and method names, and the
        ' request and response XML. The four strings are rendered as string literals by
        ' FromString, while the agent and flag go through FromNumber.
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim sZonaAuditCol As String = ""
        Dim sZonaAuditVal As String = ""
        Try
            If Databases.Audit.IsAuditColumnsPresent Then
                sZonaAuditCol = Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sZonaAuditVal = Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            sSql = New StringBuilder(835)
            sSql.Append("INSERT INTO SEI_Log_Actividad ( ")
            sSql.Append("Id_Agente, Exito, Clase, Metodo, Xml_Request, Xml_Response ")
            sSql.Append(String.Concat(" ", sZonaAuditCol, ")"))
            sSql.Append("VALUES ( ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdAgente))
            sSql.Append(" , ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iExito))
            sSql.Append(" , ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromString(sClase))
            sSql.Append(" , ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromString(sMetodo))
            sSql.Append(" , ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromString(sXmlRequest))
            sSql.Append(" , ")
            sSql.Append(Databases.DataBase.Item("DBCentral").QueryLiteral.FromString(sXmlResponse))
            sSql.Append(String.Concat(" ", sZonaAuditVal))
            sSql.Append(") ")

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Finds downloads that still need a notice. It reads SEI_Log_Descargas rows with
    ''' Ordinal_Descarga 1 and Notificado 0 whose agent has avisos_activos set to 1. Each row is
    ''' joined to its document, the document's colegiados and the agent's description. So a document
    ''' linked to three colegiados with two matching download rows yields six rows.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosDocumentosDescargadosAdministracionParaAviso() As System.Data.IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            sSql.Append("Select ARQ_Colegiados.Id_Colegiado As Id_Colegiado_Actual, ARQ_Colegiados.Id_Entidad As id_entidad, SEI_Log_Descargas.Id_Expediente, ")
            sSql.Append("Documentos.Id_Objeto_Unico_Avisable, SEI_Log_Descargas.Fecha_Descarga, SEI_Agentes_Externos.Descripcion, SEI_Log_Descargas.Id_Documento ")
            sSql.Append("FROM Documentos ")
            sSql.Append("INNER JOIN Documentos_Colegiados On Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente And ")
            sSql.Append("Documentos.Id_Documento = Documentos_Colegiados.Id_Documento ")
            sSql.Append("INNER JOIN ARQ_Colegiados On Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado ")
            sSql.Append("INNER JOIN SEI_Log_Descargas On Documentos.Id_Expediente = SEI_Log_Descargas.Id_Expediente And ")
            sSql.Append("Documentos.Id_Documento = SEI_Log_Descargas.Id_Documento ")
            sSql.Append("INNER JOIN SEI_Agentes_Externos On SEI_Log_Descargas.Id_Agente = SEI_Agentes_Externos.Id_Agente ")
            ' Only rows stored with ordinal 1 are considered, so download rows with higher
            ' ordinals never reach the notice step, whatever their Notificado value.
            sSql.Append("WHERE (SEI_Log_Descargas.Ordinal_Descarga = 1) And (SEI_Log_Descargas.Notificado = 0) ")
            sSql.Append(" And (SEI_Agentes_Externos.avisos_activos=1)  ")
            ' Ordering by expediente and documento keeps all rows of one document together,
            ' matching the per-document granularity of the notified update.
            sSql.Append("ORDER BY Documentos.Id_Expediente, Documentos.Id_Documento")

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Marks download rows as notified. The WHERE covers every agent and every ordinal for the
    ''' expediente and documento, so one call removes the whole document from the notice query at
    ''' once, including rows of agents with avisos_activos 0.
    ''' </summary>
    Friend Function dbCmdUpdateSEINotificadoDescargaDocumento(ByVal iIdExpediente As Integer, _
                                                              ByVal iIdDocumento As Integer, _
                                                              ByVal oAuditValues() As Object) As System.Data.IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            Dim s As String = ""
            ' An update fragment is used because existing rows are changed. It is appended right
            ' after "Notificado = 1 " and before WHERE, so it becomes part of the SET list.
            If Databases.Audit.IsAuditColumnsPresent Then
                s = Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If
            sSql.Append("Update SEI_Log_Descargas Set ")
            sSql.Append("Notificado = 1 ")
            sSql.Append(s)
            sSql.Append(String.Concat(" WHERE Id_Expediente = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente)))
            sSql.Append(String.Concat(" And Id_Documento = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento)))

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Envio a administración de un documento.
    ''' </summary>
    Public Function dbCmdSelectEnvioAdministracionDocumento(ByVal iIdObjetoWorkflow As Integer) As Data.IDbCommand
        ' Reads Envio_Administracion with Id_Expediente and Id_Documento for the documents whose
        ' ID_OBJETO_UNICO_WORKFLOW equals the given id, so a caller can go from a workflow object
        ' to its document.
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder
            sSql.Append("Select ")
            sSql.Append("Envio_Administracion, Id_Expediente, Id_Documento FROM ")
            sSql.Append("DOCUMENTOS ")
            sSql.Append("WHERE ")
            sSql.Append("ID_OBJETO_UNICO_WORKFLOW  = " & iIdObjetoWorkflow & " ")

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' Obtiene los tipos de estatus de diligencia.
    ''' </summary>
    Public Function dbCmdSelectTiposEstatusDiligencias(ByVal iIdIdioma As Integer) As System.Data.IDbCommand
        ' Lists active diligence statuses with their text in one language. Fecha_Final IS NULL
        ' keeps only statuses with no end date, and the inner join drops statuses with no row for
        ' iIdIdioma. There is no ORDER BY, so row order is left to the database.
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            sSql.Append("Select ted.Id_Estatus_Diligencia, tedi.Estatus ")
            sSql.Append("FROM TIPOS_Estatus_Diligencias ted ")
            sSql.Append("INNER JOIN TIPOS_Estatus_Diligencias_Idiomas tedi On ted.Id_Estatus_Diligencia = tedi.Id_Estatus_Diligencia ")
            sSql.Append(String.Concat("WHERE tedi.Id_Idioma = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma)))
            sSql.Append(" And ted.Fecha_Final Is NULL")

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Obtiene los tipos de files CFO.
    ''' </summary>
    ''' <remarks>Excluye los que se han invalidado.</remarks>
    Public Function dbCmdSelectTiposArchivosCFO(ByVal iIdIdioma As Integer) As System.Data.IDbCommand
        ' Same pattern for CFO file types: only types without Fecha_Final and with a name in the
        ' requested language. Rows come back ordered by the Orden column, together with the
        ' Obligatorio_TORTAFEN and Obligatorio_BELLAREX columns.
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            sSql.Append("Select tac.Id_Tipo_Archivo_CFO, taci.Nombre, tac.Obligatorio_TORTAFEN, tac.Obligatorio_BELLAREX, tac.Orden ")
            sSql.Append("FROM TIPOS_Archivos_CFO tac ")
            sSql.Append("INNER JOIN TIPOS_Archivos_CFO_Idiomas taci On tac.Id_Tipo_Archivo_CFO = taci.Id_Tipo_Archivo_CFO ")
            sSql.Append(String.Concat("WHERE taci.Id_Idioma = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma)))
            sSql.Append(" And tac.Fecha_Final Is NULL ")
            sSql.Append(" ORDER BY tac.Orden")

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Tabla de clasificadores de categorías de archivos.
    ''' </summary>
    Public Function dbCmdSelectTiposArchivosCategorias(ByVal iIdIdioma As Integer, ByVal iIdTipoCategorias As TiposCategoriasArchivos) As System.Data.IDbCommand
        ' Category file types for one language and one category. The language table is joined on
        ' Id_Tipo_Archivo alone, so the category is filtered on both tables. Without the second
        ' condition, translations of a type id reused in another category would also match and
        ' duplicate the rows.
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            sSql.Append("Select tac.Id_Tipo_Archivo, taci.Nombre, tac.Obligatorio_TORTAFEN, tac.Obligatorio_BELLAREX, tac.Orden ")
            sSql.Append("FROM TIPOS_Archivos_Categorias tac ")
            sSql.Append("INNER JOIN TIPOS_Archivos_Categorias_Idiomas taci On tac.Id_Tipo_Archivo = taci.Id_Tipo_Archivo ")
            sSql.Append(String.Concat("WHERE taci.Id_Idioma = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma)))
            sSql.Append(" And tac.Fecha_Final Is NULL ")
            ' The enum is converted to its Integer value before FromNumber, so the SQL compares
            ' the category column with the enum's numeric value.
            sSql.Append(String.Concat(" And tac.Id_Tipo_Archivo_Categoria = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(CType(iIdTipoCategorias, Integer))))
            sSql.Append(String.Concat(" And taci.Id_Tipo_Archivo_Categoria = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(CType(iIdTipoCategorias, Integer))))
            sSql.Append(" ORDER BY tac.Orden")

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Archivos asociados al expediente/documento.
    ''' </summary>
    Public Function dbCmdSelectArchivosCFO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand
        ' Lists every file in CFO_Archivos for one expediente and documento with its path, CFO
        ' type and creation date, in no set order.
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            sSql.Append("Select Id_Archivo, Ruta, Id_Tipo_Archivo_CFO, Fecha_Alta ")
            sSql.Append("FROM CFO_Archivos ")
            sSql.Append(String.Concat("WHERE Id_Expediente = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente)))
            sSql.Append(String.Concat(" And Id_Documento = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento)))

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Archivos asociados al expediente/documento.
    ''' </summary>
    Public Function dbCmdSelectArchivosCategorias(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoCategoria As TiposCategoriasArchivos) As System.Data.IDbCommand
        ' Convenience overload: passing an empty clasificador tells the full overload to leave out
        ' the clasificador condition.
        Try
            Return dbCmdSelectArchivosCategorias(iIdExpediente, iIdDocumento, iIdTipoCategoria, "")
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Lists category files for an expediente and one category, which is always required. An
    ''' iIdDocumento of -1 widens the search to every document of the expediente, and an empty
    ''' sClasificador skips that condition. For example, iIdExpediente 10, iIdDocumento -1 and ""
    ''' produce only the expediente and category conditions.
    ''' </summary>
    Public Function dbCmdSelectArchivosCategorias(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoCategoria As TiposCategoriasArchivos, ByVal sClasificador As String) As System.Data.IDbCommand

        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            sSql.Append("Select Id_Archivo, Ruta, Id_Tipo_Archivo, Fecha_Alta, id_almacen ")
            sSql.Append("FROM Archivos_Categorias ")
            sSql.Append(String.Concat("WHERE Id_Expediente = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente)))
            If iIdDocumento <> -1 Then sSql.Append(String.Concat(" And Id_Documento = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento)))
            sSql.Append(String.Concat(" And Id_Tipo_Archivo_Categoria = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(CType(iIdTipoCategoria, Integer))))
            ' In Visual Basic, Nothing compares equal to "" with <>, so a Nothing clasificador
            ' also leaves the condition out.
            If sClasificador <> "" Then sSql.Append(String.Concat(" And clasificador = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromString(sClasificador)))

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' This overload filters by file type instead of clasificador. An iIdTipoArchivo of -1 leaves
    ''' the type condition out, and any other value is compared with id_tipo_archivo as its integer
    ''' value. Because the fourth parameter types differ, a String argument selects the previous
    ''' overload and a TiposArchivosCFO value selects this one.
    ''' </summary>
    Public Function dbCmdSelectArchivosCategorias(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoCategoria As TiposCategoriasArchivos, ByVal iIdTipoArchivo As TiposArchivosCFO) As System.Data.IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            sSql.Append("Select Id_Archivo, Ruta, Id_Tipo_Archivo, Fecha_Alta, id_almacen ")
            sSql.Append("FROM Archivos_Categorias ")
            sSql.Append(String.Concat("WHERE Id_Expediente = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente)))
            If iIdDocumento <> -1 Then sSql.Append(String.Concat(" And Id_Documento = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento)))
            sSql.Append(String.Concat(" And Id_Tipo_Archivo_Categoria = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(CType(iIdTipoCategoria, Integer))))
            If iIdTipoArchivo <> -1 Then sSql.Append(String.Concat(" And id_tipo_archivo = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(CType(iIdTipoArchivo, Integer))))
            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Lists the category files assigned to one colegiado on a document. Joining
    ''' Documentos_Colegiados_Archivos on expediente, documento and archivo keeps only files linked
    ''' to a colegiado. Joining TIPOS_Archivos_Categorias on both type and category supplies Nombre,
    ''' returned as Tipo_Archivo. The document id is always filtered here, so -1 is not a wildcard
    ''' as it is in dbCmdSelectArchivosCategorias.
    ''' </summary>
    Public Function dbCmdSelectColegiadosArchivosCategorias(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdTipoCategoria As TiposCategoriasArchivos) As System.Data.IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            sSql.Append("Select Documentos_Colegiados_Archivos.Id_Archivo, Ruta, Archivos_Categorias.Id_Tipo_Archivo, Fecha_Alta, Archivos_Categorias.id_estructura, Archivos_Categorias.Id_Expediente, Archivos_Categorias.Id_Documento, Nombre As Tipo_Archivo, id_almacen ")
            sSql.Append("From Archivos_Categorias INNER Join  ")
            sSql.Append(" Documentos_Colegiados_Archivos On Archivos_Categorias.Id_Expediente = Documentos_Colegiados_Archivos.Id_Expediente And Archivos_Categorias.Id_Documento = Documentos_Colegiados_Archivos.Id_Documento And ")
            sSql.Append(" Archivos_Categorias.Id_Archivo = Documentos_Colegiados_Archivos.Id_Archivo INNER Join ")
            sSql.Append(" TIPOS_Archivos_Categorias On Archivos_Categorias.Id_Tipo_Archivo = TIPOS_Archivos_Categorias.Id_Tipo_Archivo And ")
            sSql.Append(" Archivos_Categorias.Id_Tipo_Archivo_Categoria = TIPOS_Archivos_Categorias.Id_Tipo_Archivo_Categoria ")
            sSql.Append(String.Concat(" WHERE Documentos_Colegiados_Archivos.Id_Expediente = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente)))
            sSql.Append(String.Concat(" And Documentos_Colegiados_Archivos.Id_Documento = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento)))
            sSql.Append(String.Concat(" And Archivos_Categorias.Id_Tipo_Archivo_Categoria = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(CType(iIdTipoCategoria, Integer))))
            sSql.Append(String.Concat(" And Id_Colegiado = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado)))

            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Overload of dbCmdSelectArchivosCFO that adds each file's type name in one language. The join
    ''' uses Id_Tipo_Archivo_CFO only, and the Id_idioma condition narrows it to the requested
    ''' language. A file whose type has no name in that language is dropped by the inner join.
    ''' </summary>
    Public Function dbCmdSelectArchivosCFO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Integer) As System.Data.IDbCommand
        Dim sSql As StringBuilder
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Try
            sSql = New StringBuilder()
            sSql.Append("Select Id_Archivo, Ruta, CFO_Archivos.Id_Tipo_Archivo_CFO, Fecha_Alta, Nombre ")
            sSql.Append("FROM CFO_Archivos INNER JOIN Tipos_Archivos_CFO_Idiomas On CFO_Archivos.Id_Tipo_Archivo_CFO=Tipos_Archivos_CFO_Idiomas.Id_Tipo_Archivo_CFO ")
            sSql.Append("WHERE ")
            sSql.Append(String.Concat("  Id_Expediente = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente)))
            sSql.Append(String.Concat(" And Id_Documento = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento)))
            sSql.Append(String.Concat(" And Id_idioma = ", Databases.DataBase.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma)))
            dbCmd = Databases.DataBase.Item("DBCentral").NewCommand(sSql.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sSql = Nothing
        End Try

        Return dbCmd
    End Function

End Module
