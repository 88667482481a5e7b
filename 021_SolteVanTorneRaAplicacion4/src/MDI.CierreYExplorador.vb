' Routes the main window's event handlers, the advanced and simple search events, the menus, the
' toolbar and the case explorer panel to the m_oMDI object, which does the actual work. Every
' handler except InicializarColores uses the same error pattern. A LogSavedException marks an
' error that was already logged, so only the default error dialog is shown. Any other exception is
' first written with LogClient.SaveErrorInRemoteLogFile and then shown. Explorer actions are
' ignored while m_bSincronizando is set. The colour setup lets errors rise to its caller instead
' of showing a dialog.
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor

Imports SolteVan.TorneRa

Partial Public Class MDI
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys

#Region " Temas generales de la aplicación"

    ''' <summary>
    ''' Passes the rows chosen in the advanced search, and the searchable entity type, straight to
    ''' m_oMDI. The LogSavedException catch must stay ahead of the general Exception catch. Catch
    ''' blocks are tested in order, and LogSavedException is itself an Exception, so moving it later
    ''' would log an already-logged error a second time.
    ''' </summary>
    Private Sub oGestorBusquedaAvanzada_DataSelected(ByVal iEntidad As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList) Handles oGestorBusquedaAvanzada.DataSelected
        Try
            m_oMDI.oGestorBusquedaAvanzada_DataSelected(iEntidad, DataRowsCollection)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' A form opened from the advanced search is added as a tab of this window, not shown as a
    ''' separate window.
    ''' </summary>
    Private Sub oGestorBusquedaAvanzada_FormShow(ByVal form As Gui.Forms.WinForm) Handles oGestorBusquedaAvanzada.FormShow
        Try
            m_oMDI.AddTabForm(form)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the form has closed. Of the processes found under the application's name,
    ''' it ends only this one.
    ''' </summary>
    Private Sub MDI_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        Try
            Dim i As Integer
            ' The Tag is set before the process scan because a successful Kill ends the process at
            ' once, and nothing after it runs.
            Me.Tag = "Close"
            ' GetProcessesByName returns an empty array when no process has this name, so the loop
            ' simply does not run.
            Dim procesos() As Process = System.Diagnostics.Process.GetProcessesByName("SolteVan.TorneRa.Aplicacion4")
            ' The inner Try keeps a failed check or Kill from ending the handler with an error.
            For i = 0 To procesos.GetLength(0) - 1
                Try
                    ' Matching by Id spares other running instances with the same name. For
                    ' example, with instances 100, 200 and 300 and this one being 200, only 200 is
                    ' killed.
                    If procesos(i).Id = Process.GetCurrentProcess().Id Then procesos(i).Kill()
                Catch ex As Exception
                End Try
            Next
        Catch exLog As LogSavedException
        Catch ex As Exception
            ' Errors here are only logged, with no dialog, since the window has already closed.
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The base OnClosing runs first so that Closing subscribers see the event, then m_oMDI gets
    ''' its own closing step. m_oMDI.OnClosing is called whether or not a subscriber set e.Cancel,
    ''' since the flag is not checked here.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            MyBase.OnClosing(e)
            m_oMDI.OnClosing()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' The Backup, Restore and user-values menu items, here and in the next two handlers, each call
    ''' one m_oMDI method with no arguments and share the standard error pattern.
    ''' </summary>
    Private Sub MenuHerramientasBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientasBackup.Click
        Try
            m_oMDI.MenuBackup()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub MenuHerramientasRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientasRestore.Click
        Try
            m_oMDI.MenuRestore()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub MenuHerramientasValoresUsuario_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasValoresUsuario.Click
        Try
            m_oMDI.MenuHerramientasValoresUsuario()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' All six results of the simple search are forwarded unchanged: the table, the count, the
    ''' basic columns, the filter and the ordering column and direction.
    ''' </summary>
    Private Sub oBusquedaSencilla_ResultadosDisponibles1(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Utilities.DataOrdering) Handles oBusquedaSencilla.ResultadosDisponibles
        Try
            m_oMDI.oBusquedaSencilla_ResultadosDisponibles(dTablaResultados, iCuentaResultados, dColumnasBasicas, sFiltro, iOrderingColumn, iOrderingDirection)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' The window menu is rebuilt only after the language change succeeds. If ChangeLanguage
    ''' throws, GenerarMenuVentana is skipped and the dialog is shown instead.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            m_oMDI.ChangeLanguage(oMultiLanguage)
            m_oMDI.GenerarMenuVentana()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub MenuWebTORTAFEN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuWebTORTAFEN.Click
        Try
            m_oMDI.WebTORTAFEN(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other handlers, a BusinessException shows its own MessageForUser text. A
    ''' LogSavedException also passes its Message as the dialog's second argument. The
    ''' BusinessException catch is listed first, so it is tested before the LogSavedException and
    ''' general catches.
    ''' </summary>
    Private Sub toolbarMenu_ButtonClick(ByVal sender As Gui.Forms.WinToolbarButton, ByVal iButtonIndex As Integer, ByVal ev As System.EventArgs) Handles toolBarMenu.ButtonClick
        Try
            m_oMDI.toolBarMenu_ButtonClick(sender, iButtonIndex, ev)
        Catch bizexLog As BusinessException
            WinMsgForm.ShowError(bizexLog.MessageForUser, "")
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Public entry for sync notifications. The three exception parameters arrive as plain data to
    ''' be reported by m_oMDI, not as errors thrown here. Only failures of the forwarding call
    ''' itself reach the catches.
    ''' </summary>
    Public Sub NotificaSincronizacion(ByVal iIdEntidad As Integer, ByVal sTextoSplash As String, ByVal sTextoNotificacion As String,
                                      ByVal LogSavedExc As LogSavedException, ByVal Excep As Exception, ByVal biz As BusinessException)
        Try
            m_oMDI.NotificaSincronizacion(iIdEntidad, sTextoSplash, sTextoNotificacion, LogSavedExc, Excep, biz)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region

#Region "Explorador"


    ''' <summary>
    ''' While m_bSincronizando is set the click does nothing, with no message. Unlike the general
    ''' handlers, this one passes the logged exception's Message to the dialog and calls ShowError
    ''' with one argument for other errors.
    ''' </summary>
    Private Sub MenuVerOcultarExplorador(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuVerExplorardorExpedientes.Click
        Try
            If Not m_bSincronizando Then m_oMDI.MenuVerOcultarExplorador()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This method has no Handles clause. It runs when ButtonShowPanelExpFlotante_Click calls it.
    ''' </summary>
    Private Sub MenuVerExploradorExpedientesFlotante(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Not m_bSincronizando Then m_oMDI.MenuVerExploradorExpedientesFlotante()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' SizeChanged can fire before m_oMDI exists, hence the Nothing check. The explorer size is set
    ''' from the screen resolution only while the panel width is 0, so a width the user has already
    ''' set is left alone.
    ''' </summary>
    Private Sub MDI_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Try
            If Not m_oMDI Is Nothing Then
                If Me.WinPanelExplorador.Width = 0 Then
                    m_oMDI.InicializarTamañoExploradorSegunResolucion()
                Else

                End If
            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub ButtonClosePanelExp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub ButtonShowPanelExpFlotante_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The sync flag is tested here and again inside the called method. Both checks must
            ' pass for the floating explorer to open.
            If Not m_bSincronizando Then MenuVerExploradorExpedientesFlotante(sender, e)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking the case tree goes to the selected item through m_oMDI.TreeWiewIrA_Click.
    ''' </summary>
    Private Sub UcExploradorExpedientesTreeView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcExploradorExpedientes1.TreeViewDoubleClick
        Try
            If Not m_bSincronizando Then m_oMDI.TreeWiewIrA_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' The documents tree has its own navigation method, TreeWiewDocsIrA_Click, separate from the
    ''' case tree's.
    ''' </summary>
    Private Sub UcExploradorExpedientesTreeViewDocs_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcExploradorExpedientes1.TreeViewDocsDoubleClick
        Try
            If Not m_bSincronizando Then m_oMDI.TreeWiewDocsIrA_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Any key pressed in the case tree navigates, since e.KeyCode is never checked.
    ''' </summary>
    Private Sub UcExploradorExpedientesTreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UcExploradorExpedientes1.TreeViewKeyDown
        Try
            If Not m_bSincronizando Then m_oMDI.TreeWiewIrA_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' As with the case tree, any key in the documents tree navigates, with no check on which key
    ''' was pressed.
    ''' </summary>
    Private Sub UcExploradorExpedientesTreeViewDocs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UcExploradorExpedientes1.TreeViewDocsKeyDown
        Try
            If Not m_bSincronizando Then m_oMDI.TreeWiewDocsIrA_Click()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' The panel's close button reuses the menu's toggle method, so both stay in step on whether
    ''' the explorer is visible.
    ''' </summary>
    Private Sub UcExploradorExpedientes1_CerrarClick() Handles UcExploradorExpedientes1.ButtonImagenCerrarClick
        Try
            If Not m_bSincronizando Then m_oMDI.MenuVerOcultarExplorador()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' The dock/undock image button opens the floating explorer through the same method as the menu
    ''' path.
    ''' </summary>
    Private Sub UcExploradorExpedientes1_MostrarExpFlotanteClick() Handles UcExploradorExpedientes1.ButtonImagenDesacoplaAcoplaExploradorClick
        Try
            If Not m_bSincronizando Then m_oMDI.MenuVerExploradorExpedientesFlotante()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region

#Region " Cambio configurable de colores"

    ''' <summary>
    ''' Applies the user's colour settings to the window panels. Several panels share one setting,
    ''' such as ColorPanelIzquierda for the context menu, left panel, token picture panel and user
    ''' label. The explorer control gets a fixed colour string rather than a user setting. Errors
    ''' are rethrown rather than shown, so the caller decides how to report them.
    ''' </summary>
    Friend Sub InicializarColores()
        Try
            panelMenuContextual.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)
            panelIzquierda.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)
            toolBarMenu.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelToolBar)
            panelpestanias.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelPestanas)
            panelSplitterIzq.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelSeparador)
            WinPanelExplorador.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelExplorador)
            panelOcultarLineas1.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorForm)
            panelOcultarLineas3.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorForm)

            WinPanelPictureToken.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)
            labelUsuario.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)


            WinPanelSeparadorToolbar.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorSeparadorToolBarSolapas)
            WinPanelSuperiorPicturetoken.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
            WinPanelDerechaDePanelIzquierda.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
            WinPanelSeparadorExploradorIzquierda.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorSeparadorToolBarSolapas)
            winpanelSeparadorExploradorDerecha.BackColor = ColorStringToRGB(ColoresDeUsuario.ColorSeparadorToolBarSolapas)
            UcExploradorExpedientes1.BackColor = ColorStringToRGB("219,233,242")
        Catch exLog As LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Other errors are logged here and turned into a LogSavedException, so a caller that
            ' uses the standard pattern shows the dialog without logging the error again.
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Colour changes are handed to m_oMDI, which does the repainting. Errors are handled with the
    ''' standard dialog pattern.
    ''' </summary>
    Public Overrides Sub ChangeColor()
        Try
            m_oMDI.ChangeColor()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region

End Class
