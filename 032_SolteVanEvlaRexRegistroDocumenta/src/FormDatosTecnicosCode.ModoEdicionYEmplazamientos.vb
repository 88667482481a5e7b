' Prepares the technical-data screen of a document registration form and guards its input. A mode
' switch puts groups, price fields, the surfaces grid and buttons into edit or view state, using
' flags read from m_dSetDatosTecnicos and the TORNERA constant. Validation functions report only
' the first missing field and move focus to it. Layout helpers save the original Y position of
' each group box, later restore it or shift every box by one offset, so InicializarEmplazamientos
' must run before either of them. Errors are logged once and passed up as LogSavedException.
Imports System.Windows.Forms
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Resources
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Grid
Imports Syncfusion.Windows.Forms.Grid.Grouping

Imports Generic.Databases
Imports Generic.Log
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Colegiados
Imports SolteVan.EvlaRex.Entidades
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Public Class FormDatosTecnicosCode

#Region "Modos Pantalla"

#Region "Modo Edicion"
    ''' <summary>
    ''' Puts the form into edit mode in a fixed order: whole groups first, then single fields,
    ''' buttons and visibility. Later steps can override earlier ones, as the TORNERA block does
    ''' with the price fields. It reads Rows(0) of the titles table directly, so that table needs at
    ''' least one row. Otherwise the failure is logged and rethrown as LogSavedException.
    ''' </summary>
    Private Sub ModoEdicion()
        Try

            '*** Tipo de modificacion ***
            m_oFrm.GroupBoxDocumentacionParcial.ChangeDisplayMode(Gui.DisplayModes.Edit)

            '*** Datos de redacción ***
            m_oFrm.groupDatos.ChangeDisplayMode(Gui.DisplayModes.Edit)

            '*** Complejidad ***
            m_oFrm.GroupBoxComplejidad.ChangeDisplayMode(Gui.DisplayModes.Edit)

            ' The modification-type group becomes editable, but its five checkboxes below are then
            ' set to View, so they stay read-only inside an editable group.
            m_oFrm.GroupBoxTiposModificaciones.ChangeDisplayMode(Gui.DisplayModes.Edit)

            m_oFrm.CheckBoxNuevoDocumento.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.CheckBoxModificacions.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.CheckBoxCambiosEdif.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.CheckBoxAdicional.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.CheckBoxCambiosNonEdif.ChangeDisplayMode(Gui.DisplayModes.View)

            m_oFrm.GroupBoxTipoObra.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_oFrm.txtSuperficie.ChangeDisplayMode(Gui.DisplayModes.View)
            ' Exactly one final field is editable: the final price when Precio_Fijo is 1,
            ' otherwise the final Cdv. The starting price and Cdv are read-only in both branches.
            ' ComprobarCamposObligatoriosCalculoComplejidad requires the same field, but it
            ' decides through m_bPrecioFijo, so that flag must agree with this column.
            If m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Precio_Fijo") = 1 Then
                m_oFrm.txtPrecio.ChangeDisplayMode(Gui.DisplayModes.View)
                m_oFrm.txtPrecioFinal.ChangeDisplayMode(Gui.DisplayModes.Edit)
                m_oFrm.txtCdv.ChangeDisplayMode(Gui.DisplayModes.View)
                m_oFrm.txtCdvFinal.ChangeDisplayMode(Gui.DisplayModes.View)
            Else
                m_oFrm.txtPrecio.ChangeDisplayMode(Gui.DisplayModes.View)
                m_oFrm.txtPrecioFinal.ChangeDisplayMode(Gui.DisplayModes.View)
                m_oFrm.txtCdv.ChangeDisplayMode(Gui.DisplayModes.View)
                m_oFrm.txtCdvFinal.ChangeDisplayMode(Gui.DisplayModes.Edit)
            End If

            ' The combo is hidden and the checked list replaces it. The list is shown only while
            ' chkElementosSingulares is ticked, and its colour is set back to black for editing.
            m_oFrm.cmbElementosSingulares.Visible = False
            m_oFrm.CheckedListElementosSingulares.Visible = m_oFrm.chkElementosSingulares.Checked
            m_oFrm.CheckedListElementosSingulares.Enabled = True
            m_oFrm.CheckedListElementosSingulares.ForeColor = Color.Black

            ' An edition mode of None keeps the motive out of the mandatory check in
            ' ComprobarCamposObligatoriosCalculoComplejidad, unless something else later sets it
            ' to Mandatory.
            m_oFrm.comboMotivo.CurrentEditionMode = Gui.EditionModes.None
            m_oFrm.comboMotivo.ChangeDisplayMode(Gui.DisplayModes.Edit)

            ' This block must stay after the fixed-price branch. Under TORNERA it
            ' overrides those settings and makes all four price fields read-only.
            If ComponentesDeServidor.Constantes.TORNERA Then
                m_oFrm.txtPrecio.ChangeDisplayMode(Gui.DisplayModes.View)
                m_oFrm.txtPrecioFinal.ChangeDisplayMode(Gui.DisplayModes.View)
                m_oFrm.txtCdv.ChangeDisplayMode(Gui.DisplayModes.View)
                m_oFrm.txtCdvFinal.ChangeDisplayMode(Gui.DisplayModes.View)
                m_oFrm.comboMotivo.CurrentEditionMode = Gui.EditionModes.None
                m_oFrm.comboMotivo.ChangeDisplayMode(Gui.DisplayModes.View)
                ' Under TORNERA the motive combo is read-only and its label is hidden. Otherwise
                ' the label is shown again, so one call of this method always sets the label's
                ' visibility.
                m_oFrm.labelMotivo.Visible = False
            Else
                m_oFrm.labelMotivo.Visible = True
            End If

            m_oFrm.txtPEM.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_oFrm.txtNumeroViviendas.ChangeDisplayMode(Gui.DisplayModes.Edit)
            m_oFrm.txtNumeroViviendasAfectadas.ChangeDisplayMode(Gui.DisplayModes.Edit)

            m_oFrm.GridSuperficies.ChangeDisplayMode(Gui.DisplayModes.Edit)
            ' The cast assumes the surfaces grid is a GridDataBoundGrid. It enables editing,
            ' adding and removing rows. An InvalidCastException here would be logged like any
            ' other error.
            CType(m_oFrm.GridSuperficies, GridDataBoundGrid).EnableEdit = True
            m_oFrm.GridSuperficies.Enabled = True
            CType(m_oFrm.GridSuperficies, GridDataBoundGrid).EnableAddNew = True
            CType(m_oFrm.GridSuperficies, GridDataBoundGrid).EnableRemove = True

            'Botones de superficies
            m_oFrm.m_oWCMEditarSuperficies.Enabled = False
            ' Edit and refresh stay off in edit mode. Add uses, import and delete follow the
            ' visibility of the surfaces group, so they are off whenever that group is hidden.
            m_oFrm.m_oWCMrefrescar.Enabled = False
            m_oFrm.m_oWCMAnadirUsos.Enabled = m_oFrm.groupboxsuperfcies.Visible
            m_oFrm.m_oWCMImportar.Enabled = m_oFrm.groupboxsuperfcies.Visible
            m_oFrm.m_oWCMEliminarSuperficies.Enabled = m_oFrm.groupboxsuperfcies.Visible
            'Boton de baremacion
            m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
            'Solicitamos añadir un campo "Motivo" en el apartado de complejidad de la pantalla de datos técnicos.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' Under TORNERA these two buttons keep their current state.
                m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                m_oFrm.m_oWCMEditarCalculo.Enabled = False
            End If

            m_oFrm.panelBotones.Enabled = True

            m_oFrm.checkedListReformasParciales.Enabled = True
            m_oFrm.CheckedListTiposInstalaciones.Enabled = True
            m_oFrm.checkedListDocumentacionVisada.Enabled = True

            m_oFrm.checkedListReformasParciales.ForeColor = Drawing.Color.Black
            m_oFrm.CheckedListTiposInstalaciones.ForeColor = Drawing.Color.Black
            m_oFrm.checkedListDocumentacionVisada.ForeColor = Drawing.Color.Black
            m_oFrm.txtReformasParciales.ForeColor = Drawing.Color.Black
            m_oFrm.txtTiposInstalaciones.ForeColor = Drawing.Color.Black
            m_oFrm.TxtElementosSingulares.ForeColor = Drawing.Color.Black
            ' Comprobamos si el titulo permite Cambios de Uso-
            If CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0).Item("Permite_Cambio_uso")) = 1 Then
                m_oFrm.chkCambioUso.Enabled = True
            Else
                m_oFrm.chkCambioUso.Enabled = False
            End If

            ControlesTiposObraInicialesMemoriaObrasMenores()
            ' Runs after ControlesTiposObraInicialesMemoriaObrasMenores. It enables the elements
            ' combo even though the combo was hidden above, so it stays invisible.
            m_oFrm.cmbElementosSingulares.Enabled = True

            ' Each condition is checked in turn with AndAlso, so a missing table, no rows or a
            ' DBNull value never reaches the comparisons below. In those cases the substantial
            ' option is selected by default.
            If (Not m_dSetDatosTecnicos Is Nothing) AndAlso (Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES) Is Nothing) AndAlso (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0) AndAlso (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("sustancial") Is DBNull.Value = False) Then
                ' A value of 1 selects substantial and 0 selects non-substantial. Any other number
                ' leaves both radio buttons as they were.
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Sustancial") = 1 Then
                    m_oFrm.rbtModificacionesSustanciales.Checked = True
                ElseIf m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Sustancial") = 0 Then
                    m_oFrm.rbtModificacionesNoSustanciales.Checked = True
                End If
            Else
                m_oFrm.rbtModificacionesNoSustanciales.Checked = False
                m_oFrm.rbtModificacionesSustanciales.Checked = True
            End If

            If m_oFrm.chkDireccionVisada.Visible Then
                m_oFrm.chkDireccionVisada.ChangeDisplayMode(Gui.DisplayModes.View)
            End If

            ' Inside the work-type group each text box is hidden and replaced by its checked list,
            ' which is shown only when its parent checkbox is ticked. The installations list
            ' depends on item 0 of the partial-reforms list. GetItemChecked(0) throws if that list
            ' is empty.
            If m_oFrm.GroupBoxTipoObra.Visible Then
                m_oFrm.TxtElementosSingulares.Visible = False
                m_oFrm.CheckedListElementosSingulares.Visible = m_oFrm.chkElementosSingulares.Checked
                m_oFrm.txtReformasParciales.Visible = False
                m_oFrm.checkedListReformasParciales.Visible = m_oFrm.chkReformaParcial.Checked
                m_oFrm.LabelTipoReformaParcial.Visible = m_oFrm.chkReformaParcial.Checked
                m_oFrm.CheckedListTiposInstalaciones.Visible = m_oFrm.checkedListReformasParciales.GetItemChecked(0)
                m_oFrm.txtTiposInstalaciones.Visible = False
                ' This line must come after the one above, because the label copies the visibility
                ' the installations list has just received.
                m_oFrm.LabeltipoInstalaciones.Visible = m_oFrm.CheckedListTiposInstalaciones.Visible

            Else
                'se encuentra fuera del tipo de obra, por lo que se oculta
                m_oFrm.TxtElementosSingulares.Visible = False
                ' Outside the work-type group all three lists, their text boxes and labels are
                ' hidden, whatever the checkbox state is.
                m_oFrm.CheckedListElementosSingulares.Visible = False

                m_oFrm.txtReformasParciales.Visible = False
                m_oFrm.checkedListReformasParciales.Visible = False
                m_oFrm.LabelTipoReformaParcial.Visible = False

                m_oFrm.CheckedListTiposInstalaciones.Visible = False
                m_oFrm.txtTiposInstalaciones.Visible = False
                m_oFrm.LabeltipoInstalaciones.Visible = False
            End If

            m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Enabled = True

            ' Entering edit mode clears the calculation-editing flag, so no calculation edit is
            ' active at the start.
            m_bEditandoCalculo = False


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' An exception already logged deeper passes up unchanged through the catch above. Any
            ' other exception is logged here and replaced by LogSavedException, so the callers up
            ' the chain do not log it again.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Modo Consulta Delegación"
    Private Sub ControlesModoConsultaDelegacion()
        Try

            ' Consultation by delegation reuses the plain consultation mode and adds no settings
            ' of its own.
            ModoConsulta()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#End Region

#Region "Métodos Propios"

#Region "ComprobarCampoObligatorios"
    ''' <summary>
    ''' Checks the number of dwellings first, then the PEM, and each only when its box is Mandatory.
    ''' For example, if both are mandatory and empty, only the dwellings message appears and focus
    ''' goes there. The function name serves as the result variable, which starts True and is
    ''' returned at the end.
    ''' </summary>
    Private Function ComprobarCamposObligatoriosDatosTecnicos() As Boolean
        Try
            ComprobarCamposObligatoriosDatosTecnicos = True

            If m_oFrm.txtNumeroViviendas.CurrentEditionMode = Gui.EditionModes.Mandatory And m_oFrm.txtNumeroViviendas.Text.Trim = "" Then
                ComprobarCamposObligatoriosDatosTecnicos = False
                Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageIntroducirNumeroViviendas"))
                m_oFrm.txtNumeroViviendas.Focus()
            ElseIf m_oFrm.txtPEM.CurrentEditionMode = Gui.EditionModes.Mandatory And m_oFrm.txtPEM.Text.Trim = "" Then
                ComprobarCamposObligatoriosDatosTecnicos = False
                Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageIntroducirPEM"))
                m_oFrm.txtPEM.Focus()
            End If

            Return ComprobarCamposObligatoriosDatosTecnicos

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' The fixed-price flag decides which final field is required. Trim makes text made only
    ''' of spaces count as empty.
    ''' </summary>
    Private Function ComprobarCamposObligatoriosCalculoComplejidad() As Boolean

        ' Each later check starts with "And" on this result, so once one check fails, no second
        ' message is shown.
        ComprobarCamposObligatoriosCalculoComplejidad = True

        Try
            If m_bPrecioFijo Then
                If ComprobarCamposObligatoriosCalculoComplejidad And m_oFrm.txtPrecioFinal.Text.Trim = "" Then
                    ComprobarCamposObligatoriosCalculoComplejidad = False
                    Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                    m_oFrm.txtPrecioFinal.Focus()
                End If
            Else
                If ComprobarCamposObligatoriosCalculoComplejidad And m_oFrm.txtCdvFinal.Text.Trim = "" Then
                    ComprobarCamposObligatoriosCalculoComplejidad = False
                    Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                    m_oFrm.txtCdvFinal.Focus()
                End If
            End If

            ' The motive is checked only after the price check passed and only when the combo is
            ' Mandatory. A SelectedValue of Nothing means no item is chosen. In edit mode the
            ' combo is set to None, so this check is skipped there.
            If ComprobarCamposObligatoriosCalculoComplejidad And m_oFrm.comboMotivo.CurrentEditionMode = Gui.EditionModes.Mandatory Then
                If m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                    ComprobarCamposObligatoriosCalculoComplejidad = False
                    Gui.Forms.WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                    m_oFrm.comboMotivo.Focus()
                End If
            End If

            Return ComprobarCamposObligatoriosCalculoComplejidad

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
#End Region

#Region "Métodos Con el Código"

    ''' <summary>
    ''' Binds the combo to the named table. Display and value members are taken from the looked-up
    ''' column objects, so a wrong column name fails here with an error instead of binding silently.
    ''' A SelectedValue of Nothing skips the selection, and the combo keeps whatever item the
    ''' binding chose.
    ''' </summary>
    Private Sub CargarCombo(ByVal NameTable As String, ByVal NameColumnDisplayMember As String, ByVal NameColumnValueMember As String, ByRef Combo As Gui.Forms.WinComboBox, ByRef dSet As DataSet, ByVal SelectedValue As String)
        Try
            '*** Los inicializo y Seleccionados los valores que correspondan para la presentación en pantalla ***
            Combo.DataSource = dSet.Tables(NameTable)
            Combo.DisplayMember = dSet.Tables(NameTable).Columns(NameColumnDisplayMember).ColumnName
            Combo.ValueMember = dSet.Tables(NameTable).Columns(NameColumnValueMember).ColumnName
            If Not SelectedValue Is Nothing Then
                Combo.SelectedValue = SelectedValue
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#Region "Métodos Nuevos de Aviso"
    ''' <summary>
    ''' Saves only the Y coordinate of each box and panel. This must run once, before any shift,
    ''' because CargarEmplazamientosOriginales restores these values as the original layout.
    ''' </summary>
    Private Sub InicializarEmplazamientos()
        Try
            'Guardos la coordenada Y original
            m_GroupBoxTiposModificacionesLocationYOriginal = m_oFrm.GroupBoxTiposModificaciones.Location.Y
            m_GroupBoxDocumentacionParcialLocationYOriginal = m_oFrm.GroupBoxDocumentacionParcial.Location.Y
            m_GroupBoxTipoObraLocationYOriginal = m_oFrm.GroupBoxTipoObra.Location.Y
            m_GroupBoxSuperficiesLocationYOriginal = m_oFrm.groupboxsuperfcies.Location.Y
            m_GroupBoxDatosTecnicosLocationYOriginal = m_oFrm.groupDatos.Location.Y
            m_GroupBoxComplejidadLocationYOriginal = m_oFrm.GroupBoxComplejidad.Location.Y
            m_PanelBotonesLocationYOriginal = m_oFrm.panelBotones.Location.Y
            m_PanelFinalizarLocationYOriginal = m_oFrm.PanelFinalizar.Location.Y
            m_CheckDirObraLocationYOriginal = m_oFrm.chkDireccionVisada.Location.Y

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Writes back the saved Y values and keeps each control's current X, which undoes any number
    ''' of earlier ModificarEmplazamientosOriginales calls. Values are meaningful only after
    ''' InicializarEmplazamientos has run.
    ''' </summary>
    Private Sub CargarEmplazamientosOriginales()
        Try
            'DOCUMENTACION VISADA
            m_oFrm.GroupBoxDocumentacionParcial.Location = New Point(m_oFrm.GroupBoxDocumentacionParcial.Location.X, m_GroupBoxDocumentacionParcialLocationYOriginal)

            'TIPO DE OBRA
            m_oFrm.GroupBoxTipoObra.Location = New Point(m_oFrm.GroupBoxTipoObra.Location.X, m_GroupBoxTipoObraLocationYOriginal)

            'SUPERFICIES
            m_oFrm.groupboxsuperfcies.Location = New Point(m_oFrm.groupboxsuperfcies.Location.X, m_GroupBoxSuperficiesLocationYOriginal)

            'DATOS TÉCNICOS
            m_oFrm.groupDatos.Location = New Point(m_oFrm.groupDatos.Location.X, m_GroupBoxDatosTecnicosLocationYOriginal)

            'CALCULO DE COMPLEJIDAD
            m_oFrm.GroupBoxComplejidad.Location = New Point(m_oFrm.GroupBoxComplejidad.Location.X, m_GroupBoxComplejidadLocationYOriginal)

            'paneles de botones
            m_oFrm.panelBotones.Location = New Point(m_oFrm.panelBotones.Location.X, m_PanelBotonesLocationYOriginal)
            m_oFrm.PanelFinalizar.Location = New Point(m_oFrm.PanelFinalizar.Location.X, m_PanelFinalizarLocationYOriginal)

            m_oFrm.chkDireccionVisada.Location = New Point(m_oFrm.chkDireccionVisada.Location.X, m_CheckDirObraLocationYOriginal)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#End Region

#End Region

#Region "Métodos Llamados por el Formulario Grande"

    ''' <summary>
    ''' Moves the same eight controls up by idesplazamiento from where they are now, so their
    ''' spacing is kept, and a negative value moves them down. The shift adds up. For example, a box
    ''' at Y=200 shifted by 50 goes to 150, and a second call with 50 takes it to 100. Call
    ''' CargarEmplazamientosOriginales first to shift from the saved layout.
    ''' </summary>
    Private Sub ModificarEmplazamientosOriginales(ByVal idesplazamiento As Integer)
        Try
            'DOCUMENTACION VISADA
            m_oFrm.GroupBoxDocumentacionParcial.Location = New Point(m_oFrm.GroupBoxDocumentacionParcial.Location.X, m_oFrm.GroupBoxDocumentacionParcial.Location.Y - idesplazamiento)

            'TIPO DE OBRA
            m_oFrm.GroupBoxTipoObra.Location = New Point(m_oFrm.GroupBoxTipoObra.Location.X, m_oFrm.GroupBoxTipoObra.Location.Y - idesplazamiento)

            'SUPERFICIES
            m_oFrm.groupboxsuperfcies.Location = New Point(m_oFrm.groupboxsuperfcies.Location.X, m_oFrm.groupboxsuperfcies.Location.Y - idesplazamiento)

            'DATOS TÉCNICOS
            m_oFrm.groupDatos.Location = New Point(m_oFrm.groupDatos.Location.X, m_oFrm.groupDatos.Location.Y - idesplazamiento)

            'CALCULO DE COMPLEJIDAD
            m_oFrm.GroupBoxComplejidad.Location = New Point(m_oFrm.GroupBoxComplejidad.Location.X, m_oFrm.GroupBoxComplejidad.Location.Y - idesplazamiento)

            'paneles de botones
            m_oFrm.panelBotones.Location = New Point(m_oFrm.panelBotones.Location.X, m_oFrm.panelBotones.Location.Y - idesplazamiento)
            m_oFrm.PanelFinalizar.Location = New Point(m_oFrm.PanelFinalizar.Location.X, m_oFrm.PanelFinalizar.Location.Y - idesplazamiento)

            m_oFrm.chkDireccionVisada.Location = New Point(m_oFrm.chkDireccionVisada.Location.X, m_oFrm.chkDireccionVisada.Location.Y - idesplazamiento)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Attaches the tooltip texts to the form's checkboxes, radio buttons and lists. Each resource
    ''' string passes through Utilidades.FormateoToolTip. The empty catch means a failure here is
    ''' neither logged nor rethrown, unlike the other methods.
    ''' </summary>
    Private Sub ConfigurarToolTip()
        Try
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.CheckBoxCambiosEdif, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosAfectanEdificacion")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.CheckBoxCambiosNonEdif, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosNoAfectanEdificacion")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.CheckBoxModificacions, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipModificacionesDocumentacionVisada")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.CheckBoxNuevoDocumento, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipNovoDocumento")))

            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.rbtModificacionesNoSustanciales, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosNoSubstanciales")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.rbtModificacionesSustanciales, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipCambiosSubstanciales")))

            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.chkEdificacion, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipTipodeObraEdificacion")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.chkObraNueva, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipTipodeObraObraNueva")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.chkReformaCompleta, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipTipodeObraReformaCompleta")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.chkReformaParcial, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipTipodeObraReformaParcial")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.chkCambioUso, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipTipodeObraCambioUso")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.chkDemolicionParcial, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipTipodeObraDemolicionParcial")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.chkElementosSingulares, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipElementosSingulares")))

            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipHaySuperficiesNoRequierenRevisionDeNormativa")))

            'Tooltip de Reformas parciales y documentacion visada
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.checkedListReformasParciales, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipTiposReformas")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.checkedListDocumentacionVisada, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipDocumentacionParcialmenteVisada")))

            'Para que los ToolTips puedan tener más de 120 caracteres
            m_oFrm.ToolTipUsos.AutoPopDelay = 30000
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Friend scope lets other classes in the assembly switch the tooltips back on. It also sets
    ''' the 30000 ms (30 second) display time again. Errors are dropped silently here too.
    ''' </summary>
    Friend Sub ReactivarToolTip()
        Try
            m_oFrm.ToolTipUsos.Active = True
            'Para que los ToolTips puedan tener más de 120 caracteres
            m_oFrm.ToolTipUsos.AutoPopDelay = 30000
        Catch ex As Exception
        End Try
    End Sub


End Class
