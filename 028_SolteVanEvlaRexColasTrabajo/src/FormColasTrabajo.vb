' Shows work queues in a tree and the elements of the selected queue in a list, and hands nearly
' all of the logic to a FormColasTrabajoCode object built with a reference to this form. Each
' event handler wraps its call in the same pattern: a LogSavedException shows its own message, and
' any other exception is sent to the remote log before a generic error is shown.
' InitializeComponent must run before DoInit, and DoInit must run before any handler, because it
' creates the menu items those handlers use. A left press on the list, followed by a move with the
' button still down, starts a drag that the tree accepts. Closing the form calls PararHilo on the
' helper.
Imports SolteVan.EvlaRex.RegistroDocumental
Imports Generic.Resources
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Log

Partial Public Class FormColasTrabajo
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys, IContextMenuProvider

    ''' <summary>
    ''' appSettings key holding the refresh period; DoInit converts it with CInt, so a value that is
    ''' not numeric throws InvalidCastException.
    ''' </summary>
    Public Const INTERVALO_REFRESCO_COLAS As String = "TiempoEsperaHiloColasTrabajo"
    ''' <summary>
    ''' Set only in DoInit from the configured interval; Friend so the rest of the assembly can read
    ''' it.
    ''' </summary>
    Friend m_iPeriodoRefrescoDelHilo As Integer
    ''' <summary>
    ''' Field initializers run after MyBase.New and before the constructor body, so the helper
    ''' receives this form before InitializeComponent has created its controls.
    ''' </summary>
    Private m_oMeFormColasTrabajoCode As FormColasTrabajoCode = New FormColasTrabajoCode(Me)

    Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
    ''' <summary>
    ''' Supplied by the caller of the two-argument constructor; the parameterless constructor leaves
    ''' this Nothing.
    ''' </summary>
    Friend m_oColaTrabajos() As ColaTrabajo
    ''' <summary>
    ''' Second queue array from the same caller, kept separately from m_oColaTrabajos; it is Nothing
    ''' under the parameterless constructor.
    ''' </summary>
    Friend m_oColaTrabajosFinales() As ColaTrabajo
    ''' <summary>
    ''' Created empty only in the two-argument constructor, so it stays Nothing when the
    ''' parameterless constructor is used.
    ''' </summary>
    Friend m_oColaCountGlobal As ColaTrabajo
    Friend m_aTreeNodes() As TreeNode

    Friend m_bRunRefreshThread As Boolean
    ''' <summary>
    ''' True between a left press and a left release on the list, so MouseMove starts a drag only
    ''' when the press began inside the list.
    ''' </summary>
    Private m_bPulsadoBotonIzquierdo As Boolean

    Protected Friend WithEvents WinMenuRefrescar As WinXPContextMenuItem

    Protected Friend WinMenuMiCola As WinXPContextMenuItem
    Protected Friend WinMenuIrAFicha As WinXPContextMenuItem

    ''' <summary>
    ''' Failures here are shown to the user instead of being thrown, so the caller still gets a form
    ''' even if InitializeComponent or DoInit did not finish.
    ''' </summary>
    Sub New(ByVal oColaTrabajos() As ColaTrabajo, ByVal oColaTrabajosFinales() As ColaTrabajo)
        MyBase.New()


        Try
            InitializeComponent()

            ' Stored as references to the caller's arrays, with no copy made.
            m_oColaTrabajos = oColaTrabajos
            m_oColaTrabajosFinales = oColaTrabajosFinales

            m_oColaCountGlobal = New ColaTrabajo

            DoInit()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other constructor, this one has no error handling, so a failure in
    ''' InitializeComponent or DoInit reaches the caller.
    ''' </summary>
    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

        DoInit()
    End Sub

    ''' <summary>
    ''' The order matters: WinMenuIrAFicha exists only after InitWXPContextMenu, so disabling it
    ''' earlier would throw NullReferenceException. The drag flag starts cleared so that a move does
    ''' not start a drag before a real press.
    ''' </summary>
    Private Sub DoInit()
        ' Get returns the raw string for the key, and CInt turns it into the period; a key set to,
        ' say, "5000" gives 5000.
        m_iPeriodoRefrescoDelHilo = CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(INTERVALO_REFRESCO_COLAS))
        SetResourceKeys()
        InitWXPContextMenu()
        WinMenuIrAFicha.Enabled = False
        m_bPulsadoBotonIzquierdo = False
    End Sub

#Region " Multilanguage "

    ''' <summary>
    ''' Only assigns resource key names to the form and its labels; the text itself comes from those
    ''' keys when the language is applied.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        ResourceKeyForText = "TextColasTrabajo"

        Me.labelDelegacion.ResourceKeyForText = "TextDelegacion"
        treeViewColas.ResourceKeyForText = "TextColasTrabajo"

        Me.LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        Me.LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        Me.LabelUsuario.ResourceKeyForText = "TextUsuario"
    End Sub

#End Region

#Region "WinXPContextMenu"

    ''' <summary>
    ''' Returns the group built in InitWXPContextMenu, so it is Nothing until DoInit has run.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds one menu with two items, each wired to its handler through AddressOf, and puts it
    ''' into a new group that WinContextMenu exposes.
    ''' </summary>
    Private Sub InitWXPContextMenu()

        m_WXPcontextMenu = New WinXPContextMenuGroup

        Dim oMenu As New WinXPContextMenu
        oMenu.ResourceKeyForText = "TextColasTrabajo"

        WinMenuIrAFicha = oMenu.AddMenuItem("TextIrAFicha", AddressOf IrAFicha_Click)
        WinMenuRefrescar = oMenu.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)
        WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        WinMenuRefrescar.PictureVisible = True

        m_WXPcontextMenu.AddContextMenu(oMenu)

    End Sub

#End Region

#Region "Menú Contextual"

    ''' <summary>
    ''' Friend and shared with the selection handlers of both combo boxes, which all call the
    ''' helper's Refresh.
    ''' </summary>
    Friend Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColasTrabajoCode.Refresh()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub IrAFicha_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColasTrabajoCode.IrAFicha_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ColaParticular_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColasTrabajoCode.ColaParticular_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ColaDelegacion_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColasTrabajoCode.ColaDelegacion_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Sucesos"

    ''' <summary>
    ''' On Load, the sender and event arguments pass unchanged to the helper's Load.
    ''' </summary>
    Private Sub FormColaTrabajos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormColasTrabajoCode.Load(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after each change of tree selection and passes the newly selected node to the helper to
    ''' load that queue.
    ''' </summary>
    Private Sub treeViewColas_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeViewColas.AfterSelect
        Try
            m_oMeFormColasTrabajoCode.LoadColaTrabajo(Me.treeViewColas.SelectedNode)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Wired to ItemDblClick despite its name; the double-clicked row arrives as an ArrayList and
    ''' is passed on unchanged.
    ''' </summary>
    Private Sub lvwElementosColas_RowClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList) Handles lvwElementosColas.ItemDblClick
        Try
            m_oMeFormColasTrabajoCode.winDataGridElementosColas_RowClick(sender, dRow)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColasTrabajoCode.Refresh()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base class applies the new language first, then the helper applies its own language
    ''' changes.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            m_oMeFormColasTrabajoCode.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the form has closed and asks the helper to stop its thread; errors are still
    ''' reported even though the form is gone.
    ''' </summary>
    Private Sub FormColaTrabajos_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            m_oMeFormColasTrabajoCode.PararHilo()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' With no Finally block, each path, both catches included, puts back the default cursor itself
    ''' after the wait cursor is shown.
    ''' </summary>
    Private Sub cboDelegacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDelegacion.SelectedIndexChanged
        Try
            Cursor = Cursors.WaitCursor
            m_oMeFormColasTrabajoCode.Refresh()
            Cursor = Cursors.Default
        Catch ex As LogSavedException
            Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the branch selector: any change of user reloads through Refresh under a wait cursor.
    ''' </summary>
    Private Sub cboUsuariosDelegacion_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboUsuariosDelegacion.SelectedIndexChanged
        Try
            Cursor = Cursors.WaitCursor
            m_oMeFormColasTrabajoCode.Refresh()
            Cursor = Cursors.Default
        Catch ex As LogSavedException
            Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the cancelable arguments on, so the helper can act on the collapse before it happens.
    ''' </summary>
    Private Sub treeViewColas_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles treeViewColas.BeforeCollapse
        Try
            m_oMeFormColasTrabajoCode.treeViewColas_BeforeCollapse(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Both this and the Click handler re-check the selection; Click also covers a click on an item
    ''' that is already selected, where SelectedIndexChanged does not fire.
    ''' </summary>
    Private Sub lvwElementosColas_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwElementosColas.SelectedIndexChanged
        Try
            m_oMeFormColasTrabajoCode.ComprobarElementoSeleccionado()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub lvwElementosColas_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwElementosColas.Click
        Try
            m_oMeFormColasTrabajoCode.ComprobarElementoSeleccionado()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Column header clicks go to the helper with the clicked column index in the arguments.
    ''' </summary>
    Private Sub lvwElementosColas_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwElementosColas.ColumnClick
        Try
            m_oMeFormColasTrabajoCode.WinListViewColas_ColumnClick(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Enter on the list does the same as the "go to record" menu item, calling the helper directly
    ''' whether or not that item is enabled.
    ''' </summary>
    Private Sub lvwElementosColas_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwElementosColas.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                m_oMeFormColasTrabajoCode.IrAFicha_Click()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only the left button arms a drag; other buttons leave the flag unchanged.
    ''' </summary>
    Private Sub lvwElementosColas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwElementosColas.MouseDown
        Try
            If e.Button = MouseButtons.Left Then
                m_bPulsadoBotonIzquierdo = True
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub lvwElementosColas_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwElementosColas.MouseUp
        Try
            If e.Button = MouseButtons.Left Then
                m_bPulsadoBotonIzquierdo = False
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Both checks are needed: the flag proves the press started on the list, and e.Button proves
    ''' the button is still down during this move.
    ''' </summary>
    Private Sub lvwElementosColas_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwElementosColas.MouseMove
        Try
            If m_bPulsadoBotonIzquierdo = True AndAlso e.Button = MouseButtons.Left Then
                m_oMeFormColasTrabajoCode.lvwElementosColas_BeginDrag()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub treeViewColas_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeViewColas.DragEnter
        Try
            ' Only a DataTable payload is accepted, as a move; with any other data the effect is
            ' None, so WinForms raises no DragDrop on the tree.
            If e.Data.GetDataPresent(GetType(System.Data.DataTable)) Then
                e.Effect = DragDropEffects.Move
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Called again while the pointer moves over the tree, so the helper can change the effect set
    ''' in DragEnter for each position.
    ''' </summary>
    Private Sub treeViewColas_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeViewColas.DragOver
        Try
            m_oMeFormColasTrabajoCode.treeViewColas_DragOver(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub treeViewColas_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeViewColas.DragDrop
        Try
            m_oMeFormColasTrabajoCode.treeViewColas_DragDrop(sender, e)
            ' The flag is cleared here as well, because the mouse release that ends a drag may not
            ' reach the list as MouseUp; this line runs only if the helper's drop call returns
            ' normally.
            m_bPulsadoBotonIzquierdo = False
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

End Class
