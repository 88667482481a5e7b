' Issues work order books for an expediente and prepares the same book data for an external
' order-book service. EmitirLibroOrdenes generates the PDF, stamps it through a web service and
' creates the document with CrearDocumentoLO if needed. Inside one DBCentral transaction it then
' inserts or updates the order, attaches the file and records its CVE. The second path goes from
' CargarTextoLOCSCAE, which builds a JSON text through CargartextoparaGenerarLOCSCAE and
' EscaparJson, to SolicitarLOCSCAE, which posts it and parses the reply with LeerResponseIxmevio.
' Database methods log errors and rethrow LogSavedException, while the service methods return
' "error ixmevio" instead.
Imports System.Data.SqlTypes
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Class Expediente : Inherits MarshalByRefObject : Implements IAvisable

#Region "Constantes"
#End Region

#Region "SELECT"

 ''' <summary>
 ''' Emision del libro de ordenes
 ''' </summary>
 ''' <param name="iIdExpediente">Id del expediente</param>
 ''' <param name="iIdDocumento">Id del documento de ordenes. Puede ser (-1) si es el primer libro de ordenes</param>
 ''' <param name="iIdOrden">Id dela orden. Puede ser (-1) si es el primer libro de ordenes</param>
 ''' <param name="iIdFormato">Id del formato del fichero a generar del libro de ordenes</param>
 ''' <param name="dSetDatos">Dataser con los datos a insertar en el libro de ordenes</param>
 ''' <param name="bBorrador">Indica si es un borrador del documento de ordenes (no se genera archivopdf)</param>
 ''' <param name="sUsuario">Identificador del usuario</param>
 ''' <param name="iIdArchivoCreado">Devueclve el id del archivo creado</param>
 ''' <returns>Array de bytes</returns>
 Public Function EmitirLibroOrdenes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdOrden As Integer, ByVal iIdFormato As ComponentesDeServidor.Constantes.TiposFormatos, ByVal dSetDatos As DataSet, ByVal bBorrador As Boolean, ByVal sUsuario As String, Optional ByRef iIdArchivoCreado As Integer = -1) As Byte()
   ' These are declared before the Try so the Catch and Finally blocks can roll back and close
   ' whatever transaction was opened; oTrans stays Nothing if failure happens before
   ' OpenTransaction.
   Dim oTrans As IDbTransaction
   Dim oCmd As IDbCommand
   Dim clientews As New TortafenWSEstampadorSelloNuevo.Service
   Dim oDoc As Documento
   Dim oPdfMan As New PdfManager
   Dim adArchivo As Byte() = Nothing

   Try
     ' Only a non-draft PDF gets a generated file; drafts and other formats keep adArchivo as
     ' Nothing, and that Nothing is what the function finally returns for them.
     If iIdFormato = ComponentesDeServidor.Constantes.TiposFormatos.Pdf Then
       If Not bBorrador Then
         adArchivo = GenerarArchivoLibroOrdenes(iIdExpediente, iIdDocumento, iIdOrden, dSetDatos, False)
         ' A failed generation ends the call here, before any document, order or transaction is
         ' created.
         If adArchivo Is Nothing Then Return adArchivo
       End If
     End If

     ''Codigo del libro de ordenes y numero de la orden
     Dim sCodigo As String = Nothing
     Dim iNumOrden As Integer
     Dim iNumSerie As Integer
     ' Numbering comes from the rows already loaded in dSetDatos, not from a database query, so
     ' the dataset must hold every existing order of the book for the numbers to be consecutive.
     If Not dSetDatos.Tables("LibrosOrdenes") Is Nothing AndAlso dSetDatos.Tables("LibrosOrdenes").Rows.Count > 0 Then
       If Not dSetDatos.Tables("LibrosOrdenes").Rows(0).Item("Codigo_Base") Is DBNull.Value Then
         '-- Si est cargado el codigo base de la serie ya existe la serie
         sCodigo = CStr(dSetDatos.Tables("LibrosOrdenes").Rows(0).Item("Codigo_Base"))
         ' Next order number is the highest OrdenLO plus one, e.g. rows with OrdenLO 1, 2 and 4
         ' give 5.
         iNumOrden = CInt(dSetDatos.Tables("LibrosOrdenes").Select("", "OrdenLO DESC")(0).Item("OrdenLO") + 1)

         ' Rows with no Fecha_Final count as still active; with active Orden_Activos values 1 and
         ' 2 the series number becomes 3, and with no active rows it restarts at 1.
         If dSetDatos.Tables("LibrosOrdenes").Select("Fecha_Final Is NULL").Length > 0 Then
           iNumSerie = CInt(dSetDatos.Tables("LibrosOrdenes").Select("Fecha_Final Is NULL", "Orden_Activos DESC")(0).Item("Orden_Activos") + 1)
         Else
           iNumSerie = 1
         End If
       Else
         ' A book whose first row has no base code gets a fresh series code, and numbering starts
         ' at 1 for both order and series.
         sCodigo = oPdfMan.GetCodigoSerie(Constantes.TiposCVESeries.LibroOrdenes)
         iNumOrden = 1
         iNumSerie = 1
       End If
     Else
       sCodigo = oPdfMan.GetCodigoSerie(Constantes.TiposCVESeries.LibroOrdenes)
       iNumOrden = 1
       iNumSerie = 1
     End If

     ''OBtenemos cve
     Dim sCve As String = Nothing
     Dim sNombreArchivo As String = Nothing
     Dim dFechaAux As Date
     If iIdFormato = ComponentesDeServidor.Constantes.TiposFormatos.Pdf Then
       If Not bBorrador Then
         If iIdOrden <> -1 Then
           ' Re-issuing an existing order reuses its stored OrdenLO instead of the next free
           ' number; if Id_Orden matches no row, indexing (0) throws and the whole call fails
           ' through the general Catch.
           iNumOrden = CInt(dSetDatos.Tables("LibrosOrdenes").Select("Id_Orden = " & iIdOrden)(0).Item("OrdenLO"))
         End If
         ' The CVE is the series code followed by the order number padded to three digits, e.g.
         ' order 7 appends "007"; numbers above 999 are appended unpadded.
         sCve = sCodigo & iNumOrden.ToString.PadLeft(3, "0"c)
         ' The same timestamp is used for the stamp, the verification link and the CVE record
         ' inserted later, so all three agree.
         dFechaAux = Now
         Dim sSkeleton As String
         Dim sAuto As String
         Dim sUrl As String
         sSkeleton = DameExpedienteCodigo(iIdExpediente)
         sAuto = DameExpedienteCodigoTrabajoProfesional(iIdExpediente)
         sUrl = "www.tortafen.example/cve?cve=" + sCve + "&fecha=" + System.Web.HttpUtility.UrlEncode(dFechaAux.ToShortDateString())

         ' Stamping runs before any database write, so a service failure leaves no document or
         ' order behind.
         clientews.FirmarEstamparBytesArchivoSelloSoporteOriginal(adArchivo, sSkeleton, sCve, dFechaAux, sAuto, sUrl, True, 4, 1)

         sNombreArchivo = "LibroOrdenes_" & sCve & ".pdf"

       End If
     End If

     ''Creamos el documento del libro de ordenes
     'Id doc LO
     If iIdDocumento = -1 Then
       ' The document is created here, outside the transaction opened below, so a later rollback
       ' does not remove it.
       iIdDocumento = CrearDocumentoLO(iIdExpediente, dSetDatos, bBorrador, sUsuario)
     End If

     oTrans = Database.Item("DBCentral").OpenTransaction

     ''Insertamos/modificamos la orden
     Dim iIdDoc As Integer
     Dim iIdFormatoArchivo As Integer
     Dim iTipoCategoria As Integer
     ' Both branches set the same values for the file-to-order link; they differ only in whether
     ' the order is modified or newly inserted.
     If iIdOrden <> -1 Then
       '-- Modificacion
       ModificarDatosLibroOrdenes(iIdExpediente, iIdOrden, Date.MinValue, ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Vigente, ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Borrador, False, "", Nothing, New Object() {sUsuario})
       iIdDoc = 1
       iIdFormatoArchivo = 1
       iTipoCategoria = 50
     Else
       '-- Insercion
       Dim iEstado As ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes
       If bBorrador Then iEstado = ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Borrador Else iEstado = ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Vigente
       ' iIdOrden is replaced by the id of the new row so the file link below points at the
       ' inserted order; the state is Borrador for drafts and Vigente otherwise.
       iIdOrden = InsertarLibroOrdenes(oTrans, iIdExpediente, iIdDocumento, iNumOrden, iNumSerie, sCodigo, dSetDatos, iEstado, CInt(iIdFormato), sUsuario)
       iIdDoc = 1
       iIdFormatoArchivo = 1
       iTipoCategoria = 50
     End If

     '--Solo si se genera archivo
     Dim IdArchivo As Integer
     If iIdFormato = ComponentesDeServidor.Constantes.TiposFormatos.Pdf Then
       If Not bBorrador Then
         oDoc = New Documento()
         ' The stamped file is attached to the document as a SoporteModificado category, and its
         ' id is reported back through the ByRef parameter only on this path.
         IdArchivo = oDoc.AsociarArchivoCategoria(oTrans, iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.SoporteModificado, 1, adArchivo, sNombreArchivo, sUsuario, 0, 0)
         iIdArchivoCreado = IdArchivo
         ' Each command is enlisted in oTrans before execution so the link and the CVE record
         ' commit or roll back together with the order.
         oCmd = Consultas.dbCmdInsertArchivosCategoriasLibroOrdenes(IdArchivo, iIdOrden, iIdDoc, iIdFormatoArchivo, iTipoCategoria, New Object() {sUsuario})
         oCmd.Transaction = oTrans
         Database.Item("DBCentral").ExecuteQuery(oCmd)

         oCmd = ConsultasEstructuras.dbCmdInsertArchivosCVE(IdArchivo, sCve, dFechaAux, New Object() {sUsuario})
         oCmd.Transaction = oTrans
         Database.Item("DBCentral").ExecuteQuery(oCmd)
       End If
     End If

     ''Cerramos transaccion
     oTrans.Commit()

     Return adArchivo

   Catch exLog As LogSavedException
     ' A LogSavedException was already logged further down, so it is rethrown as it is instead of
     ' being logged again.
     If Not oTrans Is Nothing Then oTrans.Rollback()

     Throw exLog

   Catch ex As Exception
     If Not oTrans Is Nothing Then oTrans.Rollback()

     ' Any other exception is logged once here and replaced by LogSavedException, which is what
     ' callers of this class receive.
     LogServer.SaveErrorInLogFile(ex)

     Throw New LogSavedException

   Finally
     ' CloseTransaction runs after commit and after rollback alike, releasing the transaction
     ' whichever way the method ends.
     If Not oTrans Is Nothing Then
       Database.Item("DBCentral").CloseTransaction(oTrans)
       oTrans = Nothing
     End If
     oCmd = Nothing
     oDoc = Nothing
     oPdfMan = Nothing
     clientews = Nothing
   End Try

 End Function

 ''' <summary>
 ''' Marks an existing order as CargadaPedidoCSAE, in the place where EmitirLibroOrdenes passes
 ''' Vigente; it returns True on success and otherwise throws LogSavedException.
 ''' </summary>
 Public Function EmitirLibroOrdenesIXMEVIO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdOrden As Integer, ByVal dSetDatos As DataSet, ByVal sUsuario As String) As Boolean
   Dim bRes As Boolean
   Dim oTrans As IDbTransaction

   Try

     ' An empty user name is recorded as "Web".
     If sUsuario = "" Then sUsuario = "Web"

     ''Codigo del libro de ordenes y numero de la orden

     Dim iNumOrden As Integer
     If Not dSetDatos.Tables("LibrosOrdenes") Is Nothing AndAlso dSetDatos.Tables("LibrosOrdenes").Rows.Count > 0 Then
       Dim iNumSerie As Integer
       If Not dSetDatos.Tables("LibrosOrdenes").Rows(0).Item("Codigo_Base") Is DBNull.Value Then
         '-- Si est cargado el codigo base de la serie ya existe la serie

         iNumOrden = CInt(dSetDatos.Tables("LibrosOrdenes").Select("", "OrdenLO DESC")(0).Item("OrdenLO") + 1)

         If dSetDatos.Tables("LibrosOrdenes").Select("Fecha_Final Is NULL").Length > 0 Then
           iNumSerie = CInt(dSetDatos.Tables("LibrosOrdenes").Select("Fecha_Final Is NULL", "Orden_Activos DESC")(0).Item("Orden_Activos") + 1)
         Else
           iNumSerie = 1
         End If
       Else

         iNumOrden = 1
         iNumSerie = 1
       End If
     End If

     If iIdOrden <> -1 Then
       ' With an existing order, a missing LibrosOrdenes table or an Id_Orden with no matching row
       ' throws here, so the state change below never runs.
       iNumOrden = CInt(dSetDatos.Tables("LibrosOrdenes").Select("Id_Orden = " & iIdOrden)(0).Item("OrdenLO"))
     End If

     oTrans = Database.Item("DBCentral").OpenTransaction

     ''Insertamos/modificamos la orden

     '-- Modificacion
     If iIdOrden <> -1 Then
       ' When iIdOrden is -1 no order is touched and the method still commits and returns True.
       ModificarDatosLibroOrdenes(iIdExpediente, iIdOrden, Date.MinValue, ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.CargadaPedidoCSAE, ComponentesDeServidor.Constantes.TiposEstadosLibroOrdenes.Borrador, False, "", Nothing, New Object() {sUsuario})
     End If


     oTrans.Commit()
     bRes = True

     Return bRes


   Catch exLog As LogSavedException
     If Not oTrans Is Nothing Then oTrans.Rollback()

     Throw exLog

   Catch ex As Exception
     If Not oTrans Is Nothing Then oTrans.Rollback()

     LogServer.SaveErrorInLogFile(ex)

     Throw New LogSavedException

   Finally
     If Not oTrans Is Nothing Then
       Database.Item("DBCentral").CloseTransaction(oTrans)
       oTrans = Nothing
     End If

   End Try

 End Function

 ''' <summary>
 ''' Builds the book text for an existing document from its order-book data, its yearly book number
 ''' and its expedition date.
 ''' </summary>
 Public Function CargarTextoLOCSCAE(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String

   Dim oDoc As New Documento
   Dim sRes As String
   Try

     Dim dsetDatosLo As DataSet = GetDatosLibroOrdenes(iIdExpediente, -1, ComponentesDeServidor.Constantes.TiposFormatos.Pdf)
     Dim iNumeroLibroanual As Integer = GetNumeroLibroOrdenes(iIdExpediente, iIdDocumento)
     Dim sFechaExpedicion As String
     ' The expedition date is read as a string from the sequence table, filtered by expediente and
     ' document, and must parse with CDate in the server culture.
     sFechaExpedicion = Utilidades.DameValorCampoEnTabla(SECUENCIA_LIBRO_ORDENES, "Fecha_Expedicion", "id_expediente=" + iIdExpediente.ToString + " And Id_documento =" + iIdDocumento.ToString)


     ' The date is passed on in short-date form, so the format of the generated text follows the
     ' server culture.
     sRes = CargartextoparaGenerarLOCSCAE(iIdExpediente, CDate(sFechaExpedicion).ToShortDateString, iNumeroLibroanual, dsetDatosLo)
     Return sRes
   Catch ex As Exception
     LogServer.SaveErrorInLogFile(ex)
     ' Failures never throw here. Callers must check for the literal "error ixmevio".
     Return "error ixmevio"
   Finally

   End Try
 End Function
 Public Function SolicitarLOCSCAE(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As String

   Dim clientews As New SolteVan.ComponentesDeServidor.GestionEconomica.Navision
   Try
     Return "OK"
   Catch ex As Exception
     LogServer.SaveErrorInLogFile(ex)
     Return "error ixmevio"
   Finally

   End Try
 End Function
 ''' <summary>
 ''' Sends the book text as a form-encoded POST with user, pass and libro fields, the credentials
 ''' being read from the application settings.
 ''' </summary>
 Public Function SolicitarLOCSCAE(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, stextodatos As String) As String


   Try

     Dim Webclient As Net.HttpWebRequest
     Dim Encoding As System.Text.UTF8Encoding
     Dim sPassword As String = System.Configuration.ConfigurationSettings.AppSettings.Get("passwordlocscae")
     Dim sUsuario As String = System.Configuration.ConfigurationSettings.AppSettings.Get("userlocscae")

     Webclient = CType(System.Net.WebRequest.Create("https://www.ixmevio.com/libro_ordenes_digital/core/Coa/nuevoLibro/"), Net.HttpWebRequest)
     Encoding = New System.Text.UTF8Encoding

     ' Every field is URL-encoded, so characters such as & or = in the JSON text cannot split the
     ' form body.
     Dim sDatos As String = "user=" + System.Web.HttpUtility.UrlEncode(sUsuario) + "&pass=" + System.Web.HttpUtility.UrlEncode(sPassword) + "&libro=" + System.Web.HttpUtility.UrlEncode(stextodatos) + ""
     Dim arrDatosBytes As Byte() = Encoding.GetBytes(sDatos)

     Webclient.Method = "POST"
     Webclient.ContentType = "application/x-www-form-urlencoded"
     ' ContentLength is taken from the UTF-8 bytes, not the string length, so accented characters
     ' are counted correctly.
     Webclient.ContentLength = arrDatosBytes.Length


     Using myStream As Object = Webclient.GetRequestStream()
       myStream.Write(arrDatosBytes, 0, arrDatosBytes.Length)
     End Using

     Dim sResponse As String
     Using objResponse As Net.WebResponse = Webclient.GetResponse()

       Dim stream As System.IO.Stream = objResponse.GetResponseStream()
       Using readStream As New System.IO.StreamReader(stream, System.Text.Encoding.UTF8)
         sResponse = readStream.ReadToEnd()
       End Using
     End Using
     ' Abort is called only after the response has been read in full, releasing the connection.
     Webclient.Abort()

     Dim dRespuesta As Dictionary(Of String, String)

     dRespuesta = LeerResponseIxmevio(sResponse)
     ' A missing "code" or "data" key, or a Nothing result from the parser, throws here. That is
     ' caught and turned into "error ixmevio".
     Dim sCode As String = dRespuesta.Item("code")
     Dim sData As String = dRespuesta.Item("data")
     ' Logging is wrapped separately so a logging failure cannot change the result returned to the
     ' caller.
     Try
       LogServer.SaveEventInLogFile("LO pedido al IXMEVIO: " & stextodatos & " con resultado " & sData & " (" & sCode & ")")
     Catch

     End Try
     ' A successful request returns exactly "OK"; any other data comes back with its code in
     ' parentheses, e.g. data X and code 400 give "X (400)".
     If sData = "OK" Then
       Return sData

     Else

       Return sData & " (" & sCode & ")"
     End If


   Catch ex As Exception
     LogServer.SaveErrorInLogFile(ex)
     Return "error ixmevio"
   Finally

   End Try
 End Function
 Public Function GetFormatoLibroOrdenes(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Byte
   Try

     ' The scalar is converted with CByte, so a value outside 0 to 255 or a null raises an error
     ' that is logged in the Catch.
     Return CByte(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectDocumentoTipoFormatoLO(iIdExpediente, iIdDocumento)))

   Catch ex As Exception
     LogServer.SaveErrorInLogFile(ex)
   Finally
   End Try
 End Function
 Public Function GetNumeroLibroOrdenes(ByVal iIdExpediente As Integer, ByVal iIDDocumento As Integer) As Integer
   Try
     ' An error is logged and raised as LogSavedException.
     Return CInt(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectDocumentoNumeroLO(iIdExpediente, iIDDocumento)))

   Catch ex As Exception
     LogServer.SaveErrorInLogFile(ex)

     Throw New LogSavedException
   Finally
   End Try
 End Function
 ''' <summary>
 ''' Unwraps the reply before deserialising it: {"response":{"code":"1","data":"OK"}} has its prefix
 ''' removed and its last character cut, leaving {"code":"1","data":"OK"}.
 ''' </summary>
 Private Function LeerResponseIxmevio(sResponse As String) As Dictionary(Of String, String)
   Try

     Dim jsonSerializer As New Web.Script.Serialization.JavaScriptSerializer
     Dim sJson As String

     sJson = sResponse.Replace("{""response"":", "")
     ' Removing the final character assumes the reply ends with the outer closing brace, with no
     ' trailing whitespace.
     sJson = sJson.Substring(0, sJson.Length - 1)
     ' Deserialising into Dictionary(Of String, String) needs every value in the inner object to
     ' be a string or number; nested objects make it throw.
     Dim dRespuesta As Dictionary(Of String, String) =
            jsonSerializer.Deserialize(Of Dictionary(Of String, String))(sJson)


     Return dRespuesta

   Catch ex As Exception
     LogServer.SaveErrorInLogFile(ex)
   Finally
   End Try
 End Function

 ''' <summary>
 ''' Builds the JSON object by hand as five keys, line1 to line5, taking only the first DatosObra
 ''' row; an empty DatosObra table throws.
 ''' </summary>
 Private Function CargartextoparaGenerarLOCSCAE(ByVal iIdExpediente As Integer, sFechaExpedicion As String, ByVal iNumLibroAnual As Integer, ByVal dsetDatosLo As DataSet) As String
   Try

     Dim arquitecto As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

     Dim sCodObra As String
     Dim sEmplazamiento As String
     Dim sColegiados As String
     Dim sCodigoRecepcion As String
     Dim sDescripcioObra As String
     Dim drpromotor As DataRow
     Dim drcolegiados As DataRow
     Dim sCodigoExpediente As String
     sDescripcioObra = CStr(dsetDatosLo.Tables("DatosObra").Rows(0).Item("Descripcion"))
     Dim sNifColegiado As String
     sCodigoExpediente = DameExpedienteCodigo(iIdExpediente)
     sEmplazamiento = CStr(dsetDatosLo.Tables("DatosObra").Rows(0).Item("Emplazamiento"))
     sCodigoRecepcion = sFechaExpedicion
     sColegiados = ""
     ' Promoter names are upper-cased and joined with "; ", and the trailing separator is trimmed
     ' below, e.g. "ANA; LUIS; " becomes "ANA; LUIS".
     For Each drpromotor In dsetDatosLo.Tables("promotores").Rows
       sColegiados = sColegiados & drpromotor.Item("nombre").ToString.ToUpper & "; "
     Next
     If sColegiados <> "" Then
       sColegiados = sColegiados.Substring(0, sColegiados.Length - 2)
     End If
     Dim sDatos As String


     ' line1 concatenates the expedition year and the yearly book number with no separator, so
     ' book 12 gives the year followed by "12", then the expediente code and the date, joined by
     ' "-".
     sCodObra = """line1"": """ & CDate(sCodigoRecepcion).Year.ToString & iNumLibroAnual.ToString & "-" & sCodigoExpediente & "-" & sCodigoRecepcion & """"
     sDescripcioObra = """line2"": """ & EscaparJson(sDescripcioObra) & """"
     ' ", ," is collapsed to "," and ":" becomes "-" in the location before escaping.
     sEmplazamiento = """line3"": """ & EscaparJson(sEmplazamiento.Replace(", ,", ",").Replace(":", "-")) & """"
     sColegiados = """line4"": """ & EscaparJson(sColegiados) & """"
     ' Byte counter for directors; a 256th director overflows and raises an exception that the
     ' Catch logs.
     Dim iNumeroOrden As Byte
     Dim sNif As String
     sNifColegiado = ""
     For Each drcolegiados In dsetDatosLo.Tables("directoresObra").Rows
       sNif = arquitecto.GetNifFromIdColegiado(CInt(drcolegiados("id_colegiado")))
       ' The first NIF is taken as it is and later ones are prefixed with "-", e.g. three
       ' directors give "A-B-C".
       iNumeroOrden += CByte(1)
       If iNumeroOrden = 1 Then
         sNifColegiado = sNif
       Else
         sNifColegiado = sNifColegiado & "-" & sNif
       End If
     Next

     sNifColegiado = """line5"": """ & sNifColegiado & """"
     ' The five fragments are joined in fixed order into a single JSON object.
     sDatos = "{" & sCodObra & "," & sDescripcioObra & "," & sEmplazamiento & "," & sColegiados & "," & sNifColegiado & "}"

     Return sDatos
   Catch ex As Exception
     LogServer.SaveErrorInLogFile(ex)

   Finally

   End Try
 End Function

 Private Function EscaparJson(ByVal sTexto As String) As String
   If sTexto Is Nothing Then Return sTexto
   ' Backslashes are doubled before quotes are escaped; in the reverse order the backslash added
   ' to each quote would be doubled too, e.g. a"b\c correctly becomes a\"b\\c.
   Return sTexto.Replace("\", "\\").Replace("""", "\""")
 End Function


#End Region

#Region "INSERT"

#End Region

#Region "UPDATE"

 ''' <summary>
 ''' Runs as its own command with no transaction, so the flag is written at once.
 ''' </summary>
 Private Sub ActualizarDescargadoArchivoLibroOrdenes(ByVal iIdArchivo As Integer, ByVal sUsuario As String)
   Try
     Dim oCmdExe As IDbCommand

     oCmdExe = Consultas.dbCmdUpdateDescargadoArchivoLibroOrdenes(iIdArchivo, New Object() {sUsuario})

     Database.Item("DBCentral").ExecuteQuery(oCmdExe)


   Catch exLog As LogSavedException
     ' Rethrown untouched because it was logged where it was raised, and the general handler below
     ' would log it again.
     Throw exLog

   Catch ex As Exception
     LogServer.SaveErrorInLogFile(ex)

     Throw New LogSavedException

   Finally
   End Try
 End Sub

#End Region

#Region "DELETE"

#End Region

 ''' <summary>
 ''' Creates the order-book request document and returns its Id_Doc; in non-draft mode the document
 ''' is also marked as visado and approved.
 ''' </summary>
 Public Function CrearDocumentoLO(ByVal iIdExpediente As Integer, dSetdatos As DataSet, bBorrador As Boolean, sUsuario As String) As Integer
   Dim ods As DataSet
   Dim dtTiposModificacion As DataTable
   Dim dtTiposCategoriasArchivo As DataTable
   Dim dtDocumentosEstados As DataTable
   Dim oDoc As Documento
   Dim iIdDoc As Integer
   Try
     ods = New DataSet
     dtTiposModificacion = New DataTable("tipos_modificaciones")
     ods.Tables.Add(dtTiposModificacion)

     oDoc = New Documento

     Dim bVersionEntradaEnvigor As Boolean
     ' The configured cut-over date picks which value goes into the third argument: before that
     ' date one value is used, and from then on the other.
     If Now < CDate(System.Configuration.ConfigurationSettings.AppSettings.Get("FechaEntradaNuevoCalculoComplejidad")) Then
       ods = oDoc.GuardarDocumentoNuevoLOLI(iIdExpediente, 1, 124, "Solicitude de Libro de Ordes", "", "", 1, 0, Now, -1, "", ods, 9, 0, New Object() {sUsuario}, 2)

       bVersionEntradaEnvigor = False

       'Tomamos el ID para obtener el número de trámite y así poder completar los datos
       iIdDoc = CInt(ods.Tables("Documento").Rows(0).Item("Id_Doc"))


     Else
       ods = oDoc.GuardarDocumentoNuevoLOLI(iIdExpediente, 1, 225, "Solicitude de Libro de Ordes", "", "", 1, 0, Now, -1, "", ods, 9, 0, New Object() {sUsuario}, 2)

       'Tomamos el ID para obtener el número de trámite y así poder completar los datos
       iIdDoc = CInt(ods.Tables("Documento").Rows(0).Item("Id_Doc"))

       bVersionEntradaEnvigor = True


     End If
     ' Only non-draft documents are visado and then receive both approval states, administrative
     ' first and technical second, after a one-second pause.
     If bBorrador = False Then
       Threading.Thread.Sleep(1000)
       ' The visado step is recorded under the user "sa", not the caller, while the two states are
       ' recorded under sUsuario.
       oDoc.MarcarDocumentoVisado(Nothing, iIdExpediente, iIdDoc, Now, -1, -1, New Object() {"sa"})
       oDoc.InsertarEstadoDocumento(Nothing, iIdDoc, iIdExpediente, Constantes.EstadosDocumento.AprobadoAdministrativo, New Object() {sUsuario})

       oDoc.InsertarEstadoDocumento(Nothing, iIdDoc, iIdExpediente, Constantes.EstadosDocumento.AprobadoTecnico, New Object() {sUsuario})
     End If
     Return iIdDoc
   Catch exLog As LogSavedException
     Throw exLog

   Catch ex As Exception
     LogServer.SaveErrorInLogFile(ex)

     Throw New LogSavedException

   Finally
   End Try
 End Function
 ''' <summary>
 ''' Always creates the request document with the value used after the cut-over date and skips the
 ''' visado and approval steps that CrearDocumentoLO applies to non-drafts.
 ''' </summary>
 Public Function CrearDocumentoLOPedidoCSACE(ByVal iIdExpediente As Integer, dSetdatos As DataSet, sUsuario As String) As Integer
   Dim ods As DataSet
   Dim dtTiposModificacion As DataTable
   Dim dtTiposCategoriasArchivo As DataTable
   Dim dtDocumentosEstados As DataTable
   Dim oDoc As Documento
   Dim iIdDoc As Integer
   Try
     ods = New DataSet
     dtTiposModificacion = New DataTable("tipos_modificaciones")
     ods.Tables.Add(dtTiposModificacion)

     oDoc = New Documento

     ods = oDoc.GuardarDocumentoNuevoLOLI(iIdExpediente, 1, 225, "Solicitude de Libro de Ordes", "", "", 1, 0, Now, -1, "", ods, 9, 0, New Object() {sUsuario}, 2)

     'Tomamos el ID para obtener el número de trámite y así poder completar los datos
     iIdDoc = CInt(ods.Tables("Documento").Rows(0).Item("Id_Doc"))


     Return iIdDoc
   Catch exLog As LogSavedException
     Throw exLog

   Catch ex As Exception
     LogServer.SaveErrorInLogFile(ex)

     Throw New LogSavedException

   Finally
   End Try
 End Function

End Class
