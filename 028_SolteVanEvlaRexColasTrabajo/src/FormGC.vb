' Drives a filterable incident grid screen: the form holds only wiring, and it forwards every user
' action to the FormGCCode instance created with it. Those actions are context menu entries, grid
' clicks, date changes, Enter in a filter box, changes of the current-user combo, loading and
' language changes. Each handler wraps its forwarded call in the same error handling. A
' LogSavedException shows the default error with its message, while any other exception is first
' sent to the remote log file and then shown as the bare default error. The constructor sets
' resource keys and builds the context menu before assigning the form id and title.
Imports SolteVan.EvlaRex
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Log
Imports Generic.Resources
Imports Syncfusion.Drawing

Public Class FormGC
    Implements IResourceKeys
    Implements IContextMenuProvider


    ''' <summary>
    ''' Two-group context menu exposed through WinContextMenu; it stays Nothing until
    ''' InitWXPContextMenu runs from the constructor.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' VB runs this initializer after MyBase.New and before the rest of New, so FormGCCode receives
    ''' the form before InitializeComponent has created its controls; WithEvents lets its FormShow
    ''' event be handled below.
    ''' </summary>
    Friend WithEvents m_Frmcode As FormGCCode = New FormGCCode(Me)

    ''' <summary>
    ''' Returns the field as is, so a caller reading it before the constructor finishes gets
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds two menus: one titled by TextVacio with refresh and clear-filters entries, and one
    ''' for new incident and go to incident sheet. Each entry points at a private wrapper below,
    ''' never straight at m_Frmcode.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup

        ' ''ContextMenu Refrescar (solo la primera opcion va asi)
        Dim oWXPMenuAux As Gui.Forms.WinXPContextMenu = New Gui.Forms.WinXPContextMenu
        oWXPMenuAux.ResourceKeyForText = "TextVacio"
        Dim oItemAux As WinXPContextMenuItem
        oItemAux = oWXPMenuAux.AddMenuItem("TextRefrescar", AddressOf Refrescar)
        oItemAux = oWXPMenuAux.AddMenuItem("TextLimpiarFiltros", AddressOf LimpiarFiltros)
        ' oItemAux holds the item returned by the last AddMenuItem call, so this picture setting
        ' lands on the clear-filters entry, not on the refresh entry.
        oItemAux.ResourceKeyForPicture = "imgRefrescar"
        oItemAux.PictureVisible = True
        m_WXPcontextMenu.AddContextMenu(oWXPMenuAux)

        ' ''ContextMenu Incidencia
        oWXPMenuAux = New Gui.Forms.WinXPContextMenu
        oWXPMenuAux.ResourceKeyForText = "TextSGCIncidencias"
        ' Linking through AddressOf to the wrappers means a menu click gets the same error
        ' handling as every other handler before reaching m_Frmcode.
        oItemAux = oWXPMenuAux.AddMenuItem("TextNuevaIncidenciaGC", AddressOf Nuevo)
        oItemAux = oWXPMenuAux.AddMenuItem("TextIrAFichaIncidencia", AddressOf IrAIncidencia)

        m_WXPcontextMenu.AddContextMenu(oWXPMenuAux)
    End Sub

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()


        'Establece las claves de recursos para los textos y tooltips
        SetResourceKeys()
        ' InitializeComponent runs first so the controls exist when SetResourceKeys assigns keys
        ' to them; the menu is built before FormId and the title are set.
        InitWXPContextMenu()


        FormId = "SGCIncidencias"
        ' The title is read straight from the pool here, in addition to the ResourceKeyForText
        ' assigned in SetResourceKeys.
        Me.Text = ResourcesPool.GetString("TextSGCIncidencias")

    End Sub

    ''' <summary>
    ''' Maps each label and group box to a resource key; TextDesde and TextHasta are each used
    ''' twice, once for the start-date range and once for the end-date range.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextSGCIncidencias"
        Me.labelCodigo.ResourceKeyForText = "TextCodigo"
        Me.labelEstado.ResourceKeyForText = "TextEstado"
        Me.labelPrioridadInc.ResourceKeyForText = "TextPrioridad"
        Me.LabelFechaInicial.ResourceKeyForText = "TextDesde"
        Me.LabelFechaFinal.ResourceKeyForText = "TextHasta"
        Me.LabelFechaFinDesde.ResourceKeyForText = "TextDesde"
        Me.LabelFechaFinHasta.ResourceKeyForText = "TextHasta"
        Me.labeldescripcion.ResourceKeyForText = "TextDescripcion"
        Me.labelColegiado.ResourceKeyForText = "TextCol"
        Me.Labelnumeroregistros.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
        Me.labelAmbito.ResourceKeyForText = "TextAmbito"
        Me.labelUsuarioDeApertura.ResourceKeyForText = "TextUsuarioApertura"
        Me.groupSGC.ResourceKeyForText = "TextSGC"
        Me.labelExpediente.ResourceKeyForText = "TextExpedienteLabel"
        Me.gBoxFechaInicio.ResourceKeyForText = "TextFechaInicio"
        Me.gBoxFechaFin.ResourceKeyForText = "TextFechaFin"
        Me.gBoxIncidencia.ResourceKeyForText = "TextIncidencia"
        Me.gBoxResolucion.ResourceKeyForText = "TextResolucion"
        Me.labelEstadoResolucion.ResourceKeyForText = "TextEstadoResolucion"
        Me.labelCausas.ResourceKeyForText = "textCausas"
        Me.labelProceso.ResourceKeyForText = "TextProcesos"
        Me.labelNC.ResourceKeyForText = "TextNCRelacionada"
        Me.labelUsuarioCierre.ResourceKeyForText = "TextUsuarioCierre"
        Me.labelObservaciones.ResourceKeyForText = "TextObservaciones"
        Me.labelSolucion.ResourceKeyForText = "TextSolucion"
        Me.LabelTipoDeteccion.ResourceKeyForText = "TextTipoDeteccion"
        Me.labelUsuarioActual.ResourceKeyForText = "TextUsuarioActual"
        Me.LabelUsuariorevisor.ResourceKeyForText = "TextUsuarioRevisor"
        Me.labelEficaz.ResourceKeyForText = "TextEficaz"
    End Sub


    ''' <summary>
    ''' Passes the frm and bTieneHijos values raised by the code object to OnFormShow, under the
    ''' shared error handling.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_Frmcode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            ' LogSavedException is not sent to the remote log again here; only its message is
            ' shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is saved remotely first, and the user sees only the default
            ' error text without details.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Refrescar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_Frmcode.Refrescar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Nuevo(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_Frmcode.Nuevo(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' The base form is updated first, then the code object, so both follow the new language.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            MyBase.ChangeLanguage(oMultiLanguage)
            m_Frmcode.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Despite its name, this handler is wired to this form's own Load event.
    ''' </summary>
    Private Sub FormTareas_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_Frmcode.Load()
        Catch ex As LogSavedException
            ' The cursor is reset in both catch branches so a failed load does not leave the form
            ' showing whatever cursor was set before the error.
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub IrAIncidencia(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_Frmcode.IrAIncidencia()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Row 0 is the header row in a Syncfusion grid, so a double-click there (RowIndex 0) is
    ''' ignored, while the first data row (RowIndex 1) reaches Grid_CellDoubleClick.
    ''' </summary>
    Private Sub GridTareas_CellDoubleClick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridTareas.CellDoubleClick
        Try
            If e.RowIndex > 0 Then m_Frmcode.Grid_CellDoubleClick()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridTareas_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridTareas.CellClick
        Try
            If e.RowIndex > 0 Then m_Frmcode.Grid_CellClick()

        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' ControlEventArgs carries no row, so the row is read from GridTareas.CurrentCell; the same
    ''' above-zero rule applies and the same Grid_CellDoubleClick is called.
    ''' </summary>
    Private Sub GridTareas_CurrentCellControlDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles GridTareas.CurrentCellControlDoubleClick
        Try
            Dim oCurrentCell As Syncfusion.Windows.Forms.Grid.GridCurrentCell
            oCurrentCell = GridTareas.CurrentCell
            If oCurrentCell.RowIndex > 0 Then m_Frmcode.Grid_CellDoubleClick()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Any change in any of the four pickers triggers a full refresh, so setting two pickers one
    ''' after another refreshes twice.
    ''' </summary>
    Private Sub WinDateTimePickerFechaEntradaI_ValueChanged(ByVal sender As Object, _
    ByVal e As System.EventArgs) _
    Handles WinDateTimePickerFechaEntradaI.ValueChanged, WinDateTimePickerFechaFinI.ValueChanged, _
     WinDateTimePickerFechaEntradaII.ValueChanged, WinDateTimePickerFechaFinII.ValueChanged
        Try
            m_Frmcode.Refrescar()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Shared by nine filter text boxes; only Enter triggers a refresh, and other keys pass through
    ''' untouched.
    ''' </summary>
    Private Sub textboxCodigo_KeyDown(ByVal sender As Object, _
    ByVal e As KeyEventArgs) Handles textboxCodigo.KeyDown, _
    textboxcolegiado.KeyDown, txtNCRelacionada.KeyDown, textboxDescripcion.KeyDown, TextBoxObservaciones.KeyDown, textBoxSolucion.KeyDown, txtDocumento.KeyDown, textBoxCausas.KeyDown, txtCodExpediente.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                m_Frmcode.Refrescar()
            End If
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Filters are cleared before the refresh so the reload uses the emptied filters; if
    ''' Limpiarfiltros throws, the refresh is skipped.
    ''' </summary>
    Private Sub LimpiarFiltros(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_Frmcode.Limpiarfiltros()
            m_Frmcode.Refrescar()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the selection change with no extra checks, under the shared error handling.
    ''' </summary>
    Private Sub comboUsuarioActual_SelectedValueChanged(ByVal sender As Object, _
    ByVal e As EventArgs) Handles comboUsuarioActual.SelectedValueChanged
        Try
            m_Frmcode.comboUsuarioActual_SelectedValueChanged()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Refrescar already catches its own exceptions, so this Catch only sees failures from setting
    ''' the cursor, and Finally restores the default cursor in every case.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            Refrescar(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub


End Class
