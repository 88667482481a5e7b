' Builds, without running them, the SELECT commands that pick rows to send from the DBCentral
' database: entity-mail links and mails, documents, surfaces, document structures and their files,
' observations and motives, and workflow, notice and signed-element ids. Most of the queries keep
' rows whose key is negative, whose document has enviocompleto = 1 and whose expediente has
' Actualizaciones_Expedientes.Esperando_Importacion = 0. The others pick positive ids from a
' caller-supplied list, by modification date or by a forced-send flag. Each method assembles the
' SQL in a StringBuilder, turns it into an IDbCommand through
' Database.Item("DBCentral").NewCommand and hands it back unexecuted. The three methods that take
' lists turn them into OR chains and fall back to an always-false 1 = 0 when the list is empty. On
' any exception the error goes to LogServer.SaveErrorInLogFile and a LogSavedException is thrown
' in its place.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Partial Module MejoraConsultas


#Region "3 SELECTs para pasarle a historial ya que son los nuevos"
    ''' <summary>
    ''' Selects entity-mail links where either the entity id or the mail id is negative and the link
    ''' is valid at this moment. The entity must be an encargante of some expediente with
    ''' Esperando_Importacion = 0. DISTINCT collapses the repeats the joins produce when one entity
    ''' is an encargante on several documents or expedientes.
    ''' </summary>
    Public Function m_dbCmdSelectMailsNuevosEnviar() As System.Data.IDbCommand

        Dim dbCmdSelectMails As System.Data.IDbCommand
        ' Filled once with Now() so both date bounds below are compared with the same instant.
        Dim dtmHoy As Date
        ' The number is only the initial capacity; the builder grows when the text is longer.
        Dim StrSQL As New System.Text.StringBuilder(780)
        Try
            'creamos el comando
            dtmHoy = Now()
            StrSQL.Append("SELECT distinct datos_entidades_entidades_mail.id_entidad , datos_entidades_entidades_mail.id_mail ")
            StrSQL.Append(", datos_entidades_entidades_mail.id_tipo_mail , datos_entidades_entidades_mail.fecha_inicial ")
            StrSQL.Append(", datos_entidades_entidades_mail.fecha_final , datos_entidades_entidades_mail.mandar_aviso ")
            StrSQL.Append(", datos_entidades_entidades_mail.ultima_modificacion_fecha , datos_entidades_entidades_mail.ultima_modificacion_usuario ")
            StrSQL.Append("FROM (datos_entidades_entidades_mail ")
            StrSQL.Append("INNER JOIN documentos_encargantes ON datos_entidades_entidades_mail.id_entidad ")
            StrSQL.Append("= documentos_encargantes.id_encargante)  INNER JOIN Actualizaciones_Expedientes ON documentos_encargantes.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            ' A link qualifies when either side is negative, so a negative mail on a positive
            ' entity and a positive mail on a negative entity are picked up alike.
            StrSQL.Append("WHERE ( ( ( ( datos_entidades_entidades_mail.id_entidad ) < 0 ) OR ")
            StrSQL.Append("( ( datos_entidades_entidades_mail.id_mail ) <0 ) ) AND ( ( datos_entidades_entidades_mail.fecha_inicial ")
            ' Both bounds are strict and a NULL bound is open. With now at 10:00, a row starting
            ' at 09:00 with a NULL end passes, while one ending exactly at 10:00 is dropped. Dates
            ' are formatted by the DBCentral connection's QueryLiteral.FromDateTime.
            StrSQL.Append(") IS NULL OR ( datos_entidades_entidades_mail.fecha_inicial ) < " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtmHoy) & " ")
            StrSQL.Append(" ) AND ( ( datos_entidades_entidades_mail.fecha_final ) IS NULL ")
            StrSQL.Append("OR ( datos_entidades_entidades_mail.fecha_final ) > " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtmHoy) & " ) ) AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")

            ' The command is only created, not executed; the caller runs it and is responsible for
            ' disposing it.
            dbCmdSelectMails = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectMails IsNot Nothing Then
                dbCmdSelectMails.Dispose()
                dbCmdSelectMails = Nothing
            End If
            ' The original exception is logged here and replaced by LogSavedException, so callers
            ' receive that type and the original details survive only in the log file.
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectMails

    End Function

    ''' <summary>
    ''' Loads the mail rows whose id_mail appears in oArrayIds, with one equality test per id joined
    ''' by OR. For ids {-3, 7} the WHERE becomes (id_mail = -3) OR (id_mail = 7); a duplicate id
    ''' just repeats a test. A Nothing list fails on Count and ends in LogSavedException.
    ''' </summary>
    Public Function m_dbCmdSelectDatosMails(ByVal oArrayIds As ArrayList) As System.Data.IDbCommand

        Dim dbCmdSelect As System.Data.IDbCommand
        Dim WhereActual As System.Text.StringBuilder
        Dim i As Integer

        WhereActual = New System.Text.StringBuilder(218)
        Try
            WhereActual.Append("SELECT datos_entidades_mail.id_mail , datos_entidades_mail.mail , datos_entidades_mail.ultima_modificacion_fecha ")
            ' The trailing * returns every column again after the four named ones, so those four
            ' appear twice in the result.
            WhereActual.Append(", datos_entidades_mail.ultima_modificacion_usuario , * ")
            WhereActual.Append("FROM datos_entidades_mail ")
            WhereActual.Append("WHERE ")
            If oArrayIds.Count > 0 Then
                For i = 0 To oArrayIds.Count - 1
                    If i > 0 Then WhereActual.Append(" OR ")
                    ' Each element is turned into a literal by QueryLiteral.FromNumber, so the
                    ' list must hold values that it accepts as numbers.
                    WhereActual.Append("(datos_entidades_mail.id_mail = " & Database.Item("DBCentral").QueryLiteral.FromNumber(oArrayIds(i)) & ") ")
                Next
            Else
                ' An empty list yields WHERE 1 = 0, which is valid SQL and returns the columns
                ' with no rows; a bare WHERE would not parse.
                WhereActual.Append(" 1 = 0 ")
            End If

            dbCmdSelect = Database.Item("DBCentral").NewCommand(WhereActual.ToString)

        Catch excepcion As Exception
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            WhereActual = Nothing
        End Try

        Return dbCmdSelect

    End Function

    ''' <summary>
    ''' Lists each document (expediente, id, title) with at least one file link whose id_archivo is
    ''' negative under its structures. The document must have enviocompleto = 1 and its expediente
    ''' must not be waiting for import. DISTINCT keeps one row per document however many such files
    ''' or structures it has.
    ''' </summary>
    Public Function m_dbCmdSelectDocumentosAEnviar() As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(457) 'Linea de SQL con la consulta a la BBDD

        Try

            'creamos el comando
            'si esta el envio completo lo cogeremos
            StrSQL.Append("SELECT DISTINCT documentos.id_expediente , documentos.id_documento, documentos.titulo ")
            StrSQL.Append("FROM ( ( documentos INNER JOIN Actualizaciones_Expedientes ON Documentos.id_expediente = Actualizaciones_Expedientes.id_expediente) ")
            StrSQL.Append("INNER JOIN estructura_documental ON ( documentos.id_expediente = estructura_documental.id_expediente ")
            StrSQL.Append(") AND ( documentos.id_documento = estructura_documental.id_documento ")
            StrSQL.Append(") ) ")
            StrSQL.Append("INNER JOIN estructura_documental_archivos ON estructura_documental.id_estructura ")
            StrSQL.Append("= estructura_documental_archivos.id_estructura ")
            StrSQL.Append("WHERE ( ( ( estructura_documental_archivos.id_archivo ) <0 ) AND ( ( documentos.enviocompleto ) = 1 ) AND Actualizaciones_Expedientes.Esperando_Importacion = 0 )")
            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function

    ''' <summary>
    ''' Same document list as m_dbCmdSelectDocumentosAEnviar but for files that already hold a
    ''' positive id_archivo. It is limited to the id_archivo values in the rows of the given table,
    ''' which must have an id_archivo column.
    ''' </summary>
    Public Function m_dbCmdSelectDocumentosAEnviarConNuevasFirmasEnArchivosEnviados(ByVal dTableNuevasFirmasEnArchivosEnviados As DataTable) As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(457) 'Linea de SQL con la consulta a la BBDD
        Dim i As Integer
        Try

            'creamos el comando
            'si esta el envio completo lo cogeremos
            StrSQL.Append("SELECT DISTINCT documentos.id_expediente , documentos.id_documento, documentos.titulo ")
            StrSQL.Append("FROM ( ( documentos INNER JOIN Actualizaciones_Expedientes ON Documentos.id_expediente = Actualizaciones_Expedientes.id_expediente) ")
            StrSQL.Append("INNER JOIN estructura_documental ON ( documentos.id_expediente = estructura_documental.id_expediente ")
            StrSQL.Append(") AND ( documentos.id_documento = estructura_documental.id_documento ")
            StrSQL.Append(") ) ")
            StrSQL.Append("INNER JOIN estructura_documental_archivos ON estructura_documental.id_estructura ")
            StrSQL.Append("= estructura_documental_archivos.id_estructura ")
            StrSQL.Append(" WHERE  ( estructura_documental_archivos.id_archivo ) >0  AND  ( documentos.enviocompleto ) = 1  AND (Actualizaciones_Expedientes.Esperando_Importacion) = 0 ")
            ' Three rows with ids 4, 9 and 12 give AND ( id_archivo =4 OR id_archivo =9 OR
            ' id_archivo =12 ), because the OR is written only between items and never after the
            ' last. An empty table gives AND 1 = 0, so no document is returned.
            If dTableNuevasFirmasEnArchivosEnviados.Rows.Count > 0 Then
                StrSQL.Append(" AND ( ")

                For i = 0 To dTableNuevasFirmasEnArchivosEnviados.Rows.Count - 1
                    StrSQL.Append(" estructura_documental_archivos.id_archivo =" & Database.Item("DBCentral").QueryLiteral.FromNumber(dTableNuevasFirmasEnArchivosEnviados.Rows(i)("id_archivo")))

                    If i < dTableNuevasFirmasEnArchivosEnviados.Rows.Count - 1 Then
                        StrSQL.Append("  OR ")
                    End If
                Next
                StrSQL.Append(" ) ")
            Else
                StrSQL.Append(" AND 1 = 0 ")
            End If
            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function


    ''' <summary>
    ''' Picks surfaces-to-grade rows with a negative id_superficie. Their document, matched on both
    ''' id_documento and id_expediente, must have enviocompleto = 1, and its expediente must not be
    ''' waiting for import.
    ''' </summary>
    Public Function m_dbCmdSelectSuperficiesBaremarAEnviar() As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(753) 'Linea de SQL con la consulta a la BBDD

        Try

            'creamos el comando
            'si esta el envio completo lo cogeremos
            StrSQL.Append("SELECT DISTINCT documentos_superficies_baremar.id_superficie , documentos_superficies_baremar.id_expediente ")
            StrSQL.Append(", documentos_superficies_baremar.id_documento , documentos_superficies_baremar.id_fase ")
            StrSQL.Append(", documentos_superficies_baremar.numero_plantas , documentos_superficies_baremar.planta ")
            StrSQL.Append(", documentos_superficies_baremar.id_tipo_planta , documentos_superficies_baremar.superficie ")
            StrSQL.Append(", documentos_superficies_baremar.cu , documentos_superficies_baremar.ct ")
            StrSQL.Append(", documentos_superficies_baremar.id_coeficiente_uso_cu , documentos_superficies_baremar.id_coeficiente_uso_ct ")
            StrSQL.Append(", documentos_superficies_baremar.doc_ord , documentos_superficies_baremar.superficie_asignada_estr ")
            StrSQL.Append("FROM (documentos_superficies_baremar INNER JOIN documentos ON documentos_superficies_baremar.id_documento = documentos.id_documento")
            StrSQL.Append(" AND documentos_superficies_baremar.id_expediente = documentos.id_expediente) ")
            StrSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")
            StrSQL.Append("WHERE ( ( ( documentos_superficies_baremar.id_superficie ) <0 ) AND documentos.enviocompleto = 1 ) AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
            ' This statement ends with a semicolon, as does the supervision query below; the text
            ' goes to NewCommand as is.
            StrSQL.Append("; ")
            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function

    ''' <summary>
    ''' Mirrors the graded-surfaces query for Documentos_Superficies_Supervision_Tecnica. It has its
    ''' own column set (transformation row, level, use) but the same negative-id, enviocompleto and
    ''' import filters.
    ''' </summary>
    Public Function m_dbCmdSelectSuperficiesSupervisionTecnicaAEnviar() As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(753) 'Linea de SQL con la consulta a la BBDD

        Try

            'creamos el comando
            'si esta el envio completo lo cogeremos
            StrSQL.Append("SELECT DISTINCT Documentos_Superficies_Supervision_Tecnica.id_superficie , Documentos_Superficies_Supervision_Tecnica.id_expediente ")
            StrSQL.Append(", Documentos_Superficies_Supervision_Tecnica.id_documento , Documentos_Superficies_Supervision_Tecnica.Id_Fila_Transformacion ")
            StrSQL.Append(", Documentos_Superficies_Supervision_Tecnica.Id_Tipo_Planta , Documentos_Superficies_Supervision_Tecnica.Nivel")
            StrSQL.Append(", Documentos_Superficies_Supervision_Tecnica.Numero_Plantas , Documentos_Superficies_Supervision_Tecnica.Id_Uso ")
            StrSQL.Append(", Documentos_Superficies_Supervision_Tecnica.superficie ")
            StrSQL.Append("FROM (Documentos_Superficies_Supervision_Tecnica INNER JOIN documentos ON Documentos_Superficies_Supervision_Tecnica.id_documento = documentos.id_documento")
            StrSQL.Append(" AND Documentos_Superficies_Supervision_Tecnica.id_expediente = documentos.id_expediente) ")
            StrSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")
            StrSQL.Append("WHERE ( ( ( Documentos_Superficies_Supervision_Tecnica.id_superficie ) <0 ) AND documentos.enviocompleto = 1 ) AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
            StrSQL.Append("; ")
            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function

    ''' <summary>
    ''' Returns the structure nodes with a negative id_estructura, together with
    ''' id_estructura_padre, for documents with enviocompleto = 1 whose expediente is not waiting
    ''' for import.
    ''' </summary>
    Public Function m_dbCmdSelectEstructurasDocumentalesAEnviar() As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(479) 'Linea de SQL con la consulta a la BBDD

        Try

            'creamos el comando
            StrSQL.Append("SELECT distinct estructura_documental.id_estructura , estructura_documental.id_expediente ")
            StrSQL.Append(", estructura_documental.id_documento , estructura_documental.id_estructura_padre ")
            StrSQL.Append(", estructura_documental.id_documentacion , estructura_documental.id_tipo_estructura ")
            StrSQL.Append(", estructura_documental.envio_completo , estructura_documental.titulo ")
            StrSQL.Append(", estructura_documental.fecha_inicial , estructura_documental.fecha_final ")
            StrSQL.Append("FROM (estructura_documental INNER JOIN documentos ON estructura_documental.id_expediente = documentos.id_expediente ")
            StrSQL.Append(" AND estructura_documental.id_documento = documentos.id_documento ) ")
            StrSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            StrSQL.Append("WHERE ( ( ( estructura_documental.id_estructura ) <0 ) AND documentos.enviocompleto=1) AND Actualizaciones_Expedientes.Esperando_Importacion = 0")
            ' Descending order on negative ids puts those nearest zero first, so -1, -2 and -5
            ' come out in that order.
            StrSQL.Append(" ORDER BY Estructura_Documental.Id_Estructura DESC ")
            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function

    ''' <summary>
    ''' Returns every column of the file-link rows that tie a file with a positive id_archivo to a
    ''' structure with a negative id_estructura, limited to the documents in oArrayDocs. Each entry
    ''' must be a string "expediente,documento". This query has no enviocompleto or import filter of
    ''' its own, so the list alone decides which documents count.
    ''' </summary>
    Public Function m_dbCmdSelectEstructurasDocumentalesConsolidadasFicherosAEnviar(ByVal oArrayDocs As ArrayList) As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim i, idexpediente, iddocumento As Integer
        Dim StrSQL As New System.Text.StringBuilder(684)  'Linea de SQL con la consulta a la BBDD

        Try
            'creamos el comando

            StrSQL.Append("SELECT estructura_documental_archivos.* ")
            StrSQL.Append("FROM ( estructura_documental ")
            StrSQL.Append("INNER JOIN estructura_documental_archivos ON estructura_documental.id_estructura ")
            StrSQL.Append("= estructura_documental_archivos.id_estructura ) ")
            StrSQL.Append("WHERE ( (  estructura_documental_archivos.id_estructura  < 0 AND estructura_documental_archivos.id_archivo>0 ) AND ")

            StrSQL.Append(" ( ")
            ' With an empty list the group becomes ( 1 = 0 ), so no files are returned; an empty (
            ' ) would not be valid SQL.
            If oArrayDocs.Count = 0 Then
                'si no hay documento a enviar que no me de ninguno
                StrSQL.Append(" ( 1 = 0 ) ")
            Else
                For i = 0 To oArrayDocs.Count - 1
                    If i > 0 Then StrSQL.Append(" OR ")
                    ' For "15,203" Split gives {"15", "203"}, so idexpediente = 15 and iddocumento
                    ' = 203. An entry without a comma fails on index 1, and a non-numeric part
                    ' fails in CInt; both end in LogSavedException.
                    idexpediente = CInt(CType(oArrayDocs(i), String).Split(",")(0))
                    iddocumento = CInt(CType(oArrayDocs(i), String).Split(",")(1))
                    StrSQL.Append(" ( ")
                    ' After CInt the ids are Integers, so they are appended as plain digits
                    ' instead of going through QueryLiteral.
                    StrSQL.Append("( (estructura_documental.id_expediente ) = " & idexpediente & " )")
                    StrSQL.Append(" AND ")
                    StrSQL.Append("( ( estructura_documental.id_documento ) = " & iddocumento & " )")
                    StrSQL.Append(" ) ")
                Next
            End If
            ' Closes both the pair group opened before the loop and the outer WHERE group, so the
            ' whole OR block is ANDed with the two id conditions.
            StrSQL.Append(" ) ) ")

            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)

        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function


    ''' <summary>
    ''' Returns observations with a negative id_observacion, with both observation texts and their
    ''' dates, for documents with enviocompleto = 1 whose expediente is not waiting for import.
    ''' </summary>
    Public Function m_dbCmdSelectEstructurasDocumentalObservacionesAEnviar() As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(479) 'Linea de SQL con la consulta a la BBDD

        Try

            'creamos el comando
            StrSQL.Append("SELECT distinct estructura_documental_observaciones.id_observacion , estructura_documental_observaciones.id_expediente ")
            StrSQL.Append(", estructura_documental_observaciones.id_documento , estructura_documental_observaciones.id_estructura, estructura_documental_observaciones.observacion1,estructura_documental_observaciones.observacion2 ")
            StrSQL.Append(", estructura_documental_observaciones.fecha_alta , estructura_documental_observaciones.fecha_revision ")
            StrSQL.Append("FROM (estructura_documental_observaciones INNER JOIN documentos ON estructura_documental_observaciones.id_expediente = documentos.id_expediente ")
            StrSQL.Append(" AND estructura_documental_observaciones.id_documento = documentos.id_documento ) ")
            StrSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            StrSQL.Append("WHERE ( ( ( estructura_documental_observaciones.id_observacion ) <0 ) AND documentos.enviocompleto=1) AND Actualizaciones_Expedientes.Esperando_Importacion = 0")
            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function

    ''' <summary>
    ''' Returns the motive rows, keyed by a negative id_observacion together with id_motivo, under
    ''' the same document and import filters as the observations query above.
    ''' </summary>
    Public Function m_dbCmdSelectEstructurasDocumentalObservacionesMotivosAEnviar() As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(479) 'Linea de SQL con la consulta a la BBDD

        Try

            'creamos el comando
            StrSQL.Append("SELECT distinct estructura_documental_observaciones_motivos.id_observacion , estructura_documental_observaciones_motivos.id_expediente ")
            StrSQL.Append(", estructura_documental_observaciones_motivos.id_documento , estructura_documental_observaciones_motivos.id_estructura, estructura_documental_observaciones_motivos.id_motivo ")
            StrSQL.Append("FROM (estructura_documental_observaciones_motivos INNER JOIN documentos ON estructura_documental_observaciones_motivos.id_expediente = documentos.id_expediente ")
            StrSQL.Append(" AND estructura_documental_observaciones_motivos.id_documento = documentos.id_documento ) ")
            StrSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            StrSQL.Append("WHERE ( ( ( estructura_documental_observaciones_motivos.id_observacion ) <0 ) AND documentos.enviocompleto=1) AND Actualizaciones_Expedientes.Esperando_Importacion = 0")
            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function

    ''' <summary>
    ''' Returns each negative id_objeto_unico_workflow once, taken from documents with enviocompleto
    ''' = 1 whose expediente is not waiting for import.
    ''' </summary>
    Public Function m_dbCmdSelectIdsWorkflowEnviar() As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(130) 'Linea de SQL con la consulta a la BBDD

        Try

            'creamos el comando
            'si esta el envio completo lo cogeremos
            StrSQL.Append("SELECT distinct documentos.id_objeto_unico_workflow ")
            StrSQL.Append("FROM documentos INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            StrSQL.Append("WHERE ( ( ( documentos.id_objeto_unico_workflow ) < 0 ) and documentos.enviocompleto = 1) AND Actualizaciones_Expedientes.Esperando_Importacion = 0")
            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function
    ''' <summary>
    ''' Applies the workflow query's filter to id_objeto_unico_avisable but without DISTINCT. An id
    ''' is returned once per joined row, so it repeats when several documents or
    ''' Actualizaciones_Expedientes rows carry it.
    ''' </summary>
    Public Function m_dbCmdSelectIdsAvisosEnviar() As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(130) 'Linea de SQL con la consulta a la BBDD

        Try

            'creamos el comando
            'si esta el envio completo lo cogeremos
            StrSQL.Append("SELECT documentos.id_objeto_unico_avisable ")
            StrSQL.Append("FROM documentos INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            StrSQL.Append("WHERE ( ( ( documentos.id_objeto_unico_avisable ) < 0 ) and documentos.enviocompleto = 1) AND Actualizaciones_Expedientes.Esperando_Importacion = 0")
            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function

    ''' <summary>
    ''' Returns the negative id_elemento_firmado values of files. Files are reached through
    ''' archivos, Estructura_Documental_archivos, Estructura_Documental, documentos and
    ''' Actualizaciones_Expedientes. Only a file attached to a structure of a document with
    ''' enviocompleto = 1, whose expediente is not waiting for import, qualifies.
    ''' </summary>
    Public Function m_dbCmdSelectIdsElementosFirmados() As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(130) 'Linea de SQL con la consulta a la BBDD

        Try
            'creamos el comando
            StrSQL.Append("SELECT distinct archivos.id_elemento_firmado ")
            StrSQL.Append("FROM (((archivos INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            StrSQL.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            ' Documents are matched on both id_documento and id_expediente, as in the other
            ' structure-to-document joins here.
            StrSQL.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            StrSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")
            StrSQL.Append("WHERE ( ( ( archivos.id_elemento_firmado ) < 0 ) AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0) ")

            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function

    ''' <summary>
    ''' Returns positive signed-element ids from instancias_nuevas_firmas whose file sits in a
    ''' structure of a document with enviocompleto = 1 and an expediente not waiting for import. It
    ''' keeps only those changed since the last update and not flagged for forced sending.
    ''' </summary>
    Public Function m_dbCmdSelectIdsElementosFirmadosPositivos() As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(130) 'Linea de SQL con la consulta a la BBDD

        Try
            'creamos el comando
            StrSQL.Append("SELECT  distinct instancias_nuevas_firmas.Id_Elemento_Firmado ")
            StrSQL.Append("FROM ")
            StrSQL.Append(" ((( (instancias_nuevas_firmas INNER JOIN archivos ON instancias_nuevas_firmas.id_elemento_firmado = archivos.id_elemento_firmado) ")
            StrSQL.Append(" INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            StrSQL.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            StrSQL.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            StrSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")
            StrSQL.Append("WHERE (instancias_nuevas_firmas.id_elemento_firmado>0) AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")
            ' An element passes when its Ultima_modificacion_fecha is later than
            ' fecha_ultima_actualizacion or that date is NULL. Modified at 10:00 with a last
            ' update at 09:00 passes; equal times do not.
            StrSQL.Append(" AND (instancias_nuevas_firmas.Ultima_modificacion_fecha > fecha_ultima_actualizacion OR fecha_ultima_actualizacion is null)")
            ' Any id with a row flagged id_elemento_firmado_forzar_envio = 1 in
            ' instancias_nuevas_firmas is left out here whatever its dates. The forced-send query
            ' below selects by a flag read from instancias_firmas instead.
            StrSQL.Append(" AND instancias_nuevas_firmas.Id_Elemento_Firmado not in ")
            StrSQL.Append(" ( ")
            StrSQL.Append(" select instancias_nuevas_firmas.id_elemento_firmado FROM instancias_nuevas_firmas WHERE id_elemento_firmado_forzar_envio=1 ")
            StrSQL.Append(" ) ")

            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function

    ''' <summary>
    ''' Returns positive signed-element ids from instancias_firmas flagged with
    ''' Id_Elemento_Firmado_Forzar_Envio = 1. It uses the same file, structure, document and import
    ''' joins as the other signed-element queries, with no date check.
    ''' </summary>
    Public Function m_dbCmdSelectIdsElementosFirmadosEnvioForzado() As System.Data.IDbCommand

        Dim dbCmdSelectDocs As System.Data.IDbCommand
        Dim StrSQL As New System.Text.StringBuilder(130) 'Linea de SQL con la consulta a la BBDD

        Try
            'creamos el comando
            StrSQL.Append("SELECT  distinct instancias_firmas.Id_Elemento_Firmado ")
            StrSQL.Append("FROM ")
            StrSQL.Append(" ((( (instancias_firmas INNER JOIN archivos ON instancias_firmas.id_elemento_firmado = archivos.id_elemento_firmado) ")
            StrSQL.Append(" INNER JOIN Estructura_Documental_archivos ON archivos.id_archivo =Estructura_Documental_archivos.id_archivo) ")
            StrSQL.Append(" INNER JOIN Estructura_Documental ON Estructura_Documental.id_estructura =Estructura_Documental_archivos.id_estructura) ")
            StrSQL.Append(" INNER JOIN documentos ON Estructura_Documental.id_documento = documentos.id_documento AND Estructura_Documental.id_expediente = documentos.id_expediente ) ")
            StrSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente  ")
            StrSQL.Append("WHERE instancias_firmas.id_elemento_firmado>0 and Id_Elemento_Firmado_Forzar_Envio=1 AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0")
            dbCmdSelectDocs = Database.Item("DBCentral").NewCommand(StrSQL.ToString)
        Catch excepcion As Exception
            If dbCmdSelectDocs IsNot Nothing Then
                dbCmdSelectDocs.Dispose()
                dbCmdSelectDocs = Nothing
            End If
            LogServer.SaveErrorInLogFile(excepcion)
            Throw New LogSavedException
        Finally
            StrSQL = Nothing
        End Try

        Return dbCmdSelectDocs

    End Function
#End Region

End Module
