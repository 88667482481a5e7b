' Writes building-surface rows to the DBCentral database inside a transaction that the caller
' supplies, for two kinds of record: the supervision-technical surfaces and the surfaces of works
' ("trabajos"). Each batch method reads a DataTable and looks at each row's RowState. Added rows
' become inserts, and modified rows become updates, or a deletion call when Fecha_Eliminacion is
' set. EliminarInsertarSuperficiesTrabajos instead clears the set for one expediente and trabajo,
' then re-inserts every row. All methods share one error pattern: unexpected exceptions are logged
' once and replaced by LogSavedException, so callers never see the original exception type.
Imports Generic
Imports Generic.IO
Imports Generic.Zip
Imports Generic.Reports.PDF
Imports Generic.Resources
Imports System.Data.SqlClient
Imports Generic.Miscellaneus
Imports Generic.Reports
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica

Partial Public Class DatosTecnicos
    Inherits MarshalByRefObject

#Region "Supervision_Tecnica"

#Region "Superficies"

    ''' <summary>
    ''' Applies the pending changes of a supervision-technical surface table to the database, one
    ''' row at a time, in table order. No call commits or rolls back dbTrans, so a failure part-way
    ''' leaves earlier statements inside the caller's transaction for the caller to undo.
    ''' </summary>
    Public Sub ActualizarSuperficiesSupervisionTecnica(ByVal dtSuperficies As DataTable, ByVal sUsuario As String, ByVal dbTrans As IDbTransaction)
        Dim cmdSuperficies As IDbCommand
        Try
            ' Rows are visited by index. An empty table runs the loop zero times (0 To -1) and
            ' returns without touching the database.
            For i As Integer = 0 To dtSuperficies.Rows.Count - 1
                Select Case dtSuperficies.Rows(i).RowState
                    ' A new row is inserted using its own expediente and document ids. Null Nivel
                    ' becomes "" and null flags become 0. For example, a row with Nivel = DBNull
                    ' and Es_reforma = 1 is sent as ("", 1, ...). The other columns are passed
                    ' unchecked, so a null in them reaches the insert call as DBNull.
                    Case DataRowState.Added
                        InsertarSuperficieSupervisionTecnica(dtSuperficies.Rows(i)(ID_EXPEDIENTE), _
                                                       dtSuperficies.Rows(i)(ID_DOCUMENTO), _
                                                       IIf(dtSuperficies.Rows(i)("Nivel") Is DBNull.Value, "", dtSuperficies.Rows(i)("Nivel")), _
                                                       IIf(dtSuperficies.Rows(i)("Es_reforma") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Es_reforma")), _
                                                       IIf(dtSuperficies.Rows(i)("Es_sup_no_requiere_rev_normativa") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Es_sup_no_requiere_rev_normativa")), _
                                                       dtSuperficies.Rows(i)("Id_Tipo_Planta"), _
                                                       dtSuperficies.Rows(i)("Id_Fila_Transformacion"), _
                                                       dtSuperficies.Rows(i)("Numero_Plantas"), _
                                                       dtSuperficies.Rows(i)("Id_Uso"), _
                                                       dtSuperficies.Rows(i)(SUPERFICIE), _
                                                       sUsuario, _
                                                       dbTrans)
                    Case DataRowState.Modified
                        ' A modified row whose Fecha_Eliminacion is still null is treated as an
                        ' edit. Setting that column in the client turns the same modification into
                        ' a deletion call that receives only Id_Superficie and the user.
                        If dtSuperficies.Rows(i)("Fecha_Eliminacion") Is DBNull.Value Then
                            ' The update call identifies the row only by Id_Superficie.
                            ' Expediente, document and Id_Fila_Transformacion are not sent, so
                            ' those cannot be changed through this path.
                            ActualizarSuperficieSupervisionTecnica(dtSuperficies.Rows(i)("Id_Superficie"), _
                                                      IIf(dtSuperficies.Rows(i)("Nivel") Is DBNull.Value, "", dtSuperficies.Rows(i)("Nivel")), _
                                                      IIf(dtSuperficies.Rows(i)("Es_reforma") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Es_reforma")), _
                                                      IIf(dtSuperficies.Rows(i)("Es_sup_no_requiere_rev_normativa") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Es_sup_no_requiere_rev_normativa")), _
                                                      dtSuperficies.Rows(i)("Id_Tipo_Planta"), _
                                                      dtSuperficies.Rows(i)("Numero_Plantas"), _
                                                      dtSuperficies.Rows(i)("Id_Uso"), _
                                                      dtSuperficies.Rows(i)(SUPERFICIE), _
                                                      sUsuario, _
                                                      dbTrans)

                        Else
                            EliminarSuperficieSupervisionTecnica(dtSuperficies.Rows(i)("Id_Superficie"), sUsuario, dbTrans)
                        End If
                    ' Rows in the Deleted state match this case but make no call. Unchanged and
                    ' Detached rows match no case. None of these three states produce any database
                    ' work.
                    Case DataRowState.Deleted
                End Select
            Next
        Catch ex As BusinessException
            ' Business errors are logged here and rethrown with their own type, so callers can
            ' still tell them apart from technical failures.
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            ' An exception that arrives as LogSavedException has already been logged further down,
            ' so it is passed on untouched to avoid a second log entry.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            ' Any other failure is logged with full detail and then replaced by a bare
            ' LogSavedException. The caller learns only that something failed and that the log
            ' holds the cause.
            Throw New LogSavedException()
        Finally
            If Not cmdSuperficies Is Nothing Then cmdSuperficies.Dispose()
        End Try
    End Sub

#End Region

#End Region

#Region "Superficies"

    ''' <summary>
    ''' Inserts one work surface. It draws a fresh Id_Superficie from the Tra_superficies sequence,
    ''' builds the insert through Consultas, and runs it on DBCentral under dbTrans. The six Byte
    ''' flags arrive as Object from the batch callers and are converted on the call. A value outside
    ''' 0–255 fails that conversion before the method body runs, and the caller sees it as an
    ''' exception.
    ''' </summary>
    Public Function InsertarSuperficiesTrabajos(ByVal iIdExpediente As Integer, _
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
                                    ByVal sUsuario As String, ByVal dbTrans As IDbTransaction)
        Dim cmdSuperficies As IDbCommand

        Try
            ' The new id comes from the named sequence rather than from the DataTable. Any
            ' Id_Superficie value already present in an added row is therefore ignored on insert.
            Dim iIdSuperficie As Integer = Database.Item("DBCentral").Sequences.GetNextSequence(Secuencias.Tra_superficies.ToString)
            ' The user is wrapped in an Object array, which is the form every Consultas builder in
            ' this file takes for its trailing audit arguments.
            cmdSuperficies = Consultas.dbCmdInsertarSuperficiesTrabajos(iIdSuperficie, _
                                                                           iIdExpediente, _
                                                                            iIdDocumento, _
                                                                            sNivel, _
                                                                            iEdificacion, _
                                                                            iMayorEstructura, _
                                                                            iMayorEnvolvente, _
                                                                            iMayorReformaiInterior, _
                                                                            iInstalaciones, _
                                                                            iAcabados, _
                                                                            iIdTipoPlanta, _
                                                                            iIdFilaTransformacion, _
                                                                            iNumPlantas, _
                                                                            iIdUso, _
                                                                            dSuperficie, _
                                                                            New Object() {sUsuario})

            ' Attaching dbTrans before execution makes the insert part of the caller's
            ' transaction. It becomes durable only if the caller commits.
            cmdSuperficies.Transaction = dbTrans

            Database.Item("DBCentral").ExecuteQuery(cmdSuperficies)

        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdSuperficies Is Nothing Then cmdSuperficies.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Updates one work surface, identified by Id_Superficie, with new level, flags, plant type,
    ''' plant count, use and area. Expediente, document and transformation row are not parameters,
    ''' so they stay as stored.
    ''' </summary>
    Public Function ActualizarSuperficiesTrabajos(ByVal iIdSuperficie As Integer, _
                                         ByVal sNivel As String, _
                                         ByVal iEdificacion As Byte, _
                                         ByVal iMayorEstructura As Byte, _
                                         ByVal iMayorEnvolvente As Byte, _
                                         ByVal iMayorReformaiInterior As Byte, _
                                         ByVal iInstalaciones As Byte, _
                                         ByVal iAcabados As Byte, _
                                         ByVal iIdTipoPlanta As Integer, _
                                         ByVal iNumPlantas As Integer, _
                                         ByVal iIdUso As Integer, _
                                         ByVal dSuperficie As Double, _
                                         ByVal sUsuario As String, ByVal dbTrans As IDbTransaction)
        Dim cmdSuperficies As IDbCommand
        Try
            ' The update builder takes the plant type immediately after the level, ahead of the
            ' flags, unlike the insert builder, where it follows the flags. Keep this positional
            ' order if parameters are added.
            cmdSuperficies = Consultas.dbCmdUpdateSuperficiesTrabajos(iIdSuperficie, _
                                                                            sNivel, _
                                                                            iIdTipoPlanta, _
                                                                            iEdificacion, _
                                                                            iMayorEstructura, _
                                                                            iMayorEnvolvente, _
                                                                            iMayorReformaiInterior, _
                                                                            iInstalaciones, _
                                                                            iAcabados, _
                                                                            iNumPlantas, _
                                                                            iIdUso, _
                                                                            dSuperficie, _
                                                                            New Object() {sUsuario})

            ' The update runs inside the caller's transaction, like the insert, so the two can be
            ' rolled back together.
            cmdSuperficies.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdSuperficies)
        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdSuperficies Is Nothing Then cmdSuperficies.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Work-surface counterpart of the supervision batch method. It uses the same RowState dispatch
    ''' with the six work flags (Edificacion through Acabados) in place of the two supervision
    ''' flags. It resolves to the single-row overloads by argument count: fifteen for insert,
    ''' fourteen for update, three for deletion.
    ''' </summary>
    Public Sub ActualizarSuperficiesTrabajos(ByVal dtSuperficies As DataTable, ByVal sUsuario As String, ByVal dbTrans As IDbTransaction)
        Dim cmdSuperficies As IDbCommand
        Try
            For i As Integer = 0 To dtSuperficies.Rows.Count - 1
                Select Case dtSuperficies.Rows(i).RowState
                    ' Null level becomes "" and each null flag becomes 0. For a row with
                    ' Edificacion = DBNull, Mayor_Estructura = 1 and Acabados = DBNull, the flags
                    ' go out as 0, 1, ..., 0.
                    Case DataRowState.Added
                        InsertarSuperficiesTrabajos(dtSuperficies.Rows(i)(ID_EXPEDIENTE), _
                                                       dtSuperficies.Rows(i)(ID_DOCUMENTO), _
                                                       IIf(dtSuperficies.Rows(i)("Nivel") Is DBNull.Value, "", dtSuperficies.Rows(i)("Nivel")), _
                                                       IIf(dtSuperficies.Rows(i)("Edificacion") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Edificacion")), _
                                                       IIf(dtSuperficies.Rows(i)("Mayor_Estructura") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Mayor_Estructura")), _
                                                       IIf(dtSuperficies.Rows(i)("Mayor_Envolvente") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Mayor_Envolvente")), _
                                                       IIf(dtSuperficies.Rows(i)("Mayor_Reforma_Interior") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Mayor_Reforma_Interior")), _
                                                       IIf(dtSuperficies.Rows(i)("Instalaciones") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Instalaciones")), _
                                                       IIf(dtSuperficies.Rows(i)("Acabados") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Acabados")), _
                                                       dtSuperficies.Rows(i)("Id_Tipo_Planta"), _
                                                       dtSuperficies.Rows(i)("Id_Fila_Transformacion"), _
                                                       dtSuperficies.Rows(i)("Numero_Plantas"), _
                                                       dtSuperficies.Rows(i)("Id_Uso"), _
                                                       dtSuperficies.Rows(i)(SUPERFICIE), _
                                                       sUsuario, _
                                                       dbTrans)
                    Case DataRowState.Modified
                        ' Fecha_Eliminacion decides between editing the row and handing its
                        ' Id_Superficie to the three-argument EliminarSuperficiesTrabajos
                        ' overload.
                        If dtSuperficies.Rows(i)("Fecha_Eliminacion") Is DBNull.Value Then
                            ActualizarSuperficiesTrabajos(dtSuperficies.Rows(i)("Id_Superficie"), _
                                                      IIf(dtSuperficies.Rows(i)("Nivel") Is DBNull.Value, "", dtSuperficies.Rows(i)("Nivel")), _
                                                      IIf(dtSuperficies.Rows(i)("Edificacion") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Edificacion")), _
                                                      IIf(dtSuperficies.Rows(i)("Mayor_Estructura") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Mayor_Estructura")), _
                                                      IIf(dtSuperficies.Rows(i)("Mayor_Envolvente") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Mayor_Envolvente")), _
                                                      IIf(dtSuperficies.Rows(i)("Mayor_Reforma_Interior") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Mayor_Reforma_Interior")), _
                                                      IIf(dtSuperficies.Rows(i)("Instalaciones") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Instalaciones")), _
                                                      IIf(dtSuperficies.Rows(i)("Acabados") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Acabados")), _
                                                      dtSuperficies.Rows(i)("Id_Tipo_Planta"), _
                                                      dtSuperficies.Rows(i)("Numero_Plantas"), _
                                                      dtSuperficies.Rows(i)("Id_Uso"), _
                                                      dtSuperficies.Rows(i)(SUPERFICIE), _
                                                      sUsuario, _
                                                      dbTrans)

                        Else
                            EliminarSuperficiesTrabajos(dtSuperficies.Rows(i)("Id_Superficie"), sUsuario, dbTrans)
                        End If
                    ' Deleted rows are passed over here as well. Removing a row from the DataTable
                    ' therefore produces no database call; marking Fecha_Eliminacion does.
                    Case DataRowState.Deleted
                End Select
            Next
        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdSuperficies Is Nothing Then cmdSuperficies.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the whole surface set of one expediente and trabajo with the rows of dtSuperficies.
    ''' It does this by one bulk deletion followed by one insert per row, all under dbTrans.
    ''' RowState and Id_Superficie are ignored. The expediente and trabajo ids come from the
    ''' arguments, not from the rows' own columns.
    ''' </summary>
    Public Sub EliminarInsertarSuperficiesTrabajos(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal dtSuperficies As DataTable, ByVal sUsuario As String)
        Dim cmdSuperficies As IDbCommand
        Try
            ' The deletion runs first so that it can only reach rows that existed before this
            ' call. If the order were swapped, a delete keyed on expediente and trabajo could also
            ' hit the rows just inserted.
            EliminarSuperficiesTrabajos(iIdExpediente, iIdTrabajo, sUsuario, dbTrans)

            ' With an empty table only the deletion runs, leaving the expediente and trabajo with
            ' no surfaces once the caller commits.
            For i As Integer = 0 To dtSuperficies.Rows.Count - 1
                ' iIdTrabajo is passed in the document-id position of the insert. Each row gets a
                ' new sequence id, so re-saving the same table produces new ids every time.
                InsertarSuperficiesTrabajos(iIdExpediente, _
                                      iIdTrabajo, _
                                       IIf(dtSuperficies.Rows(i)("Nivel") Is DBNull.Value, "", dtSuperficies.Rows(i)("Nivel")), _
                                       IIf(dtSuperficies.Rows(i)("Edificacion") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Edificacion")), _
                                       IIf(dtSuperficies.Rows(i)("Mayor_Estructura") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Mayor_Estructura")), _
                                       IIf(dtSuperficies.Rows(i)("Mayor_Envolvente") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Mayor_Envolvente")), _
                                       IIf(dtSuperficies.Rows(i)("Mayor_Reforma_Interior") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Mayor_Reforma_Interior")), _
                                       IIf(dtSuperficies.Rows(i)("Instalaciones") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Instalaciones")), _
                                       IIf(dtSuperficies.Rows(i)("Acabados") Is DBNull.Value, 0, dtSuperficies.Rows(i)("Acabados")), _
                                      dtSuperficies.Rows(i)("Id_Tipo_Planta"), _
                                      dtSuperficies.Rows(i)("Id_Fila_Transformacion"), _
                                      dtSuperficies.Rows(i)("Numero_Plantas"), _
                                      dtSuperficies.Rows(i)("Id_Uso"), _
                                      dtSuperficies.Rows(i)(SUPERFICIE), _
                                      sUsuario, dbTrans)
            Next

        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdSuperficies Is Nothing Then cmdSuperficies.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Deletion by single surface id, used by the batch method for modified rows that carry
    ''' Fecha_Eliminacion. Its declaration gives no return type, so callers receive Object.
    ''' </summary>
    Public Function EliminarSuperficiesTrabajos(ByVal iIdSuperficie As Integer, ByVal sUsuario As String, ByVal dbTrans As IDbTransaction)
        Dim cmdSuperficies As IDbCommand
        Try
            ' The command comes from the builder for the Fecha_Eliminacion update and is given
            ' only the surface id and user. Which rows it changes is decided entirely by that
            ' builder.
            cmdSuperficies = Consultas.dbCmdUpdateFechaEliminacionSuperficiesTrabajos(iIdSuperficie, New Object() {sUsuario})
            cmdSuperficies.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdSuperficies)
        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdSuperficies Is Nothing Then cmdSuperficies.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Bulk deletion keyed on expediente and trabajo, called by EliminarInsertarSuperficiesTrabajos
    ''' before it re-inserts. The two overloads differ by argument count: this one takes four
    ''' arguments, the single-surface one takes three.
    ''' </summary>
    Public Function EliminarSuperficiesTrabajos(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal sUsuario As String, ByVal dbTrans As IDbTransaction) As Integer
        Dim cmdSuperficies As IDbCommand
        Try
            cmdSuperficies = Consultas.dbCmdDeleteSuperficiesTrabajos(iIdExpediente, iIdTrabajo, New Object() {sUsuario})
            cmdSuperficies.Transaction = dbTrans
            ' Returns whatever ExecuteQuery reports for the delete command. On failure nothing is
            ' returned, and the caller gets the exception produced by the handlers below.
            Return Database.Item("DBCentral").ExecuteQuery(cmdSuperficies)
        Catch ex As BusinessException
            LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not cmdSuperficies Is Nothing Then cmdSuperficies.Dispose()
        End Try
    End Function

#End Region

End Class
