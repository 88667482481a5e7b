' Stands in for the college's web services behind 020's proxies (ServicioWebTortafen and MejoraServicioWebTortafen,
' SOAP 1.1 document/literal over HTTP) and for the web folder that serves TorneRa's version files. It listens on
' this machine only. The operations that TorneRa's start calls are answered by doing their work on the server's
' database (a file made from schema/Servidor.sql through the database stand-in):
'   SincroFechaHora; Ejecutar/EjecutarConAutentificacion of EnviarRecibirServidor/MejoraEnviarRecibirServidor with
'   ComparaFechaYHora, SincronizaTablaCertificados and NotificaSincronizacion.
' Any other GET is a file of the web folder. Usage:
'   TorneRaWebStandIn.exe servir <prefijo http> <carpeta web> <base del servidor> <schema/Servidor.sql>
'   TorneRaWebStandIn.exe crear-base <fichero> <script> (jet|sqlserver)
Imports System.Net
Imports System.Text
Imports System.Xml

Public Module Servidor

    Private Const SOAP_ENV As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const XSI As String = "http://www.w3.org/2001/XMLSchema-instance"

    Private m_sCarpetaWeb As String
    Private m_sBaseServidor As String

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
        Dim oNs As New XmlNamespaceManager(oSobre.NameTable)
        oNs.AddNamespace("soap", SOAP_ENV)
        Dim oOperacion As XmlElement = CType(oSobre.SelectSingleNode("/soap:Envelope/soap:Body/*", oNs), XmlElement)
        Dim oResultado As Object = Operar(oOperacion)
        Responder(oContexto, 200, "text/xml; charset=utf-8", Respuesta(oOperacion.LocalName, oOperacion.NamespaceURI, oResultado))
    End Sub

    ''' <summary>The work of one operation of the service.</summary>
    Private Function Operar(ByVal oOperacion As XmlElement) As Object
        Select Case oOperacion.LocalName
            Case "SincroFechaHora"
                ' The client takes a reply not starting with "<" as a failed connection.
                Return "<FechaHora>" & Now.ToString("yyyy-MM-ddTHH:mm:ss") & "</FechaHora>"
            Case "Ejecutar", "EjecutarConAutentificacion"
                Dim sMetodo As String = Hijo(oOperacion, "Metodo").InnerText
                Dim oParametros As New List(Of Object)
                Dim oLista As XmlElement = Hijo(oOperacion, "Parametros")
                If oLista IsNot Nothing Then
                    For Each oValor As XmlElement In oLista.ChildNodes.OfType(Of XmlElement)()
                        oParametros.Add(Valor(oValor))
                    Next
                End If
                Console.WriteLine(Hijo(oOperacion, "Clase").InnerText & "." & sMetodo)
                Return Ejecutar(sMetodo, oParametros)
            Case Else
                Throw New NotSupportedException("Operación no atendida: " & oOperacion.LocalName)
        End Select
    End Function

    Private Function Ejecutar(ByVal sMetodo As String, ByVal oParametros As List(Of Object)) As Object
        Select Case sMetodo
            Case "ComparaFechaYHora"
                ' The server's time as ticks, then the difference it sees (days=hours=minutes=seconds/).
                Return "F" & Now.Ticks.ToString() & "=0=0=0=0/"
            Case "SincronizaTablaCertificados"
                If oParametros.Count = 3 Then
                    ' The improved service: entity, user and the client's data set (MaxFechaModifCertificados, Autorizados).
                    Dim dsCliente As New DataSet()
                    dsCliente.ReadXml(New StringReader(CStr(oParametros(2))), XmlReadMode.ReadSchema)
                    Dim oFecha As Object = dsCliente.Tables("MaxFechaModifCertificados").Rows(0)("ULTIMA_MODIFICACION_FECHA")
                    Dim sColegiados As String = String.Join(",", dsCliente.Tables("Autorizados").Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("ID_COLEGIADO"))))
                    Return CertificadosModificados(If(IsDBNull(oFecha), Date.MinValue, CDate(oFecha)), sColegiados)
                End If
                Return CertificadosModificados(CDate(oParametros(0)), CStr(oParametros(1)))
            Case "CompruebaEsColegiadodeTORTAFEN"
                ' The NIF of the member (table "Nif", column Nif); no row when the college does not know the number.
                Dim dSet As New DataSet("Colegiado")
                Using oConexion As IDbConnection = AbrirBase(m_sBaseServidor, "sqlserver")
                    Using oCmd As IDbCommand = oConexion.CreateCommand()
                        oCmd.CommandText = "SELECT e.NIF AS Nif FROM ARQ_Colegiados a INNER JOIN DATOS_ENTIDADES_Entidades e ON e.Id_Entidad = a.Id_Entidad WHERE a.Id_Colegiado = @c0"
                        Parametro(oCmd, "@c0", CInt(oParametros(0)))
                        dSet.Tables.Add("Nif").Load(oCmd.ExecuteReader())
                    End Using
                End Using
                Using oEscritor As New StringWriter()
                    dSet.WriteXml(oEscritor, XmlWriteMode.WriteSchema)
                    Return oEscritor.ToString()
                End Using
            Case "NotificaSincronizacion"
                ' The notice of a client (entity, text, platform, trace, client log) is kept in the server's log.
                File.AppendAllText(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(m_sBaseServidor)), "Notificaciones.log"), _
                    Now.ToString("s") & vbTab & String.Join(vbTab, oParametros.Select(Function(o) CStr(o))) & vbLf)
                Return "<Notificado>1</Notificado>"
            Case Else
                Throw New NotSupportedException("Método no atendido: " & sMetodo)
        End Select
    End Function

    ''' <summary>
    ''' The certificates modified after dtDesde of the architects (colegiados, comma-separated) authorised on the
    ''' client: tables Certificados and CertificadosColegiados (Id_Entidad, Id_Colegiado, Nif, Nombre, Apellido1, Apellido2), as XML with schema.
    ''' </summary>
    Private Function CertificadosModificados(ByVal dtDesde As Date, ByVal sColegiados As String) As String
        Dim oColegiados As New List(Of Integer)
        For Each sId As String In sColegiados.Split(","c)
            If sId.Trim() <> "" Then oColegiados.Add(CInt(sId))
        Next
        Dim sEn As String = If(oColegiados.Count = 0, "NULL", String.Join(",", oColegiados.Select(Function(i, n) "@c" & n)))
        Dim dSet As New DataSet("Certificados")
        Using oConexion As IDbConnection = AbrirBase(m_sBaseServidor, "sqlserver")
            Rellenar(oConexion, dSet, "CertificadosColegiados", _
                "SELECT a.Id_Entidad, a.Id_Colegiado, e.NIF AS Nif, p.Nombre, p.Apellido1, p.Apellido2 FROM ARQ_Colegiados a " & _
                "INNER JOIN DATOS_ENTIDADES_Entidades e ON e.Id_Entidad = a.Id_Entidad LEFT JOIN DATOS_ENTIDADES_Personas p ON p.Id_Entidad = a.Id_Entidad " & _
                "WHERE a.Id_Colegiado IN (" & sEn & ")", dtDesde, oColegiados)
            Rellenar(oConexion, dSet, "Certificados", _
                "SELECT c.* FROM Certificados c INNER JOIN ARQ_Colegiados a ON a.Id_Entidad = c.Id_Entidad " & _
                "WHERE a.Id_Colegiado IN (" & sEn & ") AND (c.Ultima_Modificacion_Fecha IS NULL OR c.Ultima_Modificacion_Fecha > @desde)", dtDesde, oColegiados)
        End Using
        Using oEscritor As New StringWriter()
            dSet.WriteXml(oEscritor, XmlWriteMode.WriteSchema)
            Return oEscritor.ToString()
        End Using
    End Function

    Private Sub Rellenar(ByVal oConexion As IDbConnection, ByVal dSet As DataSet, ByVal sTabla As String, ByVal sSql As String, ByVal dtDesde As Date, ByVal oColegiados As List(Of Integer))
        Using oCmd As IDbCommand = oConexion.CreateCommand()
            oCmd.CommandText = sSql
            Parametro(oCmd, "@desde", dtDesde)
            For n As Integer = 0 To oColegiados.Count - 1
                Parametro(oCmd, "@c" & n, oColegiados(n))
            Next
            Dim oTabla As DataTable = dSet.Tables.Add(sTabla)
            Using oLector As IDataReader = oCmd.ExecuteReader()
                oTabla.Load(oLector)
            End Using
        End Using
    End Sub

    Private Sub Parametro(ByVal oCmd As IDbCommand, ByVal sNombre As String, ByVal oValor As Object)
        Dim oParametro As IDbDataParameter = oCmd.CreateParameter()
        oParametro.ParameterName = sNombre
        oParametro.Value = oValor
        oCmd.Parameters.Add(oParametro)
    End Sub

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
            Case "double", "decimal" : Return XmlConvert.ToDouble(oValor.InnerText)
            Case Else : Return oValor.InnerText
        End Select
    End Function

    Private Function Respuesta(ByVal sOperacion As String, ByVal sNamespace As String, ByVal oResultado As Object) As Byte()
        Dim sValor As String
        If oResultado Is Nothing Then
            sValor = "<" & sOperacion & "Result xsi:nil=""true"" />"
        Else
            sValor = "<" & sOperacion & "Result xsi:type=""xsd:string"">" & System.Security.SecurityElement.Escape(CStr(oResultado)) & "</" & sOperacion & "Result>"
        End If
        Return Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?>" & _
            "<soap:Envelope xmlns:soap=""" & SOAP_ENV & """ xmlns:xsi=""" & XSI & """ xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" & _
            "<soap:Body><" & sOperacion & "Response xmlns=""" & sNamespace & """>" & sValor & "</" & sOperacion & "Response></soap:Body></soap:Envelope>")
    End Function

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
