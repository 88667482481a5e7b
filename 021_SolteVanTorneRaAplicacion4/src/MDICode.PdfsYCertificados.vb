' Runs the Tools-menu actions of the main MDI window: rotating and signing PDFs picked in a file
' dialog, showing the client's certificates, renewing the user's certificate on a token, opening a
' configured web address, and making and restoring backups. Each handler gathers input through
' dialogs, sets the main form's cursor to wait while it works, resets it in Finally, and passes
' the real work to other forms and components. Exceptions follow one pattern: a LogSavedException
' is rethrown unchanged, and any other exception is written to the remote log and replaced by a
' new LogSavedException. Certificate renewal and restore first close all tabs through
' CerrarTodasPestanias and stop when it returns False.
Imports SolteVan.TorneRa.Seguridad
Imports Generic.ServiceComponents
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Resources
Imports Generic.Security
Imports Generic.UtilityForms
Imports SolteVan.TorneRa.ColasTrabajo
Imports Gui.Forms
Imports Generic.Databases
Imports SolteVan.TorneRa
Imports System.Configuration
Imports SolteVan.TorneRa.Avisos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex

Partial Public Class MDICode
#Region " Menú Herramientas "

    ''' <summary>
    ''' Builds a two-column table of the chosen PDF paths and their last-modified dates and hands it
    ''' to FormRotarPdfs, shown modally. The first column's header comes from the resource pool and
    ''' the second is the fixed name "Fecha_Creacion", so the form is expected to read columns by
    ''' position or by that name.
    ''' </summary>
    Friend Sub MenuHerramientasRotarPdfs_Click()
        Dim lLastException As LogSavedException
        Dim lNumFicheros As Integer
        Try
            Dim ldtListadoFicheros As DataTable
            Dim lrowFichero As DataRow
            Dim lInitialDirectory As String

            ldtListadoFicheros = New DataTable
            ldtListadoFicheros.Columns.Add(ResourcesPool.GetString("TextMenuArchivo"), Type.GetType("System.String"))
            ldtListadoFicheros.Columns.Add("Fecha_Creacion", Type.GetType("System.String"))

            Dim lFileExplorer As New OpenFileDialog
            lFileExplorer.Multiselect = True
            lFileExplorer.RestoreDirectory = True
            lFileExplorer.Title = ResourcesPool.GetString("TextSeleccionPdfsAplicarOrientacion")
            lFileExplorer.Filter = "EXTENSION_FICHERO_PDF (*.pdf)|*.pdf"

            If lFileExplorer.ShowDialog = Windows.Forms.DialogResult.OK Then
                m_frmMeMDI.Cursor = Cursors.WaitCursor
                For Each lFile As String In lFileExplorer.FileNames
                    ' The counter includes names that the extension test below rejects. The form
                    ' therefore opens whenever the dialog returned any name, even if the table
                    ' ended up with no rows.
                    lNumFicheros += 1
                    ' DoEvents before and after each file lets the window repaint and process
                    ' messages while a large selection is read.
                    Application.DoEvents()
                    ' Lowercasing before the comparison means "Report.PDF" is accepted as well as
                    ' "report.pdf".
                    If IOUtils.GetFileExtension(lFile).ToLower = ".pdf" Then
                        lrowFichero = ldtListadoFicheros.NewRow()
                        lrowFichero.Item(0) = lFile
                        lrowFichero.Item(1) = Generic.ServiceComponents.IOUtils.GetLastModifyDateTime(lFile)
                        ldtListadoFicheros.Rows.Add(lrowFichero)
                        ' Accepting changes after each add leaves every row in the Unchanged
                        ' state, so the form receives rows that do not count as pending inserts.
                        ldtListadoFicheros.AcceptChanges()
                    End If
                    Application.DoEvents()
                Next

                If lNumFicheros > 0 Then

                    Dim lform As FormRotarPdfs = New FormRotarPdfs(ldtListadoFicheros)
                    lform.ChangeLanguage(ResourcesPool.Manager)
                    lform.ChangeColor()
                    lform.ShowDialog()
                    ' A form shown with ShowDialog is not disposed when it closes, so it is
                    ' disposed explicitly here.
                    lform.Dispose()
                End If
            End If


        Catch ex As LogSavedException
            lLastException = ex
            Throw lLastException

        Catch ex As Exception
            ' The original exception is not passed to the new LogSavedException, so its details
            ' are kept only by this log call.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on every exit, including a cancelled dialog where the cursor was never changed.
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Signs each chosen PDF with one certificate picked in FormCertificadosCliente. A failed file
    ''' shows its own error and the loop goes on. The success message appears once if at least one
    ''' file was signed, so a batch of three with one failure shows one error followed by the
    ''' success message.
    ''' </summary>
    Friend Sub MenuHerramientasFirmarPdf_Click()
        Dim lOp As OpenFileDialog
        Dim lFrmCert As FormCertificadosCliente
        ' Becomes True at the first successful signature and is not reset, which is what lets
        ' partial batches still report success.
        Dim lCheck As Boolean = False
        Dim lCerfificadoFirma As System.Security.Cryptography.X509Certificates.X509Certificate2
        Try
            lOp = New OpenFileDialog
            lOp.RestoreDirectory = True
            lOp.Multiselect = True
            lOp.Title = ResourcesPool.GetString("TextSeleccionArchivosFirmar")
            lOp.Filter = ResourcesPool.GetString("TextFiltroArchivosPdf") & "|*.pdf"
            Dim lDialogResult As DialogResult = lOp.ShowDialog
            If lDialogResult = Windows.Forms.DialogResult.OK Then
                m_frmMeMDI.Cursor = Cursors.WaitCursor

                lFrmCert = New FormCertificadosCliente
                lFrmCert.ChangeLanguage(ResourcesPool.Manager)
                lDialogResult = lFrmCert.ShowDialog
                If lDialogResult = Windows.Forms.DialogResult.OK Then
                    lCerfificadoFirma = lFrmCert.Certificado
                    ' The form is disposed as soon as the certificate has been read; the Finally
                    ' block disposes it again on every path.
                    lFrmCert.Dispose()
                    ' Repaints the main window where the certificate dialog was before the signing
                    ' loop holds the UI thread.
                    m_frmMeMDI.Refresh()
                    If lCerfificadoFirma IsNot Nothing Then
                        Dim lRet As Boolean
                        Dim lCertificadoTORTAFEN As New CertificadoTORTAFEN
                        Dim lFechaFirmado As Date

                        Application.DoEvents()
                        For Each lFichero As String In lOp.FileNames
                            ' lFechaFirmado is passed to each call and is not read afterwards in
                            ' this method.
                            lRet = lCertificadoTORTAFEN.FirmarArchivo(lFichero, lCerfificadoFirma, -1, lFechaFirmado)
                            If lRet Then
                                lCheck = True
                            Else
                                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorFirmando") & " " & lFichero)
                            End If
                        Next
                        If lCheck Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextFirmadoConExito"))
                        End If
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
            ' The IsNot Nothing checks cover exceptions raised before either object was created,
            ' because both are declared without a value.
            If lOp IsNot Nothing Then
                lOp.Dispose()
                lOp = Nothing
            End If
            If lFrmCert IsNot Nothing Then
                lFrmCert.Dispose()
                lFrmCert = Nothing
            End If

        End Try
    End Sub

    '''<summary>Presenta Formulario con los Certificados del Cliente</summary>
    Friend Sub MenuHerramientasVerCertificados()
        Dim lFormulario As FormCertificadosCliente
        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor
            m_frmMeMDI.Refresh()
            lFormulario = New FormCertificadosCliente
            lFormulario.ChangeLanguage(ResourcesPool.Manager)
            lFormulario.ChangeColor()
            ' Sets the group box caption from the resources; the signing handler leaves the
            ' caption as the form defines it.
            lFormulario.TextoTituloGroupBoxCertificados = ResourcesPool.GetString("TextCertificados")

            If lFormulario.ShowDialog = Windows.Forms.DialogResult.OK Then
                lFormulario.Close()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Disposal sits in Finally so the form is released whatever the dialog result or
            ' exception.
            If lFormulario IsNot Nothing Then lFormulario.Dispose()
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Renews the signed-in user's certificate on a token. It checks the OS, confirms the inserted
    ''' token belongs to the current entity, downloads the user's PFX through one of two sync
    ''' components, asks for the PIN, prepares the token, imports the PFX, then asks for renewal and
    ''' resynchronizes the certificate table. If no PFX can be downloaded, it asks FirmaDigital
    ''' whether the certificate is near expiry. Outcomes other than a clean renewal are reported
    ''' through NotificaSincronizacion.
    ''' </summary>
    Friend Sub MenuHerramientasRenovarCertificado_Click()
        Dim lEnviarRecibir As EnviarRecibir
        Dim lMejoraEnviarRecibir As MejoraEnviarRecibir
        Dim lPIN As String
        Dim lUsarMejoraEnviarRecibir As Boolean
        Dim lRutaPFXDescargado As String
        Dim lPassword As String
        Dim lDatoPFX As String
        Dim lRutaPFX As String
        Dim lNumDiasAvisoCaducidadCertificado As String
        Dim lUsar As Boolean
        Dim lImportarCorrecto As Boolean
        Dim lAuth As Generic.Security.Authentication
        Dim lPasswordPFX As String
        Dim lResultDialog As DialogResult
        Dim lCheckToken As Boolean
        Dim lAuthTortafen As New SolteVan.EvlaRex.Seguridad.Autenticacion

        Try

            ' Any Windows reporting major version 6 or above with minor version 2 or above is
            ' refused here, so 6.2 and 6.3 stop while 6.1 and 10.0 go on. Both comparisons are
            ' always evaluated, since And does not short-circuit.
            Dim lEsWin8 As Boolean = Environment.OSVersion.Platform = PlatformID.Win32NT And Environment.OSVersion.Version.Major >= 6 And Environment.OSVersion.Version.Minor >= 2
            If lEsWin8 Then
                WinMsgForm.ShowError("Opción no disponible en Windows 8")
                Return
            End If

            ' A missing key gives Nothing, which VB's = treats as equal to "" in the later test,
            ' so a missing setting also ends up as "1".
            lNumDiasAvisoCaducidadCertificado = ConfigurationSettings.AppSettings("NumDiasAvisoCaducidadCertificado")

            ' The flag decides which sync component handles every later sync call. Only the chosen
            ' one is created, so each later call must test the same flag.
            If Util_EnviarRecibir.CompruebaNuevaSincro() Then
                lUsarMejoraEnviarRecibir = True
            End If

            lAuth = New Generic.Security.Authentication

            ' An inserted token whose entity id matches the user passes without a prompt. A
            ' foreign token or no token shows the token window, and OK there counts as
            ' confirmation.
            If lAuth.IsTokenInserted Then
                If lAuthTortafen.DameIdEntidadDeToken <> EstadoDeUsuario.IdEntidadUsuario Then

                    lResultDialog = WinMsgForm.ShowTokenWindow(ResourcesPool.GetString("TextTokenInsertadoNodeUsuario"))
                    If lResultDialog = Windows.Forms.DialogResult.OK Then
                        lCheckToken = True
                    Else
                        lCheckToken = False
                    End If
                Else
                    lCheckToken = True
                End If
            Else

                lResultDialog = WinMsgForm.ShowTokenWindow(ResourcesPool.GetString("Textinsertartoken"))
                If lResultDialog = Windows.Forms.DialogResult.OK Then
                    lCheckToken = True
                Else
                    lCheckToken = False
                End If

            End If
            ' Because of AndAlso, tabs are closed only when the token step was confirmed.
            If lCheckToken AndAlso CerrarTodasPestanias() Then

                ' Both conditions are tested again because the user may have changed the token
                ' while the window was open. Confirming the window without a matching token ends
                ' the method with no message.
                If lAuth.IsTokenInserted AndAlso lAuthTortafen.DameIdEntidadDeToken = EstadoDeUsuario.IdEntidadUsuario Then
                    If lUsarMejoraEnviarRecibir Then
                        lMejoraEnviarRecibir = New MejoraEnviarRecibir
                    Else
                        lEnviarRecibir = New EnviarRecibir
                    End If

                    m_frmMeMDI.Cursor = Cursors.WaitCursor
                    ' The entity id is a string converted with CDbl; a negative value causes a
                    ' certificate-table sync before the download.
                    If CDbl(EstadoDeUsuario.IdEntidadUsuario) < 0 Then
                        If lUsarMejoraEnviarRecibir Then
                            lMejoraEnviarRecibir.SincronizaTablaCertificados()
                        Else
                            lEnviarRecibir.SincronizaTablaCertificados()
                        End If

                    End If
                    'descargo el certificado pfx para poder renovar 
                    If lUsarMejoraEnviarRecibir Then
                        ' The three variables passed here are read afterwards, which is how the
                        ' downloaded path, its password and its data reach the import step.
                        lUsar = lMejoraEnviarRecibir.DescargarpfxColegiado(lRutaPFXDescargado, lPassword, lDatoPFX)
                    Else
                        lUsar = lEnviarRecibir.DescargarpfxColegiado(lRutaPFXDescargado, lPassword, lDatoPFX)
                    End If
                    m_frmMeMDI.Cursor = Cursors.Default
                    If lUsar Then
                        ' Only the file name of the download is kept and placed under the
                        ' configured certificates folder. For example, "C:\tmp\abc.pfx" with
                        ' RutaCertificados resolving to "D:\App\Certs" gives
                        ' "D:\App\Certs\pfx\abc.pfx", the path later given to ImportPFX and
                        ' deleted.
                        Dim lRutaFisica As String = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaCertificados") & "\" & "pfx" & "\"
                        lRutaPFX = lRutaFisica & IOUtils.GetFileNameFromPath(lRutaPFXDescargado)

                        Dim lModelDialogInputBox As New FormInputBox

                        lModelDialogInputBox.ResourceKeyForQuestion = "TextIntroducirPINParaAutenticacionToken"
                        lModelDialogInputBox.ResourceKeyForTitle = "TextFormInputBoxPIN"
                        lModelDialogInputBox.IsPassword = True
                        lModelDialogInputBox.Text = "Pin"
                        lModelDialogInputBox.ChangeLanguage(ResourcesPool.Manager)

                        ' The DialogResult is stored as an Integer and compared with enum members
                        ' below. lPIN is assigned only when the result is OK.
                        Dim lDevuelto As Integer = lModelDialogInputBox.ShowDialog

                        If lDevuelto = DialogResult.OK Then
                            lPIN = lModelDialogInputBox.Respuesta
                            If lPIN = "" Then lPIN = " " 'Si el pin es nulo le paso un carácter en blanco para
                            'no entrar en un loop infinito más tarde
                        End If

                        lModelDialogInputBox.Close()
                        lModelDialogInputBox.Refresh()
                        lModelDialogInputBox.Dispose()
                        ' Repaints the main window before the long token operations, which run on
                        ' the UI thread.
                        m_frmMeMDI.Refresh()
                        If lDevuelto = DialogResult.OK Then
                            ActualizaInfoProgreso(ResourcesPool.GetString("TextRenovandoCertificado"), False, True)
                            Dim lRutaPath As String
                            Dim lIdToken As Integer
                            lAuth = New Generic.Security.Authentication
                            ' TokenOpen returns the handle used by CheckPIN, ImportPFX and
                            ' TokenClose. Each branch below closes and reopens it around
                            ' InitializeToken.
                            lIdToken = lAuth.TokenOpen
                            If lAuth.CheckPIN(lPIN, lIdToken) Then
                                m_frmMeMDI.Cursor = Cursors.WaitCursor
                                lPasswordPFX = lPassword
                                lAuth.TokenClose(lIdToken)
                                ' lUsar is reused here and now holds the InitializeToken result.
                                ' At the end it chooses between the two success messages, so a
                                ' token that is wiped rather than initialized ends with the second
                                ' message and a notification.
                                lUsar = lAuth.InitializeToken(lPIN, "Datakey RSA CSP", 1, lPasswordPFX, lPassword)
                                If lUsar Then 'si ha conseguido inicializar el token
                                    lAuth.TokenClose(lIdToken)
                                    lIdToken = lAuth.TokenOpen

                                    If lAuth.CheckPIN(lPIN, lIdToken) Then
                                        ' ImportPFX returns a number, and any nonzero value is
                                        ' counted as a successful import.
                                        lImportarCorrecto = lAuth.ImportPFX(lIdToken, lRutaPFX, lDatoPFX, lPasswordPFX, lPassword) <> 0
                                    End If

                                Else ' si ya estaba inicializado 
                                    lAuth.TokenClose(lIdToken)
                                    lIdToken = lAuth.TokenOpen
                                    ' All certificates and keys are deleted before the import, so
                                    ' the token holds only what the new PFX brings.
                                    lAuth.CheckPIN(lPIN, lIdToken)
                                    'borro todos los certificados
                                    lAuth.DeleteCertificate(lIdToken)
                                    'borro todas las claves públicas
                                    lAuth.DeletePublicKey(lIdToken)
                                    'borro todas las claves privadas
                                    lAuth.DeletePrivateKey(lIdToken)
                                    lPasswordPFX = lPassword
                                    lImportarCorrecto = lAuth.ImportPFX(lIdToken, lRutaPFX, lDatoPFX, lPasswordPFX, lPassword) <> 0
                                End If
                                lAuth.TokenClose(lIdToken)
                                'usando el certificado descargado anteriormente, el PIN y la password necesitamos renovar el certificado del usuario
                                m_frmMeMDI.Cursor = Cursors.WaitCursor
                                ' The local PFX copy is deleted right after the import whatever
                                ' its result; Finally repeats the check for paths that leave
                                ' early.
                                If IO.File.Exists(lRutaPFX) Then
                                    IO.File.Delete(lRutaPFX)
                                End If
                                If lImportarCorrecto Then
                                    ActualizaInfoProgreso(ResourcesPool.GetString("TextRenovandoCertificado"), False, True)
                                    ' The renewal runs only after a successful import, and the
                                    ' table is synchronized afterwards so it picks up the renewed
                                    ' certificate.
                                    If lUsarMejoraEnviarRecibir Then
                                        lMejoraEnviarRecibir.RenovarCertificado()
                                    Else
                                        lEnviarRecibir.RenovarCertificado()
                                    End If

                                    m_frmMeMDI.Cursor = Cursors.WaitCursor
                                    If lUsarMejoraEnviarRecibir Then
                                        lMejoraEnviarRecibir.SincronizaTablaCertificados()
                                    Else
                                        lEnviarRecibir.SincronizaTablaCertificados()
                                    End If
                                    m_frmMeMDI.Cursor = Cursors.Default
                                    CierraInfoProgreso()
                                    If lUsar Then
                                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCertificadoRenovadoActualizado"))
                                    Else
                                        NotificaSincronizacion(EstadoDeUsuario.IdEntidadUsuario, ResourcesPool.GetString("TextNotificandoRenovacionCertificado"), Now.ToString & "  El usuario renovó el certificado pero no se actualizó para web", Nothing, Nothing, Nothing)
                                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCertificadoRenovado"))
                                    End If
                                Else
                                    CierraInfoProgreso()
                                    NotificaSincronizacion(EstadoDeUsuario.IdEntidadUsuario, ResourcesPool.GetString("TextNotificandoRenovacionCertificado"), Now.ToString & "  El usuario intento renovar el certificado y a pesar de que se ha podido autenticar el PIN, no se ha podido importar el PFX Correctamente ", Nothing, Nothing, Nothing)
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextDefaultError"))
                                End If
                            ElseIf lDevuelto <> DialogResult.Cancel Then
                                lAuth.TokenClose(lIdToken)
                                CierraInfoProgreso()
                                NotificaSincronizacion(EstadoDeUsuario.IdEntidadUsuario, ResourcesPool.GetString("TextNotificandoRenovacionCertificado"), Now.ToString & "  El usuario intento renovar el certificado y no se ha podido autenticar el PIN ", Nothing, Nothing, Nothing)
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextPinIncorrecto"))
                            End If
                        End If
                        ' Runs after the token work and also after a cancelled PIN prompt: it
                        ' repeats the token-inserted handling, clears the client cache and updates
                        ' the token image.
                        m_oControladorToken_TokenIntroducido()
                        Dim lCacheBDCliente = New CacheBDCliente()
                        CacheBDCliente.LimpiarCache()
                        ActualizarImagenToken()
                    Else
                        Dim lOperacion As New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital

                        ' An empty setting defaults to a one-day warning window.
                        If lNumDiasAvisoCaducidadCertificado = "" Then lNumDiasAvisoCaducidadCertificado = "1"

                        ' Results of zero or below mean the renewal conditions are not met and are
                        ' notified. A result of 1 means no new certificate is needed. Any other
                        ' value shows nothing.
                        Select Case lOperacion.ComprobarCaducidadCertificados(EstadoDeUsuario.IdEntidadUsuario, lNumDiasAvisoCaducidadCertificado)
                            Case Is <= 0

                                NotificaSincronizacion(EstadoDeUsuario.IdEntidadUsuario, ResourcesPool.GetString("TextNotificandoRenovacionCertificado"), Now.ToString & "  El usuario intento renovar el certificado y no se cumplen las condiciones", Nothing, Nothing, Nothing)
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageFaltaRequisitosSolicitarNuevoCertificado"))
                            Case 1
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoEsNecesarioSolicitarNuevoCertificado"))
                        End Select
                    End If
                End If
            End If

        Catch ex As Generic.ServiceComponents.BusinessException
            ' Each handler passes the exception to NotificaSincronizacion in a different argument
            ' position by its type. Only the general handler also logs remotely and rethrows as
            ' LogSavedException.
            m_frmMeMDI.Cursor = Cursors.Default
            NotificaSincronizacion(CInt(EstadoDeUsuario.IdEntidadUsuario), ResourcesPool.GetString("TextNotificandoErrorRenovacionCertificado"), "", Nothing, Nothing, ex)
            Throw ex
        Catch ex As LogSavedException
            m_frmMeMDI.Cursor = Cursors.Default
            NotificaSincronizacion(CInt(EstadoDeUsuario.IdEntidadUsuario), ResourcesPool.GetString("TextNotificandoErrorRenovacionCertificado"), "", ex, Nothing, Nothing)
            Throw ex
        Catch ex As Exception
            m_frmMeMDI.Cursor = Cursors.Default
            NotificaSincronizacion(CInt(EstadoDeUsuario.IdEntidadUsuario), ResourcesPool.GetString("TextNotificandoErrorRenovacionCertificado"), "", Nothing, ex, Nothing)
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            ' lRutaPFX is Nothing if the download step was not reached, and File.Exists returns
            ' False for Nothing, so no delete is tried.
            If IO.File.Exists(lRutaPFX) Then
                IO.File.Delete(lRutaPFX)
            End If
            ' Closes the progress panel on every exit, including early returns where it was never
            ' opened.
            Util_EnviarRecibir.CierraInfoProgreso()
            lEnviarRecibir = Nothing
            lMejoraEnviarRecibir = Nothing
            lAuthTortafen = Nothing
            m_frmMeMDI.Cursor = Cursors.Default
        End Try

        Exit Sub

    End Sub

    ''' <summary>
    ''' Asks for a target folder, runs Backup.HacerCopiaDeSeguridad and maps its status to a
    ''' message. Any status other than the three missing-folder cases is reported as a finished
    ''' copy.
    ''' </summary>
    Friend Sub MenuBackup()
        Dim lBackUp As Backup
        Dim lFBD As FolderBrowserDialog
        Try

            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageRealizarCopiaSeguridad"))
            m_frmMeMDI.Refresh()
            lFBD = New FolderBrowserDialog
            lFBD.Description = ResourcesPool.GetString("TextCarpetaHacerCopiaSeguridad")

            If lFBD.ShowDialog = Windows.Forms.DialogResult.OK Then
                ActualizaInfoProgreso(ResourcesPool.GetString("TextHaciendoCopiaSeguridad"), "imgCopiandoBackup", True)
                ' Menus and the recent-files list are disabled because the DoEvents calls let
                ' pending clicks run during the copy. Finally enables them again on every exit.
                HabilitarMenusYBarra(False)
                m_pnlInicio.HabilitarExpedientesRecientes(False)
                Application.DoEvents()

                lBackUp = New Backup

                Dim lEstado As BackUp.HacerCopiaSeguridad
                m_frmMeMDI.Cursor = Cursors.WaitCursor
                lEstado = lBackUp.HacerCopiaDeSeguridad(lFBD.SelectedPath, True)

                Select Case lEstado

                    Case BackUp.HacerCopiaSeguridad.NoExisteCarpetaMDB
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExisteCarpetaMDB"))
                    Case BackUp.HacerCopiaSeguridad.NoExisteCarpetaDocumentos
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExisteCarpetaDocumentos"))
                    Case BackUp.HacerCopiaSeguridad.NoExistenCarpetas
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExistenCarpetas"))
                    Case Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextCopiaDeSeguridadFinalizada"))
                End Select
                m_frmMeMDI.Cursor = Cursors.Default
            End If

        Catch ex As LogSavedException
            HabilitarMenusYBarra(True)
            m_frmMeMDI.Cursor = Cursors.Default
            Throw ex
        Catch ex As Exception
            m_frmMeMDI.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
            Util_EnviarRecibir.CierraInfoProgreso()
            If Not lFBD Is Nothing Then
                lFBD.Dispose()
                lFBD = Nothing
            End If
            If Not lBackUp Is Nothing Then lBackUp = Nothing
            HabilitarMenusYBarra(True)
            m_pnlInicio.HabilitarExpedientesRecientes(True)

        End Try
    End Sub

    ''' <summary>
    ''' The sender and event arguments are not used, and the address is handed to IOUtils.StartFile
    ''' instead of being shown in a tab of this window.
    ''' </summary>
    Friend Sub WebTORTAFEN(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lTabPage As WinTabPage
        Dim lFormulario As FormVisorWeb

        Try
            ' The URL is read from the UrlTORTAFEN app setting on each click. The sender and e
            ' parameters let this be wired as an event handler.
            Dim lUrl As String = ConfigurationSettings.AppSettings.Get(KEY_URL_TORTAFEN)
            ' AppSettings.Get returns Nothing for a missing key, and that value is passed on
            ' unchanged.
            IOUtils.StartFile(lUrl)


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Restores a backup into the application after closing all tabs, then clears the client cache,
    ''' runs the version-update action and reloads the recent-files list. The three missing-folder
    ''' results show their message and skip those follow-up steps.
    ''' </summary>
    Friend Sub MenuRestore()
        Dim lResulTypeRestore As Integer
        Dim lBackUp As Backup
        Dim lCacheBDCliente As CacheBDCliente
        Dim lFBD As FolderBrowserDialog

        Try

            ' The dialog is created before the tabs are closed and is disposed in Finally even
            ' when it is never shown.
            lFBD = New FolderBrowserDialog
            lFBD.Description = ResourcesPool.GetString("TextCarpetaRestoreCopiaSeguridad")

            If CerrarTodasPestanias() Then

                ' When FechaUltimaSincro is empty the confirmation is skipped. Otherwise only Yes
                ' continues, thanks to OrElse.
                If EstadoDeUsuario.FechaUltimaSincro = "" OrElse WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextPreguntaRestoreCopiaSeguridad"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                    If lFBD.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Application.DoEvents()
                        ActualizaInfoProgreso(ResourcesPool.GetString("TextRecuperandoCopiaSeguridad"), True, True)
                        HabilitarMenusYBarra(False)

                        Application.DoEvents()
                        lBackUp = New Backup

                        ' The Integer result is compared with the same HacerCopiaSeguridad values
                        ' that the backup path uses.
                        lResulTypeRestore = lBackUp.RestaurarCopiaDeSeguridad(lFBD.SelectedPath)

                        Select Case lResulTypeRestore
                            Case BackUp.HacerCopiaSeguridad.NoExisteCarpetaMDB
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExisteCarpetaMDB"))
                            Case BackUp.HacerCopiaSeguridad.NoExisteCarpetaDocumentos
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExisteCarpetaDocumentos"))
                            Case BackUp.HacerCopiaSeguridad.NoExistenCarpetas
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExistenCarpetas"))
                            Case Else
                                ' The progress panel is closed before the success message so it
                                ' does not stay over it. On the error results it stays open until
                                ' Finally closes it.
                                CierraInfoProgreso()
                                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextRestauracionCopiaDeSeguridadFinalizada"))

                                lCacheBDCliente = New CacheBDCliente()
                                CacheBDCliente.LimpiarCache()

                                ' After the cache is cleared, the version-update action runs and
                                ' the start panel's recent list is rebuilt from the restored data.
                                MenuAdministracionActualizacionesVersion_Click()


                                m_pnlInicio.RecargarExpedientesRecientes()
                        End Select
                    End If
                End If
            End If


        Catch ex As LogSavedException
            m_frmMeMDI.Cursor = Cursors.Default
            HabilitarMenusYBarra(True)
            Throw ex
        Catch ex As Exception
            m_frmMeMDI.Cursor = Cursors.Default
            HabilitarMenusYBarra(True)
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
            lCacheBDCliente = Nothing
            Util_EnviarRecibir.CierraInfoProgreso()
            If Not lFBD Is Nothing Then
                lFBD.Dispose()
                lFBD = Nothing
            End If
            If Not lBackUp Is Nothing Then lBackUp = Nothing
            HabilitarMenusYBarra(True)
        End Try
    End Sub
#End Region


End Class
