' Drives the workflow administration form: it loads either the documents outside the workflow or
' those inside it between two dates, shows them in a read-only grid, and lets the user reinsert,
' take out or open the selected documents through a context menu. Control runs from form load or
' the Refrescar menu into Refrescar, which first fetches a DataSet through AdminWorkflow
' (CargaDatos) and then rebuilds the grid from it (RellenarDataGridDocs). The radio buttons decide
' which list is fetched and which menu actions apply, and m_bFormLoad keeps their handlers idle
' until loading is done. Every method logs unexpected errors remotely and rethrows them as
' LogSavedException.
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Workflow
Imports Generic.Log.Client
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Resources
Imports Syncfusion.Windows.Forms.Grid

Public Class FormAdminWorkFlowCode




#Region " CLASS FIELD "

    ''' <summary>
    ''' Raised once for each selected row when the user picks "go to document", carrying a new
    ''' FormDocumentos for the listener to show.
    ''' </summary>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' The form whose controls this class reads and drives; it is set once in the constructor.
    ''' </summary>
    Private m_frmAdminWorkFlow As FormAdminWorkFlow
    Private m_adminWorkflow As AdminWorkflow
    ''' <summary>
    ''' Holds the last DataSet fetched by CargaDatos. RellenarDataGridDocs reads its table by name,
    ''' so CargaDatos must run first.
    ''' </summary>
    Dim m_dsetDocs As DataSet
    ''' <summary>
    ''' Stays False until FormAdminWorkFlow_Load finishes, so the radio handlers skip their work
    ''' while the form is still loading.
    ''' </summary>
    Dim m_bFormLoad As Boolean
    ''' <summary>
    ''' The number of days added to the start date picker to get the end date picker, read from the
    ''' app settings at load.
    ''' </summary>
    Private m_Intervalo_Dias_Comprobar_Docs_En_Workflow As Integer

#End Region

#Region "INITIALITZATION"
    ' Constructors ------
    Friend Sub New(ByVal frmAdminWorkFlow As FormAdminWorkFlow)

        ' Every method follows the same error pattern. A LogSavedException is passed on unchanged
        ' because it has already been logged. Any other exception is written to the remote log and
        ' replaced by a LogSavedException, so callers higher up do not log it a second time.
        Try
            m_frmAdminWorkFlow = frmAdminWorkFlow
            m_adminWorkflow = New AdminWorkflow
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Builds the grid's context menu. It must run before any grid click or radio change, because
    ''' those handlers read the WinMenu* items it stores on the form.
    ''' </summary>
    Friend Sub InitWXPContextMenu()
        Try


            m_frmAdminWorkFlow.WXPcontextMenuGroup = New Gui.Forms.WinXPContextMenuGroup
            'language of context menus
            Dim wXPcontextMenu As New Gui.Forms.WinXPContextMenu
            ' Menu captions are looked up as resource keys under "TextGeneral", so the keys below
            ' are resource names, not literal text.
            wXPcontextMenu.ResourceKeyForText = "TextGeneral"

            'ContextMenu: file Menu 
            m_frmAdminWorkFlow.WinMenuIrADoc = wXPcontextMenu.AddMenuItem("TextIrADocumento", _
                                                                         New System.EventHandler(AddressOf MenuIrADocumento))
            ' The three actions on documents start disabled and are enabled only by
            ' ShowMenuOption, after the user clicks a data row. Refrescar has no such guard.
            m_frmAdminWorkFlow.WinMenuIrADoc.Enabled = False
            m_frmAdminWorkFlow.WinMenuReinsertar = wXPcontextMenu.AddMenuItem("TextReinsertarDocumento", _
                                                                             New System.EventHandler(AddressOf MenuReinsertarDocumento))
            m_frmAdminWorkFlow.WinMenuReinsertar.Enabled = False
            m_frmAdminWorkFlow.WinMenuSacar = wXPcontextMenu.AddMenuItem("TextSacarDocumento", _
                                                                         New System.EventHandler(AddressOf MenuSacarDocumento))
            m_frmAdminWorkFlow.WinMenuSacar.Enabled = False


            m_frmAdminWorkFlow.WinMenuRefrescar = wXPcontextMenu.AddMenuItem("TextRefrescar", _
                                                                       New System.EventHandler(AddressOf MenuRefrescar))
            m_frmAdminWorkFlow.WXPcontextMenuGroup.AddContextMenu(wXPcontextMenu)


        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception
            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "MENUS"

    ''' <summary>
    ''' Walks every data row of the bound table and, for each selection range that contains the row,
    ''' opens a FormDocumentos built from table columns 7 and 8. Those columns are hidden in the
    ''' grid but kept for this lookup.
    ''' </summary>
    Private Sub MenuIrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim pAppDirector As Integer
            Dim pIdVersion As Integer
            Dim dset As DataSet = m_frmAdminWorkFlow.WinDataGridDocs.DataSource
            Dim dtable As String = m_frmAdminWorkFlow.WinDataGridDocs.DataMember
            Dim frmDocs As FormDocumentos

            ' Grid rows are numbered from 1, because row 0 is the header, while table rows start
            ' at 0. For example, grid row 3 reads table row 2, which is why the index is i - 1.
            For i As Integer = 1 To dset.Tables(dtable).Rows.Count

                For Each range As GridRangeInfo In m_frmAdminWorkFlow.WinDataGridDocs.Selections.Ranges
                    If range.Contains(GridRangeInfo.Row(i)) Then
                        pAppDirector = dset.Tables(dtable).Rows(i - 1).Item(7)
                        pIdVersion = dset.Tables(dtable).Rows(i - 1).Item(8)
                        frmDocs = New FormDocumentos(pAppDirector, pIdVersion)
                        RaiseEvent FormShow(frmDocs, True)
                    End If
                Next

            Next

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub


    ''' <summary>
    ''' Clears the selection before reloading, so that no range points at rows of the old data.
    ''' </summary>
    Friend Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_frmAdminWorkFlow.WinDataGridDocs.Selections.Clear()
            Refrescar()

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub MenuReinsertarDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Passes 1 to reinsert the selected documents into the workflow. MenuSacarDocumento
            ' passes 0 to take them out. The selection is cleared after the reload that
            ' ActualizaDocsEnWorkFlow performs.
            ActualizaDocsEnWorkFlow(1)
            m_frmAdminWorkFlow.WinDataGridDocs.Selections.Clear()
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub MenuSacarDocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ActualizaDocsEnWorkFlow(0)
            m_frmAdminWorkFlow.WinDataGridDocs.Selections.Clear()

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub


#End Region

#Region "FORM LOAD"

    ''' <summary>
    ''' Sets the radio button before m_bFormLoad becomes True, so its CheckedChanged handler does
    ''' nothing here. The first load therefore always shows the documents outside the workflow.
    ''' </summary>
    Friend Sub FormAdminWorkFlow_Load()
        Try
            m_frmAdminWorkFlow.WinRadioDocsFueraDeProceso.Checked = True
            ' The setting is a string that is converted to Integer implicitly. A value that is not
            ' numeric throws, and the error is logged like any other.
            m_Intervalo_Dias_Comprobar_Docs_En_Workflow = System.Configuration.ConfigurationSettings.AppSettings("Intervalo_Dias_Comprobar_Docs_En_Workflow")
            Refrescar()
            ' The date range applies only to the documents inside the workflow, so the pickers and
            ' their labels stay hidden until that radio button is chosen.
            m_frmAdminWorkFlow.WinDateTimePickerFechaEntradaII.Enabled = False
            m_frmAdminWorkFlow.WinDateTimePickerFechaEntradaII.Visible = False
            m_frmAdminWorkFlow.WinDateTimePickerFechaEntradaI.Visible = False
            m_frmAdminWorkFlow.LabelFechaFinal.Visible = False
            m_frmAdminWorkFlow.LabelFechaInicial.Visible = False
            m_bFormLoad = True

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub


#End Region

#Region "WINCONTROLS"

    ''' <summary>
    ''' Switching lists only resets the menus and the selection and shows the date range. It does
    ''' not reload the data: the grid keeps its old rows until Refrescar runs.
    ''' </summary>
    Friend Sub WinRadioDocsEnProceso_CheckedChanged()
        Try
            If m_frmAdminWorkFlow.WinRadioDocsEnProceso.Checked And m_bFormLoad Then
                m_frmAdminWorkFlow.WinMenuReinsertar.Enabled = False
                m_frmAdminWorkFlow.WinMenuSacar.Enabled = False
                m_frmAdminWorkFlow.WinMenuIrADoc.Enabled = False
                m_frmAdminWorkFlow.WinDataGridDocs.Selections.Clear()

                m_frmAdminWorkFlow.LabelFechaFinal.Visible = True
                m_frmAdminWorkFlow.LabelFechaInicial.Visible = True
                m_frmAdminWorkFlow.WinDateTimePickerFechaEntradaI.Visible = True
                m_frmAdminWorkFlow.WinDateTimePickerFechaEntradaII.Visible = True

            End If
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' This mirrors the handler above: it hides the date range, which the list of documents outside
    ''' the workflow does not use, and again leaves the reload to Refrescar.
    ''' </summary>
    Friend Sub WinRadioDocsFueraDeProceso_CheckedChanged()
        Try
            If m_frmAdminWorkFlow.WinRadioDocsFueraDeProceso.Checked And m_bFormLoad Then
                m_frmAdminWorkFlow.WinMenuReinsertar.Enabled = False
                m_frmAdminWorkFlow.WinMenuSacar.Enabled = False
                m_frmAdminWorkFlow.WinMenuIrADoc.Enabled = False
                m_frmAdminWorkFlow.WinDataGridDocs.Selections.Clear()

                m_frmAdminWorkFlow.LabelFechaFinal.Visible = False
                m_frmAdminWorkFlow.LabelFechaInicial.Visible = False
                m_frmAdminWorkFlow.WinDateTimePickerFechaEntradaI.Visible = False
                m_frmAdminWorkFlow.WinDateTimePickerFechaEntradaII.Visible = False

            End If
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Turns any cell click into a selection of that whole row. The current cell is deactivated
    ''' first so that it does not stay active inside the new selection. BeginUpdate and EndUpdate
    ''' group the repaint into one.
    ''' </summary>
    Friend Sub WinDataGridDocs_CellClick(ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try
            m_frmAdminWorkFlow.WinDataGridDocs.CurrentCell.Deactivate(True)
            m_frmAdminWorkFlow.WinDataGridDocs.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

            m_frmAdminWorkFlow.WinDataGridDocs.Selections.Clear()
            m_frmAdminWorkFlow.WinDataGridDocs.Selections.Add(GridRangeInfo.Row(e.RowIndex))
            m_frmAdminWorkFlow.WinDataGridDocs.EndUpdate(True)

            ' Row 0 is the header, so clicking it selects nothing usable and leaves the menu items
            ' as they were.
            If e.RowIndex > 0 Then
                ShowMenuOption()
            End If

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub

    Friend Sub WinDateTimePickerFechaEntradaI_ValueChanged()
        Try
            ' Keeps the end date a fixed number of days after the start date. For example, with an
            ' interval of 7, moving the start date always sets the end date 7 days later.
            m_frmAdminWorkFlow.WinDateTimePickerFechaEntradaII.Value = m_frmAdminWorkFlow.WinDateTimePickerFechaEntradaI.Value.AddDays(m_Intervalo_Dias_Comprobar_Docs_En_Workflow)
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub

#End Region

#Region "DATAGRID"

    ''' <summary>
    ''' Chooses the table to display from the radio button. The enum value's name is also the name
    ''' of the table that RellenarDataGridDocs reads from m_dsetDocs.
    ''' </summary>
    Public Sub RellenarDataGridDocs()
        If m_frmAdminWorkFlow.WinRadioDocsEnProceso.Checked Then
            RellenarDataGridDocs(SolteVan.ComponentesDeServidor.Workflow.Constantes.ProcesamientoWorkflow.EnWorkflow)
        Else
            RellenarDataGridDocs(SolteVan.ComponentesDeServidor.Workflow.Constantes.ProcesamientoWorkflow.FueraDeWorkflow)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch on each call. It unbinds the grid and clears its columns,
    ''' maps the first nine table columns in order as read-only bound columns, hides the ones that
    ''' hold identifiers, then binds the grid and sizes the columns to their content.
    ''' </summary>
    Private Sub RellenarDataGridDocs(ByVal iTipoProcesables As ComponentesDeServidor.Workflow.Constantes.ProcesamientoWorkflow)
        Try

            ' The grid is hidden while it is rebuilt and shown again only after binding and
            ' resizing at the end.
            m_frmAdminWorkFlow.WinDataGridDocs.Hide()
            ' The DataSet returned by AdminWorkflow must contain a table named after the enum
            ' value. Otherwise every Tables(strTableDocs) lookup below fails.
            Dim strTableDocs As String = iTipoProcesables.ToString
            Dim cacheBaseDatos As New CacheBDCliente()
            Dim dst As New DataSet()
            ' Loads the document-state type table in the current UI language. It is used below to
            ' show names instead of ids in the state column.
            Dim dTableIdioma As DataTable = cacheBaseDatos.DameTablaEnIdioma(dst, "TIPOS_Estados_Documento", _
                                                                             "Id_Estado_Documento", ResourcesPool.ActualLanguage)

            'Configuramos el grid para que muestre correctamente la info 
            m_frmAdminWorkFlow.WinDataGridDocs.DataSource = Nothing
            ' Without this clear, each refresh would add another nine bound columns after the
            ' previous ones.
            m_frmAdminWorkFlow.WinDataGridDocs.GridBoundColumns.Clear()

            Dim dataGridBoundColumn1 As New Syncfusion.Windows.Forms.Grid.GridBoundColumn
            dataGridBoundColumn1.MappingName = m_dsetDocs.Tables(strTableDocs).Columns(0).ColumnName
            dataGridBoundColumn1.StyleInfo.DataSource = m_dsetDocs.Tables(strTableDocs)
            dataGridBoundColumn1.StyleInfo.ReadOnly = True
            m_frmAdminWorkFlow.WinDataGridDocs.GridBoundColumns.Add(dataGridBoundColumn1)

            Dim dataGridBoundColumn2 As New Syncfusion.Windows.Forms.Grid.GridBoundColumn
            dataGridBoundColumn2.MappingName = m_dsetDocs.Tables(strTableDocs).Columns(1).ColumnName
            dataGridBoundColumn2.StyleInfo.DataSource = m_dsetDocs.Tables(strTableDocs)
            dataGridBoundColumn2.StyleInfo.ReadOnly = True
            m_frmAdminWorkFlow.WinDataGridDocs.GridBoundColumns.Add(dataGridBoundColumn2)

            Dim dataGridBoundColumn3 As New Syncfusion.Windows.Forms.Grid.GridBoundColumn
            dataGridBoundColumn3.MappingName = m_dsetDocs.Tables(strTableDocs).Columns(2).ColumnName
            dataGridBoundColumn3.StyleInfo.DataSource = m_dsetDocs.Tables(strTableDocs)
            dataGridBoundColumn3.StyleInfo.ReadOnly = True
            m_frmAdminWorkFlow.WinDataGridDocs.GridBoundColumns.Add(dataGridBoundColumn3)

            Dim dataGridBoundColumn4 As New Syncfusion.Windows.Forms.Grid.GridBoundColumn
            dataGridBoundColumn4.MappingName = m_dsetDocs.Tables(strTableDocs).Columns(3).ColumnName
            dataGridBoundColumn4.StyleInfo.DataSource = m_dsetDocs.Tables(strTableDocs)
            dataGridBoundColumn4.StyleInfo.ReadOnly = True
            m_frmAdminWorkFlow.WinDataGridDocs.GridBoundColumns.Add(dataGridBoundColumn4)

            ' Shows the fourth table column in day-month-two-digit-year form. It has to be set
            ' after that column has been added.
            m_frmAdminWorkFlow.WinDataGridDocs.Binder.InternalColumns(3).StyleInfo.Format = "dd-MM-yy"

            Dim dataGridBoundColumn5 As New Syncfusion.Windows.Forms.Grid.GridBoundColumn
            dataGridBoundColumn5.MappingName = m_dsetDocs.Tables(strTableDocs).Columns(4).ColumnName
            dataGridBoundColumn5.StyleInfo.DataSource = m_dsetDocs.Tables(strTableDocs)
            dataGridBoundColumn5.StyleInfo.ReadOnly = True
            m_frmAdminWorkFlow.WinDataGridDocs.GridBoundColumns.Add(dataGridBoundColumn5)

            ' Makes the fifth table column a combo box that shows the "Nombre" of the matching
            ' state row instead of the stored state id.
            m_frmAdminWorkFlow.WinDataGridDocs.Binder.InternalColumns(4).StyleInfo.DataSource = dTableIdioma
            m_frmAdminWorkFlow.WinDataGridDocs.Binder.InternalColumns(4).StyleInfo.DisplayMember = "Nombre"
            m_frmAdminWorkFlow.WinDataGridDocs.Binder.InternalColumns(4).StyleInfo.ValueMember = "TIPOS_Estados_Documento.Id_Estado_Documento"
            m_frmAdminWorkFlow.WinDataGridDocs.Binder.InternalColumns(4).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
            m_frmAdminWorkFlow.WinDataGridDocs.SetColumnCellType(4, Gui.Forms.WinDataGrid.CellTypes.ComboBox)

            Dim dataGridBoundColumn6 As New Syncfusion.Windows.Forms.Grid.GridBoundColumn
            dataGridBoundColumn6.MappingName = m_dsetDocs.Tables(strTableDocs).Columns(5).ColumnName
            dataGridBoundColumn6.StyleInfo.DataSource = m_dsetDocs.Tables(strTableDocs)
            dataGridBoundColumn6.StyleInfo.ReadOnly = True
            m_frmAdminWorkFlow.WinDataGridDocs.GridBoundColumns.Add(dataGridBoundColumn6)

            Dim dataGridBoundColumn7 As New Syncfusion.Windows.Forms.Grid.GridBoundColumn
            dataGridBoundColumn7.MappingName = m_dsetDocs.Tables(strTableDocs).Columns(6).ColumnName
            dataGridBoundColumn7.StyleInfo.DataSource = m_dsetDocs.Tables(strTableDocs)
            dataGridBoundColumn7.StyleInfo.ReadOnly = True
            m_frmAdminWorkFlow.WinDataGridDocs.GridBoundColumns.Add(dataGridBoundColumn7)


            Dim dataGridBoundColumn8 As New Syncfusion.Windows.Forms.Grid.GridBoundColumn
            dataGridBoundColumn8.MappingName = m_dsetDocs.Tables(strTableDocs).Columns(7).ColumnName
            dataGridBoundColumn8.StyleInfo.DataSource = m_dsetDocs.Tables(strTableDocs)
            dataGridBoundColumn8.StyleInfo.ReadOnly = True
            m_frmAdminWorkFlow.WinDataGridDocs.GridBoundColumns.Add(dataGridBoundColumn8)

            Dim dataGridBoundColumn9 As New Syncfusion.Windows.Forms.Grid.GridBoundColumn
            dataGridBoundColumn9.MappingName = m_dsetDocs.Tables(strTableDocs).Columns(8).ColumnName
            dataGridBoundColumn9.StyleInfo.DataSource = m_dsetDocs.Tables(strTableDocs)
            dataGridBoundColumn9.StyleInfo.ReadOnly = True
            m_frmAdminWorkFlow.WinDataGridDocs.GridBoundColumns.Add(dataGridBoundColumn9)

            ' Grid column indexes are one higher than table column indexes, because column 0 is
            ' the row header. These calls hide the row header and table columns 0, 5, 7 and 8,
            ' which are the id columns read by ActualizaDocsEnWorkFlow and MenuIrADocumento.
            m_frmAdminWorkFlow.WinDataGridDocs.SetColHidden(0, 0, True)
            m_frmAdminWorkFlow.WinDataGridDocs.SetColHidden(1, 1, True)
            m_frmAdminWorkFlow.WinDataGridDocs.SetColHidden(6, 6, True)
            m_frmAdminWorkFlow.WinDataGridDocs.SetColHidden(8, 9, True)

            ' Binds the grid to the table named in strTableDocs. The menu handlers read the bound
            ' table back through the grid's DataSource and DataMember.
            m_frmAdminWorkFlow.WinDataGridDocs.Bind(m_dsetDocs, strTableDocs)
            m_frmAdminWorkFlow.WinDataGridDocs.AllowResizeToFit = True
            m_frmAdminWorkFlow.WinDataGridDocs.Model.ColWidths.ResizeToFit(GridRangeInfo.Table)
            m_frmAdminWorkFlow.WinDataGridDocs.BorderStyle = BorderStyle.FixedSingle
            m_frmAdminWorkFlow.WinDataGridDocs.Show()

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub

    Public Sub WinDataGridDocs_ChangeLanguage()
        Try

            'Idioma Estados Documentos
            Dim cacheBaseDatos As New CacheBDCliente()
            Dim dst As New DataSet()
            Dim dTableIdioma As DataTable = cacheBaseDatos.DameTablaEnIdioma(dst, "TIPOS_Estados_Documento", _
                                                                             "Id_Estado_Documento", ResourcesPool.ActualLanguage)

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub
#End Region

#Region "AUXILIAR DATAGRIDS"
    ''' <summary>
    ''' Enables only the action that fits the list on screen. Documents inside the workflow can only
    ''' be taken out, and documents outside it can only be reinserted. "Go to document" is enabled
    ''' for either list.
    ''' </summary>
    Private Sub ShowMenuOption()
        Try
            If m_frmAdminWorkFlow.WinRadioDocsEnProceso.Checked Then
                m_frmAdminWorkFlow.WinMenuReinsertar.Enabled = False
                m_frmAdminWorkFlow.WinMenuSacar.Enabled = True
            Else
                m_frmAdminWorkFlow.WinMenuReinsertar.Enabled = True
                m_frmAdminWorkFlow.WinMenuSacar.Enabled = False
            End If

            m_frmAdminWorkFlow.WinMenuIrADoc.Enabled = True

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub
#End Region

#Region "METODOS DE CARGA Y CONSULTA"
    ''' <summary>
    ''' Fetches the list that matches the radio button. The documents inside the workflow are
    ''' filtered by the two date pickers, and the list outside the workflow takes no dates.
    ''' </summary>
    Public Sub CargaDatos()
        Try
            m_dsetDocs = New DataSet
            If Not m_frmAdminWorkFlow.WinRadioDocsEnProceso.Checked Then
                m_dsetDocs = m_adminWorkflow.DameDocsFueraDeWorkflow
            Else
                m_dsetDocs = m_adminWorkflow.DameDocsEnWorkflow(m_frmAdminWorkFlow.WinDateTimePickerFechaEntradaI.Value, m_frmAdminWorkFlow.WinDateTimePickerFechaEntradaII.Value)
            End If
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Reloads the data, rebinds the grid and disables the three document actions, because any
    ''' earlier selection no longer applies to the new rows.
    ''' </summary>
    Public Sub Refrescar()
        Try
            CargaDatos()
            RellenarDataGridDocs()
            m_frmAdminWorkFlow.WinMenuReinsertar.Enabled = False
            m_frmAdminWorkFlow.WinMenuSacar.Enabled = False
            m_frmAdminWorkFlow.WinMenuIrADoc.Enabled = False
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Collects table columns 0 and 5 of each selected row and sends them to AdminWorkflow together
    ''' with iProceso and the connected-user state. It then reloads the grid so that the documents
    ''' that moved disappear from the current list.
    ''' </summary>
    Private Sub ActualizaDocsEnWorkFlow(ByVal iProceso As Integer)
        Try
            Dim alAppDirector As New System.Collections.ArrayList
            Dim alVersiones As New System.Collections.ArrayList
            Dim dset As DataSet = m_frmAdminWorkFlow.WinDataGridDocs.DataSource
            Dim dtable As String = m_frmAdminWorkFlow.WinDataGridDocs.DataMember

            ' Table rows are matched to grid rows with the same one-row offset used in
            ' MenuIrADocumento.
            For i As Integer = 1 To dset.Tables(dtable).Rows.Count

                For Each range As GridRangeInfo In m_frmAdminWorkFlow.WinDataGridDocs.Selections.Ranges
                    If range.Contains(GridRangeInfo.Row(i)) Then
                        alAppDirector.Add(dset.Tables(dtable).Rows(i - 1).Item(0))
                        alVersiones.Add(dset.Tables(dtable).Rows(i - 1).Item(5))
                        m_adminWorkflow.ActualizaDocsEnWorkFlow(alAppDirector, alVersiones, iProceso, EstadoDeUsuario.UsuarioConectado)
                    End If
                Next

            Next

            Refrescar()

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch generalExc As Exception

            LogClient.SaveErrorInRemoteLogFile(generalExc)
            Throw New LogSavedException

        End Try
    End Sub
#End Region


End Class
