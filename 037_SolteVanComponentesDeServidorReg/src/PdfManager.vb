' Builds the XML data for the visa certificate of one document in one expediente, alongside a
' large set of layout and wording constants and per-request fields.
' dSetGetXmlInfoCertificadoVisado stores the ids in fields and calls getDatosConfig and
' GetInfoDocumento. Then, depending on the ActivarTraza setting, it either grafts an Anexo element
' from the trace XML into the document data, or merges in the file listing built by
' GetXmlInfoArchivos. GetXmlInfoArchivos reads structure, file and CVE rows, walks folders,
' subfolders and files, and returns them as an InfoArchivos XML string. It reads the id fields as
' well as its arguments, so it has to run after those fields are set.
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Drawing
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Xml.Xsl
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Resources
Imports Generic.Databases
Imports ZipForge

Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes

Partial Public Class PdfManager
    Inherits MarshalByRefObject

    '*****************
    'CONSTANTES PDF
    '*****************
    Const TAMAÑO_MAXIMO_TABLA_ARCHIVOS As Double = 27.0
    Const TAMAÑO_FILA_ARCHIVO As Double = 0.5
    Const CODIGO_POSICION_X As Integer = 250
    Const CODIGO_POSICION_X_ANEXO As Integer = 245
    Const CODIGO_POSICION_Y As Integer = 755
    Const CODIGO_ANCHO As Integer = 150
    Const CODIGO_ALTO As Integer = 35
    Const CODIGO_TAMAÑO_MAXIMO_BYTES As Integer = 621

    'MARGENES
    Const MARGEN_DERECHO As Integer = 50
    Const MARGEN_IZQUIERDO As Integer = 50
    Const MARGEN_SUPERIOR As Integer = 22
    Const MARGEN_INFERIOR As Integer = 25

    Const MARGEN_DERECHO_REG As Integer = 80
    Const MARGEN_IZQUIERDO_REG As Integer = 80
    Const MARGEN_SUPERIOR_REG As Integer = 40
    Const MARGEN_INFERIOR_REG As Integer = 25

    Const MARGEN_DERECHO_COL As Integer = 100
    Const MARGEN_IZQUIERDO_COL As Integer = 100
    Const MARGEN_SUPERIOR_COL As Integer = 200
    Const MARGEN_INFERIOR_COL As Integer = 100

    'CABECERAS
    Const XML_ENCODING As String = "UTF-8"
    Const XML_STANDALONE As String = "yes"

    'TAMAÑOS DE LETRAS Y LEADINGS
    Const TAMAÑO_LETRA_2 As Double = 7.0
    Const TAMAÑO_LETRA_3 As Double = 6.0
    Const TAMAÑO_LETRA_NORMATIVA As Double = 6.0
    Const TAMAÑO_LETRA_TABLA_DATOS As Double = 7.0
    Const TAMAÑO_LETRA_COLEGIACION As Double = 11.0

    Const LEADING_2 As Double = 9.0
    Const LEADING_COLEGIACION As Double = 16.0
    Const LEADING_NORMATIVA As Double = 7.0

    Const BORDE_TABLA_FINO As Double = 0.5
    Const BORDE_TABLA_NULO As Double = 0.0
    Const TEXTO_ENTREGA_VACIA As String = "ENTREGA BALEIRA"
    Const TEXTO_ARCHIVO_PROTEGIDO As String = ": Arquivo protexido"
    Const TEXTO_ARCHIVO_NO_VALIDO As String = ": Arquivo non válido"

    Const ID_TIPO_TRABAJO_GRUPO_OTROS_TRABAJOS As Integer = 3

    ''' <summary>
    ''' dSetGetXmlInfoCertificadoVisado assigns this value to m_iIdIdioma unconditionally, so the
    ''' visa certificate path always runs with this language id.
    ''' </summary>
    Const ID_IDIOMA_GALLEGO As Integer = 2

    'CONSTANTES ESTÁTICAS
    Const ID_TIPO_DOCUMENTO_TITULO_CFO As Integer = 7

    'MOTIVOS CERTIFICADOS
    Const MOTIVO_CERT_COLEGIACION_ES As String = "Certificado de colegiación"
    ''' <summary>
    ''' The certificate reasons come in Spanish, Galician and English wordings. For projects and
    ''' visas, the Spanish and Galician strings are identical.
    ''' </summary>
    Const MOTIVO_CERT_COLEGIACION_GL As String = "Certificado de colexiación"

    Const MOTIVO_CERT_COLEGIACION_IN As String = "Membership Certificate"

    Const MOTIVO_CERT_PROYECTOS_ES As String = "Listado de Documentación tramitada"
    Const MOTIVO_CERT_PROYECTOS_GL As String = "Listado de Documentación tramitada"

    Const MOTIVO_CERT_PROYECTOS_IN As String = "Documentation project list"

    Const MOTIVO_CERT_VISADO_ES As String = "Certificado de Visado"
    Const MOTIVO_CERT_VISADO_GL As String = "Certificado de Visado"

    Const ESPACIO_MOTIVO_CERT_COLEGIACION As String = " "

    'CONSTANTES STATICAS PUBLICAS
    Public Const NUMERO_CARACTERES_CONTADOR As Integer = 8
    Public Const NUMERO_CARACTERES_ALEATORIO As Integer = 10
    Public Const USUARIO_DEFAULT As String = "sa"
    'CONSTANTES PARA CVE
    Public Const LOCALIZACION_FIRMA As String = "Santiago de Compostela"
    Public Const TEXTO_CVE_LINEA_1 As String = "Código de verificación electrónico (CVE): "
    Public Const TEXTO_CVE_LINEA_2 As String = "Fecha-hora: "
    Public Const TEXTO_CVE_LINEA_3 As String = "La validez de este documento se puede comprobar en la"
    Public Const TEXTO_CVE_LINEA_4 As String = "zona de verificación de la web del TORTAFEN www.tortafen.example/cve"

    ''' <summary>
    ''' These are the Galician counterparts of the four CVE text lines above. The first line is the
    ''' same in both languages; the other three differ.
    ''' </summary>
    Public Const TEXTO_CVE_LINEA_1_G As String = "Código de verificación electrónico (CVE): "
    Public Const TEXTO_CVE_LINEA_2_G As String = "Data-hora: "
    Public Const TEXTO_CVE_LINEA_3_G As String = "A validez deste documento pódese comprobar na"
    Public Const TEXTO_CVE_LINEA_4_G As String = "zona de verificación da web do TORTAFEN www.tortafen.example/cve"

    Public Const CVE_COORDENADA_X As Integer = 490
    Public Const CVE_COORDENADA_Y As Integer = 350
    Public Const CVE_PLANTILLA_ANCHO As Integer = 300
    Public Const CVE_PLANTILLA_ALTO As Integer = 180
    Public Const CVE_TAMANO_FUENTE As Integer = 6
    Public Const CVE_TEXTO_COORDENADA_X As Integer = 100
    Public Const CVE_TEXTO_COORDENADA_Y As Integer = 75
    Public Const CVE_TEXTO_LEADING As Integer = 10
    Public Const CVE_OFFSET As Integer = 125
    Public Const CVE_BARCODE_COORDENADA_X As Integer = 535
    Public Const CVE_BARCODE_COORDENADA_Y As Integer = 256
    Public Const CVE_BARCODE_ANCHO As Integer = 35
    Public Const CVE_BARCODE_ALTO As Integer = 15
    Public Const CVE_MOTIVO_CERTIFICADO_CURSO_ES As String = "Certificado de asistencia al curso "
    Public Const CVE_MOTIVO_CERTIFICADO_CURSO_GL As String = "Certificado de asistencia ao curso "

    Dim Documento As Document
    Dim xml As XmlDataDocument

    ''' <summary>
    ''' dSetGetXmlInfoCertificadoVisado sets these ids, and GetXmlInfoArchivos reads them for the
    ''' CVE query and the last-delivery lookup, so they carry state from one method to the other.
    ''' </summary>
    Dim m_iIdExpediente As Integer
    Dim m_iIdDocumento As Integer
    Dim m_iIdEntidad As Integer

    Dim m_iIdSello As Integer

    Dim m_dSetInfoArchivos As DataSet
    Dim m_dtDirecciones As DataTable
    Dim m_dtExpediente As DataTable
    Dim m_dtDocumento As DataTable
    Dim m_dtColegiados As DataTable
    Dim m_dtEncargantes As DataTable
    Dim m_dtDatosTecnicos As DataTable
    Dim m_dtTiposModificaciones As DataTable
    Dim m_sCodDelegacionTramite As String
    Dim m_sRutaEstructuraDocumental As String
    Dim m_sRutaLogoTortafen As String
    Dim m_sRutaLogoAenor As String

    Dim m_dbtrans As IDbTransaction
    Dim m_sRutaCertificado As String

    Dim m_sNombreCarpetaIndice As String

    Dim m_iIdIdioma As Integer
    Dim bEsTipoTres As Boolean
    Dim m_bDocumentoCustodiaIteVigo As Boolean

    Dim m_sDirectorioTemporal As String
    Dim copy As PdfCopy
    Dim m_sRutaCache As String
    Dim m_sRutaArchivoError As String
    Dim m_sRutaArchivoEntregaVacia As String
    Dim m_sRutaBaseBackup As String
    Dim m_sRutaArchivoNoValido As String
    Dim m_sRutaImagenMarcoArchivoNuevo As String
    Dim m_sRutaImagenMarcoArchivoSustituido As String

    Dim m_sNombreArchivoIndice As String
    Dim m_oRutasArchivosEliminar As ArrayList

    Dim m_oColorEstructuraImportada As BaseColor
    Dim m_oColorEstructuraSustituyeImportada As BaseColor
    Dim m_oColorEstructuraImportadaExcluida As BaseColor
    Dim m_oColorEstructuraEnvioCompleto As BaseColor
    Dim m_iIdColegiado As Integer
    Private Property xmlAnexo As Object



#Region "certificados"
    ''' <summary>
    ''' The constructor body is empty, but its handler shows the error pattern used throughout. An
    ''' exception that is already a LogSavedException is rethrown untouched, so it is written only
    ''' once. Any other exception is logged and replaced by a fresh LogSavedException, which hides
    ''' the original from the caller.
    ''' </summary>
    Public Sub New()
        Try


        Catch oErrorGenerator As Generic.Log.LogSavedException
            Throw oErrorGenerator
        Catch oException As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(oException)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Returns the document data as XML for the visa certificate. In the non-trace branch,
    ''' GetInfoDocumento must yield a Documento table with at least one row, because row 0 receives
    ''' the visa date.
    ''' </summary>
    Public Function dSetGetXmlInfoCertificadoVisado(ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer, _
                                            ByVal dtFechaVisado As Date, ByVal dbtrans As IDbTransaction) As XmlDocument
        Try
            Dim xmlVisado As XmlDocument
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_iIdIdioma = ID_IDIOMA_GALLEGO
            ' Only the field is cleared. GetXmlInfoArchivos and GetXmlInfoArchivosTraza receive
            ' the dbtrans argument directly instead of this field.
            m_dbtrans = Nothing

            getDatosConfig(iIdExpediente, iIdDocumento)

            Dim dsInfociones As DataSet = Me.GetInfoDocumento()

            ' A setting value of 1 selects the trace branch, and any other number takes the
            ' file-listing branch. A non-numeric value fails the conversion and ends in the
            ' generic error handler.
            If CType(ConfigurationSettings.AppSettings.Get("ActivarTraza"), Double) = 1 Then

                Dim xml As String = GetXmlInfoArchivosTraza(iIdExpediente, iIdDocumento, dtFechaVisado, dbtrans)

                Dim xd As New XmlDocument()
                xd.LoadXml(xml)

                Dim xmldata As New XmlDocument()
                xmldata.LoadXml(dsInfociones.GetXml())

                ' Only the first Anexo element of the trace XML is used; without one, the document
                ' data is returned as is. In this branch the visa date is not written into the
                ' Documento row; it only goes to GetXmlInfoArchivosTraza.
                If xd.GetElementsByTagName("Anexo").Item(0) IsNot Nothing Then
                    Dim xmlna As XmlElement = xd.GetElementsByTagName("Anexo").Item(0)
                    ' ImportNode with True copies the element and its whole subtree into xmldata's
                    ' document, which InsertBefore requires of a node from another document.
                    Dim xma As XmlElement = xmldata.ImportNode(xmlna, True)
                    ' The annex goes under the NewDataSet root, just before the first Direcciones
                    ' element. If there is no Direcciones element, the reference is Nothing and
                    ' InsertBefore appends the annex as the last child. If no NewDataSet element
                    ' exists, this line throws.
                    xmldata.GetElementsByTagName("NewDataSet")(0).InsertBefore(xma, xmldata.GetElementsByTagName("Direcciones")(0))

                End If
                Return xmldata
            Else
                Dim dSetArchivos As DataSet
                Dim xml As String = GetXmlInfoArchivos(iIdExpediente, iIdDocumento, dbtrans)
                Dim xd As New XmlDataDocument


                xd.LoadXml(xml)

                ' No schema is supplied, so ReadXml infers the tables and columns from the element
                ' nesting of the InfoArchivos XML.
                Dim xnr As New XmlNodeReader(xd)
                dSetArchivos = New DataSet()

                dSetArchivos.ReadXml(xnr)
                xnr.Close()

                ' The visa date is set before the merge so that it appears in the XML produced
                ' below. Rows(0) throws if the Documento table is empty.
                dsInfociones.Tables("Documento").Rows(0).Item("fecha_visado") = dtFechaVisado

                ' Merge adds the inferred file-listing tables to the document dataset, so the
                ' returned XML holds both.
                dsInfociones.Merge(dSetArchivos)

                Dim xmldata As New XmlDocument()
                xmldata.LoadXml(dsInfociones.GetXml())
                Return xmldata
            End If

        Catch oErrorGenerator As Generic.Log.LogSavedException
            Throw oErrorGenerator
        Catch oException As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(oException)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Builds an InfoArchivos element with one Carpeta per header folder. Each Carpeta holds
    ''' SubCarpeta elements containing SubArchivo files, plus direct Archivo files, in the order the
    ''' rows appear. The CVE query and BuscarUltimaEntrega use m_iIdExpediente and m_iIdDocumento
    ''' rather than the parameters, so the caller has to set those fields to the same ids first.
    ''' </summary>
    Private Function GetXmlInfoArchivos(ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer, _
                                            ByVal dbtrans As IDbTransaction) As String
        Try

            Dim xmlInfoArchivos As New XmlDocument()
            Dim xmlNodeArchivos As XmlElement = xmlInfoArchivos.CreateElement("InfoArchivos")


            Dim oEstructura As New EstructuraDocumental()

            Dim dSetFicheros As New DataSet

            Dim dbCmd As IDbCommand = ConsultasEstructuras.dbCmdSelectEstructuraDocumentalParaCertificado(iIdExpediente, iIdDocumento)

            ' The first query gets the transaction even when it is Nothing, whereas the second
            ' gets one only when it exists.
            dbCmd.Transaction = dbtrans

            ' All three queries fill one DataSet under distinct table names, which the Select
            ' lookups below address by name.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetFicheros, "EstructuraDocumental")

            dbCmd = ConsultasEstructuras.dbCmdSelectArchivosDeEstructuras(iIdExpediente, iIdDocumento)

            If dbtrans IsNot Nothing Then
                dbCmd.Transaction = dbtrans
            End If

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetFicheros, "Archivos")

            dbCmd = ConsultasEstructuras.dbCmdSelectArchivosCVE(m_iIdExpediente, m_iIdDocumento)
            dbCmd.Transaction = dbtrans

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetFicheros, "Archivos_CVE")

            ' The latest delivery number, as text, is passed with each row to esCarpetaCabecera to
            ' decide which rows become top-level Carpeta elements.
            Dim sVersionEntrega As String = oEstructura.BuscarUltimaEntrega(dbtrans, m_iIdExpediente, m_iIdDocumento).ToString()

            ' Each nesting level rescans every structure row. With n rows, the subfolder scan can
            ' reach n*n*n row visits; for example, 100 rows can mean a million checks.
            For i As Integer = 0 To dSetFicheros.Tables("EstructuraDocumental").Rows.Count - 1

                Dim ei As DataRow = dSetFicheros.Tables("EstructuraDocumental").Rows(i)

                If esCarpetaCabecera(ei, sVersionEntrega) Then
                    'Je suis a la racine!!! 
                    Dim xmlNodeCarpeta As XmlElement = xmlInfoArchivos.CreateElement("Carpeta")
                    CrearElementoXML_v2(xmlInfoArchivos, xmlNodeCarpeta, "NombreCarpeta", ei("Titulo"))

                    Dim idRacine = CInt(ei("id_Estructura"))
                    For j As Integer = 0 To dSetFicheros.Tables("EstructuraDocumental").Rows.Count - 1

                        Dim ej As DataRow = dSetFicheros.Tables("EstructuraDocumental").Rows(j)
                        'Je cherche le nom de son pere'
                        If Not IsDBNull(ej("id_Estructura_Padre")) Then
                            ' The parent id is compared with the root id as text under late
                            ' binding. So a parent value of 12 matches idRacine 12 whether the
                            ' column holds a number or a string.
                            If ej("id_Estructura_Padre") = idRacine.ToString Then
                                ' Only children without a Fecha_Final are listed. A row that has a
                                ' final date is skipped together with everything beneath it.
                                If IsDBNull(ej("Fecha_Final")) Then
                                    'Je suis l'enfant
                                    If ej("id_tipo_estructura") = TiposEstructuras.DirectorioBasico Or ej("id_tipo_estructura") = TiposEstructuras.Directorio Then
                                        Dim xmlNodeSubCarpeta As XmlElement = xmlInfoArchivos.CreateElement("SubCarpeta")

                                        CrearElementoXML_v2(xmlInfoArchivos, xmlNodeSubCarpeta, "NombreSubCarpeta", ej("Titulo"))

                                        Dim idSousRacine = CInt(ej("id_Estructura"))

                                        For k As Integer = 0 To dSetFicheros.Tables("EstructuraDocumental").Rows.Count - 1
                                            Dim ek As DataRow = dSetFicheros.Tables("EstructuraDocumental").Rows(k)
                                            ' esArchivo decides, for each row, whether it is
                                            ' listed as a SubArchivo under the current subfolder
                                            ' id.
                                            If esArchivo(ek, idSousRacine) Then
                                                'Je suis le fils!!'
                                                Dim idArchivo As Integer = ek("Id_Estructura")
                                                ' Inside a subfolder, any of three failures raises
                                                ' an exception that ends the whole call in the error
                                                ' handler: a missing Archivos row, a failed page
                                                ' count, or a missing Archivos_CVE row. This differs
                                                ' from the direct files below.
                                                Dim ruta As String = dSetFicheros.Tables("Archivos").Select(" id_Estructura=" & idArchivo)(0).Item("ruta")
                                                Dim paginas As String = DamePaginasDocPdf(ruta)
                                                Dim xmlNodeSubArchivo As XmlElement = xmlInfoArchivos.CreateElement("SubArchivo")
                                                CrearElementoXML_v2(xmlInfoArchivos, xmlNodeSubArchivo, "Nombre", ek("Titulo"))
                                                CrearElementoXML_v2(xmlInfoArchivos, xmlNodeSubArchivo, "Paginas", paginas)
                                                Dim sCve As String = dSetFicheros.Tables("Archivos_CVE").Select("Id_Estructura = " & ek("Id_Estructura"))(0).Item("CVE")
                                                CrearElementoXML_v2(xmlInfoArchivos, xmlNodeSubArchivo, "CVE", sCve)
                                                xmlNodeSubCarpeta.AppendChild(xmlNodeSubArchivo)
                                            End If
                                        Next
                                        xmlNodeCarpeta.AppendChild(xmlNodeSubCarpeta)
                                    End If

                                    If ej("id_tipo_estructura") = TiposEstructuras.FicheroBasico Or ej("id_tipo_estructura") = TiposEstructuras.Fichero Then

                                        Dim idArchivo As Integer = ej("Id_Estructura")
                                        Dim ruta As String = dSetFicheros.Tables("Archivos").Select(" id_Estructura=" & idArchivo)(0).Item("ruta")
                                        Dim paginas As String
                                        ' For a direct file, a failed page count is tolerated and
                                        ' leaves Paginas empty.
                                        Try
                                            paginas = DamePaginasDocPdf(ruta)
                                        Catch
                                            paginas = ""
                                        End Try

                                        Dim xmlNodeArchivo As XmlElement = xmlInfoArchivos.CreateElement("Archivo")
                                        CrearElementoXML_v2(xmlInfoArchivos, xmlNodeArchivo, "Nombre", ej("Titulo"))
                                        CrearElementoXML_v2(xmlInfoArchivos, xmlNodeArchivo, "Paginas", paginas)
                                        Dim sCVE As String = ""

                                        ' The CVE match is checked before indexing, so a direct
                                        ' file without a CVE row gets an empty CVE element instead
                                        ' of an error.
                                        If dSetFicheros.Tables("Archivos_CVE").Select("Id_Estructura = " & ej("Id_Estructura")).GetLength(0) > 0 Then
                                            sCVE = dSetFicheros.Tables("Archivos_CVE").Select("Id_Estructura = " & ej("Id_Estructura"))(0).Item("CVE")
                                        End If

                                        CrearElementoXML_v2(xmlInfoArchivos, xmlNodeArchivo, "CVE", sCVE)

                                        xmlNodeCarpeta.AppendChild(xmlNodeArchivo)

                                    End If
                                End If

                            End If
                        End If

                    Next
                    ' A Carpeta is appended even when none of its rows produced children.
                    xmlNodeArchivos.AppendChild(xmlNodeCarpeta)
                End If
            Next

            ' OuterXml returns the tree without an XML declaration, since none was created here.
            xmlInfoArchivos.AppendChild(xmlNodeArchivos)
            Return xmlInfoArchivos.OuterXml

        Catch oErrorGenerator As Generic.Log.LogSavedException
            Throw oErrorGenerator
        Catch oException As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(oException)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function
#End Region
End Class
