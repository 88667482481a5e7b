' Hosts a grid of societies or members together with a search-and-results control, and passes most
' of its behaviour to a FormSociedadesCode object. The parameterised constructor builds that
' object from the member id, denominación and NIF. Each event handler wraps one call into it in
' the same error pattern. The code object talks back through its FormShow event, which is
' forwarded to OnFormShow, and through the Friend members EstablecerTitulo,
' MenuAbrirFichaArquitecto and MenuAbrirFichaSociedad. Id_Tipo_Colegiado must be set before
' InitWXPContextMenu runs, because it decides which menu item the grid offers.
Imports Gui.Forms
Imports Generic
Imports Generic.Resources
Imports SolteVan.EvlaRex
Imports Generic.Log
Imports Generic.Log.Client.LogClient

''' <summary>
''' Implementing IContextMenuProvider lets the host read the menu group through WinContextMenu, and
''' IResourceKeys is satisfied by SetResourceKeys.
''' </summary>
Public Class FormSociedades
    Inherits Gui.Forms.WinForm
    Implements Gui.Forms.IContextMenuProvider
    Implements IResourceKeys
    ''' <summary>
    ''' Returned by FormTitle; it stays Nothing until the code object or another caller uses
    ''' EstablecerTitulo.
    ''' </summary>
    Private m_sTitulo As String
    Private m_Id_Tipo_Colegiado As Integer
    Private m_iIdColegiadoSeleccionado As Integer
    Private m_IdColegiado As Integer
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on the FormShow handler binds to it; in the shown
    ''' code it is assigned only in the parameterised constructor.
    ''' </summary>
    Friend WithEvents m_oFormSociedadesCode As SolteVan.EvlaRex.Arquitectos.FormSociedadesCode
    Private m_sDenominacion As String
    Private m_sNIF As String

    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Return m_sTitulo
        End Get
    End Property

    Public Property Id_Tipo_Colegiado() As Integer
        Get
            Return Me.m_Id_Tipo_Colegiado
        End Get
        Set(ByVal Value As Integer)
            Me.m_Id_Tipo_Colegiado = Value
        End Set
    End Property

    Public Property Id_Colegiado() As Integer
        Get
            Return Me.m_IdColegiado
        End Get
        Set(ByVal Value As Integer)
            Me.m_IdColegiado = Value
        End Set
    End Property

    ''' <summary>
    ''' Only builds the designer controls and wires the delete and restore buttons; it does not
    ''' create the code object, set resource keys or build the context menu.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' These two buttons are wired by AddHandler because their handlers carry no Handles
        ' clause; each constructor adds them once, so a click runs each handler once.
        AddHandler btRestore.Click, AddressOf btRestore_Click
        AddHandler btDelete.Click, AddressOf btDelete_Click
    End Sub
    ''' <summary>
    ''' The fields are stored before InitializeComponent so they are ready when the code object is
    ''' created. The order after that is: code object, then resource keys, then context menu.
    ''' </summary>
    Sub New(ByVal Id_Colegiado As Integer, ByVal Id_Tipo_Colegiado As Integer, ByVal sDenominacion As String, ByVal sNIF As String)

        Me.m_IdColegiado = Id_Colegiado
        Me.m_Id_Tipo_Colegiado = Id_Tipo_Colegiado
        Me.m_sNIF = sNIF
        Me.m_sDenominacion = sDenominacion
        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        m_oFormSociedadesCode = New FormSociedadesCode(Me, m_IdColegiado, m_sDenominacion, m_sNIF)
        ' Must follow InitializeComponent, because it sets properties on the designer-created
        ' buttons, which are Nothing before it runs.
        SetResourceKeys()
        ' Depends on m_Id_Tipo_Colegiado, assigned a few lines above.
        InitWXPContextMenu()

        AddHandler btRestore.Click, AddressOf btRestore_Click
        AddHandler btDelete.Click, AddressOf btDelete_Click
    End Sub

    'Menú contextual
    Friend m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
    ''' <summary>
    ''' Returns the group built by InitWXPContextMenu, which holds no menu when TORNERA is set.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return Me.m_WXPcontextMenu
        End Get
    End Property
    Private Sub InitWXPContextMenu()
        Me.m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
        Dim oContextMenu As Gui.Forms.WinXPContextMenu
        ' When TORNERA is set, the group stays empty and the grid gets no context menu.
        If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
            '
            oContextMenu = New Gui.Forms.WinXPContextMenu
            ' For example, a value of 3 gives a menu titled TextColegiados with the item
            ' TextIrAColegiado, which calls MenuAbrirFichaArquitecto; 2 and 4 do the same. A value
            ' of 1 gives TextSociedades with TextIrASociedad. Any other value, such as 0, matches
            ' no case and leaves the menu without a title or items.
            Select Case Me.Id_Tipo_Colegiado
                Case 2
                    oContextMenu.ResourceKeyForText = "TextColegiados"
                    oContextMenu.AddMenuItem("TextIrAColegiado", AddressOf Me.MenuAbrirFichaArquitecto)
                Case 4
                    oContextMenu.ResourceKeyForText = "TextColegiados"
                    oContextMenu.AddMenuItem("TextIrAColegiado", AddressOf Me.MenuAbrirFichaArquitecto)
                Case 3
                    oContextMenu.ResourceKeyForText = "TextColegiados"
                    oContextMenu.AddMenuItem("TextIrAColegiado", AddressOf Me.MenuAbrirFichaArquitecto)
                Case 1
                    oContextMenu.ResourceKeyForText = "TextSociedades"
                    oContextMenu.AddMenuItem("TextIrASociedad", AddressOf Me.MenuAbrirFichaSociedad)
            End Select
            ' Runs whether or not a case matched, so the group always receives one menu when
            ' TORNERA is off.
            Me.m_WXPcontextMenu.AddContextMenu(oContextMenu)
        End If
    End Sub
    Private Sub gridSociedades_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles GridSociedades.CurrentCellControlLostFocus
        Try

            'Esta llamada a la funcion ComprobarPorcentajes es para que el porcentaje total siempre esté actualizado.
            'Si llamamos a esta fucnion en el evento"gridSociedades_QueryCellInfo" da lugar a una recursividad
            Me.m_oFormSociedadesCode.ComprobarPorcentajes()
        Catch exc As LogSavedException
            ' A LogSavedException has already been recorded, so only its message is shown. Any
            ' other exception is first written to the remote log and then reported with the
            ' generic default error. Every handler below repeats this pattern.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Load fires after the constructor, so the code object already exists when the parameterised
    ''' constructor was used.
    ''' </summary>
    Private Sub FormSociedades_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_oFormSociedadesCode.FormSociedades_Load()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The grid raises this for each cell as it draws, so the delegated styling code runs often and
    ''' any exception it throws surfaces through this handler.
    ''' </summary>
    Private Sub gridSociedades_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridSociedades.PrepareViewStyleInfo
        Try
            Me.m_oFormSociedadesCode.gridSociedades_PrepareViewStyleInfo(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Sender and args are passed through unchanged so the code object can act on the row being
    ''' inserted.
    ''' </summary>
    Private Sub gridSociedades_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles GridSociedades.RowInserting
        Try
            Me.m_oFormSociedadesCode.gridSociedades_RowInserting(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the form's own VisibleChanged, not a user control's, and runs on both showing and
    ''' hiding.
    ''' </summary>
    Private Sub UserControl1_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try
            Me.m_oFormSociedadesCode.UcBusquedayResultados_SelectedRow_VisibleChanged()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The search control raises SelectedRow with an ArrayList of the chosen rows, which is handed
    ''' over unchanged.
    ''' </summary>
    Private Sub UcBusquedayResultados1_SelectedRow(ByVal dRows As System.Collections.ArrayList) Handles UcBusquedayResultados.SelectedRow
        Try
            Me.m_oFormSociedadesCode.UcBusquedayResultados_SelectedRow(dRows)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub butonAgregarColegiado_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butonAgregarColegiado.Click
        Try
            Me.m_oFormSociedadesCode.butonAgregarColegiado_Click()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Bound to the control field butonAgragarSociedad and calls the same code-object method as the
    ''' member button above.
    ''' </summary>
    Private Sub butonAgregarSociedad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butonAgragarSociedad.Click

        Try
            Me.m_oFormSociedadesCode.butonAgregarColegiado_Click()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The code object raises FormShow with a form and a flag saying whether it has children; both
    ''' go straight to the base OnFormShow.
    ''' </summary>
    Private Sub m_oMeFormFichaBancoCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oFormSociedadesCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Save maps to the code object's butonAceptar_Click, and Cancel below maps to
    ''' butonSalir_Click.
    ''' </summary>
    Private Sub btSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSave.Click
        Try
            Me.m_oFormSociedadesCode.butonAceptar_Click()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Try
            Me.m_oFormSociedadesCode.butonSalir_Click()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub btRejectChanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRejectChanges.Click
        Try
            Me.m_oFormSociedadesCode.WBDeshacerCambios_Click(sender, e)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>Soft-deletes the selected rows (BorrarFila); the grid's filter then moves them to the deleted view.</summary>
    Private Sub btDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' DeleteRestoreRow takes a per-row action as a delegate, so delete and restore share
            ' one routine and differ only in the method passed.
            Me.m_oFormSociedadesCode.DeleteRestoreRow(AddressOf Me.m_oFormSociedadesCode.BorrarFila)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>Restores the selected deleted rows (RestaurarFila).</summary>
    Private Sub btRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormSociedadesCode.DeleteRestoreRow(AddressOf Me.m_oFormSociedadesCode.RestaurarFila)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires whenever this radio button's state changes, on or off, so
    ''' CheckShowDeleted runs on each change.
    ''' </summary>
    Private Sub ShowDeleted_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioShowDeleted.CheckedChanged
        Try
            Me.m_oFormSociedadesCode.CheckShowDeleted()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' FormTitle returns the value stored here.
    ''' </summary>
    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try
            Me.m_sTitulo = sTitulo
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Friend Sub MenuAbrirFichaArquitecto(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormSociedadesCode.MenuAbrirFichaArquitecto()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Friend Sub MenuAbrirFichaSociedad(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oFormSociedadesCode.MenuAbrirFichaSociedad()
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Called from the parameterised constructor; it only assigns resource keys to the buttons and
    ''' radio buttons and does not resolve any text itself.
    ''' </summary>
    Private Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            Me.btSave.ResourceKeyForText = "TextGuardar"
            Me.btRejectChanges.ResourceKeyForText = "TextRejectChanges"
            Me.btRestore.ResourceKeyForText = "TextRestore"
            Me.btDelete.ResourceKeyForText = "TextDelete"
            Me.btCancel.ResourceKeyForText = "TextCancelar"
            Me.radioShowCurrent.ResourceKeyForText = "TextShowCurrent"
            Me.radioShowDeleted.ResourceKeyForText = "TextShowDeleted"
            Me.butonAgregarColegiado.ResourceKeyForText = "TextAgregarArquitecto"
            Me.butonAgragarSociedad.ResourceKeyForText = "TextAgregarSociedad"
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Overloads hides the base member by signature. The base form is updated first, then the code
    ''' object receives the same resource pool.
    ''' </summary>
    Overloads Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_oFormSociedadesCode.ChangeLanguage(oMultiLanguage)
        Catch exc As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exc.Message)
        Catch exc As Exception
            SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Friend constants, readable by other classes in the same assembly.
    ''' </summary>
    Friend Const ANCHO As Integer = 872
    Friend Const ALTOCONTRAIDO As Integer = 350
    Friend Const ALTOEXTENDIDO As Integer = 592
End Class
