' Wizard panel that lets the user base a valuation either on current surfaces or on surfaces from
' earlier budget documents, chosen by ticking rows in a grid bound to the
' Baremacion_Documentos_Presupuestos_Anteriores table of a dataset supplied by the host. The host
' first calls SetUserChoice, which stores the dataset, appends two string coefficient columns,
' sets the valuation type and binds the grid. Ticking a row fills its coefficients, rebuilds the
' list of selected document ids and recomputes the updated PMb total. GetUserChoice writes either
' those results or fixed defaults back into the shared Hashtable. The host's Previous, Next and
' Finish buttons are driven through the IWizardable events raised from the visibility, radio and
' grid handlers.
Option Explicit On
Option Strict Off
Imports Generic.ServiceComponents.Utilities
Imports SolteVan.EvlaRex.Entidades.Utilidades
Imports Gui
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports System.Data.SqlClient
Imports SolteVan.Entidades.TortafenInstalaciones
Imports SolteVan.Entidades.TortafenUtilidades
Imports Generic.UtilityForms
Imports System.Resources
Imports Generic.Resources
Imports System.ComponentModel
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic
Public Class wizardbaremacion2
    Implements IWizardable, Generic.Resources.IResourceKeys

    ''' <summary>
    ''' InitializeComponent must run first, because SetResourceKeys assigns keys on the
    ''' designer-created labels and radio buttons.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        SetResourceKeys()
    End Sub

#Region "Declaraciones"

#Region "Propiedades y eventos"
    Public Event LaunchMDIAccion() Implements IWizardable.LaunchMDIAccion
    Public Event CancelWizard() Implements IWizardable.CancelWizard
    ''' <summary>
    ''' Dataset taken from the host's "DATOSTECNICOS" entry; its previous-budget table is bound to
    ''' the grid and read by ordinal through the column enum.
    ''' </summary>
    Private m_dSetDatosTecnicos As DataSet
    ''' <summary>
    ''' Distinct id_documento values of ticked rows, rebuilt from scratch by
    ''' CompruebaDocumentosSeleccionados and handed out as DOCUMENTO_MODIFICAR; its count decides
    ''' whether Finish is enabled.
    ''' </summary>
    Private m_iArraylistDocumentos As ArrayList
    ''' <summary>
    ''' Entry date of the last ticked row in table order, or the current time when no row is ticked.
    ''' </summary>
    Private m_dtFechaEntradaDoc As DateTime
    ''' <summary>
    ''' Sum of mc_positivo over ticked rows, with null values counted as 0.
    ''' </summary>
    Private m_dSumaMc As Double
    ''' <summary>
    ''' Sum of each ticked row's PMb brought to current values; the formula is in
    ''' DameDatosDocumentosSeleccionados.
    ''' </summary>
    Private m_dSumaPMbActualizado As Double
    ''' <summary>
    ''' Module id and module value of the last ticked row, or 0 when none is ticked.
    ''' </summary>
    Private m_iIdModulo As Integer
    Private m_dModulo As Double
    ''' <summary>
    ''' ca and ca_anual of the last ticked row; DameDatosDocumentosSeleccionados does not reset
    ''' them, so they keep earlier values when nothing is ticked.
    ''' </summary>
    Private m_dCa As Double
    Private m_dCaAnual As Double
    ''' <summary>
    ''' Set from TIPO_BAREMACION: Direccion shows the coefficient columns and the PMb box, while
    ''' ReformadoBasico and ReformadoEjecucion allow only one ticked document.
    ''' </summary>
    Private m_iTipoBaremacion As Utilidades.TipoBaremacion
    Private m_blanzarEvento As Boolean
    ''' <summary>
    ''' Monetary display format shared by the grid amount and coefficient columns and the PMb text
    ''' box.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA_EDICION As String = "#,##0.00"
#End Region

#Region "Enumeraciones"
    ''' <summary>
    ''' Ordinals of the bound table's columns, used directly as DataRow item indexes and, plus one,
    ''' as grid column indexes, so the order must match the table. The last two are the columns
    ''' SetUserChoice appends, so the table must arrive with exactly eighteen columns for them to
    ''' land at ordinals 18 and 19.
    ''' </summary>
    Private Enum iColumnasDocumentosPresupuestosAnteriores
        id_expediente
        Expediente_Codigo
        id_documento
        fecha_entrada
        fecha_visado
        id_tipo_baremacion
        mc_positivo
        mc_negativo
        mc_aplicacion
        id_modulo
        Modulo
        ca
        ca_anual
        PMb
        Pmb_Entrada
        Pmb_Aplicacion
        C
        seleccion
        CoeficienteCa
        CoeficienteCAAnual
    End Enum
    ''' <summary>
    ''' Widths handed to SetColWidth for the visible grid columns.
    ''' </summary>
    Private Enum iColumnasDocumentosPresupuestosAnterioresWidth
        Expediente_Codigo = 80
        id_documento = 40
        mc_positivo = 80
        modulo = 80
        Pmb = 100
        Pem = 100
        Fecha_Entrada = 85
        Seleccion = 20
    End Enum

    ''' <summary>
    ''' Slot indexes of the two-element array returned by CalcularCoeficientesActualizacion.
    ''' </summary>
    Private Enum CoefAct
        Ca = 0
        CaAnual = 1
    End Enum
#End Region

#End Region

#Region "Metodos"
    ''' <summary>
    ''' On show the host gets Previous on and Next and Finish off; on hide all three are turned on.
    ''' Finish is then overridden by the radio choice, so with previous documents chosen it stays
    ''' off until a tick in the grid enables it.
    ''' </summary>
    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
            If Me.Visible = True Then
                RaiseEvent EnablePrevious()
                RaiseEvent DisableNext()
                RaiseEvent DisableFinish()
            Else
                RaiseEvent EnablePrevious()
                RaiseEvent EnableNext()
                RaiseEvent EnableFinish()
            End If

            If radioSuperficiesActuales.Checked Then
                RaiseEvent EnableFinish()
            ElseIf radioSuperficiesAnteriores.Checked Then
                RaiseEvent DisableFinish()
            End If

        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Both radio handlers run the same code: toggling one radio fires CheckedChanged on both, and
    ''' the logic only reads the current Checked states, so running it twice gives the same result.
    ''' </summary>
    Private Sub radioSuperficiesActuales_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioSuperficiesActuales.CheckedChanged
        Try
            If radioSuperficiesActuales.Checked Then
                GridPresupuestosAnteriores.Visible = False
                RaiseEvent EnableFinish()
            End If

            ' Choosing previous documents shows the grid and rebuilds the selected-id list, so
            ' Finish reflects ticks already stored in the data; for example one row with seleccion
            ' = 1 enables Finish, none disables it.
            If radioSuperficiesAnteriores.Checked Then
                GridPresupuestosAnteriores.Visible = True
                CompruebaDocumentosSeleccionados()
                If m_iArraylistDocumentos.Count > 0 Then
                    RaiseEvent EnableFinish()
                Else
                    RaiseEvent DisableFinish()
                End If
            End If
        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same logic as radioSuperficiesActuales_CheckedChanged; keep the two in step when changing
    ''' either.
    ''' </summary>
    Private Sub radioSuperficiesAnteriores_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioSuperficiesAnteriores.CheckedChanged
        Try
            If radioSuperficiesActuales.Checked Then
                GridPresupuestosAnteriores.Visible = False

                RaiseEvent EnableFinish()
            End If

            If radioSuperficiesAnteriores.Checked Then
                GridPresupuestosAnteriores.Visible = True

                CompruebaDocumentosSeleccionados()
                If m_iArraylistDocumentos.Count > 0 Then
                    RaiseEvent EnableFinish()
                Else
                    RaiseEvent DisableFinish()
                End If
            End If
        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs whenever the grid's current cell moves, with the recalculation done only when it lands
    ''' in the selection column. Unlike the other handlers, failures are rethrown as
    ''' LogSavedException to the caller that raised the event instead of being shown here.
    ''' </summary>
    Private Sub GridDocumentosPresupuestosAnteriores_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPresupuestosAnteriores.CurrentCellChanged
        Dim oGridCurrentCell As GridCurrentCell
        ' Two slots indexed by CoefAct, replaced by the array CalcularCoeficientesActualizacion
        ' returns.
        Dim dCoefActualizacionAnterior(1) As Object
        Try
            oGridCurrentCell = GridPresupuestosAnteriores.CurrentCell

            Dim iContadorSeleccionados As Integer
            Dim iFila As Integer = GridPresupuestosAnteriores.CurrentCell.RowIndex

            ' Grid column indexes are the table ordinal plus one, hence the +1 on every grid
            ' access in this class.
            If oGridCurrentCell.ColIndex = iColumnasDocumentosPresupuestosAnteriores.seleccion + 1 Then
                'LIMPIAMOS COEFICIENTE DE FECHAS ANTERIORES
                If GridPresupuestosAnteriores(oGridCurrentCell.RowIndex, iColumnasDocumentosPresupuestosAnteriores.seleccion + 1).CellValue = 1 Then
                    dCoefActualizacionAnterior = CalcularCoeficientesActualizacion(GridPresupuestosAnteriores(oGridCurrentCell.RowIndex, iColumnasDocumentosPresupuestosAnteriores.fecha_entrada + 1).CellValue)
                    GridPresupuestosAnteriores(oGridCurrentCell.RowIndex, iColumnasDocumentosPresupuestosAnteriores.CoeficienteCa + 1).CellValue = Round(CDbl(dCoefActualizacionAnterior(CoefAct.Ca)), 2)
                    GridPresupuestosAnteriores(oGridCurrentCell.RowIndex, iColumnasDocumentosPresupuestosAnteriores.CoeficienteCAAnual + 1).CellValue = Round(CDbl(dCoefActualizacionAnterior(CoefAct.CaAnual)), 2)
                Else
                    dCoefActualizacionAnterior(CoefAct.Ca) = ""
                    dCoefActualizacionAnterior(CoefAct.CaAnual) = ""
                    GridPresupuestosAnteriores(oGridCurrentCell.RowIndex, iColumnasDocumentosPresupuestosAnteriores.CoeficienteCa + 1).Text = ""
                    GridPresupuestosAnteriores(oGridCurrentCell.RowIndex, iColumnasDocumentosPresupuestosAnteriores.CoeficienteCAAnual + 1).Text = ""
                End If

                ' For the two reform types only one document may be ticked: every other ticked row
                ' whose id_documento differs from the current row is unticked, so rows sharing the
                ' current id stay ticked. Unticked rows keep whatever coefficients they had. Grid
                ' record rows run from 1 to RecordCount.
                If m_iTipoBaremacion = Utilidades.TipoBaremacion.ReformadoBasico Or m_iTipoBaremacion = Utilidades.TipoBaremacion.ReformadoEjecucion Then
                    For iContadorSeleccionados = 1 To GridPresupuestosAnteriores.Binder.RecordCount
                        If GridPresupuestosAnteriores(iContadorSeleccionados, iColumnasDocumentosPresupuestosAnteriores.seleccion + 1).CellValue = 1 AndAlso Not GridPresupuestosAnteriores(iFila, iColumnasDocumentosPresupuestosAnteriores.id_documento + 1).CellValue = GridPresupuestosAnteriores(iContadorSeleccionados, iColumnasDocumentosPresupuestosAnteriores.id_documento + 1).CellValue Then
                            'SI NO ES EL MISMO DOCUMENTO DESMARCAMOS TODOS LOS DOCUMENTOS EXCEPTO EL ULTIMO MARCADO
                            GridPresupuestosAnteriores(iContadorSeleccionados, iColumnasDocumentosPresupuestosAnteriores.seleccion + 1).CellValue = 0
                        End If
                    Next
                End If
                GridPresupuestosAnteriores(iFila, iColumnasDocumentosPresupuestosAnteriores.id_documento + 1).CellValue = GridPresupuestosAnteriores(iFila, iColumnasDocumentosPresupuestosAnteriores.id_documento + 1).CellValue
                ' The id list drives the Finish state below, and the totals need the coefficient
                ' cells filled just above, so both helpers run after those writes.
                CompruebaDocumentosSeleccionados()
                DameDatosDocumentosSeleccionados()
                ' Shows the updated PMb total rounded to two decimals in the monetary format.
                textboxPmbActual.Text = Round(m_dSumaPMbActualizado, 2, FORMATO_GRID_CELDA_MONETARIA_EDICION)
            End If
            ' Evaluated on every cell move, not only on clicks in the selection column.
            If m_iArraylistDocumentos.Count > 0 Then
                RaiseEvent EnableFinish()
            Else
                RaiseEvent DisableFinish()
            End If

        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Binds the previous-budget table to the grid and configures it so that only the selection
    ''' column can be edited, the display columns ignore clicks and amounts and coefficients use the
    ''' monetary format. Needs the dataset and valuation type already stored by SetUserChoice.
    ''' </summary>
    Private Sub RellenarGridPresupuestosAnteriores()
        Try
            With Me.GridPresupuestosAnteriores
                .ChangeDisplayMode(DisplayModes.Edit)
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False
                .Bind(m_dSetDatosTecnicos.Tables("Baremacion_Documentos_Presupuestos_Anteriores"))

                ' Cell types and styles take the zero-based ordinals of Binder.InternalColumns,
                ' whereas SetColHidden and SetColWidth below take grid indexes, the ordinal plus
                ' one.
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.id_expediente, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.id_documento, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.mc_positivo, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.fecha_entrada, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.PMb, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(iColumnasDocumentosPresupuestosAnteriores.seleccion, WinDataGrid.CellTypes.CheckBox)

                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.id_expediente).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.id_documento).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.mc_positivo).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.PMb).StyleInfo.Clickable = False
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.fecha_entrada).StyleInfo.Clickable = False

                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.seleccion).StyleInfo.Clickable = True
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.seleccion).StyleInfo.ReadOnly = False
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.PMb).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.mc_positivo).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.mc_negativo).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.CoeficienteCa).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .Binder.InternalColumns(iColumnasDocumentosPresupuestosAnteriores.CoeficienteCAAnual).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION

                ' Hides every bound column and then reveals the wanted ones, so a new table column
                ' stays hidden unless it is unhidden here.
                .SetColHidden(1, .Binder.InternalColumns.Count, True)

                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.Expediente_Codigo + 1, iColumnasDocumentosPresupuestosAnteriores.Expediente_Codigo + 1, False)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.id_documento + 1, iColumnasDocumentosPresupuestosAnteriores.id_documento + 1, False)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.mc_positivo + 1, iColumnasDocumentosPresupuestosAnteriores.mc_positivo + 1, False)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.Modulo + 1, iColumnasDocumentosPresupuestosAnteriores.Modulo + 1, False)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.PMb + 1, iColumnasDocumentosPresupuestosAnteriores.PMb + 1, False)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.fecha_entrada + 1, iColumnasDocumentosPresupuestosAnteriores.fecha_entrada + 1, False)
                .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.seleccion + 1, iColumnasDocumentosPresupuestosAnteriores.seleccion + 1, False)

                ' Direccion shows the computed coefficient columns; every other type shows the
                ' stored ca and ca_anual columns instead.
                If m_iTipoBaremacion = Utilidades.TipoBaremacion.Direccion Then
                    .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.CoeficienteCa + 1, iColumnasDocumentosPresupuestosAnteriores.CoeficienteCa + 1, False)
                    .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.CoeficienteCAAnual + 1, iColumnasDocumentosPresupuestosAnteriores.CoeficienteCAAnual + 1, False)
                Else
                    .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.ca + 1, iColumnasDocumentosPresupuestosAnteriores.ca + 1, False)
                    .SetColHidden(iColumnasDocumentosPresupuestosAnteriores.ca_anual + 1, iColumnasDocumentosPresupuestosAnteriores.ca_anual + 1, False)
                End If

                'Anchuras columnas
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.Expediente_Codigo + 1, iColumnasDocumentosPresupuestosAnteriores.Expediente_Codigo + 1, iColumnasDocumentosPresupuestosAnterioresWidth.Expediente_Codigo)
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.id_documento + 1, iColumnasDocumentosPresupuestosAnteriores.id_documento + 1, iColumnasDocumentosPresupuestosAnterioresWidth.id_documento)
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.mc_positivo + 1, iColumnasDocumentosPresupuestosAnteriores.mc_positivo + 1, iColumnasDocumentosPresupuestosAnterioresWidth.mc_positivo)
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.PMb + 1, iColumnasDocumentosPresupuestosAnteriores.PMb + 1, iColumnasDocumentosPresupuestosAnterioresWidth.Pmb)
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.fecha_entrada + 1, iColumnasDocumentosPresupuestosAnteriores.fecha_entrada + 1, iColumnasDocumentosPresupuestosAnterioresWidth.Fecha_Entrada)
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.Modulo + 1, iColumnasDocumentosPresupuestosAnteriores.Modulo + 1, iColumnasDocumentosPresupuestosAnterioresWidth.modulo)
                .SetColWidth(iColumnasDocumentosPresupuestosAnteriores.seleccion + 1, iColumnasDocumentosPresupuestosAnteriores.seleccion + 1, iColumnasDocumentosPresupuestosAnterioresWidth.Seleccion)
                .BorderStyle = BorderStyle.FixedSingle
                .ShowHandCursor = False
                ' Applies the resource texts to the grid through the shared ResourcesPool manager.
                .ChangeLanguage(ResourcesPool.Manager)

            End With

        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the totals from the ticked rows of the bound table: sums restart at zero and the
    ''' single-value fields are taken from the last ticked row in table order. A row counts as
    ''' ticked when seleccion is non-null and equals 1.
    ''' </summary>
    Private Sub DameDatosDocumentosSeleccionados()
        Dim dTable As Data.DataTable
        Try
            m_dSumaMc = 0
            m_dtFechaEntradaDoc = Now
            m_iIdModulo = 0
            m_dModulo = 0
            m_dSumaPMbActualizado = 0

            Dim iContador As Integer
            dTable = Me.m_dSetDatosTecnicos.Tables("Baremacion_Documentos_Presupuestos_Anteriores")
            For iContador = 0 To dTable.Rows.Count - 1
                If Not IsDBNull(dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.seleccion)) Then
                    If dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.seleccion) = 1 Then
                        ' IsNull returns a string, which Option Strict Off converts back to Double
                        ' for the addition; a null mc_positivo adds 0.
                        m_dSumaMc += IsNull(dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.mc_positivo), 0)
                        m_dtFechaEntradaDoc = dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.fecha_entrada)
                        m_iIdModulo = dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.id_modulo)
                        m_dModulo = dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.Modulo)
                        ' Per row: mc_positivo × Modulo ÷ CoeficienteCa × CoeficienteCaAnual,
                        ' rounded to two decimals; e.g. 100 × 500 ÷ 1.25 × 1.50 = 60000.00. The
                        ' coefficients are read from grid row iContador + 1, so grid row order
                        ' must match table row order, and each ticked row needs numeric
                        ' coefficient cells, which are filled when its box is ticked; a blank cell
                        ' makes CDbl fail and the call ends in LogSavedException.
                        m_dSumaPMbActualizado += Round(IsNull(dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.mc_positivo), 0) * IsNull(dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.Modulo), 0) / CDbl(GridPresupuestosAnteriores(iContador + 1, iColumnasDocumentosPresupuestosAnteriores.CoeficienteCa + 1).CellValue) * CDbl(GridPresupuestosAnteriores(iContador + 1, iColumnasDocumentosPresupuestosAnteriores.CoeficienteCAAnual + 1).CellValue), 2)

                        m_dCa = dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.ca)
                        m_dCaAnual = dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.ca_anual)
                    End If
                End If
            Next iContador
            dTable = Nothing

        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds m_iArraylistDocumentos from the ticked rows, adding each id_documento once even
    ''' when several rows share it. A new empty list is created before the dataset check, so with no
    ''' dataset the result is an empty list rather than Nothing.
    ''' </summary>
    Private Sub CompruebaDocumentosSeleccionados()
        Dim dTable As Data.DataTable
        Try
            'creamos arraylist que almacena los documentos
            m_iArraylistDocumentos = New ArrayList
            If Not m_dSetDatosTecnicos Is Nothing Then
                Dim iContador As Integer
                dTable = Me.m_dSetDatosTecnicos.Tables("Baremacion_Documentos_Presupuestos_Anteriores")
                For iContador = 0 To dTable.Rows.Count - 1
                    If Not IsDBNull(dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.seleccion)) Then
                        If dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.seleccion) = 1 Then
                            If Not m_iArraylistDocumentos.Contains(dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.id_documento)) Then
                                m_iArraylistDocumentos.Add(dTable.Rows(iContador).Item(iColumnasDocumentosPresupuestosAnteriores.id_documento))
                            End If
                        End If
                    End If
                Next iContador
                dTable = Nothing
            End If

        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Puts the document code and PMb boxes into view mode and hides the PMb label and box for
    ''' every type except Direccion, so m_iTipoBaremacion must be set before this runs.
    ''' </summary>
    Private Sub ModoEdicion()
        Try
            Me.SuspendLayout()

            textboxDocumentoCodigo.ChangeDisplayMode(DisplayModes.View)
            textboxPmbActual.ChangeDisplayMode(DisplayModes.View)

            If m_iTipoBaremacion <> Utilidades.TipoBaremacion.Direccion Then
                Me.LabelPmbActual.Visible = False
                Me.textboxPmbActual.Visible = False
            End If

            Me.ResumeLayout()

        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the whole control to view mode, with layout suspended during the change.
    ''' </summary>
    Private Sub ModoConsulta()
        Try
            Me.SuspendLayout()

            ChangeDisplayMode(DisplayModes.View)

            Me.ResumeLayout()

        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the CoefAct-indexed coefficients for a row's entry date. The Ca slot holds the
    ''' direction coefficient for dtFecha, or for the current moment when dtFecha's year is later
    ''' than the current year. The CaAnual slot holds the vigente coefficient for the current moment
    ''' in both branches.
    ''' </summary>
    Private Function CalcularCoeficientesActualizacion(ByVal dtFecha As Date) As Object()
        Dim oBaremacion As BaremacionEdificacion
        Dim dCaDireccion, dCa As Double
        Dim dCoeficientes(1) As Object

        Try
            oBaremacion = New BaremacionEdificacion

            If dtFecha.Year > Now.Year Then
                dCaDireccion = oBaremacion.dCalcula_CoefActualizacionDireccion(Now)
            Else
                dCaDireccion = oBaremacion.dCalcula_CoefActualizacionDireccion(dtFecha)
            End If

            If dtFecha.Year > Now.Year Then
                dCa = oBaremacion.dCalcula_CoefActualizacionVigente(Now)
            Else
                dCa = oBaremacion.dCalcula_CoefActualizacionVigente(Now)
            End If

            dCoeficientes(CoefAct.Ca) = dCaDireccion
            dCoeficientes(CoefAct.CaAnual) = dCa

            Return dCoeficientes

        Catch LogEx As Generic.Log.LogSavedException
            Throw LogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oBaremacion = Nothing
        End Try
    End Function

    ''' <summary>
    ''' DBNull-to-default helper: returns the value, or ValorSiEsNulo when it is DBNull, both as
    ''' String, so numeric callers rely on Option Strict Off to convert back. A failure is shown to
    ''' the user and the result is then Nothing.
    ''' </summary>
    Private Function IsNull(ByVal objeto As Object, ByVal ValorSiEsNulo As String) As String
        Try
            If Not IsDBNull(objeto) Then
                IsNull = objeto
            Else
                IsNull = ValorSiEsNulo
            End If

        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Function
#End Region
#Region "Coordinacion UCs"
    ''' <summary>
    ''' Cambio visibilidad del control.
    ''' </summary>
    ''' <param name="bVisible"></param>
    ''' <remarks></remarks>
    Public Function ChangeVisibility(ByVal bVisible As Boolean) Implements IWizardable.ChangeVisibility
        ' Showing or hiding fires VisibleChanged, which resets the host's navigation buttons.
        Try
            If bVisible Then
                Me.Show()
            Else
                Me.Hide()
            End If

        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    ''' <summary>
    ''' No panel index is assigned and hChoices is not read, so the result is the Integer default 0.
    ''' </summary>
    Public Function GetNextPanel(ByVal hChoices As Hashtable) As Integer Implements IWizardable.GetNextPanel
        Dim iNextPanel As Integer
        Try
        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
        Return iNextPanel
    End Function

    Public Function GetPreviousPanel() As Integer Implements IWizardable.GetPreviousPanel
        Dim iPrevPanel As Integer

        Try
            ' Back leads to panel 1.
            iPrevPanel = 1

        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

        Return iPrevPanel
    End Function

    Public Function GetName() As String Implements IWizardable.GetName
        Dim sName As String

        Try
            ' Panel title comes from the same resource key used by the previous-documents radio
            ' button.
            sName = ResourcesPool.GetString("TextBaremacionSuperficiesDocumentosAnteriores")
        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

        Return sName
    End Function

    ''' <summary>
    ''' Verifica si se cumplen las condiciones necesarias para avanzar al laguiente panel.
    ''' </summary>    
    ''' <remarks></remarks>
    Public Function ComprobarDatos() As Boolean Implements IWizardable.ComprobarDatos
        ' Accepts unconditionally; Finish is gated through EnableFinish and DisableFinish instead.
        Try
            Return True
        Catch LogEx As Log.LogSavedException
            Throw LogEx

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Writes the panel result into hChoices. With previous documents chosen it recomputes the
    ''' totals and id list and stores them, with Ca_Entrada getting the same ca_anual value as
    ''' Ca_Anual. Otherwise it stores neutral defaults: Id_Modulo -1, zero sums, coefficients 1 and
    ''' DOCUMENTO_MODIFICAR as the integer 0 instead of a list, so readers of that key must accept
    ''' both.
    ''' </summary>
    Public Function GetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.GetUserChoice
        Try
            If Me.radioSuperficiesAnteriores.Checked Then
                DameDatosDocumentosSeleccionados()
                CompruebaDocumentosSeleccionados()
                hChoices.Item("Fecha_Entrada_Doc") = m_dtFechaEntradaDoc
                hChoices.Item("SUMA_MC") = m_dSumaMc
                hChoices.Item("Id_Modulo") = m_iIdModulo
                hChoices.Item("Modulo") = m_dModulo
                hChoices.Item("Pmb_Actual") = m_dSumaPMbActualizado
                hChoices.Item("DOCUMENTO_MODIFICAR") = m_iArraylistDocumentos
                hChoices.Item("Ca") = m_dCa
                hChoices.Item("Ca_Anual") = m_dCaAnual
                hChoices.Item("Ca_Entrada") = m_dCaAnual
            Else
                hChoices.Item("Fecha_Entrada_Doc") = Now
                hChoices.Item("SUMA_MC") = 0
                hChoices.Item("Id_Modulo") = -1
                hChoices.Item("Modulo") = 0
                hChoices.Item("Pmb_Actual") = 0
                hChoices.Item("DOCUMENTO_MODIFICAR") = 0
                hChoices.Item("Ca_Anual") = 1
                hChoices.Item("Ca_Entrada") = 1
                hChoices.Item("Ca") = 1

            End If
        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function

    Public Function SetUserChoice(ByVal hChoices As Hashtable) As Object Implements IWizardable.SetUserChoice
        Try
            ' Entry point from the host, needed before any other use of the panel; the coefficient
            ' columns are added as String so their cells can be left blank.
            Me.m_dSetDatosTecnicos = hChoices("DATOSTECNICOS")
            ' An empty expression makes these plain data columns; the Contains checks keep a
            ' second call with the same dataset from adding a duplicate name, which
            ' DataColumnCollection rejects.
            If Not m_dSetDatosTecnicos.Tables("Baremacion_Documentos_Presupuestos_Anteriores").Columns.Contains("CoeficienteCa") Then
                m_dSetDatosTecnicos.Tables("Baremacion_Documentos_Presupuestos_Anteriores").Columns.Add("CoeficienteCa", System.Type.GetType("System.String"), "")
            End If
            If Not m_dSetDatosTecnicos.Tables("Baremacion_Documentos_Presupuestos_Anteriores").Columns.Contains("CoeficienteCaAnual") Then
                m_dSetDatosTecnicos.Tables("Baremacion_Documentos_Presupuestos_Anteriores").Columns.Add("CoeficienteCaAnual", System.Type.GetType("System.String"), "")
            End If
            ' The document code box is filled only when the host supplies that key.
            If hChoices.ContainsKey("DATOSTECNICOSEXPEDIENTECODIGO") Then
                Me.textboxDocumentoCodigo.Text = hChoices.Item("DATOSTECNICOSEXPEDIENTECODIGO")
            End If

            ' Checking the radio fires both CheckedChanged handlers at once, before the grid is
            ' bound, so the selected-id list and Finish state already reflect the data.
            radioSuperficiesAnteriores.Checked = True
            ' Assigned before ModoEdicion and RellenarGridPresupuestosAnteriores because both
            ' branch on it.
            m_iTipoBaremacion = hChoices("TIPO_BAREMACION")
            Me.ModoEdicion()

            RellenarGridPresupuestosAnteriores()
        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function


#Region "Coordinacion UCs Wizards"

    ''' <summary>
    ''' Raised so the host wizard can switch its Next, Previous and Finish buttons.
    ''' </summary>
    Public Event DisableNext() Implements IWizardable.DisableNext

    Public Event DisablePrevious() Implements IWizardable.DisablePrevious

    Public Event EnableNext() Implements IWizardable.EnableNext

    Public Event EnablePrevious() Implements IWizardable.EnablePrevious

    Public Event DisableFinish() Implements IWizardable.DisableFinish

    Public Event EnableFinish() Implements IWizardable.EnableFinish

    Public Event GoToPanel(ByVal iPanel As Integer) Implements IWizardable.GoToPanel
#End Region

#End Region
#Region "Gestion de recursos"
    ''' <summary>
    ''' Assigns resource keys to the control and its labels; the visible texts are looked up from
    ''' the resource pool by these keys.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            ' Set Text keys
            ResourceKeyForText = "TextDatosTecnicosEdificacion"

            Me.labelDocumentoCodigo.ResourceKeyForText = "TextDocumento"
            Me.radioSuperficiesActuales.ResourceKeyForText = "TextBaremacionSuperficiesActuales"
            Me.radioSuperficiesAnteriores.ResourceKeyForText = "TextBaremacionSuperficiesDocumentosAnteriores"
            Me.LabelPmbActual.ResourceKeyForText = "TextPmbActual"
            Me.labelDocumentosModificar.ResourceKeyForText = "TextBaremacionSuperficiesDocumentosAnteriores"

        Catch LogEx As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the language change straight to the base implementation.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        MyBase.ChangeLanguage(oMultiLanguage)
    End Sub
#End Region
End Class
