' Runs a record form for one entity whose logic lives in a FormFichaColegioCode object, created in
' each constructor with a reference back to the form. Every load, button, menu and list event is
' forwarded to the same-named method on that object. Failures become an error dialog: a
' LogSavedException shows its own message, and any other exception is first sent to the remote log
' and then reported with the generic error. The form keeps the entity id and builds FormId from
' it. It relays the code object's FormShow event to OnFormShow and only forwards language changes
' after a successful load.
Option Explicit On 

Imports Gui.Forms
Imports Generic.Resources
Imports Generic.log.Client
Imports Generic.Log
Imports SolteVan.EvlaRex.Seguridad.puestos
Imports Generic.Logic.DataTableLogic
Imports Gui
Imports SolteVan.ComponentesDeServidor.Listados

Public Class FormFichaColegio : Inherits WinForm : Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' Declared WithEvents so that its FormShow event can be handled by the relay handler in the
    ''' Interface region.
    ''' </summary>
    Dim WithEvents m_oMeFormFichaColegioCode As FormFichaColegioCode

    'Constantes
    Friend Const ID_ENTIDAD_FICTICIA As Integer = -1

    'Datos Miembro
    Friend m_iIdEntidad As Integer
    ''' <summary>
    ''' Set only after the code object's load returns without throwing, so a failed load keeps
    ''' ChangeLanguage from reaching the code object.
    ''' </summary>
    Dim m_bYaFormLoad As Boolean
    Dim m_iIdDelegacion As Integer
    Private m_sTitulo As String

    'Propiedades
    ReadOnly Property dSetOficinas() As DataSet
        Get
            ' Exposes the code object's m_dSetDelegaciones, so callers see whatever that object
            ' currently holds rather than a copy kept by the form.
            Return m_oMeFormFichaColegioCode.m_dSetDelegaciones
        End Get
    End Property
    Property IdEntidad() As Integer
        Get
            Return m_iIdEntidad
        End Get
        Set(ByVal value As Integer)
            m_iIdEntidad = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' The code object is created before the id is assigned; the id is stored in m_iIdEntidad
        ' right after, and the shared DoInit then builds the controls.
        m_oMeFormFichaColegioCode = New FormFichaColegioCode(Me)
        m_iIdEntidad = ID_ENTIDAD_FICTICIA
        FormId = "Colegio" & m_iIdEntidad

        DoInit()
    End Sub
    Public Sub New(ByVal iId_Entidad As Integer)
        MyBase.New()

        m_oMeFormFichaColegioCode = New FormFichaColegioCode(Me)

        m_iIdEntidad = iId_Entidad
        ' FormId joins the prefix and the id, e.g. id 42 gives "Colegio42".
        FormId = "Colegio" & m_iIdEntidad

        DoInit()
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first, because SetResourceKeys sets properties on the
    ''' designer-created controls and would fail on controls that do not exist yet.
    ''' </summary>
    Private Sub DoInit()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        SetResourceKeys()
        InitWXPContextMenu()
    End Sub

    ''' <summary>
    ''' Assigns resource key names rather than literal texts, so the text shown on each label, group
    ''' box and button comes from the resource pool.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        WinGroupBoxDatos.ResourceKeyForText = "TextDatosPersonales"
        WinLabelNIF.ResourceKeyForText = "TextNif"
        WinLabelNombre.ResourceKeyForText = "TextNombre"
        WinLabelObservaciones.ResourceKeyForText = "TextObservaciones"
        WinLabelCodigo.ResourceKeyForText = "TextCodigo"
        WinGroupBoxDirTelMails.ResourceKeyForText = "TextDirTelMail"
        WinLabelDirecciones.ResourceKeyForText = "TextDirecciones"
        WinLabelTelefonos.ResourceKeyForText = "TextTelefonos"
        WinLabelMails.ResourceKeyForText = "TextMails"
        WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        WinButtonCancelar.ResourceKeyForText = "TextCancel"
        WinLabelDelegaciones.ResourceKeyForText = "TextDelegaciones"
    End Sub

#Region " Handles de formulario "
    ''' <summary>
    ''' Returns the group built by InitWXPContextMenu during construction.
    ''' </summary>
    ReadOnly Property WinContextMenu() As WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property
    'Menu contextual
    Protected m_WXPcontextMenu As WinXPContextMenuGroup
    Protected WithEvents WinMenuEditarDatos As WinXPContextMenuItem
    Protected WithEvents WinMenuEditarDir As WinXPContextMenuItem
    Protected WithEvents WinMenuEditarTel As WinXPContextMenuItem
    Protected WithEvents WinMenuEditarMail As WinXPContextMenuItem
    ''' <summary>
    ''' Protected Friend, unlike the other items, so code elsewhere in the assembly can reach this
    ''' item directly.
    ''' </summary>
    Protected Friend WithEvents WinMenuNuevaDelegacion As WinXPContextMenuItem
    Private Sub InitWXPContextMenu()
        Dim newcontextmenu As WinXPContextMenu

        m_WXPcontextMenu = New WinXPContextMenuGroup

        newcontextmenu = New WinXPContextMenu
        newcontextmenu.ResourceKeyForText = "TextOrganismo"
        WinMenuEditarDatos = newcontextmenu.AddMenuItem("TextEditarDatos", AddressOf Me.MenuEditarDatosColegio)
        WinMenuEditarDir = newcontextmenu.AddMenuItem("TextEditarDir", AddressOf Me.MenuEditarDirecciones)
        WinMenuEditarTel = newcontextmenu.AddMenuItem("TextEditarTel", AddressOf Me.MenuEditarTelefonos)
        WinMenuEditarMail = newcontextmenu.AddMenuItem("TextEditarMail", AddressOf Me.MenuEditarMails)
        WinMenuNuevaDelegacion = newcontextmenu.AddMenuItem("TextNuevaDelegacion", AddressOf Me.MenuNuevaDelegacion)
        ' The refresh item is not kept in a field; it is reached below by position, so it must
        ' stay the sixth item added.
        newcontextmenu.AddMenuItem("TextRefrescar", AddressOf Me.MenuRefrescar)
        m_WXPcontextMenu.AddContextMenu(newcontextmenu)
        ' Index 5 is the refresh item added last; inserting or reordering AddMenuItem calls above
        ' would move the icon to a different item.
        newcontextmenu.Item(5).PictureVisible = True
        newcontextmenu.Item(5).ResourceKeyForPicture = "ImgRefrescar"
    End Sub

    ''' <summary>
    ''' Init form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FormFichaColegio_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any exception leaves m_bYaFormLoad False, so later ChangeLanguage calls skip the code
        ' object.
        Try
            m_oMeFormFichaColegioCode.FormFichaColegio_Load()
            m_bYaFormLoad = True
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Each menu handler follows the same pattern: forward to the code object and turn any
    ''' exception into an error dialog instead of letting it escape the event.
    ''' </summary>
    Private Sub MenuEditarDatosColegio(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaColegioCode.MenuEditarDatosColegio()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub MenuEditarDirecciones(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaColegioCode.MenuEditarDirecciones()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub MenuEditarTelefonos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaColegioCode.MenuEditarTelefonos()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub MenuEditarMails(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaColegioCode.MenuEditarMails()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Overridable so that a derived form can replace what creating a new item does.
    ''' </summary>
    Protected Overridable Sub MenuNuevaDelegacion(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaColegioCode.MenuNuevaDelegacion()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub MenuNuevo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaColegioCode.MenuNuevo()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaColegioCode.MenuRefrescar()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region " Logica "

    ''' <summary>
    ''' Accepting is left to the code object; the form only adds the error handling.
    ''' </summary>
    Private Sub WinButtonAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click

        Try
            m_oMeFormFichaColegioCode.WinButtonAceptar_Click()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling is likewise handled by the code object.
    ''' </summary>
    Private Sub WinButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click

        Try
            m_oMeFormFichaColegioCode.WinButtonCancelar_Click()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base class updates the texts bound to resource keys first; the code object is only asked
    ''' to refresh after load, since before that its data has not been loaded.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            If m_bYaFormLoad Then
                m_oMeFormFichaColegioCode.ChangeLanguage()
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " Interface "

    ''' <summary>
    ''' Passes the form to show and whether it has children, both raised by the code object, to the
    ''' base OnFormShow.
    ''' </summary>
    Private Sub m_oMeFormFichaBancoCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormFichaColegioCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The row list from the event is not passed on; the code object is called without arguments.
    ''' </summary>
    Protected Overridable Sub WinListViewDelegaciones_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList) Handles WinListViewDelegaciones.ItemDblClick

        Try
            m_oMeFormFichaColegioCode.WinListViewDelegaciones_ItemDblClick()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Only stores the text; FormTitle returns it, so the title is Nothing until this is called.
    ''' </summary>
    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try
            m_sTitulo = sTitulo
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text set by EstablecerTitulo instead of a fixed caption.
    ''' </summary>
    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Return m_sTitulo
        End Get
    End Property

#End Region
End Class
