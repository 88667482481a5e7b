' A record form for one delegation entity that hands every load, context-menu, button and
' language-change event to a FormFichaDelegacionCode helper holding the actual logic. The helper
' is created in the constructor before anything else, then the entity id is stored and DoInit
' builds the controls, the translation keys and a context menu of four edit options. Every event
' handler wraps its helper call in the same pattern: a LogSavedException shows its own message
' under the default error text, and any other exception is written to the remote log and shown
' only as the default error. The form title is whatever EstablecerTitulo last stored.
#Region " Importaciones "

Imports Generic.Log
Imports Generic.Resources
Imports Gui
Imports Gui.Forms

#End Region

#Region " Clase FormFichaDelegacion "

Public Class FormFichaDelegacion
  Implements IResourceKeys
  Implements IContextMenuProvider


#Region " Campos "

  ''' <summary>
  ''' Panel handed out through WinContextMenu; it is filled in InitWXPContextMenu, which the
  ''' constructors run, so it is set once construction finishes.
  ''' </summary>
  Protected m_WXPcontextMenu As WinXPContextMenuGroup 'ContextMenu del form
  ''' <summary>
  ''' Items returned by AddMenuItem, kept as fields so the form and its subclasses can reach each
  ''' option after the menu is built.
  ''' </summary>
  Protected WinMenuEditarDatos As WinXPContextMenuItem
  Protected WinMenuEditarDir As WinXPContextMenuItem
  Protected WinMenuEditarTel As WinXPContextMenuItem
  Protected WinMenuEditarMail As WinXPContextMenuItem

  ''' <summary>
  ''' Helper built with a reference back to this form; each event handler below calls into it.
  ''' </summary>
  Private m_oMeFormFichaDelegacionCode As FormFichaDelegacionCode

  Private m_iIdEntidad As Integer
  ''' <summary>
  ''' Becomes True only when the helper's load logic finishes without an exception; ChangeLanguage
  ''' checks it so the helper's language refresh never runs before a successful load.
  ''' </summary>
  Private m_bYaFormLoad As Boolean
  Private m_iIdColegio As Integer
  Private m_sTitulo As String
#End Region

#Region " Constantes "
  ''' <summary>
  ''' Id given to the form by the parameterless constructor when no real entity is supplied.
  ''' </summary>
  Friend Const ID_ENTIDAD_FICTICIA As Integer = -1
#End Region

#Region " Constructor "

  Public Sub New()
    MyBase.New()
    ' Created before IdEntidad is set and before InitializeComponent, so the helper exists before
    ' any control or event does.
    Me.m_oMeFormFichaDelegacionCode = New FormFichaDelegacionCode(Me)
    Me.IdEntidad = ID_ENTIDAD_FICTICIA
    Me.DoInit()
  End Sub
  Public Sub New(ByVal iId_Entidad As Integer)
    MyBase.New()
    Me.m_oMeFormFichaDelegacionCode = New FormFichaDelegacionCode(Me)
    Me.IdEntidad = iId_Entidad
    Me.DoInit()
  End Sub

  ''' <summary>
  ''' InitializeComponent must come first because SetResourceKeys and the menu setup touch the
  ''' designer controls, which are still Nothing before it runs.
  ''' </summary>
  Private Sub DoInit()

    'Llamada obligatoria para el Diseñador Windows Forms
    Me.InitializeComponent()

    'Pone los resource keys de los controles que traduce el idioma.
    Me.SetResourceKeys()

    'Inicializa los items y grupos del menu contextual del Form.
    Me.InitWXPContextMenu()

  End Sub

#End Region

#Region " IResourceKeys "

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Establece las claves de los controles de un Formulario cuyos textos se 
  ''' tienen que traducir
  ''' </summary>
  ''' -----------------------------------------------------------------------------
  Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

    ' Only keys are assigned here; the displayed texts come from the resource pool when the
    ' language is applied.
    Me.ResourceKeyForText = "TextDelegacion"
    Me.WinGroupBoxDatos.ResourceKeyForText = "TextDatosPersonales"
    Me.WinLabelNIF.ResourceKeyForText = "TextNif"
    Me.WinLabelNombre.ResourceKeyForText = "TextNombre"
    Me.WinLabelObservaciones.ResourceKeyForText = "TextObservaciones"
    Me.WinLabelCodigo.ResourceKeyForText = "TextCodigo"

    Me.WinGroupBoxDirTelMails.ResourceKeyForText = "TextDirTelMail"
    Me.WinLabelDirecciones.ResourceKeyForText = "TextDirecciones"
    Me.WinLabelTelefonos.ResourceKeyForText = "TextTelefonos"
    Me.WinLabelMails.ResourceKeyForText = "TextMails"

    Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
    Me.WinButtonCancelar.ResourceKeyForText = "TextCancel"

  End Sub

#End Region

#Region " Implementación IContextMenuProvider "

  ''' <summary>
  ''' Devuelve el panel que contiene todas las opciones para los distintos grupos.
  ''' </summary>
  Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
    Get
      ' Returns the WinXPContextMenuGroup as a WinPanel.
      Return m_WXPcontextMenu
    End Get
  End Property

  ''' <summary>
  ''' Builds one group whose header uses the "TextDelegacion" key and adds four items, each bound to
  ''' the handler that forwards to the helper.
  ''' </summary>
  Private Sub InitWXPContextMenu()
    'Crea el panel para almacenar las opciones del menu.
    m_WXPcontextMenu = New WinXPContextMenuGroup
    'Crea el grupo de opciones para el Context.
    Dim oContextMenu As New WinXPContextMenu
    oContextMenu.ResourceKeyForText = "TextDelegacion" 'Establece el texto que va en la cabecera.
    'Añade las opciones de menu que va a contener el grupo al grupo.
    WinMenuEditarDatos = oContextMenu.AddMenuItem("TextEditarDatos", AddressOf Me.MenuEditarDatosDelegacion)
    ' Each AddMenuItem call takes a resource key for the item text and the delegate run when it is
    ' chosen.
    WinMenuEditarDir = oContextMenu.AddMenuItem("TextEditarDir", AddressOf Me.MenuEditarDirecciones)
    WinMenuEditarTel = oContextMenu.AddMenuItem("TextEditarTel", AddressOf Me.MenuEditarTelefonos)
    WinMenuEditarMail = oContextMenu.AddMenuItem("TextEditarMail", AddressOf Me.MenuEditarMails)
    'Añade el grupo con sus opciones al panel.
    m_WXPcontextMenu.AddContextMenu(oContextMenu)
  End Sub

#End Region

#Region " Propertys "

  ''' <summary>
  ''' Stored and returned only; nothing in this form reads it.
  ''' </summary>
  Friend Property IdColegio() As Integer
    Get
      Return m_iIdColegio
    End Get
    Set(ByVal Value As Integer)
      m_iIdColegio = Value
    End Set
  End Property

  Friend Property IdEntidad() As Integer
    Get
      Return Me.m_iIdEntidad
    End Get
    Set(ByVal Value As Integer)
      Me.m_iIdEntidad = Value
    End Set
  End Property

#End Region

#Region " Eventos "

  ''' <summary>
  ''' Delegates loading to the helper; if it throws, m_bYaFormLoad stays False and later language
  ''' changes skip the helper.
  ''' </summary>
  Private Sub FormFichaDelegacion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      Me.m_oMeFormFichaDelegacionCode.FormFichaDelegacion_Load()
      Me.m_bYaFormLoad = True
    Catch ex As LogSavedException
      ' The exception is shown with its message but not logged again here.
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      ' Unexpected errors are saved to the remote log first, then the user sees only the generic
      ' error without details.
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  Private Sub MenuEditarDatosDelegacion(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      Me.m_oMeFormFichaDelegacionCode.MenuEditarDatosDelegacion()
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  Private Sub MenuEditarDirecciones(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      Me.m_oMeFormFichaDelegacionCode.MenuEditarDirecciones()
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  Private Sub MenuEditarTelefonos(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      Me.m_oMeFormFichaDelegacionCode.MenuEditarTelefonos()
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  Private Sub MenuEditarMails(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      Me.m_oMeFormFichaDelegacionCode.MenuEditarMails()
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  ''' <summary>
  ''' Forwards to the helper's MenuNuevo with the same error handling as the other menu handlers.
  ''' </summary>
  Private Sub MenuNuevo(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
      Me.m_oMeFormFichaDelegacionCode.MenuNuevo()
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  ''' <summary>
  ''' Accept logic, including any saving or closing, lives in the helper.
  ''' </summary>
  Private Sub WinButtonAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
    Try
      Me.m_oMeFormFichaDelegacionCode.WinButtonAceptar_Click()
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  Private Sub WinButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
    Try
      Me.m_oMeFormFichaDelegacionCode.WinButtonCancelar_Click()
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

  ''' <summary>
  ''' The base class retranslates the keyed controls first; the helper then refreshes its own
  ''' content, but only once the form has loaded.
  ''' </summary>
  Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
    Try
      MyBase.ChangeLanguage(oMultiLanguage)
      If Me.m_bYaFormLoad Then
        Me.m_oMeFormFichaDelegacionCode.ChangeLanguage()
      End If
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub

#End Region

#Region "Title"
  ''' <summary>
  ''' Stores the title that FormTitle returns; until this is called FormTitle returns Nothing.
  ''' </summary>
  Friend Sub EstablecerTitulo(ByVal sTitulo As String)
    Try
      Me.m_sTitulo = sTitulo
    Catch ex As LogSavedException
      WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
    Catch ex As Exception
      Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
      WinMsgForm.ShowError(ResourcesPool.DefaultError)
    End Try
  End Sub
  ''' <summary>
  ''' Reads the stored value only, so a title change takes effect wherever FormTitle is next read.
  ''' </summary>
  Public Overrides ReadOnly Property FormTitle() As String
    Get
      Return m_sTitulo
    End Get
  End Property
#End Region

End Class

#End Region
