' Drives a confirmation form that lists the files found by a recognition step in a grid, lets the
' user pick a documentation type for each file from a combo, delete rows or open a file, and hands
' the edited table back on Aceptar. Load has to run first: it creates the m_dSetTipos cache and
' fills the documentation-type tables through CacheBDCliente with SQL built here. It then calls
' CargarFicheros, which runs the recognition, pads and extends the rows, and passes them to
' RellenarGrid to bind and lay out the grid. The grid handlers read and write cells at
' ColumnasArchivos value plus one, and the combo handler looks the chosen id up in the cached
' types table to fill two hidden id columns. Every method rethrows LogSavedException as it is and
' turns any other exception into a remote log entry followed by a new LogSavedException, so each
' failure is logged once.
Option Explicit On

Imports Generic
Imports Generic.Log
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports GenLog = Generic.Log.Client
Imports System
Imports System.Text
Imports Syncfusion.Windows.Forms.Grid
Imports Gui
Imports Gui.Forms
Imports SolteVan.EvlaRex

Public Class FormEstructuraDocumentalConfirmacionIncorporacionArchivosCode

    ''' <summary>
    ''' Enumerado que identifica Columnas del grid.
    ''' </summary>
    Friend Enum ColumnasArchivos
        ''' <summary>
        ''' RellenarGrid uses these values as binder column positions (InternalColumns(8) is Todas);
        ''' the event handlers add one to reach the grid column, so nombre_archivo (0) is grid
        ''' column 1 and Imagen (9) is grid column 10.
        ''' </summary>
        nombre_archivo
        ultimamodificacion
        ruta
        rutacompleta
        Id_Documentacion_padre
        Id_Documentacion
        CarpetaPadre
        CarpetaHija
        Todas
        Imagen
    End Enum

    ''' <summary>
    ''' The governed form, set once by the constructor; its grid, cursor, tooltip,
    ''' m_IdTipoDocumentoTitulo and m_dTableArchivos are all read or written through this reference.
    ''' </summary>
    Private m_oFrm As FormEstructuraDocumentalConfirmacionIncorporacionArchivos

    ''' <summary>
    ''' False only while Grid_PrepareViewStyleInfo is styling the delete column;
    ''' GridArchivos_CellMouseHover does nothing while it is False.
    ''' </summary>
    Private m_bLanzarEvento As Boolean = True

    ''' <summary>
    ''' Cache of documentation-type tables keyed by name; it is replaced on each Load, so cached
    ''' tables last only until the next Load.
    ''' </summary>
    Private m_dSetTipos As DataSet

#Region "Constructor y acciones de creación"

    ''' <summary>
    ''' Constructor de la clase <see cref="FormEstructuraDocumentalConfirmacionIncorporacionArchivosCode"/>
    ''' </summary>
    ''' <param name="frm">Formulario que se gobierna</param>
    Friend Sub New(ByRef frm As FormEstructuraDocumentalConfirmacionIncorporacionArchivos)
        Try
            Me.m_oFrm = frm
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Carga de datos del formulario.
    ''' </summary>
    Friend Sub Load()
        Dim oCache As New CacheBDCliente
        Try
            ' A fresh DataSet drops any tables cached by an earlier Load, so
            ' CargarTiposTrabajosDocumentacionPadre queries the database again.
            Me.m_dSetTipos = New DataSet

            ' Types are loaded before the files because RellenarGrid binds the combo column to the
            ' table this call creates; with 0, no table for a specific parent is added.
            Me.CargarTiposTrabajosDocumentacionPadre(0)

            Me.CargarFicheros(Me.m_oFrm.m_IdTipoDocumentoTitulo, 0)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Acción a realizar al pulsar el botón Aceptar, devolviendo el flujo de negocio a
    ''' la anterior pantalla del asistente.
    ''' </summary>
    Friend Function Aceptar() As Boolean
        Try
            ' Any answer other than Yes skips the block, and the function ends without an explicit
            ' Return, so it yields False and the table is left unchanged.
            If (WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextConfirmacionAsimilicacionCarpetas"), MessageBoxButtons.YesNo) = DialogResult.Yes) Then
                ' The grid's bound DataTable, after any row deletions and combo edits, becomes the
                ' form's result table.
                Me.m_oFrm.m_dTableArchivos = CType(Me.m_oFrm.GridArchivos.DataSource, DataTable)
                Me.m_oFrm.GridArchivos.BeginUpdate()

                Dim dRowArchivos As DataRow
                For Each dRowArchivos In Me.m_oFrm.m_dTableArchivos.Rows
                    ' Trim removes the five leading spaces CargarFicheros adds to each name, e.g.
                    ' "     a.pdf" returns to "a.pdf"; it also strips any spaces the name already
                    ' had at either end.
                    dRowArchivos.Item("nombre_archivo") = dRowArchivos.Item("nombre_archivo").ToString.Trim
                Next

                ' DataColumnCollection.Remove(String) falls back to a case-insensitive match and
                ' throws ArgumentException when no column matches; that exception would be logged
                ' and rethrown as LogSavedException.
                Me.m_oFrm.dTableArchivos.Columns.Remove("carpeta_padre")
                Me.m_oFrm.dTableArchivos.Columns.Remove("carpeta")
                Me.m_oFrm.dTableArchivos.Columns.Remove("descartar")

                ' AcceptChanges makes the current values, including the trimmed names, the rows'
                ' original values and clears their Modified state.
                Me.m_oFrm.dTableArchivos.AcceptChanges()

                Return True
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Carga los archivos recuperados en el Reconocimiento de archivos en el grid de archivos.
    ''' </summary>
    Friend Sub CargarFicheros(ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDocumentacionPadre As Integer)
        Dim dataRow As DataRow

        Try
            ' The recognizer takes the type id from the form field m_IdTipoDocumentoTitulo and the
            ' files from m_dTableArchivos, not from this method's parameters, together with the
            ' string "DBCache".
            Dim reconocimientoArchivosEstructura As New ComponentesDeServidor.RegistroDocumental.Reconocimiento_Archivos_Estructura("DBCache", Me.m_oFrm.m_IdTipoDocumentoTitulo, Me.m_oFrm.m_dTableArchivos)
            reconocimientoArchivosEstructura.Identifica()

            Dim dTableArchivos As DataTable = reconocimientoArchivosEstructura.dSetArchivosReconocimiento.Tables("Archivos")

            'Nuevas columnas añadidas para volcar la lista de archivos actuales con el nombre del archivo extendido (SD 465378 y SD 561155)
            dTableArchivos.Columns.Add("Destino")
            ' Both extra columns start empty; only Destino is filled below.
            dTableArchivos.Columns.Add("Descartar")

            'SD 465378 Para que muestre en la columna CON EL NOMBRE COMPLETO= carpeta padre + carpeta
            For Each dataRow In dTableArchivos.Rows
                ' Five leading spaces offset the name inside the cell where
                ' Grid_PrepareViewStyleInfo draws the PDF icon; Aceptar trims them away before the
                ' table is returned.
                dataRow("nombre_archivo") = "     " & dataRow("nombre_archivo")
                ' The lowercase "destino" resolves to the "Destino" column through the
                ' case-insensitive fallback of the column lookup; e.g. carpeta_padre "A" and
                ' carpeta "B" give "A - B".
                dataRow("destino") = dataRow("carpeta_padre") & " - " & dataRow("carpeta")
            Next

            ' The third argument is fixed at 0; RellenarGrid chooses the combo source from
            ' iIdTipoDocumentoTitulo and the current language.
            Me.RellenarGrid(dTableArchivos, iIdTipoDocumentoTitulo, 0)

            ' The grid is made visible only after binding succeeds; if any earlier step throws,
            ' its visibility is left as it was.
            Me.m_oFrm.GridArchivos.Visible = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Carga los attchments en el grid
    ''' </summary>
    ''' <param name="dTable">DataTable con los attachments</param>
    Private Sub RellenarGrid(ByVal dTable As DataTable, ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdDocumentacionPadre As Integer)

        Dim dRow As DataRow

        Try

            Dim WinDataGrid_Archivos As WinDataGrid

            WinDataGrid_Archivos = Me.m_oFrm.GridArchivos

            ' Painting is suspended while the columns are configured and resumed by
            ' EndUpdate(True) below.
            WinDataGrid_Archivos.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

            WinDataGrid_Archivos.Bind(dTable)

            ' Every row from 0 to RecordCount gets the Aceptar button's height minus 4 pixels,
            ' e.g. a 23-pixel button gives 19-pixel rows.
            WinDataGrid_Archivos.SetRowHeight(0, WinDataGrid_Archivos.Binder.RecordCount, Me.m_oFrm.WinButtonAceptar.Height - 4)

            ' Users may edit and delete rows but never append new ones; deletion happens in the
            ' double-click handler.
            WinDataGrid_Archivos.EnableAddNew = False
            WinDataGrid_Archivos.EnableRemove = True
            WinDataGrid_Archivos.EnableEdit = True

            WinDataGrid_Archivos.ChangeDisplayMode(DisplayModes.Edit)

            WinDataGrid_Archivos.BorderStyle = BorderStyle.FixedSingle

            WinDataGrid_Archivos.SetColWidth(ColumnasArchivos.nombre_archivo, ColumnasArchivos.nombre_archivo, 20)
            WinDataGrid_Archivos.SetColumnCellType(ColumnasArchivos.nombre_archivo, WinDataGrid.CellTypes.PushButton)
            WinDataGrid_Archivos.SetColumnCellType(ColumnasArchivos.Id_Documentacion, WinDataGrid.CellTypes.PushButton)
            WinDataGrid_Archivos.SetColumnCellType(ColumnasArchivos.Id_Documentacion_padre, WinDataGrid.CellTypes.PushButton)
            WinDataGrid_Archivos.SetColumnCellType(ColumnasArchivos.CarpetaPadre, WinDataGrid.CellTypes.PushButton)
            WinDataGrid_Archivos.SetColumnCellType(ColumnasArchivos.CarpetaHija, WinDataGrid.CellTypes.PushButton)
            ' Todas is the only combo column; every other column listed here becomes a push
            ' button.
            WinDataGrid_Archivos.SetColumnCellType(ColumnasArchivos.Todas, WinDataGrid.CellTypes.ComboBox)
            WinDataGrid_Archivos.SetColumnCellType(ColumnasArchivos.Imagen, WinDataGrid.CellTypes.PushButton)

            ' Binder column 8 is ColumnasArchivos.Todas, and its list is the table built by
            ' CargarTiposTrabajosDocumentacionPadre under the key for this type and language, e.g.
            ' type 5 and language value 1 give "Tipos_Documentacion_Trabajo 5 1"; if no table has
            ' that name, the indexer returns Nothing.
            WinDataGrid_Archivos.Binder.InternalColumns(8).StyleInfo.DataSource = Me.m_dSetTipos.Tables("Tipos_Documentacion_Trabajo " & iIdTipoDocumentoTitulo.ToString & " " & CInt(ResourcesPool.ActualLanguage))
            ' The combo shows Nombre and stores Id_documentacion, and Exclusive lets the user pick
            ' only listed entries, so a stored value is always one of the table's ids, including 0
            ' from the "-" row.
            WinDataGrid_Archivos.Binder.InternalColumns(8).StyleInfo.DisplayMember = "Nombre"
            WinDataGrid_Archivos.Binder.InternalColumns(8).StyleInfo.ValueMember = "Id_documentacion"
            WinDataGrid_Archivos.Binder.InternalColumns(8).StyleInfo.DropDownStyle = GridDropDownStyle.Exclusive

            ' Grid columns 2 to 4 are hidden; grid column 4 still holds the full path that the
            ' double-click handler reads.
            WinDataGrid_Archivos.SetColHidden(2, 4, True)

            ' Grid column 1 is the name column the handlers address as nombre_archivo + 1.
            WinDataGrid_Archivos.SetColWidth(ColumnasArchivos.nombre_archivo + 1, ColumnasArchivos.nombre_archivo + 1, 360)
            ' Grid columns 5 to 8 are collapsed and hidden; columns 5 and 6 receive the ids
            ' written when a type is chosen in the combo.
            WinDataGrid_Archivos.SetColWidth(5, 6, 0)
            WinDataGrid_Archivos.SetColHidden(5, 6, True)
            WinDataGrid_Archivos.SetColWidth(7, 8, 0)
            WinDataGrid_Archivos.SetColHidden(7, 8, True)
            ' Column 9 gets 454 pixels, and column 10, where the delete icon is drawn, gets 70.
            WinDataGrid_Archivos.SetColWidth(9, 9, 454)
            WinDataGrid_Archivos.SetColWidth(10, 10, 70)

            WinDataGrid_Archivos.AlphaBlendSelectionColor = SystemColors.Highlight

            WinDataGrid_Archivos.Refresh()
            WinDataGrid_Archivos.EndUpdate(True)

            WinDataGrid_Archivos.Refresh()

            WinDataGrid_Archivos = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Cambio de valor de la columna ColumnasArchivos.Id_Documentacion_Padre con el id de tipo de documentación padre a insertar.
    ''' </summary>
    ''' <param name="iFilaGrid">int con índice de la fila en el grid ( no en el datatable )</param>
    Private Sub CambiarValorIdDocumentacionPadre(ByVal iFilaGrid As Integer, ByVal iIdDocumentacionPadre As Integer)
        Try
            ' ColumnasArchivos.Id_Documentacion (5) used as a grid index reaches binder column 4,
            ' Id_Documentacion_padre, because of the one-column offset; the id is written as text,
            ' e.g. 0 becomes "0".
            Me.m_oFrm.GridArchivos.Item(iFilaGrid, CType(ColumnasArchivos.Id_Documentacion, Integer)).Text = CStr(iIdDocumentacionPadre)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Cambio de valor de la columna ColumnasArchivos.Id_Documentacion con el id de tipo de documentación a insertar.
    ''' </summary>
    ''' <param name="iFilaGrid">int con índice de la fila en el grid ( no en el datatable )</param>
    Private Sub CambiarValorIdDocumentacion(ByVal iFilaGrid As Integer, ByVal iIdDocumentacion As Integer)
        Try
            ' In the same way, CarpetaPadre (6) as a grid index reaches binder column 5,
            ' Id_Documentacion, which receives the chosen type's id.
            Me.m_oFrm.GridArchivos.Item(iFilaGrid, CType(ColumnasArchivos.CarpetaPadre, Integer)).Text = CStr(iIdDocumentacion)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Called for each cell as it is drawn; it changes only the style passed in e and never the
    ''' data.
    ''' </summary>
    Friend Sub Grid_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            Dim WinDatagrid_Archivos As WinDataGrid = DirectCast(sender, WinDataGrid)

            ' Styling applies only when records exist and to rows past the header count; both
            ' sides of the And are evaluated.
            If WinDatagrid_Archivos IsNot Nothing AndAlso WinDatagrid_Archivos.Binder.RecordCount > 0 And e.RowIndex > WinDatagrid_Archivos.Model.Rows.HeaderCount Then
                If e.ColIndex = ColumnasArchivos.Imagen + 1 Then
                    Me.m_bLanzarEvento = False

                    ' Rebuilds the colour at full opacity with blue one lower, e.g. (255,255,255)
                    ' becomes (255,255,254); a blue of 0 would give -1, which Color.FromArgb
                    ' rejects, and that ends in a logged LogSavedException.
                    e.Style.BackColor = Color.FromArgb(CInt(e.Style.BackColor.R), CInt(e.Style.BackColor.G), e.Style.BackColor.B - 1)

                    'Icono de eliminar
                    If WinDatagrid_Archivos.Item(e.RowIndex, CType(ColumnasArchivos.Imagen + 1, Integer)).Text = "" Then
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap("Iconobotoneliminar")
                        e.Style.BackgroundImageMode = GridBackgroundImageMode.Center
                    End If
                End If

                If e.ColIndex = ColumnasArchivos.nombre_archivo + 1 Then
                    e.Style.BackColor = Color.FromArgb(CInt(e.Style.BackColor.R), CInt(e.Style.BackColor.G), e.Style.BackColor.B - 1)
                    ' The PDF icon on the name column keeps the default background image mode.
                    e.Style.BackgroundImage = ResourcesPool.GetBitmap("imgiconopdf_16")
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Restoring the flag in Finally clears the block on hover handling even when styling
            ' throws.
            Me.m_bLanzarEvento = True
        End Try
    End Sub

    Friend Sub GridArchivos_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim iUltimoCambio As Integer
        Dim iActivationRow As Integer


        Try

            Dim dRowsDocumentacion As DataRow()

            Dim WinDataGrid_Archivos As WinDataGrid

            WinDataGrid_Archivos = Me.m_oFrm.GridArchivos

            Dim WinGridCurrentCell As GridCurrentCell = WinDataGrid_Archivos.CurrentCell

            ' Reacts only in grid column ColumnasArchivos.Imagen (9), which with the offset is
            ' binder column 8, the Todas combo, and only when the editor text is not blank.
            If WinGridCurrentCell.ColIndex = ColumnasArchivos.Imagen AndAlso WinGridCurrentCell.Renderer.ControlText.Trim() <> "" Then
                ' A non-numeric editor value changes nothing.
                If IsNumeric(WinGridCurrentCell.Renderer.ControlValue) Then

                    ' Looks the chosen id up in the cached combo table; e.g. a value of 12 matches
                    ' the row whose id_documentacion is 12, and the "-" row matches 0.
                    dRowsDocumentacion = Me.m_dSetTipos.Tables("Tipos_Documentacion_Trabajo " & Me.m_oFrm.m_IdTipoDocumentoTitulo.ToString & " " & CInt(ResourcesPool.ActualLanguage)).Select("id_documentacion='" & WinGridCurrentCell.Renderer.ControlValue & "'")

                    ' With no match, the hidden id columns keep their previous values.
                    If dRowsDocumentacion.Length > 0 Then

                        ' Writes the row's parent id, or 0 when it is DBNull, and then the id
                        ' itself; a type with id 12 and no parent puts "0" and "12" into the
                        ' hidden columns.
                        Me.CambiarValorIdDocumentacionPadre(WinGridCurrentCell.RowIndex, CInt(IIf((Not (dRowsDocumentacion(0)("id_documentacion_padre")) Is DBNull.Value), dRowsDocumentacion(0)("id_documentacion_padre"), 0)))

                        Me.CambiarValorIdDocumentacion(WinGridCurrentCell.RowIndex, CInt(dRowsDocumentacion(0)("id_documentacion")))

                    End If
                End If
            End If

            WinDataGrid_Archivos = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub GridArchivos_CellMouseHover(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellMouseEventArgs)

        Try
            Dim WinDataGrid_Archivos As WinDataGrid

            WinDataGrid_Archivos = Me.m_oFrm.GridArchivos

            ' While the delete column is being styled the flag is False, and hovering changes
            ' neither the cursor nor the tooltip.
            If Me.m_bLanzarEvento Then

                ' The tooltip state is left unchanged over the delete column and switched off
                ' everywhere else.
                If e.ColIndex = ColumnasArchivos.Imagen + 1 Then
                    'Ponemos el cursor de la mano, en los check o en el icono de eliminar, para que se sepa que se puede pinchar
                    Me.m_oFrm.GridArchivos.ShowHandCursor = True
                Else
                    'Ocultamos el Tooltip
                    Me.m_oFrm.ToolTipGrid.Active = False

                    Me.m_oFrm.GridArchivos.ShowHandCursor = False


                End If
            End If

            WinDataGrid_Archivos = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub GridArchivos_currentcellcontroldoubleclick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try

            Dim strNombreArchivo As String

            Dim WinDataGrid_Archivos As WinDataGrid

            WinDataGrid_Archivos = Me.m_oFrm.GridArchivos

            ' Row 0 is skipped; a double click in grid column 10 (Imagen + 1) deletes just that
            ' row from the bound records.
            If e.RowIndex > 0 AndAlso e.ColIndex = ColumnasArchivos.Imagen + 1 Then

                Me.m_oFrm.Cursor = Cursors.WaitCursor

                WinDataGrid_Archivos.DeleteRecordsAtRowIndex(e.RowIndex, e.RowIndex)

                ' The name column's header shows how many rows remain, with every colon removed
                ' from the resource text, e.g. "Name:" with 3 rows left becomes "Name (3)".
                WinDataGrid_Archivos.Binder.InternalColumns(ColumnasArchivos.nombre_archivo).HeaderText = ResourcesPool.GetString("textcolumnnombre_archivo").ToString.Replace(":", "") & " (" & WinDataGrid_Archivos.Binder.RecordCount & ")"

                WinDataGrid_Archivos.Refresh()

            End If

            'Nuevas columnas añadidas para volcar la lista de archivos actuales con el nombre del archivo extendido (SD 465378 y SD 561155)
            'Abrir archivo al hacer click en la columna ColumnasArchivos.nombre_archivo + 1
            If e.RowIndex > 0 AndAlso e.ColIndex = ColumnasArchivos.nombre_archivo + 1 Then
                ' nombre_archivo + 4 is grid column 4, binder column 3 (rutacompleta), a hidden
                ' column that still holds the full path of the file.
                strNombreArchivo = WinDataGrid_Archivos.Item(e.RowIndex, CType(ColumnasArchivos.nombre_archivo + 4, Integer)).Text

                Me.m_oFrm.Cursor = Cursors.WaitCursor

                ' A missing file shows an error message instead of throwing.
                If IO.File.Exists(strNombreArchivo) Then
                    ' Abrir archivo
                    IOUtils.StartFile(strNombreArchivo)
                Else
                    'Mensaje informativo si no existiera el archivo
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextArchivoInexistente"))
                    Me.m_oFrm.Refresh()
                End If
            End If

            WinDataGrid_Archivos = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The default cursor is restored on every exit, including when neither branch ran or
            ' an exception was thrown.
            Me.m_oFrm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Loads up to three tables into m_dSetTipos, each keyed by the form's type id and the current
    ''' language, and queries only for keys that are not already present.
    ''' </summary>
    Private Sub CargarTiposTrabajosDocumentacionPadre(ByVal iIdDocumentacionPadre As Integer)
        Dim oCache As CacheBDCliente
        Dim dRow As DataRow
        Try
            oCache = New CacheBDCliente

            ' The key, e.g. "Tipos_Documentacion_Trabajo 5 1" for type 5 and language value 1,
            ' names the combo table read by RellenarGrid and the current-cell handler.
            If Not Me.m_dSetTipos.Tables.Contains("Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage)) Then
                ' The Aux table receives the union of child types named "parent - child" and
                ' top-level types that allow attached files.
                oCache.DameTablaSelect(Me.m_dSetTipos, "Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " Aux " & CInt(ResourcesPool.ActualLanguage), Me.sQuerySelectTiposDocumentacion)
                ' The combo table is loaded from the child-only query only to obtain its columns;
                ' its rows are cleared next.
                oCache.DameTablaSelect(Me.m_dSetTipos, "Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage), Me.sQuerySelectTiposDocumentacionTemp)

                ' Clearing the rows and accepting the change leaves an empty table with the same
                ' columns as Aux, ready to be refilled in a set order.
                Me.m_dSetTipos.Tables("Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage)).Rows.Clear()
                Me.m_dSetTipos.Tables("Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage)).AcceptChanges()

                ' The "-" row is added first, so it heads the dropdown, and choosing it writes 0
                ' to both hidden id columns.
                dRow = Me.m_dSetTipos.Tables("Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage)).NewRow

                dRow("Id_Tipo_Documento") = 1
                dRow("Id_Grupo_documental") = 1
                dRow("Nombre") = "-"
                dRow("id_documentacion_padre") = 0
                dRow("id_documentacion") = 0
                dRow("orden") = 0

                Me.m_dSetTipos.Tables("Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage)).Rows.Add(dRow)

                ' Each Aux row is copied by value through ItemArray, since a DataRow can belong to
                ' only one table; Rows.Add maps values by position, which works because both
                ' queries select the same six columns in the same order.
                For Each dRow In Me.m_dSetTipos.Tables("Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " Aux " & CInt(ResourcesPool.ActualLanguage)).Rows
                    Me.m_dSetTipos.Tables("Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage)).NewRow()
                    Me.m_dSetTipos.Tables("Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage)).Rows.Add(dRow.ItemArray)
                Next
            End If

            ' The table with the " 0" suffix, e.g. "Tipos_Documentacion_Trabajo 5 1 0", holds the
            ' top-level types whose parent is null.
            If Not Me.m_dSetTipos.Tables.Contains("Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage) & " 0") Then
                oCache.DameTablaSelect(Me.m_dSetTipos, "Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage) & " 0", Me.sQuerySelectTiposDocumentacionPadre(0))
            End If

            ' A nonzero parent id adds a table under that id; Load passes 0, so this branch does
            ' not run from Load.
            If iIdDocumentacionPadre <> 0 Then
                If Not Me.m_dSetTipos.Tables.Contains("Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage) & " " & iIdDocumentacionPadre.ToString) Then
                    oCache.DameTablaSelect(Me.m_dSetTipos, "Tipos_Documentacion_Trabajo " & CStr(Me.m_oFrm.m_IdTipoDocumentoTitulo) & " " & CInt(ResourcesPool.ActualLanguage) & " " & iIdDocumentacionPadre.ToString, Me.sQuerySelectTiposDocumentacionPadre(iIdDocumentacionPadre))
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCache = Nothing
        End Try

    End Sub

    Private Function sQuerySelectTiposDocumentacionPadre(ByVal iIdDocumentacionPadre As Integer) As String

        Try
            ' 377 is only the builder's starting capacity; it grows as the query is appended.
            Dim sbQuery As New StringBuilder(377)

            sbQuery.Append(" Select  TIPOS_Documentos_Grupos_Documentales.Id_Tipo_Documento, TIPOS_Documentos_Grupos_Documentales.Id_Grupo_Documental, TIPOS_Documentacion_Idiomas.Nombre, ")
            sbQuery.Append(" TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion_Padre , TIPOS_Documentacion_Idiomas.Id_Documentacion ")
            sbQuery.Append(" FROM TIPOS_Documentos_Grupos_Documentales INNER JOIN ((TIPOS_Documentacion INNER JOIN TIPOS_Documentacion_Idiomas On TIPOS_Documentacion.Id_Documentacion = TIPOS_Documentacion_Idiomas.Id_Documentacion) ")
            sbQuery.Append(" INNER Join TIPOS_Grupos_Documentales_Documentacion On TIPOS_Documentacion_Idiomas.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion) ")
            sbQuery.Append(" On TIPOS_Documentos_Grupos_Documentales.Id_Grupo_Documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental ")
            ' Only integers are concatenated into the SQL: the current language number, -1 and the
            ' form's type id.
            sbQuery.Append(" WHERE TIPOS_Documentacion_idiomas.Id_Idioma = " & CInt(ResourcesPool.ActualLanguage))
            sbQuery.Append(" And Modalidad_presentacion Is null ")
            sbQuery.Append(" And TIPOS_Grupos_Documentales_Documentacion.fecha_final Is null ")
            sbQuery.Append(" And TIPOS_Documentos_grupos_documentales.fecha_final Is null ")
            sbQuery.Append(" And TIPOS_Documentacion.id_documentacion<> " & (-1).ToString)
            sbQuery.Append(" And TIPOS_Documentos_Grupos_Documentales.id_tipo_documento =  " & Me.m_oFrm.m_IdTipoDocumentoTitulo.ToString)

            ' Only zero versus nonzero matters here: any nonzero id selects the rows that have
            ' some parent, not the rows of that specific parent, so every nonzero id yields the
            ' same rows.
            If iIdDocumentacionPadre <> 0 Then
                sbQuery.Append(" And TIPOS_Grupos_Documentales_Documentacion.id_documentacion_padre Is Not null ")
            Else
                sbQuery.Append(" And TIPOS_Grupos_Documentales_Documentacion.id_documentacion_padre Is null ")
            End If

            sbQuery.Append(" order by TIPOS_Grupos_Documentales_Documentacion.orden ")

            Return sbQuery.ToString()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    Private Function sQuerySelectTiposDocumentacion() As String

        Try

            Dim sbQuery As New StringBuilder(377)

            ' The first branch lists types that have a parent, each named as the parent's name, "
            ' - ", and the child's name, e.g. "A - B".
            sbQuery.Append(" Select  TIPOS_Documentos_Grupos_Documentales.Id_Tipo_Documento, TIPOS_Documentos_Grupos_Documentales.Id_Grupo_Documental, (TIPOS_Documentacion_idiomas_Padre.Nombre+ ' - ' +TIPOS_Documentacion_Idiomas.Nombre) as Nombre, ")
            sbQuery.Append(" TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion_Padre , TIPOS_Documentacion_Idiomas.Id_Documentacion, TIPOS_Grupos_Documentales_Documentacion.orden ")
            sbQuery.Append(" FROM ((TIPOS_Documentos_Grupos_Documentales INNER JOIN TIPOS_Grupos_Documentales_Documentacion ON TIPOS_Documentos_Grupos_Documentales.Id_Grupo_Documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental) INNER JOIN (TIPOS_Documentacion INNER JOIN TIPOS_Documentacion_Idiomas On TIPOS_Documentacion.Id_Documentacion = TIPOS_Documentacion_Idiomas.Id_Documentacion) On TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion = TIPOS_Documentacion.Id_Documentacion) LEFT JOIN TIPOS_Documentacion_Idiomas As TIPOS_Documentacion_Idiomas_Padre On TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion_Padre = TIPOS_Documentacion_Idiomas_Padre.Id_Documentacion ")
            sbQuery.Append(" WHERE TIPOS_Documentacion_idiomas.Id_Idioma = " & CInt(ResourcesPool.ActualLanguage))
            ' This condition on the LEFT JOINed parent keeps only children whose parent has a name
            ' in the same language, so a child whose parent lacks one is left out.
            sbQuery.Append(" AND TIPOS_Documentacion_idiomas_padre.Id_Idioma = TIPOS_Documentacion_idiomas.Id_Idioma ")
            sbQuery.Append(" And Modalidad_presentacion Is null ")
            sbQuery.Append(" And TIPOS_Grupos_Documentales_Documentacion.fecha_final Is null ")
            sbQuery.Append(" And TIPOS_Documentos_grupos_documentales.fecha_final Is null ")
            sbQuery.Append(" And TIPOS_Documentacion.id_documentacion<> " & (-1).ToString)
            sbQuery.Append(" And TIPOS_Documentos_Grupos_Documentales.id_tipo_documento =  " & Me.m_oFrm.m_IdTipoDocumentoTitulo.ToString)
            sbQuery.Append(" And TIPOS_Grupos_Documentales_Documentacion.id_documentacion_padre Is Not null ")
            sbQuery.Append("  And (TIPOS_Documentacion.Fecha_Final Is NULL) ")
            sbQuery.Append("  order by (TIPOS_Grupos_Documentales_Documentacion.orden) ")
            ' UNION adds top-level types that allow attached files, named without a prefix, and
            ' drops duplicate rows; both branches exclude id -1 and any row whose group link,
            ' document group or type has an end date.
            sbQuery.Append("  union ")
            sbQuery.Append(" Select  TIPOS_Documentos_Grupos_Documentales.Id_Tipo_Documento, TIPOS_Documentos_Grupos_Documentales.Id_Grupo_Documental, TIPOS_Documentacion_Idiomas.Nombre as Nombre, ")
            sbQuery.Append(" TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion_Padre , TIPOS_Documentacion_Idiomas.Id_Documentacion, TIPOS_Grupos_Documentales_Documentacion.orden ")
            sbQuery.Append(" FROM (TIPOS_Documentos_Grupos_Documentales INNER JOIN TIPOS_Grupos_Documentales_Documentacion ON TIPOS_Documentos_Grupos_Documentales.Id_Grupo_Documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental) INNER JOIN (TIPOS_Documentacion INNER JOIN TIPOS_Documentacion_Idiomas ON TIPOS_Documentacion.Id_Documentacion = TIPOS_Documentacion_Idiomas.Id_Documentacion) ON TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion = TIPOS_Documentacion.Id_Documentacion ")
            sbQuery.Append(" WHERE TIPOS_Documentacion_idiomas.Id_Idioma = " & CInt(ResourcesPool.ActualLanguage))
            sbQuery.Append(" And Modalidad_presentacion Is null ")
            sbQuery.Append(" And TIPOS_Grupos_Documentales_Documentacion.fecha_final Is null ")
            sbQuery.Append(" And TIPOS_Documentos_grupos_documentales.fecha_final Is null ")
            sbQuery.Append(" And TIPOS_Documentacion.id_documentacion<> " & (-1).ToString)
            sbQuery.Append(" And TIPOS_Documentos_Grupos_Documentales.id_tipo_documento =  " & Me.m_oFrm.m_IdTipoDocumentoTitulo.ToString)
            sbQuery.Append(" And TIPOS_Grupos_Documentales_Documentacion.id_documentacion_padre Is null and permite_anexar_archivos=1 ")
            sbQuery.Append("  And (TIPOS_Documentacion.Fecha_Final Is NULL) ")
            sbQuery.Append("  And (TIPOS_Documentacion.Fecha_Final Is NULL) ")
            sbQuery.Append("  order by (TIPOS_Grupos_Documentales_Documentacion.orden) ")

            Return sbQuery.ToString()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Matches the first branch of sQuerySelectTiposDocumentacion;
    ''' CargarTiposTrabajosDocumentacionPadre loads it into the combo table and then clears the
    ''' rows, keeping only its columns.
    ''' </summary>
    Private Function sQuerySelectTiposDocumentacionTemp() As String

        Try

            Dim sbQuery As New StringBuilder(377)

            sbQuery.Append(" Select  TIPOS_Documentos_Grupos_Documentales.Id_Tipo_Documento, TIPOS_Documentos_Grupos_Documentales.Id_Grupo_Documental, (TIPOS_Documentacion_idiomas_Padre.Nombre+ ' - ' +TIPOS_Documentacion_Idiomas.Nombre) as Nombre, ")
            sbQuery.Append(" TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion_Padre , TIPOS_Documentacion_Idiomas.Id_Documentacion, TIPOS_Grupos_Documentales_Documentacion.orden ")
            sbQuery.Append(" FROM ((TIPOS_Documentos_Grupos_Documentales INNER JOIN TIPOS_Grupos_Documentales_Documentacion ON TIPOS_Documentos_Grupos_Documentales.Id_Grupo_Documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental) INNER JOIN (TIPOS_Documentacion INNER JOIN TIPOS_Documentacion_Idiomas On TIPOS_Documentacion.Id_Documentacion = TIPOS_Documentacion_Idiomas.Id_Documentacion) On TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion = TIPOS_Documentacion.Id_Documentacion) LEFT JOIN TIPOS_Documentacion_Idiomas As TIPOS_Documentacion_Idiomas_Padre On TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion_Padre = TIPOS_Documentacion_Idiomas_Padre.Id_Documentacion ")
            sbQuery.Append(" WHERE TIPOS_Documentacion_idiomas.Id_Idioma = " & CInt(ResourcesPool.ActualLanguage))
            sbQuery.Append(" AND TIPOS_Documentacion_idiomas_padre.Id_Idioma = TIPOS_Documentacion_idiomas.Id_Idioma ")
            sbQuery.Append(" And Modalidad_presentacion Is null ")
            sbQuery.Append(" And TIPOS_Grupos_Documentales_Documentacion.fecha_final Is null ")
            sbQuery.Append(" And TIPOS_Documentos_grupos_documentales.fecha_final Is null ")
            sbQuery.Append(" And TIPOS_Documentacion.id_documentacion<> " & (-1).ToString)
            sbQuery.Append(" And TIPOS_Documentos_Grupos_Documentales.id_tipo_documento =  " & Me.m_oFrm.m_IdTipoDocumentoTitulo.ToString)
            sbQuery.Append(" And TIPOS_Grupos_Documentales_Documentacion.id_documentacion_padre Is Not null ")
            sbQuery.Append("  And (TIPOS_Documentacion.Fecha_Final Is NULL) ")
            sbQuery.Append("  order by (TIPOS_Grupos_Documentales_Documentacion.orden) ")

            Return sbQuery.ToString()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            GenLog.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function
End Class
