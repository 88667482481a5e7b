' Builds, without running them, the SQL commands against the "DBCentral" database for physical
' documentation: the records and their files, the links between documents, colegiados and files,
' the wizard document types, and the lookups of an owner's works and expedientes. Each function
' puts the statement text together in a StringBuilder, turns it into an IDbCommand through
' Database.Item("DBCentral").NewCommand and hands it back, so the caller executes and disposes it.
' The update and insert builders for documentation and files add the fragment from Audit only when
' Audit.IsAuditColumnsPresent is true. Every function handles a failure the same way: it disposes
' any command already made, writes the exception to the log file through LogServer and throws
' LogSavedException.
Imports SolteVan.ComponentesDeServidor
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log

Partial Public Module Consultas
    ''' <summary>
    ''' Rewrites one Documentos_Documentacion_Fisica row, found by iIdDocumentacionFisica, with a
    ''' new documentation id, delegation, entry date and remarks. Fecha_Final is not touched. Values
    ''' go into the text as literals from QueryLiteral, not as bound parameters.
    ''' </summary>
    Friend Function dbCmdUpdateDatosDocumentacionFisica(ByVal iIdDocumentacionFisica As Integer, ByVal iIdDocumentacion As Integer, _
                                           ByVal iIdDelegacion As Integer, ByVal dtFechaEntrada As Date, _
                                    ByVal sObservaciones As String, ByVal oAuditValues() As Object) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try
            ' 295 is only the starting capacity. The builder grows past it when the remarks or the
            ' audit fragment are long.
            sbSQL = New Text.StringBuilder(295)

            Dim strAudit As String = ""
            ' Without audit columns strAudit stays empty and the SET list ends at Observaciones.
            ' Otherwise the fragment follows Observaciones with only a space between them, so a
            ' non-empty fragment has to bring its own leading comma.
            If Audit.IsAuditColumnsPresent Then strAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)

            sbSQL.Append("UPDATE Documentos_Documentacion_Fisica SET ")
            sbSQL.Append(" Id_Documentacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacion))
            sbSQL.Append(",Id_Delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            sbSQL.Append(",Fecha_Entrada = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada))
            sbSQL.Append(",Observaciones = " & Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones) & " ")
            sbSQL.Append(strAudit)
            sbSQL.Append(" WHERE id_Documentacion_Fisica = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacionFisica))


            ' The command holds only the text here and has not been executed. From this point the
            ' caller owns it and must dispose it.
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            ' dbCmd is assigned only as the last step of the Try, so for any failure before that
            ' it is still Nothing and there is nothing to dispose.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            ' The original exception reaches only the log file. Callers get a fresh
            ' LogSavedException that carries none of its details.
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Closes a physical documentation record by stamping Fecha_Final with Now. That is the clock
    ''' of the process building the command, not the database server's time, so the two can differ.
    ''' </summary>
    Friend Function dbCmdUpdateDatosDocumentacionFisicaFechaFinal(ByVal iIdDocumentacionFisica As Integer, _
                                   ByVal oAuditValues() As Object) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New Text.StringBuilder(295)

            Dim strAudit As String = ""
            If Audit.IsAuditColumnsPresent Then strAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)

            sbSQL.Append("UPDATE Documentos_Documentacion_Fisica SET ")
            ' strAudit is appended straight after the date literal with no separator, so when
            ' audit columns exist the fragment must begin with its own comma.
            sbSQL.Append(" Fecha_Final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSQL.Append(strAudit)
            sbSQL.Append(" WHERE id_Documentacion_Fisica = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacionFisica))


            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Lists the files still open (Fecha_Final IS NULL) for one expediente. A value of -1 for
    ''' iIdDocumento or iIdDocumentacion drops that filter. For example, (12, -1, 3) gives WHERE
    ''' Id_Expediente = 12 AND Id_Documentacion = 3 AND Fecha_Final IS NULL.
    ''' </summary>
    Friend Function dbCmdSelectArchivosDocumentacionFisica(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocumentacion As Integer) As IDbCommand
        Dim sbSQL As Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New Text.StringBuilder

            sbSQL.Append("SELECT Id_Archivo, Id_Expediente, Id_Documento, Id_Documentacion, Ruta, Fecha_Entrada, Fecha_Final ")
            sbSQL.Append("FROM Archivos_Documentacion_Fisica ")
            sbSQL.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            If iIdDocumento <> -1 Then sbSQL.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            If iIdDocumentacion <> -1 Then sbSQL.Append(" AND Id_Documentacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacion))
            ' Files closed by dbCmdUpdateArchivoDocumentacionFisicaFechaFinal get a Fecha_Final,
            ' so this condition leaves them out.
            sbSQL.Append(" AND Fecha_Final IS NULL")
            ' Rows come back with the highest Id_Documento first, and within each document by
            ' Id_Documentacion ascending.
            sbSQL.Append(" ORDER BY Id_Documento DESC, Id_Documentacion")
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Inserts one file row with an Id_Archivo the caller supplies, since this code generates no
    ''' key. Fecha_Final is always written as NULL, so the new file shows up at once in
    ''' dbCmdSelectArchivosDocumentacionFisica.
    ''' </summary>
    Friend Function dbCmdInsertArchivoDocumentacionFisica(ByVal iIdArchivo As Integer, ByVal iIdExpediente As Integer, _
                                                          ByVal iIdDocumento As Integer, ByVal iIdDocumentacion As Integer, _
                                                          ByVal sRuta As String, ByVal dtFechaEntrada As Date, _
                                                          ByVal oAuditValues() As Object) As IDbCommand
        Dim sbSQL As Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New Text.StringBuilder()

            Dim sSqlInsertInto As String = ""
            Dim sSqlInsertValues As String = ""

            ' The column-name fragment and the value fragment come from Audit as a pair and must
            ' match in count and order. With no audit columns both stay empty and the statement
            ' has exactly seven columns and seven values.
            If Audit.IsAuditColumnsPresent Then
                sSqlInsertInto = Audit.GetSqlInsertIntoStringForAuditColumns
                sSqlInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' sSqlInsertInto is glued right after "Fecha_Final ", so a non-empty fragment has to
            ' start with a comma. The same holds for sSqlInsertValues after NULL.
            sbSQL.Append("INSERT INTO Archivos_Documentacion_Fisica (Id_Archivo, Id_Expediente, Id_Documento, Id_Documentacion, Ruta, Fecha_Entrada, Fecha_Final " & sSqlInsertInto)
            sbSQL.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacion) & " ")
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sRuta) & " ")
            sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada) & " ")
            ' This NULL lines up with Fecha_Final, the seventh column, and marks the file as open.
            sbSQL.Append(",NULL")
            sbSQL.Append(" " & sSqlInsertValues)
            sbSQL.Append(") ")


            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Changes the documentation id, entry date and path of the file found by iIdArchivo.
    ''' Id_Expediente, Id_Documento and Fecha_Final keep their values.
    ''' </summary>
    Friend Function dbCmdUpdateArchivoDocumentacionFisica(ByVal iIdArchivo As Integer, ByVal iIdDocumentacion As Integer, _
                                                  ByVal dtFechaEntrada As Date, ByVal sRuta As String, _
                                                          ByVal oAuditValues() As Object) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New Text.StringBuilder(295)

            Dim strAudit As String = ""
            If Audit.IsAuditColumnsPresent Then strAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)

            sbSQL.Append("UPDATE Archivos_Documentacion_Fisica SET ")
            sbSQL.Append(" Id_Documentacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacion))
            sbSQL.Append(",Fecha_Entrada = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada))
            sbSQL.Append(",Ruta = " & Database.Item("DBCentral").QueryLiteral.FromString(sRuta) & " ")
            sbSQL.Append(strAudit)
            sbSQL.Append(" WHERE Id_Archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo))
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Closes a file by setting Fecha_Final to Now and, in the same statement, replacing Ruta with
    ''' sRutaNueva. The row keeps the file's new location together with its closing date.
    ''' </summary>
    Friend Function dbCmdUpdateArchivoDocumentacionFisicaFechaFinal(ByVal iIdArchivo As Integer, ByVal sRutaNueva As String, _
                                   ByVal oAuditValues() As Object) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New Text.StringBuilder(295)

            Dim strAudit As String = ""
            If Audit.IsAuditColumnsPresent Then strAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)

            sbSQL.Append("UPDATE Archivos_Documentacion_Fisica SET ")
            ' After this runs, the row no longer meets the Fecha_Final IS NULL filter of
            ' dbCmdSelectArchivosDocumentacionFisica.
            sbSQL.Append(" Fecha_Final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSQL.Append(",Ruta = " & Database.Item("DBCentral").QueryLiteral.FromString(sRutaNueva) & " ")
            sbSQL.Append(strAudit)
            sbSQL.Append(" WHERE id_Archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo))


            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Links a file to a document and a colegiado of an expediente. Unlike the other builders, the
    ''' extra columns and values arrive from the caller as ready-made fragments rather than from
    ''' Audit.
    ''' </summary>
    Friend Function dbCmdInsertDocumentosColegiadosArchivos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdArchivo As Integer, ByVal sInsertInto As String, ByVal sInsertValues As String) As IDbCommand
        Dim sbSql As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSql = New Text.StringBuilder(500)

            sbSql.Append("INSERT INTO documentos_colegiados_archivos ( id_expediente , id_documento , id_colegiado, ")
            sbSql.Append(" id_archivo ")

            ' sInsertInto follows "id_archivo " with no comma added, so a non-empty fragment must
            ' start with one. sInsertValues after iIdArchivo follows the same rule.
            sbSql.Append(sInsertInto)
            sbSql.Append(") VALUES ( ")
            ' The integers go in through StringBuilder.Append, using their plain decimal text
            ' rather than QueryLiteral.
            sbSql.Append(iIdExpediente)
            sbSql.Append(" , ")
            sbSql.Append(iIdDocumento)
            sbSql.Append(" , ")
            sbSql.Append(iIdColegiado)
            sbSql.Append(" , ")
            sbSql.Append(iIdArchivo)
            sbSql.Append(" ")

            sbSql.Append(sInsertValues)
            sbSql.Append(")")
            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Returns, for one thematic group, municipal authorization type and language, the wizard
    ''' document titles with the phase each belongs to. Only titles with no fecha_final are
    ''' included, and the title and phase names must both exist in that language.
    ''' </summary>
    Friend Function sQueryTiposAutorizacionMunicipalGruposTematicosDocumentos(ByVal iIdGrupoTematico As Integer, _
                                                                              ByVal iIdAutorizacionMunicipal As Integer, _
                                                                              ByVal iIdIdioma As Integer) As IDbCommand

        Dim sbSql As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sbSql = New Text.StringBuilder(168)

            ' "Fase" and "[Tipo de Documentacion]" both carry the phase name. Documento is the
            ' title name with two leading spaces, Obligatorio is always an empty string, and str()
            ' turns the Visado and Rexistro flags into text.
            sbSql.Append(" Select TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo,Tipos_Wizard_Fases.id_tipo_fase, " & _
                "Tipos_Wizard_Fases_Idiomas.Nombre As Fase,Tipos_Wizard_Fases_Idiomas.Nombre As [Tipo de Documentacion], " & _
                "'  ' + TIPOS_Documentos_Titulos_Idiomas.Nombre As Documento, '' as Obligatorio, str(Tipos_Wizard_Documentos_Grupos_Tematicos.Visado) as Visado, str(Tipos_Wizard_Documentos_Grupos_Tematicos.Rexistro) as Rexistro,  " & _
                "Tipos_Wizard_Documentos_Grupos_Tematicos.visado_obrigatorio, Tipos_Wizard_Documentos_Grupos_Tematicos.rexistro_obrigatorio ")
            sbSql.Append(" FROM(((Tipos_Wizard_Documentos_Grupos_Tematicos INNER JOIN TIPOS_Documentos_Titulos ")
            sbSql.Append(" On Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_documento_titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo) ")
            sbSql.Append(" INNER Join TIPOS_Documentos_Titulos_Idiomas On TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos_Idiomas.Id_Tipo_Documento_Titulo) ")
            sbSql.Append(" INNER Join Tipos_Wizard_Fases On Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Fase = Tipos_Wizard_Fases.Id_Tipo_Fase) ")
            sbSql.Append(" INNER Join Tipos_Wizard_Fases_Idiomas On Tipos_Wizard_Fases.Id_Tipo_Fase = Tipos_Wizard_Fases_Idiomas.Id_Tipo_Fase ")
            sbSql.Append(" WHERE ( ")
            sbSql.Append("((Tipos_documentos_titulos_idiomas.id_idioma = " & iIdIdioma.ToString & " ) And ( Tipos_Wizard_Fases_Idiomas.id_idioma= " & iIdIdioma.ToString & " )) And ((Tipos_documentos_titulos.fecha_final) Is Null)) ")
            sbSql.Append(" And id_tipo_Grupo_tematico= " & iIdGrupoTematico.ToString)
            sbSql.Append(" And Id_tipo_autorizacion_municipal = " & iIdAutorizacionMunicipal.ToString)
            ' When Constantes.TORNERA is False, only rows marked Tramitacion_exclusiva_fisica=1 or
            ' siempre_activo_gestion=1 are kept. When it is True, no such filter applies.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA = False Then  'Tramitacion_exclusiva_fisica
                sbSql.Append(" And (Tramitacion_exclusiva_fisica=1 or siempre_activo_gestion=1) ")
            End If
            ' Phases come out in their configured order, and the documents within each phase in
            ' the order from the thematic group table.
            sbSql.Append(" order by Tipos_Wizard_Fases.orden, Tipos_Wizard_Documentos_Grupos_Tematicos.orden ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
            ' The returned value is fixed here. Setting dbCmd to Nothing in Finally only clears
            ' the local, and the caller still receives the command.
            Return dbCmd
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            sbSql = Nothing
            dbCmd = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the distinct document ids (Id_Trabajo) of one expediente linked to a colegiado whose
    ''' Id_Entidad is pIdPropietario, skipping rows where anulado is set.
    ''' </summary>
    Public Function dbCmdSelectTrabajoDePropietario(ByVal iIdExpediente As Integer, _
                                 ByVal iIdTrabajo As Integer, ByVal pIdPropietario As Integer) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New Text.StringBuilder

            sbSQL = New Text.StringBuilder
            sbSQL.Append(" Select  distinct  Documentos_Colegiados.Id_Documento As Id_Trabajo ")
            sbSQL.Append(" From Documentos_Colegiados INNER Join ")
            ' The WHERE test on Documentos_Colegiados.Id_Expediente throws away the rows the right
            ' outer join adds with no matching document. As a result, only documents actually
            ' linked come back.
            sbSQL.Append(" Documentos On Documentos_Colegiados.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados.Id_Documento = Documentos.Id_Documento RIGHT OUTER Join ")
            sbSQL.Append(" ARQ_Colegiados On Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado ")
            sbSQL.Append(" Where ARQ_Colegiados.Id_Entidad = " & pIdPropietario.ToString & "  and anulado is null")
            sbSQL.Append(" And Documentos_Colegiados.Id_Expediente = " & iIdExpediente.ToString & "  ")
            ' iIdTrabajo of zero or less means every document of the expediente. For example, 5
            ' narrows the result to document 5, which is either returned or absent.
            If iIdTrabajo > 0 Then sbSQL.Append(" And Documentos_Colegiados.Id_documento = " & iIdTrabajo.ToString & "  ")
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Does the same lookup as dbCmdSelectTrabajoDePropietario, but goes through the
    ''' Documentos_Colegiados_Sociedades links instead of Documentos_Colegiados.
    ''' </summary>
    Public Function dbCmdSelectTrabajoDePropietarioEnSociedad(ByVal iIdExpediente As Integer, _
                                 ByVal iIdTrabajo As Integer, ByVal pIdPropietario As Integer) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New Text.StringBuilder

            sbSQL.Append(" Select  distinct  Documentos_Colegiados_Sociedades.Id_Documento As Id_Trabajo ")
            sbSQL.Append(" From Documentos_Colegiados_sociedades INNER Join ")
            sbSQL.Append(" Documentos On Documentos_Colegiados_sociedades.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados_sociedades.Id_Documento = Documentos.Id_Documento RIGHT OUTER Join ")
            sbSQL.Append(" ARQ_Colegiados On Documentos_Colegiados_sociedades.Id_Colegiado = ARQ_Colegiados.Id_Colegiado ")
            sbSQL.Append(" Where ARQ_Colegiados.Id_Entidad = " & pIdPropietario.ToString & " and anulado is null")
            sbSQL.Append(" And Documentos_Colegiados_Sociedades.Id_Expediente = " & iIdExpediente.ToString & "  ")
            If iIdTrabajo > 0 Then sbSQL.Append(" And Documentos_Colegiados_Sociedades.Id_documento = " & iIdTrabajo.ToString & "  ")
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function
    Public Function dbCmdSelectIdExpedienteCodigo(ByVal sCodigoExpediente As String, ByVal pIdPropietario As Integer) As IDbCommand
        Dim sbSQL As Text.StringBuilder
        Dim dbCmd As IDbCommand
        'intenta hallar la id del expediente con un cod completo
        Try
            sbSQL = New Text.StringBuilder()
            sbSQL.Append(" Select distinct Expedientes.Id_Expediente")
            sbSQL.Append(" FROM  Expedientes INNER JOIN Documentos On Expedientes.Id_Expediente = Documentos.Id_Expediente INNER JOIN Documentos_Colegiados ")
            sbSQL.Append(" On (Documentos_Colegiados.Id_Expediente=Documentos.Id_Expediente ")
            ' pIdPropietario is an Integer, so it is concatenated directly. The expediente code,
            ' being text, goes through FromString.
            sbSQL.Append(" And Documentos_Colegiados.Id_documento=Documentos.Id_documento And Documentos_Colegiados.Id_Colegiado = " & pIdPropietario & ") ")
            sbSQL.Append("WHERE expediente_codigo = " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoExpediente) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Gathers every expediente the user reaches, with its address and municipality name in the
    ''' given language, as the union of two branches with the same 14 columns in the same order.
    ''' UNION also removes rows that are identical across the branches.
    ''' </summary>
    Public Function dbCmdGetUniversoUsuario(ByVal pIdPropietario As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Dim sbSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sbSQL = New Text.StringBuilder

            ' The first branch covers expedientes where pIdPropietario is a colegiado on a
            ' document. It returns one row per document, encargante and colegiado of that
            ' document, with each colegiado mapped to Id_Colegiado_Actual and its entity.
            sbSQL.Append(" Select Expedientes.Id_Expediente, Expedientes.Expediente_Codigo_Estudio, Expedientes.Expediente_Codigo, Expedientes.Titulo, DATOS_Domicilios.Piso, DATOS_Domicilios.Numero, DATOS_Domicilios.Calle, DATOS_Domicilios.Codigo_Postal, Municipios.Nombre As Concello, Documentos_Encargantes.id_Encargante, YEAR(Documentos.Fecha_Entrada) As ano, Documentos.ID_Documento, Colegiados_Expediente.Id_Colegiado, Colegiados_Expediente.Id_Entidad_Colegiado ")
            sbSQL.Append(" FROM" & vbTab & "Documentos_Colegiados ")
            sbSQL.Append(" INNER JOIN Documentos On Documentos_Colegiados.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados.Id_Documento = Documentos.Id_Documento  ")
            sbSQL.Append(" INNER JOIN Expedientes On Documentos.Id_Expediente = Expedientes.Id_Expediente  ")
            ' Because these are inner joins, an expediente with no domicile, or whose municipality
            ' has no name in iIdIdioma, is left out of this branch.
            sbSQL.Append(" INNER JOIN DATOS_Objetos_Domicilios On DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ")
            sbSQL.Append(" INNER JOIN DATOS_Domicilios On DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ")
            sbSQL.Append(" INNER JOIN TIPOS_Areas_Geograficas_Idiomas As Municipios On Municipios.Id_Area = DATOS_Domicilios.Id_Municipio ")
            sbSQL.Append(" INNER JOIN Documentos_Encargantes On Documentos_Encargantes.Id_Expediente = Expedientes.Id_Expediente ")
            sbSQL.Append(" INNER JOIN (Select DISTINCT Id_Colegiado_Actual As Id_Colegiado, Id_Entidad As Id_Entidad_Colegiado,  Id_Documento, Id_Expediente FROM ARQ_Colegiados ")
            sbSQL.Append(" INNER JOIN Documentos_Colegiados On Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado ) As Colegiados_Expediente On ")
            sbSQL.Append(" Colegiados_Expediente.Id_Documento = Documentos_Colegiados.Id_Documento And Colegiados_Expediente.Id_Expediente = Documentos_Colegiados.Id_Expediente  ")
            sbSQL.Append(" WHERE Documentos_Colegiados.Id_Colegiado = " & pIdPropietario.ToString & " And Municipios.Id_Idioma =  " & iIdIdioma.ToString)
            ' The GROUP BY covers every selected column, so it removes duplicate rows much like
            ' DISTINCT. It groups on Fecha_Entrada itself rather than on its year.
            sbSQL.Append(" GROUP BY Expedientes.Titulo, DATOS_Domicilios.Piso, DATOS_Domicilios.Numero, DATOS_Domicilios.Calle, DATOS_Domicilios.Codigo_Postal, ")
            sbSQL.Append(" Expedientes.Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio, Municipios.Nombre, ")
            sbSQL.Append(" Documentos_Encargantes.id_Encargante, Documentos.Fecha_Entrada, Expedientes.Id_Expediente, Documentos.Id_Documento, Colegiados_Expediente.Id_Colegiado, Colegiados_Expediente.Id_Entidad_Colegiado  ")
            sbSQL.Append(" UNION ")
            ' The second branch covers expedientes owned by the entity of any ARQ_Colegiados row
            ' whose Id_Colegiado_Actual is pIdPropietario. It has no document data, so
            ' id_Encargante, ano and Id_Documento are NULL.
            sbSQL.Append(" Select Expedientes.Id_Expediente, Expedientes.Expediente_Codigo_Estudio, Expedientes.Expediente_Codigo, Expedientes.Titulo, DATOS_Domicilios.Piso, DATOS_Domicilios.Numero, DATOS_Domicilios.Calle, DATOS_Domicilios.Codigo_Postal,  Municipios.Nombre As Concello, NULL As id_Encargante, NULL As ano, NULL As Id_Documento, ARQ_Colegiados.Id_Colegiado_Actual As Id_Colegiado, ARQ_Colegiados.Id_Entidad As Id_Entidad_Colegiado ")
            sbSQL.Append(" FROM" & vbTab & "Expedientes ")
            sbSQL.Append(" INNER JOIN Expedientes_Propietarios On Expedientes_Propietarios.Id_Expediente = Expedientes.Id_Expediente ")
            ' This join has no column link to Expedientes. The owner match is made in the WHERE,
            ' which compares Id_Entidad_Propietario with the colegiado's Id_Entidad.
            sbSQL.Append(" INNER JOIN ARQ_Colegiados On  ARQ_Colegiados.Id_Colegiado_Actual = " & pIdPropietario.ToString)
            sbSQL.Append(" INNER JOIN DATOS_Objetos_Domicilios On DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ")
            sbSQL.Append(" INNER JOIN DATOS_Domicilios On DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ")
            sbSQL.Append(" INNER JOIN TIPOS_Areas_Geograficas_Idiomas As Municipios On Municipios.Id_Area = DATOS_Domicilios.Id_Municipio ")
            sbSQL.Append(" WHERE Expedientes_Propietarios.Id_Entidad_Propietario = ARQ_Colegiados.Id_Entidad And Municipios.Id_Idioma =  " & iIdIdioma.ToString)
            sbSQL.Append(" GROUP BY Expedientes.Titulo, DATOS_Domicilios.Piso, DATOS_Domicilios.Numero, DATOS_Domicilios.Calle, DATOS_Domicilios.Codigo_Postal, ")
            sbSQL.Append(" Expedientes.Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio, Municipios.Nombre, Fecha_Entrada, Expedientes.Id_Expediente, ARQ_Colegiados.Id_Colegiado_Actual, ARQ_Colegiados.Id_Entidad ")
            ' Any column added to one branch must be added at the same position in the other, or
            ' the UNION no longer lines up.
            dbCmd = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

        Return dbCmd
    End Function

End Module
