' Shows the list of downloaded reports in a grid and offers a context menu to open the selected
' report, open the reports folder or refresh the list. The form itself only wires the screen: the
' constructor sets resource keys and builds the menu, and every menu action, grid double-click,
' load and language change is handed to the FormInformesDescargadosCode instance created with this
' form. Each handler catches LogSavedException and shows its message with the default error. Any
' other exception is logged remotely first, and then only the default error is shown.
Imports Generic.Log
Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.ServiceComponents

Public Class FormInformesDescargados
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

    ''' <summary>
    ''' Created in a field initializer with Me, which VB runs right after MyBase.New, so the helper
    ''' receives the form being built and keeps it to reach the grid and labels.
    ''' </summary>
    Private m_oMeFormInformesDescargados As FormInformesDescargadosCode = New FormInformesDescargadosCode(Me)

    'Objetos de tipo Menú Contextual
    Private m_WXPcontextMenu As WinXPContextMenuGroup

#Region "Form loading process"

    ''' <summary>
    ''' SetResourceKeys assigns keys to labels that InitializeComponent creates, so that call has to
    ''' come first; the context menu is built once here and reused for the life of the form.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        ' Se establecen las claves de los recursos traducibles
        SetResourceKeys()

        'Se inicia el menú contextual para esta página.
        InitWXPContextMenu()

    End Sub


#End Region

#Region "Implementation of IResourceKeys"

    ''' <summary>
    ''' The folder label gets the TextStringVacio key because its visible text is the reports folder
    ''' path, which the helper writes on load and again after each language change.
    ''' </summary>
    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        ResourceKeyForText = "TextInformesDescargados"

        WinLabelInformativo.ResourceKeyForText = "TextPulseInforme"
        WinLabelCarpetaInformes.ResourceKeyForText = "TextStringVacio"
    End Sub

#End Region

#Region "Implementation of IContextMenuProvider"

    ''' <summary>
    ''' Returns the same menu group built in the constructor on every read.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds one menu titled by the TextMenuInformes key, with three items, each bound by its
    ''' resource key to a handler in this form.
    ''' </summary>
    Private Sub InitWXPContextMenu()

        Dim iMenuItem As WinXPContextMenuItem

        m_WXPcontextMenu = New WinXPContextMenuGroup

        'Creamos el aspecto final
        Dim oContextMenu As WinXPContextMenu = New WinXPContextMenu()
        oContextMenu.ResourceKeyForText = "TextMenuInformes"

        'Construimos el menú contextual
        'Item Abrir Informe
        oContextMenu.AddMenuItem("TextAbrirInforme", AddressOf AbrirInformes)
        'Item Mi Carpeta
        oContextMenu.AddMenuItem("TextMiCarpetaInformes", AddressOf MiCarpeta)
        'Item Refrescar
        iMenuItem = oContextMenu.AddMenuItem("TextRefrescarListaInformes", AddressOf Refrescar)
        ' Refresh is the only item whose return value is kept, so it is the only one that gets a
        ' picture.
        iMenuItem.ResourceKeyForPicture = "imgRefrescar"
        iMenuItem.PictureVisible = True

        'Añadimos los menus
        m_WXPcontextMenu.AddContextMenu(oContextMenu)

    End Sub

    ''' <summary>
    ''' Opens the report on the grid's current row, the same call that a double-click on the grid
    ''' makes.
    ''' </summary>
    Private Sub AbrirInformes(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormInformesDescargados.AbrirInformesSeleccionados()

        Catch oLogSavedException As LogSavedException
            ' The helper has already logged a LogSavedException, so only its message is shown
            ' here; other exceptions are logged remotely and then shown only as the default error.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the reports folder that the helper resolved during load.
    ''' </summary>
    Private Sub MiCarpeta(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormInformesDescargados.AbrirCarpeta()

        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the report list; RefrescarPantalla also reaches it when the form is in Edit mode.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormInformesDescargados.Refrescar()

        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Loading"

    ''' <summary>
    ''' Load is passed to the helper, which resolves the reports folder, shows its path and loads
    ''' the list into the grid.
    ''' </summary>
    Private Sub FormInformesDescargados_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormInformesDescargados.FormInformesDescargados_Load()

        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    'HANDLE REGION

    Private Sub WinDataGridInformes_RowClick(ByVal sender As Object, ByVal dRow As System.Data.DataRow) Handles WinDataGridInformes.RowClick

    End Sub

    ''' <summary>
    ''' Double-clicking the grid behaves like the open-report menu item.
    ''' </summary>
    Private Sub WinDataGridInformes_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinDataGridInformes.DoubleClick
        Try
            m_oMeFormInformesDescargados.AbrirInformesSeleccionados()

        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The base change runs first, and then the helper writes the folder path back into its label,
    ''' so the path stays visible in the new language.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)

            m_oMeFormInformesDescargados.ChangeLanguage(oMultiLanguage)

        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes only while DisplayMode is Edit; in any other mode only the cursor reset runs.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' dataGrid para refrescar pueden venir de dos sitios bien de un menu contextual o bien
            ' del display mode de la grid
            If (Me.DisplayMode = DisplayModes.Edit) Then
                ' The wait cursor stays until the Finally block restores the default one, which
                ' happens whether or not Refrescar fails.
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Refrescar(sender, e)
            End If
        Catch oLogSavedException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogSavedException.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
