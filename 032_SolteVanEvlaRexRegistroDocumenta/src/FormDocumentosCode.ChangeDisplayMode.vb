' Sets which fields, grids and context menus of the documents form can be edited or used. The
' result depends on the requested display mode, the TORNERA constant and the
' m_bNuevoModeloTrabajos, m_bActivarTraza and m_bActivarProfesionales flags. ChangeDisplayMode is
' the entry point: it refreshes the ITE check box, applies the rules for edit or view mode, and
' then runs a common tail that sets visibility and locks the classification combos. The smaller
' helpers handle several other jobs: the joint-signature flag for companies in the colegiados
' grid, selecting the work type for a title, the colegiados/encargantes group caption, loading the
' document dataset, and locking menus in the delegation consulting mode. Every method sends
' unexpected exceptions to the remote log and rethrows them as LogSavedException, while an
' already-logged LogSavedException passes straight through, so each error is logged once.
Imports System.Text
Imports System.Configuration
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log
Imports Gui
Imports Generic.DataManager
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor

Partial Public Class FormDocumentosCode

    '******************************************************************************************************
    '******************************************************************************************************
    '                   PROCEDIMIENTOS DE LA PARTE PRIVADA DE LA CLASE
    '******************************************************************************************************
    '******************************************************************************************************
    '
    '
    '
    '******************************************************************************************************
    '* Name: ChangeDisplayMode
    '* Description: Nos encargamos de cambiar el modo de visualización del formulario. Activará o
    '*desactivará los campos para permitir su edición
    '* Arguments:
    '*iMode = Nuevo modo de visualización de formulario.
    '* Returns:
    '*
    '******************************************************************************************************
    Friend Sub ChangeDisplayMode(ByVal iMode As DisplayModes)
        Dim dtpFechaProspectiva As Date
        Dim bEstaGuardarHabilitado As Boolean
        Dim bEstaCancelarHabilitado As Boolean

        Try

            Try
                ' The switch-over date comes from appSettings. If the key is missing or does not
                ' parse as a date, CDate throws, and the fixed fallback literal is used, so a bad
                ' configuration never aborts the mode change.
                dtpFechaProspectiva = CDate(System.Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculo"))
            Catch u As Exception
                dtpFechaProspectiva = CDate("01/03/2010")
            End Try

            ' The current Save and Cancel states are captured here so that edit mode can put them
            ' back after all the control switching below. View mode ignores these values and
            ' forces both buttons off.
            bEstaGuardarHabilitado = m_frm.ButtonGuardar.Enabled
            bEstaCancelarHabilitado = m_frm.ButtonCancelar.Enabled

            ' PresentarCheckBoxAtributo reads m_frm.DisplayMode, not iMode, so the ITE check box
            ' follows whatever mode the form already holds when this runs.
            Me.PresentarCheckBoxAtributo()

            If iMode = DisplayModes.Edit Then
                ' The base form's switch has shown every combo; the delivery office goes with its
                ' label, as EdicionDocumento has it.
                If Not m_frm.labelDelegacionEntrega.Visible Then m_frm.ComboBoxEntregadoEn.Visible = False

                ' With traceability on, the title combo is refilled for editing for a new
                ' document, or when TORNERA is False and the format is physical. Because And binds
                ' tighter than Or, the inner test reads (not TORNERA And physical) Or (not TORNERA
                ' And no traza). Example: an existing physical document with TORNERA False is
                ' refilled for editing, while an existing one with TORNERA True shows the title
                ' read-only.
                If m_bActivarTraza = True Then
                    If (m_frm.bEsDocumentoNuevo = True Or (TORNERA = False And m_frm.TipoFormato = TiposFormatos.Fisico Or (TORNERA = False And m_bActivarTraza = False))) Then
                        RellenarComboTituloDocumento(DisplayModes.Edit)
                    Else
                        m_frm.comboTitulo.ChangeDisplayMode(DisplayModes.View)
                    End If
                Else
                    ' Without traceability, only the old work model lets the title be edited; the
                    ' new model shows it read-only.
                    If m_bNuevoModeloTrabajos = False Then
                        RellenarComboTituloDocumento(DisplayModes.Edit)
                    Else
                        m_frm.comboTitulo.ChangeDisplayMode(DisplayModes.View)
                    End If
                End If

                ' Row hand cursors are turned off while editing; the view branch sets all three
                ' back to True.
                m_frm.winDataGridEncargantesDocumento.ShowHandCursor = False
                m_frm.dataGridColegiadosDocumento.ShowHandCursor = False
                m_frm.WinDataGridProfesionales.ShowHandCursor = False

                ' These controls stay read-only even in edit mode. groupBoxSituacion is the only
                ' control in this block switched to Edit.
                m_frm.WinDataGridProfesionales.ChangeDisplayMode(DisplayModes.View)
                m_frm.ComboEstados.ChangeDisplayMode(DisplayModes.View)
                m_frm.TextBoxUsuarioVisador.ChangeDisplayMode(DisplayModes.View)
                m_frm.groupBoxSituacion.ChangeDisplayMode(DisplayModes.Edit)
                ' Sacamos a la invesa
                m_frm.textBoxExpediente.ChangeDisplayMode(DisplayModes.View)
                m_frm.TextBoxExpedienteCodigoArchivo.ChangeDisplayMode(DisplayModes.View)

                m_frm.treeTipologia.ChangeDisplayMode(DisplayModes.View)
                ' Sociedades
                ' Y Tb trabajo de grupo temático
                m_frm.comboTrabajoDe.ChangeDisplayMode(DisplayModes.View)

                'sólo el estudio
                If ComponentesDeServidor.Constantes.TORNERA = True Then
                    ' a extinguir con estructura documental
                    m_frm.comboCarpeta.ChangeDisplayMode(DisplayModes.View)
                    m_frm.dtPickerFechaEntrada.ChangeDisplayMode(DisplayModes.View)
                End If
                ' Esta es la referencia del trabajo !!! comboCategoria CGT com arg a extinguir
                m_frm.comboTratamiento.ChangeDisplayMode(DisplayModes.View)

                ' A new document gets the data/title editing menus, the add/remove menus, cloning,
                ' incidents, structure, deletion, technical data, economic concepts, navigation
                ' and refresh menus all disabled.
                If m_frm.bEsDocumentoNuevo Then

                    m_frm.m_oWCMEditarDatos.Enabled = False
                    If Not Me.m_frm.m_oWCMEditarTitulo Is Nothing Then
                        Me.m_frm.m_oWCMEditarTitulo.Enabled = False
                    End If

                    DisabledMenusColegiadosEncargantes()

                    If Not Me.m_frm.m_oMenuAltaProfesional Is Nothing Then
                        Me.m_frm.m_oMenuAltaProfesional.Enabled = False
                        Me.m_frm.m_oMenuBajaProfesional.Enabled = False
                    End If

                    If Not Me.m_frm.WinMenuClonarDocumento Is Nothing Then
                        Me.m_frm.WinMenuClonarDocumento.Enabled = False
                    End If
                    Me.m_frm.WinMenuSituacionesIncidencias.Enabled = False
                    Me.m_frm.WinMenuEstructuraDocumental.Enabled = False
                    Me.m_frm.WinMenuDocumentoEliminar.Enabled = False

                    ' The administrative review menu is touched only outside TORNERA and only when
                    ' the form has built it.
                    If TORNERA = False And Not Me.m_frm.WinMenuRevisionAdm Is Nothing Then
                        Me.m_frm.WinMenuRevisionAdm.Enabled = False
                    End If

                    Me.m_frm.WinMenuDatosTecnicos.Enabled = False
                    m_frm.WinMenuConceptosEconomicos.Enabled = False
                    m_frm.WinMenuDocumentoSiguiente.Enabled = False
                    m_frm.WinMenuDocumentoAnterior.Enabled = False
                    m_frm.WinMenuRefrescar.Enabled = False

                    'REP87
                    If TORNERA = False Then
                        'provisional
                        m_frm.WinMenuEditarEstadosDocumentos.Enabled = False
                        ' Outside TORNERA, the states, registry certificate, visado and
                        ' related-documents menus are also disabled for new documents.
                        m_frm.WinMenuCertificadoRegistro.Enabled = False
                        m_frm.WinMenuVisar.Enabled = False
                        m_frm.WinMenuDocumentosRelacionados.Enabled = False
                        If Not Me.m_frm.WinMenuDocumentoEliminarDeColas Is Nothing Then
                            Me.m_frm.WinMenuDocumentoEliminarDeColas.Enabled = False

                        End If

                    Else

                        '23/5/11 - ahora presentamos sólo los que hay que presentar

                    End If

                Else

                    ' For an existing document, the edit-data and edit-title menus stay off, but
                    ' the add-colegiado and add-encargante menus are enabled where they exist.
                    m_frm.m_oWCMEditarDatos.Enabled = False
                    If Not Me.m_frm.m_oWCMEditarTitulo Is Nothing Then
                        Me.m_frm.m_oWCMEditarTitulo.Enabled = False
                    End If


                    If Not Me.m_frm.m_oMenuAltaColegiado Is Nothing Then
                        Me.m_frm.m_oMenuAltaColegiado.Enabled = True
                    End If

                    'REP15
                    If Not m_frm.m_oMenuEditartipologiaEncargo Is Nothing Then
                        ' (True And comparison) reduces to the comparison alone, so the tipologia
                        ' menu is enabled only when the document title is 219.
                        m_frm.m_oMenuEditartipologiaEncargo.Enabled = (True And m_frm.IdTituloDocumento = 219)
                    End If

                    If Not Me.m_frm.m_oMenuAltaEncargante Is Nothing Then
                        Me.m_frm.m_oMenuAltaEncargante.Enabled = True
                    End If

                    'Caso 4534
                    If ComponentesDeServidor.Constantes.TORNERA = True Then
                        ' Under TORNERA, the trámite combo is editable when
                        ' id_objeto_unico_workflow is negative. It is also editable when that id
                        ' is positive, fecha_visado is null and id_visado_tramite equals
                        ' PresentadoTORTAFEN. Otherwise it is read-only. Example: an id of 0 is
                        ' neither below nor above zero, so it falls to the Else branch. Row 0 of
                        ' the documento table is read directly, so that table is expected to hold
                        ' a row.
                        If m_dSetDocumento.Tables("documento") IsNot Nothing AndAlso _
                           m_dSetDocumento.Tables("documento").Rows(0).Item("id_objeto_unico_workflow") < 0 Then
                            m_frm.comboTipoTramite.ChangeDisplayMode(DisplayModes.Edit)
                        ElseIf (m_dSetDocumento.Tables("documento") IsNot Nothing AndAlso _
                               m_dSetDocumento.Tables("documento").Rows(0).Item("id_objeto_unico_workflow") > 0 AndAlso _
                                m_dSetDocumento.Tables("documento").Rows(0).Item("fecha_visado") Is DBNull.Value AndAlso _
                                m_dSetDocumento.Tables("documento").Rows(0).Item("id_visado_tramite") = tiposTramite.PresentadoTORTAFEN) Then 'Colegio

                            m_frm.comboTipoTramite.ChangeDisplayMode(DisplayModes.Edit)
                        Else
                            ' In the read-only case, the new-calculation modifications group is
                            ' also locked. The municipal requirement check box is still made
                            ' editable when the basic or the substantial modifications option is
                            ' checked.
                            m_frm.comboTipoTramite.ChangeDisplayMode(DisplayModes.View)

                            'aparece el ComboTipoTramite
                            m_frm.GroupBoxNuevoCalculoTiposModificaciones.ChangeDisplayMode(DisplayModes.View)
                            If m_frm.rbtNuevoCalculoModificacionesBasicas.Checked = True Or m_frm.rbtNuevoCalculoModificacionesSustanciales.Checked = True Then
                                m_frm.CheckBoxRequerimientoMunicipal.ChangeDisplayMode(DisplayModes.Edit)
                            End If
                        End If
                    Else 'Caso EvlaRex
                        m_frm.comboTipoTramite.ChangeDisplayMode(DisplayModes.View)
                    End If

                    ' Tema MAD.
                    ' Solo se va a permitir que en un Estudio (texto menu) se puedan dar todo tipo de altas, 
                    ' el resto de permisos para clonar los debe obviar.
                    '
                    If (ComponentesDeServidor.Constantes.TORNERA = False Or m_bActivarProfesionales = True Or m_bActivarTraza = True) And Not Me.m_frm.m_oMenuAltaProfesional Is Nothing Then

                        ' The If/ElseIf picks one rule. When TORNERA is off, or the professionals
                        ' or traza flags are on, the menu is enabled only for final-works
                        ' certificate titles. Otherwise, under the new work model, it is enabled
                        ' only when the selected works group is a works type. Nothing in this
                        ' branch sets the menu to False, so when no rule applies it keeps the
                        ' state left by the previous call.
                        If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(m_frm.IdTituloDocumento) = True Then
                            Me.m_frm.m_oMenuAltaProfesional.Enabled = True

                        End If

                    ElseIf m_bNuevoModeloTrabajos = True And Not Me.m_frm.m_oMenuAltaProfesional Is Nothing Then
                        If CompruebaEsDocumentoTipoObras(m_frm.comboTipoGrupoObra.SelectedValue) = True Then
                            Me.m_frm.m_oMenuAltaProfesional.Enabled = True
                        End If
                    End If

                    ' These two titles always get the alta menu where it is built, whatever the
                    ' checks above decided.
                    If (m_frm.IdTituloDocumento = TiposDocumentoTitulo.CodigoTecnicoContratado Or m_frm.IdTituloDocumento = TiposDocumentoTitulo.CertificadoParcialDeObra) And Not Me.m_frm.m_oMenuAltaProfesional Is Nothing Then
                        ' The two titles tested here enable the add-professional menu even when
                        ' the checks above did not.
                        Me.m_frm.m_oMenuAltaProfesional.Enabled = True
                    End If

                    ' tema trazabilidad
                    If Me.m_bActivarTraza = True And Not Me.m_frm.m_oMenuAltaProfesional Is Nothing Then
                        ' With traceability on, the add-professional menu is enabled whatever the
                        ' title.
                        Me.m_frm.m_oMenuAltaProfesional.Enabled = True
                    End If

                    ' Each removal menu is enabled only when its matching table holds at least one
                    ' row. With no dataset, all removal menus are disabled.
                    If Not m_dSetDocumento Is Nothing Then
                        '!! - deberia abrirlo siempre 
                        If m_dSetDocumento.Tables("Colegiados").Rows.Count > 0 Then
                            If Not Me.m_frm.m_oMenuBajaColegiado Is Nothing Then
                                Me.m_frm.m_oMenuBajaColegiado.Enabled = True
                            End If
                        Else

                            If Not Me.m_frm.m_oMenuBajaColegiado Is Nothing Then
                                Me.m_frm.m_oMenuBajaColegiado.Enabled = False
                            End If

                        End If
                        If m_dSetDocumento.Tables("Encargantes").Rows.Count > 0 Then
                            If Not Me.m_frm.m_oMenuBajaEncargante Is Nothing Then
                                Me.m_frm.m_oMenuBajaEncargante.Enabled = True
                            End If
                        Else
                            If Not Me.m_frm.m_oMenuBajaEncargante Is Nothing Then
                                Me.m_frm.m_oMenuBajaEncargante.Enabled = False
                            End If
                        End If


                        If ComponentesDeServidor.Constantes.TORNERA = False Or m_bActivarProfesionales = True Or m_bActivarTraza = True Then
                            If Not Me.m_frm.m_oMenuBajaProfesional Is Nothing Then

                                ' The Profesionales table is checked for Nothing before it is
                                ' counted, so a dataset without that table leaves the
                                ' remove-professional menu disabled.
                                If (Not m_dSetDocumento.Tables("Profesionales") Is Nothing) AndAlso (m_dSetDocumento.Tables("Profesionales").Rows.Count > 0) Then
                                    m_frm.m_oMenuBajaProfesional.Enabled = True
                                Else
                                    m_frm.m_oMenuBajaProfesional.Enabled = False
                                End If

                            End If
                        End If
                    Else
                        ' Without a loaded dataset, there is nothing to remove, so the removal
                        ' menus are switched off.
                        If Not Me.m_frm.m_oMenuBajaColegiado Is Nothing Then
                            Me.m_frm.m_oMenuBajaColegiado.Enabled = False
                        End If
                        If Not Me.m_frm.m_oMenuBajaEncargante Is Nothing Then
                            Me.m_frm.m_oMenuBajaEncargante.Enabled = False
                        End If

                        'REP80
                        If ComponentesDeServidor.Constantes.TORNERA = False Or m_bActivarTraza = True Or m_bActivarProfesionales = True Then
                            m_frm.m_oMenuBajaProfesional.Enabled = False
                        End If

                    End If

                    'y toros menus
                    If Not Me.m_frm.WinMenuClonarDocumento Is Nothing Then
                        ' As with new documents, cloning, incidents, structure, deletion,
                        ' technical data, economic concepts, navigation and refresh stay disabled
                        ' while an existing document is being edited.
                        Me.m_frm.WinMenuClonarDocumento.Enabled = False
                    End If
                    Me.m_frm.WinMenuSituacionesIncidencias.Enabled = False
                    Me.m_frm.WinMenuEstructuraDocumental.Enabled = False
                    Me.m_frm.WinMenuDocumentoEliminar.Enabled = False

                    If TORNERA = False Then
                    End If

                    Me.m_frm.WinMenuDatosTecnicos.Enabled = False
                    m_frm.WinMenuConceptosEconomicos.Enabled = False
                    m_frm.WinMenuDocumentoSiguiente.Enabled = False
                    m_frm.WinMenuDocumentoAnterior.Enabled = False
                    m_frm.WinMenuRefrescar.Enabled = False

                    'REP87
                    If TORNERA = False Then
                        ' Outside TORNERA, the states, visado, related-documents, queue-removal
                        ' and registry certificate menus are disabled as well.
                        m_frm.WinMenuEditarEstadosDocumentos.Enabled = False
                        'Hay que cuestionar cuándo dan de alta Profesionales, 
                        'mientras tanto:
                        m_frm.WinMenuVisar.Enabled = False
                        m_frm.WinMenuDocumentosRelacionados.Enabled = False
                        If Not Me.m_frm.WinMenuDocumentoEliminarDeColas Is Nothing Then
                            Me.m_frm.WinMenuDocumentoEliminarDeColas.Enabled = False
                        End If
                        m_frm.WinMenuCertificadoRegistro.Enabled = False
                    Else
                        'lo de presentar diligencia se ha controlado arriba
                    End If

                End If

                '26/10/2011
                If (m_bNuevoModeloTrabajos = True AndAlso ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(m_iIdTituloDocumento)) _
                    Or _
                   (m_iIdTituloDocumento = 219) Then

                    ' The new-calculation modifications check box is locked for final-works
                    ' certificates under the new work model, and for title 219 under either model.
                    ' This test reads m_iIdTituloDocumento.
                    m_frm.CheckBoxNuevoCalculoModificaciones.Enabled = False

                End If

                ' Restores the Save and Cancel states captured before the switching began.
                m_frm.ButtonGuardar.Enabled = bEstaGuardarHabilitado
                m_frm.ButtonCancelar.Enabled = bEstaCancelarHabilitado

            Else
                'modo vista
                RellenarComboTituloDocumento(DisplayModes.View)

                ' View mode turns the row hand cursors back on for all three grids.
                m_frm.winDataGridEncargantesDocumento.ShowHandCursor = True
                m_frm.dataGridColegiadosDocumento.ShowHandCursor = True
                m_frm.WinDataGridProfesionales.ShowHandCursor = True

                If TORNERA = False Then
                    ' Outside TORNERA, the edit-data and edit-title menus follow
                    ' bPermisoGestionYRegistroDeDocumentos only when the submission is complete
                    ' (EnvioCompleto = 1), the format is physical, or the user has
                    ' GestionDeArquitectos permission. Example: an incomplete digital submission
                    ' from a user without that permission gets both menus disabled.
                    If m_frm.EnvioCompleto = 1 Or m_frm.TipoFormato = TiposFormatos.Fisico OrElse Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestionDeArquitectos) Then

                        m_frm.m_oWCMEditarDatos.Enabled = m_frm.bPermisoGestionYRegistroDeDocumentos
                        If Not Me.m_frm.m_oWCMEditarTitulo Is Nothing Then
                            Me.m_frm.m_oWCMEditarTitulo.Enabled = m_frm.bPermisoGestionYRegistroDeDocumentos
                        End If

                    Else

                        m_frm.m_oWCMEditarDatos.Enabled = False

                        If Not Me.m_frm.m_oWCMEditarTitulo Is Nothing Then
                            Me.m_frm.m_oWCMEditarTitulo.Enabled = False
                        End If

                    End If

                Else

                    ' Under TORNERA the test is reversed: a complete submission disables both edit
                    ' menus, and any other value enables them.
                    If m_frm.EnvioCompleto = 1 Then
                        m_frm.m_oWCMEditarDatos.Enabled = False
                        If Not Me.m_frm.m_oWCMEditarTitulo Is Nothing Then
                            Me.m_frm.m_oWCMEditarTitulo.Enabled = False
                        End If
                    Else

                        'En solicitudes la opción podrá estar habilitada
                        m_frm.m_oWCMEditarDatos.Enabled = True
                        If Not Me.m_frm.m_oWCMEditarTitulo Is Nothing Then
                            Me.m_frm.m_oWCMEditarTitulo.Enabled = True
                        End If
                    End If
                End If
                ' The add/remove colegiados and encargantes menus are switched off through the
                ' same helper used for new documents in edit mode.
                DisabledMenusColegiadosEncargantes()

                ' Only the add-professional menu is checked for Nothing, and the
                ' remove-professional menu is set under the same guard.
                If Not Me.m_frm.m_oMenuAltaProfesional Is Nothing Then
                    Me.m_frm.m_oMenuAltaProfesional.Enabled = False
                    Me.m_frm.m_oMenuBajaProfesional.Enabled = False
                End If

                ' Tema CAU
                ' En un documento de tareas se podrá clonar, lo tenembos que meter a mano a golpe de DocEdit
                '
                If Not Me.m_frm.WinMenuClonarDocumento Is Nothing Then
                    ' View mode enables the cloning, incidents, structure, deletion, technical
                    ' data, economic concepts, navigation and refresh menus that edit mode
                    ' disables.
                    Me.m_frm.WinMenuClonarDocumento.Enabled = True
                End If
                Me.m_frm.WinMenuSituacionesIncidencias.Enabled = True
                Me.m_frm.WinMenuEstructuraDocumental.Enabled = True
                Me.m_frm.WinMenuDocumentoEliminar.Enabled = True

                Me.m_frm.WinMenuDatosTecnicos.Enabled = True
                m_frm.WinMenuConceptosEconomicos.Enabled = True
                m_frm.WinMenuDocumentoSiguiente.Enabled = True
                m_frm.WinMenuDocumentoAnterior.Enabled = True
                m_frm.WinMenuRefrescar.Enabled = True

                'REP87
                If TORNERA = False Then
                    ' Outside TORNERA, the states, related-documents, registry certificate, visado
                    ' and queue-removal menus are enabled again.
                    m_frm.WinMenuEditarEstadosDocumentos.Enabled = True
                    m_frm.WinMenuDocumentosRelacionados.Enabled = True
                    m_frm.WinMenuCertificadoRegistro.Enabled = True
                    m_frm.WinMenuVisar.Enabled = True
                    If Not Me.m_frm.WinMenuDocumentoEliminarDeColas Is Nothing Then
                        Me.m_frm.WinMenuDocumentoEliminarDeColas.Enabled = True
                    End If
                Else
                    'solicitudes de permiso de edición
                End If
                'End REP87

                m_frm.ButtonGuardar.Enabled = False
                ' In view mode, Save and Cancel are always off; the states saved at the start are
                ' not used here.
                m_frm.ButtonCancelar.Enabled = False

                ' The observations and complementary title boxes become read-only. After that,
                ' column 4 of the colegiados grid is set read-only under the new work model for
                ' every title except 219, and writable otherwise.
                m_frm.textBoxObservaciones.ChangeDisplayMode(DisplayModes.View)

                ' Task 4443
                m_frm.TextoBoxTituloComplementario.ChangeDisplayMode(DisplayModes.View)

                'REP 84 
                If m_bNuevoModeloTrabajos = True And m_frm.IdTituloDocumento <> 219 Then

                    'En documentos, TODOS menos el encargo se ponen los colegiados como NO seleccionables
                    m_frm.dataGridColegiadosDocumento.Binder.InternalColumns(4).StyleInfo.ReadOnly = True

                Else

                    'Del Encargo en adelante se podrán modificar los colegiados
                    m_frm.dataGridColegiadosDocumento.Binder.InternalColumns(4).StyleInfo.ReadOnly = False

                End If

            End If


            ' Para la visualización del DMCD-Estudio se sacan a la inversa
            m_frm.winDataGridEncargantesDocumento.EnableAddNew = False
            ' In either mode, neither grid offers a new-row line.
            m_frm.dataGridColegiadosDocumento.EnableAddNew = False

            ' Under TORNERA with the old work model, the trámite combo and its label are hidden,
            ' whatever display mode the edit branch gave the combo.
            If TORNERA = True And m_bNuevoModeloTrabajos = False Then
                m_frm.comboTipoTramite.Visible = False
                m_frm.labelTipoTramite.Visible = False

            End If


            ' From here on the steps run for both modes.
            ComprobarMostrarTextBoxExpedienteCodigoArchivo()

            ' Visibility by work model is decided first. The three combos below are then read-only
            ' whatever mode was requested.
            Me.OcultarMostrarTipologiasTramitacionMunicipalTipoTrabajo()
            m_frm.comboTipoTramiteMunicipal.ChangeDisplayMode(DisplayModes.View)
            m_frm.comboTipoGrupoObra.ChangeDisplayMode(DisplayModes.View)
            m_frm.ComboFaseDocumentacion.ChangeDisplayMode(DisplayModes.View)
            ' That switch shows the phase's read-only label even where the old model hides the phase;
            ' hidden again, its empty label no longer covers Tratamiento at the same place.
            If Not m_bNuevoModeloTrabajos Then m_frm.ComboFaseDocumentacion.Visible = False

            ' The technical data list is shown only outside TORNERA.
            m_frm.listViewDatosTecnicos.Visible = (Not TORNERA)

            'Cuando este visible le hacemos un refresh()
            If m_frm.labelorigen.Visible Then
                ' The origin label is repainted and recoloured only when it is visible.
                m_frm.labelorigen.Refresh()
                m_frm.labelorigen.ChangeColor()
            End If

        Catch LogEx As LogSavedException
            ' An already-logged exception is rethrown unchanged so it is not logged twice.
            Throw LogEx
        Catch ex As Exception
            ' Any other error is sent to the remote log, then replaced by LogSavedException so
            ' callers further up skip logging it again.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Oculta o Muestra el combo de la tipologia de tramitacion municipal si el tipo de trabajo es tercero
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Private Sub OcultarMostrarTipologiasTramitacionMunicipalTipoTrabajo()
        Try
            ' The old model shows the tipologia tree and the trabajo combo, and hides the
            ' municipal trámite and works group combos. BringToFront draws the trabajo combo above
            ' overlapping controls. The new model hides the tree and trabajo combo but does not
            ' change the visibility of the other two combos here.
            If Me.m_bNuevoModeloTrabajos = False Then
                m_frm.comboTipoTramiteMunicipal.Visible = False
                m_frm.comboTipoGrupoObra.Visible = False

                m_frm.treeTipologia.Visible = True
                m_frm.comboTrabajoDe.Visible = True
                m_frm.comboTrabajoDe.BringToFront()
            Else
                m_frm.treeTipologia.Visible = False
                m_frm.comboTrabajoDe.Visible = False
            End If

        Catch LogEx As LogSavedException
            Throw LogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    '******************************************************************************************************
    '******************************************************************************************************
    '                   PROCEDIMIENTOS DE LA PARTE PRIVADA DE LA CLASE
    '******************************************************************************************************
    '******************************************************************************************************
    '
    '
    '
    '******************************************************************************************************
    '* Name: PresentarCheckBoxAtributo
    '* Description: Habilita o deshabilita el CheckBoxITE según el modo de visualización del formulario,
    '*      le da el color de fondo del grid de atributos y lo trae al frente.
    ' Arguments:
    '
    '
    '******************************************************************************************************
    Private Sub PresentarCheckBoxAtributo()
        Try
            ' Both branches give the check box the attributes grid background; only Enabled
            ' differs between edit and other modes.
            If m_frm.DisplayMode = DisplayModes.Edit Then
                m_frm.CheckBoxITE.BackColor = m_frm.gridAtributos.BackColor
                m_frm.CheckBoxITE.Enabled = True

            Else
                m_frm.CheckBoxITE.BackColor = m_frm.gridAtributos.BackColor
                m_frm.CheckBoxITE.Enabled = False
            End If
            ' Bringing the check box to the front and repainting keeps it drawn over controls
            ' placed at the same spot.
            m_frm.CheckBoxITE.BringToFront()
            m_frm.CheckBoxITE.Refresh()

        Catch LogEx As LogSavedException
            Throw LogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '******************************************************************************************************
    '******************************************************************************************************
    '                   PROCEDIMIENTOS DE LA PARTE PRIVADA DE LA CLASE
    '******************************************************************************************************
    '******************************************************************************************************
    '
    '
    '
    '******************************************************************************************************
    '* Name: CompruebaFirmaSolidariaSociedades
    '* Description: Procedimiento que se ocupa de que todos los titulados de una misma sociedad tengan
    '*              activo o no el check de firma solidaria
    '* Arguments:
    '*
    '* Returns:
    '*
    '******************************************************************************************************
    Private Sub CompruebaFirmaSolidariaSociedades(ByVal iFilaSeleccionada As Int32)

        Dim i As Int32
        Dim lwinDatagrid As WinDataGrid
        Dim iFirmaSolidariaSociedad As String
        Dim sIdTitulado As String

        Try


            ' The flag is cleared while cells are rewritten and set back to True at the end. If an
            ' exception occurs first, it stays False.
            m_bLanzarEvento = False

            lwinDatagrid = m_frm.dataGridColegiadosDocumento

            ' Column 10 holds the colegiado type, column 1 the titulado id and column 5 the
            ' joint-signature flag as "1" or "0". Rows whose column 9 equals the selected titulado
            ' id are the ones updated.
            iFirmaSolidariaSociedad = lwinDatagrid(iFilaSeleccionada, 10).Text
            sIdTitulado = lwinDatagrid(iFilaSeleccionada, 1).Text

            ' The copy happens only when the selected row is a professional society, an SLP or a
            ' multidisciplinary society, and its flag is "1". Example: company 7 is checked and
            ' two rows carry 7 in column 9; both get "1", and the company row itself ends with
            ' "0".
            If (iFirmaSolidariaSociedad = ComponentesDeServidor.Constantes.TiposColegiados.SociedadProfesional Or iFirmaSolidariaSociedad = ComponentesDeServidor.Constantes.TiposColegiados.SLP Or iFirmaSolidariaSociedad = ComponentesDeServidor.Constantes.TiposColegiados.SociedadMultidisciplinar) And lwinDatagrid(iFilaSeleccionada, 5).Text = "1" Then
                For i = 1 To lwinDatagrid.Binder.RecordCount
                    If lwinDatagrid(i, 9).Text = sIdTitulado Then

                        'tenemos que dar el mismo valor (1-Checked , 0-UnChecked) al resto de COLEGIADOS de la misma sociedad
                        lwinDatagrid(i, 5).Text = lwinDatagrid(iFilaSeleccionada, 5).Text
                        ' The current cell's edit is committed after each copied value.
                        lwinDatagrid.CurrentCell.ConfirmChanges()
                    End If

                Next
                lwinDatagrid(iFilaSeleccionada, 5).Text = "0"

            End If

            lwinDatagrid = Nothing

            m_bLanzarEvento = True


        Catch LogEx As LogSavedException
            Throw LogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub CambioTitulo(ByVal iIdTipoDocumentoTitulo As Integer)

        'NO SE NECESITA CUANDO SE PUEDE CAMBIAR DE TITULO

        Dim cache As CacheBDCliente
        Dim dsTipologias As DataSet
        Dim dsTmp As DataSet
        Dim iIdTipoTrabajo As Integer
        Dim rows() As DataRow
        Dim iIdTipoTrabajoGrupo As Integer


        Try
            dsTipologias = New DataSet
            dsTmp = New DataSet
            cache = New CacheBDCliente
            ' The flag is cleared on every call, before the lookups.
            m_bNoPodemosCambiarTitulo = False

            ' The title row is looked up in the client cache by id. If no row is found, nothing
            ' else changes.
            cache.DameTabla(dsTmp, "tipos_documentos_titulos", "tipos_documentos_titulos.id_tipo_documento_Titulo = " & iIdTipoDocumentoTitulo, False)

            If dsTmp.Tables(0).Rows.Count > 0 Then
                iIdTipoTrabajo = CInt(dsTmp.Tables(0).Rows(0).Item("id_Tipo_Trabajo"))

                ' Work types are loaded in the current language, and the one matching the title's
                ' work type is searched for. Example: a title with work type 5 selects 5 in
                ' comboTrabajoDe only if a translated row with Id_Tipo_Trabajo 5 exists.
                cache.DameTablaEnIdioma(dsTipologias, "tipos_documentos_trabajos", "Id_Tipo_Trabajo", ResourcesPool.ActualLanguage)
                rows = dsTipologias.Tables("tipos_documentos_trabajos").Select("tipos_documentos_trabajos.Id_Tipo_Trabajo=" & iIdTipoTrabajo)
                If rows.GetLength(0) > 0 Then
                    iIdTipoTrabajoGrupo = rows(0).Item("Id_Tipo_Trabajo_Grupo")

                    m_frm.comboTrabajoDe.SelectedValue = iIdTipoTrabajo


                End If

            End If

        Catch LogEx As LogSavedException
            Throw LogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            ' The Finally block only releases the local references, on both success and failure.
            dsTipologias = Nothing
            dsTmp = Nothing
            cache = Nothing

        End Try


    End Sub

    Private Sub MostrarTextoGroupBoxColegiadosEncargantes()

        Try
            ' One of four resource captions is chosen. The encargo texts are used for title 219
            ' under the new work model, and the general texts otherwise. Each has a "sinagentes"
            ' variant used when the professionals grid is hidden. A trailing space is always
            ' appended.
            If m_bNuevoModeloTrabajos = True And m_frm.IdTituloDocumento = 219 Then
                If Me.m_frm.WinDataGridProfesionales.Visible = True Then
                    m_frm.GroupboxColegiadosEncargantes.text = Generic.Resources.ResourcesPool.GetString("TextColegiadosEncargantesEncargo") & " "
                Else
                    m_frm.GroupboxColegiadosEncargantes.text = Generic.Resources.ResourcesPool.GetString("TextColegiadosEncargantesEncargosinagentes") & " "
                End If
            Else

                If Me.m_frm.WinDataGridProfesionales.Visible = True Then
                    m_frm.GroupboxColegiadosEncargantes.text = Generic.Resources.ResourcesPool.GetString("TextColegiadosEncargantes") & " "
                Else
                    m_frm.GroupboxColegiadosEncargantes.text = Generic.Resources.ResourcesPool.GetString("TextColegiadosEncargantessinagentes") & " "
                End If
            End If

        Catch LogEx As LogSavedException
            Throw LogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    Private Function dSetObtenerDocumento() As DataSet
        Try
            Dim dSet As DataSet

            ' The document is fetched for the current language, using the expediente and document
            ' ids held in the class fields, and the returned dataset is passed back as is.
            dSet = m_oDocumento.DameDocumento(ResourcesPool.ActualLanguage, m_iIdExpediente, m_iIdDocumento)
            Return dSet
        Catch LogEx As LogSavedException
            Throw LogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    Private Sub ControlesModoConsultaDelegacion()

        Try
            ' Consulting mode only ever disables menus. Running this after ChangeDisplayMode
            ' overrides anything that method enabled.
            If Not Me.m_frm.WinMenuEditarEstadosDocumentos Is Nothing Then
                Me.m_frm.WinMenuEditarEstadosDocumentos.Enabled = False
            End If
            If Not Me.m_frm.WinMenuVisar Is Nothing Then
                Me.m_frm.WinMenuVisar.Enabled = False
            End If
            If Not Me.m_frm.WinMenuClonarDocumento Is Nothing Then
                Me.m_frm.WinMenuClonarDocumento.Enabled = False
            End If

            If Not Me.m_frm.WinMenuCambioFechaVisado Is Nothing Then
                Me.m_frm.WinMenuCambioFechaVisado.Enabled = False
            End If

            ' The edit-data menu is set without a Nothing check, while the edit-title menu is
            ' guarded.
            Me.m_frm.m_oWCMEditarDatos.Enabled = False
            If Not Me.m_frm.m_oWCMEditarTitulo Is Nothing Then
                Me.m_frm.m_oWCMEditarTitulo.Enabled = False
            End If

            ' REP 111
            DisabledMenusColegiadosEncargantes()
            ' The remove-professional menu is set under the same guard as the add-professional
            ' menu.
            If Not Me.m_frm.m_oMenuAltaProfesional Is Nothing Then
                Me.m_frm.m_oMenuAltaProfesional.Enabled = False
                Me.m_frm.m_oMenuBajaProfesional.Enabled = False


            End If

            ' Deletion, new ESS phase and renuncias menus are disabled unconditionally in
            ' consulting mode.
            Me.m_frm.WinMenuDocumentoEliminar.Enabled = False

            'TICKET 426
            Me.m_frm.WinMenuESSNuevaFase.Enabled = False

            'CASO 3692
            m_frm.WinMenuRenuncias.Enabled = False

            ' The queue-removal menu is handled only outside TORNERA, and only when it exists.
            If TORNERA = False Then
                'Caso 1732 - acceso con permisos de gestión con Cajita
                If Not Me.m_frm.WinMenuDocumentoEliminarDeColas Is Nothing Then
                    Me.m_frm.WinMenuDocumentoEliminarDeColas.Enabled = False
                End If
            Else

            End If

        Catch LogEx As LogSavedException
            Throw LogEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
