' A window for viewing and editing the Cargos of one colegiado, whose id it receives when it is
' built. The form owns only its controls, resource keys, context menu and title. Every event it
' handles is passed to a FormCargosCode instance, which is created at the end of the constructor
' and given this form. Each handler wraps that call the same way. A LogSavedException is shown
' through WinMsgForm.ShowError with ResourcesPool.DefaultError plus the exception's message. Any
' other exception is first saved to the remote log and then shown with DefaultError alone, so
' exceptions are reported here rather than passed to the caller.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Entidades

''' <summary>
''' Implements IResourceKeys through SetResourceKeys and IContextMenuProvider through the
''' WinContextMenu property.
''' </summary>
Public Class FormCargos
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

    ''' <summary>
    ''' The context menu group built by InitWXPContextMenu during construction and handed out
    ''' through WinContextMenu; it is Nothing until that call runs.
    ''' </summary>
    Friend m_WXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' The colegiado id passed to the constructor. It is set before InitializeComponent, so it
    ''' already holds its value when FormCargosCode is created.
    ''' </summary>
    Friend m_IdColegiado As Integer

    ''' <summary>
    ''' Receives every forwarded event. It stays Nothing until the constructor's last statement, so
    ''' every handler depends on construction having finished.
    ''' </summary>
    Dim m_frmFormCargosCode As FormCargosCode
    ''' <summary>
    ''' The title returned by FormTitle; it stays Nothing until EstablecerTitulo stores a value.
    ''' </summary>
    Dim m_sTitulo As String

    Sub New(ByVal Id_Colegiado As Integer)
        MyBase.New()
        m_IdColegiado = Id_Colegiado
        InitializeComponent()
        ' Runs after InitializeComponent because it sets properties on the labels, buttons and
        ' radio options that InitializeComponent creates.
        SetResourceKeys()
        ' Builds the context menu before the code object exists, so the menu is already available
        ' through WinContextMenu from that point on.
        InitWXPContextMenu()

        ' Created last so the code object gets a form whose controls, resource keys, context menu
        ' and colegiado id are all already in place.
        Me.m_frmFormCargosCode = New FormCargosCode(Me)

    End Sub

    Public Overrides ReadOnly Property FormTitle() As String
        Get
            ' Returns whatever EstablecerTitulo last stored, or Nothing if it has not been called
            ' yet.
            Return Me.m_sTitulo
        End Get
    End Property

#Region " Has Btn LoadTree"
#Region " WinContextMenu property"
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            ' The group is returned as the WinPanel that IContextMenuProvider asks for.
            Return m_WXPcontextMenu
        End Get
    End Property
#End Region

    ''*****************************************************************************
    ' Function Name   : InitWXPContextMenu
    ' Description     : Inicializa el Menu Contextual
    ''*****************************************************************************
    Protected Overridable Sub InitWXPContextMenu()


        ' A new group is created on each call, so calling this again replaces the menu instead of
        ' adding to it.
        m_WXPcontextMenu = New WinXPContextMenuGroup()
        Dim oMenu As New WinXPContextMenu()
        ' The heading is given as a resource key, TextVacio, not as literal text.
        oMenu.ResourceKeyForText = "TextVacio"
        ' The only item, keyed TextRefrescar, runs MenuRefrescar, which is the same path that
        ' RefrescarPantalla takes.
        oMenu.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)

        m_WXPcontextMenu.AddContextMenu(oMenu)

    End Sub

    '*****************************************************************************
    ' Function Name   : RefrescarPantalla
    '' Description     : metodo que ejecuta el menu refrescar
    '*****************************************************************************
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The wait cursor stays on for the whole refresh, and the Finally block puts back the
            ' default cursor even when an error is thrown.
            Me.Cursor = Cursors.WaitCursor
            ' MenuRefrescar catches and reports its own errors, so a failure inside Refrescar is
            ' shown there and does not reach the Catch blocks below.
            MenuRefrescar(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    '*****************************************************************************
    ' Function Name   : ShowDeleted_CheckedChanged
    '*****************************************************************************
    Private Sub ShowDeleted_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radioShowDeleted.CheckedChanged
        Try
            ' Runs on every CheckedChanged of radioShowDeleted, both when the option becomes
            ' checked and when it is cleared.
            Me.m_frmFormCargosCode.CheckShowDeleted()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '*****************************************************************************
    ' Function Name   : MenuRefrescar
    '*****************************************************************************

    Private Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Reached both from the context menu item and from RefrescarPantalla; in both cases
            ' the actual reload happens in the code object's Refrescar.
            Me.m_frmFormCargosCode.Refrescar()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '*****************************************************************************
    ' Function Name   : btCancel_Click
    '*****************************************************************************
    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btCancel.Click
        Try
            ' Cancel is handed to the code object's buttonExit_Click with the original sender and
            ' arguments.
            Me.m_frmFormCargosCode.buttonExit_Click(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '*****************************************************************************
    ' Function Name   : WBAlmacenar_Click
    '*****************************************************************************
    Private Sub WBAlmacenar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WBAlmacenar.Click
        Try
            ' The button labelled by key TextGuardar routes to WBAmacenar_Click on the code
            ' object, whose name is spelled without the l.
            Me.m_frmFormCargosCode.WBAmacenar_Click(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#Region " Load "
    Private Sub FormCargos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Initial loading happens entirely in the code object, and that object already exists
            ' because the constructor created it.
            Me.m_frmFormCargosCode.FormCargos_Load(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#End Region

#Region " WinDataGridCargos "
    Private Sub WinDataGridCargos_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles WinDataGridCargos.RowInserting
        Try
            ' The grid's GridRowEventArgs are passed on unchanged, so the code object works with
            ' the same row-insert arguments the grid raised.
            Me.m_frmFormCargosCode.WinDataGridCargos_RowInserting(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinDataGridCargos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinDataGridCargos.CurrentCellChanged
        Try
            ' The same CambiarVista method serves both grids; the grid is passed explicitly
            ' instead of relying on sender.
            Me.m_frmFormCargosCode.WinDataGrid_CambiarVista(Me.WinDataGridCargos)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinDataGridCargosEliminados_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinDataGridCargosEliminados.CurrentCellChanged
        Try
            ' Same as for WinDataGridCargos, but it passes the grid that holds the deleted
            ' entries.
            Me.m_frmFormCargosCode.WinDataGrid_CambiarVista(Me.WinDataGridCargosEliminados)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

#Region " Anhadir al grid "

    Private Sub WCBTiposAdministracion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WCBTiposAdministracion.SelectedIndexChanged
        Try
            ' A change of administration type goes to its own handler on the code object, not to
            ' AnhadiralGrid like the other selectors below.
            Me.m_frmFormCargosCode.WCBTiposAdministracion_SelectedIndexChanged(sender, e)

        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this handles Leave, so it runs once when focus leaves WTCentro, not on
    ''' each keystroke.
    ''' </summary>
    Private Sub WTCentro_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WTCentro.Leave
        Try
            Me.m_frmFormCargosCode.AnhadiralGrid()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WCBProvincia_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WCBProvincia.SelectedIndexChanged
        Try
            ' Province, municipality and the selectors that follow all call the same
            ' AnhadiralGrid, so a change in any one of them triggers the same add-to-grid step.
            Me.m_frmFormCargosCode.AnhadiralGrid()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WCBMunicipio_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WCBMunicipio.SelectedIndexChanged
        Try
            Me.m_frmFormCargosCode.AnhadiralGrid()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WCBTipoCargoTortafen_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WCBTipoCargoTortafen.SelectedIndexChanged
        Try
            Me.m_frmFormCargosCode.AnhadiralGrid()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WCBTiposContrato_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WCBTiposContrato.SelectedIndexChanged
        Try
            Me.m_frmFormCargosCode.AnhadiralGrid()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WCBTipoOrgano_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WCBTipoOrgano.SelectedIndexChanged
        Try
            Me.m_frmFormCargosCode.AnhadiralGrid()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WCBTipoDedicacion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WCBTipoDedicacion.SelectedIndexChanged
        Try
            Me.m_frmFormCargosCode.AnhadiralGrid()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub WCBTiposDocencia_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WCBTiposDocencia.SelectedIndexChanged
        Try
            Me.m_frmFormCargosCode.AnhadiralGrid()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    Private Sub WinDataGridCargos_CurrentCellMoved(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellMovedEventArgs) Handles WinDataGridCargos.CurrentCellMoved
        Try
            ' CurrentCellMoved is routed to CambiarFila, while CurrentCellChanged on the same grid
            ' is routed to CambiarVista.
            Me.m_frmFormCargosCode.WinDataGrid_CambiarFila(Me.WinDataGridCargos)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinDataGridCargoseliminados_CurrentCellMoved(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellMovedEventArgs) Handles WinDataGridCargosEliminados.CurrentCellMoved
        Try

            ' The deleted-entries grid takes the same CambiarFila path, with its own grid passed
            ' in.
            Me.m_frmFormCargosCode.WinDataGrid_CambiarFila(Me.WinDataGridCargosEliminados)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Only resource keys are assigned here, never literal text. The sixteen keys cover the
        ' labels, the buttons and the two radio options that switch between current and deleted
        ' entries.
        Me.WLTipoAdministracion.ResourceKeyForText = "TextAdministracion"
        Me.WBDeshacerCambios.ResourceKeyForText = "TextRejectChanges"
        Me.WBAlmacenar.ResourceKeyForText = "TextGuardar"
        Me.WLProvincia.ResourceKeyForText = "TextProvincia"
        Me.WLMunicipio.ResourceKeyForText = "TextMunicipio"
        Me.WLDocencia.ResourceKeyForText = "TextDocencia"
        Me.WLCentro.ResourceKeyForText = "TextCentro"
        Me.WLTipoContrato.ResourceKeyForText = "TextContrato"
        Me.WLTipoDedicacion.ResourceKeyForText = "TextDedicacion"
        Me.WLTipoCargoTortafen.ResourceKeyForText = "TextCargoTortafen"
        Me.WLTipoOrgano.ResourceKeyForText = "TextOrgano"
        Me.btRestore.ResourceKeyForText = "TextRestore"
        Me.btDelete.ResourceKeyForText = "TextDelete"
        Me.btCancel.ResourceKeyForText = "TextCancelar"
        Me.radioShowCurrent.ResourceKeyForText = "TextShowCurrent"
        Me.radioShowDeleted.ResourceKeyForText = "TextShowDeleted"

    End Sub

#Region " ChangeLanguage "
    ''*****************************************************************************
    ' Function Name   : ChangeLanguage
    ' Description     : cambio del Idioma
    '*****************************************************************************
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The code object is updated first and the base ChangeLanguage runs second. If the
            ' first call throws, the base call is skipped and only the error is shown.
            Me.m_frmFormCargosCode.ChangeLanguage(oMultiLanguage)
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region " EstablecerTitulo "
    ''' <summary>
    ''' Friend, so it can be called from within the assembly. The value stored here is what
    ''' FormTitle reports from then on.
    ''' </summary>
    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try
            Me.m_sTitulo = sTitulo
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

End Class
