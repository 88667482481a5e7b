' Code-behind for a Windows form that edits documents in a Syncfusion grid, with toggles for
' current and deleted rows and buttons to delete, restore, undo, save and cancel. The form holds
' no editing logic: each event handler forwards to one FormABMDocumentosSecreCode instance that is
' built in the constructor with a reference to the form. Every handler uses the same error
' pattern. A LogSavedException shows its own message, while any other exception is first logged
' remotely and then reported with the default error text.
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms

Partial Public Class FormABMDocumentosSecre
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' Set once in the constructor and used by every handler; if construction failed, it stays
    ''' Nothing and later handlers fail into their generic catch.
    ''' </summary>
    Private m_ofrmFormCode As FormABMDocumentosSecreCode

    Public Sub New()
        MyBase.New()

        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Created after InitializeComponent so the code object receives a form whose designer
            ' controls already exist.
            m_ofrmFormCode = New FormABMDocumentosSecreCode(Me)

            ' Called after the code object is built; it only tags controls with resource keys.
            SetResourceKeys()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

        ' These two handlers are attached here instead of through Handles, and after the Try
        ' block, so they are wired even when initialization above has thrown.
        AddHandler btRestore.Click, AddressOf btRestore_Click
        AddHandler btDelete.Click, AddressOf btDelete_Click
    End Sub

    Private Sub FormABMGruposSecreRegistro_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Initial loading is delegated, so any data fetched here happens when the form is
            ' shown, not at construction.
            m_ofrmFormCode.FormDocumentos_Load()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Fires for each cell as the grid prepares it for display; sender and e are passed through so
    ''' the code object can change the style in e.
    ''' </summary>
    Private Sub gridDocumentos_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridDocumentos.PrepareViewStyleInfo
        Try
            m_ofrmFormCode.gridDocumentos_PrepareViewStyleInfo(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passing e through lets the code object act on the row being inserted.
    ''' </summary>
    Private Sub gridDocumentos_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridDocumentos.RowInserting
        Try
            m_ofrmFormCode.gridDocumentos_RowInserting(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Saving the edits is handled entirely by the code object.
    ''' </summary>
    Private Sub btAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btAceptar.Click

        Try

            m_ofrmFormCode.butonAceptar_Click()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Forwards sender and e unchanged to the code object's undo handler.
    ''' </summary>
    Private Sub btRejectChanges_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRejectChanges.Click
        Try

            m_ofrmFormCode.WBDeshacerCambios_Click(sender, e)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Raised when the deleted option is either checked or unchecked, so CheckShowDeleted runs on
    ''' both transitions.
    ''' </summary>
    Private Sub ShowDeleted_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioShowDeleted.CheckedChanged
        Try

            m_ofrmFormCode.CheckShowDeleted()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Closing and any pending-change handling are left to the code object.
    ''' </summary>
    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Try

            Me.m_ofrmFormCode.butonSalir_Click()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns lookup keys instead of literal captions, so these controls can take their text from
    ''' a resource pool.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            Me.ResourceKeyForText = "TextEdicionGruposDocumentales"
            Me.radioShowCurrent.ResourceKeyForText = "TextShowCurrent"
            Me.radioShowDeleted.ResourceKeyForText = "TextShowDeleted"
            Me.btAceptar.ResourceKeyForText = "TextSaveChanges"
            Me.btCancel.ResourceKeyForText = "TextCancel"

            Me.btRestore.ResourceKeyForText = "TextRestore"
            Me.btDelete.ResourceKeyForText = "TextDelete"
            Me.btRejectChanges.ResourceKeyForText = "TextRejectChanges"
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base form is updated before the grid, and the grid is given the same pool separately, so
    ''' its texts follow the language change too.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.GridDocumentos.ChangeLanguage(oMultiLanguage)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>Soft-deletes the selected rows (BorrarFila); the grid's filter then moves them to the withdrawn view.</summary>
    Private Sub btDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' DeleteRestoreRow receives a delegate, so one routine serves both delete and restore.
            ' Only the per-row action differs: BorrarFila here and RestaurarFila in the restore
            ' handler.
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
            ' This shares the row-handling routine with the delete button, passing RestaurarFila
            ' as the action applied to each row.
            m_ofrmFormCode.DeleteRestoreRow(AddressOf m_ofrmFormCode.RestaurarFila)
        Catch objLogSaveEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)
        Catch objEx As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
