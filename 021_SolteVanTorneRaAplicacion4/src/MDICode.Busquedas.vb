' Handles screen changes and search results for the MDI window, acting on the shared m_frmMeMDI
' form. Before a tab's form becomes visible, a screenshot is laid over the window, and the form's
' language and colours are refreshed. A simple search reports its results through
' oBusquedaSencilla_ResultadosDisponibles. No rows gives a message, one row opens its record form
' at once, and several rows open a paged FormResultado tab whose selection comes back through
' DataSelected. The advanced-search manager is rebuilt on each request, and its selection also
' goes through DataSelected. Each method logs unexpected exceptions remotely and rethrows them as
' LogSavedException, so callers only show a default error.
Imports SolteVan.EvlaRex.Entidades.Utilidades
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Security
Imports Generic.Security.SessionSecurity
Imports SolteVan.TorneRa.Seguridad.Sesion
Imports SolteVan.ComponentesDeServidor.Seguridad.EnumsMensajesEvento

Imports Gui.Forms
Imports Gui.Forms.WinMsgForm
Imports Generic.UtilityForms.FormInput
Imports Generic.UtilityForms.FormResults
Imports Generic.UtilityForms.FormSearch
Imports Generic.Resources.ResourcesPool
Imports Generic.Log.Client.LogClient
Imports Generic.Log
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class MDICode

#Region "Constantes"
#End Region

    '-----------------------------------------------------------------
    'Descripcion: Captura la pantalla cuando alguien va a cambiar un formulario visible.
    '-----------------------------------------------------------------

    'Antes de hacer visible un formulario, capturamos
    'el estado de la pantalla, lo ponemos bajo el formulario que
    'va a ser visible, y cuando sea visible, eliminamos la captura.
    'Hacemos esto para que no se vea que los formularios se van
    'moviendo de un tab al contenedor de Tabs entre el panel principal.
    Friend Sub tabCtlPestanias_BeforeVisibleFormChanged(ByVal visibleForm As Gui.Forms.WinForm)
        ' A LogSavedException here means the error was already logged, so it is only shown to the
        ' user. Any other exception is logged remotely and turned into LogSavedException, so outer
        ' handlers do not log it a second time.
        Try

            ' A null form skips everything, including the language and colour refresh below.
            If visibleForm IsNot Nothing Then
                'Si se ha pedido capturar (lo cual se usa para el cambio
                'de tabs; los acoplados no se capturan ya que la captura se
                'hace cuando se desacoplan.
                If (m_bCapturaPantalla) Then
                    ' The capture covers the client area minus the explorer panel and 2 more
                    ' pixels, at full height. For example, a client width of 1024 with a 200-pixel
                    ' explorer gives a capture 822 pixels wide.
                    Dim imgCapture As Image = Generic.ServiceComponents.Utilities.FormCapture(m_frmMeMDI.Handle, m_frmMeMDI.ClientRectangle.Width - m_frmMeMDI.WinPanelExplorador.Width - 2, m_frmMeMDI.ClientRectangle.Height)
                    'Si ha habido imagen que guardar...
                    If (imgCapture IsNot Nothing) Then
                        ' A new picture box is created on every capture and stored in the
                        ' imgCaptura field, replacing whatever that field held before.
                        m_frmMeMDI.imgCaptura = New Gui.Forms.WinPictureBox
                        m_frmMeMDI.imgCaptura.Image = imgCapture
                        m_frmMeMDI.imgCaptura.Top = 0
                        m_frmMeMDI.imgCaptura.Left = 0
                        'Hacemos la captura visible
                        m_frmMeMDI.imgCaptura.Visible = True
                        'Hacemos que tenga el tamaño máximo posible
                        m_frmMeMDI.imgCaptura.Size = imgCapture.Size
                        ' The capture is added to the MDI's own controls and brought to the front,
                        ' so it covers the area where the form is being moved between containers.
                        m_frmMeMDI.Controls.Add(m_frmMeMDI.imgCaptura)
                        m_frmMeMDI.imgCaptura.BringToFront()
                    End If
                End If
                ' Language and colour are applied on every visible-form change, even when no
                ' capture was taken. The context menu group is repainted with the same colours.
                visibleForm.ChangeLanguage(ResourcesPool.Manager)
                visibleForm.ChangeColor()
                m_frmMeMDI.GrupoMenusContextuales.ChangeColor()
            End If

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Slides the context menu group off to the left as a simple animation, then hides it. Each
    ''' step moves Left by the configured pixel amount and forces a repaint. Left is reset to 0
    ''' after hiding, so the next time the group is shown it appears in its normal place.
    ''' </summary>
    Friend Sub HideContextMenu()
        Try
            Dim iWidth As Integer
            Dim iLeftPosition As Integer
            Dim iVel As Integer
            iWidth = m_frmMeMDI.GrupoMenusContextuales.Width
            ' The step size comes from the application settings. A value that cannot be converted
            ' to Integer raises an exception, which the Catch below logs and converts.
            iVel = CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_DESPLAZAMIENTO_MENU_CONTEXTUAL))
            ' The negative Step makes the loop count down. With a width of 200 and a step of 50,
            ' Left goes 0, -50, -100, -150, -200. With a width of 210, the last position is still
            ' -200, because the loop stops before passing -210.
            For iLeftPosition = 0 To -iWidth Step -iVel
                m_frmMeMDI.GrupoMenusContextuales.Left = iLeftPosition
                m_frmMeMDI.GrupoMenusContextuales.Refresh()
            Next
            m_frmMeMDI.GrupoMenusContextuales.Hide()
            m_frmMeMDI.GrupoMenusContextuales.Left = 0
        Catch exLog As LogSavedException
            ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Receives the simple search's results and picks one of three outcomes from iCuentaResultados,
    ''' not from the number of rows in the table. The ordering column, direction and filter text are
    ''' passed through only to the multi-result form.
    ''' </summary>
    Friend Sub oBusquedaSencilla_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, _
                                   ByVal iCuentaResultados As Integer, _
                                   ByVal dColumnasBasicas As System.Collections.ArrayList, _
                                   ByVal sFiltro As String, _
                                   ByVal OrderingColumn As Integer, _
                                   ByVal OrderingDirection As Utilities.DataOrdering)
        Try
            ' With zero results, only a localized message is shown; no form opens and the search
            ' panel stays as it was.
            If iCuentaResultados = 0 Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXT_BUSQUEDA_SIN_RESULTADOS))
            ElseIf iCuentaResultados = 1 Then
                ' A single row is wrapped in a one-item list. This lets it go through the same
                ' selection path as the advanced search and the results form.
                Dim listaResultados As New ArrayList(1)
                listaResultados.Add(dTablaResultados.Rows(0))
                Stopwatch.StopGlobal("FIN DE la busqueda. 1 Resultado.")
                ' The record form opens directly, for the entity type the simple search was set
                ' to.
                oGestorBusquedaAvanzada_DataSelected(m_frmMeMDI.oBusquedaSencilla.EntidadABuscar, listaResultados)
                ' After a direct open, the search panel is hidden and every pushed toggle button
                ' is released. Other button styles are left untouched, so the toolbar no longer
                ' shows a search as active.
                PanelBusquedaVisible = False
                For i = 0 To m_frmMeMDI.toolBarMenu.ToolbarButtons.Count - 1
                    If m_frmMeMDI.toolBarMenu.ToolbarButtons(i).ButtonStyle = Gui.Forms.WinToolbarButton.WinToolBarButtonStyle.ToggleButton AndAlso m_frmMeMDI.toolBarMenu.ToolbarButtons(i).ButtonPushed = True Then
                        m_frmMeMDI.toolBarMenu.ToolbarButtons(i).ButtonPushed = False
                    End If
                Next
                Exit Sub
            Else
                ' With more than one result, a tabbed results form is built. It is configured
                ' before Bind and shown before its filter label and page size are set.
                Dim frmResultados As New FormResultado
                ' The ordering is set before Bind, so the grid starts in the same order the search
                ' used.
                frmResultados.oWinPaginationDataGrid.OrderingColumn = OrderingColumn
                frmResultados.oWinPaginationDataGrid.OrderingDirection = OrderingDirection
                frmResultados.EntidadABuscar = m_frmMeMDI.oBusquedaSencilla.EntidadABuscar 'sin este valor no deja hacer ficha
                frmResultados.ActualizarMenuContextualParaEntidad(m_frmMeMDI.oBusquedaSencilla.EntidadABuscar)
                frmResultados.Consulta = m_frmMeMDI.oBusquedaSencilla.Consulta
                ' The Select and Search buttons are hidden and multiple selection is off. Each
                ' pick therefore raises DataSelected for a single row.
                frmResultados.buttonSelect.Visible = False
                frmResultados.buttonSearch.Visible = False
                frmResultados.TabbedForm = True
                frmResultados.MultipleSelection = False
                ' The pagination grid is given the total count reported by the search, rather than
                ' the row count of the bound table.
                frmResultados.oWinPaginationDataGrid.RegisterCount = iCuentaResultados
                frmResultados.BasicColumns = dColumnasBasicas
                ' Previous and next page share one handler, as do print and print preview.
                ' Selection is routed to DataSelected, which opens the record form.
                AddHandler frmResultados.DataSelected, AddressOf DataSelected
                AddHandler frmResultados.PreviousPage, AddressOf frmResultados_PaginarResultados
                AddHandler frmResultados.NextPage, AddressOf frmResultados_PaginarResultados
                AddHandler frmResultados.BeforePrintPreview, AddressOf frmResultados_BeforePrint
                AddHandler frmResultados.BeforePrint, AddressOf frmResultados_BeforePrint
                AddHandler frmResultados.OrderByColumn, AddressOf frmResultados_OrderByColumn
                frmResultados.Bind(dTablaResultados)
                ' Column visibility depends on the entity type. Most record types call
                ' SetColHidden(1, 1, True), Documentos uses (1, 2, True), and Arquitectos first
                ' unhides with (1, 1, False) and then hides (2, 2). Every other type unhides (1,
                ' 2).
                If m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Bancos _
                    OrElse m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Oficinas _
                    OrElse m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Organismos _
                    OrElse m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Personas _
                    OrElse m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Colegios _
                    OrElse m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Encargantes _
                    OrElse m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Registros _
                    OrElse m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Expedientes Then
                    frmResultados.oWinPaginationDataGrid.Grid.SetColHidden(1, 1, True)
                ElseIf m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Documentos Then
                    frmResultados.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, True)
                Else
                    If m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Arquitectos Then
                        frmResultados.oWinPaginationDataGrid.Grid.SetColHidden(1, 1, False)
                        frmResultados.oWinPaginationDataGrid.Grid.SetColHidden(2, 2, True)
                    Else
                        frmResultados.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, False)
                    End If
                End If
                ' Picks the resource key for the form's text, which is also used in the timing
                ' message below. ArquitectosEnConflicto uses the same key as Encargantes. A type
                ' not listed keeps whatever key the form already had.
                Select Case frmResultados.EntidadABuscar
                    Case TiposEntidadesBuscables.Arquitectos
                        frmResultados.ResourceKeyForText = "TextBusquedaArq"
                    Case TiposEntidadesBuscables.Expedientes
                        frmResultados.ResourceKeyForText = "TextBusquedaExp"
                    Case TiposEntidadesBuscables.Documentos
                        frmResultados.ResourceKeyForText = "TextBusquedaDoc"
                    Case TiposEntidadesBuscables.Personas
                        frmResultados.ResourceKeyForText = "TextBusquedaPersonas"
                    Case TiposEntidadesBuscables.Organismos
                        frmResultados.ResourceKeyForText = "TextBusquedaOrgs"
                    Case TiposEntidadesBuscables.Colegios
                        frmResultados.ResourceKeyForText = "TextBusquedaColegios"
                    Case TiposEntidadesBuscables.Encargantes
                        frmResultados.ResourceKeyForText = "TextBusquedaEncargantes"
                    Case TiposEntidadesBuscables.Bancos
                        frmResultados.ResourceKeyForText = "TextBusquedaBancos"
                    Case TiposEntidadesBuscables.Oficinas
                        frmResultados.ResourceKeyForText = "TextBusquedaOficinas"
                    Case TiposEntidadesBuscables.Registros
                        frmResultados.ResourceKeyForText = "TextBusquedaRegistros"
                    Case TiposEntidadesBuscables.ArquitectosEnConflicto
                        frmResultados.ResourceKeyForText = "TextBusquedaEncargantes"
                    Case TiposEntidadesBuscables.OtrosTecnicos
                        frmResultados.ResourceKeyForText = "TextBusquedaOtrosTecnicos"

                End Select
                ' Called after BasicColumns has been assigned, because it limits the grid to those
                ' columns.
                frmResultados.ShowBasicColumnsOnly()
                MostrarFormulario(frmResultados, True)
                'El orden está cuando se hace el bind, que es a nivel de formulario...
                'por eso hay que ponelro después de actualizar el formulario
                frmResultados.labelFilter.Text = sFiltro
                ' The page size comes from m_iNumeroResultadosPorPagina and is applied after the
                ' form is already displayed.
                frmResultados.RowsPerPage = m_iNumeroResultadosPorPagina
                Stopwatch.StopGlobal("FIN DE la busqueda. " & ResourcesPool.GetString(frmResultados.ResourceKeyForText))
            End If

        Catch exLog As LogSavedException
            ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuWizardEncargante()
        Try

        Catch exLog As LogSavedException
            ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Opens one record form per selected row, choosing the form and the ID columns by entity type.
    ''' Selecting three rows opens three tabs. Each branch reads its own column names, so a row
    ''' missing the expected column, or holding DBNull, raises an exception that the Catch logs.
    ''' </summary>
    Private Sub DataSelected(ByVal iEntidadBuscada As TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList)
        Try
            Select Case iEntidadBuscada
                Case TiposEntidadesBuscables.Arquitectos
                    For i = 0 To DataRowsCollection.Count - 1
                        Dim drocurArq As System.Data.DataRow
                        drocurArq = DataRowsCollection(i)
                        Dim iIdArq As Integer
                        ' Architects are opened by the current membership ID stored in the row,
                        ' converted implicitly to Integer.
                        iIdArq = (drocurArq.Item("Id_Colegiado_Actual"))
                        Dim frmFicha As New SolteVan.TorneRa.Arquitectos.FormFichaArquitecto(iIdArq)

                        MostrarFormulario(frmFicha, True)
                    Next

                Case TiposEntidadesBuscables.Encargantes
                    Dim iIdEncargante As Integer
                    Dim iTipoOrganismo As Integer
                    For i = 0 To DataRowsCollection.Count - 1
                        Dim drocurEncargante As System.Data.DataRow
                        drocurEncargante = DataRowsCollection(i)
                        ' Encargantes are not opened with a form constructor here.
                        ' AbrirFichaEncargante receives the ID together with the row's
                        ' TipoOrganismo.
                        iIdEncargante = (drocurEncargante.Item("id_Encargante"))
                        iTipoOrganismo = (drocurEncargante.Item("TipoOrganismo"))
                        AbrirFichaEncargante(iIdEncargante, iTipoOrganismo)
                    Next
                Case TiposEntidadesBuscables.OtrosTecnicos
                    Dim iIdEncargante As Integer

                    For i = 0 To DataRowsCollection.Count - 1
                        Dim drocurEncargante As System.Data.DataRow

                        drocurEncargante = DataRowsCollection(i)
                        ' Other technicians take their ID from id_entidad and derive the type from
                        ' the tipo column. The comparison is case-insensitive, so "Persona" gives
                        ' -1 and any other value gives 0.
                        iIdEncargante = (drocurEncargante.Item("id_entidad"))
                        Dim iTipoOrganismo As Integer = 0
                        If ((drocurEncargante.Item("tipo")).tolower = "persona") Then iTipoOrganismo = "-1"
                        AbrirFichaEncargante(iIdEncargante, iTipoOrganismo)
                    Next

                Case TiposEntidadesBuscables.ArquitectosEnConflicto
                    Dim iIdEncargante As Integer
                    Dim iTipoOrganismo As Integer
                    For i = 0 To DataRowsCollection.Count - 1
                        Dim drocurEncargante As System.Data.DataRow
                        drocurEncargante = DataRowsCollection(i)
                        ' Architects in conflict reuse the encargante form, with the ID from
                        ' id_Entidad and the row's own TipoOrganismo.
                        iIdEncargante = (drocurEncargante.Item("id_Entidad"))
                        iTipoOrganismo = (drocurEncargante.Item("TipoOrganismo"))
                        AbrirFichaEncargante(iIdEncargante, iTipoOrganismo)
                    Next

                Case TiposEntidadesBuscables.Organismos
                    Dim iIdEntidad As Integer
                    For i = 0 To DataRowsCollection.Count - 1
                        Dim drocurEntidad As System.Data.DataRow
                        drocurEntidad = DataRowsCollection(i)
                        iIdEntidad = (drocurEntidad.Item("Id_Entidad"))
                        Dim frmFicha As New SolteVan.TorneRa.Entidades.FormFichaOrganismo(iIdEntidad)

                        MostrarFormulario(frmFicha, True)
                    Next
                Case TiposEntidadesBuscables.Personas
                    Dim iIdEntidad As Integer
                    For i = 0 To DataRowsCollection.Count - 1
                        Dim drocurEntidad As System.Data.DataRow
                        drocurEntidad = DataRowsCollection(i)
                        iIdEntidad = (drocurEntidad.Item("Id_Entidad"))
                        Dim frmFicha As New SolteVan.TorneRa.Entidades.FormFichaPersona(iIdEntidad)

                        MostrarFormulario(frmFicha, True)
                    Next
                Case TiposEntidadesBuscables.Bancos
                    Dim iIdEntidad As Integer
                    For i = 0 To DataRowsCollection.Count - 1
                        Dim drocurEntidad As System.Data.DataRow
                        drocurEntidad = DataRowsCollection(i)
                        iIdEntidad = drocurEntidad.Item("Id_Entidad")
                        Dim frmFicha As New SolteVan.TorneRa.Entidades.FormFichaBancos(iIdEntidad)

                        MostrarFormulario(frmFicha, True)
                    Next
                Case TiposEntidadesBuscables.Oficinas
                    Dim iIdEntidad As Integer
                    For i = 0 To DataRowsCollection.Count - 1
                        Dim drocurEntidad As System.Data.DataRow
                        drocurEntidad = DataRowsCollection(i)
                        ' Bank offices use Id_Entidad_Oficina, not the Id_Entidad column that the
                        ' other entity forms read.
                        iIdEntidad = drocurEntidad.Item("Id_Entidad_Oficina")
                        Dim frmFicha As New SolteVan.TorneRa.Entidades.FormFichaOficinasBancos(iIdEntidad)

                        MostrarFormulario(frmFicha, True)
                    Next
                Case TiposEntidadesBuscables.Colegios
                    Dim iIdEntidad As Integer
                    For i = 0 To DataRowsCollection.Count - 1
                        Dim drocurEntidad As System.Data.DataRow
                        drocurEntidad = DataRowsCollection(i)
                        iIdEntidad = drocurEntidad.Item("Id_Entidad")
                        Dim frmFicha As New SolteVan.TorneRa.Entidades.FormFichaColegios(iIdEntidad)

                        MostrarFormulario(frmFicha, True)
                    Next
                Case TiposEntidadesBuscables.Expedientes

                    Dim iIdExpediente As Integer
                    For i = 0 To DataRowsCollection.Count - 1
                        Dim drocurExp As System.Data.DataRow
                        drocurExp = DataRowsCollection(i)
                        iIdExpediente = (drocurExp.Item("Id_Expediente"))
                        Dim frmFicha As New SolteVan.TorneRa.RegistroDocumental.FormExpediente(iIdExpediente)
                        MostrarFormulario(frmFicha, True)
                    Next
                Case TiposEntidadesBuscables.Documentos

                    Dim iIdDocumento As Integer
                    Dim iIdExpediente As Integer
                    For i = 0 To DataRowsCollection.Count - 1
                        Dim drocurDoc As System.Data.DataRow
                        drocurDoc = DataRowsCollection(i)
                        ' A document form needs both the expediente ID and the document ID from
                        ' the same row.
                        iIdExpediente = (drocurDoc.Item("Id_Expediente"))
                        iIdDocumento = (drocurDoc.Item("Id_Documento"))
                        Dim frmFicha As New SolteVan.TorneRa.RegistroDocumental.FormDocumento(iIdExpediente, iIdDocumento)

                        MostrarFormulario(frmFicha, True)
                    Next
                Case TiposEntidadesBuscables.Registros

            End Select

        Catch exLog As LogSavedException
            ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Disposes any existing advanced-search manager before creating a new one, so only one manager
    ''' is alive at a time. The new manager gets the MDI form, the entity type and the
    ''' connected-user state. Its filters are then shown at once.
    ''' </summary>
    Friend Sub oBusquedaSencilla_MostrarBusquedaAvanzada(ByVal iEntidad As TiposEntidadesBuscables)
        Try
            If Not m_frmMeMDI.oGestorBusquedaAvanzada Is Nothing Then
                m_frmMeMDI.oGestorBusquedaAvanzada.Dispose()
                m_frmMeMDI.oGestorBusquedaAvanzada = Nothing
            End If
            m_frmMeMDI.oGestorBusquedaAvanzada = New SolteVan.EvlaRex.GestorBusquedaAvanzada(m_frmMeMDI, iEntidad, EstadoDeUsuario.UsuarioConectado)
            m_frmMeMDI.oGestorBusquedaAvanzada.MostrarFiltros()
        Catch exLog As LogSavedException
            ' An already-logged exception is rethrown rather than shown, leaving the display to
            ' the caller.
            Throw exLog
        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Serves both the advanced-search manager and the single-result branch above, forwarding to
    ''' DataSelected. DataSelected shows already-logged errors itself, so only the LogSavedException
    ''' it throws after logging a new error reaches this Catch and is passed on.
    ''' </summary>
    Friend Sub oGestorBusquedaAvanzada_DataSelected(ByVal iEntidad As TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList)
        Try
            DataSelected(iEntidad, DataRowsCollection)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
End Class
