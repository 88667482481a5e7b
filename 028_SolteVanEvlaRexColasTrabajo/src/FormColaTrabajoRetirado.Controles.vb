Imports Generic.Resources
Imports System.IO
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.GestionEconomica

Public Class FormColaTrabajoRetiradoCode

    ''' <summary>
    ''' Group and decimal separators come from the current culture. 1234.5 shows as 1,234.50 €
    ''' under an English culture and 1.234,50 € under a Spanish one.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00 €"
    ''' <summary>
    ''' Two-digit year and no time part, so values on the same day display alike. Propagation by
    ''' entry date depends on this.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_FECHA As String = "dd-MM-yy"
    ''' <summary>
    ''' Each value is the column's index in the data table. Grid column indexes are one higher
    ''' because grid column 0 is the row header, hence the "+ 1" wherever the grid is read by
    ''' column. Values 0 to 10 must match the column order returned by DameInfoColaRetirado.
    ''' Values 11 to 14 are the four columns AñadirColumnaSeleccion appends, in that order. A
    ''' change on either side shifts every lookup.
    ''' </summary>
    Private Enum Columnas
        id_expediente = 0
        id_documento = 1
        documento_codigo = 2
        documento_titulo = 3
        fecha_entrada = 4
        fecha_visado = 5
        aceptado = 6
        delegacion_entrega = 7
        importeinicial = 8
        facturado = 9
        satisfecho = 10
        aceptadoImagen = 11
        facturadoImagen = 12
        satisfechoImagen = 13
        seleccion = 14
    End Enum

    ''' <summary>
    ''' Values index oArrayRecursosImagenes, so the order here and in that array must match.
    ''' </summary>
    Private Enum Imagenes
        Marcado
        Vacio
        Marcado2
    End Enum

    'Delegados y eventos
    Public Delegate Sub FormShowEventHandler(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' Evento que notifica al formulario principal que deben lanzarle
    ''' un formulario como hijo suyo
    ''' </summary>
    ''' <remarks></remarks>
    Public Event FormShow As FormShowEventHandler

    ''' <summary>
    ''' Resource names in Imagenes order.
    ''' </summary>
    Private oArrayRecursosImagenes() As String = {"imgCheckGrid", "ImgIconoVacio", "ImgIconoIncidenciaMarcadaRetiene"}

    Private m_frmMeFormColaTrabajoRetirado As FormColaTrabajoRetirado
    Private m_dSetColaTrabajoRetirado As DataSet
    Private m_dSetInfo As DataSet
    ''' <summary>
    ''' Gate for GridColaRetirado_CurrentCellChanged. It is set to False while this class writes
    ''' selection values itself, so those writes do not set off propagation again. It only
    ''' becomes True once the grid is bound.
    ''' </summary>
    Private m_bLanzarEvento As Boolean
    ''' <summary>
    ''' Propagation modes for the selection checkbox. This one copies a tick to rows with the
    ''' same id_expediente and the same displayed entry date; the next one copies by
    ''' id_expediente alone. Header clicks keep at most one of them True; with both False a tick
    ''' stays on its own row.
    ''' </summary>
    Private m_bSelecciónSolidariaDocsExpFechaEntrada As Boolean
    Private m_bSelecciónSolidariaDocsExp As Boolean
    Private m_sRutaCarpetaTemp As String
    Private m_dSetTipos As New DataSet

    ''' <summary>
    ''' The temporary folder is resolved once here from the CarpetaTemporales setting, relative
    ''' to the application folder. CrearPdfTemporalEImprimir creates it if it is missing.
    ''' </summary>
    Public Sub New(ByRef frmFormColaTrabajoretirado As FormColaTrabajoRetirado)
        Try
            m_frmMeFormColaTrabajoRetirado = frmFormColaTrabajoretirado

            m_sRutaCarpetaTemp = Path.Combine(Application.StartupPath, _
                                          Configuration.ConfigurationSettings.AppSettings.Get("CarpetaTemporales"))

        Catch ex As LogSavedException
            ' Shared error pattern. A LogSavedException has already been logged and is passed
            ' on as it is. Any other exception is logged once here and replaced by a
            ' LogSavedException, so callers further up do not log it again.
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Manejador del evento Load, se realizan todas las tareas 
    ''' necesarias para inicializar este formulario
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub FormColaTrabajoretirado_Load()
        ' Order matters. The delegation table must be loaded before Configura_Columnas_Grid
        ' binds it to the combo column. m_bLanzarEvento is only turned on after the grid is
        ' bound, so cell changes raised during binding are ignored.
        Try
            'Borramos el textbox de registros
            m_frmMeFormColaTrabajoRetirado.TextoBoxRegistros.Text = ""
            'Llenamos el combo de Delegaciones
            RellenarComboDelegaciones()
            'Mostramos las etiquetas del grid con el colores diferentes
            m_frmMeFormColaTrabajoRetirado.TextoBoxRegistros.ChangeDisplayMode(Gui.DisplayModes.EditSelection)
            'Ponemos la fecha ultimos dos meses
            Dim dFecha As DateTime = Now.AddMonths(-2)
            m_frmMeFormColaTrabajoRetirado.WinDateTimePickerFechaEntradaI.Checked = True
            ' Default range is from two months ago up to now. AddMonths keeps the time of day
            ' and clamps the day to the end of a shorter month.
            m_frmMeFormColaTrabajoRetirado.WinDateTimePickerFechaEntradaI.Value = dFecha
            m_frmMeFormColaTrabajoRetirado.WinDateTimePickerFechaEntradaII.Value = Now
            CargarDataSetColaTrabajoRetirado()
            Configura_Columnas_Grid()

            m_bLanzarEvento = True

            'Con esta variable sabemos que se ha marcado como seleccion un colegiado, por tanto se
            'comprueba que como es colegiado, si en la misma tabla hay mas documentos con el mismo 
            'identificador de colegiado se marcan como seleccionados
            m_bSelecciónSolidariaDocsExpFechaEntrada = True
            m_bSelecciónSolidariaDocsExp = False

            ' The record count shown is the number of rows bound to the grid.
            m_frmMeFormColaTrabajoRetirado.TextoBoxRegistros.Text = m_frmMeFormColaTrabajoRetirado.GridColaRetirado.Binder.RecordCount

            'Inicializamos la etiqueta satisfecho
            m_frmMeFormColaTrabajoRetirado.lblSatisfecho.Visible = False

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Rellena el combo-grid de las delegaciones
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RellenarComboDelegaciones()
        ' Fills m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS"), which
        ' Configura_Columnas_Grid uses as the data source of the delegation combo. The refresh
        ' methods reuse this table and do not reload it.
        Dim oCache As CacheBDCliente
        Try
            oCache = New CacheBDCliente
            oCache.DameTablaSelect(m_dSetTipos, "TIPOS_DELEGACIONES_FISICAS", SolteVan.EvlaRex.RegistroDocumental.Utilidades.sQueryIdDelegacionesFisicas)

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
            oCache = Nothing
        End Try
    End Sub

    '''<summary>
    ''' Método que refresca el sencillo
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Refrescar()
        ' Reloads the list with the current date filter. This drops any selection and any
        ' narrowing by member, and puts propagation back to the expediente and entry-date
        ' mode.
        Try
            'Borramos el textbox de registros
            m_frmMeFormColaTrabajoRetirado.TextoBoxRegistros.Text = ""
            m_bLanzarEvento = False
            CargarDataSetColaTrabajoRetirado()
            Configura_Columnas_Grid()

            'Con esta variable sabemos que se ha marcado como seleccion un colegiado, por tanto se
            'comprueba que como es colegiado, si en la misma tabla hay mas documentos con el mismo 
            'identificador de colegiado se marcan como seleccionados
            m_bSelecciónSolidariaDocsExpFechaEntrada = True

            m_bLanzarEvento = True

            m_frmMeFormColaTrabajoRetirado.TextoBoxRegistros.Text = m_frmMeFormColaTrabajoRetirado.GridColaRetirado.Binder.RecordCount

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
            ' The cursor is reset here even though this method never sets the wait cursor, so
            ' a caller may set it beforehand.
            m_frmMeFormColaTrabajoRetirado.Cursor = Cursors.Default
        End Try
    End Sub

    '''<summary>
    ''' Método que refresca el grid
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub RefrescarGrid()
        Try
            m_frmMeFormColaTrabajoRetirado.Cursor = Cursors.WaitCursor
            m_bLanzarEvento = False
            ' DoEvents lets the wait cursor and pending paints show before the load blocks the
            ' UI thread. With m_bLanzarEvento False, any cell change handled meanwhile does
            ' not propagate.
            Application.DoEvents()
            CargarDataSetColaTrabajoRetirado()
            Application.DoEvents()
            Configura_Columnas_Grid()
            'Con esta variable sabemos que se ha marcado como seleccion un colegiado, por tanto se
            'comprueba que como es colegiado, si en la misma tabla hay mas documentos con el mismo 
            'identificador de colegiado se marcan como seleccionados
            m_bSelecciónSolidariaDocsExpFechaEntrada = True
            m_bLanzarEvento = True

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
            m_frmMeFormColaTrabajoRetirado.Cursor = Cursors.Default
        End Try
    End Sub
    '''<summary>
    ''' Ir a los detalles del documento
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub IraDocumento()
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim oFormDocRegistro As SolteVan.EvlaRex.RegistroDocumental.FormDocumentos
        Try
            'Comprobamos que el grid tiene registros
            With m_frmMeFormColaTrabajoRetirado.GridColaRetirado
                ' With no records, nothing is opened.
                If .Binder.RecordCount > 0 Then
                    'Si esta en la cabecera cojemos la primera de la celda siguiente
                    If .CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0 Then
                        .CurrentCell.SetCurrentCellNoActivate(1, 0)
                    End If
                    iIdDocumento = .Item(.CurrentCell.RowIndex, Columnas.id_documento + 1).CellValue
                    iIdExpediente = .Item(.CurrentCell.RowIndex, Columnas.id_expediente + 1).CellValue

                    oFormDocRegistro = New SolteVan.EvlaRex.RegistroDocumental.FormDocumentos(iIdExpediente, iIdDocumento)

                    ' Asks the main form to open the document form as its child.
                    RaiseEvent FormShow(oFormDocRegistro, True)
                End If
            End With
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    '''<summary>
    ''' Configura las Columnas del Grid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Configura_Columnas_Grid()
        Try
            ' Runs after every load, because the grid is rebound to a new DataTable each time.
            ' SuspendLayout and BeginUpdate here are paired with EndUpdate and ResumeLayout at
            ' the end.
            With m_frmMeFormColaTrabajoRetirado.GridColaRetirado
                .SuspendLayout()
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                ' No se pueden añadir filas, sólo editarlas y eliminarlas
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                m_frmMeFormColaTrabajoRetirado.GridColaRetirado.Bind(m_dSetColaTrabajoRetirado.Tables(0))
                m_frmMeFormColaTrabajoRetirado.GridColaRetirado.ChangeDisplayMode(Gui.DisplayModes.Edit)

                .SetColumnCellType(Columnas.id_expediente, Gui.Forms.WinDataGrid.CellTypes.Static)

                'Configuramos las columnas del grid
                .SetColumnCellType(Columnas.id_documento, Gui.Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(Columnas.documento_codigo, Gui.Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(Columnas.documento_titulo, Gui.Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(Columnas.fecha_entrada, Gui.Forms.WinDataGrid.CellTypes.Static)
                'Ahora las columnas especiales, checkbox e imagen
                .SetColumnCellType(Columnas.aceptadoImagen, Gui.Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(Columnas.importeinicial, Gui.Forms.WinDataGrid.CellTypes.Static)
                .SetColumnCellType(Columnas.facturadoImagen, Gui.Forms.WinDataGrid.CellTypes.Static)

                'Columna marca de seleccion
                .SetColumnCellType(Columnas.seleccion, Gui.Forms.WinDataGrid.CellTypes.CheckBox)

                ' Ponemos anchos de columnas:
                .Model.ColWidths(Columnas.id_expediente + 1) = 0
                .Model.ColWidths(Columnas.id_documento + 1) = 0
                .Model.ColWidths(Columnas.documento_codigo + 1) = 95
                .Model.ColWidths(Columnas.documento_titulo + 1) = 300
                .Model.ColWidths(Columnas.fecha_entrada + 1) = 75
                .Model.ColWidths(Columnas.fecha_visado + 1) = 75
                .Model.ColWidths(Columnas.id_documento + 1) = 30
                .Model.ColWidths(Columnas.aceptadoImagen + 1) = 20
                .Model.ColWidths(Columnas.facturadoImagen + 1) = 20
                .Model.ColWidths(Columnas.satisfechoImagen + 1) = 20
                .Model.ColWidths(Columnas.importeinicial + 1) = 90
                .Model.ColWidths(Columnas.delegacion_entrega + 1) = 30
                .Model.ColWidths(Columnas.seleccion + 1) = 20

                'Formato monetario
                .Binder.InternalColumns(Columnas.importeinicial).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
                ' Formato de fechas
                .Binder.InternalColumns(Columnas.fecha_entrada).StyleInfo.Format = FORMATO_GRID_CELDA_FECHA
                ' Binder.InternalColumns is indexed by data-table column, so there is no + 1
                ' on these format lines.
                .Binder.InternalColumns(Columnas.fecha_visado).StyleInfo.Format = FORMATO_GRID_CELDA_FECHA

                'Añadimos el combogrid de delegaciones al grid
                '=====================================================================================================
                .SetColumnCellType(Columnas.delegacion_entrega, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
                ' The cell stores id_entidad_delegacion and displays codigo_delegacion from
                ' the delegation table.
                .Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.DataSource = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS")
                .Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.ValueMember = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS").Columns("id_entidad_delegacion").ColumnName
                .Binder.InternalColumns(Columnas.delegacion_entrega).StyleInfo.DisplayMember = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS").Columns("codigo_delegacion").ColumnName
                '=====================================================================================================

                ' Configuramos las columnas escondidas:
                .SetColHidden(Columnas.id_expediente + 1, Columnas.id_documento + 1, True)
                .SetColHidden(Columnas.delegacion_entrega, Columnas.delegacion_entrega, True)
                .SetColHidden(Columnas.facturado + 1, Columnas.facturado + 1, True)
                .SetColHidden(Columnas.satisfecho + 1, Columnas.satisfecho + 1, True)
                .SetColHidden(Columnas.satisfechoImagen + 1, Columnas.satisfechoImagen + 1, True)

                'No se ve el cursor de mano
                .ShowHandCursor = False
                ' EndUpdate(True) repaints the grid once with all the changes.
                .EndUpdate(True)
                .ResumeLayout()
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Si se selecciona un colegiado en una fila del grid, 
    ''' se comprueba si el resto de documentos son del mismo colegiado
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub GridColaRetirado_CurrentCellChanged()
        Dim iFilaSelect As Integer
        Try

            'Obtenemos la celda que tiene el foco
            Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = m_frmMeFormColaTrabajoRetirado.GridColaRetirado.CurrentCell

            'Obtenemos el numero de colegiado de la tabla que se busca en el dataset, 
            'para si no se ha marcado su visto bueno
            If m_bLanzarEvento = True And (m_bSelecciónSolidariaDocsExpFechaEntrada = True Or m_bSelecciónSolidariaDocsExp = True) Then
                ' Only the selection column triggers propagation. ConfirmChanges commits the
                ' checkbox edit to the cell first, so CompruebaDocumentosSolidariosSeleccion
                ' reads the new value rather than the old one.
                If oCurrentCell.ColIndex = Columnas.seleccion + 1 Then
                    m_frmMeFormColaTrabajoRetirado.GridColaRetirado.CurrentCell.ConfirmChanges()
                    iFilaSelect = oCurrentCell.RowIndex

                    CompruebaDocumentosSolidariosSeleccion(iFilaSelect)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Cuando se selecciona una cabecera se marcan a true 
    '''la variable que explica la seleccion solidaria
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub GridColaRetirado_Cellclick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try
            'Cuando clicken en la columna de la cabecera, se selecciona solidariamente 
            'si los numeros de colegiado son iguales
            If e.RowIndex = 0 Then
                ' Header clicks on row 0 pick the propagation mode and always clear every
                ' selection. The entry-date header means same expediente and same entry date.
                ' The code header means same expediente only. Any other header turns
                ' propagation off.
                If e.ColIndex = Columnas.fecha_entrada + 1 Then
                    m_bSelecciónSolidariaDocsExpFechaEntrada = True
                    m_bSelecciónSolidariaDocsExp = False
                    SeleccionarDocumentos(0)
                ElseIf e.ColIndex = Columnas.documento_codigo + 1 Then
                    m_bSelecciónSolidariaDocsExp = True
                    m_bSelecciónSolidariaDocsExpFechaEntrada = False
                    SeleccionarDocumentos(0)
                Else
                    m_bSelecciónSolidariaDocsExpFechaEntrada = False
                    m_bSelecciónSolidariaDocsExp = False
                    SeleccionarDocumentos(0)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Inserta los registros con estado retirado
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub InsertarEstadoRetirado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim odoc As Documento
        Try
            odoc = New Documento
            ' The state written is the form's m_iEstado, recorded against the connected user.
            odoc.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, m_frmMeFormColaTrabajoRetirado.m_iEstado, New String() {EstadoDeUsuario.UsuarioConectado})

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
            odoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Inserta el estado de retirado y elimina la fila del dataset, del grid, etc.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub InsertarEstadoRetirado()
        Dim i As Integer
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim sDocumentoCodigo As String = ""

        Try
            'Por cada documento seleccionado, se inserta su estado Retirado
            For i = 0 To m_dSetColaTrabajoRetirado.Tables(0).Rows.Count - 1
                ' Only rows with the selection box ticked (value 1) are handled.
                If m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.seleccion) = 1 Then
                    iIdExpediente = m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_expediente)
                    iIdDocumento = m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_documento)
                    sDocumentoCodigo = m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.documento_codigo)
                    ' A document that fails the check gets an error message and no state, but
                    ' it is still removed from the list like the retired ones.
                    If ComprobarEsPosibleRetirada(iIdExpediente, iIdDocumento, sDocumentoCodigo) Then
                        InsertarEstadoRetirado(iIdExpediente, iIdDocumento)
                    Else
                        WinMsgForm.ShowError(m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.documento_codigo) & ": " & ResourcesPool.GetString("TextMessageDocumentoNoSatisfechoEconomicamente"))
                        m_frmMeFormColaTrabajoRetirado.Refresh()
                    End If
                    ' For rows not in the Added state, Delete only marks the row, so
                    ' Rows.Count and the indexes stay valid through the loop. The
                    ' AcceptChanges after the loop then drops the marked rows from the
                    ' in-memory table. It writes nothing to the database; the state was
                    ' already stored through Documento.
                    m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Delete()

                End If
            Next
            'Aceptamos los cambios para el estado actualizado
            m_dSetColaTrabajoRetirado.AcceptChanges()

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Boolean from ComprobarRetiradaDocumento as a Byte: True becomes nonzero and
    ''' False 0. Callers only use it as a condition.
    ''' </summary>
    Private Function ComprobarEsPosibleRetirada(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sDocumentoCodigo As String) As Byte
        Dim bOk As Boolean
        Dim oDoc As New Documento

        Try
            bOk = oDoc.ComprobarRetiradaDocumento(iIdExpediente, iIdDocumento)
        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
            oDoc = Nothing
        End Try
        Return bOk

    End Function
    Friend Sub Imprimir(ByVal bImpresora As Boolean)

        Dim dtDocumentosSeleccionados As DataTable
        Dim oForm As SolteVan.EvlaRex.RegistroDocumental.FormInformacionAntiguaXml
        Dim odoc As Documento
        Dim oUcTest As UCHtmlEditor

        Try
            m_frmMeFormColaTrabajoRetirado.Cursor = Cursors.WaitCursor

            ' GetDocumentosSeleccionados already reports each selected document that fails the
            ' check. If none are left, nothing is shown or printed and no message is given.
            dtDocumentosSeleccionados = GetDocumentosSeleccionados()
            If dtDocumentosSeleccionados.Rows.Count > 0 Then

                odoc = New Documento
                oUcTest = New UCHtmlEditor

                ' Preview opens a modeless window with the acceptance XML. Printing loads it
                ' into an HTML editor after turning escaped &lt; and &gt; back into tags, so
                ' the markup is rendered rather than shown as text.
                If Not bImpresora Then
                    oForm = New SolteVan.EvlaRex.RegistroDocumental.FormInformacionAntiguaXml(odoc.DameXmlStringInfoAcepta(dtDocumentosSeleccionados), True)
                    oForm.Height = 850
                    oForm.ChangeLanguage(ResourcesPool.Manager)
                    oForm.Text = ResourcesPool.GetString("TextImprimirAcepta")
                    oForm.Show()
                Else

                    oUcTest.Show()
                    oUcTest.DocumentHTML = odoc.DameXmlStringInfoAcepta(dtDocumentosSeleccionados).Replace("&lt;", "<").Replace("&gt;", ">")
                    oUcTest.PrintDocument()

                End If

            End If


        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
            dtDocumentosSeleccionados = Nothing
            ' The editor is created in both branches whenever there are rows, and it is
            ' disposed here after either printing or preview. The preview form is not disposed
            ' here.
            If Not oUcTest Is Nothing Then
                oUcTest.Dispose()
            End If
            oUcTest = Nothing
            m_frmMeFormColaTrabajoRetirado.Cursor = Cursors.Default
        End Try

    End Sub

    Private Function GetDocumentosSeleccionados() As DataTable
        Dim dtDocumentosSeleccionados As DataTable
        Dim i As Integer
        Try
            ' Columns added by name only are of type String, so the ids are held as text in
            ' this table. Only rows that pass ComprobarEsPosibleRetirada are copied into it.
            dtDocumentosSeleccionados = New DataTable("Documentos")
            dtDocumentosSeleccionados.Columns.Add("Id_Expediente")
            dtDocumentosSeleccionados.Columns.Add("Id_Documento")
            dtDocumentosSeleccionados.Columns.Add("Documento_Codigo")
            For i = 0 To m_dSetColaTrabajoRetirado.Tables(0).Rows.Count - 1
                If m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.seleccion) = 1 Then
                    If ComprobarEsPosibleRetirada(m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_expediente), _
                                                  m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_documento), _
                                                  m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.documento_codigo)) Then
                        dtDocumentosSeleccionados.Rows.Add(New Object() {m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_expediente), _
                                                                         m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_documento), _
                                                                         m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.documento_codigo)})
                    Else
                        WinMsgForm.ShowError(m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.documento_codigo) & ": " & ResourcesPool.GetString("TextMessageDocumentoNoSatisfechoEconomicamente"))
                        m_frmMeFormColaTrabajoRetirado.Refresh()
                    End If
                End If
            Next
            Return dtDocumentosSeleccionados
        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Inserta si ha sido aceptado o rechazado en navision
    ''' </summary>
    ''' <param name="iValorAceptado"></param>
    ''' <remarks></remarks>
    Friend Sub InsertarAceptadoNavision(ByVal iValorAceptado As Integer)
        ' iValorAceptado goes through CType(..., Byte), so it must be between 0 and 255 or an
        ' OverflowException is thrown.
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim oDoc As Documento
        Dim sCodigoDoc As String
        Dim i As Integer
        Dim oVisorNav As SolteVan.ComponentesDeServidor.GestionEconomica.Navision

        Try

            m_frmMeFormColaTrabajoRetirado.Cursor = Cursors.WaitCursor

            oVisorNav = New SolteVan.ComponentesDeServidor.GestionEconomica.Navision
            oDoc = New Documento
            'Por cada documento seleccionado, se inserta Aceptado
            For i = 0 To m_dSetColaTrabajoRetirado.Tables(0).Rows.Count - 1
                If m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.seleccion) = 1 Then
                    iIdExpediente = m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_expediente)
                    iIdDocumento = m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_documento)
                    sCodigoDoc = m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.documento_codigo)

                    ' The acceptance is stored for every selected document that passes the
                    ' check, whatever its amount. Rows that fail the check are reported and
                    ' left in the list.
                    If ComprobarEsPosibleRetirada(iIdExpediente, iIdDocumento, sCodigoDoc) Then
                        'Actualizamos el documento como aceptado
                        oDoc.ActualizaDocumentoAceptado(m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_expediente), _
                                                        m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_documento), _
                                                        CType(iValorAceptado, Byte), EstadoDeUsuario.UsuarioConectado)

                        'Si es aceptado y se marca en la cola de trabajo retirados, es que se ha satisfecho.

                        'Eliminamos los efectos del documento
                        If Not m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.importeinicial) Is DBNull.Value _
                        AndAlso m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.importeinicial) > 0 Then

                            ' Effects are only updated when the document has a positive
                            ' initial amount. The DBNull test comes first and AndAlso stops
                            ' there, so a null amount is never compared with 0. The aceptado
                            ' column is written only in this branch, so a document without an
                            ' amount keeps its old A. icon until the next load.
                            oVisorNav.ActualizaRetiradaAceptadaDeEfectosDocumento( _
                                        m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_expediente), _
                                        m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.id_documento), _
                                        CType(iValorAceptado, Byte))
                            ' 6 is Columnas.aceptado, the value the A. icon is drawn from.
                            m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(6) = iValorAceptado

                        End If
                    Else
                        WinMsgForm.ShowError(m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.documento_codigo) & ": " & ResourcesPool.GetString("TextMessageDocumentoNoSatisfechoEconomicamente"))
                        m_frmMeFormColaTrabajoRetirado.Refresh()
                    End If
                End If
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
            oVisorNav = Nothing
            m_frmMeFormColaTrabajoRetirado.Cursor = Cursors.Default
            oDoc = Nothing
        End Try

    End Sub

    '''<summary>
    ''' Inserta el estado retirado y la aceptación del documento en la cola de trabajo Retirado
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub InsertarAceptadoYRetirar()

        ' Order matters. InsertarEstadoRetirado deletes the selected rows, so acceptance has
        ' to run first while they are still there. A document that fails the check is reported
        ' once by each call and then removed from the list by the second call. If the
        ' acceptance step throws, nothing is retired.
        Try
            ' Inserta el categaceptado documento como aceptado en Navision
            InsertarAceptadoNavision(1)

            'Inserta el estado retirado en estados documento
            InsertarEstadoRetirado()
        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Selecciona / Des selecciona todos los registros de la cola de trabaajo
    ''' </summary>
    ''' <remarks>1 seleccionar
    '''          0 des seleccionar 
    ''' </remarks>
    Friend Sub SeleccionarDocumentos(ByVal iValorSeleccion As Integer)
        Dim i As Integer

        Try
            ' Turned off so these programmatic writes do not set off propagation. Deleted rows
            ' are skipped because reading or writing a Deleted DataRow throws
            ' DeletedRowInaccessibleException.
            m_bLanzarEvento = False
            'Formamos que todos los registros esten seleccionados
            If Not IsNothing(m_dSetColaTrabajoRetirado) Then
                'Por cada documento seleccionado, se inserta nav
                For i = 0 To m_dSetColaTrabajoRetirado.Tables(0).Rows.Count - 1
                    If m_dSetColaTrabajoRetirado.Tables(0).Rows(i).RowState <> DataRowState.Deleted Then
                        m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.seleccion) = iValorSeleccion
                    End If
                Next
            End If
            m_bLanzarEvento = True
        Catch ex As LogSavedException
            ' Errors here are shown to the user instead of rethrown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' Narrows the current list to the documents the server returns for the typed member
    ''' number, with every selection cleared; all other rows are removed. The current table is
    ''' what gets sent, so a second call narrows the already reduced list. Only a reload brings
    ''' the rest back.
    ''' </summary>
    Friend Sub SeleccionarDocumentosDeColegiado()
        Dim frmInput As New FormInputBox
        Dim sNumColegiado As String
        Dim oDoc As Documento
        Dim dtDocsColegiado As DataTable
        Dim dtDocsDelGrid As DataTable
        Dim bAceptar As Boolean
        Dim i As Integer
        Dim bEnActualizacion As Boolean

        Try
            m_bLanzarEvento = False

            frmInput.StartPosition = FormStartPosition.CenterParent
            frmInput.QuestionText = ResourcesPool.GetString("TextIndicarNumeroColegiado")
            ' At most five characters can be typed.
            frmInput.MaxLength = 5
            frmInput.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            frmInput.Text = ResourcesPool.GetString("TextColegiado")

            ' On Cancel bAceptar stays False and the list is left as it is. The grid update
            ' block and the record count below still run.
            If frmInput.ShowDialog = DialogResult.OK Then
                sNumColegiado = frmInput.Respuesta
                bAceptar = True
            End If

            m_frmMeFormColaTrabajoRetirado.Cursor = Cursors.WaitCursor
            m_frmMeFormColaTrabajoRetirado.Refresh()

            m_frmMeFormColaTrabajoRetirado.GridColaRetirado.SuspendLayout()

            m_frmMeFormColaTrabajoRetirado.GridColaRetirado.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
            bEnActualizacion = True
            'Si se ha pulsado sobre el boton de validar
            If bAceptar Then
                'Comprobamos que sea numerico el valor
                If IsNumeric(sNumColegiado) Then
                    If m_dSetColaTrabajoRetirado.Tables(0).Rows.Count > 0 Then
                        'Llamamos al metodo que nos devuelve un datset con todos los documentos del colegiado de los documentos del datagrid
                        oDoc = New Documento
                        dtDocsColegiado = oDoc.DameDocumentosDelColegiado(m_dSetColaTrabajoRetirado.Tables(0), CInt(sNumColegiado)).Tables("DocumentosColegiado").Copy

                        dtDocsDelGrid = m_dSetColaTrabajoRetirado.Tables(0)

                        'Recorremos las filas del datagrid del lado cliente y desmarcamos el visto bueno
                        'de los registros del colegiado que no estan validados
                        If Not IsNothing(m_dSetColaTrabajoRetirado) Then
                            For i = 0 To dtDocsDelGrid.Rows.Count - 1
                                If dtDocsDelGrid.Rows(i).RowState <> DataRowState.Deleted Then
                                    'Comprobamos si esta en el dataset del grid, si no esta se elimina
                                    If dtDocsColegiado.Select("Id_Expediente=" & dtDocsDelGrid.Rows(i)("id_Expediente") & " And Id_documento=" & dtDocsDelGrid.Rows(i)("id_documento")).GetLength(0) > 0 Then
                                        dtDocsDelGrid.Rows(i).Item(Columnas.seleccion) = 0
                                    Else
                                        dtDocsDelGrid.Rows(i).Delete()
                                    End If
                                End If
                            Next
                            ' Removes the rows marked Deleted so the binder's record count
                            ' below matches what remains.
                            dtDocsDelGrid.AcceptChanges()
                        End If


                        dtDocsDelGrid = Nothing
                    End If

                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNumeroColegiadoIncorrecto"))
                End If
            End If

            m_frmMeFormColaTrabajoRetirado.GridColaRetirado.EndUpdate(True)
            m_frmMeFormColaTrabajoRetirado.GridColaRetirado.ResumeLayout()
            bEnActualizacion = False
            m_frmMeFormColaTrabajoRetirado.TextoBoxRegistros.Text = m_frmMeFormColaTrabajoRetirado.GridColaRetirado.Binder.RecordCount

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
            oDoc = Nothing
            dtDocsColegiado = Nothing
            If bEnActualizacion Then
                m_frmMeFormColaTrabajoRetirado.GridColaRetirado.EndUpdate(True)
                m_frmMeFormColaTrabajoRetirado.GridColaRetirado.ResumeLayout()
            End If
            m_bLanzarEvento = True
            frmInput.Dispose()
            frmInput = Nothing
            m_frmMeFormColaTrabajoRetirado.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Va a la cola de trabajo navision
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub IraRegistrar()
        Dim i As Integer
        Dim sCodigoDoc As String
        Dim oVisorNav As FormVisorNav

        Try


            'Comprobamos el valor de la caja de texto del número de colegiado
            If IsNumeric(m_frmMeFormColaTrabajoRetirado.textboxColegiado.Text.Trim()) _
            OrElse m_frmMeFormColaTrabajoRetirado.textboxColegiado.Text.Trim() = "" Then

                ' Only the first selected row is used. Exit Sub leaves right after opening it,
                ' and the Finally still runs.
                For i = 0 To m_dSetColaTrabajoRetirado.Tables(0).Rows.Count - 1
                    If m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.seleccion) = 1 Then
                        'recogeremos los dos primeros numeros de codigo de documento de la columna documento_codigo
                        sCodigoDoc = m_dSetColaTrabajoRetirado.Tables(0).Rows(i).Item(Columnas.documento_codigo)
                        ' The code is split at fixed positions: characters 0 to 7, then
                        ' everything after index 8, so the character at index 8 is skipped. A
                        ' 12-character code gives an 8-character part and a 3-character part.
                        ' Codes shorter than 9 characters make Substring throw.
                        oVisorNav = New FormVisorNav(sCodigoDoc.Substring(0, 8), sCodigoDoc.Substring(9, sCodigoDoc.Length() - 9), "", "")

                        RaiseEvent FormShow(oVisorNav, True)

                        Exit Sub
                    End If

                Next


                ' With no row selected, the viewer opens filtered by the member number typed
                ' in, which may be empty.
                oVisorNav = New FormVisorNav("", "", _
                                             m_frmMeFormColaTrabajoRetirado.textboxColegiado.Text.Trim(), "")
                RaiseEvent FormShow(oVisorNav, True)
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNumeroColegiadoIncorrecto"))
                m_frmMeFormColaTrabajoRetirado.textboxColegiado.SelectionStart = 0
                m_frmMeFormColaTrabajoRetirado.textboxColegiado.SelectionLength = Len(m_frmMeFormColaTrabajoRetirado.textboxColegiado.Text)
                m_frmMeFormColaTrabajoRetirado.textboxColegiado.Focus()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
            oVisorNav = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Carga el dataset de cola de trabajo retirado
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CargarDataSetColaTrabajoRetirado()
        Dim oDoc As Documento
        Dim sFechaEntradaDesde As String
        Dim sFechaEntradaHasta As String
        Dim dFechaI As DateTime
        Try
            oDoc = New Documento
            sFechaEntradaDesde = ""
            sFechaEntradaHasta = ""
            'Conversión de la fecha a String
            If m_frmMeFormColaTrabajoRetirado.WinDateTimePickerFechaEntradaI.Checked Then
                dFechaI = m_frmMeFormColaTrabajoRetirado.WinDateTimePickerFechaEntradaI.Value
                sFechaEntradaDesde = dFechaI.ToShortDateString
            End If
            If m_frmMeFormColaTrabajoRetirado.WinDateTimePickerFechaEntradaII.Checked Then
                dFechaI = m_frmMeFormColaTrabajoRetirado.WinDateTimePickerFechaEntradaII.Value
                sFechaEntradaHasta = dFechaI.ToShortDateString
            End If
            ' The list is limited to the connected user's delegation. Each call replaces the
            ' dataset, so the grid must be rebound afterwards.
            m_dSetColaTrabajoRetirado = oDoc.DameInfoColaRetirado(New Number(EstadoDeUsuario.CodigoDelegacion), sFechaEntradaDesde, sFechaEntradaHasta)

            ' Must run on every fresh dataset. The result lacks the columns that Columnas 11
            ' to 14 refer to, and adding them a second time to the same table would throw
            ' DuplicateNameException.
            AñadirColumnaSeleccion()

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try

    End Sub

    Public Sub FormColaTrabajoRetirado_Closed()
        Try


        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Controla el icono a mostrar en las celdas
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub GridColaRetirado_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try

            ' Only rows after the header rows get icons. Each icon column is drawn from its
            ' hidden value column (aceptado, facturado, satisfecho). Text "1" shows the
            ' Marcado2 image; anything else, empty included, shows the Vacio image.
            Dim grid As Gui.Forms.WinDataGrid = DirectCast(sender, Gui.Forms.WinDataGrid)

            'Configuramos como default el quitar los botones que aparecen en la primera columna (la de las cabeceras)
            e.Style.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Hide

            'Solo se dibuja la inforamcion
            If e.RowIndex > grid.Model.Rows.HeaderCount Then


                'Dibujamos las imagenes de retenida dependiendo del tipo de retención
                '================================================================================================================
                If e.ColIndex = Columnas.aceptadoImagen + 1 Then

                    'Cambiamos el color de la celda en tono un poquito mas oscuro al rojo mas fuerte

                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)

                    If grid.Item(e.RowIndex, Columnas.aceptado + 1).Text = "1" Then
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(Me.oArrayRecursosImagenes(Imagenes.Marcado2))
                    Else
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(Me.oArrayRecursosImagenes(Imagenes.Vacio))
                    End If
                End If

                If e.ColIndex = Columnas.facturadoImagen + 1 Then

                    'Cambiamos el color de la celda en tono un poquito mas oscuro al rojo mas fuerte
                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)

                    If grid.Item(e.RowIndex, Columnas.facturado + 1).Text = "1" Then
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(Me.oArrayRecursosImagenes(Imagenes.Marcado2))
                    Else
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(Me.oArrayRecursosImagenes(Imagenes.Vacio))
                    End If
                End If

                If e.ColIndex = Columnas.satisfechoImagen + 1 Then

                    'Cambiamos el color de la celda en tono un poquito mas oscuro al rojo mas fuerte
                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)

                    If grid.Item(e.RowIndex, Columnas.satisfecho + 1).Text = "1" Then
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(Me.oArrayRecursosImagenes(Imagenes.Marcado2))
                    Else
                        e.Style.BackgroundImage = ResourcesPool.GetBitmap(Me.oArrayRecursosImagenes(Imagenes.Vacio))
                    End If

                End If
                '================================================================================================================


            End If
        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Añade una columna de selección al dataset
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AñadirColumnaSeleccion()
        Dim x As Integer
        Try
            ' DefaultValue is set after each Add, so rows already in the table get DBNull in
            ' these columns. The default of 1 only applies to rows added later. The icon
            ' columns are drawn from aceptado, facturado and satisfecho, not from these
            ' values.
            m_dSetColaTrabajoRetirado.Tables(0).Columns.Add("A.", Type.GetType("System.Int16"))
            m_dSetColaTrabajoRetirado.Tables(0).Columns("A.").DefaultValue = 1
            m_dSetColaTrabajoRetirado.Tables(0).Columns.Add("F.", Type.GetType("System.Int16"))
            m_dSetColaTrabajoRetirado.Tables(0).Columns("F.").DefaultValue = 1
            m_dSetColaTrabajoRetirado.Tables(0).Columns.Add("S.", Type.GetType("System.Int16"))
            m_dSetColaTrabajoRetirado.Tables(0).Columns("S.").DefaultValue = 1
            m_dSetColaTrabajoRetirado.Tables(0).Columns.Add(" ", Type.GetType("System.Int16"))
            m_dSetColaTrabajoRetirado.Tables(0).Columns(" ").DefaultValue = 1

            'Por cada fila a 0 la columna de selección
            For x = 0 To m_dSetColaTrabajoRetirado.Tables(0).Rows.Count - 1
                ' Every loaded row starts unselected, so the "= 1" tests elsewhere see 0, not
                ' DBNull.
                m_dSetColaTrabajoRetirado.Tables(0).Rows(x).Item(Columnas.seleccion) = 0
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Comprueba si se ha marcado anteriormente, si no es colegiado no compruba 
    ''' la seleccion solidaria
    ''' </summary>
    ''' <param name="iFilaSeleccionada"></param>
    ''' <remarks></remarks>
    Private Sub CompruebaDocumentosSolidariosSeleccion(ByVal iFilaSeleccionada As Integer)
        Dim iColegiado As String
        Dim dtDate As String
        Dim i As Int32
        Try
            'Ponemos el flag de evento a false
            m_bLanzarEvento = False

            ' iColegiado holds the id_expediente text of the row, not a member number.
            With m_frmMeFormColaTrabajoRetirado.GridColaRetirado

                'Comprobamos que ha sido seleccionado para marcar el resto como satisfecho
                If CDbl(.Item(iFilaSeleccionada, Columnas.seleccion + 1).Text) = 1 Then
                    iColegiado = .Item(iFilaSeleccionada, Columnas.id_expediente + 1).Text
                    ' Dates are compared as displayed text in dd-MM-yy, so two documents
                    ' entered at different times on the same day match.
                    dtDate = .Item(iFilaSeleccionada, Columnas.fecha_entrada + 1).Text

                    If iColegiado <> "" Then
                        ' Grid rows 1 to RecordCount are the data rows. The clicked row itself
                        ' is included and gets the same value.
                        For i = 1 To .Binder.RecordCount 'Todos los documentos de el expedientepor ser solidario

                            'Si solo esta marcado el patron de fecha de entrada miramos esa columna
                            If m_bSelecciónSolidariaDocsExpFechaEntrada Then
                                'Si es igual que el numero de colegiado los marcamos, saltandonos al primero
                                'que ya está marcado
                                If .Item(i, Columnas.id_expediente + 1).Text = iColegiado AndAlso .Item(i, Columnas.fecha_entrada + 1).Text = dtDate Then
                                    .Item(i, Columnas.seleccion + 1).Text = .Item(iFilaSeleccionada, Columnas.seleccion + 1).Text
                                End If
                                'Confirmamos el cambio para poder cambiar su visto bueno
                                .CurrentCell.ConfirmChanges()
                            ElseIf m_bSelecciónSolidariaDocsExp Then
                                If .Item(i, Columnas.id_expediente + 1).Text = iColegiado Then
                                    .Item(i, Columnas.seleccion + 1).Text = .Item(iFilaSeleccionada, Columnas.seleccion + 1).Text
                                End If
                                'Confirmamos el cambio para poder cambiar su visto bueno
                                .CurrentCell.ConfirmChanges()
                            End If
                        Next
                    End If
                End If
            End With

            'Ponemos el flag de evento a true
            m_bLanzarEvento = True

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Imprime el pdf indicado
    ''' </summary>
    ''' <param name="sRutaPdf"></param>
    ''' <param name="iCopias"></param>
    ''' <remarks></remarks>
    Private Sub ImprimirPdf(ByVal sRutaPdf As String, ByVal iCopias As Integer)
        Dim sRutaLocal As String
        Dim sCadenaParametros As String
        Try

            sRutaLocal = Application.StartupPath

            If File.Exists(sRutaPdf) Then
                ' Runs pdfp.exe from the application folder with -c and the copy count. Both
                ' paths are quoted so spaces do not split the arguments. If the file is
                ' missing, nothing happens and no message is given.
                sCadenaParametros = """" & sRutaLocal & "\pdfp.exe"" -c " & iCopias.ToString & " """ & sRutaPdf & """"
                Utilities.ExecuteCommandLineApp(sCadenaParametros, False, False)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Control de pulsación de techas, del control txtColegiado
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub TextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            ' Enter opens the member-number input box. The text in this box is not passed to
            ' it.
            If e.KeyCode = Keys.Enter Then
                SeleccionarDocumentosDeColegiado()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub
    Private Sub CrearPdfTemporalEImprimir(ByVal sPdf As String, ByVal oBytesPdf() As Byte, ByVal bImpresora As Boolean)
        Dim sRutaPdfTemporal As String
        Try

            'Montamos la ruta temporal y comprobamos que existe el pdf de acepta
            sRutaPdfTemporal = Path.Combine(m_sRutaCarpetaTemp, sPdf)
            ' An existing file with this name is deleted first, so the check below always
            ' writes it again from oBytesPdf and a previous document is never reused.
            If File.Exists(sRutaPdfTemporal) Then
                File.Delete(sRutaPdfTemporal)
            End If

            'Si es necesario, creamos el documento pdf
            If Not File.Exists(sRutaPdfTemporal) Then
                'Si no existe la carpeta temporal, la creamos
                If Not Directory.Exists(m_sRutaCarpetaTemp) Then
                    Directory.CreateDirectory(m_sRutaCarpetaTemp)
                End If
                'Creamos el archivo temporal
                IOUtils.CreateFile(oBytesPdf, sRutaPdfTemporal)
            End If

            If bImpresora Then
                ImprimirPdf(sRutaPdfTemporal, 1)
            Else
                ' Without a printer, the file is opened with StartFile instead of printed.
                IOUtils.StartFile(sRutaPdfTemporal)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub

End Class
