' Lists the documents an agent may see as XML grouped by case, and prepares and serves zip
' downloads of a document's latest delivery. GetListadoDocumentosAgente reads the agent's active
' query, clamps the date range and filters the rows by downloadable and downloaded state.
' GetIdDescargaDocumento gathers the document's data into a DataSet, renamed by
' FormateaTablasParaConcellos, writes it as XML, zips it with the delivery folder and returns the
' download id, SHA-1 hash and chunk count. GetZipDocumento then returns one chunk of that zip per
' call, with bRutaDentroDeCarpeta keeping the id inside the compression folder. Status goes back
' through sXmlResponse, "0" for success and "1" for errors.
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.IO
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.Resources
Imports Generic.Reports
Imports Generic.Log
Imports Generic.Log.Server
Imports System.Xml
Imports System.Configuration

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject


    ''' <summary>
    ''' Returns an "info" XML with one Expediente element per run of consecutive rows sharing an
    ''' Id_Expediente, each holding a Documentos list. On a missing or inactive agent, or on bad
    ''' dates, it returns "" and puts code "1" in sXmlResponse.
    ''' </summary>
    Public Function GetListadoDocumentosAgente(ByVal iIdAgente As Integer, ByVal sFechaInicial As String, ByVal sFechaFinal As String, _
                                               ByVal iDescargable As Integer, ByVal iDescargado As Integer, ByRef sXmlResponse As String, ByVal iIdConcello As Integer) As String
        Dim oExpedientes As Expediente = New Expediente
        Try

            Dim dsAgente As New DataSet
            dsAgente = getDatosAgente(iIdAgente)
            Dim sQueryAgente As String
            ' The agent must exist and have Activo = "1". Its Query column is passed to
            ' getDatosDocumentosAgente to select the rows.
            If Not dsAgente Is Nothing AndAlso dsAgente.Tables("Agente").Rows.Count > 0 AndAlso dsAgente.Tables("Agente").Rows(0)("Activo") = "1" Then

                sQueryAgente = dsAgente.Tables("Agente").Rows(0)("Query")

            Else
                sXmlResponse = CrearXmlResponse("1", "Existe algún problema con sus datos. Póngase en contacto con el área de informática del TORTAFEN")
                Return ""
            End If

            'Antes de nada mirar si las fechas son anteriores a la fecha límite de inicio de las consultas
            Dim sFechaLimiteInicio As String
            sFechaLimiteInicio = ConfigurationSettings.AppSettings.Get("FechaLimiteInicioConsultasSEI")

            Try
                ' An empty start date takes the configured lower limit, and a start date earlier
                ' than that limit is raised to it, so no query reaches before the limit.
                If sFechaInicial = "" Then
                    sFechaInicial = sFechaLimiteInicio
                Else
                    If CDate(sFechaInicial) < CDate(sFechaLimiteInicio) Then sFechaInicial = sFechaLimiteInicio
                End If

                Dim dtFechaInicial As Date
                dtFechaInicial = CDate(sFechaInicial)
                ' Both dates are turned back into short date strings in the server culture before
                ' they are passed on.
                sFechaInicial = dtFechaInicial.ToShortDateString

                ' One day is added to the end date, whether it was given or defaulted to today. A
                ' given end day therefore falls inside the range.
                If sFechaFinal = "" Then
                    dtFechaInicial = Now
                    dtFechaInicial = dtFechaInicial.AddDays(1)
                    sFechaFinal = dtFechaInicial.ToShortDateString
                Else
                    dtFechaInicial = CDate(sFechaFinal)
                    dtFechaInicial = dtFechaInicial.AddDays(1)
                    sFechaFinal = dtFechaInicial.ToShortDateString
                End If
            Catch ex As Exception
                sXmlResponse = CrearXmlResponse("1", "Las fechas no tienen un formato correcto")
                Return ""
            End Try

            'si el iIdConcello tiene 6 cifras hay que quitarle la última
            If (iIdConcello.ToString.Length = 6) Then
                iIdConcello = iIdConcello.ToString.Substring(0, 5)
            End If

            Dim ds As New DataSet
            ds = getDatosDocumentosAgente(sFechaInicial, sFechaFinal, sQueryAgente, iIdConcello, iIdAgente)


            Dim docRetorno As New XmlDocument

            Dim eExpedientes As XmlElement = docRetorno.CreateElement("info")

            If Not ds Is Nothing AndAlso ds.Tables("Documentos").Rows.Count > 0 Then
                Dim iIdExpedienteant As Integer = 0
                Dim elExpedientes As XmlElement
                Dim elDocumentos As XmlElement
                Dim elDocumento As XmlElement

                Dim iIdExpediente As Integer

                Dim bMostrar As Boolean
                Dim bDescargable As Boolean
                Dim bDescargado As Boolean
                Dim sDescargado As String
                Dim sFechaDescarga As String = ""

                iIdExpedienteant = 0

                ' Rows are grouped by comparing each Id_Expediente with the previous shown one, so
                ' the rows must arrive ordered by case for each case to appear once.
                For Each dr As DataRow In ds.Tables("Documentos").Rows
                    bMostrar = False
                    ' A document is downloadable only with a preparation date, an authorisation
                    ' from bDocumentoDescargaAutorizada and a null modalidad_presentacion. AndAlso
                    ' skips the authorisation check once the date is missing.
                    bDescargable = IIf(dr("Fecha_Preparado_Para_Retirar") Is DBNull.Value, False, True) AndAlso bDocumentoDescargaAutorizada(dr("Id_Expediente"), dr("id_documento"), ds.Tables("Colegiados"), ds.Tables("Autorizaciones")) AndAlso dr("modalidad_presentacion") Is DBNull.Value



                    ' A row is left out when bMostrar ends True. iDescargable 1 keeps only
                    ' downloadable rows, 0 keeps only non-downloadable ones, and any other value
                    ' applies no filter on this state.
                    If iDescargable = 1 Then
                        If Not bDescargable Then bMostrar = True


                    ElseIf iDescargable = 0 Then
                        If bDescargable Then bMostrar = True
                    End If

                    sFechaDescarga = IIf(dr("Fecha_Descarga") Is DBNull.Value, "", dr("Fecha_Descarga"))
                    bDescargado = IIf(dr("Fecha_Descarga") Is DBNull.Value, False, True)
                    ' The downloaded filter works the same way on Fecha_Descarga: 1 keeps
                    ' downloaded rows, 0 keeps the rest, and any other value keeps both.
                    If iDescargado = 1 Then
                        If Not bDescargado Then bMostrar = True


                    ElseIf iDescargado = 0 Then
                        If bDescargado Then bMostrar = True

                    End If

                    If Not bMostrar Then

                        iIdExpediente = dr("Id_Expediente")

                        ' A change of case closes the previous group. The check on
                        ' iIdExpedienteant > 0 stops the first shown row from appending elements
                        ' that were never created.
                        If Not (iIdExpediente = iIdExpedienteant) Then
                            If iIdExpedienteant > 0 Then

                                elExpedientes.AppendChild(elDocumentos)
                                eExpedientes.AppendChild(elExpedientes)
                            End If
                            iIdExpedienteant = iIdExpediente
                            elExpedientes = docRetorno.CreateElement("Expediente")
                            CrearElementoXML(docRetorno, elExpedientes, "IdExpediente", iIdExpediente)
                            CrearElementoXML(docRetorno, elExpedientes, "Codigo", dr("expediente_codigo"))
                            CrearElementoXML(docRetorno, elExpedientes, "Titulo", dr("titulo_expediente"))
                            CrearElementoXML(docRetorno, elExpedientes, "IdConcello", dr("Id_Concello"))
                            CrearElementoXML(docRetorno, elExpedientes, "Concello", dr("Concello"))
                            CrearElementoXML(docRetorno, elExpedientes, "Emplazamiento", dr("Emplazamiento"))
                            CrearElementoXML(docRetorno, elExpedientes, "Promotor", dr("Promotor"))
                            CrearElementoXML(docRetorno, elExpedientes, "Colegiado", dr("Colegiado"))
                            CrearElementoXML(docRetorno, elExpedientes, "FechaVisado", CDate(dr("fecha_visado")).ToShortDateString)
                            ' The case-level Descargable and FechaDescarga come from the first
                            ' shown row of that case only.
                            CrearElementoXML(docRetorno, elExpedientes, "Descargable", IIf(bDescargable, 1, 0))
                            CrearElementoXML(docRetorno, elExpedientes, "FechaDescarga", IIf(dr("Fecha_Descarga") Is DBNull.Value, "", dr("Fecha_Descarga")))

                            elDocumentos = docRetorno.CreateElement("Documentos")


                        End If


                        elDocumento = docRetorno.CreateElement(NOMBRE_NODO_DOCUMENTO)

                        CrearElementoXML(docRetorno, elDocumento, "Numero", dr("id_documento"))
                        CrearElementoXML(docRetorno, elDocumento, "Titulo", dr("titulo_documento"))
                        CrearElementoXML(docRetorno, elDocumento, "FechaEntrada", CDate(dr("fecha_entrada")).ToShortDateString)
                        CrearElementoXML(docRetorno, elDocumento, "FechaVisado", CDate(dr("fecha_visado")).ToShortDateString)
                        CrearElementoXML(docRetorno, elDocumento, "IdConcello", dr("Id_Concello"))
                        CrearElementoXML(docRetorno, elDocumento, "Concello", dr("Concello"))


                        If bDescargable Then
                            CrearElementoXML(docRetorno, elDocumento, "Descargable", 1)


                        Else
                            CrearElementoXML(docRetorno, elDocumento, "Descargable", 0)


                        End If

                        Dim sRetorno As String
                        ' Values below 2 are echoed back as given, since the filter above already
                        ' matched every shown row to them. For 2 and above, each row reports its
                        ' own state.
                        If iDescargado < 2 Then
                            sRetorno = iDescargado
                        Else
                            If bDescargado Then
                                sRetorno = 1
                            Else
                                sRetorno = 0
                            End If

                        End If

                        CrearElementoXML(docRetorno, elDocumento, "Descargado", sRetorno)
                        CrearElementoXML(docRetorno, elDocumento, "FechaDescarga", sFechaDescarga)

                        elDocumentos.AppendChild(elDocumento)
                    End If

                Next

                ' The last open group is appended here, because no later case change closes it
                ' inside the loop.
                If iIdExpedienteant > 0 Then
                    elExpedientes.AppendChild(elDocumentos)
                    eExpedientes.AppendChild(elExpedientes)

                End If

            End If
            docRetorno.AppendChild(eExpedientes)


            sXmlResponse = CrearXmlResponse("0")

            Return docRetorno.OuterXml

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

            oExpedientes = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Resolves the case code to its id and passes agent -1. That value is neither 5 nor 2, so no
    ''' review PDF is generated.
    ''' </summary>
    Public Function GetIdDescargaDocumento(ByVal sCodigoExpediente As String, ByVal iIdDocumento As Integer, ByVal iTamano As Integer, ByRef sXmlResponse As String) As String

        Try
            Dim oExp As New Expediente
            Dim iIdExpediente As Integer = oExp.GetIdExpedienteCodigo(sCodigoExpediente)

            Return GetIdDescargaDocumento(iIdExpediente, iIdDocumento, iTamano, sXmlResponse, -1)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    Public Function GetIdDescargaDocumento(ByVal sCodigoExpediente As String, ByVal iIdDocumento As Integer, ByVal iTamano As Integer, ByRef sXmlResponse As String, ByVal iIdAgente As Integer) As String

        Try
            Dim oExp As New Expediente
            Dim iIdExpediente As Integer = oExp.GetIdExpedienteCodigo(sCodigoExpediente)


            Return GetIdDescargaDocumento(iIdExpediente, iIdDocumento, iTamano, sXmlResponse, iIdAgente)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Builds the zip that GetZipDocumento later serves in chunks. Its entries are the latest
    ''' delivery folder, with paths relative to the case store, plus an XML of the DataSet with
    ''' schema. The returned Info carries IdDescarga, NumLlamadas, the zip's SHA-1 and the municipal
    ''' area id.
    ''' </summary>
    Public Function GetIdDescargaDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iTamano As Integer, ByRef sXmlResponse As String, ByVal iIdAgente As Integer) As String
        Dim ds As New DataSet
        Dim eDocs As New EstructuraDocumental

        Dim rutaZip, sCodigoExpediente As String
        Dim sRutaFicheroZip As String

        Dim ultimaEntrega As String
        Dim oExpediente As Expediente
        Dim sHash As String = ""
        Dim lTamanoArchivo As Long
        Dim stream As IO.Stream
        Dim sIdDescarga As String
        Dim iNumPartes As Integer

        Dim doc As XmlDocument
        Dim elEstructuraDocumental As XmlElement
        Dim bGenerado As Boolean

        Dim sRutaBaseEstructura, sRutaOrigen As String
        Dim sNombreFichero As String

        Dim dbCmd As IDbCommand
        Dim dsEstructura As DataSet
        Dim sRutaDestino As String

        Dim oDoc As New Documento
        Dim tt As New TablasTipos

        Try
            ds = New DataSet


            'Obtener concellos del documento
            dbCmd = Consultas.dbCmdSelectConcellosDocumento(iIdExpediente, iIdDocumento, "")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, ds, NOMBRE_NODO_DOCUMENTO)



            'Obtiene los datos de los tramos de todos los expedientes del documento (todas la direcciones del expte)
            oExpediente = New Expediente
            oExpediente.GetDireccionesExpediente(iIdExpediente, ds, 2)

            oDoc.ConcellosDameAgentesDocumento(Nothing, ds, iIdExpediente, iIdDocumento, 2)

            dsEstructura = DameEstructuraConcellos(Nothing, iIdExpediente, iIdDocumento)

            ' The table is renamed first because the copy below looks it up as
            ' "EstructuraDocumental".
            dsEstructura.Tables("EstructurasDocumentales").TableName = "EstructuraDocumental"
            ds.Tables.Add(dsEstructura.Tables("EstructuraDocumental").Copy)
            ds.Tables.Add(dsEstructura.Tables("Archivos").Copy)
            tt.DameTablaSelect(ds, "TiposFunciones", "Select id_funcion, descripcion, codigo from  tipos_documentos_funciones_colegiados where id_funcion>=30 And id_funcion<=33 And fecha_final Is null")
            tt.DameTablaSelect(ds, "TiposColegiados", "Select id_tipo_colegiado, descripcion from tipos_arq_colegiados where fecha_final Is null And id_tipo_colegiado In (1, 2) ")
            tt.DameTablaSelect(ds, "TiposAgentes", "Select id_tipo_profesional As id_tipo_agente, descripcion from tipos_profesionales where fecha_final Is null")

            If ds.Tables.Count > 0 Then
                Try

                    ' FormateaTablasParaConcellos must run before the title is read from
                    ' "Trabajo", and before the DataSet is written, so the XML uses the exported
                    ' names.
                    oDoc.FormatearColumnasTrabajoTiposModificaciones(ds.Tables(NOMBRE_NODO_DOCUMENTO))
                    FormateaTablasParaConcellos(ds)
                    sRutaDestino = eDocs.DameRutaBaseEstructuraDocumental()

                    sRutaBaseEstructura = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPathBackupUltimaEntrega")

                    sCodigoExpediente = oExpediente.DameExpedienteCodigo(iIdExpediente)


                    ' An empty store path falls back to the structure base path, which is used
                    ' both for hashing and for building the zip.
                    Dim sAlmacen As String = oExpediente.DameExpedienteAlmacen(Nothing, iIdExpediente, True)

                    If sAlmacen = "" Then
                        sAlmacen = sRutaDestino
                    End If
                    ' DataTable column lookup ignores case when there is no exact match, so
                    ' "HashOriginal" below fills "hashoriginal". A missing file leaves its hash
                    ' null.
                    ds.Tables("Archivos").Columns.Add("hashoriginal")
                    ds.Tables("Archivos").Columns.Add("hashvisado")

                    Dim sRutaOrig As String
                    Dim sRutaArtefactos As String


                    For Each dRow As DataRow In ds.Tables("Archivos").Rows

                        sRutaArtefactos = dRow("ruta")
                        ' HashOriginal is taken from the backup copy of the latest delivery and
                        ' HashVisado from the store, so both versions of each file can be
                        ' compared.
                        sRutaOrig = Path.Combine(sRutaBaseEstructura, sRutaArtefactos)
                        If (IO.File.Exists(sRutaOrig)) Then
                            dRow("HashOriginal") = IOUtils.sSHA1HashFromFile(sRutaOrig)
                        End If
                        sRutaOrig = Path.Combine(sAlmacen, sRutaArtefactos)
                        If (IO.File.Exists(sRutaOrig)) Then
                            dRow("HashVisado") = IOUtils.sSHA1HashFromFile(sRutaOrig)
                        End If

                    Next


                    rutaZip = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPathConcellos")

                    If Not Directory.Exists(rutaZip) Then Directory.CreateDirectory(rutaZip)
                    Dim dtNow As Date = Now
                    Dim sNowName As String = dtNow.Year & dtNow.Month & dtNow.Day & dtNow.Hour & dtNow.Minute & dtNow.Second & dtNow.Millisecond
                    ' The date parts are joined without padding and then mixed with a new GUID
                    ' before hashing. The first 12 characters name both the XML and the zip.
                    sIdDescarga = Utilities.GeneraHash(sNowName & System.Guid.NewGuid().ToString()).Substring(0, 12)
                    sNombreFichero = Path.Combine(rutaZip, sIdDescarga & ".xml")
                    ' WriteSchema stores column types with the data, so the receiver can reload
                    ' the tables with the same structure.
                    ds.WriteXml(sNombreFichero, XmlWriteMode.WriteSchema)
                    'generar la ruta que hay que comprimir:
                    sRutaOrigen = Path.Combine(sAlmacen, sCodigoExpediente)
                    sRutaOrigen = Path.Combine(sRutaOrigen, iIdDocumento.ToString)
                    ' The folder to zip is store\case code\document id\latest delivery.
                    ultimaEntrega = DameUltimaEntrega(iIdExpediente, iIdDocumento)
                    sRutaOrigen = Path.Combine(sRutaOrigen, ultimaEntrega)

                    ' Iniciamos el proceso de la obtención del compenio para enviar a CONCELLOS
                    Dim iIdUltimaEntrega As Integer = BuscarIdUltimaEntrega(Nothing, iIdExpediente, iIdDocumento)
                    ' Rows(0) fails when "Trabajo" is empty. The exception is caught at the inner
                    ' handler, which sets bGenerado to False.
                    Dim sTituloTramo As String = ds.Tables("Trabajo").Rows(0)("titulo")

                    Try
                        ' Hacemos posible esta opcion solo si la consulta es la de arquitectos o Estacion Tecnica
                        If iIdAgente = 5 Or iIdAgente = 2 Then
                            Dim oPDF As New PdfManager
                            oPDF.GenerarCompendioParaExportar(iIdExpediente, iIdDocumento, iIdUltimaEntrega, _
                                  sRutaOrigen, sTituloTramo, sCodigoExpediente & "," & iIdDocumento.ToString, _
                                  ultimaEntrega, False, "", True)

                            If File.Exists(Path.Combine(sRutaOrigen, ultimaEntrega & ".pdf")) Then
                                My.Computer.FileSystem.RenameFile(Path.Combine(sRutaOrigen, ultimaEntrega & ".pdf"), "arquivo_unico_a_efectos_de_revision_" & sCodigoExpediente & "_" & iIdDocumento.ToString & ".pdf")
                            End If
                            oPDF = Nothing
                        End If
                    Catch

                    End Try


                    ' Without a delivery folder nothing is zipped, and the caller receives code
                    ' "1".
                    If Directory.Exists(sRutaOrigen) Then

                        sRutaFicheroZip = Path.Combine(rutaZip, sIdDescarga & ".zip")

                        'comprimir carpeta
                        Dim zip As New ComponentAce.Compression.ZipForge.ZipForge()

                        Try
                            zip.FileName = sRutaFicheroZip
                            ' Files are stored without compression. BaseDir sAlmacen keeps entry
                            ' paths as case code\document\delivery\..., and BaseDir rutaZip puts
                            ' the XML at the root of the archive.
                            zip.OpenArchive(IO.FileMode.Create)
                            zip.CompressionLevel = ComponentAce.Compression.Archiver.CompressionLevel.None
                            zip.BaseDir = sAlmacen
                            zip.AddFiles(sRutaOrigen)

                            zip.BaseDir = rutaZip
                            zip.AddFiles(sNombreFichero)
                            zip.CloseArchive()
                        Catch
                            zip.Dispose()
                            If File.Exists(sRutaFicheroZip) Then File.Delete(sRutaFicheroZip)
                            Throw
                        End Try

                        zip.Dispose()
                        zip = Nothing

                        Try
                            ' The XML already sits inside the zip, and a failed delete is ignored.
                            IO.File.Delete(rutaZip & "\" & sIdDescarga & ".xml")
                        Catch ex As Exception
                            'Dejarlo ahí
                        End Try

                        ' Path.Combine returns an absolute second argument unchanged, so the hash
                        ' and size come from the zip itself and not from the structure base.
                        eDocs.GetPropiedadesArchivo(sRutaFicheroZip, sHash, lTamanoArchivo, "", True)

                        stream = New IO.FileStream(sRutaFicheroZip, IO.FileMode.Open)
                        ' The chunk count is the number of whole iTamano-megabyte blocks plus one.
                        ' With iTamano = 5, a 12 MB zip gives 12 \ 5 + 1 = 3, and an exact 10 MB
                        ' zip also gives 3. iTamano = 0 throws and is handled as a failed
                        ' generation.
                        iNumPartes = stream.Length \ (iTamano * 1024 * 1024) + 1
                        stream.Close()
                        stream.Dispose()
                        stream = Nothing

                        bGenerado = True

                    Else
                        bGenerado = False
                    End If
                Catch ex As Exception
                    LogServer.SaveErrorInLogFile(ex)
                    bGenerado = False

                End Try


            Else
                bGenerado = False
            End If

            If bGenerado Then

                doc = New XmlDocument
                elEstructuraDocumental = doc.CreateElement("Info")
                CrearElementoXML(doc, elEstructuraDocumental, "IdDescarga", sIdDescarga)
                CrearElementoXML(doc, elEstructuraDocumental, "NumLlamadas", iNumPartes)
                CrearElementoXML(doc, elEstructuraDocumental, "HashSHA1", sHash)
                ' The municipal area id is looked up again from the case, not taken from the
                ' document's concello rows.
                CrearElementoXML(doc, elEstructuraDocumental, "IdConcello", oExpediente.GetIdAreaMunicipioDeExpediente(iIdExpediente))
                doc.AppendChild(elEstructuraDocumental)

                sXmlResponse = CrearXmlResponse("0")
                Return doc.OuterXml

            Else
                sXmlResponse = CrearXmlResponse("1", "Se ha producido un error procesando la solicitud. En caso de repetirse, póngase en contacto con el área de informática del TORTAFEN")
                Return ""

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            eDocs = Nothing
            oExpediente = Nothing

            Try
                ' The renamed review PDF is removed whether or not the zip succeeded. Any failure
                ' here, including paths never set, is ignored.
                If File.Exists(Path.Combine(sRutaOrigen, "arquivo_unico_a_efectos_de_revision_" & sCodigoExpediente & "_" & iIdDocumento.ToString & ".pdf")) Then
                    File.Delete(Path.Combine(sRutaOrigen, "arquivo_unico_a_efectos_de_revision_" & sCodigoExpediente & "_" & iIdDocumento.ToString & ".pdf"))
                End If
            Catch
                ' Si no se borra no importa.
            End Try

        End Try
    End Function

    ''' <summary>
    ''' Renames columns and tables in place to the names the exported XML carries: Documento becomes
    ''' Trabajo and Direcciones becomes Emplazamientos. Every named column must exist, or the error
    ''' is logged and LogSavedException is raised. It runs once per DataSet, because a second call
    ''' finds the old names gone.
    ''' </summary>
    Friend Sub FormateaTablasParaConcellos(ByRef dSet As DataSet)
        Try


            dSet.Tables(NOMBRE_NODO_DOCUMENTO).Columns("Es_Trabajo_Nuevo").ColumnName = "es_nuevo"
            dSet.Tables(NOMBRE_NODO_DOCUMENTO).Columns("Es_Trabajo_Modificado_Sustancial").ColumnName = "es_modificado_sustancial"
            dSet.Tables(NOMBRE_NODO_DOCUMENTO).Columns("Es_Trabajo_Modificado_Correcion_Basica").ColumnName = "es_modificado_correccion_basica"
            dSet.Tables(NOMBRE_NODO_DOCUMENTO).Columns("Es_Trabajo_Modificado_Requerido_administracion").ColumnName = "es_modificado_requerido_administracion"
            dSet.Tables(NOMBRE_NODO_DOCUMENTO).Columns.Remove("afectan_edificacion")
            dSet.Tables(NOMBRE_NODO_DOCUMENTO).Columns.Remove("no_afectan_edificacion")
            dSet.Tables(NOMBRE_NODO_DOCUMENTO).TableName = "Trabajo"


            'cambiando DIRECCIONES POR EMPLAZAMIENTOS
            dSet.Tables("Direcciones").Columns.Remove("td")
            dSet.Tables("Direcciones").Columns.Remove("Localidad")
            dSet.Tables("Direcciones").Columns("georeferencia").ColumnName = "referencia_catastral"
            dSet.Tables("Direcciones").Columns("calle").ColumnName = "emplazamiento"
            dSet.Tables("Direcciones").Columns("cp").ColumnName = "codigo_postal"
            dSet.Tables("Direcciones").Columns("Municipio").ColumnName = "concello"
            dSet.Tables("Direcciones").Columns("id_municipio").ColumnName = "id_concello"
            dSet.Tables("Direcciones").TableName = "Emplazamientos"
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

    ''' <summary>
    ''' Returns chunk iNumLlamada of size iTamano megabytes of the zip named by sIdDescarga, using
    ''' the same iTamano that gave the chunk count. A missing id, or one outside the compression
    ''' folder, returns Nothing with code "1".
    ''' </summary>
    Public Function GetZipDocumento(ByVal sIdDescarga As String, ByVal iTamano As Integer, ByVal iNumLlamada As Integer, ByRef sXmlResponse As String) As Byte()
        'devolver la proporcion de fichero que nos han pedido
        Try


            Dim rutafichero As String
            Dim rutaCarpeta As String
            rutaCarpeta = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPathConcellos")
            rutafichero = Path.Combine(rutaCarpeta, sIdDescarga & ".zip")

            ' sIdDescarga comes from the client, so the containment check rejects ids such as
            ' "..\x" that would resolve outside the compression folder.
            If Not rutafichero = "" AndAlso bRutaDentroDeCarpeta(rutaCarpeta, rutafichero) AndAlso File.Exists(rutafichero) Then

                Dim sBytes As Byte() = ObtenerBytesSegmentoArchivo(rutafichero, iTamano, iNumLlamada)

                sXmlResponse = CrearXmlResponse("0")

                Return sBytes

            Else
                sXmlResponse = CrearXmlResponse("1", "El archivo indicado con el Id de descarga no existe")
                Return Nothing
            End If

        Catch ex As LogSavedException
            ' Here an already-logged exception has its message written again with a zip-download
            ' prefix before it is rethrown.
            LogServer.SaveErrorInLogFile(ex.Message, "Error descargando zip concello:  ")
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, "Error descargando zip concello:")
            Throw New LogSavedException


        Finally


        End Try


    End Function

    ''' <summary>
    ''' GetFullPath resolves ".." before comparing, and the added trailing separator stops a sibling
    ''' such as "C:\Zips2" from matching "C:\Zips". Case is ignored, and an empty or Nothing folder
    ''' means the current directory.
    ''' </summary>
    Private Function bRutaDentroDeCarpeta(ByVal sCarpeta As String, ByVal sRuta As String) As Boolean
        Dim sBase As String = Path.GetFullPath(If(sCarpeta = "", ".", sCarpeta))
        If Not sBase.EndsWith(Path.DirectorySeparatorChar.ToString) Then sBase &= Path.DirectorySeparatorChar
        Return Path.GetFullPath(sRuta).StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Resolves the case code to its id and delegates to the id-based overload. Any exception
    ''' yields False as the return value; a LogSavedException is not logged again, while any other
    ''' is logged first.
    ''' </summary>
    Public Function ConfirmacionDescargaDocumento(ByVal iIdAgente As Integer, ByVal sCodigoExpediente As String, _
                                                  ByVal iIdDocumento As Integer, ByVal sIdDescarga As String, _
                                                  ByRef sXmlResponse As String) As String

        Try
            Dim oExp As New Expediente
            Dim iIdExpediente As Integer = oExp.GetIdExpedienteCodigo(sCodigoExpediente)

            Return ConfirmacionDescargaDocumento(iIdAgente, iIdExpediente, iIdDocumento, sIdDescarga, sXmlResponse)
        Catch ex As LogSavedException
            Return False
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Return False
        End Try
    End Function


End Class
