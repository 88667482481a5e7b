' Handles the main MDI window's File-menu commands. It rebuilds a dynamic window menu with one
' entry per open tab and switches tabs from those entries. It also opens management and
' record-entry forms, runs the send/receive synchronisation and shuts the application down. All
' methods work on the main form held in m_frmMeMDI and read the shared user state in
' EstadoDeUsuario. Record-creation commands open their form only after a synchronisation date
' exists and the entity id allows inserting; otherwise they call
' PreguntarSiSincronizarAntesAnadirNuevaInformacion. Unexpected exceptions are logged remotely and
' rethrown as LogSavedException, which some handlers here catch to show only the default error
' message.
Imports System.Windows.Forms

Imports Generic.ServiceComponents
Imports System.Diagnostics
Imports Generic.Log.Client
Imports Generic.Log
Imports Gui.Forms
Imports Generic.Resources
Imports SolteVan.TorneRa
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServicio
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeservidor.InformesRtf
Imports SolteVan.EvlaRex
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.TorneRa.ColasTrabajo
Imports SolteVan.TorneRa.Avisos
Imports Syncfusion.Grid

Partial Public Class MDICode

    ''' <summary>
    ''' Rebuilds the window menu from scratch on every call so its entries mirror the current tabs.
    ''' The entry for tab i stores i in Tag, and MenuVentanaHijo_Click reads it back to select that
    ''' tab. With three tabs and the second one selected, the menu gets entries at positions 0, 1
    ''' and 2, and only position 1 is checked.
    ''' </summary>
    Friend Sub GenerarMenuVentana()
        Try
            'borramos el menú
            m_frmMeMDI.MenuVentana.MenuItems.Clear()
            Dim i As Integer
            Dim MnuItem As WinMenuItem
            Dim pag As WinTabPage

            'Recorremos el Tabcontrol para hacer un menú
            If m_frmMeMDI.tabctlpestanias.TabPages.Count > 0 Then
                For i = 0 To m_frmMeMDI.tabctlpestanias.TabPages.Count - 1
                    pag = m_frmMeMDI.tabctlpestanias.TabPages(i)
                    MnuItem = New WinMenuItem()
                    ' When the form still carries the generic title stored under resource key
                    ' TextForm, the tab's own caption is used instead, so untitled forms still get
                    ' a distinguishable entry.
                    If pag.FormToShow.FormTitle = ResourcesPool.GetString("TextForm") Then
                        MnuItem.Text = pag.Text
                    Else
                        MnuItem.Text = pag.FormToShow.FormTitle
                    End If
                    ' A reference comparison, so only the tab object currently selected gets the
                    ' check mark.
                    If pag Is m_frmMeMDI.tabctlpestanias.SelectedTab Then
                        MnuItem.Checked = True
                    Else
                        MnuItem.Checked = False
                    End If
                    MnuItem.ResourceKeyForText = "TextVacio" 'no es null para que no lo coja de Resources
                    ' The index is captured at build time and matches the tab only while the tab
                    ' collection is unchanged, so the menu must be regenerated after tabs are
                    ' added, removed or reordered.
                    MnuItem.Tag = i
                    ' Each rebuild creates new item objects, so the handler is attached to fresh
                    ' items and the cleared ones are dropped.
                    AddHandler MnuItem.Click, AddressOf MenuVentanaHijo_Click
                    ' Inserting at position i while i counts upward appends in order, so menu
                    ' order equals tab order.
                    m_frmMeMDI.MenuVentana.MenuItems.Add(i, MnuItem)
                Next
            Else
                ' With no tabs open, a single disabled placeholder entry is shown instead of an
                ' empty menu.
                MnuItem = New WinMenuItem()
                MnuItem.Text = ResourcesPool.GetString("TextNoVentanasAbiertas")
                MnuItem.ResourceKeyForText = "TextVacio" 'no es null para que no lo coja de Resources
                MnuItem.Enabled = False
                ' i is never assigned in this branch, so it is 0 and the placeholder goes at the
                ' top.
                m_frmMeMDI.MenuVentana.MenuItems.Add(i, MnuItem)
            End If

        Catch exError As LogSavedException
            ' A LogSavedException means the error was already logged further down, so only the
            ' default message is shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            ' Any other failure is logged remotely first and then rethrown as LogSavedException,
            ' so outer handlers that catch that type do not log it a second time.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Click handler for the entries built by GenerarMenuVentana. It casts the sender back to
    ''' WinMenuItem and selects the tab at the index stored in its Tag; an entry with Tag 2 selects
    ''' the third tab.
    ''' </summary>
    Private Sub MenuVentanaHijo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim MnuItem As WinMenuItem
        Try
            ' Implicit conversion from Object; it works because this handler is only attached to
            ' WinMenuItem instances.
            MnuItem = sender
            m_frmMeMDI.tabctlpestanias.SelectedTab = m_frmMeMDI.tabctlpestanias.TabPages(CInt(MnuItem.Tag))
        Catch exError As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Opens a new FormGestionVisado through MostrarFormulario and shows a wait cursor while the
    ''' form is built.
    ''' </summary>
    Friend Sub MenuArchivoColaVisado_Click()
        Try

            m_frmMeMDI.Cursor = Cursors.WaitCursor
            ' Refresh paints the wait cursor before the form's construction blocks the UI thread.
            m_frmMeMDI.Refresh()

            Dim oForm As FormGestionVisado

            oForm = New FormGestionVisado()

            MostrarFormulario(oForm, True)
            ' Return still runs the Finally block, so the cursor is reset to default both on
            ' success and on error.
            Return

        Catch exError As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Closes and disposes the main window, then ends the running process by finding it by name and
    ''' matching its Id.
    ''' </summary>
    Friend Sub MenuArchivoSalir_Click()
        Dim i As Integer
        Try
            ' The Tag is set before Close because Close raises the closing events synchronously,
            ' so any closing handler that inspects Tag sees "Close".
            m_frmMeMDI.Tag = "Close"
            m_frmMeMDI.Close()
            m_frmMeMDI.Dispose()
            ' From here m_frmMeMDI is Nothing, so any member of this class that touches it
            ' afterwards would throw NullReferenceException.
            m_frmMeMDI = Nothing

            Try
                Dim procesos() As Process
                ' Only the current process is ended, not another open instance of the same name.
                procesos = Diagnostics.Process.GetProcessesByName("SolteVan.TorneRa.Aplicacion")
                For i = 0 To procesos.GetLength(0)
                    Try
                        ' Kill ends the process immediately without further cleanup; a failure on
                        ' one entry, such as a process that has already exited, is swallowed so
                        ' the loop continues.
                        If procesos(i).Id = Diagnostics.Process.GetCurrentProcess().Id Then procesos(i).Kill()
                    Catch ex As Exception
                    End Try
                Next
            Catch ex As Exception
            End Try

        Catch exError As LogSavedException
        Catch ex As Exception
            ' Both the inner lookup errors and a LogSavedException are swallowed during exit; only
            ' other exceptions from closing the form are logged.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Runs send/receive synchronisation. The order is: require a token, close all tabs, disable
    ''' menus, check for an application update, check certificates and PIN, authenticate, then
    ''' synchronise with either MejoraEnviarRecibir or EnviarRecibir. On the new path it returns
    ''' that Sincronizar result and on the legacy path it returns True once the call completes.
    ''' Otherwise it returns False, the Boolean default, whenever a step stops the run early.
    ''' Finally always restores the toolbar, progress panel and menus.
    ''' </summary>
    Friend Function MenuEnviarRecibir() As Boolean

        'METODO:
        ' -comprobar conectividad
        ' -comprobar que hay certificado en tarjeta
        ' -pedir el token
        ' -actualizar los Assemblies
        ' -comprueba version TorneRa-Aplicacion
        ' -enviar -> copiar el mdb y los ficheros a sincronizar a \saliente   	
        ' -?? iniciar el aplicacion remoto /D DirDeSaliente /MODE:ENVIAR
        '       -la aplicaion remota analiza el directorio /Saliente y manda el envio
        ' -recibe -> copiar el mdb y el fichero tgz a procesar a \entrante
        ' -?? iniciar el aplicacion remoto /D DirDeEntrante /MODE:RECIBIR
        '       -la aplicaion remota, actualiza el mdb y desempaqueta los ficheros a los Directorios locales
        '******************************************************************************************
        Dim controlOK As Boolean
        ' Set only when CompruebaNuevaSincro reports True; it decides which synchronisation class
        ' runs and how the return value is produced.
        Dim bNuevaSincro As Boolean
        Dim bCertificadosOK As Boolean
        ' Read from a server attribute; when True, ConfirmarPin must succeed unless the token is
        ' already validated.
        Dim PeticionTokenTortafen As Boolean
        Dim bSalvarTrasClave As Boolean
        Dim Password As String
        Dim User As String
        Dim myEnviarRecibir As MejoraEnviarRecibir
        Dim myEnviarRecibir1 As EnviarRecibir
        Dim myCacheSeguridad As SolteVan.EvlaRex.CacheBDCliente

        ' True when the user has never synchronised, judged by an empty last-sync date; it is
        ' computed before any synchronisation step runs.
        bSalvarTrasClave = (SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro = "")
        Try

            'marcamos el boton para que se quede pulsado
            m_frmMeMDI.toolBarMenu.ToolbarButtons(0).ButtonPushed = True
            ' Releases the other toggle buttons so only button 0 stays pressed during the run.
            LevantarBotonesToggleDistintosDelSeleccionado(0)

            'Comprobar que hay un token
            If Not SolteVan.EvlaRex.EstadoDeUsuario.TokenIntroducido Then
                ' Cancel stops the run. Any other result continues, but the following check
                ' re-reads TokenIntroducido, so closing the window without a token still ends in
                ' the token-missing error.
                Dim res As DialogResult = WinMsgForm.ShowTokenWindow(ResourcesPool.GetString(KEY_INSERTAR_TOKEN))
                m_frmMeMDI.Refresh()
                If res = DialogResult.Cancel Then
                    controlOK = False
                Else
                    controlOK = True
                End If

            Else
                controlOK = True
            End If

            If SolteVan.EvlaRex.EstadoDeUsuario.TokenIntroducido _
                       AndAlso controlOK Then
                ' The antivirus warning is shown only to the owner user, and only when the entity
                ' id is negative or no synchronisation has happened yet.
                If (SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario < 0 _
                    Or SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro = "") _
                            And SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageAdvertenciaAntivirusEnSincronizacion"))
                    m_frmMeMDI.Refresh()

                End If

                ' The run continues only if every tab could be closed; otherwise the method ends
                ' with the default False.
                If Me.CerrarTodasPestaniasParaSincro Then

                    m_frmMeMDI.Refresh()
                    ' The AppSettings value under NOMBRE_DE_CLAVE_FICHERO_MDB is passed as the
                    ' connection argument to both Sincronizar variants.
                    Dim connection As String = System.Configuration.ConfigurationSettings.AppSettings.Get(NOMBRE_DE_CLAVE_FICHERO_MDB)
                    Try
                        'Deshabilitamos el menu y barra y los enlces de los expediente recientes
                        Me.HabilitarMenusYBarra(False)
                        ' Exit is re-enabled right after everything else is disabled, so the user
                        ' can still quit during a long synchronisation.
                        m_frmMeMDI.MenuArchivoSalir.Enabled = True
                        m_pnlInicio.HabilitarExpedientesRecientes(False)

                        'Comprobar si hay nueva version de la aplicacion 
                        ' Si la hay actualizamos y lanzamos de nuevo la aplicacion

                        Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextBuscandoActualizaciones"), True, True)
                        ' A True result from the version check skips the whole synchronisation,
                        ' and the method returns False.
                        If Not Util_EnviarRecibir.ComprobarNuevaVersion() Then

                            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobarConexion"), True, False)
                            'Determinar si se necesita Token-Ticket para comprobar los certificados caducados
                            Try
                                ' Any failure reading or converting the attribute falls back to
                                ' False, which means no PIN prompt.
                                PeticionTokenTortafen = CType(ComponentesDeServidor.Utilidades.DameValorDeAtributo("PeticionTokenTortafen"), Boolean)
                            Catch en As Exception
                                PeticionTokenTortafen = False
                            End Try
                            ' Certificate expiry is checked only for negative entity ids. A
                            ' negative result from ComprobarCaducidadCertificados shows the
                            ' warning and clears controlOK, which blocks the run.
                            If SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario < 0 Then
                                ' Antes de hacer la autenticacion comprobamos si tiene Certificados activos
                                Dim oFirma As FirmaDigital
                                'Comprobamos si los datos de firma son válidos
                                oFirma = New FirmaDigital()
                                If oFirma.ComprobarCaducidadCertificados(CInt(SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario), 0) < 0 Then ' Certificado caducado
                                    'Mostramos un aviso advirtiendo 
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCertificadoCaducado"))
                                    controlOK = False
                                End If
                                oFirma = Nothing
                            End If

                            'comprobar que hay certificado en tarjeta
                            If controlOK AndAlso (Not PeticionTokenTortafen OrElse SolteVan.EvlaRex.EstadoDeUsuario.TokenValidado OrElse ConfirmarPin()) Then
                                ' Reached only when controlOK holds and either no PIN is required,
                                ' the token is already validated, or ConfirmarPin succeeds; OrElse
                                ' means the PIN is asked for only when the first two tests fail.
                                m_frmMeMDI.Refresh()

                                ' User and Password are declared without values in this method and
                                ' are passed here before going on to Sincronizar.
                                Util_EnviarRecibir.bComprobarAutenticacion(User, Password)

                                m_frmMeMDI.Refresh()

                                If Util_EnviarRecibir.CompruebaNuevaSincro() Then
                                    bNuevaSincro = True
                                End If

                                If bNuevaSincro Then

                                    myEnviarRecibir = New MejoraEnviarRecibir()
                                    ' On the new path the Boolean from Sincronizar becomes the
                                    ' method's result, so a failed synchronisation returns False.
                                    MenuEnviarRecibir = myEnviarRecibir.Sincronizar(connection, User, Password)
                                Else

                                    ' The legacy call's outcome is not inspected; reaching the
                                    ' line after it is what sets the result to True.
                                    myEnviarRecibir1 = New EnviarRecibir()
                                    'Los mensajes de error se mostraran en el log
                                    myEnviarRecibir1.Sincronizar(connection, User, Password)
                                End If

                                ' Si se ha ejecutado la funcion hasta el final


                                If Not bNuevaSincro Then MenuEnviarRecibir = True

                                ' The progress panel is hidden before the start panel is shown;
                                ' Finally also calls CierraInfoProgreso, so both success and
                                ' failure paths reach it.
                                Util_EnviarRecibir.CierraInfoProgreso()
                                Try
                                    MuestraPanelInicioExploradorTrasEnviarRecibir()
                                Catch e As Exception
                                    'ERR. * Si no se encuentra el expediente interno no es un error pues puede 
                                    'que no se haya bajado aún
                                End Try
                                m_frmMeMDI.Refresh()
                            End If
                        End If
                    Catch exError As BusinessException
                        Throw exError
                    Catch exError As LogSavedException
                        Throw exError
                    Catch ex As Exception
                        Throw ex
                    End Try
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString(KEY_TOKEN_NO_INTRODUCIDO))
            End If

        Catch exError As BusinessException
            Throw exError
        Catch exError As LogSavedException
            Throw exError
        Catch ex As Exception
            ' Only generic exceptions are logged here. BusinessException and LogSavedException
            ' pass through unlogged, and, unlike the other menu methods, the original exception is
            ' rethrown instead of being wrapped.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw ex

        Finally
            ' Finally runs on every exit, including a cancelled token dialog and exceptions, so
            ' the button is released and menus and recent-file links are re-enabled in all cases.
            m_frmMeMDI.toolBarMenu.ToolbarButtons(0).ButtonPushed = False
            myEnviarRecibir = Nothing
            myEnviarRecibir1 = Nothing
            myCacheSeguridad = Nothing

            'Ocultamos el panel de información de progreso
            Util_EnviarRecibir.CierraInfoProgreso()

            'Habilitamos el menu y barra
            m_pnlInicio.HabilitarExpedientesRecientes(True)
            Me.HabilitarMenusYBarra(True)

        End Try
    End Function

    ''' <summary>
    ''' Opens FormFichaArquitecto only when a last-sync date exists and the entity id is either
    ''' positive, or negative for a user who is not an architect. Otherwise it asks about
    ''' synchronising first. With id -5, a non-architect user and a stored date, the form opens.
    ''' With id 0 it never opens, because neither comparison accepts zero.
    ''' </summary>
    Friend Sub MenuNuevoArquitecto()
        Try
            ' An empty last-sync date means the user has never synchronised, so no entity data is
            ' available locally yet.
            Dim bHayEntidadUserConectado As Boolean = SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro <> ""
            If ((SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario > 0) _
                OrElse _
                ((SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario < 0) And Not SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto)) _
                AndAlso bHayEntidadUserConectado Then
                Dim oFicha As FormFichaArquitecto
                oFicha = New FormFichaArquitecto()
                MostrarFormulario(oFicha, True)
                Return
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same insertion rule as MenuNuevoArquitecto, split into two flags, for FormExpediente; a wait
    ''' cursor covers the form's construction and Finally restores it.
    ''' </summary>
    Friend Sub MenuNuevoExpediente()
        Try
            Dim bHayEntidadUserConectado As Boolean
            Dim bSePuedeInsertar As Boolean
            Dim oFicha As FormExpediente
            bHayEntidadUserConectado = SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro <> ""
            If (SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario > 0) _
                OrElse _
                ((SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario < 0) And Not SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto) Then
                bSePuedeInsertar = True
            Else
                bSePuedeInsertar = False
            End If
            ' Both flags must be True; if either is False the user is asked about synchronising
            ' instead.
            If bHayEntidadUserConectado And bSePuedeInsertar Then
                m_frmMeMDI.Cursor = Cursors.WaitCursor
                oFicha = New FormExpediente()
                MostrarFormulario(oFicha, True)
                Return
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Parameterless overload for the normal menu path; it delegates with bModoAltaUsuario False so
    ''' the form opens as a regular MDI tab.
    ''' </summary>
    Friend Sub MenuNuevaPersona()
        Try
            MenuNuevaPersona(False)


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same insertion rule as the other record commands. When bModoAltaUsuario is True, the person
    ''' form is built with that flag and shown modally outside the tab control; otherwise it opens
    ''' through MostrarFormulario.
    ''' </summary>
    Friend Sub MenuNuevaPersona(ByVal bModoAltaUsuario As Boolean)
        Try
            Dim bHayEntidadUserConectado As Boolean
            Dim bSePuedeInsertar As Boolean
            Dim oFicha As FormFichaPersona
            bHayEntidadUserConectado = SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro <> ""
            If (SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario > 0) _
                OrElse _
                ((SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario < 0) And Not SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto) Then
                bSePuedeInsertar = True
            Else
                bSePuedeInsertar = False
            End If
            If bHayEntidadUserConectado And bSePuedeInsertar Then
                If Not bModoAltaUsuario Then
                    oFicha = New FormFichaPersona()
                    MostrarFormulario(oFicha, True)
                Else
                    oFicha = New FormFichaPersona(bModoAltaUsuario)
                    ' This path bypasses MostrarFormulario, so language and colour are applied
                    ' here before ShowDialog blocks until the form closes.
                    oFicha.ChangeLanguage(ResourcesPool.Manager)
                    oFicha.ChangeColor()
                    oFicha.ShowDialog()
                End If
                Return
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same insertion rule and fallback prompt as the other record commands, applied to
    ''' FormFichaOrganismo.
    ''' </summary>
    Friend Sub MenuNuevoOrganismo()
        Try
            Dim bHayEntidadUserConectado As Boolean
            Dim bSePuedeInsertar As Boolean
            Dim oFicha As FormFichaOrganismo
            bHayEntidadUserConectado = SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro <> ""
            If (SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario > 0) _
                OrElse _
                ((SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario < 0) And Not SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto) Then
                bSePuedeInsertar = True
            Else
                bSePuedeInsertar = False
            End If
            If bHayEntidadUserConectado And bSePuedeInsertar Then
                oFicha = New FormFichaOrganismo()
                MostrarFormulario(oFicha, True)
                Return
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same insertion rule and fallback prompt as the other record commands, applied to
    ''' FormFichaBancos.
    ''' </summary>
    Friend Sub MenuNuevoBanco()
        Try
            Dim bHayEntidadUserConectado As Boolean
            Dim bSePuedeInsertar As Boolean
            Dim oFicha As FormFichaBancos
            bHayEntidadUserConectado = SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro <> ""
            If (SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario > 0) _
                OrElse _
                ((SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario < 0) And Not SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto) Then
                bSePuedeInsertar = True
            Else
                bSePuedeInsertar = False
            End If
            If bHayEntidadUserConectado And bSePuedeInsertar Then
                oFicha = New FormFichaBancos()
                MostrarFormulario(oFicha, True)
                Return
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same insertion rule and fallback prompt as the other record commands, applied to
    ''' FormFichaColegios.
    ''' </summary>
    Friend Sub MenuNuevoColegio()
        Try
            Dim bHayEntidadUserConectado As Boolean
            Dim bSePuedeInsertar As Boolean
            Dim oFicha As FormFichaColegios
            bHayEntidadUserConectado = SolteVan.EvlaRex.EstadoDeUsuario.FechaUltimaSincro <> ""
            If (SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario > 0) _
                OrElse _
                ((SolteVan.EvlaRex.EstadoDeUsuario.IdEntidadUsuario < 0) And Not SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto) Then
                bSePuedeInsertar = True
            Else
                bSePuedeInsertar = False
            End If
            If bHayEntidadUserConectado And bSePuedeInsertar Then
                oFicha = New FormFichaColegios()
                MostrarFormulario(oFicha, True)
                Return
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuNuevoRegistro()
        Try
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' The three search commands differ only in the entity kind and toolbar index: 4 for
    ''' architects, 2 for expedientes, 3 for documents. The kind is set before the panel is shown,
    ''' so the panel opens already targeting that entity.
    ''' </summary>
    Friend Sub MenuArchivoBuscarArquitecto_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = ComponentesDeServidor.TiposEntidadesBuscables.Arquitecto
            m_frmMeMDI.toolBarMenu.ToolbarButtons(4).ButtonPushed = True
            ' Releases every other toggle button so only the search button for this entity stays
            ' pressed.
            LevantarBotonesToggleDistintosDelSeleccionado(4)
            Me.PanelBusquedaVisible = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Expediente search: sets the kind, presses toolbar button 2 and releases the rest, then shows
    ''' the search panel.
    ''' </summary>
    Friend Sub MenuArchivoBuscarExpediente_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = ComponentesDeServidor.TiposEntidadesBuscables.Expediente
            m_frmMeMDI.toolBarMenu.ToolbarButtons(2).ButtonPushed = True
            LevantarBotonesToggleDistintosDelSeleccionado(2)
            Me.PanelBusquedaVisible = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Document search: sets the kind, presses toolbar button 3 and releases the rest, then shows
    ''' the search panel.
    ''' </summary>
    Friend Sub MenuArchivoBuscarDocumento_Click()
        Dim frmDocumentos As FormEstructuraDocumental
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = ComponentesDeServidor.TiposEntidadesBuscables.Documento
            m_frmMeMDI.toolBarMenu.ToolbarButtons(3).ButtonPushed = True
            LevantarBotonesToggleDistintosDelSeleccionado(3)
            Me.PanelBusquedaVisible = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
