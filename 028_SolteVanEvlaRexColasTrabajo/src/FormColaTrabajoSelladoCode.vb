' Drives a work-queue screen for sealing: it loads documents in a given workflow process and
' entry-date range from the document service, shows them in a bound grid with a checkbox column,
' and applies a manually chosen document state to every checked row. The owning form forwards its
' Load, grid and button events to the Friend methods here; all of them work on the form reference
' and the queue DataSet held in fields. Loading has a required order: the delegations table and
' the queue DataSet must exist before the combos and grid columns are bound to them. A guard flag
' stops programmatic checkbox changes from re-entering the cell-change handler.
Imports Gui
Imports Gui.Forms
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.RegistroDocumental.Utilidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Workflow
Imports SolteVan.ComponentesDeServidor.Seguridad

''' <summary>
''' Holds no controls of its own and reads and writes the controls of the form passed to the
''' constructor, including its m_iProceso and m_iEstado fields.
''' </summary>
Public Class FormColaTrabajoSelladoCode

#Region " Variables "

    ''' <summary>
    ''' Form whose controls this class fills; every method dereferences it, so it must be set by the
    ''' constructor before any other call.
    ''' </summary>
    Private m_frmMeFormColaTrabajoSellado As FormColaTrabajoSellado
    ''' <summary>
    ''' Replaced on each load by the service result; Tables(0) is the queue bound to the grid, and
    ''' the same DataSet also supplies the "Estados_Documento" and "WORKFLOW_PROCESOS" tables used
    ''' by the combos.
    ''' </summary>
    Private m_dSetColaTrabajoSellado As DataSet
    ''' <summary>
    ''' Created up front so RellenarComboDelegaciones has a DataSet to fill with the delegations
    ''' table used by the grid's delegation column.
    ''' </summary>
    Private m_dSetTipos As New DataSet
    ''' <summary>
    ''' Guard flag: while False, GridColaSellado_CurrentCellChanged does nothing, so cell values
    ''' written by code do not trigger propagation to other rows.
    ''' </summary>
    Private m_bLanzarEvento As Boolean
    ''' <summary>
    ''' Selection mode set from header clicks: when True, checking a row also checks rows that match
    ''' it in grid columns 1 and 5; this mode and the next are never both True.
    ''' </summary>
    Private m_bSelecciónSolidariaDocsExpFechaEntrada As Boolean
    ''' <summary>
    ''' Selection mode set from header clicks: when True, checking a row also checks rows that match
    ''' it in grid column 1 only.
    ''' </summary>
    Private m_bSelecciónSolidariaDocsExp As Boolean

#End Region


#Region " Eventos "

    ''' <summary>
    ''' Raised by IraDocumento with the document form to open; the listener is expected to show it,
    ''' and the Boolean is always True here.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region " Enumeraciones "

    ''' <summary>
    ''' Ordinal positions of the columns in the queue table; seleccion (8) is the checkbox column
    ''' added by AñadirColumnaSeleccion, so the service table must return exactly the eight columns
    ''' before it for the indexes to line up.
    ''' </summary>
    Private Enum Columnas
        id_expediente
        id_documento
        documento_codigo
        documento_titulo
        fecha_entrada
        fecha_visado
        nombre_usuario
        delegacion_entrega
        seleccion
    End Enum

#End Region

#Region " Construcción "

    ''' <summary>
    ''' Only stores the form reference; any failure is logged remotely and rethrown as
    ''' LogSavedException, the pattern used throughout so that callers can tell an already-logged
    ''' error from a new one.
    ''' </summary>
    Public Sub New(ByRef frmFormColaTrabajoSellado As FormColaTrabajoSellado)

        MyBase.New()
        Try
            Me.m_frmMeFormColaTrabajoSellado = frmFormColaTrabajoSellado

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

#End Region

#Region " Inicializadores "

    ''' <summary>
    ''' Sets up the screen once. The delegations table is loaded first because
    ''' Configura_Columnas_Grid binds a grid column to it, and the queue DataSet is loaded before
    ''' the combos because they bind to tables inside it. The guard flag is only turned on at the
    ''' end, so nothing that changes cells during setup reaches the selection handler.
    ''' </summary>
    Friend Sub FormColaTrabajoSellado_Load()
        Dim dtFechaAux As Date

        Try

            ' Default window for the entry-date filter: from six months before the current moment
            ' up to now.
            dtFechaAux = Now.AddMonths(-6)

            'Se cargan los datos de la tabla tipos_delegaciones_fisicas en el dataset de tipos
            Call RellenarComboDelegaciones()

            'Cambiamos a modo READ del texto box de totales
            Me.m_frmMeFormColaTrabajoSellado.TextoBoxRegistros.ChangeDisplayMode(Gui.DisplayModes.View)

            'Inicializamos a vacio el texto box de totales
            Me.m_frmMeFormColaTrabajoSellado.TextoBoxRegistros.Text = ""

            'Valores para el datetimepicker de fechas
            Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Checked = True
            Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Value = dtFechaAux

            Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Value = Now

            'Se carga el dataset con la cola de trabajo, filtrada por id estado y fechas que se pasan como parametro
            Me.CargarDataSetColaTrabajoSellado(CInt(Me.m_frmMeFormColaTrabajoSellado.m_iProceso), _
                        Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Value.ToShortDateString, _
                        Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Value.ToShortDateString)

            'Se carga el combo de Procesos
            Call Me.CargarComboProcesosWorkflow()

            'Se carga el combo de estados para la insercion del nuevo estado de un documento (manual)
            Call Me.CargarCombosEstadoDocumentoInsertar()

            'Se inserta en el combo el estado de la cola de trabajo
            Me.m_frmMeFormColaTrabajoSellado.comboProcesos.SelectedValue = Me.m_frmMeFormColaTrabajoSellado.m_iProceso

            ' Preselects the state to insert with the form's m_iEstado; the second state combo is
            ' cleared so that, by default, InsertarEstado sends a single state.
            Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertar.SelectedValue = Me.m_frmMeFormColaTrabajoSellado.m_iEstado

            Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertarII.SelectedValue = Nothing

            Me.m_frmMeFormColaTrabajoSellado.labelEstadoDocumentoInsertar.Visible = False
            Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertar.Visible = False

            Me.m_frmMeFormColaTrabajoSellado.labelProcesos.Visible = False
            Me.m_frmMeFormColaTrabajoSellado.comboProcesos.Visible = False

            Me.m_frmMeFormColaTrabajoSellado.labelEstadoDocumentoInsertarII.Visible = False
            Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertarII.Visible = False

            ' The process and state-insertion controls stay hidden unless the connected user holds
            ' the permission to change work-queue states.
            If Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.CambiarEstadosDeLaColaDeTrabajo) Then

                Me.m_frmMeFormColaTrabajoSellado.labelEstadoDocumentoInsertar.Visible = True
                Me.m_frmMeFormColaTrabajoSellado.labelProcesos.Visible = True
                Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertar.Visible = True
                Me.m_frmMeFormColaTrabajoSellado.comboProcesos.Visible = True
                Me.m_frmMeFormColaTrabajoSellado.labelEstadoDocumentoInsertarII.Visible = True
                Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertarII.Visible = True

            End If

            'Se configuran las columnas del GRID de la cola de trabajo
            Call Me.Configura_Columnas_Grid()

            ' Events are enabled and the default selection mode is "matching in columns 1 and 5",
            ' the same mode Refrescar restores after each reload.
            Me.m_bLanzarEvento = True
            Me.m_frmMeFormColaTrabajoSellado.TextoBoxRegistros.Text = CStr(Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.Binder.RecordCount)

            Me.m_bSelecciónSolidariaDocsExpFechaEntrada = True

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

#End Region

#Region " Propiedades "

#End Region

#Region " Métodos "

#Region " Públicos "

    ''' <summary>
    ''' Reloads the queue for the process chosen in comboProcesos rather than the form's initial
    ''' m_iProceso. Because the DataSet is rebuilt, every checkbox returns to 0 and the grid is
    ''' rebound through Configura_Columnas_Grid.
    ''' </summary>
    Friend Sub Refrescar()
        Dim sdtFechaFinal As String
        Dim dtFechaAux As Date
        Dim sdtFechaInicial As String

        ' Events stay off for the whole reload so rebinding does not reach the selection handler.
        Try

            'Se desmarcan todos los eventos asociados al grid
            Me.m_bLanzarEvento = False

            'La celda en curso pierde el foco
            Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.CurrentCell.ConfirmChanges()

            'Limpiamos los campos de buscar
            Me.m_frmMeFormColaTrabajoSellado.TextoBoxRegistros.Text = ""

            'Sacamos las fechas que se utilizan para actualizar la cola de trabajo
            If Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Checked Then

                ' When a picker is unchecked its string stays Nothing;
                ' CargarDataSetColaTrabajoSellado reads the pickers itself and sends an empty
                ' string in that case.
                dtFechaAux = Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Value
                sdtFechaInicial = dtFechaAux.ToShortDateString

            End If

            If Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Checked Then

                dtFechaAux = Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Value
                sdtFechaFinal = dtFechaAux.ToShortDateString

            End If

            'Se actualiza la cola dependiendo del estado
            Me.CargarDataSetColaTrabajoSellado(CInt(Me.m_frmMeFormColaTrabajoSellado.comboProcesos.SelectedValue), _
                       sdtFechaInicial, _
                      sdtFechaFinal)

            Me.m_frmMeFormColaTrabajoSellado.TextoBoxRegistros.Text = CStr(Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.Binder.RecordCount)

            'Se configuran las columnas del GRID de la cola de trabajo
            Call Me.Configura_Columnas_Grid()

            ' Any header-chosen selection mode is replaced by the default mode after a reload.
            Me.m_bSelecciónSolidariaDocsExpFechaEntrada = True

            'Se vuelven a marcar todos los eventos asociados al grid
            Me.m_bLanzarEvento = True

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

    ''' <summary>
    ''' Opens the detail form for the grid's current record. Row 0 is the header row, so when the
    ''' current cell is on the header or nowhere (-1) it is moved to row 1, the first record, before
    ''' the identifiers are read. An empty grid does nothing.
    ''' </summary>
    Friend Sub IraDocumento()
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim fFormDocumentos As RegistroDocumental.FormDocumentos

        Try

            With Me.m_frmMeFormColaTrabajoSellado.GridColaSellado
                If .Binder.RecordCount > 0 Then

                    If .CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0 Then

                        .CurrentCell.SetCurrentCellNoActivate(1, 0)

                    End If

                    ' The expediente id is taken from grid column 2 and the document id from grid
                    ' column 1 of the current row; both must convert to Integer or the error
                    ' dialog is shown.
                    iIdExpediente = CInt(.Item(.CurrentCell.RowIndex, 2).CellValue)

                    iIdDocumento = CInt(.Item(.CurrentCell.RowIndex, 1).CellValue)

                    fFormDocumentos = New RegistroDocumental.FormDocumentos(iIdDocumento, iIdExpediente)

                    RaiseEvent FormShow(fFormDocumentos, True)

                End If
            End With


        Catch le As LogSavedException

            ' This method is a user action rather than part of a call chain, so errors are shown
            ' to the user here instead of being rethrown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, le.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Fills m_dSetTipos with the delegations table through the client-side cache, using the query
    ''' built by sQueryIdDelegacionesFisicas; the table name given here is the one
    ''' Configura_Columnas_Grid looks up later.
    ''' </summary>
    Private Sub RellenarComboDelegaciones()
        Dim cache As CacheBDCliente
        Try

            cache = New CacheBDCliente

            cache.DameTablaSelect(Me.m_dSetTipos, "TIPOS_DELEGACIONES_FISICAS", sQueryIdDelegacionesFisicas())

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        Finally

            cache = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Binds the grid to the current queue table and sets column types, widths and visibility. It
    ''' runs after every load because Bind attaches the grid to the new Tables(0) instance. Layout
    ''' and painting are suspended around the changes and redrawn once at EndUpdate.
    ''' </summary>
    Private Sub Configura_Columnas_Grid()

        Try

            With Me.m_frmMeFormColaTrabajoSellado.GridColaSellado

                .SuspendLayout()
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                ' Must come before the column settings below, since binding rebuilds the grid's
                ' columns from the table.
                Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.Bind(Me.m_dSetColaTrabajoSellado.Tables(0))

                'Se rellena el grid con los datos del dataset
                Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.ChangeDisplayMode(Gui.DisplayModes.EDIT)

                ' Static cells are read-only text; with editing enabled on the grid, the checkbox
                ' column is the editable one among those given a type here.
                .SetColumnCellType(Columnas.id_expediente, WinDataGrid.CellTypes.Static)
                .SetColumnCellType(Columnas.id_documento, WinDataGrid.CellTypes.Static)
                .SetColumnCellType(Columnas.documento_codigo, WinDataGrid.CellTypes.Static)

                .SetColumnCellType(Columnas.documento_titulo, WinDataGrid.CellTypes.Static)
                .SetColumnCellType(Columnas.fecha_entrada, WinDataGrid.CellTypes.Static)
                .SetColumnCellType(Columnas.seleccion, WinDataGrid.CellTypes.CheckBox)
                .model.ColWidths(Columnas.id_documento) = 0
                .model.ColWidths(Columnas.documento_codigo) = 0
                .model.ColWidths(Columnas.documento_titulo) = 95
                .model.ColWidths(Columnas.fecha_entrada) = 375
                .model.ColWidths(Columnas.fecha_visado) = 80
                .model.ColWidths(Columnas.nombre_usuario) = 80
                .model.ColWidths(Columnas.documento_codigo) = 30
                ' Width is set both for seleccion and for seleccion + 1; the selection handlers
                ' read the checkbox value from grid column seleccion + 1.
                .model.ColWidths(Columnas.seleccion + 1) = 20
                .model.ColWidths(Columnas.seleccion) = 50
                .model.ColWidths(Columnas.delegacion_entrega) = 0

                ' The delegation column becomes a combo mapping the stored id_entidad_delegacion
                ' to its codigo_delegacion text, although the column is hidden further down.
                Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.SetColumnCellType(Columnas.delegacion_entrega, WinDataGrid.CellTypes.ComboBox)
                Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.DataSource = Me.m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS")
                Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.ValueMember = Me.m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS").Columns("id_entidad_delegacion").ColumnName
                Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.DisplayMember = Me.m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS").Columns("codigo_delegacion").ColumnName

                ' Users of the delegation whose code matches the CodDelegacionDigital app setting
                ' get the stamp date with time and a wider user column; a missing or non-numeric
                ' setting makes CDbl fail, which is logged and rethrown.
                If EstadoDeUsuario.CodigoDelegacion = CDbl(System.Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital")) Then
                    Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.Binder.InternalColumns(Columnas.fecha_visado).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
                    Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.model.ColWidths(Columnas.nombre_usuario) = 110
                End If

                'Ocultamos las columnas de identificadores
                .SetColHidden(Columnas.id_documento, Columnas.documento_codigo, True)
                ' Hides the range from id_documento to documento_codigo and then the delegation
                ' column on its own.
                .SetColHidden(Columnas.delegacion_entrega, Columnas.delegacion_entrega, True)

                'Sin Hand-Cursor
                Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.ShowHandCursor = False

                .EndUpdate(True)
                .ResumeLayout()

            End With

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

    ''' <summary>
    ''' Called when the grid's current cell changes. It propagates a checkbox only when events are
    ''' enabled, a selection mode is active, and the cell is in grid column Columnas.seleccion + 1;
    ''' with both modes False, a check affects just its own row.
    ''' </summary>
    Friend Sub GridColaSellado_CurrentCellChanged()
        Dim iRowIndex As Integer
        Dim gcActual As GridCurrentCell

        Try
            gcActual = Me.m_frmMeFormColaTrabajoSellado.GridColaSellado.CurrentCell

            If Me.m_bLanzarEvento And (Me.m_bSelecciónSolidariaDocsExpFechaEntrada Or Me.m_bSelecciónSolidariaDocsExp) Then

                If gcActual.ColIndex = Columnas.seleccion + 1 Then

                    iRowIndex = gcActual.RowIndex

                    Call Me.CompruebaDocumentosSolidariosSeleccion(iRowIndex)

                End If

            End If   'If Me.m_bLanzarEvento And (Me.m_bSelecciónSolidariaDocsExpFechaEntrada Or Me.m_bSelecciónSolidariaDocsExp) Then

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

    ''' <summary>
    ''' A click on the header row (row 0) chooses the selection mode by column: the fecha_visado
    ''' header sets the two-column matching mode, the documento_titulo header sets expediente-only
    ''' matching, and any other header turns propagation off. In every case all checkboxes are
    ''' cleared first through SeleccionarDocumentos(0).
    ''' </summary>
    Friend Sub GridColaSellado_Cellclick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try

            If e.RowIndex = 0 Then

                If e.ColIndex = Columnas.fecha_visado Then

                    Me.m_bSelecciónSolidariaDocsExpFechaEntrada = True
                    Me.m_bSelecciónSolidariaDocsExp = False

                    Call Me.SeleccionarDocumentos(0)

                ElseIf e.ColIndex = Columnas.documento_titulo Then

                    Me.m_bSelecciónSolidariaDocsExp = True
                    Me.m_bSelecciónSolidariaDocsExpFechaEntrada = False

                    Call Me.SeleccionarDocumentos(0)

                Else

                    Me.m_bSelecciónSolidariaDocsExpFechaEntrada = False
                    Me.m_bSelecciónSolidariaDocsExp = False

                    Call Me.SeleccionarDocumentos(0)

                End If   'If e.ColIndex = Columnas.fecha_visado Then

            End If   'If e.RowIndex = 0 Then

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

    ''' <summary>
    ''' Sends the state change for one document as the connected user. With no second state chosen,
    ''' the overload taking a single state is used; otherwise both combo values go in a two-element
    ''' array, since ReDim aEstado(1) creates indexes 0 and 1.
    ''' </summary>
    Friend Sub InsertarEstado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim cDocumento As Documento
        Dim aEstado() As ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento

        Try

            cDocumento = New Documento()

            If Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertarII.SelectedValue Is Nothing Then

                ' The combo's SelectedValue must convert to Integer; it is then cast to the
                ' service's document-state enum.
                cDocumento.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, CType(CInt(Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertar.SelectedValue), ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento), New String() {EstadoDeUsuario.UsuarioConectado})

            Else

                ReDim aEstado(1)

                aEstado(0) = CType(CInt(Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertar.SelectedValue), ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento)
                aEstado(1) = CType(CInt(Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertarII.SelectedValue), ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento)

                cDocumento.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, New String() {EstadoDeUsuario.UsuarioConectado}, aEstado)

            End If

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        Finally

            cDocumento = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Applies the chosen state to every checked row of the queue table, one service call per row;
    ''' it reads the DataTable rather than the grid, so pending grid edits must already be
    ''' committed.
    ''' </summary>
    Friend Sub InsertarEstado()
        Dim j As Integer

        Try

            'Recorremos todo el grid
            For j = 0 To Me.m_dSetColaTrabajoSellado.Tables(0).Rows.Count - 1

                'Si está seleccionado, se procesa
                If Me.m_dSetColaTrabajoSellado.Tables(0).Rows(j).Item(Columnas.seleccion) = 1 Then

                    'Se inserta el estado en cola de trabajo
                    Me.InsertarEstado(CInt(Me.m_dSetColaTrabajoSellado.Tables(0).Rows(j).Item(Columnas.id_expediente)), CInt(Me.m_dSetColaTrabajoSellado.Tables(0).Rows(j).Item(Columnas.id_documento)))

                End If

            Next

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

    ''' <summary>
    ''' Writes the same value, 0 or 1, into the selection column of every row that is not deleted;
    ''' it does nothing when no queue has been loaded yet. Events are off meanwhile so the mass
    ''' update does not run propagation.
    ''' </summary>
    Friend Sub SeleccionarDocumentos(ByVal iValorSeleccion As Integer)
        Dim i As Integer

        Try

            Me.m_bLanzarEvento = False

            'Comprobamos si tenemos data
            If Not IsNothing(Me.m_dSetColaTrabajoSellado) Then

                For i = 0 To Me.m_dSetColaTrabajoSellado.Tables(0).Rows.Count - 1

                    If Me.m_dSetColaTrabajoSellado.Tables(0).Rows(i).RowState <> DataRowState.Deleted Then

                        ' Index 8 is Columnas.seleccion, the column AñadirColumnaSeleccion adds.
                        Me.m_dSetColaTrabajoSellado.Tables(0).Rows(i).Item(8) = iValorSeleccion

                    End If  'If Me.m_dSetColaTrabajoSellado.Tables(0).Rows(i).RowState <> DataRowState.Deleted Then

                Next

            End If 'If Not IsNothing(Me.m_dSetColaTrabajoSellado) Then

            Me.m_bLanzarEvento = True

        Catch le As LogSavedException

            ' Reports errors to the user instead of rethrowing, as it can be the last step of a
            ' header click.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, le.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Requests the queue for a workflow process and the user's delegation, then adds the selection
    ''' column. The date strings sent to the service come from the pickers directly: the start
    ''' picker's value goes in the third argument and the end picker's value in the fourth, each an
    ''' empty string when its picker is unchecked.
    ''' </summary>
    Private Sub CargarDataSetColaTrabajoSellado(ByVal iIdEstado As Integer, _
                                                ByVal sdtFechaInicial As String, _
                                                ByVal sdtFechaFinal As String)
        Dim cDocumento As Documento
        Dim sdtFechaFinalAux As String
        Dim sdtFechaInicialAux As String
        Dim dtFechaAux As Date

        Try

            cDocumento = New Documento

            'Nos cargamos el DataSet, para ello debemos aplicarle el estado con el que queremos trabajar
            'y las fechas marcadas en los selectores
            sdtFechaFinalAux = ""
            sdtFechaInicialAux = ""

            If Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Checked Then

                dtFechaAux = Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Value
                sdtFechaFinalAux = dtFechaAux.ToShortDateString

            End If

            If Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Checked Then

                dtFechaAux = Me.m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Value
                sdtFechaInicialAux = dtFechaAux.ToShortDateString()

            End If

            cDocumento = New Documento()

            'Se rellena el grid con los datos del dataset, previamente filtrados por estado
            Me.m_dSetColaTrabajoSellado = cDocumento.DameDocumentosEstadosWorkFlowInfo(CType(iIdEstado, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow), New Number(EstadoDeUsuario.CodigoDelegacion), sdtFechaFinalAux, sdtFechaInicialAux)

            ' Runs on the freshly returned DataSet, so the selection column is added exactly once
            ' per load.
            Me.AñadirColumnaSeleccion()

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

    ''' <summary>
    ''' Close handler with no work in its Try block; it only carries the shared logging pattern.
    ''' </summary>
    Public Sub FormColaTrabajoSellado_Closed()
        Try

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

#End Region

#Region " No Públicos "

    ''' <summary>
    ''' Forces cell buttons to show for every cell as it is painted, so the combo and checkbox cells
    ''' display their controls.
    ''' </summary>
    Friend Sub GridColaSellado_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try

            e.Style.ShowButtons = GridShowButtons.Show

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

    ''' <summary>
    ''' Adds the selection column as Int16 under a blank header name so it shows no caption. Its
    ''' default of 1 only applies to rows added later; every row already loaded is set to 0, so a
    ''' fresh load starts with nothing checked.
    ''' </summary>
    Private Sub AñadirColumnaSeleccion()
        Dim i As Integer

        Try

            'Añadir Columna
            Me.m_dSetColaTrabajoSellado.Tables(0).Columns.Add(" ", Type.GetType("System.Int16"))
            Me.m_dSetColaTrabajoSellado.Tables(0).Columns(" ").DefaultValue = 1

            'Asignarle 0 (no seleccionadas) a todos los documentos
            For i = 0 To Me.m_dSetColaTrabajoSellado.Tables(0).Rows.Count - 1

                Me.m_dSetColaTrabajoSellado.Tables(0).Rows.Item(i).Item(8) = 0

            Next

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

    ''' <summary>
    ''' Both state combos share the "Estados_Documento" table from the queue DataSet, showing
    ''' Descripcion and returning id_estado_documento, so they must be loaded after
    ''' CargarDataSetColaTrabajoSellado.
    ''' </summary>
    Private Sub CargarCombosEstadoDocumentoInsertar()
        Try

            Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertar.DataSource = Me.m_dSetColaTrabajoSellado.Tables("Estados_Documento")
            Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertar.DisplayMember = "Descripcion"
            Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertar.ValueMember = "id_estado_documento"

            Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertarII.DataSource = Me.m_dSetColaTrabajoSellado.Tables("Estados_Documento")
            Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertarII.DisplayMember = "Descripcion"
            Me.m_frmMeFormColaTrabajoSellado.comboEstadoDocumentoInsertarII.ValueMember = "id_estado_documento"

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

    ''' <summary>
    ''' Binds the process combo to the "WORKFLOW_PROCESOS" table of the queue DataSet; its
    ''' id_proceso value is what Refrescar passes back when reloading.
    ''' </summary>
    Private Sub CargarComboProcesosWorkflow()
        Try

            Me.m_frmMeFormColaTrabajoSellado.comboProcesos.DataSource = Me.m_dSetColaTrabajoSellado.Tables("WORKFLOW_PROCESOS")
            Me.m_frmMeFormColaTrabajoSellado.comboProcesos.DisplayMember = "Nombre_Proceso"
            Me.m_frmMeFormColaTrabajoSellado.comboProcesos.ValueMember = "id_proceso"

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

    ''' <summary>
    ''' Copies a check to related rows. It acts only when the clicked row's value in grid column 9
    ''' is 1, so unchecking never propagates. It compares the text of grid columns 1 and 5, or
    ''' column 1 alone, depending on the active mode. Rows are scanned from 1 to RecordCount because
    ''' row 0 is the header.
    ''' </summary>
    Private Sub CompruebaDocumentosSolidariosSeleccion(ByVal iFilaSeleccionada As Integer)
        Dim i As Integer
        Dim sTituloExpedienteAnterior As String
        Dim sFechaEntrada As String
        Dim sCodigoExpedienteAnterior As String

        Try

            ' Off while writing so that the cell writes below do not call this method again.
            Me.m_bLanzarEvento = False

            With Me.m_frmMeFormColaTrabajoSellado.GridColaSellado

                ' Grid column 9 is Columnas.seleccion + 1, the checkbox column read by
                ' GridColaSellado_CurrentCellChanged.
                If CDbl(.Item(iFilaSeleccionada, 9).Text) = 1 Then

                    sCodigoExpedienteAnterior = CStr(.Item(iFilaSeleccionada, 1).Text)
                    sTituloExpedienteAnterior = CStr(.Item(iFilaSeleccionada, 5).Text)

                    ' Rows with empty text in column 1 are not used as a key, so they never pull
                    ' in other rows with empty text.
                    If sCodigoExpedienteAnterior <> "" Then

                        For i = 1 To .Binder.RecordCount

                            If Me.m_bSelecciónSolidariaDocsExpFechaEntrada Then

                                ' Example: row 3 is checked and rows 3 and 7 share both the column
                                ' 1 and the column 5 text, so row 7 is set to 1; in the other mode
                                ' row 7 would match on column 1 alone.
                                If .Item(i, 1).Text = sCodigoExpedienteAnterior AndAlso .Item(i, 5).Text = sTituloExpedienteAnterior Then

                                    .Item(i, 9).Text = .Item(iFilaSeleccionada, 9).Text

                                End If

                            ElseIf Me.m_bSelecciónSolidariaDocsExp Then

                                If .Item(i, 1).Text = sCodigoExpedienteAnterior Then

                                    .Item(i, 9).Text = .Item(iFilaSeleccionada, 9).Text

                                End If

                            End If

                        Next i

                    End If

                End If

            End With

            ' Events are turned back on only after a normal finish.
            Me.m_bLanzarEvento = True

        Catch le As LogSavedException

            Throw (le)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)

        End Try
    End Sub

#End Region

#End Region

End Class
