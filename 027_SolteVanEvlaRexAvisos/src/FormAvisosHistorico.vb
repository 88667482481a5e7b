' Windows form that lists a history of avisos in a grid and passes nearly all of its work to a
' FormAvisosHistoricoCode object, which it builds with a reference to itself. The constructor
' loads permissions, builds a context menu and sets resource keys. Menu items, load, language
' change, grid styling and refresh each forward one call to the code object. Each handler wraps
' that call the same way: a LogSavedException shows its own message, and any other exception is
' saved to the remote log and then shown with the default error text.
Option Explicit On 

Imports Generic
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Imports Gui.Forms

Public Class FormAvisosHistorico
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys
    Implements IContextMenuProvider

    ''' <summary>
    ''' Declared WithEvents so the FormShow handler further down can attach to it through a Handles
    ''' clause.
    ''' </summary>
    Friend WithEvents m_oMeFormAvisosHistoricoCode As FormAvisosHistoricoCode
    Private m_WXPcontextMenu As WinXPContextMenuGroup
    ' Boolean de permisos
    Private m_bPermisosAdministrador As Boolean

    Public Sub New()
        MyBase.New()

        ' Created first, before the designer controls, so every handler that forwards to the code
        ' object finds this field already set.
        Me.m_oMeFormAvisosHistoricoCode = New FormAvisosHistoricoCode(Me)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'Permisos
        CargarPermisos()

        ' Must run after CargarPermisos, because the menu reads m_bPermisosAdministrador; in the
        ' other order the flag would still be False and the admin-only item would never be added.
        InitWXPContextMenu()

        ' Runs after InitializeComponent because it assigns keys to labels that the designer
        ' creates.
        SetResourceKeys()

        FormId = "AvisosHistorico"

        ' Sets the caption straight away from the resource pool, while SetResourceKeys only
        ' records the key for later language changes.
        Me.Text = ResourcesPool.GetString("TextNombreFormularioAvisosHistorico")
    End Sub

#Region "Control de permisos"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Carga los permisos del formulario 
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Protected Overridable Sub CargarPermisos()

        ' If the permission check throws, the flag keeps its Boolean default of False, so an error
        ' means the user gets no admin-only menu item.
        Try
            ' With no permission set loaded for the user, the form treats them as not an
            ' administrator.
            If Not Seguridad.Permisos.PermisosUsuario Is Nothing Then
                m_bPermisosAdministrador = Seguridad.Permisos.PermisosUsuario.TienePermisosPara( _
                    SolteVan.EvlaRex.Seguridad.Permisos.Funcionalidades.AdministradorGlobal)
            Else
                m_bPermisosAdministrador = False
            End If
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region

#Region "Implementación de IContextMenuProvider"
    ''' <summary>
    ''' Returns the group built by InitWXPContextMenu; the constructor fills it, so it is set for
    ''' any caller once the form exists.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup

        ' The first group holds the two search actions and the aviso viewer.
        Dim oContextMenu As New WinXPContextMenu
        oContextMenu.ResourceKeyForText = "TextVacio"
        oContextMenu.AddMenuItem("TextRefrescarDelegacionTrabajo", AddressOf Me.BuscarDelegacion)
        ' The search over all entries, with no delegation filter, is offered only to users who
        ' hold the global administrator permission.
        If m_bPermisosAdministrador Then
            oContextMenu.AddMenuItem("TextRefrescarColegio", AddressOf Me.BuscarTortafen)
        End If
        oContextMenu.AddMenuItem("TextVerAviso", AddressOf Me.VerAviso)

        m_WXPcontextMenu.AddContextMenu(oContextMenu)

        ' The variable can be reused because the first menu has already been added to the group.
        oContextMenu = New WinXPContextMenu
        oContextMenu.ResourceKeyForText = "TextVacio"
        oContextMenu.AddMenuItem("TextEstadoAcuseRecibo", AddressOf Me.EstadoAcuseRecibo)
        oContextMenu.AddMenuItem("TextColumnMandarFactura", AddressOf Me.ReEnviar)

        m_WXPcontextMenu.AddContextMenu(oContextMenu)

    End Sub
#End Region

    ''' <summary>
    ''' Ties each designer label to a resource key, so that ChangeLanguage can retranslate it.
    ''' </summary>
    Private Overloads Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextNombreFormularioAvisosHistorico"

        Me.WinLabelFecha.ResourceKeyForText = "WebDesde"
        Me.WinLabelA.ResourceKeyForText = "TextHasta"
        Me.WinLabelCanal.ResourceKeyForText = "TextCanal"
        Me.WinLabelEntidad.ResourceKeyForText = "TextNifDestinatario"
        Me.WinLabelSerie.ResourceKeyForText = "TextSerie"
        Me.WinLabelUsuarioOrigen.ResourceKeyForText = "TextUsuarioOrigen"

    End Sub

    ''' <summary>
    ''' The code object does the load work, and the form only reports any errors.
    ''' </summary>
    Private Sub FormAvisosHistorico_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormAvisosHistoricoCode.FormAvisosHistorico_Load()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Searches with the code of the delegation stored in the user's current state.
    ''' </summary>
    Private Sub BuscarDelegacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormAvisosHistoricoCode.Buscar(EstadoDeUsuario.CodigoDelegacion)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub BuscarTortafen(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Passes -1 instead of a delegation code. Only the admin-only menu item reaches this
            ' method.
            m_oMeFormAvisosHistoricoCode.Buscar(-1)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub VerAviso(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormAvisosHistoricoCode.VerAviso()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base form retranslates its own keyed controls first, and then the code object updates
    ''' whatever it manages itself.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_oMeFormAvisosHistoricoCode.ChangeLanguage()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the code object's FormShow event on through OnFormShow, so a form the code object
    ''' opens is shown the same way as forms opened elsewhere.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormAvisosHistoricoCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The grid raises this event while it draws cells, and the code object decides how each cell
    ''' looks.
    ''' </summary>
    Private Overloads Sub WinDataGridAvisosHistorico_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles WinDataGridAvisosHistorico.PrepareViewStyleInfo
        Try
            m_oMeFormAvisosHistoricoCode.WinDataGridAvisosHistorico_PrepareViewStyleInfo(sender, e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' A refresh does the same search as the delegation menu item. The Finally block puts the
    ''' cursor back however the search ends.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Me.BuscarDelegacion(sender, e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Shows a wait cursor while the code object checks the acknowledgement status, and restores it
    ''' in Finally.
    ''' </summary>
    Private Sub EstadoAcuseRecibo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            m_oMeFormAvisosHistoricoCode.EstadoAcuseRecibo()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Same cursor handling as EstadoAcuseRecibo, around the code object's resend action.
    ''' </summary>
    Private Sub ReEnviar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            m_oMeFormAvisosHistoricoCode.ReEnviar()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

End Class
