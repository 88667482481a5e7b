' A dialog form that keeps no logic of its own. Each event handler forwards to a
' FormEntidadesObraOficialCode instance created in the constructor with a reference to the form,
' and wraps that call in the same error handling. A LogSavedException shows its own message, while
' any other exception is sent to the remote log and only the default error text is shown. The
' control-code object talks back by raising FormShow, which the form passes on through OnFormShow.
' Search results arrive from PanelBusquedaSencilla, and selected rows leave through the IBuscador
' event ElementosSelecionados.
Imports Gui
Imports Gui.Forms
Imports Generic
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.DataManager
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.Entidades.Documentos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.ServiceComponents.Utilities
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.TiposBasicos

Public Class FormEntidadesObraOficial
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider
    Implements IBuscador

#Region " Miembros de la Clase FormDocumentosReSincronizar "

    ''' <summary>
    ''' Starts at -1 until the IdExpediente setter assigns a value; the setter does no range check,
    ''' so any integer, including a negative one, is stored as given.
    ''' </summary>
    Private m_iIdExpediente As Integer = -1
    ''' <summary>
    ''' Starts as an empty string and is exposed only through the read-only ExpedienteCodigo
    ''' property.
    ''' </summary>
    Private m_sExpedienteCodigo As String = ""

#End Region

#Region " Eventos Públicos de la Clase FormDocumentosReSincronizar "

#End Region


#Region " Propiedades Públicas de la Clase FormDocumentosReSincronizar "

    ''' <summary>
    ''' Friend scope lets only code in the same assembly, such as the control-code object, read or
    ''' replace the stored id.
    ''' </summary>
    Friend Property IdExpediente() As Integer
        Get
            Return m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_iIdExpediente = Value
        End Set
    End Property

    Friend ReadOnly Property ExpedienteCodigo() As String
        Get
            Return m_sExpedienteCodigo
        End Get
    End Property

    ''' <summary>
    ''' Returns the group built by InitWXPContextMenu; the constructor always calls that method, so
    ''' after construction this is not Nothing.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Assigned once, in InitWXPContextMenu, during construction.
    ''' </summary>
    Friend m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

    ''' <summary>
    ''' Builds one menu with four items; each item is given a resource key rather than literal text,
    ''' and its handler is a local wrapper that adds error handling before calling the control-code
    ''' object.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup

        Dim oMenu As New Gui.Forms.WinXPContextMenu
        oMenu.ResourceKeyForText = "TextVacio"

        Dim oMenuItem As Gui.Forms.WinXPContextMenuItem
        ' The returned item is not used for the first three entries, because oMenuItem is
        ' overwritten by each later AddMenuItem call.
        oMenuItem = oMenu.AddMenuItem("TextIraOrganismo", AddressOf MenuIraEntidad)

        oMenuItem = oMenu.AddMenuItem("TextEliminar", AddressOf MenuEliminar)
        oMenuItem = oMenu.AddMenuItem("TextVerOcultarHistorial", AddressOf MenuVerOcultarHistorial)
        oMenuItem = oMenu.AddMenuItem("TextRefrescar", AddressOf Refrescar)
        ' At this point oMenuItem holds only the last item added, so the refresh entry is the only
        ' one that gets an icon.
        oMenuItem.ResourceKeyForPicture = "imgRefrescar"
        oMenuItem.PictureVisible = True

        m_WXPcontextMenu.AddContextMenu(oMenu)

    End Sub

#End Region

#Region " Eventos de la Clase FormDocumentosReSincronizar "

    Public Event ElementosSelecionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList) Implements IBuscador.ElementosSelecionados
#End Region

#Region " Constructor de la Clase FormDocumentosReSincronizar "

    ''' <summary>
    ''' The order matters: InitializeComponent must create buttonGuardar and buttonCancelar before
    ''' SetResourceKeys sets their keys. The control-code object is created last, so it receives a
    ''' fully built form, and assigning the WithEvents field is what connects its FormShow event to
    ''' this form.
    ''' </summary>
    Sub New()

        MyBase.New()

        InitializeComponent()
        SetResourceKeys()
        InitWXPContextMenu()
        ' Establecemos el Identificador de Instancia
        Me.FormId = "EntidadesObraOficial"
        Me.Text = Generic.Resources.ResourcesPool.GetString("TextEntidadesObraOficial")
        ' Creamos el Control Code
        m_oMeFormEntidadesObraOficialCode = New FormEntidadesObraOficialCode(Me)

    End Sub

#End Region

#Region " IResourceKeys "

    ''' <summary>
    ''' Only resource keys are assigned here; the texts are looked up from the resource pool by the
    ''' Gui library.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ResourceKeyForText = "TextEntidadesObraOficial"
        Me.buttonGuardar.ResourceKeyForText = "TextAceptar"
        Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
    End Sub

#End Region

#Region " ContextMenuPrincipal "

    ''' <summary>
    ''' Every handler in this class uses this same pattern: a LogSavedException shows its own
    ''' message, and any other exception is saved remotely before the generic error is shown, so no
    ''' exception leaves a UI event.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' sender and e are passed through unchanged, so the control-code object sees the menu
            ' item that raised the click.
            m_oMeFormEntidadesObraOficialCode.MenuRefrescar(sender, e)
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
        Catch objException As Exception
            ' Error no tratado: Salva el error en el log.
            LogClient.SaveErrorInRemoteLogFile(objException)
            ' The user sees only the default error text here; the exception details go to the
            ' remote log alone.
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region


#Region " MenuContextual "

    ''' <summary>
    ''' Handler for the first menu item, registered with the key TextIraOrganismo.
    ''' </summary>
    Private Sub MenuIraEntidad(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormEntidadesObraOficialCode.MenuIraEntidad(sender, e)
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
        Catch objException As Exception
            ' Error no tratado: Salva el error en el log.
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Handler for the TextEliminar item.
    ''' </summary>
    Private Sub MenuEliminar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormEntidadesObraOficialCode.MenuEliminar(sender, e)
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
        Catch objException As Exception
            ' Error no tratado: Salva el error en el log.
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Handler for the TextVerOcultarHistorial item.
    ''' </summary>
    Private Sub MenuVerOcultarHistorial(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormEntidadesObraOficialCode.MenuVerOcultarHistorial(sender, e)
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
        Catch objException As Exception
            ' Error no tratado: Salva el error en el log.
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region " Eventos de la Visualización: Load, Activated, Desactivated, Closing y FormShow "

    ''' <summary>
    ''' Load fires after the constructor has finished, so the control-code object it calls already
    ''' exists.
    ''' </summary>
    Private Sub FormEntidadesObraOficial_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormEntidadesObraOficialCode.FormEntidadesObraOficial_Load()
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
            ' Error no tratado: Salva el error en el log.
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Accepting delegates entirely to the control-code object, so nothing in this form closes it
    ''' or validates input directly.
    ''' </summary>
    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            m_oMeFormEntidadesObraOficialCode.buttonGuardar_Click()
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
            ' Error no tratado: Salva el error en el log.
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' VB identifiers are case-insensitive, so buttoncancelar_Click binds to the same
            ' member whatever its declared casing.
            m_oMeFormEntidadesObraOficialCode.buttoncancelar_Click()
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
            ' Error no tratado: Salva el error en el log.
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region " Eventos del Control-code "

    Friend WithEvents m_oMeFormEntidadesObraOficialCode As FormEntidadesObraOficialCode

    ''' <summary>
    ''' Raises this form's own FormShow through the base OnFormShow, so the frame and the child flag
    ''' requested by the control-code object reach whoever listens to the form.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormEntidadesObraOficialCode.FormShow
        ' Levanta el Evento FormShow.
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
            ' Error no tratado: Salva el error en el log.
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' This handler has no Handles clause, so it runs only if it is attached to the grid event with
    ''' AddHandler.
    ''' </summary>
    Private Sub GridEntidadesObraOficial_RowInserting(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Try
            m_oMeFormEntidadesObraOficialCode.Grid_RowInserting(sender, e)
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
            ' Error no tratado: Salva el error en el log.
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#Region "ChangeLanguage"
    ''' <summary>
    ''' The base class updates the resource-keyed controls first. The title is then read again
    ''' because the constructor set Me.Text directly, and that text would otherwise stay in the old
    ''' language.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.Text = Generic.Resources.ResourcesPool.GetString("TextEntidadesObraOficial")
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
        Catch objException As Exception
            ' Error no tratado: Salva el error en el log.
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' All six search arguments, including the filter and the ordering column and direction, are
    ''' forwarded unchanged so the control-code object can fill the grid.
    ''' </summary>
    Private Sub PanelBusquedaSencilla_ResultadosDisponibles(ByVal dTablaResultados As System.Data.DataTable, ByVal iCuentaResultados As Integer, ByVal dColumnasBasicas As System.Collections.ArrayList, ByVal sFiltro As String, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering) Handles PanelBusquedaSencilla.ResultadosDisponibles
        Try
            m_oMeFormEntidadesObraOficialCode.PanelBusquedaSencilla_ResultadosDisponibles(dTablaResultados, iCuentaResultados, dColumnasBasicas, sFiltro, iOrderingColumn, iOrderingDirection)
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
        Catch objException As Exception
            ' Error no tratado: Salva el error en el log.
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' iEntidad is forwarded as received; the advanced search itself is opened by the control-code
    ''' object.
    ''' </summary>
    Private Sub PanelBusquedaSencilla_MostrarBusquedaAvanzada(ByVal iEntidad As Integer) Handles PanelBusquedaSencilla.MostrarBusquedaAvanzada
        Try
            m_oMeFormEntidadesObraOficialCode.PanelBusquedaSencilla_MostrarBusquedaAvanzada(iEntidad)
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
        Catch objException As Exception
            ' Error no tratado: Salva el error en el log.
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' IBuscador entry point: it re-raises the selection as ElementosSelecionados. If no handler is
    ''' subscribed, RaiseEvent does nothing.
    ''' </summary>
    Friend Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As SolteVan.ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As System.Collections.ArrayList) Implements IBuscador.LevantarElementosSeleccionados
        Try
            ' Subscribers run synchronously inside this call, so an exception thrown by any of
            ' them is caught and reported by this form's handlers below.
            RaiseEvent ElementosSelecionados(iEntidadBuscada, DataRowsCollection)
        Catch objException As LogSavedException
            ' Error ya tratado. 
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, objException.Message)
        Catch objException As Exception
            ' Error no tratado: Salva el error en el log.
            LogClient.SaveErrorInRemoteLogFile(objException)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try

    End Sub

#End Region

End Class
