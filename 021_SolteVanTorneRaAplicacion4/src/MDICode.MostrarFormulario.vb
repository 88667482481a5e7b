' Opens child forms as tabs in the MDI shell and keeps the shell's panels in step with them.
' MostrarFormulario is the single entry point: it connects each form's events to shell handlers,
' styles the form and adds its tab; record and start-panel forms send their own FormShow back into
' it. The results-grid handlers reload data from FiltrosPredefinidosServidor: a page-size change
' stores the size in m_iNumeroResultadosPorPagina, printing binds every row, and after printing
' the paged view is rebuilt from that stored size. The other methods share m_frmMeMDI and
' m_pnlInicio to set up the context-menu placeholder, the start panel and the no-tabs state.
Imports SolteVan.EvlaRex.Mensajes
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.Extranet.Avisos

Imports SolteVan.EvlaRex.Entidades

Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.TorneRa.Avisos

Imports SolteVan.TorneRa.Entidades

Imports SolteVan.Seguridad
Imports System.Timers
Imports System.Windows.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Syncfusion.Grid
Imports Generic.UtilityForms
Imports Generic.ServiceComponents.Utilities
Imports SolteVan.EvlaRex.Constantes
Imports SolteVan.ComponentesDeServidor
Imports System.Reflection
Imports Generic.AppUpdater
Imports Generic.Resources
Imports SolteVan.TorneRa.ColasTrabajo

Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class MDICode


#Region "Funciones generales y handlers"

    ''' <summary>
    ''' Wires the form's events to shell handlers, then applies the style and adds the tab. The
    ''' wiring comes first so events the form raises once it is shown already reach the shell.
    ''' Wiring runs on every call, so passing the same instance twice attaches each handler twice.
    ''' </summary>
    Private Sub MostrarFormulario(ByVal frm As Gui.Forms.WinForm, _
                                  ByVal bTieneHijos As Boolean, _
                                  ByVal iIndexIcono As Integer)
        Try
            If bTieneHijos Then

                ' Forms that open other forms send their FormShow back into this method, so those
                ' forms are wired and tabbed the same way, to any depth.
                AddHandler frm.FormShow, AddressOf MostrarFormulario

            End If

            ' This test goes by interface rather than by Name, so any form that implements
            ' IBuscador reports its selections to DataSelected.
            If GetType(EvlaRex.IBuscador).IsInstanceOfType(frm) Then
                AddHandler DirectCast(frm, EvlaRex.IBuscador).ElementosSelecionados, AddressOf DataSelected
            End If

            ' The blocks from here on go by Name and then cast to a concrete class. If a form has
            ' a matching Name but another type, the empty Catch drops the error: the form opens
            ' with no wiring.
            If frm.Name = "FormExpediente" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormExpediente).FormExpedienteAExplorador, AddressOf m_frmExpediente_ActualizaEnExplorador
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormExpediente).EliminaExpediente, AddressOf m_frmExpediente_EliminaEnExplorador
                Catch ex2 As Exception
                End Try

            End If

            ' Both names are cast to FormDocumento. AltaAgente goes to the token handler, not to
            ' an explorer handler.
            If frm.Name = "FormDocumentos" Or frm.Name = "FormDocumento" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormDocumento).FormDocumentoAExplorador, AddressOf m_frmDocumento_ActualizaEnExplorador
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormDocumento).EliminarDocumento, AddressOf m_frmDocumento_EliminaEnExplorador
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormDocumento).AltaAgente, AddressOf m_oControladorToken_TokenIntroducido
                Catch ex2 As Exception
                End Try

            End If

            If frm.Name = "FormEstructuraDocumental" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormEstructuraDocumental).FormEstructuraDocumentalAExplorador, AddressOf m_frmEstructuraDocumental_ActualizaEnExplorador
                Catch ex2 As Exception
                End Try
            End If

            ' The four focus events below all go to the same m_frm_FocalizaNodoEnExplorador
            ' handler. For this name the cast is to FormConceptosEconomicos.
            If frm.Name = "FormDatosEconomicos" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormConceptosEconomicos).FormFocoDatosEconomicosAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex2 As Exception
                End Try
            End If

            If frm.Name = "FormIncidenciasDocumentoNuevo" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormIncidenciasDocumentoNuevo).FormFocoIncidenciasAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex2 As Exception
                End Try
            End If

            If frm.Name = "FormDatosTecnicosOtrosTrabajos" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormDatosTecnicosOtrosTrabajos).FormFocoDatosTecnicosAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex2 As Exception
                End Try
            End If
            If frm.Name = "FormDatosTecnicos" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormDatosTecnicos).FormFocoDatosTecnicosAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex2 As Exception
                End Try
            End If
            If frm.Name = "FormDatosTecnicosEdificacion" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormDatosTecnicosEdificacion).FormFocoDatosTecnicosAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex2 As Exception
                End Try
            End If
            If frm.Name = "FormObraOficialAportaciones" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormObraOficialAportaciones).FormFocoDatosTecnicosAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex2 As Exception
                End Try
            End If

            ' A FormExpediente also gets this third handler, so it can ask the shell to run an
            ' action through LanzarAccion.
            If frm.Name = "FormExpediente" Then
                Try
                    AddHandler DirectCast(frm, TorneRa.RegistroDocumental.FormExpediente).LaunchMDIAccion, AddressOf LanzarAccion
                Catch ex2 As Exception
                End Try
            End If

            ' The style is applied before AddTabForm, so the form already has the shell style when
            ' its tab is created.
            frm.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)

            ' -1 means no icon index. The two-argument overload passes it, and AddTabForm is then
            ' called without an icon.
            If iIndexIcono <> -1 Then
                AddTabForm(frm, iIndexIcono)
            Else
                AddTabForm(frm)
            End If


        Catch oLogEx As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown as it is. Any other
            ' exception is saved to the remote log and then replaced, so each error reaches the
            ' log only once as it moves up the call stack.
            Throw oLogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Overload for callers with no icon: it forwards -1 as the icon index.
    ''' </summary>
    Private Sub MostrarFormulario(ByVal frm As Gui.Forms.WinForm, _
                                  ByVal bTieneHijos As Boolean)
        Try
            MostrarFormulario(frm, bTieneHijos, -1)
        Catch oLogEx As LogSavedException
            Throw oLogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Handles a page-size change on a results form. It keeps the grid's current sort column and
    ''' direction and reloads with the new size.
    ''' </summary>
    Private Sub frmResultados_PaginarCambioTamanio(ByVal sender As Object, ByVal iRowsPerPage As Integer)
        Dim iDataOrderColumn As Integer
        Dim iDataOrderType As Integer

        Dim frmResultado As FormResultado

        Dim oFiltrosPredefinidosServidor As New ComponentesDeServidor.FiltrosPredefinidosServidor

        Try
            frmResultado = DirectCast(sender, FormResultado)

            iDataOrderColumn = frmResultado.oWinPaginationDataGrid.OrderingColumn
            iDataOrderType = frmResultado.oWinPaginationDataGrid.OrderingDirection

            ' The new size is stored in m_iNumeroResultadosPorPagina, which is the size
            ' frmResultados_AfterPrint uses to rebuild the page.
            m_iNumeroResultadosPorPagina = iRowsPerPage
            ' The reload always asks for page 1, whatever page was on screen. For example, moving
            ' from 20 to 50 rows per page shows rows 1 to 50 of the current ordering.
            frmResultado.Bind(oFiltrosPredefinidosServidor.ObtenerResultadosPaginados(frmResultado.EntidadABuscar,
                                            frmResultado.Consulta,
                                            iRowsPerPage,
                                            1,
                                            Generic.Resources.ResourcesPool.ActualLanguage,
                                            iDataOrderColumn,
                                            iDataOrderType))

        Catch oLogEx As LogSavedException
            Throw oLogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Runs before printing. It binds the full, unpaged result set with the grid's current
    ''' ordering, so the printout covers every row and not only the visible page.
    ''' </summary>
    Private Sub frmResultados_BeforePrint(ByVal sender As Object)
        Dim oFiltrosPredefinidosServidor As New ComponentesDeServidor.FiltrosPredefinidosServidor

        Try

            Dim frmResultado As FormResultado = DirectCast(sender, FormResultado)

            Dim iDataOrderColumn As Integer = frmResultado.oWinPaginationDataGrid.OrderingColumn
            Dim iDataOrderType As Integer = frmResultado.oWinPaginationDataGrid.OrderingDirection

            ' ObtenerResultados takes no page size or page number, unlike the paged call used by
            ' the other two handlers.
            frmResultado.Bind(oFiltrosPredefinidosServidor.ObtenerResultados(frmResultado.EntidadABuscar,
                                            frmResultado.Consulta,
                                            Generic.Resources.ResourcesPool.ActualLanguage,
                                            iDataOrderColumn,
                                            iDataOrderType))

        Catch oLogEx As LogSavedException
            Throw oLogEx

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Runs after printing. It puts the paged view back, using the size last stored by the
    ''' page-size handler and the page the grid reports as current.
    ''' </summary>
    Private Sub frmResultados_AfterPrint(ByVal sender As Object)
        Dim iDataOrderColumn As Integer
        Dim iDataOrderType As Integer

        Dim oFiltrosPredefinidosServidor As New ComponentesDeServidor.FiltrosPredefinidosServidor

        Try
            Dim frmResultado As FormResultado = DirectCast(sender, FormResultado)

            iDataOrderColumn = frmResultado.oWinPaginationDataGrid.OrderingColumn
            iDataOrderType = frmResultado.oWinPaginationDataGrid.OrderingDirection

            ' The page size comes from the shared field, not from the grid. A size chosen on one
            ' results form therefore applies when any results form is restored.
            frmResultado.Bind(oFiltrosPredefinidosServidor.ObtenerResultadosPaginados(frmResultado.EntidadABuscar,
                                                frmResultado.Consulta,
                                                m_iNumeroResultadosPorPagina,
                                                frmResultado.oWinPaginationDataGrid.CurrentPage,
                                                Generic.Resources.ResourcesPool.ActualLanguage,
                                                iDataOrderColumn,
                                                iDataOrderType))

        Catch oLogEx As LogSavedException
            Throw oLogEx

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Inicializa el menu contextual.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Sub InicializaMenuContextual()
        Try
            ' Builds the placeholder shown when no context menu is available. It is sized to its
            ' bitmap and placed at the top-left corner of the context-menu panel.
            m_frmMeMDI.imgNoMenuContextual = New Gui.Forms.WinPictureBox()
            m_frmMeMDI.imgNoMenuContextual.ResourceKeyForImage = KEY_IMG_NO_MENU_CTXT

            m_frmMeMDI.imgNoMenuContextual.Image = Generic.Resources.ResourcesPool.GetBitmap(KEY_IMG_NO_MENU_CTXT)
            ' Height and width come from the loaded bitmap, so the picture box matches the image
            ' exactly.
            m_frmMeMDI.imgNoMenuContextual.Height = m_frmMeMDI.imgNoMenuContextual.Image.Height
            m_frmMeMDI.imgNoMenuContextual.Width = m_frmMeMDI.imgNoMenuContextual.Image.Width
            m_frmMeMDI.imgNoMenuContextual.Top = 0
            m_frmMeMDI.imgNoMenuContextual.Left = 0

            m_frmMeMDI.panelMenuContextual.Controls.Add(m_frmMeMDI.imgNoMenuContextual)

            m_frmMeMDI.imgNoMenuContextual.Visible = True
            m_frmMeMDI.imgNoMenuContextual.Show()
            'Barras redimensionables y color de fondo

            If RGBToColorString(m_frmMeMDI.panelMenuContextual.BackColor) = RGBToColorString(ColorStringToRGB("121,148,172")) Then

                ' Both colours go through the same conversion before the comparison, so the panel
                ' colour and the literal are matched as strings in one format.
                m_frmMeMDI.imgNoMenuContextual.Visible = True
                m_frmMeMDI.imgNoMenuContextual.Show()

            Else

            End If


            ' The real context-menu group starts hidden, so only the placeholder is visible at
            ' first.
            m_frmMeMDI.GrupoMenusContextuales.Hide()

        Catch oLogEx As LogSavedException
            Throw oLogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     No existen pestañas en la aplicacion.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Sub tabCtlPestanias_ZeroTabsLeft()
        Try
            ' The Finally block puts the wait cursor back, even when resetting the layout fails.
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            m_frmMeMDI.panelOcultarLineas1.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)
            m_frmMeMDI.panelOcultarLineas3.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorForm)

            ' Each call moves both masking panels 6 pixels to the left. The offset is relative, so
            ' repeated calls add up.
            With m_frmMeMDI.panelOcultarLineas3
                .Left = .Left - 6
            End With

            With m_frmMeMDI.panelOcultarLineas1
                .Left = .Left - 6
            End With

            ' With no tabs left, the splitter is collapsed, the tab line and tab control are
            ' hidden, and the start panel takes their place.
            m_frmMeMDI.panelSplitterIzq.Width = 0
            m_frmMeMDI.panelLineaPestania.Visible = False

            m_frmMeMDI.tabctlpestanias.Hide()

            m_pnlInicio.Visible = True

            HideContextMenu()

            ' A Tag of "Close" means the shell is closing. In that case the placeholder and the
            ' close-all button are left as they are, and the rebuild of the window menu and the
            ' reload of recent files still run.
            If Not m_frmMeMDI.Tag = "Close" Then
                If RGBToColorString(m_frmMeMDI.panelMenuContextual.BackColor) = RGBToColorString(ColorStringToRGB("121,148,172")) Then
                    m_frmMeMDI.imgNoMenuContextual.Visible = True

                Else

                End If

                m_frmMeMDI.buttonCerrarTodo.Hide()

            End If

            'Finalmente, cargo el menu de la ventana por el cambio en el aspecto del arbol que ahora no tiene sub-menu en el primer nodo
            GenerarMenuVentana()

            'Y por supuesto recargo los nodos de expedientes recientes del panelInicio
            m_pnlInicio.RecargarExpedientesRecientes()

        Catch oLogEx As LogSavedException
            Throw oLogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Abre fichas de Organismos, Colegios y Bancos        
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub AbrirFichaEncargante(ByVal iIdEncargante As Integer, ByVal iIdTipoOrganismo As Integer)
        Dim oFichaBanco As SolteVan.EvlaRex.Entidades.FormFichaBanco
        Dim oFichaColegio As SolteVan.EvlaRex.Entidades.FormFichaColegio
        Dim oFichaDelegacion As SolteVan.EvlaRex.Entidades.FormFichaDelegacion
        Dim oFichaOficinaBanco As SolteVan.EvlaRex.Entidades.FormFichaOficinaBanco
        Dim oFichaOrganismo As TorneRa.Entidades.FormFichaOrganismo
        Dim oFichaPersona As TorneRa.Entidades.FormFichaPersona

        Try
            ' A type of -1 means a person, not an organism, so the person record opens.
            If iIdTipoOrganismo = -1 Then
                oFichaPersona = New TorneRa.Entidades.FormFichaPersona(iIdEncargante)
                ' True wires the record's FormShow back into MostrarFormulario, so forms opened
                ' from the record also become tabs.
                MostrarFormulario(oFichaPersona, True)
            Else
                ' Specific forms for each organism type are used only when TORNERA is False.
                ' When it is True, every organism opens the generic FormFichaOrganismo.
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    ' Only the four listed organism types get a dedicated form. Any other type
                    ' falls back to the generic organism form.
                    Select Case iIdTipoOrganismo
                        Case TiposOrganismos.ColegiosAparejadores
                            oFichaColegio = New SolteVan.EvlaRex.Entidades.FormFichaColegio(iIdEncargante)
                            MostrarFormulario(oFichaColegio, True)
                        Case TiposOrganismos.DelegacionColegio
                            oFichaDelegacion = New SolteVan.EvlaRex.Entidades.FormFichaDelegacion(iIdEncargante)
                            MostrarFormulario(oFichaDelegacion, True)
                        Case TiposOrganismos.BANCO
                            oFichaBanco = New SolteVan.EvlaRex.Entidades.FormFichaBanco(iIdEncargante)
                            MostrarFormulario(oFichaBanco, True)
                        Case TiposOrganismos.OficinaBanco
                            oFichaOficinaBanco = New SolteVan.EvlaRex.Entidades.FormFichaOficinaBanco(iIdEncargante)
                            MostrarFormulario(oFichaOficinaBanco, True)
                        Case Else
                            oFichaOrganismo = New TorneRa.Entidades.FormFichaOrganismo(iIdEncargante)
                            MostrarFormulario(oFichaOrganismo, True)
                    End Select
                Else
                    ' When TORNERA is set, the organism type is not checked.
                    oFichaOrganismo = New TorneRa.Entidades.FormFichaOrganismo(iIdEncargante)
                    MostrarFormulario(oFichaOrganismo, True)
                End If
            End If
        Catch oLogEx As LogSavedException
            Throw oLogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Inicializa el panel de inicio de la aplicacion.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub InicializarPanelInicio(ByVal iDatosPropietarioIntroducido As Integer)
        Try
            ' The start panel's FormShow is routed into MostrarFormulario, so forms opened from it
            ' become wired tabs.
            m_pnlInicio = New PanelInicio
            AddHandler m_pnlInicio.FormShow, AddressOf MostrarFormulario

            m_frmMeMDI.Controls.Add(m_pnlInicio)

            ' The panel is aligned with panelOcultarLineas1 and shifted 2 pixels left. It fills
            ' the client area except the context-menu column. For example, a 1024x768 client area,
            ' a 200-pixel context panel and a top of 50 give a panel 824 wide and 718 high.
            m_pnlInicio.Top = m_frmMeMDI.panelOcultarLineas1.Top
            m_pnlInicio.Left = m_frmMeMDI.panelOcultarLineas1.Left - 2
            m_pnlInicio.Width = m_frmMeMDI.ClientSize.Width - m_frmMeMDI.panelMenuContextual.Width
            m_pnlInicio.Height = m_frmMeMDI.ClientSize.Height - m_pnlInicio.Top

            m_pnlInicio.labelTexto.Visible = False
            ' Any non-zero value counts as owner data entered. Only 0 gives False.
            m_pnlInicio.bDatosPropietarioIntroducidos = (iDatosPropietarioIntroducido <> 0)

            m_pnlInicio.Visible = True
        Catch oLogEx As LogSavedException
            Throw oLogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
