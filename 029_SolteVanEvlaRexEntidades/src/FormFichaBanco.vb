' Provides the bank record window, which holds almost no logic of its own and forwards each load,
' button, menu, list and language event to a FormFichaBancoCode companion object created in the
' constructor. Every forwarded call sits in the same error wrapper, so a failure is reported to
' the user rather than escaping the event. After the constructor builds the companion, DoInit
' creates the controls, sets their resource keys and builds the context menu. Load sets a flag
' that ChangeLanguage checks before calling the companion. The companion's FormShow event comes
' back through this form to the base OnFormShow.
Option Strict Off
Option Explicit On 

Imports Generic
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Generic.Applications
Imports Generic.DataManager
Imports Generic.DataManager.DataBase
Imports SolteVan.EvlaRex
Public Class FormFichaBanco
    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider

#Region " Event propagation of the Code class "
    ''' <summary>
    ''' Declared WithEvents so its FormShow event can be handled below. Both constructors create it
    ''' before DoInit, so it exists before any event can reach it.
    ''' </summary>
    Friend WithEvents m_oMeFormFichaBancoCode As FormFichaBancoCode
#End Region

    Friend m_iIdEntidad As Integer
    ''' <summary>
    ''' Marks a form built without an id. The parameterless constructor stores it, so FormId becomes
    ''' "Banco-1", while New(42) gives "Banco42".
    ''' </summary>
    Friend Const ID_ENTIDAD_FICTICIA As Integer = -1
    ''' <summary>
    ''' Becomes True only after the companion's load returns without throwing. ChangeLanguage uses
    ''' it to skip the companion until then.
    ''' </summary>
    Private m_bYaFormLoad As Boolean
    Private m_iIdOficina As Integer
    ''' <summary>
    ''' Title returned by FormTitle. It is Nothing until EstablecerTitulo assigns it.
    ''' </summary>
    Private m_sTitulo As String

    Public ReadOnly Property dSetOficinas() As DataSet
        Get
            ' Exposes the dataset held by the companion object, so it reflects whatever the
            ' companion last loaded into m_dSetOficinas.
            Return m_oMeFormFichaBancoCode.m_dSetOficinas
        End Get
    End Property

    Public Sub New()

        MyBase.New()
        ' The companion receives this form as its owner. It must be created here, before DoInit
        ' and before any event handler can forward to it.
        m_oMeFormFichaBancoCode = New FormFichaBancoCode(Me)
        m_iIdEntidad = ID_ENTIDAD_FICTICIA
        ' FormId is built once, from the id known at construction time.
        Me.FormId = "Banco" & m_iIdEntidad
        DoInit()
    End Sub

    Public Sub New(ByVal iId_Entidad As Integer)

        MyBase.New()
        m_oMeFormFichaBancoCode = New FormFichaBancoCode(Me)
        m_iIdEntidad = iId_Entidad
        Me.FormId = "Banco" & m_iIdEntidad
        DoInit()
    End Sub

    ''' <summary>
    ''' The order matters. InitializeComponent creates the controls that SetResourceKeys then refers
    ''' to, and the context menu is built last.
    ''' </summary>
    Private Sub DoInit()

        InitializeComponent()
        SetResourceKeys()
        InitWXPContextMenu()
    End Sub

#Region " Implementation of the IResourceKeys interface "
    ''' <summary>
    ''' Assigns resource key names, not display text, to the labels, group boxes and buttons. Each
    ''' key is looked up in the resources to produce the visible text.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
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
        Me.WinLabelOficinas.ResourceKeyForText = "TextOficinas"
    End Sub
#End Region

#Region " Implementation of the IContextMenuProvider interface "
    Protected m_WXPcontextMenu As WinXPContextMenuGroup
    Protected WinMenuEditarDatos As WinXPContextMenuItem
    Protected WinMenuEditarDir As WinXPContextMenuItem
    Protected WinMenuEditarTel As WinXPContextMenuItem
    Protected WinMenuEditarMail As WinXPContextMenuItem
    ''' <summary>
    ''' These two items are Protected Friend, unlike the other menu items, so code elsewhere in the
    ''' assembly can reach them.
    ''' </summary>
    Protected Friend WinMenuNuevaOficina As WinXPContextMenuItem
    Protected Friend WinMenuEliminarOficina As WinXPContextMenuItem


    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds one menu group with seven items, each bound to a handler of the EventHandler shape.
    ''' Some are passed as a bare AddressOf and some are wrapped in New EventHandler; both bind the
    ''' same signature.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup
        Dim oMenu As New WinXPContextMenu
        oMenu.ResourceKeyForText = "TextBanco"
        WinMenuEditarDatos = oMenu.AddMenuItem("TextEditarDatos", AddressOf MenuEditarDatosBanco)
        WinMenuEditarDir = oMenu.AddMenuItem("TextEditarDir", New EventHandler(AddressOf MenuEditarDirecciones))
        WinMenuEditarTel = oMenu.AddMenuItem("TextEditarTel", New EventHandler(AddressOf MenuEditarTelefonos))
        WinMenuEditarMail = oMenu.AddMenuItem("TextEditarMail", New EventHandler(AddressOf MenuEditarMails))
        WinMenuNuevaOficina = oMenu.AddMenuItem("TextNuevaOficina", AddressOf MenuNuevaOficina)
        WinMenuEliminarOficina = oMenu.AddMenuItem("TextEliminarOficina", AddressOf MenuEliminarOficina)
        ' The refresh item is added last and its reference is not kept. It is reached only by
        ' index afterwards.
        oMenu.AddMenuItem("TextRefrescar", New EventHandler(AddressOf MenuRefrescar))

        m_WXPcontextMenu.AddContextMenu(oMenu)
        ' The picture key is the refresh image. With zero-based indexing, index 6 is the seventh
        ' item added, the TextRefrescar one, so inserting or reordering items above it changes
        ' which item gets the picture.
        oMenu(6).ResourceKeyForPicture = "imgRefrescar"
        oMenu(6).PictureVisible = True
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Changing the id here does not rebuild FormId, which keeps the value built in the
    ''' constructor.
    ''' </summary>
    Public Property IdEntidad() As Integer
        Get
            Return m_iIdEntidad
        End Get
        Set(ByVal Value As Integer)
            m_iIdEntidad = Value
        End Set
    End Property

#End Region

#Region " Form load "
    ''' <summary>
    ''' If the companion's load throws, m_bYaFormLoad stays False and the error is shown instead.
    ''' </summary>
    Private Sub FormFichaBanco_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            m_oMeFormFichaBancoCode.FormFichaBanco_Load()
            m_bYaFormLoad = True

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region " EventHandlers for the context menu "

    ''' <summary>
    ''' Bound to the first menu item. It forwards to the companion, which edits the bank's own data.
    ''' </summary>
    Private Sub MenuEditarDatosBanco(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            m_oMeFormFichaBancoCode.MenuEditarDatosBanco()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Relays the companion's request to show a child form to the base OnFormShow, passing the form
    ''' and the bTieneHijos flag unchanged.
    ''' </summary>
    Private Sub m_oMeFormFichaBancoCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormFichaBancoCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' The address, phone and mail handlers differ only in the companion method they call.
    ''' </summary>
    Private Sub MenuEditarDirecciones(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaBancoCode.MenuEditarDirecciones()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEditarTelefonos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaBancoCode.MenuEditarTelefonos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEditarMails(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaBancoCode.MenuEditarMails()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the new-oficina and delete-oficina commands. The menu items that raise them are the
    ''' Protected Friend fields above.
    ''' </summary>
    Private Sub MenuNuevaOficina(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaBancoCode.MenuNuevaOficina()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Bound to the unstored seventh menu item, the one given the refresh picture.
    ''' </summary>
    Private Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaBancoCode.MenuRefrescar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEliminarOficina(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaBancoCode.MenuEliminarOficina()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " Buttons events "
    ''' <summary>
    ''' The accept and cancel buttons only forward to the companion. Saving or closing is left to
    ''' it.
    ''' </summary>
    Private Sub WinButtonAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            m_oMeFormFichaBancoCode.WinButtonAceptar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormFichaBancoCode.WinButtonCancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region " ChangeLanguage "

    ''' <summary>
    ''' The base class always switches the form's own texts first. The companion is called only
    ''' after a successful load, so it is not asked to retranslate before its own load has run.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try
            MyBase.ChangeLanguage(oMultiLanguage)

            If Me.m_bYaFormLoad Then
                m_oMeFormFichaBancoCode.ChangeLanguage()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " Events to deal with listviews "
    ''' <summary>
    ''' Neither the sender nor the dRow argument is passed on; the companion is called with no
    ''' arguments.
    ''' </summary>
    Protected Overridable Sub WinListViewOficinas_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList) Handles WinListViewOficinas.ItemDblClick
        Try
            m_oMeFormFichaBancoCode.WinListViewOficinas_ItemDblClick()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region " Procedures shared with the designer "
    ''' <summary>
    ''' Only stores the title that FormTitle returns. The error wrapper matches the other methods
    ''' even though a plain assignment is all it does.
    ''' </summary>
    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try
            m_sTitulo = sTitulo
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Public so callers outside the form can ask the companion to reload the oficinas dataset.
    ''' Filling the controls is a separate call below.
    ''' </summary>
    Public Sub CargarDatasetOficinas()
        Try
            m_oMeFormFichaBancoCode.CargarDataSetOficinas()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the request to fill the controls from the oficinas data held by the companion.
    ''' </summary>
    Public Sub CargarDatasetOficinasEnControles()
        Try
            m_oMeFormFichaBancoCode.CargarDatasetOficinasEnControles()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region " FormTitle "
    ''' <summary>
    ''' Returns m_sTitulo, which is Nothing until EstablecerTitulo has been called.
    ''' </summary>
    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Return m_sTitulo
        End Get
    End Property
#End Region

End Class
