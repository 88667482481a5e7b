' Handles the wizard step where the user picks one title document and, optionally, technical
' documents. It also resolves the document chosen for modification and opens contextual help
' pages. The two checked-list ItemCheck handlers share several fields: the selected title type,
' the list of technical type ids, the version-origin code and m_iTipoReset. Each list handler
' detaches itself while it changes check states, because SetItemCheckState raises ItemCheck again.
' A confirmed reset kind is written to m_iTipoReset, whose setter event refreshes the warning
' label.
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports Generic.DataManager
Imports Generic.UtilityForms
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports System.Text
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.EvlaRex.Seguridad


Partial Public Class WizardDocumentoNuevo2
    Inherits Gui.Forms.WinUserControl

#Region " Declaraciones "

    ''' <summary>
    ''' Values match the Tag of each help picture box, which PicAyuda_MouseClick reads with CInt;
    ''' Fases is 1, so the rest run 2 to 5.
    ''' </summary>
    Private Enum IconosAyuda
        Fases = 1
        Modificaciones
        DocNueva
        DocTecnicos
        OtrosTramites
    End Enum

#End Region

#Region " Eventos controles formularios "

    ''' <summary>
    ''' Keeps the title list to a single checked item and asks for confirmation through
    ''' MostrarMensaje before accepting a check. Because ItemCheck fires before the state changes,
    ''' the handler vetoes a check by setting e.NewValue to Unchecked.
    ''' </summary>
    Private Sub chkListDocumentoNuevo_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkListDocumentoNuevo.ItemCheck
        Try
            ' Detached because the SetItemCheckState calls below would re-enter this handler; both
            ' normal exits attach it again.
            RemoveHandler chkListDocumentoNuevo.ItemCheck, AddressOf chkListDocumentoNuevo_ItemCheck
            Dim iIndice As Integer
            Dim genReset As ComponentesDeServidor.Constantes.tiposRestriccionesReset

            ' Unchecking everything first leaves at most one checked title; the item being changed
            ' still receives e.NewValue once the handler returns.
            For Each iIndice In chkListDocumentoNuevo.CheckedIndices
                chkListDocumentoNuevo.SetItemCheckState(iIndice, CheckState.Unchecked)
            Next

            ' Compatibility is checked only in modifications mode with a document chosen and only
            ' when checking; on failure the check is vetoed and all title and technical state is
            ' cleared.
            If grpModificaciones.Checked And cmbDocumentos.SelectedIndex > -1 AndAlso e.NewValue = CheckState.Checked Then
                If Not ComprobarCompatibilidadDocumentosSeleccionados(e.Index) Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionNoValida"))
                    e.NewValue = CheckState.Unchecked
                    m_iIdTipoDocumentoTituloSeleccionado = -1
                    m_iIdVersionProcedencia = -1
                    m_iTipoReset.Variable = ComponentesDeServidor.Constantes.tiposRestriccionesReset.NoReset
                    chkListDocumentosTecnicos.DataSource = Nothing
                    chkListDocumentosTecnicos.Items.Clear()
                    m_iIdTipoDocumentoTecnicoSeleccionado.Clear()
                    Me.grpDocumentosTecnicos.Checked = False
                    Me.grpDocumentosTecnicos.Visible = False
                    chkListDocumentosTecnicos.Visible = False
                    AddHandler chkListDocumentoNuevo.ItemCheck, AddressOf chkListDocumentoNuevo_ItemCheck
                    Exit Sub
                End If
            End If
            ' -1 is the default origin; a confirmed full reset turns it into -2 and a partial one
            ' into -3.
            m_iIdVersionProcedencia = -1

            ' Assigning through the property raises VariableChanged, so the warning label is
            ' cleared here even if the value was already NoReset.
            m_iTipoReset.Variable = ComponentesDeServidor.Constantes.tiposRestriccionesReset.NoReset

            If e.NewValue = CheckState.Checked Then
                m_iIdTipoDocumentoTituloSeleccionado = chkListDocumentoNuevo.Items(e.Index)("Id_Tipo_Documento_Titulo")
                chkListDocumentoNuevo.Refresh()
                ' genReset is passed to MostrarMensaje and read after the call to choose the reset
                ' kind; for example, OK with resetParcial stores resetParcial, shows "Reset
                ' parcial" and sets the origin to -3.
                If Me.MostrarMensaje(m_iIdTipoDocumentoTituloSeleccionado, genReset) = Windows.Forms.DialogResult.OK Then
                    chkListDocumentoNuevo.SetItemCheckState(e.Index, CheckState.Checked)

                    m_iTipoReset.Variable = genReset
                    Select Case genReset
                        Case ComponentesDeServidor.Constantes.tiposRestriccionesReset.resetCompleto
                            m_iIdVersionProcedencia = -2
                        Case ComponentesDeServidor.Constantes.tiposRestriccionesReset.resetParcial
                            m_iIdVersionProcedencia = -3
                    End Select

                    ' The technical list is loaded only in project mode, and its group caption is
                    ' the resource text followed by the list's current text.
                    If rbtProyecto.Checked Then
                        CargarListaDocumentosTecnicos()
                        Me.grpDocumentosTecnicos.text = ResourcesPool.GetString("TextAñadirDocumentacionTecnica") & chkListDocumentoNuevo.Text
                    End If
                Else
                    ' A cancelled dialog vetoes the check and clears the title selection.
                    e.NewValue = CheckState.Unchecked
                    m_iIdTipoDocumentoTituloSeleccionado = -1
                End If
            Else
                ' Unchecking the title empties and hides the technical documents, since they
                ' depend on it.
                chkListDocumentoNuevo.SetItemCheckState(e.Index, CheckState.Unchecked)
                m_iIdTipoDocumentoTituloSeleccionado = -1
                m_iTipoReset.Variable = ComponentesDeServidor.Constantes.tiposRestriccionesReset.NoReset
                chkListDocumentosTecnicos.DataSource = Nothing
                chkListDocumentosTecnicos.Items.Clear()
                m_iIdTipoDocumentoTecnicoSeleccionado.Clear()
                Me.grpDocumentosTecnicos.Checked = False
                Me.grpDocumentosTecnicos.Visible = False
                chkListDocumentosTecnicos.Visible = False
            End If
            AddHandler chkListDocumentoNuevo.ItemCheck, AddressOf chkListDocumentoNuevo_ItemCheck
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Maintains m_iIdTipoDocumentoTecnicoSeleccionado as the set of checked technical type ids. In
    ''' some modes it keeps type ids 14 and 16 mutually exclusive; in the others it asks for
    ''' confirmation.
    ''' </summary>
    Private Sub chkListDocumentosTecnicos_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkListDocumentosTecnicos.ItemCheck
        Try
            RemoveHandler chkListDocumentosTecnicos.ItemCheck, AddressOf chkListDocumentosTecnicos_ItemCheck

            ' Without a chosen title and without an existing document being modified, all other
            ' technical checks are dropped; only the item now changing can end up checked.
            If m_iIdTipoDocumentoTituloSeleccionado <= 0 AndAlso Not (m_iIdDocumentoSeleccionadoModificar > 0 AndAlso grpModificaciones.Checked) Then
                Dim iIndice As Integer
                For Each iIndice In chkListDocumentosTecnicos.CheckedIndices
                    chkListDocumentosTecnicos.SetItemCheckState(iIndice, CheckState.Unchecked)
                Next
                m_iIdTipoDocumentoTecnicoSeleccionado.Clear()
            End If

            Dim bSeleccionadoAlProyectoCheckeadoPropuesta As Boolean = False
            Dim iIndice1 As Integer

            ' Exclusion applies in new-documentation mode or in modifications mode with a document
            ' chosen. It runs on both checking and unchecking of type 14 or 16 and stops at the
            ' first matching item.
            If grpNuevaDocumentacion.Checked OrElse (grpModificaciones.Checked AndAlso Not cmbDocumentos.SelectedIndex = -1) Then
                If chkListDocumentosTecnicos.Items(e.Index)("Id_Tipo_Documento_Titulo") = 14 Then

                    'Si lo que estamos checkando ahora es Estudio de Identificación, deschequeamos Documento Propuesta
                    'En caso de que esté checkeado.
                    For iIndice1 = 0 To chkListDocumentosTecnicos.Items.Count - 1
                        If chkListDocumentosTecnicos.Items(iIndice1)("Id_Tipo_Documento_Titulo") = 16 Then
                            chkListDocumentosTecnicos.SetItemCheckState(iIndice1, CheckState.Unchecked)
                            m_iIdTipoDocumentoTecnicoSeleccionado.Remove(chkListDocumentosTecnicos.Items(iIndice1)("Id_Tipo_Documento_Titulo"))
                            Exit For
                        End If
                    Next
                End If
                If chkListDocumentosTecnicos.Items(e.Index)("Id_Tipo_Documento_Titulo") = 16 Then
                    'Si lo que estamos checkando ahora es Propuesta de Actuados, deschequeamos Estudio Identificación
                    'En caso de que esté checkeado.
                    For iIndice1 = 0 To chkListDocumentosTecnicos.Items.Count - 1
                        If chkListDocumentosTecnicos.Items(iIndice1)("Id_Tipo_Documento_Titulo") = 14 Then
                            chkListDocumentosTecnicos.SetItemCheckState(iIndice1, CheckState.Unchecked)
                            m_iIdTipoDocumentoTecnicoSeleccionado.Remove(chkListDocumentosTecnicos.Items(iIndice1)("Id_Tipo_Documento_Titulo"))
                            Exit For
                        End If
                    Next
                End If
            End If

            ' This is the complement of the exclusion condition above. Only there does checking a
            ' technical document need confirmation, and a confirmed reset is recorded as in the
            ' title handler.
            If Not grpNuevaDocumentacion.Checked AndAlso Not (grpModificaciones.Checked AndAlso (Not cmbDocumentos.SelectedIndex = -1)) AndAlso e.NewValue = CheckState.Checked Then
                Dim genReset As ComponentesDeServidor.Constantes.tiposRestriccionesReset

                If Me.MostrarMensaje(chkListDocumentosTecnicos.Items(e.Index)("Id_Tipo_Documento_Titulo"), genReset) = Windows.Forms.DialogResult.OK Then
                    chkListDocumentosTecnicos.SetItemCheckState(e.Index, CheckState.Checked)

                    m_iTipoReset.Variable = genReset
                    Select Case genReset
                        Case ComponentesDeServidor.Constantes.tiposRestriccionesReset.resetCompleto
                            m_iIdVersionProcedencia = -2
                        Case ComponentesDeServidor.Constantes.tiposRestriccionesReset.resetParcial
                            m_iIdVersionProcedencia = -3
                    End Select

                Else
                    e.NewValue = CheckState.Unchecked
                End If
            End If

            ' Contains guards keep the id list free of duplicates and keep Remove from failing
            ' silently on absent ids.
            If e.NewValue = CheckState.Checked Then
                If Not m_iIdTipoDocumentoTecnicoSeleccionado.Contains(chkListDocumentosTecnicos.Items(e.Index)("Id_Tipo_Documento_Titulo")) Then
                    m_iIdTipoDocumentoTecnicoSeleccionado.Add(chkListDocumentosTecnicos.Items(e.Index)("Id_Tipo_Documento_Titulo"))
                End If
            Else
                If m_iIdTipoDocumentoTecnicoSeleccionado.Contains(chkListDocumentosTecnicos.Items(e.Index)("Id_Tipo_Documento_Titulo")) Then
                    m_iIdTipoDocumentoTecnicoSeleccionado.Remove(chkListDocumentosTecnicos.Items(e.Index)("Id_Tipo_Documento_Titulo"))
                End If
            End If
            AddHandler chkListDocumentosTecnicos.ItemCheck, AddressOf chkListDocumentosTecnicos_ItemCheck
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Validates the chosen document against the checked title in new-documentation mode. It then
    ''' copies the type, case and document ids of the chosen workflow object into the selection
    ''' fields.
    ''' </summary>
    Private Sub cmbDocumentos_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDocumentos.SelectedIndexChanged
        Try
            If grpNuevaDocumentacion.Checked Then
                If chkListDocumentoNuevo.CheckedItems.Count > 0 Then
                    If cmbDocumentos.SelectedValue > -1 Then
                        ' Only the first checked title index is checked, which is enough because
                        ' the title handler allows one checked item.
                        If Not ComprobarCompatibilidadDocumentosSeleccionados(chkListDocumentoNuevo.CheckedIndices(0)) Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextSeleccionNoValida"))
                            ' Reverting the combo to -1 cancels an incompatible choice before any
                            ' id is copied.
                            cmbDocumentos.SelectedValue = -1
                            Exit Sub
                        End If
                    End If
                End If
            End If
            ' The id is placed straight into a DataTable.Select filter expression, and the first
            ' matching row supplies every field.
            Dim iIdObjetoWorkflow As Integer = CInt(cmbDocumentos.SelectedValue)
            ' The case file's own documents are searched first, then its antecedent documents. If
            ' neither table has the id, the three selected-document fields are reset to -1.
            If m_dSetDatos.Tables("Documentos_Expediente").Select("Id_Objeto_Unico_Workflow = " & iIdObjetoWorkflow).Length > 0 Then
                ' This holds the document's type id, not its document id; the technical handler
                ' tests it against zero to allow checks while modifying.
                m_iIdDocumentoSeleccionadoModificar = m_dSetDatos.Tables("Documentos_Expediente").Select("Id_Objeto_Unico_Workflow = " & iIdObjetoWorkflow)(0).Item("Id_Tipo_Documento_Titulo")
                m_iIdExpedienteSeleccionado = m_dSetDatos.Tables("Documentos_Expediente").Select("Id_Objeto_Unico_Workflow = " & iIdObjetoWorkflow)(0).Item("Id_Expediente")
                m_iIdDocumentoSeleccionado = m_dSetDatos.Tables("Documentos_Expediente").Select("Id_Objeto_Unico_Workflow = " & iIdObjetoWorkflow)(0).Item("Id_Documento")
            ElseIf m_dSetDatos.Tables("Documentos_Expediente_Antecedente").Select("Id_Objeto_Unico_Workflow = " & iIdObjetoWorkflow).Length > 0 Then
                m_iIdDocumentoSeleccionadoModificar = m_dSetDatos.Tables("Documentos_Expediente_Antecedente").Select("Id_Objeto_Unico_Workflow = " & iIdObjetoWorkflow)(0).Item("Id_Tipo_Documento_Titulo")
                m_iIdExpedienteSeleccionado = m_dSetDatos.Tables("Documentos_Expediente_Antecedente").Select("Id_Objeto_Unico_Workflow = " & iIdObjetoWorkflow)(0).Item("Id_Expediente")
                m_iIdDocumentoSeleccionado = m_dSetDatos.Tables("Documentos_Expediente_Antecedente").Select("Id_Objeto_Unico_Workflow = " & iIdObjetoWorkflow)(0).Item("Id_Documento")
            Else
                m_iIdDocumentoSeleccionadoModificar = -1
                m_iIdExpedienteSeleccionado = -1
                m_iIdDocumentoSeleccionado = -1
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Runs on every assignment to m_iTipoReset.Variable, because its setter raises the event
    ''' unconditionally; values other than the three listed leave the label unchanged.
    ''' </summary>
    Private Sub TipoReset_VariableChanged(ByVal NewValue As Integer) Handles m_iTipoReset.VariableChanged
        Try
            Select Case m_iTipoReset.Variable
                Case ComponentesDeServidor.Constantes.tiposRestriccionesReset.NoReset
                    Me.labelAviso.Text = ""
                Case ComponentesDeServidor.Constantes.tiposRestriccionesReset.resetCompleto
                    Me.labelAviso.Text = "Reset completo"
                Case ComponentesDeServidor.Constantes.tiposRestriccionesReset.resetParcial
                    Me.labelAviso.Text = "Reset parcial"
            End Select

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub


    ''' <summary>
    ''' Opens a help page for the icon clicked in any of four groups; sender is the picture box, and
    ''' its Tag picks the help section.
    ''' </summary>
    Private Sub PicAyuda_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpDocumentacion.PicMouseClick, grpModificaciones.PicMouseClick, grpNuevaDocumentacion.PicMouseClick, grpDocumentosTecnicos.PicMouseClick
        Dim oArquitecto As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Try


            Dim strCodigoExpediente As String
            Dim iIdExpediente As Integer
            Dim iIdEntidadUsuario As Integer
            Dim strNameFormulario As String = Me.Name
            Dim IdArquitectoActual As Integer
            Dim strSeccion As String


            'Datos fijos que debemos enviar a la URL para su correcto tratamiento
            strCodigoExpediente = CStr(m_dSetDatos.Tables("Expediente").Rows(0).Item("Expediente_Codigo"))
            ' Reads the first row of the Expediente table; an empty table throws, and the error is
            ' logged and rethrown as LogSavedException.
            iIdExpediente = CInt(m_dSetDatos.Tables("Expediente").Rows(0).Item("Id_Expediente"))
            iIdEntidadUsuario = CInt(EstadoDeUsuario.IdEntidadUsuario)
            oArquitecto = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
            ' The colegiado id is looked up from the user's entity and added to the URL only when
            ' it is positive.
            IdArquitectoActual = oArquitecto.GetIdColegiadoActualFromIdEntidad(iIdEntidadUsuario)

            'Parámetros particulares del formulario. Seguramente diferentes en cada caso
            Dim IconoAyuda As Gui.Forms.WinPictureBox
            IconoAyuda = CType(sender, Gui.Forms.WinPictureBox)
            Select Case CInt(IconoAyuda.Tag)
                Case IconosAyuda.Fases
                    strSeccion = ComponentesDeServidor.Constantes.SeccionesAyudaContextual.Fases.ToString
                Case IconosAyuda.Modificaciones
                    strSeccion = ComponentesDeServidor.Constantes.SeccionesAyudaContextual.Modificaciones.ToString
                Case IconosAyuda.DocNueva
                    strSeccion = ComponentesDeServidor.Constantes.SeccionesAyudaContextual.DocNueva.ToString
                Case IconosAyuda.DocTecnicos
                    ' Uses the same mode test as the technical handler's confirmation branch.
                    ' DocTecnicos is chosen where confirmation applies and DocTecnicos2 where
                    ' exclusion applies.
                    If (Not grpNuevaDocumentacion.Checked) AndAlso Not (grpModificaciones.Checked AndAlso (Not cmbDocumentos.SelectedIndex = -1)) Then
                        strSeccion = ComponentesDeServidor.Constantes.SeccionesAyudaContextual.DocTecnicos.ToString
                    Else
                        strSeccion = ComponentesDeServidor.Constantes.SeccionesAyudaContextual.DocTecnicos2.ToString
                    End If
                Case IconosAyuda.OtrosTramites
                    strSeccion = ComponentesDeServidor.Constantes.SeccionesAyudaContextual.OtrosTramites.ToString
            End Select

            'Construimos la URL a mostrar
            Dim sUrlAyudaContextual As String
            Dim sUrlCompleta As String
            ' Base URL and page path are two separate app settings joined as plain strings.
            sUrlAyudaContextual = ConfigurationSettings.AppSettings.Get("UrlBaseAyudaContextual")
            sUrlAyudaContextual = sUrlAyudaContextual & ConfigurationSettings.AppSettings.Get("UrlAyudaContextual")

            ' Query values are appended without encoding. An example result is
            ' page?Formulario=Name&Seccion=Fases&CodigoExpediente=C&IdExpediente=5&IdEntidadUsuario=9&IdGrupoTematico=3.
            sUrlCompleta = sUrlAyudaContextual & "?Formulario=" & strNameFormulario

            sUrlCompleta = sUrlCompleta & "&Seccion=" & strSeccion
            sUrlCompleta = sUrlCompleta & "&CodigoExpediente=" & strCodigoExpediente
            sUrlCompleta = sUrlCompleta & "&IdExpediente=" & iIdExpediente.ToString
            sUrlCompleta = sUrlCompleta & "&IdEntidadUsuario=" & iIdEntidadUsuario.ToString
            If IdArquitectoActual > 0 Then
                sUrlCompleta = sUrlCompleta & "&NumColegiado=" & IdArquitectoActual.ToString
            End If
            sUrlCompleta = sUrlCompleta & "&IdGrupoTematico=" & m_iIdGrupoTematico.ToString
            'Llamamos al explorador.
            System.Diagnostics.Process.Start(sUrlCompleta)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Other exceptions are logged remotely and replaced by LogSavedException; the earlier
            ' catch rethrows LogSavedException as-is, so an error is logged only once up the call
            ' chain.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oArquitecto = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens the link's LinkData through the shell and then raises CancelWizard; it has no Handles
    ''' clause, so it runs only where AddHandler attaches it.
    ''' </summary>
    Private Sub LinkTramiteWeb_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            Process.Start(e.Link.LinkData)
            RaiseEvent CancelWizard()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region


#Region "Clases internas"


    ''' <summary>
    ''' Wraps a reset kind so that every assignment raises VariableChanged, including one that
    ''' repeats the current value. The form handles that event through m_iTipoReset to keep
    ''' labelAviso in step with the confirmed reset.
    ''' </summary>
    Public Class iTipoReset
        Private m_eValor As ComponentesDeServidor.Constantes.tiposRestriccionesReset

        Public Event VariableChanged(ByVal mvalue As ComponentesDeServidor.Constantes.tiposRestriccionesReset)

        Public Property Variable() As ComponentesDeServidor.Constantes.tiposRestriccionesReset
            Get
                Return m_eValor
            End Get
            Set(ByVal value As ComponentesDeServidor.Constantes.tiposRestriccionesReset)
                m_eValor = value
                ' The event passes the stored value; TipoReset_VariableChanged ignores the
                ' argument and reads Variable again.
                RaiseEvent VariableChanged(m_eValor)
            End Set
        End Property
    End Class

#End Region

End Class
