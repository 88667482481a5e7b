' Code-behind handlers for a technical data form. They manage a grid of surface rows, the tooltips
' on its headers, the validation of the final CDV and final price fields, and the menu actions
' that switch between view and edit modes, add uses, import earlier surfaces, confirm or delete
' the baremación, and open related forms. Most grid and menu paths end by calling
' ActualizarDatosComplejidad. Where a guard is present, that call runs only when the edit-surfaces
' menu item is disabled and GroupBoxComplejidad.DisplayMode is 0. Every handler follows one error
' pattern: a LogSavedException passes through unchanged, and any other exception is first saved to
' the remote log and then replaced by a new LogSavedException, so each error is logged once.
Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.DataRowExtensions
Imports System.Windows.Forms
Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log

Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex.RegistroDocumental.Utilidades
Imports SolteVan.EvlaRex.Seguridad
Imports System.Linq

Partial Public Class FormDatosTecnicosNuevoCalculo2016Code


#Region "Eventos"
#End Region

#Region "Atributos"
    'Formulario gráfico

    'Control de Usos

    'datos del documento actual

    'Datos de las filas de las superficies

#End Region

#Region "Funciones Privadas"

#Region "Grid Superficies"
    '''''''''''''''''''''''''''' GRID DE SUPERFICIES ''''''''''''''''''''''''''''

    'Al añador una nueva fila del grid introduce el identificador de transformación y superficie
    '+ los valores por defecto de las columnas "Repeticio_Planta" (1) y "Viviendas" (0)
    Friend Sub GridSuperficies_RowInserting(ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Try
            ' Both counters are incremented before they are written, so each new row gets the
            ' previous maximum plus one. For example, if m_iIdSuperficie was 7, the inserted row
            ' gets surface id 8.
            m_iIdFilaTransformacionUltimo += 1
            m_iIdSuperficie += 1
            Dim iCol As Integer

            With m_oFrm.GridSuperficies

                'Id transformación
                .Item(e.RowIndex, 4).CellValue = m_iIdFilaTransformacionUltimo
                .Item(e.RowIndex, 2).Text = m_iIdExpediente
                .Item(e.RowIndex, 3).Text = m_iIdDocumento
                ' Column 5 receives both a DBNull cell value and an empty text further down, so
                ' the row starts with no value in that column.
                .Item(e.RowIndex, 5).CellValue = DBNull.Value
                .Item(e.RowIndex, 1).Text = m_iIdSuperficie
                .Item(e.RowIndex, 7).CellValue = 0
                .Item(e.RowIndex, 8).CellValue = ""
                .Item(e.RowIndex, 9).CellValue = ""
                .Item(e.RowIndex, 5).Text = ""
                .Item(e.RowIndex, 18).CellValue = 0

                'la columna de repeticiones se pone por defecto a 1
                If .Item(e.RowIndex, 10).Text = "" Then
                    .Item(e.RowIndex, 10).Text = "1"
                End If

                ' Columns 19 up to InternalColumns.Count (inclusive) hold the use columns. Any of
                ' them left blank is set to 0, so new rows never carry empty use values into the
                ' complexity calculation.
                For iCol = 19 To .Binder.InternalColumns.Count
                    If .Item(e.RowIndex, iCol).Text = "" Then
                        .Item(e.RowIndex, iCol).CellValue = 0
                    End If
                Next

            End With
            'Recalculamos la complejidad.
            If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = 0 Then
                ActualizarDatosComplejidad()
            End If

            If ComponentesDeServidor.Constantes.TORNERA Then
                ' The delete-line link is shown here once the grid has records, but this method
                ' never hides it.
                If Me.m_oFrm.GridSuperficies.Binder.RecordCount > 0 Then
                    Me.m_oFrm.WinLinkLabelEliminarLinea.Visible = True
                End If
            End If
        Catch ex As LogSavedException
            ' An exception that has already been logged is rethrown as it is, so it is not written
            ' to the remote log a second time.
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub GridSuperficies_RowsDeleted(ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs)
        Try
            ' This uses the same guard as row insertion, so deleting rows refreshes complexity
            ' only when the edit-surfaces item is disabled and DisplayMode is 0.
            If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = 0 Then
                ActualizarDatosComplejidad()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub txtCdvFinal_LostFocus()
        Try

            ' Non-numeric text is ignored entirely: the motive mode, the label and the final price
            ' are all left unchanged.
            If IsNumeric(m_oFrm.txtCdvFinal.Text) Then
                ' When the final CDV differs from the computed CDV (for example, 12 against 10), a
                ' revision motive becomes mandatory and its current selection is cleared. When the
                ' two values are equal, the motive becomes optional again, but labelMotivo stays
                ' visible.
                If m_oFrm.txtCdvFinal.DecimalNumber <> m_oFrm.txtCdv.DecimalNumber Then
                    m_oFrm.comboMotivo.ChangeEditionMode(EditionModes.Mandatory)
                    m_oFrm.comboMotivo.SelectedValue = Nothing
                    m_oFrm.labelMotivo.Visible = True
                Else
                    m_oFrm.comboMotivo.ChangeEditionMode(EditionModes.NotMandatory)
                End If
                ' While m_bRefrescando is set, the final price is not recomputed, so values being
                ' loaded into the form are not overwritten by CalculaCoste.
                If Not m_bRefrescando Then
                    ' This overwrites any final price the user entered with the cost derived from
                    ' the final CDV.
                    m_oFrm.txtPrecioFinal.DecimalNumber = CalculaCoste(m_oFrm.txtCdvFinal.DecimalNumber)

                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Friend Sub txtPrecioFinal_LostFocus()
        Try

            ' This mirrors txtCdvFinal_LostFocus but compares prices and recomputes nothing. A
            ' final price of 500 against a current price of 450 makes the motive mandatory.
            If IsNumeric(m_oFrm.txtPrecioFinal.Text) Then
                'Comprobar que el precio final sea distinto del precio actual
                If m_oFrm.txtPrecioFinal.DecimalNumber <> m_oFrm.txtPrecio.DecimalNumber Then
                    m_oFrm.comboMotivo.ChangeEditionMode(EditionModes.Mandatory)
                    m_oFrm.comboMotivo.SelectedValue = Nothing
                    m_oFrm.labelMotivo.Visible = True
                Else
                    m_oFrm.comboMotivo.ChangeEditionMode(EditionModes.NotMandatory)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    'Termina de cumplimentar los campos de la fila de superficies de la base de datos
    Friend Sub GridSuperficies_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        Dim oCelda As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Dim iCol As Integer
        Dim bTextLeido As Boolean = True
        Try

            oCelda = m_oFrm.GridSuperficies.CurrentCell

            ' Data source columns 10 and 11 are checked against grid columns 11 and 12, which
            ' gives a one-column offset between the data source and the grid. If either required
            ' column is blank in the grid, the edit is not confirmed.
            For iCol = 10 To 11
                If Not m_oFrm.GridSuperficies.Binder.DataSource.Columns(iCol).AllowDBNull AndAlso m_oFrm.GridSuperficies.Item(oCelda.RowIndex, iCol + 1).Text.Trim() = "" Then
                    bTextLeido = False
                End If
            Next


            If bTextLeido = True Then
                ' The pending cell edit is committed before the row check, so
                ' ComprobarFilaGridSuperficiesIntroducida sees the new value.
                oCelda.ConfirmChanges()

                ' Only edits in columns 6, 10, 11 or 12 and above can trigger a recalculation; an
                ' edit in column 7 does not. Because Or and And do not short-circuit,
                ' ComprobarFilaGridSuperficiesIntroducida runs whatever column was edited.
                If (oCelda.ColIndex = 10 Or oCelda.ColIndex = 11 Or oCelda.ColIndex = 6 Or oCelda.ColIndex >= 12) And ComprobarFilaGridSuperficiesIntroducida(oCelda.RowIndex) Then
                    'Recalculamos la complejidad.
                    If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = 0 Then
                        ActualizarDatosComplejidad()
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    'Para mostrar el mensaje de los usos en el Grid de Superficies
    Friend Sub GridSuperficies_CellMouseHover(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellMouseEventArgs)
        Dim oGrid As Gui.Forms.WinDataGrid
        Dim sTexto As String = ""

        Try

            oGrid = sender
            ' When the hovered cell holds DBNull, only the cursor is reset, and the tooltip keeps
            ' its previous state.
            If Not oGrid.Item(e.RowIndex, e.ColIndex).CellValue Is DBNull.Value Then
                'columna del grid y título del tooltip
                If e.RowIndex = 0 Then
                    ' Header columns not listed here leave sTexto empty, so the tooltip is set to
                    ' an empty string.
                    Select Case e.ColIndex

                        Case 10 ' Para la columna del grid que indica el número de repeticiones de una instalación
                            sTexto = ResourcesPool.GetString("TextNumRepeticionesPlanta")

                        Case 12 'Referencia de construcción ó instalación
                            sTexto = "Instalación"

                        ' For use columns above 18, the header cell value is treated as a use ID
                        ' and looked up in the uses table. The Nombre of the first match becomes
                        ' the tooltip text, and when no row matches the text stays empty.
                        Case Is > 18 'Códigos de usos

                            If m_dSetTipos.Tables(m_sTablaDeTiposUsos).Select(m_sTablaDeTiposUsos & ".ID = '" & oGrid.Item(e.RowIndex, e.ColIndex).CellValue & "'").GetLength(0) > 0 Then
                                sTexto = m_dSetTipos.Tables(m_sTablaDeTiposUsos).Select(m_sTablaDeTiposUsos & ".ID = '" & oGrid.Item(e.RowIndex, e.ColIndex).CellValue & "'")(0).Item("Nombre")
                            End If
                    End Select

                    ' The tooltip stays visible for 10000 ms, which is 10 seconds.
                    m_oFrm.ToolTipUsos.AutoPopDelay = 10000
                    m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.GridSuperficies, sTexto)
                    m_oFrm.ToolTipUsos.Active = True

                Else
                    m_oFrm.ToolTipUsos.Active = False
                End If
            Else
                oGrid.Cursor = Cursors.Default
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

    Friend Sub MenuEditar()
        Dim oDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
        Dim bEditar As Boolean = True

        Try
            ' The prompt about a document that has already been charged appears only outside
            ' TORNERA. Answering No refreshes the form and cancels the whole edit.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                If m_bDocumentoCobrado Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBaremacionDocumentoCobrado"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    Else
                        m_oFrm.Refresh()
                        bEditar = False
                    End If
                End If
            End If
            ' The tooltip is configured even when the edit is cancelled.
            ConfigurarToolTip()

            If bEditar Then
                ' And binds tighter than OrElse, so this reads Not(estudio and user other than
                ' "userwebcall") OrElse (estudio And no complete sends). Outside TORNERA
                ' edit mode is always entered. Within it, user "userwebcall" (any case) always
                ' enters edit mode, and any other user only when DameDocumentosEnvioCompleto
                ' returns 0. Because And does not short-circuit, that server call runs whenever
                ' the left side is false.
                If Not (ComponentesDeServidor.Constantes.TORNERA = True AndAlso EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall") OrElse ComponentesDeServidor.Constantes.TORNERA = True And oDocumento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0 Then
                    ModoEdicion()
                End If

                'Comparamos con los datos que hay.
                ActualizarDatosComplejidad()

                m_oFrm.GridSuperficies.Focus()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub

    Friend Sub MenuEditarCalculo()
        Dim bEditar As Boolean = True

        Try
            ' All edit setup happens only outside TORNERA. In estudio mode this menu does
            ' nothing except disable the delete action below.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                If m_bDocumentoCobrado Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBaremacionDocumentoCobrado"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    Else
                        bEditar = False
                        m_oFrm.Refresh()
                    End If
                End If

                If bEditar Then
                    ' Entering calculation edit disables the other menu actions (edit surfaces,
                    ' confirm, refresh, edit calculation) and enables the button panel, so only
                    ' this edit can be completed or cancelled.
                    m_bEditandoCalculo = True
                    m_oFrm.m_oWCMEditarCalculo.Enabled = False
                    m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                    m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                    m_oFrm.m_oWCMrefrescar.Enabled = False
                    m_oFrm.panelBotones.Enabled = True

                    'Solo puede tocar el motivo de revisión, el resultado de la baremación y la cuota del Cdv.
                    m_oFrm.comboMotivo.ChangeDisplayMode(DisplayModes.Edit)
                    m_oFrm.labelMotivo.Visible = True
                    m_oFrm.txtPrecio.ChangeDisplayMode(DisplayModes.View)
                    m_oFrm.txtPrecioFinal.ChangeDisplayMode(DisplayModes.View)
                    m_oFrm.txtCdv.ChangeDisplayMode(DisplayModes.View)
                    m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.View)

                    ' With a fixed price, the final price becomes the editable, mandatory field.
                    ' Otherwise only the final CDV is editable, and its LostFocus handler derives
                    ' the price from it.
                    If Me.m_bPrecioFijo Then
                        m_oFrm.txtPrecioFinal.ChangeDisplayMode(DisplayModes.Edit)
                        m_oFrm.txtPrecioFinal.CurrentEditionMode = EditionModes.Mandatory
                    Else
                        m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.Edit)
                    End If
                End If
            End If
            ' This runs on every path that does not throw, including TORNERA and a declined
            ' prompt, so the delete action is always disabled after this menu.
            m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    Friend Sub MenuAnadirUsos()
        Dim formSeleccion As FormSeleccionElementos = Nothing
        Dim aItemsSeleccionados As New ArrayList
        Dim i As Integer

        Try
            ' The selection form receives a copy of the uses table, so choices made in the dialog
            ' do not alter m_dSetTipos directly.
            formSeleccion = New FormSeleccionElementos(m_dSetTipos.Tables(m_sTablaDeTiposUsos).Copy(), True, ResourcesPool.GetString("TextSeleccionarUsosCu"), {"Activo"})
            formSeleccion.ColumnasOcultas = {
                            "id_tipo_trabajo_uso", "fu", "Orden", "visible", "Tipos_trabajos_usos.ID", "Descripcion",
                            "Fecha_Inicial", "Fecha_Final", "Ultima_Modificacion_fecha", "Ultima_modificacion_usuario",
                            "fecha_inicio_aplicacion", "fecha_fin_aplicacion", "vigente"
                            }

            ' Preselection passes row positions, not IDs: each row whose ID is already in
            ' m_UsosActivos adds its index i. This relies on the copy keeping the original row
            ' order, which DataTable.Copy does.
            For i = 0 To m_dSetTipos.Tables(m_sTablaDeTiposUsos).Rows.Count - 1 Step 1
                'Comprobamos si a uso está seleccionado ya
                If m_UsosActivos.Contains(m_dSetTipos.Tables(m_sTablaDeTiposUsos).Rows(i).Item("ID")) = True Then
                    aItemsSeleccionados.Add(i)
                End If
            Next

            formSeleccion.ItemsSeleccionados = aItemsSeleccionados
            formSeleccion.FormWidth = 600
            formSeleccion.FormHeight = 550

            formSeleccion.ChangeLanguage(ResourcesPool.Manager)

            ' Cancelling the dialog changes nothing. Confirming it with no uses selected shows a
            ' message and leaves the grid as it was.
            If formSeleccion.ShowDialog() = DialogResult.OK Then
                If formSeleccion.dTableSeleccion.Rows.Count > 0 Then
                    Dim dTableSeleccion As DataTable = formSeleccion.dTableSeleccion

                    ' Order matters here: the surfaces dataset is updated first, then the grid is
                    ' rebound to it, then the reform column visibility is recomputed for the new
                    ' uses, and only then is complexity recalculated.
                    Call ActualizarUsosEnDataSetSuperficies(dTableSeleccion)
                    Call CargarGridSuperficies()
                    Call MostrarOcultarColumnaGridEsReforma()

                    'Recalculamos la complejidad.
                    ActualizarDatosComplejidad()
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDebeHaberUnUsoCt"))
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The dialog is disposed in Finally, so it is released even when an update step
            ' throws.
            If formSeleccion IsNot Nothing Then formSeleccion.Dispose()
        End Try
    End Sub

    Friend Sub MuestraConceptosEconomicos()
        Dim formDatosEco As FormDatosEconomicos

        Try
            formDatosEco = New FormDatosEconomicos(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, -1, m_iFormatoDocumento, m_iEnvioCompleto, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
            ' The economic concepts form is not shown directly. It is handed to the FormShow
            ' event, and the listener decides how to display it.
            RaiseEvent FormShow(formDatosEco, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub


    Friend Sub MenuVisar()

        Dim oFormVisado As FormVisado
        Dim formEstructura As FormEstructuraDocumental
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento

        Try
            ' The visado screen depends on the document format. Formats other than Tramitado and
            ' Digital do nothing here.
            If m_iFormatoDocumento = ComponentesDeServidor.Constantes.TiposFormatos.Tramitado Then 'VISADO
                oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento()
                ' When MostrarPantallaVisado returns False, no form is opened by this method.
                If MostrarPantallaVisado(m_iIdExpediente, m_iIdDocumento, m_iIdTipoDocumentoTitulo) Then 'se muestra la ficha de visado
                    oFormVisado = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_iFormatoDocumento, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
                    RaiseEvent FormShow(oFormVisado, True)
                Else 'No se muestra la ficha de visado. Sólo se avisa de qué datos faltan
                End If
            ElseIf m_iFormatoDocumento = ComponentesDeServidor.Constantes.TiposFormatos.Digital Then 'ESTRUCTURA
                ' A Digital document without a visado document opens the document structure form
                ' for the expediente. One that already has it opens the visado form instead.
                If Not m_bDocumentoVisado Then 'no hay documento adjuntado en estructura visado
                    formEstructura = New FormEstructuraDocumental(m_iIdExpediente)
                    RaiseEvent FormShow(formEstructura, True)
                Else 'if m_bDocumentoVisado
                    oFormVisado = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_iFormatoDocumento, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
                    RaiseEvent FormShow(oFormVisado, True)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oDocumento = Nothing
        End Try
    End Sub

    'Inserta en la BBDD un estado de baremación confirmada
    Friend Sub ConfirmarCalculo()
        Try

            ' The informational message for title 87 is shown before the confirmation question,
            ' and it is shown whichever answer the user then gives.
            If m_oFrm.IdTituloDocumento = 87 Then
                '87 - Control documental - Estudio Económico
                'Para el 11/2017
                'DOCUMENTACIÓN DE SEGUIMIENTO DE SANCIONADORES - SS. Pasa los datos de este documento

                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageConfirmacionDatosTecnicosDocumentacionSeguimientoSS"))

                m_oFrm.Refresh()
            End If
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageConfirmarBaremacionPreguntar"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                'Comprobamos que ambos cálculos son válidos
                If CompruebaCalculoConValoresControles() Then
                    InsertarEstadoBaremacionConfirmada()
                    MostrarConfirmacionBaremacion(True)
                    ' The flag is set only after the confirmed state has been inserted, so a
                    ' failed insert leaves m_bBaremacionConfirmada False.
                    m_bBaremacionConfirmada = True
                    ModoConsulta()
                Else
                    ModoEdicion()
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Nos muestra un formulario donde podemos elegir entre los datos técnicos anteriores disponibles, para poder modificar nuestro grid
    Friend Sub ImportarSuperficies()
        Dim oFormDocumentos As FormDocumentosSuperficiesAnteriores = Nothing
        Try
            oFormDocumentos = New FormDocumentosSuperficiesAnteriores(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True)

            oFormDocumentos.ChangeLanguage(ResourcesPool.Manager)
            oFormDocumentos.ChangeColor()

            If oFormDocumentos.ShowDialog() = DialogResult.OK Then
                'Recargamos el grid y vaciamos todos los datos del cálculo.
                m_oFrm.Refresh()
                ' The surfaces are reloaded before
                ' ModificarValoresSuperficiesImportadasParaCoherenciaConControlesEnPantalla runs,
                ' so the adjustments apply to the imported rows.
                RefrescarSuperficies()

                'Hay que ver que si ciertos datos ya los tiene guardados cableados.
                ModificarValoresSuperficiesImportadasParaCoherenciaConControlesEnPantalla()

                If Not m_oFrm.m_oWCMEditarSuperficies.Enabled And m_oFrm.GroupBoxComplejidad.DisplayMode = 0 Then
                    ActualizarDatosComplejidad()
                End If

                ' AndAlso short-circuits, so the checks run in order and stop at the first
                ' failure. The calculation is saved automatically only when all five checks pass;
                ' otherwise nothing is saved here.
                If ComprobarDatos() AndAlso ComprobarCamposObligatoriosDatosTecnicos() AndAlso ComprobarCamposObligatoriosCalculoComplejidad() AndAlso CompruebaCalculoConValoresControles() AndAlso ControlHeuristicoViviendas() Then
                    GuardarCalculoDatosTecnicosComplejidad()
                End If

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' The import dialog is disposed in Finally, whatever the outcome.
            If oFormDocumentos IsNot Nothing Then oFormDocumentos.Dispose()
        End Try
    End Sub

    Friend Sub MenuEliminarDatosTecnicosEdificacion()
        Try
            ' Deletion is offered only when the document is neither tramitado nor charged and a
            ' baremación exists. If none exists and neither flag is set, the method does nothing
            ' silently.
            If Not m_bDocumentoTramitado And Not m_bDocumentoCobrado And m_bHayBaremacion Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBaremacionEliminar"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    Dim oCobro As ComponentesDeServidor.RegistroDocumental.DatosTecnicos
                    oCobro = New ComponentesDeServidor.RegistroDocumental.DatosTecnicos()
                    oCobro.EliminaBaremacion(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                    ' After the server deletes the baremación, the form is refreshed and then
                    ' switched to view mode.
                    Refrescar()
                    ModoConsulta()
                End If
            ElseIf m_bDocumentoCobrado Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageBaremacionDocumentoCobrado"))
            ElseIf m_bDocumentoTramitado Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageBaremacionDocumentoTramitado"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Abre la ficha del Expediente.
    Friend Sub MenuIrAExpediente()
        Dim Formulario As FormExpediente

        Try
            ' The expediente form is built from m_iIdExpediente alone and handed to FormShow for
            ' display.
            Formulario = New FormExpediente(m_iIdExpediente)

            RaiseEvent FormShow(Formulario, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    'Abre la ficha del documento.
    Friend Sub MenuIrADocumento()
        Dim Formulario As FormDocumentos

        Try
            ' The document form needs both the expediente and document ids, and it is displayed
            ' through FormShow as well.
            Formulario = New FormDocumentos(m_iIdExpediente, m_iIdDocumento)

            RaiseEvent FormShow(Formulario, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

End Class
