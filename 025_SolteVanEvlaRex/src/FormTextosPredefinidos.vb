' Windows Forms screen for predefined texts grouped by type, where the form itself only wires
' events and all real work is delegated to a FormTextosPredefinidosCode companion built with a
' reference to this form. Each menu action and control event forwards to the companion inside the
' same wrapper: a LogSavedException shows its message under the default error, while any other
' exception is first written to the remote log file and then a generic error is shown. The flag
' m_bYaFormLoad is the state shared between handlers, holding back combo-box and language changes
' until Load has finished. The companion raises FormShow, which the form passes on to its
' inherited OnFormShow.
Imports Generic
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports System.Windows.Forms

Partial Public Class FormTextosPredefinidos
    Implements Generic.Resources.IResourceKeys
    Implements IContextMenuProvider

#Region "Declaración de variables"
    ''' <summary>
    ''' Friend so code elsewhere in the assembly can read or set the type being shown; nothing in
    ''' this file assigns it.
    ''' </summary>
    Friend TipoTextoMostrado As TiposTexto

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on m_oMeFormTextosPredefinidos_FormShow can
    ''' subscribe. VB runs field initializers right after MyBase.New(), so the companion is built
    ''' before InitializeComponent and the designer controls do not exist yet when its constructor
    ''' runs.
    ''' </summary>
    Dim WithEvents m_oMeFormTextosPredefinidos As FormTextosPredefinidosCode = New FormTextosPredefinidosCode(Me)
    ''' <summary>
    ''' Set to True only when the companion's Load work returns normally; if it throws, the flag
    ''' stays False and later combo and language changes are never forwarded.
    ''' </summary>
    Private m_bYaFormLoad As Boolean

    ''' <summary>
    ''' Values are explicit and start at 1, so no member maps to 0, the default of an unset
    ''' TiposTexto.
    ''' </summary>
    Enum TiposTexto
        Deficiencia = 1
        Carta = 2
        Aviso = 3
        Texto = 4
    End Enum
#End Region

#Region " Contructor "

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Pasos imprescindibles para que aparezca multilenguaje automático
        SetResourceKeys()

        ' Runs after SetResourceKeys, so the menu is built once the form's own resource keys are
        ' set; the menu items carry their own keys.
        InitWXPContextMenu()

    End Sub

#End Region


#Region "Pasos imprescindibles para que aparezca multilenguaje automático"
    ''' <summary>
    ''' Only the title and the type label get resource keys here; ChangeLanguage relies on these
    ''' keys to retranslate the form.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        'Poner aquí el resourcekey del título del formulario.
        MyBase.ResourceKeyForText = "TextTextosPredefinidos"

        'Poner aquí los resourcekey de las etiquetas y las categorías de agenda.
        Me.WinLabelTiposTextos.ResourceKeyForText = "TextLabelTextosPredefinidos"

    End Sub
#End Region

#Region "Funciones IContextMenuProvider"

    Private m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' Returns the group built by InitWXPContextMenu; because the constructor always calls that
    ''' method, it is set for any constructed form.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Kept as fields, unlike the New item, so their Enabled state can be changed after the menu is
    ''' built.
    ''' </summary>
    Friend menuEditar As WinXPContextMenuItem
    Friend menuBorrar As WinXPContextMenuItem

    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup
        Dim oMenu As WinXPContextMenu

        'Practicamente todos los formularios tienen, al menos, un menu, en los formularios de detalle solemos agregar dos
        'Notese que podemos usar un resource key o el texto directamente, recordad que si se usa un resource key lo mejor es
        'ponerle en el diseñador del menu (Propiedad ResourceKeyForText), de esa forma, cuando se cambie el idioma de la aplicación,
        'los menus cambiarán.
        'Al menú se le puede definir que le lance un evento o bien que sólo sirva como subtítulo de los menús que le cuelgan.

        oMenu = New WinXPContextMenu
        oMenu.ResourceKeyForText = "TextTextosPredefinidos"
        ' The New item's return value is discarded, so it stays enabled at all times.
        oMenu.AddMenuItem("TextNuevo", AddressOf MenuNuevo)
        menuEditar = oMenu.AddMenuItem("TextEditar", AddressOf MenuEditar_Click)
        menuBorrar = oMenu.AddMenuItem("TextEliminar", AddressOf MenuBorrar_Click)

        m_WXPcontextMenu.AddContextMenu(oMenu)
        ' Edit and Delete start disabled; the Friend fields let other code turn them on later.
        menuEditar.Enabled = False
        menuBorrar.Enabled = False
    End Sub

    Private Sub MenuNuevo(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oMeFormTextosPredefinidos.MenuNuevo()


        Catch ex As Generic.Log.LogSavedException
            ' LogSavedException carries a message for the user, so it is shown as is and not
            ' logged again; any other exception is logged remotely first and only the default
            ' error is shown.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEditar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oMeFormTextosPredefinidos.MenuEditar()


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuBorrar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oMeFormTextosPredefinidos.MenuEliminar()


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region


    Private Sub FormTextosPredefinidos_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_bYaFormLoad = False
            ' The flag is cleared before the companion's load so that events raised while controls
            ' are filled are treated as not yet loaded.
            m_oMeFormTextosPredefinidos.FormTextosPredefinidos_Load()
            m_bYaFormLoad = True
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the combo handler, this forwards without checking m_bYaFormLoad, so selection changes
    ''' during loading still reach the companion.
    ''' </summary>
    Private Sub ListViewTextos_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinListViewTextos.SelectedIndexChanged
        Try
            m_oMeFormTextosPredefinidos.ListViewTextos_SelectedIndexChanged()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonEliminar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonNuevo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinComboBoxTipos_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinComboBoxTipos.SelectedValueChanged
        Try

            ' Filling or selecting the combo during load raises SelectedValueChanged; the guard
            ' keeps those early events from reloading the list before Load has completed.
            If m_bYaFormLoad Then
                m_oMeFormTextosPredefinidos.WinComboBoxTipos_SelectedValueChanged()
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    'No borrar este sub, es para que cuando cambie el idioma de la aplicación se 
    'recarguen todos los menús y demás controles atados al IResourceManager.
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try
            ' The base class retranslates the keyed controls first; the companion is only called
            ' once Load has finished, so it is never asked to refresh data it has not loaded.
            MyBase.ChangeLanguage(oMultiLanguage)
            If m_bYaFormLoad Then
                m_oMeFormTextosPredefinidos.ChangeLanguage(oMultiLanguage)
            End If
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub winListViewTextos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinListViewTextos.DoubleClick
        Try
            ' Does the same as the Edit menu item but calls the companion directly, whether or not
            ' menuEditar is enabled.
            m_oMeFormTextosPredefinidos.MenuEditar()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub m_oMeFormTextosPredefinidos_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormTextosPredefinidos.FormShow
        Try
            ' Passes the form and its child flag raised by the companion to the inherited
            ' OnFormShow, so opening other forms goes through the base form's logic.
            OnFormShow(frm, bTieneHijos)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
End Class
