' Builds, without running them, the SQL commands that read or change a document's
' modification-type flags, the surfaces tables for documents and for works, and a document's
' singular elements. Each function returns a new IDbCommand on the DBCentral database, and the
' caller executes and disposes it. Every value is turned into literal SQL text through
' QueryLiteral and concatenated into the statement, so the commands carry no parameters. When
' Audit.IsAuditColumnsPresent is true, audit fragments built from the caller's audit values are
' spliced into the SET list, or into the INSERT column and value lists. Surfaces are usually
' marked deleted by stamping Fecha_Eliminacion, and inserts start rows with it NULL. Any failure
' is written to the log file and rethrown as LogSavedException.
Imports Generic.Server.Translation.localize
Imports Generic.Log.Server
Imports Generic.Log
Imports Generic.Databases
Imports System.Text

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica.geca
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Enumerados

Imports SolteVan.ComponentesDeServidor.PortafirmasCSV

Partial Public Module Consultas

#Region " Consultas Atributos  Dinámicos "

#End Region

#Region " Consultas Atributos Documento Dinámicos "
#End Region

#Region "Consultas de conflicto con LINQ"
#End Region

#Region " Accesos "

#End Region

#Region " Ejecucion y Sub-Estados "
#End Region

#Region " Fases "


#End Region

#Region " Acta "


#End Region

#Region " Registro "

#End Region

#Region " Actividad Economica "


#End Region

#Region " Enganches "

#End Region

#Region " Declaraciones Responsables "

#End Region

#Region " Licencias "

#End Region

#Region " Notificaciones "


#End Region

#Region " Firmas "


#End Region

#Region " CSV "

#End Region

#Region " Comunicaciones "


#End Region

#Region " Subsanaciones "

#End Region

#Region "Alegaciones"

#End Region
#Region "Tasas"

#End Region
#Region "Relacion de Documentos Elementos Comunes del Edificio"
#End Region
#Region "Comunidades Formadas por Ambitos particulares"
#End Region

#Region "Documentos Publicacion Catastro"

#End Region


#Region "Elementos comunes de la edificación"

#End Region

#Region "Cambios aprobados"

#End Region

#Region "Ocupacion"

#End Region


#Region "Documentos - Tipos Modificaciones."

''' <summary>
''' Update de los tipos de modificación de un documento en la tabla <b>documentos_tipos_modificaciones</b>
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdUpdateDocumentoTiposModificaciones(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer, _
                                                        ByVal iNuevoDocumento As Byte, _
                                                        ByVal iModificaciones As Byte, _
                                                        ByVal iAfectanEdificacion As Byte, _
                                                        ByVal iNoAfectanEdificacion As Byte, _
                                                        ByVal iDocumentacionAdicional As Byte, _
                                                        ByVal iRequeridoAdministracion As Byte, _
                                                        ByVal oAuditValues As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        ' Stays empty when the audit columns are absent, so the statement then ends its SET list
        ' at Requerido_Administracion and the appended text adds only a space.
        Dim strSqlUpdateAuditColumns = "" 'Columnas de auditoria

        ' IsAuditColumnsPresent decides for the whole statement whether audit data is written;
        ' when it is false, oAuditValues is never read, so it may hold anything.
        If Audit.IsAuditColumnsPresent Then
            ' The fragment built from oAuditValues is placed between the last SET assignment and
            ' the WHERE clause, so whatever it returns has to be valid SQL in that position.
            strSqlUpdateAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
        End If

        ' 766 is only the starting capacity of the builder; a longer statement makes it grow, so
        ' the number does not limit the text.
        sbSQL = New System.Text.StringBuilder(766)

        ' Every flag column of the row is overwritten at once, so a caller that changes a single
        ' flag still has to pass the current values of all the others, or they are replaced.
        sbSQL.Append("UPDATE documentos_tipos_modificaciones Set ")
        sbSQL.Append(" Nuevo_Documento = ")
        ' Unlike the other flags, Nuevo_Documento goes through CStr and FromString: a byte of 1
        ' becomes the text "1" and is rendered as a string literal, while Modificaciones of 1 is
        ' rendered by FromNumber as a bare number.
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(iNuevoDocumento)))
        sbSQL.Append(" , Modificaciones =")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iModificaciones))
        sbSQL.Append(" , Afectan_Edificacion= ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iAfectanEdificacion))
        sbSQL.Append(" ,No_Afectan_Edificacion= ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNoAfectanEdificacion))
        sbSQL.Append(" , Documentacion_Adicional = ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iDocumentacionAdicional))
        sbSQL.Append(" , Requerido_Administracion = ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iRequeridoAdministracion))
        'Columnas de auditoria
        sbSQL.Append(" " & strSqlUpdateAuditColumns)
        sbSQL.Append(" ")
        ' Both keys narrow the update: with id_expediente 10 and id_documento 3, only rows
        ' matching both values change, and a pair that matches nothing affects zero rows when run.
        sbSQL.Append("WHERE id_expediente = ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
        sbSQL.Append(" And id_documento = ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

        ' NewCommand only wraps the finished text in a command; nothing is executed here, and the
        ' caller owns the returned object.
        dbCmdUpdateDocumentoTiposModificaciones = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        ' The return variable is disposed and cleared if it holds a command, so a failure does not
        ' hand a partly built command back to the caller.
        If dbCmdUpdateDocumentoTiposModificaciones IsNot Nothing Then
            dbCmdUpdateDocumentoTiposModificaciones.Dispose()
            dbCmdUpdateDocumentoTiposModificaciones = Nothing
        End If
        ' The original exception goes to the log file and is replaced by LogSavedException, so
        ' callers receive that type instead of the underlying error.
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

''' <summary>
''' Update de los tipos de modificación de un documento de trabajos en la tabla <b>documentos_tipos_modificaciones</b>
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdUpdateDocumentoTiposModificacionesTrabajos(ByVal iIdExpediente As Integer, _
                                                                ByVal iIdDocumento As Integer, _
                                                                ByVal iNuevoDocumento As Byte, _
                                                                ByVal iModificaciones As Byte, _
                                                                ByVal iAfectanEdificacion As Byte, _
                                                                ByVal iNoAfectanEdificacion As Byte, _
                                                                ByVal iSustancial As Byte, _
                                                                ByVal oAuditValues As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        ' Empty unless audit columns exist; without them the SET list of this variant ends at
        ' Sustancial.
        Dim strSqlUpdateAuditColumns = "" 'Columnas de auditoria

        If Audit.IsAuditColumnsPresent Then
            strSqlUpdateAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
        End If

        sbSQL = New System.Text.StringBuilder(766)

        ' Writes the same row as dbCmdUpdateDocumentoTiposModificaciones, but sets Sustancial in
        ' place of Documentacion_Adicional and Requerido_Administracion, which this command leaves
        ' untouched.
        sbSQL.Append("UPDATE documentos_tipos_modificaciones Set ")
        sbSQL.Append(" Nuevo_Documento = ")
        ' As in the other variant, Nuevo_Documento is stored from the byte's text through
        ' FromString, while the remaining flags here are numeric literals.
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(iNuevoDocumento)))
        sbSQL.Append(" , Modificaciones =")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iModificaciones))
        sbSQL.Append(" , Afectan_Edificacion= ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iAfectanEdificacion))
        sbSQL.Append(" ,No_Afectan_Edificacion= ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNoAfectanEdificacion))
        sbSQL.Append(" , Sustancial = ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iSustancial))
        'Columnas de auditoria
        sbSQL.Append(" " & strSqlUpdateAuditColumns)
        sbSQL.Append(" ")
        ' Rows are chosen by expediente and document together; when no row has that pair, the
        ' command changes nothing when executed.
        sbSQL.Append("WHERE id_expediente = ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
        sbSQL.Append(" And id_documento = ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

        ' The command is only built here; running it, often alongside other commands from this
        ' module, belongs to the caller.
        dbCmdUpdateDocumentoTiposModificacionesTrabajos = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdUpdateDocumentoTiposModificacionesTrabajos IsNot Nothing Then
            dbCmdUpdateDocumentoTiposModificacionesTrabajos.Dispose()
            dbCmdUpdateDocumentoTiposModificacionesTrabajos = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        ' Callers see LogSavedException after the error has already been logged, in the same way
        ' as every other function in this module.
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

''' <summary>
''' Update del campo Sustancial en la tabla <b>documentos_tipos_modificaciones</b>
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdUpdateDocumentoTiposModificacionesSustancial(ByVal iIdExpediente As Integer, _
                                                                  ByVal iIdDocumento As Integer, _
                                                                  ByVal iSustancial As Generic.ServiceComponents.Number, _
                                                                  ByVal oAuditValues As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        Dim strSqlUpdateAuditColumns = "" 'Columnas de auditoria

        If Audit.IsAuditColumnsPresent Then
            strSqlUpdateAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
        End If

        sbSQL = New System.Text.StringBuilder(766)

        ' Touches only the Sustancial column, so it can be used after either of the fuller updates
        ' without overwriting their other flags.
        sbSQL.Append("UPDATE documentos_tipos_modificaciones Set ")
        sbSQL.Append(" Sustancial = ")
        ' iSustancial is a Generic.ServiceComponents.Number passed straight to FromNumber, not a
        ' Byte as in dbCmdUpdateDocumentoTiposModificacionesTrabajos.
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iSustancial))
        'Columnas de auditoria
        sbSQL.Append(" " & strSqlUpdateAuditColumns)
        ' The WHERE keyword here carries its own leading space, because nothing else separates it
        ' from the audit fragment or from the Sustancial value.
        sbSQL.Append(" WHERE id_expediente = ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
        sbSQL.Append(" And id_documento = ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

        ' A single UPDATE is produced; when it runs, every row of the document with that
        ' expediente and document pair gets the same Sustancial value.
        dbCmdUpdateDocumentoTiposModificacionesSustancial = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdUpdateDocumentoTiposModificacionesSustancial IsNot Nothing Then
            dbCmdUpdateDocumentoTiposModificacionesSustancial.Dispose()
            dbCmdUpdateDocumentoTiposModificacionesSustancial = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

#End Region

#Region "Superficies de Supervision Tecnica"

''' <summary>
''' Delete a los registros de la tabla <b>Documentos_Superficies_Supervision_Tecnica</b>
''' </summary>
''' <param name="iIdExpediente"><see cref="String"/></param>
''' <param name="iIdDocumento"><see cref="String"/></param>
''' <param name="oAuditUpdate"></param>
''' <returns><see cref="IDbCommand"/></returns>
Public Function dbCmdDeleteDocumentosSuperficiesSupervisionTecnica(ByVal iIdExpediente As String, _
                                                                   ByVal iIdDocumento As String, _
                                                                   ByVal oAuditUpdate As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        Dim strSqlUpdateAuditColumns = "" 'Columnas de auditoria

        If Audit.IsAuditColumnsPresent Then
            ' The audit values come from oAuditUpdate because the statement built is an UPDATE, so
            ' the update form of the audit fragment is used.
            strSqlUpdateAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
        End If

        ' 253 is just the builder's starting capacity and grows as needed.
        sbSQL = New System.Text.StringBuilder(253)

        ' Rows are not removed: every surface row of the document gets Fecha_Eliminacion set,
        ' which is the deletion marker that the insert functions leave NULL.
        sbSQL.Append("UPDATE Documentos_Superficies_Supervision_Tecnica Set ")
        ' Now is read from the server clock when the command is built, not when it runs, and all
        ' matched rows share that single time; rows already stamped get the new time too, since
        ' the WHERE clause does not test Fecha_Eliminacion.
        sbSQL.Append("Fecha_Eliminacion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))              'Fecha_Eliminacion
        'Columnas de auditoria
        sbSQL.Append(strSqlUpdateAuditColumns)
        sbSQL.Append("WHERE id_expediente = ")
        ' The ids arrive as strings and are converted with CDbl before FromNumber, so "42" becomes
        ' 42; text that is not numeric throws InvalidCastException, which the Catch logs and turns
        ' into LogSavedException.
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)))
        sbSQL.Append(" And id_documento = ")
        sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdDocumento)))

        ' The returned command affects every surface of the document in one statement, unlike
        ' dbCmdUpdateFechaEliminacionSuperficie, which targets one surface.
        dbCmdDeleteDocumentosSuperficiesSupervisionTecnica = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdDeleteDocumentosSuperficiesSupervisionTecnica IsNot Nothing Then
            dbCmdDeleteDocumentosSuperficiesSupervisionTecnica.Dispose()
            dbCmdDeleteDocumentosSuperficiesSupervisionTecnica = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

''' <summary>
''' Marca como eliminada una superficie de la tabla <b>Documentos_Superficies_Supervision_Tecnica</b>
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdUpdateFechaEliminacionSuperficie(ByVal iIdSuperficie As Integer, _
                                                      ByVal oAuditUpdate As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        sbSQL = New System.Text.StringBuilder()

        Dim strSqlUpdateAuditColumns = "" 'Columnas de auditoria

        If Audit.IsAuditColumnsPresent Then
            strSqlUpdateAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
        End If

        ' Marks a single surface as deleted by its Id_Superficie, the one-row counterpart of
        ' dbCmdDeleteDocumentosSuperficiesSupervisionTecnica.
        sbSQL.Append("Update Documentos_Superficies_Supervision_Tecnica Set ")
        ' The timestamp is fixed when the command is built, so a command kept and executed later
        ' still records the earlier time.
        sbSQL.Append("Fecha_Eliminacion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
        'Columnas de auditoria
        sbSQL.Append(strSqlUpdateAuditColumns)
        ' Id_Superficie alone picks the row; expediente and document are not checked, so the
        ' caller has to pass the id of a surface that belongs to the intended document.
        sbSQL.Append(" WHERE Id_Superficie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSuperficie))

        dbCmdUpdateFechaEliminacionSuperficie = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdUpdateFechaEliminacionSuperficie IsNot Nothing Then
            dbCmdUpdateFechaEliminacionSuperficie.Dispose()
            dbCmdUpdateFechaEliminacionSuperficie = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

''' <summary>
''' Reinicia los indicadores de reforma de las superficies de un documento tras eliminar el cálculo
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdUpdateDocumentosSuperficiesSupervisionTecnicaTrasEliminarCalculo(ByVal iIdExpediente As Integer, _
                                                                                     ByVal iIdDocumento As Integer, _
                                                                                     ByVal oAuditValues As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        Dim strSqlUpdateAuditColumns = "" 'Columnas de auditoria

        If Audit.IsAuditColumnsPresent Then
            strSqlUpdateAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
        End If

        sbSQL = New System.Text.StringBuilder(766)

        ' Resets both flags to 0 for every surface of the document, including rows already stamped
        ' with Fecha_Eliminacion, because the WHERE clause does not test that column.
        sbSQL.Append("Update Documentos_Superficies_Supervision_Tecnica Set ")
        ' Es_Reforma is the column that the insert and update functions fill from
        ' iEsReformaParcial.
        sbSQL.Append(" Es_Reforma = 0, ")
        ' When audit columns are present, their fragment is appended directly after this
        ' assignment, so it has to fit at that point of the SET list.
        sbSQL.Append(" Es_Sup_No_Requiere_Rev_Normativa = 0 ")
        'Columnas de auditoria
        sbSQL.Append(strSqlUpdateAuditColumns)
        ' With Id_Expediente 10 and Id_Documento 3, every surface of document 3 in expediente 10
        ' is reset, and a document with no surfaces changes no rows.
        sbSQL.Append(" WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
        sbSQL.Append(" And Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

        dbCmdUpdateDocumentosSuperficiesSupervisionTecnicaTrasEliminarCalculo = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdUpdateDocumentosSuperficiesSupervisionTecnicaTrasEliminarCalculo IsNot Nothing Then
            dbCmdUpdateDocumentosSuperficiesSupervisionTecnicaTrasEliminarCalculo.Dispose()
            dbCmdUpdateDocumentosSuperficiesSupervisionTecnicaTrasEliminarCalculo = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

''' <summary>
''' Insert en la tabla <b>Documentos_Superficies_Supervision_Tecnica</b>
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdInsertarSuperficieSupervisionTecnica(ByVal iIdSuperficie As Integer, _
                                                          ByVal iIdExpediente As Integer, _
                                                          ByVal iIdDocumento As Integer, _
                                                          ByVal sNivel As String, _
                                                          ByVal iEsReformaParcial As Byte, _
                                                          ByVal iEsSupNoRequiereRevNormativa As Byte, _
                                                          ByVal iIdTipoPlanta As Integer, _
                                                          ByVal iIdFilaTransformacion As Integer, _
                                                          ByVal iNumPlantas As Integer, _
                                                          ByVal iIdUso As Integer, _
                                                          ByVal dSuperficie As Double, _
                                                          ByVal oAuditValues As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        sbSQL = New System.Text.StringBuilder()

        ' Audit column names and audit values are fetched together so that the names added to the
        ' column list line up with the values added to VALUES.
        Dim strSqlInsertAuditColumns = "" 'Columnas de auditoria
        Dim strSqlInsertAuditValues = ""  'Valores de auditoria

        If Audit.IsAuditColumnsPresent Then
            strSqlInsertAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
            strSqlInsertAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
        End If

        ' The column order fixes the order of the values below: twelve named columns, then the
        ' audit columns. Each value line maps to the same position; the sixth value, from
        ' iEsSupNoRequiereRevNormativa, goes to Es_Sup_No_Requiere_Rev_Normativa.
        sbSQL.Append("INSERT INTO Documentos_Superficies_Supervision_Tecnica (Id_Superficie,Id_Expediente,Id_Documento,Nivel,Es_reforma,Es_Sup_No_Requiere_Rev_Normativa,Id_Tipo_Planta,Id_Fila_Transformacion, ")
        sbSQL.Append(" Numero_Plantas, Id_Uso, Superficie, Fecha_Eliminacion ")
        ' Audit column names close the column list, and the audit values close the VALUES list,
        ' keeping both lists in step.
        sbSQL.Append(strSqlInsertAuditColumns & " ) VALUES ")
        ' Id_Superficie is supplied by the caller rather than generated by this statement, so the
        ' caller must supply a new id for each surface.
        sbSQL.Append("( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSuperficie))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
        ' sNivel is the only free-text field of the row, and FromString turns it into a string
        ' literal.
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sNivel))
        ' Both flags are written as quoted text of the byte, so 0 is stored from "0" and 1 from
        ' "1", matching how the update function writes them.
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iEsReformaParcial)))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iEsSupNoRequiereRevNormativa)))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoPlanta))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFilaTransformacion))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumPlantas))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdUso))
        ' Superficie is the only non-integer value in the row; the Double is rendered by
        ' FromNumber.
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(dSuperficie))
        ' New surfaces start with no elimination date; the Fecha_Eliminacion updates in this
        ' module mark them as deleted later.
        sbSQL.Append(", NULL ")
        sbSQL.Append(strSqlInsertAuditValues & ")")

        ' The insert is returned unexecuted, so several surface inserts can be built first and
        ' then run by the caller.
        dbCmdInsertarSuperficieSupervisionTecnica = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdInsertarSuperficieSupervisionTecnica IsNot Nothing Then
            dbCmdInsertarSuperficieSupervisionTecnica.Dispose()
            dbCmdInsertarSuperficieSupervisionTecnica = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

''' <summary>
''' Update de una superficie de la tabla <b>Documentos_Superficies_Supervision_Tecnica</b>
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdUpdateSuperficieSupervisionTecnica(ByVal iIdSuperficie As Integer, _
                                                        ByVal sNivel As String, _
                                                        ByVal iEsReformaParcial As Byte, _
                                                        ByVal iEsSupNoRequiereRevNormativa As Byte, _
                                                        ByVal iIdTipoPlanta As Integer, _
                                                        ByVal iNumPlantas As Integer, _
                                                        ByVal iIdUso As Integer, _
                                                        ByVal dSuperficie As Double, _
                                                        ByVal oAuditUpdate As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        sbSQL = New System.Text.StringBuilder()

        Dim strSqlUpdateAuditColumns = "" 'Columnas de auditoria

        If Audit.IsAuditColumnsPresent Then
            strSqlUpdateAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
        End If

        ' Updates one surface in place; Id_Expediente, Id_Documento and Id_Fila_Transformacion are
        ' not in the SET list, so they keep the values given at insert.
        sbSQL.Append("UPDATE Documentos_Superficies_Supervision_Tecnica Set ")
        sbSQL.Append("Id_Tipo_Planta = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoPlanta))
        sbSQL.Append(",Nivel = " & Database.Item("DBCentral").QueryLiteral.FromString(sNivel))
        ' Maps iEsReformaParcial to Es_reforma, the same pairing and the same CStr plus FromString
        ' rendering as in the insert.
        sbSQL.Append(",Es_reforma = " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iEsReformaParcial)))
        sbSQL.Append(",Es_sup_no_requiere_rev_normativa = " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iEsSupNoRequiereRevNormativa)))
        sbSQL.Append(",Numero_Plantas = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumPlantas))
        sbSQL.Append(",Id_Uso = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdUso))
        sbSQL.Append(",Superficie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(dSuperficie))
        'Columnas de auditoria
        sbSQL.Append(strSqlUpdateAuditColumns)
        ' The row is chosen by Id_Superficie only, and Fecha_Eliminacion is not tested, so a
        ' surface already marked deleted can still be updated.
        sbSQL.Append(" WHERE Id_Superficie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSuperficie))

        dbCmdUpdateSuperficieSupervisionTecnica = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdUpdateSuperficieSupervisionTecnica IsNot Nothing Then
            dbCmdUpdateSuperficieSupervisionTecnica.Dispose()
            dbCmdUpdateSuperficieSupervisionTecnica = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

#End Region

#Region "Superficies de Supervision Tecnica - Trabajos"

''' <summary>
''' Marca como eliminada una superficie de la tabla <b>Trabajos_Superficies_Supervision_Tecnica</b>
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdUpdateFechaEliminacionSuperficiesTrabajos(ByVal iIdSuperficie As Integer, _
                                                               ByVal oAuditUpdate As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        sbSQL = New System.Text.StringBuilder()

        Dim strSqlUpdateAuditColumns = "" 'Columnas de auditoria

        If Audit.IsAuditColumnsPresent Then
            strSqlUpdateAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
        End If

        ' The works counterpart of dbCmdUpdateFechaEliminacionSuperficie; it stamps a single row
        ' of Trabajos_Superficies_Supervision_Tecnica.
        sbSQL.Append("Update Trabajos_Superficies_Supervision_Tecnica Set ")
        ' As elsewhere, the time is taken when the command is built.
        sbSQL.Append("Fecha_Eliminacion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
        'Columnas de auditoria
        sbSQL.Append(strSqlUpdateAuditColumns)
        ' Only Id_Superficie selects the row, so the id must belong to the intended work.
        sbSQL.Append(" WHERE Id_Superficie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSuperficie))

        dbCmdUpdateFechaEliminacionSuperficiesTrabajos = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdUpdateFechaEliminacionSuperficiesTrabajos IsNot Nothing Then
            dbCmdUpdateFechaEliminacionSuperficiesTrabajos.Dispose()
            dbCmdUpdateFechaEliminacionSuperficiesTrabajos = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

''' <summary>
''' Delete de las superficies de un trabajo en la tabla <b>Trabajos_Superficies_Supervision_Tecnica</b>
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdDeleteSuperficiesTrabajos(ByVal iIdExpediente As Integer, _
                                               ByVal iIdTrabajo As Integer, _
                                               ByVal oAuditUpdate As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        sbSQL = New System.Text.StringBuilder()

        Dim strSqlUpdateAuditColumns = "" 'Columnas de auditoria

        If Audit.IsAuditColumnsPresent Then
            strSqlUpdateAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
        End If

        ' Rows are removed physically here, unlike the Fecha_Eliminacion stamping used by the
        ' other functions, so surfaces of the work that were already marked deleted are removed
        ' too.
        sbSQL.Append("Delete From Trabajos_Superficies_Supervision_Tecnica  ")
        sbSQL.Append(" WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
        ' The work id is matched against the Id_documento column, so a work's surfaces are stored
        ' under its id in that column, as dbCmdInsertarSuperficiesTrabajos writes iIdDocumento
        ' there.
        sbSQL.Append(" AND Id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTrabajo))

        dbCmdDeleteSuperficiesTrabajos = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdDeleteSuperficiesTrabajos IsNot Nothing Then
            dbCmdDeleteSuperficiesTrabajos.Dispose()
            dbCmdDeleteSuperficiesTrabajos = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

''' <summary>
''' Insert en la tabla <b>Trabajos_Superficies_Supervision_Tecnica</b>
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdInsertarSuperficiesTrabajos(ByVal iIdSuperficie As Integer, _
                                                 ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal sNivel As String, _
                                                 ByVal iEdificacion As Byte, _
                                                 ByVal iMayorEstructura As Byte, _
                                                 ByVal iMayorEnvolvente As Byte, _
                                                 ByVal iMayorReformaiInterior As Byte, _
                                                 ByVal iInstalaciones As Byte, _
                                                 ByVal iAcabados As Byte, _
                                                 ByVal iIdTipoPlanta As Integer, _
                                                 ByVal iIdFilaTransformacion As Integer, _
                                                 ByVal iNumPlantas As Integer, _
                                                 ByVal iIdUso As Integer, _
                                                 ByVal dSuperficie As Double, _
                                                 ByVal oAuditValues As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        sbSQL = New System.Text.StringBuilder()

        Dim strSqlInsertAuditColumns = "" 'Columnas de auditoria
        Dim strSqlInsertAuditValues = ""  'Valores de auditoria

        If Audit.IsAuditColumnsPresent Then
            strSqlInsertAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns()
            strSqlInsertAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
        End If

        ' Sixteen named columns, then the audit columns; the values below follow the same order,
        ' with the six flags from Edificacion to Acabados in positions five to ten and
        ' Fecha_Eliminacion last.
        sbSQL.Append("INSERT INTO Trabajos_Superficies_Supervision_Tecnica (Id_Superficie,Id_Expediente,Id_Documento,Nivel,Edificacion, Mayor_Estructura, Mayor_Envolvente ,Mayor_Reforma_Interior, Instalaciones, Acabados,Id_Tipo_Planta,Id_Fila_Transformacion, ")
        sbSQL.Append(" Numero_Plantas, Id_Uso, Superficie, Fecha_Eliminacion ")
        sbSQL.Append(strSqlInsertAuditColumns & " ) VALUES ")
        sbSQL.Append("( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSuperficie))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sNivel))
        ' The six flags are written as quoted text of each byte; iMayorEstructura of 1, for
        ' instance, becomes the text "1".
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iEdificacion)))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iMayorEstructura)))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iMayorEnvolvente)))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iMayorReformaiInterior)))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iInstalaciones)))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iAcabados)))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoPlanta))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFilaTransformacion))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumPlantas))
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdUso))
        ' Superficie, the fifteenth value, is the only Double in the row.
        sbSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(dSuperficie))
        ' Fecha_Eliminacion starts NULL, so the row counts as live until
        ' dbCmdUpdateFechaEliminacionSuperficiesTrabajos stamps it or
        ' dbCmdDeleteSuperficiesTrabajos removes it.
        sbSQL.Append(", NULL ")
        ' Audit values follow NULL in the same order as the audit columns added after
        ' Fecha_Eliminacion.
        sbSQL.Append(strSqlInsertAuditValues & ")")

        dbCmdInsertarSuperficiesTrabajos = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdInsertarSuperficiesTrabajos IsNot Nothing Then
            dbCmdInsertarSuperficiesTrabajos.Dispose()
            dbCmdInsertarSuperficiesTrabajos = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

''' <summary>
''' Update de una superficie de la tabla <b>Trabajos_Superficies_Supervision_Tecnica</b>
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdUpdateSuperficiesTrabajos(ByVal iIdSuperficie As Integer, _
                                               ByVal sNivel As String, _
                                               ByVal iIdTipoPlanta As Integer, _
                                               ByVal iEdificacion As Byte, _
                                               ByVal iMayorEstructura As Byte, _
                                               ByVal iMayorEnvolvente As Byte, _
                                               ByVal iMayorReformaiInterior As Byte, _
                                               ByVal iInstalaciones As Byte, _
                                               ByVal iAcabados As Byte, _
                                               ByVal iNumPlantas As Integer, _
                                               ByVal iIdUso As Integer, _
                                               ByVal dSuperficie As Double, _
                                               ByVal oAuditUpdate As Object()) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        sbSQL = New System.Text.StringBuilder()

        Dim strSqlUpdateAuditColumns = "" 'Columnas de auditoria

        If Audit.IsAuditColumnsPresent Then
            strSqlUpdateAuditColumns = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
        End If

        ' Id_Expediente, Id_Documento and Id_Fila_Transformacion keep the values given at insert;
        ' only the columns listed here change.
        sbSQL.Append("UPDATE Trabajos_Superficies_Supervision_Tecnica Set ")
        sbSQL.Append("Id_Tipo_Planta = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoPlanta))
        sbSQL.Append(",Nivel = " & Database.Item("DBCentral").QueryLiteral.FromString(sNivel))
        ' Here the flags go through FromNumber as numeric literals, whereas the insert writes the
        ' same columns through CStr and FromString.
        sbSQL.Append(", Edificacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iEdificacion))
        sbSQL.Append(", Mayor_Estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iMayorEstructura))
        sbSQL.Append(", Mayor_Envolvente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iMayorEnvolvente))
        sbSQL.Append(", Mayor_Reforma_Interior = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iMayorReformaiInterior))
        sbSQL.Append(", Instalaciones = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iInstalaciones))
        sbSQL.Append(", Acabados = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iAcabados))
        sbSQL.Append(",Numero_Plantas = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iNumPlantas))
        sbSQL.Append(",Id_Uso = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdUso))
        sbSQL.Append(",Superficie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(dSuperficie))
        'Columnas de auditoria
        sbSQL.Append(strSqlUpdateAuditColumns)
        ' Matching uses Id_Superficie alone and does not look at Fecha_Eliminacion.
        sbSQL.Append(" WHERE Id_Superficie = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSuperficie))

        dbCmdUpdateSuperficiesTrabajos = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdUpdateSuperficiesTrabajos IsNot Nothing Then
            dbCmdUpdateSuperficiesTrabajos.Dispose()
            dbCmdUpdateSuperficiesTrabajos = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

#End Region

#Region "Elementos Singulares"

''' <summary>
''' Select de los elementos singulares de un documento
''' </summary>
''' <returns><see cref="IDbCommand"/></returns>
Friend Function dbCmdSelectDocumentoElementosSingulares(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer) As IDbCommand

    Dim sbSQL As System.Text.StringBuilder

    Try
        sbSQL = New System.Text.StringBuilder()

        ' Valor has no table prefix, so the database takes it from whichever of the two joined
        ' tables has that column.
        sbSQL.Append("Select des.Id_Elemento_Singular, Valor ")
        sbSQL.Append("FROM Documentos_Elementos_Singulares des ")
        ' The inner join keeps only the rows whose Id_Elemento_Singular exists in
        ' Tipos_Elementos_Singulares, so an element with no matching type row is left out of the
        ' result.
        sbSQL.Append("INNER JOIN Tipos_Elementos_Singulares tes On tes.Id_Elemento_Singular = des.Id_Elemento_Singular ")
        ' Id_Expediente and Id_Documento are unprefixed too; the filter returns every singular
        ' element stored for that expediente and document, and no rows when there are none.
        sbSQL.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
        sbSQL.Append(" And Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

        ' The read command is returned like the write commands; the caller executes it and reads
        ' Id_Elemento_Singular and Valor from each row.
        dbCmdSelectDocumentoElementosSingulares = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

    Catch exc As Exception
        If dbCmdSelectDocumentoElementosSingulares IsNot Nothing Then
            dbCmdSelectDocumentoElementosSingulares.Dispose()
            dbCmdSelectDocumentoElementosSingulares = Nothing
        End If
        LogServer.SaveErrorInLogFile(exc)
        Throw New LogSavedException
    Finally
        sbSQL = Nothing
    End Try

End Function

#End Region

End Module
