' Acts as the controller behind a grid form for maintaining registry groups: it loads the groups
' table and two per-language name tables from a server component, merges them row by row into one
' presentation table, binds that table to the grid, and sends it back to the server on save.
' Groups are never removed; withdrawing one stamps its end date, restoring one clears it, and a
' radio button switches the grid's row filter between withdrawn and active rows. Handlers that
' touch the data need FormGrupos_Load to have run first, because they read the DataSets and the
' grid data source it builds. AcceptChanges after loading and after each save sets the baseline
' that the undo handler returns to. Each method logs unexpected exceptions remotely and rethrows
' them as LogSavedException, and passes already-logged ones through unchanged.
Imports Constantes = SolteVan.Constantes
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Databases
Imports Generic.WorkFlow
Imports SolteVan.EvlaRex
Imports Syncfusion.Windows.Forms.Grid


Public Class FormABMGruposSecreRegistroCode
    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"

#Region " Declaraciones "

    ''' <summary>
    ''' Names under which tables are looked up in m_dSetDatos; the tables added in CargarTablas must
    ''' carry these names, or the lookups by name return Nothing.
    ''' </summary>
    Private Const TABLA_GRUPOS As String = "TIPOS_SECRE_Registro_Grupos"
    Private Const TABLA_GRUPOS_IDIOMAS As String = "Tipos_SECRE_Registro_Grupos_Idiomas"
    Private Const TABLA_PRESENTACION As String = "Tabla_Presentacion"

#Region "Constantes tabla principal"
    Private Const CAMPO_ID_GRUPO As String = "Id_Registro_Grupo"
    Private Const CAMPO_DESCRIPCION As String = "Descripcion"
    Private Const CAMPO_IDIOMA As String = "Idioma"
    Private Const CAMPO_NOMBRE_GALLEGO As String = "Nombre_Gallego"
    Private Const CAMPO_NOMBRE_CASTELLANO As String = "Nombre_Castellano"
    Private Const CAMPO_ENTRADA_SALIDA As String = "Entrada_Salida"
    Private Const CAMPO_FECHA_INICIAL As String = "Fecha_Inicial"
    Private Const CAMPO_FECHA_FINAL As String = "Fecha_Final"

#End Region


    ''' <summary>
    ''' Names of the two per-language tables; ConvierteTablasBaseDatos_Presentacion reads the
    ''' Gallego and Castellano names from them.
    ''' </summary>
    Private Const TABLA_GRUPOS_IDIOMAS_CASTELLANO As String = "Recursos_Castellano"
    Private Const TABLA_GRUPOS_IDIOMAS_GALLEGO As String = "Recursos_Gallego"


    ''' <summary>
    ''' Form whose grid and buttons this class drives; only the constructor that takes a form sets
    ''' it.
    ''' </summary>
    Private m_frmFormGrupos As FormABMGruposSecreRegistro

    ''' <summary>
    ''' Holds the single Entrada/Salida lookup table that feeds the combo box of the direction
    ''' column.
    ''' </summary>
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Holds the server tables and the presentation table bound to the grid; each CargarTablas call
    ''' rebuilds it from scratch, so a reload drops unsaved edits.
    ''' </summary>
    Private m_dSetDatos As DataSet
#End Region


#Region " Constructor "


    ''' <summary>
    ''' Keeps the form so the handlers below can reach its grid and buttons.
    ''' </summary>
    Public Sub New(ByVal frmFormGrupos As FormABMGruposSecreRegistro)
        MyBase.New()
        Try
            m_frmFormGrupos = frmFormGrupos
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub New()
    End Sub


#End Region

    Friend Sub CheckShowDeleted()
        Try

            ' A row counts as withdrawn when Fecha_Final holds any value: isNull turns a null end
            ' date into an empty string, so only rows with a date pass this test.
            Dim filterDeleted As String = " Convert(isNull(Fecha_Final,''),System.String) <> '' "

            ' The filter and the visible button switch together, so Restore appears only over
            ' withdrawn rows and Delete only over active ones; the filter is skipped while no
            ' DataSource is bound, as happens before configuraGrid runs.
            If m_frmFormGrupos.radioShowDeleted.Checked Then
                If Not m_frmFormGrupos.GridGrupos.DataSource Is Nothing Then CType(m_frmFormGrupos.GridGrupos.DataSource, DataView).RowFilter = filterDeleted
                m_frmFormGrupos.btRestore.Visible = True
                m_frmFormGrupos.btDelete.Visible = False
            Else
                If Not m_frmFormGrupos.GridGrupos.DataSource Is Nothing Then CType(m_frmFormGrupos.GridGrupos.DataSource, DataView).RowFilter = " NOT ( " & filterDeleted & " ) "
                m_frmFormGrupos.btRestore.Visible = False
                m_frmFormGrupos.btDelete.Visible = True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Enum CamposGrupos
        Id_Registro_Grupo
        Descripcion
        Entrada_Salida
        Fecha_Inicial
        Fecha_Final
    End Enum

    Private Enum CamposGruposIdiomas
        Id_Idioma = 1
        Nombre = 2
    End Enum

    Private Enum ColumnasTablaPresentacion
        Id_Registro_Grupo = 0
        Descripcion = 1
        NombreCastellano = 3
        NombreGallego = 2
        Entrada_Salida = 4
        Fecha_Inicial = 5
        Fecha_Final = 6
    End Enum

    ''' <summary>
    ''' Signature shared by BorrarFila and RestaurarFila, so DeleteRestoreRow can take either one as
    ''' its action.
    ''' </summary>
    Delegate Sub DelegadoDeBorradoDeFilas(ByVal dRow As DataRow)

    ''' <summary>
    ''' Applies the given action to every row selected in the grid. All rows are collected first and
    ''' changed afterwards, because changing Fecha_Final moves a row in or out of the view's
    ''' RowFilter, which would shift the grid row numbers still being read.
    ''' </summary>
    Friend Function DeleteRestoreRow(ByVal BorraRestauraFila As DelegadoDeBorradoDeFilas) As Object
        Try
            Dim deleteRows As New ArrayList
            ' Buffer for one row's key values, sized to the number of primary key columns and
            ' reused for each row.
            Dim ArrayPK(CType(m_frmFormGrupos.GridGrupos.DataSource, DataView).Table.PrimaryKey.Length - 1) As Object

            ' Obtención rangos seleccionados
            Dim myList As GridRangeInfoList = m_frmFormGrupos.GridGrupos.Selections.GetSelectedRows(True, False)
            ' The selected ranges are already held in myList, so clearing the selection here does
            ' not affect the loop.
            m_frmFormGrupos.GridGrupos.Selections.Clear()

            ' for para filas seleccionadas en el grid
            ' recorremos la selección por rangos
            For k As Integer = 0 To myList.Count - 1
                ' obtenemos índice de la primera y última fila del rango
                Dim first As Integer = myList(k).Top
                Dim last As Integer = myList(k).Bottom

                ' recorremos fila a fila desde la primera hasta la ultima fila del rango
                For i As Integer = first To last
                    ' Si el índice de la fila es menor que el número total de filas que aparecen en el grid
                    If i <= m_frmFormGrupos.GridGrupos.Binder.RecordCount Then
                        ' colPK -> columna de la clave primaria
                        For colPK As Integer = 0 To CType(m_frmFormGrupos.GridGrupos.DataSource, DataView).Table.PrimaryKey.Length - 1

                            ' Grid column 0 is the row header, so a table column with ordinal n
                            ' sits in grid column n + 1; a key at ordinal 0 is read from grid
                            ' column 1, the hidden ID column.
                            ArrayPK(colPK) = m_frmFormGrupos.GridGrupos(i, CType(m_frmFormGrupos.GridGrupos.DataSource, DataView).Table.PrimaryKey(colPK).Ordinal + 1).CellValue

                        Next
                        ' Finds the row in the underlying table by key rather than by view
                        ' position, so the filter's ordering does not matter.
                        deleteRows.Add(CType(m_frmFormGrupos.GridGrupos.DataSource, DataView).Table.Rows.Find(ArrayPK))
                    End If
                Next
            Next

            ' eliminamos todas las filas seleccionadas en el DataView asociado al grid
            For i As Integer = 0 To deleteRows.Count - 1
                BorraRestauraFila(DirectCast(deleteRows(i), DataRow))
            Next
            ' Repaints so that rows which left the filter disappear from view.
            m_frmFormGrupos.GridGrupos.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function
    ''' <summary>
    ''' Soft delete: the row stays in the table and is saved with its end date set to now, which
    ''' moves it into the withdrawn view.
    ''' </summary>
    Friend Sub BorrarFila(ByVal dRow As DataRow)
        Try
            dRow(CAMPO_FECHA_FINAL) = Now
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the end date returns the row to the active view, because the filter treats a null
    ''' end date as not withdrawn.
    ''' </summary>
    Friend Sub RestaurarFila(ByVal dRow As DataRow)
        Try
            dRow(CAMPO_FECHA_FINAL) = DBNull.Value
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub WBDeshacerCambios_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dTablaImportacion As New DataTable
        Try

            ' Reverts every edit, insert, withdrawal and restore back to the last AcceptChanges,
            ' which runs after loading and after each successful save.
            CType(m_frmFormGrupos.GridGrupos.DataSource, DataView).Table.RejectChanges()
            m_frmFormGrupos.GridGrupos.Refresh()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    Friend Sub butonAceptar_Click()
        Try
            SalvarDatosGrupos()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Friend Sub butonSalir_Click()
        Try
            m_frmFormGrupos.Close()
            m_frmFormGrupos.Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Order matters: CargarTablas fills the DataSets that configuraGrid binds, and
    ''' CheckShowDeleted can only filter once configuraGrid has set the DataSource; the first filter
    ''' shows active rows unless the withdrawn option is already checked.
    ''' </summary>
    Friend Sub FormGrupos_Load()
        Try
            CargarTablas()
            configuraGrid()
            CheckShowDeleted()
            m_frmFormGrupos.GridGrupos.ChangeLanguage(ResourcesPool.Manager)
            m_frmFormGrupos.GridGrupos.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

    Friend Sub gridGrupos_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)

        Try
            ' Max is taken over the whole presentation table, not the filtered view; on an empty
            ' table Compute returns DBNull and the ID stays 1.
            Dim maxId As Object = m_dSetDatos.Tables(TABLA_PRESENTACION).Compute("Max(" & CAMPO_ID_GRUPO & ")", "")
            'Damos valor a la primera columna
            Dim NumOrden As Integer = 1
            If maxId IsNot DBNull.Value AndAlso maxId IsNot Nothing Then NumOrden = Convert.ToInt32(maxId) + 1
            ' The new row's ID is the highest ID plus one, withdrawn rows included; with a highest
            ' ID of 12 the new one gets 13.
            m_frmFormGrupos.GridGrupos(e.RowIndex, 1).Text = NumOrden.ToString
            ' With the header offset, grid column 6 is table ordinal 5, Fecha_Inicial, so each new
            ' row gets the current date as its start date.
            m_frmFormGrupos.GridGrupos(e.RowIndex, 6).Text = Database.QueryLiteral.FromDate(Now)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Sends the whole presentation table to the server component along with the connected user,
    ''' then marks it unchanged. If the server call throws, AcceptChanges is skipped, so the edits
    ''' stay pending and can still be undone or saved again.
    ''' </summary>
    Private Sub SalvarDatosGrupos()
        Dim oSecreRegistro As ComponentesDeServidor.RegistroDocumental.SecreRegistro

        Try
            oSecreRegistro = New ComponentesDeServidor.RegistroDocumental.SecreRegistro

            oSecreRegistro.SalvarTiposGrupos(m_dSetDatos.Tables(TABLA_PRESENTACION), EstadoDeUsuario.UsuarioConectado)

            m_dSetDatos.AcceptChanges()


            m_frmFormGrupos.GridGrupos.Refresh()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oSecreRegistro Is Nothing Then oSecreRegistro = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Paints every cell of the row that holds the current cell, so the active row is marked across
    ''' all columns.
    ''' </summary>
    Friend Sub gridGrupos_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            If e.RowIndex = m_frmFormGrupos.GridGrupos.CurrentCell.RowIndex Then
                e.Style.BackColor = Color.AliceBlue
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' BeginUpdate and EndUpdate wrap the whole setup, so the grid repaints once at the end.
    ''' </summary>
    Private Sub configuraGrid()
        Try

            With Me.m_frmFormGrupos.GridGrupos

                .CurrentCell.Activate(1, 1)
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                'No deseo que se me redimensione el grid
                .AllowResizeToFit = False


                ' With the header offset, grid columns 1 to 4 are ID, description, direction and
                ' Gallego name, and 6 and 7 are the two dates; column 5, the Castellano name, gets
                ' its own width below.
                .SetColWidth(1, 4, 150)
                .SetColWidth(6, 7, 100)

                .Model.ColWidths(5) = 95
                .EnableAddNew = True
                .EnableEdit = True


                ' Binds a new DataView over the presentation table; CheckShowDeleted and
                ' DeleteRestoreRow cast DataSource back to DataView and reach the table through
                ' it.
                .DataSource = New DataView(m_dSetDatos.Tables(TABLA_PRESENTACION))

                'Preparamos la malla
                'Columna 1 : Identificador secuencial de la fila no editable
                .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                .Binder.InternalColumns(0).StyleInfo.Clickable = False

                'Columna 2 : Identificador interno del grupo no visible(ID)
                .SetColHidden(1, 1, True)

                'Columna 3 : Descripcion del grupo
                .SetColumnCellType(1, WinDataGrid.CellTypes.CheckBox)
                .Binder.InternalColumns(1).StyleInfo.Clickable = True


                'Columna 4 : Tipo  Entrada/Salida
                .SetColumnCellType(2, WinDataGrid.CellTypes.ComboBox)
                ' Binder column 2 is Entrada_Salida; the combo stores the code from lookup column
                ' 0 (E or S) and shows the word from column 1 (Entrada or Salida).
                With .Binder.InternalColumns(2).StyleInfo
                    .DataSource = m_dSetTipos.Tables(0)
                    .DisplayMember = m_dSetTipos.Tables(0).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(0).Columns(0).ColumnName
                End With
                'Columna 5 : Nombre Castellano
                .SetColumnCellType(3, WinDataGrid.CellTypes.CheckBox)

                'Columna 6 : Nombre Gallego
                .SetColumnCellType(4, WinDataGrid.CellTypes.CheckBox)

                .SetColumnCellType(5, WinDataGrid.CellTypes.MonthCalendar)
                .SetColumnCellType(6, WinDataGrid.CellTypes.MonthCalendar)
                .EndUpdate(True)
                ' Marks the newly built rows as unchanged, so loading does not count as edits and
                ' RejectChanges returns to this state.
                m_dSetDatos.AcceptChanges()
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Builds a column from a type name resolved through Type.GetType, so the string must be a full
    ''' name such as System.String; the legible argument sets ReadOnly and unica sets Unique.
    ''' </summary>
    Private Sub AgregaColumnaTabla(ByRef Tabla As DataTable, ByVal tipoDato As String, ByVal nombreColumna As String, ByVal legible As Boolean, ByVal unica As Boolean)
        Dim oDColumn As DataColumn
        Try
            oDColumn = New DataColumn

            With oDColumn
                .DataType = System.Type.GetType(tipoDato)
                .ColumnName = nombreColumna
                .ReadOnly = legible
                .Unique = unica
            End With

            Tabla.Columns.Add(oDColumn)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oDColumn Is Nothing Then
                oDColumn.Dispose()
                oDColumn = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Copies the groups table to reuse its schema, including any primary key that DeleteRestoreRow
    ''' needs for Rows.Find, then clears the data.
    ''' </summary>
    Private Function CrearTablaPresentacionGrid() As DataTable
        Dim oDtTablaPresentacionGrupos As DataTable
        Dim oDColumn As DataColumn()
        Dim oDRowNueva As DataRow

        Try
            oDtTablaPresentacionGrupos = m_dSetDatos.Tables(TABLA_GRUPOS).Copy
            oDtTablaPresentacionGrupos.Rows.Clear()
            ' Removing position 3 twice drops the two date columns (ordinals 3 and 4 in the groups
            ' table) so they can be re-added after the name columns. The result is 0 ID, 1
            ' Descripcion, 2 Entrada_Salida, 3 Nombre_Gallego, 4 Nombre_Castellano, 5
            ' Fecha_Inicial, 6 Fecha_Final.
            oDtTablaPresentacionGrupos.Columns.RemoveAt(3)
            oDtTablaPresentacionGrupos.Columns.RemoveAt(3)
            oDtTablaPresentacionGrupos.TableName = TABLA_PRESENTACION
            AgregaColumnaTabla(oDtTablaPresentacionGrupos, "System.String", CAMPO_NOMBRE_GALLEGO, False, False)
            AgregaColumnaTabla(oDtTablaPresentacionGrupos, "System.String", CAMPO_NOMBRE_CASTELLANO, False, False)
            AgregaColumnaTabla(oDtTablaPresentacionGrupos, "System.DateTime", CAMPO_FECHA_INICIAL, False, False)
            AgregaColumnaTabla(oDtTablaPresentacionGrupos, "System.DateTime", CAMPO_FECHA_FINAL, False, False)

            Return oDtTablaPresentacionGrupos
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oDtTablaPresentacionGrupos Is Nothing Then
                oDtTablaPresentacionGrupos.Dispose()
                oDtTablaPresentacionGrupos = Nothing
            End If

        End Try
    End Function

    ''' <summary>
    ''' Builds the empty presentation schema, then fills it from the loaded tables; both steps read
    ''' m_dSetDatos, so the server tables must already be in it.
    ''' </summary>
    Private Function DameTablaPresentacionGrid() As DataTable
        ' Variables
        ' oDtTablaPresentacionGrupos --> Tabla con la estructura organizativa de los datos para su mostrado
        Dim oDtTablaPresentacionGrupos As DataTable

        Try
            'Trasladar datos de los datos que tenemos en la aplicación a los datos que necesita el control malla

            oDtTablaPresentacionGrupos = CrearTablaPresentacionGrid()


            ConvierteTablasBaseDatos_Presentacion(oDtTablaPresentacionGrupos)


            Return oDtTablaPresentacionGrupos
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oDtTablaPresentacionGrupos Is Nothing Then
                oDtTablaPresentacionGrupos.Dispose()
                oDtTablaPresentacionGrupos = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Pairs tables by row position: row i of the groups table takes its names from column 2 of row
    ''' i in each language table. Both language tables therefore need at least as many rows, in the
    ''' same order; a shorter one raises an index error that is logged and rethrown as
    ''' LogSavedException.
    ''' </summary>
    Private Sub ConvierteTablasBaseDatos_Presentacion(ByRef dTablePresentacion As DataTable)
        ' Variables
        ' dRow ---> Fila nueva de la tabla de presentación
        Dim dRow As DataRow
        Dim iGrupo As Integer

        Try
            For iGrupo = 0 To m_dSetDatos.Tables(TABLA_GRUPOS).Rows.Count - 1
                dRow = dTablePresentacion.NewRow
                'Columnas Fijas
                dRow(CAMPO_ID_GRUPO) = m_dSetDatos.Tables(TABLA_GRUPOS).Rows(iGrupo).Item(0)
                dRow(CAMPO_DESCRIPCION) = m_dSetDatos.Tables(TABLA_GRUPOS).Rows(iGrupo).Item(1)
                dRow(CAMPO_NOMBRE_GALLEGO) = m_dSetDatos.Tables(TABLA_GRUPOS_IDIOMAS_GALLEGO).Rows(iGrupo).Item(2)
                dRow(CAMPO_NOMBRE_CASTELLANO) = m_dSetDatos.Tables(TABLA_GRUPOS_IDIOMAS_CASTELLANO).Rows(iGrupo).Item(2)
                dRow(CAMPO_ENTRADA_SALIDA) = m_dSetDatos.Tables(TABLA_GRUPOS).Rows(iGrupo).Item(2)
                dRow(CAMPO_FECHA_INICIAL) = m_dSetDatos.Tables(TABLA_GRUPOS).Rows(iGrupo).Item(3)
                dRow(CAMPO_FECHA_FINAL) = m_dSetDatos.Tables(TABLA_GRUPOS).Rows(iGrupo).Item(4)
                ' Rows are added in the Added state; the AcceptChanges call in configuraGrid
                ' clears it.
                dTablePresentacion.Rows.Add(dRow)
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The three server tables must be added before DameTablaPresentacionGrid runs, because it
    ''' reads them by name from m_dSetDatos.
    ''' </summary>
    Friend Sub CargarTablas()
        Dim oSecreRegistro As ComponentesDeServidor.RegistroDocumental.SecreRegistro
        Try
            m_dSetDatos = New DataSet
            ' Variables
            ' oSecreRegistro ---> Intermediario componente servidor
            oSecreRegistro = New ComponentesDeServidor.RegistroDocumental.SecreRegistro

            'Obtenemos las tablas necesarias del componente servidor
            m_dSetDatos.Tables.Add(oSecreRegistro.DameTablaGrupos)
            ' Language tables are requested with 1 and 2, but
            ' ConvierteTablasBaseDatos_Presentacion finds them only by the table names the server
            ' gives them, not by these arguments.
            m_dSetDatos.Tables.Add(oSecreRegistro.DameTablaGruposIdiomas(CType(1, Integer)))
            m_dSetDatos.Tables.Add(oSecreRegistro.DameTablaGruposIdiomas(CType(2, Integer)))
            m_dSetDatos.Tables.Add(DameTablaPresentacionGrid())
            m_dSetTipos = New DataSet
            m_dSetTipos.Tables.Add(GetMasterTableEntradaSalida)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Builds the two-row lookup for the direction column: code E with text Entrada and code S with
    ''' text Salida; both columns are read-only and unique, so each code and each text appears once.
    ''' </summary>
    Private Function GetMasterTableEntradaSalida() As DataTable
        Dim oDtAux As DataTable
        Dim oDRowNueva As DataRow

        Dim oDColumn As DataColumn()

        Try
            oDtAux = New DataTable("Tipos_EntradaSalida")

            AgregaColumnaTabla(oDtAux, "System.String", "Id_Entrada_Salida", True, True)
            AgregaColumnaTabla(oDtAux, "System.String", CAMPO_ENTRADA_SALIDA, True, True)

            oDRowNueva = oDtAux.NewRow
            oDRowNueva("Id_Entrada_Salida") = "E"
            oDRowNueva(CAMPO_ENTRADA_SALIDA) = "Entrada"
            oDtAux.Rows.Add(oDRowNueva)

            oDRowNueva = oDtAux.NewRow
            oDRowNueva("Id_Entrada_Salida") = "S"
            oDRowNueva(CAMPO_ENTRADA_SALIDA) = "Salida"
            oDtAux.Rows.Add(oDRowNueva)

            Return oDtAux

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
End Class
