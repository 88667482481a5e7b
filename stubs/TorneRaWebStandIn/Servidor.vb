' Stands in for the web host of the college's web services behind 020's proxies (ServicioWebTortafen and
' MejoraServicioWebTortafen, SOAP 1.1 document/literal over HTTP) and for the web folder that serves TorneRa's version
' files. It listens on this machine only. It is the host and nothing more: Ejecutar / EjecutarConAutentificacion
' (Clase, Metodo, Parametros) creates the named class of the server components (the SolteVan.ComponentesDeServidor.*
' and Generic assemblies beside it, whose DBCentral its App.config points at |DataDirectory|\Servidor.mdf, the folder
' of the server database given) and runs the named method with the parameters; the result (compressed for the
' authenticated calls) or the fault goes back. The files of WSE's calls travel as the WSE2 stand-in carries them
' (Microsoft.Web.Services2.RequestSoapContext / ResponseSoapContext). SincroFechaHora answers the server's time,
' GetDatosCatastro the land registry's data of a reference (013 EntidadGenerica.GetDatosCatastro).
' The college's WCF file service (SOAPAction http://tempuri.org/IService/...) is ServicioFicheros.
' Any other GET is a file of the web folder (Default.xml for a folder). The server components' folders (its App.config) are
' beside the server database. Usage:
'   TorneRaWebStandIn.exe servir <prefijo http> <carpeta web> <carpeta>/Servidor.mdf <schema/Servidor.sql>
'   TorneRaWebStandIn.exe crear-base <fichero> <script> (jet|sqlserver)
Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports Generic.ServiceComponents
Imports Microsoft.Web.Services2

Public Module Servidor

    Private Const SOAP_ENV As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const XSI As String = "http://www.w3.org/2001/XMLSchema-instance"
    Private Const XSD As String = "http://www.w3.org/2001/XMLSchema"

    Private m_sCarpetaWeb As String
    Private m_sBaseServidor As String
    Private m_oEnsamblados As List(Of Assembly)
    ''' <summary>The ByRef parameters of the operation answered, which follow its result.</summary>
    Private m_oSalidas As New Dictionary(Of String, String)

    Public Function Main(ByVal args() As String) As Integer
        If args.Length >= 3 AndAlso args(0) = "crear-base" Then
            CrearBase(args(1), args(2), If(args.Length > 3, args(3), "jet"))
            Return 0
        End If
        If args.Length < 5 OrElse args(0) <> "servir" Then
            Console.Error.WriteLine("TorneRaWebStandIn servir <prefijo> <carpeta web> <base servidor> <Servidor.sql> | crear-base <fichero> <script> [jet|sqlserver]")
            Return 2
        End If
        m_sCarpetaWeb = args(2)
        m_sBaseServidor = args(3)
        If Not File.Exists(m_sBaseServidor) Then CrearBase(m_sBaseServidor, args(4), "sqlserver")
        m_sCarpetaWeb = Path.GetFullPath(m_sCarpetaWeb)
        AppDomain.CurrentDomain.SetData("DataDirectory", Path.GetDirectoryName(Path.GetFullPath(m_sBaseServidor)))
        Dim oListener As New HttpListener()
        oListener.Prefixes.Add(args(1))
        oListener.Start()
        Hilos.Arrancar(m_sBaseServidor)
        Console.WriteLine("TorneRaWebStandIn escuchando en " & args(1))
        Do
            Dim oContexto As HttpListenerContext = oListener.GetContext()
            Try
                Atender(oContexto)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                Try
                    Responder(oContexto, 500, "text/xml; charset=utf-8", Fallo(ex.Message))
                Catch
                End Try
            End Try
        Loop
    End Function

    ''' <summary>Runs each statement of the script (those ending with ';' at the end of a line) on a new file.</summary>
    Public Sub CrearBase(ByVal sFichero As String, ByVal sScript As String, ByVal sDialecto As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(sFichero)))
        Using oConexion As IDbConnection = AbrirBase(sFichero, sDialecto)
            Dim sSentencia As New StringBuilder()
            For Each sLinea As String In File.ReadAllText(sScript).Split(New String() {vbLf}, StringSplitOptions.None)
                If sLinea.TrimStart().StartsWith("--") Then Continue For
                sSentencia.AppendLine(sLinea)
                If sLinea.TrimEnd().EndsWith(";") Then
                    Using oCmd As IDbCommand = oConexion.CreateCommand()
                        oCmd.CommandText = sSentencia.ToString().TrimEnd().TrimEnd(";"c)
                        oCmd.ExecuteNonQuery()
                    End Using
                    sSentencia.Clear()
                End If
            Next
        End Using
    End Sub

    Private Function AbrirBase(ByVal sFichero As String, ByVal sDialecto As String) As IDbConnection
        Dim oConexion As IDbConnection
        If sDialecto = "sqlserver" Then
            oConexion = DbStandIn.SqlServerFactory.Instance.CreateConnection()
            oConexion.ConnectionString = "Data Source=localhost;AttachDbFilename=" & Path.GetFullPath(sFichero) & ";Integrated Security=True"
        Else
            oConexion = DbStandIn.JetFactory.Instance.CreateConnection()
            oConexion.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.GetFullPath(sFichero)
        End If
        oConexion.Open()
        Return oConexion
    End Function

    Private Sub Atender(ByVal oContexto As HttpListenerContext)
        Dim oPeticion As HttpListenerRequest = oContexto.Request
        If oPeticion.HttpMethod = "GET" Then
            Dim sFichero As String = Path.Combine(m_sCarpetaWeb, Path.GetFileName(Uri.UnescapeDataString(oPeticion.Url.AbsolutePath)))
            ' A folder's address serves its default document: the manifest of the newest version (UrlUpdater).
            If oPeticion.Url.AbsolutePath.EndsWith("/") Then sFichero = Path.Combine(m_sCarpetaWeb, "Default.xml")
            If File.Exists(sFichero) Then
                Responder(oContexto, 200, "text/xml; charset=utf-8", File.ReadAllBytes(sFichero))
            Else
                Responder(oContexto, 404, "text/plain", Encoding.UTF8.GetBytes("No encontrado"))
            End If
            Return
        End If
        Dim oSobre As New XmlDocument()
        Using oLector As New StreamReader(oPeticion.InputStream, Encoding.UTF8)
            oSobre.LoadXml(oLector.ReadToEnd())
        End Using
        If ServicioFicheros.EsOperacion(oPeticion.Headers("SOAPAction")) Then
            Responder(oContexto, 200, "text/xml; charset=utf-8", ServicioFicheros.Operar(oPeticion.Headers("SOAPAction"), oSobre))
            Return
        End If
        Dim oNs As New XmlNamespaceManager(oSobre.NameTable)
        oNs.AddNamespace("soap", SOAP_ENV)
        RequestSoapContext.Current.Attachments.Clear()
        ResponseSoapContext.Current.Attachments.Clear()
        Adjuntos.Leer(oSobre, RequestSoapContext.Current.Attachments)
        Dim oOperacion As XmlElement = CType(oSobre.SelectSingleNode("/soap:Envelope/soap:Body/*", oNs), XmlElement)
        m_oSalidas.Clear()
        Dim oResultado As Object = Operar(oOperacion)
        Responder(oContexto, 200, "text/xml; charset=utf-8", Respuesta(oOperacion.LocalName, oOperacion.NamespaceURI, oResultado))
    End Sub

    ''' <summary>The work of one operation of the service.</summary>
    Private Function Operar(ByVal oOperacion As XmlElement) As Object
        Select Case oOperacion.LocalName
            Case "SincroFechaHora"
                ' The client takes a reply not starting with "<" as a failed connection.
                Return "<FechaHora>" & Now.ToString("yyyy-MM-ddTHH:mm:ss") & "</FechaHora>"
            Case "Ejecutar", "EjecutarConAutentificacion", "EjecutarConAutentificación"
                Dim sClase As String = Hijo(oOperacion, "Clase").InnerText
                Dim sMetodo As String = Hijo(oOperacion, "Metodo").InnerText
                Dim oParametros As New List(Of Object)
                Dim oLista As XmlElement = Hijo(oOperacion, "Parametros")
                If oLista IsNot Nothing Then
                    For Each oValor As XmlElement In oLista.ChildNodes.OfType(Of XmlElement)()
                        oParametros.Add(Valor(oValor))
                    Next
                End If
                Console.WriteLine(sClase & "." & sMetodo)
                Dim oResultado As Object = Invocar(sClase, sMetodo, oParametros.ToArray())
                If TypeOf oResultado Is DataSet Then oResultado = XmlUtils.GetXmlDataAndSchemaFromDataset(CType(oResultado, DataSet))
                ' The authenticated calls answer their text compressed (the client unzips it).
                If oOperacion.LocalName <> "Ejecutar" Then oResultado = SolteVan.ComponentesDeServidor.Utilidades.zip_Response(CStr(oResultado))
                Return oResultado
            Case "GetDatosCatastro"
                ' The land registry's data of a reference, as the server's components give it (013 EntidadGenerica, on the
                ' registry's stand-in that this host starts); its ByRef sError follows the result.
                Dim aoParametros() As Object = {Hijo(oOperacion, "sReferenciaCatastral").InnerText, CInt(Hijo(oOperacion, "iIdIdioma").InnerText), ""}
                Dim oEntidad As Type = TipoDeServidor("EntidadGenerica")
                Dim oResultado As Object = oEntidad.GetMethod("GetDatosCatastro").Invoke(Activator.CreateInstance(oEntidad), aoParametros)
                m_oSalidas("sError") = CStr(aoParametros(2))
                Return oResultado
            Case Else
                Throw New NotSupportedException("Operación no atendida: " & oOperacion.LocalName)
        End Select
    End Function

    ''' <summary>
    ''' Creates the named class of the server components and runs the named method in it with the parameters: the
    ''' overload whose parameters take the values given (a ParamArray takes the rest).
    ''' </summary>
    Private Function Invocar(ByVal sClase As String, ByVal sMetodo As String, ByVal aoParametros() As Object) As Object
        Dim oTipo As Type = TipoDeServidor(sClase)
        Dim oInstancia As Object = Activator.CreateInstance(oTipo)
        For Each oMetodo As MethodInfo In oTipo.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
            If Not String.Equals(oMetodo.Name, sMetodo, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim aoValores() As Object = Argumentos(oMetodo.GetParameters(), aoParametros)
            If aoValores Is Nothing Then Continue For
            Try
                Return oMetodo.Invoke(If(oMetodo.IsStatic, Nothing, oInstancia), aoValores)
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        Next
        Throw New MissingMethodException(oTipo.FullName, sMetodo)
    End Function

    ''' <summary>The values converted to the method's parameters, or Nothing when they don't fit.</summary>
    Private Function Argumentos(ByVal aoDeclarados() As ParameterInfo, ByVal aoParametros() As Object) As Object()
        Dim bParamArray As Boolean = aoDeclarados.Length > 0 AndAlso aoDeclarados(aoDeclarados.Length - 1).IsDefined(GetType(ParamArrayAttribute), False)
        Dim iFijos As Integer = If(bParamArray, aoDeclarados.Length - 1, aoDeclarados.Length)
        If aoParametros.Length < iFijos AndAlso Not aoDeclarados.Skip(aoParametros.Length).Take(iFijos - aoParametros.Length).All(Function(p) p.IsOptional) Then Return Nothing
        If Not bParamArray AndAlso aoParametros.Length > iFijos Then Return Nothing
        Dim aoValores(aoDeclarados.Length - 1) As Object
        Try
            For i As Integer = 0 To aoDeclarados.Length - 1
                Dim oTipo As Type = aoDeclarados(i).ParameterType
                If oTipo.IsByRef Then oTipo = oTipo.GetElementType()
                If bParamArray AndAlso i = aoDeclarados.Length - 1 Then
                    Dim oElemento As Type = oTipo.GetElementType()
                    Dim oResto As Array = Array.CreateInstance(oElemento, Math.Max(0, aoParametros.Length - iFijos))
                    For j As Integer = 0 To oResto.Length - 1
                        oResto.SetValue(Convertir(aoParametros(iFijos + j), oElemento), j)
                    Next
                    aoValores(i) = oResto
                ElseIf i >= aoParametros.Length Then
                    aoValores(i) = aoDeclarados(i).DefaultValue
                Else
                    aoValores(i) = Convertir(aoParametros(i), oTipo)
                End If
            Next
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
            Return Nothing
        End Try
        Return aoValores
    End Function

    Private Function Convertir(ByVal oValor As Object, ByVal oTipo As Type) As Object
        If oValor Is Nothing Then
            If oTipo.IsValueType Then Return Activator.CreateInstance(oTipo)
            Return Nothing
        End If
        If oTipo.IsInstanceOfType(oValor) Then Return oValor
        If oTipo Is GetType(DataSet) AndAlso TypeOf oValor Is String Then Return XmlUtils.GetDataSetFromXmlString(CStr(oValor))
        If oTipo.IsArray OrElse TypeOf oValor Is Array Then Throw New InvalidCastException()
        If oTipo.IsEnum Then Return [Enum].ToObject(oTipo, CLng(oValor))
        Return CTypeDynamic(oValor, oTipo)
    End Function

    ''' <summary>The public class of that name in the server components' assemblies (those beside this program).</summary>
    Private Function TipoDeServidor(ByVal sClase As String) As Type
        If m_oEnsamblados Is Nothing Then
            m_oEnsamblados = New List(Of Assembly)
            For Each sDll As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
                Dim sNombre As String = Path.GetFileNameWithoutExtension(sDll)
                If sNombre.StartsWith("SolteVan.ComponentesDeServidor") OrElse sNombre.StartsWith("Generic") Then m_oEnsamblados.Add(Assembly.LoadFrom(sDll))
            Next
        End If
        For Each oEnsamblado As Assembly In m_oEnsamblados
            For Each oTipo As Type In oEnsamblado.GetExportedTypes()
                If oTipo.Name = sClase AndAlso oTipo.IsClass AndAlso Not oTipo.IsAbstract Then Return oTipo
            Next
        Next
        Throw New TypeLoadException("Clase no encontrada en los componentes de servidor: " & sClase)
    End Function

    Private Function Hijo(ByVal oPadre As XmlElement, ByVal sNombre As String) As XmlElement
        For Each oNodo As XmlNode In oPadre.ChildNodes
            If TypeOf oNodo Is XmlElement AndAlso oNodo.LocalName = sNombre Then Return CType(oNodo, XmlElement)
        Next
        Return Nothing
    End Function

    ''' <summary>A value of an object array (xsi:type names its XML Schema type).</summary>
    Private Function Valor(ByVal oValor As XmlElement) As Object
        If oValor.GetAttribute("nil", XSI) = "true" Then Return Nothing
        Dim sTipo As String = oValor.GetAttribute("type", XSI)
        sTipo = sTipo.Substring(sTipo.IndexOf(":"c) + 1)
        Select Case sTipo
            Case "int", "short", "long" : Return CLng(oValor.InnerText)
            Case "boolean" : Return XmlConvert.ToBoolean(oValor.InnerText)
            Case "dateTime" : Return XmlConvert.ToDateTime(oValor.InnerText, XmlDateTimeSerializationMode.Local)
            Case "base64Binary" : Return Convert.FromBase64String(oValor.InnerText)
            Case "ArrayOfAnyType" : Return oValor.ChildNodes.OfType(Of XmlElement)().Select(Function(o) Valor(o)).ToArray()
            Case "double", "decimal" : Return XmlConvert.ToDouble(oValor.InnerText)
            Case Else : Return oValor.InnerText
        End Select
    End Function

    ''' <summary>The SOAP response: the result with its XML Schema type, and the server's attachments in the header.</summary>
    Private Function Respuesta(ByVal sOperacion As String, ByVal sNamespace As String, ByVal oResultado As Object) As Byte()
        Using oMemoria As New MemoryStream()
            Using oEscritor As XmlWriter = XmlWriter.Create(oMemoria, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
                oEscritor.WriteStartDocument()
                oEscritor.WriteStartElement("soap", "Envelope", SOAP_ENV)
                oEscritor.WriteAttributeString("xmlns", "xsi", Nothing, XSI)
                oEscritor.WriteAttributeString("xmlns", "xsd", Nothing, XSD)
                If ResponseSoapContext.Current.Attachments.Count > 0 Then
                    oEscritor.WriteStartElement("soap", "Header", SOAP_ENV)
                    Adjuntos.Escribir(oEscritor, ResponseSoapContext.Current.Attachments)
                    oEscritor.WriteEndElement()
                End If
                oEscritor.WriteStartElement("soap", "Body", SOAP_ENV)
                oEscritor.WriteStartElement(sOperacion & "Response", sNamespace)
                oEscritor.WriteStartElement(sOperacion & "Result", sNamespace)
                EscribirValor(oEscritor, oResultado)
                oEscritor.WriteEndElement()
                For Each oSalida As KeyValuePair(Of String, String) In m_oSalidas
                    oEscritor.WriteElementString(oSalida.Key, sNamespace, oSalida.Value)
                Next
                oEscritor.WriteEndDocument()
            End Using
            Return oMemoria.ToArray()
        End Using
    End Function

    Private Sub EscribirValor(ByVal oEscritor As XmlWriter, ByVal oValor As Object)
        If oValor Is Nothing Then
            oEscritor.WriteAttributeString("nil", XSI, "true")
        ElseIf TypeOf oValor Is DataSet Then
            ' Its schema and its rows (a diffgram), as a web service's DataSet travels.
            CType(oValor, Serialization.IXmlSerializable).WriteXml(oEscritor)
        ElseIf TypeOf oValor Is Byte() Then
            oEscritor.WriteAttributeString("type", XSI, "xsd:base64Binary")
            oEscritor.WriteBase64(CType(oValor, Byte()), 0, CType(oValor, Byte()).Length)
        ElseIf TypeOf oValor Is Boolean Then
            oEscritor.WriteAttributeString("type", XSI, "xsd:boolean")
            oEscritor.WriteString(XmlConvert.ToString(CBool(oValor)))
        ElseIf TypeOf oValor Is Integer OrElse TypeOf oValor Is Short OrElse TypeOf oValor Is Byte Then
            oEscritor.WriteAttributeString("type", XSI, "xsd:int")
            oEscritor.WriteString(CStr(oValor))
        ElseIf TypeOf oValor Is Long Then
            oEscritor.WriteAttributeString("type", XSI, "xsd:long")
            oEscritor.WriteString(CStr(oValor))
        ElseIf TypeOf oValor Is Double OrElse TypeOf oValor Is Decimal OrElse TypeOf oValor Is Single Then
            oEscritor.WriteAttributeString("type", XSI, "xsd:double")
            oEscritor.WriteString(XmlConvert.ToString(CDbl(oValor)))
        ElseIf TypeOf oValor Is Date Then
            oEscritor.WriteAttributeString("type", XSI, "xsd:dateTime")
            oEscritor.WriteString(XmlConvert.ToString(CDate(oValor), XmlDateTimeSerializationMode.Local))
        Else
            oEscritor.WriteAttributeString("type", XSI, "xsd:string")
            oEscritor.WriteString(CStr(oValor))
        End If
    End Sub

    Private Function Fallo(ByVal sMensaje As String) As Byte()
        Return Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SOAP_ENV & """><soap:Body><soap:Fault>" & _
            "<faultcode>soap:Server</faultcode><faultstring>" & System.Security.SecurityElement.Escape(sMensaje) & "</faultstring></soap:Fault></soap:Body></soap:Envelope>")
    End Function

    Private Sub Responder(ByVal oContexto As HttpListenerContext, ByVal iEstado As Integer, ByVal sTipo As String, ByVal bContenido() As Byte)
        oContexto.Response.StatusCode = iEstado
        oContexto.Response.ContentType = sTipo
        oContexto.Response.ContentLength64 = bContenido.Length
        oContexto.Response.OutputStream.Write(bContenido, 0, bContenido.Length)
        oContexto.Response.Close()
    End Sub

End Module
