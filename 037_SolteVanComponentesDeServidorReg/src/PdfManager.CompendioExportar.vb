' Builds PDF compendiums for an expedient's documentation with iTextSharp, either one file for the
' whole delivery structure or one file per top-level folder, with a bookmark tree that mirrors the
' folder hierarchy. GenerarCompendioParaExportar walks the structure rows from GetDatosCompendio
' and creates bookmarks through AñadirMarcador. It appends pages through AñadirPaginas and
' AnadirCarpetaCompendioCE. The shared Documento and copy objects must be opened before any
' bookmark or page is added and closed afterwards. The per-file helpers copy a stored PDF to a
' temporary path, then may frame it by version type and stamp it through a web service before
' importing its pages. Every method logs unexpected errors once and rethrows them as
' LogSavedException.
Option Explicit On
Imports System.IO
Imports Generic
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports SolteVan.ComponentesDeServidor
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.Security
Imports ZipForge
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.TortafenWSEstampadorSelloNuevo

Partial Public Class PdfManager
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Label of the red bookmark added when no deliverable file ends up in a single compendium.
    ''' </summary>
    Private Const TEXTO_CARPETA_VACIA As String = "CARPETA SEN ARQUIVOS"

    ''' <summary>
    ''' Folders are rows with Id_Tipo_Estructura 1 or 2 and files are type 4. A row counts only
    ''' while Fecha_Final is null. Each direct child of iIdEstructuraEntrega is processed in turn,
    ''' and a folder produces output only when it passes the non-empty check.
    ''' </summary>
    Friend Sub GenerarCompendioParaExportar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructuraEntrega As Integer, ByVal sRutaCompendio As String, ByVal sDocTitulo As String, ByVal sCodigoDocumento As String, ByVal sCarpetaEntrega As String, Optional ByVal bGenerarCompendioPorCarpeta As Boolean = False, Optional ByVal sFiltroEstructuras As String = "", Optional ByVal bIncluirCarpetasVacias As Boolean = True)
        Dim NombreArch As Object
        Dim bExisteEntregable As Boolean
        Dim bCarpetaNoVacia As Boolean
        Dim bCarpetaEntregaNoVacia As Boolean
        Dim dt As DataTable
        Dim dRowCarpetas As DataRow
        Dim dRowCarpetasHijas As DataRow
        Dim drSubCarpetas As DataRow()
        Dim drSubSubCarpetas As DataRow()
        Dim oBmCarpeta As PdfOutline
        Dim oBmSubCarpeta As PdfOutline
        Dim oEstructuraDocumental As EstructuraDocumental
        Dim bExisteEntregableSub As Boolean
        Dim sFiltroSelectDataTable As String
        Dim oFsCompendio As FileStream = Nothing

        oEstructuraDocumental = New EstructuraDocumental()
        Try
            ' When there is no data, the method returns before any output file or stream is
            ' created.
            dt = Me.GetDatosCompendio(iIdExpediente, iIdDocumento)
            If dt Is Nothing Then
                Exit Sub
            End If

            ' These member fields are shared with the page helpers: the empty-delivery PDF is
            ' imported for empty folders, and AñadirPaginas(DataRow, ...) resolves stored files
            ' against m_sRutaEstructuraDocumental.
            m_sRutaArchivoError = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("NomePDFArquivoProtexido")
            m_sRutaArchivoEntregaVacia = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("NomePDFEntregaBaleira")
            m_sNombreArchivoIndice = oEstructuraDocumental.DameNombreIndice(iIdExpediente, iIdDocumento)

            m_sRutaEstructuraDocumental = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPath")

            If Not bGenerarCompendioPorCarpeta Then
                Documento = New Document(PageSize.A4)
                ' The file is named after the last path segment and written inside that same
                ' directory; for example, sRutaCompendio "C:\exp\E01" gives C:\exp\E01\E01.pdf.
                NombreArch = sRutaCompendio.Substring(sRutaCompendio.LastIndexOf("\") + 1) & ".pdf"
                oFsCompendio = New FileStream(Path.Combine(sRutaCompendio, NombreArch), FileMode.Create)
                copy = New PdfCopy(Documento, oFsCompendio)
                ' Makes viewers open the compendium with the bookmark panel shown.
                copy.ViewerPreferences = PdfWriter.PageModeUseOutlines
                Documento.Open()

                ' The document title becomes the first root bookmark; in per-folder mode it is
                ' added again to each file.
                AñadirMarcador(Nothing, sDocTitulo, BaseColor.BLACK, 1)
            End If

            If sFiltroEstructuras <> "" Then
                ' Turns a comma list into a DataTable.Select clause; for example, "3,7" becomes "
                ' and Id_Estructura in (3,7)". An empty value adds no condition.
                sFiltroEstructuras = " and Id_Estructura in (" & sFiltroEstructuras & ")"
            End If
            ' A negative parent id lists its folders by descending id, and any other id lists them
            ' ascending.
            If iIdEstructuraEntrega < 0 Then
                drSubCarpetas = dt.Select("(Id_Tipo_Estructura = 1 or id_tipo_estructura=2 ) AND Fecha_Final IS NULL AND Id_Estructura_Padre = " & iIdEstructuraEntrega & "", "id_estructura desc")
            Else
                drSubCarpetas = dt.Select("(Id_Tipo_Estructura = 1 or id_tipo_estructura=2 ) AND Fecha_Final IS NULL AND Id_Estructura_Padre = " & iIdEstructuraEntrega & "", "id_estructura ")
            End If

            bExisteEntregable = False

            For Each dRowCarpetas In drSubCarpetas
                bCarpetaNoVacia = False

                ' In a single compendium, a folder with id_documentacion -1 counts as non-empty
                ' only when it holds the index file named by DameNombreIndice. Any other folder
                ' counts as non-empty when it has any live child row, folder or file.
                If dRowCarpetas("id_documentacion") = -1 AndAlso Not bGenerarCompendioPorCarpeta Then
                    sFiltroSelectDataTable = "Id_Tipo_Estructura = 4 AND Fecha_Final IS NULL AND Id_Estructura_Padre = " & dRowCarpetas("Id_Estructura") & " AND Nombre_Archivo = '" & m_sNombreArchivoIndice & "'" & sFiltroEstructuras
                    If dt.Select(sFiltroSelectDataTable & sFiltroEstructuras).Length > 0 Then bCarpetaNoVacia = True
                Else
                    sFiltroSelectDataTable = "Fecha_Final IS NULL  and Id_Estructura_Padre = " & dRowCarpetas("Id_Estructura")
                    If dt.Select(sFiltroSelectDataTable).Length > 0 Then bCarpetaNoVacia = True
                End If

                If bCarpetaNoVacia Then
                    If bGenerarCompendioPorCarpeta Then
                        ' In per-folder mode, each non-empty folder gets its own document and
                        ' stream, named with the folder name in upper case, for example
                        ' E01_PLANOS.pdf. They are closed at the end of the same iteration.
                        Documento = New Document(PageSize.A4)
                        NombreArch = sRutaCompendio.Substring(sRutaCompendio.LastIndexOf("\") + 1) & "_" & dRowCarpetas("Nombre_Carpeta").ToUpper & ".pdf"
                        oFsCompendio = New FileStream(Path.Combine(sRutaCompendio, NombreArch), FileMode.Create)
                        copy = New PdfCopy(Documento, oFsCompendio)
                        copy.ViewerPreferences = PdfWriter.PageModeUseOutlines
                        Documento.Open()
                        AñadirMarcador(Nothing, sDocTitulo, BaseColor.BLACK, 1)
                    End If

                    bExisteEntregableSub = False
                    bCarpetaEntregaNoVacia = False

                    ' Subfolders of a folder with a positive id are taken by ascending id, and
                    ' those of other folders by descending id.
                    If dRowCarpetas("Id_Estructura") > 0 Then
                        drSubSubCarpetas = dt.Select("(Id_Tipo_Estructura = 2 OR Id_Tipo_Estructura = 1) AND Fecha_Final IS NULL AND Id_Estructura_Padre = " & dRowCarpetas("Id_Estructura"), "id_estructura")
                    Else
                        drSubSubCarpetas = dt.Select("(Id_Tipo_Estructura = 2 OR Id_Tipo_Estructura = 1) AND Fecha_Final IS NULL AND Id_Estructura_Padre = " & dRowCarpetas("Id_Estructura"), "id_estructura desc")
                    End If
                    If drSubSubCarpetas.Length > 0 Then     'Si hay carpetas hijas

                        ' This first pass only checks whether any subfolder holds a file that
                        ' matches the filter. The parent bookmark is created only when at least
                        ' one does.
                        For Each dRowCarpetasHijas In drSubSubCarpetas
                            If dt.Select("Id_Tipo_Estructura = 4 AND Fecha_Final IS NULL AND Id_Estructura_Padre = " & dRowCarpetasHijas("Id_Estructura") & sFiltroEstructuras).Length > 0 Then
                                bCarpetaEntregaNoVacia = True
                                Exit For
                            End If
                        Next

                        If bCarpetaEntregaNoVacia Then
                            oBmCarpeta = AñadirMarcador(Nothing, CType(dRowCarpetas("Nombre_Carpeta"), String), BaseColor.BLACK, 1)

                            For Each dRowCarpetasHijas In drSubSubCarpetas
                                If dt.Select("Id_Tipo_Estructura = 4 AND Fecha_Final IS NULL AND Id_Estructura_Padre = " & dRowCarpetasHijas("Id_Estructura") & sFiltroEstructuras).Length > 0 Then
                                    oBmSubCarpeta = AñadirMarcador(oBmCarpeta, CType(dRowCarpetasHijas("Nombre_Carpeta"), String), BaseColor.BLACK, 1)
                                    ' The flag is reset to False before each call and read right
                                    ' after it, and only then can it mark the compendium as having
                                    ' deliverables.
                                    bCarpetaEntregaNoVacia = False
                                    AnadirCarpetaCompendioCE(dt, dRowCarpetasHijas, oBmSubCarpeta, sCodigoDocumento, bCarpetaEntregaNoVacia, sFiltroEstructuras)
                                    If bCarpetaEntregaNoVacia Then
                                        bExisteEntregable = True
                                        bExisteEntregableSub = True
                                    End If
                                End If
                            Next

                        Else
                            ' When no subfolder holds files, the folder can still appear as a
                            ' bookmark followed by the empty-delivery pages, unless
                            ' bIncluirCarpetasVacias is False.
                            If bIncluirCarpetasVacias Then
                                oBmCarpeta = AñadirMarcador(Nothing, CType(dRowCarpetas("Nombre_Carpeta"), String), BaseColor.BLACK, 1)
                                AñadirPaginas(m_sRutaArchivoEntregaVacia)
                            End If
                        End If

                    End If

                    ' Files that hang directly under the folder get their own root bookmark with
                    ' the folder name. This happens after any subfolder bookmarks, so a folder
                    ' with both kinds of content appears twice at root level.
                    If dt.Select("Id_Tipo_Estructura = 4 AND Fecha_Final IS NULL AND Id_Estructura_Padre = " & dRowCarpetas("Id_Estructura") & sFiltroEstructuras, "orden,id_estructura").Length > 0 Then
                        oBmCarpeta = AñadirMarcador(Nothing, CType(dRowCarpetas("Nombre_Carpeta"), String), BaseColor.BLACK, 1)
                        AnadirCarpetaCompendioCE(dt, dRowCarpetas, oBmCarpeta, sCodigoDocumento, bExisteEntregableSub, sFiltroEstructuras)
                        If bExisteEntregableSub Then bExisteEntregable = True
                    End If
                End If

                If bGenerarCompendioPorCarpeta And bCarpetaNoVacia Then
                    ' The document is closed before the PdfCopy and its stream so the output is
                    ' finished before the file is released.
                    Documento.Close()
                    copy.Close()
                    oFsCompendio.Close()
                End If
            Next

            If Not bGenerarCompendioPorCarpeta Then
                'Si no existe ningun documento entregable
                If Not bExisteEntregable Then
                    AñadirMarcador(Nothing, PdfManager.TEXTO_CARPETA_VACIA, BaseColor.RED, 0)
                    AñadirPaginas(m_sRutaArchivoEntregaVacia)
                End If

                Documento.Close()
                copy.Close()
                oFsCompendio.Close()
            End If

        Catch oEx As Log.LogSavedException
            ' An exception that is already logged passes through unchanged, so it is not written
            ' to the log twice.
            Throw oEx
        Catch oEx As Exception
            ' Any other error is logged here and replaced by LogSavedException so callers know it
            ' is already recorded.
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        Finally
            ' Closes the last stream still referenced, so an exception does not leave the output
            ' file open.
            If oFsCompendio IsNot Nothing Then oFsCompendio.Close()
            oEstructuraDocumental = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Comprueba si el archivo pdf tiene contraseña
    ''' </summary>
    ''' <param name="sRutaArchivo">ruta del archivo pdf a comprobar</param>
    ''' <returns>booleano de si tiene contraseña o no</returns>
    ''' <remarks></remarks>
    Public Function ArchivoProtegido(ByVal sRutaArchivo As String) As Boolean
        Dim pdfReader As PdfReader
        Dim bProtegido As Boolean

        ' A file that PdfReader cannot open at all, whether from a password or damage, is reported
        ' as protected. An opened file counts as protected when its Permissions value is non-zero.
        Try
            Try
                'Se habre el pdf protegido    
                pdfReader = New PdfReader(sRutaArchivo)
            Catch oNoPermite As Exception
                Return True
            End Try

            If (pdfReader.Permissions = 0) Then
                bProtegido = False
            Else
                bProtegido = True
            End If
            pdfReader.Close()
            Return bProtegido

        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Comprueba si el archivo pdf tiene contraseña
    ''' </summary>
    ''' <param name="oBytesArchivo">bytes del archivo pdf a comprobar</param>
    ''' <returns>booleano de si tiene contraseña o no</returns>
    ''' <remarks></remarks>
    Friend Function ArchivoProtegido(ByVal oBytesArchivo As Byte()) As Boolean
        Dim pdfReader As PdfReader
        Dim bProtegido As Boolean

        Try
            Try
                'Se habre el pdf protegido    
                pdfReader = New PdfReader(oBytesArchivo)
            Catch oNoPermite As Exception
                ' Same rule as the path overload: an unreadable byte array is treated as
                ' protected.
                Return True
            End Try

            If (pdfReader.Permissions = 0) Then
                bProtegido = False
            Else
                bProtegido = True
            End If
            pdfReader.Close()
            Return bProtegido

        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Calcula el hash con el que se bloquea un archivo pdf
    ''' </summary>
    ''' <param name="sRutaRelativaFichero">Ruta relativa del archivo con el que calcular el hash</param>
    ''' <param name="sCodigoDocumento">Código de documento con el que calcular el hash</param>
    ''' <returns>Clave de desproteccion</returns>
    ''' <remarks></remarks>
    Friend Function CalcularClaveDesproteccion(ByVal sRutaRelativaFichero As String, ByVal sCodigoDocumento As String) As String
        Dim sClaveDesproteccion As String

        Try
            ' The key is the hash of the server root, a backslash, the relative path, a space and
            ' the code. For example, root "D:\docs", path "a\b.pdf" and code "X1" hash the text
            ' "D:\docs\a\b.pdf X1", so equal inputs always give equal keys.
            sClaveDesproteccion = Generic.ServiceComponents.Utilities.GeneraHash(ConfigurationSettings.AppSettings.Get("RemoteDocStructPathServer") + "\" + sRutaRelativaFichero + " " + sCodigoDocumento)
            Return sClaveDesproteccion
        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns True only if PdfReader can open the file without a password.
    ''' </summary>
    Private Function ArchivoValido(ByVal sRutaArchivo As String) As Boolean
        Dim pdfReader As PdfReader
        Try
            Try
                'Se habre el pdf protegido    
                pdfReader = New PdfReader(sRutaArchivo)
            Catch oNoPermite As Exception
                Return False
            End Try
            pdfReader.Close()
            Return True
        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns False when the password does not open the file, and True after every page has been
    ''' appended to the open copy. A BadPdfFormatException is logged and the function ends with its
    ''' default result, False, without throwing.
    ''' </summary>
    Private Function AñadirPaginasArchivoProtegido(ByVal sRutaArchivo As String, ByVal sPassword As String) As Boolean
        Dim pdfReader As PdfReader
        Dim NumberOfPages As Integer
        Dim PageNumber As Integer
        Try
            Try
                'Se habre el pdf protegido    
                pdfReader = New PdfReader(sRutaArchivo, DocWriter.GetISOBytes(sPassword))
            Catch oNoPermite As Exception
                Return False
            End Try

            NumberOfPages = pdfReader.NumberOfPages

            ' PDF pages are numbered from 1, so the loop covers 1 to NumberOfPages.
            For PageNumber = 1 To NumberOfPages
                copy.AddPage(copy.GetImportedPage(pdfReader, PageNumber))
            Next
            pdfReader.Close()
            Return True
        Catch oEx As BadPdfFormatException
            If pdfReader IsNot Nothing Then pdfReader.Close()
            LogServer.SaveErrorInLogFile(oEx)
        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            If pdfReader IsNot Nothing Then pdfReader.Close()
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Appends every page of a file to the open copy, as used for the empty-delivery PDF. The copy
    ''' must already be open.
    ''' </summary>
    Private Sub AñadirPaginas(ByVal sRutaArchivo As String)
        Dim pdfReader As PdfReader
        Dim NumberOfPages As Integer
        Dim PageNumber As Integer
        Try

            pdfReader = New PdfReader(sRutaArchivo)
            NumberOfPages = pdfReader.NumberOfPages

            For PageNumber = 1 To NumberOfPages
                copy.AddPage(copy.GetImportedPage(pdfReader, PageNumber))
            Next

            ' Frees the reader's data held by the copy before the reader is closed.
            copy.FreeReader(pdfReader)
            pdfReader.Close()

        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            If pdfReader IsNot Nothing Then pdfReader.Close()
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Works on a temporary copy so the file in the document structure is never modified. Frame and
    ''' stamp are applied to the copy before its pages are imported.
    ''' </summary>
    Private Sub AñadirPaginas(ByVal dRowArchivo As DataRow, ByVal oColor As BaseColor)
        Dim pdfReader As PdfReader
        Dim NumberOfPages As Integer
        Dim PageNumber As Integer
        Dim sRutaArchivoTemporal As String

        Try
            sRutaArchivoTemporal = GetRutaArchivoTemporal()
            ' The path is added to m_oRutasArchivosEliminar before File.Copy runs, so it is on
            ' that list even if the copy fails.
            m_oRutasArchivosEliminar.Add(sRutaArchivoTemporal)
            File.Copy(Path.Combine(m_sRutaEstructuraDocumental, CType(dRowArchivo("Ruta"), String)), sRutaArchivoTemporal)

            ' New files are imported as they are, and versioned, substituted or excluded files get
            ' a frame in the given colour. A null Proteccion becomes an empty password, which
            ' AñadirMarco treats as no password.
            Select Case GetTipoArchivoVersion(dRowArchivo)
                Case PdfManager.TiposArchivosVersion.Nuevo
                Case PdfManager.TiposArchivosVersion.Versioneado, TiposArchivosVersion.Sustituido, TiposArchivosVersion.Excluido
                    AñadirMarco(sRutaArchivoTemporal, IIf(dRowArchivo("Proteccion") Is DBNull.Value, "", dRowArchivo("Proteccion")), oColor)
            End Select

            ' Stamping happens after framing, so the frame drawn earlier is part of the bytes that
            ' are sent.
            AñadirSelloBorrador(dRowArchivo, sRutaArchivoTemporal)

            ' A file detected as protected is opened with its Proteccion value as password; other
            ' files are opened without one.
            If ArchivoProtegido(sRutaArchivoTemporal) Then
                pdfReader = New PdfReader(sRutaArchivoTemporal, DocWriter.GetISOBytes(CType(dRowArchivo("Proteccion"), String)))
            Else
                pdfReader = New PdfReader(sRutaArchivoTemporal)
            End If

            NumberOfPages = pdfReader.NumberOfPages
            For PageNumber = 1 To NumberOfPages
                copy.AddPage(copy.GetImportedPage(pdfReader, PageNumber))
            Next
            pdfReader.Close()

        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            If pdfReader IsNot Nothing Then pdfReader.Close()
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Only rows with no Proteccion value are sent to the stamping service, and protected files are
    ''' left untouched.
    ''' </summary>
    Private Sub AñadirSelloBorrador(ByVal dRowArchivo As DataRow, ByVal sRutaArchivo As String)
        Dim oBytes() As Byte
        Dim sRutaArchivoProtegido As String
        Dim oServicioWebSelloNuevo As Service

        Try
            If dRowArchivo("Proteccion") Is DBNull.Value Then
                oBytes = GetBytesFromPdf(sRutaArchivo)
                oServicioWebSelloNuevo = New Service
                ' The working copy is replaced only when the service returns True; on False it
                ' stays as it was.
                If oServicioWebSelloNuevo.FirmarBytesArchivoNuevoSello(oBytes, "", "", "", True, False, True, True, False, 4, "ADxxxxxxxxxx", Now) Then
                    ' GetPdfFromBytes yields a file path that overwrites the working copy and is
                    ' then deleted.
                    sRutaArchivoProtegido = GetPdfFromBytes(oBytes)
                    File.Copy(sRutaArchivoProtegido, sRutaArchivo, True)
                    File.Delete(sRutaArchivoProtegido)
                End If
            End If
        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Draws a rectangle around every page of the file at sRutaArchivo and overwrites that file
    ''' with the result.
    ''' </summary>
    Private Sub AñadirMarco(ByVal sRutaArchivo As String, ByVal sProteccion As String, ByVal oColor As BaseColor)
        Dim sRutaArchivoTemp As String
        Dim reader As PdfReader = Nothing
        Dim stamper As PdfStamper = Nothing
        Dim oFsMarco As FileStream = Nothing
        Dim ContentByte As PdfContentByte = Nothing
        Dim rect As iTextSharp.text.Rectangle = Nothing
        Dim NumberOfPages As Integer = 0

        Try
            ' The stamper cannot write onto the file its reader has open, so output goes to a
            ' separate temporary file.
            sRutaArchivoTemp = GetRutaArchivoTemporal()

            If sProteccion <> "" Then
                'Se habre el pdf protegido
                reader = New PdfReader(sRutaArchivo, DocWriter.GetISOBytes(sProteccion))
            Else
                reader = New PdfReader(sRutaArchivo)
            End If

            'se crea el stamper que se usara para escribir los datos
            rect = reader.GetPageSizeWithRotation(1)

            ' The size of page 1, rotation included, is used as the frame for every page.
            oFsMarco = New FileStream(sRutaArchivoTemp, FileMode.Create)
            stamper = New PdfStamper(reader, oFsMarco)

            NumberOfPages = reader.NumberOfPages
            For cont As Integer = 1 To NumberOfPages
                ' The frame is drawn in the under-content layer, beneath the page's existing
                ' content.
                ContentByte = stamper.GetUnderContent(cont)
                ContentByte.SetColorStroke(oColor)
                ' The line width is one eightieth of the shorter side; for example, an A4 page of
                ' 595 by 842 points gives 595 / 80 ≈ 7.44 points.
                ContentByte.SetLineWidth(IIf(rect.Width > rect.Height, CType(rect.Height / 80, Single), CType(rect.Width / 80, Single)))
                ' The stroke is centred on the page edge, so only the inner half of the line falls
                ' inside the page.
                ContentByte.Rectangle(rect.Left, rect.Bottom, rect.Width, rect.Height)
                ContentByte.Stroke()
            Next

            stamper.Close()
            oFsMarco.Close()
            reader.Close()

            ' The stamper writes to a separate temp file, which replaces sRutaArchivo only
            ' after the stamper, its stream and the reader are closed.
            File.Copy(sRutaArchivoTemp, sRutaArchivo, True)
            File.Delete(sRutaArchivoTemp)

        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            If oFsMarco IsNot Nothing Then oFsMarco.Close()
            If reader IsNot Nothing Then reader.Close()
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a bookmark under MarcadorPadre, or at the root of the open copy when it is Nothing,
    ''' and returns it so later bookmarks can nest under it. The copy must already be open.
    ''' </summary>
    Private Function AñadirMarcador(ByVal MarcadorPadre As PdfOutline, ByVal sTextoMarcador As String, ByVal ColorMarcador As BaseColor, ByVal estiloMarcador As Integer, Optional ByVal bSinDestino As Boolean = False) As PdfOutline
        'añadimos marcadores de padre de paneles
        Dim SubDestino As PdfDestination
        Dim cb As PdfContentByte
        Try
            cb = copy.DirectContent

            'control de traza basica logica
            If CType(ConfigurationSettings.AppSettings.Get("ActivarTraza"), Double) = 1 Then
                ' When the ActivarTraza setting equals 1, every bookmark is built with the
                ' no-destination form whatever the caller passed.
                bSinDestino = True
            End If

            'Si no se ha especificado ningun destino, no creamos un destino
            'ya que si no se le especifica el destino Adobe se lo atribuye 
            'a la primera página del documento.
            'Hemos detectado un bug de la clase PdfOutline!
            If bSinDestino Then
                SubDestino = New PdfDestination(8)
            Else
                SubDestino = New PdfDestination(0, 0, 5000, 0)
            End If

            If MarcadorPadre Is Nothing Then
                MarcadorPadre = cb.RootOutline
            End If

            ' Creating the outline with a parent attaches it to that parent; AddOutline then also
            ' registers it under the given name.
            Dim ChildOutline As New PdfOutline(MarcadorPadre, SubDestino, sTextoMarcador)
            ChildOutline.Color = ColorMarcador
            ChildOutline.Style = estiloMarcador

            cb.AddOutline(ChildOutline, sTextoMarcador)

            Return ChildOutline
        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Function

#Region "Selección Color fondo archivos según tipo de acción"

    ''' <summary>
    ''' Imported rows whose action is DiligenciaArchivoExcluir become Excluido, and the other
    ''' imported rows become Versioneado. Rows that are not imported become Sustituido when their
    ''' action is DiligenciaCertificadoSustituyeArchivo, and Nuevo in every other case, including a
    ''' null action.
    ''' </summary>
    Private Function GetTipoArchivoVersion(ByVal dRowArchivo As DataRow) As TiposArchivosVersion
        Try
            ' A null action is checked first, so the comparison never sees DBNull.
            If Not dRowArchivo("Importada_Version_Procedencia") Is DBNull.Value Then
                'Es importado version  
                If Not dRowArchivo("Id_Tipo_Accion") Is DBNull.Value AndAlso dRowArchivo("Id_Tipo_Accion") = TiposAcciones.DiligenciaArchivoExcluir Then
                    Return TiposArchivosVersion.Excluido
                Else
                    Return TiposArchivosVersion.Versioneado
                End If
            Else
                If Not dRowArchivo("Id_Tipo_Accion") Is DBNull.Value AndAlso dRowArchivo("Id_Tipo_Accion") = TiposAcciones.DiligenciaCertificadoSustituyeArchivo Then
                    Return TiposArchivosVersion.Sustituido
                Else
                    Return TiposArchivosVersion.Nuevo
                End If
            End If

        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Obtiene el color del marco según el tipo de archivo versionado
    ''' </summary>
    ''' <param name="dRowArchivo"></param>
    ''' <returns></returns>
    Private Function GetColorArchivo(ByVal dRowArchivo As DataRow) As BaseColor
        Dim oColor As BaseColor

        Try
            ' Each version type maps to its own colour field, and Nuevo falls to the
            ' complete-delivery colour.
            Select Case GetTipoArchivoVersion(dRowArchivo)
                Case PdfManager.TiposArchivosVersion.Versioneado
                    oColor = m_oColorEstructuraImportada
                Case PdfManager.TiposArchivosVersion.Sustituido
                    oColor = m_oColorEstructuraSustituyeImportada
                Case PdfManager.TiposArchivosVersion.Excluido
                    oColor = m_oColorEstructuraImportadaExcluida
                Case Else
                    oColor = m_oColorEstructuraEnvioCompleto
            End Select

            Return oColor

        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Comprueba si un archivo ha sido editado 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ArchivoVerificado(ByVal bComprobarRevisado As Boolean, ByVal sRutaArchivo As String) As Boolean
        Dim oEstructuraDocumentalBBDD As EstructuraDocumentalBBDD

        Try
            ' Returns the negation of the database check, and False whenever checking is not
            ' requested.
            If bComprobarRevisado Then

                oEstructuraDocumentalBBDD = New EstructuraDocumentalBBDD
                Return Not oEstructuraDocumentalBBDD.bCompruebaEstadoVerificadoArchivo(sRutaArchivo)
            Else
                Return False
            End If
        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Function

    Private Function ArchivoVerificado(ByVal bComprobarRevisado As Boolean, ByVal dRowArchivo As DataRow) As Boolean
        Dim oEstructuraDocumentalBBDD As EstructuraDocumentalBBDD
        Try

            If bComprobarRevisado Then
                ' With checking requested, Id_Estatus_Verificado values up to 1 give False and
                ' higher values give True; for example, 2 returns True.
                If dRowArchivo("Id_Estatus_Verificado") <= 1 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If


        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException()
        End Try
    End Function

End Class
