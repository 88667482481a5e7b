Partial Public Class FormDatosTecnicosEdificacionCode

    ''' <summary>
    ''' Prepara las filas y columnas relacionadas con la fila que se va a eliminar
    ''' </summary>
    Friend Sub GridSuperficiesPlanta_RowsDeleting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs)
        Try
            Me.PreparaParaEliminarFilasConsecutivasEnVistaPlantas(sender, e)
        Catch gexc As Generic.Log.LogSavedException
            ' Exceptions that are already logged pass through unchanged, so each error is
            ' logged once up the call chain. Any other exception is logged here and replaced
            ' by a new LogSavedException that carries no inner exception. The same pattern
            ' repeats in every method below.
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Control de las teclas introducidas para que provoque el cambio de fila o columna en el grid de superficies
    ''' </summary>
    Friend Sub GridSuperficies_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try

            ' Depende de la columa donde está el curso poso:
            Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
            oCurrentCell = Me.m_oFrm.GridSuperficies.CurrentCell

            ' The wrap column is fixed at CT12 here, unlike in the plantas grid. Adding or
            ' moving columns in GridSuperficies means updating CT12 and the targets 3, 8 and
            ' 10 together.
            If oCurrentCell.ColIndex = CT12 Then

                If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then

                    ' Mover a la siguiente fila
                    Me.m_oFrm.GridSuperficies.CurrentCell.MoveTo(oCurrentCell.RowIndex + 1, 3)

                End If

            End If

            'Si está en la columna "m2" o "nº veces" o "planta" pasar a la siguiente columna
            If oCurrentCell.ColIndex = 7 Then

                If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then

                    ' Mover a la siguiente columna
                    Me.m_oFrm.GridSuperficies.CurrentCell.MoveTo(oCurrentCell.RowIndex, 8)

                End If

            End If


            If oCurrentCell.ColIndex = 9 Then

                If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then

                    ' Mover a la siguiente columna
                    Me.m_oFrm.GridSuperficies.CurrentCell.MoveTo(oCurrentCell.RowIndex, 10)

                End If

            End If

        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Control de las teclas introducidas para que provoque el cambio de fila o columna en el grid de superficies
    ''' en vista plantas
    ''' </summary>
    Friend Sub GridSuperficiesPlanta_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try

            ' Depende de la columa donde está el curso poso:
            Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
            oCurrentCell = Me.m_oFrm.GridSuperficiesPlanta.CurrentCell

            ' The last column is taken as the binder's column count, so the wrap point follows
            ' added or removed bound columns. Enter or Tab there goes to column 1 of the next
            ' row.
            If oCurrentCell.ColIndex = Me.m_oFrm.GridSuperficiesPlanta.Binder.InternalColumns.Count Then

                If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then

                    ' Mover a la siguiente fila
                    Me.m_oFrm.GridSuperficiesPlanta.CurrentCell.MoveTo(oCurrentCell.RowIndex + 1, 1)

                End If

            End If

            'Si está en la columna "m2" pasar a la siguiente columna
            If oCurrentCell.ColIndex = 5 Then

                If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then

                    ' Mover a la siguiente columna
                    Me.m_oFrm.GridSuperficiesPlanta.CurrentCell.MoveTo(oCurrentCell.RowIndex, 6)

                End If

            End If

        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Importar las Superficies del Documento Anterior
    ''' </summary>
    Friend Sub ImportarSuperficies()
        Try
            Using FrmImportarSuperficies As New FormDocumentosSuperficiesAnteriores(Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_oFrm.ExpedienteCodigo, False)
            FrmImportarSuperficies.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            FrmImportarSuperficies.ChangeColor()

            ' Refresh and save happen only on OK. Cancelling leaves the grid and the document
            ' as they were.
            If FrmImportarSuperficies.ShowDialog() = DialogResult.OK Then
                ' Refresco los datos de las superficies
                Me.RefrescarSuperficies()

                ' Guardamos el documento de datos técnicos
                Me.GuardarDocumentoDatosTecnicos()

            End If

            End Using
        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Exportar superficies
    ''' </summary>
    Friend Sub ExportarSuperficies()
        Try
            Dim oEx As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente

            ' Verificamo si estamos en vista plantas, en caso afirmativo extraemos los datos 
            ' al dataset de datos en cada gurdo
            If Me.m_bVistaPlantasActiva Then
                ' This runs before the confirmation, so the plantas data is already moved into
                ' the DataSet even when the answer is No.
                Me.m_oSuperficiesTransformacion.PreparaVistaPlantasParaGuardar()
            End If

            ' Confirmamos la exportación
            If Gui.Forms.WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_EXPORTAR_SUPERFICIES_EXPEDIENTE), MessageBoxButtons.YesNo) = DialogResult.Yes Then

                ' Exportamos las superficies
                oEx.ImportarSuperficiesDocumento(m_iIdExpediente, m_iIdDocumento, New Object() {EstadoDeUsuario.UsuarioConectado})

                ' Mensaje con superficies exportadas
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_SUPERFICIES_EXPORTADAS))
            End If

        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Separa las fases que se han superpuesto en locales colindantes en 2 unidades
    ''' </summary>
    Friend Sub DesagregarSuperficies()
        Dim oTables As Generic.DataManager.Server.TablesManagerServer
        Try

            ' In vista plantas the method does nothing at all, not even the refocus below.
            If Not Me.m_bVistaPlantasActiva Then

                ' ### INICIALIZAR CLASES. ###
                oTables = New Generic.DataManager.Server.TablesManagerServer()

                ' ### DESAGREGAR LOS LOCALES QUE ESTÉN UNIDOS E INCLUSO DISTINTO NUM. DE FASES. ###
                If Me.m_oFrm.GridSuperficies.Binder.RecordCount > 0 Then
                    ' With an empty grid no split happens, but the focus move below still
                    ' runs.
                    With Me.m_oFrm.GridSuperficies
                        Dim iValor As Integer
                        Dim iConta As Integer
                        Dim oFilaNueva As DataRow

                        ' Column 11 holds the number of units. Rows with 1 or fewer are left
                        ' as they are.
                        If .Item(Me.m_iFilaActiva, 11).CellValue > 1 Then

                            ' Recuperamos valor de cajón, ventanal, balcón... (hay algunos que el número de fases viene inicializado a 2 por defecto,
                            ' con lo que nos podemos encontrar que la opción "Número de unidades baremadas" sea igual a 1, pero el número
                            ' de fases definidas sea mayor que 1).
                            iValor = CInt(.Item(Me.m_iFilaActiva, 4).CellValue)

                            ' The loop bound is read once, before the original row is cut to 1
                            ' unit after the loop. It runs count − 1 times: 3 units gives
                            ' iConta 0 to 1, so two new rows plus the original, each with 1
                            ' unit. With 1 unit the bound is −1 and nothing runs.
                            For iConta = 0 To CInt(.Item(Me.m_iFilaActiva, 11).CellValue - 2)

                                ' ### AÑADIR NUEVA FILA EN BD. ###
                                ' Se empieza por la quinta columna porqueya hemos añadido la primera de forma automática.
                                iValor += 1

                                ' Incluimos valores de la fila.
                                oFilaNueva = Me.m_dSetSuperficies.Tables(TABLA_SUPERFICIES).NewRow()
                                ' Each copy gets its own key from the "DBCentral" sequence.
                                ' TABLA_SUPERFICIES names both that sequence and the DataSet
                                ' table.
                                oFilaNueva(0) = oTables.GetNextSequence("DBCentral", TABLA_SUPERFICIES)
                                ' Field n of the new row copies grid column n + 1 for fields 1
                                ' to 9, except field 3, which gets iValor. Field 10 is the
                                ' unit count, forced to 1. Field 11 copies column CT12.
                                ' Changing the grid's column order breaks this mapping.
                                oFilaNueva(1) = .Item(Me.m_iFilaActiva, 2).CellValue
                                oFilaNueva(2) = .Item(Me.m_iFilaActiva, 3).CellValue
                                ' Each copy takes the next value after column 4 of the
                                ' original row. With 5 there and 3 units, the copies get 6 and
                                ' 7, and the original keeps 5.
                                oFilaNueva(3) = iValor
                                oFilaNueva(4) = .Item(Me.m_iFilaActiva, 5).CellValue
                                oFilaNueva(5) = .Item(Me.m_iFilaActiva, 6).CellValue
                                oFilaNueva(6) = .Item(Me.m_iFilaActiva, 7).CellValue
                                oFilaNueva(7) = .Item(Me.m_iFilaActiva, 8).CellValue
                                oFilaNueva(8) = .Item(Me.m_iFilaActiva, 9).CellValue
                                oFilaNueva(9) = .Item(Me.m_iFilaActiva, 10).CellValue
                                oFilaNueva(10) = 1
                                oFilaNueva(11) = .Item(Me.m_iFilaActiva, CT12).CellValue

                                ' The row only goes into the DataSet table here; nothing in
                                ' this method writes it to the database.
                                Me.m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows.Add(oFilaNueva)

                            Next

                            ' Modificamos la fila con más de 1 unidad, cambiando el núm. de unidades baremadas a 1.
                            .Item(Me.m_iFilaActiva, 11).CellValue = 1
                        End If
                    End With
                End If

                ' Volvemos a colocar el foco en la grid y derecha de la celda que esté más a la derecha
                Me.m_oFrm.GridSuperficies.Focus()
                ' Column 3 is also where Enter or Tab from column CT12 lands, so editing
                ' resumes at the start of the row after RecordCount.
                Me.m_oFrm.GridSuperficies.CurrentCell.MoveTo(Me.m_oFrm.GridSuperficies.Binder.RecordCount + 1, 3)
            End If
        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oTables = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Copia los datos de superficies al portapaples
    ''' </summary>
    Friend Sub CopiarSuperficiesPortapales()
        Try
            Me.m_oFrm.Cursor = Cursors.WaitCursor

            If Me.m_bVistaPlantasActiva Then
                ' Only the grid of the active view is copied. Rows end in CRLF and cells are
                ' split by Tab, which spreadsheet applications paste as rows and columns.
                ' Clipboard.SetDataObject needs an STA thread.
                Clipboard.SetDataObject(Me.m_oFrm.GridSuperficiesPlanta.DataGridToStringData(vbCrLf, vbTab, False, False))
            Else
                Clipboard.SetDataObject(Me.m_oFrm.GridSuperficies.DataGridToStringData(vbCrLf, vbTab, False, False))
            End If

            ' The cursor is restored before the modal message, so it does not stay as
            ' WaitCursor while the message is open. Each catch restores it as well.
            Me.m_oFrm.Cursor = Cursors.Default
            Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextEndCopyClipboard"))

        Catch gexc As Generic.Log.LogSavedException
            Me.m_oFrm.Cursor = Cursors.Default
            Throw gexc

        Catch ex As Exception
            Me.m_oFrm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        End Try
    End Sub

    ''' <summary>
    ''' Establece el estado de los controles para el modo edición
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            ' Delegation mode makes the surfaces tab read-only first, then switches off the
            ' baremación menus.
            Me.ControlesModoConsultaDelegacionSuperficies()
            Me.ControlesModoConsultaDelegacionBaremacion()
        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Pasa el groupbox del panel de baremación al modo de edición
    ''' </summary>
    Private Sub ModoEdicionBaremacion()
        Try
            Me.m_oFrm.SuspendLayout()

            Me.m_oFrm.groupboxBaremacion.ChangeDisplayMode(Gui.DisplayModes.Edit)

            ' Under TORNERA only textboxHonorariosReales becomes editable, not the
            ' whole honorarios group.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                Me.m_oFrm.groupHonorarios.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Else
                Me.m_oFrm.textboxHonorariosReales.ChangeDisplayMode(Gui.DisplayModes.Edit)
            End If

            Me.m_oFrm.groupCoeficientes.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_oFrm.groupfases.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_oFrm.groupPresupuestos.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_oFrm.GroupMcModulo.ChangeDisplayMode(Gui.DisplayModes.Edit)

            'Grids
            Me.m_oFrm.GridFases.ChangeDisplayMode(Gui.DisplayModes.View)
            ' The type of baremación and GridFases stay read-only even in edit mode.
            Me.m_oFrm.comboTipoBaremacion.ChangeDisplayMode(Gui.DisplayModes.View)

            'Controles no editables
            Me.m_oFrm.textboxMcPositivo.ChangeDisplayMode(Gui.DisplayModes.View)
            ' These read-only settings come after the group calls, so they hold even if a
            ' group's mode change reaches its child controls.
            Me.m_oFrm.textboxMcNegativo.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.textboxMcAnterior.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.textboxPmbActual.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.textBoxPmbEntrada.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.textBoxPmbAplicacion.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.textboxHonorariosRec.ChangeDisplayMode(Gui.DisplayModes.View)

            ' Cambia el estado de los botones y de las opciones
            Me.ControlesModoEdicionBaremacion()

            ' The button and menu changes run while layout is still suspended.
            Me.m_oFrm.ResumeLayout()
        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Pasa el groupbox del panel de baremación al modo de consulta
    ''' </summary>
    Private Sub ModoConsultaBaremacion()
        Try
            Me.m_oFrm.SuspendLayout()

            ' Groupboxes
            Me.m_oFrm.groupboxBaremacion.ChangeDisplayMode(Gui.DisplayModes.View)

            Me.m_oFrm.groupHonorarios.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.groupCoeficientes.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.groupfases.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.groupPresupuestos.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.GroupMcModulo.ChangeDisplayMode(Gui.DisplayModes.View)

            'Controles, sólo controles de lectura
            Me.ControlesModoConsultaBaremacion()

            Me.m_oFrm.ResumeLayout()
        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Desbloquea los controles según el modo de Edición.
    ''' </summary>
    Private Sub ControlesModoEdicionBaremacion()
        Try
            ' The entry date picker is shown only in edit mode; consult mode hides it again.
            Me.m_oFrm.dtPickerFechaEntrada.Visible = True
            Me.m_oFrm.panelBotones.Enabled = True

            ' Ninguno de estos controles se puede modificar por el usuario.
            Me.m_oFrm.textboxCa.ReadOnly = True
            Me.m_oFrm.textboxCaAnual.ReadOnly = True
            ' The PMB de aplicación pair is hidden in both edit and consult modes.
            Me.m_oFrm.labelPmbAplicacion.Visible = False
            Me.m_oFrm.textBoxPmbAplicacion.Visible = False
            ' These two are disabled on top of the read-only display mode set in
            ' ModoEdicionBaremacion.
            Me.m_oFrm.textboxMcAnterior.Enabled = False
            Me.m_oFrm.textboxMcNegativo.Enabled = False

            'Opciones del Menú Baremación
            Me.m_oFrm.m_oWCMModificarBaremacion.Enabled = False
            ' While editing, the menus that modify, delete, confirm or sign the baremación are
            ' off. ControlesModoConsultaBaremacion turns them back on.
            Me.m_oFrm.m_oWCMHonorariosManuales.Enabled = False
            Me.m_oFrm.m_oWCMEliminarBaremacion.Enabled = False

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' Only this menu item is checked for Nothing; the others here are used without
                ' a check.
                If Not Me.m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then
                    Me.m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                End If

                Me.m_oFrm.m_oWCMVisar.Enabled = False
            End If

            'Opciones menú Fases, Datos Económicos, ...
            Me.m_oFrm.m_oWCMFases.Enabled = False
            Me.m_oFrm.m_oWCMDatosEconomicos.Enabled = False

            ' Under TORNERA the Gestión menu items are left in whatever state they
            ' had.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                'Menú Gestión
                Me.m_oFrm.m_oWCMExpediente.Enabled = False
                Me.m_oFrm.m_oWCMDocumento.Enabled = False
                Me.m_oFrm.m_oWCMRefrescar.Enabled = False
            End If

        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Bloquea los controles según el modo de Consulta.
    ''' </summary>
    Private Sub ControlesModoConsultaBaremacion()
        Try
            Me.m_oFrm.comboTipoBaremacion.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.panelBotones.Enabled = False
            Me.m_oFrm.dtPickerFechaEntrada.Visible = False
            Me.m_oFrm.labelPmbAplicacion.Visible = False
            Me.m_oFrm.textBoxPmbAplicacion.Visible = False

            'Opciones de Menú
            If Not Me.m_bHayBaremacion Then
                ' Modificar is enabled when there is a baremación, or when m_bHayDocumentos is
                ' True without one. Honorarios manuales and Eliminar need a saved baremación.
                If Not Me.m_bHayDocumentos Then
                    Me.m_oFrm.m_oWCMModificarBaremacion.Enabled = False
                Else
                    Me.m_oFrm.m_oWCMModificarBaremacion.Enabled = True
                End If

                Me.m_oFrm.m_oWCMHonorariosManuales.Enabled = False
                Me.m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
            Else
                Me.m_oFrm.m_oWCMModificarBaremacion.Enabled = True
                Me.m_oFrm.m_oWCMHonorariosManuales.Enabled = True
                Me.m_oFrm.m_oWCMEliminarBaremacion.Enabled = True
            End If

            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' Confirmar is enabled only while the baremación is not yet confirmed. Visar
                ' is enabled either way.
                If Me.m_bBaremacionConfirmada Then
                    If Not Me.m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then
                        Me.m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                    End If

                Else
                    If Not Me.m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then
                        Me.m_oFrm.m_oWCMConfirmarBaremacion.Enabled = True
                    End If

                End If

                Me.m_oFrm.m_oWCMVisar.Enabled = True
            End If

            'Opciones menú Fases, Datos Económicos, ...
            Me.m_oFrm.m_oWCMFases.Enabled = True
            ' Fases and Datos Económicos are re-enabled here whatever the baremación state.
            Me.m_oFrm.m_oWCMDatosEconomicos.Enabled = True

            'Menú Gestión
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                Me.m_oFrm.m_oWCMExpediente.Enabled = True
                Me.m_oFrm.m_oWCMDocumento.Enabled = True
                Me.m_oFrm.m_oWCMRefrescar.Enabled = True
            End If
        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Bloquea los controles según el modo de Consulta para la Delegación.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacionBaremacion()
        Try
            ' Menú de Baremación:
            If Not Me.m_oFrm.m_oWCMConfirmarBaremacion Is Nothing Then
                Me.m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
            End If

            ' Delegation consult mode turns these off whatever the baremación state. Datos
            ' Económicos is left untouched.
            Me.m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
            Me.m_oFrm.m_oWCMHonorariosManuales.Enabled = False
            Me.m_oFrm.m_oWCMModificarBaremacion.Enabled = False

            ' Menú de Expediente:
            Me.m_oFrm.m_oWCMFases.Enabled = False
            ' Visar is changed only outside TORNERA, as in the other mode methods.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                Me.m_oFrm.m_oWCMVisar.Enabled = False
            End If
        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Prepara los controles del grid superficies en modo consulta 
    ''' </summary>
    Private Sub ModoConsultaControlesSuperficiesPresupuestoVivienda()
        Try
            Me.m_oFrm.SuspendLayout()

            'Controles no editables
            Me.m_oFrm.textboxNumeroViviendas.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.textboxNumeroViviendasAfectadas.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.TextBoxPem.ChangeDisplayMode(Gui.DisplayModes.View)
            ' Both grids become read-only regardless of which view is active.
            Me.m_oFrm.GridSuperficies.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.GridSuperficiesPlanta.ChangeDisplayMode(Gui.DisplayModes.View)

            'Página Mcs Novación Modificada
            Me.m_oFrm.textBoxSuperficie.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.textBoxMcNeg.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.textboxMcPos.ChangeDisplayMode(Gui.DisplayModes.View)

            'Oculto el botón Guardar
            Me.m_oFrm.ButtonGuardarDatosTecnicos.Enabled = False

            Me.m_oFrm.ResumeLayout()
        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Prepara el estado de la pestaña de datos del presupuesto 
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacionSuperficies()
        Try
            Me.m_oFrm.SuspendLayout()

            'Groupbox
            Me.m_oFrm.GroupSuperficies.ChangeDisplayMode(Gui.DisplayModes.View)
            ' Layout resumes before the menu changes, since changing Enabled on menu items
            ' needs no layout suspension.
            Me.m_oFrm.ResumeLayout()

            'Menú, delegación sólo se puede consultar
            Me.m_oFrm.m_oWCMExportar.Enabled = False
            Me.m_oFrm.m_oWCMDesagregar.Enabled = False
            Me.m_oFrm.m_oWCMImportar.Enabled = False
            Me.m_oFrm.m_oWCMAnadirColumnaCu.Enabled = False
            Me.m_oFrm.m_oWCMEliminarSuperficies.Enabled = False

            'Oculto el botón Guardar
            Me.m_oFrm.ButtonGuardarDatosTecnicos.Enabled = False
        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Prepara el estado de la pestaña de datos del presupuesto 
    ''' </summary>
    Private Sub ModoEdicionControlesSuperficiesPresupuestoViviendas()
        Try

            Me.m_oFrm.SuspendLayout()

            'Controles que se podrán modificar
            Me.m_oFrm.textboxNumeroViviendas.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_oFrm.textboxNumeroViviendasAfectadas.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_oFrm.TextBoxPem.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_oFrm.GridSuperficies.ChangeDisplayMode(Gui.DisplayModes.Edit)
            ' New rows can be added in both grids; the consult methods shown do not turn
            ' EnableAddNew off again.
            Me.m_oFrm.GridSuperficies.EnableAddNew = True
            Me.m_oFrm.GridSuperficiesPlanta.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.m_oFrm.GridSuperficiesPlanta.EnableAddNew = True

            'Casos que sólo se podrán consultar
            Me.m_oFrm.textBoxSuperficie.ChangeDisplayMode(Gui.DisplayModes.View)
            ' The superficie and Mc fields stay read-only even in edit mode.
            Me.m_oFrm.textBoxMcNeg.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oFrm.textboxMcPos.ChangeDisplayMode(Gui.DisplayModes.View)

            'Guardar un documento Datos Técnicos
            Me.m_oFrm.ButtonGuardarDatosTecnicos.Enabled = True


            Me.m_oFrm.ResumeLayout()
        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Comprueba que estén rellenos todos los campos obligatorios.
    ''' </summary>
    Private Function ComprobarCamposObligatoriosDatosTecnicos() As Boolean
        Try
            ' At most one message is shown. PEM is checked only when Núm. Viviendas passes,
            ' and the PMB check runs only when both pass. A field counts as missing only while
            ' its edition mode is Insert, and a value of only spaces counts as empty.
            Dim bCorrecto As Boolean = True

            ' Comprobar Textbox Núm. Viviendas
            If Me.m_oFrm.textboxNumeroViviendas.CurrentEditionMode = Gui.EditionModes.NotMandatory And _
               Me.m_oFrm.textboxNumeroViviendas.Text.Trim = "" Then
                bCorrecto = False
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageIntroducirNumeroViviendas"))
            Else
                ' Comprobar Textbox PEM
                If Me.m_oFrm.TextBoxPem.CurrentEditionMode = Gui.EditionModes.NotMandatory And _
                   Me.m_oFrm.TextBoxPem.Text.Trim = "" Then
                    bCorrecto = False
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageIntroducirPEM"))
                End If
            End If

            If bCorrecto Then
                ' Under TORNERA the PMB check is skipped, and the result rests on the
                ' two fields alone.
                If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    ' Comprobamos que el Pmb no sea inferior al 7% respecto a PEM
                    bCorrecto = Me.CompruebaPorcentajePEM_PMB()
                End If
            End If

            Return bCorrecto
        Catch gexc As Generic.Log.LogSavedException
            Throw gexc
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

End Class
