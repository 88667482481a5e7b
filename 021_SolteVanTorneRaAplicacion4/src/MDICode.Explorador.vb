' Manages the case-file explorer of the MDI form. The explorer lives either as a docked panel with
' its splitter or as a separate floating window held in m_oExplorador, and whichever one exists is
' kept in step with changes made in other forms. MenuVerOcultarExplorador is the menu entry point.
' With no floating window it sizes the docked panel from the screen resolution and then shows or
' toggles it, falling back to MenuVerExploradorExpedientesFlotante when the panel width stays 0.
' With a floating window it toggles that window between minimized and normal. The update, delete
' and focus handlers send each change to the floating window's control when it exists and to the
' docked control otherwise, and do nothing while the MDI form's Tag marks it as closing.
Imports Generic
Imports Generic.Log
Imports Generic.Resources
Imports Generic.Databases
Imports Generic.Security
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports Generic.AppUpdater
Imports Gui.Forms

Partial Public Class MDICode

#Region "Variables públicas, privadas y de sólo lectura"

#End Region

#Region "Métodos de ayuda para el explorador de expedientes"

    ''' <summary>
    ''' Shows, hides or restores the explorer. The branch taken depends on whether the floating
    ''' window exists and on the docked panel's current width. Errors from the helpers arrive here
    ''' as LogSavedException, already logged, and are shown to the user.
    ''' </summary>
    Friend Sub MenuVerOcultarExplorador()
        Try
            '8.- Llamadas al explorador
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            ' No floating window yet, so all the work below is on the docked panel.
            If m_frmMeMDI.m_oExplorador Is Nothing Then
                Dim bMuestraExploradorFlotante As Boolean

                'Si el ancho del explorador está a 0
                If m_frmMeMDI.WinPanelExplorador.Width = 0 Then
                    ' A width of 0 means the panel has not been sized yet. Sizing from the
                    ' resolution leaves it at 0 on screens narrower than 1280 pixels, so the check
                    ' below chooses between the docked panel and the floating window.
                    ' bMuestraExploradorFlotante set to True leads to the docked panel being shown
                    ' further down.
                    InicializarTamañoExploradorSegunResolucion()
                    If m_frmMeMDI.WinPanelExplorador.Width > 0 Then
                        bMuestraExploradorFlotante = True
                    Else
                        ' The screen is too narrow for the docked panel, so the floating window is
                        ' opened instead. Exit Sub still runs the Finally block, so the cursor is
                        ' reset.
                        MenuVerExploradorExpedientesFlotante()
                        Exit Sub
                    End If
                Else
                    'Mostramos/ocultamos el explorador
                    m_frmMeMDI.WinPanelExplorador.Visible = Not m_frmMeMDI.WinPanelExplorador.Visible
                    ' The splitter is only usable while the panel is visible, and the layout sizes
                    ' are recalculated for the new visibility.
                    m_frmMeMDI.WinSplitterExplorador.Enabled = m_frmMeMDI.WinPanelExplorador.Visible
                    EstablecerTamañosSegunVisibilidadExplorador(m_frmMeMDI.WinPanelExplorador.Visible)
                End If

                If bMuestraExploradorFlotante Then
                    ' First display after sizing. The control's inner controls are refreshed for
                    ' its current mode before it is shown. Focus then goes to the code text box in
                    ' Expedientes mode when no tree node is selected, otherwise to the tree; in
                    ' TiposDocumento mode it goes to the documents tree.
                    m_frmMeMDI.UcExploradorExpedientes1.ControlesSegunModo(m_frmMeMDI.UcExploradorExpedientes1.Modo)
                    m_frmMeMDI.UcExploradorExpedientes1.Focus()
                    EstablecerTamañosSegunVisibilidadExplorador(True)
                    m_frmMeMDI.WinPanelExplorador.Visible = True
                    m_frmMeMDI.WinSplitterExplorador.Enabled = m_frmMeMDI.WinPanelExplorador.Visible
                    m_frmMeMDI.UcExploradorExpedientes1.Visible = True
                    If m_frmMeMDI.UcExploradorExpedientes1.Modo = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TiposModo.Expedientes Then
                        If m_frmMeMDI.UcExploradorExpedientes1.TreeView.SelectedNode Is Nothing Then
                            m_frmMeMDI.UcExploradorExpedientes1.Focus()
                            m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Focus()
                        Else
                            m_frmMeMDI.UcExploradorExpedientes1.TreeView.Focus()
                        End If
                    ElseIf m_frmMeMDI.UcExploradorExpedientes1.Modo = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TiposModo.TiposDocumento Then
                        m_frmMeMDI.UcExploradorExpedientes1.TreeViewDocs.Focus()
                    End If
                End If

            Else
                ' A floating window exists, so the menu toggles it between minimized and normal.
                ' The docked panel, which MenuVerExploradorExpedientesFlotante left hidden, is not
                ' touched.
                If m_frmMeMDI.m_oExplorador.WindowState <> FormWindowState.Minimized Then
                    m_frmMeMDI.Refresh()
                    m_frmMeMDI.m_oExplorador.WindowState = FormWindowState.Minimized
                    ' Minimizing also sends the window to the back and returns focus to the MDI
                    ' form.
                    m_frmMeMDI.m_oExplorador.SendToBack()
                    m_frmMeMDI.Focus()
                Else
                    m_frmMeMDI.Refresh()
                    m_frmMeMDI.m_oExplorador.WindowState = FormWindowState.Normal
                    m_frmMeMDI.m_oExplorador.BringToFront()
                End If
            End If

        Catch expA As LogSavedException
            ' LogSavedException means the error was already logged, so only its message is shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, expA.Message)
        Catch expB As Exception
            ' Unexpected errors are logged remotely first and then shown with the default error
            ' text only.
            Client.LogClient.SaveErrorInRemoteLogFile(expB)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Moves the explorer out of the docked panel into a floating
    ''' RegistroDocumental.FormExplorador. The window is created once and kept in m_oExplorador;
    ''' later calls only bring it to the front. Errors are logged and rethrown as LogSavedException
    ''' for the caller to display.
    ''' </summary>
    Friend Sub MenuVerExploradorExpedientesFlotante()
        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            'Si está enfocado el text box de código de expediente
            Dim bEnfocadoTextBoxCodExp As Boolean
            ' Read before the panel is hidden below, since hiding it moves the focus away. The
            ' flag restores focus to the same place in the floating window.
            If m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Focused Then
                bEnfocadoTextBoxCodExp = True
            End If

            'Ancho del expedientes visible o el ancho mínimo para el explorador flotante
            Dim iAncho As Integer
            'La posición
            Dim iLeft As Integer
            'La posición
            Dim iTop As Integer
            ' When the docked panel is showing, the floating window takes its width and sits over
            ' it: left is the panel's left plus the form's left minus 10, and top is the panel's
            ' top plus the form's top plus 30. Otherwise it takes the resolution-based initial
            ' width and aligns to the right of the client area. With the form at Left 0, a client
            ' width of 1200 and a width of 234, left is 1200 + 0 - 234 - 10 = 956.
            If m_frmMeMDI.WinPanelExplorador.Visible And (m_frmMeMDI.WinPanelExplorador.Width <> 0) Then
                'Ancho del expedientes visible
                iAncho = m_frmMeMDI.WinPanelExplorador.Width
                'La posición. Lo pegamos al izquierda
                iLeft = m_frmMeMDI.WinPanelExplorador.Left + m_frmMeMDI.Left - 10
                'La posición, alineado arriba
                iTop = m_frmMeMDI.WinPanelExplorador.Top + m_frmMeMDI.Top + 30
            Else
                'Ancho inicial según la resolución
                iAncho = iDameTamañoInicialExploradorSegunResolucion()

                'La posición
                iLeft = m_frmMeMDI.ClientSize.Width + m_frmMeMDI.Left - iAncho - 10
                'La posición, alineado arriba
                iTop = m_frmMeMDI.Top + m_frmMeMDI.WinPanelExplorador.Top + 30
            End If
            ' The docked panel is hidden on every call, even when the floating window already
            ' exists, and the splitter and layout follow its state.
            m_frmMeMDI.WinPanelExplorador.Visible = False
            m_frmMeMDI.WinSplitterExplorador.Enabled = m_frmMeMDI.WinPanelExplorador.Visible
            EstablecerTamañosSegunVisibilidadExplorador(m_frmMeMDI.WinPanelExplorador.Visible)

            If m_frmMeMDI.m_oExplorador Is Nothing Then
                ' The floating window receives the docked user control. Focus calls further down
                ' go through the window's own UcExploradorExpedientes1, while the mode is still
                ' read from the docked control.
                m_frmMeMDI.m_oExplorador = New RegistroDocumental.FormExplorador(m_frmMeMDI.UcExploradorExpedientes1)
                ' Handlers are attached only when the window is created, so repeated calls never
                ' subscribe them twice. Actions raised from the floating window are routed to
                ' AccionVistaArboles_LaunchMDIAccion.
                AddHandler CType(m_frmMeMDI.m_oExplorador, RegistroDocumental.FormExplorador).LaunchMDIAccion, AddressOf AccionVistaArboles_LaunchMDIAccion
                m_frmMeMDI.m_oExplorador.ChangeLanguage(ResourcesPool.Manager)
                m_frmMeMDI.m_oExplorador.ChangeColor()
                ' KeyPreview lets ExploradorFlotanteKeyDown see keys on the form before the
                ' focused child control gets them.
                m_frmMeMDI.m_oExplorador.KeyPreview = True

                ' The window's Closed event and its close image button both go to
                ' CerrarExploradorFlotante.
                AddHandler m_frmMeMDI.m_oExplorador.Closed, AddressOf CerrarExploradorFlotante
                AddHandler m_frmMeMDI.m_oExplorador.KeyDown, AddressOf ExploradorFlotanteKeyDown
                AddHandler m_frmMeMDI.m_oExplorador.FormShow, AddressOf MostrarFormulario

                'ControlImagen para cerrar el flotante
                AddHandler m_frmMeMDI.m_oExplorador.ButtonImagenCerrarClick, AddressOf CerrarExploradorFlotante
                'ControlImagen para desacoplar y volver a acoplar el explorador de expedientes
                AddHandler m_frmMeMDI.m_oExplorador.buttonImagenDesacoplaAcoplaExploradorClick, AddressOf CerrarExploradorFlotanteMenuVerOcultarExplorador

                ' Position and width come from the values computed above; the height is the docked
                ' panel's height minus 10.
                m_frmMeMDI.m_oExplorador.Left = iLeft
                m_frmMeMDI.m_oExplorador.Width = iAncho
                m_frmMeMDI.m_oExplorador.Top = iTop
                'El alto
                m_frmMeMDI.m_oExplorador.Height = m_frmMeMDI.WinPanelExplorador.Height - 10
                ' The window is shown before any focus is set, because Focus only succeeds on
                ' visible controls.
                m_frmMeMDI.m_oExplorador.Show()
                m_frmMeMDI.m_oExplorador.BringToFront()
                ' Focus follows the same mode rules as in the docked panel. In Expedientes mode,
                ' though, it uses the text-box focus captured at the start rather than the tree
                ' selection.
                If m_frmMeMDI.UcExploradorExpedientes1.Modo = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TiposModo.Expedientes Then
                    'Estaba enfocado el text box de código de expediente
                    If bEnfocadoTextBoxCodExp Then
                        m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.Focus()
                        m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.WinTextBoxCodExp.Focus()
                    Else
                        m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.TreeView.Focus()
                    End If
                ElseIf m_frmMeMDI.UcExploradorExpedientes1.Modo = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TiposModo.TiposDocumento Then
                    m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.TreeViewDocs.Focus()
                End If
            Else
                ' The window is already floating, so it is only raised and focused, with no
                ' resizing or repositioning.
                m_frmMeMDI.m_oExplorador.BringToFront()
                m_frmMeMDI.m_oExplorador.Focus()
            End If

        Catch expA As LogSavedException
            ' Errors that are already logged pass through unchanged. Any other error is logged
            ' here and replaced with a new LogSavedException for the caller to display.
            Throw expA
        Catch expB As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(expB)
            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Sends an updated case file to whichever explorer is active. Nothing happens while the MDI
    ''' form's Tag is "Closing" or "ClosingTabs", or when iIdExpediente is 0. Layout on the docked
    ''' control is suspended during the call and resumed in Finally.
    ''' </summary>
    Private Sub m_frmExpediente_ActualizaEnExplorador(ByVal iIdExpediente As Integer, ByVal sExpCod As String, ByVal sCodExpArchivo As String, ByVal dSetExpediente As DataSet)

        Try
            m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()

            If Not Me.m_frmMeMDI.Tag = "Closing" And Not Me.m_frmMeMDI.Tag = "ClosingTabs" Then
                If iIdExpediente <> 0 Then
                    If Not Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                        Me.m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.ActualizaExpedienteEnExploradorDeExpedientes(iIdExpediente, sExpCod, sCodExpArchivo, dSetExpediente)
                    Else
                        Me.m_frmMeMDI.UcExploradorExpedientes1.ActualizaExpedienteEnExploradorDeExpedientes(iIdExpediente, sExpCod, sCodExpArchivo, dSetExpediente)
                    End If
                End If
            End If

        Catch expLs As LogSavedException
            ' Unlike the menu path, both catch blocks show the explorer-specific message together
            ' with the exception text.
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expLs.Message)
        Catch expE As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(expE)
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expE.Message)
        Finally
            m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' Routes the change the same way as the case-file update, but both the case-file id and the
    ''' document id must be non-zero.
    ''' </summary>
    Private Sub m_frmDocumento_ActualizaEnExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String, ByVal sCodExpArchivo As String, _
                                                     ByVal dSetDocumento As DataSet)

        Try
            m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()

            If Not Me.m_frmMeMDI.Tag = "Closing" And Not Me.m_frmMeMDI.Tag = "ClosingTabs" Then
                If iIdExpediente <> 0 And iIdDocumento <> 0 Then
                    If Not Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                        Me.m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.ActualizaDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, sExpCod, sCodExpArchivo, dSetDocumento)
                    Else
                        Me.m_frmMeMDI.UcExploradorExpedientes1.ActualizaDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, sExpCod, sCodExpArchivo, dSetDocumento)
                    End If
                End If
            End If
            m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()

        Catch expLs As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expLs.Message)
        Catch expE As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(expE)
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expE.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the documentary structure of a case file. Only iIdExpediente is checked, so
    ''' iIdDocumento may be 0 and is passed on as given.
    ''' </summary>
    Private Sub m_frmEstructuraDocumental_ActualizaEnExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String, ByVal sCodExpArchivo As String, _
                                                                ByVal dSetExpediente As DataSet)

        Try
            m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()

            If Not Me.m_frmMeMDI.Tag = "Closing" And Not Me.m_frmMeMDI.Tag = "ClosingTabs" Then
                If iIdExpediente <> 0 Then
                    If Not Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                        Me.m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.ActualizaEstructuraDocumentalEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, sExpCod, sCodExpArchivo, dSetExpediente)
                    Else
                        Me.m_frmMeMDI.UcExploradorExpedientes1.ActualizaEstructuraDocumentalEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, sExpCod, sCodExpArchivo, dSetExpediente)
                    End If
                End If
            End If
            m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()

        Catch expLs As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expLs.Message)
        Catch expE As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(expE)
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expE.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Selects in the explorer the node that matches the form asking for it. sFormName is mapped to
    ''' a node type; any other name leaves eTipo at its default of 0, and the eTipo &lt;&gt; 0 test
    ''' then skips the call. For example, "FormDatosEconomicos" with case file 5 and document 12
    ''' focuses the DatosEconomicos node of that document.
    ''' </summary>
    Private Sub m_frm_FocalizaNodoEnExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFormName As String)

        Dim eTipo As EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos

        Try
            Select Case sFormName
                ' The four technical-data forms all map to the same DatosTecnicos node.
                Case "FormDatosTecnicosEdificacion", "FormDatosTecnicos", "FormDatosTecnicosOtrosTrabajos", "FormObraOficialAportaciones"
                    eTipo = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoNodo.DatosTecnicos

                Case "FormDatosEconomicos"
                    eTipo = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoNodo.DatosEconomicos

                Case "FormIncidenciasDocumentoNuevo"
                    eTipo = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoAtributos.Incidencias
                Case "FormEstructuraDocumental"
                    eTipo = EvlaRex.RegistroDocumental.UcExploradorExpedientes.TipoNodo.EstructuraDocumental

            End Select

            m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()

            If Not Me.m_frmMeMDI.Tag = "Closing" And Not Me.m_frmMeMDI.Tag = "ClosingTabs" Then
                If iIdExpediente <> 0 And iIdDocumento <> 0 And eTipo <> 0 Then
                    If Not Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                        ' An empty string goes in the code parameter, so the caller supplies only
                        ' the two ids and eTipo.
                        Me.m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.FocalizaNodoDeDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, "", eTipo)
                    Else
                        Me.m_frmMeMDI.UcExploradorExpedientes1.FocalizaNodoDeDocumentoEnExploradorDeExpedientes(iIdExpediente, iIdDocumento, "", eTipo)
                    End If
                End If
            End If
            m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()

        Catch expLs As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expLs.Message)
        Catch expE As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(expE)
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expE.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Removes a document node. Only sExpCod is checked, and it is compared without trimming, so a
    ''' code made only of spaces still goes through. iIdDocumento is passed on as given.
    ''' </summary>
    Private Sub m_frmDocumento_EliminaEnExplorador(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sExpCod As String)

        Try
            m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()
            If Not Me.m_frmMeMDI.Tag = "Closing" And Not Me.m_frmMeMDI.Tag = "ClosingTabs" Then
                If sExpCod <> "" Then
                    If Not Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                        Me.m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.EliminaDocumentoEnExploradorDeExpedientes(sExpCod, iIdDocumento)
                    Else
                        Me.m_frmMeMDI.UcExploradorExpedientes1.EliminaDocumentoEnExploradorDeExpedientes(sExpCod, iIdDocumento)
                    End If
                End If
            End If
            m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()

        Catch expLs As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expLs.Message)
        Catch expE As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(expE)
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expE.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Removes a case-file node by its code. Codes that are empty or only spaces after Trim are
    ''' ignored.
    ''' </summary>
    Private Sub m_frmExpediente_EliminaEnExplorador(ByVal iIdExpediente As Integer, ByVal sCodExp As String)

        Try
            m_frmMeMDI.UcExploradorExpedientes1.SuspendLayout()
            If Not Me.m_frmMeMDI.Tag = "Closing" And Not Me.m_frmMeMDI.Tag = "ClosingTabs" Then
                If sCodExp.Trim <> "" Then
                    If Not Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                        Me.m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.EliminaExpedienteEnExploradorDeExpedientes(sCodExp)
                    Else
                        Me.m_frmMeMDI.UcExploradorExpedientes1.EliminaExpedienteEnExploradorDeExpedientes(sCodExp)
                    End If
                End If
            End If
            m_frmMeMDI.UcExploradorExpedientes1.ResumeLayout()

        Catch expLs As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expLs.Message)
        Catch expE As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(expE)
            WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorExplorador"), expE.Message)
        End Try

    End Sub

    ''' <summary>Redimensiona el explorador según la resolución de la pantalla</summary>
    Friend Sub InicializarTamañoExploradorSegunResolucion()

        ' Picks the initial docked width from the width of the screen that contains point (0,0).
        ' Below 1280 the width is 0, from 1280 to 1439 it is 234, from 1440 to 1679 it is 326, and
        ' 1680 or more gives 393. A 1366-pixel screen, for instance, fails the first test, passes
        ' the second and gets 234. MenuVerOcultarExplorador opens the floating window when the
        ' panel width is still 0 after this call.
        Try

            'Resolución inferior a 1280
            If Screen.GetBounds(New Point(0, 0)).Width < 1280 Then
                'Establecemos el ancho
                EstablecerTamañosInicialesExplorador(0)

                'Resolución entre 1280 y 1440
            ElseIf Screen.GetBounds(New Point(0, 0)).Width >= 1280 And _
                   Screen.GetBounds(New Point(0, 0)).Width < 1440 Then
                'Establecemos el ancho
                EstablecerTamañosInicialesExplorador(234)

                'Resolución entre 1440 y 1680
            ElseIf Screen.GetBounds(New Point(0, 0)).Width >= 1440 And _
                   Screen.GetBounds(New Point(0, 0)).Width < 1680 Then
                'Establecemos el ancho
                EstablecerTamañosInicialesExplorador(326)

                'Resolución 1680 o superior
            Else
                'Establecemos el ancho
                EstablecerTamañosInicialesExplorador(393)

            End If

        Catch expA As LogSavedException
            ' Errors are logged once and rethrown as LogSavedException, so
            ' MenuVerOcultarExplorador shows them.
            Throw expA
        Catch expB As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(expB)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

End Class
