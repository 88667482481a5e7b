' Builds, without running them, the database commands used to read and change expedientes, the
' folders (carpetas) and documents filed in them, their building phases, tarifas and tipologias,
' and the links between related expedientes. Each builder writes one SQL statement into a
' StringBuilder, turns arguments into literals through the QueryLiteral of the "DBCentral"
' database (the phase query appends its integers directly), and returns an unexecuted IDbCommand
' from that database's NewCommand. The three update builders for expedientes, tarifas and
' tipologias ask Audit whether audit columns exist and, if so, splice its SET fragment in before
' the WHERE. dbCmdSelectExpedientesRelacionados picks the SQL Server or OleDb form of the
' related-expedientes query from the current provider. All builders share one failure path: any
' error is written to the server log and rethrown as LogSavedException.
#Region " Imports "

Imports System.Text
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constants
Imports Generic.ServiceComponents

#End Region


Partial Public Module Consultas


#Region " Sentencias SQL "

    'carpetas de expedientes
    Friend Function dbCmdSelectCarpetasDeExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        ' Returns one row per folder of the expediente, with its id and descripcion; an expediente
        ' with no folders gives an empty result, not an error.
        Dim sSqlSelectCarpetasDeExpediente As StringBuilder
        Dim idbCmdSelectCarpetasDeExpediente As IDbCommand

        Try
            ' The capacity is only a starting size for the builder; it grows by itself if the
            ' statement turns out longer.
            sSqlSelectCarpetasDeExpediente = New StringBuilder(251)
            sSqlSelectCarpetasDeExpediente.Append("SELECT id_carpeta , descripcion ")
            sSqlSelectCarpetasDeExpediente.Append("FROM carpetas ")
            ' The id is placed inside the statement text as a literal produced by QueryLiteral,
            ' not bound as a command parameter, so the command carries its full SQL and needs no
            ' parameters added by the caller.
            sSqlSelectCarpetasDeExpediente.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            idbCmdSelectCarpetasDeExpediente = Database.Item("DBCentral").NewCommand(sSqlSelectCarpetasDeExpediente.ToString)
        Catch ex As Exception
            ' On any failure, a command that already exists is disposed, the original exception
            ' goes to the server log here, and callers receive only a LogSavedException without
            ' the original details.
            If Not idbCmdSelectCarpetasDeExpediente Is Nothing Then idbCmdSelectCarpetasDeExpediente.Dispose()
            idbCmdSelectCarpetasDeExpediente = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Clearing the builder in Finally runs on both the success and the failure path; the
            ' returned command is unaffected because ToString produced a separate string for it.
            sSqlSelectCarpetasDeExpediente = Nothing
        End Try

        Return idbCmdSelectCarpetasDeExpediente
    End Function

    'carpeta de un documento
    Friend Function dbCmdSelectCarpetaDeDocumento(ByVal iIdExpediente As Integer, _
                                                   ByVal iIdDocumento As Integer) _
                                                   As IDbCommand
        ' Reads only id_carpeta from documentos for one document; the document id is looked up
        ' within its expediente, and a pair that matches no document yields no rows.
        Dim sSqlSelectCarpetasDeExpediente As StringBuilder
        Dim idbCmdSelectCarpetasDedocumento As IDbCommand

        Try
            sSqlSelectCarpetasDeExpediente = New StringBuilder(251)
            sSqlSelectCarpetasDeExpediente.Append("SELECT id_carpeta ")
            sSqlSelectCarpetasDeExpediente.Append("FROM documentos ")
            sSqlSelectCarpetasDeExpediente.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSqlSelectCarpetasDeExpediente.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            idbCmdSelectCarpetasDedocumento = Database.Item("DBCentral").NewCommand(sSqlSelectCarpetasDeExpediente.ToString)
        Catch ex As Exception
            If Not idbCmdSelectCarpetasDedocumento Is Nothing Then idbCmdSelectCarpetasDedocumento.Dispose()
            idbCmdSelectCarpetasDedocumento = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectCarpetasDeExpediente = Nothing
        End Try

        Return idbCmdSelectCarpetasDedocumento
    End Function

    'descripcion carpeta de un documento
    Friend Function dbCmdSelectNombreCarpetaDeDocumento(ByVal iIdExpediente As Integer, _
                                                   ByVal iIdDocumento As Integer) _
                                                   As IDbCommand
        ' Resolves a document's folder name in one query: the inner join matches Carpetas on both
        ' expediente and folder id, so a document whose id_carpeta has no folder row in the same
        ' expediente returns no row at all.
        Dim sSqlSelectCarpetasDeExpediente As StringBuilder
        Dim idbCmdSelectCarpetasDedocumento As IDbCommand

        Try
            sSqlSelectCarpetasDeExpediente = New StringBuilder(251)
            sSqlSelectCarpetasDeExpediente.Append("SELECT descripcion ")
            sSqlSelectCarpetasDeExpediente.Append(" FROM Documentos D INNER JOIN ")
            sSqlSelectCarpetasDeExpediente.Append(" Carpetas C ON D.Id_Expediente = C.Id_Expediente AND D.Id_Carpeta = C.Id_Carpeta ")
            ' Columns in the WHERE carry the D alias because both joined tables have an
            ' Id_Expediente column.
            sSqlSelectCarpetasDeExpediente.Append("WHERE D.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSqlSelectCarpetasDeExpediente.Append(" AND D.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            idbCmdSelectCarpetasDedocumento = Database.Item("DBCentral").NewCommand(sSqlSelectCarpetasDeExpediente.ToString)
        Catch ex As Exception
            If Not idbCmdSelectCarpetasDedocumento Is Nothing Then idbCmdSelectCarpetasDedocumento.Dispose()
            idbCmdSelectCarpetasDedocumento = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectCarpetasDeExpediente = Nothing
        End Try

        Return idbCmdSelectCarpetasDedocumento
    End Function

    Friend Function dbCmdSelectDocumentosDeCarpeta(ByVal iIdExpediente As Integer, _
                                                   ByVal iIdCarpeta As Integer) _
                                                   As IDbCommand
        ' Lists the documents filed in one folder, chosen by its numeric id, with their
        ' fecha_visado; the overload below with the same name finds the folder by its description
        ' instead.
        Dim sSqlSelectDocumentosDeCarpeta As StringBuilder
        Dim idbCmdSelectDocumentosDeCarpeta As IDbCommand

        Try
            sSqlSelectDocumentosDeCarpeta = New StringBuilder(251)
            sSqlSelectDocumentosDeCarpeta.Append("SELECT id_documento ,fecha_visado ")
            sSqlSelectDocumentosDeCarpeta.Append("FROM documentos ")
            sSqlSelectDocumentosDeCarpeta.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSqlSelectDocumentosDeCarpeta.Append(" AND id_carpeta = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCarpeta))
            idbCmdSelectDocumentosDeCarpeta = Database.Item("DBCentral").NewCommand(sSqlSelectDocumentosDeCarpeta.ToString)
        Catch ex As Exception
            If Not idbCmdSelectDocumentosDeCarpeta Is Nothing Then idbCmdSelectDocumentosDeCarpeta.Dispose()
            idbCmdSelectDocumentosDeCarpeta = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectDocumentosDeCarpeta = Nothing
        End Try

        Return idbCmdSelectDocumentosDeCarpeta
    End Function


    Friend Function dbCmdSelectDocumentosDeCarpeta(ByVal iIdExpediente As Integer, _
                                                   ByVal sCarpeta As String) _
                                                   As IDbCommand
        ' Same two columns as the id-based overload, but the folder is picked by
        ' Carpetas.Descripcion within the expediente, through a join on expediente and folder id.
        ' If two folders of one expediente share a description, documents of both are returned.
        Dim sSqlSelectDocumentosDeCarpeta As StringBuilder
        Dim idbCmdSelectDocumentosDeCarpeta As IDbCommand

        Try
            sSqlSelectDocumentosDeCarpeta = New StringBuilder(251)
            sSqlSelectDocumentosDeCarpeta.Append("SELECT id_documento ,fecha_visado ")
            sSqlSelectDocumentosDeCarpeta.Append("FROM documentos D INNER JOIN")
            sSqlSelectDocumentosDeCarpeta.Append(" Carpetas C ON D.Id_Expediente = C.Id_Expediente AND D.Id_Carpeta = C.Id_Carpeta ")
            sSqlSelectDocumentosDeCarpeta.Append("WHERE D.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' The description becomes a string literal, so whether "Planos" matches "planos"
            ' depends on the comparison rules of that column in the database.
            sSqlSelectDocumentosDeCarpeta.Append(" AND C.Descripcion = " & Database.Item("DBCentral").QueryLiteral.FromString(sCarpeta))
            idbCmdSelectDocumentosDeCarpeta = Database.Item("DBCentral").NewCommand(sSqlSelectDocumentosDeCarpeta.ToString)
        Catch ex As Exception
            If Not idbCmdSelectDocumentosDeCarpeta Is Nothing Then idbCmdSelectDocumentosDeCarpeta.Dispose()
            idbCmdSelectDocumentosDeCarpeta = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectDocumentosDeCarpeta = Nothing
        End Try

        Return idbCmdSelectDocumentosDeCarpeta
    End Function

    'actualizar los  datos del expediente
    Public Function dbCmdUpdateExpedientes(ByVal iIdExpediente As Integer, _
                                           ByVal sCodigoExpedienteEstudio As String, _
                                           ByVal iIdClaseEncargo As Integer, _
                                           ByVal iIdTrabajo As Generic.ServiceComponents.Number, _
                                           ByVal iIdEstatus As Integer, _
                                           ByVal dtFechaEntrada As Date, _
                                           ByVal dtFechaCierre As Date, _
                                           ByVal sTitulo As String, _
                                           ByVal sObservaciones As String, _
                                           ByVal iIdTipoEncargante As Integer, _
                                           ByVal iIdEntidadAlmacen As Integer, _
                                           ByVal sCodigoAntecedente As String, _
                                           ByVal oAuditValues() As Object) _
                                           As IDbCommand

        ' Overwrites every editable column of one expediente row with the values given; nothing is
        ' read first, so a caller that wants to change one field must pass the current values of
        ' all the others or they are replaced.
        Dim sSqlUpdateExpedientes As System.Text.StringBuilder
        Dim idbCmdUpdateExpedientes As IDbCommand

        Try

            ' Stays empty when Audit reports no audit columns, and in that case oAuditValues is
            ' not used at all.
            Dim sSqlPartAuditUpdateValues As String = ""

            If Audit.IsAuditColumnsPresent() Then
                sSqlPartAuditUpdateValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)

            End If


            sSqlUpdateExpedientes = New System.Text.StringBuilder(352)
            ' Each assignment ends with a space and the next starts with a comma, so the pieces
            ' join as "SET a = 1 , b = 2 " with no missing separators.
            sSqlUpdateExpedientes.Append("UPDATE expedientes SET id_clase_encargo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdClaseEncargo) & " ")
            sSqlUpdateExpedientes.Append(", expediente_Codigo_estudio = " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoExpedienteEstudio) & " ")
            ' iIdTrabajo is a Number rather than an Integer but is turned into a literal through
            ' FromNumber in the same way as the other ids.
            sSqlUpdateExpedientes.Append(", id_trabajo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTrabajo) & " ")
            sSqlUpdateExpedientes.Append(", id_estatus = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatus) & " ")
            ' Both dates are always written; no branch leaves fecha_cierre as it was, so the
            ' caller must pass the stored value to keep it.
            sSqlUpdateExpedientes.Append(", fecha_entrada = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada) & " ")
            sSqlUpdateExpedientes.Append(", fecha_cierre = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaCierre) & " ")
            sSqlUpdateExpedientes.Append(", titulo = " & Database.Item("DBCentral").QueryLiteral.FromString(sTitulo) & " ")
            sSqlUpdateExpedientes.Append(", observaciones = " & Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones) & " ")
            sSqlUpdateExpedientes.Append(", id_tipo_encargante = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoEncargante) & " ")
            sSqlUpdateExpedientes.Append(", id_delegacion_almacen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadAlmacen) & " ")
            sSqlUpdateExpedientes.Append(", antecedente = " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoAntecedente) & " ")
            ' The audit fragment sits between the last SET assignment and WHERE, so when it is not
            ' empty it has to bring its own leading comma for the statement to be valid.
            sSqlUpdateExpedientes.Append(sSqlPartAuditUpdateValues)
            ' Keyed only on id_expediente; an id with no row makes the finished update touch zero
            ' rows rather than fail.
            sSqlUpdateExpedientes.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            idbCmdUpdateExpedientes = Database.Item("DBCentral").NewCommand(sSqlUpdateExpedientes.ToString)

        Catch ex As Exception
            If Not idbCmdUpdateExpedientes Is Nothing Then idbCmdUpdateExpedientes.Dispose()
            idbCmdUpdateExpedientes = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlUpdateExpedientes = Nothing
        End Try

        Return idbCmdUpdateExpedientes
    End Function

    Public Function dbCmdUpdateExpedienteTarifas( _
                                   ByVal iIdExpediente As Integer, _
                                   ByVal iIdTarifa As Integer, _
                                   ByVal oAuditValues() As Object) As IDbCommand

        Dim sSqlUpdateExpedientes As System.Text.StringBuilder
        Dim idbCmdUpdateExpedientesTarifas As IDbCommand

        ' Changes the tarifa of an expediente. The WHERE filters by id_expediente alone, so if
        ' expedientes_tarifas holds several rows for one expediente, all of them get the same
        ' id_tarifa; for example expediente 7 with rows for tarifas 3 and 4 ends with both rows
        ' set to the new value.
        Try
            Dim sSqlPartAuditUpdateValues As String = ""

            If Audit.IsAuditColumnsPresent() Then
                sSqlPartAuditUpdateValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)

            End If

            sSqlUpdateExpedientes = New System.Text.StringBuilder(166)
            sSqlUpdateExpedientes.Append("UPDATE expedientes_tarifas SET id_tarifa = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTarifa) & " ")
            ' Same audit-fragment placement as in dbCmdUpdateExpedientes, between the SET list and
            ' WHERE.
            sSqlUpdateExpedientes.Append(sSqlPartAuditUpdateValues)
            sSqlUpdateExpedientes.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            idbCmdUpdateExpedientesTarifas = Database.Item("DBCentral").NewCommand(sSqlUpdateExpedientes.ToString)

        Catch ex As Exception
            If Not idbCmdUpdateExpedientesTarifas Is Nothing Then idbCmdUpdateExpedientesTarifas.Dispose()
            idbCmdUpdateExpedientesTarifas = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlUpdateExpedientes = Nothing
        End Try

        Return idbCmdUpdateExpedientesTarifas
    End Function

    Public Function dbCmdUpdateExpedienteTipologias( _
                                   ByVal iIdExpediente As Integer, _
                                   ByVal iIdTipologia As Integer, _
                                   ByVal iIdTipoTipologia As Integer, _
                                   ByVal oAuditValues() As Object) As IDbCommand

        Dim sSqlUpdateExpedientes As System.Text.StringBuilder
        Dim idbCmdUpdateExpedientesTipologias As IDbCommand

        ' Sets id_tipologia and id_tipo_tipologia together on every expedientes_tipologias row of
        ' the expediente, since only id_expediente is in the WHERE; the audit fragment is handled
        ' exactly as in the other two updates.
        Try
            Dim sSqlPartAuditUpdateValues As String = ""

            If Audit.IsAuditColumnsPresent() Then
                sSqlPartAuditUpdateValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)

            End If

            sSqlUpdateExpedientes = New System.Text.StringBuilder(196)
            sSqlUpdateExpedientes.Append("UPDATE expedientes_tipologias SET id_tipologia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipologia) & " ")
            sSqlUpdateExpedientes.Append(", id_tipo_tipologia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoTipologia) & " ")
            sSqlUpdateExpedientes.Append(sSqlPartAuditUpdateValues)
            sSqlUpdateExpedientes.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            idbCmdUpdateExpedientesTipologias = Database.Item("DBCentral").NewCommand(sSqlUpdateExpedientes.ToString)

        Catch ex As Exception
            If Not idbCmdUpdateExpedientesTipologias Is Nothing Then idbCmdUpdateExpedientesTipologias.Dispose()
            idbCmdUpdateExpedientesTipologias = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlUpdateExpedientes = Nothing
        End Try

        Return idbCmdUpdateExpedientesTipologias
    End Function

    Public Function dbCmdSelectFasesDocumento(ByVal iIdioma As Integer, ByVal iExpediente As Integer) As IDbCommand
        Dim sSqlSelectFasesDocumento As StringBuilder
        Dim idbCmdSelectFasesDocumento As IDbCommand

        ' Lists the building phases recorded for an expediente, each with its percentage and
        ' installation values plus the long and short names of the phase and of its group, all in
        ' one language.
        Try
            sSqlSelectFasesDocumento = New StringBuilder(1185)
            ' The aliases nombre_fase, nombre_corto_fase, nombre_grupo and nombre_corto_grupo keep
            ' the two sets of names apart, because both sets come from the same language table.
            sSqlSelectFasesDocumento.Append("SELECT documentos_fases_edificacion.id_fase , documentos_fases_edificacion.grupo ")
            sSqlSelectFasesDocumento.Append(", tipos_fases_edificacion_idiomas.nombre AS nombre_fase , tipos_fases_edificacion_idiomas.nombre_corto ")
            sSqlSelectFasesDocumento.Append("AS nombre_corto_fase , tipos_fases_edificacion_idiomas_1.nombre AS nombre_grupo ")
            sSqlSelectFasesDocumento.Append(", tipos_fases_edificacion_idiomas_1.nombre_corto AS nombre_corto_grupo, ")
            sSqlSelectFasesDocumento.Append("Documentos_Fases_Edificacion.Porcentaje, ")
            sSqlSelectFasesDocumento.Append("Documentos_Fases_Edificacion.Instalacion ")
            ' Joins are nested one parenthesis per level, so the FROM clause reads ((a JOIN b)
            ' JOIN c) JOIN d.
            sSqlSelectFasesDocumento.Append("FROM (( documentos_fases_edificacion ")
            sSqlSelectFasesDocumento.Append("INNER JOIN tipos_fases_edificacion ON documentos_fases_edificacion.id_fase ")
            sSqlSelectFasesDocumento.Append("= tipos_fases_edificacion.id_fase ")
            sSqlSelectFasesDocumento.Append(")INNER JOIN tipos_fases_edificacion_idiomas ON tipos_fases_edificacion.id_fase ")
            sSqlSelectFasesDocumento.Append("= tipos_fases_edificacion_idiomas.id_fase ")
            ' The language table is joined a second time under the _1 alias, this time on grupo
            ' instead of id_fase, because a group is itself a phase id. Example: phase 5 in group
            ' 2 with language 1 takes its names from row (5, 1) and its group names from row (2,
            ' 1).
            sSqlSelectFasesDocumento.Append(")INNER JOIN tipos_fases_edificacion_idiomas tipos_fases_edificacion_idiomas_1 ")
            sSqlSelectFasesDocumento.Append("ON documentos_fases_edificacion.grupo = tipos_fases_edificacion_idiomas_1.id_fase ")
            ' Both copies of the language table are filtered by the same language and every join
            ' is inner, so a phase whose own name or whose group's name is missing in that
            ' language is left out of the result.
            sSqlSelectFasesDocumento.Append("WHERE ( tipos_fases_edificacion_idiomas.id_idioma = ")
            ' The integers are appended straight into the text as their own digits, not through
            ' QueryLiteral as in the other builders.
            sSqlSelectFasesDocumento.Append(iIdioma)
            sSqlSelectFasesDocumento.Append(" ) AND ")
            sSqlSelectFasesDocumento.Append("( tipos_fases_edificacion_idiomas_1.id_idioma = ")
            sSqlSelectFasesDocumento.Append(iIdioma)
            sSqlSelectFasesDocumento.Append(" ) AND ( ")
            sSqlSelectFasesDocumento.Append("DOCUMENTOS_FASES_EDIFICACION.ID_EXPEDIENTE = ")
            sSqlSelectFasesDocumento.Append(iExpediente)
            sSqlSelectFasesDocumento.Append(" )")
            idbCmdSelectFasesDocumento = Database.Item("DBCentral").NewCommand(sSqlSelectFasesDocumento.ToString)
        Catch ex As Exception
            If Not idbCmdSelectFasesDocumento Is Nothing Then idbCmdSelectFasesDocumento.Dispose()
            idbCmdSelectFasesDocumento = Nothing

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectFasesDocumento = Nothing
        End Try

        Return idbCmdSelectFasesDocumento
    End Function

    Public Function dbCmdSelectExpedientesRelacionados(ByVal iIdExpediente As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Dim dbCommand As IDbCommand

        ' Chooses the statement by the provider DBCentral currently uses, since the two forms
        ' differ in syntax and in the columns they return. With any other provider neither branch
        ' runs and Nothing is returned, so callers must handle a missing command.
        If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
            dbCommand = dbCmdSelectExpedientesRelacionadosSqlServer(iIdExpediente, iIdIdioma)
        ElseIf Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDb Then
            dbCommand = dbCmdSelectExpedientesRelacionadosOleDB(iIdExpediente, iIdIdioma)

        End If

        Return dbCommand
    End Function

    Public Function dbCmdSelectExpedientesRelacionadosSqlServer(ByVal iIdExpediente As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Dim sSqlSelectFasesDocumento As StringBuilder
        Dim idbCmdSelectExpedientesRelacionados As IDbCommand

        Try
            sSqlSelectFasesDocumento = New StringBuilder(339)
            ' Returns links seen from both sides, so a link stored once shows up when either of
            ' its two expedientes is asked for; the first column is always the other expediente.
            sSqlSelectFasesDocumento.Append("SELECT expedientes.id_expediente,Expedientes_Relacionados.Id_Expediente_rel, expedientes.expediente_codigo, ")
            ' isnull turns a relation type with no name in the requested language into an empty
            ' string, so relacion is never null in this form.
            sSqlSelectFasesDocumento.Append("isnull(TIPOS_Expedientes_Relacion_Idiomas.nombre,'') as relacion, ")
            sSqlSelectFasesDocumento.Append("Expedientes_Relacionados.observaciones, Expedientes_Relacionados.id_tipo_relacion ")
            sSqlSelectFasesDocumento.Append("FROM  Expedientes_Relacionados INNER JOIN ")
            ' First branch: links where the expediente is on the left; joining Expedientes on
            ' Id_Expediente_Rel brings back the other expediente's id and code.
            sSqlSelectFasesDocumento.Append("Expedientes ON Expedientes_Relacionados.Id_Expediente_Rel = Expedientes.Id_Expediente LEFT OUTER JOIN ")
            ' Filtering the language inside the subquery, rather than in the outer WHERE, keeps
            ' the LEFT OUTER JOIN from dropping links whose type has no name in that language.
            sSqlSelectFasesDocumento.Append("(SELECT * FROM TIPOS_Expedientes_Relacion_Idiomas ")
            sSqlSelectFasesDocumento.Append("WHERE id_idioma = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) + ") TIPOS_Expedientes_Relacion_Idiomas ON ")
            sSqlSelectFasesDocumento.Append("Expedientes_Relacionados.Id_Tipo_Relacion = TIPOS_Expedientes_Relacion_Idiomas.Id_Tipo_Relacion ")
            'se asocia los expedientes a la izquierda de la relación activa


            sSqlSelectFasesDocumento.Append("WHERE(Expedientes_Relacionados.Id_Expediente = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) + ") ")

            ' UNION, not UNION ALL, so rows that come out identical from both branches are
            ' returned once.
            sSqlSelectFasesDocumento.Append(" union ")

            sSqlSelectFasesDocumento.Append("SELECT expedientes.id_expediente,Expedientes_Relacionados.Id_Expediente_rel, expedientes.expediente_codigo, ")
            sSqlSelectFasesDocumento.Append("isnull(TIPOS_Expedientes_Relacion_Idiomas.nombre,'') as relacion, ")
            sSqlSelectFasesDocumento.Append("Expedientes_Relacionados.observaciones, Expedientes_Relacionados.id_tipo_relacion ")
            sSqlSelectFasesDocumento.Append("FROM  Expedientes_Relacionados INNER JOIN ")
            ' Second branch: links where the expediente is on the right; here Expedientes is
            ' joined on Id_Expediente. Example: with stored links (10, 20) and (30, 10), asking
            ' for 10 gives id 20 with Id_Expediente_rel 20 from the first branch and id 30 with
            ' Id_Expediente_rel 10 from the second.
            sSqlSelectFasesDocumento.Append("Expedientes ON Expedientes_Relacionados.Id_Expediente = Expedientes.Id_Expediente LEFT OUTER JOIN ")
            sSqlSelectFasesDocumento.Append("(SELECT * FROM TIPOS_Expedientes_Relacion_Idiomas ")
            sSqlSelectFasesDocumento.Append("WHERE id_idioma = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) + ") TIPOS_Expedientes_Relacion_Idiomas ON ")
            sSqlSelectFasesDocumento.Append("Expedientes_Relacionados.Id_Tipo_Relacion = TIPOS_Expedientes_Relacion_Idiomas.Id_Tipo_Relacion ")
            'se asocia los expedientes a la derecha

            sSqlSelectFasesDocumento.Append("WHERE(Expedientes_Relacionados.Id_Expediente_rel = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) + ") ")

            idbCmdSelectExpedientesRelacionados = Database.Item("DBCentral").NewCommand(sSqlSelectFasesDocumento.ToString)
        Catch ex As Exception

            If Not idbCmdSelectExpedientesRelacionados Is Nothing Then
                idbCmdSelectExpedientesRelacionados.Dispose()
                idbCmdSelectExpedientesRelacionados = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectFasesDocumento = Nothing
        End Try

        Return idbCmdSelectExpedientesRelacionados
    End Function

    Public Function dbCmdSelectExpedientesRelacionadosOleDB(ByVal iIdExpediente As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Dim sSqlSelectFasesDocumento As StringBuilder
        Dim idbCmdSelectExpedientesRelacionados As IDbCommand

        Try
            sSqlSelectFasesDocumento = New StringBuilder(339)
            ' Only the left-side branch: an expediente that appears solely as the right side of
            ' another expediente's link is not listed. The result also has no Id_Expediente_rel
            ' column, so code reading these rows by position or name must not assume the SQL
            ' Server layout.
            sSqlSelectFasesDocumento.Append("SELECT expedientes.id_expediente, expedientes.expediente_codigo, ")
            ' Without an isnull wrapper, relacion comes back null when the relation type has no
            ' name in the requested language.
            sSqlSelectFasesDocumento.Append("TIPOS_Expedientes_Relacion_Idiomas.nombre as relacion, ")
            sSqlSelectFasesDocumento.Append("Expedientes_Relacionados.observaciones, Expedientes_Relacionados.id_tipo_relacion ")
            ' The inner join is wrapped in parentheses before the outer join is added, the same
            ' nesting the phase query uses.
            sSqlSelectFasesDocumento.Append("FROM ( Expedientes_Relacionados INNER JOIN ")
            sSqlSelectFasesDocumento.Append("Expedientes ON Expedientes_Relacionados.Id_Expediente_Rel = Expedientes.Id_Expediente) LEFT OUTER JOIN ")
            sSqlSelectFasesDocumento.Append("(SELECT * FROM TIPOS_Expedientes_Relacion_Idiomas ")
            sSqlSelectFasesDocumento.Append("WHERE id_idioma = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) + ") TIPOS_Expedientes_Relacion_Idiomas ON ")
            sSqlSelectFasesDocumento.Append("Expedientes_Relacionados.Id_Tipo_Relacion = TIPOS_Expedientes_Relacion_Idiomas.Id_Tipo_Relacion ")
            sSqlSelectFasesDocumento.Append("WHERE(Expedientes_Relacionados.Id_Expediente = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) + ") ")
            idbCmdSelectExpedientesRelacionados = Database.Item("DBCentral").NewCommand(sSqlSelectFasesDocumento.ToString)
        Catch ex As Exception

            If Not idbCmdSelectExpedientesRelacionados Is Nothing Then
                idbCmdSelectExpedientesRelacionados.Dispose()
                idbCmdSelectExpedientesRelacionados = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectFasesDocumento = Nothing
        End Try

        Return idbCmdSelectExpedientesRelacionados
    End Function

    Public Function dbCmdDeleteExpedientesRelacionados(ByVal iIdExpediente As Integer, ByVal iIdExpRelacionado As Integer) As IDbCommand
        Dim sSqlSelectFasesDocumento As StringBuilder
        Dim idbCmdDeleteExpedientesRelacionados As IDbCommand

        ' Removes only the stored pair in the given direction. A link listed for expediente 10 by
        ' the SQL Server query may be stored as (20, 10); asking to delete (10, 20) then matches
        ' no row and nothing is removed.
        Try
            sSqlSelectFasesDocumento = New StringBuilder(109)
            sSqlSelectFasesDocumento.Append("DELETE ")
            sSqlSelectFasesDocumento.Append("FROM expedientes_relacionados ")
            sSqlSelectFasesDocumento.Append("WHERE id_expediente = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) + " AND id_expediente_rel ")
            sSqlSelectFasesDocumento.Append("= " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpRelacionado) + " ")
            idbCmdDeleteExpedientesRelacionados = Database.Item("DBCentral").NewCommand(sSqlSelectFasesDocumento.ToString)
        Catch ex As Exception

            If Not idbCmdDeleteExpedientesRelacionados Is Nothing Then
                idbCmdDeleteExpedientesRelacionados.Dispose()
                idbCmdDeleteExpedientesRelacionados = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectFasesDocumento = Nothing
        End Try

        Return idbCmdDeleteExpedientesRelacionados
    End Function

    Public Function dbCmdIdExpedienteFromCodigo(ByVal sCodigo As String, ByVal bCodigoEstudio As Boolean) As IDbCommand
        Dim sSqlSelectExpedientes As StringBuilder
        Dim idbCmdSelectExpedientes As IDbCommand

        ' Finds the id of an expediente by code, with bCodigoEstudio choosing whether
        ' expediente_codigo_estudio or expediente_codigo is compared. The result is empty when no
        ' expediente has that code, and has several rows if the chosen column holds duplicates.
        Try
            sSqlSelectExpedientes = New StringBuilder(91)
            sSqlSelectExpedientes.Append("SELECT id_expediente ")
            sSqlSelectExpedientes.Append("FROM expedientes ")

            If bCodigoEstudio Then
                sSqlSelectExpedientes.Append("WHERE expediente_codigo_estudio = " + Database.Item("DBCentral").QueryLiteral.FromString(sCodigo) + " ")

            Else
                sSqlSelectExpedientes.Append("WHERE expediente_codigo = " + Database.Item("DBCentral").QueryLiteral.FromString(sCodigo) + " ")

            End If

            idbCmdSelectExpedientes = Database.Item("DBCentral").NewCommand(sSqlSelectExpedientes.ToString)
        Catch ex As Exception

            If Not idbCmdSelectExpedientes Is Nothing Then
                idbCmdSelectExpedientes.Dispose()
                idbCmdSelectExpedientes = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectExpedientes = Nothing
        End Try

        Return idbCmdSelectExpedientes
    End Function

    Public Function dbCmdInsertExpedientesRelacionados(ByVal iIdExpediente As Integer, _
                                                       ByVal iIdExpRelacionado As Integer, _
                                                       ByVal iIdTipoRelacion As Generic.ServiceComponents.Number, _
                                                       ByVal sObservaciones As String, _
                                                       ByVal sUsuario As String) As IDbCommand
        Dim sSqlSelectExpedientes As StringBuilder
        Dim idbCmdSelectExpedientes As IDbCommand

        ' Stores a link with iIdExpediente on the left and iIdExpRelacionado on the right; that
        ' order decides which branch of the related-expedientes query returns it and which pair
        ' the delete must be given to remove it.
        Try
            sSqlSelectExpedientes = New StringBuilder(230)
            sSqlSelectExpedientes.Append("INSERT INTO expedientes_relacionados ( id_expediente , id_expediente_rel ")
            sSqlSelectExpedientes.Append(", id_tipo_relacion , observaciones , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sSqlSelectExpedientes.Append(") VALUES ( " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) + " , " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpRelacionado) + " ")
            sSqlSelectExpedientes.Append(", " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoRelacion) + " , " + Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones) + " ")
            ' The modification timestamp is read from the application server's clock when the
            ' command is built, not from the database when it runs, so a command executed later
            ' still carries the build time.
            sSqlSelectExpedientes.Append(", " + Database.Item("DBCentral").QueryLiteral.FromDateTime(Now()) + " , " + Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) + " ")
            sSqlSelectExpedientes.Append(") ")

            idbCmdSelectExpedientes = Database.Item("DBCentral").NewCommand(sSqlSelectExpedientes.ToString)
        Catch ex As Exception

            If Not idbCmdSelectExpedientes Is Nothing Then idbCmdSelectExpedientes.Dispose()
            idbCmdSelectExpedientes = Nothing


            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectExpedientes = Nothing
        End Try

        Return idbCmdSelectExpedientes
    End Function

    Public Function dbCmdUpdateCarpetaDocumento(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iIdCarpeta As Integer, _
                                                ByVal sUsuario As String) As IDbCommand
        Dim sSqlUpdateDocuemnto As StringBuilder
        Dim idbCmdUpdateCarpetaDocumento As IDbCommand

        ' Moves one document to another folder and stamps the last modification date and user; no
        ' other column of the document changes, and the date is taken from Now at build time as in
        ' the insert above.
        Try
            sSqlUpdateDocuemnto = New StringBuilder(412)
            sSqlUpdateDocuemnto.Append("UPDATE documentos SET id_carpeta = ")
            sSqlUpdateDocuemnto.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCarpeta))
            sSqlUpdateDocuemnto.Append(" , ultima_modificacion_fecha =")
            sSqlUpdateDocuemnto.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sSqlUpdateDocuemnto.Append(" , ultima_modificacion_usuario = ")
            sSqlUpdateDocuemnto.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sSqlUpdateDocuemnto.Append(" ")
            sSqlUpdateDocuemnto.Append("WHERE id_expediente = ")
            sSqlUpdateDocuemnto.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSqlUpdateDocuemnto.Append(" AND id_documento = ")
            sSqlUpdateDocuemnto.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            idbCmdUpdateCarpetaDocumento = Database.Item("DBCentral").NewCommand(sSqlUpdateDocuemnto.ToString)
        Catch ex As Exception

            If Not idbCmdUpdateCarpetaDocumento Is Nothing Then
                idbCmdUpdateCarpetaDocumento.Dispose()
                idbCmdUpdateCarpetaDocumento = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlUpdateDocuemnto = Nothing
        End Try

        Return idbCmdUpdateCarpetaDocumento
    End Function

    Public Function dbCmdSelectTipologiaExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim sSqlSelectTipologiaExpediente As StringBuilder
        Dim idbCmdSelectTipologiaExpediente As IDbCommand

        ' Returns one id_tipologia per expedientes_tipologias row of the expediente; because
        ' dbCmdUpdateExpedienteTipologias writes all those rows at once, after such an update they
        ' all carry the same value.
        Try
            sSqlSelectTipologiaExpediente = New StringBuilder(412)
            sSqlSelectTipologiaExpediente.Append("SELECT id_tipologia ")
            sSqlSelectTipologiaExpediente.Append("FROM ")
            sSqlSelectTipologiaExpediente.Append("expedientes_tipologias ")
            sSqlSelectTipologiaExpediente.Append(" ")
            sSqlSelectTipologiaExpediente.Append("WHERE id_expediente = ")
            sSqlSelectTipologiaExpediente.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            idbCmdSelectTipologiaExpediente = Database.Item("DBCentral").NewCommand(sSqlSelectTipologiaExpediente.ToString)
        Catch ex As Exception

            If Not idbCmdSelectTipologiaExpediente Is Nothing Then
                idbCmdSelectTipologiaExpediente.Dispose()
                idbCmdSelectTipologiaExpediente = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectTipologiaExpediente = Nothing
        End Try

        Return idbCmdSelectTipologiaExpediente
    End Function

    'Devuelve el número de expedientes existentes relacionados a uno padre
    Friend Function dbCmdSelectCountExpedientesRelacionados(ByVal iIdExpediente As Integer) As IDbCommand
        Dim sSqlSelectCountExpedienteRelacionado As StringBuilder
        Dim idbCmdSelectCountExpedienteRelacionado As IDbCommand

        ' Counts only rows where the expediente is on the left side, the same rows the OleDb
        ' listing reads; links stored the other way round are not counted, so the figure can be
        ' lower than the number of rows the SQL Server listing returns.
        Try
            sSqlSelectCountExpedienteRelacionado = New StringBuilder(153)
            sSqlSelectCountExpedienteRelacionado.Append("SELECT Count(*) ")
            sSqlSelectCountExpedienteRelacionado.Append("FROM expedientes_relacionados ")
            sSqlSelectCountExpedienteRelacionado.Append("WHERE id_expediente = ")
            sSqlSelectCountExpedienteRelacionado.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSqlSelectCountExpedienteRelacionado.Append(" ")
            idbCmdSelectCountExpedienteRelacionado = Database.Item("DBCentral").NewCommand(sSqlSelectCountExpedienteRelacionado.ToString)
        Catch ex As Exception

            If Not idbCmdSelectCountExpedienteRelacionado Is Nothing Then
                idbCmdSelectCountExpedienteRelacionado.Dispose()
                idbCmdSelectCountExpedienteRelacionado = Nothing

            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectCountExpedienteRelacionado = Nothing
        End Try

        Return idbCmdSelectCountExpedienteRelacionado
    End Function

    'documento asociado a un expediente
    Friend Function dbCmdSelectIdsDeDocumentosDeExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim sSqlSelectIdsDeDocumentosDeExpediente As StringBuilder
        Dim idbCmdSelectIdsDeDocumentosDeExpediente As IDbCommand

        ' Returns just the ids of every document in the expediente across all its folders, whereas
        ' dbCmdSelectDocumentosDeCarpeta limits the list to one folder and adds fecha_visado.
        Try
            sSqlSelectIdsDeDocumentosDeExpediente = New StringBuilder(153)
            sSqlSelectIdsDeDocumentosDeExpediente.Append("SELECT id_documento ")
            sSqlSelectIdsDeDocumentosDeExpediente.Append("FROM documentos ")
            sSqlSelectIdsDeDocumentosDeExpediente.Append("WHERE id_expediente = ")
            sSqlSelectIdsDeDocumentosDeExpediente.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSqlSelectIdsDeDocumentosDeExpediente.Append(" ")
            idbCmdSelectIdsDeDocumentosDeExpediente = Database.Item("DBCentral").NewCommand(sSqlSelectIdsDeDocumentosDeExpediente.ToString)
        Catch ex As Exception

            If Not idbCmdSelectIdsDeDocumentosDeExpediente Is Nothing Then
                idbCmdSelectIdsDeDocumentosDeExpediente.Dispose()
                idbCmdSelectIdsDeDocumentosDeExpediente = Nothing

            End If


            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSqlSelectIdsDeDocumentosDeExpediente = Nothing
        End Try

        Return idbCmdSelectIdsDeDocumentosDeExpediente
    End Function

#End Region

End Module
