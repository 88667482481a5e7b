' Users-management form that builds a context menu and reacts to list-view events, but hands all
' real work to the m_oMeFormGestionUsuariosCode helper, which is created with the form and given a
' reference to it. Every menu action and event handler wraps its delegated call in the same
' handling: a LogSavedException shows its own message, and any other exception is first saved to
' the remote log and then reported with the default error text. The m_bYaFormLoad flag makes
' language changes reach the helper only after its load step has finished. The form also re-raises
' AltaPersona and ElementosSelecionados so outer code can react to user creation and search
' results.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Timer
Imports Syncfusion.Grid
Imports Syncfusion.Shared

Imports Gui.Forms
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.Log
Imports Generic.UtilityForms

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Public Class FormGestionUsuarios
  Inherits Gui.Forms.WinForm
  Implements Generic.Resources.IResourceKeys
  Implements Gui.Forms.IContextMenuProvider
  Implements IBuscador

#Region " Atributos "

  ''' <summary>
  ''' Field initializers run after MyBase.New and before the rest of the constructor, so the helper
  ''' receives the form before InitializeComponent has created its controls.
  ''' </summary>
  Private m_oMeFormGestionUsuariosCode As FormGestionUsuariosCode = New FormGestionUsuariosCode(Me)

  ''' <summary>
  ''' Raised only from LevantarElementosSeleccionados, which passes both arguments through
  ''' unchanged.
  ''' </summary>
  Public Event ElementosSelecionados(ByVal iEntidadBuscada As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList) Implements IBuscador.ElementosSelecionados

  ''' <summary>
  ''' Raised with True by MenuAltaUsuario, and subscribers run synchronously before that method
  ''' refreshes the list.
  ''' </summary>
  Public Event AltaPersona(ByVal bAltaUsuario As Boolean)

  ''' <summary>
  ''' Stays False while the helper's load runs, and remains False if that load throws, so
  ''' ChangeLanguage then never forwards to the helper.
  ''' </summary>
  Private m_bYaFormLoad As Boolean

#End Region

  Public Sub New()
    MyBase.New()

    'El Diseñador de Windows Forms requiere esta llamada.
    InitializeComponent()

    Me.FormId = "GestionUsuarios"

    'Agregue cualquier inicialización después de la llamada a InitializeComponent()
    Me.SetResourceKeys()

    'Inicializar el menu
    InitWXPContextMenu()

  End Sub

  ''' <summary>
  ''' Only assigns keys; the visible texts are whatever those keys resolve to in the current
  ''' resource pool.
  ''' </summary>
  Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
    Me.ResourceKeyForText = "TextGestionUsuarios"

    Me.WinLabelUsuarios.ResourceKeyForText = "TextUsuarios"
  End Sub

#Region " Menú contextual "

  'Menu contextual
  Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

  'Intrucciones del menu contextual
  Friend m_WinxpMenuAltaAutorizado As Gui.Forms.WinXPContextMenuItem
  Friend m_WinxpMenuAltaUsuario As Gui.Forms.WinXPContextMenuItem
  Friend m_WinxpMenuActivar As Gui.Forms.WinXPContextMenuItem
  Friend m_WinxpMenuDesactivar As Gui.Forms.WinXPContextMenuItem
  Friend m_WinxpMenuNuevaClave As Gui.Forms.WinXPContextMenuItem
  Friend m_WinxpMenurefreScar As Gui.Forms.WinXPContextMenuItem

  'Retorna el menu contextual
  Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
    Get
      ' InitWXPContextMenu runs in the constructor, so this already returns the built group by the
      ' time the form is shown.
      Return (Me.m_WXPcontextMenu)
    End Get
  End Property

  'Inicializa el menu contextual
  Private Sub InitWXPContextMenu()

    Dim oWCM As Gui.Forms.WinXPContextMenu

    ' The group receives two or three submenus, depending on the TORNERA constant.
    Me.m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup()

    'Sólo la tortafen está autorizada a dar de alta autorizados en module de sistemas
    If ComponentesDeServidor.Constantes.TORNERA Then
      'Seleccionar Alta autorizado
      oWCM = New Gui.Forms.WinXPContextMenu()
      oWCM.ResourceKeyForText = "TextVacio"

      Dim oWinXPMenuItem As Gui.Forms.WinXPContextMenuItem

      'dar de alta un autorizado
      oWinXPMenuItem = oWCM.AddMenuItem("TextAltaAutorizado", AddressOf Me.MenuAltaAutorizado)
      Me.m_WinxpMenuAltaAutorizado = oWinXPMenuItem
      Me.m_WXPcontextMenu.AddContextMenu(oWCM)
    End If

    'Dar de alta un nuevo usuario
    oWCM = New Gui.Forms.WinXPContextMenu()
    oWCM.ResourceKeyForText = "TextAdministracion"
    Me.m_WinxpMenuAltaUsuario = oWCM.AddMenuItem("TextAltaUsuario", AddressOf Me.MenuAltaUsuario)

    ' Activate and deactivate share one handler, and the clicked item arrives as sender in
    ' WinButtonAltaBaja_Click, which is the only thing telling the two apart.
    Me.m_WinxpMenuActivar = oWCM.AddMenuItem("TextActivar", AddressOf MenuAltaBaja)
    Me.m_WinxpMenuDesactivar = oWCM.AddMenuItem("TextDesActivar", AddressOf MenuAltaBaja)


    Me.m_WinxpMenuNuevaClave = oWCM.AddMenuItem("TextNuevaContrasena", AddressOf Me.MenuNuevaContrasena)

    Me.m_WinxpMenurefreScar = oWCM.AddMenuItem("TextRefrescar", AddressOf Me.MenuRefrescar)
    Me.m_WXPcontextMenu.AddContextMenu(oWCM)

    'IR a la persona asociada al usuario casa
    oWCM = New Gui.Forms.WinXPContextMenu()
    oWCM.ResourceKeyForText = "TextPersona"
    ' Unlike the other items, this one is not kept in a field, so the form cannot enable or
    ' disable it later.
    oWCM.AddMenuItem("TextIrAPersonaDeUsuario", AddressOf Me.MenuIrAPersona)
    Me.m_WXPcontextMenu.AddContextMenu(oWCM)


  End Sub

  'Dar de Baja una persona
  Private Sub MenuAltaBaja(ByVal sender As Object, ByVal e As EventArgs)
    ' Same pattern as every handler here: LogSavedException shows its message directly, while any
    ' other exception is first logged remotely and then shown with the generic error text.
    Try
      Me.m_oMeFormGestionUsuariosCode.WinButtonAltaBaja_Click(sender, e)
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  'Generar nueva clave
  Private Sub MenuNuevaContrasena(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Me.m_oMeFormGestionUsuariosCode.WinButtonContrasena_Click(sender, e)
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  'Refrescar la pantalla
  Private Sub MenuRefrescar(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Me.m_oMeFormGestionUsuariosCode.Refrescar()
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  'Ir a la persona asociada al UsuarioCasa
  Private Sub MenuIrAPersona(ByVal sender As Object, ByVal e As EventArgs)
    Try
      Me.m_oMeFormGestionUsuariosCode.MenuIrAPersona()
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  'Seleccionar Alta de Usuario
  Protected Overridable Sub MenuAltaUsuario(ByVal sender As Object, ByVal e As EventArgs)
    Try
      ' Subscribers run before the refresh below, so whatever they create already appears in the
      ' reloaded list.
      RaiseEvent AltaPersona(True)

      ' MenuRefrescar catches its own errors, so a failed refresh is reported there and does not
      ' reach these Catch blocks.
      Me.MenuRefrescar(sender, e)

    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  'Seleccionar Alta de Autorizado
  Protected Overridable Sub MenuAltaAutorizado(ByVal sender As Object, ByVal e As EventArgs)
    ' The Try body is empty, so in this class the Alta autorizado item does nothing unless a
    ' derived form overrides this method.
    Try
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

#End Region

  Private Sub FormGestionUsuarios_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try

      ' Reset on every load, so a repeated load that fails leaves language changes from reaching
      ' the helper.
      Me.m_bYaFormLoad = False
      Me.m_oMeFormGestionUsuariosCode.FormGestionUsuarios_Load(sender, e)
      Me.m_bYaFormLoad = True

    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  Private Sub ListViewUsuarios_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinListViewUsuarios.Click
    Try
      Me.m_oMeFormGestionUsuariosCode.WinListViewUsuarios_Click(sender, e)
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
    Try
      MyBase.ChangeLanguage(oMultiLanguage)
      ' The base always relabels controls that use resource keys, while text built by the helper
      ' is redone only after a load completed successfully.
      If Me.m_bYaFormLoad Then
        Me.m_oMeFormGestionUsuariosCode.ChangeLanguage()
      End If

    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  Private Sub ListViewUsuarios_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinListViewUsuarios.SelectedIndexChanged
    Try
      ' Unlike the Click and ColumnClick handlers, this one passes neither sender nor event
      ' arguments to the helper.
      Me.m_oMeFormGestionUsuariosCode.WinListViewUsuarios_SelectedIndexChanged()
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  Private Sub WinListViewUsuarios_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles WinListViewUsuarios.ColumnClick
    Try
      Me.m_oMeFormGestionUsuariosCode.WinListViewUsuarios_ColumnClick(sender, e)
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  ''' <summary>
  ''' Overridable, so a derived form can change how the list is reloaded; callers get errors
  ''' reported here rather than thrown back to them.
  ''' </summary>
  Public Overridable Sub RefrescarUsuarios()

    Try
      ' Order matters: the data set is loaded first and then copied into the controls, so swapping
      ' the two calls would display the previous data.
      Me.m_oMeFormGestionUsuariosCode.CargarDataSetUsuarios()
      Me.m_oMeFormGestionUsuariosCode.CargarDataSetUsuariosEnControles()

    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try

  End Sub

  Public Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList) Implements IBuscador.LevantarElementosSeleccionados
    Try

      ' Exceptions thrown by subscribers are caught below, so callers of this interface method
      ' never see them.
      RaiseEvent ElementosSelecionados(iEntidadBuscada, DataRowsCollection)

    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try

  End Sub

  Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)

    Try
      ' The wait cursor is restored in Finally even on failure, and since MenuRefrescar handles
      ' its own errors, these Catch blocks mainly cover the cursor changes themselves.
      Me.Cursor = Cursors.WaitCursor
      Me.MenuRefrescar(sender, e)
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    Finally
      Me.Cursor = Cursors.Default
    End Try

  End Sub


End Class
