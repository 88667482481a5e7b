' Keeps a MailChimp list in step with a subscription table read from the central database, running
' as an endless loop on a background thread. The shared constructor loads the API client, list id
' and pause length from app settings, ArrancaHilo starts the loop, and FinalizaHilo clears the
' shared flag that ends it. Each pass pages through all list members, matches each to the table by
' email to update, unsubscribe or only record them, then adds table rows not seen in the list. A
' tab-separated report of every action is written to a file, mailed as an attachment through
' NotificaMail and deleted before the thread sleeps until the next pass.
Imports System.Text
Imports System.Configuration
Imports Generic.Log
Imports Generic.ServiceComponents
Imports MailChimp.Net
Imports MailChimp.Net.Core
Imports MailChimp.Net.Models
Imports System.IO
Imports System.Net

Public Class SincroMailChimp

    ''' <summary>
    ''' Page size for member requests; paging stops at the first page shorter than this. For
    ''' example, 600 members are read at offsets 0, 250 and 500, and the third page of 100 ends the
    ''' loop.
    ''' </summary>
    Private Const TAMANHO_PAGINA As Integer = 250
    ''' <summary>
    ''' One API client built in the shared constructor and reused by every pass for both reads and
    ''' writes.
    ''' </summary>
    Private Shared Manager As MailChimpManager
    ''' <summary>
    ''' Pause between passes in milliseconds; the setting holds seconds and is multiplied by 1000,
    ''' so a setting of 60 gives 60000.
    ''' </summary>
    Shared m_iMilliSecondsToSleepHilo As Integer
    ''' <summary>
    ''' Id of the list that every member read and write in the loop targets.
    ''' </summary>
    Shared m_Id_Lista_TORTAFEN_En_MailChimp As String
    ''' <summary>
    ''' Loop condition for SincronizaListaColexiadosMailChimp; starts True and is cleared either by
    ''' a failing shared constructor or by FinalizaHilo.
    ''' </summary>
    Private Shared m_bProcesar As Boolean = True

    ''' <summary>
    ''' Runs once, before any shared member is first used, so the settings are loaded before
    ''' ArrancaHilo can start the loop. If any step throws, such as a non-numeric pause setting in
    ''' CType, the error is logged and m_bProcesar is cleared, so the loop exits at once instead of
    ''' running with partial configuration.
    ''' </summary>
    Shared Sub New()
        Try
            Manager = New MailChimpManager(ConfigurationSettings.AppSettings.Get("KeyApiTortafenMailChimp"))
            m_Id_Lista_TORTAFEN_En_MailChimp = ConfigurationSettings.AppSettings.Get("IdListaTORTAFENEnMailChimp")
            m_iMilliSecondsToSleepHilo = 1000 * CType(ConfigurationSettings.AppSettings.Get("TiempoEsperaHiloSincroMailChimp"), Integer)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            m_bProcesar = False
        End Try

    End Sub


    ''' <summary>
    ''' Starts the sync loop on its own thread and returns at once. IsBackground means the thread
    ''' does not keep the process alive when the host exits.
    ''' </summary>
    Public Shared Sub ArrancaHilo()
        Try
            Dim oThread As New Threading.Thread(AddressOf SincronizaListaColexiadosMailChimp)
            oThread.Name = "Hilo de envio de otros avisos"
            oThread.IsBackground = True
            oThread.Start()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Ends the loop when the host stops: the flag is read between passes, so the running pass
    ''' (and its sleep) finishes first.
    ''' </summary>
    Public Shared Sub FinalizaHilo()
        m_bProcesar = False
    End Sub


    ''' <summary>
    ''' Reads the subscription table into a DataSet under the table name dTableUsuariosOrigen,
    ''' ordered by id_colegiado descending. Passing Nothing returns every row; a non-null mail
    ''' narrows the result to that address. The sync loop reads this table back as Tables(0),
    ''' relying on it being the only table in the set.
    ''' </summary>
    Private Shared Function GetDSetTablaSincroMails(ByVal mail As String) As DataSet
        Dim dSet As New DataSet
        Dim m_sSQL As New Text.StringBuilder(1488)
        Dim m_iNumDocumentosEncontrados As Integer

        m_sSQL.Append("SELECT    * ")
        m_sSQL.Append(" FROM WEB..Servicios_Subscripcion_Email ")

        If Not mail Is Nothing Then
            ' Doubling each single quote keeps the value inside the SQL literal, so an address
            ' containing one apostrophe is sent with two in its place.
            m_sSQL.Append(" WHERE email='" & mail.Replace("'", "''") & "'")
        End If
        m_sSQL.Append(" ORDER BY id_colegiado DESC ")


        ' Both the command and the query run against the connection registered as DBCentral.
        Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(Generic.Databases.Database.Item("DBCentral").NewCommand(m_sSQL.ToString), dSet, "dTableUsuariosOrigen")

        m_iNumDocumentosEncontrados = dSet.Tables("dTableUsuariosOrigen").Rows.Count

        Return dSet

    End Function


    ''' <summary>
    ''' Sends an HTML mail through the shared SendMail component and returns "OK". Failures never
    ''' return a value: they are logged and raised as LogSavedException, so the caller's own Catch
    ''' decides what happens next.
    ''' </summary>
    Private Shared Function NotificaMail(ByVal sSubject As String, ByVal sAsunto As String, ByVal sMessage As String, ByVal sDestino As String, Optional ByVal sPathAdjunto As String = "") As String

        Dim oMail As Generic.ServiceComponents.Server.SendMail
        Dim sServidorCorreo As String
        Dim sCuentaCorreoFrom As String
        Dim sResult As String

        Try
            oMail = New Generic.ServiceComponents.Server.SendMail

            sServidorCorreo = ConfigurationSettings.AppSettings.Get("ServidorCorreo")
            sCuentaCorreoFrom = ConfigurationSettings.AppSettings.Get("CuentaCorreoFromSincro")

            ' An empty destination falls back to the CuentaCorreoToSincro setting, which lets
            ' callers pass "" for the default recipient.
            If sDestino = "" Then
                sDestino = ConfigurationSettings.AppSettings.Get("CuentaCorreoToSincro")
            End If

            oMail.ToPerson = sDestino
            oMail.MailServer = sServidorCorreo
            oMail.From = sCuentaCorreoFrom
            oMail.Subject = sSubject
            oMail.Subject = sAsunto
            oMail.Message = sMessage

            oMail.MessageType = Generic.ServiceComponents.Server.SendMail.MessageTypes.Html

            ' The attachment is added only for a non-empty path; the sync loop always passes the
            ' report file it has just written.
            If sPathAdjunto <> "" Then
                oMail.AddAttachment(sPathAdjunto)
            End If

            oMail.Send()
            sResult = "OK"

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Releases the reference on every path, including after a failed Send.
            oMail = Nothing
        End Try
        Return (sResult)

    End Function


    ''' <summary>
    ''' One full sync per loop iteration until m_bProcesar turns False. Phase one pages through the
    ''' MailChimp members and records each in dTableUsuariosExistentesMailchimp; phase two adds
    ''' table rows whose email was not recorded; then the report is built, mailed and deleted. Any
    ''' exception abandons only the current pass: the outer Catch mails an error report and the loop
    ''' sleeps before trying again.
    ''' </summary>
    Public Shared Async Sub SincronizaListaColexiadosMailChimp()

        Dim dSet As DataSet
        Dim sComienzoSinc As String
        Dim ArrayFicherosBorrar As String()
        Dim ContadorFichero As Integer
        Dim FicheroBorrar As String
        Dim oLogSincro As StringBuilder

        dSet = New DataSet
        Dim sAbsolutePath As String = ""

        ' The flag is checked only here, between passes.
        While (m_bProcesar)
            Try
                ' Removes report files left by earlier passes, meaning any file in the compression
                ' folder whose path contains the prefix used at the report step. Errors here are
                ' ignored so that a locked or missing folder does not stop the sync itself.
                Try
                    sComienzoSinc = Now.ToString
                    ' Reset at the start of each pass so the error path can tell whether this pass
                    ' reached the report stage.
                    oLogSincro = Nothing
                    ArrayFicherosBorrar = Directory.GetFiles(System.IO.Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")))
                    ContadorFichero = 0
                    While ContadorFichero < ArrayFicherosBorrar.Length
                        FicheroBorrar = ArrayFicherosBorrar(ContadorFichero)
                        If FicheroBorrar.Contains("SincroMailChimp_") Then
                            File.Delete(FicheroBorrar)
                        End If
                        ContadorFichero += 1
                    End While
                Catch ex As Exception
                    ' tragamonos
                End Try
                ' Nothing selects every row of the subscription table.
                dSet = GetDSetTablaSincroMails(Nothing)
                Dim nTotalFilasColegiados As Integer
                If (Not dSet.Tables(0) Is Nothing) Then
                    nTotalFilasColegiados = dSet.Tables(0).Rows.Count
                End If

                ' Results of phase one, one row per recorded list member, with the same four
                ' columns the report prints.
                Dim dTableUsuariosExistentesMailchimp As DataTable = New DataTable("UsuariosExistentesMailchimp")

                Dim columnEmail As DataColumn = New DataColumn("email")
                dTableUsuariosExistentesMailchimp.Columns.Add(columnEmail)
                Dim columnAccion As DataColumn = New DataColumn("accion")
                dTableUsuariosExistentesMailchimp.Columns.Add(columnAccion)
                Dim columnObservacions As DataColumn = New DataColumn("observacions")
                dTableUsuariosExistentesMailchimp.Columns.Add(columnObservacions)
                Dim columnIdColegiado As DataColumn = New DataColumn("id_colegiado")
                dTableUsuariosExistentesMailchimp.Columns.Add(columnIdColegiado)

                ' Adds action and note columns to the source table so that phase two can mark
                ' inserted rows; rows left DBNull are skipped by the report.
                Dim columnAccionFiliacion As DataColumn = New DataColumn("accion")
                dSet.Tables(0).Columns.Add(columnAccionFiliacion)
                Dim columnObservacionsFiliacion As DataColumn = New DataColumn("observacions")
                dSet.Tables(0).Columns.Add(columnObservacionsFiliacion)

                ' Sets TLS 1.2 process-wide before the first API call of the pass.
                System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                Dim oListaMiembros As List(Of Models.Member)
                oListaMiembros = New List(Of Models.Member)
                Dim bPodemosSeguirRecuperandoMiembros As Boolean = True
                Dim iPrimeiroAPeticionar As Integer = 0

                While bPodemosSeguirRecuperandoMiembros

                    ' The awaitable is held as Object and resolved late-bound;
                    ' GetAwaiter().GetResult() blocks until the page arrives, and any API error is
                    ' raised here into the outer Catch, ending the pass.
                    Dim oTareaListaMiembros As Object = Manager.Members.GetAllAsync(m_Id_Lista_TORTAFEN_En_MailChimp, New MemberRequest() With {.Limit = TAMANHO_PAGINA, .Offset = iPrimeiroAPeticionar}).ConfigureAwait(False)
                    Dim oColListaMiembros As Object = oTareaListaMiembros.GetAwaiter().GetResult()
                    For Each miembroMailChimp As Models.Member In oColListaMiembros
                        ' veamos se tenemos o miembro da lista de MailChimp na nosa tabla de subscripcions de TORTAFEN
                        Dim dvBusquedaMember As DataView = New DataView(dSet.Tables(0))
                        dvBusquedaMember.RowFilter = "email='" & miembroMailChimp.EmailAddress.Replace("'", "''") & "'"
                        ' Several rows can share one email; sorting ascending makes row 0 the one
                        ' with the lowest id_colegiado, and that row supplies every compared value
                        ' below.
                        dvBusquedaMember.Sort = "id_colegiado ASC"
                        If (dvBusquedaMember.Count > 0) Then
                            ' Se esta na nosa tabla de subscripcións veeremos se o miembro esta en MailChimp coas mesmas propiedades que alí
                            If (miembroMailChimp.Status = Models.Status.Subscribed) Then ' se non esta suscrito temos na nosa tabla de suscripcións que non debe estar ( ou é ex colexiado ) e non faremos nada
                                ' miremos se cambiaron as propiedades, cuidado que casi todo son merges
                                Dim bModificadosDatos As Boolean = False
                                ' Collects the tags that changed, separated by spaces, for the
                                ' report; for example a new name and a new training flag give
                                ' "FNAME SERV_FORMA ".
                                Dim sCamposModificados As String = ""
                                ' Each check compares one merge field with its table column and,
                                ' on a mismatch, overwrites the field on the fetched member object
                                ' and notes the tag. Nothing is sent per field; all changes go out
                                ' in a single call after the last check. Only the two name columns
                                ' are trimmed before comparing.
                                If Not miembroMailChimp.MergeFields("FNAME") = dvBusquedaMember(0)("nombre").ToString().Trim Then
                                    miembroMailChimp.MergeFields("FNAME") = dvBusquedaMember(0)("nombre").ToString().Trim
                                    sCamposModificados = sCamposModificados & "FNAME "
                                    bModificadosDatos = True
                                End If
                                If Not miembroMailChimp.MergeFields("LNAME") = dvBusquedaMember(0)("apellidos").ToString().Trim Then
                                    miembroMailChimp.MergeFields("LNAME") = dvBusquedaMember(0)("apellidos").ToString().Trim
                                    sCamposModificados = sCamposModificados & "LNAME "
                                    bModificadosDatos = True

                                End If
                                ' From here on the table values are compared and assigned as read,
                                ' without ToString or Trim.
                                If Not miembroMailChimp.MergeFields("NUMERO") = dvBusquedaMember(0)("id_colegiado") Then
                                    miembroMailChimp.MergeFields("NUMERO") = dvBusquedaMember(0)("id_colegiado")
                                    sCamposModificados = sCamposModificados & "NUMERO "
                                    bModificadosDatos = True

                                End If
                                If Not miembroMailChimp.MergeFields("DELEGACION") = dvBusquedaMember(0)("delegacion") Then
                                    miembroMailChimp.MergeFields("DELEGACION") = dvBusquedaMember(0)("delegacion")
                                    sCamposModificados = sCamposModificados & "DELEGACION "
                                    bModificadosDatos = True
                                End If
                                If Not miembroMailChimp.MergeFields("SERV_FORMA") = dvBusquedaMember(0)("serv_Formacion") Then
                                    miembroMailChimp.MergeFields("SERV_FORMA") = dvBusquedaMember(0)("serv_Formacion")
                                    sCamposModificados = sCamposModificados & "SERV_FORMA "
                                    bModificadosDatos = True
                                End If
                                If Not miembroMailChimp.MergeFields("SERV_CONCU") = dvBusquedaMember(0)("serv_Asesoramiento_Concursos") Then
                                    miembroMailChimp.MergeFields("SERV_CONCU") = dvBusquedaMember(0)("serv_Asesoramiento_Concursos")
                                    sCamposModificados = sCamposModificados & "SERV_CONCU "
                                    bModificadosDatos = True
                                End If
                                If Not miembroMailChimp.MergeFields("PERI_FOREN") = dvBusquedaMember(0)("peritos_forenses") Then
                                    miembroMailChimp.MergeFields("PERI_FOREN") = dvBusquedaMember(0)("peritos_forenses")
                                    sCamposModificados = sCamposModificados & "PERI_FOREN "
                                    bModificadosDatos = True
                                End If
                                If Not miembroMailChimp.MergeFields("SERV_PUBLI") = dvBusquedaMember(0)("serv_Publicaciones") Then
                                    miembroMailChimp.MergeFields("SERV_PUBLI") = dvBusquedaMember(0)("serv_Publicaciones")
                                    sCamposModificados = sCamposModificados & "SERV_PUBLI "
                                    bModificadosDatos = True
                                End If

                                If Not miembroMailChimp.MergeFields("SERV_EMAIL") = dvBusquedaMember(0)("serv_Email_profesional") Then
                                    miembroMailChimp.MergeFields("SERV_EMAIL") = dvBusquedaMember(0)("serv_Email_profesional")
                                    sCamposModificados = sCamposModificados & "SERV_EMAIL "
                                    bModificadosDatos = True
                                End If
                                If Not miembroMailChimp.MergeFields("SERV_NORMA") = dvBusquedaMember(0)("serv_Catalogo_Normativa") Then
                                    miembroMailChimp.MergeFields("SERV_NORMA") = dvBusquedaMember(0)("serv_Catalogo_Normativa")
                                    sCamposModificados = sCamposModificados & "SERV_NORMA "
                                    bModificadosDatos = True
                                End If
                                If Not miembroMailChimp.MergeFields("ADMITE_PUB") = dvBusquedaMember(0)("admite_publicidad") Then
                                    miembroMailChimp.MergeFields("ADMITE_PUB") = dvBusquedaMember(0)("admite_publicidad")
                                    sCamposModificados = sCamposModificados & "ADMITE_PUB "
                                    bModificadosDatos = True
                                End If
                                If Not miembroMailChimp.MergeFields("SUS_BOLETI") = dvBusquedaMember(0)("acepta_envios_Boletin") Then
                                    miembroMailChimp.MergeFields("SUS_BOLETI") = dvBusquedaMember(0)("acepta_envios_Boletin")
                                    sCamposModificados = sCamposModificados & "SUS_BOLETI "
                                    bModificadosDatos = True
                                End If
                                If Not miembroMailChimp.MergeFields("SUS_HAIMUL") = dvBusquedaMember(0)("acepta_envios_HaiMulleres") Then
                                    miembroMailChimp.MergeFields("SUS_HAIMUL") = dvBusquedaMember(0)("acepta_envios_HaiMulleres")
                                    sCamposModificados = sCamposModificados & "SUS_HAIMUL "
                                    bModificadosDatos = True
                                End If
                                If Not miembroMailChimp.MergeFields("QUERE_DOSI") = dvBusquedaMember(0)("acepta_envios_DosierPrensa") Then
                                    miembroMailChimp.MergeFields("QUERE_DOSI") = dvBusquedaMember(0)("acepta_envios_DosierPrensa")
                                    sCamposModificados = sCamposModificados & "QUERE_DOSI "
                                    bModificadosDatos = True
                                End If

                                ' An unchanged member costs no API call and is recorded as already
                                ' in sync.
                                If Not bModificadosDatos Then
                                    dTableUsuariosExistentesMailchimp.Rows.Add(New Object() {miembroMailChimp.EmailAddress, "Sincro_OK_non_actualizado", "", dvBusquedaMember(0)("id_colegiado")})
                                Else
                                    ' Sends the whole modified member object back, so every
                                    ' overwritten merge field is applied in one request.
                                    Await Manager.Members.AddOrUpdateAsync(m_Id_Lista_TORTAFEN_En_MailChimp, miembroMailChimp)
                                    dTableUsuariosExistentesMailchimp.Rows.Add(New Object() {miembroMailChimp.EmailAddress, "Sincro_OK_actualizado", sCamposModificados, dvBusquedaMember(0)("id_colegiado")})
                                End If
                            Else
                                ' Cleaned and every other non-subscribed status are only recorded;
                                ' no write is made to MailChimp for them.
                                If miembroMailChimp.Status = Models.Status.Cleaned Then
                                    dTableUsuariosExistentesMailchimp.Rows.Add(New Object() {miembroMailChimp.EmailAddress, "Suscrito_en_TORTAFEN_NON_en_Mailchimp", "cleaned en mailchimp", dvBusquedaMember(0)("id_colegiado")})
                                Else
                                    Dim sRazonUnsuscribe As String = ""
                                    ' The API may give no reason, in which case the note ends with
                                    ' an empty reason.
                                    If Not miembroMailChimp.UnsubscribeReason Is Nothing Then
                                        sRazonUnsuscribe = miembroMailChimp.UnsubscribeReason
                                    End If
                                    dTableUsuariosExistentesMailchimp.Rows.Add(New Object() {miembroMailChimp.EmailAddress, "Suscrito_en_TORTAFEN_NON_en_Mailchimp", "non cleaned en mailchimp, motivo informa API: " & sRazonUnsuscribe, dvBusquedaMember(0)("id_colegiado")}) ' hay varios
                                End If

                            End If

                        Else 'externo y non primeiro do colexio
                            ' Addresses containing the domain in this literal are left untouched
                            ' and are not recorded; every other member missing from the table is
                            ' handled by status below.
                            If Not miembroMailChimp.EmailAddress.ToString().Contains("@organizacion.example") Then

                                ' esta suscrito na lista de TORTAFEN pero nom na nosa tabla de suscripcions
                                ' unsubscribe
                                ' toda de inspeccion, consultoria, tasación, etc, como temos primeirar mail do colexio, saqueno
                                If (miembroMailChimp.Status = Models.Status.Subscribed) Then 'solo cuando  esta suscrito en mailchimp
                                    ' Changing the status on the fetched object and sending it
                                    ' back is what unsubscribes the member. With no table row, the
                                    ' NUMERO merge field fills the report's id column.
                                    miembroMailChimp.Status = Models.Status.Unsubscribed 'como pasamos o objeto permitimos cambiar o estado a ex colexiado aqui
                                    ' hacer o desuscrito
                                    Await Manager.Members.AddOrUpdateAsync(m_Id_Lista_TORTAFEN_En_MailChimp, miembroMailChimp)
                                    dTableUsuariosExistentesMailchimp.Rows.Add(New Object() {miembroMailChimp.EmailAddress, "NON_Suscrito_en_TORTAFEN_SI_en_Mailchimp", "desuscrito desde a API", miembroMailChimp.MergeFields("NUMERO")})
                                ElseIf (miembroMailChimp.Status = Models.Status.Cleaned) Then
                                    dTableUsuariosExistentesMailchimp.Rows.Add(New Object() {miembroMailChimp.EmailAddress, "NON_Suscrito_en_TORTAFEN_SI_en_Mailchimp", "cleaned en mailchimp", miembroMailChimp.MergeFields("NUMERO")})
                                ElseIf (miembroMailChimp.Status = Models.Status.Unsubscribed) Then ' estaba suscrito algunha vez pero xa non -- => ex colexiado que nos dou de baixa dos servixios diplomáticamente ;-)
                                    dTableUsuariosExistentesMailchimp.Rows.Add(New Object() {miembroMailChimp.EmailAddress, "NON_Suscrito_en_TORTAFEN_NON_en_Mailchimp", "estivo suscrito algunha vez", miembroMailChimp.MergeFields("NUMERO")})
                                End If
                            End If
                        End If
                    Next

                    ' A full page means more members may follow, so the offset moves forward by
                    ' one page; a shorter or empty page ends phase one.
                    If oColListaMiembros.Count = TAMANHO_PAGINA Then
                        iPrimeiroAPeticionar = iPrimeiroAPeticionar + TAMANHO_PAGINA
                    Else
                        bPodemosSeguirRecuperandoMiembros = False
                    End If
                End While

                ' Phase two walks the source table, the same one as dSet.Tables(0), looking for
                ' rows that phase one did not record.
                Dim dTableUsuariosSinExistenteNoGMesas As DataTable = New DataTable()
                If Not dSet Is Nothing Then
                    dTableUsuariosSinExistenteNoGMesas = dSet.Tables("dTableUsuariosOrigen")
                    For Each RowUsuarioSinExistenteNoGMesas As DataRow In dTableUsuariosSinExistenteNoGMesas.Rows
                        Dim dvBusqueda As DataView = New DataView(dTableUsuariosExistentesMailchimp)
                        ' Looks the row's email up among the members recorded in phase one, using
                        ' the same quote doubling as the other filters.
                        dvBusqueda.RowFilter = "email='" & RowUsuarioSinExistenteNoGMesas("email").ToString().Replace("'", "''") & "'"

                        ' Only emails that phase one did not record are added. Because this
                        ' results table is not updated here, duplicate emails in the source table
                        ' each trigger an add. The row processed last, the lowest id_colegiado
                        ' given the descending query order, is the one sent last.
                        If dvBusqueda.Count = 0 Then
                            ' non esta, o damos de alta
                            Dim miembro As Object

                            ' StatusIfNew subscribes the address only when MailChimp does not
                            ' already know it; the merge fields below are sent either way.
                            miembro = New Member() With {
                                      .EmailAddress = RowUsuarioSinExistenteNoGMesas("email"),
                                      .StatusIfNew = Models.Status.Subscribed,
                                      .EmailType = "html",
                                      .Language = "es_ES"
                            }

                            ' Merge fields are filled straight from the row, with no trimming,
                            ' under the same tags that phase one compares.
                            miembro.MergeFields.Add("FNAME", RowUsuarioSinExistenteNoGMesas.Item("nombre"))
                            miembro.MergeFields.Add("LNAME", RowUsuarioSinExistenteNoGMesas.Item("apellidos"))
                            miembro.MergeFields.Add("NUMERO", RowUsuarioSinExistenteNoGMesas.Item("id_colegiado"))
                            miembro.MergeFields.Add("DELEGACION", RowUsuarioSinExistenteNoGMesas.Item("delegacion"))
                            miembro.MergeFields.Add("SERV_FORMA", RowUsuarioSinExistenteNoGMesas.Item("serv_Formacion"))
                            miembro.MergeFields.Add("SERV_CONCU", RowUsuarioSinExistenteNoGMesas.Item("serv_Asesoramiento_Concursos"))
                            miembro.MergeFields.Add("PERI_FOREN", RowUsuarioSinExistenteNoGMesas.Item("peritos_forenses"))
                            miembro.MergeFields.Add("SERV_PUBLI", RowUsuarioSinExistenteNoGMesas.Item("serv_Publicaciones"))
                            miembro.MergeFields.Add("SERV_EMAIL", RowUsuarioSinExistenteNoGMesas.Item("serv_Email_profesional"))
                            miembro.MergeFields.Add("SERV_NORMA", RowUsuarioSinExistenteNoGMesas.Item("serv_Catalogo_Normativa"))
                            miembro.MergeFields.Add("ADMITE_PUB", RowUsuarioSinExistenteNoGMesas.Item("admite_publicidad"))
                            miembro.MergeFields.Add("SUS_BOLETI", RowUsuarioSinExistenteNoGMesas.Item("acepta_envios_Boletin"))
                            miembro.MergeFields.Add("SUS_HAIMUL", RowUsuarioSinExistenteNoGMesas.Item("acepta_envios_HaiMulleres"))
                            miembro.MergeFields.Add("QUERE_DOSI", RowUsuarioSinExistenteNoGMesas.Item("acepta_envios_DosierPrensa"))

                            ' A failing call ends the pass through the outer Catch; rows already
                            ' added in this pass stay added.
                            Await Manager.Members.AddOrUpdateAsync(m_Id_Lista_TORTAFEN_En_MailChimp, miembro)
                            ' Marks the row so the report includes it; rows left unmarked stay
                            ' DBNull and are skipped there.
                            RowUsuarioSinExistenteNoGMesas("accion") = "insertado"
                            RowUsuarioSinExistenteNoGMesas("observacions") = ""
                        End If
                    Next
                End If

                ' Counts only members recorded in phase one, so excluded-domain members and
                ' unrecorded statuses are not part of the figure written to the report.
                Dim nTotalUsuariosGanadoMailing As Integer
                If Not dTableUsuariosExistentesMailchimp Is Nothing Then
                    nTotalUsuariosGanadoMailing = dTableUsuariosExistentesMailchimp.Rows.Count
                End If

                ' The report header holds the start and end times and the two counts, followed by
                ' one tab-separated line per action.
                Dim sFinalizacionSinc As String = Now.ToString
                oLogSincro = New StringBuilder(1488)
                oLogSincro.Append("Inicio da sincronización: " & sComienzoSinc & vbCrLf)
                oLogSincro.Append("Fin da sincronización: " & sFinalizacionSinc & vbCrLf)
                oLogSincro.Append("Número de filas en táboa TORTAFEN: " & nTotalFilasColegiados.ToString & vbCrLf)
                oLogSincro.Append("Número de rexistros en lista mailchimp: " & nTotalUsuariosGanadoMailing.ToString() & vbCrLf)

                ' componemos datos de mandar los cambios al csv
                Dim dTableUsuariosSubscritosEnMailChimp As DataTable = New DataTable()

                Dim columnEmailSubscrito1 As DataColumn = New DataColumn("email")
                dTableUsuariosSubscritosEnMailChimp.Columns.Add(columnEmailSubscrito1)
                Dim columnAccionSubscrito1 As DataColumn = New DataColumn("accion")
                dTableUsuariosSubscritosEnMailChimp.Columns.Add(columnAccionSubscrito1)
                Dim columnObservacionsSubscrito1 As DataColumn = New DataColumn("observacions")
                dTableUsuariosSubscritosEnMailChimp.Columns.Add(columnObservacionsSubscrito1)
                Dim columnIdColegiadoSubscrito1 As DataColumn = New DataColumn("id_colegiado")
                dTableUsuariosSubscritosEnMailChimp.Columns.Add(columnIdColegiadoSubscrito1)


                ' Rows added in phase two are listed first, then every member recorded in phase
                ' one.
                For Each rowFilaEmail As DataRow In dTableUsuariosSinExistenteNoGMesas.Rows
                    ' AndAlso skips the comparison for DBNull, which marks rows that phase two did
                    ' not add.
                    If Not IsDBNull(rowFilaEmail("accion")) AndAlso rowFilaEmail("accion") <> "" Then
                        oLogSincro.Append(rowFilaEmail("email") & vbTab & rowFilaEmail("accion") & vbTab & rowFilaEmail("observacions") & vbTab & rowFilaEmail("id_colegiado") & vbCrLf)
                        dTableUsuariosSubscritosEnMailChimp.Rows.Add(New Object() {rowFilaEmail("email"), rowFilaEmail("accion"), rowFilaEmail("observacions"), rowFilaEmail("id_colegiado")})
                    End If
                Next

                For Each rowFilasemail As DataRow In dTableUsuariosExistentesMailchimp.Rows
                    oLogSincro.Append(rowFilasemail("email") & vbTab & rowFilasemail("accion") & vbTab & rowFilasemail("observacions") & vbTab & rowFilasemail("id_colegiado") & vbCrLf)
                    dTableUsuariosSubscritosEnMailChimp.Rows.Add(New Object() {rowFilasemail("email"), rowFilasemail("accion"), rowFilasemail("observacions"), rowFilasemail("id_colegiado")})
                Next

                ' Tick count makes each file name unique, and the prefix is what the cleanup at
                ' the start of the next pass looks for.
                sAbsolutePath = Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath"), "SincroMailChimp_" & Now.Ticks.ToString)
                If Not oLogSincro Is Nothing Then
                    IOUtils.CreateFile(oLogSincro.ToString, sAbsolutePath)
                Else
                    IOUtils.CreateFile("Log vacio", sAbsolutePath)
                End If

                ' A failed send raises LogSavedException into the outer Catch, which writes a
                ' second report file and tries to mail an error notice instead.
                SincroMailChimp.NotificaMail("Sincro mailchimp", "Sincro mailchimp", "Proceso finalizado. Log en adxunto", "informatica@organizacion.example", sAbsolutePath)
                ' Waits two seconds before deleting the attachment. If the delete fails, the error
                ' only goes to debug output and the file is removed by the next pass's cleanup.
                System.Threading.Thread.Sleep(2000)
                If sAbsolutePath <> "" AndAlso File.Exists(sAbsolutePath) Then
                    Try
                        File.Delete(sAbsolutePath)
                    Catch exBorrandoHistorico As Exception
                        ' trataremolo axiña
                        Debug.WriteLine(exBorrandoHistorico.ToString)
                    End Try
                End If
                ' Normal end of a pass; the next pass starts after the configured pause unless the
                ' flag has been cleared.
                System.Threading.Thread.Sleep(m_iMilliSecondsToSleepHilo)
            Catch ex As Exception
                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, {"Error sincro mailchimp"})
                Try
                    sAbsolutePath = Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath"), "SincroMailChimp_" & Now.Ticks.ToString)
                    ' oLogSincro is still Nothing when the failure came before the report stage,
                    ' and then the file holds only the fixed placeholder text.
                    If Not oLogSincro Is Nothing Then
                        IOUtils.CreateFile(oLogSincro.ToString, sAbsolutePath)
                    Else
                        IOUtils.CreateFile("Log vacio", sAbsolutePath)
                    End If
                    ' When an inner exception is present, its message is the one mailed.
                    Dim sMensaxeErro As String = ex.Message
                    If Not ex.InnerException Is Nothing Then
                        sMensaxeErro = ex.InnerException.Message
                    End If
                    ' Any failure while writing or mailing the error report is swallowed so the
                    ' loop survives.
                    SincroMailChimp.NotificaMail("Sincro mailchimp error", "Sincro mailchimp error", sMensaxeErro, "informatica@organizacion.example", sAbsolutePath)
                Catch exMandoCorreo As Exception
                    ' aquí non imos a facer nada.
                End Try
                ' Failed passes wait the same interval as successful ones before retrying.
                System.Threading.Thread.Sleep(m_iMilliSecondsToSleepHilo)
            End Try

        End While


    End Sub

End Class
