' Stamps electronic verification codes (CVE) onto PDF pages and builds the related data and layout
' pieces. A CVE is a series prefix read from the DBCentral database followed by two hexadecimal
' random chunks. InsertCVEPdf copies a source PDF to an output file and, on every page, draws a
' rotated text block plus a PDF417 barcode whose payload is a small XML document holding the CVE
' and a timestamp. getDatosConfig fills the path, logo, colour and index-name fields that
' DamePaginasDocPdf and the logo cell builders read, so it has to run before them. Every method
' follows one error pattern: a LogSavedException passes through unchanged, and any other exception
' is written to the log file and replaced by a new LogSavedException.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports Generic
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.ServiceComponents
Imports System.IO
Imports System.Web
Imports System.Configuration
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.draw
Imports iTextSharp.text.html
Imports System.Xml
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Web.Configuration

Partial Public Class PdfManager
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Both font constants are absolute file paths that InsertCVEPdf and GetFuente load directly,
    ''' so the font files must exist at exactly these locations on the server or font creation
    ''' throws.
    ''' </summary>
    Private Const TIPO_FUENTE As String = "C:\WINDOWS\Fonts\GOTHIC.TTF" 'fuente utilizada en el TORTAFEN 
    Private Const TIPO_FUENTE_BOLD As String = "C:\WINDOWS\Fonts\GOTHICB.TTF" 'fuente utilizada en el TORTAFEN

    ''' <summary>
    ''' Loads the files to compile for one expedient and document into a DataSet table named
    ''' "Estructuras" and returns a detached copy of that table, or Nothing when the table was not
    ''' produced.
    ''' </summary>
    Private Function GetDatosCompendio(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataTable
        Try
            Dim oDBCmd As System.Data.IDbCommand
            Dim oDSet As New System.Data.DataSet

            ' TORNERA only chooses the query; both variants fill the same
            ' "Estructuras" table.
            If TORNERA Then
                'Como estamos en el TORTAFEN estudio hay un campo nuevo que es codigo_resolutor, que habrá que sustituir por el organo del expediente+documento.
                oDBCmd = Consultas.dbCmdSelectArchivosParaCompendiarCE(iIdExpediente, iIdDocumento)

                Database.Item("DBCentral").GetDataSetFromQuery(oDBCmd, oDSet, "Estructuras")

            Else
                oDBCmd = Consultas.dbCmdSelectArchivosParaCompendiar(iIdExpediente, iIdDocumento)

                Database.Item("DBCentral").GetDataSetFromQuery(oDBCmd, oDSet, "Estructuras")

            End If


            If Not oDSet Is Nothing AndAlso Not oDSet.Tables("Estructuras") Is Nothing Then
                ' Copy returns a table that is no longer attached to oDSet, so callers can change
                ' it freely.
                Return oDSet.Tables("Estructuras").Copy
            Else
                Return Nothing
            End If

        Catch ex As Generic.Log.LogSavedException
            ' An exception that has already been logged is rethrown as is, so a failure deep in a
            ' call chain is written to the log only once.
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    'Inserta el CVE en las paginas del pdf.
    Friend Function InsertarCVE(ByRef dSetArchivos As DataSet, ByVal iIdIdioma As Integer, ByVal oAuditValues As Object())
        ' Adds CVE and FechaCVE columns to the "Archivos" table and fills them only on rows whose
        ' Fecha_Final is null, which are the current versions; other rows keep DBNull in both
        ' columns. The table must not already have these columns, because Columns.Add throws on a
        ' duplicate name.
        Try
            Dim sCVE As String

            'Añade las columnas CVE y fecha de cve
            dSetArchivos.Tables("Archivos").Columns.Add("CVE")
            dSetArchivos.Tables("Archivos").Columns.Add("FechaCVE")

            'obtiene las filas de los archivos con la ultima versión (y las recorre)
            Dim oRowsArchivos() As DataRow = dSetArchivos.Tables("Archivos").Select("Fecha_Final IS NULL")
            Dim oRowArchivos As DataRow
            ' Each row gets its own GetCodigoSerie call, so every row receives an independently
            ' generated code even though they all share the same series prefix.
            For Each oRowArchivos In oRowsArchivos

                'obtiene el CVE
                sCVE = GetCodigoSerie(iIdIdioma, TiposCVESeries.ArchivosDigitales)

                'indica el CVE y la fecha
                oRowArchivos.Item("CVE") = sCVE
                ' The date is taken per row, so rows processed later can carry a slightly later
                ' FechaCVE.
                oRowArchivos.Item("FechaCVE") = Now
            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Builds a CVE for a series type in a given language: the "Codigo" column of the first row
    ''' returned by GetSerie, followed by two 5-unit hex chunks. If the query returns no rows,
    ''' Rows(0) throws, and the error is logged and rethrown as LogSavedException.
    ''' </summary>
    Private Function GetCodigoSerie(ByVal iIdIdioma As Integer, ByVal iTipoSerie As Constantes.TiposCVESeries) As String
        Try
            Dim sCVE As String
            Dim oDSet As New System.Data.DataSet

            'obtiene el código de la serie
            oDSet = GetSerie(iTipoSerie, iIdIdioma)

            'Construye el código
            sCVE = oDSet.Tables(0).Rows(0).Item("Codigo")

            ' Each GetAleatorio(5) call draws its own random bytes, so the two chunks are
            ' independent of each other.
            sCVE = sCVE & GetAleatorio(5) & GetAleatorio(5)
            Return sCVE

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Same code layout as the language-aware overload, but the prefix comes from a single scalar
    ''' query that depends only on the series type.
    ''' </summary>
    Friend Function GetCodigoSerie(ByVal iIdTipoSerie As TiposCVESeries) As String
        Try
            Dim oDBCmd As System.Data.IDbCommand = ConsultasEstructuras.dbCmdSelectCodigoCVESerie(iIdTipoSerie)
            Dim sCVE As String = Database.Item("DBCentral").GetScalarFromQuery(oDBCmd)

            sCVE = sCVE & GetAleatorio(5) & GetAleatorio(5)
            Return sCVE

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Function


    'Obtiene el código de la serie para el CVE
    Private Function GetSerie(ByVal iIdTipoSerie As Integer, ByVal iIdIdioma As Integer) As System.Data.DataSet
        Try
            Dim oDBCmd As System.Data.IDbCommand
            Dim oDSet As New System.Data.DataSet

            'Obtiene el código de la serie para el CVE
            oDBCmd = ConsultasEstructuras.dbCmdSelectCVESerie(iIdTipoSerie, iIdIdioma)

            ' The result table is named "Tipos_CVE_Series", but GetCodigoSerie reads it as
            ' Tables(0), which works because it is the only table in the new DataSet.
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(oDBCmd, oDSet, "Tipos_CVE_Series")

            Return oDSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Produces a hex string from System.Random, seeded with iSemilla plus the current day, hour,
    ''' minute, second and millisecond. Two calls with the same iSemilla in the same millisecond
    ''' therefore get the same seed and return the same value.
    ''' </summary>
    Private Function GetAleatorio(ByVal iNumBytes As Integer, ByVal iSemilla As Integer) As String
        Try
            'Obtiene un caracter hexadecimal aleatorio de lo indicado en iNumBytes
            Dim vAleaLng As System.Random
            Dim dbAleatorio As Double
            Dim MinRng, MaxRng As Long
            Dim sAleatorio As String

            'Crea un objeto tipo random
            vAleaLng = New System.Random(iSemilla + Now.Day + Now.Hour + Now.Minute + Now.Second + Now.Millisecond)

            'obtiene los límites
            MinRng = LEADING_COLEGIACION ^ (iNumBytes - 1)
            ' The range is LEADING_COLEGIACION^(iNumBytes-1) through LEADING_COLEGIACION^iNumBytes
            ' - 1, so for a fixed iNumBytes every result has the same number of digits in that
            ' base.
            MaxRng = (LEADING_COLEGIACION ^ iNumBytes) - 1

            ' Because MinRng - MaxRng is negative, the expression runs from MaxRng when NextDouble
            ' returns 0 down toward MinRng as it nears 1. Int floors the result, so a value just
            ' above MinRng ends up exactly at MinRng.
            dbAleatorio = Int((MinRng - MaxRng) * vAleaLng.NextDouble() + MaxRng)
            ' Hex converts the whole-number Double into uppercase hexadecimal text with no leading
            ' zeros.
            sAleatorio = Hex(dbAleatorio)
            Return sAleatorio

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Produces a hex string from cryptographic random bytes, within the same range as the seeded
    ''' overload. This is the overload that both CVE builders and the temporary file name use.
    ''' </summary>
    Private Function GetAleatorio(ByVal iNumBytes As Integer) As String
        Try
            'Obtiene un caracter hexadecimal aleatorio de lo indicado en iNumBytes
            Dim iAleatorio As Integer
            Dim sAleatorio As String
            Dim MinRng, MaxRng As Integer

            'obtiene los límites
            MinRng = LEADING_COLEGIACION ^ (iNumBytes - 1)
            MaxRng = (LEADING_COLEGIACION ^ iNumBytes) - 1

            ' A VB array declared with (3) has four elements, which is exactly the size
            ' BitConverter.ToUInt32 reads.
            Dim oBytesAzar(3) As Byte
            Using oGenerador As New System.Security.Cryptography.RNGCryptoServiceProvider()
                oGenerador.GetBytes(oBytesAzar)
            End Using

            ' The UInt32 divided by 2^32 gives a fraction in [0, 1), used in the same way as
            ' NextDouble above. For example, all-zero bytes give fraction 0 and return MaxRng, and
            ' a fraction of 0.5 gives the floor of the midpoint between MinRng and MaxRng.
            iAleatorio = Int((MinRng - MaxRng) * (BitConverter.ToUInt32(oBytesAzar, 0) / 4294967296.0) + MaxRng)
            ' The result goes into an Integer, so LEADING_COLEGIACION^iNumBytes must fit in Int32
            ' or the conversion overflows.
            sAleatorio = Hex(iAleatorio)
            Return sAleatorio
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Function

    'Inserta el CVE en un fichero Pdf y devuelve la fecha en que se inserta
    Private Function InsertCVEPdf(ByVal sourceFile As String, ByVal outputFile As String, ByVal sCVE As String, ByVal iIdIdioma As Integer) As Date
        ' Copies sourceFile to outputFile with a CVE block and barcode added on every page, and
        ' returns the timestamp printed on the last page processed. If the loop never runs, the
        ' default Date value is returned.
        Dim reader As PdfReader = Nothing
        Dim stamper As PdfStamper
        Dim fsSalida As FileStream = Nothing
        Dim cb As PdfContentByte = Nothing
        Dim template As PdfTemplate
        Dim rBaseFont As BaseFont
        Dim bBaseFont As BaseFont
        Dim iPage As Integer
        Dim dFecha As Date
        Dim sTextoCVE As String
        Dim sTextoCVELinea2 As String
        Dim sTextoCVELinea3 As String
        Dim sTextoCVELinea4 As String

        Try
            'Asignanos los textos adecuados
            If iIdIdioma = Constantes.Idiomas.Castellano Then
                sTextoCVE = "Código de verificación electrónico (CVE): "
                sTextoCVELinea2 = TEXTO_CVE_LINEA_2
                sTextoCVELinea3 = TEXTO_CVE_LINEA_3
                sTextoCVELinea4 = TEXTO_CVE_LINEA_4

            Else
                sTextoCVE = "Código de verificación electrónico (CVE): "
                sTextoCVELinea2 = TEXTO_CVE_LINEA_2_G
                sTextoCVELinea3 = TEXTO_CVE_LINEA_3_G
                sTextoCVELinea4 = TEXTO_CVE_LINEA_4_G


            End If

            'Leemos el Pdf
            reader = New PdfReader(sourceFile)
            ' FileMode.Create overwrites an existing outputFile; stamper.Close writes the
            ' result, and the Finally closes this stream (the served iTextSharp leaves it open).
            fsSalida = New FileStream(outputFile, FileMode.Create)
            ' PdfStamper writes the modified copy through fsSalida while reading the original
            ' through reader, so sourceFile and outputFile must be different paths.
            stamper = New PdfStamper(reader, fsSalida)

            'Por cada página
            For iPage = 1 To reader.NumberOfPages

                'obtiene el content de la página
                cb = stamper.GetOverContent(iPage)

                'Creamos una plantilla con los datos de cada CVE
                template = cb.CreateTemplate(300, 180)

                'Obtenemos las fuentes
                rBaseFont = iTextSharp.text.pdf.BaseFont.CreateFont(TIPO_FUENTE, BaseFont.IDENTITY_H, True)
                ' Both fonts are loaded with Identity-H encoding and embedding turned on, so
                ' accented characters in the texts are drawn with the font's own glyphs. They are
                ' created again on every page of the loop.
                bBaseFont = iTextSharp.text.pdf.BaseFont.CreateFont(TIPO_FUENTE_BOLD, BaseFont.IDENTITY_H, True)

                ' All coordinates in this block are in the template's own 300x180 space. The label
                ' starts at x=100, the bold CVE at x=225 on the same baseline, and each following
                ' line sits 10 units lower.
                template.BeginText()
                template.SetFontAndSize(rBaseFont, 6)
                template.ShowTextAligned(PdfContentByte.ALIGN_LEFT, sTextoCVE, 100, 75, 0)

                template.SetFontAndSize(bBaseFont, 6)
                template.ShowTextAligned(PdfContentByte.ALIGN_LEFT, sCVE, 225, 75, 0)

                template.SetFontAndSize(rBaseFont, 6)
                ' The date is taken again on each page, so a long document can carry different
                ' times on different pages.
                dFecha = Now
                template.ShowTextAligned(PdfContentByte.ALIGN_LEFT, sTextoCVELinea2 & dFecha.ToString, 100, 65, 0)
                template.ShowTextAligned(PdfContentByte.ALIGN_LEFT, sTextoCVELinea3, 100, 55, 0)
                template.ShowTextAligned(PdfContentByte.ALIGN_LEFT, sTextoCVELinea4, 100, 45, 0)
                ' The following AddTemplate uses the matrix (0,-1,1,0,490,350), which maps a
                ' template point (x,y) to page point (y+490, 350-x). The first line at (100,75)
                ' therefore lands at (565,250), the CVE at (225,75) lands at (565,125), and later
                ' lines move left to x=555, 545 and 535, with the text running top to bottom.
                template.EndText()

                'Le añadimos el texto y el código de barras
                cb.AddTemplate(template, 0.0F, -1.0F, 1.0F, 0.0F, 490, 350)
                ' The barcode encodes its own call to Now rather than dFecha, and it is placed at
                ' absolute page coordinates set inside GetBarCodeCVE instead of through the
                ' template.
                cb.AddImage(GetBarCodeCVE(sCVE, Now.ToString))

                'Pasamos a la siguiente página
            Next


            'Cerramos el documento
            stamper.Close()
            ' stamper.Close has already written the output. Setting reader to Nothing after
            ' closing it keeps the Finally block from closing it a second time.
            reader.Close()
            reader = Nothing

            Return dFecha

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        Finally
            If Not fsSalida Is Nothing Then fsSalida.Close()
            If Not reader Is Nothing Then reader.Close()
        End Try
    End Function

    ''' <summary>
    ''' Writes the bytes to a new temporary PDF path and returns that path. When odatos is Nothing,
    ''' the path is still returned but no file is created there.
    ''' </summary>
    Private Function GetPdfFromBytes(ByVal odatos As Byte()) As String
        Dim sRuta As String
        Dim oFicheroFS As FileStream = Nothing

        Try

            'Obtiene la ruta
            sRuta = GetRutaArchivoTemporal()

            'Creamos el fichero PDF con los datos recibidos (DESCOMPRIMIDOS)
            If Not odatos Is Nothing Then
                ' FileMode.Create replaces any file already at the path. Closing here and again in
                ' Finally is harmless, because closing a FileStream twice does not throw.
                oFicheroFS = New FileStream(sRuta, FileMode.Create, FileAccess.Write)
                oFicheroFS.Write(odatos, 0, odatos.Length)
                oFicheroFS.Close()
            End If

            Return sRuta

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        Finally
            If Not oFicheroFS Is Nothing Then oFicheroFS.Close()
        End Try
    End Function

    ''' <summary>
    ''' Builds, without creating the file, a unique-looking path inside an "Eliminar" subfolder of
    ''' the configured CompressionPath, and creates that folder when it is missing.
    ''' </summary>
    Private Function GetRutaArchivoTemporal() As String
        Try
            Dim sRutaDirectorioTemporales As String
            Dim sNombreArchivo As String 'Nombre del fichero
            Dim sRutaArchivoTemp As String 'Ruta total del archivo


            ' GetAbsoluteDirectoryFromRelativePathInConfig resolves the CompressionPath setting,
            ' the same key that getDatosConfig stores in m_sDirectorioTemporal.
            sRutaDirectorioTemporales = System.IO.Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath"), "Eliminar")
            If Not System.IO.Directory.Exists(sRutaDirectorioTemporales) Then System.IO.Directory.CreateDirectory(sRutaDirectorioTemporales)

            With Now
                'El nombre del archivo se crea en función de la fecha, para asegurarnos de que va a ser único. El nombre del documento importado se añadirá cuando se renombre el archivo
                sNombreArchivo = .Year & .Month & .Day & .Hour & .Minute & .Second & .Millisecond & GetAleatorio(4) & ".pdf"
            End With
            ' The date parts are joined without zero padding, so month 1 and day 12 give the same
            ' "112" as month 11 and day 2. The 4-unit random hex suffix is what separates names
            ' that collide this way.
            sRutaArchivoTemp = System.IO.Path.Combine(sRutaDirectorioTemporales, sNombreArchivo)

            Return sRutaArchivoTemp

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Builds the PDF417 barcode image that InsertCVEPdf adds to each page: XML with the CVE and
    ''' date, encoded as ASCII bytes, scaled to 35x15 points, and positioned at x=535 and
    ''' y=CVE_BARCODE_COORDENADA_Y.
    ''' </summary>
    Private Function GetBarCodeCVE(ByVal sCVE As String, ByVal sFecha As String) As Image
        Try
            Dim codigoBarras As BarcodePDF417 = New BarcodePDF417

            Dim image As Image
            Dim codigoXML As String

            ' Options takes the same constant that later sets the vertical position.
            codigoBarras.Options = CVE_BARCODE_COORDENADA_Y
            codigoBarras.MacroFileId = "1"
            ' The macro fields mark the symbol as segment 0 of a 2-segment macro PDF417 set with
            ' file id "1".
            codigoBarras.MacroSegmentCount = 2
            codigoBarras.MacroSegmentId = 0

            codigoXML = CrearXmlCVEBarcode(sCVE, sFecha)

            Dim encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()

            ' ASCIIEncoding turns every non-ASCII character into '?', so an accented character in
            ' the CVE or the date text does not survive into the barcode.
            codigoBarras.Text = encoder.GetBytes(codigoXML)
            codigoBarras.ErrorLevel = 2 'tolerancia a fallos del código de barras 
            image = codigoBarras.GetImage()
            ' ScaleAbsolute sets a fixed 35x15 size whatever the payload length, so a longer XML
            ' payload is packed into the same area.
            image.ScaleAbsolute(35, 15)
            image.SetAbsolutePosition(535, CVE_BARCODE_COORDENADA_Y)

            Return image

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Returns the barcode payload as a single string with an XML declaration, then an info root
    ''' containing CVE and Fecha child elements in that order.
    ''' </summary>
    Private Function CrearXmlCVEBarcode(ByVal sCve As String, ByVal sFecha As String) As String
        Try
            Dim oXmlDec As System.Xml.XmlDeclaration
            Dim oXmlRoot As XmlElement
            Dim oXml As XmlDocument

            ' The document is created as an XmlDataDocument because that is the type
            ' CrearElementoXML takes.
            oXml = New XmlDataDocument

            ' Empty encoding and standalone arguments leave those attributes out of the
            ' declaration. It is appended first because the declaration must be the document's
            ' first node.
            oXmlDec = oXml.CreateXmlDeclaration(XML_VERSION, "", "")
            oXml.AppendChild(oXmlDec)

            'CREAMOS EL NODO INFO
            oXmlRoot = oXml.CreateElement("info")

            '1.- Creamos el elemento CVE
            CrearElementoXML(oXml, oXmlRoot, "CVE", sCve)

            '2.- Creamos el elemento Fecha
            CrearElementoXML(oXml, oXmlRoot, "Fecha", sFecha)

            'Añadimos este último elemento al árbol.
            oXml.AppendChild(oXmlRoot)

            'Devolvemos el XML
            Return oXml.OuterXml

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Appends one child element whose InnerText is sValor. Setting InnerText escapes markup
    ''' characters, so values containing '&lt;' or '&amp;' stay plain text.
    ''' </summary>
    Private Sub CrearElementoXML(ByRef xml As System.Xml.XmlDataDocument, ByRef xmlRaiz As XmlElement, ByVal sElemento As String, ByVal sValor As String)
        Try
            Dim oXmlElem As XmlElement
            oXmlElem = xml.CreateElement(sElemento)
            oXmlElem.InnerText = sValor
            xmlRaiz.AppendChild(oXmlElem)

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same behaviour as CrearElementoXML, but it accepts any XmlDocument instead of requiring an
    ''' XmlDataDocument.
    ''' </summary>
    Private Sub CrearElementoXML_v2(ByRef xml As System.Xml.XmlDocument, ByRef xmlRaiz As XmlElement, ByVal sElemento As String, ByVal sValor As String)
        Try
            Dim oXmlElem As XmlElement
            oXmlElem = xml.CreateElement(sElemento)
            oXmlElem.InnerText = sValor
            xmlRaiz.AppendChild(oXmlElem)

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    'Devuelve el No de páginas de un documento pdf
    Friend Function DamePaginasDocPdf(ByVal Ruta As String) As Integer
        ' Returns the page count of a PDF, first under m_sRutaEstructuraDocumental and then under
        ' the configured last-delivery backup folder. Returns 0 when neither location can be read,
        ' because the second failure is swallowed.
        Dim Reader As PdfReader
        Dim RutaCompleta As String
        Dim Paginas As Integer

        Try

            Try
                ' m_sRutaEstructuraDocumental is set by getDatosConfig. If that has not run,
                ' Path.Combine throws on the Nothing path and control goes to the backup lookup.
                RutaCompleta = System.IO.Path.Combine(m_sRutaEstructuraDocumental, Ruta)

                Reader = New PdfReader(RutaCompleta)
                Paginas = Reader.NumberOfPages


            Catch ex As Exception
                Try
                    'si no lo encuentra aquí lo busca en el backUp de la última entrega
                    'es necesario porque el primer actguid se copia en esta carpeta...
                    'Rev 17/01/2006
                    RutaCompleta = ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPathBackupUltimaEntrega")
                    ' The backup root is read from configuration on each call rather than from
                    ' m_sRutaBaseBackup.
                    RutaCompleta = System.IO.Path.Combine(RutaCompleta, Ruta)

                    Reader = New PdfReader(RutaCompleta)
                    Paginas = Reader.NumberOfPages

                Catch ex2 As Exception
                    'no hace nada

                End Try

            End Try

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            ' RutaCompleta is passed with the error, so the log shows whichever path was tried
            ' last.
            Log.Server.LogServer.SaveErrorInLogFile(ex, New String() {RutaCompleta})
            Throw New Log.LogSavedException

        Finally
            If Not Reader Is Nothing Then
                Reader.Close()
                Reader = Nothing
            End If

        End Try

        ' Paginas keeps its default of 0 when neither reader could be opened.
        Return Paginas
    End Function

    ''' <summary>
    ''' Creates a table cell from text and font, with a column span, horizontal alignment, a black
    ''' border whose width is set per side, and padding set per side. A border width of 0 hides that
    ''' side.
    ''' </summary>
    Private Function GetCelda(ByVal sTexto As String, ByVal fuente As Font, ByVal colSpan As Integer, ByVal hAlign As Integer, ByVal bRight As Double, ByVal bLeft As Double, ByVal bTop As Double, ByVal bBottom As Double, ByVal padRight As Integer, ByVal padLeft As Integer, ByVal padTop As Integer, ByVal padBottom As Integer) As PdfPCell
        Try
            Dim celda As PdfPCell
            Dim parrafo As Phrase
            Dim sizeImage As New Rectangle(0, 0)

            parrafo = New Phrase(sTexto, fuente)
            celda = New PdfPCell(parrafo)

            'asigna la propiedades
            celda.Colspan = colSpan
            celda.HorizontalAlignment = hAlign

            ' Border colour is fixed to black, so callers control the border only through the four
            ' widths.
            celda.BorderColor = iTextSharp.text.BaseColor.BLACK
            celda.BorderWidthRight = bRight
            celda.BorderWidthLeft = bLeft
            celda.BorderWidthTop = bTop
            celda.BorderWidthBottom = bBottom

            celda.PaddingRight = padRight
            celda.PaddingLeft = padLeft
            celda.PaddingTop = padTop
            celda.PaddingBottom = padBottom

            Return celda
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Builds a borderless cell spanning 3 columns that holds the logo read from
    ''' m_sRutaLogoTortafen, so getDatosConfig must have run before this is called.
    ''' </summary>
    Private Function GetCeldaLogo() As PdfPCell
        Try
            Dim logo As iTextSharp.text.Image
            Dim celda As PdfPCell

            logo = iTextSharp.text.Image.GetInstance(m_sRutaLogoTortafen)
            ' ScalePercent shrinks the image to 46.71% of its natural size before it is placed in
            ' the cell.
            logo.ScalePercent(46.71)

            celda = New PdfPCell

            celda.Colspan = 3
            celda.Image = logo

            'asigna la propiedades
            celda.BorderWidthRight = 0
            celda.BorderWidthLeft = 0
            celda.BorderWidthTop = 0
            celda.BorderWidthBottom = 0
            celda.PaddingLeft = 4

            Return celda

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Function


    ''' <summary>
    ''' Builds a borderless cell spanning 2 columns that holds the logo from m_sRutaLogoAenor,
    ''' scaled to 40%, with 10 points of top padding.
    ''' </summary>
    Private Function GetCeldaLogoAenor() As PdfPCell
        Try
            Dim logo As iTextSharp.text.Image
            Dim celda As PdfPCell

            logo = iTextSharp.text.Image.GetInstance(m_sRutaLogoAenor)
            logo.ScalePercent(40)

            celda = New PdfPCell

            celda.Colspan = 2
            celda.Image = logo

            'asigna la propiedades
            celda.BorderWidthRight = 0
            celda.BorderWidthLeft = 0
            celda.BorderWidthTop = 0
            celda.BorderWidthBottom = 0
            celda.PaddingTop = 10

            Return celda

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Returns an embedded Identity-H font for a style code and colour. Codes 0 and 2 use the
    ''' regular file, codes 1, 3 and 4 use the bold file, code 2 and 3 add italic, and code 4 adds
    ''' underline; any other code returns Nothing.
    ''' </summary>
    Private Function GetFuente(ByVal estilo As Integer, ByVal size As Double, ByVal color As colorFuente)
        Dim fuente As Font
        Dim oColorFuente As iTextSharp.text.BaseColor

        Try

            ' A colorFuente value not listed here leaves oColorFuente as Nothing, and that Nothing
            ' is passed to GetFont.
            Select Case color
                Case colorFuente.negro
                    oColorFuente = New iTextSharp.text.BaseColor(0, 0, 0)
                Case colorFuente.azul
                    oColorFuente = New iTextSharp.text.BaseColor(51, 102, 255)
                Case colorFuente.gris
                    oColorFuente = New iTextSharp.text.BaseColor(128, 128, 128)
                Case colorFuente.azulOscuro
                    oColorFuente = New iTextSharp.text.BaseColor(0, 0, 128)
            End Select

            ' Bold comes from choosing the bold font file rather than from a style flag, so only
            ' NORMAL, ITALIC and UNDERLINE are passed as styles.
            If estilo = 0 Then
                'La fuente en el idioma original
                fuente = FontFactory.GetFont(TIPO_FUENTE, BaseFont.IDENTITY_H, True, size, Font.NORMAL, oColorFuente)

            ElseIf estilo = 1 Then
                'Negrita
                fuente = FontFactory.GetFont(TIPO_FUENTE_BOLD, BaseFont.IDENTITY_H, True, size, Font.NORMAL, oColorFuente)
            ElseIf estilo = 4 Then
                'Negrita subrayado
                fuente = FontFactory.GetFont(TIPO_FUENTE_BOLD, BaseFont.IDENTITY_H, True, size, Font.UNDERLINE, oColorFuente)
            ElseIf estilo = 2 Then
                'italica
                fuente = FontFactory.GetFont(TIPO_FUENTE, BaseFont.IDENTITY_H, True, size, Font.ITALIC, oColorFuente)
            ElseIf estilo = 3 Then
                'Negrita-italica
                fuente = FontFactory.GetFont(TIPO_FUENTE_BOLD, BaseFont.IDENTITY_H, True, size, Font.ITALIC, oColorFuente)
            End If

            Return fuente

        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' Loads the logo paths, folders, special PDF paths, index file name and structure colours into
    ''' fields for a given expedient and document.
    ''' </summary>
    Private Sub getDatosConfig(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim numeradorTemp As EstructuraDocumental

        numeradorTemp = New EstructuraDocumental

        Try
            ' m_sRutaCache is read before the error, empty-delivery and not-valid PDF paths that
            ' are combined with it, so that order has to stay. A missing configuration key raises
            ' an error that is logged and rethrown as LogSavedException, leaving later fields
            ' unset.
            Try
                'logo tortafen

                m_sRutaLogoTortafen = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaImagenImgCertLogoTortafen")

                m_sRutaLogoAenor = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaImagenImgAenor")

                'nombre de carpeta indice
                m_sNombreCarpetaIndice = System.Configuration.ConfigurationSettings.AppSettings("NombreCarpetaDeIndice")

                'ruta estructura documental
                m_sRutaEstructuraDocumental = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPath")

                'ruta temporales
                m_sRutaCache = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectoryCache")

                'ruta estructura documental backup ultima entrega
                m_sRutaBaseBackup = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPathBackupUltimaEntrega")

                'ruta archivo error
                m_sRutaArchivoError = System.IO.Path.Combine(m_sRutaCache, System.Configuration.ConfigurationSettings.AppSettings("NomePDFArquivoProtexido"))

                'ruta archivo entrega vacia
                m_sRutaArchivoEntregaVacia = System.IO.Path.Combine(m_sRutaCache, System.Configuration.ConfigurationSettings.AppSettings("NomePDFEntregaBaleira"))

                'directorio temporal
                m_sDirectorioTemporal = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")

                'ruta archivo no valido
                m_sRutaArchivoNoValido = System.IO.Path.Combine(m_sRutaCache, System.Configuration.ConfigurationSettings.AppSettings("NomePDFArquivoNonValido"))

                'nombre del archivo Indice
                m_sNombreArchivoIndice = numeradorTemp.DameNombreIndice(iIdExpediente, iIdDocumento)

                'color de estructura Importada
                m_oColorEstructuraImportada = New iTextSharp.text.BaseColor(Generic.ServiceComponents.Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings("COLOR_ESTRUCTURA_IMPORTADA")))

                'color de estructura Importada que sustituye
                m_oColorEstructuraSustituyeImportada = New iTextSharp.text.BaseColor(Generic.ServiceComponents.Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings("COLOR_ESTRUCTURA_SUSTITUYE_IMPORTADA")))

                'color de estructura Importada excluida
                m_oColorEstructuraImportadaExcluida = New iTextSharp.text.BaseColor(Generic.ServiceComponents.Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings("COLOR_ESTRUCTURA_IMPORTADA_EXCLUIDA")))

                'color de estructura de envio Completo
                m_oColorEstructuraEnvioCompleto = New iTextSharp.text.BaseColor(Generic.ServiceComponents.Utilities.ColorStringToRGB(System.Configuration.ConfigurationSettings.AppSettings("COLOR_ESTRUCTURA_ENVIO_COMPLETO")))

            Catch ex As Generic.Log.LogSavedException
                Throw ex

            Catch ex As Exception
                Log.Server.LogServer.SaveErrorInLogFile(ex)
                Throw New Log.LogSavedException

            End Try

        Finally
            ' numeradorTemp is only needed for DameNombreIndice, and the reference is released
            ' whether loading succeeded or failed.
            numeradorTemp = Nothing
        End Try

    End Sub

End Class
