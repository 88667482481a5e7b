' Builds IDbCommand objects on the database entry named "DBCentral" that read or update document
' structures, their file links, case files, folders, documents, stamps and signature instances,
' and that stamp ultima_modificacion_fecha on several tables. Each function assembles SQL text in
' a StringBuilder and hands it to NewCommand without running it. Values go in through the
' connection's QueryLiteral helpers or by direct string conversion. The functions share no state;
' apart from their parameters they read only the DBCentral entry and, in the documents query,
' TORNERA and FILTRO_EXCLUIR_BORRADORES_WEBCE. On any failure each one logs through LogServer and
' throws LogSavedException, and on success the caller gets a command it must execute and dispose.
Imports System.Data
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Comunicaciones
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Sellos
Imports Generic.ServiceComponents

Partial Friend Module ConsultasEstructuras

#Region "dbCmd"

    ''' <summary>
    ''' Builds an UPDATE that sets fecha_final on instancias_nuevas_firmas rows whose signed element
    ''' has an Archivos row, keeping only rows that match the given numero_serie and a ruta under
    ''' the case file, the document and, optionally, the delivery.
    ''' </summary>
    Friend Function dbCmdUpdateFechaFinalInstanciasNuevasFirmas(ByVal sExpediente As String, ByVal iIdDocumento As Integer, ByVal sEntrega As String, ByVal sNumeroSerie As String, ByVal sAuditUpdate As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            ' The number is only the builder's starting capacity; longer SQL simply grows the
            ' buffer, in this and every function below.
            dbSentence = New Text.StringBuilder(281)

            ' The date comes from Now when the command is built, not when it runs, so a command
            ' kept and executed later writes the earlier time.
            dbSentence.Append("UPDATE instancias_nuevas_firmas Set fecha_final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            ' sAuditUpdate is spliced in verbatim right after the fecha_final value and not
            ' through QueryLiteral, so it must be empty or continue the SET list, for instance
            ' starting with a comma.
            dbSentence.Append(" " & sAuditUpdate)

            ' The join with Archivos on Id_Elemento_Firmado is what lets the numero_serie and ruta
            ' filters reach the instances; an instance whose signed element has no Archivos row is
            ' never updated.
            dbSentence.Append(" From Instancias_Nuevas_Firmas INNER Join Archivos On Instancias_Nuevas_Firmas.Id_Elemento_Firmado = Archivos.Id_Elemento_Firmado ")

            dbSentence.Append(" where numero_serie= " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie) & " ")
            ' With no delivery the path prefix stops at the document, so instances under every
            ' delivery of that document are closed. For example, case file "E1", document 3
            ' and delivery "2" give the pattern "E1\3\2\%"; without a delivery the pattern is
            ' "E1\3\%".
            If sEntrega <> "" Then
                dbSentence.Append(" and ruta like " & Database.Item("DBCentral").QueryLiteral.FromString(sExpediente & "\" & iIdDocumento.ToString & "\" & sEntrega & "\%"))
            Else
                dbSentence.Append(" and ruta like " & Database.Item("DBCentral").QueryLiteral.FromString(sExpediente & "\" & iIdDocumento.ToString & "\%"))
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            ' dbCmd is assigned only by the last statement of the Try, so a failure while
            ' composing the SQL leaves it Nothing and nothing is disposed; the check only matters
            ' if a command already exists.
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' The exception is logged before the rethrow because LogSavedException is created
            ' without the original as inner exception, so callers see only that type and the
            ' details survive only in the log.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            ' The command was given the string from ToString, so dropping the builder here is
            ' harmless on both the success and the failure path.
            dbSentence = Nothing

        End Try

        ' The command is returned neither executed nor disposed; the caller runs it and owns its
        ' disposal.
        Return dbCmd

    End Function

    ''' <summary>
    ''' Reads the ruta column of tipos_sellos for one stamp id; an unknown id gives an empty result
    ''' rather than an error.
    ''' </summary>
    Friend Function dbCmdSelectRutaSello(ByVal iIdSello As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(128)

            dbSentence.Append("SELECT ruta ")
            dbSentence.Append("FROM tipos_sellos ")
            dbSentence.Append("WHERE id_sello = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSello) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Lists every structure of the delivery type for one document of one case file, returning all
    ''' columns of estructura_documental, so columns later added to the table also appear in the
    ''' result.
    ''' </summary>
    Friend Function dbCmdSelectTodasEntregas(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(277)

            dbSentence.Append("SELECT * ")
            dbSentence.Append("FROM estructura_documental ")

            ' The & operator embeds eTipoEstructura.Entrega as its numeric value, and the two ids
            ' below are appended as plain integers rather than through QueryLiteral.
            dbSentence.Append("WHERE id_tipo_estructura = " & eTipoEstructura.Entrega & " AND id_expediente ")
            dbSentence.Append("= ")
            dbSentence.Append(iIdExpediente)

            dbSentence.Append(" AND id_documento = ")
            dbSentence.Append(iIdDocumento)
            dbSentence.Append(" ")
            ' Ordering by fecha_inicial puts the earliest delivery first; rows with equal dates
            ' come back in no defined order.
            dbSentence.Append(" order by fecha_inicial ")

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Sets envio_completo and Titulo on one structure; sAuditUpdate sits between the Titulo
    ''' assignment and WHERE, so it must be empty or add further SET items starting with a comma.
    ''' </summary>
    Friend Function dbCmdUpdateEnvioCompletoEstructura(ByVal iIdEstructura As Integer, ByVal iEnvioCompleto As Integer, ByVal sTitulo As String, ByVal sAuditUpdate As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(223)

            dbSentence.Append("UPDATE estructura_documental SET envio_completo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iEnvioCompleto) & ", ")
            dbSentence.Append(" Titulo =" & Database.Item("DBCentral").QueryLiteral.FromString(sTitulo) & " ")
            dbSentence.Append(" " & sAuditUpdate & " ")
            dbSentence.Append("WHERE id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Sets one envio_completo value, in a single UPDATE, on every structure whose id appears in
    ''' the id_estructura column of dTableEstructuras.
    ''' </summary>
    Friend Function dbCmdUpdateEnvioCompletoEstructuras(ByVal dTableEstructuras As DataTable, ByVal iEnvioCompleto As Integer, ByVal sAuditUpdate As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder
        Dim drEstructura As DataRow

        Try
            dbSentence = New Text.StringBuilder(223)

            dbSentence.Append("UPDATE estructura_documental SET envio_completo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iEnvioCompleto) & " ")
            dbSentence.Append(" " & sAuditUpdate & " ")
            dbSentence.Append("WHERE id_estructura in  ")

            ' The IN list always starts with 0, so it is never empty: no rows give "( 0 )", and
            ' rows with ids 5 and 9 give "( 0,5,9 )". The leading 0 matches only if a structure
            ' with id 0 exists, and duplicate ids are harmless inside IN.
            If dTableEstructuras.Rows.Count = 0 Then
                dbSentence.Append(" ( 0 ) ")
            Else
                dbSentence.Append(" ( 0")
                For Each drEstructura In dTableEstructuras.Rows
                    ' Each id is taken through ToString, not QueryLiteral; a table without an
                    ' id_estructura column makes Item throw, which ends in LogSavedException.
                    dbSentence.Append("," & drEstructura.Item("id_estructura").ToString & "")
                Next
                dbSentence.Append(" ) ")
            End If


            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

#Region "Para el sello background de Estructuras, llamadas"


    ''' <summary>
    ''' Writes sello_background for one structure; unlike the other structure updates here it takes
    ''' no audit fragment, so this statement sets no audit columns.
    ''' </summary>
    Friend Function dbCmdUpdateSelloBackgroundEstructura(ByVal iIdEstructura As Integer, ByVal iSelloBackGround As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(223)

            dbSentence.Append("UPDATE estructura_documental Set sello_background = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iSelloBackGround) & " ")
            dbSentence.Append("WHERE id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' Returns, for one structure, every link in estructura_documental_archivos joined to its
    ''' archivos row, along with the link dates and the structure's id_documento. No fecha_final
    ''' filter is applied, so closed links appear beside current ones, and a structure without links
    ''' returns no rows.
    ''' </summary>
    Friend Function dbCmdSelectInfoEstructuraArchivo(ByVal iIdEstructura As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(170)

            dbSentence.Append("Select eda.id_estructura,eda.id_archivo ,  eda.fecha_inicial,eda.fecha_final, a.ruta, a.id_estado_informatico, ")
            dbSentence.Append("a.id_tipo_archivo, a.id_estatus_verificado, ")
            dbSentence.Append("a.id_entrada_archivo, a.id_formato, a.usuario_validacion, a.fecha_validacion, a.id_elemento_firmado, ed.id_documento ")
            dbSentence.Append("FROM (estructura_documental ed ")
            dbSentence.Append("INNER JOIN estructura_documental_archivos eda ")
            dbSentence.Append("On ed.id_estructura = eda.id_estructura) ")
            dbSentence.Append("INNER JOIN archivos a ")
            dbSentence.Append("On eda.id_archivo = a.id_archivo ")
            dbSentence.Append(" WHERE ed.id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd
    End Function
    ''' <summary>
    ''' Returns the archivos rows currently linked to one structure; the fecha_final IS NULL test
    ''' keeps only open links, which is the difference from dbCmdSelectInfoEstructuraArchivo.
    ''' </summary>
    Friend Function dbCmdSelectDatosArchivo(ByVal iIdEstructura As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(591)

            dbSentence.Append("Select archivos.id_archivo , archivos.ruta , archivos.id_estado_informatico ")
            dbSentence.Append(", archivos.id_tipo_archivo , archivos.id_estatus_verificado , archivos.id_entrada_archivo ")
            dbSentence.Append(", archivos.id_formato , archivos.usuario_validacion , archivos.fecha_validacion ")
            dbSentence.Append(", archivos.id_elemento_firmado ")
            dbSentence.Append("FROM archivos ")
            dbSentence.Append("INNER JOIN estructura_documental_archivos On archivos.id_archivo = estructura_documental_archivos.id_archivo ")

            dbSentence.Append("WHERE ( estructura_documental_archivos.fecha_final Is NULL ) And ( ")
            dbSentence.Append("ESTRUCTURA_DOCUMENTAL_ARCHIVOS.ID_ESTRUCTURA = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
            dbSentence.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' Lists the current files of every child of a parent structure, one row per child and open
    ''' link, with the child's id, Titulo and importada_version_procedencia. The inner joins leave
    ''' out children with no open link, and a parent without children returns nothing.
    ''' </summary>
    Friend Function dbCmdSelectDatosArchivoDeEstructuraPadre(ByVal iIdEstructuraPadre As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(591)

            dbSentence.Append(" Select Estructura_Documental.id_estructura,Titulo,importada_version_procedencia,archivos.Id_Archivo, archivos.Ruta, archivos.Id_Estado_Informatico, archivos.Id_Tipo_Archivo, archivos.Id_Estatus_Verificado, archivos.Id_Entrada_Archivo, ")
            dbSentence.Append(" archivos.Id_Formato, archivos.Usuario_Validacion, archivos.Fecha_Validacion, archivos.Id_Elemento_Firmado ")
            dbSentence.Append(" FROM Estructura_Documental INNER JOIN (archivos INNER JOIN estructura_documental_archivos On archivos.Id_Archivo = estructura_documental_archivos.Id_Archivo) ")
            dbSentence.Append(" On Estructura_Documental.Id_Estructura = estructura_documental_archivos.Id_Estructura ")
            dbSentence.Append(" WHERE estructura_documental_archivos.Fecha_Final Is Null ")
            dbSentence.Append(" And estructura_documental.Id_Estructura_padre= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre) & " ")


            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function
#End Region

#Region "Estructura documental de un expediente"

    ''' <summary>
    ''' Reads the header data of one case file. The LEFT OUTER JOIN keeps a case file with no
    ''' typology, giving a null id_tipologia, while several typologies give one row each with the
    ''' other columns repeated.
    ''' </summary>
    Friend Function dbCmdSelectExpedienteEstructuraDocumental(ByVal iIdExpediente As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(265)

            dbSentence.Append("Select e.id_expediente , e.expediente_codigo ,e.expediente_codigo_estudio, et.id_tipologia, e.id_tipo_encargante ,e.titulo, e.fecha_entrada, e.expediente_codigo_archivo ")
            dbSentence.Append("FROM expedientes e ")

            dbSentence.Append("LEFT OUTER JOIN expedientes_tipologias et On e.id_expediente = et.id_expediente ")
            dbSentence.Append("WHERE e.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Lists the folders of one case file in ascending id_carpeta order; a case file without
    ''' folders gives no rows.
    ''' </summary>
    Friend Function dbCmdSelectCarpetasEstructuraDocumental(ByVal iIdExpediente As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(153)

            dbSentence.Append("Select id_carpeta , descripcion ")
            dbSentence.Append("FROM carpetas ")
            dbSentence.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            dbSentence.Append(" Order by id_carpeta ")
            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Lists the documents of a case file ordered by id_documento, each with its
    ''' documentos_tipos_modificaciones columns when such a row exists. When it does not, the left
    ''' join leaves nuevo_documento, modificaciones and the other modification columns null. Both
    ''' the column list and the filter depend on TORNERA.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosEstructuraDocumental(ByVal iIdExpediente As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(189)
            ' Columns such as titulo and fecha_entrada are unqualified, so each must exist in only
            ' one of the two joined tables for the query to resolve.
            dbSentence.Append("Select documentos.id_Expediente, documentos.id_documento , titulo , id_tratamiento_formato , id_tipo_trabajo, fecha_visado, enviocompleto , id_carpeta, id_objeto_unico_workflow, id_tipo_documento_titulo, id_delegacion_tramite, fecha_entrada, nuevo_documento, modificaciones,afectan_edificacion,no_afectan_edificacion,documentacion_adicional,sustancial , documentos.id_tipo_rama, documentos.id_tipo_autorizacion_municipal, documentos.id_tipo_grupo_obra, documentos.id_doc_encomenda, id_visado_tramite, anulado, modalidad_presentacion ")
            ' en_revision is selected only when TORNERA is False. Code reading the
            ' result must check the same flag before using that column.
            If TORNERA = False Then
                dbSentence.Append(" ,en_revision ")
            End If
            dbSentence.Append(" FROM documentos ")
            dbSentence.Append(" LEFT OUTER JOIN documentos_tipos_modificaciones ")
            dbSentence.Append(" On  documentos.id_Expediente=documentos_tipos_modificaciones.id_expediente And documentos.id_documento=documentos_tipos_modificaciones.id_documento")
            dbSentence.Append(" WHERE documentos.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            ' With TORNERA set, documents whose anulado is not null are dropped. Otherwise
            ' FILTRO_EXCLUIR_BORRADORES_WEBCE is appended verbatim after And, so it must be a
            ' complete condition over these tables.
            If TORNERA Then
                dbSentence.Append(" And documentos.anulado Is null ")
            Else
                dbSentence.Append(" And " & FILTRO_EXCLUIR_BORRADORES_WEBCE & "")
            End If
            dbSentence.Append(" ORDER BY documentos.id_documento ")

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Gives each document's open state by joining on id_objeto_unico_workflow and keeping only
    ''' estados_documentos rows without fecha_final. A document with no open state is missing from
    ''' the result, and one with several open states appears once per state.
    ''' </summary>
    Friend Function dbCmdSelectEstadosDocumentosEstructuraDocumental(ByVal iIdExpediente As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(326)

            dbSentence.Append("Select d.id_documento , ed.id_estado_documento ")
            dbSentence.Append("FROM documentos d ")
            dbSentence.Append("INNER JOIN estados_documentos ed On d.id_objeto_unico_workflow = ed.id_objeto_unico_workflow ")
            dbSentence.Append("WHERE ( ( d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            dbSentence.Append(") And ( ( ed.fecha_final Is NULL ) ) ")
            dbSentence.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception

            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally

            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

#End Region

#Region "Ultima modificacion de Fecha"

    ''' <summary>
    ''' Stamps ultima_modificacion_fecha on archivos with the caller's date. sWhereIdsArchivos is
    ''' appended verbatim after the date literal, so it holds everything that follows the SET value,
    ''' such as a WHERE clause.
    ''' </summary>
    Friend Function dbCmdUpdateUltimaModificacionFechaArchivo(ByVal sWhereIdsArchivos As String, ByVal dtFechaActualizacion As DateTime) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(281)

            ' Example: a filter of "WHERE id_archivo IN (4,7)" gives UPDATE archivos Set
            ' ultima_modificacion_fecha = followed by the date literal, then WHERE id_archivo IN
            ' (4,7).
            If sWhereIdsArchivos <> "" Then
                dbSentence.Append("UPDATE archivos Set ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaActualizacion) & " ")
                dbSentence.Append(sWhereIdsArchivos)
            End If

            ' This runs even when the filter was empty and no UPDATE was written, so the returned
            ' command then has empty command text.
            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Same pattern as dbCmdUpdateUltimaModificacionFechaArchivo, applied to elementos_firmados:
    ''' the caller's clause follows the SET value verbatim, and an empty clause leaves the command
    ''' text empty.
    ''' </summary>
    Friend Function dbCmdUpdateUltimaModificacionFechaElementosFirmados(ByVal sWhereIdsElementosFirmados As String, ByVal dtFechaActualizacion As DateTime) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(281)

            If sWhereIdsElementosFirmados <> "" Then
                dbSentence.Append("UPDATE elementos_firmados Set ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaActualizacion) & " ")
                dbSentence.Append(sWhereIdsElementosFirmados)
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Same pattern applied to instancias_nuevas_firmas; the clause is used exactly as given,
    ''' whatever table its ids refer to.
    ''' </summary>
    Friend Function dbCmdUpdateUltimaModificacionFechaInstanciasNuevasFirmas(ByVal sWhereIdsElementosFirmados As String, ByVal dtFechaActualizacion As DateTime) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(281)

            If sWhereIdsElementosFirmados <> "" Then
                dbSentence.Append("UPDATE instancias_nuevas_firmas Set ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaActualizacion) & " ")
                dbSentence.Append(sWhereIdsElementosFirmados)
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function




    ''' <summary>
    ''' Same pattern applied to instancias_firmas, with the same empty-clause outcome of a command
    ''' with no text.
    ''' </summary>
    Friend Function dbCmdUpdateUltimaModificacionFechaInstanciasFirmas(ByVal sWhereIdsElementosFirmados As String, ByVal dtFechaActualizacion As DateTime) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(281)

            If sWhereIdsElementosFirmados <> "" Then
                dbSentence.Append("UPDATE instancias_firmas Set ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaActualizacion) & " ")
                dbSentence.Append(sWhereIdsElementosFirmados)
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Same pattern applied to the link table estructura_documental_archivos.
    ''' </summary>
    Friend Function dbCmdUpdateUltimaModificacionFechaEstructurasArchivos(ByVal sWhereIdsEstructurasArchivos As String, ByVal dtFechaActualizacion As DateTime) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(281)

            If sWhereIdsEstructurasArchivos <> "" Then
                dbSentence.Append("UPDATE estructura_documental_archivos Set ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaActualizacion) & " ")
                dbSentence.Append(sWhereIdsEstructurasArchivos)
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Same pattern applied to estructura_Documental. Passing one dtFechaActualizacion to this
    ''' function and its siblings lets files, signed elements, signature instances, links and
    ''' structures carry the same timestamp.
    ''' </summary>
    Friend Function dbCmdUpdateUltimaModificacionFechaEstructuraDocumental(ByVal sWhereIdsEstructura As String, ByVal dtFechaActualizacion As DateTime) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(281)

            If sWhereIdsEstructura <> "" Then
                dbSentence.Append("UPDATE estructura_Documental Set ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaActualizacion) & " ")
                dbSentence.Append(sWhereIdsEstructura)
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

#End Region

    ''' <summary>
    ''' Stamps ultima_modificacion_fecha on the files of one document whose ruta matches a pattern
    ''' built from sNombreCertificado, reaching them through the structure and link tables. Unlike
    ''' the clause-based updates above, the filter is built here and there is no branch that skips
    ''' the UPDATE.
    ''' </summary>
    Friend Function dbCmdUpdateUltimaModificacionFechaArchivosDeCertificado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sNombreCertificado As String, ByVal dtFechaActualizacion As DateTime) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(281)

            dbSentence.Append("UPDATE ARCHIVOS Set ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaActualizacion) & " ")
            dbSentence.Append(" FROM Estructura_Documental INNER JOIN ")
            dbSentence.Append("  Estructura_Documental_Archivos On Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura INNER JOIN ")
            dbSentence.Append(" Archivos On Estructura_Documental_Archivos.Id_Archivo = Archivos.Id_Archivo ")

            ' The two ids are embedded with ToString rather than QueryLiteral; Id_Expediente and
            ' Id_Documento are unqualified, so each must resolve to a single table in the join.
            dbSentence.Append(" Where  Id_Expediente = " & iIdExpediente.ToString & " And Id_Documento = " & iIdDocumento.ToString & "")
            ' Where the wildcards sit around sNombreCertificado is decided by the two WildCard
            ' arguments given to FromStringWithWildcards, which also forms the literal.
            dbSentence.Append(" And Archivos.ruta Like " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(Generic.Databases.QueryLiteral.WildCard.After, sNombreCertificado, Generic.Databases.QueryLiteral.WildCard.None))

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Uses the same join and filter as dbCmdUpdateUltimaModificacionFechaArchivosDeCertificado but
    ''' updates Estructura_Documental. A structure holding several matching files gets the single
    ''' date, and links are not filtered on fecha_final, so files attached through closed links also
    ''' count.
    ''' </summary>
    Friend Function dbCmdUpdateUltimaModificacionFechaEstructuraDocumentalDeCertificado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sNombreCertificado As String, ByVal dtFechaActualizacion As DateTime) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim dbSentence As Text.StringBuilder

        Try
            dbSentence = New Text.StringBuilder(281)

            dbSentence.Append("UPDATE Estructura_Documental Set ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaActualizacion) & " ")
            dbSentence.Append(" FROM Estructura_Documental INNER JOIN ")
            dbSentence.Append("  Estructura_Documental_Archivos On Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura INNER JOIN ")
            dbSentence.Append(" Archivos On Estructura_Documental_Archivos.Id_Archivo = Archivos.Id_Archivo ")

            dbSentence.Append(" Where  Id_Expediente = " & iIdExpediente.ToString & " And Id_Documento = " & iIdDocumento.ToString & "")
            dbSentence.Append(" And Archivos.ruta Like " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(Generic.Databases.QueryLiteral.WildCard.After, sNombreCertificado, Generic.Databases.QueryLiteral.WildCard.None))

            dbCmd = Database.Item("DBCentral").NewCommand(dbSentence.ToString)

        Catch ex As Exception
            If Not (dbCmd Is Nothing) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            dbSentence = Nothing

        End Try

        Return dbCmd

    End Function

#End Region

End Module
