' Lists the documents marked for resynchronization and lets the user add, edit, remove and re-mark
' them, working on a form that this class receives and fills. Load reads the date-window setting
' and then calls CargarDataSetDocumentosReSincronizar, which fills a shared DataSet, followed by
' Configura_Columnas_Grid, which binds the grid to it; the loader must run first because the grid
' setup reads that DataSet's tables. The grid is set up in one of two ways: for a single
' expediente when the form's IdExpediente is positive, or as a global list otherwise. On save,
' three checks run over the bound table before the Documento service receives the table and the
' grid is reloaded through Refrescar. Nearly every method logs an unexpected error remotely and
' rethrows it as LogSavedException, so an error that was already logged further down passes up
' unchanged and is not logged again.
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Seguridad.Login
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Log
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms
Imports Gui.Forms
Imports Generic.Resources
Imports System.Windows.Forms

Public Class FormDocumentosReSincronizarCode

    ''' <summary>
    ''' The form this class drives; every grid, picker, label and button it touches is reached
    ''' through this reference.
    ''' </summary>
    Private m_oForm As FormDocumentosReSincronizar
    ''' <summary>
    ''' Holds the tables DocumentosReSincronizar, Documentos and DocumentosEstadosReSincronizar; it
    ''' is replaced as a whole each time CargarDataSetDocumentosReSincronizar runs.
    ''' </summary>
    Private m_dSetDocumentosReSincronizar As DataSet
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
    ''' <summary>
    ''' Taken from the form once in the constructor; a value of zero or less selects the global mode
    ''' throughout the class.
    ''' </summary>
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private Const Y_INICIAL_GRID As Integer = 40
#Region " Columnas del grid "
    ''' <summary>
    ''' Column order of the DocumentosReSincronizar table; the code uses these values directly as
    ''' DataRow indexes and, plus one, as grid cell column indexes, because grid row 0 and column 0
    ''' are headers.
    ''' </summary>
    Private Enum Columnas
        id_Expediente = 0
        id_Documento = 1
        Documento_Codigo = 2
        id_Estado = 3
        Fecha_marcado = 4
        id_colegiado = 5
    End Enum

#End Region

    '-----------------------
    'Constructor del formulario
    '-----------------------
    Public Sub New(ByRef frmFormDocumentosReSincronizar As FormDocumentosReSincronizar)
        MyBase.New()
        Try

            ' The FormId gets the expediente id appended when there is one, e.g. id 125 gives
            ' "TextDocumentosReSincronizar 125"; otherwise the text keeps its trailing space.
            m_oForm = frmFormDocumentosReSincronizar
            m_iIdExpediente = m_oForm.IdExpediente
            m_oForm.FormId = "TextDocumentosReSincronizar "
            If m_iIdExpediente > 0 Then
                m_oForm.FormId &= m_iIdExpediente.ToString()
            End If

        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#Region " Load "
    '-----------------------
    'Load del formulario
    '-----------------------
    Friend Sub FormDocumentosReSincronizar_Load()
        Dim PeriodoVisualizacionColasVisados As Double
        Try
            'muestro todas las pestanas del form
            m_oForm.ChangeDisplayMode(Gui.DisplayModes.Edit)
            ' The date window applies only to the global list and only when the setting is
            ' numeric, e.g. 7 sets the picker to seven days before now; in every other case the
            ' picker and its label are hidden and the date is pinned to 1/1/1900.
            If m_iIdExpediente <= 0 And IsNumeric(System.Configuration.ConfigurationSettings.AppSettings("PeriodoVisualizacionColasVisados")) Then
                PeriodoVisualizacionColasVisados = CDbl(System.Configuration.ConfigurationSettings.AppSettings("PeriodoVisualizacionColasVisados"))
                m_oForm.WinDateTimePickerFecha.Checked = True
                m_oForm.WinDateTimePickerFecha.Value = Now.AddDays(-PeriodoVisualizacionColasVisados)
            Else
                m_oForm.WinDateTimePickerFecha.Checked = False
                m_oForm.WinDateTimePickerFecha.Visible = False
                m_oForm.WinLabelFecha.Visible = False
                m_oForm.WinDateTimePickerFecha.Value = CDate("1/1/1900")
            End If

            ' The picker value must be set before loading, because the loader sends that date to
            ' the service as the filter.
            CargarDataSetDocumentosReSincronizar()
            Configura_Columnas_Grid()

            ' The button for cloning signatures is shown only when the connected user name matches
            ' this literal; ClonarFirmasExistentes itself does not check the user.
            If EstadoDeUsuario.UsuarioConectado = "usuariosoporte" Then
                m_oForm.buttonClonarFirmas.Visible = True
            End If
        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region " MenuRefrescar "
    ''' <summary>
    ''' Reloads the data and reapplies the grid layout on request from the menu.
    ''' </summary>
    Friend Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Refrescar()
        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region " Configura_Columnas_Grid "
    '----------------------------------------------------
    ' Configura las columnas del grid.
    '----------------------------------------------------
    Private Sub Configura_Columnas_Grid()
        Dim oGrid As WinDataGrid
        Try
            oGrid = m_oForm.GridDocumentosReSincronizar
            'Deshabilitar update formulario
            oGrid.BeginUpdate(BeginUpdateOptions.Invalidate)
            'Mostrar datagrid en modo edicion
            oGrid.ChangeDisplayMode(Gui.DisplayModes.Edit)
            ' Rebinding resets the grid to the new table, which is why Refrescar calls this whole
            ' setup again after every reload.
            m_oForm.GridDocumentosReSincronizar.Bind(m_dSetDocumentosReSincronizar.Tables("DocumentosReSincronizar"))
            'Si hay expediente en curso se muestran los documentos del expediente
            If Not m_iIdExpediente <= 0 Then
                oGrid.EnableAddNew = True
                oGrid.EnableEdit = True
                oGrid.EnableRemove = True
                'Añadimos estados y ponemos al nuevo documento como estado pendiente
                'Definimos el tipo de celda para las columnas

                oGrid.SetColumnCellType(Columnas.id_Expediente, WinDataGrid.CellTypes.TextBox)
                oGrid.SetColumnCellType(Columnas.id_Documento, WinDataGrid.CellTypes.ComboBox)
                oGrid.SetColumnCellType(Columnas.Documento_Codigo, WinDataGrid.CellTypes.TextBox)
                oGrid.SetColumnCellType(Columnas.id_Estado, WinDataGrid.CellTypes.ComboBox)
                oGrid.SetColumnCellType(Columnas.Fecha_marcado, WinDataGrid.CellTypes.TextBox)
                oGrid.SetColumnCellType(Columnas.id_colegiado, WinDataGrid.CellTypes.TextBox)

                ' Asigna un Control Combobox a las celdas de una Columna
                oGrid.Binder.InternalColumns(Columnas.id_Documento).StyleInfo.DataSource = m_dSetDocumentosReSincronizar.Tables("Documentos")
                oGrid.Binder.InternalColumns(Columnas.id_Documento).StyleInfo.ValueMember = m_dSetDocumentosReSincronizar.Tables("Documentos").Columns("id_Documento").ColumnName
                oGrid.Binder.InternalColumns(Columnas.id_Documento).StyleInfo.DisplayMember = m_dSetDocumentosReSincronizar.Tables("Documentos").Columns("Titulo").ColumnName
                oGrid.Binder.InternalColumns(Columnas.id_Documento).StyleInfo.CellValueType = Type.GetType("System.Byte")

                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.DataSource = m_dSetDocumentosReSincronizar.Tables("DocumentosEstadosReSincronizar")
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.DisplayMember = m_dSetDocumentosReSincronizar.Tables("DocumentosEstadosReSincronizar").Columns("Descripcion").ColumnName
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.ValueMember = m_dSetDocumentosReSincronizar.Tables("DocumentosEstadosReSincronizar").Columns("id_estado_resincronizacion").ColumnName
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.CellValueType = Type.GetType("System.Byte")
                ' The state combo is read-only and not clickable here, so users cannot change
                ' states in this mode; new rows get the Pendiente state from Grid_RowInserting
                ' instead.
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.ReadOnly = True
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.Clickable = False


                'Se definen los anchos de las diferentes columnas
                oGrid.Model.ColWidths(Columnas.id_Documento) = 0
                oGrid.Model.ColWidths(Columnas.Fecha_marcado) = 125
                oGrid.Model.ColWidths(Columnas.id_colegiado) = 125
                oGrid.Model.ColWidths(Columnas.id_Estado) = 95
                oGrid.Model.ColWidths(Columnas.Documento_Codigo) = 320

                'Hide columns
                oGrid.SetColHidden(Columnas.id_Documento, Columnas.id_Documento, True)
                ' Hides the grid column after id_colegiado, i.e. enum value 5 plus one; in the
                ' global branch the same column gets a width of 60 instead.
                oGrid.SetColHidden(Columnas.id_colegiado + 1, Columnas.id_colegiado + 1, True)

            Else
                'datagrid globales

                oGrid.EnableAddNew = True
                oGrid.EnableEdit = True
                oGrid.EnableRemove = True
                'Se cargan los estados de documentacion y el grid de los documentos entregabdo del form
                'Definimos el tipo de celda para las columnas
                oGrid.SetColumnCellType(Columnas.id_Expediente, WinDataGrid.CellTypes.TextBox)
                oGrid.SetColumnCellType(Columnas.id_Documento, WinDataGrid.CellTypes.TextBox)
                oGrid.SetColumnCellType(Columnas.Documento_Codigo, WinDataGrid.CellTypes.TextBox)
                oGrid.SetColumnCellType(Columnas.id_Estado, WinDataGrid.CellTypes.ComboBox)
                oGrid.SetColumnCellType(Columnas.Fecha_marcado, WinDataGrid.CellTypes.TextBox)
                oGrid.SetColumnCellType(Columnas.id_colegiado, WinDataGrid.CellTypes.TextBox)

                ' Asigna un Control Combobox a las celdas de una Columna
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.DataSource = m_dSetDocumentosReSincronizar.Tables("DocumentosEstadosReSincronizar")
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.DisplayMember = m_dSetDocumentosReSincronizar.Tables("DocumentosEstadosReSincronizar").Columns("Descripcion").ColumnName
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.ValueMember = m_dSetDocumentosReSincronizar.Tables("DocumentosEstadosReSincronizar").Columns("id_estado_resincronizacion").ColumnName
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.CellValueType = Type.GetType("System.Byte")
                ' In the global list the state is editable, and the exclusive choice list limits
                ' input to the values of DocumentosEstadosReSincronizar.
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.ExclusiveChoiceList = True
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.ReadOnly = False
                oGrid.Binder.InternalColumns(Columnas.id_Estado).StyleInfo.Clickable = True

                'Se definen los anchos de las diferentes columnas
                oGrid.Model.ColWidths(Columnas.id_Documento) = 80
                oGrid.Model.ColWidths(Columnas.Fecha_marcado) = 125
                oGrid.Model.ColWidths(Columnas.id_colegiado) = 125
                oGrid.Model.ColWidths(Columnas.id_Estado) = 95
                oGrid.Model.ColWidths(Columnas.Documento_Codigo) = 60
                oGrid.Model.ColWidths(Columnas.id_colegiado + 1) = 60


            End If

            oGrid.BorderStyle = BorderStyle.FixedSingle
            ' Applies to both modes; the date is shown with dashes between the time parts, e.g.
            ' 03-05-24 14-30-00.
            oGrid.Binder.InternalColumns(Columnas.Fecha_marcado).StyleInfo.Format = "dd-MM-yy HH-mm-ss"
            oGrid.ChangeLanguage(ResourcesPool.Manager)
            'Habilitar update formulario
            oGrid.EndUpdate(True)
            oGrid = Nothing
        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region " buttonGuardar_Click "
    ''' <summary>
    ''' Guarda el estado en las tablas
    ''' </summary>
    Friend Sub buttonGuardar_Click()
        ' The three checks below can each reject every pending edit in the table, so one failed
        ' check discards all unsaved changes, not only the rows that broke a rule.
        Dim oDocumento As Documento
        Dim id_documento As Integer
        Dim bCorrecto As Boolean
        Try
            oDocumento = New Documento
            bCorrecto = True
            'validar
            m_oForm.GridDocumentosReSincronizar.CurrentCell.ConfirmChanges()
            m_oForm.GridDocumentosReSincronizar.CurrentCell.MoveTo(m_oForm.GridDocumentosReSincronizar.Binder.RecordCount - 1, Columnas.id_Documento)
            ' Every failing check shows its own message; the later checks then run against a table
            ' that has already been rolled back.
            If CompruebaDocumentosRepetidos() Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoRepetido"))
                bCorrecto = False
                m_dSetDocumentosReSincronizar.Tables("DocumentosReSincronizar").RejectChanges()
            End If
            If CompruebaDocumentosNoPendientesModificados() Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageHayDocumentosNoPendientesEliminadosModificados"))
                bCorrecto = False
                m_dSetDocumentosReSincronizar.Tables("DocumentosReSincronizar").RejectChanges()
            End If
            If Not CompruebaSiIndicaColegiadoSiExpedienteNegativo() Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageHayExpedientesNegativosSinIndicarColegiado"))
                bCorrecto = False
                m_dSetDocumentosReSincronizar.Tables("DocumentosReSincronizar").RejectChanges()
            End If
            If bCorrecto Then
                m_oForm.Cursor = Windows.Forms.Cursors.WaitCursor
                ' Sends the whole table, with its row states, together with the connected user
                ' name; the service decides what to insert, update or delete.
                oDocumento.ActualizaDocumentosResincronizacion(m_dSetDocumentosReSincronizar.Tables("DocumentosReSincronizar"), New Object() {EstadoDeUsuario.UsuarioConectado})
                'Aceptamos los datos en el dataset
                m_dSetDocumentosReSincronizar.Tables("DocumentosReSincronizar").AcceptChanges()
                '--------------------------
                Refrescar()
                m_oForm.Cursor = Windows.Forms.Cursors.Default
            End If

        Catch oExcepcion As LogSavedException
            ' The wait cursor is reset in both handlers, so a failed save does not leave the form
            ' busy.
            m_oForm.Cursor = Windows.Forms.Cursors.Default
            Throw oExcepcion
        Catch ex As Exception
            m_oForm.Cursor = Windows.Forms.Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDocumento = Nothing
        End Try

    End Sub
#End Region

#Region " buttoncancelar_Click "
    Friend Sub buttoncancelar_Click()
        Try
            ' The catch blocks reset the cursor in the same way as the save handler.
            m_oForm.Close()
        Catch oExcepcion As LogSavedException
            m_oForm.Cursor = Windows.Forms.Cursors.Default
            Throw oExcepcion
        Catch ex As Exception
            m_oForm.Cursor = Windows.Forms.Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub
#End Region

#Region "CargarDataSetDocumentosReSincronizar"
    ''' <summary>
    ''' Carga el dataset con los documentos marcados para resincronizar
    ''' </summary>
    Private Sub CargarDataSetDocumentosReSincronizar()
        Dim oDoc As Documento
        Try
            oDoc = New Documento()

            ' Filters by expediente, by the user's delegation code and by the picker date sent as
            ' a short date string; in expediente mode that date is the 1/1/1900 set during Load.
            m_dSetDocumentosReSincronizar = oDoc.dSetGetDocumentosReSincronizar(m_iIdExpediente, EstadoDeUsuario.CodigoDelegacion, m_oForm.WinDateTimePickerFecha.Value.ToShortDateString, #12:00:00 AM#)

        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oDoc = Nothing
        End Try
    End Sub

#End Region

#Region " GridDocumentosReSincronizar_PrepareViewStyleInfo "
    Friend Sub GridDocumentosReSincronizar_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try


            ' Runs for every cell as it is drawn and hides its buttons, so the combo columns show
            ' no drop-down arrow.
            e.Style.ShowButtons = GridShowButtons.Hide
        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region " Refresar "
    ''' <summary>
    ''' Reloads from the service and then rebinds, in that order, because the grid setup reads the
    ''' new DataSet's tables.
    ''' </summary>
    Private Sub Refrescar()
        Try
            CargarDataSetDocumentosReSincronizar()
            Configura_Columnas_Grid()
        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region


#Region " Grid_RowInserting "

    ''' <summary>
    ''' Fills defaults into a row the user adds: the current expediente id and code (in expediente
    ''' mode only), the current time if the date is empty, and Pendiente if the state is empty.
    ''' </summary>
    Friend Sub Grid_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Dim oGrid As WinDataGrid
        Try
            oGrid = m_oForm.GridDocumentosReSincronizar
            'en los filas insertadas por el usuario fijan num expediente en curso
            'igual que el registro de entrada (no resincronizacion 
            If m_iIdExpediente > 0 Then oGrid(e.RowIndex, Columnas.id_Expediente + 1).Text = m_iIdExpediente
            If m_iIdExpediente > 0 Then oGrid(e.RowIndex, Columnas.Documento_Codigo + 1).Text = m_oForm.ExpedienteCodigo
            If oGrid(e.RowIndex, Columnas.Fecha_marcado + 1).Text = "" Then
                oGrid(e.RowIndex, Columnas.Fecha_marcado + 1).CellValue = Now
            End If
            If oGrid(e.RowIndex, Columnas.id_Estado + 1).Text = "" Then
                oGrid(e.RowIndex, Columnas.id_Estado + 1).CellValue = iTiposEstadosResincronizacion.Pendiente
            End If

            oGrid = Nothing
        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns True as soon as any expediente and document pair occurs more than once in the table,
    ''' e.g. two rows with expediente 15 and document 3 make Select return 2.
    ''' </summary>
    Private Function CompruebaDocumentosRepetidos() As Boolean
        Dim sIddocumentoAux As String
        Dim sIdExpedienteAux As String
        Dim i As Integer
        Dim bAux As Boolean
        Try
            Dim oGrid As WinDataGrid

            oGrid = m_oForm.GridDocumentosReSincronizar

            For i = 0 To oGrid.Binder.RecordCount - 1

                ' Grid row i + 1 holds record i, because row 0 is the header.
                sIdExpedienteAux = oGrid(i + 1, Columnas.id_Expediente + 1).Text
                sIddocumentoAux = oGrid(i + 1, Columnas.id_Documento + 1).Text
                'Comprobamos que el registro no existe.

                If m_dSetDocumentosReSincronizar.Tables("DocumentosReSincronizar").Select("id_expediente=" & sIdExpedienteAux & " And id_documento = " & sIddocumentoAux & "").GetLength(0) > 1 Then
                    bAux = True
                    Exit For
                End If
            Next

            oGrid = Nothing
        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bAux
    End Function

    ''' <summary>
    ''' Returns False at the first row that has a negative expediente id and an empty colegiado,
    ''' e.g. expediente -4 with no colegiado, which stops the save; rows with a zero or positive id
    ''' always pass.
    ''' </summary>
    Private Function CompruebaSiIndicaColegiadoSiExpedienteNegativo() As Boolean
        Dim sIddocumentoAux As String
        Dim sIdcolegiadoAux As String
        Dim i As Integer
        Dim bAux As Boolean
        Try
            bAux = True
            Dim oGrid As WinDataGrid

            oGrid = m_oForm.GridDocumentosReSincronizar

            For i = 0 To oGrid.Binder.RecordCount - 1

                ' Despite its name, this variable holds the text of the expediente column; CDbl is
                ' used so that a negative value such as "-4" is compared as a number.
                sIddocumentoAux = oGrid(i + 1, Columnas.id_Expediente + 1).Text
                sIdcolegiadoAux = oGrid(i + 1, Columnas.id_colegiado + 1).Text
                'los documentos resincronizados pueden ser historicos o nnuevos

                If CDbl(sIddocumentoAux) < 0 And sIdcolegiadoAux = "" Then
                    'solo podemos perminir docuemntos historicos en expeidentes, actuciones o ctos digitales si tenemos los colegiados que entregaron el documento
                    bAux = False
                    Exit For
                End If
            Next

            oGrid = Nothing
        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bAux
    End Function

    ''' <summary>
    ''' Returns True at the first modified or deleted row whose document id is missing from the
    ''' Documentos table; added and unchanged rows are not examined.
    ''' </summary>
    Private Function CompruebaDocumentosEliminados() As Boolean
        Dim i As Integer
        Dim bAux As Boolean
        Dim oRow As DataRow
        Try

            For i = 0 To m_dSetDocumentosReSincronizar.Tables("DocumentosResincronizar").Rows.Count - 1
                oRow = m_dSetDocumentosReSincronizar.Tables("DocumentosResincronizar").Rows(i)
                If oRow.RowState = DataRowState.Modified Then
                    If m_dSetDocumentosReSincronizar.Tables("Documentos").Select("id_documento=" & oRow("id_Documento")).GetLength(0) = 0 Then
                        bAux = True
                        Exit For
                    End If
                Else
                    If oRow.RowState = DataRowState.Deleted Then
                        ' A deleted row's current values cannot be read in ADO.NET, so the id is
                        ' taken from its Original version.
                        If m_dSetDocumentosReSincronizar.Tables("Documentos").Select("id_documento=" & oRow("id_Documento", DataRowVersion.Original)).GetLength(0) = 0 Then
                            bAux = True
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bAux
    End Function
    ''' <summary>
    ''' Returns True when a modified row's current state, or a deleted row's original state, is
    ''' anything other than Pendiente; added rows always pass.
    ''' </summary>
    Private Function CompruebaDocumentosNoPendientesModificados() As Boolean
        Dim i As Integer
        Dim bAux As Boolean
        Dim oRow As DataRow
        Try

            For i = 0 To m_dSetDocumentosReSincronizar.Tables("DocumentosResincronizar").Rows.Count - 1
                oRow = m_dSetDocumentosReSincronizar.Tables("DocumentosResincronizar").Rows(i)
                If oRow.RowState = DataRowState.Modified Then
                    ' Because rows re-marked by RemarcarParaSincronizar now hold Pendiente as
                    ' their current value, they pass this check even if they started in another
                    ' state.
                    If oRow(Columnas.id_Estado) <> iTiposEstadosResincronizacion.Pendiente Then
                        bAux = True
                        Exit For
                    End If
                Else
                    If oRow.RowState = DataRowState.Deleted Then
                        If oRow(Columnas.id_Estado, DataRowVersion.Original) <> iTiposEstadosResincronizacion.Pendiente Then
                            bAux = True
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch oExcepcion As LogSavedException
            Throw oExcepcion
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return bAux
    End Function
#End Region

#Region " RemarcarParaSincronizar "
    ''' <summary>
    ''' Resets to Pendiente, with the current time, every table row that matches the selected grid
    ''' row's expediente and document; nothing is sent until the user saves.
    ''' </summary>
    Friend Sub RemarcarParaSincronizar()
        Try
            Dim i As Integer
            Dim sIddocumentoAux As String
            Dim sIdexpedienteAux As String

            Dim oRow() As DataRow
            Dim oGrid As WinDataGrid
            oGrid = m_oForm.GridDocumentosReSincronizar

            If oGrid.Binder.RecordCount > 0 Then
                ' A current row of -1 (no selection) or 0 (the header) is replaced by the first
                ' data row, so the action always has a row to work on when records exist.
                If oGrid.CurrentCell.RowIndex = -1 Or oGrid.CurrentCell.RowIndex = 0 Then
                    oGrid.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If
                sIddocumentoAux = oGrid(oGrid.CurrentCell.RowIndex, Columnas.id_Documento + 1).Text
                sIdexpedienteAux = oGrid(oGrid.CurrentCell.RowIndex, Columnas.id_Expediente + 1).Text
                ' Both ids must be present, because they are built into the Select filter text.
                If sIdexpedienteAux <> "" And sIddocumentoAux <> "" Then
                    oRow = m_dSetDocumentosReSincronizar.Tables("DocumentosResincronizar").Select("id_expediente=" & sIdexpedienteAux & " And id_documento= " & sIddocumentoAux)
                    For i = 0 To oRow.GetLength(0) - 1
                        oRow(i)(Columnas.id_Estado) = CInt(iTiposEstadosResincronizacion.Pendiente)
                        oRow(i)(Columnas.Fecha_marcado) = Now 'colocamos la fecha y hora de grabacion 
                    Next
                End If
            End If
            oGrid = Nothing

        Catch oExcepcion As LogSavedException
            ' Unlike most methods here, errors are shown to the user rather than rethrown, so the
            ' form stays open.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcepcion.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " ClonarFirmasExistentes "
    ''' <summary>
    ''' Asks the service to copy signatures for the selected expediente and document, passing both
    ''' ids as grid text; it shows a message when the grid has no records.
    ''' </summary>
    Friend Sub ClonarFirmasExistentes()

        Dim iddocumentoAux As String
        Dim idexpedienteAux As String
        Dim i As Integer
        Dim oDocumento As Documento

        Try

            Dim oGrid As WinDataGrid
            oGrid = m_oForm.GridDocumentosReSincronizar

            If oGrid.Binder.RecordCount > 0 Then
                ' Uses the same fallback to the first data row as RemarcarParaSincronizar.
                If oGrid.CurrentCell.RowIndex = -1 Or oGrid.CurrentCell.RowIndex = 0 Then
                    oGrid.CurrentCell.SetCurrentCellNoActivate(1, 0)
                End If
                Try
                    iddocumentoAux = oGrid(oGrid.CurrentCell.RowIndex, Columnas.id_Documento + 1).Text
                    idexpedienteAux = oGrid(oGrid.CurrentCell.RowIndex, Columnas.id_Expediente + 1).Text
                Catch ex As Exception
                    WinMsgForm.ShowMsg("selecciona un documento en grid")

                End Try
                If idexpedienteAux <> "" And iddocumentoAux <> "" Then
                    oDocumento = New Documento
                    oDocumento.ClonarFirmasEnDocumentoDeUltimaEntregaCerradaEnEntregaAbierta(idexpedienteAux, iddocumentoAux)

                End If
            Else
                WinMsgForm.ShowMsg("selecciona un documento en grid")
            End If
            oGrid = Nothing
        Catch oExcepcion As LogSavedException
            ' Errors are shown rather than rethrown, as in RemarcarParaSincronizar.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcepcion.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region


End Class
