' Backs a form that follows data synchronisation: it loads log rows for a date range, an id text
' and a filter into a read-only grid, and through the context menu switches to a list of pending
' entity folders under a fixed temporary root. From a selected pending row it loads that entity's
' DataSet, lists its tables for viewing and editing, and can send the DataSet back or run a
' synchronisation with it. All of this shares m_dset, which holds whichever DataSet was loaded
' last, so the table, accept and sync actions need MenuTraerXmlColegiado to have run first. A
' background thread resets the date pickers to today every three minutes.
Imports Generic.ServiceComponents

Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Arquitectos.Constantes
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.IO
Imports SolteVan.ComponentesDeServidor.Workflow
Imports SolteVan.ComponentesDeServidor.Sincronizacion


Public Class FormSeguimientoSincroCode

#Region " Enums "
    ''' <summary>
    ''' Zero-based column order of the log grid. Enum values are used as they are for
    ''' Binder.InternalColumns and SetColumnCellType, and plus one when reading grid cells, because
    ''' grid column 0 is the row header; so id_entidad (1) is read from grid column 2.
    ''' </summary>
    Private Enum Columnas
        id_colegiado
        id_entidad
        Descripcion
        Size
        ultima_modificacion_fecha
        ultima_modificacion_usuario
    End Enum

    ''' <summary>
    ''' Zero-based column order of the pending grid. It assumes the pending table holds id_colegiado
    ''' and id_entidad, followed by the Tam., UltimaMod. and blank columns that MenuVerPendientes
    ''' appends. So id_entidad is grid column 2 and icono is grid column 5, the column that gets the
    ''' icon and opens the folder.
    ''' </summary>
    Private Enum ColumnasPen
        id_colegiado
        id_entidad
        Size
        ultima_modificacion_fecha
        icono
    End Enum

#End Region

#Region " Campos "

    Private m_frmSeguimientoSincro As FormSeguimientoSincro
    ''' <summary>
    ''' Shared DataSet. CargaDatos fills it with the log, and MenuTraerXmlColegiado and
    ''' MenuAceptarTablaXml replace it with the selected entity's data, which
    ''' MenuVerTablaEnXmlColegiado and MenuSincroXml then read.
    ''' </summary>
    Private m_dset As DataSet
    ''' <summary>
    ''' Entity id from the selected pending row. 0 means no id was found in that row.
    ''' </summary>
    Private m_iIdEntidad As Integer
    ''' <summary>
    ''' Stays False until the first Refrescar in FormSeguimientoSincro_Load has finished, so the
    ''' icon painting in WinDataGrid_PrepareViewStyleInfo is skipped while the form is first filled.
    ''' </summary>
    Private m_bFormLoad As Boolean
    ''' <summary>
    ''' The date refresh thread. It is kept so that ArrancarHiloRefrescoFechas can tell whether a
    ''' loop is already running.
    ''' </summary>
    Private m_oThreadRefresh As System.Threading.Thread

#End Region

#Region " Eventos"

    Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region " Constructores "

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Friend Sub New(ByVal frmSeguimientoSincro As FormSeguimientoSincro)

        MyBase.New()

        ' Like every method here, this one lets a LogSavedException pass unchanged, so an error is
        ' logged only once. Any other exception is first written to the remote log and then
        ' replaced by a LogSavedException.
        Try
            m_frmSeguimientoSincro = frmSeguimientoSincro

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region " Métodos privados "
    ''' <summary>
    ''' Root folder whose subfolders are named by entity id. The pending list, the size and date
    ''' columns and the double-click open all build their paths as this root, a backslash, and the
    ''' id.
    ''' </summary>
    Private Const RUTA_DIRSINCTEMP As String = "L:\dir_sinc_temp"

    ''' <summary>
    ''' Builds three context menus inside a new group and stores each item on the form. The third
    ''' item stays disabled until MenuVerPendientes has shown a pending list, and Refrescar disables
    ''' it again.
    ''' </summary>
    Friend Sub InitWXPContextMenu()
        Try

            ' Iniciar el Grupo de Context Menus
            m_frmSeguimientoSincro.WXPcontextMenuGroup = New WinXPContextMenuGroup

            Dim contextMenu As WinXPContextMenu

            ' Menu de :
            contextMenu = New WinXPContextMenu
            contextMenu.ResourceKeyForText = "TextGeneral"
            ' Refreshes the log with the filters currently shown on the form.
            m_frmSeguimientoSincro.WinMenuVerLogSincros = contextMenu.AddMenuItem("TextRefrescar", AddressOf MenuVerlogSincro)
            m_frmSeguimientoSincro.WXPcontextMenuGroup.AddContextMenu(contextMenu)

            ' Menu de Ver Pendiente
            contextMenu = New WinXPContextMenu
            contextMenu.ResourceKeyForText = "TextVacio"
            ' Switches the form to the list of pending entity folders.
            m_frmSeguimientoSincro.WinMenuSincrosPendientes = contextMenu.AddMenuItem("TextPendiente", AddressOf MenuVerPendientes)
            m_frmSeguimientoSincro.WXPcontextMenuGroup.AddContextMenu(contextMenu)

            ' Menu de  DatosExistentes:
            contextMenu = New WinXPContextMenu
            contextMenu.ResourceKeyForText = "TextVacio"

            ' Loads the selected pending entity's DataSet. It only makes sense once the pending
            ' grid is showing, which is why it starts disabled.
            m_frmSeguimientoSincro.WinMenuDatosPendientes = contextMenu.AddMenuItem("TextDatosExistentes", AddressOf Me.MenuTraerXmlColegiado)
            m_frmSeguimientoSincro.WXPcontextMenuGroup.AddContextMenu(contextMenu)
            m_frmSeguimientoSincro.WinMenuDatosPendientes.Enabled = False
            ' hasta aqui las Pendientes
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub MenuVerlogSincro(ByVal sender As Object, ByVal e As EventArgs)
        Try

            ' Reads the two pickers, the entity text box and the filter combo at click time, so
            ' any filter the user has changed applies at once.
            Refrescar(m_frmSeguimientoSincro.WinDateTimePickerFechaEntradaI.Value, m_frmSeguimientoSincro.WinDateTimePickerFechaEntradaII.Value, m_frmSeguimientoSincro.textboxEntidad.Text, m_frmSeguimientoSincro.cboFiltro.Text)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' menu para la llamada para traer el xml
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MenuTraerXmlColegiado(ByVal sender As Object, ByVal e As EventArgs)

        Dim cel As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Dim ind As Integer
        Dim arq As New Arquitecto

        Try

            ' Without this permission the click does nothing and shows no message.
            If PermisosUsuario.TienePermisosPara(Funcionalidades.EvlaRex_CheckSincronizacion_EzquemasExternos) = True Then

                ' Reset before reading the row, so an id left from an earlier selection is not
                ' reused when the current row has no id.
                m_iIdEntidad = 0
                m_frmSeguimientoSincro.labelDatos.Text = ""
                m_frmSeguimientoSincro.LabelColPendiente.Text = ""

                cel = m_frmSeguimientoSincro.WinDataGridSincroPen.CurrentCell
                ' Grid column 2 is ColumnasPen.id_entidad + 1. An empty cell leaves m_iIdEntidad
                ' at 0, and the block below is skipped. A non-numeric cell makes CInt throw, and
                ' the error is logged.
                If m_frmSeguimientoSincro.WinDataGridSincroPen.Item(cel.RowIndex, 2).Text <> "" Then
                    m_iIdEntidad = CInt(m_frmSeguimientoSincro.WinDataGridSincroPen.Item(cel.RowIndex, 2).Text)
                End If

                If Not m_iIdEntidad = 0 Then

                    ' cambio para que cargue todos los datos y no solo los XML.
                    m_frmSeguimientoSincro.LabelColPendiente.Text = m_frmSeguimientoSincro.WinDataGridSincroPen.Item(cel.RowIndex, 1).Text
                    ' Replaces the log DataSet in m_dset. From here on, the table view, accept and
                    ' sync actions work on this entity DataSet.
                    m_dset = arq.DameXmlColegiado(m_iIdEntidad)

                    m_frmSeguimientoSincro.cboTablas.Visible = True
                    Me.m_frmSeguimientoSincro.cboTablas.Items.Clear()


                    ' Every table in the DataSet becomes a choice in the combo. The combo is
                    ' sorted below, so its order need not match the order of the tables.
                    For ind = 0 To m_dset.Tables.Count - 1
                        Me.m_frmSeguimientoSincro.cboTablas.Items.Add(m_dset.Tables(ind).TableName)
                    Next

                    ' The label stays empty when neither marker table exists. The certificados
                    ' check comes first, so a DataSet holding both tables is marked
                    ' DatosRelacionalesServidor.
                    m_frmSeguimientoSincro.labelDatos.Text = ""

                    'si tengo la tabla certificados soy la entidad y lo identifco para poder actuallizar solo los datos del XMl que me interesan
                    If m_dset.Tables.IndexOf("certificados") >= 0 Then

                        m_frmSeguimientoSincro.labelDatos.Text = "DatosRelacionalesServidor"

                        'en caso del colegiado tengo que sacar los datos relacinales que han sido 
                        'cambiados en su colegio, que no tiene que enviar al servidor central pero que si afectan al mismo
                    ElseIf m_dset.Tables.IndexOf("actualizaciones_expedientes") >= 0 Then
                        m_frmSeguimientoSincro.labelDatos.Text = "DatosRelacionales"
                    End If

                    m_frmSeguimientoSincro.cboTablas.Sorted = True

                    ' Swaps the pending grid for the editing controls. The records grid appears
                    ' only once a table is picked in MenuVerTablaEnXmlColegiado.
                    m_frmSeguimientoSincro.WinDataGridSincroPen.Visible = False
                    m_frmSeguimientoSincro.LabelColPendiente.Visible = True
                    m_frmSeguimientoSincro.buttonAceptar.Visible = True
                    m_frmSeguimientoSincro.labelDatos.Visible = True


                    '' Miro para que colegios tengo disponible el menu sincronizar en uno o en otro ha pulsado el servidor central
                    If m_frmSeguimientoSincro.labelDatos.Text.ToLower = "datosrelacionales" Then
                        ' el boton sincro sólo en ir al servidor central disponible .
                        m_frmSeguimientoSincro.buttonSincro.Visible = True
                    Else
                        ' Reached both for DatosRelacionalesServidor and for an empty label. The
                        ' lower-cased text must equal "datosrelacionales" exactly for the sync
                        ' button to show.
                        m_frmSeguimientoSincro.buttonSincro.Visible = False
                    End If
                End If
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' menu para al llamada para traer el xml
    ''' </summary>
    Friend Sub MenuVerTablaEnXmlColegiado()
        ' Binds the table named in the combo from the DataSet that MenuTraerXmlColegiado loaded
        ' into m_dset, sets the column formats and widths, and opens every column for editing.
        Dim ind As Integer
        Try
            ' Nothing happens while no table is chosen.
            If Not m_frmSeguimientoSincro.cboTablas.Text = "" Then
                m_frmSeguimientoSincro.WinDataGridSincroPen.Visible = False
                m_frmSeguimientoSincro.WinDataGridRegistros.Visible = True
                m_frmSeguimientoSincro.WinDataGridRegistros.DataSource = Nothing

                Me.m_frmSeguimientoSincro.WinDataGridRegistros.Bind(m_dset.Tables(m_frmSeguimientoSincro.cboTablas.Text))

                '1. Formateo opciones de datetime
                For ind = 0 To Me.m_frmSeguimientoSincro.WinDataGridRegistros.Binder.InternalColumns.Count - 1
                    ' Walks the grid's internal columns and reads the DataTable column at the same
                    ' index, so both lists are taken to be in the same order. DateTime columns get
                    ' a date format and width 140, Int16, Int32, Byte and Double columns get 100,
                    ' and all others get 150. SetColWidth uses ind + 1 because of the row header:
                    ' a DateTime column at ind 2 sets grid column 3 to 140.
                    If m_dset.Tables(Me.m_frmSeguimientoSincro.cboTablas.Text).Columns(ind).DataType Is System.Type.GetType("System.DateTime") Then

                        Me.m_frmSeguimientoSincro.WinDataGridRegistros.Binder.InternalColumns(ind).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
                        Me.m_frmSeguimientoSincro.WinDataGridRegistros.SetColWidth(ind + 1, ind + 1, 140)


                    ElseIf m_dset.Tables(Me.m_frmSeguimientoSincro.cboTablas.Text).Columns(ind).DataType Is System.Type.GetType("System.Int16") Or _
                    m_dset.Tables(Me.m_frmSeguimientoSincro.cboTablas.Text).Columns(ind).DataType Is System.Type.GetType("System.Int32") Or _
                    m_dset.Tables(Me.m_frmSeguimientoSincro.cboTablas.Text).Columns(ind).DataType Is System.Type.GetType("System.Byte") Or _
                        m_dset.Tables(Me.m_frmSeguimientoSincro.cboTablas.Text).Columns(ind).DataType Is System.Type.GetType("System.Double") Then

                        Me.m_frmSeguimientoSincro.WinDataGridRegistros.SetColWidth(ind + 1, ind + 1, 100)

                    Else
                        Me.m_frmSeguimientoSincro.WinDataGridRegistros.SetColWidth(ind + 1, ind + 1, 150)

                    End If

                Next

                ' The grid enters edit mode first. Then every column is made writable, both by
                ' clearing ReadOnly and by changing its cell type to TextBox.
                Me.m_frmSeguimientoSincro.WinDataGridRegistros.ChangeDisplayMode(Gui.DisplayModes.EditSelection)

                ' DataSource is reached late-bound here. Its column count drives the loop, so it
                ' is taken to equal the internal column count.
                For ind = 0 To Me.m_frmSeguimientoSincro.WinDataGridRegistros.DataSource.columns.count - 1

                    'Desbloqueo visualmente las columnas de las tablas 
                    Me.m_frmSeguimientoSincro.WinDataGridRegistros.Binder.InternalColumns(ind).ReadOnly = False

                    'esta Linea para desbloquear las columnas
                    Me.m_frmSeguimientoSincro.WinDataGridRegistros.SetColumnCellType(ind, WinDataGrid.CellTypes.TextBox)

                Next
                'Para que se puedan añadir lineas
                Me.m_frmSeguimientoSincro.WinDataGridRegistros.EnableAddNew = True
                Me.m_frmSeguimientoSincro.WinDataGridRegistros.EnableRemove = True

                ' Shows the bound record count next to the grid.
                Me.m_frmSeguimientoSincro.TextoBoxRegistros.Text = Me.m_frmSeguimientoSincro.WinDataGridRegistros.Binder.RecordCount
                Me.m_frmSeguimientoSincro.TextoBoxRegistros.Visible = True
                Me.m_frmSeguimientoSincro.Labelregistros.Visible = True

                Me.m_frmSeguimientoSincro.WinDataGridRegistros.BorderStyle = BorderStyle.FixedSingle

                Me.m_frmSeguimientoSincro.LabelColPendiente.Visible = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' hace lo mismo que botón aceptar
    ''' </summary>
    Friend Sub MenuAceptarTablaXml()
        ' Sends the currently loaded entity DataSet back for the entity of the selected pending
        ' row, then reloads it and shows the same table again.
        Dim cel As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Dim arq As New Arquitecto
        Try
            'obtenemos la fila que se haseleccionado
            cel = m_frmSeguimientoSincro.WinDataGridSincroPen.CurrentCell

            ' The entity id is read again from pending grid column 2, not from m_iIdEntidad. An
            ' empty cell skips everything.
            If m_frmSeguimientoSincro.WinDataGridSincroPen.Item(cel.RowIndex, 2).Text <> "" Then

                ' AcceptChanges applies to the whole DataSet: rows marked deleted are removed, and
                ' added or modified rows become unchanged. The DataSet sent next therefore carries
                ' current values with no pending row states.
                m_dset.AcceptChanges()
                arq.AceptarXmlColegiado(CInt(m_frmSeguimientoSincro.WinDataGridSincroPen.Item(cel.RowIndex, 2).Text), m_dset)

                ' Reload after sending. MenuVerTablaEnXmlColegiado then rebinds the combo's table
                ' from this new DataSet.
                m_dset = arq.DameXmlColegiado(CInt(m_frmSeguimientoSincro.WinDataGridSincroPen.Item(cel.RowIndex, 2).Text))

                m_frmSeguimientoSincro.WinDataGridRegistros.Binder.DataSource = Nothing

                MenuVerTablaEnXmlColegiado()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' llamada para la sincronizacion desde el menu
    ''' </summary>
    Friend Sub MenuSincroXml()
        ' After a yes/no confirmation, synchronises the loaded entity DataSet, passing along a
        ' comma-separated list of authorised ids.
        Dim sSelectAutorizados As String
        Dim cel As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Dim i As Integer
        Dim iIdEntidad As Integer
        Dim arq As New Arquitecto
        Dim mejEnv As New MejoraEnviarRecibirServidor
        Try

            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextPreguntaSeguir"), MessageBoxButtons.YesNo) = DialogResult.Yes Then

                cel = Me.m_frmSeguimientoSincro.WinDataGridSincroPen.CurrentCell

                If Not Me.m_frmSeguimientoSincro.WinDataGridSincroPen.Item(cel.RowIndex, 2).Text = "" Then
                    ' The wait cursor is set and the form repainted before the long call, so the
                    ' cursor shows at once. Finally restores the normal cursor on success, on
                    ' error and when the answer is No.
                    Me.m_frmSeguimientoSincro.Cursor = Cursors.WaitCursor
                    Me.m_frmSeguimientoSincro.Refresh()
                    iIdEntidad = CInt(Me.m_frmSeguimientoSincro.WinDataGridSincroPen.Item(cel.RowIndex, 2).Text)

                    ' Needs an "autorizados" table in m_dset, which exists only when an entity
                    ' DataSet is loaded. The last row is added without a comma, so ids 5, 8 and 9
                    ' give "5,8,9". With no rows the string stays Nothing.
                    For i = 0 To Me.m_dset.Tables("autorizados").Rows.Count - 1
                        If i < Me.m_dset.Tables("autorizados").Rows.Count - 1 Then
                            sSelectAutorizados &= Me.m_dset.Tables("autorizados").Rows(i)("id_colegiado") & ","
                        Else
                            sSelectAutorizados &= Me.m_dset.Tables("autorizados").Rows(i)("id_colegiado")
                        End If
                    Next

                    'mejEnv es el que tiene en cuenta los certificados autorizados y sin_acceso -arq lo tiene en cuenta.

                    mejEnv.SincronizaInformacionEnServidor(m_dset, mejEnv.SincronizaTablaCertificados(CDate("01/01/2004"), sSelectAutorizados), 0, 0, CDate("01/01/2000"), iIdEntidad, EstadoDeUsuario.UsuarioConectado & "Sincro " & iIdEntidad.ToString, 9, "EnviarRecibirServidor", "SincronizaInformacionEnServidor")

                    arq.DameXmlColegiado(CInt(Me.m_frmSeguimientoSincro.WinDataGridSincroPen.Item(cel.RowIndex, 2).Text))
                    ' The records grid loses its data source, so it shows nothing until a table is
                    ' picked again.
                    Me.m_frmSeguimientoSincro.WinDataGridRegistros.Binder.DataSource = Nothing
                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_frmSeguimientoSincro.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Lists the entity folders under the temporary root that hold data, adds their size and last
    ''' write time, and switches the form to the pending grid.
    ''' </summary>
    Private Sub MenuVerPendientes(ByVal sender As Object, ByVal e As EventArgs)

        Dim isCol As String
        Dim ds As DataSet
        Dim i As Integer
        Dim params As New ArrayList

        Dim arq As New Arquitecto

        Try

            Dim rutatemp As String = RUTA_DIRSINCTEMP
            ' An empty box lists every folder. A numeric box limits the list to one entity. Any
            ' other text shows an error and returns before the wait cursor is set.
            If m_frmSeguimientoSincro.textboxEntidad.Text = "" OrElse IsNumeric(m_frmSeguimientoSincro.textboxEntidad.Text) Then
            Else
                WinMsgForm.ShowError("No Num. Col.")
                Return
            End If

            Me.m_frmSeguimientoSincro.Cursor = Cursors.WaitCursor

            ' If the root folder does not exist, the view is left as it was and no message is
            ' shown.
            If Directory.Exists(rutatemp) = True Then
                Dim subs() As String = Directory.GetDirectories(rutatemp)

                ' sSub is the last path segment, which is the folder name. When a number is typed,
                ' GetIdEntidadFromIdColegiado is called for each folder, and only the folder whose
                ' name equals the result is kept.
                For Each sub1 As String In subs
                    Dim sSub As String = sub1.Substring(sub1.LastIndexOf("\") + 1)
                    'aqui añado el filtro por colegio
                    If m_frmSeguimientoSincro.textboxEntidad.Text <> "" AndAlso sSub <> arq.GetIdEntidadFromIdColegiado(CInt(m_frmSeguimientoSincro.textboxEntidad.Text)).ToString Then
                        'nada no añado el directorio.
                    Else
                        Dim tamano As Integer = 0
                        ' Any failure to measure a folder, including a size too large for CInt,
                        ' leaves tamano at 0, and that folder is then left out.
                        Try
                            tamano = CInt(IOUtils.DirectorySize(sub1))
                        Catch ex As Exception
                        End Try

                        ' Only numeric folder names with content make it into the list.
                        If IsNumeric(sSub) Then
                            If tamano > 0 Then isCol = isCol & sSub & ","
                        End If
                    End If
                Next

                ' The trailing 0 closes the list, so it never ends in a comma and is never empty.
                ' Folders "12" with data, "15" empty and "tmp" give "12,0".
                isCol = isCol & "0"
                'busco los identificadores de colegiado que me interesan leyendo el log de errores que tengo
                'Select by default todos los repetidos y solo cojo los distintos antes de empezar a mirar el tamaño de los directorios.

                ds = arq.dSetGetLogDirSincTempEntidadesPendientes(isCol)

                ' These columns are appended after the query's own columns, so they land at
                ' ColumnasPen.Size, ultima_modificacion_fecha and icono. The blank column is added
                ' only if the query did not return one, and it defaults to an empty string.
                ds.Tables(0).Columns.Add("Tam.", Type.GetType("System.Int32"))
                ds.Tables(0).Columns.Add("UltimaMod.", Type.GetType("System.DateTime"))

                If Not ds.Tables(0).Columns.Contains(" ") Then
                    ds.Tables(0).Columns.Add(" ", Type.GetType("System.String"))
                    ds.Tables(0).Columns.Item(" ").DefaultValue = ""
                End If

                For i = 0 To ds.Tables(0).Rows.Count - 1
                    ' Size in KB. The / operator divides as floating point and CInt rounds, so
                    ' 3000 bytes gives 2.93, which becomes 3.
                    ds.Tables(0).Rows(i).Item("Tam.") = CInt(IOUtils.DirectorySize(rutatemp & "\" & ds.Tables(0).Rows(i).Item("id_entidad")) / 1024)
                    ds.Tables(0).Rows(i).Item("UltimaMod.") = Directory.GetLastWriteTime(rutatemp & "\" & ds.Tables(0).Rows(i).Item("id_entidad"))
                Next

                ' After binding, the view hides the log grid and the editing controls and enables
                ' the menu item that loads an entity's data.
                Configura_Columnas_Grid_SincroPen(ds.Tables(0))

                Me.m_frmSeguimientoSincro.WinDataGridDocs.Visible = False
                Me.m_frmSeguimientoSincro.WinDataGridSincroPen.Visible = True
                Me.m_frmSeguimientoSincro.WinDataGridRegistros.Visible = False
                Me.m_frmSeguimientoSincro.LabelColPendiente.Visible = False
                m_frmSeguimientoSincro.cboTablas.Visible = False
                Me.m_frmSeguimientoSincro.buttonAceptar.Visible = False
                Me.m_frmSeguimientoSincro.WinMenuDatosPendientes.Enabled = True
                Me.m_frmSeguimientoSincro.labelDatos.Visible = False
                Me.m_frmSeguimientoSincro.buttonSincro.Visible = False
                Me.m_frmSeguimientoSincro.LabelUsuarios.Visible = False
                Me.m_frmSeguimientoSincro.TextBoxUsuarios.Visible = False
                Me.m_frmSeguimientoSincro.Labelregistros.Visible = False
                Me.m_frmSeguimientoSincro.TextoBoxRegistros.Visible = False

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_frmSeguimientoSincro.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Cuando el form muestra el grid, pinta la columna de los distintos tipos de expedientes
    ''' con un icono del mismo.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Friend Sub WinDataGrid_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        ' Paints a light background and an icon in grid column 5 (ColumnasPen.icono + 1) of
        ' whichever grid raises the event. Only data rows past the header rows are painted, and
        ' only after the form has loaded and while the grid has records.
        Dim dgrid As WinDataGrid

        Try

            Dim rutatemp As String = RUTA_DIRSINCTEMP

            dgrid = CType(sender, WinDataGrid)

            If Me.m_bFormLoad Then
                If Not dgrid Is Nothing AndAlso dgrid.Binder.RecordCount > 0 _
                                                        And e.RowIndex > dgrid.Model.Rows.HeaderCount Then

                    If e.ColIndex = 5 Then

                        e.Style.BackColor = Color.FromArgb(251, 251, 253)
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgIconoExpediente")
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' carga el formulario
    ''' </summary>
    Friend Sub FormSeguimientoSincro_Load()

        Try

            Me.ArrancarHiloRefrescoFechas()

            ' The short date text converts back to a Date at midnight of today.
            Me.m_frmSeguimientoSincro.WinDateTimePickerFechaEntradaI.Value = Now.ToShortDateString
            Me.m_frmSeguimientoSincro.WinDateTimePickerFechaEntradaII.Value = Now

            Me.m_frmSeguimientoSincro.WinDateTimePickerFechaEntradaII.Visible = True
            Me.m_frmSeguimientoSincro.LabelFechaFinal.Visible = True


            Me.m_frmSeguimientoSincro.TextoBoxRegistros.ChangeDisplayMode(Gui.DisplayModes.View)

            Me.Refrescar(Me.m_frmSeguimientoSincro.WinDateTimePickerFechaEntradaI.Value, Me.m_frmSeguimientoSincro.WinDateTimePickerFechaEntradaII.Value, Me.m_frmSeguimientoSincro.textboxEntidad.Text, Me.m_frmSeguimientoSincro.cboFiltro.Text)

            ' Set after the first Refrescar, so that binding is not slowed by icon painting.
            m_bFormLoad = True

            ' Cleared after the first load, so later refreshes start with no entity filter.
            Me.m_frmSeguimientoSincro.textboxEntidad.Text = ""

            'Esta llamada a mejoraSincro la hago para forzar a cargar en memoria la librería y ganar velocidad
            ' (only where the installation holds its data file: without it there is nothing to warm up with).
            Dim mejorsincro As MejoraEnviarRecibirServidor = New MejoraEnviarRecibirServidor
            Dim dssincro As DataSet = New DataSet

            ' Runs only when datosrelacionales.xml sits in the application folder. It feeds that
            ' file, read as a DataSet, through one synchronisation call with fixed arguments, and
            ' nothing from the result is kept.
            If IO.File.Exists(Application.StartupPath & "\" & "datosrelacionales.xml") Then mejorsincro.SincronizaInformacionEnServidor(XmlUtils.GetDataSetFromXmlString(Generic.ServiceComponents.IOUtils.sStringFromFile(Application.StartupPath & "\" & "datosrelacionales.xml")), dssincro, 0, 0, CDate("24/11/2014"), 54584, "sa", 0, "", "")


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Groups the rows of the first table by method id (column 4) into object arrays keyed by that
    ''' id. Column 1 holds the value and column 2 its type name. Rows 3, 3, 7 give {3: two values,
    ''' 7: one value}, and an empty table gives an empty Hashtable.
    ''' </summary>
    Private Function CrearHashTableParametros(ByVal dSetParametros As DataSet) As Hashtable

        Dim iMetodoAnterior As Integer
        Dim aPars() As Object
        Dim bCambiado As Boolean
        Dim i As Integer
        Dim iA As Integer
        Dim htParametros As Hashtable
        Dim iTotal As Integer
        Dim dvFiltro As DataView
        Dim sTipo As String
        Dim sValor As String


        Try
            htParametros = New Hashtable
            iTotal = dSetParametros.Tables(0).Rows.Count

            While i <= iTotal - 1

                'Filtro la tabla por la primera llamada a método
                dvFiltro = New DataView(dSetParametros.Tables(0))
                ' The array is sized from how many rows have this Metodo value, while the inner
                ' loop stops at the first row with a different id. Rows of one method are
                ' therefore expected to be next to each other.
                iMetodoAnterior = CInt(dSetParametros.Tables(0).Rows(i)(4))
                dvFiltro.RowFilter = "Metodo =" & iMetodoAnterior
                ReDim aPars(dvFiltro.Count - 1)

                While bCambiado = False

                    sTipo = dSetParametros.Tables(0).Rows(i)(2)

                    ' A DBNull value becomes Nothing. For Date this leaves the slot empty, and a
                    ' type name not in the list also leaves the slot Nothing.
                    If Not dSetParametros.Tables(0).Rows(i)(1) Is DBNull.Value Then
                        sValor = dSetParametros.Tables(0).Rows(i)(1)
                    Else
                        sValor = Nothing
                    End If


                    Select Case sTipo.Trim
                        Case "String"
                            aPars(iA) = sValor
                        Case "Integer"
                            aPars(iA) = CInt(sValor)
                        Case "Boolean"
                            aPars(iA) = CBool(sValor)
                        Case "Date"
                            If Not sValor Is Nothing Then
                                aPars(iA) = CDate(sValor)
                            Else
                                aPars(iA) = Nothing
                            End If
                    End Select

                    ' The group ends when the next row's method id differs, or at the last row.
                    If i < iTotal - 1 Then
                        'Si iMetodoAnterior es distinto del que estoy recuperando es que hemos llegado al final del último método añadido
                        If iMetodoAnterior <> dSetParametros.Tables(0).Rows(i + 1)(4) Then bCambiado = True
                    Else
                        bCambiado = True
                    End If

                    i += 1
                    iA += 1
                End While

                ' If the same method id appears in two separate runs, Add throws for the duplicate
                ' key, and the error is logged.
                htParametros.Add(iMetodoAnterior, aPars)

                'para ir creando nuevos dv y limpiar el array de parámetros
                aPars = Nothing
                dvFiltro = Nothing
                bCambiado = False
                iA = 0
            End While

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return htParametros

    End Function

#End Region


#Region " Métodos compartidos "

    ''' <summary>
    ''' Selects the whole clicked row. The update calls wrap the change, so the grid repaints once.
    ''' </summary>
    Friend Sub WinDataGridDocs_CellClick(ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)

        Try

            Me.m_frmSeguimientoSincro.WinDataGridDocs.CurrentCell.Deactivate(True)
            Me.m_frmSeguimientoSincro.WinDataGridDocs.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.None)
            Me.m_frmSeguimientoSincro.WinDataGridDocs.Selections.Clear()
            Me.m_frmSeguimientoSincro.WinDataGridDocs.Selections.Add(Syncfusion.Windows.Forms.Grid.GridRangeInfo.Row(e.RowIndex))
            Me.m_frmSeguimientoSincro.WinDataGridDocs.EndUpdate(True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Public Sub CargaDatos(ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal sIdColegiado As String, ByVal sFiltro As String)

        Dim arq As New Arquitecto
        Try

            ' If the fetch below fails, m_dset is left as this empty DataSet.
            Me.m_dset = New DataSet

            Me.m_dset = arq.dSetGetLogSincronizacion(dtFechaInicial, dtFechaFinal, sIdColegiado, sFiltro)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Loads the log and binds it. It shows the distinct entity count only for "Check" filters,
    ''' then restores the log view and hides every pending and editing control.
    ''' </summary>
    Public Sub Refrescar(ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal sIdColegiado As String, ByVal sFiltro As String)

        Dim ed As New EstructuraDocumental
        Dim mejEnv As New MejoraEnviarRecibirServidor

        Try
            CargaDatos(dtFechaInicial, dtFechaFinal, sIdColegiado, sFiltro)

            Configura_Columnas_Grid()

            Me.m_frmSeguimientoSincro.TextoBoxRegistros.Text = Me.m_frmSeguimientoSincro.WinDataGridDocs.Binder.RecordCount
            Me.m_frmSeguimientoSincro.TextBoxUsuarios.ChangeDisplayMode(Gui.DisplayModes.View)

            ' The filter must start with ": Check " exactly. A filter like "Error: Check" returns
            ' 5 and hides the count.
            If sFiltro.IndexOf(": Check ") = 0 Then
                Me.m_frmSeguimientoSincro.LabelUsuarios.Visible = True
                Me.m_frmSeguimientoSincro.TextBoxUsuarios.Visible = True
                Me.m_frmSeguimientoSincro.TextBoxUsuarios.Text = DameDistinctCols().ToString
            Else
                Me.m_frmSeguimientoSincro.LabelUsuarios.Visible = False
                Me.m_frmSeguimientoSincro.TextBoxUsuarios.Visible = False
            End If

            'si no ha habido problemas al cargar el grid, mostrarlo
            Me.m_frmSeguimientoSincro.WinDataGridDocs.Visible = True

            Me.m_frmSeguimientoSincro.WinDataGridSincroPen.Visible = False
            Me.m_frmSeguimientoSincro.WinDataGridRegistros.Visible = False
            Me.m_frmSeguimientoSincro.LabelColPendiente.Visible = False
            m_frmSeguimientoSincro.cboTablas.Visible = False
            Me.m_frmSeguimientoSincro.buttonAceptar.Visible = False
            Me.m_frmSeguimientoSincro.labelDatos.Visible = False
            Me.m_frmSeguimientoSincro.WinMenuDatosPendientes.Enabled = False
            Me.m_frmSeguimientoSincro.buttonSincro.Visible = False
            Me.m_frmSeguimientoSincro.Labelregistros.Visible = True
            Me.m_frmSeguimientoSincro.TextoBoxRegistros.Visible = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Counts distinct id_entidad texts in the log grid. Grid rows start at 1 after the header, and
    ''' the column is Columnas.id_entidad + 1. Entities 4, 4 and 7 give 2.
    ''' </summary>
    Private Function DameDistinctCols() As Integer

        Dim distinctUsuarios As Integer
        Dim i As Integer
        Dim arrColegiados As ArrayList

        Try
            arrColegiados = New ArrayList

            For i = 0 To Me.m_frmSeguimientoSincro.WinDataGridDocs.Binder.RecordCount - 1
                If Not arrColegiados.Contains(Me.m_frmSeguimientoSincro.WinDataGridDocs.Item(i + 1, Columnas.id_entidad + 1).Text) Then
                    arrColegiados.Add(Me.m_frmSeguimientoSincro.WinDataGridDocs.Item(i + 1, Columnas.id_entidad + 1).Text)
                    distinctUsuarios += 1
                End If
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

        Return distinctUsuarios

    End Function

    ''' <summary>
    ''' Needs m_dset to hold a "LogSincro" table, as CargaDatos loads it. The log grid is made
    ''' read-only, with fixed widths for grid columns 1 to 6.
    ''' </summary>
    Private Sub Configura_Columnas_Grid()

        Try
            With Me.m_frmSeguimientoSincro.WinDataGridDocs
                .SuspendLayout()               'para que repinte una vez haya hecho todos los cambios
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.None)
                .ChangeDisplayMode(Gui.DisplayModes.View)           ' DEBE ESTAR EN MODO REPORTE PARA PINTARLO BIEN
                'bloqueo que el grid no modifique y no entre al change del binder

                Me.m_frmSeguimientoSincro.WinDataGridDocs.Bind(Me.m_dset.Tables("LogSincro"))

                .ChangeDisplayMode(Gui.DisplayModes.View)

                .SetColHidden(CInt(Columnas.id_colegiado), CInt(Columnas.id_colegiado), True)

                .SetColumnCellType(CInt(Columnas.id_colegiado), WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(CInt(Columnas.id_entidad), WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(CInt(Columnas.Descripcion), WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(CInt(Columnas.ultima_modificacion_fecha), WinDataGrid.CellTypes.ComboBox)
                .SetColumnCellType(CInt(Columnas.ultima_modificacion_usuario), WinDataGrid.CellTypes.ComboBox)

                Me.m_frmSeguimientoSincro.WinDataGridDocs.Model.ColWidths(1) = 40 ' identificador documento
                Me.m_frmSeguimientoSincro.WinDataGridDocs.Model.ColWidths(2) = 60 ' Nombre
                Me.m_frmSeguimientoSincro.WinDataGridDocs.Model.ColWidths(3) = 700 ' Descripcion
                Me.m_frmSeguimientoSincro.WinDataGridDocs.Model.ColWidths(4) = 40 ' Size
                Me.m_frmSeguimientoSincro.WinDataGridDocs.Model.ColWidths(5) = 111 ' i.revisado_fecha
                Me.m_frmSeguimientoSincro.WinDataGridDocs.Model.ColWidths(6) = 70 ' resevisado_usuario

                ' InternalColumns is zero-based, so the enum value is used here without the + 1
                ' used for grid columns.
                Me.m_frmSeguimientoSincro.WinDataGridDocs.Binder.InternalColumns(Columnas.ultima_modificacion_fecha).StyleInfo.Format = "dd-MM-yy HH:mm:ss"
                Me.m_frmSeguimientoSincro.WinDataGridDocs.EnableAddNew = False
                Me.m_frmSeguimientoSincro.WinDataGridDocs.EnableEdit = False
                Me.m_frmSeguimientoSincro.WinDataGridDocs.EnableRemove = False
                Me.m_frmSeguimientoSincro.WinDataGridDocs.BorderStyle = BorderStyle.FixedSingle
                .EndUpdate(True)
                .ResumeLayout()
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' arrancar hilo que refresca cada 180 segundos las fechas rollantes Hoy
    ''' </summary>
    Private Sub ArrancarHiloRefrescoFechas()
        ' A new thread starts only if none exists or the last one has ended, so loading the form
        ' again does not start a second loop.
        If (m_oThreadRefresh Is Nothing OrElse Not m_oThreadRefresh.IsAlive) Then
            m_oThreadRefresh = New System.Threading.Thread(AddressOf RefreshThread)
            ' A background thread, so its loop does not keep the process alive while it sleeps
            ' after the form closes.
            m_oThreadRefresh.IsBackground = True
            m_oThreadRefresh.Start()
        End If
    End Sub

    ''' <summary>
    ''' hilo de refresco de fechas
    ''' </summary>
    Private Sub RefreshThread()
        ' Every 180,000 ms (3 * 60 * 1000, so 180 seconds) the range is reset to today, 00:00:00
        ' to 23:59:59. The loop ends once the form is disposed.
        While (True)

            If Me.m_frmSeguimientoSincro.IsDisposed Then Exit While
            Try
                ' The date pickers may only be touched on the UI thread. Invoke runs
                ' PonerFechasHoy there and waits until it has finished.
                Me.m_frmSeguimientoSincro.Invoke(New MethodInvoker(AddressOf PonerFechasHoy))
            Catch ex As InvalidOperationException
                ' Invoke fails this way once the form can no longer take calls, which ends the
                ' loop.
                Exit While
            End Try


            Threading.Thread.Sleep(3 * 60 * 1000)
        End While
    End Sub

    ''' <summary>
    ''' Builds the text as day/month/year with 00:00:00 and 23:59:59, and converts it under the
    ''' current culture. Only the pickers change, and the grid keeps its rows until the next
    ''' refresh.
    ''' </summary>
    Private Sub PonerFechasHoy()
        Me.m_frmSeguimientoSincro.WinDateTimePickerFechaEntradaI.Value = CType( _
            Now.Day & "/" & Now.Month & "/" & Now.Year & " 00:00:00", Date)
        Me.m_frmSeguimientoSincro.WinDateTimePickerFechaEntradaII.Value = CType( _
            Now.Day & "/" & Now.Month & "/" & Now.Year & " 23:59:59", Date)
    End Sub

    ''' <summary>
    ''' The pending grid is bound read-only and sorted by grid column 4, which is
    ''' ColumnasPen.ultima_modificacion_fecha + 1, the UltimaMod. column.
    ''' </summary>
    Private Sub Configura_Columnas_Grid_SincroPen(ByVal dtable As DataTable)

        Try
            With Me.m_frmSeguimientoSincro.WinDataGridSincroPen

                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.None)

                .Bind(dtable)

                .ChangeDisplayMode(Gui.DisplayModes.View)
                'bloqueo que el grid no modifique y no entre al change del binder

                .SortColumn(ColumnasPen.ultima_modificacion_fecha + 1)

                .Model.ColWidths(1) = 70 ' idcol
                .Model.ColWidths(2) = 70 ' identidad
                .Model.ColWidths(3) = 70
                .Model.ColWidths(4) = 120
                .Model.ColWidths(5) = 20

                ' InternalColumns is zero-based, so index 3 is UltimaMod.
                .Binder.InternalColumns(ColumnasPen.ultima_modificacion_fecha).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
                .EnableAddNew = False
                .EnableEdit = False
                .EnableRemove = False
                .ChangeLanguage(ResourcesPool.Manager)

                .BorderStyle = BorderStyle.FixedSingle
                .EndUpdate(True)
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region " datos pendientes "
    ''' <summary>
    ''' A double-click on grid column 5 of a data row opens the folder for that row's entity, whose
    ''' id is read from column ColumnasPen.id_entidad + 1. The form repaints after any double-click.
    ''' </summary>
    Friend Sub WinDataGrid_CelldoubleClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)

        Dim dgrid As WinDataGrid

        Try

            dgrid = CType(sender, WinDataGrid)
            Dim rutatemp As String = RUTA_DIRSINCTEMP

            If e.RowIndex > 0 And e.ColIndex = 5 Then
                'llamada a abrir el fichero
                Generic.ServiceComponents.IOUtils.StartFile(rutatemp & "\" & dgrid.Item(e.RowIndex, ColumnasPen.id_entidad + 1).Text)
            End If

            Me.m_frmSeguimientoSincro.Refresh()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


#End Region

End Class
