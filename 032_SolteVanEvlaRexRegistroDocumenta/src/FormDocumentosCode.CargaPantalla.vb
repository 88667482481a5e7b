' Loads the document form's screen from the m_dSetDocumento DataSet and writes the change-type
' checkboxes back into it. The loaders bind tables such as Atributos and ResumenDatosTecnicos to
' grids. ActualizarInfoTiposDocumentoModificaciones copies control states into the first
' Tipos_Modificaciones row, or creates that row when the table is empty. RecargarFasesDocumento
' and RecargarProgressEstados replace the Fases and EstadosDocumento tables with fresh copies from
' m_oDocumento, then redraw the matching progress bar so it reflects the table just stored. Every
' method logs unexpected errors remotely and rethrows them as LogSavedException; most pass
' already-logged exceptions through unchanged.
Imports System.Configuration
Imports Generic.Log
Imports Generic.Toolbar
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.UtilityForms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Expedientes
Imports Generic.Security
Imports SolteVan.EvlaRex.ToolbarCambioCampana
Imports SolteVan.EvlaRex.EntidadesExpedientes
Imports SolteVan.EvlaRex.Riesgos
Imports SolteVan.EvlaRex.VisorDocumentos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Documentos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Comun.Expedientes
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Comun
Imports DocumentosArq = SolteVan.ComponentesDeServidor.Documentos
Imports Gui
Imports SolteVan.ComponentesDeServidor.MiembrosDeExpediente
Imports SolteVan.EvlaRex.MiembrosDeExpediente
Imports SolteVan.ComponentesDeServidor.Entidades
Imports Generic.DataManager

Partial Public Class FormDocumentosCode

#Region "Funciones privadas carga de pantalla"


    ' Fecha: 03/04/2009. Esta constante se usa para que cuando se cargue dentro de un análisis de ciudadano salga el título "Informe Verificación"
    ''' <summary>
    ''' Writes the change-type checkboxes into Tipos_Modificaciones, using the older or newer
    ''' set of controls according to m_bNuevoModeloTrabajos. Flags are stored as 1 or 0; in the
    ''' older model Sustancial may also be DBNull.
    ''' </summary>
    Private Sub ActualizarInfoTiposDocumentoModificaciones()
        ' En primer lugar comprobamos si el formulario está en el nuevo modelo de trabajos o en el antiguo
        Try
            ' The old model reads the CheckBoxNuevoDocumento, CheckBoxModificacions and
            ' CheckBoxCambios* controls. The new model reads the NuevoCalculo controls and
            ' CheckBoxRequerimientoMunicipal instead, so each branch fills a different set of
            ' columns.
            If m_bNuevoModeloTrabajos = False Then
                If Not m_dSetDocumento.Tables("Tipos_Modificaciones") Is Nothing Then
                    If m_dSetDocumento.Tables("Tipos_Modificaciones").Rows.Count > 0 Then

                        ' Only Rows(0) is read or written; any further rows in the table are left
                        ' as they are.
                        m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("nuevo_documento") = IIf(m_frm.CheckBoxNuevoDocumento.Checked, 1, 0)
                        m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("modificaciones") = IIf(m_frm.CheckBoxModificacions.Checked, 1, 0)

                        ' The flag just stored is read back. The detail flags come from the
                        ' controls only when CheckBoxModificacions is checked; otherwise the Else
                        ' branch zeroes them.
                        If m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("modificaciones") = 1 Then

                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("documentacion_adicional") = IIf(m_frm.CheckBoxAdicional.Checked, 1, 0)
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("afectan_edificacion") = IIf(m_frm.CheckBoxCambiosEdif.Checked, 1, 0)
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("no_afectan_edificacion") = IIf(m_frm.CheckBoxCambiosNonEdif.Checked, 1, 0)
                            ' Si está oculto, pongo todos los campos a cero
                            If m_frm.CheckBoxCambiosEdif.Visible = False Then
                                ' This check runs after the three assignments above, so a hidden
                                ' CheckBoxCambiosEdif overrides whatever the checkboxes held.
                                ' Because afectan_edificacion is then 0, Sustancial becomes DBNull
                                ' below.
                                m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("afectan_edificacion") = 0
                                m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("no_afectan_edificacion") = 0
                                m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("documentacion_adicional") = 0

                            End If
                            ' Modificaciones sustanciales
                            If m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("afectan_edificacion") = 1 Then
                                ' Sustancial is set to 1 or 0 only when the change affects the
                                ' building, and is DBNull otherwise. Example: Modificaciones and
                                ' CambiosEdif checked with rbtModificacionesSustanciales unchecked
                                ' gives afectan_edificacion 1 and Sustancial 0.
                                If m_frm.rbtModificacionesSustanciales.Checked = True Then
                                    m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Sustancial") = 1
                                Else
                                    m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Sustancial") = 0
                                End If
                            Else
                                m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Sustancial") = DBNull.Value
                            End If
                        Else
                            ' With no modifications, every detail flag is cleared and Sustancial
                            ' is DBNull. This is the same state the branch above produces when
                            ' afectan_edificacion is 0.
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("documentacion_adicional") = 0
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("afectan_edificacion") = 0
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("no_afectan_edificacion") = 0
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Sustancial") = DBNull.Value

                        End If
                    Else
                        ' An empty table gets a new row keyed by the form's IdExpediente with
                        ' id_documento 0. The row is added to the table only at the end, after its
                        ' columns are set.
                        Dim drNew As DataRow = _
                            m_dSetDocumento.Tables("Tipos_Modificaciones").NewRow
                        drNew("id_expediente") = m_frm.IdExpediente
                        drNew("id_documento") = 0
                        drNew("nuevo_documento") = IIf(m_frm.CheckBoxNuevoDocumento.Checked, 1, 0)
                        drNew("modificaciones") = IIf(m_frm.CheckBoxModificacions.Checked, 1, 0)
                        ' Unlike the update path, visibility is ANDed in directly, so a hidden but
                        ' still checked box is stored as 0.
                        drNew("afectan_edificacion") = IIf(m_frm.CheckBoxCambiosEdif.Visible And m_frm.CheckBoxCambiosEdif.Checked, 1, 0)
                        drNew("documentacion_adicional") = IIf(m_frm.CheckBoxAdicional.Visible And m_frm.CheckBoxAdicional.Checked, 1, 0)
                        drNew("no_afectan_edificacion") = IIf(m_frm.CheckBoxCambiosNonEdif.Visible And m_frm.CheckBoxCambiosNonEdif.Checked, 1, 0)
                        ' Here sustancial depends only on the Checked state of the two checkboxes,
                        ' not on their visibility.
                        If m_frm.CheckBoxModificacions.Checked And m_frm.CheckBoxCambiosEdif.Checked Then
                            drNew("sustancial") = IIf(m_frm.rbtModificacionesSustanciales.Checked, 1, 0)
                        Else
                            drNew("sustancial") = DBNull.Value
                        End If
                        m_dSetDocumento.Tables("Tipos_Modificaciones").Rows.Add(drNew)
                    End If
                End If
            Else

                ' en el nuevo modelo de tratamiento de trabajos los tipos de modificaciones son diferentes
                If Not m_dSetDocumento.Tables("Tipos_Modificaciones") Is Nothing Then
                    ' Column names here use different casing from the old model. DataRow lookup by
                    ' name is case-insensitive when no two columns differ only in case, so both
                    ' spellings reach the same columns.
                    If m_dSetDocumento.Tables("Tipos_Modificaciones").Rows.Count > 0 Then

                        m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Nuevo_Documento") = IIf(m_frm.checkBoxNuevoCalculoNuevoDocumento.Checked, 1, 0)
                        ' When modifications are ticked, Sustancial and Afectan_edificacion both
                        ' mirror the Sustanciales radio button, and No_afectan_edificacion mirrors
                        ' the Basicas one. documentacion_adicional is not touched on this path.
                        If m_frm.CheckBoxNuevoCalculoModificaciones.Checked Then
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Modificaciones") = 1
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Sustancial") = IIf(m_frm.rbtNuevoCalculoModificacionesSustanciales.Checked, 1, 0)
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Afectan_edificacion") = IIf(m_frm.rbtNuevoCalculoModificacionesSustanciales.Checked, 1, 0)
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("No_afectan_edificacion") = IIf(m_frm.rbtNuevoCalculoModificacionesBasicas.Checked, 1, 0)
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Requerido_Administracion") = IIf(m_frm.CheckBoxRequerimientoMunicipal.Checked, 1, 0)
                        Else
                            ' Unticked modifications clear every detail flag to 0. Unlike the old
                            ' model, Sustancial is never DBNull in the new model.
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Modificaciones") = 0
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Afectan_edificacion") = 0
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("No_afectan_edificacion") = 0
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Sustancial") = 0
                            m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Requerido_Administracion") = 0
                        End If
                    Else

                        ' This new row mirrors the update path above, but it also sets
                        ' documentacion_adicional to 0 in both cases.
                        Dim drNew As DataRow = _
                            m_dSetDocumento.Tables("Tipos_Modificaciones").NewRow
                        drNew("id_expediente") = m_frm.IdExpediente
                        drNew("id_documento") = 0
                        drNew("nuevo_documento") = IIf(m_frm.checkBoxNuevoCalculoNuevoDocumento.Checked, 1, 0)
                        drNew("modificaciones") = IIf(m_frm.CheckBoxNuevoCalculoModificaciones.Checked, 1, 0)
                        If m_frm.CheckBoxNuevoCalculoModificaciones.Checked Then
                            drNew("afectan_edificacion") = IIf(m_frm.rbtNuevoCalculoModificacionesSustanciales.Checked, 1, 0)
                            drNew("documentacion_adicional") = 0
                            drNew("no_afectan_edificacion") = IIf(m_frm.rbtNuevoCalculoModificacionesBasicas.Checked, 1, 0)
                            drNew("sustancial") = IIf(m_frm.rbtNuevoCalculoModificacionesSustanciales.Checked, 1, 0)
                            drNew("requerido_administracion") = IIf(m_frm.CheckBoxRequerimientoMunicipal.Checked, 1, 0)
                        Else
                            drNew("afectan_edificacion") = 0
                            drNew("documentacion_adicional") = 0
                            drNew("no_afectan_edificacion") = 0
                            drNew("sustancial") = 0
                            drNew("requerido_administracion") = 0
                        End If
                        m_dSetDocumento.Tables("Tipos_Modificaciones").Rows.Add(drNew)
                    End If
                End If
            End If
        Catch exLog As LogSavedException
            ' An already-logged exception is passed on without being logged again. Any other error
            ' is logged remotely once and replaced by a LogSavedException for the caller.
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Actualiza los botones de selección para los 
    ''' diferentes niveles de modificaciones
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub OcultarMostrarGroupBoxSustancial(ByVal bVisible As Boolean)
        ' Hiding the group unchecks both radio buttons and hides them. Showing it makes them
        ' visible and checks rbtModificacionesSustanciales, so a freshly shown group starts on the
        ' substantial option.
        Try
            m_frm.GroupBoxSustanciales.Visible = bVisible
            If bVisible = False Then
                m_frm.rbtModificacionesNoSustanciales.Checked = bVisible
            End If
            m_frm.rbtModificacionesSustanciales.Checked = bVisible
            m_frm.rbtModificacionesNoSustanciales.Visible = bVisible
            m_frm.rbtModificacionesSustanciales.Visible = bVisible
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns a pseudo-random integer from 1 to 10. Rnd() yields a value in [0, 1), so 10 * Rnd()
    ''' + 1 lies in [1, 11) and Int truncates it; for example, 0.37 gives 4.7 and then 4.
    ''' </summary>
    Private Function ObtenerCuentaAvisos() As Integer
        Try
            'obtener un número aleatorio entre 1 y el número de avisos 
            Return CInt(Int((10 * Rnd()) + 1))
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Loguear el error
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' y lanzar una excepcion ya logada
            Throw New LogSavedException
        End Try
    End Function

    Private Function RellenarTituloDocumento()
        ' Selects the stored title in comboTitulo. A missing table, no rows or a null title id
        ' leaves the combo text empty, because the title is optional.
        Try
            If Not m_dSetDocumento.Tables("Documento") Is Nothing AndAlso m_dSetDocumento.Tables("Documento").Rows.Count > 0 AndAlso Not m_dSetDocumento.Tables("Documento").Rows(0)("id_Tipo_Documento_Titulo") Is DBNull.Value Then
                m_frm.comboTitulo.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0)("id_Tipo_Documento_Titulo")

                ' If the combo has no item with that id, SelectedValue stays Nothing. The text is
                ' then cleared, unless the id equals CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE, in
                ' which case the combo keeps whatever text it holds.
                If m_frm.comboTitulo.SelectedValue Is Nothing AndAlso Not m_dSetDocumento.Tables("Documento").Rows(0)("id_Tipo_Documento_Titulo") = CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE Then
                    m_frm.comboTitulo.Text = ""
                End If

            Else
                'El campo título no tiene por qué estar relleno
                m_frm.comboTitulo.Text = ""
            End If
        Catch ex As Exception
            ' Loguear el error
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' y lanzar una excepcion ya logada
            Throw New LogSavedException
        End Try
    End Function
    Private Sub RellenarAtributos()
        ' Binds gridAtributos to the Atributos table as edit-only, with adding and removing rows
        ' disabled. It turns columns 0 to 3 into list cells and sets column widths and hidden
        ' columns by index. Layout is suspended during this setup and resumed before
        ' ComprobarCheckBoxAtributos runs on the bound grid.
        Try
            Dim xListView As WinDataGrid
            xListView = m_frm.gridAtributos
            xListView.SuspendLayout()
            xListView.Bind(m_dSetDocumento.Tables("Atributos"))
            xListView.EnableAddNew = False
            xListView.EnableEdit = True
            xListView.EnableRemove = False
            xListView.SetColumnCellType(0, WinDataGrid.CellTypes.GridListControl)
            xListView.SetColumnCellType(1, WinDataGrid.CellTypes.GridListControl)
            xListView.SetColumnCellType(2, WinDataGrid.CellTypes.GridListControl)
            xListView.SetColumnCellType(3, WinDataGrid.CellTypes.GridListControl)
            xListView.SetColWidth(4, 4, 84)
            xListView.SetColWidth(5, 5, 42)
            xListView.SetColHidden(1, 3, True)
            xListView.ChangeLanguage(ResourcesPool.Manager)
            xListView.BorderStyle = BorderStyle.None
            xListView.ResumeLayout()
            xListView = Nothing
            ComprobarCheckBoxAtributos()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region


#Region "Funciones privadas de actualización"
    Private Sub RellenarResumenDatosTecnicos()
        ' Lays out listViewDatosTecnicos in two stages. It first picks a column set by comparing
        ' the form's entry date with the FechaEntradaNuevoCalculo setting, then adjusts widths for
        ' TORNERA. A width of 0 hides a column.
        Try
            Dim dateFechaCalculoNuevoDocumento As Date
            Try
                ' Any value that CDate cannot convert raises an exception and falls back to the
                ' built-in date below.
                dateFechaCalculoNuevoDocumento = CDate(ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculo"))
            Catch ex As Exception
                ' The fallback date is built from its parts, so it does not depend on the
                ' machine's regional settings.
                dateFechaCalculoNuevoDocumento = New Date(2011, 3, 1)
            End Try

            If Not m_dSetDocumento.Tables("ResumenDatosTecnicos") Is Nothing And Not m_frm.listViewDatosTecnicos Is Nothing Then
                m_frm.listViewDatosTecnicos.Bind(m_dSetDocumento, "ResumenDatosTecnicos")
                m_frm.listViewDatosTecnicos.Columns(0).Width = 40

                m_frm.listViewDatosTecnicos.Columns(2).Width = 83 ' Uso
                ' ToShortDateString followed by CDate drops the time of day, so an entry on the
                ' threshold day itself counts as on or after it. Such entries get the newer
                ' layout, with column 4 shown and columns 3, 5 and 6 hidden. Earlier dates show
                ' columns 3 and 6 and hide column 4.
                If CDate(m_frm.dtPickerFechaEntrada.Value.ToShortDateString) >= dateFechaCalculoNuevoDocumento Then
                    m_frm.listViewDatosTecnicos.Columns(3).Width = 0 'Superficie
                    m_frm.listViewDatosTecnicos.Columns(5).Width = 0
                    m_frm.listViewDatosTecnicos.Columns(4).Width = 73
                    m_frm.listViewDatosTecnicos.Columns(6).Width = 0
                Else
                    m_frm.listViewDatosTecnicos.Columns(3).Width = 73 'Superficie
                    m_frm.listViewDatosTecnicos.Columns(4).Width = 0
                    m_frm.listViewDatosTecnicos.Columns(6).Width = 65
                End If

                ' These widths apply to both layouts. The TORNERA block below then overrides
                ' columns 0, 1 and 2 and sets column 8, while column 5 ends at 0 on every path.
                m_frm.listViewDatosTecnicos.Columns(1).Width = 55
                m_frm.listViewDatosTecnicos.Columns(7).Width = 75
                If TORNERA Then
                    m_frm.listViewDatosTecnicos.Columns(8).Width = 0
                    m_frm.listViewDatosTecnicos.Columns(5).Width = 0
                    m_frm.listViewDatosTecnicos.Columns(1).Width = 65
                    m_frm.listViewDatosTecnicos.Columns(0).Width = 50
                    m_frm.listViewDatosTecnicos.Columns(2).Width = 90
                Else
                    m_frm.listViewDatosTecnicos.Columns(5).Width = 0
                    m_frm.listViewDatosTecnicos.Columns(8).Width = 65
                End If
                ' In TORNERA columns 9 and 10 are not sized here.
                If Not TORNERA Then
                    m_frm.listViewDatosTecnicos.Columns(9).Width = 85
                    m_frm.listViewDatosTecnicos.Columns(10).Width = 85
                End If
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Mantenimiento de data sets"
    ''' <summary>
    ''' Replaces the Fases table with a fresh copy from m_oDocumento and redraws the phase bar.
    ''' Removing by name throws when no Fases table exists, so the table must already be loaded.
    ''' Copy is needed because a DataTable that belongs to one DataSet cannot be added to another.
    ''' </summary>
    Private Sub RecargarFasesDocumento()
        Try
            Dim dSetFases As DataSet
            dSetFases = m_oDocumento.ObtenerFases(ResourcesPool.ActualLanguage, m_iIdExpediente, m_iIdDocumento)
            m_dSetDocumento.Tables.Remove("Fases")
            m_dSetDocumento.Tables.Add(dSetFases.Tables("Fases").Copy)
            MostrarFasesDocumento()
            ' The fetched DataSet is disposed only after its table has been copied and displayed.
            dSetFases.Dispose()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Loguear el error
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' y lanzar una excepcion ya logada
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub MostrarFasesDocumento()
        ' Builds one step per phase type, then lights the steps the document has reached. The
        ' catalog comes from the client cache in the current language, limited to rows with
        ' es_fase = 1 and a non-null orden and sorted by orden, so step indexes follow that order.
        Try
            Dim oCacheBDCliente As New CacheBDCliente
            Dim dSetFases As DataSet
            Dim iContFases As Integer
            Dim dViewFases As DataView

            dSetFases = New DataSet

            oCacheBDCliente.DameTablaEnIdioma(dSetFases, "tipos_fases_edificacion", "id_fase", ResourcesPool.ActualLanguage _
                                             , "(tipos_fases_edificacion.es_fase = 1 ) And (tipos_fases_edificacion.orden Is Not null) ", "tipos_fases_edificacion.orden")

            ' The step count equals the number of catalog rows. With no rows the bar has zero
            ' steps, and only Refresh runs.
            m_frm.progressCaracteristicas.TotalNumberOfSteps = dSetFases.Tables("tipos_fases_edificacion").Rows.Count
            m_frm.progressCaracteristicas.WorkingMode = Gui.Forms.WinProgressBar.ProgressWorkingMode.Sequential
            If dSetFases.Tables("tipos_fases_edificacion").Rows.Count > 0 Then
                For iContFases = 0 To dSetFases.Tables("tipos_fases_edificacion").Rows.Count - 1
                    If Not dSetFases.Tables("tipos_fases_edificacion").Rows(iContFases)("nombre_corto") Is DBNull.Value Then
                        m_frm.progressCaracteristicas.TextAtStep(iContFases) = CType(dSetFases.Tables("tipos_fases_edificacion").Rows(iContFases)("nombre_corto"), String)
                    End If

                    ' En el caso de que hubiese registros de fases, los recorreremos para ver si existen para el documento actual
                    ' filtrando por el control de fase
                    dViewFases = New DataView(m_dSetDocumento.Tables("Fases"))
                    dViewFases.RowFilter = "Id_Fase = " & dSetFases.Tables("tipos_fases_edificacion").Rows(iContFases)("tipos_fases_edificacion.Id_Fase")
                    ' A phase is lit when the document has any row for it, and shown in bold only
                    ' when the first matching row has porcentaje 100. Example: catalog order A, B,
                    ' C, with the document holding B at 100 and C at 40, lights steps 1 and 2 and
                    ' bolds only step 1.
                    If dViewFases.Count > 0 Then
                        m_frm.progressCaracteristicas.LitStep(iContFases) = True
                        If dViewFases.Item(0)("porcentaje") = 100 Then
                            m_frm.progressCaracteristicas.BoldTextAtStep(iContFases) = True
                        Else
                            m_frm.progressCaracteristicas.BoldTextAtStep(iContFases) = False
                        End If
                    End If
                    ' Each iteration creates its own view over Fases and disposes it before the
                    ' next one.
                    dViewFases.Dispose()
                    dViewFases = Nothing

                Next
            End If
            m_frm.progressCaracteristicas.Refresh()
            dSetFases.Dispose()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Loguear el error
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' y lanzar una excepcion ya logada
            Throw New LogSavedException
        End Try
    End Sub
#Region "Procesos"
    Private Sub RecargarProgressEstados()
        ' Follows the same reload pattern as the phases. The old EstadosDocumento table is removed
        ' by name, so it must exist, and a copy of the fetched table is renamed and added in its
        ' place.
        Try
            Dim dtEstadosProceso As DataTable

            'Se vacía la tabla de estados para que se recargue
            m_dSetDocumento.Tables.Remove("EstadosDocumento")

            dtEstadosProceso = m_oDocumento.DameEstadosDocumento(m_iIdDocumento, m_iIdExpediente, ResourcesPool.ActualLanguage).Copy

            dtEstadosProceso.TableName = "EstadosDocumento"
            ' The primary key on id_estado_documento makes the table reject duplicate state ids.
            dtEstadosProceso.PrimaryKey = New DataColumn() {dtEstadosProceso.Columns("id_estado_documento")}
            m_dSetDocumento.Tables.Add(dtEstadosProceso)
            MostrarProgressBarEstadosDocumento()
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Loguear el error
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' y lanzar una excepcion ya logada
            Throw New LogSavedException
        End Try

    End Sub
    ''' <summary>
    ''' Funcion que recarga la Progress Bar de los estados por los que pasa el documento.
    ''' Se marcan los estados por los que ya ha pasado el documento.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MostrarProgressBarEstadosDocumento()
        Try
            ' The bar is drawn only for an existing document whose EstadosDocumento table is
            ' loaded; otherwise it is reset to zero steps.
            If Not m_frm.bEsDocumentoNuevo AndAlso
                Not m_dSetDocumento.Tables("EstadosDocumento") Is Nothing Then

                ' The full list of states is cached in EstadoDeUsuario together with the language
                ' it was loaded in. It is fetched again only when it is missing or the UI language
                ' has changed, so a language switch relabels the bar on the next call.
                If EstadoDeUsuario.EstadosDocumentos Is Nothing OrElse
                   Not EstadoDeUsuario.IdiomaCacheado = ResourcesPool.ActualLanguage Then
                    EstadoDeUsuario.EstadosDocumentos = m_oDocumento.DameTodosEstadosBarraProgreso(ResourcesPool.ActualLanguage)
                    EstadoDeUsuario.IdiomaCacheado = ResourcesPool.ActualLanguage
                End If
                ' "Documento"  DataTable se llenó en >>DameTodosEstadosBarraProgreso()
                Dim dt As DataTable
                dt = EstadoDeUsuario.EstadosDocumentos.Tables("Documento")

                ' The bar gets one step per state in the cached Documento table, in that table's
                ' row order.
                m_frm.progressProcesos.TotalNumberOfSteps = dt.Rows.Count
                m_frm.progressProcesos.WorkingMode = Gui.Forms.WinProgressBar.ProgressWorkingMode.Sequential
                If dt.Rows.Count > 0 Then
                    Dim iContEstados As Integer
                    Dim nombreCorto As String
                    Dim idEstadoDocumento As Integer

                    For iContEstados = 0 To dt.Rows.Count - 1
                        ' A null nombre_corto becomes an empty string here, but the check below
                        ' skips writing it, so such steps keep their existing text.
                        nombreCorto = If(dt.Rows(iContEstados)("nombre_corto") Is DBNull.Value, "", CType(dt.Rows(iContEstados)("nombre_corto"), String))
                        idEstadoDocumento = CInt(dt.Rows(iContEstados)("id_Estado_documento"))

                        If Not dt.Rows(iContEstados)("nombre_corto") Is DBNull.Value Then
                            m_frm.progressProcesos.TextAtStep(iContEstados) = nombreCorto
                        End If

                        ' Both branches light a step when the document's own states contain this
                        ' id. They differ only in the column name used in the filter, which the
                        ' TORTAFEN branch qualifies with estados_documentos.
                        If TORNERA = False Then
                            'Si en el dataset del Documento se ha encontrado un EstadoDocumento igual al que se está estudiando,
                            'se pinta la segunda barra
                            If m_dSetDocumento.Tables("EstadosDocumento").Select("id_estado_documento  = " _
                                  & idEstadoDocumento.ToString).GetLength(0) <> 0 Then
                                m_frm.progressProcesos.LitStep(iContEstados) = True
                            End If
                        Else                                                'Si estamos en TORTAFEN
                            If m_dSetDocumento.Tables("EstadosDocumento").Select("estados_documentos.id_estado_documento  = " _
                                  & idEstadoDocumento.ToString).GetLength(0) <> 0 Then
                                m_frm.progressProcesos.LitStep(iContEstados) = True
                            End If
                        End If


                    Next
                    m_frm.progressProcesos.Refresh()
                End If
            Else
                ' se trata de un documento nuevo, el progressbar se deshabilita
                m_frm.progressProcesos.TotalNumberOfSteps = 0
                ' Reached for a new document, or when the EstadosDocumento table is missing; zero
                ' steps leaves the bar empty.
                m_frm.progressProcesos.Refresh()
            End If
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            ' Loguear el error
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' y lanzar una excepcion ya logada
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#End Region


End Class
