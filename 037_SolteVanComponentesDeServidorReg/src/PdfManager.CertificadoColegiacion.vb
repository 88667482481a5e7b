' Gathers the data behind two kinds of certificate and produces the files, then registers them
' with a verification-code (CVE) web service. For the visado certificate,
' getDatosCertificadoVisado runs its queries under the fields m_iIdExpediente, m_iIdDocumento,
' m_iIdIdioma and m_dbtrans, which must be set before it is called. GetInfoDocumento then copies
' the resulting tables and derived flags into the class's m_dt fields for later use. For the
' colegiación certificate, GetInfoColegiado builds a DataSet that GenerarCertificadoColegiación
' writes as XML and renders through an XSL-FO template; the CVE variants then hash and register
' the bytes. AddWatermarkImage separately stamps one centred image under every page of an existing
' PDF.
Imports System
Imports System.IO
Imports Microsoft.VisualBasic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports System.Data
Imports Generic.Databases
Imports Generic.Constants
Imports Generic.DBResources
Imports Generic.WorkFlow
Imports System.Xml

'Referencias para generación de PDFs
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml

Imports System.Web.HttpServerUtility
Imports Generic.ServiceComponents.Utilities
Imports System.Xml.Serialization
Imports Generic.Xml
Imports System.Web

Partial Public Class PdfManager
    Inherits MarshalByRefObject

#Region "Constantes"



#End Region

#Region "Variables privadas"



#End Region


#Region "Funciones privadas"
    ''' <summary>
    ''' Calls getDatosCertificadoVisado and copies each of its tables into the shared m_dt fields,
    ''' so those fields stay valid after the returned DataSet is discarded. The table names read
    ''' here must match the names used when the queries fill the set.
    ''' </summary>
    Private Function GetInfoDocumento() As DataSet
        Try
            Dim dSet As DataSet
            ' Crear el documento.
            Dim oDocumento As New Documento()
            dSet = New DataSet()

            dSet = getDatosCertificadoVisado()
            m_dtDirecciones = dSet.Tables("Direcciones").Copy
            m_dtExpediente = dSet.Tables("Expediente").Copy
            m_dtDocumento = dSet.Tables("Documento").Copy
            m_dtColegiados = dSet.Tables("Colegiados").Copy
            m_dtEncargantes = dSet.Tables("Encargantes").Copy
            m_dtDatosTecnicos = dSet.Tables("DatosTecnicos").Copy
            m_dtTiposModificaciones = dSet.Tables("Documento_Tipos_Modificaciones").Copy

            ' Reads row 0 of the Documento table without checking the row count; an empty result
            ' raises here and reaches callers as a LogSavedException.
            Dim iIdDelegacion As Integer = CInt(m_dtDocumento.Rows(0).Item("id_delegacion_tramite"))

            ' Turns the document's delegation id into the delegation code through a scalar query;
            ' the code is kept in m_sCodDelegacionTramite.
            m_sCodDelegacionTramite = CStr(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectCodigoDelegacion(iIdDelegacion)))

            bEsTipoTres = False

            ' bEsTipoTres is set to True when any row of OtrosTrabajos has the same
            ' Id_Tipo_Trabajo as the document. With no rows the loop does not run and the flag
            ' stays False, because it is reset just above.
            Dim TablaOtrosTrabajos As DataSet = getOtrosTrabajos()


            For cc = 0 To CInt(TablaOtrosTrabajos.Tables("OtrosTrabajos").Rows.Count - 1)
                If TablaOtrosTrabajos.Tables("OtrosTrabajos").Rows(cc).Item("Id_Tipo_Trabajo") = m_dtDocumento.Rows(0).Item("Id_Tipo_Trabajo") Then
                    bEsTipoTres = True
                End If
            Next

            If Not m_dtDocumento Is Nothing AndAlso m_dtDocumento.Rows.Count > 0 Then

                ' The ITE Vigo custody flag is True only when id_tipo_Documento_titulo equals 101;
                ' any other value sets it to False.
                If m_dtDocumento.Rows(0).Item("id_tipo_Documento_titulo") = 101 Then
                    m_bDocumentoCustodiaIteVigo = True
                Else
                    m_bDocumentoCustodiaIteVigo = False

                End If


            End If

            Return dSet

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Exceptions already logged pass through unchanged, so each error is written to the
            ' log once. Any other exception is logged here and replaced by an empty
            ' LogSavedException, so callers never see the original exception type.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try


    End Function

    ''' <summary>
    ''' Obtiene los datos necesarios para la generación del certificado de visado
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getDatosCertificadoVisado() As DataSet
        Try
            Dim dSet As DataSet


            Dim dbCmdSelectDir As IDbCommand
            Dim dbCmdSelectExp As IDbCommand
            Dim dbCmdSelectDoc As IDbCommand
            Dim dbCmdSelectCol As IDbCommand
            Dim dbCmdSelectEnc As IDbCommand
            Dim dbCmdSelectDatotesc As IDbCommand

            Dim dbCmdSelectTipoModiD As IDbCommand

            dSet = New DataSet()

            ' Runs seven queries against DBCentral, each enlisted in m_dbtrans so it sees that
            ' transaction's uncommitted changes. Each query fills its own named table in one
            ' DataSet. The table names are the contract with GetInfoDocumento.
            dbCmdSelectDir = ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(m_iIdExpediente, m_iIdIdioma)
            dbCmdSelectDir.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDir, dSet, "Direcciones")

            dbCmdSelectExp = Consultas.dbCmdSelectExpedientes(m_iIdExpediente)
            dbCmdSelectExp.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectExp, dSet, "Expediente")

            dbCmdSelectDoc = Consultas.dbCmdSelectDocumentoCertVisado(m_iIdExpediente, m_iIdDocumento, m_iIdIdioma)
            dbCmdSelectDoc.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDoc, dSet, "Documento")

            dbCmdSelectTipoModiD = Consultas.dbCmdSelectDocumentoTiposModificaciones(m_iIdExpediente, m_iIdDocumento)
            dbCmdSelectTipoModiD.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTipoModiD, dSet, "Documento_Tipos_Modificaciones")

            dbCmdSelectCol = Consultas.dbCmdSelectColegiadosDeDocumento(m_iIdExpediente,
                                                                       m_iIdDocumento,
                                                                        True)
            dbCmdSelectCol.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectCol, dSet, "Colegiados")

            dbCmdSelectEnc = Consultas.dbCmdSelectEncargantesDocumentoSqlServer(m_iIdExpediente, m_iIdDocumento, True)
            dbCmdSelectEnc.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEnc, dSet, "Encargantes")

            dbCmdSelectDatotesc = Consultas.dbCmdSelectDocumentoDatosTecnicos(m_iIdExpediente, CStr(m_iIdDocumento))
            dbCmdSelectDatotesc.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatotesc, dSet, "DatosTecnicos")
            ' Only the first DatosTecnicos row's Superficie is rounded to two decimals, for
            ' example 123.456 becomes 123.46. A DBNull value, or an empty table, is left as it is.
            If dSet.Tables("DatosTecnicos").Rows.Count > 0 Then
                If Not IsDBNull(dSet.Tables("DatosTecnicos").Rows(0).Item("Superficie")) Then
                    dSet.Tables("DatosTecnicos").Rows(0).Item("Superficie") = Generic.ServiceComponents.Utilities.Round(CDbl(dSet.Tables("DatosTecnicos").Rows(0).Item("Superficie")), 2)
                End If
            End If
            Return dSet
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try


    End Function

    Public Function getDatosCertificadoVisadotemporal() As DataSet
        Try
            Dim dSet As DataSet


            Dim dbCmdSelectDir As IDbCommand
            Dim dbCmdSelectExp As IDbCommand
            Dim dbCmdSelectDoc As IDbCommand
            Dim dbCmdSelectCol As IDbCommand
            Dim dbCmdSelectEnc As IDbCommand
            Dim dbCmdSelectDatotesc As IDbCommand

            Dim dbCmdSelectTipoModiD As IDbCommand
            dSet = New DataSet()
            ' Overwrites the shared expediente, document and language fields with fixed values and
            ' clears m_dbtrans, so the queries below run outside any transaction. Anything that
            ' later reads these fields sees the new values.
            m_iIdExpediente = 560703
            m_iIdDocumento = 1
            m_iIdIdioma = 2
            m_dbtrans = Nothing

            dbCmdSelectDir = ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(m_iIdExpediente, m_iIdIdioma)
            dbCmdSelectDir.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDir, dSet, "Direcciones")

            dbCmdSelectExp = Consultas.dbCmdSelectExpedientes(m_iIdExpediente)
            dbCmdSelectExp.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectExp, dSet, "Expediente")

            dbCmdSelectDoc = Consultas.dbCmdSelectDocumentoCertVisado(m_iIdExpediente, m_iIdDocumento, m_iIdIdioma)
            dbCmdSelectDoc.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDoc, dSet, "Documento")

            dbCmdSelectTipoModiD = Consultas.dbCmdSelectDocumentoTiposModificaciones(m_iIdExpediente, m_iIdDocumento)
            dbCmdSelectTipoModiD.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTipoModiD, dSet, "Documento_Tipos_Modificaciones")

            dbCmdSelectCol = Consultas.dbCmdSelectColegiadosDeDocumento(m_iIdExpediente,
                                                                       m_iIdDocumento,
                                                                        True)
            dbCmdSelectCol.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectCol, dSet, "Colegiados")

            dbCmdSelectEnc = Consultas.dbCmdSelectEncargantesDocumentoSqlServer(m_iIdExpediente, m_iIdDocumento, True)
            dbCmdSelectEnc.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEnc, dSet, "Encargantes")

            dbCmdSelectDatotesc = Consultas.dbCmdSelectDocumentoDatosTecnicos(m_iIdExpediente, CStr(m_iIdDocumento))
            dbCmdSelectDatotesc.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDatotesc, dSet, "DatosTecnicos")
            If dSet.Tables("DatosTecnicos").Rows.Count > 0 Then
                If Not IsDBNull(dSet.Tables("DatosTecnicos").Rows(0).Item("Superficie")) Then
                    dSet.Tables("DatosTecnicos").Rows(0).Item("Superficie") = Generic.ServiceComponents.Utilities.Round(CDbl(dSet.Tables("DatosTecnicos").Rows(0).Item("Superficie")), 2)
                End If
            End If
            Return dSet
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try


    End Function

    Public Sub GenerarInformeRetencion()
        Try


        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Builds the colegiación certificate by writing the member's data to a temporary XML file and
    ''' rendering it with the XSL-FO template. The rendered bytes are returned. The path variable is
    ''' declared outside the Try so that the Finally can delete the file.
    ''' </summary>
    Public Function GenerarCertificadoColegiación(ByVal iIdColegiado As Integer, ByVal iIdIdioma As Integer, ByVal iIdDelegacion As Integer) As Byte()
        Dim rutaCertificadoTemporal As String = Nothing
        Try
            Dim sRutaCertificado As String

            Dim dSetColegiado As New DataSet

            dSetColegiado = GetInfoColegiado(iIdColegiado, iIdIdioma, iIdDelegacion)

            ' The file name joins the member id with the current tick count, for example
            ' "1234_638000000000000000.xml". This keeps concurrent requests for the same member
            ' apart.
            rutaCertificadoTemporal = (IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectorioTemporalGeneracionInformes")) & "\" & iIdColegiado.ToString & "_" & DateTime.Now.Ticks.ToString & ".xml"

            ' Adds Fecha_Certificacion as a string column holding today's short date in the server
            ' culture. Only row 0 is filled, and a missing member row raises here.
            dSetColegiado.Tables("Colegiados").Columns.Add("Fecha_Certificacion")
            dSetColegiado.Tables("Colegiados").Rows(0).Item("Fecha_Certificacion") = Now.ToShortDateString

            ' WriteXml uses the DataSet's table and column names as element names, so renaming a
            ' table or column changes what the template receives.
            dSetColegiado.WriteXml(rutaCertificadoTemporal)

            'Se genera el informe
            sRutaCertificado = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaPlantillaCertificadoColegiacion")

            Dim oInforme As New Generic.Reports.OfficeReport()
            Dim oImagen As Byte()

            oImagen = oInforme.oGetBytesInformeXslFo(rutaCertificadoTemporal, sRutaCertificado)

            Return oImagen
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The temporary XML is removed whether the report call returned or threw.
            Try
                If Not rutaCertificadoTemporal Is Nothing AndAlso File.Exists(rutaCertificadoTemporal) Then
                    File.Delete(rutaCertificadoTemporal)
                End If
            Catch exDel As Exception
                ' A failed delete is only logged, so it cannot replace the method's result or the
                ' exception already being thrown.
                LogServer.SaveErrorInLogFile(exDel)
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Genera el certificado de colegiación y lo registra con su CVE.
    ''' </summary>
    Public Function GenerarCertificadoColegiaciónCVE(ByVal iIdColegiado As Integer, ByVal iIdIdioma As Integer, ByVal iIdDelegacion As Integer, ByVal sUsuario As String) As Byte()
        Dim oWsCve As TortafenWSCve.wsCVE = Nothing
        Try
            Dim bCertificado As Byte()
            Dim sHash As String
            Dim aDescripcion(1) As String
            Dim bResultado As Boolean

            'Generación del documento
            iIdDelegacion = 0
            ' The delegation argument is reset to 0 before generation, so the caller's value never
            ' reaches GetInfoColegiado.
            bCertificado = Me.GenerarCertificadoColegiación(iIdColegiado, iIdIdioma, iIdDelegacion)
            If Not bCertificado Is Nothing Then

                'visado del documento
                oWsCve = New TortafenWSCve.wsCVE
                ' Index 0 holds the Spanish description and index 1 the Galician one. The array
                ' was sized with upper bound 1, so it has exactly these two slots.
                aDescripcion.SetValue("Certificado de colegiación, Colegiado " & iIdColegiado.ToString, 0)
                aDescripcion.SetValue("Certificado de colexiación, Colexiado " & iIdColegiado.ToString, 1)
                ' The hash input joins the series number, both descriptions, the Gallego enum
                ' value and the requested language. For member 1234 the same member and language
                ' always give the same input, because no date or document content is included.
                sHash = CInt(Constantes.TiposCVESeries.VisadoWeb) & "Certificado de colegiación, Colegiado " & iIdColegiado.ToString & "Certificado de colexiación, Colexiado " & iIdColegiado.ToString & CInt(EIdiomas.Gallego) & iIdIdioma
                sHash = Generic.ServiceComponents.Utilities.GeneraHash(sHash)

                bResultado = oWsCve.SetCVE(sHash, CInt(Constantes.TiposCVESeries.VisadoWeb), bCertificado, aDescripcion, TortafenWSCve.TiposCVEMostrable.Si, iIdIdioma, sUsuario)
                ' When the service rejects the registration, the caller gets Nothing instead of
                ' certificate bytes. The same happens when generation itself returned Nothing.
                If Not bResultado Then
                    bCertificado = Nothing
                End If
            End If

            Return bCertificado
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If oWsCve IsNot Nothing Then
                ' The service proxy is disposed on every path, including when generation or
                ' registration throws.
                oWsCve.Dispose()
            End If
            oWsCve = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Función que se encarga de meter en los informes físicos el CVE e idioma cuando corresponda al tramitar el expediente
    ''' </summary>
    Public Function InsertarCVEEnInforme(ByVal sRutaInforme As String, ByVal iIdSerieCVE As Constantes.TiposCVESeries, ByVal iIdIdioma As Integer, ByVal iIdDelegacion As Integer, ByVal sUsuario As String, ByVal dSetParametros As DataSet) As Boolean
        Dim oWsCve As TortafenWSCve.wsCVE = Nothing
        Try
            Dim sHash As String = Nothing
            Dim aDescripcion(1) As String
            Dim bResultado As Boolean = False
            Dim bDocumento As Byte() = Nothing
            Dim sTituloNormaIcor As String = Nothing
            Dim drFila As DataRow = Nothing

            ' The delegation argument is overwritten with 0 and is not used afterwards.
            iIdDelegacion = 0
            ' A missing report file skips all work and returns False without calling the service.
            If File.Exists(sRutaInforme) Then
                oWsCve = New TortafenWSCve.wsCVE

                ' Builds the description text from the first two columns of every Parametros row.
                ' For example, rows ("NBE", "CT-79") and ("DB", "HE") give "NBE CT-79 DB HE ",
                ' with a trailing space. A missing table or a null DataSet raises.
                For Each drFila In dSetParametros.Tables("Parametros").Rows
                    sTituloNormaIcor &= drFila(0) & " " & drFila(1) & " "
                Next

                ' Only the CertProyectos series fills the descriptions and the hash input. For any
                ' other series sHash is still Nothing when it is hashed and both descriptions stay
                ' empty.
                Select Case iIdSerieCVE
                    Case Constantes.TiposCVESeries.CertProyectos
                        aDescripcion.SetValue("Listado de Documentación tramitada, " & sTituloNormaIcor, 0)
                        aDescripcion.SetValue("Listado de Documentación tramitada, " & sTituloNormaIcor, 1)
                        sHash = CInt(TortafenWSCve.TiposCVESeries.CertProyectos) & "Listado de Documentación tramitada, " & sTituloNormaIcor & "Listado de Documentación tramitada, " & sTituloNormaIcor & CInt(EIdiomas.Gallego) & iIdIdioma

                End Select
                sHash = Generic.ServiceComponents.Utilities.GeneraHash(sHash)
                bDocumento = IOUtils.readFileContent(sRutaInforme)
                ' Registration always uses the CertProyectos series number, whatever series was
                ' passed in.
                bResultado = oWsCve.SetCVE(sHash, CInt(Constantes.TiposCVESeries.CertProyectos), bDocumento, aDescripcion, TortafenWSCve.TiposCVEMostrable.Si, iIdIdioma, sUsuario)

                If Not bResultado Then
                    LogServer.SaveEventInLogFile("Datos=Nothing")
                    bDocumento = Nothing
                Else
                    ' On success, the byte array passed to the service is written back over the
                    ' original report path before True is returned.
                    IOUtils.CreateFile(bDocumento, sRutaInforme)
                    Return True
                End If
            End If

            Return False
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            If oWsCve IsNot Nothing Then
                oWsCve.Dispose()
            End If
            oWsCve = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Función que se utiliza para añadir una imagen de marca de agua en la mitad de cada hoja del PDF.
    ''' </summary>
    ''' <param name="sourceFile"></param>
    ''' <param name="outputFile"></param>
    ''' <param name="watermarkImage"></param>
    ''' <remarks></remarks>
    Private Sub AddWatermarkImage(ByVal sourceFile As String, ByVal outputFile As String, ByVal watermarkImage As String, Optional ByVal sProteccion As String = "")
        Dim reader As PdfReader = Nothing
        Dim stamper As PdfStamper = Nothing
        Dim fs As FileStream = Nothing
        Dim wImage As Image = Nothing
        Dim cb As PdfContentByte = Nothing
        Dim rect As Rectangle = Nothing
        Dim xpos As Single
        Dim ypos As Single
        Dim i As Integer = 0

        Try
            ' A non-empty sProteccion is passed as the PDF password, encoded as ISO bytes, so
            ' protected sources can be opened for stamping.
            If sProteccion <> "" Then
                reader = New PdfReader(sourceFile, iTextSharp.text.DocWriter.GetISOBytes(sProteccion))

            Else
                reader = New PdfReader(sourceFile)
            End If

            ' The size of page 1, taken with its rotation, is used to place the image on every
            ' page. Pages of another size get the same absolute position.
            rect = reader.GetPageSizeWithRotation(1)
            fs = New FileStream(outputFile, FileMode.Create)
            stamper = New PdfStamper(reader, fs)

            wImage = Image.GetInstance(watermarkImage)

            ' An image larger than the page in either dimension is scaled to fit while keeping its
            ' aspect ratio, then centred. For a 595×842 page and a 1000×500 image the scale is
            ' 0.595, giving 595×297.5 at x 0 and y 272.25.
            If wImage.Width > rect.Width OrElse wImage.Height > rect.Height Then
                wImage.ScaleToFit(rect.Width, rect.Height)
                xpos = (rect.Width - wImage.ScaledWidth) / 2
                ypos = (rect.Height - wImage.ScaledHeight) / 2
            Else
                ' A smaller image keeps its natural size and is centred. For a 595×842 page and a
                ' 200×100 image it lands at x 197.5 and y 371.
                xpos = (rect.Width - wImage.Width) / 2
                ypos = (rect.Height - wImage.Height) / 2
            End If

            wImage.SetAbsolutePosition(xpos, ypos)
            i = reader.NumberOfPages
            For index = 1 To i
                ' The image goes into the under-content layer, so the page's own text and graphics
                ' are drawn on top of it.
                cb = stamper.GetUnderContent(index)
                cb.AddImage(wImage)
            Next
            ' Closing the stamper writes the output PDF; the served iTextSharp leaves its
            ' FileStream open, and the Finally closes it. The stamper reads from the reader
            ' while writing, so it must come before reader.Close.
            stamper.Close()
            reader.Close()
            ' Clearing the reference after a successful close stops the Finally block from closing
            ' the reader a second time.
            reader = Nothing
        Catch exLog As LogSavedException
            Throw exLog

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' When an exception interrupted the stamping, this closes the output stream and the
            ' reader that the Try left open.
            If fs IsNot Nothing Then fs.Close()
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

#End Region

#Region "Funciones auxiliares"


#End Region


    ''' <summary>
    ''' Assembles one DataSet from the member record, optional professional-company rows, the
    ''' residence entity name and two delegation settings. This DataSet becomes the certificate XML.
    ''' </summary>
    Private Function GetInfoColegiado(ByVal iIdColegiado As Integer, ByVal iIdIdioma As Integer, ByVal iIdDelegacion As Integer) As DataSet
        Try
            Dim dSetColegiado As New DataSet
            Dim dSetSociedadesProfesionales As DataSet
            Dim dSetConfiguracionDelegacion As DataSet
            Dim dSetCiudadDelegacion As DataSet

            Dim oArquitecto As New Arquitectos.Arquitecto
            dSetColegiado = oArquitecto.GetColegiado(iIdColegiado, iIdIdioma)

            ' Members with an id above 20000 also get a SociedadesProfesionales table. Lower ids
            ' produce XML without that element.
            If iIdColegiado > 20000 Then
                dSetSociedadesProfesionales = New DataSet
                dSetSociedadesProfesionales = oArquitecto.GetSociedadesProfesionales(iIdColegiado)

                ' Copy is needed because a DataTable that already belongs to another DataSet
                ' cannot be added to a second one.
                dSetColegiado.Tables.Add(dSetSociedadesProfesionales.Tables("SociedadesProfesionales").Copy())
            End If

            Dim dbCmdSelectConceptos As IDbCommand
            ' The Delegacion table is looked up from the member's id_ultima_residencia in row 0. A
            ' DBNull there makes CInt raise.
            dbCmdSelectConceptos = Consultas.dbCmdSelectConceptosEconomicosEntidadNombre(CInt(dSetColegiado.Tables("Colegiados").Rows(0).Item("id_ultima_residencia")))
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConceptos, dSetColegiado, "Delegacion")

            ' The signer's position and the city name are separate configuration keys for the same
            ' delegation and language. Each is loaded into its own DataSet, so each table name
            ' appears only once.
            dbCmdSelectConceptos = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, iIdIdioma, "CargoFirmaCertificadoColegiacion")
            dSetConfiguracionDelegacion = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConceptos, dSetConfiguracionDelegacion, "ConfDelegacion")
            ' After these copies the DataSet holds Colegiados, Delegacion, ConfDelegacion and
            ' ConfDelegacionCiudad, plus SociedadesProfesionales when it was added.
            dSetColegiado.Tables.Add(dSetConfiguracionDelegacion.Tables("ConfDelegacion").Copy())
            dbCmdSelectConceptos = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacion, iIdIdioma, "NombreCiudad")
            dSetCiudadDelegacion = New DataSet
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectConceptos, dSetCiudadDelegacion, "ConfDelegacionCiudad")
            dSetColegiado.Tables.Add(dSetCiudadDelegacion.Tables("ConfDelegacionCiudad").Copy())

            Return dSetColegiado

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

End Class
