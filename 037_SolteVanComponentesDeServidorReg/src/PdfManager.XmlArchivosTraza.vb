' Builds the data behind a visa certificate and renders the certificate to PDF.
' GetXmlInfoArchivosTraza reads a flat file tree from the central database and walks it in three
' passes: top folders under the last delivery, their directory subfolders, and the current files
' of each. It emits an "Anexo" document with an InfoArchivos section and an InfoArchivosFisico
' section built from the physical-documentation query. GetNombreCarpetaParaCertificado supplies
' certificate titles for folders tied to a documentary group. GenerarInformeVisado takes XML from
' dSetGetXmlInfoCertificadoVisado, saves it to a temporary file, picks an XSL-FO template and
' writes the PDF bytes. Every query runs in the caller's transaction, and unexpected errors are
' logged and rethrown as LogSavedException.
Imports SolteVan.ComponentesDeServidor.ArquitectosPaginaNet
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Imports System.Xml
Imports System.Xml.XPath
Imports Generic.WorkFlow
Imports System.IO
Imports System.Configuration
Imports System.Xml.Serialization
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Drawing.Imaging
Imports System.Drawing
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports System.Data.OleDb
Imports iTextSharp.text
Imports ZipForge
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.GestionEconomica


Partial Public Class PdfManager
    Inherits MarshalByRefObject

#Region "Crear informe de visado en pdf a partir de los datos obtenidos del xml. Sirve para generar el visado del certificado."
    ''' <summary>
    ''' Returns the annex as an XML string shaped Anexo &gt; InfoArchivos &gt; Carpeta
    ''' (NombreCarpeta, SubCarpeta &gt; SubArchivo..., Archivo...) followed by Anexo &gt;
    ''' InfoArchivosFisico &gt; CarpetaFisica.... Elements are built detached and hooked to their
    ''' parents bottom-up, so a folder or subfolder is discarded simply by never appending it.
    ''' </summary>
    Private Function GetXmlInfoArchivosTraza(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dtFechaVisado As Date, ByVal dbtrans As IDbTransaction) As String
        Dim cmd As IDbCommand
        Dim documento1 As Documento
        Dim dsDatos As DataSet
        Dim dsEstructuraDocumental As EstructuraDocumental
        Dim xml As XmlDocument
        Try
            ' The file query and the last-delivery lookup use the instance fields m_iIdExpediente
            ' and m_iIdDocumento. The traceability check and the physical-documentation query
            ' further down use the iIdExpediente and iIdDocumento parameters.
            cmd = Consultas.dbCmdSelectArchivosParaCompendiar(Me.m_iIdExpediente, m_iIdDocumento)
            cmd.Transaction = dbtrans
            dsDatos = New DataSet()

            ' All folders and files land in one table, "Archivos", linked by Id_Estructura_Padre.
            ' Every level below is found with DataTable.Select filters on this table, not with
            ' further queries.
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "Archivos")
            Dim trFiles As DataRow
            Dim trEstr As DataRow
            Dim trEstrFiles As DataRow
            Dim anexoElem As XmlElement
            Dim archivosRaizElem As XmlElement
            Dim carpeta As XmlElement
            Dim archivo As XmlElement
            Dim subcarpeta As XmlElement
            Dim subarchivo As XmlElement
            Dim RutaAbsoluta As String
            Dim NumeroPaginas As String
            Dim sCVE As String
            Dim bSubCarpetasTienenPdfs As Boolean
            Dim SearchExp As String
            Dim NombreCarpeta As String
            Dim bEntra As Boolean
            Dim iIdDocumentoArbol As Integer
            Dim trFilesArray As DataRow()
            xml = New XmlDataDocument
            anexoElem = xml.CreateElement("Anexo")
            archivosRaizElem = xml.CreateElement("InfoArchivos")
            dsEstructuraDocumental = New EstructuraDocumental
            ' codArbol is the structure id of the last delivery's root. It is concatenated into
            ' the Select filter text, so it must render as a number the DataTable expression
            ' syntax accepts.
            Dim codArbol As String = dsEstructuraDocumental.BuscarUltimaEntrega(dbtrans, m_iIdExpediente, m_iIdDocumento).ToString
            Dim RowsArbol As DataRow()
            'Recorremos las carpetas que tengan documentos.
            RowsArbol = dsDatos.Tables("Archivos").Select("Id_Estructura_Padre = " & codArbol)
            ' A top folder is skipped when Mostrar_En_Certificado is non-null and 0, or when its
            ' Id_Documentacion equals the configured IdDocumentacionDeCarpetaDeIndice. A null
            ' Mostrar_En_Certificado counts as shown.
            For Each trEstr In RowsArbol
                'Sólo las que no estén marcadas como NO mostrar en el certificado y que no sea la carpeta de índice inicial
                If Not (((Not trEstr("Mostrar_En_Certificado") Is System.DBNull.Value) AndAlso trEstr("Mostrar_En_Certificado") = 0) OrElse trEstr("Id_Documentacion") = CInt(ConfigurationSettings.AppSettings.Get("IdDocumentacionDeCarpetaDeIndice"))) Then
                    carpeta = xml.CreateElement("Carpeta")
                    ' Without a documentary group the stored folder name is used; with one, the
                    ' certificate title is looked up in Castellano.
                    If trEstr("Id_Grupo_Documental") Is System.DBNull.Value Then
                        NombreCarpeta = CStr(trEstr("Nombre_carpeta"))
                    Else
                        'si no tiene título de certificado en la bbdd le dejo poner el nombre que tiene.
                        NombreCarpeta = GetNombreCarpetaParaCertificado(CInt(trEstr("Id_Grupo_Documental")), CInt(trEstr("Id_Documentacion")), Constantes.Idiomas.Castellano, dbtrans)
                    End If
                    ' GetNombreCarpetaParaCertificado returns "" when no title exists, so that
                    ' case falls back to Nombre_Carpeta. For example, a group whose
                    ' Titulo_Certificado is null gives "", and the folder keeps its own name.
                    CrearElementoXML(xml, carpeta, "NombreCarpeta", IIf(NombreCarpeta = "", trEstr("Nombre_Carpeta"), NombreCarpeta))

                    'recorremos la carpeta que contiene los subcarpetas
                    SearchExp = "Id_Estructura_Padre = " & trEstr("Id_Estructura") & " AND (Id_Tipo_Estructura = " & TiposEstructuras.Directorio & " OR Id_Tipo_Estructura = " & TiposEstructuras.DirectorioBasico & ")"

                    ' Tracks whether this folder holds any current file, either in a subfolder or
                    ' directly under it. Only then is the folder appended to InfoArchivos, so
                    ' empty folders vanish from the certificate.
                    bSubCarpetasTienenPdfs = False
                    ' Only one level of subfolders is visited, and only rows of type Directorio or
                    ' DirectorioBasico. Hidden subfolders follow the same Mostrar_En_Certificado
                    ' rule as top folders, but with no index-folder exclusion.
                    For Each trEstrFiles In dsDatos.Tables("Archivos").Select(SearchExp)
                        'Sólo las que no estén marcadas como NO mostrar en el certificado
                        If Not (((Not trEstrFiles("Mostrar_En_Certificado") Is System.DBNull.Value) AndAlso trEstrFiles("Mostrar_En_Certificado") = 0)) Then
                            subcarpeta = xml.CreateElement("SubCarpeta")
                            If trEstrFiles("Id_Grupo_Documental") Is System.DBNull.Value Then
                                NombreCarpeta = CStr(trEstrFiles("Nombre_carpeta"))
                            Else
                                NombreCarpeta = GetNombreCarpetaParaCertificado(CInt(trEstrFiles("Id_Grupo_Documental")), CInt(trEstrFiles("Id_Documentacion")), Constantes.Idiomas.Castellano, dbtrans)
                            End If
                            CrearElementoXML(xml, subcarpeta, "NombreSubCarpeta", IIf(NombreCarpeta = "", trEstrFiles("Nombre_Carpeta"), NombreCarpeta))
                            'MODIFICACION VIGO FASE2: Para ver si se compendia la subcarpeta
                            Dim hayDocs As Boolean
                            ' Current files are rows of type Fichero with no Fecha_Final.
                            ' SearchExp is overwritten here and rebuilt for the root files after
                            ' the subfolder loop.
                            SearchExp = "Id_Estructura_Padre = " & trEstrFiles("Id_Estructura") & " AND Id_Tipo_Estructura = " & TiposEstructuras.Fichero & " AND Fecha_Final IS NULL"
                            trFilesArray = dsDatos.Tables("Archivos").Select(SearchExp)
                            ' A subfolder whose element was built but which has no current files
                            ' is dropped when it is appended conditionally after the loop.
                            hayDocs = trFilesArray.Length > 0
                            If hayDocs Then bSubCarpetasTienenPdfs = True
                            For Each trFiles In trFilesArray
                                RutaAbsoluta = CStr(trFiles("ruta"))
                                Try
                                    ' Reads the PDF's page count. Any failure leaves the Paginas
                                    ' element empty instead of aborting the annex, so one
                                    ' unreadable file does not block the certificate.
                                    NumeroPaginas = DamePaginasDocPdf(RutaAbsoluta)
                                Catch ex As Exception
                                    NumeroPaginas = ""
                                End Try
                                subarchivo = xml.CreateElement("SubArchivo")
                                CrearElementoXML(xml, subarchivo, "Nombre", trFiles("Nombre_Archivo"))
                                CrearElementoXML(xml, subarchivo, "Paginas", NumeroPaginas)
                                sCVE = ""
                                ' A null CVE is written as an empty element rather than left out,
                                ' so every SubArchivo carries the same child set.
                                If Not trFiles("CVE") Is System.DBNull.Value Then sCVE = trFiles("CVE")
                                CrearElementoXML(xml, subarchivo, "CVE", sCVE)

                                'Esta variable se usa para asignar fechas de entrada o de visado,.... depende, más abajo se asignan valores
                                bEntra = True
                                ' The stamp type comes from the subfolder row, not the file row,
                                ' so every file in a subfolder shares it. A missing type is
                                ' written as ConSello. Any other type sets bEntra to False, which
                                ' switches the date to Fecha_Entrada.
                                If Not trEstrFiles("Id_Tipo_Sello") Is System.DBNull.Value Then
                                    CrearElementoXML(xml, subarchivo, "TipoSello", trEstrFiles("Id_Tipo_Sello"))
                                    If trEstrFiles("Id_Tipo_Sello") <> ComponentesDeServidor.Constantes.TiposSelloEnEstampador.ConSello Then
                                        bEntra = False
                                    End If
                                Else
                                    CrearElementoXML(xml, subarchivo, "TipoSello", ComponentesDeServidor.Constantes.TiposSelloEnEstampador.ConSello)
                                End If
                                'Si no está visado hay que coger los datos de entrada, porque no está en documentación oficial
                                If trFiles("Importada_Version_Procedencia") Is System.DBNull.Value OrElse trFiles("Importada_Version_Procedencia") = 0 Then
                                    ' A null or 0 Importada_Version_Procedencia marks a file
                                    ' belonging to the current document. It gets VisadoActual 1
                                    ' and the current expedient and document codes.
                                    CrearElementoXML(xml, subarchivo, "VisadoActual", 1)
                                    CrearElementoXML(xml, subarchivo, "CodigoExpediente", trFiles("Expediente_Codigo"))
                                    CrearElementoXML(xml, subarchivo, "CodigoDocumento", trFiles("Id_Documento"))
                                    ' bug0002044
                                    If bEntra Then
                                        ' A stamped file with no Fecha_Visado yet takes
                                        ' dtFechaVisado. For example, with ConSello and a null
                                        ' Fecha_Visado, the certificate's own visa date is
                                        ' written. IIf evaluates both branches, which is harmless
                                        ' here because both are plain values.
                                        CrearElementoXML(xml, subarchivo, "Fecha", IIf(trFiles("Fecha_Visado") Is System.DBNull.Value, dtFechaVisado, trFiles("Fecha_Visado")))
                                    Else
                                        CrearElementoXML(xml, subarchivo, "Fecha", trFiles("Fecha_Entrada"))
                                    End If
                                    ' fin bug0002044
                                Else
                                    ' Files imported from an earlier version carry their original
                                    ' expedient, document and visa date. The original date gets no
                                    ' dtFechaVisado fallback.
                                    CrearElementoXML(xml, subarchivo, "VisadoActual", 0)
                                    CrearElementoXML(xml, subarchivo, "CodigoExpediente", trFiles("Expediente_Codigo_Original"))
                                    CrearElementoXML(xml, subarchivo, "CodigoDocumento", trFiles("Id_Documento_Original"))
                                    ' ---- bug0002044 ------
                                    If bEntra Then
                                        CrearElementoXML(xml, subarchivo, "Fecha", trFiles("Fecha_Visado_Original"))
                                    Else
                                        CrearElementoXML(xml, subarchivo, "Fecha", trFiles("Fecha_Entrada"))
                                    End If

                                    ' bug 0002044
                                End If
                                subcarpeta.AppendChild(subarchivo)
                            Next
                            If hayDocs Then carpeta.AppendChild(subcarpeta)
                        End If
                    Next

                    'recorremos los archivos raiz que cuelgan directamente de la carpeta
                    SearchExp = "Id_Estructura_Padre = " & trEstr("Id_Estructura") & " AND Id_Tipo_Estructura = " & TiposEstructuras.Fichero & " AND Fecha_Final IS NULL"
                    trFilesArray = dsDatos.Tables("Archivos").Select(SearchExp)
                    ' Direct files also count toward keeping the folder. Or evaluates both
                    ' operands, which is harmless for these cheap checks.
                    bSubCarpetasTienenPdfs = bSubCarpetasTienenPdfs Or trFilesArray.Length > 0
                    For Each trFiles In trFilesArray
                        RutaAbsoluta = CStr(trFiles("ruta"))
                        Try
                            NumeroPaginas = DamePaginasDocPdf(RutaAbsoluta)
                        Catch ex As Exception
                            NumeroPaginas = ""
                        End Try
                        archivo = xml.CreateElement("Archivo")
                        CrearElementoXML(xml, archivo, "Nombre", trFiles("Nombre_Archivo"))
                        CrearElementoXML(xml, archivo, "Paginas", NumeroPaginas)
                        sCVE = ""
                        If Not trFiles("CVE") Is System.DBNull.Value Then sCVE = trFiles("CVE")
                        CrearElementoXML(xml, archivo, "CVE", sCVE)

                        'Esta variable se usa para asignar fechas de entrada o de visado,.... depende, más abajo se asignan valores
                        bEntra = True
                        ' For files hanging directly from the top folder, the stamp type is taken
                        ' from that folder's row.
                        If Not trEstr("Id_Tipo_Sello") Is System.DBNull.Value Then
                            CrearElementoXML(xml, archivo, "TipoSello", trEstr("Id_Tipo_Sello"))
                            If trEstr("Id_Tipo_Sello") <> ComponentesDeServidor.Constantes.TiposSelloEnEstampador.ConSello Then
                                bEntra = False
                            End If
                        Else
                            CrearElementoXML(xml, archivo, "TipoSello", ComponentesDeServidor.Constantes.TiposSelloEnEstampador.ConSello)
                        End If
                        'Si no está visado hay que coger los datos de entrada, porque no está en documentación oficial
                        If trFiles("Importada_Version_Procedencia") Is System.DBNull.Value OrElse trFiles("Importada_Version_Procedencia") = 0 Then
                            CrearElementoXML(xml, archivo, "VisadoActual", 1)
                            CrearElementoXML(xml, archivo, "CodigoExpediente", trFiles("Expediente_Codigo"))
                            CrearElementoXML(xml, archivo, "CodigoDocumento", trFiles("Id_Documento"))

                            'BUG 0002044
                            If bEntra Then
                                CrearElementoXML(xml, archivo, "Fecha", IIf(trFiles("Fecha_Visado") Is System.DBNull.Value, dtFechaVisado, trFiles("Fecha_Visado")))
                            Else
                                CrearElementoXML(xml, archivo, "Fecha", trFiles("Fecha_Entrada"))
                            End If
                            'fin bug 0002044

                        Else
                            CrearElementoXML(xml, archivo, "VisadoActual", 0)
                            CrearElementoXML(xml, archivo, "CodigoExpediente", trFiles("Expediente_Codigo_Original"))
                            CrearElementoXML(xml, archivo, "CodigoDocumento", trFiles("Id_Documento_Original"))
                            'BUG 0002044
                            If bEntra Then
                                CrearElementoXML(xml, archivo, "Fecha", trFiles("Fecha_Visado_Original"))
                            Else
                                CrearElementoXML(xml, archivo, "Fecha", trFiles("Fecha_Entrada"))
                            End If
                            'fin bug 0002044
                        End If


                        ' Direct files are appended after the subfolders, so each Carpeta lists
                        ' its SubCarpeta elements before its Archivo elements.
                        carpeta.AppendChild(archivo)
                    Next

                    If bSubCarpetasTienenPdfs Then archivosRaizElem.AppendChild(carpeta)
                End If
            Next
            anexoElem.AppendChild(archivosRaizElem)

            ' When the expedient has traceability, -1 is passed as the document id to the
            ' physical-documentation query. Otherwise the requested document is passed.
            documento1 = New Documento
            'Cambio campos cabecera si el expediente tiene trazabilidad
            If documento1.bExpedienteTieneTrazabilidad(iIdExpediente, dbtrans) Then
                iIdDocumentoArbol = -1
            Else
                iIdDocumentoArbol = iIdDocumento
            End If
            ' The first command is disposed before the variable is reused. The Finally block then
            ' disposes the second one.
            cmd.Dispose()
            cmd = Consultas.dbCmdSelectDatosDocumentacionFisica(iIdExpediente, iIdDocumentoArbol, Constantes.Idiomas.Castellano)
            cmd.Transaction = dbtrans
            ' The physical rows go into a second table, "DocumentacionFisica", in the same
            ' DataSet, next to "Archivos".
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "DocumentacionFisica")
            ' dsDatos y la estructura documental obtenida en el xml de entrada(EstructuraDocumentalFisica)
            ' son la misma estructura pero en el que el primero tiene datos de visado
            ' y el xml tiene la estructura documental correcta dispuesta para su impresión
            Dim carpetaFisica As XmlElement
            archivosRaizElem = xml.CreateElement("InfoArchivosFisico")
            ' With no table or no rows, an empty InfoArchivosFisico is still appended, so the
            ' annex always has both sections.
            If Not dsDatos.Tables("DocumentacionFisica") Is Nothing AndAlso dsDatos.Tables("DocumentacionFisica").Rows.Count > 0 Then
                For Each trEstr In dsDatos.Tables("DocumentacionFisica").Rows
                    'Sólo las que no estén marcadas como NO mostrar en el certificado
                    If Not (((Not trEstr("Mostrar_En_Certificado") Is System.DBNull.Value) AndAlso trEstr("Mostrar_En_Certificado") = 0)) Then
                        carpetaFisica = xml.CreateElement("CarpetaFisica")
                        'si no tiene título de certificado en la bbdd le dejo poner el nombre que tiene.
                        NombreCarpeta = CStr(trEstr("Documentacion"))
                        'BUG 0002043 si tiene pongo el titulo epigrafe y titulo + epigrafe
                        If Not trEstr("Titulo_Certificado") Is System.DBNull.Value Then
                            ' The name defaults to Documentacion. When a certificate title exists
                            ' it replaces that name, prefixed by Epigrafe and a space when both
                            ' are present. For example, Epigrafe "3.1" and title "Memoria" give
                            ' "3.1 Memoria".
                            NombreCarpeta = CStr(trEstr("Titulo_Certificado"))
                            If Not trEstr("Epigrafe") Is System.DBNull.Value Then NombreCarpeta = trEstr("Epigrafe") & " " & trEstr("Titulo_Certificado")
                        End If

                        CrearElementoXML(xml, carpetaFisica, "NombreCarpeta", NombreCarpeta)

                        ' The stamp rule matches the file loops. Unlike them, the visa date here
                        ' is written as stored, with no fallback to dtFechaVisado.
                        bEntra = True
                        If Not trEstr("Id_Tipo_Sello") Is System.DBNull.Value Then
                            CrearElementoXML(xml, carpetaFisica, "TipoSello", trEstr("Id_Tipo_Sello"))
                            If trEstr("Id_Tipo_Sello") <> ComponentesDeServidor.Constantes.TiposSelloEnEstampador.ConSello Then
                                bEntra = False
                            End If
                        Else
                            CrearElementoXML(xml, carpetaFisica, "TipoSello", ComponentesDeServidor.Constantes.TiposSelloEnEstampador.ConSello)
                        End If

                        CrearElementoXML(xml, carpetaFisica, "CodigoExpediente", trEstr("Exp"))
                        CrearElementoXML(xml, carpetaFisica, "CodigoDocumento", trEstr("Doc"))
                        If bEntra Then
                            CrearElementoXML(xml, carpetaFisica, "Fecha", trEstr("Fecha_Visado"))
                        Else
                            CrearElementoXML(xml, carpetaFisica, "Fecha", trEstr("Fecha_Entrada"))
                        End If
                        ' A physical folder is marked as the current visa only when its Doc
                        ' matches the requested document parameter.
                        If iIdDocumento = trEstr("Doc") Then
                            CrearElementoXML(xml, carpetaFisica, "VisadoActual", 1)
                        Else
                            CrearElementoXML(xml, carpetaFisica, "VisadoActual", 0)
                        End If
                        archivosRaizElem.AppendChild(carpetaFisica)
                    End If
                Next
            End If
            anexoElem.AppendChild(archivosRaizElem)
            xml.AppendChild(anexoElem)

            ' The document has a single root, Anexo, appended just above, and is returned
            ' serialized.
            Return xml.OuterXml
        Catch exLog As LogSavedException
            ' An exception that was already logged passes through unchanged so it is not logged
            ' twice. Any other exception is logged once and replaced by LogSavedException.
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            documento1 = Nothing
            dsEstructuraDocumental = Nothing
            dsDatos = Nothing
            xml = Nothing
            cmd.Dispose()
            cmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the certificate title for a documentary group and documentation in the given
    ''' language. The title is prefixed by "Epigrafe " when an epigraph exists. It returns "" when
    ''' the query yields no row or a null title, and callers treat that as "use the stored folder
    ''' name".
    ''' </summary>
    Private Function GetNombreCarpetaParaCertificado(ByVal iIdGrupoDocumental As Integer, ByVal iIdDocumentacion As Integer, ByVal iIdIdioma As Integer, ByVal dbtrans As IDbTransaction) As String
        Dim sNombre As String = ""
        Try
            Dim dsDatos As DataSet
            Dim cmd As IDbCommand = Consultas.dbCmdSelectDatosGrupoDocumentalDocumentacion(iIdGrupoDocumental, iIdDocumentacion, iIdIdioma)
            cmd.Transaction = dbtrans
            dsDatos = New DataSet()

            ' The command is disposed right after filling, since only the DataSet is read
            ' afterwards.
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, dsDatos, "DatosDocumentacion")
            cmd.Dispose()
            ' Exactly one result table with at least one row is required, and only the first row
            ' is read. Extra rows are ignored.
            If Not dsDatos Is Nothing AndAlso dsDatos.Tables.Count = 1 AndAlso dsDatos.Tables(0).Rows.Count > 0 Then
                If Not dsDatos.Tables(0).Rows(0).Item("Titulo_Certificado") Is DBNull.Value Then
                    sNombre = dsDatos.Tables(0).Rows(0).Item("Titulo_Certificado")
                    If Not dsDatos.Tables(0).Rows(0).Item("Epigrafe") Is DBNull.Value Then
                        sNombre = dsDatos.Tables(0).Rows(0).Item("Epigrafe") & " " & dsDatos.Tables(0).Rows(0).Item("Titulo_Certificado")
                    End If
                End If
            End If
            Return sNombre
        Catch exLog As LogSavedException
            ' Same logging contract as the caller: already-logged errors pass through, and others
            ' are logged and wrapped.
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region
    
#Region "generación informes de visado y cotejo"
    ''' <summary>
    ''' Renders the visa or registration certificate to sRutaCertificadoInformeVisado. It writes the
    ''' annex data to a temporary XML file, picks an XSL-FO template and turns it into PDF bytes.
    ''' A failure, empty output included, is logged and reaches the caller as LogSavedException.
    ''' </summary>
    Public Sub GenerarInformeVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sRutaCertificadoInformeVisado As String, ByVal dtFechaVisado As Date, ByVal dbtrans As IDbTransaction)
        Dim informe1 As New Generic.Reports.OfficeReport
        Dim ds1 As New DataSet
        Dim sRutaXmlDatosInformeTrabajos As String
        Dim oDocumento As New Documento
        Try
            Dim xmlVisado As XmlDocument = dSetGetXmlInfoCertificadoVisado(iIdExpediente, iIdDocumento, dtFechaVisado, dbtrans)

            ' The temporary name combines expedient, document and the current tick count, for
            ' example "12_34_<ticks>.xml". This keeps repeated runs for the same document from
            ' reusing one file.
            sRutaXmlDatosInformeTrabajos = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectorioTemporalGeneracionInformes") & "\" & iIdExpediente.ToString & "_" & iIdDocumento.ToString & "_" & Date.Now.Ticks.ToString & ".xml"

            xmlVisado.Save(sRutaXmlDatosInformeTrabajos)

            ' Both values are converted straight from the stored field. A value that cannot be
            ' converted raises an exception that the generic handler logs.
            Dim iTipoVisado As ComponentesDeServidor.Constantes.tiposTramite = CInt(oDocumento.DameValorCampoEnDocumento(dbtrans, iIdExpediente, iIdDocumento, "id_visado_tramite"))
            Dim iTipoEdificio As ComponentesDeServidor.Constantes.tiposGrupostematicos = CByte(oDocumento.DameValorCampoEnDocumento(dbtrans, iIdExpediente, iIdDocumento, "id_tipo_grupo_obra"))
            Dim bytes() As Byte
            Dim sPlantilla As String
            ' The older templates apply before the configured FechaEntradaNuevoCalculoComplejidad
            ' date or when the building type is NODEFINIDO: the custody template when
            ' m_bDocumentoCustodiaIteVigo is set, otherwise the visa template. Past that date with
            ' a defined type, TramiteRegistro selects the registry-procedure template and any
            ' other procedure selects the visa-procedure template.
            If Now < CDate(ConfigurationSettings.AppSettings.Get("FechaEntradaNuevoCalculoComplejidad")) Or iTipoEdificio = ComponentesDeServidor.Constantes.tiposGrupostematicos.NODEFINIDO Then
                If m_bDocumentoCustodiaIteVigo Then
                    sPlantilla = System.IO.Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaPlantillasXsl"), ConfigurationSettings.AppSettings("XslCertificadoRegistroCustodia"))
                Else
                    sPlantilla = System.IO.Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaPlantillasXsl"), ConfigurationSettings.AppSettings("XslCertificadoVisado"))
                End If
            Else
                If iTipoVisado = ComponentesDeServidor.Constantes.tiposTramite.TramiteRegistro Then
                    sPlantilla = System.IO.Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaPlantillasXsl"), ConfigurationSettings.AppSettings("XslCertificadoTramiteRegistro"))
                Else
                    sPlantilla = System.IO.Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaPlantillasXsl"), ConfigurationSettings.AppSettings("XslCertificadoTramiteVisado"))
                End If
            End If
            ' Renders the saved XML through the chosen XSL-FO template and returns the PDF as
            ' bytes. Nothing is written to sRutaCertificadoInformeVisado until the bytes are
            ' checked.
            bytes = informe1.oGetBytesInformeXslFo(sRutaXmlDatosInformeTrabajos, sPlantilla)
            ' Empty output is logged, no file is written and the caller is told.
            If bytes Is Nothing OrElse bytes.Length = 0 Then
                LogServer.SaveErrorInLogFile("No se creó " & sRutaCertificadoInformeVisado & " Contenido vacío o longitud cero trás generar pdf")
                Throw New LogSavedException
            Else
                ' The certificate file is written only after a non-empty render, so a failed
                ' render leaves no partial PDF at the target path.
                IOUtils.CreateFile(bytes, sRutaCertificadoInformeVisado)
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            informe1 = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ds1 = Nothing
            ' The temporary XML is removed on every outcome. If the failure came before the path
            ' was built, the path is still Nothing and File.Exists returns False, so no delete is
            ' attempted.
            If System.IO.File.Exists(sRutaXmlDatosInformeTrabajos) Then System.IO.File.Delete(sRutaXmlDatosInformeTrabajos)
        End Try
    End Sub

#End Region

End Class
