' Drives the work-queue states form by fetching documents filtered by state and entry dates from
' the server-side Documento component into a DataSet. The first table of that DataSet is bound to
' GridColaSellado and its Estados_Documento table to the state combo. FormColaTrabajoEstados_Load
' must run first: it sets the default dates, fills the DataSet and binds the combo. Refrescar and
' RefrescarDel then replace the DataSet, rebind and restyle the grid through
' Configura_Columnas_Grid, and show the new record count. IraDocumento reads ids from the current
' grid row and hands a new FormDocumentos to the owner through the FormShow event.
Imports Generic.UtilityForms
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.RegistroDocumental

Public Class FormColaTrabajoEstadosCode
    'Definimos los objetos que utilizaremos
    Dim m_frmMeFormColaTrabajoEstados As FormColaTrabajoEstados
    ''' <summary>
    ''' Replaced whole on each reload; the grid binds Tables(0) and the combo binds its
    ''' Estados_Documento table.
    ''' </summary>
    Dim m_dSetColaTrabajoEstados As DataSet
    ''' <summary>
    ''' False while a refresh rebuilds the grid, true again once Configura_Columnas_Grid has run on
    ''' the new data.
    ''' </summary>
    Dim m_bLanzarEvento As Boolean

#Region "Declaración de eventos"
    'Evento utilizado para abrir ventanas/formularios desde fuera del objeto
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
#End Region

#Region "Constructores"
    Sub New(ByRef frmFormColaTrabajoEstados As FormColaTrabajoEstados)
        Try
            'Guardamos los formularios
            m_frmMeFormColaTrabajoEstados = frmFormColaTrabajoEstados
        Catch exLog As LogSavedException
            ' A LogSavedException has already been logged, so it passes up unchanged; any other
            ' exception is written to the remote log and replaced by a LogSavedException so
            ' callers higher up do not log it a second time.
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos"
    Friend Sub FormColaTrabajoEstados_Load()
        Try
            m_frmMeFormColaTrabajoEstados.TextoBoxRegistros.Text = ""
            m_frmMeFormColaTrabajoEstados.TextoBoxRegistros.ChangeDisplayMode(Gui.DisplayModes.View)
            m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaI.Checked = True
            ' Value receives a short date string that converts back to a Date, so the time is
            ' dropped; run at 15:20, the pickers hold today 00:00 and tomorrow 00:00.
            m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaI.Value() = Now.ToShortDateString
            m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaII.Value() = Now.AddDays(1).ToShortDateString
            ' The DataSet must exist before CargarComboEstados, which binds the combo to a table
            ' of this same DataSet.
            With Me
                'Rellenamos datos
                .CargarDataSetColaTrabajoEstados(-1, m_frmMeFormColaTrabajoEstados.comboEstadosDocumento.SelectedValue, m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaI.Value.ToShortDateString, m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaII.Value.ToShortDateString)
            End With

            'Rellenamos la combo de los Estados, y la ejecutamos.
            CargarComboEstados()

            ' Binds the grid to the DataSet just loaded, so the record count below reflects the
            ' new rows.
            Configura_Columnas_Grid()
            'Para que una vez configurada la grid pueda realizar acciones.
            m_bLanzarEvento = True
            m_frmMeFormColaTrabajoEstados.TextoBoxRegistros.Text = m_frmMeFormColaTrabajoEstados.GridColaSellado.Binder.RecordCount

        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the grid for the current combo state and dates, passing -1 as the delegation
    ''' argument.
    ''' </summary>
    Friend Sub Refrescar()
        Try
            Dim sdtFechaInicial As String
            Dim sdtFechaFinal As String
            ' Cleared first so the flag stays false while the old table is replaced and the grid
            ' reconfigured.
            m_bLanzarEvento = False

            m_frmMeFormColaTrabajoEstados.TextoBoxRegistros.Text = ""

            ' Commits any pending edit in the current cell before the grid is rebound to a new
            ' table.
            Me.m_frmMeFormColaTrabajoEstados.GridColaSellado.CurrentCell.ConfirmChanges()
            'Rellenamos datos
            If m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaI.Checked = True Then
                sdtFechaInicial = m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaI.Value.ToShortDateString
            End If
            If m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaII.Checked = True Then
                sdtFechaFinal = m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaII.Value.ToShortDateString
            End If
            ' The loader reads the combo and the checked pickers itself, sending an empty string
            ' for an unchecked picker.
            CargarDataSetColaTrabajoEstados(-1, m_frmMeFormColaTrabajoEstados.comboEstadosDocumento.SelectedValue, sdtFechaInicial, sdtFechaFinal)


            Configura_Columnas_Grid()
            m_bLanzarEvento = True
            m_frmMeFormColaTrabajoEstados.TextoBoxRegistros.Text = m_frmMeFormColaTrabajoEstados.GridColaSellado.Binder.RecordCount
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as Refrescar, except that it passes EstadoDeUsuario.CodigoDelegacion as the
    ''' delegation argument and writes the record count before setting the flag.
    ''' </summary>
    Friend Sub RefrescarDel()
        Try
            Dim sdtFechaInicial As String
            Dim sdtFechaFinal As String
            m_bLanzarEvento = False

            m_frmMeFormColaTrabajoEstados.TextoBoxRegistros.Text = ""

            Me.m_frmMeFormColaTrabajoEstados.GridColaSellado.CurrentCell.ConfirmChanges()
            'Rellenamos datos
            If m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaI.Checked = True Then
                sdtFechaInicial = m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaI.Value.ToShortDateString
            End If
            If m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaII.Checked = True Then
                sdtFechaFinal = m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaII.Value.ToShortDateString
            End If
            CargarDataSetColaTrabajoEstados(EstadoDeUsuario.CodigoDelegacion, m_frmMeFormColaTrabajoEstados.comboEstadosDocumento.SelectedValue, sdtFechaInicial, sdtFechaFinal)


            Configura_Columnas_Grid()
            m_frmMeFormColaTrabajoEstados.TextoBoxRegistros.Text = m_frmMeFormColaTrabajoEstados.GridColaSellado.Binder.RecordCount
            m_bLanzarEvento = True
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Takes the expediente id from grid column 2 and the document id from column
    ''' Columnas.id_documento (value 1) of the current row. It builds a FormDocumentos with both ids
    ''' and raises FormShow with True, so the listener opens it as a child form. It does nothing
    ''' when the grid has no records.
    ''' </summary>
    Friend Sub IraDocumento()
        'Obtenemos los valores de la grid necesarios para cargar el formulario de Registo Documental
        'Y lanzamos el evento
        Try
            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer

            With Me.m_frmMeFormColaTrabajoEstados.GridColaSellado
                'Solo si existe, si  no nos saltamos.
                If .Binder.RecordCount > 0 Then
                    'Todas las líneas seleccionadas.
                    If .CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0 Then
                        ' Row 0 or -1 is not a data row, so the first data row is made current
                        ' without activating the cell, and its values are read instead.
                        .CurrentCell.SetCurrentCellNoActivate(1, 0)
                    End If
                    'Obtenemos los valores de la columna que contiene el valor del Id Expediente
                    iIdExpediente = .Item(.CurrentCell.RowIndex, 2).CellValue()
                    'Obtenemos los valores de la columna que contiene el valor del Id Documento
                    iIdDocumento = .Item(.CurrentCell.RowIndex, Columnas.id_documento).CellValue()

                    'Pasamos los valores necesarios al crear el nuevo formulario (WinForm)
                    Dim frm As New FormDocumentos(iIdDocumento, iIdExpediente)

                    'Lanzamos el evento del form, con la intención de lanzar el formulario y que sea hijo del indicador de la propiedad FormOwner
                    RaiseEvent FormShow(frm, True)
                End If
            End With
        Catch exLog As LogSavedException
            ' Errors stop here and are shown in a message box instead of being rethrown; an
            ' already logged error shows its own message.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Rebinds the grid to Tables(0) and reapplies cell types, widths, hidden columns and the date
    ''' format, so it must run after every DataSet reload.
    ''' </summary>
    Private Sub Configura_Columnas_Grid()
        Try
            With Me.m_frmMeFormColaTrabajoEstados.GridColaSellado

                .SuspendLayout()
                ' Batches the changes below so the grid repaints once at EndUpdate instead of once
                ' per setting.
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                'Sólo queremos que el usuario modifique las celdas marcadas.
                .EnableAddNew = False
                ' Edit stays on so the checkbox cells can be changed, while adding and removing
                ' rows are turned off.
                .EnableEdit = True
                .EnableRemove = False

                'Carga del DataSet
                Me.m_frmMeFormColaTrabajoEstados.GridColaSellado.Bind(Me.m_dSetColaTrabajoEstados.Tables(0))
                Me.m_frmMeFormColaTrabajoEstados.GridColaSellado.ChangeDisplayMode(Gui.DisplayModes.EditSelection)

                ' Columns 0 to 3 and column 5 become checkbox cells; column 4 keeps its default
                ' type.
                .SetColumnCellType(0, WinDataGrid.CellTypes.CheckBox)
                .SetColumnCellType(1, WinDataGrid.CellTypes.CheckBox)
                .SetColumnCellType(2, WinDataGrid.CellTypes.CheckBox)
                .SetColumnCellType(3, WinDataGrid.CellTypes.CheckBox)
                .SetColumnCellType(5, WinDataGrid.CellTypes.CheckBox)
                'Ocultamos  las columnas de identificador
                .Model.ColWidths(1) = 0
                .Model.ColWidths(2) = 0
                .Model.ColWidths(3) = 95
                .Model.ColWidths(4) = 280
                .Model.ColWidths(5) = 150
                .Model.ColWidths(6) = 110

                ' Overrides the earlier width of 0, so column 2 ends at 30 pixels; SetColHidden
                ' below hides it anyway.
                .Model.ColWidths(2) = 30
                .Model.ColWidths(7) = 80

                ' Shows internal column 5 as day-month-year with hours, minutes and seconds, for
                ' example 05-03-24 14:07.09.
                .Binder.InternalColumns(5).StyleInfo.Format = "dd-MM-yy HH:mm.ss"
                ' Hides the range from column 1 to column 2.
                .SetColHidden(1, 2, True)
                'Borramos el puntero de mano
                .ShowHandCursor = False
                ' True makes the grid repaint everything changed since BeginUpdate.
                .EndUpdate(True)
                .ResumeLayout()
            End With
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'Sustituye al dataset de los estados del grid con los valores actuailes
    Private Sub CargarDataSetColaTrabajoEstados(ByVal iIdDelegacion As Integer, ByVal iIdEstado As Integer, ByVal sdtFechaInicial As String, ByVal sdtFechaFinal As String)
        ' The query state comes from the combo's SelectedValue, and the dates come from whichever
        ' pickers are checked at call time.
        Try
            Dim objDocumentoBD As ComponentesDeServidor.RegistroDocumental.Documento = New ComponentesDeServidor.RegistroDocumental.Documento()

            Dim sdtFechaInicioIntroducida As String = ""
            Dim sdtFechaFinalIntroducida As String = ""

            ' An unchecked picker leaves its date as an empty string in the server call.
            If m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaI.Checked = True Then
                sdtFechaInicioIntroducida = m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaI.Value.ToShortDateString
            End If
            If m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaII.Checked = True Then
                sdtFechaFinalIntroducida = m_frmMeFormColaTrabajoEstados.WinDateTimePickerFechaEntradaII.Value.ToShortDateString
            End If
            objDocumentoBD = New ComponentesDeServidor.RegistroDocumental.Documento()
            ' The returned DataSet replaces the previous one whole; the grid and combo see it only
            ' once they are rebound.
            m_dSetColaTrabajoEstados = objDocumentoBD.DameDocumentosCuyoEstado(m_frmMeFormColaTrabajoEstados.comboEstadosDocumento.SelectedValue, Nothing, Nothing, sdtFechaInicioIntroducida, sdtFechaFinalIntroducida, iIdDelegacion)
        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex) 'Almacenamos el error en el log de errores
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub FormColaTrabajoEstados_Closed()
        ' The call is wrapped in the same log-once handler as every other method here.
        Try
            'Puesto para que se puedan implementar nuevas funcionalidades.
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Runs for each cell the grid draws and hides its buttons, so checkbox cells show only their
    ''' boxes.
    ''' </summary>
    Friend Sub GridColaSellado_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        'Si tenemos más de un checkbox en cada fila, no nos interesa ver el botón.
        Try
            e.Style.ShowButtons = GridShowButtons.Hide
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    'Rellenamos la combo.
    Private Sub CargarComboEstados()
        'Cargamos el Combo
        Try
            ' Bound once during load; later refreshes replace the DataSet, but the combo keeps the
            ' table it was first given.
            m_frmMeFormColaTrabajoEstados.comboEstadosDocumento.DataSource = Me.m_dSetColaTrabajoEstados.Tables("Estados_Documento")
            m_frmMeFormColaTrabajoEstados.comboEstadosDocumento.DisplayMember = "Descripcion"
            m_frmMeFormColaTrabajoEstados.comboEstadosDocumento.ValueMember = "id_estado_documento"
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Columnas del grid"
    'Columnas de forma absoluta, así es más menejable.
    Private Enum Columnas
        ''' <summary>
        ''' Values start at 0, so id_expediente is 0 and id_documento is 1; IraDocumento uses the
        ''' id_documento value directly as a grid column index.
        ''' </summary>
        id_expediente
        id_documento
        documento_codigo
        documento_titulo
        Descripcion
        fecha_inicial
        usuario
    End Enum


#End Region

End Class
