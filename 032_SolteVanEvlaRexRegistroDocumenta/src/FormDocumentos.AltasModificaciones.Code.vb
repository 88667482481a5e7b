' Loads a document's data set from the server and fills the document form from it, for an existing
' document or for a new one. DameDocumento stores the result in m_dSetDocumento, and
' RellenarControlesDocumento reads that data set to fill text boxes, combos, grids, attributes and
' menu states; for a new document it also rebuilds the attribute rows for the selected title and
' applies default values. m_bLanzarEvento is cleared while the controls are filled and set back to
' True only after the fill succeeds. Most methods share one error pattern: an unexpected exception
' is logged remotely and replaced by LogSavedException, and an existing LogSavedException is
' rethrown unchanged, so each error is logged once on its way up.
Imports SolteVan.EvlaRex.Seguridad.ImplementacionPerfiles.Constantes
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex.Entidades.Avisos
Imports SolteVan.EvlaRex.Avisos
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui

Partial Public Class FormDocumentosCode


    ''' <summary>
    ''' Copies the foreign-key ids of the first Documento row into the matching combo boxes. Nothing
    ''' happens when the data set is Nothing or has no Documento rows.
    ''' </summary>
    Private Sub SeleccionarValores()
        Try
            If Not m_dSetDocumento Is Nothing AndAlso m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                ' The title is assigned only for a non-null id above zero. The flag is saved and
                ' restored around the assignment, not forced to True, so the caller's state
                ' survives.
                If m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tipo_documento_titulo") IsNot DBNull.Value AndAlso m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tipo_documento_titulo") > 0 Then
                    Dim bLanzarEventoPrevio As Boolean = m_bLanzarEvento
                    m_bLanzarEvento = False
                    m_frm.comboTitulo.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tipo_documento_titulo")
                    m_bLanzarEvento = bLanzarEventoPrevio
                End If
                m_frm.comboTipoTramite.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0).Item("id_visado_tramite")
                m_frm.comboTrabajoDe.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0).Item("Id_Tipo_Trabajo")
                m_frm.comboTratamiento.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tratamiento_formato")
                m_frm.comboCarpeta.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0).Item("id_carpeta")
                ' The municipal authorization id gates all three municipal combos. The work-group
                ' and phase combos are left untouched when it is DBNull, even if their own columns
                ' hold values.
                If Not m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tipo_autorizacion_municipal") Is DBNull.Value Then
                    m_frm.comboTipoTramiteMunicipal.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tipo_autorizacion_municipal")
                    m_frm.comboTipoGrupoObra.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tipo_grupo_obra")
                    m_frm.ComboFaseDocumentacion.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tipo_fase")
                End If
            End If
        Catch vError As LogSavedException
            ' Already logged further down, so it is passed on as is to avoid logging it twice.
            Throw vError
        Catch vError As Exception
            LogClient.SaveErrorInRemoteLogFile(vError)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Default selections for a new document. Errors are logged but not rethrown, so a failed
    ''' default does not stop the form from loading.
    ''' </summary>
    Private Sub SeleccionarValoresPorDefecto()
        Try
            m_frm.comboTipoTramite.SelectedValue = 0
            m_frm.comboTrabajoDe.SelectedValue = 1
            m_frm.comboTratamiento.SelectedValue = ComponentesDeServidor.Constantes.TiposFormatos.DIGITAL
        Catch vError As Exception
            LogClient.SaveErrorInRemoteLogFile(vError)
        End Try
    End Sub


    ''' <summary>
    ''' The entry date comes from the user's saved working values for new entries. As with the
    ''' defaults, a failure is only logged.
    ''' </summary>
    Private Sub SeleccionarValoresTrabajoUsuario()
        Try
            m_frm.dtPickerFechaEntrada.Value = ValoresTrabajoUsuario.FechaTrabajoAltas
        Catch vError As Exception
            LogClient.SaveErrorInRemoteLogFile(vError)
        End Try
    End Sub


    ''' <summary>
    ''' Fetches the document's data set for the current language, expediente and document id, using
    ''' the new-document call when bEsDocumentoNuevo is set. It replaces m_dSetDocumento, which
    ''' every filling method reads, so it must run before RellenarControlesDocumento.
    ''' </summary>
    Private Sub DameDocumento()
        Try
            Dim objWatch As Generic.ServiceComponents.Stopwatch = New Generic.ServiceComponents.Stopwatch()
            If m_frm.bEsDocumentoNuevo = False Then
                m_dSetDocumento = m_oDocumento.DameDocumento(ResourcesPool.ActualLanguage, m_iIdExpediente, m_iIdDocumento)
                ' The stopwatch label records the duration of the server call.
                objWatch.Stop("FICHA DOCUMENTO: SERVIDOR DameDocumento")
            Else
                m_dSetDocumento = m_oDocumento.DameDocumentoNuevo(ResourcesPool.ActualLanguage, m_iIdExpediente, m_iIdDocumento)
                objWatch.Stop("FICHA DOCUMENTO: SERVIDOR DameDocumentoNuevo")
            End If
        Catch vError As LogSavedException
            Throw vError
        Catch vError As Exception
            LogClient.SaveErrorInRemoteLogFile(vError)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the whole form from m_dSetDocumento. The first branch handles an existing document
    ''' with a Documento row, and the second branch handles a new document or an empty result. Steps
    ''' after the branches run in both cases.
    ''' </summary>
    Private Sub RellenarControlesDocumento()
        Dim vExpediente As ComponentesDeServidor.RegistroDocumental.Expediente
        Try
            Dim lIdTipologiaExpediente As Integer
            ' Cleared before any control is touched. If an exception escapes, the flag stays
            ' False, because it is set back to True only as the last step of the Try.
            m_bLanzarEvento = False
            SeleccionaModoCombosTituloTipoTrabajo()
            ComprobarMostrarEnvioAdministracion()
            If Not m_dSetDocumento Is Nothing AndAlso Not m_dSetDocumento.Tables("TipologiaExpediente") Is Nothing Then
                ' The typology id is the first column of the first row. When the table is missing,
                ' -1 skips the tree selection. A table that exists but has no rows makes Rows(0)
                ' throw, which ends up as LogSavedException.
                lIdTipologiaExpediente = m_dSetDocumento.Tables("TipologiaExpediente").Rows(0)(0)
            Else
                lIdTipologiaExpediente = -1
            End If
            If Not lIdTipologiaExpediente = -1 Then
                SeleccionarNodoTipologias(lIdTipologiaExpediente)
                m_frm.treeTipologia.ChangeDisplayMode(DisplayModes.View)
                m_frm.treeTipologia.Refresh()
                ' Under the new work model the node is still selected, but the tree is then
                ' hidden.
                If m_bNuevoModeloTrabajos Then
                    m_frm.treeTipologia.Visible = False
                End If
            End If
            If m_frm.bEsDocumentoNuevo = False AndAlso Not m_dSetDocumento Is Nothing AndAlso m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                RellenarComboCarpetas()
                RellenarTitulo()
                ' When the entry date is null, the picker gets a placeholder value and is hidden
                ' instead of showing an empty date.
                If m_dSetDocumento.Tables("Documento").Rows(0).Item("fecha_entrada") Is DBNull.Value Then
                    m_frm.dtPickerFechaEntrada.Value = "01/01/1900"
                    m_frm.dtPickerFechaEntrada.Visible = False
                    m_frm.dtPickerFechaEntrada.Refresh()
                Else
                    m_frm.dtPickerFechaEntrada.Value = m_dSetDocumento.Tables("Documento").Rows(0).Item("fecha_entrada")
                    m_frm.dtPickerFechaEntrada.Refresh()
                    m_frm.dtPickerFechaEntrada.Visible = True
                    m_frm.dtPickerFechaEntrada.ChangeDisplayMode(DisplayModes.View)
                End If
                If m_dSetDocumento.Tables("Documento").Rows(0).Item("Titulo_Complementario") Is DBNull.Value Then
                    m_frm.TextoBoxTituloComplementario.Text = ""
                Else
                    m_frm.TextoBoxTituloComplementario.Text = m_dSetDocumento.Tables("Documento").Rows(0).Item("Titulo_Complementario")
                End If
                RellenarLabelFechaVisado()
                ' A null folder id becomes 0 in the folder combo.
                If m_dSetDocumento.Tables("Documento").Rows(0).Item("id_carpeta") Is DBNull.Value Then
                    m_frm.comboCarpeta.SelectedValue = 0
                Else
                    m_frm.comboCarpeta.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0).Item("id_carpeta")
                End If
                If m_dSetDocumento.Tables("Documento").Rows(0).Item("expediente_codigo") Is DBNull.Value Then
                    m_frm.textBoxExpediente.Text = ""
                Else
                    ' The displayed code is the expediente code, a comma and the document id. For
                    ' example, code "A12" with document id 7 gives "A12,7". The same text is kept
                    ' in m_sCodigoDocumento.
                    m_frm.textBoxExpediente.Text = m_dSetDocumento.Tables("Documento").Rows(0).Item("expediente_codigo") & "," & m_iIdDocumento
                End If
                m_sCodigoDocumento = m_frm.textBoxExpediente.Text
                If m_dSetDocumento.Tables("Documento").Rows(0).Item("expediente_codigo_archivo") Is DBNull.Value Then
                    m_frm.TextBoxExpedienteCodigoArchivo.Text = ""
                Else
                    m_frm.TextBoxExpedienteCodigoArchivo.Text = m_dSetDocumento.Tables("Documento").Rows(0).Item("expediente_codigo_archivo")
                End If
                ' The window title reads the title combo's text here, before SeleccionarValores
                ' assigns the title SelectedValue later in this branch.
                m_frm.EstablecerTitulo("Trab.: " + m_frm.textBoxExpediente.Text + " """ + m_frm.comboTitulo.Text + """")
                If m_dSetDocumento.Tables("Documento").Rows(0).Item("observaciones") Is DBNull.Value Then
                    m_frm.textBoxObservaciones.Text = ""
                Else
                    m_frm.textBoxObservaciones.Text = m_dSetDocumento.Tables("Documento").Rows(0).Item("observaciones")
                End If
                RellenarListViewColegiados()
                RellenarListViewEncargantes()
                ' Not binds tighter than Or. Professionals are listed unless TORNERA is
                ' set and both flags are off.
                If Not ComponentesDeServidor.Constantes.TORNERA Or m_bActivarTraza Or m_bActivarProfesionales Then
                    RellenarListViewProfesionales()
                End If
                RellenarAtributos()
                MostrarFasesDocumento()
                RellenarResumenDatosTecnicos()
                RellenarLabelVisador()
                ' Runs after the lists and attributes are filled. It reassigns comboCarpeta from
                ' the same row, so its value replaces the one set above.
                SeleccionarValores()
                RellenarCheckBoxTiposDocumentoModificaciones()
                ComprobarMostrarDelegacionEntrega()
                ComprobarMenuIncidencias()
                ComprobarMenuDatosTecnicos()
                ' Under TORNERA the visa and documentation menu checks are skipped. The other menu
                ' checks always run.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    ComprobarMenuVisar()
                End If
                ComprobarMenuDatosEconomicos()
                ComprobarMenuCFO()
                ComprobarMenuLibroOrdenes()
                ComprobarMenuLibroIncidencias()
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    ComprobarMenuDocumentacion()
                End If
            Else
                ' New document: there is no visa date yet, so a dash is shown. The expediente code
                ' and archive code are looked up by the expediente id alone.
                m_frm.labelMuestraFechaVisado.Text = "-"
                m_frm.textBoxExpediente.Text = m_oDocumento.ObtenerCodigoExpediente(m_iIdExpediente)
                vExpediente = New ComponentesDeServidor.RegistroDocumental.Expediente()
                m_frm.TextBoxExpedienteCodigoArchivo.Text = vExpediente.GetExpedienteCodigoArchivo(Nothing, m_iIdExpediente)
                m_frm.EstablecerTitulo(ResourcesPool.GetString("TextNuevoDocumento"))
                RellenarComboCarpetasDocumentoNuevo()
                ' Editing is enabled or not according to the user's document-management
                ' permission.
                EditarDocumentoActual(m_frm.bPermisosGestorDocumental)
                ' Must run before RellenarAtributos so that the grid shows the attribute rows
                ' filtered by the selected title.
                InicializaNuevosAtributos()
                RellenarAtributos()
                RellenarListViewColegiados()
                RellenarListViewEncargantes()
                ' For a new document only the two flags decide this; TORNERA is not
                ' checked.
                If m_bActivarTraza Or m_bActivarProfesionales Then
                    m_frm.pictureOtrosTecnicos.Visible = True
                    RellenarListViewProfesionales()
                Else
                    m_frm.pictureOtrosTecnicos.Visible = False
                End If
                RellenarCheckBoxTiposDocumentoModificaciones()
                ' Defaults are applied after the lists are filled. Under TORNERA the format combo
                ' is then set to Digital again, and the user's working date and the title combo
                ' setup are skipped.
                SeleccionarValoresPorDefecto()
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    SeleccionarValoresTrabajoUsuario()
                    RellenarComboTituloDocumento(DisplayModes.Edit)
                Else
                    m_frm.comboTratamiento.SelectedValue = ComponentesDeServidor.Constantes.TiposFormatos.Digital
                End If
            End If
            ' These steps and the menu activations run for both existing and new documents.
            MoverGridColegiadosEncargantesParaVerProfesionales()
            MostrarProgressBarEstadosDocumento()
            If Not ComponentesDeServidor.Constantes.TORNERA Then m_frm.ActivarMenuESS()
            If Not ComponentesDeServidor.Constantes.TORNERA Then Me.ActivarMenuRenuncias()
            m_bLanzarEvento = True
        Catch vError As LogSavedException
            Throw vError
        Catch vError As Exception
            LogClient.SaveErrorInRemoteLogFile(vError)
            Throw New LogSavedException()
        Finally
            ' Released whether the Try succeeds or fails. It is only set in the new-document
            ' branch.
            vExpediente = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the Atributos table from the attribute catalog for the current language. It keeps
    ''' the value each attribute already had, matched by id_atributo.
    ''' </summary>
    Private Sub InicializaNuevosAtributos()

        Dim row As DataRow
        Dim i As Integer

        Dim dSetAtributosDocumento As DataSet
        Dim oCache As CacheBDCliente
        Dim dt_valores_atributos As DataTable
        Try
            dSetAtributosDocumento = New DataSet
            oCache = New CacheBDCliente
            oCache.DameTablaEnIdioma(dSetAtributosDocumento, "tipos_documentos_atributos", "Id_Atributo", ResourcesPool.ActualLanguage)

            'Vaciar los atributos que se están cargando de la BD, para recargarlos tras filtrar los que tengan 
            'restricción de aplicación en base al tipo de documento y titulo.
            dt_valores_atributos = New DataTable
            ' Copied before clearing so that the existing values can still be looked up by
            ' EncuentraValorAtributoEnDTableAtributos.
            dt_valores_atributos = m_dSetDocumento.Tables("Atributos").Copy()
            m_dSetDocumento.Tables("Atributos").Rows.Clear()
            m_dSetDocumento.Tables("Atributos").AcceptChanges()
            'Filtrar los atributos si aún no se han inicializado en el dataset.
            If m_dSetDocumento.Tables("Atributos").Rows.Count = 0 Then
                For i = 0 To dSetAtributosDocumento.Tables("tipos_documentos_atributos").Rows.Count - 1
                    Try
                        ' A catalog row is included when its affected-titles list is null or
                        ' empty, or when it contains the selected title id wrapped in commas. For
                        ' example, list ",3,8," with title 8 matches because ",8," is found, while
                        ' title 3 against ",13," does not match because ",3," is not found.
                        If (dSetAtributosDocumento.Tables("tipos_documentos_atributos").Rows(i).Item("Ids_Tipos_Titulos_Documentos_Afectados") Is DBNull.Value OrElse dSetAtributosDocumento.Tables("tipos_documentos_atributos").Rows(i).Item("Ids_Tipos_Titulos_Documentos_Afectados") = "") OrElse (dSetAtributosDocumento.Tables("tipos_documentos_atributos").Rows(i).Item("Ids_Tipos_Titulos_Documentos_Afectados") IsNot DBNull.Value AndAlso dSetAtributosDocumento.Tables("tipos_documentos_atributos").Rows(i).Item("Ids_Tipos_Titulos_Documentos_Afectados").ToString().IndexOf("," & m_frm.comboTitulo.SelectedValue & ",") <> -1) Then
                            row = m_dSetDocumento.Tables("Atributos").NewRow()
                            ' New rows are tied to the form's expediente, with document id 0.
                            row.Item("id_expediente") = m_frm.IdExpediente
                            row.Item("id_documento") = 0
                            ' The id column is read under its table-qualified name, as returned by
                            ' the cache.
                            row.Item("id_atributo") = dSetAtributosDocumento.Tables("tipos_documentos_atributos").Rows(i).Item("tipos_documentos_atributos.id_atributo")
                            row.Item("Atributo") = dSetAtributosDocumento.Tables("tipos_documentos_atributos").Rows(i).Item("Nombre")
                            row.Item("Valor") = Me.EncuentraValorAtributoEnDTableAtributos(row.Item("id_atributo"), dt_valores_atributos)
                            m_dSetDocumento.Tables("Atributos").Rows.Add(row)
                        End If
                    Catch vError As Exception
                        ' If evaluating a catalog row fails, the attribute is still added with an
                        ' empty value, so one bad row does not stop the loop.
                        row = m_dSetDocumento.Tables("Atributos").NewRow()
                        row.Item("id_expediente") = m_frm.IdExpediente
                        row.Item("id_documento") = 0
                        row.Item("id_atributo") = dSetAtributosDocumento.Tables("tipos_documentos_atributos").Rows(i).Item("tipos_documentos_atributos.id_atributo")
                        row.Item("Atributo") = dSetAtributosDocumento.Tables("tipos_documentos_atributos").Rows(i).Item("Nombre")
                        row.Item("Valor") = ""
                        m_dSetDocumento.Tables("Atributos").Rows.Add(row)
                    End Try
                Next
            End If
            ' Marks the rebuilt rows as Unchanged, so a later change check does not see them as
            ' additions or deletions.
            m_dSetDocumento.Tables("Atributos").AcceptChanges()

        Catch vError As LogSavedException
            Throw vError
        Catch vError As Exception
            LogClient.SaveErrorInRemoteLogFile(vError)
            Throw New LogSavedException()
        Finally
            dt_valores_atributos = Nothing
            dSetAtributosDocumento = Nothing
            oCache = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Linear search that returns the Valor of the first row whose id_atributo equals the given id.
    ''' It returns "" when there is no match.
    ''' </summary>
    Private Function EncuentraValorAtributoEnDTableAtributos(ByVal iIdAtributo As Integer, ByVal dTableAtributos As DataTable) As String

        Dim i As Integer

        Try
            EncuentraValorAtributoEnDTableAtributos = ""
            Try

                ' Any error in the lookup, such as a Valor that cannot convert to String, is
                ' swallowed and leaves the result as "".
                For i = 0 To dTableAtributos.Rows.Count - 1
                    If dTableAtributos.Rows(i).Item("id_atributo") = iIdAtributo Then
                        EncuentraValorAtributoEnDTableAtributos = dTableAtributos.Rows(i).Item("Valor")
                        Exit For
                    End If
                Next

            Catch vError As Exception
                'No ha encontrado el atributo, lo dejamos vacío.
            End Try
        Catch vError As LogSavedException
            Throw vError
        Catch vError As Exception
            LogClient.SaveErrorInRemoteLogFile(vError)
            Throw New LogSavedException()
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Looks up one function name through the client cache, filtered by id in the current language.
    ''' It returns the first row's Nombre, or Nothing when no row matches.
    ''' </summary>
    Public Function DameNombreFuncionDeAgente(ByVal iIdFuncion As Integer) As String
        Dim oCache As CacheBDCliente = New CacheBDCliente
        Dim dSet As DataSet = New DataSet
        DameNombreFuncionDeAgente = Nothing
        Try
            oCache.DameTablaEnIdioma(dSet, "Tipos_documentos_Funciones_colegiados", "id_Funcion", ResourcesPool.ActualLanguage _
                                            , "Tipos_documentos_Funciones_colegiados.id_funcion=" & iIdFuncion & "")
            If dSet.Tables(0).Rows.Count > 0 Then
                DameNombreFuncionDeAgente = dSet.Tables(0).Rows(0).Item("Nombre")
            End If

            Return DameNombreFuncionDeAgente

        Catch vError As LogSavedException
            Throw vError
        Catch vError As Exception
            LogClient.SaveErrorInRemoteLogFile(vError)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Turns each row's comma-separated ids_funciones into readable names in the funciones column,
    ''' with one cache lookup per id. For example, "2,5" gives "Name2, Name5". Empty entries are
    ''' skipped, so "2,5," leaves a trailing ", " after Name5, because 5 is no longer the last
    ''' element.
    ''' </summary>
    Private Sub PrepararCampoFuncionesAgentes(ByVal dTableAgentes As DataTable)
        Dim row As DataRow
        Dim ArrayIdsFunciones() As String
        Dim sCadenaFunciones As String
        Dim i As Integer

        Try
            For Each row In dTableAgentes.Rows
                sCadenaFunciones = ""
                ' A DBNull list turns into "" and splits into one empty element, so funciones ends
                ' up as "".
                ArrayIdsFunciones = row.Item("ids_funciones").ToString().Split(CChar(","))
                For i = 0 To ArrayIdsFunciones.Length - 1
                    If i = ArrayIdsFunciones.Length - 1 Then
                        If Not ArrayIdsFunciones(i) = "" Then
                            ' The id text is passed to an Integer parameter and converted
                            ' implicitly. A non-numeric entry would fail here and be turned into
                            ' LogSavedException.
                            sCadenaFunciones = sCadenaFunciones & DameNombreFuncionDeAgente(ArrayIdsFunciones(i))
                        End If
                    Else
                        If Not ArrayIdsFunciones(i) = "" Then
                            sCadenaFunciones = sCadenaFunciones & DameNombreFuncionDeAgente(ArrayIdsFunciones(i)) & ", "
                        End If
                    End If
                Next
                row.Item("funciones") = sCadenaFunciones
            Next
        Catch vError As LogSavedException
            Throw vError
        Catch vError As Exception
            LogClient.SaveErrorInRemoteLogFile(vError)
            Throw New LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Binds the Colegiados table to the grid and sets cell types, widths, visibility and read-only
    ''' rules. Nothing is bound when the table is missing.
    ''' </summary>
    Private Sub RellenarListViewColegiados()
        Dim i As Integer
        Dim bColumnaParticipacionHabilitada As Boolean = True
        Try
            If Not m_dSetDocumento.Tables("Colegiados") Is Nothing Then

                ' When this flag is set, the participation column is shown only under
                ' TORNERA, and only if a colegiado has id_tipo_colegiado above 1 or the
                ' old work model is in use. Otherwise the column is always shown.
                If m_bArquitectosPersonalesSiempreFirman Then
                    bColumnaParticipacionHabilitada = False
                    ' With Or, both conditions are always evaluated.
                    If m_dSetDocumento.Tables("Colegiados").Select("id_tipo_colegiado>1").Length > 0 Or (Not m_bNuevoModeloTrabajos) Then
                        If ComponentesDeServidor.Constantes.TORNERA Then
                            bColumnaParticipacionHabilitada = True
                        End If
                    End If
                End If

                With m_frm.dataGridColegiadosDocumento

                    .SuspendLayout()
                    .EnableAddNew = False
                    .EnableEdit = True
                    .EnableRemove = False

                    .Bind(m_dSetDocumento.Tables("Colegiados"))

                    ' Column settings refer to positions, so they depend on the column order of
                    ' the bound Colegiados table.
                    .SetColumnCellType(0, Gui.Forms.WinDataGrid.CellTypes.PushButton)
                    .SetColumnCellType(1, Gui.Forms.WinDataGrid.CellTypes.PushButton)
                    .SetColumnCellType(2, Gui.Forms.WinDataGrid.CellTypes.PushButton)
                    .SetColumnCellType(3, Gui.Forms.WinDataGrid.CellTypes.NumericUpDown)
                    .SetColumnCellType(4, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
                    .SetColumnCellType(5, Gui.Forms.WinDataGrid.CellTypes.PushButton)
                    ' Column 3 gets a monetary edit format and is made editable, but it is hidden
                    ' a few lines below.
                    .Binder.InternalColumns(3).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                    .Binder.InternalColumns(3).StyleInfo.ReadOnly = False
                    .Binder.InternalColumns(2).StyleInfo.ReadOnly = False

                    .SetColWidth(1, 1, 40)
                    .SetColWidth(2, 2, 270)
                    .SetColWidth(6, 6, 180)
                    .SetColWidth(4, 4, 40)
                    If bColumnaParticipacionHabilitada Then
                        .SetColHidden(5, 5, False)
                        .SetColWidth(5, 5, 35)
                    Else : .SetColHidden(5, 5, True)
                    End If
                    .SetColWidth(11, 11, 80)
                    .SetColHidden(3, 3, True)

                    ' Hides every column from index 7 to the end, so at most columns 0 to 6 stay
                    ' visible, minus column 3 and possibly column 5.
                    .SetColHidden(7, .Binder.InternalColumns.Count, True)

                    If m_frm.DisplayMode = DisplayModes.View Then
                        .ChangeDisplayMode(DisplayModes.View)
                    Else
                        If m_frm.DisplayMode = DisplayModes.Edit Then
                            ' In edit mode under the new work model, the column 4 combo is
                            ' read-only unless the document title id equals 219. In the old model
                            ' it stays editable.
                            If m_bNuevoModeloTrabajos And Not m_frm.IdTituloDocumento = 219 Then
                                .Binder.InternalColumns(4).StyleInfo.ReadOnly = True
                            Else
                                .Binder.InternalColumns(4).StyleInfo.ReadOnly = False
                            End If
                        End If
                    End If

                    ' Headers are translated after binding and layout, then the grid is redrawn
                    ' before layout resumes.
                    .ChangeLanguage(ResourcesPool.Manager)
                    .Refresh()
                    .ResumeLayout()

                End With

            End If
        Catch vError As LogSavedException
            Throw vError
        Catch vError As Exception
            LogClient.SaveErrorInRemoteLogFile(vError)
            Throw New LogSavedException()
        End Try
    End Sub

End Class
