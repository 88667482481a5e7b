' The partial main window class routes menu clicks, tab-control events and shell setup to the
' matching members of m_oMDI, and wraps every call so that a failure ends in an error dialog
' instead of leaving the handler. A LogSavedException is only shown. Any other exception is first
' sent to the remote log file and then reported with the default error text. The about screen is
' built here from a version string read from an XML file named in the application settings, held
' in FormSplashAcercaDe, and closed by a click or key press on it. The tab handlers restore the
' selection after a tab is removed and skip the zero-tabs action while the window's Tag holds
' "Close".
Imports System.Text
Imports System.Configuration
Imports System.IO

Imports Gui.Forms
Imports Generic.Log
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.UtilityForms

Imports SolteVan.TorneRa
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.ColasTrabajo
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Entidades

Imports System.Resources

''' -----------------------------------------------------------------------------
''' Project:  Aplicacion
''' Class:      MDI
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Es la ventana principal de la aplicación
''' </summary>
''' -----------------------------------------------------------------------------
Partial Public Class MDI
    Inherits WinForm
    Implements IResourceKeys

#Region "Manejadores de menús"

    ''' <summary>
    ''' Each administration handler forwards to one member of m_oMDI and adds nothing but error
    ''' handling; the called name need not match the handler or menu item name, as the
    ''' version-update and latest-files handlers show.
    ''' </summary>
    Private Sub MenuAdministracionPermisos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAdministracionPermisos.Click
        ' Catch order matters: Visual Basic takes the first Catch that matches, and
        ' LogSavedException must derive from Exception, so putting the general Catch first would
        ' send it down the logging branch too.
        Try
            m_oMDI.MenuAdministracionPermisos_Click()
        Catch Excpt As LogSavedException
            ' This branch does not call SaveErrorInRemoteLogFile; it shows the exception's own
            ' message as the detail.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            ' Unexpected exceptions are logged before the dialog so the record exists even if the
            ' dialog itself fails; the user sees only the default error with no detail.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuAdministracionArqAutorizados_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAdministracionArqAutorizados.Click
        Try
            m_oMDI.MenuAdministracionArqAutorizados_Click()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This handler calls MenuAdministracionActualizacionesVersion_Click, not a member named after
    ''' the handler.
    ''' </summary>
    Private Sub MenuAdministracionComprobarActualizacionesVersion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAdministracionComprobarActualizacionesVersion.Click
        Try
            m_oMDI.MenuAdministracionActualizacionesVersion_Click()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The event handled is MenuAdministracionObtenerUltimosArchivosVersion.Click, though the
    ''' handler and the forwarded call use the FicherosUltimaVersion name.
    ''' </summary>
    Private Sub MenuAdministracionObtenerFicherosUltimaVersion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAdministracionObtenerUltimosArchivosVersion.Click
        Try
            m_oMDI.MenuAdministracionObtenerFicherosUltimaVersion_Click()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuAdministracionCertificados_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAdministracionCertificados.Click
        Try
            m_oMDI.MenuAdministracionCertificados_Click()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub MenuAdministracionAvisosHistorico_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAdministracionAvisosHistorico.Click
        Try
            m_oMDI.MenuAdministracionAvisosHistorico_Click()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Like the other menu handlers, the help handlers show errors. They log with the
    ''' sender and event arguments as context.
    ''' </summary>
    Private Sub MenuAyudaContenidos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAyudaContenidos.Click
        Try
            ' Help actions run inside m_oMDI; only the failure path differs from the
            ' administration handlers.
            m_oMDI.MenuAyudaContenidos_Click()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, New String() {sender.ToString, e.ToString})
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub MenuAyudaFAQ_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAyudaFAQ.Click
        Try
            m_oMDI.MenuAyudaFAQ_Click()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, New String() {sender.ToString, e.ToString})
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuAyudaOnline_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAyudaOnline.Click
        Try
            m_oMDI.MenuAyudaOnline_Click()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, New String() {sender.ToString, e.ToString})
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuAyudaMenuAyudaAcercaDe_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAyudaAcercaDe.Click
        Try

            ' AppSettings.Get returns Nothing for a missing key, and File.Exists returns False for
            ' Nothing, so a missing setting falls back to the fixed version like a missing file
            ' does.
            Dim sStringConfigVersion As String = ConfigurationSettings.AppSettings.Get("ConfigXmlVersiones")
            Dim sVersion As String = ""
            If File.Exists(sStringConfigVersion) Then

                ' The version is the Nombre column of the first row of the TorneRa_VersionActual
                ' table. A missing table, an empty table or a null value raises an exception,
                ' which is logged and shown, and then no about screen opens.
                Dim oDs As DataSet = XmlUtils.GetDataSetFromXmlString(IOUtils.sStringFromFile(sStringConfigVersion))
                sVersion = oDs.Tables("TorneRa_VersionActual").Rows(0)("Nombre")
            Else
                ' Fixed version used when no version file can be found.
                sVersion = "v1.02"
            End If

            ' Only one about screen is kept: a still-open earlier one is closed and disposed
            ' first, and the IsDisposed test skips one that CerrarAcercaDe already disposed.
            If Not FormSplashAcercaDe Is Nothing AndAlso Not FormSplashAcercaDe.IsDisposed Then CerrarAcercaDe()
            FormSplashAcercaDe = New FormSplash
            FormSplashAcercaDe.ChangeColor()
            ' The status line is the version, the current year and the fixed holder text; with the
            ' fallback it reads " v1.02 © " followed by the year and the holder.
            FormSplashAcercaDe.StatusText = " " + sVersion + " © " + Now.Year.ToString + " Asociación Profesional Ejemplo"
            FormSplashAcercaDe.Icon = Icon
            ' Show is modeless, so this handler returns while the splash stays open; the image and
            ' size below are set on the already visible form.
            FormSplashAcercaDe.Show()

            FormSplashAcercaDe.BackgroundImage = ResourcesPool.GetBitmap("imgSplashTorneRa")
            ' The form takes the bitmap's size so the image fills it exactly; if GetBitmap returns
            ' Nothing, reading Size throws and the error branch runs with the splash already
            ' shown.
            FormSplashAcercaDe.Size = FormSplashAcercaDe.BackgroundImage.Size

            FormSplashAcercaDe.Text = Text
            FormSplashAcercaDe.Text = ResourcesPool.GetString("TextAcercaDeTorneRa")

            ' The handlers are attached to the new instance only, so reopening the about screen
            ' does not stack subscriptions on one form.
            AddHandler FormSplashAcercaDe.Click, AddressOf CerrarAcercaDeClick
            AddHandler FormSplashAcercaDe.KeyPress, AddressOf CerrarAcercaDeKeyPress

        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' A mouse click anywhere on the splash closes it.
    ''' </summary>
    Private Sub CerrarAcercaDeClick(ByVal sender As Object, ByVal ev As EventArgs)
        Try
            CerrarAcercaDe()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub
    ''' <summary>
    ''' Any key press closes the splash; the key pressed is not checked.
    ''' </summary>
    Private Sub CerrarAcercaDeKeyPress(ByVal sender As Object, ByVal ev As KeyPressEventArgs)
        Try
            CerrarAcercaDe()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Requires FormSplashAcercaDe to be set; if it is Nothing, the resulting exception is logged
    ''' and shown rather than raised to the caller.
    ''' </summary>
    Private Sub CerrarAcercaDe()
        Try
            ' Close comes before Dispose; after Dispose IsDisposed is True, which is what the
            ' check in the about handler relies on.
            FormSplashAcercaDe.Close()
            FormSplashAcercaDe.Dispose()

        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Excpt.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub
#End Region

#Region "Métodos del shell"

    ''' <summary>
    ''' Creates the simple search panel and fills panelBusqueda with it; because the handlers below
    ''' use Handles oBusquedaSencilla, assigning this field is what connects Cierrame and
    ''' MostrarBusquedaAvanzada to them.
    ''' </summary>
    Private Sub IniciaPanelBusqueda()

        Try
            oBusquedaSencilla = New PanelBusquedaSencilla
            panelBusqueda.Controls.Add(oBusquedaSencilla)
            oBusquedaSencilla.Dock = DockStyle.Fill
            ' The shared style is applied only when one has been set; otherwise the panel keeps
            ' its default look.
            If Not SolteVan.EvlaRex.Constantes.oEstilo Is Nothing Then oBusquedaSencilla.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)

        Catch Excpt As LogSavedException
            ' Shell and tab handlers pass an empty detail, so the message carried by a
            ' LogSavedException is not shown here.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub


    Private Sub IniciaBarraDeHerramientas()
        Try
            m_oMDI.IniciaBarraDeHerramientas()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try

    End Sub

    Private Sub IniciaPanelesDecorativos()
        Try

            ' Both panels sit 2 pixels above the bottom of the toolbar plus tab strip, overlapping
            ' that strip; a 25 pixel toolbar and 24 pixel tab strip give Top = 47. It must run
            ' after those heights are final.
            panelOcultarLineas1.Top = toolBarMenu.Height + panelpestanias.Height - 2
            panelOcultarLineas3.Top = toolBarMenu.Height + panelpestanias.Height - 2

        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try

    End Sub


#End Region

#Region "Control de Pestañas"

    ''' <summary>
    ''' The chosen language is passed through unchanged; failures show the default error without
    ''' detail.
    ''' </summary>
    Private Sub CargarIdioma(ByVal iLanguage As LanguagesClass.Languages)
        Try
            m_oMDI.CargarIdioma(iLanguage)
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try

    End Sub

    ''' <summary>
    ''' All load work happens in m_oMDI.MDI_Load; an error there is shown, but the form still loads.
    ''' </summary>
    Private Sub MDI_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMDI.MDI_Load()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub


    ''' <summary>
    ''' Bound to buttonCerrarTodo; every open tab is closed through m_oMDI.
    ''' </summary>
    Private Sub CerrarTodasLasPestanias(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCerrarTodo.Click
        'cerrar todas las pestañas
        Try
            m_oMDI.CerrarTodasPestanias()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try

    End Sub

    ''' <summary>
    ''' Raised by the search panel's Cierrame event.
    ''' </summary>
    Private Sub oBusquedaSencilla_CloseMe() Handles oBusquedaSencilla.Cierrame
        Try
            m_oMDI.oBusquedaSencilla_CloseMe()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' After a tab is removed, the selection moves to the previously selected index minus one; with
    ''' a previous index of 3, index 2 is selected. When the previous index is 0 or 1, the selection
    ''' is left to the tab control.
    ''' </summary>
    Private Sub tabctlpestanias_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles tabctlpestanias.ControlRemoved
        Try
            'selecionamos a ultima pestaña seleccionada.
            If tabctlpestanias.iPreviousSelectedIndex > 1 Then
                tabctlpestanias.SelectedIndex = tabctlpestanias.iPreviousSelectedIndex - 1
            End If
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' The tab control is shown before m_oMDI handles the change, so the form about to become
    ''' visible is placed in a visible control.
    ''' </summary>
    Private Sub tabCtlPestanias_BeforeVisibleFormChanged(ByVal visibleForm As WinForm) Handles tabctlpestanias.BeforeVisibleFormChanged

        Try
            'Activa el tabcontrol para que sea visible
            tabctlpestanias.Show()
            m_oMDI.tabCtlPestanias_BeforeVisibleFormChanged(visibleForm)
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try

    End Sub

    ''' <summary>
    ''' Runs after the visible form has changed and leaves all further work to m_oMDI.
    ''' </summary>
    Private Sub tabCtlPestanias_AfterVisibleFormChanged(ByVal visibleForm As WinForm) Handles tabctlpestanias.AfterVisibleFormChanged
        Try
            m_oMDI.tabCtlPestanias_AfterVisibleFormChanged(visibleForm)
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region

#Region "MDICode calls"
    ''' <summary>
    ''' While Tag holds "Close", the zero-tabs action is skipped, so closing the last tab during
    ''' that state does nothing more. With Tag unset, the comparison is False and the action runs.
    ''' </summary>
    Private Sub tabCtlPestanias_ZeroTabsLeft(ByVal sender As Object) Handles tabctlpestanias.ZeroTabsLeft
        Try
            If Not Me.Tag = "Close" Then
                m_oMDI.tabCtlPestanias_ZeroTabsLeft()
            End If
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' The entity number from the search panel is passed to m_oMDI unchanged.
    ''' </summary>
    Private Sub oBusquedaSencilla_MostrarBusquedaAvanzada(ByVal iEntidad As Integer) Handles oBusquedaSencilla.MostrarBusquedaAvanzada
        Try
            m_oMDI.oBusquedaSencilla_MostrarBusquedaAvanzada(iEntidad)
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region

#Region "Interface Implementations"


    ''' <summary>
    ''' Fulfils IResourceKeys by delegating; resource keys are set inside m_oMDI.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            m_oMDI.SetResourceKeys()
        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Public entry for placing a form in a tab; it calls AddTabForm, and because errors are caught
    ''' and shown here, the caller cannot tell whether the form was added.
    ''' </summary>
    Public Sub AddFormInTab(ByVal frm As WinForm)
        Try
            m_oMDI.AddTabForm(frm)

        Catch Excpt As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region

#Region " Windows Form Designer generated code "

#End Region

End Class
