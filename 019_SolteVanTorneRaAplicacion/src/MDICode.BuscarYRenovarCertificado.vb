' Menu and toolbar commands of the MDI window: choosing what the search panel looks for, opening
' tool forms, rotating PDFs, renewing the smart-card certificate, backing up, and opening a
' configured web address. Every handler follows one error scheme: a LogSavedException passes
' through unchanged, and any other exception is sent to the remote log and replaced by a new
' LogSavedException. The handlers share the main form held in m_frmMeMDI, whose cursor they set to
' wait during long work and reset in Finally blocks. Certificate renewal runs in a fixed order:
' check synchronisation, get the token, close the tabs, download the pfx, check the PIN, rewrite
' the token, renew on the server, then resync the certificate table.
Imports System.Configuration
Imports Gui.Forms
Imports Gui
Imports System.Windows.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Resources.ResourcesPool
Imports Generic.UtilityForms
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Constantes
Imports SolteVan.EvlaRex.EstadoDeUsuario
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.TorneRa.Aplicacion.Util_EnviarRecibir
Imports SolteVan.EvlaRex

Partial Class MDICode
#Region " Constants "

#End Region

#Region " Declaraciones "

#End Region

#Region " Methods "
    ''' <summary>
    ''' Points the simple search control at people and then shows the search panel, so the panel
    ''' opens already set to that entity type.
    ''' </summary>
    Friend Sub MenuArchivoBuscarPersona_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Persona
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            ' Rethrown unchanged because it has already been logged; only other exceptions reach
            ' the remote-log branch below.
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            ' The caller gets a fresh LogSavedException rather than the original, so the original
            ' details survive only in the remote log.
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuArchivoBuscarOrganismo_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Organismo
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other search handlers, this one also pushes toolbar button 5 and releases the
    ''' other toggle buttons, so the toolbar matches the chosen search type.
    ''' </summary>
    Friend Sub MenuArchivoBuscarEncargante_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Encargante
            m_frmMeMDI.toolBarMenu.ToolbarButtons(5).ButtonPushed = True
            ' Must be called with the same index as the button pushed on the previous line, or two
            ' toggles would show as pressed.
            LevantarBotonesToggleDistintosDelSeleccionado(5)
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuArchivoBuscarColegio_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Colegio
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuArchivoBuscarBanco_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Banco
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuArchivoBuscarOficinaBancaria_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.OficinaBancaria
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuArchivoBuscarRegistro_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Registro
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Only shows the resource text stored under TextEnConstruccion; no report logic runs.
    ''' </summary>
    Friend Sub MenuInformesMisInformes_Click()
        Try
            WinMsgForm.ShowMsg(GetString("TextEnConstruccion"))
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuInformesSolicitar_Click()
        Try
            WinMsgForm.ShowMsg(GetString("TextEnConstruccion"))
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds the password-protection form, applies the current language and style before showing
    ''' it modally, and disposes it once it closes.
    ''' </summary>
    Friend Sub MenuAdministracionProteccionContrasena_Click()
        Try
            Dim f As Seguridad.FormProteccionContrasena = New Seguridad.FormProteccionContrasena
            f.ChangeLanguage(ResourcesPool.Manager)
            f.ApplyStyle(EvlaRex.Constantes.oEstilo)
            f.ShowDialog()
            f.Dispose()
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuEditorRTFVisor_Click()
        Try
            Dim f As FormRtfViewer = New FormRtfViewer

            ' The viewer opens through the MDI's shared MostrarFormulario helper rather than as a
            ' modal dialog.
            MostrarFormulario(f, True)
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuEditorHTMLEditor_Click()
        Try
            Dim f As EvlaRex.FormEditorHTML = New EvlaRex.FormEditorHTML

            MostrarFormulario(f, True)
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Collects the PDFs the user picks into a two-column table (path, last-modified time as text)
    ''' and hands that table to the rotation form.
    ''' </summary>
    Friend Sub MenuHerramientasRotarPdfs_Click()
        Try
            Dim i As Integer
            Dim dtRotarPdfs As DataTable = New DataTable
            Dim dRowRotarPdfs As DataRow

            ' The first column's name comes from the resource string, so it changes with the
            ' language; the rotation form receives the table with these columns at positions 0 and
            ' 1.
            dtRotarPdfs.Columns.Add(GetString("TextMenuArchivo"), Type.GetType("System.String"))
            dtRotarPdfs.Columns.Add("Fecha_Creacion", Type.GetType("System.String"))

            Dim thisDialog As OpenFileDialog = New OpenFileDialog
            thisDialog.Multiselect = True
            thisDialog.RestoreDirectory = True
            thisDialog.Title = GetString("TextSeleccionPdfsAplicarOrientacion")
            thisDialog.Filter = "EXTENSION_FICHERO_PDF (*.pdf)|*.pdf"
            If thisDialog.ShowDialog() = DialogResult.OK Then
                Me.m_frmMeMDI.Cursor = Cursors.WaitCursor

                ' DoEvents before and after each file keeps the window painting while many files
                ' are read.
                For Each bufferFichero As String In thisDialog.FileNames
                    i += 1
                    Application.DoEvents()
                    ' ToLower makes the check ignore case, so "A.PDF" is kept; files with any
                    ' other extension are left out of the table.
                    If Generic.ServiceComponents.IOUtils.GetFileExtension(bufferFichero).ToLower = ".pdf" Then
                        dRowRotarPdfs = dtRotarPdfs.NewRow
                        dRowRotarPdfs(0) = bufferFichero
                        dRowRotarPdfs(1) = Generic.ServiceComponents.IOUtils.GetLastModifyDateTime(bufferFichero)
                        dtRotarPdfs.Rows.Add(dRowRotarPdfs)
                        ' Each added row is marked Unchanged at once, so the form receives a table
                        ' with no pending changes.
                        dtRotarPdfs.AcceptChanges()
                    End If
                    Application.DoEvents()
                Next

                ' i counts every selected file, including those the extension check skipped.
                ' Selecting one .txt file gives i = 1, so the form still opens, but with an empty
                ' table.
                If i > 0 Then
                    Dim frmRotarPdfs As FormRotarPdfs = New FormRotarPdfs(dtRotarPdfs)
                    frmRotarPdfs.ChangeLanguage(ResourcesPool.Manager)
                    frmRotarPdfs.ChangeColor()
                    frmRotarPdfs.ShowDialog()
                    frmRotarPdfs.Dispose()
                End If
            End If

        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        Finally
            ' Runs even when the dialog is cancelled, restoring the cursor whatever path was
            ' taken.
            Me.m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Renews the user's certificate on the smart card. It downloads a pfx, checks the PIN,
    ''' rewrites the token, imports the pfx, renews the certificate on the server, and resyncs the
    ''' certificate table. When no pfx is available, it instead reports on certificate expiry.
    ''' </summary>
    Friend Sub MenuHerramientasRenovarCertificado_Click()
        Dim booVersionCorrecta As Boolean
        Dim intCertificado As Boolean
        Dim booCambioPin As Boolean
        Dim lPersonalizado As Boolean

        Dim sincFirmasDigitales As Autenticacion = New Autenticacion
        Dim miAuthentication As Generic.Security.Authentication
        Dim resultadoToken As DialogResult
        Dim intSlot As Integer
        Dim intRespuestaPin As Integer
        Dim oEnviarRecibir As EnviarRecibir
        Dim oFirmaDigital As SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
        Dim oMejoraEnviarRecibir As MejoraEnviarRecibir
        Dim strNumDiasAvisoCaducidadCertificadosAppSettings As String
        Dim strNumeroSerie As String
        Dim strAlmacenCertificados As String
        Dim strCertificadosCN As String
        Dim strMedico As String
        Dim strNumColegiado As String
        Dim strRuta As String
        Dim strTextTitularCertificado As String
        Dim strPin As String
        Dim strPath As String
        Dim strRutaPfx As String
        Dim strNumSerieCertificado As String
        Dim strDireccionCertificado As String
        Dim intDiasAvisoCaducidadCertificados As Integer

        Try


            ' A missing key yields Nothing, which VB compares as equal to "", so the default of
            ' "1" set further down covers both a missing and an empty setting.
            strNumDiasAvisoCaducidadCertificadosAppSettings = System.Configuration.ConfigurationSettings.AppSettings("NumDiasAvisoCaducidadCertificado")
            'comprobando si hay versión nueva o sincronización por medio de cd

            If CompruebaNuevaSincro() Then
                'llamamos a Personalizar para que descarguela toda lo desativado
                lPersonalizado = True
            End If

            'Si no esta logeado el usuario, Pensar en poner este comportamiento o desabilitar el boton.
            If SolteVan.EvlaRex.EstadoDeUsuario.TokenIntroducido = False Then
                ' If the user cancels the token window, intCertificado stays False and the method
                ' leaves at the next check without doing anything else.
                resultadoToken = WinMsgForm.ShowTokenWindow(GetString(KEY_INSERTAR_TOKEN))

                If resultadoToken = DialogResult.Cancel Then
                    'El usuario usuario no ha querido o logeado o no se puede realizar debido 
                    '  a que no se encuantra el SmartCard en el lector
                    intCertificado = False
                Else
                    'El usuario ha decidido insertar o esta logeado 
                    intCertificado = True
                End If
            Else
                intCertificado = True
            End If

            ' AndAlso means the tabs are only closed once a token is available. If
            ' CerrarTodasPestanias returns False, the method exits, and the Finally block still
            ' runs.
            If intCertificado AndAlso CerrarTodasPestanias() Then
            Else
                Exit Sub
            End If

            ' The login flag is read again because clicking OK in the token window does not by
            ' itself guarantee it is set. If it is still False, nothing further happens.
            If intCertificado AndAlso SolteVan.EvlaRex.EstadoDeUsuario.TokenIntroducido Then
                'permitiendo acceder al Enviar y Recibir
                If lPersonalizado Then
                    ' Only one of the two send/receive objects is created. Every later call tests
                    ' the same lPersonalizado flag, so the object left as Nothing is never used.
                    oMejoraEnviarRecibir = New MejoraEnviarRecibir
                Else
                    oEnviarRecibir = New EnviarRecibir
                End If

                Me.m_frmMeMDI.Cursor = Cursors.WaitCursor

                'Si estamos en modo offline, solo podemos entrar en el envio recepcion directo por cd
                If CDbl(IdEntidadUsuario) < 0 Then
                    ' With a negative user entity id, the certificate table is synchronised before
                    ' the download is attempted.
                    If lPersonalizado Then
                        oMejoraEnviarRecibir.SincronizaTablaCertificados()
                    Else
                        oEnviarRecibir.SincronizaTablaCertificados()
                    End If
                End If

                'Sincronizamos la fecha y la hora para que no haya problemas con los NONCE
                If SincroFechaHora() Then
                    If lPersonalizado Then
                        ' The serial number, store and CN strings used below are the values they
                        ' hold after this call. The Boolean result chooses between the renewal
                        ' path and the expiry check.
                        intCertificado = oMejoraEnviarRecibir.DescargarpfxColegiado(strNumeroSerie, strAlmacenCertificados, strCertificadosCN)
                    Else
                        intCertificado = oEnviarRecibir.DescargarpfxColegiado(strNumeroSerie, strAlmacenCertificados, strCertificadosCN)
                    End If


                    ' The wait cursor is dropped before the PIN dialog, so the user is not shown a
                    ' busy cursor while typing.
                    Me.m_frmMeMDI.Cursor = Cursors.Default
                    If intCertificado Then

                        ' Worked path: if the configured certificate directory comes back as
                        ' C:\Certs, strRutaPfx is C:\Certs\pfx\. strPath then appends the file
                        ' name taken from strNumeroSerie.
                        strRuta = "\pfx\"
                        strPath = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaCertificados")
                        strRutaPfx = strPath & strRuta
                        strPath = strRutaPfx & Generic.ServiceComponents.IOUtils.GetFileNameFromPath(strNumeroSerie)

                        Dim m As EvlaRex.FormInputBox = New EvlaRex.FormInputBox
                        m.ResourceKeyForQuestion = "TextIntroducirPINParaAutenticacionToken"
                        m.ResourceKeyForTitle = "TextFormInputBoxPIN"
                        m.IsPassword = True
                        m.Text = "Pin"
                        m.ChangeLanguage(ResourcesPool.Manager)

                        ' ShowDialog's DialogResult is stored as an integer: OK is 1 and Cancel is
                        ' 2. The later checks compare against these numbers.
                        intRespuestaPin = m.ShowDialog

                        If intRespuestaPin = DialogResult.OK Then
                            strPin = m.Respuesta
                            ' After OK, an empty entry becomes a single space, so the PIN passed
                            ' to the token is never an empty string.
                            If strPin = "" Then
                                strPin = " "
                            End If
                        End If
                        m.Close()
                        m.Refresh()
                        m.Dispose()
                        ' Repaints the main window once the PIN box has been disposed.
                        m_frmMeMDI.Refresh()

                        'Necesitamos el PIN para poder importar el certificado en el SmartCard
                        'Llamamos a la función que comprueba el PIN
                        If intRespuestaPin = 1 Then
                            ActualizaInfoProgreso(GetString("TextRenovandoCertificado"), False, True)
                            miAuthentication = New Generic.Security.Authentication
                            ' The slot number returned here is passed to every token call until
                            ' the token is closed. It is replaced each time the token is reopened.
                            intSlot = miAuthentication.TokenOpen
                            'Si el pin es correcto entramos en sincronización
                            If miAuthentication.CheckPIN(strPin, intSlot) Then
                                Me.m_frmMeMDI.Cursor = Cursors.WaitCursor

                                'porque el ImporPFX pide una propiedad al contrario
                                strDireccionCertificado = strAlmacenCertificados
                                'Cerramos el token
                                miAuthentication.TokenClose(intSlot)
                                'Inicializamos el token
                                booCambioPin = miAuthentication.InitializeToken(strPin, "Datakey RSA CSP", 1, strDireccionCertificado, strAlmacenCertificados)

                                ' On success the token is reopened, and the PIN is checked again
                                ' before importing. If that second check fails, booVersionCorrecta
                                ' stays False and the import-error branch reports it.
                                If booCambioPin Then
                                    'Cerramos el token y lo volvemos a abrir
                                    miAuthentication.TokenClose(intSlot)
                                    intSlot = miAuthentication.TokenOpen
                                    If miAuthentication.CheckPIN(strPin, intSlot) Then
                                        'Importamos los certificados al token
                                        'Revisar, porque cuando se crea el corriente no se importa la JuntaSuperior, 
                                        'porque ya viene en la pfWin98Smartcard.exe
                                        booVersionCorrecta = (miAuthentication.ImportPFX(intSlot, strPath, strCertificadosCN, strDireccionCertificado, strAlmacenCertificados) <> 0)
                                    End If
                                Else
                                    'Cerramos el token y lo volvemos a abrir
                                    miAuthentication.TokenClose(intSlot)
                                    intSlot = miAuthentication.TokenOpen
                                    ' The result of this PIN check is ignored; the certificate and
                                    ' both keys are deleted from the slot and the pfx is imported
                                    ' regardless.
                                    miAuthentication.CheckPIN(strPin, intSlot)

                                    'Borramos todos los certificados y claves del token
                                    miAuthentication.DeleteCertificate(intSlot)
                                    miAuthentication.DeletePublicKey(intSlot)
                                    miAuthentication.DeletePrivateKey(intSlot)

                                    strDireccionCertificado = strAlmacenCertificados

                                    'Importamos los certificados al token que son válidos para el certificado de colegiado
                                    'Revisar, porque cuando se crea el corriente no se importa la JuntaSuperior, porque ya viene en la pfWin98Smartcard.exe
                                    booVersionCorrecta = (miAuthentication.ImportPFX(intSlot, strPath, strCertificadosCN, strDireccionCertificado, strAlmacenCertificados) <> 0)

                                End If
                                'Cerramos el token
                                miAuthentication.TokenClose(intSlot)
                                Me.m_frmMeMDI.Cursor = Cursors.WaitCursor
                                ' The downloaded pfx file is removed as soon as the import has
                                ' been tried. The Finally block deletes it again on paths that
                                ' skip this line.
                                If System.IO.File.Exists(strPath) Then System.IO.File.Delete(strPath)

                                If booVersionCorrecta Then
                                    ActualizaInfoProgreso(GetString("TextRenovandoCertificado"), False, True)
                                    'Renovamos el certificado
                                    If lPersonalizado Then
                                        ' Server-side renewal is only requested after the pfx was
                                        ' imported into the token.
                                        oMejoraEnviarRecibir.RenovarCertificado()
                                    Else
                                        oEnviarRecibir.RenovarCertificado()
                                    End If

                                    Me.m_frmMeMDI.Cursor = Cursors.WaitCursor


                                    'Sincronizamos la tablas de certificados para poder continuar operando con la nueva caducidad, ya que no sabemos en que estado esta
                                    If lPersonalizado Then
                                        oMejoraEnviarRecibir.SincronizaTablaCertificados()
                                    Else
                                        oEnviarRecibir.SincronizaTablaCertificados()
                                    End If

                                    Me.m_frmMeMDI.Cursor = Cursors.Default
                                    CierraInfoProgreso()

                                    ' booCambioPin records whether InitializeToken succeeded. When
                                    ' it did not, the server is also notified before the plain
                                    ' renewal message is shown.
                                    If booCambioPin Then
                                        WinMsgForm.ShowMsg(GetString("TextMessageCertificadoRenovadoActualizado"))
                                    Else
                                        ' notificamos al servidor que ha renovado el certificado pero no ha cambiado el PIN
                                        NotificaSincronizacion(CInt(IdEntidadUsuario), GetString("TextNotificandoRenovacionCertificado"), Now.ToString() & "  El usuario renovó el certificado pero no se actualizó para web", Nothing, Nothing, Nothing)
                                        WinMsgForm.ShowMsg(GetString("TextMessageCertificadoRenovado"))
                                    End If


                                Else
                                    'El PIN era correcto pero no se ha podido importar el PFX
                                    CierraInfoProgreso()
                                    ' notificamos al servidor que ha habido un error
                                    NotificaSincronizacion(CInt(IdEntidadUsuario), GetString("TextNotificandoRenovacionCertificado"), Now.ToString() & "  El usuario intento renovar el certificado y a pesar de que se ha podido autenticar el PIN, no se ha podido importar el PFX Correctamente ", Nothing, Nothing, Nothing)
                                    WinMsgForm.ShowMsg(GetString("TextDefaultError"))
                                End If
                            Else
                                'Cerramos el token
                                miAuthentication.TokenClose(intSlot)
                                'Si no es el cancelar es porque es un PIN incorrecto
                                If intRespuestaPin <> 2 Then
                                    CierraInfoProgreso()
                                    ' notificamos al servidor que ha habido un error
                                    NotificaSincronizacion(CInt(IdEntidadUsuario), GetString("TextNotificandoRenovacionCertificado"), Now.ToString() & "  El usuario intento renovar el certificado y no se ha podido autenticar el PIN ", Nothing, Nothing, Nothing)
                                    WinMsgForm.ShowMsg(GetString("TextPinIncorrecto"))
                                End If
                            End If

                        End If
                    Else
                        ' Si se ecuantra al menos un certififado caducado, solicitamos la renovaciond el certificado 

                        oFirmaDigital = New SolteVan.ComponentesDeServidor.Seguridad.FirmaDigital
                        ' The warning period defaults to 1 day. A value that CInt cannot convert
                        ' throws, and is reported through the generic exception branch below.
                        If strNumDiasAvisoCaducidadCertificadosAppSettings = "" Then strNumDiasAvisoCaducidadCertificadosAppSettings = "1"
                        intDiasAvisoCaducidadCertificados =
                            oFirmaDigital.ComprobarCaducidadCertificados(CInt(IdEntidadUsuario), CInt(strNumDiasAvisoCaducidadCertificadosAppSettings))
                        ' The expiry check's result picks the message. 0 or less shows the
                        ' missing-requirements text after notifying the server; exactly 1 shows
                        ' that no new certificate is needed; 2 or more shows nothing.
                        If intDiasAvisoCaducidadCertificados <= 0 Then

                            ' notificamos al servidor que ha habido un error
                            NotificaSincronizacion(CInt(IdEntidadUsuario), GetString("TextNotificandoRenovacionCertificado"), Now.ToString() & "  El usuario intento renovar el certificado y no se cumplen las condiciones", Nothing, Nothing, Nothing)
                            WinMsgForm.ShowMsg(GetString("TextMessageFaltaRequisitosSolicitarNuevoCertificado"))

                        Else
                            If intDiasAvisoCaducidadCertificados = 1 Then
                                WinMsgForm.ShowMsg(GetString("TextMessageNoEsNecesarioSolicitarNuevoCertificado"))
                            End If
                        End If
                    End If
                End If
            Else

            End If
        Catch objBusinessError As Generic.ServiceComponents.BusinessException
            ' Business exceptions are reported to the server and then rethrown as they are,
            ' without the remote log entry written for other exceptions.
            Me.m_frmMeMDI.Cursor = Cursors.Default
            ' notificamos al servidor que ha habido un error
            NotificaSincronizacion(CInt(IdEntidadUsuario), GetString("TextNotificandoErrorRenovacionCertificado"), "", Nothing, Nothing, objBusinessError)
            Throw objBusinessError
        Catch objError As LogSavedException
            Me.m_frmMeMDI.Cursor = Cursors.Default
            ' notificamos al servidor que ha habido un error
            NotificaSincronizacion(CInt(IdEntidadUsuario), GetString("TextNotificandoErrorRenovacionCertificado"), "", objError, Nothing, Nothing)
            Throw objError
        Catch objException As Exception
            Me.m_frmMeMDI.Cursor = Cursors.Default
            ' notificamos al servidor que ha habido un error
            NotificaSincronizacion(CInt(IdEntidadUsuario), GetString("TextNotificandoErrorRenovacionCertificado"), "", Nothing, objException, Nothing)
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        Finally
            ' File.Exists returns False for a Nothing path, so this is harmless when the method
            ' left before strPath was built.
            If System.IO.File.Exists(strPath) Then System.IO.File.Delete(strPath)
            ' Closes the progress display on every path, including the early Exit Sub after
            ' closing tabs fails.
            CierraInfoProgreso()
            oEnviarRecibir = Nothing
            oMejoraEnviarRecibir = Nothing
            sincFirmasDigitales = Nothing
            Me.m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Runs a backup into a folder the user picks. Menus, the toolbar and the recent-files list are
    ''' disabled while it runs, and the backup's numeric result is turned into a message.
    ''' </summary>
    Friend Sub MenuBackup()
        Dim oBackup As BackUp
        Dim oDialogoFolderOrigen As FolderBrowserDialog

        Try
            WinMsgForm.ShowMsg(GetString("TextMessageRealizarCopiaSeguridad"))

            Me.m_frmMeMDI.Refresh()

            oDialogoFolderOrigen = New FolderBrowserDialog()

            oDialogoFolderOrigen.Description = GetString("TextCarpetaHacerCopiaSeguridad")

            If oDialogoFolderOrigen.ShowDialog() = DialogResult.OK Then
                ActualizaInfoProgreso(GetString("TextHaciendoCopiaSeguridad"), "imgCopiandoBackup", True)

                ' The menus and the recent-files list are locked so no other command starts during
                ' the copy. Finally unlocks them on every path.
                HabilitarMenusYBarra(False)
                m_pnlInicio.HabilitarExpedientesRecientes(False)
                ' Lets the disabled state and the progress display paint before the blocking
                ' backup call.
                Application.DoEvents()

                oBackup = New BackUp

                Me.m_frmMeMDI.Cursor = Cursors.WaitCursor
                Dim copiaSeguridadOK As Integer = oBackup.HacerCopiaDeSeguridad(oDialogoFolderOrigen.SelectedPath)

                ' Codes 1, 2 and 3 each have their own message. Any other value, for example 0, is
                ' treated as a finished backup.
                Select Case copiaSeguridadOK
                    Case 1
                        WinMsgForm.ShowMsg(GetString("TextNoExisteCarpetaMDB"))
                    Case 2
                        WinMsgForm.ShowMsg(GetString("TextNoExisteCarpetaDocumentos"))
                    Case 3
                        WinMsgForm.ShowMsg(GetString("TextNoExistenCarpetas"))

                    Case Else
                        WinMsgForm.ShowMsg(GetString("TextCopiaDeSeguridadFinalizada"))
                End Select

                Me.m_frmMeMDI.Cursor = Cursors.Default

            End If

        Catch objException As Generic.Log.LogSavedException
            ' Menus are re-enabled here and again in Finally; the second call leaves them enabled.
            Call HabilitarMenusYBarra(True)
            Me.m_frmMeMDI.Cursor = Cursors.Default
            Throw objException

        Catch objErrorException As Exception
            Me.m_frmMeMDI.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(objErrorException)
            Throw New LogSavedException

        Finally
            Me.m_frmMeMDI.Cursor = Cursors.Default
            CierraInfoProgreso()

            ' The dialog is disposed only if it was created, since an exception from the first
            ' message box would leave it as Nothing.
            If Not oDialogoFolderOrigen Is Nothing Then
                oDialogoFolderOrigen.Dispose()
                oDialogoFolderOrigen = Nothing
            End If

            If Not oBackup Is Nothing Then
                oBackup = Nothing
            End If

            ' Runs even when the folder dialog was cancelled, so the UI is always left enabled.
            Call HabilitarMenusYBarra(True)
            Me.m_pnlInicio.HabilitarExpedientesRecientes(True)

        End Try

    End Sub

    ''' <summary>
    ''' The signature matches a standard event handler, so it can be attached directly to a control
    ''' event.
    ''' </summary>
    Friend Sub WebTORTAFEN(ByVal sender As Object, ByVal e As EventArgs)
        Dim ventana As FormVisorWeb
        Dim pagina As WinTabPage
        Try
            ' The address comes from the application settings under KEY_URL_TORTAFEN and is passed
            ' unchanged to StartFile.
            Dim url As String = ConfigurationSettings.AppSettings.Get(KEY_URL_TORTAFEN)

            ' Usando otra clase, puesto que no interesa esta forma, para que esta en vez de crear un browser los abra propios del windows
            Generic.ServiceComponents.IOUtils.StartFile(url)

        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

End Class
