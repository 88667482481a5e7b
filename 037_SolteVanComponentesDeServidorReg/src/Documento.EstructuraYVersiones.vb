' Methods of the Documento class that manage a document's documentary structure and its versions
' in the central database. CFO-category files are copied from the documentary structure onto the
' document: the three-argument overload decides whether to copy and then hands off to the
' two-argument one. Versioning works on a branch of the document: consolidation finds the branch,
' inserts a version through InsertarVersion and fills it folder by folder, and the private removal
' method closes that branch and its latest effective version by setting final dates. Creating
' documents from the wizard builds a one-row modification table per requested document before
' saving it. Methods that receive a transaction bind every command to it, so the caller decides
' commit or rollback. Most methods write unexpected exceptions to the log file and rethrow them as
' LogSavedException, while exceptions already of that type pass through untouched.
#Region "Imports"

Imports System.Data.SqlClient
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor
Imports System.IO


#End Region

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Métodos Públicos"


#Region "EstructuraDocumental"

    ''' <summary>
    ''' Replaces the document's CFO-category files with files taken from the documentary structure.
    ''' It first deletes what the category holds, then runs six fixed lookups. Each lookup selects
    ''' rows of the "archivos" table whose id_documentacion_padre matches one of two ids, and each
    ''' pair of ids passes its own fixed value in the fifth argument of AsociarArchivoCategoria.
    ''' When a lookup matches, only the first row is read and attached. When it matches nothing,
    ''' that slot simply stays empty.
    ''' </summary>
    Public Sub CopiarArchivosDeCfoDeEstructuraDocumentalADocumentacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim oEstructura As New EstructuraDocumental
        Dim oDocumento As New Documento
        Try
            ' The returned DataSet must contain a table named "archivos" with
            ' id_documentacion_padre and ruta columns, since every lookup below reads them by
            ' name.
            Dim dsArquitectos As DataSet = oEstructura.DameEstructuraAVisar(iIdExpediente, iIdDocumento)

            'Eliminamos archivos que pudiesen existir
            EliminarArchivosCategoriaEnDocumento(Nothing, iIdExpediente, iIdDocumento, CInt(TiposCategoriasArchivos.CategoríaCFO), "", "sa")
            Dim rowsArchivos() As Object

            ' The filter is built by string concatenation, so this first lookup evaluates
            ' "id_documentacion_padre=19 or id_documentacion_padre=224". Select returns the
            ' matching DataRow objects in an array.
            rowsArchivos = dsArquitectos.Tables("archivos").Select("id_documentacion_padre=" & 19 & " or id_documentacion_padre=" & 224)
            ' On this one-dimensional array GetLength(0) is its length, so zero matches skips the
            ' slot without touching the store.
            If rowsArchivos.GetLength(0) > 0 Then
                ' The stored relative path is joined to the structure's base path to read the
                ' bytes. The file name given to the attachment is taken from the same relative
                ' path, so the attached file keeps its original name.
                Dim arBytesArchivo As Byte() = oEstructura.GetBytesFileAlmacenArchivos(Path.Combine(oEstructura.DameRutaBaseEstructuraDocumental(), rowsArchivos(0)("ruta")))
                oDocumento.AsociarArchivoCategoria(Nothing, iIdExpediente, iIdDocumento, CInt(TiposCategoriasArchivos.CategoríaCFO), 4, arBytesArchivo, IOUtils.GetFileNameFromPath(rowsArchivos(0)("ruta")), "sa", 0, 0)
            End If

            ' Same pattern as above; only the pair of parent ids and the value passed in the fifth
            ' argument change from block to block.
            rowsArchivos = dsArquitectos.Tables("archivos").Select("id_documentacion_padre=" & 27 & " or id_documentacion_padre=" & 225)
            If rowsArchivos.GetLength(0) > 0 Then
                Dim arBytesArchivo As Byte() = oEstructura.GetBytesFileAlmacenArchivos(Path.Combine(oEstructura.DameRutaBaseEstructuraDocumental(), rowsArchivos(0)("ruta")))
                oDocumento.AsociarArchivoCategoria(Nothing, iIdExpediente, iIdDocumento, CInt(TiposCategoriasArchivos.CategoríaCFO), 2, arBytesArchivo, IOUtils.GetFileNameFromPath(rowsArchivos(0)("ruta")), "sa", 0, 0)
            End If

            rowsArchivos = dsArquitectos.Tables("archivos").Select("id_documentacion_padre=" & 35 & " or id_documentacion_padre=" & 226)
            If rowsArchivos.GetLength(0) > 0 Then
                Dim arBytesArchivo As Byte() = oEstructura.GetBytesFileAlmacenArchivos(Path.Combine(oEstructura.DameRutaBaseEstructuraDocumental(), rowsArchivos(0)("ruta")))
                oDocumento.AsociarArchivoCategoria(Nothing, iIdExpediente, iIdDocumento, CInt(TiposCategoriasArchivos.CategoríaCFO), 3, arBytesArchivo, IOUtils.GetFileNameFromPath(rowsArchivos(0)("ruta")), "sa", 0, 0)
            End If

            rowsArchivos = dsArquitectos.Tables("archivos").Select("id_documentacion_padre=" & 79 & " or id_documentacion_padre=" & 227)
            If rowsArchivos.GetLength(0) > 0 Then
                Dim arBytesArchivo As Byte() = oEstructura.GetBytesFileAlmacenArchivos(Path.Combine(oEstructura.DameRutaBaseEstructuraDocumental(), rowsArchivos(0)("ruta")))
                oDocumento.AsociarArchivoCategoria(Nothing, iIdExpediente, iIdDocumento, CInt(TiposCategoriasArchivos.CategoríaCFO), 6, arBytesArchivo, IOUtils.GetFileNameFromPath(rowsArchivos(0)("ruta")), "sa", 0, 0)
            End If

            rowsArchivos = dsArquitectos.Tables("archivos").Select("id_documentacion_padre=" & 113 & " or id_documentacion_padre=" & 229)
            If rowsArchivos.GetLength(0) > 0 Then
                Dim arBytesArchivo As Byte() = oEstructura.GetBytesFileAlmacenArchivos(Path.Combine(oEstructura.DameRutaBaseEstructuraDocumental(), rowsArchivos(0)("ruta")))
                oDocumento.AsociarArchivoCategoria(Nothing, iIdExpediente, iIdDocumento, CInt(TiposCategoriasArchivos.CategoríaCFO), 1, arBytesArchivo, IOUtils.GetFileNameFromPath(rowsArchivos(0)("ruta")), "sa", 0, 0)
            End If

            ' The pairs are not in ascending order of their second id (228 here, 229 above), so
            ' each block must keep its own value rather than being rebuilt from a sorted list.
            rowsArchivos = dsArquitectos.Tables("archivos").Select("id_documentacion_padre=" & 120 & " or id_documentacion_padre=" & 228)
            If rowsArchivos.GetLength(0) > 0 Then
                Dim arBytesArchivo As Byte() = oEstructura.GetBytesFileAlmacenArchivos(Path.Combine(oEstructura.DameRutaBaseEstructuraDocumental(), rowsArchivos(0)("ruta")))
                oDocumento.AsociarArchivoCategoria(Nothing, iIdExpediente, iIdDocumento, CInt(TiposCategoriasArchivos.CategoríaCFO), 8, arBytesArchivo, IOUtils.GetFileNameFromPath(rowsArchivos(0)("ruta")), "sa", 0, 0)
            End If
        Catch ex As LogSavedException
            ' A LogSavedException means the error was already written to the log, so it is
            ' rethrown without logging a second time.
            Throw ex
        Catch ex As Exception
            ' Any other error is logged together with its message and replaced by a fresh
            ' LogSavedException, so callers learn only that a logged failure occurred.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New Generic.Log.LogSavedException

        Finally
            oEstructura = Nothing
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' With bSoloParaModificaciones False the copy always runs. With True it runs only when the
    ''' document has more than one delivery, for example one delivery means no copy and two
    ''' deliveries means copy.
    ''' </summary>
    Public Sub CopiarArchivosDeCfoDeEstructuraDocumentalADocumentacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bSoloParaModificaciones As Boolean)
        Dim oEstructura As New EstructuraDocumental
        Try
            ' AndAlso short-circuits, so DameNumeroEntregas is queried only when the flag is True.
            ' The trailing Or then lets a False flag through.
            If (bSoloParaModificaciones AndAlso oEstructura.DameNumeroEntregas(Nothing, iIdExpediente, iIdDocumento) > 1) _
                Or Not bSoloParaModificaciones Then
                ' Errors from the two-argument overload already arrive as LogSavedException and
                ' leave through the first Catch without being logged again.
                CopiarArchivosDeCfoDeEstructuraDocumentalADocumentacion(iIdExpediente, iIdDocumento)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New Generic.Log.LogSavedException

        Finally
            oEstructura = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the client's version id equals the newest version id of the professional
    ''' work, and also when the work id is zero or negative. It also refreshes the last-modification
    ''' date of every expediente of the work, whatever the result. When the work has no versions the
    ''' newest id stays 0, so a client holding 0 is reported as up to date.
    ''' </summary>
    Public Function ComprobarUltimaVersionDeTrazaDeDocumento(ByVal iIdTrabajoProfesional As Integer, ByVal iIdVersionEnCliente As Integer) As Boolean
        Dim iIdVersionUltimaSegunSAD As Integer
        Dim bMismaVersion As Boolean = True
        Dim dsVersionTrabajoProfesional As New DataSet
        Dim dbCmd As IDbCommand
        Dim oEstructura As New EstructuraDocumental

        Try
            ' Obtenemos toda la traza de versiones trabajo profesional
            If iIdTrabajoProfesional > 0 Then
                ' Versions are requested in descending order so that the first row holds the
                ' newest one.
                dbCmd = Consultas.dbCmdSelectVersionesTrabajoProfesional(iIdTrabajoProfesional, "DESC")
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsVersionTrabajoProfesional, "VersionesTrabajoProfesional")
                dbCmd = Consultas.dbCmdSelectExpedientesTrabajoProfesional(iIdTrabajoProfesional)
                ' The expedientes are loaded into the same DataSet under their own table name,
                ' next to the versions table filled first.
                Database("DBCentral").GetDataSetFromQuery(dbCmd, dsVersionTrabajoProfesional, "ExpedientesTrabajoProfesional")

                ' Actualizamos las tablas para que se actualice la fecha de última modificación
                For Each oRowExpedienteDeTrabajoProfesional As DataRow In dsVersionTrabajoProfesional.Tables("ExpedientesTrabajoProfesional").Rows
                    ' The trace tables are touched for every expediente before the comparison, so
                    ' the date update happens even when the versions turn out to match.
                    oEstructura.ActualizaUltimaModificacionFechaTablasTraza(oRowExpedienteDeTrabajoProfesional.Item("id_expediente"), 0)
                Next

                If dsVersionTrabajoProfesional.Tables(0).Rows.Count > 0 Then
                    ' Tables(0) is the versions table because it was the first one filled into the
                    ' empty DataSet. Its first column of the first row is taken as the version id.
                    iIdVersionUltimaSegunSAD = CInt(dsVersionTrabajoProfesional.Tables(0).Rows(0)(0))
                End If
                If iIdVersionUltimaSegunSAD <> iIdVersionEnCliente Then bMismaVersion = False

            End If

            Return bMismaVersion

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Builds the folder structure of a new document from a source version. Folder numbers that
    ''' held data in the source version are appended to the caller's oEstructurasInsertar in place,
    ''' skipping duplicates and adding nothing when the list is Nothing, so the caller sees the
    ''' merged list. Then the basic structure is created for the current document and delivery, and
    ''' each non-root folder is filled from the source version. Only LogSavedException is caught
    ''' here; any other exception reaches the caller unchanged and unlogged.
    ''' </summary>
    Public Sub ImportarEstructuraDocumentalDeVersionEnDocumentoNuevo(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                                     ByVal iIdVersionProcedencia As Integer, iIdEntrega As Integer, _
                                                                     ByVal oEstructurasInsertar As ArrayList, _
                                                                     ByVal oAuditValues() As Object)
        Dim oEstructura As New EstructuraDocumental

        Try
            ' Recuperamos las carpetas que tenían datos en última versión en documento de procedencia
            Dim oNumerosEstructurasCarpetasInsertados As ArrayList = oEstructura.GetEstructurasCarpetasVersion(iIdVersionProcedencia)
            If oNumerosEstructurasCarpetasInsertados IsNot Nothing Then
                If oNumerosEstructurasCarpetasInsertados.Count > 0 Then

                    ' Añadimos las carpetas del documento de procedencia
                    For Each iNumeroEstructuraInsertada As Integer In oNumerosEstructurasCarpetasInsertados
                        ' ArrayList.Contains compares boxed integers by value, so a folder number
                        ' already present is not added again.
                        If oEstructurasInsertar IsNot Nothing _
                        AndAlso Not oEstructurasInsertar.Contains(iNumeroEstructuraInsertada) Then
                            oEstructurasInsertar.Add(iNumeroEstructuraInsertada)
                        End If
                    Next
                End If
            End If

            ' Se crea la estructura basica en el documento y entrega actuales
            Dim dtEstructurasDocumentoActual As DataTable = oEstructura.CreaEstructuraBasica(dbTrans, iIdExpediente, iIdDocumento, iIdEntrega, 2, oAuditValues)

            For Each oRowCarpetaActual As DataRow In dtEstructurasDocumentoActual.Rows
                ' Rows with a null parent are the root of the new structure and receive no import.
                ' Rows whose id_documentacion is -1 are skipped as well.
                If oRowCarpetaActual.Item("id_Estructura_padre") IsNot DBNull.Value Then
                    If oRowCarpetaActual.Item("id_documentacion") <> -1 Then
                        ' Each folder is matched to the source version through its
                        ' id_documentacion, and all writes run in the caller's transaction.
                        oEstructura.ImportarCarpetaVersionProcedenciaEnCarpetaBasicaDeDocumentoActual(dbTrans, iIdExpediente, iIdDocumento, oRowCarpetaActual.Item("id_Estructura"),
                                                                                                iIdVersionProcedencia, oRowCarpetaActual.Item("id_documentacion"),
                                                                                                oAuditValues)
                    End If
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        End Try
    End Sub

    ' ********************************************************************************************************
    Public Sub ConsolidarVersionDeDocumentoVisado(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dtFechaConsolidacion As DateTime, _
                                                  ByVal oIdentificadorNombreUltimaCarpeta As Object(), ByVal oAuditValues() As Object)
        ' Creates a consolidated version for a stamped document. It obtains the document's branch,
        ' takes that branch's latest effective version as the starting point, and numbers the new
        ' version one above the branch's highest number. After inserting it, the method fills it
        ' once per documentation type present in the branch type. Each type first takes the
        ' current document's folder and falls back to the starting version when that yields
        ' nothing.
        Dim oEstructura As New EstructuraDocumental
        Dim dbCmd As IDbCommand

        Try
            ' The branch id comes from CrearRamaDocumento. The removal method below instead reads
            ' an existing branch through DameRamaDeDocumento.
            Dim iIdRama As Integer = CrearRamaDocumento(dbtrans, iIdExpediente, iIdDocumento, oAuditValues)

            ' Buscamos ID de version de partida (version con efecto )
            dbCmd = Consultas.dbCmdSelectUltimoIdVersionDeRamaConEfecto(iIdRama)
            ' Every command is attached to the caller's transaction so the reads see rows written
            ' earlier in the same transaction.
            dbCmd.Transaction = dbtrans
            Dim iIdVersionDePartida As Integer = CInt(Database("DBCentral").GetScalarFromQuery(dbCmd))

            'Buscar la última version con efecto real para este documento 
            dbCmd = Consultas.dbCmdSelectUltimoNumeroVersionEnRama(iIdRama)
            dbCmd.Transaction = dbtrans
            ' The version number is stored as text and converted with CInt, so a non-numeric value
            ' throws and is logged below.
            Dim sNumeroUltimaVersion As String = CStr(Database("DBCentral").GetScalarFromQuery(dbCmd))
            Dim sNumeroVersionConsolidada As String = CStr(CInt(sNumeroUltimaVersion) + 1)
            ' Pads to at least two digits: "07" becomes 8 and then "08", "9" becomes "10", and
            ' "99" becomes "100" with no padding.
            While sNumeroVersionConsolidada.Length < 2
                sNumeroVersionConsolidada = "0" & sNumeroVersionConsolidada
            End While
            Dim sAliasCarpeta As String = ""
            Dim sVersion As String = ""

            Dim dsTiposMovimiento As New DataSet
            Dim iNumeroVersion As Integer
            ' Collects the documentation types present in this document's branch type; each row
            ' drives one folder consolidation below.
            dbCmd = Consultas.dbCmdSelectTiposDocumentacionPresentesEnRama(DameIdTipoRamaDeDocumento(dbtrans, iIdExpediente, iIdDocumento))
            dbCmd.Transaction = dbtrans
            Database("DBCentral").GetDataSetFromQuery(dbCmd, dsTiposMovimiento, "Tipos_Tp_Rama_Documentacion")

            ' The new version gets an empty version text and alias, the starting version as its
            ' origin and 0 in the no-effect argument. iNumeroVersion receives the id
            ' InsertarVersion returns, which is 0 when no row was inserted.
            iNumeroVersion = InsertarVersion(dbtrans, iIdRama, sVersion, sNumeroVersionConsolidada, sAliasCarpeta, iIdVersionDePartida, dtFechaConsolidacion, 0,
                              iIdExpediente, iIdDocumento, oAuditValues)

            Dim iIdDocumentacionRowIgnora As Integer
            For Each oRowTpRamaDoc As DataRow In dsTiposMovimiento.Tables("Tipos_Tp_Rama_Documentacion").Rows
                ' Only the first element of oIdentificadorNombreUltimaCarpeta is read, through its
                ' late-bound value member.
                iIdDocumentacionRowIgnora = oEstructura.ConsolidarCarpetaDeDocumentoActualEnNuevaVersion(dbtrans, iNumeroVersion, oIdentificadorNombreUltimaCarpeta(0).value,
                                                                                                         oRowTpRamaDoc("id_documentacion"),
                                                                                                         oAuditValues)

                ' A return of 0 means nothing was consolidated from the current document for this
                ' type, so the folder content is carried over from the starting version.
                If iIdDocumentacionRowIgnora = 0 Then
                    oEstructura.ConsolidarCarpetaDeVersionDeProcedenciaEnNuevaVersion(dbtrans, iNumeroVersion, iIdVersionDePartida, oRowTpRamaDoc("id_documentacion"), oAuditValues)
                End If
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oEstructura = Nothing
        End Try
    End Sub

    ' ********************************************************************************************************
    Private Sub EliminarVersionDeDocumentoVisado(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                 ByVal oAuditValues() As Object)
        ' Closes the document's branch and its latest effective version by writing final dates,
        ' all inside the caller's transaction. The statements update Tp_Rama_Documentos, then the
        ' structure versions, then the version's actions, then Tp_Versiones_Estructura.
        Dim oEstructura As New EstructuraDocumental

        Try
            Dim iIdRama As Integer = DameRamaDeDocumento(dbtrans, iIdExpediente, iIdDocumento)

            Dim sCamposAuditoria As String = ""
            Dim dbCmd As IDbCommand

            ' Audit columns are appended to each UPDATE only when the schema has them; otherwise
            ' an empty string is passed and the updates carry no audit values.
            If Audit.IsAuditColumnsPresent Then
                sCamposAuditoria = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            ' Buscar el último número de versión
            ' *********************************************************************************
            dbCmd = Consultas.dbCmdSelectUltimoIdVersionDeRamaConEfecto(iIdRama)
            dbCmd.Transaction = dbtrans
            ' Despite its name, this variable holds the id returned by the
            ' latest-effective-version query of the branch.
            Dim iIdPrimeraVersion As Integer = CInt(Database("DBCentral").GetScalarFromQuery(dbCmd))

            ' Tp_Rama_Documentos
            dbCmd = ConsultasEstructuras.dbCmdUpdateTpRamaDocumentosFechaFinal(iIdExpediente, iIdDocumento, iIdRama, sCamposAuditoria)
            dbCmd.Transaction = dbtrans
            ' GetScalarFromQuery is used only to execute the UPDATE; its result is discarded.
            Database("DBCentral").GetScalarFromQuery(dbCmd)

            ' Versiones
            dbCmd = ConsultasEstructuras.dbCmdUpdateVersionesEstructuraDocumentalFechaFinal(iIdPrimeraVersion, sCamposAuditoria)
            dbCmd.Transaction = dbtrans
            Database("DBCentral").GetScalarFromQuery(dbCmd)

            ' Every one of these updates shares dbtrans, so a failure in any step lets the caller
            ' roll all of them back together.
            EliminaVersionDeAccionesEstructuraDocumental(dbtrans, iIdPrimeraVersion, sCamposAuditoria)

            ' Tp_Versiones_Estructura no se usa pero la marcamos a cero por cautela no incluido en el método de arriba
            dbCmd = ConsultasEstructuras.dbCmdUpdateVersionesFechaFinal(iIdPrimeraVersion, sCamposAuditoria)
            dbCmd.Transaction = dbtrans
            Database("DBCentral").GetScalarFromQuery(dbCmd)


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oEstructura = Nothing
        End Try
    End Sub

    ' Inserta una nueva versión
    Public Function InsertarVersion(ByVal dbtrans As IDbTransaction, ByVal iIdRama As Integer, ByVal sVersion As String, ByVal sNumeroVersion As String, ByVal sAlias As String,
                                    ByVal iIdVersionProcedencia As Integer, ByVal dtFechaConsolidacion As DateTime, ByVal iSinEfecto As Byte,
                                    ByVal iIdExpedienteGeneraVersion As Integer, ByVal iIdDocumentoGeneraVersion As Integer,
                                    ByVal oAuditValues() As Object) As Integer
        Try
            Dim dbCmd As IDbCommand
            ' The id is drawn from the "Trabajos_Profesionales_Versiones" sequence before the
            ' INSERT, so a value is consumed even when no row is written.
            Dim iIdVersionInsertada As Integer = Database("DBCentral").Sequences.GetNextSequence("Trabajos_Profesionales_Versiones")
            Dim iResultado As Integer

            dbCmd = Consultas.dbCmdInsertVersion(iIdVersionInsertada, iIdRama, sVersion, sNumeroVersion, sAlias, iIdVersionProcedencia, dtFechaConsolidacion, iSinEfecto,
                                                 iIdExpedienteGeneraVersion, iIdDocumentoGeneraVersion, oAuditValues)
            dbCmd.Transaction = dbtrans
            iResultado = Database("DBCentral").ExecuteQuery(dbCmd)

            ' If no row was affected the method returns 0 instead of the drawn id, and callers
            ' treat 0 as no version.
            If iResultado = 0 Then iIdVersionInsertada = 0
            Return iIdVersionInsertada

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Builds a one-row table describing what kind of document or modification is being created.
    ''' When the document is not new and at least one correction flag is 1, it records a
    ''' modification in which a substantial correction wins and clears the basic one. For example
    ''' (nuevo 0, sustancial 1, basica 1, requerido 1) gives afectan 1, no_afectan 0, sustancial 1,
    ''' requerido 1. Every other combination, such as (0,0,0,1), is stored as a new document with
    ''' all flags 0, sustancial null and requerido 0.
    ''' </summary>
    Private Function ActualizarInfoTiposDocumentoModificaciones(ByVal iIdExpediente As Integer, ByVal iNuevoDocumento As Byte, ByVal iCorrecciónSustancial As Byte,
                                                                ByVal iCorrecionBasica As Byte, ByVal iRequeridoAdministracion As Byte) As DataTable
        Try
            Dim dtTiposModificacion As New DataTable
            dtTiposModificacion.Columns.Add("Id_Expediente", GetType(Integer))
            dtTiposModificacion.Columns.Add("Id_Documento", GetType(Byte))
            dtTiposModificacion.Columns.Add("Nuevo_Documento", GetType(Byte))
            dtTiposModificacion.Columns.Add("Modificaciones", GetType(Byte))
            dtTiposModificacion.Columns.Add("Afectan_Edificacion", GetType(Byte))
            dtTiposModificacion.Columns.Add("No_Afectan_Edificacion", GetType(Byte))
            dtTiposModificacion.Columns.Add("Documentacion_Adicional", GetType(Byte))
            dtTiposModificacion.Columns.Add("Sustancial", GetType(Byte))
            dtTiposModificacion.Columns.Add("Id_Expediente_Modificado", GetType(Integer))
            dtTiposModificacion.Columns.Add("Id_Documento_Modificado", GetType(Byte))
            dtTiposModificacion.Columns.Add("Requerido_Administracion", GetType(Byte))
            If dtTiposModificacion IsNot Nothing Then
                ' Columns are addressed in lower case while they were created in mixed case;
                ' DataColumnCollection resolves names without regard to case, so both refer to the
                ' same columns. Id_Expediente_Modificado and Id_Documento_Modificado are never set
                ' and stay DBNull.
                Dim dFila As DataRow = dtTiposModificacion.NewRow()
                dFila.Item("id_expediente") = iIdExpediente
                dFila.Item("id_documento") = 0
                dFila.Item("nuevo_documento") = iNuevoDocumento

                If iNuevoDocumento = 0 _
                AndAlso (iCorrecciónSustancial = 1 Or iCorrecionBasica = 1) Then
                    If iCorrecciónSustancial = 1 Then
                        iCorrecionBasica = 0
                    End If
                    dFila.Item("modificaciones") = 1
                    dFila.Item("afectan_edificacion") = iCorrecciónSustancial
                    dFila.Item("documentacion_adicional") = 0
                    dFila.Item("no_afectan_edificacion") = iCorrecionBasica
                    dFila.Item("sustancial") = iCorrecciónSustancial
                    dFila.Item("requerido_administracion") = iRequeridoAdministracion
                Else
                    ' nuevo_documento is forced to 1 here even when the caller passed 0, so any
                    ' input that is not a correction becomes a new document.
                    dFila.Item("nuevo_documento") = 1
                    dFila.Item("modificaciones") = 0
                    dFila.Item("afectan_edificacion") = 0
                    dFila.Item("documentacion_adicional") = 0
                    dFila.Item("no_afectan_edificacion") = 0
                    dFila.Item("sustancial") = DBNull.Value
                    dFila.Item("requerido_administracion") = 0

                End If
                dtTiposModificacion.Rows.Add(dFila)
            End If

            Return dtTiposModificacion

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Creates one document per row of the "DocumentosCrear" table and returns the id of the first
    ''' document saved, or 0 when that table has no rows. Each row's modification data comes from
    ''' ActualizarInfoTiposDocumentoModificaciones, and the save itself is done by
    ''' GuardarDocumentoTrabajoNuevo together with the "Colegiados" table.
    ''' </summary>
    Public Function GuardarDocumentoTrabajoNuevoAsistente(ByVal iIdExpediente As Integer, ByVal dSetDatosDocumentos As DataSet, ByVal iIdTipoObra As Integer, _
                                                          ByVal iIdTipoAutorizacionMunicipal As Integer, ByVal iEnvioAdministracion As Byte, ByVal iIdioma As Integer, _
                                                          ByVal bClonarColegiadosEncargantes As Boolean, ByVal oAuditValues() As Object) As Integer
        Dim dtDocumentosNuevos As DataTable
        Dim oRowDocumentoNuevo As DataRow
        Dim oRowModalidades As DataRow
        Dim dTiposModificacion As DataTable
        Dim dtColegiadosEncargantes As DataTable
        Dim iIdDocumentoGuardado As Integer
        Dim iDevuelveIdPrimerDocumentoInsertado As Integer
        Dim iNumeroDocumentosInsertados As Integer = 0
        Try
            dtDocumentosNuevos = dSetDatosDocumentos.Tables("DocumentosCrear")
            dtColegiadosEncargantes = dSetDatosDocumentos.Tables("Colegiados")

            For Each oRowDocumentoNuevo In dtDocumentosNuevos.Rows
                iNumeroDocumentosInsertados = iNumeroDocumentosInsertados + 1
                ' Contains on DataColumnCollection ignores case, so "nuevo documento" matches
                ' "Nuevo documento". When the column exists, the correction and
                ' requerido_administracion columns must exist too, and a null in any of them is
                ' read as 0.
                If dtDocumentosNuevos.Columns.Contains("nuevo documento") Then
                    dTiposModificacion = ActualizarInfoTiposDocumentoModificaciones(iIdExpediente,
                                                                        CByte(IIf(oRowDocumentoNuevo.Item("Nuevo documento") Is DBNull.Value, 0, oRowDocumentoNuevo.Item("Nuevo documento"))),
                                                                        CByte(IIf(oRowDocumentoNuevo.Item("correccion sustancial") Is DBNull.Value, 0, oRowDocumentoNuevo.Item("correccion sustancial"))),
                                                                        CByte(IIf(oRowDocumentoNuevo.Item("correccion basica") Is DBNull.Value, 0, oRowDocumentoNuevo.Item("correccion basica"))),
                                                                        CByte(IIf(oRowDocumentoNuevo.Item("requerido_administracion") Is DBNull.Value, 0, oRowDocumentoNuevo.Item("requerido_administracion"))))
                Else ' Ha llegado por el apartado de subsanar
                    dTiposModificacion = ActualizarInfoTiposDocumentoModificaciones(iIdExpediente,
                                                                        1,
                                                                        0,
                                                                        0,
                                                                        0)
                End If

                ' Si hay algún documento de otro título diferente al proyecto le pasamos los colegiados encargantes del trabajo profesional
                ' Entendemos que el nuevo proyecto llevará los mismos colegiados encargantes
                If Not oRowDocumentoNuevo("id_tipo_documento_titulo") = 219 Then
                    bClonarColegiadosEncargantes = True
                End If

                iIdDocumentoGuardado = GuardarDocumentoTrabajoNuevo(iIdExpediente, oRowDocumentoNuevo("id_tipo_documento_titulo"), dTiposModificacion,
                                                        iIdTipoObra, iIdTipoAutorizacionMunicipal, oRowDocumentoNuevo("id_tipo_fase"), oRowDocumentoNuevo("tramite"),
                                                        iEnvioAdministracion, iIdioma, bClonarColegiadosEncargantes, dtColegiadosEncargantes, oAuditValues)

                ' Only the first iteration's id is kept; ids of later documents are not returned.
                If iNumeroDocumentosInsertados = 1 Then
                    iDevuelveIdPrimerDocumentoInsertado = iIdDocumentoGuardado
                End If


                ' Estructura documental no guiada
                If dSetDatosDocumentos.Tables("Modalidad_Presentacion") IsNot Nothing Then
                    For Each oRowModalidades In dSetDatosDocumentos.Tables("Modalidad_Presentacion").Rows
                        If oRowModalidades("id_tipo_documento_titulo") = oRowDocumentoNuevo("id_tipo_documento_titulo") _
                        AndAlso oRowModalidades("Estructura_Documental_No_Guiada") IsNot DBNull.Value _
                        AndAlso oRowModalidades("Estructura_Documental_No_Guiada") >= 1 Then

                            UpdateValorCampoEnDocumento(Nothing, iIdExpediente, iIdDocumentoGuardado,
                                                        "Modalidad_presentacion",
                                                        oRowModalidades("Estructura_Documental_No_Guiada"),
                                                        oAuditValues(0))
                            UpdateValorCampoEnDocumento(Nothing, iIdExpediente, iIdDocumentoGuardado,
                                                        "envio_administracion",
                                                        0,
                                                        oAuditValues(0))
                        End If
                    Next
                End If
            Next

            Return iDevuelveIdPrimerDocumentoInsertado

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

#End Region

    ' Asociamos la encomenda/cuestionario al documento sobre el que se inicia la operación
    ' Pasamos por referencia el ID de Documento de Encomienda para que devuelva el documentoEncomiendaTrabajo
    ' que contiene la estructura de CUESTIONARIO/ENCOMIENDA
    Private Sub AsociarEncomendaTrabajo(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditValues() As Object, ByRef iIdDocumentoEncomenda As Integer)
        ' Links the document to its commission document. A nonzero ByRef id is used as given.
        ' Otherwise the id found for the expediente is written back to the caller, and the link is
        ' made only when the document id is not lower than it. For example with a found id of 5,
        ' document 3 is left unlinked but the caller still receives 5, while document 7 is linked.
        Try
            Dim dbCmd As IDbCommand
            If iIdDocumentoEncomenda <> 0 Then
                dbCmd = Consultas.dbCmdUpdateDocumentoIdDocEncomenda(iIdExpediente, iIdDocumento, iIdDocumentoEncomenda, oAuditValues)
                dbCmd.Transaction = dbtrans
                Database("DBCentral").ExecuteQuery(dbCmd)
            Else
                Dim oExpediente As New Expediente
                ' The lookup result is stored in the ByRef argument before any check, so the
                ' caller receives it even when no link is written.
                iIdDocumentoEncomenda = oExpediente.ComprobarExisteComunicacionEncomenda(dbtrans, iIdExpediente)
                ' No relacionamos los cuestionarios con los anexos 
                If Not iIdDocumento < iIdDocumentoEncomenda Then
                    dbCmd = Consultas.dbCmdUpdateDocumentoIdDocEncomenda(iIdExpediente, iIdDocumento, iIdDocumentoEncomenda, oAuditValues)
                    dbCmd.Transaction = dbtrans
                    Database("DBCentral").ExecuteQuery(dbCmd)
                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub
#End Region

End Class
