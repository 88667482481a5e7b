' Stand-in for MailChimp.Net: MailChimpManager.Members reads a list's members page by page and adds or updates one,
' over the MailChimp 3.0 REST API, at the address of the MailChimpApiUrl setting (default http://localhost/3.0).
Imports System.Net.Http
Imports System.Threading.Tasks
Imports System.Web.Script.Serialization
Imports MailChimp.Net.Core
Imports MailChimp.Net.Models

Namespace MailChimp.Net.Models

    Public Enum Status
        Undefined
        Subscribed
        Unsubscribed
        Cleaned
        Pending
        Transactional
    End Enum

    ''' <summary>A list member: the address, its state and its merge fields (FNAME, LNAME, ...).</summary>
    Public Class Member
        Public Property EmailAddress() As String
        Public Property Status() As Status
        Public Property StatusIfNew() As Status
        Public Property EmailType() As String
        Public Property Language() As String
        Public Property UnsubscribeReason() As String
        Public Property MergeFields() As New Dictionary(Of String, Object)
    End Class

End Namespace

Namespace MailChimp.Net.Core

    ''' <summary>Which page of members to read.</summary>
    Public Class MemberRequest
        Public Property Limit() As Integer = 10
        Public Property Offset() As Integer
    End Class

End Namespace

Namespace MailChimp.Net

    Public Class MailChimpManager

        Public Sub New(ByVal sApiKey As String)
            Dim sUrl As String = System.Configuration.ConfigurationManager.AppSettings("MailChimpApiUrl")
            ' The data-centre suffix of the key plays no part here, while MailChimp.Net builds the
            ' API address from it.
            Members = New MemberLogic(If(String.IsNullOrEmpty(sUrl), "http://localhost/3.0", sUrl).TrimEnd("/"c), If(sApiKey, ""))
        End Sub

        Public ReadOnly Property Members() As MemberLogic

    End Class

    Public Class MemberLogic

        Private ReadOnly m_sBaseUrl As String
        Private ReadOnly m_oClient As New HttpClient
        Private Shared ReadOnly Json As New JavaScriptSerializer

        Friend Sub New(ByVal sBaseUrl As String, ByVal sApiKey As String)
            m_sBaseUrl = sBaseUrl
            m_oClient.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("apikey:" & sApiKey)))
        End Sub

        ''' <summary>GET lists/{id}/members: one page of the list's members.</summary>
        Public Async Function GetAllAsync(ByVal sListId As String, Optional ByVal oRequest As MemberRequest = Nothing) As Task(Of IEnumerable(Of Member))
            If oRequest Is Nothing Then oRequest = New MemberRequest
            Dim sUrl As String = String.Format("{0}/lists/{1}/members?count={2}&offset={3}", m_sBaseUrl, Uri.EscapeDataString(sListId), oRequest.Limit, oRequest.Offset)
            Dim oResponse As HttpResponseMessage = Await m_oClient.GetAsync(sUrl).ConfigureAwait(False)
            ' A failing status raises HttpRequestException in this stub, where MailChimp.Net
            ' raises its MailChimpException carrying the API's error details.
            oResponse.EnsureSuccessStatusCode()
            Dim oPage As Dictionary(Of String, Object) = Json.Deserialize(Of Dictionary(Of String, Object))(Await oResponse.Content.ReadAsStringAsync().ConfigureAwait(False))
            Dim oMembers As New List(Of Member)
            If oPage.ContainsKey("members") Then
                For Each oItem As Dictionary(Of String, Object) In CType(oPage("members"), ArrayList)
                    oMembers.Add(ToMember(oItem))
                Next
            End If
            Return oMembers
        End Function

        ''' <summary>PUT lists/{id}/members/{md5 of the lower-case address}: adds the member or updates it.</summary>
        Public Async Function AddOrUpdateAsync(ByVal sListId As String, ByVal oMember As Member) As Task(Of Member)
            Dim oBody As New Dictionary(Of String, Object) From {
                {"email_address", oMember.EmailAddress},
                {"merge_fields", oMember.MergeFields}}
            If oMember.Status <> Status.Undefined Then oBody("status") = oMember.Status.ToString().ToLowerInvariant()
            If oMember.StatusIfNew <> Status.Undefined Then oBody("status_if_new") = oMember.StatusIfNew.ToString().ToLowerInvariant()
            If oMember.EmailType IsNot Nothing Then oBody("email_type") = oMember.EmailType
            If oMember.Language IsNot Nothing Then oBody("language") = oMember.Language
            Dim sUrl As String = String.Format("{0}/lists/{1}/members/{2}", m_sBaseUrl, Uri.EscapeDataString(sListId), Hash(oMember.EmailAddress))
            Dim oContent As New StringContent(Json.Serialize(oBody), Text.Encoding.UTF8, "application/json")
            Dim oResponse As HttpResponseMessage = Await m_oClient.PutAsync(sUrl, oContent).ConfigureAwait(False)
            oResponse.EnsureSuccessStatusCode()
            Return ToMember(Json.Deserialize(Of Dictionary(Of String, Object))(Await oResponse.Content.ReadAsStringAsync().ConfigureAwait(False)))
        End Function

        ''' <summary>
        ''' Only these fields are read back from the response. The real Member also carries the
        ''' member's id, stats, location and other fields the API returns.
        ''' </summary>
        Private Shared Function ToMember(ByVal oItem As Dictionary(Of String, Object)) As Member
            Dim oMember As New Member
            oMember.EmailAddress = CStr(Value(oItem, "email_address"))
            oMember.Status = ToStatus(Value(oItem, "status"))
            oMember.EmailType = CStr(Value(oItem, "email_type"))
            oMember.Language = CStr(Value(oItem, "language"))
            oMember.UnsubscribeReason = CStr(Value(oItem, "unsubscribe_reason"))
            Dim oFields As Dictionary(Of String, Object) = TryCast(Value(oItem, "merge_fields"), Dictionary(Of String, Object))
            If oFields IsNot Nothing Then oMember.MergeFields = oFields
            Return oMember
        End Function

        Private Shared Function Value(ByVal oItem As Dictionary(Of String, Object), ByVal sKey As String) As Object
            Return If(oItem.ContainsKey(sKey), oItem(sKey), Nothing)
        End Function

        Private Shared Function ToStatus(ByVal oValue As Object) As Status
            Dim iStatus As Status
            If oValue IsNot Nothing AndAlso [Enum].TryParse(CStr(oValue), True, iStatus) Then Return iStatus
            Return Status.Undefined
        End Function

        Private Shared Function Hash(ByVal sEmail As String) As String
            Using oMd5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
                Return BitConverter.ToString(oMd5.ComputeHash(Text.Encoding.UTF8.GetBytes(If(sEmail, "").ToLowerInvariant()))).Replace("-", "").ToLowerInvariant()
            End Using
        End Function

    End Class

End Namespace
