' Windows form with two Syncfusion grids, WinDataGridCertificados and
' WinDataGridCertificadosRenovacion, plus a colegiado id textbox, and save and cancel buttons. The
' form only wires the UI. Its constructors create a FormGestionCertificadosCode bound to this
' form, and the handlers pass load, refresh, save, cancel, row insertion, double-click and most
' cell styling on to that object. The code object raises FormShow back here, and the form sends it
' to the base OnFormShow. Nearly every handler uses the same catch pattern, so exceptions are
' reported to the user and do not escape the event.
Option Strict On
Option Explicit On
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor.Constantes

''' <summary>
''' Implements IResourceKeys through SetResourceKeys and IContextMenuProvider through
''' WinContextMenu. The base WinForm provides FormId, ResourceKeyForText, OnFormShow, ChangeLanguage
''' and RefrescarPantalla.
''' </summary>
Public Class FormGestionCertificados
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

#Region "Variables"

    ''' <summary>
    ''' Declared WithEvents so that m_frmGestionCertificadosCode_FormShow is attached as soon as the
    ''' field is assigned. It receives this form in its constructor and keeps the screen's logic.
    ''' </summary>
    Private WithEvents m_frmGestionCertificadosCode As FormGestionCertificadosCode

    ''' <summary>
    ''' Returned by WinContextMenu. No code in this class assigns it. Because it is Protected
    ''' Friend, code in the same assembly, such as the code object, can reach it.
    ''' </summary>
    Protected Friend WXPcontextMenuGroup As Gui.Forms.WinXPContextMenuGroup

#End Region


#Region "Contructor y Destructor"

    Public Sub New()
        MyBase.New()
        ' The code object is created before InitializeComponent. The constructor then calls
        ' CommonInit, which calls InitWXPContextMenu on that object, so the object must already
        ' exist at that point.
        m_frmGestionCertificadosCode = New FormGestionCertificadosCode(Me)
        'Llamada necesaria para el diseñador.
        InitializeComponent()

        'Inicializaciones propias
        CommonInit(0)
    End Sub

    ''' <summary>
    ''' Opens the form with the given colegiado id already typed into textboxColegiado. The
    ''' parameterless constructor passes 0 instead, which leaves the textbox empty.
    ''' </summary>
    Public Sub New(ByVal iIdColegiado As Integer)
        MyBase.new()
        m_frmGestionCertificadosCode = New FormGestionCertificadosCode(Me)
        'Llamada necesaria para el diseñador.
        InitializeComponent()

        'Inicializaciones propias
        CommonInit(iIdColegiado)
    End Sub


#End Region


#Region "Inicialización de variables de instancia y preparación de los componentes"


    ''' <summary>
    ''' Inicialización de variables de instancia. Preparación de los componentes del formulario
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub CommonInit(ByVal iIdColegiado As Integer)

        ' CommonInit has to run after InitializeComponent, because it sets ResourceKeyForText on
        ' designer-created controls and writes to textboxColegiado.
        Try

            'Inicialización del context menu del formulario
            InitWXPContextMenu()

            'Seteamos la keys del formulario
            SetResourceKeys()

            ' Identifies this screen to the base WinForm. It is set after the resource keys.
            FormId = "GestionCertificados"

            ' Sets the title straight from the current ResourcesPool. SetResourceKeys only records
            ' the key name "TextCertificados" for later language changes.
            Me.Text = ResourcesPool.GetString("TextCertificados")

            ' 0 means "no id". For example, New(1234) shows "1234" in the textbox, while New()
            ' shows nothing. Putting the id in the textbox does not load any data.
            If iIdColegiado <> 0 Then
                textboxColegiado.Text = iIdColegiado.ToString
            End If

        Catch ex As LogSavedException
            ' A LogSavedException shows its own message under the default error caption. Any other
            ' exception is first sent to the remote log, and then only the generic error is shown.
            ' Every handler below repeats this pattern.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Seteamos todas las keys según el idioma
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Each control stores a resource key instead of literal text. The certificate grid and the
        ' renewal grid each have their own save and cancel buttons and record-count label, and
        ' each pair shares the same key.
        ResourceKeyForText = "TextCertificados"
        LabelColegiado.ResourceKeyForText = "CAMPO.ARQ_Colegiados.Id_Colegiado_Actual"
        buttonCancelar.ResourceKeyForText = "TextCancelar"
        buttonCancelarRev.ResourceKeyForText = "TextCancelar"
        buttonGuardar.ResourceKeyForText = "TextGuardar"
        buttonGuardarRev.ResourceKeyForText = "TextGuardar"
        Labelregistros.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
        Labelregistrosrrev.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
        WinLabelCertificados.ResourceKeyForText = "TextDatosCertificados"
        WinLabelRenovacion.ResourceKeyForText = "TextDatosCertificadoRenovacion"
    End Sub

    ''' <summary>
    ''' Es el contextMenuGroup
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            ' The Try only wraps a field read. If an exception were caught, the property falls
            ' through to Return Nothing.
            Try
                Return WXPcontextMenuGroup
            Catch ex As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Inicialización del Context Menu del formulario
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Protected Overridable Sub InitWXPContextMenu()
        Try
            ' Context menu setup is fully delegated to the code object. Because this method is
            ' Overridable, a derived form can replace it.
            m_frmGestionCertificadosCode.InitWXPContextMenu()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Eventos del formulario"


    ''' <summary>
    ''' Evento load del formulario
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FormGestionCertificados_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            ' All loading on Load is done by the code object. An error is reported here and does
            ' not stop the form from opening.
            m_frmGestionCertificadosCode.FormGestionCertificados_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinDataGridDocs_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As GridPrepareViewStyleInfoEventArgs) Handles WinDataGridCertificados.PrepareViewStyleInfo

        Try

            ' Runs for every cell drawn in WinDataGridCertificados, whatever the TORNERA setting.
            ' Grid_PrepareViewStyleInfo1 handles the same event, so cells can receive both this
            ' button setting and the code object's styling.
            e.Style.ShowButtons = GridShowButtons.Show

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub Grid_CurrentCellActivating(ByVal sender As Object, ByVal e As GridCurrentCellActivatingEventArgs) Handles WinDataGridCertificados.CurrentCellActivating
        Try
            ' When the grid model is read-only, any data row moves the current cell to column 0.
            ' For example, clicking row 3, column 5 activates row 3, column 0. Row 0 keeps the
            ' column it was given.
            If WinDataGridCertificados.Model.ReadOnly Then
                If e.RowIndex > 0 Then
                    e.ColIndex = 0
                End If
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Grid_CurrentCellActivatingRenovacion(ByVal sender As Object, ByVal e As GridCurrentCellActivatingEventArgs) Handles WinDataGridCertificadosRenovacion.CurrentCellActivating
        Try
            ' Same column-0 redirection as for the certificates grid, applied to the renewal grid
            ' while its model is read-only.
            If WinDataGridCertificadosRenovacion.Model.ReadOnly Then
                If e.RowIndex > 0 Then
                    e.ColIndex = 0
                End If
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.Close()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Eventos code"


    ''' <summary>
    ''' Método invocado cuando se llama al evento formshow del code
    ''' </summary>
    ''' <param name="frm"></param>
    ''' <param name="bTieneHijos"></param>
    ''' <remarks></remarks>
    Private Sub m_frmGestionCertificadosCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmGestionCertificadosCode.FormShow
        Try
            ' The code object cannot show a form itself through this class. It raises FormShow,
            ' and the request is routed through the base OnFormShow along with its child flag.
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Evento invocado cuando se realiza un cambio de idioma, tanto por código como por acción del usuario
    ''' </summary>
    ''' <param name="oMultiLanguage"></param>
    ''' <remarks></remarks>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' Only adds error reporting around the base language change. The base class is
            ' expected to use the keys stored in SetResourceKeys.
            MyBase.ChangeLanguage(oMultiLanguage)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Private Sub GridRev_PrepareViewStyleInfo1(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles WinDataGridCertificadosRenovacion.PrepareViewStyleInfo
        Try
            ' When TORNERA is set, renewal cells get no styling from the code object and
            ' keep the grid defaults.
            If Not TORNERA Then m_frmGestionCertificadosCode.WinDataGridCertificadosRev_PrepareViewStyleInfo(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Grid_PrepareViewStyleInfo1(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles WinDataGridCertificados.PrepareViewStyleInfo
        Try
            ' Same TORNERA guard as the renewal grid, here controlling the code object's styling
            ' of the certificates grid.
            If Not TORNERA Then m_frmGestionCertificadosCode.WinDataGridCertificados_PrepareViewStyleInfo(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Friend Sub textboxColegiado_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxColegiado.KeyDown
        Try
            ' Only the Enter key starts a search. Refrescar gets the raw textbox text, so any
            ' parsing or empty-text handling is done inside the code object.
            If e.KeyCode = Windows.Forms.Keys.Enter Then
                m_frmGestionCertificadosCode.Refrescar(textboxColegiado.Text, False)
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonGuardar.Click
        Try
            ' The Guardar button of the certificates grid maps to the code object's
            ' buttonAceptar_Click.
            m_frmGestionCertificadosCode.buttonAceptar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonGuardarRev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonGuardarRev.Click
        Try
            ' The second save button works on the renewal grid and maps to the code object's
            ' buttonAceptarRev_Click.
            m_frmGestionCertificadosCode.buttonAceptarRev_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancelar.Click
        Try
            ' Only buttonCancelar is attached to this handler. buttonCancelarRev gets its text key
            ' in SetResourceKeys, but no click handler in this class.
            m_frmGestionCertificadosCode.buttoncancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinDataGridCertificados_CellDoubleClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles WinDataGridCertificados.CellDoubleClick
        Try
            ' Column 0 holds the row headers, so double-clicks there are ignored. The null check
            ' also skips the call when the code object is not assigned.
            If Not m_frmGestionCertificadosCode Is Nothing Then
                If e.ColIndex > 0 Then
                    m_frmGestionCertificadosCode.WinDataGridCertificados_CelldoubleClick(sender, e)
                End If
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinDataGridCertificados_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles WinDataGridCertificados.RowInserting
        Try
            ' Row insertion is handled entirely by the code object. It receives the original
            ' sender and event args, so it can inspect or change the insert.
            m_frmGestionCertificadosCode.WinDataGridCertificados_RowInserting(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinDataGridCertificadosRenovacion_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles WinDataGridCertificadosRenovacion.RowInserting
        Try
            ' The renewal grid has its own insertion method on the code object, separate from the
            ' one used by the certificates grid.
            m_frmGestionCertificadosCode.WinDataGridCertificadosRev_RowInserting(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


#End Region

    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The wait cursor stays while MenuVerCertificadosVigentes reloads the data. The
            ' Finally block puts the default cursor back even if the reload fails.
            Me.Cursor = Cursors.WaitCursor
            m_frmGestionCertificadosCode.MenuVerCertificadosVigentes(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class
