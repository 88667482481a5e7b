' Provides the window for listing authenticated copies, both pending and processed, and for acting
' on them. The form does almost no work itself: grid events, the search button and the
' context-menu items all pass straight to a FormDocumentacionCopiaAutenticadaCode instance that
' the constructor creates. Every handler uses the same error pattern. A LogSavedException has
' already been logged, so it only shows its message. Any other exception is first saved to the
' remote log and then reported with the default error text. The constructor rethrows instead of
' showing an error. The form's Load event runs the code object's load step and then Cancelar,
' which resets the edit state and refreshes the pending list.
Imports Generic.Resources
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui.Forms
Imports Gui
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex
Imports Syncfusion
Imports WinControls.ListView

Public Class FormDocumentacionCopiaAutenticada
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

    Private m_iIdTipoDocumentoTitulo As Integer

#Region " Constructores "

    ''' <summary>
    ''' Order matters here: the designer controls must exist before resource keys are assigned, and
    ''' the code object must exist before the menu is built, because every menu callback
    ''' dereferences m_oMeFormCode.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        ' Failures here are rethrown rather than shown, so the caller creating the form sees a
        ' LogSavedException, and the error is logged only once.
        Try

            SetResourceKeys()

            'Form implements

            Me.m_oMeFormCode = New FormDocumentacionCopiaAutenticadaCode(Me)

            InitWinXPContextMenu()

            Me.FormId = "CopiaAutenticada"
            ' The form title is read directly from the resource pool, because the form text has no
            ' resource key of its own; SetResourceKeys does the same.
            Me.Text = ResourcesPool.GetString("TextCopiaAutenticada")

        Catch ex As LogSavedException

            Throw ex

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New LogSavedException

        End Try

    End Sub

#End Region

#Region " Métodos privados "
    ''' <summary>
    ''' Assigns resource keys to the labels and buttons so that they translate themselves. Like the
    ''' constructor, it rethrows instead of showing a message, because it is called during
    ''' construction.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Try
            Me.Text = ResourcesPool.GetString("TextCopiaAutenticada")
            Me.labelPendientes.ResourceKeyForText = "TextCopiasAutenticadasPendientes"
            Me.LabelProcesadas.ResourceKeyForText = "TextCopiasAutenticadasProcesadas"
            Me.labelCol.ResourceKeyForText = "TextCol"
            Me.labelExp.ResourceKeyForText = "TextColumnExpediente_Codigo"
            Me.labelFechaFinal.ResourceKeyForText = "TextFechaFinal"
            Me.labelFechaInicial.ResourceKeyForText = "TextFechaInicial"

            'MenuItems
            Me.Text = ResourcesPool.GetString("TextCopiaAutenticada")

            'Buttons
            Me.buttonCancelar.ResourceKeyForText = "TextCancelar"
            Me.ButtonBuscar.ResourceKeyForText = "TextBuscar"


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' After the base class retranslates the keyed controls, this re-sets the title and the grid
    ''' headers, which do not follow resource keys. The header texts are fixed literals, not looked
    ''' up.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try

            MyBase.ChangeLanguage(oMultiLanguage)

            ' Traducimos los textos que no manejan multilenguaje
            Text = ResourcesPool.GetString("TextCopiaAutenticada")

            ' The binder's columns exist only once a data source is bound, so before the first
            ' refresh no headers are touched. Column 12 of the processed grid is addressed by
            ' position, so changing the column layout shifts which header is renamed.
            If Not Me.GridProcesados.Binder.DataSource Is Nothing Then

                Me.GridProcesados.Binder.InternalColumns(12).HeaderText = "Procesado"
                Me.GridProcesados.Binder.InternalColumns(0).HeaderText = "Id"
                Me.GridPendientes.Binder.InternalColumns(0).HeaderText = "Id"


            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the code object's load first, then Cancelar with Nothing arguments, so that the form
    ''' opens in the non-editing state with the pending list already refreshed.
    ''' </summary>
    Private Sub FormDocumentacionCopiaAutenticada_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_oMeFormCode.FormDocumentacionCopiaAutenticadaCode_Load()
            Me.Cancelar(Nothing, Nothing)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Propiedades del formulario "

    ' The winstructure objects
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            ' Returns the group built by InitWinXPContextMenu; it is Nothing until that method has
            ' run.
            Return Me.m_WinXPcontextMenu
        End Get
    End Property

    Protected m_WinXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' Builds the menu as separate groups. The first holds edit, verify and process, the second
    ''' delete, and the third refresh. A fourth group, for reading an authenticated copy, is added
    ''' only when the current user has the ComprobarCopiaAutenticada permission.
    ''' </summary>
    Protected Overridable Sub InitWinXPContextMenu()

        Try

            m_WinXPcontextMenu = New WinXPContextMenuGroup()

            ' XP context menu
            Dim _ContextXPMenu As WinXPContextMenu
            ' Create a menu item
            _ContextXPMenu = New WinXPContextMenu()
            _ContextXPMenu.ResourceKeyForText = "TextVacio"
            ' m_oWCMVerificar first receives the edit item and is then overwritten by the verify
            ' item, so the picture and Enabled settings below apply to the verify item, and the
            ' edit item is not kept in any field.
            m_oWCMVerificar = _ContextXPMenu.AddMenuItem("Texteditar", AddressOf Menueditar)
            m_oWCMVerificar = _ContextXPMenu.AddMenuItem("Textverificar", AddressOf Menuverificar)
            m_oWCMVerificar.ResourceKeyForPicture = "imgCorrecto"
            m_oWCMVerificar.PictureVisible = True
            m_oWCMProcesar = _ContextXPMenu.AddMenuItem("TextProcesar", AddressOf MenuProcesar)

            ' Initial state: verify starts disabled and process enabled; Cancelar restores this
            ' same pairing later.
            m_oWCMVerificar.Enabled = False
            m_oWCMProcesar.Enabled = True

            m_WinXPcontextMenu.AddContextMenu(_ContextXPMenu)

            _ContextXPMenu = New WinXPContextMenu()
            _ContextXPMenu.ResourceKeyForText = "TextVacio"
            ' The group is added before its item, which works because the group holds the menu
            ' object itself, so later AddMenuItem calls still show up.
            m_WinXPcontextMenu.AddContextMenu(_ContextXPMenu)

            m_oWCMEliminar = _ContextXPMenu.AddMenuItem("TextEliminar", AddressOf Menueliminar)

            _ContextXPMenu = New WinXPContextMenu()
            _ContextXPMenu.ResourceKeyForText = "TextVacio"
            m_WinXPcontextMenu.AddContextMenu(_ContextXPMenu)


            m_oWCMRefrescar = _ContextXPMenu.AddMenuItem("TextRefrescar", AddressOf Menurefrescar)
            m_oWCMRefrescar.ResourceKeyForPicture = "imgRefrescar"

            ' Comprobar si el usuario tiene permisos para dar entrada a copias autenticadas

            If Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.ComprobarCopiaAutenticada) Then
                _ContextXPMenu = New WinXPContextMenu()
                _ContextXPMenu.ResourceKeyForText = "TextVacio"
                m_WinXPcontextMenu.AddContextMenu(_ContextXPMenu)
                _ContextXPMenu.AddMenuItem("TextLecturaCopiaAutenticada", AddressOf Menucomprobar)
            End If
        Catch ex As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try


    End Sub

    ' The context menu items
    Friend m_oWCMRefrescar As WinXPContextMenuItem
    ''' <summary>
    ''' These references are kept so that Cancelar and the code object can enable or disable
    ''' individual items as the editing state changes.
    ''' </summary>
    Friend m_oWCMVerificar As WinXPContextMenuItem
    Friend m_oWCMProcesar As WinXPContextMenuItem
    Friend m_oWCMEliminar As WinXPContextMenuItem

    ''' <summary>
    ''' On a generic failure the requested mode is converted to a string and sent along to the
    ''' remote log, to help diagnosis.
    ''' </summary>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)
        Try
            MyBase.ChangeDisplayMode(iMode)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, CStr(iMode))
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This and the other menu handlers below only forward to the matching method on the code
    ''' object, wrapped in the form's usual error handling.
    ''' </summary>
    Private Sub Menurefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormCode.MenuRefrescar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuProcesar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormCode.MenuProcesar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Menuverificar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormCode.MenuVerificar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Menueditar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormCode.MenuEditar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Menueliminar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormCode.MenuEliminar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The search button also goes through the code object; the date and expediente filter labels
    ''' suggest the filter fields it reads, but the values are collected there, not here.
    ''' </summary>
    Private Sub ButtonBuscar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonBuscar.Click
        Try
            m_oMeFormCode.MenuBuscar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Both cell-click handlers reset the cursor on failure, in case the code object changed it
    ''' before the error and did not restore it.
    ''' </summary>
    Private Sub Grid_CellClick_Pendientes(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridPendientes.CellClick
        Try
            m_oMeFormCode.Grid_CellClick_Pendientes(sender, e)
        Catch ex As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub Menucomprobar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormCode.MenuComprobar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The two grids share one styling method on the code object, which tells them apart by the
    ''' sender argument.
    ''' </summary>
    Private Sub Grid_PrepareViewStyleInfo2(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridProcesados.PrepareViewStyleInfo
        Try
            m_oMeFormCode.Grid_PrepareViewStyleInfo(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Grid_CellClick_Procesados(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridProcesados.CellClick
        Try
            m_oMeFormCode.Grid_CellClick_Procesados(sender, e)
        Catch ex As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub Grid_PrepareViewStyleInfo1(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridPendientes.PrepareViewStyleInfo
        Try
            m_oMeFormCode.Grid_PrepareViewStyleInfo(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Declared WithEvents so that the code object's FormShow event can be handled below.
    ''' </summary>
    Friend WithEvents m_oMeFormCode As FormDocumentacionCopiaAutenticadaCode

#End Region

    ' Cuando el grid pierde el foco debe quitar el render de combo
    Private Sub GridSuperficies_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles GridPendientes.CurrentCellControlLostFocus
        ' Called when the pending grid's cell control loses focus, so that the combo renderer is
        ' removed.
        Try
            Me.m_oMeFormCode.CurrentCellControlLostFocus(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ' Al cerrar el desplegable del grid de pendientes debe quitar el render de combo
    Private Sub GridPendientes_CurrentCellCloseDropDown(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.PopupClosedEventArgs) Handles GridPendientes.CurrentCellCloseDropDown
        Try
            ' Passes Nothing for the event args, because a dropdown close has no ControlEventArgs;
            ' the shared method has to tolerate a null second argument.
            Me.m_oMeFormCode.CurrentCellControlLostFocus(sender, Nothing)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves edit mode on the pending grid: editing off, selection display mode, verify disabled,
    ''' process and delete enabled, and the button panel disabled. Then it reloads the pending rows.
    ''' The load handler calls it before any click, so the menu items must already exist.
    ''' </summary>
    Private Sub Cancelar(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            Me.GridPendientes.EnableEdit = False
            Me.GridPendientes.ChangeDisplayMode(Gui.DisplayModes.EditSelection)
            Me.m_oWCMVerificar.Enabled = False
            Me.panelBotones.Enabled = False
            Me.m_oWCMProcesar.Enabled = True
            Me.m_oWCMEliminar.Enabled = True

            Me.m_oMeFormCode.RefrescarPendientes()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region " Manejadores de eventos "

    ''' <summary>
    ''' Relays the code object's request to show another form to the base OnFormShow, including
    ''' whether that form has children.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

End Class
