' Shows, creates, edits and deletes one phase of an EstudioseguridadySalud for a document, keeping
' its data in a DataSet that is fetched from and saved through that server component.
' FormFaseSeguridadySalud_Load loads the translated lookup tables and fetches the phase. It then
' either shows an existing phase read-only or opens an empty one for entry, depending on whether
' NumeroOrden is -1. Two wizards add colegiados and other authors into grids bound directly to
' tables of the phase DataSet, and the lost-focus check on the colegiados grid keeps the button
' panel disabled until their percentages add up to exactly 100. buttonGuardar_Click inserts or
' updates the whole DataSet and returns the form to view mode, while Refrescar and
' ButtonCancelar_Click reload from the server and discard edits. Most methods rethrow
' LogSavedException unchanged and log any other exception remotely before replacing it with a
' LogSavedException.
Imports System
Imports System.Data
Imports System.Text
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.Entidades
Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.UtilityForms
Imports System.Collections
Imports Syncfusion.Windows.Forms.Grid

''' <summary>
''' Has no controls of its own: every member reads and writes controls of the
''' FormFaseSeguridadySalud given to the constructor, and all state is shared through the fields
''' below.
''' </summary>
Public Class FormFaseSeguridadySaludCode

#Region "Members"

    ' ===================================================================================================================
    '   Constants
    ' ===================================================================================================================

    Private Enum Columnas_Fase
        ''' <summary>
        ''' Positions of the fields in a phase row. RellenarDataSetFase builds an object array in
        ''' this order for Rows.Add, and SeleccionarValores, Refrescar and the Load handler read the
        ''' row by the same indexes, so this order must match the column order of the phase table
        ''' returned by the server.
        ''' </summary>
        id_orden
        id_fase_ss
        id_documento
        id_tipo_autor
        texto_descriptivo

    End Enum

    ''' <summary>
    ''' Zero-based positions of the colegiados table columns; grid column indexes add 1 to them
    ''' because column 0 of the bound grid is the row header.
    ''' </summary>
    Private Enum Columnas_Colegiado
        Id_Colegiado
        Nombre
        nif
        Porcentaje
    End Enum

    ''' <summary>
    ''' Pixel widths for the colegiados grid, named like Columnas_Colegiado; RellenarGridColegiados
    ''' applies each one to grid column Columnas_Colegiado value + 1.
    ''' </summary>
    Private Enum Ancho_Columnas_Colegiados
        Id_Colegiado = 70
        Nombre = 300
        nif = 100
        Porcentaje = 70
    End Enum

    ''' <summary>
    ''' Pixel widths for the other-authors grid; Id_Autor has no entry because
    ''' RellenarGridOtrosAutores sets that column to width 0 to hide it.
    ''' </summary>
    Private Enum Ancho_Columnas_Autores
        Nombre_Autor = 350
        Id_Tipo_Autor = 250
    End Enum

    ''' <summary>
    ''' Zero-based positions of the other-authors table columns, used both to fill new rows and,
    ''' plus 1 for the row header, to address grid columns.
    ''' </summary>
    Private Enum Columnas_Autores
        Id_Autor
        Nombre_Autor
        Id_Tipo_Autor
    End Enum

    ''' <summary>
    ''' Indexes of the items in the first group of the form's context menu, which the mode-switching
    ''' methods enable and disable as a set; the order must follow the menu's item order.
    ''' </summary>
    Private Enum OpcionesMenu
        EditarFase
        AgregarColegiado
        AgregarAutor
        Eliminar
        refrescar
    End Enum
    ' ===================================================================================================================
    '   Class variables
    ' ===================================================================================================================
    Public Event FormShow(frm As WinForm, bTieneHijos As Boolean)

    ''' <summary>
    ''' Translated lookup tables for phase types and author types, filled by CargarTiposCache at
    ''' load and bound to both combos and to the author-type combo column; Refrescar does not reload
    ''' them.
    ''' </summary>
    Private dSetTipos As DataSet

    ''' <summary>
    ''' Wizard instances recreated each time the matching MostrarWizard...ESS method runs;
    ''' WithEvents connects their UserChoice event to the handlers near the end of the class.
    ''' </summary>
    Private WithEvents m_oFormWizardColegiados As FormWizard
    Private WithEvents m_oFormWizardOtrosAutores As FormWizard
    ''' <summary>
    ''' Messages from the last percentage check, where empty means the percentages are valid. It is
    ''' written by gridColegiados_CurrentCellControlLostFocus and read by
    ''' gridColegiados_PrepareViewStyleInfo, which creates it empty if painting comes first.
    ''' </summary>
    Private sbErroresNegocioPorcentaje As StringBuilder

    Private m_frmFormFases As FormFaseSeguridadySalud
    ''' <summary>
    ''' Current phase as returned by the server: the phase row plus the colegiados, other-authors
    ''' and DelegacionTramite tables. The grids are bound to its tables, so wizard additions edit it
    ''' in place, and ObtenerFase replaces the whole object, dropping any unsaved rows.
    ''' </summary>
    Private dSetFase As DataSet
    Private Const TABLA_FASES As String = "Tipos_Fases_SS"
    ''' <summary>
    ''' Range for a single percentage cell; MAXIMO_PORCENTAJE is also the exact total the colegiados
    ''' percentages must reach.
    ''' </summary>
    Private Const MINIMO_PORCENTAJE As Integer = 0
    Private Const MAXIMO_PORCENTAJE As Integer = 100
    Private Const TABLA_COLEGIADOS_PARA_VISUALIZAR As String = "Estudios_Seguridad_Salud_Colegiados"
    Private Const TABLA_OTROS_AUTORES As String = "Estudios_Seguridad_Salud_Autores"
    Private Const TABLA_TIPOS_AUTORES As String = "Tipos_Estudios_Seguridad_Salud_Autores"
    Private Const CAMPO_ID_TIPOS_FASES As String = "Id_Fase_SS"
    Private Const CAMPO_ID_TIPOS_AUTORES As String = "Id_Tipo_Autor"
    Private Const CAMPO_ID_ORDEN As String = "Id_Orden"
    Private Const CAMPO_ID_DOCUMENTO As String = "Id_Documento"
    Private Const CAMPO_COMENTARIO As String = "TextoDescriptivo"
    Private Const TABLA_FASE As String = "Fase_ESS"
#End Region   'Members


#Region "Constructor"
    ''' <summary>
    ''' Only stores the owning form; no data is loaded until FormFaseSeguridadySalud_Load runs.
    ''' </summary>
    Public Sub New(ByRef frmFases As FormFaseSeguridadySalud)
        Me.m_frmFormFases = frmFases
    End Sub
#End Region

#Region "CompruebaCamposObligatorios()"
    ''' <summary>
    ''' Returns True only when both the responsible combo and the phase-type combo have a selected
    ''' value. Otherwise it shows the missing-data message, moves focus to the phase-type combo and
    ''' returns False, so buttonGuardar_Click saves nothing.
    ''' </summary>
    Private Function CompruebaCamposObligatorios() As Boolean
        Dim DevValue As Boolean

        Try
            DevValue = True
            If Not m_frmFormFases.comboResponsable.SelectedValue Is Nothing Then
                If m_frmFormFases.comboTipoFase.SelectedValue Is Nothing Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                    m_frmFormFases.comboTipoFase.Focus()
                    DevValue = False
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextFaltanDatos"))
                m_frmFormFases.comboTipoFase.Focus()
                DevValue = False
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
        Return Devvalue
    End Function
#End Region

#Region "RellenarDataSetFase"
    ''' <summary>
    ''' Runs only for a new phase. It appends one row to the phase table in Columnas_Fase order,
    ''' taking the order number (still -1 at this point), the two combo values, the document id and
    ''' the description text.
    ''' </summary>
    Private Sub RellenarDataSetFase()
        ' An upper bound of 4 gives five slots, one per Columnas_Fase member.
        Dim Rowcursor(4) As Object

        Try
            Rowcursor(Columnas_Fase.id_orden) = m_frmFormFases.NumeroOrden
            Rowcursor(Columnas_Fase.id_fase_ss) = m_frmFormFases.comboTipoFase.SelectedValue
            Rowcursor(Columnas_Fase.id_documento) = m_frmFormFases.IdDocumento
            Rowcursor(Columnas_Fase.id_tipo_autor) = m_frmFormFases.comboResponsable.SelectedValue
            Rowcursor(Columnas_Fase.texto_descriptivo) = m_frmFormFases.rtextTextoDescriptivo.Text

            ' Rows.Add with an object array assigns values to columns by position, so the array
            ' order above must follow the table's column order.
            dSetFase.Tables(TABLA_FASE).Rows.Add(Rowcursor)

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not Rowcursor Is Nothing Then
                Rowcursor = Nothing
            End If
        End Try
    End Sub
#End Region

#Region "ActualizardSetFase"
    ''' <summary>
    ''' Runs only for a saved phase. It compares the first row of the phase DataSet with the form
    ''' and writes the three editable values back only if at least one differs, so an unchanged
    ''' phase keeps its unmodified row state when sent to the server.
    ''' </summary>
    Private Sub ActualizardSetFase()
        Dim dRowCursor As DataRow
        Dim sActualizar As Boolean

        Try
            dRowCursor = dSetFase.Tables(0).Rows(0)
            If m_frmFormFases.comboResponsable.SelectedValue <> dRowCursor(CAMPO_ID_TIPOS_AUTORES) Then
                sActualizar = True
            ElseIf (m_frmFormFases.comboTipoFase.SelectedValue <> dRowCursor(CAMPO_ID_TIPOS_FASES)) Then
                sActualizar = True
            Else
                ' A stored NULL description counts as changed only if the trimmed text is not
                ' empty. For example, a NULL comment with "   " in the box leaves the row
                ' untouched, while "abc" marks it for update.
                If IsDBNull(dRowCursor(CAMPO_COMENTARIO)) Then
                    If (m_frmFormFases.rtextTextoDescriptivo.Text.Trim <> "") Then
                        sActualizar = True
                    End If
                ElseIf (m_frmFormFases.rtextTextoDescriptivo.Text.Trim <> dRowCursor(CAMPO_COMENTARIO)) Then
                    sActualizar = True
                End If
            End If
            If sActualizar Then
                ' The description is stored trimmed, so leading and trailing spaces never reach
                ' the row.
                dRowCursor(CAMPO_COMENTARIO) = m_frmFormFases.rtextTextoDescriptivo.Text.Trim
                dRowCursor(CAMPO_ID_TIPOS_AUTORES) = m_frmFormFases.comboResponsable.SelectedValue
                dRowCursor(CAMPO_ID_TIPOS_FASES) = m_frmFormFases.comboTipoFase.SelectedValue
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "ObtenerFase"
    ''' <summary>
    ''' Fetches the phase DataSet for the form's expediente, document, order number and phase id and
    ''' replaces dSetFase with it; both the existing-phase and new-phase branches of the load and
    ''' refresh logic read from the result.
    ''' </summary>
    Private Sub ObtenerFase()

        Dim objEstudio As SolteVan.ComponentesDeServidor.RegistroDocumental.EstudioseguridadySalud

        Try
            objEstudio = New SolteVan.ComponentesDeServidor.RegistroDocumental.EstudioseguridadySalud

            dSetFase = New DataSet()

            dSetFase = objEstudio.DameInformacionDeFase(m_frmFormFases.IdExpediente, m_frmFormFases.IdDocumento, m_frmFormFases.NumeroOrden, m_frmFormFases.IdFase)


        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
#End Region

#Region "HabilitarBotones()"
    ''' <summary>
    ''' Enables the button panel; called when the form enters an editable state and when the
    ''' percentage check finds no errors.
    ''' </summary>
    Friend Sub HabilitarBotones()
        Try
            m_frmFormFases.panelBotones.Enabled = True
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "DeshabilitarBotones()"
    ''' <summary>
    ''' Disables the button panel; besides the switches to view mode, the percentage check and the
    ''' grid paint handler call it while percentage errors are pending.
    ''' </summary>
    Friend Sub DeshabilitarBotones()
        Try
            m_frmFormFases.panelBotones.Enabled = False
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Cargar Tipos Cache"
    ''' <summary>
    ''' Loads the phase-type and author-type tables in the current UI language into a fresh
    ''' dSetTipos. It must run before RellenarControles, whose combos and grid combo column bind to
    ''' these tables.
    ''' </summary>
    Private Sub CargarTiposCache()
        Dim cache As CacheBDCliente
        Try
            cache = New CacheBDCliente()
            dSetTipos = New DataSet()
            cache.DameTablaEnIdioma(dSetTipos, TABLA_FASES, CAMPO_ID_TIPOS_FASES, ResourcesPool.ActualLanguage)
            cache.DameTablaEnIdioma(dSetTipos, TABLA_TIPOS_AUTORES, CAMPO_ID_TIPOS_AUTORES, ResourcesPool.ActualLanguage)
            ' Renames the first column of the author-type table to Id_Tipo_Autor, the name of the
            ' author-type field in the phase row; the combos and the grid combo column take their
            ' value member from this first column.
            dSetTipos.Tables(TABLA_TIPOS_AUTORES).Columns(0).ColumnName = CAMPO_ID_TIPOS_AUTORES

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            cache = Nothing
        End Try
    End Sub

#End Region

#Region "Añadir fila a dSet colegiados"
    ''' <summary>
    ''' Appends one colegiado chosen in the wizard to the table bound to gridColegiados. Because the
    ''' grid's DataSource is the TABLA_COLEGIADOS_PARA_VISUALIZAR table of dSetFase, the new row
    ''' lands in that DataSet and is sent on the next save.
    ''' </summary>
    Private Sub AñadirFiladSetColegiados(ByVal dRow As DataRow, ByVal fPorcentaje As Double)
        Dim dRowCursor As DataRow

        Try
            ' BeginUpdate and EndUpdate suppress repaints while the row is added and redraw once
            ' at the end.
            m_frmFormFases.gridColegiados.BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

            'Activamos el modo de inserción
            m_frmFormFases.gridColegiados.EnableAddNew = True

            ' NewRow comes from the bound DataTable, so the row has that table's schema;
            ' RellenarGridColegiados must have bound the grid before this runs.
            dRowCursor = CType(m_frmFormFases.gridColegiados.Binder.DataSource.NewRow(), DataRow)
            ' Copies fields 1, 4 and 5 of the wizard row by position, so these indexes depend on
            ' the wizard keeping that row layout.
            dRowCursor(Columnas_Colegiado.Id_Colegiado) = dRow.ItemArray(1)
            dRowCursor(Columnas_Colegiado.Nombre) = dRow.ItemArray(4)
            dRowCursor(Columnas_Colegiado.nif) = dRow.ItemArray(5)
            ' The percentage is not validated here; the total is checked only when the percentage
            ' cell editor loses focus.
            dRowCursor(Columnas_Colegiado.Porcentaje) = fPorcentaje

            'inserto en la tabla
            m_frmFormFases.gridColegiados.Binder.DataSource.Rows.Add(dRowCursor)

            'Desactivamos el modo de inserción
            m_frmFormFases.gridColegiados.EnableAddNew = False
            m_frmFormFases.gridColegiados.EndUpdate(True)

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dRowCursor = Nothing
        End Try
    End Sub
#End Region

#Region "Añadir fila dSet otros autores"
    ''' <summary>
    ''' Appends an author entered in the wizard to the table bound to gridOtrosAutores, which is the
    ''' TABLA_OTROS_AUTORES table of dSetFase.
    ''' </summary>
    Private Sub AñadirFiladSetOtrosAutores(ByVal sNombreAutor As String, ByVal iTipoAutor As Integer)
        Dim dRowCursor As DataRow

        Try
            With m_frmFormFases.gridOtrosAutores
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                'Activamos el modo de inserción
                .EnableAddNew = True

                dRowCursor = CType(m_frmFormFases.gridOtrosAutores.Binder.DataSource.NewRow(), DataRow)
                ' The local id is one more than the current row count: with two authors already in
                ' the table, the new one gets 3. Rows added earlier in the session are counted
                ' because they live in the same table.
                dRowCursor(Columnas_Autores.Id_Autor) = dSetFase.Tables(TABLA_OTROS_AUTORES).Rows.Count + 1
                dRowCursor(Columnas_Autores.Nombre_Autor) = sNombreAutor
                dRowCursor(Columnas_Autores.Id_Tipo_Autor) = iTipoAutor

                'inserto en la tabla
                .Binder.DataSource.Rows.Add(dRowCursor)

                'Desactivamos el modo de inserción
                .EnableAddNew = False
                .EndUpdate(True)

            End With

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dRowCursor = Nothing
        End Try
    End Sub
#End Region

#Region "Rellenar Controles a partir del DataSet de Fases"
    ''' <summary>
    ''' Copies the header values held on the form into their read-only boxes, then binds both combos
    ''' and both grids. It runs after ObtenerFase because the grids bind to tables of the new
    ''' dSetFase.
    ''' </summary>
    Private Sub RellenarControles()
        Try

            m_frmFormFases.textCodigoExpediente.Text = m_frmFormFases.CodigoExpediente
            m_frmFormFases.textDocumento.Text = m_frmFormFases.NombreDocumento
            m_frmFormFases.textFechaVisado.Text = m_frmFormFases.FechaVisado
            m_frmFormFases.dtPickerMuestraFechaEntrada.Value = m_frmFormFases.FechaEntrada
            ' The entry date is shown but never editable.
            m_frmFormFases.dtPickerMuestraFechaEntrada.ChangeDisplayMode(DisplayModes.View)
            m_frmFormFases.TextBoxOrden.Text = CStr(m_frmFormFases.NumeroOrden())
            ' Rebinding the combos resets their selection, which is why callers run
            ' SeleccionarValores afterwards for an existing phase.
            RellenarComboTipoFase()
            RellenarComboTipoAutor()
            RellenarGridColegiados()
            RellenarGridOtrosAutores()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Seleccionar valores de los controles"
    ''' <summary>
    ''' Selects the stored phase type and author type in the combos by reading the first row of the
    ''' first table at the Columnas_Fase positions. That row must exist, and callers only reach this
    ''' when NumeroOrden is not -1.
    ''' </summary>
    Private Sub SeleccionarValores()
        Try

            m_frmFormFases.comboTipoFase.SelectedValue = CType(dSetFase.Tables(0).Rows(0)(Columnas_Fase.id_fase_ss), Integer)
            m_frmFormFases.comboResponsable.SelectedValue = CType(dSetFase.Tables(0).Rows(0)(Columnas_Fase.id_tipo_autor), Integer)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "RellenarGridColegiados"
    ''' <summary>
    ''' Binds gridColegiados to the colegiados table of dSetFase and sets it up: fixed column
    ''' widths, the percentage column as the only editable one with a 0 to 100 range, and headers
    ''' translated through the resources manager.
    ''' </summary>
    Private Sub RellenarGridColegiados()
        Dim col As GridBoundColumn
        Try
            With m_frmFormFases.gridColegiados
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                'Desactivamos la entrada de datos por pantalla
                .EnableAddNew = False

                ' Setting DataSource rebuilds the bound columns, so the widths and styles below
                ' have to be applied after it.
                .Binder.DataSource = dSetFase.Tables(TABLA_COLEGIADOS_PARA_VISUALIZAR)
                .AllowResizeToFit = False
                'Si no le damos fórmula, no deja redimensionar
                'Establecemos el ancho de cada columna. El código pasa por el handle ColumnWidthChanged
                With .Model
                    ' ColWidths is indexed by grid column, one past the table column because
                    ' column 0 is the row header; for example, Nombre (1) sets grid column 2 to
                    ' 300.
                    .ColWidths(Columnas_Colegiado.Nombre + 1) = Ancho_Columnas_Colegiados.Nombre
                    .ColWidths(Columnas_Colegiado.Id_Colegiado + 1) = Ancho_Columnas_Colegiados.Id_Colegiado
                    .ColWidths(Columnas_Colegiado.nif + 1) = Ancho_Columnas_Colegiados.nif
                    .ColWidths(Columnas_Colegiado.Porcentaje + 1) = Ancho_Columnas_Colegiados.Porcentaje
                End With

                With .Binder.InternalColumns(Columnas_Colegiado.Id_Colegiado)
                    .ReadOnly = True
                End With
                'Cambiamos la columna porcentaje a CellType numérica.
                .SetColumnCellType(Columnas_Colegiado.Porcentaje, WinDataGrid.CellTypes.TextBox)
                'Establecemos los valores mínimos y máximos de la columna
                With .Binder.InternalColumns(Columnas_Colegiado.Porcentaje)
                    ' Minimum and maximum limit each cell on its own; the required total of 100 is
                    ' enforced separately in gridColegiados_CurrentCellControlLostFocus.
                    With .StyleInfo
                        .ReadOnly = False
                        .ValidateValue.Minimum = MINIMO_PORCENTAJE
                        .ValidateValue.Maximum = MAXIMO_PORCENTAJE
                    End With
                End With
                'Desactivamos la entrada de datos por pantalla
                .EnableAddNew = False
                'Desactivamos la edición en las columnas
                .Binder.InternalColumns(Columnas_Colegiado.Id_Colegiado).StyleInfo.Clickable = False
                ' Non-clickable cells keep the id, nif and name columns from being entered,
                ' leaving the percentage as the only cell a user can edit.
                .Binder.InternalColumns(Columnas_Colegiado.nif).StyleInfo.Clickable = False
                .Binder.InternalColumns(Columnas_Colegiado.Nombre).StyleInfo.Clickable = False
                .SetColumnCellType(Columnas_Colegiado.Id_Colegiado, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas_Colegiado.nif, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas_Colegiado.Nombre, WinDataGrid.CellTypes.TextBox)

                'Cambiar el idioma de las cabeceras de las columnas.
                .ChangeLanguage(ResourcesPool.Manager)
                .EndUpdate(True)
            End With

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not col Is Nothing Then
                col.Dispose()
            End If
        End Try
    End Sub

#End Region

#Region "RellenarGridOtrosAutores"
    ''' <summary>
    ''' Binds gridOtrosAutores to the other-authors table of dSetFase, hides the local id column and
    ''' turns the author-type column into a combo over the translated author-type lookup, so each
    ''' stored type id is shown by its name.
    ''' </summary>
    Private Sub RellenarGridOtrosAutores()
        Dim col As GridBoundColumn

        Try
            With m_frmFormFases.gridOtrosAutores
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                .AllowResizeToFit = False
                'Desactivamos la entrada de datos por pantalla
                .EnableAddNew = False

                .Binder.DataSource = dSetFase.Tables(TABLA_OTROS_AUTORES)
                'Si no le damos fórmula, no deja redimensionar
                'Establecemos el ancho de cada columna. El código pasa por el handle ColumnWidthChanged
                With .Model
                    'Ocultamos la columna de Id_Autor
                    .ColWidths(Columnas_Autores.Id_Autor + 1) = 0
                    .ColWidths(Columnas_Autores.Nombre_Autor + 1) = Ancho_Columnas_Autores.Nombre_Autor
                    .ColWidths(Columnas_Autores.Id_Tipo_Autor + 1) = Ancho_Columnas_Autores.Id_Tipo_Autor
                End With

                ' The combo column depends on dSetTipos, so CargarTiposCache must have run first.
                .SetColumnCellType(Columnas_Autores.Id_Tipo_Autor, WinDataGrid.CellTypes.ComboBox)

                With .Binder.InternalColumns(Columnas_Autores.Id_Tipo_Autor)
                    With .StyleInfo
                        .DataSource = dSetTipos.Tables(TABLA_TIPOS_AUTORES)
                        ' Column 0, renamed to Id_Tipo_Autor in CargarTiposCache, supplies the ids
                        ' stored in the table; column 1 supplies the displayed text.
                        .ValueMember = dSetTipos.Tables(TABLA_TIPOS_AUTORES).Columns(0).ColumnName
                        .DisplayMember = dSetTipos.Tables(TABLA_TIPOS_AUTORES).Columns(1).ColumnName
                    End With
                End With

                'Cambiar el idioma de las cabeceras de las columnas.
                .ChangeLanguage(ResourcesPool.Manager)
                .EndUpdate(True)
            End With
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not col Is Nothing Then
                col.Dispose()
            End If
        End Try
    End Sub
#End Region

#Region "RellenarComboTipoFase"
    ''' <summary>
    ''' Rebinds the phase-type combo to the lookup table, taking values from column 0 and text from
    ''' column 1. Unlike the other methods, any exception other than LogSavedException is not logged
    ''' and makes it return False, and RellenarControles does not read the returned value.
    ''' </summary>
    Private Function RellenarComboTipoFase()

        Try
            'Volvemos a rellenar el combo
            m_frmFormFases.comboTipoFase.DataSource = Nothing
            ' Items is cleared only after DataSource was set to Nothing, because the Items of a
            ' bound combo cannot be modified.
            m_frmFormFases.comboTipoFase.Items.Clear()
            m_frmFormFases.comboTipoFase.DataSource = dSetTipos.Tables(TABLA_FASES)
            m_frmFormFases.comboTipoFase.DisplayMember = dSetTipos.Tables(TABLA_FASES).Columns(1).ColumnName
            m_frmFormFases.comboTipoFase.ValueMember = dSetTipos.Tables(TABLA_FASES).Columns(0).ColumnName
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region

#Region "RellenarComboTipoAutor"
    ''' <summary>
    ''' Same rebinding for the responsible combo over the author-type lookup table; failures here
    ''' are logged and rethrown.
    ''' </summary>
    Private Sub RellenarComboTipoAutor()
        Try
            'Volvemos a rellenar el combo
            m_frmFormFases.comboResponsable.DataSource = Nothing
            m_frmFormFases.comboResponsable.Items.Clear()
            m_frmFormFases.comboResponsable.DataSource = dSetTipos.Tables(TABLA_TIPOS_AUTORES)
            m_frmFormFases.comboResponsable.DisplayMember = dSetTipos.Tables(TABLA_TIPOS_AUTORES).Columns(1).ColumnName
            m_frmFormFases.comboResponsable.ValueMember = dSetTipos.Tables(TABLA_TIPOS_AUTORES).Columns(0).ColumnName
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Controles en modo consulta delegación"
    ''' <summary>
    ''' Read-only mode for users without edit permission on the delegation. It disables Save and the
    ''' whole context menu after the load or refresh logic has already set their states.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            m_frmFormFases.buttonGuardar.Enabled = False
            m_frmFormFases.WinContextMenu.Enabled = False
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "buttonGuardar_Click()"
    ''' <summary>
    ''' Saves the phase once the required combos are filled. NumeroOrden -1 marks a phase never
    ''' saved, which is inserted; any other value updates the existing phase. Both branches call
    ''' AcceptChanges after the server call so later changes are measured from the saved state, then
    ''' switch the form to view mode and disable the button panel.
    ''' </summary>
    Friend Sub buttonGuardar_Click()
        Dim objFases As SolteVan.ComponentesDeServidor.RegistroDocumental.EstudioseguridadySalud
        Try
            objFases = New SolteVan.ComponentesDeServidor.RegistroDocumental.EstudioseguridadySalud
            If CompruebaCamposObligatorios() Then
                'Si tiene clave principal, actualizar
                If (Not m_frmFormFases.NumeroOrden = -1) Then
                    ' Copies changed header values into the phase row before the whole DataSet,
                    ' including rows added in the grids, is sent.
                    ActualizardSetFase()
                    objFases.ActualizacionIntegraFase(m_frmFormFases.IdExpediente, m_frmFormFases.IdDocumento, m_frmFormFases.NumeroOrden, _
                        m_frmFormFases.FechaEntrada, dSetFase, EstadoDeUsuario.UsuarioConectado)

                    dSetFase.AcceptChanges()

                    m_frmFormFases.ChangeDisplayMode(DisplayModes.View)
                    ' After an update, adding colegiados or authors needs Edit again, while delete
                    ' and refresh stay available.
                    With CType(m_frmFormFases.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)
                        .Item(OpcionesMenu.EditarFase).Enabled = True
                        .Item(OpcionesMenu.AgregarAutor).Enabled = False
                        .Item(OpcionesMenu.AgregarColegiado).Enabled = False
                        .Item(OpcionesMenu.Eliminar).Enabled = True
                        .Item(OpcionesMenu.refrescar).Enabled = True
                    End With
                    DeshabilitarBotones()
                Else
                    ' The new row carries NumeroOrden -1. The server returns the real order
                    ' number, which becomes the form's key for later updates, refreshes and
                    ' deletion.
                    RellenarDataSetFase()
                    m_frmFormFases.NumeroOrden() = objFases.InsertaNuevaFase(m_frmFormFases.IdExpediente, m_frmFormFases.IdDocumento, _
                        m_frmFormFases.FechaEntrada, dSetFase, EstadoDeUsuario.UsuarioConectado)
                    dSetFase.AcceptChanges()
                    m_frmFormFases.TextBoxOrden.Text = CStr(m_frmFormFases.NumeroOrden())
                    ' IdFase is taken from the first row of the first table, the phase row just
                    ' added.
                    m_frmFormFases.IdFase = CType(dSetFase.Tables(0).Rows(0)(Columnas_Fase.id_fase_ss), Integer)
                    ' After an insert, participants can be added straight away, and refresh stays
                    ' disabled.
                    With CType(m_frmFormFases.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)
                        .Item(OpcionesMenu.EditarFase).Enabled = True
                        .Item(OpcionesMenu.AgregarAutor).Enabled = True
                        .Item(OpcionesMenu.AgregarColegiado).Enabled = True
                        .Item(OpcionesMenu.Eliminar).Enabled = True
                        .Item(OpcionesMenu.refrescar).Enabled = False
                    End With
                    DeshabilitarBotones()
                    m_frmFormFases.ChangeDisplayMode(DisplayModes.View)
                End If

                ' The order number is shown only once the phase has one.
                m_frmFormFases.TextBoxOrden.Visible = True
                m_frmFormFases.LabelOrden.Visible = True

            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
#End Region

#Region "MostrarWizardColegiados"
    ''' <summary>
    ''' Opens the colegiados wizard by raising FormShow for the host to display it. The wizard gets
    ''' the current colegiados table, or Nothing when no phase DataSet is loaded, and its selection
    ''' comes back through m_oFormWizardColegiados_UserChoice. The method also puts the participants
    ''' group in edit mode and enables the button panel.
    ''' </summary>
    Friend Sub MostrarWizardColegiadosESS(ByVal sender As Object, ByVal e As EventArgs)

        Try

            If Not dSetFase Is Nothing Then
                m_oFormWizardColegiados = Utilidades.GetWizardColegiadoSS(dSetFase.Tables(TABLA_COLEGIADOS_PARA_VISUALIZAR))
            Else
                m_oFormWizardColegiados = Utilidades.GetWizardColegiadoSS(Nothing)
            End If
            RaiseEvent FormShow(CType(m_oFormWizardColegiados, WinForm), False)

            m_frmFormFases.groupParticipantes.ChangeDisplayMode(DisplayModes.Edit)

            HabilitarBotones()

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "MostrarWizardOtrosAutores"
    ''' <summary>
    ''' Opens the other-authors wizard the same way, and its result arrives in
    ''' m_oFormWizardOtrosAutores_UserChoice. The table is read from dSetFase, so a phase DataSet
    ''' must already be loaded.
    ''' </summary>
    Friend Sub MostrarWizardOtrosAutoresESS(ByVal sender As Object, ByVal e As EventArgs)

        Try
            m_oFormWizardOtrosAutores = Utilidades.GetWizardAutorSS(dSetFase.Tables(TABLA_TIPOS_AUTORES))
            RaiseEvent FormShow(CType(m_oFormWizardOtrosAutores, WinForm), False)

            m_frmFormFases.groupParticipantes.ChangeDisplayMode(DisplayModes.Edit)

            HabilitarBotones()

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Refrescar"
    ''' <summary>
    ''' Reloads the phase from the server and repeats the load logic, reusing the lookup tables
    ''' loaded at startup. An existing phase is shown read-only with Edit, Refresh and Delete
    ''' enabled, while a new one is reopened for entry with adding participants allowed. Any unsaved
    ''' grid rows are lost because dSetFase is replaced.
    ''' </summary>
    Friend Sub Refrescar()
        Try
            ObtenerFase()
            If (Not m_frmFormFases.NumeroOrden = -1) Then
                m_frmFormFases.comboTipoFase.SelectedValue = dSetFase.Tables(TABLA_FASE).Rows(0)(Columnas_Fase.id_fase_ss)
                m_frmFormFases.comboResponsable.SelectedValue = dSetFase.Tables(TABLA_FASE).Rows(0)(Columnas_Fase.id_tipo_autor)
                m_frmFormFases.rtextTextoDescriptivo.Text = CStr(dSetFase.Tables(TABLA_FASE).Rows(0)(Columnas_Fase.texto_descriptivo))

                m_frmFormFases.ChangeDisplayMode(DisplayModes.View)
                m_frmFormFases.groupDatosGeneralesESS.ChangeDisplayMode(DisplayModes.View)
                m_frmFormFases.groupParticipantes.ChangeDisplayMode(DisplayModes.View)

                With CType(m_frmFormFases.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)
                    .Item(OpcionesMenu.EditarFase).Enabled = True
                    .Item(OpcionesMenu.AgregarAutor).Enabled = False
                    .Item(OpcionesMenu.AgregarColegiado).Enabled = False
                    .Item(OpcionesMenu.refrescar).Enabled = True
                    .Item(OpcionesMenu.Eliminar).Enabled = True
                End With

                DeshabilitarBotones()

                ' RellenarControles rebinds the combos, which resets their selection, so
                ' SeleccionarValores restores it from the phase row afterwards.
                RellenarControles()
                m_frmFormFases.TextBoxOrden.ChangeDisplayMode(DisplayModes.View)
                SeleccionarValores()
            Else
                m_frmFormFases.ChangeDisplayMode(DisplayModes.Edit)
                m_frmFormFases.groupDatosGeneralesESS.ChangeDisplayMode(DisplayModes.Edit)
                m_frmFormFases.groupParticipantes.ChangeDisplayMode(DisplayModes.View)

                With CType(m_frmFormFases.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)
                    .Item(OpcionesMenu.EditarFase).Enabled = False
                    .Item(OpcionesMenu.AgregarAutor).Enabled = True
                    .Item(OpcionesMenu.AgregarColegiado).Enabled = True
                    .Item(OpcionesMenu.refrescar).Enabled = False
                    .Item(OpcionesMenu.Eliminar).Enabled = False
                End With

                HabilitarBotones()

                RellenarControles()
                m_frmFormFases.TextBoxOrden.Visible = False
                m_frmFormFases.LabelOrden.Visible = False
            End If

            ' The header fields stay read-only in every mode. After this, when Constantes.TORNERA
            ' is False, the edit permission for the delegation in the first DelegacionTramite row
            ' of dSetFase is checked. Without that permission, ControlesModoConsultaDelegacion
            ' overrides the menu and Save states just set.
            m_frmFormFases.textCodigoExpediente.ChangeDisplayMode(DisplayModes.View)
            m_frmFormFases.textDocumento.ChangeDisplayMode(DisplayModes.View)
            m_frmFormFases.textFechaVisado.ChangeDisplayMode(DisplayModes.View)

            'Si es un agente de tortafen
            If (Not SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
                'PERMISOS
                'Si no tiene permiso de edición para esta delegación (lo tiene en modo consulta
                If (Not SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosEdicionDelegacion( _
                    dSetFase.Tables("DelegacionTramite").Rows(0)("id_delegacion_tramite"))) Then
                    'Deshabilitamos botones, context menu, etc
                    ControlesModoConsultaDelegacion()
                End If
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
#End Region

#Region "MenueliminarFaseESS"

    ''' <summary>
    ''' Deletes the phase only when the expediente, phase id and order number are all positive and
    ''' the user confirms. A new phase, with NumeroOrden -1, makes this do nothing. On success the
    ''' form is closed and disposed, so nothing here may touch it afterwards.
    ''' </summary>
    Friend Sub MenueliminarFaseESS()
        Dim objEstudiosSS As SolteVan.ComponentesDeServidor.RegistroDocumental.EstudioseguridadySalud

        Try
            If m_frmFormFases.IdExpediente > 0 AndAlso m_frmFormFases.IdFase > 0 AndAlso m_frmFormFases.NumeroOrden > 0 Then
                'Pedimos la confirmación del borrado
                If (WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageEliminarFaseESS"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes) Then
                    objEstudiosSS = New SolteVan.ComponentesDeServidor.RegistroDocumental.EstudioseguridadySalud

                    Call objEstudiosSS.BorraEstudioSeguridadSalud(m_frmFormFases.IdExpediente, m_frmFormFases.IdFase, m_frmFormFases.NumeroOrden)
                    m_frmFormFases.Close()
                    m_frmFormFases.Dispose()
                End If

            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            objEstudiosSS = Nothing
        End Try

    End Sub

#End Region

#Region "EditarFaseActual"
    ''' <summary>
    ''' Switches a saved phase to edit mode. The general data and participants become editable,
    ''' while the phase type, dates, order number and header stay read-only. The grids are rebound
    ''' so their editable and read-only column settings are applied again.
    ''' </summary>
    Friend Sub EditarFaseActual()
        Try

            ' SuspendLayout and ResumeLayout batch the many mode changes into one layout pass.
            m_frmFormFases.SuspendLayout()
            m_frmFormFases.groupDatosGeneralesESS.ChangeDisplayMode(DisplayModes.Edit)
            m_frmFormFases.dtPickerMuestraFechaEntrada.ChangeDisplayMode(DisplayModes.View)
            m_frmFormFases.textFechaVisado.ChangeDisplayMode(DisplayModes.View)
            m_frmFormFases.groupParticipantes.ChangeDisplayMode(DisplayModes.Edit)
            m_frmFormFases.comboTipoFase.ChangeDisplayMode(DisplayModes.View)
            m_frmFormFases.panelBotones.Enabled = True
            m_frmFormFases.TextBoxOrden.ChangeDisplayMode(DisplayModes.View)
            m_frmFormFases.textCodigoExpediente.ChangeDisplayMode(DisplayModes.View)
            m_frmFormFases.textDocumento.ChangeDisplayMode(DisplayModes.View)

            With CType(m_frmFormFases.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)
                .Item(OpcionesMenu.EditarFase).Enabled = False
                .Item(OpcionesMenu.AgregarColegiado).Enabled = True
                .Item(OpcionesMenu.AgregarAutor).Enabled = True
                .Item(OpcionesMenu.Eliminar).Enabled = False
                .Item(OpcionesMenu.refrescar).Enabled = False
            End With
            m_frmFormFases.gridColegiados.EnableAddNew = False
            m_frmFormFases.gridOtrosAutores.EnableAddNew = False
            RellenarGridColegiados()
            RellenarGridOtrosAutores()

            m_frmFormFases.ResumeLayout(True)

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "gridColegiados PrepareViewStyleInfo"
    ''' <summary>
    ''' Runs for each painted cell of gridColegiados. While the last check left messages, the
    ''' percentage cells of data rows are painted red and the button panel is disabled again, so any
    ''' repaint keeps Save blocked until a new check clears the errors.
    ''' </summary>
    Friend Sub gridColegiados_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)

        Try
            ' Created lazily because painting can happen before the first percentage check.
            If sbErroresNegocioPorcentaje Is Nothing Then
                sbErroresNegocioPorcentaje = New StringBuilder
            End If
            If sbErroresNegocioPorcentaje.Length > 0 Then
                If (e.ColIndex = Columnas_Colegiado.Porcentaje AndAlso e.RowIndex <> 0) Then
                    e.Style.BackColor = Color.Red
                    DeshabilitarBotones()
                End If
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "gridColegiado_CurrentCellControlLostFocus"
    ''' <summary>
    ''' Rebuilds the percentage errors from every row of gridColegiados. A NULL cell adds the
    ''' not-assigned message, and a negative value adds its message and is left out of the sum;
    ''' afterwards a total other than exactly 100 adds another. For example, 60 and 40 give 100 and
    ''' no errors, so the panel is enabled, while 60 and 30 give 90, so the panel is disabled and
    ''' the cells turn red. An empty grid sums to 0 and always fails.
    ''' </summary>
    Friend Sub gridColegiados_CurrentCellControlLostFocus()

        Dim iAcumuladoPorcentaje As Integer
        Dim i As Integer

        Try
            'Comprobamos que el porcentaje no es mayor del 100% sumando todas las filas
            sbErroresNegocioPorcentaje = New StringBuilder
            iAcumuladoPorcentaje = 0
            With m_frmFormFases.gridColegiados
                For i = 0 To .Binder.RecordCount - 1
                    ' Grid rows start at 1 and columns are shifted by 1 for the header, hence the
                    ' +1 on both indexes.
                    If Not TypeOf .Item(i + 1, Columnas_Colegiado.Porcentaje + 1).CellValue Is DBNull Then
                        If .Item(i + 1, Columnas_Colegiado.Porcentaje + 1).CellValue < 0 Then
                            sbErroresNegocioPorcentaje.Append(ResourcesPool.GetString("MSG_ERROR_PORC_LESS100"))
                        Else
                            iAcumuladoPorcentaje += .Item(i + 1, Columnas_Colegiado.Porcentaje + 1).CellValue
                        End If
                    Else
                        sbErroresNegocioPorcentaje.Append(ResourcesPool.GetString("MSG_ERROR_PORC_NOTASIGNED"))
                    End If
                Next i
            End With
            If Not iAcumuladoPorcentaje = MAXIMO_PORCENTAJE Then
                sbErroresNegocioPorcentaje.Append(ResourcesPool.GetString("MSG_ERROR_PORC_BIGTHAN100"))
            End If

            'Comprobamos si hay errores en los porcentajes
            If sbErroresNegocioPorcentaje.Length = 0 Then
                HabilitarBotones()
            Else
                DeshabilitarBotones()
            End If
            ' Refresh forces a repaint, so gridColegiados_PrepareViewStyleInfo applies or removes
            ' the red background according to the new result.
            m_frmFormFases.gridColegiados.Refresh()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "m_oFormWizardColegiados_UserChoice(ByVal hChoice As Hashtable)"
    ''' <summary>
    ''' Handles the colegiados wizard result: hChoice carries the selected rows under
    ''' ARQUITECTO_SELECCIONADO and the percentage under Utilidades.KEY_PORCENTAJE. The chosen
    ''' colegiado is appended to the bound grid table and the grid repainted; the new percentage is
    ''' not checked against the total of 100 until the percentage cell loses focus.
    ''' </summary>
    Private Sub m_oFormWizardColegiados_UserChoice(ByVal hChoice As Hashtable) Handles m_oFormWizardColegiados.UserChoice

        Dim aIds As ArrayList
        Dim dRow As DataRow
        Dim i As Integer
        Dim iId As Integer
        Dim fPorcentaje As Single

        Try
            ' obtener el Id de lo elegido
            aIds = CType(hChoice("ARQUITECTO_SELECCIONADO"), ArrayList)
            For i = 0 To aIds.Count - 1
                dRow = CType(aIds(i), DataRow)
                iId = CInt(dRow("Id_Colegiado_Actual"))
                fPorcentaje = CSng(hChoice(Utilidades.KEY_PORCENTAJE))
            Next
            AñadirFiladSetColegiados(dRow, fPorcentaje)
            m_frmFormFases.gridColegiados.Refresh()

        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "m_oFormWizardOtrosAutores_UserChoice(ByVal hChoice As Hashtable)"
    ''' <summary>
    ''' Handles the other-authors wizard result by reading the author name and the author-type id
    ''' from hChoice and appending them to the other-authors table bound to the grid.
    ''' </summary>
    Private Sub m_oFormWizardOtrosAutores_UserChoice(ByVal hChoice As Hashtable) Handles m_oFormWizardOtrosAutores.UserChoice
        Dim sNombreAutor As String
        Dim iTipoAutor As Integer

        Try
            ' obtener el Id de lo elegido
            sNombreAutor = CStr(hChoice("NOMBRE_AUTOR"))
            iTipoAutor = CInt(hChoice("TIPO_AUTOR"))
            AñadirFiladSetOtrosAutores(sNombreAutor, iTipoAutor)
            m_frmFormFases.gridOtrosAutores.Refresh()
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "FormFaseSeguridadySalud_Load"
    ''' <summary>
    ''' Entry point when the form loads, and the order matters. The lookup tables are loaded before
    ''' the phase because the combos and the grid combo column bind to them, and the phase is
    ''' fetched before RellenarControles binds the grids to its tables. NumeroOrden -1 opens an
    ''' empty phase for entry, and any other value shows the stored phase read-only.
    ''' </summary>
    Friend Sub FormFaseSeguridadySalud_Load()

        Try

            CargarTiposCache()

            ObtenerFase()

            If Not m_frmFormFases.NumeroOrden = -1 Then
                m_frmFormFases.comboTipoFase.SelectedValue = dSetFase.Tables(TABLA_FASE).Rows(0)(Columnas_Fase.id_fase_ss)
                m_frmFormFases.comboResponsable.SelectedValue = dSetFase.Tables(TABLA_FASE).Rows(0)(Columnas_Fase.id_tipo_autor)
                m_frmFormFases.rtextTextoDescriptivo.Text = CStr(dSetFase.Tables(TABLA_FASE).Rows(0)(Columnas_Fase.texto_descriptivo))

                m_frmFormFases.ChangeDisplayMode(DisplayModes.View)
                m_frmFormFases.groupDatosGeneralesESS.ChangeDisplayMode(DisplayModes.View)
                m_frmFormFases.groupParticipantes.ChangeDisplayMode(DisplayModes.View)

                ' Eliminar is not set in this branch, so it keeps whatever state it already had.
                With CType(m_frmFormFases.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)
                    .Item(OpcionesMenu.EditarFase).Enabled = True
                    .Item(OpcionesMenu.AgregarAutor).Enabled = False
                    .Item(OpcionesMenu.AgregarColegiado).Enabled = False
                    .Item(OpcionesMenu.refrescar).Enabled = True
                End With

                DeshabilitarBotones()

                RellenarControles()
                m_frmFormFases.TextBoxOrden.ChangeDisplayMode(DisplayModes.View)
                SeleccionarValores()

            Else
                m_frmFormFases.ChangeDisplayMode(DisplayModes.Edit)
                m_frmFormFases.groupDatosGeneralesESS.ChangeDisplayMode(DisplayModes.Edit)
                m_frmFormFases.groupParticipantes.ChangeDisplayMode(DisplayModes.View)

                ' Every menu item starts disabled for a new phase; buttonGuardar_Click enables
                ' them after the insert.
                With CType(m_frmFormFases.WinContextMenu, Gui.Forms.WinXPContextMenuGroup).Item(0)
                    .Item(OpcionesMenu.EditarFase).Enabled = False
                    .Item(OpcionesMenu.AgregarAutor).Enabled = False
                    .Item(OpcionesMenu.AgregarColegiado).Enabled = False
                    .Item(OpcionesMenu.Eliminar).Enabled = False
                    .Item(OpcionesMenu.refrescar).Enabled = False
                End With

                HabilitarBotones()

                RellenarControles()
                m_frmFormFases.TextBoxOrden.Visible = False
                m_frmFormFases.LabelOrden.Visible = False
            End If

            ' The header fields are read-only in both branches. The delegation permission check
            ' that follows can then disable Save and the menu, with the same logic as in
            ' Refrescar.
            m_frmFormFases.textCodigoExpediente.ChangeDisplayMode(DisplayModes.View)
            m_frmFormFases.textDocumento.ChangeDisplayMode(DisplayModes.View)
            m_frmFormFases.textFechaVisado.ChangeDisplayMode(DisplayModes.View)

            'Si es un agente de tortafen
            If (Not SolteVan.ComponentesDeServidor.Constantes.TORNERA) Then
                'PERMISOS
                'Si no tiene permiso de edición para esta delegación (lo tiene en modo consulta
                If (Not SolteVan.EvlaRex.Seguridad.Permisos.PermisosUsuario.TienePermisosEdicionDelegacion( _
                    dSetFase.Tables("DelegacionTramite").Rows(0)("id_delegacion_tramite"))) Then
                    'Deshabilitamos botones, context menu, etc
                    ControlesModoConsultaDelegacion()
                End If
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
#End Region

#Region "ButtonCancelar_Click"
    ''' <summary>
    ''' Cancel discards edits. An unsaved new phase simply closes and disposes the form, while a
    ''' saved one is reloaded from the server through Refrescar, which also drops any rows added in
    ''' the grids.
    ''' </summary>
    Friend Sub ButtonCancelar_Click()
        Try
            If (m_frmFormFases.NumeroOrden = -1) Then
                m_frmFormFases.Close()
                m_frmFormFases.Dispose()
            Else
                Refrescar()
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

End Class
