''' <summary>
''' A window for administering user roles and permissions, in which the form handles only wiring and
''' error display. Every event (load, list click, column click, the three buttons and the context
''' menu entry) is forwarded to a FormAdminSeguridadCode instance that holds a reference to the
''' form. Each forwarded call is wrapped in the same handler: a LogSavedException shows the default
''' error with its message, and any other exception is first saved to the remote log and then shown
''' as the default error without detail. The constructor builds the controls, assigns resource keys
''' for the texts and creates the context menu that IContextMenuProvider exposes. A flag records
''' whether loading succeeded, so later language changes refresh the helper only after a successful
''' load.
''' </summary>
Public Class FormAdminSeguridad
    Implements Generic.Resources.IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' Created once in InitWXPContextMenu during construction and returned unchanged by
    ''' WinContextMenu.
    ''' </summary>
    Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

    '-----------------------------------
    ' ATRIBUTOS
    Private m_oMeFormAdminSeguridadCode As New FormAdminSeguridadCode(Me)
    ''' <summary>
    ''' True only when the helper's load returned without throwing; a failed load leaves it False
    ''' for the rest of the form's life.
    ''' </summary>
    Private m_bYaFormLoad As Boolean

    ' INICIALIZACION FORMULARIO
    '------------------------------------------------------------------
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        ' Must follow InitializeComponent because it sets properties on the labels and buttons
        ' created there.
        SetResourceKeys()
        InitWXPContextMenu()
    End Sub

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextAdministracionPermisos"

        Me.LabelRoles.ResourceKeyForText = "TextRoles"
        Me.LabelPerPermisos.ResourceKeyForText = "TextPermisos"
        Me.LabelRoles.ResourceKeyForText = "TextRoles"
        Me.WinButtonAnadirRol.ResourceKeyForText = "TextButtonAnadirRol"
        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.WinButtonCancelar.ResourceKeyForText = "TextCancel"
    End Sub

    ' MENU CONTEXTUAL
    '------------------------------------------------------------------
#Region "Menús contextuales"

    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
        Dim WXPCM As Gui.Forms.WinXPContextMenu

        WXPCM = New Gui.Forms.WinXPContextMenu
        WXPCM.ResourceKeyForText = "TextPermisos"
        ' Selecting this item raises MenuEditarPermisos with the menu's sender and event
        ' arguments.
        WXPCM.AddMenuItem("TextEditarPermisos", AddressOf MenuEditarPermisos)
        Me.m_WXPcontextMenu.AddContextMenu(WXPCM)
    End Sub

#End Region

    ' METODOS PRIVADOS DE EVENTOS
    '------------------------------------------------------------------
#Region "Métodos privados de eventos"

    Private Sub FormAdminSeguridad_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Reset first so that a reload which throws partway leaves the form marked as not
            ' loaded.
            m_bYaFormLoad = False
            m_oMeFormAdminSeguridadCode.FormAdminSeguridad_Load(sender, e)
            ' Skipped when the helper throws, because control jumps straight to a Catch block.
            m_bYaFormLoad = True
        Catch ex As Generic.Log.LogSavedException
            ' Here the exception was already logged elsewhere, so only its message is shown.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Logging comes before the dialog so the error is recorded even if the user never
            ' dismisses the message.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Calls the base first so text bound through resource keys is updated, then lets the helper
    ''' refresh whatever it fills in itself.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            ' Prevents the helper from refreshing content that was never populated, for example
            ' when the language changes before Load or after a failed load.
            If m_bYaFormLoad Then
                m_oMeFormAdminSeguridadCode.ChangeLenguage()
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEditarPermisos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The context menu routes to this helper method, so the helper decides what editing is
            ' opened.
            m_oMeFormAdminSeguridadCode.MenuEditarDatosPersonales()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinListViewUsuarios_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinListViewUsuarios.Click
        Try
            ' Only the helper receives the click; the form passes no sender or arguments, so the
            ' helper must read the selection from the list itself.
            m_oMeFormAdminSeguridadCode.ListViewUsuarios_Click()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            ' Closing or discarding changes is left entirely to the helper; the form adds only
            ' error reporting.
            m_oMeFormAdminSeguridadCode.WinButtonCancelar_Click()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonAnadirRol_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonAnadirRol.Click
        Try
            ' Any new role data is handled inside the helper; this handler neither refreshes the
            ' lists nor checks the result.
            m_oMeFormAdminSeguridadCode.WinButtonAnadirRol_Click()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            ' Any failure while accepting is reported through the same dialog but does not stop
            ' the form from staying open.
            m_oMeFormAdminSeguridadCode.WinButtonAceptar_Click()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinListViewUsuarios_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles WinListViewUsuarios.ColumnClick
        Try
            ' Unlike the other handlers, this one passes sender and e so the helper can read which
            ' column was clicked (e.Column).
            m_oMeFormAdminSeguridadCode.WinListViewUsuarios_ColumnClick(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
