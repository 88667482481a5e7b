' Drives a work-queue form that lists documents pending visado. It loads a DataSet from the server
' Documento component, filtered by the user's delegation and the range set in the two date
' pickers. It then appends an "RA" text column and a " " selection column, binds the first table
' to the grid and formats it. The form calls FormColaTrabajoVisados_Load first, and Refrescar
' repeats the same load-and-format cycle whenever the queue must be reloaded. Visar and
' IraDocumento open child forms by raising FormShow for the host to display, while ConfirmarRevAdm
' writes a new document state for each ticked row.
Imports System.Configuration

Imports Gui.Forms
Imports Gui

Imports Generic
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents

Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Workflow
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.GestionEconomica

Public Class FormColaTrabajoVisadosCode

#Region " Declaraciones "

    ''' <summary>
    ''' Form whose controls this class reads and writes; it is set once in the constructor and used
    ''' by every method.
    ''' </summary>
    Private m_frmMeFormColaTrabajoVisados As FormColaTrabajoVisados
    ''' <summary>
    ''' Current queue data, replaced by each call to CargarDataSetColaTrabajoVisados; its table 0 is
    ''' bound to the grid, and its selection column decides which rows ConfirmarRevAdm processes.
    ''' </summary>
    Private m_dSetColaTrabajoVisados As DataSet

    ''' <summary>
    ''' Raised so the host displays a child form; each call in this class passes True for
    ''' bTieneHijos.
    ''' </summary>
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)
    ''' <summary>
    ''' Stays False until the first load has bound and formatted the grid, so
    ''' GridColaVisados_PrepareViewStyleInfo does nothing while the grid is still empty.
    ''' </summary>
    Private m_bLanzarEvento As Boolean

    Private Const Y_INICIAL_GRID As Integer = 40

    ''' <summary>
    ''' Positions in table 0. Positions 8 and 9 are the columns appended after loading, so they
    ''' depend on "RA" being added before the selection column.
    ''' </summary>
    Private Enum Columnas
        id_proceso = 0
        id_expediente = 1
        id_documento = 2
        codigo = 3
        documento = 4
        Entrada = 5
        visaADM = 6
        RevisionADM = 7
        ImagenRevisionADM = 8
        seleccion = 9
    End Enum

#End Region

#Region "Constructor"

    'PRE:Mandatorios
    'POST: -
    Public Sub New(ByRef frmFormColaTrabajoVisados As FormColaTrabajoVisados)

        MyBase.New()

        Try

            ' Any error other than an already-logged LogSavedException is sent to the remote log
            ' and replaced by a LogSavedException, so callers further up don't log it again; most
            ' methods below repeat this pattern.
            Me.m_frmMeFormColaTrabajoVisados = frmFormColaTrabajoVisados

        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Lógica de formulario"

    Friend Sub FormColaTrabajoVisados_Load()
        Dim dOffsetDias As Double

        Try
            'Inicializamos el textboxregistros
            Me.m_frmMeFormColaTrabajoVisados.TextoBoxRegistros.Text = ""
            Me.m_frmMeFormColaTrabajoVisados.TextoBoxRegistros.ChangeDisplayMode(DisplayModes.View)

            'Condicionado a que exista en el app.config
            If IsNumeric(ConfigurationSettings.AppSettings.Item("PeriodoVisualizacionColasVisados")) Then
                ' Reached only when the setting is numeric: a value of 30 puts the start picker 30
                ' days before now and the end picker at now; otherwise the pickers keep the values
                ' they already had.
                dOffsetDias = CDbl(ConfigurationSettings.AppSettings.Item("PeriodoVisualizacionColasVisados"))
                'Rellenaremos los Datetimepicker
                CType(Me.m_frmMeFormColaTrabajoVisados.WinDateTimePickerFechaEntradaI, DateTimePicker).Checked = True
                CType(Me.m_frmMeFormColaTrabajoVisados.WinDateTimePickerFechaEntradaI, DateTimePicker).Value = Now.AddDays(-dOffsetDias)
                CType(Me.m_frmMeFormColaTrabajoVisados.WinDateTimePickerFechaEntradaII, DateTimePicker).Value = Now
            End If

            ' Loads the queue for the picker range and appends the extra columns, which must exist
            ' before the grid is configured.
            Call CargarDataSetColaTrabajoVisados(CType(Me.m_frmMeFormColaTrabajoVisados.WinDateTimePickerFechaEntradaI, DateTimePicker).Value, CType(Me.m_frmMeFormColaTrabajoVisados.WinDateTimePickerFechaEntradaII, DateTimePicker).Value)
            Me.m_frmMeFormColaTrabajoVisados.TextoBoxRegistros.Text = Me.m_frmMeFormColaTrabajoVisados.GridColaVisados.Binder.RecordCount()
            Call Configura_Columnas_Grid()      'Formatea grid segun necesidades de la cola

            ' From here on, cell painting may read the bound rows.
            m_bLanzarEvento = True

            ' Set again after Configura_Columnas_Grid has bound the new table, so the box shows
            ' that table's record count.
            Me.m_frmMeFormColaTrabajoVisados.TextoBoxRegistros.Text = Me.m_frmMeFormColaTrabajoVisados.GridColaVisados.Binder.RecordCount()

        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub MenuRefrescar(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ' FormColaTrabajoVisados_Closed sets Tag to "Closed", so a FormVisado that closes
            ' after this form is gone does not trigger a reload; an unset Tag compares equal to
            ' "".
            If Me.m_frmMeFormColaTrabajoVisados.Tag = "" Then
                Call Refrescar()
            End If
        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#Region "Rutinas Privadas"

    Private Sub Configura_Columnas_Grid()
        'Permite realizar movimientos del grid y alguna otra cosa de formato.
        Dim mgrid As WinDataGrid  'puntero a formcolaentrada

        Try
            mgrid = Me.m_frmMeFormColaTrabajoVisados.GridColaVisados
            'suspendemos el layout hasta la fina del proceso para evitar pantallazos
            mgrid.SuspendLayout()
            'hacemos la carga de datos para este frame
            mgrid.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

            ' Rows can't be added or removed from the grid, but editing stays enabled.
            Me.m_frmMeFormColaTrabajoVisados.GridColaVisados.EnableAddNew = False
            Me.m_frmMeFormColaTrabajoVisados.GridColaVisados.EnableEdit = True
            Me.m_frmMeFormColaTrabajoVisados.GridColaVisados.EnableRemove = False

            'Asociamos los datos al datagrid
            Me.m_frmMeFormColaTrabajoVisados.GridColaVisados.Bind(m_dSetColaTrabajoVisados.Tables(0))

            mgrid.ChangeDisplayMode(DisplayModes.View)

            ' These literals are grid column positions, not Columnas values.
            mgrid.SetColumnCellType(1, WinDataGrid.CellTypes.Static)  'se cambian a formato imagen
            mgrid.SetColumnCellType(2, WinDataGrid.CellTypes.Static)  'se cambian a formato imagen
            mgrid.SetColumnCellType(3, WinDataGrid.CellTypes.Static)  'se cambian a formato imagen
            mgrid.SetColumnCellType(4, WinDataGrid.CellTypes.Static)  'se cambian a formato imagen
            mgrid.SetColumnCellType(5, WinDataGrid.CellTypes.Static)  'se cambian a formato imagen
            mgrid.SetColumnCellType(6, WinDataGrid.CellTypes.Static)  'se cambian a formato imagen

            mgrid.SetColumnCellType(9, WinDataGrid.CellTypes.Checkbox)  ' Columna selección
            mgrid.Binder.InternalColumns(3).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center

            ' Hidden columns get both zero width and SetColHidden.
            mgrid.SetColHidden(1, 1, True)  'anchura cero las columnas invisibles
            mgrid.Model.ColWidths(2) = 0
            mgrid.Model.ColWidths(3) = 0
            mgrid.Model.ColWidths(4) = 93
            mgrid.Model.ColWidths(5) = 490
            mgrid.Model.ColWidths(6) = 75
            mgrid.Model.ColWidths(7) = 0
            mgrid.Model.ColWidths(10) = 20

            mgrid.SetColHidden(2, 2, True)  'anchura cero las columnas invisibles
            mgrid.SetColHidden(3, 3, True)  'anchura cero las columnas invisibles

            mgrid.SetColHidden(7, 7, True)  'anchura cero las columnas invisibles
            mgrid.SetColHidden(8, 8, True)  'anchura cero las columnas invisibles
            mgrid.Model.ColWidths(9) = 30

            mgrid.ShowHandCursor = False

            'hacemos la carga de datos para este frame
            mgrid.EndUpdate(True)

            'restauramos el layout
            mgrid.ResumeLayout()

            mgrid = Nothing

        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#End Region

#Region "Barra de botones"

    Friend Sub Visar()
        Dim frmFormVisado As FormVisado

        Try
            ' Nothing opens when no queue is loaded or the table has no rows.
            If Not Me.m_dSetColaTrabajoVisados Is Nothing AndAlso Me.m_dSetColaTrabajoVisados.Tables(0).Rows.Count > 0 Then
                ' FormVisado receives the whole loaded DataSet, not just the selected rows.
                frmFormVisado = New FormVisado(m_dSetColaTrabajoVisados, True)
                ' When FormVisado closes, MenuRefrescar reloads the queue so its changes show.
                AddHandler frmFormVisado.Closed, AddressOf Me.MenuRefrescar
                RaiseEvent FormShow(frmFormVisado, True)
            End If
        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Friend Sub ConfirmarRevAdm()
        Dim dr As DataRow
        Dim documento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim estados(2) As ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento
        Dim iIdDoc, iIdExp As Integer

        Try
            If Not Me.m_dSetColaTrabajoVisados Is Nothing AndAlso Me.m_dSetColaTrabajoVisados.Tables(0).Rows.Count > 0 Then
                documento = New ComponentesDeServidor.RegistroDocumental.Documento

                Me.m_frmMeFormColaTrabajoVisados.Cursor = Cursors.WaitCursor
                For Each dr In Me.m_dSetColaTrabajoVisados.Tables(0).Rows
                    ' Only rows ticked in the selection column are processed;
                    ' AñadirColumnaSeleccion starts every loaded row at 0.
                    If dr.Item(Columnas.seleccion) = 1 Then
                        iIdExp = dr.Item("id_expediente")
                        iIdDoc = dr.Item("id_documento")

                        ' All three states are reassigned on every pass, so the array holds the
                        ' same check for each row.
                        estados(0) = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PresentadoRevisionAdministrativa
                        estados(1) = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PedidoFechaConsultaContable
                        estados(2) = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.ContabilidadComprobada


                        ' A new state is written only when ComprobarEstados accepts these three
                        ' states for the expediente and document. Otherwise an error naming the
                        ' document code is shown and the loop moves on to the remaining rows.
                        If documento.ComprobarEstados(iIdExp, iIdDoc, estados) Then
                            ' Records the confirmation under the connected user.
                            documento.InsertarEstadoDocumento(iIdDoc, iIdExp, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.ConfirmacionRevisionAdmin, New String() {EstadoDeUsuario.UsuarioConectado})
                        Else
                            WinMsgForm.ShowError(dr("Documento_codigo").ToString & ": " & vbCrLf & ResourcesPool.GetString("TextConfirmarRevisionAdministrativaRequiereDatosTecnicosEconomicos"))
                            Me.m_frmMeFormColaTrabajoVisados.Refresh()
                        End If
                    End If
                Next
            End If

            ' The queue reloads even when no row was ticked. This shows the states just written
            ' and clears every tick back to 0.
            Call Refrescar()

        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on success and on error, so the wait cursor is always restored.
            documento = Nothing
            Me.m_frmMeFormColaTrabajoVisados.Cursor = Cursors.Default
        End Try

    End Sub

#Region "Rutinas Privadas"

    Friend Sub SeleccionarDocumentos()
        Dim ifila As Integer

        Try
            If Not IsNothing(Me.m_dSetColaTrabajoVisados) Then
                ' Ticks every row. Deleted rows are skipped because ADO.NET throws when a deleted
                ' row's values are written.
                For ifila = 0 To Me.m_dSetColaTrabajoVisados.Tables(0).Rows.Count - 1
                    If Not Me.m_dSetColaTrabajoVisados.Tables(0).Rows(ifila).RowState = DataRowState.Deleted Then
                        Me.m_dSetColaTrabajoVisados.Tables(0).Rows(ifila).Item(Columnas.seleccion) = 1
                    End If
                Next
            End If


        Catch ext As LogSavedException
            ' Unlike the loading methods, this method and IraDocumento report errors to the user
            ' instead of rethrowing them.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ext.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Friend Sub IraDocumento()
        Dim iIdDocumento, iIdExpediente As Integer
        Dim frmDoc As FormDocumentos
        Dim mGrid As WinDataGrid

        Try
            mGrid = Me.m_frmMeFormColaTrabajoVisados.GridColaVisados
            If mGrid.Binder.RecordCount > 0 Then 'si hay algun documento
                ' Row -1 means no current cell and row 0 is the header. In either case the current
                ' cell moves to the first data row without activating it, so a document is still
                ' opened.
                If mGrid.CurrentCell.RowIndex = -1 Or mGrid.CurrentCell.RowIndex = 0 Then
                    mGrid.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If
                ' The expediente id is taken from the codigo column and the document id from
                ' id_documento; a non-numeric value makes CInt throw, and that ends in the default
                ' error message.
                iIdExpediente = CInt(mGrid.Item(mGrid.CurrentCell.RowIndex, Columnas.codigo).CellValue)
                iIdDocumento = CInt(mGrid.Item(mGrid.CurrentCell.RowIndex, Columnas.id_documento).CellValue)

                'creamos el objeto
                frmDoc = New FormDocumentos(iIdDocumento, iIdExpediente)
                ' The host shows the document form.
                RaiseEvent FormShow(frmDoc, True)
            End If
            mGrid = Nothing
        Catch ext As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ext.Message)
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub CargarDataSetColaTrabajoVisados(ByVal dtFechaInicio As Date, ByVal dtFechaFin As Date)

        Try
            Dim oDoc As ComponentesDeServidor.RegistroDocumental.Documento
            oDoc = New ComponentesDeServidor.RegistroDocumental.Documento
            ' Uses the connected user's delegation code and replaces any previously loaded
            ' DataSet.
            m_dSetColaTrabajoVisados = oDoc.dSetDameVisadosPendientesCola(New Number(EstadoDeUsuario.CodigoDelegacion), dtFechaInicio, dtFechaFin)

            ' This order places "RA" at Columnas.ImagenRevisionADM and the selection column at
            ' Columnas.seleccion.
            Call AñadirColumnaImagenRevisionAdministrativa()
            Call AñadirColumnaSeleccion()

        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Public Sub FormColaTrabajoVisados_Closed()

        Try
            ' MenuRefrescar reads this Tag value to skip reloads once the form has closed.
            Me.m_frmMeFormColaTrabajoVisados.Tag = "Closed"
        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub GridColaVisados_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Dim mGrid As WinDataGrid

        Try
            mGrid = CType(sender, WinDataGrid)

            ' Skips painting until FormColaTrabajoVisados_Load has finished.
            If m_bLanzarEvento Then
                'Para evitar que se ejecute el evento antes de cargar el control
                If Not mGrid Is Nothing AndAlso mGrid.Binder.RecordCount > 0 And e.RowIndex > mGrid.Model.Rows.HeaderCount Then
                    If e.ColIndex = Columnas.documento Then
                        'No estoy comparando ( a pelo ) contra el Estado del documento porque el Workflow levanta otros Estado_id para Pedidos cuando son de 
                        'tipo ENRE, COMI, MODI e Inventarios
                        Select Case mGrid.Item(e.RowIndex, Columnas.id_expediente).CellValue
                            Case ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.PedidoSinCerrar
                                e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoDocumentoBmp")
                            Case ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.PedidoRetenidoSinCerrar
                                e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoBmp")
                        End Select
                    End If

                    ' Grid column 9, compared as a literal rather than through Columnas.
                    If e.ColIndex = 9 Then
                        e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)

                        'Marcado con Incidencia Recoge. 
                        If mGrid.Item(e.RowIndex, Columnas.ImagenRevisionADM).Text = "1" Then
                            e.Style.BackgroundImage = ResourcesPool.GetBitmap("ImgIconoIncidenciaMarcadaRetiene")
                        End If
                    End If
                End If
            End If

        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub Refrescar()

        Try
            Me.m_frmMeFormColaTrabajoVisados.TextoBoxRegistros.Text = ""
            ' Reads the pickers again, so a changed date range takes effect on refresh.
            Call CargarDataSetColaTrabajoVisados(CType(Me.m_frmMeFormColaTrabajoVisados.WinDateTimePickerFechaEntradaI, DateTimePicker).Value, CType(Me.m_frmMeFormColaTrabajoVisados.WinDateTimePickerFechaEntradaII, DateTimePicker).Value)
            ' Rebinds the grid to the newly loaded table and reapplies its formatting.
            Call Configura_Columnas_Grid()      'Formatea grid segun necesidades de la cola
            Me.m_frmMeFormColaTrabajoVisados.TextoBoxRegistros.Text = Me.m_frmMeFormColaTrabajoVisados.GridColaVisados.Binder.RecordCount()

        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub AñadirColumnaSeleccion()
        Dim indice As Integer

        Try
            ' The column is named with a single space. Its DefaultValue of 1 applies only to rows
            ' added after this point, so such rows start ticked.
            Me.m_dSetColaTrabajoVisados.Tables(0).Columns.Add(" ", Type.GetType("System.Int16"))
            Me.m_dSetColaTrabajoVisados.Tables(0).Columns(" ").DefaultValue = 1

            ' Rows already present when the column was added hold DBNull, so each one is set to 0
            ' and starts unticked.
            For indice = 0 To Me.m_dSetColaTrabajoVisados.Tables(0).Rows.Count - 1
                Me.m_dSetColaTrabajoVisados.Tables(0).Rows(indice).Item(Columnas.seleccion) = 0
            Next

        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub AñadirColumnaImagenRevisionAdministrativa()

        Try
            ' Rows already loaded keep DBNull in "RA"; only rows added later get the empty-string
            ' default.
            Me.m_dSetColaTrabajoVisados.Tables(0).Columns.Add("RA", Type.GetType("System.String"))
            Me.m_dSetColaTrabajoVisados.Tables(0).Columns("RA").DefaultValue = ""
        Catch ext As LogSavedException
            Throw ext
        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#End Region

End Class
