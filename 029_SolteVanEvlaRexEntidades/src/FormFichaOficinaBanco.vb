' Builds a Windows form whose behaviour lives in a FormFichaOficinaBancoCode companion object. The
' form owns the controls, resource keys and context menu, and forwards each load, menu and button
' event to the same-named method on that companion, which receives the form itself when it is
' constructed. Every forwarded call is guarded the same way: a LogSavedException is shown with its
' own message, while any other exception is first sent to the remote log and then reported with
' the default error text alone. The form also holds the entity id, a bank id, a loaded flag and a
' title string.
Imports Gui.Forms

Public Class FormFichaOficinaBanco
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider


#Region "Atributos properties"
    ''' <summary>
    ''' Created in both constructors before DoInit, so the companion already exists when
    ''' InitializeComponent builds the controls and when any handler below runs.
    ''' </summary>
    Private m_oMeFormFichaOficinaBancoCode As FormFichaOficinaBancoCode
    Private m_iIdEntidad As Integer
    ''' <summary>
    ''' Becomes True only after the companion's load returns without throwing; if loading fails it
    ''' stays False, and ChangeLanguage then never asks the companion to refresh.
    ''' </summary>
    Private m_bYaFormLoad As Boolean
    ''' <summary>
    ''' Read and written only through IdBanco; nothing in this form uses the value itself.
    ''' </summary>
    Private m_iIdBanco As Integer
    Private m_sTitulo As String
#End Region

#Region "Constantes"
    ''' <summary>
    ''' Entity id used by the parameterless constructor, which gives that form the FormId
    ''' "Oficina-1".
    ''' </summary>
    Friend Const ID_ENTIDAD_FICTICIA As Integer = -1
#End Region

#Region "Sub New"

    Public Sub New()
        MyBase.New()
        m_oMeFormFichaOficinaBancoCode = New FormFichaOficinaBancoCode(Me)
        m_iIdEntidad = FormFichaOficinaBanco.ID_ENTIDAD_FICTICIA
        ' FormId is built from the entity id at construction, for example 42 gives "Oficina42";
        ' changing IdEntidad later does not rebuild it.
        Me.FormId = "Oficina" & m_iIdEntidad
        DoInit()
    End Sub

    Public Sub New(ByVal iId_Entidad As Integer)
        MyBase.New()
        m_oMeFormFichaOficinaBancoCode = New FormFichaOficinaBancoCode(Me)
        ' Goes through the property, which only stores the field, so the next line already sees
        ' the passed id.
        IdEntidad = iId_Entidad
        Me.FormId = "Oficina" & m_iIdEntidad
        DoInit()
    End Sub

    ''' <summary>
    ''' Order matters: InitializeComponent must create the controls before SetResourceKeys touches
    ''' them, and the context menu is built last.
    ''' </summary>
    Private Sub DoInit()
        InitializeComponent()
        SetResourceKeys()
        InitWXPContextMenu()
    End Sub
#End Region


#Region "SetResourceKeys"
    ''' <summary>
    ''' Assigns only lookup keys to the labels, group boxes and buttons; no text is set directly
    ''' here.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.WinLabelBanco.ResourceKeyForText = "TextBanco"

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

#Region "Context Menu"


#Region "Menu"
    Protected m_WXPcontextMenu As WinXPContextMenuGroup
    Protected WinMenuEditarDatos As WinXPContextMenuItem
    Protected WinMenuEditarDir As WinXPContextMenuItem
    Protected WinMenuEditarTel As WinXPContextMenuItem
    Protected WinMenuEditarMail As WinXPContextMenuItem
    ''' <summary>
    ''' Exposes the menu group as a WinPanel; it stays Nothing until InitWXPContextMenu has run
    ''' during construction.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds a single titled menu with four items. Each item is bound to its handler by AddressOf,
    ''' and the returned items are kept in the protected fields so derived code can reach them.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        Dim Menu As WinXPContextMenu

        m_WXPcontextMenu = New WinXPContextMenuGroup

        ' Cuentas
        Menu = New WinXPContextMenu

        Menu.ResourceKeyForText = "TextOficinaBancaria"
        Me.WinMenuEditarDatos = Menu.AddMenuItem("TextEditarDatos", AddressOf Me.MenuEditarDatosOficinaBanco)
        Me.WinMenuEditarDir = Menu.AddMenuItem("TextEditarDir", AddressOf Me.MenuEditarDirecciones)
        Me.WinMenuEditarTel = Menu.AddMenuItem("TextEditarTel", AddressOf Me.MenuEditarTelefonos)
        Me.WinMenuEditarMail = Menu.AddMenuItem("TextEditarMail", AddressOf Me.MenuEditarMails)

        m_WXPcontextMenu.AddContextMenu(Menu)

    End Sub

#End Region


#End Region

#Region "Field properties"
    Public Property IdBanco() As Integer
        Get
            Return m_iIdBanco
        End Get
        Set(ByVal Value As Integer)
            m_iIdBanco = Value
        End Set
    End Property

    ''' <summary>
    ''' Friend, so only code in this assembly can change the entity id after construction.
    ''' </summary>
    Friend Property IdEntidad() As Integer
        Get
            Return m_iIdEntidad
        End Get
        Set(ByVal Value As Integer)
            m_iIdEntidad = Value
        End Set
    End Property
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Delegates the whole load to the companion; the loaded flag is set only when that call
    ''' succeeds.
    ''' </summary>
    Private Sub FormFichaOficinaBanco_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormFichaOficinaBancoCode.FormFichaOficinaBanco_Load()
            m_bYaFormLoad = True
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same guard as every other handler: errors already logged show their message, and anything
    ''' else is logged remotely before the generic error is shown.
    ''' </summary>
    Private Sub MenuEditarDatosOficinaBanco(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOficinaBancoCode.MenuEditarDatosOficinaBanco()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu item handler for addresses; all work is done by the companion.
    ''' </summary>
    Private Sub MenuEditarDirecciones(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOficinaBancoCode.MenuEditarDirecciones()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu item handler for phone numbers; all work is done by the companion.
    ''' </summary>
    Private Sub MenuEditarTelefonos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOficinaBancoCode.MenuEditarTelefonos()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu item handler for e-mails; all work is done by the companion.
    ''' </summary>
    Private Sub MenuEditarMails(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOficinaBancoCode.MenuEditarMails()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to the companion's MenuNuevo using the same error handling as the menu handlers.
    ''' </summary>
    Private Sub MenuNuevo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaOficinaBancoCode.MenuNuevo()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Accept button; whatever validation or saving happens is decided by the companion.
    ''' </summary>
    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            m_oMeFormFichaOficinaBancoCode.WinButtonAceptar_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Cancel button; closing behaviour is decided by the companion.
    ''' </summary>
    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormFichaOficinaBancoCode.WinButtonCancelar_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Cambio idioma"

    ''' <summary>
    ''' The base class updates its own resources first. The companion is refreshed only after a
    ''' successful load, so a language change during construction or after a failed load leaves it
    ''' untouched.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            If m_bYaFormLoad Then
                m_oMeFormFichaOficinaBancoCode.ChangeLanguage()
            End If
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Establecer el Título"
    ''' <summary>
    ''' Only stores the title; FormTitle returns the stored value.
    ''' </summary>
    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try
            m_sTitulo = sTitulo
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "FormTitle"
    ''' <summary>
    ''' Returns Nothing until EstablecerTitulo has been called.
    ''' </summary>
    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Return m_sTitulo
        End Get
    End Property
#End Region

End Class
