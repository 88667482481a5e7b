' Builds PDF compendiums of a case file's documents by merging source PDFs with iTextSharp's
' PdfCopy and adding bookmarks for folders and files. GenerarCompendioCFO reads the file list from
' the DBCentral database. It writes either a merged PDF or a zip to disk, returns its bytes and
' deletes the file. GenerarCompendioParaRevisar walks the child folder structures listed in the
' database, mirrors them on disk as bookmarks, and puts an error or empty-delivery page in place
' of invalid, protected or missing content. The two AnadirCarpetaCompendio helpers add one
' folder's rows from a prepared DataTable to a compendium the caller has already opened. Errors
' are written to the log once and surfaced as LogSavedException.
Imports System
Imports System.Configuration
Imports System.IO
Imports Generic
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Web.Configuration
Imports System.Web.Services.Protocols
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports system.web
Imports Generic.Reports
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.Security.Cryptography
Imports Generic.Resources
Imports System.Web.Configuration.WebConfigurationManager
Imports System.Web.HttpContext
Imports System.IO.Path
Imports SolteVan.ComponentesDeServidor.Consultas
Imports SolteVan.ComponentesDeServidor.ConsultasConfiguracionRegDoc
Imports SolteVan.ComponentesDeServidor.Paralelizacion
Imports SolteVan.ComponentesDeServidor.ConsultasControlGPG
Imports SolteVan.ComponentesDeServidor.ConsultasControlGPG.Constantes
Imports SolteVan.ComponentesDeServidor.AutenticacionControlGPG
Imports ZipForge
Imports System.Net.Mail
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Web.Script.Serialization
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.WorkFlowClasses

Partial Public Class PdfManager
    Inherits MarshalByRefObject

#Region "funcions que verifican documento"
    ''' <summary>
    ''' Fills one DataSet with the tables Expediente, Documento, Direcciones and Colegiados, in that
    ''' order. The Colegiados query takes Id_Objeto_Unico_Avisable from the first Documento row, so
    ''' Documento must return at least one row. Otherwise Rows(0) throws, and the error is logged
    ''' and rethrown as LogSavedException.
    ''' </summary>
    Private Function GetDatosDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            ' Assigning to the function name makes it the result variable, and each
            ' GetDataSetFromQuery call below adds its named table to it.
            GetDatosDiligencia = New DataSet
            Dim idCmd As IDbCommand

            'Expediente
            idCmd = Consultas.dbCmdSelectExpedientes(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(idCmd, GetDatosDiligencia, "Expediente")

            'Documento
            idCmd = Consultas.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(idCmd, GetDatosDiligencia, "Documento")

            'Direcciones
            idCmd = SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(iIdExpediente, 2)
            Database.Item("DBCentral").GetDataSetFromQuery(idCmd, GetDatosDiligencia, "Direcciones")

            'Destinatarios
            idCmd = Consultas.dbCmdSelectXMLColegiadosDocumento(GetDatosDiligencia.Tables("Documento").Rows(0).Item("Id_Objeto_Unico_Avisable"))
            Database.Item("DBCentral").GetDataSetFromQuery(idCmd, GetDatosDiligencia, "Colegiados")

            Return GetDatosDiligencia

        Catch ex1 As LogSavedException
            ' A LogSavedException has already been logged and is passed on unchanged. Any other
            ' exception is written to the log file and replaced, so each error is logged only once
            ' up the call chain.
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
#End Region

#Region "Métodos publicos"

#End Region

#Region "Generar Compendio"

    ''' <summary>
    ''' Fixes bParaCoaats to False, so callers of this overload always get the merged PDF and never
    ''' the zip.
    ''' </summary>
    Friend Function GenerarCompendioCFO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Byte()
        Try
            Return GenerarCompendioCFO(iIdExpediente, iIdDocumento, False)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the bytes of a merged PDF, or of a zip when bParaCoaats is set and the document has
    ''' no physical treatment. It returns Nothing when the query finds no rows or when closing the
    ''' PDF fails. The Document and copy assigned here are instance members, not locals.
    ''' </summary>
    Friend Function GenerarCompendioCFO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bParaCoaats As Boolean) As Byte()
        Dim sRutaCarpetaDestino As String
        Dim dtCFOArchivos As DataSet
        Dim idCmd As IDbCommand, sRutaArchivoDestino As String, sRutaDocumentacionDocumento As String, sFicheroAnexo As String
        Dim drCFOArchivos As DataRow, ExpedienteClass As Expediente
        Dim bytesCompendio As Byte() = Nothing, sDirectorioDocumentacion As String, sRutaArchivo As String
        Dim outline As PdfOutline
        Dim arrRutas As ArrayList

        Dim ZipMng As Generic.ServiceComponents.ZipManager
        Dim DocLogic = New Documento
        Dim fsDestino As FileStream = Nothing
        Try

            dtCFOArchivos = New DataSet
            ' "And" does not short-circuit, so iDameIdTituloDocumento is queried even when
            ' bParaCoaats is False. Only the combination of title 95 and bParaCoaats selects the
            ' CFO category and Indice file type. Every other case lists the Documento category's
            ' CFO files.
            If DocLogic.iDameIdTituloDocumento(iIdExpediente, iIdDocumento) = 95 And bParaCoaats Then
                idCmd = Consultas.dbCmdSelectArchivosCategorias(iIdExpediente, iIdDocumento, SolteVan.ComponentesDeServidor.Constantes.TiposCategoriasArchivos.CFO, SolteVan.ComponentesDeServidor.Constantes.TiposArchivosCFO.Indice)
                Database.Item("DBCentral").GetDataSetFromQuery(idCmd, dtCFOArchivos, "CFOArchivos")
                ' Both queries rename id_tipo_archivo the same way, so the loops below can read
                ' Id_Tipo_Archivo_CFO whichever branch ran. A result without that column throws
                ' and ends up as LogSavedException.
                dtCFOArchivos.Tables("CFOArchivos").Columns("id_tipo_archivo").ColumnName = "Id_Tipo_Archivo_CFO"
            Else
                idCmd = Consultas.dbCmdSelectArchivosCategorias(iIdExpediente, iIdDocumento, SolteVan.ComponentesDeServidor.Constantes.CategoriasArchivos.Documento, SolteVan.ComponentesDeServidor.Constantes.TiposCategoriasArchivos.CFO)
                Database.Item("DBCentral").GetDataSetFromQuery(idCmd, dtCFOArchivos, "CFOArchivos")
                dtCFOArchivos.Tables("CFOArchivos").Columns("id_tipo_archivo").ColumnName = "Id_Tipo_Archivo_CFO"
            End If

            ' When there are no rows nothing is written, and the method returns the initial
            ' Nothing in bytesCompendio.
            If Not dtCFOArchivos Is Nothing AndAlso dtCFOArchivos.Tables.Count > 0 AndAlso dtCFOArchivos.Tables(0).Rows.Count > 0 Then

                sDirectorioDocumentacion = ConfigurationSettings.AppSettings.Get("DirectorioDocumentacionCFO")
                sRutaDocumentacionDocumento = ConfigurationSettings.AppSettings.Get("DocumentacionDocumentos")

                ExpedienteClass = New Expediente
                sFicheroAnexo = Path.Combine(ExpedienteClass.DameExpedienteCodigo(iIdExpediente), iIdDocumento)
                sRutaCarpetaDestino = Path.Combine(sRutaDocumentacionDocumento, sFicheroAnexo)
                sRutaCarpetaDestino = Path.Combine(sRutaCarpetaDestino, sDirectorioDocumentacion)
                If Not Directory.Exists(sRutaCarpetaDestino) Then Directory.CreateDirectory(sRutaCarpetaDestino)

                ' The workflow id this query returns names both the temporary PDF and the zip. The
                ' command is executed separately in each branch.
                idCmd = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
                ' "Or" does not short-circuit either, so ComprobarTratamientoFisicoDocumento
                ' always runs. The PDF is built unless the call is for Coaats and the document has
                ' no physical treatment, in which case a zip is built.
                If Not bParaCoaats Or DocLogic.ComprobarTratamientoFisicoDocumento(iIdExpediente, iIdDocumento) Then
                    sRutaArchivoDestino = Path.Combine(sRutaCarpetaDestino, Database.Item("DBCentral").GetScalarFromQuery(idCmd) & ".pdf")

                    If File.Exists(sRutaArchivoDestino) = True Then
                        File.Delete(sRutaArchivoDestino)
                    End If


                    ' PdfCopy imports each page at its own size, so A4 here does not resize the
                    ' merged pages.
                    Documento = New Document(PageSize.A4)
                    fsDestino = New FileStream(sRutaArchivoDestino, FileMode.Create)
                    copy = New PdfCopy(Documento, fsDestino)
                    Documento.Open()
                    ' Holds the combined paths already seen, so a path listed in several rows is
                    ' merged only once. A path is recorded before its existence is checked, so a
                    ' missing path is also only checked once.
                    arrRutas = New ArrayList
                    For Each drCFOArchivos In dtCFOArchivos.Tables(0).Rows

                        ' Rows of type Coletivos are left out, both here and in the zip branch.
                        If drCFOArchivos("Id_Tipo_Archivo_CFO") <> SolteVan.ComponentesDeServidor.Constantes.TiposArchivosCFO.Coletivos Then
                            sRutaArchivo = Path.Combine(sRutaDocumentacionDocumento, drCFOArchivos("Ruta"))

                            If Not arrRutas.Contains(sRutaArchivo) Then
                                arrRutas.Add(sRutaArchivo)
                                If System.IO.File.Exists(sRutaArchivo) Then
                                    ' Only existing, valid, unprotected files add pages. The
                                    ' others are skipped without any bookmark or placeholder page,
                                    ' unlike in GenerarCompendioParaRevisar.
                                    If ArchivoValido(sRutaArchivo) Then
                                        If Not ArchivoProtegido(sRutaArchivo) Then
                                            AñadirPaginas(sRutaArchivo)
                                        End If
                                    End If
                                End If
                            Else
                                'no añado una carpeta repetida
                            End If

                        End If
                    Next

                    Try
                        ' The Document must be closed before the PdfCopy. If closing fails, for
                        ' example when no page was added, the temporary file is deleted and the
                        ' method returns Nothing instead of raising a logged exception. The served
                        ' iTextSharp leaves fsDestino open, so it is closed before the file is read.
                        Documento.Close()
                        copy.Close()
                        fsDestino.Close()
                    Catch ex3 As Exception
                        fsDestino.Close()
                        If File.Exists(sRutaArchivoDestino) Then
                            File.Delete(sRutaArchivoDestino)
                        End If
                        Return Nothing
                    End Try

                    ' The closed file is read into the returned array and then deleted, so no PDF
                    ' stays in the destination folder.
                    bytesCompendio = GetBytesFromPdf(sRutaArchivoDestino)

                    If File.Exists(sRutaArchivoDestino) Then
                        File.Delete(sRutaArchivoDestino)
                    End If

                Else
                    'Luamos que es coaats y hay que pasar un zip.
                    'creamos el zip
                    Dim sNombreZip As String
                    ' The zip goes directly into DocumentacionDocumentos, not the CFO folder
                    ' created above. A workflow id of 12, for example, gives ArchivosCfo12.zip.
                    sNombreZip = Path.Combine(sRutaDocumentacionDocumento, "ArchivosCfo" & Database.Item("DBCentral").GetScalarFromQuery(idCmd).ToString & ".zip")
                    ' Unless the document is in the PreparadoParaRetirar state, the zip holds
                    ' exactly the queried rows. In that state EstructuraDocumental builds the zip
                    ' at the same path instead.
                    If Not DocLogic.ComprobarEstados(iIdExpediente, iIdDocumento, Constantes.EstadosDocumento.PreparadoParaRetirar) Then

                        ZipMng = New Generic.ServiceComponents.ZipManager
                        ZipMng.CreateZipFile(sNombreZip)

                        For Each drCFOArchivos In dtCFOArchivos.Tables(0).Rows
                            If drCFOArchivos("Id_Tipo_Archivo_CFO") <> SolteVan.ComponentesDeServidor.Constantes.TiposArchivosCFO.Coletivos Then

                                ' Unlike the PDF branch, this loop does not skip duplicate or
                                ' missing paths. Each listed path is handed to the zip manager as
                                ' it is.
                                sRutaArchivo = Path.Combine(sRutaDocumentacionDocumento, drCFOArchivos("Ruta"))
                                ZipMng.AddFileToCurrentZip(sRutaArchivo)
                            End If
                        Next
                        ZipMng.CloseCurrentZipFile()
                    Else
                        Dim EstructuraDocLogic As New EstructuraDocumental
                        EstructuraDocLogic.GenerarZipEstructuraDocumental(iIdExpediente, iIdDocumento, sNombreZip)
                    End If

                    ' The zip is read back through the same byte reader as the PDF and then
                    ' deleted, so only the array remains.
                    bytesCompendio = GetBytesFromPdf(sNombreZip)

                    'borramos el zip.
                    If File.Exists(sNombreZip) Then
                        File.Delete(sNombreZip)
                    End If
                End If

            End If

            Return bytesCompendio
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            DocLogic = Nothing
            ' Also releases the stream when an exception happens between opening it and the
            ' explicit Close. Closing a FileStream that is already closed has no effect.
            If fsDestino IsNot Nothing Then
                fsDestino.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes the compendium to sRutaCompendio\&lt;last segment of sPath&gt;.pdf and returns
    ''' nothing. Files for which ArchivoVerificado is true are left out, and the rest are bookmarked
    ''' by folder and subfolder.
    ''' </summary>
    Friend Sub GenerarCompendioParaRevisar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer,
                                           ByVal iIdEstructuraEntrega As Integer, ByVal sDoc As String,
                                           ByVal sPath As String, ByVal sRutaCompendio As String,
                                           Optional ByVal bComprobarRevisado As Boolean = True)

        Dim sFicheroAnexo As String
        Dim fsCompendio As FileStream = Nothing
        Try
            getDatosConfig(iIdExpediente, iIdDocumento)
            Dim directorio As DirectoryInfo
            Dim directorio2 As DirectoryInfo
            Dim archivo As FileSystemInfo
            Dim nombreArchivoFinal As String
            ' haArchivos covers the whole compendium and decides the final empty page. hayArchivos
            ' is reset for each folder and subfolder and decides their own empty pages.
            Dim haArchivos As Boolean = False 'variable que me controla si me para el compendio si no hay archivos
            Dim dsArchivos As DataSet
            If Not Directory.Exists(sRutaCompendio) Then
                Directory.CreateDirectory(sRutaCompendio)
            End If
            Dim hayArchivos As Boolean 'esta variable controla que si hay carpeta con archivos, no se añada "carpeta vacia"
            dsArchivos = New DataSet
            ' The top-level folders are the child structures of the delivery structure. The table
            ' is later read as "carpetas", which still works because DataSet table lookup ignores
            ' case when the name is unique.
            Database.Item("DBCentral").GetDataSetFromQuery(ConsultasEstructuras.dbCmdSelectEstructurasHijas(iIdEstructuraEntrega, True), dsArchivos, "Carpetas")
            Dim nombreCarpetaActual As String
            Dim nombreSubcarpetaActual As String
            ' This local Document hides the instance member of the same name, while copy below is
            ' still the instance member.
            Dim Documento As New Document(PageSize.A4)
            ' Takes the text after the last backslash. For example, "C:\Est\EXP1\DOC" gives "DOC"
            ' and the file DOC.pdf; a path without any backslash is used whole.
            sFicheroAnexo = sPath.Substring(sPath.LastIndexOf("\") + 1)
            nombreArchivoFinal = sFicheroAnexo & ".pdf"
            fsCompendio = New FileStream(System.IO.Path.Combine(sRutaCompendio, nombreArchivoFinal), FileMode.Create)
            copy = New PdfCopy(Documento, fsCompendio)
            ' Makes the viewer open with the bookmark panel shown.
            copy.ViewerPreferences = PdfWriter.PageModeUseOutlines
            Documento.Open()

            'Comentar las siguientes lineas para no crear el marcador inicial con el nombre del expediente
            AñadirMarcador(Nothing, sDoc, BaseColor.BLACK, 1, False)
            'ahora ya no se le añade una carpeta "documentacion" al inicio
            'sino que se busca en la base de datos

            Dim Carpeta, Subcarpeta As Integer
            For Carpeta = 0 To dsArchivos.Tables("carpetas").Rows.Count - 1
                nombreCarpetaActual = dsArchivos.Tables("carpetas").Rows(Carpeta).Item("titulo")
                ' Folder names come from the database titles. A folder missing on disk is skipped
                ' completely and gets no bookmark.
                directorio = New DirectoryInfo(Path.Combine(sPath, nombreCarpetaActual))

                If Directory.Exists(directorio.FullName) Then
                    Dim outlineCarpeta As PdfOutline
                    outlineCarpeta = AñadirMarcador(Nothing, nombreCarpetaActual, BaseColor.BLACK, 1, False)
                    hayArchivos = False
                    ' Only .pdf entries directly inside the folder are listed; subfolders are
                    ' handled below from the database.
                    For Each archivo In directorio.GetFileSystemInfos("*.pdf")
                        ' Removes m_sRutaEstructuraDocumental and its separator to get a path
                        ' relative to the document structure. For example, root "D:\ED" (5
                        ' characters) and file "D:\ED\A\x.pdf" give "A\x.pdf". The file must lie
                        ' under that root.
                        nombreArchivoFinal = archivo.FullName.Remove(0, Me.m_sRutaEstructuraDocumental.Length + 1)
                        ' Files for which ArchivoVerificado returns true are skipped and do not
                        ' count toward either flag.
                        If Not ArchivoVerificado(bComprobarRevisado, nombreArchivoFinal) Then
                            haArchivos = True
                            hayArchivos = True

                            If ArchivoValido(archivo.FullName) Then
                                ' Protected or invalid files get a red bookmark with a suffix and
                                ' the pages of the error file, so the reader still sees a
                                ' placeholder in that position.
                                If ArchivoProtegido(archivo.FullName) Then
                                    nombreArchivoFinal = archivo.FullName.Substring(archivo.FullName.LastIndexOf("\") + 1) & TEXTO_ARCHIVO_PROTEGIDO
                                    AñadirMarcador(outlineCarpeta, nombreArchivoFinal, BaseColor.RED, 0, False)
                                    AñadirPaginas(Me.m_sRutaArchivoError)
                                Else
                                    nombreArchivoFinal = archivo.FullName.Substring(archivo.FullName.LastIndexOf("\") + 1)
                                    AñadirMarcador(outlineCarpeta, nombreArchivoFinal, BaseColor.BLACK, 0, False)
                                    AñadirPaginas(archivo.FullName)
                                End If
                            Else
                                nombreArchivoFinal = archivo.FullName.Substring(archivo.FullName.LastIndexOf("\") + 1) & TEXTO_ARCHIVO_NO_VALIDO
                                AñadirMarcador(outlineCarpeta, nombreArchivoFinal, BaseColor.RED, 0, False)
                                AñadirPaginas(Me.m_sRutaArchivoError)
                            End If
                        End If
                    Next

                    ' Subfolders are read only when the folder has at least one subdirectory on
                    ' disk. Their list comes from the database into a table named by the folder
                    ' id; for example, folder 40 gives the table "Carpetas_40" in the same
                    ' DataSet.
                    If directorio.GetDirectories.GetLength(0) > 0 Then
                        Dim sNombre As String
                        sNombre = "Carpetas_" & dsArchivos.Tables("carpetas").Rows(Carpeta).Item("id_estructura")

                        Database.Item("DBCentral").GetDataSetFromQuery(ConsultasEstructuras.dbCmdSelectEstructurasHijas(dsArchivos.Tables("carpetas").Rows(Carpeta).Item("id_estructura"), True), dsArchivos, sNombre)
                        For Subcarpeta = 0 To dsArchivos.Tables(sNombre).Rows.Count - 1
                            nombreSubcarpetaActual = dsArchivos.Tables(sNombre).Rows(Subcarpeta).Item("titulo")
                            ' Built by string concatenation, which gives the same path as
                            ' Path.Combine here because the segments carry no separators.
                            directorio2 = New DirectoryInfo((sPath & "\" & nombreCarpetaActual & "\" & nombreSubcarpetaActual))
                            If Directory.Exists(directorio2.FullName) Then
                                Dim outlineSubcarpeta As PdfOutline
                                outlineSubcarpeta = AñadirMarcador(outlineCarpeta, nombreSubcarpetaActual, BaseColor.BLACK, 1, False)
                                hayArchivos = False
                                For Each archivo In directorio2.GetFileSystemInfos("*.pdf")
                                    If Not ArchivoVerificado(bComprobarRevisado, archivo.FullName.Remove(0, Me.m_sRutaEstructuraDocumental.Length + 1)) Then
                                        haArchivos = True
                                        hayArchivos = True
                                        If ArchivoValido(archivo.FullName) Then
                                            If ArchivoProtegido(archivo.FullName) Then
                                                nombreArchivoFinal = archivo.FullName.Substring(archivo.FullName.LastIndexOf("\") + 1) & TEXTO_ARCHIVO_PROTEGIDO
                                                AñadirMarcador(outlineSubcarpeta, nombreArchivoFinal, BaseColor.RED, 0, False)
                                                AñadirPaginas(Me.m_sRutaArchivoError)
                                            Else
                                                nombreArchivoFinal = archivo.FullName.Substring(archivo.FullName.LastIndexOf("\") + 1)
                                                AñadirMarcador(outlineSubcarpeta, nombreArchivoFinal, BaseColor.BLACK, 0, False)
                                                AñadirPaginas(archivo.FullName)
                                            End If
                                        Else
                                            nombreArchivoFinal = archivo.FullName.Substring(archivo.FullName.LastIndexOf("\") + 1) & TEXTO_ARCHIVO_NO_VALIDO
                                            AñadirMarcador(outlineSubcarpeta, nombreArchivoFinal, BaseColor.RED, 0, False)
                                            AñadirPaginas(Me.m_sRutaArchivoError)
                                        End If
                                    End If
                                Next
                                ' A subfolder with no included PDFs gets a red bookmark and the
                                ' empty-delivery pages.
                                If Not hayArchivos Then
                                    AñadirMarcador(outlineSubcarpeta, TEXTO_ENTREGA_VACIA, BaseColor.RED, 0, False)
                                    AñadirPaginas(Me.m_sRutaArchivoEntregaVacia)
                                End If
                            End If
                        Next
                    Else
                        ' This empty marker is only added for folders without subdirectories. A
                        ' folder that has subdirectories but no files of its own gets none.
                        If Not hayArchivos Then
                            AñadirMarcador(outlineCarpeta, TEXTO_ENTREGA_VACIA, BaseColor.RED, 0, False)
                            AñadirPaginas(Me.m_sRutaArchivoEntregaVacia)
                        End If
                    End If
                End If
            Next
            ' Set when no folder contributed any file, so the compendium still has a page and an
            ' explanation.
            If Not haArchivos Then
                AñadirMarcador(Nothing, TEXTO_ENTREGA_VACIA, BaseColor.RED, 0, False)
                AñadirPaginas(Me.m_sRutaArchivoEntregaVacia)
            End If
            ' The Document is closed before the PdfCopy. Unlike GenerarCompendioCFO, a failure
            ' here is logged and raised instead of returning.
            Documento.Close()
            copy.Close()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The stream is closed even on failure, and any partly written compendium file is left
            ' in sRutaCompendio.
            If fsCompendio IsNot Nothing Then
                fsCompendio.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Selects rows of structure type 4 under the given folder. When bExcluidos is False and the
    ''' folder is 15, the filter is "Id_Tipo_Estructura = 4 AND Fecha_Final IS NULL AND
    ''' Id_Estructura_Padre = 15". When bExcluidos is True, the rows must have a Fecha_Final and
    ''' Id_Tipo_Accion 2.
    ''' </summary>
    Private Sub AnadirCarpetaCompendio(ByVal dtDatos As DataTable, ByVal dRowCarpeta As DataRow, ByVal marcadorRaiz As PdfOutline, ByVal bComprobarRevisado As Boolean, ByVal bExcluidos As Boolean, ByRef bHayArchivosCarpeta As Boolean, ByVal bUltimaCarpeta As Boolean)
        Try
            Dim drArchivos As DataRow()
            Dim drArchivo As DataRow
            Dim colorArchivo As BaseColor
            Dim sRutaArchivo As String
            Dim sMensaje As String

            'Buscamos los archivos con firma 
            drArchivos = dtDatos.Select("Id_Tipo_Estructura = 4 AND Fecha_Final " & IIf(bExcluidos, "NOT IS NULL AND Id_Tipo_Accion = 2", "IS NULL") & " AND Id_Estructura_Padre = " & dRowCarpeta("Id_Estructura"))

            ' An empty folder adds the empty-delivery pages only when it is the last folder, and
            ' it adds no bookmark and leaves bHayArchivosCarpeta untouched.
            If drArchivos.Length = 0 Then
                If bUltimaCarpeta Then
                    AñadirPaginas(Me.m_sRutaArchivoEntregaVacia)
                End If
            End If
            For Each drArchivo In drArchivos
                If Not ArchivoVerificado(bComprobarRevisado, drArchivo) Then
                    ' The ByRef flag is only ever set to True, so it builds up across calls until
                    ' the caller resets it.
                    bHayArchivosCarpeta = True
                    sRutaArchivo = Path.Combine(Me.m_sRutaEstructuraDocumental, drArchivo.Item("Ruta"))

                    If ArchivoValido(sRutaArchivo) Then
                        ' A protected file gets the error page only when its Proteccion column is
                        ' DBNull. Otherwise it is merged normally through the row overload of
                        ' AñadirPaginas, with the color chosen by GetColorArchivo.
                        If ArchivoProtegido(sRutaArchivo) AndAlso drArchivo.Item("Proteccion") Is DBNull.Value Then
                            sMensaje = drArchivo("Nombre_Archivo") & TEXTO_ARCHIVO_PROTEGIDO
                            AñadirMarcador(marcadorRaiz, sMensaje, BaseColor.RED, 0, False)
                            AñadirPaginas(Me.m_sRutaArchivoError)
                        Else
                            sMensaje = drArchivo("Nombre_Archivo")
                            colorArchivo = GetColorArchivo(drArchivo)
                            AñadirMarcador(marcadorRaiz, sMensaje, colorArchivo, 0, False)
                            AñadirPaginas(drArchivo, colorArchivo)
                        End If
                    Else
                        'No es valido
                        sMensaje = drArchivo("Nombre_Archivo") & TEXTO_ARCHIVO_NO_VALIDO
                        AñadirMarcador(marcadorRaiz, sMensaje, BaseColor.RED, 0, False)
                        AñadirPaginas(Me.m_sRutaArchivoError)
                    End If
                End If
            Next drArchivo
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Rows are sorted by nombre_archivo. sFiltroEstructuras is appended right after the folder id,
    ''' so it must begin with a space and an operator, for example " AND Id_Archivo &lt;&gt; 3".
    ''' </summary>
    Private Sub AnadirCarpetaCompendioCE(ByVal dtDatos As DataTable, ByVal dRowCarpeta As DataRow, ByVal marcadorRaiz As iTextSharp.text.pdf.PdfOutline,
                                         ByVal sCodigoDocumento As String, ByRef bHayArchivosCarpeta As Boolean, Optional ByVal sFiltroEstructuras As String = "")
        Dim drArchivos As DataRow()
        Dim drArchivo As DataRow
        Dim sRutaArchivo As String
        Dim sRutaAlmacenArchivo As String = ""
        Dim sRutaRelativaArchivo As String
        Dim nombreArchivoFinal As String
        Dim sClaveDecodificacionSegura As String
        Dim EstructuraDocLogic As New EstructuraDocumental
        Dim colorArchivo As BaseColor
        Try
            'Buscamos los archivos con firma 
            drArchivos = dtDatos.Select("Id_Tipo_Estructura = 4 AND Fecha_Final IS NULL AND Id_Estructura_Padre = " & dRowCarpeta("Id_Estructura") & sFiltroEstructuras, "nombre_archivo")

            For Each drArchivo In drArchivos
                ' When the folder's id_documentacion is -1, only the row named
                ' m_sNombreArchivoIndice is included. Otherwise every selected row is included.
                If (Not dRowCarpeta("id_documentacion") = -1) OrElse (dRowCarpeta("id_documentacion") = -1 AndAlso drArchivo("Nombre_Archivo") = m_sNombreArchivoIndice) Then
                    bHayArchivosCarpeta = True
                    ' The store path is looked up once, from the first included row's id_archivo,
                    ' and then used for every later file in the folder.
                    If sRutaAlmacenArchivo = "" Then
                        sRutaAlmacenArchivo = EstructuraDocLogic.DamerutaAlmacenArchivo(drArchivo("id_archivo"))
                    End If
                    ' On later rows the value is already rooted when m_sRutaEstructuraDocumental
                    ' is. Path.Combine then returns it unchanged, so the path does not grow.
                    sRutaAlmacenArchivo = Path.Combine(Me.m_sRutaEstructuraDocumental, sRutaAlmacenArchivo)
                    sRutaArchivo = Path.Combine(sRutaAlmacenArchivo, drArchivo("Ruta"))
                    nombreArchivoFinal = drArchivo("Nombre_Archivo")

                    If ArchivoValido(sRutaArchivo) Then
                        If ArchivoProtegido(sRutaArchivo) Then
                            sRutaRelativaArchivo = Path.Combine(System.Configuration.ConfigurationSettings.AppSettings.Get("RemoteDocStructPathServer"), drArchivo("Ruta"))
                            ' The unprotect key is derived from the file's Ruta and the document
                            ' code. If merging with that key fails, the error file's pages follow
                            ' the black bookmark.
                            sClaveDecodificacionSegura = CalcularClaveDesproteccion(drArchivo("Ruta"), sCodigoDocumento)
                            AñadirMarcador(marcadorRaiz, nombreArchivoFinal, BaseColor.BLACK, 0, False)
                            If Not AñadirPaginasArchivoProtegido(sRutaArchivo, sClaveDecodificacionSegura) Then
                                AñadirPaginas(Me.m_sRutaArchivoError)
                            End If
                        Else
                            AñadirMarcador(marcadorRaiz, nombreArchivoFinal, BaseColor.BLACK, 0, False)
                            AñadirPaginas(sRutaArchivo)
                        End If
                    Else
                        nombreArchivoFinal = drArchivo("Nombre_Archivo") & TEXTO_ARCHIVO_NO_VALIDO
                        AñadirMarcador(marcadorRaiz, nombreArchivoFinal, BaseColor.RED, 0, False)
                        AñadirPaginas(Me.m_sRutaArchivoError)
                    End If
                End If
            Next drArchivo

            ' Because the flag is ByRef, a True value passed in by the caller suppresses this
            ' empty marker even when this folder added nothing.
            If Not bHayArchivosCarpeta Then
                AñadirMarcador(marcadorRaiz, TEXTO_ENTREGA_VACIA, BaseColor.RED, 0, False)
                AñadirPaginas(m_sRutaArchivoEntregaVacia)
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            EstructuraDocLogic = Nothing
        End Try
    End Sub

#End Region

End Class
