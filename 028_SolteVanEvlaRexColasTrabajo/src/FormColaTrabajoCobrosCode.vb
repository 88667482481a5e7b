' Drives a work-queue form of pending collections. It loads one DataSet for the user's delegation
' starting from a chosen date, binds its first table to GridColaCobros and its second to
' GridColaCobrosMinutas, and shows the summed amounts only to users with the matching permission.
' The document texts of the second grid are kept in a list, which the first grid's paint handler
' uses to highlight matching rows. Clicking or navigating from either grid builds a FormDocumentos
' and hands it to the subscriber through the FormShow event. Unexpected exceptions are logged
' remotely once and rethrown as LogSavedException, which outer handlers pass through untouched.
Imports System.Text

Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Gui
Imports Gui.Forms

Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Entidades

Imports Syncfusion.Windows.Forms.Grid

Public Class FormColaTrabajoCobrosCode

#Region "Atributos"

    ''' <summary>
    ''' The form this class drives; every grid, label, picker and cursor change goes through this
    ''' reference.
    ''' </summary>
    Private m_frmMeFormColaTrabajoCobros As FormColaTrabajoCobros
    ''' <summary>
    ''' Replaced on every Refrescar; Tables(0) feeds GridColaCobros and Tables(1) feeds
    ''' GridColaCobrosMinutas, so the service result must hold at least two tables.
    ''' </summary>
    Private m_dSetColaTrabajoCobros As DataSet

    ''' <summary>
    ''' Besides its stated purpose, this value is also used as the width of the Colegiado column in
    ''' both grids.
    ''' </summary>
    Private Const Y_INICIAL_GRID As Integer = 40     ' Punto de inicio del grid
    ''' <summary>
    ''' The "," and "." are format placeholders, so group and decimal separators come from the
    ''' current culture, followed by the euro sign.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00 €"
    ''' <summary>
    ''' Two-digit day, month and year, separated by hyphens.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_FECHA As String = "dd-MM-yy"

    ''' <summary>
    ''' Texts of the documento column of the minutas grid, rebuilt by LoadArrayMinutas; it stays
    ''' Nothing until the first Refrescar.
    ''' </summary>
    Private m_sArrayListMinutas As ArrayList


#End Region

#Region "Constructor"


    ''' <summary>
    ''' Only stores the form reference; no grid is bound until FormColaTrabajoCobros_Load or
    ''' Refrescar runs.
    ''' </summary>
    Public Sub New(ByRef frmFormColaTrabajoCobros As FormColaTrabajoCobros)

        ' An exception already logged (LogSavedException) is rethrown as is; any other is saved to
        ' the remote log once and replaced by a LogSavedException, so higher handlers don't log it
        ' twice.
        Try

            m_frmMeFormColaTrabajoCobros = frmFormColaTrabajoCobros

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Raised with a new FormDocumentos and True by the navigation and cell-click handlers; the
    ''' subscriber decides how to display it.
    ''' </summary>
    Public Event FormShow As FormShowEventHandler

    Public Delegate Sub FormShowEventHandler(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region "Metodos generales"

    ''' <summary>
    ''' Sets the start of the viewing window from configuration, then loads and binds both grids.
    ''' </summary>
    Friend Sub FormColaTrabajoCobros_Load()

        Dim dPeriodoVisualizacion As Double

        Try

            ' When the setting is missing or not numeric, the picker keeps whatever value it
            ' already had and that value is used as the start date.
            If IsNumeric(System.Configuration.ConfigurationSettings.AppSettings("PeriodoVisualizacionColasCobros")) Then

                ' The setting text is converted implicitly to Double; e.g. "30" gives 30, so the
                ' picker shows the moment thirty days before now.
                dPeriodoVisualizacion = System.Configuration.ConfigurationSettings.AppSettings("PeriodoVisualizacionColasCobros")

                ' Checking the picker shows that a start date is in effect; Refrescar still passes
                ' the picker's Value regardless of its Checked state.
                Me.m_frmMeFormColaTrabajoCobros.WinDateTimePickerFechaEntradaI.Checked = True
                Me.m_frmMeFormColaTrabajoCobros.WinDateTimePickerFechaEntradaI.Value = Now.AddDays(-dPeriodoVisualizacion)

            End If

            Refrescar()

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

    ''' <summary>
    ''' Reloads everything in a fixed order: data, then the minutas grid, then the list built from
    ''' that grid, then the main grid, then the totals.
    ''' </summary>
    Friend Sub Refrescar()

        Try


            Me.m_frmMeFormColaTrabajoCobros.labelimporte.Text = ""

            Me.m_frmMeFormColaTrabajoCobros.Cursor = Cursors.WaitCursor
            ' Forces a repaint so the wait cursor and cleared label appear before the blocking
            ' service call.
            Me.m_frmMeFormColaTrabajoCobros.Refresh()

            CargarDataSetColaTrabajoCobros(Me.m_frmMeFormColaTrabajoCobros.WinDateTimePickerFechaEntradaI.Value)

            ' The minutas grid must be bound before LoadArrayMinutas reads its rows, and the list
            ' must be filled before the main grid is bound and repainted, because its paint
            ' handler checks cells against the list.
            Configura_Columnas_GridMinutas()

            LoadArrayMinutas()

            Configura_Columnas_Grid()

            ' Without the permission the four total labels are hidden, so the amounts are never
            ' computed or shown.
            If SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.VestaColaCobrosImportesVestaPrevia) Then
                ' Two decimals, a leading zero for values under one, a minus sign rather than
                ' parentheses for negatives, and digit grouping.
                Me.m_frmMeFormColaTrabajoCobros.LabelImporteMinutas.Text = FormatCurrency(sumaimportesminutaspendientes, 2, TriState.True, TriState.False, TriState.True)
                Me.m_frmMeFormColaTrabajoCobros.labelimporte.Text = FormatCurrency(sumaimportespendientes, 2, TriState.True, TriState.False, TriState.True)
            Else
                Me.m_frmMeFormColaTrabajoCobros.LabelImporteMinutas.Visible = False
                Me.m_frmMeFormColaTrabajoCobros.labelimporte.Visible = False
                Me.m_frmMeFormColaTrabajoCobros.winLabelImportePendente.Visible = False
                Me.m_frmMeFormColaTrabajoCobros.WinLabelImportePendenteMinutas.Visible = False
            End If

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally

            ' Runs on success and on failure, so the wait cursor never stays on after an error.
            Me.m_frmMeFormColaTrabajoCobros.Cursor = Cursors.Default
        End Try

    End Sub

#End Region

#Region "Metodos privados"

    ''' <summary>
    ''' Binds the first table to the main grid and sets cell types, formats, widths and hidden
    ''' columns using Columnas values as column indexes.
    ''' </summary>
    Private Sub Configura_Columnas_Grid()

        Try
            With Me.m_frmMeFormColaTrabajoCobros.GridColaCobros

                ' Layout and painting are suspended while rebinding so the grid doesn't redraw
                ' after every single change.
                .SuspendLayout()

                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                ' Binding replaces whatever the grid showed before, so repeated Refrescar calls
                ' show only the latest DataSet.
                m_frmMeFormColaTrabajoCobros.GridColaCobros.Bind(m_dSetColaTrabajoCobros.Tables(0))
                Me.m_frmMeFormColaTrabajoCobros.GridColaCobros.ChangeDisplayMode(DisplayModes.View)

                .SetColumnCellType(Columnas.id_expediente, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.id_documento, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.codigo, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.documento, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.id_colegiado, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.Colegiado, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.Encargante, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.Emprazamento, WinDataGrid.CellTypes.TextBox)

                ' Here the enum value minus one indexes InternalColumns; e.g. importe (10) formats
                ' InternalColumns(9) and Fecha (9) formats InternalColumns(8).
                .Binder.InternalColumns(Columnas.importe - 1).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                .Binder.InternalColumns(Columnas.Fecha - 1).StyleInfo.Format = FORMATO_GRID_CELDA_FECHA
                .Binder.InternalColumns(Columnas.codigo).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Center


                .Model.ColWidths(Columnas.id_expediente) = 15
                ' Width zero together with the SetColHidden calls below keeps id_documento and
                ' codigo out of view.
                .Model.ColWidths(Columnas.id_documento) = 0
                .Model.ColWidths(Columnas.codigo) = 0
                .Model.ColWidths(Columnas.documento) = 91
                .Model.ColWidths(Columnas.id_colegiado) = 115
                .Model.ColWidths(Columnas.Colegiado) = Y_INICIAL_GRID
                .Model.ColWidths(Columnas.Encargante) = 205
                .Model.ColWidths(Columnas.Emprazamento) = 128
                .Model.ColWidths(Columnas.Fecha) = 55
                .Model.ColWidths(Columnas.importe) = 80

                .SetColHidden(Columnas.id_documento, Columnas.id_documento, True)
                .SetColHidden(Columnas.codigo, Columnas.codigo, True)
                .SetColHidden(Columnas.codigo, Columnas.codigo, True)
                ' id_entidad has no width set above; it is hidden here instead.
                .SetColHidden(Columnas.id_entidad, Columnas.id_entidad, True)

                .EndUpdate(True)

                .ResumeLayout()

            End With

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

    ''' <summary>
    ''' Binds the second table to the minutas grid, mixing Columnas and ColumnasCol values as column
    ''' indexes.
    ''' </summary>
    Private Sub Configura_Columnas_GridMinutas()

        Try
            With Me.m_frmMeFormColaTrabajoCobros.GridColaCobrosMinutas

                .SuspendLayout()

                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                m_frmMeFormColaTrabajoCobros.GridColaCobrosMinutas.Bind(m_dSetColaTrabajoCobros.Tables(1))

                .ChangeDisplayMode(DisplayModes.View)

                .SetColumnCellType(ColumnasCol.id_expediente, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasCol.id_documento, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasCol.codigo, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasCol.documento, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasCol.id_colegiado, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasCol.Colegiado, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasCol.Emprazamento, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasCol.id_entidad, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasCol.Fecha, WinDataGrid.CellTypes.TextBox)

                ' Columnas values are used here without subtracting one: importe (10) formats
                ' InternalColumns(10) and Fecha (9) formats InternalColumns(9).
                .Binder.InternalColumns(Columnas.importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                .Binder.InternalColumns(Columnas.Fecha).StyleInfo.Format = FORMATO_GRID_CELDA_FECHA

                .Model.ColWidths(Columnas.id_expediente) = 15
                .Model.ColWidths(Columnas.id_documento) = 0
                .Model.ColWidths(Columnas.codigo) = 0
                .Model.ColWidths(Columnas.documento) = 91
                .Model.ColWidths(Columnas.id_colegiado) = 115
                .Model.ColWidths(Columnas.Colegiado) = Y_INICIAL_GRID
                .Model.ColWidths(Columnas.Encargante) = 125
                .Model.ColWidths(Columnas.Emprazamento) = 118
                ' ColumnasCol.Fecha is 8, so this sets column 8, while the two lines after set
                ' columns 10 and 11 through Columnas.importe.
                .Model.ColWidths(ColumnasCol.Fecha) = 90
                .Model.ColWidths(Columnas.importe) = 55
                .Model.ColWidths(Columnas.importe + 1) = 80

                .SetColHidden(ColumnasCol.id_documento, ColumnasCol.id_documento, True)
                .SetColHidden(ColumnasCol.codigo, ColumnasCol.codigo, True)
                .SetColHidden(ColumnasCol.codigo, ColumnasCol.codigo, True)
                ' ColumnasCol.importe is 9, so column 9 is the one hidden.
                .SetColHidden(ColumnasCol.importe, ColumnasCol.importe, True)

                .EndUpdate(True)

                .ResumeLayout()

            End With

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

    ''' <summary>
    ''' Acts only when a data row of the main grid is current: row 0 (header) and -1 (no selection)
    ''' do nothing.
    ''' </summary>
    Friend Sub Cobrar()

        Dim iNumExpediente As Integer
        Dim iNumDocumento As Integer
        Dim sCodigo As String

        Try

            With Me.m_frmMeFormColaTrabajoCobros.GridColaCobros

                If .CurrentCell.RowIndex <> -1 And .CurrentCell.RowIndex <> 0 Then

                    ' CellValue is converted implicitly to Integer; a non-numeric value throws,
                    ' and the error is logged and rethrown.
                    iNumDocumento = .Item(.CurrentCell.RowIndex, ColumnasCol.codigo).CellValue
                    iNumExpediente = .Item(.CurrentCell.RowIndex, ColumnasCol.Colegiado).CellValue
                    sCodigo = .Item(.CurrentCell.RowIndex, ColumnasCol.documento).CellValue

                    Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.WaitCursor

                    ' The message text comes from the resource pool under the key
                    ' TextOperacionNavision.
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextOperacionNavision"))

                    Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.Default

                End If
            End With

        Catch exLog As Generic.Log.LogSavedException

            ' There is no Finally block, so each Catch restores the cursor itself before
            ' rethrowing.
            Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.Default
            Throw exLog

        Catch ex As Exception

            Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

    ''' <summary>
    ''' Same steps as Cobrar, applied to the current row of the minutas grid.
    ''' </summary>
    Friend Sub CobrarMinuta()

        Dim iNumExpediente As Integer
        Dim iNumDocumento As Integer
        Dim sCodigo As String

        Try

            With Me.m_frmMeFormColaTrabajoCobros.GridColaCobrosMinutas

                If .CurrentCell.RowIndex <> -1 And .CurrentCell.RowIndex <> 0 Then

                    iNumDocumento = .Item(.CurrentCell.RowIndex, ColumnasCol.codigo).CellValue
                    iNumExpediente = .Item(.CurrentCell.RowIndex, ColumnasCol.Colegiado).CellValue
                    sCodigo = .Item(.CurrentCell.RowIndex, ColumnasCol.documento).CellValue

                    Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.WaitCursor

                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextOperacionNavision"))

                    Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.Default

                End If
            End With

        Catch exLog As Generic.Log.LogSavedException

            Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.Default
            Throw exLog

        Catch ex As Exception

            Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Opens the document of the current main-grid row, falling back to the first data row when no
    ''' data row is current.
    ''' </summary>
    Friend Sub IraDocumento()

        Dim iNumExpediente As Integer
        Dim iNumDocumento As Integer
        Dim objForm As FormDocumentos



        Try

            With Me.m_frmMeFormColaTrabajoCobros.GridColaCobros

                ' With no records nothing happens, so the fallback below never points at a row
                ' that doesn't exist.
                If .Binder.RecordCount > 0 Then

                    If .CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0 Then

                        ' Moves to row 1, column 0 without starting a cell edit; row 1 is the
                        ' first data row under the header.
                        .CurrentCell.SetCurrentCellNoActivate(1, 0)

                    End If

                    ' The plus one skips the row-header column: id_documento (1) is read from grid
                    ' column 2 and id_expediente (0) from grid column 1.
                    iNumDocumento = .Item(.CurrentCell.RowIndex, ColumnasCol.id_documento + 1).CellValue
                    iNumExpediente = .Item(.CurrentCell.RowIndex, ColumnasCol.id_expediente + 1).CellValue

                    objForm = New FormDocumentos(iNumExpediente, iNumDocumento)

                    ' True is passed as bTieneHijos; displaying the form is left to the FormShow
                    ' subscriber.
                    RaiseEvent FormShow(objForm, (True))

                End If

            End With

        Catch exLog As Generic.Log.LogSavedException

            ' Unlike most methods here, errors end at this point and are shown to the user instead
            ' of being rethrown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Same as IraDocumento, applied to the minutas grid.
    ''' </summary>
    Friend Sub IraDocumentoMinuta()

        Dim iNumExpediente As Integer
        Dim iNumDocumento As Integer
        Dim objForm As FormDocumentos



        Try

            With Me.m_frmMeFormColaTrabajoCobros.GridColaCobrosMinutas

                If .Binder.RecordCount > 0 Then

                    If .CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0 Then

                        .CurrentCell.SetCurrentCellNoActivate(1, 0)

                    End If

                    iNumDocumento = .Item(.CurrentCell.RowIndex, ColumnasCol.id_documento + 1).CellValue
                    iNumExpediente = .Item(.CurrentCell.RowIndex, ColumnasCol.id_expediente + 1).CellValue

                    objForm = New FormDocumentos(iNumExpediente, iNumDocumento)

                    RaiseEvent FormShow(objForm, (True))

                End If

            End With

        Catch exLog As Generic.Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Carga en #dSet del objeto CobrosPendientes, los documentos pendientes de cobro a entidades reales
    ''' </summary>
    Private Sub CargarDataSetColaTrabajoCobros(ByVal dtFechaInicio As Date)

        ' Asks the economic-summary service for pending collections of the current user's
        ' delegation from the given date, in the active UI language.
        Dim objResumenesEconomicos As ResumenesEconomicos

        Try

            objResumenesEconomicos = New ResumenesEconomicos

            m_dSetColaTrabajoCobros = objResumenesEconomicos.dSetDameCobrosPendientes(EstadoDeUsuario.CodigoDelegacion, dtFechaInicio, ResourcesPool.ActualLanguage)

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

#End Region

#Region "metodos eventos"

    Public Sub FormColaTrabajoCobros_Closed()

        Try

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

    ''' <summary>
    ''' Runs for each cell as the main grid paints, so it must be cheap and must not change the
    ''' data.
    ''' </summary>
    Friend Sub GridColaCobros_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)

        Try

            ' Cell buttons are turned on for every cell before any specific styling.
            e.Style.ShowButtons = GridShowButtons.Show

            ' Only the top-left corner cell gets this background colour and image.
            If e.ColIndex = 0 And e.RowIndex = 0 Then
                e.Style.BackColor = Drawing.Color.FromArgb(244, 245, 239)
                e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgPequeArquitecto")
            ElseIf e.RowIndex > 0 And e.ColIndex = 3 Then

                ' Column 3 is Columnas.documento; a row whose document text also appears in the
                ' minutas grid gets a grey background and a different image. ArrayList.Contains
                ' compares strings exactly, case included, by a linear scan on each paint.
                If m_sArrayListMinutas.Contains(Me.m_frmMeFormColaTrabajoCobros.GridColaCobros.Item(e.RowIndex, 3).Text) Then
                    e.Style.BackColor = Drawing.Color.FromArgb(229, 229, 228)
                    e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgPequeEncargante")
                End If

            End If

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub
    ''' <summary>
    ''' Only turns on cell buttons; the minutas grid gets no extra per-cell styling.
    ''' </summary>
    Friend Sub GridColaCobrosMinutas_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)

        Try

            e.Style.ShowButtons = GridShowButtons.Show

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try

    End Sub

    ''' <summary>
    ''' Clicks on the header row or row-header column (index 0) are ignored; otherwise the current
    ''' row's document is opened.
    ''' </summary>
    Friend Sub GridColaCobros_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)

        Try
            Dim iNumExpediente As Integer
            Dim iNumDocumento As Integer
            Dim objForm As FormDocumentos

            With Me.m_frmMeFormColaTrabajoCobros.GridColaCobros

                If .Binder.RecordCount > 0 AndAlso e.RowIndex > 0 And e.ColIndex > 0 Then

                    Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.WaitCursor

                    ' The document is read from the current cell's row, which falls back to the
                    ' first data row when no data row is current.
                    If .CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0 Then

                        .CurrentCell.SetCurrentCellNoActivate(1, 0)

                    End If

                    iNumDocumento = .Item(.CurrentCell.RowIndex, ColumnasCol.id_documento + 1).CellValue
                    iNumExpediente = .Item(.CurrentCell.RowIndex, ColumnasCol.id_expediente + 1).CellValue

                    objForm = New FormDocumentos(iNumExpediente, iNumDocumento)

                    ' The cursor is reset both here and in Finally, so it is restored even when
                    ' FormShow's subscriber throws.
                    RaiseEvent FormShow(objForm, True)

                    Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.Default

                End If
            End With

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        Finally

            Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.Default

        End Try

    End Sub
    ''' <summary>
    ''' Same as GridColaCobros_CellClick, applied to the minutas grid.
    ''' </summary>
    Friend Sub GridColaCobrosMinutas_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)

        Try
            Dim iNumExpediente As Integer
            Dim iNumDocumento As Integer
            Dim objForm As FormDocumentos

            With Me.m_frmMeFormColaTrabajoCobros.GridColaCobrosMinutas

                If .Binder.RecordCount > 0 AndAlso e.RowIndex > 0 And e.ColIndex > 0 Then


                    Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.WaitCursor

                    If .CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0 Then

                        .CurrentCell.SetCurrentCellNoActivate(1, 0)

                    End If

                    iNumDocumento = .Item(.CurrentCell.RowIndex, ColumnasCol.id_documento + 1).CellValue
                    iNumExpediente = .Item(.CurrentCell.RowIndex, ColumnasCol.id_expediente + 1).CellValue

                    objForm = New FormDocumentos(iNumExpediente, iNumDocumento)

                    RaiseEvent FormShow(objForm, True)

                    Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.Default

                End If
            End With

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        Finally

            Me.m_frmMeFormColaTrabajoCobros.Cursor = System.Windows.Forms.Cursors.Default

        End Try

    End Sub

    ''' <summary>
    ''' Sums the importe column (grid column 10) over all data rows and rounds to two decimals; e.g.
    ''' 12.50 and 7.25 give 19.75.
    ''' </summary>
    Private Function sumaimportespendientes() As Double

        Try

            Dim i As Integer
            Dim sum As Double

            With Me.m_frmMeFormColaTrabajoCobros.GridColaCobros

                ' Rows run from 1 to RecordCount because row 0 is the header; with no records the
                ' loop is skipped and 0 is returned.
                For i = 1 To .Binder.RecordCount Step 1
                    sum += .Item(i, Columnas.importe).CellValue
                Next

            End With

            Return Utilities.Round(sum, 2)

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        Finally



        End Try

    End Function

    ''' <summary>
    ''' Same sum over the minutas grid, but reading grid column 11 (Columnas.importe + 1).
    ''' </summary>
    Private Function sumaimportesminutaspendientes() As Double

        Try

            Dim i As Integer
            Dim sum As Double

            With Me.m_frmMeFormColaTrabajoCobros.GridColaCobrosMinutas

                For i = 1 To .Binder.RecordCount Step 1
                    sum += .Item(i, Columnas.importe + 1).CellValue
                Next

            End With

            Return Utilities.Round(sum, 2)

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        Finally



        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the list from scratch on every refresh, so documents gone from the minutas grid
    ''' stop being highlighted in the main grid.
    ''' </summary>
    Private Sub LoadArrayMinutas()

        Try
            Dim i As Integer

            m_sArrayListMinutas = New ArrayList

            With Me.m_frmMeFormColaTrabajoCobros.GridColaCobrosMinutas

                ' Index i counts records from zero while grid rows start at 1 after the header,
                ' hence i + 1; duplicates are stored as they come, which Contains doesn't mind.
                For i = 0 To .Binder.RecordCount - 1
                    m_sArrayListMinutas.Add(Me.m_frmMeFormColaTrabajoCobros.GridColaCobrosMinutas.Item(i + 1, ColumnasCol.documento).Text)
                Next

            End With

        Catch exLog As Generic.Log.LogSavedException

            Throw exLog

        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        Finally

        End Try

    End Sub


#End Region

#Region " Enumerations "
    ''' <summary>
    ''' Column positions used for the main grid; values start at 0 with id_expediente.
    ''' </summary>
    Private Enum Columnas
        id_expediente
        id_documento
        codigo
        documento
        id_colegiado
        Colegiado
        Encargante
        Emprazamento
        id_entidad
        Fecha
        importe

    End Enum

    ''' <summary>
    ''' Same list without Encargante, so from Emprazamento on each value is one lower than in
    ''' Columnas; e.g. importe is 9 here and 10 there.
    ''' </summary>
    Private Enum ColumnasCol
        id_expediente
        id_documento
        codigo
        documento
        id_colegiado
        Colegiado
        Emprazamento
        id_entidad
        Fecha
        importe
    End Enum
#End Region

End Class
