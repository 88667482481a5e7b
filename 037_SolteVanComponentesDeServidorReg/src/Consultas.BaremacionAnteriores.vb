' Builds, but does not run, the SQL commands that read, update, insert and delete fee-scale
' (baremacion) data on the "DBCentral" connection for one expediente and one document. Several
' reads come in a SQL Server variant and an OleDb variant, and a Friend dispatcher picks between
' them from CurrentDBProvider. Most reads look either at the given document or at every document
' of the same expediente with a lower id_documento (the "Anteriores" queries). Each builder puts
' values into the SQL text through QueryLiteral and returns an IDbCommand that the caller must
' execute and dispose. Any failure is logged here and rethrown as LogSavedException.
Imports System.Data.SqlClient
Imports Generic
Imports Generic.CadenaString
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports SolteVan.Constantes
Imports SolteVan.Utilidades
Imports System.Data
Imports System.Text

Partial Public Module Consultas

#Region "Selects"


#Region "Datos Opcionales"

    ''' <summary>
    ''' Returns the command that totals Mc for the given document alone, grouped by the sign of
    ''' superficie. Any provider other than SqlServer gets the OleDb variant, whose Mc column is
    ''' formatted text rather than a decimal.
    ''' </summary>
    Friend Function dbCmdSelectBaremacionEdificacionMcs(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Try
            ' The provider is read on every call, so the choice always follows the DBCentral
            ' configuration in force at that moment.
            If Generic.Databases.Database.Item("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                dbCmdSelectBaremacionEdificacionMcs = dbCmdSelectBaremacionEdificacionMCsSqlServer(iIdExpediente, iIdDocumento)
            Else
                dbCmdSelectBaremacionEdificacionMcs = dbCmdSelectBaremacionEdificacionMCsOleDb(iIdExpediente, iIdDocumento)
            End If

        Catch ex As Exception
            ' A failure inside the chosen builder reaches this Catch as a LogSavedException, and
            ' that is logged as well before a new LogSavedException is thrown, so callers never
            ' see the original exception type.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same dispatch as dbCmdSelectBaremacionEdificacionMcs, but it returns the totals of every
    ''' earlier document of the expediente, one group per document, tipo de superficie and sign.
    ''' </summary>
    Friend Function dbCmdSelectBaremacionEdificacionMcsAnteriores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Try
            If Generic.Databases.Database.Item("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                dbCmdSelectBaremacionEdificacionMcsAnteriores = dbCmdSelectBaremacionEdificacionMCsAnterioresSqlServer(iIdExpediente, iIdDocumento)
            Else
                dbCmdSelectBaremacionEdificacionMcsAnteriores = dbCmdSelectBaremacionEdificacionMCsAnterioresOleDb(iIdExpediente, iIdDocumento)
            End If

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' SQL Server form of the per-document Mc total. Rows for the document are grouped by
    ''' id_tipo_superficie and by the sign of superficie, so positive and negative surfaces are
    ''' summed apart. For example, rows with ct=1, cu=1.5, numero_plantas=2 and superficie 100 and
    ''' -40 give two rows: Signo 1 with Mc 300.00 and Signo -1 with Mc -120.00.
    ''' </summary>
    Public Function dbCmdSelectBaremacionEdificacionMCsSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As System.Data.IDbCommand
        Try
            ' The number is only the builder's initial capacity. The text can grow past it.
            sbSQL = New StringBuilder(293)
            ' ISNULL turns a group whose products are all NULL into 0, and the decimal(12,2)
            ' conversion rounds Mc to two decimals. A superficie of 0 forms its own group with
            ' Signo 0.
            sbSQL.Append("SELECT id_Expediente,id_Documento,id_tipo_superficie,sign(superficie) as Signo,convert(decimal(12,2),ISNULL(sum( ct*cu*numero_plantas*superficie),0))  AS Mc ")
            sbSQL.Append("FROM documentos_superficies_baremar ")
            '
            'where
            sbSQL.Append("WHERE ")
            ' FromNumber renders the id as a literal for the DBCentral dialect. The values go into
            ' the SQL text itself, not into command parameters.
            sbSQL.Append(" id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(" AND id_documento = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' Rows that carry a Fecha_Eliminacion are left out of every total.
            sbSQL.Append(" AND Fecha_Eliminacion is null")
            ' The GROUP BY must repeat sign(superficie) exactly as it appears in the SELECT list,
            ' or the Signo column would not be allowed in an aggregate query.
            sbSQL.Append(" group by id_Expediente,id_Documento,id_tipo_superficie,sign(superficie) ")
            '
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())
            '
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' OleDb form of the same total. Here sgn replaces sign, and Mc is produced by format with the
    ''' '#,##0.00' pattern. A caller reading Mc therefore gets text and must convert it before doing
    ''' arithmetic.
    ''' </summary>
    Public Function dbCmdSelectBaremacionEdificacionMCsOleDb(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As System.Data.IDbCommand
        Try
            sbSQL = New StringBuilder(293)
            ' The iif chooses between the literal '0' and the formatted sum, with a condition
            ' built from format(isnull(sum(...))). The expression spans this line and the next, so
            ' the two Append calls must stay together.
            sbSQL.Append("SELECT id_Expediente,id_documento,id_tipo_superficie,sgn(superficie) as Signo,iif( format (isnull( sum ( [ct]*[cu]*[numero_plantas]*[superficie] ")
            sbSQL.Append(" )) , '#,##0.00' ),'0', format ( sum ( [ct]*[cu]*[numero_plantas]*[superficie]) ,'#,##0.00' ) ) AS Mc ")
            sbSQL.Append("FROM documentos_superficies_baremar ")
            '
            'where
            sbSQL.Append("WHERE ")
            sbSQL.Append(" id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(" AND id_documento = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSQL.Append(" AND Fecha_Eliminacion is null")
            ' Grouping is on sgn(superficie) to match the SELECT list, as in the SQL Server
            ' variant.
            sbSQL.Append(" group by id_Expediente,id_Documento,id_tipo_superficie,sgn(superficie) ")
            '
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())
            '
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Identical to the SQL Server per-document total, except that it filters on id_documento less
    ''' than the given document. With iIdDocumento = 5 it returns groups for documents 1 to 4 of
    ''' that expediente, for those that exist.
    ''' </summary>
    Public Function dbCmdSelectBaremacionEdificacionMCsAnterioresSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As System.Data.IDbCommand
        Try
            sbSQL = New StringBuilder(293)
            sbSQL.Append("SELECT id_Expediente,id_Documento,id_tipo_superficie,sign(superficie) as Signo,convert(decimal(12,2),ISNULL(sum( ct*cu*numero_plantas*superficie),0))  AS Mc ")
            sbSQL.Append("FROM documentos_superficies_baremar ")
            '
            'where
            sbSQL.Append("WHERE ")
            sbSQL.Append(" id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' A strict less-than leaves out the given document itself. Its own totals come from
            ' the non-Anteriores query.
            sbSQL.Append(" AND id_documento < " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSQL.Append(" AND Fecha_Eliminacion is null")
            sbSQL.Append(" group by id_Expediente,id_Documento,id_tipo_superficie,sign(superficie) ")
            '
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())
            '
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' OleDb variant of the earlier-documents total. Mc again comes back as formatted text.
    ''' </summary>
    Public Function dbCmdSelectBaremacionEdificacionMCsAnterioresOleDb(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As System.Data.IDbCommand
        Try
            sbSQL = New StringBuilder(293)
            sbSQL.Append("SELECT id_Expediente,id_documento,id_tipo_superficie,sgn(superficie) as Signo,iif( format (isnull( sum ( [ct]*[cu]*[numero_plantas]*[superficie] ")
            sbSQL.Append(" )) , '#,##0.00' ),'0', format ( sum ( [ct]*[cu]*[numero_plantas]*[superficie]) ,'#,##0.00' ) ) AS Mc ")
            sbSQL.Append("FROM documentos_superficies_baremar ")
            '
            'where
            sbSQL.Append("WHERE ")
            sbSQL.Append(" id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' The same strict less-than filter as the SQL Server variant, so both providers return
            ' the same set of documents.
            sbSQL.Append(" AND id_documento < " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSQL.Append(" AND Fecha_Eliminacion is null")
            sbSQL.Append(" group by id_Expediente,id_Documento,id_tipo_superficie,sgn(superficie) ")
            '
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())
            '
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Reads the stored Mc_Positivo (exposed as Mc) and PMb of every earlier document of the
    ''' expediente, straight from baremacion with no provider switch.
    ''' </summary>
    Public Function dbCmdSelectBaremacionPresupuestosAnteriores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder(290)
            '(eliminada referencia a tablas tipos_baremacion_presupuestos, la informacion del tipo baremacion est en baremacion)  &&
            sbSQL.Append("SELECT id_expediente , id_documento , Mc_Positivo as Mc,PMb  ")
            ' Only the baremacion table is read. Documents that have no baremacion row do not
            ' appear.
            sbSQL.Append("FROM baremacion ")
            '
            sbSQL.Append(" WHERE id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(" AND id_documento < " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' id_documento = id_documento_incluido keeps only each document's own row and drops
            ' the rows it holds for other documents it includes.
            sbSQL.Append(" AND id_documento=id_documento_incluido ")
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns the full baremacion detail of earlier documents, together with the module name and
    ''' the expediente code.
    ''' </summary>
    Public Function dbCmdSelectBaremacionDocumentosPresupuestosAnteriores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder(448)
            '(eliminada referencia a tablas tipos_baremacion_presupuestos, la informacion del tipo baremacion est en baremacion)  &&
            sbSQL.Append("SELECT d.id_expediente , e.Expediente_Codigo, d.id_documento , d.Fecha_Entrada , Fecha_Visado,id_tipo_baremacion, Mc_Positivo, Mc_Negativo , Mc_Anterior, b.id_modulo, Modulo,Ca,Ca_anual,PMb , Pmb_Entrada,Pmb_Aplicacion, C  ") 'campos a devolver
            ' The comma-separated tables are inner joins through the WHERE conditions below. An
            ' earlier document lacking a documentos row, a tipos_baremacion_modulos row for its
            ' id_modulo, or an expedientes row is therefore absent from the result.
            sbSQL.Append(" FROM baremacion b , documentos d , tipos_baremacion_modulos t, expedientes e") 'tablas intervinientes
            sbSQL.Append(" WHERE d.id_expediente = b.id_expediente And d.id_documento = b.id_documento ")
            sbSQL.Append(" and t.id_modulo = b.id_modulo ")
            sbSQL.Append(" AND e.id_expediente = d.id_expediente ")
            sbSQL.Append(" AND d.id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(" AND d.id_documento < " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' As in dbCmdSelectBaremacionPresupuestosAnteriores, only each document's own
            ' baremacion row is kept.
            sbSQL.Append(" AND b.id_documento=b.id_documento_incluido ")
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns the baremacion rows that the given document itself holds for other documents it
    ''' includes, using the same column set and joins as the earlier-documents detail, minus the
    ''' expediente code.
    ''' </summary>
    Public Function dbCmdSelectBaremacionPresupuestosDocumentosIncluidos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder(448)
            '(eliminada referencia a tablas tipos_baremacion_presupuestos, la informacion del tipo baremacion est en baremacion)   &&
            sbSQL.Append("SELECT d.id_expediente , d.id_documento , Fecha_Entrada , Fecha_Visado,id_tipo_baremacion, Mc_Positivo, Mc_Negativo , Mc_Anterior, b.id_modulo, Modulo,Ca,Ca_anual,PMb , Pmb_Entrada,Pmb_Aplicacion, C ") 'campos a devolver
            sbSQL.Append(" FROM baremacion b , documentos d , tipos_baremacion_modulos t") 'tablas intervinientes
            sbSQL.Append(" WHERE d.id_expediente = b.id_expediente And d.id_documento = b.id_documento ")
            sbSQL.Append(" and t.id_modulo = b.id_modulo ")
            sbSQL.Append(" AND d.id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(" AND d.id_documento = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' The condition keeps only rows whose id_documento_incluido differs from the document,
            ' which makes this the complement of the own-row filter used by the other queries.
            sbSQL.Append(" AND b.id_documento <>b.id_documento_incluido ") 'Si el incluido es el propio documento
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Lists the title and the Superficie from documentos_datostecnicos for every earlier document
    ''' of the expediente, with the expediente code.
    ''' </summary>
    Public Function dbCmdSelectDocumentosSuperficiesAnteriores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder(448)
            sbSQL.Append("SELECT d.id_expediente as Id_Expediente, Expediente_Codigo,d.id_documento as Id_Documento, d.Titulo as Titulo,Superficie as Superficie") 'campos a devolver
            ' These are inner joins through the WHERE clause, so an earlier document with no
            ' documentos_datostecnicos row is missing. A document with several such rows appears
            ' once per row.
            sbSQL.Append(" FROM documentos d , documentos_datostecnicos b, expedientes e") 'tablas intervinientes
            sbSQL.Append(" WHERE e.id_expediente=d.id_expediente And d.id_expediente = b.id_expediente And d.id_documento = b.id_documento ")
            sbSQL.Append(" AND d.id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' There is no Fecha_Eliminacion filter here, unlike the surface totals.
            sbSQL.Append(" AND d.id_documento < " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Picks the provider variant of the earlier-documents phase query. The two variants join
    ''' Honorarios_Edificacion differently, so they can return different rows.
    ''' </summary>
    Friend Function dbCmdSelectBaremacionFasesAnteriores(ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer) As IDbCommand
        Try
            If Generic.Databases.Database.Item("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                dbCmdSelectBaremacionFasesAnteriores = dbCmdSelectBaremacionFasesAnterioresSqlServer(Id_Expediente, Id_Documento)
            Else
                dbCmdSelectBaremacionFasesAnteriores = dbCmdSelectBaremacionFasesAnterioresOleDB(Id_Expediente, Id_Documento)
            End If

        Catch ex As Exception
            ' Like the other dispatchers, a LogSavedException from the chosen builder is logged
            ' again here and replaced by a new LogSavedException.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Access/OleDb form of the phase query. It returns each earlier document's phases with their
    ''' Grupo, Instalacion, Porcen, C and honorarios, sorted by document and then by phase.
    ''' </summary>
    Public Function dbCmdSelectBaremacionFasesAnterioresOleDB(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder(923)
            sbSQL.Append(" SELECT DISTINCT documentos_fases_edificacion.id_expediente , documentos_fases_edificacion.id_documento , documentos_fases_edificacion.id_fase as Fase_Edificacion, documentos_fases_edificacion.Grupo,  Instalacion , Porcentaje as Porcen,  C , honorarios ")
            ' The parenthesised nesting is the form Access requires to chain more than one JOIN.
            ' Because it is an INNER JOIN to Honorarios_Edificacion, a phase with no honorarios
            ' row is left out.
            sbSQL.Append(" FROM ( Documentos_Fases_Edificacion INNER JOIN Honorarios_Edificacion ON (Documentos_Fases_Edificacion.Id_Fase = Honorarios_Edificacion.Id_Fase) ")
            sbSQL.Append(" AND (Documentos_Fases_Edificacion.Id_Documento = Honorarios_Edificacion.Id_Documento) AND (Documentos_Fases_Edificacion.Id_Expediente = Honorarios_Edificacion.Id_Expediente)) ")
            sbSQL.Append(" INNER JOIN TIPOS_Fases_Edificacion ON Honorarios_Edificacion.Id_Fase = TIPOS_Fases_Edificacion.Id_Fase ")
            ' The ids are appended as plain integers, not through QueryLiteral as in the rest of
            ' the module. The parentheses only group the two conditions.
            sbSQL.Append("WHERE ( ( ( documentos_fases_edificacion.id_expediente ) = ")
            sbSQL.Append(iIdExpediente)
            sbSQL.Append(" ")
            sbSQL.Append(") AND ( ( documentos_fases_edificacion.id_documento ) <")
            sbSQL.Append(iIdDocumento)
            sbSQL.Append(" ")
            sbSQL.Append(") ) ")
            ' The trailing semicolon ends the Access statement. The sort order lets a caller walk
            ' the phases of one document before moving on to the next.
            sbSQL.Append("ORDER BY documentos_fases_edificacion.id_documento , documentos_fases_edificacion.id_fase; ")

            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' SQL Server form of the phase query. It differs from the OleDb variant in its joins, so for
    ''' the same data it can return extra rows.
    ''' </summary>
    Public Function dbCmdSelectBaremacionFasesAnterioresSqlServer(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New StringBuilder(366)
            sbSQL.Append("SELECT DISTINCT documentos_fases_edificacion.id_expediente , documentos_fases_edificacion.id_documento , documentos_fases_edificacion.id_fase as Fase_Edificacion, documentos_fases_edificacion.Grupo,  Instalacion , Porcentaje as Porcen,  C , Honorarios ")
            sbSQL.Append(" FROM         Documentos_Fases_Edificacion INNER JOIN ")
            sbSQL.Append(" TIPOS_Fases_Edificacion ON Documentos_Fases_Edificacion.Id_Fase = TIPOS_Fases_Edificacion.Id_Fase INNER JOIN ")
            ' The INNER JOIN to Expedientes adds no columns but drops phase rows whose expediente
            ' does not exist.
            sbSQL.Append(" Expedientes ON Documentos_Fases_Edificacion.Id_Expediente = Expedientes.Id_Expediente LEFT OUTER JOIN ")
            ' The LEFT OUTER JOIN keeps a phase that has no Honorarios_Edificacion row and returns
            ' NULL in Honorarios for it, where the OleDb variant leaves such phases out. It
            ' matches on expediente, document and phase together.
            sbSQL.Append(" Honorarios_Edificacion ON Documentos_Fases_Edificacion.Id_Expediente = Honorarios_Edificacion.Id_Expediente AND  ")
            sbSQL.Append(" Documentos_Fases_Edificacion.Id_Documento = Honorarios_Edificacion.Id_Documento AND  ")
            sbSQL.Append(" Documentos_Fases_Edificacion.Id_Fase = Honorarios_Edificacion.Id_Fase ")

            ' Unlike the OleDb variant, the ids here go through QueryLiteral.FromNumber.
            sbSQL.Append(" WHERE documentos_fases_edificacion.id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSQL.Append(" AND documentos_fases_edificacion.id_documento < " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            ' This is the same document-then-phase order as the OleDb variant, so callers see one
            ' sequence whichever provider runs.
            sbSQL.Append(" order by documentos_fases_edificacion.id_documento,documentos_fases_edificacion.id_fase")
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())
            '
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Returns the document relationships that touch the given document in either direction, both
    ''' the rows it points from and the rows that point to it.
    ''' </summary>
    Public Function dbCmdSelectBaremacionDocumentosRelaciones(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder(290)

            sbSQL.Append("SELECT id_expediente , id_documento , id_documento_rel, id_tipo_relacion ")
            sbSQL.Append(" FROM documentos_relacionados ")
            '
            'where
            ' Se quiere saber de donde se depende y a quien depende
            sbSQL.Append(" WHERE id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' The OR is wrapped in parentheses so that the expediente filter applies to both
            ' branches. Without them, AND would bind first and rows of other expedientes with a
            ' matching id_documento_rel would slip in. For document 7, rows 7→3 and 9→7 are both
            ' returned.
            sbSQL.Append(" AND (id_documento = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " Or  id_documento_rel = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & ")")

            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function
#End Region

#End Region

#Region "Updates"

    ''' <summary>
    ''' Builds an UPDATE that overwrites every stored baremacion figure of one row and stamps the
    ''' modification date and user. The Number and Double arguments all go through
    ''' QueryLiteral.FromNumber.
    ''' </summary>
    Public Function dbCmdUpdateBaremacion(ByVal idExpediente As Integer, ByVal idDocumento As Integer _
    , ByVal iddocumento_incluido As Integer, ByVal dMcPositivo As Number, ByVal dMcNegativo As Number, ByVal dMcAnterior As Number _
    , ByVal dCa As Double, ByVal idModulo As Number, ByVal dPmb As Double, ByVal dPmbEntrada As Double _
    , ByVal dPmbAplicacion As Double, ByVal IdTipoBaremacion As Integer, dCaAnual As Double, iSinBasicoVisado As Number _
    , ByVal sUsuario As String) As IDbCommand
        'params:
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder(696)

            'modif:
            sbSQL.Append("UPDATE baremacion " & _
            "SET " & _
            "mc_positivo =" & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dMcPositivo) & " , " & _
            "mc_negativo = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dMcNegativo))
            sbSQL.Append(", mc_anterior = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dMcAnterior) & ", " & _
            "ca = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dCa) & " , " & _
            "id_modulo = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(idModulo))
            sbSQL.Append(", pmb =" & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dPmb) & " , " & _
            "pmb_entrada  = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dPmbEntrada))
            sbSQL.Append(", PMB_aplicacion = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dPmbAplicacion) & " , " & _
            "id_tipo_baremacion  = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(IdTipoBaremacion))
            sbSQL.Append(", ca_anual= " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dCaAnual))
            sbSQL.Append(", sin_basico_visado= " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iSinBasicoVisado))
            ' Now is evaluated while the text is built, so the stored date is the moment the
            ' command was created on this server, not the moment it runs.
            sbSQL.Append(", ultima_modificacion_fecha = " & Databases.Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & _
            "ultima_modificacion_usuario = " & Databases.Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            '
            sbSQL.Append("")

            'where:
            sbSQL.Append(" WHERE id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sbSQL.Append(" AND id_documento = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(idDocumento))
            ' id_documento_incluido is compared with idDocumento, so the command changes only the
            ' document's own row, the same row that the own-row filters in the selects pick out.
            sbSQL.Append(" AND  id_documento_incluido= " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(idDocumento))

            ' The command is returned without running. If no row matches, executing it changes
            ' nothing, and no insert takes its place.
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function

#End Region

#Region "Deletes"

    ''' <summary>
    ''' Builds a DELETE of every honorarios_edificacion row of the given document, across all its
    ''' phases. Executing it when no rows exist simply affects zero rows.
    ''' </summary>
    Public Function dbCmdDeleteBaremacionHonorariosEdificacion(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder(141)
            '
            'delete
            sbSQL.Append("delete  from honorarios_edificacion")
            sbSQL.Append(" WHERE ")
            ' Both keys are required. Leaving out id_documento would remove the honorarios of
            ' every document in the expediente.
            sbSQL.Append(" id_expediente = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSQL.Append(" AND id_documento = " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            '
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())
            '
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        Return dbCmd
    End Function


#End Region

#Region "Inserts"

    ''' <summary>
    ''' Builds the INSERT of a full baremacion row. It takes the same values as
    ''' dbCmdUpdateBaremacion plus the key triple, including idDocumentoIncluido as given.
    ''' </summary>
    Public Function dbCmdInsertBaremacion(ByVal idExpediente As Integer, ByVal idDocumento As Integer, ByVal idDocumentoIncluido As Integer, ByVal dMcPositivo As Number, ByVal dMcNegativo As Number _
    , ByVal dMcAnterior As Number, ByVal dCa As Double, ByVal idModulo As Number, ByVal dPmb As Double _
    , ByVal dPmbEntrada As Double, ByVal dPmbAplicacion As Double, ByVal IdTipoBaremacion As Integer, dCaAnual As Double, iSinBasicoVisado As Number _
    , ByVal sUsuario As String) As IDbCommand
        Dim sbSQL As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSQL = New StringBuilder(556)
            ' The sixteen columns named here across three Appends must stay in step with the
            ' sixteen values appended below. Moving or adding a column on one side only would
            ' shift every following value into the wrong column.
            sbSQL.Append("INSERT INTO baremacion (id_Expediente,id_documento, id_documento_incluido, mc_positivo , mc_negativo , mc_anterior , ")
            sbSQL.Append("CA , id_modulo , pmb ,  pmb_entrada , pmb_aplicacion , id_tipo_baremacion ")
            sbSQL.Append(", ca_anual , sin_basico_visado, ultima_modificacion_fecha , ultima_modificacion_usuario) ")
            ' The key values come first, in column order: idExpediente, idDocumento,
            ' idDocumentoIncluido. Mc, CA and id_modulo follow on the next line, then pmb through
            ' id_tipo_baremacion, then ca_anual, sin_basico_visado, the date and the user.
            sbSQL.Append(" VALUES ( " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente) & "," & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(idDocumento) & "," & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(idDocumentoIncluido))
            sbSQL.Append(", " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dMcPositivo) & "," & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dMcNegativo) & "," & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dMcAnterior) & ", " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dCa) & ", " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(idModulo))
            sbSQL.Append(", " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dPmb) & "," & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dPmbEntrada) & "," & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dPmbAplicacion) & "," & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(IdTipoBaremacion))
            ' As in the update, Now is fixed when the text is built, and the user string is quoted
            ' by FromString as the closing value.
            sbSQL.Append(", " & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(dCaAnual) & "," & Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iSinBasicoVisado) & "," & Databases.Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSQL.Append(", " & Databases.Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")
            '
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString())
            '
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSQL = Nothing
        End Try
        ' The caller owns the returned command and must dispose it after executing it.
        Return dbCmd
    End Function

#End Region

End Module
