' Runs a security administration form: it lists users, shows the selected user's permissions in a
' grid, and lets an editor merge whole roles' functionalities into those permissions before
' saving. On load, roles go into a combo, users go into a list view, and the form starts in view
' mode. Clicking a user fetches that user's permissions from AdminSeguridad into
' m_dSetPermisosUsuario, which the rebuilt grid shows through a DataView. Edit mode reveals the
' role controls, and picking a role appends its missing functionalities as new rows. Accept sends
' the DataSet's pending changes to the server and reloads, and Cancel reloads to drop them. Each
' method logs unexpected exceptions remotely and rethrows them as LogSavedException, and passes an
' already logged LogSavedException through unchanged.
Option Explicit On

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor
Imports Syncfusion.Windows.Forms
Imports System.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports System.Drawing
Imports System.Text
Imports Generic.Databases
Imports Gui
Imports Gui.Forms


Public Class FormAdminSeguridadCode

    ''' <summary>
    ''' String values stored in the grid's checkbox cells. ConfigureDataGrid uses CERO for unchecked
    ''' and UNO for checked.
    ''' </summary>
    Private Const CERO As String = "0"
    Private Const UNO As String = "1"

#Region "Class enumerations"
    Enum PermisosUsuario
        NoExisteUsuario = 0
        TienePermisos = 1
        NoTienePermisos = 2
    End Enum

#End Region

#Region "Definicion de variables"
    ''' <summary>
    ''' The form this class drives; every control access goes through it. The constructor sets it.
    ''' </summary>
    Private m_frmMeFormAdminSeguridad As FormAdminSeguridad
    ''' <summary>
    ''' Id of the role last applied from the combo. Load sets it to -1 so that any real selection
    ''' counts as a change. CargarRoles reselects it after rebinding, so a language change keeps the
    ''' chosen role.
    ''' </summary>
    Private m_iId_Rol_Permisos As Integer
    Private m_iId_Rol_Roles As Integer
    ''' <summary>
    ''' Permissions of the loaded user. The grid is bound to a view of its "Permisos" table, role
    ''' additions append to its first table, and Accept sends its pending changes. While it is
    ''' Nothing, AnadirFuncionalidadesDeRol does nothing.
    ''' </summary>
    Private m_dSetPermisosUsuario As DataSet
    Private m_dViewPermisos As DataView
    Private m_dSetFuncinalidades As DataSet
    ''' <summary>
    ''' Functionality names in the current language. The grid's first column uses this table as its
    ''' combo source, so stored ids display as names.
    ''' </summary>
    Private m_dTableFuncionalidades As DataTable
    ''' <summary>
    ''' Name of the user whose permissions are loaded. A click compares against it to avoid
    ''' reloading the same user, and Cancel, Accept and ChangeLenguage use it to reload.
    ''' </summary>
    Private m_sUltimoUsuario As String
    ''' <summary>
    ''' User list from Usuarios.GetUsuarios; its "SEG_Usuarios" table fills the list view.
    ''' </summary>
    Private m_dSetUsuarios As DataSet
    Private m_sUsuario As String

#End Region

#Region "Constructor and destructor"

    ''' <summary>
    ''' Casts the generic form to FormAdminSeguridad. A form of another type fails the cast, and
    ''' that failure is logged and rethrown as LogSavedException.
    ''' </summary>
    Public Sub New(ByRef frmFormAdminSeguridad As System.Windows.Forms.Form)

        Try
            ' Convert the Gui form to the corresponding form we are working on
            m_frmMeFormAdminSeguridad = CType(frmFormAdminSeguridad, FormAdminSeguridad)

        Catch exLogUIToSave As LogSavedException
            ' Rethrowing as-is keeps an error that was already logged lower down from being logged
            ' twice. The next branch logs anything else once and replaces it with
            ' LogSavedException, so callers only see that type.
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

#End Region

#Region "Implementacion del Form"

#Region "Control Events"

    Public Sub FormAdminSeguridad_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' Inicializamos m_iId_Rol_Permisos y m_iId_Rol_Roles para que sea recargado
            m_iId_Rol_Permisos = -1
            ' Both role ids start at -1 before CargarRoles runs. That way the combo's first
            ' selection never equals the stored id.
            m_iId_Rol_Roles = -1

            ' Cargamos los roles para el formulario de Permisos
            CargarRoles()

            ' Cargamos ListView de usuario
            CargarDataSetUsuarios()
            ' Must run after CargarDataSetUsuarios, because it reads m_dSetUsuarios.
            CargarDataSetUsuariosEnControles()

            ' Inicializamos Form en modo visualizacion
            m_frmMeFormAdminSeguridad.ChangeDisplayMode(DisplayModes.View)
            ' View mode hides the role label, combo and button and disables the panel. Cancel and
            ' Accept repeat these same steps, and MenuEditarDatosPersonales reverses them.
            m_frmMeFormAdminSeguridad.WinDataGridPermisos.BorderStyle = BorderStyle.FixedSingle
            m_frmMeFormAdminSeguridad.LabelRoles.Visible = False
            m_frmMeFormAdminSeguridad.ComboPerRoles.Visible = False
            m_frmMeFormAdminSeguridad.WinButtonAnadirRol.Visible = False
            m_frmMeFormAdminSeguridad.WinRoundPanel1.Enabled = False

            ' Establecemos los permisos que va a cargar el datagrid inicialmente a vacio para que no aparezca nada hasta 
            '  que el usuario seleccione un nombre.
            CargarPermisosDeUsuario(" ")

            ' Desactivamos el botón "Modificar" la primera vez que se carga el formulario
            DirectCast(m_frmMeFormAdminSeguridad.WinContextMenu, WinXPContextMenuGroup).Item(0)(0).Enabled = False

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Merges a role into the user's permissions as soon as a different role is selected. Selecting
    ''' the role already stored in m_iId_Rol_Permisos does nothing here. Before any user is loaded,
    ''' the merge itself is skipped.
    ''' </summary>
    Public Sub ComboPerRoles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' SelectedValue is an Object here, so this comparison is resolved at run time against
            ' the integer id.
            If m_frmMeFormAdminSeguridad.ComboPerRoles.SelectedValue <> m_iId_Rol_Permisos Then
                ' El usuario ha cambiado el rol, cargamos las funcionalides

                ' Obtenemos el Id del rol
                m_iId_Rol_Permisos = CType(m_frmMeFormAdminSeguridad.ComboPerRoles.SelectedValue, Integer)

                ' Añadimos las funcionalidades al DataSet del usuario
                AnadirFuncionalidadesDeRol(m_iId_Rol_Permisos)
            End If

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

#Region "Highest convenience methods"

    ''' <summary>
    ''' Copies chosen columns of a view into a new table with one unnamed column per index, in the
    ''' order given. For example, field ids {0, 2} over rows (5,"a",1) and (7,"b",0) give rows (5,1)
    ''' and (7,0). Any failure is logged and rethrown as LogSavedException.
    ''' </summary>
    Private Function TablaDeClaves(ByVal dViewDatos As DataView, ByVal sDataTableName As String, _
                                    ByVal ParamArray iFieldIds As Integer()) As DataTable

        ' One buffer is reused for every row. Rows.Add copies its values into a new row, so the
        ' rows stay independent.
        Dim iDatos(iFieldIds.Length - 1) As Object
        Dim dNewDt As DataTable, dRowView As DataRowView

        Try
            ' Creamos la nueva DataTable
            dNewDt = New DataTable(sDataTableName)

            ' Creamos la estructura
            For iIndex As Integer = 0 To iFieldIds.Length - 1
                ' Columns added without arguments get default names and the String type, so copied
                ' values are stored as strings.
                dNewDt.Columns.Add()
            Next

            ' Creamos los datos
            For Each dRowView In dViewDatos
                For iIndex As Integer = 0 To iFieldIds.Length - 1
                    iDatos(iIndex) = dRowView.Item(iFieldIds(iIndex))
                Next
                dNewDt.Rows.Add(iDatos)
            Next

            Return dNewDt

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            dRowView = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Rebinds the role combo to the "Roles" table for the current language. It then reselects
    ''' m_iId_Rol_Permisos, so calling it again, as ChangeLenguage does, keeps the current choice.
    ''' </summary>
    Private Sub CargarRoles()

        Dim dSetRoles As DataSet
        Dim oAdminSeguridad As AdminSeguridad

        Try
            ' Borramos todos los elementos del combo
            m_frmMeFormAdminSeguridad.ComboPerRoles.Items.Clear()

            oAdminSeguridad = New AdminSeguridad
            dSetRoles = New DataSet

            ' Obtenemos los roles que puede gestionar el usuario actual
            dSetRoles = oAdminSeguridad.GetRoles(ResourcesPool.ActualLanguage)

            m_frmMeFormAdminSeguridad.ComboPerRoles.ValueMember = "Id_Rol"
            m_frmMeFormAdminSeguridad.ComboPerRoles.DisplayMember = "Nombre"
            ' ValueMember and DisplayMember are set before DataSource so the binding uses Id_Rol
            ' and Nombre from the start.
            m_frmMeFormAdminSeguridad.ComboPerRoles.DataSource = dSetRoles.Tables.Item("Roles")

            ' Seleccionamos el rol actual en el combo
            m_frmMeFormAdminSeguridad.ComboPerRoles.SelectedValue = m_iId_Rol_Permisos

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            oAdminSeguridad = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds each functionality of the role that the loaded user lacks, as a new row holding the
    ''' code and an empty second field. Codes come from column 0 of the role's "Funcionalidades"
    ''' table and are matched against column 0 of the user's first table. For example, a user with
    ''' {3,5} and a role with {5,7} gains only the row (7,""). Added rows appear as Added in
    ''' GetChanges, and Accept counts them.
    ''' </summary>
    Private Sub AnadirFuncionalidadesDeRol(ByVal iId_Rol As Integer)

        Dim iDatos(1) As Object
        Dim dsetFuncionalidades As DataSet
        Dim iIndexFunc, iIndexTotal As Integer
        Dim iCodFuncionalidad As Integer
        Dim bNotExists As Boolean

        Dim oNegocioOrden As AdminSeguridad

        Try
            If Not m_dSetPermisosUsuario Is Nothing Then
                oNegocioOrden = New AdminSeguridad
                dsetFuncionalidades = oNegocioOrden.GetFuncionalidadesDeRol(iId_Rol, ResourcesPool.ActualLanguage)

                For iIndexFunc = 0 To dsetFuncionalidades.Tables("Funcionalidades").Rows.Count - 1
                    ' Obtengo el código de la nueva funcionalidad
                    iCodFuncionalidad = CType(dsetFuncionalidades.Tables("Funcionalidades").Rows(iIndexFunc)(0), Integer)

                    ' Compruebo que no exista dentro de las funcionalidades del usuario
                    bNotExists = True
                    ' Linear scan over every user row for each role functionality, with no early
                    ' exit. Cost grows as the number of user rows times the number of role
                    ' functionalities.
                    For iIndexTotal = 0 To m_dSetPermisosUsuario.Tables(0).Rows.Count - 1
                        If m_dSetPermisosUsuario.Tables(0).Rows(iIndexTotal)(0) = iCodFuncionalidad Then
                            bNotExists = False
                        End If
                    Next

                    ' Compruebo que no exista
                    If Not bNotExists Then
                        ' Ya existe, no lo añado
                    Else
                        ' No existe. Añado el nuevo elemento
                        iDatos(0) = iCodFuncionalidad
                        iDatos(1) = ""
                        m_dSetPermisosUsuario.Tables(0).Rows.Add(iDatos)
                    End If
                Next
            End If

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            ' The role id is logged with the error as extra context.
            LogClient.SaveErrorInRemoteLogFile(ex, CType(iId_Rol, String))
            Throw New LogSavedException

        Finally
            oNegocioOrden = Nothing
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Reloads the roles and the last user's permissions so that role names, functionality names
    ''' and grid texts follow the current language. The permissions are fetched again, so unsaved
    ''' grid edits are lost. If no user has been picked, the permissions reload does nothing.
    ''' </summary>
    Public Sub ChangeLenguage()


        Dim componente As AdminSeguridad
        Dim cache As CacheBDCliente
        'Recargamos roles
        Try

            CargarRoles()

            CargarPermisosDeUsuario(m_sUltimoUsuario)

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            componente = Nothing
        End Try
    End Sub

#End Region

#End Region

#Region "Mehods Menu gestionar usuarios "


    ''' <summary>
    ''' Switches to edit mode and shows the role controls, with no reload. Edits then apply to the
    ''' permissions already loaded in m_dSetPermisosUsuario.
    ''' </summary>
    Friend Sub MenuEditarDatosPersonales()


        Try

            m_frmMeFormAdminSeguridad.ChangeDisplayMode(DisplayModes.Edit)
            m_frmMeFormAdminSeguridad.LabelRoles.Visible = True
            m_frmMeFormAdminSeguridad.ComboPerRoles.Visible = True
            m_frmMeFormAdminSeguridad.WinButtonAnadirRol.Visible = True
            m_frmMeFormAdminSeguridad.WinRoundPanel1.Enabled = True

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try
    End Sub

#End Region

#Region "Lista usuarios"

    ''' <summary>
    ''' Loads the clicked user's permissions, using the trimmed text of the first selected item's
    ''' first column. With no selection, SelectedItems(0) throws, and the error is logged and
    ''' rethrown. Clicking the same user again keeps any unsaved edits. The first context-menu entry
    ''' is enabled once a user has been clicked.
    ''' </summary>
    Friend Sub ListViewUsuarios_Click()

        Dim sNombreUsuario As String

        Try
            ' Cogemos el elemento seleccionado
            sNombreUsuario = m_frmMeFormAdminSeguridad.WinListViewUsuarios.SelectedItems(0).SubItems(0).Text.Trim()

            ' Comprobamos si el usuario ha cambiado
            If m_sUltimoUsuario <> sNombreUsuario Then
                ' El usuario ha cambiado, cargamos los nuevos permisos
                m_sUltimoUsuario = sNombreUsuario
                CargarPermisosDeUsuario(sNombreUsuario)
            End If

            ' Activamos el botón "Modificar"
            DirectCast(m_frmMeFormAdminSeguridad.WinContextMenu, WinXPContextMenuGroup).Item(0)(0).Enabled = True

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Only the first column sorts. Each click toggles the order: from None or Descending it goes
    ''' to Ascending, and from Ascending to Descending. So the first click sorts ascending and the
    ''' second sorts descending.
    ''' </summary>
    Friend Sub WinListViewUsuarios_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs)

        Try
            ' Ordenamos la listview por la columna clickeda
            If e.Column = 0 Then
                If m_frmMeFormAdminSeguridad.WinListViewUsuarios.Sorting = SortOrder.None Or _
                     m_frmMeFormAdminSeguridad.WinListViewUsuarios.Sorting = SortOrder.Descending Then
                    m_frmMeFormAdminSeguridad.WinListViewUsuarios.Sorting = SortOrder.Ascending
                Else
                    m_frmMeFormAdminSeguridad.WinListViewUsuarios.Sorting = SortOrder.Descending
                End If
                m_frmMeFormAdminSeguridad.WinListViewUsuarios.Sort()
                m_frmMeFormAdminSeguridad.WinListViewUsuarios.Refresh()
            End If

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

#End Region

#Region "Botones"

    ''' <summary>
    ''' Returns to view mode and fetches the last user's permissions again. The replaced DataSet
    ''' takes any pending grid or role edits with it.
    ''' </summary>
    Friend Sub WinButtonCancelar_Click()

        Try
            ' Inicializamos Form en modo visualizacion
            m_frmMeFormAdminSeguridad.ChangeDisplayMode(DisplayModes.View)
            m_frmMeFormAdminSeguridad.LabelRoles.Visible = False
            m_frmMeFormAdminSeguridad.ComboPerRoles.Visible = False
            m_frmMeFormAdminSeguridad.WinButtonAnadirRol.Visible = False
            m_frmMeFormAdminSeguridad.WinRoundPanel1.Enabled = False

            'Recargamos los permisos para que no se muestren los cambios hechos
            CargarPermisosDeUsuario(m_sUltimoUsuario)

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Applies the combo's current role even when it was already applied, unlike the selection
    ''' handler. AnadirFuncionalidadesDeRol skips codes the user already has, so no duplicates are
    ''' added. Storing the id also stops a later reselection of the same role from triggering the
    ''' handler.
    ''' </summary>
    Friend Sub WinButtonAnadirRol_Click()

        Try
            ' Obtenemos el Id del rol
            m_iId_Rol_Permisos = CType(m_frmMeFormAdminSeguridad.ComboPerRoles.SelectedValue, Integer)

            ' Añadimos las funcionalidades al DataSet del usuario
            AnadirFuncionalidadesDeRol(m_iId_Rol_Permisos)

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Saves only when the permissions DataSet has pending changes. Otherwise nothing happens and
    ''' the form stays in edit mode. If ActualizarPermisos throws, the mode switch and reload are
    ''' skipped, so the edits remain.
    ''' </summary>
    Friend Sub WinButtonAceptar_Click()

        Dim dtFuncionalidadesEliminadas As DataTable
        Dim ipntNumeroCambios As Integer
        Dim componente As AdminSeguridad

        Try
            ipntNumeroCambios = 0
            ' Comprobamos quen ha cambiado
            If Not Me.m_dSetPermisosUsuario.GetChanges() Is Nothing Then
                ' Hay datos modificados
                componente = New AdminSeguridad

                If Not Me.m_dSetPermisosUsuario.GetChanges(DataRowState.Deleted) Is Nothing Then
                    ' Se han eliminado permisos
                    dtFuncionalidadesEliminadas = Me.m_dSetPermisosUsuario.GetChanges(DataRowState.Deleted).Tables("Permisos")
                    ' Any number of deletions adds just 1 to the count, while added and modified
                    ' rows are counted one by one. For example, 3 deleted, 2 added and 1 modified
                    ' rows give 1 + 2 + 1 = 4.
                    ipntNumeroCambios = 1
                End If

                ' Se han inlcuido función
                If Not Me.m_dSetPermisosUsuario.GetChanges(DataRowState.Added) Is Nothing Then
                    ' This count covers only the "Permisos" table of the added changes.
                    ipntNumeroCambios = ipntNumeroCambios + m_dSetPermisosUsuario.GetChanges(DataRowState.Added).Tables("Permisos").Rows.Count
                End If

                'Se han modificado permisos
                If Not Me.m_dSetPermisosUsuario.GetChanges(DataRowState.Modified) Is Nothing Then
                    ' When nothing was deleted, dtFuncionalidadesEliminadas stays Nothing when it
                    ' is passed below.
                    ipntNumeroCambios = ipntNumeroCambios + m_dSetPermisosUsuario.GetChanges(DataRowState.Modified).Tables("Permisos").Rows.Count
                End If

                ' Actualizamos 
                componente.ActualizarPermisos(Me.m_sUltimoUsuario, Me.m_dSetPermisosUsuario.GetChanges, _
                           dtFuncionalidadesEliminadas, ipntNumeroCambios, _
                            EstadoDeUsuario.UsuarioConectado)

                ' Cambiamos Form en modo visualizacion
                Me.m_frmMeFormAdminSeguridad.ChangeDisplayMode(DisplayModes.View)
                m_frmMeFormAdminSeguridad.LabelRoles.Visible = False
                m_frmMeFormAdminSeguridad.ComboPerRoles.Visible = False
                m_frmMeFormAdminSeguridad.WinButtonAnadirRol.Visible = False
                ' After saving, view mode is restored and the permissions are fetched from the
                ' server, so the grid shows what was stored rather than the local edits.
                m_frmMeFormAdminSeguridad.WinRoundPanel1.Enabled = False

                'Recargamos los permisos del usuario
                CargarPermisosDeUsuario(m_sUltimoUsuario)

            End If

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            componente = Nothing

        End Try

    End Sub

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Fetches the full user list into m_dSetUsuarios. CargarDataSetUsuariosEnControles reads it
    ''' from there.
    ''' </summary>
    Private Sub CargarDataSetUsuarios()

        Dim componente As Usuarios

        Try

            componente = New Usuarios

            m_dSetUsuarios = componente.GetUsuarios

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            componente = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Binds the user list to the list view and overwrites each item's icon and second column with
    ''' an active or inactive label. Rows and items are matched by index, which relies on Bind
    ''' creating one item per row in row order. The column widths that follow need at least three
    ''' columns.
    ''' </summary>
    Private Sub CargarDataSetUsuariosEnControles()

        Dim iIndice As Integer
        Dim lviUsuario As ListViewItem
        Dim sEstado As String
        Dim imageIndex As Integer

        Try

            If Not m_frmMeFormAdminSeguridad.WinListViewUsuarios.Items Is Nothing Then
                m_frmMeFormAdminSeguridad.WinListViewUsuarios.Items.Clear()
            End If

            m_frmMeFormAdminSeguridad.WinListViewUsuarios.Bind(Me.m_dSetUsuarios.Tables("SEG_Usuarios"))

            For iIndice = 0 To m_dSetUsuarios.Tables("SEG_Usuarios").Rows.Count - 1
                ' Only the value "1" in column 1 counts as active and gets image 0. Any other
                ' value, such as "0", gets the inactive text and image 1.
                If m_dSetUsuarios.Tables("SEG_Usuarios").Rows(iIndice).Item(1) = "1" Then
                    sEstado = ResourcesPool.GetString("TextGestionUsuariosActivo")
                    imageIndex = 0
                Else
                    sEstado = ResourcesPool.GetString("TextGestionUsuariosNoActivo")
                    imageIndex = 1
                End If

                ' Añadimos el estado del usuario
                m_frmMeFormAdminSeguridad.WinListViewUsuarios.Items(iIndice).ImageIndex = imageIndex
                m_frmMeFormAdminSeguridad.WinListViewUsuarios.Items(iIndice).SubItems(1).Text = sEstado
            Next

            m_frmMeFormAdminSeguridad.WinListViewUsuarios.Columns(0).Width = 160
            m_frmMeFormAdminSeguridad.WinListViewUsuarios.Columns(1).Width = 80
            m_frmMeFormAdminSeguridad.WinListViewUsuarios.Columns(2).Width = 100

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' Replaces the permissions grid with a new WinDataGrid on every call. The old control is
    ''' removed from the form, a new one is configured with a fixed position and size, and it is
    ''' added back. Layout is suspended during the swap so the form does not rearrange itself
    ''' halfway through.
    ''' </summary>
    Private Sub ConfigureDataGrid()

        Dim gData As New GridStyleInfo

        Try

            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.BeginInit()

            ' Sujend the layout, cause we change the prop
            Me.m_frmMeFormAdminSeguridad.SuspendLayout()

            Me.m_frmMeFormAdminSeguridad.Controls.Remove(Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos)

            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos = New WinDataGrid

            ' Casting to GridDataBoundGrid reaches base-class properties that the WinDataGrid
            ' member is not declared with.
            CType(Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).AllowDragSelectedCols = True
            CType(Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).AlphaBlendSelectionColor = Color.FromArgb(64, 250, 188, 108)
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.ExtendedTextColumns = Nothing
            CType(Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Font = New System.Drawing.Font("Tahoma", 10.0!)
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.Location = New System.Drawing.Point(16, 295)
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.Name = "WinDataGridPermisos"
            CType(Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Properties.BackgroundColor = System.Drawing.Color.Empty
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.ResourceKeyForTooltip = Nothing
            CType(Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.ShowHandCursor = False
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.ShowPopUpForText = False
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.Size = New System.Drawing.Size(474, 190)
            CType(Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.TabIndex = 23

            ' Anadimos un 0 y un 1 en los estados del checkbox.
            ' Asi quedan en la base de datos y es mas sencillo recuperarlos
            gData.CheckBoxOptions.CheckedValue = UNO
            gData.CheckBoxOptions.UncheckedValue = CERO
            gData.Font.Bold = False
            gData.Font.Facename = "Tahoma"
            gData.Font.Italic = False
            gData.Font.Size = 10
            gData.Font.Strikeout = False
            gData.Font.Underline = False

            ' This style applies to every cell, so any checkbox column stores the strings "1" and
            ' "0" instead of booleans.
            CType(Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).TableStyle = gData

            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.Text = "WinDataGrid1"
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.ThemesEnabled = True
            ' The new grid copies the form's current mode, so a rebuild while in edit mode leaves
            ' it editable.
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.ChangeDisplayMode(Me.m_frmMeFormAdminSeguridad.DisplayMode)

            Me.m_frmMeFormAdminSeguridad.Controls.Add(Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos)

            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.EndInit()
            Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.BorderStyle = BorderStyle.FixedSingle
            Me.m_frmMeFormAdminSeguridad.ResumeLayout(False)

        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub


    ''' <summary>
    ''' Shows a user's permissions. A name that is Nothing or "" leaves everything as it was, but
    ''' any other text, even a single space, triggers a server query. The previous DataSet is
    ''' disposed and replaced, translated functionality names are fetched, and the grid is rebuilt
    ''' and bound to a new view over "Permisos". Its first column becomes a combo that shows
    ''' "Nombre" and stores Id_Funcionalidad.
    ''' </summary>
    Private Sub CargarPermisosDeUsuario(ByVal sUsuario As String)

        Dim dgcColum As GridBoundColumn
        Dim negocio As AdminSeguridad
        Dim cacheCliente As CacheBDCliente
        Dim ubuilder As StringBuilder

        Try
            ' Comprobamos si es un usuario válido
            If Not sUsuario Is Nothing AndAlso Not sUsuario.Equals("") Then
                negocio = New AdminSeguridad

                ' Limpiamos cualquier DataView creado anteriormente
                If Not (m_dSetPermisosUsuario Is Nothing) Then
                    m_dSetPermisosUsuario.Dispose()
                End If

                ' Obtenemos los permisos del usuario
                m_dSetPermisosUsuario = negocio.GetNombreDePermisosDeUsuario(sUsuario, ResourcesPool.ActualLanguage)

                ' Obtenemos las nuevas traducciones de las funcionalidades
                cacheCliente = New CacheBDCliente()
                m_dSetFuncinalidades = New DataSet
                ' The cache fills a new DataSet and returns the functionality table in the current
                ' language, keyed by Id_Funcionalidad.
                m_dTableFuncionalidades = cacheCliente.DameTablaEnIdioma(m_dSetFuncinalidades, "TIPOS_SEG_Funcionalidades", "Id_Funcionalidad", ResourcesPool.ActualLanguage)

                ' Configure datagrid
                ConfigureDataGrid()

                ' Update the permissions   
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.BeginUpdate(BeginUpdateOptions.Invalidate)

                ' Clear the properties binder
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.Binder.InternalColumns.Clear()
                ' Clearing the columns and the data source first makes binding to the new view
                ' regenerate its columns from the "Permisos" table. InternalColumns(0) below then
                ' refers to that table's first column.
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.DataSource = Nothing

                ' Bind the datagrid to the permissions
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.DataSource = New DataView(Me.m_dSetPermisosUsuario.Tables("Permisos"))

                ' Set the property AllowAddingNewRecords para podamos insertar columnas
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.EnableAddNew = True

                ' Establecemos el nombre
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.Binder.InternalColumns(0).StyleInfo.DataSource = Me.m_dTableFuncionalidades
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.Binder.InternalColumns(0).StyleInfo.DisplayMember = "Nombre"
                ' ValueMember is qualified with the table name so the combo matches on the
                ' functionality id column.
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.Binder.InternalColumns(0).StyleInfo.ValueMember = "TIPOS_SEG_Funcionalidades.Id_Funcionalidad"
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.Binder.InternalColumns(0).StyleInfo.HorizontalAlignment = GridHorizontalAlignment.Left

                ' Sets the column Nombre as a combobox.
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.SetColumnCellType(0, WinDataGrid.CellTypes.ComboBox)

                ' Set the widths
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.SetColWidth(1, 1, 250)
                ' These widths apply to grid columns 1 and 2.
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.SetColWidth(2, 2, 150)

                ' Ends the update started above and repaints the grid with the new binding.
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.EndUpdate(True)

                ' Este método controla que los textos
                ' de la grid se actualicen según el cambio de idioma.
                Me.m_frmMeFormAdminSeguridad.WinDataGridPermisos.ChangeLanguage(ResourcesPool.Manager)

            End If ' If Not sUsuario Is Nothing
        Catch exLogUIToSave As LogSavedException
            Throw exLogUIToSave

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        Finally
            negocio = Nothing
        End Try

    End Sub

#End Region

End Class
