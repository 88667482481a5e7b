' Routes the main MDI window's keyboard shortcuts, link labels and menu events to the m_oMDI
' object and to other menu handlers. It also paints the gradient background of an empty menu item
' and hides the advanced search panel whenever a top-level menu is selected. Errors follow one
' pattern. A LogSavedException means the error was already logged, so a user-facing handler only
' shows the generic message. Any other exception is first sent to the remote log. Inner routines
' turn failures into LogSavedException so their callers do not log them again.
Option Strict Off

Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.ServiceComponents
Imports Generic.Resources

Partial Public Class MDI
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys

#Region " Windows Form Designer generated code "

#End Region

    '--------------------------------------------------------------------
    ' HERRAMIENTAS
    '--------------------------------------------------------------------
    Private Sub MenuHerramientasColoresUsuario_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasColoresUsuario.Click
        Try
            m_oMDI.MenuHerramientasColoresUsuario()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    '--------------------------------------------------------------------
    ' PESTANIAS
    '--------------------------------------------------------------------
    Private Sub MDI_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim oWinForm As Gui.Forms.WinForm
        Dim oWinTabPage As Gui.Forms.WinTabPage
        Try
            ' The key checks are separate Ifs, but KeyData includes the modifier keys, so a single
            ' keypress can match at most one of them.
            If e.KeyData = Keys.F2 Then
                m_oMDI.CerrarPestania()
            End If
            If e.KeyData = Keys.F5 Then
                ' With no tabs open, SelectedIndex is -1 and indexing TabPages would throw, so F5
                ' does nothing.
                If tabctlpestanias.TabPages.Count > 0 Then
                    ' The cast expects the selected tab page to be a WinTabPage; any other page
                    ' type throws InvalidCastException, which the general catch logs and reports.
                    oWinTabPage = CType(tabctlpestanias.TabPages(tabctlpestanias.SelectedIndex), Gui.Forms.WinTabPage)
                    oWinForm = oWinTabPage.FormToShow
                    oWinForm.RefrescarPantalla(sender, e)
                End If
            End If
            ' Only an exact Shift+F11 matches, so Ctrl+Shift+F11 does not. Screen.GetBounds
            ' measures the display that contains point (0,0). On a 1024-pixel-wide display the
            ' shortcut is ignored.
            If e.KeyData = (Keys.F11 Or Keys.Shift) And Screen.GetBounds(New System.Drawing.Point(0, 0)).Width >= 1280 Then
                ' There are three cases. If the docked panel is collapsed (width 0) and no
                ' floating explorer exists, a floating one is opened. If a floating explorer
                ' exists, it is closed and the explorer hide handler runs. If only the docked
                ' panel is showing, a floating explorer is opened.
                If (WinPanelExplorador.Width = 0) And m_oExplorador Is Nothing Then
                    MenuVerExploradorExpedientesFlotante(sender, e)
                Else
                    If Not m_oExplorador Is Nothing Then
                        m_oMDI.CerrarExploradorFlotante(sender, e)
                        MenuVerOcultarExplorador(sender, e)
                    Else
                        If WinPanelExplorador.Width > 0 Then
                            MenuVerExploradorExpedientesFlotante(sender, e)
                        End If
                    End If
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    '--------------------------------------------------------------------
    ' EVENTO ONDRAW
    '--------------------------------------------------------------------
    Private Sub OnDrawSpecial(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles MenuVacio.DrawMenuItem
        Try
            Me.SuspendLayout()

            ' The fill width works out to ClientRectangle.Right - (Bounds.X + ClientRectangle.X -
            ' 4). For example, with ClientRectangle.X = 0, Right = 800 and Bounds.X = 100, the
            ' width is 800 - 96 = 704, so the item is painted to the window's right edge plus 4
            ' pixels.
            Dim lx As Integer = e.Bounds.X
            Dim ly As Integer = e.Bounds.Y
            Dim rectMenu As New Rectangle(lx, ly, Me.ClientRectangle.Right - (e.Bounds.X - (0 - Me.ClientRectangle.X) - 4), 19)
            ' The gradient runs vertically from a fixed near-white to the user's menu colour,
            ' across the fixed 19-pixel height.
            Dim linearGradientBrush As New Drawing2D.LinearGradientBrush(rectMenu, Utilities.ColorStringToRGB("252, 253, 253"), Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorMenuItem), Drawing2D.LinearGradientMode.Vertical)
            ' The fill is 2 pixels wider than the brush rectangle. Because the gradient is
            ' vertical, the extra width does not change the colours.
            e.Graphics.FillRectangle(linearGradientBrush, e.Bounds.X, e.Bounds.Y, Me.ClientRectangle.Right - (e.Bounds.X - (0 - Me.ClientRectangle.X) - 4) + 2, 19)
            linearGradientBrush.Dispose()

            Me.ResumeLayout()

        Catch ex As Generic.Log.LogSavedException
            ' Unlike the click handlers, this drawing handler shows no message. Already-logged
            ' errors pass up unchanged, and other errors are logged and then replaced by
            ' LogSavedException.
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Generic.Log.LogSavedException)
        End Try
    End Sub

    '--------------------------------------------------------------------
    ' MENU AYUDA CAMBIAR IDIOMA
    '--------------------------------------------------------------------
    Private Sub WinLinkLabelWeb_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelWeb.LinkClicked
        Try
            ' The link label reuses the menu handler, so both paths behave the same.
            MenuWebTORTAFEN_Click(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub WinLinkLabelIdioma_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelIdioma.LinkClicked
        Try
            MenuHerramientasCambiarIdioma_Click(sender, e)
            ' After the language change, the label shows the name of the language now active.
            ' Languages other than Spanish and Galician leave the previous text in place.
            If Generic.Resources.ResourcesPool.ActualLanguage = LanguagesClass.Languages.Spanish Then
                Me.WinLinkLabelIdioma.Text = "Castellano"
            Else
                If Generic.Resources.ResourcesPool.ActualLanguage = LanguagesClass.Languages.Galician Then
                    Me.WinLinkLabelIdioma.Text = "Galego"
                End If
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub WinLinkLabelAyudaEnLinea_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelAyudaEnLinea.LinkClicked
        Try
            MenuAyudaOnline_Click(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Selecting any of the five top-level menus hides the advanced search panel. Already-logged
    ''' errors are swallowed here, and any other exception is raised as LogSavedException.
    ''' </summary>
    Private Sub MenuArchivoOcultarPanelBusquedaAvanzada(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuArchivo.Select
        Try
            OcultarPanelBusquedaAvanzada()
        Catch ex As Generic.Log.LogSavedException
        Catch ex As Exception
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same behaviour as the Archivo handler; these handlers differ only in the menu whose Select
    ''' event they handle.
    ''' </summary>
    Private Sub MenuherramientasOcultarPanelBusquedaAvanzada(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientas.Select
        Try
            OcultarPanelBusquedaAvanzada()
        Catch ex As Generic.Log.LogSavedException
        Catch ex As Exception
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub MenuayudaOcultarPanelBusquedaAvanzada(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAyuda.Select
        Try
            OcultarPanelBusquedaAvanzada()
        Catch ex As Generic.Log.LogSavedException
        Catch ex As Exception
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub MenuinformesOcultarPanelBusquedaAvanzada(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuInformes.Select
        Try
            OcultarPanelBusquedaAvanzada()
        Catch ex As Generic.Log.LogSavedException
        Catch ex As Exception
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Private Sub MenuventanaOcultarPanelBusquedaAvanzada(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuVentana.Select
        Try
            OcultarPanelBusquedaAvanzada()
        Catch ex As Generic.Log.LogSavedException
        Catch ex As Exception
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Clears the panel flag on m_oMDI, then releases every pushed toggle-style toolbar button, not
    ''' only the one tied to the search panel, so no toggle stays pressed after the panel is hidden.
    ''' </summary>
    Private Sub OcultarPanelBusquedaAvanzada()

        Try
            m_oMDI.PanelBusquedaVisible = False

            Dim i As Integer
            For i = 0 To Me.toolBarMenu.ToolbarButtons.Count - 1
                ' Normal buttons and toggles that are already released are not written to.
                If Me.toolBarMenu.ToolbarButtons(i).ButtonStyle = Gui.Forms.WinToolbarButton.WinToolBarButtonStyle.TOGGLEBUTTON Then
                    If Me.toolBarMenu.ToolbarButtons(i).ButtonPushed Then
                        Me.toolBarMenu.ToolbarButtons(i).ButtonPushed = False
                    End If
                End If

            Next


        Catch ex As Generic.Log.LogSavedException
        Catch ex As Exception
            ' Other exceptions are logged and rethrown as LogSavedException, which the menu Select
            ' handlers above then swallow.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

End Class
