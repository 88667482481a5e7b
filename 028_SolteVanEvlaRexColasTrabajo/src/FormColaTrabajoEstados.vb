' Defines the window that shows the work queue of documents by state. It is a thin view layer:
' every user action, grid paint and lifecycle event is passed on to a FormColaTrabajoEstadosCode
' instance, which holds the logic and is created with a reference back to this form. Each handler
' uses the same two-level catch: a LogSavedException only has its message shown, because it has
' already been logged, while any other exception is first written to the remote log and then
' reported with the generic error text. The code object can ask the form to display another form
' by raising FormShow.
Imports System.ComponentModel
Imports System.Text
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Seguridad.Facade
Imports SolteVan.ComponentesDeServidor.GestionEconomica.Facade
Imports SolteVan.EvlaRex.GestionEconomica.Facades.FacadeGestionEconomica
Imports SolteVan.EvlaRex.Seguridad.FacadeSeguridadTORTAFEN

Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports SolteVan.ComponentesDeServidor.Workflow.Constantes

Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Entidades

Imports System.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class FormColaTrabajoEstados
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    'se define el menu contextual
    Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

    ''' <summary>
    ''' Declared WithEvents so that the FormShow handler further down is wired as soon as the
    ''' constructor assigns this field.
    ''' </summary>
    Friend WithEvents m_oMeFormColaTrabajoEstadosCode As FormColaTrabajoEstadosCode
    Friend m_iEstado As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento

    ''' <summary>
    ''' Returns Nothing until InitWXPContextMenu has run, which the constructor does, so callers get
    ''' the menu group only after construction.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return Me.m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Inicialitza el context menu
    ''' </summary>
    Private Sub InitWXPContextMenu()
        ' Builds one group holding a single menu with three items: go to document, refresh, and
        ' refresh by delegation. The captions are resource keys, not literal text.
        Me.m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
        'Context menu de entrada
        Dim entContextMenu As New Gui.Forms.WinXPContextMenu

        'se define el propio menu
        Dim oWinXpMenuItem As Gui.Forms.WinXPContextMenuItem

        ' AddMenuItem returns the new item, so the same variable is reused to set each item's
        ' picture right after it is added.
        oWinXpMenuItem = entContextMenu.AddMenuItem("TextIrADocumento", AddressOf IrADocumento)

        oWinXpMenuItem.ResourceKeyForPicture = "imgPequeDocumento"
        oWinXpMenuItem.PictureVisible = True

        ' Uses the Private Refrescar overload, because its (sender, e) signature matches the
        ' delegate the menu expects. The parameterless overload would not bind here.
        oWinXpMenuItem = entContextMenu.AddMenuItem("TextColegio", AddressOf Refrescar)
        oWinXpMenuItem.ResourceKeyForPicture = "imgRefrescar"
        oWinXpMenuItem.PictureVisible = True

        'Boton de refrescar por Delegacion
        oWinXpMenuItem = entContextMenu.AddMenuItem("TextColumnDelegacion", AddressOf RefrescarDelegacion)
        ' Both refresh items use the same image. Only their caption keys and target handlers
        ' differ.
        oWinXpMenuItem.ResourceKeyForPicture = "imgRefrescar"
        oWinXpMenuItem.PictureVisible = True

        m_WXPcontextMenu.AddContextMenu(entContextMenu)

    End Sub

    ''' <summary>
    ''' The order of steps matters. The code object must exist before InitializeComponent so that
    ''' the FormShow event is hooked early. Resource keys are assigned after InitializeComponent
    ''' because the labels they target are only created there.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        Me.m_oMeFormColaTrabajoEstadosCode = New FormColaTrabajoEstadosCode(Me)

        InitializeComponent()

        'Añadimos las claves al pool de recursos
        Me.SetResourceKeys()

        Me.InitWXPContextMenu()

        Me.FormId = "Estados"
        ' The caption is read once here. SetResourceKeys also binds the same key to
        ' ResourceKeyForText, so the resource framework can refresh it later.
        Me.Text = ResourcesPool.GetString("TextEstados")
        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Implementación de la interfaz IResourceKeys"

    ''' <summary>
    ''' Binds the form and its labels to resource keys instead of fixed text, so their captions come
    ''' from ResourcesPool.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        Me.ResourceKeyForText = "TextEstados"
        Me.labelEstadoDocumentoInsertar.ResourceKeyForText = "TextEstado"
        Me.LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        Me.LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        Me.Labelnumeroregistros.ResourceKeyForText = "WebNumeroRegistrosEncontrados"

    End Sub

#End Region

#Region " Event Handlers"

    Private Sub IrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The menu callback has no context of its own. Which document to open is decided
            ' inside the code object.
            Me.m_oMeFormColaTrabajoEstadosCode.IraDocumento()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Parameterless overload available to derived forms and to code in the same assembly. It does
    ''' the same refresh as the menu handler.
    ''' </summary>
    Protected Friend Overridable Sub Refrescar()
        Try
            Me.m_oMeFormColaTrabajoEstadosCode.Refrescar()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Friend Overridable Sub RefrescarDelegacion(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Delegation refresh calls RefrescarDel, a separate method on the code object from the
            ' plain Refrescar.
            Me.m_oMeFormColaTrabajoEstadosCode.RefrescarDel()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub Refrescar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.m_oMeFormColaTrabajoEstadosCode.Refrescar()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub FormColaTrabajoEstados_Load(ByVal sender As Object, ByVal e As EventArgs) _
        Handles MyBase.Load
        Try
            ' All initial loading happens in the code object when the Load event fires, after the
            ' constructor has finished.
            Me.m_oMeFormColaTrabajoEstadosCode.FormColaTrabajoEstados_Load()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' The grid raises this event for each cell as it paints, so the code object decides the style
    ''' cell by cell. Any exception shows a message during painting.
    ''' </summary>
    Private Sub GridColaSellado_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) _
        Handles GridColaSellado.PrepareViewStyleInfo
        Try
            Me.m_oMeFormColaTrabajoEstadosCode.GridColaSellado_PrepareViewStyleInfo(e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' metodo
    ''' </summary>
    ''' <param name="e">Instancia del objeto que contine los datos del evento</param>
    ''' -----------------------------------------------------------------------------
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' The code object releases its references before the base OnClosing raises the Closing
        ' event. If that cleanup throws, the base call is skipped, but e.Cancel is left unchanged.
        Try
            'borramos las referencias
            Me.m_oMeFormColaTrabajoEstadosCode.FormColaTrabajoEstados_Closed()
            MyBase.OnClosing(e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gestiona el evento FormShow de los formularios de la aplicacion
    ''' </summary>
    ''' <param name="frm">Formulario que lanza el evento</param>
    ''' <param name="bTieneHijos">Indica si el formulario posee formularios hijos</param>
    ''' -----------------------------------------------------------------------------
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) _
        Handles m_oMeFormColaTrabajoEstadosCode.FormShow

        Try
            ' Forwards the code object's request to the inherited OnFormShow, which receives the
            ' form to show and whether it has child forms.
            Me.OnFormShow(frm, bTieneHijos)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
