' Stands in for MailChimp's servers: the members of its lists over the 3.0 REST API, as stubs/MailChimp.Net calls them.
' It listens on this machine at the address given (the MailChimpApiUrl setting, as http://localhost:18023/3.0) and
' answers GET lists/{id}/members?count=&offset= (a page of the list's members, in the order they came) and
' PUT lists/{id}/members/{md5 of the address} (adds the member, status_if_new its status, or updates the one there);
' it keeps the members it is sent (Miembros), and in a JSON file when one is given, to answer from them again.
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Web.Script.Serialization

Public Class ServidorMailChimp
    Implements IDisposable

    Private ReadOnly m_oListener As New HttpListener()
    Private ReadOnly m_sRaiz As String
    Private ReadOnly m_sFichero As String
    Private ReadOnly m_oJson As New JavaScriptSerializer()
    ''' <summary>The members of each list (by list id), each a member as the API writes it (email_address, status, merge_fields ...).</summary>
    Private ReadOnly m_oListas As New Dictionary(Of String, List(Of Dictionary(Of String, Object)))

    ''' <summary>Starts listening at sDireccion (its port and path are kept); sFichero, when given, keeps the lists between runs.</summary>
    Public Sub New(ByVal sDireccion As String, Optional ByVal sFichero As String = Nothing)
        Dim oUri As New Uri(sDireccion)
        m_sRaiz = oUri.AbsolutePath.TrimEnd("/"c) & "/"
        m_sFichero = sFichero
        If m_sFichero IsNot Nothing AndAlso File.Exists(m_sFichero) Then
            For Each oLista As KeyValuePair(Of String, Object) In m_oJson.Deserialize(Of Dictionary(Of String, Object))(File.ReadAllText(m_sFichero))
                m_oListas(oLista.Key) = New List(Of Dictionary(Of String, Object))(CType(oLista.Value, ArrayList).Cast(Of Dictionary(Of String, Object))())
            Next
        End If
        m_oListener.Prefixes.Add("http://localhost:" & oUri.Port & m_sRaiz)
        m_oListener.Start()
        Dim oHilo As New Thread(AddressOf Escuchar)
        oHilo.IsBackground = True
        oHilo.Start()
    End Sub

    ''' <summary>The members of the list (a copy), in the order they came.</summary>
    Public Function Miembros(ByVal sLista As String) As List(Of Dictionary(Of String, Object))
        SyncLock m_oListas
            If Not m_oListas.ContainsKey(sLista) Then Return New List(Of Dictionary(Of String, Object))
            Return New List(Of Dictionary(Of String, Object))(m_oListas(sLista))
        End SyncLock
    End Function

    Private Sub Escuchar()
        Try
            Do
                Dim oContexto As HttpListenerContext = m_oListener.GetContext()
                Try
                    Atender(oContexto)
                Catch ex As Exception
                    Responder(oContexto, 400, New Dictionary(Of String, Object) From {{"title", "Invalid Resource"}, {"detail", ex.Message}})
                End Try
            Loop
        Catch ex As HttpListenerException
            ' Dispose stopped the listener.
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        End Try
    End Sub

    Private Sub Atender(ByVal oContexto As HttpListenerContext)
        ' lists/{id}/members[/{hash}]
        Dim asPartes() As String = oContexto.Request.Url.AbsolutePath.Substring(m_sRaiz.Length).Split("/"c)
        If asPartes.Length < 3 OrElse asPartes(0) <> "lists" OrElse asPartes(2) <> "members" Then
            Responder(oContexto, 404, New Dictionary(Of String, Object) From {{"title", "Resource Not Found"}})
            Return
        End If
        Dim sLista As String = Uri.UnescapeDataString(asPartes(1))
        SyncLock m_oListas
            If Not m_oListas.ContainsKey(sLista) Then m_oListas(sLista) = New List(Of Dictionary(Of String, Object))
            Dim oMiembros As List(Of Dictionary(Of String, Object)) = m_oListas(sLista)
            If oContexto.Request.HttpMethod = "GET" AndAlso asPartes.Length = 3 Then
                Dim iCuantos As Integer = If(oContexto.Request.QueryString("count") Is Nothing, 10, CInt(oContexto.Request.QueryString("count")))
                Dim iDesde As Integer = If(oContexto.Request.QueryString("offset") Is Nothing, 0, CInt(oContexto.Request.QueryString("offset")))
                Dim oPagina As List(Of Dictionary(Of String, Object)) = oMiembros.Skip(iDesde).Take(iCuantos).ToList()
                Responder(oContexto, 200, New Dictionary(Of String, Object) From {{"members", oPagina}, {"list_id", sLista}, {"total_items", oMiembros.Count}})
            ElseIf oContexto.Request.HttpMethod = "PUT" AndAlso asPartes.Length = 4 Then
                Dim oCuerpo As Dictionary(Of String, Object)
                Using oLector As New StreamReader(oContexto.Request.InputStream, Encoding.UTF8)
                    oCuerpo = m_oJson.Deserialize(Of Dictionary(Of String, Object))(oLector.ReadToEnd())
                End Using
                Dim sCorreo As String = CStr(oCuerpo("email_address"))
                Dim oMiembro As Dictionary(Of String, Object) = oMiembros.FirstOrDefault(Function(m) String.Equals(CStr(m("email_address")), sCorreo, StringComparison.OrdinalIgnoreCase))
                If oMiembro Is Nothing Then
                    oMiembro = New Dictionary(Of String, Object) From {{"id", asPartes(3)}, {"email_address", sCorreo}, {"merge_fields", New Dictionary(Of String, Object)}}
                    oMiembro("status") = If(oCuerpo.ContainsKey("status"), oCuerpo("status"), If(oCuerpo.ContainsKey("status_if_new"), oCuerpo("status_if_new"), "subscribed"))
                    oMiembros.Add(oMiembro)
                ElseIf oCuerpo.ContainsKey("status") Then
                    oMiembro("status") = oCuerpo("status")
                End If
                For Each sClave As String In New String() {"email_type", "language"}
                    If oCuerpo.ContainsKey(sClave) Then oMiembro(sClave) = oCuerpo(sClave)
                Next
                Dim oCampos As Dictionary(Of String, Object) = CType(oMiembro("merge_fields"), Dictionary(Of String, Object))
                If oCuerpo.ContainsKey("merge_fields") AndAlso oCuerpo("merge_fields") IsNot Nothing Then
                    For Each oCampo As KeyValuePair(Of String, Object) In CType(oCuerpo("merge_fields"), Dictionary(Of String, Object))
                        oCampos(oCampo.Key) = oCampo.Value
                    Next
                End If
                If m_sFichero IsNot Nothing Then File.WriteAllText(m_sFichero, m_oJson.Serialize(m_oListas))
                Responder(oContexto, 200, oMiembro)
            Else
                Responder(oContexto, 405, New Dictionary(Of String, Object) From {{"title", "Method Not Allowed"}})
            End If
        End SyncLock
    End Sub

    Private Sub Responder(ByVal oContexto As HttpListenerContext, ByVal iEstado As Integer, ByVal oRespuesta As Object)
        Dim bContenido() As Byte = Encoding.UTF8.GetBytes(m_oJson.Serialize(oRespuesta))
        oContexto.Response.StatusCode = iEstado
        oContexto.Response.ContentType = "application/json; charset=utf-8"
        oContexto.Response.ContentLength64 = bContenido.Length
        oContexto.Response.OutputStream.Write(bContenido, 0, bContenido.Length)
        oContexto.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oListener.Close()
    End Sub

End Class
