' Gathers the data behind a document in an expedient for the CFO module: database rows, stored
' files, generated PDFs and an XML summary of the linked professionals. Most public methods turn
' an expedient code into its id through Expediente. They then run a series of commands from
' Consultas against "DBCentral", and each command fills a named table in one shared DataSet that
' callers read by name. Stored files are read from disk by joining a configured base directory
' with the relative path saved in the database. Errors follow one pattern: a LogSavedException is
' rethrown as is, and any other exception is logged and replaced by a new LogSavedException.
' GetXmlInfoAparejador is the exception, because it turns any failure into False.
Imports System.Xml
Imports System.Data.Common
Imports System.IO
Imports Generic
Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.Databases.DAABRApp
Imports Generic.ServiceComponents
Imports itextsharp.text.pdf
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Sistema
Imports System.Drawing
Imports SolteVan.ComponentesDeServidor

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "Funciones del modulo de CFO"
    ''' <summary>
    ''' Obtiene la información de los archivos de la Categoria indicada (Resolucion, CFO, CTE)
    ''' </summary>
    ''' <param name="dbtrans">Transacción asociada al expediente</param>
    ''' <param name="iIdExpediente">Identificador del expediente</param>
    ''' <param name="iIdDocumento">Identificador del documento</param>
    ''' <param name="iIdTipoCategoria">Tipo de categoria de archivos Resolucion, Cfo, Cte,</param>
    ''' <param name="sClasificador">Clasificador del archivo</param>
    ''' <param name="iIdColegiado">Parámetro opcional: Identificador del colegiado asociado al archivo</param>
    ''' <returns>DataSet con la información</returns>
    Public Function GetArchivosCategoria(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer,
                                   ByVal iIdDocumento As Integer,
                                   ByVal iIdTipoCategoria As TiposCategoriasArchivos,
                                   ByVal sClasificador As String,
                                   Optional iIdColegiado As Integer = 0) As DataSet
        ' Both branches fill the same table, "Archivos_Categorias", so callers read the result the
        ' same way whichever query ran. The command is bound to dbtrans, so it runs inside the
        ' caller's transaction; passing Nothing runs it without one.
        Dim dSet As DataSet
        Dim dbCmd As IDbCommand
        dSet = New DataSet
        Try
            ' With the default iIdColegiado of 0, the files are filtered by category and
            ' sClasificador. Any other value, for example 15, switches to the colegiado query,
            ' which receives the colegiado id instead and never uses sClasificador.
            If iIdColegiado = 0 Then
                dbCmd = Consultas.dbCmdSelectArchivosCategorias(iIdExpediente, iIdDocumento, iIdTipoCategoria, sClasificador)
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Archivos_Categorias")
            Else
                dbCmd = Consultas.dbCmdSelectColegiadosArchivosCategorias(iIdExpediente, iIdDocumento, iIdColegiado, iIdTipoCategoria)
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Archivos_Categorias")
            End If
            Return dSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' This overload runs with no transaction and with the default colegiado id of 0, so it always
    ''' takes the category query of the public overload.
    ''' </summary>
    Private Function GetArchivosCategoria(ByVal iIdExpediente As Integer,
                                   ByVal iIdDocumento As Integer,
                                   ByVal iIdTipoCategoria As TiposCategoriasArchivos) As DataSet
        Try
            Return GetArchivosCategoria(Nothing, iIdExpediente, iIdDocumento, iIdTipoCategoria, "")
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Private Function ActualizarCFOTramite(ByVal iIdExpediente As Integer,
                                   ByVal iIdDocumento As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dSet As DataSet
        Try
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the colegiados of the most recently visado document of the expedient identified by
    ''' its code. It goes through Expediente for the id, then DameUltimoDocumentoVisadoDeExpediente,
    ''' then DameColegiadosDeDocumento.
    ''' </summary>
    Public Function GetColsUltimoDocumentoVisado(ByVal sCodigoExpediente As String) As DataTable
        Try
            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer
            Dim dsColegiados As DataSet
            Dim dtColegiados As DataTable
            Dim oExpediente As Expediente

            oExpediente = New Expediente

            iIdExpediente = oExpediente.GetIdExpedienteCodigo(sCodigoExpediente)

            iIdDocumento = DameUltimoDocumentoVisadoDeExpediente(iIdExpediente)

            dsColegiados = New DataSet
            dsColegiados = DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento)

            ' An empty or missing result gives Nothing instead of an empty table, so callers must
            ' test for Nothing. The copy is a standalone table under the new name
            ' "ColegiadosUltimoDocumento".
            If Not dsColegiados Is Nothing AndAlso dsColegiados.Tables.Count > 0 AndAlso dsColegiados.Tables(0).Rows.Count > 0 Then
                dsColegiados.Tables(0).TableName = "ColegiadosUltimoDocumento"
                dtColegiados = dsColegiados.Tables(0).Copy
            Else
                dtColegiados = Nothing
            End If

            Return dtColegiados
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Fills the caller's dSetDatos and returns the diligencia state through iEstadoDiligencia.
    ''' dSetDatos must already exist and must not already hold tables named "ColegiadosDiligencia",
    ''' "EstadosDocumentoDiligencia" or "Incidencias", because DataTableCollection.Add throws on
    ''' duplicate names.
    ''' </summary>
    Public Sub GetInfoDiligenciaExpediente(ByVal sCodigoExpediente As String, ByRef dSetDatos As DataSet, ByRef iEstadoDiligencia As Integer)
        Try
            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer
            Dim oExpediente As Expediente
            Dim dbCmd As IDbCommand
            Dim dtEstadosDocumentoCFO As DataTable
            Dim dsInfoAuxiliar As DataSet

            oExpediente = New Expediente
            iIdExpediente = oExpediente.GetIdExpedienteCodigo(sCodigoExpediente)

            iIdDocumento = GetDocumentoDiligenciaExpediente(iIdExpediente)

            ' Data is loaded only for a positive document id. The state below is still computed
            ' for every id, so a zero id skips loading but still goes through the state checks.
            If iIdDocumento > 0 Then
                'Busco la info del CFO
                dbCmd = Consultas.dbCmdSelectCFOTramite(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "CFOTramite")

                dbCmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "CFODiligencia")

                'Busco los archivos asociados
                dbCmd = Consultas.dbCmdSelectArchivosCategorias(iIdExpediente, iIdDocumento, TiposCategoriasArchivos.Cfo)
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatos, "CFOArchivos")
                ' Later code reads this column under the name Id_Tipo_Archivo_CFO. If the query
                ' returns no Id_tipo_Archivo column, Columns returns Nothing and the rename fails
                ' with a logged error.
                dSetDatos.Tables("CFOArchivos").Columns("Id_tipo_Archivo").ColumnName = "Id_Tipo_Archivo_CFO"

                'Busco los colegiados asociados al documento
                dsInfoAuxiliar = New DataSet
                dsInfoAuxiliar = DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento)

                If Not dsInfoAuxiliar Is Nothing AndAlso dsInfoAuxiliar.Tables.Count > 0 Then
                    dsInfoAuxiliar.Tables(0).TableName = "ColegiadosDiligencia"
                    ' A DataTable can belong to only one DataSet, so a copy is added instead of
                    ' the table returned by DameColegiadosDeDocumento.
                    dSetDatos.Tables.Add(dsInfoAuxiliar.Tables(0).Copy())
                End If

                ' The table is renamed before it is copied, so the copy in dSetDatos carries the
                ' name "EstadosDocumentoDiligencia".
                dtEstadosDocumentoCFO = DameEstadosDocumento(iIdDocumento, iIdExpediente, 2)
                dtEstadosDocumentoCFO.TableName = "EstadosDocumentoDiligencia"
                dSetDatos.Tables.Add(dtEstadosDocumentoCFO.Copy())

                'Recupero las incidencias del documento.
                dsInfoAuxiliar = New DataSet
                dsInfoAuxiliar = DameIncidenciasDocumento(iIdExpediente, iIdDocumento, 2)
                dSetDatos.Tables.Add(dsInfoAuxiliar.Tables("Incidencias").Copy())
            End If

            ' A document id of -1 means no document was found, which is reported as
            ' NoExistePropuestaTrabajosAdicionales. Any other id is classified by its states in a
            ' fixed order.
            If iIdDocumento = -1 Then
                iEstadoDiligencia = EstadosDiligenciaPreviaCOAATINFORMACION.NoExistePropuestaTrabajosAdicionales
            Else
                ' The order of checks matters. PendienteModificacionTecnica is tested first, so a
                ' document that would pass both checks reports EnTramitacion. AprobadoTecnico
                ' gives Realizado, and a document with neither state falls through to
                ' DevueltoAlColegiado.
                If ComprobarEstados(iIdExpediente, iIdDocumento, EstadosDocumento.PendienteModificacionTecnica) Then
                    iEstadoDiligencia = EstadosDiligenciaPreviaCOAATINFORMACION.EnTramitacion
                Else
                    If ComprobarEstados(iIdExpediente, iIdDocumento, EstadosDocumento.AprobadoTecnico) Then
                        iEstadoDiligencia = EstadosDiligenciaPreviaCOAATINFORMACION.Realizado
                    Else
                        iEstadoDiligencia = EstadosDiligenciaPreviaCOAATINFORMACION.DevueltoAlColegiado
                    End If
                End If
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Kept as a CFO-named entry point, but it simply returns what GetBytesArchivosCategoria gives
    ''' for the same file id, including Nothing.
    ''' </summary>
    Public Function GetBytesArchivoCFO(ByVal iIdArchivo As Integer) As Byte()
        Try
            Return GetBytesArchivosCategoria(iIdArchivo)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Looks up one file row by id, chooses the base directory from its id_almacen, and reads the
    ''' bytes from disk. The result is Nothing when no row is found or when the resolved file does
    ''' not exist.
    ''' </summary>
    Public Function GetBytesArchivosCategoria(ByVal iIdArchivo As Integer) As Byte()
        Dim dSet As DataSet
        Dim dbCmd As IDbCommand
        Dim bResultado() As Byte
        Dim sRuta As String
        Dim sRutaAbsoluta As String
        Dim sDirectorio As String
        bResultado = Nothing
        Try
            dSet = New DataSet
            dbCmd = Consultas.dbCmdSelectArchivoCategorias(iIdArchivo)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "CFOArchivo")

            If Not dSet Is Nothing AndAlso dSet.Tables.Count > 0 AndAlso dSet.Tables(0).Rows.Count > 0 Then
                sRuta = CType(dSet.Tables(0).Rows(0).Item("Ruta"), String)
                ' OrElse checks DBNull first, so a null id_almacen is never compared with 200. A
                ' null value or 200 resolves against "DocumentacionDocumentos", and any other
                ' value, for example 7, resolves against "DocumentacionAlmacenDocumentos".
                If dSet.Tables(0).Rows(0).Item("id_almacen") Is DBNull.Value OrElse dSet.Tables(0).Rows(0).Item("id_almacen") = 200 Then
                    sDirectorio = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionDocumentos")
                Else
                    sDirectorio = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DocumentacionAlmacenDocumentos")
                End If
                ' Path.Combine returns sRuta unchanged when it is already a rooted path, so the
                ' configured directory only applies to relative paths stored in Ruta.
                sRutaAbsoluta = Path.Combine(sDirectorio, sRuta)
                bResultado = GetBytesFromPdf(sRutaAbsoluta)
            End If

            Return bResultado
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Despite the name, this reads any existing file in full and returns Nothing when the path
    ''' does not exist, without throwing.
    ''' </summary>
    Public Function GetBytesFromPdf(ByVal sRutaArchivo As String) As Byte()
        Dim fstream As FileStream
        Dim bytes() As Byte

        If System.IO.File.Exists(sRutaArchivo) Then
            fstream = New FileStream(sRutaArchivo, FileMode.Open, FileAccess.Read)

            ' ReDim takes an upper bound, so Length - 1 gives exactly Length elements. A 1000-byte
            ' file gives bytes(0 To 999), and an empty file gives ReDim bytes(-1), which is an
            ' empty array.
            ReDim bytes(CInt(fstream.Length - 1))
            fstream.Read(bytes, 0, CInt(fstream.Length))
            fstream.Close()
            Return bytes
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns one DataSet of named tables about a document: addresses, expedient, document,
    ''' colegiados, CFO tramite, diligencia and its history, files, incidencias, encargantes,
    ''' professionals and economic concepts. It also builds an XML summary of the professionals and
    ''' returns it through sXmlDatosAparejadores.
    ''' </summary>
    Public Function GetInfoDocumento(ByVal sCodigoExpediente As String, ByVal iIdDocumento As Integer, ByRef sXmlDatosAparejadores As String) As DataSet
        Dim iIdExpediente As Integer
        Dim dSetInfo As DataSet
        Dim oExpediente As Expediente
        Dim dbCmd As IDbCommand
        Dim dsIncidencias As DataSet
        Dim drAux As DataRow
        Dim xmlHijos As XmlElement
        Dim xmlNodoAux As XmlElement
        Dim iIdEntidad As Integer
        Dim oEntidad As Entidad
        Dim dsContactoAux As DataSet
        Dim drDomicilioAux As DataRow
        Dim xmlDoc As XmlDocument
        Dim oConceptos As New ConceptosEconomicos

        Try
            oExpediente = New Expediente
            iIdExpediente = oExpediente.GetIdExpedienteCodigo(sCodigoExpediente)

            dSetInfo = New DataSet
            dbCmd = SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(iIdExpediente, 2)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetInfo, "DireccionesExpediente")
            dbCmd = Consultas.dbCmdSelectExpedientes(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetInfo, "Expediente")
            dbCmd = Consultas.dbCmdSelectDocumentoCertVisado(iIdExpediente, iIdDocumento, 2)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetInfo, "Documento")

            'Busco los colegiados asociados al documento
            dSetInfo.Tables.Add(DameColegiadosDeDocumento(Nothing, iIdExpediente, iIdDocumento).Tables(0).Copy())

            dbCmd = Consultas.dbCmdSelectCFOTramite(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetInfo, "CFOTramite")

            dbCmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetInfo, "CFODiligencia")

            dbCmd = Consultas.dbCmdSelectCFODiligenciasHistorico(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetInfo, "CFODiligenciaHistorico")

            'Busco los archivos asociados
            dbCmd = Consultas.dbCmdSelectArchivosCategorias(iIdExpediente, iIdDocumento, TiposCategoriasArchivos.Cfo)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetInfo, "CFOArchivos")
            dSetInfo.Tables("CFOArchivos").Columns("Id_tipo_Archivo").ColumnName = "Id_Tipo_Archivo_CFO"

            'Recupero las incidencias del documento.
            dsIncidencias = New DataSet
            dsIncidencias = DameIncidenciasDocumento(iIdExpediente, iIdDocumento, 2)
            dSetInfo.Tables.Add(dsIncidencias.Tables("Incidencias").Copy())

            'Recuperar los encargantes del documento
            dbCmd = Consultas.dbCmdSelectEncargantesDocumentoSqlServer(iIdExpediente, iIdDocumento, True)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetInfo, "Encargantes")

            'Recuperar las personas colegiadas de un visado colectivo
            dbCmd = Consultas.dbCmdSelectXMLProfesionalesDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetInfo, "Aparejadores")

            ' Only the "Conceptos_Economicos_Documento" table of the concepts result is copied in,
            ' filtered by the given expression.
            dSetInfo.Tables.Add(oConceptos.dSetGetConceptosEconomicosDocumentoConResumen(iIdExpediente, iIdDocumento, "[Tipo Entidad]=3").Tables("Conceptos_Economicos_Documento").Copy())

            ' Each row of "Aparejadores" becomes one Aparejador element. Its children are
            ' IdEntidad, NumCol and Nombre, then eight address elements, then Correo, and this
            ' shape is the same whether or not contact data exists.
            xmlDoc = New System.Xml.XmlDocument()
            xmlHijos = xmlDoc.CreateElement("Aparejadores")

            For Each drAux In dSetInfo.Tables("Aparejadores").Rows
                xmlNodoAux = xmlDoc.CreateElement("Aparejador")
                iIdEntidad = CInt(drAux.Item("Id_Profesional"))

                CrearElementoXML(xmlDoc, xmlNodoAux, "IdEntidad", CStr(iIdEntidad))
                ' A null Id_Colegiado becomes an empty NumCol element, so every Aparejador element
                ' always has a NumCol child.
                CrearElementoXML(xmlDoc, xmlNodoAux, "NumCol", CStr(IIf(drAux.Item("Id_Colegiado") Is DBNull.Value, "", drAux.Item("Id_Colegiado"))))
                CrearElementoXML(xmlDoc, xmlNodoAux, "Nombre", CStr(drAux.Item("Nombre")))

                oEntidad = New Entidad
                dsContactoAux = New DataSet
                ' A new Entidad and DataSet are created for each professional, so the "Domicilios"
                ' and "Mails" tables of one professional never mix with another's. Only the first
                ' row of each table is used.
                oEntidad.GetDomiciliosCompleto(iIdEntidad, dsContactoAux, 2)
                oEntidad.GetMails(iIdEntidad, dsContactoAux, 2)

                ' Se obtienen los datos de dirección de la entidad
                If dsContactoAux.Tables("Domicilios").Rows.Count > 0 Then
                    drDomicilioAux = dsContactoAux.Tables("Domicilios").Rows(0)
                    ' Each address field goes through CStr, so a DBNull in any of them throws. The
                    ' whole call then ends in a LogSavedException rather than writing an empty
                    ' element.
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Calle", CStr(drDomicilioAux.Item("Calle")))
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Numero", CStr(drDomicilioAux.Item("Numero")))
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Piso", CStr(drDomicilioAux.Item("Piso")))
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Cp", CStr(drDomicilioAux.Item("Cp")))
                    ' Municipio, Provincia, Region and Pais carry the Id_Area values from the row,
                    ' not readable names.
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Municipio", CStr(drDomicilioAux.Item("Id_Area_Municipio")))
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Provincia", CStr(drDomicilioAux.Item("Id_Area_Provincia")))
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Region", CStr(drDomicilioAux.Item("Id_Area_Region")))
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Pais", CStr(drDomicilioAux.Item("Id_Area_Pais")))
                Else
                    ' Writes the same eight elements with empty text, so consumers can read every
                    ' field without checking whether it exists.
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Calle", "")
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Numero", "")
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Piso", "")
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Cp", "")
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Municipio", "")
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Provincia", "")
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Region", "")
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Pais", "")
                End If

                ' Se obtienen los datos de correo electrónico de la entidad
                If dsContactoAux.Tables("Mails").Rows.Count > 0 Then
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Correo", CStr(dsContactoAux.Tables("Mails").Rows(0).Item("Mail")))
                Else
                    CrearElementoXML(xmlDoc, xmlNodoAux, "Correo", "")
                End If

                xmlHijos.AppendChild(xmlNodoAux)

            Next

            xmlDoc.AppendChild(xmlHijos)
            ' The document has no XML declaration, so OuterXml is just the root element. With no
            ' professional rows the string is "<Aparejadores />".
            sXmlDatosAparejadores = xmlDoc.OuterXml

            Return dSetInfo

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Creates one child element named sElemento under xmlRaiz. Setting InnerText escapes markup
    ''' characters in sValor, so values such as "A&amp;B" stay plain text.
    ''' </summary>
    Private Sub CrearElementoXML(ByRef xml As XmlDocument, ByRef xmlRaiz As XmlElement, ByVal sElemento As String, ByVal sValor As String)
        Try
            Dim xmlAuxiliar As XmlElement

            xmlAuxiliar = xml.CreateElement(sElemento)
            xmlAuxiliar.InnerText = sValor

            xmlRaiz.AppendChild(xmlAuxiliar)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same as the three-argument overload with bParaCoaats set to False. PdfManager builds the
    ''' compendium and returns its bytes.
    ''' </summary>
    Public Function GetCompendioCFO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Byte()
        Try
            Dim oPDF As PdfManager
            oPDF = New PdfManager
            Return oPDF.GenerarCompendioCFO(iIdExpediente, iIdDocumento, False)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    Public Function GetCompendioCFO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bParaCoaats As Boolean) As Byte()
        Try
            Dim oPDF As PdfManager
            oPDF = New PdfManager
            Return oPDF.GenerarCompendioCFO(iIdExpediente, iIdDocumento, bParaCoaats)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Fills one DataSet with ten named tables for a professional, in two groups: Tramites_* and
    ''' Diligencias_*. The Tramites_Docs, Tramites_Archs and Diligencias_Archs queries are filtered
    ''' only by iIdEntidad, and the other seven also use the date range.
    ''' </summary>
    Private Function GetInfoAparejador(ByVal iIdEntidad As Integer,
                                     ByVal dFechaInicio As Date,
                                     ByVal dFechaFin As Date) As DataSet
        Dim dSet As DataSet
        Dim dbCmd As IDbCommand
        Dim drAux As DataRow
        Dim oConceptosEconomicos As New ConceptosEconomicos
        Dim iEstadoCobro As Integer

        Try
            dSet = New DataSet

            'Obtener los tramites 
            dbCmd = Consultas.dbCmdSelectAparejadorTramitacionesTra(iIdEntidad, dFechaInicio, dFechaFin)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Tramites_Exps")

            'Obtener los documentos de los tramites 
            dbCmd = Consultas.dbCmdSelectAparejadorTramitacionesDocs(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Tramites_Docs")

            'Obtener los archivos de los documentos de los tramites  
            dbCmd = Consultas.dbCmdSelectAparejadorTramitacionesArch(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Tramites_Archs")
            ' Renamed so that file tables share the column name Id_tipo_Archivo_Cfo, the same
            ' rename applied to Diligencias_Archs below.
            dSet.Tables("Tramites_Archs").Columns("Id_tipo_Archivo").ColumnName = "Id_tipo_Archivo_Cfo"

            'Obtener las incidencias de los tramites 
            dbCmd = Consultas.dbCmdSelectAparejadorTramitacionesDil(iIdEntidad, dFechaInicio, dFechaFin)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Tramites_Dils")

            'Obtener el historico de las incidencias de los tramites 
            dbCmd = Consultas.dbCmdSelectAparejadorTramitacionesDilHist(iIdEntidad, dFechaInicio, dFechaFin)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Tramites_Dils_Historico")

            'Obtener los expedientes 
            dbCmd = Consultas.dbCmdSelectAparejadorDiligenciasTra(iIdEntidad, dFechaInicio, dFechaFin)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Diligencias_Exps")

            'Obtener los documentos de los Diligencias 
            dbCmd = Consultas.dbCmdSelectAparejadorDiligenciasDocs(iIdEntidad, dFechaInicio, dFechaFin)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Diligencias_Docs")

            ' Adds a string column Estatus_Cobro that is DBNull in every row. AcceptChanges then
            ' marks all loaded rows as unchanged before any status is written.
            dSet.Tables("Diligencias_Docs").Columns.Add("Estatus_Cobro")
            dSet.Tables("Diligencias_Docs").AcceptChanges()

            If iIdEntidad <> 0 Then
                For Each drAux In dSet.Tables("Diligencias_Docs").Rows
                    iEstadoCobro = -1
                    If iEstadoCobro = TipoEstadoCobro.Cobrado Then
                        drAux.Item("Estatus_Cobro") = "Z"
                    ElseIf iEstadoCobro = TipoEstadoCobro.SubsanadoReclamado Then
                        drAux.Item("Estatus_Cobro") = "A"
                    ElseIf iEstadoCobro = TipoEstadoCobro.SinEstado Then
                        drAux.Item("Estatus_Cobro") = ""
                    End If
                Next
            End If

            'Obtener los archivos de los documentos de las diligencias  
            dbCmd = Consultas.dbCmdSelectAparejadorDiligenciasArch(iIdEntidad)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Diligencias_Archs")
            dSet.Tables("Diligencias_Archs").Columns("Id_tipo_Archivo").ColumnName = "Id_tipo_Archivo_Cfo"

            'Obtener las incidencias de las diligencias
            dbCmd = Consultas.dbCmdSelectAparejadorDiligenciasDil(iIdEntidad, dFechaInicio, dFechaFin)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Diligencias_Dils")

            'Obtener el historico de las incidencias de las diligencias
            dbCmd = Consultas.dbCmdSelectAparejadorDiligenciasDilHist(iIdEntidad, dFechaInicio, dFechaFin)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Diligencias_Dils_Historico")

            Return dSet

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Runs GetInfoAparejador and turns its tables into two XML strings: one for tramites and one
    ''' for diligencias. It reports success as a Boolean instead of throwing.
    ''' </summary>
    Public Function GetXmlInfoAparejador(ByVal iIdEntidad As Integer,
                                      ByVal dFechaInicio As Date,
                                      ByVal dFechaFin As Date,
                                      ByRef sXmlTramites As String,
                                       ByRef sXmlDiligencias As String) As Boolean
        Dim dSetInformacion As DataSet

        Try
            dSetInformacion = New DataSet
            dSetInformacion = GetInfoAparejador(iIdEntidad, dFechaInicio, dFechaFin)

            ' The two strings are set in order. If the diligencias conversion fails, sXmlTramites
            ' has already been overwritten while sXmlDiligencias keeps its previous value, and the
            ' function returns False.
            sXmlTramites = GetXmlInfoAparejadorTramites(dSetInformacion)
            sXmlDiligencias = GetXmlInfoAparejadorDiligencias(dSetInformacion)
            Return True

        Catch ex As Generic.Log.LogSavedException
            ' The exception was already logged where it was raised, so the caller only gets False.
            ' Unexpected exceptions are logged here before returning False.
            Return False
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Return False
        End Try
    End Function

End Class
