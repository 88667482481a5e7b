Partial Public Class FormABMDepartamentosSecre
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

    ''' <summary>
    ''' All screen logic lives in this object. It stays Nothing if InitializeComponent throws, and
    ''' every later delegating call then fails into the generic catch.
    ''' </summary>
    Private m_ofrmFormCode As FormABMDepartamentosSecreCode

    Public Sub New()
        MyBase.New()

        ' Errors are shown here and never rethrown, so the form is still created even when a step
        ' below fails, and it is left half set up.
        Try
            '  Llamada necesaria para el diseñador.
            InitializeComponent()

            '  Agregar cualquier inicialización después de la llamada a InitializeComponent().
            m_ofrmFormCode = New FormABMDepartamentosSecreCode(Me)

            '  Establece recursos para multiidioma
            SetResourceKeys()

            ' Restore and Delete are wired here instead of with Handles, so they have no handler
            ' if an earlier step throws. Adding Handles as well would run each handler twice.
            AddHandler btRestore.Click, AddressOf btRestore_Click
            AddHandler btDelete.Click, AddressOf btDelete_Click
        Catch objLogSaveEx As Generic.Log.LogSavedException

            '  El error ya fue capturado, se mostrará por consola en las clases inferiores
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)

        Catch objEx As Exception
            '  Ocurrio un error no controlado, guarda log y envia mensaje

            '  Guarda el error
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)

            '  Muestra el error
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Calls into the code object, which the constructor may have left as Nothing after a failure.
    ''' </summary>
    Private Sub FormABMGruposSecreRegistro_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            m_ofrmFormCode.FormDepartamento_Load()

        Catch objLogSaveEx As Generic.Log.LogSavedException

            '  El error ya fue capturado, se mostrará por consola en las clases inferiores
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)

        Catch objEx As Exception
            '  Ocurrio un error no controlado, guarda log y envia mensaje

            '  Guarda el error
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)

            '  Muestra el error
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs for each cell as the grid draws it, so an exception raised here is shown again on every
    ''' repaint.
    ''' </summary>
    Private Sub gridDepartamento_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridDepartamento.PrepareViewStyleInfo
        Try
            m_ofrmFormCode.gridDepartamento_PrepareViewStyleInfo(sender, e)

        Catch objLogSaveEx As Generic.Log.LogSavedException

            '  El error ya fue capturado, se mostrará por consola en las clases inferiores
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)

        Catch objEx As Exception
            '  Ocurrio un error no controlado, guarda log y envia mensaje

            '  Guarda el error
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)

            '  Muestra el error
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only delegates. Any checks on the new row are made by the code object.
    ''' </summary>
    Private Sub gridDepartamento_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridDepartamento.RowInserting
        Try
            m_ofrmFormCode.gridDepartamento_RowInserting(sender, e)

        Catch objLogSaveEx As Generic.Log.LogSavedException

            '  El error ya fue capturado, se mostrará por consola en las clases inferiores
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)

        Catch objEx As Exception
            '  Ocurrio un error no controlado, guarda log y envia mensaje

            '  Guarda el error
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)

            '  Muestra el error
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' btAceptar has no DialogResult, so saving does not close a modal form by itself.
    ''' </summary>
    Private Sub btAceptar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btAceptar.Click
        Try
            m_ofrmFormCode.butonAceptar_Click()

        Catch objLogSaveEx As Generic.Log.LogSavedException

            '  El error ya fue capturado, se mostrará por consola en las clases inferiores
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)

        Catch objEx As Exception
            '  Ocurrio un error no controlado, guarda log y envia mensaje

            '  Guarda el error
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)

            '  Muestra el error
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub btRejectChanges_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btRejectChanges.Click
        Try
            m_ofrmFormCode.WBDeshacerCambios_Click(sender, e)

        Catch objLogSaveEx As Generic.Log.LogSavedException

            '  El error ya fue capturado, se mostrará por consola en las clases inferiores
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)

        Catch objEx As Exception
            '  Ocurrio un error no controlado, guarda log y envia mensaje

            '  Guarda el error
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)

            '  Muestra el error
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when this radio is checked and when it is unchecked, so choosing
    ''' radioShowCurrent also runs CheckShowDeleted. radioShowCurrent has no handler of its own.
    ''' </summary>
    Private Sub ShowDeleted_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radioShowDeleted.CheckedChanged
        Try
            m_ofrmFormCode.CheckShowDeleted()

        Catch objLogSaveEx As Generic.Log.LogSavedException

            '  El error ya fue capturado, se mostrará por consola en las clases inferiores
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)

        Catch objEx As Exception
            '  Ocurrio un error no controlado, guarda log y envia mensaje

            '  Guarda el error
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)

            '  Muestra el error
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' btCancel carries DialogResult.Cancel, so a modally shown form closes after this handler
    ''' returns, even if the handler failed.
    ''' </summary>
    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btCancel.Click
        Try
            m_ofrmFormCode.butonSalir_Click()

        Catch objLogSaveEx As Generic.Log.LogSavedException

            '  El error ya fue capturado, se mostrará por consola en las clases inferiores
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)

        Catch objEx As Exception
            '  Ocurrio un error no controlado, guarda log y envia mensaje

            '  Guarda el error
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)

            '  Muestra el error
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Generic.Resources "

    ''' <summary>
    ''' Only assigns resource keys, after InitializeComponent has created the controls. The captions
    ''' themselves are applied through ChangeLanguage. The expand and collapse buttons keep the
    ''' Nothing keys set by the designer.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        Try
            '  Establece las keys para esta forma
            Me.ResourceKeyForText = "TextEdicionDepartamentos"

            '  Establece las keys para los controles de la forma
            Me.radioShowCurrent.ResourceKeyForText = "TextShowCurrent"
            Me.radioShowDeleted.ResourceKeyForText = "TextShowDeleted"
            Me.btAceptar.ResourceKeyForText = "TextSaveChanges"
            Me.btCancel.ResourceKeyForText = "TextCancel"
            Me.btRestore.ResourceKeyForText = "TextRestore"
            Me.btDelete.ResourceKeyForText = "TextDelete"
            Me.btRejectChanges.ResourceKeyForText = "TextRejectChanges"

        Catch objLogSaveEx As Generic.Log.LogSavedException

            '  El error ya fue capturado, se mostrará por consola en las clases inferiores
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)

        Catch objEx As Exception
            '  Ocurrio un error no controlado, guarda log y envia mensaje

            '  Guarda el error
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)

            '  Muestra el error
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The base form is switched first, then the grid. An exception in the base call skips the
    ''' grid, which keeps its old captions.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try
            '  Establece las keys para los controles genericos
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.GridDepartamento.ChangeLanguage(oMultiLanguage)

        Catch objLogSaveEx As Generic.Log.LogSavedException

            '  El error ya fue capturado, se mostrará por consola en las clases inferiores
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)

        Catch objEx As Exception
            '  Ocurrio un error no controlado, guarda log y envia mensaje

            '  Guarda el error
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)

            '  Muestra el error
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

    ''' <summary>Soft-deletes the selected rows (BorrarFila); the grid's filter then moves them to the withdrawn view.</summary>
    Private Sub btDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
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
            m_ofrmFormCode.DeleteRestoreRow(AddressOf m_ofrmFormCode.RestaurarFila)
        Catch objLogSaveEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objLogSaveEx.Message)
        Catch objEx As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(objEx)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
