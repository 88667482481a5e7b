' Tab management for the MDI window: it opens forms as tabs, closes all tabs, drives the search
' toolbar and swaps the context menu panel when the visible tab changes. Tab opening and bulk
' closing first cover the window with a picture of its current client area, do their work
' underneath, then remove the picture and dispose it through LiberarCaptura. The shared flag
' m_bCapturaPantalla is False while such a picture must stay up, and
' tabCtlPestanias_AfterVisibleFormChanged removes the picture only when that flag is True. Bulk
' closing also raises m_bCerrando and writes "ClosingTabs", "Close" and "Closed" into Tag values,
' and clears them when it ends.
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.TorneRa
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.TorneRa.ColasTrabajo
Imports SolteVan.ComponentesDeServidor
Imports Generic.Log
Partial Public Class MDICode



#Region "Constantes"

#End Region
#Region "Atributos privados"
#Region "genéricos"

#End Region
#End Region

#Region "Métodos globales internal"
#Region "Comunicación con MDI"
#Region "AddTabForm"


    ''' <summary>
    ''' Opens frm as a tab, or brings its existing tab to the front when a tab already shows a form
    ''' with the same FormId. When a tab already exists, frm is disposed, so the caller must not use
    ''' it again. Unexpected errors are logged and rethrown as LogSavedException; a
    ''' LogSavedException is passed on unchanged.
    ''' </summary>
    Friend Sub AddTabForm(ByVal frm As WinForm, ByVal iIndexIcono As Integer)
        Try

            Dim bYa As Boolean
            Dim i As Integer
            Dim imgScreen As Image
            Dim tabpagenew As WinTabPage

            ' Lowered while the screenshot overlay is up, so the visible-form-changed handler
            ' leaves the overlay in place during the work below.
            m_bCapturaPantalla = False
            m_frmMeMDI.Refresh()
            ' Captures the client area minus the explorer panel width and 2 more pixels, then
            ' shows it in a picture box at 0,0 on top of every other control while the tabs change
            ' underneath.
            imgScreen = Utilities.FormCapture(m_frmMeMDI.Handle, m_frmMeMDI.ClientRectangle.Width - m_frmMeMDI.WinPanelExplorador.Width - 2, m_frmMeMDI.ClientRectangle.Height)
            m_frmMeMDI.imgCaptura = New WinPictureBox
            m_frmMeMDI.imgCaptura.Image = imgScreen
            m_frmMeMDI.imgCaptura.Top = 0
            m_frmMeMDI.imgCaptura.Left = 0
            m_frmMeMDI.imgCaptura.Visible = True
            m_frmMeMDI.imgCaptura.Size = imgScreen.Size
            m_frmMeMDI.Controls.Add(m_frmMeMDI.imgCaptura)
            m_frmMeMDI.imgCaptura.BringToFront()

            m_pnlInicio.Visible = False
            Call m_frmMeMDI.buttonCerrarTodo.Show()
            m_frmMeMDI.tabctlpestanias.Visible = True

            ' Opening a results form, other than the combined search-and-results form, releases
            ' every pushed toggle button in the search toolbar and hides the search panel.
            If TypeOf frm Is FormResults AndAlso Not TypeOf frm Is FormBusquedayResultados Then
                For i = 0 To m_frmMeMDI.toolBarMenu.ToolbarButtons.Count - 1
                    If m_frmMeMDI.toolBarMenu.ToolbarButtons(i).ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton AndAlso _
                        m_frmMeMDI.toolBarMenu.ToolbarButtons(i).ButtonPushed Then
                        m_frmMeMDI.toolBarMenu.ToolbarButtons(i).ButtonPushed = False
                    End If
                Next
                PanelBusquedaVisible = False
            End If


            ' Tabs are matched by FormId, not by instance, so a new instance of a form that is
            ' already open counts as a duplicate.
            bYa = False
            For i = 0 To m_frmMeMDI.tabctlpestanias.TabCount - 1
                tabpagenew = m_frmMeMDI.tabctlpestanias.TabPages(i)

                If frm.FormId = tabpagenew.FormToShow.FormId Then
                    bYa = True
                    m_frmMeMDI.tabctlpestanias.SelectedTab = tabpagenew
                    Exit For
                End If
            Next


            ' Only a new form is given the MDI parent, its translated texts and tabbed mode, and
            ' these are set before the tab is added.
            If Not bYa Then
                frm.MdiParent = m_frmMeMDI
                frm.ChangeLanguage(ResourcesPool.Manager)
                frm.TabbedForm = True


                m_frmMeMDI.panelOcultarLineas1.BackColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)
                m_frmMeMDI.panelOcultarLineas3.BackColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)

                ' The two line-hiding panels move right by 6 pixels only when the first tab is
                ' added. Later tabs leave them where they are, so the offset is applied once per
                ' run of open tabs.
                If m_frmMeMDI.tabctlpestanias.TabCount = 0 Then
                    'El espacio que tiene el tree no aparece en el control de las pestañas, se deja un espacitio.
                    m_frmMeMDI.panelOcultarLineas3.Left += 6
                    m_frmMeMDI.panelOcultarLineas1.Left += 6
                    m_frmMeMDI.panelLineaPestania.Visible = True
                End If
                m_frmMeMDI.panelSplitterIzq.Width = 6
                m_frmMeMDI.tabctlpestanias.AddTab(frm)
                ' Technical-data forms get their language applied a second time, after AddTab, on
                ' top of the call made before the tab was added.
                If TypeOf frm Is FormDatosTecnicos Then
                    Call frm.ChangeLanguage(ResourcesPool.Manager)
                End If

            Else
                ' Duplicate instance: its tab was already selected above, so this copy is
                ' discarded.
                frm.Dispose()
            End If

            ' The normal path removes the overlay here. The Finally block repeats the removal for
            ' the error paths, and only there is the captured image disposed.
            m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
            m_frmMeMDI.imgCaptura.Visible = False
            m_bCapturaPantalla = True
        Catch exec As Generic.Log.LogSavedException
            Throw exec
        Catch excgen As Exception
            LogClient.SaveErrorInRemoteLogFile(excgen)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on every exit path, so the flag is back to True and the picture box and its
            ' image are disposed even when adding the tab fails.
            If m_frmMeMDI.Controls.Contains(m_frmMeMDI.imgCaptura) Then
                m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
            End If
            m_bCapturaPantalla = True
            LiberarCaptura()
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the captured image and then the picture box holding it. It does nothing when no
    ''' picture box was ever created. The imgCaptura field still refers to the disposed box
    ''' afterwards.
    ''' </summary>
    Private Sub LiberarCaptura()
        If m_frmMeMDI.imgCaptura Is Nothing Then Return
        If Not m_frmMeMDI.imgCaptura.Image Is Nothing Then m_frmMeMDI.imgCaptura.Image.Dispose()
        m_frmMeMDI.imgCaptura.Dispose()
    End Sub

    ''' <summary>
    ''' Se añade una pestaña a las pestañas del interfaz.
    ''' </summary>
    ''' <param name="frm">Formulario del que se crea una pestaña.</param>
    ''' <remarks>Se busca que el formulario no esté ya en el interfaz, y si lo está, se sitúa el foco sobre él. Si el
    ''' formulario es correcto y no se encuentra en la lista de pestañas, se crea una cabecera y se sitúa en el tabcontrol.
    ''' </remarks>
    Friend Sub AddTabForm(ByVal frm As WinForm)
        Try

            ' Passes -1 as the icon index.
            AddTabForm(frm, -1)

        Catch exec As Generic.Log.LogSavedException
            Throw exec
        Catch excgen As Exception
            LogClient.SaveErrorInRemoteLogFile(excgen)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "CallFunction"


#Region "oBusquedaSencilla_CloseMe"
    ''' <summary>
    ''' Called when the simple search closes itself: only the search panel is hidden, and the
    ''' toolbar buttons keep their pushed state.
    ''' </summary>
    Friend Sub oBusquedaSencilla_CloseMe()

        PanelBusquedaVisible = False

    End Sub
#End Region

#Region "toolBarMenu_ButtonClick"
    ''' <summary>
    ''' Handles a click on the main toolbar. A pushed search button selects the entity type for the
    ''' simple search, shows its panel and releases the other toggle buttons, so only one search
    ''' toggle stays pushed at a time. Releasing a button hides the panel.
    ''' </summary>
    Friend Sub toolBarMenu_ButtonClick(ByVal sender As WinToolbarButton, ByVal iButtonIndex As Integer, ByVal ev As System.EventArgs)
        Try

            If sender.ButtonPushed Then
                With m_frmMeMDI.oBusquedaSencilla
                    ' Each case is tied to the button's position in the toolbar (BotonesDeBusquedaEnToolbar):
                    ' 2 = expedientes, 3 = documentos, 4 = arquitectos, 5 = encargante, 6 = otros técnicos. Reordering the
                    ' buttons changes which entity is searched. Any other pushed index, such as 1,
                    ' does nothing here.
                    Select Case iButtonIndex
                        Case BotonesDeBusquedaEnToolbar.Arquitectos
                            .EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Arquitectos
                            PanelBusquedaVisible = True
                            LevantarBotonesToggleDistintosDelSeleccionado(iButtonIndex)
                        Case BotonesDeBusquedaEnToolbar.Expedientes
                            .EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Expedientes
                            PanelBusquedaVisible = True
                            LevantarBotonesToggleDistintosDelSeleccionado(iButtonIndex)
                        Case BotonesDeBusquedaEnToolbar.Documentos
                            .EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Documentos
                            PanelBusquedaVisible = True
                            LevantarBotonesToggleDistintosDelSeleccionado(iButtonIndex)
                        Case BotonesDeBusquedaEnToolbar.Encargante
                            .EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Encargantes
                            PanelBusquedaVisible = True
                            LevantarBotonesToggleDistintosDelSeleccionado(iButtonIndex)
                        Case BotonesDeBusquedaEnToolbar.OtrosTecnicos
                            .EntidadABuscar = SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables.OtrosTecnicos
                            PanelBusquedaVisible = True
                            LevantarBotonesToggleDistintosDelSeleccionado(iButtonIndex)
                        ' The synchronization button hides the search panel. It asks about
                        ' obsolete document sends only when MenuEnviarRecibir returns True.
                        Case BotonesDeBusquedaEnToolbar.Sincronizacion
                            PanelBusquedaVisible = False
                            If MenuEnviarRecibir() Then
                                PreguntarAbrirEnvioDocumentosEnvioCompletoObsoletos()
                            End If
                    End Select
                End With
            Else
                ' Any button that arrives un-pushed hides the panel, whatever its index.
                PanelBusquedaVisible = False
            End If
        Catch exec As Generic.ServiceComponents.BusinessException
            Throw exec
        Catch exec As Generic.Log.LogSavedException
            Throw exec
        Catch excgen As Exception
            LogClient.SaveErrorInRemoteLogFile(excgen)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Releases every toggle-style button except the one at the given index, then repaints the
    ''' toolbar. Example: with toggles at 2 to 6 and 4 selected, buttons 2, 3, 5 and 6 are released.
    ''' Buttons of other styles are not touched.
    ''' </summary>
    Private Sub LevantarBotonesToggleDistintosDelSeleccionado(ByVal iIndiceBotonSeleccionadoEnToolbar As Integer)

        Try
            Dim i As Integer

            For i = 0 To m_frmMeMDI.toolBarMenu.ToolbarButtons.Count - 1

                If i <> iIndiceBotonSeleccionadoEnToolbar AndAlso m_frmMeMDI.toolBarMenu.ToolbarButtons(i).ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton Then
                    m_frmMeMDI.toolBarMenu.ToolbarButtons(i).ButtonPushed = False
                End If

            Next
            m_frmMeMDI.toolBarMenu.Refresh()

        Catch exec As Generic.Log.LogSavedException
            Throw exec
        Catch excgen As Exception
            ' The selected index is logged with the error.
            LogClient.SaveErrorInRemoteLogFile(excgen, CStr(iIndiceBotonSeleccionadoEnToolbar))
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#End Region

#Region "CerrarTodasPestanias"

    ''' <summary>
    ''' Devuelve True si las ha cerrado todas. Es false si el usuario se arrepiente y no las quiere cerrar todas
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function CerrarTodasPestanias() As Boolean

        ' The function name is the return value. It starts as False, so a "No" answer returns
        ' False.
        CerrarTodasPestanias = False

        Try

            If m_frmMeMDI.tabctlpestanias.TabCount > 0 Then
                ' The confirmation is asked only when the user entity id, converted to Double, is
                ' 0 or more. A negative id closes all tabs without asking. Any answer other than
                ' Yes skips the Else branch and leaves everything open.
                If (CDbl(EstadoDeUsuario.IdEntidadUsuario) >= 0 AndAlso Gui.Forms.WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextCerrarTodo"), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes) Then
                Else

                    m_frmMeMDI.Refresh()
                    m_frmMeMDI.Cursor = Cursors.WaitCursor

                    CerrarTodasPestanias = True
                    Dim imgScreen As Image

                    ' Same overlay sequence as in AddTabForm. It keeps the screenshot in front
                    ' while every tab's form is closed.
                    m_bCapturaPantalla = False

                    imgScreen = Utilities.FormCapture(m_frmMeMDI.Handle, m_frmMeMDI.ClientRectangle.Width - m_frmMeMDI.WinPanelExplorador.Width - 2, m_frmMeMDI.ClientRectangle.Height)

                    m_frmMeMDI.imgCaptura = New WinPictureBox
                    m_frmMeMDI.imgCaptura.Image = imgScreen
                    m_frmMeMDI.imgCaptura.Top = 0
                    m_frmMeMDI.imgCaptura.Left = 0
                    m_frmMeMDI.imgCaptura.Visible = True
                    m_frmMeMDI.imgCaptura.Size = imgScreen.Size

                    m_frmMeMDI.Controls.Add(m_frmMeMDI.imgCaptura)
                    m_frmMeMDI.imgCaptura.BringToFront()
                    ' m_bCerrando stays True only for the duration of the bulk close. The Finally
                    ' block clears it again if the close throws.
                    m_bCerrando = True
                    ' Calls the overload that really closes the forms. True is required, because
                    ' False makes it do nothing.
                    CerrarTodasPestanias(True)

                    m_bCerrando = False

                    m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
                    m_frmMeMDI.imgCaptura.Visible = False
                    m_bCapturaPantalla = True

                    m_frmMeMDI.Cursor = Cursors.Default

                End If

                m_frmMeMDI.Refresh()

                ' A full garbage collection runs after the repaint, both when the user confirmed
                ' and when the user declined.
                GC.Collect()

            Else
                ' With no tabs open there is nothing to confirm, and the call counts as success.
                CerrarTodasPestanias = True
            End If

            ' After a LogSavedException, the error is shown and the function returns False.
            Return CerrarTodasPestanias

        Catch exec As Generic.Log.LogSavedException
            ' Restores the cursor, which may still be the wait cursor set before the capture.
            m_frmMeMDI.Cursor = Cursors.Default
            CerrarTodasPestanias = False
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch excgen As Exception
            m_frmMeMDI.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(excgen)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on every exit path: it clears the closing flag, takes the overlay off the form
            ' if it is still there, hides it and disposes it.
            m_bCerrando = False

            If m_frmMeMDI.Controls.Contains(m_frmMeMDI.imgCaptura) Then
                m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
            End If

            If Not m_frmMeMDI.imgCaptura Is Nothing Then
                m_frmMeMDI.imgCaptura.Visible = False
            End If
            m_bCapturaPantalla = True
            LiberarCaptura()

        End Try
    End Function

    ''' <summary>
    ''' Devuelve True si las ha cerrado todas. Es false si el usuario se arrepiente y no las quiere cerrar todas
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function CerrarTodasPestaniasParaSincro() As Boolean

        ' Same flow as CerrarTodasPestanias(), but it uses the synchronization prompt text and
        ' runs no garbage collection afterwards. It returns True when no tab is left open and
        ' False when the user declines or a logged error occurs.
        CerrarTodasPestaniasParaSincro = False

        Try

            If m_frmMeMDI.tabctlpestanias.TabCount > 0 Then
                ' The same rule as the general close: a negative user entity id closes without
                ' asking, and anything but Yes cancels.
                If (CDbl(EstadoDeUsuario.IdEntidadUsuario) >= 0 AndAlso Gui.Forms.WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextCerrarTodoSincro"), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes) Then
                Else

                    m_frmMeMDI.Refresh()
                    m_frmMeMDI.Cursor = Cursors.WaitCursor

                    CerrarTodasPestaniasParaSincro = True
                    Dim imgScreen As Image

                    m_bCapturaPantalla = False

                    imgScreen = Utilities.FormCapture(m_frmMeMDI.Handle, m_frmMeMDI.ClientRectangle.Width - m_frmMeMDI.WinPanelExplorador.Width - 2, m_frmMeMDI.ClientRectangle.Height)

                    m_frmMeMDI.imgCaptura = New WinPictureBox
                    m_frmMeMDI.imgCaptura.Image = imgScreen
                    m_frmMeMDI.imgCaptura.Top = 0
                    m_frmMeMDI.imgCaptura.Left = 0
                    m_frmMeMDI.imgCaptura.Visible = True
                    m_frmMeMDI.imgCaptura.Size = imgScreen.Size

                    m_frmMeMDI.Controls.Add(m_frmMeMDI.imgCaptura)
                    m_frmMeMDI.imgCaptura.BringToFront()
                    m_bCerrando = True
                    CerrarTodasPestanias(True)

                    m_bCerrando = False

                    m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
                    m_frmMeMDI.imgCaptura.Visible = False
                    m_bCapturaPantalla = True

                    m_frmMeMDI.Cursor = Cursors.Default

                End If

                m_frmMeMDI.Refresh()

            Else
                ' No open tabs counts as success, so synchronization can go ahead.
                CerrarTodasPestaniasParaSincro = True
            End If

            Return CerrarTodasPestaniasParaSincro

        Catch exec As Generic.Log.LogSavedException
            m_frmMeMDI.Cursor = Cursors.Default
            CerrarTodasPestaniasParaSincro = False
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch excgen As Exception
            m_frmMeMDI.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(excgen)
            Throw New Generic.Log.LogSavedException
        Finally
            m_bCerrando = False

            If m_frmMeMDI.Controls.Contains(m_frmMeMDI.imgCaptura) Then
                m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
            End If

            If Not m_frmMeMDI.imgCaptura Is Nothing Then
                m_frmMeMDI.imgCaptura.Visible = False
            End If
            m_bCapturaPantalla = True
            LiberarCaptura()

        End Try
    End Function

    ''' <summary>
    ''' Se recorre la colección de pestañas, cerrándolas. Los formularios correspondientes a las pestañas también se cierran.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub CerrarTodasPestanias(ByVal bCerrar As Boolean)
        Dim i As Integer
        Dim j As Integer
        Dim tabpagenew As WinTabPage
        Dim tabPg As WinTabPage
        Try
            ' With bCerrar False, or with no tabs, the method only clears the MDI Tag in Finally.
            If m_frmMeMDI.tabctlpestanias.TabCount > 0 Then
                If bCerrar Then
                    m_frmMeMDI.SuspendLayout()

                    ' The upper bound is read once, when the loop starts, so the number of passes
                    ' equals the tab count on entry. Example: 3 open tabs give 3 passes, each
                    ' working on whatever tab is first at that moment.
                    For i = 0 To m_frmMeMDI.tabctlpestanias.TabCount - 1

                        ' While tabs are being closed, the MDI Tag reads "ClosingTabs". The
                        ' Finally block resets it to an empty string.
                        m_frmMeMDI.Tag = "ClosingTabs"

                        'Se marcan todas como cerradas
                        For j = 0 To m_frmMeMDI.tabctlpestanias.TabCount - 1
                            tabPg = CType(m_frmMeMDI.tabctlpestanias.TabPages(j), WinTabPage)
                            tabPg.Tag = "Closed"
                        Next

                        ' Always index 0. The loop expects each pass's tab to be gone from the
                        ' collection before the next pass.
                        tabpagenew = CType(m_frmMeMDI.tabctlpestanias.TabPages(0), WinTabPage)

                        tabpagenew.FormToShow.Close()
                        tabpagenew.FormToShow.Dispose()

                        ' Collection targets the generation of the form that was just disposed,
                        ' once per tab.
                        GC.Collect(GC.GetGeneration(tabpagenew.FormToShow))

                        ' The tab count is checked after the form has closed. When no tabs remain,
                        ' the Tag changes to "Close" before the last page is disposed.
                        If m_frmMeMDI.tabctlpestanias.TabCount = 0 Then
                            m_frmMeMDI.Tag = "Close"
                        End If

                        tabpagenew.Dispose()

                        GC.Collect(GC.GetGeneration(tabpagenew))
                    Next

                    m_frmMeMDI.ResumeLayout(True)
                End If
            End If

        Catch exec As Generic.Log.LogSavedException
            Throw exec
        Catch excgen As Exception
            LogClient.SaveErrorInRemoteLogFile(excgen)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The MDI Tag is always cleared on exit, including after an error or when nothing was
            ' closed.
            m_frmMeMDI.Tag = ""
        End Try
    End Sub

#End Region

#Region "tabCtlPestanias_AfterVisibleFormChanged"

    ''' <summary>
    ''' Se actualizan componentes del interfaz para que valgan para el formulario que va a ser activado.
    ''' </summary>
    ''' <param name="visibleForm">Formulario que será activado.</param>
    ''' <remarks></remarks>
    Friend Sub tabCtlPestanias_AfterVisibleFormChanged(ByVal visibleForm As WinForm)
        Try


            'Si el formulario cambia oculto el menu contextual
            'a menos que el formulario sea nulo
            If Not visibleForm Is Nothing Then

                ' A Nothing form leaves the current context menu in place and skips straight to
                ' rebuilding the window menu. Any other form first removes the old menu group from
                ' the panel.
                m_frmMeMDI.panelMenuContextual.Controls.Remove(m_frmMeMDI.GrupoMenusContextuales)

                ' A form that provides a context menu has its menu placed in the panel and the "no
                ' menu" image hidden. Any other form hides the current group instead.
                If TypeOf visibleForm Is IContextMenuProvider Then
                    m_frmMeMDI.imgNoMenuContextual.Visible = False
                    Dim mnu As IContextMenuProvider
                    mnu = CType(visibleForm, IContextMenuProvider)


                    ' The group shown is the form's own WinContextMenu instance, re-parented into
                    ' the panel and then translated along with the panel.
                    m_frmMeMDI.GrupoMenusContextuales = mnu.WinContextMenu
                    m_frmMeMDI.panelMenuContextual.Controls.Add(m_frmMeMDI.GrupoMenusContextuales)

                    m_frmMeMDI.panelMenuContextual.ChangeLanguage(ResourcesPool.Manager)


                    If TypeOf visibleForm Is FormEstructuraDocumental Then

                    End If

                    ' Docking is turned off so the group can be pinned at the panel's top-left
                    ' corner.
                    m_frmMeMDI.GrupoMenusContextuales.Dock = DockStyle.None


                    m_frmMeMDI.GrupoMenusContextuales.Top = 0
                    m_frmMeMDI.GrupoMenusContextuales.Left = 0

                    If TypeOf m_frmMeMDI.GrupoMenusContextuales Is WinXPContextMenuGroup Then
                        ' The expand speed comes from the application settings key named by
                        ' KEY_CONSTANTE_DESPLAZAMIENTO. A missing or non-numeric value makes CInt
                        ' throw, and that error is logged and rethrown.
                        CType(m_frmMeMDI.GrupoMenusContextuales, WinXPContextMenuGroup).ExpandSpeed = CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_CONSTANTE_DESPLAZAMIENTO))
                    End If

                    m_frmMeMDI.GrupoMenusContextuales.Show()

                    If TypeOf visibleForm Is FormDatosTecnicos Then

                        visibleForm.ChangeLanguage(ResourcesPool.Manager)

                    End If

                    ' The overlay is removed only when no tab operation is holding it. While
                    ' AddTabForm or a bulk close is running, the flag is False and the screenshot
                    ' stays in front.
                    If m_bCapturaPantalla Then

                        If m_frmMeMDI.Controls.Contains(m_frmMeMDI.imgCaptura) Then
                            m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
                        End If
                        m_frmMeMDI.imgCaptura.Visible = False
                    End If
                Else
                    ' Unlike the menu branch, this branch checks that the picture box exists
                    ' before hiding it.
                    m_frmMeMDI.GrupoMenusContextuales.Hide()
                    If m_bCapturaPantalla Then
                        If m_frmMeMDI.Controls.Contains(m_frmMeMDI.imgCaptura) Then m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
                        If Not m_frmMeMDI.imgCaptura Is Nothing Then m_frmMeMDI.imgCaptura.Visible = False
                    End If
                    ' Both colours are turned into strings in the same format before comparing, so
                    ' the literal is normalised the same way as the panel colour. The "no menu"
                    ' image appears only when there are no tabs and the panel has that colour.
                    If m_frmMeMDI.tabctlpestanias.TabCount = 0 AndAlso _
                        Utilities.RGBToColorString(m_frmMeMDI.panelMenuContextual.BackColor) = Utilities.RGBToColorString(Utilities.ColorStringToRGB("121,148,172")) Then
                        m_frmMeMDI.imgNoMenuContextual.Visible = True
                    End If
                End If


            End If

            ' The window menu is rebuilt on every call, including when the form is Nothing.
            Call GenerarMenuVentana()

        Catch exec As Generic.Log.LogSavedException
            ' A LogSavedException is shown to the user here and not rethrown, because this handler
            ' runs on tab changes.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch excgen As Exception
            LogClient.SaveErrorInRemoteLogFile(excgen)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Sub

#End Region

#End Region

#End Region


End Class
