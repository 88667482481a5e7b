' Keeps one step of a new-document wizard consistent whenever a phase option or one of its
' checkable groups (modifications, new documentation, technical documents) changes state. Choosing
' a phase sets m_iIdFase, queries Documento for the phase's existing documents and uses the result
' to decide whether modifications are possible. That decision drives which groups are shown,
' enabled or pre-checked, and whether the two lower groups are shifted up by m_iDesplazamiento.
' The group handlers then adjust m_iIdFase again, clear dependent selections and bind the
' technical-document list from type ids cached per phase in m_oIdsTiposDocumentosCreablesPorFase.
' Every handler logs unexpected errors remotely and rethrows them as LogSavedException.
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.gestionEconomica
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.DataManager
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Security
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports System.Windows.Forms
Imports System.Drawing
Imports Generic.ServiceComponents
Imports Gui

Imports Gui.FormsC
Imports System


Partial Public Class WizardDocumentoNuevo2
    Inherits WinUserControl


    ''' <summary>
    ''' Shared by all four phase options: whichever one is currently checked picks the branch, so a
    ''' run with none checked only reloads the controls with m_iIdFase unchanged.
    ''' </summary>
    Private Sub rbt_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtProyecto.CheckedChanged, rbtDireccionObra.CheckedChanged, rbtCordinacionSS.CheckedChanged, rbtDireccionEjecucion.CheckedChanged
        Dim oDocumento As Documento = Nothing

        Try
            ' The wait cursor is restored in Finally, so it is reset even when the server query
            ' throws.
            Me.Cursor = Cursors.WaitCursor
            oDocumento = New Documento

            ' Switching phase always starts with the modifications group unchecked, so no
            ' modification state from the previous phase survives.
            grpModificaciones.Checked = False

            'Comprobar fase de proyecto
            If rbtProyecto.Checked Then
                m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.Proyecto
                ' The rows returned for the current thematic group, phase and language are kept in
                ' m_dRowDocumentosVisados; a non-empty result is the only thing that makes
                ' modifications possible for this phase.
                m_dRowDocumentosVisados = oDocumento.GetDocumentosGrupoTematicoSeleccionado(m_dSetDatos, m_dSetTipos, m_iIdGrupoTematico, m_iIdFase, True, False, True, ResourcesPool.ActualLanguage)
                m_bEsPosibleModificacion = m_dRowDocumentosVisados.Length > 0

                grpModificaciones.Visible = m_bEsPosibleModificacion
                grpNuevaDocumentacion.Visible = True
                chkListDocumentoNuevo.Visible = True
                ' The technical-documents group is shown only in the project phase; the other
                ' three phases hide it.
                grpDocumentosTecnicos.Visible = True
                chkListDocumentosTecnicos.Visible = True

                ' Both lists stay disabled until their group is checked, because the group
                ' handlers below are what re-enable them.
                chkListDocumentoNuevo.Enabled = False
                chkListDocumentosTecnicos.Enabled = False

                ' The change-type boxes are cleared so a fresh project phase carries no leftover
                ' modification type.
                chkCambiosEdif.Checked = False
                chkCambiosNonEdif.Checked = False
                chkAdicional.Checked = False

                ' m_bDesplazados records whether the two lower groups are currently moved up,
                ' which keeps the shift from stacking. For example, with m_iDesplazamiento = 40
                ' and the groups at Y = 200, having no modifiable documents moves them to 160
                ' once; later phases without documents leave them there.
                If Not m_bEsPosibleModificacion AndAlso Not m_bDesplazados Then
                    grpNuevaDocumentacion.Location = New System.Drawing.Point(grpNuevaDocumentacion.Location.X, grpNuevaDocumentacion.Location.Y - m_iDesplazamiento)
                    grpDocumentosTecnicos.Location = New System.Drawing.Point(grpDocumentosTecnicos.Location.X, grpDocumentosTecnicos.Location.Y - m_iDesplazamiento)
                    m_bDesplazados = True
                End If


                ' This is the reverse of the block above: once documents exist again, the groups
                ' return to their original Y, so the space the modifications group needs is free.
                ' Only one of the two blocks can run per call.
                If m_bEsPosibleModificacion AndAlso m_bDesplazados Then
                    grpNuevaDocumentacion.Location = New System.Drawing.Point(grpNuevaDocumentacion.Location.X, grpNuevaDocumentacion.Location.Y + m_iDesplazamiento)
                    grpDocumentosTecnicos.Location = New System.Drawing.Point(grpDocumentosTecnicos.Location.X, grpDocumentosTecnicos.Location.Y + m_iDesplazamiento)
                    m_bDesplazados = False
                End If

                grpNuevaDocumentacion.text = ResourcesPool.GetString("TextPresentaFaseProyecto")
                grpNuevaDocumentacion.Checked = False


                ' In the project phase all three groups start unchecked and new documentation
                ' stays enabled, so the user chooses freely between new and modified documents.
                grpDocumentosTecnicos.Checked = False
                grpModificaciones.Checked = False
                grpNuevaDocumentacion.enabled = True

            ElseIf rbtDireccionObra.Checked Then

                'Comprobar fase de direccion de obra
                m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.Direccion
                m_dRowDocumentosVisados = oDocumento.GetDocumentosGrupoTematicoSeleccionado(m_dSetDatos, m_dSetTipos, m_iIdGrupoTematico, m_iIdFase, True, False, True, ResourcesPool.ActualLanguage)
                m_bEsPosibleModificacion = m_dRowDocumentosVisados.Length > 0

                grpModificaciones.Visible = m_bEsPosibleModificacion
                grpNuevaDocumentacion.Visible = True
                chkListDocumentoNuevo.Visible = True
                ' The technical documents are hidden here even though they were shown for the
                ' project phase, so switching phases back and forth toggles them.
                grpDocumentosTecnicos.Visible = False
                chkListDocumentosTecnicos.Visible = False


                If Not m_bEsPosibleModificacion AndAlso Not m_bDesplazados Then
                    grpNuevaDocumentacion.Location = New System.Drawing.Point(grpNuevaDocumentacion.Location.X, grpNuevaDocumentacion.Location.Y - m_iDesplazamiento)
                    grpDocumentosTecnicos.Location = New System.Drawing.Point(grpDocumentosTecnicos.Location.X, grpDocumentosTecnicos.Location.Y - m_iDesplazamiento)
                    m_bDesplazados = True
                End If

                If m_bEsPosibleModificacion AndAlso m_bDesplazados Then
                    grpNuevaDocumentacion.Location = New System.Drawing.Point(grpNuevaDocumentacion.Location.X, grpNuevaDocumentacion.Location.Y + m_iDesplazamiento)
                    grpDocumentosTecnicos.Location = New System.Drawing.Point(grpDocumentosTecnicos.Location.X, grpDocumentosTecnicos.Location.Y + m_iDesplazamiento)
                    m_bDesplazados = False
                End If

                grpNuevaDocumentacion.text = ResourcesPool.GetString("TextPresentaFaseDireccionObra")

                ' When no existing documents can be modified, new documentation is the only
                ' choice, so it is forced on and locked; otherwise it is left unchecked for the
                ' user.
                If Not m_bEsPosibleModificacion Then
                    grpNuevaDocumentacion.Checked = True
                    grpNuevaDocumentacion.enabled = False
                Else
                    grpNuevaDocumentacion.enabled = True
                    grpNuevaDocumentacion.Checked = False
                    grpModificaciones.Checked = False
                End If

            ElseIf rbtDireccionEjecucion.Checked Then

                'Comprobar fase de direccion de ejecucion
                m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.Ejecucion
                m_dRowDocumentosVisados = oDocumento.GetDocumentosGrupoTematicoSeleccionado(m_dSetDatos, m_dSetTipos, m_iIdGrupoTematico, m_iIdFase, True, False, True, ResourcesPool.ActualLanguage)
                m_bEsPosibleModificacion = m_dRowDocumentosVisados.Length > 0

                grpModificaciones.Visible = m_bEsPosibleModificacion
                grpNuevaDocumentacion.Visible = True
                chkListDocumentoNuevo.Visible = True
                grpDocumentosTecnicos.Visible = False
                chkListDocumentosTecnicos.Visible = False

                If Not m_bEsPosibleModificacion AndAlso Not m_bDesplazados Then
                    grpNuevaDocumentacion.Location = New System.Drawing.Point(grpNuevaDocumentacion.Location.X, grpNuevaDocumentacion.Location.Y - m_iDesplazamiento)
                    grpDocumentosTecnicos.Location = New System.Drawing.Point(grpDocumentosTecnicos.Location.X, grpDocumentosTecnicos.Location.Y - m_iDesplazamiento)
                    m_bDesplazados = True
                End If

                If m_bEsPosibleModificacion AndAlso m_bDesplazados Then
                    grpNuevaDocumentacion.Location = New System.Drawing.Point(grpNuevaDocumentacion.Location.X, grpNuevaDocumentacion.Location.Y + m_iDesplazamiento)
                    grpDocumentosTecnicos.Location = New System.Drawing.Point(grpDocumentosTecnicos.Location.X, grpDocumentosTecnicos.Location.Y + m_iDesplazamiento)
                    m_bDesplazados = False
                End If

                grpNuevaDocumentacion.text = ResourcesPool.GetString("TextPresentaFaseDireccionEjecucion")
                ' Same rule as in the construction direction phase: without modifiable documents,
                ' new documentation is checked and cannot be turned off.
                If Not m_bEsPosibleModificacion Then
                    grpNuevaDocumentacion.Checked = True
                    grpNuevaDocumentacion.enabled = False
                Else
                    grpNuevaDocumentacion.enabled = True
                    grpNuevaDocumentacion.Checked = False
                    grpModificaciones.Checked = False
                End If

            ElseIf rbtCordinacionSS.Checked Then

                'Comprobar fase de coordinacion de seguridad y salud
                m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.COORDINACIONSS
                m_dRowDocumentosVisados = oDocumento.GetDocumentosGrupoTematicoSeleccionado(m_dSetDatos, m_dSetTipos, m_iIdGrupoTematico, m_iIdFase, True, False, True, ResourcesPool.ActualLanguage)
                m_bEsPosibleModificacion = m_dRowDocumentosVisados.Length > 0

                grpModificaciones.Visible = m_bEsPosibleModificacion
                grpNuevaDocumentacion.Visible = True
                chkListDocumentoNuevo.Visible = True
                grpDocumentosTecnicos.Visible = False
                chkListDocumentosTecnicos.Visible = False

                If Not m_bEsPosibleModificacion AndAlso Not m_bDesplazados Then
                    grpNuevaDocumentacion.Location = New System.Drawing.Point(grpNuevaDocumentacion.Location.X, grpNuevaDocumentacion.Location.Y - m_iDesplazamiento)
                    grpDocumentosTecnicos.Location = New System.Drawing.Point(grpDocumentosTecnicos.Location.X, grpDocumentosTecnicos.Location.Y - m_iDesplazamiento)
                    m_bDesplazados = True
                End If

                If m_bEsPosibleModificacion AndAlso m_bDesplazados Then
                    grpNuevaDocumentacion.Location = New System.Drawing.Point(grpNuevaDocumentacion.Location.X, grpNuevaDocumentacion.Location.Y + m_iDesplazamiento)
                    grpDocumentosTecnicos.Location = New System.Drawing.Point(grpDocumentosTecnicos.Location.X, grpDocumentosTecnicos.Location.Y + m_iDesplazamiento)
                    m_bDesplazados = False
                End If

                grpNuevaDocumentacion.text = ResourcesPool.GetString("TextPresentaFaseCoordinacionSS")

                ' Same forced choice as the other non-project phases.
                If Not m_bEsPosibleModificacion Then
                    grpNuevaDocumentacion.Checked = True
                    grpNuevaDocumentacion.enabled = False
                Else
                    grpNuevaDocumentacion.enabled = True
                    grpNuevaDocumentacion.Checked = False
                    grpModificaciones.Checked = False
                End If


            End If

            ' Runs after every branch, so the controls are reloaded with the new m_iIdFase and the
            ' group states set above.
            Me.CargarControles()
        Catch ex As LogSavedException
            ' An already-logged exception is passed on as is, so it is not written to the remote
            ' log a second time.
            Throw ex
        Catch ex As System.Exception
            ' Any other error is logged remotely and replaced by LogSavedException, so callers up
            ' the chain see one already-logged type.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.Cursor = Cursors.Default
            If Not oDocumento Is Nothing Then
                oDocumento = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Choosing building changes clears both modification-type options and the non-building box, so
    ''' at most one change category is set.
    ''' </summary>
    Private Sub chkCambiosEdif_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCambiosEdif.CheckedChanged
        Try
            If chkCambiosEdif.Checked Then
                rbtModificacionesSustanciales.Checked = False
                rbtModificacionesNoSustanciales.Checked = False
                chkCambiosNonEdif.Checked = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the handler above, checking non-building changes only clears the building box and
    ''' leaves the modification-type options as they are.
    ''' </summary>
    Private Sub chkCambiosNonEdif_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCambiosNonEdif.CheckedChanged
        Try
            If chkCambiosNonEdif.Checked Then
                chkCambiosEdif.Checked = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Checking validates the new-document selection and prepares the technical list for a
    ''' modification. Unchecking resets the change options and restores the plain technical-document
    ''' list.
    ''' </summary>
    Private Sub chkModificaciones_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpModificaciones.CheckedChanged
        Try

            If grpModificaciones.Checked Then

                ' The compatibility check runs only when new documentation is checked, at least
                ' one new item is checked and a document is selected in the combo; it uses the
                ' first checked index.
                If grpNuevaDocumentacion.Checked AndAlso chkListDocumentoNuevo.CheckedItems.Count > 0 AndAlso cmbDocumentos.SelectedValue > -1 Then
                    If Not ComprobarCompatibilidadDocumentosSeleccionados(chkListDocumentoNuevo.CheckedIndices(0)) Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionNoValida"))
                        ' The group is unchecked again before leaving, so a rejected selection
                        ' never stays in modification mode.
                        grpModificaciones.Checked = False
                        Exit Sub
                    End If
                End If

                ' Only thematic group 1 keeps new documentation available alongside a
                ' modification; for every other group it is unchecked and hidden.
                If m_iIdGrupoTematico <> 1 Then
                    grpNuevaDocumentacion.Checked = False
                    grpNuevaDocumentacion.Visible = False
                End If

                If rbtProyecto.Checked Then
                    Me.CargarListaDocumentosTecnicos()
                    If grpNuevaDocumentacion.Checked Then
                        ' The technical group title is the resource text followed by the name of
                        ' the document it belongs to: the new-document list text when new
                        ' documentation is checked, otherwise the combo text.
                        grpDocumentosTecnicos.text = ResourcesPool.GetString("TextAñadirDocumentacionTecnica") & chkListDocumentoNuevo.Text
                    Else
                        grpDocumentosTecnicos.text = ResourcesPool.GetString("TextAñadirDocumentacionTecnica") & cmbDocumentos.Text
                    End If
                End If

            Else
                grpNuevaDocumentacion.Visible = True
                grpNuevaDocumentacion.Checked = False
                chkCambiosEdif.Checked = False
                chkCambiosNonEdif.Checked = False
                chkAdicional.Checked = False
                rbtModificacionesSustanciales.Checked = False
                rbtModificacionesNoSustanciales.Checked = False

                ' The technical-document list is rebuilt only for thematic groups 1 and 2 in the
                ' project phase.
                If (m_iIdGrupoTematico = 1 OrElse m_iIdGrupoTematico = 2) AndAlso rbtProyecto.Checked Then

                    grpDocumentosTecnicos.text = ResourcesPool.GetString("TextPresentaDocumentoTecnico")
                    grpDocumentosTecnicos.Checked = False
                    grpDocumentosTecnicos.Visible = True
                    chkListDocumentosTecnicos.Visible = True
                    chkListDocumentosTecnicos.Enabled = False


                    Dim p_oIdsTiposDocumentosTecnicosCreables As ArrayList

                    ' The creatable technical types are fetched from the server only on first need
                    ' and stored under the technical-documents phase; a call that returns Nothing
                    ' is not cached and will be repeated.
                    If Not m_oIdsTiposDocumentosCreablesPorFase(ComponentesDeServidor.Constantes.tiposFases.DocumentosTecnicos) Is Nothing Then
                        p_oIdsTiposDocumentosTecnicosCreables = m_oIdsTiposDocumentosCreablesPorFase(ComponentesDeServidor.Constantes.tiposFases.DocumentosTecnicos)
                    Else
                        Dim p_oDocumento As New Documento
                        p_oIdsTiposDocumentosTecnicosCreables = p_oDocumento.GetTiposDocumentosCreables(m_iIdExpediente, m_iIdGrupoTematico, ComponentesDeServidor.Constantes.tiposFases.DocumentosTecnicos, ResourcesPool.ActualLanguage, "", Nothing, Nothing)
                        m_oIdsTiposDocumentosCreablesPorFase(ComponentesDeServidor.Constantes.tiposFases.DocumentosTecnicos) = p_oIdsTiposDocumentosTecnicosCreables
                    End If

                    Dim cadenaTiposDocTecnicos As String
                    cadenaTiposDocTecnicos = "("

                    ' The empty case is skipped because "(" holds no comma: LastIndexOf would
                    ' return -1 and Substring(0, -1) would throw.
                    If Not p_oIdsTiposDocumentosTecnicosCreables Is Nothing AndAlso p_oIdsTiposDocumentosTecnicosCreables.Count > 0 Then

                        For Each p_iIdTipo As Integer In p_oIdsTiposDocumentosTecnicosCreables
                            cadenaTiposDocTecnicos = cadenaTiposDocTecnicos & p_iIdTipo & ","
                        Next

                        ' This cuts the trailing comma and closes the list. For ids 3, 7 and 9 the
                        ' loop yields "(3,7,9," and this line yields "(3,7,9)", which is passed to
                        ' BindListBoxDocumentosTecnicos.
                        cadenaTiposDocTecnicos = cadenaTiposDocTecnicos.Substring(0, cadenaTiposDocTecnicos.LastIndexOf(",")) & ")"

                        Me.BindListBoxDocumentosTecnicos(cadenaTiposDocTecnicos)
                    End If

                End If

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Every toggle clears the source version (-1) and sets the reset restriction to the copy value
    ''' before either branch runs.
    ''' </summary>
    Private Sub chkNuevaDocumentacion_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpNuevaDocumentacion.CheckedChanged
        Dim oDocumento As Documento = Nothing
        Try
            m_iIdVersionProcedencia = -1
            m_iTipoReset.Variable = ComponentesDeServidor.Constantes.tiposRestriccionesReset.ChBCopia

            If grpNuevaDocumentacion.Checked Then

                chkListDocumentoNuevo.Enabled = True

                ' When new documentation is chosen, all technical-document state is dropped: the
                ' selected type ids, the list contents and the group.
                m_iIdTipoDocumentoTecnicoSeleccionado.Clear()
                ' DataSource is cleared first because a bound list's Items cannot be modified
                ' while DataSource is set.
                chkListDocumentosTecnicos.DataSource = Nothing
                chkListDocumentosTecnicos.Items.Clear()
                grpDocumentosTecnicos.Checked = False
                grpDocumentosTecnicos.Visible = False
                chkListDocumentosTecnicos.Visible = False
            Else

                chkListDocumentoNuevo.Enabled = False
                ' -1 marks that no new document type is selected any more.
                m_iIdTipoDocumentoTituloSeleccionado = -1

                ' The inner test reduces to "modifications checked and
                ' m_iIdDocumentoSeleccionadoModificar > 0". Only in that case does the Else branch
                ' load the technical documents of the document being modified; otherwise the plain
                ' list is rebuilt.
                If Not (grpModificaciones.Checked AndAlso (m_iIdDocumentoSeleccionadoModificar > 0 OrElse Not grpModificaciones.Checked)) Then

                    If (m_iIdGrupoTematico = 1 OrElse m_iIdGrupoTematico = 2) AndAlso rbtProyecto.Checked Then

                        grpDocumentosTecnicos.text = ResourcesPool.GetString("TextPresentaDocumentoTecnico")
                        grpDocumentosTecnicos.Checked = False
                        grpDocumentosTecnicos.Visible = True
                        chkListDocumentosTecnicos.Visible = True
                        chkListDocumentosTecnicos.Enabled = False

                        Dim p_oIdsTiposDocumentosTecnicosCreables As ArrayList

                        ' The same per-phase cache as in the modifications handler, so whichever
                        ' handler runs first fills it.
                        If Not m_oIdsTiposDocumentosCreablesPorFase(ComponentesDeServidor.Constantes.tiposFases.DocumentosTecnicos) Is Nothing Then
                            p_oIdsTiposDocumentosTecnicosCreables = m_oIdsTiposDocumentosCreablesPorFase(ComponentesDeServidor.Constantes.tiposFases.DocumentosTecnicos)
                        Else
                            oDocumento = New Documento
                            p_oIdsTiposDocumentosTecnicosCreables = oDocumento.GetTiposDocumentosCreables(m_iIdExpediente, m_iIdGrupoTematico, ComponentesDeServidor.Constantes.tiposFases.DocumentosTecnicos, ResourcesPool.ActualLanguage, "", Nothing, Nothing)
                            m_oIdsTiposDocumentosCreablesPorFase(ComponentesDeServidor.Constantes.tiposFases.DocumentosTecnicos) = p_oIdsTiposDocumentosTecnicosCreables
                        End If

                        Dim cadenaTiposDocTecnicos As String
                        cadenaTiposDocTecnicos = "("

                        If Not p_oIdsTiposDocumentosTecnicosCreables Is Nothing AndAlso p_oIdsTiposDocumentosTecnicosCreables.Count > 0 Then

                            For Each p_iIdTipo As Integer In p_oIdsTiposDocumentosTecnicosCreables
                                cadenaTiposDocTecnicos = cadenaTiposDocTecnicos & p_iIdTipo & ","
                            Next

                            ' The same trimming as above: for ids 4 and 5 the text "(4,5," becomes
                            ' "(4,5)".
                            cadenaTiposDocTecnicos = cadenaTiposDocTecnicos.Substring(0, cadenaTiposDocTecnicos.LastIndexOf(",")) & ")"

                            Me.BindListBoxDocumentosTecnicos(cadenaTiposDocTecnicos)
                        End If

                    End If

                Else
                    Me.CargarListaDocumentosTecnicos()
                    grpDocumentosTecnicos.text = ResourcesPool.GetString("TextAñadirDocumentacionTecnica") & cmbDocumentos.Text
                End If

                ' The ItemCheck handler is detached while items are unchecked programmatically, so
                ' chkListDocumentoNuevo_ItemCheck does not run for each item; it is reattached
                ' right after.
                RemoveHandler chkListDocumentoNuevo.ItemCheck, AddressOf chkListDocumentoNuevo_ItemCheck
                For Each p_iIndice As Integer In chkListDocumentoNuevo.CheckedIndices
                    chkListDocumentoNuevo.SetItemCheckState(p_iIndice, CheckState.Unchecked)
                Next
                AddHandler chkListDocumentoNuevo.ItemCheck, AddressOf chkListDocumentoNuevo_ItemCheck
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not oDocumento Is Nothing Then
                oDocumento = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets m_iIdFase from the technical-documents choice, and when it is unchecked, clears its
    ''' checked items and m_iIdTipoDocumentoTecnicoSeleccionado.
    ''' </summary>
    Private Sub chkDocumentosTecnicos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpDocumentosTecnicos.CheckedChanged
        Try

            If grpDocumentosTecnicos.Checked Then

                chkListDocumentosTecnicos.Enabled = True

                ' Technical documents added together with new documentation stay in the project
                ' phase; on their own they use the technical-documents phase.
                If grpNuevaDocumentacion.Checked Then
                    m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.Proyecto
                Else
                    m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.DocumentosTecnicos
                End If


            Else

                chkListDocumentosTecnicos.Enabled = False
                ' Project is the default for unchecking; thematic groups 3 to 6 override it below
                ' with their own project phase, and any other group keeps the default.
                m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.Proyecto

                Select Case m_iIdGrupoTematico
                    Case 3
                        m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.ReformadoProyecto
                    Case 4
                        m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.EstructurasProyecto
                    Case 5
                        m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.InstalacionesProyecto
                    Case 6
                        m_iIdFase = ComponentesDeServidor.Constantes.tiposFases.UrbanizacionProyecto
                End Select

                ' Detaching the handler keeps chkListDocumentosTecnicos_ItemCheck from running for
                ' each programmatic uncheck.
                RemoveHandler chkListDocumentosTecnicos.ItemCheck, AddressOf chkListDocumentosTecnicos_ItemCheck
                For Each p_iIndice As Integer In chkListDocumentosTecnicos.CheckedIndices
                    chkListDocumentosTecnicos.SetItemCheckState(p_iIndice, CheckState.Unchecked)
                Next
                AddHandler chkListDocumentosTecnicos.ItemCheck, AddressOf chkListDocumentosTecnicos_ItemCheck
                ' This is cleared after the loop, so no selected technical type survives once the
                ' group is turned off.
                m_iIdTipoDocumentoTecnicoSeleccionado.Clear()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
