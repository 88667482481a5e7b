Imports Gui
Imports Gui.Forms
Imports Generic.Databases
Imports Generic.Resources
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Security
Imports SolteVan.Arquitectos
Imports SolteVan.Entidades
Imports SolteVan.GestionEconomica
Imports SolteVan.Seguridad
Imports SolteVan.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades
Imports Generic.Log
Imports Generic.Log.Client
Imports System.Math
Imports Syncfusion.Windows.Forms.Grid.Grouping


Partial Public Class FormDatosTecnicosNuevoCalculoCode

#Region " Campos "

    'Declaraciones de variables 

#End Region


#Region " Metodos "


    Friend Sub txtCdvFinal_LostFocus()
        Try
            If IsNumeric(m_oFrm.txtCdvFinal.Text) Then
                ' A final value that differs from the calculated one forces a new reason by
                ' clearing the combo. When they match, the combo is locked but keeps its current
                ' value, and the label stays as it was.
                If m_oFrm.txtCdvFinal.DecimalNumber <> m_oFrm.txtCdv.DecimalNumber Then
                    m_oFrm.comboMotivo.ChangeEditionMode(Gui.EditionModes.NotMandatory)
                    m_oFrm.comboMotivo.SelectedValue = Nothing
                    m_oFrm.labelMotivo.Visible = True
                Else
                    m_oFrm.comboMotivo.ChangeEditionMode(Gui.EditionModes.None)
                End If
                ' The price is recomputed from the final value on every numeric exit, including
                ' when it equals the calculated value. Non-numeric text leaves price, reason and
                ' label untouched.
                m_oFrm.txtPrecioFinal.DecimalNumber = CalculaCoste(m_oFrm.txtCdvFinal.DecimalNumber)
            End If

        Catch ex As LogSavedException
            ' A LogSavedException has already been logged and is passed on unchanged. Any other
            ' exception is logged remotely once and replaced by a LogSavedException.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub txtPrecioFinal_LostFocus()
        Try
            If IsNumeric(m_oFrm.txtPrecioFinal.Text) Then
                ' This is the same reason rule as for the final value, but here nothing else is
                ' recomputed from the price.
                If m_oFrm.txtPrecioFinal.DecimalNumber <> m_oFrm.txtPrecio.DecimalNumber Then
                    m_oFrm.comboMotivo.ChangeEditionMode(Gui.EditionModes.NotMandatory)
                    m_oFrm.comboMotivo.SelectedValue = Nothing
                    m_oFrm.labelMotivo.Visible = True
                Else
                    m_oFrm.comboMotivo.ChangeEditionMode(Gui.EditionModes.None)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub GridSuperficies_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        Try
            'Confirmar los cambios en la currentcell
            Dim oCurrentCell As GridCurrentCell = m_oFrm.GridSuperficies.CurrentCell
            ' The edit is committed first so that the complexity recalculation below reads the new
            ' cell value.
            oCurrentCell.ConfirmChanges()
            'El focuse no esta en la ultima columna (Precio)
            If (oCurrentCell.ColIndex = 10 Or oCurrentCell.ColIndex = 11 Or oCurrentCell.ColIndex = 6 Or oCurrentCell.ColIndex = 12 Or oCurrentCell.ColIndex >= 13) And Me.ComprobarFilaGridSuperficiesIntroducida(oCurrentCell.RowIndex) Then
                ' This is the same pair of conditions the work-type handlers use to decide whether
                ' surfaces are being edited. Outside that state nothing is recalculated.
                If m_oFrm.m_oWCMEditarSuperficies.Enabled = False And m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then
                    Me.ActualizarDatosComplejidad()
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub chkElementosSingulares_CheckedChanged()
        Try
            If m_oFrm.chkElementosSingulares.Checked = True Then
                m_oFrm.CheckedListElementosSingulares.Visible = True
                m_oFrm.cmbElementosSingulares.CurrentEditionMode = EditionModes.NotMandatory
            Else
                'tipo de elemeto simgular
                m_oFrm.cmbElementosSingulares.Visible = False
                m_oFrm.CheckedListElementosSingulares.Visible = False
                m_oFrm.cmbElementosSingulares.CurrentEditionMode = EditionModes.None
                'Activamos el checked de EDIFICACION
                If m_oFrm.chkEdificacion.Checked = False Then
                    m_oFrm.chkEdificacion.Checked = True
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub chkEdificacion_CheckedChanged()
        Try
            If m_oFrm.chkEdificacion.Checked = True Then
                m_oFrm.chkObraNueva.Visible = True
                m_oFrm.chkReformaCompleta.Visible = True
                m_oFrm.chkReformaParcial.Visible = True
                'Si el checkreforma parcial esta seleccionado visualiza las posibles opciones
                If m_oFrm.chkReformaParcial.Checked = True Then
                    m_oFrm.checkedListReformasParciales.Visible = True
                    m_oFrm.LabelTipoReformaParcial.Visible = True
                Else
                    'en caso de no estar activo el checkreforma parcial no visualizo la column de checklist de reformas parciales
                    m_oFrm.checkedListReformasParciales.Visible = False
                    m_oFrm.LabelTipoReformaParcial.Visible = False
                    'ocultamos los checklist de tipo de instalaciones
                    m_oFrm.CheckedListTiposInstalaciones.Visible = False
                    m_oFrm.LabeltipoInstalaciones.Visible = False
                End If
                Me.ControlesTiposObraInicialesMemoriaObrasMenores()
            Else
                m_oFrm.chkObraNueva.Visible = False
                m_oFrm.chkReformaCompleta.Visible = False
                m_oFrm.chkReformaParcial.Visible = False
                m_oFrm.chkDemolicionParcial.Visible = False
                m_oFrm.checkedListReformasParciales.Visible = False
                m_oFrm.LabelTipoReformaParcial.Visible = False
                m_oFrm.CheckedListTiposInstalaciones.Visible = False
                m_oFrm.LabeltipoInstalaciones.Visible = False
                m_oFrm.chkCambioUso.Visible = False
                'activamos el checked de ELEMENTOS SINGULARES
                If m_oFrm.chkElementosSingulares.Checked = False Then
                    m_oFrm.chkElementosSingulares.Checked = True
                End If
                ' Without building, no work type may remain checked, and the partial-reform items
                ' are emptied too.
                m_oFrm.chkObraNueva.Checked = False
                m_oFrm.chkReformaCompleta.Checked = False
                m_oFrm.chkReformaParcial.Checked = False
                m_oFrm.chkDemolicionParcial.Checked = False
                m_oFrm.chkCambioUso.Checked = False
                ' ClearSelected only clears the selection, not the checks, so the loop below is
                ' still needed to uncheck every item.
                m_oFrm.checkedListReformasParciales.ClearSelected()
                Dim i As Integer
                For i = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1
                    m_oFrm.checkedListReformasParciales.SetItemChecked(i, False)
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub chkreformaCompleta_CheckedChanged()
        Try

            If m_oFrm.chkReformaCompleta.Checked = True Then
                ' Complete reform excludes partial reform and change of use.
                m_oFrm.chkReformaParcial.Checked = False
                'Comprobar si hay algun tipo de obra seleccionado
                If m_oFrm.chkCambioUso.Checked = True Then
                    m_oFrm.chkCambioUso.Checked = False
                End If

                'MOSTRAR MENSAJE DE GUARDAR CAMBIOS DE SUPERFICIES SI EL USUARIO HA SELECCIONADO EL TIPO DE OBRA "OBRA NUEVA"
                If m_oFrm.chkObraNueva.Checked = True Then
                    If (m_oFrm.m_oWCMEditarSuperficies.Enabled = False And m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit) Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSuperficiesEsReforma"))
                    End If
                End If
            End If
            'Ocultamos o mostramos la columna que indica si la superficie es reforma  en el Grid de superficies 
            Me.MostrarOcultarColumnaGridEsReforma()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub chkReformaParcial_CheckedChanged()
        Try

            If m_oFrm.chkReformaParcial.Checked = True Then
                'CODIGO A EJECUTAR CUNADO ESTA SELECCIONADA LA REFORMA PARCIAL
                'Convocomos la visualizacion de la checklist de trabajos por reforma parcial
                m_oFrm.checkedListReformasParciales.Visible = True
                m_oFrm.LabelTipoReformaParcial.Visible = True
                m_oFrm.chkReformaCompleta.Checked = False
                ' Partial reform excludes both complete reform and partial demolition.
                m_oFrm.chkDemolicionParcial.Checked = False
                ' Document type 53 starts with nothing checked, so items are picked one by one.
                ' Every other type starts with all partial-reform items checked.
                If m_iIdTipoDocumentoTitulo <> 53 Then
                    'marcamos todos los elementos activados
                    Dim i As Integer
                    For i = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1
                        m_oFrm.checkedListReformasParciales.SetItemChecked(i, True)
                    Next
                Else
                    'MEMORIA DESCRIPTIVA DE OBRAS MENORES: 
                    'Desmarcamos todos los elementos de los radiobuttons, ya que para estos documentos, solo dejamos que se puede seleccionar uno a uno.
                    Dim i As Integer
                    For i = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1
                        m_oFrm.checkedListReformasParciales.SetItemChecked(i, False)
                    Next
                End If

                ' This runs after the list has been filled or emptied, so it sees the final state
                ' of the items.
                bCompruebaMemoriaObrasMenores()

                'Ocultamos o mostramos la columna que indica si la superficie es reforma  en el Grid de superficies 
                Me.MostrarOcultarColumnaGridEsReforma()
                'MOSTRAR MENSAJE DE GUARDAR CAMBIOS DE SUPERFICIES SI EL USUARIO HA SELECCIONADO EL TIPO DE OBRA "OBRA NUEVA"
                If m_oFrm.chkObraNueva.Checked = True Then
                    If (m_oFrm.m_oWCMEditarSuperficies.Enabled = False And m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit) Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSuperficiesEsReforma"))
                    End If
                End If
            Else
                'codigo a ejecutar cuando sea desactivoda
                'cerramos la muestra de la checklist
                m_oFrm.checkedListReformasParciales.Visible = False
                m_oFrm.LabelTipoReformaParcial.Visible = False
                ' Change of use and partial demolition are only kept together while partial reform
                ' is checked. Once it is unchecked, change of use is dropped.
                If m_oFrm.chkDemolicionParcial.Checked = True Then
                    If m_oFrm.chkCambioUso.Checked Then m_oFrm.chkCambioUso.Checked = False
                End If
                m_oFrm.checkedListReformasParciales.ClearSelected()
                'Des marcamos todos los elementos 
                Dim i As Integer
                For i = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1
                    m_oFrm.checkedListReformasParciales.SetItemChecked(i, False)
                Next
                'ocultamos los checklist de tipo de instalaciones
                m_oFrm.CheckedListTiposInstalaciones.Visible = False
                m_oFrm.LabeltipoInstalaciones.Visible = False
                'Ocultamos o mostramos la columna que indica si la superficie es reforma  en el Grid de superficies 
                Me.MostrarOcultarColumnaGridEsReforma()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub ChkSuperficiesNoRequiereCambioNormativa_CheckedChanged()
        Dim i As Integer
        Try
            'Mostramos o ocultamos la columna oculta del grid
            Me.MostrarOcultarColumnaGridEsSupNoRequiereRevNormativa()
            If m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Checked = True Then
                'Mostramos mensaje informativo si estamos en modo edicicion.
                If m_oFrm.chkObraNueva.Checked Then

                    If m_oFrm.m_oWCMEditarSuperficies.Enabled = False And m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSuperficiesEsSupNoRequiereRevisionNormativa"))
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub chkObraNueva_CheckedChanged()
        Try
            Me.MostrarOcultarColumnaGridEsReforma()
            If m_oFrm.chkObraNueva.Checked = True Then
                'EL CHECK CAMBIO DE USO TAMBIEN SE DESMARCA 
                If m_oFrm.chkReformaParcial.Checked = False Then m_oFrm.chkCambioUso.Checked = False
                'MOSTRAR MENSAJE DE GUARDAR CAMBIOS DE SUPERFICIES SI EL USUARIO HA SELECCIONADO EL TIPO DE OBRA "OBRA NUEVA"
                If m_oFrm.chkReformaCompleta.Checked = True Or m_oFrm.chkReformaParcial.Checked = True Then
                    If (m_oFrm.m_oWCMEditarSuperficies.Enabled = False And m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.Edit) Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSuperficiesEsReforma"))
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub chkCambioUso_CheckedChanged()



        Try
            If (m_oFrm.chkCambioUso.Checked = True) Then
                ' New build and change of use coexist only with partial reform. Complete reform is
                ' always cleared by change of use.
                If m_oFrm.chkReformaParcial.Checked = False Then m_oFrm.chkObraNueva.Checked = False
                m_oFrm.chkReformaCompleta.Checked = False
                ' This is the same rule from the change-of-use side: demolition is dropped unless
                ' partial reform is checked.
                If m_oFrm.chkDemolicionParcial.Checked AndAlso m_oFrm.chkReformaParcial.Checked = False Then m_oFrm.chkDemolicionParcial.Checked = False
            End If

            'Ocultamos o mostramos la columna que indica si la superficie es reforma  en el Grid de superficies 
            Me.MostrarOcultarColumnaGridEsReforma()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub chkDemolicionParcial_CheckedChanged()
        Try
            If (m_oFrm.chkDemolicionParcial.Checked = True) Then
                ' This is the same rule from the demolition side: change of use is dropped unless
                ' partial reform is checked.
                If m_oFrm.chkCambioUso.Checked AndAlso m_oFrm.chkReformaParcial.Checked = False Then m_oFrm.chkCambioUso.Checked = False
            End If
            'Ocultamos o mostramos la columna que indica si la superficie es reforma  en el Grid de superficies 
            Me.MostrarOcultarColumnaGridEsReforma()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub checkedListDocumentacionVisada_ItemCheck(ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        Try
            'en caso de marcar la condicion de parcial (2), omitimos la completa del documento (3)
            If m_oFrm.checkedListDocumentacionVisada.Items(e.Index)("Id_Documentacion_Parcial") = "2" Then
                If e.NewValue = CheckState.Checked Then
                    ' Unchecking the neighbour raises ItemCheck again with NewValue Unchecked,
                    ' which matches neither branch, so nothing else changes.
                    m_oFrm.checkedListDocumentacionVisada.SetItemChecked(e.Index + 1, False)
                End If
            End If
            'en caso de marcar la condicion de completa (3), omitimos la parcial del documento (2)
            If m_oFrm.checkedListDocumentacionVisada.Items(e.Index)("Id_Documentacion_Parcial") = "3" Then
                If e.NewValue = CheckState.Checked Then
                    ' This is the mirror of the rule above: the complete row ("3") expects its
                    ' partial row directly above it at e.Index - 1.
                    m_oFrm.checkedListDocumentacionVisada.SetItemChecked(e.Index - 1, False)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub GridSuperficies_CellMouseHover(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellMouseEventArgs)
        Dim strToolTipText As String = ""
        Dim oGrid As WinDataGrid
        Try

            oGrid = CType(sender, WinDataGrid)
            ' A null header cell leaves the tooltip in whatever state it already had.
            If Not oGrid.Item(e.RowIndex, e.ColIndex).CellValue Is DBNull.Value Then
                'Si es la primera fila, ejecutar el toolltip
                If e.RowIndex = 0 Then
                    Select Case (e.ColIndex)
                        Case 10
                            strToolTipText = ResourcesPool.GetString("TextNumRepeticionesPlanta")
                        Case 12
                            strToolTipText = ResourcesPool.GetString("TextReformaORehabilitacion")
                        Case 13
                            strToolTipText = ResourcesPool.GetString("TextTooltipColumnaHaySuperficiesNoRequierenRevisionDeNormativa")
                        ' From column 15 onward the header holds a use's Nombre_Corto, and the
                        ' tooltip shows its full Nombre. Column 14 and any name not found give an
                        ' empty tooltip.
                        Case Is > 14
                            If Me.m_dSetTipos.Tables(TABLA_TIPOS_USO).Select("Nombre_Corto = '" & oGrid.Item(e.RowIndex, e.ColIndex).CellValue & "'").GetLength(0) > 0 Then
                                strToolTipText = Me.m_dSetTipos.Tables(TABLA_TIPOS_USO).Select("Nombre_Corto = '" & oGrid.Item(e.RowIndex, e.ColIndex).CellValue & "'")(0).Item("Nombre")
                            End If
                    End Select
                    ' The tooltip hides after 1000 ms.
                    m_oFrm.ToolTipUsos.AutoPopDelay = 1000
                    m_oFrm.ToolTipUsos.SetToolTip(m_oFrm.GridSuperficies, strToolTipText)
                    m_oFrm.ToolTipUsos.Active = True
                Else
                    m_oFrm.ToolTipUsos.Active = False
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ''' <summary>
    ''' Prepara el formulario de la ventana, para poder editarlo
    ''' </summary>
    ' ----------------------------------------------------------------------

    Friend Sub MenuEditar()
        Dim o_Documento As New Documento
        Dim bContinuarEditando As Boolean = True
        Try
            'Si estamos mostrando un documento pagado, pedir confirmacion para pasarlo a edicion
            If Not ComponentesDeServidor.Constantes.TORNERA AndAlso Me.m_bDocumentoCobrado Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBaremacionDocumentoCobrado"), MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                    'La señora ha contestado que NO
                    m_oFrm.Refresh()
                    bContinuarEditando = False
                End If
            End If

            'Configurar toolTip
            Me.ConfigurarToolTip()
            If bContinuarEditando Then
                ' En TORTAFEN estudio solo se puede editar con el usuario web o si no hay documentos de envio completo
                If Not (ComponentesDeServidor.Constantes.TORNERA AndAlso EstadoDeUsuario.UsuarioConectado.ToLower() <> "userwebcall") OrElse ComponentesDeServidor.Constantes.TORNERA And o_Documento.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0 Then
                    Me.ModoEdicion()
                    'llenar las chekedlist con los datos obtenidos
                    Me.ActualizarCheckedListDocumentacionVisada()
                    Me.ActualizarCheckedListElementosSingulares()
                    Me.ActualizarCheckedListReformasParciales()
                    Me.ActualizarCheckedListReformasParcialesinstalaciones()
                End If
                ' This still runs when edit mode was refused by the condition above. It is skipped
                ' only when the user declines the paid-document question.
                Me.ActualizarDatosComplejidad()
                m_oFrm.GridSuperficies.Focus()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            o_Documento = Nothing
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ''' <summary>
    ''' Prepara el formulario de la ventana, para poder editar el cálculo
    ''' </summary>
    ' ----------------------------------------------------------------------

    Friend Sub MenuEditarCalculo()
        Dim bContinuarEditando As Boolean = True
        Try
            ' In TORNERA no calculation field is opened for editing; only the
            ' delete-calculation item below is disabled.
            If Not ComponentesDeServidor.Constantes.TORNERA Then

                'Si estamos mostrando un documento pagado, pedir confirmacion para pasarlo a edicion
                If m_bDocumentoCobrado Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBaremacionDocumentoCobrado"), MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                        'La señora ha contestado que NO
                        m_oFrm.Refresh()
                        bContinuarEditando = False
                    End If
                End If

                If bContinuarEditando Then
                    ' This is set only after the user has accepted, or when the document is not
                    ' paid.
                    m_bEditandoCalculo = True
                    'Ocultamos los laves necesarias
                    m_oFrm.m_oWCMEditarCalculo.Enabled = False
                    m_oFrm.m_oWCMEditarSuperficies.Enabled = False
                    m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                    m_oFrm.m_oWCMrefrescar.Enabled = False
                    'Activamos las necesarias
                    m_oFrm.panelBotones.Enabled = True
                    'Modificamos los estados de los controles del género necesarios
                    m_oFrm.comboMotivo.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    m_oFrm.labelMotivo.Visible = True
                    m_oFrm.txtPrecio.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_oFrm.txtPrecioFinal.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_oFrm.txtCdv.ChangeDisplayMode(Gui.DisplayModes.View)
                    m_oFrm.txtCdvFinal.ChangeDisplayMode(Gui.DisplayModes.View)

                    ' With a fixed price the final price is edited directly. Otherwise only the
                    ' final value is editable and the price follows from it through CalculaCoste
                    ' on lost focus.
                    If Me.m_bPrecioFijo Then
                        m_oFrm.txtPrecioFinal.ChangeDisplayMode(Gui.DisplayModes.Edit)
                        m_oFrm.txtPrecioFinal.CurrentEditionMode = Gui.EditionModes.NotMandatory
                    Else
                        m_oFrm.txtCdvFinal.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    End If

                End If

            End If
            'Ocultamos las superfluas
            m_oFrm.m_oWCMEliminarBaremacion.Enabled = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ' ----------------------------------------------------------------------
    ''' <summary>
    ''' Muestra una ventana de selección de usos
    ''' </summary>
    ' ----------------------------------------------------------------------

    Friend Sub MenuAnadirUsos()
        Dim oForm As FormSeleccionElementos
        Dim i As Int32
        Dim aItemsSeleccionados As ArrayList
        Dim dTableAńadirUso As DataTable
        Try
            ' The dialog works on a copy (DataTable.Copy), so m_dSetTipos is not changed by it.
            oForm = New FormSeleccionElementos(Me.m_dSetTipos.Tables(TABLA_TIPOS_USO).Copy, True, ResourcesPool.GetString("TextSeleccionarUsosCu"), New String() {"Activo"})
            oForm.ColumnasOcultas = New String() {"Id_Uso", "Esfuerzo_Minimo", "MsMinimo", "MsMaximo", "Factor_Escala", "Seguridad", "Uso_Edificacion", "Seguridad", "Orden", "Visible", "Fecha_Inicial", "Fecha_Final"}
            'Carga en el formulario, previamente las que estan seleccionadas...
            aItemsSeleccionados = New ArrayList
            ' Preselection is passed as row indexes, which match the copy because Copy keeps the
            ' row order. A use counts as active when its Nombre_Corto is in m_UsosActivos.
            For i = 0 To Me.m_dSetTipos.Tables(TABLA_TIPOS_USO).Rows.Count - 1
                If (Me.m_UsosActivos.Contains(Me.m_dSetTipos.Tables(TABLA_TIPOS_USO).Rows(i).Item("Nombre_Corto"))) Then
                    aItemsSeleccionados.Add(i)
                End If
            Next

            oForm.ItemsSeleccionados = aItemsSeleccionados
            oForm.FormWidth = 600
            oForm.FormHeight = 550
            oForm.ChangeLanguage(ResourcesPool.Manager)
            If oForm.ShowDialog() = DialogResult.OK Then
                ' At least one use is required. An empty selection shows a message and leaves the
                ' grid unchanged, and Cancel changes nothing.
                If oForm.dTableSeleccion.Rows.Count > 0 Then
                    dTableAńadirUso = oForm.dTableSeleccion
                    oForm.Dispose()
                    Me.ActualizarUsosEnDataSetSuperficies(dTableAńadirUso)
                    ' The grid is reloaded from the updated data first. The column visibility is
                    ' then reapplied to the new grid, and complexity is recalculated last from the
                    ' final grid.
                    Me.CargarGridSuperficies()
                    Me.MostrarOcultarColumnaGridEsReforma()
                    Me.MostrarOcultarColumnaGridEsSupNoRequiereRevNormativa()
                    Me.ActualizarDatosComplejidad()

                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDebeHaberUnUsoCt"))
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If oForm IsNot Nothing Then oForm.Dispose()
        End Try
    End Sub

#End Region

End Class
