' A task-list form with filter text boxes and a Syncfusion grid, which hands every action to a
' FormTareasCode companion built in the constructor. The form only wires user input to the
' companion: context-menu items, Enter in a filter box and grid double-clicks all call companion
' methods. The form also forwards the companion's FormShow event and language changes. Every
' handler uses the same error pattern: a LogSavedException shows its own message, and any other
' exception is first saved to the remote log and then reported with the default error text.
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Resources
Imports Gui
Imports Syncfusion
Imports Generic
Imports Generic.Log
Public Class FormTareas
    Implements IResourceKeys, IContextMenuProvider

    ''' <summary>
    ''' Declared WithEvents so that assigning it in the constructor hooks the FormShow handler
    ''' below; all grid, filter and menu logic runs through this object.
    ''' </summary>
    Friend WithEvents m_Frmcode As FormTareasCode

    ''' <summary>
    ''' Filled only by InitWXPContextMenu in the constructor, so WinContextMenu returns Nothing
    ''' before that.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup

    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return Me.m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds two menus in one group: the first, titled with the "TextVacio" key, holds only a
    ''' refresh item with its picture shown; the second, "TextTareas", holds new-task and delete
    ''' items.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        Me.m_WXPcontextMenu = New WinXPContextMenuGroup
        Dim core As WinXPContextMenu
        Dim mi As WinXPContextMenuItem
        Dim mi2 As WinXPContextMenuItem
        ' Menu vacío
        core = New WinXPContextMenu
        core.ResourceKeyForText = "TextVacio"
        mi = core.AddMenuItem("TextRefrescar", AddressOf Me.Refrescar)
        mi.ResourceKeyForPicture = "imgRefrescar"
        mi.PictureVisible = True
        Me.m_WXPcontextMenu.AddContextMenu(core)
        'menu tareas.
        core = New WinXPContextMenu
        core.ResourceKeyForText = "TextTareas"
        mi2 = core.AddMenuItem("TextNuevaTarea", AddressOf Me.Nuevo)
        mi = core.AddMenuItem("TextEliminar", AddressOf Me.Eliminar)
        Me.m_WXPcontextMenu.AddContextMenu(core)
    End Sub


    ''' <summary>
    ''' Order matters: the companion is created first, then InitializeComponent creates the labels
    ''' that SetResourceKeys dereferences. The menu is built afterwards, and the title is read
    ''' straight from the resource pool so it is set before any language change.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.m_Frmcode = New FormTareasCode(Me)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SetResourceKeys()
        ' Add any initialization after the InitializeComponent() call.
        InitWXPContextMenu()
        Me.FormId = "Tareas"
        Me.Text = ResourcesPool.GetString("TextTareas")
    End Sub


    ''' <summary>
    ''' Only stores resource keys on the form, labels and group box; the texts themselves are
    ''' resolved through these keys when the language is applied.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextTareas"
        Me.labelEstado.ResourceKeyForText = "TextEstado"
        Me.labelPrioridad.ResourceKeyForText = "TextVacio"
        Me.LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        Me.LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        Me.labelTarea.ResourceKeyForText = "TextDetalles"
        ' This label takes a field-style key instead of a Text-prefixed one like its neighbours.
        Me.labelColegiado.ResourceKeyForText = "CAMPO.ARQ_Colegiados.Id_Colegiado_Actual"

        Me.labelEntidad.ResourceKeyForText = "TextUsuario"
        Me.labelAsunto.ResourceKeyForText = "TextTarea"
        Me.Labelnumeroregistros.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
        Me.labelAmbito.ResourceKeyForText = "TextColumnId_Ambito"
        Me.labelTipo.ResourceKeyForText = "TextColumnId_Tipo"
        Me.labelUsuarioCreador.ResourceKeyForText = "TextUsuarioCreador"
        Me.groupboxSolicitud.ResourceKeyForText = "TextSolicitudDe"
        Me.labelExpediente.ResourceKeyForText = "TextExpediente"
    End Sub

#Region "Eventos Formulario"
    ''' <summary>
    ''' Raised by the companion; the flag is passed unchanged to the base OnFormShow.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_Frmcode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)

        Catch ex As LogSavedException

            ' The exception is already logged, so only its message is shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            ' Exceptions not yet logged are saved to the remote log before the generic message is
            ' shown.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Evento click del item de menu
    Private Sub Refrescar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_Frmcode.Refrescar()

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Nuevo(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_Frmcode.Nuevo(sender, e)

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base form relabels itself first, then the companion updates whatever it manages with the
    ''' same resource pool.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            m_Frmcode.ChangeLanguage(oMultiLanguage)

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The companion does all loading; on failure both catch branches put the cursor back to
    ''' Default before showing the error, and on success the cursor is left as the load set it.
    ''' </summary>
    Private Sub FormTareas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_Frmcode.Load()

        Catch ex As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Pressing Enter in any of the three filter boxes reruns the search, exactly like the refresh
    ''' menu item; other keys pass through untouched.
    ''' </summary>
    Private Sub Textboxasunto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxAsunto.KeyDown
        Try

            If e.KeyCode = Keys.Enter Then
                m_Frmcode.Refrescar()


            End If

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Textboxcolegiado_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxcolegiado.KeyDown
        Try

            If e.KeyCode = Keys.Enter Then
                m_Frmcode.Refrescar()


            End If

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Textboxtarea_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxTarea.KeyDown
        Try

            If e.KeyCode = Keys.Enter Then
                m_Frmcode.Refrescar()


            End If

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Eliminar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.m_Frmcode.Eliminar()

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is bound to CellDoubleClick. RowIndex &gt; 0 skips the header
    ''' row, so a double-click on row 0 does nothing and row 1 is the first row that opens a task.
    ''' </summary>
    Private Sub GridTareas_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridTareas.CellDoubleClick
        Try
            If e.RowIndex > 0 Then
                Me.m_Frmcode.Grid_CellClick()

            End If
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub GridTareas_CurrentCellControlDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles GridTareas.CurrentCellControlDoubleClick
        Try
            ' Se mantiene sólo para capturar la doble pulsación con alguna celda no Double Click en edición
            Dim currentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell = Me.GridTareas.CurrentCell
            ' Same header-row filter as the cell double-click, but the row comes from the grid's
            ' current cell because the event arguments carry no row.
            If currentCell.RowIndex > 0 Then
                m_Frmcode.Grid_CellClick()
            End If

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Shows a wait cursor around Refrescar; Refrescar catches its own errors, so the main job here
    ''' is the Finally that always restores the default cursor.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            Refrescar(sender, e)

        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class
