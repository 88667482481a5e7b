Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Environment.SpecialFolder
''' <summary>
''' This form only holds the controls and forwards each event to FormSeguimientoSincroCode. Every
''' handler wraps its call in the same two Catch branches, so no exception leaves an event handler.
''' A LogSavedException shows its message, and any other exception is logged remotely and shown only
''' as the default error.
''' </summary>
Public Class FormSeguimientoSincro


    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider

    ''' <summary>
    ''' VB runs this initializer after MyBase.New and before InitializeComponent, so the code object
    ''' gets a reference to this form while none of its controls exist yet. CommonInit relies on it
    ''' already being set.
    ''' </summary>
    Private WithEvents m_frmSeguimientoSincroCode As FormSeguimientoSincroCode = New FormSeguimientoSincroCode(Me)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        CommonInit()

    End Sub

#Region " ContextMenu "

    Protected Friend WXPcontextMenuGroup As WinXPContextMenuGroup

    Protected Friend WithEvents WinMenuVerLogSincros As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerErroresComprobandoTortafen As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuSincrosPendientes As WinXPContextMenuItem
    Protected Friend WithEvents WinMenuDatosPendientes As WinXPContextMenuItem

    Private Sub CommonInit()
        ' Keep LogSavedException before Exception. If the order were swapped, the general branch
        ' would catch it, log it remotely and show only the default error without its message.
        Try

            ' The context menu is built first, before the resource keys and FormId are set.
            InitWXPContextMenu()
            ' Inicializo  los recursos
            SetResourceKeys()

            ' De esta forma se guardarán las configuraciones.
            FormId = "LogSincronizacion"

            ' This uses the same key as ResourceKeyForText in SetResourceKeys, so both give the
            ' same title.
            Me.Text = ResourcesPool.GetString("TextVerLogSincronizacion")
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Public Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys

        ResourceKeyForText = "TextVerLogSincronizacion"

        LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        ' This key replaces the designer text of LabelColegiado whenever the resources apply it.
        LabelColegiado.ResourceKeyForText = "CAMPO.ARQ_Colegiados.Id_Colegiado_Actual"
        LabelBuscar.ResourceKeyForText = "TextBuscar"
        Labelregistros.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
        LabelUsuarios.ResourceKeyForText = "TextUsuarios"
        LabelColPendiente.ResourceKeyForText = "Textvacio"
        labelDatos.ResourceKeyForText = "Textvacio"
        buttonAceptar.ResourceKeyForText = "TextAceptar"
        buttonSincro.ResourceKeyForText = "TextEnviarRecibir"

    End Sub

    '-----------------------------------------------------------------------------
    ' get_WinContextMenu
    '
    ' Devuelve el objeto WinContextMenu que contiene el menu contextual
    '-----------------------------------------------------------------------------
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Try
                ' If either Catch branch ever ran, the property would fall through and return
                ' Nothing.
                Return WXPcontextMenuGroup
            Catch oEx As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Catch oEx As Exception
                ' Si se llega aquí es un error no controlado de programación y no se trata
                ' de un error en la ejecución del programa.
                LogClient.SaveErrorInRemoteLogFile(oEx)

                ' Se informa de que se ha producido un error no controlado.
                WinMsgForm.ShowError(ResourcesPool.DefaultError)

            End Try

        End Get

    End Property
    ''' <summary>
    ''' This is called from the constructor through CommonInit. An override in a derived form would
    ''' run before that form's own field initializers and constructor body.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()
        Try
            m_frmSeguimientoSincroCode.InitWXPContextMenu()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)

        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

    Private Sub FormSeguimientoSincro_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
       Try
            ' Errors from loading are shown and swallowed, so the form still opens with whatever
            ' was loaded before the failure.
            m_frmSeguimientoSincroCode.FormSeguimientoSincro_Load()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub


    Private Sub WinDataGridDocs_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles WinDataGridDocs.PrepareViewStyleInfo

        Try
            ' The style is set for every cell each time the grid prepares it for drawing, so
            ' buttons show in all cells of WinDataGridDocs.
            e.Style.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Show

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub Grid_CurrentCellActivating(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCurrentCellActivatingEventArgs) Handles WinDataGridDocs.CurrentCellActivating

        Try
            ' For every row below the header row, activation is moved to column 0, so the current
            ' cell stays in the row header column. Row 0 keeps the column the grid chose.
            If e.RowIndex > 0 Then
                e.ColIndex = 0
            End If

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    '-----------------------------------------------------------------------------
    ' WinDataGridDocs_CellClick
    '
    ' Evento CellClick del Grid, que al hacer clic en el grid pasa la llamada a
    ' WinDataGridDocs_CellClick del FormSeguimientoSincroCode
    '-----------------------------------------------------------------------------
    Private Sub WinDataGridDocs_CellClick(ByVal Sender As Object, _
                ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) _
                Handles WinDataGridDocs.CellClick
        Try

            If Not m_frmSeguimientoSincroCode Is Nothing Then
                ' The click event args are passed on unchanged. The sender is not passed.
                m_frmSeguimientoSincroCode.WinDataGridDocs_CellClick(e)
            End If

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    '
    ' Cierra el formulario
    '

    Private Sub WinButtonCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.Close()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    Private Sub m_frmSeguimientoSincroCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_frmSeguimientoSincroCode.FormShow
        Try
            ' The code object raises FormShow instead of opening forms itself, so forms it wants
            ' shown go through this form's OnFormShow with the child flag passed along unchanged.
            Me.OnFormShow(frm, bTieneHijos)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub


    Friend Sub textboxColegiado_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxEntidad.KeyDown
        Try

            ' Only Enter starts a search. Every other key goes on to the textbox unchanged.
            If e.KeyCode = Keys.Enter Then
                ' The textbox text goes through untrimmed, and the designer starts it as a single
                ' space. The picker values carry the time of day, not just the date. Nothing here
                ' checks that the start date is not after the end date. RefrescarPantalla does not
                ' pass these filter values, so this Enter path is the only one here that hands
                ' them over.
                m_frmSeguimientoSincroCode.Refrescar(Me.WinDateTimePickerFechaEntradaI.Value, Me.WinDateTimePickerFechaEntradaII.Value, Me.textboxEntidad.Text, Me.cboFiltro.Text)
            End If

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub


    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        Try

            ' Only the base class handles the language change. This form adds nothing to it beyond
            ' error handling.
            MyBase.ChangeLanguage(oMultiLanguage)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    '-----------------------------------------------------------------------------
    '
    ' WinDataGrid_PrepareViewStyleInfo
    '
    '-----------------------------------------------------------------------------
    Private Sub Grid_PrepareViewStyleInfo1(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles WinDataGridSincroPen.PrepareViewStyleInfo
        Try
            ' The sender is passed on so the code object receives the grid that raised the event.
            m_frmSeguimientoSincroCode.WinDataGrid_PrepareViewStyleInfo(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub WinDataGridCertificados_CellDoubleClick(ByVal sender As Object, _
     ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) _
     Handles WinDataGridSincroPen.CellDoubleClick

        Try
            If Not m_frmSeguimientoSincroCode Is Nothing Then
                ' Double clicks in column 0 are never forwarded. Clicks in the header row are not
                ' filtered here.
                If e.ColIndex > 0 Then
                    m_frmSeguimientoSincroCode.WinDataGrid_CelldoubleClick(sender, e)
                End If
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    '-----------------------------------------------------------------------------
    ' cboTablas_SelectedIndexChanged
    '
    ' Evento Change del combo de tablas que llama a MenuVerTablaEnXmlColegiado del formSeguimientoSincroCode
    '-----------------------------------------------------------------------------
    Private Sub cboTablas_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTablas.SelectedIndexChanged
        Try
            ' SelectedIndexChanged also fires when the index or items change in code, not only
            ' when the user picks an entry. MenuVerTablaEnXmlColegiado therefore runs on those
            ' changes too.
            m_frmSeguimientoSincroCode.MenuVerTablaEnXmlColegiado()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    '-----------------------------------------------------------------------------
    ' buttonAceptar_Click
    '
    ' Botón aceptar que llama a MenuAceptarTablaXml del formSeguimientoSincroCode
    '-----------------------------------------------------------------------------
    Private Sub buttonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAceptar.Click

        Try
            m_frmSeguimientoSincroCode.MenuAceptarTablaXml()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    '-----------------------------------------------------------------------------
    ' buttonSincro_Click
    '
    ' Botón sincro que llama a MenuSincroXml del formSeguimientoSincroCode
    '-----------------------------------------------------------------------------
    Private Sub buttonSincro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSincro.Click
        Try
            m_frmSeguimientoSincroCode.MenuSincroXml()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub


    '-----------------------------------------------------------------------------
    ' RefrescarPantalla
    '
    ' Refresca la pantalla que llama a MenuVerlogSincro del formSeguimientoSincroCode
    '-----------------------------------------------------------------------------
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The wait cursor is set before the call so it shows for the whole refresh.
            Me.Cursor = Cursors.WaitCursor

            ' The sender and event args are passed through unchanged to MenuVerlogSincro.
            m_frmSeguimientoSincroCode.MenuVerlogSincro(sender, e)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Si se llega aquí es un error no controlado de programación y no se trata
            ' de un error en la ejecución del programa.
            LogClient.SaveErrorInRemoteLogFile(oEx)

            ' Se informa de que se ha producido un error no controlado.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            ' This runs in Finally, so the wait cursor is restored even when MenuVerlogSincro
            ' throws and the error is only shown to the user.
            Me.Cursor = Cursors.Default
        End Try

    End Sub


End Class
