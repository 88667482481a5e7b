Imports Generic
Imports Syncfusion.Windows.Forms
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.RegistroDocumental

''' <summary>
''' Every handler below follows one pattern: a LogSavedException is rethrown as is, so an error
''' is logged only once; any other exception is sent to the remote log and replaced by a
''' LogSavedException. The original details survive only in that log.
''' </summary>
Public Class FormColaTrabajoSelladoCopiasCode

#Region "Variables Privadas"
    Private m_frmMeFormColaTrabajoSellado As FormColaTrabajoSelladoCopias
    Private m_dSetColaTrabajoSellado As DataSet
    Private m_dSetTipos As New DataSet

    'True: permite lanzar el evento de actualización del grid, el valor False lo hace inoperante.Se usa para controlar ese
    'evento porque es un evento de conservación y provoca problemas en esta ventana de cola de trabajo
    Dim m_bLanzarEvento As Boolean

    'Variable que controla las selecciones solidarias
    'TRUE: es una selección en la columna fecha entrada y hay que realizar selecciones solidarias de documentos del mismo expediente que tengan la misma fecha de entrada
    'FALSO: No es una selección solidaria por fecha de entrada.
    Dim m_bSelecciónSolidariaDocsExpFechaEntrada As Boolean

    'TRUE: hay que realizar selecciones solidarias con documentos del mismo expediente.
    ' FALSO: no es una selección solidaria por expediente
    Dim m_bSelecciónSolidariaDocsExp As Boolean


    ''' <summary>
    ''' Each value is the position of the column in the table returned by the server. The
    ''' appended selection column is 8, so the server table must bring exactly eight columns.
    ''' Grid cells (Item, ColWidths, SetColHidden) are addressed with value + 1 because grid
    ''' column 0 is the row header, and grid row 0 is the header row.
    ''' </summary>
    Private Enum Columnas
        id_expediente = 0
        id_documento = 1
        documento_codigo = 2
        documento_titulo = 3
        fecha_entrada = 4
        fecha_visado = 5
        Copias = 6
        Delegacion_Entrega = 7
        seleccion = 8
    End Enum
#End Region

#Region "EVENTOS"
    'Evento para cargar la pantalla con sus hijos
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
#End Region

    'Constructor
    Public Sub New(ByRef frmFormColaTrabajoSelladoCopias As FormColaTrabajoSelladoCopias)

        MyBase.New()

        Try

            m_frmMeFormColaTrabajoSellado = frmFormColaTrabajoSelladoCopias

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    'Evento LOAD de la pantalla
    Friend Sub FormColaTrabajoSellado_Load()
        Dim FechaIni As Date

        Try

            'Carga la pantalla

            'Inicializamos el textbox de registros
            m_frmMeFormColaTrabajoSellado.TextoBoxRegistros.Text = ""

            ' The delivery office table must be loaded before Configura_Columnas_Grid, which
            ' binds the dropdown column to it.
            RellenarComboDelegaciones()

            'Colocamos el textbox de registros en modo lectura.
            m_frmMeFormColaTrabajoSellado.TextoBoxRegistros.ChangeDisplayMode(Gui.DisplayModes.View)

            ' SOLICITAMOS AL COMPONENTE DE SERVIDOR SUS DOCUMENTOS PENDIENTES DE SELLADO
            'Solo obtenemos los pendientes de los últimos seis meses
            FechaIni = Now.AddMonths(-6)
            m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Checked = True
            m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Value = FechaIni
            m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Value = Now
            CargarDataSetColaTrabajoSellado(m_frmMeFormColaTrabajoSellado.m_iProceso, m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Value.ToShortDateString(), m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Value.ToShortDateString())

            ' CONFIGURAMOS EL WIN_GRID
            Configura_Columnas_Grid()

            ' Handlers are enabled only after the grid is bound and configured, so the cell
            ' changes caused by binding do not start any group selection.
            m_bLanzarEvento = True

            'El valor inicial de los controles de selección solidaria es TRUE
            'Hay criterios de selección solidaria por fecha entrada y por fechas de entrada 
            m_bSelecciónSolidariaDocsExpFechaEntrada = True

            'Rellenamos el textbox se Registros
            m_frmMeFormColaTrabajoSellado.TextoBoxRegistros.Text = m_frmMeFormColaTrabajoSellado.GridColaSellado.Binder.RecordCount

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub RellenarComboDelegaciones()
        Dim objCache As CacheBDCliente

        Try
            objCache = New CacheBDCliente

            objCache.DameTablaSelect(m_dSetTipos, "TIPOS_DELEGACIONES_FISICAS", RegistroDocumental.Utilidades.sQueryIdDelegacionesFisicas())

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            objCache = Nothing
        End Try

    End Sub


    'Refrescar la cola de trabajo
    Friend Sub Refrescar()
        Dim sFechaFinal As String
        Dim sFechaInicial As String

        Try

            ' Handlers stay off during the reload and rebind, and are turned back on only
            ' after the new data is bound.
            m_bLanzarEvento = False

            'Inicializamos
            m_frmMeFormColaTrabajoSellado.TextoBoxRegistros.Text = ""

            'garantizar que al salirnos de la celda, queda asignado el valor
            m_frmMeFormColaTrabajoSellado.GridColaSellado.CurrentCell.ConfirmChanges()

            'Recargamos el dataset
            If m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Checked = True Then
                sFechaInicial = m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Value.ToShortDateString()
            End If

            If m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Checked = True Then
                sFechaFinal = m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Value.ToShortDateString()
            End If

            CargarDataSetColaTrabajoSellado(19, sFechaInicial, sFechaFinal)

            ' Configuramos el Win_Grid
            Configura_Columnas_Grid()

            'El valor inicial de los controles de selección solidaria es TRUE
            'Hay criterios de selección solidaria por fecha entrada y por fechas de entrada 
            m_bSelecciónSolidariaDocsExpFechaEntrada = True

            'Rellenamos el textbox de registros
            m_frmMeFormColaTrabajoSellado.TextoBoxRegistros.Text = m_frmMeFormColaTrabajoSellado.GridColaSellado.Binder.RecordCount

            ' This line is not reached if an exception escapes, and the handlers then stay off
            ' until a later selection or refresh turns them on.
            m_bLanzarEvento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub IraDocumento()
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer
        Dim frmFormDoc As FormDocumentos

        Try

            With m_frmMeFormColaTrabajoSellado.GridColaSellado

                'Si hay registros. Si no hay registros, la propiedad SelectedCell.RowIndex del GridView adopta el valor -1.
                If (.Binder.RecordCount > 0) Then
                    'Si la fila actual es la de Longitud y texto, default o la primera de la cola, pasamos a la primera fila con datos si la cola tiene datos, si no no seguimos
                    If (.CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0) Then
                        ' Row 0 is the header and -1 means no current cell. Either way the
                        ' cursor moves to the first data row before the ids are read.
                        .CurrentCell.SetCurrentCellNoActivate(1, 0)
                    End If

                    iIdExpediente = CType(.Item(.CurrentCell.RowIndex, Columnas.id_documento + 1).CellValue, Integer)
                    iIdDocumento = CType(.Item(.CurrentCell.RowIndex, Columnas.id_expediente + 1).CellValue, Integer)

                    frmFormDoc = New FormDocumentos(iIdDocumento, iIdExpediente)

                    RaiseEvent FormShow(frmFormDoc, True)

                End If

            End With

        Catch ex As LogSavedException
            ' This is a user action, so errors are shown in a message instead of being
            ' rethrown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    'Configurar el grid
    Private Sub Configura_Columnas_Grid()

        Try
            With m_frmMeFormColaTrabajoSellado.GridColaSellado

                'Suspendemos la maquetación del grid
                .SuspendLayout()
                ' Every update between BeginUpdate and EndUpdate is painted once at the end,
                ' instead of once per column change.
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                'Al pasar a modo ReadWrite, 
                'el grid se configura tal y como se ha establecido en el Win_Grid, 
                'con las propiedades EnableAddNew, EnableDelete y EnableEdit.
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                'Realiza el binding
                m_frmMeFormColaTrabajoSellado.GridColaSellado.Bind(m_dSetColaTrabajoSellado.Tables(0))

                'Lo pasamos a modo ReadWrite
                m_frmMeFormColaTrabajoSellado.GridColaSellado.ChangeDisplayMode(Gui.DisplayModes.Edit)

                'Tipos de datos
                .SetColumnCellType(Columnas.id_expediente, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.id_documento, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.documento_codigo, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.documento_titulo, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.fecha_entrada, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.seleccion, WinDataGrid.CellTypes.checkBox)


                'Ajustamos manualmente el ancho automático del grid
                .Model.ColWidths(Columnas.id_expediente + 1) = 0
                .Model.ColWidths(Columnas.id_documento + 1) = 0
                .Model.ColWidths(Columnas.documento_codigo + 1) = 95
                .Model.ColWidths(Columnas.documento_titulo + 1) = 365
                .Model.ColWidths(Columnas.fecha_entrada + 1) = 65
                .Model.ColWidths(Columnas.fecha_visado + 1) = 80
                .Model.ColWidths(Columnas.id_documento + 1) = 30
                .Model.ColWidths(Columnas.seleccion + 1) = 20
                .Model.ColWidths(Columnas.Delegacion_Entrega + 1) = 28
                .Model.ColWidths(Columnas.Copias + 1) = 45

                ' The dropdown stores id_entidad_delegacion and shows codigo_delegacion.
                ' Values in the Delegacion_Entrega column must be those ids, or the cell shows
                ' no code.
                .SetColumnCellType(Columnas.Delegacion_Entrega, WinDataGrid.CellTypes.ComboBox)
                .Binder.InternalColumns(Columnas.Delegacion_Entrega).StyleInfo.DataSource = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS")
                .Binder.InternalColumns(Columnas.Delegacion_Entrega).StyleInfo.ValueMember = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS").Columns("id_entidad_delegacion").ColumnName
                .Binder.InternalColumns(Columnas.Delegacion_Entrega).StyleInfo.DisplayMember = m_dSetTipos.Tables("TIPOS_DELEGACIONES_FISICAS").Columns("codigo_delegacion").ColumnName

                ' This runs after the base widths, so for the digital delegation it overrides
                ' the visado and title widths and shows the time as well as the date.
                If EstadoDeUsuario.CodigoDelegacion = CType(System.Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital"), Double) Then
                    .Binder.InternalColumns(Columnas.fecha_visado).StyleInfo.Format = "dd-MM-yyyy HH:mm:ss"
                    .Model.ColWidths(Columnas.fecha_visado + 1) = 110
                    .Model.ColWidths(Columnas.documento_titulo + 1) = 370
                End If

                'Ocultamos las columnas que no queremos pintar
                .SetColHidden(Columnas.id_expediente + 1, Columnas.id_documento + 1, True)

                'Ocultamos el icono de puntero mano al pasar por encima del grid
                .ShowHandCursor = False

                'ACTIVAMOS NUEVAMENTE LA RECARGA DEL CONTROL
                .EndUpdate(True)

                'ACTIVAMOS LA MAQUETACION DEL CONTROL
                .ResumeLayout()

            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    'sucede cuando el usuario se sale de la celda sin modificar su contenido
    Friend Sub GridColaSellado_CurrentCellChanged()
        Try
            Dim iFilSelec As Integer
            Dim oGridCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell

            oGridCurrentCell = m_frmMeFormColaTrabajoSellado.GridColaSellado.CurrentCell
            'Algún proceso de selección solidaria está en marcha
            If m_bLanzarEvento = True And (m_bSelecciónSolidariaDocsExpFechaEntrada = True Or m_bSelecciónSolidariaDocsExp = True) Then

                'En función de la columna seleccionada
                If oGridCurrentCell.ColIndex = 9 Then

                    iFilSelec = oGridCurrentCell.RowIndex

                    'Selección solidaria 
                    CompruebaDocumentosSolidariosSeleccion(iFilSelec)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Friend Sub GridColaSellado_Cellclick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)

        Try
            'Se lanza en cuanto hace clic sobre la celda, no se suspende la llamada al evento current cell changed.

            If e.RowIndex = 0 Then
                Select Case e.ColIndex
                    ' Grid column 5 is the fecha_entrada header. From now on, checking a
                    ' document also checks documents of the same case with the same entry
                    ' date.
                    Case 5
                        'selección por fecha de entrada
                        'Se producirá una selección solidaria con los documentos que pertenezcan al mismo expediente y tengan 
                        'la misma fecha de entrada
                        m_bSelecciónSolidariaDocsExpFechaEntrada = True
                        m_bSelecciónSolidariaDocsExp = False
                        SeleccionarDocumentos(e.RowIndex)
                    ' Grid column 3 is the documento_codigo header. From now on, checking a
                    ' document also checks every document of the same case.
                    Case 3
                        'selección copia documento erroneo
                        'Se producirá una selección solidaria con los documentos que pertenezcan al mismo expediente
                        m_bSelecciónSolidariaDocsExp = True
                        m_bSelecciónSolidariaDocsExpFechaEntrada = False
                        SeleccionarDocumentos(e.RowIndex)
                    Case Else
                        'No hay selección solidaria 
                        m_bSelecciónSolidariaDocsExpFechaEntrada = False
                        m_bSelecciónSolidariaDocsExp = False
                        SeleccionarDocumentos(e.RowIndex)
                End Select

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Friend Sub InsertarEstado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Dim objDocum As ComponentesDeServidor.RegistroDocumental.Documento

        Try
            objDocum = New ComponentesDeServidor.RegistroDocumental.Documento

            ' The server receives the document first and the case second, the reverse of this
            ' method's parameter order.
            objDocum.InsertarEstadoDocumento(iIdDocumento, iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Sellado_firmar, New String() {EstadoDeUsuario.UsuarioConectado})

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            objDocum = Nothing
        End Try
    End Sub

    Friend Sub InsertarEstado()
        Dim Fila As Integer

        Try

            ' Each selected row makes its own server call. If one call fails, the rows before
            ' it are already marked.
            For Fila = 0 To m_dSetColaTrabajoSellado.Tables(0).Rows.Count - 1

                'Mirar positivo (seleccionados)
                If m_dSetColaTrabajoSellado.Tables(0).Rows(Fila)(8) = 1 Then
                    ' Column 0 is passed as the case and column 1 as the document, following
                    ' the parameter order of the overload.
                    InsertarEstado(CType(m_dSetColaTrabajoSellado.Tables(0).Rows(Fila)(0), Integer), CType(m_dSetColaTrabajoSellado.Tables(0).Rows(Fila)(1), Integer))
                End If

            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    'Seleccionar o deseleccionar los documentos del dataset
    Friend Sub SeleccionarDocumentos(ByVal iValorSeleccion As Integer)
        Dim Fila As Integer

        Try

            'Impedimos que se comparta el evento de current celll en totalidad y en el momento en que se asignan los nuevos valores
            'Deseleccionamos en el dataset todos los registros
            m_bLanzarEvento = False


            ' Buscamos en todo el DataSet (Inicial)
            If Not IsNothing(m_dSetColaTrabajoSellado) Then

                For Fila = 0 To m_dSetColaTrabajoSellado.Tables(0).Rows.Count - 1
                    ' A deleted DataRow throws when its fields are accessed, so deleted rows
                    ' are skipped.
                    If m_dSetColaTrabajoSellado.Tables(0).Rows(Fila).RowState <> DataRowState.Deleted Then
                        'Campo Seleccionado
                        m_dSetColaTrabajoSellado.Tables(0).Rows(Fila)(8) = iValorSeleccion
                    End If

                Next

            End If
            m_bLanzarEvento = True

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub CargarDataSetColaTrabajoSellado(ByVal iIdEstado As Integer, ByVal sdtFechaInicial As String, ByVal sdtFechaFinal As String)
        Dim objDocum As ComponentesDeServidor.RegistroDocumental.Documento
        Dim strFechaFinal As String
        Dim strFechaInicial As String

        Try

            objDocum = New ComponentesDeServidor.RegistroDocumental.Documento

            strFechaInicial = ""
            strFechaFinal = ""

            ' The date range sent to the server always comes from the pickers. An unchecked
            ' picker sends an empty string for that end of the range.
            If m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Checked = True Then
                strFechaInicial = m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaI.Value.ToShortDateString()
            End If

            If m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Checked = True Then
                strFechaFinal = m_frmMeFormColaTrabajoSellado.WinDateTimePickerFechaEntradaII.Value.ToShortDateString()
            End If

            'Crear una instancia del componente de servidor
            objDocum = New ComponentesDeServidor.RegistroDocumental.Documento

            ' The dataset is replaced, not merged. Selections made before the reload are lost.
            m_dSetColaTrabajoSellado = objDocum.DameDocumentosPendientesSellarColegial(New Number(EstadoDeUsuario.CodigoDelegacion), strFechaInicial, strFechaFinal)

            ' The selection column must be added before the table is bound, so that the grid
            ' shows it as column 8.
            AñadirColumnaSeleccion()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    'Evento Closed de la pantalla
    Public Sub FormColaTrabajoSellado_Closed()

        Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    'Sucede cuando un grid necesita ver detalles de estilo de una celda
    Friend Sub GridColaSellado_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)

        Try
            ' Buttons are always shown, so the dropdown and checkbox cells look editable
            ' without being entered first.
            e.Style.ShowButtons = Grid.GridShowButtons.Show

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Private Sub AñadirColumnaSeleccion()
        Dim Fila As Integer

        Try

            ' Añadimos y rellenamos una columna nueva "SELECCION" del tipo "Numero"
            ' En primer lugar, creamos la columna
            m_dSetColaTrabajoSellado.Tables(0).Columns.Add(" ", Type.GetType("System.Int16")) 'Numerico
            ' Rows added later default to selected (1). The rows that are already loaded are
            ' set to 0 just below, so the list starts with nothing selected.
            m_dSetColaTrabajoSellado.Tables(0).Columns(" ").DefaultValue = 1
            ' En segundo lugar, le asignamos el valor a cada record
            For Fila = 0 To m_dSetColaTrabajoSellado.Tables(0).Rows.Count - 1


                m_dSetColaTrabajoSellado.Tables(0).Rows(Fila)(8) = 0

            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    'Comprueba el estado de los documentos del Mismo Expediente y marca los documentos, si corresponde
    Private Sub CompruebaDocumentosSolidariosSeleccion(ByVal iFilaSeleccionada As Integer)
        Dim bSeleccionable As Boolean
        Dim dtFechaEntrada As String
        Dim Codigo_Documento As String
        Dim fila As Integer

        Try

            ' The writes below change checkbox cells, which would otherwise run this method
            ' again for every changed row.
            m_bLanzarEvento = False

            'UNICAMENTE PARA LOS SELECCIONADOS
            With m_frmMeFormColaTrabajoSellado.GridColaSellado

                'Si el documento está seleccionado
                If .Item(iFilaSeleccionada, Columnas.seleccion + 1).Text() = 1 Then
                    Codigo_Documento = .Item(iFilaSeleccionada, Columnas.id_expediente + 1).Text
                    dtFechaEntrada = .Item(iFilaSeleccionada, Columnas.fecha_entrada + 1).Text

                    If Codigo_Documento <> "" Then


                        ' Data rows are numbered 1 to RecordCount because row 0 is the header.
                        ' The clicked row matches itself and is simply rewritten with the same
                        ' value.
                        For fila = 1 To .Binder.RecordCount

                            ' The date mode is tested first, so when both flags are True the
                            ' narrower rule (same case and same entry date) applies.
                            If m_bSelecciónSolidariaDocsExpFechaEntrada = True Then

                                'Buscamos documentos del mismo expediente con la misma 'fecha_entrada'
                                'Y los seleccionamos. 
                                bSeleccionable = (.Item(fila, Columnas.id_expediente + 1).Text = Codigo_Documento AndAlso .Item(fila, Columnas.fecha_entrada + 1).Text = dtFechaEntrada)
                                If bSeleccionable = True Then
                                    'Documento a seleccionar
                                    .Item(fila, Columnas.seleccion + 1).Text = .Item(iFilaSeleccionada, Columnas.seleccion + 1).Text
                                End If

                            ElseIf m_bSelecciónSolidariaDocsExp = True Then

                                'Buscamos documentos del mismo expediente
                                'Y los seleccionamos. 
                                bSeleccionable = (.Item(fila, Columnas.id_expediente + 1).Text = Codigo_Documento)
                                If bSeleccionable = True Then
                                    'Documento a seleccionar
                                    .Item(fila, Columnas.seleccion + 1).Text = .Item(iFilaSeleccionada, Columnas.seleccion + 1).Text
                                End If
                            End If

                        Next fila

                    End If

                End If

            End With

            m_bLanzarEvento = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

End Class
