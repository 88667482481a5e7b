' Partial form that shows the reparto grid and hands every action to a FormRepartoVDCode helper,
' which receives this form in its constructor. The constructor builds the controls, assigns
' resource keys, builds the context menu, then sets FormId, the title and the current language, in
' that order. Load, Cancelar and the Refrescar menu item all call the helper's FormRepartoVD_Load,
' so each of them reloads the data; Guardar, Editar and grid cell styling call their own helper
' methods. Every handler wraps its call the same way: a LogSavedException shows its message beside
' the default error, and any other exception is first saved to the remote log and then reported
' with the default error only. RefrescarPantalla refreshes only while WinMenuRefrescar is enabled,
' so that menu item also controls this external refresh path.
Partial Class FormRepartoVD
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

#Region "Members"

    Protected Friend WXPcontextMenuGroup As Gui.Forms.WinXPContextMenuGroup

    Protected m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

    ''' <summary>
    ''' Holds the language that was active when the constructor ran, taken from
    ''' ResourcesPool.ActualLanguage after the title was loaded.
    ''' </summary>
    Private m_iCurrentLanguage As Integer

    ''' <summary>
    ''' Becomes True only if the helper's load routine returns without throwing, so it stays False
    ''' when loading fails.
    ''' </summary>
    Friend m_bFormLoaded As Boolean

    Friend WithEvents WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem
    Friend WithEvents WinMenuEditar As Gui.Forms.WinXPContextMenuItem

    ''' <summary>
    ''' VB runs field initializers after MyBase.New and before the rest of the constructor, so the
    ''' helper is created before InitializeComponent has built the controls.
    ''' </summary>
    Friend WithEvents m_oMeFormRepartoVD As FormRepartoVDCode = New FormRepartoVDCode(Me)

#End Region

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        ' Must follow InitializeComponent because it writes to buttonGuardar and buttonCancelar,
        ' which exist only after that call; InitWXPContextMenu must run before RefrescarPantalla
        ' can read WinMenuRefrescar.
        Me.SetResourceKeys()
        Me.InitWXPContextMenu()
        Me.FormId = "RepartoVD"
        ' The title uses the same resource key, TextRepartoVD, as the caption of the context menu.
        Me.Text = Generic.Resources.ResourcesPool.GetString("TextRepartoVD")
        m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage

    End Sub

#Region "Metodos Rutinarios"
    ''' <summary>
    ''' Redefine el metodo ChangeLanguage para que se hace cargo de los controles cuyo texto
    ''' debe mostrarse en el idioma actual.
    ''' </summary>
    ''' <param name="oMultiLanguage">objeto ResourcesPool (Generic.Resources.ResourcesPool)
    ''' que contiene la configuracion de idioma</param>
    ''' <remarks>Utiliza el método ChangeLanguage heredado de la base.</remarks>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The base class does the language switch; this override only adds the form's standard
            ' error reporting.
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch oLogEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            ' Only the keys are set here; the text shown on the buttons comes from the key in the
            ' current language through the resource mechanism.
            Me.buttonGuardar.ResourceKeyForText = "TextGuardar"
            Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
        Catch oLogEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Menu contextual"

    ''' <summary>
    ''' Devuelve el menu contextual del formulario, creado en InitWXPContextMenu().
    ''' Los menus contextuales son todos de acciones dinamicas. Su texto se carga
    ''' del archivo de idiomas mediante su clave de recurso.
    ''' </summary>
    ''' <remarks>
    ''' - Para añadir elementos al menu contextual, en primer lugar añadimos su 
    ''' definicion a la coleccion de miembros en la cabecera del formulario.
    ''' - Luego, para inicializarlo, se añaden las lineas correspondientes 
    ''' en la zona de codigo de inicialización, metodo InitWXPContextMenu().
    ''' - No olvidar crear los manejadores de eventos Click o Check, segun
    ''' el tipo, que se desencadenarán para cada uno. 
    ''' </remarks>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            ' Returns Nothing if InitWXPContextMenu threw before the group was assigned.
            Return m_WXPcontextMenu
        End Get
    End Property

    Protected Overridable Sub InitWXPContextMenu()

        Try
            ' Builds one group holding one menu with two items; the items get their click handlers
            ' through AddressOf rather than Handles clauses.
            Me.m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup()

            Dim oMenuClase As New Gui.Forms.WinXPContextMenu

            oMenuClase.ResourceKeyForText = "TextRepartoVD"
            Me.WinMenuEditar = oMenuClase.AddMenuItem("TextEditar", AddressOf Editar)

            Me.WinMenuRefrescar = oMenuClase.AddMenuItem("TextRefrescar", AddressOf Refrescar)
            ' Only the refresh item gets a picture; the edit item shows text only.
            Me.WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
            Me.WinMenuRefrescar.PictureVisible = True

            ' If an exception is raised before this point, the group stays empty and the menu
            ' fields may still be Nothing.
            Me.m_WXPcontextMenu.AddContextMenu(oMenuClase)


        Catch oLogEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Eventos generados por controles"
    ''' <summary>
    ''' Handles the form's own Load event although its name mentions another form.
    ''' </summary>
    Private Sub FormGestionVisado_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormRepartoVD.FormRepartoVD_Load()
            m_bFormLoaded = True
        Catch oLogEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' Cancel does not close the form; it discards changes on screen by running the same
            ' reload used at load time.
            m_oMeFormRepartoVD.FormRepartoVD_Load()
        Catch oLogEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            ' Saving is handled entirely by the helper; this handler adds only error reporting.
            m_oMeFormRepartoVD.buttonGuardar_Click()
        Catch oLogEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Editar(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            ' Runs when the Editar context-menu item is clicked, wired in InitWXPContextMenu.
            m_oMeFormRepartoVD.MenuEditar()

        Catch oLogEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Public so RefrescarPantalla can reuse it; it reloads exactly as the Load event does.
    ''' </summary>
    Public Overloads Sub Refrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            m_oMeFormRepartoVD.FormRepartoVD_Load()
        Catch oLogEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The grid raises this event for each cell it paints, so the helper runs often and must change
    ''' the style through the event arguments it is given.
    ''' </summary>
    Private Sub GridRepartoVD_PrepareViewStyleInfo(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridRepartoVD.PrepareViewStyleInfo
        Try
            m_oMeFormRepartoVD.GridRepartoVD_PrepareViewStyleInfo(e)
        Catch oLogEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

    Public Overrides Sub RefrescarPantalla(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' If the refresh menu item is disabled, this call does nothing, and the Finally block
            ' still resets the cursor.
            If WinMenuRefrescar.Enabled Then
                Cursor = Cursors.WaitCursor
                Refrescar(sender, e)
            End If
        Catch oLogEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oLogEx.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            ' Runs on every path, including a skipped refresh or an error, so the wait cursor
            ' never stays on.
            Cursor = Cursors.Default
        End Try
    End Sub

End Class
