' Manages a grid for adding, editing, logically deleting and restoring departments on the form
' passed to the constructor, and saves the results through SecreRegistro. CargarTablas loads the
' department table and two language tables. It merges them row by row into a presentation table
' that configuraGrid binds to the grid. CheckShowDeleted filters that view by Fecha_Final, and
' DeleteRestoreRow sets or clears that date on the selected rows. Each method logs an unexpected
' exception once through LogClient and rethrows it as LogSavedException, and passes an existing
' LogSavedException through unchanged, so an error is logged only once as it travels up the call
' chain.
Imports System.Data
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Syncfusion.Windows.Forms.Grid
Imports System.Drawing
Imports Syncfusion.Windows.Forms
Imports Generic.Databases
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Public Class FormABMDepartamentosSecreCode

#Region "Atributos"

    ''' <summary>
    ''' Key of a resource text; nothing in this class reads it.
    ''' </summary>
    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"

    ''' <summary>
    ''' Name given to the merged table that the grid shows and that is sent to SecreRegistro on
    ''' save.
    ''' </summary>
    Private Const TABLA_PRESENTACION As String = "Tabla_Presentacion"
    Private Const CAMPO_ID As String = "Id_Departamento"
    Private Const CAMPO_DESCRIPCION As String = "Descripcion"
    Private Const CAMPO_IDIOMA As String = "Idioma"
    Private Const CAMPO_NOMBRE_GALLEGO As String = "Nombre_Gallego"
    Private Const CAMPO_NOMBRE_CASTELLANO As String = "Nombre_Castellano"
    Private Const CAMPO_FECHA_INICIAL As String = "Fecha_Inicial"
    Private Const CAMPO_FECHA_FINAL As String = "Fecha_Final"

    Private Const TABLA_DEPARTAMENTO As String = "TIPOS_SECRE_Empleados_Departamentos"
    Private Const TABLA_DEPARTAMENTO_IDIOMAS As String = "Tipos_SECRE_Empleados_Departamentos_Idiomas"
    Private Const TABLA_DEPARTAMENTO_IDIOMAS_CASTELLANO As String = "Recursos_Castellano"
    Private Const TABLA_DEPARTAMENTO_IDIOMAS_GALLEGO As String = "Recursos_Gallego"

    ''' <summary>
    ''' The form whose grid and buttons every method reads or changes; it is set once in the
    ''' constructor.
    ''' </summary>
    Private m_frm As FormABMDepartamentosSecre
    Private m_dSetTipos As DataSet
    Private m_dSetDatos As DataSet

    ''' <summary>
    ''' Signature shared by BorrarFila and RestaurarFila, so DeleteRestoreRow can run either action
    ''' on each selected row.
    ''' </summary>
    Public Delegate Sub DelegadoDeBorradoDeFilas(ByVal dRow As DataRow)

#End Region

#Region "Métodos"

    Public Sub New(ByVal frmFormDepartamento As FormABMDepartamentosSecre)

        MyBase.New()

        Try
            m_frm = frmFormDepartamento

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub CheckShowDeleted()

        '--------------------------------------------------
        ' comprueba si se deben mostrar los borrados o no
        '--------------------------------------------------
        Dim sFiltro As String
        Try
            ' Null dates are turned into text before the comparison, so a row counts as deleted
            ' exactly when Fecha_Final holds a value.
            sFiltro = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
            ' Only one of the restore and delete buttons is visible at a time: restore when
            ' deleted rows are shown, delete otherwise.
            If m_frm.radioShowDeleted.Checked Then
                ' The filter is applied only once configuraGrid has bound the DataView; before
                ' that, only the buttons change.
                If m_frm.GridDepartamento.DataSource IsNot Nothing Then CType(m_frm.GridDepartamento.DataSource, DataView).RowFilter = sFiltro
                m_frm.btRestore.Visible = True
                m_frm.btDelete.Visible = False
            Else
                If m_frm.GridDepartamento.DataSource IsNot Nothing Then CType(m_frm.GridDepartamento.DataSource, DataView).RowFilter = " NOT ( " & sFiltro & " ) "
                m_frm.btRestore.Visible = False
                m_frm.btDelete.Visible = True
            End If

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Function DeleteRestoreRow(ByVal BorraRestauraFila As FormABMDepartamentosSecreCode.DelegadoDeBorradoDeFilas) As Object

        '----------------------------------------------
        ' borrado lógico de la fila seleccionada
        '----------------------------------------------
        Dim nFila As Integer

        Try
            Dim ArrayFilasABorrar As New ArrayList
            Dim nColumna, i As Integer
            ' Buffer for the primary key values of one row. It is reused for each row because
            ' Rows.Find reads it before the next row overwrites it.
            Dim nClavesFila(CType(m_frm.GridDepartamento.DataSource, DataView).Table.PrimaryKey.Length - 1) As Object

            ' The selected ranges are read before the selection is cleared, and every row from Top
            ' to Bottom of each range is visited.
            Dim selecciones As GridRangeInfoList = m_frm.GridDepartamento.Selections.GetSelectedRows(True, False)
            m_frm.GridDepartamento.Selections.Clear()
            For nRangoSeleccionado As Integer = 0 To selecciones.Count - 1
                Dim j As Integer = selecciones(nRangoSeleccionado).Top
                While j <= selecciones(nRangoSeleccionado).Bottom
                    nFila = j
                    ' Rows past RecordCount, such as the empty add-new row, hold no data record
                    ' and are skipped.
                    If nFila <= m_frm.GridDepartamento.Binder.RecordCount Then
                        For nColumna = 0 To CType(m_frm.GridDepartamento.DataSource, DataView).Table.PrimaryKey.Length - 1
                            ' Grid column 0 holds the row headers, so data column ordinal k is
                            ' read from grid column k + 1.
                            nClavesFila(nColumna) = m_frm.GridDepartamento(nFila, CType(m_frm.GridDepartamento.DataSource, DataView).Table.PrimaryKey(nColumna).Ordinal + 1).CellValue
                        Next
                        ArrayFilasABorrar.Add(CType(m_frm.GridDepartamento.DataSource, DataView).Table.Rows.Find(nClavesFila))
                    End If
                    j += 1
                End While
            Next

            ' The rows are changed only after all of them are found. Changing Fecha_Final makes
            ' the filtered view drop the row, which would shift the grid rows still to be read.
            For i = 0 To ArrayFilasABorrar.Count - 1
                BorraRestauraFila(CType(ArrayFilasABorrar(i), DataRow))
            Next

            m_frm.GridDepartamento.Refresh()

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Function

    Friend Sub BorrarFila(ByVal dRow As DataRow)

        '----------------------------------------------
        ' borrado lógico de la fila seleccionada
        '----------------------------------------------
        Try
            ' Logical delete: the row stays in the table and is only hidden by the
            ' CheckShowDeleted filter until the change is saved.
            dRow(CAMPO_FECHA_FINAL) = Now

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub RestaurarFila(ByVal dRow As DataRow)

        '----------------------------------------------
        ' restauración de la fila seleccionada
        '----------------------------------------------
        Try
            ' Clearing the end date makes the row count as active again under the filter.
            dRow(CAMPO_FECHA_FINAL) = DBNull.Value

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub WBDeshacerCambios_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        '-------------------------------------
        ' descarta todos los cambios
        '-------------------------------------
        Dim dTableAux As New DataTable
        Try

            ' Restores the presentation table to its last AcceptChanges point, either the state
            ' after loading or the state after the last save, and drops rows added since then.
            CType(m_frm.GridDepartamento.DataSource, DataView).Table.RejectChanges()
            m_frm.GridDepartamento.Refresh()

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub butonAceptar_Click()
        Try
            SalvarDatosDepartamento()

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub butonSalir_Click()
        Try
            ' The form is closed first and then disposed, which releases its grid and data
            ' bindings.
            m_frm.Close()
            m_frm.Dispose()

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub FormDepartamento_Load()

        Try
            ' Order matters: the tables must exist before the grid binds to them, and the filter
            ' needs the bound DataView.
            CargarTablas()
            configuraGrid()
            CheckShowDeleted()
            m_frm.GridDepartamento.Refresh()
            m_frm.GridDepartamento.ChangeLanguage(ResourcesPool.Manager)

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Column positions in the department table as SecreRegistro returns it;
    ''' CrearTablaPresentacionGrid relies on them.
    ''' </summary>
    Private Enum CamposDepartamento As Integer
        Id_Departamento
        Descripcion
        Fecha_Inicial
        Fecha_Final
    End Enum

    ''' <summary>
    ''' Column positions in the language tables. Nombre = 2 matches the index that
    ''' ConvierteTablasBaseDatos_Presentacion reads.
    ''' </summary>
    Private Enum CamposDepartamentoIdiomas
        Id_Idioma = 1
        Nombre = 2
    End Enum

    ''' <summary>
    ''' Column order of the presentation table: the id and description, then Galician and Castilian
    ''' names at 2 and 3, then the dates at 4 and 5. Grid columns are these values plus one.
    ''' </summary>
    Private Enum ColumnasTablaPresentacion
        Id_Departamento
        Descripcion
        NombreCastellano = 3
        NombreGallego = 2
        Fecha_Inicial = 4
        Fecha_Final = 5
    End Enum

    Friend Sub gridDepartamento_RowInserting(ByVal sender As Object, ByVal e As GridRowEventArgs)

        Try

            Dim numFilas As Integer
            ' The new id is the highest id in the presentation table plus one. For example, with
            ' a highest id of 12 the new row gets 13. The start date defaults to now.
            Dim maxId As Object = m_dSetDatos.Tables(TABLA_PRESENTACION).Compute("Max(" & CAMPO_ID & ")", "")
            If maxId Is DBNull.Value OrElse maxId Is Nothing Then
                numFilas = 1
            Else
                numFilas = Convert.ToInt32(maxId) + 1
            End If
            m_frm.GridDepartamento(e.RowIndex, ColumnasTablaPresentacion.Id_Departamento + 1).Text = numFilas.ToString()
            m_frm.GridDepartamento(e.RowIndex, ColumnasTablaPresentacion.Fecha_Inicial + 1).Text = Database.QueryLiteral.FromDate(Now)
        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub SalvarDatosDepartamento()

        Dim SecreRegistro As SecreRegistro = Nothing

        Try
            SecreRegistro = New SecreRegistro

            ' Sends the whole presentation table together with the connected user, so new, edited
            ' and date-changed rows are all handled by SecreRegistro.
            SecreRegistro.SalvarTiposdepartamentos(m_dSetDatos.Tables(TABLA_PRESENTACION), EstadoDeUsuario.UsuarioConectado)

            ' Reached only if the save succeeds. It marks the rows unchanged, so a later undo
            ' cannot revert saved edits, while a failed save keeps the changes pending.
            m_dSetDatos.AcceptChanges()

            m_frm.GridDepartamento.Refresh()

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            If Not SecreRegistro Is Nothing Then
                SecreRegistro = Nothing
            End If
        End Try
    End Sub

    Friend Sub gridDepartamento_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)

        Try
            ' Paints every cell of the row that holds the current cell, which highlights the whole
            ' active row.
            If e.RowIndex = m_frm.GridDepartamento.CurrentCell.RowIndex Then
                e.Style.BackColor = Color.AliceBlue
            End If

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub configuraGrid()

        Try
            'desmarcamos la seleccion actual.
            With m_frm
                With .GridDepartamento

                    ' Moves the current cell to the first data cell, which drops any earlier
                    ' position before the grid is rebound.
                    .CurrentCell.Activate(1, 1)

                    'no queremos que se actualice hasta que lo hayamos configurado
                    .BeginUpdate(BeginUpdateOptions.Invalidate)

                    .AllowResizeToFit = False

                    'Definmos para todas las columnas de el mismo ancho
                    .SetColWidth(1, 4, 150)

                    'accounts close date
                    .SetColWidth(5, 6, 100)


                    .EnableAddNew = True
                    .EnableEdit = True

                    .DataSource = New DataView(m_dSetDatos.Tables(TABLA_PRESENTACION))

                    ' SetColumnCellType is given the enum position directly, while SetColHidden
                    ' below is given the grid column, which is that position plus one.
                    .SetColumnCellType(ColumnasTablaPresentacion.Id_Departamento, WinDataGrid.CellTypes.Static)
                    .Binder.InternalColumns(ColumnasTablaPresentacion.Id_Departamento).StyleInfo.Clickable = False


                    'ocultamos la clave    
                    .SetColHidden(ColumnasTablaPresentacion.Id_Departamento + 1, ColumnasTablaPresentacion.Id_Departamento + 1, True)

                    .SetColumnCellType(ColumnasTablaPresentacion.Descripcion, WinDataGrid.CellTypes.TextBox)
                    .Binder.InternalColumns(ColumnasTablaPresentacion.Descripcion).StyleInfo.Clickable = True


                    .SetColumnCellType(ColumnasTablaPresentacion.NombreGallego, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(ColumnasTablaPresentacion.NombreCastellano, WinDataGrid.CellTypes.TextBox)

                    .SetColumnCellType(ColumnasTablaPresentacion.Fecha_Inicial, WinDataGrid.CellTypes.MonthCalendar)
                    .SetColumnCellType(ColumnasTablaPresentacion.Fecha_Final, WinDataGrid.CellTypes.MonthCalendar)

                    'ponemos el updating de nuevo
                    .EndUpdate(True)

                    ' The presentation rows built during loading are still marked as added.
                    ' Accepting them makes only the user's later edits count as changes for saving
                    ' and undo.
                    m_dSetDatos.AcceptChanges()

                End With
            End With

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub AgregaColumnaTabla(ByRef Tabla As DataTable, ByVal tipoDato As String, ByVal nombreColumna As String, ByVal legible As Boolean, ByVal unica As Boolean)

        Dim dColumnTemporal As DataColumn = Nothing

        Try

            dColumnTemporal = New DataColumn
            With dColumnTemporal
                ' The type is resolved from its full name, as in "System.String", so the caller
                ' must pass a name that Type.GetType can find.
                .DataType = Type.GetType(tipoDato)
                .ColumnName = nombreColumna
                ' The flag given as legible sets ReadOnly; False keeps the column editable.
                .ReadOnly = legible
                .Unique = unica
            End With

            Tabla.Columns.Add(dColumnTemporal)

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            If dColumnTemporal IsNot Nothing Then
                dColumnTemporal.Dispose()
                dColumnTemporal = Nothing
            End If
        End Try

    End Sub

    Private Function CrearTablaPresentacionGrid() As DataTable

        Dim dTableTemporal As DataTable = Nothing
        Dim dColumns As DataColumn()
        Dim dColumn As DataColumn
        Dim dRow As DataRow

        Try

            dTableTemporal = New DataTable

            'creamos el esquema de la tabla de presentacion, copiando el de la tabla real, eliminando la columnas que nos sobran
            'eliminamos la columnas que nos costara más trabajo eliminando despues
            dTableTemporal = m_dSetDatos.Tables(TABLA_DEPARTAMENTO).Copy
            dTableTemporal.Rows.Clear()

            ' Both calls remove index 2: first Fecha_Inicial, then Fecha_Final, which has moved
            ' into that index. The dates are added again after the two name columns to match
            ' ColumnasTablaPresentacion.
            dTableTemporal.Columns.RemoveAt(CamposDepartamento.Fecha_Inicial)
            dTableTemporal.Columns.RemoveAt(CamposDepartamento.Fecha_Inicial)

            dTableTemporal.TableName = TABLA_PRESENTACION

            AgregaColumnaTabla(dTableTemporal, "System.String", CAMPO_NOMBRE_GALLEGO, False, False)


            AgregaColumnaTabla(dTableTemporal, "System.String", CAMPO_NOMBRE_CASTELLANO, False, False)

            AgregaColumnaTabla(dTableTemporal, "System.DateTime", CAMPO_FECHA_INICIAL, False, False)
            AgregaColumnaTabla(dTableTemporal, "System.DateTime", CAMPO_FECHA_FINAL, False, False)

            Return dTableTemporal

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            If dTableTemporal IsNot Nothing Then
                dTableTemporal.Dispose()
                dTableTemporal = Nothing
            End If
        End Try

    End Function

    Private Function DameTablaPresentacionGrid() As DataTable

        Dim dTablePresentacion As DataTable = Nothing

        Try

            ' The schema is built first and then filled, so the presentation columns exist before
            ' any value is assigned.
            dTablePresentacion = CrearTablaPresentacionGrid()

            ConvierteTablasBaseDatos_Presentacion(dTablePresentacion)

            Return dTablePresentacion

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            If dTablePresentacion IsNot Nothing Then
                dTablePresentacion.Dispose()
                dTablePresentacion = Nothing
            End If
        End Try

    End Function

    Private Sub ConvierteTablasBaseDatos_Presentacion(ByRef dTablePresentacion As DataTable)
        Try

            Dim dRow As DataRow
            Dim nFila As Integer

            ' One presentation row is built for each department row. Its rows start as added and
            ' become unchanged only after configuraGrid calls AcceptChanges.
            For nFila = 0 To m_dSetDatos.Tables(TABLA_DEPARTAMENTO).Rows.Count - 1
                dRow = dTablePresentacion.NewRow

                ' Values are taken by position: 0 and 1 are the id and description, and 2 and 3
                ' are the start and end dates, as listed in CamposDepartamento.
                dRow(CAMPO_ID) = m_dSetDatos.Tables(TABLA_DEPARTAMENTO).Rows(nFila)(0)
                dRow(CAMPO_DESCRIPCION) = m_dSetDatos.Tables(TABLA_DEPARTAMENTO).Rows(nFila)(1)
                ' The pairing is by row index, so row n of each language table must belong to the
                ' same department as row n of the department table, and the language tables need
                ' at least as many rows.
                dRow(CAMPO_NOMBRE_GALLEGO) = m_dSetDatos.Tables(TABLA_DEPARTAMENTO_IDIOMAS_GALLEGO).Rows(nFila)(2)
                dRow(CAMPO_NOMBRE_CASTELLANO) = m_dSetDatos.Tables(TABLA_DEPARTAMENTO_IDIOMAS_CASTELLANO).Rows(nFila)(2)
                dRow(CAMPO_FECHA_INICIAL) = m_dSetDatos.Tables(TABLA_DEPARTAMENTO).Rows(nFila)(2)
                dRow(CAMPO_FECHA_FINAL) = m_dSetDatos.Tables(TABLA_DEPARTAMENTO).Rows(nFila)(3)

                dTablePresentacion.Rows.Add(dRow)
            Next

        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    Friend Sub CargarTablas()

        Try

            'inicializamos las colecciones de datos del objeto.
            m_dSetDatos = New DataSet

            Dim objCategoria As New SecreRegistro

            m_dSetDatos.Tables.Add(objCategoria.DameTabladepartamentos)
            ' The two language tables are requested with arguments 1 and 2.
            ' ConvierteTablasBaseDatos_Presentacion finds them by the Recursos_Gallego and
            ' Recursos_Castellano names, not by these arguments.
            m_dSetDatos.Tables.Add(objCategoria.DameTabladepartamentosIdiomas(1))
            m_dSetDatos.Tables.Add(objCategoria.DameTabladepartamentosIdiomas(2))
            ' Added last, because building the presentation table reads the three tables already
            ' placed in m_dSetDatos.
            m_dSetDatos.Tables.Add(DameTablaPresentacionGrid())

        Catch exc As LogSavedException
            Throw exc

        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

#End Region

End Class
