' Windows Forms shell for editing a grid of senders/recipients (GridRemitDest) with save, cancel,
' reject-changes, delete, restore and current/withdrawn view switches. Each event handler only
' forwards to a FormABMRemitDestSecreCode instance, which is created in the constructor with a
' reference back to this form. Every handler uses the same two-tier catch. A LogSavedException is
' shown with its own message and is not logged again. Any other exception is first written to the
' remote log and then reported with the generic default error text.
Imports Syncfusion.Windows.Forms.Grid

Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms

Partial Public Class FormABMRemitDestSecre
    Implements IResourceKeys

    ''' <summary>
    ''' Companion object holding the form's logic. It is assigned once in the constructor, after
    ''' InitializeComponent, so the controls it receives through Me already exist.
    ''' </summary>
    Private m_ofrmFormCode As FormABMRemitDestSecreCode

    Public Sub New()
        MyBase.New()

        Try

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            Me.m_ofrmFormCode = New FormABMRemitDestSecreCode(Me)
            ' Registers resource keys for the captions. This runs inside the same Try as the
            ' code-object creation, so a failure there skips it.
            IResourceKeys_SetResourceKeys()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

        ' Delete and Restore are wired with AddHandler rather than a Handles clause. These lines
        ' sit after the Try block, so the buttons get handlers even if initialization threw.
        AddHandler btRestore.Click, AddressOf btRestore_Click
        AddHandler btDelete.Click, AddressOf btDelete_Click
    End Sub

    'Gestionar el evento Load del formulario
    Private Sub FormABMGruposSecreRegistro_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' All load-time work, such as filling the grid, lives in the code object.
            Call m_ofrmFormCode.FormRemitDest_Load()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub gridRemitDest_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridRemitDest.PrepareViewStyleInfo
        Try

            ' Sender and e are passed through unchanged, so any style the code object sets on e
            ' applies to the cell the grid is about to draw.
            Call m_ofrmFormCode.gridRemitDest_PrepareViewStyleInfo(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub gridRemitDest_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridRemitDest.RowInserting
        Try

            ' Row insertion is forwarded with the grid's own event args, so the code object can
            ' act on the row being inserted.
            Call m_ofrmFormCode.gridRemitDest_RowInserting(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub btAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAceptar.Click
        Try

            ' Save button.
            Call m_ofrmFormCode.butonAceptar_Click()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub btRejectChanges_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRejectChanges.Click
        Try

            ' Reject-changes handling receives the raw sender and e, unlike Save and Cancel, which
            ' take no arguments.
            Call m_ofrmFormCode.WBDeshacerCambios_Click(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ShowDeleted_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioShowDeleted.CheckedChanged
        Try

            ' Only radioShowDeleted is hooked. When it and radioShowCurrent behave as a group, its
            ' CheckedChanged fires on a switch in either direction, so one handler covers both
            ' views.
            Call m_ofrmFormCode.CheckShowDeleted()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click

        Try

            ' Cancel button.
            Call m_ofrmFormCode.butonSalir_Click()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)

        Try

            ' The base class receives the new ResourcesPool first. The grid is then given the same
            ' pool explicitly.
            MyBase.ChangeLanguage(oMultiLanguage)
            GridRemitDest.ChangeLanguage(oMultiLanguage)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub IResourceKeys_SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try

            ' An unqualified ResourceKeyForText sets the form's own caption key. Each control's
            ' key names a text in the ResourcesPool used by ChangeLanguage.
            ResourceKeyForText = "TextEdicionProcDest"
            radioShowCurrent.ResourceKeyForText = "TextShowCurrent"
            radioShowDeleted.ResourceKeyForText = "TextShowDeleted"
            btAceptar.ResourceKeyForText = "TextSaveChanges"
            btCancel.ResourceKeyForText = "TextCancel"
            btRestore.ResourceKeyForText = "TextRestore"
            btRejectChanges.ResourceKeyForText = "TextRejectChanges"
            btDelete.ResourceKeyForText = "TextDelete"

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>Soft-deletes the selected rows (BorrarFila); the grid's filter then moves them to the withdrawn view.</summary>
    Private Sub btDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' DeleteRestoreRow takes the per-row action as a delegate, so one selection-handling
            ' routine serves both delete and restore. Here the action is BorrarFila.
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
            ' Same routine as Delete, with RestaurarFila as the per-row action.
            m_ofrmFormCode.DeleteRestoreRow(AddressOf m_ofrmFormCode.RestaurarFila)
        Catch objLogSaveEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)
        Catch objEx As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
