' Drives a payments form for economic summaries: it finds summaries awaiting payment, lets the
' user tick which ones to pay, and sends them to the CobrosPagos server component for settlement.
' It then searches the resulting payments, prints a transfers report, produces CSB bank files for
' them and edits their payment account. Every action starts from an item of the context menu built
' in InitWinXPContextMenu. The handlers call server components, keep the returned DataSets in
' fields and rebind one of the form's two grids through the Rellenar methods. Ticks live in an
' extra Int16 column named with a single space, and the Comprueba methods read that column at
' fixed positions to build the tables sent to the server. m_bTransferencias chooses between the
' plain and the transfers layout of the payments grid, and a non-Nothing m_dTableLineasCobro marks
' the account edit mode.
Option Explicit On
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServicio
Imports Generic.UtilityForms
Imports System.ComponentModel
Imports System.Text
Imports Generic.ServiceComponents
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Avisos
''' <summary>
''' Helpers log unexpected exceptions remotely and rethrow them as LogSavedException, passing on
''' ones already of that type as they are, so each error is logged once. The menu handlers end that
''' chain by showing a message instead of rethrowing.
''' </summary>
Public Class FormPagoCode

    ''' <summary>
    ''' Zero-based data-column positions of the table returned under RESUMENES_TRANSFERIDOS. They
    ''' are used both to read rows and to configure the payments grid, so they must follow the
    ''' server's column order, because every access is by position.
    ''' </summary>
    Private Enum iColumnsPagos
        id_cobro_pago = 0
        id_Resumen = 1
        Id_Entidad_Colegiado = 2
        Resumen_Num = 3
        Id_colegiado = 4
        Nombre = 5
        Importe = 6
        Fecha = 7
        Estatus_Resumen = 8
        Canal = 9
        CuentaPago = 10
        Csb = 11
    End Enum
    ''' <summary>
    ''' Widths passed to SetColWidth for the payments and transfers layouts of the same grid;
    ''' Seleccion is applied only in the transfers layout, where the check box sits after the bank
    ''' columns.
    ''' </summary>
    Private Enum iColumnsPagosWidth
        id_Colegiado = 35
        Resumen_Num = 70
        Nombre = 205
        Canal = 80
        Fecha = 60
        importe = 70
        Estatus_Resumen = 20
        Csb = 30
        CuentaPago = 80
        Seleccion = 20
    End Enum

    ''' <summary>
    ''' Positions in the transfers version of the same table. The first twelve equal iColumnsPagos,
    ''' the payee's tax id and bank data follow at 12 to 18, and Seleccion at 19 is where
    ''' AñadirColumnaSeleccion appends the check box when the server table arrives with exactly 19
    ''' columns.
    ''' </summary>
    Private Enum iColumnsTrans
        id_cobro_pago = 0
        id_Resumen = 1
        Id_Entidad_Colegiado = 2
        Resumen_Num = 3
        Id_colegiado = 4
        Nombre = 5
        Importe = 6
        Fecha = 7
        Estatus_Resumen = 8
        Canal = 9
        CuentaPago = 10
        Csb = 11
        Nif_Colegiado = 12
        Codigo_Banco = 13
        Codigo_Oficina = 14
        Digito_Control = 15
        Cuenta = 16
        Banco = 17
        Oficina = 18
        Seleccion = 19
    End Enum

    ''' <summary>
    ''' Positions in the table built by CreaTablaLineasCobro. The values follow the column creation
    ''' order (payment id 0, summary id 1, line column 2, account 3, date 4, amount 5), not the
    ''' order the members are listed in, and Canal points at the column named Cuenta.
    ''' </summary>
    Private Enum iColumnsLineasCobro
        id_cobro = 0
        id_cobro_pago_Linea = 2
        id_resumen = 1
        Canal = 3
        Fecha = 4
        importe = 5
    End Enum

    ''' <summary>
    ''' Positions in the pending-summaries table and in a caller-supplied dTableResumenes. seleccion
    ''' at 8 is where the appended check box lands when the source has eight columns, which is why
    ''' the selection code reads Item(8) directly.
    ''' </summary>
    Private Enum iColumnsResumenes
        id_Resumen = 0
        Id_Entidad_Colegiado = 1
        Resumen_Num = 2
        Id_colegiado = 3
        Nombre = 4
        Importe = 5
        Fecha = 6
        Estatus_Resumen = 7
        seleccion = 8
    End Enum

    ''' <summary>
    ''' Widths for the visible columns of the summaries grid, applied one by one in
    ''' RellenarGridResumenes.
    ''' </summary>
    Private Enum iColumnsResumenesWidth
        id_Colegiado = 40
        Resumen_Num = 80
        Nombre = 250
        importe = 80
        Iva = 60
        Descripcion = 180
        Fecha = 80
        Estatus_Resumen = 20
        seleccion = 20
    End Enum

    ''' <summary>
    ''' Form whose controls this class drives; every handler reads its inputs and writes its grids
    ''' through this reference.
    ''' </summary>
    Private m_oForm As FormPago
    Private m_WinXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
    Private m_oCache As CacheBDCliente
    Private m_dTableCanales As DataTable
    ''' <summary>
    ''' Current summaries DataSet: either the server's pending list or, after a settlement run, a
    ''' copy of the settlement result. Its RESUMENES_CONFIRMADOS table backs the summaries grid, so
    ''' the user's ticks are stored in it.
    ''' </summary>
    Private m_dSetResumenes As DataSet
    Private m_WXPContextMenuGroup As Gui.Forms.WinPanel
    ''' <summary>
    ''' Replaced by every search and every settlement run. Its RESUMENES_TRANSFERIDOS table is bound
    ''' to the payments grid, so ticks and edited accounts made there land in it and are read back
    ''' by CompruebaTransferenciasSeleccionadas and RellenardTableCobrosPagos.
    ''' </summary>
    Private m_dSetPagos As DataSet 'Datos del select main
    ''' <summary>
    ''' Rebuilt from the ticked rows by CompruebaResumenesSeleccionados just before the settlement
    ''' call; it is the table TransferirResumenesLiquidacion receives.
    ''' </summary>
    Private m_dTableResumenesSeleccionados As DataTable 'Resumenes seleccionados para liquidar
    Private m_dTablePagos As DataTable 'Datos de todos los pagos a insertar o actualizar
    ''' <summary>
    ''' Ticked transfers, rebuilt by CompruebaTransferenciasSeleccionadas and then added into the
    ''' DataSet given to the CSB form or the report. A fresh table is created for each run because a
    ''' DataTable can belong to only one DataSet.
    ''' </summary>
    Private m_dTableTrans As DataTable
    Private m_dSetTipos As DataSet 'Tablas de combos
    Private m_iIdResumen As Integer 'Resumen actual
    ''' <summary>
    ''' Set at the end of FormPago_Load. Before that, ChangeLanguage selects no channel instead of
    ''' keeping the combo's current value.
    ''' </summary>
    Private m_bFormLoad As Boolean 'Carga de formulario
    ''' <summary>
    ''' True makes BuscarPagosResumenes use the bank-account query and the transfers layout with
    ''' check boxes. False uses the general query and the read-only layout.
    ''' </summary>
    Private m_bTransferencias As Boolean 'Pagos realizados o transferencias
    ''' <summary>
    ''' Language the channel lookup was last loaded in. Together with m_bLenguajeCargado, it lets
    ''' ChangeLanguage skip reloading when nothing has changed.
    ''' </summary>
    Private m_iCurrentLanguage As Generic.Resources.LanguagesClass.Languages
    Private m_bLenguajeCargado As Boolean
    ''' <summary>
    ''' Nothing while the payments grid is in its normal view. EditarCanalCobroLineaCobroPago sets
    ''' it to an empty table when editing starts and back to Nothing after saving. Its presence is
    ''' the mode flag read by that method and by the grid's paint handler.
    ''' </summary>
    Private m_dTableLineasCobro As DataTable
    ''' <summary>
    ''' Names of tables inside the DataSets returned by the server components.
    ''' </summary>
    Private Const RESUMENES_TRANSFERIDOS As String = "Resumenes_Transferidos"
    Private Const RESUMENES_CONFIRMADOS As String = "Resumenes_Generados"
    Private Const RESUMENES_COBRO As String = "Resumenes_Cobro"
    Private Const ID_ESTATUS_RESUMEN As String = "Id_Estatus"
    Private Const ID_ENTIDAD_TORTAFEN As String = "0"

    ''' <summary>
    ''' Display formats for the grids' amount and date columns. Amounts get thousands grouping and
    ''' two decimals: 1234.5 shows as 1,234.50 under an English-style culture. Dates show a
    ''' two-digit day, month and year separated by hyphens.
    ''' </summary>
    Private Const FORMATO_GRID_CELDA_MONETARIA As String = "#,##0.00"
    Private Const FORMATO_GRID_CELDA_DATE As String = "dd-MM-yy"

    ''' <summary>
    ''' Cached lookup table and column names used to fill the channel combo.
    ''' </summary>
    Private Const TIPOS_CANALES_OPERACIONES As String = "Tipos_Canales_Operaciones"
    Private Const ID_CANAL As String = "Id_Canal"
    Private Const NOMBRE As String = "Nombre"
    '24/04/14 6400-66
    Private Const CUENTA_TRANSFERENCIAS As String = "572100001"
    Private Const CUENTA_TALONES As String = "572100001"
    Private m_MESSAGE_COBRO_ERROR As String = "TextMensajeCobroError"
    Private Const m_MESSAGE_TRANSFERIR_ERROR As String = "TextTransferirResumenError"

    ''' <summary>
    ''' Builds the menu first so WinContextMenu can be handed to the host right after construction.
    ''' It also records the start-up language, which ChangeLanguage later compares against to decide
    ''' whether to reload the channel list.
    ''' </summary>
    Public Sub New(ByRef frmForm As FormPago)
        Try

            Me.m_oForm = frmForm
            Me.m_WinXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
            InitWinXPContextMenu()
            Me.m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage
            Me.m_oForm.FormId = "Abon."
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Menu panel the host places on screen; its items call back into the handlers of this class.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel
        Get
            Return (Me.m_WinXPcontextMenu)
        End Get
    End Property

    ''' <summary>
    ''' Builds two groups: group 0 for pending payments (search, select all, pay) and group 1 for
    ''' completed payments and transfers. The handlers toggle group 1's items by zero-based
    ''' position: 2 is the transfers report, 4 is CSB generation and 5 is the account editor. All
    ''' three start disabled because they need a transfer list loaded first. Adding or reordering
    ''' items shifts these positions, and every Item(1).Item(n) call must then be updated to match.
    ''' </summary>
    Private Sub InitWinXPContextMenu()
        Try
            Me.m_WinXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
            'Pagos pendientes
            Dim oWinXPcontextMenuPagosPendientes As New Gui.Forms.WinXPContextMenu

            oWinXPcontextMenuPagosPendientes.ResourceKeyForText = "TextMenuGestionEconomicaPagosPendientes"
            oWinXPcontextMenuPagosPendientes.AddMenuItem("TextMenuGestionEconomicaBuscarPagos", New System.EventHandler(AddressOf MenuBuscarPagosPendientes))
            oWinXPcontextMenuPagosPendientes.AddMenuItem("TextMenuGestionEconomicaSeleccionarResumenes", New System.EventHandler(AddressOf MenuSeleccionarResumenes))
            oWinXPcontextMenuPagosPendientes.AddMenuItem("TextMenuGestionEconomicaPagarResumenes", New System.EventHandler(AddressOf MenuPagarResumenes))
            'Pagos realizados y transferencias
            Dim oWinXPcontextMenuPagosRealizados As New Gui.Forms.WinXPContextMenu

            oWinXPcontextMenuPagosRealizados.ResourceKeyForText = "TextMenuGestionEconomicaPagosRealizados"
            oWinXPcontextMenuPagosRealizados.AddMenuItem("TextMenuGestionEconomicaBuscarPagosRealizados", New System.EventHandler(AddressOf MenuBuscarPagosResumenes))
            oWinXPcontextMenuPagosRealizados.AddMenuItem("TextMenuGestionEconomicaBuscarTransferencias", New System.EventHandler(AddressOf MenuBuscarTransferencias))
            oWinXPcontextMenuPagosRealizados.AddMenuItem("TextMenuGestionEconomicaInformeTransferencias", New System.EventHandler(AddressOf MenuInformeTransferencias))
            oWinXPcontextMenuPagosRealizados.AddMenuItem("TextMenuGestionEconomicaBuscarCSBPendientes", New System.EventHandler(AddressOf MenuBuscarCSBPendientes))
            oWinXPcontextMenuPagosRealizados.AddMenuItem("TextMenuGestionEconomicaCSBGenerar", New System.EventHandler(AddressOf MenuGenerarCSB))
            oWinXPcontextMenuPagosRealizados.AddMenuItem("TextEditarGuardarCanalCobro", New System.EventHandler(AddressOf EditarCanalCobroLineaCobroPago))

            Me.m_WinXPcontextMenu.AddContextMenu(oWinXPcontextMenuPagosPendientes)
            Me.m_WinXPcontextMenu.AddContextMenu(oWinXPcontextMenuPagosRealizados)
            Me.m_WinXPcontextMenu.Item(1).Item(4).Enabled = False
            Me.m_WinXPcontextMenu.Item(1).Item(2).Enabled = False
            Me.m_WinXPcontextMenu.Item(1).Item(5).Enabled = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Runs for each cell the payments grid paints. While account editing is active, it tints grid
    ''' column 11 (data column CuentaPago, 10, plus the row-header column) on every row except
    ''' header row 0, marking the cells that can be edited.
    ''' </summary>
    Friend Sub gridPagosRealizados_PrepareViewStyleInfo(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)

        Try
            If Not Me.m_dTableLineasCobro Is Nothing Then
                Dim esCeldaCanal As Boolean = e.ColIndex = iColumnsPagos.CuentaPago + 1 AndAlso e.RowIndex <> 0
                If esCeldaCanal Then e.Style.BackColor = Color.FromArgb(252, 221, 180)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Other errors are logged and swallowed here rather than rethrown as in the rest of
            ' the class, so painting goes on.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the form: it loads the delegation's configured accounts for transfers and cheques,
    ''' hides the channel selector, sets every date picker to now and binds both grids to their
    ''' starting tables. Each account box is filled from the valor column of its table's first row,
    ''' and only when that table has rows. Otherwise the box keeps its design-time text, and
    ''' ComprobarDatosObligatorios blocks payment while it is blank.
    ''' </summary>
    Friend Sub FormPago_Load()
        Dim oCPagos As CobrosPagos
        Dim dSetDatos As DataSet

        Try
            oCPagos = New CobrosPagos
            dSetDatos = oCPagos.DameCuentasContabilidadAbonos(EstadoDeUsuario.CodigoDelegacion)

            'options de "tipo liquidacion"
            Me.m_oForm.labelCanal.Visible = False
            Me.m_oForm.comboCanales.Visible = False

            If dSetDatos.Tables("CuentaContabilidadAbonosTransferencia").Rows.Count > 0 Then
                Me.m_oForm.textboxCuentaTransferencias.Text = dSetDatos.Tables("CuentaContabilidadAbonosTransferencia").Rows(0)("valor")
            End If
            If dSetDatos.Tables("CuentaContabilidadAbonosTalon").Rows.Count > 0 Then
                Me.m_oForm.textboxCuentaTalones.Text = dSetDatos.Tables("CuentaContabilidadAbonosTalon").Rows(0)("valor")
            End If
            Me.m_oForm.dtFecha.Value = Now
            Me.m_oForm.dtFechaPagosRealizadosInicial.Value = Now
            Me.m_oForm.dtFechaPagosRealizadosFinal.Value = Now

            Me.ControlesModoEdicion()
            ' A form opened with summaries already chosen supplies them here. That same table then
            ' backs the summaries grid and serves as the selection table; otherwise an empty
            ' selection table is created.
            If IsNothing(Me.m_oForm.dTableResumenes) Then
                Me.CreaTablaResumenesSeleccionados()
            Else
                Me.m_dTableResumenesSeleccionados = Me.m_oForm.dTableResumenes
            End If
            Me.CreaTablaPagos()
            Me.RellenarGridResumenes(Me.m_dTableResumenesSeleccionados)
            Me.RellenargridPagosRealizados(Me.m_dTablePagos)
            ' Set last, so ChangeLanguage reads the channel combo's selection only once loading
            ' has completed.
            Me.m_bFormLoad = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oCPagos = Nothing
        End Try
    End Sub

    '' EXCEPCIONES FORM------------------------------------<>

    Friend Sub TextIsNotNumberException(ByVal TextboxObject As Gui.Forms.WinTextBox, ByVal sMessage As String)
        ' Shows the message, then selects the whole text and focuses the box so the user can type
        ' straight over the rejected value.
        Try
            Gui.Forms.WinMsgForm.ShowError(sMessage)
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Select-all: writes 1 into the check-box column (position 8) of every row in whichever
    ''' summaries tables exist, and the bound grid shows the change when it repaints. That column
    ''' exists once RellenarGridResumenes has bound the table.
    ''' </summary>
    Friend Sub MenuSeleccionarResumenes(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim I As Integer
            If Not IsNothing(Me.m_dSetResumenes) Then
                For I = 0 To Me.m_dSetResumenes.Tables(RESUMENES_CONFIRMADOS).Rows.Count - 1
                    Me.m_dSetResumenes.Tables(RESUMENES_CONFIRMADOS).Rows(I).Item(8) = 1
                Next
            End If
            If Not IsNothing(Me.m_oForm.dTableResumenes) Then
                For I = 0 To Me.m_oForm.dTableResumenes.Rows.Count - 1
                    Me.m_oForm.dTableResumenes.Rows(I).Item(8) = 1
                Next
            End If

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Settlement run, in this order: check both account boxes, require at least one summary in
    ''' either source, and check the payment date against the configured minimum. It then rebuilds
    ''' the selection table, calls the server, drops the paid rows locally and rebinds both grids
    ''' from the server's answer. When neither source holds a summary, the click does nothing and
    ''' shows no message.
    ''' </summary>
    Friend Sub MenuPagarResumenes(ByVal sender As Object, ByVal e As EventArgs)
        Dim oCPagos As CobrosPagos
        Dim dtAbonoPagoMin As Date

        Try
            If ComprobarDatosObligatorios() Then
                oCPagos = New CobrosPagos
                If (Not IsNothing(Me.m_oForm.dTableResumenes) AndAlso Me.m_oForm.dTableResumenes.Rows.Count > 0) Or (Not IsNothing(Me.m_dSetResumenes) AndAlso Me.m_dSetResumenes.Tables(RESUMENES_CONFIRMADOS).Rows.Count > 0) Then
                    'Comprobamos fecha de pago
                    If IsDate(System.Configuration.ConfigurationSettings.AppSettings("FechaMinimaCobro")) Then
                        ' The earliest allowed payment date comes from the FechaMinimaCobro
                        ' application setting. A missing or unparsable value falls back to a fixed
                        ' early date, so the check then lets any picker value through.
                        dtAbonoPagoMin = CType(System.Configuration.ConfigurationSettings.AppSettings("FechaMinimaCobro"), Date)
                    Else
                        dtAbonoPagoMin = CType("1/1/1900", Date)
                    End If

                    ' Converting through ToShortDateString drops the time of day. A payment picked
                    ' at 15:40 on the minimum day itself becomes midnight, compares equal and
                    ' passes.
                    If CType(Me.m_oForm.dtFecha.Value.ToShortDateString(), Date) >= dtAbonoPagoMin Then

                        ' The ticked rows must be copied into m_dTableResumenesSeleccionados right
                        ' before the call, because that table is exactly what the server settles.
                        Me.CompruebaResumenesSeleccionados()
                        'Lanza el componente para la transferencia y devuelve los datos para el grid
                        Me.m_dSetPagos = oCPagos.TransferirResumenesLiquidacion(Me.m_dTableResumenesSeleccionados, Me.m_oForm.textboxCuentaTransferencias.Text, Me.m_oForm.textboxCuentaTalones.Text, Me.m_oForm.dtFecha.Value, CInt(Me.m_oForm.textboxNumTalon.DecimalNumber), EstadoDeUsuario.CodigoDelegacion, EstadoDeUsuario.UsuarioConectado)
                        ' Removes the ticked rows from the local tables, so the caller-supplied
                        ' table keeps only unpaid summaries; m_dSetResumenes is replaced right
                        ' after by the server's answer.
                        Me.EliminarResumenesSeleccionados()

                        ' Copy gives the summaries grid its own tables, so ticks made there do not
                        ' touch m_dSetPagos, whose transferred table feeds the payments grid.
                        Me.m_dSetResumenes = Me.m_dSetPagos.Copy
                        'Rellenar los grid 
                        Me.RellenarGridResumenes(Me.m_dSetResumenes.Tables(RESUMENES_CONFIRMADOS))

                        Me.RellenargridPagosRealizados(Me.m_dSetPagos.Tables(RESUMENES_TRANSFERIDOS))
                        ' Setting the completed-payments date range to the payment date lets a
                        ' later search find this run; the number filter and channel are then
                        ' cleared.
                        Me.m_oForm.dtFechaPagosRealizadosInicial.Value = Me.m_oForm.dtFecha.Value
                        Me.m_oForm.dtFechaPagosRealizadosFinal.Value = Me.m_oForm.dtFecha.Value
                        Me.m_oForm.textboxLiq.Text = ""
                        Me.m_oForm.comboCanales.SelectedValue = -1
                    Else
                        Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMsgFechaAbonoAnterior") & " " & dtAbonoPagoMin)
                    End If
                End If
            Else
                'Let user know about required fields
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextFaltanDatos"))
            End If
        Catch ex As BusinessException
            ' BusinessException shows only the localized message, while the other clauses add the
            ' exception's text. It is placed first so it is matched before the general Exception
            ' clause.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_TRANSFERIR_ERROR))
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_TRANSFERIR_ERROR), ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_TRANSFERIR_ERROR), ex.Message)
        Finally
            oCPagos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Switches the completed-payments area to transfers. The combo holds the transfer channel only
    ''' long enough for BuscarPagosResumenes to read it as the channel filter, then goes back to -1
    ''' for the user. Clearing m_dTableLineasCobro leaves any account edit mode. The report, CSB and
    ''' account-edit items become available because a transfer list is now loaded.
    ''' EditarCanalCobroLineaCobroPago also calls this to reload after saving.
    ''' </summary>
    Private Sub MenuBuscarTransferencias(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.m_oForm.comboCanales.SelectedValue = ComponentesDeServidor.Constantes.iTiposCanalesEconomicos.Transferencia
            Me.m_bTransferencias = True
            Me.m_dTableLineasCobro = Nothing
            Me.BuscarPagosResumenes()
            Me.m_WinXPcontextMenu.Item(1).Item(4).Enabled = True
            Me.m_WinXPcontextMenu.Item(1).Item(2).Enabled = True
            Me.m_WinXPcontextMenu.Item(1).Item(5).Enabled = True 'Editar canales
            Me.m_oForm.comboCanales.SelectedValue = -1

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' True only when both the cheque and the transfer account boxes hold non-blank text after
    ''' trimming; otherwise the pay handler shows a missing-data message.
    ''' </summary>
    Private Function ComprobarDatosObligatorios() As Boolean
        Try
            Dim bResult As Boolean = True
            If (Me.m_oForm.textboxCuentaTalones.Text.Trim = "") Or (Me.m_oForm.textboxCuentaTransferencias.Text.Trim = "") Then
                bResult = False
            End If
            Return bResult
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Loads the summaries awaiting payment for the user's delegation. Dropping the form-supplied
    ''' table first makes m_dSetResumenes the only source for the pay and select-all handlers. The
    ''' completed-payments grid and filters are reset so old results do not sit next to the new
    ''' list. The final call fills the selection table from the freshly bound rows, which all start
    ''' ticked.
    ''' </summary>
    Private Sub MenuBuscarPagosPendientes(ByVal sender As Object, ByVal e As EventArgs)
        Dim oResumenes As ResumenesEconomicos

        Try
            oResumenes = New ResumenesEconomicos
            Me.m_oForm.dTableResumenes = Nothing
            Me.ResetPagosRealizados()
            Me.m_dSetResumenes = oResumenes.dSetGetResumenesTortafen("C", EstadoDeUsuario.CodigoDelegacion)
            Me.RellenarGridResumenes(Me.m_dSetResumenes.Tables(RESUMENES_CONFIRMADOS))
            Me.CompruebaResumenesSeleccionados()
        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            oResumenes = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Plain search of completed payments: it leaves transfer mode and disables the transfer-only
    ''' items before searching, so BuscarPagosResumenes uses the general query and the read-only
    ''' layout.
    ''' </summary>
    Private Sub MenuBuscarPagosResumenes(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.m_bTransferencias = False
            Me.m_WinXPcontextMenu.Item(1).Item(4).Enabled = False
            Me.m_WinXPcontextMenu.Item(1).Item(2).Enabled = False
            Me.m_WinXPcontextMenu.Item(1).Item(5).Enabled = False  'Editar canales
            BuscarPagosResumenes()

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuBuscarCSBPendientes(ByVal sender As Object, ByVal e As EventArgs)
        'Buscar treansferencias de pagos de resúmenes pendientes de generar la salida a fichero
        'para ser remitida al Banco
        Try
            ' Fetches transfers whose bank file is still pending for the delegation; the date
            ' range is not passed to the server and is reset to today only for display. Only the
            ' CSB generation item is enabled here.
            Dim oCPagos As CobrosPagos = New CobrosPagos
            Me.m_oForm.textboxLiq.Text = ""
            'Poner las fechas a hoy
            Me.m_oForm.dtFechaPagosRealizadosInicial.Value = Now
            Me.m_oForm.dtFechaPagosRealizadosFinal.Value = Now

            Me.m_dSetPagos = oCPagos.dSetGetResumenesTransferidosCSBPendientes(EstadoDeUsuario.CodigoDelegacion)
            Me.m_dTableLineasCobro = Nothing
            Me.m_bTransferencias = True
            Me.m_WinXPcontextMenu.Item(1).Item(4).Enabled = True

            Me.RellenarGridTransferencias(Me.m_dSetPagos.Tables(RESUMENES_TRANSFERIDOS))

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    Private Sub MenuGenerarCSB(ByVal sender As Object, ByVal e As EventArgs)
        'Genera el archivo csb a partir de las transferencias seleccionadas
        Dim dSetClon As DataSet
        Dim oCPagos As CobrosPagos
        Dim oCPagos2 As CobrosPagos
        Dim frmCsb As FormGeneracionCSB

        Try
            ' Builds m_dTableTrans from the ticked transfer rows. If no transfers DataSet is
            ' loaded, the previous m_dTableTrans is kept; with no rows ticked, nothing further
            ' happens.
            Me.CompruebaTransferenciasSeleccionadas()

            If Not Me.m_dTableTrans Is Nothing AndAlso Me.m_dTableTrans.Rows.Count > 0 Then
                oCPagos = New CobrosPagos
                ' The entity's name, tax id and address tables are fetched fresh and the selection
                ' table is added beside them, so the CSB form receives all its data in one
                ' DataSet.
                dSetClon = oCPagos.dSetGetNombeNifDireccionesEntidad(EstadoDeUsuario.CodigoDelegacion)
                dSetClon.Tables.Add(Me.m_dTableTrans)

                frmCsb = New FormGeneracionCSB(dSetClon)
                frmCsb.TipoCsb = FormGeneracionCSB.tiposCsb.Transferencias
                frmCsb.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
                frmCsb.ShowDialog()
                ' Any result other than -1 is taken as success. The selected transfers are then
                ' marked on the server as having their CSB generated, and the grid is rebound from
                ' the DataSet already held.
                If frmCsb.sExito <> "-1" Then
                    'Actualizamos estatus
                    oCPagos2 = New CobrosPagos
                    oCPagos2.ActualizaResumensEstatusCSBGenerado(Me.m_dTableTrans, EstadoDeUsuario.UsuarioConectado)
                    Me.RellenarGridTransferencias(Me.m_dSetPagos.Tables(RESUMENES_TRANSFERIDOS))
                End If

            End If


        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            ' The dialog is disposed here whether or not an error occurred.
            If Not frmCsb Is Nothing Then frmCsb.Dispose()
            frmCsb = Nothing
            oCPagos = Nothing
            oCPagos2 = Nothing
        End Try
    End Sub

    Private Sub MenuInformeTransferencias(ByVal sender As Object, ByVal e As EventArgs)
        'Imprime las transferencias seleccionadas en un informe
        Dim dSetImpresion As DataSet
        Dim oResumenesEconomicos As ResumenesEconomicos
        'variables para la impresión
        Dim aryContenidosImpresion As ArrayList
        Dim cntImpresion As ContenidoInformesImpresion
        Dim InfImpresion As InformesImpresion

        Dim frmPreview As FormPrintPreviewEvlaRex

        Try
            ' Uses the same selection step as CSB generation, so the report covers only the ticked
            ' transfers.
            Me.CompruebaTransferenciasSeleccionadas()

            If Not Me.m_dTableTrans Is Nothing AndAlso Me.m_dTableTrans.Rows.Count > 0 Then

                aryContenidosImpresion = New ArrayList
                oResumenesEconomicos = New ResumenesEconomicos
                dSetImpresion = New DataSet
                ' Header data for the delegation comes from the server. The ticked transfers are
                ' added beside it, and the DataSet is named TRANSFERENCIAS before being wrapped in
                ' the report content.
                dSetImpresion = oResumenesEconomicos.dSetGetInfoEncabezadoInforme(EstadoDeUsuario.CodigoDelegacion)
                dSetImpresion.Tables.Add(Me.m_dTableTrans)
                dSetImpresion.DataSetName = "TRANSFERENCIAS"
                cntImpresion = New ContenidoInformesImpresion(dSetImpresion)
                aryContenidosImpresion.Add(cntImpresion)
                InfImpresion = New InformesImpresion(aryContenidosImpresion)
                frmPreview = New FormPrintPreviewEvlaRex(InfImpresion.PrinterSettings, True, True, True, True)
                frmPreview.Document = InfImpresion
                ' The preview is not shown here. The FormShow event hands it to whichever host
                ' handles the event, and the printer settings are read back from the preview
                ' afterwards.
                RaiseEvent FormShow(frmPreview, True)
                InfImpresion.PrinterSettings = frmPreview.OldPrinterSettings
            End If

        Catch ex As LogSavedException
            ' As in the other menu handlers, errors here are shown to the user.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            oResumenesEconomicos = Nothing
            aryContenidosImpresion = Nothing
            cntImpresion = Nothing
            InfImpresion = Nothing
            frmPreview = Nothing
            dSetImpresion = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs the completed-payments search with the number filter, date range and channel taken from
    ''' the form, choosing the query and grid layout by m_bTransferencias. The channel becomes -1 in
    ''' two cases: when a number is typed, so a number search ignores the channel, and when the
    ''' combo has no selection.
    ''' </summary>
    Private Sub BuscarPagosResumenes()
        Dim oCPagos As CobrosPagos
        Dim iCanal As Integer
        Dim dtDesde As Date
        Dim dtHasta As Date

        Try
            oCPagos = New CobrosPagos
            iCanal = Me.m_oForm.comboCanales.SelectedValue
            dtDesde = Me.m_oForm.dtFechaPagosRealizadosInicial.Value
            dtHasta = Me.m_oForm.dtFechaPagosRealizadosFinal.Value

            If Me.m_oForm.textboxLiq.Text.Trim <> "" Then
                iCanal = -1
            End If

            ' Assigning a Nothing SelectedValue to the Integer above yields 0, so this check is
            ' what turns an empty combo into -1; it must stay after that assignment.
            If IsNothing(Me.m_oForm.comboCanales.SelectedValue) Then
                iCanal = -1
            End If

            If Not Me.m_bTransferencias Then
                Me.m_dSetPagos = oCPagos.dSetGetResumenesTransferidosBusquedaGeneral(Me.m_oForm.textboxLiq.Text.Trim, dtDesde, dtHasta, iCanal, EstadoDeUsuario.CodigoDelegacion)
                Me.RellenargridPagosRealizados(Me.m_dSetPagos.Tables(RESUMENES_TRANSFERIDOS))
            Else
                Me.m_dSetPagos = oCPagos.dSetGetResumenesTransferidosBusquedaGeneralCuentasBancarias(Me.m_oForm.textboxLiq.Text.Trim, dtDesde, dtHasta, "T", iCanal, EstadoDeUsuario.CodigoDelegacion)
                Me.RellenarGridTransferencias(Me.m_dSetPagos.Tables(RESUMENES_TRANSFERIDOS))

            End If

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            oCPagos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Empties the completed-payments grid and returns its filters and dates to their defaults.
    ''' RemoveRecords deletes the bound rows, and AcceptChanges commits those deletions in both
    ''' tables that may be bound. The method leaves transfer mode and disables the report and CSB
    ''' items.
    ''' </summary>
    Private Sub ResetPagosRealizados()
        Try
            If Not IsNothing(Me.m_oForm.gridPagosRealizados.Binder) AndAlso Me.m_oForm.gridPagosRealizados.Binder.RecordCount > 0 Then
                Me.m_oForm.gridPagosRealizados.Binder.RemoveRecords(0, Me.m_oForm.gridPagosRealizados.Binder.RecordCount - 1)
                Me.m_dTablePagos.AcceptChanges()
                If Not IsNothing(Me.m_dSetPagos) Then Me.m_dSetPagos.AcceptChanges()
            End If
            Me.m_oForm.gridPagosRealizados.Refresh()
            Me.m_oForm.textboxLiq.Text = ""
            Me.m_oForm.dtFechaPagosRealizadosInicial.Value = Now
            Me.m_oForm.dtFechaPagosRealizadosFinal.Value = Now
            Me.m_oForm.dtFecha.Value = Now
            Me.m_oForm.comboCanales.SelectedValue = -1
            Me.m_WinXPcontextMenu.Item(1).Item(4).Enabled = False
            Me.m_WinXPcontextMenu.Item(1).Item(2).Enabled = False
            Me.m_bTransferencias = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Binds a summaries table to the summaries grid with an editable check box. The selection
    ''' column is appended before Bind so that it becomes a grid column, and every row already
    ''' present starts ticked.
    ''' </summary>
    Private Sub RellenarGridResumenes(ByVal dTable As DataTable)
        Try

            Dim GridDatos As Gui.Forms.WinDataGrid

            'configuramos el grid
            GridDatos = Me.m_oForm.GridResumenes
            GridDatos.SuspendLayout()
            Me.AñadirColumnaSeleccion(dTable, 1)
            GridDatos.EnableAddNew = False
            GridDatos.EnableEdit = True
            GridDatos.EnableRemove = False

            'damos valor a las columnas
            GridDatos.Bind(dTable)
            GridDatos.SetColumnCellType(iColumnsResumenes.Id_colegiado, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridDatos.SetColumnCellType(iColumnsResumenes.Resumen_Num, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridDatos.SetColumnCellType(iColumnsResumenes.Importe, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridDatos.SetColumnCellType(iColumnsResumenes.Nombre, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridDatos.SetColumnCellType(iColumnsResumenes.Fecha, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridDatos.SetColumnCellType(iColumnsResumenes.Estatus_Resumen, Gui.Forms.WinDataGrid.CellTypes.TextBox)

            ' Hides every grid column from 1 to the last, then shows 3 to 8 and the check box at
            ' 9. With nine data columns, grid columns 1 and 2 (the two ids) stay hidden. The +1
            ' turns a data index into a grid column because grid column 0 holds the row headers;
            ' SetColumnCellType and InternalColumns take the data index as is.
            GridDatos.SetColHidden(iColumnsResumenes.id_Resumen + 1, GridDatos.Binder.InternalColumns.Count, True)
            GridDatos.SetColHidden(iColumnsResumenes.Resumen_Num + 1, iColumnsResumenes.Estatus_Resumen + 1, False)
            GridDatos.SetColumnCellType(iColumnsResumenes.seleccion, Gui.Forms.WinDataGrid.CellTypes.CheckBox)
            GridDatos.SetColHidden(iColumnsResumenes.seleccion + 1, iColumnsResumenes.seleccion + 1, False)
            GridDatos.AllowResizeToFit = False

            GridDatos.SetColWidth(iColumnsResumenes.Id_colegiado + 1, iColumnsResumenes.Id_colegiado + 1, iColumnsResumenesWidth.id_Colegiado)
            GridDatos.SetColWidth(iColumnsResumenes.Nombre + 1, iColumnsResumenes.Nombre + 1, iColumnsResumenesWidth.Nombre)
            GridDatos.SetColWidth(iColumnsResumenes.Resumen_Num + 1, iColumnsResumenes.Resumen_Num + 1, iColumnsResumenesWidth.Resumen_Num)
            GridDatos.SetColWidth(iColumnsResumenes.Fecha + 1, iColumnsResumenes.Fecha + 1, iColumnsResumenesWidth.Fecha)
            GridDatos.SetColWidth(iColumnsResumenes.Importe + 1, iColumnsResumenes.Importe + 1, iColumnsResumenesWidth.importe)
            GridDatos.SetColWidth(iColumnsResumenes.Estatus_Resumen + 1, iColumnsResumenes.Estatus_Resumen + 1, iColumnsResumenesWidth.Estatus_Resumen)
            GridDatos.SetColWidth(iColumnsResumenes.seleccion + 1, iColumnsResumenes.seleccion + 1, iColumnsResumenesWidth.seleccion)

            GridDatos.Binder.InternalColumns.Item(iColumnsResumenes.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            GridDatos.Binder.InternalColumns.Item(iColumnsResumenes.Fecha).StyleInfo.Format = FORMATO_GRID_CELDA_DATE
            GridDatos.Properties.RowHeaders = True
            GridDatos.Refresh()
            GridDatos.ResumeLayout()
            GridDatos = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Read-only payments layout without a check box. It hides grid columns 1 to 3 (the payment,
    ''' summary and entity ids) and the Csb column at 12.
    ''' </summary>
    Private Sub RellenargridPagosRealizados(ByVal dTable As DataTable)
        Try
            Dim GridPagosRealizados As Gui.Forms.WinDataGrid
            'configuramos el grid

            GridPagosRealizados = Me.m_oForm.gridPagosRealizados
            GridPagosRealizados.SuspendLayout()
            GridPagosRealizados.EnableAddNew = False
            GridPagosRealizados.EnableEdit = False
            GridPagosRealizados.EnableRemove = False
            GridPagosRealizados.Bind(dTable)

            GridPagosRealizados.SetColumnCellType(iColumnsPagos.id_Resumen, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Id_colegiado, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Resumen_Num, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Nombre, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Canal, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Fecha, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Importe, Gui.Forms.WinDataGrid.CellTypes.TextBox)

            GridPagosRealizados.SetColHidden(iColumnsPagos.id_cobro_pago + 1, iColumnsPagos.Id_Entidad_Colegiado + 1, True)
            GridPagosRealizados.SetColHidden(iColumnsPagos.Csb + 1, iColumnsPagos.Csb + 1, True)

            GridPagosRealizados.AllowResizeToFit = False

            GridPagosRealizados.SetColWidth(iColumnsPagos.Id_colegiado + 1, iColumnsPagos.Id_colegiado + 1, iColumnsPagosWidth.id_Colegiado)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Resumen_Num + 1, iColumnsPagos.Resumen_Num + 1, iColumnsPagosWidth.Resumen_Num)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Importe + 1, iColumnsPagos.Importe + 1, iColumnsPagosWidth.importe)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Nombre + 1, iColumnsPagos.Nombre + 1, iColumnsPagosWidth.Nombre)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Canal + 1, iColumnsPagos.Canal + 1, iColumnsPagosWidth.Canal)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Fecha + 1, iColumnsPagos.Fecha + 1, iColumnsPagosWidth.Fecha)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Estatus_Resumen + 1, iColumnsPagos.Estatus_Resumen + 1, iColumnsPagosWidth.Estatus_Resumen)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Csb + 1, iColumnsPagos.Csb + 1, iColumnsPagosWidth.Csb)
            GridPagosRealizados.SetColWidth(iColumnsPagos.CuentaPago + 1, iColumnsPagos.CuentaPago + 1, iColumnsPagosWidth.CuentaPago)

            GridPagosRealizados.Binder.InternalColumns.Item(iColumnsPagos.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            GridPagosRealizados.Binder.InternalColumns.Item(iColumnsPagos.Fecha).StyleInfo.Format = FORMATO_GRID_CELDA_DATE
            GridPagosRealizados.Properties.RowHeaders = True
            GridPagosRealizados.Refresh()
            GridPagosRealizados.ResumeLayout()
            GridPagosRealizados = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Transfers layout of the same grid. It is editable so the check boxes can be ticked, shows
    ''' the Csb column and hides the bank columns at grid 13 to 19. iColumnsPagos and iColumnsTrans
    ''' are mixed freely here because their first twelve positions are equal.
    ''' </summary>
    Private Sub RellenarGridTransferencias(ByVal dTable As DataTable)

        Dim GridPagosRealizados As Gui.Forms.WinDataGrid

        Try
            'configuramos el grid
            GridPagosRealizados = Me.m_oForm.gridPagosRealizados
            GridPagosRealizados.SuspendLayout()
            GridPagosRealizados.EnableAddNew = False
            GridPagosRealizados.EnableEdit = True
            GridPagosRealizados.EnableRemove = False
            Me.AñadirColumnaSeleccion(dTable, 1)
            GridPagosRealizados.Bind(dTable)

            GridPagosRealizados.SetColumnCellType(iColumnsPagos.id_Resumen, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Id_colegiado, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Resumen_Num, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Nombre, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Canal, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Fecha, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsPagos.Importe, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsTrans.Seleccion, Gui.Forms.WinDataGrid.CellTypes.CheckBox)
            GridPagosRealizados.SetColumnCellType(iColumnsTrans.CuentaPago, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsTrans.Estatus_Resumen, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            GridPagosRealizados.SetColumnCellType(iColumnsTrans.Csb, Gui.Forms.WinDataGrid.CellTypes.TextBox)


            'formato grid celda fecha e importe y visualización banco/oficina
            GridPagosRealizados.Binder.InternalColumns.Item(iColumnsPagos.Importe).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            GridPagosRealizados.Binder.InternalColumns.Item(iColumnsPagos.Fecha).StyleInfo.Format = FORMATO_GRID_CELDA_DATE

            GridPagosRealizados.SetColHidden(iColumnsPagos.id_cobro_pago + 1, iColumnsPagos.Id_Entidad_Colegiado + 1, True)
            GridPagosRealizados.SetColHidden(iColumnsPagos.Csb + 1, iColumnsPagos.Csb + 1, False)
            GridPagosRealizados.SetColHidden(iColumnsTrans.Nif_Colegiado + 1, iColumnsTrans.Oficina + 1, True)
            GridPagosRealizados.AllowResizeToFit = False

            GridPagosRealizados.SetColWidth(iColumnsPagos.Id_colegiado + 1, iColumnsPagos.Id_colegiado + 1, iColumnsPagosWidth.id_Colegiado)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Resumen_Num + 1, iColumnsPagos.Resumen_Num + 1, iColumnsPagosWidth.Resumen_Num)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Importe + 1, iColumnsPagos.Importe + 1, iColumnsPagosWidth.importe)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Nombre + 1, iColumnsPagos.Nombre + 1, iColumnsPagosWidth.Nombre)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Canal + 1, iColumnsPagos.Canal + 1, iColumnsPagosWidth.Canal)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Fecha + 1, iColumnsPagos.Fecha + 1, iColumnsPagosWidth.Fecha)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Estatus_Resumen + 1, iColumnsPagos.Estatus_Resumen + 1, iColumnsPagosWidth.Estatus_Resumen)
            GridPagosRealizados.SetColWidth(iColumnsTrans.Seleccion + 1, iColumnsTrans.Seleccion + 1, iColumnsPagosWidth.Seleccion)
            GridPagosRealizados.SetColWidth(iColumnsPagos.Csb + 1, iColumnsPagos.Csb + 1, iColumnsPagosWidth.Csb)
            GridPagosRealizados.SetColWidth(iColumnsPagos.CuentaPago + 1, iColumnsPagos.CuentaPago + 1, iColumnsPagosWidth.CuentaPago)

            GridPagosRealizados.Properties.RowHeaders = True
            GridPagosRealizados.Refresh()
            GridPagosRealizados.ResumeLayout()
            GridPagosRealizados = Nothing

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Appends the Int16 selection column, named with a single space, and sets it to iDefaultValue
    ''' on every existing row. A table that already has the column is left unchanged, so rebinding
    ''' keeps the user's ticks. Rows added later hold DBNull, which every selection reader counts as
    ''' not ticked.
    ''' </summary>
    Private Sub AñadirColumnaSeleccion(ByVal m_dTable As DataTable, ByVal iDefaultValue As Integer)
        Try
            If Not m_dTable.Columns.Contains(" ") Then
                m_dTable.Columns.Add(" ", Type.GetType("System.Int16"))
                For i As Integer = 0 To m_dTable.Rows.Count - 1
                    m_dTable.Rows(i).Item(" ") = iDefaultValue
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' After a settlement, removes the ticked summaries (position 8 equal to 1) from both possible
    ''' sources, so paid summaries are no longer offered from the local lists.
    ''' </summary>
    Private Sub EliminarResumenesSeleccionados()
        Dim i As Integer
        Dim dTable As DataTable

        Try
            'si aun no se ha liquidado
            If Not IsNothing(Me.m_dSetResumenes) AndAlso Not IsNothing(Me.m_dSetResumenes.Tables(RESUMENES_CONFIRMADOS)) Then
                dTable = Me.m_dSetResumenes.Tables(RESUMENES_CONFIRMADOS)
                'Suprimir resumenes que ya han pasado a fase liquidada
                For i = 0 To dTable.Rows.Count - 1
                    If Not IsDBNull(dTable.Rows(i).Item(8)) AndAlso dTable.Rows(i).Item(8) = 1 Then
                        dTable.Rows(i).Delete()
                    End If
                Next
                ' AcceptChanges commits the deletions so the rows leave the table before it is
                ' bound again.
                dTable.AcceptChanges()
                dTable = Nothing
            End If

            'si ya se ha liquidado
            If Not IsNothing(Me.m_oForm.dTableResumenes) Then
                dTable = Me.m_oForm.dTableResumenes
                'Suprimir resumenes que ya han pasado a fase liquidada
                ' Walked backwards: the caller's rows are new (Added), and Delete removes such a
                ' row at once.
                For i = dTable.Rows.Count - 1 To 0 Step -1
                    If Not IsDBNull(dTable.Rows(i).Item(8)) AndAlso dTable.Rows(i).Item(8) = 1 Then
                        dTable.Rows(i).Delete()
                    End If
                Next
                dTable.AcceptChanges()
                dTable = Nothing
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Private Sub CompruebaResumenesSeleccionados()
        'graba en una tabla las columnas necesarias de los resumenes con el checkbox activado del grid
        'actualiza la tabla que existirá tanto si se ha liquidado o no
        Dim i As Integer
        Dim dRow As DataRow = Nothing
        Dim dTable As DataTable = Nothing

        Try
            ' Each source recreates the selection table before filling it. When both sources
            ' exist, only the form-supplied table's ticked rows remain; when neither exists, the
            ' previous selection table is kept. Rows are copied by positions 0 to 7 into named
            ' columns, and the copy's own check-box column is left empty.
            If Not IsNothing(Me.m_dSetResumenes) AndAlso Not IsNothing(Me.m_dSetResumenes.Tables(RESUMENES_CONFIRMADOS)) Then
                dTable = Me.m_dSetResumenes.Tables(RESUMENES_CONFIRMADOS)
                Me.CreaTablaResumenesSeleccionados()
                For i = 0 To dTable.Rows.Count - 1
                    If Not IsDBNull(dTable.Rows(i).Item(8)) AndAlso dTable.Rows(i).Item(8) = 1 Then
                        dRow = Me.m_dTableResumenesSeleccionados.NewRow()
                        dRow.Item("Id_resumen") = dTable.Rows(i).Item(0)
                        dRow.Item("Id_Entidad_Colegiado") = dTable.Rows(i).Item(1)
                        dRow.Item("Resumen_Num") = dTable.Rows(i).Item(2)
                        dRow.Item("Id_Colegiado") = dTable.Rows(i).Item(3)
                        dRow.Item("Nombre") = dTable.Rows(i).Item(4)
                        dRow.Item("Importe") = dTable.Rows(i).Item(5)
                        dRow.Item("Fecha") = dTable.Rows(i).Item(6)
                        dRow.Item("Estatus") = dTable.Rows(i).Item(7)
                        Me.m_dTableResumenesSeleccionados.Rows.Add(dRow)
                    End If
                Next
                dTable = Nothing
            End If


            If Not IsNothing(Me.m_oForm.dTableResumenes) Then
                dTable = Me.m_oForm.dTableResumenes
                Me.CreaTablaResumenesSeleccionados()
                For i = 0 To dTable.Rows.Count - 1
                    If Not IsDBNull(dTable.Rows(i).Item(8)) AndAlso dTable.Rows(i).Item(8) = 1 Then
                        dRow = Me.m_dTableResumenesSeleccionados.NewRow()
                        dRow.Item("Id_resumen") = dTable.Rows(i).Item(0)
                        dRow.Item("Id_Entidad_Colegiado") = dTable.Rows(i).Item(iColumnsResumenes.Id_Entidad_Colegiado)
                        dRow.Item("Resumen_Num") = dTable.Rows(i).Item(iColumnsResumenes.Resumen_Num)
                        dRow.Item("Id_Colegiado") = dTable.Rows(i).Item(iColumnsResumenes.Id_colegiado)
                        dRow.Item("Nombre") = dTable.Rows(i).Item(iColumnsResumenes.Nombre)
                        dRow.Item("Importe") = dTable.Rows(i).Item(iColumnsResumenes.Importe)
                        dRow.Item("Fecha") = dTable.Rows(i).Item(iColumnsResumenes.Fecha)
                        dRow.Item("Estatus") = dTable.Rows(i).Item(iColumnsResumenes.Estatus_Resumen)
                        Me.m_dTableResumenesSeleccionados.Rows.Add(dRow)
                    End If
                Next
                dTable = Nothing
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Schema sent to the settlement call, and also the empty starting table of the summaries grid
    ''' when the form supplies none. Its column order matches iColumnsResumenes, with the check box
    ''' at 8, so it can be bound and read the same way as the server's table.
    ''' </summary>
    Private Sub CreaTablaResumenesSeleccionados()
        Try
            Me.m_dTableResumenesSeleccionados = New DataTable

            Me.m_dTableResumenesSeleccionados.TableName = "TablaResumenesSeleccionados"
            Me.m_dTableResumenesSeleccionados.Columns.Add("Id_Resumen", Type.GetType("System.Int64"))
            Me.m_dTableResumenesSeleccionados.Columns.Add("Id_Entidad_Colegiado", Type.GetType("System.Int64"))
            Me.m_dTableResumenesSeleccionados.Columns.Add("Resumen_Num", Type.GetType("System.String"))
            Me.m_dTableResumenesSeleccionados.Columns.Add("Id_Colegiado", Type.GetType("System.String"))
            Me.m_dTableResumenesSeleccionados.Columns.Add("Nombre", Type.GetType("System.String"))
            Me.m_dTableResumenesSeleccionados.Columns.Add("Importe", Type.GetType("System.Double"))
            Me.m_dTableResumenesSeleccionados.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            Me.m_dTableResumenesSeleccionados.Columns.Add("Estatus", Type.GetType("System.String"))
            Me.m_dTableResumenesSeleccionados.Columns.Add(" ", Type.GetType("System.Int16"))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Empty payments table bound at load so the payments grid has columns before any search.
    ''' </summary>
    Private Sub CreaTablaPagos()
        Try
            Me.m_dTablePagos = New DataTable

            Me.m_dTablePagos.TableName = "TablaPagos"
            Me.m_dTablePagos.Columns.Add("Id_Cobro_Pago", Type.GetType("System.Int64"))
            Me.m_dTablePagos.Columns.Add("Id_Resumen", Type.GetType("System.Int64"))
            Me.m_dTablePagos.Columns.Add("Id_Entidad_Colegiado", Type.GetType("System.Int64"))
            Me.m_dTablePagos.Columns.Add("Num_Liq", Type.GetType("System.String"))
            Me.m_dTablePagos.Columns.Add("Id_Colegiado", Type.GetType("System.String"))
            Me.m_dTablePagos.Columns.Add("Nombre", Type.GetType("System.String"))
            Me.m_dTablePagos.Columns.Add("Importe", Type.GetType("System.Double"))
            Me.m_dTablePagos.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            Me.m_dTablePagos.Columns.Add("Estatus", Type.GetType("System.String"))
            Me.m_dTablePagos.Columns.Add("Canal", Type.GetType("System.Int16"))
            Me.m_dTablePagos.Columns.Add("Csb", Type.GetType("System.String"))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Schema of the ticked transfers given to the CSB form and the report: the ids and summary
    ''' data, then the payee's tax id and bank account parts.
    ''' </summary>
    Private Sub CreaTablaTransferencias()
        Try
            Me.m_dTableTrans = New DataTable

            Me.m_dTableTrans.TableName = "Transferencias"
            Me.m_dTableTrans.Columns.Add("Id_Cobro_Pago", Type.GetType("System.Int64"))
            Me.m_dTableTrans.Columns.Add("Id_Resumen", Type.GetType("System.Int64"))
            Me.m_dTableTrans.Columns.Add("Id_Entidad_Colegiado", Type.GetType("System.Int64"))
            Me.m_dTableTrans.Columns.Add("Resumen_Num", Type.GetType("System.String"))
            Me.m_dTableTrans.Columns.Add("Id_Colegiado", Type.GetType("System.String"))
            Me.m_dTableTrans.Columns.Add("Nombre", Type.GetType("System.String"))
            Me.m_dTableTrans.Columns.Add("Importe", Type.GetType("System.Double"))
            Me.m_dTableTrans.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            Me.m_dTableTrans.Columns.Add("Nif_Colegiado", Type.GetType("System.String"))
            Me.m_dTableTrans.Columns.Add("Codigo_Banco", Type.GetType("System.String"))
            Me.m_dTableTrans.Columns.Add("Codigo_Oficina", Type.GetType("System.String"))
            Me.m_dTableTrans.Columns.Add("Digito_Control", Type.GetType("System.String"))
            Me.m_dTableTrans.Columns.Add("Cuenta", Type.GetType("System.String"))
            Me.m_dTableTrans.Columns.Add("Banco", Type.GetType("System.String"))
            Me.m_dTableTrans.Columns.Add("Oficina", Type.GetType("System.String"))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Private Sub CompruebaTransferenciasSeleccionadas()
        'graba en una tabla las columnas necesarias de los resumenes con el checkbox activado del grid

        Dim i As Integer
        Dim dRow As DataRow = Nothing
        Dim dTable As DataTable = Nothing

        Try
            ' Copies ticked transfer rows by position: 0 to 7 for the payment and summary data,
            ' and 12 to 18 for the tax id and bank data. Positions 8 to 11 (status, channel,
            ' account, Csb) are not carried over. The check box is read at 19, where the transfers
            ' layout appends it.
            If Not IsNothing(Me.m_dSetPagos) AndAlso Not IsNothing(Me.m_dSetPagos.Tables(RESUMENES_TRANSFERIDOS)) Then
                dTable = Me.m_dSetPagos.Tables(RESUMENES_TRANSFERIDOS)
                Me.CreaTablaTransferencias()
                For i = 0 To dTable.Rows.Count - 1
                    If Not IsDBNull(dTable.Rows(i).Item(iColumnsTrans.Seleccion)) AndAlso dTable.Rows(i).Item(iColumnsTrans.Seleccion) = 1 Then
                        dRow = Me.m_dTableTrans.NewRow()
                        dRow.Item("id_cobro_pago") = dTable.Rows(i).Item(0)
                        dRow.Item("Id_resumen") = dTable.Rows(i).Item(1)
                        dRow.Item("Id_Entidad_Colegiado") = dTable.Rows(i).Item(2)
                        dRow.Item("Resumen_Num") = dTable.Rows(i).Item(3)
                        dRow.Item("Id_Colegiado") = dTable.Rows(i).Item(4)
                        dRow.Item("Nombre") = dTable.Rows(i).Item(5)
                        dRow.Item("Importe") = dTable.Rows(i).Item(6)
                        dRow.Item("Fecha") = dTable.Rows(i).Item(7)
                        dRow.Item("Nif_Colegiado") = dTable.Rows(i).Item(12)
                        dRow.Item("Codigo_Banco") = dTable.Rows(i).Item(13)
                        dRow.Item("Codigo_oficina") = dTable.Rows(i).Item(14)
                        dRow.Item("Digito_Control") = dTable.Rows(i).Item(15)
                        dRow.Item("Cuenta") = dTable.Rows(i).Item(16)
                        dRow.Item("banco") = dTable.Rows(i).Item(17)
                        dRow.Item("oficina") = dTable.Rows(i).Item(18)
                        Me.m_dTableTrans.Rows.Add(dRow)
                    End If
                Next
                dTable = Nothing
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Binds the channel combo to the cached lookup table, showing the Nombre column. The value
    ''' column's name carries the table name as a prefix, so it is looked up by that qualified name.
    ''' iCanalDefault is then set as the selected value.
    ''' </summary>
    Private Sub CargarCombos(ByVal iCanalDefault As Integer)
        Try
            'Fill combos
            Me.m_oForm.comboCanales.DataSource = Me.m_dSetTipos.Tables(TIPOS_CANALES_OPERACIONES)
            Me.m_oForm.comboCanales.DisplayMember = Me.m_dSetTipos.Tables(TIPOS_CANALES_OPERACIONES).Columns(NOMBRE).ColumnName
            Me.m_oForm.comboCanales.ValueMember = Me.m_dSetTipos.Tables(TIPOS_CANALES_OPERACIONES).Columns(TIPOS_CANALES_OPERACIONES & "." & ID_CANAL).ColumnName
            'Select default
            Me.m_oForm.comboCanales.SelectedValue = iCanalDefault

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fills a new m_dSetTipos with the channel types in the current language, keyed by Id_Canal,
    ''' replacing any earlier set.
    ''' </summary>
    Private Sub CargarTipos()
        Dim oCache As CacheBDCliente
        Try
            oCache = New CacheBDCliente()
            Me.m_dSetTipos = New DataSet
            oCache.DameTablaEnIdioma(Me.m_dSetTipos, TIPOS_CANALES_OPERACIONES, ID_CANAL, Generic.Resources.ResourcesPool.ActualLanguage)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oCache = Nothing
        End Try
    End Sub

    Private Sub ControlesModoEdicion()

        Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form to edit display between SuspendLayout and ResumeLayout, so the controls
    ''' lay out once after the change.
    ''' </summary>
    Private Sub ModoEdicion()
        Try
            Me.m_oForm.SuspendLayout()
            Me.m_oForm.ChangeDisplayMode(Gui.DisplayModes.Edit)
            Me.ControlesModoEdicion()
            Me.m_oForm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form, and the payments grid explicitly as well, to view display.
    ''' </summary>
    Private Sub ModoConsulta()
        Try
            Me.m_oForm.SuspendLayout()
            Me.m_oForm.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oForm.gridPagosRealizados.ChangeDisplayMode(Gui.DisplayModes.View)
            Me.m_oForm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the channel lookup only on the first call or when the application language differs
    ''' from the one last loaded. After load, the combo keeps its current channel across the reload;
    ''' before load, -1 is used.
    ''' </summary>
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Dim iCanal As Integer

        Try
            If Me.m_iCurrentLanguage <> Generic.Resources.ResourcesPool.ActualLanguage OrElse Not Me.m_bLenguajeCargado Then
                Me.CargarTipos()
                If Me.m_bFormLoad Then
                    iCanal = Me.m_oForm.comboCanales.SelectedValue
                Else
                    iCanal = -1
                End If
                Me.CargarCombos(iCanal)
                Me.m_iCurrentLanguage = Generic.Resources.ResourcesPool.ActualLanguage
                Me.m_bLenguajeCargado = True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Asks the host to show a child form; the report preview is passed with bTieneHijos set to
    ''' True.
    ''' </summary>
    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    ''' <summary>
    ''' One menu item toggles between two steps. The first click (no edit table yet) moves to the
    ''' first row's account cell, switches the grid to edit, creates the empty table that marks the
    ''' mode and tints the column, and makes the account column a combo box. The second click builds
    ''' one line per transferred row with its current account, saves the lines, leaves edit mode and
    ''' reruns the transfer search so the stored values are shown.
    ''' </summary>
    Private Sub EditarCanalCobroLineaCobroPago(ByVal sender As Object, ByVal e As EventArgs)
        Dim GridPagosRealizados As Gui.Forms.WinDataGrid
        Dim oCurrentCell As GridCurrentCell

        Try
            GridPagosRealizados = Me.m_oForm.gridPagosRealizados

            If Me.m_dTableLineasCobro Is Nothing Then
                oCurrentCell = GridPagosRealizados.CurrentCell
                ' Moved only when the grid has rows: row 1 is the first data row, and CuentaPago+1
                ' is its account column in grid numbering.
                If GridPagosRealizados.Binder.RecordCount > 0 Then GridPagosRealizados.CurrentCell.MoveTo(1, iColumnsPagos.CuentaPago + 1)


                GridPagosRealizados.SuspendLayout()
                'con modo consulta no se abren las opciones para la edicion
                GridPagosRealizados.ChangeDisplayMode(Gui.DisplayModes.Edit)
                ' A non-Nothing m_dTableLineasCobro is the mode flag; this table's rows are built
                ' only when the user saves.
                Me.CreaTablaLineasCobro()
                GridPagosRealizados.EnableEdit = True
                GridPagosRealizados.SetColumnCellType(iColumnsPagos.id_Resumen, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                GridPagosRealizados.SetColumnCellType(iColumnsPagos.Id_colegiado, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                GridPagosRealizados.SetColumnCellType(iColumnsPagos.Resumen_Num, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                GridPagosRealizados.SetColumnCellType(iColumnsPagos.Nombre, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                GridPagosRealizados.SetColumnCellType(iColumnsPagos.CuentaPago, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
                GridPagosRealizados.SetColumnCellType(iColumnsPagos.Fecha, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                GridPagosRealizados.SetColumnCellType(iColumnsPagos.Importe, Gui.Forms.WinDataGrid.CellTypes.TextBox)
                GridPagosRealizados.SetColumnCellType(iColumnsPagos.Canal, Gui.Forms.WinDataGrid.CellTypes.TextBox)

                GridPagosRealizados.ResumeLayout()
            Else
                ' Every row of the transferred table is sent, changed or not, with its account as
                ' currently held in the grid's bound table.
                Me.RellenardTableCobrosPagos()
                Me.ActualizarCanalCobrosPagos()
                GridPagosRealizados.SuspendLayout()
                GridPagosRealizados.CurrentCell.MoveTo(0, 0)
                Me.m_dTableLineasCobro = Nothing
                GridPagosRealizados.ChangeDisplayMode(Gui.DisplayModes.View)
                Me.MenuBuscarTransferencias(sender, e)
                GridPagosRealizados.ResumeLayout()
            End If
            GridPagosRealizados = Nothing
        Catch ex As LogSavedException
            ' Clearing the edit table on failure returns the toggle to its first step, so the next
            ' click starts editing again.
            Me.m_dTableLineasCobro = Nothing
            Throw ex
        Catch ex As Exception
            Me.m_dTableLineasCobro = Nothing
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Sends the built lines with the connected user to ActualizarCanalesCobro; an empty table
    ''' skips the server call.
    ''' </summary>
    Private Function ActualizarCanalCobrosPagos() As DataTable
        Dim oCPagos As CobrosPagos

        Try
            oCPagos = New CobrosPagos
            If Me.m_dTableLineasCobro.Rows.Count > 0 Then
                Call oCPagos.ActualizarCanalesCobro(Me.m_dTableLineasCobro, EstadoDeUsuario.UsuarioConectado)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oCPagos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the save table from every row of m_dSetPagos's transferred table, copying the summary
    ''' id, payment id, date, amount and the account cell (CuentaPago) into the column named Cuenta.
    ''' Id_Cobro_Pago_Linea gets the constant 1 on every row. Ids and the account go into String
    ''' columns, so they are stored as text.
    ''' </summary>
    Private Function RellenardTableCobrosPagos() As DataTable
        Try
            Dim dRowCobroPago As DataRow
            Dim dTableSave As DataTable
            Const CANAL_POR_DEFECTO As Integer = 1

            Me.CreaTablaLineasCobro()
            dTableSave = Me.m_dSetPagos.Tables(RESUMENES_TRANSFERIDOS)
            For i As Integer = 0 To dTableSave.Rows.Count - 1
                dRowCobroPago = Me.m_dTableLineasCobro.NewRow()
                dRowCobroPago.Item(iColumnsLineasCobro.id_resumen) = dTableSave.Rows(i).Item(iColumnsPagos.id_Resumen)
                dRowCobroPago.Item(iColumnsLineasCobro.id_cobro) = dTableSave.Rows(i).Item(iColumnsPagos.id_cobro_pago)
                dRowCobroPago.Item(iColumnsLineasCobro.id_cobro_pago_Linea) = CANAL_POR_DEFECTO
                dRowCobroPago.Item(iColumnsLineasCobro.Fecha) = dTableSave.Rows(i).Item(iColumnsPagos.Fecha)
                dRowCobroPago.Item(iColumnsLineasCobro.Canal) = dTableSave.Rows(i).Item(iColumnsPagos.CuentaPago)
                dRowCobroPago.Item(iColumnsLineasCobro.importe) = dTableSave.Rows(i).Item(iColumnsPagos.Importe)
                Me.m_dTableLineasCobro.Rows.Add(dRowCobroPago)
            Next
            dTableSave = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Schema of the save table. Its column order must match iColumnsLineasCobro, because
    ''' RellenardTableCobrosPagos writes to it by position.
    ''' </summary>
    Private Sub CreaTablaLineasCobro()
        Try

            Me.m_dTableLineasCobro = New DataTable
            Me.m_dTableLineasCobro.TableName = "TablaLineasCobro"
            Me.m_dTableLineasCobro.Columns.Add("Id_Cobro_Pago", Type.GetType("System.String"))
            Me.m_dTableLineasCobro.Columns.Add("Id_Resumen", Type.GetType("System.String"))
            Me.m_dTableLineasCobro.Columns.Add("Id_Cobro_Pago_Linea", Type.GetType("System.String"))
            Me.m_dTableLineasCobro.Columns.Add("Cuenta", Type.GetType("System.String"))
            Me.m_dTableLineasCobro.Columns.Add("Fecha", Type.GetType("System.DateTime"))
            Me.m_dTableLineasCobro.Columns.Add("Importe", Type.GetType("System.Double"))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

End Class
