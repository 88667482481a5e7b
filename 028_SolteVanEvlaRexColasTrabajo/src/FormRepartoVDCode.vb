' Loads the work-distribution table from the server-side Documento object, shows it in a bound
' grid, and lets the user switch from read-only to edit mode and save. FormRepartoVD_Load fills
' m_dSetRepartoVD first and then binds and styles the grid on its first table, so that order must
' be kept. buttonGuardar_Click reads the modified rows from that same table and checks the
' percentage columns. It then sends the table back and reloads. When a check fails, m_RowError and
' m_ColumnError record the grid cell, and GridRepartoVD_PrepareViewStyleInfo paints that cell red.
Imports Gui
Imports System.Drawing
Imports Generic.Log
Imports Generic.Log.Client
Imports Syncfusion.Windows.Forms
Imports Generic.Resources
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports System.Windows.Forms
Imports Generic.UtilityForms
Imports SolteVan.ComponentesDeServidor
Imports System.Collections

Public Class FormRepartoVDCode
    Private m_frmRepartoVD As FormRepartoVD
    Private m_dSetRepartoVD As DataSet
    ''' <summary>
    ''' Grid coordinates of the cell that failed validation; -1 in either field means no cell is
    ''' marked.
    ''' </summary>
    Private m_RowError As Integer
    Private m_ColumnError As Integer
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' Zero-based positions of the data table columns; grid column index is the value plus 1
    ''' because grid column 0 is the row header, e.g. Porcentaje (4) is grid column 5.
    ''' </summary>
    Private Enum Columnas
        IdEntidad
        Visador
        DelegacionPreferencia
        EntraEnReparto
        Porcentaje
        porcentajeRecurso
        AntecedentesVF
        AntecedentesVD
        VisibleWeb
        MaximoPesoDiario
    End Enum

    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal frmRepartoVD As FormRepartoVD)
        ' Every method uses the same pattern: a LogSavedException is rethrown untouched, and any
        ' other exception is logged remotely once and replaced by a LogSavedException, so callers
        ' only ever see that type.
        Try
            Me.m_frmRepartoVD = frmRepartoVD
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub FormRepartoVD_Load()
        Try
            Dim objDocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            objDocumento.GetIdsDocumentosTecnicosCompleto()

            ' Start in read-only mode: grid not editable, save buttons disabled, Edit and Refresh
            ' menus available; MenuEditar is the inverse of this.
            Me.m_frmRepartoVD.GridRepartoVD.EnableEdit = False
            Me.m_frmRepartoVD.panelBotones.Enabled = False
            Me.m_frmRepartoVD.WinMenuEditar.Enabled = True
            Me.m_frmRepartoVD.WinMenuRefrescar.Enabled = True

            ' Clears any red error mark, which also matters when this runs again after a
            ' successful save.
            Me.m_RowError = -1
            Me.m_ColumnError = -1

            ' The dataset must exist before Configura_Columnas_Grid binds its first table.
            CargarDataSetRepartoVD()

            Configura_Columnas_Grid()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Private Sub CargarDataSetRepartoVD()
        Try
            m_dSetRepartoVD = New Data.DataSet
            Dim objDocumento As New Documento

            ' Replaces the dataset with the server's data; the grid is bound to its first table,
            ' so later grid edits change the RowState values that buttonGuardar_Click checks.
            m_dSetRepartoVD = objDocumento.GetDatosRepartoVD

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub Configura_Columnas_Grid()
        Dim dsVisadorVF As DataSet
        Dim dsVisadorVD As DataSet

        Dim iColIndex As Integer
        Try
            dsVisadorVF = New Data.DataSet

            ' Combo source for the preferred-delegation column: fixed Id/Valor pairs with Ids 1 to
            ' 7.
            dsVisadorVF = GetDelegaciones()

            'Monto el dataset para el ComboBox de visador VD
            dsVisadorVD = New Data.DataSet
            ' Shared Yes/No combo source: Id 0 shows the localized "No" text and Id 1 the
            ' localized "Sí" text, so those columns store 0 or 1 while showing words.
            dsVisadorVD.Tables.Add(New DataTable)
            dsVisadorVD.Tables(0).Columns.Add("Id", Type.GetType("System.Int32"))
            dsVisadorVD.Tables(0).Columns.Add("Valor", Type.GetType("System.String"))
            dsVisadorVD.Tables(0).Rows.Add(0, ResourcesPool.GetString("TextNo"))
            dsVisadorVD.Tables(0).Rows.Add(1, ResourcesPool.GetString("TextSi"))

            With Me.m_frmRepartoVD.GridRepartoVD
                ' Layout and painting are suspended so the many style changes below do not each
                ' trigger a repaint; EndUpdate and ResumeLayout at the end release them.
                .SuspendLayout()
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                .EnableAddNew = False
                .EnableRemove = False

                ' Binding happens before the column styles are set, because those styles are
                ' reached through the binder's internal columns.
                .Bind(Me.m_dSetRepartoVD.Tables(0))

                .ChangeDisplayMode(DisplayModes.View)
                .BorderStyle = BorderStyle.FixedSingle

                ' Hidden-column calls use grid indices (enum value plus 1).
                .SetColHidden(Columnas.IdEntidad + 1, Columnas.IdEntidad + 1, True)
                .SetColHidden(Columnas.VisibleWeb + 1, Columnas.VisibleWeb + 1, True)
                .SetColHidden(Columnas.EntraEnReparto + 1, Columnas.EntraEnReparto + 1, True)
                .SetColHidden(Columnas.MaximoPesoDiario + 1, Columnas.MaximoPesoDiario + 1, True)

                ' Visador is shown as static text, so it cannot be edited even in edit mode.
                .SetColumnCellType(Columnas.Visador, Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(Columnas.Porcentaje, Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.porcentajeRecurso, Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.MaximoPesoDiario, Forms.WinDataGrid.CellTypes.TextBox)

                For iColIndex = 1 To Me.m_dSetRepartoVD.Tables(0).Columns.Count
                    Select Case iColIndex
                        Case Columnas.AntecedentesVD, Columnas.AntecedentesVF, Columnas.EntraEnReparto, Columnas.VisibleWeb
                            'Convierto en combobox de Sí/No estas columnas
                            .SetColumnCellType(iColIndex, Forms.WinDataGrid.CellTypes.ComboBox)

                            .Binder.InternalColumns(iColIndex).StyleInfo.DataSource = dsVisadorVD.Tables(0)
                            .Binder.InternalColumns(iColIndex).StyleInfo.DisplayMember = dsVisadorVD.Tables(0).Columns("Valor").ColumnName
                            .Binder.InternalColumns(iColIndex).StyleInfo.ValueMember = dsVisadorVD.Tables(0).Columns("Id").ColumnName
                            ' Int32 value type plus ExclusiveChoiceList means the cell accepts
                            ' only an Id from the list, stored as an integer.
                            .Binder.InternalColumns(iColIndex).StyleInfo.CellValueType = Type.GetType("System.Int32")
                            .Binder.InternalColumns(iColIndex).StyleInfo.ExclusiveChoiceList = True
                    End Select

                    If iColIndex = Columnas.DelegacionPreferencia Then
                        'Convierto en combobox estas columnas para el visador VF
                        .SetColumnCellType(iColIndex, Forms.WinDataGrid.CellTypes.ComboBox)

                        .Binder.InternalColumns(iColIndex).StyleInfo.DataSource = dsVisadorVF.Tables(0)
                        .Binder.InternalColumns(iColIndex).StyleInfo.DisplayMember = dsVisadorVF.Tables(0).Columns("Valor").ColumnName
                        .Binder.InternalColumns(iColIndex).StyleInfo.ValueMember = dsVisadorVF.Tables(0).Columns("Id").ColumnName
                        .Binder.InternalColumns(iColIndex).StyleInfo.CellValueType = Type.GetType("System.Int32")
                        .Binder.InternalColumns(iColIndex).StyleInfo.ExclusiveChoiceList = True
                    End If
                Next iColIndex

                'Columnas alineadas a la derecha
                .Binder.InternalColumns(Columnas.AntecedentesVD).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Right
                .Binder.InternalColumns(Columnas.AntecedentesVF).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Right

                'Columnas númericas
                .Binder.InternalColumns(Columnas.porcentajeRecurso).StyleInfo.ValidateValue.NumberRequired = True
                .Binder.InternalColumns(Columnas.porcentajeRecurso).StyleInfo.ValidateValue.Minimum = 0

                .Binder.InternalColumns(Columnas.Porcentaje).StyleInfo.ValidateValue.NumberRequired = True
                .Binder.InternalColumns(Columnas.Porcentaje).StyleInfo.ValidateValue.Minimum = 0

                .Binder.InternalColumns(Columnas.MaximoPesoDiario).StyleInfo.ValidateValue.NumberRequired = True
                .Binder.InternalColumns(Columnas.MaximoPesoDiario).StyleInfo.ValidateValue.Minimum = 0

                ' Widths are set by grid column index; EntraEnReparto and VisibleWeb get width 0,
                ' matching their hidden state.
                .Model.ColWidths(Columnas.Visador + 1) = 120
                .Model.ColWidths(Columnas.DelegacionPreferencia + 1) = 100
                .Model.ColWidths(Columnas.EntraEnReparto + 1) = 0
                .Model.ColWidths(Columnas.Porcentaje + 1) = 80
                .Model.ColWidths(Columnas.porcentajeRecurso + 1) = 120
                .Model.ColWidths(Columnas.AntecedentesVF + 1) = 100
                .Model.ColWidths(Columnas.AntecedentesVD + 1) = 100
                .Model.ColWidths(Columnas.VisibleWeb + 1) = 0
                .Model.ColWidths(Columnas.MaximoPesoDiario + 1) = 120

                Me.m_frmRepartoVD.Refresh()

                Me.m_frmRepartoVD.GridRepartoVD.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

                .EndUpdate(True)
                .ResumeLayout()
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Obtiene un DataSet para el ComboBox de las delegaciones
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDelegaciones() As DataSet
        Dim ds As Data.DataSet

        Try
            ds = New Data.DataSet
            ds.Tables.Add(New DataTable)
            ds.Tables(0).Columns.Add("Id", Type.GetType("System.Int32"))
            ds.Tables(0).Columns.Add("Valor", Type.GetType("System.String"))
            ds.Tables(0).Rows.Add(1, "A Coruña")
            ds.Tables(0).Rows.Add(2, "Lugo")
            ds.Tables(0).Rows.Add(3, "Ourense")
            ds.Tables(0).Rows.Add(4, "Pontevedra")
            ds.Tables(0).Rows.Add(5, "Vigo")
            ds.Tables(0).Rows.Add(6, "Santiago")
            ds.Tables(0).Rows.Add(7, "Ferrol")

            Return ds
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    Friend Sub MenuEditar()
        Try
            ' Switches to edit mode: menus that would reload the data are disabled while the grid
            ' and the save buttons are enabled.
            Me.m_frmRepartoVD.WinMenuEditar.Enabled = False
            Me.m_frmRepartoVD.WinMenuRefrescar.Enabled = False
            Me.m_frmRepartoVD.GridRepartoVD.EnableEdit = True
            Me.m_frmRepartoVD.GridRepartoVD.ChangeDisplayMode(DisplayModes.Edit)
            Me.m_frmRepartoVD.GridRepartoVD.BorderStyle = BorderStyle.FixedSingle
            Me.m_frmRepartoVD.panelBotones.Enabled = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub buttonGuardar_Click()
        Dim objDocumento As Documento
        Try
            Me.m_frmRepartoVD.Cursor = Cursors.WaitCursor

            ' Commits the text in the cell being edited before the rows are read.
            Me.m_frmRepartoVD.GridRepartoVD.CurrentCell.ConfirmChanges()

            ' Moves the current cell off its row, to row 1 if it is on the last record and
            ' otherwise to the last record. For example, with 5 records, row 5 moves to 1 and row
            ' 3 moves to 5.
            If Me.m_frmRepartoVD.GridRepartoVD.CurrentCell.RowIndex = Me.m_frmRepartoVD.GridRepartoVD.Binder.RecordCount Then
                Me.m_frmRepartoVD.GridRepartoVD.CurrentCell.MoveTo(1, 0)
            Else
                Me.m_frmRepartoVD.GridRepartoVD.CurrentCell.MoveTo(Me.m_frmRepartoVD.GridRepartoVD.Binder.RecordCount, 0)
            End If

            ' Stays False unless at least one modified row passes both checks, so saving with no
            ' modified rows sends nothing to the server.
            Dim bActualizaValidado As Boolean
            bActualizaValidado = False

            With Me.m_frmRepartoVD.GridRepartoVD
                Dim i As Integer
                Dim fPorcentaje As Double

                For i = 0 To .Binder.RecordCount - 1
                    'Sólo valido los registros con modificaciones
                    If Me.m_dSetRepartoVD.Tables(0).Rows(i).RowState = DataRowState.Modified Then
                        Dim strPorcentaje As String
                        ' A dot becomes a comma, so "12.5" turns into "12,5", which CDbl reads as
                        ' 12.5 under a culture that uses a comma decimal separator. Text that CDbl
                        ' cannot convert throws and goes through the generic catch.
                        strPorcentaje = Replace(.Item(i + 1, Columnas.Porcentaje + 1).Text, ".", ",")

                        'El valor es numerico (sin decimales) que indica el porcentaje de trabajo
                        fPorcentaje = CDbl(strPorcentaje)

                        ' Porcentaje must lie between 0 and 100 inclusive; 150 or -1 stops the
                        ' loop, marks that cell and moves the cursor to it.
                        If fPorcentaje > 100 OrElse fPorcentaje < 0 Then
                            Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMsgPorcentajeIncorrecto"))
                            Me.m_RowError = i + 1
                            Me.m_ColumnError = Columnas.Porcentaje + 1
                            Me.m_frmRepartoVD.GridRepartoVD.CurrentCell.MoveTo(i + 1, Columnas.Porcentaje + 1)
                            ' Reset to False because earlier rows may have set it to True;
                            ' stopping at the first bad row blocks the whole save.
                            bActualizaValidado = False
                            Exit For
                        Else
                            strPorcentaje = Replace(.Item(i + 1, Columnas.porcentajeRecurso + 1).Text, ".", ",")

                            'El valor es numerico (sin decimales) que indica el porcentaje de trabajo
                            fPorcentaje = CDbl(strPorcentaje)

                            ' porcentajeRecurso has only a lower bound: 250 passes, -5 fails.
                            If fPorcentaje < 0 Then
                                Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMsgPorcentajeIncorrecto"))
                                Me.m_RowError = i + 1
                                Me.m_ColumnError = Columnas.porcentajeRecurso + 1
                                Me.m_frmRepartoVD.GridRepartoVD.CurrentCell.MoveTo(i + 1, Columnas.porcentajeRecurso + 1)
                                bActualizaValidado = False
                                Exit For
                            End If

                            bActualizaValidado = True
                        End If
                    End If
                Next i

                ' Repaints the grid so the cell just recorded in m_RowError and m_ColumnError is
                ' drawn red.
                .Refresh()
            End With

            If bActualizaValidado Then
                objDocumento = New Documento
                ' Sends the whole table; the modified rows are identified by their RowState.
                objDocumento.ActualizaRepartoVD(Me.m_dSetRepartoVD.Tables(0), EstadoDeUsuario.UsuarioConectado)

                ' Reloading fetches fresh data, clears the error mark and returns the form to
                ' read-only mode.
                FormRepartoVD_Load()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Borramos los objetos de negocio creados
            objDocumento = Nothing
            ' Runs in Finally so the wait cursor is restored even when validation or saving
            ' throws.
            Me.m_frmRepartoVD.Cursor = Cursors.Default
        End Try
    End Sub

    Friend Sub GridRepartoVD_PrepareViewStyleInfo(e As GridPrepareViewStyleInfoEventArgs)
        Try
            ' Paints only the single cell recorded by the last failed check; while both fields are
            ' -1, no cell changes.
            If Me.m_RowError > -1 AndAlso _
            Me.m_ColumnError > -1 AndAlso _
            e.ColIndex = Me.m_ColumnError AndAlso _
            e.RowIndex = Me.m_RowError Then
                e.Style.BackColor = Color.Red
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub
End Class
