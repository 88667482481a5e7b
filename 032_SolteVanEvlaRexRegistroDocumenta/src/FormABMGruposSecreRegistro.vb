' Windows Forms editor for a grid of groups, with buttons to save, cancel, undo changes and delete
' or restore rows, and radio buttons to choose between current and deleted rows. Each event
' handler passes its work to one FormABMGruposSecreRegistroCode instance, created in the
' constructor with the form itself, and keeps only the error handling. In every handler a
' LogSavedException is shown with its own message and is not sent to SaveErrorInRemoteLogFile. Any
' other exception is first sent there and then shown with only the default error text.
Imports Syncfusion.Windows.Forms.Grid
Imports Gui.Forms
Imports Gui.Data
Imports Generic.Resources
Imports Generic.Log
Imports Gui.efFunctions
Imports Gui.Localization
Imports Gui.Errors
Imports system.Threading
Partial Public Class FormABMGruposSecreRegistro
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' Holds all grid and button logic; the constructor creates it only after InitializeComponent,
    ''' so the form it receives already has its controls. If the constructor throws before this
    ''' assignment, the field stays Nothing, and every later handler that uses it ends in its
    ''' general catch.
    ''' </summary>
    Private m_ofrmFormCode As FormABMGruposSecreRegistroCode

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            m_ofrmFormCode = New FormABMGruposSecreRegistroCode(Me)
            SetResourceKeys()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
        ' These two handlers have no Handles clause, so they are wired here. This runs after the
        ' Try block, so the buttons get their handlers even when the lines above have failed.
        AddHandler btRestore.Click, AddressOf btRestore_Click
        AddHandler btDelete.Click, AddressOf btDelete_Click
    End Sub

#End Region

    ''' <summary>
    ''' The code object does the loading here, at Load rather than in the constructor, so it runs
    ''' only once the form is being shown.
    ''' </summary>
    Private Sub FormABMGruposSecreRegistro_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_ofrmFormCode.FormGrupos_Load()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Handles GridGrupos despite the handler's name. The grid's own event args go through
    ''' unchanged, so the code object can set the style of the cell being drawn.
    ''' </summary>
    Private Sub gridSociedades_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridGrupos.PrepareViewStyleInfo
        Try
            m_ofrmFormCode.gridGrupos_PrepareViewStyleInfo(sender, e)

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the grid's row-insert event args through unchanged, so the code object can act on the
    ''' new row as it is inserted.
    ''' </summary>
    Private Sub gridSociedades_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridGrupos.RowInserting
        Try
            m_ofrmFormCode.gridGrupos_RowInserting(sender, e)

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub btAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAceptar.Click
        Try
            m_ofrmFormCode.butonAceptar_Click()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the button handlers around it, this one passes sender and e on to the code object.
    ''' </summary>
    Private Sub btRejectChanges_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRejectChanges.Click
        Try
            m_ofrmFormCode.WBDeshacerCambios_Click(sender, e)

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when radioShowDeleted becomes checked and when it becomes
    ''' unchanged, so CheckShowDeleted runs on every switch that changes this button's state.
    ''' radioShowCurrent has no handler of its own here.
    ''' </summary>
    Private Sub ShowDeleted_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioShowDeleted.CheckedChanged
        Try
            m_ofrmFormCode.CheckShowDeleted()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Try
            m_ofrmFormCode.butonSalir_Click()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base call comes first, then the grid's own ChangeLanguage with the same resource pool.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.GridGrupos.ChangeLanguage(oMultiLanguage)

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only stores resource key names on the form and its controls; the text for each key comes
    ''' from the resource pool. The constructor calls this after the code object is created, and the
    ''' method also implements IResourceKeys.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        Try
            Me.ResourceKeyForText = "TextEdicionTiposDocumentos"
            Me.radioShowCurrent.ResourceKeyForText = "TextShowCurrent"
            Me.radioShowDeleted.ResourceKeyForText = "TextShowDeleted"
            Me.btAceptar.ResourceKeyForText = "TextSaveChanges"
            Me.btCancel.ResourceKeyForText = "TextCancel"
            Me.btRestore.ResourceKeyForText = "TextRestore"
            Me.btRejectChanges.ResourceKeyForText = "TextRejectChanges"
            Me.btDelete.ResourceKeyForText = "TextDelete"

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>Soft-deletes the selected rows (BorrarFila); the grid's filter then moves them to the withdrawn view.</summary>
    Private Sub btDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Delete and restore share one routine, DeleteRestoreRow. Only the delegate passed to
            ' it sets the action, here BorrarFila.
            m_ofrmFormCode.DeleteRestoreRow(AddressOf m_ofrmFormCode.BorrarFila)
        Catch objLogSaveEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)
        Catch objEx As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>Restores the selected withdrawn rows (RestaurarFila).</summary>
    Private Sub btRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The same routine as delete, given RestaurarFila instead, so any change to how rows
            ' are selected or refreshed in DeleteRestoreRow affects both buttons.
            m_ofrmFormCode.DeleteRestoreRow(AddressOf m_ofrmFormCode.RestaurarFila)
        Catch objLogSaveEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)
        Catch objEx As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
