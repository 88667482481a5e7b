' Routes the technical-data form's surface grids, text boxes, menus and save button to the
' m_oFrmCode object, which does the actual work. Every handler wraps its one delegated call in the
' same two-level Catch. A LogSavedException is shown with the default error title and its own
' message. Any other exception is first passed to SaveErrorInRemoteLogFile and then reported with
' only the default error, so the user never sees its message. Handlers with a Handles clause are
' wired through the WithEvents controls; the menu handlers have none and run only when attached
' with AddHandler or used as a delegate. ChangeLanguage and SetResourceKeys refresh the form's
' resource keys.
Imports Generic.Resources
Imports Syncfusion.Windows.Forms.Grid
Imports Gui.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Client.LogClient

Partial Public Class FormDatosTecnicosEdificacion
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys, IContextMenuProvider

#Region "FrmCode"

    ''' <summary>
    ''' Leaving textboxHonorariosFinales runs m_oFrmCode.TextBaseFinal_LostFocus; neither the text
    ''' box nor the event arguments are passed, so that routine gets no event data from this
    ''' handler.
    ''' </summary>
    Private Sub textboxHonorariosFinales_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textboxHonorariosFinales.LostFocus
        Try
            Me.m_oFrmCode.TextBaseFinal_LostFocus()

        Catch ex As LogSavedException

            ' This clause must stay ahead of the general one because Visual Basic uses the first
            ' matching Catch. If LogSavedException derives from Exception and the order were
            ' reversed, these exceptions would take the remote-log branch and their message would
            ' no longer reach the dialog.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Logging runs before the dialog is shown, so the entry is written even while the user
            ' still has the error box open.
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridSuperficies.RowInserting
        Try
            ' The grid's sender and GridRowEventArgs go through unchanged, so m_oFrmCode gets the
            ' inserting row's data directly from the grid event.
            Me.m_oFrmCode.GridSuperficies_RowInserting(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub ButtonGuardarDatosTecnicos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonGuardarDatosTecnicos.Click
        Try
            ' The whole save runs inside m_oFrmCode; any exception during it ends in one of the
            ' two Catch clauses and does not escape the click event.
            Me.m_oFrmCode.buttonGuardarDatosTecnicos_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub GridSuperficies_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridSuperficies.CurrentCellChanged
        Try
            ' No event data is passed on, and each grid has its own CurrentCellChanged routine in
            ' m_oFrmCode, so the two grids are handled separately.
            Me.m_oFrmCode.Gridsuperficies_CurrentCellChanged()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficiesPlanta_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridSuperficiesPlanta.CurrentCellChanged
        Try
            Me.m_oFrmCode.GridsuperficiesPlanta_CurrentCellChanged()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Private, unlike the Protected menu handlers below, so a derived form cannot call it
    ''' directly; like them it has no Handles clause.
    ''' </summary>
    Private Sub MenuTransformar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuTransformar()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Protected, so a derived form can attach or call it, and it keeps the same error handling as
    ''' the wired handlers.
    ''' </summary>
    Protected Sub MenuAnadirColumnaCu(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuAnadirColumnasCu()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuEliminarLineasSuperficies(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.MenuEliminarLineasSuperficies()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Runs while the rows of GridSuperficiesPlanta are being deleted;
    ''' GridSuperficiesPlanta_RowsDeleted further down forwards the same kind of
    ''' GridRowRangeEventArgs after they are gone, so m_oFrmCode is notified at both points.
    ''' </summary>
    Private Sub GridSuperficiesPlanta_RowsDeleting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles GridSuperficiesPlanta.RowsDeleting
        Try
            Me.m_oFrmCode.GridSuperficiesPlanta_RowsDeleting(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub textboxPem_TextIsNotNumberException(ByVal sMessage As String) Handles TextBoxPem.TextIsNotNumberException
        Try
            ' The control that raised TextIsNotNumberException is passed with sMessage. One
            ' m_oFrmCode routine therefore serves TextBoxPem and the two textboxNumeroViviendas
            ' boxes below, and it can tell which one failed.
            Me.m_oFrmCode.TextIsNotNumberException(Me.TextBoxPem, sMessage)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub textboxNumeroViviendas_TextIsNotNumberException(ByVal sMessage As String) Handles textboxNumeroViviendas.TextIsNotNumberException
        Try
            Me.m_oFrmCode.TextIsNotNumberException(Me.textboxNumeroViviendas, sMessage)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub textboxNumeroViviendasAfectadas_TextIsNotNumberException(ByVal sMessage As String) Handles textboxNumeroViviendasAfectadas.TextIsNotNumberException
        Try
            Me.m_oFrmCode.TextIsNotNumberException(Me.textboxNumeroViviendasAfectadas, sMessage)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The KeyEventArgs are forwarded as they are, so the key pressed in the current cell of
    ''' GridSuperficies reaches m_oFrmCode; GridSuperficiesPlanta has its own matching routine.
    ''' </summary>
    Private Sub GridSuperficies_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridSuperficies.CurrentCellKeyDown
        Try
            Me.m_oFrmCode.GridSuperficies_CurrentCellKeyDown(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficiesPlanta_CurrentCellKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridSuperficiesPlanta.CurrentCellKeyDown
        Try
            Me.m_oFrmCode.GridSuperficiesPlanta_CurrentCellKeyDown(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overridable, so a derived form can replace it; an override that does not call MyBase also
    ''' replaces this error handling.
    ''' </summary>
    Protected Overridable Sub MuestraConceptosEconomicos(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.m_oFrmCode.MuestraConceptosEconomicos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Import and export below each call a single m_oFrmCode routine with no arguments, so any
    ''' choice of file or source is made there.
    ''' </summary>
    Protected Sub MenuImportarSuperficies(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.ImportarSuperficies()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuExportarSuperficies(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFrmCode.ExportarSuperficies()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Private like MenuTransformar, so it can be attached only from within this class.
    ''' </summary>
    Private Sub MenuDesagregarSuperficies(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.m_oFrmCode.DesagregarSuperficies()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles GridSuperficies.CurrentCellControlLostFocus
        Try
            ' Handles the focus loss of the grid's current-cell editing control, which is a
            ' separate event from the grid's own LostFocus handled below.
            Me.m_oFrmCode.GridSuperficies_CurrentCellControlLostFocus(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficiesPlanta_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles GridSuperficiesPlanta.CurrentCellControlLostFocus
        Try
            Me.m_oFrmCode.GridSuperficiesPlanta_CurrentCellControlLostFocus(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridSuperficies_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridSuperficies.LostFocus
        Try

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the rows of GridSuperficiesPlanta are removed, with the same range argument type
    ''' as the RowsDeleting handler above.
    ''' </summary>
    Private Sub GridSuperficiesPlanta_RowsDeleted(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles GridSuperficiesPlanta.RowsDeleted
        Try
            Me.m_oFrmCode.GridSuperficiesPlanta_RowsDeleted(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' GridSuperficies has only this after-deletion routine here; no RowsDeleting handler for it
    ''' appears in this class.
    ''' </summary>
    Private Sub GridSuperficies_RowsDeleted(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowRangeEventArgs) Handles GridSuperficies.RowsDeleted
        Try
            Me.m_oFrmCode.GridSuperficies_RowsDeleted(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Overridable like MuestraConceptosEconomicos, so a derived form can change how the surfaces
    ''' are refreshed.
    ''' </summary>
    Protected Overridable Sub RefrescarSuperficies(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.m_oFrmCode.RefrescarSuperficies()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub GridSuperficiesPlanta_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridSuperficiesPlanta.RowInserting
        Try
            ' Matches GridSuperficies_RowInserting: sender and arguments go through unchanged to a
            ' routine of its own for this grid.
            Me.m_oFrmCode.GridSuperficiesPlanta_RowInserting(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Protected Sub CopiarSuperficiesPortapales(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Copying to the clipboard is done entirely by m_oFrmCode; this handler adds only the
            ' error handling.
            Me.m_oFrmCode.CopiarSuperficiesPortapales()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' When m_dlgFinalizingAction is set, the finish button uses the key "TextContinuar",
            ' and otherwise "TextFinalizar". The key is chosen before MyBase.ChangeLanguage and
            ' m_oFrmCode.ChangeLanguage run, so both calls already see the new key.
            If Not Me.m_dlgFinalizingAction Is Nothing Then
                Me.buttonFinalizar.ResourceKeyForText = "TextContinuar"
            Else
                Me.buttonFinalizar.ResourceKeyForText = "TextFinalizar"
            End If

            ' The base form's language change runs before m_oFrmCode's, so m_oFrmCode works on
            ' controls the base has already updated.
            Call MyBase.ChangeLanguage(oMultiLanguage)

            Call Me.m_oFrmCode.ChangeLanguage(oMultiLanguage)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            ' This is the same remote-log call as in the other handlers, written with its full
            ' namespace; the Imports of LogClient make the short form resolve to it too.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Declared Friend while implementing IResourceKeys.SetResourceKeys, so outside the assembly it
    ''' can be reached only through the interface.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            ' Baremacion keys are set before surface keys; if the first call throws,
            ' SetResourceKeysSuperficies is skipped and only the error dialog appears.
            SetResourceKeysBaremacion()

            SetResourceKeysSuperficies()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
