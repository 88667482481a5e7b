' Shows and manages the phases of one document within one case file: a partial form that builds a
' right-click menu and hands all data work to a FormFasesESSCode helper held in m_frmFormCode. The
' two-argument constructor must run first: it stores the ids, derives FormId, creates the helper
' and only then calls DoInit to build controls, resource keys and the menu. Every handler uses the
' same two catches: a LogSavedException only shows its message, and any other exception is logged
' remotely before a generic error is shown. Load marks the form as loaded, and ChangeLanguage
' checks that flag before rebuilding the title and list view.
Option Strict On
Option Explicit On

Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Partial Public Class FormFasesESS
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' Returned through WinContextMenu; it stays Nothing until InitWXPContextMenu runs, and if a
    ''' menu call throws it can hold a group with no menu added.
    ''' </summary>
    Private m_WXPContextMenu As Gui.Forms.WinXPContextMenuGroup

#Region "Variables Privadas"
    ''' <summary>
    ''' Set only after the helper's load returns without throwing, so ChangeLanguage never touches
    ''' the helper's list view before data is loaded.
    ''' </summary>
    Private m_bfrmLoaded As Boolean
    Private m_iIdDocumento As Integer
    Private m_iIdExpediente As Integer
#End Region

#Region "Variables Públicas"
    ''' <summary>
    ''' Friend rather than Private, so code elsewhere in the assembly can read and write these
    ''' directly as well as through the properties below.
    ''' </summary>
    Friend m_sNombreDocumento As String
    Friend m_dtFechaEntrada As Date
    Friend m_sFechaVisado As String
    Friend m_sExpedienteCodigo, m_sNombreCarpeta As String

#End Region

#Region "New"
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        m_iIdDocumento = iIdDocumento
        m_iIdExpediente = iIdExpediente

        ' Combines both ids so each case/document pair gets its own value, e.g. case 12 and
        ' document 7 give "FasesESS 12,7".
        FormId = "FasesESS " & CStr(m_iIdExpediente) & "," _
                                & m_iIdDocumento.ToString

        ' Created before DoInit so the helper exists when the menu and load handlers call into it.
        m_frmFormCode = New FormFasesESSCode(Me)

        DoInit()

    End Sub
#End Region

#Region "Propiedades Públicas"
    Public Property NombreDocumento() As String
        Get
            Return m_sNombreDocumento
        End Get
        Set(ByVal Value As String)
            m_sNombreDocumento = Value
        End Set
    End Property
    Public Property FechaEntrada() As Date
        Get
            Return m_dtFechaEntrada
        End Get
        Set(ByVal Value As Date)
            m_dtFechaEntrada = Value
        End Set
    End Property
    Public Property FechaVisado() As String
        Get
            Return m_sFechaVisado
        End Get
        Set(ByVal Value As String)
            m_sFechaVisado = Value
        End Set
    End Property
    ''' <summary>
    ''' Changing this after construction does not update FormId, which keeps the ids passed to the
    ''' constructor.
    ''' </summary>
    Public Property Id_Documento() As Integer
        Get
            Return m_iIdDocumento
        End Get
        Set(ByVal Value As Integer)
            m_iIdDocumento = Value
        End Set
    End Property
    Public Property Id_Expediente() As Integer
        Get
            Return m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_iIdExpediente = Value
        End Set
    End Property
    Public Property CodigoExpediente() As String
        Get
            Return m_sExpedienteCodigo
        End Get
        Set(ByVal Value As String)
            m_sExpedienteCodigo = Value
        End Set
    End Property
    Public Property NombreCarpeta() As String
        Get
            Return m_sNombreCarpeta
        End Get
        Set(ByVal Value As String)
            m_sNombreCarpeta = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Builds only the designer controls; resource keys, the menu and the helper are not set up on
    ''' this path.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' WithEvents is what lets the FormShow handler below attach; assigning a different instance
    ''' moves that handler to the new one.
    ''' </summary>
    Friend WithEvents m_frmFormCode As FormFasesESSCode


    ''' <summary>
    ''' The resource keys are assigned after InitializeComponent because the labels they target are
    ''' created there.
    ''' </summary>
    Private Sub DoInit()
        Me.InitializeComponent()
        Me.SetResourceKeys()

        InitWXPContextMenu()

    End Sub

    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPContextMenu
        End Get
    End Property

    Private Sub InitWXPContextMenu()
        Try
            Dim oMenuItem As WinXPContextMenu

            m_WXPContextMenu = New Gui.Forms.WinXPContextMenuGroup

            oMenuItem = New Gui.Forms.WinXPContextMenu
            oMenuItem.ResourceKeyForText = "TextESS"

            oMenuItem.AddMenuItem("TextNuevaFase", AddressOf Me.MenuNuevaFase)
            oMenuItem.AddMenuItem("TextEliminar", AddressOf Me.MenuFasesESSeliminar)
            oMenuItem.AddMenuItem("TextRefrescar", AddressOf Me.Refrescar)
            ' The index is positional, so reordering the AddMenuItem calls above changes which
            ' entry receives the picture.
            oMenuItem(2).ResourceKeyForPicture = "imgRefrescar"
            oMenuItem(2).PictureVisible = True


            m_WXPContextMenu.AddContextMenu(oMenuItem)

        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown; other
            ' exceptions are logged remotely first and then reported with the default text.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuNuevaFase(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmFormCode.MenuNuevaFase()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub



    Private Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmFormCode.Refrescar()


        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub MenuFasesESSeliminar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_frmFormCode.MenueliminarFaseESS()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormEstudioSeguridadySalud_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Runs DoInit only when the two-argument constructor was not used, since that
            ' constructor is the only place the helper is assigned.
            If m_frmFormCode Is Nothing Then DoInit()

            '----------------------------- Cargar datos ------------------------------
            Me.m_frmFormCode.FormEstudioSeguridadySalud_Load()

            ' Skipped if the helper's load throws, which leaves ChangeLanguage's refresh disabled
            ' for this form.
            m_bfrmLoaded = True
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the form the helper asks to show, along with its flag, on to the base OnFormShow.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmFormCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub listViewFases_ItemDblClick(ByVal sender As Object, ByVal dRow As System.Collections.ArrayList) Handles listViewFases.ItemDblClick
        Try
            ' The row list from the event is not passed on; the helper is called with no
            ' arguments.
            Me.m_frmFormCode.listViewFases_ItemDblClick()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Refreshes only in Edit display mode; in other modes nothing is reloaded, but Finally still
    ''' restores the cursor.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Me.DisplayMode = Gui.DisplayModes.Edit Then
                Me.Cursor = Cursors.WaitCursor
                Me.Refrescar(sender, e)
            End If
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The base runs first so its language change is applied before the title is
            ' overwritten below.
            MyBase.ChangeLanguage(oMultiLanguage)

            If m_bfrmLoaded Then
                ' Replaces the plain translated title with the same text plus the case code, e.g.
                ' a translated title "Fases" and code "E-1" give "Fases E-1".
                Me.Text = ResourcesPool.GetString("TextDocFaseSS") & " " & CodigoExpediente
                ' Rebuilding the list view's setup picks up the new language for its columns or
                ' headers.
                m_frmFormCode.ConfiguracionListView()

            End If
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns keys rather than text; the title key here is the same one ChangeLanguage combines
    ''' with the case code once the form is loaded.
    ''' </summary>
    Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            Me.ResourceKeyForText = "TextDocFaseSS"
            Me.labelCarpeta.ResourceKeyForText = "TextCarpeta"
            Me.labelNombreCarpeta.ResourceKeyForText = "TextNombreCarpeta"
            Me.labelCodigoExpediente.ResourceKeyForText = "TextlabelCodigo"
            Me.labelExpediente.ResourceKeyForText = "TextExpediente"
            Me.labelFases.ResourceKeyForText = "TextFases"
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


End Class
