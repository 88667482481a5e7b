' Builds SQL commands against the "DBCentral" database for document and title types, their
' complexity multipliers, document states shown on a progress bar, and surfaces to be scaled, plus
' one insert into document states. Each builder appends fragments to a StringBuilder, writes ids
' and dates directly into the text, and returns the unexecuted command from NewCommand. Ids and
' dates are written either through QueryLiteral helpers or by plain concatenation. Several
' overloads treat a calculation version of -1 as "no version": they read tipos_documentos_titulos,
' while any other value uses tipos_documentos_titulos_complejidad_valores filtered by id_version.
' Every method logs any exception with LogServer.SaveErrorInLogFile and rethrows a new
' LogSavedException, and the TORNERA constant changes which columns or rows two of the queries
' return.
Imports Generic
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor

Partial Public Module Consultas

#Region "Tipos Documentos Titulos"
    ''' <summary>
    ''' Reads multiplicador_Complejidad straight from the type row with no date window, whereas the
    ''' public overload below takes it from the dated multipliers table. Example: id 7 produces
    ''' "SELECT multiplicador_Complejidad FROM tipos_documentos_titulos WHERE
    ''' id_tipo_documento_titulo = 7 ". The 177 passed to StringBuilder here and in the other
    ''' builders is only an initial capacity; longer text still grows the buffer.
    ''' </summary>
    Friend Function dbCmdSelectTiposDocumentosTitulosMultiplicadorComplejidadValor(ByVal iIdTipoDocumentoTitulo As Integer) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(177)

            sbSql.Append("SELECT multiplicador_Complejidad ")
            sbSql.Append("FROM tipos_documentos_titulos ")
            sbSql.Append("WHERE id_tipo_documento_titulo = ")
            sbSql.Append(iIdTipoDocumentoTitulo)
            sbSql.Append(" ")

            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Joins the type to Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores through
    ''' id_Multiplicador_Complejidad and keeps only multiplier rows whose Fecha_Inicial to
    ''' Fecha_final range contains dtFecha, with both ends inclusive. If no range covers the date,
    ''' the command returns no rows. If ranges overlap on that date, it returns more than one row.
    ''' </summary>
    Public Function dbCmdSelectTiposDocumentosTitulosMultiplicadorComplejidadValor(ByVal iIdTipoDocumentoTitulo As Integer, ByVal dtFecha As DateTime) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(177)

            sbSql.Append("SELECT Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores.multiplicador_Complejidad as multiplicador_Complejidad ")
            sbSql.Append("FROM tipos_documentos_titulos,Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores ")
            sbSql.Append(" WHERE tipos_documentos_titulos.id_Multiplicador_Complejidad=Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores.id_Multiplicador_Complejidad ")
            sbSql.Append(" AND id_tipo_documento_titulo = " & iIdTipoDocumentoTitulo.ToString())

            ' Both bounds render the same dtFecha through QueryLiteral.FromDateTime, so the date
            ' literal follows DBCentral's own format rules rather than the local culture.
            sbSql.Append(" AND Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores.Fecha_Inicial<=" & Database("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sbSql.Append(" AND Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores.Fecha_final>=" & Database("DBCentral").QueryLiteral.FromDateTime(dtFecha))


            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' SELECT * makes the returned column set follow the table's current schema, so readers of this
    ''' result should look up columns by name.
    ''' </summary>
    Friend Function dbCmdSelectTipoDocumentosTitulos(ByVal iIdTipoDocumentoTitulo As Integer) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(177)

            sbSql.Append("SELECT * ")
            sbSql.Append("FROM tipos_documentos_titulos ")
            sbSql.Append("WHERE id_tipo_documento_titulo = ")
            sbSql.Append(iIdTipoDocumentoTitulo)
            sbSql.Append(" ")

            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reads the localized name from tipos_documentos_titulos_idiomas; a type with no row for that
    ''' language yields an empty result. Example: (3, 2) ends with "WHERE id_tipo_documento_titulo =
    ''' 3  And id_idioma = 2".
    ''' </summary>
    Friend Function dbCmdSelectTiposDocumentosTitulosNombre(ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(177)

            sbSql.Append("SELECT Nombre ")
            sbSql.Append("FROM tipos_documentos_titulos_idiomas ")
            sbSql.Append("WHERE id_tipo_documento_titulo = ")
            sbSql.Append(iIdTipoDocumentoTitulo)
            sbSql.Append(" ")
            sbSql.Append(" And id_idioma = ")
            sbSql.Append(iIdIdioma)

            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns only the Custodia and Visado flags of the type assigned to one document. The
    ''' document is found by its expediente and document id pair and joined to its type through
    ''' id_tipo_documento_titulo.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoTipoDocumentoParaAvisos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(303)

            sbSql.Append(" Select tdt.Custodia as Custodia, tdt.Visado as Visado ")
            sbSql.Append("FROM tipos_documentos_titulos AS tdt , documentos AS doc ")
            sbSql.Append("WHERE doc.id_tipo_documento_titulo = tdt.id_tipo_documento_titulo  ")
            sbSql.Append(" AND Doc.Id_Expediente = ")
            sbSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" AND Doc.Id_Documento = ")
            sbSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSql.Append(" ")

            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' A version of -1 returns every tdt column from the base type table. Any other version returns
    ''' an explicit list in which prices, difficulty, multiplier, coefficient and several permission
    ''' flags come from tdtcv, the version-specific values table, and the remaining columns come
    ''' from tdt.
    ''' </summary>
    Public Function dbCmdSelectDocumentoTipoDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdVersionCalculo As Integer) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(303)

            ' The -1 test is made three times, for the select list, for the FROM/WHERE clause and
            ' for the version filter. All three must agree, because the tdtcv alias and id_version
            ' only exist in the versioned FROM clause.
            If iIdVersionCalculo = -1 Then
                sbSql.Append(" SELECT tdt.* ")
            Else
                ' Unqualified names such as Descripcion, Custodia or Ordinal_Fase resolve by name
                ' across tdt, tdtcv and doc. Adding a column of the same name to another of those
                ' tables would make them ambiguous.
                sbSql.Append(" SELECT     tdt.Id_Tipo_Documento_Titulo , tdt.Id_Tipo_Trabajo , Descripcion , Barema , Visa , Devenga , ")
                sbSql.Append(" Sella, VisaAdm, Genera_Certificado, Prioridad, Genera_Copias, ")
                sbSql.Append(" tdtcv.Precio_Fijo, tdtcv.Precio, tdtcv.Dificultad_Fija,tdtcv.Dificultad , tdtcv.Proporcion_PE  , tdtcv.Multiplicador_Complejidad , ")
                sbSql.Append(" tdtcv.Id_Multiplicador_Complejidad , tdtcv.Requiere_Superficies, ")
                sbSql.Append(" tdtcv.Coeficiente_Precio, tdtcv.Permite_Documentacion_Previa_Visada, tdtcv.Permite_Cambio_Uso, tdtcv.Ocultar_Tipo_Obra, ")
                sbSql.Append(" Siempre_Activo_Gestion, Siempre_Activo_Estudio, Tramitacion_Exclusiva_Fisica, ")
                sbSql.Append(" Avisos_Registro, Avisos_Economicos, Custodia, Visado, Valido_En_Municipios, ")
                sbSql.Append(" Visible_Administracion, Mostrar_En_Certificado_Obras_Tramitadas, tdt.Fecha_Inicial, tdt.Fecha_Final, ")
                sbSql.Append(" Necesita_Cumplir_politica_Firma , Ordinal_Fase ")
            End If

            If iIdVersionCalculo = -1 Then
                sbSql.Append("FROM tipos_documentos_titulos AS tdt , documentos AS doc  ")
                sbSql.Append("WHERE doc.id_tipo_documento_titulo = tdt.id_tipo_documento_titulo  ")

            Else
                ' In the versioned branch, tdtcv is tied to the type by id_tipo_documento_titulo
                ' only; the version is narrowed further down by the id_version condition.
                sbSql.Append("FROM tipos_documentos_titulos AS tdt, tipos_documentos_titulos_complejidad_valores AS tdtcv, documentos AS doc ")
                sbSql.Append("WHERE doc.id_tipo_documento_titulo = tdt.id_tipo_documento_titulo And tdt.id_tipo_documento_titulo=tdtcv.id_tipo_documento_titulo ")
            End If
            sbSql.Append(" AND Doc.Id_Expediente = ")
            sbSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" AND Doc.Id_Documento = ")
            sbSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSql.Append(" ")

            ' Example: (10, 2, 5) ends with "AND Doc.Id_Documento = 2  AND id_version = 5 ", while
            ' with -1 the text stops after the document id.
            If iIdVersionCalculo <> -1 Then
                sbSql.Append(" AND id_version = ")
                sbSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdVersionCalculo))
                sbSql.Append(" ")
            End If

            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Forwards -1 as the version, so callers get the unversioned SELECT tdt.* form. A failure
    ''' inside the inner call is logged there, then caught and logged again by this method's own
    ''' handler.
    ''' </summary>
    Public Function dbCmdSelectDocumentoTipoDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Try
            Return dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento, -1)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns the full multiplier row for the type of one document, valid at dtFechaEntrada. With
    ''' -1 the multiplier id comes from tipos_documentos_titulos. Otherwise the same tdt alias
    ''' points at tipos_documentos_titulos_complejidad_valores, and the id_version filter picks the
    ''' row for that version.
    ''' </summary>
    Public Function dbCmdSelectDocumentoTipoDocumentoMultiplicadorComplejidad(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dtFechaEntrada As DateTime, ByVal iIdVersionCalculo As Integer) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(303)

            sbSql.Append(" Select  Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores.* ")

            If iIdVersionCalculo = -1 Then
                ' Both branches alias their type table as tdt so the WHERE clause below can be
                ' shared; any column referenced through tdt must exist in both tables.
                sbSql.Append("FROM tipos_documentos_titulos AS tdt , documentos AS doc, Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores ")
            Else
                sbSql.Append("FROM tipos_documentos_titulos_complejidad_valores AS tdt , documentos AS doc, Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores ")
            End If
            sbSql.Append(" WHERE Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores.id_multiplicador_complejidad=tdt.id_multiplicador_complejidad ")

            sbSql.Append(" AND doc.id_tipo_documento_titulo = tdt.id_tipo_documento_titulo  ")
            sbSql.Append(" AND Doc.Id_Expediente = ")
            sbSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" AND Doc.Id_Documento = ")
            sbSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' The date window is inclusive at both ends, as in the two-argument multiplier lookup
            ' above.
            sbSql.Append(" AND Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores.Fecha_Inicial<=" & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada))
            sbSql.Append(" AND Tipos_Coeficientes_Calculo_Complejidad_Multiplicadores.Fecha_final>=" & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada))
            If iIdVersionCalculo <> -1 Then
                sbSql.Append(" AND Id_version = ")
                sbSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdVersionCalculo))
            End If
            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Finds the document by Id_Objeto_Unico_Workflow rather than by the expediente and document
    ''' pair, and returns the pricing, visa and difficulty settings of its type.
    ''' </summary>
    Public Function dbCmdSelectDocumentoTipoDocumento(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(303)

            ' With TORNERA set, Genera_Certificado, Genera_Copias and
            ' Aprueba_Tecnicamente_No_Visa are not selected. Code reading this result must not
            ' expect those columns in that mode.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                sbSql.Append("SELECT tdt.barema , tdt.visa , tdt.devenga , tdt.sella, tdt.visaADM, doc.id_Tipo_Documento_Titulo, tdt.Genera_Certificado, ")
                sbSql.Append("tdt.Genera_Copias as Genera_Copias,tdt.precio_fijo, tdt.precio, tdt.obligatorio, tdt.Dificultad, tdt.Dificultad_Fija, ")
                sbSql.Append("tdt.Proporcion_PE, tdt.Permite_Documentacion_Previa_Visada, Permite_Cambio_Uso, Ocultar_Tipo_Obra, Multiplicador_Complejidad, Coeficiente_Precio, ")
                sbSql.Append("Aprueba_Tecnicamente_No_Visa ")
            Else
                sbSql.Append("SELECT tdt.barema , tdt.visa , tdt.devenga , tdt.sella, tdt.visaADM, doc.id_Tipo_Documento_Titulo,tdt.precio_fijo, tdt.precio,tdt.obligatorio, tdt.Dificultad, tdt.Dificultad_Fija, ")
                sbSql.Append("tdt.Proporcion_PE, tdt.Permite_Documentacion_Previa_Visada, Permite_Cambio_Uso, Ocultar_Tipo_Obra, Multiplicador_Complejidad, Coeficiente_Precio ")
            End If
            ' The type row is joined on the document's id_tipo_documento_titulo, so a document
            ' whose type has no matching row produces no result.
            sbSql.Append("FROM tipos_documentos_titulos AS tdt , documentos AS doc ")
            sbSql.Append("WHERE doc.id_tipo_documento_titulo = tdt.id_tipo_documento_titulo  ")
            sbSql.Append(" AND Doc.Id_Objeto_Unico_Workflow = ")
            sbSql.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdObjetoWorkflow))
            sbSql.Append(" ")

            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest id_fase recorded for an expediente in documentos_fases_edificacion.
    ''' Under standard SQL, MAX over no rows still yields one row holding NULL, so the reader must
    ''' handle DBNull for an expediente with no phases.
    ''' </summary>
    Friend Function dbCmdSelectMaximoIdFase(ByVal iIdExpediente As Integer) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(169)

            sbSql.Append("SELECT max ( id_fase ) ")
            sbSql.Append("FROM documentos_fases_edificacion ")
            sbSql.Append("WHERE id_expediente = ")
            sbSql.Append(iIdExpediente)
            sbSql.Append(" ")

            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function


    ''' <summary>
    ''' By default (bSoloActivas True) only rows with a null Fecha_Eliminacion are returned, and
    ''' that column is left out. With False, deleted rows are included too, and fecha_eliminacion is
    ''' added so the caller can tell them apart.
    ''' </summary>
    Friend Function dbCmdSelectDocumentos_Superficies_Baremar(ByVal iidexpediente As Integer, ByVal iiddocumento As Integer, Optional ByVal bSoloActivas As Boolean = True) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(433)

            sbSql.Append("SELECT id_superficie , id_expediente , id_documento , planta , id_tipo_planta,id_tipo_superficie ")
            sbSql.Append(", id_coeficiente_uso_ct , ct , id_coeficiente_uso_cu , cu , numero_plantas ")
            sbSql.Append(", superficie ")
            ' This column choice and the filter further down are both driven by bSoloActivas and
            ' must be changed together.
            If Not bSoloActivas Then
                sbSql.Append(", fecha_eliminacion ")
            End If


            sbSql.Append("FROM documentos_superficies_baremar ")
            sbSql.Append("WHERE id_expediente = ")
            sbSql.Append(iidexpediente)
            sbSql.Append(" AND id_documento = ")
            sbSql.Append(iiddocumento)
            sbSql.Append(" ")
            If bSoloActivas Then
                sbSql.Append(" AND Fecha_Eliminacion is null")
            End If


            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Generic single-table read: sTable, sField and sFilter are inserted verbatim, so the caller
    ''' passes complete SQL text, such as a column list or a condition with any literals already
    ''' written in SQL form. In VB, a Nothing string compares equal to "", so both an empty and a
    ''' null filter omit the WHERE clause and return every row of the table.
    ''' </summary>
    Friend Function dbCmdSelectValueFromTableWithFilter(ByVal sTable As String, ByVal sField As String, ByVal sFilter As String) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(550)

            sbSql.Append("SELECT " & sField & " FROM " & sTable)

            If sFilter <> "" Then
                sbSql.Append(" WHERE ")
                sbSql.Append(" " & sFilter & " ")
            End If

            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Lists the current states of one document, meaning those with fecha_final null, that have a
    ''' place on the progress bar (orden_barra_progreso not null), with their short name in the
    ''' given language. DISTINCT drops duplicate rows that the joins can produce. Sorting by
    ''' orden_barra_progreso descending puts the state furthest along the bar first.
    ''' </summary>
    Friend Function dbCmdSelectEstadosDocumentoBarraProgreso(ByVal iId_Expediente As Integer, ByVal iId_Documento As Integer, ByVal iId_Idioma As Integer) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(1281)

            sbSql.Append("SELECT distinct estados_documentos.id_estado_documento , documentos.id_documento ")
            sbSql.Append(", documentos.id_expediente , tipos_estados_documento_idiomas.nombre_corto, orden_barra_progreso, estados_documentos.id_objeto_unico_workflow ,  tipos_estados_documento_idiomas.id_estado_documento, tipos_estados_documento_idiomas.id_idioma ")
            sbSql.Append("FROM ((estados_documentos ")
            sbSql.Append("INNER JOIN documentos On estados_documentos.id_objeto_unico_workflow ")
            sbSql.Append("= documentos.id_objeto_unico_workflow ")
            sbSql.Append(")INNER JOIN tipos_estados_documento_idiomas On ")
            sbSql.Append("estados_documentos.id_estado_documento = tipos_estados_documento_idiomas.id_estado_documento ")
            sbSql.Append(")INNER JOIN tipos_estados_documento On estados_documentos.id_estado_documento ")
            sbSql.Append("= tipos_estados_documento.id_estado_documento And ")
            sbSql.Append("tipos_estados_documento_idiomas.id_estado_documento = tipos_estados_documento.id_estado_documento ")
            sbSql.Append("WHERE ( documentos.id_documento = ")
            sbSql.Append(iId_Documento)
            sbSql.Append(" ) And ( documentos.id_expediente ")
            sbSql.Append("= ")
            sbSql.Append(iId_Expediente)
            sbSql.Append(" ) And ( tipos_estados_documento_idiomas.id_idioma ")
            sbSql.Append("= ")
            sbSql.Append(iId_Idioma)
            sbSql.Append(" ) And ( tipos_estados_documento.orden_barra_progreso ")
            sbSql.Append("Is Not NULL ) ")
            sbSql.Append(" And ( estados_documentos.fecha_final Is null ) ")
            sbSql.Append("ORDER BY tipos_estados_documento.orden_barra_progreso DESC ")

            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Lists every state that has a place on the progress bar, with its short name in the given
    ''' language, in ascending bar order. This gives the full sequence of steps that the
    ''' per-document query above can be matched against. When TORNERA is set, the Otros state is
    ''' left out of the sequence.
    ''' </summary>
    Friend Function dbCmdSelectTodosEstadosDocumentoBarraProgreso(ByVal iId_Idioma As Integer) As IDbCommand
        Try
            Dim sbSql As New Text.StringBuilder(540)

            sbSql.Append("Select tipos_estados_documento.id_estado_documento,tipos_estados_documento_idiomas.nombre_corto ")
            sbSql.Append("FROM tipos_estados_documento ")
            sbSql.Append("INNER JOIN tipos_estados_documento_idiomas On ")
            sbSql.Append("tipos_estados_documento.id_estado_documento = tipos_estados_documento_idiomas.id_estado_documento ")
            sbSql.Append("WHERE ( tipos_estados_documento_idiomas.id_idioma = " & iId_Idioma & " ")
            sbSql.Append(") And ( tipos_estados_documento.orden_barra_progreso Is Not NULL ) ")
            If ComponentesDeServidor.Constantes.TORNERA Then
                sbSql.Append(" And ( tipos_estados_documento.id_estado_documento<> " & Constantes.EstadosDocumento.Otros & ") ")
            End If
            sbSql.Append("ORDER BY tipos_estados_documento.orden_barra_progreso ")

            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Opens a new state for a workflow object, with fecha_inicial set to the current local time of
    ''' this process and fecha_final NULL. A null fecha_final is what the progress-bar queries treat
    ''' as current. This command only inserts; it does not set fecha_final on any earlier row.
    ''' </summary>
    Public Function dbCmdInsertEstadoDocumento(ByVal iIdEstadoDocumento As Constantes.EstadosDocumento, _
                                                ByVal iIdObjetoWorkFlow As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Try
            Dim sbSql As New System.Text.StringBuilder

            Dim sColumns As String = ""
            Dim sValues As String = ""
            ' sColumns and sValues are filled under the same condition, so the audit column names
            ' and their values are added to the INSERT together or not at all.
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sColumns = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sValues = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If


            sbSql.Append("INSERT INTO estados_documentos ( id_estado_documento ")
            sbSql.Append(", id_objeto_unico_workflow , fecha_inicial , fecha_final " & sColumns & " ) VALUES ")
            ' The state id and workflow id are concatenated directly, while the date goes through
            ' QueryLiteral.FromDateTime so it matches DBCentral's literal format.
            sbSql.Append("(  " & iIdEstadoDocumento & " ," & iIdObjetoWorkFlow & "  , " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & ", NULL " & sValues & ") ")
            Return Database("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Convenience overload: it passes only the workflow state, expediente and document to the
    ''' eight-argument overload. The other arguments are Nothing twice, a Number built from Nothing,
    ''' and two empty strings.
    ''' </summary>
    Friend Function dbCmdSelectEstadosWorkFlowDocumento(ByVal iEstadoWorkflow As Constantes.EstadosWorkflow, _
                                                        ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer) As IDbCommand
        Try

            Return dbCmdSelectEstadosWorkFlowDocumento(iEstadoWorkflow, Nothing, Nothing, _
                                                    New Generic.ServiceComponents.Number(Nothing), "", "", iIdExpediente, iIdDocumento)

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function
#End Region


End Module
