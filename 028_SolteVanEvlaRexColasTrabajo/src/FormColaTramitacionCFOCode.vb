' Code behind the CFO processing queue form: it loads pending CFO records for the user's
' delegation within a date range, binds them to a grid and opens the visa or document form for
' them. The load and refresh paths both fill the shared dataset field, then reconfigure the grid
' and show the record count. A lookup of physical delegations must be loaded before the grid is
' configured, because it feeds the delegation combo column. Child forms are not opened here; the
' FormShow event hands them to the host. Closing the form sets its Tag, and after that refresh
' requests are ignored.
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Utils
Imports Gui.Forms
Imports Gui
Imports SolteVan.EvlaRex.RegistroDocumental
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports System.Drawing
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Public Class FormColaTramitacionCFOCode
    ' CONSTANTES -------------------------------------------------------------
    ' IDENTIFICADORES DE LAS COLUMNAS DE LA TABLA.
    Private Enum Columnas
        ''' <summary>
        ''' The order of these members gives the column indexes passed to the grid's cell type,
        ''' width, hide and cell lookup calls, so reordering them moves those settings to other
        ''' columns.
        ''' </summary>
        id_proceso                              ' Identificador del proceso.
        id_expediente                           ' Indentificdor del expediente.
        id_documento                            ' Identificador del documento.
        codigo                                  ' Código.
        documento                               ' Nombre del documento.
        Entrada                                 ' Fecha de entrada.
        visaADM
        RevisionADM
        delegacion_entrega                      ' Delegación prevista de entrega.
        ImagenRevisionADM
    End Enum

    ' VARIABLES --------------------------------------------------------------
    Private m_frmMeFormColaTramitacion As FormColaTramitacionCFO                ' Formulario.
    Private m_dSetColaTramitacion As DataSet                                ' Dataset.
    ''' <summary>
    ''' Raised so the host can display a child form; both callers here pass True for the second
    ''' argument.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' Stays False until the grid has been configured on load, so PrepareViewStyleInfo adds no
    ''' icons or colours before then.
    ''' </summary>
    Private m_bLanzarEvento As Boolean
    Private Const Y_INICIAL_GRID As Int32 = 40
    ''' <summary>
    ''' Holds the TIPOS_DELEGACIONES_FISICAS table that RellenarComboDelegaciones fills and
    ''' Configura_Columnas_Grid uses as the combo data source.
    ''' </summary>
    Private m_dSetTipos As New DataSet


    Public Sub New(ByRef frmFormColaTramitacion As FormColaTramitacionCFO)
        MyBase.New()
        ' Every method follows the same pattern: a LogSavedException is rethrown unchanged, while
        ' any other exception is first saved to the remote log and then replaced by a
        ' LogSavedException, so callers know it has already been recorded.
        Try
            m_frmMeFormColaTramitacion = frmFormColaTramitacion

            ' Se establece la clave y el nombre.
            m_frmMeFormColaTramitacion.FormId = "ColaCFO"
            m_frmMeFormColaTramitacion.Text = ResourcesPool.GetString("TextColaCFO")

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub FormColaTramitacion_Load()
        ' Number of days before today that the default date range starts, read from the
        ' application settings.
        Dim dPeriodoVisualizacionColasVisados As Double
        Try
            m_frmMeFormColaTramitacion.TextoBoxRegistros.Text = ""

            ' Rellena los Combos
            RellenarComboDelegaciones()

            m_frmMeFormColaTramitacion.TextoBoxRegistros.ChangeDisplayMode(DisplayModes.View)

            ' Only a numeric setting changes the range; for example, a value of 30 makes the range
            ' start 30 days before now and end now. If the setting is missing or not numeric, the
            ' pickers keep the values they already have.
            If (IsNumeric(System.Configuration.ConfigurationSettings.AppSettings("PeriodoVisualizacionColasVisados"))) Then
                dPeriodoVisualizacionColasVisados = CDbl(System.Configuration.ConfigurationSettings.AppSettings("PeriodoVisualizacionColasVisados"))

                m_frmMeFormColaTramitacion.WinDateTimePickerFechaEntradaI.Checked = True
                m_frmMeFormColaTramitacion.WinDateTimePickerFechaEntradaI.Value = Now.AddDays(-dPeriodoVisualizacionColasVisados)
                m_frmMeFormColaTramitacion.WinDateTimePickerFechaEntradaII.Value = Now
            End If

            ' Carga los datos.
            CargarDataSetColaTramitacion(m_frmMeFormColaTramitacion.WinDateTimePickerFechaEntradaI.Value, m_frmMeFormColaTramitacion.WinDateTimePickerFechaEntradaII.Value)

            m_frmMeFormColaTramitacion.TextoBoxRegistros.Text = m_frmMeFormColaTramitacion.GridColaVisados.Binder.RecordCount

            ' Configura las columnas del grid.
            Configura_Columnas_Grid()

            ' Lanzar el cambio
            m_bLanzarEvento = True

            m_frmMeFormColaTramitacion.TextoBoxRegistros.Text = m_frmMeFormColaTramitacion.GridColaVisados.Binder.RecordCount

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' FormColaTramitacion_Closed sets the Tag to "Closed", so a visa form that closes
            ' after this form has closed does not reload the data.
            If m_frmMeFormColaTramitacion.Tag = "" Then
                Refrescar()
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub RellenarComboDelegaciones()
        Dim oCache As CacheBDCliente
        Try
            oCache = New CacheBDCliente()

            ' Loads the physical delegations into m_dSetTipos under the given table name, using
            ' the query that the utilities class builds.
            oCache.DameTablaSelect(m_dSetTipos, "TIPOS_DELEGACIONES_FISICAS", _
                                                RegistroDocumental.Utilidades.sQueryIdDelegacionesFisicas())
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oCache = Nothing
        End Try
    End Sub

    Private Sub Configura_Columnas_Grid()
        Try
            With m_frmMeFormColaTramitacion.GridColaVisados
                ' The layout and painting of the grid are suspended while columns are rebound and
                ' restyled, and both resume at the end, so the grid is not redrawn after each
                ' change.
                .SuspendLayout()
                ' Comienza la construcción del grid.
                .BeginUpdate(BeginUpdateOptions.Invalidate)

                ' Se establece el dataset a las columnas del grid.
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                ' Binds the first table of the dataset that CargarDataSetColaTramitacion loaded
                ' most recently; this must run after that load on each refresh.
                m_frmMeFormColaTramitacion.GridColaVisados.Bind(m_dSetColaTramitacion.Tables(0))

                .ChangeDisplayMode(DisplayModes.EditSelection)
                .SetColumnCellType(Columnas.id_expediente, WinDataGrid.CellTypes.textbox)
                .SetColumnCellType(Columnas.id_documento, WinDataGrid.CellTypes.textbox)
                .SetColumnCellType(Columnas.codigo, WinDataGrid.CellTypes.textbox)
                .SetColumnCellType(Columnas.documento, WinDataGrid.CellTypes.textbox)
                .SetColumnCellType(Columnas.Entrada, WinDataGrid.CellTypes.textbox)
                .SetColumnCellType(Columnas.visaADM, WinDataGrid.CellTypes.textbox)
                .SetColumnCellType(Columnas.delegacion_entrega, WinDataGrid.CellTypes.ComboBox)

                ' The delegation column shows codigo_delegacion from the lookup table but stores
                ' id_entidad_delegacion, so cell values must match that id column.
                .Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.DataSource = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS")
                .Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.ValueMember = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS").Columns("id_entidad_delegacion").ColumnName
                .Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.DisplayMember = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS").Columns("codigo_delegacion").ColumnName

                .Binder.InternalColumns(Columnas.codigo).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Center

                .SetColHidden(1, 1, True)

                ' A width of zero together with SetColHidden below keeps these columns out of view
                ' while their values stay available for code that reads the cells.
                .Model.ColWidths.Item(Columnas.id_documento) = 0
                .Model.ColWidths.Item(Columnas.codigo) = 0
                .Model.ColWidths.Item(Columnas.documento) = 93
                .Model.ColWidths.Item(Columnas.Entrada) = 490
                .Model.ColWidths.Item(Columnas.visaADM) = 70
                .Model.ColWidths.Item(Columnas.RevisionADM) = 0
                .Model.ColWidths.Item(Columnas.ImagenRevisionADM) = 30

                .SetColHidden(Columnas.id_documento, Columnas.id_documento, True)
                .SetColHidden(Columnas.codigo, Columnas.codigo, True)
                .SetColHidden(Columnas.RevisionADM, Columnas.RevisionADM, True)
                .SetColHidden(Columnas.delegacion_entrega, Columnas.delegacion_entrega, True)

                ' Column 10 is set by its number rather than by an enum member;
                ' PrepareViewStyleInfo paints the retention icon in this same column.
                .Model.ColWidths.Item(10) = 30


                ' Se elimina el handcursor.
                .ShowHandCursor = False

                ' Termina la construcción.
                .EndUpdate(True)
                .ResumeLayout()
            End With
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    Friend Sub Visar()
        Dim flrVisado As FormVisado
        Try
            ' Does nothing when no data has been loaded or the table is empty. Otherwise the whole
            ' dataset goes to FormVisado, and the queue reloads when that form closes.
            If (Not m_dSetColaTramitacion Is Nothing AndAlso m_dSetColaTramitacion.Tables(0).Rows.Count > 0) Then
                flrVisado = New FormVisado(m_dSetColaTramitacion, True)
                AddHandler flrVisado.Closed, AddressOf MenuRefrescar
                RaiseEvent FormShow(flrVisado, True)
            End If

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Friend Sub IraDocumento()
        Dim frmDocumento As FormDocumentos
        Dim plIdProceso As Int32
        Dim plIdExpedienteP As Int32

        Try
            With m_frmMeFormColaTramitacion.GridColaVisados
                ' If there is no current row, or row 0 is current, the current cell moves to row 1
                ' without activating it, so the values are read from the first data row.
                If (.Binder.RecordCount > 0) Then

                    If (.CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0) Then
                        .CurrentCell.SetCurrentCellNoActivate(1, 0)
                    End If

                    ' The process id comes from grid column 3 and the record id from grid column 2
                    ' of the current row; CInt throws if a cell does not hold a number.
                    plIdProceso = CInt(.Item(.CurrentCell.RowIndex, 3).CellValue)
                    plIdExpedienteP = CInt(.Item(.CurrentCell.RowIndex, 2).CellValue)
                    frmDocumento = New RegistroDocumental.FormDocumentos(plIdExpedienteP, plIdProceso)

                    RaiseEvent FormShow(frmDocumento, True)
                End If
            End With
        Catch exLog As LogSavedException
            ' Unlike the other methods, errors here are shown to the user in a message box and are
            ' not rethrown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    Private Sub CargarDataSetColaTramitacion(ByVal dtFechaInicio As DateTime, ByVal dtFechaFin As DateTime)
        Try
            '' Se carga el CFO (grupos de documentación a enviar al Colegio.
            Dim obj As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            obj = New ComponentesDeServidor.RegistroDocumental.Documento

            ' Replaces the dataset with the pending CFO records for the current user's delegation
            ' code between the two dates. The RA column is then added to the result.
            m_dSetColaTramitacion = obj.dSetDameTramitacionCFOPendientesCola(New Generic.ServiceComponents.Number(EstadoDeUsuario.CodigoDelegacion), dtFechaInicio, dtFechaFin)
            AñadirColumnaImagenRevisionAdministrativa()

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Public Sub FormColaTramitacion_Closed()

        Try

            ' MenuRefrescar checks this marker and skips the refresh once it is set.
            m_frmMeFormColaTramitacion.Tag = "Closed"

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Friend Sub GridColaVisados_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Dim grdControl As WinDataGrid
        Dim psVal As Object

        Try

            grdControl = sender
            ' Styling is applied only to data rows that come after the header rows, and only when
            ' the grid has records.
            If (Me.m_bLanzarEvento) Then
                If ((Not grdControl Is Nothing AndAlso _
                    grdControl.Binder.RecordCount > 0) And _
                    e.RowIndex > grdControl.Model.Rows.HeaderCount) Then

                    If (e.ColIndex = Columnas.documento) Then
                        ' The icon for the document column depends on whether the id_expediente
                        ' cell of the same row equals the pending-visa state or the retained
                        ' pending-visa state; for any other value the cell keeps its default
                        ' style.
                        psVal = grdControl(e.RowIndex, Columnas.id_expediente).CellValue
                        If (psVal = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Flujo_Pendiente_Visar) Then
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoDocumentoBmp")
                        ElseIf (psVal = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Flujo_Pendiente_Visar_Retenido) Then
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoBmp")
                        End If
                    End If

                    If (e.ColIndex = 10) Then
                        ' Column 10's back colour has its blue component lowered by one, and the
                        ' retention incidence icon is added when the row's delegation column text
                        ' is "1".
                        e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, (e.Style.BackColor.B - 1))
                        If (grdControl(e.RowIndex, Columnas.delegacion_entrega).Text = "1") Then
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("ImgIconoIncidenciaMarcadaRetiene")
                        End If
                    End If
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub Refrescar()
        Try
            ' Clears the count first, so if the reload throws, no stale count is left showing.
            m_frmMeFormColaTramitacion.TextoBoxRegistros.Text = ""

            ' Carga los datos.
            CargarDataSetColaTramitacion(m_frmMeFormColaTramitacion.WinDateTimePickerFechaEntradaI.Value, m_frmMeFormColaTramitacion.WinDateTimePickerFechaEntradaII.Value)

            ' Configura las columnas del grid.
            Configura_Columnas_Grid()

            m_frmMeFormColaTramitacion.TextoBoxRegistros.Text = m_frmMeFormColaTramitacion.GridColaVisados.Binder.RecordCount

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
    Private Sub AñadirColumnaImagenRevisionAdministrativa()
        Try
            ' Adds an empty string column named RA to the loaded table, with "" as the default for
            ' new rows. Columns.Add throws if the table already has a column named RA, so this
            ' relies on each load returning a table without one.
            m_dSetColaTramitacion.Tables(0).Columns.Add("RA", Type.GetType("System.String"))
            m_dSetColaTramitacion.Tables(0).Columns("RA").DefaultValue = ""
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

End Class
