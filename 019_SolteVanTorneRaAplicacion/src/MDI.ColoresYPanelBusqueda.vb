' Applies the user's colour settings to the main window's panels and handles the window-wide
' actions: function keys, the painted filler menu item, hiding the advanced search panel, and the
' link labels. Most work is delegated to m_oMDI, and the floating explorer is opened or closed
' according to m_oExplorador and the width of WinPanelExplorador. Helper routines log an error
' once, then raise LogSavedException. Entry points triggered by the user catch that exception and
' show the generic error message, so nothing is logged twice.
Imports Generic.Security
Imports Gui.Forms
Imports Generic.Resources
Imports Generic
Imports System.Windows.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports System.Web.Services.Protocols
Imports Generic.UtilityForms
Imports Generic.DataManager
Imports Generic.ServiceComponents
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.ComponentesDeServidor

Partial Public Class MDI
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
#Region "Declaraciones"

#End Region

#Region "Procedimientos / Funciones"

    ''' <summary>
    ''' Each setting in ColoresDeUsuario is a colour string converted through ColorStringToRGB, and
    ''' several controls share one setting. For example, the context menu panel, the left panel, the
    ''' token picture panel and the token status label all take ColorPanelIzquierda. The expedientes
    ''' explorer alone gets the fixed value "219,233,242" and does not follow the user's colours.
    ''' </summary>
    Friend Sub InicializarColores()
        Try
            'El panel del menu contextual pasa el color de panelIzquierda
            Me.panelMenuContextual.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)
            'El panel de la izquierda pasa el color de ese mismo panel
            Me.panelIzquierda.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)
            'El toolBar
            Me.toolBarMenu.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelToolBar)
            'El panel de pestañas
            Me.panelpestanias.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelPestanas)
            'El panel separador va del color correspondiente
            Me.panelSplitterIzq.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelSeparador)
            'El panel del explorador
            Me.WinPanelExplorador.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelExplorador)
            'El PanelLineas1 será del color fondo
            Me.panelOcultarLineas1.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            'El panelLineas3 será del color fondo
            Me.panelOcultarLineas3.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
            'El PanelPictureToken será del color del panel izquierdo
            Me.WinPanelPictureToken.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)
            'El Label de estado será del color del panel izquierdo
            Me.labelEstadoToken.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)
            'El WinPanelSeparadorToolbar será del color ColorSeparadorToolBarSolapas
            Me.WinPanelSeparadorToolbar.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorSeparadorToolBarSolapas)
            'El Panel superior del token será del ColorPanelRedondoBorde
            Me.WinPanelSuperiorPicturetoken.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
            'El panel lateral derecho del panel de búsqueda avanzada será del ColorPanelRedondoBorde
            Me.WinPanelDerechaDePanelIzquierda.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
            'El panel separador del explorador de expedientes será del color ColorSeparadorToolBarSolapas
            Me.WinPanelSeparadorExploradorIzquierda.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorSeparadorToolBarSolapas)
            'El panel separador del explorador de expedientes será del color ColorSeparadorToolBarSolapas
            Me.winpanelSeparadorExploradorDerecha.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorSeparadorToolBarSolapas)
            'El color del explorador será azulito (del style sheet)
            Me.UcExploradorExpedientes1.BackColor = Utilities.ColorStringToRGB("219,233,242")
        Catch ex As LogSavedException
            ' Already logged further down, so it is passed up unchanged and not logged again.
            Throw ex
        Catch ex As Exception
            ' Any other failure is logged here first, then replaced by LogSavedException so the
            ' callers know the logging is done.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    'Lanza el diálogo modal de cambio de color
    Public Overrides Sub ChangeColor()
        ' An entry point for the user, so errors end here with the default message. A
        ' LogSavedException is only shown, because it was already logged.
        Try
            m_oMDI.ChangeColor()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the user colour settings through m_oMDI, with the same error handling as ChangeColor.
    ''' </summary>
    Private Sub MenuHerramientasColoresUsuario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientasColoresUsuario.Click
        Try
            m_oMDI.MenuHerramientasColoresUsuario()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' KeyData includes the modifier keys, so F2 and F5 match only when pressed alone, while the
    ''' floating explorer needs exactly Shift+F11.
    ''' </summary>
    Private Sub MDI_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Try
            If e.KeyData = Keys.F2 Then
                Me.m_oMDI.CerrarPestania()
            End If

            If e.KeyData = Keys.F5 Then
                ' With no tabs open, SelectedIndex would be -1, so F5 does nothing. Otherwise the
                ' selected tab must be a WinTabPage, and the form it hosts is asked to refresh
                ' itself.
                If Me.tabctlpestanias.TabPages.Count > 0 Then
                    Dim oTabPage As WinTabPage = CType(Me.tabctlpestanias.TabPages(Me.tabctlpestanias.SelectedIndex), WinTabPage)
                    Dim oFormToShow As WinForm = oTabPage.FormToShow
                    oFormToShow.RefrescarPantalla(sender, e)
                End If
            End If

            'Si estamos en una resolucion de 1280 o más, abrimos y cerramos el explorador flotante
            Dim bTeclasPulsadas As Boolean = e.KeyData = (Keys.Shift Or Keys.F11)
            ' The bounds are those of the screen containing the point (0,0). On a screen 1024
            ' pixels wide, Shift+F11 is ignored.
            Dim screenSize As Drawing.Rectangle
            Dim dtrPosicion As New Drawing.Point(0, 0)
            screenSize = Screen.GetBounds(dtrPosicion)
            If (bTeclasPulsadas And screenSize.Width >= 1280) Then
                'pulsada la combinacion Mayús+F11
                If Me.WinPanelExplorador.Width = 0 And Me.m_oExplorador Is Nothing Then
                    'Si está cerrado lo abro
                    MenuVerExploradorExpedientesFlotante(sender, e)
                ElseIf Me.m_oExplorador IsNot Nothing Then
                    'Hay un explorador flotante lo cerramos
                    Me.m_oMDI.CerrarExploradorFlotante(sender, e)
                    MenuVerOcultarExplorador(sender, e)
                ElseIf Me.WinPanelExplorador.Width > 0 Then
                    MenuVerExploradorExpedientesFlotante(sender, e)
                End If

            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try

    End Sub

#Region "EventosMenu"
    ''' <summary>
    ''' Owner-draws the empty menu item as a vertical gradient 19 pixels high. The gradient runs
    ''' from a fixed near-white at the top to ColorMenuItem at the bottom. The width works out to
    ''' ClientRectangle.Right - Bounds.X - ClientRectangle.X + 4. With Right 800, X 0 and Bounds.X
    ''' 300, that is 504, and 506 is filled. The strip therefore runs from the item to just past the
    ''' right edge and covers the rest of the menu bar.
    ''' </summary>
    Private Sub OnDrawSpecial(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles MenuVacio.DrawMenuItem
        Try
            Me.SuspendLayout()

            Dim rectang As Rectangle = New Rectangle(e.Bounds.X, e.Bounds.Y, Me.ClientRectangle.Right - (e.Bounds.X - ((0 - Me.ClientRectangle.X)) - 4), 19)
            Dim rectang1 As Rectangle = rectang
            ' Because the gradient is vertical, only the shared height of 19 decides the colours.
            ' The brush rectangle being two pixels narrower than the filled area does not change
            ' the result.
            Dim aLinear As System.Drawing.Drawing2D.LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(rectang1, Utilities.ColorStringToRGB("251, 252, 253"), Utilities.ColorStringToRGB(ColoresDeUsuario.ColorMenuItem), System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(aLinear, e.Bounds.X, e.Bounds.Y, Me.ClientRectangle.Right - (e.Bounds.X - ((0 - Me.ClientRectangle.X)) - 4) + 2, 19)
            ' GDI brushes hold unmanaged handles, so the brush is disposed as soon as the fill is
            ' done.
            aLinear.Dispose()

            Me.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Opening any of the five top-level menus hides the advanced search panel. A LogSavedException
    ''' is swallowed here. Any other exception is raised again as LogSavedException without being
    ''' logged.
    ''' </summary>
    Private Sub MenuArchivoOcultarPanelBusquedaAvanzada(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivo.Select
        Try
            OcultarPanelBusquedaAvanzada()
        Catch ex As LogSavedException

        Catch ex As Exception
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The same handling as for the Archivo menu, applied to the Herramientas menu.
    ''' </summary>
    Private Sub MenuherramientasOcultarPanelBusquedaAvanzada(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientas.Select
        Try
            OcultarPanelBusquedaAvanzada()
        Catch ex As LogSavedException

        Catch ex As Exception
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The same handling, applied to the Ayuda menu.
    ''' </summary>
    Private Sub MenuayudaOcultarPanelBusquedaAvanzada(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAyuda.Select
        Try
            OcultarPanelBusquedaAvanzada()
        Catch ex As LogSavedException

        Catch ex As Exception
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The same handling, applied to the Informes menu.
    ''' </summary>
    Private Sub MenuinformesOcultarPanelBusquedaAvanzada(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuInformes.Select
        Try
            OcultarPanelBusquedaAvanzada()
        Catch ex As LogSavedException

        Catch ex As Exception
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The same handling, applied to the Ventana menu.
    ''' </summary>
    Private Sub MenuventanaOcultarPanelBusquedaAvanzada(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuVentana.Select
        Try
            OcultarPanelBusquedaAvanzada()
        Catch ex As LogSavedException

        Catch ex As Exception
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' First the panel is hidden through m_oMDI. Then every toolbar button in toggle style that is
    ''' still pressed is released, so no search button stays shown as active. Buttons in any other
    ''' style are left alone, and an empty toolbar skips the loop.
    ''' </summary>
    Private Sub OcultarPanelBusquedaAvanzada()
        Try
            Me.m_oMDI.PanelBusquedaVisible = False

            'Desmarcamos las búsquedas (si es que estaban marcadas)
            Dim i As Integer
            For i = 0 To Me.toolBarMenu.ToolbarButtons.Count - 1
                If Me.toolBarMenu.ToolbarButtons.Item(i).ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton Then
                    If Me.toolBarMenu.ToolbarButtons.Item(i).ButtonPushed Then
                        Me.toolBarMenu.ToolbarButtons.Item(i).ButtonPushed = False
                    End If
                End If
            Next
        Catch ex As LogSavedException

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Eventos Labels LinkClick"

    ''' <summary>
    ''' Forwards the click to the menu handler for the web page, and shows the default error if that
    ''' handler fails.
    ''' </summary>
    Private Sub WinLinkLabelWeb_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelWeb.LinkClicked
        Try
            MenuWebTORTAFEN_Click(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' The language menu handler runs first. The label then shows the name of the language now
    ''' active, Castellano or Galego. For any other language the text stays as it was.
    ''' </summary>
    Private Sub WinLinkLabelIdioma_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelIdioma.LinkClicked
        Try
            Me.MenuHerramientasCambiarIdioma_Click(sender, e)

            If ResourcesPool.ActualLanguage = LanguagesClass.Languages.espanol Then
                Me.WinLinkLabelIdioma.Text = "Castellano"
            ElseIf ResourcesPool.ActualLanguage = LanguagesClass.Languages.gallego Then
                Me.WinLinkLabelIdioma.Text = "Galego"
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the click to the online help menu handler, with the same error handling as the
    ''' other links.
    ''' </summary>
    Private Sub WinLinkLabelAyudaEnLinea_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles WinLinkLabelAyudaEnLinea.LinkClicked
        Try
            Me.MenuAyudaOnline_Click(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region

End Class

''' <summary>
''' Numbers given to the toolbar search buttons. No member has the value 1, so a loop from 0 to 5
''' over these values would hit an undefined value.
''' </summary>
Friend Enum BotonesDeBusquedaEnToolbar
    Sincronizacion = 0
    Expedientes = 2
    Documentos = 3
    Arquitectos = 4
    Encargante = 5
End Enum
