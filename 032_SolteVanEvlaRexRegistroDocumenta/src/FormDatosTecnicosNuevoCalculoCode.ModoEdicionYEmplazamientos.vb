' Drives the technical-data form for a new calculation. It covers its edit mode, its
' required-field checks, combo binding, the vertical layout of its containers and its tooltips.
' ModoEdicion decides which controls can be edited from three inputs: the first row of the titles
' table in m_dSetDatosTecnicos, the TORNERA flag and the first row of the modifications table. The
' two checks show one error, move focus to the offending field and return False so the caller can
' stop. InicializarEmplazamientos must capture the container Y positions before
' ModificarEmplazamientosOriginales shifts them, so that CargarEmplazamientosOriginales can put
' them back. Most methods log unexpected exceptions remotely and rethrow them as
' LogSavedException; an exception that is already a LogSavedException passes through unchanged, so
' each error is logged once.
Imports Generic.Log.Client
Imports Generic.Log
Imports Gui
Imports Gui.Forms
Imports Generic.DataManager
Imports System.Xml
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex
Imports Generic.Resources
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Security


Partial Public Class FormDatosTecnicosNuevoCalculoCode

#Region "Properties"


#End Region
#Region "Modo Edicion"

    ''' <summary>
    ''' Puts the form into edit mode. It switches whole group boxes to Edit and then sets individual
    ''' controls back to View or hides them, so the later lines override the earlier ones. It reads
    ''' Rows(0) of the titles table without checking the row count, so that table must hold at least
    ''' one row before this is called.
    ''' </summary>
    Private Sub ModoEdicion()

        Try

            m_oFrm.GroupBoxDocumentacionParcial.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.groupDatos.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.GroupBoxComplejidad.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.GroupBoxTiposModificaciones.ChangeDisplayMode(DisplayModes.Edit)

            ' These document-type checkboxes stay read-only even though their group boxes were
            ' just set to Edit above.
            m_oFrm.CheckBoxNuevoDocumento.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.CheckBoxModificacions.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.CheckBoxCambiosEdif.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.CheckBoxAdicional.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.CheckBoxCambiosNonEdif.ChangeDisplayMode(DisplayModes.View)

            m_oFrm.GroupBoxTipoObra.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.txtSuperficie.ChangeDisplayMode(DisplayModes.View)


            ' Exactly one final amount becomes editable and the base price and CDV are always
            ' view-only. When Precio_Fijo is 1 the user edits txtPrecioFinal; for any other value
            ' the user edits txtCdvFinal.
            If m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Precio_Fijo") = 1 Then
                m_oFrm.txtPrecio.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtPrecioFinal.ChangeDisplayMode(DisplayModes.Edit)
                m_oFrm.txtCdv.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.View)
            Else
                m_oFrm.txtPrecio.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtPrecioFinal.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtCdv.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.Edit)
            End If

            'elementos singularatextbox
            m_oFrm.cmbElementosSingulares.Visible = False

            'elementos singulares multicombo
            m_oFrm.CheckedListElementosSingulares.Visible = m_oFrm.chkElementosSingulares.Checked
            ' The list is enabled and given black text even when it is hidden, so that it is ready
            ' as soon as chkElementosSingulares makes it visible.
            m_oFrm.CheckedListElementosSingulares.Enabled = True
            m_oFrm.CheckedListElementosSingulares.ForeColor = Color.Black


            m_oFrm.comboMotivo.CurrentEditionMode = EditionModes.NotMandatory
            m_oFrm.comboMotivo.ChangeDisplayMode(DisplayModes.Edit)
            ' This block must stay after the price block, because when TORNERA is set it overrides
            ' it: all four amount fields and the motive combo become view-only and the motive
            ' label is hidden.
            If TORNERA Then
                m_oFrm.txtPrecio.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtPrecioFinal.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtCdv.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.comboMotivo.CurrentEditionMode = EditionModes.NotMandatory
                m_oFrm.comboMotivo.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.labelMotivo.Visible = False
            Else
                m_oFrm.labelMotivo.Visible = True
            End If


            m_oFrm.txtPEM.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.txtNumeroViviendas.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.txtNumeroViviendasAfectadas.ChangeDisplayMode(DisplayModes.Edit)

            m_oFrm.GridSuperficies.ChangeDisplayMode(DisplayModes.Edit)

            m_oFrm.GridSuperficies.EnableEdit = True
            m_oFrm.GridSuperficies.Enabled = True
            m_oFrm.GridSuperficies.EnableAddNew = True
            m_oFrm.GridSuperficies.EnableRemove = True

            ' Edit-surfaces, refresh and delete-baremación are always disabled here. Add, import
            ' and delete surfaces follow the visibility of the surfaces group box, so they are off
            ' whenever that group is hidden.
            m_oFrm.m_oWCMEditarSuperficies.Enabled = False
            m_oFrm.m_oWCMrefrescar.Enabled = False

            m_oFrm.m_oWCMAnadirUsos.Enabled = m_oFrm.groupboxsuperfcies.Visible

            m_oFrm.m_oWCMImportar.Enabled = m_oFrm.groupboxsuperfcies.Visible

            m_oFrm.m_oWCMEliminarSuperficies.Enabled = m_oFrm.groupboxsuperfcies.Visible

            m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
            ' The confirm and edit-calculation items are disabled only when TORNERA is False; when
            ' it is True their enabled state is left as it was before this call.
            If (TORNERA = False) Then
                m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                m_oFrm.m_oWCMEditarCalculo.Enabled = False
            End If

            m_oFrm.panelBotones.Enabled = True
            m_oFrm.checkedListReformasParciales.Enabled = True
            m_oFrm.CheckedListTiposInstalaciones.Enabled = True
            m_oFrm.checkedListDocumentacionVisada.Enabled = True

            m_oFrm.checkedListReformasParciales.ForeColor = Color.Black
            m_oFrm.CheckedListTiposInstalaciones.ForeColor = Color.Black
            m_oFrm.checkedListDocumentacionVisada.ForeColor = Color.Black
            m_oFrm.txtReformasParciales.ForeColor = Color.Black
            m_oFrm.txtTiposInstalaciones.ForeColor = Color.Black
            m_oFrm.TxtElementosSingulares.ForeColor = Color.Black

            ' The change-of-use checkbox is enabled only when Permite_Cambio_uso converts to 1.
            ' CInt throws on DBNull, and that error is logged and rethrown as LogSavedException.
            If CInt(m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Permite_Cambio_uso")) = 1 Then
                m_oFrm.chkCambioUso.Enabled = True
            Else
                m_oFrm.chkCambioUso.Enabled = False
            End If


            ControlesTiposObraInicialesMemoriaObrasMenores()

            m_oFrm.cmbElementosSingulares.Enabled = True

            ' The guard checks the dataset, the table, the row count and DBNull before reading the
            ' stored value. A stored 1 selects substantial and a stored 0 selects non-substantial.
            ' Any other number leaves both radio buttons as they were.
            If m_dSetDatosTecnicos IsNot Nothing _
                AndAlso m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES) IsNot Nothing _
                AndAlso m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0 _
                AndAlso m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("sustancial") IsNot DBNull.Value Then

                If (m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Sustancial") = 1) Then
                    m_oFrm.rbtModificacionesSustanciales.Checked = True
                ElseIf m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Sustancial") = 0 Then
                    m_oFrm.rbtModificacionesNoSustanciales.Checked = True
                End If
            Else
                ' With no stored modification row, the form defaults to substantial modifications.
                m_oFrm.rbtModificacionesNoSustanciales.Checked = False
                m_oFrm.rbtModificacionesSustanciales.Checked = True
            End If

            ' The visa-address checkbox is made read-only only when it is shown; a hidden one
            ' keeps its current mode.
            If m_oFrm.chkDireccionVisada.Visible Then
                m_oFrm.chkDireccionVisada.ChangeDisplayMode(DisplayModes.View)
            End If


            ' In edit mode the read-only text versions of the lists are always hidden and the
            ' checked lists are used instead. Each checked list is shown only if its driving
            ' checkbox is ticked, and only while the work-type group box is visible. For example,
            ' if chkReformaParcial is ticked, the partial-reform list and its label appear.
            If m_oFrm.GroupBoxTipoObra.Visible Then
                m_oFrm.TxtElementosSingulares.Visible = False
                m_oFrm.CheckedListElementosSingulares.Visible = m_oFrm.chkElementosSingulares.Checked
                m_oFrm.txtReformasParciales.Visible = False
                m_oFrm.checkedListReformasParciales.Visible = m_oFrm.chkReformaParcial.Checked
                m_oFrm.LabelTipoReformaParcial.Visible = m_oFrm.chkReformaParcial.Checked
                m_oFrm.CheckedListTiposInstalaciones.Visible = EsReformaInstalaciones()
                m_oFrm.txtTiposInstalaciones.Visible = False

                ' The installations label copies the visibility just computed for its list, so the
                ' two always appear together.
                m_oFrm.LabeltipoInstalaciones.Visible = m_oFrm.CheckedListTiposInstalaciones.Visible

            Else
                m_oFrm.TxtElementosSingulares.Visible = False
                m_oFrm.CheckedListElementosSingulares.Visible = False
                m_oFrm.txtReformasParciales.Visible = False
                m_oFrm.checkedListReformasParciales.Visible = False
                m_oFrm.LabelTipoReformaParcial.Visible = False
                m_oFrm.CheckedListTiposInstalaciones.Visible = False
                m_oFrm.txtTiposInstalaciones.Visible = False

                m_oFrm.LabeltipoInstalaciones.Visible = False
            End If

            m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Enabled = True

            ' This is called after all the visibility settings above, so it works on the final
            ' state of the lists.
            MostrarTipoReforma()


            'Tras abrir Formulario en modo edicion ponemos  false
            m_bEditandoCalculo = False
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Modo Consulta"
    ''' <summary>
    ''' Runs ModoConsulta inside the same logging wrapper. A LogSavedException raised inside
    ''' ModoConsulta passes through without being logged a second time.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            ModoConsulta()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Comprobaciones"
    ''' <summary>
    ''' Returns False and shows one message for the first mandatory field that is empty, checking
    ''' the number of dwellings before PEM. Because of the ElseIf, an empty PEM is reported only
    ''' once the dwellings field is filled. A field counts as empty when its trimmed text is empty,
    ''' and a field is checked only if its CurrentEditionMode is Mandatory.
    ''' </summary>
    Private Function ComprobarCamposObligatoriosDatosTecnicos() As Boolean
        Try
            Dim bCorrecto As Boolean = True

            If m_oFrm.txtNumeroViviendas.CurrentEditionMode = EditionModes.Mandatory And m_oFrm.txtNumeroViviendas.Text.Trim() = "" Then
                bCorrecto = False
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageIntroducirNumeroViviendas"))
                m_oFrm.txtNumeroViviendas.Focus()
            ElseIf m_oFrm.txtPEM.CurrentEditionMode = EditionModes.Mandatory And m_oFrm.txtPEM.Text.Trim() = "" Then
                bCorrecto = False
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageIntroducirPEM"))
                m_oFrm.txtPEM.Focus()
            End If

            Return bCorrecto
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Checks the final amount chosen by m_bPrecioFijo: txtPrecioFinal when it is True and
    ''' txtCdvFinal otherwise. Unlike the check above, the text is not trimmed, so a value made only
    ''' of spaces passes.
    ''' </summary>
    Private Function ComprobarCamposObligatoriosCalculoComplejidad() As Boolean
        Dim bCorrecto As Boolean = True
        Try
            If m_bPrecioFijo Then
                If bCorrecto And m_oFrm.txtPrecioFinal.Text = "" Then
                    bCorrecto = False
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                    m_oFrm.txtPrecioFinal.Focus()
                End If
            Else
                If bCorrecto And m_oFrm.txtCdvFinal.Text = "" Then
                    bCorrecto = False
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                    m_oFrm.txtCdvFinal.Focus()
                End If
            End If

            ' This check runs only if the amount check passed, so at most one message is shown.
            ' ModoEdicion leaves comboMotivo as NotMandatory, so this check applies only if other
            ' code has set the combo to Mandatory.
            If bCorrecto And m_oFrm.comboMotivo.CurrentEditionMode = EditionModes.Mandatory AndAlso m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                bCorrecto = False
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                m_oFrm.comboMotivo.Focus()
            End If

            Return bCorrecto
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
#End Region

#Region "Carga Combos"
    ''' <summary>
    ''' Binds the combo to a named table of the dataset and sets its display and value columns.
    ''' Looking each column up through Columns(name) makes a wrong column name fail here, because
    ''' the lookup returns Nothing and reading ColumnName then throws. That error is logged and
    ''' rethrown as LogSavedException.
    ''' </summary>
    Private Sub CargarCombo(ByVal NameTable As String, _
                            ByVal NameColumnDisplayMember As String, _
                            ByVal NameColumnValueMember As String, _
                            ByRef Combo As WinComboBox, _
                            ByRef dSet As DataSet, _
                            Optional ByVal SelectedValue As String = Nothing)
        Try
            Combo.DataSource = dSet.Tables(NameTable)
            Combo.DisplayMember = dSet.Tables(NameTable).Columns(NameColumnDisplayMember).ColumnName
            Combo.ValueMember = dSet.Tables(NameTable).Columns(NameColumnValueMember).ColumnName


            ' A selection is applied only when a value is given; otherwise the combo keeps
            ' whatever item the binding selected.
            If Not SelectedValue Is Nothing Then
                Combo.SelectedValue = SelectedValue
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
#End Region

#Region "Emplazamientos"

    ''' <summary>
    ''' Saves the current Y position of each container into fields. It must run while the controls
    ''' are still at their designer positions and before any shift, because
    ''' CargarEmplazamientosOriginales restores exactly the values saved here.
    ''' </summary>
    Private Sub InicializarEmplazamientos()
        Try
            ' Emplazaciomientos iniciales de los contenedores
            m_GroupBoxTiposModificacionesLocationYOriginal = Me.m_oFrm.GroupBoxTiposModificaciones.Location.Y
            m_GroupBoxDocumentacionParcialLocationYOriginal = Me.m_oFrm.GroupBoxDocumentacionParcial.Location.Y
            m_GroupBoxTipoObraLocationYOriginal = Me.m_oFrm.GroupBoxTipoObra.Location.Y
            m_GroupBoxSuperficiesLocationYOriginal = Me.m_oFrm.groupboxsuperfcies.Location.Y
            m_GroupBoxDatosTecnicosLocationYOriginal = Me.m_oFrm.groupDatos.Location.Y
            m_GroupBoxComplejidadLocationYOriginal = Me.m_oFrm.GroupBoxComplejidad.Location.Y
            m_PanelBotonesLocationYOriginal = Me.m_oFrm.panelBotones.Location.Y
            m_PanelFinalizarLocationYOriginal = Me.m_oFrm.PanelFinalizar.Location.Y
            m_CheckDirObraLocationYOriginal = Me.m_oFrm.chkDireccionVisada.Location.Y
        Catch exLog As LogSavedException

            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Moves each container back to its saved Y and keeps its current X. This undoes any number of
    ''' earlier shifts at once.
    ''' </summary>
    Private Sub CargarEmplazamientosOriginales()
        Try


            Me.m_oFrm.GroupBoxDocumentacionParcial.Location = New Point(Me.m_oFrm.GroupBoxDocumentacionParcial.Location.X, _
                                                                       m_GroupBoxDocumentacionParcialLocationYOriginal)
            Me.m_oFrm.GroupBoxTipoObra.Location = New Point(Me.m_oFrm.GroupBoxTipoObra.Location.X, _
                                                               m_GroupBoxTipoObraLocationYOriginal)
            Me.m_oFrm.groupboxsuperfcies.Location = New Point(Me.m_oFrm.groupboxsuperfcies.Location.X, _
                                                               m_GroupBoxSuperficiesLocationYOriginal)
            Me.m_oFrm.groupDatos.Location = New Point(Me.m_oFrm.groupDatos.Location.X, _
                                                               m_GroupBoxDatosTecnicosLocationYOriginal)
            Me.m_oFrm.GroupBoxComplejidad.Location = New Point(Me.m_oFrm.GroupBoxComplejidad.Location.X, _
                                                               m_GroupBoxComplejidadLocationYOriginal)
            Me.m_oFrm.panelBotones.Location = New Point(Me.m_oFrm.panelBotones.Location.X, _
                                                                m_PanelBotonesLocationYOriginal)
            Me.m_oFrm.PanelFinalizar.Location = New Point(Me.m_oFrm.PanelFinalizar.Location.X, _
                                                                m_PanelFinalizarLocationYOriginal)
            Me.m_oFrm.chkDireccionVisada.Location = New Point(Me.m_oFrm.chkDireccionVisada.Location.X, _
                                                                      m_CheckDirObraLocationYOriginal)
        Catch exLog As LogSavedException

            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Moves every container up by idesplazamiento pixels from its current position, not from the
    ''' saved one, so shifts add up. For example, a box saved at Y=200 goes to 160 after a shift of
    ''' 40 and to 120 after a second shift of 40. CargarEmplazamientosOriginales then returns it to
    ''' 200, and a negative value moves the boxes down.
    ''' </summary>
    Private Sub ModificarEmplazamientosOriginales(ByVal idesplazamiento As Integer)
        Try

            Me.m_oFrm.GroupBoxDocumentacionParcial.Location = New Point(Me.m_oFrm.GroupBoxDocumentacionParcial.Location.X, _
                                                                        Me.m_oFrm.GroupBoxDocumentacionParcial.Location.Y - idesplazamiento)
            Me.m_oFrm.GroupBoxTipoObra.Location = New Point(Me.m_oFrm.GroupBoxTipoObra.Location.X, _
                                                            Me.m_oFrm.GroupBoxTipoObra.Location.Y - idesplazamiento)
            Me.m_oFrm.groupboxsuperfcies.Location = New Point(Me.m_oFrm.groupboxsuperfcies.Location.X, _
                                                              Me.m_oFrm.groupboxsuperfcies.Location.Y - idesplazamiento)
            Me.m_oFrm.groupDatos.Location = New Point(Me.m_oFrm.groupDatos.Location.X, _
                                                      Me.m_oFrm.groupDatos.Location.Y - idesplazamiento)
            Me.m_oFrm.GroupBoxComplejidad.Location = New Point(Me.m_oFrm.GroupBoxComplejidad.Location.X, _
                                                               Me.m_oFrm.GroupBoxComplejidad.Location.Y - idesplazamiento)
            Me.m_oFrm.panelBotones.Location = New Point(Me.m_oFrm.panelBotones.Location.X, _
                                                              Me.m_oFrm.panelBotones.Location.Y - idesplazamiento)
            Me.m_oFrm.PanelFinalizar.Location = New Point(Me.m_oFrm.PanelFinalizar.Location.X, _
                                                              Me.m_oFrm.PanelFinalizar.Location.Y - idesplazamiento)
            Me.m_oFrm.chkDireccionVisada.Location = New Point(Me.m_oFrm.chkDireccionVisada.Location.X, _
                                                              Me.m_oFrm.chkDireccionVisada.Location.Y - idesplazamiento)
        Catch exLog As LogSavedException

            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region " Configuración Tooltip"

    ''' <summary>
    ''' Gives each listed control a tooltip whose text is read from the resource pool and passed
    ''' through Utilidades.FormateoToolTip.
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
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.checkedListReformasParciales, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipTiposReformas")))
            m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.checkedListDocumentacionVisada, Utilidades.FormateoToolTip(ResourcesPool.GetString("TextToolTipDocumentacionParcialmenteVisada")))
            ' 30000 ms keeps each tooltip on screen for 30 seconds, long enough to read the longer
            ' texts.
            m_oFrm.ToolTipUsos.AutoPopDelay = 30000
        Catch ex As Exception
            'No hacemos nada porque si no se produce un error es cosmético

        End Try
    End Sub

    ''' <summary>
    ''' Friend, so code outside this class can switch the tooltip back on; the 30-second display
    ''' time is set again along with Active.
    ''' </summary>
    Friend Sub ReactivarToolTip()
        Try
            m_oFrm.ToolTipUsos.Active = True
            m_oFrm.ToolTipUsos.AutoPopDelay = 30000
        Catch ex As Exception
            'No hacemos nada porque si no se produce un error es cosmético

        End Try
    End Sub

#End Region


End Class
