' Partial MDICode code that opens child forms as tabs inside the MDI window, wires their events
' back to the explorer, refreshes paged result grids, and manages the start panel and context-menu
' area. MostrarFormulario is the single entry point for showing forms. The start panel, forms that
' have children, and the owner-data flow all route new forms through it, so each form gets the
' same event wiring, style and tab. The result handlers share one pattern: read the grid's
' ordering, query FiltrosPredefinidosServidor, and rebind the same FormResultado. Every method
' logs unexpected errors remotely and rethrows them as LogSavedException.
Imports Generic.AppUpdater.AppUpdater
Imports Generic.Databases
Imports Generic.DataManager
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Net.Web
Imports Generic.Net.Web.Client
Imports Generic.Resources
Imports Generic.Security
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Utilities
Imports Generic.UtilityForms
Imports Gui.Forms
Imports SolteVan.TorneRa.Avisos
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.TorneRa.ColasTrabajo
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.EvlaRex.Constantes
Imports Syncfusion.Windows.Forms
Imports SolteVan.EvlaRex.Seguridad

Partial Public Class MDICode

#Region "Constantes"

#End Region

#Region "Atributos"

    'PanelInicio

#End Region

#Region "Metodos"

#Region "Generación del menú dinámico"

    ''' Última modificación: 04/01/2010
    ''' <summary>Crea el formulario especificado y lo muestra dentro del 
    ''' MDI.</summary>
    ''' <param name="frm">Formulario a mostrar dentro del MDI.</param>
    ''' <param name="bTieneHijos">Indica si el formulario tiene formularios
    ''' hijos asociados.</param>
    ''' <param name="iIndexIcono">Indica el índice del ícono que se quiere asignar al 
    ''' formulario indicado en la pestaña.</param>
    Private Sub MostrarFormulario(ByVal frm As WinForm, ByVal bTieneHijos As Boolean, ByVal iIndexIcono As Integer)

        Try
            ' When a form can open further forms, its FormShow event is routed back into
            ' MostrarFormulario. Each child form is then wired the same way as its parent, at any
            ' depth.
            If bTieneHijos = True Then
                AddHandler frm.FormShow, AddressOf MostrarFormulario
            End If

            'Suscribirse a los eventos de los buscadores (si tiene)
            If TypeOf frm Is IBuscador Then
                ' Any searcher form, whatever its concrete type, reports its chosen items through
                ' DataSelected.
                Dim frmBuscador As IBuscador = CType(frm, IBuscador)
                AddHandler frmBuscador.ElementosSelecionados, AddressOf DataSelected
            End If

            'FormExpediente
            If frm.Name = "FormExpediente" Then
                ' Forms are matched by their Name string rather than their type, so a cast can
                ' fail if the name and type disagree. Each such failure is caught and ignored
                ' here, and the form is still styled and shown without that handler.
                Try
                    ' Both expediente events let the explorer tree follow this form: one refreshes
                    ' the node after changes and the other removes it after a delete.
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormExpediente).FormExpedienteAExplorador, AddressOf m_frmExpediente_ActualizaEnExplorador
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormExpediente).EliminaExpediente, AddressOf m_frmExpediente_EliminaEnExplorador
                Catch ex As Exception
                End Try
            End If

            'FormDocumento
            If (frm.Name = "FormDocumentos" Or frm.Name = "FormDocumento") Then
                Try
                    AddHandler CType(frm, FormDocumento).FormDocumentoAExplorador, AddressOf m_frmDocumento_ActualizaEnExplorador
                    AddHandler CType(frm, FormDocumento).EliminarDocumento, AddressOf m_frmDocumento_EliminaEnExplorador
                Catch ex As Exception
                End Try
            End If

            'FormEstructuraDocumental
            If frm.Name = "FormEstructuraDocumental" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormEstructuraDocumental).FormEstructuraDocumentalAExplorador, AddressOf m_frmEstructuraDocumental_ActualizaEnExplorador
                Catch ex As Exception
                End Try
            End If

            'FormDatosEconomicos
            If frm.Name = "FormDatosEconomicos" Then
                Try
                    ' This handler and the four handlers below all feed
                    ' m_frm_FocalizaNodoEnExplorador, so these forms only ask the explorer to
                    ' focus a node rather than update or delete it.
                    AddHandler CType(frm, FormConceptosEconomicos).FormFocoDatosEconomicosAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex As Exception
                End Try
            End If

            'FormIncidenciasDocumentoNuevo
            If frm.Name = "FormIncidenciasDocumentoNuevo" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormIncidenciasDocumentoNuevo).FormFocoIncidenciasAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex As Exception
                End Try
            End If


            'FormDatosTecnicosOtrosTrabajos
            If frm.Name = "FormDatosTecnicosOtrosTrabajos" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormDatosTecnicosOtrosTrabajos).FormFocoDatosTecnicosAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex As Exception
                End Try
            End If

            If frm.Name = "FormDatosTecnicos" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormDatosTecnicos).FormFocoDatosTecnicosAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex As Exception
                End Try
            End If

            If frm.Name = "FormDatosTecnicosEdificacion" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormDatosTecnicosEdificacion).FormFocoDatosTecnicosAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex As Exception
                End Try
            End If

            If frm.Name = "FormObraOficialAportaciones" Then
                Try
                    AddHandler CType(frm, TorneRa.RegistroDocumental.FormObraOficialAportaciones).FormFocoDatosTecnicosAExplorador, AddressOf m_frm_FocalizaNodoEnExplorador
                Catch ex As Exception
                End Try
            End If

            ' The style is applied after every handler is attached and before the form becomes a
            ' tab.
            frm.ApplyStyle(oEstilo)
            ' -1 is the "no icon" sentinel that the two-argument overload passes. Any other value,
            ' such as 3, is handed to AddTabForm as the icon index.
            If iIndexIcono <> -1 Then
                AddTabForm(frm, iIndexIcono)
            Else
                AddTabForm(frm)
            End If
        Catch expLog As LogSavedException
            ' A LogSavedException has already been logged further down, so it is rethrown
            ' unchanged to avoid a second log entry.
            Throw expLog
        Catch ex As Exception
            ' Any other error is written to the remote log once, then replaced by
            ' LogSavedException. Callers up the stack only have to pass it on.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' Última modificación: 26/09/2009
    ''' <summary>Crea el formulario especificado y lo muestra dentro del MDI.</summary>
    ''' <param name="frm">Formulario a mostrar dentro del MDI.</param>
    ''' <param name="bTieneHijos">Indica si el formulario tiene formularios
    ''' hijos asociados.</param>
    Private Sub MostrarFormulario(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

        Try
            ' Delegates to the three-argument overload with -1, so the tab is added without an
            ' icon.
            MostrarFormulario(frm, bTieneHijos, -1)
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Manejador de eventos del formulario de resultados"

    ''' Última modificación: 20/11/09
    ''' <summary>Manejador del evento para paginación de los formularios de resultados.</summary>
    ''' <param name="sender">Formulario que origina el evento</param>
    ''' <param name="iRowsPerPage">Número de registros por página</param>
    Private Sub frmResultados_PaginarCambioTamanio(ByVal sender As Object, ByVal iRowsPerPage As Integer)

#Region "Declaración de variables"

        Dim iOrderingColumn As Integer
        Dim iOrderingDirection As Integer
        Dim frmResult As FormResultado
        Dim dt As System.Data.DataTable
        Dim oFiltrosPredefinidosServidor As New FiltrosPredefinidosServidor
#End Region

        Try
            ' The sender must be a FormResultado, or the cast throws and the error goes through
            ' the logging path below.
            frmResult = CType(sender, FormResultado)

            ' Sort state comes from the grid itself, not from stored fields, so it reflects the
            ' user's latest column click.
            iOrderingColumn = frmResult.oWinPaginationDataGrid.OrderingColumn
            iOrderingDirection = frmResult.oWinPaginationDataGrid.OrderingDirection

            ' The ordering column and direction are read from the grid, so the sort order is
            ' kept. The request always asks for page 1 with the new
            ' page size, so the form returns to the first page after a size change.
            dt = oFiltrosPredefinidosServidor.ObtenerResultadosPaginados _
                (frmResult.EntidadABuscar, _
                frmResult.Consulta, iRowsPerPage, 1, ResourcesPool.ActualLanguage, iOrderingColumn, iOrderingDirection)

            ' Rebinding replaces the grid's rows with the page the server has just returned.
            frmResult.Bind(dt)

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Formulario de resultados"

    ''' Última modificación: 28/10/2008
    ''' <summary>Repoblación del grid con los resultados antes de
    ''' imprimir.</summary>
    ''' <param name="sender">Formulario que origina el evento.</param>
    Private Sub frmResultados_BeforePrint(ByVal sender As Object)

#Region "Declaración de variables"

        Dim iOrderingColumn As Integer
        Dim iOrderingDirection As Integer
        Dim frmResult As FormResultado
        Dim dt As System.Data.DataTable
        Dim oFiltrosPredefinidosServidor As New FiltrosPredefinidosServidor
#End Region

        Try
            frmResult = CType(sender, FormResultado)
            ' The current ordering is kept so the printed list has the same order as the screen.
            iOrderingColumn = frmResult.oWinPaginationDataGrid.OrderingColumn
            iOrderingDirection = frmResult.oWinPaginationDataGrid.OrderingDirection

            ' The unpaged query loads every matching row into the grid, so printing covers the
            ' full result set and not just the visible page.
            dt = oFiltrosPredefinidosServidor.ObtenerResultados _
                (frmResult.EntidadABuscar, _
                frmResult.Consulta, ResourcesPool.ActualLanguage, iOrderingColumn, iOrderingDirection)

            ' The grid now holds all rows. frmResultados_AfterPrint puts the single page back
            ' after printing.
            frmResult.Bind(dt)

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' Última modificación: 28/10/2008
    ''' <summary>Repoblación del grid con los resultados después de
    ''' imprimir.</summary>
    ''' <param name="sender">Formulario que origina el evento.</param>
    Private Sub frmResultados_AfterPrint(ByVal sender As Object)

#Region "Declaración de variables"

        Dim iOrderingColumn As Integer
        Dim iOrderingDirection As Integer
        Dim frmResult As FormResultado
        Dim dt As System.Data.DataTable
        Dim oFiltrosPredefinidosServidor As New FiltrosPredefinidosServidor
#End Region

        Try
            frmResult = CType(sender, FormResultado)
            iOrderingColumn = frmResult.oWinPaginationDataGrid.OrderingColumn
            iOrderingDirection = frmResult.oWinPaginationDataGrid.OrderingDirection

            ' Restores the page shown before printing. The page size comes from
            ' m_iNumeroResultadosPorPagina and the page number from the form's CurrentPage. For
            ' example, page 3 at 20 rows per page asks the server again for the third block of 20.
            dt = oFiltrosPredefinidosServidor.ObtenerResultadosPaginados _
                (frmResult.EntidadABuscar, _
                frmResult.Consulta, m_iNumeroResultadosPorPagina, frmResult.CurrentPage, ResourcesPool.ActualLanguage, iOrderingColumn, iOrderingDirection)

            frmResult.Bind(dt)

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Gestión del menú contextual"

    ''' <summary>
    ''' inicializamos el menú contextual
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub InicializaMenuContextual()

        Try
            ' A new picture box is created and added to panelMenuContextual on each call. It sits
            ' at the panel's top-left corner and is sized to match its bitmap.
            Me.m_frmMeMDI.imgNoMenuContextual = New WinPictureBox
            Me.m_frmMeMDI.imgNoMenuContextual.ResourceKeyForImage = KEY_IMG_NO_MENU_CTXT
            Me.m_frmMeMDI.imgNoMenuContextual.Image = ResourcesPool.GetBitmap(KEY_IMG_NO_MENU_CTXT)
            Me.m_frmMeMDI.imgNoMenuContextual.Height = Me.m_frmMeMDI.imgNoMenuContextual.Image.Height
            Me.m_frmMeMDI.imgNoMenuContextual.Width = Me.m_frmMeMDI.imgNoMenuContextual.Image.Width
            Me.m_frmMeMDI.imgNoMenuContextual.Top = 0
            Me.m_frmMeMDI.imgNoMenuContextual.Left = 0
            Me.m_frmMeMDI.panelMenuContextual.Controls.Add(Me.m_frmMeMDI.imgNoMenuContextual)

            ' The image is made visible first, and the colour check below then decides whether it
            ' stays visible.
            Me.m_frmMeMDI.imgNoMenuContextual.Visible = True
            Me.m_frmMeMDI.imgNoMenuContextual.Show()

            ' Both sides go through RGBToColorString, so the panel colour and the fixed colour are
            ' compared in the same string form. The image stays only when the panel has that exact
            ' colour.
            If RGBToColorString(Me.m_frmMeMDI.panelMenuContextual.BackColor) = _
                RGBToColorString(ColorStringToRGB("162,183, 201")) Then
                Me.m_frmMeMDI.imgNoMenuContextual.Visible = True
                Me.m_frmMeMDI.imgNoMenuContextual.Show()
            Else
                Me.m_frmMeMDI.imgNoMenuContextual.Visible = False
            End If
            ' The contextual menu group starts hidden until a form supplies menus for it.
            Me.m_frmMeMDI.GrupoMenusContextuales.Hide()

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Gestión de pestañas"

    ''' <summary>
    ''' Restaura el panel de inicio cuando se cierran todas las pestañas
    ''' </summary>
    Friend Sub tabCtlPestanias_ZeroTabsLeft()

        Try
            ' The wait cursor is reset in Finally, so it is cleared even when an error is
            ' rethrown.
            Me.m_frmMeMDI.Cursor = Cursors.WaitCursor
            ' Both line-hiding panels take the user's form colour, so they blend with the start
            ' panel that is about to show.
            Me.m_frmMeMDI.panelOcultarLineas1.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorForm)
            Me.m_frmMeMDI.panelOcultarLineas3.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorForm)
            ' The panels are moved 6 pixels left relative to where they are now, so each call
            ' moves them further.
            Me.m_frmMeMDI.panelOcultarLineas3.Left -= 6
            Me.m_frmMeMDI.panelOcultarLineas1.Left -= 6
            Me.m_frmMeMDI.panelSplitterIzq.Width = 0
            Me.m_frmMeMDI.panelLineaPestania.Visible = False
            ' The empty tab control and its splitter and line are hidden, and the start panel is
            ' shown in their place.
            Me.m_frmMeMDI.tabctlpestanias.Hide()
            m_pnlInicio.Visible = True
            HideContextMenu()

            ' While the MDI window is closing, its Tag is "Close". The context image and the
            ' close-all button are then left as they are.
            If Not Me.m_frmMeMDI.Tag = "Close" Then
                If RGBToColorString(Me.m_frmMeMDI.panelMenuContextual.BackColor) = _
                    RGBToColorString(ColorStringToRGB("162,183, 201")) Then
                    Me.m_frmMeMDI.imgNoMenuContextual.Visible = True
                Else
                    Me.m_frmMeMDI.imgNoMenuContextual.Visible = False
                End If
                Me.m_frmMeMDI.buttonCerrarTodo.Hide()
            End If

            ' Rebuilds the window menu so it no longer lists the closed tabs. The
            ' recent-expedientes list is also reloaded so the start panel shows current data.
            GenerarMenuVentana()
            m_pnlInicio.RecargarExpedientesRecientes()

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_frmMeMDI.Cursor = Cursors.Default
        End Try

    End Sub

#End Region

#Region "Apertura de formularios del Editor"

    ''' <summary>
    ''' Última modificación: 08/04/2014
    ''' Mostrar la ficha del encargante seleccionado en el asistente
    ''' </summary>
    ''' 
    ''' <remarks></remarks>
    Private Sub AbrirFichaEncargante(ByVal iIdEncargante As Integer, ByVal iIdTipoOrganismo As Integer)

        Try

            ' An organism type of -1 marks a private citizen, who gets a person card instead of an
            ' organism card.
            If iIdTipoOrganismo = -1 Then 'Se trata de un ciudadano particular
                Dim frmEncargante As New TorneRa.Entidades.FormFichaPersona(iIdEncargante)
                MostrarFormulario(frmEncargante, True)
            Else
                ' Each known organism type opens its own card form. All are shown with bTieneHijos
                ' set to True, so forms opened from a card are wired as well.
                Select Case iIdTipoOrganismo
                    Case TiposOrganismos.Colegio 'Se trata de un Colegio
                        Dim frmANEncargante As New FormFichaColegio(iIdEncargante)
                        MostrarFormulario(frmANEncargante, True)
                    Case TiposOrganismos.Delegacion 'Se trata de una Delegación
                        Dim frmANEncargante As New EvlaRex.Entidades.FormFichaDelegacion(iIdEncargante)
                        MostrarFormulario(frmANEncargante, True)

                    Case TiposOrganismos.Banco 'Se trata de un Banco
                        Dim frmANEncargante As New FormFichaBanco(iIdEncargante)
                        MostrarFormulario(frmANEncargante, True)

                    Case TiposOrganismos.Sucursal 'Se trata de una Oficina de Banco
                        Dim frmANEncargante As New EvlaRex.Entidades.FormFichaOficinaBanco(iIdEncargante)
                        MostrarFormulario(frmANEncargante, True)

                    ' Any type not listed above, including ones added later, falls back to the
                    ' generic organism card.
                    Case Else 'Se trata de otra Administración Pública
                        Dim frmANEncargante As New TorneRa.Entidades.FormFichaOrganismo(iIdEncargante)
                        MostrarFormulario(frmANEncargante, True)
                End Select
            End If
        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Panel de inicio"

    ''' <summary>
    ''' Última modificación: 23/05/2014
    ''' Inicialización del panel de inicio
    ''' </summary>
    ''' <param name="iDatosPropietarioIntroducido">Indica si el propietario ya ha introducido sus datos.</param>
    Private Sub InicializarPanelInicio(ByVal iDatosPropietarioIntroducido As Integer)

        Try
            'Creamos el panel de inicio que ocupa toda la aplicación
            m_pnlInicio = New PanelInicio
            ' Forms opened from the start panel come through MostrarFormulario and are wired like
            ' forms opened from the menus.
            AddHandler m_pnlInicio.FormShow, AddressOf MostrarFormulario
            Me.m_frmMeMDI.Controls.Add(m_pnlInicio)
            ' The panel lines up with panelOcultarLineas1, starting 2 pixels to its left. It fills
            ' the client area except the context-menu strip. For example, a client width of 1024
            ' with a 200-pixel strip gives a width of 824.
            m_pnlInicio.Top = Me.m_frmMeMDI.panelOcultarLineas1.Top
            m_pnlInicio.Left = Me.m_frmMeMDI.panelOcultarLineas1.Left - 2
            m_pnlInicio.Width = Me.m_frmMeMDI.ClientSize.Width - Me.m_frmMeMDI.panelMenuContextual.Width
            ' The height runs from the panel's top edge down to the bottom of the client area.
            m_pnlInicio.Height = Me.m_frmMeMDI.ClientSize.Height - m_pnlInicio.Top

            m_pnlInicio.labelTexto.Visible = False

            ' The value is stored as passed in, for the start panel to use when it decides what to
            ' offer.
            m_pnlInicio.bDatosPropietarioIntroducidos = iDatosPropietarioIntroducido
            m_pnlInicio.Visible = True

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Última modificación: 28/07/2014
    ''' Se le presenta al colegiado la ficha de presentación para introducir sus datos económicos.
    ''' </summary>
    Private Sub IntroducirDatosColegiadoPropietario()

        Dim dbCmd As IDbCommand
        Dim iNumColegiadosAutorizado As Integer
        ' The variable starts as Nothing, so the Finally block can tell whether the form was ever
        ' created before it disposes it.
        Dim frmArq As TorneRa.Arquitectos.FormFichaArquitecto = Nothing

        Try

            Me.m_frmMeMDI.Refresh()
            Me.m_frmMeMDI.Cursor = Cursors.WaitCursor

            ' The central database is asked for one scalar value, which decides whether the
            ' owner's data must be entered.
            dbCmd = Consultas.dbCmdSelectNumColArqAutorizado()
            iNumColegiadosAutorizado = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))
            ' The form is built before the check, so it exists and is disposed in Finally even
            ' when nothing is shown.
            frmArq = New TorneRa.Arquitectos.FormFichaArquitecto(iNumColegiadosAutorizado, True)

            ' The data-entry flow only runs for a count above zero. With zero or less, nothing is
            ' shown and the token check and sync prompt below are not started here.
            If iNumColegiadosAutorizado > 0 Then

                ' Menus and the toolbar are disabled while the user must complete the card, so no
                ' other form can be opened from them meanwhile.
                HabilitarMenusYBarra(False)
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNecesarioIntroducirDatos"))

                Me.m_frmMeMDI.Cursor = Cursors.WaitCursor
                Me.m_frmMeMDI.Refresh()
                frmArq.ChangeColor()
                frmArq.ChangeLanguage(ResourcesPool.Manager)
                frmArq.StartPosition = FormStartPosition.CenterParent
                ' With no control box the dialog cannot be closed from its title bar, so it has to
                ' be finished through its own buttons.
                frmArq.ControlBox = False
                ' ShowDialog blocks until the card is closed, so every step below runs only after
                ' the data-entry step is over.
                frmArq.ShowDialog()
                Me.m_frmMeMDI.Refresh()

                HabilitarMenusYBarra(True)
                Me.m_frmMeMDI.MenuArchivoSalir.Enabled = True
                ' Token checking and the sync question start only after the owner's data has been
                ' dealt with, so they never run behind the modal card.
                m_oControladorToken.IniciarComprobacion()
                PreguntarSiSincronizar()
                Me.m_frmMeMDI.BringToFront()
                Me.m_frmMeMDI.MenuArchivoSalir.Enabled = True
            End If

        Catch expLog As LogSavedException
            Throw expLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_frmMeMDI.Cursor = Cursors.Default
            If frmArq IsNot Nothing Then
                frmArq.Dispose()
            End If
            frmArq = Nothing
        End Try

    End Sub

#End Region

#End Region

End Class
