' Shell of the workflow-documents admin window. It sets up the context menu and resource keys when
' built, then hands load, radio-button, start-date, grid-click, language and refresh events to a
' companion FormAdminWorkFlowCode that holds a reference to this form. The companion raises
' FormShow back, and this form passes it on through OnFormShow. Every handler uses the same two
' catches: a LogSavedException shows the default error with its message, and any other exception
' is first saved to the remote log and then shows the default error without detail.
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports System.Windows.Forms
Imports Gui.Forms

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.RegistroDocumental

Public _
    Class FormAdminWorkFlow
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, IContextMenuProvider

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        CommonInit()
    End Sub

#End Region

    ''' <summary>
    ''' VB runs field initializers right after MyBase.New(), so the companion is built before
    ''' InitializeComponent and CommonInit run. WithEvents lets its FormShow event bind to the
    ''' Handles clause below.
    ''' </summary>
    Dim WithEvents m_frmAdminWorkFlowCode As New FormAdminWorkFlowCode(Me)

    ''' <summary>
    ''' This class only reads this group: WinContextMenu returns whatever it holds, which is Nothing
    ''' until something else assigns it.
    ''' </summary>
    Protected Friend WXPcontextMenuGroup As Gui.Forms.WinXPContextMenuGroup

    ''' <summary>
    ''' No Handles clause in this class refers to these items.
    ''' </summary>
    Protected Friend WithEvents WinMenuIrADoc As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuReinsertar As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuSacar As Gui.Forms.WinXPContextMenuItem

    ''' <summary>
    ''' The menu comes first, then the resource keys. InitWXPContextMenu catches its own errors, so
    ''' a menu failure still lets SetResourceKeys run.
    ''' </summary>
    Private Sub CommonInit()

        Try
            InitWXPContextMenu()

            SetResourceKeys()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only assigns keys. No text is loaded here.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextWorkFlowDocumentos"

        Me.WinRadioDocsEnProceso.ResourceKeyForText = "TextObjetosEnProceso"
        Me.WinRadioDocsFueraDeProceso.ResourceKeyForText = "TextObjetosFueraDeProceso"
        Me.LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        Me.LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"

    End Sub

    ''' <summary>
    ''' Reading a field; if a catch branch were ever reached, the getter would fall through and
    ''' return Nothing.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel _
Implements IContextMenuProvider.WinContextMenu
        Get
            Try
                Return Me.WXPcontextMenuGroup
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        End Get
        
    End Property

    ''' <summary>
    ''' This is overridable and is called from the constructor through CommonInit. An override
    ''' therefore runs before the derived class's field initializers and constructor body, and must
    ''' not rely on them.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()
        Try
            m_frmAdminWorkFlowCode.InitWXPContextMenu()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' All load work is done by the companion.
    ''' </summary>
    Private Sub FormAdminWorkFlow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_frmAdminWorkFlowCode.FormAdminWorkFlow_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwarded without checking Checked, so the companion sees the event both when this button is
    ''' selected and when it is cleared.
    ''' </summary>
    Private Sub WinRadioDocsEnProceso_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles WinRadioDocsEnProceso.CheckedChanged
        Try
            m_frmAdminWorkFlowCode.WinRadioDocsEnProceso_CheckedChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same forwarding as the in-process button, also without testing Checked.
    ''' </summary>
    Private Sub WinRadioDocsFueraDeProceso_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles WinRadioDocsFueraDeProceso.CheckedChanged
        Try
            m_frmAdminWorkFlowCode.WinRadioDocsFueraDeProceso_CheckedChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.Close()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the companion's form and its has-children flag to the base OnFormShow, so showing
    ''' child forms stays in the base class.
    ''' </summary>
    Private Sub m_frmAdminWorkFlowCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) _
        Handles m_frmAdminWorkFlowCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinDataGridDocs_PrepareViewStyleInfo(ByVal sender As Object _
        , ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) _
        Handles WinDataGridDocs.PrepareViewStyleInfo
        Try
            ' This runs for each cell as it is prepared for drawing, so every grid cell gets the
            ' same ShowButtons value.
            e.Style.ShowButtons = CType(0, Syncfusion.Windows.Forms.Grid.GridShowButtons)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception

            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub WinDataGridDocs_CellClick(ByVal Sender As Object _
        , ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) _
        Handles WinDataGridDocs.CellClick
        Try
            ' Only this handler tests the companion for Nothing; the others call it directly and
            ' rely on the field initializer.
            If Not m_frmAdminWorkFlowCode Is Nothing Then
                m_frmAdminWorkFlowCode.WinDataGridDocs_CellClick(e)
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Grid_CurrentCellActivating(ByVal sender As System.Object _
        , ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) _
        Handles WinDataGridDocs.CurrentCellActivating

        Try
            ' In any row after row 0, activation is moved to column 0. For example, clicking row
            ' 3, column 5 makes row 3, column 0 current. Row 0 keeps the clicked column.
            If e.RowIndex > 0 Then
                e.ColIndex = 0
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The grid is updated by the companion before the base class switches language. If that call
    ''' throws, MyBase.ChangeLanguage is skipped.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            m_frmAdminWorkFlowCode.WinDataGridDocs_ChangeLanguage()
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Only the start-date picker is handled here. Changing the end date triggers nothing in this
    ''' class.
    ''' </summary>
    Private Sub WinDateTimePickerFechaEntradaI_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles WinDateTimePickerFechaEntradaI.ValueChanged
        Try
            m_frmAdminWorkFlowCode.WinDateTimePickerFechaEntradaI_ValueChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The wait cursor is set inside Try, and Finally restores it even after an error.
            ' Because Finally runs after the catch, the error dialog appears while the wait cursor
            ' is still showing.
            Me.Cursor = Cursors.WaitCursor
            m_frmAdminWorkFlowCode.MenuRefrescar(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
