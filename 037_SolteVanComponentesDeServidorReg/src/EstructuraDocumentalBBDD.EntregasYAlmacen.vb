' Manages document deliveries ("ENTREGA" structures) and the store paths and store ids of archived
' files in the central database. Every method follows the same pattern: a dbCmd* builder makes the
' command, the caller's transaction is attached when one is given, and Database.Item("DBCentral")
' runs it. Any failure other than LogSavedException is written to the log file and replaced by a
' new LogSavedException, so callers only ever see that type. CrearEntrega drives the main chain:
' BuscarUltimaEntrega picks the previous delivery, InsertarUnaEstructura creates the new one, and
' then child structures, trace data and signatures are copied from the previous one. The
' "ActivarTraza" app setting decides whether signature and trace data are copied at all.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports Generic.Databases
Imports Generic.Databases.Database
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports Generic.Log
Imports System.Configuration

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Class EstructuraDocumentalBBDD

    ''' <summary>
    ''' Duplicates the file attached to structure iIdEstructuraAnterior as a new file row under a
    ''' fresh "Archivos" sequence id, and links it to iIdEstructura. All reads and writes use
    ''' dbTrans, so a rollback by the caller undoes the whole copy.
    ''' </summary>
    Public Sub CopiarArchivosDeEstructura(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal iIdEstructuraAnterior As Integer, ByVal oAuditValues() As Object)
        Try
            Dim dsArchivos As New DataSet
            Dim dbCmd As IDbCommand = dbCmdSelectDatosArchivo(iIdEstructuraAnterior)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsArchivos, "Archivo")

            Dim iIdArchivoNuevaEntrega As Integer
            ' The new id is drawn before the source row is read, so a failure further on still
            ' uses up one sequence value.
            iIdArchivoNuevaEntrega = Database.Item("DBCentral").Sequences.GetNextSequence("Archivos")

            ' Only the first returned row is copied. If the structure has no file, Rows(0) throws
            ' and the caller receives a LogSavedException.
            Dim drArchivo As DataRow = dsArchivos.Tables("Archivo").Rows(0)

            ' Busco su firma digital en la estructura de trabajo
            ' si activan la traza y guardamos sus firmas digitales
            Dim oFirmaDigital As FirmaDigital
            Dim dtFirma As DataTable
            Dim drFirma As DataRow
            Dim oIdelementoFirmadoClon As Number
            ' oIdelementoFirmadoClon stays Nothing unless tracing is on and the source file has
            ' new signatures. That Nothing is then passed to the file insert as the signed
            ' element.
            If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                oFirmaDigital = New FirmaDigital
                ' Signatures are looked up by the source file's id, not by the new id, because the
                ' new file row does not exist yet.
                dtFirma = oFirmaDigital.GetFirmasNuevasArchivo(dbTrans, drArchivo("id_archivo"))
                ' Hay firmas digitales para el archivo en la ultima entrega cerrada
                If dtFirma.Rows.Count > 0 Then
                    ' Copio el elemento firmado en el archivo nuevo
                    oIdelementoFirmadoClon = New Number(oFirmaDigital.GuardaElementoFirmadoSinTransformacion(oAuditValues, dbTrans))
                    ' One cloned signed element is shared by every copied signature of this file.
                    For Each drFirma In dtFirma.Rows
                        ' Only signatures whose fecha_final is null are carried over, so closed
                        ' signatures stay with the old file only. Each copy is saved with 0 in the
                        ' argument after the certificate end date.
                        If drFirma("fecha_final") Is System.DBNull.Value Then
                            oFirmaDigital.GuardaNuevaFirmaDigital(oIdelementoFirmadoClon.Value, _
                                                                       drFirma("id_entidad"), _
                                                                       drFirma("id_entidad_certificadora"), _
                                                                       drFirma("numero_serie"), _
                                                                       drFirma("fecha_firma"), _
                                                                       drFirma("nif_en_archivo"), _
                                                                       drFirma("nombre_en_archivo"), _
                                                                       drFirma("nombreca_en_archivo"), _
                                                                       drFirma("fecha_inicio_validez_certificado"), _
                                                                       drFirma("fecha_fin_validez_certificado"), _
                                                                       0, _
                                                                       oAuditValues, _
                                                                       dbTrans)
                        End If
                    Next
                End If
            End If

            ' Null usuario_Validacion becomes an empty string and null fecha_validacion becomes
            ' Nothing. The four id columns are wrapped in Number before being handed to the insert
            ' builder.
            dbCmd = dbCmdInsertArchivo(iIdArchivoNuevaEntrega, _
                                       drArchivo("ruta"), _
                                       drArchivo("id_estado_informatico"), _
                                       New Number(drArchivo("id_tipo_archivo")), _
                                       New Number(drArchivo("id_estatus_verificado")), _
                                       New Number(drArchivo("id_entrada_archivo")), _
                                       New Number(drArchivo("id_formato")), _
                                       IIf(drArchivo("usuario_Validacion") Is System.DBNull.Value, "", drArchivo("usuario_Validacion")), _
                                       IIf(drArchivo("fecha_validacion") Is System.DBNull.Value, Nothing, drArchivo("fecha_validacion")), _
                                       oIdelementoFirmadoClon, oAuditValues)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            ' The history row and the structure link both point at iIdArchivoNuevaEntrega. They
            ' are written after the file insert, which creates that id's row.
            dbCmd = dbCmdInsertHistoricoEnvios(iIdArchivoNuevaEntrega, oAuditValues)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            dbCmd = dbCmdInsertEstructuraDocArchivos(iIdEstructura, iIdArchivoNuevaEntrega, oAuditValues)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            ' An exception that was already logged is passed up unchanged, so the error is written
            ' to the log only once.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Unlike CopiarArchivosDeEstructura, no new file row is created. The existing id_archivo of
    ''' the previous structure is linked to iIdEstructura, so both structures point at the same file
    ''' row and no signatures are copied.
    ''' </summary>
    Public Sub CopiarArchivosDeEstructuraImportada(ByVal dbTrans As IDbTransaction, ByVal iIdEstructura As Integer, ByVal iIdEstructuraAnterior As Integer, ByVal oAuditValues() As Object)
        Try
            Dim dsArchivos As New DataSet
            Dim dbCmd As IDbCommand = dbCmdSelectDatosArchivo(iIdEstructuraAnterior)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsArchivos, "Archivo")

            ' An empty result makes Rows(0) throw, which surfaces as LogSavedException.
            Dim drArchivo As DataRow = dsArchivos.Tables("Archivo").Rows(0)
            dbCmd = dbCmdInsertEstructuraDocArchivos(iIdEstructura, drArchivo("id_archivo"), oAuditValues)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new delivery structure for the document inside dbTrans and returns its id. When a
    ''' previous delivery exists, its child structures, trace data and signatures are copied into
    ''' the new one. The function name doubles as the variable holding the new id, which the later
    ''' calls need.
    ''' </summary>
    Public Function CrearEntrega(ByVal dbTrans As IDBTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditValues() As Object) As Integer
        Dim iIdFicheroEntrega As Number
        Dim sTituloUltimaNuevaEntrega As String
        Dim doc As New Documento

        Try
            'Comprobamos que no halla ninguna otra entrega abierta
            iIdFicheroEntrega = BuscarUltimaEntrega(dbTrans, iIdExpediente, iIdDocumento)
            ' BuscarUltimaEntrega always returns a Number object, holding Nothing when the
            ' document has no delivery, so IsNothing can be called without a null check.
            If Not iIdFicheroEntrega.IsNothing Then ' Tenia entrega anterior
                ' Both branches insert with the same fixed 5, "ENTREGA" and 0 arguments. They
                ' differ only in whether the previous delivery's id is passed as the last
                ' structure argument.
                CrearEntrega = InsertarUnaEstructura(dbTrans, iIdExpediente, iIdDocumento, Nothing, Nothing, Nothing, 5, "ENTREGA", 0, iIdFicheroEntrega.Value, oAuditValues)
            Else ' No tenia entrega anterior
                CrearEntrega = InsertarUnaEstructura(dbTrans, iIdExpediente, iIdDocumento, Nothing, Nothing, Nothing, 5, "ENTREGA", 0, Nothing, oAuditValues)
            End If

            ' The copy steps below need the new structure's id, so they can only run after the
            ' insert above.
            If Not iIdFicheroEntrega.IsNothing Then ' Tenia entrega anterior
                Dim dbCmd As IDbCommand = dbCmdSelectUnaEstructura(iIdFicheroEntrega.Value)
                Dim dsFicheroEntrega As New DataSet
                dbCmd.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsFicheroEntrega, "Estructura")
                ' The previous delivery's title is read and handed to CopiarEstructurasHijas. If
                ' the previous structure row is missing, Rows(0) throws.
                sTituloUltimaNuevaEntrega = dsFicheroEntrega.Tables("Estructura").Rows(0).Item("titulo")

                doc = New documento
                Dim bExpedienteTieneTrazabilidad As Boolean
                ' The traceability flag is read per expediente within the same transaction and
                ' controls how CopiarEstructurasHijas copies children.
                bExpedienteTieneTrazabilidad = doc.bExpedienteTieneTrazabilidad(iIdExpediente, dbTrans)

                ' The new id and the previous id are each passed twice, as source and destination
                ' roots and again as current parents, to start the recursive copy at the top
                ' level.
                CopiarEstructurasHijas(dbTrans, CrearEntrega, CInt(iIdFicheroEntrega.Value), CrearEntrega, CInt(iIdFicheroEntrega.Value), sTituloUltimaNuevaEntrega, oAuditValues, bExpedienteTieneTrazabilidad)
                ' si activan la traza y guardamos sus firmas digitales
                If ConfigurationSettings.AppSettings.Get("ActivarTraza") = 1 Then
                    ' Actions and temporal phases are inserted only after the child structures
                    ' exist, because they are recorded for the new delivery's structures.
                    InsertarAccionesEstructurasDeNuevaEntrega(dbTrans, CrearEntrega, oAuditValues)
                    InsertarFasesTemporalesEstructurasDeNuevaEntrega(dbTrans, CrearEntrega, oAuditValues)
                End If
                ' Any failure while cloning signatures is passed on to the outer handler, which
                ' logs it and raises LogSavedException.
                Try
                    ' Signature cloning always runs when a previous delivery exists, regardless of
                    ' ActivarTraza.
                    ClonarFirmasEnDocumentoDeUltimaEntregaCerradaEnEntregaAbiertaNuevasFirmas(dbTrans, iIdFicheroEntrega.Value, CrearEntrega)
                Catch ex As Exception
                    Throw
                End Try
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Creates a delivery structure without a caller transaction and without copying anything from
    ''' earlier deliveries. It uses the shorter InsertarUnaEstructura overload.
    ''' </summary>
    Public Function CrearEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal oAuditValues() As Object) As Integer
        Try
            CrearEntrega = InsertarUnaEstructura(iIdExpediente, iIdDocumento, Nothing, Nothing, 5, "ENTREGA", 0, oAuditValues)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever scalar dbCmdSelectEntrega yields, wrapped in a Number, so the caller tests
    ''' IsNothing instead of comparing with null.
    ''' </summary>
    Public Function BuscarEntregaAbierta(ByVal dbTrans As IDBTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Number
        Dim dbCmd As IDbCommand
        Dim oResultado As Object

        Try
            dbCmd = dbCmdSelectEntrega(iIdExpediente, iIdDocumento)
            dbCmd.Transaction = dbTrans
            oResultado = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        ' The wrap happens after the Try block. On an error it is never reached, because the catch
        ' blocks always throw.
        BuscarEntregaAbierta = New Number(oResultado)
    End Function

    ''' <summary>
    ''' Runs without a transaction and converts the scalar to String implicitly. The four path
    ''' lookups below differ only in the command builder they use.
    ''' </summary>
    Public Function DameRutaAlmacenArchivo(ByVal iIdArchivo As Integer) As String

        Try
            Dim dbCmd As IDbCommand
            dbCmd = dbCmdSelectRutaAlmacenArchivo(iIdArchivo)
            DameRutaAlmacenArchivo = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as DameRutaAlmacenArchivo, using the absolute-path command for the given file.
    ''' </summary>
    Public Function DameRutaAbsolutaAlmacenArchivo(ByVal iIdArchivo As Integer) As String

        Try
            Dim dbCmd As IDbCommand
            dbCmd = dbCmdSelectRutaAbsolutaAlmacenArchivo(iIdArchivo)
            DameRutaAbsolutaAlmacenArchivo = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Takes no argument and reads the path of the current store rather than that of a specific
    ''' file.
    ''' </summary>
    Public Function DameRutaAlmacenActual() As String

        Try
            Dim dbCmd As IDbCommand
            dbCmd = dbCmdSelectRutaAlmacenActual()
            DameRutaAlmacenActual = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Absolute-path counterpart of DameRutaAlmacenActual.
    ''' </summary>
    Public Function DameRutaAbsolutaAlmacenActual() As String

        Try
            Dim dbCmd As IDbCommand
            dbCmd = dbCmdSelectRutaAbsolutaAlmacenActual()
            DameRutaAbsolutaAlmacenActual = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' The current store id is returned as a String, converted implicitly from the scalar.
    ''' </summary>
    Public Function DameIdAlmacenActual() As String

        Try
            Dim dbCmd As IDbCommand
            dbCmd = dbCmdSelectIdAlmacenActual()
            DameIdAlmacenActual = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Sets the store id on every file the update command matches for the expediente, inside
    ''' dbtrans. The function returns ExecuteQuery's result converted to String.
    ''' </summary>
    Public Function ActualizaIdAlmacenActualDeArchivosdeExpediente(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdAlmacen As Integer) As String
        Try
            'Actualizamos el IdAlmacen en los archivos del expediente
            Dim dbCmd As IDbCommand
            dbCmd = dbCmdUpdateIdAlmacenEnArchivosDeExpediente(iIdExpediente, iIdAlmacen)
            dbCmd.Transaction = dbtrans
            ActualizaIdAlmacenActualDeArchivosdeExpediente = Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same as the expediente version but also filters by document. The expediente id is still
    ''' required.
    ''' </summary>
    Public Function ActualizaIdAlmacenActualDeArchivosdeDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdAlmacen As Integer) As String
        Try
            'Actualizamos el IdAlmacen en los archivos del documento
            Dim dbCmd As IDbCommand
            dbCmd = dbCmdUpdateIdAlmacenEnArchivosDeDocumento(iIdExpediente, iIdDocumento, iIdAlmacen)
            dbCmd.Transaction = dbtrans
            ActualizaIdAlmacenActualDeArchivosdeDocumento = Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    '-- Devuelve el Id del nodo entrega que se va a trabajar en el caso de que haya
    '-- mas de un tipo de documento
    Public Function BuscarIdDeTipoDocumentacionEnEstructuraDeTrabajo(ByVal dbtrans As IDbTransaction, ByVal IdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocumentacion As Integer) As Integer
        ' The transaction is optional here. When dbtrans is Nothing, the command runs on its own.
        Dim dbCmd As IDbCommand
        Dim IdDocumentacion As Integer
        Dim dsEstruDoctal As New DataSet


        Try
            dbCmd = dbCmdSelectIdDeTipoDocumentacionEnEstructuraDeTrabajo(IdExpediente, iIdDocumento, iIdDocumentacion)
            If Not dbtrans Is Nothing Then
                dbCmd.Transaction = dbtrans
            End If

            ' The scalar is converted to Integer on assignment. A Nothing result becomes 0, while
            ' any non-numeric result throws and ends up as LogSavedException.
            IdDocumentacion = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return IdDocumentacion

    End Function
    ''' <summary>
    ''' Returns the id_estructura of the first matching row under IdEstructuraPadre, or 0 when no
    ''' row matches, because the function's return value is never assigned in that case.
    ''' </summary>
    Public Function BuscarIdDeTipoDocumentacionEnEstructuraPadre(ByVal dbtrans As IDbTransaction, ByVal IdEstructuraPadre As Integer, ByVal iIdDocumentacion As Integer) As Integer
        Dim dbCmd As IDbCommand
        Dim IdDocumentacion As Integer
        Dim dsEstruDoctal As New DataSet


        Try
            dbCmd = dbCmdSelectIdDeTipoDocumentacionEnEstructuraPadre(IdEstructuraPadre, iIdDocumentacion)
            If Not dbtrans Is Nothing Then
                dbCmd.Transaction = dbtrans
            End If

            Call Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsEstruDoctal, "EstruDoctal")
            If dsEstruDoctal.Tables("EstruDoctal").Rows.Count > 0 Then
                BuscarIdDeTipoDocumentacionEnEstructuraPadre = dsEstruDoctal.Tables("EstruDoctal").Rows(0).Item("id_estructura")
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try


    End Function

    ''' <summary>
    ''' Has no declared return type, so it returns Object. If the first query yields Nothing, it
    ''' retries with the builder's True flag. Only a Nothing result triggers the retry, not a DBNull
    ''' value.
    ''' </summary>
    Public Function DameIdGrupoDocumentalDeEstructura(ByVal dbtrans As IDbTransaction, ByVal IdEstructura As Integer)

        Try
            Dim dbCmd As IDbCommand = dbCmdSelectIdGrupoDocumentalDeEstructura(IdEstructura)
            If Not dbtrans Is Nothing Then
                dbCmd.Transaction = dbtrans
            End If

            Dim oIdGrupoDocumental As Object = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            If oIdGrupoDocumental Is Nothing Then
                dbCmd = dbCmdSelectIdGrupoDocumentalDeEstructura(IdEstructura, True)
                If Not dbtrans Is Nothing Then
                    dbCmd.Transaction = dbtrans
                End If
                oIdGrupoDocumental = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            End If
            Return oIdGrupoDocumental
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function


    '-- Devuelve el Id de la estructura que contiene ese archivo
    Public Function BuscarIdEstructuraDeNombreArchivoEnEstructuraPadre(ByVal dbtrans As IDbTransaction, ByVal IdEstructuraPadre As Integer, ByVal sNombreArchivo As String) As Integer
        ' Looks up the structure under IdEstructuraPadre that holds a file named sNombreArchivo.
        ' When several rows match, the first one wins, and with no match the result is 0.
        Dim dbCmd As IDbCommand
        Dim dsArchivos As New DataSet
        Dim iIdEstructura As Integer

        Try
            dbCmd = dbCmdSelectArchivosDeEstructuraPadre(IdEstructuraPadre, sNombreArchivo)
            If Not dbtrans Is Nothing Then
                dbCmd.Transaction = dbtrans
            End If

            Call Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsArchivos, "Archivos")
            If dsArchivos.Tables("Archivos").Rows.Count > 0 Then
                iIdEstructura = dsArchivos.Tables("Archivos").Rows(0).Item("id_estructura")
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return iIdEstructura
    End Function

    ' Busca la ultima entrega
    Friend Function BuscarUltimaEntrega(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Number
        ' Picks the previous delivery for CrearEntrega. An open delivery found by
        ' dbCmdSelectEntrega takes priority. Otherwise every delivery from DameEntregas is scanned
        ' and the one with the highest title wins.
        Dim dbCmd As IDbCommand
        Dim dsEstructuraEntregas As New DataSet
        Dim sTituloUltimaEntrega, sTituloPosibleEntrega As String
        Dim oResultado As Object
        Dim oIdUltimaEntrega As Number

        Try
            dbCmd = dbCmdSelectEntrega(iIdExpediente, iIdDocumento)
            dbCmd.Transaction = dbTrans
            Call Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsEstructuraEntregas, "Entregas")
            ' An open delivery found by dbCmdSelectEntrega wins outright. Only when there is none
            ' are all deliveries scanned for the latest title.
            If dsEstructuraEntregas.Tables("Entregas").Rows.Count > 0 Then
                ' The first lookup uses "Entregas" and this one uses "entregas".
                ' DataTableCollection falls back to a case-insensitive match, so both refer to the
                ' same table.
                oIdUltimaEntrega = New Number(dsEstructuraEntregas.Tables("entregas").Rows(0).Item("id_estructura"))
            Else
                ' DameEntregas must return a DataSet that contains a table named "Entregas",
                ' otherwise Tables("Entregas") is Nothing and .Rows throws.
                dsEstructuraEntregas = DameEntregas(dbTrans, iIdExpediente, iIdDocumento)
                If dsEstructuraEntregas.Tables("Entregas").Rows.Count > 0 Then
                    sTituloUltimaEntrega = dsEstructuraEntregas.Tables("entregas").Rows(0).Item("titulo")
                    oIdUltimaEntrega = New Number(dsEstructuraEntregas.Tables("entregas").Rows(0).Item("id_estructura"))

                    Dim x As Integer
                    ' The loop starts at row 0, which is also the starting candidate, so the first
                    ' comparison is a title against itself and changes nothing. For example, with
                    ' "ENTREGA 3", "ENTREGA 7" and "ENTREGA 5", the result is the id of "ENTREGA
                    ' 7".
                    For x = 0 To dsEstructuraEntregas.Tables("Entregas").Rows.Count - 1
                        sTituloPosibleEntrega = dsEstructuraEntregas.Tables("entregas").Rows(x).Item("titulo")
                        ' Titles with the same text and a trailing number are compared by that
                        ' number, so "ENTREGA 10" beats "ENTREGA 2".
                        If EsEntregaPosterior(sTituloPosibleEntrega, sTituloUltimaEntrega) Then
                            sTituloUltimaEntrega = dsEstructuraEntregas.Tables("entregas").Rows(x).Item("titulo")
                            oIdUltimaEntrega = New Number(dsEstructuraEntregas.Tables("entregas").Rows(x).Item("id_estructura"))
                        End If
                    Next
                Else
                    ' An empty Number is returned instead of Nothing, so callers can call
                    ' IsNothing without a null check.
                    oIdUltimaEntrega = New Number(CObj(Nothing))
                End If
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return oIdUltimaEntrega
    End Function


    ''' <summary>
    ''' Returns the scalar from dbCmdSelectUltimaEntrega converted to Integer. A Nothing result
    ''' becomes 0.
    ''' </summary>
    Friend Function BuscarIdUltimaEntrega(ByVal dbTrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Try
            Dim dbCmd As IDbCommand
            Dim iIdUltimaEntrega As Integer
            dbCmd = dbCmdSelectUltimaEntrega(iIdExpediente, iIdDocumento)
            dbCmd.Transaction = dbTrans
            iIdUltimaEntrega = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            Return iIdUltimaEntrega
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the latest delivery's title, not its id, and runs without a transaction. If no row
    ''' is found, the title stays Nothing and Nothing is returned.
    ''' </summary>
    Public Function BuscarUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String
        Dim dbCmd As IDbCommand
        Dim dsEstructuraEntregas As New DataSet
        Dim sTituloUltimaEntrega, sTituloPosibleEntrega As String
        Dim oResultado As Object
        Dim oIdUltimaEntrega As Number

        Try
            ' Buscamos si hay alguna entrega abierta
            dbCmd = dbCmdSelectEntrega(iIdExpediente, iIdDocumento)
            ' Both queries fill the same "Entregas" table, first with the open delivery and then
            ' with all deliveries, and the scan below runs over whatever rows that table then
            ' holds.
            Call Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsEstructuraEntregas, "Entregas")
            dbCmd = dbCmdSelectTodasEntregas(iIdExpediente, iIdDocumento)
            Call Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsEstructuraEntregas, "Entregas")
            If dsEstructuraEntregas.Tables("Entregas").Rows.Count > 0 Then
                sTituloUltimaEntrega = dsEstructuraEntregas.Tables("entregas").Rows(0).Item("titulo")
                oIdUltimaEntrega = New Number(dsEstructuraEntregas.Tables("entregas").Rows(0).Item("id_estructura"))

                Dim x As Integer
                For x = 0 To dsEstructuraEntregas.Tables("Entregas").Rows.Count - 1
                    sTituloPosibleEntrega = dsEstructuraEntregas.Tables("entregas").Rows(x).Item("titulo")
                    ' Rows titled exactly "ENTREGA" are never chosen during the scan. Row 0 still
                    ' becomes the starting candidate, even when its title is exactly "ENTREGA".
                    If String.Compare(sTituloPosibleEntrega, "ENTREGA") <> 0 Then
                        ' For example, with "ENTREGA", "ENTREGA 3" and "ENTREGA 1": "ENTREGA 3"
                        ' replaces "ENTREGA" because their bases differ ("ENTREGA " and "ENTREGA")
                        ' and the plain string comparison ranks the longer title higher. Then
                        ' "ENTREGA 1" loses because 1 < 3.
                        If EsEntregaPosterior(sTituloPosibleEntrega, sTituloUltimaEntrega) Then
                            sTituloUltimaEntrega = dsEstructuraEntregas.Tables("entregas").Rows(x).Item("titulo")
                            oIdUltimaEntrega = New Number(dsEstructuraEntregas.Tables("entregas").Rows(x).Item("id_estructura"))
                        End If
                    End If
                Next
            Else
                oIdUltimaEntrega = New Number(CObj(Nothing))
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return sTituloUltimaEntrega
    End Function

    ''' <summary>
    ''' Passes Nothing as the transaction, so the lookup runs outside any transaction. The array is
    ''' passed ByRef, so any replacement made by the called overload reaches the caller.
    ''' </summary>
    Public Sub BuscarUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByRef sIdentificadorNombreUltimaEntrega() As Object)
        Try
            BuscarUltimaEntrega(Nothing, iIdExpediente, iIdDocumento, sIdentificadorNombreUltimaEntrega)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when sTitulo should be ranked after sTituloActual. When both titles share the
    ''' same text and each ends in digits, the numbers decide. Otherwise a plain string comparison
    ''' decides.
    ''' </summary>
    Private Function EsEntregaPosterior(ByVal sTitulo As String, ByVal sTituloActual As String) As Boolean
        ' Only trailing digits are stripped, so "ENTREGA 12" gives the base "ENTREGA " and the
        ' number "12". A title that ends in a non-digit keeps its full length.
        Dim sBase As String = sTitulo.TrimEnd("0123456789".ToCharArray())
        Dim sBaseActual As String = sTituloActual.TrimEnd("0123456789".ToCharArray())
        ' The two length checks require both titles to end in digits. If one has no number, the
        ' numeric path is skipped even when the texts match.
        If sBase = sBaseActual AndAlso sBase.Length < sTitulo.Length AndAlso sBaseActual.Length < sTituloActual.Length Then
            ' Each suffix holds only digits, so the parse succeeds. For example, "ENTREGA 10"
            ' against "ENTREGA 9" compares 10 > 9 and returns True, where a string comparison
            ' would have ranked "9" higher.
            Return Decimal.Parse(sTitulo.Substring(sBase.Length)) > Decimal.Parse(sTituloActual.Substring(sBaseActual.Length))
        End If
        ' Falls back to VB string comparison, which follows the Option Compare setting. So
        ' "ENTREGA 3" ranks after "ENTREGA" because it is longer with the same prefix.
        Return sTitulo > sTituloActual
    End Function

End Class
