' Wraps HTTP calls to an Alfresco REST service and one database query. GetRest authenticates
' either with an alf_ticket query parameter or with basic credentials; GetTicketFromAlfresco calls
' it with user and password to obtain the ticket, which can then be passed to the ticket overload.
' enviarPOSTAlfresco builds and sends a multipart body, enviarPUTAlfresco sends JSON, and
' GetFicheiroRest returns a response body as a stream. Most methods follow one error rule: a
' LogSavedException passes through unchanged, and any other exception is logged and replaced by a
' new LogSavedException.
Option Explicit On
Imports System
Imports System.Net
Imports System.IO

Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Xml
Imports System.Configuration
Imports Generic.Log

Public Class RestUtils

    ''' <summary>
    ''' Ticket overload: user and password are sent empty, so the ticket alone authenticates the
    ''' call.
    ''' </summary>
    Public Function GetRest(ByVal sEndRest As String, ByVal ticketalfresco As String) As String

        Try
            Return GetRest(sEndRest, ticketalfresco, "", "")
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Credential overload: the ticket is empty, so no alf_ticket parameter is added and the user
    ''' and password are sent as network credentials.
    ''' </summary>
    Public Function GetRest(ByVal sEndRest As String, ByVal sUsuarioAlfresco As String, ByVal sContrasinalAlfresco As String) As String

        Try
            Return GetRest(sEndRest, "", sUsuarioAlfresco, sContrasinalAlfresco)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Throw New Generic.Log.LogSavedException
        End Try

    End Function
    ''' <summary>
    ''' The ticket is appended with "&amp;" when the URL already has a query and "?" otherwise, so a
    ''' URL ending in "?x=1" with ticket T becomes "?x=1&amp;alf_ticket=T"; the ticket is appended
    ''' as given, without escaping.
    ''' </summary>
    Private Function GetRest(ByVal sEndRest As String, ByVal ticketalfresco As String, ByVal sUsuarioAlfresco As String, ByVal sContrasinalAlfresco As String) As String

        Dim oRequest As HttpWebRequest
        Dim oResponse As HttpWebResponse = Nothing

        Try

            If ticketalfresco <> "" Then
                If sEndRest.Contains("?") = True Then
                    sEndRest = sEndRest & "&alf_ticket=" & ticketalfresco
                Else
                    sEndRest = sEndRest & "?alf_ticket=" & ticketalfresco
                End If
            End If

            oRequest = WebRequest.Create(sEndRest)

            If ticketalfresco <> "" Then
                oRequest.Credentials = New NetworkCredential("", "")
            Else
                oRequest.Credentials = New NetworkCredential(sUsuarioAlfresco, sContrasinalAlfresco)
            End If


            ' The timeout setting is read in seconds, so 20 gives a timeout of 20000 ms.
            oRequest.Timeout = CInt(ConfigurationManager.AppSettings("SECONDS_TIME_OUT_REST") * 1000)

            ' GetResponse throws a WebException for error statuses, which the handler below logs.
            oResponse = oRequest.GetResponse

            Using oResponse
                Using sr As New StreamReader(oResponse.GetResponseStream)
                    Return sr.ReadToEnd
                End Using
            End Using

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function
    ''' <summary>
    ''' The body is read as text in Encoding.Default and turned back into bytes with the same
    ''' encoding. Write leaves the MemoryStream positioned at its end, so a caller must seek to 0
    ''' before reading it.
    ''' </summary>
    Public Function GetFicheiroRest(ByVal sEndCmis As String, ByVal sUsuarioAlfresco As String, ByVal sContrasinalAlfresco As String, ByVal sId As String) As MemoryStream

        Dim oRequest As HttpWebRequest
        Dim oResponse As HttpWebResponse = Nothing
        Try

            oRequest = WebRequest.Create(sEndCmis)
            oRequest.Credentials = New NetworkCredential(sUsuarioAlfresco, sContrasinalAlfresco)
            oResponse = oRequest.GetResponse

            Dim postData As String
            Using oResponse
                Using sr As New StreamReader(oResponse.GetResponseStream, Encoding.Default)
                    postData = sr.ReadToEnd
                End Using
            End Using
            Dim postStream As New MemoryStream()

            Dim byteArrayOfPostData() As Byte = Encoding.[Default].GetBytes(postData)
            postStream.Write(byteArrayOfPostData, 0, byteArrayOfPostData.Length)

            Return postStream


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function


    ''' <summary>
    ''' Same as the overload below, with the HTTP method fixed to POST.
    ''' </summary>
    Function enviarPOSTAlfresco(ByVal sEndEnviarPost As String, ByVal sUsuarioAlfresco As String, ByVal sContrasinalAlfresco As String,
                                RESTFieldsKeys As Collections.SortedList, ByVal slCampos As Collections.SortedList,
                                RESTFileKeys As Collections.SortedList, ByVal slFicherosNombresFicheros As Collections.SortedList,
                                ByVal slFicherosValoresFicheros As Collections.SortedList, ByVal slFicherosMimesFicheros As Collections.SortedList) As Boolean
        Try
            Return enviarPOSTAlfresco("POST", sEndEnviarPost, sUsuarioAlfresco, sContrasinalAlfresco, RESTFieldsKeys, slCampos, RESTFileKeys, slFicherosNombresFicheros, slFicherosValoresFicheros, slFicherosMimesFicheros)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' The boundary is a new GUID per request. File parts are written first, in the sorted key
    ''' order of slFicherosNombresFicheros, then field parts, then the closing boundary. For each
    ''' file key, the same key is looked up in slFicherosMimesFicheros, RESTFileKeys and
    ''' slFicherosValoresFicheros, so all four lists must share their keys. The method either
    ''' returns True or throws.
    ''' </summary>
    Function enviarPOSTAlfresco(ByVal sMetodo As String, ByVal sEndEnviarPost As String, ByVal sUsuarioAlfresco As String, ByVal sContrasinalAlfresco As String,
                                RESTFieldsKeys As Collections.SortedList, ByVal slCampos As Collections.SortedList,
                                RESTFileKeys As Collections.SortedList, ByVal slFicherosNombresFicheros As Collections.SortedList,
                                ByVal slFicherosValoresFicheros As Collections.SortedList, ByVal slFicherosMimesFicheros As Collections.SortedList) As Boolean

        Dim sGuid As String = System.Guid.NewGuid.ToString()
        Dim oRequest As HttpWebRequest = CType(HttpWebRequest.Create(sEndEnviarPost), HttpWebRequest)

        Dim sb As New StringBuilder
        Dim fileinfo As New StringBuilder

        Dim Contador As Integer

        Try
            oRequest.Method = sMetodo
            oRequest.ContentType = String.Format("multipart/form-data; boundary={0}", sGuid)

            oRequest.Credentials = New NetworkCredential(sUsuarioAlfresco, sContrasinalAlfresco)

            Dim sNombreCampo As String
            Dim sValorCampo As String
            Dim sTipoMIMEficha As String
            Dim sIdRestCampo As String

            If slFicherosNombresFicheros IsNot Nothing Then

                For Contador = 0 To slFicherosNombresFicheros.Count - 1
                    sNombreCampo = slFicherosNombresFicheros.GetKey(Contador)
                    sValorCampo = slFicherosNombresFicheros(sNombreCampo)
                    sTipoMIMEficha = slFicherosMimesFicheros(sNombreCampo)
                    sIdRestCampo = RESTFileKeys(sNombreCampo)

                    fileinfo.AppendFormat("--{0}", sGuid)
                    fileinfo.AppendFormat(vbCrLf)
                    fileinfo.Append("Content-Disposition: form-data; name=" + Chr(34) + sIdRestCampo + Chr(34) + "; filename=" + Chr(34) + sValorCampo + Chr(34))
                    fileinfo.AppendFormat(vbCrLf)
                    fileinfo.AppendFormat("Content-Type:  " + sTipoMIMEficha & "")
                    fileinfo.AppendFormat(vbCrLf)
                    fileinfo.AppendFormat(vbCrLf)
                    ' The file bytes are turned into text with Encoding.Default here and back into
                    ' bytes with the same encoding at the line that builds ficheroData.
                    fileinfo.Append(Encoding.Default.GetString(slFicherosValoresFicheros(sNombreCampo)))
                    fileinfo.AppendFormat(vbCrLf)
                Next
            End If

            If slCampos IsNot Nothing Then
                For Contador = 0 To slCampos.Count - 1
                    ' The SortedList indexer returns Nothing for a missing key, so a field with no
                    ' mapping uses its own key as the part name: key "titulo" mapped to "cm:title"
                    ' is sent as "cm:title", and unmapped it is sent as "titulo".
                    If RESTFieldsKeys IsNot Nothing AndAlso RESTFieldsKeys(slCampos.GetKey(Contador)) IsNot Nothing Then sIdRestCampo = RESTFieldsKeys(slCampos.GetKey(Contador)) Else sIdRestCampo = slCampos.GetKey(Contador)
                    sb.AppendFormat("--{0}", sGuid)
                    sb.AppendFormat(vbCrLf)
                    sb.AppendFormat("Content-Disposition: form-data; name=" + Chr(34) + sIdRestCampo + Chr(34))
                    sb.AppendFormat(vbCrLf)
                    sb.AppendFormat(vbCrLf)
                    sb.Append(CStr(slCampos.GetByIndex(Contador)))
                    sb.AppendFormat(vbCrLf)
                Next
            End If

            ' The trailing "--" marks the closing boundary that ends the multipart body.
            sb.AppendFormat("--{0}--", sGuid)

            Dim ficheroData As Byte() = Encoding.Default.GetBytes(fileinfo.ToString())
            ' Field text is encoded as UTF-8, while file parts use Encoding.Default; the two byte
            ' arrays are then copied one after the other into a single body.
            Dim postData As Byte() = Encoding.UTF8.GetBytes(sb.ToString())

            Dim byteArrayOfPostData(ficheroData.Length + postData.Length) As Byte
            Dim i As Integer
            i = 0
            For x As Integer = 0 To ficheroData.Length - 1
                byteArrayOfPostData(i) = ficheroData(x)
                i = i + 1
            Next

            For x As Integer = 0 To postData.Length - 1
                byteArrayOfPostData(i) = postData(x)
                i = i + 1
            Next

            ' Añadir a cabeceira tamaño total dos datos HTTP
            oRequest.ContentLength = byteArrayOfPostData.Length

            ' Enviar Datos
            Using postStream As Stream = oRequest.GetRequestStream()
                postStream.Write(byteArrayOfPostData, 0, byteArrayOfPostData.Length)
            End Using

            ' The response is fetched to confirm success, because GetResponse throws on an error
            ' status, and only then is the result set to True.
            Using oResponse As HttpWebResponse = CType(oRequest.GetResponse(), HttpWebResponse)

                Dim sr As New StreamReader(oResponse.GetResponseStream)
            End Using

            enviarPOSTAlfresco = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Returns True with the ticket on success; on any failure it returns False and puts the
    ''' exception message in ticketAlfresco. A failure inside GetRest arrives here as a
    ''' LogSavedException, and the original error is in the log.
    ''' </summary>
    Function GetTicketFromAlfresco(URLGetTicket As String, username As String, password As String, ByRef ticketAlfresco As String) As Boolean

        Dim Ticket_Response As String
        Dim bOk As Boolean

        Dim xmltic As XmlDocument

        Try


            ' The URL is expected to have no query yet, since "?" is added unconditionally; both
            ' values are escaped and also sent as network credentials.
            URLGetTicket = URLGetTicket & "?u=" & Uri.EscapeDataString(username) & "&pw=" & Uri.EscapeDataString(password)

            'Obtoemos o ticket de Alfresco
            Try
                Ticket_Response = GetRest(URLGetTicket, "", username, password)
                bOk = True

                xmltic = New XmlDocument
                xmltic.LoadXml(Ticket_Response)
                ' InnerText joins all text in the XML document, which is the ticket when the
                ' response's root element holds nothing else.
                ticketAlfresco = xmltic.InnerText

            Catch ex As Exception
                ticketAlfresco = ex.Message
                bOk = False
            End Try


            Return bOk

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Throw New Generic.Log.LogSavedException
        End Try

    End Function


    ''' <summary>
    ''' Sends the JSON as UTF-8 with ContentLength set from its byte count. The result is True only
    ''' when the status enum's name is "OK" (HTTP 200); any other success status leaves it at the
    ''' default False, and error statuses throw.
    ''' </summary>
    Function enviarPUTAlfresco(ByVal sEndEnviarPut As String, ByVal sJsom As String, ByVal sUsuarioAlfresco As String, ByVal sContrasinalAlfresco As String) As Boolean

        Dim sGuid As String = System.Guid.NewGuid.ToString()
        Dim oRequest As HttpWebRequest
        Dim sRespuesta As String

        Try

            Dim postData As Byte() = Encoding.UTF8.GetBytes(sJsom)

            oRequest = CType(HttpWebRequest.Create(sEndEnviarPut), HttpWebRequest)

            oRequest.Credentials = New NetworkCredential(sUsuarioAlfresco, sContrasinalAlfresco)

            oRequest.Method = "PUT"
            oRequest.ContentType = String.Format("application/json; boundary={0}", sGuid)
            oRequest.ContentLength = postData.Length

            ' Enviar Datos
            Dim postStream As Stream = oRequest.GetRequestStream()

            postStream.Write(postData, 0, postData.Length)
            ' Closing the request stream completes the body before GetResponse is called.
            postStream.Close()

            Using oResponse As HttpWebResponse = CType(oRequest.GetResponse(), HttpWebResponse)

                sRespuesta = oResponse.StatusCode.ToString
            End Using

            If sRespuesta = "OK" Then
                enviarPUTAlfresco = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function


    ''' <summary>
    ''' Fills the table "dTableLlamadas" from DBCentral using the command built by Consultas, and
    ''' always disposes that command in the Finally block.
    ''' </summary>
    Function GetdSetLlamadasPendientes(ByVal usuario_receptor As String, ByVal estado As String, ByVal solosinleer As Boolean, ByVal solosincerrar As Boolean) As DataSet


        Dim dst As New DataSet
        Dim dbCmd As IDbCommand

        Try

            dbCmd = Consultas.dbCmdSelectLlamadasPendientes(usuario_receptor, estado, solosinleer, solosincerrar)

            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dst, "dTableLlamadas")
            Return dst

        Catch ex As LogSavedException
            ' Throw with no operand rethrows the exception while keeping its original stack trace.
            Throw
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            ' dbCmd is still Nothing when building the command failed, so it is disposed only if
            ' it was created.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

        End Try

    End Function


End Class
