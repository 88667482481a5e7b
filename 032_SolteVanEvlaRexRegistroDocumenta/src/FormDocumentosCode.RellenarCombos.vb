' Fills the document form's two data grids and its drop-down lists. The grids are bound to tables
' of the document DataSet m_dSetDocumento, while most lists are loaded from the client cache
' (CacheBDCliente) in the current resource language. Most list loaders share one shape: fetch into
' a fresh DataSet, unbind the combo, clear its items, bind the table and set display and value
' members. RellenarCombosFromCache loads the cache-based lists in a fixed order, starting with the
' title list, whose content depends on display mode, entry date, archive code prefix and
' m_iIdTituloDocumento. RellenarTitulo and RellenarComboTituloDocumento share m_iIdTituloDocumento
' and the m_bLanzarEvento flag, which is cleared while a title is selected from code. Unexpected
' errors are logged remotely and rethrown as LogSavedException, and already-logged ones pass
' through unchanged.
Imports System.Data

Imports Gui
Imports Gui.Forms
Imports Syncfusion
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports Gui.FormsC
Imports System.Windows.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.RegistroDocumental.Arquitectos

Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.DataManager
Imports Generic.Security
Imports Generic.Databases
Imports Generic.UtilityForms

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class FormDocumentosCode

#Region "Constantes"

#End Region 'Constantes

#Region "Variables miembro"

#End Region 'Variables miembro

#Region "Metodos privados"

    ''' <summary>
    ''' Binds the Encargantes table of the document DataSet to its grid, with cells editable but
    ''' rows neither added nor removed, and then checks the percentages. When the table is missing
    ''' it returns at once, so ComprobarPorcentajesEncargantes is not run either.
    ''' </summary>
    Private Sub RellenarListViewEncargantes()

        Try
            If m_dSetDocumento.Tables("Encargantes") Is Nothing Then Exit Sub
            With m_frm.winDataGridEncargantesDocumento
                ' Layout stays suspended while the columns are configured and is resumed at the
                ' end, so the column changes are not laid out one by one.
                .SuspendLayout()
                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False
                ' Binding must come first, because the cell types, format, widths and hidden flags
                ' that follow address bound columns by position and assume the table keeps its
                ' column order.
                .Bind(m_dSetDocumento.Tables("Encargantes"))
                .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(3, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(6, WinDataGrid.CellTypes.TextBox)
                'formato moneda grid
                DirectCast(.Binder.InternalColumns(4), GridBoundColumn).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .SetColWidth(4, 4, 270)
                .SetColWidth(3, 3, 80)
                ' The percentage column is shown only outside TORNERA and with the
                ' TORTAFEN_Consultar_porcentajes permission. Otherwise it gets width 0 and is
                ' hidden.
                If Not ComponentesDeServidor.Constantes.TORNERA AndAlso Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestorEconomico) Then
                    .SetColWidth(5, 5, 40)
                Else
                    .SetColWidth(5, 5, 0)
                    .SetColHidden(5, 5, True)
                End If
                ' Columns 1 and 2 are hidden, and the next line hides every column from 6 up to
                ' the bound column count, so the visible columns are 0, 3, 4 and, when allowed, 5.
                .SetColHidden(1, 2, True)
                .SetColHidden(6, .Binder.InternalColumns.Count, True)

                .ChangeLanguage(ResourcesPool.Manager)

                .Refresh()
                .ResumeLayout()
            End With
            'Comprobar los porcentajes de los encargantes
            ComprobarPorcentajesEncargantes()

        Catch oExc As LogSavedException
            ' An exception that was already logged is passed on unchanged; any other is logged
            ' remotely and replaced by a new LogSavedException, so callers see each error logged
            ' once. The same handler closes the methods below.
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same grid setup for the Profesionales table, but the whole body is skipped when the table is
    ''' absent. Column 6 is a combo cell and column 5 gets the currency format.
    ''' </summary>
    Private Sub RellenarListViewProfesionales()

        Try
            If Not m_dSetDocumento.Tables("Profesionales") Is Nothing Then

                With Me.m_frm.WinDataGridProfesionales
                    .SuspendLayout()
                    .EnableAddNew = False
                    .EnableEdit = True
                    .EnableRemove = False
                    .Bind(Me.m_dSetDocumento.Tables("Profesionales"))

                    .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(4, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(7, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(3, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(6, WinDataGrid.CellTypes.ComboBox)
                    .SetColumnCellType(13, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(5, WinDataGrid.CellTypes.TextBox)
                    .SetColumnCellType(12, WinDataGrid.CellTypes.TextBox)

                    'formato moneda grid
                    DirectCast(.Binder.InternalColumns(5), GridBoundColumn).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                    .SetColWidth(5, 5, 200)
                    .SetColWidth(3, 3, 70)
                    .SetColWidth(2, 2, 80)
                    .SetColWidth(4, 4, 50)
                    .SetColWidth(6, 6, 40)
                    .SetColWidth(7, 7, 40)

                    .SetColHidden(1, 1, True)
                    .SetColHidden(8, 8, True)
                    .SetColHidden(4, 4, True)
                    ' This range also covers columns 13 and 14. Column 13 can only become visible
                    ' because the flag branch below un-hides it afterwards, so that branch must
                    ' stay after this line.
                    .SetColHidden(8, .Binder.InternalColumns.Count, True)
                    .SetColHidden(14, 14, True)

                    'No puede estar visible si no esta activado tambien el flag de la entidad
                    .SetColHidden(7, 7, True)
                    ' When either flag is set, columns 7 and 13 are shown and 13 is widened to
                    ' 136. Otherwise 7 stays hidden from the line above and 13 is hidden again.
                    If m_bActivarProfesionales Or m_bNuevoModeloTrabajos Then
                        .SetColHidden(13, 13, False)
                        .SetColWidth(13, 13, 136)
                        .SetColHidden(7, 7, False)
                    Else
                        .SetColHidden(13, 13, True)
                    End If
                    ' In View mode the grid is put in the same View display mode as the form; in
                    ' other modes it is left as it is.
                    If m_frm.DisplayMode = DisplayModes.View Then .ChangeDisplayMode(DisplayModes.View)

                    .ChangeLanguage(ResourcesPool.Manager)

                    .Refresh()
                    .ResumeLayout()
                End With
            End If
        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the cache-based lists. The title list comes first and is built for Edit only when the
    ''' form is in Edit mode; any other display mode gets the View list.
    ''' </summary>
    Private Sub RellenarCombosFromCache()

        Try
            If m_frm.DisplayMode = DisplayModes.Edit Then
                RellenarComboTituloDocumento(DisplayModes.Edit)
            Else
                RellenarComboTituloDocumento(DisplayModes.View)
            End If

            RellenarComboTipoTramite()
            RellenarComboTratamiento()
            RellenarComboTrabajoDe()
            RellenarComboFuncionesGridColegiado()

            'Rellenar combos
            RellenarComboEstados()
            RellenarComboDelegaciones()

            'OBRA NUEVA
            RellenarComboTiposGruposObra()
            RellenarComboTiposAutorizacionMunicipal()

            RellenarComboFasesDocumentacion()

        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the functions table in the current language into m_dSetFunciones, replacing the
    ''' previous DataSet on each call. No control is bound here, so code reading m_dSetFunciones
    ''' sees the new instance only after this runs.
    ''' </summary>
    Private Sub RellenarComboFuncionesGridColegiado()
        Try
            m_dSetFunciones = New DataSet()
            Dim oBD As New CacheBDCliente
            oBD.DameTablaEnIdioma(m_dSetFunciones, "tipos_documentos_funciones_colegiados", "id_funcion", ResourcesPool.ActualLanguage)

        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the document's stored title and needs at least one row in the Documento table. A null
    ''' title id, or the CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE id, means a free-text title: the
    ''' text goes into the combo and m_iIdTituloDocumento stays -1, which
    ''' RellenarComboTituloDocumento treats as no title to reselect.
    ''' </summary>
    Private Sub RellenarTitulo()
        Try
            m_iIdTituloDocumento = -1
            If m_dSetDocumento.Tables("Documento").Rows(0)("id_Tipo_Documento_Titulo") Is DBNull.Value Then
                m_frm.comboTitulo.Text = CType(m_dSetDocumento.Tables("Documento").Rows(0)("titulo"), String)
            Else
                If m_dSetDocumento.Tables("Documento").Rows(0)("id_Tipo_Documento_Titulo") = CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE Then
                    m_frm.comboTitulo.Text = CType(m_dSetDocumento.Tables("Documento").Rows(0)("titulo"), String)
                Else
                    ' m_bLanzarEvento is cleared while the selection is set from code and
                    ' restored to its previous value right after.
                    Dim bLanzarEventoPrevio As Boolean = m_bLanzarEvento
                    m_bLanzarEvento = False
                    m_frm.comboTitulo.SelectedValue = m_dSetDocumento.Tables("Documento").Rows(0)("id_Tipo_Documento_Titulo")
                    ' Only this branch records the id, after the combo has been given it, so the
                    ' filtering and reselection in RellenarComboTituloDocumento work from a real
                    ' title id.
                    m_iIdTituloDocumento = CInt(m_dSetDocumento.Tables("Documento").Rows(0)("id_Tipo_Documento_Titulo"))
                    m_bLanzarEvento = bLanzarEventoPrevio
                End If
            End If

        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the processing types in the current language into comboTipoTramite. DataSource is
    ''' cleared before Items.Clear because a WinForms combo rejects item changes while it is bound;
    ''' the new table is bound before DisplayMember and ValueMember are set.
    ''' </summary>
    Private Sub RellenarComboTipoTramite()
        Try
            Dim dSet As New DataSet
            Dim oBD As New CacheBDCliente
            oBD.DameTablaEnIdioma(dSet, "tipos_documentos_visadotramite", "Id_Visado_Tramite", ResourcesPool.ActualLanguage)

            m_frm.comboTipoTramite.DataSource = Nothing
            m_frm.comboTipoTramite.Items.Clear()
            m_frm.comboTipoTramite.DataSource = dSet.Tables(0)
            m_frm.comboTipoTramite.DisplayMember = "Nombre"
            m_frm.comboTipoTramite.ValueMember = "tipos_documentos_visadotramite.Id_Visado_Tramite"

            dSet.Dispose()

        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the title list for the given mode and reselects the current title. In Edit mode the
    ''' list starts as the titles valid on the entry date and may then be narrowed by
    ''' physical-processing rules; in View mode the query-mode list is loaded without that
    ''' filtering.
    ''' </summary>
    Private Sub RellenarComboTituloDocumento(ByVal iMode As DisplayModes)
        Dim dSet As New DataSet
        Dim oBD As CacheBDCliente
        Dim itr As DataRow
        Dim drwTitulos As DataRow
        Dim bEsTramitacionFisicaTitulo As Boolean
        Dim exc As Exception

        Try
            oBD = New CacheBDCliente
            If iMode = DisplayModes.Edit Then
                ' The entry date goes through ToShortDateString and CDate, which drops its time of
                ' day, so titles are filtered by calendar date only.
                Try
                    'tipos_documentos_titulos --->> Fechas_Activacion
                    oBD.DameTablaSelect(dSet, "tipos_documentos_titulos", dbCmdSelectTitulosDocumentoVigentesSegunFecha(ResourcesPool.ActualLanguage, CDate(m_frm.dtPickerFechaEntrada.Value.ToShortDateString)))
                Catch exc
                    ' If the date-filtered query fails for any reason, the unfiltered title table
                    ' in the current language is loaded instead, so a failing query falls back
                    ' rather than aborting. The catch reuses the exc local declared above.
                    oBD.DameTablaEnIdioma(dSet, "tipos_documentos_titulos", "Id_Tipo_Documento_Titulo", ResourcesPool.ActualLanguage)
                End Try

                ' In the TORNERA build no physical-only filtering is applied and all
                ' titles valid on the date are offered.
                If Not ComponentesDeServidor.Constantes.TORNERA Then

                    'Si no tiene número de registro no es tramitado en VD
                    If m_frm.TextBoxExpedienteCodigoArchivo.Text <> "" Then

                        ' The first two letters (all of a one-character code) are compared
                        ' case-insensitively with the code of delegation 9.
                        If Strings.Left(m_frm.TextBoxExpedienteCodigoArchivo.Text, 2).ToUpper = DameCodigoDeIdDelegacion(9).ToUpper Then
                            ' New document with the matching prefix: every title whose
                            ' Tramitacion_Exclusiva_Fisica is not 1, nulls included, is deleted,
                            ' so only physical-only titles remain.
                            If m_frm.bEsDocumentoNuevo Then
                                For Each itr In dSet.Tables("tipos_documentos_titulos").Rows

                                    If Not itr("Tramitacion_Exclusiva_Fisica") Is DBNull.Value _
                                            AndAlso CInt(itr("Tramitacion_Exclusiva_Fisica")) = 1 Then
                                    Else
                                        ' Deleting inside the For Each relies on Delete only
                                        ' marking a loaded row as Deleted; the AcceptChanges call
                                        ' after the filtering then removes the marked rows before
                                        ' the table is bound.
                                        itr.Delete()
                                    End If
                                Next
                            Else
                                ' Existing document: title 95 skips the lookup, so
                                ' bEsTramitacionFisicaTitulo keeps its default False. Otherwise
                                ' the flag comes from the current title's own row but is forced
                                ' off when IdDocumento is below 200. A title not in the list (for
                                ' example a free-text title with id -1, where Select finds no row
                                ' and index 0 fails) or a null flag also gives False. Example:
                                ' title 12 with flag 1 and IdDocumento 350 gives True; the same
                                ' title with IdDocumento 150 gives False.
                                If m_iIdTituloDocumento <> 95 Then
                                    Try

                                        drwTitulos = dSet.Tables("tipos_documentos_titulos").Select("tipos_documentos_titulos.Id_Tipo_Documento_Titulo = " & m_iIdTituloDocumento)(0)
                                        bEsTramitacionFisicaTitulo = CType(drwTitulos("Tramitacion_Exclusiva_Fisica"), Integer) = 1
                                        If bEsTramitacionFisicaTitulo And m_frm.IdDocumento < 200 Then
                                            bEsTramitacionFisicaTitulo = False
                                        End If

                                    Catch exc
                                        bEsTramitacionFisicaTitulo = False
                                    End Try
                                End If
                                ' True narrows the list to physical-only titles, exactly as for a
                                ' new document.
                                If bEsTramitacionFisicaTitulo Then
                                    For Each itr In dSet.Tables("tipos_documentos_titulos").Rows
                                        If Not itr("Tramitacion_Exclusiva_Fisica") Is DBNull.Value _
                                                AndAlso CInt(itr("Tramitacion_Exclusiva_Fisica")) = 1 Then
                                        Else
                                            itr.Delete()
                                        End If
                                    Next
                                Else
                                    ' Otherwise only titles that are both physical-only and marked
                                    ' siempre_activo_gestion = 1 are removed; rows where either
                                    ' value is null or different stay.
                                    For Each itr In dSet.Tables("tipos_documentos_titulos").Rows
                                        If Not itr("Tramitacion_Exclusiva_Fisica") Is DBNull.Value _
                                                AndAlso CInt(itr("Tramitacion_Exclusiva_Fisica")) = 1 _
                                                AndAlso Not itr("siempre_activo_gestion") Is DBNull.Value _
                                                AndAlso itr("siempre_activo_gestion") = 1 Then
                                            itr.Delete()
                                        End If
                                    Next
                                End If
                            End If

                        End If
                        ' Runs whenever the archive code is not empty, even when the prefix did
                        ' not match and nothing was deleted, and it removes the rows marked above
                        ' so they never reach the combo.
                        dSet.AcceptChanges()
                    End If
                End If

            Else
                ' View mode reads a separate query table, and its list is not narrowed by date or
                ' archive code.
                oBD.DameTablaSelect(dSet, "Tipos_Documentos_Titulos_Modo_Consulta", dbCmdSelectTitulosDocumento(ResourcesPool.ActualLanguage, False))
            End If

            ' The combo is unbound before Items.Clear and then bound to the first table of the
            ' DataSet, which in Edit mode is the filtered tipos_documentos_titulos table.
            m_frm.comboTitulo.DataSource = Nothing
            m_frm.comboTitulo.Items.Clear()
            m_frm.comboTitulo.DataSource = dSet.Tables(0)
            m_frm.comboTitulo.DisplayMember = "Nombre"
            m_frm.comboTitulo.ValueMember = "tipos_documentos_titulos.Id_Tipo_Documento_Titulo"

            dSet.Dispose()

            ' Rebinding drops the selection, so the stored title is reselected, in either mode (a
            ' stored document's card refilled for editing kept only the title's text).
            ' Only positive ids are used, so a free-text title (-1) keeps its text.
            If iMode = DisplayModes.View OrElse Not m_frm.bEsDocumentoNuevo Then
                If m_iIdTituloDocumento > 0 Then
                    m_bLanzarEvento = False
                    m_frm.comboTitulo.SelectedValue = m_iIdTituloDocumento
                End If
            End If
        Catch oExc As LogSavedException
            Throw oExc
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Runs on every exit, so m_bLanzarEvento ends True even if it was False before this
            ' call; unlike RellenarTitulo, the earlier value is not restored.
            m_bLanzarEvento = True
        End Try
    End Sub

    ''' <summary>
    ''' Returns codigo_Delegacion from the first cached delegation row with the given id. With no
    ''' matching row the result stays Nothing. If the lookup itself throws, the error is logged and
    ''' the fixed code "VD" is returned instead of failing. Errors while loading the cache table go
    ''' to the outer handler.
    ''' </summary>
    Private Function DameCodigoDeIdDelegacion(ByVal iIdEntidadDel As Integer) As String
        Dim drDelegaciones As DataRow()
        Dim dsDelegaciones As DataSet
        Dim bdCache As CacheBDCliente
        Dim sdelegacion As String

        dsDelegaciones = New DataSet()
        bdCache = New CacheBDCliente()
        Try

            bdCache.DameTabla(dsDelegaciones, "DATOS_ENTIDADES_COLEGIOS_DELEGACIONES")
            Try
                drDelegaciones = dsDelegaciones.Tables("DATOS_ENTIDADES_COLEGIOS_DELEGACIONES").Select("id_entidad_delegacion=" & iIdEntidadDel.ToString())

                Dim iNumDeleg As Integer = drDelegaciones.GetLength(0)

                If iNumDeleg > 0 Then
                    sdelegacion = CStr(drDelegaciones(0).Item("codigo_Delegacion"))
                End If
            Catch exc As Exception
                SaveErrorInRemoteLogFile(exc)
                sdelegacion = "VD"
            End Try
            Return sdelegacion
        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same load-and-bind pattern, for the formats table in comboTratamiento.
    ''' </summary>
    Private Sub RellenarComboTratamiento()
        Try
            Dim dSet As New DataSet
            Dim oBD As New CacheBDCliente
            oBD.DameTablaEnIdioma(dSet, "tipos_formatos", "id_Formato", ResourcesPool.ActualLanguage)

            m_frm.comboTratamiento.DataSource = Nothing
            m_frm.comboTratamiento.Items.Clear()
            m_frm.comboTratamiento.DataSource = dSet.Tables(0)
            m_frm.comboTratamiento.DisplayMember = "Nombre"
            m_frm.comboTratamiento.ValueMember = "tipos_formatos.id_Formato"

            dSet.Dispose()

        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same load-and-bind pattern, for the work types in comboTrabajoDe.
    ''' </summary>
    Private Sub RellenarComboTrabajoDe()
        Try
            Dim dSet As New DataSet
            Dim oBD As New CacheBDCliente
            oBD.DameTablaEnIdioma(dSet, "tipos_documentos_trabajos", "Id_Tipo_Trabajo", ResourcesPool.ActualLanguage)

            m_frm.comboTrabajoDe.DataSource = Nothing
            m_frm.comboTrabajoDe.Items.Clear()
            m_frm.comboTrabajoDe.DataSource = dSet.Tables(0)
            m_frm.comboTrabajoDe.DisplayMember = "Nombre"
            m_frm.comboTrabajoDe.ValueMember = "tipos_documentos_trabajos.Id_Tipo_Trabajo"

            dSet.Dispose()

        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Binds the folder combo straight to the Carpetas table of the document DataSet, so it shows
    ''' the rows the document itself holds. Unlike RellenarComboCarpetasDocumentoNuevo, it does not
    ''' check that the table exists.
    ''' </summary>
    Private Sub RellenarComboCarpetas()
        Try
            m_frm.comboCarpeta.DataSource = Nothing
            m_frm.comboCarpeta.Items.Clear()
            m_frm.comboCarpeta.DataSource = m_dSetDocumento.Tables("Carpetas")
            m_frm.comboCarpeta.DisplayMember = "descripcion"
            m_frm.comboCarpeta.ValueMember = "id_carpeta"

        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the document's Carpetas table when both the DataSet and the table exist. Otherwise it
    ''' asks m_oDocumento for the folders of m_iIdExpediente in the current language and binds the
    ''' returned DataSet itself.
    ''' </summary>
    Private Sub RellenarComboCarpetasDocumentoNuevo()
        Dim dsetCarpetas As DataSet
        Try
            m_frm.comboCarpeta.DataSource = Nothing
            m_frm.comboCarpeta.Items.Clear()
            If Not m_dSetDocumento Is Nothing AndAlso Not m_dSetDocumento.Tables("Carpetas") Is Nothing Then
                m_frm.comboCarpeta.DataSource = m_dSetDocumento.Tables("Carpetas")
                m_frm.comboCarpeta.DisplayMember = "descripcion"
                m_frm.comboCarpeta.ValueMember = "id_carpeta"
            Else
                dsetCarpetas = m_oDocumento.ObtenerCarpetas(m_iIdExpediente, ResourcesPool.ActualLanguage)
                m_frm.comboCarpeta.DataSource = dsetCarpetas
                m_frm.comboCarpeta.DisplayMember = "descripcion"
                m_frm.comboCarpeta.ValueMember = "id_carpeta"
                dsetCarpetas.Dispose()
            End If

        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Binds the document states by table name rather than by index, and the DataSet is not
    ''' disposed here.
    ''' </summary>
    Private Sub RellenarComboEstados()
        Try
            Dim dSet As New DataSet
            Dim oBD As New CacheBDCliente
            oBD.DameTablaEnIdioma(dSet, "tipos_estados_documento", "id_estado_documento", ResourcesPool.ActualLanguage)

            m_frm.ComboEstados.DataSource = Nothing
            m_frm.ComboEstados.Items.Clear()
            m_frm.ComboEstados.DataSource = dSet.Tables("tipos_estados_documento")
            m_frm.ComboEstados.DisplayMember = "Nombre"
            m_frm.ComboEstados.ValueMember = "tipos_estados_documento.id_Estado_Documento"

        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the physical delegations through the query from Utilidades.sQueryIdDelegacionesFisicas
    ''' and shows their codes, with the delegation id as value. The combo is rebound without
    ''' clearing first, and the Finally only drops the cache reference.
    ''' </summary>
    Private Sub RellenarComboDelegaciones()
        Dim odbCache As CacheBDCliente
        Dim dsDelegaciones As DataSet

        dsDelegaciones = New DataSet()

        Try
            odbCache = New CacheBDCliente
            odbCache.DameTablaSelect(dsDelegaciones, "TIPOS_DELEGACIONES_FISICAS", Utilidades.sQueryIdDelegacionesFisicas())

            m_frm.ComboBoxEntregadoEn.DataSource = dsDelegaciones.Tables("TIPOS_DELEGACIONES_FISICAS")
            m_frm.ComboBoxEntregadoEn.DisplayMember = "Codigo_Delegacion"
            m_frm.ComboBoxEntregadoEn.ValueMember = "Id_Entidad_Delegacion"

        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        Finally
            odbCache = Nothing
        End Try
    End Sub

#Region "OBRA NUEVA"

    ''' <summary>
    ''' Same cache load, for the thematic group types of the OBRA NUEVA section, bound to
    ''' comboTipoGrupoObra by table name.
    ''' </summary>
    Private Sub RellenarComboTiposGruposObra()
        Dim odbCache As CacheBDCliente
        Dim dsTemp As DataSet

        dsTemp = New DataSet()

        Try
            odbCache = New CacheBDCliente
            odbCache.DameTablaEnIdioma(dsTemp, "Tipos_Wizard_Grupos_Tematicos", "id_tipo_grupo_tematico", ResourcesPool.ActualLanguage)

            m_frm.comboTipoGrupoObra.DataSource = dsTemp.Tables("Tipos_Wizard_Grupos_Tematicos")
            m_frm.comboTipoGrupoObra.DisplayMember = "Nombre"
            m_frm.comboTipoGrupoObra.ValueMember = "Tipos_Wizard_Grupos_Tematicos.Id_Tipo_Grupo_tematico"

        Catch oExc As LogSavedException
            Throw oExc
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException()
        Finally
            odbCache = Nothing
        End Try
    End Sub

#End Region 'OBRA NUEVA

#End Region 'Metodos privados

End Class
