' Builds an XML export of an expediente and its documents by querying the DBCentral database, and
' turns exported XML elements back into SELECT, UPDATE and INSERT statements that
' ImportarExpediente runs inside one transaction. ExportarExpediente calls a fixed sequence of
' helpers, each of which returns a finished XML fragment. Some helpers also append to
' StringBuilders passed in by the caller, and those collected records are written later under
' DatosAdicionales. Every row element carries an info_tabla attribute of the form table:key1;key2,
' built by DameInfoTabla, which the query generators parse to find the target table and key
' columns. The class derives from MarshalByRefObject, so instances can be used through a proxy
' across application domain boundaries. DameNuevoId and BorrarFicherosPorFallo support the import
' side with new sequence ids and cleanup of uploaded files.
Option Explicit On 

Imports Generic.Databases
Imports System.Xml
Imports Generic.ServiceComponents.XmlUtils
Imports Generic.Resources

Public Class IntercambioDatos
    Inherits MarshalByRefObject

    Private Const KEY_PREFIJO_RUTA_SERVIDOR As String = "RemoteDocStructPath"
    ''' <summary>
    ''' DameNuevoId compares the lowercased field name against this value to draw from the
    ''' ObjetoAvisable sequence. It holds the same text as ID_OBJETO_AVISABLE, so a caller may pass
    ''' that column name in any letter case.
    ''' </summary>
    Private Const CAMPO_ID_OBJETO_AVISABLE As String = "id_objeto_unico_avisable"
    ''' <summary>
    ''' Document type ids that bEsDocumentoESS compares with the type read by
    ''' dbCmdSelectIdTipoDocumento. A document whose type equals any of the three is exported
    ''' through FasesDocumentoESS instead of FasesDocumento, so editing these values changes which
    ''' phase layout a document gets in the export.
    ''' </summary>
    Private Const CONST_TIPO_DOC_ESS As Integer = 16
    Private Const CONST_TIPO_DOC_ESS_OTROS As Integer = 17
    Private Const CONST_TIPO_DOC_ESS_BASICO As Integer = 14


    'constantes de nombre de tabla
    Public Const TABLA_ARCHIVOS As String = "archivos"
    ''' <summary>
    ''' These names are written verbatim before the colon of each info_tabla attribute. The query
    ''' generators put that text straight after FROM, UPDATE or INTO, so each name must match the
    ''' real table in DBCentral. Some exporters pass literal names such as Expedientes_Superficies
    ''' instead of one of these constants, with the same effect.
    ''' </summary>
    Public Const TABLA_ARQUITECTOS As String = "arq_colegiados"
    Public Const TABLA_ARQUITECTOS_DOCUMENTO As String = "documentos_colegiados"
    Public Const TABLA_ARQUITECTOS_DOCUMENTO_FUNCIONES As String = "documentos_colegiados_funciones"
    Public Const TABLA_ATRIBUTOS_DOCUMENTO As String = "documentos_atributos"
    Public Const TABLA_ATRIBUTOS_EXPEDIENTES As String = "expedientes_atributos"
    Public Const TABLA_CARPETAS As String = "carpetas"
    Public Const TABLA_DETALLES_INCIDENCIAS_DOCUMENTO As String = "incidencias_documentos_detalles"
    Public Const TABLA_DOCUMENTOS As String = "documentos"
    Public Const TABLA_DOCUMENTOS_RELACIONADOS As String = "documentos_relacionados"
    Public Const TABLA_DOMICILIOS As String = "datos_domicilios"
    Public Const TABLA_ENCARGANTES As String = "encargantes"
    Public Const TABLA_ENCARGANTES_DOCUMENTO As String = "encargantes_documento"
    Public Const TABLA_ENTIDADES As String = "datos_entidades_entidades"
    Public Const TABLA_ESTADOS_DOCUMENTO As String = "estados_documentos"
    Public Const TABLA_ESTRUCTURA_DOCUMENTAL As String = "estructura_documental"
    Public Const TABLA_ESTRUCTURA_DOCUMENTAL_ARCHIVOS As String = "estructura_documental_archivos"
    Public Const TABLA_EXPEDIENTES As String = "expedientes"
    Public Const TABLA_EXPEDIENTES_RELACIONADOS As String = "expedientes_relacionados"
    Public Const TABLA_FASES_DOCUMENTO As String = "documentos_fases_edificacion"
    Public Const TABLA_INCIDENCIAS_DOCUMENTO As String = "incidencias_documentos"
    Public Const TABLA_LIBRO_INCIDENCIAS As String = "libro_incidencias"
    Public Const TABLA_LIBRO_ORDENES As String = "libro_ordenes"
    Public Const TABLA_OBJETOS_DOMICILIOS As String = "datos_objetos_domicilios"
    Public Const TABLA_TARIFAS_EXPEDIENTE As String = "expedientes_tarifas"
    Public Const TABLA_TIPOLOGIAS_EXPEDIENTE As String = "expedientes_tipologias"

    'constantes de nombre de campo
    Private Const ID_ENTIDAD As String = "id_entidad"
    ''' <summary>
    ''' Column names used to read values out of DataRows, and in DameNuevoId as Select Case labels
    ''' matched against a lowercased field name. A label containing an upper-case letter could never
    ''' match there, so these values must stay in lower case.
    ''' </summary>
    Private Const ID_EXPEDIENTE As String = "id_expediente"
    Private Const ID_EXPEDIENTE_RELACIONADO As String = "id_expediente_rel"
    Private Const ID_ENCARGANTE As String = "id_encargante"
    Private Const ID_REPRESENTANTE As String = "id_representante"
    Private Const ID_OBJETO_DOMICILIO As String = "id_objeto_con_domicilio"
    Private Const ID_DOMICILIO As String = "id_domicilio"
    Private Const ID_ORDEN As String = "id_orden"
    Private Const ID_INCIDENCIA As String = "id_incidencia"
    Private Const ID_OBJETO_WORKFLOW As String = "id_objeto_unico_workflow"
    Private Const ID_OBJETO_AVISABLE As String = "id_objeto_unico_avisable"
    Private Const ID_ESTRUCTURA_DOCUMENTAL As String = "id_estructura"
    Private Const ID_ESTRUCTURA_PADRE As String = "id_estructura_padre"
    Private Const ID_ARCHIVO As String = "id_archivo"
    Private Const ID_ELEMENTO_FIRMADO As String = "id_elemento_firmado"
    Private Const ID_CERTIFICADO As String = "id_certificado"
    Private Const ID_SUPERFICIE As String = "id_superficie"
    Private Const ID_AGRUPACION As String = "id_agrupacion"

#Region "Exportación De Datos"

    ''' Devuelve los datos de un expediente en xml en forma de string
    Public Function ExportarExpediente(ByVal iIdEntidadUsuario As Integer, _
                                        ByVal iIdExpediente As Integer, _
                                        ByVal bInsertarEncoding As Boolean) _
                                            As String
        ' Builds the whole export as one string in a fixed order: certificate, then an Expediente
        ' element with its sections, then DatosAdicionales. Each helper runs its own queries
        ' against DBCentral and returns a finished fragment. The XML is never parsed or validated
        ' here, and the order of the Append calls below is exactly the element order the importing
        ' side receives.
        Try
            Dim sXMLExportacion As New System.Text.StringBuilder
            ' These buffers are shared by reference with the helpers that receive them, so rows
            ' gathered while the Expediente section is written can be emitted later under
            ' DatosAdicionales. The calls that fill them must therefore stay before the
            ' Domicilios, DatosExpedRelacionados and ToString calls that copy them into the
            ' output.
            Dim sXMLDomicilios As New System.Text.StringBuilder
            Dim sXMLExpRelacionados As New System.Text.StringBuilder
            Dim sXMLDatosAdicionales As New System.Text.StringBuilder

            ' The declaration names ISO-8859-1, but the method returns a .NET string, so that
            ' encoding only takes effect when the consumer turns the string into bytes with that
            ' code page. Passing False leaves the result without a declaration, which allows it to
            ' be embedded in another XML document.
            If bInsertarEncoding Then
                sXMLExportacion.Append("<?xml version=""1.0"" encoding=""ISO-8859-1""?>")
            End If
            ' The "s" format gives the sortable pattern yyyy-MM-ddTHH:mm:ss in local time with no
            ' offset, so the text is the same under any culture. ExportarDocumento writes its date
            ' attribute under another name and in another format.
            sXMLExportacion.Append("<ExportacionDatos fecha=""" & DateTime.Now.ToString("s") & """ ")
            ' desde_estudio records the Constantes.TORNERA flag as the literal text true or false.
            ' The extra spaces around the attributes are legal whitespace inside the start tag.
            If Constantes.TORNERA Then
                sXMLExportacion.Append(" desde_estudio=""true"" ")
            Else
                sXMLExportacion.Append(" desde_estudio=""false"" ")
            End If
            sXMLExportacion.Append(" >")
            ' The certificate of the connected user's entity sits directly under ExportacionDatos,
            ' before Expediente. DatosCertificado returns an empty string when the entity has no
            ' certificate row, so the element is then simply absent.
            sXMLExportacion.Append(DatosCertificado(iIdEntidadUsuario))

            sXMLExportacion.Append("<Expediente>")
            ' True wraps the expediente row in DatosExpediente. ExpedientesRelacionados calls the
            ' same function with False to get a bare Expediente element for each related case.
            sXMLExportacion.Append(DatosExpediente(iIdExpediente, True))
            ' Returns the address link rows as a Domicilios element for this section. As a side
            ' effect, it appends each linked address row to sXMLDomicilios for the
            ' DatosAdicionales part.
            sXMLExportacion.Append(DomiciliosDeExpediente(iIdExpediente, sXMLDomicilios))
            ' Returns the relation rows here and appends each related expediente's own row to
            ' sXMLExpRelacionados.
            sXMLExportacion.Append(ExpedientesRelacionados(iIdExpediente, sXMLExpRelacionados))
            sXMLExportacion.Append(AtributosDeExpediente(iIdExpediente))
            ' Tariffs, typologies, surfaces, the order book, the incident book and folders follow
            ' in this order. Each returns its own wrapper element, empty when there are no rows,
            ' and none of them touches a shared buffer.
            sXMLExportacion.Append(TarifasDeExpediente(iIdExpediente))
            sXMLExportacion.Append(TipologiasDeExpediente(iIdExpediente))
            sXMLExportacion.Append(SuperficiesDeExpediente(iIdExpediente))
            sXMLExportacion.Append(LibroOrdenes(iIdExpediente))
            sXMLExportacion.Append(LibroIncidencias(iIdExpediente))
            sXMLExportacion.Append(Carpetas(iIdExpediente))
            ' ExportarDatosDocumento turns each document into a complete Documento element with
            ' its own nested DatosAdicionales. Document-level related records therefore stay
            ' inside that document rather than in the DatosAdicionales written below.
            sXMLExportacion.Append(Documentos(iIdExpediente, sXMLDatosAdicionales))
            sXMLExportacion.Append("</Expediente>")
            sXMLExportacion.Append("<DatosAdicionales>")
            ' Addresses and related expedientes are written in the order they were collected. No
            ' duplicate removal is done, so an address linked twice to the expediente appears
            ' twice.
            sXMLExportacion.Append(Domicilios(sXMLDomicilios))
            sXMLExportacion.Append(DatosExpedRelacionados(sXMLExpRelacionados))
            ' Whatever the document exporters left in sXMLDatosAdicionales is added after the
            ' related expedientes and before DatosAdicionales closes.
            sXMLExportacion.Append(sXMLDatosAdicionales.ToString)
            sXMLExportacion.Append("</DatosAdicionales>")
            sXMLExportacion.Append("</ExportacionDatos>")
            Return sXMLExportacion.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged once and replaced by a bare LogSavedException. Callers
            ' further up receive that type and pass it through in their first Catch, so a fault
            ' deep in nested helpers is not logged again at each level. The original message and
            ' stack remain only in the log file. The methods below repeat this pattern, with a
            ' rollback or extra log context where noted.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#Region "Datos De Expediente"

    ''' <summary>
    ''' Exports the given entity's certificate as a single Certificado element, taken from the first
    ''' row only. It labels its table description with info_certificado rather than info_tabla. The
    ''' query generators look only for info_tabla, so they cannot be fed this element.
    ''' </summary>
    Private Function DatosCertificado(ByVal iIdEntidadUsuarioConectado As Integer) As String
        Dim dtsDatos As System.Data.DataSet
        Dim dbCmdSelect As System.Data.IDbCommand
        Dim sXMLCertificado As System.Text.StringBuilder

        Try
            dtsDatos = New System.Data.DataSet
            sXMLCertificado = New System.Text.StringBuilder
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectCertificadoDeEntidad(iIdEntidadUsuarioConectado)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Certificado")
            ' Tables(0) is the Certificado table, because the data set is new and filled by a
            ' single query.
            If dtsDatos.Tables(0).Rows.Count > 0 Then
                sXMLCertificado.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables(0).Rows.Item(0), _
                    True, "Certificado info_certificado=""" & DameInfoTabla("certificados", dtsDatos.Tables("Certificado")) & """"))
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dtsDatos IsNot Nothing Then
                dtsDatos.Dispose()
            End If
        End Try
        Return sXMLCertificado.ToString
    End Function

    ''' <summary>
    ''' Emits the expediente's address links and, through the caller's sXMLDomicilios, the full
    ''' address rows they point to. The link and the address therefore end up in different parts of
    ''' the export.
    ''' </summary>
    Private Function DomiciliosDeExpediente(ByVal iIdExpediente As Integer, _
                                            ByVal sXMLDomicilios As Text.StringBuilder) _
                                                As String
        Dim dbCmdDomicilio As System.Data.IDbCommand
        Dim dbCmdDomiciliosExpediente As System.Data.IDbCommand
        Dim dtsDomicilio As System.Data.DataSet
        Dim dtsDomiciliosExpediente As System.Data.DataSet
        Dim iIndice As Integer
        Dim iIdDomicilio As Integer
        Dim sXMLDomiciliosExpediente As System.Text.StringBuilder

        Try
            dtsDomiciliosExpediente = New System.Data.DataSet
            dtsDomicilio = New System.Data.DataSet
            sXMLDomiciliosExpediente = New System.Text.StringBuilder
            dbCmdDomiciliosExpediente = ConsultasIntercambioDatos.dbCmdSelectDomiciliosExpediente(iIdExpediente)
            ' The link rows are read first, and each one's address is fetched by a separate query
            ' inside the loop. An expediente with 3 addresses therefore costs 4 queries here.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDomiciliosExpediente, dtsDomiciliosExpediente, "DomiciliosExpediente")
            sXMLDomiciliosExpediente.Append("<Domicilios>")
            ' For each link row, the code writes the row, reads its id_domicilio and fetches that
            ' address. A DBNull id fails CInt and ends the whole export through the logging path.
            For iIndice = 0 To dtsDomiciliosExpediente.Tables("DomiciliosExpediente").Rows.Count - 1
                sXMLDomiciliosExpediente.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDomiciliosExpediente.Tables("DomiciliosExpediente").Rows.Item(iIndice), _
                        True, "Domicilio info_tabla=""" & DameInfoTabla(TABLA_OBJETOS_DOMICILIOS, _
                        dtsDomiciliosExpediente.Tables("DomiciliosExpediente")) & """"))
                iIdDomicilio = CInt(dtsDomiciliosExpediente.Tables("DomiciliosExpediente").Rows.Item(iIndice).Item(ID_DOMICILIO))
                dbCmdDomicilio = ConsultasIntercambioDatos.dbCmdSelectDomicilio(iIdDomicilio)
                ' The same data set is reused for every address. Clearing it first removes the
                ' rows left by the previous iteration, so Rows(0) can only be the address just
                ' fetched, not an earlier one.
                dtsDomicilio.Clear()
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDomicilio, dtsDomicilio, "Domicilio")
                ' An address id with no matching row is skipped silently. The link still appears
                ' in the Expediente section, but no address follows in DatosAdicionales.
                If dtsDomicilio.Tables("Domicilio").Rows.Count > 0 Then
                    sXMLDomicilios.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDomicilio.Tables("Domicilio").Rows.Item(0), _
                            True, "Domicilio info_tabla=""" & DameInfoTabla(TABLA_DOMICILIOS, _
                            dtsDomicilio.Tables("Domicilio")) & """"))
                End If
            Next
            sXMLDomiciliosExpediente.Append("</Domicilios>")
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Releases the two data sets and whatever commands the two command variables hold, on
            ' both success and failure.
            If dtsDomicilio IsNot Nothing Then
                dtsDomicilio.Dispose()
            End If
            If dtsDomiciliosExpediente IsNot Nothing Then
                dtsDomiciliosExpediente.Dispose()
            End If
            If dbCmdDomiciliosExpediente IsNot Nothing Then
                dbCmdDomiciliosExpediente.Dispose()
            End If
            If dbCmdDomicilio IsNot Nothing Then
                dbCmdDomicilio.Dispose()
            End If
        End Try
        Return sXMLDomiciliosExpediente.ToString
    End Function

    ''' <summary>
    ''' Lists the expediente's attribute rows. The Atributos wrapper is always written, so an
    ''' expediente without attributes yields an empty element rather than nothing. The other section
    ''' exporters that open their wrapper before the loop behave the same way.
    ''' </summary>
    Private Function AtributosDeExpediente(ByVal iIdExpediente As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim iIndice As Integer
            Dim sXMLAtributos As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectAtributosExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Atributos")
            sXMLAtributos.Append("<Atributos>")
            For iIndice = 0 To dtsDatos.Tables("Atributos").Rows.Count - 1
                ' Each row gets the same info_tabla text, built from this result table's key
                ' columns. On import, every Atributo element therefore resolves to the
                ' expedientes_atributos table with the same key list.
                sXMLAtributos.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("Atributos").Rows.Item(iIndice), _
                        True, "Atributo info_tabla=""" & DameInfoTabla(TABLA_ATRIBUTOS_EXPEDIENTES, _
                        dtsDatos.Tables("Atributos")) & """"))
            Next
            sXMLAtributos.Append("</Atributos>")
            Return sXMLAtributos.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same shape as AtributosDeExpediente, for the expediente's fee rows: one Tarifa element per
    ''' row inside a Tarifas wrapper that is always present.
    ''' </summary>
    Private Function TarifasDeExpediente(ByVal iIdExpediente As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim iIndice As Integer
            Dim sXMLTarifas As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectTarifasExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Tarifas")
            sXMLTarifas.Append("<Tarifas>")
            For iIndice = 0 To dtsDatos.Tables("Tarifas").Rows.Count - 1
                sXMLTarifas.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("Tarifas").Rows.Item(iIndice), _
                        True, "Tarifa info_tabla=""" & DameInfoTabla(TABLA_TARIFAS_EXPEDIENTE, _
                        dtsDatos.Tables("Tarifas")) & """"))
            Next
            sXMLTarifas.Append("</Tarifas>")
            Return sXMLTarifas.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes one Tipologia element per typology row inside a Tipologias wrapper, which is written
    ''' even when the query finds no rows.
    ''' </summary>
    Private Function TipologiasDeExpediente(ByVal iIdExpediente As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim iIndice As Integer
            Dim sXMLTipologias As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectTipologiasExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Tipologias")
            sXMLTipologias.Append("<Tipologias>")
            For iIndice = 0 To dtsDatos.Tables("Tipologias").Rows.Count - 1
                sXMLTipologias.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("Tipologias").Rows.Item(iIndice), _
                        True, "Tipologia info_tabla=""" & DameInfoTabla(TABLA_TIPOLOGIAS_EXPEDIENTE, _
                        dtsDatos.Tables("Tipologias")) & """"))
            Next
            sXMLTipologias.Append("</Tipologias>")
            Return sXMLTipologias.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Exports expediente surfaces as DatosSuperficieExpediente elements. The table name is the
    ''' literal Expedientes_Superficies rather than a constant, and on import that text becomes the
    ''' SQL target. DameNuevoId has a matching Expedientes_Superficies sequence, chosen for
    ''' id_superficie when iNumCampo is not 1.
    ''' </summary>
    Private Function SuperficiesDeExpediente(ByVal iIdExpediente As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim iIndice As Integer
            Dim sXMLSuperficies As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectSuperficiesExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Superficies")
            sXMLSuperficies.Append("<Superficies>")
            For iIndice = 0 To dtsDatos.Tables("Superficies").Rows.Count - 1
                sXMLSuperficies.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("Superficies").Rows.Item(iIndice), _
                        True, "DatosSuperficieExpediente info_tabla=""" & DameInfoTabla("Expedientes_Superficies", _
                        dtsDatos.Tables("Superficies")) & """"))
            Next
            sXMLSuperficies.Append("</Superficies>")
            Return sXMLSuperficies.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes the expediente's order book rows, one Orden element each, in the order the query
    ''' returns them. DameNuevoId maps id_orden to the Libro_Ordenes sequence.
    ''' </summary>
    Private Function LibroOrdenes(ByVal iIdExpediente As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim iIndice As Integer
            Dim sXMLOrdenes As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectLibroOrdenes(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "LibroOrdenes")
            sXMLOrdenes.Append("<LibroOrdenes>")
            For iIndice = 0 To dtsDatos.Tables("LibroOrdenes").Rows.Count - 1
                sXMLOrdenes.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("LibroOrdenes").Rows.Item(iIndice), _
                        True, "Orden info_tabla=""" & DameInfoTabla(TABLA_LIBRO_ORDENES, _
                        dtsDatos.Tables("LibroOrdenes")) & """"))
            Next
            sXMLOrdenes.Append("</LibroOrdenes>")
            Return sXMLOrdenes.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes incident book rows, one Incidencia element each. IncidenciasDocumento uses the same
    ''' element name for document incidents; the two are told apart by their parent element and by
    ''' the table named in info_tabla.
    ''' </summary>
    Private Function LibroIncidencias(ByVal iIdExpediente As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim iIndice As Integer
            Dim sXMLIncidencias As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectLibroIncidencias(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "LibroIncidencias")
            sXMLIncidencias.Append("<LibroIncidencias>")
            For iIndice = 0 To dtsDatos.Tables("LibroIncidencias").Rows.Count - 1
                sXMLIncidencias.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("LibroIncidencias").Rows.Item(iIndice), _
                        True, "Incidencia info_tabla=""" & DameInfoTabla(TABLA_LIBRO_INCIDENCIAS, _
                        dtsDatos.Tables("LibroIncidencias")) & """"))
            Next
            sXMLIncidencias.Append("</LibroIncidencias>")
            Return sXMLIncidencias.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes the expediente's folder rows, one Carpeta element each, inside a Carpetas wrapper
    ''' that is always present.
    ''' </summary>
    Private Function Carpetas(ByVal iIdExpediente As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim iIndice As Integer
            Dim sXMLCarpetas As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectCarpetasExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Carpetas")
            sXMLCarpetas.Append("<Carpetas>")
            For iIndice = 0 To dtsDatos.Tables("Carpetas").Rows.Count - 1
                sXMLCarpetas.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("Carpetas").Rows.Item(iIndice), _
                        True, "Carpeta info_tabla=""" & DameInfoTabla(TABLA_CARPETAS, _
                        dtsDatos.Tables("Carpetas")) & """"))
            Next
            sXMLCarpetas.Append("</Carpetas>")
            Return sXMLCarpetas.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Wraps the address rows collected by DomiciliosDeExpediente. The element name matches the
    ''' link section in Expediente, so a reader must use the parent, Expediente or DatosAdicionales,
    ''' to tell links from addresses. An empty buffer gives an empty Domicilios element.
    ''' </summary>
    Private Function Domicilios(ByVal sXMLDomicilios As Text.StringBuilder) As String
        Try
            Dim sXMLResultado As New System.Text.StringBuilder

            sXMLResultado.Append("<Domicilios>")
            sXMLResultado.Append(sXMLDomicilios.ToString)
            sXMLResultado.Append("</Domicilios>")
            Return sXMLResultado.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Exports the expediente row for the given id. With bInsertarNodoExpedientes False the rows
    ''' come back without the DatosExpediente wrapper, which lets ExpedientesRelacionados
    ''' concatenate several related expedientes under one parent. An unknown id yields just the
    ''' wrapper, or an empty string when no wrapper is requested.
    ''' </summary>
    Private Function DatosExpediente(ByVal iIdExpediente As Integer, _
                                     ByVal bInsertarNodoExpedientes As Boolean) _
                                        As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim iIndice As Integer
            Dim sXMLExpediente As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Expedientes")
            If bInsertarNodoExpedientes Then
                sXMLExpediente.Append("<DatosExpediente>")
            End If
            For iIndice = 0 To dtsDatos.Tables("Expedientes").Rows.Count - 1
                sXMLExpediente.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("Expedientes").Rows.Item(iIndice), _
                        True, "Expediente info_tabla=""" & DameInfoTabla(TABLA_EXPEDIENTES, _
                        dtsDatos.Tables("Expedientes")) & """"))
            Next
            If bInsertarNodoExpedientes Then
                sXMLExpediente.Append("</DatosExpediente>")
            End If
            Return sXMLExpediente.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes the relation rows into ExpedientesRelacionados and, for each one, appends the related
    ''' expediente's own row to the caller's buffer. Only that row is fetched: the related case's
    ''' addresses, documents and own relations are not exported, so the walk stops at one level and
    ''' cannot loop between mutually related cases.
    ''' </summary>
    Private Function ExpedientesRelacionados(ByVal iIdExpediente As Integer, _
                                             ByVal sXMLExpedientesRelacionados As Text.StringBuilder) _
                                                As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim iIndice As Integer
            Dim iIdExpedienteRel As Integer
            Dim sXMLExpRel As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectExpedientesRelacionados(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "ExpRel")
            sXMLExpRel.Append("<ExpedientesRelacionados>")
            For iIndice = 0 To dtsDatos.Tables("ExpRel").Rows.Count - 1
                sXMLExpRel.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("ExpRel").Rows.Item(iIndice), _
                        True, "ExpedienteRelacionado info_tabla=""" & DameInfoTabla(TABLA_EXPEDIENTES_RELACIONADOS, _
                        dtsDatos.Tables("ExpRel")) & """"))
                ' The related id comes from id_expediente_rel in the relation row. A DBNull there
                ' fails CInt and aborts the export.
                iIdExpedienteRel = CInt(dtsDatos.Tables("ExpRel").Rows.Item(iIndice).Item(ID_EXPEDIENTE_RELACIONADO))
                ' DatosExpediente runs one query per relation, so 4 related expedientes cost 5
                ' queries in this section.
                sXMLExpedientesRelacionados.Append(DatosExpediente(iIdExpedienteRel, False))
            Next
            sXMLExpRel.Append("</ExpedientesRelacionados>")
            Return sXMLExpRel.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Wraps the related expediente rows collected by ExpedientesRelacionados. The relation rows
    ''' inside Expediente use the same element name, and the parent element tells the two apart.
    ''' </summary>
    Private Function DatosExpedRelacionados(ByVal sXMLExpedientesRelacionados As Text.StringBuilder) As String
        Try
            Dim sXMLResultado As New System.Text.StringBuilder

            sXMLResultado.Append("<ExpedientesRelacionados>")
            sXMLResultado.Append(sXMLExpedientesRelacionados.ToString)
            sXMLResultado.Append("</ExpedientesRelacionados>")
            Return sXMLResultado.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Lists the expediente's documents and hands each one to ExportarDatosDocumento, which runs
    ''' its own set of queries per document. The number of database round trips therefore grows with
    ''' the number of documents.
    ''' </summary>
    Private Function Documentos(ByVal iIdExpediente As Integer, _
                                ByVal sXMLDatosAdicionales As Text.StringBuilder) _
                                    As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim iIndice As Integer
            Dim iIdDocumento As Integer
            Dim sXMLDocumentos As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDocumentos(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Documentos")
            sXMLDocumentos.Append("<Documentos>")
            For iIndice = 0 To dtsDatos.Tables("Documentos").Rows.Count - 1
                ' Only the id_documento column of the list query is used here; all of the
                ' document's data is fetched again by id in DatosDocumento.
                iIdDocumento = CInt(dtsDatos.Tables("Documentos").Rows.Item(iIndice).Item("id_documento"))
                sXMLDocumentos.Append(ExportarDatosDocumento(iIdExpediente, iIdDocumento))
            Next
            sXMLDocumentos.Append("</Documentos>")
            Return sXMLDocumentos.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region

#Region "Datos De Documento"
    ''Devuelve los datos de un documento en xml en forma de string
    Public Function ExportarDocumento(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer) As String
        ' Standalone export of one document, with no XML declaration, certificate or expediente
        ' section. Its date attribute is Fecha with a capital F and uses the default string form
        ' of Now, which depends on the server culture, unlike the sortable fecha of
        ' ExportarExpediente. A consumer of both outputs must handle both spellings and both
        ' formats.
        Try
            Dim sXMLExportacion As New System.Text.StringBuilder
            Dim sXMLDatosAdicionales As New System.Text.StringBuilder
            sXMLExportacion.Append("<ExportacionDatos" & " Fecha=""" & Now & """" & ">")
            sXMLExportacion.Append(ExportarDatosDocumento(iIdExpediente, iIdDocumento))
            sXMLExportacion.Append("</ExportacionDatos>")
            Return sXMLExportacion.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the info_tabla text that the query generators parse: the table name, a colon, then
    ''' the given DataTable's key column names joined with semicolons. For example, a table named
    ''' documentos whose PrimaryKey is id_expediente and id_documento gives
    ''' documentos:id_expediente;id_documento. The key comes from the DataTable, not from the
    ''' database, so a result table without a PrimaryKey gives text ending at the colon.
    ''' DatosElementoFirmado sets a key by hand before calling this.
    ''' </summary>
    Private Function DameInfoTabla(ByVal sNombreTabla As String, _
                                   ByVal dTableEstructura As System.Data.DataTable) _
                                        As String
        Try
            Dim sInfoTabla As New System.Text.StringBuilder
            Dim iIndice As Integer
            Dim dcPrimaryKey() As System.Data.DataColumn

            sInfoTabla.Append(sNombreTabla)
            sInfoTabla.Append(":")
            dcPrimaryKey = dTableEstructura.PrimaryKey
            ' The separator is added only between names, so a single key gives no trailing
            ' semicolon. GeneraConsultaSeleccion splits on semicolons and would otherwise see an
            ' empty key name.
            For iIndice = 0 To dcPrimaryKey.Length - 1
                sInfoTabla.Append(dcPrimaryKey(iIndice).ColumnName)
                If iIndice < dcPrimaryKey.Length - 1 Then
                    sInfoTabla.Append(";")
                End If
            Next
            Return sInfoTabla.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' Devuelve los datos de un documento en xml en forma de string
    Private Function ExportarDatosDocumento(ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer) As String
        ' Assembles one Documento element. sXMLDatosAdicionales belongs to this document only; the
        ' section exporters that add related records share it, and it is written at the end inside
        ' the document. The order of the calls is the order of the sections in the output, and
        ' DatosDocumento must come first because it sets iIdObjetoWorkflow.
        Try
            ' Set ByRef by DatosDocumento and read by EstadosDeDocumento. It stays 0 when the
            ' document row is not found, and the states query then runs with 0.
            Dim iIdObjetoWorkflow As Integer
            Dim sXMLExportacionDoc As New System.Text.StringBuilder
            Dim sXMLDatosAdicionales As New System.Text.StringBuilder

            sXMLExportacionDoc.Append("<Documento>")
            sXMLExportacionDoc.Append(DatosDocumento(iIdExpediente, iIdDocumento, _
                                                     sXMLDatosAdicionales, iIdObjetoWorkflow))
            sXMLExportacionDoc.Append(AtributosDocumento(iIdExpediente, iIdDocumento, _
                                                          sXMLDatosAdicionales))
            ' bEsDocumentoESS reads the document type with its own query. ESS documents get
            ' per-phase Fase elements with nested Colegiados and Autores; other documents get
            ' plain Fase rows. Both layouts share the same Fases wrapper.
            If bEsDocumentoESS(iIdExpediente, iIdDocumento) Then
                sXMLExportacionDoc.Append(FasesDocumentoESS(iIdExpediente, iIdDocumento, _
                                                                sXMLDatosAdicionales))
            Else
                sXMLExportacionDoc.Append(FasesDocumento(iIdExpediente, iIdDocumento, _
                                                        sXMLDatosAdicionales))
            End If
            ' Only DatosDocumento, ColegiadosDocumento and EncargantesDocumento append to
            ' sXMLDatosAdicionales. The document's DatosAdicionales block therefore holds the
            ' visador, then the colegiados, then the encargantes, in that order.
            sXMLExportacionDoc.Append(ColegiadosDocumento(iIdExpediente, iIdDocumento, _
                                                          sXMLDatosAdicionales))
            sXMLExportacionDoc.Append(EncargantesDocumento(iIdExpediente, iIdDocumento, _
                                                           sXMLDatosAdicionales))
            ' States are keyed by the workflow object id, not by expediente and document, which is
            ' why this call depends on the value DatosDocumento returned.
            sXMLExportacionDoc.Append(EstadosDeDocumento(iIdObjetoWorkflow, _
                                                         sXMLDatosAdicionales))
            sXMLExportacionDoc.Append(DatosTecnicosDeDocumento(iIdExpediente, iIdDocumento))
            ' The document structure, with its files and the files' signatures, comes after the
            ' technical data. FirmaDocumento later adds the signatures of the document itself.
            sXMLExportacionDoc.Append(EstructuraDoc(iIdExpediente, iIdDocumento, _
                                                    sXMLDatosAdicionales))
            sXMLExportacionDoc.Append(SuperficiesDeDocumento(iIdExpediente, iIdDocumento))
            ' Each of these two scaling sections is written only when rows exist, so either may be
            ' absent from a given document.
            sXMLExportacionDoc.Append(BaremacionDeDocumento(iIdExpediente, iIdDocumento))
            sXMLExportacionDoc.Append(BaremacionOtrosTrabajos(iIdExpediente, iIdDocumento))
            sXMLExportacionDoc.Append(IncidenciasDocumento(iIdExpediente, iIdDocumento, _
                                                            sXMLDatosAdicionales))
            sXMLExportacionDoc.Append(FirmaDocumento(iIdExpediente, iIdDocumento, _
                                                     sXMLDatosAdicionales))
            ' Related records gathered by the sections above are written last, inside this
            ' Documento. Each document therefore carries its own copy of a person, even when
            ' several documents share that person.
            sXMLExportacionDoc.Append("<DatosAdicionales>")
            sXMLExportacionDoc.Append(sXMLDatosAdicionales.ToString)
            sXMLExportacionDoc.Append("</DatosAdicionales>")
            sXMLExportacionDoc.Append("</Documento>")

            Return sXMLExportacionDoc.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Exports the first document row and hands back its workflow object id through
    ''' iIdObjetoWorkflow. When id_visador is set, the visador's full colegiado record is added to
    ''' the document's additional data inside ArquitectoVisado. A DBNull workflow id fails CInt and
    ''' aborts the export.
    ''' </summary>
    Private Function DatosDocumento(ByVal iIdExpediente As Integer, _
                                    ByVal iIdDocumento As Integer, _
                                    ByVal sXMLDatosAdicionales As Text.StringBuilder, _
                            ByRef iIdObjetoWorkflow As Integer) _
                                As String
        Try
            Dim dtsDocumento As System.Data.DataSet
            Dim dtrDatosDocumento As System.Data.DataRow
            Dim dbCmdDocumento As System.Data.IDbCommand
            Dim sXMLDatosDocumento As New System.Text.StringBuilder
            Dim iIdVisador As Integer

            dtsDocumento = New System.Data.DataSet
            dbCmdDocumento = ConsultasIntercambioDatos.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDocumento, dtsDocumento, "Documento")
            If dtsDocumento.Tables("Documento").Rows.Count > 0 Then
                dtrDatosDocumento = dtsDocumento.Tables("Documento").Rows.Item(0)
                sXMLDatosDocumento.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrDatosDocumento, _
                    True, "DatosDocumento info_tabla=""" & DameInfoTabla(TABLA_DOCUMENTOS, dtsDocumento.Tables("Documento")) & """"))
                iIdObjetoWorkflow = CInt(dtrDatosDocumento(ID_OBJETO_WORKFLOW))
                ' id_visador is optional, and testing it against DBNull.Value first avoids the
                ' CInt failure a null value would cause. A null visador adds nothing to the
                ' additional data.
                If dtrDatosDocumento("id_visador") IsNot DBNull.Value Then
                    iIdVisador = CInt(dtrDatosDocumento("id_visador"))
                    sXMLDatosAdicionales.Append("<ArquitectoVisado>")
                    sXMLDatosAdicionales.Append(DatosDeColegiado(iIdVisador))
                    sXMLDatosAdicionales.Append("</ArquitectoVisado>")
                End If
            End If
            Return sXMLDatosDocumento.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve los datos de un elemento firmado (dada su Id) en xml
    ''' </summary>
    ''' <param name="iIdElementoFirmado">Id del elemento firmado</param>
    Private Function DatosElementoFirmado(ByVal iIdElementoFirmado As Integer) As String
        ' Returns the signed element rows followed by their signature instance rows. Both kinds
        ' are written as ElementoFirmado elements, and only the table in info_tabla,
        ' elementos_firmados or instancias_firmas, tells them apart on import.
        Try
            Dim dtsDatos As System.Data.DataSet
            Dim dbCmdDatosElementoFirmado As System.Data.IDbCommand
            Dim dbCmdDatosInstanciaFirmas As System.Data.IDbCommand
            Dim sXMLElementoFirmado As New System.Text.StringBuilder
            Dim iIndice As Integer

            dtsDatos = New System.Data.DataSet

            dbCmdDatosInstanciaFirmas = ConsultasIntercambioDatos.dbCmdSelectInstanciasFirmas(iIdElementoFirmado)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosInstanciaFirmas, dtsDatos, "InstanciasFirmas")
            ' The instances table gets a two-column key, set here before DameInfoTabla reads it.
            ' Their info_tabla is therefore instancias_firmas:Id_Elemento_Firmado;Id_Certificado,
            ' and the generators match each instance on both columns.
            dtsDatos.Tables("InstanciasFirmas").PrimaryKey = _
                            New System.Data.DataColumn() {dtsDatos.Tables("InstanciasFirmas").Columns("Id_Elemento_Firmado"), _
                                                        dtsDatos.Tables("InstanciasFirmas").Columns("Id_Certificado")}

            dbCmdDatosElementoFirmado = ConsultasIntercambioDatos.dbCmdSelectElementoFirmado(iIdElementoFirmado)
            ' The second query fills another table in the same data set. The two are kept apart by
            ' their names, InstanciasFirmas and ElementoFirmado.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosElementoFirmado, dtsDatos, "ElementoFirmado")
            For iIndice = 0 To dtsDatos.Tables("ElementoFirmado").Rows.Count - 1
                sXMLElementoFirmado.Append( _
                        Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("ElementoFirmado").Rows.Item(iIndice), _
                            True, "ElementoFirmado info_tabla=""" & DameInfoTabla("elementos_firmados", _
                            dtsDatos.Tables("ElementoFirmado")) & """"))
            Next

            For iIndice = 0 To dtsDatos.Tables("InstanciasFirmas").Rows.Count - 1
                sXMLElementoFirmado.Append( _
                        Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("InstanciasFirmas").Rows.Item(iIndice), _
                            True, "ElementoFirmado info_tabla=""" & DameInfoTabla("instancias_firmas", _
                            dtsDatos.Tables("InstanciasFirmas")) & """"))
            Next

            Return sXMLElementoFirmado.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Devuelve los datos de los atributos de un documento en xml en forma de string
    ''' </summary>
    Private Function AtributosDocumento(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal sXMLDatosAdicionales As Text.StringBuilder) _
                                            As String
        ' Writes one Atributo element per document attribute row inside an Atributos wrapper that
        ' is always present. An empty result gives an empty Atributos element.
        Try
            Dim iIndice As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrAtributo As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLAtributos As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectAtributosDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Atributos")
            sXMLAtributos.Append("<Atributos>")
            If dtsDatos.Tables("Atributos").Rows.Count > 0 Then
                For iIndice = 0 To dtsDatos.Tables("Atributos").Rows.Count - 1
                    dtrAtributo = dtsDatos.Tables("Atributos").Rows.Item(iIndice)
                    sXMLAtributos.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrAtributo, _
                            True, "Atributo info_tabla=""" & DameInfoTabla(TABLA_ATRIBUTOS_DOCUMENTO, _
                            dtsDatos.Tables("Atributos")) & """"))
                Next
            End If
            sXMLAtributos.Append("</Atributos>")
            Return sXMLAtributos.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Writes the workflow states as Estado elements inside an Estados wrapper that is always
    ''' present. The query is keyed only by the workflow object id.
    ''' </summary>
    Private Function EstadosDeDocumento(ByVal iIdObjetoWorkflow As Integer, _
                                        ByVal sXMLDatosAdicionales As Text.StringBuilder) _
                                            As String
        Try
            Dim iIndice As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrEstado As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLEstados As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectEstadosDocumento(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Estados")
            sXMLEstados.Append("<Estados>")
            If dtsDatos.Tables("Estados").Rows.Count > 0 Then
                For iIndice = 0 To dtsDatos.Tables("Estados").Rows.Count - 1
                    dtrEstado = dtsDatos.Tables("Estados").Rows.Item(iIndice)
                    sXMLEstados.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrEstado, _
                            True, "Estado info_tabla=""" & DameInfoTabla(TABLA_ESTADOS_DOCUMENTO, _
                            dtsDatos.Tables("Estados")) & """"))
                Next
            End If
            sXMLEstados.Append("</Estados>")
            Return sXMLEstados.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Exports at most one DatosTecnicos element, from the first row. It returns an empty string,
    ''' with no wrapper, when the document has no technical data row.
    ''' </summary>
    Private Function DatosTecnicosDeDocumento(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer) As String
        Try
            Dim dtsDatos As System.Data.DataSet
            Dim dtrDatosTecnicos As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLDatosTecnicos As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosTecnicosDocumento(iIdExpediente, _
                                                                                        iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "DatosTecnicos")
            If dtsDatos.Tables("DatosTecnicos").Rows.Count > 0 Then
                dtrDatosTecnicos = dtsDatos.Tables("DatosTecnicos").Rows.Item(0)
                sXMLDatosTecnicos.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrDatosTecnicos, _
                    True, "DatosTecnicos info_tabla=""" & DameInfoTabla("Documentos_datosTecnicos", _
                                dtsDatos.Tables("DatosTecnicos")) & """"))
            End If
            Return sXMLDatosTecnicos.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Exports the surfaces to be scaled. The list query supplies only Id_Superficie values, and
    ''' each one is fetched in full by DatosSuperficieDeDocumento. The SuperficiesBaremacion wrapper
    ''' is written only when at least one row exists, so a document without surfaces contributes
    ''' nothing here.
    ''' </summary>
    Private Function SuperficiesDeDocumento(ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer) _
                                                As String
        Try
            Dim iIndice As Integer
            Dim iIdSuperficie As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrSuperficie As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLSuperficies As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectSuperficiesBaremar(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Superficies")
            If dtsDatos.Tables("Superficies").Rows.Count > 0 Then
                sXMLSuperficies.Append("<SuperficiesBaremacion>")
                For iIndice = 0 To dtsDatos.Tables("Superficies").Rows.Count - 1
                    dtrSuperficie = dtsDatos.Tables("Superficies").Rows.Item(iIndice)
                    iIdSuperficie = CInt(dtrSuperficie.Item("Id_Superficie"))
                    sXMLSuperficies.Append(DatosSuperficieDeDocumento(iIdExpediente, _
                                                                    iIdDocumento, iIdSuperficie))
                Next
                sXMLSuperficies.Append("</SuperficiesBaremacion>")
            End If

            Return sXMLSuperficies.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Builds one Superficie element from the first matching row plus its structure row. An id with
    ''' no row gives an empty string, so SuperficiesBaremacion can hold fewer Superficie elements
    ''' than the list query returned ids.
    ''' </summary>
    Private Function DatosSuperficieDeDocumento(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iIdSuperficie As Integer) _
                                                    As String
        Try
            Dim dtsDatos As System.Data.DataSet
            Dim dtrDatosSuperficie As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLSuperficie As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosSuperficieDeDocumento(iIdExpediente, _
                                                                                        iIdDocumento, _
                                                                                        iIdSuperficie)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "DatosSuperficie")
            If dtsDatos.Tables("DatosSuperficie").Rows.Count > 0 Then
                sXMLSuperficie.Append("<Superficie>")
                dtrDatosSuperficie = dtsDatos.Tables("DatosSuperficie").Rows.Item(0)
                sXMLSuperficie.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrDatosSuperficie, _
                    True, "DatosSuperficie info_tabla=""" & DameInfoTabla("Documentos_superficies_baremar", _
                                dtsDatos.Tables("DatosSuperficie")) & """"))
                'Estructuras de la superficie
                sXMLSuperficie.Append(SuperficiesEstructuras(iIdSuperficie))
                sXMLSuperficie.Append("</Superficie>")
            End If
            Return sXMLSuperficie.ToString

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns at most one DatosSuperficieEstructura element. If the query returns several rows,
    ''' only the first is exported.
    ''' </summary>
    Private Function SuperficiesEstructuras(ByVal iIdSuperficie As Integer) _
                                                As String
        Try
            Dim dtsDatos As System.Data.DataSet
            Dim dtrDatosSuperficieEstructura As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLSuperficiesEstructuras As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectSuperficiesEstructuras(iIdSuperficie)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "DatosSuperficiesEstructuras")
            If dtsDatos.Tables("DatosSuperficiesEstructuras").Rows.Count > 0 Then
                dtrDatosSuperficieEstructura = dtsDatos.Tables("DatosSuperficiesEstructuras").Rows.Item(0)
                sXMLSuperficiesEstructuras.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrDatosSuperficieEstructura, _
                    True, "DatosSuperficieEstructura info_tabla=""" & DameInfoTabla("Superficies_Estructuras", _
                                dtsDatos.Tables("DatosSuperficiesEstructuras")) & """"))
            End If
            Return sXMLSuperficiesEstructuras.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes the document's scaling rows as Baremacion elements inside a Baremaciones wrapper that
    ''' is written only when rows exist.
    ''' </summary>
    Private Function BaremacionDeDocumento(ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer) _
                                        As String
        Try
            Dim iIndice As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrBaremacion As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLBaremacion As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectBaremacionesDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Baremaciones")
            If dtsDatos.Tables("Baremaciones").Rows.Count > 0 Then
                sXMLBaremacion.Append("<Baremaciones>")
                For iIndice = 0 To dtsDatos.Tables("Baremaciones").Rows.Count - 1
                    dtrBaremacion = dtsDatos.Tables("Baremaciones").Rows.Item(iIndice)
                    sXMLBaremacion.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrBaremacion, _
                        True, "Baremacion info_tabla=""" & DameInfoTabla("Baremacion", _
                        dtsDatos.Tables("Baremaciones")) & """"))
                Next
                sXMLBaremacion.Append("</Baremaciones>")
            End If
            Return sXMLBaremacion.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Exports the first other-works scaling row and, inside the same BaremacionOtrosTrabajos
    ''' element, its parameter rows. When there is no such row nothing is written, and the
    ''' parameters are not queried.
    ''' </summary>
    Private Function BaremacionOtrosTrabajos(ByVal iIdExpediente As Integer, _
                                             ByVal iIdDocumento As Integer) _
                                        As String
        Try
            Dim dtsDatos As System.Data.DataSet
            Dim dtrBaremacion As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLBaremacion As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectBaremacionOtrosTrabajos(iIdExpediente, _
                                                                                        iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "BaremacionOtrosTrabajos")
            If dtsDatos.Tables("BaremacionOtrosTrabajos").Rows.Count > 0 Then
                sXMLBaremacion.Append("<BaremacionOtrosTrabajos>")
                dtrBaremacion = dtsDatos.Tables("BaremacionOtrosTrabajos").Rows.Item(0)
                sXMLBaremacion.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrBaremacion, _
                    True, "Baremacion info_tabla=""" & DameInfoTabla("Baremacion_Otrostrabajos", _
                    dtsDatos.Tables("BaremacionOtrosTrabajos")) & """"))
                sXMLBaremacion.Append(BaremacionParametros(iIdExpediente, iIdDocumento))
                sXMLBaremacion.Append("</BaremacionOtrosTrabajos>")
            End If
            Return sXMLBaremacion.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns bare Parametro elements with no wrapper of their own. They appear as siblings after
    ''' the Baremacion element inside BaremacionOtrosTrabajos, and with no rows the result is an
    ''' empty string.
    ''' </summary>
    Private Function BaremacionParametros(ByVal iIdExpediente As Integer, _
                                          ByVal iIdDocumento As Integer) _
                                                As String
        Try
            Dim iIndice As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrBaremacion As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLBaremacion As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectBaremacionParametros(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "BaremacionParametros")
            If dtsDatos.Tables("BaremacionParametros").Rows.Count > 0 Then
                For iIndice = 0 To dtsDatos.Tables("BaremacionParametros").Rows.Count - 1
                    dtrBaremacion = dtsDatos.Tables("BaremacionParametros").Rows.Item(iIndice)
                    sXMLBaremacion.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrBaremacion, _
                        True, "Parametro info_tabla=""" & DameInfoTabla("baremacion_parametros", _
                        dtsDatos.Tables("BaremacionParametros")) & """"))
                Next
            End If
            Return sXMLBaremacion.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Non-ESS phase export: one Fase element per phase row, inside a Fases wrapper that is always
    ''' present.
    ''' </summary>
    Private Function FasesDocumento(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal sXMLDatosAdicionales As Text.StringBuilder) _
                                            As String
        Try
            Dim iIndice As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrFase As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLFases As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectFasesDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Fases")
            sXMLFases.Append("<Fases>")
            If dtsDatos.Tables("Fases").Rows.Count > 0 Then
                For iIndice = 0 To dtsDatos.Tables("Fases").Rows.Count - 1
                    dtrFase = dtsDatos.Tables("Fases").Rows.Item(iIndice)
                    sXMLFases.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrFase, _
                            True, "Fase info_tabla=""" & DameInfoTabla(TABLA_FASES_DOCUMENTO, _
                            dtsDatos.Tables("Fases")) & """"))
                Next
            End If
            sXMLFases.Append("</Fases>")
            Return sXMLFases.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' ESS phase export. For each phase row it writes a Fase element holding the DatosFase row,
    ''' followed by that phase's colegiados and authors. Both sub-queries are keyed by expediente,
    ''' id_fase_ss and id_orden from the phase row.
    ''' </summary>
    Private Function FasesDocumentoESS(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal sXMLDatosAdicionales As Text.StringBuilder) _
                                            As String
        Try
            Dim iIndiceFases As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrFase As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLFases As New System.Text.StringBuilder
            Dim iIdFaseSS As Integer
            Dim iIdOrden As Integer

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectFasesDocumentoESS(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "FasesESS")
            sXMLFases.Append("<Fases>")
            If dtsDatos.Tables("FasesESS").Rows.Count > 0 Then
                For iIndiceFases = 0 To dtsDatos.Tables("FasesESS").Rows.Count - 1
                    sXMLFases.Append("<Fase>")
                    dtrFase = dtsDatos.Tables("FasesESS").Rows.Item(iIndiceFases)
                    sXMLFases.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrFase, _
                            True, "DatosFase info_tabla=""" & DameInfoTabla("estudios_seguridad_salud", _
                            dtsDatos.Tables("FasesESS")) & """"))
                    ' Both ids are read before either sub-query runs. A DBNull in either column
                    ' fails CInt and aborts the export.
                    iIdFaseSS = CInt(dtrFase("id_fase_ss"))
                    iIdOrden = CInt(dtrFase(ID_ORDEN))
                    sXMLFases.Append(ColegiadosDocumentoESS(iIdExpediente, iIdFaseSS, iIdOrden))
                    sXMLFases.Append(AutoresDocumentoESS(iIdExpediente, iIdFaseSS, iIdOrden))
                    sXMLFases.Append("</Fase>")
                Next
            End If
            sXMLFases.Append("</Fases>")
            Return sXMLFases.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes the colegiados of one ESS phase as Colegiado elements inside a Colegiados wrapper,
    ''' which is written even for an empty result. GetXMLFromDataRow is called unqualified through
    ''' the XmlUtils import; it is the same function the other exporters name in full.
    ''' </summary>
    Private Function ColegiadosDocumentoESS(ByVal iIdExpediente As Integer, _
                                    ByVal iIdFaseSS As Integer, _
                                    ByVal iIdOrden As Integer) _
                                        As String
        Dim dbCmdSelect As System.Data.IDbCommand
        Dim dtsDatos As System.Data.DataSet
        Dim iIndiceColegiados As Integer
        Dim dtrColegiado As System.Data.DataRow
        Dim sXMLColegiados As New System.Text.StringBuilder

        Try
            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectColegiadosDocumentoESS(iIdExpediente, iIdFaseSS, iIdOrden)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "ColegiadosESS")
            sXMLColegiados.Append("<Colegiados>")
            If dtsDatos.Tables("ColegiadosESS").Rows.Count > 0 Then
                For iIndiceColegiados = 0 To dtsDatos.Tables("ColegiadosESS").Rows.Count - 1
                    dtrColegiado = dtsDatos.Tables("ColegiadosESS").Rows.Item(iIndiceColegiados)
                    sXMLColegiados.Append(GetXMLFromDataRow(dtrColegiado, True, _
                                            "Colegiado info_tabla=""" & DameInfoTabla("estudios_seguridad_salud_colegiados", _
                                                    dtsDatos.Tables("ColegiadosESS")) & """"))
                Next
            End If
            sXMLColegiados.Append("</Colegiados>")
            Return sXMLColegiados.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes the authors of one ESS phase as Autor elements inside an Autores wrapper that is
    ''' always present, keyed the same way as ColegiadosDocumentoESS.
    ''' </summary>
    Private Function AutoresDocumentoESS(ByVal iIdExpediente As Integer, _
                                    ByVal iIdFaseSS As Integer, _
                                    ByVal iIdOrden As Integer) _
                                        As String
        Dim dbCmdSelect As System.Data.IDbCommand
        Dim dtsDatos As System.Data.DataSet
        Dim iIndiceAutores As Integer
        Dim dtrAutor As System.Data.DataRow
        Dim sXMLAutores As New System.Text.StringBuilder

        Try
            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectAutoresDocumentoESS(iIdExpediente, iIdFaseSS, iIdOrden)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "AutoresESS")
            sXMLAutores.Append("<Autores>")
            If dtsDatos.Tables("AutoresESS").Rows.Count > 0 Then
                For iIndiceAutores = 0 To dtsDatos.Tables("AutoresESS").Rows.Count - 1
                    dtrAutor = dtsDatos.Tables("AutoresESS").Rows.Item(iIndiceAutores)
                    sXMLAutores.Append(GetXMLFromDataRow(dtrAutor, True, _
                                            "Autor info_tabla=""" & DameInfoTabla("estudios_seguridad_salud_autores", _
                                                    dtsDatos.Tables("AutoresESS")) & """"))

                Next
            End If
            sXMLAutores.Append("</Autores>")
            Return sXMLAutores.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes the document's incident rows as Incidencia elements inside an Incidencias wrapper
    ''' that is always present.
    ''' </summary>
    Private Function IncidenciasDocumento(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal sXMLDatosAdicionales As Text.StringBuilder) _
                                            As String
        Try
            Dim iIndice As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrIncidencia As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLIncidencias As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectIncidenciasDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Incidencias")
            sXMLIncidencias.Append("<Incidencias>")
            If dtsDatos.Tables("Incidencias").Rows.Count > 0 Then
                For iIndice = 0 To dtsDatos.Tables("Incidencias").Rows.Count - 1
                    dtrIncidencia = dtsDatos.Tables("Incidencias").Rows.Item(iIndice)
                    sXMLIncidencias.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrIncidencia, _
                            True, "Incidencia info_tabla=""" & DameInfoTabla(TABLA_INCIDENCIAS_DOCUMENTO, _
                            dtsDatos.Tables("Incidencias")) & """"))
                Next
            End If
            sXMLIncidencias.Append("</Incidencias>")
            Return sXMLIncidencias.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the detail rows of one numbered incident as DetallesIncidencia elements with no
    ''' wrapper, so an incident without details gives an empty string.
    ''' </summary>
    Private Function DetallesIncidenciaDocumento(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal iIdNumIncidencia As Integer) _
                                            As String
        Try

            Dim iIndice As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrDetalleIncidencia As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLDetallesIncidencia As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDetallesIncidenciaDocumento(iIdExpediente, iIdDocumento, iIdNumIncidencia)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "DetallesIncidencia")
            For iIndice = 0 To dtsDatos.Tables("DetallesIncidencia").Rows.Count - 1
                dtrDetalleIncidencia = dtsDatos.Tables("DetallesIncidencia").Rows.Item(iIndice)
                sXMLDetallesIncidencia.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrDetalleIncidencia, _
                        True, "DetallesIncidencia info_tabla=""" & DameInfoTabla(TABLA_DETALLES_INCIDENCIAS_DOCUMENTO, _
                        dtsDatos.Tables("DetallesIncidencia")) & """"))
            Next

            Return sXMLDetallesIncidencia.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes the document's colegiado link rows to the main output and, in lockstep, each
    ''' colegiado's full record to the additional data. In the main output each Arquitecto holds the
    ''' link row and its Funciones. In the additional data each Arquitecto holds the entity and
    ''' colegiado data.
    ''' </summary>
    Private Function ColegiadosDocumento(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal sXMLDatosAdicionales As Text.StringBuilder) _
                                            As String
        Try
            Dim iIndice As Integer
            Dim iIdColegiado As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrColegiado As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLColegiados As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectColegiadosDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Colegiados")

            sXMLColegiados.Append("<Arquitectos>")
            ' The Arquitectos wrapper opened here in the shared buffer is closed after the loop.
            ' The colegiado records written in between therefore sit in one Arquitectos block,
            ' which is written even when the document has no colegiados.
            sXMLDatosAdicionales.Append("<Arquitectos>")
            For iIndice = 0 To dtsDatos.Tables("Colegiados").Rows.Count - 1
                dtrColegiado = dtsDatos.Tables("Colegiados").Rows.Item(iIndice)
                ' The link row's id_colegiado drives both DatosDeColegiado and
                ' FuncionesDeColegiado. A DBNull there fails CInt and aborts the export.
                iIdColegiado = CInt(dtrColegiado.Item("id_colegiado"))
                sXMLColegiados.Append("<Arquitecto>")
                sXMLColegiados.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrColegiado, _
                                            True, "DatosArquitectoDoc info_tabla=""" & DameInfoTabla(TABLA_ARQUITECTOS_DOCUMENTO, _
                                                    dtsDatos.Tables("Colegiados")) & """"))
                ' No duplicate check is made, so a colegiado who is also the visador appears twice
                ' in the additional data: once here and once under ArquitectoVisado.
                sXMLDatosAdicionales.Append(DatosDeColegiado(iIdColegiado))
                sXMLColegiados.Append(FuncionesDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado))
                sXMLColegiados.Append("</Arquitecto>")
            Next
            sXMLColegiados.Append("</Arquitectos>")
            sXMLDatosAdicionales.Append("</Arquitectos>")
            Return sXMLColegiados.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds an Arquitecto element for one colegiado: the entity record from DatosEntidad first,
    ''' then the colegiado row. The entity id is read from the id_entidad column rather than reusing
    ''' the colegiado id. No row gives an empty string.
    ''' </summary>
    Private Function DatosDeColegiado(ByVal iIdColegiado As Integer) _
                        As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtrColegiado As System.Data.DataRow
            Dim sXMLArquidatos As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosColegiado(iIdColegiado)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Colegiado")
            If dtsDatos.Tables("Colegiado").Rows.Count > 0 Then
                sXMLArquidatos.Append("<Arquitecto>")
                dtrColegiado = dtsDatos.Tables("Colegiado").Rows.Item(0)
                sXMLArquidatos.Append(DatosEntidad(CInt(dtrColegiado.Item(ID_ENTIDAD))))
                sXMLArquidatos.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrColegiado, _
                                            True, "DatosArquitecto info_tabla=""" & DameInfoTabla(TABLA_ARQUITECTOS, _
                                                    dtsDatos.Tables("Colegiado")) & """"))
                sXMLArquidatos.Append("</Arquitecto>")
            End If

            Return sXMLArquidatos.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Writes the functions one colegiado holds on one document as Funcion elements, inside a
    ''' Funciones wrapper that is always present.
    ''' </summary>
    Private Function FuncionesDeColegiado(ByVal iIdExpediente As Integer, _
                                            ByVal iIdDocumento As Integer, _
                                            ByVal iIdColegiado As Integer) _
                                                As String
        Try
            Dim iIndice As Integer
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim sXMLFunciones As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectFuncionesColegiado(iIdExpediente, iIdDocumento, iIdColegiado)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Funciones")

            sXMLFunciones.Append("<Funciones>")
            For iIndice = 0 To dtsDatos.Tables("Funciones").Rows.Count - 1
                sXMLFunciones.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("Funciones").Rows.Item(iIndice), _
                                            True, "Funcion info_tabla=""" & DameInfoTabla(TABLA_ARQUITECTOS_DOCUMENTO_FUNCIONES, _
                                                    dtsDatos.Tables("Funciones")) & """"))
            Next
            sXMLFunciones.Append("</Funciones>")

            Return sXMLFunciones.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Follows the same lockstep pattern as ColegiadosDocumento for the document's encargantes. In
    ''' the main output each Encargante holds the link row and any representative. The additional
    ''' data gets each encargante's full record.
    ''' </summary>
    Private Function EncargantesDocumento(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal sXMLDatosAdicionales As Text.StringBuilder) _
                                            As String
        Try
            Dim iIndice As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrEncargante As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim iIdEncargante As Integer
            Dim sXMLEncargante As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectEncargantesDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Encargantes")
            sXMLEncargante.Append("<Encargantes>")
            ' Opened in the shared buffer and closed after the loop, so the Encargantes block is
            ' written to the additional data even when the document has none.
            sXMLDatosAdicionales.Append("<Encargantes>")
            For iIndice = 0 To dtsDatos.Tables("Encargantes").Rows.Count - 1
                sXMLEncargante.Append("<Encargante>")
                dtrEncargante = dtsDatos.Tables("Encargantes").Rows.Item(iIndice)
                iIdEncargante = CInt(dtrEncargante.Item(ID_ENCARGANTE))
                sXMLEncargante.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrEncargante, _
                        True, "DatosEncargante info_tabla=""" & DameInfoTabla("documentos_encargantes", _
                        dtsDatos.Tables("Encargantes")) & """"))
                ' The representative query takes expediente, document and encargante together, so
                ' the result belongs to this document's link only.
                sXMLEncargante.Append(DatosRepresentanteEncargante(iIdExpediente, iIdDocumento, iIdEncargante))
                sXMLDatosAdicionales.Append(DatosEncargante(iIdEncargante))
                sXMLEncargante.Append("</Encargante>")
            Next
            sXMLEncargante.Append("</Encargantes>")
            sXMLDatosAdicionales.Append("</Encargantes>")

            Return sXMLEncargante.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Builds an Encargante element with the entity record followed by the encargante row. The
    ''' encargante id is passed straight to DatosEntidad as the entity id, whereas DatosDeColegiado
    ''' reads a separate id_entidad column.
    ''' </summary>
    Private Function DatosEncargante(ByVal iIdEncargante As Integer) _
                        As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim sXMLEncargante As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosEncargante(iIdEncargante)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Encargante")
            If dtsDatos.Tables("Encargante").Rows.Count > 0 Then
                sXMLEncargante.Append("<Encargante>")
                sXMLEncargante.Append(DatosEntidad(iIdEncargante))
                sXMLEncargante.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtsDatos.Tables("Encargante").Rows.Item(0), _
                                            True, "DatosEncargante info_tabla=""" & DameInfoTabla(TABLA_ENCARGANTES, _
                                                    dtsDatos.Tables("Encargante")) & """"))
                sXMLEncargante.Append("</Encargante>")
            End If

            Return sXMLEncargante.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Exports at most one Representante element, from the first row: the representative's entity
    ''' record, reached through id_representante, followed by the representation row. Nothing is
    ''' written when the encargante has no representative on this document.
    ''' </summary>
    Private Function DatosRepresentanteEncargante(ByVal iIdExpediente As Integer, _
                                                    ByVal iIdDocumento As Integer, _
                                                    ByVal iIdEncargante As Integer) _
                                                        As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtrRepresentante As System.Data.DataRow
            Dim sXMLRepresentante As New System.Text.StringBuilder
            Dim iIdRepresentante As Integer

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosRepresentante(iIdExpediente, _
                                                                                iIdDocumento, _
                                                                                iIdEncargante)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Representante")
            If dtsDatos.Tables("Representante").Rows.Count > 0 Then
                sXMLRepresentante.Append("<Representante>")
                dtrRepresentante = dtsDatos.Tables("Representante").Rows.Item(0)
                iIdRepresentante = CInt(dtrRepresentante.Item(ID_REPRESENTANTE))
                sXMLRepresentante.Append(DatosEntidad(iIdRepresentante))
                sXMLRepresentante.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrRepresentante, _
                                                    True, "DatosRepresentante info_tabla=""" & DameInfoTabla("encargantes_representantes", _
                                                        dtsDatos.Tables("Representante")) & """"))
                sXMLRepresentante.Append("</Representante>")
            End If

            Return sXMLRepresentante.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Exports the base entity row, then the subtype record chosen by Id_Tipo_Entidad: organisation
    ''' data for EntidadesJuridicas and person data for Personas. Any other type value gets only the
    ''' base row, and a DBNull type fails CInt and aborts the export.
    ''' </summary>
    Private Function DatosEntidad(ByVal iIdEntidad As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtrEntidad As System.Data.DataRow
            Dim sXMLcolegiado As New System.Text.StringBuilder
            Dim iTipoEntidad As TiposEntidades

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosEntidad(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Entidad")
            ' With no entity row the result is an empty string, and no subtype query is made.
            If dtsDatos.Tables("Entidad").Rows.Count > 0 Then
                dtrEntidad = dtsDatos.Tables("Entidad").Rows.Item(0)
                sXMLcolegiado.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrEntidad, _
                                                    True, "DatosEntidad info_tabla=""" & DameInfoTabla(TABLA_ENTIDADES, _
                                                            dtsDatos.Tables("Entidad")) & """"))
                ' The integer is cast to TiposEntidades without checking that it is a defined
                ' member, so an unknown value matches no Case.
                iTipoEntidad = CType(CInt(dtrEntidad("Id_Tipo_Entidad")), TiposEntidades)
                Select Case iTipoEntidad
                    Case TiposEntidades.EntidadesJuridicas
                        sXMLcolegiado.Append(DatosOrganismo(iIdEntidad))
                    Case TiposEntidades.Personas
                        sXMLcolegiado.Append(DatosPersona(iIdEntidad))
                End Select
            End If

            Return sXMLcolegiado.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Returns the entity's first person row as DatosPersona, or an empty string when the entity
    ''' has no person record.
    ''' </summary>
    Private Function DatosPersona(ByVal iIdEntidad As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtrPersona As System.Data.DataRow
            Dim sXMLPersona As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosPersona(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Persona")
            If dtsDatos.Tables("Persona").Rows.Count > 0 Then
                dtrPersona = dtsDatos.Tables("Persona").Rows.Item(0)
                sXMLPersona.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrPersona, _
                                                    True, "DatosPersona info_tabla=""" & DameInfoTabla("datos_entidades_personas", _
                                                            dtsDatos.Tables("Persona")) & """"))
            End If

            Return sXMLPersona.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Exports the organisation row, then adds bank, bank office, college or college delegation
    ''' data according to Id_Tipo_Organismo.
    ''' </summary>
    Private Function DatosOrganismo(ByVal iIdEntidad As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtrOrganismo As System.Data.DataRow
            Dim sXMLOrganismo As New System.Text.StringBuilder
            Dim iTipoOrganismo As TiposOrganismos

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosOrganismo(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Organismo")
            If dtsDatos.Tables("Organismo").Rows.Count > 0 Then
                dtrOrganismo = dtsDatos.Tables("Organismo").Rows.Item(0)
                sXMLOrganismo.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrOrganismo, _
                                            True, "DatosOrganismo info_tabla=""" & DameInfoTabla("datos_entidades_Organismos", _
                                                        dtsDatos.Tables("Organismo")) & """"))
                ' The cast to TiposOrganismos does no range check. A value that matches no Case
                ' leaves only the organisation row.
                iTipoOrganismo = CType(CInt(dtrOrganismo.Item("Id_Tipo_Organismo")), TiposOrganismos)
                Select Case iTipoOrganismo
                    Case TiposOrganismos.Banco
                        sXMLOrganismo.Append(DatosBanco(iIdEntidad))
                    Case TiposOrganismos.OficinaBanco
                        sXMLOrganismo.Append(DatosOficinaBanco(iIdEntidad))
                    Case TiposOrganismos.Colegio
                        sXMLOrganismo.Append(DatosColegio(iIdEntidad))
                    Case TiposOrganismos.DelegacionColegio
                        sXMLOrganismo.Append(DatosDelegacionColegio(iIdEntidad))
                End Select


            End If

            Return sXMLOrganismo.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Returns the entity's first bank row, or an empty string. DatosOficinaBanco also calls it for
    ''' an office's parent bank.
    ''' </summary>
    Private Function DatosBanco(ByVal iIdEntidad As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtrBanco As System.Data.DataRow
            Dim sXMLBanco As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosBanco(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Banco")
            If dtsDatos.Tables("Banco").Rows.Count > 0 Then
                dtrBanco = dtsDatos.Tables("Banco").Rows.Item(0)
                sXMLBanco.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrBanco, _
                                                    True, "DatosBanco info_tabla=""" & DameInfoTabla("datos_entidades_Bancos", _
                                                            dtsDatos.Tables("Banco")) & """"))
            End If

            Return sXMLBanco.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' An office is written as its parent bank's DatosBanco followed by the office row, with the
    ''' parent id taken from Id_Entidad_Banco. A null parent id fails CInt and aborts the export.
    ''' </summary>
    Private Function DatosOficinaBanco(ByVal iIdEntidad As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtrBanco As System.Data.DataRow
            Dim sXMLBanco As New System.Text.StringBuilder
            Dim iIdEntidadPadre As Integer

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosOficinaBanco(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Oficina")
            If dtsDatos.Tables("Oficina").Rows.Count > 0 Then
                dtrBanco = dtsDatos.Tables("Oficina").Rows.Item(0)
                iIdEntidadPadre = CInt(dtrBanco("Id_Entidad_Banco"))
                sXMLBanco.Append(DatosBanco(iIdEntidadPadre))
                sXMLBanco.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrBanco, _
                                                    True, "DatosOficina info_tabla=""" & DameInfoTabla("datos_entidades_bancos_Oficinas", _
                                                            dtsDatos.Tables("Oficina")) & """"))
            End If
            Return sXMLBanco.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the entity's first college row, or an empty string. DatosDelegacionColegio reuses it
    ''' for a delegation's parent college.
    ''' </summary>
    Private Function DatosColegio(ByVal iIdEntidad As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtrColegio As System.Data.DataRow
            Dim sXMLColegio As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosColegio(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Colegio")
            If dtsDatos.Tables("Colegio").Rows.Count > 0 Then
                dtrColegio = dtsDatos.Tables("Colegio").Rows.Item(0)
                sXMLColegio.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrColegio, _
                                                    True, "DatosColegio info_tabla=""" & DameInfoTabla("datos_entidades_Colegios", _
                                                            dtsDatos.Tables("Colegio")) & """"))
            End If

            Return sXMLColegio.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' A delegation is written as its parent college's DatosColegio, found through
    ''' Id_Entidad_Colegio, followed by the delegation row. As with a bank office, the parent comes
    ''' first.
    ''' </summary>
    Private Function DatosDelegacionColegio(ByVal iIdEntidad As Integer) As String
        Try
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtrColegio As System.Data.DataRow
            Dim sXMLDelegacion As New System.Text.StringBuilder
            Dim iIdEntidadPadre As Integer

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDatosDelegacionColegio(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Delegacion")
            If dtsDatos.Tables("Delegacion").Rows.Count > 0 Then
                dtrColegio = dtsDatos.Tables("Delegacion").Rows.Item(0)
                iIdEntidadPadre = CInt(dtrColegio("Id_Entidad_Colegio"))
                sXMLDelegacion.Append(DatosColegio(iIdEntidadPadre))
                sXMLDelegacion.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrColegio, _
                                                    True, "DatosDelegacion info_tabla=""" & DameInfoTabla("datos_entidades_Colegios_delegaciones", _
                                                              dtsDatos.Tables("Delegacion")) & """"))
            End If
            Return sXMLDelegacion.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Lists the documents related to the given document as Documento elements inside a
    ''' DocumentosRelacionados wrapper that is always present. Full document exports use the same
    ''' element name, Documento; only the table in info_tabla, documentos_relacionados, sets these
    ''' apart.
    ''' </summary>
    Private Function DocumentosRelacionados(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal sXMLDatosAdicionales As Text.StringBuilder) _
                                            As String
        Try
            Dim iIndice As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrDocRel As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLRel As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectDocumentosRelacionados(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "DocRel")
            sXMLRel.Append("<DocumentosRelacionados>")
            For iIndice = 0 To dtsDatos.Tables("DocRel").Rows.Count - 1
                dtrDocRel = dtsDatos.Tables("DocRel").Rows.Item(iIndice)
                sXMLRel.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrDocRel, _
                            True, "Documento info_tabla=""" & DameInfoTabla(TABLA_DOCUMENTOS_RELACIONADOS, dtsDatos.Tables("DocRel")) & """"))
            Next
            sXMLRel.Append("</DocumentosRelacionados>")
            Return sXMLRel.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Collects the document's own signatures. Each row whose id_elemento_firmado is not null is
    ''' expanded by DatosElementoFirmado, and null rows are skipped. The FirmasDocumento wrapper is
    ''' always written, empty when nothing is signed.
    ''' </summary>
    Private Function FirmaDocumento(ByVal iIdExpediente As Integer, _
                                    ByVal iIdDocumento As Integer, _
                                    ByVal sXMLDatosAdicionales As Text.StringBuilder) _
                                        As String
        Try
            Dim iIndice As Integer
            Dim dtsDatos As System.Data.DataSet
            Dim dtrFirmaDoc As System.Data.DataRow
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim sXMLFirmas As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectIdElementoFirmadoDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Firmas_Documento")
            sXMLFirmas.Append("<FirmasDocumento>")
            For iIndice = 0 To dtsDatos.Tables("Firmas_Documento").Rows.Count - 1
                dtrFirmaDoc = dtsDatos.Tables("Firmas_Documento").Rows.Item(iIndice)
                If dtrFirmaDoc(ID_ELEMENTO_FIRMADO) IsNot DBNull.Value Then
                    sXMLFirmas.Append(DatosElementoFirmado(CInt(dtrFirmaDoc(ID_ELEMENTO_FIRMADO))))
                End If
            Next
            sXMLFirmas.Append("</FirmasDocumento>")
            Return sXMLFirmas.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    'Devuelve la estructura documental de un documento y sus archivos
    Private Function EstructuraDoc(ByVal iIdExpediente As Integer, _
                                   ByVal iIdDocumento As Integer, _
                                   ByVal sXMLDatosAdicionales As Text.StringBuilder) _
        As String
        ' Exports both parts of the document structure as Estructura elements, each carrying the
        ' structure row followed by its Archivos. Positive-part rows are written first, then
        ' negative-part rows. The two results use separate data sets because both fill a table
        ' named EstructuraDocumental.
        Try
            Dim iIndice As Integer
            Dim iIdEstructura As Integer
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtsDatos2 As System.Data.DataSet
            Dim dtrEstructura As System.Data.DataRow
            Dim sXMLEstructura As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dtsDatos2 = New System.Data.DataSet

            ' The positive and negative parts come from two distinct queries. The negative part is
            ' always written after the positive one, whatever ids the rows carry.
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectEstructuraDocumentalPartePositiva(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "EstructuraDocumental")
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectEstructuraDocumentalParteNegativa(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos2, "EstructuraDocumental")

            sXMLEstructura.Append("<EstructuraDocumental>")
            'Se exporta primero la zona positiva
            For iIndice = 0 To dtsDatos.Tables("EstructuraDocumental").Rows.Count - 1
                sXMLEstructura.Append("<Estructura>")
                dtrEstructura = dtsDatos.Tables("EstructuraDocumental").Rows.Item(iIndice)
                iIdEstructura = CInt(dtrEstructura.Item(ID_ESTRUCTURA_DOCUMENTAL))
                sXMLEstructura.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrEstructura, _
                                    True, "DatosEstructura info_tabla=""" & DameInfoTabla(TABLA_ESTRUCTURA_DOCUMENTAL, _
                                    dtsDatos.Tables("EstructuraDocumental")) & """"))
                'Archivos
                sXMLEstructura.Append(ArchivosEstructura(iIdEstructura))
                sXMLEstructura.Append("</Estructura>")
            Next

            'Zona negativa
            For iIndice = 0 To dtsDatos2.Tables("EstructuraDocumental").Rows.Count - 1
                sXMLEstructura.Append("<Estructura>")
                dtrEstructura = dtsDatos2.Tables("EstructuraDocumental").Rows.Item(iIndice)
                iIdEstructura = CInt(dtrEstructura.Item(ID_ESTRUCTURA_DOCUMENTAL))
                sXMLEstructura.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrEstructura, _
                                    True, "DatosEstructura info_tabla=""" & DameInfoTabla(TABLA_ESTRUCTURA_DOCUMENTAL, _
                                    dtsDatos2.Tables("EstructuraDocumental")) & """"))
                'Archivos
                sXMLEstructura.Append(ArchivosEstructura(iIdEstructura))
                sXMLEstructura.Append("</Estructura>")
            Next

            sXMLEstructura.Append("</EstructuraDocumental>")
            Return sXMLEstructura.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' For each file linked to a structure node, writes an Archivo element whose content is the
    ''' file's own data and signatures from DatosArchivo, followed by the structure-file link row. A
    ''' DBNull id_archivo fails CInt, and a structure with no files gives an empty Archivos element.
    ''' </summary>
    Private Function ArchivosEstructura(ByVal iIdEstructura As Integer) _
        As String
        Try
            Dim iIndice As Integer
            Dim iIdArchivo As Integer
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtrArchivo As System.Data.DataRow
            Dim sXMLArchivos As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectArchivosEstructura(iIdEstructura)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Archivos")
            sXMLArchivos.Append("<Archivos>")
            For iIndice = 0 To dtsDatos.Tables("Archivos").Rows.Count - 1
                dtrArchivo = dtsDatos.Tables("Archivos").Rows.Item(iIndice)
                iIdArchivo = CInt(dtrArchivo.Item(ID_ARCHIVO))
                sXMLArchivos.Append("<Archivo>")
                sXMLArchivos.Append(DatosArchivo(iIdArchivo))
                sXMLArchivos.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrArchivo, _
                        True, "EstructuraArchivo info_tabla=""" & DameInfoTabla(TABLA_ESTRUCTURA_DOCUMENTAL_ARCHIVOS, _
                                          dtsDatos.Tables("Archivos")) & """"))
                sXMLArchivos.Append("</Archivo>")
            Next
            sXMLArchivos.Append("</Archivos>")

            Return sXMLArchivos.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Public, so a single file's data can also be exported directly. For each row the query
    ''' returns, a FirmasArchivo block is written first when id_elemento_firmado is set, followed by
    ''' the Archivo row. There is no outer wrapper, and an unknown id yields an empty string.
    ''' </summary>
    Public Function DatosArchivo(ByVal iIdArchivo As Integer) As String
        Try
            Dim iIndiceArchivos As Integer
            Dim iIdElementoFirmado As Integer
            Dim dbCmdSelect As System.Data.IDbCommand
            Dim dtsDatos As System.Data.DataSet
            Dim dtrArchivo As System.Data.DataRow
            Dim sXMLArchivos As New System.Text.StringBuilder

            dtsDatos = New System.Data.DataSet
            dbCmdSelect = ConsultasIntercambioDatos.dbCmdSelectArchivos(iIdArchivo)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dtsDatos, "Archivo")
            For iIndiceArchivos = 0 To dtsDatos.Tables("Archivo").Rows.Count - 1
                dtrArchivo = dtsDatos.Tables("Archivo").Rows.Item(iIndiceArchivos)
                If dtrArchivo(ID_ELEMENTO_FIRMADO) IsNot DBNull.Value Then
                    iIdElementoFirmado = CInt(dtrArchivo(ID_ELEMENTO_FIRMADO))
                    sXMLArchivos.Append("<FirmasArchivo>")
                    sXMLArchivos.Append(DatosElementoFirmado(iIdElementoFirmado))
                    sXMLArchivos.Append("</FirmasArchivo>")
                End If
                sXMLArchivos.Append(Generic.ServiceComponents.XmlUtils.GetXMLFromDataRow(dtrArchivo, _
                        True, "Archivo info_tabla=""" & DameInfoTabla(TABLA_ARCHIVOS, _
                                                dtsDatos.Tables("Archivo")) & """"))
            Next

            Return sXMLArchivos.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region

#Region "Tipo De Documento"

    ''' Devuelve si un documento es de alguno de los tipos ESS (Estudio de Seguridad y Salud)
    Private Function bEsDocumentoESS(ByVal iIdExpediente As Object, ByVal iIdDocumento As Object) As Boolean
        ' Reads the document's type id as a scalar and reports True when it equals one of the
        ' three ESS constants (16, 17 or 14); for example, type 17 gives True and type 15 gives
        ' False. If the scalar is Nothing, CInt yields 0 and the document counts as not ESS; a
        ' DBNull instead fails the conversion and is logged.
        Try
            Dim dbCmd As System.Data.IDbCommand
            Dim iIdTipoDocumento As Integer
            Dim bEsESS As Boolean

            dbCmd = ConsultasIntercambioDatos.dbCmdSelectIdTipoDocumento(CInt(iIdExpediente), _
                                                                         CInt(iIdDocumento))
            iIdTipoDocumento = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))

            If iIdTipoDocumento = CONST_TIPO_DOC_ESS _
                Or iIdTipoDocumento = CONST_TIPO_DOC_ESS_OTROS _
                    Or iIdTipoDocumento = CONST_TIPO_DOC_ESS_BASICO Then
                bEsESS = True
            End If
            Return bEsESS
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#Region "## GENERACION DE CONSULTAS ##"


    ''' Genera una consulta de selección a partir del nodo xml pasado
    ''' El nodo xml pasado será un elemento del xml de exportación
    Public Function GeneraConsultaSeleccion(ByVal xmlNodeDatos As System.Xml.XmlNode) As String
        ' Builds a SELECT for the row an exported element describes. info_tabla is split at the
        ' colon into the table and the key list, the key list is split at semicolons, and each key
        ' becomes name=literal joined with AND. For example, info_tabla t:k1;k2 with k1="7" and
        ' k2="abc" gives SELECT * FROM t WHERE k1=7 AND k2='abc', with each literal formatted by
        ' DBCentral's QueryLiteral.
        Try
            Dim sQuery As New System.Text.StringBuilder
            Dim iIndice As Integer
            Dim oValor As Object
            Dim aInfoTabla() As String
            Dim aAtributosPK() As String
            Dim sTabla As String
            Dim xmlatribInfoTabla As XmlAttribute
            Dim sInfoTabla_Completo As String

            ' A missing info_tabla attribute leaves this Nothing, and reading Value then throws,
            ' which ends as a logged LogSavedException. A key name with no matching attribute
            ' fails the same way. Attribute lookup by name is case-sensitive, so key column names
            ' and attribute names must match exactly.
            xmlatribInfoTabla = CType(xmlNodeDatos.Attributes.GetNamedItem("info_tabla"), System.Xml.XmlAttribute)
            sInfoTabla_Completo = xmlatribInfoTabla.Value
            aInfoTabla = sInfoTabla_Completo.Split(":"c)
            sTabla = aInfoTabla(0)
            ' aInfoTabla(1) must exist: a value with no colon makes this index fail, and the call
            ' ends with LogSavedException.
            aAtributosPK = aInfoTabla(1).Split(";"c)
            sQuery.Append("SELECT * FROM ")
            sQuery.Append(sTabla)
            sQuery.Append(" WHERE ")
            For iIndice = 0 To aAtributosPK.Length - 1
                sQuery.Append(xmlNodeDatos.Attributes(aAtributosPK(iIndice)).Name)
                sQuery.Append("=")
                oValor = xmlNodeDatos.Attributes(aAtributosPK(iIndice)).Value
                ' The type is guessed from the text: anything IsNumeric accepts is sent as a
                ' number, then anything IsDate accepts as a date, and the rest as a string. Both
                ' tests follow the current culture, and a numeric-looking value from a text column
                ' is still formatted as a number.
                If IsNumeric(oValor) Then
                    sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oValor))
                Else
                    If IsDate(oValor) Then
                        sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CType(oValor, Date)))
                    Else
                        sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(oValor)))
                    End If
                End If
                ' AND goes only between conditions, so a single key gives one condition with no
                ' trailing AND.
                If iIndice < aAtributosPK.Length - 1 Then
                    sQuery.Append(" AND ")
                End If
            Next

            Return sQuery.ToString

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' Genera una consulta de actualización a partir de los datos xml pasados
    ''' Los datos xml pasados estarán formados por un elemento del xml de exportación
    Public Function GeneraConsultaActualizacion(ByVal sXmlDatos As String) As String
        ' Builds an UPDATE from one exported element. Every attribute other than info_tabla and
        ' the keys becomes a SET item, and the keys form the WHERE clause. For example, t:k with
        ' k="5" and n set to the null marker gives UPDATE t SET n=null WHERE k = 5, with the key
        ' literal coming from QueryLiteral.
        Dim bActualizarRegistro As Object = False
        Try
            Dim iIndice As Integer
            Dim oValor As Object
            Dim sNombreAtributo As String
            Dim aInfoTabla() As String
            Dim aAtributosPK() As String
            Dim sQuery As System.Text.StringBuilder
            Dim sUpdate As System.Text.StringBuilder
            Dim ensambladorSR As System.Xml.XmlNode
            Dim xmlatribInfoTabla As XmlAttribute
            Dim sInfoTabla_Completo As String
            Dim sTabla As String

            ' DameNodoRaiz returns the parsed document's first child node, so the string must
            ' start with the element itself. A leading XML declaration or comment would be
            ' returned instead.
            ensambladorSR = DameNodoRaiz(sXmlDatos)

            sQuery = New System.Text.StringBuilder
            sUpdate = New System.Text.StringBuilder
            xmlatribInfoTabla = CType(ensambladorSR.Attributes.GetNamedItem("info_tabla"), System.Xml.XmlAttribute)
            sInfoTabla_Completo = xmlatribInfoTabla.Value
            aInfoTabla = sInfoTabla_Completo.Split(":"c)
            sTabla = aInfoTabla(0)
            aAtributosPK = aInfoTabla(1).Split(";"c)
            sQuery.Append("UPDATE ")
            sQuery.Append(sTabla)

            sQuery.Append(" SET ")
            ' Buscamos si hay atributos a actualizar
            For iIndice = 0 To ensambladorSR.Attributes.Count - 1
                ' info_tabla is skipped by reference identity with the attribute fetched above,
                ' and key attributes are skipped by name through Array.IndexOf, which compares
                ' case-sensitively.
                If ensambladorSR.Attributes(iIndice) IsNot xmlatribInfoTabla Then
                    sNombreAtributo = ensambladorSR.Attributes(iIndice).Name
                    If Array.IndexOf(aAtributosPK, sNombreAtributo) < 0 Then
                        bActualizarRegistro = True
                        If sUpdate.Length > 0 Then
                            sUpdate.Append(", ")
                        End If
                        sUpdate.Append(ensambladorSR.Attributes(iIndice).Name)
                        sUpdate.Append("=")
                        ' The marker is compared exactly, so null in any other case or with extra
                        ' spaces is written as an ordinary string value. In the XML source the
                        ' marker appears escaped as &lt;NULL&gt; and reads back as <NULL>.
                        If ensambladorSR.Attributes(iIndice).Value = "<NULL>" Then
                            sUpdate.Append("null")
                        Else
                            oValor = ensambladorSR.Attributes(iIndice).Value
                            If IsNumeric(oValor) Then
                                sUpdate.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oValor))
                            Else
                                If IsDate(oValor) Then
                                    sUpdate.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CType(oValor, Date)))
                                Else
                                    sUpdate.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(oValor)))
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' When only info_tabla and keys are present there is nothing to set, and an empty
            ' string is returned instead of an incomplete statement. ImportarExpediente skips
            ' empty entries, so such an element makes no change on import.
            If CBool(bActualizarRegistro) Then
                sUpdate.Append(" ")
                sQuery.Append(sUpdate.ToString)
                sQuery.Append(" WHERE ")
                For iIndice = 0 To aAtributosPK.Length - 1
                    sQuery.Append(ensambladorSR.Attributes(aAtributosPK(iIndice)).Name)
                    sQuery.Append(" = ")
                    oValor = ensambladorSR.Attributes(aAtributosPK(iIndice)).Value
                    If IsNumeric(oValor) Then
                        sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oValor))

                    Else
                        If IsDate(oValor) Then
                            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CType(oValor, Date)))
                        Else
                            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(oValor)))
                        End If
                    End If
                    If iIndice < aAtributosPK.Length - 1 Then
                        sQuery.Append(" AND ")
                    End If
                Next
            Else
                sQuery = New System.Text.StringBuilder
            End If
            Return sQuery.ToString
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' Genera una consulta de inserción a partir de los datos xml pasados 
    ''' Los datos xml pasados estarán formados por un elemento del xml de exportación
    Public Function GeneraConsultaInsercion(ByVal sXmlDatos As String) As String
        ' Builds an INSERT from one exported element. Unlike the update, the keys are included:
        ' every attribute except info_tabla becomes a column, and keys keep whatever values the
        ' element carries. For example, t:k with k="5", n set to the null marker and s="abc" gives
        ' INSERT INTO t (k, n, s) VALUES (5, null, 'abc' ).
        Try
            Dim iIndice As Integer
            Dim oValor As Object
            Dim sNombreAtributo As String
            Dim ensambladorSR As System.Xml.XmlNode
            Dim sQuery As System.Text.StringBuilder
            Dim sCamposInsert As System.Text.StringBuilder
            Dim aInfoTabla() As String
            Dim aAtributosPK() As String
            Dim xmlatribInfoTabla As XmlAttribute
            Dim sInfoTabla_Completo As String
            Dim sTabla As String

            ensambladorSR = DameNodoRaiz(sXmlDatos)
            sQuery = New System.Text.StringBuilder
            sCamposInsert = New System.Text.StringBuilder

            xmlatribInfoTabla = CType(ensambladorSR.Attributes.GetNamedItem("info_tabla"), System.Xml.XmlAttribute)
            sInfoTabla_Completo = xmlatribInfoTabla.Value
            aInfoTabla = sInfoTabla_Completo.Split(":"c)
            sTabla = aInfoTabla(0)
            aAtributosPK = aInfoTabla(1).Split(";"c)
            sQuery.Append("INSERT INTO ")
            sQuery.Append(sTabla)

            sQuery.Append(" (")


            ' Primero buscamos si hay atributos a insertar
            For iIndice = 0 To ensambladorSR.Attributes.Count - 1
                ' Column names and values come from two loops over the same attributes, in the
                ' same order and with the same filter, which keeps the nth value aligned with the
                ' nth column. The two loops must therefore be changed together.
                If ensambladorSR.Attributes(iIndice) IsNot xmlatribInfoTabla Then
                    sNombreAtributo = ensambladorSR.Attributes(iIndice).Name
                    If sCamposInsert.Length > 0 Then
                        sCamposInsert.Append(", ")
                    End If
                    sCamposInsert.Append(ensambladorSR.Attributes(iIndice).Name)
                End If
            Next

            sQuery.Append(sCamposInsert.ToString)
            sQuery.Append(") VALUES (")
            ' Resetting Length lets the same builder hold the value list after its column list has
            ' been copied into the query.
            sCamposInsert.Length = 0
            For iIndice = 0 To ensambladorSR.Attributes.Count - 1
                If ensambladorSR.Attributes(iIndice) IsNot xmlatribInfoTabla Then
                    sNombreAtributo = ensambladorSR.Attributes(iIndice).Name
                    If sCamposInsert.Length > 0 Then
                        sCamposInsert.Append(", ")
                    End If
                    ' The null marker gives SQL null. The column list still names that column, so
                    ' the row gets an explicit null rather than the column's default.
                    If ensambladorSR.Attributes(iIndice).Value = "<NULL>" Then
                        sCamposInsert.Append("null")
                    Else
                        oValor = ensambladorSR.Attributes(iIndice).Value
                        If IsNumeric(oValor) Then
                            sCamposInsert.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oValor))
                        Else
                            If IsDate(oValor) Then
                                sCamposInsert.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CType(oValor, Date)))
                            Else
                                sCamposInsert.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(oValor)))
                            End If
                        End If
                    End If
                End If
            Next


            sCamposInsert.Append(" ")
            ' The value list ends with a space before the closing parenthesis, which SQL accepts.
            sQuery.Append(sCamposInsert)
            sQuery.Append(")")

            Return sQuery.ToString

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
#End Region


    ''' Devuelve los datos que contiene un elemento de la base de datos 
    ''' Los datos de entrada serán un elemento del xml de exportación
    Public Function DameDatosDeNodoEnBBDD(ByVal sXmlNode As String) As System.Data.DataSet
        ' Parses the element, builds its key SELECT with GeneraConsultaSeleccion, and returns the
        ' matching rows in a table named Resultado. An empty Resultado table means no row with
        ' those key values exists. The caller owns the returned data set.
        Try
            Dim dbCmd As System.Data.IDbCommand
            Dim dts As New System.Data.DataSet
            Dim xmlNodeDatos As System.Xml.XmlNode

            xmlNodeDatos = DameNodoRaiz(sXmlNode)
            dbCmd = Database.Item("DBCentral").NewCommand(GeneraConsultaSeleccion(xmlNodeDatos))
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dts, "Resultado")
            Return dts
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region

#End Region

#Region "Importación De Expedientes"

    ''' Importa un expediente ejecutando en una transacción la lista de consultas pasada
    ''' Devuelve un booleano dependiendo del éxito o no de la importación
    Public Function ImportarExpediente(ByVal iIdExpediente As Integer, _
                                        ByVal sCodigoEstudio As String, _
                                        ByVal oArrayConsultas As System.Collections.ArrayList) _
                                            As Boolean
        ' Runs the given SQL statements as one unit: all run in list order on a single DBCentral
        ' transaction and are committed together, or the transaction is rolled back and the error
        ' rethrown. The method therefore either returns True or throws, and never returns False.
        ' Later statements see the effects of earlier ones, so the caller must order the list
        ' accordingly.
        Dim connectionEstudio As System.Data.IDbConnection
        Dim traEstudio As System.Data.IDbTransaction
        Dim bResultado As Boolean

        Try
            bResultado = False
            ' OpenTransaction supplies both the transaction and its connection. The connection is
            ' kept so the Finally block can close it.
            traEstudio = Database.Item("DBCentral").OpenTransaction
            connectionEstudio = traEstudio.Connection
            Dim iCou As Integer

            ' Every statement, including empty ones, is written to the console before any of them
            ' runs.
            For iCou = 0 To oArrayConsultas.Count - 1
                System.Console.WriteLine(oArrayConsultas.Item(iCou))
            Next

            For iCou = 0 To oArrayConsultas.Count - 1
                ' Empty entries are skipped; GeneraConsultaActualizacion returns an empty string
                ' when there is nothing to update.
                If oArrayConsultas.Item(iCou) <> "" Then
                    Dim dbCmd As System.Data.IDbCommand
                    dbCmd = Database.Item("DBCentral").NewCommand(CStr(oArrayConsultas.Item(iCou)))
                    ' Binding each command to the transaction keeps it inside the unit that Commit
                    ' or Rollback ends.
                    dbCmd.Transaction = traEstudio
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If

            Next
            ' Commit is reached only if every non-empty statement ran without throwing.
            traEstudio.Commit()
            bResultado = True
            Return bResultado
        Catch ex As Generic.Log.LogSavedException
            ' The rollback comes before the rethrow, so no partial import is left. An exception
            ' that has already been logged is passed on without being logged again.
            If traEstudio IsNot Nothing Then
                traEstudio.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If traEstudio IsNot Nothing Then
                traEstudio.Rollback()
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The transaction and its connection are closed on every path, after the Commit or
            ' Rollback above has run.
            Database.Item("DBCentral").CloseTransaction(traEstudio)
            Database.Item("DBCentral").CloseConnection(connectionEstudio)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Parses the XML text into a new XmlDocument and returns its first child node. Malformed text
    ''' raises an XmlException, which is logged and turned into LogSavedException. The returned node
    ''' stays attached to that document.
    ''' </summary>
    Private Function DameNodoRaiz(ByVal sXmlDatos As String) _
        As System.Xml.XmlNode
        Dim doc As System.Xml.XmlDocument
        Dim nodoValidacionTemp As System.Xml.XmlNode

        Try
            doc = New System.Xml.XmlDocument
            doc.LoadXml(sXmlDatos)

            nodoValidacionTemp = doc.ChildNodes(0)

            Return nodoValidacionTemp

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Obtiene el siguiente Id disponible de la secuencia que
    ''' corresponde al campo indicado. Para los campos de superficie
    ''' el parámetro opcional iNumCampo elige la secuencia.
    ''' </summary>
    ''' <param name="sNombreCampo">Campo que alberga la clave primaria
    ''' para la que se necesita un Id.</param>
    ''' <param name="iNumCampo">Con valor 1 se usa la secuencia de
    ''' superficies de documento; con otro valor, la de superficies
    ''' de expediente.</param>
    ''' <returns>El siguiente Id disponible en la secuencia, o 0 si
    ''' el campo no tiene secuencia asociada.</returns>
    Public Function DameNuevoId(ByVal sNombreCampo As String, _
                                Optional ByVal iNumCampo As Integer = 1) _
                                    As Integer
        ' The field name is lowercased before matching, so ID_DOMICILIO and id_domicilio both draw
        ' from the Domicilios sequence. The sequence name passed to GetNextSequence is the enum
        ' member's name as text. Expedientes, related expedientes, entities, encargantes,
        ' representatives and address links all share the Entidades_Expedientes sequence, so their
        ' ids come from one counter.
        Dim iNuevoId As Integer
        Dim sNombreTamp As String

        Try
            sNombreTamp = sNombreCampo.ToLower()
            Select Case sNombreTamp
                Case ID_EXPEDIENTE, ID_EXPEDIENTE_RELACIONADO, ID_ENTIDAD, _
                ID_ENCARGANTE, ID_REPRESENTANTE, ID_OBJETO_DOMICILIO
                    iNuevoId = Database.Item("DBCentral").Sequences.GetNextSequence(SecuenciasIDs.Entidades_Expedientes.ToString)
                Case ID_DOMICILIO
                    iNuevoId = Database.Item("DBCentral").Sequences.GetNextSequence(SecuenciasIDs.Domicilios.ToString)
                Case ID_ARCHIVO
                    iNuevoId = Database.Item("DBCentral").Sequences.GetNextSequence(SecuenciasIDs.Archivos.ToString)
                Case ID_ESTRUCTURA_DOCUMENTAL, ID_ESTRUCTURA_PADRE
                    iNuevoId = Database.Item("DBCentral").Sequences.GetNextSequence(SecuenciasIDs.Estructura_Documental.ToString)
                Case ID_INCIDENCIA
                    iNuevoId = Database.Item("DBCentral").Sequences.GetNextSequence(SecuenciasIDs.Libro_Incidencias.ToString)
                Case ID_ORDEN
                    iNuevoId = Database.Item("DBCentral").Sequences.GetNextSequence(SecuenciasIDs.Libro_Ordenes.ToString)
                Case CAMPO_ID_OBJETO_AVISABLE
                    iNuevoId = Database.Item("DBCentral").Sequences.GetNextSequence(SecuenciasIDs.ObjetoAvisable.ToString)
                Case ID_OBJETO_WORKFLOW
                    iNuevoId = Database.Item("DBCentral").Sequences.GetNextSequence(SecuenciasIDs.ObjetoWorkflow.ToString)
                Case ID_ELEMENTO_FIRMADO
                    iNuevoId = Database.Item("DBCentral").Sequences.GetNextSequence(SecuenciasIDs.Elementos_Firmados.ToString)
                Case ID_SUPERFICIE
                    If iNumCampo = 1 Then
                        iNuevoId = Database.Item("DBCentral").Sequences.GetNextSequence(SecuenciasIDs.Documentos_Superficies_Baremar.ToString)
                    Else
                        iNuevoId = Database.Item("DBCentral").Sequences.GetNextSequence(SecuenciasIDs.Expedientes_Superficies.ToString)
                    End If
            End Select
            Return iNuevoId

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#Region "Funciones de Gestión de Integridad de Datos"

    ''' <summary>
    ''' Borra los ficheros indicados cuando ha fallado su subida
    ''' al servidor.
    ''' </summary>
    ''' <param name="sServerFolderPath">Carpeta de subida.</param>
    ''' <param name="sFicherosASubirConRutaDeServidor">ArrayList de
    ''' ficheros a borrar, con su ruta en el servidor.</param>
    ''' <returns>Nada.</returns>
    Public Function BorrarFicherosPorFallo(ByVal sServerFolderPath As String, _
                                           ByVal sFicherosASubirConRutaDeServidor As ArrayList) _
                                                As Object
        ' Paths in the list are deleted exactly as given; sServerFolderPath does not take part in
        ' building them. A Nothing list does nothing, and deletion stops at the first file that
        ' fails, leaving later files in place. File.Delete does not fail when a file is already
        ' missing.
        Dim iIndice As Integer
        Dim sMsgErrorLogCont(1) As String

        Try
            If sFicherosASubirConRutaDeServidor IsNot Nothing Then
                For iIndice = 0 To sFicherosASubirConRutaDeServidor.Count - 1
                    System.IO.File.Delete(CStr(sFicherosASubirConRutaDeServidor(iIndice)))
                Next
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            ' On failure, the folder path and the list object are handed to the logger as extra
            ' context before the usual LogSavedException is thrown.
            sMsgErrorLogCont(0) = sServerFolderPath
            sMsgErrorLogCont(1) = sFicherosASubirConRutaDeServidor.ToString
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, sMsgErrorLogCont)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
#End Region

#Region "Enumeraciones"

    ''' <summary>
    ''' Identificadores de las secuencias de las que DameNuevoId
    ''' obtiene los nuevos Ids.
    ''' </summary>
    Private Enum SecuenciasIDs
        ''' <summary>
        ''' DameNuevoId passes each member's name, via ToString, to GetNextSequence as the sequence
        ''' name. Renaming a member therefore changes which database sequence is used, while the
        ''' members' numeric values are never read.
        ''' </summary>
        Entidades_Expedientes
        ObjetoWorkflow
        ObjetoAvisable
        Estructura_Documental
        Archivos
        Domicilios
        Libro_Incidencias
        Libro_Ordenes
        Elementos_Firmados
        Documentos_Superficies_Baremar
        Expedientes_Superficies
    End Enum
#End Region

End Class
