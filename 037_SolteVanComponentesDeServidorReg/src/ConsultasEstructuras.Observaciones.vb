' Builds the IDbCommand objects the server components use on the "DBCentral" database for document
' observations and their motivo rows, for file protection marks and CVE codes in
' archivos_proteccion, and for the última entrega copies of a document's structure nodes. Every
' function assembles its SQL text in a StringBuilder, turns each value into a literal through
' QueryLiteral or plain string conversion, and returns the command unexecuted, so running it is
' left to the caller. Observation rows and their motivo rows share the caller-supplied
' Id_Observacion, which the selects join on and the deletes filter by. A failure while building is
' written to the log file and surfaced as LogSavedException. Where Audit reports audit columns,
' their SQL fragments are spliced into the inserts and updates.
Imports System.Text
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Seguridad

Partial Friend Module ConsultasEstructuras

#Region " Documentos Observaciones "

    ''' <summary>
    ''' Select de Observaciones de un documento de la estructura documental.
    ''' Añadido el 20060824 para modificar el Alta y Baja de Observaciones de documentos con WebServices.
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="iIdEstructura"></param>
    ''' <param name="bModoVisadoUrgente"></param>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectDocumentoObservaciones( _
            ByVal iIdExpediente As Integer, _
            ByVal iIdDocumento As Integer, _
            ByVal iIdEstructura As Integer, _
            Optional ByVal bModoVisadoUrgente As Boolean = False) As IDbCommand

        ' The builder only collects text; it becomes the command text in a single NewCommand call
        ' at the end, so no command exists while clauses are still being appended.
        Dim oSQL As StringBuilder
        ' Starts as Nothing so the Catch block can tell whether a command had been created before
        ' the failure.
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder()
            ' Two query shapes: by default a LEFT OUTER JOIN keeps observations that have no
            ' motivo row and returns id_motivo; in urgent mode an INNER JOIN keeps only
            ' observations that have a motivo row, and id_motivo is left out of the columns.
            If Not bModoVisadoUrgente Then

                ' Id_Expediente, Id_Documento and Id_Estructura are also stored on each motivo row
                ' (see dbCmdInsertDocumentoObservacionMotivos), so they are qualified with the
                ' observations table to avoid ambiguity in the join.
                oSQL.Append("Select  Estructura_Documental_Observaciones.Id_Observacion As Id_Observacion,Estructura_Documental_Observaciones.Id_Expediente As Id_Expediente,Estructura_Documental_Observaciones.Id_Documento As Id_Documento,")
                oSQL.Append("Estructura_Documental_Observaciones.Id_Estructura As Id_Estructura,id_motivo,Observacion1,Observacion2,Fecha_Alta,Fecha_Revision,Estructura_Documental_Observaciones.Ultima_Modificacion_Fecha,Estructura_Documental_Observaciones.Ultima_Modificacion_Usuario ")
                ' With the left join, an observation with several motivo rows comes back once per
                ' motivo, and one with none comes back once with a null Id_motivo; the IS NULL
                ' alternative in the motivo filter is what keeps those rows, because Id_motivo <>
                ' 7 on its own is never true for NULL.
                oSQL.Append("FROM Estructura_Documental_Observaciones LEFT OUTER JOIN Estructura_Documental_Observaciones_Motivos On  Estructura_Documental_Observaciones.Id_observacion=Estructura_Documental_Observaciones_Motivos.Id_Observacion ")

                oSQL.Append("WHERE ")
                ' The expediente condition is always present; document and structure conditions
                ' are added only for non-zero ids.
                oSQL.Append("Estructura_Documental_Observaciones.Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
                ' Zero means any document: expediente 12, document 0 and structure 5 give WHERE
                ' ...Id_Expediente = 12 And ...Id_Estructura = 5, returning observations on
                ' structure 5 of every document of that expediente.
                If iIdDocumento <> 0 Then
                    oSQL.Append(" And Estructura_Documental_Observaciones.Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
                End If
                ' Same zero convention: passing 0 for the structure skips this condition.
                If iIdEstructura <> 0 Then
                    oSQL.Append(" And Estructura_Documental_Observaciones.Id_Estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))
                End If

                '20110110 Si esta en modo visado urgente solo seleccionará las observaciones marcadas con motivo 7 (Sólo se muestra en el tacado) 
                If bModoVisadoUrgente Then
                    oSQL.Append(" And Id_motivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(7))
                Else
                    'Devuelve si es null o otro valor pero no el 7
                    oSQL.Append(" And (Id_motivo Is null Or Id_motivo <> " & Database.Item("DBCentral").QueryLiteral.FromNumber(7) & ")")
                End If

            Else
                ' The same observation columns as the default shape, without id_motivo, since
                ' every row returned here is limited to motivo 7.
                oSQL.Append("Select  Estructura_Documental_Observaciones.Id_Observacion As Id_Observacion,Estructura_Documental_Observaciones.Id_Expediente As Id_Expediente,Estructura_Documental_Observaciones.Id_Documento As Id_Documento,")
                oSQL.Append("Estructura_Documental_Observaciones.Id_Estructura As Id_Estructura,Observacion1,Observacion2,Fecha_Alta,Fecha_Revision,Estructura_Documental_Observaciones.Ultima_Modificacion_Fecha,Estructura_Documental_Observaciones.Ultima_Modificacion_Usuario ")
                ' The inner join drops observations with no motivo row, and with the motivo 7
                ' condition below each returned row is an observation that has a motivo 7 row.
                oSQL.Append("FROM Estructura_Documental_Observaciones INNER JOIN Estructura_Documental_Observaciones_Motivos On  Estructura_Documental_Observaciones.Id_observacion=Estructura_Documental_Observaciones_Motivos.Id_Observacion ")

                oSQL.Append("WHERE ")
                oSQL.Append("Estructura_Documental_Observaciones.Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
                If iIdDocumento <> 0 Then
                    oSQL.Append(" And Estructura_Documental_Observaciones.Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
                End If
                If iIdEstructura <> 0 Then
                    oSQL.Append(" And Estructura_Documental_Observaciones.Id_Estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))
                End If
                oSQL.Append(" And Id_motivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(7))
            End If


            ' Created on the same "DBCentral" entry that produced the literals, so the literal
            ' format matches the database the command runs on.
            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            ' Disposes any command left from a failed build, so on failure the caller receives an
            ' exception and never a half-built command.
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            ' The original exception is written to the log file here and is not rethrown; callers
            ' only see LogSavedException, meaning the details are already logged.
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            ' Runs on both paths; the command text was already copied out by ToString, so dropping
            ' the builder does not affect the returned command.
            oSQL = Nothing
        End Try

        ' The command is not executed here; the caller runs it against DBCentral.
        Return oCnmd

    End Function

    ''' <summary>
    ''' Select de los motivos de una observación de un documento de la estructura documental.
    ''' Añadido el 20060824 para modificar el Alta de Observaciones de documentos con WebServices.
    ''' </summary>
    ''' <param name="iIdObservacion"></param>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectDocumentoObservacionesMotivos(ByVal iIdObservacion As Integer, ByVal bModoVisadoUrgente As Boolean) As IDbCommand
        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder()

            ' Select * returns every column of the motivo table, including the expediente,
            ' document and structure copies written by dbCmdInsertDocumentoObservacionMotivos.
            oSQL.Append("Select * ")
            oSQL.Append("FROM Estructura_Documental_Observaciones_Motivos ")
            oSQL.Append("WHERE ")
            ' Only the observation is filtered here, so every motivo row of that observation
            ' qualifies before the motivo condition.
            oSQL.Append("Id_observacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObservacion))

            '20110110 Si esta en modo visado urgente solo seleccionará las observaciones marcadas con motivo 7 (Sólo se muestra en el tacado) (Se marcan como inalterables para que no se borren al realizar un visado más adelante)
            If bModoVisadoUrgente Then
                ' Urgent mode returns just the motivo 7 row of the observation, if it has one.
                oSQL.Append(" And Id_motivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(7))
            Else
                ' There is no IS NULL alternative here, so rows with a null Id_motivo are excluded
                ' along with motivo 7. Example: motivo rows 3, 7 and NULL for one observation
                ' return only the row with 3.
                oSQL.Append(" And Id_motivo <> " & Database.Item("DBCentral").QueryLiteral.FromNumber(7))
            End If

            ' The flag picks either the motivo 7 rows or the others; this function never returns
            ' both sets in one command.
            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function

    ''' <summary>
    ''' Delete de Observaciones de un documento de la estructura documental.
    ''' Añadido el 20060824 para modificar la baja de Observaciones con WebServices.
    ''' </summary>
    ''' <param name="iIdObservacion"></param>
    ''' <remarks></remarks>
    Friend Function dbCmdDeleteDocumentoObservacionesMotivos(ByVal iIdObservacion As Integer, ByVal iIdMotivo As Integer) As IDbCommand
        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder()
            ' Deletes motivo rows only; the observation row itself is removed by
            ' dbCmdDeleteDocumentoObservaciones.
            oSQL.Append("Delete  ")
            oSQL.Append("FROM Estructura_Documental_Observaciones_Motivos ")
            oSQL.Append("WHERE ")
            oSQL.Append("Id_observacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObservacion))
            ' -1 means all motivos: (45, -1) deletes every motivo row of observation 45, while
            ' (45, 7) deletes only its motivo 7 row. Any other value, negative or not, is used as
            ' a literal motivo id.
            If Not iIdMotivo = -1 Then
                oSQL.Append(" And Id_motivo= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdMotivo))
            End If


            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function

    ''' <summary>
    ''' Delete de Observaciones de un documento de la estructura documental.
    ''' Añadido el 20060824 para modificar la baja de Observaciones con WebServices.
    ''' </summary>
    ''' <param name="iIdObservacion"></param>
    ''' <remarks></remarks>
    Friend Function dbCmdDeleteDocumentoObservaciones(ByVal iIdObservacion As Integer) As IDbCommand
        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder()
            oSQL.Append("Delete  ")
            oSQL.Append("FROM Estructura_Documental_Observaciones ")
            oSQL.Append("WHERE ")
            ' Removes only the observation row; its motivo rows in
            ' Estructura_Documental_Observaciones_Motivos are left in place by this command, and
            ' dbCmdDeleteDocumentoObservacionesMotivos with -1 removes them.
            oSQL.Append("Id_observacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObservacion))


            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function

#End Region

#Region "Insert Documento Observacion y motivos"

    ''' <summary>
    ''' Recupera para cada documento visado y que no se haya revisado las observaciones hechas por los visadores con más de jornadas.
    ''' En la app programada descargo sólo los documentados introducidos en el PAD
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectDocumentosObservacionesPendientesRevisar(ByVal dtFechaInicio As Date, ByVal dtFechaFin As Date) As IDbCommand
        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder
            ' Besides the observation fields, each row carries the expediente code and the user
            ' name bound to the visador entity of the document's workflow ownership.
            oSQL.Append("Select deo.Id_Observacion, deo.Id_Expediente, deo.Id_Documento, deo.Id_Estructura, deo.Observacion1, deo.Observacion2, deo.Fecha_Alta, deo.Fecha_Revision, ")
            oSQL.Append("deo.Ultima_Modificacion_Fecha, deo.Ultima_Modificacion_Usuario, e.Expediente_Codigo, su.Id_Nombre_Usuario ")
            oSQL.Append("FROM Estructura_Documental_Observaciones deo ")
            ' All joins are inner: an observation whose expediente, document, workflow ownership
            ' row or visador user row is missing is left out of the result.
            oSQL.Append("INNER JOIN Expedientes e On e.Id_Expediente = deo.Id_Expediente ")
            oSQL.Append("INNER JOIN Documentos d On d.Id_Documento = deo.Id_Documento ")
            ' Documents reach their ownership record through Id_Objeto_Unico_Workflow, and the
            ' visador entity stored there selects the Seg_Usuarios row.
            oSQL.Append("INNER JOIN Workflow_Titularidad_Objetos wto On wto.Id_Objeto_Unico_Workflow = d.Id_Objeto_Unico_Workflow ")
            ' If several Seg_Usuarios rows share that entity, the observation appears once per
            ' such row.
            oSQL.Append("INNER JOIN Seg_Usuarios su On su.Id_Entidad = wto.Id_Entidad_Visador ")
            oSQL.Append("WHERE ")
            ' Both bounds are inclusive and compared as full date-time values: with dtFechaFin at
            ' midnight, observations registered later on that same day fall outside the range.
            oSQL.Append("deo.Fecha_Alta >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicio))  ''alta registro con fecha > = dt inicio
            oSQL.Append(" And deo.Fecha_Alta <= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFin))  ''alta registro y fecha <= a la fecha fin
            ' Fecha_Revision stays NULL from insert until an update is built with bRevisada =
            ' True, so this limits the result to observations not yet marked as reviewed.
            oSQL.Append(" And deo.Fecha_Revision Is NULL")      ''fecha ult modificación Null
            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function

    ''' <summary>
    ''' Insert de Observaciones de un documento de la estructura documental.
    ''' Añadido el 20060824 para modificar el Alta de Observaciones de documentos con WebServices.
    '''  Se añade la observacion con su identificador pasado por parametro, que es el identificador del visador que las hace , es un identificador de usuario-servicio dado de alta 
    ''' en las tablas de seguridad.
    '''  Se identifian el visador aunque aquí ya sea dado de alta con Id_OUW, lo ponemos con Id_entidad porque si no hacemos 2 llamadas parar grabar en la tabla de 
    '''  observaciones(una para Obtener el Id_entidad del nombre_usuarios ) lo hacemos porque necesito el iidEntidad pa el envio del SMS de aviso
    '''  al originador de que se ha cerrado un expediente. 
    '''  se provude un bucle infinito de la llamada entre componentes ( obten Id_Entidad con id_OUW-> intenta añadir fecha envio SMS -> llama para obtenr el id_entidad, y asi
    '''  a partir del dos, porque la primera vez no guarda el id_entidad)
    ''' </summary>
    ''' <param name="iIdObservacion"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="iIdEstructura"></param>
    ''' <remarks></remarks>
    Friend Function dbCmdInsertDocumentoObservacion( _
                ByVal iIdObservacion As Integer, _
                ByVal iIdExpediente As Integer, _
                ByVal iIdDocumento As Integer, _
                ByVal iIdEstructura As Integer, _
                ByVal sObservacion1 As String, _
                ByVal sObservacion2 As String, _
                ByVal oAuditValues() As Object) As IDbCommand
        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder()
            ' Stay empty when auditing is off, so the statement then lists only the eight fixed
            ' columns and their values.
            Dim sAuditColumns As String = ""
            Dim sAuditValues As String = ""

            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' Id_Observacion comes from the caller, not from the database, and the same value has
            ' to be passed to dbCmdInsertDocumentoObservacionMotivos for the motivo rows to join
            ' to this observation.
            oSQL.Append("INSERT INTO Estructura_Documental_Observaciones " & _
                        "(Id_Observacion, Id_Expediente, Id_Documento, Id_Estructura, Observacion1, Observacion2, Fecha_Alta, Fecha_Revision ")
            ' The audit fragments are appended right after Fecha_Revision and after its NULL value
            ' with no separator added here, so each must bring its own leading comma, and column
            ' and value fragments must list the same columns in the same order.
            oSQL.Append(sAuditColumns & " ) VALUES ")
            ' Each value goes through the QueryLiteral helper of the DBCentral entry, the same one
            ' the command is created on.
            oSQL.Append("( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObservacion))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sObservacion1))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sObservacion2))
            ' Fecha_Alta takes the application server's clock through Now, and Fecha_Revision
            ' starts as NULL, which is what dbCmdSelectDocumentosObservacionesPendientesRevisar
            ' treats as pending review.
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ", NULL ")
            oSQL.Append(sAuditValues & ")")

            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function

    ''' <summary>
    ''' Inserta los motivos asociados a la observación.
    ''' </summary>
    ''' <param name="iIdObservacion"></param>
    ''' <param name="iIdMotivo"></param>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="iIdEstructura"></param>
    ''' <param name="oAuditValues"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function dbCmdInsertDocumentoObservacionMotivos( _
                ByVal iIdObservacion As Integer, _
                ByVal iIdMotivo As Integer, _
                ByVal iIdExpediente As Integer, _
                ByVal iIdDocumento As Integer, _
                ByVal iIdEstructura As Integer, _
                ByVal oAuditValues() As Object) As IDbCommand
        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder()
            Dim sAuditColumns As String = ""
            Dim sAuditValues As String = ""

            ' Same audit splicing as the observation insert; the fragments follow Id_Estructura
            ' with no separator added here.
            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            '20100223 añado el id_estructura 
            oSQL.Append("INSERT INTO Estructura_Documental_Observaciones_motivos " & _
                        "(Id_Observacion,Id_Motivo,Id_Expediente,Id_Documento, Id_Estructura ")
            ' The five fixed columns must match the five values below, in the same order.
            oSQL.Append(sAuditColumns & " ) VALUES ")
            ' The expediente, document and structure are stored again on each motivo row exactly
            ' as the caller passes them; nothing here checks them against the observation row.
            oSQL.Append("( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObservacion))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdMotivo))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))

            oSQL.Append(sAuditValues & ")")

            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function

#End Region

#Region " Update Documento Observacion "

    ''' <summary>
    ''' Update de Observaciones de un documento de la estructura documental.
    ''' Añadido el 20060828 para modificar la baja de Observaciones con WebServices.
    ''' </summary>
    ''' <param name="iIdObservacion"></param>
    ''' <param name="sObservacion1"></param>
    ''' <param name="sObservacion2"></param>
    ''' <param name="bRevisada"></param>
    ''' <remarks></remarks>
    Public Function dbCmdUpdateDocumentoObservacion(ByVal iIdObservacion As Integer, _
                                                ByVal sObservacion1 As String, _
                                                ByVal sObservacion2 As String, _
                                                ByVal bRevisada As Boolean, _
                                                ByVal oAuditValues() As Object) As IDbCommand

        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            ' 295 is only the builder's starting capacity; longer text makes it grow.
            oSQL = New StringBuilder(295)

            Dim sAuditValues As String = ""
            ' The update form of the audit fragment, appended after the Fecha_Revision assignment.
            If Audit.IsAuditColumnsPresent Then
                sAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            oSQL.Append("UPDATE Estructura_Documental_Observaciones Set ")
            ' An empty sObservacion1, or Nothing, which VB's <> treats as equal to "", leaves
            ' Observacion1 unchanged, so this method cannot blank a text; each included text ends
            ' with ", " because Fecha_Revision always follows.
            If sObservacion1 <> "" Then
                oSQL.Append(" Observacion1 = " & Database.Item("DBCentral").QueryLiteral.FromString(sObservacion1) & ", ")
            End If
            ' Same rule for Observacion2: empty or Nothing keeps the stored value.
            If sObservacion2 <> "" Then
                oSQL.Append(" Observacion2 = " & Database.Item("DBCentral").QueryLiteral.FromString(sObservacion2) & ", ")
            End If
            ' Fecha_Revision is always written and is the last fixed assignment, with no trailing
            ' comma. Example: ("nuevo", "", True) for observation 9 gives SET Observacion1 =
            ' literal of nuevo, Fecha_Revision = literal of now, audit fragment, WHERE
            ' Id_Observacion = 9.
            If bRevisada Then
                oSQL.Append(" Fecha_Revision = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))  ''si se ha rev se apunta fecha
            Else
                ' False resets Fecha_Revision to NULL, which puts the observation back among those
                ' returned as pending review.
                oSQL.Append(" Fecha_Revision = NULL ")
            End If
            ' Appended straight after the Fecha_Revision assignment, so the update audit fragment
            ' needs its own leading comma.
            oSQL.Append(sAuditValues)

            ' One observation per command.
            oSQL.Append(" WHERE Id_Observacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObservacion))

            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd

    End Function

    ''' <summary>
    ''' Actualiza el motivo de la observacion
    ''' </summary>
    ''' <param name="iIdObservacion"></param>
    ''' <param name="iIdMotivo"></param>
    ''' <param name="oAuditValues"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function dbCmdUpdateDocumentoObservacionMotivos(ByVal iIdObservacion As Integer, _
                                             ByVal iIdMotivo As Byte, _
                                             ByVal oAuditValues() As Object) As IDbCommand
        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            ' Starting capacity only; the builder grows as needed.
            oSQL = New StringBuilder(295)

            Dim sAuditValues As String = ""
            If Audit.IsAuditColumnsPresent Then
                sAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            ' iIdMotivo is a Byte, so values run from 0 to 255; in the SET it is written with
            ' ToString, while the WHERE below uses FromNumber.
            oSQL.Append("UPDATE Estructura_Documental_Observaciones_motivos Set " & _
                        "id_motivo= " & iIdMotivo.ToString & "")
            oSQL.Append(sAuditValues)

            ' Observation and motivo together select the row, so the other motivo rows of the same
            ' observation are not touched.
            oSQL.Append(" WHERE Id_Observacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObservacion))
            oSQL.Append(" And Id_Motivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdMotivo))

            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd

    End Function

#End Region


#Region " Protección de archivos "

    ''' <summary>
    ''' Carga los ficheros de un documento para cada uno de ellos ver si tiene certificado
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectFicherosEnviar(ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer) As IDbCommand
        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing
        Dim iLevel As Integer
        Try
            ' Starting capacity only; the builder grows as needed.
            oSQL = New StringBuilder(684)
            ' Returns file rows together with the structure they hang from, plus the title and
            ' Id_Documentacion of that structure's parent node.
            oSQL.Append("Select  estructura_documental.id_expediente,estructura_documental_archivos.id_estructura, archivos.id_archivo , archivos.ruta , archivos.id_tipo_archivo , archivos.id_estado_informatico ")
            oSQL.Append(", archivos.id_estatus_verificado , archivos.id_entrada_archivo , archivos.id_formato ")
            oSQL.Append(", archivos.usuario_validacion , archivos.fecha_validacion , archivos.id_elemento_firmado, Estructura_Documental_1.Titulo As Titulo_Padre, Estructura_Documental_1.Id_Documentacion As Id_Documentacion_Padre ")
            oSQL.Append("FROM ( estructura_documental ")
            ' Files reach a structure through Estructura_Documental_Archivos; files not linked to
            ' any structure of the document are not returned.
            oSQL.Append("INNER JOIN (Archivos INNER JOIN Estructura_Documental_Archivos On Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo) On Estructura_Documental.Id_Estructura ")
            oSQL.Append("= estructura_documental_archivos.id_estructura ) ")
            ' Inner join on Id_Estructura_Padre: files on a structure whose parent row is missing
            ' are not returned.
            oSQL.Append("INNER JOIN Estructura_Documental As Estructura_Documental_1 On Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_1.Id_Estructura ")
            ' Only files with a negative id_archivo are selected; zero and positive ids are
            ' excluded.
            oSQL.Append("WHERE ( ( ( archivos.id_archivo ) < 0 ) And ")
            oSQL.Append(" ( ")
            ' The two ids are concatenated with plain integer conversion instead of QueryLiteral;
            ' both conditions are always applied, so passing 0 matches only rows stored with 0.
            oSQL.Append("( (estructura_documental.id_expediente ) = " & iIdExpediente & " )")
            oSQL.Append(" And ")
            oSQL.Append("( ( estructura_documental.id_documento ) = " & iIdDocumento & " )")
            oSQL.Append(" ) ")
            oSQL.Append(" )  ")

            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function
    ''' <summary>
    ''' Actualiza la marca de protección de un archivo en archivos_proteccion.
    ''' </summary>
    ''' <param name="iIdArchivo"></param>
    ''' <param name="sProteccion"></param>
    ''' <remarks></remarks>
    Friend Function dbCmdUpdateArchivosProteccion(ByVal iIdArchivo As Integer, _
                                               ByVal sProteccion As String, _
                                               ByVal oAuditValues() As Object) As IDbCommand

        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder(223)

            Dim sAuditValues As String = ""
            If Audit.IsAuditColumnsPresent Then
                sAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            ' Only updates an existing archivos_proteccion row; for a file id with no row nothing
            ' changes. Rows are created by dbCmdInsertArchivosCVE or
            ' dbCmdInsertArchivosCVEyProteccion.
            oSQL.Append("UPDATE archivos_proteccion Set ")
            oSQL.Append(" Proteccion =" & Database.Item("DBCentral").QueryLiteral.FromString(sProteccion) & " ")
            ' The audit fragment sits between the Proteccion assignment and WHERE; the padding
            ' spaces only separate, so the fragment must supply its own comma.
            oSQL.Append(" " & sAuditValues & " ")


            ' One file per command.
            oSQL.Append(" WHERE id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")

            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd

    End Function

#End Region

#Region "Carga ultimas entregas"
    ''' <summary>
    ''' inserta un nodo en última entrega 
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="dtFechaVisado"></param>
    ''' <param name="sUsuario"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function dbCmdInsertMarcadoDeEstructurasEnUltimaEntrega(ByVal iIdExpediente As Integer, _
                                                                    ByVal iIdDocumento As Integer, _
                                                           ByVal dtFechaVisado As Date, _
                                                           ByVal sUsuario As String) As IDbCommand
        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder(223)
            ' INSERT with SELECT: one row is added for each estructura_documental node of the
            ' expediente and document, with En_Ultima_Entrega starting at 0; if the document has
            ' no nodes, nothing is inserted.
            oSQL.Append("INSERT INTO estructura_documental_ultimaentrega (Id_Estructura, En_Ultima_Entrega, Id_Tipo_Estructura, Ano_Visado, Titulo, Id_Estructura_Padre,  Ultima_Modificacion_Fecha, Ultima_Modificacion_Usuario) ")
            ' Ano_Visado keeps only the year of dtFechaVisado, and getdate() is evaluated by the
            ' database server, unlike Now in the observation inserts. Each single quote in the
            ' user name is doubled, so a name with an apostrophe stays one quoted literal.
            oSQL.Append(" Select id_estructura,0,id_tipo_estructura, " & dtFechaVisado.Year.ToString & ",titulo,id_estructura_padre,getdate(), '" & Replace(sUsuario, "'", "''") & "'")
            oSQL.Append(" FROM estructura_documental ")
            ' Running the command twice for the same document inserts the nodes again;
            ' dbCmdDeleteMarcadoDeEstructurasEnUltimaEntrega removes the rows for the same
            ' expediente and document.
            oSQL.Append(" WHERE estructura_documental.Id_Expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            oSQL.Append(" ANd estructura_documental.Id_Documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function

    ''' <summary>
    ''' borra las estructuras  en última entrega de la tabla estructura_documental_ultima_entrega
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function dbCmdDeleteMarcadoDeEstructurasEnUltimaEntrega(ByVal iIdExpediente As Integer, _
                                                                  ByVal iIdDocumento As Integer) As IDbCommand
        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder(223)
            ' The joined DELETE form removes rows only from estructura_documental_ultimaentrega,
            ' choosing them by an Id_estructura that matches a node of the given expediente and
            ' document; estructura_documental itself is not changed.
            oSQL.Append("  DELETE  estructura_documental_ultimaentrega   ")
            oSQL.Append("  From estructura_documentaL inner Join estructura_documental_ultimaentrega  On estructura_documentaL.Id_estructura = estructura_documental_ultimaentrega.id_estructura ")
            oSQL.Append(" WHERE estructura_documental.Id_Expediente= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            oSQL.Append(" And estructura_documental.Id_Documento= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function
    ''' <summary>
    ''' actualiza un nodo (que puede ser de cualquier tipo) a la que se le pasa un estado quedin = último entrega 
    ''' </summary>
    ''' <param name="iIdEstructura"></param>
    ''' <param name="iEnUltimaEntrega"></param>
    ''' <param name="sUsuario"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function dbCmdUpdateMarcadoDeEstructurasEnUltimaEntrega(ByVal iIdEstructura As Integer, ByVal iEnUltimaEntrega As Byte, ByVal sUsuario As String) As IDbCommand
        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder(223)
            ' iEnUltimaEntrega is a Byte written as its decimal text; the user name gets its
            ' single quotes doubled as in the insert, and the modification date comes from the
            ' database server clock.
            oSQL.Append(" UPDATE  Estructura_Documental_Ultimaentrega Set En_Ultima_Entrega= " & iEnUltimaEntrega.ToString & ", ultima_modificacion_fecha = getdate(), ultima_modificacion_usuario = '" & Replace(sUsuario, "'", "''") & "'")
            ' Matched by Id_estructura alone, so every última entrega row for that node is
            ' updated, including repeats left by repeated inserts.
            oSQL.Append(" WHERE Id_estructura = " & iIdEstructura.ToString)

            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function
#End Region
#Region "Inserta archivo en ArchivosCertificados (certificados con Cve y firmados)"

    ''' <summary>
    ''' Inserts an archivos_proteccion row holding a file's CVE and its date, with Proteccion left
    ''' out of the column list; dbCmdUpdateArchivosProteccion can set it later on that row.
    ''' </summary>
    Friend Function dbCmdInsertArchivosCVE( _
       ByVal iIdArchivo As Integer, _
       ByVal sCVE As String, _
       dFechaCve As Date, _
       ByVal oAuditValues() As Object) As IDbCommand

        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder(223)

            Dim sAuditColumns As String
            Dim sAuditValues As String

            ' Both strings are set in each branch; with auditing off the statement has only the
            ' three fixed columns.
            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            Else
                sAuditColumns = ""
                sAuditValues = ""
            End If

            oSQL.Append("INSERT INTO archivos_proteccion  (Id_Archivo, CVE, Fecha_CVE ")
            oSQL.Append(sAuditColumns)
            ' iIdArchivo is written with ToString instead of FromNumber, while the CVE goes
            ' through FromString.
            oSQL.Append(") VALUES (" & iIdArchivo.ToString & "," & Database.Item("DBCentral").QueryLiteral.FromString(sCVE))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaCve))
            ' Audit values follow Fecha_CVE directly, so the value fragment carries its own
            ' separator.
            oSQL.Append(sAuditValues)
            oSQL.Append(") ")

            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function

    ''' <summary>
    ''' inserta la marca proteccion en archivos_proteccion, se guarda la marca en un campo junto con el CVE y su fecha.
    ''' </summary>
    ''' <param name="iIdArchivo"></param>
    ''' <param name="sCVE"></param>
    ''' <param name="dFechaCve"></param>
    ''' <param name="sHashProteccion"></param>
    ''' <param name="oAuditValues"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function dbCmdInsertArchivosCVEyProteccion( _
           ByVal iIdArchivo As Integer, _
           ByVal sCVE As String, _
           dFechaCve As Date, _
           ByVal sHashProteccion As String, _
           ByVal oAuditValues() As Object) As IDbCommand

        Dim oSQL As StringBuilder
        Dim oCnmd As IDbCommand = Nothing

        Try
            oSQL = New StringBuilder(223)

            Dim sAuditColumns As String
            Dim sAuditValues As String

            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            Else
                sAuditColumns = ""
                sAuditValues = ""
            End If

            ' Same as dbCmdInsertArchivosCVE but also writes the protection mark, so the file's
            ' row gets CVE and mark in one statement rather than an insert followed by an update.
            oSQL.Append("INSERT INTO archivos_proteccion  (Id_Archivo,Proteccion,CVE,Fecha_CVE ")
            oSQL.Append(sAuditColumns)
            ' Values follow the column order: file id, sHashProteccion into Proteccion, then CVE
            ' and Fecha_CVE.
            oSQL.Append(") VALUES (" & iIdArchivo.ToString & "," & Database.Item("DBCentral").QueryLiteral.FromString(sHashProteccion))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sCVE))
            oSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dFechaCve))
            oSQL.Append(sAuditValues)
            oSQL.Append(") ")

            oCnmd = Database.Item("DBCentral").NewCommand(oSQL.ToString)

        Catch ex As Exception
            If oCnmd IsNot Nothing Then
                oCnmd.Dispose()
                oCnmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            oSQL = Nothing
        End Try

        Return oCnmd
    End Function
#End Region

End Module
