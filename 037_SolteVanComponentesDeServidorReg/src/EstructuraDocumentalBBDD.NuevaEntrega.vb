' Builds the documentary structure of a new delivery by copying the previous delivery's structure
' tree inside one transaction supplied by the caller, and adds some supporting reads and updates.
' CopiarEstructurasHijas walks the source tree depth-first and inserts each surviving node under
' its new parent. For file nodes it copies archive rows, records trace data and rewrites stored
' paths through ActualizarRutaEstructura, which raises one of the two events so that a subscriber
' can copy the physical file. Every write issued here runs on "DBCentral" with the shared
' transaction attached, so the caller decides whether it commits. Each method logs an unexpected
' exception once and rethrows it as LogSavedException, and passes an already-logged one through
' unchanged.
Imports SolteVan.Seguridad
Imports Generic.Collections
Imports Generic
Imports Generic.Log
Imports Generic.Databases
Imports Generic.ServiceComponents

Partial Friend Class EstructuraDocumentalBBDD

#Region "Eventos"

    ''' <summary>
    ''' ActualizarRutaEstructura raises this after it rewrites a stored path, passing the old path
    ''' and then the new one. The class copies no file itself, so with no subscriber only the
    ''' database path changes.
    ''' </summary>
    Public Event CopiarArchivo As CopiarArchivoEventHandler
    ''' <summary>
    ''' Raised in place of CopiarArchivo when ActualizarRutaEstructura receives
    ''' bDirectorioTemporalCeWeb = True, with the same pair of old and new paths.
    ''' </summary>
    Public Event CopiarArchivoDirectorioTemporalWebCE As CopiarArchivoDirectorioTemporalWebCEEventHandler

#End Region

#Region "Enumerados"


#End Region

#Region "Propiedades"


#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Writes trace columns (order, original structure, importation flag, phase, end date) on one
    ''' structure row. CopiarEstructurasHijas always passes 0 for
    ''' iIdEstructuraOriginalEnNuevaEntrega, and passes an empty sAuditUpdate when the table has no
    ''' audit columns.
    ''' </summary>
    Public Sub ActualizarInformacionTrazaEstructura(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEstructura As Integer, ByVal iOrden As Integer, ByVal iIdEstructuraOriginal As Integer, ByVal iIdEstructuraOriginalEnNuevaEntrega As Integer, ByVal iImportadaVersionAnterior As Integer, ByVal iIdFase As Number, ByVal dtFechaFinal As Date, ByVal sAuditUpdate As String)
        Dim dbCmdActualizar As System.Data.IDbCommand
        Try
            dbCmdActualizar = ConsultasEstructuras.dbCmdUpdateInformacionTrazaEstructura(iIdEstructura, iOrden, iIdEstructuraOriginal, iIdEstructuraOriginalEnNuevaEntrega, iImportadaVersionAnterior, iIdFase, dtFechaFinal, sAuditUpdate)
            ' Attaching the caller's transaction makes this update commit or roll back together
            ' with the structure inserts that come before it.
            dbCmdActualizar.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmdActualizar)
        Catch exLogged As LogSavedException
            ' An exception that has already been logged is rethrown as it is, so nested calls in
            ' this class never log the same failure twice.
            Throw exLogged
        Catch ex As Exception
            ' Any other exception is logged here and replaced by a bare LogSavedException, so
            ' callers receive only the marker and never the original exception.
            Server.LogServer.SaveErrorInLogFile(ex) 'MODIFICADO 08-09-2010
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the workflow object to its document and delegates to the CrearEntrega overload,
    ''' with audit values {"Workflow"} as the origin of the change.
    ''' </summary>
    Public Sub CrearEntrega(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdObjetoWorkflow As Integer)
        Dim Documento As New Documento
        Try
            Dim dbCmdObtenerDocumento As System.Data.IDbCommand
            dbCmdObtenerDocumento = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            dbCmdObtenerDocumento.Transaction = dbTrans
            Dim dsDocumento As DataSet = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdObtenerDocumento, dsDocumento, "Documento")
            ' Only the first returned row is used. If the workflow object has no document, Rows(0)
            ' throws, and that surfaces to the caller as LogSavedException.
            Dim iIdExpediente As Integer = dsDocumento.Tables("Documento").Rows(0)("id_expediente")
            Dim iIdDocumento As Integer = dsDocumento.Tables("Documento").Rows(0)("id_documento")

            CrearEntrega(dbTrans, iIdExpediente, iIdDocumento, New Object() {"Workflow"})
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex) 'MODIFICADO 08-09-2010
            Throw New LogSavedException
        Finally
            Documento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs without a transaction, so it reads only committed data and cannot see rows written in a
    ''' transaction that is still open. The result holds a single table named "Archivos".
    ''' </summary>
    Public Function DameInfoEstructuraArchivo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructura As Integer) As DataSet
        Try
            Dim dsEstructuraArchivo As DataSet = New DataSet
            Dim dbcmdarchivos As System.Data.IDbCommand = ConsultasEstructuras.dbCmdSelectWebCeArchivosDeEstructuras(iIdExpediente, iIdDocumento, iIdEstructura)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdarchivos, dsEstructuraArchivo, "Archivos")
            Return dsEstructuraArchivo
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex) 'MODIFICADO 08-09-2010
            Throw New LogSavedException
        End Try
    End Function

    Public Function DameEstructuraDocumentalArchivosEliminadosEnEntrega(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdEstructuraUltimaEntrega As Integer) As DataSet
        Dim dsArchivosEliminados As DataSet, drArchivoEliminado As DataRow
        Try
            ' Passes the same transaction through, so files removed earlier in this transaction
            ' are visible to the query.
            dsArchivosEliminados = DameEstructuraDocumentalArchivosEliminados(dbtrans, iIdEstructuraUltimaEntrega)
            Return dsArchivosEliminados
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Copies the children of iIdEstructuraOrigen under iIdEstructuraDestino, then recurses with
    ''' each new child as the destination and its source as the origin, giving a depth-first copy of
    ''' the whole subtree. The two delivery ids stay fixed through the recursion and are used only
    ''' for retention links.
    ''' </summary>
    Private Sub CopiarEstructurasHijas(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEstructuraEntregaDestino As Integer, ByVal iIdEstructuraEntregaOrigen As Integer, ByVal iIdEstructuraDestino As Integer, ByVal iIdEstructuraOrigen As Integer, ByVal sNombreEntregaAnterior As String, ByVal oAuditValues As Object(), Optional ByVal bHayTrabajoProfesional As Boolean = False)
        Dim dsEstructura As DataSet
        Dim dbCmdSelectEstructura As System.Data.IDbCommand
        Dim drEstructura As DataRow
        Dim i, iIdEstructuraEnNuevaEntrega, iImportadaVersionProcedencia, iIdEstructuraOriginal As Integer 'MODIFICADO@22-04-2009
        Dim sRutaEntregaAnterior As String
        Try
            Dim sAuditColumns As String
            Dim sAuditValues As String

            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns("Workflow")
            End If

            ' sAuditUpdate stays empty when audit columns are absent. It is passed to the trace
            ' update only.
            Dim sAuditUpdate As String = ""
            If Audit.IsAuditColumnsPresent Then
                sAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            dsEstructura = New DataSet
            'Copiamos las 'estructuras hijas' de la estructura padre 
            dbCmdSelectEstructura = ConsultasEstructuras.dbCmdSelectEstructurasHijas(iIdEstructuraOrigen, False)
            dbCmdSelectEstructura.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEstructura, dsEstructura, "Estructuras")

            ' This nullable Int32 column maps each source row to the id it received in the new
            ' delivery. Only the trace branch fills it.
            dsEstructura.Tables("Estructuras").Columns.Add("Id_Estructura_En_Nueva_Entrega", System.Type.GetType("System.Int32"))

            For i = 0 To dsEstructura.Tables("Estructuras").Rows.Count - 1
                drEstructura = dsEstructura.Tables("Estructuras").Rows(i)
                iIdEstructuraOriginal = dsEstructura.Tables("Estructuras").Rows(i)("id_estructura")

                ' The "ActivarTraza" setting is read again for every row, and it selects the copy
                ' rule. A value of 0 keeps the legacy rule; any other numeric value uses the trace
                ' rule.
                If CDbl(System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 0 Then
                    ' Legacy rule: only rows with no fecha_final are copied. A closed structure is
                    ' skipped together with its whole subtree, because the recursion below never
                    ' reaches it.
                    If drEstructura("fecha_final") Is System.DBNull.Value Then 'MODIFICADO-18-12-2009

                        ' DBNull documentation and group ids become Nothing strings, and the
                        ' destination parent id is passed as a string. This legacy call also
                        ' passes the source id_estructura as an extra argument.
                        iIdEstructuraEnNuevaEntrega = InsertarUnaEstructura(dbTrans, dsEstructura.Tables("Estructuras").Rows(i)("id_expediente"), dsEstructura.Tables("Estructuras").Rows(i)("id_documento"), CStr(iIdEstructuraDestino), CStr(IIf(dsEstructura.Tables("Estructuras").Rows(i)("id_documentacion") Is System.DBNull.Value, Nothing, dsEstructura.Tables("Estructuras").Rows(i)("id_documentacion"))), CStr(IIf(dsEstructura.Tables("Estructuras").Rows(i)("id_grupo_documental") Is System.DBNull.Value, Nothing, dsEstructura.Tables("Estructuras").Rows(i)("id_grupo_documental"))), dsEstructura.Tables("Estructuras").Rows(i)("id_tipo_estructura"), dsEstructura.Tables("Estructuras").Rows(i)("titulo"), 0, dsEstructura.Tables("Estructuras").Rows(i)("id_estructura"), oAuditValues)
                        If dsEstructura.Tables("Estructuras").Rows(i)("id_tipo_estructura") = TiposEstructuras.Fichero Then
                            'Copiamos los archivos de ficheros en la nueva entrega y modificamos la ruta del archivo en la BBDD por la nueva entrega 
                            CopiarArchivosDeEstructura(dbTrans, iIdEstructuraEnNuevaEntrega, iIdEstructuraOriginal, oAuditValues)
                            ' This runs after the archive copy because ActualizarRutaEstructura
                            ' reads the first archive row of the new structure, and Rows(0) throws
                            ' if that row does not yet exist.
                            ActualizarRutaEstructura(dbTrans, iIdEstructuraEnNuevaEntrega, sNombreEntregaAnterior, "ENTREGA")
                        End If

                        ' bHayTrabajoProfesional is not passed here, so deeper levels of the
                        ' legacy branch take its default value False.
                        CopiarEstructurasHijas(dbTrans, iIdEstructuraEntregaDestino, iIdEstructuraEntregaOrigen, iIdEstructuraEnNuevaEntrega, iIdEstructuraOriginal, sNombreEntregaAnterior, oAuditValues)
                    End If
                Else '19-04-2017 Implementación traza en fases
                    ' Trace rule: a row is copied when it is still open, or when
                    ' importada_version_procedencia = 1 even if it is closed. For example, a child
                    ' with a fecha_final and importada_version_procedencia = 1 is copied here but
                    ' would be skipped by the legacy rule. AndAlso keeps the comparison from
                    ' running on DBNull.
                    If (drEstructura("fecha_final") Is System.DBNull.Value Or (Not drEstructura("importada_version_procedencia") Is System.DBNull.Value AndAlso drEstructura("importada_version_procedencia") = 1)) Then

                        ' Unlike the legacy call, no source id is passed. For file nodes the
                        ' origin is recorded instead from the row's Id_Estructura_Original column
                        ' through ActualizarInformacionTrazaEstructura.
                        iIdEstructuraEnNuevaEntrega = InsertarUnaEstructura(dbTrans, dsEstructura.Tables("Estructuras").Rows(i)("id_expediente"), dsEstructura.Tables("Estructuras").Rows(i)("id_documento"), CStr(iIdEstructuraDestino), CStr(IIf(dsEstructura.Tables("Estructuras").Rows(i)("id_documentacion") Is System.DBNull.Value, Nothing, dsEstructura.Tables("Estructuras").Rows(i)("id_documentacion"))), CStr(IIf(dsEstructura.Tables("Estructuras").Rows(i)("id_grupo_documental") Is System.DBNull.Value, Nothing, dsEstructura.Tables("Estructuras").Rows(i)("id_grupo_documental"))), dsEstructura.Tables("Estructuras").Rows(i)("id_tipo_estructura"), dsEstructura.Tables("Estructuras").Rows(i)("titulo"), 0, oAuditValues)
                        dsEstructura.Tables("Estructuras").Rows(i)("Id_Estructura_En_Nueva_Entrega") = iIdEstructuraEnNuevaEntrega
                        If drEstructura("id_tipo_estructura") = TiposEstructuras.Fichero Then
                            ' A null importation flag becomes 0. A null fecha_final becomes
                            ' Nothing, which CDate turns into the default Date, 01/01/0001 00:00.
                            ' Both IIf branches are evaluated, and that is harmless here because
                            ' each branch only reads the row.
                            ActualizarInformacionTrazaEstructura(dbTrans, iIdEstructuraEnNuevaEntrega, dsEstructura.Tables("Estructuras").Rows(i)("Orden"), dsEstructura.Tables("Estructuras").Rows(i)("Id_Estructura_Original"), 0, IIf(drEstructura("importada_version_procedencia") Is System.DBNull.Value, 0, drEstructura("importada_version_procedencia")), New Number(drEstructura("id_fase")), CDate(IIf(drEstructura("fecha_final") Is System.DBNull.Value, Nothing, drEstructura("fecha_final"))), sAuditUpdate)
                            ' A flag that is null or 0 marks a file that belongs to this delivery
                            ' line. Its archive rows are copied and the delivery name in its path
                            ' is replaced by "ENTREGA". Any other flag value goes to the
                            ' import-specific copy, and no path is rewritten here.
                            If dsEstructura.Tables("Estructuras").Rows(i)("importada_version_procedencia") Is System.DBNull.Value OrElse dsEstructura.Tables("Estructuras").Rows(i)("importada_version_procedencia") = 0 Then
                                'Copiamos los archivos de ficheros en la nueva entrega y modificamos la ruta del archivo en la BBDD por la nueva entrega 
                                CopiarArchivosDeEstructura(dbTrans, iIdEstructuraEnNuevaEntrega, iIdEstructuraOriginal, oAuditValues)
                                ActualizarRutaEstructura(dbTrans, iIdEstructuraEnNuevaEntrega, sNombreEntregaAnterior, "ENTREGA")
                            Else
                                CopiarArchivosDeEstructuraImportada(dbTrans, iIdEstructuraEnNuevaEntrega, iIdEstructuraOriginal, oAuditValues)
                            End If
                        End If
                        If bHayTrabajoProfesional Then 'MODIFICADO@22-04-2009 si la estructura anterior está en una entrega con trabajo profesional, se almacena el codigo de la estructura de la entrega anterior y el de la entrega acutal para poder tener recuperado el documento de retención cuando se anexo en su día la entrega que tenía trabajo profesional
                            ' Records the old and new structure ids together with the origin and
                            ' destination delivery ids, so that the retention document of the
                            ' earlier delivery can be found from the new one.
                            ActualizarTpEstructuraDocumentalHistoRentenciones(dbTrans, iIdEstructuraOriginal, iIdEstructuraEnNuevaEntrega, iIdEstructuraEntregaOrigen, iIdEstructuraEntregaDestino, oAuditValues)
                        End If
                        ' The recursive call passes bHayTrabajoProfesional on, so retention
                        ' links are written at every level of the structure tree.
                        CopiarEstructurasHijas(dbTrans, iIdEstructuraEntregaDestino, iIdEstructuraEntregaOrigen, iIdEstructuraEnNuevaEntrega, iIdEstructuraOriginal, sNombreEntregaAnterior, oAuditValues, bHayTrabajoProfesional)
                    End If
                End If
            Next

        Catch exLogged As LogSavedException
            ' A failure at any depth of the recursion reaches the top caller as the same
            ' LogSavedException, and only the innermost frame logs it.
            Throw exLogged
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex) 'MODIFICADO 08-09-2010
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Copies the action rows of the structures into the new delivery. Each action's
    ''' id_estructura_anterior is first translated into its counterpart in the new delivery, and
    ''' only then are the actions inserted.
    ''' </summary>
    Private Sub InsertarAccionesEstructurasDeNuevaEntrega(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdEstructuraNuevaEntrega As Integer, ByVal oAuditValues As Object())
        Dim dbcmd As System.Data.IDbCommand
        Dim drEstructuraNuevaEntrega As DataRow
        Dim dsAccionesNuevaEntrega As New DataSet
        Dim oEstructuraDocumental As New EstructuraDocumental
        Try
            dbcmd = Consultas.dbCmdSelectAccionesIdsEstructurasEnNuevaEntrega(iIdEstructuraNuevaEntrega)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsAccionesNuevaEntrega, "AccionesIdEstructurasNuevaEntrega")

            ' The column is added without a type, so it is a String column. Rows with no match
            ' keep DBNull, and that DBNull is what gets passed on to InsertarAccionesDeEstructura.
            dsAccionesNuevaEntrega.Tables("AccionesIdEstructurasNuevaEntrega").Columns.Add("id_estructura_anterior_en_nueva_entrega")

            dbcmd = Consultas.dbCmdSelectAccionesIdsEstructurasAnterioresEnNuevaEntrega(iIdEstructuraNuevaEntrega)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsAccionesNuevaEntrega, "AccionesIdEstructurasAnterioresNuevaEntrega")

            For Each drEstructuraNuevaEntrega In dsAccionesNuevaEntrega.Tables("AccionesIdEstructurasNuevaEntrega").Rows
                ' The first matching row wins. For example, an action with id_estructura_anterior
                ' 40 and a mapping row (40, 95) gets 95 as its previous structure in the new
                ' delivery.
                Dim DrsAnteriorUltimaFase As DataRow() = dsAccionesNuevaEntrega.Tables("AccionesIdEstructurasAnterioresNuevaEntrega").Select("id_estructura_anterior=" & drEstructuraNuevaEntrega("id_estructura_anterior"))
                If DrsAnteriorUltimaFase.GetLength(0) > 0 Then
                    drEstructuraNuevaEntrega("id_estructura_anterior_en_nueva_entrega") = DrsAnteriorUltimaFase(0)("id_estructura_en_nueva_entrega")
                End If
            Next

            ' All mappings are resolved in memory by the loop above before any insert runs, so
            ' each insert receives its final value.
            For Each drEstructuraNuevaEntrega In dsAccionesNuevaEntrega.Tables("AccionesIdEstructurasNuevaEntrega").Rows
                oEstructuraDocumental.InsertarAccionesDeEstructura(dbtrans, drEstructuraNuevaEntrega("id_tipo_accion"), drEstructuraNuevaEntrega("id_estructura_en_nueva_entrega"), drEstructuraNuevaEntrega("id_estructura_anterior_en_nueva_entrega"), oAuditValues)
            Next
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex) 'MODIFICADO 08-09-2010
            Throw New LogSavedException
        Finally
            oEstructuraDocumental = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' For every structure in the new delivery that the query returns with a phase, creates that
    ''' phase's temporary folder entry, one row per returned pair of phase and new structure id.
    ''' </summary>
    Private Sub InsertarFasesTemporalesEstructurasDeNuevaEntrega(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdEstructuraNuevaEntrega As Integer, ByVal oAuditValues As Object())
        Dim dbcmd As System.Data.IDbCommand
        Dim drEstructuraNuevaEntrega As DataRow
        Dim dsFasesTemporalesNuevaEntrega As New DataSet
        Dim oEstructuraDocumental As New EstructuraDocumental
        Try
            dbcmd = Consultas.dbCmdSelectFasesTemporalesIdsEstructurasEnNuevaEntrega(iIdEstructuraNuevaEntrega)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsFasesTemporalesNuevaEntrega, "FasesTemporalesIdEstructurasNuevaEntrega")

            For Each drEstructuraNuevaEntrega In dsFasesTemporalesNuevaEntrega.Tables("FasesTemporalesIdEstructurasNuevaEntrega").Rows
                oEstructuraDocumental.InsertarCarpetaFaseTemporalEstructuraDocumental(dbtrans, drEstructuraNuevaEntrega("id_fase"), drEstructuraNuevaEntrega("id_estructura_en_nueva_entrega"), oAuditValues)
            Next
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex) 'MODIFICADO 08-09-2010
            Throw New LogSavedException
        Finally
            oEstructuraDocumental = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs two updates with the same arguments: the first repoints the action's own structure to
    ''' its new-delivery id, and the second repoints its previous-structure reference. Both share
    ''' the transaction, so they commit or roll back together.
    ''' </summary>
    Private Sub ActualizarAccionesParaNuevaEntrega(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdEstructuraNuevaEntrega As Integer, ByVal iIdEstructura As Integer, ByVal iIdEstructuraEnNuevaEntrega As Integer, ByVal oAuditValues As Object())
        Dim dbcmd As System.Data.IDbCommand
        Try
            dbcmd = Consultas.dbCmdUpdateAccionesEstructuraDocumentalIdEstructuraEnNuevaEntrega(iIdEstructuraNuevaEntrega, iIdEstructura, iIdEstructuraEnNuevaEntrega, oAuditValues)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmd)

            dbcmd = Consultas.dbCmdUpdateAccionesEstructuraDocumentalIdEstructuraAnteriorEnNuevaEntrega(iIdEstructuraNuevaEntrega, iIdEstructura, iIdEstructuraEnNuevaEntrega, oAuditValues)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmd)
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex) 'MODIFICADO 08-09-2010
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Inserta las estructuras hijas en el entorno de trabajo sin fase temporal
    ''' </summary>
    ''' <param name="dbTrans">La transacción con el origen de datos.</param>
    ''' <param name="iIdFase">La fase que continuará en el entorno de trabajo.</param>
    ''' <param name="iIdEstructuraPadre">El código de la estructura padre.</param>
    ''' <param name="oAuditValues">Los valores de auditoría para esta operación.</param>
    Public Sub InsertarEnFaseTemporalEstructurasHijas(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdFase As Integer, ByVal iIdEstructuraPadre As Integer, ByVal oAuditValues As Object())
        ' Walks the subtree depth-first and gives every child without a phase a folder in iIdFase.
        ' No structure is copied, so each child keeps its own id. The recursion stops at a
        ' structure whose children all already have a phase.
        Try
            Dim dsEstructura As DataSet = New DataSet
            Dim dbCmdSelectEstructura As System.Data.IDbCommand
            Dim drEstructura As DataRow
            Dim i, iIdEstructuraOriginal As Integer

            dbCmdSelectEstructura = ConsultasEstructuras.dbCmdSelectEstructurasHijasSinFase(iIdEstructuraPadre, False)
            dbCmdSelectEstructura.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEstructura, dsEstructura, "Estructuras")

            For i = 0 To dsEstructura.Tables("Estructuras").Rows.Count - 1
                drEstructura = dsEstructura.Tables("Estructuras").Rows(i)
                iIdEstructuraOriginal = drEstructura("id_estructura")

                'Introducimos la 'estructura hija' de la estructura padre introducida en nuestra fase 
                InsertarCarpetaFaseTemporalEstructuraDocumental(dbTrans, iIdFase, iIdEstructuraOriginal, oAuditValues)

                'Repetimos el proceso para las hijas de esta estructura
                InsertarEnFaseTemporalEstructurasHijas(dbTrans, iIdFase, iIdEstructuraOriginal, oAuditValues)
            Next
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex) 'MODIFICADO 08-09-2010
            Throw New LogSavedException
        End Try
    End Sub

    ' Modificado @ 12-04-29
    Public Sub ActualizarTpEstructuraDocumentalHistoRentenciones(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdEstructura As Integer, ByVal iIdEstructuraEnNuevaEntrega As Integer, ByVal iIdEstructuraEntrega As Integer, ByVal iIdEstructuraNuevaEntrega As Integer, ByVal oAuditValues As Object())
        Dim dbcmd As System.Data.IDbCommand
        Try
            dbcmd = Consultas.dbCmdInsertTpEstructuraDocumentalHistoRetencion(iIdEstructura, iIdEstructuraEnNuevaEntrega, iIdEstructuraEntrega, iIdEstructuraNuevaEntrega, oAuditValues)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmd)
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex) 'MODIFICADO 08-09-2010
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the path of the first archive row of iIdEstructura by substitution, and then raises
    ''' one of the copy events. Archive rows after the first are left unchanged.
    ''' </summary>
    Public Sub ActualizarRutaEstructura(ByVal dbTrans As System.Data.IDbTransaction, ByVal iIdEstructura As Integer, ByVal sParteAReemplazar As String, ByVal sParteQueReemplaza As String, Optional ByVal bDirectorioTemporalCeWeb As Boolean = False)
        Try
            Dim dbcmd As System.Data.IDbCommand
            Dim dbcmdUpdate As System.Data.IDbCommand
            Dim dsArchivos As DataSet
            dbcmd = ConsultasEstructuras.dbCmdSelectDatosArchivo(iIdEstructura)
            dbcmd.Transaction = dbTrans
            dsArchivos = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsArchivos, "Archivo")
            Dim iIdArchivo As Integer
            Dim sRutaAnterior, sRutaNueva As String
            ' If the structure has no archive row, Rows(0) throws, and the failure surfaces as
            ' LogSavedException.
            iIdArchivo = dsArchivos.Tables("Archivo").Rows(0)("id_archivo")
            sRutaAnterior = dsArchivos.Tables("Archivo").Rows(0)("ruta")
            ' String.Replace is case-sensitive and replaces every occurrence. For example,
            ' "X\E01\a.pdf" with "E01" → "ENTREGA" becomes "X\ENTREGA\a.pdf". An empty or Nothing
            ' search text makes Replace throw.
            sRutaNueva = sRutaAnterior.Replace(sParteAReemplazar, sParteQueReemplaza)
            dbcmdUpdate = ConsultasEstructuras.dbCmdUpdateRutaArchivo(iIdArchivo, sRutaNueva)
            dbcmdUpdate.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdate)


            ' The event is raised only after the database update succeeds. A handler that throws
            ' is caught below, and the caller receives LogSavedException while its transaction is
            ' still open.
            If bDirectorioTemporalCeWeb = False Then
                RaiseEvent CopiarArchivo(sRutaAnterior, sRutaNueva)
            Else
                RaiseEvent CopiarArchivoDirectorioTemporalWebCE(sRutaAnterior, sRutaNueva)
            End If

            'MODIFICADO-18-12-2009- Una vez que se han creado las carpetas en la entrega siguiente habrá que actualizar la ruta en BBDD y
            'copiar los archivos de estructura antiguo a nuevo directorio.

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex) 'MODIFICADO 08-09-2010
            Throw New LogSavedException
        End Try
    End Sub

    Public Function DameCodigoExpediente(ByVal iIdExpediente As Integer) As String
        Try
            Dim dbcmd As System.Data.IDbCommand

            dbcmd = Consultas.dbCmdSelectCodigoExpediente(iIdExpediente)
            ' Runs outside any transaction. The scalar comes back as an Object and is converted to
            ' the declared String on return.
            Return Database.Item("DBCentral").GetScalarFromQuery(dbcmd)

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex) 'MODIFICADO 08-09-2010
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "Métodos Privados"
#End Region


End Class
