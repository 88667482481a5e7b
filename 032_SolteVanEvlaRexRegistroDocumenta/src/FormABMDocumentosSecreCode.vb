' Drives the form that maintains document types. It loads the document table and two per-language
' name tables through SecreRegistro into one DataSet, merges them row by row into a presentation
' table, and binds a DataView of that table to the form's grid. Deletion is logical: it sets or
' clears Fecha_Final, and a row filter on that column switches the grid between active and deleted
' rows. Edits stay in the DataSet until the accept handler sends the presentation table to
' SecreRegistro and accepts the changes, and undo rejects everything since the last accept. Each
' method rethrows an already logged LogSavedException as is, and logs any other exception remotely
' before replacing it with a new LogSavedException.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports Generic
Imports Generic.Resources
Imports Generic.Databases
Imports Gui.Forms

Public Class FormABMDocumentosSecreCode
#Region "Constantes  para evitar textos duros"
    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"
    Private Const TABLA_PRESENTACION As String = "Tabla_Presentacion"

    ''' <summary>
    ''' Column names of the presentation table, used to read and write its cells by name.
    ''' </summary>
    Private Const CAMPO_ID As String = "Id_Tipo_Documento"
    Private Const CAMPO_DESCRIPCION As String = "Descripcion"
    Private Const CAMPO_IDIOMA As String = "Idioma"
    Private Const CAMPO_NOMBRE_GALLEGO As String = "Nombre_Gallego"
    Private Const CAMPO_NOMBRE_CASTELLANO As String = "Nombre_Castellano"
    Private Const CAMPO_FECHA_INICIAL As String = "Fecha_Inicial"
    Private Const CAMPO_FECHA_FINAL As String = "Fecha_Final"

    ''' <summary>
    ''' Names under which the loaded tables are looked up in m_dSetDatos; the tables returned by
    ''' SecreRegistro must carry these names, or Tables(name) finds nothing and the lookup fails.
    ''' </summary>
    Private Const TABLA_DOCUMENTOS As String = "TIPOS_SECRE_Documentos"
    Private Const TABLA_DOCUMENTOS_IDIOMAS As String = "Tipos_SECRE_Documentos_Idiomas"
    Private Const TABLA_DOCUMENTOS_IDIOMAS_CASTELLANO As String = "Recursos_Castellano"
    Private Const TABLA_DOCUMENTOS_IDIOMAS_GALLEGO As String = "Recursos_Gallego"

#End Region
#Region " Enumeraciones "
    ''' <summary>
    ''' Column positions in the document table, read by index when the presentation rows are built.
    ''' </summary>
    Private Enum CamposDocumentos
        Id_Tipo_Documento
        Descripcion
        Fecha_Inicial
        Fecha_Final
    End Enum

    ''' <summary>
    ''' Column positions in each language table; Nombre takes the value 2, the column read for the
    ''' translated name.
    ''' </summary>
    Private Enum CamposDocumentosIdiomas
        Id_Idioma = 1
        Nombre
    End Enum


    ''' <summary>
    ''' Column positions of the presentation table: id 0, Descripcion 1, NombreGallego 2,
    ''' NombreCastellano 3, Fecha_Inicial 4, and Fecha_Final 5 by following the 4 before it. Only
    ''' NombreGallego is used, as the index removed in CrearTablaPresentacionGrid.
    ''' </summary>
    Private Enum ColumnasTablaPresentacion
        Id_Tipo_Documento
        Descripcion
        NombreCastellano = 3
        NombreGallego = 2
        Fecha_Inicial = 4
        Fecha_Final
    End Enum

#End Region

#Region " ATRIBUTOS "
    ''' <summary>
    ''' Form whose controls this class drives; every handler reaches the grid and buttons through
    ''' it.
    ''' </summary>
    Private m_frm As FormABMDocumentosSecre
    Private m_dSetTipos As DataSet
    ''' <summary>
    ''' Holds the document table, the two language tables and the presentation table; CargarTablas
    ''' replaces it on each call.
    ''' </summary>
    Private m_dSetDatos As DataSet
#End Region


    ''' <summary>
    ''' Only stores the form; no data exists until FormDocumentos_Load runs, and most handlers need
    ''' the tables and DataView it creates.
    ''' </summary>
    Public Sub New(ByVal frmFormDocumentos As FormABMDocumentosSecre)
        With Me
            Try

                .m_frm = frmFormDocumentos


            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException

            End Try
        End With
    End Sub


    Friend Sub CheckShowDeleted()
        Dim sFilter As String
        With Me
            Try
                ' Matches rows whose Fecha_Final is set: IsNull turns a null date into an empty
                ' string, so a row with no Fecha_Final fails the test and counts as active, while
                ' one with a date counts as deleted.
                sFilter = " Convert(isNull(Fecha_Final,''),System.String) <> '' "
                ' Checked shows deleted rows with the restore button; otherwise the negated filter
                ' shows active rows with the delete button, so only the action that fits the
                ' visible rows is offered.
                If CType(.m_frm.radioShowDeleted, RadioButton).Checked Then
                    ' DataSource is still Nothing before configuraGrid binds it, in which case
                    ' only the buttons change.
                    If CType(.m_frm.GridDocumentos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).DataSource IsNot Nothing Then
                        CType(CType(.m_frm.GridDocumentos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).DataSource, DataView).RowFilter = sFilter
                    End If
                    CType(.m_frm.btRestore, Control).Visible = True
                    CType(.m_frm.btDelete, Control).Visible = False
                Else
                    If CType(.m_frm.GridDocumentos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).DataSource IsNot Nothing Then
                        CType(CType(.m_frm.GridDocumentos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).DataSource, DataView).RowFilter = " NOT ( " + sFilter + " ) "
                    End If
                    CType(.m_frm.btRestore, Control).Visible = False
                    CType(.m_frm.btDelete, Control).Visible = True
                End If
            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End With
    End Sub

    Public Delegate Sub DelegadoDeBorradoDeFilas(ByVal dRow As DataRow)
    ''' <summary>
    ''' Collects the DataRows behind every selected grid row first and only then applies the
    ''' delegate, because changing Fecha_Final moves rows out of the filtered view and would shift
    ''' the grid row numbers still to be read. BorrarFila and RestaurarFila match the delegate.
    ''' </summary>
    Friend Function DeleteRestoreRow(ByVal BorraRestauraFila As DelegadoDeBorradoDeFilas)
        'Borrado o recuperaciçon de una fila
        Dim lstFilas As ArrayList
        Dim i, j, k As Integer
        Dim dFilas() As Object
        Dim ranges As Syncfusion.Windows.Forms.Grid.GridRangeInfoList

        With Me
            Try
                lstFilas = New ArrayList
                ' Rows.Find needs the presentation table to have a primary key; dFilas holds one
                ' value per key column and is refilled for each row.
                ReDim dFilas(CType(.m_frm.GridDocumentos.DataSource, DataView).Table.PrimaryKey.Length - 1)
                ranges = .m_frm.GridDocumentos.Selections.GetSelectedRows(True, False)
                .m_frm.GridDocumentos.Selections.Clear()
                For i = 0 To ranges.Count - 1
                    For j = ranges.Item(i).Top To ranges.Item(i).Bottom
                        ' Grid rows past Binder.RecordCount have no record behind them and are
                        ' skipped.
                        If j <= .m_frm.GridDocumentos.Binder.RecordCount Then
                            For k = 0 To CType(.m_frm.GridDocumentos.DataSource, DataView).Table.PrimaryKey.Length - 1
                                ' Grid data columns start at 1, so a key column at ordinal k is
                                ' read from grid column k + 1; a key Id_Tipo_Documento at ordinal
                                ' 0 would be read from grid column 1, the hidden id column.
                                dFilas(k) = .m_frm.GridDocumentos(j, CType(.m_frm.GridDocumentos.DataSource, DataView).Table.PrimaryKey(k).Ordinal + 1).CellValue
                            Next
                            lstFilas.Add(CType(.m_frm.GridDocumentos.DataSource, DataView).Table.Rows.Find(dFilas))
                        End If
                    Next j
                Next i
                'Damos de baja las que estan seleccionadas
                For i = 0 To lstFilas.Count - 1
                    BorraRestauraFila(CType(lstFilas(i), DataRow))
                Next i
                .m_frm.GridDocumentos.Refresh()
            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End With
    End Function

    ''' <summary>
    ''' Logical delete: stamping Fecha_Final with the current time makes the row match the deleted
    ''' filter of CheckShowDeleted, and the row stays in the table.
    ''' </summary>
    Friend Sub BorrarFila(ByVal dRow As DataRow)
        With Me
            Try
                dRow(CAMPO_FECHA_FINAL) = Now
            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Undoes BorrarFila by clearing Fecha_Final, which moves the row back into the active view.
    ''' </summary>
    Friend Sub RestaurarFila(ByVal dRow As DataRow)
        With Me
            Try
                dRow(CAMPO_FECHA_FINAL) = DBNull.Value
            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End With
    End Sub


    Friend Sub WBDeshacerCambios_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim m_dTempEstructura As New DataTable
        With Me
            Try
                ' RejectChanges returns every row to its state at the last AcceptChanges, which
                ' runs at the end of configuraGrid and after each save; rows added since then
                ' disappear and changed dates are restored.
                CType(.m_frm.GridDocumentos.DataSource, DataView).Table.RejectChanges()
                .m_frm.GridDocumentos.Refresh()
            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End With
    End Sub


#Region " EVENTOS FORMULARIO Y SALVAR DATOS "

    ''' <summary>
    ''' Accept handler: saves and keeps the form open.
    ''' </summary>
    Friend Sub butonAceptar_Click()
        With Me
            Try
                .SalvarDatosDocumentos()
            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Exit handler: closes and disposes the form without saving, so unsaved edits in the DataSet
    ''' are lost.
    ''' </summary>
    Friend Sub butonSalir_Click()

        With Me
            Try
                .m_frm.Close()
                .m_frm.Dispose()
            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Order matters: CargarTablas builds m_dSetDatos, configuraGrid binds its presentation table,
    ''' and CheckShowDeleted then needs that DataSource to apply the filter; without it the first
    ''' view would show active and deleted rows together.
    ''' </summary>
    Friend Sub FormDocumentos_Load()
        With Me
            Try
                .CargarTablas()
                Me.configuraGrid()
                Me.CheckShowDeleted()
                .m_frm.GridDocumentos.ChangeLanguage(ResourcesPool.Manager())
                .m_frm.GridDocumentos.Refresh()
            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Fills the key and the start date of a row being added.
    ''' </summary>
    Friend Sub gridDocumentos_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        With Me
            Try
                Dim i As Integer
                ' The new id is the highest existing id plus one. For example, with ids up to 5 in
                ' the presentation table the new row gets 6.
                Dim oMaxId As Object = m_dSetDatos.Tables(TABLA_PRESENTACION).Compute("Max(" & CAMPO_ID & ")", "")
                ' Compute returns DBNull when the table has no rows, so the first id is 1.
                ' Soft-deleted rows stay in the table and count toward the maximum, so their ids
                ' are not handed out again.
                If oMaxId Is Nothing OrElse oMaxId Is DBNull.Value Then
                    i = 1
                Else
                    i = CInt(oMaxId) + 1
                End If
                ' Grid column 1 is the hidden id column and column 5 is Fecha_Inicial, the data
                ' column at ordinal 4 shifted by one.
                .m_frm.GridDocumentos(e.RowIndex, 1).Text = i.ToString
                .m_frm.GridDocumentos(e.RowIndex, 5).Text = Database.QueryLiteral.FromDate(Now)
            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Sends the whole presentation table with the connected user to SecreRegistro. AcceptChanges
    ''' runs only after that call returns, so a failing save keeps the pending changes for another
    ''' attempt or for undo.
    ''' </summary>
    Private Sub SalvarDatosDocumentos()
        Dim oTip As SecreRegistro
        With Me
            Try
                oTip = New SecreRegistro
                oTip.SalvarTiposDocumentos(m_dSetDatos.Tables(TABLA_PRESENTACION), EstadoDeUsuario.UsuarioConectado)
                m_dSetDatos.AcceptChanges()
                .m_frm.GridDocumentos.Refresh()
            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            Finally
                If oTip Is Nothing Then
                Else
                    oTip = Nothing
                End If
            End Try
        End With
    End Sub

    Friend Sub gridDocumentos_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        With Me
            Try
                ' Paints the current cell's row in AliceBlue so the row being edited stands out.
                If e.RowIndex = CType(.m_frm.GridDocumentos, Syncfusion.Windows.Forms.Grid.GridControlBase).CurrentCell.RowIndex Then e.Style.BackColor = System.Drawing.Color.AliceBlue
            Catch exLogged As Generic.Log.LogSavedException
                Throw exLogged
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Binds a new DataView over the presentation table and sets widths and cell types between
    ''' BeginUpdate and EndUpdate, so the grid repaints once at the end.
    ''' </summary>
    Private Sub configuraGrid()
        Try

            With m_frm.GridDocumentos

                'nos ponemos en la primera columna
                .CurrentCell.Activate(1, 1)
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                'Retoque para redimensionar
                CType(m_frm.GridDocumentos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).AllowResizeToFit = False
                ' Primero definimos el tamaño de anchura de todas las columnas
                .SetColWidth(1, 4, 150)
                .SetColWidth(5, 6, 100)

                CType(Me.m_frm.GridDocumentos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).EnableAddNew = True
                CType(Me.m_frm.GridDocumentos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).EnableEdit = True
                ' CheckShowDeleted and DeleteRestoreRow reach the table through this DataView, and
                ' its RowFilter is what switches between active and deleted rows.
                CType(Me.m_frm.GridDocumentos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).DataSource = _
                                        New DataView(Me.m_dSetDatos.Tables(TABLA_PRESENTACION))

                'Ojo: No soporta estructuras distintas de celda / o no ha habido manera. Dejar por defecto
                Me.m_frm.GridDocumentos.SetColumnCellType(0, WinDataGrid.CellTypes.CheckBox)
                Me.m_frm.GridDocumentos.Binder.InternalColumns(0).StyleInfo.Clickable = False
                'Ocultar el identificador único
                .SetColHidden(1, 1, True)

                Me.m_frm.GridDocumentos.SetColumnCellType(1, WinDataGrid.CellTypes.[Static])
                Me.m_frm.GridDocumentos.Binder.InternalColumns(1).StyleInfo.Clickable = True

                Me.m_frm.GridDocumentos.SetColumnCellType(2, WinDataGrid.CellTypes.[Static])
                Me.m_frm.GridDocumentos.SetColumnCellType(3, WinDataGrid.CellTypes.[Static])

                ' In the presentation table's column order, positions 4 and 5 are Fecha_Inicial
                ' and Fecha_Final.
                Me.m_frm.GridDocumentos.SetColumnCellType(4, WinDataGrid.CellTypes.MonthCalendar)
                Me.m_frm.GridDocumentos.SetColumnCellType(5, WinDataGrid.CellTypes.MonthCalendar)
                Me.m_frm.GridDocumentos.EndUpdate(True)

                ' The presentation rows were added with Rows.Add and are still in the Added state;
                ' accepting them here makes the loaded data the baseline, so undo reverts only
                ' user edits instead of removing every row.
                Me.m_dSetDatos.AcceptChanges()
            End With


        Catch exLogged As Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try


    End Sub

    ''debe cargar las tablas

#End Region

#Region "  Cargar Maestro "

    ''' <summary>
    ''' Appends a column whose type is resolved from a type name such as System.String through
    ''' Type.GetType; legible sets ReadOnly and unica sets Unique, and every call here passes False
    ''' for both.
    ''' </summary>
    Private Sub AgregaColumnaTabla(ByRef Tabla As DataTable, ByVal tipoDato As String, ByVal nombreColumna As String, ByVal legible As Boolean, ByVal unica As Boolean)
        Dim dCol As DataColumn
        Try
            dCol = New DataColumn
            With dCol
                .DataType = System.Type.GetType(tipoDato)
                .ColumnName = nombreColumna
                .ReadOnly = legible
                .Unique = unica
            End With
            Tabla.Columns.Add(dCol)
        Catch exLogged As Generic.Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dCol IsNot Nothing Then
                dCol.Dispose()
                dCol = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Takes the document table's structure by copying it and clearing its rows; Copy keeps column
    ''' definitions and constraints, so any primary key carries over. Removing index 2 twice drops
    ''' the columns originally at positions 2 and 3, because after the first removal the next one
    ''' shifts into index 2. The two names and two dates are then appended in the order
    ''' ColumnasTablaPresentacion lists.
    ''' </summary>
    Private Function CrearTablaPresentacionGrid() As DataTable
        Dim tabla As DataTable
        Dim Columna As DataColumn
        Dim llave() As DataColumn
        Dim fila As DataRow

        'Obtenemos la estructura de la tabla 
        Try
            tabla = New DataTable
            tabla = m_dSetDatos.Tables(TABLA_DOCUMENTOS).Copy()
            tabla.Rows.Clear()
            'quitamos las columnas que no vamos a mostrar
            tabla.Columns.RemoveAt(CInt(ColumnasTablaPresentacion.NombreGallego))
            tabla.Columns.RemoveAt(CInt(ColumnasTablaPresentacion.NombreGallego))

            ' Le cambiamos el nombre
            tabla.TableName = TABLA_PRESENTACION

            AgregaColumnaTabla(tabla, GetType(String).ToString, CAMPO_NOMBRE_GALLEGO, False, False)
            AgregaColumnaTabla(tabla, GetType(String).ToString, CAMPO_NOMBRE_CASTELLANO, False, False)
            AgregaColumnaTabla(tabla, GetType(DateTime).ToString, CAMPO_FECHA_INICIAL, False, False)
            AgregaColumnaTabla(tabla, GetType(DateTime).ToString, CAMPO_FECHA_FINAL, False, False)
            Return tabla
        Catch exLogged As Generic.Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If tabla IsNot Nothing Then
                tabla.Dispose()
                tabla = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the empty presentation structure and then fills it; both steps need the document and
    ''' language tables to be in m_dSetDatos already.
    ''' </summary>
    Private Function DameTablaPresentacionGrid() As DataTable
        Dim dTable As DataTable
        Try
            dTable = CrearTablaPresentacionGrid()
            ConvierteTablasBaseDatos_Presentacion(dTable)
            Return dTable
        Catch exLogged As Generic.Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If dTable IsNot Nothing Then
                dTable.Dispose()
                dTable = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds one presentation row per document row, taking id, description and dates from the
    ''' document table and each name from row i of a language table at the same position i. A
    ''' language table with fewer rows than the document table makes Rows(i) throw, which ends the
    ''' load through the logging catch.
    ''' </summary>
    Private Sub ConvierteTablasBaseDatos_Presentacion(ByRef dTablePresentacion As DataTable)
        Dim rw As DataRow
        Dim i As Integer
        Try

            For i = 0 To m_dSetDatos.Tables(TABLA_DOCUMENTOS).Rows.Count - 1
                rw = dTablePresentacion.NewRow
                rw(CAMPO_ID) = (m_dSetDatos.Tables(TABLA_DOCUMENTOS).Rows(i).Item(CamposDocumentos.Id_Tipo_Documento))
                rw(CAMPO_DESCRIPCION) = (m_dSetDatos.Tables(TABLA_DOCUMENTOS).Rows(i).Item(CamposDocumentos.Descripcion))
                ' Item with an enum member reads by position, so CamposDocumentosIdiomas.Nombre
                ' reads column 2 of the language table.
                rw(CAMPO_NOMBRE_GALLEGO) = m_dSetDatos.Tables(TABLA_DOCUMENTOS_IDIOMAS_GALLEGO).Rows(i).Item(CamposDocumentosIdiomas.Nombre)
                rw(CAMPO_NOMBRE_CASTELLANO) = m_dSetDatos.Tables(TABLA_DOCUMENTOS_IDIOMAS_CASTELLANO).Rows(i).Item(CamposDocumentosIdiomas.Nombre)
                rw(CAMPO_FECHA_INICIAL) = m_dSetDatos.Tables(TABLA_DOCUMENTOS).Rows(i).Item(CamposDocumentos.Fecha_Inicial)
                rw(CAMPO_FECHA_FINAL) = m_dSetDatos.Tables(TABLA_DOCUMENTOS).Rows(i).Item(CamposDocumentos.Fecha_Final)
                dTablePresentacion.Rows.Add(rw)
            Next

        Catch exLogged As Generic.Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
        'Tal y como están ordenadas las filas de "Tipos_Solicitud" en la tabla "Tipos_Solicitud_Idioma_Castellano"y en "Tipos_Solicitud_Idioma_Gallego" el Taller se evita recorrer las filas.
    End Sub

    ''' <summary>
    ''' Replaces m_dSetDatos and fills it in order: the document table, the two language tables from
    ''' DameTablaDocumentosIdiomas with arguments 1 and 2, and last the presentation table, which is
    ''' built from the other three and so must be added after them.
    ''' </summary>
    Friend Sub CargarTablas()
        Dim oDocRegSecre As SecreRegistro

        Try
            m_dSetDatos = New DataSet
            oDocRegSecre = New SecreRegistro()

            m_dSetDatos.Tables.Add(oDocRegSecre.DameTablaDocumentos)
            m_dSetDatos.Tables.Add(oDocRegSecre.DameTablaDocumentosIdiomas(1))
            m_dSetDatos.Tables.Add(oDocRegSecre.DameTablaDocumentosIdiomas(2))
            m_dSetDatos.Tables.Add(DameTablaPresentacionGrid())

        Catch exLogged As Generic.Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try


    End Sub

#End Region
End Class
