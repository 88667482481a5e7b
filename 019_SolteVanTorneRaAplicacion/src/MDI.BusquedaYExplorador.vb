' Routes the main window's menu, toolbar, search, explorer and closing events to m_oMDI, keeping
' almost no logic in the form itself. Each handler uses the same wrapper: it forwards the call,
' shows only the default error for a LogSavedException, and sends any other exception to the
' remote log before showing the same default error. The tree, explorer and panel handlers check
' the shared flag m_bSincronizando and do nothing while it is set. Me.Tag acts as a second shared
' flag: it is set to "Close" in MDI_Closed so that the tab control's ZeroTabsLeft event stops
' calling into m_oMDI once the window has closed.
Imports SolteVan.TorneRa
Imports Syncfusion.Collections.DynamicArrayList
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports System.Windows.Forms
Imports SolteVan.TorneRa.Aplicacion.MDICode
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.EvlaRex
Imports Syncfusion.Windows.Forms
Imports Generic.Resources
Imports SolteVan.TorneRa.ColasTrabajo


Partial Public Class MDI
    Inherits WinForm
    Implements IResourceKeys

#Region "Conmutadores de aplicación"

#End Region '******************************************************************************************************************************

#Region "Eventos de formulario"

    ''' <summary>Realiza la descarga forzada del programa si es necesario
    ''' </summary>
    Private Sub tabCtlPestanias_ZeroTabsLeft(ByVal sender As Object) Handles tabctlpestanias.ZeroTabsLeft
        ' ZeroTabsLeft can still fire while the tab control is torn down after Closed has run, so
        ' the Tag check skips m_oMDI in that case; while Tag is still unset, the comparison is
        ' False and the call goes through.
        Try
            If Not (Me.Tag = "Close") Then m_oMDI.tabCtlPestanias_ZeroTabsLeft()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>Este evento se ha producido desde la búsqueda sencilla que ha lanzado un mensaje por no haber resultados
    ''' y, para facilitarle la tarea al usuario, de forma automática hemos pasado a la búsqueda avanzada de la entidad
    ''' que lanzó el mensaje con los parámetros de búsqueda que ha rellenado anteriormente
    ''' </summary>
    ''' <param name="iEntidad">Id de la entidad que se debe buscar</param>
    Private Sub oBusquedaSencilla_MostrarBusquedaAvanzada(ByVal iEntidad As Integer) Handles oBusquedaSencilla.MostrarBusquedaAvanzada
        ' The entity id from the simple search is passed to m_oMDI unchanged, which then opens the
        ' advanced search for that entity.
        Try
            m_oMDI.oBusquedaSencilla_MostrarBusquedaAvanzada(iEntidad)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Control de la barra de herramientas"

    '************************************************************************************************************************************
    '                                                   CONTROL DE LA BARRA DE HERRAMIENTAS
    '************************************************************************************************************************************

#End Region

#Region "Control del menu herramientas"

    '************************************************************************************************************************************
    '                                                   CONTROL DEL MENÚ HERRAMIENTAS
    '************************************************************************************************************************************

#End Region

#Region "Control Menu Ventana"

#End Region

#Region "Búsquedas - Conexiones"

    '########################################################################################################################################
    '
    '
    '                                                  Búsquedas - Conexiones
    '
    '
    '########################################################################################################################################

#End Region

#Region "Eventos creados a partir del objeto busqueda en la MDI"

    '########################################################################################################################################

    '                                                 Eventos creados a partir del objeto busqueda          
    '
    '########################################################################################################################################

#Region "Control de Búsquedas"

    '////////////////////////////////////////////////////////////////////////////////////////////
    '                           Control de Búsquedas
    '////////////////////////////////////////////////////////////////////////////////////////////

#End Region '---------------------------------------------------------------
#Region "Métodos del grupo de búsquedas avanzadas"

    ''' <summary>
    ''' The entity type and the selected rows come straight from the advanced-search manager; the
    ''' form forwards them without reading or copying the list.
    ''' </summary>
    Private Sub oGestorBusquedaAvanzada_DataSelected(ByVal iEntidad As TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Handles oGestorBusquedaAvanzada.DataSelected
        Try
            m_oMDI.oGestorBusquedaAvanzada_DataSelected(iEntidad, DataRowsCollection)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The advanced-search manager hands over a form it has already built, and AddTabForm places it
    ''' as a tab in this window rather than showing it as a separate window.
    ''' </summary>
    Private Sub oGestorBusquedaAvanzada_FormShow(ByVal form As WinForm) Handles oGestorBusquedaAvanzada.FormShow
        Try
            m_oMDI.AddTabForm(form)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Tag is set first so that any ZeroTabsLeft event raised later during shutdown skips m_oMDI.
    ''' </summary>
    Private Sub MDI_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            Me.Tag = "Close"
            ' GetProcessesByName returns every process with this name, including the current
            ' one; this loop ends only the process that is running it. Renaming the
            ' executable stops it from finding any instance.
            Dim appInstances() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("SolteVan.TorneRa.Aplicacion")
            ' For example, with three processes of that name running, the loop compares all three
            ' Ids and calls Kill only on the one whose Id matches this process.
            Dim i As Integer
            For i = 0 To appInstances.GetLength(0) - 1
                Try
                    ' The empty inner Catch lets the loop move on to the next instance if reading
                    ' one entry's Id or killing it throws.
                    If appInstances(i).Id = System.Diagnostics.Process.GetCurrentProcess().Id Then appInstances(i).Kill()
                Catch exx As Exception

                End Try
            Next
        Catch ex As LogSavedException

        Catch exc As Exception
            ' No message box is shown here, unlike the other handlers: a LogSavedException is
            ' ignored, and other errors are only written to the remote log, because the window is
            ' already closed.
            LogClient.SaveErrorInRemoteLogFile(exc)
        End Try
    End Sub

    ''' <summary>
    ''' The base class runs first, so it and any Closing subscribers act before m_oMDI.OnClosing; e
    ''' is not passed to m_oMDI.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            MyBase.OnClosing(e)
            m_oMDI.OnClosing()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Realiza un backup del Arquitecto
    ''' </summary>
    Private Sub MenuHerramientasBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientasBackup.Click
        ' The backup runs entirely inside m_oMDI.MenuBackup; this handler only supplies the error
        ' handling.
        Try
            m_oMDI.MenuBackup()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Restaura un backup del Arquitecto
    ''' </summary>
    Private Sub MenuHerramientasRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientasRestore.Click
        ' The restore runs entirely inside m_oMDI.MenuRestore; failures are reported with the
        ' generic message only.
        Try
            m_oMDI.MenuRestore()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>Abre el cuadro de diálogo de valores de usuario</summary>
    Private Sub MenuHerramientasValoresUsuario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHerramientasValoresUsuario.Click
        ' The user-values dialog is opened by m_oMDI; this handler only adds the standard error
        ' handling.
        Try
            m_oMDI.MenuHerramientasValoresUsuario()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' All six search results are forwarded in the same order: the table, the count, the basic
    ''' columns, the filter text and the column and direction used for ordering.
    ''' </summary>
    Private Sub oBusquedaSencilla_ResultadosDisponibles1(ByVal dTablaResultados As DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering) Handles oBusquedaSencilla.ResultadosDisponibles
        Try
            m_oMDI.oBusquedaSencilla_ResultadosDisponibles(dTablaResultados, iCuentaResultados, dColumnasBasicas, sFiltro, iOrderingColumn, iOrderingDirection)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Control de la apariencia en lenguaje de la aplicación"

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            ' The language is applied first, and the window menu is then rebuilt from m_oMDI, so
            ' the rebuilt menu comes after the new resources are in place.
            m_oMDI.ChangeLanguage(oMultiLanguage)
            m_oMDI.GenerarMenuVentana()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The sender and the event arguments are passed on unchanged to m_oMDI.WebTORTAFEN.
    ''' </summary>
    Private Sub MenuWebTORTAFEN_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuWebTORTAFEN.Click
        Try
            m_oMDI.WebTORTAFEN(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The clicked button and its index are forwarded as they are, so m_oMDI decides which action
    ''' each index runs.
    ''' </summary>
    Private Sub toolbarMenu_ButtonClick(ByVal sender As Gui.Forms.WinToolbarButton, ByVal iButtonIndex As Integer, ByVal ev As System.EventArgs) Handles toolBarMenu.ButtonClick
        Try
            m_oMDI.toolBarMenu_ButtonClick(sender, iButtonIndex, ev)
        Catch exBiz As Generic.ServiceComponents.BusinessException
            WinMsgForm.ShowError(exBiz.MessageForUser)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Handle events from Synchronization Util"

    ''' <summary>
    ''' This is public so that code outside the form can report synchronization progress and
    ''' failures; the three exception parameters are passed to m_oMDI as they are and are not raised
    ''' here.
    ''' </summary>
    Public Sub NotificaSincronizacion(ByVal iIdEntidad As Integer, ByVal sTextoSplash As String, ByVal sTextoNotificacion As String, ByVal LogSavedExc As LogSavedException, _
                                      ByVal Excep As Exception, ByVal biz As Generic.ServiceComponents.BusinessException)
        Try
            m_oMDI.NotificaSincronizacion(iIdEntidad, sTextoSplash, sTextoNotificacion, LogSavedExc, Excep, biz)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' A click made while m_bSincronizando is True is silently ignored: no toggle and no message.
    ''' </summary>
    Private Sub MenuVerOcultarExplorador(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuVerExplorardorExpedientes.Click
        Try
            If (Not m_bSincronizando) Then
                m_oMDI.MenuVerOcultarExplorador()
            End If
        Catch ex As LogSavedException
            ' This handler shows ex.Message after the generic error text, as the toolbar handler
            ' does.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This method has no Handles clause; in the code shown it is reached only from
    ''' ButtonShowPanelExpFlotante_Click, which checks the same flag.
    ''' </summary>
    Private Sub MenuVerExploradorExpedientesFlotante(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (Not m_bSincronizando) Then
                m_oMDI.MenuVerExploradorExpedientesFlotante()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Redimensionado del tamaño del ExplorEx"

    ''' <summary>
    ''' The explorer size is set from the screen resolution only while its panel width is still 0;
    ''' once the width is non-zero, a resize leaves the explorer as it is.
    ''' </summary>
    Private Sub MDI_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Try
            ' Resize events that come while m_oMDI is still Nothing are ignored rather than
            ' throwing a NullReferenceException.
            If m_oMDI IsNot Nothing Then
                If Me.WinPanelExplorador.Width = 0 Then
                    m_oMDI.InicializarTamañoExploradorSegunResolucion()
                Else

                End If
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Este método se lanza cuando se produce el click en el botón "accion cerrar explorador"
    ''' del componente ucExploradorExpedientes.
    ''' </summary>
    ''' <remarks>En desuso. Queda incorporado el método, por si fuera necesario utilizarlo en un futuro</remarks>
    Private Sub ButtonClosePanelExp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Este método se lanza cuando se produce el click en el botón "accion mostrar explorador flotante"
    ''' del componente ucExploradorExpedientes.
    ''' </summary>
    Private Sub ButtonShowPanelExpFlotante_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' m_bSincronizando is tested here and again inside
            ' MenuVerExploradorExpedientesFlotante, so the flag blocks the action whichever of the
            ' two runs.
            If (Not m_bSincronizando) Then Me.MenuVerExploradorExpedientesFlotante(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Eventos binding de los treeviews del explorador de expedientes ExplorEx"

    ''' <summary>
    ''' Double-clicking the case tree runs the same go-to action as pressing a key in it, unless a
    ''' synchronization is in progress.
    ''' </summary>
    Private Sub UcExploradorExpedientesTreeView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcExploradorExpedientes1.TreeViewDoubleClick
        Try
            If (Not m_bSincronizando) Then m_oMDI.TreeWiewIrA_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking the document tree uses TreeWiewDocsIrA_Click, not the case-tree action.
    ''' </summary>
    Private Sub UcExploradorExpedientesTreeViewDocs_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcExploradorExpedientes1.TreeViewDocsDoubleClick
        Try
            If (Not m_bSincronizando) Then m_oMDI.TreeWiewDocsIrA_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' e is not read, so every key press that reaches this event runs the go-to action, not only
    ''' Enter.
    ''' </summary>
    Private Sub UcExploradorExpedientesTreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UcExploradorExpedientes1.TreeViewKeyDown
        Try
            If (Not m_bSincronizando) Then m_oMDI.TreeWiewIrA_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' As with the case tree, e is ignored here, so any key runs the document go-to action.
    ''' </summary>
    Private Sub UcExploradorExpedientesTreeViewDocs_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UcExploradorExpedientes1.TreeViewDocsKeyDown
        Try
            If (Not m_bSincronizando) Then m_oMDI.TreeWiewDocsIrA_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region "Cell Dropdown button control"

    ''' <summary>
    ''' The close image on the explorer uses the same toggle as the View menu item, so both paths
    ''' keep the explorer in the same state.
    ''' </summary>
    Private Sub UcExploradorExpedientes1_CerrarClick() Handles UcExploradorExpedientes1.ButtonImagenCerrarClick
        Try
            If (Not m_bSincronizando) Then m_oMDI.MenuVerOcultarExplorador()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The dock/undock image calls m_oMDI directly and does not go through
    ''' MenuVerExploradorExpedientesFlotante, but it checks the same flag.
    ''' </summary>
    Private Sub UcExploradorExpedientes1_MostrarExpFlotanteClick() Handles UcExploradorExpedientes1.ButtonImagenDesacoplaAcoplaExploradorClick
        Try
            If (Not m_bSincronizando) Then m_oMDI.MenuVerExploradorExpedientesFlotante()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#End Region

#End Region '#############################################################################################################################
#Region "Hooks to web pages"

#End Region '#############################################################################################################################
#Region "Control de Colas de trabajo"

#End Region 'Control de Colas de trabajo, 'As a Windows form
#Region "Control de Notificaciones"

#End Region 'Control de notificaciones
End Class
