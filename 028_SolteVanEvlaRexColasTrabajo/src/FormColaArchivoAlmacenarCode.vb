' Drives a form that lists the documents waiting in a workflow queue, lets the user tick them, and
' records a new workflow state for each ticked one. Load and the refresh methods fetch the queue
' from Documento for the form's process, delegation code and entry-date range, append an Int16
' selection column, and bind the first table to GridColaRetirado. Checkbox edits in the grid pass
' through a propagation step that ticks related rows sharing the same id_expediente; two mode
' flags set by header clicks decide which rows count as related. m_bLanzarEvento switches that
' step off during reloads and bulk edits. The form passed to the constructor is the shared state
' that every member reads and updates.
Imports Generic
Imports Generic.Log
Imports Generic.Resources
Imports Generic.ServiceComponents


Imports Gui
Imports Gui.Forms

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Arquitectos

Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.RegistroDocumental


Public Class FormColaArchivoAlmacenarCode

       ''' <summary>
       ''' Icon resource names; the values of the Imagenes enum below are positions in this array
       ''' (0, 1, 2).
       ''' </summary>
       Private oArrayRecursosImagenes() As String = {"imgCheckGrid", "ImgIconoVacio", "ImgIconoIncidenciaMarcadaRetiene"}
       Private Enum Imagenes As Integer
           Marcado = 0
           Vacio = 1
           Marcado2 = 2
       End Enum

       'DataSets
       Private m_dSetTipos As New DataSet
       Private m_frmMeFormColaArchivoAlmacenar As FormColaArchivoAlmacenar
       Private m_dSetColaArchivoAlmacenar As DataSet
       Private m_dSetInfo As DataSet

       ''' <summary>
       ''' Gate for GridColaRetirado_CurrentCellChanged: set to False around any code that rebinds
       ''' or writes cells, so those changes do not start checkbox propagation, and set back to True
       ''' afterwards.
       ''' </summary>
       Private m_bLanzarEvento As Boolean
       ''' <summary>
       ''' Propagation mode: when True, ticking a row also ticks rows with the same id_expediente
       ''' and the same fecha_entrada text. It is checked before the mode below, so it wins if both
       ''' are True.
       ''' </summary>
       Private m_bSelecciónSolidariaDocsExpFechaEntrada As Boolean
       ''' <summary>
       ''' Propagation mode: when True, and the mode above is False, ticking a row also ticks every
       ''' row with the same id_expediente.
       ''' </summary>
       Private m_bSelecciónSolidariaDocsExp As Boolean

       ''' <summary>
       ''' Field positions in the queue table returned by Documento. The service must return exactly
       ''' the first eight fields in this order, because AñadirColumnaSeleccion appends the ninth,
       ''' seleccion, at the end. The grid shows each field one column to the right, since grid
       ''' column 0 is the row header; this is why grid accesses add 1.
       ''' </summary>
       Private Enum Columnas As Integer
           id_expediente = 0
           id_documento = 1
           documento_codigo = 2
           documento_titulo = 3
           fecha_entrada = 4
           fecha_visado = 5
           nombre_usuario = 6
           delegacion_entrega = 7
           seleccion = 8
       End Enum

       Private m_sRutaCarpetaTemp As String

       ''' <summary>
       ''' Raised with a window to open; IraDocumento passes a new FormDocumentos and True.
       ''' </summary>
       Public Event FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean)

       ''' <summary>
       ''' Keeps the form so that every later member reads its pickers, process and state fields and
       ''' drives its grid. The catch pair used throughout passes an already logged
       ''' LogSavedException through unchanged, and logs any other exception remotely before
       ''' replacing it with LogSavedException.
       ''' </summary>
       Public Sub New(ByRef frmFormColaArchivoAlmacenar As FormColaArchivoAlmacenar)
           Try
               m_frmMeFormColaArchivoAlmacenar = frmFormColaArchivoAlmacenar

           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc)
               Throw New LogSavedException
           End Try
       End Sub

       ''' <summary>
       ''' Order matters here: the delegation lookup must be filled before Configura_Columnas_Grid
       ''' uses it as the combo source, and the date pickers must be set before
       ''' CargarDataSetColaArchivoAlmacenar reads them as the query range.
       ''' </summary>
       Friend Sub FormColaArchivoAlmacenar_Load()
           Dim dFechaI As DateTime
           Dim dFechaII As DateTime


           Try
               m_frmMeFormColaArchivoAlmacenar.TextoBoxRegistros.Text = ""

               'Rellenamos el ComboBox de tipos de delegaciones
               RellenarComboDelegaciones()
               m_frmMeFormColaArchivoAlmacenar.TextoBoxRegistros.ChangeDisplayMode(DisplayModes.View)

               ' The process decides how far back the default range starts: six months before now
               ' for Archivo_ArchivarDocOriginal, or a fixed start date for
               ' Almacen_Colegio_para_archivar. Any other process leaves dFechaI at the default
               ' DateTime value.
               If m_frmMeFormColaArchivoAlmacenar.m_iProceso = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Archivo_ArchivarDocOriginal Then
                   dFechaII = Now
                   dFechaI = dFechaII.AddMonths(-6)
               ElseIf m_frmMeFormColaArchivoAlmacenar.m_iProceso = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Almacen_Colegio_para_archivar Then
                   dFechaI = "01/01/2004"
               End If
               'Inicializamos las fechas a mostrar
               m_frmMeFormColaArchivoAlmacenar.WinDateTimePickerFechaEntradaI.Checked = True
               m_frmMeFormColaArchivoAlmacenar.WinDateTimePickerFechaEntradaI.Value = dFechaI
               'Se supone que las fechas van desde FechaI hasta el día de hoy
               m_frmMeFormColaArchivoAlmacenar.WinDateTimePickerFechaEntradaII.Value = Now

               CargarDataSetColaArchivoAlmacenar()
               Configura_Columnas_Grid()

               ' Events are only enabled after binding, so the CurrentCellChanged calls caused by
               ' the initial bind do not run propagation. The default mode is expediente plus
               ' entry date.
               m_bLanzarEvento = True
               m_bSelecciónSolidariaDocsExpFechaEntrada = True
               m_bSelecciónSolidariaDocsExp = False

               'Actualizamos el texbox para que muestre el número de registros 
               m_frmMeFormColaArchivoAlmacenar.TextoBoxRegistros.Text = CStr(m_frmMeFormColaArchivoAlmacenar.GridColaRetirado.Binder.RecordCount)

           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc)
               Throw New LogSavedException
           End Try
       End Sub

       ''' <summary>
       ''' Fills m_dSetTipos with the TIPOS_DELEGACIONES_FISICAS table through the client cache.
       ''' Configura_Columnas_Grid later reads its id_entidad_delegacion and codigo_delegacion
       ''' columns.
       ''' </summary>
       Private Sub RellenarComboDelegaciones()
           Dim objCacheCliente As CacheBDCliente

           Try
               objCacheCliente = New CacheBDCliente
               objCacheCliente.DameTablaSelect(m_dSetTipos, "TIPOS_DELEGACIONES_FISICAS", EvlaRex.RegistroDocumental.Utilidades.sQueryIdDelegacionesFisicas())

           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc)
               Throw New LogSavedException
           Finally
               objCacheCliente = Nothing
           End Try
       End Sub

       ''' <summary>
       ''' Reloads the queue with the current picker values and rebinds the grid, which drops all
       ''' ticks because the dataset is replaced. The propagation mode goes back to expediente plus
       ''' entry date, and the record count box is updated afterwards. The DocsExp flag is not reset
       ''' here.
       ''' </summary>
       Friend Sub Refrescar()
           Try
               m_frmMeFormColaArchivoAlmacenar.TextoBoxRegistros.Text = ""
               m_bLanzarEvento = False
               CargarDataSetColaArchivoAlmacenar()
               Configura_Columnas_Grid()
               m_bSelecciónSolidariaDocsExpFechaEntrada = True
               m_bLanzarEvento = True
               m_frmMeFormColaArchivoAlmacenar.TextoBoxRegistros.Text = CStr(m_frmMeFormColaArchivoAlmacenar.GridColaRetirado.Binder.RecordCount)

           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc)
               Throw New LogSavedException
           Finally
               m_frmMeFormColaArchivoAlmacenar.Cursor = Cursors.Default
           End Try
       End Sub
       ''' <summary>
       ''' Does the same reload as Refrescar, but shows a wait cursor and pumps pending messages
       ''' between steps so the form can repaint during the query. It leaves the record count box as
       ''' it was.
       ''' </summary>
       Friend Sub RefrescarGrid()
           Try
               m_frmMeFormColaArchivoAlmacenar.Cursor = Cursors.WaitCursor
               m_bLanzarEvento = False
               System.Windows.Forms.Application.DoEvents()
               CargarDataSetColaArchivoAlmacenar()
               System.Windows.Forms.Application.DoEvents()
               Configura_Columnas_Grid()
               m_bSelecciónSolidariaDocsExpFechaEntrada = True
               m_bLanzarEvento = True
           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc)
               Throw New LogSavedException
           Finally
               m_frmMeFormColaArchivoAlmacenar.Cursor = Cursors.Default
           End Try
       End Sub

       ''' <summary>
       ''' Opens the current row's document. If there is no current row (-1) or the header row is
       ''' current (0), the cursor first moves to row 1 without activating a cell, so the reads
       ''' below always hit a data row. It does nothing on an empty grid. Errors are shown to the
       ''' user here instead of being rethrown.
       ''' </summary>
       Friend Sub IraDocumento()
           Dim iIdExpediente As Integer
           Dim iIdDocumento As Integer
           Dim objForm As FormDocumentos
           Dim oWinDataGrid As WinDataGrid
           Dim oExc1 As LogSavedException
           Dim oExc2 As Exception

           Try
               oWinDataGrid = m_frmMeFormColaArchivoAlmacenar.GridColaRetirado
               If oWinDataGrid.Binder.RecordCount > 0 Then
                   If oWinDataGrid.CurrentCell.RowIndex = -1 Or oWinDataGrid.CurrentCell.RowIndex = 0 Then
                       oWinDataGrid.CurrentCell.SetCurrentCellNoActivate(1, 0)
                   End If

                   ' Reads grid column 2 into iIdExpediente and grid column 1 into iIdDocumento,
                   ' then passes them to FormDocumentos in the order (documento, expediente).
                   iIdExpediente = oWinDataGrid(oWinDataGrid.CurrentCell.RowIndex, 2).CellValue
                   iIdDocumento = oWinDataGrid(oWinDataGrid.CurrentCell.RowIndex, 1).CellValue
                   objForm = New FormDocumentos(iIdDocumento, iIdExpediente)
                   RaiseEvent FormShow(objForm, True)
               End If
               oWinDataGrid = Nothing

           Catch oExc1
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oExc1.Message)

           Catch oExc2
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)

           End Try
       End Sub


       ''' <summary>
       ''' Binds the queue table and lays out its columns. BeginUpdate/EndUpdate and
       ''' SuspendLayout/ResumeLayout batch the work into a single repaint. SetColumnCellType and
       ''' Binder.InternalColumns take field positions, while Model.ColWidths and SetColHidden take
       ''' grid positions, which is why only the latter add 1.
       ''' </summary>
       Private Sub Configura_Columnas_Grid()

           Try
               With m_frmMeFormColaArchivoAlmacenar.GridColaRetirado
                   .SuspendLayout()
                   .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                   .EnableAddNew = False
                   .EnableEdit = True
                   .EnableRemove = False

                   m_frmMeFormColaArchivoAlmacenar.GridColaRetirado.Bind(m_dSetColaArchivoAlmacenar.Tables(0))
                   m_frmMeFormColaArchivoAlmacenar.GridColaRetirado.ChangeDisplayMode(DisplayModes.Edit)

                   .SetColumnCellType(Columnas.id_expediente, WinDataGrid.CellTypes.TextBox)
                   .SetColumnCellType(Columnas.id_documento, WinDataGrid.CellTypes.TextBox)
                   .SetColumnCellType(Columnas.documento_codigo, WinDataGrid.CellTypes.TextBox)
                   .SetColumnCellType(Columnas.documento_titulo, WinDataGrid.CellTypes.TextBox)
                   .SetColumnCellType(Columnas.fecha_entrada, WinDataGrid.CellTypes.TextBox)
                   .SetColumnCellType(Columnas.seleccion, WinDataGrid.CellTypes.CheckBox)
                   ' A width of 0 keeps the two id columns out of sight while their values stay
                   ' available to IraDocumento and to propagation.
                   .Model.ColWidths(Columnas.id_expediente + 1) = 0
                   .Model.ColWidths(Columnas.id_documento + 1) = 0
                   .Model.ColWidths(Columnas.documento_codigo + 1) = 95
                   .Model.ColWidths(Columnas.documento_titulo + 1) = 400
                   .Model.ColWidths(Columnas.fecha_entrada + 1) = 75
                   .Model.ColWidths(Columnas.fecha_visado + 1) = 75
                   .Model.ColWidths(Columnas.id_documento + 1) = 30

                   .Model.ColWidths(Columnas.seleccion) = 30

                   ' The delegation field becomes a combo that stores id_entidad_delegacion and
                   ' shows codigo_delegacion from the lookup filled by RellenarComboDelegaciones.
                   .SetColumnCellType(Columnas.delegacion_entrega, WinDataGrid.CellTypes.ComboBox)

                   .Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.DataSource = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS")
                   .Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.ValueMember = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS").Columns("id_entidad_delegacion").ColumnName
                   .Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.DisplayMember = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS").Columns("codigo_delegacion").ColumnName

                   .Model.ColWidths(Columnas.seleccion + 1) = 20

                   'Ocultamos columnas
                   .SetColHidden(Columnas.id_expediente + 1, Columnas.id_documento + 1, True)
                   .SetColHidden(Columnas.delegacion_entrega, Columnas.delegacion_entrega, True)


                   'Hacemos que no aparezca la mano al pasar el ratón por la primera columna
                   .ShowHandCursor = False


                   .EndUpdate(True)
                   .ResumeLayout()
               End With
           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           End Try
       End Sub

       ''' <summary>
       ''' Only acts when events are enabled, a propagation mode is active, and the current cell
       ''' sits in the checkbox grid column (seleccion + 1 = 9). ConfirmChanges commits the checkbox
       ''' value to the cell before CompruebaDocumentosSolidariosSeleccion reads that row's tick.
       ''' </summary>
       Friend Sub GridColaRetirado_CurrentCellChanged()
           Dim iColIndex As Integer
           Dim iRowIndex As Integer
           Dim objCurrenCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell


           Try
               objCurrenCell = m_frmMeFormColaArchivoAlmacenar.GridColaRetirado.CurrentCell

               'Comprobamos si se puede actualizar la seleccion :
               ' - No se lanzan eventos 
               ' - Se debe haber marcado el documento por la columna de fecha d evisado
               '   y/o se ha marcado el documento por la selección solidaria
               If m_bLanzarEvento And (m_bSelecciónSolidariaDocsExpFechaEntrada Or m_bSelecciónSolidariaDocsExp) Then
                   iColIndex = objCurrenCell.ColIndex

                   If iColIndex = Columnas.seleccion + 1 Then
                       'Confirmamos los cambios 
                       m_frmMeFormColaArchivoAlmacenar.GridColaRetirado.CurrentCell.ConfirmChanges()
                       iRowIndex = objCurrenCell.RowIndex

                       'Vemos si hay que marcar como sleccionados a otros documentos solidarios
                       'con el que se ha marcado o desmarcado
                       CompruebaDocumentosSolidariosSeleccion(iRowIndex)
                   End If
               End If

           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           End Try
       End Sub

       ''' <summary>
       ''' Only header clicks (row 0) matter. Each branch picks a propagation mode and then unticks
       ''' every row, so ticks made under one mode never carry over into another. The header at grid
       ''' column 5 (the Columnas.fecha_visado value) shows fecha_entrada and selects expediente
       ''' plus entry date. Grid column 3 selects expediente only. Any other header turns
       ''' propagation off.
       ''' </summary>
       Friend Sub GridColaRetirado_Cellclick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
           Try
               If e.RowIndex = 0 Then
                   If e.ColIndex = Columnas.fecha_visado Then
                       'Se ha hecho click en el encabezado de la columna de fecha de visado 
                       'luego es el criterio de selección principal
                       m_bSelecciónSolidariaDocsExpFechaEntrada = True
                       m_bSelecciónSolidariaDocsExp = False
                       SeleccionarDocumentos(0)
                   ElseIf e.ColIndex = Columnas.documento_titulo Then
                       'Se ha hecho click en el encabezado de la columna de documento_titulo
                       'luego es el criterio de selección principal
                       m_bSelecciónSolidariaDocsExp = True
                       m_bSelecciónSolidariaDocsExpFechaEntrada = False
                       SeleccionarDocumentos(0)
                   Else
                       m_bSelecciónSolidariaDocsExpFechaEntrada = False
                       m_bSelecciónSolidariaDocsExp = False
                       SeleccionarDocumentos(0)
                   End If
               End If
           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           End Try
       End Sub


       ''' <summary>
       ''' Records the form's m_iEstado as the new workflow state of one document, passing the
       ''' connected user.
       ''' </summary>
       Friend Sub InsertarEstado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
           Dim objDoc As Documento

           Try
               objDoc = New Documento
               objDoc.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, m_frmMeFormColaArchivoAlmacenar.m_iEstado, New String() {EstadoDeUsuario.UsuarioConectado})

           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           Finally
               objDoc = Nothing
           End Try
       End Sub


       ''' <summary>
       ''' For each row whose selection value is 1, it writes the new state and marks the row
       ''' deleted. The single AcceptChanges at the end then removes all marked rows at once, so the
       ''' grid only loses the archived rows after the whole loop has finished.
       ''' </summary>
       Friend Sub InsertarEstado()
           Dim iCounter As Integer
           Dim iIdExpediente As Integer
           Dim iIdDocumento As Integer

           Try
               For iCounter = 0 To m_dSetColaArchivoAlmacenar.Tables(0).Rows.Count - 1
                   If m_dSetColaArchivoAlmacenar.Tables(0).Rows(iCounter).Item(Columnas.seleccion) = 1 Then
                       iIdExpediente = m_dSetColaArchivoAlmacenar.Tables(0).Rows(iCounter).Item(Columnas.id_expediente)
                       iIdDocumento = m_dSetColaArchivoAlmacenar.Tables(0).Rows(iCounter).Item(Columnas.id_documento)
                       InsertarEstado(iIdExpediente, iIdDocumento)
                       'Quitamos el Documento que hemos marcado, ya que se ha archivado 
                       m_dSetColaArchivoAlmacenar.Tables(0).Rows(iCounter).Delete()
                   End If
               Next
               'Actualizamos
               m_dSetColaArchivoAlmacenar.AcceptChanges()

           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           End Try
       End Sub


       ''' <summary>
       ''' Builds a three-column table holding the id_expediente, id_documento and documento_codigo
       ''' of every row ticked with 1. Columns added by name only are of type String. If nothing is
       ''' ticked, the table is empty.
       ''' </summary>
       Private Function GetDocumentosSeleccionados() As DataTable
           Dim oTablaDocumentos As DataTable
           Dim iCounter As Integer

           Try

               oTablaDocumentos = New DataTable("Documentos")
               oTablaDocumentos.Columns.Add("Id_Expediente")
               oTablaDocumentos.Columns.Add("Id_Documento")
               oTablaDocumentos.Columns.Add("Documento_Codigo")

               For iCounter = 0 To m_dSetColaArchivoAlmacenar.Tables(0).Rows.Count - 1
                   If m_dSetColaArchivoAlmacenar.Tables(0).Rows(iCounter).Item(Columnas.seleccion) = 1 Then
                       oTablaDocumentos.Rows.Add(New Object() {m_dSetColaArchivoAlmacenar.Tables(0).Rows(iCounter).Item(Columnas.id_expediente), _
                                          m_dSetColaArchivoAlmacenar.Tables(0).Rows(iCounter).Item(Columnas.id_documento), _
                                          m_dSetColaArchivoAlmacenar.Tables(0).Rows(iCounter).Item(Columnas.documento_codigo)})
                   End If
               Next
               Return oTablaDocumentos

           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           End Try
       End Function


       ''' <summary>
       ''' Sets the same selection value on every row and skips rows marked deleted, because writing
       ''' to a deleted DataRow throws. Events are disabled while the loop runs so these writes
       ''' start no propagation. Errors are shown to the user instead of being rethrown.
       ''' </summary>
       Friend Sub SeleccionarDocumentos(ByVal iValorSeleccion As Integer)
           Dim iCounter As Integer

           Try
               m_bLanzarEvento = False

               If Not IsNothing(m_dSetColaArchivoAlmacenar) Then
                   For iCounter = 0 To m_dSetColaArchivoAlmacenar.Tables(0).Rows.Count - 1
                       If (Not m_dSetColaArchivoAlmacenar.Tables(0).Rows(iCounter).RowState = DataRowState.Deleted) Then _
                           m_dSetColaArchivoAlmacenar.Tables(0).Rows(iCounter).Item(Columnas.seleccion) = iValorSeleccion
                   Next
               End If
               m_bLanzarEvento = True

           Catch oExc As LogSavedException
               WinMsgForm.ShowError(ResourcesPool.DefaultError, oExc.Message)
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               WinMsgForm.ShowError(ResourcesPool.DefaultError)
           End Try
       End Sub

       ''' <summary>
       ''' Asks for a colegiado number of at most five characters and narrows the queue to that
       ''' colegiado's documents. If the dialog is cancelled or the text is not numeric, the table
       ''' is left unchanged; in the non-numeric case a message is shown. In every case the grid is
       ''' suspended and resumed and the flags are restored in Finally.
       ''' </summary>
       Friend Sub SeleccionarDocumentosDeColegiado()
           Dim objFormInputBox As New FormInputBox
           Dim sNumeroColegiado As String
           Dim bContinuar As Boolean
           Dim objDoc As Documento
           Dim tablaDocumentosColegiado As DataTable
           Dim tableDocumentosColaArchivoAlmacena As DataTable
           Dim iCount As Integer
           Dim bEnActualizacion As Boolean

           Try
               m_bLanzarEvento = False
               objFormInputBox.StartPosition = FormStartPosition.CenterParent
               objFormInputBox.QuestionText = ResourcesPool.GetString("TextIndicarNumeroColegiado")
               objFormInputBox.MaxLength = 5
               objFormInputBox.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
               objFormInputBox.Text = ResourcesPool.GetString("TextColegiado")

               'Si se ha pulsado sobre el PASO se busca en el GRID el Colegiado 
               If objFormInputBox.ShowDialog = Windows.Forms.DialogResult.OK Then
                   sNumeroColegiado = objFormInputBox.Respuesta
                   bContinuar = True
               End If

               'REFRESCAMOS EL GRID DE RECIBIDOS ----
               m_frmMeFormColaArchivoAlmacenar.Cursor = Cursors.WaitCursor
               m_frmMeFormColaArchivoAlmacenar.Refresh()
               m_frmMeFormColaArchivoAlmacenar.GridColaRetirado.SuspendLayout()
               m_frmMeFormColaArchivoAlmacenar.GridColaRetirado.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
               ' Records that BeginUpdate has run, so Finally only calls EndUpdate and
               ' ResumeLayout when the matching begin calls actually happened.
               bEnActualizacion = True

               If bContinuar Then
                   If IsNumeric(sNumeroColegiado) Then
                       If m_dSetColaArchivoAlmacenar.Tables(0).Rows.Count > 0 Then
                           objDoc = New Documento
                           ' The service receives the whole current queue table and the number. A
                           ' copy of its DocumentosColegiado table is kept for the lookups below.
                           tablaDocumentosColegiado = objDoc.DameDocumentosDelColegiado(m_dSetColaArchivoAlmacenar.Tables(0), CInt(sNumeroColegiado)).Tables("DocumentosColegiado").Copy

                           tableDocumentosColaArchivoAlmacena = m_dSetColaArchivoAlmacenar.Tables(0)
                           If Not IsNothing(m_dSetColaArchivoAlmacenar) Then
                               For iCount = 0 To tableDocumentosColaArchivoAlmacena.Rows.Count - 1
                                   If Not tableDocumentosColaArchivoAlmacena.Rows(iCount).RowState = DataRowState.Deleted Then
                                       ' Keeps a row only if the filter "Id_Expediente=<id> And
                                       ' Id_documento=<id>" matches a row of the colegiado table.
                                       ' Example: queue rows (10,1), (10,2) and (11,5) with
                                       ' colegiado rows containing only (10,2) leave just (10,2),
                                       ' with its selection value set to 0.
                                       If tablaDocumentosColegiado.Select("Id_Expediente=" & tableDocumentosColaArchivoAlmacena.Rows(iCount).Item("id_Expediente") & " And Id_documento=" & tableDocumentosColaArchivoAlmacena.Rows(iCount).Item("id_documento")).GetLength(0) > 0 Then
                                           'Se marca el Documento
                                           tableDocumentosColaArchivoAlmacena.Rows(iCount).Item(Columnas.seleccion) = 0
                                       Else
                                           tableDocumentosColaArchivoAlmacena.Rows(iCount).Delete()
                                       End If
                                   End If
                               Next
                               ' Removes the rows marked deleted in one step, after the loop, so
                               ' the row indexes stay valid while the loop runs.
                               tableDocumentosColaArchivoAlmacena.AcceptChanges()
                           End If
                           tableDocumentosColaArchivoAlmacena = Nothing
                       End If
                   Else
                       WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNumeroColegiadoIncorrecto"))
                   End If
               End If

           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           Finally
               objDoc = Nothing
               tablaDocumentosColegiado = Nothing
               If bEnActualizacion Then
                   m_frmMeFormColaArchivoAlmacenar.GridColaRetirado.EndUpdate(True)
                   m_frmMeFormColaArchivoAlmacenar.GridColaRetirado.ResumeLayout()
               End If
               m_bLanzarEvento = True
               objFormInputBox.Dispose()
               objFormInputBox = Nothing
               m_frmMeFormColaArchivoAlmacenar.Cursor = Cursors.Default
           End Try
       End Sub

       ''' <summary>
       ''' Replaces the whole queue dataset. The from picker supplies sFechaEntradaIMayor and the to
       ''' picker supplies sFechaEntradaIMenor, each as a short date string, or an empty string when
       ''' the picker is unchecked. The query is filtered by the form's process and by the connected
       ''' user's delegation code.
       ''' </summary>
       Private Sub CargarDataSetColaArchivoAlmacenar()
           Dim objDoc As Documento
           Dim sFechaEntradaIMenor As String
           Dim sFechaEntradaIMayor As String

           Try
               objDoc = New Documento
               sFechaEntradaIMayor = ""
               sFechaEntradaIMenor = ""

               If m_frmMeFormColaArchivoAlmacenar.WinDateTimePickerFechaEntradaI.Checked Then
                   sFechaEntradaIMayor = m_frmMeFormColaArchivoAlmacenar.WinDateTimePickerFechaEntradaI.Value.ToShortDateString()
               End If
               If m_frmMeFormColaArchivoAlmacenar.WinDateTimePickerFechaEntradaII.Checked Then
                   sFechaEntradaIMenor = m_frmMeFormColaArchivoAlmacenar.WinDateTimePickerFechaEntradaII.Value.ToShortDateString()
               End If

               m_dSetColaArchivoAlmacenar = objDoc.DameDocumentosEstadosWorkFlowInfo(m_frmMeFormColaArchivoAlmacenar.m_iProceso, New Number(EstadoDeUsuario.CodigoDelegacion), sFechaEntradaIMayor, sFechaEntradaIMenor)
               ' Must run right after every load, because grid binding and all selection code
               ' index the appended column by Columnas.seleccion.
               AñadirColumnaSeleccion()
           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           End Try
       End Sub

       Public Sub FormColaArchivoAlmacenar_Closed()
           Try
           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           End Try
       End Sub

       ''' <summary>
       ''' Appends the selection field as an Int16 column named with a single space, at position 8.
       ''' Rows that exist now are set to 0 (unticked), while rows added later take the DefaultValue
       ''' of 1.
       ''' </summary>
       Private Sub AñadirColumnaSeleccion()
           Dim iCounter As Integer

           Try
               'Añadimos una columnas tipo check
               m_dSetColaArchivoAlmacenar.Tables(0).Columns.Add(" ", Type.GetType("System.Int16"))
               m_dSetColaArchivoAlmacenar.Tables(0).Columns(" ").DefaultValue = 1
               'Inicializamos a desmarcado
               For iCounter = 0 To m_dSetColaArchivoAlmacenar.Tables(0).Rows.Count - 1
                   m_dSetColaArchivoAlmacenar.Tables(0).Rows(iCounter).Item(Columnas.seleccion) = 0
               Next
           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           End Try
       End Sub

       ''' <summary>
       ''' Copies the clicked row's tick to its related rows, and only when that tick is 1, so
       ''' unticking a row leaves its related rows as they are. Grid rows 1 to RecordCount are data
       ''' rows. Example in expediente plus entry date mode: rows with (expediente, date) values
       ''' (40,A), (40,A) and (40,B); ticking row 1 also ticks row 2 but not row 3. In
       ''' expediente-only mode, all three rows would be ticked.
       ''' </summary>
       Private Sub CompruebaDocumentosSolidariosSeleccion(ByVal iFilaSeleccionada As Integer)
           Dim iCounter As Integer
           Dim sTitulo As String
           Dim sCodigo As String
           Dim oWinDataGrid As WinDataGrid
           Dim bSeleccionado As Boolean

           Try ''Línea mantis 12701
               ' Events are turned off so that the cell writes in the loop do not re-enter through
               ' CurrentCellChanged.
               m_bLanzarEvento = False
               oWinDataGrid = m_frmMeFormColaArchivoAlmacenar.GridColaRetirado

               If oWinDataGrid.Item(iFilaSeleccionada, CInt(Columnas.seleccion) + 1).Text = 1 Then
                   sCodigo = oWinDataGrid.Item(iFilaSeleccionada, CInt(Columnas.id_expediente) + 1).Text
                   sTitulo = oWinDataGrid.Item(iFilaSeleccionada, CInt(Columnas.fecha_entrada) + 1).Text

                   ' A row without an expediente id has nothing to group by, so no other row is
                   ' touched.
                   If sCodigo <> "" Then
                       For iCounter = 1 To oWinDataGrid.Binder.RecordCount
                           If m_bSelecciónSolidariaDocsExpFechaEntrada = True Then
                               bSeleccionado = oWinDataGrid.Item(iCounter, CInt(Columnas.id_expediente) + 1).Text = sCodigo AndAlso oWinDataGrid.Item(iCounter, CInt(Columnas.fecha_entrada) + 1).Text = sTitulo
                               If bSeleccionado Then oWinDataGrid.Item(iCounter, CInt(Columnas.seleccion) + 1).Text = oWinDataGrid.Item(iFilaSeleccionada, CInt(Columnas.seleccion) + 1).Text
                               oWinDataGrid.CurrentCell.ConfirmChanges()
                           ElseIf m_bSelecciónSolidariaDocsExp = True Then
                               bSeleccionado = oWinDataGrid.Item(iCounter, CInt(Columnas.id_expediente) + 1).Text = sCodigo
                               If bSeleccionado Then oWinDataGrid.Item(iCounter, CInt(Columnas.seleccion) + 1).Text = oWinDataGrid.Item(iFilaSeleccionada, CInt(Columnas.seleccion) + 1).Text
                               oWinDataGrid.CurrentCell.ConfirmChanges()
                           End If
                       Next
                   End If
               End If
               oWinDataGrid = Nothing
               m_bLanzarEvento = True
           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           End Try
       End Sub

       ''' <summary>
       ''' Pressing Enter in the form's text box starts the colegiado search dialog.
       ''' </summary>
       Friend Sub TextBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
           Try
               If e.KeyCode = Keys.Enter Then
                   SeleccionarDocumentosDeColegiado()
               End If
           Catch oExc As LogSavedException
               Throw oExc
           Catch oExc2 As Exception
               Log.Client.LogClient.SaveErrorInRemoteLogFile(oExc2)
               Throw New LogSavedException
           Finally
           End Try
       End Sub
End Class
