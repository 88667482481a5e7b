' Shows a form for browsing and registering collection concepts, with grids for pending concepts,
' history and invoices, plus an embedded web browser. Nearly all the work is passed to a
' FormVisorNavCode instance that the constructor creates; this class wires events, context-menu
' items and resource keys to it. Handlers use two error patterns: most show the error themselves,
' logging it remotely first unless it is already a LogSavedException, while the browser events and
' several menu handlers log and rethrow as LogSavedException instead. The browser's URL is kept in
' Tag on Deactivate, and on Activated a fresh browser is built and sent back to it.
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica

''' <summary>
''' Visor Web del Cobro de convevios de Navision
''' </summary>
Public Class FormVisorNav
    Inherits WinForm
    Implements IContextMenuProvider, IResourceKeys

    Private m_sUrl As String
    ''' <summary>
    ''' Filled once by InitWXPContextMenu from the constructors and handed out through
    ''' WinContextMenu; it stays Nothing if the New call at the top of InitWXPContextMenu throws.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup
    ''' <summary>
    ''' Holds the form's logic; every handler below forwards to it, so it must exist before any
    ''' event fires, which is why both constructors create it.
    ''' </summary>
    Friend m_oformcode As FormVisorNavCode

    ''' <summary>
    ''' Replaced, not reused, in FormVisorNav_Activated, so any reference to an earlier instance
    ''' held elsewhere points to a disposed control.
    ''' </summary>
    Friend WithEvents WinWebBrowser As Gui.Forms.WinWebBrowser

    ''' <summary>
    ''' Opens with all four search boxes empty, unlike the other constructor, which pre-fills them.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The menu is built before m_oformcode exists; that works because AddMenuItem only binds
        ' delegates, and m_oformcode is read when an item is clicked.
        InitWXPContextMenu()
        textboxExpediente.Text = ""
        textboxDocumento.Text = ""
        textboxColegiado.Text = ""
        textboxEncargante.Text = ""

        'Add any initialization after the InitializeComponent() call

        m_oformcode = New FormVisorNavCode(Me)
        ' Runs last, so the controls created by InitializeComponent exist when their resource keys
        ' are assigned.
        Me.SetResourceKeys()
    End Sub

    ''' <summary>
    ''' Pre-fills the search boxes before FormVisorNavCode is created and before Load runs, so the
    ''' form code sees these values; note that sNif goes into textboxEncargante.
    ''' </summary>
    Public Sub New(ByVal sExpediente As String, ByVal sDocumento As String, ByVal sColegiado As String, ByVal sNif As String)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        InitWXPContextMenu()
        textboxExpediente.Text = sExpediente
        textboxDocumento.Text = sDocumento
        textboxColegiado.Text = sColegiado
        textboxEncargante.Text = sNif

        'Add any initialization after the InitializeComponent() call

        m_oformcode = New FormVisorNavCode(Me)
        Me.SetResourceKeys()

    End Sub

#Region "ContextMenu"

    ''' <summary>
    ''' Declared as a WinPanel, so the WinXPContextMenuGroup returned here must be usable as one.
    ''' </summary>
    Public Overloads ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds the groups in display order: pending actions, an optional acceptance group, history
    ''' prints and a refresh group; each AddMenuItem pairs a resource key for the item text with the
    ''' handler it calls.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()

        Try
            m_WXPcontextMenu = New WinXPContextMenuGroup
            Dim oWinContextMenu As WinXPContextMenu

            oWinContextMenu = New WinXPContextMenu
            oWinContextMenu.ResourceKeyForText = "TextPendiente"
            oWinContextMenu.AddMenuItem("TextAnexarEfectos", AddressOf BuscarEfectos)
            oWinContextMenu.AddMenuItem("TextRegistrar", AddressOf Registrar)
            m_WXPcontextMenu.AddContextMenu(oWinContextMenu)


            ' The acceptance and withdrawal group is added only when the user's delegation code
            ' differs from the CodDelegacionDigital app setting; a non-numeric setting makes CType
            ' throw, the catch shows the default error, and only the first group has been added by
            ' then.
            If EstadoDeUsuario.CodigoDelegacion <> CType(System.Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital"), Double) Then
                oWinContextMenu = New WinXPContextMenu
                oWinContextMenu.ResourceKeyForText = "TextVacio"
                oWinContextMenu.AddMenuItem("TextAceptarRetirar", AddressOf AceptarRetirar)
                oWinContextMenu.AddMenuItem("TextRetirar", AddressOf Retirar)
                oWinContextMenu.AddMenuItem("TextAceptar", AddressOf InsertarAceptadoNavision)
                oWinContextMenu.AddMenuItem("TextAnularAceptar", AddressOf DeshacerAceptadoNavision)
                ' Imprimir and Ver call the same form-code method with opposite Boolean arguments,
                ' as do the liquidation and invoice pairs in the history group.
                oWinContextMenu.AddMenuItem("TextImprimirAcepta", AddressOf Imprimir)
                oWinContextMenu.AddMenuItem("TextVerAcepta", AddressOf Ver)
                m_WXPcontextMenu.AddContextMenu(oWinContextMenu)
            End If


            oWinContextMenu = New WinXPContextMenu
            oWinContextMenu.ResourceKeyForText = "TextHistorico"
            oWinContextMenu.AddMenuItem("TextImprimirLiquidacion", AddressOf ImprimirLiq)
            oWinContextMenu.AddMenuItem("TextVerLiquidacion", AddressOf VerLiq)
            oWinContextMenu.AddMenuItem("TextImprimirFactura", AddressOf ImprimirFact)
            oWinContextMenu.AddMenuItem("TextVerFactura", AddressOf VerFact)
            m_WXPcontextMenu.AddContextMenu(oWinContextMenu)

            oWinContextMenu = New WinXPContextMenu
            oWinContextMenu.ResourceKeyForText = "TextVacio"
            oWinContextMenu.AddMenuItem("TextRefrescar", AddressOf Refrescar)
            m_WXPcontextMenu.AddContextMenu(oWinContextMenu)

        Catch oLogException As LogSavedException

            ' A LogSavedException has already been logged, so it only needs the message; the
            ' general catch below logs to the remote file first.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

#End Region

#Region "Metodos Override"

    ''' <summary>
    ''' Cambia el modo de visualización del formulario
    ''' </summary>
    ''' <param name="iMode">Nuevo modo de visualización del formulario</param>
    Public Overrides Sub ChangeDisplayMode(ByVal iMode As Gui.DisplayModes)

        Try
            ' Only the base call is wrapped, so display-mode failures show the default error
            ' instead of escaping the override.
            MyBase.ChangeDisplayMode(iMode)

        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub FormVisorNav_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' All loading of grids and data is left to the form code; a failure shows an error
            ' dialog and the form still opens.
            m_oformcode.Load()

        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub


    ''' <summary>
    ''' Keeps the browser's current URL in Tag so FormVisorNav_Activated can reopen the same page;
    ''' errors are rethrown rather than shown here.
    ''' </summary>
    Private Sub FormVisorNav_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Try
            If Not WinWebBrowser Is Nothing Then
                Me.Tag = WinWebBrowser.ActualUrl
            End If

        Catch oLogException As LogSavedException
            Throw oLogException

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub FormVisorNav_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            ' Tag holds a URL only after a Deactivate has stored one; while it is empty the
            ' existing browser is left alone.
            If Me.Tag <> "" And Not WinWebBrowser Is Nothing Then
                ' The bounds are read before Dispose because InicializaVisorWeb places the new
                ' control at a fixed design location and size, and the old position must win.
                Dim oBounds As System.Drawing.Rectangle = WinWebBrowser.Bounds
                WinWebBrowser.Dispose()
                WinWebBrowser = Nothing
                Me.InicializaVisorWeb()
                WinWebBrowser.Bounds = oBounds
                WinWebBrowser.Navigate(Me.Tag)
            End If

        Catch oLogException As LogSavedException
            Throw oLogException

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    ''' <summary>
    ''' Creates a fresh browser and repeats the designer-style layout for it: anchored on all four
    ''' sides, placed at (24, 16) with size 936 x 656, then added to the form's controls.
    ''' </summary>
    Private Sub InicializaVisorWeb()
        ' Read before any property is changed below, since the reassignments of ClientSize and
        ' Text must restore these captured values.
        Dim oClientSize As System.Drawing.Size = Me.ClientSize
        Dim sText As String = Me.Text
        WinWebBrowser = New Gui.Forms.WinWebBrowser

        Me.SuspendLayout()
        '
        'WinWebBrowser
        '
        Me.WinWebBrowser.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.WinWebBrowser.Location = New System.Drawing.Point(24, 16)
        Me.WinWebBrowser.Name = "WinWebBrowser"
        Me.WinWebBrowser.Size = New System.Drawing.Size(936, 656)
        Me.WinWebBrowser.TabIndex = 0
        ' Rebuilding the browser also resets the form's scale base and Name, and keeps the
        ' form's current ClientSize and Text.
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = oClientSize
        Me.Controls.Add(Me.WinWebBrowser)
        Me.Name = "FormVisorNav"
        Me.Text = sText
        ' Index 0 puts the new browser at the front of the z-order, so it is drawn above the other
        ' controls it overlaps.
        Me.Controls.SetChildIndex(Me.WinWebBrowser, 0)
        ' ResumeLayout(False) skips an immediate layout pass; the caller sets Bounds right
        ' afterward anyway.
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Binds the caption and each labelled control to a resource key rather than literal text;
    ''' groupboxTestCobro and labelEstadoRegistro share TextVacio with the unnamed menu groups.
    ''' </summary>
    Friend Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        Try
            Me.ResourceKeyForText = "TextMenuGestionEconomicaCobros"
            Me.LabelCol.ResourceKeyForText = "TextColumnid_colegiado"
            Me.labelExp.ResourceKeyForText = "TextColumnid_documento"
            Me.LabelNif.ResourceKeyForText = "TextNif"
            Me.labelFechaFactura.ResourceKeyForText = "TextFecha"
            Me.labelImporte.ResourceKeyForText = "TextImporte"
            Me.labelCuenta.ResourceKeyForText = "TextCanal"
            Me.CheckBoxImprimiralregistrar.ResourceKeyForText = "Textimprimiralregistrar"
            Me.groupRegistrados.ResourceKeyForText = "TextHistorico"
            Me.groupPendiente.ResourceKeyForText = "TextPendiente"
            Me.checkBoxSoloAport.ResourceKeyForText = "TextSoloaportaciones"
            Me.CheckBoxSoloMin.ResourceKeyForText = "TextSolominutas"
            Me.groupboxTestCobro.ResourceKeyForText = "TextVacio"
            Me.buttonCobrar.ResourceKeyForText = "TextRegistrar"
            Me.labelCopias.ResourceKeyForText = "TextCopias"
            Me.labelEstadoRegistro.ResourceKeyForText = "TextVacio"
            Me.lblAceptado.ResourceKeyForText = "TextLeyendaAceptado"
            Me.lblRetirado.ResourceKeyForText = "TextLeyendaRetirado"
            Me.lblFacturado.ResourceKeyForText = "TextLeyendaFacturado"

        Catch oLogException As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)

        Try

            ' The base runs first and the form code second, so any text the form code sets is not
            ' overwritten by the base pass.
            MyBase.ChangeLanguage(oMultiLanguage)
            Me.m_oformcode.ChangeLanguage(oMultiLanguage)

        Catch oLogException As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try


    End Sub

    Friend Sub GridConceptos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridConceptos.CurrentCellChanged
        Try
            ' Raised on every move of the current cell in gridConceptos, so the forwarded method
            ' runs on each navigation, not just on edits.
            m_oformcode.GridConceptosSolidarios()

        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

#End Region

#Region "ContextMenu "

    ''' <summary>
    ''' Refrescar, BuscarEfectos, Registrar and the four history handlers log and rethrow as
    ''' LogSavedException, so showing the error is left to whatever invokes the menu delegate; the
    ''' acceptance-group handlers below show it themselves.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Me.m_oformcode.RefrescarConceptos()

        Catch oLogException As LogSavedException

            Throw oLogException

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    Private Sub BuscarEfectos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            Me.m_oformcode.BuscarConceptos()

        Catch oLogException As LogSavedException

            Throw oLogException

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub Registrar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' One call both registers and refreshes the history; there is no separate refresh step
            ' here as in Retirar.
            Me.m_oformcode.RegistraryMostrarHistorico()

        Catch oLogException As LogSavedException

            Throw oLogException

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub Imprimir(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' True is passed here and False in Ver; otherwise the two handlers are identical.
            Me.m_oformcode.Imprimir(True)

        Catch oLogException As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub Ver(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oformcode.Imprimir(False)

        Catch oLogException As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub Retirar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The refresh runs only if Retirar returns normally; on failure the grids keep their
            ' previous state.
            Me.m_oformcode.Retirar()
            Me.m_oformcode.RefrescarConceptos()

        Catch oLogException As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    Private Sub AceptarRetirar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The wait cursor is restored in Finally, so it resets whether the two calls succeed
            ' or throw.
            Me.Cursor = Cursors.WaitCursor

            ' Accepting and withdrawing happen in one form-code call, followed by a single
            ' refresh.
            Me.m_oformcode.InsertarAceptadoYRetirar()
            Me.m_oformcode.RefrescarConceptos()


        Catch oLogException As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        Finally
            Me.Cursor = Cursors.Default

        End Try

    End Sub

    Private Sub InsertarAceptadoNavision(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Accepting passes 1 and DeshacerAceptadoNavision passes 0 to the same method, so one
            ' routine handles both setting and undoing the accepted state.
            Me.m_oformcode.InsertarAceptadoNavision(1)
            Me.m_oformcode.RefrescarConceptos()


        Catch oLogException As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        Finally
            Me.Cursor = Cursors.Default

        End Try

    End Sub

    Private Sub DeshacerAceptadoNavision(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.m_oformcode.InsertarAceptadoNavision(0)
            Me.m_oformcode.RefrescarConceptos()
        Catch oLogException As LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        Finally
            Me.Cursor = Cursors.Default

        End Try

    End Sub

    ''' <summary>
    ''' ImprimirLiq and VerLiq differ only in the Boolean they pass, True here and False in VerLiq.
    ''' </summary>
    Private Sub ImprimirLiq(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oformcode.ImprimirLiq(True)

        Catch oLogException As LogSavedException
            Throw oLogException

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub
    Private Sub VerLiq(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oformcode.ImprimirLiq(False)

        Catch oLogException As LogSavedException
            Throw oLogException

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try

    End Sub

    ''' <summary>
    ''' VerFact passes False and ImprimirFact passes True to the same form-code method.
    ''' </summary>
    Private Sub VerFact(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oformcode.ImprimirFact(False)

        Catch oLogException As LogSavedException
            Throw oLogException

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub ImprimirFact(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oformcode.ImprimirFact(True)

        Catch oLogException As LogSavedException
            Throw oLogException

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException

        End Try
    End Sub

    Private Sub textboxImporteTotal_TextIsNotNumberException(ByVal sMessage As String) Handles textBoxImporteTotal.TextIsNotNumberException
        Try
            ' The text box itself is passed along with the message, so the form code can act on
            ' that control.
            m_oformcode.TextIsNotNumberException(textBoxImporteTotal, sMessage)

        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub checkBoxSoloAport_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles checkBoxSoloAport.CheckedChanged
        Try
            ' Each filter checkbox has its own form-code handler; neither handler reads the other
            ' checkbox here.
            m_oformcode.checkBoxSoloAport_CheckedChanged()

        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub checkBoxSoloMin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxSoloMin.CheckedChanged
        Try
            m_oformcode.checkBoxSoloMin_CheckedChanged()

        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub buttonCobrar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCobrar.Click
        Try
            ' The Registrar button runs cobrardel, not the RegistraryMostrarHistorico path used by
            ' the Registrar menu item.
            m_oformcode.cobrardel()

        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Friend Sub textboxColegiado_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxColegiado.KeyDown
        Try
            ' All four search boxes share TextBox_KeyDown; sender tells the form code which box
            ' raised the key.
            Me.m_oformcode.TextBox_KeyDown(sender, e)
        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Friend Sub textboxExpediente_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxExpediente.KeyDown
        Try
            Me.m_oformcode.TextBox_KeyDown(sender, e)
        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Friend Sub textboxDocumento_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxDocumento.KeyDown
        Try
            Me.m_oformcode.TextBox_KeyDown(sender, e)
        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Friend Sub textboxNif_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxEncargante.KeyDown
        Try
            Me.m_oformcode.TextBox_KeyDown(sender, e)
        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub GridHistorico_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles gridHistorico.CellClick
        Try
            ' Clicks in column 0 are not forwarded; only clicks in data columns reach the form
            ' code.
            If e.ColIndex > 0 Then
                Me.m_oformcode.GridHistorico_CellClick(sender, e)
            End If

        Catch oLogException As LogSavedException
            ' The cursor is reset in both catch blocks so that a failure inside the forwarded call
            ' does not leave a changed cursor on screen.
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub GridFacturas_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles gridFacturas.CellClick
        Try
            ' Same column-0 filter and cursor reset as the history grid, forwarded to the
            ' invoice-grid handler.
            If e.ColIndex > 0 Then
                Me.m_oformcode.GridFacturas_CellClick(sender, e)
            End If

        Catch oLogException As LogSavedException
            Me.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub gridConceptos_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles gridConceptos.PrepareViewStyleInfo

        Try
            ' Raised while cells are being drawn, so the forwarded styling code runs on every
            ' repaint of gridConceptos, and an error here can bring up one dialog per painted
            ' cell.
            Me.m_oformcode.GridConceptos_PrepareViewStyleInfo(sender, e)

        Catch oLogException As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLogException.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

#End Region

End Class
