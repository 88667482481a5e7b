' Form that shows two Syncfusion grids, GridColaCobros and GridColaCobrosMinutas, and lets the
' user refresh them, run Cobrar or jump to a document from a context menu. The form holds almost
' no logic: each event handler and menu action forwards to a FormColaTrabajoCobrosCode object
' built with a reference to this form, and that object calls back through its FormShow event.
' Every forwarding call sits in the same error wrapper. A LogSavedException shows its own message,
' while any other exception is first sent to the remote log and then reported with the default
' error text.
Imports Generic.Resources

Public Partial Class FormColaTrabajoCobros
    Implements IResourceKeys
    Implements Gui.Forms.IContextMenuProvider

  ''' <summary>
  ''' Set only by InitWXPContextMenu, which the constructor calls; before that, WinContextMenu
  ''' returns Nothing.
  ''' </summary>
  Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
  ''' <summary>
  ''' As a field initializer, this runs after MyBase.New but before the constructor body, so the
  ''' code object receives the form before InitializeComponent has created its controls.
  ''' </summary>
  Friend WithEvents m_oMeFormColaTrabajoCobrosCode As New FormColaTrabajoCobrosCode(Me)

  ''' <summary>
  ''' Hands the menu group built in InitWXPContextMenu to whatever consumes the IContextMenuProvider
  ''' contract.
  ''' </summary>
  Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
    Get
      Return m_WXPcontextMenu
    End Get
  End Property

  ''' <summary>
  ''' Builds three menu groups and adds them to m_WXPcontextMenu in this order: a refresh group, an
  ''' encargantes group bound to the minuta handlers, and a colegiados group bound to the plain
  ''' handlers. Captions and pictures are given as resource keys, not literal text.
  ''' </summary>
  Private Sub InitWXPContextMenu()

    ' Contextmenu

    m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup


    Dim objContextMenu As Gui.Forms.WinXPContextMenu
    objContextMenu = New Gui.Forms.WinXPContextMenu

    objContextMenu.ResourceKeyForText = "TextColaCobros"

    Dim item As Gui.Forms.WinXPContextMenuItem
    ' Refrescar is overloaded, so VB binds AddressOf to the overload whose signature matches the
    ' delegate that AddMenuItem expects.
    item = objContextMenu.AddMenuItem("TextRefrescar", AddressOf Refrescar)
    item.ResourceKeyForPicture = "imgRefrescar"
    item.PictureVisible = True

    m_WXPcontextMenu.AddContextMenu(objContextMenu)

    objContextMenu = New Gui.Forms.WinXPContextMenu

    objContextMenu.ResourceKeyForText = "TextEncargantes"
    ' In this group Cobrar goes to CobrarMinuta, so it acts on the minutas side rather than the
    ' colegiados one.
    objContextMenu.AddMenuItem("TextMenuCobrar", AddressOf Me.CobrarMinuta)

    Dim item3 As Gui.Forms.WinXPContextMenuItem
    item3 = objContextMenu.AddMenuItem("TextIrADocumento", AddressOf Me.IrADocumentoMinuta)
    item3.ResourceKeyForPicture = "imgPequeDocumento"
    item3.PictureVisible = True
    m_WXPcontextMenu.AddContextMenu(objContextMenu)

    objContextMenu = New Gui.Forms.WinXPContextMenu
    objContextMenu.ResourceKeyForText = "TextColegiados"
    ' The captions repeat the previous group's keys, but the items are bound to Cobrar and
    ' IrADocumento instead of the minuta variants.
    objContextMenu.AddMenuItem("TextMenuCobrar", AddressOf Me.Cobrar)


    Dim item2 As Gui.Forms.WinXPContextMenuItem
    item2 = objContextMenu.AddMenuItem("TextIrADocumento", AddressOf Me.IrADocumento)
    item2.ResourceKeyForPicture = "imgPequeDocumento"
    item2.PictureVisible = True
    m_WXPcontextMenu.AddContextMenu(objContextMenu)

  End Sub

  ''' <summary>
  ''' The order matters. Controls must exist before SetResourceKeys touches them, and the menu must
  ''' be built before FormId and Text are set.
  ''' </summary>
  Public Sub New()
    MyBase.New()

    'El Diseñador de Windows Forms requiere esta llamada.
    InitializeComponent()

    ' This call must follow InitializeComponent, because it sets keys on designer-created controls
    ' such as pictureColegiados and LabelImporteMinutas.
    SetResourceKeys()

    InitWXPContextMenu()

    Me.FormId = "ColaCobros"
    ' Text is read straight from the pool using the same key that SetResourceKeys gives to
    ' ResourceKeyForText.
    Me.Text = ResourcesPool.GetString("TextColaCobros")

  End Sub

    ''' <summary>
    ''' Only resource keys are assigned here, and the text and images are resolved from them
    ''' elsewhere. Both amount labels start with the key TextVacio, and the two pending-amount
    ''' captions share one key.
    ''' </summary>
    Private Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        ResourceKeyForText = "TextColaCobros"
        pictureColegiados.ResourceKeyForImage = "imgPequeArquitecto"
        pictureEncargantes.ResourceKeyForImage = "imgPequeEncargante"
    WinLabelFecha.ResourceKeyForText = "TextConceptosEconomicosPendientesDesde"
    winLabelImportePendente.ResourceKeyForText = "TextImportePendiente"
    WinLabelImportePendenteMinutas.ResourceKeyForText = "TextImportePendiente"
    labelimporte.ResourceKeyForText = "TextVacio"
    LabelImporteMinutas.ResourceKeyForText = "TextVacio"
    End Sub

    Protected Friend Overridable Sub InicializarTimer()
        Try

        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Parameterless refresh for code in the assembly and for derived forms. It calls the code
    ''' object's Refrescar inside the same wrapper as the private (sender, e) overload.
    ''' </summary>
    Protected Friend Overridable Sub Refrescar()

        Try
            m_oMeFormColaTrabajoCobrosCode.Refrescar()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' This overload serves the refresh menu item and RefrescarPantalla. Because it catches every
    ''' exception itself, its callers never see an error from the refresh.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            m_oMeFormColaTrabajoCobrosCode.Refrescar()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' The error is caught inside the Load handler, so a failure while loading is reported but the
    ''' handler still returns normally.
    ''' </summary>
    Private Sub FormColaTrabajoCobros_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            m_oMeFormColaTrabajoCobrosCode.FormColaTrabajoCobros_Load()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Syncfusion raises this event for each cell it is about to paint. The event args are passed
    ''' on so the code object can change that cell's style before drawing.
    ''' </summary>
    Private Sub GridColaCobros_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridColaCobros.PrepareViewStyleInfo

        Try

            m_oMeFormColaTrabajoCobrosCode.GridColaCobros_PrepareViewStyleInfo(e)
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' This is the minutas grid's counterpart to the handler above, and it forwards to its own
    ''' method on the code object.
    ''' </summary>
    Private Sub GridColaCobrosMinutas_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridColaCobrosMinutas.PrepareViewStyleInfo

        Try

            m_oMeFormColaTrabajoCobrosCode.GridColaCobrosMinutas_PrepareViewStyleInfo(e)
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The code object's close step runs before the base OnClosing. If that step throws, the catch
    ''' skips MyBase.OnClosing for this close attempt.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            m_oMeFormColaTrabajoCobrosCode.FormColaTrabajoCobros_Closed()
            MyBase.OnClosing(e)
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Row clicks go to the overridable rowClick rather than to the code object, so a derived form
    ''' decides what a click does.
    ''' </summary>
    Private Sub GridColaCobros_RowClick(ByVal sender As Object, ByVal dRow As System.Data.DataRow) Handles GridColaCobros.RowClick
        Try

            rowClick(dRow)
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This is the colegiados menu's document action. IrADocumentoMinuta is the equivalent for the
    ''' encargantes group.
    ''' </summary>
    Private Sub IrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            m_oMeFormColaTrabajoCobrosCode.IraDocumento()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub IrADocumentoMinuta(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            m_oMeFormColaTrabajoCobrosCode.IraDocumentoMinuta()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' This is the colegiados menu's Cobrar action. CobrarMinuta below serves the encargantes
    ''' group.
    ''' </summary>
    Private Sub Cobrar(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            m_oMeFormColaTrabajoCobrosCode.Cobrar()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub CobrarMinuta(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            m_oMeFormColaTrabajoCobrosCode.CobrarMinuta()
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Handles the FormShow event raised by the code object, passing the form and the bTieneHijos
    ''' flag on to the inherited OnFormShow.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormColaTrabajoCobrosCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The body is empty, so a row click in GridColaCobros does nothing unless a derived form
    ''' overrides this method.
    ''' </summary>
    Protected Overridable Sub rowClick(ByVal dRow As System.Data.DataRow)

    End Sub
    ''' <summary>
    ''' Both catch blocks reset the cursor before showing the error, so a cursor set during the
    ''' failed call does not stay on screen.
    ''' </summary>
    Private Sub GridColaCobros_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridColaCobros.CellClick
        Try
            m_oMeFormColaTrabajoCobrosCode.GridColaCobros_CellClick(sender, e)
        Catch oEx As Generic.Log.LogSavedException
            Cursor = System.Windows.Forms.Cursors.Default
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Cursor = System.Windows.Forms.Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' This mirrors GridColaCobros_CellClick for the minutas grid, with the same cursor reset on
    ''' error.
    ''' </summary>
    Private Sub GridColaCobrosMinutas_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridColaCobrosMinutas.CellClick
        Try
            m_oMeFormColaTrabajoCobrosCode.GridColaCobrosMinutas_CellClick(sender, e)
        Catch oEx As Generic.Log.LogSavedException
            Cursor = System.Windows.Forms.Cursors.Default
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Cursor = System.Windows.Forms.Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Shows a wait cursor around the (sender, e) Refrescar overload. Because that overload handles
    ''' its own errors, the catch blocks here rarely run.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Cursor = Cursors.WaitCursor
            Refrescar(sender, e)
        Catch oEx As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Return
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' Finally also runs after the Return in either Catch, so the default cursor comes back
            ' on every path.
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class
