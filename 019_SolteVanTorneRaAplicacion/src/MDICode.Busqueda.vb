' Takes the results of a simple search in the MDI shell and opens detail forms for the entities
' the user picks. No hits shows a message. Exactly one hit skips the results list: it goes to the
' detail form through the same selection path the advanced search manager uses, then hides the
' search panel and releases toggled toolbar buttons. More hits open a tabbed, paginated results
' form whose selection event comes back to DataSelected, which maps each searchable entity type to
' its id column and detail form. Exceptions not yet logged are sent to the remote log and rethrown
' as LogSavedException, and a caught LogSavedException is shown as the default error.
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.ServiceComponents
Imports Generic.Security
Imports Generic.Resources
Imports Generic.Log
Imports SolteVan.Recursos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServicio
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.TorneRa.Avisos
Imports SolteVan.TorneRa.Entidades


Partial Public Class MDICode

#Region "Constants"

#End Region

#Region "Member Variables"

#End Region

#Region "Procedimientos privados o utilidades"

    ''' <summary>
    ''' Picks one of three outcomes from iCuentaResultados, the total hit count, not from the number
    ''' of rows in dTablaResultados. The table and count become the results form's data and
    ''' RegisterCount. The ordering column and direction are handed to the grid so the results form
    ''' starts with the order the search used.
    ''' </summary>
    Friend Sub oBusquedaSencilla_ResultadosDisponibles(ByVal dTablaResultados As DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As ArrayList, ByVal sFiltro As String, ByVal OrderingColumn As Integer, ByVal OrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering)
        Try

            ' Zero hits only shows a message; no form is opened and the search panel stays as it
            ' is.
            If iCuentaResultados = 0 Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXT_BUSQUEDA_SIN_RESULTADOS))

            ElseIf iCuentaResultados = 1 Then

                ' The single row is wrapped in an ArrayList because the selection path takes a
                ' collection of rows. Rows(0) relies on the table holding that one row whenever
                ' the count is 1.
                Dim DataRowsCollection As New ArrayList(1)
                DataRowsCollection.Add(dTablaResultados.Rows(0))
                ' Timing is closed here before the detail form opens, while the multi-result
                ' branch closes it only after the results form is shown.
                Stopwatch.StopGlobal("FIN DE la busqueda. 1 Resultado.")
                ' Goes through the advanced-search selection handler, which only forwards to
                ' DataSelected, so one hit opens exactly the form a user selection would.
                oGestorBusquedaAvanzada_DataSelected(Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar, DataRowsCollection)
                Me.PanelBusquedaVisible = False

                ' Only toolbar buttons with Toggle style that are currently pushed are set to not
                ' pushed, so no toggle button stays down once the search panel is hidden; other
                ' buttons are left alone.
                For iIndex As Integer = 0 To Me.m_frmMeMDI.toolBarMenu.ToolbarButtons.Count - 1
                    If Me.m_frmMeMDI.toolBarMenu.ToolbarButtons(iIndex).ButtonStyle = Gui.Forms.WinToolbarButton.WinToolBarButtonStyle.Toggle Then
                        If Me.m_frmMeMDI.toolBarMenu.ToolbarButtons(iIndex).ButtonPushed Then
                            Me.m_frmMeMDI.toolBarMenu.ToolbarButtons(iIndex).ButtonPushed = False
                        End If
                    End If
                Next iIndex

            Else
                ' A new results form is built for every multi-hit search and configured fully
                ' before Bind and before it is shown.
                Dim ofrmResultados As New FormResultado
                ofrmResultados.oWinPaginationDataGrid.OrderingColumn = OrderingColumn
                ofrmResultados.oWinPaginationDataGrid.OrderingDirection = OrderingDirection
                ' The entity type also drives the context menu, the column visibility and the
                ' title key chosen below, and the query is kept on the form with it.
                ofrmResultados.EntidadABuscar = Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar
                ofrmResultados.ActualizarMenuContextualParaEntidad(Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar)
                ofrmResultados.Consulta = Me.m_frmMeMDI.oBusquedaSencilla.Consulta
                ' Select and search buttons are hidden and selection is single, so DataSelected
                ' receives one row from this form.
                ofrmResultados.buttonSelect.Visible = False
                ofrmResultados.buttonSearch.Visible = False
                ofrmResultados.TabbedForm = True
                ofrmResultados.MultipleSelection = False
                ' RegisterCount takes the total hit count, which can exceed the rows of the
                ' current page in dTablaResultados.
                ofrmResultados.oWinPaginationDataGrid.RegisterCount = iCuentaResultados
                ofrmResultados.BasicColumns = dColumnasBasicas
                ' Selection comes back to this class's DataSelected. Previous and next page share
                ' one paging handler, and print and print preview share frmResultados_BeforePrint.
                AddHandler ofrmResultados.DataSelected, AddressOf DataSelected
                AddHandler ofrmResultados.PreviousPage, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_PaginarResultados
                AddHandler ofrmResultados.NextPage, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_PaginarResultados
                AddHandler ofrmResultados.BeforePrintPreview, AddressOf frmResultados_BeforePrint
                AddHandler ofrmResultados.BeforePrint, AddressOf frmResultados_BeforePrint
                AddHandler ofrmResultados.OrderByColumn, AddressOf SolteVan.EvlaRex.Entidades.Utilidades.frmResultados_OrderByColumn

                ' The column-visibility calls that follow run only after the table has been bound
                ' to the grid.
                ofrmResultados.Bind(dTablaResultados)

                ' Grid columns are set with SetColHidden and the index arguments (1,1), (1,2) or
                ' (2,2). For the entities listed here (1,1) is hidden; for Documento (1,2) is
                ' hidden; for Arquitecto (1,1) is shown and (2,2) hidden; any other entity, such
                ' as JuntaPericiales, shows (1,2).
                If Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Banco OrElse _
                   Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Oficina OrElse _
                   Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.SNCOPI OrElse _
                   Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Personal OrElse _
                   Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Colegio OrElse _
                   Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Encargante OrElse _
                   Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Registro OrElse _
                   Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Expediente Then
                    ofrmResultados.oWinPaginationDataGrid.Grid.SetColHidden(1, 1, True)

                Else
                    If Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Documento Then
                        ofrmResultados.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, True)

                    ElseIf Me.m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Arquitecto Then
                        ofrmResultados.oWinPaginationDataGrid.Grid.SetColHidden(1, 1, False)
                        ofrmResultados.oWinPaginationDataGrid.Grid.SetColHidden(2, 2, True)
                    Else

                        ofrmResultados.oWinPaginationDataGrid.Grid.SetColHidden(1, 2, False)
                    End If
                End If

                ' Sets the resource key for the form's text. JuntaPericiales reuses the Encargante
                ' key. An entity without a Case keeps whatever key the form already had, and that
                ' key is also used in the timing message below.
                Select Case ofrmResultados.EntidadABuscar
                    Case TiposEntidadesBuscables.Arquitecto
                        ofrmResultados.ResourceKeyForText = "TextBusquedaArq"
                    Case TiposEntidadesBuscables.Expediente
                        ofrmResultados.ResourceKeyForText = "TextBusquedaExp"
                    Case TiposEntidadesBuscables.Documento
                        ofrmResultados.ResourceKeyForText = "TextBusquedaDoc"
                    Case TiposEntidadesBuscables.Personal
                        ofrmResultados.ResourceKeyForText = "TextBusquedaPersonas"
                    Case TiposEntidadesBuscables.SNCOPI
                        ofrmResultados.ResourceKeyForText = "TextBusquedaOrgs"
                    Case TiposEntidadesBuscables.Colegio
                        ofrmResultados.ResourceKeyForText = "TextBusquedaColegios"
                    Case TiposEntidadesBuscables.Encargante
                        ofrmResultados.ResourceKeyForText = "TextBusquedaEncargantes"
                    Case TiposEntidadesBuscables.Banco
                        ofrmResultados.ResourceKeyForText = "TextBusquedaBancos"
                    Case TiposEntidadesBuscables.Oficina
                        ofrmResultados.ResourceKeyForText = "TextBusquedaOficinas"
                    Case TiposEntidadesBuscables.Registro
                        ofrmResultados.ResourceKeyForText = "TextBusquedaRegistros"
                    Case TiposEntidadesBuscables.JuntaPericiales
                        ofrmResultados.ResourceKeyForText = "TextBusquedaEncargantes"
                End Select
                ' Runs after BasicColumns was assigned, so the form knows which columns count as
                ' basic.
                ofrmResultados.ShowBasicColumnsOnly()
                ' The filter label and page size are set after the form is shown; the page size
                ' comes from the field m_iNumeroResultadosPorPagina.
                MostrarFormulario(ofrmResultados, True)
                ofrmResultados.labelFilter.Text = sFiltro
                ofrmResultados.RowsPerPage = m_iNumeroResultadosPorPagina
                Stopwatch.StopGlobal("FIN DE la busqueda. " & ResourcesPool.GetString(ofrmResultados.ResourceKeyForText))
            End If
        Catch ex As LogSavedException
            ' A LogSavedException means the error was already logged further down, so it is only
            ' shown to the user here.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            ' Any other exception is logged remotely once and turned into LogSavedException, so
            ' callers show it without logging it again.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuWizardEncargante()
        Try

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens one detail form per row in DataRowsCollection. It reads the id column that belongs to
    ''' the entity type: Id_Colegiado_Actual for Arquitecto, Id_Entidad_Oficina for Oficina, both
    ''' Id_Expediente and Id_Documento for Documento. A missing column or a DBNull value fails the
    ''' Integer conversion and ends in the catch blocks below. Registro has no Case here, so a
    ''' Registro row opens nothing.
    ''' </summary>
    Private Sub DataSelected(ByVal iEntidadBuscada As TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList)
        Dim DataRowActual As DataRow
        Dim i As Integer
        Dim iIdArquitecto As Integer
        Dim iIdEncargante As Integer
        Dim iIdTramitador As Integer
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim Tipo As Integer

        Try

            Select Case iEntidadBuscada
                Case TiposEntidadesBuscables.Arquitecto
                    For i = 0 To DataRowsCollection.Count - 1
                        DataRowActual = CType(DataRowsCollection(i), DataRow)
                        iIdArquitecto = CType(DataRowActual("Id_Colegiado_Actual"), Integer)

                        ' The name is bracketed because Of is a Visual Basic keyword; the same
                        ' applies to the other [of] variables below.
                        Dim [of] As New FormFichaArquitecto(iIdArquitecto)
                        MostrarFormulario([of], True)
                    Next

                ' Encargante and JuntaPericiales both open through AbrirFichaEncargante with the
                ' row's TipoOrganismo. They differ only in the id column: id_Encargante versus
                ' id_Entidad.
                Case TiposEntidadesBuscables.Encargante
                    For i = 0 To DataRowsCollection.Count - 1
                        DataRowActual = CType(DataRowsCollection(i), DataRow)
                        iIdEncargante = CType(DataRowActual("id_Encargante"), Integer)
                        Tipo = CType(DataRowActual("TipoOrganismo"), Integer)
                        AbrirFichaEncargante(iIdEncargante, Tipo)
                    Next

                Case TiposEntidadesBuscables.JuntaPericiales
                    For i = 0 To DataRowsCollection.Count - 1
                        DataRowActual = CType(DataRowsCollection(i), DataRow)
                        iIdTramitador = CType(DataRowActual("id_Entidad"), Integer)
                        Tipo = CType(DataRowActual("TipoOrganismo"), Integer)
                        AbrirFichaEncargante(iIdTramitador, Tipo)
                    Next

                Case TiposEntidadesBuscables.SNCOPI
                    For i = 0 To DataRowsCollection.Count - 1
                        DataRowActual = CType(DataRowsCollection(i), DataRow)
                        iIdTramitador = CType(DataRowActual("Id_Entidad"), Integer)
                        Dim ofrmOrg As New FormFichaOrganismo(iIdTramitador)
                        MostrarFormulario(ofrmOrg, True)
                    Next

                Case TiposEntidadesBuscables.Personal
                    For i = 0 To DataRowsCollection.Count - 1
                        DataRowActual = CType(DataRowsCollection(i), DataRow)
                        iIdTramitador = CType(DataRowActual("Id_Entidad"), Integer)
                        Dim ofrmOrg As New FormFichaPersona(iIdTramitador)
                        MostrarFormulario(ofrmOrg, True)
                    Next
                Case TiposEntidadesBuscables.Banco
                    For i = 0 To DataRowsCollection.Count - 1
                        DataRowActual = CType(DataRowsCollection(i), DataRow)
                        iIdTramitador = CType(DataRowActual("Id_Entidad"), Integer)
                        Dim ofrmBco As New FormFichaBancos(iIdTramitador)
                        MostrarFormulario(ofrmBco, True)
                    Next

                Case TiposEntidadesBuscables.Oficina
                    For i = 0 To DataRowsCollection.Count - 1
                        DataRowActual = CType(DataRowsCollection(i), DataRow)
                        iIdTramitador = CType(DataRowActual("Id_Entidad_Oficina"), Integer)
                        Dim ofrmBanco As New FormFichaOficinasBancos(iIdTramitador)
                        MostrarFormulario(ofrmBanco, True)
                    Next

                Case TiposEntidadesBuscables.Colegio
                    For i = 0 To DataRowsCollection.Count - 1
                        DataRowActual = CType(DataRowsCollection(i), DataRow)
                        iIdTramitador = CType(DataRowActual("Id_Entidad"), Integer)
                        Dim ofrmBco As New FormFichaColegios(iIdTramitador)
                        MostrarFormulario(ofrmBco, True)
                    Next

                Case TiposEntidadesBuscables.Expediente
                    For i = 0 To DataRowsCollection.Count - 1
                        DataRowActual = CType(DataRowsCollection(i), DataRow)
                        iIdExpediente = CType(DataRowActual("Id_Expediente"), Integer)

                        Dim [of] As New FormExpediente(iIdExpediente)
                        MostrarFormulario([of], True)
                    Next

                Case TiposEntidadesBuscables.Documento
                    For i = 0 To DataRowsCollection.Count - 1
                        DataRowActual = CType(DataRowsCollection(i), DataRow)
                        iIdExpediente = CType(DataRowActual("Id_Expediente"), Integer)
                        iIdDocumento = CType(DataRowActual("Id_Documento"), Integer)
                        Dim [of] As New FormDocumento(iIdExpediente, iIdDocumento)
                        MostrarFormulario([of], True)
                    Next
            End Select
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            ' Other exceptions are logged and rethrown as LogSavedException. In the single-hit
            ' path the results handler's catch then shows the default error.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the advanced search manager for the requested entity. Any existing manager is
    ''' disposed and cleared first, so only one is held by the MDI form. The new one is created for
    ''' a connected user and its filters are shown at once.
    ''' </summary>
    Friend Sub oBusquedaSencilla_MostrarBusquedaAvanzada(ByVal iEntidad As TiposEntidadesBuscables)
        Try
            If Me.m_frmMeMDI.oGestorBusquedaAvanzada IsNot Nothing Then
                Me.m_frmMeMDI.oGestorBusquedaAvanzada.Dispose()
                Me.m_frmMeMDI.oGestorBusquedaAvanzada = Nothing
            End If
            Me.m_frmMeMDI.oGestorBusquedaAvanzada = New GestorBusquedaAvanzada(Me.m_frmMeMDI, iEntidad, EstadoDeUsuario.UsuarioConectado)
            Me.m_frmMeMDI.oGestorBusquedaAvanzada.MostrarFiltros()
        Catch ex As LogSavedException
            ' A LogSavedException is passed up unchanged, so it is not logged a second time.
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shared entry point for the advanced search manager's selection and the single-hit path of
    ''' the simple search; it adds nothing beyond DataSelected except converting unlogged
    ''' exceptions.
    ''' </summary>
    Friend Sub oGestorBusquedaAvanzada_DataSelected(ByVal iEntidad As TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList)
        Try
            DataSelected(iEntidad, DataRowsCollection)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
