Imports Gui.Forms
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor
Imports Syncfusion.Windows.Forms.Grid

''' <summary>
''' Every method follows one error rule: a LogSavedException is rethrown untouched because it is
''' already logged, and any other exception is logged remotely once and replaced by a
''' LogSavedException, so callers never log the same error twice.
''' </summary>
Public Class FormEntidadesObraOficialCode


#Region "Atributos"
    Dim m_oForm As FormEntidadesObraOficial
    Dim m_dSet As DataSet
    Dim m_dSetEntidad As DataSet
    Friend WithEvents oGestorBusquedaAvanzada As GestorBusquedaAvanzada
    Private WithEvents m_frmResultadosBusqueda As FormResultados


    Private m_dSetTipos As DataSet
    Private m_BVigentes As Boolean


    Private Const Y_INICIAL_GRID As Integer = 40
    ''' <summary>
    ''' These values are data-column positions. The grid's own column indexes are the value plus
    ''' one, so id_entidad is grid column 1 and TipoOrganismo is grid column 6.
    ''' Binder.InternalColumns takes the value without the offset.
    ''' </summary>
    Private Enum Columnas
        id_entidad
        nif
        Nombre
        Fecha_inicial
        Fecha_Final
        TipoOrganismo
    End Enum
#End Region

#Region "Propiedades"

#End Region

#Region "Delegados"

#End Region

#Region "Eventos"
    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region "Metodos"
    'Creador de la clase
    Public Sub New(ByRef frmFormEntidadesObraOficial As FormEntidadesObraOficial)

        MyBase.new()
        Try
            'Guardamos la referencia que nos pasan al form propietario
            m_oForm = frmFormEntidadesObraOficial


        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception
            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub FormEntidadesObraOficial_Load()

        Try
            ' Iniciar las propiedades a vigentes
            m_BVigentes = True

            'control color de usuario
            m_oForm.PanelBusquedaSencilla.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            ' Types load first. The entity DataSet must exist before Configura_Columnas_Grid binds
            ' it, and it is read with m_BVigentes already set to True.
            CargarTipos()
            CargarDataSetEntidades()
            Configura_Columnas_Grid()

            m_oForm.PanelBusquedaSencilla.LimpiarTextoBusqueda()
            ' The quick search is limited to organisms, which is the only kind DataSelected
            ' expects.
            m_oForm.PanelBusquedaSencilla.EntidadABuscar = ComponentesDeServidor.Constantes.TiposEntidadesBuscables.Organismos
            m_oForm.PanelBusquedaSencilla.HabilitaRetornoParaBuscar = True
            m_oForm.PanelBusquedaSencilla.Focus()
            m_oForm.PanelBusquedaSencilla.InicializarFoco()

        Catch eLogSaved As LogSavedException

            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        Finally

        End Try

    End Sub

    Friend Sub MenuRefrescar(ByVal sender As Object, ByVal e As EventArgs)
        Try

            ' Refrescar los datos
            Refrescar()

        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub

#Region "Menú Contextual"
    Friend Sub MenuVerOcultarHistorial(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Establece los datos a mostrar
            m_BVigentes = Not (m_BVigentes)

            ' Carga los datos del grid
            CargarDataSetEntidades()
            ' In historical mode the search panel, that menu item and the buttons are all
            ' disabled, so from these controls the history view can only be read.
            m_oForm.PanelBusquedaSencilla.Enabled = m_BVigentes
            ' Columnas.nif evaluates to 1, so this targets item 1 of the first context-menu group,
            ' not a grid column.
            m_oForm.m_WXPcontextMenu.Item(0).Item(Columnas.nif).Enabled = m_BVigentes
            m_oForm.panelBotones.Enabled = m_BVigentes
            ' Mostramos los datos en el grid
            Configura_Columnas_Grid()

        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MenuIraEntidad(ByVal sender As Object, ByVal e As EventArgs)
        Dim frmEncargante As FormFichaOrganismo
        Dim lId As Integer
        Try
            If m_oForm.GridEntidadesObraOficial.Binder.RecordCount > 0 Then
                ' A row index of -1 means no cell is current. Row 1, column 0 is the first record,
                ' so the action falls back to it.
                If (m_oForm.GridEntidadesObraOficial.CurrentCell.RowIndex = -1) Then
                    m_oForm.GridEntidadesObraOficial.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If
                ' Grid column 1 holds id_entidad (enum value 0 plus one), which is the key passed
                ' to the record form.
                lId = m_oForm.GridEntidadesObraOficial(m_oForm.GridEntidadesObraOficial.CurrentCell.RowIndex, 1).CellValue 'pilla el id_entidad de la columna -->0
                'Buscar Entidad
                frmEncargante = New FormFichaOrganismo(lId)

                ' This form does not show the record form itself. The host that handles FormShow
                ' displays it.
                RaiseEvent FormShow(frmEncargante, True)
            End If
        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub MenuEliminar(ByVal sender As Object, ByVal e As EventArgs)
        Try

            If m_oForm.GridEntidadesObraOficial.Binder.RecordCount > 0 Then

                If (m_oForm.GridEntidadesObraOficial.CurrentCell.RowIndex = -1) Then
                    m_oForm.GridEntidadesObraOficial.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If
                ' Removal is switched on only around the delete and is left off afterwards until
                ' Configura_Columnas_Grid switches it on again.
                m_oForm.GridEntidadesObraOficial.EnableRemove = True
                m_oForm.GridEntidadesObraOficial.DeleteSelectedRows()
                m_oForm.GridEntidadesObraOficial.Refresh()
                m_oForm.GridEntidadesObraOficial.EnableRemove = False
            End If

        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub

#End Region

    Private Sub Configura_Columnas_Grid()

        Try
            With m_oForm.GridEntidadesObraOficial

                'Empieza la carga de datos.

                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)


                '' Asigna la fuente de datos del grid
                m_oForm.GridEntidadesObraOficial.Bind(m_dSet.Tables("EntidadesObraOficial"))
                ' Cambiamos la vista
                .ChangeDisplayMode(Gui.DisplayModes.View)

                'No se permite insertar
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = True

                'Establece las columnas
                .SetColumnCellType(Columnas.id_entidad, WinDataGrid.CellTypes.[Static])
                ' Each date, name and nif column is set as a label, so it is shown read-only in
                ' the grid even though editing is enabled.
                .SetColumnCellType(Columnas.Fecha_Final + 1, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(Columnas.Fecha_inicial + 1, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(Columnas.Nombre + 1, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(Columnas.nif + 1, WinDataGrid.CellTypes.[Static])

                ' Se establece el tamaño de las columnas
                .Model.ColWidths(Columnas.nif + 1) = 70
                .Model.ColWidths(Columnas.Nombre + 1) = 280

                .Model.ColWidths(Columnas.TipoOrganismo + 1) = 165
                .Model.ColWidths(Columnas.Fecha_Final + 1) = 100
                .Model.ColWidths(Columnas.Fecha_inicial + 1) = 100

                'se mostraran diferentes columnas segun vigentes o en historial
                .SetColHidden(Columnas.id_entidad + 1, Columnas.id_entidad + 1, True)
                If m_BVigentes Then
                    ' This hides grid columns 4 to 5, the start and end dates. They are shown only
                    ' in the historical view.
                    .SetColHidden(Columnas.Fecha_inicial + 1, Columnas.Fecha_Final + 1, True)
                Else
                    .SetColHidden(Columnas.Fecha_inicial + 1, Columnas.Fecha_Final + 1, False)
                End If

                ' These are internal column indexes, so they take no plus-one offset.
                .Binder.InternalColumns(Columnas.Fecha_Final).StyleInfo.Format = "dd-MM-yy HH-mm-ss"
                .Binder.InternalColumns(Columnas.Fecha_inicial).StyleInfo.Format = "dd-MM-yy HH-mm-ss"

                ' Termina la carga de datos.
                .EndUpdate(True)
            End With

        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try


    End Sub

    Friend Sub buttonGuardar_Click()
        Dim m_oEntidad As Entidad
        Try

            m_oEntidad = New Entidad
            ' AcceptChanges runs only if the server update returns without an exception. On
            ' failure the changes stay pending and m_dSet.HasChanges remains true.
            m_oEntidad.ActualizaEntidadesObraOficial(m_dSet.Tables(0), EstadoDeUsuario.UsuarioConectado)
            m_dSet.Tables(0).AcceptChanges()

        Catch eLogSaved As LogSavedException
            ' The cursor is reset before rethrowing so the form is not left in a busy state after
            ' a failed save.
            Me.m_oForm.Cursor = Cursors.Default
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception
            Me.m_oForm.Cursor = Cursors.Default
            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        Finally
            m_oEntidad = Nothing
        End Try

    End Sub

    Friend Sub buttoncancelar_Click()
        Try
            If m_dSet.HasChanges Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextDeseaGuardarCambios"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    ' If saving throws, the exception leaves this method before Close, so the form
                    ' stays open with its changes. Answering No closes the form and discards the
                    ' changes.
                    buttonGuardar_Click()
                End If
                m_oForm.Close()
                m_oForm.Dispose()
            Else
                m_oForm.Close()
                m_oForm.Dispose()
            End If
        Catch eLogSaved As LogSavedException
            Me.m_oForm.Cursor = Cursors.Default
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception
            Me.m_oForm.Cursor = Cursors.Default
            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        Finally

        End Try

    End Sub

    Private Sub CargarDataSetEntidades()

        Dim m_oEntidad As Entidad
        Try

            'Intenta obtener los datos de la entidad desde el servidor
            m_oEntidad = New Entidad

            'Obtenemos todos los Datos de las entidades
            'boolean (True -> vigentes , False -> historial)
            m_dSet = m_oEntidad.dSetGetEntidadesObraOficial(m_BVigentes)

        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception
            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        Finally
            m_oEntidad = Nothing
        End Try
    End Sub

    Friend Sub GridEntidadesObraOficial_PrepareViewStyleInfo(ByVal e As GridPrepareViewStyleInfoEventArgs)
        Try
            ' This runs for each cell as it is drawn, so no cell ever shows buttons.
            e.Style.ShowButtons = GridShowButtons.Hide
        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub Refrescar()
        Try
            ' Iniciar las propiedades a vigentes
            m_BVigentes = True
            m_oForm.PanelBusquedaSencilla.Enabled = m_BVigentes
            m_oForm.m_WXPcontextMenu.Item(0).Item(Columnas.nif).Enabled = m_BVigentes
            ' This matches m_BVigentes, which was just set to True.
            m_oForm.panelBotones.Enabled = True

            ' Carga los datos del grid
            CargarDataSetEntidades()
            ' Mostramos los datos en el grid
            Configura_Columnas_Grid()

        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub Grid_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)

        Dim gridEntidadesObraOficieles As WinDataGrid

        Try

            gridEntidadesObraOficieles = m_oForm.GridEntidadesObraOficial


        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        Finally
            gridEntidadesObraOficieles = Nothing
        End Try

    End Sub

#Region "Ventanas de Búsqueda Avanzada"

    Private Sub oGestorBusquedaAvanzada_DataSelected(ByVal iEntidadBuscable As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Handles oGestorBusquedaAvanzada.DataSelected

        Try
            DataSelected(iEntidadBuscable, DataRowsCollection)

        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception
            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub DataSelected(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList)

        Dim drNewRow As DataRow
        Dim drEntidad As DataRow
        Try

            ' Only the first selected row is used. An empty collection throws here, and the error
            ' is logged with the entity type and the collection text.
            drEntidad = DataRowsCollection.Item(0)
            drNewRow = m_dSet.Tables(0).NewRow

            'Se Pasan todos los campos seleccionados desde la busqueda
            '------------------------------------------------------------------
            'id Entidad
            drNewRow(0) = drEntidad(0)
            ''nif
            drNewRow(2) = drEntidad(1)
            ''nombre
            drNewRow(1) = drEntidad(2)
            ''fecha Inicial
            drNewRow(3) = Now()
            ''Fecha final
            drNewRow.Item(4) = DBNull.Value
            ''Organismo Oficial
            drNewRow(5) = drEntidad(3)
            '------------------------------------------------------------------
            ' Si la entidad buscada no existe, se añade al grid
            If m_dSet.Tables(0).Select("id_entidad=" & drEntidad(0)).GetLength(0) = 0 Then
                ' Añade la fila al grid
                m_dSet.Tables(0).Rows.Add(drNewRow)

                ' After the add, RecordCount is the new total. Because grid row 0 is the header,
                ' that index is the last record: with 3 records, row 3 is the one just added.
                m_oForm.GridEntidadesObraOficial.CurrentCell.MoveTo(m_oForm.GridEntidadesObraOficial.Binder.RecordCount, 0)

            Else

                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextEntidadesObraOficialOrganismoExistente"))

            End If

            ' The results window closes whether or not the entity was added.
            CerrarFormularioDeResultadosDeBusqueda()

        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception
            ' Guarda el error en el fichero de Log remoto
            Dim arrData(1) As String
            arrData(0) = iEntidad
            arrData(1) = DataRowsCollection.ToString
            LogClient.SaveErrorInRemoteLogFile(ex, arrData)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        Finally

        End Try

    End Sub

    Private Sub EstablecerAspectoFormularioResultados(ByRef frmResultados As FormResultados)
        Try

            'Se establece el aspecto del formulario pasado por parámetro porque cada 
            'formulario que se lanza para la búsqueda de datos es diferente en función de
            'de la entidad que se esté buscando

            With frmResultados
                .FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow
                .StartPosition = FormStartPosition.CenterScreen
                'escape
                .MaximizeBox = False
                .MinimizeBox = False
                .CerrarPulsandoEscape = True
            End With
        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' The simple search's results: a single one is taken as chosen; several are shown in the results
    ''' form, and the rows chosen there come back through m_frmResultadosBusqueda_DataSelected.
    ''' </summary>
    Friend Sub PanelBusquedaSencilla_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering)
        Dim DataRowsCollection As System.Collections.ArrayList
        Try
            If iCuentaResultados = 0 Then
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextBusquedaSinResultados"))
            ElseIf iCuentaResultados = 1 Then
                DataRowsCollection = New System.Collections.ArrayList(1)
                DataRowsCollection.Add(dTablaResultados.Rows(0))
                oGestorBusquedaAvanzada_DataSelected(m_oForm.PanelBusquedaSencilla.EntidadABuscar, DataRowsCollection)
            Else
                m_frmResultadosBusqueda = New FormResultados
                m_frmResultadosBusqueda.EntidadABuscar = m_oForm.PanelBusquedaSencilla.EntidadABuscar
                m_frmResultadosBusqueda.OrderingColumn = iOrderingColumn
                m_frmResultadosBusqueda.OrderingDirection = iOrderingDirection
                m_frmResultadosBusqueda.RegisterCount = iCuentaResultados
                m_frmResultadosBusqueda.Consulta = m_oForm.PanelBusquedaSencilla.Consulta
                m_frmResultadosBusqueda.MultipleSelection = False
                m_frmResultadosBusqueda.BasicColumns = dColumnasBasicas
                m_frmResultadosBusqueda.Bind(dTablaResultados)
                m_frmResultadosBusqueda.ShowBasicColumnsOnly()
                EstablecerAspectoFormularioResultados(m_frmResultadosBusqueda)
                m_frmResultadosBusqueda.ShowDialog()
            End If
        Catch eLogSaved As Generic.Log.LogSavedException
            Throw eLogSaved
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, iCuentaResultados, sFiltro)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Private Sub m_frmResultadosBusqueda_DataSelected(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Handles m_frmResultadosBusqueda.DataSelected
        oGestorBusquedaAvanzada_DataSelected(iEntidad, DataRowsCollection)
    End Sub

    Friend Sub PanelBusquedaSencilla_MostrarBusquedaAvanzada(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables)

        Try
            ' A new manager is created on every request. Because the field is WithEvents,
            ' assigning it moves the DataSelected and FormShow handlers to the new instance.
            oGestorBusquedaAvanzada = New GestorBusquedaAvanzada(m_oForm, iEntidad, EstadoDeUsuario.UsuarioConectado)
            oGestorBusquedaAvanzada.MostrarFiltros()

        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            Dim arrData(0) As String
            arrData(0) = iEntidad
            LogClient.SaveErrorInRemoteLogFile(ex, arrData)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub oGestorBusquedaAvanzada_FormShow(ByVal form As Gui.Forms.WinForm) Handles oGestorBusquedaAvanzada.FormShow

        Try

            m_frmResultadosBusqueda = form
            ' Establece la apariencia de los formularios de resultado

            EstablecerAspectoFormularioResultados(m_frmResultadosBusqueda)
            ' ShowDialog blocks until the results window is closed. DataSelected closes it from
            ' inside this modal loop once a row is picked.
            m_frmResultadosBusqueda.ShowDialog()

        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub CerrarFormularioDeResultadosDeBusqueda()
        Try
            ' The field is cleared after disposing, so a second call does nothing.
            If Not m_frmResultadosBusqueda Is Nothing Then

                m_frmResultadosBusqueda.Hide()
                m_frmResultadosBusqueda.Close()
                m_frmResultadosBusqueda.Dispose()
                ' Elimina el formulario de resultados
                m_frmResultadosBusqueda = Nothing
            End If

        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Tipos Organismos"
    Private Sub CargarTipos()
        Dim m_ocacheBDCliente As CacheBDCliente

        Try
            ' Carga la información del combo.
            m_ocacheBDCliente = New CacheBDCliente
            m_dSetTipos = New DataSet

            ' This fills m_dSetTipos with the organism types in the current UI language, keyed by
            ' Id_Tipo_Organismo.
            m_ocacheBDCliente.DameTablaEnIdioma(m_dSetTipos, "Tipos_Organismos", "Id_Tipo_Organismo", ResourcesPool.ActualLanguage)


        Catch eLogSaved As LogSavedException
            'Relanzamos el error porque ya está tratado
            Throw eLogSaved
        Catch ex As Exception

            'Guarda el error en el fichero de Log remoto
            LogClient.SaveErrorInRemoteLogFile(ex)

            'Mostramos el error y lanzamos
            'una nueva exceptión para avisar a los formularios

            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#End Region


End Class
