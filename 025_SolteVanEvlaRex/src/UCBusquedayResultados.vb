' Hosts a search panel and a paginated results grid, and shows in the grid whatever the panel or
' the predefined-filters dialog finds. A search result arrives through
' panelBusqueda.ResultadosDisponibles, or the dialog's Busqueda event runs the server query
' itself; either path binds the first page, shows only the basic columns and raises
' CambioDePagina. The query text kept in m_sConsulta is reused by Paginar whenever the grid asks
' for the previous or next page. Row clicks fill the shared selection list and raise SelectedRow.
' Every handler rethrows LogSavedException untouched and logs any other exception remotely before
' replacing it with LogSavedException, so each error is logged once.
Imports System.Configuration
Imports Gui.Forms
Imports Gui.Forms.Constantes
Imports Generic.Resources
Imports Generic.Log.Client.LogClient
Imports SolteVan
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Utilities
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Log


Public Class UCBusquedayResultados
    Inherits WinUserControl

#Region "Declaraciones"

#Region "Constantes"
    Private Const KEY_TEXT_BUSQUEDA_SIN_RESULTADOS As String = "TextBusquedaSinResultados"
    ''' <summary>
    ''' Application setting holding the page size; it goes through CInt on every query, so a
    ''' non-numeric value throws and ends up as a LogSavedException.
    ''' </summary>
    Private Const KEY_RESULTADOS_POR_PAGINA As String = "TamañoPaginaBusqueda"
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Listeners receive the control's own list instance, so a later row click clears and refills
    ''' the very list they were given.
    ''' </summary>
    Public Event SelectedRow(ByVal dRows As ArrayList)
    Public Event BusquedaCompleta()
    ''' <summary>
    ''' Carries the DataTable currently bound to the grid, after a new search or after a page
    ''' change.
    ''' </summary>
    Public Event CambioDePagina(ByVal dTableActual As DataTable)
#End Region
    ''' <summary>
    ''' Holds at most one DataRow: a row click clears it and adds the clicked row, and a single-row
    ''' search replaces it with a new list.
    ''' </summary>
    Private m_oArrayFilasSeleccionadas As New ArrayList
    ''' <summary>
    ''' Query reused by Paginar for later pages; it is emptied when the entity changes and is left
    ''' as it was when a search returns one row.
    ''' </summary>
    Private m_sConsulta As String = ""

    ''' <summary>
    ''' WithEvents so the Busqueda and Cerrar handlers attach to each new dialog; it is set to
    ''' Nothing once the dialog is closed and disposed.
    ''' </summary>
    Private WithEvents m_frmFiltros As FormFiltrosPredefinidos
#End Region

#Region "Constructor"
    ''' <summary>
    ''' The pager resource keys are set after InitializeComponent, because gridResultados is created
    ''' there.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el Diseñador de Windows
        InitializeComponent()

        'Asignación de ResourceKeys a WinPaginationDataGrid
        SetWinPaginationDataGridResourceKeys()

    End Sub
#End Region


#Region "Propiedades"

    ''' <summary>
    ''' Returns the live list, not a copy, so callers see later changes from row clicks.
    ''' </summary>
    Public ReadOnly Property FilasSeleccionadas() As ArrayList
        Get
            Return m_oArrayFilasSeleccionadas
        End Get
    End Property

#End Region

#Region "Infraestructura de la clase"



#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Hidden from the designer and never serialized; the value is read from and written to
    ''' panelBusqueda.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
        System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property EntidadABuscar() As TiposEntidadesBuscables
        Get
            Return panelBusqueda.EntidadABuscar
        End Get
        Set(ByVal Value As TiposEntidadesBuscables)
            Try

                ' Only a real change of entity wipes the grid and the stored query, so paging
                ' cannot run the old entity's query against the new entity.
                If Value <> EntidadABuscar Then
                    gridResultados.Grid.DataSource = Nothing
                    gridResultados.Grid.DataMember = Nothing
                    gridResultados.Grid.RefreshRange(GridRangeInfo.Table)
                    m_sConsulta = ""
                End If

                panelBusqueda.EntidadABuscar = Value
            Catch exLog As LogSavedException
                Throw exLog
            Catch ex As Exception
                SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property
#End Region

#Region "Gestión de controles"
    ''' <summary>
    ''' The grid stays hidden while it is rebuilt and is shown again just before BusquedaCompleta is
    ''' raised.
    ''' </summary>
    Private Sub panelBusqueda_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Int32, ByVal iOrderingDirection As Utilities.DataOrdering) Handles panelBusqueda.ResultadosDisponibles
        Try
            gridResultados.Visible = False

            Dim iIndiceDeColumnaOriginal As Int32

            ' Si se ha seleccionado alguna columna por la que ordenar, la guardamos 
            ' en el control apropiado para su uso posterior en el orden de las columnas
            ' a mostrar en el grid.
            gridResultados.OrderingColumn = iOrderingColumn
            gridResultados.OrderingDirection = iOrderingDirection

            gridResultados.Grid.Model.Properties.DisplayHorzLines = False
            gridResultados.Grid.Model.Properties.DisplayVertLines = False

            gridResultados.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            ' With no results the grid is unbound and a localized "no results" message is shown;
            ' no column setup is done.
            If iCuentaResultados = 0 Then
                gridResultados.Grid.DataSource = Nothing
                gridResultados.Grid.DataMember = Nothing
                gridResultados.Grid.RefreshRange(GridRangeInfo.Table)
                WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(KEY_TEXT_BUSQUEDA_SIN_RESULTADOS))
            Else
                ' A single result is selected automatically and reported through SelectedRow, so
                ' listeners get the row without a click. Here the grid is bound before CurrentPage
                ' is reset, the reverse of the many-results branch.
                If iCuentaResultados = 1 Then
                    m_oArrayFilasSeleccionadas = New ArrayList(1)
                    m_oArrayFilasSeleccionadas.Add(dTablaResultados.Rows(0))
                    gridResultados.RegisterCount = iCuentaResultados
                    gridResultados.Grid.Bind(dTablaResultados)
                    RaiseEvent CambioDePagina(dTablaResultados)
                    gridResultados.CurrentPage = 1
                    RaiseEvent SelectedRow(m_oArrayFilasSeleccionadas)
                Else
                    ' Only this branch stores the panel's query for Paginar.
                    m_sConsulta = panelBusqueda.Consulta
                    gridResultados.RegisterCount = iCuentaResultados
                    gridResultados.CurrentPage = 1
                    gridResultados.Grid.Bind(dTablaResultados)
                    RaiseEvent CambioDePagina(dTablaResultados)
                End If

                ' All columns from 0 to the column count are hidden, then only the basic columns
                ' are shown again. For example, basic columns with ordinals 2 and 5 leave visible
                ' only the grid columns that FieldToColIndex maps for fields 2 and 5. Each basic
                ' column's Ordinal is used as a field index of dTablaResultados, so both tables
                ' must share the same column order.
                gridResultados.Grid.SetColHidden(0, dTablaResultados.Columns.Count, True)
                For iIndiceDeColumnaOriginal = 0 To dColumnasBasicas.Count - 1
                    Dim columnaActual As DataColumn = dColumnasBasicas(iIndiceDeColumnaOriginal)
                    Dim iIndiceDeColumnaVisual As Int32 = gridResultados.Grid.Binder.FieldToColIndex(columnaActual.Ordinal)
                    gridResultados.Grid.SetColHidden(iIndiceDeColumnaVisual, iIndiceDeColumnaVisual, False)
                Next
            End If
            ' A la función de ResizeToFit hay que darle sólo los controles visibles
            ' ya que cuenta el tamaño sólo de los controles visibles; si no, la función
            ' pasado un rato acaba calculando datos incorrectos.
            gridResultados.Grid.Model.ColWidths.ResizeToFit(GridRangeInfo.Table)
            ' Cells never enter edit mode and the model is read-only, so the grid only displays
            ' and selects.
            gridResultados.Grid.ActivateCurrentCellBehavior = GridCellActivateAction.None
            gridResultados.Grid.Model.ReadOnly = True
            gridResultados.Visible = True
            ' Raised after every outcome of this handler, zero results included.
            RaiseEvent BusquedaCompleta()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' ShowDialog blocks until the dialog closes; the Busqueda or Cerrar handler closes and
    ''' disposes it while it is still shown.
    ''' </summary>
    Private Sub panelBusqueda_MostrarBusquedaAvanzada(ByVal iEntidad As Int32) Handles panelBusqueda.MostrarBusquedaAvanzada
        Try
            m_frmFiltros = New FormFiltrosPredefinidos(CType(iEntidad, TiposEntidadesBuscables), EstadoDeUsuario.UsuarioConectado)
            m_frmFiltros.ApplyStyle(Constantes.oEstilo)
            m_frmFiltros.ShowDialog()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Runs the predefined-filter query on the server for page 1 with a count. Unlike the panel
    ''' path it has no zero-result or one-result branch, does not reset CurrentPage and raises
    ''' neither SelectedRow nor BusquedaCompleta.
    ''' </summary>
    Private Sub m_frmFiltros_Busqueda(ByVal sConsultaReal As String, ByVal sConsultaMostradaAlUsuario As String) Handles m_frmFiltros.Busqueda
        Try
            Dim dTablaResultados As DataTable
            Dim iCuentaResultados As Integer
            Dim j, iIndiceDeColumnaVisual As Integer
            ' Passed as -1 together with an unset direction; the call's last arguments decide what
            ' it returns for them.
            Dim iOrderingColumn As Integer = -1
            Dim iOrderingDirection As DataOrdering
            gridResultados.Visible = False

            Dim fltPredefinido As New FiltrosPredefinidosServidor

            Dim dColumnasBasicas As ArrayList = fltPredefinido.ObtenerColumnasBasicas(panelBusqueda.EntidadABuscar)
            ' The total count used for RegisterCount is read from iCuentaResultados after this
            ' call.
            dTablaResultados = fltPredefinido.ObtenerCuentaYResultadosPaginadosYParametrosOrdenacion(iCuentaResultados, panelBusqueda.EntidadABuscar, _
                                                           sConsultaReal, CInt(ConfigurationSettings.AppSettings.Get(KEY_RESULTADOS_POR_PAGINA)), 1, _
                                                           CInt(ResourcesPool.ActualLanguage), iOrderingColumn, iOrderingDirection, EstadoDeUsuario.CodigoDelegacion, True, True)

            gridResultados.Grid.Model.Properties.DisplayHorzLines = False
            gridResultados.Grid.Model.Properties.DisplayVertLines = False
            gridResultados.Grid.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.GreaterSize

            gridResultados.Grid.Bind(dTablaResultados)
            gridResultados.RegisterCount = iCuentaResultados
            ' The real query is stored, not the text shown to the user, because Paginar sends it
            ' back to the server.
            m_sConsulta = sConsultaReal

            gridResultados.Grid.ActivateCurrentCellBehavior = GridCellActivateAction.None
            gridResultados.Grid.Model.ReadOnly = True

            ' Same column masking as the panel path: hide every column, then show only the basic
            ' ones, mapped by field ordinal.
            gridResultados.Grid.SetColHidden(0, dTablaResultados.Columns.Count, True)

            For j = 0 To dColumnasBasicas.Count - 1
                Dim columnaActual As DataColumn = dColumnasBasicas(j)
                iIndiceDeColumnaVisual = gridResultados.Grid.Binder.FieldToColIndex(columnaActual.Ordinal)
                gridResultados.Grid.SetColHidden(iIndiceDeColumnaVisual, iIndiceDeColumnaVisual, False)
            Next

            ' A la función de ResizeToFit hay que darle sólo los controles visibles
            ' ya que cuenta el tamaño sólo de los controles visibles; si no, la función
            ' pasado un rato acaba calculando datos incorrectos.
            gridResultados.Grid.Model.ColWidths.ResizeToFit(GridRangeInfo.Table)
            gridResultados.Visible = True

            RaiseEvent CambioDePagina(dTablaResultados)

            ' The dialog is closed only after the results are on screen; a failure above leaves it
            ' open.
            m_frmFiltros.Close()
            m_frmFiltros.Dispose()
            m_frmFiltros = Nothing
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Closes the dialog without searching and drops the reference so the next advanced search
    ''' builds a new one.
    ''' </summary>
    Private Sub m_frmFiltros_Cerrar() Handles m_frmFiltros.Cerrar
        Try
            m_frmFiltros.Close()
            m_frmFiltros.Dispose()
            m_frmFiltros = Nothing
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Gestión del Grid"
    ''' <summary>
    ''' Keeps the selection to the clicked row alone and reuses the same list object for the event.
    ''' </summary>
    Private Sub gridResultados_RowClick(ByVal sender As Object, ByVal dRow As System.Data.DataRow) Handles gridResultados.RowClick
        Try
            m_oArrayFilasSeleccionadas.Clear()
            m_oArrayFilasSeleccionadas.Add(dRow)
            RaiseEvent SelectedRow(m_oArrayFilasSeleccionadas)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fetches page iPaginaActual of m_sConsulta with the configured page size, the current
    ''' language and the ordering given by the grid. BeginUpdate and EndUpdate wrap the rebind and
    ''' resize so the grid redraws once at the end. The new page's table is returned so callers can
    ''' raise CambioDePagina with it.
    ''' </summary>
    Private Function Paginar(ByVal iPaginaActual As Int32, ByVal iOrderingColumn As Int32, ByVal iOrderingDirection As DataOrdering) As DataTable
        Dim fltPredefinido As New FiltrosPredefinidosServidor
        Try
            gridResultados.Grid.BeginUpdate(BeginUpdateOptions.Invalidate)
            gridResultados.Grid.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.GreaterSize
            gridResultados.Grid.Model.Properties.DisplayHorzLines = False
            gridResultados.Grid.Model.Properties.DisplayVertLines = False

            Dim dPageResults As DataTable = fltPredefinido.ObtenerResultadosPaginados(panelBusqueda.EntidadABuscar, _
                                                            m_sConsulta, _
                                                            CInt(ConfigurationSettings.AppSettings.Get(KEY_RESULTADOS_POR_PAGINA)), _
                                                            iPaginaActual, _
                                                            CInt(ResourcesPool.ActualLanguage), _
                                                            iOrderingColumn, _
                                                            iOrderingDirection)
            gridResultados.Grid.Bind(dPageResults)

            gridResultados.Grid.AllowResizeToFit = True
            gridResultados.Grid.Model.ColWidths.ResizeToFit(GridRangeInfo.Table)
            gridResultados.Grid.EnableAddNew = False

            gridResultados.Grid.EndUpdate(True)
            gridResultados.Grid.Refresh()

            Return dPageResults
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Clears the selection so no highlight from the old page stays, then loads page iPageNum
    ''' through Paginar.
    ''' </summary>
    Private Sub gridResultados_PreviousPage(ByVal sender As Object, ByVal iPageNum As Int32, ByVal iOrderingColumn As Int32, ByVal iOrderingDirection As DataOrdering) Handles gridResultados.PreviousPage
        Try
            gridResultados.Grid.Selections.Clear()
            ' Vamos a la p&aacute;gina anterior.
            Dim dTableActual As DataTable = Paginar(iPageNum, iOrderingColumn, iOrderingDirection)
            RaiseEvent CambioDePagina(dTableActual)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as PreviousPage; the grid supplies the target page number and ordering.
    ''' </summary>
    Private Sub gridResultados_NextPage(ByVal sender As Object, ByVal iPageNum As Int32, ByVal iOrderingColumn As Int32, ByVal iOrderingDirection As DataOrdering) Handles gridResultados.NextPage
        Try
            gridResultados.Grid.Selections.Clear()
            ' Vamos a la p&aacute;gina siguiente.
            Dim dTableActual As DataTable = Paginar(iPageNum, iOrderingColumn, iOrderingDirection)
            RaiseEvent CambioDePagina(dTableActual)
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Turns any cell click into a whole-row selection, with one row selected at a time.
    ''' </summary>
    Private Sub gridResultados_CellClick(ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles gridResultados.CellClick
        Try
            gridResultados.Grid.Selections.Clear()
            gridResultados.Grid.Selections.Add(GridRangeInfo.Row(e.RowIndex))
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Rutinas de utilidad"

    ''' <summary>
    ''' Resource keys the paginated grid uses to look up the texts of its pager buttons and labels.
    ''' </summary>
    Private Sub SetWinPaginationDataGridResourceKeys()
        Try
            gridResultados.ResourceKeyForNextButton = "TextNext"
            gridResultados.ResourceKeyForOfText = "TextOf"
            gridResultados.ResourceKeyForPageText = "TextPage"
            gridResultados.ResourceKeyForPreviousButtonText = "TextPrevious"
            gridResultados.ResourceKeyForRegistersText = "TextRegisters"
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region


    
End Class
