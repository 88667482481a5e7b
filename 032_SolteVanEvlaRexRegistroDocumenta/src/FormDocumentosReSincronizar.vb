' Hosts a window whose behaviour lives in a FormDocumentosReSincronizarCode object: every button,
' menu item, load and grid event here forwards to a method on that object. Each forwarding handler
' uses the same error pattern. A Log.LogSavedException has its message shown. Any other exception
' is first saved to the remote log and then reported with the default error. Each constructor
' stores the expediente id and code, builds the controls, resource keys and context menu, and
' creates the code object last. The code object's FormShow event is passed back to OnFormShow.
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports Generic
Imports Generic.DataManager
Imports Gui.Forms.DataManager
Imports Gui.Toolbars
Imports Gui.Menus
Imports Gui.Forms
Imports SolteVan.EvlaRex.Comunications

Imports Generic.Log.Client.LogClient

Imports Generic.Resources.ResourcesPool

Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.RegistroDocumental.DataManager

Partial Public Class FormDocumentosReSincronizar
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' Declared WithEvents so the FormShow handler below binds to it. It is assigned only at the
    ''' end of each constructor, so it is Nothing until construction finishes.
    ''' </summary>
    Friend WithEvents m_oMeFormDocumentosReSincronizarCode As FormDocumentosReSincronizarCode
    ''' <summary>
    ''' Holds -1 when the parameterless constructor is used. Otherwise it holds the id given to the
    ''' other constructor, and the property setter can change it later.
    ''' </summary>
    Private m_iIdExpediente As Integer
    Friend Property IdExpediente() As Integer
        Get
            Return m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_iIdExpediente = Value
        End Set
    End Property

    ''' <summary>
    ''' Set only in the constructors. An empty value makes ChangeLanguage show the title without a
    ''' code.
    ''' </summary>
    Private m_sExpedienteCodigo As String
    Friend ReadOnly Property ExpedienteCodigo() As String
        Get
            Return m_sExpedienteCodigo
        End Get
    End Property
    ''' <summary>
    ''' Returns the group built by InitWXPContextMenu, which both constructors call, so it is set
    ''' once construction has run.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property
    Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup = Nothing
    ''' <summary>
    ''' Builds a single context menu whose three entries call the same handlers as buttonResincro,
    ''' buttonRefrescar and buttonClonarFirmas. The menu and the buttons therefore behave
    ''' identically.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup

        Dim wxpCm As Gui.Forms.WinXPContextMenu
        Dim xpMenuItemRefrescar As WinXPContextMenuItem

        wxpCm = New Gui.Forms.WinXPContextMenu

        wxpCm.ResourceKeyForText = "TextVacio"

        wxpCm.AddMenuItem("TextMarcarParaResincronizar", AddressOf RemarcarParaSincronizar)

        ' The item is kept in a variable so that its picture can be set after adding; it is the
        ' only entry given an image.
        xpMenuItemRefrescar = wxpCm.AddMenuItem("TextRefrescar", AddressOf Refrescar)
        wxpCm.AddMenuItem("TextClonarFirmasExistentes", AddressOf ClonarFirmas)
        xpMenuItemRefrescar.ResourceKeyForPicture = "imgRefrescar"
        xpMenuItemRefrescar.PictureVisible = True



        ' The menu must be added to the group, or WinContextMenu returns an empty group.
        m_WXPcontextMenu.AddContextMenu(wxpCm)

    End Sub

    ''' <summary>
    ''' The fields are stored first and the code object is created last. The controls, resource keys
    ''' and context menu therefore already exist when FormDocumentosReSincronizarCode receives this
    ''' form.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal ExpedienteCodigo As String)
        MyBase.New()

        m_iIdExpediente = iIdExpediente
        m_sExpedienteCodigo = ExpedienteCodigo

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()
        SetResourceKeys()
        InitWXPContextMenu()
        m_oMeFormDocumentosReSincronizarCode = New FormDocumentosReSincronizarCode(Me)

    End Sub

    ''' <summary>
    ''' Parameterless form with no expediente: id -1 and an empty code, so the title carries no
    ''' code.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        m_iIdExpediente = -1
        m_sExpedienteCodigo = ""

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()
        SetResourceKeys()
        InitWXPContextMenu()
        m_oMeFormDocumentosReSincronizarCode = New FormDocumentosReSincronizarCode(Me)

    End Sub

    ''' <summary>
    ''' Assigns resource keys only. The button keys for refresh, resync and clone are the same keys
    ''' used for the matching context menu entries.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextDocumentosReSincronizar"
        buttonGuardar.ResourceKeyForText = "TextAceptar"
        buttonCancelar.ResourceKeyForText = "TextCancelar"
        WinLabelFecha.ResourceKeyForText = "TextDocumentosResincronizadosDesde"
        buttonRefrescar.ResourceKeyForText = "TextRefrescar"
        buttonResincro.ResourceKeyForText = "TextMarcarParaResincronizar"
        buttonClonarFirmas.ResourceKeyForText = "TextClonarFirmasExistentes"
    End Sub
    ''' <summary>
    ''' Shared by the context menu entry and buttonRefrescar_Click, so both paths run MenuRefrescar
    ''' with the same sender and arguments.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormDocumentosReSincronizarCode.MenuRefrescar(sender, e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
    Private Sub FormDocumentosReSincronizar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_oMeFormDocumentosReSincronizarCode.FormDocumentosReSincronizar_Load()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
    Private Sub buttonGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            m_oMeFormDocumentosReSincronizarCode.buttonGuardar_Click()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
    Private Sub buttonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            m_oMeFormDocumentosReSincronizarCode.buttoncancelar_Click()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Raised by the code object; the form passes it on to OnFormShow together with the flag for
    ''' whether the form has children.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormDocumentosReSincronizarCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the grid's sender and GridRowEventArgs unchanged, so the code object can inspect or
    ''' alter the row insertion.
    ''' </summary>
    Private Sub GridDocumentosReSincronizar_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridDocumentosReSincronizar.RowInserting
        Try
            m_oMeFormDocumentosReSincronizarCode.Grid_RowInserting(sender, e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' The base call runs first, then the title is overwritten. For example, with code "A12" the
    ''' title becomes the translated TextDocumentosReSincronizar text followed by " A12"; with an
    ''' empty code it is the translated text alone.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

            If Me.ExpedienteCodigo <> "" Then
                Me.Text = Generic.Resources.ResourcesPool.GetString("TextDocumentosReSincronizar") & " " & Me.ExpedienteCodigo
            Else
                Me.Text = Generic.Resources.ResourcesPool.GetString("TextDocumentosReSincronizar")
            End If
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
    Private Sub RemarcarParaSincronizar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormDocumentosReSincronizarCode.RemarcarParaSincronizar()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Refrescar already catches and reports its own exceptions, so this outer Try only sees
    ''' failures outside that call.
    ''' </summary>
    Private Sub buttonRefrescar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonRefrescar.Click
        Try
            Refrescar(sender, e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Reuses the context menu handler, so marking for resynchronisation has a single entry point
    ''' into the code object.
    ''' </summary>
    Private Sub buttonResincro_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonResincro.Click
        Try
            RemarcarParaSincronizar(sender, e)
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Handles buttonClonarFirmas.Click directly and is also registered as the context menu action,
    ''' so one method serves both.
    ''' </summary>
    Private Sub ClonarFirmas(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonClonarFirmas.Click
        Try
            m_oMeFormDocumentosReSincronizarCode.ClonarFirmasExistentes()
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(DefaultError, ex.Message)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(DefaultError)
        End Try
    End Sub
End Class
