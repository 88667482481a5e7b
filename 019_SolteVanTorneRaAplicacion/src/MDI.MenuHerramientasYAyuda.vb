' Menu, toolbar and window event handlers of the main MDI form, covering the Tools, Administration
' and Help menus plus tab and search-panel events. Nearly all of them forward to a method of the
' same name on m_oMDI and wrap the call in a shared error policy. A LogSavedException is shown to
' the user with its message. Any other exception is first written to the remote log and then
' reported as a generic error. The About handler builds its splash window here and keeps it in the
' FormSplashAcercaDe field, which the close handlers later close and dispose.
Option Strict On
Option Explicit On
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Databases
Imports Generic.Security
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.TorneRa.Seguridad
Imports System.Windows.Forms
Imports Syncfusion.Windows.Forms.Tools
Imports Syncfusion.Windows.Forms
Imports Gui

Partial Public Class MDI
    Inherits WinForm
    Implements IResourceKeys

#Region "Funciones de las opciones del menú"

#Region "Herramientas"

    ''' <summary>
    ''' The work happens in m_oMDI. A LogSavedException already carries a displayable message, so it
    ''' is shown as is. Any other exception goes to the remote log once before the generic error
    ''' appears. Nothing propagates out of the click handler.
    ''' </summary>
    Private Sub MenuHerramientasCompruebaNuevaVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientasCompruebaNuevaVersion.Click
        Try
            m_oMDI.MenuHerramientasCompruebaNuevaVersion_Click()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuHerramientasAltaAutorizado_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientasAltaAutorizado.Click
        Try
            m_oMDI.MenuHerramientasAltaAutorizado_Click()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Declared Friend rather than Private, so other code in the assembly can call it directly.
    ''' Unlike the other tool handlers, it passes sender and e through to m_oMDI.
    ''' </summary>
    Friend Sub MenuHerramientasCambiarIdioma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientasCambiarIdioma.Click
        Try
            m_oMDI.MenuHerramientasCambiarIdioma_Click(sender, e)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Both catch branches show the default error with an empty detail string, so a message carried
    ''' by a LogSavedException is not displayed by this handler.
    ''' </summary>
    Private Sub MenuHerramientasRenuevaCertificadoClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientasRenuevaCertificado.Click
        Try
            m_oMDI.MenuHerramientasRenovarCertificado_Click()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same empty-detail pattern as the certificate handler.
    ''' </summary>
    Private Sub MenuHerramientasRotarPdfs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientasRotarPdfs.Click
        Try
            m_oMDI.MenuHerramientasRotarPdfs_Click()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try

    End Sub

#End Region

#Region "Administración"

    ''' <summary>
    ''' Unlike its neighbours, this handler shows nothing and rethrows, leaving display to whatever
    ''' invoked the event.
    ''' </summary>
    Private Sub MenuAdministracionAutenticacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAdministracionAutenticacion.Click
        Try
            m_oMDI.MenuAdministracionAutenticacion_Click()
        Catch ex As LogSavedException
            ' Already logged, so it is passed on unchanged.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' The error is logged here first and then replaced by a LogSavedException, the type
            ' that the other handlers in this class display without logging again.
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Restores the display-and-continue pattern used by the Tools handlers.
    ''' </summary>
    Private Sub MenuAdministracionPermisos_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAdministracionPermisos.Click
        Try
            m_oMDI.MenuAdministracionPermisos_Click()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuAdministracionArqAutorizados_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAdministracionArqAutorizados.Click
        Try
            m_oMDI.MenuAdministracionArqAutorizados_Click()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuAdministracionCertificados_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAdministracionCertificados.Click
        Try
            m_oMDI.MenuAdministracionCertificados_Click()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuAdministracionAvisosHistorico_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuAdministracionAvisosHistorico.Click
        Try
            m_oMDI.MenuAdministracionAvisosHistorico_Click()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Ayuda"

    ''' <summary>
    ''' Like the authentication handler, this one rethrows instead of showing an error. Its log
    ''' entry also records sender and e as strings.
    ''' </summary>
    Private Sub MenuAyudaContenidos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAyudaContenidos.Click
        Try
            m_oMDI.MenuAyudaContenidos_Click()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, e.ToString)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same rethrow policy and extra log context as the contents handler.
    ''' </summary>
    Private Sub MenuAyudaFAQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAyudaFAQ.Click
        Try
            m_oMDI.MenuAyudaFAQ_Click()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, e.ToString)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same rethrow policy and extra log context as the other help-content handlers.
    ''' </summary>
    Private Sub MenuAyudaOnline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAyudaOnline.Click
        Try
            m_oMDI.MenuAyudaOnline_Click()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, sender.ToString, e.ToString)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds the About splash locally instead of delegating to m_oMDI. It reads a version label
    ''' from an XML file named in the application settings. The window closes on a click or a key
    ''' press on it.
    ''' </summary>
    Private Sub MenuAyudaMenuAyudaAcercaDe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAyudaAcercaDe.Click
        Dim dsDataset As DataSet
        Try
            Dim sVersion As String
            ' If the setting is absent, Get returns Nothing, and File.Exists(Nothing) is False, so
            ' the code falls back to the fixed label below.
            Dim sFichXMLVersion As String = System.Configuration.ConfigurationSettings.AppSettings.Get("ConfigXmlVersionActual")
            Dim sXMLContent As String = ""

            sVersion = ""
            If IO.File.Exists(sFichXMLVersion) Then
                ' The whole file is read into a string and parsed into a DataSet, so the file must
                ' hold XML that the DataSet reader accepts.
                dsDataset = Generic.ServiceComponents.XmlUtils.GetDataSetFromXmlString(Generic.ServiceComponents.IOUtils.sStringFromFile(sFichXMLVersion))
                ' Reads the Nombre column of the first row only. If the table is missing or has no
                ' rows, the lookup throws. That exception is logged by the generic catch, an error
                ' is shown, and no window opens.
                sVersion = CType(dsDataset.Tables("TorneRa_VersionActual").Rows(0).Item("Nombre"), String)
            Else
                ' The fixed label used when the version file is not found.
                sVersion = "v1.02"
            End If

            ' Each call creates a new splash and overwrites the field, so CerrarAcercaDe acts on
            ' the most recently opened one.
            FormSplashAcercaDe = New Generic.UtilityForms.FormSplash
            FormSplashAcercaDe.StatusText = sVersion & " © " & Now.Year & " Colegio Ejemplo & Desarrollos Ficticios "
            FormSplashAcercaDe.Icon = Me.Icon
            FormSplashAcercaDe.Show()
            ' The window is shown first. Its background and size are then set from the splash
            ' bitmap, so the window ends up exactly as large as the image.
            FormSplashAcercaDe.BackgroundImage = CType(Generic.Resources.ResourcesPool.GetBitmap("imgSplashTorneRa"), System.Drawing.Image)
            FormSplashAcercaDe.Size = FormSplashAcercaDe.BackgroundImage.Size
            FormSplashAcercaDe.Text = Me.Text
            ' This resource string is the title that remains, because it overwrites the form text
            ' assigned on the previous line.
            FormSplashAcercaDe.Text = Generic.Resources.ResourcesPool.GetString("TextAcercaDeTorneRa")

            ' The handlers are attached after Show. Both lead to the same close routine, so a
            ' click or a key press dismisses the splash.
            AddHandler FormSplashAcercaDe.Click, AddressOf CerrarAcercaDeClick
            AddHandler FormSplashAcercaDe.KeyPress, AddressOf CerrarAcercaDeKeyPress

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Click path into CerrarAcercaDe. It keeps its own catch, since it runs as an independent
    ''' event.
    ''' </summary>
    Private Sub CerrarAcercaDeClick(ByVal sender As Object, ByVal ev As EventArgs)
        Try
            CerrarAcercaDe()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Key path into CerrarAcercaDe. Any key closes the splash.
    ''' </summary>
    Private Sub CerrarAcercaDeKeyPress(ByVal sender As Object, ByVal ev As KeyPressEventArgs)
        Try
            CerrarAcercaDe()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Closes and then disposes the instance held in FormSplashAcercaDe. The field is not cleared,
    ''' so it keeps a reference to the disposed window until the next About call replaces it.
    ''' </summary>
    Private Sub CerrarAcercaDe()
        Try
            FormSplashAcercaDe.Close()
            FormSplashAcercaDe.Dispose()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#End Region

#Region "Otras cosillas..."

    Private Sub IniciaPanelBusqueda()
        Try
            ' oBusquedaSencilla has a Handles clause below, so it is a WithEvents field. Assigning
            ' it here is what connects its Cierrame event to oBusquedaSencilla_CloseMe.
            oBusquedaSencilla = New PanelBusquedaSencilla
            panelBusqueda.Controls.Add(oBusquedaSencilla)
            ' Docking after the panel is added makes the search panel fill panelBusqueda and
            ' resize with it.
            oBusquedaSencilla.Dock = DockStyle.Fill
            ' A style is applied only when the shared style object has been set. Otherwise the
            ' panel keeps its default look.
            If SolteVan.EvlaRex.Constantes.oEstilo IsNot Nothing Then oBusquedaSencilla.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Delegates toolbar setup to m_oMDI. Failures are shown with an empty detail string, and the
    ''' form carries on.
    ''' </summary>
    Private Sub IniciaBarraDeHerramientas()
        Try
            m_oMDI.IniciaBarraDeHerramientas()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub IniciaPanelesDecorativos()
        Try
            ' Places both panels 2 pixels above the bottom of the tab strip so that they overlap
            ' its lower edge. For example, a toolbar of 25 and a tab panel of 22 give a Top of 25
            ' + 22 - 2 = 45.
            panelOcultarLineas1.Top = toolBarMenu.Height + _
                    panelpestanias.Height - 2
            panelOcultarLineas3.Top = toolBarMenu.Height + _
                    panelpestanias.Height - 2
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' This IResourceKeys member is the public entry for refreshing text resources. The actual key
    ''' assignment happens in m_oMDI.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            m_oMDI.SetResourceKeys()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Public entry through which other forms are opened as tabs. It maps to m_oMDI.AddTabForm.
    ''' Errors are shown here and not returned to the caller.
    ''' </summary>
    Public Sub AddFormInTab(ByVal frm As WinForm)
        Try
            m_oMDI.AddTabForm(frm)

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Funcion que se encarga de cargar el Idioma 
    ''' previamente seleccionado por el Usuario
    ''' </summary>
    Private Sub CargarIdioma(ByVal iLanguage As LanguagesClass.Languages) Implements IResourceKeys.CargarIdioma
        ' The method is Private, but it is still reachable through the IResourceKeys interface.
        ' The selected language value is passed unchanged to m_oMDI.
        Try
            m_oMDI.CargarIdioma(iLanguage)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region

#Region "Eventos de la ventana MDI"

    ''' <summary>
    ''' Form initialisation is delegated to m_oMDI. A failure shows the generic error, and the form
    ''' still finishes loading.
    ''' </summary>
    Private Sub MDI_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMDI.MDI_Load()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the close-all button by asking m_oMDI to close every open tab.
    ''' </summary>
    Private Sub CerrarTodasLasPestanias(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCerrarTodo.Click
        Try
            m_oMDI.CerrarTodasPestanias()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the search panel raises Cierrame. The wiring comes from the WithEvents assignment
    ''' in IniciaPanelBusqueda.
    ''' </summary>
    Private Sub oBusquedaSencilla_CloseMe() Handles oBusquedaSencilla.Cierrame
        Try
            m_oMDI.oBusquedaSencilla_CloseMe()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub tabCtlPestanias_BeforeVisibleFormChanged(ByVal visibleForm As WinForm) Handles tabctlpestanias.BeforeVisibleFormChanged
        Try
            ' The tab control is made visible before m_oMDI handles the change. If that call then
            ' fails, the control stays shown.
            tabctlpestanias.Show()
            m_oMDI.tabCtlPestanias_BeforeVisibleFormChanged(visibleForm)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

    Private Sub tabCtlPestanias_AfterVisibleFormChanged(ByVal visibleForm As WinForm) Handles tabctlpestanias.AfterVisibleFormChanged
        Try
            ' Runs after the visible form has switched. It receives the same visibleForm argument
            ' as the "before" handler.
            m_oMDI.tabCtlPestanias_AfterVisibleFormChanged(visibleForm)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region

End Class
