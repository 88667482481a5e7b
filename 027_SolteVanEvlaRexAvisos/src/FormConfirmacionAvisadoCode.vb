' Drives a notice-confirmation form from the outside: it keeps the form and a notice id, and each
' handler either closes the form, sends the form's HTML message to a server-side notice manager,
' or prints or opens the notice's PDF attachments. Attachments come from the form's pipe-separated
' list, are read as bytes from a configured documents folder, written under a temporary folder
' beside the executable, and then printed or opened. Every method logs unexpected exceptions
' remotely and throws a LogSavedException instead, while passing an existing LogSavedException
' through unchanged, so callers only ever receive that one type.
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Seguridad

Imports System.Configuration
Imports Generic.ServiceComponents

Public Class FormConfirmacionAvisadoCode

    ''' <summary>
    ''' Resource keys, resolved through ResourcesPool.GetString when the success message is shown.
    ''' </summary>
    Private KEY_AVISO_CERRADO As String = "TextAvisoConfirmadoYCerrado"
    Private KEY_AVISO_GUARDADO As String = "TextAvisoCambiado"
    ''' <summary>
    ''' Suffix for the temporary print files: a tick count of 12345 gives the file name
    ''' 12345avisospdf.pdf.
    ''' </summary>
    Private Const AVISOSPDF As String = "avisospdf"
    Private m_frmMeFormConfirmacionAvisado As FormConfirmacionAvisado
    Private m_iIdAviso As Integer

    ''' <summary>
    ''' Only stores the form and notice id that every handler below relies on; nothing is loaded
    ''' from the server here.
    ''' </summary>
    Public Sub New(ByRef frmFormConfirmacionAvisado As FormConfirmacionAvisado, ByVal iIdAviso As Integer)
        Try
            m_frmMeFormConfirmacionAvisado = frmFormConfirmacionAvisado
            m_iIdAviso = iIdAviso
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Public Sub WinButtonCancelar_Click()
        Try
            m_frmMeFormConfirmacionAvisado.Close()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' ConfirmarAviso closes the form before the message is shown, and if it throws, no
    ''' confirmation message appears.
    ''' </summary>
    Public Sub WinButtonConfirmar_Click()
        Try
            ConfirmarAviso()
            MensajeConfirmarAviso()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Saves the edited text without confirming the notice; the Finally block restores the cursor
    ''' even when the save or the message fails.
    ''' </summary>
    Public Sub buttonAceptar_Click()

        Try
            m_frmMeFormConfirmacionAvisado.Cursor = Cursors.WaitCursor
            AceptarAviso()
            Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(KEY_AVISO_GUARDADO))
            m_frmMeFormConfirmacionAvisado.Cursor = Cursors.Default
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_frmMeFormConfirmacionAvisado.Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub AceptarAviso()

        Try
            Dim oGestorAvisosServidor As New ComponentesDeServidor.Avisos.GestorAvisos
            Dim sHtml As String
            sHtml = m_frmMeFormConfirmacionAvisado.UcHtmlMensaje.DocumentHTML
            ' Collapses doubled angle brackets before saving; for example "<<b>>" becomes "<b>"
            ' after the first two replacements.
            sHtml = sHtml.Replace("<<", "<")
            sHtml = sHtml.Replace(">>", ">")
            sHtml = sHtml.Replace("> >", ">")
            ' The connected-user state is passed wrapped in an object array, unlike the plain
            ' argument that ConfirmarAviso sends.
            oGestorAvisosServidor.CanbiarTextoDeAvisoEnEspera(m_iIdAviso, sHtml, _
                   New Object() {EstadoDeUsuario.UsuarioConectado})
            oGestorAvisosServidor = Nothing
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
    Private Sub ConfirmarAviso()

        Try
            Dim oGestorAvisosServidor As New ComponentesDeServidor.Avisos.GestorAvisos
            ' Sends the HTML exactly as the control holds it, without the bracket cleanup done in
            ' AceptarAviso.
            oGestorAvisosServidor.ConfirmarAviso(m_iIdAviso, EstadoDeUsuario.UsuarioConectado, _
                m_frmMeFormConfirmacionAvisado.UcHtmlMensaje.DocumentHTML)
            oGestorAvisosServidor = Nothing
            ' The form closes only after the server call returns; on an exception it stays open.
            m_frmMeFormConfirmacionAvisado.Close()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Private Sub MensajeConfirmarAviso()
        Try
            Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(KEY_AVISO_CERRADO))
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Prints the HTML body through the control first, then sends each PDF attachment to the system
    ''' print handler.
    ''' </summary>
    Friend Sub ImprimirAviso()
        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim oEntidad As New ComponentesDeServidor.Entidad
        Dim bContenido As Byte()
        Try
            m_frmMeFormConfirmacionAvisado.UcHtmlMensaje.PrintDocument()
            Dim sDirTemporales As String
            ' The temporary folder is the CarpetaTemporales app setting resolved against the
            ' startup path, and it is created on demand inside the loop.
            sDirTemporales = IO.Path.Combine(Application.StartupPath, ConfigurationSettings.AppSettings.Get("CarpetaTemporales"))
            Dim sDir As String
            sDir = oEntidad.GetPathConfig("DocumentacionDocumentos")
            Dim sArrayAdjuntos As String()
            ' Empty entries are skipped, so "a.pdf||b.pdf|" yields four entries but prints only
            ' two files.
            sArrayAdjuntos = m_frmMeFormConfirmacionAvisado.m_sAdjuntos.Split("|")
            Dim i As Integer
            For i = 0 To sArrayAdjuntos.GetLength(0) - 1
                If sArrayAdjuntos(i) <> "" Then
                    bContenido = oDocumento.GetBytesFromPdf(IO.Path.Combine(sDir, sArrayAdjuntos(i)))
                    If Not IO.Directory.Exists(sDirTemporales) Then
                        IO.Directory.CreateDirectory(sDirTemporales)
                    End If
                    Dim ahora As Date
                    ahora = Now()
                    Dim ticks As Long
                    ticks = ahora.Ticks
                    Dim nameTemporal As String
                    ' The file name comes from the current clock's tick count, so each attachment
                    ' gets its own temporary file name when the ticks differ.
                    nameTemporal = ticks.ToString()
                    Dim sRutaFichero As String
                    sRutaFichero = sDirTemporales & "\" & nameTemporal & AVISOSPDF & ".pdf"
                    ' A failed delete of an existing file is ignored, and CreateFile then writes
                    ' to the same path.
                    Try
                        If System.IO.File.Exists(sRutaFichero) Then
                            System.IO.File.Delete(sRutaFichero)
                        End If
                    Catch ex As Exception
                    End Try

                    IOUtils.CreateFile(bContenido, sRutaFichero)

                    ' The "print" verb asks the shell to print with the application registered for
                    ' PDF files, without showing a window.
                    Dim myProcess As New Process()
                    myProcess.StartInfo.Verb = "print"
                    myProcess.StartInfo.FileName = sRutaFichero
                    myProcess.StartInfo.CreateNoWindow = True
                    myProcess.Start()

                    ' Waits at most one second, then releases the process handle; printing may
                    ' still be under way when the loop moves on.
                    myProcess.WaitForExit(1000)
                    myProcess.Close()

                End If
            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens each attachment instead of printing it, writing it into a subfolder named after the
    ''' recipient text box.
    ''' </summary>
    Friend Sub pictureadjuntos_Click()
        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim oEntidad As New ComponentesDeServidor.Entidad
        Dim bContenido As Byte()
        Try
            Dim sDirTemporales As String
            sDirTemporales = IO.Path.Combine(Application.StartupPath, ConfigurationSettings.AppSettings.Get("CarpetaTemporales"))
            Dim sUSuario As String
            sUSuario = m_frmMeFormConfirmacionAvisado.WinTextBoxDestinatario.Text
            Dim sArrayAdjuntos As String()
            sArrayAdjuntos = m_frmMeFormConfirmacionAvisado.m_sAdjuntos.Split("|")
            Dim sDir As String
            sDir = oEntidad.GetPathConfig("DocumentacionDocumentos")
            Dim i As Integer
            For i = 0 To sArrayAdjuntos.GetLength(0) - 1
                If sArrayAdjuntos(i) <> "" Then
                    ' The wait cursor is set only when a non-empty entry exists; the Finally block
                    ' always resets it.
                    m_frmMeFormConfirmacionAvisado.Cursor = Cursors.WaitCursor
                    bContenido = oDocumento.GetBytesFromPdf(IO.Path.Combine(sDir, sArrayAdjuntos(i)))
                    If Not IO.Directory.Exists(sDirTemporales) Then
                        IO.Directory.CreateDirectory(sDirTemporales)
                    End If
                    Dim ahora As Date
                    ahora = Now()
                    Dim ticks As Long
                    ticks = ahora.Ticks
                    Dim nameTemporal As String
                    nameTemporal = ticks.ToString()
                    Dim sPath As String
                    If Not IO.Directory.Exists(sDirTemporales & "\" & sUSuario) Then
                        IO.Directory.CreateDirectory(sDirTemporales & "\" & sUSuario)
                    End If
                    ' The original file name is kept, so opening the same attachment again writes
                    ' to the same path.
                    sPath = sDirTemporales & "\" & sUSuario & "\" & IOUtils.GetFileNameFromPath(sArrayAdjuntos(i))
                    IOUtils.CreateFile(bContenido, sPath)
                    ' StartFile opens the written file, once for each non-empty entry.
                    IOUtils.StartFile(sPath)
                End If
            Next

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_frmMeFormConfirmacionAvisado.Cursor = Cursors.Default
        End Try

    End Sub

    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
    ''' <summary>
    ''' Prints first, then asks whether to confirm; answering No closes the form without changing
    ''' anything on the server.
    ''' </summary>
    Friend Sub ImprimirYConfirmarAviso()
        Try
            ImprimirAviso()
            If Gui.Forms.WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageImprimirYConfirmar"), _
            MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                Dim oGestorAvisosServidor As New ComponentesDeServidor.Avisos.GestorAvisos
                ' Changes the notice state on the server, passing False, before the channel check
                ' decides whether a confirmation follows.
                oGestorAvisosServidor.CambiarEstadoAviso(m_iIdAviso, False, New Object() {EstadoDeUsuario.UsuarioConectado})
                ' Channel types 3 and 6 only close the form; every other channel also confirms,
                ' and ConfirmarAviso closes the form itself.
                If m_frmMeFormConfirmacionAvisado.m_iTipoCanal <> 3 And m_frmMeFormConfirmacionAvisado.m_iTipoCanal <> 6 Then
                    ConfirmarAviso()
                Else
                    m_frmMeFormConfirmacionAvisado.Close()
                End If

            Else
                m_frmMeFormConfirmacionAvisado.Close()
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
End Class
