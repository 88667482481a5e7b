' Reads and writes document data in the "DBCentral" database: modification types, agent functions,
' traceability, deletions scoped by branch or version, checks for later documents and consolidated
' files, and physical-documentation records with their uploaded files. Most methods build a
' command from Consultas or ConsultasEstructuras, sometimes attach a caller's transaction, and run
' it through Database("DBCentral"). Every method has the same error handling: a LogSavedException
' passes through untouched, and any other exception is written to the log and replaced by a new
' LogSavedException, so callers always receive an error that has already been logged. Deleting a
' physical file first moves it on disk and then records its new path.
#Region "Imports"

Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.ConstantesRegistroDocumental
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports System.Linq
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Web.UI
Imports System.Web
Imports Generic.WorkFlow

Imports System.Configuration
Imports ZipForge
Imports Generic.Reports

Imports System.Web.UI.WebControls

Imports SolteVan.ComponentesDeServidor.Arquitectos

Imports iTextSharp.text
Imports iTextSharp.text.html
Imports iTextSharp.text.pdf


#End Region


Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

    ''' <summary>
    ''' Runs inside the caller's transaction, so it can see rows that transaction has written but
    ''' not yet committed. The result is the table filled under the name "TiposModificaciones" in a
    ''' fresh DataSet.
    ''' </summary>
    Public Function GetDocumentoTiposModificaciones(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
        Try
            Dim dbCm As IDbCommand
            Dim ds As New DataSet

            dbCm = Consultas.dbCmdSelectDocumentoTiposModificaciones(iIdExpediente, iIdDocumento)
            dbCm.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(dbCm, ds, "TiposModificaciones")
            Return ds.Tables("TiposModificaciones")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Deletes the branch-scoped rows of the table named by sNombreTabla for one expedient,
    ''' document and branch. The transaction is passed ByRef but is only read, and the log entry
    ''' records the ids and table name so a failure can be traced to its table.
    ''' </summary>
    Private Sub EjecutaDeleteTpRama(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdRama As Integer, ByVal sNombreTabla As String, ByRef dbTrans As IDbTransaction)
        Try
            Dim dbCmd As IDbCommand
            dbCmd = Consultas.dbCmdDeleteGenericoRama(iIdExpediente, iIdDocumento, iIdRama, sNombreTabla)
            dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdExpediente, iIdDocumento, sNombreTabla)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Version-scoped counterpart of EjecutaDeleteTpRama: the table name and version id go to the
    ''' command builder, and both are written to the log on failure.
    ''' </summary>
    Private Sub EjecutaDeleteTpVersion(ByVal iIdVersion As Integer, ByVal sNombreTabla As String, ByRef dbTrans As IDbTransaction)
        Try
            Dim dbCmd As IDbCommand
            dbCmd = Consultas.dbCmdDeleteGenericoVersion(iIdVersion, sNombreTabla)
            dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdVersion, sNombreTabla)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Detaches a version from AccionesEstructuraDocumental inside the caller's transaction,
    ''' passing sAuditUpdate to the command. The log entry uses the fixed table name because no name
    ''' is passed in.
    ''' </summary>
    Private Sub EliminaVersionDeAccionesEstructuraDocumental(ByRef dbTrans As IDbTransaction, ByVal iIdVersion As Integer, ByVal sAuditUpdate As String)
        Try
            Dim dbCmd As IDbCommand
            dbCmd = Consultas.dbCmdEliminaVersionDeAccionesEstructuraDocumental(iIdVersion, sAuditUpdate)
            dbCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(dbCmd)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdVersion, "AccionesEstructuraDocumental")
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' True when dTableDocumentosPosteriores returns at least one row for the document, whatever
    ''' its branch; compare bComprobarHayDocumentosPosterioresEnRama, which narrows this to the
    ''' document's own branch type.
    ''' </summary>
    Private Function bComprobarHayDocumentosPosteriores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim ds As New DataSet()
        Dim bHayPosterior As Boolean
        Try
            ds = New DataSet
            ' The table is copied because a DataTable can belong to only one DataSet, and adding
            ' one that already has an owner throws. The row count is then read by the name
            ' "DocumentosPosteriores", so the returned table must carry that name.
            ds.Tables.Add(dTableDocumentosPosteriores(iIdExpediente, iIdDocumento).Copy())
            If ds.Tables("DocumentosPosteriores").Rows.Count > 0 Then bHayPosterior = True

            Return bHayPosterior
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Runs without a transaction, so it only sees committed rows. It returns True only when some
    ''' later document shares the document's branch type.
    ''' </summary>
    Private Function bComprobarHayDocumentosPosterioresEnRama(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim dbCmd As IDbCommand
        Dim ds As New DataSet()
        Dim bHayPosterior As Boolean
        Try
            dbCmd = Consultas.dbCmdSelectDocumentosPosteriores(iIdExpediente, iIdDocumento)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "DocumentosPosteriores")

            ' Nothing is passed as the transaction, so the branch type is read outside any open
            ' transaction.
            Dim tpRamaDoc As TiposRamas = DameIdTipoRamaDeDocumento(Nothing, iIdExpediente, iIdDocumento)
            ' The enum is converted to Boolean, so a branch type whose value is zero skips the
            ' whole check and the method returns False.
            If tpRamaDoc Then
                If ds.Tables("DocumentosPosteriores").Rows.Count > 0 Then
                    For Each DrDocumentoPosterior As DataRow In ds.Tables("DocumentosPosteriores").Rows
                        ' Later documents with no branch type are ignored. Example: the document's
                        ' type is 2 and the later rows hold 2, null and 3, so only the first row
                        ' matches and the result is True. The loop never exits early; once the
                        ' flag is set it stays True.
                        If DrDocumentoPosterior("id_tipo_rama") Is DBNull.Value Then
                        ElseIf tpRamaDoc = DrDocumentoPosterior("id_tipo_rama") Then 'hay algun posterior en la misma rama
                            bHayPosterior = True

                        End If
                    Next
                End If
            End If
            Return bHayPosterior
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Checks whether any file used by this document's structures also appears in a structure that
    ''' counts as consolidated. It reads this document's files first, then looks up every structure
    ''' that uses each file.
    ''' </summary>
    Private Function bComprobarHayArchivosConsolidadosEnDocumentosPosteriores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim dbCmd As IDbCommand
        Dim ds As New DataSet()
        Dim bHayArchivoConsolidado As Boolean
        Try
            dbCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuras(iIdExpediente, iIdDocumento)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "DocumentosArchivos") 'recogemos los que hay en este docu

            For Each drDocumentoActualArchivo As DataRow In ds.Tables("DocumentosArchivos").Rows
                dbCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuras(drDocumentoActualArchivo("Id_archivo"))
                Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "ArchivoDeEstructura")
                For Each drArchivoEstructura As DataRow In ds.Tables("ArchivoDeEstructura").Rows
                    'si se llama asi(usa el mismo codigo de ficha) cuenta como consolidado
                    If drArchivoEstructura("importada_version_procedencia") IsNot DBNull.Value Then
                        ' A structure row counts when it was imported (flag 1) into a different
                        ' expedient, or when it belongs to this expedient under a higher document
                        ' id. Example: for document 5, a row in the same expedient with document 7
                        ' counts, while a row in another expedient with flag 0 does not. A row
                        ' whose import flag is null is skipped entirely, even if it is a later
                        ' document of the same expedient.
                        If (drArchivoEstructura("importada_version_procedencia") = 1 And drArchivoEstructura("id_expediente") <> iIdExpediente) OrElse _
                        (drArchivoEstructura("id_expediente") = iIdExpediente AndAlso drArchivoEstructura("id_documento") > iIdDocumento) Then bHayArchivoConsolidado = True
                    End If
                Next
            Next
            Return bHayArchivoConsolidado
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns four tables: FuncionesColegiado and FuncionesProfesional for the entity in this
    ''' document, Encargantes with every commissioning party of the expedient, and
    ''' FuncionesPromotor, which is built in memory.
    ''' </summary>
    Public Function GetFuncionesAgenteDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidad As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim ds As New DataSet()
        Try
            ds = New DataSet
            dbCmd = Consultas.dbCmdSelectFuncionesColegiadoDocumento(iIdExpediente, iIdDocumento, iIdEntidad)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "FuncionesColegiado")

            dbCmd = Consultas.dbCmdSelectFuncionesProfesionalesEnDocumento(iIdExpediente, iIdDocumento, iIdEntidad)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "FuncionesProfesional")

            dbCmd = Consultas.dbCmdSelectEncargantesDeExpediente(iIdExpediente)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Encargantes")

            ' FuncionesPromotor has the single Id_Funcion column and holds one Promotor row only
            ' when the entity is among the expedient's commissioning parties; otherwise it is
            ' empty. The table is added either way, so callers can always find it by name.
            Dim dtFuncionesPromotor As New DataTable("FuncionesPromotor")
            dtFuncionesPromotor.Columns.Add("Id_Funcion", System.Type.GetType("System.Int32"))

            ' The entity id is concatenated into the Select filter. Being an Integer, it always
            ' forms a valid expression.
            If ds.Tables("Encargantes").Select("Id_Entidad = " & iIdEntidad).Length > 0 Then
                Dim drFuncionesPromotor As DataRow = dtFuncionesPromotor.NewRow
                drFuncionesPromotor("Id_Funcion") = NuevasFuncionesDeColegiado.Promotor
                dtFuncionesPromotor.Rows.Add(drFuncionesPromotor)
            End If
            ds.Tables.Add(dtFuncionesPromotor)

            Return ds
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The returned reference is captured before Finally runs, so clearing the local
            ' variable here does not affect the DataSet the caller receives.
            If ds IsNot Nothing Then ds = Nothing
        End Try
    End Function
    ''' <summary>
    ''' True when the expedient has at least one professional-work row, read inside the caller's
    ''' transaction so uncommitted inserts count.
    ''' </summary>
    Public Function bExpedienteTieneTrazabilidad(ByVal iIdExpediente As Integer, ByVal dbtrans As Data.IDbTransaction) As Boolean
        Dim dbCmd As IDbCommand
        Dim ds As New DataSet()
        Dim bt As Boolean
        Try
            ds = New DataSet
            dbCmd = Consultas.dbCmdSelectTrabajoProfesionalExpediente(iIdExpediente)
            dbCmd.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "TrabajoProfesional")
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables("TrabajoProfesional").Rows.Count > 0 Then
                bt = True
            Else
                bt = False
            End If
            Return bt
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not ds Is Nothing Then ds = Nothing
        End Try
    End Function

#Region "Documentación tramitada en soporte físico"

    ''' <summary>
    ''' The documentation data is filtered by expedient, document and language but not by
    ''' iIdDocumentacion. Only the file list is narrowed to that documentation type.
    ''' </summary>
    Public Function GetDocumentacionTramitadaFisica(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocumentacion As Integer, ByVal iIdioma As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim ds As New DataSet()
        Try
            'Primero sacamos los datos de la documentación
            dbCmd = Consultas.dbCmdSelectDatosDocumentacionFisica(iIdExpediente, iIdDocumento, iIdioma)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Documentacion")

            'Sacamos los archivos subidos
            dbCmd = Consultas.dbCmdSelectArchivosDocumentacionFisica(iIdExpediente, iIdDocumento, iIdDocumentacion)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Archivos")

            Return ds
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Opens a physical-documentation entry whose key comes from sequence 90. The user goes into a
    ''' one-element object array, the audit form that every write command in this region uses.
    ''' </summary>
    Public Sub InsertDocumentacionTramitadaFisica(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdGrupoDocumental As Integer, ByVal iIdDocumentacion As Integer, ByVal iIdDelegacion As Integer, ByVal dtFechaEntrada As DateTime, ByVal sObservaciones As String, ByVal sUsuario As String)
        Try
            Dim dbCmd As IDbCommand

            Dim id As Integer = Database("DBCentral").Sequences.GetNextSequence(90)

            'Creamos una Documentación física vacia para ese documento por si no ha subido los archivos a la base de datos
            dbCmd = Consultas.dbCmdInsertDatosDocumentacionFisica(id, iIdExpediente, iIdDocumento, iIdGrupoDocumental, iIdDocumentacion, iIdDelegacion, dtFechaEntrada, sObservaciones, New Object() {sUsuario})
            Database("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Issues an update that sets an end date rather than a delete, so the entry's row stays in the
    ''' table.
    ''' </summary>
    Public Sub DeleteDocumentacionTramitadaFisica(ByVal iIdDocumentacionFisica As Integer, ByVal sUsuario As String)
        Try
            Dim dbCmd As IDbCommand

            dbCmd = Consultas.dbCmdUpdateDatosDocumentacionFisicaFechaFinal(iIdDocumentacionFisica, New Object() {sUsuario})
            Database("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites a physical documentation entry (its documentation type, office, entry date and remarks). When the
    ''' type changes, the entry's open files of the former type (iIdDocumentacionAnterior) pass to the new one.
    ''' </summary>
    Public Sub UpdateDocumentacionTramitadaFisica(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocumentacionFisica As Integer, ByVal iIdDocumentacion As Integer, ByVal iIdDocumentacionAnterior As Integer, ByVal iIdDelegacion As Integer, ByVal dtFechaEntrada As DateTime, ByVal sObservaciones As String, ByVal sUsuario As String)
        ' The record update and any file moves that follow are separate statements with no shared
        ' transaction, so a failure partway leaves the earlier ones applied.
        Dim ds As New DataSet()
        Try
            Dim dbCmd As IDbCommand

            dbCmd = Consultas.dbCmdUpdateDatosDocumentacionFisica(iIdDocumentacionFisica, iIdDocumentacion, iIdDelegacion, dtFechaEntrada, sObservaciones, New Object() {sUsuario})
            Database("DBCentral").ExecuteQuery(dbCmd)

            ' Files are moved only when the documentation type actually changed. Otherwise no file
            ' rows are touched.
            If iIdDocumentacion <> iIdDocumentacionAnterior Then
                dbCmd = Consultas.dbCmdSelectArchivosDocumentacionFisica(iIdExpediente, iIdDocumento, iIdDocumentacionAnterior)
                Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Archivos")
                ' Each file is rewritten with its own stored entry date and path, so only its
                ' documentation id changes.
                For Each dRow As DataRow In ds.Tables("Archivos").Rows
                    dbCmd = Consultas.dbCmdUpdateArchivoDocumentacionFisica(CInt(dRow("Id_Archivo")), iIdDocumentacion, CDate(dRow("Fecha_Entrada")), CStr(dRow("Ruta")), New Object() {sUsuario})
                    Database("DBCentral").ExecuteQuery(dbCmd)
                Next
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Function GetArchivosDocumentacionTramitadaFisica(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocumentacion As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim ds As New DataSet()
        Try
            'Sacamos los archivos subidos
            dbCmd = Consultas.dbCmdSelectArchivosDocumentacionFisica(iIdExpediente, iIdDocumento, iIdDocumentacion)
            Database("DBCentral").GetDataSetFromQuery(dbCmd, ds, "Archivos")

            Return ds
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' The file key comes from the sequence named "Archivos", fetched before the insert so it can
    ''' be passed to the command.
    ''' </summary>
    Public Sub InsertArchivoDocumentacionTramitadaFisica(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocumentacion As Integer, ByVal dtFechaEntrada As DateTime, ByVal sRuta As String, ByVal sUsuario As String)
        Try
            Dim dbCmd As IDbCommand

            Dim id As Integer = Database("DBCentral").Sequences.GetNextSequence("Archivos")

            'Creamos el archivo asociado a la documentación
            dbCmd = Consultas.dbCmdInsertArchivoDocumentacionFisica(id, iIdExpediente, iIdDocumento, iIdDocumentacion, sRuta, dtFechaEntrada, New Object() {sUsuario})
            Database("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Overwrites the file's documentation type, entry date and path in one update. Callers that
    ''' only change the type, as UpdateDocumentacionTramitadaFisica does, must pass the existing
    ''' date and path back.
    ''' </summary>
    Public Sub UpdateArchivoDocumentacionTramitadaFisica(ByVal iIdArchivo As Integer, ByVal iIdDocumentacion As Integer, ByVal dtFechaEntrada As DateTime, ByVal sRuta As String, ByVal sUsuario As String)
        Try
            Dim dbCmd As IDbCommand

            dbCmd = Consultas.dbCmdUpdateArchivoDocumentacionFisica(iIdArchivo, iIdDocumentacion, dtFechaEntrada, sRuta, New Object() {sUsuario})
            Database("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Deletion is soft. The physical file moves into the subfolder named by the
    ''' DocumentacionEliminados setting under sRutaDocumentacion, under a name built from
    ''' "Eliminado_", the user, a timestamp and the original name. The row then gets that new path
    ''' and an end date.
    ''' </summary>
    Public Sub DeleteArchivoDocumentacionTramitadaFisica(ByVal iIdArchivo As Integer, ByVal sRutaDocumentacion As String, ByVal sRutaArchivoAntiguo As String, ByVal sUsuario As String)
        Dim NombreArchivoNuevo As String
        Try
            Dim dbCmd As IDbCommand

            'La ruta del archivo (sRutaArchivoAntiguo) llega como ruta de consulta terminada en el nombre del archivo y sRutaDocumentacion es el directorio físico de la documentación
            'Como va a estar en el mismo directorio nos quedamos con el nombre del archivo y con el replace indicamos que se llame distinto
            Dim sDirectorioArchivosEliminados As String = System.Configuration.ConfigurationSettings.AppSettings.Get("DocumentacionEliminados")
            Dim sRutaAntiguaAReplace As String
            Dim sRutaAModificar As String
            Dim sRutaAntiguaReal As String
            Dim sRutaModificadaReal As String 'Para pasarlo al directorio de identificación de tipo de documentación
            Dim sDirModificadoRutaCompleta As String = Path.Combine(sRutaDocumentacion, sDirectorioArchivosEliminados)
            ' Only the file name is taken from the query path, because the physical file sits
            ' directly in sRutaDocumentacion.
            Dim sRutaAntiguaConsultaPath As String = IOUtils.GetFileNameFromPath(sRutaArchivoAntiguo)
            sRutaAntiguaReal = Path.Combine(sRutaDocumentacion, sRutaAntiguaConsultaPath)

            ' The timestamp is the current time as text in the server culture, with slashes,
            ' spaces and colons removed. This leaves characters that are valid in a file name and
            ' makes repeated deletions by the same user produce different names.
            Dim sFechaEliminacion As String = Now.ToString.Replace("/", "").Replace(" ", "").Replace(":", "")
            NombreArchivoNuevo = "Eliminado_" & sUsuario & "_" & sFechaEliminacion & "_" & sRutaAntiguaConsultaPath
            ' When the file is missing on disk, nothing is moved, but the row below is still
            ' rewritten to the new name.
            If File.Exists(sRutaAntiguaReal) Then
                If Not Directory.Exists(sDirModificadoRutaCompleta) Then Directory.CreateDirectory(sDirModificadoRutaCompleta)
                sRutaModificadaReal = Path.Combine(sDirModificadoRutaCompleta, NombreArchivoNuevo)

                'Y se mueve el archivo anterior
                File.Move(sRutaAntiguaReal, sRutaModificadaReal)
            End If

            'Guardamos la nueva ruta del archivo en la base de datos
            sRutaAntiguaAReplace = IOUtils.GetFileNameFromPath(sRutaArchivoAntiguo)
            ' The stored path keeps its query-path prefix and swaps the file name for the
            ' subfolder plus the new name. Example: with setting "Eliminados", user "u1" and
            ' ".../docs/plano.pdf", the path becomes
            ' ".../docs/Eliminados\Eliminado_u1_<stamp>_plano.pdf", joined with the system
            ' separator.
            sRutaAModificar = sRutaArchivoAntiguo.Replace(sRutaAntiguaAReplace, Path.Combine(sDirectorioArchivosEliminados, NombreArchivoNuevo))

            dbCmd = Consultas.dbCmdUpdateArchivoDocumentacionFisicaFechaFinal(iIdArchivo, sRutaAModificar, New Object() {sUsuario})
            Database("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region


End Class
