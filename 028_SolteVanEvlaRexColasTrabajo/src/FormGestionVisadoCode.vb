' Each reload turns the state checkboxes, the date pickers, the chosen reviewer and the checked
' delegations into one server query. The returned table is then pruned in memory, three display
' columns are appended, and the grid is rebound. Two flags coordinate the handlers.
' m_bLanzarEvento suppresses reloads and icon painting while code is toggling checkboxes, and
' m_bBloquearHilo stops reloads while the grid is editable, so pending edits are not replaced. A
' background loop counts sleep ticks and marshals Refrescar onto the UI thread. Editing starts in
' Editar or EnRevision and ends in buttonGuardar_Click, which checks for duplicates before sending
' the dataset to ActualizaGestionVisado, or in buttonCancelar_Click, which reloads.
Imports Generic
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad.Permisos


''' <summary>
''' Controller for FormGestionVisado. It loads the work queue through
''' DameDocumentosEstadosPesoCache, filters it by the state checkboxes, binds it to
''' GridGestionVisado and reloads it from a background thread. TORNERA switches between two
''' layouts and two sets of states.
''' </summary>
Public Class FormGestionVisadoCode
    'Indica cada cuanto se refesca la tabla de resultados
    Dim sleep_time_thread As Integer

    'Variables miembro que hacen referencia a las propiedades del formulario mefrm
    Private m_MefrmFormGestionVisado As FormGestionVisado

    'DataSet que contiene el resultado de la consulta de los documentos
    Private m_dSetGestionVisado As DataSet
    'DataSet que contiene el resultado de la consulta de los visadores
    Private m_dSetVisadores As DataSet
    'Dataset con los pesos
    Private m_dSetPesos As DataSet

    'Flag de estado donde se indica cuando se recarga el grid
    Private m_bLanzarEvento As Boolean
    'Flag que indica cuando los documentos se estan visando y el combo de los
    'visadores no esta disponible
    Private m_bBloquearHilo As Boolean

    'Thread para hacer refrescar el grid automaticamente cada cierto tiempo
    Private m_oThreadRefresh As Threading.Thread

    ''' <summary>
    ''' Counts the sleep ticks of RefreshThread since the last automatic reload. Each tick lasts
    ''' sleep_time_thread seconds, and a reload fires once the count reaches the form's
    ''' m_iPeriodoRefrescoDelHilo. For example, a 10-second interval with a period of 6 reloads
    ''' roughly every 60 seconds.
    ''' </summary>
    Private m_iCuentaHiloRefresco As Integer

#Region " Control FormShow"
    ''' <summary>
    ''' Raised whenever another form (document, expediente or structure view) has to be shown. The
    ''' host decides how to display it, and every navigation method of this class goes through this
    ''' event.
    ''' </summary>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)
    ''' <summary>
    ''' Parameterless signature used to marshal Refrescar from the background thread onto the form's
    ''' UI thread with Control.Invoke.
    ''' </summary>
    Private Delegate Sub FunctionRefresh()
#End Region


    'Sirve para saber como estaban las delegaciones antes de salir del formulario
    Private m_iSelectedItemsDel() As Byte


#Region "Inicialización"
    ''' <summary>
    ''' Keeps the form reference and, outside TORNERA, builds the two lookup tables the grid combos
    ''' need. Nothing is bound here; binding happens in FormGestionVisado_Load and
    ''' Configura_Columnas_Grid.
    ''' </summary>
    Public Sub New(ByRef frmFormGestionVisado As FormGestionVisado)
        MyBase.New()

        Try

            m_MefrmFormGestionVisado = frmFormGestionVisado

            ' With TORNERA on, neither the reviewer table nor the weight table is built. Every
            ' later use of m_dSetVisadores, m_dSetPesos and sleep_time_thread therefore sits
            ' behind a TORNERA = False check or runs only from the thread started in that layout.
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                'DataSets de combos
                Dim oAdminSeguridad As New ComponentesDeServidor.Seguridad.AdminSeguridad()

                'leemos el valor de la constante del fichero de configuración 
                sleep_time_thread = CInt(System.Configuration.ConfigurationSettings.AppSettings("IntervaloRefrescoGestionVisado"))

                m_dSetVisadores = New DataSet()
                ' Copy is needed because a DataTable that already belongs to another DataSet
                ' cannot be added to a second one. The list holds users with the Visado
                ' functionality in the connected user's delegation and feeds both cboVisadores and
                ' the reviewer column of the grid.
                m_dSetVisadores.Tables.Add(oAdminSeguridad.GetUsuariosConPermisos(EvlaRex.Seguridad.Permisos.Funcionalidades.Visado, EstadoDeUsuario.CodigoDelegacion).Copy)

                m_dSetPesos = New DataSet
                m_dSetPesos.Tables.Add(New DataTable)
                ' Lookup for the weight combo: Id_Peso is the value stored in the row and Peso is
                ' the text shown. The string arguments such as "5" are converted to Int32 by the
                ' typed column when the row is added.
                m_dSetPesos.Tables(0).Columns.Add("Id_Peso", Type.GetType(("System.Int32")))
                m_dSetPesos.Tables(0).Columns.Add("Peso", Type.GetType(("System.Int32")))
                m_dSetPesos.Tables(0).Columns("Peso").DefaultValue = 0
                m_dSetPesos.Tables(0).Rows.Add(0, "0")
                m_dSetPesos.Tables(0).Rows.Add(5, "5")
                m_dSetPesos.Tables(0).Rows.Add(10, "10")
                m_dSetPesos.Tables(0).Rows.Add(20, "20")
                m_dSetPesos.Tables(0).Rows.Add(30, "30")
                m_dSetPesos.Tables(0).Rows.Add(40, "40")

                m_dSetPesos.Tables(0).Rows.Add(60, "60")
                m_dSetPesos.Tables(0).Rows.Add(80, "80")
                m_dSetPesos.Tables(0).Rows.Add(100, "100")
            End If

        Catch exLog As Log.LogSavedException
            ' A LogSavedException means the error is already in the remote log, so it is rethrown
            ' untouched. Any other exception is logged once and replaced by LogSavedException, so
            ' callers higher up do not log it again; the same pattern repeats through the class.
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Sets up the form in one of two layouts, fills the lists, starts the refresh thread when
    ''' TORNERA is off, runs the first Refrescar, and finally decides the weight total's visibility
    ''' and whether the reviewer combo is enabled, based on permissions.
    ''' </summary>
    Friend Sub FormGestionVisado_Load()
        Dim dFechaEntrada As DateTime

        Try
            ' Reloads are switched off while the controls are prepared, because each Checked
            ' assignment below can fire a CheckedChanged handler. The flag is switched on again
            ' just before the single Refrescar call, so the grid is loaded once with the final
            ' filter.
            m_bLanzarEvento = False

            'Inicializamos la fecha a la hora actual menos la constante 
            If IsNumeric(System.Configuration.ConfigurationSettings.AppSettings("PeriodoVisualizacionGestionVisado")) Then
                ' The window opens PeriodoVisualizacionGestionVisado days ago and ends now; for
                ' example, a setting of 30 gives a 30-day window. A non-numeric or missing setting
                ' leaves both pickers as designed.
                dFechaEntrada = Now.AddDays(-CDbl(System.Configuration.ConfigurationSettings.AppSettings("PeriodoVisualizacionGestionVisado")))
                m_MefrmFormGestionVisado.WinDateTimePickerFechaEntradaI.Checked = True
                m_MefrmFormGestionVisado.WinDateTimePickerFechaEntradaI.Value = dFechaEntrada
                m_MefrmFormGestionVisado.WinDateTimePickerFechaEntradaII.Value = Now
            End If


            ' Without TORNERA the delegation list is always loaded, but only users of the
            ' CodDelegacionDigital delegation see it. For everyone else it stays hidden with just
            ' their own delegation checked by CargarListViewDelegacionesUsuario, and that is what
            ' the query uses.
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                'Por defecto no se muestran los CFO en no tramitado
                m_MefrmFormGestionVisado.CheckBoxCFONoDiligenciados.Visible = False
                'Controlamos el visado de cada visador por delegación
                If EstadoDeUsuario.CodigoDelegacion = System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital") Then
                    m_MefrmFormGestionVisado.checkedListDelegaciones.Visible = True
                Else
                    m_MefrmFormGestionVisado.checkedListDelegaciones.Visible = False
                End If
                'Cargamos la lista con las delegaciones que tiene asociadas el usuario conectado
                CargarListViewDelegacionesUsuario()
                'Carga combo visadores
                CargaComboVisadores()

                ' Digital-delegation users start filtered on their own reviewer id. Other users
                ' start with whatever item the combo selects after binding.
                If EstadoDeUsuario.CodigoDelegacion = System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital") Then
                    m_MefrmFormGestionVisado.cboVisadores.SelectedValue = EstadoDeUsuario.IdEntidadUsuario
                End If

                ' The refresh thread is started only in this layout. Its reloads run on the UI
                ' thread through Invoke, so they cannot overlap the Refrescar call made further
                ' down.
                ArrancarHiloRefresco()

                m_MefrmFormGestionVisado.picturePendienteAprobadoTecnico.Visible = True
                m_MefrmFormGestionVisado.picturePendienteAprobadoTecnicoCorregido.Visible = True
                m_MefrmFormGestionVisado.picturePendienteEnvio.Visible = False
                m_MefrmFormGestionVisado.picturePendienteModificacionesTecnicas.Visible = True
                m_MefrmFormGestionVisado.PictureAprobadoTecnico.Visible = True
                m_MefrmFormGestionVisado.PicturePreparadoParaRetirar.Visible = True
                m_MefrmFormGestionVisado.CheckBoxPendienteEnvio.Visible = False

                ' Default filter: only documents pending technical approval. Visado mode
                ' (CheckBoxAprobadoTecnico) and the modifications state start off.
                m_MefrmFormGestionVisado.checkboxPendientesAprobadoTecnico.Checked = True
                m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Checked = False
                m_MefrmFormGestionVisado.CheckBoxPendientesModificacionesTecnicas.Checked = False
                m_MefrmFormGestionVisado.CheckBoxAprobadoTecnico.Checked = False

                ' The save/cancel panel stays disabled until Editar or EnRevision switches the
                ' grid into edit mode.
                m_MefrmFormGestionVisado.panelBotones.Enabled = False


                'Nota:El rol del revisador administrativo y dibujante no tiene acceso a los documentos una vez estan visados

                If Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.PuedeGestionarVisado) = True Then
                    ' Users who may manage reviewing start with both administrative filters off
                    ' and see every pending row. Others start with
                    ' CheckBoxPendienteAprobadoAdministrativo checked, which makes Refrescar drop
                    ' rows whose Rev_Administrativa value equals PendienteRevisionAdministrativa.
                    m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Checked = False
                    m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Checked = False
                Else
                    m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Checked = False
                    m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Checked = True
                End If

            Else

                ' TORNERA layout: single delegation, no reviewer filter and whole-row selection.
                ' The query states come only from checkboxPendientesAprobadoTecnico and
                ' CheckBoxAprobadoTecnico, which CargarDataSetGestionVisado maps to
                ' RetenidoTecnico and AprobadoAdministrativo. Both are checked and hidden below,
                ' so the user cannot change which states are queried.
                m_MefrmFormGestionVisado.CheckBoxCFONoDiligenciados.Visible = False

                ' se quita del estudio que se puedan visar sin revision administrativa

                m_MefrmFormGestionVisado.checkedListDelegaciones.Visible = False

                m_MefrmFormGestionVisado.GridGestionVisado.AllowSelection = Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row

                m_MefrmFormGestionVisado.cboVisadores.Visible = False
                m_MefrmFormGestionVisado.Labelusuario.Visible = False


                m_MefrmFormGestionVisado.panelBotones.Visible = False
                m_MefrmFormGestionVisado.picturePendienteAprobadoTecnico.Visible = False
                m_MefrmFormGestionVisado.picturePendienteAprobadoTecnicoCorregido.Visible = False
                m_MefrmFormGestionVisado.picturePendienteEnvio.Visible = False
                m_MefrmFormGestionVisado.picturePendienteModificacionesTecnicas.Visible = False
                m_MefrmFormGestionVisado.PictureAprobadoTecnico.Visible = False
                m_MefrmFormGestionVisado.PicturePreparadoParaRetirar.Visible = False


                ' Handlers do nothing while m_bLanzarEvento is False, so only the final states
                ' matter. CheckBoxPendienteEnvio ends checked and becomes the flag argument of the
                ' TORNERA query. CheckBoxPendientesModificacionesTecnicas adds no state in this
                ' layout.
                m_MefrmFormGestionVisado.CheckBoxPendientesModificacionesTecnicas.Checked = False
                m_MefrmFormGestionVisado.CheckBoxPendienteEnvio.Checked = True
                m_MefrmFormGestionVisado.CheckBoxPendientesModificacionesTecnicas.Checked = True
                m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Checked = False
                m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Visible = False
                m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Checked = False
                m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Visible = False

                m_MefrmFormGestionVisado.labelRevisadoAdm.Visible = False

                m_MefrmFormGestionVisado.checkboxPendientesAprobadoTecnico.Checked = True
                m_MefrmFormGestionVisado.CheckBoxAprobadoTecnico.Checked = True
                m_MefrmFormGestionVisado.CheckBoxPendientesModificacionesTecnicas.Visible = False
                m_MefrmFormGestionVisado.CheckBoxAprobadoTecnico.Visible = False
                m_MefrmFormGestionVisado.CheckBoxPendienteEnvio.Visible = False
                m_MefrmFormGestionVisado.checkboxPendientesAprobadoTecnico.Visible = False
                m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Visible = False

            End If

            ' Both text boxes are read-only outputs: the row count and the summed weight that
            ' Refrescar fills after each reload.
            m_MefrmFormGestionVisado.TextoBoxRegistros.ChangeDisplayMode(Gui.DisplayModes.View)
            m_MefrmFormGestionVisado.textboxpeso.ChangeDisplayMode(Gui.DisplayModes.View)


            If ComponentesDeServidor.Constantes.TORNERA Then
                m_MefrmFormGestionVisado.labelpeso.Visible = False
                m_MefrmFormGestionVisado.textboxpeso.Visible = False
            End If

            ' The first load must follow the flag change, because Refrescar returns without doing
            ' anything while m_bLanzarEvento is False.
            m_bLanzarEvento = True
            Refrescar()


            ' The weight total and the reviewer combo start hidden or disabled. The two checks
            ' below turn them back on depending on layout and permissions.
            m_MefrmFormGestionVisado.labelpeso.Visible = False
            m_MefrmFormGestionVisado.textboxpeso.Visible = False

            m_MefrmFormGestionVisado.cboVisadores.Enabled = False

            ' Outside TORNERA, either PuedeVisarYRetener or PuedeVisarSinRevAdm shows the weight
            ' total and lets the user filter by another reviewer.
            If ComponentesDeServidor.Constantes.TORNERA = False AndAlso (Seguridad.Permisos.PermisosUsuario.TienePermisosPara(EvlaRex.Seguridad.Permisos.Funcionalidades.PuedeVisarYRetener) Or PermisosUsuario.TienePermisosPara(EvlaRex.Seguridad.Permisos.Funcionalidades.PuedeVisarSinRevAdm)) Then
                m_MefrmFormGestionVisado.labelpeso.Visible = True
                m_MefrmFormGestionVisado.textboxpeso.Visible = True
                m_MefrmFormGestionVisado.cboVisadores.Enabled = True

            End If
            ' The Then branch is empty on purpose. The combo is also enabled, outside TORNERA, for
            ' users without PuedeGestionarVisado. It stays disabled only under TORNERA or for
            ' managing users who hold neither review permission.
            If ComponentesDeServidor.Constantes.TORNERA OrElse Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.PuedeGestionarVisado) = True Then
            Else
                m_MefrmFormGestionVisado.cboVisadores.Enabled = True

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    '''-------------------------------------------------------------------------------
    ''' Procedure:  buttonGuardar_Click
    ''' <summary>
    ''' Se lanza cuando el usuario hace click en el boton guardar
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    '''-------------------------------------------------------------------------------
    Friend Sub buttonGuardar_Click()
        ' Validates the edited rows, sends the whole dataset to the server and then leaves edit
        ' mode. A duplicate reviewer/workflow pair stops the save before anything is sent.
        Dim iPos As Integer
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim bOk As Boolean
        Dim bDocumentosRepetidos As Boolean

        Try

            m_MefrmFormGestionVisado.Cursor = Cursors.WaitCursor
            ' ConfirmChanges pushes the value still being typed into the bound DataRow, and moving
            ' to column 1 ends the cell edit. The duplicate check and ActualizaGestionVisado then
            ' see the last change.
            m_MefrmFormGestionVisado.GridGestionVisado.CurrentCell.ConfirmChanges()
            m_MefrmFormGestionVisado.GridGestionVisado.CurrentCell.MoveTo(m_MefrmFormGestionVisado.GridGestionVisado.CurrentCell.RowIndex, 1)

            bOk = True

            With m_MefrmFormGestionVisado.GridGestionVisado
                ' Grid rows are 1-based because row 0 is the header, hence iPos + 1. Columns 16
                ' and 3 carry the reviewer id and the workflow object id. The first duplicate
                ' found stops the loop and shows the document code from column 9.
                For iPos = 0 To .Binder.RecordCount - 1
                    bDocumentosRepetidos = CompruebaDocumentoVisadorRepetido(.Item(iPos + 1, 16).Text, .Item(iPos + 1, 3).Text)
                    If bDocumentosRepetidos Then
                        Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageDocumentoVisadorRepetido") & " " & (.Item(iPos + 1, 9).Text))
                        bOk = False
                        Exit For
                    End If
                Next iPos
            End With

            'Guardamos si esta ok
            If bOk Then
                ' Blocks reloads while saving, so neither the background thread nor a menu refresh
                ' rebinds the grid mid-save. While it is set, Refrescar returns at once; the
                ' Finally block clears it after a successful save.
                m_bBloquearHilo = True

                oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento()
                'Actualizamos los datos de pendiente de revision administrativa
                oDocumento.ActualizaGestionVisado(m_dSetGestionVisado, EstadoDeUsuario.UsuarioConectado)
                ' Resets every row to Unchanged once the server call has returned, so the local
                ' row states match what was just saved.
                m_dSetGestionVisado.AcceptChanges()

                m_MefrmFormGestionVisado.GridGestionVisado.EnableEdit = False
                Refrescar()
            End If

            m_MefrmFormGestionVisado.GridGestionVisado.EnableEdit = False

            If ComponentesDeServidor.Constantes.TORNERA = False Then
                If Not m_MefrmFormGestionVisado.WinMenuCompendiar Is Nothing Then
                    m_MefrmFormGestionVisado.WinMenuCompendiar.Enabled = False
                End If

                ' EnableEdit was set to False just above, so this test always takes the Else
                ' branch here and hides selection column 28.
                If ((Not ComponentesDeServidor.Constantes.TORNERA) And EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara(EvlaRex.Seguridad.Permisos.Funcionalidades.PuedeVisarYRetener)) AndAlso m_MefrmFormGestionVisado.GridGestionVisado.EnableEdit Then
                    'se puede editar, mostramos la columna de seleccion
                    m_MefrmFormGestionVisado.GridGestionVisado.SetColHidden(28, 28, False)
                Else
                    'se oculta la columna de seleccion
                    m_MefrmFormGestionVisado.GridGestionVisado.SetColHidden(28, 28, True)
                End If
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            ' Only a successful save leaves edit mode. After a failed duplicate check, the panel
            ' and the reload lock stay as Editar set them, so Save or Cancel remain available.
            If bOk Then
                m_MefrmFormGestionVisado.GridGestionVisado.EnableEdit = False
                m_MefrmFormGestionVisado.panelBotones.Enabled = False
                m_MefrmFormGestionVisado.WinMenuRefrescar.Enabled = True

                m_bBloquearHilo = False

            End If
            m_MefrmFormGestionVisado.Cursor = Cursors.Default
        End Try


    End Sub

    ''' <summary>
    ''' Leaves edit mode without saving. Pending grid changes are discarded because Refrescar loads
    ''' a fresh dataset and rebinds the grid to it.
    ''' </summary>
    Public Sub buttonCancelar_Click()
        'Cancelar
        Try
            m_MefrmFormGestionVisado.panelBotones.Enabled = False
            m_MefrmFormGestionVisado.WinMenuRefrescar.Enabled = True
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                If Not m_MefrmFormGestionVisado.WinMenuCompendiar Is Nothing Then
                    m_MefrmFormGestionVisado.WinMenuCompendiar.Enabled = False
                End If

                ' Moving the current cell to column 0 takes it off any editable column before edit
                ' mode is switched off.
                m_MefrmFormGestionVisado.GridGestionVisado.CurrentCell.MoveTo(m_MefrmFormGestionVisado.GridGestionVisado.CurrentCell.RowIndex, 0)
            End If

            ' The lock must be cleared before Refrescar; otherwise the reload would be skipped and
            ' the edited values would stay on screen.
            m_bBloquearHilo = False
            m_MefrmFormGestionVisado.GridGestionVisado.EnableEdit = False

            Refrescar()

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Turns a click on certain columns into navigation to another form. It does this only when the
    ''' grid is not editable, so in edit mode clicks edit cells instead.
    ''' </summary>
    Friend Sub GridGestionVisado_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Dim iChoice As Integer

        Try


            If m_MefrmFormGestionVisado.GridGestionVisado.EnableEdit = False Then

                With m_MefrmFormGestionVisado.GridGestionVisado
                    If ComponentesDeServidor.Constantes.TORNERA = False Then
                        ' e.RowIndex > 0 skips the header row. Document code (9) or title (11)
                        ' opens the document, and column 12 opens the expediente. Before
                        ' navigating, the current cell is moved to column 1 without activating an
                        ' editor.
                        If e.RowIndex > 0 AndAlso (.CurrentCell.ColIndex = 9 Or .CurrentCell.ColIndex = 11) Then
                            m_MefrmFormGestionVisado.Cursor = Cursors.WaitCursor
                            .CurrentCell.SetCurrentCellNoActivate(.CurrentCell.RowIndex, 1)
                            IrAlDocumento()
                            m_MefrmFormGestionVisado.Cursor = Cursors.Default
                        End If

                        If e.RowIndex > 0 AndAlso .CurrentCell.ColIndex = 12 Then
                            m_MefrmFormGestionVisado.Cursor = Cursors.WaitCursor
                            .CurrentCell.SetCurrentCellNoActivate(.CurrentCell.RowIndex, 1)
                            IrAlExpediente()
                            m_MefrmFormGestionVisado.Cursor = Cursors.Default
                        End If

                        If ComponentesDeServidor.Constantes.TORNERA = False Then
                            ' The antecedent column often has no value; a DBNull cell is ignored
                            ' instead of trying to resolve an empty code.
                            If e.RowIndex > 0 AndAlso .CurrentCell.ColIndex = 10 AndAlso Not .Item(e.RowIndex, 10).CellValue Is DBNull.Value Then
                                m_MefrmFormGestionVisado.Cursor = Cursors.WaitCursor
                                .CurrentCell.SetCurrentCellNoActivate(.CurrentCell.RowIndex, 1)
                                IrAlAntecedente()
                                m_MefrmFormGestionVisado.Cursor = Cursors.Default
                            End If
                        End If
                    Else

                        ' TORNERA: any click in columns 6 to 14 opens the document for the current
                        ' row.
                        If e.RowIndex > 0 AndAlso .CurrentCell.ColIndex > 5 And .CurrentCell.ColIndex < 15 Then
                            m_MefrmFormGestionVisado.Cursor = Cursors.WaitCursor
                            IrAlDocumento()
                            m_MefrmFormGestionVisado.Cursor = Cursors.Default
                        End If

                    End If
                End With
            End If

        Catch exLog As Log.LogSavedException
            m_MefrmFormGestionVisado.Cursor = Cursors.Default
            Throw exLog
        Catch ex As Exception
            m_MefrmFormGestionVisado.Cursor = Cursors.Default
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Column 27 shows whether the compendium is cached. Cancelling the click keeps the user from
    ''' toggling that flag by hand.
    ''' </summary>
    Friend Sub GridGestionVisado_CheckBoxClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs)
        Try

            If e.ColIndex = 27 Then
                e.Cancel = True
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Draws the status icons per cell. It runs for every visible cell on every repaint, so it only
    ''' reads cell text and resource bitmaps and never changes data.
    ''' </summary>
    Friend Sub GridGestionVisado_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Dim odr As Gui.Forms.WinDataGrid

        Try
            odr = sender

            ' Painting is skipped while m_bLanzarEvento is False, that is, during load and inside
            ' the checkbox handlers. It is also skipped for header rows and when the grid has no
            ' records.
            If m_bLanzarEvento Then
                If (Not (odr Is Nothing) AndAlso odr.Binder.RecordCount > 0) And _
                    (e.RowIndex > (CType(sender, Gui.Forms.WinDataGrid).Model.Rows.HeaderCount)) Then
                    If ComponentesDeServidor.Constantes.TORNERA = False Then

                        ' Column 9 gets an icon chosen by the document type in column 4. For
                        ' CFOMadre, an empty column 8 gives the plain icon and a filled one the
                        ' corrected icon. CFORevRetenida gives the retained icon, and CFOVisado
                        ' defers to column 19.
                        If e.ColIndex = 9 Then
                            e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)

                            Dim stipo As String = CStr(odr.Item(e.RowIndex, 4).Text)
                            If stipo = CStr(ComponentesDeServidor.Constantes.TiposDocumento.CFOMadre) Then
                                If CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 8).Text = "" Then
                                    e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumento"), System.Drawing.Image)
                                Else
                                    e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoBmp"), System.Drawing.Image)
                                End If

                            ElseIf stipo = CStr(ComponentesDeServidor.Constantes.TiposDocumento.CFORevRetenida) Then
                                e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoBmp"), System.Drawing.Image)
                            ElseIf stipo = CStr(ComponentesDeServidor.Constantes.TiposDocumento.CFOVisado) Then

                                ' The text in column 19 selects the image: empty gives the visado
                                ' icon, 20 the imgIconoDocumentoPreparadoParaRetirarBmp icon and
                                ' 22 the imgIconoDocumentoRetiradoBmp icon. Any other number keeps
                                ' the existing image, and non-numeric text makes CDbl throw, which
                                ' is logged.
                                If CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 19).Text = "" Then
                                    e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoVisadoBmp"), System.Drawing.Image)
                                ElseIf CDbl(CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 19).Text) = 20 Then
                                    e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoPreparadoParaRetirarBmp"), System.Drawing.Image)
                                ElseIf CDbl(CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 19).Text) = 22 Then
                                    e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetiradoBmp"), System.Drawing.Image)
                                End If
                            End If

                        End If

                        ' RefrescarIconoCacheadoRAyER writes a single space into these two columns
                        ' when their flag is set. A " " in column 26 therefore draws the
                        ' administrative-review icon, and in column 27 the cached icon.
                        If e.ColIndex = 26 Then
                            e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                            If CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 26).Text = " " Then
                                e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("ImgIconoIncidenciaMarcadaRetiene"), System.Drawing.Image)
                            End If
                        End If

                        If e.ColIndex = 27 Then
                            e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 2)
                            If CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 27).Text = " " Then
                                e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgCacheado"), System.Drawing.Image)
                            End If
                        End If

                    Else


                        ' TORNERA: when column 7 is empty, the icon depends on the state in column
                        ' 18 and on whether column 17 equals 1. AprobadoAdministrativo and
                        ' RetenidoAdm each have a closed and an open variant; any other state
                        ' gives the non-editable or the editable icon. When column 7 has a value,
                        ' column 19 picks the visado, prepared or withdrawn icon.
                        If e.ColIndex = 9 Then

                            e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                            If CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 7).Text = "" Then

                                If CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 18).Text = CStr(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AprobadoAdministrativo) Then
                                    If CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 17).Text = CStr(1) Then
                                        e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoCorregidoEnvioCerradoBmp"), System.Drawing.Image)
                                    Else
                                        e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoEditable"), System.Drawing.Image)
                                    End If
                                ElseIf CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 18).Text = CStr(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.RetenidoAdm) Then
                                    If CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 17).Text = CStr(1) Then
                                        e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioCerradoBmp"), System.Drawing.Image)
                                    Else
                                        e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetenidoEnvioAbiertoBmp"), System.Drawing.Image)
                                    End If

                                Else
                                    If CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 17).Text = CStr(1) Then
                                        e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoNoEditable"), System.Drawing.Image)
                                    Else
                                        e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoEditable"), System.Drawing.Image)

                                    End If
                                End If
                            Else
                                If CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 19).Text = "" Then
                                    e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoVisadoBmp"), System.Drawing.Image)
                                ElseIf CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 19).Text = CStr(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PreparadoParaRetirar) Then
                                    e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoPreparadoParaRetirarBmp"), System.Drawing.Image)
                                ElseIf CType(sender, Gui.Forms.WinDataGrid).Item(e.RowIndex, 19).Text = CStr(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.RetiradoObra) Then
                                    e.Style.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgIconoDocumentoRetiradoBmp"), System.Drawing.Image)
                                End If

                            End If

                        End If
                    End If

                End If

            End If
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

#Region " Métodos Públicos"
    Friend Sub MenuRefrescar(ByVal sender As Object, ByVal e As EventArgs)
        Try


            ' Runs only while the form's Tag compares equal to an empty string. The lock is
            ' cleared first so the reload is not skipped.
            If m_MefrmFormGestionVisado.Tag = "" Then
                m_bBloquearHilo = False
                Refrescar()
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Opens the compendium PDF of the current row. On success it may mark the document as under
    ''' review and always appends a line to the control log. If no file can be found, the user is
    ''' told it is not cached.
    ''' </summary>
    Friend Sub MenuVerCompendio()
        Dim iIdDocumento As Integer
        Dim iidExpediente As Integer
        Dim iIdTituloDoc As Integer
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim oDocumentoFinObra As ComponentesDeServidor.RegistroDocumental.Documento
        Dim oEstruDocumental As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Dim fs As IO.FileStream
        Dim arrBytes() As Byte
        Dim sLogInsercion As String
        Dim sCarpeta As String
        Dim sCodigoExp As String
        Dim sArchLocalCarpeta As String

        oDocumentoFinObra = New ComponentesDeServidor.RegistroDocumental.Documento
        oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento

        Try
            With m_MefrmFormGestionVisado.GridGestionVisado
                ' Needs a data row to be current, meaning a RowIndex above the header count, and
                ' at least one record.
                If m_MefrmFormGestionVisado.GridGestionVisado IsNot Nothing AndAlso _
                    .Binder.RecordCount > 0 And _
                    .CurrentCell.RowIndex > (.Model.Rows.HeaderCount) Then

                    m_MefrmFormGestionVisado.Cursor = System.Windows.Forms.Cursors.WaitCursor

                    iIdDocumento = CInt(.Item(.CurrentCell.RowIndex, 1).CellValue)
                    iidExpediente = CInt(.Item(.CurrentCell.RowIndex, 2).CellValue)
                    ' The code is the text of column 9 before its first comma, trimmed; for
                    ' example "A1, Doc" gives "A1". Text without a comma makes Substring throw,
                    ' which ends up in the remote log.
                    sCodigoExp = CStr(.Item(.CurrentCell.RowIndex, 9).Text.Substring(0, .Item(.CurrentCell.RowIndex, 9).Text.IndexOf(","))).Trim
                    sCarpeta = CStr(.Item(.CurrentCell.RowIndex, 5).Text)
                    iIdTituloDoc = oDocumento.iDameIdTituloDocumento(iIdDocumento, iidExpediente)

                    ' Final-works certificates bypass the cache. Their PDF comes from
                    ' GetCompendioCFO and is written into the temporary folder, named after column
                    ' 3, replacing any earlier copy. Every other document uses the cached path
                    ' from DameRutaCompendio.
                    If iIdTituloDoc = ComponentesDeServidor.Constantes.TitulosDocumentos.CertificadoFinObra Or
                        ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(iIdTituloDoc) Then
                        'Se pide el pdf
                        sArchLocalCarpeta = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CarpetaTemporales")

                        If (Not IO.Directory.Exists(sArchLocalCarpeta)) Then
                            IO.Directory.CreateDirectory(sArchLocalCarpeta)
                        End If

                        sArchLocalCarpeta = IO.Path.Combine(sArchLocalCarpeta, .Item(.CurrentCell.RowIndex, 3).CellValue & ".pdf")

                        If IO.File.Exists(sArchLocalCarpeta) Then IO.File.Delete(sArchLocalCarpeta)
                        arrBytes = oDocumento.GetCompendioCFO(iIdDocumento, iidExpediente)
                        fs = New IO.FileStream(sArchLocalCarpeta, IO.FileMode.Create, IO.FileAccess.Write)

                        ' When GetCompendioCFO returns Nothing the file is still created, empty,
                        ' so the existence check below succeeds for it.
                        If Not arrBytes Is Nothing Then
                            fs.Write(arrBytes, 0, arrBytes.Length)
                        End If
                        fs.Close()
                    Else
                        sArchLocalCarpeta = DameRutaCompendio(iIdDocumento, iidExpediente, sCodigoExp, sCarpeta)
                    End If

                    ' After the file is opened, the document is marked En_Revision = 1, but only
                    ' when the reviewer combo shows the connected user. A control-log line is
                    ' written in either case.
                    If IO.File.Exists(sArchLocalCarpeta) Then
                        Generic.ServiceComponents.IOUtils.StartFile(sArchLocalCarpeta)


                        If m_MefrmFormGestionVisado.cboVisadores.SelectedValue IsNot Nothing AndAlso _
                          EstadoDeUsuario.IdEntidadUsuario = m_MefrmFormGestionVisado.cboVisadores.SelectedValue Then
                            oDocumentoFinObra.UpdateValorCampoEnDocumento(iIdDocumento, iidExpediente, "En_Revision", "1", EstadoDeUsuario.UsuarioConectado)
                        End If

                        ' Tab-separated line: code and expediente joined by a comma, then document
                        ' id, expediente id, current time and user. For example, code A1,
                        ' expediente 45 and document 9 start with "A1,45", then 9, then 45.
                        sLogInsercion = sCodigoExp & "," & iidExpediente.ToString & vbTab & iIdDocumento.ToString & vbTab & iidExpediente.ToString & vbTab & Now & vbTab & EstadoDeUsuario.UsuarioConectado
                        oEstruDocumental = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
                        oEstruDocumental.SaveLogControlVisado(sLogInsercion)

                    Else
                        Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageCompendioNoCacheado"))
                        m_MefrmFormGestionVisado.Refresh()

                    End If

                    m_MefrmFormGestionVisado.Cursor = System.Windows.Forms.Cursors.Default
                End If

            End With
        Catch exLog As Log.LogSavedException
            m_MefrmFormGestionVisado.Cursor = System.Windows.Forms.Cursors.Default
            Throw exLog

        Catch ex As Exception
            m_MefrmFormGestionVisado.Cursor = System.Windows.Forms.Cursors.Default
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Generates the compendium for every row the user ticked in the selection column. Afterwards
    ''' the cached icons are recomputed so newly generated files show at once.
    ''' </summary>
    Friend Sub MenuCompendiar()
        Dim iIdDoc As Integer
        Dim iIdExp As Integer
        Dim iPos As Integer
        Dim sCod As String
        Dim scarpeta As String

        Try
            With m_MefrmFormGestionVisado.GridGestionVisado
                For iPos = 0 To .Binder.RecordCount - 1
                    ' Column 28 is the Int16 selection column added by AñadirColumnaSeleccion.
                    ' Only rows holding 1 are processed, and GenerarCompendio skips any whose PDF
                    ' already exists.
                    If .Item(iPos + 1, 28).CellValue = 1 Then
                        iIdExp = CInt(.Item(iPos + 1, 1).CellValue)
                        iIdDoc = CInt(.Item(iPos + 1, 2).CellValue)
                        sCod = CStr(.Item(iPos + 1, 9).Text.Substring(0, .Item(iPos + 1, 9).Text.IndexOf(",")).Trim)
                        scarpeta = .Item(iPos + 1, 5).Text
                        GenerarCompendio(iIdExp, iIdDoc, sCod, scarpeta)
                    End If
                Next
            End With
            RefrescarIconoCacheadoRAyER()

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub


    ''' <summary>
    ''' Reloads the grid from the server with the current filters. It is called directly from UI
    ''' handlers and from RefreshThread through Invoke, so it always runs on the UI thread.
    ''' </summary>
    Friend Sub Refrescar()
        Dim iPos As Integer
        Dim scantidadsuma As Object
        Dim UnaFecha As Date

        Try
            ' Both guards matter. m_bLanzarEvento is False during setup and checkbox cascades, and
            ' m_bBloquearHilo is True while the grid is editable or being saved. In either case
            ' the call returns without touching the grid.
            If m_bLanzarEvento And (Not m_bBloquearHilo) Then

                m_MefrmFormGestionVisado.Cursor = Cursors.WaitCursor
                m_MefrmFormGestionVisado.Refresh()

                m_MefrmFormGestionVisado.TextoBoxRegistros.Text = ""
                m_MefrmFormGestionVisado.textboxpeso.Text = ""
                ' New Date() is DateTime.MinValue, which is what the query receives as start date
                ' when the start picker is unchecked outside TORNERA.
                UnaFecha = New Date()
                scantidadsuma = Nothing

                ' Visado mode forces the start picker on, so a start date is always sent;
                ' checkboxaprobadoTecnico_CheckedChanged has set it equal to the end date.
                If ComponentesDeServidor.Constantes.TORNERA = False AndAlso m_MefrmFormGestionVisado.CheckBoxAprobadoTecnico.Checked Then
                    m_MefrmFormGestionVisado.WinDateTimePickerFechaEntradaI.Checked = True
                    m_MefrmFormGestionVisado.Refresh()
                End If

                If m_MefrmFormGestionVisado.WinDateTimePickerFechaEntradaI.Checked Then
                    UnaFecha = m_MefrmFormGestionVisado.WinDateTimePickerFechaEntradaI.Value
                End If

                scantidadsuma = m_MefrmFormGestionVisado.WinDateTimePickerFechaEntradaII.Value

                ' The string literal is converted to a Date with the current culture's date format
                ' before it is sent.
                If ComponentesDeServidor.Constantes.TORNERA And Not m_MefrmFormGestionVisado.WinDateTimePickerFechaEntradaI.Checked Then
                    'Si no esta seleccionada la fecha de entrada inicial y fecha final nos traemos
                    'todos los que esten pendientes de firmar anteriores a la fecha actual.
                    UnaFecha = "01/01/2004"
                End If

                'Rellenamos los datos del dataset
                CargarDataSetGestionVisado(UnaFecha, scantidadsuma)
                ' Rows are pruned on the client by the administrative value in column 19. With
                ' CheckBoxPendienteAprobadoAdministrativo, rows equal to
                ' PendienteRevisionAdministrativa go. With CheckBoxAprobadoAdministrativo, rows
                ' with null or 0 go. Neither box checked keeps every row.
                If ComponentesDeServidor.Constantes.TORNERA = False AndAlso m_MefrmFormGestionVisado.checkboxPendientesAprobadoTecnico.Checked Then

                    With m_dSetGestionVisado.Tables(0)
                        If Not IsNothing(m_dSetGestionVisado) Then
                            For iPos = 0 To .Rows.Count - 1
                                With .Rows(iPos)
                                    ' Delete only marks a fetched row as Deleted without removing
                                    ' it, so indices stay valid while looping forward. Rows
                                    ' already deleted are skipped because their values can no
                                    ' longer be read.
                                    If .RowState <> DataRowState.Deleted Then

                                        'Si esta marcado el checkbox de pendiente aprobadoadm
                                        If m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Checked Then
                                            If (.Item(19) IsNot DBNull.Value AndAlso .Item(19) = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.PendienteRevisionAdministrativa) Then
                                                .Delete()
                                            End If
                                        ElseIf m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Checked Then
                                            'Y al igual si es aprobado administrativo
                                            If (.Item(19) Is DBNull.Value OrElse (.Item(19) IsNot DBNull.Value AndAlso .Item(19)) = 0) Then
                                                .Delete()
                                            End If
                                        End If
                                    End If

                                End With
                            Next
                            ' AcceptChanges removes the rows marked Deleted, so neither the grid,
                            ' the record count nor the weight sum sees them.
                            .AcceptChanges()
                        End If


                    End With
                End If

                ' The helper columns must exist before Configura_Columnas_Grid binds, because it
                ' sets widths, types and visibility on columns 25 to 28.
                AñadirColumnaSeleccion()

                'Configuramos el grid de resultados
                Configura_Columnas_Grid(m_MefrmFormGestionVisado.CheckBoxAprobadoTecnico.Checked)

                m_MefrmFormGestionVisado.Cursor = Cursors.Default
                m_MefrmFormGestionVisado.ResumeLayout()
                If Not m_MefrmFormGestionVisado.GridGestionVisado.Binder Is Nothing Then
                    m_MefrmFormGestionVisado.TextoBoxRegistros.Text = m_MefrmFormGestionVisado.GridGestionVisado.Binder.RecordCount
                    ' Both figures are read after binding, so they reflect the pruned table;
                    ' iDameSumaPeso adds up the weight column.
                    m_MefrmFormGestionVisado.textboxpeso.Text = iDameSumaPeso()
                Else
                    m_MefrmFormGestionVisado.TextoBoxRegistros.Text = "0"
                End If

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            m_MefrmFormGestionVisado.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same Tag gate as MenuRefrescar before opening the structure view for the current
    ''' row.
    ''' </summary>
    Friend Sub IrAFicha(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If m_MefrmFormGestionVisado.Tag = "" Then
                IraEstruDoctalDocumento()
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Edit mode for users with PuedeModifVisado. It enables the grid and the save/cancel panel,
    ''' disables manual refresh, and sets m_bBloquearHilo so nothing rebinds the grid until Save or
    ''' Cancel. Without the permission nothing changes.
    ''' </summary>
    Friend Sub EnRevision(ByVal sender As Object, ByVal e As EventArgs)

        Try
            If Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.PuedeModifVisado) Then
                m_MefrmFormGestionVisado.GridGestionVisado.EnableEdit = True
                m_MefrmFormGestionVisado.panelBotones.Enabled = True
                m_MefrmFormGestionVisado.WinMenuRefrescar.Enabled = False

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    If Not m_MefrmFormGestionVisado.WinMenuCompendiar Is Nothing Then
                        m_MefrmFormGestionVisado.WinMenuCompendiar.Enabled = True
                    End If

                    m_MefrmFormGestionVisado.GridGestionVisado.CurrentCell.MoveTo(m_MefrmFormGestionVisado.GridGestionVisado.CurrentCell.RowIndex, 9)

                    ' The permission was just checked and EnableEdit was just set, so outside
                    ' TORNERA this always shows selection column 28.
                    If EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara(EvlaRex.Seguridad.Permisos.Funcionalidades.PuedeModifVisado) AndAlso m_MefrmFormGestionVisado.GridGestionVisado.EnableEdit Then
                        m_MefrmFormGestionVisado.GridGestionVisado.SetColHidden(28, 28, False)
                    Else
                        m_MefrmFormGestionVisado.GridGestionVisado.SetColHidden(28, 28, True)

                    End If
                End If
                m_bBloquearHilo = True
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Reloads for the newly selected reviewer. EnRevision is offered only when that reviewer is
    ''' the connected user, and Refrescar returns at once if the grid is in edit mode.
    ''' </summary>
    Friend Sub cboVisadores_SelectedIndexChanged()
        Try
            m_MefrmFormGestionVisado.Refresh()
            Refrescar()

            If (Not m_MefrmFormGestionVisado.cboVisadores.SelectedValue Is Nothing) AndAlso _
                m_MefrmFormGestionVisado.cboVisadores.SelectedValue = EstadoDeUsuario.IdEntidadUsuario Then
                m_MefrmFormGestionVisado.WinMenuEnRevision.Enabled = True
            Else
                m_MefrmFormGestionVisado.WinMenuEnRevision.Enabled = False
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Edit mode for users with either review permission. It follows the same steps as EnRevision,
    ''' but selection column 28 appears only with PuedeVisarYRetener.
    ''' </summary>
    Friend Sub Editar()

        Try

            If ((Seguridad.Permisos.PermisosUsuario.TienePermisosPara(EvlaRex.Seguridad.Permisos.Funcionalidades.PuedeVisarYRetener)) Or Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.PuedeVisarSinRevAdm)) Then
                m_MefrmFormGestionVisado.WinMenuEditar.Enabled = True

                m_MefrmFormGestionVisado.GridGestionVisado.EnableEdit = True

                m_MefrmFormGestionVisado.panelBotones.Enabled = True
                m_MefrmFormGestionVisado.WinMenuRefrescar.Enabled = False

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    If Not m_MefrmFormGestionVisado.WinMenuCompendiar Is Nothing Then
                        m_MefrmFormGestionVisado.WinMenuCompendiar.Enabled = True
                    End If

                    m_MefrmFormGestionVisado.GridGestionVisado.CurrentCell.MoveTo(m_MefrmFormGestionVisado.GridGestionVisado.CurrentCell.RowIndex, 9)

                    If EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara(EvlaRex.Seguridad.Permisos.Funcionalidades.PuedeVisarYRetener) AndAlso m_MefrmFormGestionVisado.GridGestionVisado.EnableEdit Then
                        'se puede editar, mostramos la columna de seleccion
                        m_MefrmFormGestionVisado.GridGestionVisado.SetColHidden(28, 28, False)
                    Else
                        'se oculta la columna de seleccion
                        m_MefrmFormGestionVisado.GridGestionVisado.SetColHidden(28, 28, True)
                    End If
                End If
                m_bBloquearHilo = True
            Else
                ' Without permission the menu item is disabled, so it cannot be chosen again.
                m_MefrmFormGestionVisado.WinMenuEditar.Enabled = False

                Exit Sub
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

#End Region

#Region "Eventos de lo checks"
    ''' <summary>
    ''' Lowering the flag makes the other CheckedChanged handlers return at once while this one sets
    ''' their boxes, so the changes do not cascade. Unchecking technical-pending clears and locks
    ''' both administrative filters, since Refrescar applies them only with technical-pending
    ''' checked.
    ''' </summary>
    Friend Sub checkboxPendientesAprobadoTecnico_CheckedChanged()

        Try
            If m_bLanzarEvento Then

                m_bLanzarEvento = False

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    If m_MefrmFormGestionVisado.checkboxPendientesAprobadoTecnico.Checked = False Then
                        m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Checked = False
                        m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Enabled = False
                        m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Checked = False
                        m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Enabled = False

                    Else
                        m_MefrmFormGestionVisado.CheckBoxAprobadoTecnico.Checked = False


                        m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Enabled = True
                        m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Enabled = True


                    End If
                End If

                m_bLanzarEvento = True
                m_MefrmFormGestionVisado.Refresh()

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Reacts only under TORNERA, and only after loading has finished, by repainting the form.
    ''' </summary>
    Friend Sub checkboxPendientesEnvio_CheckedChanged()
        Try
            If ComponentesDeServidor.Constantes.TORNERA Then
                If m_bLanzarEvento Then
                    m_MefrmFormGestionVisado.Refresh()
                End If
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    Friend Sub checkboxPendientesModificacionesTecnicas_CheckedChanged()
        Try
            If m_bLanzarEvento Then

                ' Outside TORNERA, any change to the modifications box switches visado mode off.
                ' The flag keeps checkboxaprobadoTecnico_CheckedChanged from running in response.
                m_bLanzarEvento = False
                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    m_MefrmFormGestionVisado.CheckBoxAprobadoTecnico.Checked = False
                End If
                m_bLanzarEvento = True
                m_MefrmFormGestionVisado.Refresh()
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Visado mode excludes the other states. All pending boxes are cleared, both administrative
    ''' filters are locked, and the start date is set equal to the end date. The window is therefore
    ''' a single point until the user widens it.
    ''' </summary>
    Friend Sub checkboxaprobadoTecnico_CheckedChanged()
        Try
            If m_bLanzarEvento Then
                m_bLanzarEvento = False

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    m_MefrmFormGestionVisado.checkboxPendientesAprobadoTecnico.Checked = False
                    m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Checked = False
                    m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Checked = False
                    m_MefrmFormGestionVisado.CheckBoxPendientesModificacionesTecnicas.Checked = False

                    m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Enabled = False
                    m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Enabled = False
                    m_MefrmFormGestionVisado.WinDateTimePickerFechaEntradaI.Value = m_MefrmFormGestionVisado.WinDateTimePickerFechaEntradaII.Value
                End If
                m_bLanzarEvento = True
                m_MefrmFormGestionVisado.Refresh()
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    Friend Sub checkboxAprobadoAdministrativo_CheckedChanged()
        Try
            If m_bLanzarEvento Then
                m_bLanzarEvento = False

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    ' The two administrative filters are mutually exclusive. Checking one unchecks
                    ' the other, while unchecking leaves the other as it is.
                    If m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Checked Then
                        m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Checked = False
                    End If
                End If

                m_bLanzarEvento = True
                m_MefrmFormGestionVisado.Refresh()
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of checkboxAprobadoAdministrativo_CheckedChanged: checking the pending filter
    ''' unchecks the approved filter, with the flag lowered so the other handler does not react.
    ''' </summary>
    Friend Sub checkboxPendienteAprobadoAdministrativo_CheckedChanged()
        Try
            If m_bLanzarEvento Then
                m_bLanzarEvento = False

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    If m_MefrmFormGestionVisado.CheckBoxPendienteAprobadoAdministrativo.Checked Then
                        m_MefrmFormGestionVisado.CheckBoxAprobadoAdministrativo.Checked = False
                    End If
                End If
                m_bLanzarEvento = True
                m_MefrmFormGestionVisado.Refresh()
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Eventos del formulario"

    Friend Sub checkedListDelegaciones_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)

        Try
            ' For digital-delegation users, if the list's selected item has the digital delegation
            ' code as its first field, the new state is forced to Checked so that delegation stays
            ' included. The test uses SelectedItem, not e.Index.
            If (EstadoDeUsuario.CodigoDelegacion = System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital")) AndAlso _
            (m_MefrmFormGestionVisado.checkedListDelegaciones.SelectedItem(0) = System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital")) Then
                e.NewValue = CheckState.Checked
            End If
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Stores each delegation's check state as 1 or 0 in list order. For example, three items with
    ''' only the middle one checked give {0, 1, 0}. Form_Activated restores the states by the same
    ''' index, so the list items must not change in between.
    ''' </summary>
    Friend Sub Form_Deactivated()
        Dim iCont As Byte

        Try
            If m_MefrmFormGestionVisado.checkedListDelegaciones.Items.Count > 0 Then
                ReDim m_iSelectedItemsDel(0 To m_MefrmFormGestionVisado.checkedListDelegaciones.Items.Count - 1)

                For iCont = 0 To m_MefrmFormGestionVisado.checkedListDelegaciones.Items.Count - 1

                    m_iSelectedItemsDel(iCont) = 0
                    If m_MefrmFormGestionVisado.checkedListDelegaciones.CheckedItems.IndexOf(m_MefrmFormGestionVisado.checkedListDelegaciones.Items.Item(iCont)) <> -1 Then
                        m_iSelectedItemsDel(iCont) = 1
                    Else
                        m_iSelectedItemsDel(iCont) = 0
                    End If

                Next


            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Nothing is restored before the first deactivation, because the array is still Nothing until
    ''' then.
    ''' </summary>
    Friend Sub Form_Activated()
        Dim iCont As Byte

        'Marcamos los estads de las delegaciones
        Try
            If Not m_iSelectedItemsDel Is Nothing Then
                For iCont = 0 To m_MefrmFormGestionVisado.checkedListDelegaciones.Items.Count - 1 Step 1

                    If m_iSelectedItemsDel(iCont) = 1 Then
                        m_MefrmFormGestionVisado.checkedListDelegaciones.SetItemChecked(iCont, True)
                    Else
                        m_MefrmFormGestionVisado.checkedListDelegaciones.SetItemChecked(iCont, False)
                    End If
                Next iCont

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Sub
#End Region

#Region " Métodos Privados"
    ''' <summary>
    ''' Rebinds the grid to the freshly loaded table and then sets combos, widths, visibility,
    ''' formats and cell types. It runs after every reload because binding resets the column styles.
    ''' bModoVisado is the state of CheckBoxAprobadoTecnico.
    ''' </summary>
    Private Sub Configura_Columnas_Grid(ByVal bModoVisado As Boolean)


        Try


            With m_MefrmFormGestionVisado.GridGestionVisado
                m_MefrmFormGestionVisado.GridGestionVisado.SuspendLayout()


                ' BeginUpdate/EndUpdate and SuspendLayout/ResumeLayout bracket the whole
                ' rebinding, so the grid repaints once at the end instead of after each setting.
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                'Deshabilitamos la edición
                .EnableAddNew = False
                .EnableRemove = False

                ' All Binder.InternalColumns indexes below count from 0 in the table's column
                ' order, listed in Columnas. Grid column indexes are one higher because grid
                ' column 0 is the row header.
                .Bind(m_dSetGestionVisado.Tables(0))
                .ChangeDisplayMode(Gui.DisplayModes.View)
                .BorderStyle = BorderStyle.FixedSingle
                m_MefrmFormGestionVisado.Refresh()

                .SetRowHeight(0, 0, 35)
                'Establecemos las listas desplegables
                If ComponentesDeServidor.Constantes.TORNERA = False Then

                    ' Binder column 15 (Id_Entidad_Visador) becomes a combo that shows reviewer
                    ' names and stores their id_entidad. ExclusiveChoiceList limits the value to
                    ' entries of that list.
                    .SetColumnCellType(15, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
                    .Binder.InternalColumns(15).StyleInfo.DataSource = m_dSetVisadores.Tables(0)
                    .Binder.InternalColumns(15).StyleInfo.DisplayMember = m_dSetVisadores.Tables(0).Columns("id_nombre_usuario").ColumnName
                    .Binder.InternalColumns(15).StyleInfo.ValueMember = m_dSetVisadores.Tables(0).Columns("id_entidad").ColumnName
                    .Binder.InternalColumns(15).StyleInfo.CellValueType = Type.GetType("System.Int32")
                    .Binder.InternalColumns(15).StyleInfo.ExclusiveChoiceList = True
                End If

                .Model.ColWidths(0) = 20

                .Model.ColWidths(6) = 52
                .Model.ColWidths(8) = 52
                .Model.ColWidths(7) = 52
                .Model.ColWidths(9) = 95
                .Model.ColWidths(26) = 23
                .Model.ColWidths(21) = 30
                .Model.ColWidths(22) = 30

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    .Model.ColWidths(12) = 150
                    .Model.ColWidths(11) = 150
                    .Model.ColWidths(14) = 120
                    .Model.ColWidths(13) = 73
                    .Model.ColWidths(10) = 60
                Else
                    .Model.ColWidths(12) = 155
                    .Model.ColWidths(11) = 155
                    .Model.ColWidths(14) = 140
                    .Model.ColWidths(26) = 0
                    .Model.ColWidths(20) = 0
                    .Model.ColWidths(13) = 100
                End If

                .Model.ColWidths(27) = 20

                .Model.ColWidths(28) = 20

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    ' With a review permission, grid column 15 gets width 35. Without one, the
                    ' reviewer binder column is made read-only instead.
                    If EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara(EvlaRex.Seguridad.Permisos.Funcionalidades.PuedeVisarYRetener) Or EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara(EvlaRex.Seguridad.Permisos.Funcionalidades.PuedeVisarSinRevAdm) Then
                        .Model.ColWidths(15) = 35
                    Else
                        .Binder.InternalColumns(15).StyleInfo.ReadOnly = True
                    End If
                Else
                    .Model.ColWidths(15) = 0
                End If

                m_MefrmFormGestionVisado.Refresh()
                'Ocultamos las columnas con datos necesarios (relaciones)
                .SetColHidden(16, 16, True)
                ' Key and helper columns are hidden here. Columns 16 and 27 are shown again near
                ' the end for the non-TORNERA layout, and column 28 is shown only in edit mode.
                .SetColHidden(27, 27, True)
                .SetColHidden(20, 20, True)
                ' Hides grid columns 1 to 5 in one call, so the two single-column calls that
                ' follow change nothing.
                .SetColHidden(1, 5, True)
                .SetColHidden(2, 2, True)
                .SetColHidden(3, 3, True)
                'se oculta la columna de seleccion
                .SetColHidden(28, 28, True)
                .SetColHidden(17, 17, True)
                .SetColHidden(19, 19, True)


                .SetColHidden(24, 24, True)
                .SetColHidden(23, 23, True)
                .SetColHidden(18, 18, True)

                If ComponentesDeServidor.Constantes.TORNERA Then
                    .SetColHidden(8, 8, True)
                    .SetColHidden(16, 16, True)
                    .SetColHidden(27, 27, True)


                    .SetColHidden(15, 15, True)
                    .SetColHidden(10, 10, True)

                    .SetColHidden(20, 20, True)
                    .SetColHidden(26, 26, True)

                    .SetColHidden(21, 21, True)
                    .SetColHidden(22, 22, True)
                End If

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    .SetColumnCellType(14, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
                    .SetColumnCellType(26, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(27, Gui.Forms.WinDataGrid.CellTypes.CheckBox)

                    ' Binder column 14 (Peso) uses the weight lookup. ExclusiveChoiceList = False
                    ' also accepts values outside 0, 5, 10, 20, 30, 40, 60, 80 and 100.
                    .Binder.InternalColumns(14).StyleInfo.DataSource = m_dSetPesos.Tables(0)
                    .Binder.InternalColumns(14).StyleInfo.DisplayMember = m_dSetPesos.Tables(0).Columns("Peso").ColumnName
                    .Binder.InternalColumns(14).StyleInfo.ValueMember = m_dSetPesos.Tables(0).Columns("id_Peso").ColumnName
                    .Binder.InternalColumns(14).StyleInfo.CellValueType = Type.GetType("System.Int32")
                    .Binder.InternalColumns(14).StyleInfo.ExclusiveChoiceList = False
                    'Creamos una columna donde se visualice si esta cacheado el compendio
                    .Binder.InternalColumns(26).StyleInfo.Clickable = False
                    .Binder.InternalColumns(26).StyleInfo.ReadOnly = True
                    .Binder.InternalColumns(25).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center

                    .Binder.InternalColumns(20).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
                    .Binder.InternalColumns(21).StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
                    ' Visado mode shows grid column 7 and hides 8; otherwise it is the reverse, so
                    ' exactly one of the two date columns is visible.
                    If bModoVisado Then
                        .SetColHidden(8, 8, True)
                        .SetColHidden(7, 7, False)
                    Else
                        .SetColHidden(8, 8, False)
                        .SetColHidden(7, 7, True)
                    End If

                Else
                    .ChangeDisplayMode(Gui.DisplayModes.View)
                End If


                ' Binder columns 5 to 7 are Fecha_Entrada, Fecha_visado and Fecha_Correccion in
                ' Columnas, shown with two-digit day, month and year.
                .Binder.InternalColumns(5).StyleInfo.Format = "dd-MM-yy"
                .Binder.InternalColumns(7).StyleInfo.Format = "dd-MM-yy"
                .Binder.InternalColumns(6).StyleInfo.Format = "dd-MM-yy"

                .SetColumnCellType(0, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(1, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(2, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(3, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(4, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(5, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(6, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(7, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(8, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(25, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(20, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(21, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(9, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(11, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(10, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(12, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(13, Gui.Forms.WinDataGrid.CellTypes.TextBox)


                ' Same rule as Editar: column 28 is visible only outside TORNERA, with
                ' PuedeVisarYRetener and an editable grid.
                If ((Not ComponentesDeServidor.Constantes.TORNERA) AndAlso EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosPara(EvlaRex.Seguridad.Permisos.Funcionalidades.PuedeVisarYRetener)) AndAlso m_MefrmFormGestionVisado.GridGestionVisado.EnableEdit Then
                    .SetColHidden(28, 28, False)
                Else
                    .SetColHidden(28, 28, True)
                End If

                .Model.ColWidths(16) = 65
                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    .SetColHidden(16, 16, False)
                    .SetColHidden(27, 27, False)
                    .SetColHidden(25, 25, True)
                End If
                ' Headers are translated through the resource manager only after every column has
                ' been configured.
                .ChangeLanguage(Generic.Resources.ResourcesPool.Manager)

                .EndUpdate(True)

                m_MefrmFormGestionVisado.GridGestionVisado.ResumeLayout()

            End With

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Tells whether more than one row assigns the same reviewer to the same workflow object;
    ''' buttonGuardar_Click refuses to save when it does.
    ''' </summary>
    Private Function CompruebaDocumentoVisadorRepetido(ByVal sIdEntidarVisador As String, ByVal sIdObjetoWorkflow As String) As Boolean
        Dim bDocumentosRepetidos As Boolean

        Try
            If sIdEntidarVisador <> "" Then
                ' The row being checked matches itself, so more than one match means a duplicate.
                ' For example, two rows with reviewer 7 and object 1234 return True. An empty
                ' reviewer id is never a duplicate, and the values go into the filter unquoted, so
                ' they must be numeric.
                If m_dSetGestionVisado.Tables(0).Select("id_entidad_Visador=" & sIdEntidarVisador & " And id_objeto_unico_workflow = " & sIdObjetoWorkflow & "").GetLength(0) > 1 Then
                    bDocumentosRepetidos = True
                End If

            End If
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try

        Return bDocumentosRepetidos
    End Function

    ''' <summary>
    ''' Replaces m_dSetGestionVisado with a new query result for the given date range. The states
    ''' come from the checkboxes and the delegations from the checked list, or from the user's own
    ''' delegation under TORNERA.
    ''' </summary>
    Private Sub CargarDataSetGestionVisado(ByVal dtFechaEntradaInicial As Object, ByVal dtFechaEntradaFinal As Object)
        Dim oEstruDocumental As ComponentesDeServidor.RegistroDocumental.EstructuraDocumental
        Dim iPos As Integer
        Dim aListaEstados() As ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow
        Dim iIdUsuarioDisenador As Integer
        Dim aListaDelegaciones() As Integer
        Dim alListaEstadosApoyo As ArrayList

        Try
            oEstruDocumental = New ComponentesDeServidor.RegistroDocumental.EstructuraDocumental()
            alListaEstadosApoyo = New ArrayList

            ' Each checked state box adds one code. TORNERA swaps in EstadosDocumento values, and
            ' PendientesModificacionesTecnicas adds nothing there.
            If m_MefrmFormGestionVisado.checkboxPendientesAprobadoTecnico.Checked Then

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    alListaEstadosApoyo.Add(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.AprobadoTecnico)
                Else
                    alListaEstadosApoyo.Add(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.RetenidoTecnico)
                End If
            End If

            If m_MefrmFormGestionVisado.CheckBoxPendientesModificacionesTecnicas.Checked Then

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    alListaEstadosApoyo.Add(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.PendienteModifTecnica)
                End If
            End If

            If m_MefrmFormGestionVisado.CheckBoxAprobadoTecnico.Checked Then

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    alListaEstadosApoyo.Add(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Visado)
                Else
                    alListaEstadosApoyo.Add(ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.AprobadoAdministrativo)


                End If
            End If

            ' The ArrayList is copied into a typed array for the server call. With no state
            ' selected, no query is made, and the current table is only emptied, keeping its
            ' columns.
            If alListaEstadosApoyo.Count > 0 Then
                ReDim Preserve aListaEstados(0 To alListaEstadosApoyo.Count - 1)

                For iPos = 0 To alListaEstadosApoyo.Count - 1
                    aListaEstados(iPos) = CType(alListaEstadosApoyo.Item(iPos), Short)
                Next iPos


                If Not m_MefrmFormGestionVisado.cboVisadores.SelectedValue Is Nothing Then
                    ' Stays 0 when the combo has no selection.
                    iIdUsuarioDisenador = m_MefrmFormGestionVisado.cboVisadores.SelectedValue
                End If

                If ComponentesDeServidor.Constantes.TORNERA = False Then
                    ' With no delegation checked, the query falls back to the user's own
                    ' delegation. Otherwise each checked item's first field, its delegation id, is
                    ' sent; for example, two checked items give a two-element array.
                    If m_MefrmFormGestionVisado.checkedListDelegaciones.CheckedItems.Count = 0 Then
                        ReDim aListaDelegaciones(0 To 0)
                        aListaDelegaciones(0) = EstadoDeUsuario.CodigoDelegacion
                    Else
                        ReDim aListaDelegaciones(0 To m_MefrmFormGestionVisado.checkedListDelegaciones.CheckedItems.Count - 1)

                        For iPos = 0 To m_MefrmFormGestionVisado.checkedListDelegaciones.CheckedItems.Count - 1
                            aListaDelegaciones(iPos) = CInt(m_MefrmFormGestionVisado.checkedListDelegaciones.CheckedItems.Item(iPos).Item(0))
                        Next iPos
                    End If
                    m_dSetGestionVisado = oEstruDocumental.DameDocumentosEstadosPesoCache(dtFechaEntradaInicial, dtFechaEntradaFinal, aListaDelegaciones, aListaEstados, m_MefrmFormGestionVisado.CheckBoxCFONoDiligenciados.Checked, iIdUsuarioDisenador)
                Else
                    ' TORNERA always queries only the user's delegation and passes
                    ' CheckBoxPendienteEnvio where the other call passes
                    ' CheckBoxCFONoDiligenciados.
                    m_dSetGestionVisado = oEstruDocumental.DameDocumentosEstadosPesoCache(dtFechaEntradaInicial, dtFechaEntradaFinal, EstadoDeUsuario.CodigoDelegacion, aListaEstados, m_MefrmFormGestionVisado.CheckBoxPendienteEnvio.Checked, iIdUsuarioDisenador)
                End If

            Else
                m_dSetGestionVisado.Tables(0).Rows.Clear()
            End If
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Opens the structure or document view for the current row through FormShow.
    ''' </summary>
    Private Sub IraEstruDoctalDocumento()
        Dim iIdDocumento As Integer
        Dim iidExpediente As Integer
        Dim fEstruDocumental As SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumental

        Try
            With m_MefrmFormGestionVisado.GridGestionVisado
                If .Binder.RecordCount > 0 Then
                    ' When the header or no row is current, the first data row is made current so
                    ' the form opens for it.
                    If .CurrentCell.RowIndex = -1 Or .CurrentCell.RowIndex = 0 Then
                        .CurrentCell.SetCurrentCellNoActivate(1, 0)
                    End If
                    iIdDocumento = CInt(.Item(.CurrentCell.RowIndex, 1).CellValue)

                    'Si el usuario es el delineante buscaremos el expediente en el que se enmarca el
                    'documento (solo será válido para delineantes que trabajen en delegaciones).
                    iidExpediente = CInt(.Item(.CurrentCell.RowIndex, 2).CellValue)

                    ' Digital-delegation users get the structure form for document and expediente,
                    ' and other delegations get FormDocumentos. TORNERA opens the structure form
                    ' by document id only.
                    If ComponentesDeServidor.Constantes.TORNERA = False Then
                        If CStr(System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital")) = EstadoDeUsuario.CodigoDelegacion Then
                            fEstruDocumental = New EvlaRex.RegistroDocumental.FormEstructuraDocumental(iIdDocumento, iidExpediente)
                            RaiseEvent FormShow(fEstruDocumental, True)
                        Else
                            Dim smanelBaseDocument As New SolteVan.EvlaRex.RegistroDocumental.FormDocumentos(iIdDocumento, iidExpediente)
                            RaiseEvent FormShow(smanelBaseDocument, True)
                        End If

                    Else
                        fEstruDocumental = New SolteVan.EvlaRex.RegistroDocumental.FormEstructuraDocumental(iIdDocumento)
                        RaiseEvent FormShow(fEstruDocumental, True)
                    End If
                End If
            End With

        Catch exLog As Log.LogSavedException
            Throw exLog

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()

        End Try
    End Sub


    ''' <summary>
    ''' Opens FormDocumentos for the current row. Row indexes -1 and 0 mean no data row is current,
    ''' and then nothing opens.
    ''' </summary>
    Friend Sub IrAlDocumento()
        Dim iIdDocumento As Integer
        Dim iidExpediente As Integer
        Dim fDocumentos As SolteVan.EvlaRex.RegistroDocumental.FormDocumentos

        Try

            With m_MefrmFormGestionVisado.GridGestionVisado
                If .Binder.RecordCount > 0 Then
                    If .CurrentCell.RowIndex <> -1 And .CurrentCell.RowIndex <> 0 Then
                        iIdDocumento = CInt(.Item(.CurrentCell.RowIndex, 1).CellValue)

                        'Si el usuario es el delineante buscaremos el expediente en el que se enmarca el
                        'documento (solo será válido para delineantes que trabajen en delegaciones).
                        iidExpediente = CInt(.Item(.CurrentCell.RowIndex, 2).CellValue)

                        fDocumentos = New SolteVan.EvlaRex.RegistroDocumental.FormDocumentos(iIdDocumento, iidExpediente)
                        RaiseEvent FormShow(fDocumentos, True)

                    End If
                End If
            End With
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    Friend Sub IrAlExpediente()
        Dim iidExpediente As Integer
        Dim fExpedientes As SolteVan.EvlaRex.RegistroDocumental.FormExpediente

        Try

            With m_MefrmFormGestionVisado.GridGestionVisado
                If .Binder.RecordCount > 0 Then
                    If .CurrentCell.RowIndex <> -1 And .CurrentCell.RowIndex <> 0 Then
                        'Si el usuario es el delineante buscaremos el expediente en el que se enmarca el
                        'documento (solo será válido para delineantes que trabajen en delegaciones).
                        iidExpediente = CInt(.Item(.CurrentCell.RowIndex, 1).CellValue)

                        ' The id comes from grid column 1 of the current row; the form is handed
                        ' to the host through FormShow.
                        fExpedientes = New SolteVan.EvlaRex.RegistroDocumental.FormExpediente(iidExpediente)
                        RaiseEvent FormShow(fExpedientes, True)

                    End If
                End If
            End With
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the antecedent code in column 10 to an expediente id on the server and opens that
    ''' expediente.
    ''' </summary>
    Friend Sub IrAlAntecedente()
        Dim iidExpediente As Integer
        Dim oExpediente As Expediente
        Dim fExpedientes As SolteVan.EvlaRex.RegistroDocumental.FormExpediente
        Dim scodigoExpediente As String

        Try

            With m_MefrmFormGestionVisado.GridGestionVisado
                If .Binder.RecordCount > 0 Then
                    If .CurrentCell.RowIndex <> -1 And .CurrentCell.RowIndex <> 0 Then
                        scodigoExpediente = CStr(.Item(.CurrentCell.RowIndex, 10).CellValue)
                        oExpediente = New Expediente
                        iidExpediente = oExpediente.GetIdExpedienteCodigo(scodigoExpediente)

                        ' A result of 0 means no expediente has that code, so an error message is
                        ' shown instead of opening a form.
                        If iidExpediente = 0 Then
                            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextExpedienteNoEncontrado"))
                        Else
                            fExpedientes = New SolteVan.EvlaRex.RegistroDocumental.FormExpediente(iidExpediente)
                            RaiseEvent FormShow(fExpedientes, True)
                        End If

                    End If
                End If
            End With
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Each reload replaces the table, so these columns are added again after every query; Contains
    ''' stops a cleared table from getting them twice. They become table columns 25 (RA), 26 (single
    ''' space) and 27 (three spaces, Int16 selection), matching Rev_Adm_Imagen, Cacheado and Cachear
    ''' in Columnas.
    ''' </summary>
    Private Sub AñadirColumnaSeleccion()
        Try

            If Not m_dSetGestionVisado.Tables(0).Columns.Contains("RA") Then
                m_dSetGestionVisado.Tables(0).Columns.Add("RA", Type.GetType(("System.String")))
                m_dSetGestionVisado.Tables(0).Columns("RA").DefaultValue = ""

            End If

            If Not m_dSetGestionVisado.Tables(0).Columns.Contains(" ") Then
                m_dSetGestionVisado.Tables(0).Columns.Add(" ", Type.GetType(("System.String")))
                m_dSetGestionVisado.Tables(0).Columns(" ").DefaultValue = ""
            End If

            If Not m_dSetGestionVisado.Tables(0).Columns.Contains("   ") Then
                m_dSetGestionVisado.Tables(0).Columns.Add("   ", Type.GetType(("System.Int16")))
                m_dSetGestionVisado.Tables(0).Columns("   ").DefaultValue = 0
            End If
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                RefrescarIconoCacheadoRAyER()
            End If
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fills the helper columns row by row from data already in the table and from the local cache
    ''' folder. It must run after AñadirColumnaSeleccion has created columns 25 to 27.
    ''' </summary>
    Private Sub RefrescarIconoCacheadoRAyER()
        Dim iCont As Integer
        Dim sAntecendente As String
        Dim sCodigoDocumento As String
        Dim sArchLocal As String
        Dim sValor As String

        Try
            If Not m_dSetGestionVisado Is Nothing Then
                For iCont = 0 To m_dSetGestionVisado.Tables(0).Rows.Count - 1
                    ' Only digital-delegation users get the cached flag: a single space in column
                    ' 26 when the compendium PDF exists at its cache path, empty otherwise. The
                    ' selection column 27 is reset to 0.
                    If System.Configuration.ConfigurationSettings.AppSettings("CodDelegacionDigital") = EstadoDeUsuario.CodigoDelegacion Then
                        sAntecendente = IIf(Not m_dSetGestionVisado.Tables(0).Rows(iCont).Item(4) Is DBNull.Value, m_dSetGestionVisado.Tables(0).Rows(iCont).Item(4), "")
                        ' Uses the same comma rule as MenuVerCompendio: the document code is the
                        ' part before the first comma, so a code without a comma throws.
                        sCodigoDocumento = CStr(m_dSetGestionVisado.Tables(0).Rows(iCont).Item("documento_Codigo").ToString.Substring(0, m_dSetGestionVisado.Tables(0).Rows(iCont).Item("documento_Codigo").ToString.IndexOf(","))).Trim
                        sArchLocal = DameRutaCompendio(m_dSetGestionVisado.Tables(0).Rows(iCont).Item(0), m_dSetGestionVisado.Tables(0).Rows(iCont).Item(1), sCodigoDocumento, sAntecendente)
                        If IO.File.Exists(sArchLocal) Then
                            sValor = " "
                        Else
                            sValor = ""
                        End If

                        m_dSetGestionVisado.Tables(0).Rows(iCont).Item(26) = sValor
                        m_dSetGestionVisado.Tables(0).Rows(iCont).Item(27) = 0
                    End If

                    ' For every row, column 25 gets a space when Rev_Administrativa (column 19)
                    ' holds any value; PrepareViewStyleInfo turns that into the review icon.
                    If m_dSetGestionVisado.Tables(0).Rows(iCont).Item(19) Is DBNull.Value Then
                        m_dSetGestionVisado.Tables(0).Rows(iCont).Item(25) = ""
                    Else
                        m_dSetGestionVisado.Tables(0).Rows(iCont).Item(25) = " "
                    End If
                Next iCont

            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    '''-------------------------------------------------------------------------------
    ''' Procedure:  GenerarCompendio
    ''' <summary>
    ''' Genera y da acceso al compendio del antecedente
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    '''-------------------------------------------------------------------------------
    Private Sub GenerarCompendio(ByVal iidExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodigoExp As String, ByVal scarpeta As String)
        ' Asks the cache engine to build the compendium only when it is not on disk yet;
        ' already-cached PDFs are never regenerated.
        Try

            m_MefrmFormGestionVisado.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Dim sArchLocal As String = DameRutaCompendio(iidExpediente, iIdDocumento, sCodigoExp, scarpeta)
            ' DoEvents lets the form process paint messages, so the wait cursor and the refreshed
            ' form show before the blocking server work.
            System.Windows.Forms.Application.DoEvents()
            m_MefrmFormGestionVisado.Refresh()

            If (Not IO.File.Exists(sArchLocal)) Then
                System.Windows.Forms.Application.DoEvents()

                ' Generation is keyed by document id, code and folder, the same three values that
                ' make up the path checked above.
                EvlaRex.RegistroDocumental.CacheEngine.GenerarCompendio(iIdDocumento.ToString, sCodigoExp, scarpeta)
                System.Windows.Forms.Application.DoEvents()

            End If


            m_MefrmFormGestionVisado.Cursor = System.Windows.Forms.Cursors.Default

        Catch exLog As Log.LogSavedException
            m_MefrmFormGestionVisado.Cursor = System.Windows.Forms.Cursors.Default
            Throw exLog

        Catch ex As Exception
            m_MefrmFormGestionVisado.Cursor = System.Windows.Forms.Cursors.Default
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the local cache path of a compendium without checking that it exists. The expediente
    ''' argument does not take part in the path.
    ''' </summary>
    Private Function DameRutaCompendio(ByVal iidExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodigoExp As String, ByVal scarpeta As String) As String
        Dim oEstruDoc As EstructuraDocumental
        Dim scarpetaBaseCache As String
        Dim sArchLocal As String

        Try

            oEstruDoc = New EstructuraDocumental()
            scarpetaBaseCache = oEstruDoc.DameRutaBaseCacheadoEstructuras()
            ' The path is DirectoryCache\code\document\folder\folder.pdf. For example, code A1,
            ' document 9 and folder F give ...\A1\9\F\F.pdf.
            sArchLocal = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("DirectoryCache") & "\" & sCodigoExp & "\" & iIdDocumento & "\" & scarpeta & "\" & scarpeta & ".pdf"


        Catch exLog As Log.LogSavedException
            Throw exLog

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()

        Finally
            oEstruDoc = Nothing
        End Try

        Return sArchLocal
    End Function

    ''' <summary>
    ''' Binds the reviewer combo to the list loaded in the constructor, showing names and returning
    ''' id_entidad as SelectedValue.
    ''' </summary>
    Private Function CargaComboVisadores()

        Try


            m_MefrmFormGestionVisado.cboVisadores.DataSource = m_dSetVisadores.Tables(0)
            m_MefrmFormGestionVisado.cboVisadores.DisplayMember = m_dSetVisadores.Tables(0).Columns("id_nombre_usuario").ColumnName
            m_MefrmFormGestionVisado.cboVisadores.ValueMember = m_dSetVisadores.Tables(0).Columns("id_entidad").ColumnName

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Sums the weight column of the current table for the total box. Rows removed by the pruning
    ''' in Refrescar are already gone after AcceptChanges, so they do not count.
    ''' </summary>
    Private Function iDameSumaPeso() As Integer
        Dim iCont As Integer
        Dim dSuma As Double

        Try
            If Not (m_dSetGestionVisado Is Nothing) Then
                For iCont = 0 To m_dSetGestionVisado.Tables(0).Rows.Count - 1
                    Try
                        ' Null weights count as 0, and a value that cannot be added is skipped by
                        ' the inner Try. For example, 5 + 10 + null = 15.
                        dSuma = dSuma + IIf(Not m_dSetGestionVisado.Tables(0).Rows(iCont).Item(14) Is DBNull.Value, m_dSetGestionVisado.Tables(0).Rows(iCont).Item(14), 0)
                    Catch ex As Exception

                    End Try

                Next iCont

            End If
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
        ' CInt rounds the Double total, sending halves to the even number.
        Return CInt(dSuma)

    End Function

    ''' <summary>
    ''' Fills the delegation list from the connected user's data. It is loaded only once, when the
    ''' list has no data source yet, so the user's checks survive later calls.
    ''' </summary>
    Friend Sub CargarListViewDelegacionesUsuario()
        Dim odSet As DataSet
        Dim oUsuarios As SolteVan.ComponentesDeServidor.Seguridad.Usuarios

        Try
            If m_MefrmFormGestionVisado.checkedListDelegaciones.DataSource Is Nothing Then


                odSet = New DataSet()

                oUsuarios = New SolteVan.ComponentesDeServidor.Seguridad.Usuarios()

                odSet = oUsuarios.ObtenerDatosUsuario(EstadoDeUsuario.UsuarioConectado)

                m_MefrmFormGestionVisado.checkedListDelegaciones.DataSource = odSet.Tables("Usuario_Delegaciones")

                m_MefrmFormGestionVisado.checkedListDelegaciones.ValueMember = odSet.Tables("Usuario_Delegaciones").Columns("id_entidad_Delegacion").ColumnName

                m_MefrmFormGestionVisado.checkedListDelegaciones.DisplayMember = odSet.Tables("Usuario_Delegaciones").Columns("Nombre").ColumnName

                ' Preselects and checks the user's own delegation. If it is not in the list,
                ' SelectedIndex is -1 and nothing is checked.
                m_MefrmFormGestionVisado.checkedListDelegaciones.SelectedValue = EstadoDeUsuario.CodigoDelegacion
                If Not m_MefrmFormGestionVisado.checkedListDelegaciones.SelectedIndex = -1 Then
                    m_MefrmFormGestionVisado.checkedListDelegaciones.SetItemChecked(m_MefrmFormGestionVisado.checkedListDelegaciones.SelectedIndex, True)
                End If


            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            odSet = Nothing
            oUsuarios = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Ordinal positions of the query columns plus the three helper columns. Table indexes used in
    ''' this class follow this order, and grid Item columns are one higher; for example,
    ''' Id_Entidad_Visador is 15 here and grid column 16.
    ''' </summary>
    Private Enum Columnas
        id_expediente
        id_documento
        Id_Objeto_Unico_WorkFlow
        Id_Proceso
        Ultima_Entrega
        Fecha_Entrada
        Fecha_visado
        Fecha_Correccion
        Documento_Codigo
        Antecedente
        Titulo_Documento
        Titulo_Expediente
        Ubicacion
        Colegiado
        Peso
        Id_Entidad_Visador
        enviocompleto
        Incidencias
        preparado
        Rev_Administrativa
        CFO_Rev
        Dilix_Infor
        Ultima_Modificacion_Fecha
        prioridad
        id_domicilio
        Rev_Adm_Imagen
        Cacheado
        Cachear

    End Enum

#End Region

#Region " Threads Refresco "
    'Este metodo esta hecho para que lo ejecute un thread
    Public Sub RefreshThread()
        ' The first pass only sleeps, so no automatic reload happens at start. After that, each
        ' pass sleeps sleep_time_thread seconds and adds one tick.
        Dim bprimera As Boolean = True
        Try

            '
            'INICIALIZAMOS EL HILO DE REFRESCO
            '

            m_iCuentaHiloRefresco = 0

            ' The loop ends once PararHilo clears the form's m_bRunRefreshThread, at the latest
            ' one sleep later.
            While m_MefrmFormGestionVisado.m_bRunRefreshThread


                If (bprimera = False) Then

                    ' Reloads only when not blocked by editing and after enough ticks. The counter
                    ' is reset even when the form is hidden, so a hidden form simply skips that
                    ' reload.
                    If (m_bBloquearHilo = False) AndAlso m_iCuentaHiloRefresco >= m_MefrmFormGestionVisado.m_iPeriodoRefrescoDelHilo Then

                        If m_MefrmFormGestionVisado.Visible Then
                            ' The grid and its controls belong to the UI thread, so Refrescar is
                            ' marshalled with Invoke, which waits until the reload has finished.
                            m_MefrmFormGestionVisado.Invoke(New FunctionRefresh(AddressOf Refrescar))
                        End If

                        m_iCuentaHiloRefresco = 0
                    End If

                End If

                bprimera = False
                System.Threading.Thread.Sleep(sleep_time_thread * 1000)

                m_iCuentaHiloRefresco = m_iCuentaHiloRefresco + 1

            End While


        Catch ex As Log.LogSavedException
            ' Errors end the loop and are shown from this thread rather than rethrown, because an
            ' unhandled exception on a thread would end the process.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Control Thread Refresco"

    ''' <summary>
    ''' Starts the background reload loop, or lets a still-running loop continue.
    ''' </summary>
    Friend Sub ArrancarHiloRefresco()

        m_MefrmFormGestionVisado.m_bRunRefreshThread = True

        ' A new thread is created only if none is alive, so repeated calls do not start
        ' duplicates. IsBackground lets the application exit without stopping the thread first.
        If (m_oThreadRefresh Is Nothing) OrElse (m_oThreadRefresh.IsAlive = False) Then
            m_oThreadRefresh = New System.Threading.Thread(AddressOf RefreshThread)
            m_oThreadRefresh.IsBackground = True
            m_oThreadRefresh.Start()
        End If

    End Sub


    Friend Sub PararHilo()
        Try
            ' Only clears the flag; the thread leaves its loop after its current sleep and is not
            ' waited for.
            m_MefrmFormGestionVisado.m_bRunRefreshThread = False
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

#End Region


#End Region
End Class
