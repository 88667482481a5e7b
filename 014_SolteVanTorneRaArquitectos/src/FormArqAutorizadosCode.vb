' Backs a settings form with four grids fed from the central database: authorized architects
' (through the Arquitecto component), expedient update dates, document update records and users.
' It also handles a few stored attributes, a movable data folder and the re-registration of
' capicom.dll. Each grid has a Refrescar routine that first replaces its DataSet field and then
' rebinds and configures the grid, so configuration must always follow loading. Save handlers
' confirm the pending cell edit, walk the rows by RowState, run commands from the dbCmd builders
' and then reload from the database. Most methods log unexpected errors and rethrow
' LogSavedException, passing one that is already logged straight through.
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor
Imports Generic.Databases
Imports Generic.Log
Imports System
Imports System.IO
Imports Generic.ServiceComponents
Imports Generic.Resources

Public Class FormArqAutorizadosCode

    'alias para ocultar el nombre del proveedor de datos
    Const DBPROVIDER_CENTRAL As String = "DBCentral"
    ''' <summary>
    ''' Form whose controls every handler reads and changes; set once in the constructor and used by
    ''' all later calls.
    ''' </summary>
    Private m_oForm As FormArqAutorizados
    ''' <summary>
    ''' Holds the "ArqAutorizados" table returned by Arquitecto.GetArqAutorizados. Each Refrescar
    ''' replaces it with a new object, which is why Configura_Columnas_Grid binds the grid again
    ''' every time. buttonGuardar_Click sends it back to the component.
    ''' </summary>
    Private m_dSetArqAutorizados As DataSet
    '*************************************
    Private m_dSetActualizacionesExp As DataSet
    ''' <summary>
    ''' Holds the "Docs" table. buttonGuardarDocs_Click looks it up as "docs", which still finds it
    ''' because DataTableCollection falls back to a case-insensitive match when there is only one
    ''' candidate.
    ''' </summary>
    Private m_dSetDocs As DataSet
    ''' <summary>
    ''' Holds the "Usuarios" table with id_nombre_usuario at position 0 and id_entidad at position
    ''' 1; the save handler reads the columns by those positions.
    ''' </summary>
    Private m_dSetUsuarios As DataSet


#Region "declaraciones de eventos"

    ''' <summary>
    ''' este evento sera desencadenado despues de visualizar el formulario
    ''' </summary>
    ''' <remarks></remarks>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

#End Region

#Region "configuracion de las columnas del grid"

    'enumeracion con el numero de columnas del grid
    Private Enum Columnas
        ''' <summary>
        ''' Positions are zero-based within the bound ArqAutorizados table. MenuEliminarAutorizado
        ''' reads the grid cells one column further right (id_entidad at 1, id_colegiado at 2,
        ''' espropietario at 3).
        ''' </summary>
        id_entidad = 0
        id_colegiado = 1
        espropietario = 2
        Fecha_ultima_Sincro = 3
        ultima_mod_fecha = 4
        ultima_mod_usuario = 5
        Fecha_ultima_Sincro_servidor = 6
        Firma = 7
    End Enum

    'enumeracion con el numero de columnas del grid
    Private Enum ColumnasAct
        ''' <summary>
        ''' Order matches the SELECT list in CargarDataSetActualizacionesExp, so a reordered query
        ''' must also be reflected here and in the save loop that reads items by these values.
        ''' </summary>
        id_expediente = 0
        Expediente_Codigo_Estudio = 1
        Expediente_Codigo = 2
        ultima_mod_usuario = 3
        ultima_mod_fecha = 4
        fecha_ultima_actualizacion_expediente = 5

    End Enum
    ''' <summary>
    ''' Order matches the SELECT list in CargarDataSetDocs; position 8 is the enviocompleto column,
    ''' which the query renames to EC, so it is reached by index rather than by name.
    ''' </summary>
    Private Enum ColumnasDocs
        id_expediente = 0
        Expediente_Codigo_Estudio = 1
        Expediente_Codigo = 2
        id_documento = 3
        fecha_entrada = 4
        fecha_visado = 5
        ultima_mod_usuario = 6
        ultima_mod_fecha = 7
        envio_completo = 8
        fecha_ultima_actualizacion_documento = 9
    End Enum


    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

    'posicion del eje del bloqueador
    Private Const Y_INICIAL_GRID As Integer = 40
#End Region


    ''' <summary>
    ''' Keeps the form reference and gives it the FormId "TextArqAutorizados"; nothing is loaded
    ''' until FormArqAutorizados_Load runs.
    ''' </summary>
    Public Sub New(ByRef frmFormArqAutorizados As FormArqAutorizados)
        MyBase.New()

        Try

            m_oForm = frmFormArqAutorizados
            m_oForm.FormId = "TextArqAutorizados"

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Refrescar runs first because it fills the PIN combo, the checkbox and the MB combo as well
    ''' as the architects grid; the other three grids follow in the same order MenuRefrescar uses.
    ''' </summary>
    Friend Sub FormArqAutorizados_Load()
        Try
            Refrescar()
            '**********************************
            Call RefrescarActualizacionesExp()
            Call RefrescarDocs()
            Call RefrescarUsuarios()

            ' For any connected user other than "userwebcall" (compared in lower case), the three
            ' extra grids and their panels are hidden. The data-path controls are hidden as well,
            ' but only when ConfiguracionLocalInicioAplicacion.xml is absent, so a machine whose
            ' data folder was moved still shows them.
            If SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall" Then
                Me.m_oForm.gridActExp.Visible = False
                Me.m_oForm.PanelRedondo1.Visible = False
                Me.m_oForm.gridDocs.Visible = False
                Me.m_oForm.PanelRedondo2.Visible = False
                Me.m_oForm.GridUsuarios.Visible = False
                Me.m_oForm.PanelRedondo3.Visible = False
                If System.IO.File.Exists("ConfiguracionLocalInicioAplicacion.xml") = False Then
                    Me.m_oForm.labelRutaTorneRa.Visible = False
                    Me.m_oForm.ButtonGuardarPath.Visible = False
                    Me.m_oForm.buttonPath.Visible = False
                    Me.m_oForm.txtpathDatos.Visible = False
                End If
            End If


            Me.m_oForm.buttonGuardar.Enabled = True
            ' Both version parts are compared against string literals, which VB converts to
            ' numbers at run time. Version 6.2 or 6.3 hides the MB combo and its labels. Version
            ' 10.0 does not, because its minor part 0 fails the second test.
            If System.Environment.OSVersion.Version.Major >= "6" And System.Environment.OSVersion.Version.Minor >= "2" Then
                Me.m_oForm.ComboBoxMb.Visible = False
                Me.m_oForm.LabelMb.Visible = False
                Me.m_oForm.LabelMbdesde.Visible = False

            End If

            Me.m_oForm.buttonPath.Text = "..."
            ' CrearXmlPathDatos writes one Configuracion element with a single simple PathDatos
            ' child. DataSet.ReadXml infers that as table 0 with one row and a PathDatos column,
            ' which is the cell read here.
            If System.IO.File.Exists("ConfiguracionLocalInicioAplicacion.xml") = True Then
                Dim ds As New DataSet
                ds.ReadXml("ConfiguracionLocalInicioAplicacion.xml")
                Dim sPathDatos As String
                sPathDatos = ds.Tables(0).Rows(0)("PathDatos")
                Me.m_oForm.txtpathDatos.Text = sPathDatos

            End If
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Reloads all four DataSets and reconfigures their grids, throwing away any unsaved edits;
    ''' MenuEliminarAutorizado also calls it after deleting.
    ''' </summary>
    Friend Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Refrescar()
            Call RefrescarActualizacionesExp()
            Call RefrescarDocs()
            Call RefrescarUsuarios()

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Works on the row holding the current cell. Row 0 is the header, so RowIndex must be greater
    ''' than 0. Nothing is deleted unless espropietario (grid column 3) is 0. In that case the
    ''' arq_autorizados and usuarios rows are removed at once. When id_entidad is also negative, the
    ''' user is asked before the colegiado's remaining data is deleted.
    ''' </summary>
    Friend Sub MenuEliminarAutorizado(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim currentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
        Dim iIdColegiado As Integer
        Dim iIdEntidad As Integer
        Try
            currentCell = Me.m_oForm.GridArqAutorizados.CurrentCell
            If currentCell.RowIndex > 0 Then
                iIdEntidad = CInt(Me.m_oForm.GridArqAutorizados(currentCell.RowIndex, 1).CellValue)
                iIdColegiado = CInt(Me.m_oForm.GridArqAutorizados(currentCell.RowIndex, 2).CellValue)
                If Me.m_oForm.GridArqAutorizados(currentCell.RowIndex, 3).CellValue = 0 Then
                    '16-09-2010
                    Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from arq_autorizados where id_colegiado=" & iIdColegiado.ToString))
                    Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from usuarios where id_entidad=" & iIdEntidad.ToString))

                    ' Example: id_entidad -5 with espropietario 0 leads to the question and, on
                    ' Yes, the full purge; id_entidad 12 with espropietario 0 stops after the two
                    ' deletes above.
                    If Me.m_oForm.GridArqAutorizados(currentCell.RowIndex, 1).CellValue < 0 Then
                        If Gui.Forms.WinMsgForm.ShowQuestion("¿" & Generic.Resources.ResourcesPool.GetString("TextMessagePreguntarEliminarColegiadoAutorizado") & " " & iIdColegiado.ToString & "?", Windows.Forms.MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                            ' Repaints the form after the dialog closes, so the long series of
                            ' deletes does not run behind a stale image of the dialog.
                            Call m_oForm.Refresh()

                            ' Rows keyed by id_colegiado go first and arq_Colegiados last; the
                            ' rows keyed by id_entidad come after them.
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from arq_estatus_colegial where id_colegiado=" & iIdColegiado.ToString))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from arq_estatus_laboral where id_colegiado=" & iIdColegiado.ToString))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from arq_atributos where id_colegiado=" & iIdColegiado.ToString))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from arq_estatus_pagos where id_colegiado=" & iIdColegiado.ToString))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from arq_estatus_habilitado where id_colegiado=" & iIdColegiado.ToString))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from arq_obrashabilitados where id_colegiado=" & iIdColegiado.ToString))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from arq_sociedadescolegiados where id_colegiado=" & iIdColegiado.ToString))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from arq_cargos where id_colegiado=" & iIdColegiado.ToString))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from arq_titulos where id_colegiado=" & iIdColegiado.ToString))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from arq_Colegiados where id_colegiado=" & iIdColegiado.ToString))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from datos_entidades_personas where id_entidad=" & iIdEntidad.ToString))
                            ' Failures in these last three entity deletes are swallowed, so the
                            ' refresh below still runs; each one is attempted only if the one
                            ' before it succeeded.
                            Try

                                Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from certificados where id_entidad=" & iIdEntidad.ToString))
                                Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from histo_nif where id_entidad=" & iIdEntidad.ToString))

                                Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(Database.Item(DBPROVIDER_CENTRAL).NewCommand("delete from datos_entidades_entidades where id_entidad=" & iIdEntidad.ToString))
                            Catch

                            End Try
                        End If
                        '***********************************************************
                    End If
                    '10-09-2010
                Else

                End If
            End If
            ' Runs on every call, even when no row was selected or nothing was deleted, so the
            ' grid always shows the database state afterward.
            Call Me.MenuRefrescar(sender, e)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

#Region "configuracion del grid"

    ''' <summary>
    ''' Binds the ArqAutorizados table and sets cell types, widths, hidden columns and date formats
    ''' inside one BeginUpdate/EndUpdate pair, so the grid repaints once at the end. It must run
    ''' after CargarDataSetArqAutorizados, because it binds whatever table the field holds at that
    ''' moment.
    ''' </summary>
    Private Sub Configura_Columnas_Grid()
        Try
            Dim dg As Gui.Forms.WinDataGrid
            dg = Me.m_oForm.GridArqAutorizados
            With dg
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                .ChangeDisplayMode(Gui.DisplayModes.Edit)


                Me.m_oForm.GridArqAutorizados.Bind(m_dSetArqAutorizados.Tables("ArqAutorizados"))

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False


                ' Static cells are read-only displays; only for the "userwebcall" user does
                ' espropietario become an editable text box, and the two sync dates always get
                ' calendar editors.
                .SetColumnCellType(Columnas.id_entidad, Gui.Forms.WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(Columnas.id_colegiado, Gui.Forms.WinDataGrid.CellTypes.[Static])
                If SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall" Then
                    .SetColumnCellType(Columnas.espropietario, Gui.Forms.WinDataGrid.CellTypes.[Static])
                Else
                    .SetColumnCellType(Columnas.espropietario, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                End If
                .SetColumnCellType(Columnas.Fecha_ultima_Sincro, Gui.Forms.WinDataGrid.CellTypes.MonthCalendar)
                .SetColumnCellType(Columnas.Fecha_ultima_Sincro_servidor, Gui.Forms.WinDataGrid.CellTypes.MonthCalendar)

                ' Widths are given by the grid model's column number; a width of 0 collapses that
                ' column from view without removing it from the binding.
                .Model.ColWidths.Item(1) = 55
                .Model.ColWidths.Item(2) = Y_INICIAL_GRID
                .Model.ColWidths.Item(3) = 30
                .Model.ColWidths.Item(4) = 0
                .Model.ColWidths.Item(7) = 210

                ' Two column ranges are always hidden; for users other than "userwebcall",
                ' ultima_mod_fecha and id_colegiado are hidden as well.
                .SetColHidden(Columnas.ultima_mod_usuario, Columnas.Fecha_ultima_Sincro_servidor, True)
                .SetColHidden(8, 8, True)
                If SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall" Then
                    .SetColHidden(Columnas.ultima_mod_fecha, Columnas.ultima_mod_fecha, True)
                    .SetColHidden(Columnas.id_colegiado, Columnas.id_colegiado, True)
                End If


                ' Under .NET custom format rules, "MM" is the month and "hh" is the hour on a
                ' 12-hour clock.
                .Binder.InternalColumns.Item(Columnas.Fecha_ultima_Sincro).StyleInfo.Format = "dd-MM-yyyy hh:mm:ss"
                .Binder.InternalColumns.Item(Columnas.Fecha_ultima_Sincro_servidor).StyleInfo.Format = "dd-MM-yyyy hh:mm:ss"

                ' Hands the shared resource manager to the grid wrapper so it can localize the
                ' grid's text before the update block closes.
                .ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                .EndUpdate(True)
            End With

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Saves the three form settings as attributes first, so they persist even if the table update
    ''' later fails. It then commits the open cell edit, passes the whole ArqAutorizados table to
    ''' Arquitecto.ActualizaArqAutorizados with the connected user name, and reloads. bResultadoOk
    ''' is set to True just before it is tested, so the update branch always runs.
    ''' </summary>
    Friend Sub buttonGuardar_Click()
        Dim bResultadoOk As Boolean
        Dim i As Integer
        Dim oArquitecto As Arquitecto
        Try
            oArquitecto = New Arquitecto

            bResultadoOk = True


            ' Stored values: the PIN combo's selected index, the checkbox as 1 or 0, and the MB
            ' combo's text. Refrescar reads all three back.
            SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("PeticionTokenTortafen", Me.m_oForm.ComboBoxTipoPin.SelectedIndex)
            SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("MapeoCertTokenTortafenToStoreWindows", IIf(Me.m_oForm.chkCopyCertToSystem.Checked = True, 1, 0))

            SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo("MbMinimosParaTroceoMTOM", Me.m_oForm.ComboBoxMb.Text)
            ''''''''''''''''''''''''''
            'Grabar los cambios
            Me.m_oForm.GridArqAutorizados.CurrentCell.ConfirmChanges()
            ' Repositions the current cell to column 0 of the row numbered Binder.RecordCount - 1
            ' before the table is sent.
            Me.m_oForm.GridArqAutorizados.CurrentCell.MoveTo(Me.m_oForm.GridArqAutorizados.Binder.RecordCount - 1, 0)

            If bResultadoOk = True Then
                Me.m_oForm.Cursor = Cursors.WaitCursor
                oArquitecto.ActualizaArqAutorizados(m_dSetArqAutorizados.Tables("ArqAutorizados"), New Object() {SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado})
                ' Marks every row Unchanged once the component has been called; Refrescar then
                ' replaces the DataSet with a fresh copy from the server.
                m_dSetArqAutorizados.Tables("ArqAutorizados").AcceptChanges()

                ' refrescar el data set
                Refrescar()
                Me.m_oForm.Cursor = Cursors.Default
            End If
        Catch ex As LogSavedException
            Throw (ex)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            ' Runs on failure too, so the wait cursor set before the update never stays on screen
            ' after an exception.
            Me.m_oForm.Cursor = Cursors.Default
            oArquitecto = Nothing

        End Try
    End Sub


    ''' <summary>
    ''' Closes and disposes the form without saving anything; pending grid edits are simply dropped.
    ''' </summary>
    Friend Sub buttoncancelar_Click()
        Try
            Me.m_oForm.Close()
            Me.m_oForm.Dispose()
        Catch ex As LogSavedException
            Me.m_oForm.Cursor = Cursors.Default
            Throw (ex)

        Catch ex As Exception
            Me.m_oForm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally


        End Try

    End Sub

#Region "Carga y refresco del dataset"

    ''' <summary>
    ''' Replaces the architects DataSet with the one returned by Arquitecto.GetArqAutorizados; the
    ''' component is created for this call only.
    ''' </summary>
    Private Sub CargarDataSetArqAutorizados()
        Dim oArquitecto As Arquitecto
        Try

            oArquitecto = New Arquitecto
            m_dSetArqAutorizados = oArquitecto.GetArqAutorizados


        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            oArquitecto = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Runs for each cell as the grid prepares its style, so the buttons are hidden on every cell,
    ''' not only on the new-row line.
    ''' </summary>
    Friend Sub GridArqAutorizados_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            'ocultar el Boton Nueva Fila del grid---esta programacion debe ir luego
            'del comando que configura el tipo de columnas y pone las cabeceras
            'para poder hacer un GridColWidth, si no, pone chorraso a las cabeceras
            e.Style.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Hide
            Return
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Copies the three attributes into the form and then reloads and reconfigures the architects
    ''' grid. Load, the menu refresh and the save handler all depend on it. An attribute that is
    ''' missing (Nothing) leaves its control as it is, except for the MB combo, which falls back to
    ''' "1".
    ''' </summary>
    Private Sub Refrescar()
        Dim s As String
        Try
            s = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("PeticionTokenTortafen")
            If s IsNot Nothing Then
                ' The stored text is compared with True under VB conversion rules: "1" converts to
                ' True and selects index 1, while "0" converts to False and selects index 0.
                Me.m_oForm.ComboBoxTipoPin.SelectedIndex = CInt(IIf(SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("PeticionTokenTortafen") = True, 1, 0))


            End If
            s = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("MapeoCertTokenTortafenToStoreWindows")
            If s IsNot Nothing Then
                Me.m_oForm.chkCopyCertToSystem.Checked = CBool(IIf(SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("MapeoCertTokenTortafenToStoreWindows") = True, True, False))

            End If


            s = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("MbMinimosParaTroceoMTOM")
            If s IsNot Nothing Then
                Me.m_oForm.ComboBoxMb.Text = SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo("MbMinimosParaTroceoMTOM")

            Else
                Me.m_oForm.ComboBoxMb.Text = "1"
            End If

            ' The load must come before the grid setup, because Configura_Columnas_Grid binds
            ' m_dSetArqAutorizados.Tables("ArqAutorizados").
            CargarDataSetArqAutorizados()
            Configura_Columnas_Grid()


        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Each Modified row in ActualizacionesExpedientes becomes one UPDATE keyed on id_expediente.
    ''' The same date is written to both the local and the servidor date columns. Statements run one
    ''' at a time, so if a later row throws (for example an empty date cell that cannot convert to
    ''' Date), the rows before it stay written.
    ''' </summary>
    Friend Sub buttonGuardarActExp_Click()
        Dim bResultadoOk As Boolean
        Dim i As Integer
        Dim dbCmd As IDbCommand
        Try
            bResultadoOk = True

            'Grabar los cambios
            Me.m_oForm.gridActExp.CurrentCell.ConfirmChanges()

            With m_dSetActualizacionesExp.Tables("ActualizacionesExpedientes")

                'si todas las columnas son correctas, proceder a la modificacion
                If bResultadoOk = True Then
                    Me.m_oForm.Cursor = Cursors.WaitCursor

                    For i = 0 To .Rows.Count - 1
                        'modificacion de la solicitud
                        If .Rows(i).RowState = DataRowState.Modified Then
                            'modificar
                            dbCmd = dbCmdUpdateFechaUltimaModificacionExpedientes(.Rows(i).Item(ColumnasAct.fecha_ultima_actualizacion_expediente), .Rows(i).Item(ColumnasAct.fecha_ultima_actualizacion_expediente), .Rows(i).Item(ColumnasAct.id_expediente))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(dbCmd)


                        End If
                    Next
                    ' Reloading rebuilds the grid from the database and so clears every RowState;
                    ' without this, the same rows would be sent again on the next save.
                    Call RefrescarActualizacionesExp()

                    Me.m_oForm.Cursor = Cursors.Default


                End If
            End With
        Catch ex As LogSavedException
            Throw (ex)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            Me.m_oForm.Cursor = Cursors.Default

        End Try
    End Sub

    ''' <summary>
    ''' Shared by load, the menu refresh, the cancel button and the save handler; each call replaces
    ''' the DataSet and rebinds gridActExp.
    ''' </summary>
    Private Sub RefrescarActualizacionesExp()
        Try

            CargarDataSetActualizacionesExp()
            Configura_Columnas_Grid_ActExp()

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub


    ''' <summary>
    ''' Reloads the Docs table and rebinds gridDocs; buttoncancelarDocs_Click relies on this to
    ''' discard edits.
    ''' </summary>
    Private Sub RefrescarDocs()
        Try

            CargarDataSetDocs()
            Configura_Columnas_Grid_Docs()

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub
    ''' <summary>
    ''' Reloads the Usuarios table and rebinds GridUsuarios; edits and deletes that were not saved
    ''' are lost.
    ''' </summary>
    Private Sub RefrescarUsuarios()
        Try
            CargarUsuarios()
            Configura_Columnas_Grid_Usuarios()
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Cancelling is just a reload, so any unsaved date edits in the grid are replaced by the
    ''' database values.
    ''' </summary>
    Friend Sub buttoncancelarAct_Click()
        Try

            RefrescarActualizacionesExp()


        Catch ex As LogSavedException
            Me.m_oForm.Cursor = Cursors.Default
            Throw (ex)

        Catch ex As Exception
            Me.m_oForm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally


        End Try

    End Sub


    Friend Sub buttoncancelarDocs_Click()
        Try

            RefrescarDocs()

        Catch ex As LogSavedException
            Me.m_oForm.Cursor = Cursors.Default
            Throw (ex)

        Catch ex As Exception
            Me.m_oForm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally


        End Try
    End Sub


    Friend Sub buttoncancelarUsuarios_Click()
        Try

            RefrescarUsuarios()

        Catch ex As LogSavedException
            Me.m_oForm.Cursor = Cursors.Default
            Throw (ex)

        Catch ex As Exception
            Me.m_oForm.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally


        End Try
    End Sub
    ''' <summary>
    ''' Only expedients that have a row in actualizaciones_expedientes appear, because of the inner
    ''' join; results are sorted by id_expediente, largest first.
    ''' </summary>
    Private Sub CargarDataSetActualizacionesExp()

        Try
            m_dSetActualizacionesExp = New DataSet

            Dim sSof As String
            Dim dbCmd As IDbCommand

            sSof = "SELECT Expedientes.id_expediente,Expedientes.expediente_codigo_estudio,Expedientes.expediente_codigo,Expedientes.Ultima_Modificacion_Usuario,Expedientes.Ultima_Modificacion_Fecha,actualizaciones_expedientes.Fecha_Ultima_Actualizacion " & _
                   " FROM actualizaciones_expedientes INNER JOIN Expedientes ON actualizaciones_expedientes.id_Expediente = Expedientes.id_expediente " & _
                     "Order by actualizaciones_expedientes.id_Expediente desc "
            dbCmd = Database.Item(DBPROVIDER_CENTRAL).NewCommand(sSof)
            Database.Item(DBPROVIDER_CENTRAL).GetDataSetFromQuery(dbCmd, m_dSetActualizacionesExp, "ActualizacionesExpedientes")

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
        End Try

    End Sub


    ''' <summary>
    ''' The only editable column is fecha_ultima_actualizacion_expediente, a text box whose edits
    ''' buttonGuardarActExp_Click turns into UPDATEs; every other column is Static.
    ''' </summary>
    Private Sub Configura_Columnas_Grid_ActExp()
        Try
            Dim dg As Gui.Forms.WinDataGrid
            dg = Me.m_oForm.gridActExp
            With dg
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                .ChangeDisplayMode(Gui.DisplayModes.Edit)

                .Bind(Me.m_dSetActualizacionesExp.Tables("ActualizacionesExpedientes"))

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False


                .SetColumnCellType(ColumnasAct.id_expediente, Gui.Forms.WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(ColumnasAct.ultima_mod_fecha, Gui.Forms.WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(ColumnasAct.ultima_mod_usuario, Gui.Forms.WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(ColumnasAct.Expediente_Codigo, Gui.Forms.WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(ColumnasAct.Expediente_Codigo_Estudio, Gui.Forms.WinDataGrid.CellTypes.[Static])

                .SetColumnCellType(ColumnasAct.fecha_ultima_actualizacion_expediente, Gui.Forms.WinDataGrid.CellTypes.TextBox)

                ' Widths are set by model column number; the literal 6 sits alongside the
                ' enum-based entries.
                .Model.ColWidths.Item(ColumnasAct.Expediente_Codigo_Estudio) = 80
                .Model.ColWidths.Item(ColumnasAct.ultima_mod_usuario) = 80
                .Model.ColWidths.Item(ColumnasAct.Expediente_Codigo) = 80
                .Model.ColWidths.Item(ColumnasAct.fecha_ultima_actualizacion_expediente) = 0
                .Model.ColWidths.Item(ColumnasAct.ultima_mod_fecha) = 100
                .Model.ColWidths.Item(6) = 150


                .Binder.InternalColumns.Item(ColumnasAct.ultima_mod_fecha).StyleInfo.Format = "dd-MM-yyyy hh:mm:ss"
                .Binder.InternalColumns.Item(ColumnasAct.fecha_ultima_actualizacion_expediente).StyleInfo.Format = "dd-MM-yyyy hh:mm:ss"

                .ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                .EndUpdate(True)
            End With

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub


    ''' <summary>
    ''' Joins documentos, expedientes and actualizaciones_documentos on id_expediente and on the
    ''' document pair, so a document without an actualizaciones_documentos row does not appear.
    ''' Results are sorted by last modification date, most recent first.
    ''' </summary>
    Private Sub CargarDataSetDocs()

        Try
            m_dSetDocs = New DataSet

            Dim sSof As String
            Dim dbCmd As IDbCommand

            sSof = "select documentos.id_expediente,Expediente_Codigo_Estudio,Expediente_Codigo,documentos.id_documento,documentos.fecha_entrada,documentos.fecha_visado, " & _
                    "documentos.ultima_modificacion_usuario,documentos.ultima_modificacion_fecha, enviocompleto as EC, actualizaciones_documentos.Fecha_Ultima_Actualizacion " & _
                    "  From documentos, expedientes,actualizaciones_documentos  where documentos.id_Expediente=expedientes.id_Expediente " & _
                    " and documentos.id_Expediente=actualizaciones_documentos.id_Expediente " & _
                    " and documentos.id_documento=actualizaciones_documentos.id_documento " & _
                    " order by documentos.ultima_modificacion_fecha desc"

            dbCmd = Database.Item(DBPROVIDER_CENTRAL).NewCommand(sSof)
            Database.Item(DBPROVIDER_CENTRAL).GetDataSetFromQuery(dbCmd, m_dSetDocs, "Docs")

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Four columns are text boxes: envio_completo, the update date, fecha_entrada and
    ''' fecha_visado. buttonGuardarDocs_Click writes only envio_completo and the update date to the
    ''' database, and the refresh after saving restores the other two from the database.
    ''' </summary>
    Private Sub Configura_Columnas_Grid_Docs()
        Try
            Dim dg As Gui.Forms.WinDataGrid
            dg = Me.m_oForm.gridDocs
            With dg
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                .ChangeDisplayMode(Gui.DisplayModes.Edit)

                .Bind(Me.m_dSetDocs.Tables("Docs"))

                .SetColumnCellType(ColumnasDocs.envio_completo, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasDocs.ultima_mod_fecha, Gui.Forms.WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(ColumnasDocs.fecha_ultima_actualizacion_documento, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasDocs.fecha_entrada, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasDocs.fecha_visado, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(ColumnasDocs.Expediente_Codigo, Gui.Forms.WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(ColumnasDocs.id_documento, Gui.Forms.WinDataGrid.CellTypes.[Static])
                .SetColumnCellType(ColumnasDocs.id_expediente, Gui.Forms.WinDataGrid.CellTypes.[Static])

                ' Widths mix enum members and literal model column numbers; a later assignment to
                ' the same number overrides an earlier one.
                .Model.ColWidths.Item(ColumnasDocs.Expediente_Codigo_Estudio) = 63
                .Model.ColWidths.Item(ColumnasDocs.id_documento) = 64

                .Model.ColWidths.Item(2) = 54
                .Model.ColWidths.Item(4) = 33
                .Model.ColWidths.Item(5) = 65
                .Model.ColWidths.Item(6) = 65
                .Model.ColWidths.Item(8) = 110

                .Model.ColWidths.Item(ColumnasDocs.ultima_mod_fecha) = 72
                .Model.ColWidths.Item(10) = 150
                .Model.ColWidths.Item(9) = 25

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                .Binder.InternalColumns.Item(ColumnasDocs.fecha_entrada).StyleInfo.Format = "dd-MM-yyyy hh:mm:ss"
                .Binder.InternalColumns.Item(ColumnasDocs.fecha_visado).StyleInfo.Format = "dd-MM-yyyy hh:mm:ss"
                .Binder.InternalColumns.Item(ColumnasDocs.ultima_mod_fecha).StyleInfo.Format = "dd-MM-yyyy hh:mm:ss"
                .Binder.InternalColumns.Item(ColumnasDocs.fecha_ultima_actualizacion_documento).StyleInfo.Format = "dd-MM-yyyy hh:mm:ss"


                .ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                .EndUpdate(True)
            End With

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' For each Modified row in Docs, sets documentos.enviocompleto from the EC cell. When the
    ''' update-date cell is not DBNull, it also writes that date into actualizaciones_documentos.
    ''' Both statements are keyed on id_expediente plus id_documento.
    ''' </summary>
    Friend Sub buttonGuardarDocs_Click()

        Try

            Dim bResultadoOk As Boolean
            Dim i As Integer
            Dim dbCmd As IDbCommand

            bResultadoOk = True

            'Grabar los cambios
            Me.m_oForm.gridDocs.CurrentCell.ConfirmChanges()

            With m_dSetDocs.Tables("docs")

                'si todas las columnas son correctas, proceder a la modificacion
                If bResultadoOk = True Then
                    Me.m_oForm.Cursor = Cursors.WaitCursor

                    For i = 0 To .Rows.Count - 1
                        'modificacion de la solicitud
                        If .Rows(i).RowState = DataRowState.Modified Then

                            dbCmd = dbCmdUpdateEnvioCompletoDocumento(.Rows(i).Item(ColumnasDocs.id_expediente), .Rows(i).Item(ColumnasDocs.id_documento), .Rows(i).Item(ColumnasDocs.envio_completo))
                            dbCmd = dbCmdUpdateEnvioCompletoDocumento(.Rows(i).Item(ColumnasDocs.id_expediente), .Rows(i).Item(ColumnasDocs.id_documento), .Rows(i).Item(ColumnasDocs.envio_completo))
                            ' Runs the enviocompleto update; the Integer parameters of the builder
                            ' convert the cell values, so an empty EC cell would fail that
                            ' conversion.
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(dbCmd)

                            ' Skipping DBNull keeps an empty date from reaching the Date parameter
                            ' of dbCmdUpdateFechaUltimaModificacionDocumentos, which could not
                            ' convert it.
                            If .Rows(i).Item(ColumnasDocs.fecha_ultima_actualizacion_documento) IsNot DBNull.Value Then
                                dbCmd = dbCmdUpdateFechaUltimaModificacionDocumentos(.Rows(i).Item(ColumnasDocs.fecha_ultima_actualizacion_documento), .Rows(i).Item(ColumnasDocs.id_expediente), .Rows(i).Item(ColumnasDocs.id_documento))
                                Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(dbCmd)


                            End If

                        End If
                    Next
                    ' Reloads from the database, so the grid shows what was actually stored and no
                    ' row stays Modified.
                    Call RefrescarDocs()
                    Me.m_oForm.Cursor = Cursors.Default


                End If
            End With
        Catch ex As LogSavedException
            Throw (ex)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            Me.m_oForm.Cursor = Cursors.Default

        End Try

    End Sub

    ''' <summary>
    ''' Picks a target folder, unregisters any capicom.dll there with regsvr32 /u, copies the copy
    ''' from the application folder over it, and registers it again. Example: System is
    ''' C:\Windows\System32, so the probe is c:\windows\syswow64. If that folder exists the DLL goes
    ''' there; otherwise it goes into the System folder itself.
    ''' </summary>
    Friend Sub MenuHerramientasRegistrarCapicom()
        Dim sSystemPath As String
        Dim sPathCapicom As String
        Dim scommand As String

        Try
            If IO.Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.System).ToLower.Replace("system32", "syswow64")) = False Then
                sSystemPath = System.Environment.GetFolderPath(Environment.SpecialFolder.System)

                sPathCapicom = sSystemPath & "\" & "capicom.dll"
                ' Failures while unregistering or copying are swallowed, so registration below is
                ' still attempted with whatever file is already in place.
                Try
                    scommand = "regsvr32  /u " & """" & sPathCapicom & """"
                    Generic.ServiceComponents.Utilities.ExecuteCommandLineApp(scommand, True, False)
                    Me.m_oForm.Refresh()
                    System.IO.File.Copy(Application.StartupPath & "\" & "capicom.dll", sPathCapicom, True)
                    Gui.Forms.WinMsgForm.ShowMsg("Capicom copiada en " & sSystemPath)
                    Me.m_oForm.Refresh()
                Catch
                End Try
                ' Registration runs only when the folder and the DLL both exist, which covers the
                ' case where the copy failed and no earlier file was there.
                If IO.Directory.Exists(sSystemPath) AndAlso IO.File.Exists(sPathCapicom) Then
                    scommand = "regsvr32  " & """" & sPathCapicom & """"
                    Generic.ServiceComponents.Utilities.ExecuteCommandLineApp(scommand, True, False)
                    Me.m_oForm.Refresh()
                End If


            Else
                sSystemPath = System.Environment.GetFolderPath(Environment.SpecialFolder.System).ToLower.Replace("system32", "syswow64")

                sPathCapicom = sSystemPath & "\" & "capicom.dll"
                ' The same sequence as the branch above, applied to the syswow64 folder.
                Try
                    scommand = "regsvr32  /u " & """" & sPathCapicom & """"
                    Generic.ServiceComponents.Utilities.ExecuteCommandLineApp(scommand, True, False)
                    Me.m_oForm.Refresh()
                    System.IO.File.Copy(Application.StartupPath & "\" & "capicom.dll", sPathCapicom, True)
                    Gui.Forms.WinMsgForm.ShowMsg("Capicom copiada en syswow64")
                    Me.m_oForm.Refresh()
                Catch
                End Try
                If IO.Directory.Exists(sSystemPath) AndAlso IO.File.Exists(sPathCapicom) Then
                    scommand = "regsvr32  " & """" & sPathCapicom & """"
                    Generic.ServiceComponents.Utilities.ExecuteCommandLineApp(scommand, True, False)
                    Me.m_oForm.Refresh()
                End If
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Creates a new DataSet and fills "Usuarios" from dbCmdSelectUsuarios, so column order follows
    ''' that SELECT: name first, entity second.
    ''' </summary>
    Private Sub CargarUsuarios()
        Dim dbCmd As IDbCommand

        Try

            m_dSetUsuarios = New DataSet

            dbCmd = dbCmdSelectUsuarios()
            Database.Item(DBPROVIDER_CENTRAL).GetDataSetFromQuery(dbCmd, m_dSetUsuarios, "Usuarios")

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
        End Try

    End Sub

    ''' <summary>
    ''' The only grid with EnableRemove set, which lets the user delete rows;
    ''' buttonGuardarUsuarios_Click then turns those Deleted rows into DELETE statements.
    ''' </summary>
    Private Sub Configura_Columnas_Grid_Usuarios()
        Try
            Dim dg As Gui.Forms.WinDataGrid
            dg = Me.m_oForm.GridUsuarios
            With dg
                .BeginUpdate(Syncfusion.Windows.Forms.BeginUpdateOptions.Invalidate)
                .ChangeDisplayMode(Gui.DisplayModes.Edit)

                .Bind(Me.m_dSetUsuarios.Tables("Usuarios"))


                .SetColumnCellType(0, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(1, Gui.Forms.WinDataGrid.CellTypes.TextBox)

                .Model.ColWidths.Item(1) = 70
                .Model.ColWidths.Item(2) = 55

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = True


                .ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                .EndUpdate(True)
            End With

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Modified rows become UPDATEs and Deleted rows become DELETEs, both matched on the original
    ''' user name. Added rows cannot occur because the grid disables adding.
    ''' </summary>
    Friend Sub buttonGuardarUsuarios_Click()

        Try

            Dim bResultadoOk As Boolean
            Dim i As Integer
            Dim dbCmd As IDbCommand

            bResultadoOk = True

            'Grabar los cambios
            Me.m_oForm.GridUsuarios.CurrentCell.ConfirmChanges()

            With m_dSetUsuarios.Tables("usuarios")

                'si todas las columnas son correctas, proceder a la modificacion
                If bResultadoOk = True Then
                    Me.m_oForm.Cursor = Cursors.WaitCursor
                    For i = 0 To .Rows.Count - 1
                        'modificacion de la solicitud
                        If .Rows(i).RowState = DataRowState.Modified Then

                            ' The original version of column 0 is the WHERE key, which lets a
                            ' rename work. Example: renaming u1 to u2 with entity 7 sets the name
                            ' to u2 and id_entidad to 7 on the row whose name is u1.
                            dbCmd = dbCmdUpdateUsuarios(.Rows(i).Item(0, DataRowVersion.Original), .Rows(i).Item(0), .Rows(i).Item(1))
                            Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(dbCmd)
                        Else
                            If .Rows(i).RowState = DataRowState.Deleted Then
                                ' A Deleted row's current values cannot be read, so the name comes
                                ' from DataRowVersion.Original. Deleted rows stay in Rows until
                                ' AcceptChanges or the reload below.
                                dbCmd = dbCmdDeleteUsuarios(.Rows(i).Item(0, DataRowVersion.Original))
                                Database.Item(DBPROVIDER_CENTRAL).ExecuteQuery(dbCmd)
                            End If
                        End If

                    Next
                    Call RefrescarUsuarios()
                    Me.m_oForm.Cursor = Cursors.Default


                End If
            End With
        Catch ex As LogSavedException
            Throw (ex)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            Me.m_oForm.Cursor = Cursors.Default

        End Try

    End Sub

    ''' <summary>
    ''' After validation, the entered path is compared with the "Path Datos" app setting, ignoring
    ''' case and surrounding spaces. If they match, the method returns without changes. Otherwise it
    ''' calls ModificarPathDatosdeTorneRa, writes ConfiguracionLocalInicioAplicacion.xml, tells the
    ''' user to restart, and shuts the application down.
    ''' </summary>
    Friend Sub buttonGuardarPathRuta()
        Dim iProcesses As Integer
        Dim arrProcessNames As Process()
        Try
            If ValidacionPathDatos(Me.m_oForm.txtpathDatos.Text.Trim) = True Then


                Dim sPathdatos As String = System.Configuration.ConfigurationSettings.AppSettings.Get("Path Datos")
                ' An empty or missing setting falls through to the update, so a first-time path is
                ' always saved.
                If sPathdatos = "" Or sPathdatos Is Nothing Then

                Else
                    If sPathdatos.Trim.ToLower = Me.m_oForm.txtpathDatos.Text.Trim.ToLower Then
                        Return
                    End If
                End If


                Call ModificarPathDatosdeTorneRa(Me.m_oForm.txtpathDatos.Text)
                CrearXmlPathDatos(Me.m_oForm.txtpathDatos.Text.Trim)
                Gui.Forms.WinMsgForm.ShowMsg("Datos de TorneRa en ubicación distinta. Reiniciar aplicación")

                ' Application.Exit closes the forms and returns, so the loop below still runs and
                ' ends any process named SolteVan.TorneRa.Aplicacion; each failed Kill is ignored.
                Application.Exit()
                Try
                    arrProcessNames = System.Diagnostics.Process.GetProcessesByName("SolteVan.TorneRa.Aplicacion")
                    For iProcesses = 0 To arrProcessNames.GetLength(0) - 1
                        Try
                            arrProcessNames(iProcesses).Kill()
                        Catch
                        End Try
                    Next
                Catch
                End Try
            End If
        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            Me.m_oForm.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Se asegura que el path de datos cumple los requisitos 
    ''' de tornera y es valido para tornera
    ''' </summary>
    ''' <returns>si es un path valido para TorneRa</returns>
    ''' <remarks></remarks>
    Friend Function ValidacionPathDatos(ByVal sPathDatos As String) As Boolean

        ' Starts True and is cleared by the first failed check; the checks run in order: folder
        ' name, EstructuraDocumental, mdb, then mdb\torneralocal.mdb.
        Dim bPathValido As Boolean = True

        Try
            ' The path must end in "datos" and its last folder must be exactly "datos", both
            ' ignoring case. Example: D:\x\Datos passes, while D:\x\misdatos ends in "datos" but
            ' its last folder is misdatos, so it fails.
            If sPathDatos.ToLower.EndsWith("datos") AndAlso Generic.ServiceComponents.IOUtils.GetLastFolder(sPathDatos).ToLower = "datos" Then
                'estructuradocumental
                If Not System.IO.Directory.Exists(IO.Path.Combine(sPathDatos, "estructuradocumental")) Then
                    Gui.Forms.WinMsgForm.ShowError("Falta carpeta EstructuraDocumental")
                    bPathValido = False
                    ' Exit Try jumps past End Try straight to End Function, so the function
                    ' returns its default False, matching bPathValido; the error dialog has
                    ' already been shown.
                    Exit Try
                End If
                'mdb
                If Not System.IO.Directory.Exists(IO.Path.Combine(sPathDatos, "mdb")) Then
                    Gui.Forms.WinMsgForm.ShowError("Falta carpeta mdb")
                    bPathValido = False
                    Exit Try
                End If
                'torneralocal.mdb
                If Not System.IO.File.Exists(IO.Path.Combine(sPathDatos, "mdb\torneralocal.mdb")) Then
                    Gui.Forms.WinMsgForm.ShowError("Falta base de datos torneralocal.mdb")
                    bPathValido = False
                    Exit Try
                End If
            Else
                bPathValido = False
                Gui.Forms.WinMsgForm.ShowError("Debe finalizar en directorio Datos")
            End If

            ' Returns True only when every check passed; the exception handlers show an error and
            ' the function then returns its default False.
            Return bPathValido
        Catch lEx As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, lEx.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Function


    ''' <summary>
    ''' Builds an UPDATE on actualizaciones_expedientes. The first date goes to
    ''' fecha_ultima_actualizacion, the second to fecha_ultima_actualizacion_servidor, and both are
    ''' formatted by the provider's QueryLiteral.FromDateTime. The id is added as plain text. On
    ''' failure the command is disposed, the error is logged through the server log and
    ''' LogSavedException is thrown.
    ''' </summary>
    Public Function dbCmdUpdateFechaUltimaModificacionExpedientes(ByVal dtUltimaFechamodificacion As Date, ByVal dtUltimaFechaModificacionServidor As Date, ByVal iIdExpediente As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim sSql As New System.Text.StringBuilder(166)

        Try

            'construyendo SQL
            sSql.Append("UPDATE actualizaciones_expedientes SET ")
            sSql.Append(" actualizaciones_expedientes.fecha_ultima_actualizacion = " & Database.Item(DBPROVIDER_CENTRAL).QueryLiteral.FromDateTime(dtUltimaFechamodificacion) & ", ")
            sSql.Append(" actualizaciones_expedientes.fecha_ultima_actualizacion_servidor = " & Database.Item(DBPROVIDER_CENTRAL).QueryLiteral.FromDateTime(dtUltimaFechaModificacionServidor))
            sSql.Append(" WHERE id_expediente= " & iIdExpediente.ToString)

            cmd = Database.Item(DBPROVIDER_CENTRAL).NewCommand(sSql.ToString)

            Return cmd

        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds an UPDATE of actualizaciones_documentos.fecha_ultima_actualizacion for one document,
    ''' identified by both id_expediente and id_documento; the date is formatted by
    ''' QueryLiteral.FromDateTime.
    ''' </summary>
    Public Function dbCmdUpdateFechaUltimaModificacionDocumentos(ByVal dtUltimaFechamodificacion As Date, ByVal iIdExpediente As String, ByVal iIdDocumento As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim sSql As New System.Text.StringBuilder(166)

        Try

            'construyendo SQL
            sSql.Append("UPDATE actualizaciones_documentos SET ")
            sSql.Append(" actualizaciones_documentos.fecha_ultima_actualizacion = " & Database.Item(DBPROVIDER_CENTRAL).QueryLiteral.FromDateTime(dtUltimaFechamodificacion) & " ")
            sSql.Append(" WHERE id_expediente= " & iIdExpediente.ToString)
            sSql.Append(" ANd id_documento = " & iIdDocumento.ToString)
            cmd = Database.Item(DBPROVIDER_CENTRAL).NewCommand(sSql.ToString)

            Return cmd

        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds an UPDATE of documentos.enviocompleto for one expediente and documento pair; the
    ''' value goes through QueryLiteral.FromNumber, while the ids are appended with ToString.
    ''' </summary>
    Public Function dbCmdUpdateEnvioCompletoDocumento(ByVal iIdexpediente As Integer, ByVal iIdDocumento As Integer, ByVal iEnvioCompleto As Integer) As IDbCommand
        Dim cmd As IDbCommand
        Dim sSql As System.Text.StringBuilder

        Try

            'construyendo SQL
            sSql = New System.Text.StringBuilder(218)

            sSql.Append("UPDATE documentos ")
            sSql.Append("SET enviocompleto = " & Database.Item(DBPROVIDER_CENTRAL).QueryLiteral.FromNumber(iEnvioCompleto) & " ")
            sSql.Append(" WHERE id_expediente= " & iIdexpediente.ToString)
            sSql.Append(" and id_documento= " & iIdDocumento.ToString)
            cmd = Database.Item(DBPROVIDER_CENTRAL).NewCommand(sSql.ToString)
            Return cmd

        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds an UPDATE of usuarios that sets the name and id_entidad on the row whose current name
    ''' equals sUsuarioOriginal; both strings go through QueryLiteral.FromString.
    ''' </summary>
    Public Function dbCmdUpdateUsuarios(ByVal sUsuarioOriginal As String, ByVal sUsuario As String, ByVal iIdEntidad As Integer) As IDbCommand
        Dim cmd As IDbCommand
        Dim sSql As System.Text.StringBuilder

        Try

            'construyendo SQL
            sSql = New System.Text.StringBuilder(218)

            sSql.Append("UPDATE usuarios ")
            sSql.Append("SET id_nombre_usuario = " & Database.Item(DBPROVIDER_CENTRAL).QueryLiteral.FromString(sUsuario) & ", ")
            sSql.Append(" id_entidad = " & Database.Item(DBPROVIDER_CENTRAL).QueryLiteral.FromNumber(iIdEntidad) & " ")
            sSql.Append(" WHERE id_nombre_usuario= " & Database.Item(DBPROVIDER_CENTRAL).QueryLiteral.FromString(sUsuarioOriginal) & " ")
            cmd = Database.Item(DBPROVIDER_CENTRAL).NewCommand(sSql.ToString)
            Return cmd

        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Selects only the name and entity columns, in the order that CargarUsuarios and the save
    ''' handler rely on.
    ''' </summary>
    Public Function dbCmdSelectUsuarios() As IDbCommand
        Dim cmd As IDbCommand
        Dim sSql As System.Text.StringBuilder

        Try
            'construyendo SQL
            sSql = New System.Text.StringBuilder(218)

            sSql.Append("SELECT id_nombre_usuario, id_entidad ")
            sSql.Append(" FROM Usuarios ")
            cmd = Database.Item(DBPROVIDER_CENTRAL).NewCommand(sSql.ToString)

            Return cmd

        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSql = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Builds a DELETE on usuarios matched on the original name, passed through
    ''' QueryLiteral.FromString.
    ''' </summary>
    Public Function dbCmdDeleteUsuarios(ByVal sUsuarioOriginal As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim sSql As System.Text.StringBuilder

        Try

            'construyendo SQL
            sSql = New System.Text.StringBuilder(218)

            sSql.Append("delete from usuarios ")
            sSql.Append(" WHERE id_nombre_usuario= " & Database.Item(DBPROVIDER_CENTRAL).QueryLiteral.FromString(sUsuarioOriginal) & " ")
            cmd = Database.Item(DBPROVIDER_CENTRAL).NewCommand(sSql.ToString)
            Return cmd

        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes a new ConfiguracionLocalInicioAplicacion.xml with a Configuracion root holding one
    ''' PathDatos element, replacing any existing file. The relative name refers to the process's
    ''' current directory, which is where FormArqAutorizados_Load looks for it.
    ''' </summary>
    Private Sub CrearXmlPathDatos(ByVal sPathDatos As String)
        Dim xdd As System.Xml.XmlDataDocument


        Dim xmlDeclaracion As System.Xml.XmlDeclaration
        Dim xmlRaizElement As System.Xml.XmlElement
        Dim xmlElemento As System.Xml.XmlElement

        Try
            xdd = New System.Xml.XmlDataDocument
            xmlDeclaracion = xdd.CreateXmlDeclaration("1.0", "", "")
            xdd.AppendChild(xmlDeclaracion)

            xmlRaizElement = xdd.CreateElement("Configuracion")

            CrearElementoXML(xdd, xmlRaizElement, "PathDatos", sPathDatos)

            ' The root is attached only after its child is added, so the saved document holds the
            ' declaration followed by one complete element.
            xdd.AppendChild(xmlRaizElement)
            xdd.Save("ConfiguracionLocalInicioAplicacion.xml")

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub
    ''' <summary>
    ''' Creates the named element, sets its text (InnerText escapes XML special characters) and
    ''' appends it under xmlRaiz; the caller attaches xmlRaiz to the document.
    ''' </summary>
    Private Sub CrearElementoXML(ByRef xml As System.Xml.XmlDataDocument, ByRef xmlRaiz As System.Xml.XmlElement, ByVal sElemento As String, ByVal sValor As String)
        Dim xmlElemento As System.Xml.XmlElement
        Try
            xmlElemento = xml.CreateElement(sElemento)
            xmlElemento.InnerText = sValor
            xmlRaiz.AppendChild(xmlElemento)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException


        End Try
    End Sub

End Class
