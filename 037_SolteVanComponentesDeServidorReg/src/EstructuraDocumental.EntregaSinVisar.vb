' Server-side document-store operations: saving digital signatures against stored files, listing
' recent document activity, reading file bytes from inside the store's base folder, and moving
' files or whole deliveries between live and archive folders. Most public methods follow one error
' pattern: a LogSavedException is rethrown unchanged, and any other exception is written with
' SaveErrorInLogFile and replaced by a new LogSavedException, so callers receive errors that are
' already logged. Data goes through Database.Item("DBCentral") queries, and file paths are built
' from DameRutaBaseEstructuraDocumental. For unvisaed deliveries, dSetObtenerEntregasSinVisar
' supplies the rows that MoverEntregaSinVisar handles one at a time; it records each outcome in
' estructura_documental_ultimaentrega.
Imports System.IO
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports iTextSharp
Imports Generic.ServiceComponents.Comunications
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Log.Server
Imports Generic.Log.Server.LogServer
Imports System.Data.SqlClient
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports Generic.Databases.Claves
Imports Generic.Databases
Imports Generic.ServiceComponents.Text
Imports ZipForge
Imports Generic.ServiceComponents.XmlAnnotations
Imports SolteVan.ComponentesDeServidor.Comun
Imports Generic.Resources.ResourcesManager
Imports System.Data
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.KeyBusinessComponents
Imports Generic.Log
Imports System.Data.OleDb
Imports Generic.WorkFlow.Service

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject

#Region " Firmas digitales "


    ''' <summary>
    ''' Records a signature for file iIdArchivo inside the caller's transaction, so the lookup and
    ''' all inserts commit or roll back together. Returns True whenever no exception is raised.
    ''' </summary>
    Public Function WebCeGuardarFirma(ByVal dbtrans As IDbTransaction, ByVal iIdEntidad As Integer,
                                      ByVal iIdArchivo As Integer, ByVal iIdEntidadCertificadora As Integer, ByVal sNumeroSerie As String, ByVal dFechaFirma As Date, ByVal sNifEnArchivo As String, ByVal sNombreEnArchivo As String, ByVal sAutoridadCertificadoraEnArchivo As String,
                                      ByVal dtFechaInicioValidezCertificado As Date, ByVal dtFechafinValidezCertificado As Date, ByVal oAuditValues() As Object) As Boolean
        Dim oFD As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
        Dim iIdElementoFirmaNuevo As Integer
        Dim iIdInfoCertificadoEntidad As Integer
        Dim ds As DataSet
        Dim dbcmd As IDbCommand
        Dim iIdElementoFirmado As Integer
        Try
            ds = New DataSet()
            ' The file row is read in the same transaction so that rows written earlier in that
            ' transaction are visible.
            dbcmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuras(iIdArchivo)
            dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, ds, "Archivos")
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                ' A DBNull id_elemento_firmado, like a missing table, becomes -1, which means the
                ' file has no signature element yet.
                iIdElementoFirmado = IIf(ds.Tables("Archivos").Rows(0).Item("id_elemento_firmado") Is DBNull.Value, -1, ds.Tables("Archivos").Rows(0).Item("id_elemento_firmado"))
            Else
                iIdElementoFirmado = -1
            End If
            ' With no element yet, a new signature element is created and FirmarArchivo links it
            ' to the file. Otherwise the overload that takes iIdElementoFirmado adds this
            ' signature to the existing element, so the file is not linked a second time.
            If iIdElementoFirmado = -1 Then
                iIdElementoFirmaNuevo = m_oEstructuraDocBBDD.GuardarFirmaNuevaArchivo(dbtrans, iIdEntidad, iIdEntidadCertificadora, sNumeroSerie, dFechaFirma, sNifEnArchivo, sNombreEnArchivo, sAutoridadCertificadoraEnArchivo, dtFechaInicioValidezCertificado, dtFechafinValidezCertificado, iIdInfoCertificadoEntidad, oAuditValues)
                m_oEstructuraDocBBDD.FirmarArchivo(dbtrans, iIdArchivo, iIdElementoFirmaNuevo, oAuditValues)
            Else
                iIdElementoFirmaNuevo = m_oEstructuraDocBBDD.GuardarFirmaNuevaArchivo(dbtrans, iIdElementoFirmado, iIdEntidad,
                                                                                      iIdEntidadCertificadora, sNumeroSerie, dFechaFirma, sNifEnArchivo, sNombreEnArchivo, sAutoridadCertificadoraEnArchivo,
                                                                                      dtFechaInicioValidezCertificado, dtFechafinValidezCertificado, iIdInfoCertificadoEntidad, oAuditValues)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oFD = Nothing
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns one DataSet with a DocumentosRecientes table holding the owner's recent items, used
    ''' only to build an id list, and a Documentos table holding the activity for those ids,
    ''' filtered by iIdDelegacionTramite.
    ''' </summary>
    Public Function DameActividadRecienteDocumentos(ByVal pIdPropietario As Integer, ByVal iNumExpedientesRecientes As Integer, ByVal iIdDelegacionTramite As Integer) As DataSet
        Dim ds As DataSet
        Dim drFilaExps As DataRow
        Dim dbcmd As IDbCommand
        Dim sListaIdsExp As String
        Dim oArquitecto As New Arquitecto
        Dim iIdColegiado As Integer
        Dim iIdColegiadoActual As Integer

        Try
            ds = New DataSet()
            iIdColegiado = oArquitecto.GetIdColegiadoFromIdEntidad(pIdPropietario)

            iIdColegiadoActual = oArquitecto.GetIdColegiadoActualFromIdEntidad(pIdPropietario)

            Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDocumentosRecientesWebCe(oArquitecto.GetIdColegiadoActualFromIdEntidad(pIdPropietario), iNumExpedientesRecientes), ds, "DocumentosRecientes")
            ' When the entity's colegiado id differs from its current one, documents for the other
            ' id are also requested into the same DocumentosRecientes table name.
            If iIdColegiado <> iIdColegiadoActual Then
                Database.Item("DBCentral").GetDataSetFromQuery(Consultas.dbCmdSelectDocumentosRecientesWebCe(oArquitecto.GetIdColegiadoFromIdEntidad(pIdPropietario), iNumExpedientesRecientes), ds, "DocumentosRecientes")
            End If

            ' Builds a comma list of id_objeto_unico_workflow values. For example, ids 12 and 15
            ' give "12, 15, ", and dropping the last two characters leaves "12, 15". With no rows
            ' the list becomes "0", so the follow-up query always gets a non-empty id list.
            sListaIdsExp = ""
            For Each drFilaExps In ds.Tables("DocumentosRecientes").Rows
                sListaIdsExp &= drFilaExps.Item("id_objeto_unico_workflow") & ", "
            Next drFilaExps
            If sListaIdsExp <> "" Then sListaIdsExp = sListaIdsExp.Substring(0, sListaIdsExp.Length - 2) Else sListaIdsExp = "0"

            dbcmd = Consultas.dbCmdSelectActividadRecienteDocumentos(Nothing, Nothing, iIdDelegacionTramite, sListaIdsExp)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, ds, "Documentos")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oArquitecto = Nothing
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Wrapper that stamps "TorneRaWeb" as the only extra audit value. dbTransaction is never
    ''' assigned, so ActualizarOrdenEstructura is called with a Nothing transaction.
    ''' </summary>
    Public Function ActualizarOrdenEstructuraCEWeb(iIdEstructura As Integer, iOrden As Integer)
        Dim aOtrosParam(0) As Object
        aOtrosParam(0) = "TorneRaWeb"
        Dim dbTransaction As IDbTransaction
        Try
            ActualizarOrdenEstructura(dbTransaction, iIdEstructura, iOrden, aOtrosParam)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function


    ''' <summary>
    ''' Rewrites a PDF path in place so it points at the storage folder that holds that file. Paths
    ''' that are not PDFs, and files whose lookup gives an empty storage folder, are left unchanged.
    ''' </summary>
    Private Sub DameRutaEnAlmacenDeRutaArchivo(ByRef sRutaArchivo As String)
        Dim ELEMENTO_DOCUMENTAL As New EstructuraDocumental
        Dim iIdArchivo As Integer
        Dim sRutaAlmacen As String
        Dim sRutaBBDD As String
        Dim dbcmd As IDbCommand
        Dim sRuta As String
        Try
            If IOUtils.GetFileExtension(sRutaArchivo).ToLower <> ".pdf" Then Exit Sub
            ' Strips the lowercased base folder plus "\" to get the relative path in the form held
            ' in the database. For example, base "D:\Estr" and file "D:\Estr\Exp1\a.pdf" give
            ' "exp1\a.pdf". The result is lowercase.
            sRutaBBDD = sRutaArchivo.ToLower.Replace(ELEMENTO_DOCUMENTAL.DameRutaBaseEstructuraDocumental.ToLower & "\", "")
            dbcmd = ConsultasEstructuras.dbCmdSelectIdArchivoDeRuta(sRutaBBDD)
            iIdArchivo = Database.Item("DBCentral").GetScalarFromQuery(dbcmd)
            sRuta = ELEMENTO_DOCUMENTAL.DamerutaAlmacenArchivo(iIdArchivo)
            If sRuta <> "" Then
                ' The new path is base, then storage folder, then the relative path. For example,
                ' storage folder "alm3" gives "D:\Estr\alm3\exp1\a.pdf".
                sRutaArchivo = IO.Path.Combine(ELEMENTO_DOCUMENTAL.DameRutaBaseEstructuraDocumental, sRuta)
                sRutaArchivo = IO.Path.Combine(sRutaArchivo, sRutaBBDD)
            End If
        Catch ex As Exception
            SaveErrorInLogFile(ex, ex.Message)
            Throw ex
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' PDF paths are first redirected to their storage location. The containment check runs on the
    ''' final path, so a path that ends up outside the base folder raises
    ''' UnauthorizedAccessException before any file is opened.
    ''' </summary>
    Public Function GetBytesFileAlmacenArchivos(ByVal sfile As String) As Byte()
        Try
            If IOUtils.GetFileExtension(sfile).ToLower = ".pdf" Then
                DameRutaEnAlmacenDeRutaArchivo(sfile)
            End If
            If Not EstaDentroDeRutaBaseEstructuraDocumental(sfile) Then
                Throw New UnauthorizedAccessException()
            End If
            Using Stream As Stream = New FileStream(sfile, FileMode.Open, FileAccess.Read, FileShare.Read)
                ' The buffer is sized to the file length. A zero-length file gives Buffer(-1),
                ' which is an empty array.
                Dim Buffer(Stream.Length - 1) As Byte
                Stream.Read(Buffer, 0, Stream.Length)
                Return Buffer
            End Using


        Catch ex As Exception
            Throw ex

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Checks that sRuta resolves to a location under the base folder. Both paths go through
    ''' Path.GetFullPath, so ".." segments are resolved before the comparison.
    ''' </summary>
    Private Function EstaDentroDeRutaBaseEstructuraDocumental(ByVal sRuta As String) As Boolean
        Dim sBase As String = DameRutaBaseEstructuraDocumental
        ' An empty base setting falls back to the process's current directory.
        If String.IsNullOrEmpty(sBase) Then sBase = "."
        ' The base gets exactly one trailing separator so that a sibling folder sharing the prefix
        ' does not match. For example, base "C:\Docs" becomes "C:\Docs\", which accepts
        ' "C:\Docs\a.pdf" but rejects "C:\Docs2\a.pdf".
        Dim sBaseCompleta As String = Path.GetFullPath(sBase).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim sRutaCompleta As String = Path.GetFullPath(sRuta)
        ' The comparison ignores case, which matches paths whose casing was changed by the
        ' lowercasing elsewhere in this class.
        Return sRutaCompleta.StartsWith(sBaseCompleta, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns the complete-delivery documents signed after dtFechaFirma with the given
    ''' certifying-entity type, in a table named DocumentosEnvioCompletoFirmados.
    ''' </summary>
    Public Function DameDocumentosParaEnviarNuevosConArchivosConFirmasPosterioresA(ByVal dtFechaFirma As Date, ByVal iTipoEntidadCertificadora As Integer)
        Dim oDs As DataSet
        Dim dbcmd As IDbCommand
        Try

            dbcmd = Consultas.dbCmdSelectDocumentosEnvioCompletoFirmadosConToken(dtFechaFirma, iTipoEntidadCertificadora)
            oDs = New DataSet()
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, oDs, "DocumentosEnvioCompletoFirmados")
            Return oDs
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function


    ''' <summary>
    ''' Lists, for year iAno, the deliveries that MoverEntregaSinVisar handles one row at a time.
    ''' </summary>
    Public Function dSetObtenerEntregasSinVisar(ByVal iAno As Integer) As DataSet
        Dim dbcmd As IDbCommand
        Dim oDs As DataSet
        Try
            dbcmd = ConsultasEstructuras.dbCmdSelectEntregasnoUltimasVisadasenAno(iAno)
            oDs = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, oDs, "EntregaNoUltimasdeDocumentosVisados")
            Return oDs
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Moves one delivery folder from the visaed store to the unvisaed store, unless a check blocks
    ''' the move. It records movida (1 = moved or already there, 2 = not moved) and an optional
    ''' comentario, then returns the message followed by the target path. The row must supply
    ''' id_expediente, Expediente_Codigo, id_documento, titulo and id_estructura.
    ''' </summary>
    Public Function MoverEntregaSinVisar(ByVal drow As DataRow, ByVal iAno As Integer, ByVal bComprobarFirmaFicheros As Boolean) As String
        Dim sRutaRelativa As String
        Dim sRutaAlmacen As String
        Dim dbcmd As IDbCommand
        Dim dsCertificado As New DataSet
        Dim oExpediente As New Expediente
        Dim bMover As Boolean
        Dim smensaje As String
        Dim sRutaBBDD As String
        Dim sEstado As String
        Dim sRutaOrigen As String
        Try
            ' DameExpedienteAlmacen gives the expediente's storage subfolder. sRutaBBDD is
            ' Expediente_Codigo\id_documento\titulo, the relative form matched against
            ' Archivos.Ruta below.
            sRutaRelativa = oExpediente.DameExpedienteAlmacen(Nothing, drow("id_expediente"))
            sRutaAlmacen = IO.Path.Combine(DameRutaBaseEstructuraDocumental, sRutaRelativa)
            sRutaAlmacen = IO.Path.Combine(sRutaAlmacen, drow("Expediente_Codigo"))
            sRutaBBDD = IO.Path.Combine(drow("Expediente_Codigo"), drow("id_documento"))
            sRutaBBDD = IO.Path.Combine(sRutaBBDD, drow("titulo"))

            sRutaOrigen = DameRutaBaseEstructuraDocumental
            sRutaOrigen = IO.Path.Combine(sRutaOrigen, sRutaAlmacen)
            sRutaOrigen = IO.Path.Combine(sRutaOrigen, drow("id_documento").ToString)
            sRutaOrigen = IO.Path.Combine(sRutaOrigen, drow("titulo").ToString)
            bMover = True
            smensaje = ""
            ' The target path comes from the lowercased origin by replacing "estructuradocumental"
            ' with "entregassinvisar" and "almacenvisado" with "almacenentregassinVisar". For
            ' example, "d:\estructuradocumental\almacenvisado\e1\5\t" becomes
            ' "d:\entregassinvisar\almacenentregassinVisar\e1\5\t". The checks run only when the
            ' origin exists and the target does not.
            If Directory.Exists(sRutaOrigen) AndAlso Not Directory.Exists(sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar")) Then

                '**************COMPROBACION FIRMAS EN FICHEROS PDF*******************
                If bComprobarFirmaFicheros Then

                    ' The PDF signature scan applies only to years 2007 to 2014 and only when
                    ' bComprobarFirmaFicheros is set. Any failure during the scan blocks the move
                    ' instead of aborting the whole call.
                    If iAno >= 2007 And iAno < 2015 Then

                        Try

                            If ComprobarExistenFicherosConFirmaTORTAFEN(sRutaOrigen) Then
                                smensaje = "Entrega no será movida por tener firmas Colexio en pdfs "
                                LogServer.SaveEventInLogFile(smensaje & sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar"), {})
                                bMover = False
                            End If


                        Catch ex As Exception
                            bMover = False

                        End Try
                    End If
                End If

                ' Years after 2006 are blocked when an active structure (fecha_final is null) of
                ' this expediente and document holds a file whose path contains sRutaBBDD and ends
                ' in "coag\certificado.pdf". Single quotes are doubled so the path can sit inside
                ' the SQL literal.
                If iAno > 2006 Then
                    ' **************Comprobacion de certificados de visado de entrega*******

                    dbcmd = Database.Item("DBCentral").NewCommand("SELECT Ruta FROM Archivos INNER JOIN  Estructura_Documental_Archivos ON Archivos.Id_Archivo = Estructura_Documental_Archivos.Id_Archivo INNER JOIN Estructura_Documental ON Estructura_Documental_Archivos.Id_Estructura = Estructura_Documental.Id_Estructura WHERE id_expediente=" & drow("id_expediente").ToString & " And id_documento=" & drow("id_documento").ToString & " And (Archivos.Ruta Like '%" & sRutaBBDD.Replace("'", "''") & "%coag\certificado.pdf') and estructura_documental.fecha_final is null")
                    dsCertificado = New DataSet
                    Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsCertificado, "ArchivosCertificado")
                    If dsCertificado.Tables("ArchivosCertificado").Rows.Count > 0 Then
                        bMover = False
                        smensaje = "Entrega no será movida por tener certificado de visado "
                        LogServer.SaveEventInLogFile(smensaje & sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar"))
                    End If
                End If
                '************Comprobar tiene registro en archivos proteccion*************
                If iAno > 2008 Then

                    ' Years after 2008 are blocked when any Archivos_Proteccion entry points to a
                    ' file whose path starts with sRutaBBDD. When several checks fail, the last
                    ' one's message is the one stored.
                    dbcmd = Database.Item("DBCentral").NewCommand("SELECT Archivos.Ruta fROM  Archivos_Proteccion INNER JOIN   Archivos ON Archivos_Proteccion.Id_Archivo = Archivos.Id_Archivo WHERE  (Archivos.Ruta Like '" & sRutaBBDD.Replace("'", "''") & "%')")
                    dsCertificado = New DataSet
                    Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsCertificado, "ArchivosCVE")
                    If dsCertificado.Tables("ArchivosCVE").Rows.Count > 0 Then
                        bMover = False
                        smensaje = "Entrega no será movida por tener registros en archivos proteccion "
                        LogServer.SaveEventInLogFile(smensaje & sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar"))
                    End If
                End If

                If bMover Then
                    ' The origin is deleted only when it was left with no files and the target
                    ' received files, so a move that copied nothing never removes the source.
                    IOUtils.MoveDirectories(sRutaOrigen, sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar"))
                    If IOUtils.DirectoryFilesCount(sRutaOrigen) = 0 AndAlso IOUtils.DirectoryFilesCount(sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar")) > 0 Then
                        Directory.Delete(sRutaOrigen, True)
                    End If
                    LogServer.SaveEventInLogFile("Entrega movida a " & sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar"))
                    '1 si mueve, 2 si no mueve
                    smensaje = ""
                    sEstado = 1
                Else
                    sEstado = 2
                End If
                ' The status is written whether or not the move happened. The comment is written
                ' only when a blocking message exists; a successful move clears smensaje.
                dbcmd = Database.Item("DBCentral").NewCommand("update estructura_documental_ultimaentrega set movida= " & sEstado & " WHERE id_estructura=" & drow("id_estructura").ToString)
                Database.Item("DBCentral").ExecuteQuery(dbcmd)

                If smensaje <> "" Then
                    dbcmd = Database.Item("DBCentral").NewCommand("update estructura_documental_ultimaentrega set comentario='" & smensaje & "' WHERE id_estructura=" & drow("id_estructura").ToString)
                    Database.Item("DBCentral").ExecuteQuery(dbcmd)
                End If

            Else
                ' Reached when the origin is missing or the target already exists. With both
                ' missing the status is 2 and "No existe en origen"; with only the target present
                ' it is 1 and "Entrega ya movida".
                If Not Directory.Exists(sRutaOrigen) Then
                    If Not Directory.Exists(sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar")) Then
                        smensaje = "No existe en origen la entrega "
                        sEstado = 2
                    End If
                    If Directory.Exists(sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar")) Then
                        smensaje = "Entrega ya movida "
                        sEstado = 1
                    End If
                    LogServer.SaveEventInLogFile(smensaje & sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar"))

                Else
                    ' Origin and target both exist: the origin is merged into the existing target
                    ' without running the signature, certificate or protection checks, and the
                    ' status is 1.
                    IOUtils.MoveDirectories(sRutaOrigen, sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar"))
                    If IOUtils.DirectoryFilesCount(sRutaOrigen) = 0 AndAlso IOUtils.DirectoryFilesCount(sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar")) > 0 Then
                        Directory.Delete(sRutaOrigen, True)
                    End If
                    smensaje = ""
                    sEstado = 1
                    LogServer.SaveEventInLogFile("Entrega movida a" & sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar"))
                End If
                dbcmd = Database.Item("DBCentral").NewCommand("update estructura_documental_ultimaentrega set movida= " & sEstado & " WHERE id_estructura=" & drow("id_estructura").ToString)


                Database.Item("DBCentral").ExecuteQuery(dbcmd)
                If smensaje <> "" Then
                    dbcmd = Database.Item("DBCentral").NewCommand("update estructura_documental_ultimaentrega set comentario='" & smensaje & "' WHERE id_estructura=" & drow("id_estructura").ToString)
                    Database.Item("DBCentral").ExecuteQuery(dbcmd)
                End If

                dbcmd = Database.Item("DBCentral").NewCommand("update estructura_documental_ultimaentrega set movida= " & sEstado & " WHERE id_estructura=" & drow("id_estructura").ToString)
                Database.Item("DBCentral").ExecuteQuery(dbcmd)
            End If
            ' The returned text is empty for a plain move, so callers get just the target path;
            ' otherwise the reason precedes it.
            Return smensaje & sRutaOrigen.ToLower.Replace("estructuradocumental", "entregassinvisar").Replace("almacenvisado", "almacenentregassinVisar")

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns True as soon as one file qualifies. Only files in the immediate subfolders of sRuta
    ''' are examined; files directly in sRuta and deeper levels are not. A file qualifies if its
    ''' certificate table has a row with Nif 'Q1575005', or if PdfManager reports it as protected.
    ''' </summary>
    Private Function ComprobarExistenFicherosConFirmaTORTAFEN(ByVal sRuta As String) As Boolean

        Dim oCertComponet As New CertificadoTORTAFENServidor
        Dim oPdfManager As New PdfManager
        Dim sDir As String
        Dim sFil As String
        Dim bExistenFirmas As Boolean
        Dim dtFirmas As DataTable
        Try
            For Each sDir In Directory.GetDirectories(sRuta)
                For Each sFil In Directory.GetFiles(sDir)
                    dtFirmas = oCertComponet.GetCertificadosArchivoGenerico(sFil)

                    ' In VB a non-zero Rows.Count or GetLength(0) converts to True, so these
                    ' conditions test "at least one".
                    If dtFirmas.Rows.Count Then
                        If dtFirmas.Select("Nif='Q1575005'").GetLength(0) Then
                            bExistenFirmas = True

                            ' Exit For leaves only the file loop. The bExistenFirmas test after it
                            ' also ends the folder loop.
                            Exit For
                        End If
                    End If

                    ' The protection test is skipped for files under "buzon tortafen\" or "buzón
                    ' tortafen\" folders (both spellings) and for paths containing "\anexos".
                    If sFil.ToLower.IndexOf("buzon tortafen\") = -1 AndAlso sFil.ToLower.IndexOf("buzón tortafen\") = -1 AndAlso sFil.ToLower.IndexOf("\anexos") = -1 Then
                        If oPdfManager.ArchivoProtegido(sFil) Then
                            bExistenFirmas = True
                            Exit For
                        End If
                    End If

                Next
                If bExistenFirmas Then Exit For
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            oCertComponet = Nothing
            oPdfManager = Nothing
        End Try

        Return bExistenFirmas
    End Function

    ''' <summary>
    ''' Copies a live documentation file into the matching archive folder, keeping its relative
    ''' path, then deletes the original and removes any emptied parent folders. For "documentos" it
    ''' also updates the file's category row.
    ''' </summary>
    Public Function MoverArchivoDocumentacionAAlmacen(ByVal srutaCompletaArchivoActual As String, ByVal sTipoDocumentacion As String) As String
        Dim oEntidad As New Entidad
        Try
            Dim sRutaFisica As String
            Dim sRutaAlmacen As String
            Dim sRutaRelativa As String
            Dim sRutaCarpeta As String
            Dim sRutaArchivoOriginal As String
            Dim iResultado As Integer
            Dim sDirectorioNuevo As String


            sRutaFisica = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionActual")

            ' Each type maps to a pair of config keys for the live and archive roots. Any other
            ' sTipoDocumentacion leaves sRutaRelativa Nothing, so the Trim call throws and the
            ' method ends in LogSavedException.
            Select Case sTipoDocumentacion
                Case "documentos"
                    sRutaFisica = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionDocumentos")
                    sRutaAlmacen = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionAlmacenDocumentos")
                    ' The relative path is lowercase because the live path is lowercased before
                    ' the root is stripped. The archive copy is therefore created with a lowercase
                    ' relative part.
                    sRutaRelativa = srutaCompletaArchivoActual.ToLower.Replace(sRutaFisica.ToLower & "\", "")

                Case "colegiados"
                    sRutaFisica = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionColegiados")
                    sRutaAlmacen = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionAlmacenColegiados")
                    sRutaRelativa = srutaCompletaArchivoActual.ToLower.Replace(sRutaFisica.ToLower & "\", "")

                Case "registro"
                    sRutaFisica = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionRegistro")
                    sRutaAlmacen = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionAlmacenRegistro")
                    sRutaRelativa = srutaCompletaArchivoActual.ToLower.Replace(sRutaFisica.ToLower & "\", "")

            End Select


            If sRutaRelativa.Trim <> "" Then

                sRutaArchivoOriginal = IO.Path.Combine(sRutaAlmacen, sRutaRelativa)
                ' The target folder is obtained by removing the file name text, and
                ' CreateDirectory builds any missing levels. File.Copy does not overwrite, so an
                ' existing archive file makes the call fail before the original is deleted.
                sDirectorioNuevo = sRutaArchivoOriginal.Replace(IOUtils.GetFileNameFromPath(sRutaArchivoOriginal), "")
                System.IO.Directory.CreateDirectory(sDirectorioNuevo)
                File.Copy(srutaCompletaArchivoActual, sRutaArchivoOriginal)

                If sTipoDocumentacion = "documentos" Then
                    ' The category update targets the current table first. Only when it affects no
                    ' rows is the historical table tried, and a non-zero first result is logged.
                    iResultado = Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateIdAlmacenArchivosCategorias(sRutaRelativa, Enumeradores.eCategoriaDocumento.Causant_Facturas))
                    If iResultado = 0 Then
                        iResultado = Database.Item("DBCentral").ExecuteQuery(Consultas.dbCmdUpdateIdAlmacenArchivosCategoriashistorico(sRutaRelativa, Enumeradores.eCategoriaDocumento.Causant_Facturas))
                    Else
                        LogServer.SaveEventInLogFile(iResultado, {})
                    End If
                End If
                Dim sdirectorioPadre As String = srutaCompletaArchivoActual.Replace(IOUtils.GetFileNameFromPath(srutaCompletaArchivoActual), "")
                File.Delete(srutaCompletaArchivoActual)
                ' Walks up from the deleted file's folder, removing each level that has neither
                ' files nor subfolders, until the path is no longer longer than the live root. For
                ' example, root "d:\doc" and file "d:\doc\a\b\f.pdf" check "d:\doc\a\b\" and then
                ' "d:\doc\a\", and stop before "d:\doc".
                Do Until sRutaFisica.Length >= sdirectorioPadre.TrimEnd("\"c).Length

                    If Directory.Exists(sdirectorioPadre) Then
                        If Directory.GetFiles(sdirectorioPadre).Length = 0 And Directory.GetDirectories(sdirectorioPadre).Length = 0 Then
                            Directory.Delete(sdirectorioPadre)
                        End If
                    End If
                    ' Moves up one level by removing the last folder name and its trailing "\"
                    ' from the path text.
                    sdirectorioPadre = sdirectorioPadre.Replace(IOUtils.GetLastFolder(sdirectorioPadre) & "\", "")
                Loop

                ' The log line appends the category-update row count only when it is positive.
                LogServer.SaveEventInLogFile("movido:" & srutaCompletaArchivoActual & " a " & sRutaArchivoOriginal & " " & IIf(iResultado > 0, iResultado.ToString, ""))

            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        Finally

        End Try


    End Function

#End Region


End Class
