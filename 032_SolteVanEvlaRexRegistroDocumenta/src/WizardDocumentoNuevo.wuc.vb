Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.DataManager
Imports Generic.UtilityForms
Imports Generic.Security
Imports Generic.Resources

Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Public Class WizardDocumentoNuevo2
    Inherits Gui.Forms.WinUserControl
    Implements IWizardable
    Implements Generic.Resources.IResourceKeys

#Region "Declaraciones"

#End Region

#Region "Sub Routines"

    'Eliminar los controles creados para trámite vía web
    Private Sub EliminarControlesTramiteWeb()
        Dim oControlesEliminar As ArrayList = Nothing

        Try
            If m_iIdGrupoTematico = 6 Then
                oControlesEliminar = New ArrayList

                'Determinar los controles a eliminar
                For Each oControl As Control In Controls

                    ' Only controls whose name starts with the web procedure prefix are
                    ' removed. All others stay on the step.
                    If oControl.Name.StartsWith(PREFIJO_CONTROLES_TRAMITE_WEB) Then
                        oControlesEliminar.Add(oControl)
                    End If
                Next

                'Eliminar los controles del wizard.
                For Each oControlEliminar As Control In oControlesEliminar
                    Controls.Remove(oControlEliminar)
                Next

            End If

        Catch e As LogSavedException
            ' A LogSavedException is already logged, so it is rethrown as is. Any other
            ' exception is logged remotely once and replaced by LogSavedException.
            Throw e
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not oControlesEliminar Is Nothing Then
                oControlesEliminar = Nothing
            End If
        End Try
    End Sub

    ' 1633.1 (Id Tipo Documento Titulo a Cambiar) Al crear un Documento 
    ' ha sido seleccionado en la opción Modificar Documento
    ' y se ha seleccionado un Tipo de Documento Titulo 
    ' que chocaba con que alguno de sus Requisitos es un Documento de ese mismo Tipo
    ' se debe controlar que si se elimina el Tipo del Documento a Modificar del listado de documentos técnicos
    ' se permita dejar dicho dicho Requisito a cero en el Documento.
    Private Sub ComprobarIdTituloDocumentoACambiarEnDatarowDocumentos(ByRef oIdsTiposDocumento As ArrayList)
        Dim iIndex As Integer

        Try
            For iIndex = 0 To oIdsTiposDocumento.Count - 1
                ' Matching ids are set to 0 instead of removed, so the list keeps its length
                ' and positions. For example, [3, 7, 3] with m_iIdTituloCambiar = 3 becomes
                ' [0, 7, 0].
                If oIdsTiposDocumento(iIndex) = m_iIdTituloCambiar Then
                    oIdsTiposDocumento(iIndex) = 0
                End If
            Next

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Sub

    Private Sub CargarComboDocumentos()
        Dim oDataRowDocumento As DataRow

        Dim oDocumento As Documento

        Dim dtModificables As DataTable

        Dim oIdsTiposDocumento As ArrayList

        Try
            cmbDocumentos.SuspendLayout()

            ' DataSource must be cleared before Items.Clear, because the Items collection of a
            ' bound list cannot be modified.
            cmbDocumentos.DataSource = Nothing
            cmbDocumentos.Items.Clear()

            If Not m_dRowDocumentosVisados Is Nothing AndAlso m_dRowDocumentosVisados.Length > 0 Then
                'Conseguimos los documentos modificables
                oDocumento = New Documento
                ' The combo is bound to a copy of the returned table, not to the service
                ' DataSet itself.
                dtModificables = oDocumento.GetDocumentosModificablesExpediente(m_dRowDocumentosVisados).Tables(0).Copy
                If Not dtModificables Is Nothing AndAlso dtModificables.Rows.Count > 0 Then
                    cmbDocumentos.Visible = True

                    LabelSelDocumentacion.Text = ResourcesPool.GetString("TextDocumentoModificar")
                    ' The caption is 230 px wide next to the combo and is shrunk to 145 px
                    ' when a title label follows it.
                    LabelSelDocumentacion.Size = New Size(230, 17)
                    labelDocAModificar.Text = ""
                    labelDocAModificar.Visible = False

                    cmbDocumentos.DataSource = dtModificables
                    cmbDocumentos.DisplayMember = "Titulo"
                    ' SelectedValue returns Id_Objeto_Unico_Workflow, which
                    ' ComprobarCompatibilidadDocumentosSeleccionados looks up in
                    ' Documentos_Expediente.
                    cmbDocumentos.ValueMember = "Id_Objeto_Unico_Workflow"

                End If

                'Si solo hay uno lo seleccionamos
                If dtModificables.Rows.Count = 1 Then
                    cmbDocumentos.SelectedIndex = 0
                    cmbDocumentos.Visible = False

                    LabelSelDocumentacion.Text = ResourcesPool.GetString("TextWizardDocAModificar")
                    labelDocAModificar.Text = CType(dtModificables.Rows(0)("Titulo"), String)
                    labelDocAModificar.Visible = True
                    LabelSelDocumentacion.Size = New Size(145, 17)

                    ' The title label goes 10 px right of the 145 px caption on the same row.
                    ' For example, a caption at X = 20 puts the title at X = 175.
                    labelDocAModificar.Location = _
                    New Point( _
                                            LabelSelDocumentacion.Location.X + _
                                                    LabelSelDocumentacion.Size.Width + 10 _
                                      , LabelSelDocumentacion.Location.Y)
                End If
            End If

            cmbDocumentos.ResumeLayout()

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            oDocumento = Nothing
        End Try
    End Sub

    Private Sub CargarListaDocumentosTecnicos()
        Dim iIdTipoDocumento As Integer

        Dim oDocumento As Documento

        Dim oIdsDocumentosTecnicos As ArrayList

        Dim iIdDocumentoTécnico As Integer
        Dim sIdsTiposDocumentos As String

        Try
            ' -1 marks that there is no technical requirement to load.
            iIdTipoDocumento = -1

            ' A selected title type takes precedence over the modification option. With
            ' neither, iIdTipoDocumento stays -1 and nothing is loaded.
            If m_iIdTipoDocumentoTituloSeleccionado > 0 Then
                '  -Si TipoDocumentoTituloSeleccionado tiene valor:
                '    -Cargar posibles docs de ese Tipo
                '    -Para cada TipoDocumentoTituloTecnico asociado al TipoDocumentoTituloSeleccionado
                '      -Si el Tipo del tecnico tiene algun titulo visado
                '        -Añadimos el Tipo de Documento al listado

                iIdTipoDocumento = m_iIdTipoDocumentoTituloSeleccionado

            ElseIf grpModificaciones.Checked AndAlso m_iIdDocumentoSeleccionadoModificar > 0 Then
                iIdTipoDocumento = m_iIdDocumentoSeleccionadoModificar

            Else
                '  -Si TipoDocumentoTituloSeleccionado no tiene valor y Modificaciones esta desactivado
                '     => No hay requisito técnico

            End If

            If iIdTipoDocumento <> -1 Then
                oDocumento = New Documento()

                'GetIdsDocumentosTecnicos comprueba que tenga visados y 
                'devuelve solo aquellos documentos técnicos que tengan al menos uno.
                oIdsDocumentosTecnicos = oDocumento.GetIdsDocumentosTecnicos(iIdTipoDocumento, m_iIdGrupoTematico)

                If oIdsDocumentosTecnicos.Count > 0 Then

                    ' This builds an IN list for the filter. For example, ids 4 and 9 give
                    ' "(4,9," and trimming at the last comma gives "(4,9)". Count > 0
                    ' guarantees a comma exists.
                    sIdsTiposDocumentos = "("
                    For Each iIdDocumentoTécnico In oIdsDocumentosTecnicos
                        sIdsTiposDocumentos = sIdsTiposDocumentos & iIdDocumentoTécnico & ","
                    Next
                    sIdsTiposDocumentos = (sIdsTiposDocumentos.Substring(0, sIdsTiposDocumentos.LastIndexOf(","))) & ")"

                    BindListBoxDocumentosTecnicos(sIdsTiposDocumentos)

                Else
                    ' With no technical documents, the group is hidden and unchecked so no
                    ' technical requirement is carried forward.
                    chkListDocumentosTecnicos.Visible = False
                    grpDocumentosTecnicos.Visible = False
                    grpDocumentosTecnicos.Checked = False
                End If

            End If


        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()

        Finally
            If oDocumento Is Nothing Then
                oDocumento = Nothing
            End If

            oIdsDocumentosTecnicos = Nothing
        End Try

    End Sub

    Private Sub BindListBoxDocumentosTecnicos(ByVal sIdsTiposDocumentos As String)
        Dim oDocumento As Documento
        Dim oDatosTiposDocumentosCompleto As DataSet
        Dim odtTiposDocumentosFiltrado As DataTable

        Try
            ' DataSource must be cleared before Items.Clear, because the Items collection of a
            ' bound list cannot be modified.
            chkListDocumentosTecnicos.DataSource = Nothing
            chkListDocumentosTecnicos.Items.Clear()

            oDocumento = New Documento
            oDatosTiposDocumentosCompleto = oDocumento.GetTiposDocumentos(sIdsTiposDocumentos)
            ' A copy is taken so the column rename does not touch the DataSet returned by
            ' GetTiposDocumentos.
            odtTiposDocumentosFiltrado = oDatosTiposDocumentosCompleto.Tables("Tipos_Documentos").Copy

            'Cambiamos el nombre de la columna Id_Tipo_Documento
            '  por Id_Tipo_Documento_Titulo (para asegurar compatibilidad con controles Wizard)
            odtTiposDocumentosFiltrado.Columns(0).ColumnName = "Id_Tipo_Documento_Titulo"

            ' Realizar el bind del listBox con el DataTable de tipos de documentos filtrado
            chkListDocumentosTecnicos.SuspendLayout()

            chkListDocumentosTecnicos.DataSource = Nothing
            chkListDocumentosTecnicos.Items.Clear()

            chkListDocumentosTecnicos.DataSource = odtTiposDocumentosFiltrado
            chkListDocumentosTecnicos.DisplayMember = "Nombre"
            chkListDocumentosTecnicos.ValueMember = "Id_Tipo_Documento_Titulo"

            chkListDocumentosTecnicos.ResumeLayout()

            ' Binding selects the first item, so the selection is cleared to leave nothing
            ' preselected.
            chkListDocumentosTecnicos.SelectedIndex = -1
            chkListDocumentosTecnicos.Visible = True
            grpDocumentosTecnicos.Visible = True
            grpDocumentosTecnicos.Checked = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            If Not oDocumento Is Nothing Then
                oDocumento = Nothing
            End If
        End Try
    End Sub

    Private Sub getToolTip(ByVal chkListBox As CheckedListBox)
        Dim mousePoint As Point
        Dim iId As Integer
        Dim sDefinicion As String

        Try

            ' MousePosition is in screen coordinates, so it is converted to list client
            ' coordinates before hit testing.
            mousePoint = chkListBox.PointToClient(MousePosition)
            ' IndexFromPoint returns -1 when the pointer is not over an item.
            m_iIndexTooltip = chkListBox.IndexFromPoint(mousePoint)

            If m_iIndexTooltip > -1 Then
                ToolTipPaso2.Active = True

                If chkListBox.Items.Count > m_iIndexTooltip Then
                    ' Items of the bound list are DataRowView rows, so the id is read by
                    ' column name.
                    iId = chkListBox.Items.Item(m_iIndexTooltip)("Id_Tipo_Documento_Titulo")
                    ' This expects a Tipos_Documentos_Titulos row for every listed id. A
                    ' missing row throws and ends up as a LogSavedException.
                    sDefinicion = (m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select("Tipos_Documentos_Titulos.Id_Tipo_Documento_Titulo = " & iId)(0).Item("Definicion"))
                    ToolTipPaso2.SetToolTip(chkListBox, Utilidades.FormateoToolTip(sDefinicion))

                End If
            End If

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ' Seguimiento 655.04: Se debe implementar un mecanismo genérico que nos permita mostrar a los usuarios mensajes 
    ' cuando se intenta crear o modificar un documento que no cumple los criterios de "LegislacionPorDocumentoDelTituloDeDocumento"

    ' Seguimiento 655.07: Se debe mostrar los mensajes en la pantalla con mayor prioridad.
    ' Los mensajes asignados a este ámbito se basan en la versión 1.3 del documento anexo al seguimiento 625 del que se extrae el contenido de Nombre <enlace> Nº <enlace>.
    ' Casuística de mensajes genérica:
    ' -) No existe mapeo entre la "Legislacion" y el tipo de expediente.
    ' -) No existe mapeo entre la "Legislacion" y las Ramas asociadas al Tipo de Expediente.
    ' -) No existe mapeo entre la "Legislacion" y otras restricciones con respecto al perfil del usuario
    Private Function MostrarMensaje(ByVal iIdTipoDocumento As Integer, ByRef iTipoReset As SolteVan.ComponentesDeServidor.Constantes.tiposRestriccionesReset) As DialogResult
        Dim oDocumento As Documento
        Dim ds As DataSet
        Dim sTextoMensaje As String
        Dim oFormInformacion As FormInformacion
        Dim tTipoRestriccion As SolteVan.ComponentesDeServidor.Constantes.tiposRestricciones
        Dim oFormSeleccion As FormSeleccion
        Dim dtTextosMensajes As DataTable
        Dim vTextoMensaje As DataRow
        Dim drTextosMensajes As DataRow
        Dim oRes As DialogResult
        Dim iIndex As Integer
        Dim aMensajes() As DataRow
        Dim dtElementosSeleccionados As DataTable
        Dim oDrElementoSeleccionado As DataRow
        Dim sIds As String

        Try
            ' The wait cursor covers only the service call. Finally restores the default
            ' cursor even when the call fails.
            Cursor = Cursors.WaitCursor

            oDocumento = New Documento
            ds = oDocumento.GetMensajesRestricciones(m_iIdExpediente, m_iIdGrupoTematico, m_iIdFase, iIdTipoDocumento, ResourcesPool.ActualLanguage)

            Cursor = Cursors.Default

            ' Si hay alguna restricción.
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then

                ' Exactly one type 2 message not yet accepted gives a plain warning. Zero or
                ' several give the selection form, which lists every type 2 message.
                If ds.Tables(0).Select("TipoMensaje = " & 2 & " AND Aceptacion = 0").Length = 1 Then

                    ' #2341: Se incorpora la lógica de un mensaje de introducción para mostrar una restricción
                    ' en la que el perfil del usuario NO tiene acceso.
                    If ds.Tables(0).Select("TipoMensaje = " & 0).Length = 1 Then
                        ' Type 0 rows are the introduction (header) and type 1 rows the
                        ' footer. Each is used only when exactly one such row exists.
                        sTextoMensaje = ds.Tables(0).Select("TipoMensaje = " & 0)(0).Item("Texto") & "<br><br>"
                    End If

                    ' This takes the type 2 row not yet accepted, which is the row counted
                    ' above.
                    sTextoMensaje = sTextoMensaje & (ds.Tables(0).Select("TipoMensaje = " & 2 & " AND Aceptacion = 0")(0).Item("Texto") & "<br><br>")

                    If ds.Tables(0).Select("TipoMensaje = " & 1).Length = 1 Then
                        sTextoMensaje = sTextoMensaje & ds.Tables(0).Select("TipoMensaje = " & 1)(0).Item("Texto")
                    End If

                    oFormInformacion = New FormInformacion(ResourcesPool.GetString("TextAdvertencia"), sTextoMensaje)
                    oFormInformacion.ShowCheck = False

                    ' The restriction type is read from the type 2 row shown.
                    tTipoRestriccion = ds.Tables(0).Select("TipoMensaje = " & 2 & " AND Aceptacion = 0")(0).Item("TipoRestriccion")

                    oFormInformacion.ShowCancel = False
                    oFormInformacion.ShowIcon = True
                    oFormInformacion.IconImage = "imgIconoWarning32_bn"
                    oFormInformacion.Height = 400

                    oFormInformacion.ChangeColor()
                    oFormInformacion.ChangeLanguage(ResourcesPool.Manager)

                    oRes = oFormInformacion.ShowDialog

                    ' A strict restriction always returns Cancel, whatever button the user
                    ' pressed.
                    If tTipoRestriccion = SolteVan.ComponentesDeServidor.Constantes.tiposRestricciones.Mensaje_No_puede_cambiar_opcion_estricta Then
                        oRes = DialogResult.Cancel
                    End If

                    ' The reset type comes from the same pending type 2 row whose text was
                    ' shown.
                    iTipoReset = CInt(ds.Tables(0).Select("TipoMensaje = " & 2 & " AND Aceptacion = 0")(0).Item("IdTipoReset"))

                    ' The control is repainted after the modal dialog closes.
                    Refresh()

                    oFormInformacion.Dispose()
                Else

                    oFormSeleccion = New FormSeleccion(ResourcesPool.GetString("TextAdvertencia"))

                    dtTextosMensajes = New DataTable("Elementos")
                    dtElementosSeleccionados = New DataTable("ElementosSeleccionados")

                    ' These columns are untyped, so Id, Texto and Excluyente are stored as
                    ' strings.
                    dtTextosMensajes.Columns.Add("Id")
                    dtTextosMensajes.Columns.Add("Texto")
                    dtTextosMensajes.Columns.Add("Excluyente")

                    aMensajes = ds.Tables(0).Select("TipoMensaje = " & 2)

                    For iIndex = 0 To aMensajes.Length - 1

                        vTextoMensaje = aMensajes(iIndex)

                        drTextosMensajes = dtTextosMensajes.NewRow()
                        drTextosMensajes.Item("Id") = vTextoMensaje.Item("IdMensaje")
                        drTextosMensajes.Item("Texto") = vTextoMensaje.Item("Texto")
                        drTextosMensajes.Item("Excluyente") = vTextoMensaje.Item("Excluyente")

                        dtTextosMensajes.Rows.Add(drTextosMensajes)
                    Next

                    oFormSeleccion.Elementos = dtTextosMensajes.Copy()

                    ' #2341: Se incorpora la lógica de los mensaje de título y pie en el formulario de selección.
                    If ds.Tables(0).Select("TipoMensaje = " & 0).Length = 1 Then
                        oFormSeleccion.Encabezado = ds.Tables(0).Select("TipoMensaje = " & 0)(0).Item("Texto")
                    End If

                    If ds.Tables(0).Select("TipoMensaje = " & 1).Length = 1 Then
                        oFormSeleccion.Pie = ds.Tables(0).Select("TipoMensaje = " & 1)(0).Item("Texto")
                    End If

                    oFormSeleccion.ShowIcon = True
                    oFormSeleccion.IconImage = "imgIconoWarning32"
                    oFormSeleccion.ShowCancel = False

                    oFormSeleccion.ChangeColor()
                    oFormSeleccion.ChangeLanguage(ResourcesPool.Manager)

                    oRes = oFormSeleccion.ShowDialog

                    ' If the dialog is not accepted, iTipoReset keeps the value the caller
                    ' passed in ByRef.
                    If oRes = DialogResult.OK Then
                        dtElementosSeleccionados = oFormSeleccion.ElementosSeleccionados.Copy()

                        sIds = "("

                        For Each oDrElementoSeleccionado In dtElementosSeleccionados.Rows
                            sIds = sIds & (oDrElementoSeleccionado.Item("Id") & ",")
                        Next

                        sIds = (sIds.Substring(0, sIds.LastIndexOf(","))) & ")"

                        ' Select sorts the chosen messages by IdTipoReset ascending, so the
                        ' lowest reset type among them wins. For example, chosen messages with
                        ' IdTipoReset 3 and 1 give iTipoReset = 1.
                        iTipoReset = CInt(ds.Tables(0).Select("IdMensaje IN " & sIds, "IdTipoReset")(0).Item("IdTipoReset"))
                    End If

                    Refresh()

                    oFormSeleccion.Dispose()
                End If
            Else
                ' No restriction rows means the step can go ahead: no reset and OK.
                iTipoReset = SolteVan.ComponentesDeServidor.Constantes.tiposRestriccionesReset.NoReset
                oRes = DialogResult.OK
            End If

            Return oRes

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            Me.Cursor = Cursors.Default
            If Not oDocumento Is Nothing Then
                oDocumento = Nothing
            End If

            ds = Nothing
        End Try
    End Function

    ' Se obtiene del perfil seleccionado el tipo de rama a asociar al documento
    ' y si el perfil seleccionado no tiene rama devuelve "-1"

    ' Seguimiento 648: En la primera fase el tipo de rama no tiene porque estar definido
    ' sólo lo está cuando el perfil del usuario lo hace obligatorio, por tanto no es obligatorio disponer de rama.
    Private Function GetTipoRamaDocumentoSeleccionado() As Integer
        ' -1 is returned when no wizard row matches the group and title type, meaning no
        ' branch applies.
        Dim iIdTipoRama As Integer = -1
        Dim strFiltro As String
        Try

            ' No es obligatorio especificar Rama
            strFiltro = "Id_Tipo_Grupo_Tematico = " & m_iIdGrupoTematico & _
            " AND Id_Tipo_Documento_Titulo = " & m_iIdTipoDocumentoTituloSeleccionado

            ' When several rows match, only the first one's Id_Tipo_Rama is used.
            If m_dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(strFiltro).Length > 0 Then
                iIdTipoRama = m_dSetTipos.Tables("Tipos_Wizard_Documentos_Grupos_Tematicos").Select(strFiltro)(0).Item("Id_Tipo_Rama")
            End If

            Return iIdTipoRama

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Function

    Private Function ComprobarCompatibilidadDocumentosSeleccionados(ByVal iIndexDocNuevo As Integer) As Boolean
        Dim iOrdinalFaseSel As Integer
        Dim iIndexFase As Integer
        Dim sCriterios As String
        Dim iIdDocumentoSel As Integer
        Dim iIDTipoDocumentoTituloSel As Integer
        Dim iIdTipoDocumentoTituloNuevo As Integer

        Try
            ' Obtenemos la fase correspondiente al documento cuyo "post modificador" se está añadiendo
            iIdDocumentoSel = CType(cmbDocumentos.SelectedValue, Integer)
            ' The selected document must exist in Documentos_Expediente, because row 0 of the
            ' result is read directly.
            iIDTipoDocumentoTituloSel = CType(m_dSetDatos.Tables("Documentos_Expediente").Select("Id_Objeto_Unico_Workflow = " & iIdDocumentoSel)(0).Item("id_tipo_documento_titulo"), Integer)
            sCriterios = "Tipos_Documentos_Titulos.Id_Tipo_Documento_Titulo = " & iIDTipoDocumentoTituloSel

            iOrdinalFaseSel = -1

            'Seguimiento 665.10
            If Not m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select(sCriterios)(0).Item("Ordinal_Fase") Is DBNull.Value Then
                ' NO estamos en el caso de un chkboxRelacionado
                iOrdinalFaseSel = CType(m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select(sCriterios)(0).Item("Ordinal_Fase"), Integer)
            End If

            ' Obtenemos la fase del pieModificador que se va a añadir
            iIdTipoDocumentoTituloNuevo = chkListDocumentoNuevo.Items(iIndexDocNuevo).item("Id_Tipo_Documento_Titulo")

            sCriterios = "Tipos_Documentos_Titulos.Id_Tipo_Documento_Titulo = " & iIdTipoDocumentoTituloNuevo

            iIndexFase = -1

            'Seguimiento 665.10
            If Not m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select(sCriterios)(0).Item("Ordinal_Fase") Is DBNull.Value Then
                ' NO estamos en el caso de un chkboxRelacionado
                iIndexFase = CType(m_dSetTipos.Tables("Tipos_Documentos_Titulos").Select(sCriterios)(0).Item("Ordinal_Fase"), Integer)
            End If

            ' Only a phase 1 selected document with a phase 2 new document is compatible. A
            ' null Ordinal_Fase leaves -1, so it always yields False.
            If iOrdinalFaseSel = 1 AndAlso iIndexFase = 2 Then
                Return True
            End If

            Return False

        Catch e As LogSavedException
            Throw e
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally

        End Try
    End Function

#End Region

End Class
