' Saves the technical supervision data that a client edits in a DataSet, copies that data from one
' document to another, and loads a lookup list, all through the DBCentral database. The two save
' methods go through a fixed series of tables. Each Added row becomes an insert and each Modified
' row becomes an update, and all of these writes share one transaction that is committed at the
' end. Only after that commit do they adjust and save the fee row (Honorarios) through a new
' DatosTecnicos instance, so a failure there leaves the technical data already stored. The clone
' method runs inside a transaction owned by its caller, and the lookup method fills a DataSet that
' the caller passes in. Errors reach the caller as LogSavedException once they are written to the
' server log, except that the save and lookup methods log BusinessException and rethrow it
' unchanged.
Imports Generic
Imports Generic.Log
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.functions.files
Imports Generic.CSV
Imports Generic.Resources.Resource
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos.DatosTecnicos
Imports SolteVan.ComponentesDeServidor.Arquitectos.Honorarios
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.ProtocolosOficiales


''' <summary>
''' Clase para la gestión de los datos técnicos específicos de la supervisión
''' </summary>
Partial Public Class DatosTecnicos
    Inherits MarshalByRefObject

#Region "Constantes de la Tabla BAREMACION_OTROSTRABAJOS_PARAMETROS"
#End Region

    ''' <summary>
    ''' Saves the full supervision form for one document (iIdExpediente, iIdDocumento). Unchanged
    ''' and Deleted rows are skipped in every table, so deleting a row in the DataSet removes
    ''' nothing here. The order is modification types, partial documentation, work types, partial
    ''' reforms, installation reforms, singular elements, surfaces and then technical data. All of
    ''' them share dbTrans, so an error in any step rolls back every earlier write.
    ''' </summary>
    Public Sub GuardarDatosSupervisionTecnica(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dSetDatos As DataSet, ByVal sUsuario As String)
        Dim dbTrans As IDbTransaction
        ' Set to True right after Commit. The catch blocks check it so that an error in the fee
        ' step after the commit does not try to roll back a finished transaction.
        Dim bConfirmada As Boolean = False
        Dim dbCmd As IDbCommand
        Dim dbCon As IDbConnection
        Dim DatosTecnico As DatosTecnicos

        Dim dr As DataRow
        Try
            dbTrans = Database.Item("DBCentral").OpenTransaction
            ' The connection is kept so the Finally block can close it after closing the
            ' transaction.
            dbCon = dbTrans.Connection
            'Actualizo el tipo de documento
            For Each dr In dSetDatos.Tables("TiposModificaciones").Rows
                ' There is no Added branch, so a new row in this table is ignored. For edited
                ' rows, only the Sustancial value is written, wrapped in Number.
                Select Case dr.RowState
                    Case DataRowState.Modified
                        dbCmd = Consultas.dbCmdUpdateDocumentoTiposModificacionesSustancial(iIdExpediente, iIdDocumento, New Number(dr("Sustancial")), _
                                                                         New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        ' Each command is bound to dbTrans before it runs, so all writes of this
                        ' method commit or roll back together.
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End Select
            Next

            'Actualizo la documentación parcial
            For Each dr In dSetDatos.Tables("DocumentacionParcialVisada").Rows
                Select Case dr.RowState
                    ' Added rows are inserted and Modified rows are updated, with the same
                    ' arguments in both cases: file, document, partial documentation id, VALOR and
                    ' the audit user.
                    Case DataRowState.Added
                        dbCmd = Consultas.dbCmdInsertarDocumentosDocumentacionParcial _
                                    (iIdExpediente, iIdDocumento, _
                                    dr("Id_Documentacion_Parcial"), _
                                    dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    Case DataRowState.Modified
                        dbCmd = Consultas.dbCmdUpdateDocumentosDocumentacionParcial _
                                    (iIdExpediente, iIdDocumento, _
                                    dr("Id_Documentacion_Parcial"), _
                                    dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End Select
            Next

            'Actualizo los tipos de obra
            For Each dr In dSetDatos.Tables("TipoObra").Rows
                Select Case dr.RowState
                    Case DataRowState.Added
                        ' The six work-type columns go through CInt, so each must hold a value
                        ' that converts to Integer. A DBNull there raises InvalidCastException,
                        ' which the generic catch turns into a rollback and a LogSavedException.
                        dbCmd = Consultas.dbCmdInsertDocumentosTipoObra(iIdExpediente, iIdDocumento, _
                                                                CInt(dr("Edificacion")), CInt(dr("Obra_Nueva")), _
                                                                CInt(dr("Reforma_Completa")), CInt(dr("Reforma_Parcial")), _
                                                                CInt(dr("Demolicion_Parcial")), CInt(dr("Cambio_Uso")), _
                                                                New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    Case DataRowState.Modified
                        dbCmd = Consultas.dbCmdUpdateDocumentoTipoObra(iIdExpediente, iIdDocumento, _
                                                                CInt(dr("Edificacion")), CInt(dr("Obra_Nueva")), _
                                                                CInt(dr("Reforma_Completa")), CInt(dr("Reforma_Parcial")), _
                                                                CInt(dr("Demolicion_Parcial")), CInt(dr("Cambio_Uso")), _
                                                                New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End Select
            Next

            'Actualizo las reformas parciales
            For Each dr In dSetDatos.Tables("ReformasParciales").Rows
                Select Case dr.RowState
                    Case DataRowState.Added
                        dbCmd = Consultas.dbCmdInsertarDocumentosReformasParciales _
                                    (iIdExpediente, iIdDocumento, _
                                    dr("Id_Reforma_Parcial"), _
                                    dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    Case DataRowState.Modified
                        dbCmd = Consultas.dbCmdUpdateDocumentosReformasParciales _
                                    (iIdExpediente, iIdDocumento, _
                                     dr("Id_Reforma_Parcial"), _
                                     dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End Select
            Next

            'Actualizo las reformas parciales de instalaciones
            For Each dr In dSetDatos.Tables("ReformasParcialesInstalaciones").Rows
                Select Case dr.RowState
                    Case DataRowState.Added
                        ' The literal 3 is passed ahead of the reform id in both the insert and
                        ' the update. It comes from the code, not from the row.
                        dbCmd = Consultas.dbCmdInsertarDocumentosReformasParcialesInstalaciones _
                                    (iIdExpediente, iIdDocumento, _
                                    3, dr("Id_Reforma_Parcial_Instalacion"), _
                                    dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    Case DataRowState.Modified
                        dbCmd = Consultas.dbCmdUpdateDocumentosReformasParcialesInstalaciones _
                                    (iIdExpediente, iIdDocumento, _
                                     3, dr("Id_Reforma_Parcial_Instalacion"), _
                                     dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End Select
            Next

            'Actualizo los elementos singulares
            For Each dr In dSetDatos.Tables("ElementosSingulares").Rows
                Select Case dr.RowState
                    Case DataRowState.Added
                        dbCmd = Consultas.dbCmdInsertarDocumentosElementosSingulares _
                                    (iIdExpediente, iIdDocumento, _
                                    dr("Id_Elemento_Singular"), _
                                    dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    Case DataRowState.Modified
                        dbCmd = Consultas.dbCmdUpdateDocumentosElementosSingulares _
                                    (iIdExpediente, iIdDocumento, _
                                    dr("Id_Elemento_Singular"), _
                                    dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End Select
            Next

            ' Actualizamos superficies.
            ActualizarSuperficiesSupervisionTecnica(dSetDatos.Tables("DocumentoSuperficies"), sUsuario, dbTrans)

            ' The surfaces were just written by ActualizarSuperficiesSupervisionTecnica, which
            ' received the same dbTrans. The instance created here is used only after the commit,
            ' for the fee update.
            DatosTecnico = New DatosTecnicos()
            For Each dr In dSetDatos.Tables("DocumentoDatosTecnicos").Rows

                Select Case dr.RowState
                    Case DataRowState.Added
                        ' PEM, both dwelling counts and the surface are each wrapped in Number.
                        ' The user is passed as a plain string here, while the other queries
                        ' receive New Object() {sUsuario}.
                        dbCmd = Consultas.dbCmdInsertDocumentoDatosTecnicos(iIdExpediente, iIdDocumento, New Number(dr(PEM)), _
                                            New Number(dr(NUMERO_VIVIENDAS)), New Number(dr(NUMERO_VIVIENDAS_AFECTADAS)), New Number(dr(SUPERFICIE)), _
                                                 sUsuario)
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    Case DataRowState.Modified
                        dbCmd = Consultas.dbCmdUpdateDocumentoDatosTecnicos(iIdExpediente, iIdDocumento, New Number(dr(PEM)), _
                                            New Number(dr(NUMERO_VIVIENDAS)), New Number(dr(NUMERO_VIVIENDAS_AFECTADAS)), New Number(dr(SUPERFICIE)), _
                                                 sUsuario)
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End Select
            Next
            ' Everything after this commit, including the fee step, is no longer covered by
            ' dbTrans.
            dbTrans.Commit()
            bConfirmada = True

            ' Fee defaults are filled only when the title type is 91 or 96, Modificaciones is 1,
            ' and both difficulty fields are still 0. VB's And and Or do not short-circuit, so all
            ' the Rows(0) lookups run every time. If Documento, TiposModificaciones or Honorarios
            ' is empty, this throws after the commit and ends up as a LogSavedException while the
            ' saved data stays in place.
            If (dSetDatos.Tables("Documento").Rows(0).Item("id_tipo_documento_titulo") = 91 Or dSetDatos.Tables("Documento").Rows(0).Item("id_tipo_documento_titulo") = 96) _
               And dSetDatos.Tables("TiposModificaciones").Rows(0).Item("Modificaciones") = 1 _
               And dSetDatos.Tables("Honorarios").Rows(0).Item(DIFICULTAD) = 0 _
               And dSetDatos.Tables("Honorarios").Rows(0).Item(DIFICULTAD_FINAL) = 0 Then
                dSetDatos.Tables("Honorarios").Rows(0).Item(DIFICULTAD) = dCompruebaTipoDocumentoDificultadValor(97)
                dSetDatos.Tables("Honorarios").Rows(0).Item(DIFICULTAD_FINAL) = dSetDatos.Tables("Honorarios").Rows(0).Item(DIFICULTAD)
                ' PRECIO is the difficulty value for type 97 multiplied by the type 97 multiplier
                ' at the document's fecha_entrada. For example, a difficulty of 2 and a multiplier
                ' of 1.5 give 3. The difficulty is looked up again instead of being read back from
                ' the row, and the final fields copy the initial ones.
                dSetDatos.Tables("Honorarios").Rows(0).Item(PRECIO) = dCompruebaTipoDocumentoDificultadValor(97) * dCompruebaTipoDocumentoMultiplicarodComplejidadValor(97, CDate(dSetDatos.Tables("Documento").Rows(0)("fecha_entrada")))
                dSetDatos.Tables("Honorarios").Rows(0).Item(PRECIO_FINAL) = dSetDatos.Tables("Honorarios").Rows(0).Item(PRECIO)
            End If

            ' The fees are saved by a separate DatosTecnicos object outside dbTrans. If this call
            ' fails, the technical data stays committed and no rollback happens, because
            ' bConfirmada is already True.
            DatosTecnico.ActualizaHonorarios(dSetDatos.Tables("Honorarios"), sUsuario)

        Catch ex As BusinessException
            ' BusinessException is logged and rethrown unchanged, so the caller still receives the
            ' business error itself.
            If Not dbTrans Is Nothing AndAlso Not bConfirmada Then dbTrans.Rollback()
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            ' A LogSavedException has already been written to the log deeper in the call chain, so
            ' it is only rethrown.
            If Not dbTrans Is Nothing AndAlso Not bConfirmada Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing AndAlso Not bConfirmada Then dbTrans.Rollback()
            ' Any other exception is logged here and replaced by a bare LogSavedException, so
            ' callers learn only that the details are in the server log.
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on both success and failure, closing the transaction before its connection.
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbCon)
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbTrans = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Save variant for other kinds of work. The modification-type update writes five raw row
    ''' values: nuevo_documento, modificaciones, afectan_edificacion, no_afectan_edificacion and
    ''' Sustancial. Apart from surfaces and technical data, only partial documentation and singular
    ''' elements are saved. Surfaces come from TrabajosSuperficies, and the work-type and reform
    ''' tables are not touched. Rows that are not Added or Modified are skipped.
    ''' </summary>
    Public Sub GuardarDatosSupervisionTecnicaTrabajos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dSetDatos As DataSet, ByVal sUsuario As String)
        Dim dbTrans As IDbTransaction
        Dim bConfirmada As Boolean = False
        Dim dbCmd As IDbCommand
        Dim dbCon As IDbConnection
        Dim DatosTecnico As DatosTecnicos

        Dim dr As DataRow
        Try
            dbTrans = Database.Item("DBCentral").OpenTransaction
            dbCon = dbTrans.Connection
            'Actualizo el tipo de documento
            For Each dr In dSetDatos.Tables("TiposModificaciones").Rows
                Select Case dr.RowState
                    Case DataRowState.Modified
                        dbCmd = Consultas.dbCmdUpdateDocumentoTiposModificacionesTrabajos(iIdExpediente, iIdDocumento, dr("nuevo_documento"), dr("modificaciones"), _
                                                                         dr("afectan_edificacion"), dr("no_afectan_edificacion"), dr("Sustancial"), _
                                                                         New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End Select
            Next

            'Actualizo la documentación parcial
            For Each dr In dSetDatos.Tables("DocumentacionParcialVisada").Rows
                Select Case dr.RowState
                    Case DataRowState.Added
                        dbCmd = Consultas.dbCmdInsertarDocumentosDocumentacionParcial _
                                    (iIdExpediente, iIdDocumento, _
                                    dr("Id_Documentacion_Parcial"), _
                                    dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    Case DataRowState.Modified
                        dbCmd = Consultas.dbCmdUpdateDocumentosDocumentacionParcial _
                                    (iIdExpediente, iIdDocumento, _
                                    dr("Id_Documentacion_Parcial"), _
                                    dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End Select
            Next

            'Actualizo los elementos singulares
            For Each dr In dSetDatos.Tables("ElementosSingulares").Rows
                Select Case dr.RowState
                    Case DataRowState.Added
                        dbCmd = Consultas.dbCmdInsertarDocumentosElementosSingulares _
                                    (iIdExpediente, iIdDocumento, _
                                    dr("Id_Elemento_Singular"), _
                                    dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    Case DataRowState.Modified
                        dbCmd = Consultas.dbCmdUpdateDocumentosElementosSingulares _
                                    (iIdExpediente, iIdDocumento, _
                                    dr("Id_Elemento_Singular"), _
                                    dr(VALOR), New Object() {sUsuario})
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End Select
            Next

            ' Actualizamos superficies.
            ActualizarSuperficiesTrabajos(dSetDatos.Tables("TrabajosSuperficies"), sUsuario, dbTrans)

            ' ActualizarSuperficiesTrabajos has just run with the same dbTrans, so its writes
            ' belong to this commit.
            DatosTecnico = New DatosTecnicos()
            For Each dr In dSetDatos.Tables("DocumentoDatosTecnicos").Rows

                Select Case dr.RowState
                    Case DataRowState.Added
                        dbCmd = Consultas.dbCmdInsertDocumentoDatosTecnicos(iIdExpediente, iIdDocumento, New Number(dr(PEM)), _
                                            New Number(dr(NUMERO_VIVIENDAS)), New Number(dr(NUMERO_VIVIENDAS_AFECTADAS)), New Number(dr(SUPERFICIE)), _
                                                 sUsuario)
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    Case DataRowState.Modified
                        dbCmd = Consultas.dbCmdUpdateDocumentoDatosTecnicos(iIdExpediente, iIdDocumento, New Number(dr(PEM)), _
                                            New Number(dr(NUMERO_VIVIENDAS)), New Number(dr(NUMERO_VIVIENDAS_AFECTADAS)), New Number(dr(SUPERFICIE)), _
                                                 sUsuario)
                        dbCmd.Transaction = dbTrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End Select
            Next
            ' The commit comes before the rate parameters and the fee step, which both run outside
            ' this transaction.
            dbTrans.Commit()
            bConfirmada = True

            ' Rate parameters are saved only when the table named by
            ' TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS has rows. The table must exist in the
            ' DataSet; if it does not, Tables returns Nothing and this line fails after the
            ' commit.
            If dSetDatos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows.Count > 0 Then
                ActualizaParametrosNuevoCalculoUrbanismoDemolicion(iIdExpediente, iIdDocumento, dSetDatos, sUsuario)
            End If

            ' Same fee default rule as in GuardarDatosSupervisionTecnica. It also needs a first
            ' row in Documento, TiposModificaciones and Honorarios, whichever branch is taken.
            If (dSetDatos.Tables("Documento").Rows(0).Item("id_tipo_documento_titulo") = 91 Or dSetDatos.Tables("Documento").Rows(0).Item("id_tipo_documento_titulo") = 96) _
               And dSetDatos.Tables("TiposModificaciones").Rows(0).Item("Modificaciones") = 1 _
               And dSetDatos.Tables("Honorarios").Rows(0).Item(DIFICULTAD) = 0 _
               And dSetDatos.Tables("Honorarios").Rows(0).Item(DIFICULTAD_FINAL) = 0 Then
                dSetDatos.Tables("Honorarios").Rows(0).Item(DIFICULTAD) = dCompruebaTipoDocumentoDificultadValor(97)
                dSetDatos.Tables("Honorarios").Rows(0).Item(DIFICULTAD_FINAL) = dSetDatos.Tables("Honorarios").Rows(0).Item(DIFICULTAD)
                dSetDatos.Tables("Honorarios").Rows(0).Item(PRECIO) = dCompruebaTipoDocumentoDificultadValor(97) * dCompruebaTipoDocumentoMultiplicarodComplejidadValor(97, CDate(dSetDatos.Tables("Documento").Rows(0)("fecha_entrada")))
                dSetDatos.Tables("Honorarios").Rows(0).Item(PRECIO_FINAL) = dSetDatos.Tables("Honorarios").Rows(0).Item(PRECIO)
            End If

            ' Runs after the rate parameters and outside dbTrans. A failure here is logged and
            ' rethrown without any rollback.
            DatosTecnico.ActualizaHonorarios(dSetDatos.Tables("Honorarios"), sUsuario)

        Catch ex As BusinessException
            ' Error handling matches the first save: roll back only before the commit, and log
            ' unless the error was already logged.
            If Not dbTrans Is Nothing AndAlso Not bConfirmada Then dbTrans.Rollback()
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            If Not dbTrans Is Nothing AndAlso Not bConfirmada Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing AndAlso Not bConfirmada Then dbTrans.Rollback()
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            Database.Item("DBCentral").CloseTransaction(dbTrans)
            Database.Item("DBCentral").CloseConnection(dbCon)
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbTrans = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Copies the work types, singular elements, partial reforms and installation reforms of one
    ''' document onto another. Each copy uses one command built by Consultas from both document keys
    ''' and oAuditValues. It runs inside the caller's dbtrans and neither commits nor rolls back, so
    ''' the caller decides whether the copies persist.
    ''' </summary>
    Public Sub ClonarDatosSupervisionTecnicaAdicionales(ByVal dbtrans As IDbTransaction, ByVal iIdExpedienteOriginal As Integer, ByVal iIdDocumentoOriginal As Integer, ByVal iIdExpedienteNuevo As Integer, ByVal iIdDocumentoNuevo As Integer, ByVal oAuditValues As Object)
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdInsertDocumentosTipoObraDeDocumentoEnOtro(iIdExpedienteOriginal, iIdDocumentoOriginal, iIdExpedienteNuevo, iIdDocumentoNuevo, _
                                                                 oAuditValues)
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            ' Each command is disposed before the next one is built, so only the last command is
            ' left for the Finally block.
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdInsertDocumentosElementosSingularesDeDocumentoEnOtro(iIdExpedienteOriginal, iIdDocumentoOriginal, iIdExpedienteNuevo, iIdDocumentoNuevo, _
                                                                 oAuditValues)
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdInsertDocumentosReformasParcialesDeDocumentoEnOtro(iIdExpedienteOriginal, iIdDocumentoOriginal, iIdExpedienteNuevo, iIdDocumentoNuevo, _
                                                                 oAuditValues)
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdInsertDocumentosReformasParcialesInstalacionesDeDocumentoEnOtro(iIdExpedienteOriginal, iIdDocumentoOriginal, iIdExpedienteNuevo, iIdDocumentoNuevo, _
                                                                 oAuditValues)
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' This method has no separate catch for BusinessException, so that exception is also
            ' logged here and converted to LogSavedException.
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Asks DBCentral to load the partial documentation types for language iIdIdioma into dSet
    ''' under the table name Tipos_Documentacion_Parcial. Callers read the rows from the dSet they
    ''' passed ByRef.
    ''' </summary>
    Public Function GetTiposDocumentacionParcial(ByRef dSet As DataSet, ByVal iIdIdioma As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectTiposDocumentacionParcial(iIdIdioma)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Tipos_Documentacion_Parcial")
        Catch ex As BusinessException
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The command is disposed whether or not the load succeeded.
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function

End Class
