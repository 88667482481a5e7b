' Backs an editing form for TIPOS_SECRE_Remitentes_Destinos records: the form forwards its events
' here, and every handler works on the form's GridRemitDest through the stored m_frm reference. On
' load, CargarTablas pulls the main table and two language tables from the SecreRegistro server
' component into m_dSetDatos and merges them row by row into a Tabla_Presentacion table, which
' configuraGrid binds through a DataView. Deletion is logical: deleting stamps Fecha_Final,
' restoring clears it, and CheckShowDeleted filters the view on that column. Edits stay in memory
' until the accept button sends Tabla_Presentacion to the server, and undo reverts everything
' since the last AcceptChanges.
Imports Syncfusion.Windows.Forms.Grid

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Gui.Forms.WinDataGrid
Imports SolteVan.Recursos
Imports Generic.Resources.ResourcesPool


Imports ComponentesDeServidor = SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Recursos = SolteVan.Recursos


Public Class FormABMRemitDestSecreCode


#Region "Codigo Manual"

    ''' <summary>
    ''' Column ordinals of Tabla_Presentacion as CrearTablaPresentacionGrid builds it, where the
    ''' Gallego name comes before the Castellano one, so the values are not in declaration order.
    ''' </summary>
    Private Enum ColumnasTablaPresentacion
        Id = 0
        Descripcion = 1
        NombreCastellano = 3
        NombreGallego = 2
        Fecha_Inicial = 4
        Fecha_Final = 5
    End Enum

    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"
    Private Const TABLA_PRESENTACION As String = "Tabla_Presentacion"

    Private Const CAMPO_ID As String = "Id"
    Private Const CAMPO_DESCRIPCION As String = "Descripcion"
    Private Const CAMPO_IDIOMA As String = "Idioma"
    Private Const CAMPO_NOMBRE_GALLEGO As String = "Nombre_Gallego"
    Private Const CAMPO_NOMBRE_CASTELLANO As String = "Nombre_Castellano"
    Private Const CAMPO_FECHA_INICIAL As String = "Fecha_Inicial"
    Private Const CAMPO_FECHA_FINAL As String = "Fecha_Final"

    ''' <summary>
    ''' Table names are the keys used to fetch tables out of m_dSetDatos, so the tables returned by
    ''' the server component must carry exactly these names.
    ''' </summary>
    Private Const TABLA_REMIT_DEST As String = "TIPOS_SECRE_Remitentes_Destinos"
    Private Const TABLA_REMIT_DEST_IDIOMAS As String = "Tipos_SECRE_Remitentes_Destinos_Idiomas"
    Private Const TABLA_REMIT_DEST_IDIOMAS_CASTELLANO As String = "Recursos_Castellano"
    Private Const TABLA_REMIT_DEST_IDIOMAS_GALLEGO As String = "Recursos_Gallego"

#End Region


    Private m_frm As FormABMRemitDestSecre


    Public Sub New(ByVal frmFormRemitDest As FormABMRemitDestSecre)

        ' Every handler here follows the same pattern: a LogSavedException is already logged and
        ' passes through unchanged, while any other error is written to the remote log once and
        ' replaced by a LogSavedException, so callers never log twice.
        Try

            m_frm = frmFormRemitDest

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Ordinals of the server's main table; configuraGrid uses only Id from this enum.
    ''' </summary>
    Private Enum CamposRemitDest
        Id = 0
        Descripcion
        Fecha_Inicial
        Fecha_Final
    End Enum

    ''' <summary>
    ''' Nombre = 2 matches the column index that ConvierteTablasBaseDatos_Presentacion reads as the
    ''' name from each language table.
    ''' </summary>
    Private Enum CamposRemitDestIdiomas
        Id_Idioma = 1
        Nombre = 2
    End Enum


#Region "DelegadoDeBorradoDeFilas"

    'Creamos un delegado que nos permita eliminar una fila en una grid o en un recurso
    Delegate Sub DelegadoDeBorradoDeFilas(ByVal dRow As DataRow)

#End Region

    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Holds the main table, both language tables and Tabla_Presentacion; CargarTablas replaces the
    ''' whole set on every call.
    ''' </summary>
    Private m_dSetDatos As DataSet

#Region "Codigo Manual"

    Friend Sub CheckShowDeleted()
        Try
            ' isNull turns a missing Fecha_Final into an empty string, so the condition is true
            ' only for rows that carry an end date, that is, logically deleted rows.
            Dim condition As String = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            ' The radio choice decides both the filter and which of the restore and delete buttons
            ' is offered, so only the action that applies to the visible rows can be used.
            If m_frm.radioShowDeleted.Checked Then
                If Not m_frm.GridRemitDest.DataSource Is Nothing Then
                    DirectCast(m_frm.GridRemitDest.DataSource, DataView).RowFilter = condition
                End If
                m_frm.btRestore.Visible = True
                m_frm.btDelete.Visible = False
            Else
                If Not m_frm.GridRemitDest.DataSource Is Nothing Then
                    DirectCast(m_frm.GridRemitDest.DataSource, DataView).RowFilter = " NOT ( " + condition + " ) "
                End If
                m_frm.btRestore.Visible = False
                m_frm.btDelete.Visible = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The caller passes BorrarFila or RestaurarFila, and both act on every row selected in the
    ''' grid. Returns Nothing.
    ''' </summary>
    Friend Function DeleteRestoreRow(ByVal BorraRestauraFila As DelegadoDeBorradoDeFilas) As Object
        Try
            Dim ArrayFilas As New ArrayList
            Dim i, iFila, iColumna As Integer
            ' One slot per primary-key column; the array is reused for every selected row because
            ' Rows.Find reads the values at the time of the call.
            Dim pks(DirectCast(m_frm.GridRemitDest.DataSource, DataView).Table.PrimaryKey.Length - 1) As Object
            Dim lista As GridRangeInfoList
            lista = m_frm.GridRemitDest.Selections.GetSelectedRows(True, False)
            ' The ranges were copied into lista first, so clearing the selection does not change
            ' what is processed.
            m_frm.GridRemitDest.Selections.Clear()
            For i = 0 To lista.Count - 1
                For iFila = lista(i).Top To lista(i).Bottom
                    ' Record rows run from 1 to RecordCount, so a selection that reaches the empty
                    ' append row skips it. With 3 records and rows 2 to 4 selected, only rows 2
                    ' and 3 are used.
                    If iFila <= m_frm.GridRemitDest.Binder.RecordCount Then
                        For iColumna = 0 To DirectCast(m_frm.GridRemitDest.DataSource, DataView).Table.PrimaryKey.Length - 1
                            ' The +1 skips the grid's header column. A key ordinal of 0 is read
                            ' from grid column 1.
                            pks(iColumna) = m_frm.GridRemitDest(iFila, DirectCast(m_frm.GridRemitDest.DataSource, DataView).Table.PrimaryKey(iColumna).Ordinal + 1).CellValue
                        Next
                        ArrayFilas.Add(DirectCast(m_frm.GridRemitDest.DataSource, DataView).Table.Rows.Find(pks))
                    End If
                Next
            Next
            ' Rows are collected before any are changed because changing Fecha_Final moves a row
            ' in or out of the filtered DataView, which would shift the grid row indices still
            ' being read above.
            For i = 0 To ArrayFilas.Count - 1
                BorraRestauraFila.Invoke(DirectCast(ArrayFilas(i), DataRow))
            Next
            m_frm.GridRemitDest.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Friend Sub BorrarFila(ByVal dRow As DataRow)
        Try
            ' Deletion only stamps the end date, so the row stays in the table and is sent to the
            ' server as an update.
            dRow(CAMPO_FECHA_FINAL) = Now()
            Return
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub RestaurarFila(ByVal dRow As DataRow)
        Try
            ' Clearing the end date makes the row pass the not-deleted filter again.
            dRow(CAMPO_FECHA_FINAL) = DBNull.Value
            Return
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    Friend Sub WBDeshacerCambios_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dtChanges As DataTable = New DataTable

        Try
            ' Reverts every edit, insert and logical delete or restore made since the last
            ' AcceptChanges, which happens after a save or at the end of configuraGrid.
            DirectCast(m_frm.GridRemitDest.DataSource, DataView).Table.RejectChanges()
            m_frm.GridRemitDest.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub butonAceptar_Click()
        Try
            SalvarDatosRemitDest()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub butonSalir_Click()
        Try
            ' Close runs before Dispose so the form can run its closing events before its
            ' resources are released.
            m_frm.Close()
            m_frm.Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub FormRemitDest_Load()
        Try
            ' Order matters: configuraGrid binds Tabla_Presentacion, which CargarTablas must build
            ' first, and CheckShowDeleted only sets a filter once the grid has a DataView as
            ' DataSource.
            CargarTablas()
            configuraGrid()
            CheckShowDeleted()
            m_frm.GridRemitDest.ChangeLanguage(Manager)
            m_frm.GridRemitDest.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub gridRemitDest_RowInserting(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Try
            Dim nuevoId As Integer
            ' The new Id is the highest Id in the table plus one, or 1 when the table is empty.
            Dim maxId As Object = m_dSetDatos.Tables.Item(TABLA_PRESENTACION).Compute("Max(" & CAMPO_ID & ")", "")
            If maxId Is Nothing OrElse maxId Is DBNull.Value Then
                nuevoId = 1
            Else
                nuevoId = Convert.ToInt32(maxId) + 1
            End If
            ' Grid column 1 is the Id column once the header offset is counted.
            m_frm.GridRemitDest.Item(e.RowIndex, 1).Text = nuevoId.ToString()
            ' Grid column 5 is ordinal 4, Fecha_Inicial, so a new row starts with the current date
            ' as its initial date.
            m_frm.GridRemitDest.Item(e.RowIndex, 5).Text = Database.QueryLiteral.FromDate(Now())
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Codigo de salvar datos"

    Private Sub SalvarDatosRemitDest()
        Dim objSecreRegistro As ComponentesDeServidor.RegistroDocumental.SecreRegistro = Nothing

        Try
            objSecreRegistro = New ComponentesDeServidor.RegistroDocumental.SecreRegistro
            ' The presentation table goes to the server together with the connected user.
            objSecreRegistro.SalvarTiposRemitentesDestinos(m_dSetDatos.Tables.Item(TABLA_PRESENTACION), EstadoDeUsuario.UsuarioConectado)
            ' AcceptChanges runs only after the server call returns, so a failed save keeps the
            ' pending changes, and undo can still revert them. After a successful save, undo no
            ' longer reaches the saved edits.
            m_dSetDatos.AcceptChanges()
            m_frm.GridRemitDest.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not objSecreRegistro Is Nothing Then
                objSecreRegistro = Nothing
            End If
        End Try
    End Sub

#End Region

#Region "Codigo Procesado Manuales"

    Friend Sub gridRemitDest_PrepareViewStyleInfo(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            ' Runs for each painted cell, so every cell of the current row is tinted and the whole
            ' row appears highlighted.
            If e.RowIndex = m_frm.GridRemitDest.CurrentCell.RowIndex Then
                e.Style.BackColor = System.Drawing.Color.AliceBlue
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#Region "Configurar variables comunes a los grids"

    Private Sub configuraGrid()
        Try
            With m_frm.GridRemitDest
                .CurrentCell.Activate(1, 1)
                ' BeginUpdate and EndUpdate batch the layout changes so the grid repaints once at
                ' EndUpdate.
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                .EnableAddNew = True
                .EnableEdit = True
                .AllowResizeToFit = False
                .SetColWidth(1, 4, 150)
                .SetColWidth(5, 6, 100)
                ' A new DataView is created on every configuration, and CheckShowDeleted later
                ' sets its RowFilter.
                .DataSource = New DataView(m_dSetDatos.Tables.Item(TABLA_PRESENTACION))

                .SetColumnCellType(CamposRemitDest.Id, CellTypes.[Static])
                .Binder.InternalColumns(CamposRemitDest.Id).StyleInfo.Clickable = False

                ' SetColHidden counts the header column, so the +1 hides the grid column that
                ' shows Id, the same offset DeleteRestoreRow uses.
                .SetColHidden(CamposRemitDest.Id + 1, CamposRemitDest.Id + 1, True)

                .SetColumnCellType(1, CellTypes.TextBox)
                .Binder.InternalColumns(1).StyleInfo.Clickable = True

                .SetColumnCellType(2, CellTypes.TextBox)
                .SetColumnCellType(3, CellTypes.TextBox)

                .SetColumnCellType(4, CellTypes.MonthCalendar)
                .SetColumnCellType(5, CellTypes.MonthCalendar)

                .EndUpdate(True)
            End With

            ' The rows added by ConvierteTablasBaseDatos_Presentacion are still in the Added
            ' state. Accepting them here means a save sends only the user's edits, and undo does
            ' not remove the loaded rows.
            m_dSetDatos.AcceptChanges()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


#End Region

#End Region


#Region "Utilidades para Crear Tablas Pre-Presentacion Datos "

    'Funcion que Crea una Columna y la anade a una Tabla

    Private Sub AgregaColumnaTabla(ByRef Tabla As DataTable, ByVal tipoDato As String, _
                                     ByVal nombreColumna As String, ByVal legible As Boolean, _
                                     ByVal unica As Boolean)

        Dim col As DataColumn = Nothing

        Try
            col = New DataColumn()
            With col
                ' tipoDato must be a fully qualified type name such as "System.String" for
                ' Type.GetType to resolve it.
                .DataType = System.Type.GetType(tipoDato)
                .ColumnName = nombreColumna
                ' The legible argument becomes ReadOnly; every call in this class passes False.
                .ReadOnly = legible
                .Unique = unica
            End With
            Tabla.Columns.Add(col)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not col Is Nothing Then
                col.Dispose()
                col = Nothing
            End If
        End Try
    End Sub

    Private Function CrearTablaPresentacionGrid() As DataTable
        Dim tablaPre As DataTable = Nothing

        Try
            tablaPre = New DataTable()
            ' Copy keeps the source schema, including its primary key, which DeleteRestoreRow
            ' needs for Rows.Find. Clearing the rows leaves only the structure.
            tablaPre = m_dSetDatos.Tables.Item(TABLA_REMIT_DEST).Copy()
            tablaPre.Rows.Clear()
            ' The two removals take out the source's columns 2 and 3, because the second call sees
            ' the shifted columns. The dates are then added again at the end.
            tablaPre.Columns.RemoveAt(2)
            tablaPre.Columns.RemoveAt(2)
            tablaPre.TableName = TABLA_PRESENTACION

            ' The columns are appended in this order to match ColumnasTablaPresentacion:
            ' Nombre_Gallego at 2, Nombre_Castellano at 3, then the two dates.
            AgregaColumnaTabla(tablaPre, "System.String", CAMPO_NOMBRE_GALLEGO, False, False)
            AgregaColumnaTabla(tablaPre, "System.String", CAMPO_NOMBRE_CASTELLANO, False, False)
            AgregaColumnaTabla(tablaPre, "System.DateTime", CAMPO_FECHA_INICIAL, False, False)
            AgregaColumnaTabla(tablaPre, "System.DateTime", CAMPO_FECHA_FINAL, False, False)

            Return tablaPre
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not tablaPre Is Nothing Then
                tablaPre.Dispose()
                tablaPre = Nothing
            End If
        End Try
    End Function

    'Funcion que Devuelve la composicion a Presentar para configurar el GRID
    Private Function DameTablaPresentacionGrid() As DataTable
        Dim tablaPre As DataTable = Nothing

        Try
            tablaPre = CrearTablaPresentacionGrid()
            ConvierteTablasBaseDatos_Presentacion(tablaPre)
            Return tablaPre
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not tablaPre Is Nothing Then
                tablaPre.Dispose()
                tablaPre = Nothing
            End If
        End Try
    End Function

    'Esta funcion convierte las tablas procedentes de la BD a Tabla de
    'Presentacion segun definicion de columnas
    Private Sub ConvierteTablasBaseDatos_Presentacion(ByRef dTablePresentacion As DataTable)
        Dim drNueva As DataRow = Nothing
        Dim i As Integer

        Try
            ' Rows are matched by position only: row i of the main table is paired with row i of
            ' each language table. Both language tables therefore need at least as many rows, in
            ' the same order, or the lookup fails or mismatches names.
            For i = 0 To m_dSetDatos.Tables.Item(TABLA_REMIT_DEST).Rows.Count - 1
                drNueva = dTablePresentacion.NewRow()
                drNueva.Item(CAMPO_ID) = m_dSetDatos.Tables.Item(TABLA_REMIT_DEST).Rows(i)(0)
                drNueva.Item(CAMPO_DESCRIPCION) = m_dSetDatos.Tables.Item(TABLA_REMIT_DEST).Rows(i)(1)
                drNueva.Item(CAMPO_NOMBRE_GALLEGO) = m_dSetDatos.Tables.Item(TABLA_REMIT_DEST_IDIOMAS_GALLEGO).Rows(i)(2)
                drNueva.Item(CAMPO_NOMBRE_CASTELLANO) = m_dSetDatos.Tables.Item(TABLA_REMIT_DEST_IDIOMAS_CASTELLANO).Rows(i)(2)
                ' Source columns 2 and 3 hold the dates that CrearTablaPresentacionGrid removed
                ' from the schema and re-added at the end.
                drNueva.Item(CAMPO_FECHA_INICIAL) = m_dSetDatos.Tables.Item(TABLA_REMIT_DEST).Rows(i)(2)
                drNueva.Item(CAMPO_FECHA_FINAL) = m_dSetDatos.Tables.Item(TABLA_REMIT_DEST).Rows(i)(3)

                dTablePresentacion.Rows.Add(drNueva)
            Next

            Return

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

#End Region


#Region "Codigo Cargar Tablas Autogenerado"

    Friend Sub CargarTablas()
        Try
            m_dSetDatos = New DataSet()
            Dim frameSecreRegistro As ComponentesDeServidor.RegistroDocumental.SecreRegistro = New ComponentesDeServidor.RegistroDocumental.SecreRegistro
            ' The presentation table is added last because DameTablaPresentacionGrid reads the
            ' three server tables out of m_dSetDatos by name.
            m_dSetDatos.Tables.Add(frameSecreRegistro.DameTablaRemitentesDestinos)
            ' The arguments 1 and 2 select which language table is returned; the merge finds each
            ' one by its table name rather than by this argument.
            m_dSetDatos.Tables.Add(frameSecreRegistro.DameTablaRemitentesDestinosIdiomas(1))
            m_dSetDatos.Tables.Add(frameSecreRegistro.DameTablaRemitentesDestinosIdiomas(2))
            m_dSetDatos.Tables.Add(DameTablaPresentacionGrid)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub

#End Region

End Class
