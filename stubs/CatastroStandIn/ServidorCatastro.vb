' Stands in for the land registry's (Catastro) street-map web service behind 013's WS_Catastro proxy
' (CallejerodelasedeelectrónicadelcatastroSoap, SOAP 1.1 document/literal over HTTP). It listens on this machine, at
' the address its caller gives (the proxy's client endpoint in the configuration), and answers the one operation the
' program calls, Consulta_DNPRC (the property data of a cadastral reference), from the properties it holds (Inmuebles):
' a 20-character reference names one property, a 14-character one the parcel (all its properties); a reference of
' another length, or one that names nothing, gets the service's error answer (lerr/err with cod and des). The properties
' come from the caller or from a data file (Cargar; Inmuebles.xml beside this assembly holds the registry's records).
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Xml

Public Class ServidorCatastro
    Implements IDisposable

    Private Const SOAP_ENV As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const NS_CATASTRO As String = "http://www.catastro.meh.es/"

    Private ReadOnly m_oListener As New HttpListener()
    Private ReadOnly m_oInmuebles As New List(Of Inmueble)

    ''' <summary>Starts listening at sDireccion (an http address on this machine: its port and path are kept).</summary>
    Public Sub New(ByVal sDireccion As String)
        Dim oUri As New Uri(sDireccion)
        m_oListener.Prefixes.Add("http://localhost:" & oUri.Port & oUri.AbsolutePath.TrimEnd("/"c) & "/")
        m_oListener.Start()
        Dim oHilo As New Thread(AddressOf Escuchar)
        oHilo.IsBackground = True
        oHilo.Start()
    End Sub

    ''' <summary>The properties the registry knows.</summary>
    Public ReadOnly Property Inmuebles() As List(Of Inmueble)
        Get
            Return m_oInmuebles
        End Get
    End Property

    ''' <summary>Adds the properties of a data file (a list of Inmueble, as Inmuebles.xml).</summary>
    Public Sub Cargar(ByVal sFichero As String)
        Using oLector As New StreamReader(sFichero)
            m_oInmuebles.AddRange(CType(New Serialization.XmlSerializer(GetType(List(Of Inmueble))).Deserialize(oLector), List(Of Inmueble)))
        End Using
    End Sub

    Private Sub Escuchar()
        Try
            Do
                Dim oContexto As HttpListenerContext = m_oListener.GetContext()
                Try
                    Atender(oContexto)
                Catch ex As Exception
                    Responder(oContexto, 500, Sobre("<soap:Fault><faultcode>soap:Server</faultcode><faultstring>" & Escapar(ex.Message) & "</faultstring></soap:Fault>"))
                End Try
            Loop
        Catch ex As HttpListenerException
            ' Dispose closed the listener.
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Sub Atender(ByVal oContexto As HttpListenerContext)
        Dim oPeticion As New XmlDocument()
        Using oLector As New StreamReader(oContexto.Request.InputStream, Encoding.UTF8)
            oPeticion.LoadXml(oLector.ReadToEnd())
        End Using
        Dim sAccion As String = If(oContexto.Request.Headers("SOAPAction"), "").Trim(""""c)
        ' The body's members are read by their local names: Mono's WCF client sends them without the catastro namespace.
        Dim oRefCat As XmlNode = oPeticion.SelectSingleNode("//*[local-name()='Body']/*[local-name()='RefCat']")
        If Not sAccion.EndsWith("/Consulta_DNPRC") OrElse oRefCat Is Nothing Then
            Throw New InvalidOperationException("Operación no disponible: " & sAccion)
        End If
        ' The reply's member element likewise goes without namespace: Mono's client reads it only so, and gives the caller
        ' the element inside it, the service's consulta_dnp document.
        Responder(oContexto, 200, Sobre("<Consulta_DNP><consulta_dnp xmlns=""" & NS_CATASTRO & """>" & ConsultaDNPRC(oRefCat.InnerText.Trim()) & "</consulta_dnp></Consulta_DNP>"))
    End Sub

    ''' <summary>The answer of Consulta_DNPRC: the property (bico), the parcel's list of properties (lrcdnp) or the error (lerr).</summary>
    Private Function ConsultaDNPRC(ByVal sRefCat As String) As String
        If sRefCat.Length <> 14 AndAlso sRefCat.Length <> 20 Then
            Return Err("11", "LA REFERENCIA CATASTRAL NO ESTÁ CORRECTAMENTE FORMADA")
        End If
        Dim oEncontrados As New List(Of Inmueble)
        For Each oInmueble As Inmueble In m_oInmuebles
            If oInmueble.RefCat.StartsWith(sRefCat, StringComparison.OrdinalIgnoreCase) Then oEncontrados.Add(oInmueble)
        Next
        If oEncontrados.Count = 0 Then
            Return Err("12", "NO EXISTE NINGÚN INMUEBLE CON LA REFERENCIA CATASTRAL " & sRefCat)
        End If
        Dim sRespuesta As New StringBuilder("<control><cudnp>" & oEncontrados.Count & "</cudnp></control>")
        If oEncontrados.Count = 1 Then
            sRespuesta.Append("<bico><bi><idbi><cn>UR</cn>" & Rc(oEncontrados(0).RefCat) & "</idbi>" & Dt(oEncontrados(0)) & "</bi></bico>")
        Else
            sRespuesta.Append("<lrcdnp>")
            For Each oInmueble As Inmueble In oEncontrados
                sRespuesta.Append("<rcdnp>" & Rc(oInmueble.RefCat) & Dt(oInmueble) & "</rcdnp>")
            Next
            sRespuesta.Append("</lrcdnp>")
        End If
        Return sRespuesta.ToString()
    End Function

    Private Shared Function Err(ByVal sCodigo As String, ByVal sDescripcion As String) As String
        Return "<control><cuerr>1</cuerr></control><lerr><err><cod>" & sCodigo & "</cod><des>" & Escapar(sDescripcion) & "</des></err></lerr>"
    End Function

    ''' <summary>The reference in its parts: parcel (pc1, pc2), property (car) and control characters (cc1, cc2).</summary>
    Private Shared Function Rc(ByVal sRefCat As String) As String
        Return "<rc><pc1>" & sRefCat.Substring(0, 7) & "</pc1><pc2>" & sRefCat.Substring(7, 7) & "</pc2><car>" & sRefCat.Substring(14, 4) &
            "</car><cc1>" & sRefCat.Substring(18, 1) & "</cc1><cc2>" & sRefCat.Substring(19, 1) & "</cc2></rc>"
    End Function

    ''' <summary>The property's place: province (np), town (nm), street (tv, nv), number (pnp), floor and door (pt, pu), postcode (dp).</summary>
    Private Shared Function Dt(ByVal oInmueble As Inmueble) As String
        With oInmueble
            Return "<dt><np>" & Escapar(.Provincia) & "</np><nm>" & Escapar(.Municipio) & "</nm><locs><lous><lourb><dir><tv>" &
                Escapar(.TipoVia) & "</tv><nv>" & Escapar(.NombreVia) & "</nv><pnp>" & Escapar(.Numero) &
                "</pnp></dir><loint><pt>" & Escapar(.Planta) & "</pt><pu>" & Escapar(.Puerta) & "</pu></loint><dp>" &
                Escapar(.CodigoPostal) & "</dp></lourb></lous></locs></dt>"
        End With
    End Function

    Private Shared Function Escapar(ByVal sTexto As String) As String
        Return System.Security.SecurityElement.Escape(If(sTexto, ""))
    End Function

    Private Shared Function Sobre(ByVal sCuerpo As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SOAP_ENV & """><soap:Body>" & sCuerpo & "</soap:Body></soap:Envelope>"
    End Function

    Private Shared Sub Responder(ByVal oContexto As HttpListenerContext, ByVal iEstado As Integer, ByVal sXml As String)
        Dim aBytes() As Byte = New UTF8Encoding(False).GetBytes(sXml)
        oContexto.Response.StatusCode = iEstado
        oContexto.Response.ContentType = "text/xml; charset=utf-8"
        oContexto.Response.ContentLength64 = aBytes.Length
        oContexto.Response.OutputStream.Write(aBytes, 0, aBytes.Length)
        oContexto.Response.OutputStream.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oListener.Close()
    End Sub

End Class

''' <summary>A property of the registry: its 20-character cadastral reference and where it is.</summary>
Public Class Inmueble
    Public RefCat As String
    Public Provincia As String
    Public Municipio As String
    Public TipoVia As String
    Public NombreVia As String
    Public Numero As String
    Public Planta As String
    Public Puerta As String
    Public CodigoPostal As String
End Class
