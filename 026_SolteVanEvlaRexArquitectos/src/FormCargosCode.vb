' Backs the FormCargos window for one colegiado. It loads that colegiado's ARQ_Cargos rows from
' DBCentral into two grids: an editable one for rows whose Fecha_Final is null, and a read-only
' one for rows that have a Fecha_Final. Edits in the first grid are saved back through a
' TablesManagerData definition. FormCargos_Load builds the localized lookup tables, both query
' definitions and the combo bindings before the first Refrescar, which reloads data, rebinds the
' visible grid and fills the side panel from the current row. Row moves and edits of the type
' column choose a control set by cargo type through SeleccionModoVisual, panel choices are written
' back into the bound DataTable, and the flags m_bCambiandoFila and bReflejarCambiosenGrid stop
' these two directions from feeding each other. Nearly every method logs an unexpected exception
' remotely and rethrows it as LogSavedException, passing an existing LogSavedException through
' unchanged so each error is logged once.
Imports Generic.DataManager
Imports Generic.DataManager.Client
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Databases

''' <summary>
''' Holds no controls of its own and reaches every grid, combo, radio button and button through
''' m_frmFormCargos by the names used below. The form's m_IdColegiado must already be set when this
''' object is built, because the title, the FormId and both query filters are made from it.
''' </summary>
Public Class FormCargosCode
    Private m_frmFormCargos As FormCargos

    Private Tables As SortedList
    Private Columns As ArrayList

    Private Const MSG_NO_TIPO_CARGO_SELECCIONADO = "MSG_Tipo_Cargo_No_Seleccionado"

    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"

    Private Const m_MESSAGE_ERROR_PKS_KEY As String = "TextErrorPks"

    ''' <summary>
    ''' Localized lookup tables, each stored under its table name. CargarTablasdeTipos replaces this
    ''' with a new DataSet, so a binding made earlier keeps pointing at the previous tables until it
    ''' is made again.
    ''' </summary>
    Private m_dSetTipos As DataSet

    ''' <summary>
    ''' Current cargos from the last CargarDatosCargos. It is replaced on every reload of the
    ''' current view and then bound to WinDataGridCargos by ConfiguraGrid.
    ''' </summary>
    Private m_dSetCargos As DataSet

    ''' <summary>
    ''' Ended cargos from the last CargarDatosCargosEliminados. The table inside is still named
    ''' TABLA_CARGOS, because both queries read the same database table, and ConfiguraGridEliminados
    ''' binds it by that name.
    ''' </summary>
    Private m_dSetCargosEliminados As DataSet

    Private m_fila_actual As Integer

    ''' <summary>
    ''' Current and ended cargos both come from this one table. The two query definitions differ
    ''' only in the filter on Fecha_Final.
    ''' </summary>
    Private Const TABLA_CARGOS = "ARQ_Cargos"

    Private Const TABLA_CARGOS_ELIMINADOS = "ARQ_Cargos_Eliminados"

    Private Const TIPOS_CARGOS = "TIPOS_ARQ_Cargos"

    ''' <summary>
    ''' Lookup table names. CargarTablasdeTipos loads each table under its name, and the grid combo
    ''' columns and side-panel combos later find the table by that same name.
    ''' </summary>
    Private Const TIPOS_ORGANOS_TORTAFEN = "TIPOS_ARQ_Organos_Tortafen"
    Private Const TIPOS_CARGOS_TORTAFEN = "TIPOS_ARQ_Cargos_TORTAFEN"
    Private Const TIPOS_ADMINISTRACION = "TIPOS_ARQ_Administracion"
    Private Const TIPOS_DOCENCIA = "TIPOS_ARQ_Docencia"
    Private Const TIPOS_DEDICACION = "TIPOS_ARQ_Dedicacion"
    Private Const TIPOS_CONTRATOS = "TIPOS_ARQ_Contratos"
    ''' <summary>
    ''' Spelled differently from the literal that CargarTablasdeTipos uses when it adds this table.
    ''' The lookups still succeed through the case-insensitive fallback of DataTableCollection.
    ''' </summary>
    Private Const TIPOS_MUNICIPIOS = "Tipos_Municipios"
    Private Const TIPOS_PROVINCIAS = "Tipos_Provincias"

    ''' <summary>
    ''' Database column names. They declare the query columns and address binder columns. The
    ''' columns are added to both query definitions in the same order as the Columnas enum.
    ''' </summary>
    Private Const CAMPO_ID_COLEGIADO = "Id_Colegiado"
    Private Const CAMPO_NUM_CARGO = "Num_Cargo"
    Private Const CAMPO_TIPO_CARGO = "Id_Tipo_Cargo"
    Private Const CAMPO_TIPO_CARGO_TIPOS = "TIPOS_ARQ_Cargos.Id_Tipo_Cargo"
    Private Const CAMPO_ORGANO_GOAG = "Id_Organo_Tortafen"
    Private Const CAMPO_CARGO_TORTAFEN = "Id_Cargo_Tortafen"
    Private Const CAMPO_TIPO_ADMINISTRACION = "Id_Tipo_Administracion"
    Private Const CAMPO_TIPO_DOCENCIA = "Id_Tipo_Docencia"
    Private Const CAMPO_TIPO_DEDICACION = "Id_Tipo_Dedicacion"
    Private Const CAMPO_TIPO_CONTRATO = "Id_Tipo_Contrato"
    Private Const CAMPO_DESCRIPCION = "Descripcion"
    Private Const CAMPO_CENTRO = "Centro"
    Private Const CAMPO_DESCUENTO = "Descuento_Aplicado"
    Private Const CAMPO_PROVINCIA = "Id_Provincia"
    Private Const CAMPO_MUNICIPIO = "Id_Municipio"
    Private Const CAMPO_OBSERVACIONES = "Observaciones"
    Private Const CAMPO_FECHA_INICIAL = "Fecha_Inicial"
    Private Const CAMPO_FECHA_FINAL = "Fecha_Final"

    ''' <summary>
    ''' Compared with the integer stored in Id_Tipo_Cargo, which is read back from grid column 3.
    ''' The value decides which side-panel controls are shown and which row fields are read or
    ''' written. Any id outside 0 to 4 matches no Case, so the panel and the row are left unchanged.
    ''' </summary>
    Private Enum Tipo_Cargo
        Otros = 0
        TORTAFEN = 1
        OtroColegio = 2
        Administracion = 3
        Docencia = 4
    End Enum
    ''' <summary>
    ''' Id_Tipo_Administracion values that carry a location: 2 shows and stores the province, and 3
    ''' shows and stores the municipality. Any other value hides both location combos and stores
    ''' neither.
    ''' </summary>
    Private Enum Tipo_Administracion
        Provincial = 2
        Local = 3
    End Enum

    ''' <summary>
    ''' Field positions in the loaded DataTable, in the order the columns are added to the query.
    ''' Grid column numbers are one higher because grid column 0 is the row header. For example,
    ''' TipoCargo is field 2 but grid column 3, so the code reads the type from column 3, and
    ''' FechaInicial (field 15) is written into column 16.
    ''' </summary>
    Private Enum Columnas
        Colegiado = 0
        NumCargo
        TipoCargo
        OrganoTortafen
        CargoTortafen
        TipoAdministracion
        TipoDocencia
        TipoDedicacion
        TipoContrato
        Descripcion
        Centro
        DescuentoAplicado
        Provincia
        Municipio
        Observaciones
        FechaInicial
        FechaFinal
    End Enum

    ''' <summary>
    ''' Text of grid column 3 for the row last shown, or the id found for a typed description in
    ''' WinDataGrid_CambiarVista.
    ''' </summary>
    Private sTipoCargo As String
    ''' <summary>
    ''' Query and save definition for current cargos (Fecha_Final is null). It is built once in
    ''' FormCargos_Load and reused by every later load and save of the current view.
    ''' </summary>
    Private oTablesManagerData As TablesManagerData
    ''' <summary>
    ''' Query and save definition for ended cargos (Fecha_Final is not null). It is built once in
    ''' FormCargos_Load and read by CargarDatosCargosEliminados and by SalvarDatosCargos.
    ''' </summary>
    Private oTablesManagerDataEliminados As TablesManagerData
    ''' <summary>
    ''' Cargo type of the row the side panel shows. It drives
    ''' SeleccionaModoVisualizacionPorTipoCargo, RellenarControlesConFila and
    ''' AnhadirInformacionEspecifica, so it must be set before any of them runs.
    ''' </summary>
    Private iTipoCargoActual As Integer
    Private bModoPresentacion As Boolean
    Private NumeroMaximo As Integer
    Private dtViewVigentes As DataView
    Private dtViewDeleted As DataView
    ''' <summary>
    ''' Grid row index (1-based, since row 0 is the header) of the last row visited. AnhadiralGrid
    ''' compares the table's row count against it.
    ''' </summary>
    Private iMemoriaFilaActual As Integer
    ''' <summary>
    ''' Stays True except while the panel is being refilled from a row. While it is False,
    ''' AnhadiralGrid writes nothing back, so loading a row's values into the combos cannot
    ''' overwrite that same row.
    ''' </summary>
    Private bReflejarCambiosenGrid As Boolean
    ''' <summary>
    ''' Set by CargarPermisos. While it is False, the grids stay read-only and the save button stays
    ''' disabled.
    ''' </summary>
    Private bPermisoGestionArquitecto As Boolean
    ''' <summary>
    ''' True for the whole run of WinDataGrid_CambiarFila. WinDataGrid_CambiarVista ignores any call
    ''' made in the meantime.
    ''' </summary>
    Private m_bCambiandoFila As Boolean
    ''' <summary>
    ''' False until FormCargos_Load finishes. Before that, Refrescar enables the panel instead of
    ''' clearing it, and AnhadiralGrid writes nothing.
    ''' </summary>
    Private m_bLoad As Boolean
    ''' <summary>
    ''' Highest Num_Cargo handed out so far for this colegiado. Zero means it has not yet been
    ''' fetched from the server.
    ''' </summary>
    Private m_iNumUltimoCargo As Integer

    ''' <summary>
    ''' A missing permissions object counts as no permission. Unlike most methods here, this one
    ''' shows errors in a message box and does not rethrow, so the form still opens and
    ''' bPermisoGestionArquitecto keeps its earlier value, which is False on first load.
    ''' </summary>
    Private Sub CargarPermisos()
        Try
            If Not Permisos.PermisosUsuario Is Nothing Then
                bPermisoGestionArquitecto = Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestionDeArquitectos)
            Else
                bPermisoGestionArquitecto = False
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the form reference and sets the title and FormId straight away, so the form's
    ''' m_IdColegiado must be assigned before this constructor is called.
    ''' </summary>
    Public Sub New(ByRef m_frmFormCargos As FormCargos)
        Me.m_frmFormCargos = m_frmFormCargos

        EstablecerPropiedadesFormulario()
    End Sub


    ''' <summary>
    ''' Reloads the lookup tables in the active language and rebinds the side-panel combos to them,
    ''' in that order, because Inicializa_Combos_de_Tipos reads the new m_dSetTipos. The grid combo
    ''' columns stay bound to the old tables until ConfiguraGrid runs again from Refrescar.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            CargarTablasdeTipos()

            Inicializa_Combos_de_Tipos()

            EstablecerPropiedadesFormulario()

            m_frmFormCargos.WinDataGridCargos.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Fills the key and defaults of a row the user is adding: the colegiado in grid column 1, the
    ''' next Num_Cargo in column 2 when it is still empty, today's date in column 16 (FechaInicial)
    ''' and an empty Descripcion in column 10.
    ''' </summary>
    Friend Sub WinDataGridCargos_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)

        Dim oArquitecto As New Arquitecto
        Try
            ' The last number is fetched once per form instance and then counted locally. If the
            ' server reports 5, the next new rows get 6 and then 7 without another server call.
            If m_iNumUltimoCargo = 0 Then
                m_iNumUltimoCargo = oArquitecto.DameIdUltimoCargoDeColegiado(m_frmFormCargos.m_IdColegiado)
            End If

            Dim oTablesManagerServer As New Generic.DataManager.Server.TablesManagerServer

            m_frmFormCargos.WinDataGridCargos(e.RowIndex, 1).Text = m_frmFormCargos.m_IdColegiado

            ' A row that already has a number keeps it and does not use up a value from the
            ' counter.
            If m_frmFormCargos.WinDataGridCargos(e.RowIndex, 2).Text = "" Then
                m_iNumUltimoCargo += 1
                m_frmFormCargos.WinDataGridCargos(e.RowIndex, 2).Text = m_iNumUltimoCargo
            End If

            ' Grid column 16 is FechaInicial. The date is written as the text produced by
            ' Database.QueryLiteral.FromDate.
            m_frmFormCargos.WinDataGridCargos(e.RowIndex, 16).Text = Database.QueryLiteral.FromDate(Now)


            m_frmFormCargos.WinDataGridCargos(e.RowIndex, 10).Text = ""




        Catch ex As LogSavedException
            Throw (ex)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oArquitecto = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Switches between the current and ended views when the radio choice changes. The restore and
    ''' delete buttons are hidden in both cases. Refrescar runs before the grids are swapped, so the
    ''' grid being shown is already loaded. Saving is enabled only on the current view, and only
    ''' with permission.
    ''' </summary>
    Friend Sub CheckShowDeleted()
        Try

            m_frmFormCargos.btRestore.Visible = False
            m_frmFormCargos.btDelete.Visible = False

            ' vigentes
            If m_frmFormCargos.radioShowCurrent.Checked Then
                Refrescar()

                m_frmFormCargos.WinDataGridCargos.Visible = True
                m_frmFormCargos.WinDataGridCargosEliminados.Visible = False

                m_frmFormCargos.WBAlmacenar.Enabled = bPermisoGestionArquitecto

                ' eliminados
            Else
                Refrescar()

                m_frmFormCargos.WinDataGridCargos.Visible = False
                m_frmFormCargos.WinDataGridCargosEliminados.Visible = True

                m_frmFormCargos.WBAlmacenar.Enabled = False

            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException


        End Try
    End Sub

    ''' <summary>
    ''' Saves first and then reloads, so the grid is rebuilt from what DBCentral now holds rather
    ''' than from the edited table.
    ''' </summary>
    Friend Sub WBAmacenar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            SalvarDatosCargos()
            Refrescar()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Closes the form, then disposes it. An exception from either call goes through the usual
    ''' log-and-rethrow path.
    ''' </summary>
    Friend Sub buttonExit_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_frmFormCargos.Close()
            m_frmFormCargos.Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the visible view from DBCentral, rebinds and reconfigures its grid, and refills the
    ''' side panel from the first row. On the first call (m_bLoad False) the panel controls are
    ''' enabled. On later calls their text and the type-specific cells of the current row are
    ''' cleared before the reload.
    ''' </summary>
    Friend Sub Refrescar()
        Try
            If m_bLoad Then
                SeleccionModoVisual("LimpiarControles")
            Else
                SeleccionModoVisual("ActicaGrupoInfEspecifica")
            End If

            If m_frmFormCargos.radioShowCurrent.Checked Then
                CargarDatosCargos()
                ConfiguraGrid()
                ' Binding in ConfiguraGrid turns add, edit and remove back on, so read-only mode
                ' must be applied again after it. During the first load, FormCargos_Load does this
                ' itself once permissions are known.
                If m_bLoad AndAlso Not bPermisoGestionArquitecto Then
                    EstablecerModoConsulta()
                End If
                ' Row 1, column 1 is the first data cell (row 0 and column 0 are headers), so
                ' after every reload the panel follows the first cargo.
                m_frmFormCargos.WinDataGridCargos.CurrentCell.MoveTo(1, 1)

                ' With no current cargos there is no row to fill the panel from. Enabling the
                ' group lets the user start entering a first cargo.
                If m_frmFormCargos.WinDataGridCargos.DataSource IsNot Nothing AndAlso _
                   m_frmFormCargos.WinDataGridCargos.DataSource.rows.count = 0 Then
                    SeleccionModoVisual("ActicaGrupoInfEspecifica")
                End If

            Else
                CargarDatosCargosEliminados()
                ConfiguraGridEliminados()
                m_frmFormCargos.WinDataGridCargosEliminados.CurrentCell.MoveTo(1, 1)

                ' Ended cargos cannot be edited here, so the whole type-specific panel is hidden.
                SeleccionModoVisual("OcultarControles")
            End If

            m_frmFormCargos.WinDataGridCargos.Refresh()
            m_frmFormCargos.WinDataGridCargosEliminados.Refresh()

            ' Fills the panel from whichever grid is visible, through the same path a user row
            ' change takes, so both flags are managed the same way.
            If m_frmFormCargos.radioShowCurrent.Checked Then
                WinDataGrid_CambiarFila(m_frmFormCargos.WinDataGridCargos)
            Else
                WinDataGrid_CambiarFila(m_frmFormCargos.WinDataGridCargosEliminados)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The order matters. Lookup tables must exist before combos and grid columns are bound, and
    ''' both query definitions must exist before Refrescar loads data. Permissions are read only
    ''' after the first Refrescar, which is why read-only mode is applied here rather than inside
    ''' it. m_bLoad is set last, so calls made during loading take the first-load branches.
    ''' </summary>
    Friend Sub FormCargos_Load(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_frmFormCargos.ChangeLanguage(ResourcesPool.Manager)

            ' Starting at 0 makes the row-count comparison in AnhadiralGrid true for any table
            ' size.
            iMemoriaFilaActual = 0

            CargarTablasdeTipos()

            ConfiguracionConsultaDinamicaCargos()

            ConfiguracionConsultaDinamicaCargosEliminados()

            Inicializa_Combos_de_Tipos()

            Refrescar()

            CargarPermisos()

            If Not bPermisoGestionArquitecto Then
                EstablecerModoConsulta()
            End If

            m_bLoad = True


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Copies the side-panel values into the current row of the current-cargos grid. It does
    ''' nothing before loading has finished, while the ended view is shown, or while the panel is
    ''' being filled (bReflejarCambiosenGrid False).
    ''' </summary>
    Friend Sub AnhadiralGrid()
        Try


            If m_bLoad Then
                If m_frmFormCargos.radioShowCurrent.Checked Then
                    ' Worked example: with 3 rows and the cursor on grid row 4 (the add-new row),
                    ' the test 3 >= 3 passes and AnhadirInformacionEspecifica gets index 3. That
                    ' method's own bound check then rejects the index, so nothing is written.
                    If m_frmFormCargos.WinDataGridCargos.DataSource IsNot Nothing And bReflejarCambiosenGrid = True And _
                    m_frmFormCargos.WinDataGridCargos.DataSource.rows.count >= iMemoriaFilaActual - 1 Then
                        AnhadirInformacionEspecifica(m_frmFormCargos.WinDataGridCargos.CurrentCell.RowIndex - 1)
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

    ''' <summary>
    ''' Reacts to a cell change in the current-cargos grid, and only columns 3 (type) and 17
    ''' (FechaFinal) matter. The whole body is skipped while WinDataGrid_CambiarFila is running, so
    ''' refilling the panel cannot re-enter here.
    ''' </summary>
    Friend Sub WinDataGrid_CambiarVista(ByVal gridCargos As WinDataGrid)
        Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Dim dtView As DataRow()
        Try
            If Not m_bCambiandoFila Then
                bReflejarCambiosenGrid = False

                oCurrentCell = gridCargos.CurrentCell

                iMemoriaFilaActual = oCurrentCell.RowIndex

                ' The renderer text is the description the user picked, not its id, so the id is
                ' looked up in the cargo type table. Quotes are doubled for the filter, so D'x
                ' becomes 'D''x'. When no row matches, dtView(0) throws and the error leaves as
                ' LogSavedException.
                If oCurrentCell.ColIndex = 3 Then
                    dtView = m_dSetTipos.Tables(TIPOS_CARGOS).Select("Descripcion LIKE '" & Replace(oCurrentCell.Renderer.ControlText, "'", "''") & "'")

                    sTipoCargo = dtView(0).Item(0).ToString

                    ' Writes the id over the displayed text, so the cell holds the value member
                    ' that is saved and later read by RellenarControlesFila.
                    gridCargos(gridCargos.CurrentCell.RowIndex, 3).Text = sTipoCargo

                    iTipoCargoActual = CType(sTipoCargo, Integer)

                    ' Shows the controls for the new type, then clears the panel and the row's
                    ' type-specific cells. This keeps values entered for the previous type from
                    ' being saved with the new one. The panel is then reloaded from the cleared
                    ' row.
                    SeleccionaModoVisualizacionPorTipoCargo()
                    SeleccionModoVisual("LimpiarControles")

                    RellenarControlesFila(gridCargos)
                End If

                ' Column 17 is FechaFinal, and confirming at once commits the date to the row.
                ' Once saved and reloaded, a row with a Fecha_Final no longer matches the
                ' current-view filter and appears in the ended view.
                If oCurrentCell.ColIndex = 17 Then
                    oCurrentCell.ConfirmChanges()
                End If
                bReflejarCambiosenGrid = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            dtView = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Brings the side panel in line with the grid's current row. Both flags are raised for the
    ''' duration, so combo events fired while filling write nothing back and type-cell events are
    ''' ignored.
    ''' </summary>
    Friend Sub WinDataGrid_CambiarFila(ByRef GridCargos As WinDataGrid)
        Try
            m_bCambiandoFila = True
            bReflejarCambiosenGrid = False

            Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = GridCargos.CurrentCell

            iMemoriaFilaActual = oCurrentCell.RowIndex

            If Not GridCargos.DataSource Is Nothing Then
                Dim bNewRecord As Boolean = True
                ' Grid rows are 1-based. With 3 data rows, indexes 1 to 3 are read, and index 4,
                ' the add-new row, is skipped.
                If Not GridCargos.CurrentCell.RowIndex > GridCargos.DataSource.rows.count Then
                    sTipoCargo = GridCargos(GridCargos.CurrentCell.RowIndex, 3).Text

                    ' An empty type cell, such as a new row before a type is chosen, leaves the
                    ' panel as it was.
                    If Not String.Equals(sTipoCargo, "") Then
                        iTipoCargoActual = CType(sTipoCargo, Integer)
                        SeleccionaModoVisualizacionPorTipoCargo()

                        RellenarControlesFila(GridCargos)
                    End If
                End If
            End If

            bReflejarCambiosenGrid = True
            m_bCambiandoFila = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Writes the side-panel choices into DataTable row ifila (0-based, the grid row minus 1),
    ''' choosing fields by iTipoCargoActual. A combo with nothing selected leaves its field
    ''' unchanged rather than clearing it. An ifila outside 0 to the row count minus 1 writes
    ''' nothing.
    ''' </summary>
    Friend Sub AnhadirInformacionEspecifica(ByVal ifila As Integer)
        Try


            Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = m_frmFormCargos.WinDataGridCargos.CurrentCell

            If m_frmFormCargos.WinDataGridCargos.DataSource.rows.count > ifila And ifila >= 0 Then
                With m_frmFormCargos.WinDataGridCargos.DataSource
                    Select Case iTipoCargoActual
                        Case Tipo_Cargo.Administracion
                            If Not m_frmFormCargos.WCBTipoDedicacion.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.TipoDedicacion) = CInt(m_frmFormCargos.WCBTipoDedicacion.SelectedValue)
                            End If

                            If Not m_frmFormCargos.WCBTiposAdministracion.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.TipoAdministracion) = CInt(m_frmFormCargos.WCBTiposAdministracion.SelectedValue)
                            End If

                            If Not m_frmFormCargos.WCBTiposContrato.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.TipoContrato) = CInt(m_frmFormCargos.WCBTiposContrato.SelectedValue)
                            End If

                            ' Only the field that belongs to the administration type is stored:
                            ' the province for 2 and the municipality for 3. The other field keeps
                            ' its value, and LimpiarControles empties both when the cargo type
                            ' changes.
                            If Not m_frmFormCargos.WCBTiposAdministracion.SelectedValue Is Nothing Then
                                Select Case CInt(m_frmFormCargos.WCBTiposAdministracion.SelectedValue)
                                    Case Tipo_Administracion.Provincial
                                        If Not m_frmFormCargos.WCBProvincia.SelectedValue Is Nothing Then
                                            .Rows(ifila)(Columnas.Provincia) = CInt(m_frmFormCargos.WCBProvincia.SelectedValue)
                                        End If

                                    Case Tipo_Administracion.Local
                                        If Not m_frmFormCargos.WCBMunicipio.SelectedValue Is Nothing Then
                                            .Rows(ifila)(Columnas.Municipio) = CInt(m_frmFormCargos.WCBMunicipio.SelectedValue)
                                        End If
                                End Select
                            End If

                        Case Tipo_Cargo.Otros
                            If Not m_frmFormCargos.WCBTipoDedicacion.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.TipoDedicacion) = CInt(m_frmFormCargos.WCBTipoDedicacion.SelectedValue)
                            End If

                            If Not m_frmFormCargos.WCBTiposContrato.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.TipoContrato) = CInt(m_frmFormCargos.WCBTiposContrato.SelectedValue)
                            End If

                        Case Tipo_Cargo.TORTAFEN
                            If Not m_frmFormCargos.WCBTipoCargoTortafen.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.CargoTortafen) = CInt(m_frmFormCargos.WCBTipoCargoTortafen.SelectedValue)
                            End If
                            If Not m_frmFormCargos.WCBTipoOrgano.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.OrganoTortafen) = CInt(m_frmFormCargos.WCBTipoOrgano.SelectedValue)
                            End If

                        Case Tipo_Cargo.OtroColegio
                            If Not m_frmFormCargos.WCBTipoDedicacion.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.TipoDedicacion) = CInt(m_frmFormCargos.WCBTipoDedicacion.SelectedValue)
                            End If

                            If Not m_frmFormCargos.WCBTiposContrato.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.TipoContrato) = CInt(m_frmFormCargos.WCBTiposContrato.SelectedValue)
                            End If
                        Case Tipo_Cargo.Docencia
                            If Not m_frmFormCargos.WCBTipoDedicacion.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.TipoDedicacion) = CInt(m_frmFormCargos.WCBTipoDedicacion.SelectedValue)
                            End If

                            If Not m_frmFormCargos.WCBTiposContrato.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.TipoContrato) = CInt(m_frmFormCargos.WCBTiposContrato.SelectedValue)
                            End If

                            If Not m_frmFormCargos.WCBTiposDocencia.SelectedValue Is Nothing Then
                                .Rows(ifila)(Columnas.TipoDocencia) = CInt(m_frmFormCargos.WCBTiposDocencia.SelectedValue)
                            End If

                            ' Unlike the combos, Centro is always written, so an empty text box
                            ' stores an empty string.
                            .Rows(ifila)(Columnas.Centro) = m_frmFormCargos.WTCentro.Text

                    End Select
                End With
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the province or municipality picker according to the chosen administration type and
    ''' hides both for any other type. It then stores the choice in the current row through
    ''' AnhadiralGrid. With no selected value, visibility is left alone, but AnhadiralGrid still
    ''' runs.
    ''' </summary>
    Friend Sub WCBTiposAdministracion_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try


            If m_frmFormCargos.WCBTiposAdministracion.SelectedValue IsNot Nothing Then
                Select Case CType(m_frmFormCargos.WCBTiposAdministracion.SelectedValue, Integer)
                    Case Tipo_Administracion.Provincial
                        SeleccionModoVisual("ProvinciasEdicion")
                    Case Tipo_Administracion.Local
                        SeleccionModoVisual("MunicipiosEdicion")
                    Case Else
                        m_frmFormCargos.WCBMunicipio.Visible = False
                        m_frmFormCargos.WCBProvincia.Visible = False


                End Select
            End If

            AnhadiralGrid()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds the current-cargos grid and sets each column's cell type. It must run after
    ''' CargarDatosCargos, which creates the m_dSetCargos it binds, and after CargarTablasdeTipos,
    ''' whose tables feed the combo columns.
    ''' </summary>
    Private Function ConfiguraGrid() As Boolean
        Try
            With m_frmFormCargos.WinDataGridCargos


                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                .EnableAddNew = True
                .EnableEdit = True
                .EnableRemove = True
                .ShowHandCursor = False
                ' Binding again each time is needed because every reload creates a new DataSet,
                ' leaving the previous binding on a discarded table.
                .Bind(m_dSetCargos.Tables(TABLA_CARGOS))

                ' Key columns are static and cannot be clicked, so the user cannot change
                ' Id_Colegiado or Num_Cargo. WinDataGridCargos_RowInserting fills them instead.
                .SetColumnCellType(Columnas.Colegiado, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(Columnas.NumCargo, WinDataGrid.CellTypes.[Static])

                .Binder.InternalColumns(CAMPO_ID_COLEGIADO).StyleInfo.Clickable = False
                .Binder.InternalColumns(CAMPO_NUM_CARGO).StyleInfo.Clickable = False


                .SetColumnCellType(Columnas.TipoCargo, WinDataGrid.CellTypes.ComboBox)

                ' Tables(0) is the cargo type table, because CargarTablasdeTipos loads it first.
                ' Each generic lookup table is read as the id in column 0 and the description in
                ' column 1.
                With .Binder.InternalColumns(Columnas.TipoCargo).StyleInfo
                    .DataSource = m_dSetTipos.Tables(0)
                    .DisplayMember = m_dSetTipos.Tables(0).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(0).Columns(0).ColumnName
                End With


                .SetColumnCellType(Columnas.OrganoTortafen, WinDataGrid.CellTypes.ComboBox)

                With .Binder.InternalColumns(Columnas.OrganoTortafen).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_ORGANOS_TORTAFEN)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_ORGANOS_TORTAFEN).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_ORGANOS_TORTAFEN).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.CargoTortafen, WinDataGrid.CellTypes.ComboBox)

                With .Binder.InternalColumns(Columnas.CargoTortafen).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_CARGOS_TORTAFEN)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_CARGOS_TORTAFEN).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_CARGOS_TORTAFEN).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.TipoAdministracion, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.TipoAdministracion).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_ADMINISTRACION)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_ADMINISTRACION).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_ADMINISTRACION).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.TipoDocencia, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.TipoDocencia).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_DOCENCIA)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_DOCENCIA).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_DOCENCIA).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.TipoDedicacion, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.TipoDedicacion).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_DEDICACION)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_DEDICACION).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_DEDICACION).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.TipoContrato, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.TipoContrato).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_CONTRATOS)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_CONTRATOS).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_CONTRATOS).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.Descripcion, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(Columnas.Centro, WinDataGrid.CellTypes.TextBox)

                .SetColumnCellType(Columnas.DescuentoAplicado, WinDataGrid.CellTypes.CheckBox)

                ' The area tables come from DameTablaSelect, so they are bound by the fixed column
                ' names nombre and Id_Area rather than by position.
                .SetColumnCellType(Columnas.Provincia, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.Provincia).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_PROVINCIAS)
                    .DisplayMember = "nombre"
                    .ValueMember = "Id_Area"
                End With


                .SetColumnCellType(Columnas.Municipio, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.Municipio).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_MUNICIPIOS)
                    .DisplayMember = "nombre"
                    .ValueMember = "Id_Area"
                End With


                .SetColumnCellType(Columnas.Observaciones, WinDataGrid.CellTypes.TextBox)

                .SetColumnCellType(Columnas.FechaInicial, WinDataGrid.CellTypes.MonthCalendar)
                .SetColumnCellType(Columnas.FechaFinal, WinDataGrid.CellTypes.MonthCalendar)

                ' establecemos las columnas ocultas
                .SetColHidden(1, 2, True)
                ' The hidden ranges leave only grid columns 3 (type), 10 (Descripcion), 15
                ' (Observaciones), 16 (FechaInicial) and 17 (FechaFinal) on screen. The keys and
                ' type-specific fields are handled through the side panel instead.
                .SetColHidden(4, 9, True)
                .SetColHidden(11, 14, True)
                .SetColHidden(18, 19, True)

                .AllowResizeToFit = False

                .EndUpdate(True)

                ' Widths are set after EndUpdate: 160 for columns 1 to 16 first, then specific
                ' widths for the listed columns.
                .SetColWidth(1, 16, 160)

                .Model.ColWidths(5) = 110
                .Model.ColWidths(10) = 140
                .Model.ColWidths(15) = 140
                .Model.ColWidths(16) = 90
                .Model.ColWidths(17) = 100


            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same layout as ConfiguraGrid for the ended-cargos grid, but with add, edit and remove turned
    ''' off, the type column not clickable, and the text and date columns static, so ended rows can
    ''' only be viewed. Hidden columns and widths match ConfiguraGrid, so the two views line up.
    ''' </summary>
    Private Function ConfiguraGridEliminados() As Boolean
        Try
            With m_frmFormCargos.WinDataGridCargosEliminados

                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)

                .EnableAddNew = False
                .EnableEdit = False

                .EnableRemove = False
                .ShowHandCursor = False

                .Bind(m_dSetCargosEliminados.Tables(TABLA_CARGOS))

                .SetColumnCellType(Columnas.Colegiado, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(Columnas.NumCargo, WinDataGrid.CellTypes.[Static])

                .Binder.InternalColumns(CAMPO_ID_COLEGIADO).StyleInfo.Clickable = False
                .Binder.InternalColumns(CAMPO_NUM_CARGO).StyleInfo.Clickable = False


                .SetColumnCellType(Columnas.TipoCargo, WinDataGrid.CellTypes.ComboBox)

                With .Binder.InternalColumns(Columnas.TipoCargo).StyleInfo
                    .DataSource = m_dSetTipos.Tables(0)
                    .DisplayMember = m_dSetTipos.Tables(0).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(0).Columns(0).ColumnName
                End With

                .Binder.InternalColumns(Columnas.TipoCargo).StyleInfo.Clickable = False


                .SetColumnCellType(Columnas.OrganoTortafen, WinDataGrid.CellTypes.ComboBox)

                With .Binder.InternalColumns(Columnas.OrganoTortafen).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_ORGANOS_TORTAFEN)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_ORGANOS_TORTAFEN).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_ORGANOS_TORTAFEN).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.CargoTortafen, WinDataGrid.CellTypes.ComboBox)

                With .Binder.InternalColumns(Columnas.CargoTortafen).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_CARGOS_TORTAFEN)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_CARGOS_TORTAFEN).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_CARGOS_TORTAFEN).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.TipoAdministracion, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.TipoAdministracion).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_ADMINISTRACION)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_ADMINISTRACION).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_ADMINISTRACION).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.TipoDocencia, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.TipoDocencia).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_DOCENCIA)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_DOCENCIA).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_DOCENCIA).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.TipoDedicacion, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.TipoDedicacion).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_DEDICACION)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_DEDICACION).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_DEDICACION).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.TipoContrato, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.TipoContrato).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_CONTRATOS)
                    .DisplayMember = m_dSetTipos.Tables(TIPOS_CONTRATOS).Columns(1).ColumnName
                    .ValueMember = m_dSetTipos.Tables(TIPOS_CONTRATOS).Columns(0).ColumnName
                End With

                .SetColumnCellType(Columnas.Descripcion, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(Columnas.Centro, WinDataGrid.CellTypes.[Static])

                .SetColumnCellType(Columnas.DescuentoAplicado, WinDataGrid.CellTypes.CheckBox)

                .SetColumnCellType(Columnas.Provincia, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.Provincia).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_PROVINCIAS)
                    .DisplayMember = "nombre"
                    .ValueMember = "Id_Area"
                End With


                .SetColumnCellType(Columnas.Municipio, WinDataGrid.CellTypes.ComboBox)
                With .Binder.InternalColumns(Columnas.Municipio).StyleInfo
                    .DataSource = m_dSetTipos.Tables(TIPOS_MUNICIPIOS)
                    .DisplayMember = "nombre"
                    .ValueMember = "Id_Area"
                End With


                .SetColumnCellType(Columnas.Observaciones, WinDataGrid.CellTypes.[Static])

                .SetColumnCellType(Columnas.FechaInicial, WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(Columnas.FechaFinal, WinDataGrid.CellTypes.[Static])

                ' establecemos las columnas ocultas
                .SetColHidden(1, 2, True)
                .SetColHidden(4, 9, True)
                .SetColHidden(11, 14, True)
                .SetColHidden(18, 19, True)

                .AllowResizeToFit = False

                .EndUpdate(True)

                .SetColWidth(1, 16, 160)

                .Model.ColWidths(5) = 110
                .Model.ColWidths(10) = 140
                .Model.ColWidths(15) = 140
                .Model.ColWidths(16) = 90
                .Model.ColWidths(17) = 100


            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Declares the query and save definition for current cargos: table ARQ_Cargos, every column in
    ''' Columnas order, two key columns and two filters. Id_Colegiado gets '= ' plus the colegiado
    ''' id, Fecha_Final gets 'is null', and all other filters are empty. The id is read when this
    ''' runs, so it must already be set on the form.
    ''' </summary>
    Private Function ConfiguracionConsultaDinamicaCargos() As Boolean
        Dim oColumn As TablesManagerColumn
        Try
            oTablesManagerData = New TablesManagerData

            oTablesManagerData.AddTable(TABLA_CARGOS, TABLA_CARGOS, 1)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_ID_COLEGIADO
                .IsPK = True
                .TableName = TABLA_CARGOS
                .Filter = "= " & m_frmFormCargos.m_IdColegiado
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            ' Num_Cargo is the second key column. It is marked as an identity with a sequence
            ' named after the table, while the client also fills it from m_iNumUltimoCargo when a
            ' row is inserted.
            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_NUM_CARGO
                .IsPK = True
                .TableName = TABLA_CARGOS
                .SequenceName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = True
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_TIPO_CARGO
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_ORGANO_GOAG
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)


            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_CARGO_TORTAFEN
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)


            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_TIPO_ADMINISTRACION
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_TIPO_DOCENCIA
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_TIPO_DEDICACION
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_TIPO_CONTRATO
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_DESCRIPCION
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_CENTRO
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_DESCUENTO
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_PROVINCIA
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_MUNICIPIO
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_OBSERVACIONES
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_FECHA_INICIAL
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

            ' This filter is the only difference from the ended-cargos definition, which uses 'is
            ' not null'. Setting a FechaFinal therefore moves a cargo into the ended view once it
            ' is saved and reloaded.
            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_FECHA_FINAL
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = "is null"
                .IsIdentity = False
            End With
            oTablesManagerData.AddColumn(oColumn)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the current-cargos definition, with the same table, keys and column order, so the
    ''' Columnas positions hold for both grids. Only the Fecha_Final filter differs.
    ''' </summary>
    Private Function ConfiguracionConsultaDinamicaCargosEliminados() As Boolean
        Dim oColumn As TablesManagerColumn
        Try
            oTablesManagerDataEliminados = New TablesManagerData

            oTablesManagerDataEliminados.AddTable(TABLA_CARGOS, TABLA_CARGOS, 1)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_ID_COLEGIADO
                .IsPK = True
                .TableName = TABLA_CARGOS
                .Filter = "= " & m_frmFormCargos.m_IdColegiado
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_NUM_CARGO
                .IsPK = True
                .TableName = TABLA_CARGOS
                .SequenceName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = True
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_TIPO_CARGO
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_ORGANO_GOAG
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)


            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_CARGO_TORTAFEN
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)


            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_TIPO_ADMINISTRACION
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_TIPO_DOCENCIA
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_TIPO_DEDICACION
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_TIPO_CONTRATO
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_DESCRIPCION
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_CENTRO
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_DESCUENTO
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_PROVINCIA
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_MUNICIPIO
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_OBSERVACIONES
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_FECHA_INICIAL
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = ""
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

            oColumn = New TablesManagerColumn
            With oColumn
                .ColumnName = CAMPO_FECHA_FINAL
                .IsPK = False
                .TableName = TABLA_CARGOS
                .Filter = "is not null"
                .IsIdentity = False
            End With
            oTablesManagerDataEliminados.AddColumn(oColumn)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Saves the visible grid's bound table to DBCentral through the matching definition, recording
    ''' the connected user as the audit value. SaveTable returns a list, and an empty list leads to
    ''' a repaint of the grid. A non-empty list is not shown here, and WBAmacenar_Click reloads
    ''' afterwards in both cases.
    ''' </summary>
    Private Sub SalvarDatosCargos()
        Try


            Dim ArrayResult As ArrayList

            If m_frmFormCargos.radioShowCurrent.Checked Then
                oTablesManagerData.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
                ' The grid's DataSource is the DataTable bound in ConfiguraGrid, so its pending
                ' row changes, including values set from the side panel, are what get saved.
                oTablesManagerData.dTable = m_frmFormCargos.WinDataGridCargos.DataSource
                ArrayResult = oTablesManagerData.SaveTable("DBCentral")

                If ArrayResult.Count = 0 Then
                    m_frmFormCargos.WinDataGridCargos.Refresh()
                End If
            Else
                oTablesManagerDataEliminados.AuditDBValues = New Object() {EstadoDeUsuario.UsuarioConectado}
                oTablesManagerDataEliminados.dTable = m_frmFormCargos.WinDataGridCargosEliminados.DataSource
                ArrayResult = oTablesManagerDataEliminados.SaveTable("DBCentral")

                If ArrayResult.Count = 0 Then
                    m_frmFormCargos.WinDataGridCargosEliminados.Refresh()
                End If

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new lookup DataSet in the current language, storing each table under the name it is
    ''' later looked up by. The cargo types are loaded first, so they become Tables(0) for the
    ''' grid's type column.
    ''' </summary>
    Friend Function CargarTablasdeTipos() As Boolean
        Try


            Dim iIdioma As LanguagesClass.Languages

            m_dSetTipos = New DataSet

            Dim cacheBD As New CacheBDCliente

            iIdioma = ResourcesPool.ActualLanguage
            With cacheBD
                .DameTablaEnIdioma(m_dSetTipos, TIPOS_CARGOS, CAMPO_TIPO_CARGO, iIdioma)
                .DameTablaEnIdioma(m_dSetTipos, TIPOS_ORGANOS_TORTAFEN, CAMPO_ORGANO_GOAG, iIdioma)
                .DameTablaEnIdioma(m_dSetTipos, TIPOS_CARGOS_TORTAFEN, CAMPO_CARGO_TORTAFEN, iIdioma)
                .DameTablaEnIdioma(m_dSetTipos, TIPOS_ADMINISTRACION, CAMPO_TIPO_ADMINISTRACION, iIdioma)
                .DameTablaEnIdioma(m_dSetTipos, TIPOS_DOCENCIA, CAMPO_TIPO_DOCENCIA, iIdioma)
                .DameTablaEnIdioma(m_dSetTipos, TIPOS_DEDICACION, CAMPO_TIPO_DEDICACION, iIdioma)
                .DameTablaEnIdioma(m_dSetTipos, TIPOS_CONTRATOS, CAMPO_TIPO_CONTRATO, iIdioma)
                ' The two area tables come from the same query builder, with a different second
                ' argument for municipalities and for provinces. This one is added under a name
                ' whose case differs from TIPOS_MUNICIPIOS, and name lookups still reach it.
                .DameTablaSelect(m_dSetTipos, "TIPOS_Municipios", Consultas.sQuerySelectAreasGeograficas(iIdioma, 4))
                .DameTablaSelect(m_dSetTipos, TIPOS_PROVINCIAS, Consultas.sQuerySelectAreasGeograficas(iIdioma, 3))
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Points each side-panel combo at its lookup table, with the id as value and the description
    ''' as display. It must run after CargarTablasdeTipos, and again whenever that method replaces
    ''' m_dSetTipos.
    ''' </summary>
    Friend Function Inicializa_Combos_de_Tipos() As Boolean
        Try
            With m_frmFormCargos.WCBTiposAdministracion
                .DataSource = m_dSetTipos.Tables(TIPOS_ADMINISTRACION)
                .DisplayMember = m_dSetTipos.Tables(TIPOS_ADMINISTRACION).Columns(1).ColumnName
                .ValueMember = m_dSetTipos.Tables(TIPOS_ADMINISTRACION).Columns(0).ColumnName
            End With

            With m_frmFormCargos.WCBTiposContrato
                .DataSource = m_dSetTipos.Tables(TIPOS_CONTRATOS)
                .DisplayMember = m_dSetTipos.Tables(TIPOS_CONTRATOS).Columns(1).ColumnName
                .ValueMember = m_dSetTipos.Tables(TIPOS_CONTRATOS).Columns(0).ColumnName
            End With


            With m_frmFormCargos.WCBTipoDedicacion
                .DataSource = m_dSetTipos.Tables(TIPOS_DEDICACION)
                .DisplayMember = m_dSetTipos.Tables(TIPOS_DEDICACION).Columns(1).ColumnName
                .ValueMember = m_dSetTipos.Tables(TIPOS_DEDICACION).Columns(0).ColumnName
            End With

            With m_frmFormCargos.WCBProvincia
                .DataSource = m_dSetTipos.Tables(TIPOS_PROVINCIAS)
                .DisplayMember = "nombre"
                .ValueMember = "Id_Area"
            End With

            With m_frmFormCargos.WCBMunicipio
                .DataSource = m_dSetTipos.Tables(TIPOS_MUNICIPIOS)
                .DisplayMember = "nombre"
                .ValueMember = "Id_Area"
            End With

            With m_frmFormCargos.WCBTipoCargoTortafen
                .DataSource = m_dSetTipos.Tables(TIPOS_CARGOS_TORTAFEN)
                .DisplayMember = m_dSetTipos.Tables(TIPOS_CARGOS_TORTAFEN).Columns(1).ColumnName
                .ValueMember = m_dSetTipos.Tables(TIPOS_CARGOS_TORTAFEN).Columns(0).ColumnName
            End With

            With m_frmFormCargos.WCBTipoOrgano
                .DataSource = m_dSetTipos.Tables(TIPOS_ORGANOS_TORTAFEN)
                .DisplayMember = m_dSetTipos.Tables(TIPOS_ORGANOS_TORTAFEN).Columns(1).ColumnName
                .ValueMember = m_dSetTipos.Tables(TIPOS_ORGANOS_TORTAFEN).Columns(0).ColumnName
            End With

            With m_frmFormCargos.WCBTiposDocencia
                .DataSource = m_dSetTipos.Tables(TIPOS_DOCENCIA)
                .DisplayMember = m_dSetTipos.Tables(TIPOS_DOCENCIA).Columns(1).ColumnName
                .ValueMember = m_dSetTipos.Tables(TIPOS_DOCENCIA).Columns(0).ColumnName
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Walks a control tree depth-first and applies one change to every control whose Name is in
    ''' ControlNames. propiedad chooses the change: visibility, enabled state, back colour with
    ''' enabled on or off, or text. Any other word changes nothing, and names that are not found
    ''' match nothing.
    ''' </summary>
    Private Sub ActivaPropiedadEnControles(ByRef Controls As Control.ControlCollection, _
                                            ByVal ControlNames As ArrayList, ByVal propiedad As String, ByVal valor As Object)
        Try
            For i As Integer = 0 To Controls.Count - 1
                If ControlNames.Contains(Controls(i).Name) Then
                    Select Case propiedad
                        Case "visibilidad"
                            Controls(i).Visible = CType(valor, Boolean)
                        Case "activo"
                            Controls(i).Enabled = CType(valor, Boolean)
                        Case "aspectoEditable"
                            Controls(i).BackColor = valor
                            Controls(i).Enabled = True
                        Case "aspectoVisible"
                            Controls(i).BackColor = valor
                            Controls(i).Enabled = False
                        Case "texto"
                            Controls(i).Text = valor
                    End Select
                End If

                ' Recursion also goes into children of controls that are not in the list, so a
                ' named control inside an unlisted container is still reached.
                If Controls(i).Controls.Count > 0 Then
                    ActivaPropiedadEnControles(Controls(i).Controls, ControlNames, propiedad, valor)
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Replaces m_dSetCargos with a new DataSet holding the rows selected by oTablesManagerData, so
    ''' ConfiguracionConsultaDinamicaCargos must have run first. Any binding to the old DataSet is
    ''' left on discarded data, which is why ConfiguraGrid binds again after each call.
    ''' </summary>
    Private Function CargarDatosCargos() As Boolean
        Try


            Dim bRet As Boolean = True

            Dim ArrayColumnas As ArrayList
            Dim ArrayFiltros As ArrayList

            ArrayColumnas = New ArrayList
            ArrayFiltros = New ArrayList

            Dim m_tablesManagerServer As New Generic.DataManager.Server.TablesManagerServer

            m_dSetCargos = New DataSet
            m_dSetCargos.Tables.Add(m_tablesManagerServer.GetTable("DBCentral", TABLA_CARGOS, oTablesManagerData.Tables, oTablesManagerData.TablesOnlyForFilter, _
                oTablesManagerData.Columns, oTablesManagerData.ColumnsOnlyForFilter, 0, 1))

            If m_dSetCargos Is Nothing Then
                bRet = False
            End If

            Return bRet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same as CargarDatosCargos for ended cargos, reading through oTablesManagerDataEliminados and
    ''' replacing m_dSetCargosEliminados.
    ''' </summary>
    Private Function CargarDatosCargosEliminados() As Boolean
        Try
            Dim bRet As Boolean = True

            Dim ArrayColumnas As ArrayList
            Dim ArrayFiltros As ArrayList

            ArrayColumnas = New ArrayList
            ArrayFiltros = New ArrayList

            Dim m_tablesManagerServer As New Generic.DataManager.Server.TablesManagerServer

            m_dSetCargosEliminados = New DataSet
            m_dSetCargosEliminados.Tables.Add(m_tablesManagerServer.GetTable("DBCentral", TABLA_CARGOS, oTablesManagerDataEliminados.Tables, oTablesManagerDataEliminados.TablesOnlyForFilter, _
                oTablesManagerDataEliminados.Columns, oTablesManagerDataEliminados.ColumnsOnlyForFilter, 0, 1))

            If m_dSetCargosEliminados Is Nothing Then
                bRet = False
            End If

            Return bRet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Read-only mode for users without permission: both grids lose add, edit and remove, and the
    ''' restore, delete and save buttons are disabled. Binding a grid again in ConfiguraGrid turns
    ''' editing back on, so this must be reapplied after each rebind.
    ''' </summary>
    Private Sub EstablecerModoConsulta()
        Try
            m_frmFormCargos.WinDataGridCargos.EnableAddNew = False
            m_frmFormCargos.WinDataGridCargos.EnableEdit = False
            m_frmFormCargos.WinDataGridCargos.EnableRemove = False

            m_frmFormCargos.WinDataGridCargosEliminados.EnableAddNew = False
            m_frmFormCargos.WinDataGridCargosEliminados.EnableEdit = False
            m_frmFormCargos.WinDataGridCargosEliminados.EnableRemove = False

            m_frmFormCargos.btRestore.Enabled = False
            m_frmFormCargos.btDelete.Enabled = False
            m_frmFormCargos.WBAlmacenar.Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reads the type id from grid column 3 of the current row, stores it in iTipoCargoActual and
    ''' loads the panel from DataTable row RowIndex minus 1. An empty type cell leaves the panel
    ''' untouched. A non-numeric one fails the Integer conversion and leaves as LogSavedException.
    ''' </summary>
    Private Sub RellenarControlesFila(ByRef GridCargos As WinDataGrid)
        Try
            If Not GridCargos.DataSource Is Nothing Then
                sTipoCargo = GridCargos(GridCargos.CurrentCell.RowIndex, 3).Text

                If Not String.Equals(sTipoCargo, "") Then
                    iTipoCargoActual = CType(sTipoCargo, Integer)

                    RellenarControlesConFila(iTipoCargoActual, GridCargos.CurrentCell.RowIndex - 1, GridCargos)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Selects in oCombo the id found in row ifila, column icolumna of dtAuxiliar. A DBNull cell
    ''' clears the combo's text. A row index past the end, such as 3 for a 3-row table on the
    ''' add-new row, leaves the combo as it is.
    ''' </summary>
    Private Sub AsignarValorACombo(ByVal oCombo As WinComboBox, ByVal dtAuxiliar As DataTable, _
                                   ByVal ifila As Integer, ByVal icolumna As Integer)
        Try
            If dtAuxiliar.Rows.Count > ifila Then
                If Not IsDBNull(dtAuxiliar.Rows(ifila)(icolumna)) Then
                    oCombo.SelectedValue = CType(dtAuxiliar.Rows(ifila)(icolumna), Integer)
                Else
                    oCombo.Text = ""
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Copies the stored type-specific values of DataTable row fila into the side-panel combos,
    ''' choosing which ones by iTipoCargo. Layout is suspended while the combos change, and the
    ''' panel group is enabled first so the loaded values can be edited.
    ''' </summary>
    Private Sub RellenarControlesConFila(ByVal iTipoCargo As Integer, _
                                         ByVal fila As Integer, ByRef GridCargos As WinDataGrid)
        Try


            Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = GridCargos.CurrentCell

            m_frmFormCargos.SuspendLayout()
            SeleccionModoVisual("ActicaGrupoInfEspecifica")

            With GridCargos

                Select Case iTipoCargo
                    Case Tipo_Cargo.Administracion
                        AsignarValorACombo(m_frmFormCargos.WCBTiposAdministracion, .DataSource, fila, Columnas.TipoAdministracion)

                        AsignarValorACombo(m_frmFormCargos.WCBTiposContrato, .DataSource, fila, Columnas.TipoContrato)

                        AsignarValorACombo(m_frmFormCargos.WCBTipoDedicacion, .DataSource, fila, Columnas.TipoDedicacion)

                        ' The location is loaded only for its own administration type: 3 loads the
                        ' municipality and 2 loads the province. The fila check guards direct row
                        ' access that AsignarValorACombo does not cover.
                        If fila < .DataSource.rows.count AndAlso _
                           Not IsDBNull(.DataSource.rows(fila)(Columnas.TipoAdministracion)) Then

                            If .DataSource.rows(fila)(Columnas.TipoAdministracion) = Tipo_Administracion.Local Then
                                AsignarValorACombo(m_frmFormCargos.WCBMunicipio, .DataSource, fila, Columnas.Municipio)

                            ElseIf .DataSource.rows(fila)(Columnas.TipoAdministracion) = Tipo_Administracion.Provincial Then
                                AsignarValorACombo(m_frmFormCargos.WCBProvincia, .DataSource, fila, Columnas.Provincia)

                            End If
                        End If

                    Case Tipo_Cargo.TORTAFEN
                        AsignarValorACombo(m_frmFormCargos.WCBTipoCargoTortafen, .DataSource, fila, Columnas.CargoTortafen)

                        AsignarValorACombo(m_frmFormCargos.WCBTipoOrgano, .DataSource, fila, Columnas.OrganoTortafen)

                    Case Tipo_Cargo.Docencia
                        AsignarValorACombo(m_frmFormCargos.WCBTiposDocencia, .DataSource, fila, Columnas.TipoDocencia)

                        AsignarValorACombo(m_frmFormCargos.WCBTiposContrato, .DataSource, fila, Columnas.TipoContrato)

                        AsignarValorACombo(m_frmFormCargos.WCBTipoDedicacion, .DataSource, fila, Columnas.TipoDedicacion)

                        ' Centro is a text box, so it is set directly. A DBNull value or a row
                        ' past the end gives an empty box.
                        If fila < .DataSource.rows.count AndAlso _
                           Not IsDBNull(.DataSource.rows(fila)(Columnas.Centro)) Then
                            m_frmFormCargos.WTCentro.Text = .DataSource.rows(fila)(Columnas.Centro)
                        Else
                            m_frmFormCargos.WTCentro.Text = ""
                        End If

                    Case Tipo_Cargo.OtroColegio
                        AsignarValorACombo(m_frmFormCargos.WCBTiposContrato, .DataSource, fila, Columnas.TipoContrato)

                        AsignarValorACombo(m_frmFormCargos.WCBTipoDedicacion, .DataSource, fila, Columnas.TipoDedicacion)
                    Case Tipo_Cargo.Otros
                        AsignarValorACombo(m_frmFormCargos.WCBTiposContrato, .DataSource, fila, Columnas.TipoContrato)

                        AsignarValorACombo(m_frmFormCargos.WCBTipoDedicacion, .DataSource, fila, Columnas.TipoDedicacion)

                End Select
            End With
            m_frmFormCargos.ResumeLayout()
            GridCargos.Refresh()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Applies a named arrangement of the side panel by listing control names and passing them to
    ''' ActivaPropiedadEnControles under groupInfEspecifica. Edit modes first show the controls a
    ''' cargo type uses and then hide the rest, and when a name is in both lists the later hide
    ''' wins. An unknown mode string does nothing, so callers must match the Case labels exactly.
    ''' </summary>
    Private Sub SeleccionModoVisual(ByVal modo As String)
        Dim arListaControlesDocScan As ArrayList

        Try

            ' The current cell is taken before the Select because LimpiarControles clears cells in
            ' its row.
            Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = m_frmFormCargos.WinDataGridCargos.CurrentCell

            Select Case modo
                Case "ActicaGrupoInfEspecifica"
                    arListaControlesDocScan = New ArrayList
                    arListaControlesDocScan.AddRange(New Object() {"WTCentro", _
                                                                   "WCBMunicipio", _
                                                                   "WCBProvincia", _
                                                                   "WCBTiposContrato", _
                                                                   "WCBTipoDedicacion", _
                                                                   "WCBTipoOrgano", _
                                                                   "WCBTipoCargoTortafen", _
                                                                   "WCBTiposDocencia", _
                                                                   "WCBTipo", _
                                                                   "WCBTiposAdministracion"})
                    ' Only enables the inputs. Which ones are visible is left to the edit modes.
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "activo", True)

                Case "OcultarControles"
                    arListaControlesDocScan = New ArrayList
                    arListaControlesDocScan.AddRange(New Object() {"WTCentro", _
                                                                   "WCBMunicipio", _
                                                                   "WCBProvincia", _
                                                                   "WCBTiposContrato", _
                                                                   "WCBTipoDedicacion", _
                                                                   "WCBTipoOrgano", _
                                                                   "WCBTipoCargoTortafen", _
                                                                   "WCBTiposDocencia", _
                                                                   "WCBTipo", _
                                                                   "WCBTiposAdministracion", _
                                                                   "WLTipoAdministracion", _
                                                                   "WLTipoContrato", _
                                                                   "WLMunicipio", _
                                                                   "WLProvincia", _
                                                                   "WLCentro", _
                                                                   "WTCentro", _
                                                                   "WLTipoCargoTortafen", _
                                                                   "WLTipoOrgano", _
                                                                   "WLDocencia", _
                                                                   "WLTipoDedicacion"})
                    ' Hides labels as well as inputs, and a later edit mode shows its own set
                    ' again.
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", False)
                    arListaControlesDocScan.Clear()
                Case "LimpiarControles"
                    arListaControlesDocScan = New ArrayList
                    arListaControlesDocScan.AddRange(New Object() {"WTCentro", _
                                                                   "WCBMunicipio", _
                                                                   "WCBProvincia", _
                                                                   "WCBTiposContrato", _
                                                                   "WCBTipoDedicacion", _
                                                                   "WCBTipoOrgano", _
                                                                   "WCBTipoCargoTortafen", _
                                                                   "WCBTiposDocencia", _
                                                                   "WCBTipo", _
                                                                   "WCBTiposAdministracion"})

                    ' Empties the text shown by each listed input. The matching grid cells are
                    ' cleared separately below.
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "texto", "")

                    ' Clears the type-specific cells of the current row: 4 OrganoTortafen, 5
                    ' CargoTortafen, 6 TipoAdministracion, 7 TipoDocencia, 8 TipoDedicacion, 9
                    ' TipoContrato, 11 Centro, 13 Provincia and 14 Municipio. Descuento (12) and
                    ' the common fields are kept. The RecordCount check avoids indexing into an
                    ' empty grid.
                    If Me.m_frmFormCargos.WinDataGridCargos.Binder.RecordCount > 0 Then
                        Me.m_frmFormCargos.WinDataGridCargos(oCurrentCell.RowIndex, 14).Text = ""
                        Me.m_frmFormCargos.WinDataGridCargos(oCurrentCell.RowIndex, 11).Text = ""
                        Me.m_frmFormCargos.WinDataGridCargos(oCurrentCell.RowIndex, 13).Text = ""
                        Me.m_frmFormCargos.WinDataGridCargos(oCurrentCell.RowIndex, 4).Text = ""
                        Me.m_frmFormCargos.WinDataGridCargos(oCurrentCell.RowIndex, 5).Text = ""
                        Me.m_frmFormCargos.WinDataGridCargos(oCurrentCell.RowIndex, 7).Text = ""
                        Me.m_frmFormCargos.WinDataGridCargos(oCurrentCell.RowIndex, 6).Text = ""
                        Me.m_frmFormCargos.WinDataGridCargos(oCurrentCell.RowIndex, 9).Text = ""
                        Me.m_frmFormCargos.WinDataGridCargos(oCurrentCell.RowIndex, 8).Text = ""
                    End If

                    arListaControlesDocScan.Clear()

                ' Municipality and province are shown one at a time: showing one hides the other
                ' and its label.
                Case "MunicipiosEdicion"
                    arListaControlesDocScan = New ArrayList
                    arListaControlesDocScan.AddRange(New Object() {"WCBMunicipio", _
                                                                   "WLMunicipio"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", True)
                    arListaControlesDocScan.Clear()
                    arListaControlesDocScan.AddRange(New Object() {"WLProvincia", _
                                                                   "WCBProvincia"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", False)
                    arListaControlesDocScan.Clear()

                Case "ProvinciasEdicion"
                    arListaControlesDocScan = New ArrayList
                    arListaControlesDocScan.AddRange(New Object() {"WLProvincia", _
                                                                   "WCBProvincia"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", True)
                    arListaControlesDocScan.Clear()
                    arListaControlesDocScan.AddRange(New Object() {"WCBMunicipio", _
                                                                   "WLMunicipio"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", False)
                    arListaControlesDocScan.Clear()

                ' Administracion shows the administration, contract and dedication fields. The
                ' province or municipality picker is added afterwards according to the selected
                ' administration type.
                Case "TipoCargoAdministracionEdicion"
                    arListaControlesDocScan = New ArrayList
                    arListaControlesDocScan.AddRange(New Object() {"WLTipoAdministracion", _
                                                                   "WLTipoContrato", _
                                                                   "WCBTiposContrato", _
                                                                   "WLTipoDedicacion", _
                                                                   "WCBTipoDedicacion", _
                                                                   "WCBTiposAdministracion"})


                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", True)

                    arListaControlesDocScan.Clear()
                    arListaControlesDocScan.AddRange(New Object() {"WLProvincia", _
                                                                   "WLCentro", _
                                                                   "WTCentro", _
                                                                   "WLMunicipio", _
                                                                   "WCBMunicipio", _
                                                                   "WCBProvincia", _
                                                                   "WLTipoCargoTortafen", _
                                                                   "WLTipoOrgano", _
                                                                   "WCBTipoOrgano", _
                                                                   "WLDocencia", _
                                                                   "WCBTipoCargoTortafen", _
                                                                   "WCBTiposDocencia"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", False)
                    arListaControlesDocScan.Clear()

                    m_frmFormCargos.WTCentro.Visible = False

                    ' After the general Administracion layout, the location picker for the chosen
                    ' administration type is shown. Any other value shows neither picker.
                    If m_frmFormCargos.WCBTiposAdministracion.SelectedValue = Tipo_Administracion.Provincial Then
                        SeleccionModoVisual("ProvinciasEdicion")
                    ElseIf m_frmFormCargos.WCBTiposAdministracion.SelectedValue = Tipo_Administracion.Local Then
                        SeleccionModoVisual("MunicipiosEdicion")
                    End If

                ' Docencia is the only type that leaves Centro visible, which matches
                ' AnhadirInformacionEspecifica writing Centro only for this type.
                Case "TipoCargoDocenciaEdicion"
                    arListaControlesDocScan = New ArrayList
                    arListaControlesDocScan.AddRange(New Object() {"WLTipoContrato", _
                                                                   "WCBTiposContrato", _
                                                                   "WLTipoDedicacion", _
                                                                   "WLDocencia", _
                                                                   "WCBTipoDedicacion", _
                                                                   "WCBTiposDocencia", _
                                                                   "WCBTiposContrato", _
                                                                   "WTCentro", _
                                                                   "WLCentro"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", True)
                    arListaControlesDocScan.Clear()
                    arListaControlesDocScan.AddRange(New Object() {"WLProvincia", _
                                                                   "WLMunicipio", _
                                                                   "WCBMunicipio", _
                                                                   "WCBProvincia", _
                                                                   "WLTipoAdministracion", _
                                                                   "WLTipoCargoTortafen", _
                                                                   "WLTipoOrgano", _
                                                                   "WCBTiposAdministracion", _
                                                                   "WCBTipoCargoTortafen", _
                                                                   "WCBTipoOrgano"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", False)
                    arListaControlesDocScan.Clear()

                ' The show list includes the Centro box and label, but both are also in the hide
                ' list and WTCentro is hidden once more afterwards. An OtroColegio cargo therefore
                ' ends up with Centro off screen.
                Case "TipoCargoOtroColegioEdicion"
                    arListaControlesDocScan = New ArrayList
                    arListaControlesDocScan.AddRange(New Object() {"WLTipoContrato", _
                                                                   "WLTipoDedicacion", _
                                                                   "WCBTipoDedicacion", _
                                                                   "WCBTiposContrato", _
                                                                   "WTCentro", _
                                                                   "WLCentro"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", True)
                    arListaControlesDocScan.Clear()
                    arListaControlesDocScan.AddRange(New Object() {"WLProvincia", _
                                                                   "WLMunicipio", _
                                                                   "WCBMunicipio", _
                                                                   "WCBProvincia", _
                                                                   "WLCentro", _
                                                                   "WTCentro", _
                                                                   "WLTipoAdministracion", _
                                                                   "WLTipoCargoTortafen", _
                                                                   "WLTipoOrgano", _
                                                                   "WLDocencia", _
                                                                   "WCBTiposAdministracion", _
                                                                   "WCBTipoCargoTortafen", _
                                                                   "WCBTipoOrgano", _
                                                                   "WCBTiposDocencia"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", False)
                    arListaControlesDocScan.Clear()

                    m_frmFormCargos.WTCentro.Visible = False

                ' TORTAFEN cargos use only the organ and TORTAFEN cargo combos. Contract,
                ' dedication, docencia and location are hidden.
                Case "TipoCargoTORTAFENEdicion"
                    arListaControlesDocScan = New ArrayList
                    arListaControlesDocScan.AddRange(New Object() {"WLTipoCargoTortafen", _
                                                                   "WLTipoOrgano", _
                                                                   "WCBTipoOrgano", _
                                                                   "WCBTipoCargoTortafen"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", True)
                    arListaControlesDocScan.Clear()
                    arListaControlesDocScan.AddRange(New Object() {"WLProvincia", _
                                                                   "WLMunicipio", _
                                                                   "WCBMunicipio", _
                                                                   "WCBProvincia", _
                                                                   "WLTipoAdministracion", _
                                                                   "WLDocencia", _
                                                                   "WLTipoContrato", _
                                                                   "WLTipoDedicacion", _
                                                                   "WLCentro", _
                                                                   "WCBTiposAdministracion", _
                                                                   "WCBTipoDedicacion", _
                                                                   "WCBTiposDocencia", _
                                                                   "WCBTiposContrato", _
                                                                   "WTCentro"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", False)
                    arListaControlesDocScan.Clear()
                    m_frmFormCargos.WTCentro.Visible = False

                ' Otros shows only contract and dedication, the same two fields
                ' AnhadirInformacionEspecifica stores for this type.
                Case "TipoCargoOtrosEdicion"
                    arListaControlesDocScan = New ArrayList
                    arListaControlesDocScan.AddRange(New Object() {"WLTipoContrato", _
                                                                   "WLTipoDedicacion", _
                                                                   "WCBTiposContrato", _
                                                                   "WCBTipoDedicacion"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", True)
                    arListaControlesDocScan.Clear()
                    arListaControlesDocScan.AddRange(New Object() {"WLProvincia", _
                                                                   "WLMunicipio", _
                                                                   "WCBMunicipio", _
                                                                   "WCBProvincia", _
                                                                   "WLTipoAdministracion", _
                                                                   "WLTipoCargoTortafen", _
                                                                   "WLTipoOrgano", _
                                                                   "WLDocencia", _
                                                                   "WLCentro", _
                                                                   "WCBTiposAdministracion", _
                                                                   "WCBTipoCargoTortafen", _
                                                                   "WCBTipoOrgano", _
                                                                   "WCBTiposDocencia", _
                                                                   "WTCentro"})
                    ActivaPropiedadEnControles(m_frmFormCargos.groupInfEspecifica.Controls, arListaControlesDocScan, "visibilidad", False)
                    arListaControlesDocScan.Clear()
                    m_frmFormCargos.WTCentro.Visible = False
            End Select

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not arListaControlesDocScan Is Nothing Then
                arListaControlesDocScan = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Maps iTipoCargoActual to its edit mode and gives the grid the form's background colour. It
    ''' must run after iTipoCargoActual is set, and an id outside Tipo_Cargo changes nothing.
    ''' </summary>
    Private Sub SeleccionaModoVisualizacionPorTipoCargo()
        Try
            Select Case iTipoCargoActual
                Case Tipo_Cargo.Administracion
                    SeleccionModoVisual("TipoCargoAdministracionEdicion")
                    Me.m_frmFormCargos.WinDataGridCargos.BackColor = Me.m_frmFormCargos.BackColor
                Case Tipo_Cargo.Docencia
                    SeleccionModoVisual("TipoCargoDocenciaEdicion")
                    Me.m_frmFormCargos.WinDataGridCargos.BackColor = Me.m_frmFormCargos.BackColor
                Case Tipo_Cargo.OtroColegio
                    SeleccionModoVisual("TipoCargoOtroColegioEdicion")
                    Me.m_frmFormCargos.WinDataGridCargos.BackColor = Me.m_frmFormCargos.BackColor
                Case Tipo_Cargo.TORTAFEN
                    SeleccionModoVisual("TipoCargoTORTAFENEdicion")
                    Me.m_frmFormCargos.WinDataGridCargos.BackColor = Me.m_frmFormCargos.BackColor
                Case Tipo_Cargo.Otros
                    SeleccionModoVisual("TipoCargoOtrosEdicion")
                    Me.m_frmFormCargos.WinDataGridCargos.BackColor = Me.m_frmFormCargos.BackColor
            End Select

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same mapping as SeleccionaModoVisualizacionPorTipoCargo, from iTipoCargoActual to edit mode
    ''' and grid background.
    ''' </summary>
    Private Sub SeleccionaModoEdicionPorTipoCargo()
        Try
            Select Case iTipoCargoActual
                Case Tipo_Cargo.Administracion
                    SeleccionModoVisual("TipoCargoAdministracionEdicion")
                    Me.m_frmFormCargos.WinDataGridCargos.BackColor = Me.m_frmFormCargos.BackColor
                Case Tipo_Cargo.Docencia
                    SeleccionModoVisual("TipoCargoDocenciaEdicion")
                    Me.m_frmFormCargos.WinDataGridCargos.BackColor = Me.m_frmFormCargos.BackColor
                Case Tipo_Cargo.OtroColegio
                    SeleccionModoVisual("TipoCargoOtroColegioEdicion")
                    Me.m_frmFormCargos.WinDataGridCargos.BackColor = Me.m_frmFormCargos.BackColor
                Case Tipo_Cargo.TORTAFEN
                    SeleccionModoVisual("TipoCargoTORTAFENEdicion")
                    Me.m_frmFormCargos.WinDataGridCargos.BackColor = Me.m_frmFormCargos.BackColor
                Case Tipo_Cargo.Otros
                    SeleccionModoVisual("TipoCargoOtrosEdicion")
                    Me.m_frmFormCargos.WinDataGridCargos.BackColor = Me.m_frmFormCargos.BackColor
            End Select
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The title and FormId both end with the colegiado id, so id 123 gives FormId 'Car123'. It
    ''' runs from the constructor and again from ChangeLanguage, so the localized TextCargosCol
    ''' prefix follows the active language.
    ''' </summary>
    Private Sub EstablecerPropiedadesFormulario()
        Try


            Me.m_frmFormCargos.EstablecerTitulo(ResourcesPool.GetString("TextCargosCol") & m_frmFormCargos.m_IdColegiado)
            Me.m_frmFormCargos.FormId = "Car" & m_frmFormCargos.m_IdColegiado
            Me.m_frmFormCargos.Text = ResourcesPool.GetString("TextCargosCol") & m_frmFormCargos.m_IdColegiado

            'FIN Propiedades del Formulario
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
End Class
