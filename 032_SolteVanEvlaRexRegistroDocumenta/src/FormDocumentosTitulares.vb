' A window for one expediente, fixed by the id and code passed to its constructor, that hands its
' work to a FormDocumentosTitularesCode object. The constructor stores the expediente, builds the
' controls, sets their resource keys and the refresh context menu, and then creates that object.
' The load event, the grid's style and row-insert events, the buttons and the menu all forward to
' it. It can raise FormShow back to this form to open another form. Every handler uses the same
' catch pattern, so no exception leaves an event handler.
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Log
Imports SolteVan.Constantes
Imports Gui.Forms
Imports Generic.Resources
Imports Generic
Imports System.ComponentModel

Partial Public Class FormDocumentosTitulares
    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider

    Private m_iIdExpediente As Integer
    Private m_sExpedienteCodigo As String
    Private m_iIdDocumento As Integer
#Region " Located Code "
    ''' <summary>
    ''' Declared WithEvents so that assigning it in the constructor connects its FormShow event to
    ''' m_frmFormCode_FormShow.
    ''' </summary>
    Friend WithEvents m_oMeFormDocumentosTitularesCode As FormDocumentosTitularesCode
#End Region

#Region "Context Menu"
    ''' <summary>
    ''' Handed to the host through WinContextMenu; it stays Nothing until the constructor calls
    ''' InitWXPContextMenu.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' Builds one context menu with a single refresh entry that calls Refrescar, the same path that
    ''' buttonRefrescar takes.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup
        Dim m_menu1 As New WinXPContextMenu

        m_menu1.ResourceKeyForText = "TextVacio"

        Dim item As WinXPContextMenuItem = m_menu1.AddMenuItem("TextRefrescar", AddressOf Refrescar)
        item.ResourceKeyForPicture = "imgRefrescar"
        item.PictureVisible = True

        Me.m_WXPcontextMenu.AddContextMenu(m_menu1)
    End Sub

    ''' <summary>
    ''' Returns the group built by InitWXPContextMenu and never builds a new one.
    ''' </summary>
    Public Shadows ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

#End Region

#Region "Properties"

    Friend Property IdExpediente() As Integer
        Get
            Return m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_iIdExpediente = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no setter, so it keeps the value given to the constructor, and ChangeLanguage appends it
    ''' to the window title.
    ''' </summary>
    Friend ReadOnly Property ExpedienteCodigo() As String
        Get
            Return m_sExpedienteCodigo
        End Get
    End Property
    Friend Property IdDocumento() As Integer
        Get
            Return m_iIdDocumento
        End Get
        Set(ByVal Value As Integer)
            m_iIdDocumento = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The expediente fields are set before InitializeComponent, and the code-behind object is
    ''' created last because it needs the finished controls and fields.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal ExpedienteCodigo As String)
        MyBase.New()

        m_iIdExpediente = iIdExpediente
        m_sExpedienteCodigo = ExpedienteCodigo
        'Llamada necesaria por el Diseñador de Windows Forms.
        InitializeComponent()
        ' Only assigns resource keys to the form and buttons; nothing here loads the text.
        Me.IResourceKeys_Handle()
        Me.InitWXPContextMenu()

        'Creación del Code behind siempre después del InitializeComponent()
        m_oMeFormDocumentosTitularesCode = New FormDocumentosTitularesCode(Me)
    End Sub

#Region "IResourceKeys"

    Private Sub IResourceKeys_Handle() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextDocumentosTitulares"
        Me.buttonGuardar.ResourceKeyForText = "TextAceptar"
        Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
        Me.buttonRefrescar.ResourceKeyForText = "TextRefrescar"
    End Sub
#End Region

    ''' <summary>
    ''' Target of the context menu item, so its signature must match the EventArgs handler expected
    ''' by AddMenuItem.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Call Me.m_oMeFormDocumentosTitularesCode.MenuRefrescar(sender, e)


        Catch ex As LogSavedException
            ' A LogSavedException is only shown with its message and is not logged again.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is first written to the remote log and then reported with the
            ' default error text only.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Load is raised after the constructor has finished, so the code-behind object already exists
    ''' when this handler runs.
    ''' </summary>
    Private Sub FormDocumentosTitulares_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Call Me.m_oMeFormDocumentosTitularesCode.FormDocumentosTitulares_Load()


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs for each cell the grid paints, so an error thrown here opens a message box during
    ''' painting.
    ''' </summary>
    Private Sub GridDocumentosTitulares_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridDocumentosTitulares.PrepareViewStyleInfo
        Try
            Call Me.m_oMeFormDocumentosTitularesCode.GridDocumentosTitulares_PrepareViewStyleInfo(e)


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The Aceptar button saves by calling buttonGuardar_Click on the code-behind object.
    ''' </summary>
    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            Call Me.m_oMeFormDocumentosTitularesCode.buttonGuardar_Click()


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Call Me.m_oMeFormDocumentosTitularesCode.buttoncancelar_Click()


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the code-behind object and passed on to the base form's OnFormShow with the form
    ''' and its child flag.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormDocumentosTitularesCode.FormShow
        Try
            MyBase.OnFormShow(frm, bTieneHijos)


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the grid's own sender and row arguments unchanged, so the code-behind object acts on
    ''' the real insert event.
    ''' </summary>
    Private Sub GridDocumentosTitulares_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridDocumentosTitulares.RowInserting
        Try
            Call Me.m_oMeFormDocumentosTitularesCode.Grid_RowInserting(sender, e)


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The base call sets the texts from the resource keys, which would also set the plain
            ' title from TextDocumentosTitulares. The next line then replaces that title.
            MyBase.ChangeLanguage(oMultiLanguage)
            ' For example, with a resource text T and the code "E-12", the title becomes "T E-12".
            Me.Text = ResourcesPool.GetString("TextDocumentosTitulares") & " " & Me.ExpedienteCodigo

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same work as the context menu's refresh entry, with the same sender and arguments.
    ''' </summary>
    Private Sub buttonRefrescar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonRefrescar.Click
        Try
            Call Me.m_oMeFormDocumentosTitularesCode.MenuRefrescar(sender, e)


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
